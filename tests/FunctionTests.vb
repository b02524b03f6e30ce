''' <summary>
''' Calls the add-in's worksheet functions directly: ESF_combine over a range holding a merged
''' block, ESF_pinyin with and without a length limit, and ESF_mnyToCap on large amounts through the
''' script host.
''' </summary>
Public Class FunctionTests
    Inherits HostTest

    <Fact>
    Public Sub CombineJoinsNonEmptyCellsCountingMergedBlocksOnce()
        Run("newbook", "type A1 ""a""", "type C1 ""c""", "merge B2:C3", "type B2 ""m""", "type A3 ""z""")
        ' Cells are read row by row and the merged B2:C3 gives its text once, which yields a,c,m,z
        ' with the default comma separator.
        Assert.Equal("a,c,m,z", Host.AddIn.ESF_combine(Host.Xl.ActiveSheet.Range("A1:C3")))
        Assert.Equal("a / c / m / z", Host.AddIn.ESF_combine(Host.Xl.ActiveSheet.Range("A1:C3"), " / "))
        Assert.Equal("", Host.AddIn.ESF_combine(Nothing))
    End Sub

    <Fact>
    Public Sub PinyinGivesInitialsOfTheFirstCharacters()
        Assert.Equal("ZGabcYX", Host.AddIn.ESF_pinyin("中国abc银行"))
        Assert.Equal("ZG", Host.AddIn.ESF_pinyin("中国abc银行", 2))
        Assert.Equal("ZGabcYX", Host.AddIn.ESF_pinyin("中国abc银行", 99))
        Assert.Equal("x-1", Host.AddIn.ESF_pinyin("x-1", -3))
        Assert.Equal("", Host.AddIn.ESF_pinyin("  "))
    End Sub

    <Fact>
    Public Sub MnyToCapTakesThirteenDigits()
        Assert.DoesNotContain("dialog:", Run("call ESF_mnyToCap 3000000000", "call ESF_mnyToCap 9999999999999.99"))
    End Sub
End Class
