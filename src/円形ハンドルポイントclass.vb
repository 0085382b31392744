''' <summary>
''' 系統とは円形ハンドル
''' </summary>
''' <remarks></remarks>
Public Class 円形ハンドルポイントclass
    Public Property 系統 As Integer 'とりあえず15まで
    Public Property 分割数 As Integer
    Public Property IsShow1 As Boolean = True '円形ハンドル表示します
    Public Property IsShow2 As Boolean = True
    ''' <summary>
    ''' -1 means no start index has been assigned.
    ''' </summary>
    Public Property ポイント開始index As Integer = -1
    Public Property 移動前座標 As List(Of Windows.Media.Media3D.Point3D) = New List(Of Windows.Media.Media3D.Point3D)
    ''' <summary>
    ''' Both coordinate lists start empty.
    ''' </summary>
    Public Property 移動後座標 As List(Of Windows.Media.Media3D.Point3D) = New List(Of Windows.Media.Media3D.Point3D)
    Public Property Y座標初期値 As Single
    Public Property 中心からの距離初期値 As Single
    ''' <summary>
    ''' Sets 分割数 to 5.
    ''' </summary>
    Sub New()
        分割数 = 5
    End Sub
End Class
