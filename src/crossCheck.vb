''' <summary>
''' Finds closed triangles and quadrilaterals in the graph formed by the endpoints of MainW.線2D_arr,
''' plus "lips" (two lines with the same endpoints), and keeps them in shared result lists. 三角形四角形抽出
''' drives the work. It first normalizes and sorts the lines and builds the adjacency table 接する点. It
''' then runs the recursive search 多角形探索思考, tracking each path with 思考class, first for 3 corners and
''' then for 4. Near-coplanar triangles that share an edge are merged into quadrilaterals,
''' quadrilaterals containing a triangle are dropped, and saved exclusions are re-applied. Each
''' tuple list and its str list must stay index-aligned, so every add or removal touches both.
''' </summary>
Public Class 組み合わせテストClass

    ''' <summary>
    ''' Found triangles as vertex indices in path order plus an excluded flag; entry i pairs with
    ''' 探索結果＿三角形str(i).
    ''' </summary>
    Public Shared Property 探索結果＿三角形 As New List(Of Tuple(Of Integer(), Boolean))
    ''' <summary>
    ''' Sorted, comma-joined vertex keys, e.g. path {7,2,5} gives "2,5,7"; a leading "#" marks an
    ''' excluded entry.
    ''' </summary>
    Public Shared Property 探索結果＿三角形str As New List(Of String)
    Public Shared Property 探索結果＿四角形 As New List(Of Tuple(Of Integer(), Boolean))
    Public Shared Property 探索結果＿四角形str As New List(Of String)
    ''' <summary>
    ''' Lips as (smaller endpoint, larger endpoint, excluded flag).
    ''' </summary>
    Public Shared Property 探索結果＿lips As New List(Of Tuple(Of Integer, Integer, Boolean))
    Public Shared Property 多角形構成要素 As New List(Of 構成要素三角形Class)
    ''' <summary>
    ''' Corner count for the current search pass; 多角形探索思考 reads it to know when a path is full.
    ''' </summary>
    Public Shared Property 探索多角形角数 As Integer = 3
    ''' <summary>
    ''' Adjacency table indexed by point index; entry c holds the other endpoint of each line
    ''' touching c, once per line, so two lines between the same points give a duplicate neighbour.
    ''' </summary>
    Private Shared 接する点(0) As List(Of Integer)
    Public Shared Sub 三角形四角形抽出()
        探索結果＿三角形.Clear()
        探索結果＿三角形str.Clear()
        探索結果＿四角形.Clear()
        探索結果＿四角形str.Clear()
        Dim 探索対象geo As New List(Of 線2D_class),
            c, d, e, f, n0 As Integer,
            a0 As 線2D_class,
            t0 As System.Diagnostics.Stopwatch
        Dim b0, b1 As Integer()

        t0 = New System.Diagnostics.Stopwatch '時間計測用
        t0.Start()
        '線を起点-終点で並び替え
        For Each a0 In MainW.線2D_arr
            ' Swapping makes every line run from the smaller to the larger index; Lips型探索 relies
            ' on this when it compares neighbouring entries after the sort.
            If a0.終点Index < a0.起点Index Then
                d = a0.終点Index : a0.終点Index = a0.起点Index : a0.起点Index = d
            End If
        Next
        MainW.線2D_arr.Sort()

        '対象幾何を線の端点を起点とする座標リストに
        Dim u0 As New List(Of Integer)
        For Each a0 In MainW.線2D_arr
            ' Only Count and Max of this distinct-endpoint list are used.
            If Not u0.Contains(a0.起点Index) Then u0.Add(a0.起点Index)
            If Not u0.Contains(a0.終点Index) Then u0.Add(a0.終点Index)
        Next

        '各座標に接続する他点とのリスト＜接する点＞
        Dim sk As 思考class
        If u0.Count > 0 Then
            ' Sized to the highest endpoint index so a point index addresses its list directly,
            ' e.g. endpoints {0,3,8} give 9 lists, and unused indices get empty ones.
            ReDim 接する点(u0.Max)
            For c = 0 To u0.Max
                接する点(c) = New List(Of Integer)
                For Each a0 In MainW.線2D_arr
                    If a0.起点Index = c Then 接する点(c).Add(a0.終点Index)
                    If a0.終点Index = c Then 接する点(c).Add(a0.起点Index)
                Next
            Next
        Else
            ' No lines: an empty table, so the search below is skipped.
            ReDim 接する点(-1)
        End If

        '三角形探索-------
        If 接する点.Count < 1 Then GoTo skip
        探索多角形角数 = 3
        ' Every point is tried as a start, so one cycle is found once from each of its vertices
        ' and in both directions; the sorted key rejects these repeats.
        For c = 0 To 接する点.Count - 1
            ' levelup(c) stores c as path slot 0 and sets levels to 0.
            sk = New 思考class(探索多角形角数)
            sk.levelup(c)
            多角形探索思考(c, sk)
        Next
        ' Merging can delete lines from MainW.線2D_arr, so the adjacency table is rebuilt before
        ' the quadrilateral pass.
        Call 三角形重複整理()
        u0.Clear()
        For Each a0 In MainW.線2D_arr
            If Not u0.Contains(a0.起点Index) Then u0.Add(a0.起点Index)
            If Not u0.Contains(a0.終点Index) Then u0.Add(a0.終点Index)
        Next
        If u0.Count > 0 Then
            ReDim 接する点(u0.Max)
            For c = 0 To u0.Max
                接する点(c) = New List(Of Integer)
                For Each a0 In MainW.線2D_arr
                    If a0.起点Index = c Then 接する点(c).Add(a0.終点Index)
                    If a0.終点Index = c Then 接する点(c).Add(a0.起点Index)
                Next
            Next
        End If

        '四角形探索--------------------
        探索多角形角数 = 4
        ' Results add to the quadrilaterals already produced by merging triangle pairs.
        For c = 0 To 接する点.Count - 1
            sk = New 思考class(探索多角形角数)
            sk.levelup(c)
            多角形探索思考(c, sk)
        Next
skip:
        '三角形の3頂点をすべて含む四角形は除く
        Do While (探索結果＿四角形.Count > 0)
            n0 = 探索結果＿四角形.Count
            ' Runs backward so RemoveAt does not shift entries still to be visited.
            For c = 探索結果＿四角形.Count - 1 To 0 Step -1
                b0 = 探索結果＿四角形(c).Item1
                For Each tr In 探索結果＿三角形
                    b1 = tr.Item1
                    f = 0
                    For e = 0 To 2
                        ' f counts how many triangle vertices appear in the quadrilateral; f = 3
                        ' means the triangle lies on its corners, e.g. quad {1,2,3,4} with
                        ' triangle {1,2,4}.
                        If Array.IndexOf(b0, b1(e)) > -1 Then f += 1
                    Next
                    If f = 3 Then
                        探索結果＿四角形.RemoveAt(c)
                        探索結果＿四角形str.RemoveAt(c)
                        ' Entry c is gone, so no further triangle is checked against it.
                        Exit For
                    End If
                Next
            Next
            If n0 = 探索結果＿四角形.Count Then Exit Do
        Loop
        'lips型
        探索結果＿lips.Clear()
        ' Uses the sorted line list after any lines were removed by merging.
        Call Lips型探索()

        '除外多角形
        For Each t In MainWindow.除外多角形
            Call 除外多角形処理(t)
        Next

        t0.Stop()
        For Each t In MainWindow.除外多角形
        Next
    End Sub
    ''' <summary>
    ''' Undoes 除外多角形処理 for one key. The comma-separated indices are sorted into a key, e.g. "5,2,7"
    ''' becomes "2,5,7". The matching lip flag is cleared, and any triangle or quadrilateral keyed
    ''' "#"+key gets flag False and loses its "#".
    ''' </summary>
    Public Shared Sub 除外多角形戻し(s As String)
        Dim fz() As Integer, c, t As Integer
        Dim sa() As String = s.Split(","c)
        If sa.Length < 1 Then Exit Sub
        ReDim fz(sa.Length - 1)
        c = 0
        For Each ss In sa
            ' A non-numeric part becomes -1, which no vertex key contains.
            If Not Integer.TryParse(ss, t) Then t = -1
            fz(c) = t : c += 1
        Next
        Array.Sort(fz)
        s = ""
        For Each t In fz
            If s <> "" Then s &= ","
            s &= t.ToString
        Next
        ' Lip items are already smaller-first, so they match a sorted two-index key.
        c = 探索結果＿lips.FindIndex(Function(tp) tp.Item1.ToString & "," & tp.Item2.ToString = s)
        If c > -1 Then 探索結果＿lips(c) = Tuple.Create(探索結果＿lips(c).Item1, 探索結果＿lips(c).Item2, False)
        c = 探索結果＿三角形str.FindIndex(Function(x) x = "#" & s)
        If c > -1 Then
            探索結果＿三角形(c) = Tuple.Create({探索結果＿三角形(c).Item1(0), 探索結果＿三角形(c).Item1(1), 探索結果＿三角形(c).Item1(2)}, False)
            If 探索結果＿三角形str(c).StartsWith("#") Then 探索結果＿三角形str(c) = 探索結果＿三角形str(c).Substring(1)
        End If
        c = 探索結果＿四角形str.FindIndex(Function(x) x = "#" & s)
        If c > -1 Then
            探索結果＿四角形(c) = Tuple.Create({探索結果＿四角形(c).Item1(0), 探索結果＿四角形(c).Item1(1), 探索結果＿四角形(c).Item1(2), 探索結果＿四角形(c).Item1(3)}, False)
            If 探索結果＿四角形str(c).StartsWith("#") Then 探索結果＿四角形str(c) = 探索結果＿四角形str(c).Substring(1)
        End If
    End Sub
    ''' <summary>
    ''' Marks the entry for a key as excluded by setting its flag and prefixing "#". Lookup uses the
    ''' bare key, so an entry already starting with "#" is not matched and prefixed again.
    ''' </summary>
    Public Shared Sub 除外多角形処理(s As String)
        Dim fz() As Integer, c, t As Integer
        Dim sa() As String = s.Split(","c)
        If sa.Length < 1 Then Exit Sub
        ReDim fz(sa.Length - 1)
        c = 0
        For Each ss In sa
            If Not Integer.TryParse(ss, t) Then t = -1
            fz(c) = t : c += 1
        Next
        Array.Sort(fz)
        s = ""
        For Each t In fz
            If s <> "" Then s &= ","
            s &= t.ToString
        Next
        c = 探索結果＿lips.FindIndex(Function(tp) tp.Item1.ToString & "," & tp.Item2.ToString = s)
        If c > -1 Then 探索結果＿lips(c) = Tuple.Create(探索結果＿lips(c).Item1, 探索結果＿lips(c).Item2, True)
        ' The lip update above and this triangle lookup use the same normalized key.
        c = 探索結果＿三角形str.FindIndex(Function(x) x = s)
        If c > -1 Then
            探索結果＿三角形(c) = Tuple.Create({探索結果＿三角形(c).Item1(0), 探索結果＿三角形(c).Item1(1), 探索結果＿三角形(c).Item1(2)}, True)
            探索結果＿三角形str(c) = "#" & 探索結果＿三角形str(c)
        End If
        c = 探索結果＿四角形str.FindIndex(Function(x) x = s)
        If c > -1 Then
            探索結果＿四角形(c) = Tuple.Create({探索結果＿四角形(c).Item1(0), 探索結果＿四角形(c).Item1(1), 探索結果＿四角形(c).Item1(2), 探索結果＿四角形(c).Item1(3)}, True)
            探索結果＿四角形str(c) = "#" & 探索結果＿四角形str(c)
        End If
    End Sub
    ''' <summary>
    ''' Repeats merge passes until the triangle count holds steady. It then drops every triangle
    ''' with an edge that no longer has a line, e.g. after its shared edge was deleted by a merge.
    ''' </summary>
    Public Shared Sub 三角形重複整理()
        Dim n0, c As Integer
        Do While 探索結果＿三角形.Count > 0
            n0 = 探索結果＿三角形.Count
            三角形重複整理a()
            ' A pass of 三角形重複整理a merges at most one pair, hence the loop.
            If 探索結果＿三角形.Count = n0 Then Exit Do
        Loop
        For c = 探索結果＿三角形.Count - 1 To 0 Step -1
            With 探索結果＿三角形(c)
                If MainW.探索2DLine2(.Item1(0), .Item1(1)) Is Nothing OrElse
                    MainW.探索2DLine2(.Item1(1), .Item1(2)) Is Nothing OrElse
                    MainW.探索2DLine2(.Item1(2), .Item1(0)) Is Nothing Then
                    探索結果＿三角形.RemoveAt(c)
                    探索結果＿三角形str.RemoveAt(c)
                End If
            End With
        Next
    End Sub
    ''' <summary>
    ''' Looks for two triangles that share two vertices and lie in nearly the same plane. It records
    ''' the quadrilateral made from the shared line's endpoints and the two apexes, then deletes
    ''' both triangles and the shared line. Bezier control points that no remaining line uses are
    ''' hidden.
    ''' </summary>
    Public Shared Sub 三角形重複整理a()
        Dim j, k, i, index As Integer, coe As Single, b0, b1 As Integer()
        Dim plane0, plane1 As Tuple(Of System.Windows.Media.Media3D.Point3D, System.Windows.Media.Media3D.Point3D, System.Windows.Media.Media3D.Point3D)
        Dim flag0 As Boolean
        Dim tpx As Tuple(Of Integer, Integer) = Nothing, s1 As String
        Dim alist As New List(Of Integer), rlist As New List(Of Integer)
        For i = 0 To 探索結果＿三角形.Count - 1
            b0 = 探索結果＿三角形(i).Item1
            plane0 = Tuple.Create(ハンドルポイント管理.ハンドルポイント(b0(0)).point_3D _
                , ハンドルポイント管理.ハンドルポイント(b0(1)).point_3D, ハンドルポイント管理.ハンドルポイント(b0(2)).point_3D)
            For j = i + 1 To 探索結果＿三角形.Count - 1
                b1 = 探索結果＿三角形(j).Item1
                flag0 = False
                ' tpx records which two of b0's vertices are shared, for the line lookup below.
                If (b0(0) = b1(0) And b0(1) = b1(1)) Or (b0(0) = b1(1) And b0(1) = b1(2)) Or (b0(0) = b1(0) And b0(1) = b1(2)) Then
                    flag0 = True
                    tpx = Tuple.Create(b0(0), b0(1))
                ElseIf (b0(1) = b1(0) And b0(2) = b1(1)) Or (b0(1) = b1(1) And b0(2) = b1(2)) Or (b0(1) = b1(0) And b0(2) = b1(2)) Then
                    flag0 = True
                    tpx = Tuple.Create(b0(1), b0(2))
                ElseIf (b0(0) = b1(0) And b0(2) = b1(1)) Or (b0(0) = b1(1) And b0(2) = b1(2)) Or (b0(0) = b1(0) And b0(2) = b1(2)) Then
                    flag0 = True
                    tpx = Tuple.Create(b0(0), b0(2))
                End If
                If flag0 = True Then    '2つの三角形は共有する線分a,b,を持ち、辺aの制御点と辺cの制御点が接点になっているか判定
                    plane1 = Tuple.Create(ハンドルポイント管理.ハンドルポイント(b1(0)).point_3D _
                        , ハンドルポイント管理.ハンドルポイント(b1(1)).point_3D, ハンドルポイント管理.ハンドルポイント(b1(2)).point_3D)
                    Dim 方程式0 = 平面の方程式(plane0.Item1, plane0.Item2, plane0.Item3)
                    Dim 方程式1 = 平面の方程式(plane1.Item1, plane1.Item2, plane1.Item3)
                    ' coe is |cos| of the angle between the two plane normals: |n0·n1| /
                    ' (|n0||n1|).
                    coe = Math.Abs(方程式0.Item1 * 方程式1.Item1 + 方程式0.Item2 * 方程式1.Item2 + 方程式0.Item3 * 方程式1.Item3)
                    coe /= CSng(Math.Sqrt(方程式0.Item1 ^ 2 + 方程式0.Item2 ^ 2 + 方程式0.Item3 ^ 2) * Math.Sqrt(方程式1.Item1 ^ 2 + 方程式1.Item2 ^ 2 + 方程式1.Item3 ^ 2))
                    ' Within 0.05 of 1 accepts normals up to about 18 degrees apart (cos 18° ≈
                    ' 0.951); a zero normal from collinear points gives NaN, which fails this
                    ' test.
                    If Math.Abs(coe - 1) < 0.05 Then
                        If Not alist.Contains(i) Then alist.Add(i)
                        If Not alist.Contains(j) Then alist.Add(j)
                        ' Item2 is the line's index in MainW.線2D_arr, used later to delete it.
                        Dim p As Tuple(Of 線2D_class, Integer) = MainW.探索2DLine2(tpx.Item1, tpx.Item2)
                        If p Is Nothing Then
                            Exit For
                        End If
                        rlist.Add(p.Item2)
                        ' Order is shared start, apex of i, shared end, apex of j, so neighbouring
                        ' corners are joined by edges.
                        Dim a1 As Integer() = New Integer(3) {}, ax, ay As Integer()   '四角形のインデックス取得
                        a1(0) = p.Item1.起点Index : a1(2) = p.Item1.終点Index
                        ax = 探索結果＿三角形(i).Item1 : ay = 探索結果＿三角形(j).Item1
                        If ax(0) = a1(0) And ax(1) = a1(2) Or ax(1) = a1(0) And ax(0) = a1(2) Then
                            a1(1) = ax(2)
                        ElseIf ax(1) = a1(0) And ax(2) = a1(2) Or ax(2) = a1(0) And ax(1) = a1(2) Then
                            a1(1) = ax(0)
                        ElseIf ax(0) = a1(0) And ax(2) = a1(2) Or ax(2) = a1(0) And ax(0) = a1(2) Then
                            a1(1) = ax(1)
                        End If
                        If ay(0) = a1(0) And ay(1) = a1(2) Or ay(1) = a1(0) And ay(0) = a1(2) Then
                            a1(3) = ay(2)
                        ElseIf ay(1) = a1(0) And ay(2) = a1(2) Or ay(2) = a1(0) And ay(1) = a1(2) Then
                            a1(3) = ay(0)
                        ElseIf ay(0) = a1(0) And ay(2) = a1(2) Or ay(2) = a1(0) And ay(0) = a1(2) Then
                            a1(3) = ay(1)
                        End If
                        ' The path-order copy is kept before a1 is sorted to build the key.
                        Dim aa(3) As Integer : Array.Copy(a1, aa, 4)
                        探索結果＿四角形.Add(Tuple.Create(aa, False))
                        Array.Sort(a1) : s1 = ""

                        For k = 0 To 3
                            If s1 <> "" Then s1 &= ","
                            s1 &= a1(k).ToString
                        Next
                        探索結果＿四角形str.Add(s1)
                        ' Stops after the first merge; the caller repeats.
                        GoTo skip1
                    End If
                End If
            Next
        Next
skip1:
        ' Backward removal keeps both triangle lists aligned.
        For index = 探索結果＿三角形.Count - 1 To 0 Step -1
            If alist.Contains(index) Then
                探索結果＿三角形.RemoveAt(index)
                探索結果＿三角形str.RemoveAt(index)
            End If
        Next

        '除外されなかった重複三角形の共有辺が削除された場合、共有辺の制御点を強制表示させる
        Dim a9x As New List(Of Integer), x20 As 線2D_class, a9y As New List(Of Integer)
        For index = 0 To rlist.Count - 1
            x20 = MainW.線2D_arr(rlist(index))
            ' Only Bezier lines carry a control point to release.
            If x20.type1 = 線2DType1.ベジエ Then
                a9x.Add(x20.制御点Index)
            End If
        Next
        ' Backward so indices in rlist still name the right lines.
        For index = MainW.線2D_arr.Count - 1 To 0 Step -1
            If rlist.Contains(index) Then
                MainW.線2D_arr.RemoveAt(index)
            End If
        Next
        ' A control point is hidden only when no remaining line uses it as control point or
        ' endpoint.
        For i = 0 To a9x.Count - 1
            For j = 0 To MainW.線2D_arr.Count - 1
                With MainW.線2D_arr(j)
                    If .type1 = 線2DType1.ベジエ Then
                        If .制御点Index = a9x(i) Then GoTo skip2
                    End If
                    If (.起点Index = a9x(i) Or .終点Index = a9x(i)) Then GoTo skip2
                End With
            Next
            a9y.Add(a9x(i))
            ハンドルポイント管理.ハンドルポイント(a9x(i)).type = ハンドルポイント属性.非表示
skip2:
        Next

    End Sub
    ''' <summary>
    ''' The normal (Vx,Vy,Vz) is the cross product (pb-pa)×(pc-pa), and D = -normal·pa. For example,
    ''' pa=(0,0,0), pb=(1,0,0), pc=(0,1,0) give (0,0,1,0).
    ''' </summary>
    Public Shared Function 平面の方程式(pa As System.Windows.Media.Media3D.Point3D, pb As System.Windows.Media.Media3D.Point3D, pc As System.Windows.Media.Media3D.Point3D) As Tuple(Of Single, Single, Single, Single)
        Dim Vx = CSng((pb.Y - pa.Y) * (pc.Z - pa.Z) - (pc.Y - pa.Y) * (pb.Z - pa.Z)) '点aを通る法線ベクトル
        Dim Vy = CSng((pb.Z - pa.Z) * (pc.X - pa.X) - (pc.Z - pa.Z) * (pb.X - pa.X))
        Dim Vz = CSng((pb.X - pa.X) * (pc.Y - pa.Y) - (pc.X - pa.X) * (pb.Y - pa.Y))

        Dim D = -CSng(Vx * pa.X + Vy * pa.Y + Vz * pa.Z) '平面の基本形定数  a.x + b.y + c.z + d = 0の「d」に当たる
        Return Tuple.Create(Vx, Vy, Vz, D)
    End Function
    ''' <summary>
    ''' Records a lip when neighbouring lines in the sorted list share both endpoints, are not both
    ''' straight, and have different control points, e.g. a straight line and a Bezier between
    ''' points 2 and 5.
    ''' </summary>
    Private Shared Sub Lips型探索()
        Dim i As Integer, i0, i1 As 線2D_class
        If MainW.線2D_arr.Count < 2 Then Exit Sub
        For i = 1 To MainW.線2D_arr.Count - 1
            i0 = MainW.線2D_arr(i) : i1 = MainW.線2D_arr(i - 1)
            ' Straight lines get control point -1, so two straight lines or a straight and Bezier
            ' pair compare consistently.
            If i0.type1 = 線2DType1.直線 Then i0.制御点Index = -1
            If i0.起点Index = i1.起点Index And i0.終点Index = i1.終点Index And Not (i0.type1 = 線2DType1.直線 And i1.type1 = 線2DType1.直線) And Not (i0.制御点Index = i1.制御点Index) Then
                If i0.起点Index > i0.終点Index Then
                    探索結果＿lips.Add(Tuple.Create(i0.終点Index, i0.起点Index, False))
                Else
                    探索結果＿lips.Add(Tuple.Create(i0.起点Index, i0.終点Index, False))
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Recursive search that extends the path to each neighbour except the point just left. When
    ''' the path is full, only a step back to the start counts, and the cycle is stored once per
    ''' sorted key.
    ''' </summary>
    Private Shared Sub 多角形探索思考(index As Integer, ByRef sk As 思考class)
        Dim s1 As String
        If Not (接する点 Is Nothing OrElse 接する点(index) Is Nothing) Then
            For Each index2 In 接する点(index)
                If sk.Is直前に戻る(index2) Then Continue For
                ' levels is the last filled slot, so n-1 means all corners are placed.
                If sk.levels = 探索多角形角数 - 1 Then
                    If sk.開始点 <> index2 Then Continue For
                    ' Sorting a copy gives a key independent of start point and direction.
                    Array.Copy(sk.経路, sk.経路tmp, 探索多角形角数)
                    Array.Sort(sk.経路tmp)
                    s1 = ""
                    For i = 0 To sk.経路.Length - 1
                        If s1 <> "" Then s1 &= ","
                        s1 &= sk.経路tmp(i).ToString
                    Next
                    If 探索多角形角数 = 3 Then
                        If 探索結果＿三角形str.Contains(s1) Then Continue For
                        探索結果＿三角形str.Add(s1)
                        探索結果＿三角形.Add(Tuple.Create(sk.経路, False))
                    End If
                    If 探索多角形角数 = 4 Then
                        If 探索結果＿四角形str.Contains(s1) Then Continue For
                        探索結果＿四角形str.Add(s1)
                        探索結果＿四角形.Add(Tuple.Create(sk.経路, False))
                    End If
                Else
                    ' Each branch gets its own copy so sibling neighbours do not share one path.
                    Dim nsk As New 思考class(探索多角形角数)
                    nsk = nsk.makeClone(sk)
                    nsk.levelup(index2)
                    多角形探索思考(index2, nsk)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Path tracker with a fixed number of slots; levels is the index of the last filled slot, -1
    ''' when empty.
    ''' </summary>
    Public Class 思考class
        Public Property levels As Integer = -1
        Public Property 経路 As Integer()
        Public Property 経路tmp As Integer()
        Public Property 角数 As Integer
        Public Sub New(ByVal _角数 As Integer)
            levels = -1
            角数 = _角数
            経路 = New Integer(_角数 - 1) {}
            経路tmp = New Integer(_角数 - 1) {}
        End Sub
        ''' <summary>
        ''' True when the target is the point visited just before the current one; with fewer than
        ''' two points placed there is none.
        ''' </summary>
        Public Function Is直前に戻る(飛び先 As Integer)
            If levels < 1 Then Return False
            If 経路(levels - 1) = 飛び先 Then Return True
            Return False
        End Function
        Public Function 直前にいた点() As Integer
            Return 経路(levels - 1)
        End Function
        Public Function 開始点() As Integer
            Return 経路(0)
        End Function
        ''' <summary>
        ''' Copies levels and the path into a new tracker of the same size.
        ''' </summary>
        Public Function makeClone(ByRef k As 思考class)

            Dim k2 As New 思考class(角数)
            k2.levels = k.levels

            For i = 0 To k2.経路.Length - 1
                k2.経路(i) = k.経路(i)
            Next
            Return k2
        End Function
        Public Sub levelup(ix As Integer)
            ' Once the path is full, further calls are ignored.
            If levels < 角数 - 1 Then
                levels += 1
                経路(levels) = ix
            End If
        End Sub
    End Class


End Class
