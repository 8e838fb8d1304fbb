' Stand-in for SOLIDWORKS' interop assemblies (SOLIDWORKS itself is not rebuilt here): only the
' members that the add-in calls. A part file is text, one Name=value a line (see README.md).
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Namespace SolidWorks.Interop.sldworks

    ''' <summary>
    ''' Base of the objects that the add-in hands to Marshal.ReleaseComObject: through it Mono takes
    ''' them for COM objects. Those classes therefore have properties, not public fields.
    ''' </summary>
    <ComImport, Guid("FABDD873-4E12-4F73-870F-DC0FC40BA02E")>
    Public Class ComStandIn
    End Class

    Public Class SldWorks
        Inherits ComStandIn

        <DllImport("__Internal")>
        Private Shared Sub mono_add_internal_call(Name As String, Method As IntPtr)
        End Sub

        Private Shared ReadOnly NoBody As Action = Sub()
                                                   End Sub

        Shared Sub New()
            ' Mono has no body for ComStandIn's constructor and says so once; a do-nothing one keeps it quiet.
            mono_add_internal_call("SolidWorks.Interop.sldworks.ComStandIn::.ctor", Marshal.GetFunctionPointerForDelegate(NoBody))
            ExtensibleClassFactory.RegisterObjectCreationCallback(Function(outer) Marshal.GetIUnknownForObject(New Object))
        End Sub

        Private menuFrame As New Frame
        Private openDocuments As New Dictionary(Of String, ModelDoc2)(StringComparer.OrdinalIgnoreCase)

        Public Property RevisionNumber As String
        Friend Property CallbackObject As Object
        Friend Property DocumentsVisible As Boolean = True

        Public ReadOnly Property Frame As Frame
            Get
                Return menuFrame
            End Get
        End Property

        Public Function SetAddinCallbackInfo(ModuleHandle As Integer, Callback As Object, Cookie As Integer) As Boolean
            CallbackObject = Callback
            Return True
        End Function

        Public Function AddMenuItem3(DocumentType As Integer, Cookie As Integer, MenuItem As String, Position As Integer, MenuCallback As String, MenuEnableMethod As String, HintString As String, BitmapFileName As String) As Integer
            menuFrame.Callbacks(MenuItem) = MenuCallback
            Return 1
        End Function

        Public Function AddMenuItem4(DocumentType As Integer, Cookie As Integer, MenuItem As String, Position As Integer, MenuCallback As String, MenuEnableMethod As String, HintString As String, BitmapFileName As String) As Boolean
            Return AddMenuItem3(DocumentType, Cookie, MenuItem, Position, MenuCallback, MenuEnableMethod, HintString, BitmapFileName) > 0
        End Function

        Public Function RemoveMenu(DocumentType As Integer, MenuItemString As String, CallbackFcnAndModule As String) As Boolean
            Return menuFrame.Callbacks.Remove(MenuItemString)
        End Function

        Public Sub DocumentVisible(Visible As Boolean, Type As Integer)
            DocumentsVisible = Visible
        End Sub

        ''' <summary>
        ''' Opens a stand-in part file; Nothing, with Errors set, when it can't be read as one. A part
        ''' that is open already is handed back as it is, with the AlreadyOpen warning.
        ''' </summary>
        Public Function OpenDoc6(FileName As String, Type As Integer, Options As Integer, Configuration As String, ByRef Errors As Integer, ByRef Warnings As Integer) As ModelDoc2
            Dim values As New Dictionary(Of String, String)
            Errors = 0
            Warnings = 0
            If openDocuments.ContainsKey(FileName) Then
                Warnings = swconst.swFileLoadWarning_e.swFileLoadWarning_AlreadyOpen
                Return openDocuments(FileName)
            End If
            Try
                For Each line As String In File.ReadAllLines(FileName, Encoding.UTF8)
                    If line.Trim() = "" Then Continue For
                    Dim pos As Integer = line.IndexOf("="c)
                    If pos < 1 Then
                        Errors = 1          '読めないファイル
                        Return Nothing
                    End If
                    values(line.Substring(0, pos).Trim()) = line.Substring(pos + 1).Trim()
                Next
            Catch ex As Exception
                Errors = 2                  'ファイルがない、または開けない
                Return Nothing
            End Try

            Dim model As New ModelDoc2
            model.Values = values
            openDocuments.Add(FileName, model)
            Return model
        End Function

        Public Sub CloseDoc(Name As String)
            openDocuments.Remove(Name)
        End Sub

        Public Function GetDocumentCount() As Integer
            Return openDocuments.Count
        End Function
    End Class

    ''' <summary>The menus: each "item@menu" with the name of its callback.</summary>
    Public Class Frame
        Friend ReadOnly Callbacks As New Dictionary(Of String, String)

        Private Function ItemsOf(Menu As String) As String()
            Return Callbacks.Keys.Where(Function(k) k.EndsWith("@" & Menu)).Select(Function(k) k.Substring(0, k.Length - Menu.Length - 1)).ToArray()
        End Function

        Public Function GetSubMenuCount(DocumentType As Integer, Menu As String) As Integer
            Return ItemsOf(Menu).Length
        End Function

        Public Function GetSubMenus(DocumentType As Integer, Menu As String) As Object
            Return ItemsOf(Menu)
        End Function
    End Class

    Public Class ModelDoc2
        Inherits ComStandIn

        Shared Sub New()
            ExtensibleClassFactory.RegisterObjectCreationCallback(Function(outer) Marshal.GetIUnknownForObject(New Object))
        End Sub

        Friend Property Values As Dictionary(Of String, String)

        Public ReadOnly Property ConfigurationManager As ConfigurationManager
            Get
                Dim manager As New ConfigurationManager
                manager.ConfigurationName = If(Values.ContainsKey("Configuration"), Values("Configuration"), "Default")
                Return manager
            End Get
        End Property

        Public ReadOnly Property Extension As ModelDocExtension
            Get
                Dim ext As New ModelDocExtension
                ext.Values = Values
                Return ext
            End Get
        End Property
    End Class

    Public Class ConfigurationManager
        Inherits ComStandIn

        Shared Sub New()
            ExtensibleClassFactory.RegisterObjectCreationCallback(Function(outer) Marshal.GetIUnknownForObject(New Object))
        End Sub

        Friend Property ConfigurationName As String

        Public ReadOnly Property ActiveConfiguration As Configuration
            Get
                Dim config As New Configuration
                config.Name = ConfigurationName
                Return config
            End Get
        End Property
    End Class

    Public Class Configuration
        Inherits ComStandIn

        Shared Sub New()
            ExtensibleClassFactory.RegisterObjectCreationCallback(Function(outer) Marshal.GetIUnknownForObject(New Object))
        End Sub

        Public Property Name As String
    End Class

    Public Class ModelDocExtension
        Inherits ComStandIn

        Shared Sub New()
            ExtensibleClassFactory.RegisterObjectCreationCallback(Function(outer) Marshal.GetIUnknownForObject(New Object))
        End Sub

        Friend Property Values As Dictionary(Of String, String)

        Public Function CreateMassProperty() As MassProperty
            Dim massProp As New MassProperty
            massProp.Values = Values
            Return massProp
        End Function
    End Class

    ''' <summary>Mass properties as the part file gives them; a missing name reads as 0.</summary>
    Public Class MassProperty
        Inherits ComStandIn

        Shared Sub New()
            ExtensibleClassFactory.RegisterObjectCreationCallback(Function(outer) Marshal.GetIUnknownForObject(New Object))
        End Sub

        Friend Property Values As Dictionary(Of String, String)
        Public Property UseSystemUnits As Boolean = True

        Private Function Numbers(Name As String, Count As Integer) As Double()
            Dim result(Count - 1) As Double
            If Values.ContainsKey(Name) Then
                Dim parts As String() = Values(Name).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                For i As Integer = 0 To Math.Min(Count, parts.Length) - 1
                    result(i) = Double.Parse(parts(i), CultureInfo.InvariantCulture)
                Next
            End If
            Return result
        End Function

        Public ReadOnly Property Density As Double
            Get
                Return Numbers("Density", 1)(0)
            End Get
        End Property

        Public ReadOnly Property Mass As Double
            Get
                Return Numbers("Mass", 1)(0)
            End Get
        End Property

        Public ReadOnly Property Volume As Double
            Get
                Return Numbers("Volume", 1)(0)
            End Get
        End Property

        Public ReadOnly Property SurfaceArea As Double
            Get
                Return Numbers("SurfaceArea", 1)(0)
            End Get
        End Property

        Public ReadOnly Property CenterOfMass As Object
            Get
                Return Numbers("CenterOfMass", 3)
            End Get
        End Property

        Public ReadOnly Property PrincipleAxesOfInertia(Axis As Integer) As Object
            Get
                Return Numbers("PrincipleAxesOfInertia" & Axis, 3)
            End Get
        End Property

        Public ReadOnly Property PrincipleMomentsOfInertia As Object
            Get
                Return Numbers("PrincipleMomentsOfInertia", 3)
            End Get
        End Property

        Public Function GetMomentOfInertia(WhichCoordinateSystem As Integer) As Object
            Return Numbers("MomentOfInertia" & WhichCoordinateSystem, 9)
        End Function
    End Class

End Namespace

Namespace SolidWorks.Interop.swconst
    Public Enum swDocumentTypes_e
        swDocNONE = 0
        swDocPART = 1
        swDocASSEMBLY = 2
        swDocDRAWING = 3
    End Enum

    Public Enum swOpenDocOptions_e
        swOpenDocOptions_Silent = 1
    End Enum

    Public Enum swFileLoadWarning_e
        swFileLoadWarning_AlreadyOpen = 128
    End Enum
End Namespace

Namespace SolidWorks.Interop.swpublished
    ''' <summary>What an add-in class inherits; SolidWorks.exe calls its ConnectToSW and DisconnectFromSW.</summary>
    Public Class SwAddin
    End Class
End Namespace

Namespace SolidWorksTools
    <AttributeUsage(AttributeTargets.Class)>
    Public Class SwAddinAttribute
        Inherits Attribute

        Public Property Description As String
        Public Property Title As String
        Public Property LoadAtStartup As Boolean
    End Class
End Namespace
