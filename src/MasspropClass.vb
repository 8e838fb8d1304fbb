''' <summary>
''' 1 ファイルの質量特性（アクティブなコンフィギュレーション）
''' </summary>
Public Class MasspropClass
    Public ConfigName As String
    Public Density, Mass, Volume, SurFaceArea As Double
    Public CenterOfMassX, CenterOfMassY, CenterOfMassZ As Double           '重心
    Public Ix_X, Ix_Y, Ix_Z, Iy_X, Iy_Y, Iy_Z, Iz_X, Iz_Y, Iz_Z As Double   '主軸の方向余弦
    Public Px, Py, Pz As Double                                            '主モーメント
    Public Lxx, Lxy, Lxz, Lyx, Lyy, Lyz, Lzx, Lzy, Lzz As Double            '重心での慣性モーメント
    Public ixx, ixy, ixz, iyx, iyy, iyz, izx, izy, izz As Double            '座標系原点での慣性モーメント
End Class
