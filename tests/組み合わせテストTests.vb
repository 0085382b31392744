Imports WpfApp1
Imports Xunit

''' <summary>
''' 除外多角形のキー: 処理で印を付け、戻しで外す。キーは並べ替えて比べる。
''' </summary>
Public Class 組み合わせテストTests

    ''' <summary>
    ''' The result lists are shared state, so each test reseeds them: one triangle 2,5,7, one quad
    ''' 1,3,4,6 and one lips pair 8,9, all unmarked.
    ''' </summary>
    Private Shared Sub 探索結果を用意()
        組み合わせテストClass.探索結果＿三角形.Clear()
        組み合わせテストClass.探索結果＿三角形str.Clear()
        組み合わせテストClass.探索結果＿四角形.Clear()
        組み合わせテストClass.探索結果＿四角形str.Clear()
        組み合わせテストClass.探索結果＿lips.Clear()
        組み合わせテストClass.探索結果＿三角形.Add(Tuple.Create({2, 5, 7}, False))
        組み合わせテストClass.探索結果＿三角形str.Add("2,5,7")
        組み合わせテストClass.探索結果＿四角形.Add(Tuple.Create({1, 3, 4, 6}, False))
        組み合わせテストClass.探索結果＿四角形str.Add("1,3,4,6")
        組み合わせテストClass.探索結果＿lips.Add(Tuple.Create(8, 9, False))
    End Sub

    <Fact>
    Public Sub 三角形は順不同のキーで除外され戻される()
        探索結果を用意()
        組み合わせテストClass.除外多角形処理("7,2,5")
        ' "7,2,5" matches the stored "2,5,7" once sorted. Marking sets the flag and puts "#"
        ' before the key, while the quad stays unmarked.
        Assert.True(組み合わせテストClass.探索結果＿三角形(0).Item2)
        Assert.Equal("#2,5,7", 組み合わせテストClass.探索結果＿三角形str(0))
        Assert.False(組み合わせテストClass.探索結果＿四角形(0).Item2)

        組み合わせテストClass.除外多角形処理("5,7,2")
        ' Marking again with another order leaves a single "#", not "##".
        Assert.Equal("#2,5,7", 組み合わせテストClass.探索結果＿三角形str(0))

        組み合わせテストClass.除外多角形戻し("2,7,5")
        ' Restoring with yet another order clears the flag and removes the "#".
        Assert.False(組み合わせテストClass.探索結果＿三角形(0).Item2)
        Assert.Equal("2,5,7", 組み合わせテストClass.探索結果＿三角形str(0))
    End Sub

    <Fact>
    Public Sub 四角形とlipsも除外され戻される()
        探索結果を用意()
        組み合わせテストClass.除外多角形処理("6,4,3,1")
        組み合わせテストClass.除外多角形処理("9,8")
        Assert.True(組み合わせテストClass.探索結果＿四角形(0).Item2)
        Assert.Equal("#1,3,4,6", 組み合わせテストClass.探索結果＿四角形str(0))
        ' A lips pair is a two-number key, and its flag is Item3, not Item2.
        Assert.True(組み合わせテストClass.探索結果＿lips(0).Item3)

        組み合わせテストClass.除外多角形戻し("1,3,4,6")
        組み合わせテストClass.除外多角形戻し("8,9")
        Assert.False(組み合わせテストClass.探索結果＿四角形(0).Item2)
        Assert.Equal("1,3,4,6", 組み合わせテストClass.探索結果＿四角形str(0))
        Assert.False(組み合わせテストClass.探索結果＿lips(0).Item3)
    End Sub

    <Fact>
    Public Sub 一致しないキーは何も変えない()
        探索結果を用意()
        組み合わせテストClass.除外多角形処理("2,5,8")
        組み合わせテストClass.除外多角形処理("a,b")
        ' "2,5,8" shares two numbers with the triangle and still matches nothing, and the
        ' non-numeric "a,b" throws nothing and leaves all flags and strings as seeded.
        Assert.False(組み合わせテストClass.探索結果＿三角形(0).Item2)
        Assert.Equal("2,5,7", 組み合わせテストClass.探索結果＿三角形str(0))
        Assert.False(組み合わせテストClass.探索結果＿四角形(0).Item2)
        Assert.False(組み合わせテストClass.探索結果＿lips(0).Item3)
    End Sub

End Class
