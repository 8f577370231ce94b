' Extends beam and member ends that meet a selected region until they reach a crossing point or
' the pole path, so the ends close up against each other. CoverJudge takes each beam with an end
' inside selPolyline and looks for the farthest useful intersection with the other selected beams.
' If none is found, it tries the midpoint with a parallel beam that meets it head on, and after
' that falls back to OneCrossCoverPoleside, which intersects the beam with polePath alone.
' CoverJudgeConnect does the same for custom entities, can merge two of them into one, and erases
' the merged ones after its loop.
Imports BelneVia
Imports FenreNexUI
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxMath.GeometryMath
Imports RaldaZa.MxBase.MxMath.PolylineUtil
Imports CxFmLib.CalcLib.CalcBeamSpanJoint
Imports RenraRio.XComponentParam

Namespace CxFmLib
Partial Public Class SetClose

    ''' <summary>
    ''' Handles only 1 to 7 judge beams: one judge beam goes straight to the single-beam routine,
    ''' and any other count, including zero, changes nothing. Each beam in crossBeams is then
    ''' extended on its own, at the end that lies inside selPolyline.
    ''' </summary>
    Private Sub CoverJudge(crossBeams As List(Of RenraRio.XDbInstance.XInstanceBeam), selPolyline As MxDrawXLib.MxDrawPolyline,
                           polePath As MxDrawXLib.MxDrawPolyline, judgeCrossBeams As List(Of RenraRio.XDbInstance.XInstanceBeam),
                           listCoreWall As List(Of RenraRio.XDbInstance.XInstanceCoreWall))
        If judgeCrossBeams.Count = 1 Then
            OneCrossCoverPoleside(crossBeams(0), selPolyline, polePath)
        ElseIf judgeCrossBeams.Count > 1 AndAlso judgeCrossBeams.Count < 8 Then
            For h = 0 To crossBeams.Count - 1
                Dim pBeam = crossBeams(h)
                ' If both ends lie inside selPolyline, the start end wins because it is tested
                ' first.
                Dim bProLong = True
                '真则延长sPt
                Dim pSelSpans As New List(Of RenraRio.XDbInstance.XInstanceBaseBeamSpan)
                Dim oppositePt As New MxDrawXLib.MxDrawPoint
                Dim sPt = pBeam.sPt, ePt = pBeam.ePt
                If PolylineUtil.IsPointInPolygon2(sPt, selPolyline, 1) Then
                    bProLong = True
                    pSelSpans.Add(pBeam.GetSpan(0))
                    ' oppositePt is the far end of the end span, not of the whole beam, so
                    ' distances below are measured along that span.
                    oppositePt = pSelSpans(0).EndPt
                ElseIf PolylineUtil.IsPointInPolygon2(ePt, selPolyline, 1) Then
                    bProLong = False
                    pSelSpans.Add(pBeam.GetSpan(pBeam.SpanCount - 1))
                    oppositePt = pSelSpans(0).StartPt
                End If

                ' A beam with neither end inside selPolyline is left untouched.
                If pSelSpans.Count <> 1 Then Continue For

                Dim pBeamCuve As MxDrawXLib.MxDrawPolyline = pBeam.GetLocationCuve()
                ' dSpanWidth is the length of the end span. A candidate counts only if it lies
                ' more than this plus 0.1 from the end span's other end, e.g. over 6000.1 for a
                ' 6000 span.
                Dim dSpanWidth = pSelSpans(0).GetLocationCuve().GetLength2()
                Dim commonPoint As New MxDrawXLib.MxDrawPoint
                Dim bCommonPt = False
                ' Starting at Double.MinValue lets the first qualifying point win; after that the
                ' farthest candidate from oppositePt is kept.
                Dim maxDist = Double.MinValue

                For Each judgeBeam In judgeCrossBeams
                    ' Beams are matched by entity handle, so the beam never intersects itself.
                    If pBeam.GetEntity().handle = judgeBeam.GetEntity().handle Then Continue For

                    Dim judgeCuve As MxDrawXLib.MxDrawPolyline = judgeBeam.GetLocationCuve()
                    Dim judgePt As New MxDrawXLib.MxDrawPoint
                    Dim judgeSpans As New List(Of RenraRio.XDbInstance.XInstanceBaseBeamSpan)
                    Dim jsPt = judgeBeam.sPt, jePt = judgeBeam.ePt
                    ' If neither end of the judge beam is inside the selection, judgePt stays a
                    ' fresh point and judgeSpans stays empty, so the parallel test below is
                    ' skipped.
                    If PolylineUtil.IsPointInPolygon2(jsPt, selPolyline, 1) Then
                        judgePt = jsPt
                        judgeSpans.Add(judgeBeam.GetSpan(0))
                    ElseIf PolylineUtil.IsPointInPolygon2(jePt, selPolyline, 1) Then
                        judgePt = jePt
                        judgeSpans.Add(judgeBeam.GetSpan(judgeBeam.SpanCount - 1))
                    End If

                    '平行的梁不参与求交
                    If judgeSpans.Count = 1 AndAlso GeometryMath.IsParallel(pSelSpans(0).StartPt, pSelSpans(0).EndPt, judgeSpans(0).StartPt, judgeSpans(0).EndPt, 0.001, False) Then Continue For

                    '端点是否在核心筒内
                    Dim bOutCoreWall = True
                    ' Finds whether the judge beam's selected end sits inside any core wall
                    ' outline, using the outline scaled by 0.1.
                    For Each coreWall In listCoreWall
                        Dim wallGeo As MxDrawXLib.MxDrawPolyline = coreWall.GetGeometry()
                        If wallGeo IsNot Nothing Then
                            Dim scaleGeo = PolylineUtil.ScalePolyline(wallGeo, 0.1)
                            If PolylineUtil.IsPointInPolygon2(judgePt, scaleGeo, 1) Then
                                bOutCoreWall = False
                                Exit For
                            End If
                        End If
                    Next

                    If bOutCoreWall Then
                        ' With the end outside the core walls, both curves may be extended to find
                        ' where their lines cross.
                        Dim pts As MxDrawXLib.MxDrawPoints = pBeamCuve.IntersectWith(judgeCuve, MxDrawXLib.MCAD_McExtendOption.McExtendBoth)
                        If pts IsNot Nothing Then
                            For j = 0 To pts.Count - 1
                                '防止绕圈
                                If Not PolylineUtil.IsPointInPolygon2(pts.Item(j), polePath, 1) Then Continue For

                                ' Example: with a 6000 end span, a crossing 6500 from oppositePt
                                ' extends the span by 500, while one at 5800 would shorten it and
                                ' is rejected.
                                Dim midDis = CalcDistance(pts.Item(j), oppositePt, False)
                                If midDis > dSpanWidth + 0.1 Then
                                    If midDis > maxDist Then
                                        maxDist = midDis
                                        commonPoint = pts.Item(j)
                                        bCommonPt = True
                                    End If
                                End If
                            Next
                        End If
                    Else
                        ' With the end inside a core wall, only this beam's curve is extended, so
                        ' the crossing must lie on the judge beam's own curve.
                        Dim pts As MxDrawXLib.MxDrawPoints = pBeamCuve.IntersectWith(judgeCuve, MxDrawXLib.MCAD_McExtendOption.McExtendThis)
                        If pts IsNot Nothing Then
                            For j = 0 To pts.Count - 1
                                '防止绕圈
                                If Not PolylineUtil.IsPointInPolygon2(pts.Item(j), polePath, 1) Then Continue For

                                Dim midDis = CalcDistance(pts.Item(j), oppositePt, False)
                                If midDis > dSpanWidth + 0.1 Then
                                    If midDis > maxDist Then
                                        maxDist = midDis
                                        commonPoint = pts.Item(j)
                                        bCommonPt = True
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next

                '没有交点时，按平行梁的垂足取中点
                If Not bCommonPt Then
                    ' Fallback for beams that are parallel to this one and face it end to end,
                    ' instead of crossing it.
                    For Each judgeBeam In judgeCrossBeams
                        If pBeam.GetEntity().handle = judgeBeam.GetEntity().handle Then Continue For

                        Dim judgeProLong = True
                        Dim judgeSpans As New List(Of RenraRio.XDbInstance.XInstanceBaseBeamSpan)
                        Dim jsPt As MxDrawXLib.MxDrawPoint = judgeBeam.sPt
                        Dim jePt As MxDrawXLib.MxDrawPoint = judgeBeam.ePt
                        If PolylineUtil.IsPointInPolygon2(jsPt, selPolyline, 1) Then
                            judgeProLong = True
                            judgeSpans.Add(judgeBeam.GetSpan(0))
                        ElseIf PolylineUtil.IsPointInPolygon2(jePt, selPolyline, 1) Then
                            judgeProLong = False
                            judgeSpans.Add(judgeBeam.GetSpan(judgeBeam.SpanCount - 1))
                        End If

                        If judgeSpans.Count = 1 Then
                            If GeometryMath.IsParallel(pSelSpans(0).StartPt, pSelSpans(0).EndPt, judgeSpans(0).StartPt, judgeSpans(0).EndPt, 0.001, False) Then
                                ' Pairs are accepted only head to head: this beam's start end with
                                ' the judge beam's end end, or the reverse.
                                If bProLong Then
                                    If Not judgeProLong Then
                                        ' Drops the judge beam's facing end onto the line of this
                                        ' end span; the perpendicular offset tells whether the two
                                        ' beams are in line.
                                        Dim pedalPt As MxDrawXLib.MxDrawPoint = GeometryMath.GetPedalPoint(pSelSpans(0).StartPt, pSelSpans(0).EndPt, judgeSpans(0).EndPt)
                                        Dim pedalDist = CalcDistance(pedalPt, judgeSpans(0).EndPt, False)
                                        ' The beams count as in line when the offset is under half
                                        ' their combined draw widths, e.g. under 250 for widths
                                        ' 300 and 200.
                                        If pedalDist < (pSelSpans(0).GetDrawWidth() + judgeSpans(0).GetDrawWidth()) / 2 Then
                                            ' The new end is the midpoint between the projected
                                            ' judge end and this span's near end, so both beams
                                            ' can meet halfway.
                                            Dim centerPt As MxDrawXLib.MxDrawPoint = GeometryMath.GetCenterPoint(pedalPt, pSelSpans(0).StartPt)
                                            Dim centerDist = CalcDistance(centerPt, pSelSpans(0).EndPt, False)
                                            ' As with the crossings, the midpoint must lie beyond
                                            ' the current near end, measured from the span's far
                                            ' end, and the farthest one wins.
                                            If centerDist > dSpanWidth + 0.1 Then
                                                If centerDist > maxDist Then
                                                    maxDist = centerDist
                                                    commonPoint = centerPt
                                                    bCommonPt = True
                                                End If
                                            End If
                                        End If
                                    End If
                                Else
                                    If judgeProLong Then
                                        Dim pedalPt As MxDrawXLib.MxDrawPoint = GeometryMath.GetPedalPoint(pSelSpans(0).StartPt, pSelSpans(0).EndPt, judgeSpans(0).StartPt)
                                        Dim pedalDist = CalcDistance(pedalPt, judgeSpans(0).StartPt, False)
                                        If pedalDist < (pSelSpans(0).GetDrawWidth() + judgeSpans(0).GetDrawWidth()) / 2 Then
                                            Dim centerPt As MxDrawXLib.MxDrawPoint = GeometryMath.GetCenterPoint(pedalPt, pSelSpans(0).EndPt)
                                            Dim centerDist = CalcDistance(centerPt, pSelSpans(0).StartPt, False)
                                            If centerDist > dSpanWidth + 0.1 Then
                                                If centerDist > maxDist Then
                                                    maxDist = centerDist
                                                    commonPoint = centerPt
                                                    bCommonPt = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If

                ' Only the end span is reshaped: its near end moves to commonPoint and its far end
                ' stays where it is.
                If bCommonPt Then
                    Dim ptmp = pSelSpans(0)
                    If bProLong Then
                        ' A straight span gets a new start and end with zero bulge.
                        If ptmp.Bulge = 0 Then
                            SetCurveComponentLocationPoints(ptmp.GetEntity(), commonPoint, ptmp.EndPt, 0.0)
                        Else
                            ' A curved span is rebuilt as a polyline through commonPoint and its
                            ' old two ends, keeping the old ends on the new curve.
                            Dim pline = PolylineUtil.NewPolyline(commonPoint, ptmp.StartPt, ptmp.EndPt)
                            If pline IsNot Nothing Then SetCurveComponentLocationPoints(ptmp.GetEntity(), pline)
                        End If
                    Else
                        If ptmp.Bulge = 0 Then
                            SetCurveComponentLocationPoints(ptmp.GetEntity(), ptmp.StartPt, commonPoint, 0.0)
                        Else
                            Dim pline = PolylineUtil.NewPolyline(ptmp.StartPt, ptmp.EndPt, commonPoint)
                            If pline IsNot Nothing Then SetCurveComponentLocationPoints(ptmp.GetEntity(), pline)
                        End If
                    End If
                    ' Opens the beam's entity for writing after its span has been changed.
                    pBeam.GetEntity().AssertWriteEnabled()
                Else
                    ' With no crossing and no in-line partner, the beam is extended against
                    ' polePath alone.
                    OneCrossCoverPoleside(pBeam, selPolyline, polePath)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Entity-level version of CoverJudge that can also merge two members. Like CoverJudge, it acts
    ''' only on 1 to 7 judge entities.
    ''' </summary>
    Private Sub CoverJudgeConnect(cross As List(Of MxDrawXLib.MxDrawCustomEntity), polePath As MxDrawXLib.MxDrawPolyline,
                                  Optional judgeCrosss As List(Of MxDrawXLib.MxDrawCustomEntity) = Nothing)
        ' When no judge list is given, judgeCrosss and cross are the same list object, so a
        ' removal from one is seen through the other.
        If judgeCrosss Is Nothing Then judgeCrosss = cross
        If judgeCrosss.Count = 1 Then
            OneCrossCoverPoleside(cross(0), polePath)
        ElseIf judgeCrosss.Count > 1 AndAlso judgeCrosss.Count < 8 Then
            Dim doneCross As New List(Of MxDrawXLib.MxDrawCustomEntity)
            Dim delCross As New List(Of MxDrawXLib.MxDrawCustomEntity)
            ' A manual index is needed because cross can shrink inside the loop when a merged
            ' member is removed.
            Dim k = 0
            Do Until k > cross.Count - 1
                Dim points = GetCurveComponentLocationPoints(cross(k))
                Dim bulge As Double = GetCurveComponentBulge(cross(k))
                Dim basePt = points(0)
                Dim otherPt = points(1)
                ' maxLen starts at the member's current length, so only a point that lengthens it
                ' is accepted.
                Dim maxLen = CalcDistance(points(0), points(1), False)
                Dim commonPoint As New MxDrawXLib.MxDrawPoint
                Dim bCommonPt = False
                Dim bMerge = False
                Dim mergeCross As New MxDrawXLib.MxDrawCustomEntity

                For Each judgeCross In judgeCrosss
                    If cross(k).handle = judgeCross.handle Then Continue For

                    Dim bSkip = False
                    Dim bConnect = False
                    ' bSkip and bConnect are read back after this call; a true bSkip drops the
                    ' candidate in this first pass.
                    Dim connectPt As MxDrawXLib.MxDrawPoint = GetTowObjPtConnect(cross(k), judgeCross, polePath, bSkip, bConnect)
                    If bSkip Then Continue For

                    If connectPt IsNot Nothing Then
                        Dim dist0 = CalcDistance(points(0), connectPt, False)
                        Dim dist1 = CalcDistance(points(1), connectPt, False)
                        ' The endpoint farther from connectPt becomes basePt and stays fixed,
                        ' while the nearer end moves to connectPt. Example: for a length of 4000
                        ' with connectPt 4500 from points(0) and 500 from points(1), points(0) is
                        ' kept and the new length is 4500.
                        If dist0 > dist1 Then
                            If dist0 > maxLen + 0.1 Then
                                maxLen = dist0
                                basePt = points(0)
                                otherPt = points(1)
                                commonPoint = connectPt
                                bCommonPt = True
                                ' A connecting candidate ends the search at once and marks the
                                ' judge member for merging.
                                If bConnect Then
                                    bMerge = True
                                    mergeCross = judgeCross
                                    Exit For
                                End If
                            End If
                        Else
                            If dist1 > maxLen + 0.1 Then
                                maxLen = dist1
                                basePt = points(1)
                                otherPt = points(0)
                                commonPoint = connectPt
                                bCommonPt = True
                                If bConnect Then
                                    bMerge = True
                                    mergeCross = judgeCross
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next

                ' Second pass with the same rules, but it ignores bSkip, so skipped candidates are
                ' tried when nothing else qualified.
                If Not bCommonPt Then
                    For Each judgeCross In judgeCrosss
                        If cross(k).handle = judgeCross.handle Then Continue For

                        Dim bSkip = False
                        Dim bConnect = False
                        Dim connectPt As MxDrawXLib.MxDrawPoint = GetTowObjPtConnect(cross(k), judgeCross, polePath, bSkip, bConnect)
                        If connectPt IsNot Nothing Then
                            Dim dist0 = CalcDistance(points(0), connectPt, False)
                            Dim dist1 = CalcDistance(points(1), connectPt, False)
                            If dist0 > dist1 Then
                                If dist0 > maxLen + 0.1 Then
                                    maxLen = dist0
                                    basePt = points(0)
                                    otherPt = points(1)
                                    commonPoint = connectPt
                                    bCommonPt = True
                                    If bConnect Then
                                        bMerge = True
                                        mergeCross = judgeCross
                                        Exit For
                                    End If
                                End If
                            Else
                                If dist1 > maxLen + 0.1 Then
                                    maxLen = dist1
                                    basePt = points(1)
                                    otherPt = points(0)
                                    commonPoint = connectPt
                                    bCommonPt = True
                                    If bConnect Then
                                        bMerge = True
                                        mergeCross = judgeCross
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If

                If bCommonPt Then
                    If bMerge Then
                        '合并的构件是否已处理过
                        Dim bDone = False
                        ' Entities in doneCross sit at lower indices than k, so this tells whether
                        ' removing mergeCross will shift the current member down.
                        For Each doneItem In doneCross
                            If doneItem.handle = mergeCross.handle Then
                                bDone = True
                                Exit For
                            End If
                        Next
                        doneCross.Add(cross(k))
                        ' A merged member is always set straight from basePt to commonPoint,
                        ' whatever its bulge.
                        SetCurveComponentLocationPoints(cross(k), basePt, commonPoint, 0.0)
                        ' When both names refer to one list, the first Remove takes the entity out
                        ' and the second finds nothing.
                        judgeCrosss.Remove(mergeCross)
                        cross.Remove(mergeCross)
                        ' The merged entity is erased only after the loop, so its handle stays
                        ' valid while other members are still compared against it.
                        delCross.Add(mergeCross)
                        ' If the removed member sat before k, the current member has moved down to
                        ' k-1, so k already points at the next one; otherwise k must advance.
                        If Not bDone Then k += 1
                    Else
                        If bulge = 0 Then
                            SetCurveComponentLocationPoints(cross(k), basePt, commonPoint, 0.0)
                            doneCross.Add(cross(k))
                            k += 1
                        Else
                            ' The arc is rebuilt through basePt, otherPt and commonPoint only if
                            ' commonPoint differs from otherPt by more than the tolerance of 1;
                            ' otherwise the member keeps its shape.
                            If Not GeometryMath.IsSamePoint(otherPt, commonPoint, 1) Then
                                Dim pline = PolylineUtil.NewPolyline(basePt, otherPt, commonPoint)
                                If pline IsNot Nothing Then SetCurveComponentLocationPoints(cross(k), pline)
                            End If
                            doneCross.Add(cross(k))
                            k += 1
                        End If
                    End If
                Else
                    ' No candidate was found, so the member is handed to the polePath-only
                    ' overload and counted as done.
                    OneCrossCoverPoleside(cross(k), polePath)
                    doneCross.Add(cross(k))
                    k += 1
                End If
            Loop

            If delCross IsNot Nothing Then
                For Each delItem In delCross
                    delItem.Erase()
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Extends the beam end that lies inside selPolyline to its farthest crossing with polePath.
    ''' CoverJudge also uses it as a fallback.
    ''' </summary>
    Private Sub OneCrossCoverPoleside(pBeam As RenraRio.XDbInstance.XInstanceBeam,
                             selPolyline As MxDrawXLib.MxDrawPolyline, polePath As MxDrawXLib.MxDrawPolyline)
        '只有一个与线圈相接的梁
        '判断选中线与梁位置关系
        '计算其他与端点相接的梁，覆盖区域
        Dim bProLong = True
        '真则延长sPt
        Dim pSelSpans As New List(Of RenraRio.XDbInstance.XInstanceBaseBeamSpan)
        Dim oppositePt As New MxDrawXLib.MxDrawPoint
        Dim sPt = pBeam.sPt, ePt = pBeam.ePt
        If PolylineUtil.IsPointInPolygon2(sPt, selPolyline, 1) Then
            bProLong = True
            ' Unlike CoverJudge, oppositePt here is the beam's own far end, not the far end of its
            ' end span.
            oppositePt = ePt
            pSelSpans.Add(pBeam.GetSpan(0))
        ElseIf PolylineUtil.IsPointInPolygon2(ePt, selPolyline, 1) Then
            bProLong = False
            oppositePt = sPt
            pSelSpans.Add(pBeam.GetSpan(pBeam.SpanCount - 1))
        End If

        ' Returns without change when neither end lies inside selPolyline.
        If pSelSpans.Count <> 1 Then Return

        Dim pBeamCuve As MxDrawXLib.MxDrawPolyline = pBeam.GetLocationCuve()
        Dim dSpanWidth = pSelSpans(0).GetLocationCuve().GetLength2()
        Dim commonPoint As New MxDrawXLib.MxDrawPoint
        Dim bCommonPt = False
        ' Despite its name, minDist holds the largest qualifying distance found so far.
        Dim minDist = Double.MinValue

        ' Only the beam is extended to meet polePath; polePath keeps its own extent.
        Dim pts As MxDrawXLib.MxDrawPoints = pBeamCuve.IntersectWith(polePath, MxDrawXLib.MCAD_McExtendOption.McExtendThis)

        If pts IsNot Nothing Then
            For j = 0 To pts.Count - 1
                Dim item = pts.Item(j)
                '防止绕圈
                If Not PolylineUtil.IsPointInPolygon2(item, polePath, 1) Then Continue For

                Dim midDis = CalcDistance(item, oppositePt, False)

                ' The threshold is the end span length plus 0.1, measured from the beam's far end.
                If midDis > dSpanWidth + 0.1 Then
                    If midDis > minDist Then
                        minDist = midDis
                        commonPoint = item
                        bCommonPt = True
                    End If
                End If
            Next
        End If

        ' Reshapes the end span in the same way as CoverJudge: straight spans get new endpoints,
        ' and curved spans are rebuilt through three points.
        If bCommonPt Then

            Dim ptmp = pSelSpans(0)
            If bProLong Then
                If ptmp.Bulge = 0 Then
                    SetCurveComponentLocationPoints(ptmp.GetEntity(), commonPoint, ptmp.EndPt, 0.0)
                Else
                    Dim pline = PolylineUtil.NewPolyline(commonPoint, ptmp.StartPt, ptmp.EndPt)
                    If pline IsNot Nothing Then SetCurveComponentLocationPoints(ptmp.GetEntity(), pline)
                End If
            Else
                If ptmp.Bulge = 0 Then
                    SetCurveComponentLocationPoints(ptmp.GetEntity(), ptmp.StartPt, commonPoint, 0.0)
                Else
                    Dim pline = PolylineUtil.NewPolyline(ptmp.StartPt, ptmp.EndPt, commonPoint)
                    If pline IsNot Nothing Then SetCurveComponentLocationPoints(ptmp.GetEntity(), pline)
                End If
            End If
            ' Opens the beam's entity for writing once its end span has been moved.
            pBeam.GetEntity.AssertWriteEnabled()
        End If


    End Sub
End Class
End Namespace
