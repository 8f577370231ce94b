Public Class ClosedAreaTests
    Private Shared Function Pt(x As Double, y As Double) As MxDrawPoint
        Dim p As New MxDrawPoint
        p.x = x
        p.y = y
        Return p
    End Function

    ''' <summary>Draws the entities into a new stand-in drawing and returns them as the drawing holds them.</summary>
    Private Shared Function Drawn(ParamArray ents() As MxDrawEntity) As List(Of MxDrawEntity)
        Dim db As New MxDrawDatabase
        Return ents.Select(Function(e) CType(db.ObjectIdToObject(db.CurrentSpace().AddEntity(e)), MxDrawEntity)).ToList()
    End Function

    Private Shared Function Line(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As MxDrawEntity
        Return New MxDrawLine With {.StartPoint = Pt(x1, y1), .EndPoint = Pt(x2, y2)}
    End Function

    Private Shared Function Rect(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As MxDrawEntity()
        Return {Line(x1, y1, x2, y1), Line(x2, y1, x2, y2), Line(x2, y2, x1, y2), Line(x1, y2, x1, y1)}
    End Function

    Private Shared Function Xs(pl As MxDrawPolyline) As IEnumerable(Of Double)
        Return Enumerable.Range(0, pl.NumVerts).Select(Function(i) pl.GetPointAt(i).x)
    End Function

    <Fact> Public Sub TouchingRectanglesGiveTwoInnerAreasAndOneOuterInPlace()
        Dim ents = Drawn(Rect(1000, 500, 1100, 550).Concat(Rect(1100, 500, 1200, 550)).ToArray())
        Dim inner As List(Of MxDrawPolyline) = ZenriRen.CloseClass.GetMultiMinArea(ents)
        Assert.Equal(2, inner.Count)
        Assert.All(inner, Sub(pl) Assert.Equal(4, pl.NumVerts))
        Assert.Equal({1000.0, 1100.0}, inner.Select(Function(pl) Xs(pl).Min()).OrderBy(Function(x) x))
        Dim outer As MxDrawPolyline = ZenriRen.CloseClass.GetSingleMaxArea(ents)
        Assert.True(outer.IsClosedStatus)
        Assert.Equal(1000.0, Xs(outer).Min(), 6)
        Assert.Equal(1200.0, Xs(outer).Max(), 6)
        Assert.Equal(1000.0, CType(ents(0), MxDrawLine).StartPoint.x, 6)
    End Sub

    <Fact> Public Sub OpenShapeGivesNoArea()
        Dim ents = Drawn(Line(0, 50, 0, 0), Line(0, 0, 100, 0), Line(100, 0, 100, 50))
        Assert.Empty(ZenriRen.CloseClass.GetMultiMinArea(ents))
        Assert.Null(ZenriRen.CloseClass.GetSingleMaxArea(ents))
    End Sub

    <Fact> Public Sub ArcSideBecomesABulge()
        Dim arc As New MxDrawArc With {.Center = Pt(50, 0), .Radius = 50, .StartAngle = 0, .EndAngle = Math.PI}
        Dim outline As MxDrawPolyline = ZenriRen.CloseClass.GetSingleMaxArea(Drawn(arc, Line(0, 0, 100, 0)))
        Dim bulges = Enumerable.Range(0, outline.NumVerts).Select(Function(i) outline.GetBulgeAt(i)).Where(Function(b) Math.Abs(b) > 0.000001).ToList()
        Assert.Single(bulges)
        Assert.Equal(1.0, Math.Abs(bulges(0)), 3)
        Dim lo As MxDrawPoint = Nothing, hi As MxDrawPoint = Nothing
        outline.GetBoundingBox(lo, hi)
        Assert.Equal(0.0, lo.y, 3)
        Assert.Equal(50.0, hi.y, 3)
    End Sub

    <Fact> Public Sub BoardShrinksEachAreaByHalfTheEdgeWidth()
        Dim col As New Collection
        For Each e As MxDrawEntity In Drawn(Rect(0, 0, 1000, 500).Concat(Rect(1000, 0, 2000, 500)).ToArray())
            e.SetxDataDouble(ZenriRen.JigsawBlockCode.board_width, 0, 200)
            col.Add(e)
        Next
        Dim boards As List(Of MxDrawPolyline) = New ZenriRen.BoardClass().GetBoard(col, False)
        Assert.Equal({100.0, 1100.0}, boards.Select(Function(pl) Math.Round(Xs(pl).Min())).OrderBy(Function(x) x))
        Assert.Equal({900.0, 1900.0}, boards.Select(Function(pl) Math.Round(Xs(pl).Max())).OrderBy(Function(x) x))
    End Sub
End Class
