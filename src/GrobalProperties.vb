' Holds the shared state for a 3D view and gives math and formatting helpers that read it. The
' state is the combined view-projection matrix, the viewport rectangle, model rotation angles and
' curve settings. GLuProject sends a world point through the identity modelview and then
' Mat4_viewProjection, divides by w, and maps the result into Mat4_Viewport. Mat4_viewProjection
' and Mat4_Viewport must be assigned before projecting; with the all-zero default viewport every
' visible point lands on (0,0). The other helpers sample Hermite curves, intersect a line with a
' plane, rotate points by degree angles and format values as text.
Imports System.Windows.Media.Media3D

Public Class GrobalProperties
    Public Shared Property MainW As MainWindow
    Public Shared Property roaming As String = "vendor.example\ぷりスカ"
    Public Shared Property Reg_key As String = "Software\vendor.example\ぷりスカ"

    Public Shared Property Mat4_viewProjection As OpenTK.Matrix4 = OpenTK.Matrix4.Identity
    ''' <summary>
    ''' Declared without a type, so it is held as Object: a 0.75 radian field of view, aspect 1,
    ''' near plane 0.001 and far plane 200.
    ''' </summary>
    Public Shared Property projectionMatrix = OpenTK.Matrix4.CreatePerspectiveFieldOfView(0.75F, 1.0F, 0.001F, 200.0F) 'シーン移動
    Public Shared Property Model_X軸回転角度 As Single = 0.0F 'シーン移動
    Public Shared Property Model_Y軸回転角度 As Single = 0.0F 'シーン移動
    Public Shared Property Model_Z軸回転角度 As Single = 0.0F 'シーン移動
    ''' <summary>
    ''' Read by GLuProject as x, y, width and height of the target area; all four are zero until
    ''' assigned.
    ''' </summary>
    Public Shared Property Mat4_Viewport As Integer() = New Integer(3) {}
    Public Shared Property Mat4_単位modelview As Single() = {1.0F, 0.0F, 0.0F, 0.0F,
                                                            0.0F, 1.0F, 0.0F, 0.0F,
                                                            0.0F, 0.0F, 1.0F, 0.0F,
                                                            0.0F, 0.0F, 0.0F, 1.0F}

    ''ベジエ計算分割数
    Public Shared Property ベジエ分割数 As Integer = 8
    Public Shared Property 三角形配列 As New List(Of 三角形Structure)
    ''ハンドル分割数
    Public Shared Property ハンドル分割数min As Integer = 3
    Public Shared Property ハンドル分割数max As Integer = 10

    ''' <summary>
    ''' Two decimals with axis prefixes, e.g. (1.5, -2, 12) gives "X1.50 , Y-2.00 , Z12.00".
    ''' </summary>
    Public Shared Function showVector3D(v3 As System.Windows.Media.Media3D.Point3D) As String
        Dim ary As String() = {""}
        ary(0) &= String.Format("X{0:##0.00}", v3.X) & " , "
        ary(0) &= String.Format("Y{0:##0.00}", v3.Y) & " , "
        ary(0) &= String.Format("Z{0:##0.00}", v3.Z)
        Return ary(0)
    End Function
    Public Shared Function showVector3D4(v3 As System.Windows.Media.Media3D.Point3D) As String
        Dim ary As String() = {""}
        ary(0) &= String.Format("{0:0.0000}", v3.X) & ","
        ary(0) &= String.Format("{0:0.0000}", v3.Y) & ","
        ary(0) &= String.Format("{0:0.0000}", v3.Z)
        Return ary(0)
    End Function

    ''' <summary>
    ''' Point coordinates are integers, so the ".0" is fixed, e.g. (3,4) gives "3.0,4.0".
    ''' </summary>
    Public Shared Function showVector2D2(po As System.Drawing.Point) As String
        Dim ary As String() = {""}
        ary(0) &= String.Format("{0:0.0}", po.X) & ","
        ary(0) &= String.Format("{0:0.0}", po.Y)
        Return ary(0)
    End Function


    ''' <summary>
    ''' v0 and v1 arrive as handle positions and are turned into tangents relative to p0 and p1; the
    ''' structures are passed by value, so the caller's copies stay unchanged.
    ''' </summary>
    Public Shared Function getHermiteCurvePoints(p0 As Point3D, v0 As Vector3D, p1 As Point3D, v1 As Vector3D, steps As Integer) As List(Of Point3D)
        Dim p點配列 As New List(Of Point3D)

        v0.X = v0.X - p0.X
        v0.Y = v0.Y - p0.Y
        v0.Z = v0.Z - p0.Z
        v1.X = v1.X - p1.X
        v1.Y = v1.Y - p1.Y
        v1.Z = v1.Z - p1.Z

        ' Samples t evenly from 0 to 1 inclusive; steps=1 gives t=0/0=NaN, and steps of 0 or less
        ' returns an empty list.
        For i = 0 To steps - 1
            Dim t As Double = CDbl(i) / CDbl(steps - 1)
            Dim t2 As Double = t * t
            Dim t3 As Double = t * t * t

            ' With steps=3, t=0.5 gives h1=0.5, h2=0.5, h3=0.125, h4=-0.125; t=0 returns p0
            ' exactly and t=1 returns p1.
            Dim h1 As Double = 2 * t3 - 3 * t2 + 0 + 1
            Dim h2 As Double = -2 * t3 + 3 * t2
            Dim h3 As Double = t3 - 2 * t2 + t
            Dim h4 As Double = t3 - t2

            Dim x As Double = p0.X * h1 + p1.X * h2 + v0.X * h3 + v1.X * h4
            Dim y As Double = p0.Y * h1 + p1.Y * h2 + v0.Y * h3 + v1.Y * h4
            Dim z As Double = p0.Z * h1 + p1.Z * h2 + v0.Z * h3 + v1.Z * h4

            p點配列.Add(New Point3D(x, y, z))
        Next
        Return p點配列
    End Function

    Public Shared Function 交点計算(pa As Point3D, pb As Point3D, pc As Point3D, pd As Point3D, pf As Point3D) As Point3D
        Dim f_dX, f_dY, f_dZ, f_dd As Single
        ' Normal of the plane through pa, pb, pc as the cross product (pb-pa)×(pc-pa); collinear
        ' points give a zero normal.
        f_dX = (pb.Y - pa.Y) * (pc.Z - pa.Z) - (pc.Y - pa.Y) * (pb.Z - pa.Z)
        f_dY = (pb.Z - pa.Z) * (pc.X - pa.X) - (pc.Z - pa.Z) * (pb.X - pa.X)
        f_dZ = (pb.X - pa.X) * (pc.Y - pa.Y) - (pc.X - pa.X) * (pb.Y - pa.Y)
        f_dd = -(f_dX * pa.X + f_dY * pa.Y + f_dZ * pa.Z)

        ' Fraction along pd→pf where the line meets the plane, worked in Single. Plane z=0,
        ' pd=(0,0,2) and pf=(0,0,-2) give -(2)/(-4)=0.5 and the point (0,0,0). A line parallel to
        ' the plane makes the divisor zero.
        Dim f_延長率 As Single = -(f_dX * pd.X + f_dY * pd.Y + f_dZ * pd.Z + f_dd) _
                                / (f_dX * (pf.X - pd.X) + f_dY * (pf.Y - pd.Y) + f_dZ * (pf.Z - pd.Z))
        Dim x, y, z As Single
        x = f_延長率 * (pf.X - pd.X) + pd.X
        y = f_延長率 * (pf.Y - pd.Y) + pd.Y
        z = f_延長率 * (pf.Z - pd.Z) + pd.Z
        Return New Point3D(x, y, z)
    End Function

    ''' <summary>
    ''' Point3D をVector3に変換
    ''' </summary>
    Public Shared Function Vector単位延長化(V3 As Point3D) As Point3D
        ' Uses double-precision OpenTK vectors so the scaled unit-length result keeps Point3D's
        ' precision.
        Dim v0 As OpenTK.Vector3d = New OpenTK.Vector3d(V3.X, V3.Y, V3.Z)
        Dim v11 = v0.Normalized
        Return New Point3D(v11.X, v11.Y, v11.Z)
    End Function


    ''' <summary>
    ''' True means the magnitude is below 1e-7 and is treated as zero; GLuProject uses this to
    ''' reject w values near zero.
    ''' </summary>
    Public Shared Function Is_error(si As Single) As Boolean
        Dim If_error As Boolean
        If Math.Abs(si) < 0.0000001 Then
            If_error = True
        Else
            If_error = False
        End If
        Return If_error
    End Function

    ''' <summary>
    ''' Copied row by row, but matijI reads flat arrays column by column, so the product computes
    ''' v·M in OpenTK's row-vector convention.
    ''' </summary>
    Public Shared Function mat4ToSingleArray(m4 As OpenTK.Matrix4) As Single()
        Dim Single_Mat As Single() = {m4.M11, m4.M12, m4.M13, m4.M14,
                                        m4.M21, m4.M22, m4.M23, m4.M24,
                                        m4.M31, m4.M32, m4.M33, m4.M34,
                                        m4.M41, m4.M42, m4.M43, m4.M44
                                        }
        Return Single_Mat
    End Function

    ''' <summary>
    ''' Column-major index with l rows, e.g. row 1, column 2 of a 4-row matrix is 1+4*2=9.
    ''' </summary>
    Public Shared Function matijI(i As Integer, j As Integer, l As Integer) As Integer
        Return i + l * j
    End Function

    ' 行列とベクトルの積(l,m,n)　=(j行0列　複数行数の行列,j個の成分のベクトル,結果の行列)
    Public Shared Function mult_matrixIJK(A As Single(),
                                    B As Single(),
                                    C As Single(),
                                    I As Integer, J As Integer, K As Integer) As Single()
        'C[l行n列]= A[l行m列]*B[m行n列]
        For ii = 0 To I - 1
            For kk = 0 To K - 1
                C(matijI(ii, kk, I)) = 0
                For jj = 0 To J - 1
                    C(matijI(ii, kk, I)) += A(matijI(ii, jj, I)) * B(matijI(jj, kk, J))
                Next
            Next
        Next
        Return C
    End Function
    '4x4の正方行列に ベクトル(4,1)を掛け算(Multiply)し、結果の行列(4,1)を返す 
    Public Shared Function mult_matrix_vec41(A As Single(),
                                    B As Single(),
                                    C As Single()) As Single()
        ' With K=1 only C(0) to C(3) are written, as one column.
        Return mult_matrixIJK(A, B, C, 4, 4, 1)
    End Function

    ''' <summary>
    ''' worldX,Y,z 座標から、Form/Button/Picture 相対座標を取得する
    ''' 先にControlのサイズ及び、位置が確定していることが必須です。
    ''' </summary>
    Public Shared Function GLuProject(wldX As Single, wldY As Single, wldZ As Single) As System.Drawing.Point
        '参照　https://www.opengl.org/sdk/docs/man2/xhtml/gluProject.xml
        Dim input As Single() = {wldX, wldY, wldZ, 1}
        ' Scratch buffers for the modelview result and the clip-space result.
        Dim temp As Single() = New Single(3) {}
        Dim output As Single() = New Single(3) {}

        ' Only wldX is checked; (-1,-1) is the sentinel for "not projectable".
        If Single.IsNaN(wldX) Then
            'Form/Button/Picture　の座標範囲内にないものは NaN が入っている。
            Return New System.Drawing.Point(-1, -1)
        End If

        '平行移動、スケール変更をfloat配列に対し、掛け算
        mult_matrix_vec41(Mat4_単位modelview, input, temp)
        '視線行列及

        mult_matrix_vec41(mat4ToSingleArray(Mat4_viewProjection), temp, output)

        ' A NaN, near-zero or negative w means the point is on or behind the eye plane, so the
        ' same sentinel is returned.
        If Single.IsNaN(output(3)) Then
            Return New System.Drawing.Point(-1, -1)
        ElseIf Is_error(output(3)) Then
            Return New System.Drawing.Point(-1, -1)
        ElseIf output(3) < 0.00001 Then
            Return New System.Drawing.Point(-1, -1)
        Else
            ' Perspective divide gives normalized coordinates, where -1..1 spans the viewport.
            output(0) /= output(3)
            output(1) /= output(3)
            output(2) /= output(3)
        End If

        Dim wx, Wy As Single
        ' Viewport (0,0,800,600) with x=0.5 gives 0+800*1.5/2=600. No y flip is applied, so y
        ' grows upward with the normalized y.
        wx = Mat4_Viewport(0) + Mat4_Viewport(2) * (output(0) + 1) / 2
        Wy = Mat4_Viewport(1) + Mat4_Viewport(3) * (output(1) + 1) / 2
        ' The Single values are converted to Integer by rounding, not truncation.
        Return New System.Drawing.Point(wx, Wy)
    End Function
    Public Shared Function GLuProject(v3 As OpenTK.Vector3) As System.Drawing.Point
        Return GLuProject(v3.X, v3.Y, v3.Z)
    End Function
    Public Shared Function GLuProject(v3 As System.Windows.Media.Media3D.Point3D) As System.Drawing.Point
        ' Narrowing Double to Single here can lose precision for large coordinates.
        Return GLuProject(CSng(v3.X), CSng(v3.Y), CSng(v3.Z))
    End Function

    Public Shared Function rotateF(po As Single(), th_X As Single, th_Y As Single, th_Z As Single) As Single()
        'xは手前に座標を　-に移動
        '角度をラジアンに変換
        Dim rad_X As Single = th_X * Math.PI * 2 / 360.0
        Dim rad_Y As Single = th_Y * Math.PI * 2 / 360.0
        Dim rad_Z As Single = th_Z * Math.PI * 2 / 360.0

        Dim temp_po As Single() = New Single(2) {}
        Dim px, py, pz As Single
        px = po(0)
        py = po(1)
        pz = po(2)

        'X座標は変化せず
        temp_po(0) = px
        ' X rotation first; (0,1,0) with th_X=90 becomes about (0,0,1), with tiny non-zero
        ' residues from the floating-point cosine.
        temp_po(1) = py * Math.Cos(rad_X) - pz * Math.Sin(rad_X)
        temp_po(2) = py * Math.Sin(rad_X) + pz * Math.Cos(rad_X)

        'Y軸回転
        px = temp_po(0)
        py = temp_po(1)
        pz = temp_po(2)

        temp_po(0) = px * Math.Cos(rad_Y) + pz * Math.Sin(rad_Y)
        temp_po(1) = py
        temp_po(2) = -px * Math.Sin(rad_Y) + pz * Math.Cos(rad_Y)
        'Z軸回転
        px = temp_po(0)
        py = temp_po(1)
        pz = temp_po(2)

        ' Z rotation is applied last, so the order X, Y, Z determines the result for combined
        ' angles.
        temp_po(0) = px * Math.Cos(rad_Z) - py * Math.Sin(rad_Z)
        temp_po(1) = px * Math.Sin(rad_Z) + py * Math.Cos(rad_Z)
        temp_po(2) = pz

        Return temp_po
    End Function
    ''' <summary>
    ''' 色名 #FF 00 FF 割当
    ''' </summary>
    Public Shared Function get色名16進数(br As System.Windows.Media.SolidColorBrush) As String
        ' Alpha is dropped, e.g. R=255, G=0, B=128 gives "#FF0080".
        Dim c1 = br.Color
        Return String.Format("#{0:X2}{1:X2}{2:X2}", c1.R, c1.G, c1.B)
    End Function

End Class
