' Plugs a mass-property checking tool into SolidWorks as a COM add-in. RegisterFunction and
' UnregisterFunction write and remove the registry keys that make SolidWorks list the add-in and
' load it at startup. When SolidWorks loads the add-in, ConnectToSW checks the SolidWorks revision
' and the license, then adds menu items whose callback names resolve to the public Subs at the end
' of the class. DisconnectFromSW removes the tool's own menu item and releases the application
' object.
Imports System
Imports System.Runtime.InteropServices

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorksTools
Imports Microsoft.VisualBasic


''' <summary>
''' SOLIDWORKS Add-in を作成するために必要なメインのコード
''' </summary>
<ComVisible(True), Guid("A906E41F-73F9-461C-A8B4-31E9AFA6348C"), SwAddin(Description:="VelvoVo", Title:="VelvoVo", LoadAtStartup:=True)>
Public Class SwAddin
    Inherits SolidWorks.Interop.swpublished.SwAddin

    ''' <summary>
    ''' Set in ConnectToSW and cleared in DisconnectFromSW, so SwApp is Nothing outside that window.
    ''' </summary>
    Private WithEvents iSwApp As SldWorks
    Public ReadOnly Property SwApp As SldWorks
        Get
            Return iSwApp
        End Get
    End Property

    ''' <summary>
    ''' Run by COM registration; t is this class's type, so its GUID names both registry keys.
    ''' </summary>
    <ComRegisterFunction()>
    Public Shared Sub RegisterFunction(t As Type)
        ' Stays Nothing if the class lacks SwAddinAttribute, and the first SetValue that reads it
        ' then lands in the NullReferenceException handler.
        Dim SWattr As SwAddinAttribute = Nothing

        Dim attrs() As Object = _
          System.Attribute.GetCustomAttributes(GetType(SwAddin), GetType(SwAddinAttribute))

        If attrs.Length > 0 Then
            SWattr = DirectCast(attrs(0), SwAddinAttribute)
        End If

        Try
            Dim hklm As Microsoft.Win32.RegistryKey = _
                    Microsoft.Win32.Registry.LocalMachine
            Dim hkcu As Microsoft.Win32.RegistryKey = _
                    Microsoft.Win32.Registry.CurrentUser

            Dim keyname As String = "SOFTWARE\SolidWorks\Addins\{" & _
               t.GUID.ToString() & "}"
            Dim addinkey As Microsoft.Win32.RegistryKey = _
              hklm.CreateSubKey(keyname)
            ' Gives the add-in key a default value of 0 next to the Description and Title values.
            addinkey.SetValue(Nothing, 0)

            addinkey.SetValue("Description", SWattr.Description)
            addinkey.SetValue("Title", SWattr.Title)

            keyname = "Software\SolidWorks\AddInsStartup\{" & _
               t.GUID.ToString() & "}"
            ' The per-user AddInsStartup key stores LoadAtStartup as a DWord.
            hkcu.CreateSubKey(keyname).SetValue(Nothing, SWattr.LoadAtStartup, _
                Microsoft.Win32.RegistryValueKind.DWord)

        Catch e As NullReferenceException
            Console.WriteLine("There was a problem registering this dll: SWattr is null.\n " & e.Message)
            System.Windows.Forms.MessageBox.Show("There was a problem registering this dll: SWattr is null.\n" & e.Message)

        Catch e As Exception
            Console.WriteLine("There was a problem registering this dll: " & e.Message)
            System.Windows.Forms.MessageBox.Show("There was a problem registering this dll: " & e.Message)

        End Try
    End Sub

    <ComUnregisterFunction()>
    Public Shared Sub UnregisterFunction(t As Type)
        Try

            Dim hklm As Microsoft.Win32.RegistryKey = _
                    Microsoft.Win32.Registry.LocalMachine
            Dim hkcu As Microsoft.Win32.RegistryKey = _
                    Microsoft.Win32.Registry.CurrentUser

            Dim keyname As String = "SOFTWARE\SolidWorks\Addins\{" & _
                t.GUID.ToString() & "}"
            ' DeleteSubKey throws if the key is absent, which the general handler reports; the
            ' HKCU key is then left in place.
            hklm.DeleteSubKey(keyname)

            keyname = "Software\SolidWorks\AddInsStartup\{" & _
                t.GUID.ToString() & "}"
            hkcu.DeleteSubKey(keyname)

        Catch e As NullReferenceException
            Console.WriteLine("There was a problem unregistering this dll: SWattr is null.\n " & e.Message)
            System.Windows.Forms.MessageBox.Show("There was a problem unregistering this dll: SWattr is null.\n" & e.Message)

        Catch e As Exception
            Console.WriteLine("There was a problem unregistering this dll: " & e.Message)
            System.Windows.Forms.MessageBox.Show("There was a problem unregistering this dll: " & e.Message)

        End Try

    End Sub

#Region "SOLIDWORKS のマクロ作成をサポートする"

    Private addinID As Integer
    Private Const FormSettingFilename As String = "FormSettingFile.xml"
    ''' <summary>
    ''' The settings file sits next to the add-in assembly and is handed to the form in VelvoVo.
    ''' </summary>
    Private FormSettingFilePath As String = My.Application.Info.DirectoryPath & "\" & FormSettingFilename

#Region "SOLIDWORKS アドインのメソッドの実装"

    Public Function ConnectToSW(ByVal ThisSW As Object, ByVal Cookie As Integer) As Boolean

        iSwApp = DirectCast(ThisSW, SldWorks)
        Ckit.swApplication = DirectCast(ThisSW, SldWorks)

        addinID = Cookie

        Dim LcDate As Date = CDate("2010/03/01")
        ' Registers this instance as the callback target, so menu callback strings such as
        ' "VelvoVo" call the public methods of this object.
        iSwApp.SetAddinCallbackInfo(0, Me, addinID)


        Dim swver As Double

        'バージョン取得
        swver = Val(Left(iSwApp.RevisionNumber, 2))

        ' Only major revisions 31 through 33 go on to the license check; any other value stops the
        ' load.
        If swver < 31 Or swver > 33 Then
            Dim keyword As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\CKIT\BTKIT0010100SWCK2010", True)
            Dim TimeCheck As TimeSpan
            If Not (keyword Is Nothing) Then
                LcDate = CDate(CStr(keyword.GetValue("99", Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))))
                TimeCheck = CDate(Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss")) - LcDate
                ' Suppresses the warning if it was last shown 0.5 to 30 seconds ago: a stored time
                ' of 10:00:00 and a current time of 10:00:10 give 10 seconds, so the load stops
                ' silently.
                If (TimeCheck.TotalSeconds >= 0.5 And TimeCheck.TotalSeconds <= 30) Then
                    keyword.Close()
                    Return False
                End If
            End If
            Dim vMessageText As String = "現在、使用中のツールはSolidWorks2025対応版です。" & vbCr & vbCr
            If swver = 34 Then
                'SWバージョンとプログラムバージョンの紐付け
                vMessageText = vMessageText & "SolidWorks2026は、未対応バージョンのため、組込を中止します。"
            Else
                vMessageText = vMessageText & "未対応バージョンのため、組込を中止します。"
            End If
            MsgBox(vMessageText, MsgBoxStyle.Exclamation, "ＣＡＤ便利ツール")
            ' Records the current time under value "99" whenever the warning is shown, creating
            ' the key on first use, so the 30-second window restarts.
            If (keyword Is Nothing) Then
                Using newKeyword As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\CKIT\BTKIT0010100SWCK2010")
                    newKeyword.SetValue("99", Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
                End Using
            Else
                keyword.SetValue("99", Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
                keyword.Close()
            End If
            Return False
        End If

        ' A failed license check returns False, so SolidWorks does not load the add-in and no menu
        ' items are added.
        If MTimeCheck.LicCheck(True) = False Then
            Return False
        End If

        iSwApp.AddMenuItem4(CInt(swDocumentTypes_e.swDocNONE), addinID, "質量特性確認ツール@コレクションキットR", 0, "VelvoVo", "", "質量特性確認ツール", "")

        ' Starts from 1 and becomes 0 if a "ライセンス返却" item already exists in the submenu, so the
        ' shared submenu items are added only once.
        g_AddinMenuSW = 1
        Dim vSubmenuCount As Integer
        vSubmenuCount = iSwApp.Frame.GetSubMenuCount(swDocumentTypes_e.swDocNONE, "コレクションキットR")
        If vSubmenuCount > 0 Then
            Dim vSubmenus As Object
            vSubmenus = iSwApp.Frame.GetSubMenus(swDocumentTypes_e.swDocNONE, "コレクションキットR")
            For intItem As Integer = 0 To vSubmenuCount - 1
                If vSubmenus(intItem) = "ライセンス返却" Then
                    g_AddinMenuSW = 0
                    Exit For
                End If
            Next
        End If

        If g_AddinMenuSW = 1 Then
            iSwApp.AddMenuItem3(CInt(swDocumentTypes_e.swDocNONE), addinID, "@コレクションキットR", -1, "", "", "コレクションキットR", "")
            iSwApp.AddMenuItem3(CInt(swDocumentTypes_e.swDocNONE), addinID, "ライセンス返却@コレクションキットR", -1, "PririmexLHenkyaku", "", "コレクションキットR", "")
            iSwApp.AddMenuItem3(CInt(swDocumentTypes_e.swDocNONE), addinID, "残日数表示@コレクションキットR", -1, "PririmexLkcheck", "", "コレクションキットR", "")
        End If

        Return True
    End Function


    Public Function DisconnectFromSW() As Boolean
        ' Removes only this tool's own item; the license items added under the shared submenu
        ' stay.
        iSwApp.RemoveMenu(CInt(swDocumentTypes_e.swDocNONE), "質量特性確認ツール@コレクションキットR", "")

        ' Releasing the COM object, then collecting twice with finalizers in between, clears the
        ' runtime-callable wrappers so the reference to SolidWorks is dropped.
        System.Runtime.InteropServices.Marshal.ReleaseComObject(iSwApp)
        iSwApp = Nothing
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        GC.WaitForPendingFinalizers()

        Return True
    End Function

#End Region

#End Region
    ''' <summary>
    ''' Menu callback for the tool; it checks the license again on each use and opens the form
    ''' modally, disposing it on close.
    ''' </summary>
    Public Sub VelvoVo()
        Dim qRet As Boolean = MTimeCheck.LicCheck(False)
        If qRet = False Then
            MsgBox("ライセンスの取得ができないため実行できません。", MsgBoxStyle.Exclamation, "ＣＡＤ便利ツール")
            Return
        End If

        Using form = New CheckMassPropertyFrom(SwApp, FormSettingFilePath)
            form.ShowDialog()
        End Using
    End Sub
    Public Sub PririmexLkcheck()
        Call Lkcheck()
    End Sub
    Public Sub PririmexLHenkyaku()
        Call Henkyaku()
    End Sub

End Class
