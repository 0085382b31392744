' Builds several preset models by appending handle points to ハンドルポイント管理 and line records to
' 線2D_arr, both shared across MainWindow. Each routine places points by radius, height and angle
' through Setハンドルポイントat度, by name through Setハンドルポイント, or directly through ハンドルポイントAdd. It then
' joins them with Bézier or straight 線2D_class entries that refer to points by list position, or
' by name through 線2D_arr_Add2. Rings handed to モデル作成_腰周りの円 are attached point by point and then
' closed with 連結. Several routines use literal list positions, so they depend on how many points
' exist before they run.
Imports System.Windows.Media.Media3D

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Places two points straight below and above center at distance r1, then a column of three
    ''' points at each of five angles on a circle of radius r2 around center. Each column gives two
    ''' Bézier lines: bottom pole through the lower point to the middle point, and middle point
    ''' through the upper point to the top pole.
    ''' </summary>
    Private Sub 球を描く()

        Dim r0, th, d0 As Single
        Dim p0 As Integer
        Dim 分割数 As Integer = 5

        Dim r1 As Double = 2.6
        Dim r2 As Double = 2.6
        Dim center As New Point3D(1, 4, -4)

        ハンドルポイント管理.ハンドルポイントAdd(New Point3D(center.X, center.Y - r1, center.Z), ハンドルポイント属性.通常, 0, "")
        ' Reading Count - 1 right after an add gives the index of the point just added; sqc_s and
        ' p0 use the same pattern.
        Dim sqc_n As Integer = ハンドルポイント管理.ハンドルポイント.Count - 1
        ハンドルポイント管理.ハンドルポイントAdd(New Point3D(center.X, center.Y + r1, center.Z), ハンドルポイント属性.通常, 0, "")
        Dim sqc_s As Integer = ハンドルポイント管理.ハンドルポイント.Count - 1

        th = 2 * Math.PI / 分割数
        Dim temp As New List(Of Integer)

        ' The stop value is a quarter step short of 2π, so Single rounding in alpha cannot add a
        ' sixth pass at 2π that would repeat the column at 0. The loop runs for alpha = 0, th,
        ' 2th, 3th and 4th.
        Dim lastpp As Single = 2 * Math.PI - th / 4

        For alpha As Single = 0 To lastpp Step th

            ' Sin drives X and Cos drives Z, so alpha = 0 gives r0 = 1 and d0 = -4 + 2.6 = -1.4,
            ' and the points (1, 1.4, -1.4), (1, 4, -1.4) and (1, 6.6, -1.4).
            r0 = center.X + r2 * Math.Sin(alpha)
            d0 = center.Z + r2 * Math.Cos(alpha)

            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(r0, center.Y - r1, d0), ハンドルポイント属性.通常, 0, "")
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(r0, center.Y, d0), ハンドルポイント属性.通常, 0, "")
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(r0, center.Y + r1, d0), ハンドルポイント属性.通常, 0, "")

            ' The three adds are consecutive, so p0 is the top point, p0 - 1 the middle and p0 - 2
            ' the bottom, which the two lines below rely on.
            p0 = ハンドルポイント管理.ハンドルポイント.Count - 1

            線2D_arr.Add(New 線2D_class(sqc_n, p0 - 2, p0 - 1, 線2DType1.ベジエ, 線2DType2.通常))
            線2D_arr.Add(New 線2D_class(p0 - 1, p0, sqc_s, 線2DType1.ベジエ, 線2DType2.通常))

        Next

    End Sub
    ''' <summary>
    ''' Sets the model name and comment and lays out an 18-point outline at height -5. It joins the
    ''' outline into a closed loop of Bézier and straight segments, attaches every outline point to
    ''' a モデル作成_腰周りの円, and adds straight lines between fixed positions after that helper is closed.
    ''' </summary>
    Private Sub DrawObj_initちゆ()
        Dim i As Integer
        Dim pn, iro As Integer
        Dim level, z_level, inSpace As Single
        Dim mother As List(Of Integer)
        Dim TM As モデル作成_腰周りの円

        モデル名 = "すこやか中制服"
        モデルコメント = "ヒープリ"

        iro = 0
        pn = 1

        ' Points alternate between two radii, 3.4 and 2.8. The angles are listed out of order (35
        ' before 25), so list order, not angle order, sets the indices ベジエ線追加_平均高さ uses.
        level = 3.4
        inSpace = -5
        z_level = 2.8

        mother = New List(Of Integer)
        mother.Add(Setハンドルポイントat度(level, inSpace, 0, iro))
        mother.Add(Setハンドルポイントat度(level, inSpace, 35, iro))
        mother.Add(Setハンドルポイントat度(z_level, inSpace, 25, iro))
        mother.Add(Setハンドルポイントat度(level, inSpace, 75, iro))
        mother.Add(Setハンドルポイントat度(z_level, inSpace, 65, iro))
        mother.Add(Setハンドルポイントat度(z_level, inSpace, 115, iro))
        mother.Add(Setハンドルポイントat度(level, inSpace, 105, iro))
        mother.Add(Setハンドルポイントat度(z_level, inSpace, 155, iro))
        mother.Add(Setハンドルポイントat度(level, inSpace, 145, iro))
        mother.Add(Setハンドルポイントat度(level, inSpace, 180, iro))
        mother.Add(Setハンドルポイントat度(level, inSpace, 215, iro))
        mother.Add(Setハンドルポイントat度(z_level, inSpace, 205, iro))
        mother.Add(Setハンドルポイントat度(level, inSpace, 255, iro))
        mother.Add(Setハンドルポイントat度(z_level, inSpace, 245, iro))
        mother.Add(Setハンドルポイントat度(z_level, inSpace, 295, iro))
        mother.Add(Setハンドルポイントat度(level, inSpace, 285, iro))
        mother.Add(Setハンドルポイントat度(z_level, inSpace, 335, iro))
        mother.Add(Setハンドルポイントat度(level, inSpace, 325, iro))


        ' The literal 0 to 17 are list positions, so they match the eighteen points above only if
        ' the list was empty on entry. Spans whose ends both sit at radius 3.4 (0–1, 8–9, 9–10,
        ' 17–0) get 3 as the third argument; the rest get 3.3.
        level = 3.3
        ベジエ線追加_平均高さ(0, 1, 3, 線2DType2.通常, iro)
        ベジエ線追加_平均高さ(2, 3, level, 線2DType2.通常, iro)
        ベジエ線追加_平均高さ(4, 5, level, 線2DType2.通常, iro)
        ベジエ線追加_平均高さ(6, 7, level, 線2DType2.通常, iro)
        ベジエ線追加_平均高さ(8, 9, 3, 線2DType2.通常, iro)
        ベジエ線追加_平均高さ(9, 10, 3, 線2DType2.通常, iro)
        ベジエ線追加_平均高さ(11, 12, level, 線2DType2.通常, iro)
        ベジエ線追加_平均高さ(13, 14, level, 線2DType2.通常, iro)
        ベジエ線追加_平均高さ(15, 16, level, 線2DType2.通常, iro)
        ベジエ線追加_平均高さ(17, 0, 3, 線2DType2.通常, iro)

        線2D_arr.Add(New 線2D_class(1, 0, 2, 線2DType1.直線, 線2DType2.通常))
        線2D_arr.Add(New 線2D_class(3, 0, 4, 線2DType1.直線, 線2DType2.通常))
        線2D_arr.Add(New 線2D_class(5, 0, 6, 線2DType1.直線, 線2DType2.通常))
        線2D_arr.Add(New 線2D_class(7, 0, 8, 線2DType1.直線, 線2DType2.通常))
        線2D_arr.Add(New 線2D_class(10, 0, 11, 線2DType1.直線, 線2DType2.通常))
        線2D_arr.Add(New 線2D_class(12, 0, 13, 線2DType1.直線, 線2DType2.通常))
        線2D_arr.Add(New 線2D_class(14, 0, 15, 線2DType1.直線, 線2DType2.通常))
        線2D_arr.Add(New 線2D_class(16, 0, 17, 線2DType1.直線, 線2DType2.通常))

        ' The straight lines above fill the gaps the Bézier calls leave (1–2, 3–4, 5–6, 7–8,
        ' 10–11, 12–13, 14–15, 16–17), so every neighbour pair in list order is joined once and
        ' the loop closes at 17–0.
        TM = New モデル作成_腰周りの円(2, -1, pn)
        For Each i In mother
            TM.上下にベジエ線接続(i, 2, pn, 線2DType2.通常, 0.4)
        Next
        ' 連結 runs once, after all eighteen points are attached. The literal positions 28 to 62
        ' used below lie past the outline and count on exactly what the helper calls have
        ' appended.
        TM.連結()
        線2D_arr.Add(New 線2D_class(28, 0, 30, 線2DType1.直線, 線2DType2.通常))
        線2D_arr.Add(New 線2D_class(62, 0, 28, 線2DType1.直線, 線2DType2.通常))

        線2D_arr.Add(New 線2D_class(32, 0, 34, 線2DType1.直線, 線2DType2.通常))
        線2D_arr.Add(New 線2D_class(36, 0, 38, 線2DType1.直線, 線2DType2.通常))
        線2D_arr.Add(New 線2D_class(58, 0, 60, 線2DType1.直線, 線2DType2.通常))
        線2D_arr.Add(New 線2D_class(54, 0, 56, 線2DType1.直線, 線2DType2.通常))
        線2D_arr.Add(New 線2D_class(50, 0, 52, 線2DType1.直線, 線2DType2.通常))
        線2D_arr.Add(New 線2D_class(48, 0, 46, 線2DType1.直線, 線2DType2.通常))
        線2D_arr.Add(New 線2D_class(44, 0, 46, 線2DType1.直線, 線2DType2.通常))
        線2D_arr.Add(New 線2D_class(40, 0, 42, 線2DType1.直線, 線2DType2.通常))

    End Sub

    ''' <summary>
    ''' Builds two rings around the vertical axis. The upper ring has 20 randomly jittered scallops,
    ''' and its main points are attached to TM as 補助線. The lower ring has 24 narrow point pairs
    ''' joined by Bézier spans, and each of its points is attached to TM0. Because rand supplies the
    ''' jitter, the upper ring differs on every run.
    ''' </summary>
    Private Sub DrawObj_initDarkコーラル()
        Dim i, r, sp, last_sp As Integer
        Dim z0, z1 As Single
        Dim huku_size As Single

        Dim hp1, hp0 As ハンドルポイントclass
        Dim iro As Integer = 0
        Dim p1 As Integer = 1
        Dim p0 As Integer = 2

        Dim target1, target2 As New List(Of Integer)
        Dim level, rs, y2, y3, deg, ss1, ss2 As Single
        Dim sp2 As Integer
        Dim c2 As Point3D
        Dim TM, TM0 As モデル作成_腰周りの円
        Dim cnt As Integer

        TM = New モデル作成_腰周りの円(0.3, -0.1, iro)
        TM0 = New モデル作成_腰周りの円(0.32, -0.1, iro)

        モデル名 = "ダークコーラル"
        モデルコメント = "なにがカワイさよ！"
        'メイド付属品であるスカートチューブの作成
        target1.Clear()

        '上と下
        cnt = 20

        ' deg is 2π/cnt turned into degrees. With cnt = 20 it is 18, so main points fall at 0, 18,
        ' 36 and so on, with each helper point half a step later.
        deg = CSng(2 * Math.PI / cnt) * (180 / Math.PI)


        level = 2 'おなかの高さ
        y2 = -2.3 '変な帽子の高さ
        ss1 = 0 'おなかの細い度
        For i = 0 To cnt - 1 Step 1

            ' rs is uniform in [-0.1, 0.1) and is drawn again before the second point, so the two
            ' points of a step get separate vertical jitter.
            rs = rand.NextDouble * 0.2 - 0.1

            '中央から離れる移動距離を計算する時、半径が0である時、中央は0位置にあって
            ss2 = 0.017453292519943295 * Math.Abs(90 - ss1 / 2)
            ' 0.017453292519943295 is π/180, so z1 = -0.7·cos(|90 - ss1/2| degrees). That gives 0
            ' at ss1 = 0, about -0.495 at 90 and -0.7 at 180. The radius level - 0.8·z1 therefore
            ' grows from 2 to 2.56, and the height drops by up to 0.7 toward 180.
            z1 = -Math.Cos(ss2) * 0.7
            Setハンドルポイントat度(level - z1 * 0.8, y2 + rs + z1, ss1, p0)

            target1.Add(ハンドルポイント管理.ハンドルポイント.Count - 1)
            ' Only the main point of each step is attached to TM. The second argument is 1.4 plus
            ' half of |z1|: 1.4 at 0 degrees and 1.75 at 180.
            TM.上下にベジエ線接続(ハンドルポイント管理.ハンドルポイント.Count - 1, 1.4 + Math.Abs(z1 / 2), p1, 線2DType2.補助線, 0.3)
            ' huku_size alternates sign with i. It lies in (-0.3, 0] on even steps and in [0, 0.3)
            ' on odd ones, so alternate helper points move in or out.
            If i Mod 2 = 0 Then
                huku_size = -rand.NextDouble * 0.3
            Else
                huku_size = rand.NextDouble * 0.3
            End If
            rs = rand.NextDouble * 0.2 - 0.1
            ' The helper point reuses z1 from the main point's angle, not from its own half-step
            ' angle.
            Setハンドルポイントat度(level + huku_size - z1 * 0.8, y2 + rs + z1, ss1 + deg / 2, p0)

            ' target1 alternates main and helper indices: even positions hold main points and odd
            ' positions hold helpers.
            target1.Add(ハンドルポイント管理.ハンドルポイント.Count - 1)

            ss1 = ss1 + deg

        Next

        For i = 0 To cnt * 2 - 1 Step 2

            ' Each pass makes one Bézier from main point i through helper i + 1 to the next main
            ' point. At i = 38 the next main point wraps to position 0, closing the ring with 20
            ' spans.
            If i = (cnt - 1) * 2 Then
                r = 0
            Else
                r = i + 2
            End If

            線2D_arr.Add(New 線2D_class(target1(i), target1(i + 1), target1(r), 線2DType1.ベジエ, 線2DType2.通常))

        Next

        'おなか下の形

        target1.Clear()
        ' cnt = 24 gives deg = 15. r is set again to the start angle -10 because the wrap loop
        ' above left it at 0.
        cnt = 24
        r = -10 '細い部分の高さ
        deg = CSng(2 * Math.PI / cnt) * (180 / Math.PI)


        level = 1.8
        y2 = -2
        ss1 = r
        ' sp2 is the position of the first pair, kept so the last step can link back to it.
        sp2 = ハンドルポイント管理.ハンドルポイント.Count


        ' Each stop is a pair of points 0.08·deg apart, which is 1.2 degrees here. The first pair
        ' sits at y = -2, without the z1 offset the later pairs get.
        Setハンドルポイントat度(level, y2, ss1, p0)
        Setハンドルポイントat度(level, y2, ss1 + deg * 0.08, p0)
        y2 = -1.9
        sp = sp2
        ' Each pass adds the next pair at ss1 + deg, except the last pass, which adds nothing and
        ' links back to the first pair. Pairs land at -10, 5, 20 … 335, and step 23 joins 335 to
        ' -10.
        For i = 0 To cnt - 1 Step 1


            '中央から離れる移動距離を計算する時、半径が0である時、中央は0位置にあって
            ss2 = 0.017453292519943295 * Math.Abs(90 - ss1 / 2)
            ' This z1 belongs to the angle before the step. The Else branch overwrites it, but it
            ' survives into the final wrap step, where it sets that span's third argument.
            z1 = -Math.Cos(ss2) * 0.7

            ss1 = ss1 + deg

            If i = cnt - 1 Then
                ss1 = r
                last_sp = sp2
            Else
                ss2 = 0.017453292519943295 * Math.Abs(90 - ss1 / 2)
                z1 = -Math.Cos(ss2) * 0.7
                Setハンドルポイントat度(level - z1 * 0.8, y2 + z1, ss1, p0)
                Setハンドルポイントat度(level - z1 * 0.8, y2 + z1, ss1 + deg * 0.08, p0)
                ' Two points were just appended, so Count - 2 is the first point of the new pair.
                last_sp = ハンドルポイント管理.ハンドルポイント.Count - 2
            End If

            hp1 = ハンドルポイント管理.ハンドルポイント(sp + 1)

            hp0 = ハンドルポイント管理.ハンドルポイント(last_sp)

            ' y3 is the average height of the two span ends minus 0.5, so each span between pairs
            ' is given a height half a unit below its ends.
            y3 = (hp1.point_3D.Y + hp0.point_3D.Y) / 2 - 0.5

            ベジエ線追加(sp + 1, last_sp, 2.2 - z1 * 0.5, y3, 線2DType2.通常, p0)

            線2D_arr.Add(New 線2D_class(sp, 0, sp + 1, 線2DType1.直線, 線2DType2.通常))
            ' Both points of every pair are collected, 48 indices in all, for the TM0 pass below.
            target1.Add(sp)
            target1.Add(sp + 1)

            ' Moving sp to the new pair makes the next pass start where this one ended.
            sp = last_sp

        Next

        For Each sp In target1
            c2 = ハンドルポイント管理.ハンドルポイント(sp).point_3D
            ' Each point's angle is recovered from its X and Z. The same |90 - angle/2| cosine
            ' form is then applied, this time without the minus sign, to scale TM0's second
            ' argument.
            z1 = atn2ToJiaodu(c2.X, c2.Z)

            '中央から離れる移動距離を計算する時、半径が0である時、中央は0位置にあって
            ss1 = 0.017453292519943295 * Math.Abs(90 - z1 / 2)
            z0 = Math.Cos(ss1) * 0.7

            TM0.上下にベジエ線接続(sp, 1.1 + z0 * 0.8, p1, 線2DType2.通常, 0.3)

        Next


        ' Both helpers are closed only after all their points are attached: TM received its points
        ' in the first loop and TM0 in the last one.
        TM.連結()
        TM0.連結()


    End Sub

    ''' <summary>
    ''' Follows the same steps as DrawObj_initDarkコーラル with different figures: helpers built with
    ''' 0.5 and -0.3 or -0.1, an upper ring at level 1.8, and a lower ring of 14 pairs.
    ''' </summary>
    Private Sub DrawObj_initコーラル()
        Dim i, r, sp, last_sp As Integer
        Dim z0, z1 As Single
        Dim huku_size As Single

        Dim hp1, hp0 As ハンドルポイントclass
        Dim iro As Integer = 0
        Dim p1 As Integer = 1
        Dim p0 As Integer = 2

        Dim target1, target2 As New List(Of Integer)
        Dim level, rs, y2, y3, deg, ss1, ss2 As Single
        Dim sp2 As Integer
        Dim c2 As Point3D
        Dim TM As モデル作成_腰周りの円
        Dim TM0 As モデル作成_腰周りの円
        Dim cnt As Integer

        モデル名 = "キュアコーラル"
        モデルコメント = "きらめく宝石！"

        TM = New モデル作成_腰周りの円(0.5, -0.3, iro)
        TM0 = New モデル作成_腰周りの円(0.5, -0.1, iro)

        'メイド付属品であるスカートチューブの作成
        target1.Clear()

        '上と下
        cnt = 20

        deg = CSng(2 * Math.PI / cnt) * (180 / Math.PI)


        ' With level 1.8, the upper ring's main points run from radius 1.8 at 0 degrees to 1.8 +
        ' 0.56 = 2.36 at 180.
        level = 1.8
        y2 = -2.3
        ss1 = 0
        For i = 0 To cnt - 1 Step 1

            rs = rand.NextDouble * 0.2 - 0.1

            '中央から離れる移動距離を計算する時、半径が0である時、中央は0位置にあって
            ss2 = 0.017453292519943295 * Math.Abs(90 - ss1 / 2)
            z1 = -Math.Cos(ss2) * 0.7
            Setハンドルポイントat度(level - z1 * 0.8, y2 + rs + z1, ss1, p0)

            target1.Add(ハンドルポイント管理.ハンドルポイント.Count - 1)
            TM.上下にベジエ線接続(ハンドルポイント管理.ハンドルポイント.Count - 1, 1.4 + Math.Abs(z1 / 2), p1, 線2DType2.補助線, 0.3)
            If i Mod 2 = 0 Then
                huku_size = -rand.NextDouble * 0.3
            Else
                huku_size = rand.NextDouble * 0.3
            End If
            rs = rand.NextDouble * 0.2 - 0.1
            Setハンドルポイントat度(level + huku_size - z1 * 0.8, y2 + rs + z1, ss1 + deg / 2, p0)

            target1.Add(ハンドルポイント管理.ハンドルポイント.Count - 1)

            ss1 = ss1 + deg

        Next

        For i = 0 To cnt * 2 - 1 Step 2

            If i = (cnt - 1) * 2 Then
                r = 0
            Else
                r = i + 2
            End If

            線2D_arr.Add(New 線2D_class(target1(i), target1(i + 1), target1(r), 線2DType1.ベジエ, 線2DType2.通常))

        Next

        'おなか下の形

        target1.Clear()
        ' cnt = 14 makes deg about 25.71 degrees, so each pair spans about 2.06 degrees. The last
        ' pair, at about -10 + 13·25.71 ≈ 324.3, links back to the first.
        cnt = 14
        r = -10 '細い部分の高さ
        deg = CSng(2 * Math.PI / cnt) * (180 / Math.PI)


        level = 1.8
        y2 = -2
        ss1 = r
        sp2 = ハンドルポイント管理.ハンドルポイント.Count


        Setハンドルポイントat度(level, y2, ss1, p0)
        Setハンドルポイントat度(level, y2, ss1 + deg * 0.08, p0)
        y2 = -1.9
        sp = sp2
        For i = 0 To cnt - 1 Step 1


            '中央から離れる移動距離を計算する時、半径が0である時、中央は0位置にあって
            ss2 = 0.017453292519943295 * Math.Abs(90 - ss1 / 2)
            z1 = -Math.Cos(ss2) * 0.7

            ss1 = ss1 + deg

            If i = cnt - 1 Then
                ss1 = r
                last_sp = sp2
            Else
                ss2 = 0.017453292519943295 * Math.Abs(90 - ss1 / 2)
                z1 = -Math.Cos(ss2) * 0.7
                Setハンドルポイントat度(level - z1 * 0.8, y2 + z1, ss1, p0)
                Setハンドルポイントat度(level - z1 * 0.8, y2 + z1, ss1 + deg * 0.08, p0)
                last_sp = ハンドルポイント管理.ハンドルポイント.Count - 2
            End If

            hp1 = ハンドルポイント管理.ハンドルポイント(sp + 1)

            hp0 = ハンドルポイント管理.ハンドルポイント(last_sp)

            y3 = (hp1.point_3D.Y + hp0.point_3D.Y) / 2 - 0.5

            ベジエ線追加(sp + 1, last_sp, 2.2 - z1 * 0.5, y3, 線2DType2.通常, p0)

            線2D_arr.Add(New 線2D_class(sp, 0, sp + 1, 線2DType1.直線, 線2DType2.通常))
            target1.Add(sp)
            target1.Add(sp + 1)

            sp = last_sp

        Next

        ' TM0 receives all 28 pair points, two for each of the 14 stops.
        For Each sp In target1
            c2 = ハンドルポイント管理.ハンドルポイント(sp).point_3D
            z1 = atn2ToJiaodu(c2.X, c2.Z)

            '中央から離れる移動距離を計算する時、半径が0である時、中央は0位置にあって
            ss1 = 0.017453292519943295 * Math.Abs(90 - z1 / 2)
            z0 = Math.Cos(ss1) * 0.7

            TM0.上下にベジエ線接続(sp, 1.1 + z0 * 0.8, p1, 線2DType2.通常, 0.3)

        Next


        TM.連結()
        TM0.連結()


    End Sub

    ''' <summary>
    ''' Builds two rings of point pairs at heights -2 and -1, each drawn with Bézier spans plus a
    ''' closed 補助線 outline. It then adds two mirrored chains of named points with 寄せ点と補助線追加 run on
    ''' their odd points, and an inner set of named curves that meet at point 24.
    ''' </summary>
    Private Sub DrawObj_initフォンテーヌ()
        Dim i, r, j, sp0, sp1, sp2 As Integer
        Dim dlt, rad, y, x As Single
        Dim hp0 As Integer = 0
        Dim target0, target1 As New List(Of Integer)


        '上の円のところのみ

        j = 12



        r = -10 '細い部分の高さ
        ' j = 12 gives rad = 30 degrees. Pairs start at -10, 20, 50 … 320, and each second point
        ' is 0.7·rad = 21 degrees further on.
        rad = CSng(2 * Math.PI / j) * (180 / Math.PI)

        dlt = 2 '深さそれに
        y = -2

        sp2 = ハンドルポイント管理.ハンドルポイント.Count
        sp0 = sp2
        x = r

        Setハンドルポイントat度(dlt, y, x, hp0)
        target0.Add(ハンドルポイント管理.ハンドルポイント.Count - 1)
        Setハンドルポイントat度(dlt, y, x + rad * 0.7, hp0)
        target0.Add(ハンドルポイント管理.ハンドルポイント.Count - 1)

        sp1 = sp2

        ' Each pass draws two Bézier spans: from the pair's first point to its second, and from
        ' its second point to the next pair's first. Both spans use hp0 + 1 as the last argument,
        ' while the points use hp0. The final pass links back to sp2.
        For i = 0 To j - 1 Step 1

            x = x + rad

            If i = j - 1 Then
                x = r
                sp0 = sp2
            Else
                Setハンドルポイントat度(dlt, y, x, hp0)
                target0.Add(ハンドルポイント管理.ハンドルポイント.Count - 1)
                Setハンドルポイントat度(dlt, y, x + rad * 0.7, hp0)
                target0.Add(ハンドルポイント管理.ハンドルポイント.Count - 1)
                sp0 = ハンドルポイント管理.ハンドルポイント.Count - 2
            End If


            '次に相手候補の変数
            ベジエ線追加(sp1, sp1 + 1, 2.4, -2.8, 線2DType2.通常, hp0 + 1)

            ベジエ線追加(sp1 + 1, sp0, 2.4, -2.4, 線2DType2.通常, hp0 + 1)

            sp1 = sp0
        Next

        ' Joins each collected point to the next and the last back to the first, giving a closed
        ' 24-point 補助線 outline. This loop leaves r at 0.
        For i = 0 To target0.Count - 1 Step 1

            If i = target0.Count - 1 Then
                r = 0
            Else
                r = i + 1
            End If
            線2D_arr.Add(New 線2D_class(target0(i), 0, target0(r), 線2DType1.直線, 線2DType2.補助線))
        Next


        ' j = 9 gives rad = 40 degrees and a pair offset of 0.5·rad = 20. Pairs sit at -10, 30 …
        ' 310 at y = -1, and the spans use heights y - 0.7 = -1.7 and y + 0.35 = -0.65.
        j = 9
        target0.Clear()
        ' r must return to -10 because the loop above left it at 0. The second ring therefore
        ' starts at the same angle as the first.
        r = -10 '細い部分の高さ
        rad = CSng(2 * Math.PI / j) * (180 / Math.PI)

        dlt = 2 '深さそれに
        y = -1

        sp2 = ハンドルポイント管理.ハンドルポイント.Count
        sp0 = sp2
        x = r

        Setハンドルポイントat度(dlt, y, x, hp0)
        target0.Add(ハンドルポイント管理.ハンドルポイント.Count - 1)
        Setハンドルポイントat度(dlt, y, x + rad * 0.5, hp0)
        target0.Add(ハンドルポイント管理.ハンドルポイント.Count - 1)

        sp1 = sp2

        For i = 0 To j - 1


            x = x + rad

            If i = j - 1 Then
                x = r
                sp0 = sp2
            Else
                Setハンドルポイントat度(dlt, y, x, hp0)
                target0.Add(ハンドルポイント管理.ハンドルポイント.Count - 1)
                Setハンドルポイントat度(dlt, y, x + rad * 0.5, hp0)
                target0.Add(ハンドルポイント管理.ハンドルポイント.Count - 1)
                sp0 = ハンドルポイント管理.ハンドルポイント.Count - 2
            End If


            '次に相手候補の変数
            ベジエ線追加(sp1, sp1 + 1, 2.15, y - 0.7, 線2DType2.通常, hp0)

            ベジエ線追加(sp1 + 1, sp0, 1.9, y + 0.35, 線2DType2.通常, hp0)

            sp1 = sp0
        Next


        For i = 0 To target0.Count - 1 Step 1

            If i = target0.Count - 1 Then
                r = 0
            Else
                r = i + 1
            End If
            線2D_arr.Add(New 線2D_class(target0(i), 0, target0(r), 線2DType1.直線, 線2DType2.補助線))
        Next


        target0.Clear()
        target1.Clear()

        ' These names are the keys that 線2D_arr_Add2 and 寄せ点と補助線追加 use below. Odd names are chain
        ' ends and even names are the middle points of their Bézier spans.
        Setハンドルポイント(0.28, 2.53, 0.25, 2, "1") 'スミレの上の上の頂点 
        Setハンドルポイント(-0.03, 1.18, 1.42, 2, "2") 'スミレの上の上の頂点(*) 
        Setハンドルポイント(1.2, 0.6, const接近倍率変化度, 2, "3") 'スミレの上の上の頂点(*) 

        Setハンドルポイント(1.6, 0.2, 1.1, 2, "4") 'スミレの上の上の頂点(*) 
        Setハンドルポイント(1.8, 0.2, 0.8, 2, "5") 'スミレの上の頂点 

        Setハンドルポイント(2.1, 0.1, 0.5, 2, "6") 'スミレの上の頂点(*) 
        Setハンドルポイント(2.3, -0.5, 0.2, 2, "7") 'スミレの上の頂点(*) 

        Setハンドルポイント(2.6, -1, -0.1, 2, "8") 'スミレの上の頂点 
        Setハンドルポイント(2.6, -1.3, -0.2, 2, "9") 'スミレの上の頂点(*) 
        Setハンドルポイント(2.5, -2, -0.6, 2, "10") 'スミレの上の頂点(*) 
        Setハンドルポイント(2.8, -2.2, -1, 2, "11") 'スミレの上の頂点(*) 

        Setハンドルポイント(2.9, -2.6, -1.4, 2, "12") 'スミレの上の頂点 
        Setハンドルポイント(2.5, -2.9, -1.8, 2, "13") 'スミレの上の頂点(*) 
        Setハンドルポイント(2.3, -3.2, -2, 2, "14") 'スミレの上の頂点(*) 

        Setハンドルポイント(2.3, -4.1, -2.5, 2, "15") 'スミレの上の頂点 
        Setハンドルポイント(2.13, -4.6, -3.11, 2, "16") 'スミレの上の頂点(*) 
        Setハンドルポイント(1.5, -5, -3.1, 2, "17") 'スミレの上の頂点(*) 

        Setハンドルポイント(0.5, -0.57, -2.29, 2, "18") 'スミレの上の上の頂点 
        Setハンドルポイント(0.31, 2.58, -0.24, 2, "19") 'スミレの上の上の頂点 

        ' The "c" points repeat 1 to 19 with X negated and Y and Z unchanged, so the second chain
        ' mirrors the first across X = 0.
        Setハンドルポイント(-0.28, 2.53, 0.25, 2, "1c") 'スミレの上の上の頂点 
        Setハンドルポイント(0.03, 1.18, 1.42, 2, "2c") 'スミレの上の上の頂点(*) 
        Setハンドルポイント(-1.2, 0.6, const接近倍率変化度, 2, "3c") 'スミレの上の上の頂点(*) 

        Setハンドルポイント(-1.6, 0.2, 1.1, 2, "4c") 'スミレの上の上の頂点(*) 
        Setハンドルポイント(-1.8, 0.2, 0.8, 2, "5c") 'スミレの上の頂点 

        Setハンドルポイント(-2.1, 0.1, 0.5, 2, "6c") 'スミレの上の頂点(*) 
        Setハンドルポイント(-2.3, -0.5, 0.2, 2, "7c") 'スミレの上の頂点(*) 

        Setハンドルポイント(-2.6, -1, -0.1, 2, "8c") 'スミレの上の頂点 
        Setハンドルポイント(-2.6, -1.3, -0.2, 2, "9c") 'スミレの上の頂点(*) 
        Setハンドルポイント(-2.5, -2, -0.6, 2, "10c") 'スミレの上の頂点(*) 
        Setハンドルポイント(-2.8, -2.2, -1, 2, "11c") 'スミレの上の頂点(*) 

        Setハンドルポイント(-2.9, -2.6, -1.4, 2, "12c") 'スミレの上の頂点 
        Setハンドルポイント(-2.5, -2.9, -1.8, 2, "13c") 'スミレの上の頂点(*) 
        Setハンドルポイント(-2.3, -3.2, -2, 2, "14c") 'スミレの上の頂点(*) 

        Setハンドルポイント(-2.3, -4.1, -2.5, 2, "15c") 'スミレの上の頂点 
        Setハンドルポイント(-2.13, -4.6, -3.11, 2, "16c") 'スミレの上の頂点(*) 
        Setハンドルポイント(-1.5, -5, -3.1, 2, "17c") 'スミレの上の頂点(*) 

        Setハンドルポイント(-0.5, -0.57, -2.29, 2, "18c") 'スミレの上の上の頂点 
        Setハンドルポイント(-0.31, 2.58, -0.24, 2, "19c") 'スミレの上の上の頂点 

        線2D_arr_Add2("1", "2", "3", 線2DType1.ベジエ, 線2DType2.通常)
        線2D_arr_Add2("3", "4", "5", 線2DType1.ベジエ, 線2DType2.通常)
        線2D_arr_Add2("5", "6", "7", 線2DType1.ベジエ, 線2DType2.通常)
        線2D_arr_Add2("7", "8", "9", 線2DType1.ベジエ, 線2DType2.通常)
        線2D_arr_Add2("9", "10", "11", 線2DType1.ベジエ, 線2DType2.通常)
        線2D_arr_Add2("11", "12", "13", 線2DType1.ベジエ, 線2DType2.通常)
        線2D_arr_Add2("13", "14", "15", 線2DType1.ベジエ, 線2DType2.通常)
        線2D_arr_Add2("15", "16", "17", 線2DType1.ベジエ, 線2DType2.通常)
        線2D_arr_Add2("17", "18", "19", 線2DType1.ベジエ, 線2DType2.通常)

        線2D_arr_Add2("1c", "2c", "3c", 線2DType1.ベジエ, 線2DType2.通常)
        線2D_arr_Add2("3c", "4c", "5c", 線2DType1.ベジエ, 線2DType2.通常)
        線2D_arr_Add2("5c", "6c", "7c", 線2DType1.ベジエ, 線2DType2.通常)
        線2D_arr_Add2("7c", "8c", "9c", 線2DType1.ベジエ, 線2DType2.通常)
        線2D_arr_Add2("9c", "10c", "11c", 線2DType1.ベジエ, 線2DType2.通常)
        線2D_arr_Add2("11c", "12c", "13c", 線2DType1.ベジエ, 線2DType2.通常)
        線2D_arr_Add2("13c", "14c", "15c", 線2DType1.ベジエ, 線2DType2.通常)
        線2D_arr_Add2("15c", "16c", "17c", 線2DType1.ベジエ, 線2DType2.通常)
        線2D_arr_Add2("17c", "18c", "19c", 線2DType1.ベジエ, 線2DType2.通常)

        寄せ点と補助線追加("3", target0, 線2DType1.ベジエ, 2)
        寄せ点と補助線追加("5", target0, 線2DType1.ベジエ, 2)
        寄せ点と補助線追加("7", target0, 線2DType1.ベジエ, 2)
        寄せ点と補助線追加("9", target0, 線2DType1.ベジエ, 2)
        寄せ点と補助線追加("11", target0, 線2DType1.ベジエ, 2)
        寄せ点と補助線追加("13", target0, 線2DType1.ベジエ, 2)
        寄せ点と補助線追加("15", target0, 線2DType1.ベジエ, 2)
        寄せ点と補助線追加("17", target0, 線2DType1.ベジエ, 2)

        寄せ点と補助線追加("3c", target1, 線2DType1.ベジエ, 2)
        寄せ点と補助線追加("5c", target1, 線2DType1.ベジエ, 2)
        寄せ点と補助線追加("7c", target1, 線2DType1.ベジエ, 2)
        寄せ点と補助線追加("9c", target1, 線2DType1.ベジエ, 2)
        寄せ点と補助線追加("11c", target1, 線2DType1.ベジエ, 2)
        寄せ点と補助線追加("13c", target1, 線2DType1.ベジエ, 2)
        寄せ点と補助線追加("15c", target1, 線2DType1.ベジエ, 2)
        寄せ点と補助線追加("17c", target1, 線2DType1.ベジエ, 2)

        ' The loop stops at Count - 2 so i + 1 stays in range. target1 is read with the same i, so
        ' it must be at least as long as target0; both get eight 寄せ点と補助線追加 calls. The literal
        ' indices after this loop are absolute list positions and shift if any earlier point is
        ' added or removed.
        For i = 0 To target0.Count - 2 Step 1
            sp1 = i + 1


            線2D_arr.Add(New 線2D_class(target0(i), 0, target0(sp1), 線2DType1.直線, 線2DType2.補助線))
            線2D_arr.Add(New 線2D_class(target1(i), 0, target1(sp1), 線2DType1.直線, 線2DType2.補助線))
        Next


        線2D_arr.Add(New 線2D_class(84, 0, 122, 線2DType1.直線, 線2DType2.補助線))


        線2D_arr.Add(New 線2D_class(136, 0, 102, 線2DType1.直線, 線2DType2.補助線))
        線2D_arr.Add(New 線2D_class(103, 0, 138, 線2DType1.直線, 線2DType2.補助線))

        線2D_arr.Add(New 線2D_class(121, 0, 152, 線2DType1.直線, 線2DType2.補助線))


        ' Inner points use 3 as the fourth argument. 20–23 and 20c–23c mirror each other in X, and
        ' 24 to 26 sit near X = 0.
        Setハンドルポイント(-0.36, 2.9, -0.51, 3, "20") 'スミレ内の一番大事な頂点 
        Setハンドルポイント(-1.43, -0.2, -1.22, 3, "21") 'スミレ内の一番大事な頂点(*) 
        Setハンドルポイント(-1.52, -1.79, -1.99, 3, "22") 'スミレ内の一番大事な頂点 
        Setハンドルポイント(-1.3, -2.26, -2.4, 3, "23") 'スミレ内の一番大事な頂点(*) 

        Setハンドルポイント(0.36, 2.9, -0.51, 3, "20c") 'スミレ内の一番大事な頂点 
        Setハンドルポイント(1.43, -0.2, -1.22, 3, "21c") 'スミレ内の一番大事な頂点(*) 
        Setハンドルポイント(1.52, -1.79, -1.99, 3, "22c") 'スミレ内の一番大事な頂点 
        Setハンドルポイント(1.3, -2.26, -2.4, 3, "23c") 'スミレ内の一番大事な頂点(*) 

        ' Both inner chains end at the shared point 24, and the span from 24 through 25 to 26 is
        ' drawn as a 補助線.
        Setハンドルポイント(-0.01, -3.34, -3.85, 3, "24") 'スミレ内の下の頂点 
        Setハンドルポイント(-0.02, -0.58, -2.66, 3, "25") '土台の頂点に代える線 
        Setハンドルポイント(0.03, 2.13, -0.69, 3, "26") 'スミレの内側の線 

        線2D_arr_Add2("20", "21", "22", 線2DType1.ベジエ, 線2DType2.通常)
        線2D_arr_Add2("22", "23", "24", 線2DType1.ベジエ, 線2DType2.通常)
        線2D_arr_Add2("24", "25", "26", 線2DType1.ベジエ, 線2DType2.補助線)
        線2D_arr_Add2("20c", "21c", "22c", 線2DType1.ベジエ, 線2DType2.通常)
        線2D_arr_Add2("22c", "23c", "24", 線2DType1.ベジエ, 線2DType2.通常)

        線2D_arr.Add(New 線2D_class(154, 0, 164, 線2DType1.直線, 線2DType2.補助線))
        線2D_arr.Add(New 線2D_class(164, 0, 158, 線2DType1.直線, 線2DType2.補助線))


    End Sub


End Class
