Imports System.Windows
Imports System.Windows.Controls
Imports OpenTK.Graphics.OpenGL
Imports OpenTK
Imports OpenTK.Graphics.Egl
Imports System.Windows.Media.Media3D

Partial Public Class MainWindow

End Class
