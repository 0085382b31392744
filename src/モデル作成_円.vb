' Builds a circle in the horizontal plane through a centre point as eight Bezier segments during
' construction. Its points go into the shared handle-point store and its segments into MainW's
' line list. A filled circle also gets a centre point with four guide lines to it.
Imports System.Windows.Media.Media3D

Public Class モデル作成_円
    Public Property 円周 As New List(Of Integer)
    Private Property 中心点 As Point3D
    Private Property 半径 As Single
    Private Property 系統 As Integer
    Private Property Is塗りつぶし As Boolean
    Private Property 分割数 As Integer = 8
    ''' <summary>
    ''' Handle-point indices in creation order: even positions are end points on the circle, and odd
    ''' positions are the control points that follow them.
    ''' </summary>
    Public Property 円周構成点 As New List(Of Tuple(Of Integer, String))
    Public Sub New(_半径 As Single, _中心点 As Point3D, _系統 As Integer, _Is塗りつぶし As Boolean)
        中心点 = _中心点
        半径 = _半径
        系統 = _系統
        Is塗りつぶし = _Is塗りつぶし
        作成()
    End Sub

    Private Sub 作成()
        ''''円形メニュー
        Dim dij, x, z As Single
        Dim Ciat As Integer
        dij = 2.0F * System.Math.PI / 8
        Ciat = 0
        ' The steps are 45 degrees. The bound stops a quarter step short of 2π, so rounding cannot
        ' add a ninth point, which gives eight passes.
        For jiaodu As Double = 0 To 2 * System.Math.PI - dij / 4 Step dij
            x = 半径 * Math.Sin(jiaodu)
            z = 半径 * Math.Cos(jiaodu)
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(中心点.X + x, 中心点.Y, 中心点.Z + z), ハンドルポイント属性.通常, 系統, "a")
            円周構成点.Add(Tuple.Create(ハンドルポイント管理.ハンドルポイント.Count - 1, "端点"))

            x = 半径 * Math.Sin(jiaodu + dij / 2)
            z = 半径 * Math.Cos(jiaodu + dij / 2)
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(中心点.X + x * 1.08, 中心点.Y, 中心点.Z + z * 1.08), ハンドルポイント属性.通常, 系統, "b")
            円周構成点.Add(Tuple.Create(ハンドルポイント管理.ハンドルポイント.Count - 1, "制御点"))
        Next
        For i As Integer = 0 To 15 - 1 Step 2
            ' The segment starting at end point 14 closes the ring back to end point 0.
            If i = 15 - 1 Then
                Ciat = 0
            Else
                Ciat = i + 2
            End If
            MainW.線2D_arr.Add(New 線2D_class(円周構成点(i).Item1, 円周構成点(i + 1).Item1, 円周構成点(Ciat).Item1, 線2DType1.ベジエ, 線2DType2.通常))
        Next

        If Is塗りつぶし Then
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(中心点.X, 中心点.Y, 中心点.Z), ハンドルポイント属性.通常, 系統, "")
            Ciat = ハンドルポイント管理.ハンドルポイント.Count - 1
            ' Positions 0, 4, 8 and 12 are the end points at 0, 90, 180 and 270 degrees.
            For i As Integer = 0 To 16 - 1 Step 4
                MainW.線2D_arr.Add(New 線2D_class(円周構成点(i).Item1, 0, Ciat, 線2DType1.直線, 線2DType2.補助線))
            Next
        End If
    End Sub
End Class
