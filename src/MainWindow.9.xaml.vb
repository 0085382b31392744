Imports OpenTK.Graphics.OpenGL
Imports System.Windows.Threading
Imports System.Windows.Ink

Partial Public Class MainWindow

    Inherits System.Windows.Window
End Class
