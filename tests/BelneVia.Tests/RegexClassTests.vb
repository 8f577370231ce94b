Public Class RegexClassTests
    <Fact>
    Public Sub BeamSpanLabels()
        Assert.True(RegexClass.IsBeamSpanStr("KL1(2)"))
        Assert.True(RegexClass.IsBeamSpanStr(" WKL3（2A） 300x600"))
        Assert.False(RegexClass.IsBeamSpanStr("KL1"))
        Assert.False(RegexClass.IsBeamSpanStr("300x600"))
    End Sub

    <Fact>
    Public Sub ConcentratedBeamMarkGivesNameSpanAndSize()
        Dim name As String = Nothing, spanStr As String = Nothing
        Dim w As Integer, h As Integer
        ' A second bracket holding a type code: the name is the text before the span bracket.
        Assert.True(RegexClass.GetBeamConcentratioMark("WKL1(2)(L) 300x600", name, w, h, spanStr))
        Assert.Equal("WKL1", name)
        Assert.Equal("2", spanStr)
        Assert.Equal(300, w)
        Assert.Equal(600, h)
        ' A plain span count: only the size is split off.
        Assert.True(RegexClass.GetBeamConcentratioMark("KL1(2) 250x500", name, w, h, spanStr))
        Assert.Equal("KL1(2)", name)
        Assert.Equal(250, w)
        Assert.False(RegexClass.GetBeamConcentratioMark("KL", name, w, h, spanStr))
    End Sub

    <Fact>
    Public Sub SpanNumberFromBracket()
        Assert.Equal(3, RegexClass.GetBracketNum("KL1(3)"))
        ' A cantilever mark is not a plain number.
        Assert.Equal(0, RegexClass.GetBracketNum("KL1(2A)"))
        Assert.Equal(0, RegexClass.GetBracketNum("KL1"))
        Assert.Equal("KL1(4)", RegexClass.ReplaceBracketContent("KL1(3)", "(4)"))
        Assert.Equal(3, RegexClass.GetSpanNum("(3)"))
        Assert.Equal(-1, RegexClass.GetSpanNum("2A"))
        Assert.Equal(-1, RegexClass.GetSpanNum(""))
    End Sub

    <Fact>
    Public Sub SpanNumber_WithASuffixSign_CountsTheSign()
        Assert.Equal(4, RegexClass.GetSpanNum("(3+)"))
        Assert.Equal(5, RegexClass.GetSpanNum("(3-)"))
        Assert.Equal(4, RegexClass.GetSpanNum("(3~)"))
    End Sub

    <Fact>
    Public Sub SizeSplitsIntoWidthAndHeight()
        Dim w As Double, h As Double
        Assert.True(RegexClass.SplitSizeStr("250 * 500", w, h))
        Assert.Equal(250.0, w)
        Assert.Equal(500.0, h)
        Assert.False(RegexClass.SplitSizeStr("250x", w, h))
        Dim iw As Integer, ih As Integer
        Assert.True(RegexClass.GetMappingSize("KL2(1) 300X600", iw, ih))
        Assert.Equal(300, iw)
        Assert.Equal(600, ih)
        Assert.Equal("KL2(1) ", RegexClass.GetMappingSizePreName("KL2(1) 300X600"))
        Assert.False(RegexClass.IsMappingSize("KL2(1)"))
    End Sub

    <Fact>
    Public Sub FloorIdsAndDisplay()
        Assert.Equal("101^2", RegexClass.GetFloorDisplay(1012))
        Assert.Equal("5", RegexClass.GetFloorDisplay(5))
        Assert.Equal(-2, RegexClass.GetFloorIdByDisplay("-2"))
        Assert.Equal(2, RegexClass.GetFloorNum(1012))
        Assert.Equal(101, RegexClass.GetParentFloorNum(1012))
    End Sub

    <Fact>
    Public Sub IllegalFileNameCharacters()
        Assert.Equal("ab_c_", RegexClass.ReplaceRvtUserlessChar("ab[c]", "_"))
        Assert.True(RegexClass.IsCantainsRvtUserlessChar("a;b"))
        Assert.False(RegexClass.IsCantainsRvtUserlessChar("KL1-2"))
        Assert.Equal("ab", RegexClass.FilterFileNameChar("a:b?"))
    End Sub
End Class
