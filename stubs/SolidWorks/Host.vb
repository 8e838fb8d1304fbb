' Stand-in for the SOLIDWORKS program: it does SOLIDWORKS' part for an add-in and no more.
' SolidWorks.exe ADDIN.dll [REVISION [ITEM@MENU]] loads each add-in class of the DLL, connects it,
' shows its menu items, runs the named item's callback when it is on the menu, and disconnects it.
Imports System.Reflection
Imports SolidWorks.Interop.sldworks
Imports SolidWorksTools

Module Host
    Function Main(args As String()) As Integer
        If args.Length = 0 Then
            Console.WriteLine("usage: SolidWorks.exe ADDIN.dll [REVISION [ITEM@MENU]]")
            Return 2
        End If

        Dim app As New SldWorks
        app.RevisionNumber = If(args.Length > 1, args(1), "32.0.0")
        Dim cookie As Integer = 0
        For Each addinType As Type In Assembly.LoadFrom(args(0)).GetTypes()
            Dim attr = CType(Attribute.GetCustomAttribute(addinType, GetType(SwAddinAttribute)), SwAddinAttribute)
            If attr Is Nothing Then Continue For

            cookie += 1
            Dim addin As Object = Activator.CreateInstance(addinType)
            Dim loaded As Boolean = CBool(addinType.GetMethod("ConnectToSW").Invoke(addin, New Object() {app, cookie}))
            Console.WriteLine(attr.Title & If(loaded, ": loaded", ": not loaded"))
            For Each item As String In app.Frame.Callbacks.Keys
                Console.WriteLine("menu: " & item)
            Next

            If args.Length > 2 Then
                If app.Frame.Callbacks.ContainsKey(args(2)) Then
                    CallByName(app.CallbackObject, app.Frame.Callbacks(args(2)), CallType.Method)
                Else
                    Console.WriteLine(args(2) & ": not on the menu")
                End If
            End If

            If loaded Then
                addinType.GetMethod("DisconnectFromSW").Invoke(addin, Nothing)
            End If
        Next
        Return 0
    End Function
End Module
