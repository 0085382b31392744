' Keeps a ring at a fixed height around the vertical axis, and projects existing handle points
' onto it by their angle. Callers add ring points through the two connecting methods, which also
' join each new ring point to its source point. After that, one call to 連結 sorts the ring points
' by angle and links them with straight lines.
Imports System.Windows.Media.Media3D

Public Class モデル作成_腰周りの円
    Public Property 系統 As Integer
    Public Property 半径 As Single
    Public Property Y座標 As Single
    ''' <summary>
    ''' Each entry holds the angle in degrees, the position and the handle-point index of a ring
    ''' point.
    ''' </summary>
    Public Property 点 As List(Of Tuple(Of Single, Point3D, Integer))
    Dim comp As Comparison(Of Tuple(Of Single, Point3D, Integer))

    Public Sub New(_半径 As Single, _Y座標 As Single, _系統 As Integer)
        comp = Function(a As Tuple(Of Single, Point3D, Integer), b As Tuple(Of Single, Point3D, Integer))
                   Return a.Item1.CompareTo(b.Item1)
               End Function
        半径 = _半径
        Y座標 = _Y座標
        点 = New List(Of Tuple(Of Single, Point3D, Integer))
        系統 = _系統
    End Sub

    Public Sub 連結()
        点.Sort(comp)
        Dim ix1, ix2, Ciant, Ciant2 As Integer
        ' The last point joins back to the first, so the ring closes. A single point joins to
        ' itself, and an empty list adds no lines.
        For Ciant = 0 To 点.Count - 1
            If (Ciant = 点.Count - 1) Then
                Ciant2 = 0
            Else
                Ciant2 = Ciant + 1
            End If
            ix1 = 点(Ciant).Item3
            ix2 = 点(Ciant2).Item3
            MainW.線2D_arr.Add(New 線2D_class(ix1, 0, ix2, 線2DType1.直線, 線2DType2.通常))
        Next
    End Sub

    Sub 上下にベジエ線接続(i0 As Integer, 縦中間点r As Single, 縦中間点系統 As Integer, 線type As 線2DType2, 上下分配比率 As Single)
        Dim p3_0, p3_追加分点, p3_制御点 As Point3D
        Dim 角度 As Single, ix3 As Integer
        p3_0 = ハンドルポイント管理.ハンドルポイント(i0).point_3D
        角度 = MainW.atn2ToJiaodu(p3_0.X, p3_0.Z)
        p3_追加分点 = get追加点座標(角度)
        p3_制御点 = MainW.制御点位置(p3_0, p3_追加分点, 縦中間点r * 1.1, 上下分配比率)
        ハンドルポイント管理.ハンドルポイントAdd(p3_追加分点, ハンドルポイント属性.通常, 系統, "")
        ハンドルポイント管理.ハンドルポイントAdd(p3_制御点, ハンドルポイント属性.通常, 縦中間点系統, "")
        ' ix3 is the control point's index, and ix3 - 1 is the ring point added just before it.
        ix3 = ハンドルポイント管理.ハンドルポイント.Count() - 1
        点_add(角度, p3_追加分点, ix3 - 1)
        MainW.線2D_arr.Add(New 線2D_class(ix3 - 1, ix3, i0, 線2DType1.ベジエ, 線type))
    End Sub

    Sub 上下に直線接続(i0 As Integer, 縦中間点系統 As Integer, 線type As 線2DType2)
        Dim p3_0 As Point3D
        Dim 角度 As Single, ix3 As Integer
        p3_0 = ハンドルポイント管理.ハンドルポイント(i0).point_3D
        角度 = MainW.atn2ToJiaodu(p3_0.X, p3_0.Z)
        Dim p3_追加分点 = get追加点座標(角度)
        ハンドルポイント管理.ハンドルポイントAdd(p3_追加分点, ハンドルポイント属性.通常, 系統, "")
        ' This uses Count, not Count - 1, so ix3 - 1 here is the ring point just added.
        ix3 = ハンドルポイント管理.ハンドルポイント.Count()
        点_add(角度, p3_追加分点, ix3 - 1)
        MainW.線2D_arr.Add(New 線2D_class(ix3 - 1, 0, i0, 線2DType1.直線, 線type))
    End Sub

    Sub 点_add(角度 As Single, p3 As Point3D, ix As Integer)
        ' Angles over 360 are reduced by modulo, and negative angles are raised by a single turn,
        ' before the point is stored and later sorted.
        If 角度 > 360 Then
            角度 = 角度 Mod 360
        End If
        If 角度 < 0 Then
            角度 += 360
        End If
        Dim t1 As Tuple(Of Single, Point3D, Integer) = Tuple.Create(角度, p3, ix)
        ' Contains compares tuples by value, so the same angle, position and index is stored only
        ' once.
        If Not 点.Contains(t1) Then
            点.Add(t1)
        End If
    End Sub

    Function get追加点座標(角度 As Single) As Point3D
        If 角度 > 360 Then
            角度 = 角度 Mod 360
        End If
        If 角度 < 0 Then
            角度 += 360
        End If
        Dim x, z As Single
        Dim rad As Double = System.Math.PI / 180 * 角度
        ' Angles are measured from +Z toward +X, so 90 degrees gives (半径, Y座標, 0).
        x = 半径 * Math.Sin(rad)
        z = 半径 * Math.Cos(rad)
        Return New Point3D(x, Y座標, z)
    End Function

End Class
