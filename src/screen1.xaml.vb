' Closes on a button click and, once loaded, shows the program version and fades the window in.
Imports System.Windows

Public Class screen1

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)


        Close()

    End Sub

    Async Sub screen1_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Label_v.Content = GrobalProperties.MainW.constProgramVersion

        ' Opacity grows 3% every 20 ms from 0.3, taking about 39 steps to reach 0.95, then snaps
        ' to 1.
        Dim i As Single = 0.3

        Do

            Await Task.Delay(20)

            Me.Opacity = i
            i = i * 1.03

        Loop While i < 0.95

        Me.Opacity = 1

    End Sub

End Class
