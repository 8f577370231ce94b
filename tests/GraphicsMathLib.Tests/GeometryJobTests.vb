Public Class GeometryJobTests
    Friend Shared Function P(x As Double, y As Double) As PointDouble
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

    Friend Shared Function Seg(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As PolyLineBlock
        Return LayerObjectClass.ConstructGraphy(P(x1, y1), P(x2, y2))
    End Function

    Friend Shared Function Square(x As Double, y As Double, size As Double) As GraphicsBlock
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

    <Fact> Public Sub AShortLineBesideALongerParallelLineIsTheirGapAway()
        Dim longLine = LayerObjectClass.ConstructGraphy(P(0, 0), P(100, 0))
        Dim shortLine = LayerObjectClass.ConstructGraphy(P(10, 5), P(20, 5))
        Assert.Equal(5.0, ComponentMath.CalcTwoCurveNearestDistance(shortLine, longLine), 6)
    End Sub

    <Fact> Public Sub CirclesTouchingFromOutsideMeetAtTheTouchPoint()
        Dim ps() As PointDouble = Nothing
        ComponentMath.GetTowArcIntersectPt(P(0, 0), 1.5, P(3, 0), 1.5, ps)
        Assert.Single(ps)
        Assert.Equal(1.5, ps(0).X, 6)
        Assert.Equal(0.0, ps(0).Y, 6)
    End Sub

    ''' <summary>The arcs in the breaker's drawing, each as "start-end" in whole degrees, sorted.</summary>
    Private Shared Function ArcSpans(b As MXGirderBreakClass) As String()
        Return b.MxCadObj.GetAllEntity().Cast(Of MxDrawXLib.MxDrawArc)().Select(Function(a) CInt(a.StartAngle * 180 / Math.PI) & "-" & CInt(a.EndAngle * 180 / Math.PI)).OrderBy(Function(t) t).ToArray()
    End Function

    <Fact> Public Sub AnArcDrawnTwiceOnTheSameCircleIsKeptOnce()
        Dim b As New MXGirderBreakClass
        b.MxCadObj.SetZoomWindow(-200, -200, 200, 200)
        b.DrawArc(P(0, 0), 100, 0, 90, 0)
        b.DrawArc(P(0, 0), 100, 0, 90, 0)
        Assert.Equal({"0-90"}, ArcSpans(b))
    End Sub

    <Fact> Public Sub AnArcOverlappingAnotherAtOneEndCutsItBackToTheJoin()
        Dim b As New MXGirderBreakClass
        b.MxCadObj.SetZoomWindow(-200, -200, 200, 200)
        b.DrawArc(P(0, 0), 100, 0, 90, 0)
        b.DrawArc(P(0, 0), 100, 45, 135, 0)
        Assert.Equal({"0-45", "45-135"}, ArcSpans(b))
    End Sub

    <Fact> Public Sub ShapesApartGiveNoOverlay()
        Dim over() As UnionBlock = Nothing
        OverlayClass.GetOverGraphy(Nothing, Square(0, 0, 100), Square(300, 0, 100), over)
        Assert.Null(over)
    End Sub

    <Fact> Public Sub SquareWithASpurGivesOneClosedLoop()
        Dim lines() As PolyLineBlock = {Seg(10, 10, 100, 10), Seg(100, 10, 100, 100), Seg(100, 100, 10, 100), Seg(10, 100, 10, 10), Seg(100, 100, 150, 150), Seg(150, 150, 200, 150)}
        Dim loops() As UnionBlock = Nothing
        LayerObjectClass.ConstructAreaGraphy(lines, Nothing, loops)
        Assert.Single(loops)
        Assert.Equal(4, loops(0).data.Count)
    End Sub

    <Fact> Public Sub LineCrossingAnArcMeetsItOnTheArc()
        Dim arc As GraphicsBlock = LayerObjectClass.ConstructGraphy(P(1000, 1000), 100, 0, 90)
        Dim pt As PointDouble = LayerObjectClass.GetTowGraphyPt(Seg(1050, 1000, 1050, 1200), arc)
        Assert.Equal(1050.0, pt.X, 3)
        Assert.Equal(1000 + Math.Sqrt(7500), pt.Y, 3)
    End Sub

    <Fact> Public Sub ArcsOverlappingPastZeroDegreesShareOnlyTheirCommonPart()
        Dim a1 As GraphicsBlock = LayerObjectClass.ConstructGraphy(P(1000, 1000), 100, 330, 30)
        Dim a2 As GraphicsBlock = LayerObjectClass.ConstructGraphy(P(1000, 1000), 100, 0, 60)
        Assert.Equal(52, LayerObjectClass.GetCrossPartLen(a1, a2))
        Assert.Equal(100 * Math.PI / 6, LayerObjectClass.GetCrossPartObj(a1, a2).CalcLen(), 2)
    End Sub

    <Fact> Public Sub MirrorLeavesTheInputPolylineAsItWas()
        Dim poly As PolyLineBlock = CType(Square(0, 0, 100), PolyLineBlock)
        Dim before() As PointDouble = CType(poly.ps.Clone(), PointDouble())
        Dim mirrored As GraphicsBlock = SameGraphyClass.GetMirrorObj(poly, 90)
        Assert.NotNull(mirrored)
        Assert.Equal(before, poly.ps)
    End Sub

    ''' <summary>Parts of arc left uncovered by a covering circle (500,500) r 100, from both arc routines.</summary>
    Private Shared Function Uncovered(arc As ArcBlock, byBox As Boolean) As ArcBlock()
        Dim cover As GraphicsBlock = LayerObjectClass.ConstructGraphy(P(500, 500), 100, 0, 360)
        Dim path As Drawing.Drawing2D.GraphicsPath = Nothing
        LayerObjectClass.GraphyTransPath(cover, path)
        Dim left() As ArcBlock = Nothing
        If byBox Then
            Dim col1 As Collection = Nothing, col2 As Collection = Nothing
            OverlayClass.ArcNotOverLayGraphy(arc, OverlayClass.GetMbrByAreaObj(arc, col1), col1, cover, OverlayClass.GetMbrByAreaObj(cover, col2), col2, path, False, left)
        Else
            OverlayClass.ArcNotOverLayGraphy(arc, cover, path, False, left)
        End If
        path.Dispose()
        Return left
    End Function

    <Fact> Public Sub ArcApartFromACoveringCircleIsKeptAndAnArcInsideIsNot()
        For Each byBox In {False, True}
            Dim apart As ArcBlock = LayerObjectClass.ConstructGraphy(P(590, 590), 5, 0, 90)
            Dim left() As ArcBlock = Uncovered(apart, byBox)
            Assert.NotNull(left)
            Assert.Single(left)
            Assert.Equal(apart.CalcLen(), left(0).CalcLen(), 3)
            Assert.Null(Uncovered(LayerObjectClass.ConstructGraphy(P(510, 510), 5, 0, 90), byBox))
        Next
    End Sub

    <Fact> Public Sub MirroredOutlineKeepsItsRoundedCornerOnTheMirroredCorner()
        ' A 1000 square with its upper right corner rounded by radius 100, mirrored about the
        ' level line through its middle: the rounding goes to the lower right corner.
        Dim outline = LayerObjectClass.ConstructGraphy(New GraphicsBlock() {Seg(0, 0, 1000, 0), Seg(1000, 0, 1000, 900),
            LayerObjectClass.ConstructGraphy(P(900, 900), 100, 0, 90), Seg(900, 1000, 0, 1000), Seg(0, 1000, 0, 0)})
        Dim mirrored As GraphicsBlock = Nothing
        LayerObjectClass.GetJXObj(outline, 0, mirrored)
        Dim arc = CType(mirrored, UnionBlock).data.OfType(Of ArcBlock)().Single()
        Assert.Equal({800.0, 0.0, 1000.0, 200.0}, {arc.DblMbr.XMin, arc.DblMbr.YMin, arc.DblMbr.XMax, arc.DblMbr.YMax})
    End Sub

    <Fact> Public Sub LineAcrossANarrowStripMeetsBothItsSides()
        ' The sides lie at x 10.6 and 11.9, 1.3 apart: two crossings, not one crossing taken twice.
        Dim strip As PolyLineBlock = LayerObjectClass.ConstructGraphy({P(10.6, 0), P(10.6, 10), P(11.9, 10), P(11.9, 0), P(10.6, 0)})
        Dim crossings As Collection = Nothing
        Assert.Equal(2, ComponentMath.LinePolyArea(Seg(0, 5, 20, 5), strip, crossings))
        Assert.Equal({10.6, 5.0, 11.9, 5.0}, crossings.Cast(Of Double)().ToArray())
    End Sub

    <Fact> Public Sub AnEmptyUnionIsNotTakenAsContained()
        Assert.False(ComponentMath.IsFullContain(Square(0, 0, 100), New UnionBlock))
    End Sub

    <Fact> Public Sub APointPastTheEndOfASegmentIsMeasuredToThatEnd()
        ' The point (20,5) lies 5 from the line through (0,0)-(10,0), but its foot falls past the end.
        Assert.Equal(Math.Sqrt(125), ComponentMath.GetSectToSectMinLen(P(20, 5), P(20, 5), P(0, 0), P(10, 0)), 6)
    End Sub

    <Fact> Public Sub ALineFacingTheMiddleOfAnArcIsTheGapAway()
        ' The upper half circle (1000,1000) r 100 reaches y 1100 under the line at y 1150.
        Dim arc As GraphicsBlock = LayerObjectClass.ConstructGraphy(P(1000, 1000), 100, 0, 180)
        Assert.Equal(50.0, ComponentMath.CalcTwoCurveNearestDistance(Seg(950, 1150, 1050, 1150), arc), 6)
    End Sub

    <Fact> Public Sub ALineMeetingAnArcOfSomeWidthIsCutBackToItsNearEdge()
        ' The arc (1000,1000) r 100, 40 wide, has its outer edge at r 120 on the line down from
        ' (1000,1300).
        Dim arc As GraphicsBlock = LayerObjectClass.ConstructGraphy(P(1000, 1000), 100, 0, 180)
        Assert.Equal(180, ComponentMath.DeductRepeatLen(Seg(1000, 1300, 1000, 1000), arc, 40, P(1000, 1300)))
    End Sub

    ' MXCloseClass: the outer lines of a drawing, and the union of a picked chain.

    <Fact> Public Sub ASpurDrawnTwiceOnASquareIsGatheredAsOneOuterLine()
        Dim cad As New MXCadDrawClass.MXCadDrawClass
        cad.SetZoomWindow(-200, -200, 300, 300)
        For Each l In Rect(0, 0, 100, 100).Concat({New Double() {100, 100, 150, 150}, New Double() {100, 100, 150, 150}})
            cad.DrawLine(P(l(0), l(1)), P(l(2), l(3)), 0)
        Next
        Dim finder As New MXCloseClass(cad)
        finder.CalParam()
        Dim lines() As Collection = Nothing
        finder.GetAllLine(lines)
        ' The spur's two ends, and the square's closed outline of five points.
        Assert.Equal({2, 5}, lines.Select(Function(c) c.Count).OrderBy(Function(n) n).ToArray())
    End Sub

    <Fact> Public Sub ChainEndingInTwoArcsOfOneCircleGivesTheLineAndTheJoinedArc()
        ' A half disc about (1000,1000) picked from its left end: the diameter, then the two
        ' quarter arcs of its rim.
        Dim cad As New CadCore
        Dim parts As GraphicsBlock() = {Seg(900, 1000, 1100, 1000), LayerObjectClass.ConstructGraphy(P(1000, 1000), 100, 0, 90), LayerObjectClass.ConstructGraphy(P(1000, 1000), 100, 90, 180)}
        Dim ends As PointDouble() = {P(1100, 1000), P(1000, 1100), P(900, 1000)}
        Dim ps As New Collection
        ps.Add(New UserPoint With {.Pt = P(900, 1000), .fno = 1})
        For k = 0 To 2
            Dim rec As New GraphyRec
            cad.AppendObject(1, parts(k), rec)
            ps.Add(New UserPoint With {.Pt = ends(k), .fno = 1, .fid = rec.fid})
        Next
        Dim union As UnionBlock = Nothing
        MXCloseClass.PsTransToUnion(cad, ps, union)
        Assert.Equal(2, union.data.Count)
        Assert.Equal(100 * Math.PI, CType(union.data(2), GraphicsBlock).CalcLen(), 3)
    End Sub
End Class
