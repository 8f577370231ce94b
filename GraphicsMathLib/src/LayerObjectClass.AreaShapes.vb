' Builds and analyses closed areas made of line and arc pieces in the drawing's own coordinates.
' UnionTransPath chains the pieces of a UnionBlock end to end into a GDI+ path. GetUnionIntPt and
' GetBegEndPtAngle derive a point inside a union and the angles of points on an arc. GetAreaObj
' and GetCutArcArea build a band around one piece or replace arcs with chords, and
' GetMaxAreaGraphy picks the largest closed loop in a set of shapes. Arc angles are mirrored as
' 360 minus the stored angle before being handed to GDI+ or the angle helpers, and UnionBlock.data
' is a one-based Collection.
Imports CadLib

Partial Public Class LayerObjectClass


    ''' <summary>
    ''' Walks the union's pieces in collection order and appends each to Path so it starts where the
    ''' previous piece ended, flipping a line or arc when needed, so the pieces must already be
    ''' stored in loop order.
    ''' </summary>
    Public Shared Sub UnionTransPath(Union As UnionBlock, ByRef Path As Drawing2D.GraphicsPath)
        ' Path is cleared first, so a null or empty union leaves the caller with Nothing instead
        ' of a stale path.
        Path = Nothing

        If Union Is Nothing Then Exit Sub
        If Union.data Is Nothing OrElse Union.data.Count = 0 Then Exit Sub

        Path = New Drawing2D.GraphicsPath

        If Union.data.Count = 1 Then
            Dim SingleObj As GraphicsBlock = Union.data.Item(1)
            If TypeOf (SingleObj) Is ArcBlock Then

                ' The rectangle is square because the height is copied from the bounding box
                ' width, so the arc is drawn on a circle.
                Dim Rect As RectangleF = New RectangleF
                Rect.X = DirectCast(SingleObj, ArcBlock).DblMbr.XMin
                Rect.Y = DirectCast(SingleObj, ArcBlock).DblMbr.YMin
                Rect.Width = DirectCast(SingleObj, ArcBlock).DblMbr.XMax - DirectCast(SingleObj, ArcBlock).DblMbr.XMin
                Rect.Height = Rect.Width
                ' GDI+ measures angles clockwise, so each stored angle is mirrored as 360 minus
                ' the angle and the negative sweep runs the other way; for StartAng 30 and EndAng
                ' 90 this gives start 330 and sweep -60, ending at 270.
                Path.AddArc(Rect, (360 - DirectCast(SingleObj, ArcBlock).StartAng), (DirectCast(SingleObj, ArcBlock).StartAng - DirectCast(SingleObj, ArcBlock).EndAng))
                Exit Sub
            End If
        End If
        ' pt marks the joint between the first two pieces, and LastPt tracks the current end of
        ' the path; LastPt still counts as empty while no piece has been appended.
        Dim pt As PointDouble = New PointDouble
        Dim LastPt As PointDouble = New PointDouble
        If Union.data.Count < 2 Then
            Exit Sub
        End If
        Dim Obj1 As GraphicsBlock
        Dim Obj2 As GraphicsBlock
        Obj1 = Union.data.Item(1)
        Obj2 = Union.data.Item(2)

        Dim Obj1Pt1 As PointDouble = New PointDouble
        Dim Obj1Pt2 As PointDouble = New PointDouble
        Dim Obj2Pt1 As PointDouble = New PointDouble
        Dim Obj2Pt2 As PointDouble = New PointDouble
        Obj1.GetBegEndPoint(Obj1Pt1, Obj1Pt2)
        Obj2.GetBegEndPoint(Obj2Pt1, Obj2Pt2)

        ' If the first piece's begin point touches either end of the second piece, that point is
        ' the joint; otherwise its end point is taken.
        If IsSamePoint(Obj1Pt1, Obj2Pt1) OrElse IsSamePoint(Obj1Pt1, Obj2Pt2) Then
            pt = Obj1Pt1
        Else
            pt = Obj1Pt2
        End If

        Try
            Dim Obj As GraphicsBlock
            For i = 1 To Union.data.Count
                Obj = Union.data.Item(i)

                If Obj Is Nothing Then
                    Continue For
                End If

                If TypeOf (Obj) Is PolyLineBlock Then
                    ' The first piece is oriented so that it finishes at the joint pt, which lets
                    ' the second piece continue from there.
                    If IsPtDblNothing(LastPt) Then
                        If IsSamePoint(pt, DirectCast(Obj, PolyLineBlock).ps(0)) Then
                            ' Only the first two vertices of a polyline are used, so each one is
                            ' treated as a single segment.
                            Path.AddLine(PointDblToPoint(DirectCast(Obj, PolyLineBlock).ps(1)), PointDblToPoint(DirectCast(Obj, PolyLineBlock).ps(0)))
                            LastPt = DirectCast(Obj, PolyLineBlock).ps(0)
                        Else
                            Path.AddLine(PointDblToPoint(DirectCast(Obj, PolyLineBlock).ps(0)), PointDblToPoint(DirectCast(Obj, PolyLineBlock).ps(1)))
                            LastPt = DirectCast(Obj, PolyLineBlock).ps(1)

                        End If
                    Else
                        ' Later lines start at LastPt and run to whichever of their two vertices
                        ' is not the shared one, which then becomes the new end.
                        If IsSamePoint(LastPt, DirectCast(Obj, PolyLineBlock).ps(0)) Then
                            Path.AddLine(PointDblToPoint(LastPt), PointDblToPoint(DirectCast(Obj, PolyLineBlock).ps(1)))
                            LastPt = DirectCast(Obj, PolyLineBlock).ps(1)
                        Else
                            Path.AddLine(PointDblToPoint(LastPt), PointDblToPoint(DirectCast(Obj, PolyLineBlock).ps(0)))
                            LastPt = DirectCast(Obj, PolyLineBlock).ps(0)
                        End If
                    End If
                ElseIf TypeOf (Obj) Is ArcBlock Then
                    Dim Rect As RectangleF = New RectangleF
                    Rect.X = DirectCast(Obj, ArcBlock).DblMbr.XMin
                    Rect.Y = DirectCast(Obj, ArcBlock).DblMbr.YMin
                    Rect.Width = DirectCast(Obj, ArcBlock).DblMbr.XMax - DirectCast(Obj, ArcBlock).DblMbr.XMin
                    Rect.Height = Rect.Width
                    Dim arr(1) As PointDouble
                    If (IsPtDblNothing(LastPt)) Then
                        ' arr receives the arc's two end points, computed from the center and
                        ' radius implied by the bounding box and the mirrored angles, so they can
                        ' be matched against the joint.
                        GetArcTowPs(GetOriginPtByMbr(Obj.DblMbr), GetRadiusByMbr(Obj.DblMbr), 360 - DirectCast(Obj, ArcBlock).EndAng, 360 - DirectCast(Obj, ArcBlock).StartAng, arr)
                        If (IsSamePoint(pt, arr(0))) Then
                            Path.AddArc(Rect, (360 - DirectCast(Obj, ArcBlock).StartAng), (DirectCast(Obj, ArcBlock).StartAng - DirectCast(Obj, ArcBlock).EndAng))
                            LastPt = arr(0)
                        Else
                            Path.AddArc(Rect, (360 - DirectCast(Obj, ArcBlock).EndAng), (DirectCast(Obj, ArcBlock).EndAng - DirectCast(Obj, ArcBlock).StartAng))
                            LastPt = arr(1)
                        End If
                    Else
                        GetArcTowPs(GetOriginPtByMbr(Obj.DblMbr), GetRadiusByMbr(Obj.DblMbr), 360 - DirectCast(Obj, ArcBlock).EndAng, 360 - DirectCast(Obj, ArcBlock).StartAng, arr)
                        ' A later arc is swept in the direction that starts at LastPt, and its far
                        ' end becomes the new LastPt.
                        If (IsSamePoint(LastPt, arr(0))) Then
                            Path.AddArc(Rect, (360 - DirectCast(Obj, ArcBlock).EndAng), (DirectCast(Obj, ArcBlock).EndAng - DirectCast(Obj, ArcBlock).StartAng))
                            LastPt = arr(1)
                        Else
                            Path.AddArc(Rect, (360 - DirectCast(Obj, ArcBlock).StartAng), (DirectCast(Obj, ArcBlock).StartAng - DirectCast(Obj, ArcBlock).EndAng))
                            LastPt = arr(0)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' Any failure while chaining is shown to the user in a message box together with the
            ' exception text, and Path keeps whatever was appended up to that point.
            MsgBox("组成回路出错：" & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the angles of pt1 and pt2 about the arc's center as an ordered sAng and eAng,
    ''' choosing which point is the start by where each lies relative to the arc.
    ''' </summary>
    Public Shared Sub GetBegEndPtAngle(pt1 As PointDouble, pt2 As PointDouble, ArcObj As GraphicsBlock, ByRef sAng As Double, ByRef eAng As Double)
        Dim OriginPt As PointDouble = GetOriginPtByMbr(ArcObj.DblMbr)
        Dim R As Double = GetRadiusByMbr(ArcObj.DblMbr)
        Dim sAng1 As Double = 360 - DirectCast(ArcObj, ArcBlock).EndAng
        Dim eAng1 As Double = 360 - DirectCast(ArcObj, ArcBlock).StartAng
        Dim Ang1 As Double = GetLineAngle(pt1, OriginPt)
        Dim Ang2 As Double = GetLineAngle(pt2, OriginPt)
        ' RefRPt and RefLPt are the circle points at the mirrored start and end angles, and they
        ' serve as references for measuring each point's angular offset.
        Dim RefRPt As PointDouble = GetExtendPt(OriginPt, sAng1, R)
        Dim RefLPt As PointDouble = GetExtendPt(OriginPt, eAng1, R)
        Dim t1Ang As Double = GetTowLinesAngle(RefRPt, pt1, OriginPt)
        Dim t2Ang As Double = GetTowLinesAngle(RefRPt, pt2, OriginPt)
        ' DAng is the arc's angular span, and a point counts as lying on the arc when its offset
        ' from RefRPt is below DAng plus a 0.5 degree tolerance.
        Dim DAng As Double = eAng1 - sAng1
        If t1Ang < DAng + 0.5 AndAlso t2Ang < DAng + 0.5 Then '两个点均在圆弧上的情况，此时以角度大小进行判断
            If t1Ang < t2Ang Then
                sAng = Ang1
                eAng = Ang2
            Else
                sAng = Ang2
                eAng = Ang1
            End If
        ElseIf t1Ang < DAng + 0.5 Then '仅1点在圆弧上，此时判断另外一点在圆弧的顺时针一侧，还是逆时针一侧
            Dim t1Ang1 As Double = GetTowLinesAngle(pt2, RefRPt, OriginPt)
            Dim t1Ang2 As Double = GetTowLinesAngle(RefLPt, pt2, OriginPt)
            If t1Ang1 > t1Ang2 Then
                sAng = Ang1
                eAng = Ang2
            Else
                sAng = Ang2
                eAng = Ang1
            End If
        ElseIf t2Ang < DAng + 0.5 Then '仅1点在圆弧上，此时判断另外一点在圆弧的顺时针一侧，还是逆时针一侧
            Dim t2Ang1 As Double = GetTowLinesAngle(pt1, RefRPt, OriginPt)
            Dim t2Ang2 As Double = GetTowLinesAngle(RefLPt, pt1, OriginPt)
            If t2Ang1 > t2Ang2 Then
                sAng = Ang2
                eAng = Ang1
            Else
                sAng = Ang1
                eAng = Ang2
            End If
        Else '2点均在圆弧一侧，此时以起始角之和，最小的为起始点
            ' When neither point falls within the span, the point whose angle to RefRPt is smaller
            ' becomes the start.
            Dim t1Ang1 As Double = GetTowLinesAngle(pt1, RefRPt, OriginPt)
            Dim t2Ang1 As Double = GetTowLinesAngle(pt2, RefRPt, OriginPt)
            If t1Ang1 > t2Ang1 Then
                sAng = Ang2
                eAng = Ang1
            Else
                sAng = Ang1
                eAng = Ang2
            End If
        End If
        ' Keeps eAng above sAng: for sAng 350, eAng 10 and a 30 degree arc, the wrapped span of 20
        ' is below 210, so eAng becomes 370; a wrapped span beyond the arc span plus 180 swaps the
        ' pair instead.
        If (sAng > eAng) Then
            If (eAng + 360 - sAng > eAng1 - sAng1 + 180) Then
                Dim ty As Double = sAng
                sAng = eAng
                eAng = ty

            Else
                eAng += 360
            End If
        End If
    End Sub
    ''' <summary>
    ''' Looks for a point that IsVisible accepts for the union by probing near the ordered boundary
    ''' vertices and then near the arc centers, and returns the first hit.
    ''' </summary>
    Public Shared Function GetUnionIntPt(Union As UnionBlock) As PointDouble
        Dim path As Drawing2D.GraphicsPath = Nothing
        UnionTransPath(Union, path)
        If path IsNot Nothing Then path.Dispose()
        Dim psArr() As PointDouble = Nothing
        ' psArr receives the union's boundary points in order, and each consecutive triple of
        ' these gives a vertex and its two neighbours.
        GraphyTransOrderPs(Union, psArr)
        Dim pt1 As PointDouble = New PointDouble
        Dim pt2 As PointDouble = New PointDouble
        Dim pt3 As PointDouble = New PointDouble
        Dim pt4 As PointDouble = New PointDouble
        If (Union.data.Count = 2) Then
            If (TypeOf (Union.data.Item(1)) Is PolyLineBlock Xor TypeOf (Union.data.Item(2)) Is PolyLineBlock) Then
                If (TypeOf (Union.data.Item(1)) Is PolyLineBlock) Then
                    DirectCast(Union.data.Item(1), PolyLineBlock).GetBegEndPoint(pt1, pt2)
                    pt3 = GetLineArcMiddlePoint(Union.data.Item(2))
                ElseIf (TypeOf (Union.data.Item(2)) Is PolyLineBlock) Then
                    DirectCast(Union.data.Item(2), PolyLineBlock).GetBegEndPoint(pt1, pt2)
                    pt3 = GetLineArcMiddlePoint(Union.data.Item(1))
                Else
                    DirectCast(Union.data.Item(1), ArcBlock).GetBegEndPoint(pt1, pt2)
                    pt3 = GetLineArcMiddlePoint(Union.data.Item(2))

                End If
            End If
        End If
        For i = 0 To psArr.Length - 2
            pt1 = psArr(i)
            pt2 = psArr(i + 1)
            ' Mod wraps the third point back to the start of the array, so the last vertex pairs
            ' with the first point.
            pt3 = psArr((i + 2) Mod psArr.Length)
            Dim Ang As Double = 0
            Dim Ang2 As Double = GetLineAngle(pt3, pt2)
            ' The probe direction is the bisector of the corner at pt2: the angle toward pt3 plus
            ' half the corner angle, tested 8 units away on both sides.
            Ang = GetTowLinesAngle(pt3, pt1, pt2)
            Ang2 += Ang / 2
            pt4 = GetExtendPt(pt2, Ang2, 8)
            If IsVisible(Union, pt4) Then Return pt4
            Ang2 += 180
            pt4 = GetExtendPt(pt2, Ang2, 8)
            If IsVisible(Union, pt4) Then Return pt4
        Next
        Dim DblPt As PointDouble = New PointDouble
        ' As a fallback each arc is tried: first its center, then points offset by half the
        ' distance from the arc's middle point to its chord.
        For i = 1 To Union.data.Count
            If TypeOf (Union.data.Item(i)) Is ArcBlock Then
                DblPt = GetOriginPtByMbr(Union.data.Item(i).DblMbr)
                If Not IsPtDblNothing(DblPt) Then
                    If IsVisible(Union, DblPt) Then Return DblPt
                    Dim LAPt As PointDouble = GetLineArcMiddlePoint(Union.data.Item(i))
                    DirectCast(Union.data.Item(i), ArcBlock).GetBegEndPoint(pt1, pt2)
                    Dim dis2 As Double = GetPtToLine(pt1, pt2, LAPt)
                    If Not IsPtDblNothing(LAPt) Then
                        Dim cenpt2 As PointDouble = GetExtendPt(DblPt, LAPt, dis2 / 2)
                        If IsVisible(Union, cenpt2) Then Return cenpt2
                        cenpt2 = GetExtendPt(DblPt, LAPt, -dis2 / 2)
                        If IsVisible(Union, cenpt2) Then Return cenpt2
                    End If
                End If
            End If
        Next


        ' When no probe succeeds, the last corner probe tried is returned, or an empty point if no
        ' corner was probed.
        Return pt4
    End Function
    Public Shared Function GetPolyIntPt(polyLine As PolyLineBlock) As PointDouble

    End Function
    ''' <summary>
    ''' Builds a closed area that surrounds a line or arc piece at a distance of ply on both sides;
    ''' null input and other piece types yield Nothing.
    ''' </summary>
    Public Shared Function GetAreaObj(LineObj As GraphicsBlock, ply As Integer) As GraphicsBlock
        If LineObj Is Nothing Then
            Return Nothing
        ElseIf TypeOf (LineObj) Is PolyLineBlock Then
            Dim pt1 As PointDouble = New PointDouble
            Dim pt2 As PointDouble = New PointDouble
            LineObj.GetBegEndPoint(pt1, pt2)
            Dim arr1(1) As PointDouble
            arr1(0) = pt1
            arr1(1) = pt2
            Dim arr2(1) As PointDouble

            arr2(0) = pt1
            arr2(1) = pt2
            ' Two copies of the segment are shifted by ply and -ply through MoveByCross, and the
            ' four corners are joined with the first point repeated at the end to close the
            ' outline.
            MoveByCross(arr1(0), arr1(1), ply)
            MoveByCross(arr2(0), arr2(1), -ply)

            Dim arr(4) As PointDouble
            arr(0) = arr1(0)
            arr(1) = arr2(0)
            arr(2) = arr2(1)
            arr(3) = arr1(1)
            arr(4) = arr(0)
            Return ConstructGraphy(arr)
        ElseIf TypeOf (LineObj) Is ArcBlock Then
            Dim Line(1) As PolyLineBlock
            Dim Arc(1) As ArcBlock
            Dim OriginPt As PointDouble = GetOriginPtByMbr(LineObj.DblMbr)
            Dim R As Double = GetRadiusByMbr(LineObj.DblMbr)
            Dim sAng1 As Double = 360 - DirectCast(LineObj, ArcBlock).EndAng
            Dim eAng1 As Double = 360 - DirectCast(LineObj, ArcBlock).StartAng
            ' The band around an arc is bounded by radial caps at both mirrored end angles and by
            ' concentric arcs at R + ply and R - ply, so R 10 and ply 2 give radii 12 and 8.
            Dim pt3 As PointDouble = GetExtendPt(OriginPt, sAng1, R + ply)
            Dim pt4 As PointDouble = GetExtendPt(OriginPt, sAng1, R - ply)
            Line(0) = ConstructGraphy(pt3, pt4)

            pt3 = GetExtendPt(OriginPt, eAng1, R + ply)
            pt4 = GetExtendPt(OriginPt, eAng1, R - ply)
            Line(1) = ConstructGraphy(pt3, pt4)

            Arc(0) = ConstructGraphy1(OriginPt, R + ply, sAng1, eAng1)
            Arc(1) = ConstructGraphy1(OriginPt, R - ply, sAng1, eAng1)
            Return ConstructGraphy(Line, Arc)

        Else
            Return Nothing
        End If
    End Function
    '将区域中的圆弧切割成小段直线，最后组建成UnionBlock
    Public Shared Function GetCutArcArea(area As GraphicsBlock, Optional count As Integer = 10) As GraphicsBlock
        ' Polylines are returned as they are, because only arcs need cutting.
        If TypeOf (area) Is PolyLineBlock Then Return area

        If TypeOf (area) Is ArcBlock Then
            Dim PolyLineBlocklist() As PolyLineBlock = Nothing
            If TypeOf (area) Is ArcBlock Then
                Dim ArcObj As ArcBlock = DirectCast(area, ArcBlock)
                ' The arc is split into count equal steps, so a 90 degree arc with the default
                ' count of 10 gives ten chords of 9 degrees each.
                Dim N As Double = GetArcAngle(ArcObj.StartAng, ArcObj.EndAng) / count
                For i = 0 To count - 1
                    ' Chord ends are taken from the ellipse inscribed in the arc's bounding box at
                    ' the stored, unmirrored angles.
                    Dim pt1 As PointDouble = MathClass.GetEllipseAnglePTDbl(ArcObj.DblMbr, ArcObj.StartAng + i * N)
                    Dim pt2 As PointDouble = MathClass.GetEllipseAnglePTDbl(ArcObj.DblMbr, ArcObj.StartAng + (i + 1) * N)

                    ' The array grows by one element per chord, so its last slot is always the
                    ' newest entry.
                    If PolyLineBlocklist Is Nothing Then
                        ReDim PolyLineBlocklist(0)
                    Else
                        ReDim Preserve PolyLineBlocklist(PolyLineBlocklist.Length)
                    End If
                    PolyLineBlocklist(PolyLineBlocklist.Length - 1) = ConstructGraphy(pt1, pt2)
                Next
            End If
            Return ConstructGraphy(PolyLineBlocklist, Nothing)
        End If
        If TypeOf (area) Is UnionBlock Then
            Dim PolyLineBlocklist() As PolyLineBlock = Nothing
            ' IsArc stays True only when the union holds no arc, and then the original union is
            ' returned untouched.
            Dim IsArc As Boolean = True
            For Each Obj As GraphicsBlock In DirectCast(area, UnionBlock).data

                If TypeOf (Obj) Is PolyLineBlock Then
                    If PolyLineBlocklist Is Nothing Then
                        ReDim PolyLineBlocklist(0)
                    Else
                        ReDim Preserve PolyLineBlocklist(PolyLineBlocklist.Length)
                    End If
                    ' Existing polylines are placed in the result in the same order as the arcs'
                    ' chords, following the union's order.
                    PolyLineBlocklist(PolyLineBlocklist.Length - 1) = Obj
                ElseIf TypeOf (Obj) Is ArcBlock Then
                    IsArc = False
                    Dim ArcObj As ArcBlock = DirectCast(Obj, ArcBlock)
                    Dim N As Double = GetArcAngle(ArcObj.StartAng, ArcObj.EndAng) / count
                    For i = 0 To count - 1
                        Dim pt1 As PointDouble = MathClass.GetEllipseAnglePTDbl(ArcObj.DblMbr, ArcObj.StartAng + i * N)
                        Dim pt2 As PointDouble = MathClass.GetEllipseAnglePTDbl(ArcObj.DblMbr, ArcObj.StartAng + (i + 1) * N)

                        If PolyLineBlocklist Is Nothing Then
                            ReDim PolyLineBlocklist(0)
                        Else
                            ReDim Preserve PolyLineBlocklist(PolyLineBlocklist.Length)
                        End If
                        PolyLineBlocklist(PolyLineBlocklist.Length - 1) = ConstructGraphy(pt1, pt2)
                    Next
                End If
            Next
            If IsArc Then
                Return area
            Else
                Return ConstructGraphy(PolyLineBlocklist, Nothing)
            End If

        End If
        ' Any other type of block gives Nothing.
        Return Nothing

    End Function
    ''' <summary>
    ''' Draws all given shapes into a block data store, lets CloseClassNew find the closed loops
    ''' among them, and returns the loop with the largest area as a UnionBlock.
    ''' </summary>
    Public Shared Function GetMaxAreaGraphy(cadObj As CadCore, colGraphy As Collection) As GraphicsBlock
        If colGraphy Is Nothing OrElse colGraphy.Count = 0 Then
            Return Nothing
        End If
        Dim BlockDataClass As GraphicsBlockDataClass = New GraphicsBlockDataClass
        For Each GraphyObj As GraphicsBlock In colGraphy
            ' Each shape is drawn with the value 1 so that the key list and block info dictionary
            ' handed to CloseClassNew describe the whole set.
            BlockDataClass.DrawObj(GraphyObj, 1)
        Next
        Dim CloseArea As CloseClassNew = New CloseClassNew
        Dim ObjCol() As Collection = Nothing
        Dim IndexCol() As Collection = Nothing
        CloseArea.SetData(BlockDataClass.Tkeylist, BlockDataClass.BlockInfoDic)
        CloseArea.GetMaxCloseArea(ObjCol, IndexCol)
        If ObjCol Is Nothing Then
            Return Nothing
        End If
        Dim MaxArea As Double = 0
        Dim resultObj As UnionBlock = Nothing
        ' Each group of pieces is turned into a UnionBlock and measured, and only a strictly
        ' larger area replaces the current best, so ties keep the earlier loop and loops with zero
        ' area are never chosen.
        For i = 0 To ObjCol.Length - 1
            Dim rUnion As UnionBlock = Nothing
            CloseArea.UnionPsToUnion(ObjCol(i), rUnion)
            If rUnion.CalcArea() > MaxArea Then
                MaxArea = rUnion.CalcArea()
                resultObj = rUnion
            End If
        Next
        Return resultObj
    End Function
End Class
