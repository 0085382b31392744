' Redraws the 3D handle-point scene into the user bitmap, resets the camera and view to their
' loaded defaults, and lets the mouse move or resize the image im1 through its adorner handles.
' DrawObj projects every handle point's 3D position to screen coordinates plus the pan offset. It
' then draws point markers and circular handles, hands the rest of the scene to DrawObj_New, and
' draws the axes. The camera reset writes the zoom slider, pan, camera position and rotation
' state, then calls DrawObj(0). The mouse handler picks a cursor mode from the adorner handle
' under the pointer; during a drag it applies the offset from the drag-start position to im1,
' using the mode stored when the drag began.
Imports System.Threading
Imports System.Windows.Threading
Imports System.Windows.Markup
Imports System.IO.Ports
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Media.Animation
Imports System.Drawing.Imaging
Imports OpenTK
Imports System.Runtime.InteropServices
Imports System.Windows.Ink
Imports System.Windows.Media
Imports System.Windows.Media.Media3D

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Cursor modes chosen from the adorner handle under the pointer; the drag code branches on the
    ''' mode stored at drag start.
    ''' </summary>
    Private Enum Enumマウスカーソルモード
        _Default          '  なし
        移動        '  Canvas内にカーソルがある場合　Adorner内にカーソル
        左上右下
        右上左下
        横
        縦
    End Enum

    Public Enum Enumプログラム動作モード
        _Default
        背景画像操作
        迷路動画作成
    End Enum


    ''' <summary>
    ''' Rebuilds the whole drawing from scratch; mode is passed unchanged to
    ''' DrawObj_New.drawObj_new. The hover polygon name is cleared first so no stale hover state
    ''' survives the redraw.
    ''' </summary>
    Public Async Sub DrawObj(mode As Integer)
        MouseEnter多角形 = ""
        ' With no handle points, both drawing layers and the sections are cleared, the SVG window
        ' is reset as at the end of a full drawing, and nothing else is redrawn.
        If (ハンドルポイント管理.ハンドルポイント.Count) = 0 Then
            'WriteableBitmapEx　全クリア
            WPF_Children_Clear2()
            Me.WriteableBitmap_user.Clear(System.Windows.Media.Colors.Transparent)
            DrawObj_New.mouseOver三角形.Clear()
            DrawObj_New.ZIndexObj_直線.Clear()
            GoTo SVG初期化
        End If

        ' Awaiting a thread-pool task yields once, so the calling handler returns before the
        ' clearing and redrawing start.
        Dim work1 As Task = Task.Run(Sub() System.Threading.Thread.Sleep(1))  '  1msec待機
        Await work1

        WPF_Children_Clear2()
        Me.WriteableBitmap_user.Clear(System.Windows.Media.Colors.Transparent)

        Dim mo As Single() = カメラ位置

        Dim v1 As System.Drawing.Point
        Dim r As New Object

        Dim Count11 As Integer     ' ハンドルポイントのインデックス
        Dim is転送中 As Boolean = False
        ' Refreshes point_2D for every handle point, which the drawing loop below and later
        ' drawing steps read, by projecting with GLuProject and adding pan2D; e.g. a projection of
        ' (100,50) with pan (0,80) gives (100,130). The lock serializes the iterations because all
        ' of them write the one shared v1.
        Parallel.ForEach(Of ハンドルポイントclass)(ハンドルポイント管理.ハンドルポイント, Sub(k)
                                                                                SyncLock r
                                                                                    v1 = GLuProject(k.point_3D)
                                                                                    k.point_2D = New System.Drawing.Point(v1.X + pan2D.X, v1.Y + pan2D.Y)
                                                                                End SyncLock
                                                                            End Sub)

        'ハンドルポイントをDrawCicle2D  係数によりローデータをリアル表示データに変換
        DrawObj_New.drawObj初期設定()
        ' Count11 follows hp's position in the list so it can be compared with a Bezier line's
        ' control-point index.
        Count11 = 0
        For Each hp In ハンドルポイント管理.ハンドルポイント
            v1 = hp.point_2D
            ' Midpoint handles and points whose group is not shown are skipped entirely.
            If hp.type <> ハンドルポイント属性.中点 _
                AndAlso 円形ハンドルポイント管理.Is表示対象(hp.系統) Then

                ' A marker is drawn only when all points are shown, the point is not hidden, and
                ' it is not a circular handle point while handle display is off.
                If (設定.全ポイント表示ONOFF) _
                AndAlso (Not ((Not 設定.ハンドル表示ONOFF) And (hp.type = ハンドルポイント属性.円形ハンドルポイント))) _
                AndAlso hp.type <> ハンドルポイント属性.非表示 Then
                    Dim col1 As System.Windows.Media.Color
                    col1 = System.Windows.Media.Colors.DarkGreen
                    ' When control-point display is on, a control point gets its IndianRed marker
                    ' only if some Bezier line has this index as its control point and its
                    ' colour-change flag set; otherwise the jump to S2 skips the marker.
                    If hp.Is制御点 Then
                        col1 = System.Windows.Media.Colors.IndianRed

                        If 設定.制御点表示McheckBox Then

                            For Each od1 In Me.線2D_arr
                                If od1.type1 = 線2DType1.ベジエ And od1.制御点Index = Count11 And od1.Is線色変化 Then
                                    GoTo S1
                                End If
                            Next
                            GoTo S2

                        End If
                    End If
S1:                 DrawCircle2Dex(v1.X, v1.Y, 3, col1)
                End If
S2:
                Dim i11 As Integer = hp.系統
                Dim ocha1 = 円形ハンドルポイント管理.円形ハンドルポイント_arr(i11)
                ' A circular handle point in a group whose circle is shown gets an extra grey ring
                ' when handle display is on.
                If ocha1.IsShow1 AndAlso (設定.ハンドル表示ONOFF And (hp.type = ハンドルポイント属性.円形ハンドルポイント)) Then

                    '円形一致ハンドルの表示
                    Dim col1 As System.Windows.Media.Color = System.Windows.Media.Colors.DimGray
                    ' The first ring drawn in this pass uses size 13 and every later one size 9,
                    ' because is転送中 is set after the first.
                    Dim dia As Single
                    If Not is転送中 Then
                        dia = 13
                    Else
                        dia = 9

                    End If
                    is転送中 = True
                    DrawCircle2Dex(v1.X, v1.Y, dia, col1)
                End If
            End If

            Count11 += 1

        Next

        ' After the points, the manager draws each circular handle, then the remaining scene
        ' objects and the axes go on top.
        For Each u1 In 円形ハンドルポイント管理.円形ハンドルポイント_arr
            円形ハンドルポイント管理.円形ハンドル描画(u1)
        Next

        DrawObj_New.drawObj_new(mode)

        Me.軸描画()
' Both paths end here: the SVG window's line list is emptied and its save button, slider and label
' are disabled and blanked, so any earlier SVG result is discarded.
SVG初期化:
        SVG設定画面.ZIndexObj_直線_SVG.Clear()
        Me.SVG設定画面.Bt_SVG保存.IsEnabled = False
        Me.SVG設定画面.Slider_SVG.IsEnabled = False
        Me.SVG設定画面.label1.Content = ""

        ' The bitmap is assigned again as the image source, and a forced garbage collection
        ' follows each redraw.
        Me.imgTarget.Source = Me.WriteableBitmap_user
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Restores the view to its state right after loading: zoom, pan, camera distance and
    ''' direction, model rotations and sliders, then redraws.
    ''' </summary>
    Private Async Sub Button_カメラ位置初期化_Click(sender As Object, e As RoutedEventArgs) Handles Button_視点初期化.Click
        Await Task.Delay(20)
        表示倍率 = ロード後表示倍率
        ' The zoom slider holds the negated base-1.3 logarithm of the display scale; for example,
        ' a scale of 1.69 gives a log of 2 and a slider value of -2.
        Dim dispLog As Single = CSng(Math.Log(表示倍率, 1.3!))

        Dim dis1 As Single

        dis1 = -dispLog

        'zoomゲージを初期化
        Disable_slider_zoom_ValueChanged = True
        ' The flag is raised around the assignment so the slider's change logic can tell that this
        ' change came from code.
        slider_zoom.Value = dis1
        Disable_slider_zoom_ValueChanged = False

        'スクロール位置を初期化
        pan2D = New System.Drawing.Point(0, 80)

        'カメラ位置を初期化  カメラ注視点までの距離初期化
        ズーム時距離初期値 = 23.707!

        カメラ位置 = Camera位置_初期値.Clone

        ' The vector from Vector単位延長化 is multiplied by the start distance 23.707 and the display
        ' scale, component by component, to place the camera.
        Dim 単位 As Point3D = GrobalProperties.Vector単位延長化(New Point3D(カメラ位置(0), カメラ位置(1), カメラ位置(2)))
        カメラ位置(0) = 単位.X * ズーム時距離初期値 * 表示倍率
        カメラ位置(1) = 単位.Y * ズーム時距離初期値 * 表示倍率
        カメラ位置(2) = 単位.Z * ズーム時距離初期値 * 表示倍率

        'カメラの向きを戻す
        Camera_view方向(0) = 0
        Camera_view方向(1) = 0
        Camera_view方向(2) = 0
        前回のcamera左右角度 = 0
        前回のcamera上下角度 = 0
        'カメラの傾きをリセット
        垂直方向ベクトル = New Point3D(0, 1, 0)
        水平方向ベクトル = New Point3D(1, 0, 0)

        ' The stored previous slider values are zeroed to match the sliders reset below.
        sliderX_Value旧 = 0
        sliderY_Value旧 = 0
        sliderZ_Value旧 = 0

        GrobalProperties.Model_X軸回転角度 = 0
        GrobalProperties.Model_Y軸回転角度 = 0
        GrobalProperties.Model_Z軸回転角度 = 0

        新X軸方向 = X軸方向初期値
        新Y軸方向 = Y軸方向初期値
        新Z軸方向 = Z軸方向初期値

        'ジンバル回転
        Disable_Slider_Cam_ValuechangedAct = True
        ' The camera sliders are zeroed and both rotations applied while the flag is set.
        ' camera回転main runs once after the flag is cleared, and only then is the scene redrawn and
        ' the camera position shown.
        slider_CamX.Value = 0
        slider_CamY.Value = 0
        camera上下回転()
        camera左右回転()
        slider_X変更.Value = 0
        slider_Y変更.Value = 0
        slider_Z変更.Value = 0

        slider_揺さぶり回転.Value = 0
        Disable_Slider_Cam_ValuechangedAct = False
        camera回転main()
        DrawObj(0)
        disp_camera位置()
    End Sub

    Private Async Sub MainWindow_MouseMove0(sender As Object, e As MouseEventArgs)
        Dim Pos2 As System.Windows.Point

        Pos2 = e.GetPosition(Me.canvas1)

        Dim dis1 As Integer = 6
        'カーソルサイズ　実効12 *2
        If (Not Me.myAdorner1 Is Nothing) AndAlso (Not Me.mouse_isDrag) Then
            ' A handle is hit when the pointer is within 6 of it on both axes, a 12-by-12 box. Its
            ' x and y pick the cursor: equal nonzero signs, as in (1,1), give 左上右下; opposite
            ' signs, as in (1,-1), give 右上左下; x of 0 gives 縦; y of 0 gives 横.
            For Each ch1 As myAdorner.AdornerハンドルClass In Me.myAdorner1.Adornerハンドルポイント
                If (Math.Abs(ch1.pos.X - Pos2.X) < dis1) And (Math.Abs(ch1.pos.Y - Pos2.Y) < dis1) Then
                    Me.マウスカーソルモード2x = ch1.x
                    Me.マウスカーソルモード2y = ch1.y
                    If (ch1.x = -1 And ch1.y = -1) Or (ch1.x = 1 And ch1.y = 1) Then
                        Me.マウスカーソルモード = Enumマウスカーソルモード.左上右下
                        GoTo M2

                    ElseIf (ch1.x = 1 And ch1.y = -1) Or (ch1.x = -1 And ch1.y = 1) Then
                        Me.マウスカーソルモード = Enumマウスカーソルモード.右上左下
                        GoTo M2
                    ElseIf ch1.x = 0 Then
                        Me.マウスカーソルモード = Enumマウスカーソルモード.縦
                        GoTo M2
                    ElseIf ch1.y = 0 Then
                        Me.マウスカーソルモード = Enumマウスカーソルモード.横
                        GoTo M2

                    End If
                End If
            Next
            ' With no handle under the pointer, the mode is move when IsOn_im1 is set and default
            ' otherwise.
            If Me.IsOn_im1 Then
                Me.マウスカーソルモード = Enumマウスカーソルモード.移動
            Else
                Me.マウスカーソルモード = Enumマウスカーソルモード._Default
            End If
M2:
            Me.Setマウスカーソル()
        End If


        ' Offsets are measured from the drag-start mouse position and added to im1's position and
        ' size saved at drag start, so successive moves do not pile up.
        Dim dx As Integer = CInt(Pos2.X - Drag開始時mouse座標.X)
        Dim dy As Integer = CInt(Pos2.Y - Drag開始時mouse座標.Y)
        ' After the 20 ms wait, the branch is chosen by the mode recorded when the drag began, not
        ' by the current cursor mode.
        Dim work1 As Task = Task.Run(Sub() System.Threading.Thread.Sleep(20))  '  20msec待機
        Await work1
        If (Me.Drag開始時動作モード = Enumマウスカーソルモード.移動) And (Me.mouse_isDrag) Then
            Canvas.SetLeft(Me.im1, Me.ix1_left + dx)
            Canvas.SetTop(Me.im1, Me.ix1_top + dy)


        ElseIf (Me.Drag開始時動作モード = Enumマウスカーソルモード.縦) And (Me.mouse_isDrag) Then
            ' For the top edge (negative マウスカーソルモード2y), the top follows the pointer and the height
            ' shrinks by the same amount, so the bottom stays put; e.g. top 100, height 50 and dy
            ' 10 give top 110, height 40. The edge moves only while the pointer is at least 2
            ' above the bottom, and the height never drops below 2.
            Dim iy As Integer
            If Me.マウスカーソルモード2y < 0 Then
                If Pos2.Y <= Canvas.GetTop(Me.im1) + Me.im1.Height - 2 Then
                    Canvas.SetTop(Me.im1, Me.ix1_top + dy)
                    iy = Me.ix1_height - dy
                    If iy < 2 Then iy = 2
                    Me.im1.Height = iy
                End If
            ElseIf Pos2.Y >= Canvas.GetTop(Me.im1) Then
                iy = Me.ix1_height + dy
                If iy < 2 Then iy = 2
                Me.im1.Height = iy
            End If
        ElseIf (Me.Drag開始時動作モード = Enumマウスカーソルモード.横) And (Me.mouse_isDrag) Then
            ' Horizontal sizing mirrors the vertical case; a negative マウスカーソルモード2x moves the left
            ' edge.
            Dim ix As Integer
            If Me.マウスカーソルモード2x < 0 Then
                If Pos2.X <= Canvas.GetLeft(Me.im1) + Me.im1.Width - 2 Then
                    Canvas.SetLeft(Me.im1, Me.ix1_left + dx)
                    ix = Me.ix1_width - dx
                    If ix < 2 Then ix = 2
                    Me.im1.Width = ix
                End If
            ElseIf Pos2.X >= Canvas.GetLeft(Me.im1) Then
                ix = Me.ix1_width + dx
                If ix < 2 Then ix = 2
                Me.im1.Width = ix
            End If
        ElseIf (Me.Drag開始時動作モード = Enumマウスカーソルモード.左上右下) And (Me.mouse_isDrag) Then
            ' A negative x means the top-left corner, moving the left and top edges; otherwise the
            ' bottom-right corner grows width and height. In both cases the height changes only
            ' after the width check has passed.
            Dim ix As Integer
            Dim iy As Integer
            If Me.マウスカーソルモード2x < 0 Then
                If Pos2.X <= Canvas.GetLeft(Me.im1) + Me.im1.Width - 2 Then
                    Canvas.SetLeft(Me.im1, Me.ix1_left + dx)
                    ix = Me.ix1_width - dx
                    If ix < 2 Then ix = 2
                    Me.im1.Width = ix
                    If Pos2.Y <= Canvas.GetTop(Me.im1) + Me.im1.Height - 2 Then
                        Canvas.SetTop(Me.im1, Me.ix1_top + dy)
                        iy = Me.ix1_height - dy
                        If iy < 2 Then iy = 2
                        Me.im1.Height = iy
                    End If
                End If
            ElseIf Pos2.X >= Canvas.GetLeft(Me.im1) Then
                ix = Me.ix1_width + dx
                If ix < 2 Then ix = 2
                Me.im1.Width = ix
                If Pos2.Y >= Canvas.GetTop(Me.im1) Then
                    iy = Me.ix1_height + dy
                    If iy < 2 Then iy = 2
                    Me.im1.Height = iy
                End If
            End If
        ElseIf (Me.Drag開始時動作モード = Enumマウスカーソルモード.右上左下) And (Me.mouse_isDrag) Then
            ' A negative y means the top-right corner (width grows, top edge moves); otherwise the
            ' bottom-left corner (left edge moves, height grows).
            Dim ix As Integer
            Dim iy As Integer
            If Me.マウスカーソルモード2y < 0 Then
                If Pos2.X >= Canvas.GetLeft(Me.im1) Then
                    ix = Me.ix1_width + dx
                    If ix < 2 Then ix = 2
                    Me.im1.Width = ix
                    If Pos2.Y <= Canvas.GetTop(Me.im1) + Me.im1.Height - 2 Then
                        Canvas.SetTop(Me.im1, Me.ix1_top + dy)
                        iy = Me.ix1_height - dy
                        If iy < 2 Then iy = 2
                        Me.im1.Height = iy
                    End If
                End If
            ElseIf Pos2.X <= Canvas.GetLeft(Me.im1) + Me.im1.Width - 2 Then
                Canvas.SetLeft(Me.im1, Me.ix1_left + dx)
                ix = Me.ix1_width - dx
                If ix < 2 Then ix = 2
                Me.im1.Width = ix
                If Pos2.Y >= Canvas.GetTop(Me.im1) Then
                    iy = Me.ix1_height + dy
                    If iy < 2 Then iy = 2
                    Me.im1.Height = iy
                End If
            End If
        End If

    End Sub

End Class
