Partial Public Class MainWindow

    Inherits System.Windows.Window

    ''' <summary>
    ''' Y軸まわりの輪の、半径r・高さy・角度(度、0は+Z向き)に点を足し、その番号を返す。
    ''' </summary>
    Public Function Setハンドルポイントat度(r As Single, y As Single, 角度 As Single, 系統 As Integer) As Integer
        ' Converts degrees to radians, with sin giving X and cos giving Z. So 0° lands at (0, y,
        ' r) and 90° lands at (r, y, 0).
        Dim rad As Double = Math.PI / 180 * 角度
        ハンドルポイント管理.ハンドルポイントAdd(New Media3D.Point3D(r * Math.Sin(rad), y, r * Math.Cos(rad)), ハンドルポイント属性.通常, 系統, "")
        ' Count - 1 is the new point's index only when ハンドルポイントAdd appends exactly one point at
        ' the end.
        Return ハンドルポイント管理.ハンドルポイント.Count - 1
    End Function

    ''' <summary>
    ''' i1からi2へのベジエ線。制御点は二点の中点の向きで、Y軸からの距離r、高さy。
    ''' </summary>
    Public Sub ベジエ線追加(i1 As Integer, i2 As Integer, r As Single, y As Single, 線type As 線2DType2, 系統 As Integer)
        Dim p1 = ハンドルポイント管理.ハンドルポイント(i1).point_3D
        Dim p2 = ハンドルポイント管理.ハンドルポイント(i2).point_3D
        ' The summed X and Z are twice the midpoint, which has the same direction, so no halving
        ' is needed before taking the angle.
        Dim ix = Setハンドルポイントat度(r, y, atn2ToJiaodu(p1.X + p2.X, p1.Z + p2.Z), 系統)
        線2D_arr.Add(New 線2D_class(i1, ix, i2, 線2DType1.ベジエ, 線type))
    End Sub

    ''' <summary>
    ''' ベジエ線追加の制御点の高さを二点の平均にしたもの。
    ''' </summary>
    Public Sub ベジエ線追加_平均高さ(i1 As Integer, i2 As Integer, r As Single, 線type As 線2DType2, 系統 As Integer)
        ' For example, with i1 at height 2 and i2 at height 6, the control point sits at height 4.
        Dim n = ハンドルポイント管理.ハンドルポイント
        ベジエ線追加(i1, i2, r, (n(i1).point_3D.Y + n(i2).point_3D.Y) / 2, 線type, 系統)
    End Sub

    ''' <summary>
    ''' ベジエ線追加_平均高さで、制御点の系統はi1の系統。
    ''' </summary>
    Public Sub ベジエ線追加_起点系統(i1 As Integer, i2 As Integer, r As Single, 線type As 線2DType2)
        ベジエ線追加_平均高さ(i1, i2, r, 線type, ハンドルポイント管理.ハンドルポイント(i1).系統)
    End Sub

    ''' <summary>
    ''' This returns no index; the point is found again by its name through ハンドルポイント名index.
    ''' </summary>
    Public Sub Setハンドルポイント(x As Single, y As Single, z As Single, 系統 As Integer, name As String)
        ハンドルポイント管理.ハンドルポイントAdd(New Media3D.Point3D(x, y, z), ハンドルポイント属性.通常, 系統, name)
    End Sub

    ''' <summary>
    ''' 名前の点の番号。同じ名前が複数あれば最後に足した点、無ければ-1。
    ''' </summary>
    Private Function ハンドルポイント名index(name As String) As Integer
        ' FindLastIndex searches from the end, so a later point with the same name hides an
        ' earlier one.
        Return ハンドルポイント管理.ハンドルポイント.FindLastIndex(Function(h) h.name = name)
    End Function

    ''' <summary>
    ''' Setハンドルポイントで付けた名前で、起点・制御点・終点を結ぶ線を足す。
    ''' </summary>
    Public Sub 線2D_arr_Add2(起点 As String, 制御点 As String, 終点 As String, type1 As 線2DType1, type2 As 線2DType2)
        線2D_arr.Add(New 線2D_class(ハンドルポイント名index(起点), ハンドルポイント名index(制御点), ハンドルポイント名index(終点), type1, type2))
    End Sub

    ''' <summary>
    ''' 名前の点をY軸へ半分寄せた点(targetに入れる)と、その間の制御点を足し、寄せた点から名前の点へ補助線を引く。
    ''' </summary>
    Public Sub 寄せ点と補助線追加(name As String, target As List(Of Integer), type1 As 線2DType1, 系統 As Integer)
        Dim i0 = ハンドルポイント名index(name)
        ' For a point at (4,1,8), the two added points are (2,1,4) and (3,1,6). The height stays
        ' the same.
        Dim p = ハンドルポイント管理.ハンドルポイント(i0).point_3D
        ハンドルポイント管理.ハンドルポイントAdd(New Media3D.Point3D(p.X / 2, p.Y, p.Z / 2), ハンドルポイント属性.通常, 系統, "")
        ハンドルポイント管理.ハンドルポイントAdd(New Media3D.Point3D(p.X * 0.75, p.Y, p.Z * 0.75), ハンドルポイント属性.通常, 系統, "")
        ' ix is the 0.75 point, used as the control point. ix - 1 is the half point, which goes
        ' into target and starts the line.
        Dim ix = ハンドルポイント管理.ハンドルポイント.Count - 1
        target.Add(ix - 1)
        線2D_arr.Add(New 線2D_class(ix - 1, ix, i0, type1, 線2DType2.補助線))
    End Sub

End Class
