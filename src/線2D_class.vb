' Models a straight line or a quadratic Bezier curve that joins handle points stored by index in
' ハンドルポイント管理.ハンドルポイント. The triangle structure below holds three 3D corners and a layer name. 通過点設定
' samples the line into 3D points and into screen points shifted by MainW.pan2D. The flag
' initialisers then size one display flag per screen segment, and Make外形rect, draw and draw3 read
' those lists. The constructor marks a Bezier's control handle in the shared handle list, and
' CompareTo and IsSame match lines by their indices.
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
Imports System.Windows.Media.Animation
Imports System
Imports OpenTK
Imports OpenTK.Graphics.OpenGL
Imports System.Windows.Threading
Imports System.Windows.Shapes
Imports System.Collections.Generic
Imports System.IO
Imports System.Xml.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography
Imports OpenTK.Graphics.Egl



Public Class 線2D_class
    Implements IComparable
    '通過点を求めるためのハンドルポイント管理note。
    '3D座標変換を行う。
    '2D通過点はdrawで求める。
    Public Property Is線描画 As Boolean = True
    Public Property type1 As 線2DType1
    Public Property type2 As 線2DType2
    Public Property 起点Index As Integer
    Public Property 制御点Index As Integer
    Public Property 終点Index As Integer
    Public Property path As UIElement
    Public Property Is線色変化 As Boolean
    '2018.09.18
    Public Property ベジエ通過点2D As New List(Of System.Drawing.Point)
    Public Property ベジエ通過点3D As New List(Of System.Windows.Media.Media3D.Point3D)
    ''' <summary>
    ''' One flag per segment between consecutive ベジエ通過点2D entries; draw reads it by segment index,
    ''' so it needs at least Count - 1 entries.
    ''' </summary>
    Public Property ベジエ構成区間表示 As New List(Of Boolean)

    Public Property 始点2D As System.Drawing.Point
    Public Property 制御点2D As System.Drawing.Point
    Public Property 終点2D As System.Drawing.Point
    Public Property 始点3D As Media3D.Point3D
    Public Property 制御点3D As Media3D.Point3D
    Public Property 終点3D As Media3D.Point3D

    '2019.05.20
    Public Property 外形rect As Windows.Rect

    ''' <summary>
    ''' Curve point at parameter one half, set only by the Bezier branch of 通過点設定; a straight line
    ''' leaves it unchanged.
    ''' </summary>
    Public Property ベジエ通過点中点3D As Media3D.Point3D


    ''' <summary>
    ''' Both types must agree, and the start and end indices must agree. The control index counts
    ''' only for non-straight lines, so two straight lines that differ only in 制御点Index match.
    ''' Direction matters, so a line and its reverse do not match.
    ''' </summary>
    Public Function IsSame(ByVal other As 線2D_class) As Boolean
        IsSame = False
        If (Me.type1 <> other.type1 Or Me.type2 <> other.type2) Then Exit Function
        If Me.type1 = 線2DType1.直線 Then
            If Me.起点Index <> other.起点Index Or Me.終点Index <> other.終点Index Then Exit Function
        Else
            If Me.起点Index <> other.起点Index Or Me.制御点Index <> other.制御点Index Or Me.終点Index <> other.終点Index Then Exit Function
        End If
        IsSame = True
    End Function
    Public Function get通過中心点3D() As Point3D
        Return Me.ベジエ通過点中点3D
    End Function
    Public Sub ベジエ構成区間表示_初期化()
        ベジエ構成区間表示.Clear()
        ' For 1 To Count - 1 gives one flag per segment, and no flags when the list holds zero or
        ' one point.
        For i As Integer = 1 To ベジエ通過点2D.Count - 1
            ベジエ構成区間表示.Add(False)
        Next
    End Sub
    Public Sub ベジエ構成区間表示_初期化全描画()
        ベジエ構成区間表示.Clear()
        For i As Integer = 1 To ベジエ通過点2D.Count - 1
            ベジエ構成区間表示.Add(True)
        Next
    End Sub

    ''' <summary>
    ''' Bounding box of the screen points. A straight line uses only its first and last points. With
    ''' an empty list, First throws for a straight line, and a curve keeps the default Rect.
    ''' </summary>
    Public Sub Make外形rect()
        Dim rect As Rect
        Dim i As Integer = 0
        If Me.type1 = 線2DType1.直線 Then
            '直線ここまで
            rect = New Rect(New System.Windows.Point(Me.ベジエ通過点2D.First.X, Me.ベジエ通過点2D.First.Y), New System.Windows.Point(Me.ベジエ通過点2D.First.X, Me.ベジエ通過点2D.First.Y))
            rect.Union(New System.Windows.Point(Me.ベジエ通過点2D.Last.X, Me.ベジエ通過点2D.Last.Y))
        Else
            For Each p As System.Drawing.Point In Me.ベジエ通過点2D
                If i = 0 Then
                    rect = New Rect(New System.Windows.Point(p.X, p.Y), New System.Windows.Point(p.X, p.Y))
                Else
                    rect.Union(New System.Windows.Point(p.X, p.Y))
                End If
                i += 1
            Next
        End If
        Me.外形rect = rect
    End Sub

    ''' <summary>
    ''' Rebuilds both point lists from the 3D positions. It must run again after handles move or
    ''' pan2D changes, and before Make外形rect, the flag initialisers or draw.
    ''' </summary>
    Public Sub 通過点設定()
        ベジエ通過点2D.Clear()
        ベジエ通過点3D.Clear()
        Dim t As System.Drawing.Point
        If Me.type1 = 線2DType1.直線 Then
            ' A straight line is stored end-first: both lists hold the projected end point and
            ' then the start point, and the method returns without reversing.
            t = GLuProject(Me.終点3D)
            t.X = t.X + MainW.pan2D.X
            t.Y = t.Y + MainW.pan2D.Y

            Me.ベジエ通過点2D.Add(t)
            Me.ベジエ通過点3D.Add(Me.終点3D)

            t = GLuProject(Me.始点3D)
            t.X = t.X + MainW.pan2D.X
            t.Y = t.Y + MainW.pan2D.Y
            Me.ベジエ通過点2D.Add(t)
            Me.ベジエ通過点3D.Add(Me.始点3D)
            Exit Sub
        End If
        '通過点を設定するには、「通過点2D、通過点3D、終点2D、終点3D、制御点2D、制御点3D」が必要。
        Dim v1 As New Media3D.Vector3D(Me.始点3D.X - Me.制御点3D.X, Me.始点3D.Y - Me.制御点3D.Y, Me.始点3D.Z - Me.制御点3D.Z)
        Dim v2 As New Media3D.Vector3D(Me.終点3D.X - Me.制御点3D.X, Me.終点3D.Y - Me.制御点3D.Y, Me.終点3D.Z - Me.制御点3D.Z)
        Dim nAns As Integer
        Dim nMaxAns As Integer = ベジエ分割数 '分割数
        Dim dt As Single
        Dim k1, k2 As Point3D
        Dim v3 As Media3D.Vector3D
        Dim ap2, at2 As System.Drawing.Point
        Dim p1 As Point3D
        '２倍の分割数にすることで速くなった
        If nMaxAns Mod 2 <> 0 Then nMaxAns += 1
        dt = 0
        ' With k1 = control + v1·dt and k2 = control + v2·(1 − dt), the point k1 + (k2 − k1)(1 −
        ' dt) is the end point at dt = 0 and approaches the start point as dt nears 1. The 3D
        ' samples therefore run from end to start.
        For nAns = 1 To nMaxAns
            v3 = Media3D.Vector3D.Multiply(v1, dt)
            k1 = Point3D.Add(Me.制御点3D, v3)
            v3 = Media3D.Vector3D.Multiply(v2, 1 - dt)
            k2 = Point3D.Add(Me.制御点3D, v3)
            v3 = Media3D.Vector3D.Multiply(New Media3D.Vector3D(k2.X - k1.X, k2.Y - k1.Y, k2.Z - k1.Z), 1 - dt)
            Me.ベジエ通過点3D.Add(Point3D.Add(k1, v3))

            '３Dの中点がわかっているため２Dに変換
            ap2 = MainW.get分割点(始点2D, 制御点2D, dt)
            at2 = MainW.get分割点(制御点2D, 終点2D, dt)
            t = MainW.get分割点(ap2, at2, dt)
            Me.ベジエ通過点2D.Add(t)

            dt += (1 / nMaxAns)
        Next
        ' At dt = 1/2 the same formula reduces to (始点 + 2·制御点 + 終点) / 4.
        dt = 1 / 2
        v3 = Media3D.Vector3D.Multiply(v1, dt)
        k1 = Point3D.Add(Me.制御点3D, v3)
        v3 = Media3D.Vector3D.Multiply(v2, 1 - dt)
        k2 = Point3D.Add(Me.制御点3D, v3)
        v3 = Media3D.Vector3D.Multiply(New Media3D.Vector3D(k2.X - k1.X, k2.Y - k1.Y, k2.Z - k1.Z), 1 - dt)
        Me.ベジエ通過点中点3D = Point3D.Add(k1, v3)
        p1 = 始点3D
        Me.ベジエ通過点3D.Add(始点3D)
        t = GLuProject(CSng(p1.X), CSng(p1.Y), CSng(p1.Z))
        t.X = t.X + MainW.pan2D.X
        t.Y = t.Y + MainW.pan2D.Y
        Me.ベジエ通過点2D.Add(t)
        ベジエ通過点2D.Reverse()

    End Sub
    ''' <summary>
    ''' Builds the same line with start and end indices swapped, reading positions from the handle
    ''' list rather than from this instance. The screen points are copied into a new list and
    ''' reversed. The 3D points and the segment flags are not copied, so draw needs a flag
    ''' initialiser first. For a Bezier, the constructor marks the control handle again.
    ''' </summary>
    Public Function reverse() As 線2D_class
        Dim k As New 線2D_class(終点Index, 制御点Index, 起点Index, type1, type2)
        k.始点2D = ハンドルポイント管理.ハンドルポイント(終点Index).point_2D
        If k.type1 = 線2DType1.ベジエ Then
            k.制御点2D = ハンドルポイント管理.ハンドルポイント(制御点Index).point_2D
            k.制御点3D = ハンドルポイント管理.ハンドルポイント(制御点Index).point_3D
        End If

        k.終点2D = ハンドルポイント管理.ハンドルポイント(起点Index).point_2D
        k.始点3D = ハンドルポイント管理.ハンドルポイント(終点Index).point_3D
        k.終点3D = ハンドルポイント管理.ハンドルポイント(起点Index).point_3D
        k.ベジエ通過点2D = New List(Of System.Drawing.Point)(Me.ベジエ通過点2D)
        k.ベジエ通過点2D.Reverse()
        k.ベジエ通過点中点3D = Me.ベジエ通過点中点3D
        Return k
    End Function

    ''' <summary>
    ''' Draws each screen segment as a WPF line and stores it paired with k1 in MainW.線2D_WPFLine.
    ''' That list is cleared first, so it then holds only this line's segments. The colour is green,
    ''' or hot pink for an auxiliary line (which is not drawn when auxiliary lines are hidden), and
    ''' red whenever Is線色変化 is set.
    ''' </summary>
    Public Sub draw3(ByRef k1 As 線2D_class)
        '使われている
        Dim n = ハンドルポイント管理.ハンドルポイント
        If n.Count < 1 Then Exit Sub
        If Me.Is線描画 = False Then Exit Sub
        Dim n1 As Integer = 5
        Dim tColor As System.Windows.Media.Brush = System.Windows.Media.Brushes.Green
        If Me.type2 = 線2DType2.補助線 Then
            If 設定.補助線表示ONOFF = False Then Exit Sub
            tColor = System.Windows.Media.Brushes.HotPink
        End If
        If Me.Is線色変化 = True Then
            tColor = System.Windows.Media.Brushes.Red
        End If
        Dim ap As System.Drawing.Point = n(起点Index).point_2D
        Dim at As System.Drawing.Point = n(終点Index).point_2D
        Dim l2 As Shapes.Line
        Dim p0, p1 As System.Drawing.Point
        Dim i As Integer
        MainW.線2D_WPFLine.Clear()
        Dim kk As Single
        For i = 0 To Me.ベジエ通過点2D.Count - 2
            ap = Me.ベジエ通過点2D.Item(i)
            at = Me.ベジエ通過点2D.Item(i + 1)
            Dim n2 As New System.Windows.Vector(at.X - ap.X, at.Y - ap.Y)
            ' Segments shorter than 0.1 are skipped. The first segment's start and the last
            ' segment's end are pulled in by 3 units, because kk scales the direction to length 3.
            ' For example, a segment (0,0)–(10,0) gives kk = 0.3 and starts at (3,0).
            If n2.Length >= 0.1 Then
                kk = 3.0F / n2.Length
                p0 = ap
                p1 = at
                If i = 0 Then p0 = New System.Drawing.Point(ap.X + n2.X * kk, ap.Y + n2.Y * kk)
                If i = Me.ベジエ通過点2D.Count - 2 Then p1 = New System.Drawing.Point(at.X - n2.X * kk, at.Y - n2.Y * kk)
                l2 = MainW.DrawLine2D_WPF(p0, p1, tColor, "", n1, False, "M1")
                MainW.線2D_WPFLine.Add(Tuple.Create(l2, k1))
            End If
        Next
        ' A Bezier also gets a brown circle at its control handle's screen position.
        If Me.type1 = 線2DType1.ベジエ Then
            i = 制御点Index
            ap = n(制御点Index).point_2D
            MainW.DrawCircle2D(ap.X, ap.Y, 12, System.Windows.Media.Brushes.Brown, 3, 4, False, "M1")
        End If
        Exit Sub

    End Sub
    ''' <summary>
    ''' Draws only segments whose flag is True, so the flags must match the current points. In mode
    ''' 0, a colour-changed line is drawn red. For a Bezier, when its control handle's 系統 is
    ''' displayable and control display is on, it marks the point make2D中点 gives for 始点2D and 終点2D
    ''' and joins that point to the control handle.
    ''' </summary>
    Public Sub draw(ByVal mode As Integer)
        '使われている
        If Me.Is線描画 = True Then
            '表示色
            Dim n1 As Integer = 設定.モデル線_表示太さ
            Dim n2 As System.Windows.Media.Color = System.Windows.Media.ColorConverter.ConvertFromString(設定.モデル線_表示色.ToString())
            If Me.type2 = 線2DType2.補助線 Then
                If 設定.補助線表示ONOFF = False Then Exit Sub
                n1 = 設定.補助線_表示太さ
                n2 = System.Windows.Media.ColorConverter.ConvertFromString(設定.補助線_表示色.ToString())
            End If

            If mode = 0 And Me.Is線色変化 = True Then
                n2 = Colors.Red
            End If
            '中点
            For i As Integer = 0 To Me.ベジエ通過点2D.Count - 2
                If Me.ベジエ構成区間表示(i) = True Then
                    MainW.DrawLine2D_2(Me.ベジエ通過点2D.Item(i), Me.ベジエ通過点2D.Item(i + 1), n2, n1)
                End If
            Next
            Dim p As System.Drawing.Point = MainW.make2D中点(Me.始点2D, Me.終点2D)
            If Me.type1 = 線2DType1.ベジエ Then
                Dim h As ハンドルポイントclass = ハンドルポイント管理.ハンドルポイント(制御点Index)
                If 円形ハンドルポイント管理.Is表示対象(h.系統) AndAlso 設定.ベジエ制御点表示ONOFF = True Then
                    MainW.Draw_point2D(p, Colors.IndianRed, 2)
                    MainW.DrawLine2D_2(h.point_2D, p, Colors.Pink, 1)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' If the start and end indices are equal, nothing is assigned, and the line keeps its default
    ''' types and zero indices. For a Bezier, it sets Is制御点 on handle i2 in the shared list.
    ''' </summary>
    Public Sub New(ByVal i1 As Integer, ByVal i2 As Integer, ByVal i3 As Integer, ByVal _type1 As 線2DType1, ByVal _type2 As 線2DType2)
        Dim n = ハンドルポイント管理.ハンドルポイント
        If i1 <> i3 Then
            If _type1 = 線2DType1.ベジエ Then
                n(i2).Is制御点 = True
            End If
            起点Index = i1
            制御点Index = i2
            終点Index = i3
            Me.type1 = _type1
            Me.type2 = _type2
            Me.Is線色変化 = False
        End If
    End Sub

    Public Overrides Function ToString() As String
        Return Me.type1.ToString & " " & String.Format("起点:{0:#0} 終点:{1:#0} 制御点:{2:#0}", Me.起点Index, Me.終点Index, Me.制御点Index)
    End Function

    ''' <summary>
    ''' Resets the line to unassigned, with all three indices set to -1; the other state is left as
    ''' it was.
    ''' </summary>
    Public Sub init(ByVal _type As Integer)
        type1 = CType(_type, 線2DType1)
        起点Index = -1
        制御点Index = -1
        終点Index = -1
    End Sub


    ''' <summary>
    ''' Orders by start index, then end index, then control index. obj is accessed late-bound, so it
    ''' must expose those members. A straight line's control index still takes part in the
    ''' comparison.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        If Me.起点Index > obj.起点Index Then
            Return 1
        ElseIf Me.起点Index < obj.起点Index Then
            Return -1
        End If
        If Me.終点Index > obj.終点Index Then
            Return 1
        ElseIf Me.終点Index < obj.終点Index Then
            Return -1
        End If
        If Me.制御点Index > obj.制御点Index Then
            Return 1
        ElseIf Me.制御点Index < obj.制御点Index Then
            Return -1
        Else
            Return 0
        End If
    End Function


End Class

''' <summary>
''' A triangle given as three 3D corners, tagged with the name of its layer.
''' </summary>
Public Structure 三角形Structure
    Public Property point0 As Point3D
    Public Property point1 As Point3D
    Public Property point2 As Point3D
    Public Property レイヤー名 As String
    ''' <summary>
    ''' レイヤー名は必須
    ''' </summary>
    ''' <param name="st"></param>
    Public Sub init(ByVal st As String)
        レイヤー名 = st
        point0 = New Point3D(0, 0, 0)
        point1 = New Point3D(0, 0, 0)
        point2 = New Point3D(0, 0, 0)
    End Sub
    Public Overrides Function ToString() As String
        Return レイヤー名 & " " & point0.ToString & " - " & point1.ToString & " - " & point2.ToString
    End Function

End Structure
