' Clips each segment of a polyline against an area figure (a polygon, a union of straight edges
' and arcs, or an ellipse treated as a circle) and returns the kept pieces as two-point polylines.
' For every segment, the two ends and each accepted crossing with the area's outline are gathered,
' ordered along the segment, and split into consecutive pieces whose midpoints are tested with
' IsOnObjPath and IsVisible. Kept pieces are stored as start/end pairs, UnionLine joins pairs
' whose touching ends coincide, and ConstructGraphy turns each joined pair into an output object.
' Both entry points give up early when the two bounding rectangles do not overlap, and Mbrcol2
' must hold one rectangle per polygon edge or union member, in the same 1-based order.
' LineOverLayGraphyInfo repeats the union path while tagging each crossing with the ObjCode of the
' member it came from, and it reports those tags for each output piece's start and end.
Imports GraphicsMathLib.LayerObjectClass
Imports CADLib
Imports CADLib.PointDouble
Imports System.Math
Partial Public Class OverlayClass
#Region "语句与文字处理"
#Region "线对面的叠加"
    ''' <summary>
    ''' Splits LineObj by AreaObj and returns the kept pieces in LineObjs, and NoInlining keeps the
    ''' JIT from folding this method into its callers. Results are appended, so LineObjs holds
    ''' pieces of every segment in segment order, possibly several per segment.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Shared Sub LineOverLayGraphy(ByVal LineObj As CADLib.PolyLineBlock, ByVal Mbr1 As CADLib.MBRDoubleVar, ByVal mbrcol1 As Collection, ByVal AreaObj As CADLib.GraphicsBlock, ByVal mbr2 As CADLib.MBRDoubleVar, ByVal Mbrcol2 As Collection, ByVal Path As System.Drawing.Drawing2D.GraphicsPath, ByVal IsLineOver As Boolean, ByRef LineObjs As CADLib.PolyLineBlock(), ByRef ArcObjs As CADLib.ArcBlock())
        ' Both outputs are cleared first so that each early exit below hands back Nothing rather
        ' than arrays left from the caller.
        LineObjs = Nothing
        ArcObjs = Nothing
        If AreaObj Is Nothing Then Exit Sub
        ' Cheap rejection: if the line's bounding rectangle misses the area's, no segment can
        ' cross it.
        If Not IsMbrOver(Mbr1, mbr2) Then Exit Sub
        Dim ps1 As CADLib.PointDouble() = LineObj.ps
        If ps1 Is Nothing Then Exit Sub
        ' The area type picks how crossings are found, and each branch then runs the same
        ' piece-selection and join steps.
        If TypeOf AreaObj Is CADLib.PolyLineBlock Then
            Dim ps2 As CADLib.PointDouble() = CType(AreaObj, CADLib.PolyLineBlock).ps
            If ps2 Is Nothing Then Exit Sub
            ' Segment j runs from ps1(j) to ps1(j + 1), so a line with fewer than two points
            ' yields no iterations and no output.
            For j As Integer = 0 To ps1.Length - 2
                ' LPs always starts with the segment's own ends, so a segment with no crossings
                ' still forms one piece that gets tested.
                Dim LPs(1) As PointDouble
                LPs(0) = ps1(j)
                LPs(1) = ps1(j + 1)
                ' A segment that misses the whole area's rectangle is skipped before any per-edge
                ' work.
                If Not IsLineOverMbr(ps1(j), ps1(j + 1), mbr2) Then Continue For
                For k As Integer = 0 To ps2.Length - 2
                    ' Collection indices start at 1, so the rectangle for polygon edge ps2(k) to
                    ' ps2(k + 1) is Mbrcol2 item k + 1. Continue For here moves on to the next
                    ' edge, not the next segment.
                    If Not IsLineOverMbr(ps1(j), ps1(j + 1), Mbrcol2.Item(k + 1)) Then Continue For
                    Dim Ipt As PointDouble = GetTowLineIntersecPt(ps1(j), ps1(j + 1), ps2(k), ps2(k + 1))
                    If IsPtDblNothing(Ipt) Then Continue For
                    ' A crossing that coincides with either segment end is dropped so that no
                    ' zero-length piece appears between equal points.
                    If IsSamePoint(Ipt, LPs(0)) Or IsSamePoint(Ipt, LPs(1)) Then Continue For
                    If IsLineLineBreak(ps1(j), ps1(j + 1), ps2(k), ps2(k + 1), Ipt) Then
                        ' ReDim Preserve with the old length as upper bound adds exactly one slot,
                        ' for example 2 points become 3.
                        ReDim Preserve LPs(LPs.Length)
                        LPs(LPs.Length - 1) = Ipt
                    End If

                Next
                ' The pieces below are taken from consecutive entries, so LPs must be in order
                ' from ps1(j) to ps1(j + 1) after this call. The following check shows it may also
                ' come back as Nothing, in which case the segment produces nothing.
                OrderLine(LPs, ps1(j), ps1(j + 1))
                If LPs Is Nothing Then Continue For
                Dim SubPt As PointDouble = Nothing
                Dim SubPts() As PointDouble = Nothing
                For subi = 0 To LPs.Length - 2
                    ' Only the midpoint is tested, and it stands for the whole piece: ends (0,0)
                    ' and (4,2) give (2,1). SubPt is reused, and only X and Y are rewritten on
                    ' each pass.
                    SubPt.X = (LPs(subi).X + LPs(subi + 1).X) / 2
                    SubPt.Y = (LPs(subi).Y + LPs(subi + 1).Y) / 2
                    Dim outpt As PointDouble = Nothing
                    ' A piece that IsOnObjPath reports as lying on the outline is kept only when
                    ' IsLineOver is True. Any other piece is kept or dropped by IsVisible, which
                    ' receives the outpt that went through IsOnObjPath.
                    If IsOnObjPath(AreaObj, LPs(subi), LPs(subi + 1), SubPt, outpt) Then
                        If IsLineOver = False Then Continue For
                    Else
                        If IsVisible(AreaObj, outpt) = False Then Continue For
                    End If
                    '在多边形内部，那么要被切
                    If SubPts Is Nothing Then ReDim SubPts(1) Else ReDim Preserve SubPts(SubPts.Length + 1)
                    SubPts(SubPts.Length - 2) = LPs(subi)
                    SubPts(SubPts.Length - 1) = LPs(subi + 1)
                Next

                ' No piece of this segment survived the tests.
                If SubPts Is Nothing Then Continue For
                '对多边形的线元素之间的线重新排序
                Dim SubRePts() As PointDouble = Nothing
                ' Consecutive kept pieces that touch, such as A to B and B to C, come back as one
                ' pair A to C. A run inside the area therefore becomes one output object rather
                ' than several.
                UnionLine(SubPts, SubRePts)
                ' SubRePts keeps the pair layout, so stepping by 2 reads one start and one end at
                ' a time.
                For subi As Integer = 0 To SubRePts.Length - 1 Step 2
                    If LineObjs Is Nothing Then
                        ReDim LineObjs(0)
                    Else
                        ReDim Preserve LineObjs(LineObjs.Length)
                    End If
                    ' LineObjs grows by one per joined pair, and ConstructGraphy is given only the
                    ' two ends.
                    LineObjs(LineObjs.Length - 1) = ConstructGraphy(SubRePts(subi), SubRePts(subi + 1))
                Next
            Next
            '对多边形的线对象分离
        ElseIf TypeOf AreaObj Is CADLib.UnionBlock Then
            ' This branch repeats the polygon flow, but crossings come from each member of the
            ' union, whether straight or arc.
            For j As Integer = 0 To ps1.Length - 2
                Dim LPs(1) As PointDouble
                LPs(0) = ps1(j)
                LPs(1) = ps1(j + 1)
                Dim tmpArea As CADLib.GraphicsBlock = Nothing
                If Not IsLineOverMbr(ps1(j), ps1(j + 1), mbr2) Then Continue For
                ' Members of data are read from 1 and paired with Mbrcol2 item k, so both
                ' collections must list members in the same order.
                For k As Integer = 1 To CType(AreaObj, CADLib.UnionBlock).data.Count
                    tmpArea = CType(CType(AreaObj, CADLib.UnionBlock).data.Item(k), CADLib.GraphicsBlock)
                    If Not IsLineOverMbr(ps1(j), ps1(j + 1), Mbrcol2.Item(k)) Then Continue For
                    ' A straight member contributes only the edge from its ps(0) to ps(1), and
                    ' further points are not read.
                    If TypeOf tmpArea Is CADLib.PolyLineBlock Then
                        Dim Ipt As PointDouble = GetTowLineIntersecPt(ps1(j), ps1(j + 1), CType(tmpArea, CADLib.PolyLineBlock).ps(0), CType(tmpArea, CADLib.PolyLineBlock).ps(1))
                        If IsPtDblNothing(Ipt) Then Continue For
                        If IsSamePoint(Ipt, LPs(0)) Or IsSamePoint(Ipt, LPs(1)) Then Continue For
                        If IsLineLineBreak(ps1(j), ps1(j + 1), CType(tmpArea, PolyLineBlock).ps(0), CType(tmpArea, PolyLineBlock).ps(1), Ipt) Then
                            ReDim Preserve LPs(LPs.Length)
                            LPs(LPs.Length - 1) = Ipt
                        End If
                    Else
                        ' Any member that is not a PolyLineBlock is cast to ArcBlock, with its
                        ' centre and radius derived from its bounding rectangle.
                        Dim ArcP0 As PointDouble = GetOriginPtByMbr(tmpArea.DblMbr)
                        Dim ArcR As Double = GetRadiusByMbr(tmpArea.DblMbr)
                        ' The span is mirrored and its ends swapped: StartAng 30 and EndAng 90
                        ' give A1 = 270 and A2 = 330.
                        Dim A1 As Double = 360 - CType(tmpArea, ArcBlock).EndAng
                        Dim A2 As Double = 360 - CType(tmpArea, ArcBlock).StartAng
                        Dim Ipts() As PointDouble = Nothing
                        GetArcLineIntersectPt(ps1(j), ps1(j + 1), ArcP0, ArcR, A1, A2, Ipts)
                        ' If fewer than two points are reported, this member is skipped entirely.
                        If Ipts Is Nothing OrElse Ipts.Length < 2 Then Continue For
                        For subi = 0 To Ipts.Length - 1
                            ' A point is added only if IsBreakArc accepts it on the arc's span,
                            ' IsBreakLine accepts it on the segment, and it is not one of the
                            ' segment's ends. Continue For there skips just that point.
                            If IsBreakArc(ArcP0, ArcR, A1, A2, Ipts(subi)) Then
                                If Not IsBreakLine(ps1(j), ps1(j + 1), Ipts(subi)) Then Continue For
                                If IsSamePoint(Ipts(subi), LPs(0)) Or IsSamePoint(Ipts(subi), LPs(1)) Then Continue For
                                ReDim Preserve LPs(LPs.Length)
                                LPs(LPs.Length - 1) = Ipts(subi)
                            End If
                        Next
                    End If
                Next
                OrderLine(LPs, ps1(j), ps1(j + 1))
                If LPs Is Nothing Then Continue For
                Dim SubPt As PointDouble = Nothing
                Dim SubPts() As PointDouble = Nothing
                For subi = 0 To LPs.Length - 2
                    SubPt.X = (LPs(subi).X + LPs(subi + 1).X) / 2
                    SubPt.Y = (LPs(subi).Y + LPs(subi + 1).Y) / 2
                    Dim outpt As PointDouble = Nothing
                    If IsOnObjPath(AreaObj, LPs(subi), LPs(subi + 1), SubPt, outpt) Then
                        If IsLineOver = False Then Continue For
                    Else
                        If IsVisible(AreaObj, outpt) = False Then Continue For
                    End If

                    '在多边形内部，那么要被切
                    If SubPts Is Nothing Then ReDim SubPts(1) Else ReDim Preserve SubPts(SubPts.Length + 1)
                    SubPts(SubPts.Length - 2) = LPs(subi)
                    SubPts(SubPts.Length - 1) = LPs(subi + 1)
                Next

                If SubPts Is Nothing Then Continue For
                '对多边形的线元素之间的线重新排序
                Dim SubRePts() As PointDouble = Nothing
                UnionLine(SubPts, SubRePts)
                For subi As Integer = 0 To SubRePts.Length - 1 Step 2
                    If LineObjs Is Nothing Then
                        ReDim LineObjs(0)
                    Else
                        ReDim Preserve LineObjs(LineObjs.Length)
                    End If
                    LineObjs(LineObjs.Length - 1) = ConstructGraphy(SubRePts(subi), SubRePts(subi + 1))
                Next
            Next
        ElseIf TypeOf AreaObj Is CADLib.EllipseBlock Then
            ' The ellipse is handled as a circle whose centre and single radius come from its
            ' bounding rectangle. These are computed once, outside the segment loop.
            Dim ArcP0 As PointDouble = GetOriginPtByMbr(AreaObj.DblMbr)
            Dim ArcR As Double = GetRadiusByMbr(AreaObj.DblMbr)
            For j As Integer = 0 To ps1.Length - 2
                Dim LPs(1) As PointDouble
                LPs(0) = ps1(j)
                LPs(1) = ps1(j + 1)
                If Not IsLineOverMbr(ps1(j), ps1(j + 1), mbr2) Then Continue For
                Dim Ipts() As PointDouble = Nothing
                ' The full span 0 to 360 is passed, so every point on the circle counts.
                GetArcLineIntersectPt(ps1(j), ps1(j + 1), ArcP0, ArcR, 0, 360, Ipts)
                ' As with arcs, if fewer than two points are reported, the segment is skipped.
                If Ipts Is Nothing OrElse Ipts.Length < 2 Then Continue For
                For subi = 0 To Ipts.Length - 1
                    If IsBreakArc(ArcP0, ArcR, 0, 360, Ipts(subi)) Then
                        If Not IsBreakLine(ps1(j), ps1(j + 1), Ipts(subi)) Then Continue For
                        If IsSamePoint(Ipts(subi), LPs(0)) Or IsSamePoint(Ipts(subi), LPs(1)) Then Continue For
                        ReDim Preserve LPs(LPs.Length)
                        LPs(LPs.Length - 1) = Ipts(subi)
                    End If
                Next
                OrderLine(LPs, ps1(j), ps1(j + 1))
                If LPs Is Nothing Then Continue For
                Dim SubPt As PointDouble = Nothing
                Dim SubPts() As PointDouble = Nothing
                For subi = 0 To LPs.Length - 2
                    SubPt.X = (LPs(subi).X + LPs(subi + 1).X) / 2
                    SubPt.Y = (LPs(subi).Y + LPs(subi + 1).Y) / 2
                    Dim outpt As PointDouble = Nothing
                    If IsOnObjPath(AreaObj, LPs(subi), LPs(subi + 1), SubPt, outpt) Then
                        If IsLineOver = False Then Continue For
                    Else
                        If IsVisible(AreaObj, outpt) = False Then Continue For
                    End If
                    '在多边形内部，那么要被切
                    If SubPts Is Nothing Then ReDim SubPts(1) Else ReDim Preserve SubPts(SubPts.Length + 1)
                    SubPts(SubPts.Length - 2) = LPs(subi)
                    SubPts(SubPts.Length - 1) = LPs(subi + 1)
                Next

                If SubPts Is Nothing Then Continue For
                '对多边形的线元素之间的线重新排序
                Dim SubRePts() As PointDouble = Nothing
                UnionLine(SubPts, SubRePts)
                For subi As Integer = 0 To SubRePts.Length - 1 Step 2
                    If LineObjs Is Nothing Then
                        ReDim LineObjs(0)
                    Else
                        ReDim Preserve LineObjs(LineObjs.Length)
                    End If
                    LineObjs(LineObjs.Length - 1) = ConstructGraphy(SubRePts(subi), SubRePts(subi + 1))
                Next
            Next
        ElseIf TypeOf AreaObj Is CADLib.ArcBlock Then

        End If
    End Sub
#End Region
    ''' <summary>
    ''' Performs the same split as the union branch above, but each crossing carries, in its flag,
    ''' the ObjCode of the union member that produced it. For each output piece, bpttypes and
    ''' epttypes report the flag of its start point and its end point.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Shared Sub LineOverLayGraphyInfo(ByVal LineObj As CADLib.PolyLineBlock, _
                             ByVal Mbr1 As CADLib.MBRDoubleVar, ByVal mbrcol1 As Collection, _
                             ByVal AreaObj As CADLib.GraphicsBlock, ByVal mbr2 As CADLib.MBRDoubleVar, _
                             ByVal Mbrcol2 As Collection, ByVal Path As System.Drawing.Drawing2D.GraphicsPath, ByVal IsLineOver As Boolean, _
                             ByRef LineObjs As CADLib.PolyLineBlock(), ByRef bpttypes() As Integer, ByRef epttypes() As Integer)
        ' LineObjs is cleared so that an early exit returns Nothing.
        LineObjs = Nothing
        If AreaObj Is Nothing Then Exit Sub
        If Not IsMbrOver(Mbr1, mbr2) Then Exit Sub
        Dim ps1 As CADLib.PointDouble() = LineObj.ps
        If ps1 Is Nothing Then Exit Sub
        If TypeOf AreaObj Is CADLib.PolyLineBlock Then
        ElseIf TypeOf AreaObj Is CADLib.UnionBlock Then
            For j As Integer = 0 To ps1.Length - 2
                Dim LPs(1) As PointDouble
                LPs(0) = ps1(j)
                LPs(1) = ps1(j + 1)

                Dim tmpArea As CADLib.GraphicsBlock = Nothing
                If Not IsLineOverMbr(ps1(j), ps1(j + 1), mbr2) Then Continue For
                For k As Integer = 1 To CType(AreaObj, CADLib.UnionBlock).data.Count
                    tmpArea = CType(CType(AreaObj, CADLib.UnionBlock).data.Item(k), CADLib.GraphicsBlock)

                    If Not IsLineOverMbr(ps1(j), ps1(j + 1), Mbrcol2.Item(k)) Then Continue For
                    If TypeOf tmpArea Is CADLib.PolyLineBlock Then
                        Dim Ipt As PointDouble = GetTowLineIntersecPt(ps1(j), ps1(j + 1), CType(tmpArea, CADLib.PolyLineBlock).ps(0), CType(tmpArea, CADLib.PolyLineBlock).ps(1))
                        If IsPtDblNothing(Ipt) Then Continue For
                        If IsSamePoint(Ipt, LPs(0)) Or IsSamePoint(Ipt, LPs(1)) Then Continue For
                        If IsLineLineBreak(ps1(j), ps1(j + 1), CType(tmpArea, PolyLineBlock).ps(0), CType(tmpArea, PolyLineBlock).ps(1), Ipt) Then
                            ReDim Preserve LPs(LPs.Length)
                            ' The flag is set before Ipt is stored in LPs, so the stored point
                            ' carries the member's code on to the kept pairs.
                            Ipt.flag = tmpArea.ObjCode
                            LPs(LPs.Length - 1) = Ipt
                        End If
                    Else
                        Dim ArcP0 As PointDouble = GetOriginPtByMbr(tmpArea.DblMbr)
                        Dim ArcR As Double = GetRadiusByMbr(tmpArea.DblMbr)
                        Dim A1 As Double = 360 - CType(tmpArea, ArcBlock).EndAng
                        Dim A2 As Double = 360 - CType(tmpArea, ArcBlock).StartAng
                        Dim Ipts() As PointDouble = Nothing
                        GetArcLineIntersectPt(ps1(j), ps1(j + 1), ArcP0, ArcR, A1, A2, Ipts)
                        If Ipts Is Nothing OrElse Ipts.Length < 2 Then Continue For
                        For subi = 0 To Ipts.Length - 1
                            If IsBreakArc(ArcP0, ArcR, A1, A2, Ipts(subi)) Then
                                If Not IsBreakLine(ps1(j), ps1(j + 1), Ipts(subi)) Then Continue For
                                If IsSamePoint(Ipts(subi), LPs(0)) Or IsSamePoint(Ipts(subi), LPs(1)) Then Continue For
                                ReDim Preserve LPs(LPs.Length)
                                ' The flag is written on the array element itself before that
                                ' element is stored in LPs.
                                Ipts(subi).flag = tmpArea.ObjCode
                                LPs(LPs.Length - 1) = Ipts(subi)
                            End If
                        Next
                    End If
                Next
                OrderLine(LPs, ps1(j), ps1(j + 1))
                If LPs Is Nothing Then Continue For
                Dim SubPt As PointDouble = Nothing
                Dim SubPts() As PointDouble = Nothing
                For subi = 0 To LPs.Length - 2
                    SubPt.X = (LPs(subi).X + LPs(subi + 1).X) / 2
                    SubPt.Y = (LPs(subi).Y + LPs(subi + 1).Y) / 2
                    Dim outpt As PointDouble = Nothing
                    If IsOnObjPath(AreaObj, LPs(subi), LPs(subi + 1), SubPt, outpt) Then
                        If IsLineOver = False Then Continue For
                    Else
                        If IsVisible(AreaObj, outpt) = False Then Continue For
                    End If

                    '在多边形内部，那么要被切
                    If SubPts Is Nothing Then ReDim SubPts(1) Else ReDim Preserve SubPts(SubPts.Length + 1)
                    SubPts(SubPts.Length - 2) = LPs(subi)
                    SubPts(SubPts.Length - 1) = LPs(subi + 1)
                Next

                If SubPts Is Nothing Then Continue For
                '对多边形的线元素之间的线重新排序
                Dim SubRePts() As PointDouble = Nothing
                UnionLine(SubPts, SubRePts)
                For subi As Integer = 0 To SubRePts.Length - 1 Step 2
                    If LineObjs Is Nothing Then
                        ReDim LineObjs(0)
                        ' The three arrays grow together so that index i of bpttypes and epttypes
                        ' describes LineObjs(i).
                        ReDim bpttypes(0)
                        ReDim epttypes(0)
                    Else
                        ReDim Preserve LineObjs(LineObjs.Length)
                        ReDim Preserve bpttypes(bpttypes.Length)
                        ReDim Preserve epttypes(epttypes.Length)
                    End If
                    LineObjs(LineObjs.Length - 1) = ConstructGraphy(SubRePts(subi), SubRePts(subi + 1))
                    ' A piece end that is an original segment end keeps whatever flag that point
                    ' of LineObj carried, while a crossing gives the member's ObjCode.
                    bpttypes(bpttypes.Length - 1) = SubRePts(subi).flag
                    epttypes(epttypes.Length - 1) = SubRePts(subi + 1).flag

                Next
            Next
        ElseIf TypeOf AreaObj Is CADLib.EllipseBlock Then
            Exit Sub
        ElseIf TypeOf AreaObj Is CADLib.ArcBlock Then

        End If
    End Sub
    ''' <summary>
    ''' 整理线元素的线段(当线段之间是同一个方向时，合并成一条线)
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Shared Sub UnionLine(ByRef ps() As PointDouble, ByRef rePs() As PointDouble)
        ' Joins start/end pairs, given in order along one line, wherever the end of one pair
        ' coincides with the start of the next, and writes the joined pairs to rePs.
        If ps Is Nothing Then Exit Sub
        rePs = Nothing
        ' A single pair has nothing to join, so rePs is set to ps itself.
        If ps.Length <= 2 Then rePs = ps : Exit Sub
        '默认情况下是已经排序的
        Dim sPs() As PointDouble = Nothing
        ' i visits each pair's end (1, 3, 5 and so on) and compares it with the next pair's start
        ' at i + 1. The last pair is never emitted inside the loop and is handled after it.
        For i As Integer = 1 To ps.Length - 2 Step 2
            If IsSamePoint(ps(i), ps(i + 1)) Then
                ' sPs is an open run: it starts as the current pair's start and the next pair's
                ' end, and each further match moves its end to ps(i + 2).
                If sPs Is Nothing Then ReDim sPs(1) : sPs(0) = ps(i - 1) : sPs(1) = ps(i + 2) Else sPs(1) = ps(i + 2)
            Else
                ' With no link, the current pair is emitted alone, or else the open run is closed
                ' and emitted, since its end was already moved to ps(i).
                If sPs Is Nothing Then
                    If rePs Is Nothing Then ReDim rePs(1) Else ReDim Preserve rePs(rePs.Length + 1)
                    rePs(rePs.Length - 2) = ps(i - 1)
                    rePs(rePs.Length - 1) = ps(i)
                Else
                    If rePs Is Nothing Then ReDim rePs(1) Else ReDim Preserve rePs(rePs.Length + 1)
                    rePs(rePs.Length - 2) = sPs(0)
                    rePs(rePs.Length - 1) = sPs(1)
                    sPs = Nothing
                End If
            End If
        Next
        ' A run still open when the loop ends reaches the final point and is emitted here.
        If sPs IsNot Nothing Then
            If rePs Is Nothing Then ReDim rePs(1) Else ReDim Preserve rePs(rePs.Length + 1)
            rePs(rePs.Length - 2) = sPs(0)
            rePs(rePs.Length - 1) = sPs(1)
        End If
        ' If the last emitted pair already ends at the final point, the last pair was absorbed
        ' into a run.
        If IsSamePoint(rePs(rePs.Length - 1), ps(ps.Length - 1)) Then Exit Sub
        ' Otherwise, the last emitted pair is either extended to the final point or the last pair
        ' is appended as its own pair.
        If IsSamePoint(rePs(rePs.Length - 1), ps(ps.Length - 2)) Then
            rePs(rePs.Length - 1) = ps(ps.Length - 1)
        Else
            ' Trace for A,B, B,C, D,E: at i = 1, B matches B and opens run A to C. At i = 3, C
            ' differs from D, so A to C is emitted. C is neither E nor D, so D to E is appended
            ' here, giving A,C, D,E.
            ReDim Preserve rePs(rePs.Length + 1)
            rePs(rePs.Length - 2) = ps(ps.Length - 2)
            rePs(rePs.Length - 1) = ps(ps.Length - 1)
        End If
    End Sub


#End Region
End Class
