Imports System.IO
Imports System.Xml.Linq
Imports WpfApp1
Imports Xunit

''' <summary>
''' 同梱モデル: リソース吐き出しが末尾一致で探す5つの埋め込みリソースと、モデル選択に載り読み込めるXML。
''' </summary>
Public Class モデルライブラリTests

    ''' <summary>
    ''' Resources are looked up in the assembly that defines 組み合わせテストClass, so the bundled models
    ''' must be embedded in that project.
    ''' </summary>
    Private Shared ReadOnly asm As Reflection.Assembly = GetType(組み合わせテストClass).Assembly

    <Theory>
    <InlineData("ぷりスカ１")>
    <InlineData("セーラー帽")>
    Public Sub 同梱モデルは一覧に載り読み込める形をしている(モデル As String)
        For Each f In {"無画像1.png", モデル & ".jpg", モデル & ".xml"}
            ' Assert.Single with a predicate fails on zero or on two or more matches, so exactly
            ' one resource name may end with each file name, the shared "無画像1.png" included.
            Assert.Single(asm.GetManifestResourceNames(), Function(n) n.EndsWith(f))
        Next
        Dim 名前 = asm.GetManifestResourceNames().First(Function(n) n.EndsWith(モデル & ".xml"))
        Dim 本文 As String
        Using sr As New StreamReader(asm.GetManifestResourceStream(名前), System.Text.Encoding.UTF8)
            本文 = sr.ReadToEnd()
        End Using

        ' xml情報を読む: 先頭13行に1行ずつのタグ。makerが空のモデルは一覧に載らない。
        Dim 先頭 = 本文.Split({vbCrLf, vbLf}, StringSplitOptions.None).Take(13).Select(Function(l) l.Trim()).ToList()
        For Each tag In {"maker", "name", "content"}
            Dim l = 先頭.FirstOrDefault(Function(x) x.StartsWith("<" & tag & ">") AndAlso x.EndsWith("</" & tag & ">"))
            Assert.NotNull(l)
            ' An empty pair such as "<name></name>" has exactly 4 × 2 + 5 = 13 characters, so any
            ' content makes the line longer and passes.
            Assert.True(l.Length > tag.Length * 2 + 5, tag & " が空")
        Next

        Dim doc = XDocument.Parse(本文)
        Dim view = doc.Root.Element("view保存情報").Value.Split(","c)
        ' The view data must split into exactly 28 comma-separated values, each one parsable as
        ' Single.
        Assert.Equal(28, view.Length)
        Assert.All(view, Sub(v) Assert.True(Single.TryParse(v, Nothing)))

        Dim 点数 = doc.Root.Element("po3D").Elements("HP").Count()
        Assert.True(点数 > 0)
        Assert.All(doc.Root.Element("po3D").Elements("HP"), Sub(h) Assert.Equal("0", h.Element("ch").Value))
        For Each l In doc.Root.Element("線2D").Elements("L2D")
            Dim q = CInt(l.Element("qix").Value), c = CInt(l.Element("cix").Value), z = CInt(l.Element("zix").Value)
            Assert.NotEqual(q, z)
            Assert.InRange(q, 0, 点数 - 1)
            Assert.InRange(z, 0, 点数 - 1)
            ' The start and end indexes must differ and point into the HP list; cix is checked
            ' only for Bezier lines (tp1 0).
            If CInt(l.Element("tp1").Value) = 線2DType1.ベジエ Then Assert.InRange(c, 0, 点数 - 1)
        Next
    End Sub

End Class
