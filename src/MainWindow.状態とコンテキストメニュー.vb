' Holds MainWindow's shared state and several of its handlers: context menus for lines and
' polygons, conversion of DXF and triangle data into handle points and lines, and control layout
' on resize. Camera values, slider history, drag and cursor state, subtool windows and context
' menus are all kept here as window properties. The menu-open handlers first store what was
' right-clicked in 右クリックされた線 or MouseEnter多角形, and the menu-item handlers then read it. Every
' change to the model ends with DrawObj(0) so the canvas is redrawn.
Imports System.Windows.Threading
Imports OpenTK.Graphics.OpenGL
Imports System.IO
Imports System.Reflection

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Interop
Imports WriteableBitmapEx
Imports System.Windows.Ink
Imports OpenTK.Platform.Windows
Imports System.Windows.Media.Media3D
Imports System.Windows.Media.Imaging
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports WpfApp1.ImageAlignment
Imports System.Xml
Imports System.Windows.Threading.DispatcherTimer
Imports System.Windows.Media


Partial Public Class MainWindow
    Inherits Window


    ''' <summary>
    ''' Previous values of the X, Y and Z sliders, each a plain backing field whose property has no
    ''' side effects.
    ''' </summary>
    Private _sliderX_Value旧 As Single
    Public Property sliderX_Value旧 As Single
        Get
            Return _sliderX_Value旧
        End Get
        Set(value As Single)
            _sliderX_Value旧 = value
        End Set
    End Property

    Private _sliderY_Value旧 As Single
    Public Property sliderY_Value旧 As Single
        Get
            Return _sliderY_Value旧
        End Get
        Set(value As Single)
            _sliderY_Value旧 = value
        End Set
    End Property

    Private _sliderZ_Value旧 As Single
    Public Property sliderZ_Value旧 As Single
        Get
            Return _sliderZ_Value旧
        End Get
        Set(value As Single)
            _sliderZ_Value旧 = value
        End Set
    End Property

    Private Property _DispatcherTimer As New System.Windows.Threading.DispatcherTimer
    Public Property rand As New Random
    Public Property draw曲線2D_カーブ尖り強さ
    ''' <summary>
    ''' The camera starts on the Z axis at 28.263 from the origin, with X and Y at zero.
    ''' </summary>
    Public Property Camera位置_初期値 As Single() = {0.0F, 0.0F, 28.263F}
    Public Property Camera_view方向 As Single() = {0.0F, 0.0F, 0.0F}
    Public Property 表示倍率 As Single = 1
    Public Property ズーム時距離初期値 As Single


    ''' <summary>
    ''' Unit vectors along X and Y, used as the horizontal and vertical reference directions.
    ''' </summary>
    Public Property 水平方向ベクトル As Media3D.Point3D = New Media3D.Point3D(1, 0, 0)
    Public Property 垂直方向ベクトル As Media3D.Point3D = New Media3D.Point3D(0, 1, 0)
    ''' <summary>
    ''' Pairs each WPF Line on screen with the line object it was drawn from.
    ''' </summary>
    Public Property 線2D_WPFLine As New List(Of System.Tuple(Of System.Windows.Shapes.Line, 線2D_class))
    Private Property _プログラム動作モード As Enumプログラム動作モード
    ''' <summary>
    ''' Every assignment, even of the same value, refreshes the mode button borders through
    ''' モードボタン枠線表示.
    ''' </summary>
    Public Property プログラム動作モード As Enumプログラム動作モード
        Get
            Return _プログラム動作モード
        End Get
        Set(value As Enumプログラム動作モード)
            _プログラム動作モード = value
            Me.モードボタン枠線表示()
        End Set
    End Property

    Private Property Disable_slider_zoom_ValueChanged As Boolean
    Public Property mouse中ボタン_クリック位置 As System.Drawing.Point
    Private Property canvas1_mousePoint As System.Drawing.Point
    Private Property mouse_isDrag_mode As Integer
    Private Property ドラッグ開始時要素Index As Integer
    Private Property cv1posx As Integer
    Private Property cv1posy As Integer
    Private Property BT_上から_動作Index As Integer
    Public Property Disable_Slider_Cam_ValuechangedAct As Boolean
    Private Property 左右変動量 As Integer
    Private Property 上下変動量 As Integer
    Public Property 前回のcamera左右角度 As Single
    Public Property 前回のcamera上下角度 As Single
    Private Property 前回の原点回転角度 As Single
    Private Property マウスカーソルモード As Enumマウスカーソルモード
    Private Property マウスカーソルモード2x As Integer
    Private Property マウスカーソルモード2y As Integer

    Public Property IsOn_im1 As Boolean
    Private Property IsOnCanvas1 As Boolean
    Private Property IsSpaceKeyPushed As Boolean
    Private Property ix1_left As Integer
    Private Property ix1_top As Integer
    Private Property ix1_width As Integer
    Private Property ix1_height As Integer
    Private Property Drag開始時mouse座標 As System.Drawing.Point
    Private Property Drag開始時動作モード As Enumマウスカーソルモード
    Public Property myAdorner1 As myAdorner
    Public Property 背景画像TB As New 背景画像Toolbox
    Public Property ハンドル表示サブツール画面 As New ハンドル表示TB
    Public Property 多角形解除画面 As New 多角形削除TB
    Public Property SVG設定画面 As New SVG設定TB
    Public Property char選択画面 As char選択
    Public Property オプション画面 As options1
    Public Property char選択画面size As Tuple(Of Integer, Integer, Integer, Integer)
    Public Property オプション画面size As Tuple(Of Integer, Integer, Integer, Integer)
    Private Property 選択中path As 線2D_class

    ''' <summary>
    ''' Both block controls start from their defaults in 設定 and carry a label string.
    ''' </summary>
    Public Property ブロックctrl_掴み距離 As New ブロック選択コントロール(設定.ブロックctrl_掴み距離初期値, "掴み距離")
    Public Property ブロックctrl_ベジエ精度 As New ブロック選択コントロール(設定.ブロックctrl_ベジエ精度初期値, "ベジエ精度")
    Public Property menuListBox_line As New ContextMenu

    Public Property menuListBox_polygon As New ContextMenu
    Public Property 前po As System.Drawing.Point
    ''' <summary>
    ''' Set by 線コンテキストメニューOpen and read by the marking handlers; Nothing while no line menu is open.
    ''' </summary>
    Public Property 右クリックされた線 As 線2D_class
    ''' <summary>
    ''' ToolTip text of the polygon path the polygon menu was opened on, or an empty string when no
    ''' listed path matched.
    ''' </summary>
    Public Property MouseEnter多角形 As String

    Public Property IsReadregが読み込まれた As Boolean

    Public Property ボタン名List As New List(Of String)
    Public Property ボタンイベント登録回数 As Integer

    ''' <summary>
    ''' Copies the listed embedded resources into folder fs. Manifest names carry a namespace
    ''' prefix, so they are matched by suffix. An existing file is overwritten whole. Any exception
    ''' stops the copy silently and leaves later files unwritten.
    ''' </summary>
    Public Sub リソース吐き出し(fs As String)
        Dim s() As String
        s = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceNames()
        Dim resStream As Stream
        Dim asm As Assembly

        asm = System.Reflection.Assembly.GetExecutingAssembly()
        Dim lis As New List(Of String)
        lis.Add("無画像1.png")
        lis.Add("ぷりスカ１.jpg")
        lis.Add("ぷりスカ１.xml")
        lis.Add("セーラー帽.jpg")
        lis.Add("セーラー帽.xml")
        Try
            For Each str As String In s
                For Each f In lis
                    If str.EndsWith(f) Then
                        'アセンブリからリソースを取得
                        resStream = asm.GetManifestResourceStream(str)

                        ''ファイル出力
                        Using writeStream As FileStream = IO.File.Create(fs + "\" + f)
                            resStream.CopyTo(writeStream)
                        End Using
                        resStream.Close()
                        ' Leaves the inner loop after the first matching file name, so each
                        ' manifest resource writes at most one file.
                        Exit For
                    End If
                Next
            Next
        Catch ex2 As Exception
            Exit Sub
        End Try

    End Sub


    ''' <summary>
    ''' Disables and hides only the Buttons that are direct logical children of grid1; buttons
    ''' nested in other panels are untouched, and Hidden keeps their layout space.
    ''' </summary>
    Private Sub ボタン不可視化()
        For Each obj In LogicalTreeHelper.GetChildren(Me.grid1)
            If TypeOf obj Is Button Then
                Dim it1 As Button = obj
                it1.IsEnabled = False
                it1.Visibility = Visibility.Hidden
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs when the menu's visibility changes: on opening it captures the selected path, and on
    ''' closing it clears the capture so a later marking command does nothing.
    ''' </summary>
    Private Sub 線コンテキストメニューOpen(sender As Object, e As DependencyPropertyChangedEventArgs)

        If TypeOf sender Is System.Windows.Controls.ContextMenu AndAlso CType(sender, System.Windows.Controls.ContextMenu).Visibility = Visibility.Visible Then
            右クリックされた線 = 選択中path
        Else
            右クリックされた線 = Nothing
        End If

    End Sub

    ''' <summary>
    ''' When the menu becomes visible, it searches DrawObj_New.path表示用多角形 for the path the menu is
    ''' placed on and copies that path's ToolTip into MouseEnter多角形.
    ''' </summary>
    Private Sub PathコンテキストメニューOpen(sender As Object, e As DependencyPropertyChangedEventArgs)
        Dim leftclickmenu As System.Windows.Controls.ContextMenu = Nothing
        If TypeOf sender Is System.Windows.Controls.ContextMenu Then
            leftclickmenu = CType(sender, System.Windows.Controls.ContextMenu)
            If leftclickmenu.Visibility <> Visibility.Visible Then
                Exit Sub
            End If
        Else
            Exit Sub
        End If
        Dim elm As UIElement
        ' PlacementTarget is the element the menu was opened over.
        elm = leftclickmenu.PlacementTarget
        Me.MouseEnter多角形 = ""

        Dim ii As Integer = 0
        For Each v As Tuple(Of Single, System.Windows.Shapes.Path) In DrawObj_New.path表示用多角形
            If v.Item2 Is elm Then
                Dim p As System.Windows.Shapes.Path = elm
                Me.MouseEnter多角形 = CStr(p.ToolTip)
            End If
            ii += 1
        Next

    End Sub
    ''' <summary>
    ''' Turns the captured tooltip into an exclusion key by dropping its first token and joining the
    ''' rest with commas. For example, " P 3 5 7 " trims and splits to P, 3, 5, 7, which gives
    ''' "3,5,7". A tooltip with fewer than two tokens does nothing.
    ''' </summary>
    Private Sub context_多角形削除(sender As Object, e As RoutedEventArgs)
        If TypeOf e.Source Is MenuItem Then
            Dim c As MenuItem = CType(e.Source, MenuItem)
            If TypeOf c.Parent Is System.Windows.Controls.ContextMenu Then
                If Me.MouseEnter多角形 <> "" Then
                    Dim s As String() = MouseEnter多角形.Trim().Split(" "c)
                    If s.Length >= 2 Then
                        Dim sss As String = ""
                        For i As Integer = 1 To s.Length - 1
                            If sss <> "" Then
                                sss += ","
                            End If
                            sss += s(i).ToString()
                        Next

                        ' A key already in 除外多角形 is ignored. A new key is recorded, passed to
                        ' 組み合わせテストClass, shown in the exclusion subtool list and then redrawn.
                        If Not 除外多角形.Contains(sss) Then
                            除外多角形.Add(sss)
                            Call 組み合わせテストClass.除外多角形処理(sss)
                            多角形解除画面.SetItemSource()
                            DrawObj(0)
                        End If
                    End If
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Sets the captured line's Is線色変化 flag and redraws; OFF below clears it. Neither does anything
    ''' when no line was captured.
    ''' </summary>
    Private Sub context_線マーキングON(sender As Object, e As RoutedEventArgs)
        If 右クリックされた線 IsNot Nothing Then
            右クリックされた線.Is線色変化 = True
            DrawObj(0)
        End If
    End Sub
    Private Sub context_線マーキングOFF(sender As Object, e As RoutedEventArgs)
        If 右クリックされた線 IsNot Nothing Then
            右クリックされた線.Is線色変化 = False
            DrawObj(0)
        End If
    End Sub


    ''' <summary>
    ''' Appends each DXF vertex as a normal handle point scaled by 0.1, so (120, 40, 0) becomes (12,
    ''' 4, 0). Each DXF connection becomes a straight line with both indices lowered by one;
    ''' connection (1, 2) gives a line from index 0 to index 1. Existing handle points and lines are
    ''' not cleared.
    ''' </summary>
    Private Sub DXF_VERTEXからスカートデーターに()
        Dim bk As Media3D.Point3D
        Dim highCount As Integer '処理数が多すぎて、最初に制御が戻ってしまうので中断する対応 

        For Each v In DXF入出力.頂点arr
            bk = New Media3D.Point3D()  '8/10追加
            bk = New Media3D.Point3D(v.point0.X, v.point0.Y, v.point0.Z)
            bk.X *= 0.1
            bk.Y *= 0.1
            bk.Z *= 0.1


            ハンドルポイント管理.ハンドルポイントAdd(bk, ハンドルポイント属性.通常, 0, "")
        Next
        For Each se In DXF入出力.接続線arr
            Me.線2D_arr.Add(New 線2D_class(se.Item1 - 1, 0, se.Item2 - 1, 線2DType1.直線, 線2DType2.通常))
            highCount += 1
            Dim hc10 As Integer = highCount Mod 100
            ' The counter rises after each add, so at most 2001 lines are added before the method
            ' returns.
            If highCount > 2000 Then
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the model from GrobalProperties.三角形配列. It clears the lines and handle points, then
    ''' registers each triangle's three corners through 頂点登録001 so that shared corners reuse one
    ''' handle point. It adds the three edges ib-ic, ic-id and id-ib, skipping any edge already
    ''' present.
    ''' </summary>
    Private Sub 三角形からスカートデーターに()
        Dim bk As Media3D.Point3D = New Media3D.Point3D()  '8/10追加
        Dim ib As Integer '8/10追加
        Dim ic As Integer '8/10追加
        Dim id As Integer '8/10追加
        Me.線2D_arr.Clear()
        ハンドルポイント管理.ハンドルポイント.Clear()
        For Each sn As 三角形Structure In GrobalProperties.三角形配列

            bk = sn.point0  '三角形から

            ib = Me.頂点登録001(sn.point0)

            ic = Me.頂点登録001(sn.point1)

            id = 頂点登録001(sn.point2)

            Dim st01 As New 線2D_class(ib, 0, ic, 線2DType1.直線, 線2DType2.通常)
            Dim st02 As New 線2D_class(ic, 0, id, 線2DType1.直線, 線2DType2.通常)
            Dim st03 As New 線2D_class(id, 0, ib, 線2DType1.直線, 線2DType2.通常)

            ' An edge counts as present in either direction, so an existing 2→5 blocks adding 5→2.
            ' The GoTo jumps past the Add to the next edge's check.
            For Each loo As 線2D_class In GrobalProperties.MainW.線2D_arr
                If (loo.起点Index = st01.起点Index And loo.終点Index = st01.終点Index) Or (loo.起点Index = st01.終点Index And loo.終点Index = st01.起点Index) Then
                    GoTo n1
                End If
            Next
            GrobalProperties.MainW.線2D_arr.Add(st01)
n1:
            For Each loo As 線2D_class In GrobalProperties.MainW.線2D_arr
                If (loo.起点Index = st02.起点Index And loo.終点Index = st02.終点Index) Or (loo.起点Index = st02.終点Index And loo.終点Index = st02.起点Index) Then
                    GoTo n2
                End If
            Next

            GrobalProperties.MainW.線2D_arr.Add(st02)
n2:
            For Each loo As 線2D_class In GrobalProperties.MainW.線2D_arr
                If (loo.起点Index = st03.起点Index And loo.終点Index = st03.終点Index) Or (loo.起点Index = st03.終点Index And loo.終点Index = st03.起点Index) Then
                    GoTo n3
                End If
            Next
            GrobalProperties.MainW.線2D_arr.Add(st03)
n3:

        Next
    End Sub

    ''' <summary>
    ''' Linear search for the first handle point within 3D distance 0.01 of po3, returning its
    ''' position in the list. If none is that close, po3 is added and the method returns the number
    ''' of points scanned; with four distant points, for example, it returns 4.
    ''' </summary>
    Private Function 頂点登録001(ByVal po3 As Point3D) As Integer
        Dim ip As Integer = 0
        For Each v In ハンドルポイント管理.ハンドルポイント
            If GetDistance3D(v.point_3D, po3) < 0.01 Then
                Return ip
            End If
            ip += 1
        Next
        ハンドルポイント管理.ハンドルポイントAdd(po3, ハンドルポイント属性.通常, 0, "")
        Return ip
    End Function

    ''' <summary>
    ''' Skips work until the main window is registered, the canvas has a width and the registry
    ''' settings are loaded. It then resizes the canvas and GL control and recreates the
    ''' WriteableBitmap at the new size, since a bitmap's size is fixed when it is made. Finally it
    ''' redraws and lays out the slider labels and sliders.
    ''' </summary>
    Public Sub MainWindow_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        If GrobalProperties.MainW Is Nothing Then
            Exit Sub
        End If
        Dim widt1 As Integer = CInt(canvas1.ActualWidth)
        Dim h2 As Integer = CInt(canvas1.ActualHeight)

        If widt1 < 1 Then
            Exit Sub    'まだ要素が初期化される前
        End If


        If Me.IsReadregが読み込まれた = False Then Exit Sub


        Call Change_Canvas1_Height()
        glControl_Resize()   '制御 キャンバスサイズ変更時
        隠しモード処理()


        WriteableBitmap_user = System.Windows.Media.Imaging.BitmapFactory.[New](CInt(canvas1.ActualWidth), CInt(canvas1.Height))
        Call DrawObj(0)

        Dim left1 As Integer
        Dim left2 As Integer
        Dim tmarg As Thickness
        tmarg = Me.LB_揺さぶり回転.Margin
        ' Each slider label starts at 35% of the canvas width; an 800-pixel canvas gives a left
        ' margin of 280.
        tmarg.Left = canvas1.ActualWidth * 0.35
        Me.LB_揺さぶり回転.Margin = tmarg
        tmarg = Me.LB_ズーム.Margin
        tmarg.Left = canvas1.ActualWidth * 0.35
        Me.LB_ズーム.Margin = tmarg
        tmarg = Me.LB_視点Y回転.Margin
        tmarg.Left = canvas1.ActualWidth * 0.35
        Me.LB_視点Y回転.Margin = tmarg
        tmarg = Me.LB_X変更.Margin
        tmarg.Left = canvas1.ActualWidth * 0.35
        Me.LB_X変更.Margin = tmarg
        tmarg = Me.LB_Y変更.Margin
        tmarg.Left = canvas1.ActualWidth * 0.35
        Me.LB_Y変更.Margin = tmarg
        tmarg = Me.LB_Z変更.Margin
        tmarg.Left = canvas1.ActualWidth * 0.35
        Me.LB_Z変更.Margin = tmarg

        ' Sliders begin at the right edge of the rotation label. Their right margin is the window
        ' width not covered by the canvas plus 20, so a 1000-pixel window with an 800-pixel canvas
        ' gives a right margin of 220.
        left1 = CInt(Me.LB_揺さぶり回転.Margin.Left + Me.LB_揺さぶり回転.ActualWidth())
        left2 = CInt(Me.ActualWidth - Me.canvas1.ActualWidth + 20)
        tmarg = slider_揺さぶり回転.Margin
        tmarg.Left = left1
        tmarg.Right = left2
        slider_揺さぶり回転.Margin = tmarg
        tmarg = slider_zoom.Margin
        tmarg.Left = left1
        tmarg.Right = left2
        slider_zoom.Margin = tmarg
        tmarg = slider_CamX.Margin
        tmarg.Left = left1
        tmarg.Right = left2
        slider_CamX.Margin = tmarg
        tmarg = slider_X変更.Margin
        tmarg.Left = left1
        tmarg.Right = left2
        slider_X変更.Margin = tmarg
        tmarg = slider_Y変更.Margin
        tmarg.Left = left1
        tmarg.Right = left2
        slider_Y変更.Margin = tmarg
        tmarg = slider_Z変更.Margin
        tmarg.Left = left1
        tmarg.Right = left2
        slider_Z変更.Margin = tmarg



    End Sub
End Class
