''' <summary>
''' Keeps the shared list of handle points. All members are Shared, and New calls init, so creating
''' an instance empties the list.
''' </summary>
Public Class ハンドルポイント管理
    Public Shared Property ハンドルポイント As List(Of ハンドルポイントclass) = New List(Of ハンドルポイントclass)

    Sub New()
        init()

    End Sub
    Public Shared Sub init()
        ハンドルポイント.Clear()

    End Sub
    Public Shared Sub ハンドルポイントAdd(po3 As Windows.Media.Media3D.Point3D, _type As ハンドルポイント属性, 系統 As Integer, _name As String)
        Dim ver As ハンドルポイントclass = New ハンドルポイントclass()
        ver.point_3D = po3
        ver.type = _type
        ver.系統 = 系統
        ver.name = _name
        ハンドルポイント.Add(ver)
    End Sub

    ''' <summary>
    ''' Matches by reference, not by position, and returns -1 when k is not in the list.
    ''' </summary>
    Public Shared Function get_index(k As ハンドルポイントclass) As Integer
        Dim i As Integer
        For Each item In ハンドルポイント
            If item Is k Then
                Return i
            End If
            i += 1
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Adds v unless an existing point lies within 0.001 of it, in which case that point's index is
    ''' returned and v is not added. For example, with 3 points and none nearby, v is appended and 3
    ''' is returned.
    ''' </summary>
    Public Shared Function 追加(v As ハンドルポイントclass) As Integer
        Dim index = 0
        For Each kk In ハンドルポイント
            If GrobalProperties.MainW.GetDistance3D(kk.point_3D, v.point_3D) < 0.001 Then
                Return index
            End If
            index += 1
        Next
        ハンドルポイント.Add(v)
        Return index
    End Function

End Class
