''' <summary>
''' _2lines holds two strings and an availability flag; it shows as "s1 - s2" and counts as an end
''' marker when both strings are empty. 頂点Class holds four Point3D corners, all starting at the
''' origin, and has one setter per corner and axis. Point3D is a structure, so the property returns
''' a copy. Each setter therefore changes one coordinate on a local copy and writes the whole point
''' back through the property.
''' </summary>
Public Class _2lines
    Public Property IsAvailable As Boolean
    Public Property s1 As String
    Public Property s2 As String

    ''' <summary>
    ''' Resets to the state in which IsEnd returns True and IsAvailable is False.
    ''' </summary>
    Public Sub init()
        IsAvailable = False
        s1 = ""
        s2 = ""
    End Sub
    Public Overrides Function ToString() As String

        Return s1 & " - " & s2

    End Function
    Public Function IsEnd() As Boolean
        ' VB string equality treats Nothing as equal to "", so a fresh instance whose strings were
        ' never set also counts as an end marker.
        Return s1 = "" And s2 = ""
    End Function
End Class

Public Class 頂点Class
    Public Property point0 As Media3D.Point3D
    Public Property point1 As Media3D.Point3D
    Public Property point2 As Media3D.Point3D
    Public Property point3 As Media3D.Point3D

    Public Sub setPoint0_X(si As Single)
        ' Assigning point0.X directly would only change a temporary copy, so the copy is edited
        ' and then stored back; the eleven setters below follow the same pattern, widening the
        ' Single to Double.
        Dim 作p0 = point0
        作p0.X = si
        point0 = 作p0
    End Sub
    Public Sub setPoint0_Y(si As Single)
        Dim 作p0 = point0
        作p0.Y = si
        point0 = 作p0
    End Sub
    Public Sub setPoint0_Z(si As Single)
        Dim 作p0 = point0
        作p0.Z = si
        point0 = 作p0
    End Sub


    Public Sub setPoint1_X(si As Single)
        Dim 作p1 = point1
        作p1.X = si
        point1 = 作p1
    End Sub
    Public Sub setPoint1_Y(si As Single)
        Dim 作p1 = point1
        作p1.Y = si
        point1 = 作p1
    End Sub
    Public Sub setPoint1_Z(si As Single)
        Dim 作p1 = point1
        作p1.Z = si
        point1 = 作p1
    End Sub

    Public Sub setPoint2_X(si As Single)
        Dim 作p2 = point2
        作p2.X = si
        point2 = 作p2
    End Sub
    Public Sub setPoint2_Y(si As Single)
        Dim 作p2 = point2
        作p2.Y = si
        point2 = 作p2
    End Sub
    Public Sub setPoint2_Z(si As Single)
        Dim 作p2 = point2
        作p2.Z = si
        point2 = 作p2
    End Sub

    Public Sub setPoint3_X(si As Single)
        Dim 作p3 = point3
        作p3.X = si
        point3 = 作p3
    End Sub
    Public Sub setPoint3_Y(si As Single)
        Dim 作p3 = point3
        作p3.Y = si
        point3 = 作p3
    End Sub
    Public Sub setPoint3_Z(si As Single)
        Dim 作p3 = point3
        作p3.Z = si
        point3 = 作p3
    End Sub
    Public Sub New()

        point0 = New Media3D.Point3D(0, 0, 0)
        point1 = New Media3D.Point3D(0, 0, 0)
        point2 = New Media3D.Point3D(0, 0, 0)
        point3 = New Media3D.Point3D(0, 0, 0)

    End Sub
End Class
