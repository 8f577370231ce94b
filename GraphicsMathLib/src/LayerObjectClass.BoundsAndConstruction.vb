' Builds bounding rectangles and simple CAD geometry objects, and checks whether a set of lines
' and arcs forms one closed loop. Integer rectangles (MBRVar) come from rounded point extremes
' with padding, or from a double rectangle (MBRDoubleVar) through SetMbrByDblmbr. The
' ConstructGraphy overloads create line, polyline, arc, circle, text and union blocks and fill
' each block's DblMbr, which SetUnionDblMbr later reads when it merges children. GetWallAreaObj
' reads three consecutive layer objects for the same id and joins their end points into one
' outline. IsColseUnionObj links objects by shared end points and walks the chain to test closure.
Imports CadLib

Partial Public Class LayerObjectClass

    ' 功能：由graphics取得min、max。
    Public Shared Sub GetMbrValue(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByRef mbr As MBRVar)
        ' Each of the two copies of the segment goes to ComponentMath.MoveByCross, one with +5.0
        ' and one with -5.0, and both results go to the two-array overload.
        Dim tmpPs(1) As PointDouble
        Dim tmpPs2(1) As PointDouble
        tmpPs(0) = pt1
        tmpPs(1) = pt2

        tmpPs2(0) = pt1
        tmpPs2(1) = pt2
        ComponentMath.MoveByCross(tmpPs(0), tmpPs(1), 5.0)
        ComponentMath.MoveByCross(tmpPs2(0), tmpPs2(1), -5.0)
        GetMbrValue(tmpPs, tmpPs2, mbr)
    End Sub


    Public Shared Sub GetMbrValue(ByVal Ps() As PointDouble, ByRef mbr As MBRVar)

        ' A fresh MBRVar is created first, so the caller's rectangle is always replaced; Nothing
        ' or an empty array gives the InitValue state.
        mbr = New MBRVar
        If Ps Is Nothing OrElse Ps.Length < 1 Then

            mbr.InitValue()

        Else

            ' Exactly two points are treated as a segment and go to the ±5 overload; one point or
            ' three and more points take the rounded min/max path below.
            If Ps.Length = 2 Then
                GetMbrValue(Ps(0), Ps(1), mbr)
            Else

                With Ps(0)

                    ' Every coordinate is rounded with CInt, which rounds halves to even (2.5
                    ' becomes 2, 3.5 becomes 4).
                    mbr.XMin = CInt(.X)
                    mbr.XMax = CInt(.X)
                    mbr.YMin = CInt(.Y)
                    mbr.YMax = CInt(.Y)


                End With

                For i As Integer = 1 To Ps.Length - 1
                    With Ps(i)
                        ' Each comparison is against the already rounded bound. For points (1.4,
                        ' 2.6), (3.5, -0.5) and (2, 2) this gives X 1..4 and Y 0..3 before
                        ' padding.
                        If mbr.XMin > .X Then mbr.XMin = CInt(.X)
                        If mbr.XMax < .X Then mbr.XMax = CInt(.X)
                        If mbr.YMin > .Y Then mbr.YMin = CInt(.Y)
                        If mbr.YMax < .Y Then mbr.YMax = CInt(.Y)
                    End With
                Next i

                ' A padding of one unit on each side keeps the rectangle from being empty. The
                ' example above becomes X 0..5 and Y -1..4, and a single point gives a 2 by 2 box.
                mbr.XMax += 1
                mbr.XMin -= 1
                mbr.YMax += 1
                mbr.YMin -= 1
            End If
        End If
    End Sub

    Public Shared Sub GetRoundMbrValue(ByVal Ps() As PointDouble, ByRef mbr As MBRVar)

        ' Same as GetMbrValue for arrays, except that the bounds of three or more points, or of
        ' one point, are not padded.
        mbr = New MBRVar
        If Ps Is Nothing OrElse Ps.Length < 1 Then

            mbr.InitValue()

        Else

            ' Two points still go to the ±5 segment overload, so a two-point input does get
            ' widened here.
            If Ps.Length = 2 Then
                GetMbrValue(Ps(0), Ps(1), mbr)
            Else

                With Ps(0)

                    mbr.XMin = CInt(.X)
                    mbr.XMax = CInt(.X)
                    mbr.YMin = CInt(.Y)
                    mbr.YMax = CInt(.Y)


                End With

                For i As Integer = 1 To Ps.Length - 1
                    With Ps(i)
                        If mbr.XMin > .X Then mbr.XMin = CInt(.X)
                        If mbr.XMax < .X Then mbr.XMax = CInt(.X)
                        If mbr.YMin > .Y Then mbr.YMin = CInt(.Y)
                        If mbr.YMax < .Y Then mbr.YMax = CInt(.Y)
                    End With
                Next i

            End If
        End If
    End Sub

    Public Shared Sub GetMbrValue(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByVal ply As Integer, ByRef mbr As MBRVar)

        ' Same as the two-point overload above, but ply replaces the fixed offset of 5, with +ply
        ' on one copy and -ply on the other.
        Dim tmpPs(1) As PointDouble
        Dim tmpPs2(1) As PointDouble
        tmpPs(0) = pt1
        tmpPs(1) = pt2
        tmpPs2(0) = pt1
        tmpPs2(1) = pt2

        ComponentMath.MoveByCross(tmpPs(0), tmpPs(1), ply)
        ComponentMath.MoveByCross(tmpPs2(0), tmpPs2(1), -ply)

        GetMbrValue(tmpPs, tmpPs2, mbr)
    End Sub


    Public Shared Sub GetWallMbrValue(ByVal CadObj As CadCore, ByVal fno As Integer, ByVal fid As Integer, ByRef mbr As MBRVar)
        ' The new MBRVar is not passed to InitValue, so a missing object or an unsupported type
        ' leaves it in its default state.
        mbr = New MBRVar
        Dim Gr As New GraphyRec
        Dim Block As GraphicsBlock = CadObj.GetObjValue(fno, fid, Gr)
        If Block Is Nothing Then
            Exit Sub
        End If
        ' ply is zero here, so both MoveByCross calls get the same zero offset.
        Dim ply As Integer = 0
        If TypeOf Block Is PolyLineBlock Then
            ' Only the first two vertices of the polyline are used, so a longer polyline is
            ' measured as its first segment.
            Dim pt1 As PointDouble = CType(Block, PolyLineBlock).ps(0)
            Dim pt2 As PointDouble = CType(Block, PolyLineBlock).ps(1)
            Dim tmpPs(1) As PointDouble
            Dim tmpPs2(1) As PointDouble
            tmpPs(0) = pt1
            tmpPs(1) = pt2
            tmpPs2(0) = pt1
            tmpPs2(1) = pt2
            ComponentMath.MoveByCross(tmpPs(0), tmpPs(1), ply)
            ComponentMath.MoveByCross(tmpPs2(0), tmpPs2(1), -ply)

            GetMbrValue(tmpPs, tmpPs2, mbr)

        ElseIf TypeOf Block Is ArcBlock Then
            ' For arcs the double rectangle from OverlayClass.GetMbrByAreaObj is converted to an
            ' integer one with the usual padding.
            Dim DblMbr As MBRDoubleVar = OverlayClass.GetMbrByAreaObj(Block)
            SetMbrByDblmbr(DblMbr, mbr)
        Else
            Exit Sub
        End If


    End Sub

    Public Shared Function GetWallAreaObj(ByVal CadObj As CadCore, ByVal wfno As Integer, ByVal fid As Integer) As GraphicsBlock
        ' The wall is read as three objects with the same fid at layers wfno, wfno+1 and wfno+2.
        ' Any missing object or empty end point returns Nothing.
        Dim Block As GraphicsBlock = CadObj.GetObjValue(wfno, fid)
        If Block Is Nothing Then Return Nothing
        Dim pt1 As New PointDouble
        Dim pt2 As New PointDouble
        Block.GetBegEndPoint(pt1, pt2)
        If ComponentMath.IsPtDblNothing(pt1) Or ComponentMath.IsPtDblNothing(pt2) Then Return Nothing


        Dim Block1 As GraphicsBlock = CadObj.GetObjValue(wfno + 1, fid)
        If Block1 Is Nothing Then Return Nothing
        Dim pt3 As New PointDouble
        Dim pt4 As New PointDouble
        Block1.GetBegEndPoint(pt3, pt4)
        If ComponentMath.IsPtDblNothing(pt3) Or ComponentMath.IsPtDblNothing(pt4) Then Return Nothing

        Dim Block2 As GraphicsBlock = CadObj.GetObjValue(wfno + 2, fid)
        If Block2 Is Nothing Then Return Nothing
        Dim pt5 As New PointDouble
        Dim pt6 As New PointDouble
        Block2.GetBegEndPoint(pt5, pt6)
        If ComponentMath.IsPtDblNothing(pt5) Or ComponentMath.IsPtDblNothing(pt6) Then Return Nothing

        If TypeOf Block1 Is PolyLineBlock Then
            ' The middle object decides the shape. For a straight middle object the outline is
            ' pt3, pt4, pt2, pt6, pt5, pt1, and element 6 repeats element 0 to close the ring.
            Dim Ps(6) As PointDouble
            Ps(0) = pt3
            Ps(1) = pt4
            Ps(2) = pt2
            Ps(3) = pt6
            Ps(4) = pt5
            Ps(5) = pt1
            Ps(6) = Ps(0)
            Return ConstructGraphy(Ps)
        ElseIf TypeOf Block1 Is ArcBlock Then
            Dim lines(3) As PolyLineBlock
            Dim arcs(1) As ArcBlock
            ' For a curved middle object, four lines join the start points (pt3-pt1, pt1-pt5) and
            ' the end points (pt4-pt2, pt2-pt6), and the arcs from layers wfno+1 and wfno+2 close
            ' the two curved sides.
            lines(0) = ConstructGraphy(pt3, pt1)
            lines(1) = ConstructGraphy(pt1, pt5)
            lines(2) = ConstructGraphy(pt4, pt2)
            lines(3) = ConstructGraphy(pt2, pt6)
            arcs(0) = Block1
            arcs(1) = Block2
            Return ConstructGraphy(lines, arcs)
        Else
            Return Nothing
        End If


    End Function


    Public Shared Sub SetDblMbr(ByVal ps() As PointDouble, ByRef DblMbr As MBRDoubleVar)

        ' Unlike the integer versions, an empty input gives an all-zero rectangle and no padding
        ' is ever added.
        If ps Is Nothing OrElse ps.Length < 1 Then

            DblMbr.XMax = 0.0
            DblMbr.XMin = 0.0
            DblMbr.YMax = 0.0
            DblMbr.YMin = 0.0

        Else
            ' These are exact double extremes seeded from the first point, so one point gives a
            ' zero-size rectangle at that point.
            DblMbr.XMin = ps(0).X
            DblMbr.XMax = ps(0).X
            DblMbr.YMin = ps(0).Y
            DblMbr.YMax = ps(0).Y

            For i As Integer = 1 To ps.Length - 1
                If DblMbr.XMin > ps(i).X Then DblMbr.XMin = ps(i).X
                If DblMbr.XMax < ps(i).X Then DblMbr.XMax = ps(i).X
                If DblMbr.YMin > ps(i).Y Then DblMbr.YMin = ps(i).Y
                If DblMbr.YMax < ps(i).Y Then DblMbr.YMax = ps(i).Y
            Next i
        End If

    End Sub

    Public Shared Sub SetMbrByDblmbr(ByVal mbr As MBRDoubleVar, ByRef outmbr As MBRVar)

        ' The output always starts in the InitValue state, which is what a Nothing input returns.
        outmbr = New MBRVar
        outmbr.InitValue()
        If mbr Is Nothing Then Exit Sub

        ' An axis that collapses after rounding is widened by 5 instead of 1. For example, XMin
        ' 10.2 and XMax 10.4 both round to 10, giving X 5..15 with Y padded by 1. When both axes
        ' collapse, the X branch wins.
        If CInt(mbr.XMax) = CInt(mbr.XMin) Or CInt(mbr.YMin) = CInt(mbr.YMax) Then

            If CInt(mbr.XMax) = CInt(mbr.XMin) Then
                outmbr.XMax = CInt(mbr.XMax) + 5
                outmbr.XMin = CInt(mbr.XMin) - 5
                outmbr.YMax = CInt(mbr.YMax) + 1
                outmbr.YMin = CInt(mbr.YMin) - 1
            Else
                outmbr.XMax = CInt(mbr.XMax) + 1
                outmbr.XMin = CInt(mbr.XMin) - 1
                outmbr.YMax = CInt(mbr.YMax) + 5
                outmbr.YMin = CInt(mbr.YMin) - 5
            End If
        Else

            outmbr.XMax = CInt(mbr.XMax) + 1
            outmbr.XMin = CInt(mbr.XMin) - 1
            outmbr.YMax = CInt(mbr.YMax) + 1
            outmbr.YMin = CInt(mbr.YMin) - 1
        End If


    End Sub

    Public Shared Sub SetUnionDblMbr(ByRef unionObj As UnionBlock)
        Dim tmpMbr As New MBRDoubleVar
        ' The min fields start at Double.MaxValue and the max fields at Double.MinValue, so the
        ' first contributing child sets all four. With no contributing child, the union keeps
        ' these inverted values.
        tmpMbr.XMin = Double.MaxValue
        tmpMbr.YMin = Double.MaxValue
        tmpMbr.XMax = Double.MinValue
        tmpMbr.YMax = Double.MinValue

        Dim tmpObj As GraphicsBlock
        ' Each child's stored DblMbr is read, so a child must have its box filled before it is
        ' added, as the ConstructGraphy overloads do.
        For Each tmpObj In unionObj.data


            ' Nothing entries and any type other than PolyLineBlock or ArcBlock are skipped and do
            ' not widen the union.
            If tmpObj Is Nothing Then
            ElseIf TypeOf tmpObj Is PolyLineBlock Or TypeOf tmpObj Is ArcBlock Then

                If tmpMbr.XMin > tmpObj.DblMbr.XMin Then tmpMbr.XMin = tmpObj.DblMbr.XMin
                If tmpMbr.XMax < tmpObj.DblMbr.XMax Then tmpMbr.XMax = tmpObj.DblMbr.XMax
                If tmpMbr.YMin > tmpObj.DblMbr.YMin Then tmpMbr.YMin = tmpObj.DblMbr.YMin
                If tmpMbr.YMax < tmpObj.DblMbr.YMax Then tmpMbr.YMax = tmpObj.DblMbr.YMax
            Else
            End If

        Next tmpObj

        unionObj.DblMbr = tmpMbr
    End Sub

    Public Shared Function ConstructGraphy(ByVal OrignPt As PointDouble, ByVal Radius As Double, ByVal StartAng As Double, ByVal EndAng As Double) As GraphicsBlock
        ' Returns Nothing for an empty center or a non-positive radius.
        If ComponentMath.IsPtDblNothing(OrignPt) OrElse Radius <= 0.0 Then
            Return Nothing
        End If
        Dim Arc1 As New ArcBlock
        '偕弧を作成するにはStartAngを必ず小さくする
        If EndAng < StartAng Then
            ' When the range wraps, End is raised by 360, unless Start is already at or beyond
            ' 360, in which case Start is lowered instead.
            If StartAng >= 360.0 Then
                StartAng -= 360.0
            Else
                EndAng += 360.0
            End If
        End If
        ' The angles are mirrored as 360 minus each value and swapped. For Start 300 and End 30,
        ' End becomes 390, giving StartAng -30 and EndAng 60.
        Arc1.StartAng = 360.0 - EndAng
        Arc1.EndAng = 360.0 - StartAng
        '外接枠を求める
        Arc1.DblMbr.XMin = OrignPt.X - Radius
        ' The box covers the whole circle, not only the swept part of the arc.
        Arc1.DblMbr.YMin = OrignPt.Y - Radius
        Arc1.DblMbr.XMax = OrignPt.X + Radius
        Arc1.DblMbr.YMax = OrignPt.Y + Radius

        Return Arc1
    End Function

    Public Shared Function ConstructGraphy(ByVal startPoint As PointDouble, ByVal endPoint As PointDouble, ByVal otherPoint As PointDouble) As GraphicsBlock
        ' Three-point arc: the radius and center come from ComponentMath and then go to the
        ' end-point overload of ConstructGraphy1.
        Dim r As Double = ComponentMath.CalRadius(startPoint, endPoint, otherPoint)
        Dim orignPt As PointDouble = ComponentMath.CalOriginPt(startPoint, endPoint, r, otherPoint)
        Return ConstructGraphy1(orignPt, r, startPoint, endPoint, otherPoint)
    End Function


    Public Shared Function ConstructGraphy1(ByVal OrignPt As PointDouble, ByVal Radius As Double, ByVal StartAng As Double, ByVal EndAng As Double) As GraphicsBlock
        ' Identical to the four-value ConstructGraphy arc overload, including the 360 mirroring
        ' and the whole-circle box.
        If ComponentMath.IsPtDblNothing(OrignPt) OrElse Radius <= 0.0 Then
            Return Nothing
        End If
        Dim Arc1 As New ArcBlock
        '偕弧を作成するにはStartAngを必ず小さくする
        If EndAng < StartAng Then
            If StartAng >= 360.0 Then
                StartAng -= 360.0
            Else
                EndAng += 360.0
            End If
        End If
        Arc1.StartAng = 360.0 - EndAng
        Arc1.EndAng = 360.0 - StartAng
        '外接枠を求める
        Arc1.DblMbr.XMin = OrignPt.X - Radius
        Arc1.DblMbr.YMin = OrignPt.Y - Radius
        Arc1.DblMbr.XMax = OrignPt.X + Radius
        Arc1.DblMbr.YMax = OrignPt.Y + Radius

        Return Arc1
    End Function

    Public Shared Function ConstructGraphy1(ByVal OrignPt As PointDouble, ByVal Radius As Double, ByVal endPt0 As PointDouble, ByVal endPt1 As PointDouble, ByVal ptOnArc As PointDouble) As GraphicsBlock

        If ComponentMath.IsPtDblNothing(OrignPt) OrElse Radius <= 0.0 Then
            Return Nothing
        End If
        Dim s0 As Double = 0.0
        Dim s1 As Double = 0.0
        ' Each angle is measured from the center to the point with GetLineAngle, and the code
        ' treats these values as degrees on a 360 circle.
        s0 = ComponentMath.GetLineAngle(endPt0, OrignPt)
        s1 = ComponentMath.GetLineAngle(endPt1, OrignPt)
        Dim s2 As Double = ComponentMath.GetLineAngle(ptOnArc, OrignPt)
        ' End points less than 0.001 apart in angle give no arc, so a full circle cannot be built
        ' this way.
        If Math.Abs(s0 - s1) < 0.001 Then
            Return Nothing
        End If
        ' The span is chosen so that it contains the angle of ptOnArc. For s0 300, s1 60 and s2
        ' 100, the values are swapped to 60..300; with s2 10 instead, s1 becomes 420 and the span
        ' 300..420 covers 370.
        If s0 > s1 Then
            If s2 > s1 AndAlso s2 < s0 Then
                Dim tmp As Double = s0
                s0 = s1
                s1 = tmp
            Else
                s1 = s1 + 360.0
            End If
        Else
            ' When s0 is below s1 but s2 lies outside that range, the arc goes the other way
            ' round. For s0 30, s1 90 and s2 200, the span becomes 90..390.
            If s2 > s1 OrElse s2 < s0 Then
                Dim tmp As Double = s0
                s0 = s1
                s1 = tmp + 360.0
            End If

        End If

        Dim Arc1 As New ArcBlock
        '偕弧を作成するにはStartAngを必ず小さくする
        If s1 < s0 Then
            If s0 >= 360.0 Then
                s0 -= 360.0
            Else
                s1 += 360.0
            End If
        End If
        ' Mirrored like the other arc overloads. The 90..390 example gives StartAng -30 and EndAng
        ' 270.
        Arc1.StartAng = 360.0 - s1
        Arc1.EndAng = 360.0 - s0
        '外接枠を求める
        Arc1.DblMbr.XMin = OrignPt.X - Radius
        Arc1.DblMbr.YMin = OrignPt.Y - Radius
        Arc1.DblMbr.XMax = OrignPt.X + Radius
        Arc1.DblMbr.YMax = OrignPt.Y + Radius

        Return Arc1
    End Function

    Public Shared Function ConstructGraphy(ByVal Pt As PointDouble, ByVal Angle As Double, ByVal size As Double, ByVal caption As String) As GraphicsBlock
        Dim textobj As New TextObjectBlock
        ' The angle and size are rounded to integers with CInt, halves to even.
        textobj.Angle = CInt(Angle)
        textobj.X = Pt.X
        textobj.Y = Pt.Y
        textobj.TextSize = CInt(size)
        textobj.TextStr = caption

        Return textobj
    End Function


    Public Shared Function ConstructGraphy(ByVal OrignPt As PointDouble, ByVal Radius As Double) As GraphicsBlock
        If ComponentMath.IsPtDblNothing(OrignPt) OrElse Radius <= 0.0 Then
            Return Nothing
        End If
        ' Only the bounding square of the circle is set on the ellipse block.
        Dim Ellipse As New EllipseBlock
        '外接枠を求める
        Ellipse.DblMbr.XMin = OrignPt.X - Radius
        Ellipse.DblMbr.YMin = OrignPt.Y - Radius
        Ellipse.DblMbr.XMax = OrignPt.X + Radius
        Ellipse.DblMbr.YMax = OrignPt.Y + Radius

        Return Ellipse
    End Function

    Public Shared Function ConstructGraphy(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble) As GraphicsBlock
        Dim tmpBlock As GraphicsBlock = Nothing
        Dim tmpLine As New PolyLineBlock

        ' The point array is resized to two entries before the end points are stored, and its
        ' exact box comes from SetDblMbr.
        ReDim tmpLine.ps(1)
        tmpLine.ps(0) = pt1
        tmpLine.ps(1) = pt2
        SetDblMbr(tmpLine.ps, tmpLine.DblMbr)
        tmpBlock = tmpLine
        Return tmpBlock
    End Function

    Public Shared Function ConstructGraphy(ByVal col As Collection) As GraphicsBlock
        Dim tmpblock As New UnionBlock
        ' The Collection is 1-based. Every item must be a GraphicsBlock array, because its Length
        ' is read directly.
        For i As Integer = 1 To col.Count
            Dim tmpBlocks() As GraphicsBlock = col(i)
            For j As Integer = 0 To tmpBlocks.Length - 1
                ' Nothing entries inside an array are dropped before they reach the union.
                If tmpBlocks(j) Is Nothing Then Continue For
                tmpblock.data.Add(tmpBlocks(j))
            Next
        Next
        LayerObjectClass.SetUnionDblMbr(tmpblock)
        Return tmpblock
    End Function

    Public Shared Function ConstructGraphyByCol(ByVal col As Collection) As GraphicsBlock
        Dim tmpblock As New UnionBlock
        ' Every item must be a GraphicsBlock. Nothing items are added as they are, and
        ' SetUnionDblMbr later ignores them.
        For Each v As GraphicsBlock In col
            tmpblock.data.Add(v)
        Next
        LayerObjectClass.SetUnionDblMbr(tmpblock)
        Return tmpblock
    End Function
    Public Shared Function ConstructGraphy(ByVal ps() As PointDouble) As GraphicsBlock
        Dim tmpBlock As GraphicsBlock = Nothing
        Dim tmpPolyLine As New PolyLineBlock
        ' The caller's array is assigned by reference, so later changes to it also change the
        ' polyline's points.
        tmpPolyLine.ps = ps

        tmpPolyLine.DblMbr.SetValue(tmpPolyLine.ps)

        tmpBlock = tmpPolyLine
        Return tmpBlock
    End Function

    Public Shared Function ConstructGraphy1(ByVal ps() As PointDouble) As GraphicsBlock
        Dim tmpBlock As UnionBlock = Nothing
        Dim tmpblocks() As GraphicsBlock = Nothing
        If ps IsNot Nothing Then
            ' One two-point line is built for each consecutive pair of points, and the array grows
            ' by one on each pass. With fewer than two points it stays Nothing; with ps Nothing
            ' the function returns Nothing.
            For i As Integer = 0 To ps.Length - 2
                If tmpblocks Is Nothing Then
                    ReDim tmpblocks(0)
                Else
                    ReDim Preserve tmpblocks(tmpblocks.Length)
                End If
                tmpblocks(tmpblocks.Length - 1) = ConstructGraphy(ps(i), ps(i + 1))
            Next
            tmpBlock = ConstructGraphy(tmpblocks)
        End If


        Return tmpBlock
    End Function



    Public Shared Function AllPsIndexOf(ByVal AddPs As ArrayList, ByVal pt As PointDouble) As Integer
        If AddPs.Count = 0 Then Return -1
        ' This is a linear search that returns the first stored point IsSamePoint matches, or -1.
        For i As Integer = 0 To AddPs.Count - 1
            Dim point As PointDouble = AddPs(i)
            If ComponentMath.IsSamePoint(point, pt) Then
                Return i
            End If
        Next
        Return -1
    End Function

    Public Shared Function IsColseUnionObj(ByVal LineObj() As PolyLineBlock, ByVal ArcObj() As ArcBlock) As Boolean
        ' AllVertexPoint holds each distinct end point, and VertexPointObj holds, at the same
        ' index, the collection of objects touching that point.
        Dim AllVertexPoint As New ArrayList
        Dim index1 As Integer = 0
        Dim Index2 As Integer = 0
        Dim tmpPt1 As PointDouble, tmpPt2 As PointDouble
        Dim VertexPointObj(-1) As Collection
        If LineObj IsNot Nothing Then
            For i As Integer = 0 To LineObj.Length - 1
                LineObj(i).GetBegEndPoint(tmpPt1, tmpPt2)
                index1 = AllPsIndexOf(AllVertexPoint, tmpPt1)
                Index2 = AllPsIndexOf(AllVertexPoint, tmpPt2)
                If index1 = -1 Then
                    ' ArrayList.Add returns the new index, so the parallel array grows by exactly
                    ' one slot to match it.
                    index1 = AllVertexPoint.Add(tmpPt1)
                    ReDim Preserve VertexPointObj(index1)
                    VertexPointObj(index1) = New Collection
                End If
                If Index2 = -1 Then
                    Index2 = AllVertexPoint.Add(tmpPt2)
                    ReDim Preserve VertexPointObj(Index2)
                    VertexPointObj(Index2) = New Collection
                End If
                VertexPointObj(index1).Add(LineObj(i))
                VertexPointObj(Index2).Add(LineObj(i))
            Next
        End If
        If ArcObj IsNot Nothing Then
            For i As Integer = 0 To ArcObj.Length - 1
                ArcObj(i).GetBegEndPoint(tmpPt1, tmpPt2)
                index1 = AllPsIndexOf(AllVertexPoint, tmpPt1)
                Index2 = AllPsIndexOf(AllVertexPoint, tmpPt2)
                If index1 = -1 Then
                    index1 = AllVertexPoint.Add(tmpPt1)
                    ReDim Preserve VertexPointObj(index1)
                    VertexPointObj(index1) = New Collection
                End If
                If Index2 = -1 Then
                    Index2 = AllVertexPoint.Add(tmpPt2)
                    ReDim Preserve VertexPointObj(Index2)
                    VertexPointObj(Index2) = New Collection
                End If
                VertexPointObj(index1).Add(ArcObj(i))
                VertexPointObj(Index2).Add(ArcObj(i))
            Next
        End If
        ' With no end points there is nothing to walk, so the objects do not form a loop.
        If AllVertexPoint.Count = 0 Then Return False
        Dim tmpPoint As PointDouble = AllVertexPoint(0)
        Dim tmpindex As Integer = AllPsIndexOf(AllVertexPoint, tmpPoint)
        ' The walk starts at the first vertex, which must touch exactly two objects. The first
        ' object is walked and the second is the stop marker.
        Dim tmpColl As Collection = VertexPointObj(tmpindex)
        If tmpColl Is Nothing Or tmpColl.Count <> 2 Then Return False
        Dim firstObj As GraphicsBlock = tmpColl(1)
        Dim startLineObj As GraphicsBlock = tmpColl(2)
        Dim tmpobj As New UnionBlock
        tmpobj.data.Add(firstObj)
        Dim TmpObj1 As GraphicsBlock = firstObj
        '開始点ではないfirstObjの一点を求める
        TmpObj1.GetBegEndPoint(tmpPt1, tmpPt2)
        ' The walk continues from the end of firstObj that is away from the start vertex.
        If ComponentMath.IsSamePoint(tmpPt1, tmpPoint) Then

            tmpPoint = tmpPt2
        Else
            tmpPoint = tmpPt1
        End If
        Do While True
            ' The loop ends once the walk reaches the second object at the start vertex. For a
            ' triangle A, B, C with A and C at the start, the walk visits A, B and C.
            If IsSameGraphy(TmpObj1, startLineObj) Then
                Exit Do
            End If
            tmpindex = AllPsIndexOf(AllVertexPoint, tmpPoint)
            tmpColl = VertexPointObj(tmpindex)
            ' Every vertex on the way must join exactly two objects; a branch or a dead end means
            ' the shape is not closed.
            If tmpColl Is Nothing Or tmpColl.Count <> 2 Then Return False
            Dim TmpObj11 As GraphicsBlock = tmpColl(1)
            Dim TmpObj12 As GraphicsBlock = tmpColl(2)
            If IsSameGraphy(TmpObj11, TmpObj1) Then
                TmpObj1 = TmpObj12
                tmpobj.data.Add(TmpObj1)
            ElseIf IsSameGraphy(TmpObj12, TmpObj1) Then
                TmpObj1 = TmpObj11
                tmpobj.data.Add(TmpObj1)
            Else
                Return False
            End If
            TmpObj1.GetBegEndPoint(tmpPt1, tmpPt2)
            If ComponentMath.IsSamePoint(tmpPt1, tmpPoint) Then
                tmpPoint = tmpPt2
            Else
                tmpPoint = tmpPt1
            End If


        Loop
        Dim num As Integer = 0
        If LineObj IsNot Nothing Then num += LineObj.Length
        If ArcObj IsNot Nothing Then num += ArcObj.Length


        ' Closure requires the walk to have visited as many objects as were given, so an extra
        ' separate loop or a stray object makes the result False.
        If num = tmpobj.data.Count Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
