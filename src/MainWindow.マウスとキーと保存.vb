' Handles pointer, keyboard and save input for the main window's 3D line model. Mouse moves over
' the canvas are turned into pixel deltas that MouseMoveUser uses to pan, zoom, rotate the camera
' or drag a handle point, each followed by DrawObj(0). The same moves hit-test handle points and
' 2D lines to draw markers and fill the status labels. Key presses step the camera sliders and
' pan2D, and saving writes lines, handle points and exclusion polygons as XML. Camera, pan and
' zoom changes set モデルが編集されたか, and only a completed save clears it, which is the flag the save
' prompt checks.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports System.Runtime.InteropServices
Imports System.Threading.Tasks
Imports System.Xml.Serialization
Imports System.Windows.Media.Media3D
Imports System.Windows.Controls.Primitives
Imports System.IO
Imports System.Text
Imports System.Windows.Ink

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Set True by every pan, zoom, rotation and point-drag path here, and set False only after
    ''' BT_save_Click_a finishes writing; ファイル保存確認a asks nothing while it is False.
    ''' </summary>
    Public Property モデルが編集されたか As Boolean       'モデルが編集されローアンドゥ以降情報になった。

    ''' <summary>
    ''' Read by IsOnハンドルポイント and the hover label as the viewpoint for 3D distances, so the
    ''' nearest-to-camera tie-break depends on it.
    ''' </summary>
    Public Property カメラ位置 As Single() = {0.0F, 0.0F, 28.263F}                  'Camera_Loacte マトリックスからも計算できる。
    ''' <summary>
    ''' Changed by Space+left drag, by middle drag in 迷路動画作成 mode, and by the =, L, P and period
    ''' keys in 40-pixel steps; Y is decreased by a downward mouse move because canvas Y grows
    ''' downward.
    ''' </summary>
    Public Property pan2D As System.Drawing.Point      'ローアンドゥしない情報。後で安定値としてカメラ,ハンドルポイント等に追加す

    Public Property mouse_isDrag As Boolean  'マウス左ボタンがキャンバス内でクリックされた
    Public Property mouse中ボタン_isDrag As Boolean  'マウスの中ボタンがキャンバス内でクリックされた

    ''' <summary>
    ''' WithEvents is what lets the Handles clauses below, such as canvas1.MouseMove, bind to these
    ''' controls.
    ''' </summary>
    Friend WithEvents canvas1 As Canvas
    Friend WithEvents im1 As Image
    Friend WithEvents slider_CamX As Slider
    Friend WithEvents label2 As Label
    Friend WithEvents slider_zoom As Slider
    Friend WithEvents slider_揺さぶり回転 As Slider
    Friend WithEvents slider_CamY As Slider
    Friend WithEvents Label_pointIx As Label


    Private Sub canvas1_MouseMove(sender As Object, e As MouseEventArgs) Handles canvas1.MouseMove
        Dim po As Point = e.GetPosition(canvas1)
        Dim 現po As New System.Drawing.Point(CInt(po.X), CInt(po.Y))

        ' Sub-pixel moves round to the same integer point and are dropped, so hit-testing and
        ' redrawing run only when the pixel changes.
        If 現po.Equals(前po) Then Return
        前po = 現po

        ' In background-image mode only the over-image flag is updated and the move is passed to
        ' MainWindow_MouseMove0; no camera, pan or hover handling runs.
        If プログラム動作モード = Enumプログラム動作モード.背景画像操作 Then
            Dim b As Rect
            b = New Rect(Canvas.GetLeft(im1), Canvas.GetTop(im1), im1.Width, im1.Height)
            If b.Contains(po) Then
                IsOn_im1 = True
            Else
                IsOn_im1 = False
            End If

            MainWindow_MouseMove0(sender, e)
            Return
        End If

        ' canvas1_mousePoint must be set before IsOnハンドルポイント and point dragging, which both read
        ' it instead of the event position.
        canvas1_mousePoint = 現po
        ' A negative stored position means no earlier move was recorded, so the first move is
        ' seeded and yields a zero delta, e.g. first event at (100,50) gives (0,0).
        If cv1posx < 0 Then cv1posx = 現po.X
        If cv1posy < 0 Then cv1posy = 現po.Y
        ' Delta from the previous event, e.g. previous (100,50) and current (104,47) give (4,-3).
        Dim 変化量x As Single = 現po.X - cv1posx
        Dim 変化量y As Single = 現po.Y - cv1posy
        MouseMoveUser(New Point(変化量x, 変化量y))

        cv1posx = 現po.X
        cv1posy = 現po.Y

        Dim cnt = 0
        ' Markers from the previous move are named "M1"; iterating backward keeps RemoveAt from
        ' shifting children not yet visited.
        For i = canvas1.Children.Count - 1 To 0 Step -1
            If CObj(canvas1.Children.Item(i)).name = "M1" Then
                canvas1.Children.RemoveAt(i)
                cnt = cnt + 1
            End If
        Next

        Dim t2 = IsOnハンドルポイント()
        Dim br As Brush

        If t2 IsNot Nothing Then
            Dim wk = t2.Item1
            ' Circular handle points get no marker while handle display is off, and hidden points
            ' never get one.
            If wk.type = ハンドルポイント属性.円形ハンドルポイント And 設定.ハンドル表示ONOFF = False Then

            ElseIf wk.type = ハンドルポイント属性.非表示 Then

            Else
                Dim 表示する As Boolean = True

                ' A control point is marked only while some Bezier line using it as 制御点Index is in
                ' line-colour-change state; otherwise 表示する becomes False.
                If 設定.制御点表示McheckBox And ハンドルポイント管理.ハンドルポイント(t2.Item2).Is制御点 Then
                    Dim tmp

                    tmp = Nothing
                    For Each it In 線2D_arr
                        If it.type1 = 線2DType1.ベジエ And it.制御点Index = t2.Item2 And it.Is線色変化 Then
                            tmp = it
                            Exit For
                        End If
                    Next

                    If tmp Is Nothing Then
                        表示する = False
                    End If
                End If

                If 表示する Then
                    ' With all-point display on, every type except midpoints is marked; with it
                    ' off, only circular handle points while handle display is on.
                    If 設定.全ポイント表示ONOFF Then
                        If wk.type = ハンドルポイント属性.中点 Then
                            表示する = False
                        End If
                    Else
                        If wk.type = ハンドルポイント属性.円形ハンドルポイント And 設定.ハンドル表示ONOFF Then

                        Else
                            表示する = False
                        End If
                    End If
                End If

                If 表示する Then
                    Dim カメラpo As New Point3D(カメラ位置(0), カメラ位置(1), カメラ位置(2))
                    br = Brushes.DarkBlue
                    ' The point at index 0 is drawn dark blue and every other point medium violet
                    ' red.
                    If t2.Item2 <> 0 Then br = Brushes.MediumVioletRed
                    draw四角マーカー(wk.point_2D, br)

                    Dim str As String
                    str = showVector3D(wk.point_3D) + "  " + point変換toInt(canvas1_mousePoint).ToString
                    ' Horizontal distance from the Y axis, sqrt(X²+Z²); a point at X=3, Z=4 shows
                    ' 5.0.
                    str = str + String.Format("  Y軸からの距離={0:##0.0}", Math.Sqrt(wk.point_3D.X ^ 2 + wk.point_3D.Z ^ 2))   'dxfの水平投影面のときの距離。底点から
                    str = str + String.Format("  視点からの距離={0:##0.0}", GetDistance3D(カメラpo, wk.point_3D))
                    str = str + String.Format("  角度={0:##0.0}", atn2ToJiaodu(wk.point_3D.X, wk.point_3D.Z))
                    label2.Content = str

                    If wk.type = ハンドルポイント属性.円形ハンドルポイント Then
                        str = " 円形HP" & " 系統=" & wk.系統
                        label2.Content &= str
                    End If

                    If wk.type = ハンドルポイント属性.ObjHP Then
                        str = " ObjHP" & " 系統=" & wk.系統
                        label2.Content &= str
                    End If

                    ' Shows the point's index as reported by the handle point manager.
                    Label_pointIx.Content = ハンドルポイント管理.get_index(wk).ToString
                End If
            End If
        End If

        ' Line hit-testing runs after point hit-testing on every move; the line under the pointer
        ' becomes 選択中path and is drawn with draw3, otherwise 選択中path is cleared.
        Dim t1 = IsOn線2D(現po)
        If t1 IsNot Nothing Then
            選択中path = t1
            t1.draw3(t1)
        Else
            選択中path = Nothing
        End If

    End Sub


    ''' <summary>
    ''' Tests the pixel against the precomputed mouse-over triangles in parallel and returns the
    ''' pre-enlargement line of a containing triangle, or Nothing when none contains it.
    ''' </summary>
    Private Function IsOn線2D(po As System.Drawing.Point) As 線2D_class
        Dim ret As 線2D_class = Nothing
        Parallel.ForEach(DrawObj_New.mouseOver三角形,
           Sub(i)
               ' Once a match is stored, the remaining iterations skip the triangle test.
               If ret Is Nothing Then
                   If DrawObj_New.IsPointInTriangle(po, i.構成三角形.Item1, i.構成三角形.Item2, i.構成三角形.Item3) Then
                       ret = i.拡大前_線2D
                   End If
               End If
           End Sub)
        Return ret
    End Function


    ''' <summary>
    ''' Receives the pixel delta since the previous move. The branches are tried in a fixed order
    ''' and each exits after redrawing, so only one applies per move: Space+left drag pans, middle
    ''' drag in 迷路動画作成 mode pans, Alt+left drag zooms, and any other left drag moves a point or
    ''' rotates the camera.
    ''' </summary>
    Private Sub MouseMoveUser(po As Point)
        dispatcherTimer_Tick()

        If IsSpaceKeyPushed And mouse_isDrag Then
            Dim x = pan2D.X + po.X
            Dim y = pan2D.Y - po.Y
            pan2D = New System.Drawing.Point(x, y)
            モデルが編集されたか = True
            DrawObj(0)
            Exit Sub
        End If

        If mouse中ボタン_isDrag AndAlso プログラム動作モード = Enumプログラム動作モード.迷路動画作成 Then
            ' Middle-button panning sets the same Space flag and hand cursor as Space panning;
            ' MouseLeave and Space key-up clear them.
            IsSpaceKeyPushed = True
            Me.Cursor = Cursors.Hand

            Dim x = pan2D.X + po.X
            Dim y = pan2D.Y - po.Y
            pan2D = New System.Drawing.Point(x, y)

            モデルが編集されたか = True
            DrawObj(0)
            Exit Sub
        End If

        ' The comparison requires Alt alone; Alt combined with Ctrl or Shift falls through to the
        ' plain-drag branch.
        If Keyboard.Modifiers = ModifierKeys.Alt And mouse_isDrag Then
            Me.Cursor = Cursors.SizeWE

            Dim pox As Single = po.X
            ' A horizontal move is scaled by the slider's range, e.g. a range of 0 to 10 and a
            ' 20-pixel move add 20*(1/10)=2, then the result is clamped to the slider limits.
            pox = pox * (1 / Math.Abs(slider_zoom.Maximum - slider_zoom.Minimum))

            Dim zoom_value As Single
            zoom_value = slider_zoom.Value + pox
            If zoom_value < slider_zoom.Minimum Then zoom_value = slider_zoom.Minimum
            If zoom_value > slider_zoom.Maximum Then zoom_value = slider_zoom.Maximum

            slider_zoom.Value = zoom_value
            モデルが編集されたか = True
            DrawObj(0)
            Exit Sub
        End If

        If mouse_isDrag Then
            ' The viewport becomes a square whose side is the smaller canvas dimension, e.g.
            ' 800x600 gives 600.
            Dim w As Integer = canvas1.ActualWidth
            Dim h As Integer = canvas1.ActualHeight
            Dim wh As Integer
            If w < h Then
                wh = w
            Else
                wh = h
            End If

            Mat4_Viewport(2) = wh
            Mat4_Viewport(3) = wh

            ' Flips Y so an upward move is positive; 上下変動量 negates it again, which restores the
            ' raw screen delta.
            po.Y = -po.Y

            ' Mode 1 drags the element picked at drag start; any other mode rotates the camera.
            If mouse_isDrag_mode = 1 Then
                ' A control point can only be dragged while a Bezier line using it is in
                ' line-colour-change state; otherwise the move is ignored with no redraw.
                If 設定.制御点表示McheckBox And ハンドルポイント管理.ハンドルポイント(ドラッグ開始時要素Index).Is制御点 Then
                    Dim w1 = Nothing
                    For Each it In 線2D_arr
                        If it.type1 = 線2DType1.ベジエ And it.制御点Index = ドラッグ開始時要素Index And it.Is線色変化 Then
                            w1 = it
                            Exit For
                        End If
                    Next

                    If w1 Is Nothing Then
                        Exit Sub
                    End If
                End If

                移動対象点_マウス移動(ドラッグ開始時要素Index, canvas1_mousePoint)

                DrawObj(0)
                Exit Sub
            Else
                左右変動量 = po.X * 1.3
                上下変動量 = -po.Y * 1.3
                Dim xv As Single = slider_CamX.Value
                xv = xv + (左右変動量 / 3)
                ' Wraps into -180..180, e.g. 178+4.33=182.33 becomes -177.67.
                If xv > 180 Then xv = xv - 360
                If xv < -180 Then xv = xv + 360
                ' setSliderXYValue raises Disable_Slider_Cam_ValuechangedAct before moving the
                ' slider; it is lowered only after both axes are rotated and the redraw is done.
                setSliderXYValue(0, xv)

                モデルが編集されたか = True
                camera左右回転()

                Dim yv As Single = slider_CamY.Value
                yv = yv + (上下変動量 / 3)

                If yv > 180 Then yv = yv - 360
                If yv < -180 Then yv = yv + 360
                setSliderXYValue(1, yv)
                camera上下回転()

                DrawObj(0)
                Disable_Slider_Cam_ValuechangedAct = False
            End If

        End If
    End Sub


    Function GetDistance2d(p1 As System.Drawing.Point, p2 As System.Drawing.Point) As Single
        Dim vec As New Vector(p2.X - p1.X, p2.Y - p1.Y)
        GetDistance2d = vec.Length

    End Function


    ''' <summary>
    ''' Returns -1 when both axis differences are strictly below d and 0 otherwise, so it is a
    ''' near/far test, not a distance; d=6 with (10,10) and (15,12) gives -1.
    ''' </summary>
    Function GetDistance2d高速(d As Integer, p1 As System.Drawing.Point, p2 As System.Drawing.Point) As Single
        If Math.Abs(p1.X - p2.X) < d AndAlso Math.Abs(p1.Y - p2.Y) < d Then
            GetDistance2d高速 = -1
        Else
            GetDistance2d高速 = 0
        End If
    End Function


    Private Sub setSliderXYValue(mode As Integer, value As Single)
        '上下方向のXYrigidView回転時に使用
        Disable_Slider_Cam_ValuechangedAct = True
        ' Mode 0 targets the horizontal camera slider; any other mode targets the vertical one.
        If mode = 0 Then
            slider_CamX.Value = value
        Else
            slider_CamY.Value = value
        End If
    End Sub


    Function GetDistance3D(p1 As Point3D, p2 As Point3D) As Single
        Dim x = Math.Pow(p1.X - p2.X, 2) + Math.Pow(p1.Y - p2.Y, 2) + Math.Pow(p1.Z - p2.Z, 2)
        GetDistance3D = Math.Sqrt(x)
    End Function

    Private Sub canvas1_MouseEnter(sender As Object, e As MouseEventArgs) Handles canvas1.MouseEnter
        ' Re-entry after a leave runs the left-button-up handler with Nothing for both arguments
        ' before the pointer is marked as on the canvas.
        If IsOnCanvas1 = False Then
            me_MouseLeftButtonUp(Nothing, Nothing)
        End If

        IsOnCanvas1 = True
        ' Focus moves to the window and then to the canvas on every entry.
        Me.Focus()
        canvas1.Focus()
    End Sub

    Private Sub canvas1_MouseLeave(sender As Object, e As MouseEventArgs) Handles canvas1.MouseLeave
        IsOnCanvas1 = False
        ' Leaving clears the Space flag, so panning cannot continue if Space is released outside
        ' the canvas.
        IsSpaceKeyPushed = False
        If プログラム動作モード = Enumプログラム動作モード.迷路動画作成 Then
            Me.Cursor = Nothing
        End If
    End Sub

    Private Sub MainWindow_PreviewKeyUp(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyUp
        If e.Key = Key.Space Then
            IsSpaceKeyPushed = False
            If プログラム動作モード = Enumプログラム動作モード.迷路動画作成 Then
                Me.Cursor = Nothing
            End If
        End If
    End Sub

    Private Sub MainWindow_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        Select Case e.Key
            Case Key.Space
                ' Space is always marked handled, so the focused control gets no default Space
                ' action; it enables panning only in 迷路動画作成 mode with the pointer on the canvas.
                e.Handled = True
                If プログラム動作モード = Enumプログラム動作モード.迷路動画作成 Then
                    If IsOnCanvas1 Then
                        IsSpaceKeyPushed = True
                        Me.Cursor = Cursors.Hand
                    End If
                End If

            Case Key.F1
                Button_陰線表示_Click(Nothing, Nothing)

            Case Key.F3
                線色変更()

            Case Key.Up
                e.Handled = True
                モデルが編集されたか = True
                keyup1()

            Case Key.Down
                e.Handled = True
                モデルが編集されたか = True
                keydown1()

            Case Key.Left
                e.Handled = True
                モデルが編集されたか = True
                ' Ctrl steps the 揺さぶり回転 slider by 5; otherwise the horizontal camera slider steps
                ' by 5, or by 90 with Shift alone. Going under Minimum adds 360, e.g. -178-5=-183
                ' becomes 177 when Minimum is -180.
                If Keyboard.IsKeyDown(System.Windows.Input.Key.LeftCtrl) Or Keyboard.IsKeyDown(System.Windows.Input.Key.RightCtrl) Then
                    Dim xv As Integer
                    ' The slider value is converted to Integer here, so fractional slider
                    ' positions are rounded before stepping.
                    xv = slider_揺さぶり回転.Value
                    xv = xv - 5
                    If xv < slider_揺さぶり回転.Minimum Then xv = xv + 360
                    slider_揺さぶり回転.Value = xv
                Else
                    Dim xv As Integer
                    xv = slider_CamX.Value
                    If Keyboard.Modifiers = ModifierKeys.Shift Then
                        xv = xv - 90
                    Else
                        xv = xv - 5
                    End If
                    If xv < slider_CamX.Minimum Then xv = xv + 360
                    slider_CamX.Value = xv

                End If


            Case Key.Right
                e.Handled = True
                モデルが編集されたか = True
                ' Mirror of the Left key: stepping past Maximum subtracts 360.
                If Keyboard.IsKeyDown(System.Windows.Input.Key.LeftCtrl) Or Keyboard.IsKeyDown(System.Windows.Input.Key.RightCtrl) Then
                    Dim xv As Integer
                    xv = slider_揺さぶり回転.Value
                    xv = xv + 5
                    If xv > slider_揺さぶり回転.Maximum Then xv = xv - 360

                    slider_揺さぶり回転.Value = xv
                Else
                    Dim xv As Integer
                    xv = slider_CamX.Value
                    If Keyboard.Modifiers = ModifierKeys.Shift Then
                        xv = xv + 90
                    Else
                        xv = xv + 5
                    End If

                    If xv > slider_CamX.Maximum Then xv = xv - 360
                    slider_CamX.Value = xv
                End If

            Case Key.OemPlus
                モデルが編集されたか = True
                pan2D = New System.Drawing.Point(pan2D.X + 40, pan2D.Y)
                DrawObj(0)

            Case Key.L
                モデルが編集されたか = True
                pan2D = New System.Drawing.Point(pan2D.X - 40, pan2D.Y)
                DrawObj(0)

            Case Key.P
                モデルが編集されたか = True
                pan2D = New System.Drawing.Point(pan2D.X, pan2D.Y + 40)
                DrawObj(0)

            Case Key.OemPeriod
                モデルが編集されたか = True
                pan2D = New System.Drawing.Point(pan2D.X, pan2D.Y - 40)
                DrawObj(0)

            Case Key.PageDown
                e.Handled = True
                ' Page keys zoom through MouseWheel_Move with a fixed step of 20 per press.
                MouseWheel_Move(-20)
            Case Key.PageUp
                e.Handled = True
                MouseWheel_Move(20)

        End Select
    End Sub

    ''' <summary>
    ''' Shift turns the camera up by two 45-degree steps, calling camera上下回転 after each with the
    ''' slider flag raised, then lowers the flag and redraws once; without Shift only the slider is
    ''' stepped by 30.
    ''' </summary>
    Private Sub keyup1()
        Dim ix2 As Integer
        ix2 = slider_CamY.Value
        If Keyboard.Modifiers = ModifierKeys.Shift Then
            Disable_Slider_Cam_ValuechangedAct = True

            ix2 = ix2 - 45
            If ix2 < slider_CamY.Minimum Then ix2 = ix2 + 360
            slider_CamY.Value = ix2
            camera上下回転()


            ix2 = ix2 - 45
            If ix2 < slider_CamY.Minimum Then ix2 = ix2 + 360
            slider_CamY.Value = ix2
            camera上下回転()
            Disable_Slider_Cam_ValuechangedAct = False
            DrawObj(0)

        Else
            ix2 = ix2 - 30
            If ix2 < slider_CamY.Minimum Then ix2 = ix2 + 360
            slider_CamY.Value = ix2
        End If

    End Sub

    ''' <summary>
    ''' Same as keyup1 in the opposite direction, wrapping by subtracting 360 past Maximum.
    ''' </summary>
    Private Sub keydown1()
        Dim ix2 As Integer
        ix2 = slider_CamY.Value
        If Keyboard.Modifiers = ModifierKeys.Shift Then
            Disable_Slider_Cam_ValuechangedAct = True

            ix2 = ix2 + 45
            If ix2 > slider_CamY.Maximum Then ix2 = ix2 - 360
            slider_CamY.Value = ix2
            camera上下回転()

            ix2 = ix2 + 45
            If ix2 > slider_CamY.Maximum Then ix2 = ix2 - 360
            slider_CamY.Value = ix2
            camera上下回転()
            Disable_Slider_Cam_ValuechangedAct = False
            DrawObj(0)
        Else
            ix2 = ix2 + 30
            If ix2 > slider_CamY.Maximum Then ix2 = ix2 - 360
            slider_CamY.Value = ix2
        End If

    End Sub


    ''' <summary>
    ''' Finds the handle point within 6 pixels of canvas1_mousePoint on both axes and returns it
    ''' with its list index, or Nothing.
    ''' </summary>
    Private Function IsOnハンドルポイント() As Tuple(Of ハンドルポイントclass, Integer)
        Dim 許容範囲 = 6
        Dim カメラpo As New Point3D(カメラ位置(0), カメラ位置(1), カメラ位置(2))

        Dim 最小要素 As ハンドルポイントclass = Nothing
        Dim 最小要素Index As Integer
        Dim 最小距離 As Single = Single.MaxValue

        Dim labm_cx = canvas1_mousePoint.X
        Dim labm_cy = canvas1_mousePoint.Y

        Dim cnt = 0
        最小要素Index = -1
        ' cnt counts every point, including skipped ones, so it always equals the point's position
        ' in the list.
        For Each 点 In ハンドルポイント管理.ハンドルポイント
            ' Midpoints and points whose 系統 is not a display target are never hit.
            If 点.type <> ハンドルポイント属性.中点 AndAlso 円形ハンドルポイント管理.Is表示対象(点.系統) Then

                ' point_2D.Y is measured from the bottom; with height 600 and point_2D.Y=100,
                ' yy=500, so a mouse at (x,497) is within tolerance.
                Dim yy = CInt(canvas1.ActualHeight - 点.point_2D.Y)
                If Math.Abs(labm_cx - 点.point_2D.X) <= 許容範囲 And Math.Abs(labm_cy - yy) <= 許容範囲 Then
                    Dim t3d As Single = GetDistance3D(点.point_3D, カメラpo)

                    '線色変化中の場合は、線色変化中の点を優先的に返す
                    For Each it In 線2D_arr
                        If it.Is線色変化 = True Then
                            If it.起点Index = cnt Or it.終点Index = cnt Or it.制御点Index = cnt Then
                                Return Tuple.Create(点, cnt)
                            End If
                        End If
                    Next

                    ' Otherwise the hit nearest to the camera wins, so overlapping points on
                    ' screen resolve to the front one.
                    If t3d < 最小距離 Then
                        最小要素 = 点
                        最小要素Index = cnt
                        最小距離 = t3d
                    End If
                End If
            End If
            cnt = cnt + 1
        Next

        If 最小要素 Is Nothing Then
            Return Nothing
        Else
            Return Tuple.Create(最小要素, 最小要素Index)
        End If
    End Function


    ''' <summary>
    ''' Rotates a point about 回転中心 by the three angles in degrees, applied in Z, X, Y order;
    ''' changing that order changes the result for combined rotations.
    ''' </summary>
    Private Function point3D回転2(po3 As Point3D, 回転x As Integer, 回転y As Integer, 回転z As Integer, 回転中心 As Point3D) As Point3D
        Dim qx = New Quaternion(New Vector3D(1, 0, 0), 回転x)
        Dim qy = New Quaternion(New Vector3D(0, 1, 0), 回転y)
        Dim qz = New Quaternion(New Vector3D(0, 0, 1), 回転z)

        Dim matrix3 As Matrix3D
        matrix3 = Matrix3D.Identity

        matrix3.RotateAt(qz, 回転中心)
        matrix3.RotateAt(qx, 回転中心)
        matrix3.RotateAt(qy, 回転中心)
        point3D回転2 = Point3D.Multiply(po3, matrix3)
        Exit Function
    End Function


    ''' <summary>
    ''' A zero point or a zero axis is returned unchanged; the angle is rounded to whole degrees by
    ''' CInt before building the quaternion.
    ''' </summary>
    Private Function point3D回転3(po3 As Point3D, 回転軸方向 As Point3D, 回転角度 As Single) As Point3D
        '回転軸方向  単位ベクトル  正の数値だけ
        If po3.X = 0 And po3.Y = 0 And po3.Z = 0 Then
            point3D回転3 = po3
        ElseIf 回転軸方向.X = 0 And 回転軸方向.Y = 0 And 回転軸方向.Z = 0 Then
            point3D回転3 = po3
        Else
            Dim q1 = New Quaternion(回転軸方向, CInt(回転角度))

            Dim matrix3 As Matrix3D
            matrix3 = Matrix3D.Identity
            matrix3.Rotate(q1)

            ' A quaternion with NaN components leaves the point unrotated rather than producing
            ' NaN coordinates.
            If Single.IsNaN(q1.X) Then
                point3D回転3 = po3
            Else
                point3D回転3 = Point3D.Multiply(po3, matrix3)
            End If
        End If
    End Function


    ''' <summary>
    ''' Asks only when there are handle points, a loaded file name and unsaved edits; Yes returns -1
    ''' cast to MessageBoxResult as a marker, and every other path returns None.
    ''' </summary>
    Private Function ファイル保存確認a() As MessageBoxResult
        If ハンドルポイント管理.ハンドルポイント.Count < 1 Then
            Return MessageBoxResult.None
        End If

        If 読み込まれたファイル名 = "" Then
            Return MessageBoxResult.None
        End If

        If モデルが編集されたか = False Then
            Return MessageBoxResult.None
        End If

        Dim res = MessageBox.Show(String.Format("現在編集中のモデルを保存しますか？"), "", MessageBoxButton.YesNo)
        Select Case res
            Case MessageBoxResult.OK, MessageBoxResult.Yes
                Return CType(-1, MessageBoxResult)
            Case Else
                Return MessageBoxResult.None
        End Select

    End Function


    ''' <summary>
    ''' Returns False only when the user chose to save but the loaded file is DXF or no longer
    ''' exists; declining, or having nothing to save, returns True.
    ''' </summary>
    Private Function ファイル保存確認() As Boolean
        If ファイル保存確認a() = CType(-1, MessageBoxResult) Then
            If Path.GetExtension(読み込まれたファイル名).ToLower = ".dxf" Then
                MessageBox.Show("DXFファイルを読み込んだ場合は、XML形式でセーブして下さい。")
                Return False
            End If

            If IO.File.Exists(読み込まれたファイル名) = False Then
                MessageBox.Show("ファイルが見つかりません。" + vbCrLf + 読み込まれたファイル名)
                Return False
            End If

            ' Saves over the loaded file; BT_save_Click_a still asks before overwriting because
            ' the file exists.
            BT_save_Click_a(読み込まれたファイル名)
        End If

        Return True
    End Function


    Private Sub BT_save_Click(sender As Object, e As RoutedEventArgs) Handles Button_XMLセーブ.Click
        Dim dlg As New Microsoft.Win32.SaveFileDialog()
        dlg.Title = "ぷりスカ３Ｄモデルファイルのセーブ"
        dlg.Filter = "XMLファイル (*.xml)|*.xml|全てのファイル (*.*)|*.*"

        Dim result = dlg.ShowDialog

        If result = True Then
            Dim fileName = dlg.FileName
            ' The roaming folder is refused here, and the chosen folder becomes the starting
            ' folder for later saves.
            If Path.GetDirectoryName(fileName) = roamingフォルダー名 Then
                System.Windows.MessageBox.Show("このフォルダーには保存できません。")
                Exit Sub
            End If
            保存先フォルダー = IO.Path.GetDirectoryName(dlg.FileName)
            BT_save_Click_a(fileName)
        End If
    End Sub


    Private Sub BT_save_Click_a(fileName As String)
        Dim data As New ぷりスカ保存用10

        ' A path inside the roaming folder re-prompts until another folder is picked or the dialog
        ' is cancelled. Cancel is detected by an empty FileName, cleared before each showing, not
        ' by the dialog result.
        If Path.GetDirectoryName(fileName) = roamingフォルダー名 Then
            Dim dlg As New Microsoft.Win32.SaveFileDialog()
            dlg.Title = "ぷりスカ３Ｄモデルファイルのセーブ"
            dlg.Filter = "XMLファイル (*.xml)|*.xml|全てのファイル (*.*)|*.*"

            ' If the remembered folder is itself the roaming folder, the dialog starts on the
            ' desktop instead.
            If 保存先フォルダー = roamingフォルダー名 Then
                保存先フォルダー = System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
            End If

            Do
                dlg.InitialDirectory = 保存先フォルダー
                dlg.FileName = ""
                dlg.ShowDialog()
                If dlg.FileName = "" OrElse Path.GetDirectoryName(dlg.FileName) <> roamingフォルダー名 Then Exit Do
                System.Windows.Forms.MessageBox.Show("システムフォルダーには保存できません。")
            Loop

            If dlg.FileName = "" Then
                Exit Sub
            End If

            保存先フォルダー = IO.Path.GetDirectoryName(dlg.FileName)
            fileName = dlg.FileName
        End If

        If IO.File.Exists(fileName) Then
            If MessageBox.Show(String.Format("ファイルが上書きされますが、よろしいですか？" + vbCrLf + fileName), "", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                Exit Sub
            End If
        End If

        data.maker = ""
        data.name = モデル名
        data.content = モデルコメント

        視点保存情報.セーブ用文字列化()
        data.view保存情報 = 視点保存情報.セーブ用文字列

        For Each it In 線2D_arr
            data.線2D.Add(New ぷりスカ保存用10.L2D(it))
        Next

        For Each it In ハンドルポイント管理.ハンドルポイント
            ' Circular handle points and midpoints are not written; every other handle point is.
            If it.type <> ハンドルポイント属性.円形ハンドルポイント And it.type <> ハンドルポイント属性.中点 Then
                data.po3D.Add(New ぷりスカ保存用10.HP(it))
            End If
        Next

        For Each it In 除外多角形
            data.除外多角形.Add(it)
        Next

        Dim sirializer As XmlSerializer = New XmlSerializer(GetType(ぷりスカ保存用10))
        ' False overwrites rather than appends, and UTF8Encoding(False) writes UTF-8 without a
        ' byte-order mark.
        Using writingFile As StreamWriter = New StreamWriter(fileName, False, New System.Text.UTF8Encoding(False))
            sirializer.Serialize(writingFile, data)
        End Using
        モデルが編集されたか = False
    End Sub

End Class
