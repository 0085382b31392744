''' <summary>
''' A single editable handle point. It holds its 3D position, a 2D point, the position from before a
''' drag, its attribute type, 系統 and selection state, and it shows them as text for display or
''' debugging.
''' </summary>
Public Class ハンドルポイントclass

    Public Property point_3D As Windows.Media.Media3D.Point3D
    Public Property point_2D As System.Drawing.Point
    Public Property ドラッグ前point_3D As Windows.Media.Media3D.Point3D
    Public Property type As ハンドルポイント属性 = ハンドルポイント属性.通常
    Public Property Is制御点 As Boolean = False '&H10ビット 制御点
    ''' <summary>
    ''' -1 until a 系統 is assigned.
    ''' </summary>
    Public Property 系統 As Integer = -1
    Public Property selected As Boolean
    Public Property name As String
    Sub New(po As Windows.Media.Media3D.Point3D)

        point_3D = po
        selected = False
    End Sub

    Sub New()
        type = ハンドルポイント属性.通常
        selected = False
        type = ハンドルポイント属性.通常

    End Sub
    ''' <summary>
    ''' Selected point (1.24, 0, 10) with 系統 2 gives "T1.2 0.0 10.0  系統：2 type：" and then the type;
    ''' the double space comes from the space after each coordinate.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim t As String = ""
        If selected = True Then
            t = t & "T"
        Else
            t = t & "F"
        End If
        t = t & String.Format("{0:##0.0} ", point_3D.X)
        t = t & String.Format("{0:##0.0} ", point_3D.Y)
        t = t & String.Format("{0:##0.0} ", point_3D.Z)

        t = t & " 系統：" & 系統
        t = t & " type：" & type

        Return t
    End Function
End Class
