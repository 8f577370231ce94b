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

End Class
