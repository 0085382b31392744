' Builds a screen-space axis marker and a default heart-shaped model made of handle points and
' connecting lines. 軸描画a projects the origin and a point along one axis through
' GrobalProperties.GLuProject. It scales the resulting screen direction to a 100-pixel line,
' shifted by the 2D pan. DrawObj_init empties the line list and both handle-point managers, then
' loads the startup XML from the roaming folder if it exists. The two キュアハート routines add vertex
' rings through ハンドルポイント管理.ハンドルポイントAdd, then add 線2D_class entries that refer to those vertices by
' position, so every index depends on the order of addition.
Imports System.IO
Imports System.Math
Imports System.Xml.Serialization
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
Imports OpenTK
Imports OpenTK.Graphics.OpenGL
Imports Vec = System.Windows.Media.Media3D.Vector3D
Imports Point = System.Drawing.Point
Imports System.Windows.Media.Animation

Partial Public Class MainWindow
    Inherits System.Windows.Window


    Private Sub 軸描画a(軸名 As String, color As Color)
        Dim 長さ! = 100
        Dim X_2Dlen!, Y_2Dlen!, a!

        Dim 軸方向Vec3 As Point3D = If(軸名 = "X", 新X軸方向, If(軸名 = "Y", 新Y軸方向, 新Z軸方向))
        Dim c As Point = GrobalProperties.GLuProject(0, 0, 0)
        Dim X1!, Y1! : X1 = c.X : Y1 = c.Y

        a = 0.001
        Do
            ' The probe distance grows tenfold (0.001, 0.01, …) until its projection is more than
            ' one pixel from the projected origin. If the factor passes 1e6 first, the probe is
            ' replaced by screen point (0,0).
            c = GrobalProperties.GLuProject(a * 軸方向Vec3.X, a * 軸方向Vec3.Y, a * 軸方向Vec3.Z)
            a *= 10
            If a > 1000000 Then
                c.X = 0 : c.Y = 0
                Exit Do
            End If
        Loop Until Abs(c.X - X1) > 1 Or Abs(c.Y - Y1) > 1
        ' b is |dx/dy| of the screen direction. X gets 100·|dx|/hypot(dx,dy) and Y gets X/b. For
        ' example, dx=3 and dy=4 give b=0.75, X=60 and Y=80.
        Dim b! = Abs((c.X - X1) / (c.Y - Y1))

        X_2Dlen = Sqrt(長さ ^ 2 * (b ^ 2 / (b ^ 2 + 1))) * Sign(c.X - X1)
        ' A NaN x part comes from a level axis (dy = 0, so b is infinite), which takes the full
        ' length in x; y then gets 0.
        If Single.IsNaN(X_2Dlen) Then X_2Dlen = 長さ * Sign(c.X - X1)
        ' A near-zero x part means a vertical axis (b≈0), so y takes the whole length instead of
        ' dividing by b.
        If Abs(X_2Dlen) < 0.00001 Then
            Y_2Dlen = Abs(長さ) * Sign(c.Y - Y1)
        Else
            Y_2Dlen = Abs(X_2Dlen / b) * Sign(c.Y - Y1)
        End If

        ' Pan moves only the start point; the direction and length computed above are unchanged.
        X1 += GrobalProperties.MainW.pan2D.X : Y1 += GrobalProperties.MainW.pan2D.Y
        DrawLine2D_2(New Point(X1, Y1), New Point(X1 + X_2Dlen, Y1 + Y_2Dlen), color, 1)
    End Sub

    ''' <summary>
    ''' Appends X, Y, Z to the end of pos by building a new array; ByRef lets the caller see the
    ''' longer array.
    ''' </summary>
    Private Sub point3D_add(ByRef pos() As Single, p3 As Point3D)
        Dim pos2(2) As Single
        pos2(0) = p3.X
        pos2(1) = p3.Y
        pos2(2) = p3.Z
        pos = pos.Concat(pos2).ToArray
    End Sub

    ''' <summary>
    ''' The line list and both managers are reset before the load, so the startup file fills empty
    ''' collections.
    ''' </summary>
    Private Sub DrawObj_init()
        線2D_arr.Clear()
        ハンドルポイント管理.init()
        円形ハンドルポイント管理.init()
        Dim path = roamingフォルダー名 + "\" + constスタートアップファイル名

        If File.Exists(path) Then
            ' The control is resized before the file is loaded.
            glControl_Resize()
            BT_load_Click_xml(path)
            ' After a startup file is loaded, the viewpoint-load button is disabled and dimmed.
            Button_視点ロード.IsEnabled = False
            Button_視点ロード.Opacity = 0.3
        End If

    End Sub

    Private Sub DrawObj_init_キュアハート()
        Dim 角!, 高さ! : Dim nn% = 1

        Dim 分割数% = 10 ' 頂点の数を変えたいときは、ここをいじる
        Dim R! = 3.7
        Dim 角_増!, z!, x!
        角_増 = PI * 2 / 分割数
        Dim 点1周の数% = 0

        '↓【頂点】
        For 角 = 0 To PI * 2 - 角_増 / 4 Step 角_増
            z = R * Sin(角)
            x = R * Cos(角)
            高さ = -0.1
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(z, 高さ, x), ハンドルポイント属性.通常, 点1周の数%, "")
        Next

        ' Vertices 10–19 sit on radius 5.3, half a step out of phase with the first ring.
        For 角 = 角_増 / 2 To PI * 2 + 角_増 / 2 - 角_増 / 4 Step 角_増
            z = 5.3 * Sin(角)
            x = 5.3 * Cos(角)
            高さ = -1.8
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(z, 高さ, x), ハンドルポイント属性.通常, 点1周の数%, "")
        Next

        ' Vertices 20–39 come in pairs at ±0.17 rad around the same half-step angles, on radius
        ' 4.7.
        For 角 = 角_増 / 2 To PI * 2 + 角_増 / 2 - 角_増 / 4 Step 角_増
            z = 4.7 * Sin(CSng(角 - 0.17)) : x = 4.7 * Cos(CSng(角 - 0.17)) : 高さ = -1.7
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(z, 高さ, x), ハンドルポイント属性.通常, 点1周の数%, "") '追加
            z = 4.7 * Sin(CSng(角 + 0.17)) : x = 4.7 * Cos(CSng(角 + 0.17)) : 高さ = -1.7
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(z, 高さ, x), ハンドルポイント属性.通常, 点1周の数%, "") '追加
        Next

        Dim 頂点数% = ハンドルポイント管理.ハンドルポイント.Count

        ' ■3D頂点
        Dim 腰まわりの円0 As New モデル作成_腰周りの円(1.1, 2, nn%)
        Dim 腰まわりの円1 As New モデル作成_腰周りの円(1.1, 1.8, nn%)

        '下部の外周
        For i = 0 To 分割数% - 1
            腰まわりの円0.上下にベジエ線接続(i, 2.8, 点1周の数%, 線2DType2.通常, 0.5)
        Next i

        '下部の内周
        For i = 分割数% To 分割数% * 2 - 1
            腰まわりの円0.上下にベジエ線接続(i, 4.5, 点1周の数%, 線2DType2.補助線, 0.5)
        Next

        ' Assuming the manager started empty, i=0 adds lines (0,20,10) and (1,21,10). At i=9 the
        ' end index wraps to 0, which closes the ring.
        Dim 頂点0% = 分割数%
        Dim 頂点2% = 頂点0% * 2
        Dim 頂点3%
        For i = 0 To 分割数% - 1
            頂点3% = i + 1
            If i > 分割数% - 2 Then 頂点3% = 0
            '3D辺ベジエ
            線2D_arr.Add(New 線2D_class(i, 頂点2%, 頂点0%, 線2DType1.ベジエ, 線2DType2.通常)) '外線
            線2D_arr.Add(New 線2D_class(頂点3%, 頂点2% + 1, 頂点0%, 線2DType1.ベジエ, 線2DType2.通常)) '内線
            頂点0% += 1
            頂点2% += 2
        Next

        '' ■蝶ネクタイ（リボン）
        分割数% = 50
        角_増 = PI * 2 / 分割数%
        R = 4.1
        ' With the 40 earlier vertices, the ribbon's inner ring (radius 4.1, tag "a") starts at
        ' index 40. Its outer ring (radius 4.6, tag "b", offset by half a step) follows at 90.
        Dim 上部の頂点 = ハンドルポイント管理.ハンドルポイント.Count
        For 角 = 0 To PI * 2 - 角_増 / 4 Step 角_増
            z = R * Sin(角) : x = R * Cos(角) : 高さ = -1.2
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(z, 高さ, x), ハンドルポイント属性.通常, 点1周の数%, "a")
        Next
        R = 4.6
        For 角 = 0 To PI * 2 - 角_増 / 4 Step 角_増
            z = R * Sin(角 + 角_増 / 2) : x = R * Cos(角 + 角_増 / 2) : 高さ = -1.9
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(z, 高さ, x), ハンドルポイント属性.通常, 点1周の数%, "b")
        Next
        Dim 頂点数二重目 = ハンドルポイント管理.ハンドルポイント.Count - 1
        頂点数二重目 = 上部の頂点
        Dim 頂点 As Integer

        ' Each inner vertex i links to outer vertex i+50 and to the next inner vertex. For
        ' example, i=40 gives (40,90,41), and the last pass, i=89, wraps its end to 40.
        For i = 頂点数二重目 To 頂点数二重目 + 分割数% - 1

            頂点 = i + 分割数%
            頂点3% = i + 1
            If i = 頂点数二重目 + 分割数% - 1 Then 頂点3% = 頂点数二重目
            '蝶（なみ）
            腰まわりの円1.上下にベジエ線接続(i, 3.4, 点1周の数%, 線2DType2.補助線, 0.5)
            線2D_arr.Add(New 線2D_class(i, 頂点, 頂点3%, 線2DType1.ベジエ, 線2DType2.通常)) '内線
        Next

        腰まわりの円0.連結()
        腰まわりの円1.連結()
        除外多角形.Add("1,11,62,42")
    End Sub
    ''' <summary>
    ''' Uses the same first 40 vertices, passing 0 instead of a ring count. It inserts vertices
    ''' 40–59 as half-step pairs on radii 3.7 and 4.4, which moves the ribbon to start at 60.
    ''' </summary>
    Private Sub DrawObj_init_キュアハートTest()
        Dim 角!, 高さ!

        Dim 分割数% = 10 ' 頂点の数を変えたいときは、ここをいじる
        Dim R! = 3.7
        Dim 角_増!, z!, x!
        角_増 = PI * 2 / 分割数%

        '↓【頂点】
        For 角 = 0 To PI * 2 - 角_増 / 4 Step 角_増
            z = R * Sin(角)
            x = R * Cos(角)
            高さ = -0.1
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(z, 高さ, x), ハンドルポイント属性.通常, 0, "")
        Next

        For 角 = 角_増 / 2 To PI * 2 + 角_増 / 2 - 角_増 / 4 Step 角_増
            z = 5.3 * Sin(角)
            x = 5.3 * Cos(角)
            高さ = -1.8
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(z, 高さ, x), ハンドルポイント属性.通常, 0, "")
        Next

        For 角 = 角_増 / 2 To PI * 2 + 角_増 / 2 - 角_増 / 4 Step 角_増
            z = 4.7 * Sin(CSng(角 - 0.17)) : x = 4.7 * Cos(CSng(角 - 0.17)) : 高さ = -1.7
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(z, 高さ, x), ハンドルポイント属性.通常, 0, "") '追加
            z = 4.7 * Sin(CSng(角 + 0.17)) : x = 4.7 * Cos(CSng(角 + 0.17)) : 高さ = -1.7
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(z, 高さ, x), ハンドルポイント属性.通常, 0, "") '追加
        Next

        ' With an empty manager, this is 40 here and 円弧の頂点数 is 60.
        Dim 三角の頂点数0 = ハンドルポイント管理.ハンドルポイント.Count
        For 角 = 角_増 / 2 To PI * 2 + 角_増 / 2 - 角_増 / 4 Step 角_増
            z = R * Sin(角)
            x = R * Cos(角)
            高さ = -0.1
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(z, 高さ, x), ハンドルポイント属性.通常, 0, "")

            z = 4.4 * Sin(角)
            x = 4.4 * Cos(角)
            高さ = -0.7
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(z, 高さ, x), ハンドルポイント属性.通常, 0, "")
        Next
        Dim 円弧の頂点数 = ハンドルポイント管理.ハンドルポイント.Count


        Dim 腰まわりの円 = 分割数%

        Dim 頂点0% = 分割数%
        Dim 頂点2% = 頂点0% * 2
        Dim 頂点3%
        For i = 0 To 分割数% - 1
            頂点3% = i + 1
            If i > 分割数% - 2 Then 頂点3% = 0
            '3D辺ベジエ
            線2D_arr.Add(New 線2D_class(i, 頂点2%, 頂点0%, 線2DType1.ベジエ, 線2DType2.通常)) '外線
            線2D_arr.Add(New 線2D_class(頂点3%, 頂点2% + 1, 頂点0%, 線2DType1.ベジエ, 線2DType2.通常)) '内線
            頂点0% += 1
            頂点2% += 2
        Next

        腰まわりの円 = 分割数%
        ' i runs 40, 42, …, 58 and links each pair (i, i+1). The third index runs 10 through 19.
        For i = 三角の頂点数0 To 円弧の頂点数 - 1 Step 2
            線2D_arr.Add(New 線2D_class(i, i + 1, 腰まわりの円, 線2DType1.ベジエ, 線2DType2.補助線)) '内線
            腰まわりの円 += 1
        Next

        '' ■蝶ネクタイ（リボン）
        分割数% = 50
        角_増 = PI * 2 / 分割数%
        R = 4.1
        For 角 = 0 To PI * 2 - 角_増 / 4 Step 角_増
            z = R * Sin(角) : x = R * Cos(角) : 高さ = -1.2
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(z, 高さ, x), ハンドルポイント属性.通常, 0, "")
        Next
        R = 4.6
        For 角 = 0 To PI * 2 - 角_増 / 4 Step 角_増
            z = R * Sin(角 + 角_増 / 2) : x = R * Cos(角 + 角_増 / 2) : 高さ = -1.9
            ハンドルポイント管理.ハンドルポイントAdd(New Point3D(z, 高さ, x), ハンドルポイント属性.通常, 0, "")
        Next
        Dim 頂点数二重目 = ハンドルポイント管理.ハンドルポイント.Count - 1
        頂点数二重目 = 円弧の頂点数
        Dim 頂点 As Integer

        ' Inner vertex i links to outer vertex i+50, but every i with i Mod 5 = 2 (62, 67, …) is
        ' left without a line.
        For i = 頂点数二重目 To 頂点数二重目 + 分割数% - 1

            頂点 = i + 分割数%
            頂点3% = i + 1
            If i = 頂点数二重目 + 分割数% - 1 Then 頂点3% = 頂点数二重目
            '蝶（なみ）
            If i Mod 5 <> 2 Then
                線2D_arr.Add(New 線2D_class(i, 頂点, 頂点3%, 線2DType1.ベジエ, 線2DType2.通常))
            End If
        Next

        '' ハートの上部直線
        線2D_arr.Add(New 線2D_class(8, 0, 9, 線2DType1.直線, 線2DType2.通常)) '内線
        線2D_arr.Add(New 線2D_class(0, 0, 1, 線2DType1.直線, 線2DType2.通常)) '内線
        線2D_arr.Add(New 線2D_class(1, 0, 2, 線2DType1.直線, 線2DType2.通常)) '内線
        線2D_arr.Add(New 線2D_class(8, 0, 0, 線2DType1.直線, 線2DType2.通常)) '内線
        線2D_arr.Add(New 線2D_class(8, 0, 2, 線2DType1.直線, 線2DType2.通常)) '内線

    End Sub
End Class
