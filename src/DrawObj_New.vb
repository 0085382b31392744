' Splits the projected polylines of every 2D line where they cross and resamples them, then works
' out which short segments of each line stay visible when hidden-line display is on. Triangle,
' quadrilateral and two-line "lips" search results become fill paths and are fanned into
' triangles, each with a camera distance. A segment is hidden when its midpoint lies inside a
' triangle that is no farther from the camera and belongs to another line's polygon. drawObj_new
' runs the steps in this order: 交点処理, resetting each line's section flags, 陰線処理初期設定,
' SetMouseOver三角形 and then 陰線処理描画. The last step reads the shared lists that the two steps before
' it fill (組み合わせテストClass.多角形構成要素 and ZIndexObj_直線).
Imports System.Runtime.CompilerServices
Imports System.Windows.Media.Media3D
Imports System.Windows.Shapes
Imports System.Windows.Media
Imports System.Windows
Imports Point = System.Drawing.Point
Imports System.Windows.Input
Imports System.Math

Public Class DrawObj_New

    Sub New()
    End Sub
    ''' <summary>
    ''' Holds one entry per drawable polyline segment of every line: its camera distance, its 2D end
    ''' points, its owning line index and its segment index. SetMouseOver三角形 rebuilds this list, and
    ''' 陰線処理描画 tests each entry for visibility.
    ''' </summary>
    Public Shared Property ZIndexObj_直線 As New List(Of 直線と距離Strc)()

    ''' <summary>
    ''' For each segment, holds two triangles that together cover a thin rectangle around it, in
    ''' flipped canvas coordinates. Each triangle also keeps the segment it came from and the line
    ''' that owns it.
    ''' </summary>
    Public Shared Property mouseOver三角形 As New List(Of MouseOver三角形strc)()
    ''' <summary>
    ''' This is the reference point that comp2 measures from. 交点処理 sets it to the start of the
    ''' current segment before each Sort(comp2), so it must be assigned before every use.
    ''' </summary>
    Public Shared Property 比較用point As New System.Drawing.Point(0, 0)
    ''' <summary>
    ''' Orders crossing tuples by the 2D distance of Item3 from 比較用point, nearest first. Crossings
    ''' inserted into a segment therefore follow the direction from its start point.
    ''' </summary>
    Private Shared comp2 As New Comparison(Of Tuple(Of Integer, Integer, System.Drawing.Point))(
               Function(a As Tuple(Of Integer, Integer, System.Drawing.Point), b As Tuple(Of Integer, Integer, System.Drawing.Point))
                   Dim aa = MainW.GetDistance2d(比較用point, a.Item3)
                   Dim bb = MainW.GetDistance2d(比較用point, b.Item3)
                   If aa < bb Then
                       Return -1
                   ElseIf aa > bb Then
                       Return 1
                   Else
                       Return 0
                   End If
               End Function)

    ''' <summary>
    ''' Pairs each fill path with its camera distance. Excluded polygons get Single.MaxValue, so
    ''' they lead the list after the sort and reverse in 陰線処理初期設定.
    ''' </summary>
    Public Shared Property path表示用多角形 As New List(Of Tuple(Of Single, Path))
    Private comp As New Comparison(Of Tuple(Of Integer, Integer, System.Windows.Point))(
                Function(a As Tuple(Of Integer, Integer, System.Windows.Point), b As Tuple(Of Integer, Integer, System.Windows.Point)) As Integer
                    Dim compare1 As Integer = a.Item1.CompareTo(b.Item1)
                    If compare1 = 0 Then
                        compare1 = a.Item2.CompareTo(b.Item2)
                    End If
                    Return compare1
                End Function)
    ''' <summary>
    ''' Sorts by distance in ascending order. The caller reverses the list afterwards, so the
    ''' farthest paths are added to the canvas first and nearer ones are added later.
    ''' </summary>
    Private Shared comp3 As New Comparison(Of Tuple(Of Single, Path))(
                Function(a As Tuple(Of Single, Path), b As Tuple(Of Single, Path)) As Integer
                    Return a.Item1.CompareTo(b.Item1)
                End Function)

    ''' <summary>
    ''' The triangle list is cleared first because 三角形に分割 only ever appends to it. With hidden lines
    ''' off, every section is shown and no polygons are built. With hidden lines on, crossings are
    ''' split in before the section flags are reset, and both shared lists are filled before 陰線処理描画
    ''' reads them.
    ''' </summary>
    Public Overloads Shared Sub drawObj_new(ByVal mode As Integer)
        組み合わせテストClass.多角形構成要素.Clear()
        If 設定.陰線表示ONOFF = False Then
            For Each l In MainW.線2D_arr
                l.ベジエ構成区間表示_初期化全描画()
            Next
            SetMouseOver三角形()
        Else
            交点処理()
            For Each l In MainW.線2D_arr
                l.ベジエ構成区間表示_初期化()
            Next
            陰線処理初期設定()
            SetMouseOver三角形()
            陰線処理描画(False)
        End If
        ' Two passes run: lines whose Is線色変化 is False are drawn before those whose Is線色変化 is True,
        ' so the latter are always drawn later.
        For Each l In MainW.線2D_arr
            If l.Is線色変化 = False Then
                l.draw(mode)
            End If
        Next
        For Each l In MainW.線2D_arr
            If l.Is線色変化 Then
                l.draw(mode)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Pairs consecutive polyline points of each line. A pair of identical points is skipped, so
    ''' Normalize below never sees a zero vector.
    ''' </summary>
    Private Shared Sub SetMouseOver三角形()
        Dim camera_point As Point3D = New Point3D(MainW.カメラ位置(0), MainW.カメラ位置(1), MainW.カメラ位置(2))
        mouseOver三角形.Clear()
        ZIndexObj_直線.Clear()
        For outerLoop = 0 To MainW.線2D_arr.Count - 1
            Dim o = MainW.線2D_arr(outerLoop)
            For i = 0 To o.ベジエ通過点2D.Count - 2
                Dim z As New 直線と距離Strc
                Dim p1 As Point = o.ベジエ通過点2D(i)
                Dim p2 As Point = o.ベジエ通過点2D(i + 1)
                Dim p13 As Point3D = o.ベジエ通過点3D(i)
                Dim p23 As Point3D = o.ベジエ通過点3D(i + 1)
                If p1.Equals(p2) Then
                    Continue For
                End If
                If Double.IsNaN(p2.X) Then
                    Continue For
                End If
                ' The segment's depth is the camera distance to the 3D midpoint of its matching 3D
                ' points. 陰線処理描画 compares this depth with the triangle distances.
                z.距離 = MainW.GetDistance3D(camera_point, Get中点3D(p13, p23))

                z.直線要素 = Tuple.Create(p1, p2)
                z.親_線2D要素 = outerLoop
                z.区間Index = i
                ZIndexObj_直線.Add(z)

                ' The segment is extended by 1% of its length past each end, and the normal is
                ' scaled to length 2, which gives a band 4 units wide. For example, (0,0)-(100,0)
                ' gives vector (1,0) and normal (0,2), so the corners are (101,±2) and (-1,±2)
                ' before the Y flip.
                Dim vector = New Vector(p2.X - p1.X, p2.Y - p1.Y)
                vector *= 0.01
                Dim normal As New Vector(-vector.Y, vector.X)
                normal.Normalize()
                normal *= 2
                Dim negNormal As Vector = normal
                negNormal.Negate()
                ' newP1 lies just past p2 and newP2 just before p1. Fractional offsets are
                ' converted to integers when each Point is built.
                Dim newP1 As System.Drawing.Point = New System.Drawing.Point(p2.X + vector.X, p2.Y + vector.Y)
                Dim newP2 As System.Drawing.Point = New System.Drawing.Point(p1.X - vector.X, p1.Y - vector.Y)
                ' Each corner is flipped with Y方向反転移動 into canvas coordinates, the same conversion
                ' the fill paths use.
                Dim a1 As Point = Y方向反転移動(New System.Drawing.Point(newP1.X + normal.X, newP1.Y + normal.Y))
                Dim a2 As Point = Y方向反転移動(New System.Drawing.Point(newP1.X + negNormal.X, newP1.Y + negNormal.Y))
                Dim b1 As Point = Y方向反転移動(New System.Drawing.Point(newP2.X + normal.X, newP2.Y + normal.Y))
                Dim b2 As Point = Y方向反転移動(New System.Drawing.Point(newP2.X + negNormal.X, newP2.Y + negNormal.Y))
                Dim t As New MouseOver三角形strc
                ' The two triangles (a1,a2,b2) and (a1,b2,b1) split the rectangle along its
                ' diagonal a1-b2 and together cover it.
                t.構成三角形 = Tuple.Create(a1, a2, b2)
                t.拡大前直線 = Tuple.Create(p1, p2)
                t.拡大前_線2D = o
                mouseOver三角形.Add(t)
                t = New MouseOver三角形strc
                t.構成三角形 = Tuple.Create(a1, b2, b1)
                t.拡大前直線 = Tuple.Create(p1, p2)
                t.拡大前_線2D = o
                mouseOver三角形.Add(t)

            Next
        Next
    End Sub

    ''' <summary>
    ''' For each triangle or quadrilateral search result, builds a closed path through its handle
    ''' points. Any 角数 other than 3 or 4 returns at once. Item2 True marks a polygon as excluded: it
    ''' gets 削除対象色, the name "非選択", distance MaxValue and no triangles. Any other polygon is pink,
    ''' is fanned into triangles, and its distance is the camera distance to the centroid. Results
    ''' are only appended to path表示用多角形, not put on the canvas.
    ''' </summary>
    Private Shared Sub 水色で描画(角数 As Integer, 削除対象色 As Media.Brush)
        Dim 構成点Indexs() As Integer
        Dim 構成点Indexs2() As Integer
        Dim path_string, types As String
        Dim 構成点List As New List(Of System.Windows.Media.Media3D.Point3D)()
        Dim camera_point As Point3D = New Point3D(MainW.カメラ位置(0), MainW.カメラ位置(1), MainW.カメラ位置(2))
        Dim 探索結果listt As List(Of Tuple(Of Integer(), Boolean))
        Select Case 角数
            Case 3
                types = "三角形"
                ' For each edge, this array stores the line index returned by 探索2DLine2. That
                ' index is later passed to 三角形に分割 as the edge's parent line. The array is reused
                ' and overwritten for every polygon.
                ReDim 構成点Indexs2(0 To 2)
                探索結果listt = 組み合わせテストClass.探索結果＿三角形
            Case 4
                types = "四角形"
                ReDim 構成点Indexs2(0 To 3)
                探索結果listt = 組み合わせテストClass.探索結果＿四角形
            Case Else
                Return
        End Select
        ' Counts only the polygons that get added, and the tooltip shows this number. Skipped
        ' polygons do not advance it.
        Dim t = 0
        For Each TUP In 探索結果listt
            構成点Indexs = TUP.Item1
            構成点List.Clear()
            ' The path starts at vertex 0, and the edge loop wraps j back to 0. With 角数 = 4, for
            ' example, the edges are 0-1, 1-2, 2-3 and 3-0.
            Dim point0 = Y方向反転移動(ハンドルポイント管理.ハンドルポイント(構成点Indexs(0)).point_2D)
            path_string = "M " + showVector2D2(point0) + " "
            Dim i, j As Integer
            For i = 0 To 角数 - 1
                If i = 角数 - 1 Then j = 0 Else j = i + 1
                Dim ta = MainW.探索2DLine2(構成点Indexs(i), 構成点Indexs(j))
                If ta.Item1.Is線描画 = False Then
                    Exit For
                End If
                構成点Indexs2(i) = ta.Item2
                ' A line with type1 = 0 becomes a quadratic "Q" segment through its control handle
                ' and adds the curve's 3D pass-through centre as well as its end point. A straight
                ' edge adds only its end point, so a triangle with one curved edge averages 4
                ' points.
                If ta.Item1.type1 = 0 Then
                    Dim control2D As Point = Y方向反転移動(ハンドルポイント管理.ハンドルポイント(ta.Item1.制御点Index).point_2D)
                    Dim end2D As Point = Y方向反転移動(ハンドルポイント管理.ハンドルポイント(ta.Item1.終点Index).point_2D)
                    path_string = path_string + "Q " + showVector2D2(control2D) + " "
                    path_string = path_string + showVector2D2(end2D) + " "
                    構成点List.Add(ta.Item1.get通過中心点3D())
                Else
                    Dim end2D As Point = Y方向反転移動(ハンドルポイント管理.ハンドルポイント(ta.Item1.終点Index).point_2D)
                    path_string = path_string + "L " + showVector2D2(end2D) + " "
                End If
                Dim p As Point3D = ハンドルポイント管理.ハンドルポイント(ta.Item1.終点Index).point_3D
                構成点List.Add(p)
            Next
            ' An edge that is not drawn left the loop early, so this polygon is skipped like a lips
            ' region whose line is not drawn.
            If i < 角数 Then Continue For

            path_string = path_string & " Z"
            Dim path As New System.Windows.Shapes.Path
            path.StrokeThickness = 0
            ' The M/Q/L/Z command string built above is parsed into WPF path geometry.
            path.Data = Geometry.Parse(path_string)
            path.Opacity = 設定.多角形塗りつぶしOpacity
            ' The tooltip lists the polygon type, its counter and the indices of its vertex
            ' handles.
            path.ToolTip = types & "(" & t.ToString & "): "
            For j = 0 To 角数 - 1
                path.ToolTip = path.ToolTip & 構成点Indexs(j).ToString & " "
            Next
            Dim distance As Single
            ' Excluded polygons get Single.MaxValue so they sort as the farthest. Only included
            ' polygons add triangles to 多角形構成要素.
            If TUP.Item2 Then
                path.Fill = 削除対象色
                path.Name = "非選択"
                distance = Single.MaxValue
            Else
                path.Fill = Brushes.Pink
                Dim centerPoint = 三角形に分割(構成点List, 構成点Indexs, 構成点Indexs2)
                distance = MainW.GetDistance3D(camera_point, centerPoint)
            End If
            Dim s = New Tuple(Of Single, Path)(distance, path)
            path表示用多角形.Add(s)
            t += 1
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds path表示用多角形 from quadrilaterals, then triangles, then lips regions. A lips region is
    ''' the area closed by two lines that share both end handles. All non-excluded geometries are
    ''' unioned into one pink path. Unless the debug checkbox is set, every single path is then
    ''' added invisibly, farthest first, for hover and context-menu handling.
    ''' </summary>
    Private Shared Sub 陰線処理初期設定()
        Dim 削除対象色 As Media.Brush = System.Windows.Media.Brushes.SkyBlue

        Dim path_string As String
        Dim 構成点List As New List(Of System.Windows.Media.Media3D.Point3D)()

        Dim camera_point As Point3D = New Point3D(MainW.カメラ位置(0), MainW.カメラ位置(1), MainW.カメラ位置(2))
        path表示用多角形.Clear()
        水色で描画(4, 削除対象色)
        水色で描画(3, 削除対象色)

        Dim t = 0
        For Each te In 組み合わせテストClass.探索結果＿lips
            構成点List.Clear()
            ' Gets the indices of the two lines that join handles te.Item1 and te.Item2. The
            ' region is skipped unless both lines are drawn.
            Dim t2 = MainW.探索2DLineOfLips(te.Item1, te.Item2)
            If (MainW.線2D_arr(t2.Item1).Is線描画 AndAlso MainW.線2D_arr(t2.Item2).Is線描画) = False Then
                Continue For
            End If

            Dim obj1 As 線2D_class = MainW.線2D_arr(t2.Item1)
            Dim point2D As Point = Y方向反転移動(ハンドルポイント管理.ハンドルポイント(obj1.起点Index).point_2D)
            path_string = "M " + showVector2D2(point2D) + " "
            ' The first line goes forward from its start handle, with the same curve and point
            ' rules as 水色で描画.
            If obj1.type1 = 0 Then
                Dim control2D As Point = Y方向反転移動(ハンドルポイント管理.ハンドルポイント(obj1.制御点Index).point_2D)
                Dim p As Point = Y方向反転移動(ハンドルポイント管理.ハンドルポイント(obj1.終点Index).point_2D)

                path_string = path_string + "Q " + showVector2D2(control2D) + " "
                path_string = path_string + showVector2D2(p) + " "
                構成点List.Add(obj1.get通過中心点3D())
            Else
                point2D = Y方向反転移動(ハンドルポイント管理.ハンドルポイント(obj1.終点Index).point_2D)
                path_string = path_string + "L " + showVector2D2(point2D) + " "
            End If
            Dim point3d As Point3D = ハンドルポイント管理.ハンドルポイント(obj1.終点Index).point_3D
            構成点List.Add(point3d)
            obj1 = MainW.線2D_arr(t2.Item2)
            ' The second line passes through reverse() before it is appended. Z then closes the
            ' path back to the first line's start.
            obj1 = obj1.reverse()
            If obj1.type1 = 0 Then
                Dim control2D As Point = Y方向反転移動(ハンドルポイント管理.ハンドルポイント(obj1.制御点Index).point_2D)
                Dim p As Point = Y方向反転移動(ハンドルポイント管理.ハンドルポイント(obj1.終点Index).point_2D)

                path_string = path_string + "Q " + showVector2D2(control2D) + " "
                path_string = path_string + showVector2D2(p) + " "
                構成点List.Add(obj1.get通過中心点3D())
            Else
                point2D = Y方向反転移動(ハンドルポイント管理.ハンドルポイント(obj1.終点Index).point_2D)
                path_string = path_string + "L " + showVector2D2(point2D) + " "
            End If
            point3d = ハンドルポイント管理.ハンドルポイント(obj1.終点Index).point_3D
            構成点List.Add(point3d)

            path_string = path_string & " Z"
            Dim path As New System.Windows.Shapes.Path
            path.StrokeThickness = 0
            path.Data = Geometry.Parse(path_string)
            ' te.Item3 marks the region as excluded, in the same way that Item2 does for polygons.
            If te.Item3 Then
                path.Fill = 削除対象色
                path.Name = "非選択"
            Else
                path.Fill = Brushes.Pink
            End If

            path.Opacity = 設定.多角形塗りつぶしOpacity
            ' The tooltip shows the lips counter and both end handle indices.
            path.ToolTip = "Lips(" & t & "): " & te.Item1 & " " & te.Item2
            Dim distance As Single
            If te.Item3 Then
                distance = Single.MaxValue
            Else
                ' The two line indices t2 are passed as the parent lines of every triangle from
                ' this region.
                Dim centerPoint = 三角形に分割(構成点List, {te.Item1, te.Item2}, {t2.Item1, t2.Item2})
                distance = MainW.GetDistance3D(camera_point, centerPoint)
            End If
            Dim s = New Tuple(Of Single, Path)(distance, path)
            path表示用多角形.Add(s)
            t += 1
        Next

        ' Starts from an empty CombinedGeometry and unions in each path whose Fill is not the
        ' excluded brush. Overlapping regions are drawn as one shape, so translucent fills do not
        ' stack.
        Dim combine As New System.Windows.Media.CombinedGeometry
        For Each tup In path表示用多角形
            If tup.Item2.Fill.Equals(削除対象色) Then
                Continue For
            End If
            combine = New CombinedGeometry(GeometryCombineMode.Union, combine, tup.Item2.Data)
        Next

        ' The unioned fill is the visible one; its name "combine" sets it apart from the
        ' per-polygon paths.
        Dim flatten_path As New System.Windows.Shapes.Path
        flatten_path.StrokeThickness = 0
        flatten_path.Data = combine
        flatten_path.Fill = Brushes.Pink
        flatten_path.Opacity = 設定.多角形塗りつぶしOpacity
        flatten_path.Name = "combine"
        AddHandler flatten_path.MouseLeave, AddressOf MainW.塗りつぶし範囲_MouseLeave
        MainW.canvas1.Children.Add(flatten_path)

        ' After sorting in ascending order and reversing, the farthest paths and all MaxValue
        ' (excluded) entries come first.
        path表示用多角形.Sort(comp3)
        path表示用多角形.Reverse()
        ' Each path is added with Opacity 0, so it stays invisible but can still take mouse
        ' events. Its fill is reset from its Name.
        If 設定.開発用checkBox_三角形選択 = False Then
            For Each a In path表示用多角形

                flatten_path = a.Item2

                flatten_path.Stroke = Brushes.Blue
                flatten_path.StrokeThickness = 0
                If flatten_path.Name = "非選択" Then
                    flatten_path.Fill = 削除対象色
                Else
                    flatten_path.Fill = Brushes.Pink
                End If
                flatten_path.ContextMenu = MainW.menuListBox_polygon
                flatten_path.Opacity = 0
                MainW.canvas1.Children.Add(flatten_path)
                AddHandler flatten_path.MouseEnter, AddressOf MainW.塗りつぶし範囲_MouseEnter
                AddHandler flatten_path.MouseLeave, AddressOf MainW.塗りつぶし範囲_MouseLeave2
            Next
        End If
    End Sub
    ''' <summary>
    ''' Mirrors Y about the canvas height, so applying it twice gives back the input. For example,
    ''' with a height of 600, y = 100 becomes 500. The Point is passed ByVal, so the caller's copy
    ''' stays unchanged.
    ''' </summary>
    Public Shared Function Y方向反転移動(ByVal po As System.Drawing.Point) As System.Drawing.Point
        po.Y = MainW.canvas1.ActualHeight - po.Y
        Return po
    End Function


    ''' <summary>
    ''' The debug triangles in 陰線処理描画 use these two handlers: hovering shows a triangle fully with a
    ''' 1-unit stroke, and leaving hides it again.
    ''' </summary>
    Private Shared Sub path0_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim p As System.Windows.Shapes.Path = sender
        p.StrokeThickness = 1
        p.Opacity = 1
    End Sub


    Private Shared Sub path0_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim p As System.Windows.Shapes.Path = sender
        p.StrokeThickness = 1
        p.Opacity = 0
    End Sub


    ''' <summary>
    ''' Averages all points to get a centroid, then fans triangles from it to each consecutive pair,
    ''' wrapping the last point back to the first. Four points give (c,p0,p1), (c,p1,p2), (c,p2,p3)
    ''' and (c,p3,p0). Each triangle's distance is the mean camera distance of its three vertices,
    ''' and its vertices are projected with GLuProject. Each triangle is appended to 多角形構成要素 with b1
    ''' and b2, and the 3D centroid is returned.
    ''' </summary>
    Public Shared Function 三角形に分割(ByRef 辺要素＿多角形 As List(Of System.Windows.Media.Media3D.Point3D), ByRef b1() As Integer, ByRef b2() As Integer) As Point3D

        Dim camera_point As Point3D = New Point3D(MainW.カメラ位置(0), MainW.カメラ位置(1), MainW.カメラ位置(2))
        Dim sumX = 0.0, sumY = 0.0, sumZ = 0.0
        Dim cnt = 0
        For Each point As Point3D In 辺要素＿多角形
            sumX += point.X
            sumY += point.Y
            sumZ += point.Z
            cnt += 1
        Next
        Dim CenterPoint As New Point3D(sumX / cnt, sumY / cnt, sumZ / cnt)

        Dim point2D_1 As Point = GLuProject(CenterPoint)

        Dim m As Integer = 0
        For Each p3 In 辺要素＿多角形

            Dim p1, p2 As Integer
            ' p1 wraps to 0 for the last point, which closes the fan.
            If m = 辺要素＿多角形.Count - 1 Then
                p1 = 0
            Else
                p1 = m + 1
            End If
            p2 = m

            Dim distance As Single = 0
            distance += MainW.GetDistance3D(camera_point, CenterPoint)
            distance += MainW.GetDistance3D(camera_point, 辺要素＿多角形(p2))
            distance += MainW.GetDistance3D(camera_point, 辺要素＿多角形(p1))
            distance = distance / 3

            Dim b3 = GLuProject(辺要素＿多角形(p2))
            Dim b4 = GLuProject(辺要素＿多角形(p1))
            Dim o As New 構成要素三角形Class(b1, b2, distance, point2D_1, b3, b4)
            組み合わせテストClass.多角形構成要素.Add(o)

            m += 1
        Next
        Return CenterPoint
    End Function


    Public Shared Function Get中点3D(ByVal p1 As System.Windows.Media.Media3D.Point3D, ByVal p2 As System.Windows.Media.Media3D.Point3D) As System.Windows.Media.Media3D.Point3D
        Dim x1 = (p1.X + p2.X) / 2
        Dim y1 = (p1.Y + p2.Y) / 2
        Dim z1 = (p1.Z + p2.Z) / 2
        Return New System.Windows.Media.Media3D.Point3D(x1, y1, z1)
    End Function

    ''' <summary>
    ''' Halves are computed in Double and then converted to Integer when the Point is built. For
    ''' example, (1,1) and (2,4) give (1.5, 2.5), which becomes (2,2) under VB rounding.
    ''' </summary>
    Public Shared Function Get中点2D(ByVal p1 As System.Drawing.Point, ByVal p2 As System.Drawing.Point)
        Dim x1 = (p1.X + p2.X) / 2
        Dim y1 = (p1.Y + p2.Y) / 2
        Return New System.Drawing.Point(x1, y1)
    End Function


    ''' <summary>
    ''' Marks the visible segments. The triangles are sorted, and for each segment the scan stops at
    ''' the first triangle whose 距離 is greater than the segment's, so the method relies on that
    ''' order. A segment is hidden only when its 2D midpoint falls inside a triangle from a polygon
    ''' that does not include the segment's own line. If it is not hidden, its section flag is set.
    ''' </summary>
    Public Shared Sub 陰線処理描画(ByVal IsInDebug As Boolean)
        ' In debug mode, every triangle becomes an invisible path whose tooltip lists its parent
        ' lines and distance. The path0 handlers reveal it on hover.
        If 設定.開発用checkBox_三角形選択 Then
            組み合わせテストClass.多角形構成要素.Sort()
            組み合わせテストClass.多角形構成要素.Reverse()
            For Each a In 組み合わせテストClass.多角形構成要素

                Dim p1 As System.Drawing.Point = a.点座標(0)
                ' pan2D is added to the triangle points before flipping. The visibility test below
                ' adds the same offset, without flipping, before comparing against the segment
                ' points.
                p1.X += MainW.pan2D.X
                p1.Y += MainW.pan2D.Y
                p1 = Y方向反転移動(p1)
                Dim s1 = "M " + showVector2D2(p1) + " "

                p1 = a.点座標(1)
                p1.X += MainW.pan2D.X
                p1.Y += MainW.pan2D.Y
                p1 = Y方向反転移動(p1)
                s1 = s1 + "L " + showVector2D2(p1) + " "

                p1 = a.点座標(2)
                p1.X += MainW.pan2D.X
                p1.Y += MainW.pan2D.Y
                p1 = Y方向反転移動(p1)
                s1 = s1 + "L " + showVector2D2(p1) + " "

                p1 = a.点座標(0)
                p1.X += MainW.pan2D.X
                p1.Y += MainW.pan2D.Y
                p1 = Y方向反転移動(p1)
                s1 = s1 + "L " + showVector2D2(p1) + " Z"
                Dim path As New System.Windows.Shapes.Path
                path.Stroke = Brushes.LightBlue
                path.StrokeThickness = 0
                path.Fill = Brushes.Pink
                path.Data = Geometry.Parse(s1)
                path.Opacity = 0

                Dim tootip = ""
                For Each t In a.親多角形構成線分
                    If tootip <> "" Then
                        tootip = tootip + ","
                    End If
                    tootip = tootip + t.ToString
                Next
                path.ToolTip = "親多角形構成線分(辺) " + tootip + " 距離=" + CStr(a.距離)
                MainW.canvas1.Children.Add(path)

                AddHandler path.MouseEnter, AddressOf path0_MouseEnter
                AddHandler path.MouseLeave, AddressOf path0_MouseLeave
            Next
        End If
        組み合わせテストClass.多角形構成要素.Sort()

        For t_xxxa = 0 To ZIndexObj_直線.Count - 1
            Dim tup As 直線と距離Strc = ZIndexObj_直線(t_xxxa)
            Dim centerPoint As System.Drawing.Point = Get中点2D(tup.直線要素.Item1, tup.直線要素.Item2)
            Dim cnt = 0
            For Each a In 組み合わせテストClass.多角形構成要素
                If tup.距離 < a.距離 Then
                    Exit For
                End If
                Dim p1 As System.Drawing.Point = a.点座標(0)
                p1.X += MainW.pan2D.X
                p1.Y += MainW.pan2D.Y
                Dim p2 As System.Drawing.Point = a.点座標(1)
                p2.X += MainW.pan2D.X
                p2.Y += MainW.pan2D.Y
                Dim p3 As System.Drawing.Point = a.点座標(2)
                p3.X += MainW.pan2D.X
                p3.Y += MainW.pan2D.Y
                If IsPointInTriangle(centerPoint, p1, p2, p3) = True Then
                    cnt += 1
                    ' A triangle that belongs to the segment's own line does not hide the segment,
                    ' so cnt is reset and the scan goes on. Any other containing triangle ends the
                    ' scan with cnt = 1.
                    If Array.IndexOf(a.親多角形構成線分, tup.親_線2D要素) > -1 Then
                        cnt = 0
                    Else
                        Exit For
                    End If
                End If
            Next
            ' The flag is set only for visible segments. Hidden ones keep the value set when the
            ' sections were initialised in drawObj_new.
            If cnt = 0 Then
                MainW.線2D_arr(tup.親_線2D要素).ベジエ構成区間表示(tup.区間Index) = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Takes the signs of the cross products around p. When all three are negative, or none is, the
    ''' point counts as inside, for either winding order. For triangle (0,0),(10,0),(0,10) and p =
    ''' (2,2), r1 = 20, r2 = 60 and r3 = 20, so the result is True. A zero product counts as not
    ''' negative.
    ''' </summary>
    Public Shared Function IsPointInTriangle(ByVal p As System.Drawing.Point,
                             ByVal p1 As System.Drawing.Point, ByVal p2 As System.Drawing.Point, ByVal p3 As System.Drawing.Point) As Boolean

        Dim r1 As Single = Vector.CrossProduct(New Vector(p1.X - p.X, p1.Y - p.Y), New Vector(p2.X - p.X, p2.Y - p.Y))
        Dim r2 As Single = Vector.CrossProduct(New Vector(p2.X - p.X, p2.Y - p.Y), New Vector(p3.X - p.X, p3.Y - p.Y))
        Dim r3 As Single = Vector.CrossProduct(New Vector(p3.X - p.X, p3.Y - p.Y), New Vector(p1.X - p.X, p1.Y - p.Y))

        Dim b1 As Boolean = (r1 < 0)
        Dim b2 As Boolean = (r2 < 0)
        Dim b3 As Boolean = (r3 < 0)
        Return ((b1 = b2) And (b2 = b3))
    End Function

    Private Shared Function get2D交点(ByVal p1 As System.Drawing.Point, ByVal p2 As System.Drawing.Point, ByVal p3 As System.Drawing.Point, ByVal p4 As System.Drawing.Point) As System.Drawing.Point
        '２直線の交点を求める
        '戻り値：	p1,p2を結ぶ直線とp3,p4を結ぶ直線の交点。
        Dim cross As System.Drawing.Point = New System.Drawing.Point(0, 0)

        ' An Is始点終点共通 result of True ends the check with (0,0).
        If Is始点終点共通(p1, p2, p3, p4) Then
            Return cross
        End If

        ' If any end point has a coordinate beyond ±4000, the result is (0,0).
        If p1.X > 4000 OrElse p1.Y > 4000 OrElse p2.X > 4000 OrElse p2.Y > 4000 OrElse p3.X > 4000 OrElse p3.Y > 4000 OrElse p4.X > 4000 OrElse p4.Y > 4000 Then
            Return cross
        End If

        If p1.X < -4000 OrElse p1.Y < -4000 OrElse p2.X < -4000 OrElse p2.Y < -4000 OrElse p3.X < -4000 OrElse p3.Y < -4000 OrElse p4.X < -4000 OrElse p4.Y < -4000 Then
            Return cross
        End If

        ' m is the parameter along p1-p2 and n the parameter along p3-p4. For (0,0)-(10,10)
        ' against (0,10)-(10,0), t1 = -100, t2 = -100 and t3 = -200, so m = n = 0.5 and the
        ' crossing is (5,5).
        Dim t1 As Single = (p4.Y - p3.Y) * (p4.X - p1.X) - (p4.X - p3.X) * (p4.Y - p1.Y)
        Dim t2 As Single = (p2.X - p1.X) * (p4.Y - p1.Y) - (p2.Y - p1.Y) * (p4.X - p1.X)
        Dim t3 As Single = (p2.X - p1.X) * (p4.Y - p3.Y) - (p2.Y - p1.Y) * (p4.X - p3.X)
        ' Parallel segments give t3 = 0 and return here. A t3 of either sign whose size is at
        ' least 0.00001 goes on to the division.
        If Math.Abs(t3) < 0.00001 Then
            Return cross
        End If
        Dim m As Single = t1 / t3
        Dim n As Single = t2 / t3

        ' The segments cross only when both parameters lie in [0,1]. Otherwise the result is
        ' (0,0), which the caller reads as no crossing.
        If m >= 0 And m <= 1 And n >= 0 And n <= 1 Then
        Else
            Return cross
        End If

        cross.X = CInt(p1.X + m * (p2.X - p1.X))
        cross.Y = CInt(p1.Y + m * (p2.Y - p1.Y))

        Return cross

    End Function

    ''' <summary>
    ''' Returns True when GetDistance2d高速 with argument 1 is nonzero for any of the four pairings of
    ''' an end point of the first segment with an end point of the second.
    ''' </summary>
    Private Shared Function Is始点終点共通(ByVal p1 As System.Drawing.Point, ByVal p2 As System.Drawing.Point, ByVal p3 As System.Drawing.Point, ByVal p4 As System.Drawing.Point) As Boolean
        If MainW.GetDistance2d高速(1, p1, p3) <> 0 Then Return True
        If MainW.GetDistance2d高速(1, p1, p4) <> 0 Then Return True
        If MainW.GetDistance2d高速(1, p2, p3) <> 0 Then Return True
        If MainW.GetDistance2d高速(1, p2, p4) <> 0 Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Works in three passes. The first finds crossings between line pairs and records each
    ''' crossing once for each line's segment. The second inserts each crossing after its segment's
    ''' start point. The third thins each line to points spaced at least path_interval apart. Both
    ''' point lists of every line are replaced.
    ''' </summary>
    Private Shared Sub 交点処理()
        Dim t_xxx = 0
        Dim l2 As New List(Of Tuple(Of Integer, Integer, System.Drawing.Point))()
        Dim path_interval = 5
        t_xxx = 0
        For Each obj In MainW.線2D_arr
            obj.Make外形rect()
            ' A line whose bounding rectangle is under 40 in both width and height is not tested
            ' against earlier lines, but it still advances the index and earlier lines are still
            ' tested against it.
            If obj.外形rect.Width < 40 And obj.外形rect.Height < 40 Then
                t_xxx += 1
                Continue For
            End If
            ' Each line is compared only with lines of lower index, so every pair is tried once.
            ' t_xxx equals obj's index here.
            For ooo = 0 To t_xxx - 1
                Dim obj2 As 線2D_class = MainW.線2D_arr(ooo)
                If obj.外形rect.IntersectsWith(obj2.外形rect) = False Then
                    Continue For
                End If
                For iii = 0 To obj.ベジエ通過点2D.Count - 2
                    Dim p1_1d As Point = obj.ベジエ通過点2D(iii)
                    Dim p2_1d As Point = obj.ベジエ通過点2D(iii + 1)
                    For jjj = 0 To obj2.ベジエ通過点2D.Count - 2
                        Dim p1_2d As Point = obj2.ベジエ通過点2D(jjj)
                        Dim p2_2d As Point = obj2.ベジエ通過点2D(jjj + 1)

                        Dim res = get2D交点(p1_1d, p2_1d, p1_2d, p2_2d)
                        If res.X = 0 And res.Y = 0 Then
                            Continue For
                        End If
                        ' A crossing is dropped when GetDistance2d高速 with argument 4 is nonzero
                        ' against either end of either segment, or against any crossing already
                        ' recorded.
                        If MainW.GetDistance2d高速(4, p1_1d, res) <> 0 Then
                            Continue For
                        End If
                        If MainW.GetDistance2d高速(4, p2_1d, res) <> 0 Then
                            Continue For
                        End If
                        If MainW.GetDistance2d高速(4, p1_2d, res) <> 0 Then
                            Continue For
                        End If
                        If MainW.GetDistance2d高速(4, p2_2d, res) <> 0 Then
                            Continue For
                        End If
                        Dim isNear As Boolean = False
                        For Each u In l2
                            If MainW.GetDistance2d高速(4, u.Item3, res) <> 0 Then
                                isNear = True
                                Exit For
                            End If
                        Next
                        If isNear Then
                            Continue For
                        End If
                        ' The same point is recorded twice, once with each line's index and
                        ' segment index.
                        l2.Add(Tuple.Create(t_xxx, iii, res))
                        l2.Add(Tuple.Create(ooo, jjj, res))
                    Next

                Next

            Next
            t_xxx += 1
        Next

        ' These buffers are reused for every line. Each assignment below copies them into new
        ' lists, so clearing them later leaves the line's data unchanged.
        Dim newBezierP As New List(Of System.Drawing.Point)
        Dim new3DP As New List(Of System.Windows.Media.Media3D.Point3D)
        t_xxx = 0
        For Each obj In MainW.線2D_arr

            newBezierP.Clear()
            new3DP.Clear()
            For iii = 0 To obj.ベジエ通過点2D.Count - 2
                Dim p1_1d As Point = obj.ベジエ通過点2D(iii)
                Dim p2_1d As Point = obj.ベジエ通過点2D(iii + 1)
                newBezierP.Add(p1_1d)
                new3DP.Add(obj.ベジエ通過点3D(iii))
                ' FindAll returns an empty list when the segment has no crossings, so nothing gets
                ' inserted.
                Dim l2_小 = l2.FindAll(Function(c) c.Item1 = t_xxx And c.Item2 = iii)
                If l2_小 IsNot Nothing Then
                    比較用point = p1_1d
                    l2_小.Sort(comp2)
                    For Each a In l2_小
                        newBezierP.Add(a.Item3)
                        ' An inserted crossing takes the segment start's 3D point, because no 3D
                        ' position is interpolated for it.
                        new3DP.Add(obj.ベジエ通過点3D(iii))
                    Next
                End If
            Next
            newBezierP.Add(obj.ベジエ通過点2D(obj.ベジエ通過点2D.Count - 1))
            new3DP.Add(obj.ベジエ通過点3D(obj.ベジエ通過点3D.Count - 1))
            obj.ベジエ通過点2D = New List(Of Point)(newBezierP)
            obj.ベジエ通過点3D = New List(Of System.Windows.Media.Media3D.Point3D)(new3DP)

            newBezierP.Clear()
            newBezierP.Add(obj.ベジエ通過点2D(0))
            new3DP.Clear()
            new3DP.Add(obj.ベジエ通過点3D(0))
            ' Segment lengths add up, and a point is kept once the sum reaches 5, after which the
            ' sum resets to 0. For segment lengths 3,3,3,3, points 0, 2 and 4 are kept.
            Dim interval As Single = 0
            For iii = 0 To obj.ベジエ通過点2D.Count - 2
                Dim p1_1d As Point = obj.ベジエ通過点2D(iii)
                Dim p2_1d As Point = obj.ベジエ通過点2D(iii + 1)
                interval += MainW.GetDistance2d(p1_1d, p2_1d)
                If interval >= path_interval Then
                    interval = 0
                    newBezierP.Add(p2_1d)
                    new3DP.Add(obj.ベジエ通過点3D(iii + 1))
                End If
            Next
            ' The final point is appended unless the thinning already kept it, so each line keeps
            ' both of its end points.
            Dim p As Point = obj.ベジエ通過点2D(obj.ベジエ通過点2D.Count - 1)
            If newBezierP(newBezierP.Count - 1) <> p Then
                newBezierP.Add(p)
                new3DP.Add(obj.ベジエ通過点3D(obj.ベジエ通過点3D.Count - 1))
            End If
            obj.ベジエ通過点2D = New List(Of Point)(newBezierP)
            obj.ベジエ通過点3D = New List(Of System.Windows.Media.Media3D.Point3D)(new3DP)
            t_xxx += 1
        Next

    End Sub

    ''' <summary>
    ''' Copies the start, control and end handle positions (2D and 3D) into each line and then calls
    ''' 通過点設定. The control handle is read only when type1 = 0. The shared locals sit outside the
    ''' lambda, so the lock serialises the whole body and stops parallel iterations from overwriting
    ''' each other's values.
    ''' </summary>
    Public Shared Sub drawObj初期設定()
        Dim lockObj As Object = New Object
        Dim P1_2D As System.Drawing.Point
        Dim c1_2D As System.Drawing.Point
        Dim p2_2D As System.Drawing.Point
        Dim p1_3D As System.Windows.Media.Media3D.Point3D
        Dim c1_3D As System.Windows.Media.Media3D.Point3D
        Dim p2_3D As System.Windows.Media.Media3D.Point3D
        Parallel.ForEach(MainW.線2D_arr, Sub(k2)
                                           SyncLock lockObj
                                               P1_2D = ハンドルポイント管理.ハンドルポイント(k2.起点Index).point_2D
                                               If k2.type1 = 0 Then
                                                   c1_2D = ハンドルポイント管理.ハンドルポイント(k2.制御点Index).point_2D
                                               End If
                                               p2_2D = ハンドルポイント管理.ハンドルポイント(k2.終点Index).point_2D
                                               p1_3D = ハンドルポイント管理.ハンドルポイント(k2.起点Index).point_3D
                                               If k2.type1 = 0 Then
                                                   c1_3D = ハンドルポイント管理.ハンドルポイント(k2.制御点Index).point_3D
                                               End If
                                               p2_3D = ハンドルポイント管理.ハンドルポイント(k2.終点Index).point_3D
                                               k2.始点2D = P1_2D
                                               k2.制御点2D = c1_2D
                                               k2.終点2D = p2_2D
                                               k2.始点3D = p1_3D
                                               k2.制御点3D = c1_3D
                                               k2.終点3D = p2_3D
                                               k2.通過点設定()
                                           End SyncLock
                                       End Sub)
    End Sub
End Class
