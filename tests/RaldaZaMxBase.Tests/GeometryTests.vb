Imports MxDrawXLib
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxGraphic

Public Class GeometryTests

    Private Shared Function P(x As Double, y As Double) As MxDrawPoint
        Return GraphicConstruct.ConstructPoint(x, y)
    End Function

    Private Shared Function Square() As MxDrawPolyline
        Return PolylineUtil.NewPolyline(New MxDrawPoint() {P(0, 0), P(10, 0), P(10, 10), P(0, 10)}, True)
    End Function

    <Fact>
    Public Sub CalcDistance_IsPlaneDistance()
        Assert.Equal(5.0, GeometryMath.CalcDistance(P(1, 1), P(4, 5)), 9)
    End Sub

    <Fact>
    Public Sub GetPedalPoint_IsFootOnUnboundedLine()
        Dim foot As MxDrawPoint = GeometryMath.GetPedalPoint(P(12, 5), P(0, 0), P(10, 0))
        Assert.Equal(12.0, foot.x, 9)
        Assert.Equal(0.0, foot.y, 9)
    End Sub

    <Fact>
    Public Sub GetTwoLineIntersectPoint_CrossingLines()
        Dim ip As MxDrawPoint = GeometryMath.GetTwoLineIntersectPoint(P(0, 0), P(10, 10), P(0, 10), P(10, 0))
        Assert.Equal(5.0, ip.x, 9)
        Assert.Equal(5.0, ip.y, 9)
    End Sub

    <Fact>
    Public Sub GetTwoLineIntersectPoint_ParallelLinesGiveNothing()
        Assert.Null(GeometryMath.GetTwoLineIntersectPoint(P(0, 0), P(10, 0), P(0, 5), P(20, 5)))
    End Sub

    <Fact>
    Public Sub IsPointInPolygon_InsideOutsideAndEdge()
        Dim sq As MxDrawPolyline = Square()
        Assert.True(PolylineUtil.IsPointInPolygon(P(5, 5), sq))
        Assert.False(PolylineUtil.IsPointInPolygon(P(15, 5), sq))
        Assert.True(PolylineUtil.IsPointInPolygon(P(10, 5), sq))
        ' Just outside the edge: only a tolerance that reaches it counts it in.
        Assert.False(PolylineUtil.IsPointInPolygon2(P(10.5, 5), sq))
        Assert.True(PolylineUtil.IsPointInPolygon2(P(10.5, 5), sq, 1))
    End Sub

    <Fact>
    Public Sub IsPointInPolygon_FollowsArcEdges()
        ' A circle as a polyline: (6,6) lies inside the box of the circle but outside the circle.
        Dim circle As MxDrawPolyline = PolylineUtil.NewPolyline(GraphicConstruct.ConstructCircle(P(0, 0), 8))
        Assert.True(PolylineUtil.IsPointInPolygon2(P(0, 7.5), circle))
        Assert.False(PolylineUtil.IsPointInPolygon2(P(6, 6), circle))
    End Sub

    <Fact>
    Public Sub MergeColinearPoint_DropsOnlyStraightThroughVertices()
        Dim pl As MxDrawPolyline = PolylineUtil.NewPolyline(New MxDrawPoint() {P(0, 0), P(5, 0.2), P(10, 0), P(10, 10)}, False)
        Assert.Equal(3, PolylineUtil.MergeColinearPoint(pl, 1).NumVerts)
        Assert.Equal(4, PolylineUtil.MergeColinearPoint(pl, 0.1).NumVerts)
    End Sub

End Class
