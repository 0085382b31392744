' Reads triangles and polyface-mesh data from an ASCII DXF file into shared state. readDXF clears
' the shared lists, then DXF解析Lv1 walks the file as group-code/value line pairs. It hands 3DFACE
' entities to DXF解析Lv2, which adds triangles to GrobalProperties.三角形配列, and POLYLINE entities to
' DXF解析_POLYLINE, which reads the header counts and passes the vertex run to DXF解析Lv3. DXF解析Lv3
' fills 頂点arr and 接続線arr. All the parsers share one pushed-back pair in 一つ前のdata, so a pair that
' ends one parser is read again by the next one.
Imports System.Xml.Serialization
Imports System.Xml
Imports System.IO
Imports System.Runtime.Serialization

Public Class DXF入出力
    Private Shared Property _3DFACE_Count As Integer 'of 3d_Faceの個数
    ''' <summary>
    ''' One-pair pushback slot: readback fills it, read2Lines returns it before reading the file,
    ''' and each parser clears it once it starts handling a pair.
    ''' </summary>
    Public Shared Property 一つ前のdata As _2lines = New _2lines()
    ''' <summary>
    ''' Counts from a POLYLINE header: 頂点数 from group 71 and 面数 from group 72, both zeroed on group
    ''' 70.
    ''' </summary>
    Public Shared Property 頂点数 As Integer
    Public Shared Property 面数 As Integer
    ''' <summary>
    ''' Counts the face records that carried at least one index in groups 71–74.
    ''' </summary>
    Public Shared Property 面数2 As Integer = 0
    Public Shared Property 頂点arr As List(Of 頂点Class)
    ''' <summary>
    ''' Edges as pairs of vertex indexes from face records, kept as the file numbers them rather
    ''' than shifted to zero.
    ''' </summary>
    Public Shared Property 接続線arr As List(Of Tuple(Of Integer, Integer))

    ''' <summary>
    ''' Resets vertices, edges, 三角形配列 and the pushed-back pair only. 面数2 and the 3DFACE count keep
    ''' growing across calls.
    ''' </summary>
    Public Shared Sub readDXF(fs As String)
        GrobalProperties.三角形配列.Clear()
        DXF入出力.頂点arr = New Generic.List(Of 頂点Class)()
        DXF入出力.接続線arr = New List(Of Tuple(Of Integer, Integer))
        DXF入出力.一つ前のdata.init()
        ReadLine(fs)
    End Sub

    Public Shared Sub ReadLine(TextFile As String)
        ' File.OpenText reads the file as UTF-8, and the Using block closes it when parsing ends.
        Using reader As StreamReader = File.OpenText(TextFile)
            DXF解析Lv1(reader)
        End Using
    End Sub

    ''' <summary>
    ''' Stops at end of file. A SEQEND seen at this level, such as one ending a block insert's
    ''' attributes, is passed over.
    ''' </summary>
    Public Shared Sub DXF解析Lv1(ByVal reader As StreamReader)
        While True
            Dim l = read2Lines(reader)
            If l.IsEnd Then
                Exit While
            End If
            ' These comparisons need no case handling because read2Lines trims and upper-cases
            ' both lines.
            If l.s1 = "0" And l.s2 = "POLYLINE" Then
                DXF解析_POLYLINE(reader)
                ' Dropping the pushed-back pair here keeps the SEQEND left by DXF解析Lv3 from being
                ' read again.
                DXF入出力.一つ前のdata.init()
            End If
            If l.s1 = "0" And l.s2 = "3DFACE" Then
                DXF解析Lv2(reader)
                _3DFACE_Count += 1
            End If
        End While
    End Sub

    Public Shared Sub DXF解析Lv2(ByVal reader As StreamReader)
        ' lp is a bit mask of the corners seen: bit 0 for codes 10/20/30, bit 1 for 11/21/31, bit
        ' 2 for corner 2 and bit 3 for corner 3; any one coordinate sets its bit.
        Dim lp = 0
        Dim f As 三角形Structure = Nothing
        Dim g As 三角形Structure = Nothing
        Dim kaisou As String = Nothing
        Dim p As Integer
        Dim i As Integer
        Dim x As Single
        Dim buff As 頂点Class = New 頂点Class
        i = 0
        While True
            Dim l = read2Lines(reader)
            If l.IsEnd Then
                Exit While
            End If
            ' Any following group-0 pair (the next entity or the section end), or end of file, ends
            ' the face, and that pair is pushed back for the caller.
            If (i > 0) And l.s1 = "0" Then
                readback(l)
                Exit While
            End If
            ' Clears the pushback slot so that the next read2Lines reads from the file.
            DXF入出力.一つ前のdata = New _2lines With {.IsAvailable = False}
            i = 1
            ' A non-numeric group code becomes -1 and matches no case. A non-numeric value becomes
            ' 0, but the layer still keeps the raw text.
            If Not Integer.TryParse(l.s1, p) Then
                p = -1
            End If
            If Not Single.TryParse(l.s2, x) Then
                x = 0
            End If
            Select Case p
                Case 8
                    kaisou = l.s2
                Case 10
                    buff.setPoint0_X(x)
                    lp = lp Or &H1
                Case 11
                    buff.setPoint1_X(x)
                    lp = lp Or &H2
                Case 12
                    buff.setPoint2_X(x)
                    lp = lp Or &H4
                Case 13
                    buff.setPoint3_X(x)
                    lp = lp Or &H8
                Case 20
                    buff.setPoint0_Y(x)
                    lp = lp Or &H1
                Case 21
                    buff.setPoint1_Y(x)
                    lp = lp Or &H2
                Case 22
                    buff.setPoint2_Y(x)
                    lp = lp Or &H4
                Case 23
                    buff.setPoint3_Y(x)
                    lp = lp Or &H8
                Case 30
                    buff.setPoint0_Z(x)
                    lp = lp Or &H1
                Case 31
                    buff.setPoint1_Z(x)
                    lp = lp Or &H2
                Case 32
                    buff.setPoint2_Z(x)
                    lp = lp Or &H4
                Case 33
                    buff.setPoint3_Z(x)
                    lp = lp Or &H8
            End Select

        End While
        ' With all four corners seen (1|2|4|8 = 15), the quad is split along the 0-2 diagonal into
        ' triangles 0-1-2 and 0-2-3.
        If lp = 15 Then
            f.init(kaisou) : g.init(kaisou)
            f.point0 = buff.point0
            f.point1 = buff.point1
            f.point2 = buff.point2
            g.point0 = buff.point0
            g.point1 = buff.point2
            g.point2 = buff.point3
            GrobalProperties.三角形配列.Add(f)
            GrobalProperties.三角形配列.Add(g)
        Else
            ' Otherwise corners 0–2 give one triangle. For example, lp = 7 adds 0-1-2, while lp =
            ' 11 (corners 0, 1 and 3) gives 3 here and adds nothing.
            If (lp And 7) = 7 Then
                f.init(kaisou)
                f.point0 = buff.point0
                f.point1 = buff.point1
                f.point2 = buff.point2
                GrobalProperties.三角形配列.Add(f)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Reads a vertex run until SEQEND (which is pushed back), another POLYLINE, or end of file.
    ''' Each face record is flushed through 接続線要素追加 when the next VERTEX or the SEQEND arrives, so
    ''' the last face is kept.
    ''' </summary>
    Public Shared Sub DXF解析Lv3(ByVal reader As StreamReader)
        Dim i As Integer
        Dim x As Single
        Dim 頂点 As 頂点Class = New 頂点Class
        ' Bits 1, 2, 4 and 8 show which of groups 71–74 the current vertex held; a value of 0
        ' means there is nothing to flush.
        Dim 格納flag As Integer
        Dim 四角形接続点() As Integer = New Integer() {Int32.MinValue, Int32.MinValue, Int32.MinValue, Int32.MinValue}

        While True
            Dim l = read2Lines(reader)
            If l.IsEnd Then
                Exit While
            End If
            If l.s1 = "0" And l.s2 = "SEQEND" Then
                接続線要素追加(格納flag, 四角形接続点)
                readback(l)
                Exit While
            End If
            If l.s1 = "0" And l.s2 = "POLYLINE" Then
                Exit While
            End If
            If l.s1 = "0" And l.s2 = "VERTEX" Then
                接続線要素追加(格納flag, 四角形接続点)
                格納flag = Nothing
                頂点 = New 頂点Class
            End If
            DXF入出力.一つ前のdata = New _2lines With {.IsAvailable = False}
            If Not Integer.TryParse(l.s1, i) Then
                i = -1
            End If
            If Not Single.TryParse(l.s2, x) Then
                x = 0
            End If
            Select Case i
                Case 10
                    頂点.setPoint0_X(x)
                Case 20
                    頂点.setPoint0_Y(x)
                Case 30
                    頂点.setPoint0_Z(x)
                Case 70
                    ' By the DXF polyface rules, &HC0 (128+64) marks a coordinate vertex and &H80
                    ' marks a face record; a face record first clears the four index slots.
                    If x = &HC0 Then
                        DXF入出力.頂点arr.Add(頂点)
                    End If
                    If x = &H80 Then
                        四角形接続点 = New Integer() {Int32.MinValue, Int32.MinValue, Int32.MinValue, Int32.MinValue}
                    End If
                Case 71
                    四角形接続点(0) = CInt(x) : 格納flag += 1
                Case 72
                    四角形接続点(1) = CInt(x) : 格納flag += 2
                Case 73
                    四角形接続点(2) = CInt(x) : 格納flag += 4
                Case 74
                    四角形接続点(3) = CInt(x) : 格納flag += 8
                Case Else

            End Select

        End While
        If 頂点arr.Count = 頂点数 Then
            Dim ff1 = 面数
            Dim ff2 = 面数2
        End If
    End Sub
    ''' <summary>
    ''' Needs indexes 71–73; a missing 74 means a triangle (c = 2), otherwise a quad (c = 3). Each
    ''' corner links to the next, and the last wraps to 0. An edge is kept only if its start is
    ''' non-negative, because a negative DXF index hides that edge. For example, {1, 2, -3,
    ''' MinValue} gives edges (1,2) and (2,3).
    ''' </summary>
    Private Shared Sub 接続線要素追加(ByVal _格納flag As Integer, ByVal _四角形接続点() As Integer)
        If _格納flag > 0 Then
            面数2 += 1
            If ((_格納flag And 7) = 7) And _四角形接続点(0) <> Int32.MinValue And _四角形接続点(1) <> Int32.MinValue And _四角形接続点(2) <> Int32.MinValue Then
                Dim b, c As Integer
                If _四角形接続点(3) = Int32.MinValue Then
                    c = 2
                Else
                    c = 3
                End If
                For i As Integer = 0 To c
                    If i = c Then
                        b = 0
                    Else
                        b = i + 1
                    End If
                    If _四角形接続点(i) >= 0 Then
                        DXF入出力.接続線arr.Add(Tuple.Create(Math.Abs(_四角形接続点(i)), Math.Abs(_四角形接続点(b))))
                    End If

                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' On the first VERTEX, this pushes that pair back and lets DXF解析Lv3 read the whole vertex run.
    ''' </summary>
    Public Shared Sub DXF解析_POLYLINE(ByVal reader As StreamReader)
        Dim i As Integer
        Dim x As Single
        Dim 頂点 As 頂点Class = New 頂点Class

        While True
            Dim l = read2Lines(reader)
            If l.IsEnd Then
                Exit While
            End If
            If l.s1 = "0" And l.s2 = "VERTEX" Then
                readback(l)
                DXF解析Lv3(reader)
                Exit While
            End If
            If l.s1 = "0" And l.s2 = "POLYLINE" Then
                Exit While
            End If
            DXF入出力.一つ前のdata = New _2lines With {.IsAvailable = False}
            If Not Integer.TryParse(l.s1, i) Then
                i = -1
            End If
            If Not Single.TryParse(l.s2, x) Then
                x = 0
            End If
            Select Case i
                Case 70
                    DXF入出力.頂点数 = 0
                    DXF入出力.面数 = 0
                Case 71
                    DXF入出力.頂点数 = CInt(x)
                Case 72
                    DXF入出力.面数 = CInt(x)
            End Select
        End While
    End Sub

    ''' <summary>
    ''' Only one pair is held, so a second call before a read replaces the first pair.
    ''' </summary>
    Public Shared Sub readback(ByVal l As _2lines)
        DXF入出力.一つ前のdata = New _2lines With {
            .IsAvailable = True,
            .s1 = l.s1,
            .s2 = l.s2
        }
    End Sub

    ''' <summary>
    ''' If the file ends before or after the first line, the buffer from init() is returned holding
    ''' only what was read.
    ''' </summary>
    Public Shared Function read2Lines(ByVal reader As StreamReader) As _2lines
        Dim buffer As _2lines = New _2lines
        If DXF入出力.一つ前のdata.IsAvailable Then
            buffer = DXF入出力.一つ前のdata
            buffer.IsAvailable = False
            Return buffer
        Else
            buffer.init()
            Dim line = reader.ReadLine()
            If line Is Nothing Then Return buffer
            line = line.Trim()
            buffer.s1 = line.ToUpper()
            line = reader.ReadLine()
            If line Is Nothing Then Return buffer
            line = line.Trim()
            buffer.s2 = line.ToUpper()
            Return buffer
        End If

    End Function
    Public Shared Sub WriteXML2()

    End Sub
    ''' <summary>
    ''' Replaces GrobalProperties.三角形配列 with the list that DataContractSerializer reads from the XML
    ''' file at the given path.
    ''' </summary>
    Public Shared Sub ReadXML2()
        Dim file As String = "C:\1\sample.xml"
        ' DataContractSerializerオブジェクトを作成
        ' 三角形arrを渡す
        Dim serializer As DataContractSerializer = New DataContractSerializer(GetType(System.Collections.Generic.List(Of 三角形Structure)))
        ' ファイルを開く
        Using sr As XmlReader = XmlReader.Create(file)

            ' XMLファイルから読み込み、逆シリアル化する
            GrobalProperties.三角形配列 = CType(serializer.ReadObject(sr), System.Collections.Generic.List(Of 三角形Structure))
            ' ファイルを閉じる
        End Using
    End Sub
End Class
