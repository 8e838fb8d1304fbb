''' <summary>
''' ダイアログで使うボタン・チェックボックス・ラベル
''' </summary>
Public Class ButtonEx
    Inherits Button
End Class

Public Class CheckBoxEx
    Inherits CheckBox
End Class

Public Class LabelEx
    Inherits Label
End Class
