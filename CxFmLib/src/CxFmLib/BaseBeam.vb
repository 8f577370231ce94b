' Recognizes ground beams in a drawing. It pairs parallel edge lines into BeamSpan objects, traces
' beam-name texts to their leader polylines and matches those dimensions to spans. It then chains
' span paragraphs between supports into Beam objects and attaches in-situ size texts. The passes
' share state through mIdSet (ids already consumed, which later passes skip), mBeamSpanArray with
' its GroupGriderParagraphManager, mDimArray and mBeamDimParam. Dimension texts must be gathered
' before spans are built, because CreateBeamSpan checks pair widths against the widths read from
' them. MappingBeamSpanDim must run before ConnectSpanBeam, because it builds the manager that
' every grouping pass reads.
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath
Imports ZenriRen.Json
Imports BelneVia
Imports CxFmCommon.Base
Imports BelneVia.Box
Imports BelneVia.Geometry
Imports CxFmCommon.Measure
Imports BelneVia.Sort
Imports BelneVia.Sort.FMSort
Imports RenraRio
Imports RenraRio.DB
Imports DorroVio
Imports DorroVio.BeamInfo
Imports DevControlEx
Imports MxDrawXLib

Namespace CxFmLib

    Partial Public MustInherit Class BaseBeam
        Inherits RecoLineComponet

        ''' <summary>
        ''' Holds the recognized beam-name dimensions, the in-situ size dimensions and WidthArray.
        ''' GetDimetionText adds every positive parsed width to WidthArray, and CreateBeamSpan
        ''' accepts a line pair only when its gap is near one of those widths, or passes the
        ''' multiple-of-50 rule.
        ''' </summary>
        Protected mDimArray As BeamDimArray

        ''' <summary>
        ''' Owns the recognition parameters, the created spans (BoxBeamSpans) and the
        ''' GroupGriderParagraphManager. Grouping passes remove paragraphs from that manager as they
        ''' turn them into beams, and add their ids to mIdSet, so that a paragraph is used only
        ''' once.
        ''' </summary>
        Protected mBeamSpanArray As FlloweRecoBeamSpanParam

        ''' <summary>
        ''' Working set for dimension recognition. StartBeamDims are the parsed candidates,
        ''' NoDimLineBeamDimCol holds dims whose leader line is not found yet, and NoRecoDimCol
        ''' holds dims with several candidate first lines. Entries move between these lists as the
        ''' passes in RecoAllBeamDim succeed or fail.
        ''' </summary>
        Protected mBeamDimParam As DorroVio.BaseBeam.BeamDimParam = New DorroVio.BaseBeam.BeamDimParam

        ''' <summary>
        ''' Extra margin read once from the project default parameter LineToSupport_Width when the
        ''' object is created. SetOtherBeamSpanSupport adds it to half a span's real width to size
        ''' its search band and to lengthen crossing paragraphs.
        ''' </summary>
        Protected outWidth As Double = PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.LineToSupport_Width).AsDouble

        ''' <summary>
        ''' Axis line taken from the axis manager when the object is created.
        ''' RowGriderParagraphSplitGroup ends a run of paragraphs where a joint or a paragraph
        ''' crosses it, and skips all mirror checks when it is Nothing.
        ''' </summary>
        Protected MirrorLine As CxLine = RenraRio.AxisManager.CreateAxisManager(PubModule.m_DbM.CptCadObj).MirrorLine

        ''' <summary>
        ''' Counter raised by FuzzRecoBeam for every group that holds more than one beam dimension.
        ''' Beams produced from that group get the value in MoreThenOneDimInGroupID, so beams
        ''' sharing a number came from the same group.
        ''' </summary>
        Public GroupID As Integer = 0

        ''' <summary>
        ''' Implemented by subclasses. RecoOtherBeamEageLine calls it and then
        ''' SetBeamSpanEndCrossPole, but only after edge lines were added and the last lines of both
        ''' sides still overlap in projection.
        ''' </summary>
        Protected MustOverride Sub SetBeamSpanStartCrossPole(ByRef span As BeamSpan)

        Protected MustOverride Sub SetBeamSpanEndCrossPole(ByRef span As BeamSpan)

#Region "路径分组"

        ''' <summary>
        ''' Tries to pair two edge lines into a span. It returns Nothing when the gap fails the
        ''' width rules, when the lines overlap too little, or when the span would leave the base
        ''' support along a direction the support already holds. On success both line ids go into
        ''' mIdSet. If the span has no start support yet, the base support is attached and records
        ''' the span's angle.
        ''' </summary>
        Private Function CreateBeamSpan(le1 As CxLine, le2 As CxLine, pBaseSupport As SupportBase) As BeamSpan
            '考虑宽度的地梁
            Dim width As Double = GeometryMath.GetPointToLineDistance(le2.EndPt, le1.StartPt, le1.EndPt, True)
            ' The width is the distance from le2's end to the infinite line through le1, so for
            ' two parallel lines it is the gap between them. Gaps below BeamMinWidth are rejected
            ' before any other rule is applied.
            If width < mBeamSpanArray.BeamRecoParam.BeamMinWidth Then
                Return Nothing
            End If
            ' With width mapping on, only widths within tolerance 5 of a width read from a
            ' dimension text are accepted, and the fallback rule below is not used.
            If mBeamDimParam.IsMappingWidth Then
                If mDimArray.WidthArray.Contains(width, , 5) = False Then
                    Return Nothing
                End If
            Else

                ' Otherwise a width near a dimension width (tolerance 50) is accepted directly.
                ' Any other width must not exceed BeamMaxWidth and must lie close to a multiple of
                ' 50.
                If mDimArray.WidthArray.Contains(width, , 50) = False Then
                    '不是图上的梁的宽度的配梁都不要
                    If width > mBeamSpanArray.BeamRecoParam.BeamMaxWidth Then
                        Return Nothing
                    End If

                    ' (width + 3) Mod 50 equals exactly 3 at multiples of 50, and the test lets it
                    ' range from 1 to 5, so widths within 2 of a multiple pass. Example: 298 gives
                    ' 301 Mod 50 = 1 and is kept, and 302 gives 5 and is kept. 297 gives 0 and 303
                    ' gives 6, and both are rejected.
                    Dim mValue As Double = (width + 3) Mod 50
                    If Math.Abs(mValue - 3) > 2 Then
                        Return Nothing
                    End If
                End If
            End If

            ' When le1's start projects onto le2, the part of le2 beyond that projection must be
            ' at least 50 long. Example: a projection 30 short of le2's end means the lines barely
            ' overlap, and the pair is dropped.
            If le2.IsProjectPtOnCurve(le1.StartPt) Then
                Dim closePt As MxDrawPoint = le2.GetClosePt(le1.StartPt, True)
                Dim l2 As Double = closePt.DistanceTo(le2.EndPt)

                If l2 < 50.0 Then
                    Return Nothing
                End If
            End If

            ' With JudgeSupportAngle on, an end of the span that lies in the support outline
            ' (tolerance 1) is checked against the angles the support already holds. For the end
            ' point the direction is turned by 180 so it points away from the support. Example: 30
            ' becomes 210, and 250 becomes 70.
            If mBeamDimParam.JudgeSupportAngle AndAlso (Not pBaseSupport Is Nothing) Then
                Dim l3 As CxLine = CxLine.CreateSC(le1.StartPt, le1.EndPt)
                If PolylineUtil.IsPointInPolygon2(l3.StartPt, pBaseSupport.EageLine, 1) Then
                    If pBaseSupport.ContainsAngle(l3.Angle) Then
                        Return Nothing
                    End If
                ElseIf PolylineUtil.IsPointInPolygon2(l3.EndPt, pBaseSupport.EageLine, 1) Then
                    Dim ang As Double
                    If l3.Angle > 180 Then
                        ang = l3.Angle - 180
                    Else
                        ang = l3.Angle + 180
                    End If
                    If pBaseSupport.ContainsAngle(ang) Then
                        Return Nothing
                    End If
                End If
            End If

            ' le1 starts List1 and le2 starts List2. RecoOtherBeamEageLine later grows each list
            ' separately, adding collinear lines at its end.
            Dim newBeamSpan As New BeamSpan
            newBeamSpan.AddList1(le1)
            newBeamSpan.AddList2(le2)
            mIdSet.Add(le1.Id)
            mIdSet.Add(le2.Id)
            ' Only the first span from a support claims it as start support. AddAngle stores that
            ' span's direction, so the angle check above rejects a later pair that leaves the same
            ' support the same way.
            If Not pBaseSupport Is Nothing Then
                If newBeamSpan.StartSupport.IsNothing Then
                    newBeamSpan.StartSupport.AddSupport(pBaseSupport)
                    pBaseSupport.AddAngle(newBeamSpan.Angle)
                End If
            End If
            Return newBeamSpan
        End Function

        ''' <summary>
        ''' Moves the lines whose layer passes the layer-colour test (threshold 0.2) out of listLe
        ''' and pairs them into spans. CreateMBeamSpanByListLe removes the paired lines, and the
        ''' lines left unpaired are appended back to listLe so other passes can still use them.
        ''' </summary>
        Protected Sub GetBeamSpanByPCT(ByRef listLe As List(Of CxLine), pPathToGroup As PathToGroup, ByRef reSpanArray As FlloweRecoBeamSpanParam)
            Dim listMLine As New List(Of CxLine)
            Dim i As Integer = 0

            ' The index advances only when nothing was removed, because RemoveAt shifts the next
            ' line into the same slot.
            While i < listLe.Count
                Dim le As CxLine = listLe(i)
                If reSpanArray.LayerColor.IsContainsLayer(le.Layer, 0.2) Then
                    listMLine.Add(le)
                    listLe.RemoveAt(i)
                Else
                    i += 1
                End If
            End While

            CreateMBeamSpanByListLe(listMLine, pPathToGroup, reSpanArray)

            listLe.AddRange(listMLine)

        End Sub

        ''' <summary>
        ''' Greedy pairing like CreateMBeamSpanByListLe, but each pair is first checked with
        ''' IsTrueBeamSpan against a box laid across the gap. A 100-long line from the midpoint
        ''' between leI's start and its closest point on leK, along leI's direction, is cut by the
        ''' extent outline. The two cut points are then widened by half the gap on each side.
        ''' </summary>
        Protected Sub CreateMBeamSpanByCloseSpan(ByRef listCXle As List(Of CxLine), pPathToGroup As PathToGroup, ByRef reSpanArray As FlloweRecoBeamSpanParam)
            If listCXle.Count < 2 Then
                Return
            End If

            ' Outline of the recognition extent from mMinPt to mMaxPt. Item(0) and Item(1) of its
            ' intersection are read below, so the line built from the gap midpoint has to cross
            ' this outline twice.
            Dim polyline As MxDrawPolyline = New CxBox(mMinPt, mMaxPt).ToPolyline

            Dim i As Integer = 0
            Dim newBeamSpan As BeamSpan
            While i < listCXle.Count
                Dim leI As CxLine = listCXle(i)
                Dim haveSpanBeam As Boolean = False
                Dim k As Integer = i + 1

                While k < listCXle.Count
                    Dim leK As CxLine = listCXle(k)
                    Dim kStartPt As MxDrawPoint = leK.GetClosePt(leI.StartPt)
                    Dim centerPt As MxDrawPoint = GeometryMath.GetCenterPoint(kStartPt, leI.StartPt)
                    Dim extendPt As MxDrawPoint = GeometryMath.GetExtendPoint(centerPt, leI.GetRadian(), 100.0)

                    Dim ml As MxDrawLine = GraphicConstruct.ConstructLine(centerPt, extendPt)

                    Dim ips As MxDrawPoints = polyline.IntersectWith(ml)
                    ' len is half the distance from leI's start to leK, so the box is as wide as
                    ' the gap itself. Example: a 400 gap gives 200 on each side of the cut line.
                    Dim len As Double = leK.GetCloseLength(leI.StartPt) / 2.0
                    Dim bPs As MxDrawPoints = GeometryMath.GetLineBoundPoints(ips.Item(0), ips.Item(1), len, len)

                    ' The box test runs before CreateBeamSpan, so only pairs whose gap region
                    ' passes IsTrueBeamSpan reach the width and support rules.
                    If Not reSpanArray.IsTrueBeamSpan(New CxBox(bPs), leI.StartPt, kStartPt) Then
                        k += 1
                        Continue While
                    End If

                    newBeamSpan = CreateBeamSpan(leI, leK, pPathToGroup.BaseSupport)
                    If newBeamSpan Is Nothing Then
                        k += 1
                        Continue While
                    End If

                    ' k is removed before i because k > i; removing i first would shift leK down
                    ' to k - 1. i is then left unchanged, so the line that moved into slot i is
                    ' tried next.
                    reSpanArray.Add(newBeamSpan)
                    listCXle.RemoveAt(k)
                    listCXle.RemoveAt(i)
                    haveSpanBeam = True
                    Exit While
                End While
                If haveSpanBeam = False Then
                    i += 1
                End If
            End While
        End Sub
        '''如果不是多线段的天正的地梁，那就是两个单独线段的平行的地梁
        Protected Sub CreateMBeamSpanByListLe(ByRef listCXle As List(Of CxLine), pPathToGroup As PathToGroup, ByRef reSpanArray As FlloweRecoBeamSpanParam)
            If listCXle.Count < 2 Then
                Return
            End If

            Dim i As Integer = 0
            Dim newBeamSpan As BeamSpan
            ' Greedy pairing. Each line leI is tried against every later line, and the first pair
            ' CreateBeamSpan accepts is kept and removed. Example: for lines A, B, C where only A
            ' with C pairs, A-B fails and A-C succeeds. C and then A are removed, and B, now
            ' alone, ends the loop unpaired.
            While i < listCXle.Count
                Dim leI As CxLine = listCXle(i)
                Dim haveSpanBeam As Boolean = False
                Dim k As Integer = i + 1

                While k < listCXle.Count
                    Dim leK As CxLine = listCXle(k)

                    newBeamSpan = CreateBeamSpan(leI, leK, pPathToGroup.BaseSupport)
                    If newBeamSpan Is Nothing Then
                        k += 1
                        Continue While
                    End If

                    ' The pair goes into reSpanArray, and the higher index k is removed first so
                    ' that index i still points at leI.
                    reSpanArray.Add(newBeamSpan)
                    listCXle.RemoveAt(k)
                    listCXle.RemoveAt(i)
                    haveSpanBeam = True
                    Exit While
                End While
                If haveSpanBeam = False Then
                    i += 1
                End If
            End While
        End Sub
        '会生成不传回主线
        Protected Function Create1BeamSpanByListLe(ByRef listLe As List(Of CxLine), pPathToGroup As PathToGroup) As BeamSpan

            ' Only exactly two lines are paired. A single line, or three or more, give Nothing and
            ' leave listLe untouched. The list is cleared only on success, which tells the caller
            ' its lines were consumed.
            If listLe.Count = 1 Then

            ElseIf listLe.Count = 2 Then
                Dim newBeamSpan As BeamSpan = CreateBeamSpan(listLe(0), listLe(1), pPathToGroup.BaseSupport)

                If newBeamSpan IsNot Nothing Then
                    listLe.Clear()
                    Return newBeamSpan
                End If
            End If

            Return Nothing
        End Function
        '根据路径获取线
        Protected Function GetLinesByPole(pathPl As MxDrawPolyline, support As SupportBase) As List(Of CxLine)
            ' 先确定整条 line 都在 path 范围内
            Dim boundPs As MxDrawPoints = pathPl.GetBoundingBox2
            ' Collects lines in the path's bounding box that have at least one end inside the
            ' path, skipping duplicate lines, and calls Erased on each line it keeps.
            Dim result As New ArrayCxLine
            Dim ents As List(Of ApiObject) = mRecoLineArc.BoxLineArry.GetInsectBox(boundPs.Item(0), boundPs.Item(1))
            For Each pCxLine As CxLine In ents

                If PolylineUtil.IsPointInPolygon(pCxLine.StartPt, pathPl) OrElse PolylineUtil.IsPointInPolygon(pCxLine.EndPt, pathPl) Then
                    result.AddExcludeSameLine(pCxLine)
                    pCxLine.Erased()
                End If
            Next
            ' A single line cannot form a span, so it is passed to BoxLineArry.AddDel and the
            ' result is emptied. Callers thus get either no lines or two or more.
            If result.Count = 1 Then

                mRecoLineArc.BoxLineArry.AddDel(result.Item(0))
                result.Clear()
            End If
            Return result.ToList
        End Function

        ''' <summary>
        ''' 根据路径获取地梁线
        ''' </summary>
        ''' <returns></returns>
        Protected Function GetLinesByBeam(pathPl As MxDrawPolyline, ang As Double) As List(Of CxLine)
            ' Unlike GetLinesByPole, lines running along ang are ignored, and a line is returned
            ' only when exactly one of its ends is inside the path. Erased is called on every
            ' non-parallel line with an end inside, so lines lying wholly inside are erased but
            ' not returned.
            Dim boundPs As MxDrawPoints = pathPl.GetBoundingBox2
            Dim result As New ArrayCxLine

            Dim ents As List(Of ApiObject) = mRecoLineArc.BoxLineArry.GetInsectBox(boundPs.Item(0), boundPs.Item(1))
            For Each pCxLine As CxLine In ents
                ' The empty branch skips lines at the same or opposite angle to ang; only lines
                ' crossing that direction go on to the inside tests.
                If GeometryMath.IsSameOrInverseAngle(pCxLine.Angle, ang) Then
                ElseIf PolylineUtil.IsPointInPolygon(pCxLine.StartPt, pathPl) Then
                    If Not PolylineUtil.IsPointInPolygon(pCxLine.EndPt, pathPl) Then
                        result.AddExcludeSameLine(pCxLine)
                    End If
                    pCxLine.Erased()
                ElseIf PolylineUtil.IsPointInPolygon(pCxLine.EndPt, pathPl) Then
                    If Not PolylineUtil.IsPointInPolygon(pCxLine.StartPt, pathPl) Then
                        result.AddExcludeSameLine(pCxLine)
                    End If
                    pCxLine.Erased()
                End If
            Next

            ' As in GetLinesByPole, a lone line is handed to AddDel instead of being returned.
            If result.Count = 1 Then
                mRecoLineArc.BoxLineArry.AddDel(result.Item(0))
                result.Clear()
            End If


            Return result.ToList
        End Function
        '对地梁边线进行识别
        Protected Sub RecoOtherBeamEageLine(ByRef beamSpan As BeamSpan)
            ' Marks the span as processed before any early exit. Where the two edge lists end at
            ' different points, the shorter side is grown with collinear lines touching its end
            ' (GetNextBeamLine) and, across gaps, by probing ahead in 300 steps (GetSkipLine).
            ' Cross poles are set only when the last lines of both sides finally overlap.
            beamSpan.IsRecoedEndLine = True
            If Not beamSpan.EndSupport.IsNothing Then
                Return
            Else
                Dim isOne2Two As Boolean = False
                Dim isTwo2One As Boolean = False
                If beamSpan.EndSupport.IsNothing Then
                    Dim list1End As MxDrawPoints = beamSpan.GetList1End()
                    Dim list2End As MxDrawPoints = beamSpan.GetList2End()
                    ' When list1's end is judged by FMMath.IsProjectPtOnSegmentEnd to project onto
                    ' the end of list2's last segment, the edges already finish together and
                    ' nothing is extended.
                    If FMMath.IsProjectPtOnSegmentEnd(list1End(1), list2End(0), list2End(1)) Then
                        Return
                    End If
                    ' isOne2Two means list1's end still falls within list2's last segment, so
                    ' list1 is the shorter side to be grown; isTwo2One is the mirror case for
                    ' list2.
                    If GeometryMath.IsPointProjectOnSegment(list1End(1), list2End(0), list2End(1)) Then
                        isOne2Two = True
                    End If

                    If GeometryMath.IsPointProjectOnSegment(list2End(1), list1End(0), list1End(1)) Then
                        isTwo2One = True
                    End If
                End If

                Dim isGetLine As Boolean = False

                ' Outer loop. It first drains straight extensions on each side and stops once the
                ' ends meet. Otherwise it tries one gap jump per side and repeats, and it ends
                ' when neither side can grow.
                Do
                    ' Each pass appends the next collinear line found at list1's current end and
                    ' sets isGetLine, which enables the overlap check after the loop.
                    Do While isOne2Two
                        Dim nextPs1 As MxDrawPoints = beamSpan.GetList1End
                        Dim line As CxLine = GetNextBeamLine(nextPs1)
                        If line Is Nothing Then
                            isOne2Two = False
                            Exit Do
                        End If
                        beamSpan.AddList1(line)

                        isGetLine = True

                    Loop
                    Do While isTwo2One
                        Dim nextPs2 As MxDrawPoints = beamSpan.GetList2End
                        Dim line As CxLine = GetNextBeamLine(nextPs2)
                        If line Is Nothing Then
                            isTwo2One = False
                            Exit Do
                        End If
                        beamSpan.AddList2(line)

                        isGetLine = True

                    Loop

                    Dim endPs1 As MxDrawPoints = beamSpan.GetList1End
                    Dim endPs2 As MxDrawPoints = beamSpan.GetList2End
                    Dim pt1 As MxDrawPoint = GeometryMath.GetPedalPoint(endPs1(1), endPs2(0), endPs2(1))
                    Dim pt2 As MxDrawPoint = GeometryMath.GetPedalPoint(endPs2(1), endPs1(0), endPs1(1))
                    ' The foot of list1's end on list2's last segment coincides with list2's end
                    ' (within 3), so both edges finish opposite each other.
                    If pt1.IsEqualTo(endPs2(1), 3) Then
                        ' 封口
                        Exit Do
                    End If

                    Dim skipLinePs As MxDrawPoints = New MxDrawPoints

                    ' 是一头相交  通过一个起点段内的点做单线平移，发现地梁。填充
                    If GeometryMath.IsPointProjectOnSegment(endPs1(1), endPs2(0), endPs2(1)) Then

                        ' GetSkipLine probes along list2's direction from list1's end for a
                        ' collinear line farther ahead. On a hit, straight extension on list1 is
                        ' switched on again and the outer loop restarts.
                        Dim skipLine As CxLine = GetSkipLine(endPs1(1), endPs2)
                        If Not skipLine Is Nothing Then
                            beamSpan.AddList1(skipLine)
                            isGetLine = True
                            isOne2Two = True
                            Continue Do
                        End If
                    End If
                    If GeometryMath.IsPointProjectOnSegment(endPs2(1), endPs1(0), endPs1(1)) Then

                        Dim skipLine As CxLine = GetSkipLine(endPs2(1), endPs1)
                        If Not skipLine Is Nothing Then
                            beamSpan.AddList2(skipLine)
                            isGetLine = True
                            isTwo2One = True
                            Continue Do
                        End If
                    End If

                    Exit Do
                Loop

                ' After growing, the last lines of both sides must overlap in projection, and then
                ' both cross poles are set. Otherwise the side whose last line lies outside the
                ' other side's end segment loses that last line, and the method exits without
                ' setting poles.
                If isGetLine = True Then
                    Dim line1 As CxLine = beamSpan.List1(beamSpan.List1.Count - 1)
                    Dim line2 As CxLine = beamSpan.List2(beamSpan.List2.Count - 1)
                    Dim endPs1 As MxDrawPoints = beamSpan.GetList1End()
                    Dim endPs2 As MxDrawPoints = beamSpan.GetList2End()

                    If GeometryMath.IsPointProjectOnSegment(line1.StartPt, line2.StartPt, line2.EndPt) OrElse
                        GeometryMath.IsPointProjectOnSegment(line1.EndPt, line2.StartPt, line2.EndPt) OrElse
                        GeometryMath.IsPointProjectOnSegment(line2.StartPt, line1.StartPt, line1.EndPt) OrElse
                        GeometryMath.IsPointProjectOnSegment(line2.EndPt, line1.StartPt, line1.EndPt) Then
                        SetBeamSpanStartCrossPole(beamSpan)
                        SetBeamSpanEndCrossPole(beamSpan)
                        Return
                    Else
                        If Not GeometryMath.IsPointProjectOnSegment(line1.StartPt, endPs2(0), endPs2(1)) AndAlso
                            Not GeometryMath.IsPointProjectOnSegment(line1.EndPt, endPs2(0), endPs2(1)) Then
                            ' A side keeps at least its first line, so the span never loses the
                            ' pair it was created from.
                            If beamSpan.List1.Count <> 1 Then
                                beamSpan.List1.RemoveAt(beamSpan.List1.Count - 1)
                            End If
                            Exit Sub
                        End If
                        If Not GeometryMath.IsPointProjectOnSegment(line2.StartPt, endPs1(0), endPs1(1)) AndAlso
                            Not GeometryMath.IsPointProjectOnSegment(line2.EndPt, endPs1(0), endPs1(1)) Then
                            If beamSpan.List2.Count <> 1 Then
                                beamSpan.List2.RemoveAt(beamSpan.List2.Count - 1)
                            End If
                            Exit Sub
                        End If

                        SetBeamSpanStartCrossPole(beamSpan)
                        SetBeamSpanEndCrossPole(beamSpan)
                    End If

                End If

            End If

        End Sub

        ''' <summary>
        ''' Probes forward from skipPt along the other edge's direction in steps of 300, each time
        ''' asking GetNextBeamLine for a collinear line at the probe point. Probing stops before
        ''' passing qLe, the distance from skipPt's foot to the other edge's end, and is not tried
        ''' at all when qLe exceeds 10000. Example: qLe 1000 probes at 300, 600 and 900.
        ''' </summary>
        Private Function GetSkipLine(ByVal skipPt As MxDrawPoint, ByVal leEndPs As MxDrawPoints) As CxLine
            '求出 端点 到线 的距离
            Dim qJp As MxDrawPoint = GeometryMath.GetPedalPoint(skipPt, leEndPs(0), leEndPs(1))
            Dim qLe As Double = qJp.DistanceTo(leEndPs(1))

            ' 如果某端点到另一线段 的距离 大于 X 则 此点到另一直段的垂线确定的面域内左右找线
            If qLe > 10000 Then
                Return Nothing
            End If

            Dim d As Double = 300
            Dim ps As MxDrawPoints = New MxDrawPoints
            Dim findLine As Boolean = False
            Dim qDist As Double = d
            Dim angle2 As Double = GeometryMath.GetLineRadian(leEndPs(0), leEndPs(1))
            Dim line As CxLine
            While qLe > qDist
                Dim ps2 As MxDrawPoints = New MxDrawPoints
                Dim qpt As MxDrawPoint = GeometryMath.GetExtendPoint(skipPt, angle2, qDist)
                ps2.Add2(skipPt)
                ps2.Add2(qpt)
                line = GetNextBeamLine(ps2)
                If Not line Is Nothing Then
                    Return line
                End If
                qDist += d
            End While

            Return Nothing
        End Function

        ''' <summary>
        ''' 10.12号修改，添加了layer判断，地梁边线过滤需要加以layer过滤
        ''' </summary>
        ''' <param name="ps"></param>
        ''' <param name="layerStr"></param>
        ''' <returns></returns>
        Private Function GetNextBeamLine(ps As MxDrawPoints, Optional layerStr As String = Nothing) As CxLine
            ' Searches a size-2 box around ps(1) for a line collinear with ps(0)-ps(1) (tolerance
            ' 1) that meets the box outline. The first match that passes the optional layer filter
            ' has Erased called on it and is returned, so repeated calls walk along a chain of
            ' touching segments.
            Dim newbox As CxBox = New CxBox(ps(1), 2)
            Dim b1 As MxDrawPolyline = newbox.ToPolyline
            Dim ents As List(Of ApiObject) = mRecoLineArc.BoxLineArry.GetInsectBox(newbox.mMinPt, newbox.mMaxPt)
            For Each pCxline As CxLine In ents

                If Not GeometryMath.IsTwoLineColinear(ps(0), ps(1), pCxline.StartPt, pCxline.EndPt, 1) Then
                    Continue For
                End If

                If PolylineUtil.IsIntersectPointWithLine(b1, pCxline.StartPt, pCxline.EndPt, 0, True) = False Then
                    Continue For
                End If
                If layerStr IsNot Nothing AndAlso layerStr <> pCxline.Layer Then
                    Continue For
                End If
                pCxline.Erased()
                Return pCxline
            Next

            Return Nothing
        End Function
        ''' <summary>
        ''' Splits path lines into groups. GetGroupByXline forms the first groups, single-line
        ''' groups are passed to AddDel, and the rest are ordered as parallel lines and split again
        ''' with GetGroupByDist at 1300. It returns Nothing, not an empty collection, when the first
        ''' grouping finds nothing.
        ''' </summary>
        Protected Function GetGroupByPath(pathPl As MxDrawPolyline, listObj As List(Of CxLine)) As Collection
            Dim mCollection As Collection = GetGroupByXline(pathPl, listObj)
            If mCollection.Count = 0 Then
                Return Nothing
            End If
            Dim baseCol As New Collection
            For Each mList As List(Of CxLine) In mCollection
                If mList.Count < 2 Then
                    mRecoLineArc.BoxLineArry.AddDel(mList)
                    Continue For
                End If

                OrderClass.OrderListParallelCxLine(mList)

                Dim lCollection As Collection = GetGroupByDist(mList, 1300)

                For Each item As List(Of CxLine) In lCollection
                    baseCol.Add(item)
                Next
            Next

            Return baseCol
        End Function
#End Region

#Region "两全包梁分组"

        ''' <summary>
        ''' Two passes. The first turns each paragraph whose dimension has one span and which has
        ''' supports at both ends directly into a support beam. The second takes one-span
        ''' paragraphs, splits their manager group by supports, and makes a beam from every split
        ''' group holding exactly one dimension with one span. Consumed ids go into mIdSet and out
        ''' of the manager.
        ''' </summary>
        Protected Sub Get1SpanBeam(ByRef reBeamArray As BeamArray, ByRef listGriderParagraph As List(Of GriderParagraph))
            Dim i As Integer = 0

            While i < listGriderParagraph.Count
                Dim gp As GriderParagraph = listGriderParagraph(i)
                If gp.BeamDim Is Nothing Then
                    i += 1
                    Continue While
                End If

                If gp.BeamDim.SpanNum <> 1 Then
                    i += 1
                    Continue While
                End If
                If gp.EndSupport.IsNothing OrElse gp.StartSupport.IsNothing Then
                    '存在有一端或者两端没有支座的情况，
                    i += 1
                    Continue While
                End If
                ' Paragraphs already consumed are removed from the list here rather than skipped,
                ' which keeps the list in step with mIdSet.
                If mIdSet.Contains(gp.Id) Then
                    listGriderParagraph.RemoveAt(i)
                    Continue While
                End If

                Dim oldBeam As Beam = Beam.NewBeam(gp.BeamDim, gp)
                ' IsSupportBeam marks the beam as complete between its supports; RecoBendBeam
                ' skips such beams.
                oldBeam.IsSupportBeam = True
                reBeamArray.Add(oldBeam)
                listGriderParagraph.RemoveAt(i)
                mIdSet.Add(gp.Id)
                mBeamSpanArray.GroupGriderParagraphManager.RemoveGriderParagraphById(gp.Id)
            End While


            ' The second pass restarts from the top because the first pass removed entries from
            ' the list.
            i = 0
            While i < listGriderParagraph.Count
                Dim gp As GriderParagraph = listGriderParagraph(i)
                If mIdSet.Contains(gp.Id) Then
                    listGriderParagraph.RemoveAt(i)
                    Continue While
                End If

                If gp.BeamDim IsNot Nothing AndAlso gp.BeamDim.SpanNum = 1 Then
                    Dim mGGP As GroupGriderParagraph = mBeamSpanArray.GroupGriderParagraphManager.GetGroupGriderParagraphById(gp.Id)
                    If mGGP Is Nothing Then
                        i += 1
                        Continue While
                    End If
                    Dim newCol As Collection = RowGriderParagraphSplitGroup(mGGP)

                    Dim isSplitGroup As Boolean = False
                    For Each mGroupGriderParagraph As GroupGriderParagraph In newCol
                        If mGroupGriderParagraph.GetBeamDimCount <> 1 Then
                            Continue For
                        End If
                        Dim mBeamDim As BeamDim = mGroupGriderParagraph.GetFirstBeamDim()
                        If mBeamDim.SpanNum = 1 Then
                            Dim pBeam As Beam = Beam.NewBeam(mBeamDim, mGroupGriderParagraph)
                            pBeam.IsSupportBeam = True
                            reBeamArray.Add(pBeam)

                            mBeamSpanArray.GroupGriderParagraphManager.RemoveGriderParagraphById(pBeam.GetIds)
                            mIdSet.AddRange(pBeam.GetIds)

                            isSplitGroup = True
                        End If
                    Next
                    ' After a split yields a beam, i is not advanced and the same slot is read
                    ' again. If this paragraph went into the beam, the mIdSet check at the top
                    ' then removes it.
                    If isSplitGroup Then
                        Continue While
                    End If
                End If
                i += 1
            End While

        End Sub
        ''' <summary>
        ''' Finds the first paragraph that has a cross id on an inner side: the end for the first
        ''' paragraph, the start for the last, or either one for middle paragraphs. The paragraphs
        ''' up to and including it are moved out of pGgp. Because pGgp is ByRef, the caller's
        ''' reference is replaced by the moved part when that part holds a beam dimension.
        ''' </summary>
        Private Sub Is1Beam1Span(ByRef pGgp As GroupGriderParagraph)
            If pGgp.Count = 1 Then
                Return
            End If
            Dim startId As Integer = -1
            For i As Integer = 0 To pGgp.Count - 1
                If i = 0 Then
                    If pGgp.Item(i).GetCrossEndId <> 0 Then
                        startId = i
                        Exit For
                    End If
                Else
                    If i = pGgp.Count - 1 Then
                        If pGgp.Item(i).GetCrossStartId <> 0 Then
                            startId = i
                            Exit For
                        End If
                    Else
                        If pGgp.Item(i).GetCrossEndId <> 0 OrElse pGgp.Item(i).GetCrossStartId <> 0 Then
                            startId = i
                            Exit For
                        End If
                    End If
                End If
            Next

            If startId = -1 Then
                Return
            End If

            Dim num As Integer = 0
            Dim newGgp As New GroupGriderParagraph
            Dim isCxOne As Boolean = False

            ' num stays 0 while startId counts down, so Item(0) is moved startId + 1 times.
            ' Example: startId 2 moves the first three paragraphs.
            While (num <= startId)
                newGgp.Add(pGgp.Item(num))
                If Not pGgp.Item(num).BeamDim Is Nothing Then
                    isCxOne = True
                End If
                pGgp.Remove(num)

                startId -= 1
            End While

            ' If none of the moved paragraphs had a dimension, pGgp keeps referring to the
            ' original group, which is now shortened by the moved paragraphs.
            If isCxOne = True Then
                pGgp = newGgp
            End If
        End Sub

        ''' <summary>
        ''' For each unconsumed paragraph, its manager group is split by supports, and beams are
        ''' emitted. A one-paragraph group with a one-span dimension becomes a support beam. Other
        ''' groups use GetBeamByTureSupport when IsTrueSupport holds, or the single beam when they
        ''' carry only one dimension. Groups meeting neither test stay in the manager.
        ''' </summary>
        Private Sub GetThirthSupportBeams(ByRef reBeamArray As BeamArray, ByRef listGriderParagraph As List(Of GriderParagraph))
            Dim i As Integer = 0
            While i < listGriderParagraph.Count
                Dim startGp As GriderParagraph = listGriderParagraph(i)
                If mIdSet.Contains(startGp.Id) Then
                    listGriderParagraph.RemoveAt(i)
                    Continue While
                End If

                Dim mGGP As GroupGriderParagraph = mBeamSpanArray.GroupGriderParagraphManager.GetGroupGriderParagraphById(startGp.Id)
                If mGGP Is Nothing Then
                    i += 1
                    Continue While
                End If
                Dim newCol As Collection = RowGriderParagraphSplitGroup(mGGP)

                For Each mGroupGriderParagraph As GroupGriderParagraph In newCol

                    If mGroupGriderParagraph.Count = 1 Then
                        If Not mGroupGriderParagraph.Item(0).BeamDim Is Nothing AndAlso mGroupGriderParagraph.Item(0).BeamDim.SpanNum = 1 Then
                            Dim mBeam As Beam = Beam.NewBeam(mGroupGriderParagraph.Item(0).BeamDim, mGroupGriderParagraph.Item(0))
                            mBeam.IsSupportBeam = True
                            reBeamArray.Add(mBeam)
                            mIdSet.Add(mGroupGriderParagraph.Item(0).Id)
                            mBeamSpanArray.GroupGriderParagraphManager.RemoveGriderParagraphById(mGroupGriderParagraph.Item(0).Id)

                            Continue For
                        End If
                    End If

                    Dim bSId As Integer = 0, bEId As Integer = 0
                    Dim listBeam As List(Of Beam)
                    ' bSId and bEId start at 0 for every group here and are passed ByRef to
                    ' IsTrueSupport.
                    If Not mGroupGriderParagraph.IsTrueSupport(bSId, bEId) Then
                        If mGroupGriderParagraph.IsOnlyOneBeamDim() Then
                            Dim onlyBeam As Beam = mGroupGriderParagraph.GetOnlyFalseOneBeam()
                            listBeam = New List(Of Beam)(New Beam() {onlyBeam})
                        Else
                            Continue For
                        End If
                    Else
                        listBeam = mGroupGriderParagraph.GetBeamByTureSupport()
                    End If

                    For Each mBeam As Beam In listBeam
                        reBeamArray.Add(mBeam)
                    Next

                    Dim listId As List(Of Long) = mGroupGriderParagraph.GetAllParagraphId()
                    mBeamSpanArray.GroupGriderParagraphManager.RemoveGriderParagraphById(listId)
                    mIdSet.AddRange(listId)
                Next
                ' i advances even when groups were consumed. Consumed paragraphs later in the list
                ' are removed when the loop reaches them, through the mIdSet check.
                i += 1
            End While
        End Sub

        ''' <summary>
        ''' 如果某支座是不可靠的，被支座打断的GroupGriderParagraph是不可靠的，这时候需要
        ''' 看看有没有更大的分组，如：膜案例
        ''' </summary>
        ''' <param name="reBeamArray"></param>
        ''' <param name="listGriderParagraph"></param>
        Protected Sub GetFirstSupportBeams(ByRef reBeamArray As BeamArray, ByRef listGriderParagraph As List(Of GriderParagraph), ParamArray arrSupportType As Type())
            ' Same shape as the other grouping passes, but the split honours arrSupportType. A
            ' group failing IsTrueSupport is still taken as one beam only when it has a single
            ' dimension and the two values IsTrueSupport returned satisfy bEId > bSId > 0. bSId
            ' and bEId are declared once outside the loop.
            Dim i As Integer = 0
            Dim bSId As Integer, bEId As Integer
            While i < listGriderParagraph.Count
                Dim startGp As GriderParagraph = listGriderParagraph(i)
                If mIdSet.Contains(startGp.Id) Then
                    listGriderParagraph.RemoveAt(i)
                    Continue While
                End If

                Dim mGGP As GroupGriderParagraph = mBeamSpanArray.GroupGriderParagraphManager.GetGroupGriderParagraphById(startGp.Id)
                If mGGP Is Nothing Then
                    i += 1
                    Continue While
                End If
                Dim newCol As Collection = RowGriderParagraphSplitGroup(mGGP, arrSupportType)

                For Each mGroupGriderParagraph As GroupGriderParagraph In newCol
                    If mGroupGriderParagraph.Count = 1 Then
                        If Not mGroupGriderParagraph.Item(0).BeamDim Is Nothing AndAlso mGroupGriderParagraph.Item(0).BeamDim.SpanNum = 1 Then
                            Dim mBeam As Beam = Beam.NewBeam(mGroupGriderParagraph.Item(0).BeamDim, mGroupGriderParagraph.Item(0))
                            mBeam.IsSupportBeam = True
                            reBeamArray.Add(mBeam)
                            mIdSet.Add(mGroupGriderParagraph.Item(0).Id)
                            mBeamSpanArray.GroupGriderParagraphManager.RemoveGriderParagraphById(mGroupGriderParagraph.Item(0).Id)

                            Continue For
                        End If
                    End If

                    Dim listBeam As List(Of Beam)
                    ' 先取两端的数量大于的梁分组
                    If mGroupGriderParagraph.IsTrueSupport(bSId, bEId) Then
                        listBeam = mGroupGriderParagraph.GetBeamByTureSupport()
                    Else
                        If mGroupGriderParagraph.IsOnlyOneBeamDim() Then
                            ' Example: bSId 1 and bEId 2 accept the single beam, while bSId 0 with
                            ' bEId 2, or bSId 2 with bEId 1, leave the group for later passes.
                            If bEId > bSId AndAlso bSId > 0 Then

                                Dim onlyBeam As Beam = mGroupGriderParagraph.GetOnlyFalseOneBeam()
                                listBeam = New List(Of Beam)(New Beam() {onlyBeam})
                            Else
                                Continue For
                            End If
                        Else
                            Continue For
                        End If
                    End If

                    For Each pBeam As Beam In listBeam
                        reBeamArray.Add(pBeam)
                    Next

                    Dim listId As List(Of Long) = mGroupGriderParagraph.GetAllParagraphId()
                    mBeamSpanArray.GroupGriderParagraphManager.RemoveGriderParagraphById(listId)
                    mIdSet.AddRange(listId)
                Next
                i += 1
            End While
        End Sub

        ''' <summary>
        ''' Mirror of GetFirstSupportBeams. IsTrueSupport gets its two out values swapped, the
        ''' fallback needs bSId &gt; bEId &gt; 0, and the split uses no support-type filter.
        ''' ConnectSpanBeamSecendBeam runs it right after GetFirstSupportBeams on the same list.
        ''' </summary>
        Protected Sub GetSecondSupportBeams(ByRef reBeamArray As BeamArray, ByRef listGriderParagraph As List(Of GriderParagraph))
            Dim i As Integer = 0
            Dim bSId As Integer, bEId As Integer
            While i < listGriderParagraph.Count
                Dim startGp As GriderParagraph = listGriderParagraph(i)
                If mIdSet.Contains(startGp.Id) Then
                    listGriderParagraph.RemoveAt(i)
                    Continue While
                End If

                Dim mGGP As GroupGriderParagraph = mBeamSpanArray.GroupGriderParagraphManager.GetGroupGriderParagraphById(startGp.Id)
                If mGGP Is Nothing Then
                    i += 1
                    Continue While
                End If
                Dim newCol As Collection = RowGriderParagraphSplitGroup(mGGP)

                For Each mGroupGriderParagraph As GroupGriderParagraph In newCol
                    If mGroupGriderParagraph.Count = 1 Then
                        If Not mGroupGriderParagraph.Item(0).BeamDim Is Nothing AndAlso mGroupGriderParagraph.Item(0).BeamDim.SpanNum = 1 Then
                            Dim mBeam As Beam = Beam.NewBeam(mGroupGriderParagraph.Item(0).BeamDim, mGroupGriderParagraph.Item(0))
                            mBeam.IsSupportBeam = True
                            reBeamArray.Add(mBeam)
                            mIdSet.Add(mGroupGriderParagraph.Item(0).Id)
                            mBeamSpanArray.GroupGriderParagraphManager.RemoveGriderParagraphById(mGroupGriderParagraph.Item(0).Id)

                            Continue For
                        End If
                    End If

                    Dim listBeam As List(Of Beam)
                    ' 再取主从分组主数量大于从的梁分组
                    If mGroupGriderParagraph.IsTrueSupport(bEId, bSId) Then
                        listBeam = mGroupGriderParagraph.GetBeamByTureSupport()
                    Else
                        If mGroupGriderParagraph.IsOnlyOneBeamDim() Then
                            ' Example: with the swap, bEId 1 and bSId 3 accept the single beam,
                            ' while bEId 0 leaves the group.
                            If bSId > bEId AndAlso bEId > 0 Then
                                Dim onlyBeam As Beam = mGroupGriderParagraph.GetOnlyFalseOneBeam()
                                listBeam = New List(Of Beam)(New Beam() {onlyBeam})
                            Else
                                Continue For
                            End If
                        Else
                            Continue For
                        End If
                    End If

                    For Each pBeam As Beam In listBeam
                        reBeamArray.Add(pBeam)
                    Next

                    Dim listId As List(Of Long) = mGroupGriderParagraph.GetAllParagraphId()
                    mBeamSpanArray.GroupGriderParagraphManager.RemoveGriderParagraphById(listId)
                    mIdSet.AddRange(listId)
                Next
                i += 1
            End While
        End Sub

        ''' <summary>
        ''' 取主结构柱梁分组
        ''' </summary>
        ''' <param name="reBeamArray"></param>
        ''' <param name="listGriderParagraph"></param>
        Private Sub GetPoleAndBeamSupportBeams(ByRef reBeamArray As BeamArray, ByRef listGriderParagraph As List(Of GriderParagraph))
            ' Same logic as GetThirthSupportBeams. One-paragraph groups with a one-span dimension
            ' become support beams, and other groups are taken through true supports, or as one
            ' beam when they carry a single dimension.
            Dim i As Integer = 0

            While i < listGriderParagraph.Count
                Dim startGp As GriderParagraph = listGriderParagraph(i)
                If mIdSet.Contains(startGp.Id) Then
                    listGriderParagraph.RemoveAt(i)
                    Continue While
                End If

                Dim mGGP As GroupGriderParagraph = mBeamSpanArray.GroupGriderParagraphManager.GetGroupGriderParagraphById(startGp.Id)
                If mGGP Is Nothing Then
                    i += 1
                    Continue While
                End If
                Dim newCol As Collection = RowGriderParagraphSplitGroup(mGGP)

                For Each mGroupGriderParagraph As GroupGriderParagraph In newCol
                    If mGroupGriderParagraph.Count = 1 Then
                        If Not mGroupGriderParagraph.Item(0).BeamDim Is Nothing AndAlso mGroupGriderParagraph.Item(0).BeamDim.SpanNum = 1 Then
                            Dim mBeam As Beam = Beam.NewBeam(mGroupGriderParagraph.Item(0).BeamDim, mGroupGriderParagraph.Item(0))
                            mBeam.IsSupportBeam = True
                            reBeamArray.Add(mBeam)
                            mIdSet.Add(mGroupGriderParagraph.Item(0).Id)
                            mBeamSpanArray.GroupGriderParagraphManager.RemoveGriderParagraphById(mGroupGriderParagraph.Item(0).Id)

                            Continue For
                        End If
                    End If

                    Dim bSId As Integer = 0, bEId As Integer = 0
                    Dim listBeam As List(Of Beam)

                    If Not mGroupGriderParagraph.IsTrueSupport(bSId, bEId) Then
                        If mGroupGriderParagraph.IsOnlyOneBeamDim() Then
                            Dim onlyBeam As Beam = mGroupGriderParagraph.GetOnlyFalseOneBeam()
                            listBeam = New List(Of Beam)(New Beam() {onlyBeam})
                        Else
                            Continue For
                        End If
                    Else
                        listBeam = mGroupGriderParagraph.GetBeamByTureSupport()
                    End If

                    For Each mBeam As Beam In listBeam
                        reBeamArray.Add(mBeam)
                    Next

                    Dim listId As List(Of Long) = mGroupGriderParagraph.GetAllParagraphId()
                    mBeamSpanArray.GroupGriderParagraphManager.RemoveGriderParagraphById(listId)
                    mIdSet.AddRange(listId)
                Next
                i += 1
            End While

        End Sub

        ''' <summary>
        ''' Builds a beam from the group's false spans and reads the first dimension without a
        ''' Nothing check. With SpanNum 1, Is1Beam1Span may first cut pGgp down to the paragraphs up
        ''' to its first inner cross. When SpanNum equals the paragraph count, all false spans
        ''' become one beam at once. Used ids leave the manager and go into mIdSet.
        ''' </summary>
        Private Function GetBeamByFalseSupport(pGgp As GroupGriderParagraph, ByRef reBeamCol As BeamArray) As Boolean

            Dim spanNum As Integer = pGgp.GetFirstBeamDim().SpanNum
            If spanNum = 1 Then
                Is1Beam1Span(pGgp)
            ElseIf spanNum = pGgp.Count Then
                Dim inFalseGs As List(Of GriderSpan) = pGgp.GetFalseGriderSpans()
                Dim newB As Beam = Beam.NewBeam(inFalseGs)
                mBeamSpanArray.GroupGriderParagraphManager.RemoveGriderParagraphById(newB.GetIds)
                reBeamCol.Add(newB)

                mIdSet.AddRange(newB.GetIds)
                Return True
            End If

            Dim listGriderSpan As List(Of GriderSpan) = pGgp.GetFalseGriderSpans()
            Dim isGetSupportBeam As Boolean = False

            Dim spanBeam As Beam = Beam.NewBeam(listGriderSpan)
            mBeamSpanArray.GroupGriderParagraphManager.RemoveGriderParagraphById(spanBeam.GetIds)

            If Not spanBeam Is Nothing Then
                reBeamCol.Add(spanBeam)
                mIdSet.AddRange(spanBeam.GetIds)
                isGetSupportBeam = True
            End If

            Return isGetSupportBeam
        End Function

        ''' <summary>
        ''' Cuts a list of spans into beams. From the first span carrying a dimension, it takes up
        ''' to SpanNum spans (at least i + 1) from the front of the list and stops early at a second
        ''' dimensioned span. When exactly one dimensioned span is left, all remaining spans form a
        ''' final beam; otherwise the scan restarts at index 0.
        ''' </summary>
        Private Sub CreateMBeamByListGriderSpan(inListGriderSpan As List(Of GriderSpan), ByRef reBeamCol As BeamArray)
            '范围内最多有几根梁
            Dim i As Integer = 0
            While i < inListGriderSpan.Count - 1
                Dim gp As GriderSpan = inListGriderSpan(i)
                If gp.BeamDim Is Nothing Then
                    i += +1
                    Continue While
                End If

                ' spanNum is the span count minus one, because the loop below runs while it is >=
                ' 0. Example: SpanNum 3 found at i 0 takes three spans. A dimension at i 2 with
                ' SpanNum 1 raises spanNum to 2, so the two undimensioned spans in front are
                ' included too.
                Dim spanNum As Integer = gp.BeamDim.SpanNum - 1
                ' 两全包梁
                If i > spanNum Then
                    spanNum = i
                End If
                ' 有梁
                Dim listGpt As New List(Of GriderSpan)

                Dim isNext As Boolean = False
                ' Spans are always taken from index 0, not from i, so spans in front of the
                ' dimensioned one are swallowed into this beam. A second dimensioned span ends the
                ' take so that it can start its own beam.
                While spanNum >= 0
                    Dim tmpGp As GriderSpan = inListGriderSpan(0)
                    If Not tmpGp.BeamDim Is Nothing Then
                        If isNext = False Then
                            isNext = True
                        Else
                            Exit While
                        End If
                    End If
                    listGpt.Add(tmpGp)
                    inListGriderSpan.RemoveAt(0)
                    spanNum -= 1
                    If inListGriderSpan.Count = 0 Then
                        Exit While
                    End If
                End While

                Dim oldBeam As Beam = Beam.NewBeam(listGpt)

                If Not oldBeam Is Nothing Then
                    reBeamCol.Add(oldBeam)
                    mBeamSpanArray.GroupGriderParagraphManager.RemoveGriderParagraphById(oldBeam.GetIds)
                End If

                ' Dimensioned spans still left after this cut decide whether the remainder is
                ' finished in one step.
                Dim listBd As List(Of GriderSpan) = (From o As GriderSpan In inListGriderSpan
                                                     Where Not o.BeamDim Is Nothing
                                                     Select o).ToList

                If listBd.Count = 1 Then
                    Dim mBeam As Beam = Beam.NewBeam(inListGriderSpan)
                    If Not mBeam Is Nothing Then
                        reBeamCol.Add(mBeam)
                        mIdSet.AddRange(mBeam.GetIds)

                        mBeamSpanArray.GroupGriderParagraphManager.RemoveGriderParagraphById(mBeam.GetIds)
                    End If

                    Return
                End If

                ' i returns to 0 because spans were removed from the front of the list.
                i = 0
            End While

        End Sub

        ''' <summary>
        ''' 如果某端点到另一线段 的距离 大于 d2 则 此点到另一直段的垂线确定的面域内左右找段分组,将改行分组并于原分组并于另一个分组
        ''' </summary>
        ''' <param name="pGgp"></param>
        ''' <param name="arrSupportType"></param>
        ''' <returns></returns>
        Private Function RowGriderParagraphSplitGroup(pGgp As GroupGriderParagraph, ParamArray arrSupportType As Type()) As Collection
            ' Splits an ordered group into consecutive runs, working on a copy so pGgp itself is
            ' not emptied. A run grows while the next paragraph starts at the support where the
            ' last one ended, or, when neither side has a support, while the gap is below
            ' NoSupportSpanConnect_MaxDist. It also ends at MirrorLine.
            Dim listGriderPgs As List(Of GriderParagraph) = New List(Of GriderParagraph)(pGgp)

            Dim listGgp As New Collection
            Dim listGp As New GroupGriderParagraph(listGriderPgs)

            '遍历所有分组，然后逐一分组，
            While listGp.Count > 0
                Dim newGgp As New GroupGriderParagraph
                newGgp.Add(listGp.Item(0))
                listGp.Remove(0)
                Dim i As Integer = 0
                Dim existMirror As Boolean = False

                ' i is never advanced, so the candidate is always Item(0). Every accepted
                ' paragraph is removed, which brings the next one into slot 0, and any rejection
                ' ends the run.
                While (i < listGp.Count)
                    Dim gp1 As GriderParagraph = newGgp.Item(newGgp.Count - 1)
                    Dim gp2 As GriderParagraph = listGp.Item(i)

                    '两个段接连起来，保证没有跳线
                    gp1.EndSupport.SetFilterSuport(arrSupportType)
                    ' Both sides of the joint get the same arrSupportType filter before
                    ' IsSameSupport compares them.
                    gp2.StartSupport.SetFilterSuport(arrSupportType)

                    If Not MirrorLine Is Nothing Then
                        ' A joint from one paragraph's end to the next paragraph's start that
                        ' crosses MirrorLine ends the run, unless the joint runs parallel to the
                        ' mirror line.
                        If GeometryMath.IsTwoLineIntersect(gp1.EndPt, gp2.StartPt, MirrorLine.StartPt, MirrorLine.EndPt, False, True) Then
                            If Not GeometryMath.IsSameOrInverseAngle(GeometryMath.GetLineAngle(gp1.EndPt, gp2.StartPt), MirrorLine.Angle) Then
                                Exit While
                            End If

                        End If
                        ' A paragraph that itself crosses the mirror line is still taken, but
                        ' existMirror closes the run right after it.
                        If GeometryMath.IsTwoLineIntersect(gp2.StartPt, gp2.EndPt, MirrorLine.StartPt, MirrorLine.EndPt, False, True) Then
                            If Not GeometryMath.IsSameOrInverseAngle(GeometryMath.GetLineAngle(gp2.StartPt, gp2.EndPt), MirrorLine.Angle) Then
                                existMirror = True
                            End If

                        End If
                    End If

                    ' The same support on both sides of the joint (checked with the flag True)
                    ' chains the paragraph into the run.
                    If gp1.EndSupport.IsSameSupport(gp2.StartSupport, True) Then
                        newGgp.Add(gp2)
                        listGp.Remove(i)
                    Else
                        '存在跳线呢
                        If gp1.EndSupport.IsNothing AndAlso gp2.StartSupport.IsNothing Then

                            ' Example: with NoSupportSpanConnect_MaxDist 500, unsupported ends 300
                            ' apart join, and ends 700 apart end the run.
                            If gp1.EndPt.DistanceTo(gp2.StartPt) < mBeamSpanArray.BeamRecoParam.NoSupportSpanConnect_MaxDist Then
                                newGgp.Add(gp2)
                                listGp.Remove(i)
                            Else
                                Exit While
                            End If
                        Else
                            Exit While
                        End If
                    End If
                    If existMirror Then
                        Exit While
                    End If
                End While
                listGgp.Add(newGgp)
            End While

            Return listGgp
        End Function
        ''' <summary>
        ''' 在连接地连柱梁的时候，添加了支座判断，两边相同支座时，才能连到一边，不存在的支座不判断
        ''' </summary>
        ''' <param name="pGgp1"></param>
        ''' <returns></returns>
        Private Function RowGriderParagraphSplitGroup1(pGgp1 As GroupGriderParagraph) As Collection
            ' Split used when tracing bent beams, with runs also limited by span counts. tmpNum
            ' sums the SpanNum of every dimension met, and once it is positive and no larger than
            ' the run length the run ends. A first paragraph with a one-span dimension ending on a
            ' beam support of its own width and height forms a run by itself.
            Dim listGriderPgs As List(Of GriderParagraph) = New List(Of GriderParagraph)(pGgp1)

            Dim listGgp As New Collection
            Dim listGp As New GroupGriderParagraph(listGriderPgs)

            Dim lastBeamDim As BeamDim = Nothing
            '遍历所有分组，然后逐一分组，
            While listGp.Count > 0
                Dim gp1 As GriderParagraph = listGp.Item(0)

                Dim newGgp As New GroupGriderParagraph
                newGgp.Add(gp1)

                ' tmpNum starts at 0 for each pass of the outer loop.
                Dim tmpNum As Integer = 0

                If Not gp1.BeamDim Is Nothing Then
                    ' tmpNum starts as the number of spans the first paragraph's dimension expects
                    ' the run to hold.
                    tmpNum += gp1.BeamDim.SpanNum
                End If

                Dim isCxOneBeam As Boolean = False
                If Not gp1.BeamDim Is Nothing AndAlso gp1.BeamDim.SpanNum = 1 Then
                    If Not gp1.EndSupport.IsNothing Then
                        ' A one-span paragraph that ends on a beam support matching its
                        ' dimension's width and height is complete alone, so it becomes its own
                        ' run.
                        If gp1.EndSupport.IsBeamSupport(gp1.BeamDim.Width, gp1.BeamDim.Height) Then
                            listGp.Remove(0)
                            listGgp.Add(newGgp)

                            tmpNum = 0
                            Continue While
                        End If
                    End If
                    isCxOneBeam = True
                End If
                listGp.Remove(0)

                Dim i As Integer = 0

                While (i < listGp.Count)
                    ' gp2 is the run's latest paragraph, and i stays 0, so each joint is checked
                    ' between the newest addition and the next remaining paragraph.
                    Dim gp2 As GriderParagraph = newGgp.Item(newGgp.Count - 1)
                    Dim gp3 As GriderParagraph = listGp.Item(i)

                    '判断两个段是否有跳线
                    '现在通过支座判断是否可以连段
                    Dim gp2Id As Long = gp2.EndSupport.GetCrossId
                    Dim gp3Id As Long = gp3.StartSupport.GetCrossId

                    ' Example: the first paragraph has SpanNum 2. After one more paragraph joins,
                    ' the run holds 2 paragraphs and 2 <= 2, so it closes there.
                    If tmpNum > 0 Then
                        If tmpNum <= newGgp.Count Then
                            tmpNum = 0
                            Exit While
                        End If
                    End If

                    If Not gp3.BeamDim Is Nothing Then
                        tmpNum += gp3.BeamDim.SpanNum
                    End If

                    ' A later paragraph with a one-span dimension never joins across a start
                    ' support. It joins only when it has no start support but has an end support,
                    ' and the run ends here either way.
                    If Not gp3.BeamDim Is Nothing AndAlso gp3.BeamDim.SpanNum = 1 Then
                        If Not gp3.StartSupport.IsNothing Then
                            Exit While
                        End If
                        If Not gp3.EndSupport.IsNothing Then
                            newGgp.Add(gp3)
                            listGp.Remove(i)
                        End If

                        Exit While
                    End If

                    ' When the run began with a one-span dimension, the first following paragraph
                    ' that has an end support joins and closes the run.
                    If isCxOneBeam Then
                        If Not gp3.EndSupport.IsNothing Then
                            newGgp.Add(gp3)
                            listGp.Remove(i)
                            Exit While
                        End If
                    End If

                    If gp2.EndSupport.IsSameSupport(gp3.StartSupport, True) Then

                        newGgp.Add(gp3)
                        listGp.Remove(i)
                    Else
                        If gp2.EndSupport.IsNothing AndAlso gp3.StartSupport.IsNothing Then
                            If gp2.EndPt.DistanceTo(gp3.StartPt) < mBeamSpanArray.BeamRecoParam.NoSupportSpanConnect_MaxDist Then
                                newGgp.Add(gp3)
                                listGp.Remove(i)
                            Else
                                Exit While
                            End If
                        Else
                            ' Supports that differ, with at least one present, still join when the
                            ' ends are closer than NoSupportSpanConnect_MaxDist, so only distance
                            ' decides in this case.
                            If gp2.EndPt.DistanceTo(gp3.StartPt) < mBeamSpanArray.BeamRecoParam.NoSupportSpanConnect_MaxDist Then
                                newGgp.Add(gp3)
                                listGp.Remove(i)
                            Else
                                Exit While
                            End If
                        End If
                    End If
                End While
                listGgp.Add(newGgp)
            End While

            Return listGgp
        End Function


        ''' <summary>
        ''' Main grouping sequence. The manager's paragraphs are split into two lists: the first
        ''' goes to the overridable ConnectSpanBeamFramBeam, and the second to the support passes
        ''' and fuzzy grouping. Optional bent-beam extension follows, then in-situ size matching,
        ''' then size sharing between beams with the same name. CombineBeamSituDim has to come
        ''' before MappingSameBeamStuSize, which reads the span sizes it sets.
        ''' </summary>
        Protected Function ConnectSpanBeam() As BeamArray
            Dim listJMLp As New List(Of GriderParagraph)
            Dim listZJLp As New List(Of GriderParagraph)

            ' GetClassGriderParagraph fills both lists from the manager. Later passes read the
            ' same manager, removing paragraphs as they consume them.
            mBeamSpanArray.GroupGriderParagraphManager.GetClassGriderParagraph(listJMLp, listZJLp)

            Dim inBeamArray As New BeamArray
            DoubleProgress.SetProgressCPT(BaseText.GetTextById(31230), DoubleProgress.GetCurProgressCPT)
            '先处理膜案例,排除两端有支座的膜
            ConnectSpanBeamFramBeam(inBeamArray, listJMLp)
            DoubleProgress.SetProgressCPT(BaseText.GetTextById(31231), DoubleProgress.GetCurProgressCPT)
            ConnectSpanBeamSecendBeam(inBeamArray, listZJLp)
            ' Bent-beam extension runs only when IsGetBandBeam is set in the recognition
            ' parameters.
            If mBeamSpanArray.BeamRecoParam.IsGetBandBeam Then
                DoubleProgress.SetProgressCPT(BaseText.GetTextById(31232), DoubleProgress.GetCurProgressCPT)
                RecoBendBeam(inBeamArray)

            End If

            DoubleProgress.SetProgressCPT(BaseText.GetTextById(31233), DoubleProgress.GetCurProgressCPT)
            CombineBeamSituDim(inBeamArray)

            DoubleProgress.SetProgressCPT(BaseText.GetTextById(31234), DoubleProgress.GetCurProgressCPT)
            MappingSameBeamStuSize(inBeamArray)

            Return inBeamArray
        End Function


        ''' <summary>
        ''' Buckets beams by dimension name and lets RecoOtherBeamDimByBeam copy in-situ sizes
        ''' between matching beams. Each dimension without its own size then takes width and height
        ''' from the span under its leader end, or under its text centre when there is no leader, if
        ''' that span is sized. Otherwise it takes only the first span's drawn width.
        ''' </summary>
        Protected Sub MappingSameBeamStuSize(ByRef beamArray As BeamArray)
            Dim mCollection As New Collection

            For Each pBeam As Beam In beamArray
                If pBeam.BeamDim Is Nothing Then
                    Continue For
                End If

                ' The Collection is keyed by dimension name, so beams sharing a name land in one
                ' sub-collection created on first sight.
                If mCollection.Contains(pBeam.BeamDim.Name) Then
                    Dim tmpC As Collection = mCollection.Item(pBeam.BeamDim.Name)
                    tmpC.Add(pBeam)
                Else
                    Dim nColletion As New Collection
                    nColletion.Add(pBeam)
                    mCollection.Add(nColletion, pBeam.BeamDim.Name)
                End If
            Next

            RecoOtherBeamDimByBeam(mCollection)

            For Each pBeam As Beam In beamArray
                If pBeam.BeamDim Is Nothing Then
                    Continue For
                End If

                ' Dimensions that already carry a size keep it.
                If pBeam.BeamDim.IsHasSize Then
                    Continue For
                End If

                Dim pMx As MxDrawPoint = Nothing
                If Not pBeam.BeamDim.EntiyPolyline Is Nothing Then
                    pMx = pBeam.BeamDim.EntiyPolyline.GetEndPoint
                Else
                    pMx = GraphicParameter.GetTextCenterPt(pBeam.BeamDim.EntityName)
                End If

                Dim isSet As Boolean = False
                ' Only the first span the anchor point projects onto is used; Exit For stops the
                ' search even when that span has no in-situ size.
                For i As Integer = 0 To pBeam.Count - 1  ' 判断然后赋值
                    Dim gs As GriderSpan = pBeam.Item(i)
                    If GeometryMath.IsPointProjectOnSegment(pMx, gs.GetStartPt, gs.GetEndPt) Then
                        If gs.HasSituDim Then
                            pBeam.BeamDim.Width = gs.SituWidth
                            pBeam.BeamDim.Height = gs.SituHeight

                            isSet = True
                        End If
                        Exit For
                    End If
                Next

                If isSet = False Then
                    ' Fallback: only the width is set, from the first span's drawn width, and the
                    ' height is left as it was.
                    pBeam.BeamDim.Width = pBeam.Item(0).GetDrawWidth

                End If
            Next


        End Sub


        ''' <summary>
        ''' Extends beams that are not support beams and hold fewer spans than their dimension's
        ''' SpanNum, pulling in neighbouring groups that meet them at an angle.
        ''' </summary>
        Protected Sub RecoBendBeam(ByRef beamArray As BeamArray)

            For Each pBeam As Beam In beamArray
                If pBeam.IsSupportBeam Then
                    Continue For
                End If
                ' Beams already holding at least SpanNum spans are complete. Example: SpanNum 3
                ' with 3 spans is skipped.
                If pBeam.BeamDim.SpanNum <= pBeam.Count Then
                    Continue For
                End If

                '现把两边寻找能连接在一起的段分组加入到Beam，再寻找两边互不相连，但可以中间跳线的另外分组加入到beam，
                RecoBendBeamByBeam(pBeam)
            Next
        End Sub

        ''' <summary>
        ''' First extends at the start, inserting an adjoining group's spans at index 0 in reverse
        ''' so that their order is kept. It then extends at the end by appending. Both stop as soon
        ''' as the span count reaches SpanNum. A missing neighbour at the start moves on to the end,
        ''' and a missing neighbour at the end finishes the method.
        ''' </summary>
        Private Sub RecoBendBeamByBeam(ByVal tempBeam As Beam)

            Do
                ' Every round reads the beam's current first span, so after an insertion the next
                ' search starts from the new start.
                Dim startGs As GriderSpan = tempBeam.Item(0)
                Dim pGgp As GroupGriderParagraph = GetGriderParagraphByPoint(startGs, True)

                If Not pGgp Is Nothing Then
                    Dim listGs As List(Of GriderSpan) = GetListSpan(pGgp)

                    For i As Integer = listGs.Count - 1 To 0 Step -1
                        Dim rGs As GriderSpan = listGs.Item(i)
                        tempBeam.Insert(0, rGs)
                        mBeamSpanArray.GroupGriderParagraphManager.RemoveGriderParagraphById(rGs.GetParagraphIds)

                        mIdSet.Add(rGs.Id)

                        ' Stops as soon as SpanNum is reached, even in the middle of a group, so
                        ' the remaining spans of that group are not added.
                        If tempBeam.BeamDim.SpanNum <= tempBeam.Count Then
                            Return
                        End If
                    Next
                Else
                    Exit Do
                End If

            Loop

            Do
                Dim endGs As GriderSpan = tempBeam.Item(tempBeam.Count - 1)
                Dim pGgp As GroupGriderParagraph = GetGriderParagraphByPoint(endGs, False)

                If Not pGgp Is Nothing Then
                    Dim listGs As List(Of GriderSpan) = GetListSpan(pGgp)

                    For i As Integer = 0 To listGs.Count - 1
                        Dim rGs As GriderSpan = listGs.Item(i)
                        tempBeam.Add(listGs(i))

                        mBeamSpanArray.GroupGriderParagraphManager.RemoveGriderParagraphById(rGs.GetParagraphIds)

                        mIdSet.AddRange(rGs.GetParagraphIds())
                        If tempBeam.BeamDim.SpanNum <= tempBeam.Count Then
                            Return
                        End If
                    Next
                Else
                    Return
                End If
            Loop
        End Sub

        ''' <summary>
        ''' Consumes pGgp from the front and cuts it into spans. A span ends after a paragraph with
        ''' an end cross id, before a paragraph with a start cross id, or after a paragraph carrying
        ''' an in-situ size or a dimension. Every paragraph id goes into mIdSet, and pGgp is left
        ''' empty.
        ''' </summary>
        Private Function GetListSpan(pGgp As GroupGriderParagraph) As List(Of GriderSpan)
            Dim outList As New List(Of GriderSpan)
            Do
                Dim num As Integer = 0
                Dim now As New GriderSpan
                ' num stays 0, so this loop runs while pGgp still has paragraphs.
                While num < pGgp.Count
                    Dim gp As GriderParagraph = pGgp.Item(0)
                    mIdSet.Add(gp.Id)
                    pGgp.Remove(0)
                    now.Add(gp)
                    If gp.GetCrossEndId <> 0 Then
                        Exit While
                    Else
                        If pGgp.Count > 0 AndAlso pGgp.Item(0).GetCrossStartId <> 0 Then
                            Exit While
                        End If
                        If gp.HasSituDim OrElse Not gp.BeamDim Is Nothing Then
                            Exit While
                        End If
                    End If
                End While

                If now.Count <> 0 Then
                    outList.Add(now)
                End If

                If pGgp.Count = 0 Then
                    Exit Do
                End If
            Loop
            Return outList
        End Function


        ''' <summary>
        ''' Finds a manager group that meets the span at its start or end cross support. For the end
        ''' case the span's points are swapped, so the test looks outward from the end. A paragraph
        ''' sharing that cross id qualifies by turn angle, and the first run of its group from
        ''' RowGriderParagraphSplitGroup1 is returned only when it carries no dimension.
        ''' </summary>
        Private Function GetGriderParagraphByPoint(span As GriderSpan, isStart As Boolean) As GroupGriderParagraph
            Dim allGgp As List(Of GroupGriderParagraph) = mBeamSpanArray.GroupGriderParagraphManager.GetALLGroupGriderParagraph
            Dim startPt As MxDrawPoint = span.GetStartPt
            Dim endPT As MxDrawPoint = span.GetEndPt
            Dim thisSpanId As Long
            If isStart Then
                thisSpanId = span.StartSupport.GetCrossId
            Else
                thisSpanId = span.EndSupport.GetCrossId
                endPT = span.GetStartPt
                startPt = span.GetEndPt
            End If
            ' Cross id 0 means the span has no cross support at that end, so there is nothing to
            ' follow.
            If thisSpanId = 0 Then
                Return Nothing
            End If

            For Each pGgp As GroupGriderParagraph In allGgp
                ' Groups parallel to the span are skipped, since a bent continuation must turn.
                If GeometryMath.IsParallel(pGgp.Item(0).StartPt, pGgp.Item(0).EndPt, startPt, endPT) Then
                    Continue For
                End If
                For i As Integer = 0 To pGgp.Count - 1
                    Dim pGp As GriderParagraph = pGgp.Item(i)
                    If thisSpanId = pGp.StartSupport.GetCrossId Then
                        Dim interPt As MxDrawPoint = GeometryMath.GetTwoLineIntersectPoint(pGp.StartPt, pGp.EndPt, startPt, endPT)
                        Dim rotatedAngle As Double = GeometryMath.GetTwoLineRotateAngle(pGp.EndPt, interPt, startPt)
                        ' Allowed turn angles exclude values near 90, 180 and 270. Example: 120
                        ' and 200 pass, while 90, 180 and 270 fail.
                        If (rotatedAngle > 185 AndAlso rotatedAngle < 265) OrElse (rotatedAngle > 95 AndAlso rotatedAngle < 175) Then
                            Dim tmpCol As Collection = RowGriderParagraphSplitGroup1(pGgp)

                            Dim outGgp As New GroupGriderParagraph
                            ' VB Collection indexes start at 1, so this takes the first run of the
                            ' split, and the new object created on the line above is discarded.
                            outGgp = tmpCol.Item(1)

                            ' A run that already carries a dimension belongs to another beam, so
                            ' no group is returned.
                            If outGgp.GetBeamDimCount <> 0 Then
                                Return Nothing
                            End If
                            Return outGgp
                        End If
                    ElseIf thisSpanId = pGp.EndSupport.GetCrossId Then

                        Dim interPt As MxDrawPoint = GeometryMath.GetTwoLineIntersectPoint(pGp.StartPt, pGp.EndPt, startPt, endPT)
                        Dim rotatedAngle As Double = GeometryMath.GetTwoLineRotateAngle(pGp.StartPt, interPt, startPt)
                        If (rotatedAngle > 185 AndAlso rotatedAngle < 265) OrElse (rotatedAngle > 95 AndAlso rotatedAngle < 175) Then
                            Dim tmpCol As Collection = RowGriderParagraphSplitGroup1(pGgp)

                            Dim outGgp As New GroupGriderParagraph
                            outGgp = tmpCol.Item(1)

                            If outGgp.GetBeamDimCount <> 0 Then
                                Return Nothing
                            End If
                            Return outGgp
                        End If

                    End If
                Next
            Next

            Return Nothing
        End Function


        ''' <summary>
        ''' Empty hook called first by ConnectSpanBeam with the first classified list; subclasses
        ''' may override it to build beams from those paragraphs.
        ''' </summary>
        Protected Overridable Sub ConnectSpanBeamFramBeam(ByRef beamArray As BeamArray, listGp As List(Of GriderParagraph))

        End Sub
        ''' <summary>
        ''' Beams are gathered in a temporary array sharing the target's MgrBox and then added with
        ''' AddBeam. The three passes run in order on the same list, and each skips what earlier
        ''' passes consumed through mIdSet.
        ''' </summary>
        Protected Sub ConnectSpanBeamSecendBeam(ByRef beamArray As BeamArray, listGp As List(Of GriderParagraph))
            Dim tempBeamArray As New BeamArray(beamArray.MgrBox)

            GetFirstSupportBeams(tempBeamArray, listGp)
            GetSecondSupportBeams(tempBeamArray, listGp)
            FuzzRecoBeam(tempBeamArray, listGp)

            For Each pBeam As Beam In tempBeamArray
                beamArray.AddBeam(pBeam)
            Next
        End Sub

        ''' <summary>
        ''' Finds the spans an in-situ size dimension refers to. Around the centre line of its last
        ''' size-matching text, a region reaching 1000 in each direction is built. It returns
        ''' unsized spans within 2 degrees of the first text's angle that lie under the text centre
        ''' and cross the region. With several texts, the same test is repeated for the last text,
        ''' adding only new spans.
        ''' </summary>
        Public Function GetGriderSpansByInserct(pBeamSituDim As BeamSituDim, ByRef inBeamArray As BeamArray) As List(Of GriderSpan)
            Dim maxNum As Integer = 0
            For i As Integer = 0 To pBeamSituDim.Count - 1
                ' maxNum ends as the index of the last text matching the size pattern, or 0 when
                ' none matches.
                If RegexClass.IsMappingSize(pBeamSituDim.GetText(i).TextString) Then
                    maxNum = i
                End If
            Next
            Dim beamDimLine As MxDrawLine = GraphicParameter.GetTextCenterLine(pBeamSituDim.GetText(maxNum))
            Dim dimBoundPs As MxDrawPoints = GeometryMath.GetLineBoundPoints(beamDimLine.StartPoint, beamDimLine.EndPoint, 1000, 1000)
            Dim dimAng As Double = GeometryMath.GetLineRadian(beamDimLine.StartPoint, beamDimLine.EndPoint)
            Dim centerPt As MxDrawPoint = GeometryMath.GetCenterPoint(beamDimLine.StartPoint, beamDimLine.EndPoint)
            ' bPs spans 1000 on each side perpendicular to the text line at its centre, and its
            ' two points are added to the region to widen it across the text.
            Dim bPs As MxDrawPoint() = GeometryMath.GetPedalLine(centerPt, dimAng, 1000, 1000)

            dimBoundPs.Add2(bPs(0))
            dimBoundPs.Add2(bPs(1))
            Dim newDimBox As CxBox = New CxBox(dimBoundPs)
            Dim pBoundPolyline As MxDrawPolyline = PolylineUtil.NewPolyline(dimBoundPs, True)
            Dim outListGriderSpan As New List(Of GriderSpan)
            ' The reference angle comes from the first text's rotation, while the region is built
            ' around the last size-matching text.
            Dim dAng As Double = GeometryMath.RadianToAngle(pBeamSituDim.GetText(0).Rotation)
            For Each spanBeam As Beam In inBeamArray
                If Not spanBeam.GetCxBox.InsertctBox(newDimBox) Then
                    Continue For
                End If

                For i As Integer = 0 To spanBeam.Count - 1
                    Dim gs As GriderSpan = spanBeam.Item(i)
                    If gs.HasSituDim Then
                        Continue For
                    End If
                    Dim gAng As Double = GeometryMath.GetLineAngle(gs.GetStartPt, gs.GetEndPt)
                    If GeometryMath.IsSameOrInverseAngle(dAng, gAng, 2.0) = False Then
                        Continue For
                    End If
                    If GeometryMath.IsPointProjectOnSegment(centerPt, gs.GetStartPt, gs.GetEndPt) = False Then
                        Continue For
                    End If

                    Dim outPt As MxDrawPoints = Nothing
                    If GeometryMath.IsEntityInserct(gs.ToPolyline, pBoundPolyline, Nothing, outPt) = False Then
                        Continue For
                    End If

                    outListGriderSpan.Add(gs)

                Next
            Next
            '再测试下 最后一排密密麻麻的尺寸标注
            If pBeamSituDim.Count > 1 Then
                ' centerPt and dAng still come from the first search, so in this second search the
                ' projection and angle tests refer to the earlier text.
                beamDimLine = GraphicParameter.GetTextCenterLine(pBeamSituDim.GetText(pBeamSituDim.Count - 1))
                dimBoundPs = GeometryMath.GetLineBoundPoints(beamDimLine.StartPoint, beamDimLine.EndPoint, 1000)
                pBoundPolyline = PolylineUtil.NewPolyline(dimBoundPs, True)
                newDimBox = New CxBox(dimBoundPs)
                For Each spanBeam As Beam In inBeamArray
                    If Not spanBeam.GetCxBox.InsertctBox(newDimBox) Then
                        Continue For
                    End If

                    For i As Integer = 0 To spanBeam.Count - 1
                        Dim gs As GriderSpan = spanBeam.Item(i)
                        If gs.HasSituDim Then
                            Continue For
                        End If
                        Dim gAng As Double = GeometryMath.GetLineAngle(gs.GetStartPt, gs.GetEndPt)
                        If GeometryMath.IsSameOrInverseAngle(dAng, gAng, 2.0) = False Then
                            Continue For
                        End If
                        If GeometryMath.IsPointProjectOnSegment(centerPt, gs.GetStartPt, gs.GetEndPt) = False Then
                            Continue For
                        End If

                        Dim outPt As MxDrawPoints = Nothing
                        If GeometryMath.IsEntityInserct(gs.ToPolyline, pBoundPolyline, Nothing, outPt) = False Then
                            Continue For
                        End If
                        ' Spans already found by the first search are not added twice.
                        If outListGriderSpan.Contains(gs) Then
                            Continue For
                        End If

                        outListGriderSpan.Add(gs)

                    Next
                Next
            End If
            Return outListGriderSpan

        End Function

        ''' <summary>
        ''' Two rounds. First, every size dimension that matches exactly one span sets that span's
        ''' size and is dropped; sized spans are skipped by later searches. Second, the remaining
        ''' dimensions are matched again, and SetBeamSituDimByListMx chooses among several
        ''' candidates.
        ''' </summary>
        Protected Sub CombineBeamSituDim(ByRef inBeamArray As BeamArray)
            Dim listBeamSituDim As List(Of BeamSituDim) = mDimArray.GetAllBeamSituDim

            Dim i As Integer = 0

            While i < listBeamSituDim.Count
                Dim gsIta As BeamSituDim = listBeamSituDim(i)
                Dim listGs As List(Of GriderSpan) = GetGriderSpansByInserct(gsIta, inBeamArray)
                If listGs.Count = 1 Then
                    listGs(0).SetSituSize(gsIta.Width, gsIta.Height)
                    ' Removing by value leaves i on the same slot, where the next dimension now
                    ' sits.
                    listBeamSituDim.Remove(gsIta)
                Else
                    i += 1
                End If

            End While

            For Each situDim As BeamSituDim In listBeamSituDim

                Dim listGs As List(Of GriderSpan) = GetGriderSpansByInserct(situDim, inBeamArray)
                If listGs.Count = 0 Then
                    Continue For
                ElseIf listGs.Count = 1 Then
                    listGs(0).SetSituSize(situDim.Width, situDim.Height)
                End If

                SetBeamSituDimByListMx(listGs, situDim)
            Next


        End Sub
        ''' <summary>
        ''' Prefers spans whose real width is within 2 of the dimension width, and uses all
        ''' candidates when none match. With one candidate it is sized directly; otherwise the span
        ''' closest to the first or last text centre gets the size. Matching spans are removed from
        ''' listBeam, so the caller's list changes.
        ''' </summary>
        Private Sub SetBeamSituDimByListMx(listBeam As List(Of GriderSpan), pBeamSituDim As BeamSituDim)
            Dim width As Double = pBeamSituDim.Width
            Dim innerBeam As New List(Of GriderSpan)
            Dim i As Integer = 0
            While i < listBeam.Count
                ' gs here is a width value, compared with the dimension width using tolerance 2.
                Dim gs As Double = listBeam.Item(i).RealWidth
                If Math.Abs(gs - width) < 2 Then
                    innerBeam.Add(listBeam(i))
                    listBeam.RemoveAt(i)
                Else
                    i += 1
                End If
            End While

            If innerBeam.Count = 0 Then
                innerBeam.AddRange(listBeam)
            End If

            If innerBeam.Count = 1 Then
                innerBeam(0).SetSituSize(pBeamSituDim.Width, pBeamSituDim.Height)
            Else

                Dim pt1 As MxDrawPoint = GraphicParameter.GetTextCenterPt(pBeamSituDim.GetText(0))
                Dim pt2 As MxDrawPoint = GraphicParameter.GetTextCenterPt(pBeamSituDim.GetText(pBeamSituDim.Count - 1))
                Dim tmpIndex As Integer = -1
                Dim tmpMin As Double = Double.MaxValue
                ' Each span's distance is the smaller of its distances to the first and last text
                ' centres. Example: span A at 150 and 400 scores 150, span B at 120 and 90 scores
                ' 90, so B wins.
                For i = 0 To innerBeam.Count - 1
                    Dim gs1 As MxDrawPoint = innerBeam(i).GetStartPt
                    Dim gs2 As MxDrawPoint = innerBeam(i).GetEndPt

                    Dim l1 As Double = GeometryMath.GetPointToLineDistance(pt1, gs1, gs2, True)
                    Dim l2 As Double = GeometryMath.GetPointToLineDistance(pt2, gs1, gs2, True)
                    If l1 > l2 Then
                        l1 = l2
                    End If

                    If tmpMin > l1 Then
                        tmpIndex = i
                        tmpMin = l1
                    End If
                Next


                innerBeam(tmpIndex).SetSituSize(pBeamSituDim.Width, pBeamSituDim.Height)
            End If
        End Sub
        ''' <summary>
        ''' Final grouping pass for everything still left, with every split group becoming beams. A
        ''' group with one dimension yields its single beam. Otherwise GroupID is raised and beams
        ''' come from true supports. If that gives fewer beams than the group has dimensions, the
        ''' result of GetBeamByFalseSupport replaces them.
        ''' </summary>
        Public Sub FuzzRecoBeam(ByRef reBeamCol As BeamArray, ByRef listGriderParagraph As List(Of GriderParagraph))

            Dim listNoSupportId As New List(Of Long)
            Dim i As Integer = 0
            While i < listGriderParagraph.Count
                Dim startGp As GriderParagraph = listGriderParagraph(i)
                If mIdSet.Contains(startGp.Id) Then
                    listGriderParagraph.RemoveAt(i)
                    Continue While
                End If

                Dim mGGP As GroupGriderParagraph = mBeamSpanArray.GroupGriderParagraphManager.GetGroupGriderParagraphById(startGp.Id)
                If mGGP Is Nothing Then
                    i += 1
                    Continue While
                End If
                Dim newCol As Collection = RowGriderParagraphSplitGroup(mGGP)

                For Each mGroupGriderParagraph As GroupGriderParagraph In newCol
                    If mGroupGriderParagraph.Count = 1 Then
                        If Not mGroupGriderParagraph.Item(0).BeamDim Is Nothing AndAlso mGroupGriderParagraph.Item(0).BeamDim.SpanNum = 1 Then
                            Dim mBeam As Beam = Beam.NewBeam(mGroupGriderParagraph.Item(0).BeamDim, mGroupGriderParagraph.Item(0))
                            mBeam.IsSupportBeam = True
                            reBeamCol.Add(mBeam)
                            mIdSet.Add(mGroupGriderParagraph.Item(0).Id)
                            mBeamSpanArray.GroupGriderParagraphManager.RemoveGriderParagraphById(mGroupGriderParagraph.Item(0).Id)

                            Continue For
                        End If
                    End If

                    Dim isS1S2 As Boolean = mGroupGriderParagraph.IsOnlyOneBeamDim()

                    Dim listBeam As List(Of Beam)
                    If isS1S2 Then
                        ' 此处要隔断梁的一包二或者一包三
                        Dim onlyBeam As Beam = mGroupGriderParagraph.GetOnlyFalseOneBeam()
                        listBeam = New List(Of Beam)(New Beam() {onlyBeam})
                    Else
                        GroupID += 1
                        ' 先取两端的数量大于的梁分组
                        listBeam = mGroupGriderParagraph.GetBeamByTureSupport()
                        ' Example: a group with 3 dimensions whose true supports give only 2 beams
                        ' falls back to the false-support result.
                        If mGroupGriderParagraph.GetBeamDimCount > listBeam.Count Then
                            ' 连接起来一个分组，找重复梁
                            listBeam = mGroupGriderParagraph.GetBeamByFalseSupport()
                        End If
                    End If

                    For Each pBeam As Beam In listBeam
                        If Not isS1S2 Then
                            ' Only beams from groups with more than one dimension get the shared
                            ' group number.
                            pBeam.MoreThenOneDimInGroupID = GroupID
                        End If

                        reBeamCol.Add(pBeam)
                    Next

                    Dim listId As List(Of Long) = mGroupGriderParagraph.GetAllParagraphId()
                    mBeamSpanArray.GroupGriderParagraphManager.RemoveGriderParagraphById(listId)
                    mIdSet.AddRange(listId)
                Next
                i += 1
            End While
        End Sub


        ''' <summary>
        ''' Within each name bucket, every beam whose SpanNum is not 1 is compared with later beams
        ''' of equal SpanNum and span count, and sizes are copied between them. Each beam is then
        ''' initialised with InitBeamDim and returned. Indexes start at 1: the loop covers 1 to
        ''' Count - 1 and the last beam is handled after it, so a one-beam bucket gets only that
        ''' final step.
        ''' </summary>
        Protected Function RecoOtherBeamDimByBeam(ByRef beamGroupCol As Collection) As List(Of Beam)
            Dim beamList As New List(Of Beam)
            For Each mCol As Collection In beamGroupCol
                For i As Integer = 1 To mCol.Count - 1
                    Dim curBeam As Beam = mCol.Item(i)

                    If curBeam.BeamDim.SpanNum <> 1 Then
                        For n As Integer = i + 1 To mCol.Count

                            Dim beamN As Beam = mCol.Item(n)
                            If curBeam.BeamDim.SpanNum <> beamN.BeamDim.SpanNum Then
                                Continue For
                            End If

                            If curBeam.Count <> beamN.Count Then
                                Continue For
                            End If

                            RecoOtherBeamDimByBeam(curBeam, beamN)

                        Next
                    End If
                    curBeam.InitBeamDim()
                    beamList.Add(curBeam)
                Next

                If mCol.Count >= 1 Then
                    Dim lastBeam As Beam = mCol.Item(mCol.Count)
                    lastBeam.InitBeamDim()
                    beamList.Add(lastBeam)
                End If
            Next

            Return beamList
        End Function

        ''' <summary>
        ''' Copies in-situ sizes between corresponding spans of two beams with the same span count,
        ''' filling only the side that lacks one. For beams at 0 or 180 degrees whose first
        ''' paragraphs lie within 200 of each other's line, spans are paired in reverse order;
        ''' otherwise they are paired index by index.
        ''' </summary>
        Private Sub RecoOtherBeamDimByBeam(ByRef beam1 As Beam, ByRef beam2 As Beam)
            Dim mAngle As Double = beam1.GetOrientation(True)
            ' The orientation is compared with 180 as same or opposite (tolerance 1), so both 0
            ' and 180 take this branch.
            If GeometryMath.IsSameOrInverseAngle(mAngle, 180, 1) Then
                Dim pGPs As GriderParagraph = beam1.Item(0).Item(0)
                Dim pGPe As GriderParagraph = beam2.Item(0).Item(0)

                Dim dist As Double = GeometryMath.GetPointToLineDistance(pGPe.EndPt, pGPs.StartPt, pGPs.EndPt, True)
                ' More than 200 between the two beams' lines pairs spans index by index; within
                ' 200 they are paired in reverse below.
                If dist > 200 Then
                    For i As Integer = 0 To beam1.Count - 1
                        Dim gs As GriderSpan = beam1.Item(i)
                        Dim gs2 As GriderSpan = beam2.Item(i)
                        If gs.HasSituDim AndAlso gs2.HasSituDim = False Then
                            gs2.SituWidth = gs.SituWidth
                            gs2.SituHeight = gs.SituHeight
                        ElseIf gs2.HasSituDim AndAlso gs.HasSituDim = False Then
                            gs.SituWidth = gs2.SituWidth
                            gs.SituHeight = gs2.SituHeight
                        End If
                    Next
                    Return
                End If

                For i As Integer = 0 To beam1.Count - 1
                    Dim gs As GriderSpan = beam1.Item(i)

                    ' Example with three spans: beam1 index 0 pairs with beam2 index 2, index 1
                    ' with 1, and index 2 with 0.
                    Dim gs2 As GriderSpan = beam2.Item(beam2.Count - 1 - i)
                    If gs.HasSituDim AndAlso gs2.HasSituDim = False Then
                        gs2.SituWidth = gs.SituWidth
                        gs2.SituHeight = gs.SituHeight
                    ElseIf gs2.HasSituDim AndAlso gs.HasSituDim = False Then
                        gs.SituWidth = gs2.SituWidth
                        gs.SituHeight = gs2.SituHeight
                    End If
                Next
            Else
                For i As Integer = 0 To beam1.Count - 1
                    Dim gs As GriderSpan = beam1.Item(i)
                    Dim gs2 As GriderSpan = beam2.Item(i)
                    If gs.HasSituDim AndAlso gs2.HasSituDim = False Then
                        gs2.SituWidth = gs.SituWidth
                        gs2.SituHeight = gs.SituHeight
                    ElseIf gs2.HasSituDim AndAlso gs.HasSituDim = False Then
                        gs.SituWidth = gs2.SituWidth
                        gs.SituHeight = gs2.SituHeight
                    End If
                Next
            End If
        End Sub


        ''' <summary>
        ''' 设置非地梁下层梁的翻边距离，再设置有4根实线内的获取可能地梁的另外直线段的范围，也不再限制宽度了，所以需要隔断4根实线小于500的间隔
        ''' </summary>
        ''' <param name="pBeam"></param>
        ''' <param name="breakListBeam"></param>
        ''' <remarks>包含挑檐</remarks>
        Private Sub SetOtherBeamSpanSupport(pBeam As Beam, ByRef breakListBeam As List(Of GriderSpan))
            ' Beams without a dimension are left alone.
            If pBeam.BeamDim Is Nothing Then
                Return
            End If

            Dim allGgp As List(Of GroupGriderParagraph) = mBeamSpanArray.GroupGriderParagraphManager.GetALLGroupGriderParagraph

            ' For each span, a band is laid along it, lengthened 200 beyond both ends and reaching
            ' half the real width plus outWidth to each side. Unsupported paragraphs of
            ' non-parallel groups crossing the band get this span as a support. The end lying in
            ' the band gets it; if neither end lies there but the paragraph crosses the span, the
            ' paragraph is split at the crossing.
            For i As Integer = 0 To pBeam.Count - 1

                Dim gs As GriderSpan = pBeam.Item(i)

                Dim startPt As MxDrawPoint = gs.GetStartPt
                Dim endPT As MxDrawPoint = gs.GetEndPt
                endPT = GeometryMath.GetExtendPoint(startPt, endPT, 200)
                startPt = GeometryMath.GetExtendPoint(endPT, startPt, 200)

                '计算BOX
                Dim bPs As MxDrawPoints = GeometryMath.GetLineBoundPoints(startPt, endPT, (gs.RealWidth + 1) / 2.0 + outWidth)    '按50的弯边做搜索区域
                Dim bPoly As MxDrawPolyline = PolylineUtil.NewPolyline(bPs)
                Dim forId As Long = gs.Id
                Dim oCx As New CxBox(bPs)
                For n As Integer = 0 To allGgp.Count - 1
                    Dim pGgp As GroupGriderParagraph = allGgp(n)

                    '生成一个box，判断是不是在box内
                    If Not pGgp.InsertctBox(oCx) Then
                        Continue For
                    End If
                    ' Groups parallel to the span cannot cross it and are skipped.
                    If GeometryMath.IsParallel(pGgp.Item(0).StartPt, pGgp.Item(0).EndPt, startPt, endPT) = True Then
                        Continue For
                    End If

                    For j As Integer = 0 To pGgp.Count - 1
                        Dim grd As GriderParagraph = pGgp.Item(j)
                        ' Only paragraphs with no support at either end are handled, so none
                        ' receives a second support here.
                        If Not grd.StartSupport.IsNothing OrElse Not grd.EndSupport.IsNothing Then
                            Continue For
                        End If
                        If PolylineUtil.IsEntityInserct(bPoly, grd.ToPolyline()) = False Then
                            Continue For
                        End If

                        Dim gs1 As MxDrawPoint = grd.StartPt
                        Dim gs2 As MxDrawPoint = grd.EndPt

                        Dim interPt As MxDrawPoint = GeometryMath.GetTwoLineIntersectPoint(startPt, endPT, gs1, gs2)

                        '此步是为了将错位的地梁加以修理
                        If interPt Is Nothing Then
                            '如果没有找到这个直线的话
                            Continue For
                        ElseIf PolylineUtil.IsPointInPolygon(grd.StartPt, bPoly) Then
                            ' The start end is checked first; when it lies in the band only the
                            ' start gets the span as support.
                            If grd.StartSupport.IsNothing Then
                                grd.StartSupport.AddSupport(New SupportBeam(gs))
                            End If
                        ElseIf PolylineUtil.IsPointInPolygon(grd.EndPt, bPoly) Then
                            If grd.EndSupport.IsNothing Then
                                grd.EndSupport.AddSupport(New SupportBeam(gs))
                            End If
                        Else
                            ' The paragraph is lengthened at both ends by half the span width plus
                            ' outWidth before the crossing test, so a paragraph stopping just
                            ' short of the span still counts as crossing.
                            Dim startPt2 As MxDrawPoint = GeometryMath.GetExtendPoint(grd.StartPt, grd.EndPt, (gs.RealWidth + 1) / 2.0 + outWidth)
                            Dim endPT2 As MxDrawPoint = GeometryMath.GetExtendPoint(grd.EndPt, grd.StartPt, (gs.RealWidth + 1) / 2.0 + outWidth)

                            If GeometryMath.IsTwoLineIntersect(startPt2, endPT2, startPt, endPT, False) Then

                                Dim interPtC As MxDrawPoint = GeometryMath.GetTwoLineIntersectPoint(startPt2, endPT2, startPt, endPT)
                                If interPtC Is Nothing Then
                                    Continue For
                                End If

                                ' The part from the crossing to the old end becomes a new
                                ' paragraph that keeps the old end support and starts on this
                                ' span. The original is cut back to the crossing, gets a new end
                                ' support on the span, and the new part is added to the same
                                ' group.
                                Dim newGg As New GriderParagraph(interPtC, grd.EndPt, grd.RealWidth, 0)
                                newGg.StartSupport.AddSupport(New SupportBeam(gs))
                                newGg.EndSupport = grd.EndSupport

                                Dim newS As New Support
                                newS.AddSupport(New SupportBeam(gs))
                                grd.EndSupport = newS
                                grd.EndPt = interPtC
                                pGgp.Add(newGg)
                            End If
                        End If
                    Next
                Next
            Next

        End Sub


        Protected Sub SetOtherBeamSpanSupport(inBeamCol As BeamArray, ByRef beamCol As Collection, ByRef breakListBeam As List(Of GriderSpan))
            ' In the condition below AndAlso binds tighter than OrElse, so it reads: the type
            ' differs from all three first texts, OrElse it equals the fourth text. Beams passing
            ' it set supports on crossing paragraphs and are kept in beamCol; the others are
            ' dissolved, and their paragraphs are returned to the manager.
            For Each curBeam As Beam In inBeamCol
                '这个还是有点用的把
                If curBeam.BeamDim.BeamType <> BaseText.GetTextById(16686) AndAlso curBeam.BeamDim.BeamType <> BaseText.GetTextById(16820) AndAlso
                    curBeam.BeamDim.BeamType <> BaseText.GetTextById(16696) OrElse curBeam.BeamDim.BeamType = BaseText.GetTextById(16840) Then
                    SetOtherBeamSpanSupport(curBeam, breakListBeam)
                    beamCol.Add(curBeam)
                Else
                    For i As Integer = 0 To curBeam.Count - 1

                        Dim mGS As GriderSpan = curBeam.Item(i)

                        For j As Integer = 0 To mGS.Count - 1
                            Dim mGP As GriderParagraph = mGS.Item(j)
                            ' Releasing the id and re-adding the paragraph undo its use, so later
                            ' passes can group it again.
                            mIdSet.Remove(mGP.Id)
                            mBeamSpanArray.GroupGriderParagraphManager.AddGriderParagraph(mGP)
                        Next
                    Next
                End If
            Next
            inBeamCol.MgrBox.ClearData()
        End Sub


#End Region

#Region "识别地梁尺寸"

        ''' <summary>
        ''' Takes every line from the dimension line index inside the given bounds and passes them,
        ''' with mIdSet, to GetDimFirstLineByText, which appends its picks to reList.
        ''' </summary>
        Private Sub GetDimFirstLineByText2(pText As MxDrawText, boundPs As MxDrawPoints, ByRef reList As List(Of CxLine))

            Dim newDimBox As New CxBox(boundPs)
            '获取包住text的box
            '1:返回数组
            Dim insertCollect As List(Of ApiObject) = mDimRecoLineArc.BoxLineArry.GetInsectBox(newDimBox.mMinPt, newDimBox.mMaxPt)

            '2:泛型返回数组，直线没有已识别的
            Dim newGroupLines As New List(Of CxLine)

            For Each mLine As CxLine In insertCollect
                newGroupLines.Add(mLine)
            Next
            GetDimFirstLineByText(newGroupLines, mIdSet, pText, boundPs, reList)
        End Sub
        ''' <summary>
        ''' Candidate first leader lines for a dimension text. The text's left and right areas,
        ''' widened by expendLen, are searched separately and both results go into one list.
        ''' RecoAllBeamDim then acts on its count: none, exactly one, or several.
        ''' </summary>
        Private Function GetDimLineByText2(ByRef pBeamDim As BeamDim, expendLen As Double) As List(Of CxLine)

            'boundPs：： 拓展文字的L
            Dim boundPs As MxDrawPoints = New MxDrawPointsClass()
            '获取文字的左右待判断的范围
            Dim boundPs2 As MxDrawPoints = New MxDrawPointsClass()
            '获取文字的左右待判断的范围
            GetTextFilterLeftRightPs(pBeamDim.EntityName, boundPs, boundPs2, expendLen)

            Dim listCx As New List(Of CxLine)

            GetDimFirstLineByText2(pBeamDim.EntityName, boundPs, listCx)
            GetDimFirstLineByText2(pBeamDim.EntityName, boundPs2, listCx)

            Return listCx
        End Function

        ''' <summary>
        ''' Returns every line with an end within 2 of aimPt and every arc with an end within 3,
        ''' from the dimension line and arc indexes. The curve that led to aimPt is included, which
        ''' is why callers need more than one result to continue.
        ''' </summary>
        Private Function GetDimSecondLineByPoint(aimPt As MxDrawPoint) As List(Of CxCurve)
            Dim mCurve As New List(Of CxCurve)
            Dim newDimBox As New CxBox(aimPt, 2)

            '1:返回数组
            Dim insertCollect As List(Of ApiObject) = mDimRecoLineArc.BoxLineArry.GetInsectBox(newDimBox.mMinPt, newDimBox.mMaxPt)
            For Each pCxLine As CxLine In insertCollect
                If pCxLine.StartPt.IsEqualTo(aimPt, 2) OrElse pCxLine.EndPt.IsEqualTo(aimPt, 2) Then
                    mCurve.Add(pCxLine)
                End If
            Next

            Dim i As Integer = 0
            While i < mDimRecoLineArc.BoxArcArry.Count
                Dim arcBox As BoxArc = mDimRecoLineArc.BoxArcArry.GetBox(i)
                If Not arcBox.IsContansPt(aimPt) Then
                    i += 1
                    Continue While
                End If

                For n As Integer = 0 To arcBox.Count - 1
                    Dim pArc As CxArc = arcBox.Item(n)
                    If pArc.GetStartPoint.IsEqualTo(aimPt, 3) OrElse pArc.GetEndPoint.IsEqualTo(aimPt, 3) Then
                        mCurve.Add(pArc)
                    End If
                Next
                i += 1
            End While
            Return mCurve
        End Function


        ''' <summary>
        ''' Grows a leader polyline from the first line in both directions by following curves that
        ''' share an end point, recording their ids. The result is rejected when curves were added
        ''' at both ends, and then all recorded ids, including the first line's, are removed from
        ''' mIdSet. A chain that closes on itself is also rejected. Otherwise it becomes the
        ''' dimension's EntiyPolyline.
        ''' </summary>
        Private Function RecoDimSecondLineByText2(ByRef pBeamDim As BeamDim, line As CxLine) As Boolean
            Dim listPt As New List(Of MxDrawPoint)
            listPt.Add(line.StartPt)
            listPt.Add(line.EndPt)

            Dim existIds As New List(Of Long)
            existIds.Add(line.Id)

            Dim isFindArc As Boolean = False
            Dim isFindArcEnd As Boolean = False
            Dim isFindTarget As Boolean
            Dim isBentAngle As Boolean = False
            ' listPt(0) is the current front point. Each curve found has its far end inserted at
            ' the front, so the points stay in path order.
            While True
                Dim startPt As MxDrawPoint = listPt(0)
                Dim radLines As List(Of CxCurve) = GetDimSecondLineByPoint(startPt)
                ' One curve or none at this point means only the curve just added touches it, so
                ' the front walk ends.
                If radLines Is Nothing OrElse radLines.Count <= 1 Then
                    Exit While
                End If
                isFindTarget = False
                For Each mCurve As CxCurve In radLines
                    If existIds.Contains(mCurve.Id) Then
                        Continue For
                    End If
                    '此处加入线行判断，要不要保持完整的弯折，目前的判断是直到小于300还继续搜，只要遇到弓型就判断他与相邻进行翻边，线与弓判断是否完整如下，不完整就停止，
                    '还需要加入判断，是在一个线的延长线上，才不算折弯梁，
                    '新加入线型与弓型弧型判断结果都加入的话，不完整就停止，折弯也停止,可参考弯梁路径

                    Dim mLine As CxCurve = mCurve
                    ' Arcs always continue the chain and set isBentAngle, after which straight
                    ' segments that overlap the previous one are no longer skipped.
                    If TypeOf mLine Is CxArc = False Then
                        'CxArc 不存在折弯
                        If isBentAngle = False Then
                            If GeometryMath.IsSegmentCoverSegment(mLine.GetStartPoint, mLine.GetEndPoint, startPt, listPt(1), False) Then
                                Continue For
                            End If
                            If GeometryMath.IsSegmentCoverSegment(startPt, listPt(1), mLine.GetStartPoint, mLine.GetEndPoint, False) Then
                                Continue For
                            End If
                        End If
                    Else
                        isBentAngle = True
                    End If

                    Dim entPt As MxDrawPoint = Nothing
                    ' The shared end is matched within 3 at the front, while the back walk below
                    ' uses 2.
                    If startPt.IsEqualTo(mLine.GetStartPoint, 3) Then
                        entPt = mLine.GetEndPoint
                    ElseIf startPt.IsEqualTo(mLine.GetEndPoint, 3) Then
                        entPt = mLine.GetStartPoint
                    Else
                        Continue For
                    End If
                    listPt.Insert(0, entPt)

                    mIdSet.Add(mCurve.Id)
                    existIds.Add(mCurve.Id)
                    isFindTarget = True
                    isFindArc = True

                    Exit For
                Next
                If isFindTarget = False Then
                    Exit While
                End If
            End While

            ' The flag is reset so the back walk starts with the overlap test active again.
            isBentAngle = False

            While True
                Dim startPt As MxDrawPoint = listPt(listPt.Count - 1)
                Dim radLines As List(Of CxCurve) = GetDimSecondLineByPoint(startPt)
                If radLines Is Nothing OrElse radLines.Count <= 1 Then
                    Exit While
                End If
                isFindTarget = False
                For Each mCurve As CxCurve In radLines
                    If existIds.Contains(mCurve.Id) Then
                        Continue For
                    End If
                    '此处加入线行判断，要不要保持完整的弯折，目前的判断是直到小于300还继续搜，只要遇到弓型就判断他与相邻进行翻边，线与弓判断是否完整如下，不完整就停止，
                    '还需要加入判断，是在一个线的延长线上，才不算折弯梁，
                    '新加入线型与弓型弧型判断结果都加入的话，不完整就停止，折弯也停止,可参考弯梁路径

                    Dim mLine As CxCurve = mCurve
                    If TypeOf mLine Is CxArc = False Then
                        'CxArc 不存在折弯
                        If isBentAngle = False Then
                            If GeometryMath.IsSegmentCoverSegment(mLine.GetStartPoint, mLine.GetEndPoint, startPt, listPt(listPt.Count - 2), False) Then
                                Continue For
                            End If
                            If GeometryMath.IsSegmentCoverSegment(startPt, listPt(listPt.Count - 2), mLine.GetStartPoint, mLine.GetEndPoint, False) Then
                                Continue For
                            End If
                            isBentAngle = False
                        End If
                    Else
                        isBentAngle = True
                    End If

                    Dim entPt As MxDrawPoint = Nothing
                    If startPt.IsEqualTo(mLine.GetStartPoint, 2) Then
                        entPt = mLine.GetEndPoint
                    ElseIf startPt.IsEqualTo(mLine.GetEndPoint, 2) Then
                        entPt = mLine.GetStartPoint
                    Else
                        Continue For
                    End If
                    listPt.Add(entPt)

                    mIdSet.Add(mCurve.Id)
                    existIds.Add(mCurve.Id)
                    isFindArcEnd = True
                    isFindTarget = True
                    Exit For
                Next
                If isFindTarget = False Then
                    Exit While
                End If
            End While

            Dim pline As MxDrawPolyline = PolylineUtil.NewPolyline(listPt.ToArray, False)
            ' When points were added at the front, the polyline is reversed so that they come
            ' last. GetBeamSpanByBeamDim and MappingSameBeamStuSize read the polyline's end as the
            ' leader tip.
            If listPt.Item(0).IsEqualTo(line.StartPt, 1) = False Then
                pline = PolylineUtil.Reverse(pline)
            End If

            ' Curves found at both ends make the chain ambiguous, so all ids taken here are
            ' released for use by other dimensions.
            If isFindArcEnd AndAlso isFindArc Then

                For Each mID As Long In existIds
                    mIdSet.Remove(mID)
                Next
                Return False
            End If

            ' A closed chain (ends within 2) is refused, and only an open one is stored as the
            ' leader.
            If PolylineUtil.IsClosed(pline, 2) = False Then
                pBeamDim.EntiyPolyline = pline
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' 以字为中心进行搜索
        ''' </summary>
        Protected Sub RecoAllBeamDim()
            ' Runs several rounds over the candidate dimensions. It first searches each text with
            ' expansion 200 for a single leader line, then resolves multi-candidate dims by the
            ' learned layer. A wider search with GetDimLineByText_RLExpendDist follows for dims
            ' still lacking a line, then another layer round at 5 percent, and finally the closest
            ' line among the candidates.
            If mBeamDimParam.StartBeamDims.Count = 0 Then
                Return
            End If

            For Each startDim As BeamDim In mBeamDimParam.StartBeamDims
                Dim reList As List(Of CxLine) = Nothing

                reList = GetDimLineByText2(startDim, 200)
                ' No candidate sends the dimension to the wider second round, and several
                ' candidates defer it to the layer and closest-line rounds.
                If reList.Count = 0 Then
                    mBeamDimParam.NoDimLineBeamDimCol.Add(startDim)
                ElseIf reList.Count = 1 Then
                    Dim pCxl As CxLine = reList.Item(0)
                    startDim.AddDimLines(pCxl)
                    mIdSet.Add(pCxl.Id)
                    If RecoDimSecondLineByText2(startDim, pCxl) Then
                        mBeamDimParam.AddBeamDim(startDim)
                        mBeamDimParam.LayerColor.AddLayerColor(pCxl.Layer(), pCxl.Color)
                    Else
                        mBeamDimParam.NoDimLineBeamDimCol.Add(startDim)
                    End If
                Else
                    ' The candidates are kept on the dimension for the later layer and
                    ' closest-line rounds.
                    startDim.DimFirstCxLines = reList
                    mBeamDimParam.NoRecoDimCol.Add(startDim)
                End If
            Next
            ' Uses the layer filter learned from dimensions resolved in the first round, with
            ' GetDimLineByLayer_MinPercentage as the threshold.
            GetDimLineBySameLayer2(mBeamDimParam, mBeamSpanArray.BeamRecoParam.GetDimLineByLayer_MinPercentage)

            ' NoDimLineBeamDimCol is indexed from 1, and i stays put after Remove, so the next
            ' entry is read from the same slot.
            Dim i As Integer = 1

            While i <= mBeamDimParam.NoDimLineBeamDimCol.Count
                Dim noLineDim As BeamDim = mBeamDimParam.NoDimLineBeamDimCol(i)

                '第二轮 从No DimFirstLine List选取BeamDim
                Dim listLines As List(Of CxLine) = Nothing
                listLines = GetDimLineByText2(noLineDim, mBeamSpanArray.BeamRecoParam.GetDimLineByText_RLExpendDist)
                If listLines.Count = 0 Then
                    i += 1
                ElseIf listLines.Count = 1 Then
                    Dim pCxl As CxLine = listLines.Item(0)
                    noLineDim.AddDimLines(pCxl)
                    mIdSet.Add(pCxl.Id)
                    If RecoDimSecondLineByText2(noLineDim, pCxl) Then
                        mBeamDimParam.AddBeamDim(noLineDim)
                        mBeamDimParam.LayerColor.AddLayerColor(pCxl.Layer(), pCxl.Color)
                        mBeamDimParam.NoDimLineBeamDimCol.Remove(i)
                    Else
                        i += 1
                    End If
                Else
                    noLineDim.DimFirstCxLines = listLines
                    mBeamDimParam.NoRecoDimCol.Add(noLineDim)
                    mBeamDimParam.NoDimLineBeamDimCol.Remove(i)
                End If
            End While

            ' Second layer round with a fixed 5 percent threshold, after the wider search may have
            ' added layers to the filter.
            GetDimLineBySameLayer2(mBeamDimParam, 5 / 100)

            GetCloseDimLine2(mBeamDimParam)

            ' Size dimensions built from the collected data are added to mDimArray, whose bounding
            ' data is then initialised for the box queries used by later matching.
            Dim newCol As Collection = GetSizeDimCol(mBeamDimParam, mDimArray)
            For Each sizeDim As BeamDim In newCol
                mDimArray.AddBeamDim(sizeDim)
            Next

            mDimArray.InitMaxBeamDimBouding()

        End Sub

        ''' <summary>
        ''' Looks for an unused text at the same or opposite rotation (tolerance 1 degree) in a thin
        ''' strip. The strip is offset from pEnt's centre line by one text height, in the direction
        ''' of pEnt's rotation plus ang. Only the first qualifying text is returned, or Nothing when
        ''' there is none.
        ''' </summary>
        Private Function GetDimOtherText(pEnt As MxDrawText, ang As Double) As MxDrawText
            Dim txtLine As MxDrawLine = GraphicParameter.GetTextCenterLine(pEnt)
            Dim startPt As MxDrawPoint = GeometryMath.GetExtendPoint(txtLine.StartPoint,
                                                        GeometryMath.AddRadian(pEnt.Rotation, ang),
                                                        pEnt.Height)
            Dim endPt As MxDrawPoint = GeometryMath.GetExtendPoint(txtLine.EndPoint,
                                                        GeometryMath.AddRadian(pEnt.Rotation, ang),
                                                        pEnt.Height)

            Dim bPs As MxDrawPoints = GeometryMath.GetLineBoundPoints(startPt, endPt, 2)
            ' 测试另一边是否存在文字
            '获取字的Ps
            Dim mEnts As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfPs(bPs, "", BaseText.GetTextById(6618), True, False)

            If mEnts Is Nothing Then
                Return Nothing
            End If
            Dim mList As New List(Of MxDrawText)

            Dim sAng As Double = GeometryMath.RadianToAngle(pEnt.Rotation)
            For Each mEnt As MxDrawText In mEnts

                ' Used texts are skipped, and the loop stops at the first text that passes the
                ' rotation test.
                If mIdSet.Contains(mEnt.ObjectID) Then
                    Continue For
                End If
                If Not GeometryMath.IsSameOrInverseAngle(sAng, GeometryMath.RadianToAngle(mEnt.Rotation), 1) Then
                    Continue For
                End If
                mList.Add(mEnt)
                Exit For
            Next

            If mList.Count = 0 Then
                Return Nothing
            End If

            Return mList(0)

        End Function
        ''' <summary>
        ''' Last round for dimensions with several candidate lines: unused candidates are reduced to
        ''' the closest one with GetCloseCurve2. On a hit the chain is traced, and the dimension
        ''' moves to the recognized list or back to the no-line list. Every iteration removes item
        ''' i, so i is never advanced.
        ''' </summary>
        Private Sub GetCloseDimLine2(inParam As DorroVio.BaseBeam.BeamDimParam)

            Dim i As Integer = 1
            While i <= inParam.NoRecoDimCol.Count
                Dim mFgs As BeamDim = inParam.NoRecoDimCol(i)

                Dim listCx As New List(Of CxLine)
                For Each mLine As CxLine In mFgs.DimFirstCxLines
                    If mIdSet.Contains(mLine.Id) Then
                        Continue For
                    End If

                    listCx.Add(mLine)
                Next

                Dim firstCx As CxLine = GetCloseCurve2(listCx, mFgs.EntityName)

                If firstCx Is Nothing Then
                    inParam.NoRecoDimCol.Remove(i)
                Else
                    mFgs.AddDimLines(firstCx)
                    mIdSet.Add(firstCx.Id)
                    If RecoDimSecondLineByText2(mFgs, firstCx) Then
                        inParam.AddBeamDim(mFgs)
                    Else
                        inParam.NoDimLineBeamDimCol.Add(mFgs)
                    End If
                    inParam.LayerColor.AddLayerColor(firstCx.Layer(), firstCx.Color)
                    inParam.NoRecoDimCol.Remove(i)
                End If


            End While

        End Sub
        ''' <summary>
        ''' Resolves multi-candidate dimensions using the layer filter learned so far. Unused
        ''' candidates whose layer passes IsContainsLayer with PCT are kept, and a dimension is
        ''' decided only when exactly one remains. Nothing happens until a layer has been learned.
        ''' </summary>
        Private Sub GetDimLineBySameLayer2(ByRef param As DorroVio.BaseBeam.BeamDimParam, PCT As Double)
            If param.LayerColor.GetLayer Is Nothing Then
                Return
            End If

            Dim i As Integer = 1
            While i <= param.NoRecoDimCol.Count
                Dim mFgs As BeamDim = param.NoRecoDimCol(i)

                Dim listCx As New List(Of CxLine)
                For Each mLine As CxLine In mFgs.DimFirstCxLines
                    If mIdSet.Contains(mLine.Id) Then
                        Continue For
                    End If

                    If Not param.LayerColor.IsContainsLayer(mLine.Layer, PCT) Then
                        Continue For
                    End If

                    listCx.Add(mLine)
                Next

                ' Zero or several matching lines leave the dimension in NoRecoDimCol for a later
                ' round.
                If listCx.Count <> 1 Then
                    i += 1
                    Continue While
                End If
                Dim firstCx As CxLine = GetCloseCurve2(listCx, mFgs.EntityName)

                If firstCx Is Nothing Then
                    param.NoRecoDimCol.Remove(i)
                Else
                    mFgs.AddDimLines(firstCx)
                    mIdSet.Add(firstCx.Id)
                    If RecoDimSecondLineByText2(mFgs, firstCx) Then
                        param.AddBeamDim(mFgs)
                    Else
                        param.NoDimLineBeamDimCol.Add(mFgs)
                    End If
                    param.LayerColor.AddLayerColor(firstCx.Layer(), firstCx.Color)
                    param.NoRecoDimCol.Remove(i)
                End If
            End While


        End Sub
#End Region

#Region "地梁距标注线之间的距离为小于190的"


        ''' <summary>
        ''' Sorts drawing texts, with MText exploded into single texts. Texts accepted by
        ''' mFilterClass become beam-name dimensions through GetDimetionText, and texts matching the
        ''' size pattern are collected. Each size text that mSameTextEntityCalss accepts is combined
        ''' with nearby texts into an in-situ dimension, which is kept only when width and height
        ''' both lie in 100..2000.
        ''' </summary>
        Protected Sub RecoBeamDimetion(list As List(Of MxDrawEntity))
            If list Is Nothing Then
                Return
            End If
            Dim listSizeText As New List(Of MxDrawText)

            For Each ent As MxDrawEntity In list
                ' Entities whose ids are already in mIdSet were consumed by earlier recognition
                ' and are skipped.
                If mIdSet.Contains(ent.ObjectID) Then
                    Continue For
                End If

                If TypeOf ent Is MxDrawText Then
                    Dim mText As MxDrawText = ent
                    If mFilterClass.Contains(mText.TextString()) Then
                        GetDimetionText(ent)
                    ElseIf RegexClass.IsMappingSize(mText.TextString) Then
                        listSizeText.Add(mText)
                    End If
                ElseIf TypeOf ent Is MxDrawMText Then
                    ' MText is exploded into its parts, and only the single-line texts among them
                    ' are examined.
                    Dim listEnt As List(Of MxDrawEntity) = GraphicParameter.ExplodeEntity(PubModule.m_DbM.CptCadObj, ent, True)

                    For Each lent As MxDrawEntity In listEnt
                        If TypeOf lent Is MxDrawText = False Then
                            Continue For
                        End If

                        Dim mText As MxDrawText = lent
                        If mFilterClass.Contains(mText.TextString()) Then
                            GetDimetionText(mText)
                        ElseIf RegexClass.IsMappingSize(mText.TextString) Then
                            listSizeText.Add(mText)
                        End If
                    Next

                End If
            Next

            For Each text As MxDrawText In listSizeText
                ' Only texts that AddText accepts are turned into in-situ dimensions.
                If Not mSameTextEntityCalss.AddText(text) Then
                    Continue For
                Else
                    ' Builds the dimension from this text plus its neighbouring texts, marking all
                    ' of them in mIdSet.
                    Dim mSituDim As BeamSituDim = GetBeamSituDimBySizeDim(text, mIdSet)

                    ' Example: a dimension with height 2500 or width 50 is dropped, while one with
                    ' 300 and 600 is kept.
                    If mSituDim.Height < 100 OrElse mSituDim.Height > 2000 Then
                        Continue For
                    End If

                    If mSituDim.Width < 100 OrElse mSituDim.Width > 2000 Then
                        Continue For
                    End If

                    mDimArray.AddSituDim(mSituDim)
                End If
            Next

            mDimArray.InitMaxSituDimBouding

        End Sub

        Public Function GetBeamSituDimBySizeDim(pEnt As MxDrawText, mIdSet As CXObjIdSet) As BeamSituDim
            Dim outList As New BeamSituDim(pEnt)
            ' The starting text is marked used at once, so GetDimOtherText does not return it as
            ' its own neighbour.
            mIdSet.Add(pEnt.ObjectID)

            Dim cText As CxText = CxText.Create(pEnt)
            Dim oList As New List(Of CxText)
            oList.Add(cText)
            Dim textList As List(Of CxText) = GetDimOtherText(cText, mIdSet)
            ' No neighbouring text means the dimension consists of this text alone.
            If textList Is Nothing Then
                Return outList
            End If

            ' Example: a text rotated 0 is first walked in the 90 direction, and after subtracting
            ' 180, in the -90 direction.
            Dim sAngel As Double = GeometryMath.RadianToAngle(pEnt.Rotation) + 90
            While True
                ' Each step searches relative to the last text found, so the walk moves one text
                ' at a time away from the start; it ends when GetDimOtherText1 finds nothing.
                Dim opText As CxText = GetDimOtherText1(oList(oList.Count - 1), textList, sAngel)
                '此处只是为了排除文字没有上浮排除不是同一个标注的
                If opText Is Nothing Then
                    Exit While
                Else
                    outList.AddText(opText.GetTextEntity)
                    mIdSet.Add(opText.Id)
                    oList.Add(opText)
                End If
            End While

            oList.Clear()
            oList.Add(cText)
            ' oList restarts from the first text, and the direction is reversed for the walk to
            ' the other side.
            sAngel -= 180

            While True
                Dim opText As CxText = GetDimOtherText1(oList(oList.Count - 1), textList, sAngel)
                '此处只是为了排除文字没有上浮排除不是同一个标注的
                If opText Is Nothing Then
                    Exit While
                Else
                    outList.AddText(opText.GetTextEntity)
                    mIdSet.Add(opText.Id)
                    oList.Add(opText)
                End If
            End While
            Return outList

        End Function

        Public Shared Function GetDimOtherText(pEnt As CxText, mIdSet As CXObjIdSet) As List(Of CxText)
            Dim txtLine As MxDrawLine = pEnt.GetCenterLine
            Dim centerPt As MxDrawPoint = pEnt.GetCenterPt
            ' The strip runs perpendicular to the text rotation through its centre, reaching four
            ' text heights each way. Example: height 250 reaches 1000 on each side.
            Dim bPs As MxDrawPoint() = GeometryMath.GetPedalLine(centerPt, pEnt.Rotation, pEnt.Height * 4, pEnt.Height * 4)
            Dim bsPt As MxDrawPoints = GeometryMath.GetLineBoundPoints(bPs(0), bPs(1), 2)
            ' 测试另一边是否存在文字
            '获取字的Ps

            Dim mEnts As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfPs(bsPt, "", BaseText.GetTextById(6618), True, False)
            If mEnts Is Nothing Then
                Return Nothing
            End If
            Dim mList As New List(Of CxText)

            Dim sAng As Double = GeometryMath.RadianToAngle(pEnt.Rotation)
            For Each mEnt As MxDrawText In mEnts
                If mIdSet.Contains(mEnt.ObjectID) Then
                    Continue For
                End If

                If Not GeometryMath.IsSameOrInverseAngle(sAng, GeometryMath.RadianToAngle(mEnt.Rotation), 1) Then
                    Continue For
                End If
                mList.Add(CxText.Create(mEnt))

            Next



            If mList.Count = 0 Then
                Return Nothing
            End If

            Return mList
        End Function
        ''' <summary>
        ''' Parses a name dimension. On success it becomes a start candidate for RecoAllBeamDim, and
        ''' a positive width is added to WidthArray, which CreateBeamSpan checks pair widths
        ''' against.
        ''' </summary>
        Private Function GetDimetionText(pText As MxDrawText) As Boolean

            Dim bDim As BeamDim = GetDimText(pText, mFilterClass, mSameTextEntityCalss)
            If bDim Is Nothing Then
                Return False
            End If

            mBeamDimParam.AddStartBeamDim(bDim)

            If bDim.Width > 0 Then
                mDimArray.WidthArray.Add(bDim.Width)
            End If

            Return True
        End Function


#End Region

#Region "标注与路径相匹配"


        ''' <summary>
        ''' Attaches dimensions to spans in rounds from strict to loose. Texts without a leader are
        ''' matched to nearby parallel spans, leader ends are tested first with expansion 2 and then
        ''' with DimLineToSpan_MaxDist, then a fuzzy match runs. A second text round takes the
        ''' nearest span. A fresh GroupGriderParagraphManager is then filled with every span.
        ''' </summary>
        Protected Sub MappingBeamSpanDim()

            '首先路径不与图层段相匹配，获取所有不与图层段相匹配的路径
            GetNoDimLineBeamSpanDim()

            '可能存在看不到的标注线，从线往外拓展标注文字
            '文字向内拓展后可能存在配不到的情况
            GetBeamDimBy1DimTo1Span(True, 2)
            ' Tight leader matches are made first, so looser ones cannot claim spans that a
            ' precise leader points to.
            GetBeamDimBy1DimTo1Span(True, mBeamSpanArray.BeamRecoParam.DimLineToSpan_MaxDist)

            GetBeamDimByFuzz(mBeamSpanArray.BeamRecoParam.DimLineToSpan_MaxDist)

            '获取所有标注与路径相匹配的dim
            GetNoDimLineBeamSpanDim(True)


            DoubleProgress.SetProgressCPT(BaseText.GetTextById(31240), DoubleProgress.GetCurProgressCPT)
            ' Replacing the manager discards any earlier grouping state; every later grouping pass
            ' reads this one.
            mBeamSpanArray.GroupGriderParagraphManager = New GroupGriderParagraphManager(mBeamSpanArray.LayerColor, mMinPt, mMaxPt)

            For Each spanBox As BoxBeamSpan In mBeamSpanArray.BoxBeamSpans
                For i As Integer = 0 To spanBox.Count - 1
                    Dim curSpan As BeamSpan = spanBox.Item(i)
                    If Not curSpan.BeamDim Is Nothing Then
                        ' The texts of a dimension attached to a span are tagged as a group with
                        ' SetTagged.
                        GraphicFilterTagged.SetTagged(PubModule.m_DbM.CptCadObj, BaseText.GetTextById(5230), ETaggedType.Group, curSpan.BeamDim.TextIds)
                    End If

                    mBeamSpanArray.GroupGriderParagraphManager.AddBeamSpan(curSpan)
                Next
            Next
            mBeamSpanArray.GroupGriderParagraphManager.InitMaxBouding()
        End Sub
        ''' <summary>
        ''' For dimension texts without a leader, finds still-open spans nearly parallel to the text
        ''' (tolerance 1/20), under its midpoint, and within NodimlineDimToBeamMaxDist plus half the
        ''' span width. A single hit gets the dimension; in the second round several hits are
        ''' settled by the nearest span line. A span that already has a dimension is left alone.
        ''' </summary>
        Private Sub GetNoDimLineBeamSpanDim(Optional IsSecondTime As Boolean = False)
            Dim mCollection As New Collection


            Dim i As Integer = 1
            If mBeamSpanArray.Count = 0 Then
                Return
            End If
            While i <= mBeamDimParam.NoDimLineBeamDimCol.Count
                Dim mFgs As BeamDim = mBeamDimParam.NoDimLineBeamDimCol(i)

                '将mFgs 匹配到box中包含的线中
                '将包含mFgs的包裹点加宽获取这个box
                Dim bsPs As MxDrawPoint = Nothing
                Dim bePs As MxDrawPoint = Nothing

                mFgs.EntityName.GetBoundingBox(bsPs, bePs)
                ' The text box is grown by 600 so the box tests can cheaply exclude far spans
                ' before the exact checks.
                GeometryMath.ScaleBoudingBox(bsPs, bePs, 600)

                '获取box的拓展
                Dim txtLine As MxDrawLine = GraphicParameter.GetTextCenterLine(mFgs.EntityName)
                Dim midPt As MxDrawPoint = GeometryMath.GetCenterPoint(txtLine.StartPoint, txtLine.EndPoint)

                Dim listSpans As New List(Of Integer())
                For A As Integer = 0 To mBeamSpanArray.BoxBeamSpans.Count - 1
                    Dim boxBs As BoxBeamSpan = mBeamSpanArray.BoxBeamSpans(A)

                    If Not boxBs.InsertctBox(bsPs, bePs) Then
                        Continue For
                    End If

                    For B As Integer = 0 To boxBs.Count - 1
                        Dim tmBeamSpan As BeamSpan = boxBs.Item(B)

                        ' Spans with TaggedSeek False were matched in an earlier round and are
                        ' skipped.
                        If tmBeamSpan.TaggedSeek = False Then
                            Continue For
                        End If

                        '此处将与其平行的边<=3000的所有弓型
                        If Not tmBeamSpan.CxBox.InsertctBox(bsPs, bePs) Then
                            Continue For
                        End If
                        Dim mCxLine As CxLine = tmBeamSpan.ToLine

                        '不平行的非同层不相交的
                        If GeometryMath.IsParallel(mCxLine.StartPt, mCxLine.EndPt, txtLine.StartPoint, txtLine.EndPoint, 1 / 20.0) = False Then
                            Continue For
                        End If

                        If Not GeometryMath.IsPointProjectOnSegment(midPt, mCxLine.StartPt, mCxLine.EndPt) Then
                            Continue For
                        End If
                        Dim dist As Double = GeometryMath.GetPointToLineDistance(midPt, mCxLine.StartPt, mCxLine.EndPt)
                        ' Example: with a maximum of 300 and a span width of 400, the text
                        ' midpoint must be closer than 500 to the span line.
                        If mBeamSpanArray.BeamRecoParam.NodimlineDimToBeamMaxDist + tmBeamSpan.GetRealWidth / 2 > dist Then
                            '先找出离的最近的梁
                            listSpans.Add(New Integer() {A, B})
                        End If
                    Next
                Next
                If listSpans.Count = 1 Then
                    Dim mSpan As BeamSpan = mBeamSpanArray.BoxBeamSpans(listSpans.First.First).
                        Item(listSpans.First.Last)

                    ' When the single hit already has a dimension, nothing is assigned and i
                    ' advances past this entry.
                    If mSpan.BeamDim Is Nothing Then
                        mSpan.BeamDim = mFgs
                        mSpan.TaggedSeek = False
                        mBeamDimParam.NoDimLineBeamDimCol.Remove(i)
                        Continue While
                    End If
                Else
                    ' Only the second round settles several hits, picking the span whose line is
                    ' nearest the text midpoint.
                    If IsSecondTime AndAlso listSpans.Count > 1 Then
                        Dim tmpMinDist As Double = Double.MaxValue
                        Dim tmpInts As Integer() = New Integer(1) {}
                        For Each ints() As Integer In listSpans
                            Dim tmpSpan As BeamSpan = mBeamSpanArray.BoxBeamSpans(ints.First).
                        Item(ints.Last)
                            Dim tmpLine As MxDrawLine = tmpSpan.ToLine
                            Dim l As Double = GeometryMath.GetPointToLineDistance(midPt, tmpLine.StartPoint, tmpLine.EndPoint)

                            If l < tmpMinDist Then
                                tmpMinDist = l
                                tmpInts = ints
                            End If
                        Next

                        Dim mSpan As BeamSpan = mBeamSpanArray.BoxBeamSpans(tmpInts.First).
                        Item(tmpInts.Last)

                        If mSpan.BeamDim Is Nothing Then
                            mSpan.BeamDim = mFgs
                            mSpan.TaggedSeek = False
                            mBeamDimParam.NoDimLineBeamDimCol.Remove(i)
                            Continue While
                        End If
                    End If
                End If
                i += 1

            End While

        End Sub
        '根据标注找到正交得最短路径，地梁长，对外翻边300
        Private Sub GetBeamDimBy1DimTo1Span(isVertical As Boolean, expendLen As Double)

            ' For each dimension with a leader, the spans hit by a leader end are collected, and a
            ' single hit is assigned at once. With several, spans perpendicular to the leader's
            ' last segment (tolerance 0.5) are kept when isVertical is set; with isVertical False
            ' all are dropped. Assigned dims are removed from their box.
            For Each boxbd As BoxItemArray(Of BeamDim) In mDimArray.BoxBeamDims
                Dim i As Integer = 0

                While i < boxbd.Count
                    Dim pBeamDim As BeamDim = boxbd.Item(i)
                    Dim listBs As List(Of BeamSpan) = GetBeamSpanByBeamDim(pBeamDim, expendLen)

                    If listBs.Count = 0 Then
                        i += 1
                        Continue While
                    End If

                    If listBs.Count = 1 Then
                        Dim targetBeamSpan As BeamSpan = listBs(0)

                        targetBeamSpan.BeamDim = pBeamDim
                        targetBeamSpan.TaggedSeek = False
                        boxbd.Remove(i)

                        Continue While
                    End If
                    ' Angle of the leader's last segment; a matching span runs perpendicular to
                    ' it.
                    Dim dimAngle As Double = pBeamDim.GetDimLineEndLine.Angle
                    Dim index As Integer = 0

                    While index < listBs.Count
                        Dim poleSpan As BeamSpan = listBs(index)
                        If isVertical = False Then
                            listBs.RemoveAt(index)
                            Continue While
                        End If

                        ' Example: a leader at 90 keeps a span at 0 and removes one at 45.
                        If Not GeometryMath.IsTwoAngleVerticle(dimAngle, poleSpan.Angle, 0.5) Then
                            listBs.RemoveAt(index)
                            Continue While
                        End If

                        index += 1
                    End While

                    If listBs.Count = 1 Then
                        Dim targetBeamSpan As BeamSpan = listBs(0)

                        targetBeamSpan.BeamDim = pBeamDim
                        targetBeamSpan.TaggedSeek = False
                        boxbd.Remove(i)
                    Else
                        i += 1
                    End If

                End While
            Next
        End Sub

        '模糊识别路径与标注相匹配的梁
        Private Sub GetBeamDimByFuzz(expendLen As Double)

            ' Assigns each leader dimension to the first span found, whatever the candidate count.
            ' When WhetherSpanInserct reports a pair of candidate outlines that do not intersect,
            ' the chosen span and all other candidates are flagged DimNotSure.
            For Each boxbd As BoxItemArray(Of BeamDim) In mDimArray.BoxBeamDims
                Dim i As Integer = 0

                While i < boxbd.Count
                    Dim pBeamDim As BeamDim = boxbd.Item(i)
                    Dim listBs As List(Of BeamSpan) = GetBeamSpanByBeamDim(pBeamDim, expendLen)

                    If listBs.Count = 0 Then
                        i += 1
                        Continue While
                    End If
                    Dim isInserctBeamSpan As Boolean = False
                    If listBs.Count > 0 Then

                        isInserctBeamSpan = WhetherSpanInserct(listBs)

                        ' The first candidate in search order is chosen, with no distance ranking
                        ' in this pass.
                        Dim targetBeamSpan As BeamSpan = listBs(0)
                        listBs.RemoveAt(0)

                        If isInserctBeamSpan = True Then
                            targetBeamSpan.DimNotSure = True
                        End If
                        targetBeamSpan.BeamDim = pBeamDim
                        targetBeamSpan.TaggedSeek = False
                        boxbd.Remove(i)
                    End If

                    If isInserctBeamSpan Then
                        For Each mBeamSpan As BeamSpan In listBs
                            mBeamSpan.DimNotSure = True
                        Next
                    End If

                End While
            Next
        End Sub


        ''' <summary>
        ''' Returns True as soon as some pair of span outlines does not intersect. It returns False
        ''' for zero or one span, or when every pair intersects.
        ''' </summary>
        Private Function WhetherSpanInserct(list As List(Of BeamSpan)) As Boolean
            If list.Count <= 1 Then
                Return False
            End If

            For i As Integer = 0 To list.Count - 2
                Dim firstSpan As BeamSpan = list(i)
                For j As Integer = i + 1 To list.Count - 1
                    Dim nbeamSpan As BeamSpan = list(j)
                    Dim outPt As MxDrawPoints = Nothing
                    Dim mPoly As MxDrawPolyline = firstSpan.ToPolyline(0, 0)
                    Dim mPoly2 As MxDrawPolyline = nbeamSpan.ToPolyline(0, 0)
                    If Not GeometryMath.IsEntityInserct(mPoly, mPoly2, Nothing, outPt) Then
                        Return True
                    End If
                Next
            Next

            Return False
        End Function


        Private Function GetBeamSpanByBeamDim(pDim As BeamDim, expendLen As Double) As List(Of BeamSpan)
            '从尺寸标注线的一端开始判断，只要 1满足最短路径2满足梁的宽度3确定了他是梁
            Dim ps As MxDrawPoint = pDim.EntiyPolyline.GetStartPoint
            Dim pe As MxDrawPoint = pDim.EntiyPolyline.GetEndPoint
            ' Direction of the leader's last segment, from its last two vertices; spans parallel
            ' to it are skipped.
            Dim angParaDim As Double = GeometryMath.GetLineAngle(pDim.EntiyPolyline.GetPointAt(pDim.EntiyPolyline.NumVerts - 2),
                                                                 pDim.EntiyPolyline.GetPointAt(pDim.EntiyPolyline.NumVerts - 1))
            Dim dimBox As CxBox = pDim.CxBox

            Dim outList As New List(Of BeamSpan)
            Dim isReversed As Boolean = False

            For Each boxbs As BoxBeamSpan In mBeamSpanArray.BoxBeamSpans

                If Not boxbs.InsertctBox(dimBox) Then
                    Continue For
                End If

                For i As Integer = 0 To boxbs.Count - 1
                    Dim mBeamSpan As BeamSpan = boxbs.Item(i)

                    If Not mBeamSpan.BeamDim Is Nothing Then
                        Continue For
                    End If
                    If Not mBeamSpan.CxBox.InsertctBox(dimBox) Then
                        Continue For
                    End If

                    If GeometryMath.IsSameOrInverseAngle(angParaDim, mBeamSpan.Angle) Then
                        Continue For
                    End If

                    ' The span outline at zero offset is grown by expendLen to give the region a
                    ' leader end must fall in.
                    Dim pParaBs As MxDrawPolyline = PolylineUtil.ScalePolyline(mBeamSpan.ToPolyline(0, 0), expendLen)

                    '地梁应该是端部最外面的二根
                    If PolylineUtil.IsPointInPolygon2(ps, pParaBs) Then
                        ' isReversed makes sure the leader is reversed at most once, even when its
                        ' start lies in several spans, so its end then points at a span.
                        If Not isReversed Then
                            pDim.EntiyPolyline = PolylineUtil.Reverse(pDim.EntiyPolyline)
                            isReversed = True
                        End If
                        outList.Add(mBeamSpan)
                    ElseIf PolylineUtil.IsPointInPolygon2(pe, pParaBs) Then
                        outList.Add(mBeamSpan)
                    End If

                Next
            Next

            Return outList
        End Function

#End Region


#Region "弯梁"

        Private Function GetArcGroup(listPg As List(Of GriderParagraph)) As Collection
            Dim mCol As Collection = New Collection
            While listPg.Count > 0
                Dim pgGp As New GroupGriderParagraph
                Dim GriderPg As GriderParagraph = listPg(0)
                pgGp.AddArc(GriderPg)
                listPg.RemoveAt(0)
                Dim i As Integer = 0
                While i < listPg.Count
                    Dim targetGpg As GriderParagraph = listPg(i)
                    ' Only consecutive paragraphs of equal width (within 1) are grouped. Example:
                    ' widths 300, 300.5, 400, 300 give the groups {300, 300.5}, {400} and {300}.
                    If Math.Abs(targetGpg.RealWidth - GriderPg.RealWidth) > 1 Then
                        Exit While
                    End If

                    pgGp.AddArc(targetGpg)
                    listPg.RemoveAt(i)
                End While

                mCol.Add(pgGp)
            End While
            Return mCol
        End Function
        ''' <summary>
        ''' Pairs arcs whose radii differ by 100 to 600 and which overlap according to
        ''' IsArcGriderParagraph. Each pair becomes one paragraph along their centre arc, using the
        ''' radius difference as width and the first arc's bulge. Pairing is greedy like the line
        ''' pairing, and unpaired arcs stay in listArc.
        ''' </summary>
        Private Function GetArcListGriderParagraph(listArc As List(Of CxArc)) As List(Of GriderParagraph)
            Dim outGriderPgs As New List(Of GriderParagraph)
            Dim i As Integer = 0
            While i < listArc.Count
                Dim mArc As CxArc = listArc(i)
                Dim j As Integer = i + 1
                Dim isFindArc As Boolean = False
                While j < listArc.Count
                    Dim tagArc As CxArc = listArc(j)

                    ' Example: radii 5000 and 5300 give a width of 300 and are tested further,
                    ' while 5000 with 5050 (50) or 5000 with 5800 (800) are skipped.
                    Dim al As Double = Math.Abs(mArc.Radius - tagArc.Radius)

                    '小于100暂认为不是平行的弧梁，其另外一个问题是这个如果可以归为弯梁的话。
                    If (al < 100) OrElse (al > 600) Then
                        j += 1
                        Continue While
                    End If
                    If IsArcGriderParagraph(mArc, tagArc) Then

                        Dim linkArc As CxArc = FMMath.GetParallelCenterArc(mArc, tagArc)
                        Dim bugle As Double = PolylineUtil.GetBulge(mArc.StartAngle, mArc.EndAngle)
                        outGriderPgs.Add(New GriderParagraph(linkArc.GetStartPoint,
                                                             linkArc.GetEndPoint,
                                                             CInt(al),
                                                             bugle
                                                             ))

                        ' j is removed before i because j > i; removing i first would shift the
                        ' partner arc.
                        listArc.RemoveAt(j)
                        listArc.RemoveAt(i)

                        isFindArc = True

                        Exit While
                    Else
                        j += 1
                        Continue While
                    End If
                End While

                If isFindArc = False Then
                    i += 1

                End If

            End While

            Return outGriderPgs
        End Function

        ''' <summary>
        ''' Rejects arcs that only meet end to start: arc2's start projecting onto arc1's end, or
        ''' arc2's end onto arc1's start (within 2). Otherwise they pair when an end of either arc
        ''' projects onto the other arc.
        ''' </summary>
        Private Function IsArcGriderParagraph(arc1 As CxArc, arc2 As CxArc) As Boolean
            Dim mMPt As MxDrawPoint = arc1.GetClosePt(arc2.GetStartPoint, True)
            If mMPt.IsEqualTo(arc1.GetEndPoint, 2) Then
                Return False
            End If
            mMPt = arc1.GetClosePt(arc2.GetEndPoint, True)
            If mMPt.IsEqualTo(arc1.GetStartPoint, 2) Then
                Return False
            End If
            If arc1.IsProjectPtOnCurve(arc2.GetStartPoint) OrElse arc1.IsProjectPtOnCurve(arc2.GetEndPoint) Then
                Return True
            End If
            If arc2.IsProjectPtOnCurve(arc1.GetStartPoint) OrElse arc2.IsProjectPtOnCurve(arc1.GetEndPoint) Then
                Return True
            End If
            Return False
        End Function

        '根据原始数据判断是不是弯梁

        Protected Sub RecoArcBeam(listArc As List(Of CxArc), ByRef beamCol As BeamArray)
            ' Groups parallel arcs, reduces each group through UpdataCurrency, pairs the arcs into
            ' paragraphs, attaches supports and nearby dimensions, and splits the paragraphs by
            ' width. A group with one dimension whose SpanNum equals its paragraph count becomes
            ' an arc beam. The rest become beams only when IsGetNoNameBeam is set, using an
            ' invented dimension when none was found.
            If listArc Is Nothing OrElse listArc.Count = 0 Then
                Return
            End If

            If listArc.Count = 0 Then
                Return
            End If

            Dim mGroupCol As Collection = GetGroupByParallelArc(listArc)

            Dim notFindBeamDim As New Collection


            For Each mArcList As List(Of CxArc) In mGroupCol
                Dim updataCu As New UpdataCurrency

                Dim sArcList As List(Of List(Of CxArc)) = updataCu.GetSameRowArcL(mArcList)

                Dim eArcList As List(Of CxArc) = updataCu.GetMaxEArc(sArcList)

                '有相同方向的弧

                Dim listGp As List(Of GriderParagraph) = GetArcListGriderParagraph(eArcList)
                '全部弧线一起搜，沿着一个方向1000的开放空间

                GetArcBeamDim(listGp)
                Dim outCol As Collection = GetArcGroup(listGp)

                For Each mGGP As GroupGriderParagraph In outCol

                    If mGGP Is Nothing Then
                        Continue For
                    End If
                    If mGGP.GetBeamDimCount = 1 Then
                        ' Example: one dimension with SpanNum 2 over two paragraphs makes an arc
                        ' beam, while over three paragraphs the group waits in the unmatched list.
                        If mGGP.GetFirstBeamDim.SpanNum = mGGP.Count Then
                            Dim newBeam As Beam = Beam.NewArcBeam(mGGP)
                            beamCol.Add(newBeam)
                            Continue For
                        End If
                    End If

                    If mGGP.Count <> 0 Then
                        notFindBeamDim.Add(mGGP)
                    End If
                Next

            Next

            If mBeamSpanArray.BeamRecoParam.IsGetNoNameBeam = False Then
                Return
            End If

            Dim i As Integer = 1
            ' Every iteration removes item i, so i stays at 1 and the loop drains the collection.
            While i <= notFindBeamDim.Count
                Dim tg As GroupGriderParagraph = notFindBeamDim(i)
                Dim listId As List(Of Long) = tg.GetSupportIds
                Dim pBeamDim As BeamDim = tg.GetFirstBeamDim
                Dim mBeam As Beam = Nothing
                If pBeamDim Is Nothing Then
                    pBeamDim = New BeamDim

                    pBeamDim.Height = 10
                    pBeamDim.Width = tg.Item(0).RealWidth
                    ' Example: a first paragraph of width 300 gives the name JL300, height 10 and
                    ' a NoFoundBeamDim error on the first span.
                    pBeamDim.Name = "JL" & pBeamDim.Width

                    mBeam = Beam.NewBeam(pBeamDim, tg)
                    mBeam.Item(0).AddError(CptErrorType.NoFoundBeamDim)
                Else
                    mBeam = Beam.NewBeam(pBeamDim, tg)
                End If

                beamCol.Add(mBeam)
                notFindBeamDim.Remove(i)

            End While

        End Sub

#Region "找对应的尺寸"


        ''' <summary>
        ''' Gives each arc paragraph column supports at both ends. When dimension boxes exist, it
        ''' also attaches the dimension whose leader end segment has an endpoint closest to the arc,
        ''' provided that distance is within 500. The chosen dimension is removed from its box so no
        ''' other arc takes it, and its texts are tagged.
        ''' </summary>
        Private Sub GetArcBeamDim(ByRef outs As List(Of GriderParagraph))

            ' Without dimension boxes only the supports are set.
            If mDimArray.BoxBeamDims.IsNothing Then
                For Each pgp As GriderParagraph In outs
                    SetArcBeamSupport(pgp)
                Next
                Return
            End If

            For i As Integer = 0 To outs.Count - 1

                Dim gp As GriderParagraph = outs(i)
                SetArcBeamSupport(gp)


                Dim mArc As CxArc = gp.GetArc
                Dim closeDist As Double = Double.MaxValue
                Dim rId As Integer, fId As Integer

                Dim insertBoxes As List(Of BoxItemArray(Of BeamDim)) = mDimArray.BoxBeamDims.OfInsertctAll(mArc.GetCxBox)
                For j As Integer = 0 To insertBoxes.Count - 1
                    Dim newBoxBeam As BoxItemArray(Of BeamDim) = insertBoxes(j)
                    If Not newBoxBeam.InsertctBox(mArc.GetCxBox) Then
                        Continue For
                    End If

                    For k As Integer = 0 To newBoxBeam.Count - 1

                        Dim pBeamDim As BeamDim = newBoxBeam.Item(k)
                        Dim pFline As CxLine = pBeamDim.GetDimLineEndLine()

                        ' Both ends of each leader's last segment are measured against the arc,
                        ' keeping the smallest distance over all boxes and dimensions.
                        Dim tmpClose As Double = mArc.GetCloseLength(pFline.StartPt, False)
                        If tmpClose < closeDist Then
                            closeDist = tmpClose
                            rId = k
                            fId = j
                        End If
                        tmpClose = mArc.GetCloseLength(pFline.EndPt, False)

                        If tmpClose < closeDist Then
                            closeDist = tmpClose
                            rId = k
                            fId = j
                        End If

                    Next
                Next
                ' closeDist stays at MaxValue when no dimension is near, so this test also covers
                ' the case where rId and fId were never set.
                If closeDist > 500 Then
                    Continue For
                End If

                gp.BeamDim = insertBoxes(fId).Item(rId)
                GraphicFilterTagged.SetTagged(PubModule.m_DbM.CptCadObj, BaseText.GetTextById(5230), ETaggedType.Group, gp.BeamDim.TextIds())

                insertBoxes(fId).Remove(rId)
            Next
        End Sub

        ''' <summary>
        ''' Adds to each end every column support found in a box of 100 around that end point.
        ''' </summary>
        Private Sub SetArcBeamSupport(ByRef pGp As GriderParagraph)
            Dim searchBox As New CxBox(pGp.EndPt, 100)
            Dim sppor As List(Of SupportBase) = mRecoLineArc.DrawObj.GetSupportByInsectLine(searchBox.mMinPt, searchBox.mMaxPt, GetType(SupportColumn))
            If sppor.Count <> 0 Then
                pGp.EndSupport.AddSupport(sppor)
            End If
            searchBox = New CxBox(pGp.StartPt, 100)

            sppor = mRecoLineArc.DrawObj.GetSupportByInsectLine(searchBox.mMinPt, searchBox.mMaxPt, GetType(SupportColumn))
            If sppor.Count <> 0 Then
                pGp.StartSupport.AddSupport(sppor)
            End If
        End Sub


#End Region

#End Region


#Region "地基范围线处理（二者皆需要）"
        ''' <summary>
        ''' For every support of type SupportIF, calls Erased on each line with both ends inside the
        ''' support outline (tolerance 1), so such lines are excluded from beam-edge matching.
        ''' </summary>
        Protected Sub RemoveInDljcLines()
            Dim mSuppor As List(Of SupportBase) = mRecoLineArc.DrawObj.GetAllSupport(GetType(SupportIF))
            If mSuppor.Count = 0 Then
                Return
            End If

            For Each mIfSuppor As SupportBase In mSuppor
                Dim boundBox As MxDrawPoints = mIfSuppor.EageLine.GetBoundingBox2
                Dim mItems As List(Of ApiObject) = mRecoLineArc.BoxLineArry.GetInsectBox(boundBox.Item(0), boundBox.Item(1))

                For Each cline As CxLine In mItems
                    If PolylineUtil.IsPointInPolygon2(cline.StartPt, mIfSuppor.EageLine, 1) AndAlso PolylineUtil.IsPointInPolygon2(cline.EndPt, mIfSuppor.EageLine, 1) Then
                        cline.Erased()
                    End If
                Next

            Next
        End Sub

#End Region

        ''' <summary>
        ''' Carries a path's base support, used by CreateBeamSpan for the start support and angle
        ''' checks, plus an optional group collection; either may be Nothing depending on the
        ''' constructor used.
        ''' </summary>
        Protected Class PathToGroup
            Public Property BaseSupport As SupportBase
            Public Property GroupCol As Collection
            Public Sub New()

            End Sub

            Public Sub New(pBaseSupport As SupportBase)
                BaseSupport = pBaseSupport
            End Sub

            Public Sub New(pGroupCol As Collection)
                GroupCol = pGroupCol
            End Sub
            Public Sub New(pBaseSupport As SupportBase, pGroupCol As Collection)
                BaseSupport = pBaseSupport
                GroupCol = pGroupCol
            End Sub
        End Class

    End Class
End Namespace
