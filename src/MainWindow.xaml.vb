' Holds the state of the main WPF window: model name and comment, startup file name, roaming and
' save folders, the loaded file name and its display scale, a shared list of excluded polygon
' names, the drawn 2D lines, the bitmap shown on screen, and pairs of axis direction vectors with
' their initial values. It also imports the Win32 SetDllDirectory function. The WithEvents fields
' hold the window's menu, image, buttons, sliders, labels and list box, so handlers declared with
' Handles on those fields receive their events.
Imports System.IO 'ファイル書き込み
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows.Media.Effects
Imports System.Windows.Threading
Imports WriteableBitmapEx
Imports System.Windows.Media.Animation
Imports OpenTK.Graphics.OpenGL
Imports System.Windows.Media.Media3D
Imports System.Windows.Interop
Imports System.Runtime.InteropServices

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated>
Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' CharSet.Unicode binds to the wide-character SetDllDirectoryW entry point, and SetLastError
    ''' lets Marshal.GetLastWin32Error give the reason after a False return; the path it sets
    ''' applies to the whole process.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="SetDllDirectory", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Shared Function SetDllDirectory(ByVal lpPathName As String) As Boolean
    End Function

    Public Property constProgramVersion As String = "Ver. 1.0"
    ''' <summary>
    ''' Created empty by the initializer, so it is never Nothing unless a caller assigns Nothing.
    ''' </summary>
    Public Property 線2D_arr As New List(Of 線2D_class)


    ''' <summary>
    ''' Shared, so every MainWindow instance reads and changes this same list of names.
    ''' </summary>
    Shared Property 除外多角形 As New List(Of String)

    Public Property モデル名 As String = ""
    Public Property モデルコメント As String = ""

    Public Property constスタートアップファイル名 As String = "StartUp.xml"
    Public Property roamingフォルダー名 As String
    Public Property 保存先フォルダー As String

    Public Property 読み込まれたファイル名 As String = ""
    ''' <summary>
    ''' A value of 1 means coordinates computed after loading are not rescaled.
    ''' </summary>
    Public Property ロード後表示倍率 As Single = 1 'ロード後にnew座標を計算する用で、ロード時に初期化される


    Private Property DropShadowEffect_user1 As New DropShadowEffect

    Public Property WriteableBitmap_user As WriteableBitmap 'ソースとして設定され、表示される

    ''' <summary>
    ''' There is no As clause, and Option Infer does not apply to properties, so this property and
    ''' the five below are typed Object and hold a boxed Point3D; reading X, Y or Z needs a cast or
    ''' late binding, and each read of the structure is a copy.
    ''' </summary>
    Public Property 新X軸方向 = New Point3D(1, 0, 0)
    ''' <summary>
    ''' The initial values differ in length from the unit vectors: 5 for X and Y, 9 for Z.
    ''' </summary>
    Private Property X軸方向初期値 = New Point3D(5, 0, 0)
    Public Property 新Y軸方向 = New Point3D(0, 1, 0)
    Private Property Y軸方向初期値 = New Point3D(0, 5, 0)
    Public Property 新Z軸方向 = New Point3D(0, 0, 1)
    Private Property Z軸方向初期値 = New Point3D(0, 0, 9)

    ''' <summary>
    ''' The ! suffix makes this a Single; multiplying by it twice gives 1.69, and dividing by it the
    ''' same number of times returns to the starting value.
    ''' </summary>
    Public Const const接近倍率変化度 = 1.3!


    '================================================================================


    '----------------------------------------------
    ' サブツール プロパティ
    '----------------------------------------------

    '================================================================================================

    Friend WithEvents grid1 As Global.System.Windows.Controls.Grid
    ''' <summary>
    ''' WithEvents means assigning a new control to one of these fields detaches the Handles-based
    ''' handlers from the old control and attaches them to the new one.
    ''' </summary>
    Friend WithEvents Menu1 As Global.System.Windows.Controls.Menu
    Friend WithEvents imgTarget As Global.System.Windows.Controls.Image
    Friend WithEvents Button_多角形解除 As Global.System.Windows.Controls.Button
    Friend WithEvents Button_XMLセーブ As Global.System.Windows.Controls.Button
    Friend WithEvents Button_XMLロード As Global.System.Windows.Controls.Button
    Friend WithEvents Button_XML結合 As Global.System.Windows.Controls.Button
    Friend WithEvents Button_背景画像モード As Global.System.Windows.Controls.Button
    Friend WithEvents Button_セーブSVG As Global.System.Windows.Controls.Button
    Friend WithEvents Button_設定 As Global.System.Windows.Controls.Button
    Friend WithEvents Button_デフォルトモード As Global.System.Windows.Controls.Button
    Friend WithEvents Button_背景画像表示切替 As Global.System.Windows.Controls.Button
    Friend WithEvents Button_ハンドル設定 As Global.System.Windows.Controls.Button
    Friend WithEvents Button_ハンドル表示 As Global.System.Windows.Controls.Button
    Friend WithEvents Button_ポイント表示 As Global.System.Windows.Controls.Button
    Friend WithEvents Button_陰線表示 As Global.System.Windows.Controls.Button
    Friend WithEvents Button_ベジエ制御点表示 As Global.System.Windows.Controls.Button
    Friend WithEvents Button_座標軸表示 As Global.System.Windows.Controls.Button
    Friend WithEvents Button_補助線表示 As Global.System.Windows.Controls.Button
    Friend WithEvents Button_縦軸で回転 As Global.System.Windows.Controls.Button
    Friend WithEvents Button_線選択解除 As Global.System.Windows.Controls.Button
    Friend WithEvents Button_モデルフォルダー As Global.System.Windows.Controls.Button
    Friend WithEvents Button_モデル選択 As Global.System.Windows.Controls.Button
    Friend WithEvents Button_モデル追加 As Global.System.Windows.Controls.Button
    Friend WithEvents Button_視点セーブ As Global.System.Windows.Controls.Button
    Friend WithEvents Button_視点ロード As Global.System.Windows.Controls.Button
    Friend WithEvents Button_視点モデル初期化 As Global.System.Windows.Controls.Button
    Friend WithEvents Button_視点初期化 As Global.System.Windows.Controls.Button
    Friend WithEvents Button_モデル上 As Global.System.Windows.Controls.Button
    Friend WithEvents Button_モデル横 As Global.System.Windows.Controls.Button
    Friend WithEvents Button_Yを上に As Global.System.Windows.Controls.Button
    Friend WithEvents Button終了 As Global.System.Windows.Controls.Button
    Friend WithEvents LB_視点Y回転 As Global.System.Windows.Controls.Label
    Friend WithEvents slider_X変更 As Global.System.Windows.Controls.Slider
    Friend WithEvents LB_X変更 As Global.System.Windows.Controls.Label
    Friend WithEvents slider_Y変更 As Global.System.Windows.Controls.Slider
    Friend WithEvents LB_Y変更 As Global.System.Windows.Controls.Label
    Friend WithEvents slider_Z変更 As Global.System.Windows.Controls.Slider
    Friend WithEvents LB_Z変更 As Global.System.Windows.Controls.Label
    Friend WithEvents LB_ズーム As Global.System.Windows.Controls.Label
    Friend WithEvents LB_揺さぶり回転 As Global.System.Windows.Controls.Label
    Friend WithEvents ListBox1 As Global.System.Windows.Controls.ListBox
    Friend WithEvents TextBlock_掴み距離 As Global.System.Windows.Controls.TextBlock
    Friend WithEvents LB_url As Global.System.Windows.Controls.Label
    Friend WithEvents TextBlock_ベジエ As Global.System.Windows.Controls.TextBlock
    Friend WithEvents ButtonLBClear As Global.System.Windows.Controls.Button

    ''' <summary>
    ''' Defaults to False.
    ''' </summary>
    Private _contentLoaded As Boolean

End Class
