' Geometric overlay operations on CAD outlines made of straight segments (PolyLineBlock), arcs
' (ArcBlock), composite UnionBlock shapes and EllipseBlock shapes, which are rebuilt as two
' half-circle arcs from their MBR centre and radius. To find an intersection area, each shape
' becomes a GraphicsPath and an MBR, and each shape's line and arc pieces are collected against
' the other's path. Those pieces go into GraphicsBlockDataClass and CloseClassNew, whose closed
' loops come back as UnionBlock areas; when no pieces are found, the code falls back to a
' full-containment check. BreakObjs splits segments and arcs at their mutual crossings so that
' loop finding sees shared vertices. Arc tests pass ComponentMath the angles mirrored as 360 minus
' the stored end and start. Result arrays grow one slot at a time with ReDim Preserve.
Imports CadLib
Imports System.Drawing.Drawing2D
Imports CadLib.PointDouble
Imports CadLib.LineDouble
Imports CadLib.MBRDoubleVar
Imports CadLib.PolyLineBlock
Imports CadLib.ArcBlock
Imports CadLib.EllipseBlock
Imports System.Runtime.CompilerServices
Partial Public Class OverlayClass
    '判断两个线是否重叠
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function IsOverLineGraphy(ByVal obj1 As GraphicsBlock, ByVal obj2 As GraphicsBlock) As Boolean
        ' A Nothing argument, or any pairing other than segment with segment or arc with arc,
        ' yields False.
        If obj1 Is Nothing Or obj2 Is Nothing Then Return False
        If TypeOf obj1 Is PolyLineBlock Then
            If TypeOf obj2 Is PolyLineBlock Then
                Dim begPt1 As PointDouble
                begPt1 = Nothing
                Dim endPt1 As PointDouble
                endPt1 = Nothing
                Dim begPt2 As PointDouble
                begPt2 = Nothing
                Dim endPt2 As PointDouble
                endPt2 = Nothing
                ' Each PolyLineBlock is reduced to the two points GetBegEndPoint gives, and a
                ' zero-length one whose begin equals its end is never reported as overlapping.
                obj1.GetBegEndPoint(begPt1, endPt1)
                If ComponentMath.IsSamePoint(begPt1, endPt1) Then Return False
                obj2.GetBegEndPoint(begPt2, endPt2)
                If ComponentMath.IsSamePoint(begPt2, endPt2) Then Return False
                ' Overlap of the two segments is decided solely by ComponentMath.IsLineCantionLine
                ' on the two endpoint pairs.
                If ComponentMath.IsLineCantionLine(begPt1, endPt1, begPt2, endPt2, False) Then Return True
            End If
            Return False
        ElseIf TypeOf obj1 Is ArcBlock Then
            If TypeOf obj2 Is ArcBlock Then
                Dim cenPt1 As PointDouble
                ' Centre and radius are derived from the arc's DblMbr through ComponentMath rather
                ' than read from the ArcBlock.
                cenPt1 = ComponentMath.GetOriginPtByMbr(obj1.DblMbr)
                Dim r1 As Double
                r1 = ComponentMath.GetRadiusByMbr(obj1.DblMbr)
                Dim startAng1 As Double
                Dim endAng1 As Double
                ' Angles are mirrored and swapped: StartAng 30 and EndAng 90 become the range 270
                ' to 330, the form every arc test in this file passes to ComponentMath.
                startAng1 = 360.0 - CType(obj1, ArcBlock).EndAng
                endAng1 = 360.0 - CType(obj1, ArcBlock).StartAng

                Dim cenPt2 As PointDouble
                cenPt2 = ComponentMath.GetOriginPtByMbr(obj2.DblMbr)
                Dim r2 As Double
                r2 = ComponentMath.GetRadiusByMbr(obj2.DblMbr)
                Dim startAng2 As Double
                Dim endAng2 As Double
                startAng2 = 360.0 - CType(obj2, ArcBlock).EndAng
                endAng2 = 360.0 - CType(obj2, ArcBlock).StartAng
                ' The result is True only when IsArcContainArc accepts the two mirrored arcs.
                If ComponentMath.IsArcContainArc(cenPt1, r1, startAng1, endAng1, cenPt2, r2, startAng2, endAng2) Then Return True
            End If
            Return False
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns 1 or 0 by probing a point 10 units from a corner vertex along the bisector of its
    ''' two edges and asking LayerObjectClass.IsVisible about that point for Obj; every other type
    ''' gives 1.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function GetObjSN(ByVal Obj As GraphicsBlock) As Integer
        If TypeOf Obj Is PolyLineBlock Then
            ' Only the first three vertices are used, with ps(1) as the corner, so the polyline
            ' must hold at least three points or the index throws.
            Dim ptL As PointDouble = CType(Obj, PolyLineBlock).ps(0)
            Dim ptM As PointDouble = CType(Obj, PolyLineBlock).ps(1)
            Dim ptR As PointDouble = CType(Obj, PolyLineBlock).ps(2)
            ' The probe direction is angL plus half the corner angle: with angL 0 and a 90 degree
            ' corner the point lies at 45 degrees, 10 units from ptM.
            Dim ang As Double = ComponentMath.GetTowLinesAngle(ptL, ptR, ptM)
            Dim angL As Double = ComponentMath.GetLineAngle(ptL, ptM)
            Dim ptIn As PointDouble = ComponentMath.GetExtendPt(ptM, ang / 2 + angL, 10)
            If LayerObjectClass.IsVisible(Obj, ptIn) Then
                Return 1
            Else
                Return 0
            End If
        ElseIf TypeOf Obj Is UnionBlock Then
            ' A union is treated as two connected edges taken from data indices 1 and 2; any other
            ' members are ignored.
            Dim obj1 As GraphicsBlock = CType(Obj, UnionBlock).data(1)
            Dim obj2 As GraphicsBlock = CType(Obj, UnionBlock).data(2)
            Dim begPt1 As PointDouble
            begPt1 = Nothing
            Dim endPt1 As PointDouble
            endPt1 = Nothing
            Dim begPt2 As PointDouble
            begPt2 = Nothing
            Dim endPt2 As PointDouble
            endPt2 = Nothing
            obj1.GetBegEndPoint(begPt1, endPt1)
            obj2.GetBegEndPoint(begPt2, endPt2)
            Dim ptL, ptM, ptR As PointDouble
            ' The shared vertex becomes ptM and the two far ends become ptL and ptR; the branches
            ' cover which endpoints coincide.
            If ComponentMath.IsSamePoint(begPt1, begPt2) Then
                ptL = endPt1
                ptM = begPt1
                ptR = endPt2
            ElseIf ComponentMath.IsSamePoint(begPt1, endPt2) Then
                ptL = endPt1
                ptM = begPt1
                ptR = begPt2
            ElseIf ComponentMath.IsSamePoint(endPt1, begPt2) Then
                ptL = begPt1
                ptM = endPt1
                ptR = endPt2
            Else
                ptL = begPt1
                ptM = endPt1
                ptR = begPt2
            End If
            Dim ang As Double = ComponentMath.GetTowLinesAngle(ptL, ptR, ptM)
            Dim angL As Double = ComponentMath.GetLineAngle(ptL, ptM)
            Dim ptIn As PointDouble = ComponentMath.GetExtendPt(ptM, ang / 2 + angL, 10)
            If LayerObjectClass.IsVisible(Obj, ptIn) Then
                Return 1
            Else
                Return 0
            End If

        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' 获取两个物件的重叠图形
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Sub GetOverGraphy(ByVal CadObj As CadCore, ByVal Obj1 As GraphicsBlock, ByVal Obj2 As GraphicsBlock, ByRef UnionObjs() As UnionBlock)
        ' Cleared first, so every early exit reports no overlap area.
        UnionObjs = Nothing
        If Obj1 Is Nothing Or Obj2 Is Nothing Then Exit Sub
        ' The ellipse is replaced by a union of two arcs, 0 to 180 and 180 to 360, built from one
        ' centre and one radius, so later steps see arcs instead.
        If TypeOf Obj1 Is EllipseBlock Then
            Dim cenPt As PointDouble = ComponentMath.GetOriginPtByMbr(Obj1.DblMbr)
            Dim r As Double = ComponentMath.GetRadiusByMbr(Obj1.DblMbr)
            Dim ellArcObjs(1) As ArcBlock
            ellArcObjs(0) = LayerObjectClass.ConstructGraphy(cenPt, r, 0, 180)
            ellArcObjs(1) = LayerObjectClass.ConstructGraphy(cenPt, r, 180, 360)
            Obj1 = LayerObjectClass.ConstructGraphy(Nothing, ellArcObjs)
        End If
        If TypeOf Obj2 Is EllipseBlock Then
            Dim cenPt As PointDouble = ComponentMath.GetOriginPtByMbr(Obj2.DblMbr)
            Dim r As Double = ComponentMath.GetRadiusByMbr(Obj2.DblMbr)
            Dim ellArcObjs(1) As ArcBlock
            ellArcObjs(0) = LayerObjectClass.ConstructGraphy(cenPt, r, 0, 180)
            ellArcObjs(1) = LayerObjectClass.ConstructGraphy(cenPt, r, 180, 360)
            Obj2 = LayerObjectClass.ConstructGraphy(Nothing, ellArcObjs)
        End If

        Dim GraphP1 As GraphicsPath = Nothing
        ' Each shape is turned into a GraphicsPath for the piece tests; if the second conversion
        ' fails, the first path is disposed before leaving.
        LayerObjectClass.GraphyTransPath(Obj1, GraphP1)
        If GraphP1 Is Nothing Then Exit Sub
        Dim GraphP2 As GraphicsPath = Nothing
        LayerObjectClass.GraphyTransPath(Obj2, GraphP2)
        If GraphP2 Is Nothing Then
            GraphP1.Dispose()
            Exit Sub
        End If

        Dim lineObjs() As PolyLineBlock = Nothing
        Dim lineObjs1() As PolyLineBlock = Nothing
        Dim arcObjs() As ArcBlock = Nothing
        Dim arcObjs1() As ArcBlock = Nothing
        Dim ps1 As Collection = Nothing
        ' GetMbrByAreaObj returns the shape's bounding rectangle and fills its point collection,
        ' and both are handed to GetOverLineArc.
        Dim mbr1 As MBRDoubleVar = GetMbrByAreaObj(Obj1, ps1)
        Dim ps2 As Collection = Nothing
        Dim mbr2 As MBRDoubleVar = GetMbrByAreaObj(Obj2, ps2)

        ' This runs in both directions, so the outline gets edges from both shapes. Obj1's pieces
        ' are tested against Obj2's path into lineObjs and arcObjs, and Obj2's against Obj1's path
        ' into lineObjs1 and arcObjs1. The paths are disposed only after both calls.
        GetOverLineArc(Obj1, mbr1, ps1, Obj2, mbr2, ps2, GraphP2, lineObjs, arcObjs, True)
        GetOverLineArc(Obj2, mbr2, ps2, Obj1, mbr1, ps1, GraphP1, lineObjs1, arcObjs1, True)

        GraphP1.Dispose()
        GraphP1 = Nothing
        GraphP2.Dispose()
        GraphP2 = Nothing
        ' When neither side yields a piece, the only overlap left is one shape lying wholly inside
        ' the other. That is checked first cheaply by MBR and then by
        ' LayerObjectClass.IsFullContain.
        If lineObjs Is Nothing AndAlso lineObjs1 Is Nothing AndAlso arcObjs Is Nothing AndAlso arcObjs1 Is Nothing Then
            ' If Obj1 lies inside Obj2, the overlap is Obj1 itself, returned as a single
            ' UnionBlock.
            If mbr2.FullContain(mbr1) Then
                If LayerObjectClass.IsFullContain(Obj2, Obj1) Then
                    If TypeOf Obj1 Is UnionBlock Then
                        ReDim UnionObjs(0)
                        UnionObjs(0) = Obj1
                    ElseIf TypeOf Obj1 Is EllipseBlock Then
                        Dim cenPt As PointDouble = ComponentMath.GetOriginPtByMbr(Obj1.DblMbr)
                        Dim r As Double = ComponentMath.GetRadiusByMbr(Obj1.DblMbr)
                        Dim arc1 As ArcBlock = LayerObjectClass.ConstructGraphy(cenPt, r, 0, 180)
                        Dim arc2 As ArcBlock = LayerObjectClass.ConstructGraphy(cenPt, r, 180, 360)
                        Dim arcs(1) As ArcBlock
                        arcs(0) = arc1
                        arcs(1) = arc2
                        Dim obj As UnionBlock = LayerObjectClass.ConstructGraphy(Nothing, arcs)
                        ReDim UnionObjs(0)
                        UnionObjs(0) = obj
                    Else
                        ' A plain polyline is split into one segment per consecutive vertex pair,
                        ' so four points give three segments, and those segments are joined into a
                        ' union.
                        Dim polyObjs(CType(Obj1, PolyLineBlock).ps.Length - 2) As PolyLineBlock
                        Dim obj As UnionBlock
                        For i As Integer = 0 To CType(Obj1, PolyLineBlock).ps.Length - 2
                            polyObjs(i) = LayerObjectClass.ConstructGraphy(CType(Obj1, PolyLineBlock).ps(i), CType(Obj1, PolyLineBlock).ps(i + 1))
                        Next
                        obj = LayerObjectClass.ConstructGraphy(polyObjs, Nothing)
                        If obj Is Nothing Then
                            Exit Sub
                        End If
                        ReDim UnionObjs(0)
                        UnionObjs(0) = obj
                    End If
                End If
            ElseIf mbr1.FullContain(mbr2) Then
                If LayerObjectClass.IsFullContain(Obj1, Obj2) Then
                    If TypeOf Obj2 Is UnionBlock Then
                        ReDim UnionObjs(0)
                        UnionObjs(0) = Obj2
                    ElseIf TypeOf Obj2 Is EllipseBlock Then
                        Dim cenPt As PointDouble = ComponentMath.GetOriginPtByMbr(Obj1.DblMbr)
                        Dim r As Double = ComponentMath.GetRadiusByMbr(Obj1.DblMbr)
                        Dim arc1 As ArcBlock = LayerObjectClass.ConstructGraphy(cenPt, r, 0, 180)
                        Dim arc2 As ArcBlock = LayerObjectClass.ConstructGraphy(cenPt, r, 180, 360)
                        Dim arcs(1) As ArcBlock
                        arcs(0) = arc1
                        arcs(1) = arc2
                        Dim obj As UnionBlock = LayerObjectClass.ConstructGraphy(Nothing, arcs)
                        ReDim UnionObjs(0)
                        UnionObjs(0) = obj
                    Else
                        Dim polyObjs(CType(Obj2, PolyLineBlock).ps.Length - 2) As PolyLineBlock
                        Dim obj As UnionBlock
                        For i As Integer = 0 To CType(Obj2, PolyLineBlock).ps.Length - 2
                            polyObjs(i) = LayerObjectClass.ConstructGraphy(CType(Obj2, PolyLineBlock).ps(i), CType(Obj2, PolyLineBlock).ps(i + 1))
                        Next
                        obj = LayerObjectClass.ConstructGraphy(polyObjs, Nothing)
                        If obj Is Nothing Then
                            Exit Sub
                        End If
                        ReDim UnionObjs(0)
                        UnionObjs(0) = LayerObjectClass.ConstructGraphy(polyObjs, Nothing)
                    End If
                End If
            End If
            ' With no crossing pieces and no containment, UnionObjs stays Nothing.
            Exit Sub
        End If
        ' All four piece lists are loaded into one graph, so CloseClassNew searches its key list
        ' and block info for closed loops.
        Dim graphyDataClass As New GraphicsBlockDataClass
        graphyDataClass.DrawObj(lineObjs)
        graphyDataClass.DrawObj(arcObjs)
        graphyDataClass.DrawObj(lineObjs1)
        graphyDataClass.DrawObj(arcObjs1)
        Dim closeClass As New CloseClassNew
        Dim closeObjs() As Collection = Nothing
        closeClass.SetData(graphyDataClass.Tkeylist, graphyDataClass.BlockInfoDic)
        closeClass.GetAllClose(closeObjs)
        ' Each closed loop becomes one UnionBlock appended to the result, so two loops give an
        ' array of length two.
        If Not closeObjs Is Nothing Then
            For i As Integer = 0 To closeObjs.Length - 1
                Dim uObj As UnionBlock = Nothing
                closeClass.UnionPsToUnion(closeObjs(i), uObj)
                If UnionObjs Is Nothing Then
                    ReDim UnionObjs(0)
                Else
                    ReDim Preserve UnionObjs(UnionObjs.Length)
                End If
                UnionObjs(UnionObjs.Length - 1) = uObj
            Next
        End If
        closeClass = Nothing
    End Sub

    ''' <summary>
    ''' Builds closed areas from an arbitrary set of edges, using the same GraphicsBlockDataClass
    ''' and CloseClassNew steps as the end of GetOverGraphy. unionObjs is Nothing when destObjs is
    ''' Nothing or when no loop closes.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Sub GetOverGraphyObjs(ByVal CadObj As CadCore, ByVal destObjs() As GraphicsBlock, ByRef unionObjs() As UnionBlock)
        unionObjs = Nothing
        If destObjs Is Nothing Then Exit Sub

        Dim graphyDataClass As New GraphicsBlockDataClass
        graphyDataClass.DrawObj(destObjs)
        Dim closeClass As New CloseClassNew
        Dim closeObjs() As Collection = Nothing
        closeClass.SetData(graphyDataClass.Tkeylist, graphyDataClass.BlockInfoDic)
        closeClass.GetAllClose(closeObjs)
        If closeObjs Is Nothing Then Exit Sub

        For i As Integer = 0 To closeObjs.Length - 1
            Dim uObj As UnionBlock = Nothing
            closeClass.UnionPsToUnion(closeObjs(i), uObj)
            ' The array grows by one per loop and keeps its earlier entries.
            If unionObjs Is Nothing Then
                ReDim unionObjs(0)
            Else
                ReDim Preserve unionObjs(unionObjs.Length)
            End If
            unionObjs(unionObjs.Length - 1) = uObj
        Next
        closeClass = Nothing
    End Sub

    ''' <summary>
    ''' Splits every segment and arc at the points where it crosses the others, so edges that meet
    ''' mid-span share a vertex. Results are appended to reLineObjs and reArcObjs, which are never
    ''' cleared here, so pass Nothing to receive only this call's pieces.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Sub BreakObjs(ByVal lineObjs() As PolyLineBlock, ByVal arcObjs() As ArcBlock, ByRef reLineObjs() As PolyLineBlock, ByRef reArcObjs() As ArcBlock)
        Dim psCol As New Collection
        Dim keyList As New ArrayList
        Dim closeObjs() As Collection = Nothing
        Dim reKeyList As New ArrayList
        If Not lineObjs Is Nothing Then
            For i As Integer = 0 To lineObjs.Length - 1
                Dim mbr1 As MBRDoubleVar = lineObjs(i).DblMbr
                Dim begPt1 As PointDouble
                begPt1 = Nothing
                Dim endPt1 As PointDouble
                endPt1 = Nothing
                lineObjs(i).GetBegEndPoint(begPt1, endPt1)
                ' pts starts with the segment's own ends and then gathers interior cut points.
                Dim pts(1) As PointDouble
                pts(0) = begPt1
                pts(1) = endPt1
                For j As Integer = 0 To lineObjs.Length - 1
                    If i = j Then Continue For
                    Dim mbr2 As MBRDoubleVar = lineObjs(j).DblMbr
                    ' IsMbrOver skips pairs whose bounding rectangles do not meet, before any
                    ' intersection is computed.
                    If Not IsMbrOver(mbr1, mbr2) Then Continue For
                    Dim begPt2, endPt2 As PointDouble
                    begPt2 = Nothing
                    endPt2 = Nothing
                    lineObjs(j).GetBegEndPoint(begPt2, endPt2)
                    Dim interPt As PointDouble = ComponentMath.GetTowLineIntersecPt(begPt1, endPt1, begPt2, endPt2)
                    If ComponentMath.IsPtDblNothing(interPt) Then Continue For
                    ' Crossings at this segment's own endpoints are ignored because they would
                    ' produce zero-length pieces, and IsLineLineBreak must also accept the
                    ' crossing.
                    If ComponentMath.IsSamePoint(interPt, begPt1) Or ComponentMath.IsSamePoint(interPt, endPt1) Then Continue For
                    If Not ComponentMath.IsLineLineBreak(begPt1, endPt1, begPt2, endPt2, interPt) Then Continue For
                    ReDim Preserve pts(pts.Length)
                    pts(pts.Length - 1) = interPt
                Next
                If Not arcObjs Is Nothing Then
                    For j As Integer = 0 To arcObjs.Length - 1
                        Dim mbr2 As MBRDoubleVar = arcObjs(j).DblMbr
                        If Not IsMbrOver(mbr1, mbr2) Then Continue For
                        Dim arc1 As ArcBlock = arcObjs(j)
                        Dim arcCen As PointDouble = ComponentMath.GetOriginPtByMbr(arc1.DblMbr)
                        Dim r As Double = ComponentMath.GetRadiusByMbr(arc1.DblMbr)
                        Dim startAng As Double = 360.0 - arc1.EndAng
                        Dim endAng As Double = 360.0 - arc1.StartAng
                        Dim interPts() As PointDouble = Nothing
                        ComponentMath.GetArcLineIntersectPt(begPt1, endPt1, arcCen, r, startAng, endAng, interPts)
                        ' An arc is used only when GetArcLineIntersectPt returns at least two
                        ' points. Each point must pass IsBreakArc and IsBreakLine and must differ
                        ' from the segment's ends.
                        If interPts Is Nothing OrElse interPts.Length < 2 Then Continue For
                        For k As Integer = 0 To interPts.Length - 1
                            If Not ComponentMath.IsBreakArc(arcCen, r, startAng, endAng, interPts(k)) Then Continue For
                            If Not ComponentMath.IsBreakLine(begPt1, endPt1, interPts(k)) Then Continue For
                            If ComponentMath.IsSamePoint(interPts(k), pts(0)) Or ComponentMath.IsSamePoint(interPts(k), pts(1)) Then Continue For
                            ReDim Preserve pts(pts.Length)
                            pts(pts.Length - 1) = interPts(k)
                        Next
                    Next
                End If
                ' OrderLine arranges the points between begPt1 and endPt1, and each consecutive
                ' pair then becomes a new segment, so n points give n minus 1 pieces.
                OrderLine(pts, begPt1, endPt1)

                For j As Integer = 0 To pts.Length - 2
                    If reLineObjs Is Nothing Then
                        ReDim reLineObjs(0)
                    Else
                        ReDim Preserve reLineObjs(reLineObjs.Length)
                    End If
                    reLineObjs(reLineObjs.Length - 1) = LayerObjectClass.ConstructGraphy(pts(j), pts(j + 1))
                Next

            Next
        End If
        If Not arcObjs Is Nothing Then
            For l As Integer = 0 To arcObjs.Length - 1
                Dim mbr1 As MBRDoubleVar = arcObjs(l).DblMbr
                Dim begPt1, endPt1 As PointDouble
                begPt1 = Nothing
                endPt1 = Nothing
                arcObjs(l).GetBegEndPoint(begPt1, endPt1)
                Dim arcCen As PointDouble = ComponentMath.GetOriginPtByMbr(arcObjs(l).DblMbr)
                Dim Arc_r As Double = ComponentMath.GetRadiusByMbr(arcObjs(l).DblMbr)
                Dim startAng As Double = 360.0 - arcObjs(l).EndAng
                Dim endAng As Double = 360.0 - arcObjs(l).StartAng
                ' arcPt starts with the arc's end points and collects cut points from segments and
                ' other arcs.
                Dim arcPt As PointDouble() = {begPt1, endPt1}
                If Not lineObjs Is Nothing Then
                    For i As Integer = 0 To lineObjs.Length - 1
                        Dim mbr2 As MBRDoubleVar = lineObjs(i).DblMbr
                        If Not IsMbrOver(mbr1, mbr2) Then Continue For
                        Dim begPt2, endPt2 As PointDouble
                        begPt2 = Nothing
                        endPt2 = Nothing
                        lineObjs(i).GetBegEndPoint(begPt2, endPt2)
                        Dim interPts() As PointDouble = Nothing
                        ComponentMath.GetArcLineIntersectPt(begPt2, endPt2, arcCen, Arc_r, startAng, endAng, interPts)
                        If interPts Is Nothing OrElse interPts.Length < 2 Then Continue For
                        For k As Integer = 0 To interPts.Length - 1
                            If Not ComponentMath.IsBreakArc(arcCen, Arc_r, startAng, endAng, interPts(k)) Then Continue For
                            If Not ComponentMath.IsBreakLine(begPt2, endPt2, interPts(k)) Then Continue For
                            If ComponentMath.IsSamePoint(interPts(k), arcPt(0)) Or ComponentMath.IsSamePoint(interPts(k), arcPt(1)) Then Continue For
                            ReDim Preserve arcPt(arcPt.Length)
                            arcPt(arcPt.Length - 1) = interPts(k)
                        Next
                    Next
                End If
                For i As Integer = 0 To arcObjs.Length - 1
                    If l = i Then Continue For
                    Dim mbr2 As MBRDoubleVar = arcObjs(i).DblMbr
                    If Not IsMbrOver(mbr1, mbr2) Then Continue For
                    Dim arc2 As ArcBlock = arcObjs(i)
                    Dim arc2Cen As PointDouble = ComponentMath.GetOriginPtByMbr(arc2.DblMbr)
                    Dim arc_2_ro As Double = ComponentMath.GetRadiusByMbr(arc2.DblMbr)
                    Dim start_2_ang As Double = 360.0 - arc2.EndAng
                    Dim end_2_ang As Double = 360.0 - arc2.StartAng
                    ' For arcs that IsArcParallel reports as parallel, with 2 passed as its last
                    ' argument, the other arc's end points are used as cuts. A point is used only
                    ' where it passes IsBreakArc on both arcs.
                    If ComponentMath.IsArcParallel(arcCen, Arc_r, startAng, endAng, arc2Cen, arc_2_ro, 2) Then
                        Dim arcpt2(1) As PointDouble
                        arc2.GetBegEndPoint(arcpt2(0), arcpt2(1))
                        For m As Integer = 0 To arcpt2.Length - 1
                            If Not ComponentMath.IsBreakArc(arcCen, Arc_r, startAng, endAng, arcpt2(m)) Then Continue For
                            If Not ComponentMath.IsBreakArc(arc2Cen, arc_2_ro, start_2_ang, end_2_ang, arcpt2(m)) Then Continue For
                            If ComponentMath.IsSamePoint(arcpt2(m), arcPt(0)) Or ComponentMath.IsSamePoint(arcpt2(m), arcPt(1)) Then Continue For
                            ReDim Preserve arcPt(arcPt.Length)
                            arcPt(arcPt.Length - 1) = arcpt2(m)
                        Next
                    Else
                        ' Otherwise the two circles are intersected, and, as with segments, fewer
                        ' than two points skips the pair.
                        Dim int_Pts() As PointDouble = Nothing
                        ComponentMath.GetTowArcIntersectPt(arcCen, Arc_r, arc2Cen, arc_2_ro, int_Pts)
                        If int_Pts Is Nothing OrElse int_Pts.Length < 2 Then Continue For
                        For m As Integer = 0 To int_Pts.Length - 1
                            If Not ComponentMath.IsBreakArc(arcCen, Arc_r, startAng, endAng, int_Pts(m)) Then Continue For
                            If Not ComponentMath.IsBreakArc(arc2Cen, arc_2_ro, 360.0 - arc2.EndAng, 360.0 - arc2.StartAng, int_Pts(m)) Then Continue For
                            If ComponentMath.IsSamePoint(int_Pts(m), arcPt(0)) Or ComponentMath.IsSamePoint(int_Pts(m), arcPt(1)) Then Continue For
                            ReDim Preserve arcPt(arcPt.Length)
                            arcPt(arcPt.Length - 1) = int_Pts(m)
                        Next
                    End If
                Next
                ' OrderArc arranges arcPt along arcObjs(l), so that consecutive points bound
                ' sub-arcs.
                OrderArc(arcPt, arcObjs(l))
                For j As Integer = 0 To arcPt.Length - 2
                    ' Sub-arc angles come from GetLineAngle between each point and the centre.
                    ' When the start exceeds the end, 360 is added to the end, so 350 and 20
                    ' become 350 and 380, a 30 degree span.
                    Dim begAng As Double = ComponentMath.GetLineAngle(arcPt(j), arcCen)
                    Dim endAng_1 As Double = ComponentMath.GetLineAngle(arcPt(j + 1), arcCen)
                    If begAng > endAng_1 Then
                        endAng_1 += 360
                    End If
                    If reArcObjs Is Nothing Then
                        ReDim reArcObjs(0)
                    Else
                        ReDim Preserve reArcObjs(reArcObjs.Length)
                    End If
                    ' These angles go to ConstructGraphy as computed, without the 360-minus
                    ' mirroring used in the tests above.
                    reArcObjs(reArcObjs.Length - 1) = LayerObjectClass.ConstructGraphy(arcCen, Arc_r, begAng, endAng_1)
                Next
            Next
        End If

    End Sub


    ''' <summary>
    ''' 获取不重叠的图形,不带只有一个点相连的物体
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Sub GetNotOverGraphy1(ByVal CadObj As CadCore, ByVal Obj1 As GraphicsBlock, ByVal Obj2 As GraphicsBlock, ByRef UnionObjs() As UnionBlock)
        ' Cleared first, so a Nothing input returns Nothing.
        UnionObjs = Nothing
        If Obj1 Is Nothing Or Obj2 Is Nothing Then Exit Sub
        Dim notOverObjs1() As GraphicsBlock = Nothing
        Dim notOverObjs2() As GraphicsBlock = Nothing
        ' Obj1's remaining pieces come from GetOverNotObj1Line, and Obj2's come from
        ' GetNotOverObj1Line with the arguments swapped. ConstructAreaGraphy then builds areas
        ' from both lists.
        GetOverNotObj1Line(CadObj, Obj1, Obj2, notOverObjs1)
        GetNotOverObj1Line(CadObj, Obj2, Obj1, notOverObjs2)
        ConstructAreaGraphy(notOverObjs1, notOverObjs2, UnionObjs)
    End Sub

    ''' <summary>
    ''' Works like GetNotOverGraphy1, but takes Obj1's pieces from GetNotOverObjLine. The built
    ''' areas are then passed with Obj2 through GetRidOfObj2, whose output becomes the result.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Sub GetNotOverGraphy2(ByVal CadObj As CadCore, ByVal Obj1 As GraphicsBlock, ByVal Obj2 As GraphicsBlock, ByRef graphys() As UnionBlock)
        ' A Nothing input returns before graphys is reset, leaving the caller's array as it was
        ' passed.
        If Obj1 Is Nothing Or Obj2 Is Nothing Then Exit Sub
        Dim notOverObjs1() As GraphicsBlock = Nothing
        Dim notOverObjs2() As GraphicsBlock = Nothing
        GetNotOverObjLine(CadObj, Obj1, Obj2, notOverObjs1)
        GetNotOverObj1Line(CadObj, Obj2, Obj1, notOverObjs2)
        Dim objs() As UnionBlock = Nothing
        ConstructAreaGraphy(notOverObjs1, notOverObjs2, objs)
        graphys = Nothing
        ' When no area is built, graphys stays Nothing and GetRidOfObj2 is not called.
        If objs Is Nothing Then
            Exit Sub
        End If
        GetRidOfObj2(objs, Obj2, graphys)
    End Sub

    ''' <summary>
    ''' Converts each point collection into a UnionBlock through LayerObjectClass.PsTransToUnion,
    ''' using the shared PubModule.CadObj and mode 1. Collections it rejects are skipped, so the
    ''' result may be shorter than ps or Nothing.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Sub PsTransToUnions(ByVal ps() As Collection, ByRef UnionObjs() As UnionBlock)
        UnionObjs = Nothing
        ' ps must not be Nothing, since its Length is read directly; an empty array leaves
        ' UnionObjs as Nothing.
        For i As Integer = 0 To ps.Length - 1
            Dim uObj As UnionBlock = Nothing
            If Not LayerObjectClass.PsTransToUnion(PubModule.CadObj, ps(i), uObj, 1) Then Continue For
            If UnionObjs Is Nothing Then
                ReDim UnionObjs(0)
            Else
                ReDim Preserve UnionObjs(UnionObjs.Length)
            End If
            UnionObjs(UnionObjs.Length - 1) = uObj
        Next
    End Sub
End Class
