Imports System.ComponentModel
Imports Microsoft.Win32

Public Class 背景画像Toolbox

    Private Is終了 As Boolean = False

    Private Sub Button_参照_Click(sender As Object, e As RoutedEventArgs) Handles Button_参照.Click
        Dim ofd As New OpenFileDialog
        ofd.Title = "背景画像"
        ofd.Filter = "画像ファイル (*.jpg;*.jpeg;*.png;*.bmp;*.gif)|*.jpg;*.jpeg;*.png;*.bmp;*.gif"
        If ofd.ShowDialog() <> True Then
            Return
        End If
        背景画像_参照(ofd.FileName)
    End Sub

    ''' <summary>
    ''' An empty name, as on the first run, leaves im1 without a picture.
    ''' </summary>
    Public Sub 背景画像_参照(fn As String)
        設定.背景画像ファイル名 = fn
        表示設定反映()
        If fn = "" Then
            MainW.im1.Source = Nothing
            Labelファイル名.Content = ""
            Return
        End If

        ' OnLoad reads the whole file now, so the file stays unlocked.
        Dim bi As New BitmapImage
        bi.BeginInit()
        bi.CacheOption = BitmapCacheOption.OnLoad
        bi.UriSource = New Uri(fn, UriKind.Absolute)
        bi.EndInit()
        MainW.im1.Source = bi

        Labelファイル名.Content = IO.Path.GetFileName(fn)
        Labelファイル名.ToolTip = fn

        ' The adorner redraws the handles for the new picture.
        MainW.myAdorner1.InvalidateVisual()
    End Sub

    Private Sub 表示設定反映() Handles sli1.ValueChanged, cbox縦横比固定.Checked, cbox縦横比固定.Unchecked
        MainW.im1.Opacity = sli1.Value
        If cbox縦横比固定.IsChecked.Value Then
            MainW.im1.Stretch = Stretch.Uniform
        Else
            MainW.im1.Stretch = Stretch.Fill
        End If
    End Sub

    '閉じるボタンでは隠してデフォルトモードに戻る
    Private Sub 背景画像Toolbox_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If Is終了 Then Return
        e.Cancel = True
        MainW.Button_初期モード_Click1(Nothing, Nothing)
    End Sub

    Public Sub _close()
        Is終了 = True
        Me.Close()
    End Sub

End Class
