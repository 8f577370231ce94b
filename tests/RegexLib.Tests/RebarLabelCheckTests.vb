''' <summary>
''' The rebar-label checks of CommonFunction.NewVerifyGirderSteel (pattern from the rule file, then
''' the bar counts), without message boxes.
''' </summary>
Public Class RebarLabelCheckTests

    Private Shared Function Check(label As String, key As String, ByRef msg As String) As Boolean
        msg = ""
        Return CommonFunction.NewVerifyGirderSteel(label, key, msg)
    End Function

    <Fact>
    Public Sub LabelWhoseCountsAddUpPasses()
        Dim msg As String = Nothing
        Assert.True(Check("4N1+6N2 3/5(2)/2", "WG", msg))
        Assert.Equal("", msg)
    End Sub

    <Fact>
    Public Sub LabelBreakingThePatternFailsWithTheRuleMessage()
        Dim msg As String = Nothing
        Assert.False(Check("4N1-6N2", "WG", msg))
        Assert.Contains(RegexClass.GeVerifyValue("WG").GetAttribute("Explain"), msg)
    End Sub

    <Fact>
    Public Sub DistributionMustEqualTheTopCount()
        Dim msg As String = Nothing
        Assert.False(Check("4N1+6N2 3/5(2)/1", "WG", msg))
        Assert.Contains("加腋分布钢筋数", msg)
    End Sub

    <Fact>
    Public Sub BracketedBarsMustStayBelowTheTotal()
        Dim msg As String = Nothing
        Assert.False(Check("4A(4)", "ZYG", msg))
        Assert.Contains("加密范围内筋数", msg)
    End Sub

    <Fact>
    Public Sub OnlyTheLastTermOfAGroupMayCarryABracket()
        Dim msg As String = Nothing
        Assert.True(Check("4A+6B(3)", "WG", msg))
        Assert.False(Check("4A(3)+6B", "WG", msg))
        Assert.Contains("上下部钢筋股数不一致", msg)
    End Sub

    <Fact>
    Public Sub DensifiedInfoNeedsOneEntryPerSegment()
        Dim msg As String = Nothing
        Assert.True(Check("4A/6B(1/2)", "LJJSCZ", msg))
        Assert.False(Check("4A/6B(1)", "LJJSCZ", msg))
        Assert.Contains("不对应", msg)
    End Sub

    <Fact>
    Public Sub TZOnlyNeedsABarMarkSomewhereInTheText()
        Dim msg As String = Nothing
        Assert.True(Check("拉筋N5", "TZ", msg))
        Assert.False(Check("拉筋", "TZ", msg))
    End Sub

    <Fact>
    Public Sub PressedBarsMustBeFewerThanTheBarsCounted()
        Dim msg As String = Nothing
        Assert.True(CommonFunction.CompareNum("4A+6B(3)", msg))
        Assert.False(CommonFunction.CompareNum("2A+1B(3)", msg))
        Assert.Contains("压筋数大于或等于顶部筋数和", msg)
    End Sub

    <Fact>
    Public Sub RebarTypeRuleComesFromTheRuleFile()
        Assert.Matches("^(?:" & RegexClass.GeVerifyValue("箍筋").GetAttribute("Value") & ")$", "Φ8@100/200(2)")
        Assert.Null(RegexClass.GeVerifyValue("no such type"))
    End Sub
End Class
