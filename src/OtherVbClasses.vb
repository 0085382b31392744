' Holds the program's shared settings: constant defaults and shared properties, where each
' property starts from a default and can be changed while the program runs. It also defines an
' adorner that draws eight handle markers around a canvas element, plus two sortable records that
' pair geometry with a distance. The adorner draws onto MainW.canvas1 instead of through its own
' drawing context. It tags every circle it draws with the name "ado" so that the next render or
' hide can find and remove them. The triangle records sort by ascending distance; the line records
' sort by descending distance.
Imports System.Windows

''' <summary>
''' Most shared properties below take their start value from the matching Const, so a reset can
''' assign the Const back.
''' </summary>
Public Class 設定
    Public Const constコマンドボタンサイズ中 As Integer = 45
    Public Const constモデル線_表示太さ As Integer = 2
    Public Const const多角形塗りつぶしOpacity As Single = 0.4

    ''' <summary>
    ''' These start as the shared brushes from the WPF Brushes class, which are frozen and cannot be
    ''' edited in place; assign a new brush to change a colour.
    ''' </summary>
    Public Shared Property constモデル線_表示色 As System.Windows.Media.SolidColorBrush = System.Windows.Media.Brushes.Black
    Public Shared Property const補助線_表示色 As System.Windows.Media.SolidColorBrush = System.Windows.Media.Brushes.Pink
    Public Shared Property constSVG表示色 As System.Windows.Media.SolidColorBrush = System.Windows.Media.Brushes.DeepPink
    Public Shared Property constSVG出力色 As System.Windows.Media.SolidColorBrush = System.Windows.Media.Brushes.Black
    Public Shared Property constSVG出力色補助線 As System.Windows.Media.SolidColorBrush = System.Windows.Media.Brushes.LightGray
    Public Shared Property constCanvas背景色 As System.Windows.Media.SolidColorBrush = System.Windows.Media.Brushes.Cornsilk

    Public Const constSVG線表示太さ As Integer = 3
    Public Const constSVG線出力太さ As Integer = 1
    ''' <summary>
    ''' Default values for コマンドボタン整列情報1 and 2; the shown code only stores these strings and does not
    ''' read them.
    ''' </summary>
    Public Const constボタン整列情報1 As String = "*5,BO,1,0,BO,13,10,BO,18,20,BO,BO,22,12,11,3,SP,6,24"
    Public Const constボタン整列情報2 As String = "*25,BO,2,4,BO,14,SP,BO,17,19,BO,BO,26,15,9,7,27,16,23,8,21"

    'ブロック移動用
    Public Const ブロックctrl_掴み距離初期値 As Integer = 3
    Public Const ブロックctrl_ベジエ精度初期値 As Integer = 3


    Public Shared Property マウスホイール向き反転 As Boolean = False
    Public Shared Property 背景画像ファイル名 As String
    Public Shared Property 背景表示ONOFF As Boolean = True
    Public Shared Property 陰線表示ONOFF As Boolean = False
    Public Shared Property ハンドル表示ONOFF As Boolean = True
    Public Shared Property ベジエ制御点表示ONOFF As Boolean = False
    Public Shared Property 全ポイント表示ONOFF As Boolean = True
    Public Shared Property 座標軸表示ONOFF As Boolean = True
    Public Shared Property 補助線表示ONOFF As Boolean = True
    Public Shared Property 縦軸で回転 As Boolean = False
    Public Shared Property コマンドボタンサイズ As Integer = constコマンドボタンサイズ中
    Public Shared Property コマンドボタン整列情報1 As String = constボタン整列情報1
    Public Shared Property コマンドボタン整列情報2 As String = constボタン整列情報2

    ''' <summary>
    ''' Starts at a literal 3 rather than constSVG線表示太さ, so editing that Const does not change this
    ''' start value.
    ''' </summary>
    Public Shared Property SVG表示_太さ As Integer = 3 '表示用
    Public Shared Property SVG表示_色 As System.Windows.Media.SolidColorBrush = constSVG表示色
    Public Shared Property SVG出力_太さ As Integer = 1 '出力用
    Public Shared Property SVG出力_色 As System.Windows.Media.SolidColorBrush = constSVG出力色
    Public Shared Property SVG出力_太さ補助線 As Integer = 1 '出力用
    Public Shared Property SVG出力_色補助線 As System.Windows.Media.SolidColorBrush = constSVG出力色補助線

    Public Shared Property 多角形塗りつぶしOpacity As Single = const多角形塗りつぶしOpacity
    ''' <summary>
    ''' Starts at a literal 2 rather than constモデル線_表示太さ.
    ''' </summary>
    Public Shared Property モデル線_表示太さ As Integer = 2
    Public Shared Property モデル線_表示色 As System.Windows.Media.SolidColorBrush = constモデル線_表示色
    Public Shared Property 補助線_表示太さ As Integer = 2
    Public Shared Property 補助線_表示色 As System.Windows.Media.SolidColorBrush = const補助線_表示色
    Public Shared Property 制御点表示McheckBox As Boolean = False
    Public Shared Property 開発用checkBox_三角形選択 As Boolean = False
    Public Shared Property モデル座標変更モード As Boolean = False

    Public Shared Property Canvas背景色 As System.Windows.Media.SolidColorBrush = constCanvas背景色


End Class

''' <summary>
''' Adorner whose OnRender draws or removes handle circles on MainW.canvas1 to match whether the
''' adorned element is visible.
''' </summary>
Public Class myAdorner
    Inherits System.Windows.Documents.Adorner
    ''' <summary>
    ''' Filled with exactly eight entries on each call to ハンドルポイント表示; each pos is the last canvas
    ''' position drawn for that handle.
    ''' </summary>
    Property Adornerハンドルポイント As List(Of AdornerハンドルClass) = New List(Of AdornerハンドルClass)

    Public Sub New(ByVal adornedElement As System.Windows.UIElement)
        MyBase.New(adornedElement)
    End Sub
    Public Sub ハンドルポイント削除()
        ' Walks backwards so that RemoveAt does not shift children that are still to be checked;
        ' the name test is late-bound through CObj.
        For i As Integer = GrobalProperties.MainW.canvas1.Children.Count - 1 To 0 Step -1
            If CObj(GrobalProperties.MainW.canvas1.Children(i)).name = "ado" Then
                GrobalProperties.MainW.canvas1.Children.RemoveAt(i)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Draws handles only when MainW.im1 has an image and 背景画像TB is visible. Example: left 100, top
    ''' 50 and a desired size of 200x100 put handle (1,0) at X=200+100=300 and Y=50+50=100.
    ''' </summary>
    Public Sub ハンドルポイント表示(ByRef _uiElem As FrameworkElement)

        Dim uiElem As FrameworkElement = _uiElem
        Dim canvas As System.Windows.Controls.Canvas = uiElem.Parent
        ' A Rect built from a Size sits at (0,0), so TopLeft is the origin, and the element's
        ' Canvas.Left and Canvas.Top are added later.
        Dim rect As System.Windows.Rect = New System.Windows.Rect(uiElem.DesiredSize)
        Dim top As Integer
        Dim left As Integer
        If GrobalProperties.MainW.im1.Source IsNot Nothing Then

            top = CInt(Canvas.GetTop(uiElem)) '背景画像の左上隅座標
            left = CInt(Canvas.GetLeft(uiElem)) '背景画像の左上隅座標

            ' Clearing first keeps the list at eight entries however often OnRender runs.
            Adornerハンドルポイント.Clear()
            'ハンドルポイントの個数と方向index指定
            Adornerハンドルポイント.Add(New AdornerハンドルClass(_x:=-1, _y:=-1))
            Adornerハンドルポイント.Add(New AdornerハンドルClass(_x:=0, _y:=-1))
            Adornerハンドルポイント.Add(New AdornerハンドルClass(_x:=1, _y:=-1))
            Adornerハンドルポイント.Add(New AdornerハンドルClass(_x:=-1, _y:=0))
            Adornerハンドルポイント.Add(New AdornerハンドルClass(_x:=1, _y:=0))
            Adornerハンドルポイント.Add(New AdornerハンドルClass(_x:=-1, _y:=1))
            Adornerハンドルポイント.Add(New AdornerハンドルClass(_x:=0, _y:=1))
            Adornerハンドルポイント.Add(New AdornerハンドルClass(_x:=1, _y:=1))

            If GrobalProperties.MainW.背景画像TB.Visibility = Visibility.Visible Then

                ハンドルポイント削除()

                For i As Integer = 0 To 7
                    Dim X As Integer, Y As Integer
                    ' A negative direction picks the left edge, zero the middle and a positive
                    ' value the right edge; the Y branch below does the same for top, middle and
                    ' bottom.
                    If Adornerハンドルポイント(i).x < 0 Then
                        X = CInt(rect.TopLeft.X)
                    ElseIf Adornerハンドルポイント(i).x = 0 Then
                        X = CInt(rect.TopLeft.X + rect.Width / 2)
                    Else
                        X = CInt(rect.TopRight.X)
                    End If
                    If Adornerハンドルポイント(i).y < 0 Then
                        Y = CInt(rect.TopLeft.Y)
                    ElseIf Adornerハンドルポイント(i).y = 0 Then
                        Y = CInt(rect.TopLeft.Y + rect.Height / 2)
                    Else
                        Y = CInt(rect.BottomLeft.Y)
                    End If
                    ' Canvas coordinates, with y growing downward.
                    Dim 点pos = New Point(X + left, Y + top)
                    Adornerハンドルポイント(i).pos = 点pos


                    '白で300%の円
                    GrobalProperties.MainW.DrawCircle2D(CSng(点pos.X), CSng(GrobalProperties.MainW.canvas1.ActualHeight - 点pos.Y), 7, Media.Brushes.White, 2, 2, False, "ado")

                    '水色で100%の円
                    GrobalProperties.MainW.DrawCircle2D(CSng(点pos.X), CSng(GrobalProperties.MainW.canvas1.ActualHeight - 点pos.Y), 4, Media.Brushes.LightSkyBlue, 2, 2, False, "ado")
                Next
            End If
        End If
    End Sub
    Protected Overrides Sub OnRender(drawingContext As System.Windows.Media.DrawingContext)
        MyBase.OnRender(drawingContext)
        'Adornerは邪魔者なので、RenderTransformは設定しないこと 表示されない

        ' canvas内の座標を取得
        Dim uiElem As FrameworkElement = AdornedElement
        ' Elements whose parent is not a Canvas are left alone; a hidden element has its circles
        ' removed and nothing new drawn.
        If TypeOf uiElem.Parent Is System.Windows.Controls.Canvas Then
            If uiElem.Visibility <> Visibility.Visible Then
                ハンドルポイント削除()
                Return
            End If
            ハンドルポイント表示(uiElem)
        End If
    End Sub
    ''' <summary>
    ''' x and y hold the direction (-1, 0 or 1); pos is set only by ハンドルポイント表示.
    ''' </summary>
    Public Class AdornerハンドルClass
        Property x As Integer
        Property y As Integer
        Property pos As Point
        Public Sub New(_x As Integer, _y As Integer)
            Me.x = _x
            Me.y = _y
        End Sub

    End Class
End Class

''' <summary>
''' Triangle record with three points, a cloned array of parent polygon segment indices, and a
''' distance used as the sort key. The constructor does not store ar1, and the clone keeps later
''' changes to the caller's array out.
''' </summary>
Public Class 構成要素三角形Class
    Implements IComparable
    Property 親多角形構成線分 As Integer()
    Property 点座標 As List(Of Drawing.Point)
    Property 距離 As Single  '三角形内の点の到達座標の時の親直線への距離で最大値
    ''' <summary>
    ''' 構成要素三角形Class コンストラクタ
    ''' </summary>
    ''' <param name="ar1">三角形内の点座標 最大3要素</param>
    ''' <param name="l">直線と点座標の距離-最大長さ</param>
    Public Sub New(ByRef ar1 As Integer(), ByRef ar2 As Integer(), l As Single,
                   po1 As Drawing.Point, po2 As Drawing.Point, po3 As Drawing.Point)
        点座標 = New List(Of Drawing.Point)
        点座標.Add(po1)
        点座標.Add(po2)
        点座標.Add(po3)
        親多角形構成線分 = CType(ar2.Clone, Integer())
        距離 = l
    End Sub

    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        Dim other As 構成要素三角形Class = TryCast(obj, 構成要素三角形Class)
        ' A non-triangle argument returns -1, so this instance sorts before it.
        If other Is Nothing Then
            Return -1
        End If
        ' 昇順
        If Me.距離 < other.距離 Then
            Return -1
        ElseIf Me.距離 > other.距離 Then
            Return 1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Joins the indices with ", ", for example {3,5,7} gives "3, 5, 7"; an empty array gives "".
    ''' </summary>
    Public Function get親多角形構成線分() As String
        Dim s As String = ""
        Dim i = 0
        For Each 値 In Me.親多角形構成線分
            If i > 0 Then
                s &= ", "
            End If
            s &= 値.ToString
            i = i + 1
        Next
        Return s
    End Function
    Public Overrides Function ToString() As String
        ' Gives text such as "L=1234.6 <3, 5, 7>" for a distance of 1234.56.
        Return String.Format("L={0:####.#} ", 距離) & "<" & get親多角形構成線分() & ">"
    End Function

End Class


''' <summary>
''' Bundles a triangle's three points with a two-point line and a 線2D_class value.
''' </summary>
Public Structure MouseOver三角形strc
    Property 構成三角形 As Tuple(Of System.Drawing.Point, System.Drawing.Point, System.Drawing.Point)
    Property 拡大前直線 As Tuple(Of System.Drawing.Point, System.Drawing.Point)
    Property 拡大前_線2D As 線2D_class
End Structure

''' <summary>
''' Line segment with its distance, source 線2D index and section index; sorting puts the largest
''' distance first.
''' </summary>
Public Structure 直線と距離Strc '座標と距離要素
    Implements IComparable
    Property 距離 As Single
    Property 直線要素 As Tuple(Of Drawing.Point, Drawing.Point)
    Property 親_線2D要素 As Integer
    Property 区間Index As Integer
    Public Function MakeClone() As 直線と距離Strc
        ' Tuple.Create makes a new tuple, and Drawing.Point is a structure, so the clone shares no
        ' reference with the original's tuple.
        Dim 新 As 直線と距離Strc = New 直線と距離Strc() With {
            .距離 = Me.距離,
            .直線要素 = Tuple.Create(Me.直線要素.Item1, Me.直線要素.Item2),
            .親_線2D要素 = Me.親_線2D要素,
            .区間Index = Me.区間Index
            }
        Return 新
    End Function

    Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        ' obj.距離 is read late-bound. Distances 2, 5, 3 sort to 5, 3, 2.
        If Me.距離 > obj.距離 Then
            '大きい順（降順）にソートさせる
            Return -1
        ElseIf Me.距離 < obj.距離 Then
            Return 1
        End If
        Return 0
    End Function
    Public Overrides Function ToString() As String
        ' Example: distance 3.14, edge 2, section 0 gives "直線 L=3.1 辺No.=2 区間Index=0".
        Return String.Format("直線 L={0:0.0} ", 距離) & "辺No.=" & 親_線2D要素 & " 区間Index=" & 区間Index
    End Function
End Structure
