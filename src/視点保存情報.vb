' Keeps a snapshot of the main window's camera and view state in shared fields, and moves it
' between the window and a comma-separated text. save copies window state into the fields, and
' load pushes the fields back and redraws. セーブ用文字列化 takes a snapshot and writes セーブ用文字列, while
' セーブ用文字列解析 parses text into the fields and then calls load. The X, Y and Z change sliders are
' held only in memory and are not part of the text.
Imports System.Windows.Media.Media3D
Imports OpenTK

Public Class 視点保存情報
    Private Shared Property 水平方向ベクトル As Point3D
    Private Shared Property 垂直方向ベクトル As Point3D
    Private Shared Property Camera位置0 As Single
    Private Shared Property Camera位置1 As Single
    Private Shared Property Camera位置2 As Single
    Private Shared Property Camera_view方向0 As Single
    Private Shared Property Camera_view方向1 As Single
    Private Shared Property Camera_view方向2 As Single
    Private Shared Property 新X軸方向 As Point3D
    Private Shared Property 新Y軸方向 As Point3D
    Private Shared Property 新Z軸方向 As Point3D
    Private Shared Property pan2D As System.Drawing.Point
    Private Shared Property slider_原点回転Value As Single
    Private Shared Property slider_zoomValue As Single
    Private Shared Property slider_CamX_value As Single
    Private Shared Property slider_CamY_value As Single

    Private Shared Property sliderXX_value As Single
    Private Shared Property sliderYY_value As Single
    Private Shared Property sliderZZ_value As Single
    Private Shared Property 表示倍率 As Single
    ''' <summary>
    ''' Holds the result of the last セーブ用文字列化 call, and stays empty until then.
    ''' </summary>
    Public Shared Property セーブ用文字列 As String = ""
    ''' <summary>
    ''' slider_zoomValue is not read here, so it keeps whatever parsing or its default left in it.
    ''' </summary>
    Public Shared Sub save()
            Camera位置0 = MainW.カメラ位置(0)
            Camera位置1 = MainW.カメラ位置(1)
            Camera位置2 = MainW.カメラ位置(2)
            Camera_view方向0 = MainW.Camera_view方向(0)
            Camera_view方向1 = MainW.Camera_view方向(1)
            Camera_view方向2 = MainW.Camera_view方向(2)
            水平方向ベクトル = MainW.水平方向ベクトル
            垂直方向ベクトル = MainW.垂直方向ベクトル
            新X軸方向 = MainW.新X軸方向
            新Y軸方向 = MainW.新Y軸方向
            新Z軸方向 = MainW.新Z軸方向
            slider_原点回転Value = MainW.slider_揺さぶり回転.Value
            slider_CamX_value = MainW.slider_CamX.Value
            slider_CamY_value = MainW.slider_CamY.Value
            sliderXX_value = MainW.slider_X変更.Value
            sliderYY_value = MainW.slider_Y変更.Value
            sliderZZ_value = MainW.slider_Z変更.Value
            表示倍率 = MainW.表示倍率
            pan2D = MainW.pan2D
        End Sub

    ''' <summary>
    ''' Returns without changing any state if the text is Nothing, does not split into exactly 28
    ''' fields, or has any field that fails to parse as a Single. No state changes in those cases
    ''' because all parsing finishes before the first field is assigned.
    ''' </summary>
    Public Shared Sub セーブ用文字列解析(s0 As String)
        If s0 Is Nothing Then Return

        Dim sgs() As String
        sgs = s0.Split(","c)

        Dim ret2 As Single
        Dim i0 As Integer
        Dim list1 As List(Of Single) = New List(Of Single)
        ' The 28 fields are camera position 3, view direction 3, five vectors of 3, four slider
        ' values, pan 2 and display scale 1, in that order.
        If sgs.Length <> 28 Then
            Return
        End If
        For Each s1 As String In sgs
            If Not Single.TryParse(s1, ret2) Then Return
            list1.Add(ret2)
        Next

        Dim p3 As Point3D
        Dim p2 As System.Drawing.Point

        i0 = 0

        Camera位置0 = list1(i0) : i0 += 1
        Camera位置1 = list1(i0) : i0 += 1
        Camera位置2 = list1(i0) : i0 += 1

        Camera_view方向0 = list1(i0) : i0 += 1
        Camera_view方向1 = list1(i0) : i0 += 1
        Camera_view方向2 = list1(i0) : i0 += 1

        p3 = New Point3D
        p3.X = list1(i0) : i0 += 1
        p3.Y = list1(i0) : i0 += 1
        p3.Z = list1(i0) : i0 += 1
        水平方向ベクトル = p3
        p3 = New Point3D
        p3.X = list1(i0) : i0 += 1
        p3.Y = list1(i0) : i0 += 1
        p3.Z = list1(i0) : i0 += 1
        垂直方向ベクトル = p3
        p3 = New Point3D
        p3.X = list1(i0) : i0 += 1
        p3.Y = list1(i0) : i0 += 1
        p3.Z = list1(i0) : i0 += 1
        新X軸方向 = p3
        p3 = New Point3D
        p3.X = list1(i0) : i0 += 1
        p3.Y = list1(i0) : i0 += 1
        p3.Z = list1(i0) : i0 += 1
        新Y軸方向 = p3
        p3 = New Point3D
        p3.X = list1(i0) : i0 += 1
        p3.Y = list1(i0) : i0 += 1
        p3.Z = list1(i0) : i0 += 1
        新Z軸方向 = p3

        slider_原点回転Value = list1(i0) : i0 += 1
        ' The zoom field is skipped, and the zoom value is always reset to 0.
        slider_zoomValue = 0 : i0 += 1
        slider_CamX_value = list1(i0) : i0 += 1
        slider_CamY_value = list1(i0) : i0 += 1
        p2 = New System.Drawing.Point(0, 0)
        ' Point coordinates are integers, so the parsed Single values are converted when they are
        ' assigned.
        p2.X = list1(i0) : i0 += 1
        p2.Y = list1(i0) : i0 += 1
        pan2D = p2
        表示倍率 = list1(i0) : i0 += 1
        ' Applies the parsed values to the window, together with the X, Y and Z slider values from
        ' the last save.
        load()
    End Sub

    ''' <summary>
    ''' Scalars are written with two decimals, so those values round-trip only to 0.01.
    ''' </summary>
    Public Shared Sub セーブ用文字列化()
        Dim aa As String = ""
        ' save runs first, so the text reflects the window's current state rather than an older
        ' snapshot.
        save()
        Dim p1 As Point3D
        p1 = New Point3D(Camera位置0, Camera位置1, Camera位置2)
        aa = aa & showVector3D4(p1) & ","
        p1 = New Point3D(Camera_view方向0, Camera_view方向1, Camera_view方向2)
        セーブ用文字列 = aa & showVector3D4(p1) & "," &
            showVector3D4(水平方向ベクトル) & "," & showVector3D4(垂直方向ベクトル) & "," &
        showVector3D4(新X軸方向) & "," & showVector3D4(新Y軸方向) & "," & showVector3D4(新Z軸方向) & "," &
        String.Format("{0:0.00},", slider_原点回転Value) &
        String.Format("{0:0.00},", slider_zoomValue) &
        String.Format("{0:0.00},", slider_CamX_value) &
        String.Format("{0:0.00},", slider_CamY_value) &
        showVector2D2(pan2D) & "," &
        String.Format("{0:0.00}", 表示倍率)
    End Sub
    Public Shared Sub load()
        ' The flag is set for the whole method and cleared at the end, so every slider write below
        ' happens while it is set.
        MainW.Disable_Slider_Cam_ValuechangedAct = True
        MainW.新X軸方向 = 新X軸方向
        MainW.新Y軸方向 = 新Y軸方向
        MainW.新Z軸方向 = 新Z軸方向
        MainW.slider_揺さぶり回転.Value = slider_原点回転Value
        MainW.slider_CamX.Value = slider_CamX_value
        MainW.slider_CamY.Value = slider_CamY_value
        MainW.slider_X変更.Value = sliderXX_value
        MainW.slider_Y変更.Value = sliderYY_value
        MainW.slider_Z変更.Value = sliderZZ_value
        MainW.表示倍率 = 表示倍率
        ' camera回転main runs after the axes, sliders and scale are set but before the saved vectors
        ' and camera position are written back. The stored values therefore replace whatever it
        ' computed.
        MainW.camera回転main()
        MainW.水平方向ベクトル = 水平方向ベクトル
        MainW.垂直方向ベクトル = 垂直方向ベクトル
        MainW.カメラ位置(0) = Camera位置0
        MainW.カメラ位置(1) = Camera位置1
        MainW.カメラ位置(2) = Camera位置2
        MainW.Camera_view方向(0) = Camera_view方向0
        MainW.Camera_view方向(1) = Camera_view方向1
        MainW.Camera_view方向(2) = Camera_view方向2
        ' LookAt takes the saved camera position as the eye, the view direction values as the
        ' target point and the vertical vector as up. The result is then multiplied by
        ' projectionMatrix.
        Mat4_viewProjection = Matrix4.LookAt(Camera位置0, Camera位置1, Camera位置2, Camera_view方向0, Camera_view方向1, Camera_view方向2, 垂直方向ベクトル.X, 垂直方向ベクトル.Y, 垂直方向ベクトル.Z) * projectionMatrix '//New Matrix Multiply result
        MainW.pan2D = pan2D
        ' The whole apply sequence repeats once more with the same values.
        MainW.新X軸方向 = 新X軸方向
        MainW.新Y軸方向 = 新Y軸方向
        MainW.新Z軸方向 = 新Z軸方向
        MainW.slider_揺さぶり回転.Value = slider_原点回転Value
        MainW.slider_CamX.Value = slider_CamX_value
        MainW.slider_CamY.Value = slider_CamY_value
        MainW.slider_X変更.Value = sliderXX_value
        MainW.slider_Y変更.Value = sliderYY_value
        MainW.slider_Z変更.Value = sliderZZ_value
        MainW.表示倍率 = 表示倍率
        MainW.camera回転main()
        MainW.水平方向ベクトル = 水平方向ベクトル
        MainW.垂直方向ベクトル = 垂直方向ベクトル
        MainW.カメラ位置(0) = Camera位置0
        MainW.カメラ位置(1) = Camera位置1
        MainW.カメラ位置(2) = Camera位置2
        MainW.Camera_view方向(0) = Camera_view方向0
        MainW.Camera_view方向(1) = Camera_view方向1
        MainW.Camera_view方向(2) = Camera_view方向2
        Mat4_viewProjection = Matrix4.LookAt(Camera位置0, Camera位置1, Camera位置2, Camera_view方向0, Camera_view方向1, Camera_view方向2, 垂直方向ベクトル.X, 垂直方向ベクトル.Y, 垂直方向ベクトル.Z) * projectionMatrix '//New Matrix Multiply result
        MainW.pan2D = pan2D

        ' Redraws and refreshes the camera position display before the flag is cleared.
        MainW.DrawObj(0)
        MainW.disp_camera位置()
        MainW.Disable_Slider_Cam_ValuechangedAct = False
    End Sub
End Class
