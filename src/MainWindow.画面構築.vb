Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Partial Public Class MainWindow
    Inherits Window

    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True

        grid1 = New Grid With {.Name = "grid1"}
        Me.Content = grid1

        Menu1 = New Menu With {.Name = "Menu1", .VerticalAlignment = VerticalAlignment.Top}
        grid1.Children.Add(Menu1)

        'ファイル
        Dim menuFile As New MenuItem With {.Header = "ファイル"}
        Menu1.Items.Add(menuFile)

        Dim mLoad As New MenuItem With {.Header = "XMLロード"}
        AddHandler mLoad.Click, AddressOf BT_load_Click
        menuFile.Items.Add(mLoad)

        Dim mJoin As New MenuItem With {.Header = "XML結合"}
        AddHandler mJoin.Click, AddressOf Button_XML結合_Click
        menuFile.Items.Add(mJoin)

        Dim mSave As New MenuItem With {.Header = "XMLセーブ"}
        AddHandler mSave.Click, AddressOf BT_save_Click
        menuFile.Items.Add(mSave)

        Dim mSvg As New MenuItem With {.Header = "セーブSVG"}
        AddHandler mSvg.Click, AddressOf BT_SVG_Click
        menuFile.Items.Add(mSvg)

        Dim mClose As New MenuItem With {.Header = "閉じる"}
        AddHandler mClose.Click, AddressOf Menu_Close
        menuFile.Items.Add(mClose)

        Dim mExit As New MenuItem With {.Header = "終了"}
        AddHandler mExit.Click, AddressOf Button_終了_Click
        menuFile.Items.Add(mExit)

        'モデルの向き
        Dim menuDirection As New MenuItem With {.Header = "モデルの向き"}
        Menu1.Items.Add(menuDirection)

        Dim mTop As New MenuItem With {.Header = "上から"}
        AddHandler mTop.Click, AddressOf BT_上から_Click
        menuDirection.Items.Add(mTop)

        Dim mSide As New MenuItem With {.Header = "横から"}
        AddHandler mSide.Click, AddressOf BT_横から_Click
        menuDirection.Items.Add(mSide)

        Dim mYUp As New MenuItem With {.Header = "Yを上に"}
        AddHandler mYUp.Click, AddressOf BT_Yを上に_Click
        menuDirection.Items.Add(mYUp)

        '視点
        Dim menuView As New MenuItem With {.Header = "視点"}
        Menu1.Items.Add(menuView)

        Dim mViewSave As New MenuItem With {.Header = "視点セーブ"}
        AddHandler mViewSave.Click, AddressOf 視点save_Click
        menuView.Items.Add(mViewSave)

        Dim mViewLoad As New MenuItem With {.Header = "視点ロード"}
        AddHandler mViewLoad.Click, AddressOf 視点load_Click0
        menuView.Items.Add(mViewLoad)

        Dim mViewModelInit As New MenuItem With {.Header = "視点モデル初期化"}
        AddHandler mViewModelInit.Click, AddressOf BTモデル視点初期化Click
        menuView.Items.Add(mViewModelInit)

        Dim mCameraInit As New MenuItem With {.Header = "視点初期化"}
        AddHandler mCameraInit.Click, AddressOf Button_カメラ位置初期化_Click
        menuView.Items.Add(mCameraInit)

        '表示
        Dim menuDisplay As New MenuItem With {.Header = "表示"}
        Menu1.Items.Add(menuDisplay)

        Dim mBackground As New MenuItem With {.Header = "背景画像表示切替"}
        AddHandler mBackground.Click, AddressOf Button_背景画像ONOFF_Click
        menuDisplay.Items.Add(mBackground)

        Dim mHiddenLine As New MenuItem With {.Header = "陰線表示"}
        AddHandler mHiddenLine.Click, AddressOf Button_陰線表示_Click
        menuDisplay.Items.Add(mHiddenLine)

        Dim mPoint As New MenuItem With {.Header = "点表示"}
        AddHandler mPoint.Click, AddressOf Button_ポイント表示_Click
        menuDisplay.Items.Add(mPoint)

        Dim mHandle As New MenuItem With {.Header = "ハンドル表示"}
        AddHandler mHandle.Click, AddressOf Button_ハンドル表示_Click
        menuDisplay.Items.Add(mHandle)

        Dim mGuide As New MenuItem With {.Header = "補助線表示"}
        AddHandler mGuide.Click, AddressOf Button_補助線表示_Click
        menuDisplay.Items.Add(mGuide)

        Dim mAxis As New MenuItem With {.Header = "座標軸表示"}
        AddHandler mAxis.Click, AddressOf Button_座標軸表示_Click
        menuDisplay.Items.Add(mAxis)

        Dim mDeselect As New MenuItem With {.Header = "線選択解除"}
        AddHandler mDeselect.Click, AddressOf Button_線選択解除_Click
        menuDisplay.Items.Add(mDeselect)

        Dim mBezier As New MenuItem With {.Header = "ベジェ制御点表示"}
        AddHandler mBezier.Click, AddressOf Button_ベジエ制御点表示_Click
        menuDisplay.Items.Add(mBezier)

        'モデル
        Dim menuModel As New MenuItem With {.Header = "モデル"}
        Menu1.Items.Add(menuModel)

        Dim mModelSelect As New MenuItem With {.Header = "モデル選択"}
        AddHandler mModelSelect.Click, AddressOf Button_Char選択_Click
        menuModel.Items.Add(mModelSelect)

        Dim mModelFolder As New MenuItem With {.Header = "モデルフォルダー"}
        AddHandler mModelFolder.Click, AddressOf Button_Charフォルダー開く_Click
        menuModel.Items.Add(mModelFolder)

        Dim mModelInstall As New MenuItem With {.Header = "モデル追加"}
        AddHandler mModelInstall.Click, AddressOf B_モデルインストール_Click
        menuModel.Items.Add(mModelInstall)

        Dim mHandleSetting As New MenuItem With {.Header = "ハンドル位置設定"}
        AddHandler mHandleSetting.Click, AddressOf Button_ハンドル設定_Click
        menuModel.Items.Add(mHandleSetting)

        'ツール
        Dim menuTool As New MenuItem With {.Header = "ツール"}
        Menu1.Items.Add(menuTool)

        Dim mPolygon As New MenuItem With {.Header = "多角形解除"}
        AddHandler mPolygon.Click, AddressOf Button_多角形解除_Click
        menuTool.Items.Add(mPolygon)

        Dim mRotate As New MenuItem With {.Header = "縦軸で回転"}
        AddHandler mRotate.Click, AddressOf Button_縦軸で回転_Click
        menuTool.Items.Add(mRotate)

        Dim mOption As New MenuItem With {.Header = "設定画面"}
        AddHandler mOption.Click, AddressOf Button_オプション_Click
        menuTool.Items.Add(mOption)

        Dim mCopyright As New MenuItem With {.Header = "著作"}
        AddHandler mCopyright.Click, AddressOf Show_著作画面
        menuTool.Items.Add(mCopyright)

        Dim mManual As New MenuItem With {.Header = "マニュアル"}
        AddHandler mManual.Click, AddressOf Show_namual
        menuTool.Items.Add(mManual)

        Dim mHomePage As New MenuItem With {.Header = "ホームページ"}
        AddHandler mHomePage.Click, AddressOf Show_HP
        menuTool.Items.Add(mHomePage)

        '描画領域
        canvas1 = New Canvas With {.Name = "canvas1"}
        im1 = New Image With {.Name = "im1"}
        imgTarget = New Image With {.Name = "imgTarget"}
        canvas1.Children.Add(im1)
        canvas1.Children.Add(imgTarget)
        grid1.Children.Add(canvas1)

        'コマンドボタン
        Button_多角形解除 = New Button With {.Name = "Button_多角形解除"}
        Button_XMLセーブ = New Button With {.Name = "Button_XMLセーブ"}
        Button_XMLロード = New Button With {.Name = "Button_XMLロード"}
        Button_XML結合 = New Button With {.Name = "Button_XML結合"}
        Button_背景画像モード = New Button With {.Name = "Button_背景画像モード"}
        Button_セーブSVG = New Button With {.Name = "Button_セーブSVG"}
        Button_設定 = New Button With {.Name = "Button_設定"}
        Button_デフォルトモード = New Button With {.Name = "Button_デフォルトモード"}
        Button_背景画像表示切替 = New Button With {.Name = "Button_背景画像表示切替"}
        Button_ハンドル設定 = New Button With {.Name = "Button_ハンドル設定"}
        Button_ハンドル表示 = New Button With {.Name = "Button_ハンドル表示"}
        Button_ポイント表示 = New Button With {.Name = "Button_ポイント表示"}
        Button_陰線表示 = New Button With {.Name = "Button_陰線表示"}
        Button_ベジエ制御点表示 = New Button With {.Name = "Button_ベジエ制御点表示"}
        Button_座標軸表示 = New Button With {.Name = "Button_座標軸表示"}
        Button_補助線表示 = New Button With {.Name = "Button_補助線表示"}
        Button_縦軸で回転 = New Button With {.Name = "Button_縦軸で回転"}
        Button_線選択解除 = New Button With {.Name = "Button_線選択解除"}
        Button_モデルフォルダー = New Button With {.Name = "Button_モデルフォルダー"}
        Button_モデル選択 = New Button With {.Name = "Button_モデル選択"}
        Button_モデル追加 = New Button With {.Name = "Button_モデル追加"}
        Button_視点セーブ = New Button With {.Name = "Button_視点セーブ"}
        Button_視点ロード = New Button With {.Name = "Button_視点ロード"}
        Button_視点モデル初期化 = New Button With {.Name = "Button_視点モデル初期化"}
        Button_視点初期化 = New Button With {.Name = "Button_視点初期化"}
        Button_モデル上 = New Button With {.Name = "Button_モデル上"}
        Button_モデル横 = New Button With {.Name = "Button_モデル横"}
        Button_Yを上に = New Button With {.Name = "Button_Yを上に"}
        Button終了 = New Button With {.Name = "Button終了"}

        'スライダーと表示
        slider_CamX = New Slider With {.Name = "slider_CamX"}
        LB_視点Y回転 = New Label With {.Name = "LB_視点Y回転"}
        slider_X変更 = New Slider With {.Name = "slider_X変更"}
        LB_X変更 = New Label With {.Name = "LB_X変更"}
        slider_Y変更 = New Slider With {.Name = "slider_Y変更"}
        LB_Y変更 = New Label With {.Name = "LB_Y変更"}
        slider_Z変更 = New Slider With {.Name = "slider_Z変更"}
        LB_Z変更 = New Label With {.Name = "LB_Z変更"}
        label2 = New Label With {.Name = "label2"}
        slider_zoom = New Slider With {.Name = "slider_zoom"}
        LB_ズーム = New Label With {.Name = "LB_ズーム"}
        slider_揺さぶり回転 = New Slider With {.Name = "slider_揺さぶり回転"}
        LB_揺さぶり回転 = New Label With {.Name = "LB_揺さぶり回転"}
        ListBox1 = New ListBox With {.Name = "ListBox1"}
        TextBlock_掴み距離 = New TextBlock With {.Name = "TextBlock_掴み距離"}
        LB_url = New Label With {.Name = "LB_url"}
        slider_CamY = New Slider With {.Name = "slider_CamY"}
        TextBlock_ベジエ = New TextBlock With {.Name = "TextBlock_ベジエ"}
        ButtonLBClear = New Button With {.Name = "ButtonLBClear"}
        Label_pointIx = New Label With {.Name = "Label_pointIx"}

        '位置はMarginで決めるため左上揃え
        For Each element As FrameworkElement In New FrameworkElement() {
            Button_多角形解除, Button_XMLセーブ, Button_XMLロード, Button_XML結合, Button_背景画像モード,
            Button_セーブSVG, Button_設定, Button_デフォルトモード, Button_背景画像表示切替, Button_ハンドル設定,
            Button_ハンドル表示, Button_ポイント表示, Button_陰線表示, Button_ベジエ制御点表示, Button_座標軸表示,
            Button_補助線表示, Button_縦軸で回転, Button_線選択解除, Button_モデルフォルダー, Button_モデル選択,
            Button_モデル追加, Button_視点セーブ, Button_視点ロード, Button_視点モデル初期化, Button_視点初期化,
            Button_モデル上, Button_モデル横, Button_Yを上に, Button終了,
            slider_CamX, LB_視点Y回転, slider_X変更, LB_X変更, slider_Y変更, LB_Y変更, slider_Z変更, LB_Z変更,
            label2, slider_zoom, LB_ズーム, slider_揺さぶり回転, LB_揺さぶり回転, ListBox1, TextBlock_掴み距離,
            LB_url, slider_CamY, TextBlock_ベジエ, ButtonLBClear, Label_pointIx}
            element.HorizontalAlignment = HorizontalAlignment.Left
            element.VerticalAlignment = VerticalAlignment.Top
            grid1.Children.Add(element)
        Next

        Me.Width = 1400 : Me.Height = 800
        Me.MinWidth = 1000 : Me.MinHeight = 600

        'キャンバスは下揃え、下は縦スライダーがはみ出す25px分、右側は一覧用に空ける
        canvas1.VerticalAlignment = VerticalAlignment.Bottom
        canvas1.Margin = New Thickness(0, 0, 260, 25)

        'スライダーは下揃えで横に伸ばす(位置は隠しモード処理とMainWindow_SizeChanged)
        For Each sl As Slider In New Slider() {slider_CamX, slider_zoom, slider_揺さぶり回転, slider_X変更, slider_Y変更, slider_Z変更}
            sl.HorizontalAlignment = HorizontalAlignment.Stretch
            sl.VerticalAlignment = VerticalAlignment.Bottom
            sl.Height = 20
            sl.Minimum = -180 : sl.Maximum = 180
        Next
        slider_zoom.Minimum = 0 : slider_zoom.Maximum = 20
        For Each lb As Label In New Label() {LB_視点Y回転, LB_ズーム, LB_揺さぶり回転, LB_X変更, LB_Y変更, LB_Z変更}
            lb.VerticalAlignment = VerticalAlignment.Bottom
            lb.Width = 180 : lb.Height = 20
            lb.Padding = New Thickness(2, 0, 2, 0)
        Next
        slider_X変更.Margin = New Thickness(0, 0, 0, 47) : LB_X変更.Margin = slider_X変更.Margin
        slider_Y変更.Margin = New Thickness(0, 0, 0, 26) : LB_Y変更.Margin = slider_Y変更.Margin
        slider_Z変更.Margin = New Thickness(0, 0, 0, 5) : LB_Z変更.Margin = slider_Z変更.Margin
        slider_CamY.Orientation = Orientation.Vertical
        slider_CamY.VerticalAlignment = VerticalAlignment.Bottom
        slider_CamY.Width = 25
        slider_CamY.Minimum = -180 : slider_CamY.Maximum = 180
        '角度のスライダーは1度刻み(point3D回転3は整数の角度で回すため)
        For Each sl As Slider In New Slider() {slider_CamX, slider_CamY, slider_揺さぶり回転, slider_X変更, slider_Y変更, slider_Z変更}
            sl.TickFrequency = 1 : sl.IsSnapToTickEnabled = True
        Next

        '右側の一覧
        For Each el As FrameworkElement In New FrameworkElement() {TextBlock_掴み距離, TextBlock_ベジエ, ListBox1, LB_url}
            el.HorizontalAlignment = HorizontalAlignment.Right
            el.Width = 240
        Next
        TextBlock_掴み距離.Text = "掴み距離" : TextBlock_掴み距離.Margin = New Thickness(0, 150, 10, 0)
        TextBlock_ベジエ.Text = "ベジエ精度" : TextBlock_ベジエ.Margin = New Thickness(0, 185, 10, 0)
        ListBox1.Height = 300 : ListBox1.Margin = New Thickness(0, 220, 10, 0)
        LB_url.Height = 25 : LB_url.Margin = New Thickness(0, 525, 10, 0)
        For Each bt As Button In New Button() {ButtonLBClear, Button終了}
            bt.HorizontalAlignment = HorizontalAlignment.Right
            bt.VerticalAlignment = VerticalAlignment.Bottom
            bt.Width = 設定.コマンドボタンサイズ : bt.Height = 設定.コマンドボタンサイズ
        Next
        ButtonLBClear.Margin = New Thickness(0, 0, 70, 10)
        Button終了.Margin = New Thickness(0, 0, 10, 10)
        label2.Margin = New Thickness(10, 145, 0, 0)
        Label_pointIx.Margin = New Thickness(10, 175, 0, 0)
    End Sub

    ''' <summary>
    ''' Only the code up to the Await below runs during the Loaded event. Everything after the Await
    ''' resumes later on the UI thread, once the 20 ms delay ends.
    ''' </summary>
    Private Async Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        '各種初期化

        MainW = Me

        Me.Title = "ぷりスカ " + constProgramVersion

        ' Owned windows stay above the main window and close with it.
        Me.背景画像TB.Owner = Me
        Me.ハンドル表示サブツール画面.Owner = Me
        Me.多角形解除画面.Owner = Me
        Me.SVG設定画面.Owner = Me

        ' The folder is created if it is missing, so it exists before it is passed to リソース吐き出し.
        roamingフォルダー名 = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\" + roaming
        If Directory.Exists(roamingフォルダー名) = False Then Directory.CreateDirectory(roamingフォルダー名)

        ' These canvas rendering hints favour drawing speed over image quality: low-quality bitmap
        ' scaling and cached content.
        RenderOptions.SetBitmapScalingMode(Me.canvas1, BitmapScalingMode.LowQuality)
        RenderOptions.SetEdgeMode(Me.canvas1, EdgeMode.Unspecified)
        RenderOptions.SetCachingHint(Me.canvas1, CachingHint.Cache)

        リソース吐き出し(roamingフォルダー名)

        im_init()

        ' The flag is set only after readREG returns. ベジエ精度変更a and 隠しモード処理 then work from the
        ' settings just read.
        readREG()
        IsReadregが読み込まれた = True
        ベジエ精度変更a()
        隠しモード処理()

        Change_Canvas1_Height()

        ' The bitmap is sized from canvas1.ActualWidth and canvas1.Height as they stand after
        ' Change_Canvas1_Height.
        WriteableBitmap_user = BitmapFactory.[New](CInt(canvas1.ActualWidth), CInt(canvas1.Height))

        Me.ListBox1.Items.Add("イラスト作成支援ソフト　ぷりスカ")
        Me.ListBox1.Items.Add(constProgramVersion)

        ボタン不可視化() 'これは此処らしい。

        ボタン自動整列()

        ボタン関連初期化()

        ' These items are added every time Loaded runs, so a second run would duplicate them.
        Dim _MenuItem1 As MenuItem = New MenuItem() With {.Header = "マーク"}
        Dim _MenuItem2 As MenuItem = New MenuItem() With {.Header = "マーク解除"}
        menuListBox_line.Items.Add(_MenuItem1)
        menuListBox_line.Items.Add(_MenuItem2)
        ' Only the line menu is attached to canvas1 here. The polygon menu is filled below but is
        ' not attached.
        canvas1.ContextMenu = menuListBox_line
        AddHandler _MenuItem1.Click, AddressOf context_線マーキングON
        AddHandler _MenuItem2.Click, AddressOf context_線マーキングOFF
        ' IsVisibleChanged fires both when the menu opens and when it closes, so the handler runs
        ' twice per showing.
        AddHandler menuListBox_line.IsVisibleChanged, AddressOf 線コンテキストメニューOpen

        Dim _MenuItem3 As MenuItem = New MenuItem() With {.Header = "多角形を解除"}
        menuListBox_polygon.Items.Add(_MenuItem3)
        AddHandler _MenuItem3.Click, AddressOf context_多角形削除
        AddHandler menuListBox_polygon.IsVisibleChanged, AddressOf PathコンテキストメニューOpen

        ' The background image is loaded from the stored file name before its display state is
        ' applied.
        Me.背景画像TB.背景画像_参照(設定.背景画像ファイル名)
        設定.背景表示ONOFF = Not 設定.背景表示ONOFF
        ' The setting was inverted just before this call. A click handler that toggles it
        ' therefore lands back on the stored value and applies that state to the display.
        Button_背景画像ONOFF_Click(Nothing, Nothing)

        ' Loaded returns to WPF at this point. The mode, axis and timer setup below happens after
        ' the first layout pass.
        Await Task.Delay(20)

        プログラム動作モード = Enumプログラム動作モード._Default
        ' Each axis direction is reset to its initial value before any drawing starts.
        Me.新X軸方向 = Me.X軸方向初期値
        Me.新Y軸方向 = Me.Y軸方向初期値
        Me.新Z軸方向 = Me.Z軸方向初期値
        ズーム時距離初期値 = 28.263F 'これは雑な解決方法です

        AddHandler _DispatcherTimer.Tick, AddressOf dispatcherTimer_Tick
        ' A zero interval makes the timer tick on every dispatcher pass rather than at a fixed
        ' rate.
        _DispatcherTimer.Interval = New TimeSpan(0, 0, 0)
        _DispatcherTimer.Start()

        ' Drawing objects are prepared before the sizing pass and the first viewpoint save, which
        ' both come after this call.
        DrawObj_init()
        '初回はウィンドウサイズが変わらないので、ここでスライダー等を配置する
        MainWindow_SizeChanged(Nothing, Nothing)
        ' The start view fills the view slot, so 視点ロード before any 視点セーブ returns to it.
        視点保存情報.save()

        ' Focus goes to the canvas last so keyboard input reaches it.
        Focus()
        canvas1.Focus()
        disp_camera位置()

    End Sub

    ''' <summary>
    ''' Lays out the command buttons in two rows from the comma-separated settings strings. Callers
    ''' do not await it, but everything before the final delay runs synchronously.
    ''' </summary>
    Async Sub ボタン自動整列()

        Dim X As Integer
        Dim Y As Integer

        Dim ボタンサイズ = 設定.コマンドボタンサイズ

        ' One layout string per row: index 0 is the top row and index 1 is the second.
        Dim 整列情報(1) As String
        '標準的な間隔
        Dim 隙間 = CInt(ボタンサイズ / 3.5) '37
        Dim top = 24
        ' The second row starts one button plus one gap below the first. With a button size of 40,
        ' 隙間 = CInt(40 / 3.5) = 11, so Top2 = 24 + 40 + 11 = 75.
        Dim Top2 = top + ボタンサイズ + 隙間 '27分下

        '点設定。二回行う。
        整列情報(0) = 設定.コマンドボタン整列情報1
        整列情報(1) = 設定.コマンドボタン整列情報2

        ボタン名List.Clear()
        ' Only direct children of grid1 whose names start with "Button_" are listed, with the
        ' prefix stripped, then sorted. The numbers in the layout settings index this sorted list,
        ' so adding or renaming such a button shifts every later index.
        For Each [cobj] As Object In LogicalTreeHelper.GetChildren(grid1)
            If TypeOf [cobj] Is Button Then
                Dim cb As Button = [cobj]

                If cb.Name.StartsWith("Button_") = True Then
                    ボタン名List.Add(cb.Name.Replace("Button_", ""))
                End If

            End If

        Next
        ボタン名List.Sort()

        Dim btAccess As Button

        モードボタン名List.Clear()
        ' Two passes, one per row, and X restarts at 9 px on each.
        For hierarchy = 0 To 1

            X = 9
            If hierarchy = 0 Then
                Y = top
            Else
                Y = Top2
            End If

            '項目ごとの位置を指定
            For Each s In 整列情報(hierarchy).Split(","c)
                ' "BO" adds a double gap and "SP" an empty button slot. Matching is exact and
                ' case-sensitive.
                If s = "BO" Then
                    X += 隙間 * 2
                ElseIf s = "SP" Then
                    ' With a size of 40 and a gap of 11, SP advances X by 51 px and BO by 22 px.
                    X += (ボタンサイズ + 隙間)
                Else
                    Dim BT As String
                    Dim F_iro As Boolean = False
                    Dim Ix As Integer
                    BT = s
                    If BT.StartsWith("*") = True Then 'れいがいのため*付加
                        ' Every asterisk is removed. The button is recorded as a mode button under
                        ' its full name, prefix included.
                        BT = BT.Replace("*", "")
                        F_iro = True
                    End If
                    If Integer.TryParse(BT, Ix) = False Then
                        ' An unparseable token gets an index past the end of the list, so it is
                        ' skipped and X does not advance.
                        Ix = 99999
                    End If

                    ' The token's index must fall within the sorted name list.
                    If Ix <= ボタン名List.Count - 1 Then
                        ' When GetBTAddress returns Nothing, the slot is skipped and X does not
                        ' advance.
                        btAccess = GetBTAddress(ボタン名List(Ix))
                        If btAccess IsNot Nothing Then

                            ' The list was cleared before the rows were laid out, so it holds only
                            ' the starred buttons from this run.
                            If F_iro = True Then モードボタン名List.Add(btAccess.Name)

                            ' Only buttons named in the layout strings are enabled, shown and
                            ' resized here. Every other "Button_" button keeps its earlier state.
                            btAccess.IsEnabled = True
                            btAccess.Visibility = Visibility.Visible
                            btAccess.Height = ボタンサイズ
                            btAccess.Width = ボタンサイズ
                            ' Margin is a structure, so a copy is edited and assigned back.
                            Dim thick = btAccess.Margin
                            thick.Left = X
                            thick.Top = Y
                            btAccess.Margin = thick

                            ' Each placed button moves X by one size plus one gap. With a size of
                            ' 40, buttons at 9 and 60 are followed by the next at 111.
                            X += (ボタンサイズ + 隙間)
                        End If
                    End If

                End If

            Next

        Next

        ' Button終了 and ButtonLBClear lack the "Button_" prefix, so the layout never picks them up
        ' and they are shown here instead.
        Me.Button終了.IsEnabled = True
        Me.Button終了.Visibility = Visibility.Visible

        Me.ButtonLBClear.IsEnabled = True
        Me.ButtonLBClear.Visibility = Visibility.Visible

        Await Task.Delay(20)

    End Sub

End Class
