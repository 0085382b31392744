''' <summary>
''' Flat data holder for saving. L2D copies the index and type fields of a 線2D_class, and HP copies
''' the position, type and 系統 of a ハンドルポイントclass into plain properties. The outer class holds lists
''' of both, along with text fields and the 除外多角形 strings.
''' </summary>
Public Class ぷりスカ保存用10
    Public Class L2D
        Public Property tp1 As Integer
        Public Property tp2 As Integer
        Public Property qix As Integer
        Public Property cix As Integer
        Public Property zix As Integer
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Maps 起点Index to qix, 終点Index to zix and 制御点Index to cix.
        ''' </summary>
        Public Sub New(ByRef k0 As 線2D_class)
            qix = k0.起点Index
            zix = k0.終点Index
            cix = k0.制御点Index
            tp1 = k0.type1
            tp2 = k0.type2
        End Sub
    End Class
    Public Class HP
        Public Property p3 As Windows.Media.Media3D.Point3D
        Public Property tp As Integer
        Public Property ch As Integer
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Copies only the 3D point, type and 系統; the 2D point, selection and name are not kept.
        ''' </summary>
        Public Sub New(ByRef k0 As ハンドルポイントclass)
            p3 = k0.point_3D
            tp = k0.type
            ch = k0.系統
        End Sub
    End Class
    Public Property maker As String = ""
    Public Property name As String = ""
    Public Property content As String = ""
    Public Property view保存情報 As String
    Public Property 線2D As List(Of L2D) = New List(Of L2D)
    Public Property po3D As List(Of HP) = New List(Of HP)
    Public Property 除外多角形 As List(Of String) = New List(Of String)
End Class
