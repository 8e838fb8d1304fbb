''' <summary>
''' アドイン全体で共有する値
''' </summary>
Public Module Ckit
    Public swApplication As SolidWorks.Interop.sldworks.SldWorks
    Public g_AddinMenuSW As Integer                 'メニュー追加フラグ（1:追加する）
End Module
