' Two MxDraw custom-entity event handlers. The first handles a single span stored as a start
' point, an end point and a start bulge, where a bulge of 0 means a straight chord. It draws the
' span, reports its extents and grips, snaps to its midpoint, and moves numbered m_Point entries.
' The second reads the entity as a CustomBeam of spans. It hatches the beam's profiles, labels the
' beam, and moves or transforms span end points. Its mBeam field is rebuilt on every grip move and
' transform, and is reused by Explode for entities whose ObjectID is 0.
Imports MxDrawXLib
Imports AxMxDrawXLib
Imports BelneVia.Box
Imports BelneVia.Geometry
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath

Namespace TalteTro
    ''' <summary>
    ''' ˝áąąą«ąŁÂ·Ľü˛ż·Ö
    ''' </summary>
    Class Cx_CustomCurveEvent
        Inherits BaseCxCustomEntityEvent
        ''' <summary>
        ''' Links between a numbered point on this entity and a numbered point on another entity. It
        ''' is read only by the neighbour-adjusting pass at the end of CxCustom_moveGripPointsAt.
        ''' </summary>
        Private listPtAndSel As New List(Of PtAndSel)
        ''' <summary>
        ''' pt and selPt are the numeric suffixes appended to "m_Point" on this entity and on sel.
        ''' </summary>
        Private Class PtAndSel
            Public pt As Integer
            Public selPt As Integer
            Public sel As MxDrawCustomEntity
            Public Sub New(pt As Integer, selPt As Integer, sel As MxDrawCustomEntity)
                Me.pt = pt
                Me.selPt = selPt
                Me.sel = sel
            End Sub
        End Class
        Public Sub New(mDbm As DbManager, cadobj As AxMxDrawX)
            MyBase.New(mDbm, cadobj)
        End Sub
        ''' <summary>
        ''' Set True on every pass of the move loop in CxCustom_moveGripPointsAt. The
        ''' neighbour-adjusting block there runs only while this is still False.
        ''' </summary>
        Dim isOne As Boolean = False
        ''' <summary>
        ''' The span is drawn as a straight line only when the bulge is exactly 0.0. Any non-zero
        ''' bulge, however small, goes through DrawArc3.
        ''' </summary>
        Public Overrides Sub CxCustom_Explode(cus As MxDrawXLib.MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_ExplodeEvent)
            Dim pw As MxDrawWorldDraw = e.pDraw
            Dim dBug As Double = cus.GetDouble("m_SpanStartBulge")
            Dim p1 As MxDrawPoint = cus.GetPoint("m_SpanStartPoint")
            Dim p2 As MxDrawPoint = cus.GetPoint("m_SpanEndPoint")
            If dBug = 0.0 Then
                pw.DrawLine(p1.x, p1.y, p2.x, p2.y)
            Else
                pw.DrawArc3(p1.x, p1.y, p2.x, p2.y, dBug)
            End If

        End Sub
        ''' <summary>
        ''' »ńČˇÎďĽţ·ÜΧ
        ''' </summary>
        ''' <param name="cus">Ę¸Á¿¶ÔĎó</param>
        ''' <param name="e"></param>
        Public Overrides Sub CxCustom_getGeomExtents(cus As MxDrawXLib.MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getGeomExtentsEvent)
            Dim value1 As MxDrawPoint = cus.GetPoint("m_SpanStartPoint")
            Dim value2 As MxDrawPoint = cus.GetPoint("m_SpanEndPoint")
            Dim dBug As Double = cus.GetDouble("m_SpanStartBulge")
            If dBug <> 0.0 Then
                ' The arc is built through PubModule.m_DbM.CptCadObj rather than this handler's
                ' CadObj, and its bounding box supplies the extents. Item(0) of the box is the
                ' minimum corner and Item(1) is the maximum.
                Dim arc As MxDrawArc = GraphicConstruct.ConstructArc(PubModule.m_DbM.CptCadObj, value1, value2, dBug)
                Dim abox As MxDrawPoints = FMMath.GetMaxBoundingBox(New List(Of MxDrawEntity) From {arc})
                e.dMinX = abox.Item(0).x
                e.dMinY = abox.Item(0).y
                e.dMaxX = abox.Item(1).x
                e.dMaxY = abox.Item(1).y
                Return
            End If
            ' For a straight span the extents are the box around the two span end points.
            Dim cbox = New CxBox({value1, value2})
            e.dMinX = cbox.mMinPt.x
            e.dMinY = cbox.mMinPt.y
            e.dMaxX = cbox.mMaxPt.x
            e.dMaxY = cbox.mMaxPt.y
        End Sub
        ''' <summary>
        ''' Returns three grips in a fixed order: index 0 is the start, 1 is the end, 2 is the
        ''' middle. CxCustom_moveGripPointsAt relies on indices 0 and 1. The bulge comes from
        ''' XComponentParam rather than being read directly from m_SpanStartBulge.
        ''' </summary>
        Public Overrides Sub CxCustom_getGripPoints(cus As MxDrawXLib.MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getGripPointsEvent)
            Dim bugle As Double = XComponentParam.GetCurveComponentBulge(cus)
            Dim rsb As MxDrawResbuf = New MxDrawResbufClass()
            If bugle = 0.0 Then

                Dim pt0 As MxDrawPoint = cus.GetPoint("m_SpanStartPoint")
                Dim pt1 As MxDrawPoint = cus.GetPoint("m_SpanEndPoint")
                ' For a straight span, the middle grip is simply the chord midpoint.
                Dim ptCenter As MxDrawPoint = GeometryMath.GetCenterPoint(pt0, pt1)
                rsb.AddPoint(pt0)
                rsb.AddPoint(pt1)
                rsb.AddPoint(ptCenter)

            Else
                Dim pt0 As MxDrawPoint = cus.GetPoint("m_SpanStartPoint")
                Dim pt1 As MxDrawPoint = cus.GetPoint("m_SpanEndPoint")
                Dim ptCenter As MxDrawPoint = GeometryMath.GetCenterPoint(pt0, pt1)
                Dim ptLine As MxDrawLine = New MxDrawLineClass()
                ptLine.StartPoint = (pt0)
                ptLine.EndPoint = (pt1)

                ' Turning the chord 90 degrees about its midpoint gives its perpendicular
                ' bisector, which crosses the arc at the arc's midpoint. For a chord from (0,0) to
                ' (10,0), the rotated line runs from (5,-5) to (5,5).
                ptLine.Rotate(ptCenter, GeometryMath.AngleToRadian(90.0))
                Dim arc As MxDrawArc = GraphicConstruct.ConstructArc(PubModule.m_DbM.CptCadObj, pt0, pt1, bugle)
                ' The line is extended because the arc's sagitta equals bulge times half the
                ' chord. When the absolute bulge exceeds 1, the apex lies beyond the rotated
                ' chord's ends. Only the first intersection is used as the middle grip.
                Dim ptCenter2 As MxDrawPoints = ptLine.IntersectWith(arc, eExtendOption.mxeExtendThisEntity)
                rsb.AddPoint(pt0)
                rsb.AddPoint(pt1)
                rsb.AddPoint(ptCenter2.Item(0))

            End If
            ' The grip list is returned through the resbuf. The COM wrapper is released once the
            ' control has it.
            Me.CadObj.SetEventRetEx(rsb)
            Marshal.ReleaseComObject(rsb)
            e.pOk = 1
        End Sub


        ''' <summary>
        ''' »ńČˇn¶¨¶ą
        ''' </summary>
        ''' <param name="cus"></param>
        ''' <param name="e"></param>
        Public Overrides Sub CxCustom_getOsnapPoints(cus As MxDrawXLib.MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getOsnapPointsEvent)
            ' Only midpoint snap is answered. The candidate is the point at half the location
            ' curve's length. For a length of 200, that is the point at distance 100. It is
            ' offered only when it lies within 5 units of the pick point; every other case reports
            ' pOk = 0.
            Select Case (e.lOsnapMode)
                Case eOsnapMode.gcMcOsModeMid

                    Dim ptFm = XComponentParam.GetCurveComponentLocation(cus)
                    Dim sendPt As New MxDrawPointClass
                    sendPt.x = e.dPickPointX
                    sendPt.y = e.dPickPointY
                    Dim piont As MxDrawPoint = ptFm.GetPointAtDist2(ptFm.GetLength2() / 2)
                    If piont.IsEqualTo(sendPt, 5) Then
                        e.pSnapPointsX = piont.x
                        e.pSnapPointsY = piont.y
                        e.pOk = 1
                        Exit Sub
                    End If
            End Select
            e.pOk = 0
        End Sub
        ''' <summary>
        ''' µăŇĆ¶Ż
        ''' </summary>
        ''' <param name="cus"></param>
        ''' <param name="e"></param>
        Public Overrides Sub CxCustom_moveGripPointsAt(cus As MxDrawXLib.MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_moveGripPointsAtEvent)
            ' Walks m_Point1 through m_PtCount and adds the drag offset to each. Dragging grip 0
            ' leaves m_Point2 alone, and grip 1 leaves m_Point1 alone; other grips move every
            ' point.
            Dim ptCount As Integer = cus.GetLong("m_PtCount")
            For i = 1 To ptCount
                If e.lGridIndex = 0 AndAlso i = 2 Then
                    isOne = True
                    Continue For
                End If
                If e.lGridIndex = 1 AndAlso i = 1 Then
                    isOne = True
                    Continue For
                End If

                isOne = True
                Dim pt0 As MxDrawPoint = Nothing
                ' Point 1 is kept at least 10 units from the span end, and every other point at
                ' least 10 units from the span start. For example, if the span end is at (0,0) and
                ' m_Point1 would land at (5,0), the distance is 5, so the point keeps its old
                ' position.
                If i = 1 Then

                    pt0 = cus.GetPoint("m_SpanEndPoint")
                Else

                    pt0 = cus.GetPoint("m_SpanStartPoint")
                End If

                Dim pt1 As MxDrawPoint = cus.GetPoint("m_Point" + i.ToString)
                pt1.x += e.dOffsetX
                pt1.y += e.dOffsetY
                If pt1.DistanceTo(pt0) < 10 Then
                    Continue For
                End If
                cus.SetPoint("m_Point" + i.ToString, pt1)

            Next

            ' Reached only when the loop above made no pass (m_PtCount below 1) and the flag was
            ' still False. Each linked entity is then re-joined to this one at a single
            ' intersection point; an intersection count other than one leaves both entities
            ' unchanged.
            If (Not isOne) Then
                For Each item In listPtAndSel
                    Dim sel As MxDrawCustomEntity = item.sel
                    Dim selbugle As Double = cus.GetDouble("m_SpanStartBulge")
                    Dim selp1 As MxDrawPoint = cus.GetPoint("m_SpanStartPoint")
                    Dim selp2 As MxDrawPoint = cus.GetPoint("m_SpanEndPoint")
                    Dim bugle As Double = sel.GetDouble("m_SpanStartBulge")
                    Dim p1 As MxDrawPoint = sel.GetPoint("m_SpanStartPoint")
                    Dim p2 As MxDrawPoint = sel.GetPoint("m_SpanEndPoint")
                    ' When this span is curved, the linked entity itself is intersected with the
                    ' rebuilt arc, and only this entity's point is updated.
                    If (selbugle <> 0.0) Then
                        Dim arc As MxDrawArc = GraphicConstruct.ConstructArc(PubModule.m_DbM.CptCadObj, selp1, selp2, selbugle)
                        Dim ptNews As MxDrawPoints = sel.IntersectWith(arc, eExtendOption.mxeExtendBothEntity)
                        If ptNews IsNot Nothing AndAlso ptNews.Count = 1 Then
                            cus.SetPoint("m_Point" & item.pt, ptNews.Item(0))

                        End If
                    Else
                        ' When this span is straight, both spans become lines extended both ways.
                        ' Parallel lines give no single crossing and are skipped. The crossing is
                        ' written to both entities, and both are marked write-enabled.
                        Dim pl As MxDrawLine = GraphicConstruct.ConstructLine(p1.x, p1.y, p2.x, p2.y)
                        Dim pl2 As MxDrawLine = GraphicConstruct.ConstructLine(selp1.x, selp1.y, selp2.x, selp2.y)
                        Dim ptNews As MxDrawPoints = pl.IntersectWith(pl2, eExtendOption.mxeExtendBothEntity)
                        If ptNews IsNot Nothing AndAlso ptNews.Count = 1 Then
                            cus.SetPoint("m_Point" & item.pt, ptNews.Item(0))
                            item.sel.SetPoint("m_Point" & item.selPt, ptNews.Item(0))
                            cus.AssertWriteEnabled()
                            item.sel.AssertWriteEnabled()
                        End If
                    End If
                Next

            End If

        End Sub
        ''' <summary>
        ''' Applies the transform matrix to every numbered point m_Point1 through m_PtCount, writing
        ''' each one back in turn.
        ''' </summary>
        Public Overrides Sub CxCustom_transformBy(cus As MxDrawXLib.MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_transformByEvent)
            Dim ptCount As Integer = cus.GetLong("m_PtCount")
            For i = 1 To ptCount
                Dim pt1 As MxDrawPoint = cus.GetPoint("m_Point" + i.ToString)
                pt1.TransformBy((e.pMatXform))
                cus.SetPoint("m_Point" + i.ToString, pt1)
            Next

        End Sub
    End Class

    ''' <summary>
    ''' čÓ¸Ląó¶ÎŻě
    ''' </summary>
    Class Cx_BeamComponentCustomEntityEvent
        Inherits BaseCxCustomEntityEvent


        Public Sub New(mDbm As DbManager, cadobj As AxMxDrawX)
            MyBase.New(mDbm, cadobj)
        End Sub

        ''' <summary>
        ''' Ęµ¸öÁ˝ŕ¶ÎŕĘŤ
        ''' </summary>
        ''' <param name="spanCus"></param>
        ''' <param name="pDraw"></param>
        ''' <param name="sy"></param>
        Private Sub DrawBeamSpan(spanCus As MxDrawCustomEntity, pDraw As MxDrawWorldDraw, sy As CustomXSymble)
            ' The span is rebuilt as a two-vertex polyline carrying the start bulge. Spans shorter
            ' than 1 unit are not drawn.
            Dim pl As New MxDrawPolyline
            pl.AddVertexAt(spanCus.GetPoint("m_SpanStartPoint"), spanCus.GetDouble("m_SpanStartBulge"), -1, -1)
            pl.AddVertexAt(spanCus.GetPoint("m_SpanEndPoint"), 0, -1, -1)
            If pl.GetLength2() < 1 Then
                Return
            End If

            ' m_SpanWidth is read as an integer, and 0 falls back to the symbol width. The profile
            ' is offset by half the width on each side, so a width of 300 gives an offset of 150.
            ' No hatch is drawn if no profile results.
            Dim width As Double = spanCus.GetLong("m_SpanWidth")
            If width = 0 Then
                width = sy.Width
            End If
            Dim profile As MxDrawPolyline = GetProfileByCustomEntity(pl, width / 2)

            If (profile Is Nothing) Then
                Return
            End If
            Dim MxDrawHatch As MxDrawHatch = NewMxDrawHatch(profile, sy)
            pDraw.DrawEntity(MxDrawHatch)
        End Sub
        ''' <summary>
        ''' Beam last built from an entity. It is replaced on every grip move and transform, and by
        ''' Explode as described below.
        ''' </summary>
        Dim mBeam As CustomBeam
        Public Overrides Sub CxCustom_Explode(cusEntity As MxDrawXLib.MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_ExplodeEvent)
            Dim sy As CustomXSymble = CustomXSymble.Create(CadObj, cusEntity)
            If sy Is Nothing Then
                Return
            End If
            ' An entity with a non-zero ObjectID always gets a fresh beam. An entity with ObjectID
            ' 0 reuses the cached beam when one exists, which may be the one left by the last move
            ' or transform.
            If cusEntity.ObjectID <> 0 OrElse mBeam Is Nothing Then
                mBeam = New CustomBeam(CadObj, cusEntity)
            End If
            If mBeam.ListSpan.Count = 0 Then Return
            Dim pDraw As MxDrawWorldDraw = e.pDraw


            ' Each profile from GetSameProfile becomes one hatch. Draw order is set to hatch
            ' before every hatch is drawn.
            For Each profile In mBeam.GetSameProfile()
                Dim MxDrawHatch As MxDrawHatch = NewMxDrawHatch(profile, sy)
                pDraw.Draworder = eDraworder.mxeDraworderHatch
                pDraw.DrawEntity(MxDrawHatch)
            Next

            ' A label is drawn only for a non-empty display name. It follows the location of the
            ' first span and is sized with the symbol width.
            Dim curveName As String = sy.GetDisplayName
            If curveName.Length > 0 Then
                '»ćÖĆ±ęÖľÎÄ×Ö
                Dim curvePline As MxDrawPolyline = mBeam.ListSpan.Item(0).Location(True)
                DrawCurveName(pDraw, curvePline, sy.Width, curveName)
            End If


        End Sub
        ''' <summary>
        ''' The extents are the combined bounding box of every span profile. With no spans, the
        ''' method returns without touching the extent fields.
        ''' </summary>
        Public Overrides Sub CxCustom_getGeomExtents(cus As MxDrawXLib.MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getGeomExtentsEvent)
            Dim beam As CustomBeam = New CustomBeam(CadObj, cus)
            Dim lstEntity = New List(Of MxDrawEntity)
            For Each item In beam.ListSpan
                lstEntity.Add(item.Profile)
            Next
            If lstEntity.Count = 0 Then Return
            Dim cbox As MxDrawPoints = FMMath.GetMaxBoundingBox(lstEntity)
            e.dMinX = cbox.Item(0).x
            e.dMinY = cbox.Item(0).y
            e.dMaxX = cbox.Item(1).x
            e.dMaxY = cbox.Item(1).y
        End Sub


        ''' <summary>
        ''' Grips come from the beam in its own order, and that order matters.
        ''' CxCustom_moveGripPointsAt treats indices below 4 as a move of the whole beam and maps
        ''' higher indices to spans.
        ''' </summary>
        Public Overrides Sub CxCustom_getGripPoints(cusEntity As MxDrawXLib.MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getGripPointsEvent)
            Dim beam As CustomBeam = New CustomBeam(CadObj, cusEntity)
            Dim rsb As MxDrawResbuf = New MxDrawResbufClass()
            For Each gridPt In beam.GetGripPoint()
                rsb.AddPoint(gridPt)
            Next

            Me.CadObj.SetEventRetEx(rsb)
            Marshal.ReleaseComObject(rsb)

        End Sub
        ''' <summary>
        ''' Despite the midpoint mode, the candidates are the vertices of the location polyline. The
        ''' first vertex within 5 units of the pick point is returned.
        ''' </summary>
        Public Overrides Sub CxCustom_getOsnapPoints(cus As MxDrawXLib.MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getOsnapPointsEvent)
            Select Case (e.lOsnapMode)
                Case eOsnapMode.gcMcOsModeMid

                    Dim ptFm = XComponentParam.GetCurveComponentLocation(cus)
                    Dim sendPt As New MxDrawPointClass
                    sendPt.x = e.dPickPointX
                    sendPt.y = e.dPickPointY
                    For i As Integer = 0 To ptFm.NumVerts - 1
                        Dim piont As MxDrawPoint = ptFm.GetPointAt(i)
                        If piont.IsEqualTo(sendPt, 5) Then
                            e.pSnapPointsX = piont.x
                            e.pSnapPointsY = piont.y
                            e.pOk = 1
                            Exit Sub
                        End If
                    Next
            End Select
            e.pOk = 0
        End Sub
        Public Overrides Sub CxCustom_moveGripPointsAt(cus As MxDrawXLib.MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_moveGripPointsAtEvent)
            ' For grips 0 to 3, the start and end of every span are shifted by the drag offset, so
            ' the whole beam translates.
            mBeam = New CustomBeam(CadObj, cus)
            Dim vc As MxDrawVector3d = GraphicConstruct.ConstructVector3d(e.dOffsetX, e.dOffsetY, 0)
            If e.lGridIndex < 4 Then
                For Each item In mBeam.ListSpan
                    Dim pt1 As MxDrawPoint = item.mCus.GetPoint("m_SpanStartPoint")
                    pt1.Add(vc)
                    item.mCus.SetPoint("m_SpanStartPoint", pt1)

                    pt1 = item.mCus.GetPoint("m_SpanEndPoint")
                    pt1.Add(vc)
                    item.mCus.SetPoint("m_SpanEndPoint", pt1)
                Next
            Else
                ' Grips from 4 upward map to span position index - 4, so grip 6 selects position
                ' 2. GetSameSpans fills the spans before and after that position, and the offset
                ' is negated before being passed to SetSpanPosition.
                Dim index As Integer = e.lGridIndex - 4
                Dim preSpan As New List(Of CustomSpan)
                Dim nextSpan As New List(Of CustomSpan)
                mBeam.GetSameSpans(index, preSpan, nextSpan)
                vc.Mult(-1)
                ' A non-zero Count converts to True, so an empty group is skipped.
                If preSpan.Count Then
                    Dim ep1 As MxDrawPoint = preSpan(0).mCus.GetPoint("m_SpanStartPoint")
                    ' The preceding group passes its overall end and start in reversed order. The
                    ' following group passes them in forward order.
                    Dim ep2 As MxDrawPoint = preSpan(preSpan.Count - 1).mCus.GetPoint("m_SpanEndPoint")
                    For Each item In preSpan
                        item.SetSpanPosition(ep2, ep1, vc)
                    Next
                End If

                If nextSpan.Count Then
                    Dim ep1 As MxDrawPoint = nextSpan(0).mCus.GetPoint("m_SpanStartPoint")
                    Dim ep2 As MxDrawPoint = nextSpan(nextSpan.Count - 1).mCus.GetPoint("m_SpanEndPoint")
                    For Each item In nextSpan
                        item.SetSpanPosition(ep1, ep2, vc)
                    Next
                End If
            End If
        End Sub
        Public Overrides Sub CxCustom_transformBy(cus As MxDrawXLib.MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_transformByEvent)
            ' The beam is rebuilt here, and the matrix is applied to the start and end point of
            ' every span. This rebuilt beam also becomes the one Explode reuses for an entity
            ' whose ObjectID is 0.
            mBeam = New CustomBeam(CadObj, cus)
            For Each item In mBeam.ListSpan
                Dim pt1 As MxDrawPoint = item.mCus.GetPoint("m_SpanStartPoint")
                pt1.TransformBy((e.pMatXform))
                item.mCus.SetPoint("m_SpanStartPoint", pt1)

                pt1 = item.mCus.GetPoint("m_SpanEndPoint")
                pt1.TransformBy((e.pMatXform))
                item.mCus.SetPoint("m_SpanEndPoint", pt1)
            Next
        End Sub

    End Class

End Namespace
