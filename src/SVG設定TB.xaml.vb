Public Class SVG設定TB

    Public Property Is画面表示 As Boolean
    ''' <summary>
    ''' The sections prepared for export. DrawObj empties it, so it always matches the drawing on screen.
    ''' </summary>
    Public Property ZIndexObj_直線_SVG As New List(Of 直線と距離Strc)
    Private 終了 As Boolean = False

    Public Sub SetVisible()
        Me.Visibility = Visibility.Visible
        Me.Activate()
        Is画面表示 = True
    End Sub

    Public Sub _close()
        終了 = True
        Me.Close()
    End Sub

    ' The user's close only hides the window.
    Private Sub SVG設定TB_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        If 終了 Then Exit Sub
        e.Cancel = True
        Me.Visibility = Visibility.Hidden
        Is画面表示 = False
    End Sub

    Private Sub SVG設定TB_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Slider_SVG.Value = 設定.SVG出力_太さ
    End Sub

    ' ValueChanged also fires while the XAML is loaded; only the user's changes are stored.
    Private Sub Slider_SVG_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles Slider_SVG.ValueChanged
        If Me.IsLoaded Then 設定.SVG出力_太さ = CInt(Slider_SVG.Value)
    End Sub

    ''' <summary>
    ''' Copies the sections left visible by the last drawing and shows them over the model.
    ''' </summary>
    Private Sub Bt_SVG作成_Click(sender As Object, e As RoutedEventArgs) Handles Bt_SVG作成.Click
        ZIndexObj_直線_SVG.Clear()
        For Each z In DrawObj_New.ZIndexObj_直線
            Dim l As 線2D_class = MainW.線2D_arr(z.親_線2D要素)
            If l.ベジエ構成区間表示(z.区間Index) AndAlso (l.type2 <> 線2DType2.補助線 OrElse 設定.補助線表示ONOFF) Then
                ZIndexObj_直線_SVG.Add(z.MakeClone())
                Dim p1 = DrawObj_New.Y方向反転移動(z.直線要素.Item1)
                Dim p2 = DrawObj_New.Y方向反転移動(z.直線要素.Item2)
                MainW.canvas1.Children.Add(New Line With {.X1 = p1.X, .Y1 = p1.Y, .X2 = p2.X, .Y2 = p2.Y,
                    .Stroke = 設定.SVG表示_色, .StrokeThickness = 設定.SVG表示_太さ, .Name = "SVG"})
            End If
        Next
        label1.Content = ZIndexObj_直線_SVG.Count & " 本の線分"
        Slider_SVG.IsEnabled = True
        Bt_SVG保存.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Writes one line per prepared section, in canvas coordinates, on a document the size of the canvas.
    ''' </summary>
    Private Sub Bt_SVG保存_Click(sender As Object, e As RoutedEventArgs) Handles Bt_SVG保存.Click
        Dim dlg As New Microsoft.Win32.SaveFileDialog()
        dlg.Title = "SVGファイルのセーブ"
        dlg.Filter = "SVGファイル (*.svg)|*.svg|全てのファイル (*.*)|*.*"
        If dlg.ShowDialog() <> True Then Exit Sub

        Dim w As Integer = CInt(MainW.canvas1.ActualWidth)
        Dim h As Integer = CInt(MainW.canvas1.ActualHeight)
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("<?xml version=""1.0"" encoding=""UTF-8""?>")
        sb.AppendLine(String.Format("<svg xmlns=""http://www.w3.org/2000/svg"" width=""{0}"" height=""{1}"" viewBox=""0 0 {0} {1}"">", w, h))
        For Each z In ZIndexObj_直線_SVG
            Dim 色 As String = get色名16進数(設定.SVG出力_色)
            Dim 太さ As Integer = 設定.SVG出力_太さ
            If MainW.線2D_arr(z.親_線2D要素).type2 = 線2DType2.補助線 Then
                色 = get色名16進数(設定.SVG出力_色補助線)
                太さ = 設定.SVG出力_太さ補助線
            End If
            Dim p1 = DrawObj_New.Y方向反転移動(z.直線要素.Item1)
            Dim p2 = DrawObj_New.Y方向反転移動(z.直線要素.Item2)
            sb.AppendLine(String.Format("<line x1=""{0}"" y1=""{1}"" x2=""{2}"" y2=""{3}"" stroke=""{4}"" stroke-width=""{5}"" />", p1.X, p1.Y, p2.X, p2.Y, 色, 太さ))
        Next
        sb.AppendLine("</svg>")
        IO.File.WriteAllText(dlg.FileName, sb.ToString())

        label1.Content = IO.Path.GetFileName(dlg.FileName) & " に保存しました"
    End Sub

End Class
