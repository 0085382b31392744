' Builds circular handle rings around groups of handle points sharing a 系統 and draws curves along
' them. 円形ハンドル追加 measures each group and appends 分割数 ring points on a circle, followed by 分割数
' midpoints, to the shared ハンドルポイント list. Each ring record remembers where its block starts.
' 円形ハンドル描画 later reads that block by its start index, refreshes the midpoints and samples Hermite
' curves between neighbouring ring points. It stores the averaged samples in 移動後座標, and 移動前座標
' keeps a snapshot. Both shared lists here are static and only init clears them.
Imports System.Windows.Media
Imports System.Windows.Media.Media3D

Public Class 円形ハンドルポイント管理
    Public Shared Property 円形ハンドルポイント_arr As New List(Of 円形ハンドルポイントclass)

    ''' <summary>
    ''' Scratch list that ハンドルポイント中点登録 clears and refills on every call, so it holds only the last
    ''' ring's midpoints.
    ''' </summary>
    Public Shared Property 中点格納 As New List(Of Point3D)


    Public Shared Sub init()
        円形ハンドルポイント_arr.Clear()
        中点格納.Clear()
    End Sub

    ''' <summary>
    ''' False for a 系統 with no ring or for an empty list; any shown ring of that 系統 is enough for
    ''' True.
    ''' </summary>
    Public Shared Function Is表示対象(系統 As Integer) As Boolean

        For Each k As 円形ハンドルポイントclass In 円形ハンドルポイント_arr
            If k.系統 = 系統 And k.IsShow1 Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Shared Function Is表示対象2(系統 As Integer) As Boolean

        For Each k As 円形ハンドルポイントclass In 円形ハンドルポイント_arr
            If k.系統 = 系統 And k.IsShow2 Then
                Return True
            End If

        Next
        Return False
    End Function

    ''' <summary>
    ''' Copies each ring's current curve points into its before list, so the next draw keeps that
    ''' snapshot instead of re-seeding it.
    ''' </summary>
    Public Shared Sub 移動前座標更新()

        For Each k In 円形ハンドルポイント_arr
            k.移動前座標.Clear()
            For Each x1 In k.移動後座標
                k.移動前座標.Add(x1)
            Next
        Next
    End Sub
    Public Shared Sub 移動前座標Clear()
        For Each k In 円形ハンドルポイント_arr
            k.移動前座標.Clear()
        Next
    End Sub



    Public Shared Sub 円形ハンドル描画(ByRef k3 As 円形ハンドルポイントclass)
        ' Hidden rings are neither recomputed nor drawn, so their 移動後座標 keep their previous
        ' values.
        If k3.IsShow1 = False Then Return

        ' Checks the midpoints left by the previous registration; an empty list, as when
        ' MainW.線2D_arr was empty, skips drawing.
        If 中点格納.Count < 1 Then Return

        ハンドルポイント中点登録(k3.ポイント開始index, k3.分割数, 中点格納)

        ' The midpoints sit right after the ring's 分割数 points, so this overwrites them with fresh
        ' midpoints of the possibly moved ring points.
        For i As Integer = 0 To k3.分割数 - 1
            ハンドルポイント.Item(i + k3.分割数 + k3.ポイント開始index).point_3D = 中点格納.Item(i)
        Next

        Dim 道路HandleCentor As New Point3D(0, 0, 0)
        Dim IsInit As Boolean = False
        ' brush has five entries: a 系統 past the last one takes brush(0).
        Dim brush() As SolidColorBrush = New SolidColorBrush(4) {}

        brush(0) = New SolidColorBrush(ColorConverter.ConvertFromString("#FFF8F800"))
        brush(1) = New SolidColorBrush(ColorConverter.ConvertFromString("#FFD8D800"))
        brush(2) = New SolidColorBrush(ColorConverter.ConvertFromString("#FFB8B800"))
        brush(3) = New SolidColorBrush(ColorConverter.ConvertFromString("#FF989800"))
        brush(4) = New SolidColorBrush(ColorConverter.ConvertFromString("#FF787800"))

        Dim _色選択 As SolidColorBrush = brush(0)
        ' An opaque copy of the chosen brush's colour, used for the dots drawn along the curve.
        Dim 色_中点 As New Color With {.A = 255, .R = _色選択.Color.R, .G = _色選択.Color.G, .B = _色選択.Color.B}

        If k3.系統 < brush.Length Then
            _色選択 = brush(k3.系統)
            色_中点 = New Color With {.A = 255, .R = _色選択.Color.R, .G = _色選択.Color.G, .B = _色選択.Color.B}
        Else
            _色選択 = brush(0)
            色_中点 = New Color With {.A = 255, .R = _色選択.Color.R, .G = _色選択.Color.G, .B = _色選択.Color.B}
        End If


        Dim i中点indexEND As Integer = k3.ポイント開始index + k3.分割数

        'F分割数は小さい程良い
        Dim F分割数 As Integer = k3.分割数

        Dim capScale As Single
        ' Tangent scale by division count: 3 gives 2.4, 4 gives 2, and 5 or more gives 1.6.
        Select Case F分割数
            Case Is < 4
                capScale = 2.4
            Case Is < 5
                capScale = 2
            Case Else
                capScale = 1.6
        End Select

        k3.移動後座標.Clear()
        ' An empty before list means no snapshot exists yet, so this pass seeds it with the same
        ' points it computes.
        If k3.移動前座標.Count < 1 Then IsInit = True

        Dim Istart, iEND As Integer
        Dim pstart, p1, p中点, p2, p2p As Point3D
        Dim 接線1, 接線2, 接線3 As Point3D
        Dim C1, C2 As System.Drawing.Point
        Dim f45Index As Integer

        Dim j As Integer
        ' Example with 分割数 4 starting at 10 (ring 10 to 13, midpoints 14 to 17): i=10 uses Istart
        ' 11, midpoint 14, iEND 15 and j 13, while i=13 wraps to Istart 10, midpoint 17, iEND 14
        ' and j 12.
        For i As Integer = k3.ポイント開始index To k3.ポイント開始index + k3.分割数 - 1
            If i = k3.ポイント開始index + k3.分割数 - 1 Then
                Istart = k3.ポイント開始index
                iEND = k3.ポイント開始index + k3.分割数
            Else
                Istart = i + 1
                iEND = i中点indexEND + 1
            End If

            If i = k3.ポイント開始index Then
                j = k3.ポイント開始index + k3.分割数 - 1
            Else
                j = i - 1
            End If

            pstart = ハンドルポイント(i).point_3D
            p1 = ハンドルポイント(Istart).point_3D

            p中点 = ハンドルポイント(i中点indexEND).point_3D
            p2 = ハンドルポイント(iEND).point_3D
            p2p = ハンドルポイント(j).point_3D

            接線1.X = p中点.X * capScale
            接線1.Y = p中点.Y * capScale
            接線1.Z = p中点.Z * capScale

            接線2.X = p2.X * capScale
            接線2.Y = p2.Y * capScale
            接線2.Z = p2.Z * capScale

            接線3.X = p2p.X * capScale
            接線3.Y = p2p.Y * capScale
            接線3.Z = p2p.Z * capScale

            GLuProject(接線1)
            C1 = GLuProject(接線2)

            ' Samples per segment, rounded by Integer conversion: 45/4 gives 11, and 45/6 = 7.5
            ' rounds to 8.
            f45Index = 45 / k3.分割数

            '「45」は多きほど良い
            Dim A = getHermiteCurvePoints(pstart, 接線1, p1, 接線2, f45Index)
            ' A is built from pstart towards p1 and B from p1 back towards pstart; B is read in
            ' reverse below so that samples from the same end are paired.
            Dim B = getHermiteCurvePoints(p1, 接線1, pstart, 接線3, f45Index)

            For j1 = 0 To f45Index - 1
                C1 = GLuProject(A(j1))
                C2 = GLuProject(B(f45Index - 1 - j1))
                Dim CC中点 As New System.Drawing.Point
                CC中点 = MainW.make2D中点(C1, C2)
                ' The 2D dot is drawn with the pan offset only when the setting is on, but the 3D
                ' midpoint is recorded either way.
                If 設定.ハンドル表示ONOFF Then MainW.DrawCircle2Dex(CC中点.X + MainW.pan2D.X, CC中点.Y + MainW.pan2D.Y, 5, 色_中点)
                Dim 中点3D = MainW.get3D中点(A.Item(j1), B.Item(f45Index - 1 - j1))
                k3.移動後座標.Add(中点3D)
                If IsInit Then k3.移動前座標.Add(中点3D)
            Next

            ' Moves to the midpoint of the next segment.
            i中点indexEND = i中点indexEND + 1
        Next


    End Sub


    ''' <summary>
    ''' Each 系統 from 0 upward gets a ring at 1.1 times the largest horizontal radius sqrt(x²+z²) of
    ''' its points, set from their lowest Y. For example, points (3,0,4) and (1,2,0) give radius 5.5
    ''' and Y 0. The loop stops at the first 系統 with no points, so a gap in numbering ends it.
    ''' </summary>
    Public Shared Sub 円形ハンドル追加()
        移動前座標Clear()

        Dim 系統 As Integer = 0
        Dim ハンドルY座標 As Single
        Dim 配置cの中心からの距離 As Single

        Do
            ハンドルY座標 = Single.MaxValue
            配置cの中心からの距離 = Single.MinValue
            Dim CountAvailable As Integer = 0
            For Each k As ハンドルポイントclass In ハンドルポイント
                If k.系統 = 系統 Then
                    If k.point_3D.Y < ハンドルY座標 Then ハンドルY座標 = k.point_3D.Y

                    '原点の位置を求める
                    Dim a = Math.Pow(k.point_3D.X, 2)
                    Dim c = Math.Pow(k.point_3D.Z, 2)
                    Dim RR = CSng(Math.Sqrt(a + c))
                    If RR > 配置cの中心からの距離 Then 配置cの中心からの距離 = RR
                    CountAvailable += 1
                End If
            Next
            配置cの中心からの距離 = 配置cの中心からの距離 * 1.1
            If CountAvailable < 1 Then Exit Do

            Dim 円形ハンドル = New 円形ハンドルポイントclass()
            円形ハンドル.系統 = 系統
            If 円形ハンドル.分割数 < ハンドル分割数min Then 円形ハンドル.分割数 = ハンドル分割数min
            If 円形ハンドル.分割数 > ハンドル分割数max Then 円形ハンドル.分割数 = ハンドル分割数max

            ' The ring is appended to the end of the list, so the current count is its start
            ' index.
            Dim cnt_index = ハンドルポイント.Count

            円形ハンドル.ポイント開始index = cnt_index
            円形ハンドル.Y座標初期値 = ハンドルY座標
            円形ハンドル.中心からの距離初期値 = 配置cの中心からの距離
            円形ハンドルポイント_arr.Add(円形ハンドル)

            円形ハンドル追加_to_ハンドルポイント(円形ハンドル.分割数, 配置cの中心からの距離, ハンドルY座標, 系統)

            系統 += 1

        Loop

    End Sub

    ''' <summary>
    ''' Re-appends the points of existing rings from their stored radius and Y without measuring
    ''' again, and records each new start index.
    ''' </summary>
    Public Shared Sub 円形ハンドル追加2()
        For Each k As 円形ハンドルポイントclass In 円形ハンドルポイント_arr
            k.移動前座標.Clear()
            If k.分割数 < ハンドル分割数min Then k.分割数 = ハンドル分割数min
            If k.分割数 > ハンドル分割数max Then k.分割数 = ハンドル分割数max
            Dim cnt_index = ハンドルポイント.Count
            k.ポイント開始index = cnt_index
            円形ハンドル追加_to_ハンドルポイント(k.分割数, k.中心からの距離初期値, k.Y座標初期値, k.系統)
        Next
    End Sub

    Public Shared Sub 円形ハンドル追加_to_ハンドルポイント(分割数 As Integer, R As Single, ym As Single, 系統 As Integer)

        ' The loop stops a quarter step short of 2π so that rounding cannot add a point at 2π on
        ' top of the one at 0; with 8 divisions the angles run from 0 to 7π/4 in steps of π/4.
        Dim f45 As Single = CSng(2 * Math.PI / 分割数)

        Dim c As Single = CSng(2 * Math.PI - (f45 / 4))
        For f As Single = 0 To c Step f45
            Dim xx = CSng(R * Math.Sin(f))
            Dim zz = CSng(R * Math.Cos(f))
            Dim Y = CSng(ym * 1.1)
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(xx, Y, zz), ハンドルポイント属性.円形ハンドルポイント, 系統, "")
        Next


        ハンドルポイント中点登録(ハンドルポイント.Count - 分割数, 分割数, 中点格納)

        ' Midpoints are added after the ring points in the same order, which is the layout
        ' 円形ハンドル描画 relies on.
        If 中点格納.Count >= 1 Then
            Dim icnt = 0
            For i = 0 To 分割数 - 1
                ハンドルポイント管理.ハンドルポイントAdd(中点格納.Item(icnt), ハンドルポイント属性.中点, 系統, "")
                icnt += 1
            Next
        End If

    End Sub
    ''' <summary>
    ''' For each neighbouring pair (the last wraps to the first), the midpoint is scaled so that its
    ''' distance from the origin equals the mean of the two endpoints' distances. For example,
    ''' (5,0,0) and (0,0,5) give (2.5,0,2.5) at about 3.54, which is scaled by 5/3.54 to about
    ''' (3.54,0,3.54).
    ''' </summary>
    Private Shared Sub ハンドルポイント中点登録(ix As Integer, _分割数 As Integer, ByRef v3ar As List(Of Point3D))
        v3ar.Clear()
        Dim w1 As Single


        If MainW.線2D_arr.Count < 1 Then Return

        Dim 中点 As Point3D
        Dim p0 As Point3D
        Dim p1 As Point3D

        Dim w2 As Single
        Dim w3 As Single
        For i = ix To ix + _分割数 - 1
            p0 = ハンドルポイント(i).point_3D
            If i = ix + _分割数 - 1 Then
                p1 = ハンドルポイント(ix).point_3D
            Else
                p1 = ハンドルポイント(i + 1).point_3D
            End If
            中点 = MainW.get3D中点(p0, p1)

            w1 = MainW.GetDistance3D(New Point3D(0, 0, 0), 中点)
            Dim w0 = MainW.GetDistance3D(New Point3D(0, 0, 0), p0)
            w3 = MainW.GetDistance3D(New Point3D(0, 0, 0), p1)
            w2 = (w0 + w3) / 2
            Dim w4 = w1 / w2
            中点.X = 中点.X / w4
            中点.Y = 中点.Y / w4
            中点.Z = 中点.Z / w4
            v3ar.Add(中点)
        Next
    End Sub
End Class
