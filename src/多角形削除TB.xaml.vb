Public Class 多角形削除TB

    Public Property Is画面表示 As Integer
    Private Is終了 As Boolean

    Public Sub SetVisible()
        SetItemSource()
        Me.Visibility = Visibility.Visible
        Is画面表示 = 1
    End Sub

    ' Lists a copy, so a later change to 除外多角形 shows only after the next call.
    Public Sub SetItemSource()
        listbox1.ItemsSource = MainWindow.除外多角形.ToList()
    End Sub

    ''' <summary>
    ''' The user's close only hides the window; _close closes it for good.
    ''' </summary>
    Private Sub 多角形削除TB_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        If Is終了 Then Exit Sub
        e.Cancel = True
        Me.Visibility = Visibility.Hidden
        Is画面表示 = 0
    End Sub

    Public Sub _close()
        Is終了 = True
        Me.Close()
    End Sub

    '選択した多角形を元に戻す
    Private Sub BT_戻す_Click(sender As Object, e As RoutedEventArgs) Handles BT_戻す.Click
        If listbox1.SelectedItem Is Nothing Then Exit Sub
        Dim s As String = listbox1.SelectedItem.ToString()
        MainWindow.除外多角形.Remove(s)
        組み合わせテストClass.除外多角形戻し(s)
        SetItemSource()
        MainW.DrawObj(0)
    End Sub

End Class
