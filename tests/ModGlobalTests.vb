''' <summary>
''' The string rules of modGlobal that the dialogs' name lookups rest on.
''' </summary>
Public Class ModGlobalTests

    <Fact>
    Public Sub StrCompXEqualityTrimsIgnoresCaseAndTakesNothingAsEmpty()
        ' Both sides are trimmed and compared ignoring case, so the padded name matches.
        Assert.True(StrCompX("  Frame1 ", "FRAME1"))
        Assert.True(StrCompX(Nothing, ""))
        Assert.False(StrCompX("Frame1", "Frame2"))
    End Sub

    <Fact>
    Public Sub StrCompXWithMethodGivesTheSignWithoutTrimming()
        ' Case is ignored even under Binary: ordinal 'a' (97) would follow 'B' (66), yet the
        ' result is negative.
        Assert.True(StrCompX("a", "B", CompareMethod.Binary) < 0)
        Assert.True(StrCompX("b", "A", CompareMethod.Binary) > 0)
        Assert.Equal(0, StrCompX("abc", "ABC", CompareMethod.Binary))
        Assert.Equal(0, StrCompX(Nothing, "", CompareMethod.Binary))
        ' No trimming in this overload, so the leading space keeps the strings apart.
        Assert.NotEqual(0, StrCompX(" a", "a", CompareMethod.Binary))
    End Sub

    <Fact>
    Public Sub UCASEXUpperCasesAndTrimsUnlessTold()
        Assert.Equal("", UCASEX(Nothing))
        Assert.Equal("", UCASEX(""))
        Assert.Equal("CABLE 1", UCASEX("  cable 1 "))
        ' Passing False keeps the surrounding spaces while still upper-casing.
        Assert.Equal(" CABLE ", UCASEX(" cable ", False))
    End Sub

End Class
