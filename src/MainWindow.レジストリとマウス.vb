' Loads and saves the main window's layout, its tool windows and its display settings under one
' per-user registry key, and handles mouse input, viewport sizing, path hover highlighting, 2D
' line lookup and axis drawing on canvas1. readREG and writeREG mirror each other by value name,
' so a setting survives a restart only if both use the same name. Booleans are written as CInt
' values and read back with Convert.ToBoolean. Left-button drag state (mouse_isDrag, Drag開始時動作モード,
' cv1posx/cv1posy) is set in canvas1_MouseLeftButtonDown and cleared by me_MouseLeftButtonUp or by
' the timer tick. A click with no drag that finds no lines and no handle points triggers loading.
Imports Microsoft.Win32
Imports System.Windows.Threading
Imports Microsoft.Win32.SafeHandles
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Input


Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Opens the key with CreateSubKey, which also creates it on first run, so every GetValue falls
    ''' back to its default until writeREG has stored values.
    ''' </summary>
    Private Sub readREG()
        Dim c As System.Drawing.Color
        Dim i As Integer
        Dim str As String

        Dim reg1 As RegistryKey = Registry.CurrentUser.CreateSubKey(GrobalProperties.Reg_key)

        ' Top, Left, Width and Height were saved as Doubles, which the registry keeps as text;
        ' assigning to the Integer i converts them back and rounds off fractions.
        i = reg1.GetValue("MainW_top", 0)
        If i >= 0 Then Me.Top = i

        i = reg1.GetValue("MainW_left", 0)
        If i >= 0 Then Me.Left = i

        i = reg1.GetValue("MainW_width", 0)
        ' The default 0 is applied only if MinWidth is 0. Otherwise a missing or out-of-range
        ' value leaves the XAML width as it is; with MaxWidth at Infinity there is no upper limit.
        If i >= Me.MinWidth And i <= Me.MaxWidth Then Me.Width = i

        i = reg1.GetValue("MainW_height", 0)
        If i >= Me.MinHeight And i <= Me.MaxHeight Then Me.Height = i

        ブロックctrl_掴み距離.Setvalue(reg1.GetValue("ブロックctrl_掴み距離", 3))
        ブロックctrl_ベジエ精度.Setvalue(reg1.GetValue("ブロックctrl_ベジエ精度", 3))

        ' Background image placement is applied without range checks; a missing value puts the
        ' image at 0,0 with a size of 100x100.
        Canvas.SetTop(im1, reg1.GetValue("背景画像_top", 0))
        Canvas.SetLeft(im1, reg1.GetValue("背景画像_left", 0))
        im1.Width = reg1.GetValue("背景画像_width", 100)
        im1.Height = reg1.GetValue("背景画像_height", 100)

        Dim fpath As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        保存先フォルダー = reg1.GetValue("保存先フォルダー", fpath)

        背景画像TB.Top = reg1.GetValue("背景画像TB_top", 0)
        背景画像TB.Left = reg1.GetValue("背景画像TB_left", 0)
        背景画像TB.Width = reg1.GetValue("背景画像TB_width", 0)
        背景画像TB.Height = reg1.GetValue("背景画像TB_height", 0)


        ' The tool-window sizes default to 0 and have no guard, unlike the main window's.
        SVG設定画面.Top = reg1.GetValue("SVG設定画面_top", 0)
        SVG設定画面.Left = reg1.GetValue("SVG設定画面_left", 0)
        SVG設定画面.Width = reg1.GetValue("SVG設定画面_width", 0)
        SVG設定画面.Height = reg1.GetValue("SVG設定画面_height", 0)

        多角形解除画面.Top = reg1.GetValue("多角形解除画面_top", 0)
        多角形解除画面.Left = reg1.GetValue("多角形解除画面_left", 0)
        多角形解除画面.Width = reg1.GetValue("多角形解除画面_width", 0)
        多角形解除画面.Height = reg1.GetValue("多角形解除画面_height", 0)

        背景画像TB.sli1.Value = reg1.GetValue("背景画像_opacity", 1.0)
        背景画像TB.cbox縦横比固定.IsChecked = Convert.ToBoolean(reg1.GetValue("背景画像_縦横比固定", 0))

        ハンドル表示サブツール画面.Left = reg1.GetValue("ハンドル表示TB_left", 0)
        ハンドル表示サブツール画面.Top = reg1.GetValue("ハンドル表示TB_top", 0)
        ハンドル表示サブツール画面.Width = reg1.GetValue("ハンドル表示TB_width", 0)
        ハンドル表示サブツール画面.Height = reg1.GetValue("ハンドル表示TB_height", 0)

        ' Scratch values for building the 4-tuples (left, top, width, height) that writeREG later
        ' reads as Item1..Item4.
        Dim L, T, w, h As Integer

        'char選択画面 オプション画面


        If char選択画面size Is Nothing Then
            ' Loaded only while the tuple is still Nothing, so a size already held in memory wins
            ' over the registry. Registry value names ignore case, so "_Left" here matches the
            ' "_left" that writeREG saves.
            L = reg1.GetValue("char選択画面_Left", 0)
            T = reg1.GetValue("char選択画面_top", 0)
            w = reg1.GetValue("char選択画面_width", 150)
            h = reg1.GetValue("char選択画面_height", 500)
            char選択画面size = Tuple.Create(L, T, w, h)
        End If
        ' Same once-only load as for char選択画面size, with a default size of 150x500.
        If オプション画面size Is Nothing Then
            L = reg1.GetValue("オプション画面_left", 0)
            T = reg1.GetValue("オプション画面_top", 0)
            w = reg1.GetValue("オプション画面_width", 150)
            h = reg1.GetValue("オプション画面_height", 500)
            オプション画面size = Tuple.Create(L, T, w, h)
        End If

        設定.陰線表示ONOFF = Convert.ToBoolean(reg1.GetValue("陰線表示ONOFF", 1))
        設定.ハンドル表示ONOFF = Convert.ToBoolean(reg1.GetValue("ハンドル表示ONOFF", 1))
        設定.ベジエ制御点表示ONOFF = Convert.ToBoolean(reg1.GetValue("ベジエ制御点表示ONOFF", 0))
        設定.全ポイント表示ONOFF = Convert.ToBoolean(reg1.GetValue("全ポイント表示ONOFF", 1))
        設定.座標軸表示ONOFF = Convert.ToBoolean(reg1.GetValue("座標軸表示ONOFF", 1))
        設定.補助線表示ONOFF = Convert.ToBoolean(reg1.GetValue("補助線表示ONOFF", 1))
        設定.縦軸で回転 = Convert.ToBoolean(reg1.GetValue("縦軸で回転", 0))
        設定.制御点表示McheckBox = Convert.ToBoolean(reg1.GetValue("制御点表示McheckBox", 0))
        設定.開発用checkBox_三角形選択 = Convert.ToBoolean(reg1.GetValue("開発用checkBox_三角形選択", 0))
        設定.モデル座標変更モード = Convert.ToBoolean(reg1.GetValue("モデル座標変更モード", 0))

        設定.コマンドボタン整列情報1 = reg1.GetValue("コマンドボタン整列情報1", "*5,BO,1,0,BO,13,10,BO,18,20,BO,BO,22,12,11,3,SP,6,24")
        設定.コマンドボタン整列情報2 = reg1.GetValue("コマンドボタン整列情報2", "*25,BO,2,4,BO,14,SP,BO,17,19,BO,BO,26,15,9,7,27,16,23,8,21")


        設定.背景画像ファイル名 = reg1.GetValue("背景画像ファイル名", "")
        ' A remembered background file that no longer exists is dropped; File.Exists("") is False,
        ' so an empty name stays empty.
        If System.IO.File.Exists(設定.背景画像ファイル名) = False Then 設定.背景画像ファイル名 = ""
        設定.背景表示ONOFF = Convert.ToBoolean(reg1.GetValue("背景表示ONOFF", 1))
        設定.多角形塗りつぶしOpacity = reg1.GetValue("多角形塗りつぶしOpacity", 0.4F)
        設定.マウスホイール向き反転 = Convert.ToBoolean(reg1.GetValue("マウスホイール向き反転", 0))

        設定.SVG表示_太さ = reg1.GetValue("SVG表示_太さ", 3)
        ' Each color setting uses the same three-way pattern: an empty string gives the const
        ' default, text that ColorTranslator.FromHtml cannot parse gives the const default and
        ' jumps past the brush creation, and parsed text becomes a SolidColorBrush from R, G and B
        ' only, so any alpha is dropped.
        str = reg1.GetValue("SVG表示_色", "")
        If str = "" Then
            設定.SVG表示_色 = 設定.constSVG表示色
        Else
            ' The GoTo inside Catch is what stops the FromRgb line from running with a stale or
            ' default c after a parse failure.
            Try
                c = System.Drawing.ColorTranslator.FromHtml(str)
            Catch ex As Exception
                設定.SVG表示_色 = 設定.constSVG表示色
                GoTo SVG表示_色_PASS
            End Try
            設定.SVG表示_色 = New SolidColorBrush(Color.FromRgb(c.R, c.G, c.B))
        End If
' Jump target for a failed SVG display color parse.
SVG表示_色_PASS:


        設定.SVG出力_太さ = reg1.GetValue("SVG出力_太さ", 1)
        ' Same empty, failed-parse and parsed handling, with constSVG出力色 as the fallback.
        str = reg1.GetValue("SVG出力_色", "")
        If str = "" Then
            設定.SVG出力_色 = 設定.constSVG出力色
        Else
            Try
                c = System.Drawing.ColorTranslator.FromHtml(str)
            Catch ex As Exception
                設定.SVG出力_色 = 設定.constSVG出力色
                GoTo SVG出力_色_PASS
            End Try
            設定.SVG出力_色 = New SolidColorBrush(Color.FromRgb(c.R, c.G, c.B))
        End If

' Jump target for a failed SVG output color parse.
SVG出力_色_PASS:


        設定.SVG出力_太さ補助線 = reg1.GetValue("SVG出力_太さ補", 1)
        ' The value names are shortened to "_太さ補" and "_色補", and writeREG uses the same shortened
        ' names.
        str = reg1.GetValue("SVG出力_色補", "")
        If str = "" Then
            設定.SVG出力_色補助線 = 設定.constSVG出力色補助線
        Else
            ' On a parse failure the helper-line output color falls back to constSVG出力色補助線.
            Try
                c = System.Drawing.ColorTranslator.FromHtml(str)
            Catch ex As Exception
                設定.SVG出力_色補助線 = 設定.constSVG出力色補助線
                GoTo SVG出力_色補助線_PASS
            End Try
            設定.SVG出力_色補助線 = New SolidColorBrush(Color.FromRgb(c.R, c.G, c.B))
        End If
' Jump target for a failed helper-line output color parse.
SVG出力_色補助線_PASS:


        設定.モデル線_表示太さ = reg1.GetValue("モデル線_表示太さ", 2)
        ' Model line color uses the same empty, failed-parse and parsed handling as the SVG
        ' colors.
        str = reg1.GetValue("モデル線_表示色", "")
        If str = "" Then
            設定.モデル線_表示色 = 設定.constモデル線_表示色
        Else
            ' On a parse failure the model line color falls back to constモデル線_表示色.
            Try
                c = System.Drawing.ColorTranslator.FromHtml(str)
            Catch ex As Exception
                設定.モデル線_表示色 = 設定.constモデル線_表示色
                ' Skips the FromRgb assignment after the fallback has been set.
                GoTo モデル線_表示色_PASS
            End Try
            設定.モデル線_表示色 = New SolidColorBrush(Color.FromRgb(c.R, c.G, c.B))
        End If
モデル線_表示色_PASS:

        設定.補助線_表示太さ = reg1.GetValue("補助線_表示太さ", 2)
        ' Helper line display color, with const補助線_表示色 as its fallback.
        str = reg1.GetValue("補助線_表示色", "")
        If str = "" Then
            設定.補助線_表示色 = 設定.const補助線_表示色
        Else
            ' On a parse failure the helper line color falls back to const補助線_表示色.
            Try
                c = System.Drawing.ColorTranslator.FromHtml(str)
            Catch ex As Exception
                設定.補助線_表示色 = 設定.const補助線_表示色
                ' Skips the FromRgb assignment after the fallback has been set.
                GoTo 補助線_表示色_PASS
            End Try
            設定.補助線_表示色 = New SolidColorBrush(Color.FromRgb(c.R, c.G, c.B))
        End If
補助線_表示色_PASS:


        設定.コマンドボタンサイズ = reg1.GetValue("コマンドボタンサイズ", 45)

        ' Unlike the other colors, this one is parsed by WPF's BrushConverter, which keeps alpha,
        ' and it has no Try.
        str = reg1.GetValue("canvas1_Background", "#FFE6F9BD")

        設定.Canvas背景色 = New System.Windows.Media.BrushConverter().ConvertFromString(str)
        ' The brush is stored in 設定 and also applied to the canvas at once.
        canvas1.Background = 設定.Canvas背景色

        ' Closing releases the registry handle; the key is reopened on each read or write.
        reg1.Close()

    End Sub

    ''' <summary>
    ''' Writes back every value that readREG reads, under the same names.
    ''' </summary>
    Private Sub writeREG()

        ' CreateSubKey opens the key, or creates it if it is missing, before writing.
        Dim reg1 As RegistryKey = Registry.CurrentUser.CreateSubKey(GrobalProperties.Reg_key)
        ' Doubles such as Top are stored by SetValue as text.
        reg1.SetValue("MainW_top", Me.Top)
        reg1.SetValue("MainW_left", Me.Left)
        reg1.SetValue("MainW_width", Me.Width)
        reg1.SetValue("MainW_height", Me.Height)
        ' The two slider-like controls are saved through their value property and restored through
        ' Setvalue.
        reg1.SetValue("ブロックctrl_掴み距離", ブロックctrl_掴み距離.value)
        reg1.SetValue("ブロックctrl_ベジエ精度", ブロックctrl_ベジエ精度.value)

        ' Tool-window geometry is saved as-is, including any 0 size that readREG may have loaded.
        reg1.SetValue("背景画像TB_left", 背景画像TB.Left)
        reg1.SetValue("背景画像TB_top", 背景画像TB.Top)
        reg1.SetValue("背景画像TB_width", 背景画像TB.Width)
        reg1.SetValue("背景画像TB_height", 背景画像TB.Height)

        reg1.SetValue("SVG設定画面_left", SVG設定画面.Left)
        reg1.SetValue("SVG設定画面_top", SVG設定画面.Top)
        reg1.SetValue("SVG設定画面_width", SVG設定画面.Width)
        reg1.SetValue("SVG設定画面_height", SVG設定画面.Height)

        reg1.SetValue("多角形解除画面_left", 多角形解除画面.Left)
        reg1.SetValue("多角形解除画面_top", 多角形解除画面.Top)
        reg1.SetValue("多角形解除画面_width", 多角形解除画面.Width)
        reg1.SetValue("多角形解除画面_height", 多角形解除画面.Height)

        reg1.SetValue("ハンドル表示TB_left", ハンドル表示サブツール画面.Left)
        reg1.SetValue("ハンドル表示TB_top", ハンドル表示サブツール画面.Top)
        reg1.SetValue("ハンドル表示TB_width", ハンドル表示サブツール画面.Width)
        reg1.SetValue("ハンドル表示TB_height", ハンドル表示サブツール画面.Height)

        ' Canvas.GetTop and GetLeft store the image's attached position on the canvas.
        reg1.SetValue("背景画像_top", Canvas.GetTop(im1))
        reg1.SetValue("背景画像_left", Canvas.GetLeft(im1))
        reg1.SetValue("背景画像_width", im1.Width)
        reg1.SetValue("背景画像_height", im1.Height)

        reg1.SetValue("保存先フォルダー", 保存先フォルダー)

        ' Slider opacity and the aspect-lock checkbox state for the background toolbar.
        reg1.SetValue("背景画像_opacity", 背景画像TB.sli1.Value)
        ' CInt(True) is -1 in VB; readREG's Convert.ToBoolean turns any nonzero value back into
        ' True.
        reg1.SetValue("背景画像_縦横比固定", CInt(背景画像TB.cbox縦横比固定.IsChecked.Value))


        'char選択画面 オプション画面

        reg1.SetValue("char選択画面_left", char選択画面size.Item1)
        ' The tuples must not be Nothing here; readREG fills them on startup if they are still
        ' unset.
        reg1.SetValue("char選択画面_top", char選択画面size.Item2)
        reg1.SetValue("char選択画面_width", char選択画面size.Item3)
        reg1.SetValue("char選択画面_height", char選択画面size.Item4)
        ' Same Item1..Item4 order (left, top, width, height) as the char選択画面 tuple.
        reg1.SetValue("オプション画面_left", オプション画面size.Item1)
        reg1.SetValue("オプション画面_top", オプション画面size.Item2)
        reg1.SetValue("オプション画面_width", オプション画面size.Item3)
        reg1.SetValue("オプション画面_height", オプション画面size.Item4)


        ' Each flag is saved as -1 or 0, so that Convert.ToBoolean in readREG rebuilds it.
        reg1.SetValue("陰線表示ONOFF", CInt(設定.陰線表示ONOFF))
        reg1.SetValue("ハンドル表示ONOFF", CInt(設定.ハンドル表示ONOFF))
        reg1.SetValue("ベジエ制御点表示ONOFF", CInt(設定.ベジエ制御点表示ONOFF))
        reg1.SetValue("全ポイント表示ONOFF", CInt(設定.全ポイント表示ONOFF))
        reg1.SetValue("座標軸表示ONOFF", CInt(設定.座標軸表示ONOFF))
        reg1.SetValue("補助線表示ONOFF", CInt(設定.補助線表示ONOFF))
        reg1.SetValue("縦軸で回転", CInt(設定.縦軸で回転))
        reg1.SetValue("制御点表示McheckBox", CInt(設定.制御点表示McheckBox))
        reg1.SetValue("開発用checkBox_三角形選択", CInt(設定.開発用checkBox_三角形選択))
        reg1.SetValue("モデル座標変更モード", CInt(設定.モデル座標変更モード))

        ' Button layout strings are stored verbatim; their format is interpreted elsewhere.
        reg1.SetValue("コマンドボタン整列情報1", 設定.コマンドボタン整列情報1)
        reg1.SetValue("コマンドボタン整列情報2", 設定.コマンドボタン整列情報2)


        ' Saved even when empty; readREG clears the name again if the file is gone.
        reg1.SetValue("背景画像ファイル名", 設定.背景画像ファイル名)
        reg1.SetValue("背景表示ONOFF", CInt(設定.背景表示ONOFF))
        ' A Single, stored as text and converted back on assignment when read.
        reg1.SetValue("多角形塗りつぶしOpacity", 設定.多角形塗りつぶしOpacity)
        reg1.SetValue("マウスホイール向き反転", CInt(設定.マウスホイール向き反転))

        reg1.SetValue("SVG表示_太さ", 設定.SVG表示_太さ)
        ' A brush object is stored as the text of its ToString. readREG parses that text with
        ' ColorTranslator.FromHtml and falls back to the constant if parsing fails.
        reg1.SetValue("SVG表示_色", 設定.SVG表示_色)


        reg1.SetValue("SVG出力_太さ", 設定.SVG出力_太さ)
        ' Output color brush, stored as text and parsed back by readREG.
        reg1.SetValue("SVG出力_色", 設定.SVG出力_色)
        reg1.SetValue("SVG出力_太さ補", 設定.SVG出力_太さ補助線)
        reg1.SetValue("SVG出力_色補", 設定.SVG出力_色補助線)

        ' Model line width and brush.
        reg1.SetValue("モデル線_表示太さ", 設定.モデル線_表示太さ)
        reg1.SetValue("モデル線_表示色", 設定.モデル線_表示色)
        reg1.SetValue("補助線_表示太さ", 設定.補助線_表示太さ)
        reg1.SetValue("補助線_表示色", 設定.補助線_表示色)


        ' Button size and canvas background; readREG parses the background text with
        ' BrushConverter.
        reg1.SetValue("コマンドボタンサイズ", 設定.コマンドボタンサイズ)
        reg1.SetValue("canvas1_Background", 設定.Canvas背景色)

        reg1.Close()
    End Sub

    ''' <summary>
    ''' Polls the live button state instead of waiting for events. Whenever the left button is not
    ''' down, it repeats the reset that me_MouseLeftButtonUp does, so drag state cannot stay set
    ''' after a release the window never heard about.
    ''' </summary>
    Private Sub dispatcherTimer_Tick()

        If Mouse.LeftButton <> Input.MouseButtonState.Pressed Then
            mouse_isDrag = False
            Drag開始時動作モード = Enumマウスカーソルモード._Default
            Set_Im1サイズ位置()
            label2.Background = Brushes.White
            ' -1 is the "no previous canvas position" value, also set on button-up.
            cv1posx = -1
            cv1posy = -1
        End If
        ' The middle-button drag flag is cleared the same way, from polled state.
        If Mouse.MiddleButton <> Input.MouseButtonState.Pressed Then mouse中ボタン_isDrag = False
    End Sub

    Private Sub canvas1_MouseWheel(sender As Object, e As MouseWheelEventArgs) Handles canvas1.MouseWheel
        ' Zero-delta wheel events are ignored before they reach MouseWheel_Move.
        If e.Delta = 0 Then Exit Sub

        MouseWheel_Move(e.Delta)
    End Sub

    ''' <summary>
    ''' Starts a left drag: records the start point and mode, then hit-tests the handle points to
    ''' decide whether the drag edits the 3D model.
    ''' </summary>
    Private Sub canvas1_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles canvas1.MouseLeftButtonDown
        mouse_isDrag = True
        label2.Background = Brushes.MistyRose
        Dim pp = e.GetPosition(canvas1)
        ' The start point is rounded to whole pixels; me_MouseLeftButtonUp compares against it to
        ' tell a click from a drag.
        Drag開始時mouse座標 = New System.Drawing.Point(CInt(pp.X), CInt(pp.Y))
        Drag開始時動作モード = マウスカーソルモード
        Set_Im1サイズ位置()
        Dim okp = IsOnハンドルポイント()
        Dim sul = ハンドルポイント管理.ハンドルポイント
        ' 0 means a plain drag; it stays 0 unless a visible handle point was hit.
        mouse_isDrag_mode = 0
        If okp IsNot Nothing Then
            Dim okp_point = okp.Item1 'ハンドルポイントclass
            Dim okp_index = okp.Item2
            ' A handle counts only when its category is shown: circular handles need ハンドル表示ONOFF,
            ' all others need 全ポイント表示ONOFF. A hidden one jumps to 終了 with the mode still 0.
            If okp_index >= 0 Then
                If okp_point.type = ハンドルポイント属性.円形ハンドルポイント And 設定.ハンドル表示ONOFF = True Then
                    '円形ハンドルポイントはドラッグ前座標グループ更新
                    円形ハンドルポイント管理.移動前座標更新()
                ElseIf okp_point.type <> ハンドルポイント属性.円形ハンドルポイント And 設定.全ポイント表示ONOFF = True Then
                Else
                    GoTo 終了
                End If
                ドラッグ開始時要素Index = okp_index
                ' Mode 1 marks a drag that changes the 3D model, starting from element okp_index.
                mouse_isDrag_mode = 1   '3Dモデル変更
                ' Snapshots every handle point's 3D position, not just the grabbed one, so the
                ' move can be measured from the state at the start of the drag.
                For Each hp As ハンドルポイントclass In ハンドルポイント管理.ハンドルポイント
                    hp.ドラッグ前point_3D = hp.point_3D
                Next
            End If
        End If
終了:
    End Sub


    ''' <summary>
    ''' Hooked to PreviewMouseLeftButtonUp on the window, so it runs even when the button is
    ''' released over a child control.
    ''' </summary>
    Public Sub me_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles Me.PreviewMouseLeftButtonUp
        If e Is Nothing Then Exit Sub
        Dim pp = e.GetPosition(canvas1)
        ' Same rounded position as at button-down means a click. For example, down at (10.4, 20.6)
        ' and up at (10.2, 21.3) both round to (10, 21).
        If Drag開始時mouse座標.X = CInt(pp.X) And Drag開始時mouse座標.Y = CInt(pp.Y) Then
            ' A click on an empty workspace (no 2D lines and no handle points) runs the load
            ' button's handler.
            If 線2D_arr.Count < 1 And ハンドルポイント管理.ハンドルポイント.Count < 1 Then BT_load_Click(Nothing, Nothing)
            DrawObj(0)
        End If
        ' Same reset as in dispatcherTimer_Tick.
        mouse_isDrag = False
        Drag開始時動作モード = Enumマウスカーソルモード._Default
        Set_Im1サイズ位置()
        label2.Background = Brushes.White
        cv1posx = -1
        cv1posy = -1

    End Sub
    ''' <summary>
    ''' Makes the viewport a square whose side is the canvas's shorter side, then rebuilds the
    ''' combined view-projection matrix.
    ''' </summary>
    Public Sub glControl_Resize()

        Dim glw = CInt(canvas1.ActualWidth)
        Dim glh = CInt(canvas1.ActualHeight)
        Dim vpt As Integer
        ' For example, an 800x600 canvas gives vpt = 600 for both width and height.
        If glw < glh Then vpt = glw Else vpt = glh
        Mat4_Viewport(2) = vpt
        Mat4_Viewport(3) = vpt

        ' LookAt takes the eye position, the target and the up vector, and is multiplied first
        ' under OpenTK's row-vector convention.
        GrobalProperties.Mat4_viewProjection = OpenTK.Matrix4.LookAt(カメラ位置(0), カメラ位置(1), カメラ位置(2), Camera_view方向(0), Camera_view方向(1), Camera_view方向(2), 垂直方向ベクトル.X, 垂直方向ベクトル.Y, 垂直方向ベクトル.Z) * projectionMatrix

    End Sub

    ''' <summary>
    ''' Highlights a fill path under the mouse, except in background-image mode.
    ''' </summary>
    Sub 塗りつぶし範囲_MouseEnter(sender As Object, e As MouseEventArgs)
        If TypeOf (sender) Is Shapes.Path Then
            If プログラム動作モード <> Enumプログラム動作モード.背景画像操作 Then
                Dim p As Shapes.Path = sender
                p.Opacity = 0.5
                p.StrokeThickness = 2
            End If
        End If
    End Sub
    ''' <summary>
    ''' Hides the path again, unless it is the one named "combine".
    ''' </summary>
    Sub 塗りつぶし範囲_MouseLeave2(sender As Object, e As MouseEventArgs)
        If TypeOf (sender) Is Shapes.Path Then
            Dim p As Shapes.Path = sender
            If p.Name <> "combine" Then
                p.Opacity = 0
                p.StrokeThickness = 0
            End If
        End If
    End Sub
    ''' <summary>
    ''' Removes the outline from every Path on the canvas but keeps their opacity; item is
    ''' late-bound, so StrokeThickness is resolved at run time.
    ''' </summary>
    Sub 塗りつぶし範囲_MouseLeave(sender As Object, e As MouseEventArgs)
        If TypeOf (sender) Is Shapes.Path Then
            'すべてのPath線幅=0

            Dim p As Shapes.Path = sender
            For Each item In canvas1.Children
                If TypeOf (item) Is Shapes.Path Then
                    item.StrokeThickness = 0
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Formats a canvas point with Y measured from the bottom. For example, with a height of 400, y
    ''' = 100 shows as 300.
    ''' </summary>
    Private Function showPoint2D(po As Point) As String
        Dim y = CInt(po.Y)
        y = (canvas1.ActualHeight - y)
        Return String.Format("{0:0},{1:0}", po.X, y)
    End Function

    ''' <summary>
    ''' Linear search for the line joining the two point indices in either direction. A match stored
    ''' in the opposite direction is returned through reverse() so that it runs from 点1 to 点2. The
    ''' Integer is its index in 線2D_arr. Returns Nothing if there is no match.
    ''' </summary>
    Public Function 探索2DLine2(点1 As Integer, 点2 As Integer) As Tuple(Of 線2D_class, Integer)
        Dim cnt = 0
        For Each s2p In 線2D_arr
            If 点1 = s2p.起点Index And 点2 = s2p.終点Index Then Return Tuple.Create(s2p, cnt)
            If 点1 = s2p.終点Index And 点2 = s2p.起点Index Then Return Tuple.Create(s2p.reverse(), cnt)
            cnt += 1
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Collects the indices of the first two lines that join the two points in either direction.
    ''' And binds tighter than Or, so each direction is tested as a pair. Precondition: at least two
    ''' such lines exist, or ffList(1) throws.
    ''' </summary>
    Public Function 探索2DLineOfLips(点1 As Integer, 点2 As Integer) As Tuple(Of Integer, Integer)
        Dim ffList As New List(Of Integer)
        Dim cnt = 0
        For Each line In 線2D_arr
            If 点1 = line.起点Index And 点2 = line.終点Index Or
                点1 = line.終点Index And 点2 = line.起点Index Then
                ffList.Add(cnt)
                ' The search stops as soon as the second match is found.
                If ffList.Count > 1 Then Exit For
            End If
            cnt = cnt + 1
        Next
        Return Tuple.Create(ffList(0), ffList(1))
    End Function

    ''' <summary>
    ''' Component-wise midpoint of two 3D points.
    ''' </summary>
    Public Function get3D中点(p1 As System.Windows.Media.Media3D.Point3D, p2 As System.Windows.Media.Media3D.Point3D) As System.Windows.Media.Media3D.Point3D
        Return New System.Windows.Media.Media3D.Point3D((p1.X + p2.X) / 2, (p1.Y + p2.Y) / 2, (p1.Z + p2.Z) / 2)
    End Function

    ''' <summary>
    ''' Projects the world origin to the screen, shifts it by the 2D pan, marks it with a red circle
    ''' of radius 10, then draws each axis.
    ''' </summary>
    Private Sub 軸描画()
        If 設定.座標軸表示ONOFF = False Then Exit Sub

        ' GLuProject returns screen coordinates before panning, so pan2D is added by hand.
        Dim p = GLuProject(0, 0, 0)
        p.X = p.X + MainW.pan2D.X
        p.Y = p.Y + MainW.pan2D.Y

        DrawCircle2Dex(p.X, p.Y, 10, Colors.Red)
        軸描画a("X", Colors.DarkRed)
        軸描画a("Y", Colors.Green)
        軸描画a("Z", Colors.DarkSlateBlue)
    End Sub
End Class
