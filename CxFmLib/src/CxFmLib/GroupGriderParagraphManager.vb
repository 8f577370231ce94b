' Groups girder segments into families of near-parallel lines and then into spatial cells, merging
' or dropping overlapping segments so that overlapping segments end up as one group. AddBeamSpan
' turns a BeamSpan into a GriderParagraph. Both kinds of input then go through the public
' AddGriderParagraph. That method finds a ParallBox whose angle matches within 1 degree, then the
' GroupParallBox cells whose boxes hit the segment, then the GroupGriderParagraph groups that
' overlap it by projection. The private AddGriderParagraph overload decides, member by member,
' whether the new segment is dropped, replaces a member, is trimmed or is appended, passing
' BeamDim along the way.
Imports BelneVia
Imports BelneVia.Geometry
Imports DorroVio
Imports RaldaZa.MxBase.MxMath.GeometryMath
Imports RaldaZa.MxBase.MxMath.PolylineUtil
Imports BelneVia.Box
Imports BelneVia.Sort
Imports BelneVia.Sort.OrderClass
Imports BelneVia.Geometry.FMMath

Namespace CxFmLib
Public Class GroupGriderParagraphManager
    ''' <summary>
    ''' Gives the per-layer percentage that breaks ties between crossing, non-colinear segments in
    ''' the private AddGriderParagraph.
    ''' </summary>
    Private LayerColor As BelneVia.CalLayerColor
    ''' <summary>
    ''' Extent that is split into cells when a new angle family is created; segments outside it find
    ''' no cell.
    ''' </summary>
    Private minPt, maxPt As MxDrawXLib.MxDrawPoint
    ''' <summary>
    ''' Three-level store: angle family, then spatial cell (GroupParallBox), then group of
    ''' overlapping segments (GroupGriderParagraph).
    ''' </summary>
    Private mList As List(Of ParallBox)
    Private mMaxId As Integer

    Public Sub New(ByVal pLayerColor As BelneVia.CalLayerColor, ByVal minPt As MxDrawXLib.MxDrawPoint, ByVal maxPt As MxDrawXLib.MxDrawPoint)
        mList = New List(Of ParallBox)()
        LayerColor = pLayerColor
        Me.minPt = minPt
        Me.maxPt = maxPt
    End Sub
    ''' <summary>
    ''' Copies geometry, supports, dimension and layer from the span, then routes the result through
    ''' the same grouping as any other paragraph.
    ''' </summary>
    Public Sub AddBeamSpan(ByVal bs As BeamSpan)
        Dim line As MxDrawXLib.MxDrawLine = bs.ToLine
        ' CInt rounds to the nearest integer with halves to even, so a real width of 250.5 becomes
        ' 250.
        Dim gp As New GriderParagraph(line.StartPoint, line.EndPoint, CInt(bs.GetRealWidth), 0)
        gp.BeamDim = bs.BeamDim
        gp.StartSupport = bs.StartSupport
        gp.EndSupport = bs.EndSupport
        gp.SituHeight = CInt(bs.Height)
        gp.SituWidth = CInt(bs.Width)
        gp.Layer = bs.LayerColor.GetLayer()
        gp.DimNotSure = bs.DimNotSure
        Me.AddGriderParagraph(gp)
    End Sub
    ''' <summary>
    ''' 添加 
    ''' </summary>
    Public Sub AddGriderParagraph(ByVal gp As GriderParagraph)
        ' The search uses the box of VerticalLine, while the final merge rules work on
        ' StartPt/EndPt and ToPolyline.
        Dim drawLine As CxLine = gp.VerticalLine
        Dim ang As Double = RaldaZa.MxBase.MxMath.GeometryMath.GetLineAngle(gp.StartPt, gp.EndPt)
        Dim gpBox As CxBox = drawLine.GetCxBox()
        Dim hasID As New List(Of Integer())
        For i As Integer = 0 To mList.Count - 1
            Dim pb As ParallBox = mList.Item(i)
            ' A tolerance of 1 degree that also accepts the opposite direction, so a segment at
            ' 0.6 degrees joins a family created at 180 degrees.
            If RaldaZa.MxBase.MxMath.GeometryMath.IsSameOrInverseAngle(ang, pb.Angle, 1) Then
                For j As Integer = 0 To pb.ListParallBox.Count - 1
                    Dim gb As GroupParallBox = pb.ListParallBox.Item(j)
                    If gb.InsertctBox(gpBox) Then
                        hasID.Add(New Integer() {i, j})
                    End If
                Next
            End If
        Next
        ' hasID lists every intersecting cell, but a new group is only created in the first cell
        ' when no existing group overlaps.
        If hasID.Count <> 0 Then
            Dim hasInserctLocation As New List(Of LocationRecord)
            For Each pLine As Integer() In hasID
                Dim gb As GroupParallBox = mList(pLine.First).ListParallBox(pLine.Last)
                For i As Integer = 0 To gb.Count - 1
                    Dim gp2 As GroupGriderParagraph = gb.Item(i)
                    For j As Integer = 0 To gp2.Count - 1
                        Dim drawLine2 As CxLine = gp2.Item(j).VerticalLine
                        ' Near-vertical lines (within 1 degree but not within 0.05 of 90 or 270)
                        ' are snapped to exact vertical before the projection test. The upward
                        ' case keeps EndPt and the downward case keeps StartPt, with the length
                        ' preserved.
                        If RaldaZa.MxBase.MxMath.GeometryMath.IsSameOrInverseAngle(drawLine2.Angle, 90, 1) Then
                            If Not RaldaZa.MxBase.MxMath.GeometryMath.IsSameOrInverseAngle(drawLine2.Angle, 90, 0.05) Then
                                If drawLine2.Angle > 180 Then
                                    Dim dis As Double = CalcDistance(drawLine2.StartPt, drawLine2.EndPt, False)
                                    drawLine2.EndPt = GetExtendPoint(drawLine2.StartPt, AngleToRadian(90), -dis)
                                Else
                                    Dim dis As Double = CalcDistance(drawLine2.StartPt, drawLine2.EndPt, False)
                                    drawLine2.StartPt = GetExtendPoint(drawLine2.EndPt, AngleToRadian(90), -dis)
                                End If
                            End If
                        End If
                        ' Either end of the new line projecting onto the existing line, or the
                        ' existing start projecting onto the new line, counts as overlap.
                        If IsPointProjectOnSegment(drawLine.StartPt, drawLine2.StartPt, drawLine2.EndPt) OrElse IsPointProjectOnSegment(drawLine.EndPt, drawLine2.StartPt, drawLine2.EndPt) OrElse IsPointProjectOnSegment(drawLine2.StartPt, drawLine.StartPt, drawLine.EndPt) Then
                            Dim record As New LocationRecord
                            record.mListItem = pLine.First
                            record.ParallBoxItem = pLine.Last
                            record.pParallBoxItem = i
                            hasInserctLocation.Add(record)
                            ' Exit For stops after one matching member, so each group is recorded
                            ' at most once.
                            Exit For
                        End If
                    Next
                Next
            Next
            ' Exactly one overlapping group: the paragraph is merged into it and that cell's box
            ' grows to cover the paragraph's polyline.
            If hasInserctLocation.Count = 1 Then
                Dim pb As GroupParallBox = mList(hasInserctLocation.First.mListItem).ListParallBox(hasInserctLocation.First.ParallBoxItem)
                Dim gs As GroupGriderParagraph = pb.Item(hasInserctLocation.First.pParallBoxItem)
                Me.AddGriderParagraph(gs, gp)
                pb.UnionBox(New CxBox(gp.ToPolyline.GetBoundingBox2))
            ElseIf hasInserctLocation.Count > 1 Then
                ' Several groups overlap. If any two of them overlap each other, only the group
                ' nearest the paragraph's midpoint takes it. Otherwise the groups are fused into
                ' the first one.
                If JudgeCoincidence(hasInserctLocation) Then
                    Dim centerPoint As MxDrawXLib.MxDrawPoint = GetCenterPoint(gp.StartPt, gp.EndPt)
                    Dim group As LocationRecord = GetClosestGroup(hasInserctLocation, centerPoint)
                    Dim gs As GroupGriderParagraph = mList(group.mListItem).ListParallBox(group.ParallBoxItem).Item(group.pParallBoxItem)
                    Me.AddGriderParagraph(gs, gp)
                    mList(group.mListItem).ListParallBox(group.ParallBoxItem).UnionBox(New CxBox(gp.ToPolyline.GetBoundingBox2))
                Else
                    Dim pb As GroupParallBox = mList(hasInserctLocation.First.mListItem).ListParallBox(hasInserctLocation.First.ParallBoxItem)
                    Dim gs As GroupGriderParagraph = pb.Item(hasInserctLocation.First.pParallBoxItem)
                    ' The other groups' members pass through the merge rules one by one, so
                    ' duplicates among them may be dropped rather than copied.
                    For Each t As LocationRecord In hasInserctLocation.Skip(1)
                        Dim GroupPararllBox As GroupParallBox = mList(t.mListItem).ListParallBox(t.ParallBoxItem)
                        For i As Integer = 0 To GroupPararllBox.Item(t.pParallBoxItem).Count - 1
                            AddGriderParagraph(gs, GroupPararllBox.Item(t.pParallBoxItem).Item(i))
                        Next
                    Next
                    ' Records were appended in ascending group index within each cell, so removing
                    ' in reverse keeps the indices still to be removed, and the index of gs,
                    ' valid.
                    For Each t As LocationRecord In hasInserctLocation.Skip(1).Reverse()
                        mList(t.mListItem).ListParallBox(t.ParallBoxItem).Remove(t.pParallBoxItem)
                    Next
                    Me.AddGriderParagraph(gs, gp)
                    pb.UnionBox(New CxBox(gp.ToPolyline.GetBoundingBox2))
                End If
            Else
                ' Lies inside a cell of a matching family but overlaps no group, so it starts a
                ' new single-member group in the first such cell.
                Dim pb As GroupParallBox = mList(hasID.First.First).ListParallBox(hasID.First.Last)
                Dim gs As New GroupGriderParagraph
                gs.Add(gp)
                pb.Add(gs)
                pb.UnionBox(New CxBox(gp.ToPolyline.GetBoundingBox2))
            End If
        Else
            ' No family matches, so a new one is created with this segment's angle. Horizontal and
            ' vertical families are split into 5000-unit cells, and any other angle gets one cell
            ' covering the whole extent.
            Dim pb As New ParallBox(ang)
            Dim boxList As List(Of CxBox)
            If RaldaZa.MxBase.MxMath.GeometryMath.IsSameOrInverseAngle(ang, 0, 1) Then
                boxList = CxBoxUtity.GetSplitXBoxs(minPt, maxPt, 5000)
            ElseIf RaldaZa.MxBase.MxMath.GeometryMath.IsSameOrInverseAngle(ang, 90, 1) Then
                boxList = CxBoxUtity.GetSplitYBoxs(minPt, maxPt, 5000)
            Else
                boxList = New List(Of CxBox)
                boxList.Add(New CxBox(minPt, maxPt))
            End If
            Dim bl As Boolean
            For Each item As CxBox In boxList
                Dim gb As New GroupParallBox(item.mMinPt, item.mMaxPt)
                pb.ListParallBox.Add(gb)
                ' Every cell is added to the family, but bl lets only the first cell that
                ' intersects the segment receive it. If none intersects, the family is stored
                ' without the segment.
                If bl Then Continue For
                If gb.InsertctBox(drawLine.GetCxBox) Then
                    Dim gs As New GroupGriderParagraph
                    gs.Add(gp)
                    gb.Add(gs)
                    bl = True
                End If
            Next
            mList.Add(pb)
        End If
    End Sub
    ''' <summary>
    ''' Measures from pt to the first and last member lines of each group. A strict less-than keeps
    ''' the earlier record on ties.
    ''' </summary>
    Private Function GetClosestGroup(ByVal pParraBoxList As List(Of LocationRecord), ByVal pt As MxDrawXLib.MxDrawPoint) As LocationRecord
        Dim returnVal As New LocationRecord
        Dim len As Double = Double.MaxValue
        For Each t As LocationRecord In pParraBoxList
            Dim pb As GroupParallBox = mList(t.mListItem).ListParallBox(t.ParallBoxItem)
            Dim gs As GroupGriderParagraph = pb.Item(t.pParallBoxItem)
            Dim line As CxLine = gs.Item(0).VerticalLine
            Dim len1 As Double = GetPointToLineDistance(pt, line.StartPt, line.EndPt, True)
            line = gs.Item(gs.Count - 1).VerticalLine
            Dim len2 As Double = GetPointToLineDistance(pt, line.StartPt, line.EndPt, True)
            If len1 < len Then
                len = len1
                returnVal = t
            End If
            If len2 < len Then
                len = len2
                returnVal = t
            End If
        Next
        Return returnVal
    End Function
    ''' <summary>
    ''' Returns True as soon as any member of a later record has its start or end projecting onto a
    ''' member of an earlier record. Each pair of records is checked once.
    ''' </summary>
    Private Function JudgeCoincidence(ByVal pParraBoxList As List(Of LocationRecord)) As Boolean
        For i As Integer = 0 To pParraBoxList.Count - 1
            Dim t As LocationRecord = pParraBoxList.Item(i)
            Dim pb As GroupParallBox = mList(t.mListItem).ListParallBox(t.ParallBoxItem)
            Dim gs As GroupGriderParagraph = pb.Item(t.pParallBoxItem)
            For j As Integer = 0 To gs.Count - 1
                Dim drawline As New CxLine(gs.Item(j).StartPt, gs.Item(j).EndPt)
                For h As Integer = i + 1 To pParraBoxList.Count - 1
                    Dim t2 As LocationRecord = pParraBoxList.Item(h)
                    Dim pb2 As GroupParallBox = mList(t2.mListItem).ListParallBox(t2.ParallBoxItem)
                    Dim gs2 As GroupGriderParagraph = pb2.Item(t2.pParallBoxItem)
                    For p As Integer = 0 To gs2.Count - 1
                        Dim drawLine2 As New CxLine(gs2.Item(p).StartPt, gs2.Item(p).EndPt)
                        If IsPointProjectOnSegment(drawLine2.StartPt, drawline.StartPt, drawline.EndPt) OrElse IsPointProjectOnSegment(drawLine2.EndPt, drawline.StartPt, drawline.EndPt) Then
                            Return True
                        End If
                    Next
                Next
            Next
        Next
        Return False
    End Function
    ''' <summary>
    ''' Walks the group with a manual index: count only advances when a member is kept, because
    ''' pggp.Remove shifts the next member into the same slot. Any early Return discards drawGp, and
    ''' reaching the end appends it.
    ''' </summary>
    Private Sub AddGriderParagraph(ByRef pggp As GroupGriderParagraph, ByVal drawGp As GriderParagraph)
        Dim layerPercent As Double = LayerColor.GetMLayerPercent(drawGp.Layer)
        Dim line As MxDrawXLib.MxDrawPolyline = drawGp.ToPolyline
        ' The new outline is scaled by 4 and then tested against each crossing member, so that
        ' member must contain the scaled outline for drawGp to count as already covered.
        Dim scaledPolyline As MxDrawXLib.MxDrawPolyline = ScalePolyline(line, 4)
        Dim count As Integer = 0
        While count < pggp.Count
            Dim t As GriderParagraph = pggp.Item(count)
            Dim inlin As MxDrawXLib.MxDrawPolyline = t.ToPolyline
            Dim pts As MxDrawXLib.MxDrawPoints = Nothing
            ' Members whose polyline outlines do not cross the new one are kept untouched.
            If RaldaZa.MxBase.MxMath.GeometryMath.IsEntityInserct(line, inlin, MxDrawXLib.MCAD_McExtendOption.mcExtendNone, pts) Then
                If IsContains(inlin, scaledPolyline) Then
                    SetGriderParagraphBeamDim(t, drawGp)
                    Return
                End If
                ' The new outline contains the member, so the member is dropped after giving its
                ' BeamDim to drawGp, if drawGp has none.
                If IsContains(line, inlin) Then
                    SetGriderParagraphBeamDim(drawGp, t)
                    pggp.Remove(count)
                Else
                    ' GetSameLineDrawLine may trim drawGp or gp members in place; False keeps both
                    ' and moves on.
                    If IsTwoLineColinear(drawGp.StartPt, drawGp.EndPt, t.StartPt, t.EndPt, 1) Then
                        If GetSameLineDrawLine(drawGp, t) Then
                            SetGriderParagraphBeamDim(t, drawGp)
                            Return
                        Else
                            count += 1
                        End If
                    Else
                        ' Crossing but not colinear, with the new layer above 0.3: drawGp is
                        ' dropped when GetDeffrendLineDrawLine holds, or when the member is more
                        ' than 20 times longer (6000 against 250 gives 24). Otherwise the member
                        ' is replaced.
                        If LayerColor.GetMLayerPercent(drawGp.Layer) > 0.3 Then
                            If GetDeffrendLineDrawLine(drawGp, t) Then
                                SetGriderParagraphBeamDim(t, drawGp)
                                Return
                            Else
                                If CalcDistance(t.StartPt, t.EndPt, False) / CalcDistance(drawGp.StartPt, drawGp.EndPt, False) > 20 Then
                                    SetGriderParagraphBeamDim(t, drawGp)
                                    Return
                                Else
                                    SetGriderParagraphBeamDim(drawGp, t)
                                    pggp.Remove(count)
                                End If
                            End If
                        Else
                            ' Low-percentage layer: the member is replaced only if the new layer
                            ' scores strictly higher, so equal scores keep the existing member.
                            If layerPercent > LayerColor.GetMLayerPercent(t.Layer) Then
                                SetGriderParagraphBeamDim(drawGp, t)
                                pggp.Remove(count)
                            Else
                                SetGriderParagraphBeamDim(t, drawGp)
                                Return
                            End If
                        End If
                    End If
                End If
            Else
                count += 1
            End If
        End While
        pggp.Add(drawGp)
    End Sub
    ''' <summary>
    ''' Fills only a missing BeamDim and never overwrites an existing one.
    ''' </summary>
    Private Sub SetGriderParagraphBeamDim(ByRef preGp As GriderParagraph, ByVal gp2 As GriderParagraph)
        If preGp.BeamDim IsNot Nothing Then Return
        If gp2.BeamDim Is Nothing Then Return
        preGp.BeamDim = gp2.BeamDim
    End Sub
    ''' <summary>
    ''' Projects gp2's ends onto drawgp's line and passes these feet with drawgp's ends to
    ''' IsContainLine at a tolerance of 1.
    ''' </summary>
    Private Function GetDeffrendLineDrawLine(ByRef drawgp As GriderParagraph, ByVal gp2 As GriderParagraph) As Boolean
        Dim pt1 As MxDrawXLib.MxDrawPoint = GetPedalPoint(gp2.StartPt, drawgp.StartPt, drawgp.EndPt)
        Dim pt2 As MxDrawXLib.MxDrawPoint = GetPedalPoint(gp2.EndPt, drawgp.StartPt, drawgp.EndPt)
        If IsContainLine(pt1, pt2, drawgp.StartPt, drawgp.EndPt, 1) Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' True means drawGp should be discarded. False means both stay, with drawGp or gp2 possibly
    ''' trimmed or having a support cleared.
    ''' </summary>
    Private Function GetSameLineDrawLine(ByRef drawGp As GriderParagraph, ByRef gp2 As GriderParagraph) As Boolean
        Dim pt1 As MxDrawXLib.MxDrawPoint = gp2.StartPt
        Dim pt2 As MxDrawXLib.MxDrawPoint = gp2.EndPt
        If IsContainLine(pt1, pt2, drawGp.StartPt, drawGp.EndPt, 1) Then
            Return True
        End If
        ' With the argument order swapped from the previous check, this returns False at once,
        ' leaving both segments unchanged.
        If IsContainLine(drawGp.StartPt, drawGp.EndPt, pt1, pt2, 1) Then
            Return False
        End If
        ' When the segments do not cover each other, they are joined only if they share a start or
        ' end support (see IsSameSupport).
        If Not IsSegmentCoverSegment(pt1, pt2, drawGp.StartPt, drawGp.EndPt, False) Then
            Return IsSameSupport(drawGp, gp2)
        Else
            Dim w As Boolean
            ' IsMaxPt with mode 2 orders the points. In this case drawGp's end lies between gp2's
            ' ends, so drawGp is cut back to gp2's start. The next branch is the mirror case,
            ' cutting drawGp's start to gp2's end.
            If (IsMaxPt(pt2, drawGp.EndPt, 2) AndAlso IsMaxPt(drawGp.EndPt, pt1, 2)) Then
                drawGp.EndPt = pt1
                ' A trimmed remainder under 10 units returns True without touching supports, so the
                ' caller drops drawGp.
                If drawGp.StartPt.DistanceTo(drawGp.EndPt) < 10 * 1 Then
                    Return True
                End If
                ' After trimming, a support that matches gp2's is cleared. The end case clears
                ' drawGp's own end support, but the start fallback clears gp2's start support.
                If Not drawGp.EndSupport.IsNothing Then
                    w = False
                    If drawGp.EndSupport.IsSameSupport(gp2.EndSupport, w) Then
                        drawGp.EndSupport.Clear()
                    End If
                ElseIf Not drawGp.StartSupport.IsNothing Then
                    w = False
                    If drawGp.StartSupport.IsSameSupport(gp2.StartSupport, w) Then
                        gp2.StartSupport.Clear()
                    End If
                End If
                Return False
            ElseIf (IsMaxPt(drawGp.EndPt, pt2, 2) AndAlso IsMaxPt(pt2, drawGp.StartPt, 2)) Then
                drawGp.StartPt = pt2
                If drawGp.StartPt.DistanceTo(drawGp.EndPt) < 10 * 1 Then
                    Return True
                End If
                If Not drawGp.StartSupport.IsNothing Then
                    w = False
                    If drawGp.StartSupport.IsSameSupport(gp2.StartSupport, w) Then
                        drawGp.StartSupport.Clear()
                    End If
                ElseIf Not drawGp.EndSupport.IsNothing Then
                    w = False
                    If drawGp.EndSupport.IsSameSupport(gp2.EndSupport, w) Then
                        gp2.EndSupport.Clear()
                    End If
                End If
                Return False
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Requires both supports at the same end to be present and to share a cross id. gp2 then
    ''' becomes the longest span through the four endpoints, and True tells the caller to drop
    ''' drawGp.
    ''' </summary>
    Private Function IsSameSupport(ByRef drawGp As GriderParagraph, ByRef gp2 As GriderParagraph) As Boolean
        If Not drawGp.StartSupport.IsNothing Then
            If Not gp2.StartSupport.IsNothing Then
                If drawGp.StartSupport.GetCrossId = gp2.StartSupport.GetCrossId Then
                    ' GetMaxLenTwoPoint picks the two farthest-apart points, and PtOrder with mode
                    ' 2 puts them in the order the other checks expect.
                    Dim pts As MxDrawXLib.MxDrawPoints = GetMaxLenTwoPoint(New MxDrawXLib.MxDrawPoint() {drawGp.StartPt, drawGp.EndPt, gp2.StartPt, gp2.EndPt})
                    gp2.StartPt = pts.Item(0)
                    gp2.EndPt = pts.Item(1)
                    PtOrder(gp2.StartPt, gp2.EndPt, 2)
                    Return True
                End If
            End If
        End If
        If Not drawGp.EndSupport.IsNothing Then
            If Not gp2.EndSupport.IsNothing Then
                If drawGp.EndSupport.GetCrossId = gp2.EndSupport.GetCrossId Then
                    Dim pts As MxDrawXLib.MxDrawPoints = GetMaxLenTwoPoint(New MxDrawXLib.MxDrawPoint() {drawGp.StartPt, drawGp.EndPt, gp2.StartPt, gp2.EndPt})
                    gp2.StartPt = pts.Item(0)
                    gp2.EndPt = pts.Item(1)
                    PtOrder(gp2.StartPt, gp2.EndPt, 2)
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Stops at the first group whose mHasId contains the id and removes only the first member with
    ''' that Id. A group left empty is removed from its cell.
    ''' </summary>
    Public Sub RemoveGriderParagraphById(ByVal id As Long)
        For Each pb As ParallBox In mList
            For Each gb As GroupParallBox In pb.ListParallBox
                For i As Integer = 0 To gb.Count - 1
                    Dim gp As GroupGriderParagraph = gb.Item(i)
                    If gp.mHasId.Contains(id) Then
                        For j As Integer = 0 To gp.Count - 1
                            If gp.Item(j).Id = id Then
                                gp.Remove(j)
                                Exit For
                            End If
                        Next
                        If gp.Count = 0 Then
                            gb.Remove(i)
                        End If
                        ' Returning here also keeps the loop from continuing over a cell whose
                        ' indices have just shifted.
                        Return
                    End If
                Next
            Next
        Next
    End Sub
    Public Sub RemoveGriderParagraphById(ByVal ids As IEnumerable(Of Long))
        For Each id As Long In ids
            RemoveGriderParagraphById(id)
        Next
    End Sub
    ''' <summary>
    ''' Both lists are replaced. Paragraphs without a BeamDim go into neither list, and the three
    ''' listed beam types go to listFrmParagraph.
    ''' </summary>
    Public Sub GetClassGriderParagraph(ByRef listFrmParagraph As List(Of GriderParagraph), _
                                          ByRef listOtherParagraph As List(Of GriderParagraph))
        listFrmParagraph = New List(Of GriderParagraph)
        listOtherParagraph = New List(Of GriderParagraph)
        Dim list As List(Of GroupGriderParagraph) = GetALLGroupGriderParagraph()
        For Each g As GroupGriderParagraph In list
            For i As Integer = 0 To g.Count - 1
                Dim t As GriderParagraph = g.Item(i)
                If t.BeamDim Is Nothing Then Continue For
                If t.BeamDim.BeamType = BeamDim.CBamStringDefine.CBamType_DDL OrElse t.BeamDim.BeamType = "BEAM_TYPE_2" OrElse t.BeamDim.BeamType = "BEAM_TYPE_3" Then
                    listFrmParagraph.Add(t)
                Else
                    listOtherParagraph.Add(t)
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Returns the first group whose mHasId holds the id, or Nothing when no group does.
    ''' </summary>
    Public Function GetGroupGriderParagraphById(ByVal id As Long) As GroupGriderParagraph
        For Each pb As ParallBox In mList
            For Each gpb As GroupParallBox In pb.ListParallBox
                For Each griderParagraph As GroupGriderParagraph In gpb.mList
                    If Not griderParagraph.mHasId.Contains(id) Then Continue For
                    Return griderParagraph
                Next
            Next
        Next
        Return Nothing
    End Function
    Public Function GetALLGroupGriderParagraph() As List(Of GroupGriderParagraph)
        Dim returnList As New List(Of GroupGriderParagraph)
        For Each pb As ParallBox In mList
            For Each gpb As GroupParallBox In pb.ListParallBox
                returnList.AddRange(gpb.mList)
            Next
        Next
        Return returnList
    End Function
    ''' <summary>
    ''' Drops cells left empty by removals and recomputes the bounds of the rest. The index is not
    ''' advanced after RemoveAt because the next cell moves into slot i.
    ''' </summary>
    Public Sub InitMaxBouding()
        For Each pb As ParallBox In mList
            Dim i As Integer = 0
            While i < pb.ListParallBox.Count
                Dim gpb As GroupParallBox = pb.ListParallBox(i)
                If gpb.Count = 0 Then
                    pb.ListParallBox.RemoveAt(i)
                    Continue While
                End If
                gpb.InitMaxBouding()
                i += 1
            End While
        Next
    End Sub
    Public Function GetAllGriderParagraph() As List(Of GriderParagraph)
        Dim list As New List(Of GriderParagraph)
        For Each pb As ParallBox In mList
            For Each gpb As GroupParallBox In pb.ListParallBox
                For Each grp As GroupGriderParagraph In gpb.mList
                    For j As Integer = 0 To grp.Count - 1
                        list.Add(grp.Item(j))
                    Next
                Next
            Next
        Next
        Return list
    End Function
    ''' <summary>
    ''' A spatial cell that holds groups of overlapping paragraphs. Its box is grown by UnionBox as
    ''' paragraphs arrive and rebuilt by InitMaxBouding.
    ''' </summary>
    Private Class GroupParallBox
        Inherits BoxItemArray(Of GroupGriderParagraph)
        Public Sub New(ByVal minPt As MxDrawXLib.MxDrawPoint, ByVal maxPt As MxDrawXLib.MxDrawPoint)
            MyBase.New(minPt, maxPt)
        End Sub
        ''' <summary>
        ''' Resets the box, refreshes each group's own bounds and unions them, then applies
        ''' ScaleBox(2) so later hit tests use the adjusted box.
        ''' </summary>
        Public Overrides Sub InitMaxBouding()
            MyBase.ReNew()
            For Each t As GroupGriderParagraph In mList
                t.InitMaxBouding()
                MyBase.UnionBox(t.mMinPt, t.mMaxPt)
            Next
            MyBase.ScaleBox(2)
        End Sub
    End Class
    ''' <summary>
    ''' An angle family: Angle is fixed from the first segment that created it, and ListParallBox
    ''' holds its spatial cells.
    ''' </summary>
    Private Class ParallBox
        Private _Angle As Double
        Public Property ListParallBox As List(Of GroupParallBox)
        Public ReadOnly Property Angle As Double
            Get
                Return _Angle
            End Get
        End Property
        Public Sub New(ByVal pAng As Double)
            ListParallBox = New List(Of GroupParallBox)()
            _Angle = pAng
        End Sub
    End Class
    ''' <summary>
    ''' Address of one group: index into mList, index into that family's ListParallBox, and index of
    ''' the group within the cell.
    ''' </summary>
    Private Class LocationRecord
        Public mListItem As Integer
        Public ParallBoxItem As Integer
        Public pParallBoxItem As Integer
    End Class
End Class
End Namespace
