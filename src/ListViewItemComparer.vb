''' <summary>
''' ListView の行を Column 列で昇順に比べる。列のモードが Double なら数値として比べ、
''' 数値でないセル（読込に失敗した部品の空欄）は数値より前に並べる。
''' </summary>
Public Class ListViewItemComparer
    Implements IComparer

    Public Enum ComparerMode
        [String]
        [Double]
    End Enum

    Public Property Column As Integer
    Public Property ColumnModes As ComparerMode()

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim xText As String = CType(x, ListViewItem).SubItems(Column).Text
        Dim yText As String = CType(y, ListViewItem).SubItems(Column).Text

        If ColumnModes(Column) = ComparerMode.Double Then
            Dim xValue, yValue As Double
            Dim xIsNumber As Boolean = Double.TryParse(xText, xValue)
            Dim yIsNumber As Boolean = Double.TryParse(yText, yValue)
            If xIsNumber <> yIsNumber Then
                Return If(xIsNumber, 1, -1)
            End If
            Return xValue.CompareTo(yValue)
        End If

        Return String.Compare(xText, yText)
    End Function
End Class
