' Builds several preset models by appending 3D handle points to the shared ハンドルポイント管理 list and
' 線2D_class line entries to 線2D_arr, and sets モデル名 and モデルコメント. Lines refer to handle points by
' their index in that list. Some routines read the current point count first and offset from it,
' so they work on a non-empty list. Others write fixed indices such as 0 to 6. Most ring-shaped
' models place points with Sin for x and Cos for z around the Y axis. Several routines add rand
' jitter, so each call produces a slightly different shape.
Imports System.Windows
Imports System.Windows.Media.Media3D


Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Builds five jittered rings, marked first, second, third, 5th and 6th. Each ring follows the
    ''' same order: add its points, then add one centre point, then add a Bezier line per anchor
    ''' pair and a straight auxiliary spoke from each anchor to that centre. Because each ring reads
    ''' the current point count as its base, the rings stack onto whatever is already in the list.
    ''' </summary>
    Private Sub DrawObj_initリズム()
        ' Every point in this model is tagged with 系統 0.
        Dim 系統 As Integer = 0
        Dim points As New List(Of Integer)
        Dim arr As New List(Of Integer)
        モデル名 = "キュアリズム"
        モデルコメント = "たおやかちゃん"
        points.Clear()
        Dim pointcount As Integer

        Dim 分割数 As Integer = 15
        ' With 15 segments each step is 2π/15 ≈ 0.419 rad (24°), stored as a Single.
        Dim 角度分割 As Single = 2 * Math.PI / 分割数
        Dim 半径 As Single = 2.0
        Dim y位置 As Single = -2.3
        Dim 幅 As Single = 0.22
        Dim 角度 As Single = 0.0
        Dim count As Integer
        Dim p(7) As Point3D
        ' Base index for this ring; p(k) of segment s lands at pointcount + 8*s + k.
        pointcount = ハンドルポイント管理.ハンドルポイント.Count

        ' 波幅 and 波幅2 place the middle anchors at 0.2 and 0.85 of a segment. 倍率 moves the controls
        ' slightly off those angles, e.g. p4 at 0.2*1.1 = 0.22 and p5 at 0.2/1.1 ≈ 0.182 of a
        ' segment.
        Dim 波幅 As Single = 0.2
        Dim 波幅2 As Single = 0.85
        Dim 倍率 As Single = 1.1

        For i = 0 To 分割数 - 1
            ' p0 to p3 are the wave's anchors: p0 sits high at radius ×1.03, p1 and p3 sit on the
            ' ring height, and p2 sits low at half a segment with radius ×0.96. p4 to p7 are their
            ' control points, high or low to match.
            p(0) = New Point3D(半径 * 1.03 * Math.Sin(角度), y位置 + 幅 * 0.9, 半径 * 1.03 * Math.Cos(角度))
            p(1) = New Point3D(半径 * Math.Sin(角度 + 角度分割 * 波幅), y位置 + 0, 半径 * Math.Cos(角度 + 角度分割 * 波幅))
            p(2) = New Point3D(半径 * 0.96 * Math.Sin(角度 + 角度分割 * 0.5), y位置 - 幅 * 0.98, 半径 * 0.96 * Math.Cos(角度 + 角度分割 * 0.5))
            p(3) = New Point3D(半径 * Math.Sin(角度 + 角度分割 * 波幅2), y位置 + 0, 半径 * Math.Cos(角度 + 角度分割 * 波幅2))

            p(4) = New Point3D(半径 * 1.04 * Math.Sin(角度 + 角度分割 * 波幅 * 倍率), y位置 + 幅, 半径 * 1.04 * Math.Cos(角度 + 角度分割 * 波幅 * 倍率))
            p(5) = New Point3D(半径 * 0.96 * Math.Sin(角度 + 角度分割 * 波幅 / 倍率), y位置 - 幅, 半径 * 0.96 * Math.Cos(角度 + 角度分割 * 波幅 / 倍率))

            p(6) = New Point3D(半径 * 0.96 * Math.Sin(角度 + 角度分割 * 波幅2 * 倍率), y位置 - 幅, 半径 * 0.96 * Math.Cos(角度 + 角度分割 * 波幅2 * 倍率))
            p(7) = New Point3D(半径 * 1.04 * Math.Sin(角度 + 角度分割 * 波幅2 / 倍率), y位置 + 幅, 半径 * 1.04 * Math.Cos(角度 + 角度分割 * 波幅2 / 倍率))

            ' Jitter is ±0.03 in x and z and ±0.015 in y.
            For j = 0 To 7
                p(j).X += rand.NextDouble * 0.06 - 0.03
                p(j).Y += rand.NextDouble * 0.03 - 0.015
                p(j).Z += rand.NextDouble * 0.06 - 0.03
            Next


            ハンドルポイント管理.ハンドルポイントAdd(p(0), ハンドルポイント属性.通常, 系統, "")
            ハンドルポイント管理.ハンドルポイントAdd(p(1), ハンドルポイント属性.通常, 系統, "")
            ハンドルポイント管理.ハンドルポイントAdd(p(2), ハンドルポイント属性.通常, 系統, "")
            ハンドルポイント管理.ハンドルポイントAdd(p(3), ハンドルポイント属性.通常, 系統, "")
            ハンドルポイント管理.ハンドルポイントAdd(p(4), ハンドルポイント属性.通常, 系統, "")
            ハンドルポイント管理.ハンドルポイントAdd(p(5), ハンドルポイント属性.通常, 系統, "")
            ハンドルポイント管理.ハンドルポイントAdd(p(6), ハンドルポイント属性.通常, 系統, "")
            ハンドルポイント管理.ハンドルポイントAdd(p(7), ハンドルポイント属性.通常, 系統, "")
            ' Indices are pushed as (anchor, control) pairs: (p0,p4), (p1,p5), (p2,p6), (p3,p7).
            ' The line loop below then reads points(i), points(i+1) and the next anchor
            ' points(i+2).
            points.Add(pointcount + 0)
            points.Add(pointcount + 4)
            points.Add(pointcount + 1)
            points.Add(pointcount + 5)
            points.Add(pointcount + 2)
            points.Add(pointcount + 6)
            points.Add(pointcount + 3)
            points.Add(pointcount + 7)
            角度 += 角度分割
            ' Each segment adds 8 points, so this ring has 120 points and 60 pairs.
            pointcount += 8
        Next


        ハンドルポイント管理.ハンドルポイントAdd(New Point3D(0, y位置 + 幅 * 1.4, 0.0), ハンドルポイント属性.通常, 系統, "")


        ' count is read after the centre point is added, so count - 1 is the centre's index.
        count = ハンドルポイント管理.ハンドルポイント.Count
        ' Pairs are visited two entries at a time. At the last pair (i = 118 here) start becomes
        ' 0, so the final curve ends at the ring's first anchor and the loop closes.
        For i = 0 To points.Count - 2 Step 2
            Dim start As Integer
            If i = points.Count - 2 Then
                start = 0
            Else
                start = i + 2
            End If
            線2D_arr.Add(New 線2D_class(points(i), points(i + 1), points(start), 線2DType1.ベジエ, 線2DType2.通常))
            線2D_arr.Add(New 線2D_class(points(i), 0, count - 1, 線2DType1.直線, 線2DType2.補助線))
        Next


        'second
        points.Clear()

        半径 = 1.9
        ' The second ring is smaller (radius 1.9) and higher, with wider wave fractions of 0.3 and
        ' 0.7.
        y位置 = -1.95
        幅 = 0.22
        角度 = 0
        ' Rebased because the first ring and its centre have already added 121 points.
        pointcount = ハンドルポイント管理.ハンドルポイント.Count

        波幅 = 0.3
        波幅2 = 0.7
        倍率 = 1.1
        For i = 0 To 分割数 - 1
            p(0) = New Point3D(半径 * 1.03 * Math.Sin(角度), y位置 + 幅 * 0.9, 半径 * 1.03 * Math.Cos(角度))
            p(1) = New Point3D(半径 * Math.Sin(角度 + 角度分割 * 波幅), y位置 + 0, 半径 * Math.Cos(角度 + 角度分割 * 波幅))
            p(2) = New Point3D(半径 * 0.96 * Math.Sin(角度 + 角度分割 * 0.5), y位置 - 幅 * 0.98, 半径 * 0.96 * Math.Cos(角度 + 角度分割 * 0.5))
            p(3) = New Point3D(半径 * Math.Sin(角度 + 角度分割 * 波幅2), y位置 + 0, 半径 * Math.Cos(角度 + 角度分割 * 波幅2))

            p(4) = New Point3D(半径 * 1.04 * Math.Sin(角度 + 角度分割 * 波幅 * 倍率), y位置 + 幅, 半径 * 1.04 * Math.Cos(角度 + 角度分割 * 波幅 * 倍率))
            p(5) = New Point3D(半径 * 0.96 * Math.Sin(角度 + 角度分割 * 波幅 / 倍率), y位置 - 幅, 半径 * 0.96 * Math.Cos(角度 + 角度分割 * 波幅 / 倍率))

            p(6) = New Point3D(半径 * 0.96 * Math.Sin(角度 + 角度分割 * 波幅2 * 倍率), y位置 - 幅, 半径 * 0.96 * Math.Cos(角度 + 角度分割 * 波幅2 * 倍率))
            p(7) = New Point3D(半径 * 1.04 * Math.Sin(角度 + 角度分割 * 波幅2 / 倍率), y位置 + 幅, 半径 * 1.04 * Math.Cos(角度 + 角度分割 * 波幅2 / 倍率))

            For j = 0 To 7
                p(j).X += rand.NextDouble * 0.06 - 0.03
                p(j).Y += rand.NextDouble * 0.03 - 0.015
                p(j).Z += rand.NextDouble * 0.06 - 0.03
            Next


            ハンドルポイント管理.ハンドルポイントAdd(p(0), ハンドルポイント属性.通常, 系統, "")
            ハンドルポイント管理.ハンドルポイントAdd(p(1), ハンドルポイント属性.通常, 系統, "")
            ハンドルポイント管理.ハンドルポイントAdd(p(2), ハンドルポイント属性.通常, 系統, "")
            ハンドルポイント管理.ハンドルポイントAdd(p(3), ハンドルポイント属性.通常, 系統, "")
            ハンドルポイント管理.ハンドルポイントAdd(p(4), ハンドルポイント属性.通常, 系統, "")
            ハンドルポイント管理.ハンドルポイントAdd(p(5), ハンドルポイント属性.通常, 系統, "")
            ハンドルポイント管理.ハンドルポイントAdd(p(6), ハンドルポイント属性.通常, 系統, "")
            ハンドルポイント管理.ハンドルポイントAdd(p(7), ハンドルポイント属性.通常, 系統, "")
            points.Add(pointcount + 0)
            points.Add(pointcount + 4)
            points.Add(pointcount + 1)
            points.Add(pointcount + 5)
            points.Add(pointcount + 2)
            points.Add(pointcount + 6)
            points.Add(pointcount + 3)
            points.Add(pointcount + 7)
            角度 += 角度分割
            pointcount += 8
        Next


        ハンドルポイント管理.ハンドルポイントAdd(New Point3D(0, y位置 + 幅 * 1.4, 0.0), ハンドルポイント属性.通常, 系統, "")


        ' Same closing and spoke logic as the first ring, now aimed at this ring's own centre.
        count = ハンドルポイント管理.ハンドルポイント.Count
        For i = 0 To points.Count - 2 Step 2
            Dim start As Integer
            If i = points.Count - 2 Then
                start = 0
            Else
                start = i + 2
            End If
            線2D_arr.Add(New 線2D_class(points(i), points(i + 1), points(start), 線2DType1.ベジエ, 線2DType2.通常))
            線2D_arr.Add(New 線2D_class(points(i), 0, count - 1, 線2DType1.直線, 線2DType2.補助線))
        Next

        'third

        points.Clear()

        半径 = 1.6
        ' The third ring uses 4 points per segment. Anchors p0 and p1 lie on the ring plane at 0
        ' and 0.5 of a segment. Controls p2 and p3 sit at 0.25 (raised) and 0.75 (lowered). The
        ' start angle is shifted back by a quarter segment.
        y位置 = -1.6
        幅 = 0.2
        角度 = -角度分割 * 0.25
        pointcount = ハンドルポイント管理.ハンドルポイント.Count

        For i = 0 To 分割数 - 1
            p(0) = New Point3D(半径 * Math.Sin(角度), y位置, 半径 * Math.Cos(角度))
            p(1) = New Point3D(半径 * Math.Sin(角度 + 角度分割 * 0.5), y位置, 半径 * Math.Cos(角度 + 角度分割 * 0.5))

            p(2) = New Point3D(半径 * Math.Sin(角度 + 角度分割 * 0.25), y位置 + 幅, 半径 * Math.Cos(角度 + 角度分割 * 0.25))
            p(3) = New Point3D(半径 * Math.Sin(角度 + 角度分割 * 0.75), y位置 - 幅, 半径 * Math.Cos(角度 + 角度分割 * 0.75))

            For j = 0 To 3
                p(j).X += rand.NextDouble * 0.06 - 0.03
                ' The y jitter here falls in [-0.06, 0), so points only move down.
                p(j).Y += rand.NextDouble * 0.06 - 0.06
                p(j).Z += rand.NextDouble * 0.06 - 0.03
            Next

            ハンドルポイント管理.ハンドルポイントAdd(p(0), ハンドルポイント属性.通常, 系統, "")
            ハンドルポイント管理.ハンドルポイントAdd(p(1), ハンドルポイント属性.通常, 系統, "")
            ハンドルポイント管理.ハンドルポイントAdd(p(2), ハンドルポイント属性.通常, 系統, "")
            ハンドルポイント管理.ハンドルポイントAdd(p(3), ハンドルポイント属性.通常, 系統, "")
            ' The pairs are (p0,p2) and (p1,p3), giving 60 points and 30 pairs for this ring.
            points.Add(pointcount + 0)
            points.Add(pointcount + 2)
            points.Add(pointcount + 1)
            points.Add(pointcount + 3)
            角度 += 角度分割
            pointcount += 4
        Next


        ハンドルポイント管理.ハンドルポイントAdd(New Point3D(0, y位置, 0.0), ハンドルポイント属性.通常, 系統, "")


        ' The spokes of this ring go to the centre at the ring's own height.
        count = ハンドルポイント管理.ハンドルポイント.Count
        For i = 0 To points.Count - 2 Step 2
            Dim start As Integer
            If i = points.Count - 2 Then
                start = 0
            Else
                start = i + 2
            End If
            線2D_arr.Add(New 線2D_class(points(i), points(i + 1), points(start), 線2DType1.ベジエ, 線2DType2.通常))
            線2D_arr.Add(New 線2D_class(points(i), 0, count - 1, 線2DType1.直線, 線2DType2.補助線))
        Next

        '5th

        points.Clear()

        半径 = 2.0
        ' The 5th ring is a nearly flat wave: 幅 0.04 at y -2.5.
        y位置 = -2.5
        幅 = 0.04
        角度 = -角度分割 * 0.25
        pointcount = ハンドルポイント管理.ハンドルポイント.Count

        For i = 0 To 分割数 - 1
            p(0) = New Point3D(半径 * Math.Sin(角度), y位置, 半径 * Math.Cos(角度))
            p(1) = New Point3D(半径 * Math.Sin(角度 + 角度分割 * 0.5), y位置, 半径 * Math.Cos(角度 + 角度分割 * 0.5))

            p(2) = New Point3D(半径 * Math.Sin(角度 + 角度分割 * 0.25), y位置 + 幅, 半径 * Math.Cos(角度 + 角度分割 * 0.25))
            p(3) = New Point3D(半径 * Math.Sin(角度 + 角度分割 * 0.75), y位置 - 幅, 半径 * Math.Cos(角度 + 角度分割 * 0.75))

            For j = 0 To 3
                p(j).X += rand.NextDouble * 0.06 - 0.03
                p(j).Y += rand.NextDouble * 0.06 - 0.06
                p(j).Z += rand.NextDouble * 0.06 - 0.03
            Next

            ハンドルポイント管理.ハンドルポイントAdd(p(0), ハンドルポイント属性.通常, 系統, "")
            ハンドルポイント管理.ハンドルポイントAdd(p(1), ハンドルポイント属性.通常, 系統, "")
            ハンドルポイント管理.ハンドルポイントAdd(p(2), ハンドルポイント属性.通常, 系統, "")
            ハンドルポイント管理.ハンドルポイントAdd(p(3), ハンドルポイント属性.通常, 系統, "")
            points.Add(pointcount + 0)
            points.Add(pointcount + 2)
            points.Add(pointcount + 1)
            points.Add(pointcount + 3)
            角度 += 角度分割
            pointcount += 4
        Next
        ハンドルポイント管理.ハンドルポイントAdd(New Point3D(0, -2.21, 0.0), ハンドルポイント属性.通常, 系統, "")


        ' Here count - 1 is the centre placed at the fixed height -2.21, not at y位置.
        count = ハンドルポイント管理.ハンドルポイント.Count
        For i = 0 To points.Count - 2 Step 2
            Dim start As Integer
            If i = points.Count - 2 Then
                start = 0
            Else
                start = i + 2
            End If
            線2D_arr.Add(New 線2D_class(points(i), points(i + 1), points(start), 線2DType1.ベジエ, 線2DType2.通常))
            線2D_arr.Add(New 線2D_class(points(i), 0, count - 1, 線2DType1.直線, 線2DType2.補助線))
        Next


        '6th
        points.Clear()

        分割数 = 30
        角度分割 = 2 * Math.PI / 分割数
        半径 = 2.0
        ' The 6th ring doubles the segment count to 30, so each step is ≈ 0.209 rad. The 4-point
        ' layout then adds 120 points and 60 pairs.
        y位置 = -2.56
        幅 = 0.025
        角度 = 0
        pointcount = ハンドルポイント管理.ハンドルポイント.Count

        For i = 0 To 分割数 - 1
            p(0) = New Point3D(半径 * Math.Sin(角度), y位置, 半径 * Math.Cos(角度))
            p(1) = New Point3D(半径 * Math.Sin(角度 + 角度分割 * 0.5), y位置, 半径 * Math.Cos(角度 + 角度分割 * 0.5))

            p(2) = New Point3D(半径 * Math.Sin(角度 + 角度分割 * 0.25), y位置 + 幅, 半径 * Math.Cos(角度 + 角度分割 * 0.25))
            p(3) = New Point3D(半径 * Math.Sin(角度 + 角度分割 * 0.75), y位置 - 幅, 半径 * Math.Cos(角度 + 角度分割 * 0.75))

            For j = 0 To 3
                p(j).X += rand.NextDouble * 0.06 - 0.03
                p(j).Y += rand.NextDouble * 0.06 - 0.06
                p(j).Z += rand.NextDouble * 0.06 - 0.03
            Next

            ハンドルポイント管理.ハンドルポイントAdd(p(0), ハンドルポイント属性.通常, 系統, "")
            ハンドルポイント管理.ハンドルポイントAdd(p(1), ハンドルポイント属性.通常, 系統, "")
            ハンドルポイント管理.ハンドルポイントAdd(p(2), ハンドルポイント属性.通常, 系統, "")
            ハンドルポイント管理.ハンドルポイントAdd(p(3), ハンドルポイント属性.通常, 系統, "")
            points.Add(pointcount + 0)
            points.Add(pointcount + 2)
            points.Add(pointcount + 1)
            points.Add(pointcount + 3)
            角度 += 角度分割
            pointcount += 4
        Next
        ハンドルポイント管理.ハンドルポイントAdd(New Point3D(0, -2.22, 0.0), ハンドルポイント属性.通常, 系統, "")

        ' The spokes go to the centre at y -2.22 added just above.
        count = ハンドルポイント管理.ハンドルポイント.Count
        For i = 0 To points.Count - 2 Step 2
            Dim start As Integer
            If i = points.Count - 2 Then
                start = 0
            Else
                start = i + 2
            End If
            線2D_arr.Add(New 線2D_class(points(i), points(i + 1), points(start), 線2DType1.ベジエ, 線2DType2.通常))
            線2D_arr.Add(New 線2D_class(points(i), 0, count - 1, 線2DType1.直線, 線2DType2.補助線))
        Next


    End Sub

    ''' <summary>
    ''' Builds a ruffled ring of radius 3 at height y初期値. Two lists are filled: one holds the points
    ''' each curve passes through, and two holds a matching control point for each. Their indices
    ''' are then joined into closed Bezier segments. Finally, two モデル作成_腰周りの円 helpers are linked to
    ''' the new points through 上下にベジエ線接続 and 連結.
    ''' </summary>
    Private Sub DrawObj_init_0624(半径 As Single, 分割数 As Integer, y初期値 As Single, 系統 As Integer)
        Dim 幅 As Single = 0.5
        Dim points As New List(Of Integer)
        Dim 線_arr As New List(Of Integer)
        Dim vec_arr As New List(Of Vector3D)

        Dim x As Single
        Dim y As Single
        Dim z As Single
        Dim i As Integer
        Dim pointcount As Integer

        モデル名 = "フリルのテスト"
        モデルコメント = "2021/06/26"


        Dim circle1 As New モデル作成_腰周りの円(1.5, -6, 1) '半径, y初期値, 系統
        Dim a As Single
        Dim r, wid, angle As Single
        分割数 = 11
        r = 3
        ' With 分割数 set to 11 just above, each step is 2π/11 ≈ 0.571 rad.
        angle = 2 * Math.PI / 分割数
        wid = 幅
        Dim unit As Single = 0.3
        ' bet ≈ -0.419 rad, so cos ≈ 0.914 and sin ≈ -0.407. With unit 0.3, offset points move
        ' about 0.274 radially and about 0.122 vertically. Outward points drop by 0.122 and inward
        ' points rise by 0.122.
        Dim bet As Single = -6.28 / 15

        Dim one As New List(Of Point3D)
        Dim two As New List(Of Point3D)

        ' The -angle/10 margin stops accumulated Single error from adding a twelfth pass near 2π.
        ' That leaves 11 passes and 44 points in each list.
        For a = 0 To 2 * Math.PI - angle / 10 Step angle
            ' Per pass, one gets an anchor at a, an outward point at a+0.25, an anchor at a+0.5
            ' and an inward point at a+0.75 of the step.
            x = r * Math.Sin(a)
            z = r * Math.Cos(a)
            y = y初期値
            one.Add(New Point3D(x, y, z))

            x = (r + unit * Math.Cos(bet)) * Math.Sin(a + angle * 0.25)
            z = (r + unit * Math.Cos(bet)) * Math.Cos(a + angle * 0.25)
            y = y初期値 + unit * Math.Sin(bet)
            one.Add(New Point3D(x, y, z))

            x = r * Math.Sin(a + angle * 0.5)
            z = r * Math.Cos(a + angle * 0.5)
            y = y初期値
            one.Add(New Point3D(x, y, z))

            x = (r - unit * Math.Cos(bet)) * Math.Sin(a + angle * 0.75)
            z = (r - unit * Math.Cos(bet)) * Math.Cos(a + angle * 0.75)
            y = y初期値 - unit * Math.Sin(bet)
            one.Add(New Point3D(x, y, z))


            ' two gets a control for each entry of one, in the same order: outward at a, outward
            ' at a+0.5, inward at a+0.5, inward at a+1. This makes each curve bulge on the same
            ' side as the point it heads toward.
            x = (r + unit * Math.Cos(bet)) * Math.Sin(a)
            z = (r + unit * Math.Cos(bet)) * Math.Cos(a)
            y = y初期値 + unit * Math.Sin(bet)
            two.Add(New Point3D(x, y, z))

            x = (r + unit * Math.Cos(bet)) * Math.Sin(a + angle * 0.5)
            z = (r + unit * Math.Cos(bet)) * Math.Cos(a + angle * 0.5)
            y = y初期値 + unit * Math.Sin(bet)
            two.Add(New Point3D(x, y, z))

            x = (r - unit * Math.Cos(bet)) * Math.Sin(a + angle * 0.5)
            z = (r - unit * Math.Cos(bet)) * Math.Cos(a + angle * 0.5)
            y = y初期値 - unit * Math.Sin(bet)
            two.Add(New Point3D(x, y, z))

            x = (r - unit * Math.Cos(bet)) * Math.Sin(a + angle)
            z = (r - unit * Math.Cos(bet)) * Math.Cos(a + angle)
            y = y初期値 - unit * Math.Sin(bet)
            two.Add(New Point3D(x, y, z))
        Next

        '------------------------------------------------------------------
        pointcount = ハンドルポイント管理.ハンドルポイント.Count
        Dim one_start As Integer


        ' one's points are stored first, at pointcount to pointcount+43, and 線_arr keeps those
        ' indices for the circle1 links below.
        For Each onepoint As Point3D In one
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(onepoint.X, onepoint.Y, onepoint.Z), ハンドルポイント属性.通常, 系統, "")
            線_arr.Add(ハンドルポイント管理.ハンドルポイント.Count - 1)
        Next

        ' Here one_start equals pointcount + 44, so the control for one's i-th point sits at
        ' one_start + i.
        one_start = ハンドルポイント管理.ハンドルポイント.Count
        For Each twopoint As Point3D In two
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(twopoint.X, twopoint.Y, twopoint.Z), ハンドルポイント属性.通常, 系統, "")
        Next
        '----------------------------------------------------------------------------

        For i = 0 To one.Count - 1
            Dim start As Integer
            ' The last point of one wraps back to the first to close the ring.
            If i = one.Count - 1 Then
                start = 0
            Else
                start = i + 1
            End If
            線2D_arr.Add(New 線2D_class(pointcount + i, one_start + i, pointcount + start, 線2DType1.ベジエ, 線2DType2.通常))
        Next

        '--------------------------------------------------------------
        one_start = ハンドルポイント管理.ハンドルポイント.Count

        ' Each point of one is passed to circle1 with the arguments 1.6, 0, 補助線 and 0.5.
        For i = 0 To 線_arr.Count - 1
            circle1.上下にベジエ線接続(線_arr(i), 1.6, 0, 線2DType2.補助線, 0.5)

        Next
        circle1.連結()

        Dim circle2 As New モデル作成_腰周りの円(1.4, -11, 0) '半径, y初期値, 系統

        ' This loop walks every second handle point added since one_start was re-read, from
        ' one_start up to Count - 2.
        For i = one_start To ハンドルポイント管理.ハンドルポイント.Count - 2 Step 2
            circle2.上下にベジエ線接続(i, 1.55, 0, 線2DType2.補助線, 0.5)
        Next
        circle2.連結()
        '----------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Builds a flower-like fan: a centre point at index 0, then three inner/outer point pairs at
    ''' indices 1 to 6, joined by ベジエ線追加_起点系統. The fixed indices need the handle point list to be
    ''' empty on entry.
    ''' </summary>
    Private Sub DrawObj_init_グレース花()
        モデル名 = "グレース花"
        モデルコメント = "キュア！！"
        Dim 系統 As Integer = 0
        Dim a As Single
        Dim b As Single
        Dim x As Single
        Dim z As Single
        Dim number As Single

        ' z holds the inner radius (2.3) and x the outer radius (3.3). b and number hold the
        ' computed x and z coordinates.
        z = 2.3
        x = 3.3
        ハンドルポイント管理.ハンドルポイントAdd(New Point3D(0, -0.4, 0), ハンドルポイント属性.通常, 系統, "")
        ' a takes the values 0.285, 0.785 and 1.285 (about 16°, 45° and 74°). That gives 3 passes,
        ' adding an inner point at odd indices 1, 3, 5 and an outer point at even indices 2, 4, 6.
        For a = 0.285 To 1.295 Step 0.5
            b = z * Math.Sin(a)
            number = z * Math.Cos(a)
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(b, -2, number), ハンドルポイント属性.通常, 系統, "")

            b = x * Math.Sin(a)
            number = x * Math.Cos(a)
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(b, -3.3, number), ハンドルポイント属性.通常, 系統, "")

        Next

        ベジエ線追加_起点系統(0, 3, 2.2, 線2DType2.通常)
        ベジエ線追加_起点系統(0, 1, 2.3, 線2DType2.通常)
        ベジエ線追加_起点系統(0, 5, 2.3, 線2DType2.通常)

        ベジエ線追加_起点系統(2, 1, 2.8, 線2DType2.通常)
        ベジエ線追加_起点系統(4, 3, 2.8, 線2DType2.通常)
        ベジエ線追加_起点系統(6, 5, 2.8, 線2DType2.通常)

        ベジエ線追加_起点系統(2, 4, 3.3, 線2DType2.通常)
        ベジエ線追加_起点系統(4, 6, 3.3, 線2DType2.通常)

        ベジエ線追加_起点系統(1, 3, 2.3, 線2DType2.通常)
        ベジエ線追加_起点系統(3, 5, 2.3, 線2DType2.通常)

    End Sub

    ''' <summary>
    ''' Builds a six-point ring of radius 2.7 at y 0 (indices 0 to 5) plus a raised point at index
    ''' 6, then joins them by fixed indices. The list must be empty on entry.
    ''' </summary>
    Private Sub DrawObj_init_最低簡略モデル()

        Dim c As Single = 2.7
        Dim a, b, angle, y As Single
        Dim 系統 As Integer = 0
        Dim number As Single

        モデル名 = "キュアコーラルの帽子"
        モデルコメント = "帽子キュア！！"
        y = 0
        angle = Math.PI / 3

        ' b steps by π/3 from 0 to 5π/3. The subtracted margin keeps a seventh pass at about 2π
        ' from repeating point 0.
        For b = 0 To 2 * Math.PI - angle / 4 - 0.01 Step angle
            a = c * Math.Sin(b)
            number = c * Math.Cos(b)
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(a, y, number), ハンドルポイント属性.通常, 系統, "")
        Next
        ハンドルポイント管理.ハンドルポイントAdd(New Point3D(2, 4, 0.3), ハンドルポイント属性.通常, 系統, "")
        線2D_arr.Add(New 線2D_class(0, 1, 2, 線2DType1.ベジエ, 線2DType2.通常))
        線2D_arr.Add(New 線2D_class(2, 3, 4, 線2DType1.ベジエ, 線2DType2.通常))

        線2D_arr.Add(New 線2D_class(2, 0, 4, 線2DType1.直線, 線2DType2.通常))
        線2D_arr.Add(New 線2D_class(4, 1, 5, 線2DType1.直線, 線2DType2.通常))
        線2D_arr.Add(New 線2D_class(5, 3, 0, 線2DType1.直線, 線2DType2.通常))
        線2D_arr.Add(New 線2D_class(2, 0, 6, 線2DType1.直線, 線2DType2.通常))
        線2D_arr.Add(New 線2D_class(6, 0, 0, 線2DType1.直線, 線2DType2.通常))


        線2D_arr.Add(New 線2D_class(4, 0, 0, 線2DType1.直線, 線2DType2.補助線))
        線2D_arr.Add(New 線2D_class(4, 3, 0, 線2DType1.ベジエ, 線2DType2.補助線))


    End Sub

    ''' <summary>
    ''' Builds five モデル作成_円 rings stacked along y. Auxiliary straight lines then join matching
    ''' circumference entries: from circle1 to circle2, and from circle2 to circle5.
    ''' </summary>
    Private Sub DrawObj_init_コーラルの帽子()
        モデル名 = "キュアコーラルの帽子"
        モデルコメント = "帽子キュア！！"

        Dim i As Integer
        Dim circle1 As New モデル作成_円(20, New Point3D(0, 10, 0), 0, True) '半径,中心,系統,上下に隔てなく自動でベジエ線に
        Dim circle2 As New モデル作成_円(15, New Point3D(0, 4, 0), 0, False) '半径,中心,系統,上下に隔てなく自動でベジエ線に
        Dim circle3 As New モデル作成_円(15, New Point3D(0, 2.4, 0), 0, False) '半径,中心,系統,上下に隔てなく自動でベジエ線に
        Dim circle4 As New モデル作成_円(15, New Point3D(0, 0.8, 0), 0, False) '半径,中心,系統,上下に隔てなく自動でベジエ線に
        Dim circle5 As New モデル作成_円(15, New Point3D(0, -0.8, 0), 0, False) '半径,中心,系統,上下に隔てなく自動でベジエ線に
        ' Index i comes from circle1's count and reads circle1's tags. The lines therefore rely on
        ' circle2 and circle5 having at least that many 円周構成点 in the same order. Entries tagged
        ' "制御点" are skipped so only non-control entries get lines.
        For i = 0 To circle1.円周構成点.Count - 1
            If circle1.円周構成点(i).Item2 <> "制御点" Then
                線2D_arr.Add(New 線2D_class(circle1.円周構成点(i).Item1, 0, circle2.円周構成点(i).Item1, 線2DType1.直線, 線2DType2.補助線))
            End If

        Next
        For i = 0 To circle1.円周構成点.Count - 1
            If circle1.円周構成点(i).Item2 <> "制御点" Then
                線2D_arr.Add(New 線2D_class(circle2.円周構成点(i).Item1, 0, circle5.円周構成点(i).Item1, 線2DType1.直線, 線2DType2.補助線))
            End If
        Next
    End Sub

End Class
