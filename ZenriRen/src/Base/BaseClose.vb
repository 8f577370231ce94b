Imports CadLib
Imports GraphicsMathLib
Imports MxDrawXLib

Namespace Base

    ''' <summary>
    ''' Shared ground of the closed-area classes (CloseClass, BoardClass): MxDraw curves are drawn
    ''' into a GraphicsBlockDataClass, which breaks them at their crossings, and the loops found in
    ''' it come back as MxDraw polylines.
    ''' </summary>
    Public MustInherit Class BaseClose

        ''' <summary>The segment store the curves are drawn into; the subclasses set it.</summary>
        Protected mGridBreak As GraphicsMathLib.GraphicsBlockDataClass

        ''' <summary>
        ''' Draws one curve into mGridBreak with index as the type of its pieces. False, and nothing
        ''' drawn, for an entity that gives no line or arc geometry (text, Nothing, unknown kinds).
        ''' </summary>
        Protected Function DrawCurve(ByVal curve As MxDrawEntity, ByVal index As Integer) As Boolean
            Dim graphy As GraphicsBlock = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(curve)
            If graphy Is Nothing Then Return False
            If TypeOf graphy Is UnionBlock Then
                If DirectCast(graphy, UnionBlock).data.Count = 0 Then Return False
            ElseIf Not (TypeOf graphy Is PolyLineBlock OrElse TypeOf graphy Is ArcBlock OrElse TypeOf graphy Is EllipseBlock) Then
                Return False
            End If
            mGridBreak.DrawObj(graphy, index)
            Return True
        End Function

        ''' <summary>A copy of the entity, outside any drawing, so that moving it leaves the input as it is.</summary>
        Protected Function CloneEntity(ByVal ent As MxDrawEntity) As MxDrawEntity
            If ent Is Nothing Then Return Nothing
            Return TryCast(ent.Clone(), MxDrawEntity)
        End Function

        ''' <summary>The lower left corner of the bounding boxes of all entities in the list.</summary>
        Protected Function GetMinPtBoundings(ByVal ents As IList) As MxDrawPoint
            Dim present As New List(Of MxDrawEntity)
            For Each ent As MxDrawEntity In ents
                If ent IsNot Nothing Then present.Add(ent)
            Next
            Dim xMin, yMin, xMax, yMax As Double
            If present.Count > 0 Then MxCloseClass.GetZoomWindow(present, xMin, yMin, xMax, yMax)
            Dim pt As New MxDrawPoint
            pt.x = xMin
            pt.y = yMin
            Return pt
        End Function

        ''' <summary>
        ''' A closed polyline through the points of a loop from CloseClassNew (UserPointNew items;
        ''' the piece of each item runs from the item before it). A repeated first point at the end
        ''' is dropped, and arc pieces become bulges. Nothing for fewer than three items.
        ''' </summary>
        Protected Function CreatePolylineByPtCol(ByVal ptCol As Collection) As MxDrawPolyline
            If ptCol Is Nothing OrElse ptCol.Count < 3 Then Return Nothing
            Dim n As Integer = ptCol.Count
            If ComponentMath.IsSamePoint(CType(ptCol(1), UserPointNew).pt, CType(ptCol(n), UserPointNew).pt) Then n -= 1
            Dim vertices As New Collection
            For i As Integer = 1 To n
                vertices.Add(ptCol(i))
            Next
            Dim pl As MxDrawPolyline = MxCloseClass.GetPolyLineFromPsArray(vertices)
            For i As Integer = 2 To ptCol.Count
                Dim upt As UserPointNew = CType(ptCol(i), UserPointNew)
                If TypeOf upt.Obj Is ArcBlock AndAlso i - 2 < pl.NumVerts Then
                    pl.SetBulgeAt(i - 2, GetArcBulge(upt.Obj, CType(ptCol(i - 1), UserPointNew).pt, upt.pt))
                End If
            Next
            pl.IsClosedStatus = True
            Return pl
        End Function

        ''' <summary>The polyline of a closed outline (a union of lines, or a polyline block).</summary>
        Protected Function GraphicsBlocktoPl(ByVal graphy As GraphicsBlock) As MxDrawPolyline
            Return ComFunction.GraphyObjToMxPolyline(graphy)
        End Function

        ''' <summary>
        ''' The bulge of the piece of arc that runs from p0 to p1: tan of a quarter of its sweep,
        ''' positive when it turns counter-clockwise. The side of the chord that the arc's middle
        ''' point lies on tells the turn, and the side of the centre whether it is the larger part.
        ''' </summary>
        Private Shared Function GetArcBulge(ByVal arc As GraphicsBlock, ByVal p0 As PointDouble, ByVal p1 As PointDouble) As Double
            Dim r As Double = ComponentMath.GetRadiusByMbr(arc.DblMbr)
            Dim chord As Double = ComponentMath.CalcDistance(p0, p1)
            If r <= 0 OrElse chord <= 0 Then Return 0
            Dim mid As PointDouble = ComponentMath.GetLineArcMiddlePoint(arc)
            Dim center As PointDouble = ComponentMath.GetOriginPtByMbr(arc.DblMbr)
            Dim dx As Double = p1.X - p0.X
            Dim dy As Double = p1.Y - p0.Y
            Dim midSide As Double = dx * (mid.Y - p0.Y) - dy * (mid.X - p0.X)
            Dim centerSide As Double = dx * (center.Y - p0.Y) - dy * (center.X - p0.X)
            Dim sweep As Double = 2 * Math.Asin(Math.Min(1.0, chord / (2 * r)))
            If Math.Abs(centerSide) > 0.000001 * chord * r AndAlso Math.Sign(centerSide) = Math.Sign(midSide) Then
                sweep = 2 * Math.PI - sweep
            End If
            Dim bulge As Double = Math.Tan(sweep / 4)
            Return If(midSide < 0, bulge, -bulge)
        End Function
    End Class

End Namespace
