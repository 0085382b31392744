Imports OpenTK.Graphics.OpenGL
Imports System.Windows.Threading
Imports System.Windows.Ink

Partial Public Class MainWindow

    Inherits System.Windows.Window

    ' 2D座標のyはキャンバス下端から上向き(pan2D込み)。描画時にキャンバス座標へ反転する。

    Public Sub DrawCircle2Dex(x As Single, y As Single, 直径 As Single, col As Color)
        ' The diameter is halved and rounded to an integer radius, and CInt rounds halves to even,
        ' so diameter 13 gives radius 6 and diameter 9 gives radius 4.
        Dim r = CInt(直径 / 2)
        ' The y value is flipped against the canvas height, so y 100 on a 600 px canvas lands on
        ' bitmap row 500.
        WriteableBitmap_user.FillEllipseCentered(CInt(x), CInt(canvas1.ActualHeight - y), r, r, col)
    End Sub

    Public Sub DrawLine2D_2(p1 As System.Drawing.Point, p2 As System.Drawing.Point, col As Color, 太さ As Integer)
        Dim h = canvas1.ActualHeight
        ' Both ends are flipped the same way, so the line keeps its shape, and 太さ sets the
        ' antialiased stroke width.
        WriteableBitmap_user.DrawLineAa(p1.X, CInt(h - p1.Y), p2.X, CInt(h - p2.Y), col, 太さ)
    End Sub

    Public Sub Draw_point2D(p As System.Drawing.Point, col As Color, 大きさ As Integer)
        ' 大きさ is passed as both radii, so the dot is twice 大きさ across, while DrawCircle2Dex halves
        ' a diameter.
        WriteableBitmap_user.FillEllipseCentered(p.X, CInt(canvas1.ActualHeight - p.Y), 大きさ, 大きさ, col)
    End Sub

    Public Function DrawCircle2D(x As Single, y As Single, 直径 As Single, br As Brush, 太さ As Integer, zIndex As Integer, IsHitTest As Boolean, name As String) As Ellipse
        ' Unlike the bitmap helpers, this adds a WPF shape that can take hit tests and stays on
        ' canvas1 until WPF_Children_Clear2 removes it.
        Dim el As New Ellipse With {.Width = 直径, .Height = 直径, .Stroke = br, .StrokeThickness = 太さ, .IsHitTestVisible = IsHitTest, .Name = name}
        ' Canvas places the ellipse by its top-left corner, so half the diameter is subtracted
        ' from each coordinate to centre it on the point.
        Canvas.SetLeft(el, x - 直径 / 2)
        Canvas.SetTop(el, canvas1.ActualHeight - y - 直径 / 2)
        Panel.SetZIndex(el, zIndex)
        canvas1.Children.Add(el)
        Return el
    End Function

    Public Function DrawLine2D_WPF(p1 As System.Drawing.Point, p2 As System.Drawing.Point, br As Brush, tip As String, 太さ As Integer, IsHitTest As Boolean, name As String) As Line
        Dim h = canvas1.ActualHeight
        Dim l As New Line With {.X1 = p1.X, .Y1 = h - p1.Y, .X2 = p2.X, .Y2 = h - p2.Y, .Stroke = br, .StrokeThickness = 太さ, .IsHitTestVisible = IsHitTest, .Name = name}
        ' With an empty tip, ToolTip is left unset.
        If tip <> "" Then l.ToolTip = tip
        canvas1.Children.Add(l)
        Return l
    End Function

    ''' <summary>
    ''' マウスが乗った点の目印。"M1"なので次のマウス移動で消える。
    ''' </summary>
    Public Sub draw四角マーカー(p As System.Drawing.Point, br As Brush)
        Dim r As New Rectangle With {.Width = 10, .Height = 10, .Stroke = br, .StrokeThickness = 2, .IsHitTestVisible = False, .Name = "M1"}
        ' The 5 px offset is half the 10 px size, so the square is centred on p.
        Canvas.SetLeft(r, p.X - 5)
        Canvas.SetTop(r, canvas1.ActualHeight - p.Y - 5)
        canvas1.Children.Add(r)
    End Sub

    Public Function make2D中点(p1 As System.Drawing.Point, p2 As System.Drawing.Point) As System.Drawing.Point
        Return DrawObj_New.Get中点2D(p1, p2)
    End Function

    ''' <summary>
    ''' キャンバス座標を、下端から上向きの2D座標にする。
    ''' </summary>
    Public Function point変換toInt(po As System.Drawing.Point) As System.Drawing.Point
        Return DrawObj_New.Y方向反転移動(po)
    End Function

    ''' <summary>
    ''' 前回の描画で置いた図形を消す。im1、imgTarget、背景画像のハンドル("ado")は残す。
    ''' </summary>
    Public Sub WPF_Children_Clear2()
        ' The loop walks backwards because RemoveAt shifts every later child, and going backwards
        ' keeps the children not yet visited at their indices.
        For i = canvas1.Children.Count - 1 To 0 Step -1
            Dim c = canvas1.Children(i)
            If c IsNot im1 AndAlso c IsNot imgTarget AndAlso CObj(c).Name <> "ado" Then
                canvas1.Children.RemoveAt(i)
            End If
        Next
    End Sub

    Public Sub disp_camera位置()
        LB_揺さぶり回転.Content = "揺さぶり回転 " & ConvTo小数点３桁(slider_揺さぶり回転.Value)
        LB_ズーム.Content = "表示倍率 " & ConvTo小数点３桁(表示倍率)
        LB_視点Y回転.Content = "視点Y回転 " & ConvTo小数点３桁(slider_CamX.Value) & " / " & ConvTo小数点３桁(slider_CamY.Value)
        LB_X変更.Content = "X軸回転 " & ConvTo小数点３桁(slider_X変更.Value)
        LB_Y変更.Content = "Y軸回転 " & ConvTo小数点３桁(slider_Y変更.Value)
        LB_Z変更.Content = "Z軸回転 " & ConvTo小数点３桁(slider_Z変更.Value)
    End Sub

    ''' <summary>
    ''' ホイール1ノッチ(120)でズームスライダーを1動かす。
    ''' </summary>
    Public Sub MouseWheel_Move(delta As Integer)
        ' One notch of 120 moves the slider by 1, and v is Single, so a partial delta of 60 moves
        ' it by 0.5.
        Dim v As Single = delta / 120
        If 設定.マウスホイール向き反転 Then v = -v
        v += slider_zoom.Value
        ' The result is clamped to the slider's own range before it is assigned.
        If v < slider_zoom.Minimum Then v = slider_zoom.Minimum
        If v > slider_zoom.Maximum Then v = slider_zoom.Maximum
        slider_zoom.Value = v
    End Sub

    ''' <summary>
    ''' マウスの下の線のマークを切り替える(F3)。
    ''' </summary>
    Private Sub 線色変更()
        If 選択中path IsNot Nothing Then
            選択中path.Is線色変化 = Not 選択中path.Is線色変化
            ' A redraw is needed for the toggled mark to show, because DrawObj reads Is線色変化 when
            ' it picks which control points to draw.
            DrawObj(0)
        End If
    End Sub

    ''' <summary>
    ''' p1とp2の間の制御点。高さは上下分配比率で分け、Y軸からの距離はr、向きはp1の角度。
    ''' </summary>
    Public Function 制御点位置(p1 As Media3D.Point3D, p2 As Media3D.Point3D, r As Single, 上下分配比率 As Single) As Media3D.Point3D
        ' The angle of p1 around the Y axis is converted from degrees to radians, and sine gives X
        ' while cosine gives Z.
        Dim rad As Double = Math.PI / 180 * atn2ToJiaodu(p1.X, p1.Z)
        ' Height is interpolated between the two points, e.g. p1.Y 2, p2.Y 6 and ratio 0.5 give Y
        ' 4.
        Return New Media3D.Point3D(r * Math.Sin(rad), p1.Y + (p2.Y - p1.Y) * 上下分配比率, r * Math.Cos(rad))
    End Function

End Class
