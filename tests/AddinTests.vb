Imports Microsoft.Win32
Imports SolidWorks.Interop.sldworks
Imports VelvoVo

''' <summary>The add-in as SOLIDWORKS drives it: registration, load, unload and the menu commands.</summary>
Public Class AddinTests
    Implements IDisposable

    Private Const AddinKey As String = "SOFTWARE\SolidWorks\Addins\{a906e41f-73f9-461c-a8b4-31e9afa6348c}"
    Private Const StartupKey As String = "Software\SolidWorks\AddInsStartup\{a906e41f-73f9-461c-a8b4-31e9afa6348c}"
    Private Const VersionKey As String = "Software\CKIT\BTKIT0010100SWCK2010"

    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Registry.LocalMachine.DeleteSubKey(AddinKey, False)
        Registry.CurrentUser.DeleteSubKey(StartupKey, False)
        Registry.CurrentUser.DeleteSubKey(VersionKey, False)
    End Sub

    Private Function Connect(addin As SwAddin, revision As String) As List(Of String)
        Dim app As New SldWorks With {.RevisionNumber = revision}
        Return Answering(Sub() Assert.False(addin.ConnectToSW(app, 1)))
    End Function

    <Fact>
    Public Sub RegisterWritesTheAddinAndStartupKeys()
        SwAddin.RegisterFunction(GetType(SwAddin))

        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(AddinKey)
            Assert.Equal(0, key.GetValue(Nothing))
            Assert.Equal("VelvoVo", key.GetValue("Description"))
            Assert.Equal("VelvoVo", key.GetValue("Title"))
        End Using
        Assert.Equal(1, Registry.CurrentUser.OpenSubKey(StartupKey).GetValue(Nothing))
    End Sub

    <Fact>
    Public Sub UnregisterDeletesBothKeysAndReportsAMissingOne()
        SwAddin.RegisterFunction(GetType(SwAddin))
        Assert.Empty(Answering(Sub() SwAddin.UnregisterFunction(GetType(SwAddin))))
        Assert.Null(Registry.LocalMachine.OpenSubKey(AddinKey))
        Assert.Null(Registry.CurrentUser.OpenSubKey(StartupKey))

        Dim texts As List(Of String) = Answering(Sub() SwAddin.UnregisterFunction(GetType(SwAddin)))
        Assert.StartsWith("There was a problem unregistering this dll", Assert.Single(texts))
    End Sub

    <Fact>
    Public Sub ConnectAcceptsRevisions31To33AndStopsAtTheRefusedLicence()
        For Each revision As String In {"31.0.0", "33.5.0"}
            Dim app As New SldWorks With {.RevisionNumber = revision}
            Assert.Empty(Answering(Sub() Assert.False(New SwAddin().ConnectToSW(app, 1))))
            Assert.Equal(0, app.Frame.GetSubMenuCount(swDocumentTypes_e.swDocNONE, "コレクションキットR"))
        Next
        Assert.Null(Registry.CurrentUser.OpenSubKey(VersionKey))
    End Sub

    <Fact>
    Public Sub OtherRevisionsShowTheMessageAtMostOnceIn30Seconds()
        Assert.Contains("未対応バージョンのため", Assert.Single(Connect(New SwAddin(), "30.0.0")))
        Threading.Thread.Sleep(1100)
        Assert.Empty(Connect(New SwAddin(), "30.0.0"))

        Registry.CurrentUser.OpenSubKey(VersionKey, True).SetValue("99", Format(Now.AddSeconds(-40), "yyyy'/'MM'/'dd HH':'mm':'ss"))
        Assert.Contains("SolidWorks2026は、未対応バージョン", Assert.Single(Connect(New SwAddin(), "34.0.0")))
    End Sub

    <Fact>
    Public Sub DisconnectRemovesTheMenuItemAndReleasesSolidWorks()
        Dim addin As New SwAddin()
        Dim app As New SldWorks With {.RevisionNumber = "32.0.0"}
        addin.ConnectToSW(app, 1)
        ' The item the add-in adds behind the licence check.
        app.AddMenuItem4(swDocumentTypes_e.swDocNONE, 1, "質量特性確認ツール@コレクションキットR", 0, "VelvoVo", "", "質量特性確認ツール", "")

        Assert.True(addin.DisconnectFromSW())
        Assert.Equal(0, app.Frame.GetSubMenuCount(swDocumentTypes_e.swDocNONE, "コレクションキットR"))
        Assert.Null(addin.SwApp)
    End Sub

    <Fact>
    Public Sub MenuCommandsAnswerWithTheLicenceService()
        Dim addin As New SwAddin()
        Assert.Equal("ライセンスの取得ができないため実行できません。", Assert.Single(Answering(AddressOf addin.VelvoVo)))
        Assert.Contains("残日数", Assert.Single(Answering(AddressOf addin.PririmexLkcheck)))
        Assert.Contains("返却", Assert.Single(Answering(AddressOf addin.PririmexLHenkyaku)))
    End Sub
End Class
