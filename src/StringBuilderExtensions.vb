Imports System.Runtime.CompilerServices
Imports System.Text

Public Module StringBuilderExtensions
    ''' <summary>
    ''' 値の後にカンマを付けて追記する（CSV の 1 項目、引用符なし）
    ''' </summary>
    <Extension()>
    Public Function AppendCSVC(ByVal sb As StringBuilder, ByVal value As String) As StringBuilder
        Return sb.Append(value).Append(","c)
    End Function
End Module
