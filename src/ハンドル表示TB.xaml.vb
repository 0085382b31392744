Public Class ハンドル表示TB

    Public Property Is画面表示 As Integer

    Private Is終了 As Boolean = False

    Public Sub SetVisible()
        ListBox_refresh()
        Me.Show()
        Is画面表示 = 1
    End Sub

    ' One row per ring. A copy, since the shared list is cleared and refilled in place.
    Public Sub ListBox_refresh()
        ListBox1.ItemsSource = 円形ハンドルポイント管理.円形ハンドルポイント_arr.ToList()
    End Sub

    ' The binding has already written IsShow1 when Click is raised.
    Private Sub CheckBox_Click(sender As Object, e As RoutedEventArgs)
        MainW.DrawObj(0)
    End Sub

    ' The user's close only hides; _close closes for good.
    Private Sub ハンドル表示TB_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        If Is終了 Then Return
        e.Cancel = True
        Me.Hide()
        Is画面表示 = 0
    End Sub

    Public Sub _close()
        Is終了 = True
        Me.Close()
    End Sub

End Class
