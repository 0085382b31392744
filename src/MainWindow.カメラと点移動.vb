' Lets the user rotate the model and the camera and drag handle points under the mouse. Model
' sliders turn the three model axes and every handle point by the change since the last slider
' event. Camera sliders orbit カメラ位置 about the up or horizontal vector and rebuild
' GrobalProperties.Mat4_viewProjection as LookAt times projectionMatrix. Dragging turns the mouse
' position into a 3D point on a plane that faces the camera and passes through the handle.
' Dragging a circular handle also pulls nearby handles of the same group, with a falloff. Each
' rotation is applied as the difference from a stored previous angle, so that stored angle must
' stay in step with its slider.
Imports System.Windows.Media.Media3D
Imports System.Drawing
Imports OpenTK


Imports System.Runtime.InteropServices


Imports OpenTK.Graphics
Imports OpenTK.Graphics.OpenGL4
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' The model X slider applies only the change since the last event (sliderX_Value旧). If the
    ''' stored value is set to the new slider value before the slider changes, the delta is zero and
    ''' nothing rotates.
    ''' </summary>
    Private Sub slider2_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles slider_X変更.ValueChanged
        ' For example, moving the slider from 10 to 25 gives 15 here, which is added to
        ' Model_X軸回転角度 and applied once.
        Dim axis_X軸回転角度 As Single = slider_X変更.Value - sliderX_Value旧
        モデルが編集されたか = True
        GrobalProperties.Model_X軸回転角度 += axis_X軸回転角度
        sliderX_Value旧 = slider_X変更.Value
        新Y軸方向 = point3D回転3(新Y軸方向, 新X軸方向, axis_X軸回転角度)
        新Z軸方向 = point3D回転3(新Z軸方向, 新X軸方向, axis_X軸回転角度)
        Dim zure As Point3D
        ' Each handle point is passed to point3D回転3 with the current model X axis as the axis
        ' argument, so the points follow the axes that were just turned.
        For Each item In ハンドルポイント管理.ハンドルポイント
            zure = item.point_3D
            zure = point3D回転3(zure, 新X軸方向, axis_X軸回転角度)
            item.point_3D = zure
        Next
        円形ハンドルポイント管理.移動前座標Clear()
        ' The handle points moved, so the screen is redrawn.
        disp_camera位置()
        DrawObj(0)
    End Sub

    ''' <summary>
    ''' Works the same way as the X slider handler, but for the Y axis: X and Z are turned and the
    ''' points follow.
    ''' </summary>
    Private Sub slider3_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles slider_Y変更.ValueChanged
        Dim axis_Y軸回転角度 As Single = slider_Y変更.Value - sliderY_Value旧
        モデルが編集されたか = True
        GrobalProperties.Model_Y軸回転角度 += axis_Y軸回転角度
        sliderY_Value旧 = slider_Y変更.Value
        新X軸方向 = point3D回転3(新X軸方向, 新Y軸方向, axis_Y軸回転角度)
        新Z軸方向 = point3D回転3(新Z軸方向, 新Y軸方向, axis_Y軸回転角度)
        Dim zure As Point3D
        For Each item In ハンドルポイント管理.ハンドルポイント
            zure = item.point_3D
            zure = point3D回転3(zure, 新Y軸方向, axis_Y軸回転角度)
            item.point_3D = zure
        Next
        円形ハンドルポイント管理.移動前座標Clear()
        disp_camera位置()
        DrawObj(0)
    End Sub

    ''' <summary>
    ''' Works the same way for the Z axis: X and Y are turned and the points follow.
    ''' </summary>
    Private Sub slider4_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles slider_Z変更.ValueChanged
        Dim axis_Z軸回転角度 As Single = slider_Z変更.Value - sliderZ_Value旧
        モデルが編集されたか = True
        GrobalProperties.Model_Z軸回転角度 += axis_Z軸回転角度
        sliderZ_Value旧 = slider_Z変更.Value
        新X軸方向 = point3D回転3(新X軸方向, 新Z軸方向, axis_Z軸回転角度)
        新Y軸方向 = point3D回転3(新Y軸方向, 新Z軸方向, axis_Z軸回転角度)
        Dim zure As Point3D
        For Each item In ハンドルポイント管理.ハンドルポイント
            zure = item.point_3D
            zure = point3D回転3(zure, 新Z軸方向, axis_Z軸回転角度)
            item.point_3D = zure
        Next
        円形ハンドルポイント管理.移動前座標Clear()
        disp_camera位置()
        DrawObj(0)
    End Sub

    ''' <summary>
    ''' Converts window coordinates (x, y, depth from 0 to 1) back to world space with the inverse
    ''' of modelproj. Because the matrix is a structure passed ByVal, Invert changes only the local
    ''' copy.
    ''' </summary>
    Private Function UnProject(mouse As OpenTK.Vector3, ByVal modelproj As Matrix4, viewPort As Integer()) As OpenTK.Vector3
        Dim vec = New OpenTK.Vector4(mouse, 1.0F)
        Dim v4 As OpenTK.Vector4
        modelproj.Invert()
        v4 = New OpenTK.Vector4
        ' Converts to normalized device coordinates. With viewport 0,0,800,600 and mouse
        ' (400,150), X = 0.5*2-1 = 0 and Y = 0.25*2-1 = -0.5, which the flip below makes 0.5.
        vec.X = CSng(mouse.X - CSng(viewPort(0))) / CSng(viewPort(2))
        vec.Y = CSng(mouse.Y - CSng(viewPort(1))) / CSng(viewPort(3))
        vec.X = vec.X * 2.0F - 1.0F
        vec.Y = vec.Y * 2.0F - 1.0F
        ' The depth comes from mouse.Z through the Vector4 constructor, so a depth of 0 maps to -1
        ' (near plane) and 1 maps to 1 (far plane).
        vec.Z = vec.Z * 2.0F - 1.0F
        ' Window Y grows downward and clip-space Y grows upward.
        vec.Y *= -1.0F
        vec.W = 1.0F
        v4 = OpenTK.Vector4.Transform(vec, modelproj)
        ' A W of zero would make the perspective divide fail, so the zero vector is returned
        ' instead.
        If v4.W = 0.0F Then
            Return OpenTK.Vector3.Zero
        End If
        v4.X /= v4.W
        v4.Y /= v4.W
        v4.Z /= v4.W
        Return New OpenTK.Vector3(v4.X, v4.Y, v4.Z)
    End Function

    ''' <summary>
    ''' Returns the angle of (x, y) in degrees, in the range 0 to under 360, measured from +y toward
    ''' +x because the arguments are passed to Atan2 as (x, y). For example, (1,0) gives 90 and
    ''' (-1,0) gives -π/2+2π, which is 270.
    ''' </summary>
    Public Function atn2ToJiaodu(ByVal x As Single, ByVal y As Single) As Single
        Dim th As Single

        th = Math.Atan2(x, y)
        If th < 0.0 Then
            th += 2.0 * Math.PI
        End If
        Return CSng(360.0F * th / (2.0 * Math.PI))
    End Function


    ''' <summary>
    ''' Moves handle ix to the mouse position. If that handle is a circular handle, nearby ordinary
    ''' handles of the same group are dragged along with it.
    ''' </summary>
    Private Sub 移動対象点_マウス移動(ByVal ix As Integer, ByVal po As System.Drawing.Point)
        Dim mv As Media3D.Vector3D
        Dim hixidx As ハンドルポイントclass

        Dim kaitenn_jikuXX As Integer
        Dim 回転点_pos As System.Drawing.Point


        Dim p3S As Point3D
        Dim p3E As Point3D
        Dim pos上端 As System.Drawing.Point

        Dim dist As Single
        Dim 掴み倍率 As Single
        Dim マージン As Single

        Dim h1 As Point3D
        Dim h2 As Point3D
        hixidx = ハンドルポイント管理.ハンドルポイント(ix)
        kaitenn_jikuXX = hixidx.系統
        mv = 移動対象点_3D座標移動(hixidx, po, kaitenn_jikuXX)
        Dim en As 円形ハンドルポイントclass = 円形ハンドルポイント管理.円形ハンドルポイント_arr(kaitenn_jikuXX)

        ' The circumference divided by the division count, which is the spacing between divisions.
        ' For example, a distance of 10 and 20 divisions give about 3.14.
        dist = en.中心からの距離初期値 * 2 * Math.PI / en.分割数
        Dim U色 As System.Windows.Media.Color = Colors.Firebrick
        If hixidx.type = ハンドルポイント属性.円形ハンドルポイント Then
            h1 = hixidx.point_3D
            h2 = hixidx.ドラッグ前point_3D
            If Not h1.Equals(h2) Then
                回転点_pos = GrobalProperties.GLuProject(h1)
                回転点_pos.X += pan2D.X
                回転点_pos.Y += pan2D.Y
                pos上端 = GrobalProperties.GLuProject(h2)
                pos上端.X += pan2D.X
                pos上端.Y += pan2D.Y
            End If
            ' The displacement of the circular handle from its position before the drag.
            ' Neighbours are placed from their own pre-drag positions, so repeated mouse moves do
            ' not add up.
            p3S = New Point3D(h1.X - h2.X, h1.Y - h2.Y, h1.Z - h2.Z)
            For Each item In ハンドルポイント管理.ハンドルポイント
                If item.type = ハンドルポイント属性.円形ハンドルポイント Then ' 円形座標は移動できない
                Else
                    If item.系統 = kaitenn_jikuXX Then
                        p3E = item.ドラッグ前point_3D

                        ' Handles farther than one division spacing from the circular handle's
                        ' start position are not touched.
                        If GetDistance3D(h2, p3E) > dist Then
                        Else
                            マージン = (1 - GetDistance3D(h2, p3E) / dist) ^ 2
                            ' The falloff (1-d/dist)² is scaled by the grab setting. For example,
                            ' at d = dist/2 the falloff is 0.25, and setting 3 gives 0.375 of the
                            ' displacement. Setting 1 gives 0, which keeps the neighbours at their
                            ' pre-drag positions.
                            Select Case ブロックctrl_掴み距離.value
                                Case 1
                                    掴み倍率 = 0.0F
                                Case 2
                                    掴み倍率 = 0.5
                                Case 3
                                    掴み倍率 = 1.5
                                Case 4
                                    掴み倍率 = 3.0F
                                Case Else
                                    掴み倍率 = 4.5F
                            End Select
                            マージン *= 掴み倍率
                            Dim w3 = New Point3D(p3E.X + p3S.X * マージン, p3E.Y + p3S.Y * マージン, p3E.Z + p3S.Z * マージン)

                            回転点_pos = GrobalProperties.GLuProject(p3E)
                            回転点_pos.X += pan2D.X
                            回転点_pos.Y += pan2D.Y
                            Dim xw As System.Drawing.Point = GrobalProperties.GLuProject(w3)
                            xw.X += pan2D.X
                            xw.Y += pan2D.Y
                            item.point_3D = w3
                        End If

                    End If
                End If
            Next

        End If

        モデルが編集されたか = True

    End Sub

    ''' <summary>
    ''' Turns a mouse position into a 3D point in two steps. First it finds where the line through
    ''' the handle along the horizontal vector meets the plane of the screen column under the mouse.
    ''' Then it finds where the vertical line through that point meets the plane of the screen row.
    ''' The result lies on the plane through the handle that is spanned by the camera's horizontal
    ''' and vertical vectors.
    ''' </summary>
    Private Function 移動対象点_3D座標移動(ByVal ハンドルポイント As ハンドルポイントclass, ByVal [pos] As System.Drawing.Point, ByVal 系統 As Integer) As System.Windows.Media.Media3D.Vector3D
        Dim lkat As Matrix4
        Dim Near As OpenTK.Vector3
        Dim Far As OpenTK.Vector3
        Dim posFromCam As Point3D
        Dim dist As Single

        posFromCam = New Point3D(カメラ位置(0), カメラ位置(1), カメラ位置(2))
        ' Uses the same LookAt times projection product as the camera methods, so the unprojection
        ' matches what is drawn.
        lkat = Matrix4.LookAt(posFromCam.X, posFromCam.Y, posFromCam.Z, Camera_view方向(0), Camera_view方向(1), Camera_view方向(2), 垂直方向ベクトル.X, 垂直方向ベクトル.Y, 垂直方向ベクトル.Z) * GrobalProperties.projectionMatrix
        Dim point_x As Single = [pos].X - pan2D.X
        ' The top of the column at near depth and the bottom at far depth, together with the
        ' camera position, give three points of the column's plane.
        Near = UnProject(New OpenTK.Vector3(point_x, 0, 0), lkat, GrobalProperties.Mat4_Viewport)
        Far = UnProject(New OpenTK.Vector3(point_x, Me.canvas1.ActualHeight, 1), lkat, GrobalProperties.Mat4_Viewport)
        Dim posN As Point3D = New Point3D(Near.X, Near.Y, Near.Z)
        Dim posF As Point3D = New Point3D(Far.X, Far.Y, Far.Z)

        Dim 水平延長 As Point3D = GrobalProperties.Vector単位延長化(水平方向ベクトル)
        Dim 水平面との交点 = GrobalProperties.交点計算(posFromCam, posN, posF, ハンドルポイント.point_3D, New Point3D(ハンドルポイント.point_3D.X + 水平延長.X, ハンドルポイント.point_3D.Y + 水平延長.Y, ハンドルポイント.point_3D.Z + 水平延長.Z))
        '平面と視線の交点を求める

        Dim point_y As Single = [pos].Y + CInt(pan2D.Y)
        ' Both ends of the mouse row are taken at far depth, and with the camera position they
        ' span the row's plane.
        Near = UnProject(New OpenTK.Vector3(0, point_y, 1), lkat, GrobalProperties.Mat4_Viewport)
        Far = UnProject(New OpenTK.Vector3(Me.canvas1.ActualWidth, point_y, 1), lkat, GrobalProperties.Mat4_Viewport)
        posN = New Point3D(Near.X, Near.Y, Near.Z)
        posF = New Point3D(Far.X, Far.Y, Far.Z)


        Dim 垂直延長 As Point3D = GrobalProperties.Vector単位延長化(垂直方向ベクトル)
        Dim 垂直平面との交点 = GrobalProperties.交点計算(posFromCam, posN, posF, 水平面との交点, New Point3D(水平面との交点.X + 垂直延長.X, 水平面との交点.Y + 垂直延長.Y, 水平面との交点.Z + 垂直延長.Z))
        '並行する平面をXY面上(y=0y,z=任意)で作り、カメラの向きと重なる平面上に

        If ハンドルポイント.type = ハンドルポイント属性.座標ハンドル Then
            ハンドルポイント.point_3D = 垂直平面との交点
            ' Coordinate handles always take the intersection.
            Return 垂直平面との交点
        Else
            Dim td As Media3D.Vector3D
            Dim p As 円形ハンドルポイントclass
            p = 円形ハンドルポイント管理.円形ハンドルポイント_arr(系統)
            ' A circular handle moves only while it stays less than one division spacing from its
            ' pre-drag position. Otherwise it keeps its last position, but the intersection is
            ' still returned.
            dist = p.中心からの距離初期値 * 2 * Math.PI / p.分割数
            td = New Media3D.Vector3D(垂直平面との交点.X - ハンドルポイント.ドラッグ前point_3D.X, 垂直平面との交点.Y - ハンドルポイント.ドラッグ前point_3D.Y, 垂直平面との交点.Z - ハンドルポイント.ドラッグ前point_3D.Z)
            If td.Length < dist Then
                ハンドルポイント.point_3D = 垂直平面との交点
            End If
            Return 垂直平面との交点
        End If
    End Function


    ''' <summary>
    ''' Orbits the camera by the change on both camera sliders: the left-right change about the up
    ''' vector, then the up-down change about the horizontal vector. The view-projection matrix is
    ''' then rebuilt.
    ''' </summary>
    Public Sub camera回転main()
        Dim th As Single


        Dim Cam As Point3D = New Point3D(カメラ位置(0), カメラ位置(1), カメラ位置(2))

        ' The rotation is negated and the stored angle is increased by the same amount, so calling
        ' this again without moving the slider does nothing.
        th = slider_CamX.Value - 前回のcamera左右角度
        Cam = point3D回転3(Cam, 垂直方向ベクトル, -th)
        前回のcamera左右角度 += th

        th = slider_CamY.Value - 前回のcamera上下角度
        Cam = point3D回転3(Cam, 水平方向ベクトル, -th)
        前回のcamera上下角度 += th

        カメラ位置(0) = Cam.X
        カメラ位置(1) = Cam.Y
        カメラ位置(2) = Cam.Z

        GrobalProperties.Mat4_viewProjection = Matrix4.LookAt(カメラ位置(0), カメラ位置(1), カメラ位置(2), Camera_view方向(0), Camera_view方向(1), Camera_view方向(2), 垂直方向ベクトル.X, 垂直方向ベクトル.Y, 垂直方向ベクトル.Z) * GrobalProperties.projectionMatrix

    End Sub

    ''' <summary>
    ''' Rolls the camera: the up vector turns about the camera-position vector by the change on the
    ''' 揺さぶり slider. The horizontal vector is then rebuilt at 90 degrees about the new up vector.
    ''' The th parameter is not read.
    ''' </summary>
    Private Sub camera原点回転(ByVal th As Single)
        Dim kaiten的な As Single
        Dim 原点 As Point3D = New Point3D(カメラ位置(0), カメラ位置(1), カメラ位置(2))


        kaiten的な = slider_揺さぶり回転.Value - 前回の原点回転角度
        垂直方向ベクトル = point3D回転3(垂直方向ベクトル, 原点, -kaiten的な)
        水平方向ベクトル = point3D回転3(原点, 垂直方向ベクトル, 90.0F)

        前回の原点回転角度 += kaiten的な

        GrobalProperties.Mat4_viewProjection = Matrix4.LookAt(カメラ位置(0), カメラ位置(1), カメラ位置(2), Camera_view方向(0), Camera_view方向(1), Camera_view方向(2), 垂直方向ベクトル.X, 垂直方向ベクトル.Y, 垂直方向ベクトル.Z) * GrobalProperties.projectionMatrix
    End Sub
    ''' <summary>
    ''' Orbits the camera about the current up vector by the left-right slider change, then rebuilds
    ''' the matrix.
    ''' </summary>
    Public Sub camera左右回転()

        Dim th As Single

        Dim Cam As Point3D = New Point3D(カメラ位置(0), カメラ位置(1), カメラ位置(2))

        th = slider_CamX.Value - 前回のcamera左右角度
        Cam = point3D回転3(Cam, 垂直方向ベクトル, -th)
        カメラ位置(0) = Cam.X
        カメラ位置(1) = Cam.Y
        カメラ位置(2) = Cam.Z
        前回のcamera左右角度 += th

        GrobalProperties.Mat4_viewProjection = Matrix4.LookAt(カメラ位置(0), カメラ位置(1), カメラ位置(2), Camera_view方向(0), Camera_view方向(1), Camera_view方向(2), 垂直方向ベクトル.X, 垂直方向ベクトル.Y, 垂直方向ベクトル.Z) * GrobalProperties.projectionMatrix
        ' The horizontal vector is rebuilt by turning the new camera position 90 degrees about the
        ' up vector, so it stays perpendicular to the up vector.
        Cam = point3D回転3(Cam, 垂直方向ベクトル, 90)
        水平方向ベクトル = Cam
    End Sub
    ''' <summary>
    ''' Like camera左右回転, but the camera and the up vector both turn about the model's current Y
    ''' axis, so orbiting follows the model's rotation.
    ''' </summary>
    Public Sub camera左右回転2()

        Dim th As Single

        Dim Cam As Point3D = New Point3D(カメラ位置(0), カメラ位置(1), カメラ位置(2))

        th = slider_CamX.Value - 前回のcamera左右角度

        Cam = point3D回転3(Cam, 新Y軸方向, -th)
        垂直方向ベクトル = point3D回転3(垂直方向ベクトル, 新Y軸方向, -th)

        カメラ位置(0) = Cam.X
        カメラ位置(1) = Cam.Y
        カメラ位置(2) = Cam.Z
        前回のcamera左右角度 += th

        GrobalProperties.Mat4_viewProjection = Matrix4.LookAt(カメラ位置(0), カメラ位置(1), カメラ位置(2), Camera_view方向(0), Camera_view方向(1), Camera_view方向(2), 垂直方向ベクトル.X, 垂直方向ベクトル.Y, 垂直方向ベクトル.Z) * GrobalProperties.projectionMatrix
        Cam = point3D回転3(Cam, 垂直方向ベクトル, 90)
        水平方向ベクトル = Cam
    End Sub
    ''' <summary>
    ''' Orbits the camera about the horizontal vector by the up-down slider change. The up vector is
    ''' then rebuilt from the camera position turned -90 degrees about the same axis.
    ''' </summary>
    Public Sub camera上下回転()
        Dim th As Single
        ' The axis is read once, so the rotation and the rebuild of the up vector use the same
        ' axis.
        Dim 上下軸 = 水平方向ベクトル
        Dim Cam As Point3D = New Point3D(カメラ位置(0), カメラ位置(1), カメラ位置(2))
        th = slider_CamY.Value - 前回のcamera上下角度
        Cam = point3D回転3(Cam, 上下軸, -th)
        カメラ位置(0) = Cam.X
        カメラ位置(1) = Cam.Y
        カメラ位置(2) = Cam.Z
        前回のcamera上下角度 += th
        Dim mat4_tmp As Matrix4
        mat4_tmp = Matrix4.LookAt(カメラ位置(0), カメラ位置(1), カメラ位置(2), Camera_view方向(0), Camera_view方向(1), Camera_view方向(2), 垂直方向ベクトル.X, 垂直方向ベクトル.Y, 垂直方向ベクトル.Z)
        GrobalProperties.Mat4_viewProjection = mat4_tmp * GrobalProperties.projectionMatrix
        Cam = point3D回転3(Cam, 上下軸, -90.0F)
        垂直方向ベクトル = Cam
    End Sub


    ''' <summary>
    ''' Resets the view. Mode 2 and mode 4 place the camera along the direction of po3, and mode 4
    ''' also puts both the camera and the target at the height po3.Y. Every mode resets the target
    ''' to the origin (mode 4 keeps height po3.Y), rebuilds the up and horizontal vectors, clears
    ''' the model rotations, and zeroes the sliders.
    ''' </summary>
    Private Sub 画面初期化２(ByVal mode As Integer, po3 As Point3D)
        Dim 座標原点から視点までの距離大きさ As Single
        Dim po3telic As Point3D

        座標原点から視点までの距離大きさ = CSng(Math.Log(表示倍率, 1.3F))
        ' The zoom slider shows -log base 1.3 of the magnification. For example, 1.69 gives -2.
        ' The flag is set while the slider is changed.
        Disable_slider_zoom_ValueChanged = True
        slider_zoom.Value = -座標原点から視点までの距離大きさ
        Disable_slider_zoom_ValueChanged = False
        pan2D = New System.Drawing.Point(0, 80)
        If mode = 2 Or mode = 4 Then
            po3telic = GrobalProperties.Vector単位延長化(po3)
            カメラ位置(0) = CSng(po3telic.X * ズーム時距離初期値 * 表示倍率)
            カメラ位置(1) = CSng(po3telic.Y * ズーム時距離初期値 * 表示倍率)
            カメラ位置(2) = CSng(po3telic.Z * ズーム時距離初期値 * 表示倍率)
            If mode = 4 Then
                カメラ位置(1) = po3.Y
            End If
        End If
        ' Camera_view方向 is used as the LookAt target point, not as a direction.
        Camera_view方向(0) = 0
        Camera_view方向(1) = 0
        Camera_view方向(2) = 0
        If mode = 4 Then
            Camera_view方向(1) = po3.Y
        End If
        前回のcamera左右角度 = 0
        前回のcamera上下角度 = 0
        ' Other modes keep the old camera position, so the up and horizontal vectors are built
        ' from it.
        po3 = New Point3D(カメラ位置(0), カメラ位置(1), カメラ位置(2))

        垂直方向ベクトル = point3D回転3(po3, New Point3D(0, 20, 0), -90.0F)
        垂直方向ベクトル = point3D回転3(po3, New Point3D(1, 0, -1), -90.0F)


        水平方向ベクトル = point3D回転3(po3, 垂直方向ベクトル, 90.0F)
        ' The stored slider values are zeroed before the sliders are, so the model slider events
        ' that follow see a delta of zero.
        sliderX_Value旧 = 0
        sliderY_Value旧 = 0
        sliderZ_Value旧 = 0

        GrobalProperties.Model_X軸回転角度 = 0
        GrobalProperties.Model_Y軸回転角度 = 0
        GrobalProperties.Model_Z軸回転角度 = 0
        新X軸方向 = X軸方向初期値
        新Y軸方向 = Y軸方向初期値
        新Z軸方向 = Z軸方向初期値
        ' The camera sliders are zeroed while this flag is set.
        Disable_Slider_Cam_ValuechangedAct = True
        slider_CamX.Value = 0
        slider_CamY.Value = 0
        ' With the sliders and the stored angles at zero, these calls do not move the camera. They
        ' rebuild the up vector, the horizontal vector and the matrix from the new position.
        camera上下回転()
        camera左右回転()
        slider_X変更.Value = 0
        slider_Y変更.Value = 0
        slider_Z変更.Value = 0
        Disable_Slider_Cam_ValuechangedAct = False
        ' Rebuilds the view-projection matrix from the reset camera.
        camera回転main()

        If mode = 2 Or mode = 4 Then
            DrawObj(0)
        End If
        disp_camera位置()

    End Sub

    ''' <summary>
    ''' After a Yes answer, reloads the last loaded file and then disables and dims the
    ''' viewpoint-load button.
    ''' </summary>
    Public Sub BTモデル視点初期化Click(sender As Object, e As RoutedEventArgs) Handles Button_視点モデル初期化.Click
        Dim A As Object
        A = MessageBox.Show($"復帰を実行しますが、よろしいですか?", "", System.Windows.MessageBoxButton.YesNo)
        If (A = MessageBoxResult.No) Then
            Exit Sub
        End If
        BT_load_Click_xml(Me.読み込まれたファイル名)
        Me.Button_視点ロード.IsEnabled = False
        Me.Button_視点ロード.Opacity = 0.3
    End Sub
    ''' <summary>
    ''' Mode 2 with direction (0,20,0) puts the camera straight above the origin.
    ''' </summary>
    Private Sub BT_上から_Click(sender As Object, e As RoutedEventArgs) Handles Button_モデル上.Click
        画面初期化２(2, New Point3D(0, 20, 0))
    End Sub
    ''' <summary>
    ''' Each click shows the next circular handle group from the side, at that group's initial Y.
    ''' After the last group it shows the origin, and then it starts again.
    ''' </summary>
    Private Sub BT_横から_Click(sender As Object, e As RoutedEventArgs) Handles Button_モデル横.Click
        Dim ec As List(Of 円形ハンドルポイントclass) = 円形ハンドルポイント管理.円形ハンドルポイント_arr
        Dim y座標index As Integer
        Dim y座標 As Single
        Dim mode As String

        y座標index = BT_上から_動作Index
        ' If the list is empty, the clamp gives -1, so the origin is shown.
        If y座標index > ec.Count - 1 Then
            y座標index = ec.Count - 1
        End If
        If y座標index < 0 Then
            y座標 = 0
        Else
            y座標 = ec(y座標index).Y座標初期値

        End If
        ' The side position is fixed at x=z=19. At y=0 the zoom distance is √(19²+19²), about
        ' 26.87.
        Dim po3 = New Point3D(19, y座標, 19)
        ズーム時距離初期値 = GrobalProperties.MainW.GetDistance3D(New Point3D(0, 0, 0), po3)
        画面初期化２(4, po3)
        If y座標index < 0 Then

            mode = "座標原点を横から表示しました。"
        Else
            mode = $"円形ハンドル系統:{y座標index:#0} (y={y座標:#.0})を横から表示しました。"
        End If
        listbox_AddItem(mode)
        ' Steps through -1, 0, …, Count-1 and back to -1. The index is stored in BT_上から_動作Index.
        y座標index += 1
        If y座標index > ec.Count - 1 Then
            y座標index = -1
        End If

        BT_上から_動作Index = y座標index

    End Sub

    Public Sub listbox_AddItem(ByVal s As String)
        Dim item = New ListBoxItem()
        item.Content = s

        ListBox1.Items.Add(item)
        Dim dt As Object
        ' Scrolls so that the newly added line is visible.
        dt = Me.ListBox1.Items.Item(ListBox1.Items.Count - 1)
        Me.ListBox1.ScrollIntoView(dt)
    End Sub

    ''' <summary>
    ''' Rolls the camera so that the model's current Y axis points up on screen. The screen angle
    ''' from the projected origin to the projected Y axis is measured in degrees, and the up vector
    ''' is turned by that angle about the camera-position vector.
    ''' </summary>
    Private Sub BT_Yを上に_Click(sender As Object, e As RoutedEventArgs) Handles Button_Yを上に.Click
        Dim po1 As System.Drawing.Point
        Dim po2 As System.Drawing.Point
        Dim dx As Single
        Dim dy As Single
        Dim 回転方向 As Single
        Dim 過去の角度 As Single
        Dim axis_N As Point3D

        ' If both points project to the same pixel, dx and dy are zero, Atan2 returns 0, and no
        ' roll is applied.
        po1 = GrobalProperties.GLuProject(New Point3D(0.0F, 0, 0))
        po2 = GrobalProperties.GLuProject(新Y軸方向)

        dx = CInt(po2.X) - po1.X
        dy = CInt(po2.Y) - po1.Y
        回転方向 = CSng(Math.Atan2(dx, dy))
        If 回転方向 < 0 Then
            回転方向 += 2.0F * Math.PI
        End If
        過去の角度 = 360.0F * 回転方向 / (2.0F * Math.PI)
        ' The camera-position vector is the roll axis, as in camera原点回転. The horizontal vector is
        ' rebuilt at 90 degrees from the new up vector.
        axis_N = New Point3D(カメラ位置(0), カメラ位置(1), カメラ位置(2))
        垂直方向ベクトル = point3D回転3(垂直方向ベクトル, axis_N, -過去の角度)
        水平方向ベクトル = point3D回転3(axis_N, 垂直方向ベクトル, 90.0F)
        ' Rebuilds the matrix with the rolled up vector. The slider deltas are usually zero, so
        ' the camera position stays the same.
        camera回転main()
        DrawObj(0)

    End Sub


End Class
