' Edits the application settings held in 設定. On load, each setting is copied into checkboxes,
' sliders, three color swatches and two ブロック選択コントロール level pickers. OK writes them back and then
' makes MainW re-layout and redraw. Opacity and button size are stored as numbers but edited as
' levels 1 to 5, so load buckets each number into a level and OK maps the level back to a fixed
' value. Swatch clicks and Default change only the controls, except that the BO_1 swatch also
' writes a setting at once.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class options1

    Private _ブロックctrl_ボタンの大きさ As New ブロック選択コントロール(3, "ボタン(正方形)の大きさ")
    Private _ブロックctrl_塗りつぶしOpacity As New ブロック選択コントロール(3, "多角形塗りつぶしの不透明度")

    Public Property ブロックctrl_ボタンの大きさ As ブロック選択コントロール
        Set(value As ブロック選択コントロール)
            _ブロックctrl_ボタンの大きさ = value
        End Set
        Get
            Return _ブロックctrl_ボタンの大きさ
        End Get
    End Property

    Public Property ブロックctrl_塗りつぶしOpacity As ブロック選択コントロール
        Set(value As ブロック選択コントロール)
            _ブロックctrl_塗りつぶしOpacity = value
        End Set
        Get
            Return _ブロックctrl_塗りつぶしOpacity
        End Get
    End Property

    Private Sub BT_close_Click(sender As Object, e As RoutedEventArgs) Handles BT_close.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Copies the System.Drawing channels from the Windows Forms dialog into a WPF Color. Only the
    ''' swatch and its tooltip change here; 設定.Canvas背景色 gets the value when OK runs.
    ''' </summary>
    Private Sub BO_0_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles BO_0.MouseLeftButtonUp

        Dim cdg As New System.Windows.Forms.ColorDialog()

        If cdg.ShowDialog() = Windows.Forms.DialogResult.OK Then

            BO_0.Background = New SolidColorBrush(System.Windows.Media.Color.FromArgb(cdg.Color.A, cdg.Color.R, cdg.Color.G, cdg.Color.B))
            BO_0.ToolTip = get色名16進数(BO_0.Background)
        End If

    End Sub
    Private Sub BO_1_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles BO_1.MouseLeftButtonUp

        Dim cdg As New System.Windows.Forms.ColorDialog()

        If cdg.ShowDialog() = Windows.Forms.DialogResult.OK Then

            ' Unlike the other two swatches, this also writes 設定.SVG表示_色 immediately, so the
            ' change stays even if the window is closed without OK.
            BO_1.Background = New SolidColorBrush(System.Windows.Media.Color.FromArgb(cdg.Color.A, cdg.Color.R, cdg.Color.G, cdg.Color.B))

            設定.SVG表示_色 = BO_1.Background

            BO_1.ToolTip = get色名16進数(BO_1.Background)
        End If

    End Sub
    Private Sub BO_2_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles BO_2.MouseLeftButtonUp

        Dim cdg As New System.Windows.Forms.ColorDialog()

        If cdg.ShowDialog() = Windows.Forms.DialogResult.OK Then

            BO_2.Background = New SolidColorBrush(System.Windows.Media.Color.FromArgb(cdg.Color.A, cdg.Color.R, cdg.Color.G, cdg.Color.B))

            BO_2.ToolTip = get色名16進数(BO_2.Background)

        End If

    End Sub
    Private Async Sub options1_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded


        Me.checkBox_マウスホイール向き反転.IsChecked = 設定.マウスホイール向き反転
        Me.checkBox_三角形選択.IsChecked = 設定.開発用checkBox_三角形選択
        Me.checkBox_モデル座標変更モード.IsChecked = 設定.モデル座標変更モード
        Me.checkbox_制御点表示M.IsChecked = 設定.制御点表示McheckBox

        Dim 塗りつぶした多角形の不透明度 As Single = 設定.多角形塗りつぶしOpacity

        ' Buckets the stored opacity into a level. For example, 0.25 fails the < 0.2F test, passes
        ' < 0.3F and becomes level 2. OK then stores level 2 as 0.2, so values between steps are
        ' rounded down to a step.
        If 塗りつぶした多角形の不透明度 < 0.2F Then
            ブロックctrl_塗りつぶしOpacity.Setvalue(1)
        ElseIf 塗りつぶした多角形の不透明度 < 0.3F Then
            ブロックctrl_塗りつぶしOpacity.Setvalue(2)
        ElseIf 塗りつぶした多角形の不透明度 < 0.4F Then
            ブロックctrl_塗りつぶしOpacity.Setvalue(3)
        ElseIf 塗りつぶした多角形の不透明度 < 0.5F Then
            ブロックctrl_塗りつぶしOpacity.Setvalue(4)
        Else
            ブロックctrl_塗りつぶしOpacity.Setvalue(5)
        End If

        '-------------
        Dim ボタンの大きさ As Integer = 設定.コマンドボタンサイズ

        ' For example, a stored size of 42 passes < 46 and becomes level 3, which OK saves back as
        ' 45. The saved sizes 35, 40, 45, 50 and 55 each return to their own level.
        If ボタンの大きさ < 36 Then
            ブロックctrl_ボタンの大きさ.Setvalue(1)
        ElseIf ボタンの大きさ < 41 Then
            ブロックctrl_ボタンの大きさ.Setvalue(2)
        ElseIf ボタンの大きさ < 46 Then
            ブロックctrl_ボタンの大きさ.Setvalue(3)
        ElseIf ボタンの大きさ < 51 Then
            ブロックctrl_ボタンの大きさ.Setvalue(4)
        Else
            ブロックctrl_ボタンの大きさ.Setvalue(5)
        End If

        '---------------------------------------
        Me.sli1.Value = 設定.モデル線_表示太さ
        Me.sli2.Value = 設定.補助線_表示太さ


        BO_0.Background = 設定.Canvas背景色
        BO_0.ToolTip = get色名16進数(BO_0.Background)

        BO_1.Background = 設定.モデル線_表示色
        BO_1.ToolTip = get色名16進数(BO_1.Background)

        BO_2.Background = 設定.補助線_表示色
        BO_2.ToolTip = get色名16進数(BO_2.Background)

        '---------

        For i As Integer = glid1_option.Children.Count - 1 To 0 Step -1
            ' The same two picker instances are added again on every load, and WPF rejects adding
            ' an element that is already a child. Stale copies are removed first. The loop runs
            ' backwards so RemoveAt does not shift indices still to be visited.
            If TypeOf glid1_option.Children(i) Is ブロック選択コントロール Then
                glid1_option.Children.RemoveAt(i)
            End If
        Next

        ' Yields so the window can render before the pickers are positioned and added.
        Await Task.Delay(20) '--描画優先

        '-------------------
        ブロックctrl_ボタンの大きさ.HorizontalAlignment = HorizontalAlignment.Right
        ブロックctrl_ボタンの大きさ.VerticalAlignment = VerticalAlignment.Top
        ブロックctrl_ボタンの大きさ.Margin = TextBlock_コマンドボタンサイズ.Margin
        ブロックctrl_ボタンの大きさ.valueを表示()
        ' The margin is borrowed from the matching label, so the right-aligned picker sits on that
        ' label's row.
        glid1_option.Children.Add(ブロックctrl_ボタンの大きさ)

        '-----------------
        ブロックctrl_塗りつぶしOpacity.HorizontalAlignment = HorizontalAlignment.Right
        ブロックctrl_塗りつぶしOpacity.VerticalAlignment = VerticalAlignment.Top
        ブロックctrl_塗りつぶしOpacity.Margin = TextBlock_多角形塗りつぶし.Margin
        ブロックctrl_塗りつぶしOpacity.valueを表示()
        glid1_option.Children.Add(ブロックctrl_塗りつぶしOpacity)

    End Sub

    ''' <summary>
    ''' Resets the controls only; 設定 stays unchanged until OK. Level 3 corresponds to opacity 0.3
    ''' and button size 45 when saved.
    ''' </summary>
    Private Async Sub BT_デフォルト_Click(sender As Object, e As RoutedEventArgs) Handles BT_デフォルト.Click

        Me.checkBox_マウスホイール向き反転.IsChecked = False
        Me.checkBox_三角形選択.IsChecked = False
        Me.checkBox_モデル座標変更モード.IsChecked = False
        Me.checkbox_制御点表示M.IsChecked = False

        ブロックctrl_塗りつぶしOpacity.Setvalue(3)
        ブロックctrl_塗りつぶしOpacity.valueを表示()

        ブロックctrl_ボタンの大きさ.Setvalue(3)
        ブロックctrl_ボタンの大きさ.valueを表示()

        Me.sli1.Value = 2
        Me.sli2.Value = 2

        BO_0.Background = 設定.constCanvas背景色
        BO_0.ToolTip = get色名16進数(BO_0.Background)

        BO_1.Background = 設定.constモデル線_表示色
        BO_1.ToolTip = get色名16進数(BO_1.Background)

        BO_2.Background = 設定.const補助線_表示色
        BO_2.ToolTip = get色名16進数(BO_2.Background)

        Await Task.Delay(20) '--描画優先

    End Sub

    Private Async Sub BT_OK_Click(sender As Object, e As RoutedEventArgs) Handles BT_OK.Click

        設定.マウスホイール向き反転 = Me.checkBox_マウスホイール向き反転.IsChecked.Value
        設定.開発用checkBox_三角形選択 = Me.checkBox_三角形選択.IsChecked.Value
        設定.モデル座標変更モード = Me.checkBox_モデル座標変更モード.IsChecked.Value
        設定.制御点表示McheckBox = Me.checkbox_制御点表示M.IsChecked.Value

        ' Any level outside 1 to 4 falls to Case Else and gives 0.55.
        Select Case Me.ブロックctrl_塗りつぶしOpacity.value
            Case 1
                設定.多角形塗りつぶしOpacity = 0
            Case 2
                設定.多角形塗りつぶしOpacity = 0.2
            Case 3
                設定.多角形塗りつぶしOpacity = 0.3
            Case 4
                設定.多角形塗りつぶしOpacity = 0.4
            Case Else
                設定.多角形塗りつぶしOpacity = 0.55
        End Select

        Select Case Me.ブロックctrl_ボタンの大きさ.value
            Case 1
                設定.コマンドボタンサイズ = 35
            Case 2
                設定.コマンドボタンサイズ = 40
            Case 3
                設定.コマンドボタンサイズ = 45
            Case 4
                設定.コマンドボタンサイズ = 50
            Case Else
                設定.コマンドボタンサイズ = 55
        End Select

        ' Caps the button size by main window width, and only the first matching branch applies.
        ' For example, at width 1100 with size 55, the first test fails and the second caps the
        ' size to 45.
        If MainW.ActualWidth <= 1035 And 設定.コマンドボタンサイズ > 40 Then
            設定.コマンドボタンサイズ = 40
        ElseIf MainW.ActualWidth <= 1150 And 設定.コマンドボタンサイズ > 45 Then
            設定.コマンドボタンサイズ = 45
        ElseIf MainW.ActualWidth <= 1245 And 設定.コマンドボタンサイズ > 50 Then
            設定.コマンドボタンサイズ = 50
        ElseIf MainW.ActualWidth <= 1360 And 設定.コマンドボタンサイズ > 55 Then
            設定.コマンドボタンサイズ = 55
        End If


        Dim i As Integer

        ' Line widths are read from TB1 and TB2 rather than from the sliders. Text that is not an
        ' integer, or is outside the slider's range, focuses the box and leaves the handler.
        ' Colors and the main window refresh are then skipped, but settings assigned above are
        ' already stored.
        If Integer.TryParse(Me.TB1.Text, i) Then
            If i < Me.sli1.Minimum Or i > Me.sli1.Maximum Then
                Me.TB1.Focus()
                Exit Sub
            End If
            設定.モデル線_表示太さ = i
        Else
            Me.TB1.Focus()
            Exit Sub
        End If

        If Integer.TryParse(Me.TB2.Text, i) Then
            If i < Me.sli2.Minimum Or i > Me.sli2.Maximum Then
                Me.TB2.Focus()
                Exit Sub
            End If
            設定.補助線_表示太さ = i
        Else
            Me.TB2.Focus()
            Exit Sub
        End If

        設定.Canvas背景色 = BO_0.Background
        ' The canvas background is applied directly as well as being saved in 設定.
        MainW.canvas1.Background = BO_0.Background

        設定.モデル線_表示色 = BO_1.Background
        設定.補助線_表示色 = BO_2.Background

        '----------------------

        MainW.Change_Canvas1_Height()

        '--3次元ビューポートは幅と高さを揃える
        Dim canvasWidth As Integer = CInt(MainW.canvas1.ActualWidth)
        ' Sizes are read after Change_Canvas1_Height has run. For example, an 800 by 600 canvas
        ' gives 600, and the viewport's width and height entries both become 600.
        Dim canvasHeight As Integer = CInt(MainW.canvas1.ActualHeight)
        Dim minWidth As Integer

        If canvasWidth < canvasHeight Then
            minWidth = canvasWidth
        Else
            minWidth = canvasHeight
        End If

        Mat4_Viewport(2) = minWidth
        Mat4_Viewport(3) = minWidth

        '----------------------

        MainW.ボタン自動整列()

        MainW.ボタン関連初期化()

        MainW.モードボタン枠線表示()

        MainW.隠しモード処理()

        ' Lets pending layout render before the camera is recomputed and DrawObj(0) redraws.
        Await Task.Delay(50) '--描画優先

        MainW.camera左右回転2()

        MainW.disp_camera位置()
        MainW.DrawObj(0)

        ' The window closes only after every step has run; the early exits above leave it open for
        ' correction.
        Me.Close()

    End Sub
End Class
