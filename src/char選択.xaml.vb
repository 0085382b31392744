' Model-selection window that shows a list of ListBoxItem_User2 entries, each with two stacked
' images and a label. The caller fills listbox1 and then calls char選択後処理 for tab cycling and row
' striping. After the window closes, the caller reads the chosen file names and 終了モード. 終了モード stays
' 0 unless the user confirms an item by click or Enter, which sets it to 1 and closes the window.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class char選択
    Public Sub New()
        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub

    Public Property Title初期値 As String = "モデル選択"
    Public Property 選択された画像ファイル名 As String = ""
    Public Property 選択されたDATAファイル名 As String = ""
    Public Property 終了モード As Integer = 0

#Region "キー"
    ''' <summary>
    ''' Runs on PreviewKeyDown, so these keys are handled before listbox1 processes them. Nothing
    ''' happens while no item is selected.
    ''' </summary>
    Private Sub MainWindow_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.PreviewKeyDown
        Dim nowKey As Key = e.Key
        Dim nowIndex As Integer = listbox1.SelectedIndex

        If nowIndex >= 0 Then
            If nowKey = Key.Up Then
                ' Up moves to the next index and wraps from the last item to 0. Down moves
                ' backwards and wraps from 0 to the last item.
                nowIndex += 1
                If nowIndex > listbox1.Items.Count - 1 Then nowIndex = 0
                listbox1.SelectedIndex = nowIndex
            End If
            If nowKey = Key.Down Then
                nowIndex -= 1
                If nowIndex < 0 Then nowIndex = listbox1.Items.Count - 1
                listbox1.SelectedIndex = nowIndex
            End If
            If nowKey = Key.Enter Then
                e.Handled = True
                ' The mouse handler ignores both of its arguments, so passing Nothing reuses its
                ' commit-and-close logic.
                listbox1_MouseLeftButtonUp(Nothing, Nothing)
            End If
        End If
    End Sub
#End Region

#Region "char後処理"
    Public Sub char選択後処理()

        'タブ反応
        KeyboardNavigation.SetTabNavigation(listbox1, KeyboardNavigationMode.Cycle)

        Dim NowBrush As BrushConverter = New BrushConverter
        Dim cnt As Integer = 0
        ' Every item in listbox1 must be a ListBoxItem_User2, or the loop cast fails. Even indices
        ' 0, 2, 4 get the tinted background and odd indices get white.
        For Each li As ListBoxItem_User2 In listbox1.Items
            If cnt Mod 2 = 0 Then
                li.Background = NowBrush.ConvertFrom("#FFF0F9F8")
            Else
                li.Background = Brushes.White
            End If
            cnt += 1
        Next

    End Sub
#End Region

#Region "charサイズ変更"
    Private Async Sub char選択_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        ' Awaiting a short background delay lets the resize settle first. The layout code after
        ' the Await resumes on the UI thread.
        Await Task.Run(Sub()
                           System.Threading.Thread.Sleep(10)
                       End Sub)

        listbox1.Width = Me.ActualWidth - 40
        listbox1.Height = Me.ActualHeight - 20
        For Each li As ListBoxItem_User2 In listbox1.Items
            ' Example: at ActualWidth 400, listbox1 is 360 wide, each item is 333, and each image
            ' is 323 wide and about 140.43 high, so the item is about 190.43 high.
            li.Width = listbox1.Width - 27
            li.im上.Width = li.Width - 10
            li.im上.Height = li.im上.Width * 0.4347826086956522
            li.im下.Width = li.Width - 10
            li.im下.Height = li.im下.Width * 0.4347826086956522
            li.Height = li.im上.Height + 50
            ' A negative top margin equal to im下's height pulls im上, and bd1 below, up so that
            ' they overlap im下.
            li.im上.Margin = New Thickness(0, -li.im下.Height, 0, 0)
            li.bd1.Width = li.im下.Width
            li.bd1.Height = li.im下.Height
            li.bd1.Margin = New Thickness(0, -li.im下.Height, 0, 100)

        Next

    End Sub

#End Region

#Region "リストボックス選択"
    Private Sub listbox1_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles listbox1.SelectionChanged
        For cnt As Integer = 0 To listbox1.Items.Count - 1
            Dim li As ListBoxItem_User2 = listbox1.Items(cnt)
            ' Only the selected item gets the large red bold label and a fully opaque bd1. Every
            ' other item's bd1 drops to 0.1 opacity, and im上 stays fully opaque in both cases.
            If cnt = listbox1.SelectedIndex Then
                li.lb1.Foreground = Brushes.Red
                li.lb1.FontSize = 18
                li.lb1.FontWeight = FontWeights.UltraBold
                li.im上.Opacity = 1
                li.bd1.Opacity = 1
            Else
                li.lb1.Foreground = Brushes.Black
                li.lb1.FontSize = 14
                li.lb1.FontWeight = FontWeights.Normal
                li.im上.Opacity = 1
                li.bd1.Opacity = 0.1
            End If
        Next
    End Sub

    Private Sub listbox1_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles listbox1.MouseLeftButtonUp
        ' A click that leaves nothing selected does nothing, so the window stays open with 終了モード
        ' still 0.
        If listbox1.SelectedIndex >= 0 Then
            Dim li As ListBoxItem_User2 = listbox1.SelectedItem

            選択された画像ファイル名 = li.画像ファイル名
            選択されたDATAファイル名 = li.DATAファイル名
            終了モード = 1

            Me.Close()
        End If

    End Sub
#End Region
End Class
