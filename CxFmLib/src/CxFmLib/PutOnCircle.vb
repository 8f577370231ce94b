' Previews a circular beam or wall while the cursor moves, treating the last picked point as the
' circle's centre and the cursor as a point on it. DynWorldDrawing picks a colour and a half-width
' from the current symbol type. GetTwoArcByCircle then splits the circle into two three-point arcs
' through the cursor and a second point. Each arc becomes a polyline, is offset into a band of the
' member's width, and is drawn as a hatch from GetHatch. Nothing is drawn until a point has been
' picked and isFirst is false, state kept by the command that collects the points.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Drawing
Imports RaldaZa.MxBase.MxGraphic
Imports RenraRio.XComponentParam
Imports RenraRio.XDbInstance
Imports RenraRio.XDbProject
Imports RenraRio.XDbSymble
Imports BelneVia.Command
Imports MxDrawXLib
Imports RenraRio
Imports RenraRio.CxEvent
Imports RaldaZa.MxBase.MxGraphic.GraphicEdit
Imports RaldaZa.MxBase.MxGraphic.GraphicConstruct
Imports RaldaZa.MxBase.Layer
Imports RaldaZa.MxBase.MxGeometry
Imports FoundationOperation.Common
Imports RaldaZa.MxBase.MxMath.GeometryMath
Imports RaldaZa.MxBase.MxMath.PolylineUtil
Imports RaldaZa.MxBase.Entity

Namespace CxFmLib
Partial Public Class GeneralDrawingMethod

    Partial Private Class PutOnCircle
        Inherits ExcuteSingleSubCmdBase

        ''' <summary>
        ''' Picked points in order; only the last one is read here, as the circle's centre.
        ''' </summary>
        Private listPt As List(Of MxDrawPoint)

        ''' <summary>
        ''' Runs on every cursor move while a point prompt is active and draws a temporary preview
        ''' only; nothing is added to the drawing.
        ''' </summary>
        Protected Overrides Sub DynWorldDrawing(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            ' Only foundation beams, beams, core walls and brick walls get a preview; any other
            ' symbol type leaves the view untouched.
            If PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID <> XSymbleTypeEnum.GT_FoundationBeam Then
                If PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID <> XSymbleTypeEnum.GT_Beam Then
                    If PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID <> XSymbleTypeEnum.GT_CoreWall Then
                        If PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID <> XSymbleTypeEnum.GT_BrickWall Then
                            Exit Sub
                        End If
                    End If
                End If
            End If

            ' With no picked point there is no centre yet.
            If listPt.Count = 0 Then
                Exit Sub
            End If

            ' isFirst true means no centre is waiting for its circle, so there is nothing to
            ' preview.
            If isFirst = True Then
                Exit Sub
            End If

            Dim worldDraw As MxDrawWorldDraw = e.pWorldDraw

            If PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = XSymbleTypeEnum.GT_FoundationBeam Then

                ' Each branch takes the preview colour from the system colour table entry for its
                ' member type and packs the RGB parts into the integer the draw object expects.
                Dim color As System.Drawing.Color = PubModule.m_DbM.SystemDb.GjColor.GetGjColorItemByType(GjColorSobstanceEnum.GJ_DATABEAM).GetColor()
                worldDraw.Color = ConvertColorToInt32(color.R, color.G, color.B)

                Dim fdBeam As XSymbleFoundationBeam = CType(PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleFoundationBeam)
                ' pWidth is half the member width, used both to shift the arc radius and as the
                ' offset distance below; a width of 300 gives 150.
                pWidth = fdBeam.Width / 2

            ElseIf PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = XSymbleTypeEnum.GT_Beam Then

                Dim color As System.Drawing.Color = PubModule.m_DbM.SystemDb.GjColor.GetGjColorItemByType(GjColorSobstanceEnum.GJ_BEAM).GetColor()
                worldDraw.Color = ConvertColorToInt32(color.R, color.G, color.B)

                Dim beam As XSymbleBeam = CType(PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleBeam)

                pWidth = beam.Width / 2

            ElseIf PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = XSymbleTypeEnum.GT_CoreWall Then

                Dim color As System.Drawing.Color = PubModule.m_DbM.SystemDb.GjColor.GetGjColorItemByType(GjColorSobstanceEnum.GJ_CORWALL).GetColor()
                worldDraw.Color = ConvertColorToInt32(color.R, color.G, color.B)

                Dim corWall As XSymbleCoreWall = CType(PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleCoreWall)
                pWidth = corWall.Width / 2
            ElseIf PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = XSymbleTypeEnum.GT_BrickWall Then

                Dim color As System.Drawing.Color = PubModule.m_DbM.SystemDb.GjColor.GetGjColorItemByType(GjColorSobstanceEnum.GJ_BRICKWALL).GetColor()
                worldDraw.Color = ConvertColorToInt32(color.R, color.G, color.B)

                Dim brickWall As XSymbleBrickWall = CType(PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleBrickWall)
                pWidth = brickWall.Width / 2
            End If


            Dim currPoint As MxDrawPoint = New MxDrawPoint
            currPoint.x = e.dX
            currPoint.y = e.dY

            ' The cursor is passed as the start point on the circle and the last pick as the
            ' centre.
            Dim listArc As List(Of MxDrawArc) = GetTwoArcByCircle(currPoint, listPt(listPt.Count - 1), pWidth)


            ' If either arc cannot be built, this frame shows no preview at all.
            If listArc Is Nothing Then
                Exit Sub
            End If

            ' The arcs are turned into polylines so GetOffsetProfile can widen them into closed
            ' outlines.
            Dim line1 As MxDrawPolyline = NewPolyline(listArc(0))
            Dim line2 As MxDrawPolyline = NewPolyline(listArc(1))

            '偏移圆弧
            Dim oset1Arc As MxDrawPolyline = GetOffsetProfile(line1, pWidth)
            Dim oset2Arc As MxDrawPolyline = GetOffsetProfile(line2, pWidth)
            ' If offsetting fails for either half, neither half is drawn, so the preview is all or
            ' nothing.
            If oset1Arc Is Nothing OrElse oset2Arc Is Nothing Then
                Exit Sub
            End If

            Dim hatch1 As MxDrawHatch = GetHatch(oset1Arc)
            Dim hatch2 As MxDrawHatch = GetHatch(oset2Arc)

            '画右边的填充
            worldDraw.DrawEntity(hatch1)
            '画左边的填充
            worldDraw.DrawEntity(hatch2)

        End Sub

        ''' <summary>
        ''' Splits the circle through startPt around centerPt into two three-point arcs (start,
        ''' middle, end), then shifts both radii for the current placement setting; returns Nothing
        ''' if either arc cannot be built.
        ''' </summary>
        Private Function GetTwoArcByCircle(ByVal startPt As MxDrawPoint, ByVal centerPt As MxDrawPoint, ByVal halfWidth As Double) As List(Of MxDrawArc)

            Dim radius As Double = startPt.DistanceTo(centerPt)
            ' Both arcs end at pEndT, obtained from GetExtendPoint with startPt, centerPt and the
            ' radius.
            Dim pEndT As MxDrawPoint = GetExtendPoint(startPt, centerPt, radius)
            Dim boundPts1 As MxDrawPoints = GetLineBoundPoints(startPt, pEndT, radius, 0, 0, 0)
            ' The midpoint of the third and fourth bound points of the segment from startPt to
            ' pEndT becomes arc1's middle point.
            Dim pDrawCenterPt1 As MxDrawPoint = GetCenterPoint(boundPts1.Item(2), boundPts1.Item(3))

            ' The same call with the endpoints swapped gives the bound points for arc2, which runs
            ' from pEndT back to startPt.
            Dim boundPts2 As MxDrawPoints = GetLineBoundPoints(pEndT, startPt, radius, 0, 0, 0)
            Dim pDrawCenterPt2 As MxDrawPoint = GetCenterPoint(boundPts2.Item(2), boundPts2.Item(3))

            Dim arc1 As MxDrawArc = ConstructArc(startPt, pDrawCenterPt1, pEndT)
            Dim arc2 As MxDrawArc = ConstructArc(pEndT, pDrawCenterPt2, startPt)
            If arc1 Is Nothing OrElse arc2 Is Nothing Then
                Return Nothing
            End If


            ' MetaMid shrinks both radii by halfWidth and MetaUp grows them; any other setting
            ' leaves them unchanged. With radius 1000 and halfWidth 150, that gives 850 or 1150.
            If PubModule.m_UiM.DrawParam.isUpOrCenterOrButton = LayerOperate.ySizeMiddleOrButtom.MetaMid Then
                arc1.Radius = arc1.Radius - halfWidth
                arc2.Radius = arc2.Radius - halfWidth
            ElseIf PubModule.m_UiM.DrawParam.isUpOrCenterOrButton = LayerOperate.ySizeMiddleOrButtom.MetaUp Then
                arc1.Radius = arc1.Radius + halfWidth
                arc2.Radius = arc2.Radius + halfWidth
            End If

            Dim listArc As New List(Of MxDrawArc)
            listArc.Add(arc1)
            listArc.Add(arc2)

            Return listArc
        End Function

        ''' <summary>
        ''' Builds one hatch whose single boundary loop follows the polyline vertex by vertex.
        ''' </summary>
        Private Function GetHatch(ByVal drawPolyline As MxDrawPolyline) As MxDrawHatch
            '根据多段线画填充
            Dim pBoundRb As MxDrawResbuf = New MxDrawResbufClass()
            For k As Integer = 0 To drawPolyline.NumVerts - 1
                ' Each vertex adds its point and then its bulge, so arc segments stay curved in
                ' the hatch boundary rather than becoming straight chords.
                pBoundRb.AddPoint(drawPolyline.GetPointAt(k))
                pBoundRb.AddDouble(drawPolyline.GetBulgeAt(k))
            Next

            Dim pHatchDs As MxDrawHatch = New MxDrawHatchClass()
            pHatchDs.AppendLoop(2, pBoundRb)

            SetHatchTransparency(pHatchDs, 150)

            Return pHatchDs
        End Function

    End Class

End Class

End Namespace
