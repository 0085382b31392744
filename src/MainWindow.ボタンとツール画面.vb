' Sets up and drives the main window's toolbar: it gives each button in grid1 an image and a hover
' shadow, draws frames behind the buttons, and handles the buttons that switch between the default
' mode and background-image editing. The init routine must be safe to call more than once, so a
' counter lets handlers and extra controls be added only on the first call, while the frames are
' wiped and redrawn each time. Mode frames are tagged with the name "MODE" so they can be replaced
' on their own. Installing a model copies its XML and the image with the same name into the
' roaming folder, then reopens the selection dialog, which char選択画面Init fills by scanning that
' folder with xml情報を読む.
Imports OpenTK
Imports OpenTK.Graphics.OpenGL
Imports System
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text
Imports System.IO.Compression
Imports System.ComponentModel
Imports System.Windows
Imports SysWinForms = System.Windows.Forms
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Shapes
Imports System.Windows.Input
Imports System.Windows.Documents
Imports System.Runtime.InteropServices
Imports WriteableBitmapEx
Imports Microsoft.Win32
Imports Microsoft.VisualBasic
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Media3D
Imports System.Xml.Schema
Imports System.Windows.Controls
Imports System.Windows.Media.Effects

Partial Public Class MainWindow
    Inherits Window

    '### 初期化関連
    Public Sub ボタン関連初期化()
        'DropShadowEffect
        With DropShadowEffect_user1
            ' Shared hover shadow, reapplied on each init; Button_MouseEnter assigns this one
            ' instance to whichever button the mouse enters.
            .BlurRadius = 4
            .RenderingBias = System.Windows.Media.Effects.RenderingBias.Performance
            .ShadowDepth = 3
            .Color = System.Windows.Media.Colors.Blue
            .Opacity = 1
            .Direction = 0
        End With
        Dim box1 = 0
        Dim ix1, iy1 As Integer
        ' Every Border in grid1 is removed first, so repeated calls do not stack frames.
        Call Delete_Border()
        Dim ButtonPath As String
        Dim BR As ImageBrush
        Dim BT1 As Button
        Dim child1, child2w
        Dim i = 0
        For Each child1 In LogicalTreeHelper.GetChildren(grid1)
            If TypeOf child1 Is Button Then
                BT1 = CType(child1, Button)
                i = 0
                ButtonPath = ""
                ' "Button_" is tested before "Button" because every "Button_" name also starts
                ' with "Button"; e.g. "Button_設定" gives "設定.png" and "ButtonAbc" gives "Abc.png".
                ' Replace strips every occurrence, not only the prefix.
                If BT1.Name.StartsWith("Button_") Then
                    i = 1 : ButtonPath = BT1.Name.Replace("Button_", "") + ".png"
                ElseIf BT1.Name.StartsWith("Button") Then
                    i = 2 : ButtonPath = BT1.Name.Replace("Button", "") + ".png"
                End If
                If i > 0 Then
                    ' ZIndex 10 keeps buttons above the frames, which Disp_Border and
                    ' Disp_Border_mode put at -1.
                    Panel.SetZIndex(BT1, 10)
                    ' Handlers are attached only on the first call; later calls would otherwise
                    ' add duplicate handlers to the same buttons.
                    If ボタンイベント登録回数 < 1 Then
                        AddHandler BT1.MouseEnter, AddressOf Me.Button_MouseEnter
                        AddHandler BT1.MouseLeave, AddressOf Me.Button_MouseLeave
                    End If
                    BR = New ImageBrush
                    BR.ImageSource = New BitmapImage(New Uri("pack://application:,,,/Resources/" + ButtonPath))
                    BR.Opacity = 1
                    BT1.Background = BR
                    '枠表示
                    ix1 = CInt(BT1.Margin.Left) : iy1 = CInt(BT1.Margin.Top)
                    ' Buttons anchored bottom-right get no frame, because their margins are not
                    ' top-left offsets.
                    If BT1.HorizontalAlignment = HorizontalAlignment.Right And BT1.VerticalAlignment = VerticalAlignment.Bottom Then
                        '枠なし処理
                    ElseIf BT1.IsEnabled Then
                        ' Mode buttons also get a filled backdrop 5 px larger on each side; e.g. a
                        ' 50x50 button at (100,40) gets a 60x60 backdrop at (95,35).
                        If モードボタン名List.Contains(BT1.Name) Then
                            Call Disp_Border_mode(iy1 - 5, ix1 - 5, CInt(BT1.Width + 10), CInt(BT1.Height + 10))
                        End If
                        Call Disp_Border(iy1, ix1, CInt(BT1.Width), CInt(BT1.Height), Brushes.SlateBlue, 1, "")
                    End If
                End If
            End If
            box1 += 1
        Next
        'Button_ベジエ制御点表示
        Button_ベジエ制御点表示.Opacity = 0.3
        ' Opacity 0.3 is the dimmed "off" look, the same one the background toggle uses.
        Button_縦軸で回転.Opacity = 0.3
        For Each child2w In LogicalTreeHelper.GetChildren(grid1)
            If TypeOf child2w Is Label Then
                Dim label1 As Label = CType(child2w, Label)
                ' Only the label named Label_test1 gets the hand-cursor hover handlers.
                If label1.Name = "Label_test1" AndAlso ボタンイベント登録回数 < 1 Then
                    AddHandler label1.MouseEnter, AddressOf Me.Label_MouseEnter
                    AddHandler label1.MouseLeave, AddressOf Me.Label_MouseLeave
                End If
            End If
        Next
        '掴み距離プルダウン初期化
        If ボタンイベント登録回数 < 1 Then
            ブロックctrl_掴み距離.HorizontalAlignment = Windows.HorizontalAlignment.Right
            ブロックctrl_掴み距離.VerticalAlignment = Windows.VerticalAlignment.Top
            ブロックctrl_掴み距離.Margin = TextBlock_掴み距離.Margin
            ブロックctrl_掴み距離.valueを表示()
            ' Added only once: WPF will not add an element that already has a parent, so a second
            ' Add would fail.
            grid1.Children.Add(ブロックctrl_掴み距離)
            ブロックctrl_ベジエ精度.HorizontalAlignment = Windows.HorizontalAlignment.Right
            ブロックctrl_ベジエ精度.VerticalAlignment = Windows.VerticalAlignment.Top
            ブロックctrl_ベジエ精度.Margin = TextBlock_ベジエ.Margin
            ブロックctrl_ベジエ精度.valueを表示()
            grid1.Children.Add(ブロックctrl_ベジエ精度)
            ' Changing the Bezier control recomputes the subdivision count and redraws.
            AddHandler Me.ブロックctrl_ベジエ精度.ValueChanged,
                Sub(a0 As Object, a1 As EventArgs)
                    Call ベジエ精度変更()
                End Sub
        End If
        ボタンイベント登録回数 = ボタンイベント登録回数 + 1
    End Sub

    Public Sub Change_Canvas1_Height()
        'canvas1 Height
        If GrobalProperties.MainW Is Nothing Then Exit Sub
        ' Assigning a Double to an Integer rounds to even; e.g. a button size of 48 gives 48/3.5 =
        ' 13.71 → 14, then w2 = 24 + 96 + 28 = 148, and that many pixels plus the bottom margin
        ' are taken off the grid height.
        Dim w1 As Integer = CDbl(設定.コマンドボタンサイズ / 3.5)
        Dim w2 As Integer = 24 + 設定.コマンドボタンサイズ * 2 + (w1 * 2)
        GrobalProperties.MainW.canvas1.Height = GrobalProperties.MainW.grid1.ActualHeight - GrobalProperties.MainW.canvas1.Margin.Bottom - w2
    End Sub

    '#### モードボタン操作関連
    ' #### モードボタンナンバー
    Private _モードボタン名List As New List(Of String)
    ''' <summary>
    ''' Names of the buttons that get the BurlyWood mode backdrop during init.
    ''' </summary>
    Public Property モードボタン名List() As List(Of String)
        Get
            Return _モードボタン名List
        End Get
        Set(ByVal value As List(Of String))
            _モードボタン名List = value
        End Set
    End Property

    Public Sub モードボタン枠線表示()
        Dim mybttn1 As Button, c1 As UIElement
        Dim i5 As Integer
        ' Goes backwards so that RemoveAt does not shift elements that have not been checked yet.
        For i5 = Me.grid1.Children.Count - 1 To 0 Step -1
            c1 = Me.grid1.Children(i5)
            If TypeOf c1 Is Border Then
                ' Only frames named "MODE" are removed; ordinary frames and backdrops stay.
                If CType(c1, Border).Name = "MODE" Then
                    Me.grid1.Children.RemoveAt(i5)
                End If
            End If
        Next
        ' GetBTAddress matches on a substring, so the first button whose name contains the mode
        ' word is the one highlighted.
        If プログラム動作モード = Enumプログラム動作モード._Default Then
            mybttn1 = GetBTAddress("デフォルトモード")
        Else
            mybttn1 = GetBTAddress("背景画像モード")
        End If
        If Not mybttn1 Is Nothing Then
            ' A thick HotPink frame named "MODE", so the next call can find and remove it.
            Disp_Border(mybttn1.Margin.Top, mybttn1.Margin.Left, mybttn1.Width, mybttn1.Height, Brushes.HotPink, 3, "MODE")
        End If
    End Sub

    ''' <summary>
    ''' Returns the first direct child button whose name contains the text, or Nothing if none does;
    ''' the caller checks for Nothing.
    ''' </summary>
    Private Function GetBTAddress(name As String) As Button
        Dim child1
        Dim bt1, retBt As Button
        For Each child1 In LogicalTreeHelper.GetChildren(Me.grid1)
            If TypeOf child1 Is Button Then
                bt1 = CType(child1, Button)
                If bt1.Name.Contains(name) Then
                    retBt = bt1
                    Exit For
                End If
            End If
        Next
        Return retBt
    End Function

    ''' <summary>
    ''' Draws a rounded, transparent-filled outline at a grid-relative top-left position; the name
    ''' lets callers find it later ("" for ordinary frames).
    ''' </summary>
    Private Sub Disp_Border(top As Integer, left As Integer, width As Integer, height As Integer, br As Brush, LineWidth As Integer, name As String)
        Dim bdB As New Border
        With bdB
            .BorderBrush = br
            .BorderThickness = New Thickness(LineWidth, LineWidth, LineWidth, LineWidth)
            .Background = Brushes.Transparent
            .Padding = New Thickness(0)
            .CornerRadius = New CornerRadius(7)
            .Margin = New Thickness(left, top, 0, 0)
            .Width = width
            .Height = height
            .Name = name
            .HorizontalAlignment = HorizontalAlignment.Left
            .VerticalAlignment = VerticalAlignment.Top
        End With
        Panel.SetZIndex(bdB, -1) '背面にする
        Me.grid1.Children.Add(bdB)
    End Sub

    ''' <summary>
    ''' Backdrops have no name, so モードボタン枠線表示 leaves them alone and only Delete_Border removes them.
    ''' </summary>
    Private Sub Disp_Border_mode(top As Integer, left As Integer, width As Integer, height As Integer)
        Dim bdB As New Border
        With bdB
            .Background = Brushes.BurlyWood
            .Padding = New Thickness(0)
            .Margin = New Thickness(left, top, 0, 0)
            .Width = width
            .Height = height
            .HorizontalAlignment = HorizontalAlignment.Left
            .VerticalAlignment = VerticalAlignment.Top
        End With
        Panel.SetZIndex(bdB, -1) '背面にする
        Me.grid1.Children.Add(bdB)
    End Sub

    ''' <summary>
    ''' Removes every Border that is a direct child of grid1, including frames, backdrops and mode
    ''' frames; it walks backwards for the same index reason as above.
    ''' </summary>
    Private Sub Delete_Border()
        Dim c As UIElement
        For i2 As Integer = Me.grid1.Children.Count - 1 To 0 Step -1
            c = Me.grid1.Children(i2)
            If TypeOf c Is Border Then
                Dim b1 As Border = CType(c, Border)
                Me.grid1.Children.RemoveAt(i2)
            End If
        Next i2
    End Sub

    #Region "ベジエ線"
    ''' <summary>
    ''' Recalculates the subdivision count before redrawing with DrawObj(0).
    ''' </summary>
    Private Sub ベジエ精度変更()
        Call ベジエ精度変更a()
        Call DrawObj(0)
    End Sub
    Private Sub ベジエ精度変更a()
        ' Maps selections 1–5 to powers of two, e.g. 3 → 8; any other value leaves i1 at 0, and 0
        ' is what gets stored.
        Dim sel1 As Integer = ブロックctrl_ベジエ精度.value
        Dim i1 As Integer
        If sel1 = 1 Then
            i1 = 2
        End If
        If sel1 = 2 Then
            i1 = 4
        End If
        If sel1 = 3 Then
            i1 = 8
        End If
        If sel1 = 4 Then
            i1 = 16
        End If
        If sel1 = 5 Then
            i1 = 32
        End If
        GrobalProperties.ベジエ分割数 = i1
    End Sub
    #End Region

    #Region "ボタン関連"
    Private Sub Button_MouseEnter(sender As Object, e As MouseEventArgs)
        ' sender is bound late; the shared shadow instance is assigned to the hovered button.
        sender.Effect = DropShadowEffect_user1
    End Sub

    Private Sub Button_MouseLeave(sender As Object, e As MouseEventArgs)
        ' Nothing removes the shadow.
        sender.Effect = Nothing
    End Sub

    Private Sub Label_MouseEnter(sender As Object, e As MouseEventArgs)
        Me.Cursor = Cursors.Hand
    End Sub

    Private Sub Label_MouseLeave(sender As Object, e As MouseEventArgs)
        ' Nothing returns the window to its default cursor.
        Me.Cursor = Nothing
    End Sub
    #End Region

    #Region "終了処理"
    ''' <summary>
    ''' Runs the save confirmation; its result is ignored and the close is not cancelled here.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Call ファイル保存確認()
    End Sub

    Private Sub MainWindow_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' Saves settings first, then closes each tool window and releases its reference.
        Call writeREG()
        背景画像TB._close()
        背景画像TB = Nothing
        多角形解除画面._close()
        多角形解除画面 = Nothing
        ハンドル表示サブツール画面._close()
        ハンドル表示サブツール画面 = Nothing
        SVG設定画面._close()
        SVG設定画面 = Nothing
    End Sub
    #End Region

    Private Sub im_init()
        If Not im1 Is Nothing Then
            ' Puts the image at 30% of the canvas size with 40% of its size, i.e. centered; e.g.
            ' on a 1000x500 canvas it goes to (300,150) at 400x200.
            Canvas.SetLeft(im1, canvas1.ActualWidth * 0.3)
            Canvas.SetTop(im1, canvas1.ActualHeight * 0.3)
            im1.Width = canvas1.ActualWidth * 0.4
            im1.Height = canvas1.ActualHeight * 0.4
            ' The adorner carries the resize and move handles for the background image.
            myAdorner1 = New myAdorner(im1)
            Dim myAdornerLayer1 As AdornerLayer = AdornerLayer.GetAdornerLayer(im1)
            myAdornerLayer1.Add(myAdorner1)
            マウスカーソルモード = Enumマウスカーソルモード._Default
            Call Setマウスカーソル()
        End If
    End Sub

    'サイズと位置
    Private Sub Set_Im1サイズ位置()
        ' Takes a snapshot of the image's current position and size into integer fields.
        ix1_left = CInt(Canvas.GetLeft(im1))
        ix1_top = CInt(Canvas.GetTop(im1))
        ix1_width = CInt(im1.Width)
        ix1_height = CInt(im1.Height)
    End Sub

    'マウスカーソル
    Private Sub Setマウスカーソル()
        ' Maps the cursor mode to a resize or move cursor; any other mode shows the arrow.
        Select Case マウスカーソルモード
            Case Enumマウスカーソルモード.左上右下
                Me.Cursor = Cursors.SizeNWSE
            Case Enumマウスカーソルモード.右上左下
                Me.Cursor = Cursors.SizeNESW
            Case Enumマウスカーソルモード.横
                Me.Cursor = Cursors.SizeWE
            Case Enumマウスカーソルモード.縦
                Me.Cursor = Cursors.SizeNS
            Case Enumマウスカーソルモード.移動
                Me.Cursor = Cursors.SizeAll
            Case Else
                Me.Cursor = Cursors.Arrow
        End Select
    End Sub

    'デフォルトモードに戻る
    Friend Sub Button_初期モード_Click1(sender As Object, e As RoutedEventArgs) Handles Button_デフォルトモード.Click
        背景画像TB.Visibility = Windows.Visibility.Hidden
        ' Handles are removed before leaving background editing.
        myAdorner1.ハンドルポイント削除()
        プログラム動作モード = Enumプログラム動作モード._Default
        ' Re-enables the camera and transform sliders that background mode disables.
        slider_zoom.IsEnabled = True
        slider_揺さぶり回転.IsEnabled = True
        slider_CamX.IsEnabled = True
        slider_CamY.IsEnabled = True
        slider_X変更.IsEnabled = True
        slider_Y変更.IsEnabled = True
        slider_Z変更.IsEnabled = True
    End Sub

    '背景画像ONOFF
    Private Sub Button_背景画像ONOFF_Click(sender As Object, e As RoutedEventArgs) Handles Button_背景画像表示切替.Click
        設定.背景表示ONOFF = Not 設定.背景表示ONOFF
        ' Toggles visibility; when shown again, handles return only while background editing is
        ' the active mode.
        If 設定.背景表示ONOFF = False Then
            Button_背景画像表示切替.Opacity = 0.3
            im1.Visibility = Windows.Visibility.Hidden
            myAdorner1.ハンドルポイント削除()
        Else
            Button_背景画像表示切替.Opacity = 1
            im1.Visibility = Windows.Visibility.Visible
            If プログラム動作モード = Enumプログラム動作モード.背景画像操作 Then
                myAdorner1.ハンドルポイント表示(im1)
            End If
        End If
    End Sub

    '背景画像操作モード
    Private Sub Button_背景画像操作モード_click(sender As Object, e As RoutedEventArgs) Handles Button_背景画像モード.Click
        ' Camera and transform sliders are locked while the background image is being edited.
        slider_zoom.IsEnabled = False
        slider_揺さぶり回転.IsEnabled = False
        slider_CamX.IsEnabled = False
        slider_CamY.IsEnabled = False
        slider_X変更.IsEnabled = False
        slider_Y変更.IsEnabled = False
        slider_Z変更.IsEnabled = False
        背景画像TB.Visibility = Windows.Visibility.Visible
        背景画像TB.Activate()
        プログラム動作モード = Enumプログラム動作モード.背景画像操作
        ' With no registered background file, the file label is cleared and its tooltip says so.
        If 設定.背景画像ファイル名.Trim = "" Then
            背景画像TB.Labelファイル名.Content = ""
            背景画像TB.Labelファイル名.ToolTip = "背景画像は未登録です。"
        End If
        ' Handles appear only when the background is currently shown.
        If 設定.背景表示ONOFF = True Then
            myAdorner1.ハンドルポイント表示(im1)
        End If
    End Sub

    'サブメニュー ハンドル設定
    Private Sub Button_ハンドル設定_Click(sender As Object, e As RoutedEventArgs) Handles Button_ハンドル設定.Click
        ' Works as a toggle: hiding also resets Is画面表示 to 0, and showing goes through SetVisible.
        If ハンドル表示サブツール画面.Visibility = Windows.Visibility.Visible Then
            ハンドル表示サブツール画面.Visibility = Windows.Visibility.Hidden
            ハンドル表示サブツール画面.Is画面表示 = 0
        Else
            ハンドル表示サブツール画面.SetVisible()
        End If
    End Sub

    'ハンドル除去
    Private Sub Button_多角形解除_Click(sender As Object, e As RoutedEventArgs) Handles Button_多角形解除.Click
        ' Same toggle pattern as the handle settings window.
        If 多角形解除画面.Visibility = Windows.Visibility.Visible Then
            多角形解除画面.Visibility = Windows.Visibility.Hidden
            多角形解除画面.Is画面表示 = 0
        Else
            多角形解除画面.SetVisible()
        End If
    End Sub

    ''' <summary>
    ''' The shell opens the roaming model folder.
    ''' </summary>
    Private Sub Button_Charフォルダー開く_Click(sender As Object, e As RoutedEventArgs) Handles Button_モデルフォルダー.Click
        ' フォルダを開く
        System.Diagnostics.Process.Start(roamingフォルダー名)
    End Sub

    ''' <summary>
    ''' Shows the modal about dialog.
    ''' </summary>
    Private Sub Show_著作画面()
        '著作画面表示
        Dim 著作画面 As New screen1
        著作画面.ShowDialog()
    End Sub

    ''' <summary>
    ''' Opens the vendor website in the default browser.
    ''' </summary>
    Private Sub Show_HP()
        System.Diagnostics.Process.Start("https://www.vendor.example")
    End Sub

    ''' <summary>
    ''' Opens the PDF manual in the default handler.
    ''' </summary>
    Private Sub Show_namual()
        System.Diagnostics.Process.Start("https://www.vendor.example/presuka/manual1.pdf")
    End Sub

    'データのロード(新方式 xml)
    Private Sub Button_Char選択_Click(sender As Object, e As RoutedEventArgs) Handles Button_モデル選択.Click
        ' A new dialog is built each time, and the last saved geometry is restored onto it.
        char選択画面 = New char選択
        ' Continues only when ファイル保存確認 returns True.
        If ファイル保存確認() = True Then
            If Not char選択画面size Is Nothing Then
                char選択画面.Left = char選択画面size.Item1
                char選択画面.Top = char選択画面size.Item2
                char選択画面.Width = char選択画面size.Item3
                char選択画面.Height = char選択画面size.Item4
            End If
            ' A nonzero return from init means folder or listing trouble, so the dialog is not
            ' shown.
            If char選択画面Init() > 0 Then
                SysWinForms.MessageBox.Show("処理中にエラーが発生しました。")
            Else
                char選択画面.ShowDialog()
                ' 終了モード 1 means a model was picked; it is loaded, and the viewpoint-load button is
                ' then disabled and dimmed.
                If char選択画面.終了モード = 1 Then
                    Dim sDataName = char選択画面.選択されたDATAファイル名
                    Call BT_load_Click_xml(sDataName)
                    Button_視点ロード.IsEnabled = False 'ロードボタン(保存ボタンは有効)
                    Button_視点ロード.Opacity = 0.3
                End If
            End If
            ' Geometry is recorded even on the error path, so the next open reuses it.
            Dim it1, it2, it3, it4 As Integer
            it1 = char選択画面.Left
            it2 = char選択画面.Top
            it3 = char選択画面.Width
            it4 = char選択画面.Height
            char選択画面size = Tuple.Create(it1, it2, it3, it4)
            char選択画面 = Nothing
        End If
    End Sub

    'オプション
    Private Sub Button_オプション_Click(sender As Object, e As RoutedEventArgs) Handles Button_設定.Click
        オプション画面 = New options1
        ' Restores the options dialog to its last geometry.
        If Not オプション画面size Is Nothing Then
            オプション画面.Left = オプション画面size.Item1
            オプション画面.Top = オプション画面size.Item2
            オプション画面.Width = オプション画面size.Item3
            オプション画面.Height = オプション画面size.Item4
        End If
        オプション画面.ShowDialog()
        ' The Double geometry is rounded to Integer for the saved tuple.
        Dim it1, it2, it3, it4 As Integer
        it1 = オプション画面.Left
        it2 = オプション画面.Top
        it3 = オプション画面.Width
        it4 = オプション画面.Height
        オプション画面size = Tuple.Create(it1, it2, it3, it4)
        オプション画面 = Nothing
    End Sub

    'モデルのインストール(モデルの追加)
    Private Sub B_モデルインストール_Click(sender As Object, e As RoutedEventArgs) Handles Button_モデル追加.Click
        ' Install flow: pick a file, require the matching XML and a maker entry, find the image,
        ' confirm overwrites, copy, then reopen the model chooser.
        Dim ofd1 As New OpenFileDialog()
        Dim fs, file1, file2, fs2, fsTarget1, fsTarget3, fsTarget4 As String
        ofd1.Filter = "XMLファイル (*.xml)|*.xml|全てのファイル (*.*)|*.*"
        ofd1.Title = "モデルのインストール"
        Dim inst1 = ofd1.ShowDialog()
        If inst1 = False Then
            Exit Sub
        End If
        fs = ofd1.FileName
        ' Any chosen file is mapped to the XML with the same name; e.g. D:\models\cat.txt gives
        ' D:\models\cat.xml.
        fs2 = System.IO.Path.GetDirectoryName(fs) + "\" + IO.Path.GetFileNameWithoutExtension(fs)
        fsTarget1 = fs2 + ".xml"
        If Not IO.File.Exists(fsTarget1) Then
            MessageBox.Show("ファイルが見つかりません。" + vbCrLf + fsTarget1)
            Exit Sub
        End If
        'モディファイチェック
        Dim s2 = xml情報を読む(fsTarget1)
        ' An XML with an empty maker tag is refused.
        If s2.Item3.Trim = "" Then
            MessageBox.Show("このぷりスカ３Ｄモデルファイルは改変されています。インストールはできません。")
            Exit Sub
        End If
        ' The first image in the same folder with the same base name is used, in the order the
        ' folder listing returns them.
        Dim files = System.IO.Directory.GetFiles(System.IO.Path.GetDirectoryName(fs), "*", IO.SearchOption.TopDirectoryOnly)
        file2 = ""
        Dim インストール元XMLにのみあり = False
        For Each file1 In files
            Dim extX = IO.Path.GetExtension(file1).ToLower
            ' The extension is lowercased, so file2 is rebuilt with it; e.g. cat.PNG gives fs2 +
            ' ".png".
            If (extX = ".jpg" Or extX = ".png" Or extX = ".bmp" Or extX = ".gif") And IO.Path.GetFileNameWithoutExtension(fs) = IO.Path.GetFileNameWithoutExtension(file1) Then
                file2 = fs2 + extX
                Exit For
            End If
        Next
        If file2 = "" Then
            ' With no image, the user can still install the XML alone; the flag then skips every
            ' image step.
            Dim r3 As MessageBoxResult = MessageBox.Show(String.Format("モデルの画像ファイルが見つかりませんが、取り込みを行いますか?" + vbCrLf + fs2), "", MessageBoxButton.YesNo)
            If r3 = MessageBoxResult.No Then
                Exit Sub
            Else
                インストール元XMLにのみあり = True
            End If
        End If
        ' When no image was found, file2 is empty, so fsTarget4 has no extension, but the XML-only
        ' flag keeps it from being used.
        fsTarget3 = roamingフォルダー名 + "\" + System.IO.Path.GetFileNameWithoutExtension(fs) + ".xml"
        fsTarget4 = roamingフォルダー名 + "\" + System.IO.Path.GetFileNameWithoutExtension(fs) + System.IO.Path.GetExtension(file2)
        ' Collects the target paths that already exist so the user can confirm the overwrite once.
        Dim 上書きファイルが存在する As String = ""
        If System.IO.File.Exists(fsTarget3) = True Then
            上書きファイルが存在する += fsTarget3
        End If
        If インストール元XMLにのみあり = False Then
            If System.IO.File.Exists(fsTarget4) = True Then
                If 上書きファイルが存在する <> "" Then 上書きファイルが存在する += vbCrLf
                上書きファイルが存在する += fsTarget4
            End If
        End If
        If 上書きファイルが存在する = "" Then
        Else
            Dim r3 As MessageBoxResult = MessageBox.Show(String.Format("インストール済みのファイルが上書きされます。よろしいですか？" + vbCrLf + 上書きファイルが存在する), "", MessageBoxButton.YesNo)
            If r3 = MessageBoxResult.No Then
                Exit Sub
            End If
        End If
        Try
            ' Copies overwrite existing files; a failure in either copy shows one message and
            ' stops.
            IO.File.Copy(fsTarget1, fsTarget3, True)
            If インストール元XMLにのみあり = False Then
                IO.File.Copy(file2, fsTarget4, True)
            End If
        Catch ex As Exception
            MessageBox.Show("ファイルのコピー時に障害が発生しました。")
            Exit Sub
        End Try
        上書きファイルが存在する = vbCrLf + fsTarget3
        If インストール元XMLにのみあり = False Then
            上書きファイルが存在する += vbCrLf + fsTarget4
        End If
        MessageBox.Show("ファイルが正常にインストールされました。" + 上書きファイルが存在する)
        ' Reopens the chooser so the new model can be picked right away.
        Call Button_Char選択_Click(Nothing, Nothing)
    End Sub

    'メモリ上にデータをロード
    Private Function char選択画面Init() As Integer '戻り値:0=正常終了/<>0:エラー発生
        ' Returns 0 on success and 1 when the folder is missing or empty.
        Dim fs1, fs1Ext, fs1ext1 As String
        Dim fileArray(1) As String
        Dim lstDXF1 As New List(Of String)
        Dim lstXML1 As New List(Of String)
        Dim Tp As Tuple(Of String, String, String)
        Dim lst1 As New List(Of String)
        If System.IO.Directory.Exists(roamingフォルダー名) = False Then
            SysWinForms.MessageBox.Show("ぷりスカシステムフォルダーがありません。")
            Return 1
        End If
        'ロード
        Dim files = System.IO.Directory.GetFiles(roamingフォルダー名, "*", IO.SearchOption.AllDirectories)
        If files.Count < 1 Then
            'エラーorロード0件（ファイルが存在しない）
            Return 1
        End If
        '並べ替え(ファイルのみ)
        Dim i45 As Integer = 0
        For Each fs1 In files
            fs1Ext = IO.Path.GetExtension(fs1).ToLower()
            fs1ext1 = IO.Path.GetFileName(fs1)
            ' The startup file is left out of the model list.
            If fs1Ext = ".xml" AndAlso fs1ext1 <> constスタートアップファイル名 Then
                lstXML1.Add(fs1)
            End If
            ' Despite its name, lstDXF1 holds image files.
            If fs1Ext = ".jpg" Or fs1Ext = ".png" Or fs1Ext = ".bmp" Or fs1Ext = ".gif" Then
                lstDXF1.Add(fs1)
            End If
        Next
        Dim fs10, fs21 As String
        For Each fs2 In lstXML1
            'xmlファイル名
            fs10 = IO.Path.GetFileNameWithoutExtension(fs2)
            fs1ext1 = IO.Path.GetFileName(fs2)
            fs21 = IO.Path.GetDirectoryName(fs2)
            ' These placeholders only matter for files with a maker entry, and those always
            ' overwrite them, so files without a maker are skipped entirely.
            fileArray(0) = "名前が定義されていません。"
            fileArray(1) = "---"
            Tp = xml情報を読む(fs2)
            If Tp.Item3 <> "" Then
                fileArray(0) = Tp.Item1
                fileArray(1) = Tp.Item2
                Dim fsJpg As String = "" '(画像ファイル)
                For Each fs1 In lstDXF1
                    ' The image must have both the same base name and the same folder as the XML.
                    If IO.Path.GetFileNameWithoutExtension(fs1) = fs10 And IO.Path.GetDirectoryName(fs1) = fs21 Then
                        fsJpg = fs1
                        Exit For
                    End If
                Next
                ' i45 is both the item index and the count of listed models.
                Dim lbi_user As ListBoxItem_User2 = New ListBoxItem_User2(char選択画面.listbox1, i45, fileArray(0), fileArray(1), fsJpg, fs2, fs1ext1)
                char選択画面.listbox1.Items.Add(lbi_user)
                i45 += 1
            End If
        Next
        ' The "#" format prints nothing for 0, so an empty list shows a blank count; 3 models
        ' shows 3.
        char選択画面.Title = char選択画面.Title初期値 + String.Format("登録数：{0:#}", i45)
        Call char選択画面.char選択後処理()
        Return 0
    End Function

    ''' <summary>
    ''' Scans the text line by line instead of parsing XML: a tag counts only when its opening and
    ''' closing tags sit on one trimmed line, and a later match overwrites an earlier one. The
    ''' result is (name, content, maker).
    ''' </summary>
    Private Function xml情報を読む(fs As String) As Tuple(Of String, String, String)
        Dim str1 = ""
        Dim str2 = ""
        Dim str3 = "" 'maker
        Dim line1 As String
        Dim u As Integer
        u = 0
        Dim enc As Encoding = System.Text.Encoding.UTF8
        Dim _sr As New IO.StreamReader(fs, enc)
        Do Until _sr.Peek = -1
            line1 = _sr.ReadLine.Trim
            If line1.StartsWith("<maker>") And line1.EndsWith("</maker>") Then
                line1 = line1.Substring("<maker>".Length)
                line1 = line1.Substring(0, line1.Length - "</maker>".Length)
                str3 = line1
            End If
            If line1.StartsWith("<name>") And line1.EndsWith("</name>") Then
                line1 = line1.Substring("<name>".Length)
                line1 = line1.Substring(0, line1.Length - "</name>".Length)
                str1 = line1
            End If
            If line1.StartsWith("<content>") And line1.EndsWith("</content>") Then
                line1 = line1.Substring("<content>".Length)
                line1 = line1.Substring(0, line1.Length - "</content>".Length)
                str2 = line1
            End If
            u += 1
            ' The check runs after each line, so at most 13 lines are read.
            If u > 12 Then Exit Do
        Loop
        _sr.Close()
        Return Tuple.Create(str1, str2, str3)
    End Function

    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when it is shorter; e.g. ("abcdef",
    ''' 2) gives "ef".
    ''' </summary>
    Public Shared Function Right(stTarget As String, iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(stTarget.Length - iLength)
        Else
            Return stTarget
        End If
    End Function
End Class
