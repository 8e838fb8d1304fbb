''' <summary>
''' XML ファイルへの保存と読込
''' </summary>
Public Class XmlSerializeUtilityClass
    Public Shared Sub XMLSerialize(Of T)(ByVal FilePath As String, ByVal Obj As T)
        Dim serializer As New Xml.Serialization.XmlSerializer(GetType(T))
        Using writer As New IO.StreamWriter(FilePath, False, New Text.UTF8Encoding(False))
            serializer.Serialize(writer, Obj)
        End Using
    End Sub

    Public Shared Function XMLDeserialze(Of T)(ByVal FilePath As String) As T
        Dim serializer As New Xml.Serialization.XmlSerializer(GetType(T))
        Using reader As New IO.StreamReader(FilePath)
            Return CType(serializer.Deserialize(reader), T)
        End Using
    End Function
End Class
