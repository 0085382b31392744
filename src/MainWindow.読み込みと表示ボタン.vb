' Loads, merges and displays skirt models in the main window, and handles the camera sliders,
' middle-click panning, slider layout and the display toggle buttons. An XML file is read with
' XmlSerializer into ぷりスカ保存用10 and either replaces the model or is appended to it with its point
' indices remapped. A DXF file is converted through DXF入出力 and replaces the model. After any
' change to the model data, the handlers call 円形ハンドルポイント管理.init, 円形ハンドル追加, ListBox_refresh and
' 三角形四角形抽出 in that order, and only then DrawObj(0). The camera handlers return early while
' Disable_Slider_Cam_ValuechangedAct or Disable_slider_zoom_ValueChanged is set, so slider values
' set by code neither move the camera nor set モデルが編集されたか.
Imports Microsoft.Win32
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
Imports Point = System.Drawing.Point

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Appends another saved XML model to the current one. Its points join a new 系統 group, and each
    ''' of its lines is added unless IsSame matches a line that already exists.
    ''' </summary>
    Private Sub Button_XML結合_Click(sender As Object, e As RoutedEventArgs) Handles Button_XML結合.Click
        If ファイル保存確認() = False Then
            Return
        End If

        Dim ofd As New OpenFileDialog
        ofd.Title = "ぷりスカ３Ｄモデルファイルの結合"
        ofd.Filter = "XMLファイル (*.xml)|*.xml|全てのファイル (*.*)|*.*"
        If ofd.ShowDialog() <> True Then
            Return
        End If
        Dim fileName As String

        ' Only a .xml extension (any letter case, because of ToLower) is accepted. A file picked
        ' through the "all files" filter is rejected with a message.
        Dim 拡張子 As String = IO.Path.GetExtension(ofd.FileName).ToLower
        If 拡張子 = ".xml" Then
            fileName = ofd.FileName
        Else
            System.Windows.Forms.MessageBox.Show("このファイルは読み込むことができません。" + vbCrLf + ofd.FileName)
            Return
        End If
        ' The saved-view button is disabled before the read, so it stays disabled even if the read
        ' fails.
        Button_視点ロード.IsEnabled = False
        Button_視点ロード.Opacity = 0.3

        '-------- ファイルの中身を読む
        Dim 保存情報 As ぷりスカ保存用10 = Nothing
        Try
            ' The merged file's stored view is also applied, so a merge moves the camera. If
            ' anything throws here, the method returns before any handle point or line has been
            ' touched.
            Dim serializer As New XmlSerializer(GetType(ぷりスカ保存用10))
            Using sr As New StreamReader(fileName, New UTF8Encoding(False))
                保存情報 = CType(serializer.Deserialize(sr), ぷりスカ保存用10)
            End Using
            視点保存情報.セーブ用文字列解析(保存情報.view保存情報)
            glControl_Resize()
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("ファイルの読み込みに失敗しました。" + vbCrLf + ofd.FileName)
            Return
        End Try

        '--- 円形ハンドルポイントと中点は作り直すので削除する ---------
        For i As Integer = ハンドルポイント管理.ハンドルポイント.Count() - 1 To 0 Step -1
            ' The loop walks backwards so that RemoveAt does not shift items not yet visited.
            ' Circular handles and midpoints are dropped because 円形ハンドル追加 rebuilds them at the
            ' end.
            Dim p = ハンドルポイント管理.ハンドルポイント(i)
            If p.type = ハンドルポイント属性.円形ハンドルポイント Or p.type = ハンドルポイント属性.中点 Then
                ハンドルポイント管理.ハンドルポイント.RemoveAt(i)
            End If
        Next

        ' The new group number is one above the highest remaining 系統. For example, points in
        ' groups 0 and 2 give 3, and an empty list gives 0.
        Dim 系統 As Integer
        If ハンドルポイント管理.ハンドルポイント.Count > 0 Then
            系統 = Integer.MinValue
            For Each p In ハンドルポイント管理.ハンドルポイント
                If p.系統 > 系統 Then
                    系統 = p.系統
                End If
            Next
            系統 = 系統 + 1
        Else
            系統 = 0
        End If

        'ハンドルポイントに追加
        Dim ixArr As New List(Of Integer)
        Dim 新しい要素番号 As Integer = 0
        ' ixArr(k) records where the file's k-th point landed in the current list. For example, if
        ' file point 0 is appended at index 5, a stored qix of 0 becomes 5.
        For Each v In 保存情報.po3D
            Dim 新要素 As New ハンドルポイントclass()
            新要素.point_3D = v.p3
            新要素.type = v.tp
            新要素.系統 = 系統
            Dim i As Integer = ハンドルポイント管理.追加(新要素)
            ixArr.Add(i)
            新しい要素番号 = 新しい要素番号 + 1
        Next

        '--- 線2Dの追加
        Dim 線2D新 As 線2D_class
        For Each x In 保存情報.線2D
            新しい要素番号 = x.cix
            ' Only a Bezier's cix names a point, so only it goes through ixArr. Other line types keep
            ' the stored value, as BT_load_Click_xml does.
            If x.tp1 = 線2DType1.ベジエ Then
                新しい要素番号 = ixArr(新しい要素番号)
            End If
            線2D新 = New 線2D_class(ixArr(x.qix), 新しい要素番号, ixArr(x.zix), CType(x.tp1, 線2DType1), CType(x.tp2, 線2DType2))

            ' A line that matches any existing line skips the Add by jumping straight to 次の線.
            For Each z In 線2D_arr
                If 線2D新.IsSame(z) = True Then GoTo 次の線
            Next
            線2D_arr.Add(線2D新)
次の線:
        Next

        モデルが編集されたか = True

        円形ハンドルポイント管理.init()
        円形ハンドルポイント管理.円形ハンドル追加()
        ハンドル表示サブツール画面.ListBox_refresh()
        組み合わせテストClass.三角形四角形抽出()
        ' The merge leaves モデルが編集されたか True, so a later save confirmation covers the merged data.
        DrawObj(0)

    End Sub


    ''' <summary>
    ''' Replaces the current model with a chosen XML or DXF file, and remembers that file's folder
    ''' for the next dialog.
    ''' </summary>
    Private Sub BT_load_Click(sender As Object, e As RoutedEventArgs) Handles Button_XMLロード.Click

        ' With no lines and no points there is nothing to lose, so the save confirmation is
        ' skipped. The empty branch is what makes that happen.
        If 線2D_arr.Count = 0 And ハンドルポイント管理.ハンドルポイント.Count = 0 Then
        ElseIf ファイル保存確認() = False Then
            Return
        End If

        ' When the remembered folder is the roaming folder, the dialog opens on the desktop
        ' instead.
        If 保存先フォルダー = roamingフォルダー名 Then
            保存先フォルダー = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        End If

        Dim ofd As New OpenFileDialog
        ofd.InitialDirectory = 保存先フォルダー
        ofd.Title = "ぷりスカ３Ｄモデルファイルのロード"
        ofd.Filter = "XMLファイル (*.xml)|*.xml|全てのファイル (*.*)|*.*"
        If ofd.ShowDialog() <> True Then
            Return
        End If

        保存先フォルダー = System.IO.Path.GetDirectoryName(ofd.FileName)

        ' Extensions other than .xml and .dxf load nothing, but the folder is still remembered and
        ' the view button is still disabled.
        Dim 拡張子 As String = IO.Path.GetExtension(ofd.FileName).ToLower
        If 拡張子 = ".xml" Then
            BT_load_Click_xml(ofd.FileName)
        End If
        If 拡張子 = ".dxf" Then
            BT_load_Click_dxf(ofd.FileName)
        End If

        Button_視点ロード.IsEnabled = False
        Button_視点ロード.Opacity = 0.3
    End Sub
    ''' <summary>
    ''' Clears the model, imports the DXF geometry and gives the model a placeholder name and
    ''' comment. If reading fails, a message is shown and the method carries on, so the file name is
    ''' recorded and whatever was converted gets drawn.
    ''' </summary>
    Sub BT_load_Click_dxf(fileName As String)

        線2D_arr.Clear()
        ハンドルポイント管理.init()
        モデル名 = "未設定 " & Now.ToShortDateString
        モデルコメント = "DXFファイルからのインポート"
        ' Setting the zoom slider to 0 gives 表示倍率 = 1.3^0 = 1 through slider_zoom_ValueChanged,
        ' unless that handler is suppressed. The camera is then reset.
        slider_zoom.Value = 0
        Button_カメラ位置初期化_Click(Nothing, Nothing)

        Try
            DXF入出力.readDXF(fileName)
            三角形からスカートデーターに()
            ' The vertex-based conversion runs only when a vertex list exists and either it or the
            ' connection-line list has entries.
            If DXF入出力.頂点arr IsNot Nothing AndAlso (DXF入出力.頂点arr.Count > 0 Or DXF入出力.接続線arr.Count > 0) Then
                DXF_VERTEXからスカートデーターに()
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("ファイルの読み込みに失敗しました。" + vbCrLf + fileName)
        End Try

        読み込まれたファイル名 = fileName
        モデルが編集されたか = False

        円形ハンドルポイント管理.init()
        円形ハンドルポイント管理.円形ハンドル追加()
        ハンドル表示サブツール画面.ListBox_refresh()
        組み合わせテストClass.三角形四角形抽出()
        DrawObj(0)

    End Sub
    ''' <summary>
    ''' Clears the model and rebuilds it from the XML file. Name, comment, view, points, lines and
    ''' exclusion polygons are all taken from the file.
    ''' </summary>
    Sub BT_load_Click_xml(fileName As String)

        線2D_arr.Clear()
        ハンドルポイント管理.init()
        表示倍率 = 1
        slider_zoom.Value = 0

        '-------- ファイルの中身を読む
        Dim 保存情報 As ぷりスカ保存用10
        Dim s文字列 As String
        Try
            Dim serializer As New XmlSerializer(GetType(ぷりスカ保存用10))
            Using sr As New StreamReader(fileName, New UTF8Encoding(False))
                保存情報 = CType(serializer.Deserialize(sr), ぷりスカ保存用10)
            End Using

            モデル名 = 保存情報.name
            モデルコメント = 保存情報.content

            listbox_AddItem("モデル名:" & モデル名)
            listbox_AddItem(モデルコメント)

            視点保存情報.セーブ用文字列解析(保存情報.view保存情報)
            glControl_Resize()

            '------- handlepoints ポイントをロード
            '3Dのポイントをロード
            For Each v In 保存情報.po3D
                Dim 新要素 As New ハンドルポイントclass With {.point_3D = v.p3, .type = v.tp, .系統 = v.ch}
                Dim i As Integer = ハンドルポイント管理.追加(新要素)
            Next

            'ロードした線2D情報を線2D_arrに変換
            For Each x In 保存情報.線2D
                ' A line is kept only if its indices fall below the point count. For example, with
                ' 10 points, a line with zix = 10 is dropped. cix is checked only when tp1 is 0,
                ' because other line types do not use cix as a point index.
                If x.tp1 <> 0 OrElse x.cix <= ハンドルポイント管理.ハンドルポイント.Count - 1 Then
                    If (x.qix <= (ハンドルポイント管理.ハンドルポイント.Count - 1)) AndAlso (x.zix <= (ハンドルポイント管理.ハンドルポイント.Count - 1)) Then
                        Dim 新要素 As 線2D_class = New 線2D_class(x.qix, x.cix, x.zix, CType(x.tp1, 線2DType1), CType(x.tp2, 線2DType2))
                        線2D_arr.Add(新要素)
                    End If
                End If
            Next

            '除外多角形
            除外多角形.Clear()
            ' The exclusion polygons are replaced by the file's list rather than added to.
            For Each v In 保存情報.除外多角形
                s文字列 = v
                除外多角形.Add(v)
            Next

        Catch ex As Exception
            ' On failure the method returns after the lists were already cleared and partly
            ' refilled. The file name and the edited flag are not updated.
            System.Windows.Forms.MessageBox.Show("ファイルの読み込みに失敗しました。" + vbCrLf + fileName)
            Return
        End Try

        読み込まれたファイル名 = fileName
        ロード後表示倍率 = 表示倍率
        モデルが編集されたか = False

        円形ハンドルポイント管理.init()
        円形ハンドルポイント管理.円形ハンドル追加()
        ハンドル表示サブツール画面.ListBox_refresh()
        多角形解除画面.SetItemSource()
        組み合わせテストClass.三角形四角形抽出()

        DrawObj(0)

    End Sub
    ''' <summary>
    ''' Rotates the camera left or right. 縦軸で回転 chooses the routine: False uses camera左右回転2, True
    ''' uses camera左右回転.
    ''' </summary>
    Private Sub slider_CamX_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles slider_CamX.ValueChanged
        If Disable_Slider_Cam_ValuechangedAct = True Then Exit Sub

        モデルが編集されたか = True

        If 設定.縦軸で回転 = False Then
            camera左右回転2()
        Else
            camera左右回転()
        End If
        disp_camera位置()
        DrawObj(0)
    End Sub

    ''' <summary>
    ''' Rotates the camera up or down, unless the slider value is being set by code.
    ''' </summary>
    Private Sub slider_CamY_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles slider_CamY.ValueChanged

        If Disable_Slider_Cam_ValuechangedAct = True Then Exit Sub

        モデルが編集されたか = True
        camera上下回転()
        disp_camera位置()
        DrawObj(0)
    End Sub


    ''' <summary>
    ''' A middle-button press starts a possible click and stores the pointer position that
    ''' canvas1_mousePoint holds at that moment.
    ''' </summary>
    Private Sub canvas1_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles canvas1.MouseDown

        If e.ChangedButton = MouseButton.Middle And e.ButtonState = MouseButtonState.Pressed Then
            mouse中ボタン_isDrag = True
            mouse中ボタン_クリック位置 = canvas1_mousePoint
        End If

    End Sub


    Private Sub canvas1_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles canvas1.MouseUp

        ' Cursor is reset on every button release, whatever the mode.
        Me.Cursor = Nothing

        If mouse中ボタン_isDrag = True AndAlso プログラム動作モード = Enumプログラム動作モード._Default Then
            IsSpaceKeyPushed = False
            mouse中ボタン_isDrag = False
            Dim 単位移動量x As Integer
            Dim 単位移動量y As Integer
            ' A release within 2 pixels of the press on both axes counts as a click, which
            ' re-centres the view on the clicked spot. For example, on an 800×600 canvas a click
            ' at (500,200) sets pan2D to (100,-100).
            If Math.Abs(canvas1_mousePoint.X - mouse中ボタン_クリック位置.X) < 2 And Math.Abs(canvas1_mousePoint.Y - mouse中ボタン_クリック位置.Y) < 2 Then
                単位移動量x = canvas1_mousePoint.X - canvas1.ActualWidth / 2
                単位移動量y = canvas1_mousePoint.Y - canvas1.ActualHeight / 2
                pan2D = New Point(単位移動量x, 単位移動量y)

                モデルが編集されたか = True
                DrawObj(0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rearranges the bottom sliders. This runs only when the canvas height is at least 1, meaning
    ''' layout has happened.
    ''' </summary>
    Sub 隠しモード処理()
        Dim h = CType(canvas1.ActualHeight(), Integer)
        Dim m As Thickness

        If h >= 1 Then
            ' Coordinate-change mode shows the X/Y/Z sliders and raises the three view rows by 58
            ' (for example 109 instead of 51). It also makes the vertical slider 40 shorter (h-140
            ' instead of h-100).
            If 設定.モデル座標変更モード Then
                slider_X変更.Visibility = Visibility.Visible
                slider_Y変更.Visibility = Visibility.Visible
                slider_Z変更.Visibility = Visibility.Visible
                LB_X変更.Visibility = Visibility.Visible
                LB_Y変更.Visibility = Visibility.Visible
                LB_Z変更.Visibility = Visibility.Visible
                m = LB_揺さぶり回転.Margin
                m.Bottom = canvas1.Margin.Bottom() + 109
                LB_揺さぶり回転.Margin = m

                m = LB_ズーム.Margin
                m.Bottom = canvas1.Margin.Bottom() + 89
                LB_ズーム.Margin = m

                m = LB_視点Y回転.Margin
                m.Bottom = canvas1.Margin.Bottom() + 68
                LB_視点Y回転.Margin = m

                m = slider_揺さぶり回転.Margin
                m.Bottom = canvas1.Margin.Bottom() + 109
                slider_揺さぶり回転.Margin = m

                m = slider_zoom.Margin
                m.Bottom = canvas1.Margin.Bottom() + 89
                slider_zoom.Margin = m

                m = slider_CamX.Margin
                m.Bottom = canvas1.Margin.Bottom() + 68
                slider_CamX.Margin = m

                Set_Sli1Y_margin(h - 140, 10)

            Else
                slider_X変更.Visibility = Visibility.Hidden
                slider_Y変更.Visibility = Visibility.Hidden
                slider_Z変更.Visibility = Visibility.Hidden
                LB_X変更.Visibility = Visibility.Hidden
                LB_Y変更.Visibility = Visibility.Hidden
                LB_Z変更.Visibility = Visibility.Hidden

                m = LB_揺さぶり回転.Margin
                m.Bottom = canvas1.Margin.Bottom() + 51
                LB_揺さぶり回転.Margin = m

                m = LB_ズーム.Margin
                m.Bottom = canvas1.Margin.Bottom() + 31
                LB_ズーム.Margin = m

                m = LB_視点Y回転.Margin
                m.Bottom = canvas1.Margin.Bottom() + 10
                LB_視点Y回転.Margin = m

                m = slider_揺さぶり回転.Margin
                m.Bottom = canvas1.Margin.Bottom() + 51
                slider_揺さぶり回転.Margin = m

                m = slider_zoom.Margin
                m.Bottom = canvas1.Margin.Bottom() + 31
                slider_zoom.Margin = m

                m = slider_CamX.Margin
                m.Bottom = canvas1.Margin.Bottom() + 10
                slider_CamX.Margin = m

                Set_Sli1Y_margin(h - 100, -25)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the vertical camera slider's height to y and places it 25 left of the canvas's right
    ''' edge, with bottom offset b. For example, with a canvas left margin of 10 and width 800, its
    ''' left margin is 785.
    ''' </summary>
    Sub Set_Sli1Y_margin(y As Integer, b As Integer)

        slider_CamY.Height = y
        Dim m = slider_CamY.Margin()
        m.Left = canvas1.Margin.Left() + canvas1.ActualWidth - 30 + 5
        m.Bottom = canvas1.Margin.Bottom() + b
        slider_CamY.Margin = m
    End Sub


    ''' <summary>
    ''' Toggles the SVG settings panel. Hiding also clears its Is画面表示 flag, and showing goes through
    ''' SetVisible.
    ''' </summary>
    Private Sub BT_SVG_Click(sender As Object, e As RoutedEventArgs) Handles Button_セーブSVG.Click

        If SVG設定画面.Visibility = Visibility.Visible Then
            SVG設定画面.Visibility = Visibility.Hidden
            SVG設定画面.Is画面表示 = False
        Else
            SVG設定画面.SetVisible()
        End If

    End Sub

    ''' <summary>
    ''' Returns 終点 + h·(始点 − 終点), so h = 0 gives 終点 and h = 1 gives 始点. For example, 始点 (0,0), 終点
    ''' (8,4) and h = 0.25 give (6,3). The result is rounded to the integers of
    ''' System.Drawing.Point.
    ''' </summary>
    Function get分割点(始点 As Point, 終点 As Point, h As Single) As Point
        Dim v As Vector = Vector.Multiply(New Vector(始点.X - 終点.X, 始点.Y - 終点.Y), h)

        Dim 分割点 As New Point(終点.X + v.X, 終点.Y + v.Y)
        Return 分割点
    End Function
    ''' <summary>
    ''' Formats with at most three decimals and drops trailing zeros: 2.34567 gives "2.346" and 1.5
    ''' gives "1.5".
    ''' </summary>
    Function ConvTo小数点３桁(si As Single) As String
        Return String.Format("{0:0.###}", si)
    End Function

    ''' <summary>
    ''' The tooltip is updated even while the handler is suppressed. 表示倍率 = 1.3^−value, so 2 gives
    ''' about 0.592 and −1 gives 1.3.
    ''' </summary>
    Private Sub slider_zoom_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles slider_zoom.ValueChanged
        Dim si As Single

        Dim m = slider_zoom.Value
        slider_zoom.ToolTip = slider_zoom.Value.ToString

        If Disable_slider_zoom_ValueChanged Then
            Exit Sub
        End If

        モデルが編集されたか = True
        si = m
        表示倍率 = Math.Pow(1.3F, -si)

        ' The camera is repositioned from the look-at point Camera_view方向, along the direction
        ' from that point to the camera, by ズーム時距離初期値 × 表示倍率. Only the distance changes, not the
        ' direction.
        Dim v3d = New Point3D(Camera_view方向(0), Camera_view方向(1), Camera_view方向(2))
        Dim v = Vector単位延長化(New Point3D(カメラ位置(0) - v3d.X, カメラ位置(1) - v3d.Y, カメラ位置(2) - v3d.Z))

        カメラ位置(0) = Camera_view方向(0) + v.X * ズーム時距離初期値 * 表示倍率
        カメラ位置(1) = Camera_view方向(1) + v.Y * ズーム時距離初期値 * 表示倍率
        カメラ位置(2) = Camera_view方向(2) + v.Z * ズーム時距離初期値 * 表示倍率

        disp_camera位置()

        ' The view-projection matrix is rebuilt here because DrawObj uses it and the camera has
        ' just moved.
        Mat4_viewProjection = OpenTK.Matrix4.LookAt(カメラ位置(0), カメラ位置(1), カメラ位置(2), Camera_view方向(0), Camera_view方向(1), Camera_view方向(2), 垂直方向ベクトル.X, 垂直方向ベクトル.Y, 垂直方向ベクトル.Z) * projectionMatrix

        DrawObj(0)
    End Sub

    Private Sub slider_原点回転_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles slider_揺さぶり回転.ValueChanged

        If Disable_Slider_Cam_ValuechangedAct Then
            ' The view was set along with the slider, so the next roll counts from this value.
            前回の原点回転角度 = slider_揺さぶり回転.Value
            Return
        End If

        ' Rolls the camera to the slider's current angle.
        Dim v As Single = slider_揺さぶり回転.Value
        camera原点回転(v)


        disp_camera位置()
        DrawObj(0)
    End Sub

    ''' <summary>
    ''' Saving a view enables the load button, which loading or merging a model disables again.
    ''' </summary>
    Private Sub 視点save_Click(sender As Object, e As RoutedEventArgs) Handles Button_視点セーブ.Click

        Button_視点ロード.IsEnabled = True
        Button_視点ロード.Opacity = 1.0

        視点保存情報.save()

    End Sub
    Private Sub 視点load_Click(sender As Object, e As RoutedEventArgs) Handles Button_視点ロード.Click
        視点保存情報.load()
    End Sub
    ''' <summary>
    ''' Loads the saved view only while the button is enabled.
    ''' </summary>
    Private Sub 視点load_Click0(sender As Object, e As RoutedEventArgs) Handles Button_視点ロード.Click

        If Button_視点ロード.IsEnabled Then
            視点保存情報.load()
        End If

    End Sub

    ''' <summary>
    ''' Clears the highlight flag on every line, then redraws.
    ''' </summary>
    Private Sub Button_線選択解除_Click(sender As Object, e As RoutedEventArgs) Handles Button_線選択解除.Click
        For Each l In 線2D_arr
            l.Is線色変化 = False
        Next
        DrawObj(0)
    End Sub

    ''' <summary>
    ''' Hover highlight for the link label, removed again on MouseLeave.
    ''' </summary>
    Private Sub LB_url_MouseEnter(sender As Object, e As MouseEventArgs) Handles LB_url.MouseEnter
        LB_url.Background = Brushes.LightYellow
    End Sub

    Private Sub LB_url_MouseLeave(sender As Object, e As MouseEventArgs) Handles LB_url.MouseLeave
        LB_url.Background = Brushes.Transparent
    End Sub

    Private Sub Button_ハンドル表示_Click(sender As Object, e As RoutedEventArgs) Handles Button_ハンドル表示.Click
        設定.ハンドル表示ONOFF = Not 設定.ハンドル表示ONOFF
        If 設定.ハンドル表示ONOFF Then
            Button_ハンドル表示.Opacity = 1.0
        Else
            Button_ハンドル表示.Opacity = 0.3
        End If
        DrawObj(0)
    End Sub

    Private Sub Button_ポイント表示_Click(sender As Object, e As RoutedEventArgs) Handles Button_ポイント表示.Click
        設定.全ポイント表示ONOFF = Not 設定.全ポイント表示ONOFF
        If 設定.全ポイント表示ONOFF Then
            Button_ポイント表示.Opacity = 1.0
        Else
            Button_ポイント表示.Opacity = 0.3
        End If
        DrawObj(0)
    End Sub

    ''' <summary>
    ''' This button is inverted compared with the other toggles: it is dimmed while 陰線表示ONOFF is
    ''' True.
    ''' </summary>
    Private Sub Button_陰線表示_Click(sender As Object, e As RoutedEventArgs) Handles Button_陰線表示.Click
        設定.陰線表示ONOFF = Not 設定.陰線表示ONOFF
        If 設定.陰線表示ONOFF = True Then
            Button_陰線表示.Opacity = 0.3
        Else
            Button_陰線表示.Opacity = 1.0
        End If

        DrawObj(0)
    End Sub

    Private Sub Button_ベジエ制御点表示_Click(sender As Object, e As RoutedEventArgs) Handles Button_ベジエ制御点表示.Click
        設定.ベジエ制御点表示ONOFF = Not 設定.ベジエ制御点表示ONOFF
        If 設定.ベジエ制御点表示ONOFF Then
            Button_ベジエ制御点表示.Opacity = 1.0
        Else
            Button_ベジエ制御点表示.Opacity = 0.3
        End If
        DrawObj(0)
    End Sub

    Private Sub Button_座標軸表示_Click(sender As Object, e As RoutedEventArgs) Handles Button_座標軸表示.Click
        設定.座標軸表示ONOFF = Not 設定.座標軸表示ONOFF
        If 設定.座標軸表示ONOFF Then
            Button_座標軸表示.Opacity = 1.0
        Else
            Button_座標軸表示.Opacity = 0.3
        End If
        DrawObj(0)
    End Sub

    Private Sub Button_補助線表示_Click(sender As Object, e As RoutedEventArgs) Handles Button_補助線表示.Click
        設定.補助線表示ONOFF = Not 設定.補助線表示ONOFF
        If 設定.補助線表示ONOFF Then
            Button_補助線表示.Opacity = 1.0
        Else
            Button_補助線表示.Opacity = 0.3
        End If
        DrawObj(0)
    End Sub

    ''' <summary>
    ''' No redraw is needed, because the setting only decides which routine later CamX slider moves
    ''' use.
    ''' </summary>
    Private Sub Button_縦軸で回転_Click(sender As Object, e As RoutedEventArgs) Handles Button_縦軸で回転.Click
        設定.縦軸で回転 = Not 設定.縦軸で回転
        If 設定.縦軸で回転 Then
            Button_縦軸で回転.Opacity = 1.0
        Else
            Button_縦軸で回転.Opacity = 0.3
        End If

    End Sub

    ''' <summary>
    ''' Empties the model without asking to save and clears the file name and the edited flag. モデル名
    ''' and モデルコメント are left as they were.
    ''' </summary>
    Private Sub Menu_Close()

        線2D_arr.Clear()
        ハンドルポイント管理.init()

        円形ハンドルポイント管理.init()
        読み込まれたファイル名 = ""
        モデルが編集されたか = False

        DrawObj(0)

    End Sub
    ''' <summary>
    ''' Copies model, search-result and canvas state into locals, then calls Debugger.Break so they
    ''' can be inspected. Nothing is changed.
    ''' </summary>
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Dim l = 線2D_arr
        Dim p = ハンドルポイント管理.ハンドルポイント
        Dim t = 組み合わせテストClass.探索結果＿三角形
        Dim tstr = 組み合わせテストClass.探索結果＿三角形str
        Dim t2 = 組み合わせテストClass.探索結果＿四角形
        Dim t2str = 組み合わせテストClass.探索結果＿四角形str
        Dim lips = 組み合わせテストClass.探索結果＿lips
        Dim 除外 = 除外多角形
        Dim mo3D_str = DrawObj_New.mouseOver三角形
        Dim zIndex = DrawObj_New.ZIndexObj_直線
        Dim 構成要素 = 組み合わせテストClass.多角形構成要素
        Dim c = canvas1.Children()
        Dim pp = DrawObj_New.path表示用多角形
        Dim menu = canvas1.ContextMenu()
        Dim シ = SVG設定画面.ZIndexObj_直線_SVG
        Dim mar = canvas1.Margin
        Dim hei = canvas1.ActualHeight
        Dim ch1 = grid1.Children
        Dim mo = モデルが編集されたか

        Debugger.Break()
    End Sub

    ''' <summary>
    ''' Closing goes through the window's normal Close path.
    ''' </summary>
    Private Sub Button_終了_Click(sender As Object, e As RoutedEventArgs) Handles Button終了.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Empties the message list box, including the model name and comment lines added on load.
    ''' </summary>
    Private Sub BT1_LB_Clear_Click(sender As Object, e As RoutedEventArgs) Handles ButtonLBClear.Click
        ListBox1.Items.Clear()
    End Sub

End Class
