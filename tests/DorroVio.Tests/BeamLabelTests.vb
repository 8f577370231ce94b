''' <summary>Beam labels parsed by ComponentStrUtil.RecoSpanAndSize.</summary>
Public Class BeamLabelTests

    <Fact>
    Public Sub RecoSpanAndSize_SplitsNameAndSize()
        Dim beamDim As New BeamInfo.BeamDim
        Assert.True(ComponentStrUtil.RecoSpanAndSize(" KL1 300x600 ", beamDim))
        Assert.Equal("KL1", beamDim.Name)
        Assert.Equal(300, beamDim.Width)
        Assert.Equal(600, beamDim.Height)
        Assert.True(beamDim.IsRecoSize)
        Assert.Equal(1, beamDim.SpanNum)
    End Sub

    <Fact>
    Public Sub RecoSpanAndSize_RejectsBlankLabel()
        Assert.False(ComponentStrUtil.RecoSpanAndSize("   ", New BeamInfo.BeamDim))
    End Sub

    <Fact>
    Public Sub SameTextEntity_KeepsLabelsWhoseRoundedCoordinatesOnlyReadAlike()
        ' (1, 23) and (12, 3) are different places; (1.2, 22.8) rounds to the first of them.
        Dim texts As New SameTextEntityCalss
        Assert.True(texts.AddText(TextAt(1, 23)))
        Assert.True(texts.AddText(TextAt(12, 3)))
        Assert.False(texts.AddText(TextAt(1.2, 22.8)))
    End Sub

    Private Shared Function TextAt(x As Double, y As Double) As MxDrawXLib.MxDrawText
        Dim pt As New MxDrawXLib.MxDrawPoint
        pt.x = x : pt.y = y
        Dim t As New MxDrawXLib.MxDrawText
        t.Position = pt
        Return t
    End Function

End Class
