''' <summary>
''' INI ファイル（[section] の後に key=value）の読み書き。セクション名とキーは大文字小文字を区別しない。
''' ないファイル・セクション・キーは "" として読み、書込ではそれらを作るか値を置き換える。
''' </summary>
Public Class INISettings
    Public Shared Function GetIniString(ByVal Section As String, ByVal Key As String, ByVal FilePath As String) As String
        If Not IO.File.Exists(FilePath) Then Return ""

        Dim lines As New List(Of String)(IO.File.ReadAllLines(FilePath))
        Dim keyIndex As Integer = FindKey(lines, Section, Key, Nothing)
        If keyIndex < 0 Then Return ""
        Return lines(keyIndex).Substring(lines(keyIndex).IndexOf("="c) + 1).Trim()
    End Function

    Public Shared Sub WriteValueString(ByVal Section As String, ByVal Key As String, ByVal Value As String, ByVal FilePath As String)
        Dim lines As New List(Of String)
        If IO.File.Exists(FilePath) Then lines.AddRange(IO.File.ReadAllLines(FilePath))

        Dim sectionEnd As Integer
        Dim keyIndex As Integer = FindKey(lines, Section, Key, sectionEnd)
        If keyIndex >= 0 Then
            lines(keyIndex) = Key & "=" & Value
        ElseIf sectionEnd >= 0 Then
            lines.Insert(sectionEnd, Key & "=" & Value)
        Else
            lines.Add("[" & Section & "]")
            lines.Add(Key & "=" & Value)
        End If
        IO.File.WriteAllLines(FilePath, lines)
    End Sub

    ''' <summary>
    ''' キーの行番号（ない場合は -1）。SectionEnd にはセクションの最後の行の次（セクションがない場合は -1）。
    ''' </summary>
    Private Shared Function FindKey(ByVal Lines As List(Of String), ByVal Section As String, ByVal Key As String, ByRef SectionEnd As Integer) As Integer
        Dim inSection As Boolean = False
        SectionEnd = -1
        For i As Integer = 0 To Lines.Count - 1
            Dim line As String = Lines(i).Trim()
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                inSection = String.Equals(line.Substring(1, line.Length - 2).Trim(), Section, StringComparison.OrdinalIgnoreCase)
                If inSection Then SectionEnd = i + 1
            ElseIf inSection AndAlso line <> "" Then
                SectionEnd = i + 1
                Dim pos As Integer = line.IndexOf("="c)
                If pos > 0 AndAlso String.Equals(line.Substring(0, pos).Trim(), Key, StringComparison.OrdinalIgnoreCase) Then
                    Return i
                End If
            End If
        Next
        Return -1
    End Function
End Class
