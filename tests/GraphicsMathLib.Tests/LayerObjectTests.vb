Imports GraphicsMathLib.Tests.GeometryJobTests
Public Class LayerObjectTests
    <Fact> Public Sub ArcOverHalfACircleIsNotInsideABoxThatHoldsOnlyItsChord()
        ' Centre (50,50) r 40 from 0 to 270 degrees reaches x 10; the box spans x 40 to 100.
        Dim arc As GraphicsBlock = LayerObjectClass.ConstructGraphy(P(50, 50), 40, 0, 270)
        Assert.False(ComponentMath.IsFullContain(Square(40, 0, 60), arc))
        Assert.True(ComponentMath.IsFullContain(Square(0, 0, 100), arc))
    End Sub

    <Fact> Public Sub OffsetRouteKeepsEachLegParallelAtItsFreeEnds()
        Dim route As UnionBlock = LayerObjectClass.ConstructGraphy(New GraphicsBlock() {Seg(1000, 1000, 1100, 1000), Seg(1100, 1000, 1100, 1100)})
        Dim offset As UnionBlock = Nothing
        LayerObjectClass.OldPsExtendNewPs(route, offset, 10)
        Dim a As PolyLineBlock = offset.data(1), b As PolyLineBlock = offset.data(2)
        Assert.Equal(a.ps(0).Y, a.ps(1).Y, 6)
        Assert.Equal(10.0, Math.Abs(a.ps(0).Y - 1000), 6)
        Assert.Equal(b.ps(0).X, b.ps(1).X, 6)
        Assert.Equal(10.0, Math.Abs(b.ps(0).X - 1100), 6)
    End Sub

    <Fact> Public Sub ConcentricArcsOfOtherRadiiAreNotOnOneCircle()
        Dim a1 As GraphicsBlock = LayerObjectClass.ConstructGraphy(P(1000, 1000), 100, 0, 90)
        Assert.False(LayerObjectClass.IsSameCircleArcObj(a1, LayerObjectClass.ConstructGraphy(P(1000, 1000), 200, 0, 90)))
        Assert.True(LayerObjectClass.IsSameCircleArcObj(a1, LayerObjectClass.ConstructGraphy(P(1000, 1000), 100, 180, 270)))
    End Sub

    <Fact> Public Sub TwoLineBeamOutlineGivesNoZoneAndNoCrash()
        Dim beam As GraphicsBlock = LayerObjectClass.ConstructGraphy(New GraphicsBlock() {Seg(1000, 1000, 2000, 1000), Seg(1000, 1300, 2000, 1300)})
        Dim zone As GraphicsBlock = Nothing
        LayerObjectClass.GetExtenGraphy(CType(Nothing, CadCore), beam, 100, zone)
        Assert.Null(zone)
    End Sub

    <Fact> Public Sub MirroringAPolylineLeavesTheSourcePoints()
        Dim poly As PolyLineBlock = CType(Square(0, 0, 100), PolyLineBlock)
        Dim before() As PointDouble = CType(poly.ps.Clone(), PointDouble())
        Dim mirrored As GraphicsBlock = Nothing
        LayerObjectClass.GetJXObj(poly, 0, mirrored)
        Assert.Equal(before, poly.ps)
    End Sub

    <Fact> Public Sub MirroredArcKeepsItsQuarterSweep()
        Dim arc As GraphicsBlock = LayerObjectClass.ConstructGraphy(P(1000, 1000), 100, 0, 90)
        Dim lone As GraphicsBlock = Nothing, inUnion As GraphicsBlock = Nothing
        LayerObjectClass.GetJXObj(arc, 0, lone)
        LayerObjectClass.GetJXObj(LayerObjectClass.ConstructGraphy(New GraphicsBlock() {arc, Seg(1000, 1000, 1100, 1000)}), 0, inUnion)
        Assert.Equal(50 * Math.PI, lone.CalcLen(), 3)
        Assert.Equal(50 * Math.PI, CType(inUnion, UnionBlock).data.OfType(Of ArcBlock)().Single().CalcLen(), 3)
    End Sub

    <Fact> Public Sub BoxOfPointsAwayFromTheOriginStartsAtTheirLeastCorner()
        Dim box As MBRDoubleVar = LayerObjectClass.GetMbrValue({P(1000, 1200), P(2000, 1500)})
        Assert.Equal({1000.0, 1200.0, 2000.0, 1500.0}, {box.XMin, box.YMin, box.XMax, box.YMax})
    End Sub

    <Fact> Public Sub ArcCrossingAStoredLineTwiceSplitsBothAtEachCrossing()
        ' Drawn from right to left, the line meets the arc about (50,-10), r 20, at x 67.32 and 32.68.
        Dim s As New GraphicsBlockDataClass
        s.DrawLine(P(100, 0), P(0, 0), 0)
        s.DrawArc(P(50, -10), 20, 0, 180, 0)
        Assert.Equal(3, s.BlockInfoDic.Values.Select(Function(b) b.Obj).OfType(Of PolyLineBlock)().Count())
        Assert.Equal(3, s.BlockInfoDic.Values.Select(Function(b) b.Obj).OfType(Of ArcBlock)().Count())
    End Sub

    <Fact> Public Sub ArcCrossingAStoredArcTwiceSplitsBothAtEachCrossing()
        ' The circles about (50,0) and (90,0), r 30, meet at 48.2 and 311.8 degrees on the first.
        Dim s As New GraphicsBlockDataClass
        s.DrawArc(P(50, 0), 30, 10, 350, 0)
        s.DrawArc(P(90, 0), 30, 90, 270, 0)
        Assert.Equal(6, s.BlockInfoDic.Count)
    End Sub

    <Fact> Public Sub TwoCrossingArcsMeetAtThePointOnBoth()
        Dim a1 As GraphicsBlock = LayerObjectClass.ConstructGraphy(P(1000, 1000), 100, 0, 180)
        Dim a2 As GraphicsBlock = LayerObjectClass.ConstructGraphy(P(1100, 1000), 100, 0, 180)
        Dim pt As PointDouble = LayerObjectClass.GetTowGraphyPt(a1, a2)
        Assert.Equal(1050.0, pt.X, 3)
        Assert.Equal(1000 + Math.Sqrt(7500), pt.Y, 3)
    End Sub

    <Fact> Public Sub PickedSixtyDegreeArcBoundsTheUnionByItsEnds()
        Dim cad As New CadCore
        cad.AppendObject(1, LayerObjectClass.ConstructGraphy(P(1000, 1000), 100, 0, 60), New GraphyRec With {.fid = 5})
        Dim picks As New Collection
        picks.Add(New UserPoint With {.Pt = P(1100, 1000), .fno = 1, .fid = 5})
        picks.Add(New UserPoint With {.Pt = P(1050, 1000 + Math.Sqrt(7500)), .fno = 1, .fid = 5})
        Dim union As UnionBlock = Nothing
        LayerObjectClass.PsTransToUnion2(cad, picks, union)
        Assert.Equal({1050.0, 1000.0}, {Math.Round(union.DblMbr.XMin, 3), Math.Round(union.DblMbr.YMin, 3)})
    End Sub

    <Fact> Public Sub ArcOfAnOutlineCutIntoChordsStaysOnItsSideOfTheCentre()
        ' A quarter disc about (1000, 1000), r 100, from 0 to 90 degrees: its chords run from
        ' (1100, 1000) to (1000, 1100), meeting the two edges.
        Dim disc As GraphicsBlock = LayerObjectClass.ConstructGraphy(New GraphicsBlock() {Seg(1000, 1000, 1100, 1000), LayerObjectClass.ConstructGraphy(P(1000, 1000), 100, 0, 90), Seg(1000, 1100, 1000, 1000)})
        Dim ys = CType(LayerObjectClass.GetCutArcArea(disc), UnionBlock).data.OfType(Of PolyLineBlock)().SelectMany(Function(l) l.ps).Select(Function(pt) pt.Y)
        Assert.Equal({1000.0, 1100.0}, {ys.Min(), ys.Max()})
    End Sub
End Class
