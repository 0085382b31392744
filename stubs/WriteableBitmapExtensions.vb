' Stand-in for the WriteableBitmapEx library, which no registry here serves. It holds only the
' members the program calls, and they set real pixels in the bitmap's back buffer (Pbgra32).
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Namespace System.Windows.Media.Imaging

    Public NotInheritable Class BitmapFactory
        Public Shared Function [New](pixelWidth As Integer, pixelHeight As Integer) As WriteableBitmap
            Return New WriteableBitmap(Math.Max(pixelWidth, 1), Math.Max(pixelHeight, 1), 96, 96, PixelFormats.Pbgra32, Nothing)
        End Function
    End Class

    Public Module WriteableBitmapExtensions

        <Extension>
        Public Sub Clear(bmp As WriteableBitmap, color As Color)
            Dim c = ToPixel(color)
            bmp.Lock()
            For y = 0 To bmp.PixelHeight - 1
                For x = 0 To bmp.PixelWidth - 1
                    SetPixel(bmp, x, y, c)
                Next
            Next
            Unlock(bmp)
        End Sub

        ''' <summary>
        ''' A line of the given width, drawn as filled squares along it (no anti-aliasing).
        ''' </summary>
        <Extension>
        Public Sub DrawLineAa(bmp As WriteableBitmap, x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer, color As Color, strokeThickness As Integer)
            Dim n = Math.Max(Math.Abs(x2 - x1), Math.Abs(y2 - y1))
            Dim w = Math.Max(strokeThickness, 1), half = w \ 2
            Dim c = ToPixel(color)
            bmp.Lock()
            For i = 0 To n
                Dim t = If(n = 0, 0.0, i / n)
                Dim x = CInt(x1 + (x2 - x1) * t), y = CInt(y1 + (y2 - y1) * t)
                For dy = -half To w - 1 - half
                    For dx = -half To w - 1 - half
                        SetPixel(bmp, x + dx, y + dy, c)
                    Next
                Next
            Next
            Unlock(bmp)
        End Sub

        <Extension>
        Public Sub FillEllipseCentered(bmp As WriteableBitmap, xc As Integer, yc As Integer, xr As Integer, yr As Integer, color As Color)
            Dim c = ToPixel(color)
            bmp.Lock()
            For y = -yr To yr
                For x = -xr To xr
                    If xr = 0 OrElse yr = 0 OrElse (x * x) / (xr * xr) + (y * y) / (yr * yr) <= 1 Then SetPixel(bmp, xc + x, yc + y, c)
                Next
            Next
            Unlock(bmp)
        End Sub

        ''' <summary>Premultiplied BGRA of the colour, as Pbgra32 stores it.</summary>
        Private Function ToPixel(color As Color) As Integer
            Dim a As Integer = color.A
            Dim r = color.R * a \ 255, g = color.G * a \ 255, b = color.B * a \ 255
            Return (a << 24) Or (r << 16) Or (g << 8) Or b
        End Function

        ''' <summary>Writes one pixel into the locked back buffer; points off the bitmap are skipped.</summary>
        Private Sub SetPixel(bmp As WriteableBitmap, x As Integer, y As Integer, c As Integer)
            If x < 0 OrElse y < 0 OrElse x >= bmp.PixelWidth OrElse y >= bmp.PixelHeight Then Return
            Marshal.WriteInt32(bmp.BackBuffer, y * bmp.BackBufferStride + x * 4, c)
        End Sub

        Private Sub Unlock(bmp As WriteableBitmap)
            bmp.AddDirtyRect(New Int32Rect(0, 0, bmp.PixelWidth, bmp.PixelHeight))
            bmp.Unlock()
        End Sub

    End Module

End Namespace
