' Builds one hover-aware entry for a ListBox as a vertical StackPanel holding two text labels, a
' faded grayscale copy of a picture, the full-colour picture and a pink border. The constructor
' loads both pictures through the two image helpers and sizes them. It then adds the children in
' display order and wires mouse handlers that drive the parent ListBox's selection. Both helpers
' substitute a placeholder image from the roaming folder when the picture file does not exist.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Input
Imports System.IO

Friend Class ListBoxItem_User2
    Inherits System.Windows.Controls.StackPanel

    Property im上 As Image = New Image

    Property im下 As Image = New Image

    Property lb1 As Label = New Label

    Property lb2 As Label = New Label

    Property bd1 As Border = New Border

    ''' <summary>
    ''' Position this item reports to the parent ListBox on hover, so it should equal the item's
    ''' actual position there for the right entry to be selected.
    ''' </summary>
    Property index As Integer


    Private Property ParentLB As ListBox

    Public Property 画像ファイル名 As String

    Public Property DATAファイル名 As String

    ''' <summary>
    ''' cont1 and cont2 become the two label texts, _Filename is the tooltip of the whole panel, and
    ''' _Filename_pict is the source for both pictures.
    ''' </summary>
    Sub New(LB As ListBox, _index As Integer, cont1 As String, cont2 As String, _Filename_pict As String, _Filename_data As String, _Filename As String)

        ' Cycle keeps Tab focus moving round this panel's children instead of leaving it.
        KeyboardNavigation.SetTabNavigation(Me, KeyboardNavigationMode.Cycle)
        '項目のインデックスを設定する
        index = _index

        'コントロールのツールチップを作成する
        MyBase.ToolTip = _Filename

        画像ファイル名 = _Filename_pict

        DATAファイル名 = _Filename_data

        'Listboxを作成
        Me.ParentLB = LB

        Me.Orientation = Orientation.Vertical
        Me.FlowDirection = FlowDirection.LeftToRight

        Me.VerticalAlignment = VerticalAlignment.Top
        Me.HorizontalAlignment = HorizontalAlignment.Left
        Me.Margin = New Thickness(0, 10, 0, 0)
        Me.Background = Brushes.BlanchedAlmond
        Dim tk0 As Thickness = New Thickness(2, 1, 2, 1)


        'メニュー項目を作成する
        im上 = create_image1(_Filename_pict)

        im下 = create_image2(_Filename_pict)

        im下.Width = 920
        ' Height follows width, so 920 / 2.3 gives about 400, and Stretch.Fill forces the picture
        ' to that box.
        im下.Height = im下.Width / 2.3
        im下.Margin = New Thickness(0, 0, 0, 0)
        im下.HorizontalAlignment = HorizontalAlignment.Left
        im下.VerticalAlignment = VerticalAlignment.Top
        im下.Opacity = 0.2

        im上.Width = 920
        im上.Height = im上.Width / 2.3
        im上.Margin = New Thickness(0, 0, 0, 0)
        im上.HorizontalAlignment = HorizontalAlignment.Left
        im上.VerticalAlignment = VerticalAlignment.Top
        im上.Opacity = 0.7
        im上.ToolTip = _Filename_pict

        ' Matching the picture's 920 by 400 size frames the same area as the images.
        bd1.Width = im上.Width
        bd1.Height = im上.Height
        bd1.Margin = New Thickness(0, 0, 0, 0)
        bd1.HorizontalAlignment = HorizontalAlignment.Left
        bd1.VerticalAlignment = VerticalAlignment.Top
        bd1.BorderThickness = New Thickness(3, 3, 3, 3)
        bd1.BorderBrush = Brushes.HotPink
        bd1.Opacity = 0.1


        lb1.Width = 300
        lb1.Content = cont1
        lb1.Height = 25
        lb1.Padding = New Thickness(20, 0, 0, 0)
        lb1.HorizontalAlignment = HorizontalAlignment.Left
        lb1.HorizontalContentAlignment = HorizontalAlignment.Left
        lb1.VerticalContentAlignment = VerticalAlignment.Center
        lb1.BorderThickness = New Thickness(0)
        lb1.Background = Nothing
        lb1.Foreground = Brushes.Black
        lb1.FontWeight = FontWeights.Normal
        lb1.Margin = tk0
        lb1.FontSize = 14

        lb2.Width = 300
        lb2.Content = cont2
        lb2.Height = 20
        lb2.Padding = New Thickness(30, 0, 0, 0)
        lb2.HorizontalAlignment = HorizontalAlignment.Left
        lb2.HorizontalContentAlignment = HorizontalAlignment.Left
        lb2.VerticalContentAlignment = VerticalAlignment.Center
        lb2.BorderThickness = New Thickness(1)
        lb2.BorderBrush = Brushes.Black
        lb2.Background = Nothing
        lb2.Foreground = Brushes.Sienna
        lb2.Margin = tk0
        lb2.FontSize = 12

        '作成した項目をこのStackPanelに追加する
        Me.Children.Add(lb1)
        Me.Children.Add(lb2)

        '作成した項目をこのStackPanelに追加する
        Me.Children.Add(im下)


        '作成した項目をこのStackPanelに追加する
        Me.Children.Add(im上)

        '作成した項目をこのStackPanelに追加する
        Me.Children.Add(bd1)

        'イベントハンドラを設定する
        AddHandler MouseEnter, AddressOf li_MouseEnter
        AddHandler MouseLeave, AddressOf li_MouseLeave

    End Sub

    'MouseEnterイベントハンドラ
    Private Sub li_MouseEnter(ByVal sender As Object, ByVal e As MouseEventArgs)

        '選択項目を変更する
        ParentLB.SelectedIndex = index

    End Sub

    'MouseLeaveイベントハンドラ
    Private Sub li_MouseLeave(ByVal sender As Object, ByVal e As MouseEventArgs)

        '選択をなしにする
        ParentLB.SelectedIndex = -1

    End Sub

    ''' <summary>
    ''' Returns a filled Image for a path and falls back to the placeholder if the file is absent or
    ''' cannot be loaded.
    ''' </summary>
    Public Function create_image1(fs As String) As Image

        Dim im = New Image
        Dim bi As BitmapImage = New BitmapImage
        Dim fs0 As String = GrobalProperties.MainW.roamingフォルダー名 & "\無画像1.png"

        ' A missing file is swapped for the placeholder before any URI is built.
        If Not File.Exists(fs) Then

            fs = fs0

        End If

        im.Visibility = Visibility.Visible
        im.Opacity = 1
        im.Stretch = Stretch.Fill


        ' A path that cannot form an absolute URI, or a load failure raised by EndInit, shows a
        ' message and loads the placeholder instead.
        Try

            bi.BeginInit()
            bi.UriSource = New System.Uri(fs, UriKind.Absolute)
            bi.EndInit()

        Catch ex As Exception

            MessageBox.Show(fs & "は無効なファイル名です。")

            bi = New BitmapImage
            bi.BeginInit()
            bi.UriSource = New System.Uri(fs0, UriKind.Absolute)
            bi.EndInit()

        End Try

        im.Source = bi

        create_image1 = im

    End Function


    ''' <summary>
    ''' Loads the picture like create_image1 but without a Try, so a failure surfaces in the
    ''' constructor, and returns a grayscale version.
    ''' </summary>
    Private Function create_image2(fs As String) As Image

        Dim im = New Image
        Dim bi As BitmapImage = New BitmapImage
        Dim fs0 As String = GrobalProperties.MainW.roamingフォルダー名 & "\無画像1.png"

        If Not File.Exists(fs) Then

            fs = fs0

        End If

        bi.BeginInit()
        bi.UriSource = New System.Uri(fs, UriKind.Absolute)
        bi.EndInit()

        Dim cb As New FormatConvertedBitmap()

        cb.BeginInit()
        cb.Source = bi
        ' Gray32Float conversion drops the colour, giving the dim grey layer under the colour
        ' picture.
        cb.DestinationFormat = PixelFormats.Gray32Float
        cb.EndInit()


        im.Stretch = Stretch.Fill
        im.Source = cb

        create_image2 = im

    End Function


End Class
