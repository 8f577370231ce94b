' Splits a line, arc or union figure against a second figure and keeps either the pieces that
' overlap it or the pieces that lie outside a closed area. The public Get* dispatchers look at the
' first figure's concrete type and pass the call to a type-specific routine, which fills the ByRef
' PolyLineBlock and ArcBlock arrays. LineNotOverLayGraphy does its work by cutting each segment at
' every crossing with the area's boundary, sorting the cut points, then testing the midpoint of
' each piece. Its surviving pieces are merged with UnionLine and rebuilt as two-point polylines.
' FilterOverLineArc separately replaces a list of figures with the parts that one set of segments
' does not cover.
Imports System.Drawing.Drawing2D
Imports CadLib

Partial Public Class OverlayClass
#Region "在AreaObj内的线部分"
    ''' <summary>
    ''' Dispatches on obj1's runtime type; for a type with no branch the ByRef outputs are left
    ''' exactly as the caller passed them.
    ''' </summary>
    Public Shared Sub GetOverLineArc(obj1 As GraphicsBlock, mbr1 As MBRDoubleVar, mbrcol1 As Collection, obj2 As GraphicsBlock, mbr2 As MBRDoubleVar,
                                     mbrcol2 As Collection, path2 As GraphicsPath, ByRef LineObjs As PolyLineBlock(), ByRef ArcObjs As ArcBlock(), IsLineOver As Boolean)
        If TypeOf obj1 Is PolyLineBlock Then
            LineOverLayGraphy(obj1, mbr1, mbrcol1, obj2, mbr2, mbrcol2, path2, IsLineOver, LineObjs, ArcObjs)
        ElseIf TypeOf obj1 Is UnionBlock Then
            UnionOverLayGraphy(obj1, mbr1, mbrcol1, obj2, mbr2, mbrcol2, path2, IsLineOver, LineObjs, ArcObjs)
        ElseIf TypeOf obj1 Is ArcBlock Then
            ' Angles are mirrored to the opposite sense before use: StartAng 30 and EndAng 120
            ' give a span from 240 to 330.
            Dim arcobj1 As ArcBlock = obj1
            Dim aaddbpt As Double = 360 - arcobj1.EndAng
            Dim aaddept As Double = 360 - arcobj1.StartAng
            ' The difference of the mirrored values equals EndAng minus StartAng, so 360 marks a
            ' full circle, e.g. StartAng 0 and EndAng 360 give 0 and 360.
            If aaddept - aaddbpt = 360 Then
                Dim ptC As PointDouble = ComponentMath.GetOriginPtByMbr(obj1.DblMbr)
                Dim radius As Double = ComponentMath.GetRadiusByMbr(obj1.DblMbr)
                ' A full circle is handed on as two half-circle arcs, 0 to 180 and 180 to 360,
                ' built from the same centre and radius taken from the bounding rectangle.
                Dim obj1Temp As ArcBlock = LayerObjectClass.ConstructGraphy(ptC, radius, 0, 180)
                Dim obj1Temp2 As ArcBlock = LayerObjectClass.ConstructGraphy(ptC, radius, 180, 360)

                Dim arcobjs1() As ArcBlock = Nothing
                Dim arcobjs2() As ArcBlock = Nothing
                ' Each half gets its own result array so the two outputs can be joined afterwards
                ' without one overwriting the other.
                ArcOverLayGraphy(obj1Temp, mbr1, mbrcol1, obj2, mbr2, mbrcol2, path2, IsLineOver, arcobjs1)
                ArcOverLayGraphy(obj1Temp2, mbr1, mbrcol1, obj2, mbr2, mbrcol2, path2, IsLineOver, arcobjs2)

                ' Any value the caller passed in ArcObjs is discarded; with no pieces from either
                ' half it comes back as Nothing.
                ArcObjs = Nothing
                If arcobjs1 IsNot Nothing Then
                    ' Grows the array by one slot per arc, so the first half's pieces come first,
                    ' followed by the second half's.
                    For Each arc In arcobjs1
                        If ArcObjs Is Nothing Then
                            ReDim ArcObjs(0)
                        Else
                            ReDim Preserve ArcObjs(ArcObjs.Length)
                        End If
                        ArcObjs(ArcObjs.Length - 1) = arc
                    Next
                End If
                If arcobjs2 IsNot Nothing Then
                    For Each arc In arcobjs2
                        If ArcObjs Is Nothing Then
                            ReDim ArcObjs(0)
                        Else
                            ReDim Preserve ArcObjs(ArcObjs.Length)
                        End If
                        ArcObjs(ArcObjs.Length - 1) = arc
                    Next
                End If
            Else
                ArcOverLayGraphy(obj1, mbr1, mbrcol1, obj2, mbr2, mbrcol2, path2, IsLineOver, ArcObjs)
            End If
        ElseIf TypeOf obj1 Is EllipseBlock Then
            EllipOverLayGraphy(obj1, mbr1, mbrcol1, obj2, mbr2, mbrcol2, path2, IsLineOver, ArcObjs)
        End If
    End Sub
    ''' <summary>
    ''' Same dispatch as GetOverLineArc, with added arrays for the type codes of each piece's begin
    ''' and end points. UnionBlock and EllipseBlock inputs do nothing and leave every output
    ''' untouched.
    ''' </summary>
    Public Shared Sub GetOverLineArcInfo(obj1 As GraphicsBlock, mbr1 As MBRDoubleVar, mbrcol1 As Collection, obj2 As GraphicsBlock, mbr2 As MBRDoubleVar,
                                     mbrcol2 As Collection, path2 As GraphicsPath, ByRef LineObjs As PolyLineBlock(), ByRef ArcObjs As ArcBlock(), IsLineOver As Boolean,
                                     ByRef linebpttypes As Integer(), ByRef lineepttypes As Integer(), ByRef arcbpttypes As Integer(), ByRef arcepttypes As Integer())
        If TypeOf obj1 Is PolyLineBlock Then
            LineOverLayGraphyInfo(obj1, mbr1, mbrcol1, obj2, mbr2, mbrcol2, path2, IsLineOver, LineObjs, linebpttypes, lineepttypes)
        ElseIf TypeOf obj1 Is UnionBlock Then

        ElseIf TypeOf obj1 Is ArcBlock Then
            ArcOverLayGraphyInfo(obj1, mbr1, mbrcol1, obj2, mbr2, mbrcol2, path2, IsLineOver, ArcObjs, arcbpttypes, arcepttypes)
        ElseIf TypeOf obj1 Is EllipseBlock Then

        End If
    End Sub
#End Region

#Region "两多段线打断"

    ''' <summary>
    ''' For each figure in LineArcObjs, it looks for the first figure in Objs whose path it lies on.
    ''' When both are polylines, the parts of that Objs figure that the segment does not cover are
    ''' kept. A LineArcObjs figure that matches nothing is kept itself. Objs is then replaced by the
    ''' collected list, so Objs entries never matched are not carried over. A Nothing input on
    ''' either side leaves Objs unchanged.
    ''' </summary>
    Private Shared Sub FilterOverLineArc(LineArcObjs As GraphicsBlock(), ByRef Objs As GraphicsBlock())
        If Objs Is Nothing Then Return
        If LineArcObjs Is Nothing Then Return
        Dim objsTemp As GraphicsBlock() = Nothing
        For iCur = 0 To LineArcObjs.Length - 1
            Dim obj1 As GraphicsBlock = LineArcObjs(iCur)
            Dim bpt1 As New PointDouble
            Dim ept1 As New PointDouble
            obj1.GetBegEndPoint(bpt1, ept1)
            Dim i As Integer = 0
            For i = 0 To Objs.Length - 1
                Dim obj2 As GraphicsBlock = Objs(i)
                If IsOnObjPath(obj2, obj1) Then
                    ' Only the polyline/polyline case yields pieces; the arc/arc branch is empty,
                    ' so the search simply moves on to the next entry in Objs.
                    If TypeOf obj1 Is PolyLineBlock AndAlso TypeOf obj2 Is PolyLineBlock Then
                        Dim pts(3) As PointDouble
                        pts(0) = bpt1
                        pts(1) = ept1
                        obj2.GetBegEndPoint(pts(2), pts(3))

                        ' With obj1 from (2,0) to (5,0) and obj2 from (0,0) to (10,0), ordering
                        ' from obj2's start to its end gives (0,0),(2,0),(5,0),(10,0).
                        OrderLine(pts, pts(2), pts(3))

                        For j = 0 To pts.Length - 2
                            If ComponentMath.IsSamePoint(pts(j), pts(j + 1)) Then Continue For
                            Dim midPt As New PointDouble((pts(j).X + pts(j + 1).X) / 2, (pts(j).Y + pts(j + 1).Y) / 2)
                            ' In that example the piece from 2 to 5 has midpoint (3.5,0) on obj1
                            ' and is dropped, so pieces 0 to 2 and 5 to 10 become new lines;
                            ' zero-length pieces are skipped first.
                            If ComponentMath.IsOnSect(midPt, bpt1, ept1) Then Continue For
                            If objsTemp Is Nothing Then
                                ReDim objsTemp(0)
                            Else
                                ReDim Preserve objsTemp(objsTemp.Length)
                            End If
                            objsTemp(objsTemp.Length - 1) = LayerObjectClass.ConstructGraphy(pts(j), pts(j + 1))
                        Next
                        ' Leaving early keeps i inside the array bounds, which the check after the
                        ' loop uses to tell that a match was found.
                        Exit For
                    ElseIf TypeOf obj1 Is ArcBlock AndAlso TypeOf obj2 Is ArcBlock Then

                    Else
                        Continue For
                    End If
                Else
                    Continue For
                End If
            Next
            ' A For loop that runs to completion leaves i at Objs.Length, so this is true only
            ' when no Objs entry matched obj1.
            If i > Objs.Length - 1 Then
                If objsTemp Is Nothing Then
                    ReDim objsTemp(0)
                Else
                    ReDim Preserve objsTemp(objsTemp.Length)
                End If
                objsTemp(objsTemp.Length - 1) = obj1
            End If
        Next
        ' If nothing was collected, Objs becomes Nothing.
        Objs = objsTemp
        Return
    End Sub

#End Region

#Region "在AreaObj外的线部分"
    '获取在AreaObj外的线, AreaObj是闭合区域
    Public Shared Sub GetNotOverLineArc(obj1 As GraphicsBlock, obj2 As GraphicsBlock,
                                     path2 As GraphicsPath, ByRef LineObjs As PolyLineBlock(), ByRef ArcObjs As ArcBlock(), IsLineOver As Boolean)
        ' Overload without bounding rectangles; EllipseBlock and any other type fall through and
        ' leave the outputs unchanged.
        If TypeOf obj1 Is PolyLineBlock Then
            LineNotOverLayGraphy(obj1, obj2, path2, IsLineOver, LineObjs, ArcObjs)
        ElseIf TypeOf obj1 Is UnionBlock Then
            UnionNotOverLayGraphy(obj1, obj2, path2, IsLineOver, LineObjs, ArcObjs)
        ElseIf TypeOf obj1 Is ArcBlock Then
            ArcNotOverLayGraphy(obj1, obj2, path2, IsLineOver, ArcObjs)
        End If
    End Sub

    '获取在AreaObj外的线, AreaObj是闭合区域
    Public Shared Sub GetNotOverLineArc(obj1 As GraphicsBlock, mbr1 As MBRDoubleVar, mbrcol1 As Collection, obj2 As GraphicsBlock, mbr2 As MBRDoubleVar,
                                     mbrcol2 As Collection, path2 As GraphicsPath, ByRef LineObjs As PolyLineBlock(), ByRef ArcObjs As ArcBlock(), IsLineOver As Boolean)
        ' Same dispatch, passing the bounding rectangles and their collections on to the
        ' type-specific routines.
        If TypeOf obj1 Is PolyLineBlock Then
            LineNotOverLayGraphy(obj1, mbr1, mbrcol1, obj2, mbr2, mbrcol2, path2, IsLineOver, LineObjs, ArcObjs)
        ElseIf TypeOf obj1 Is UnionBlock Then
            UnionNotOverLayGraphy(obj1, mbr1, mbrcol1, obj2, mbr2, mbrcol2, path2, IsLineOver, LineObjs, ArcObjs)
        ElseIf TypeOf obj1 Is ArcBlock Then
            ArcNotOverLayGraphy(obj1, mbr1, mbrcol1, obj2, mbr2, mbrcol2, path2, IsLineOver, ArcObjs)
        End If
    End Sub

    '获取在AreaObj外的多段线部分, AreaObj是闭合区域
    Public Shared Sub LineNotOverLayGraphy(LineObj As PolyLineBlock, Areaobj As GraphicsBlock, Path As GraphicsPath, IsLineOver As Boolean,
                                     ByRef LineObjs As PolyLineBlock(), ByRef ArcObjs As ArcBlock())
        ' Returning here keeps whatever arrays the caller passed; from the next step on, both
        ' outputs are cleared first.
        If Areaobj Is Nothing Then
            Return
        End If
        LineObjs = Nothing
        ArcObjs = Nothing
        ' Only LineObjs is ever filled below; ArcObjs stays Nothing on every path.
        Dim ptobjs() As PointDouble = LineObj.ps
        If ptobjs Is Nothing Then Return
        If TypeOf Areaobj Is PolyLineBlock Then
            Dim pAreaobjs() As PointDouble = CType(Areaobj, PolyLineBlock).ps
            If pAreaobjs Is Nothing Then Return
            ' Each segment of the polyline is processed on its own, starting from its two end
            ' points.
            For i = 0 To ptobjs.Length - 2
                Dim linepts(1) As PointDouble
                linepts(0) = ptobjs(i)
                linepts(1) = ptobjs(i + 1)
                For j = 0 To pAreaobjs.Length - 2
                    ' Every edge of the area polyline is tried; crossings that coincide with an
                    ' end of the segment are skipped so no zero-length pieces arise.
                    Dim pt1 As PointDouble = ComponentMath.GetTowLineIntersecPt(ptobjs(i), ptobjs(i + 1), pAreaobjs(j), pAreaobjs(j + 1))
                    If ComponentMath.IsPtDblNothing(pt1) Then Continue For
                    If ComponentMath.IsSamePoint(pt1, linepts(0)) Or
                           ComponentMath.IsSamePoint(pt1, linepts(1)) Then
                        Continue For
                    Else
                        ReDim Preserve linepts(linepts.Length)
                        linepts(linepts.Length - 1) = pt1
                    End If
                Next
                ' Sorts the end points and cut points along the segment from its start; the
                ' Nothing check after it covers an empty result.
                OrderLine(linepts, ptobjs(i), ptobjs(i + 1))
                If linepts Is Nothing Then Continue For
                Dim pt As New PointDouble
                Dim ptobj1() As PointDouble = Nothing
                ' Pieces are judged by their midpoints: with cut points at x=3 and x=7 on a
                ' segment from x=0 to x=10, the midpoints tested are 1.5, 5 and 8.5.
                For j = 0 To linepts.Length - 2
                    pt.X = (linepts(j).X + linepts(j + 1).X) / 2
                    pt.Y = (linepts(j).Y + linepts(j + 1).Y) / 2
                    Dim ptOnAreaobj As New PointDouble
                    ' A piece that lies on the area's boundary is kept only when IsLineOver is
                    ' True.
                    If IsOnObjPath(Areaobj, linepts(j), linepts(j + 1), pt, ptOnAreaobj) Then
                        If Not IsLineOver Then Continue For
                    Else
                        ' Any other piece is dropped when LayerObjectClass.IsVisible reports True
                        ' for the point IsOnObjPath returned, and kept otherwise.
                        If LayerObjectClass.IsVisible(Areaobj, ptOnAreaobj) Then Continue For
                    End If

                    ' Kept pieces are stored as consecutive start/end pairs, growing the array by
                    ' two each time.
                    If ptobj1 Is Nothing Then
                        ReDim ptobj1(1)
                    Else
                        ReDim Preserve ptobj1(ptobj1.Length + 1)
                    End If
                    ptobj1(ptobj1.Length - 2) = linepts(j)
                    ptobj1(ptobj1.Length - 1) = linepts(j + 1)
                Next
                If ptobj1 Is Nothing Then Continue For
                Dim ptobj2() As PointDouble = Nothing
                ' UnionLine merges the kept pairs; its result is read two points at a time, and
                ' each pair becomes a new two-point polyline.
                UnionLine(ptobj1, ptobj2)
                For k = 0 To ptobj2.Length - 1 Step 2
                    If LineObjs Is Nothing Then
                        ReDim LineObjs(0)
                    Else
                        ReDim Preserve LineObjs(LineObjs.Length)
                    End If
                    LineObjs(LineObjs.Length - 1) = LayerObjectClass.ConstructGraphy(ptobj2(k), ptobj2(k + 1))
                Next
            Next
        ElseIf TypeOf Areaobj Is UnionBlock Then
            For i = 0 To ptobjs.Length - 2
                Dim linepts(1) As PointDouble
                linepts(0) = ptobjs(i)
                linepts(1) = ptobjs(i + 1)
                Dim obj1 As GraphicsBlock = Nothing
                ' The union's members sit in a 1-based Collection, hence the loop from 1 to Count.
                For j = 1 To CType(Areaobj, UnionBlock).data.Count
                    obj1 = CType(Areaobj, UnionBlock).data(j)
                    If TypeOf obj1 Is PolyLineBlock Then
                        ' Only the first segment of a polyline member, ps(0) to ps(1), is used to
                        ' cut the line.
                        Dim pt1 As PointDouble = ComponentMath.GetTowLineIntersecPt(ptobjs(i), ptobjs(i + 1),
                                                                                    CType(obj1, PolyLineBlock).ps(0), CType(obj1, PolyLineBlock).ps(1))
                        If ComponentMath.IsPtDblNothing(pt1) Then Continue For
                        If ComponentMath.IsSamePoint(pt1, linepts(0)) Or
                           ComponentMath.IsSamePoint(pt1, linepts(1)) Then
                            Continue For
                        Else
                            ReDim Preserve linepts(linepts.Length)
                            linepts(linepts.Length - 1) = pt1
                        End If
                    Else
                        ' Any member that is not a polyline is treated as an ArcBlock, with its
                        ' centre and radius derived from its bounding rectangle.
                        Dim obj1Center As PointDouble = ComponentMath.GetOriginPtByMbr(obj1.DblMbr)
                        Dim obj1R As Double = ComponentMath.GetRadiusByMbr(obj1.DblMbr)
                        Dim obj1as As Double = 360 - CType(obj1, ArcBlock).EndAng
                        Dim obj1ae As Double = 360 - CType(obj1, ArcBlock).StartAng
                        Dim pts1() As PointDouble = Nothing
                        ComponentMath.GetArcLineIntersectPt(ptobjs(i), ptobjs(i + 1), obj1Center, obj1R, obj1as, obj1ae, pts1)
                        ' An arc member that yields fewer than two intersection points contributes
                        ' no cuts.
                        If pts1 Is Nothing OrElse pts1.Length < 2 Then Continue For
                        For k = 0 To pts1.Length - 1
                            ' An intersection point is used only if IsBreakArc accepts it for the
                            ' arc's span and IsBreakLine accepts it for the segment, and it is not
                            ' one of the segment's ends.
                            If Not ComponentMath.IsBreakArc(obj1Center, obj1R, 360 - CType(obj1, ArcBlock).EndAng, 360 - CType(obj1, ArcBlock).StartAng, pts1(k)) Then Continue For
                            If Not ComponentMath.IsBreakLine(ptobjs(i), ptobjs(i + 1), pts1(k)) Then Continue For
                            If ComponentMath.IsSamePoint(pts1(k), linepts(0)) Or
                               ComponentMath.IsSamePoint(pts1(k), linepts(1)) Then
                                Continue For
                            Else
                                ReDim Preserve linepts(linepts.Length)
                                linepts(linepts.Length - 1) = pts1(k)
                            End If
                        Next
                    End If
                Next
                ' From here on, each union member's pieces are ordered, tested and merged exactly
                ' as in the polyline case.
                OrderLine(linepts, ptobjs(i), ptobjs(i + 1))
                If linepts Is Nothing Then Continue For
                Dim pt As New PointDouble
                Dim ptobj1() As PointDouble = Nothing
                For j = 0 To linepts.Length - 2
                    pt.X = (linepts(j).X + linepts(j + 1).X) / 2
                    pt.Y = (linepts(j).Y + linepts(j + 1).Y) / 2
                    Dim ptOnAreaobj As New PointDouble
                    If IsOnObjPath(Areaobj, linepts(j), linepts(j + 1), pt, ptOnAreaobj) Then
                        If Not IsLineOver Then Continue For
                    Else
                        If LayerObjectClass.IsVisible(Areaobj, ptOnAreaobj) Then Continue For
                    End If
                    If ptobj1 Is Nothing Then
                        ReDim ptobj1(1)
                    Else
                        ReDim Preserve ptobj1(ptobj1.Length + 1)
                    End If
                    ptobj1(ptobj1.Length - 2) = linepts(j)
                    ptobj1(ptobj1.Length - 1) = linepts(j + 1)
                Next
                If ptobj1 Is Nothing Then Continue For
                Dim ptobj2() As PointDouble = Nothing
                UnionLine(ptobj1, ptobj2)
                For k = 0 To ptobj2.Length - 1 Step 2
                    If LineObjs Is Nothing Then
                        ReDim LineObjs(0)
                    Else
                        ReDim Preserve LineObjs(LineObjs.Length)
                    End If
                    LineObjs(LineObjs.Length - 1) = LayerObjectClass.ConstructGraphy(ptobj2(k), ptobj2(k + 1))
                Next
            Next
        ElseIf TypeOf Areaobj Is ArcBlock Then
            ' Centre, radius and mirrored span are computed once, since they are the same for
            ' every segment of the line.
            Dim objCenter As PointDouble = ComponentMath.GetOriginPtByMbr(Areaobj.DblMbr)
            Dim objR As Double = ComponentMath.GetRadiusByMbr(Areaobj.DblMbr)
            Dim obj1as As Double = 360 - CType(Areaobj, ArcBlock).EndAng
            Dim obj1ae As Double = 360 - CType(Areaobj, ArcBlock).StartAng
            For i = 0 To ptobjs.Length - 2
                Dim linepts(1) As PointDouble
                linepts(0) = ptobjs(i)
                linepts(1) = ptobjs(i + 1)
                Dim pts1() As PointDouble = Nothing
                ComponentMath.GetArcLineIntersectPt(ptobjs(i), ptobjs(i + 1), objCenter, objR, obj1as, obj1ae, pts1)
                ' A segment whose line meets the circle nowhere is not split; its midpoint still
                ' decides below whether it is kept.
                If pts1 Is Nothing OrElse pts1.Length < 2 Then pts1 = New PointDouble() {}
                ' Candidate points go through the same two filters as for a union arc member
                ' before being inserted as cut points.
                For k = 0 To pts1.Length - 1
                    If Not ComponentMath.IsBreakArc(objCenter, objR, 360 - CType(Areaobj, ArcBlock).EndAng, 360 - CType(Areaobj, ArcBlock).StartAng, pts1(k)) Then Continue For
                    If Not ComponentMath.IsBreakLine(ptobjs(i), ptobjs(i + 1), pts1(k)) Then Continue For

                    If ComponentMath.IsSamePoint(pts1(k), linepts(0)) Or
                       ComponentMath.IsSamePoint(pts1(k), linepts(1)) Then
                        Continue For
                    Else
                        ReDim Preserve linepts(linepts.Length)
                        linepts(linepts.Length - 1) = pts1(k)
                    End If
                Next
                ' Sorted the same way as the other branches; a segment that crossed nothing still
                ' yields the single piece between its two ends.
                OrderLine(linepts, ptobjs(i), ptobjs(i + 1))
                If linepts Is Nothing Then Continue For
                Dim pt As New PointDouble
                Dim ptobj1() As PointDouble = Nothing
                For j = 0 To linepts.Length - 2
                    pt.X = (linepts(j).X + linepts(j + 1).X) / 2
                    pt.Y = (linepts(j).Y + linepts(j + 1).Y) / 2
                    Dim ptOnAreaobj As New PointDouble
                    If IsOnObjPath(Areaobj, linepts(j), linepts(j + 1), pt, ptOnAreaobj) Then
                        If Not IsLineOver Then Continue For
                    Else
                        If LayerObjectClass.IsVisible(Areaobj, ptOnAreaobj) Then Continue For
                    End If
                    If ptobj1 Is Nothing Then
                        ReDim ptobj1(1)
                    Else
                        ReDim Preserve ptobj1(ptobj1.Length + 1)
                    End If
                    ptobj1(ptobj1.Length - 2) = linepts(j)
                    ptobj1(ptobj1.Length - 1) = linepts(j + 1)
                Next
                If ptobj1 Is Nothing Then Continue For
                Dim ptobj2() As PointDouble = Nothing
                UnionLine(ptobj1, ptobj2)
                ' Each merged pair is appended as a new two-point polyline, so a segment cut by
                ' the arc can add several entries to LineObjs.
                For k = 0 To ptobj2.Length - 1 Step 2
                    If LineObjs Is Nothing Then
                        ReDim LineObjs(0)
                    Else
                        ReDim Preserve LineObjs(LineObjs.Length)
                    End If
                    LineObjs(LineObjs.Length - 1) = LayerObjectClass.ConstructGraphy(ptobj2(k), ptobj2(k + 1))
                Next
            Next
        Else
        End If
    End Sub

#End Region

End Class
