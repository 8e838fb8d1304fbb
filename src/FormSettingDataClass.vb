''' <summary>
''' フォームのデータ保存用クラス（FormSettingFile.xml）
''' </summary>
Public Class FormSettingDataClass
    Public Property SubFolder As Boolean            'サブフォルダを含む
End Class
