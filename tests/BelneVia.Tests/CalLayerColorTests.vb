Public Class CalLayerColorTests
    <Fact>
    Public Sub OnlyTheLayersNamedAfterAPartStayCounted()
        Dim tally As New CalLayerColor
        For Each layer In {"A-WALL", "A-WALL", "wall-2", "AXIS", "DIM"}
            tally.AddLayer(layer)
        Next
        Dim keep = tally.GetContains("WALL")
        Assert.Equal({"A-WALL", "wall-2"}, keep.ToArray())
        tally.RemoveNoContains(keep)
        Assert.True(tally.IsContainsLayer("wall-2"))
        Assert.False(tally.IsContainsLayer("AXIS"))
        Assert.Equal(3, tally.LayerCount)
    End Sub
End Class
