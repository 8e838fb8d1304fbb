Imports VelvoVo

''' <summary>The INI rules that SetDefault.ini rests on.</summary>
Public Class SettingsTests
    <Fact>
    Public Sub IniValuesAreFoundCreatedAndReplacedInTheirSection()
        Dim file As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Try
            ' A missing file reads as an empty value, not an error.
            Assert.Equal("", INISettings.GetIniString("CheckFile", "SubFolder", file))
            INISettings.WriteValueString("CheckFile", "SubFolder", "1", file)
            IO.File.AppendAllLines(file, {"[Other]", "SubFolder=7"})
            ' Section names match ignoring case, so Mode lands in CheckFile, before [Other].
            INISettings.WriteValueString("checkfile", "Mode", "2", file)
            ' Keys match ignoring case; the line is replaced in place with this spelling.
            INISettings.WriteValueString("CheckFile", "SUBFOLDER", "0", file)

            Assert.Equal({"[CheckFile]", "SUBFOLDER=0", "Mode=2", "[Other]", "SubFolder=7"}, IO.File.ReadAllLines(file))
            ' Lookups stay inside the named section.
            Assert.Equal("", INISettings.GetIniString("Other", "Mode", file))
        Finally
            IO.File.Delete(file)
        End Try
    End Sub
End Class
