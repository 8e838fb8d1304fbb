' Stand-in for the licence service, which can't be had here: it always refuses. No key, setting
' or date passes it.
Module MTimeCheck
    Public Function LicCheck(ByVal showMessage As Boolean) As Boolean
        Return False
    End Function

    '残日数表示
    Public Sub Lkcheck()
        MsgBox("ライセンスサービスに拒否されました。残日数を表示できません。", MsgBoxStyle.Exclamation, "ＣＡＤ便利ツール")
    End Sub

    'ライセンス返却
    Public Sub Henkyaku()
        MsgBox("ライセンスサービスに拒否されました。ライセンスを返却できません。", MsgBoxStyle.Exclamation, "ＣＡＤ便利ツール")
    End Sub
End Module
