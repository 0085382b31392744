Imports System.Windows

Class Application

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        ' The new window becomes the application's MainWindow before it is shown, at startup.
        MainWindow = New MainWindow
        MainWindow.Show()
    End Sub

End Class
