Public Class GeometryJobTests
    Private Shared Function P(x As Double, y As Double) As PointDouble
        Return New PointDouble(x, y)
    End Function

    ''' <summary>Draws each (x1, y1, x2, y2) as a line into a segment store.</summary>
    Private Shared Function Store(ParamArray lines()() As Double) As GraphicsBlockDataClass
        Dim s As New GraphicsBlockDataClass
        For Each l In lines
            s.DrawLine(P(l(0), l(1)), P(l(2), l(3)), 0)
        Next
        Return s
    End Function

    Private Shared Function Rect(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double()()
        Return {New Double() {x1, y1, x2, y1}, New Double() {x2, y1, x2, y2}, New Double() {x2, y2, x1, y2}, New Double() {x1, y2, x1, y1}}
    End Function

    Private Shared Function Square(x As Double, y As Double, size As Double) As GraphicsBlock
        Return LayerObjectClass.ConstructGraphy({P(x, y), P(x + size, y), P(x + size, y + size), P(x, y + size), P(x, y)})
    End Function

    <Fact> Public Sub TwoTouchingRectanglesGiveTwoRegionsAndOneOutline()
        Dim s As GraphicsBlockDataClass = Store(Rect(0, 0, 100, 50).Concat(Rect(100, 0, 200, 50)).ToArray())
        Dim finder As New CloseClassNew
        finder.SetData(s.Tkeylist, s.BlockInfoDic)
        Dim regions() As Collection = Nothing
        finder.GetAllClose(regions)
        Assert.Equal(2, regions.Length)
        Dim outer As New CloseClassNew
        outer.SetData(s.Tkeylist, s.BlockInfoDic)
        Dim outlines() As Collection = Nothing, traces() As Collection = Nothing
        outer.GetMaxCloseArea(outlines, traces)
        Assert.Single(outlines)
        Dim xs = outlines(0).Cast(Of UserPointNew)().Select(Function(u) u.pt.X)
        Assert.Equal(0.0, xs.Min(), 6)
        Assert.Equal(200.0, xs.Max(), 6)
    End Sub

    <Fact> Public Sub OpenShapeGivesNoRegion()
        Dim s As GraphicsBlockDataClass = Store({0, 50, 0, 0}, {0, 0, 100, 0}, {100, 0, 100, 50})
        Dim finder As New CloseClassNew
        finder.SetData(s.Tkeylist, s.BlockInfoDic)
        Dim regions() As Collection = Nothing
        finder.GetAllClose(regions)
        Assert.Null(regions)
    End Sub

    <Fact> Public Sub CrossingLinesBreakIntoFourPiecesAtTheCrossing()
        Dim s As GraphicsBlockDataClass = Store({0, 0, 100, 100}, {0, 100, 100, 0})
        Assert.Equal(4, s.BlockInfoDic.Count)
        For Each info As BlockInfo In s.BlockInfoDic.Values
            Dim a, b As PointDouble
            info.Obj.GetBegEndPoint(a, b)
            Assert.True(ComponentMath.IsSamePoint(a, P(50, 50)) OrElse ComponentMath.IsSamePoint(b, P(50, 50)))
        Next
    End Sub

    <Fact> Public Sub OverlappingShapesGiveTheirCommonPart()
        Dim over() As UnionBlock = Nothing
        OverlayClass.GetOverGraphy(Nothing, Square(0, 0, 100), Square(50, 50, 100), over)
        Assert.Single(over)
        Assert.Equal(2500.0, Math.Abs(over(0).CalcArea()), 3)
    End Sub

    <Fact> Public Sub ShapesApartGiveNoOverlay()
        Dim over() As UnionBlock = Nothing
        OverlayClass.GetOverGraphy(Nothing, Square(0, 0, 100), Square(300, 0, 100), over)
        Assert.Null(over)
    End Sub
End Class
