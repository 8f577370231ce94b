' Cuts a polyline against an area object and returns, as two-point line objects, the stretches of
' the polyline that the area does not hide. Each polyline segment is split at its crossings with
' the area's edges or arcs. The cut points are arranged along the segment, and each piece between
' neighbouring points is judged by a probe at its midpoint. The kept pieces of a segment are
' merged by UnionLine and then turned into line objects through LayerObjectClass.ConstructGraphy.
' Bounding-rectangle tests from IsMbrOver and IsLineOverMbr act as quick filters ahead of the
' exact intersection routines of ComponentMath.
Imports System.Drawing.Drawing2D
Imports CadLib

Partial Public Class OverlayClass

    ''' <summary>
    ''' mbr2 is the area's bounding rectangle, and mbrcol2 holds one rectangle per part of the area,
    ''' read with 1-based Collection indexes: one per edge for a polyline area and one per member
    ''' for a union. IsLineOver decides whether pieces lying along the area's own outline are kept
    ''' (True) or dropped (False). Results come back through LineObjs, which grows by one element
    ''' per output piece.
    ''' </summary>
    Public Shared Sub LineNotOverLayGraphy(ByVal LineObj As PolyLineBlock, ByVal mbr1 As MBRDoubleVar, ByVal mbrcol1 As Collection, _
                                             ByVal Areaobj As GraphicsBlock, ByVal mbr2 As MBRDoubleVar, ByVal mbrcol2 As Collection, ByVal Path As GraphicsPath, _
                                             ByVal IsLineOver As Boolean, ByRef LineObjs() As PolyLineBlock, ByRef ArcObjs() As ArcBlock)

        ' A missing area returns before the outputs are reset, so the caller's arrays are left as
        ' they were in that case.
        If Areaobj Is Nothing Then Exit Sub
        ' From here on the outputs start as Nothing, so an area type not handled by any branch
        ' below returns with LineObjs still Nothing.
        LineObjs = Nothing
        ArcObjs = Nothing

        Dim tmppls1() As PointDouble = LineObj.ps
        ' A line without vertices returns with both outputs Nothing.
        If tmppls1 Is Nothing Then Exit Sub

        ' When the two bounding rectangles do not meet, the area cannot hide any of the line. The
        ' whole vertex list is passed through UnionLine, and its result is read as start/end
        ' pairs, each pair becoming one line object.
        If IsMbrOver(mbr1, mbr2) = False Then
            Dim pts() As PointDouble = Nothing
            UnionLine(tmppls1, pts)
            For i As Integer = 0 To pts.Length - 1 Step 2
                If LineObjs Is Nothing Then
                    ReDim LineObjs(0)
                Else
                    ReDim Preserve LineObjs(LineObjs.Length)
                End If
                LineObjs(LineObjs.Length - 1) = LayerObjectClass.ConstructGraphy(pts(i), pts(i + 1))
            Next
            Exit Sub
        End If

        If TypeOf Areaobj Is PolyLineBlock Then
            Dim pts1() As PointDouble = CType(Areaobj, PolyLineBlock).ps
            If pts1 Is Nothing Then Exit Sub

            ' Segment i runs from vertex i to vertex i+1, so a line with n vertices gives n-1
            ' segments.
            For i As Integer = 0 To tmppls1.Length - 2

                ' pt1 starts with the segment's two ends, and crossing points are appended after
                ' them, so it always covers the whole segment.
                Dim pt1(1) As PointDouble
                pt1(0) = tmppls1(i)
                pt1(1) = tmppls1(i + 1)

                ' The segment is first tested against the area's overall rectangle; a segment
                ' clear of it keeps only its two ends and is judged as a single piece.
                If IsLineOverMbr(tmppls1(i), tmppls1(i + 1), mbr2) = True Then

                    For j As Integer = 0 To pts1.Length - 2
                        ' Edge j of the area polyline runs from pts1(j) to pts1(j+1), and its
                        ' rectangle is item j+1 because Collection indexes start at 1.
                        If IsLineOverMbr(tmppls1(i), tmppls1(i + 1), CType(mbrcol2.Item(j + 1), MBRDoubleVar)) = True Then
                            Dim tmppt As PointDouble = ComponentMath.GetTowLineIntersecPt(tmppls1(i), tmppls1(i + 1), pts1(j), pts1(j + 1))
                            ' An empty intersection result is skipped, and so is a crossing that
                            ' coincides with either end of the segment, since both ends are
                            ' already in pt1.
                            If ComponentMath.IsPtDblNothing(tmppt) = True Then Continue For
                            If ComponentMath.IsSamePoint(tmppt, pt1(0)) = True Or ComponentMath.IsSamePoint(tmppt, pt1(1)) = True Then Continue For
                            ReDim Preserve pt1(pt1.Length)
                            pt1(pt1.Length - 1) = tmppt
                        End If
                    Next
                End If

                ' OrderLine is given the segment's two ends to arrange the collected points along
                ' it; the loop below treats consecutive entries as piece ends. For example, ends
                ' (0,0) and (10,0) with a crossing at (4,0) yield the pieces (0,0)-(4,0) and
                ' (4,0)-(10,0).
                OrderLine(pt1, tmppls1(i), tmppls1(i + 1))

                ' OrderLine may leave pt1 as Nothing, in which case the segment contributes
                ' nothing.
                If pt1 Is Nothing Then Continue For

                ' tmppt1 is reused for every piece and holds that piece's midpoint, for example
                ' (2,0) for the piece (0,0)-(4,0).
                Dim tmppt1 As New PointDouble
                Dim pt2() As PointDouble = Nothing
                For j As Integer = 0 To pt1.Length - 2
                    tmppt1.X = (pt1(j).X + pt1(j + 1).X) / 2
                    tmppt1.Y = (pt1(j).Y + pt1(j + 1).Y) / 2
                    Dim tmppt2 As New PointDouble

                    ' IsOnObjPath reports whether the piece runs along the area's outline. When it
                    ' does not, the probe point it leaves in tmppt2 is tested with IsVisible, and
                    ' the piece is dropped if that returns True. Pieces on the outline survive
                    ' only when IsLineOver is True.
                    If IsOnObjPath(Areaobj, pt1(j), pt1(j + 1), tmppt1, tmppt2) = False Then
                        If LayerObjectClass.IsVisible(Areaobj, tmppt2) = True Then Continue For
                    Else
                        If IsLineOver = False Then Continue For
                    End If

                    ' pt2 stores kept pieces as consecutive start/end pairs. The first kept piece
                    ' creates two slots and each later one adds two more, so three kept pieces
                    ' give six entries.
                    If pt2 Is Nothing Then
                        ReDim pt2(1)
                    Else
                        ReDim Preserve pt2(pt2.Length + 1)
                    End If
                    pt2(pt2.Length - 2) = pt1(j)
                    pt2(pt2.Length - 1) = pt1(j + 1)
                Next
                If pt2 Is Nothing Then Continue For

                Dim pts1Pts() As PointDouble = Nothing
                ' UnionLine merges this segment's kept pairs before conversion, and its output is
                ' again read two points at a time.
                UnionLine(pt2, pts1Pts)


                For k As Integer = 0 To pts1Pts.Length - 1 Step 2
                    If LineObjs Is Nothing Then
                        ReDim LineObjs(0)
                    Else
                        ReDim Preserve LineObjs(LineObjs.Length)
                    End If
                    LineObjs(LineObjs.Length - 1) = LayerObjectClass.ConstructGraphy(pts1Pts(k), pts1Pts(k + 1))
                Next

            Next

        ElseIf TypeOf Areaobj Is UnionBlock Then

            ' Union areas follow the same per-segment scheme, but crossings are gathered from each
            ' member in turn.
            For i As Integer = 0 To tmppls1.Length - 2
                Dim pt1(1) As PointDouble
                pt1(0) = tmppls1(i)
                pt1(1) = tmppls1(i + 1)

                If IsLineOverMbr(tmppls1(i), tmppls1(i + 1), mbr2) = True Then
                    Dim tmpobj As GraphicsBlock = Nothing
                    ' Members are read with 1-based indexes, and member j's rectangle is item j of
                    ' mbrcol2, so both collections must list the members in the same order.
                    For j As Integer = 1 To CType(Areaobj, UnionBlock).data.Count
                        tmpobj = CType(CType(Areaobj, UnionBlock).data(j), GraphicsBlock)
                        If TypeOf tmpobj Is PolyLineBlock Then
                            If IsLineOverMbr(tmppls1(i), tmppls1(i + 1), CType(mbrcol2.Item(j), MBRDoubleVar)) = True Then
                                ' For a polyline member, only its first edge, ps(0) to ps(1), is
                                ' intersected.
                                Dim tmppt As PointDouble = ComponentMath.GetTowLineIntersecPt(tmppls1(i), tmppls1(i + 1), CType(tmpobj, PolyLineBlock).ps(0), CType(tmpobj, PolyLineBlock).ps(1))
                                If ComponentMath.IsPtDblNothing(tmppt) = True Then Continue For
                                If ComponentMath.IsSamePoint(tmppt, pt1(0)) = True Or ComponentMath.IsSamePoint(tmppt, pt1(1)) = True Then Continue For
                                ReDim Preserve pt1(pt1.Length)
                                pt1(pt1.Length - 1) = tmppt
                            End If

                        Else
                            ' Any member that is not a polyline is cast to an arc, with its centre
                            ' and radius derived from its bounding rectangle.
                            Dim tmppt As PointDouble = ComponentMath.GetOriginPtByMbr(tmpobj.DblMbr)
                            Dim tmpr As Double = ComponentMath.GetRadiusByMbr(tmpobj.DblMbr)
                            ' The arc's angles are passed as 360 minus the stored values, with
                            ' start and end swapped; stored angles 30 to 90 become 270 to 330.
                            Dim startAng As Double = 360 - CType(tmpobj, ArcBlock).EndAng
                            Dim endAng As Double = 360 - CType(tmpobj, ArcBlock).StartAng

                            Dim tmppts() As PointDouble = Nothing
                            ComponentMath.GetArcLineIntersectPt(tmppls1(i), tmppls1(i + 1), tmppt, tmpr, startAng, endAng, tmppts)
                            ' If fewer than two candidate points come back, processing moves on to
                            ' the next member.
                            If tmppts Is Nothing OrElse tmppts.Length < 2 Then Continue For

                            For k As Integer = 0 To tmppts.Length - 1
                                ' A candidate is added only if IsBreakArc places it on the arc,
                                ' IsBreakLine places it on the segment, and it is not one of the
                                ' segment's ends.
                                If ComponentMath.IsBreakArc(tmppt, tmpr, _
                                                                    360 - CType(tmpobj, ArcBlock).EndAng, _
                                                                    360 - CType(tmpobj, ArcBlock).StartAng, _
                                                                     tmppts(k)) = True Then
                                    If ComponentMath.IsBreakLine(tmppls1(i), tmppls1(i + 1), tmppts(k)) = True Then
                                        If ComponentMath.IsSamePoint(tmppts(k), pt1(0)) = True Or ComponentMath.IsSamePoint(tmppts(k), pt1(1)) = True Then Continue For
                                        ReDim Preserve pt1(pt1.Length)
                                        pt1(pt1.Length - 1) = tmppts(k)
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If

                ' From here on, the splitting and midpoint judging match the polyline branch, with
                ' the whole union as the area being tested.
                OrderLine(pt1, tmppls1(i), tmppls1(i + 1))

                If pt1 Is Nothing Then Continue For

                Dim tmppt1 As New PointDouble
                Dim pt2() As PointDouble = Nothing
                For j As Integer = 0 To pt1.Length - 2
                    tmppt1.X = (pt1(j).X + pt1(j + 1).X) / 2
                    tmppt1.Y = (pt1(j).Y + pt1(j + 1).Y) / 2
                    Dim tmppt2 As New PointDouble
                    If IsOnObjPath(Areaobj, pt1(j), pt1(j + 1), tmppt1, tmppt2) = False Then
                        If LayerObjectClass.IsVisible(Areaobj, tmppt2) = True Then Continue For
                    Else
                        If IsLineOver = False Then Continue For
                    End If
                    If pt2 Is Nothing Then
                        ReDim pt2(1)
                    Else
                        ReDim Preserve pt2(pt2.Length + 1)
                    End If
                    pt2(pt2.Length - 2) = pt1(j)
                    pt2(pt2.Length - 1) = pt1(j + 1)
                Next
                If pt2 Is Nothing Then Continue For

                Dim pts1Pts() As PointDouble = Nothing
                UnionLine(pt2, pts1Pts)

                For k As Integer = 0 To pts1Pts.Length - 1 Step 2
                    If LineObjs Is Nothing Then
                        ReDim LineObjs(0)
                    Else
                        ReDim Preserve LineObjs(LineObjs.Length)
                    End If
                    LineObjs(LineObjs.Length - 1) = LayerObjectClass.ConstructGraphy(pts1Pts(k), pts1Pts(k + 1))
                Next
            Next

        ElseIf TypeOf Areaobj Is ArcBlock Then
            ' A single arc area has a fixed centre, radius and pair of angles, so they are worked
            ' out once before the segment loop.
            Dim Pto As PointDouble = ComponentMath.GetOriginPtByMbr(Areaobj.DblMbr)
            Dim Ro As Double = ComponentMath.GetRadiusByMbr(Areaobj.DblMbr)
            Dim startAng As Double = 360 - CType(Areaobj, ArcBlock).EndAng
            Dim endAng As Double = 360 - CType(Areaobj, ArcBlock).StartAng

            For i As Integer = 0 To tmppls1.Length - 2
                Dim pt1(1) As PointDouble
                pt1(0) = tmppls1(i)
                pt1(1) = tmppls1(i + 1)
                If IsLineOverMbr(tmppls1(i), tmppls1(i + 1), mbr2) = True Then

                    Dim tmppts() As PointDouble = Nothing
                    ComponentMath.GetArcLineIntersectPt(tmppls1(i), tmppls1(i + 1), Pto, Ro, startAng, endAng, tmppts)
                    ' The arc's candidates are checked only when at least two were returned;
                    ' otherwise the segment keeps just its two ends.
                    If tmppts IsNot Nothing AndAlso tmppts.Length >= 2 Then

                    For k As Integer = 0 To tmppts.Length - 1
                        If ComponentMath.IsBreakArc(Pto, Ro, _
                                                            360 - CType(Areaobj, ArcBlock).EndAng, _
                                                            360 - CType(Areaobj, ArcBlock).StartAng, _
                                                             tmppts(k)) = True Then
                            If ComponentMath.IsBreakLine(tmppls1(i), tmppls1(i + 1), tmppts(k)) = True Then
                                If ComponentMath.IsSamePoint(tmppts(k), pt1(0)) = True Or ComponentMath.IsSamePoint(tmppts(k), pt1(1)) = True Then Continue For
                                ReDim Preserve pt1(pt1.Length)
                                pt1(pt1.Length - 1) = tmppts(k)
                            End If
                        End If
                    Next
                    End If
                End If

                OrderLine(pt1, tmppls1(i), tmppls1(i + 1))

                If pt1 Is Nothing Then Continue For

                Dim tmppt1 As New PointDouble
                Dim pt2() As PointDouble = Nothing
                For j As Integer = 0 To pt1.Length - 2
                    tmppt1.X = (pt1(j).X + pt1(j + 1).X) / 2
                    tmppt1.Y = (pt1(j).Y + pt1(j + 1).Y) / 2

                    Dim tmppt2 As New PointDouble
                    ' Pieces are judged against the arc area in the same way as in the other
                    ' branches.
                    If IsOnObjPath(Areaobj, pt1(j), pt1(j + 1), tmppt1, tmppt2) = False Then
                        If LayerObjectClass.IsVisible(Areaobj, tmppt2) = True Then Continue For
                    Else
                        If IsLineOver = False Then Continue For
                    End If
                    If pt2 Is Nothing Then
                        ReDim pt2(1)
                    Else
                        ReDim Preserve pt2(pt2.Length + 1)
                    End If
                    pt2(pt2.Length - 2) = pt1(j)
                    pt2(pt2.Length - 1) = pt1(j + 1)
                Next
                If pt2 Is Nothing Then Continue For

                Dim pts1Pts() As PointDouble = Nothing
                UnionLine(pt2, pts1Pts)

                ' Each merged pair becomes one line object appended to LineObjs, so after the loop
                ' the array holds every kept piece in segment order.
                For k As Integer = 0 To pts1Pts.Length - 1 Step 2
                    If LineObjs Is Nothing Then
                        ReDim LineObjs(0)
                    Else
                        ReDim Preserve LineObjs(LineObjs.Length)
                    End If
                    LineObjs(LineObjs.Length - 1) = LayerObjectClass.ConstructGraphy(pts1Pts(k), pts1Pts(k + 1))
                Next

            Next

        Else

        End If


    End Sub

End Class
