' Geometry helpers for ComponentMath that decide how polyline segments and arcs overlap, touch or
' contain each other, and that measure them. Arc blocks are handled throughout by reading the
' centre and radius from their DblMbr and flipping their stored angles: the start becomes 360 -
' EndAng and the end becomes 360 - StartAng, before any intersection or point calculation.
' DeductRepeatLen picks the overload that matches the two block types. GetObjPs reduces a block to
' sample points, and IsFullContain tests those points one by one. The segment predicates from
' IsOnSameLine on all begin with IsParallel and then use a fixed 2.0 distance from GetPtToLine to
' judge that two segments share a line. No state is kept: every member is Shared and works only on
' its arguments.
Imports System.Math
Imports CadLib
Imports MxDrawXLib

Partial Public Class ComponentMath
    ''' <summary>
    ''' 扣除扣除循环宽度
    ''' </summary>
    ''' <param name="srcObj">弧形单体指针</param>
    ''' <param name="refObj">连线单体指针</param>
    ''' <param name="width">扣除循环宽度</param>
    Public Shared Function DeductArcRepeatLen(ByVal srcObj As ArcBlock, _
                                          ByVal refObj As PolyLineBlock, _
                                          ByVal width As Integer, _
                                          ByVal pt As PointDouble) As Integer
        ' Stays 0 unless the second offset line gives an accepted point. The first side returns
        ' early, so 0 means neither offset line produced a point that IsBreakArc accepts.
        Dim arcLens As Integer = 0
        Dim linePts(1) As PointDouble
        ' Only the first two vertices of the polyline are used, so a longer polyline is treated as
        ' its first segment.
        linePts(0) = refObj.ps(0)
        linePts(1) = refObj.ps(1)
        '求线偏右值
        MoveByCross(linePts(0), linePts(1), CInt(width / 2))
        ' interPts is tested for Nothing after the intersection call, so it starts as Nothing and
        ' a Nothing result means no candidate points.
        Dim interPts() As PointDouble = Nothing
        ' The intersection uses the full circle and the flipped angles. IsBreakArc then filters
        ' each candidate against the same arc.
        GetArcLineIntersectPt(linePts(0), linePts(1),
            GetOriginPtByMbr(srcObj.DblMbr),
            GetRadiusByMbr(srcObj.DblMbr), 360 - srcObj.EndAng, 360 - srcObj.StartAng,
            interPts)
        If (Not interPts Is Nothing) Then
            Dim i As Integer
            For i = 0 To interPts.Length - 1
                ' A candidate counts only if IsBreakArc accepts it for the same centre, radius and
                ' flipped angles. The first accepted point ends the method with its distance to
                ' pt.
                If (IsBreakArc(GetOriginPtByMbr(srcObj.DblMbr),
                     GetRadiusByMbr(srcObj.DblMbr),
                     360 - srcObj.EndAng, 360 - srcObj.StartAng, interPts(i))) Then
                    ' The distance is converted to the Integer return type on the way out.
                    Return CalcDistance(pt, interPts(i))
                End If
            Next
        End If
        '求线偏左值
        linePts(0) = refObj.ps(0)
        ' The segment is reloaded from refObj so that the second offset starts from the original
        ' vertices, whatever MoveByCross did to linePts for the first side.
        linePts(1) = refObj.ps(1)
        ' CInt rounds half to even, so the offset is a whole number. Width 7 gives 3.5 and then 4;
        ' width 5 gives 2.5 and then 2. The first side used the same rounded value with the
        ' opposite sign.
        MoveByCross(linePts(0), linePts(1), -(CInt(width / 2)))
        ' Cleared so that leftover points from the first side can't be taken as hits on this side.
        interPts = Nothing
        GetArcLineIntersectPt(linePts(0), linePts(1),
            GetOriginPtByMbr(srcObj.DblMbr),
            GetRadiusByMbr(srcObj.DblMbr), 360 - srcObj.EndAng, 360 - srcObj.StartAng,
            interPts)
        If (Not interPts Is Nothing) Then
            Dim i As Integer
            For i = 0 To interPts.Length - 1
                If (IsBreakArc(GetOriginPtByMbr(srcObj.DblMbr),
                     GetRadiusByMbr(srcObj.DblMbr),
                     360 - srcObj.EndAng, 360 - srcObj.StartAng, interPts(i))) Then
                    ' Only the first accepted point on this side counts; later candidates are
                    ' ignored.
                    arcLens = CalcDistance(pt, interPts(i))
                    Exit For
                End If
            Next
        End If
        ' 0 when neither side gave an accepted point, including when both intersection calls leave
        ' interPts as Nothing.
        Return arcLens
    End Function
    ''' <summary>
    ''' 扣除扣除循环宽度
    ''' </summary>
    ''' <param name="srcObj">弧形单体指针</param>
    ''' <param name="refObj">连线单体指针</param>
    ''' <param name="width">扣除循环宽度</param>
    Public Shared Function DeductArcRepeatLen(ByVal srcObj As ArcBlock,
                                          ByVal refObj As ArcBlock,
                                          ByVal width As Integer,
                                          ByVal pt As PointDouble) As Integer
        ' Holds a single point: GetArcArcPt returns one point for the two arcs, unlike the
        ' polyline overload, which loops over an array.
        Dim interPts As PointDouble = Nothing
        '偏左则加
        interPts = GetArcArcPt(GetOriginPtByMbr(srcObj.DblMbr),
            GetRadiusByMbr(srcObj.DblMbr), 360 - srcObj.EndAng, 360 - srcObj.StartAng,
            GetOriginPtByMbr(refObj.DblMbr), GetRadiusByMbr(refObj.DblMbr) + (width / 2),
            360 - refObj.EndAng, 360 - refObj.StartAng)
        ' The reference arc widened by width / 2 is tried first. Here width / 2 is a Double, so
        ' width 5 moves the radius by 2.5, whereas the polyline overload rounds the offset with
        ' CInt. The point is kept only if IsBreakArc places it on the source arc.
        If (IsBreakArc(GetOriginPtByMbr(srcObj.DblMbr),
                     GetRadiusByMbr(srcObj.DblMbr),
                     360 - srcObj.EndAng, 360 - srcObj.StartAng, interPts)) Then
            Return CalcDistance(pt, interPts)
        Else
            ' Falls back to the reference arc shrunk by width / 2. A reference radius of 20 and
            ' width 6 give radii 23 for the first try and 17 for this one.
            interPts = GetArcArcPt(GetOriginPtByMbr(srcObj.DblMbr),
                GetRadiusByMbr(srcObj.DblMbr), 360 - srcObj.EndAng, 360 - srcObj.StartAng,
                GetOriginPtByMbr(refObj.DblMbr), GetRadiusByMbr(refObj.DblMbr) - (width / 2),
                360 - refObj.EndAng, 360 - refObj.StartAng)
            ' The inner-side point goes straight to CalcDistance, so this branch returns a
            ' distance from pt to whatever GetArcArcPt produced.
            Return CalcDistance(pt, interPts)
        End If
    End Function

    ''' <summary>
    ''' 扣除扣除循环宽度
    ''' </summary>
    ''' <param name="srcObj">连接单体指针</param>
    ''' <param name="refObj">被连接单体指针</param>
    ''' <param name="width">扣除循环宽度</param>
    Public Shared Function DeductRepeatLen(ByVal srcObj As GraphicsBlock,
                                      ByVal refObj As GraphicsBlock,
                                      ByVal width As Integer,
                                      ByVal pt As PointDouble) As Integer
        ' Receives the result of whichever of the four overloads matches the pair of block types.
        Dim arcLen As Integer = 0
        ' A block that is not a PolyLineBlock is cast to ArcBlock, so each argument must be one or
        ' the other. CType raises InvalidCastException for any other block type.
        If (TypeOf (srcObj) Is PolyLineBlock) Then
            If (TypeOf (refObj) Is PolyLineBlock) Then
                arcLen = DeductLineRepeatLen(CType(srcObj, PolyLineBlock), CType(refObj, PolyLineBlock), width, pt)
            Else
                ' A polyline source with any non-polyline reference passes the reference, as an
                ' ArcBlock, to the DeductLineRepeatLen overload that takes an arc.
                arcLen = DeductLineRepeatLen(CType(srcObj, PolyLineBlock), CType(refObj, ArcBlock), width, pt)
            End If
        Else
            If (TypeOf (refObj) Is PolyLineBlock) Then
                arcLen = DeductArcRepeatLen(CType(srcObj, ArcBlock), CType(refObj, PolyLineBlock), width, pt)
            Else
                arcLen = DeductArcRepeatLen(CType(srcObj, ArcBlock), CType(refObj, ArcBlock), width, pt)
            End If
        End If
        Return arcLen
    End Function
    ''' <summary>
    ''' 获取单体始结点坐标
    ''' </summary>
    ''' <param name="obj">单体指针</param>
    Public Shared Sub GetBegEndPt(ByVal obj As GraphicsBlock, _
                                  ByRef begPt As PointDouble, _
                                  ByRef endPt As PointDouble)
        ' Polylines yield their first two vertices, so a longer polyline returns only its first
        ' segment's ends.
        If (TypeOf (obj) Is PolyLineBlock) Then
            begPt = (CType(obj, PolyLineBlock)).ps(0)
            endPt = (CType(obj, PolyLineBlock)).ps(1)
        Else
            Dim orig As PointDouble
            Dim r As Double
            Dim startAng As Double
            Dim endAng As Double
            orig = GetOriginPtByMbr(obj.DblMbr)
            r = GetRadiusByMbr(obj.DblMbr)
            ' The angles are flipped as elsewhere in this class. begPt comes from 360 - EndAng and
            ' endPt from 360 - StartAng, so the begin point is built from the stored end angle.
            startAng = 360 - (CType(obj, ArcBlock)).EndAng
            endAng = 360 - (CType(obj, ArcBlock)).StartAng
            ' Degrees are converted to radians. With centre (0,0), radius 10, StartAng 0 and
            ' EndAng 90, the angles become 270 and 360, so begPt is (0,-10) and endPt is (10,0),
            ' up to rounding in Cos and Sin.
            begPt.X = orig.X + (Cos(startAng * PI / 180) * r)
            begPt.Y = orig.Y + (Sin(startAng * PI / 180) * r)
            endPt.X = orig.X + (Cos(endAng * PI / 180) * r)
            endPt.Y = orig.Y + (Sin(endAng * PI / 180) * r)
        End If
    End Sub

    ''' <summary>
    ''' 求多边形面积
    ''' </summary>
    ''' <param name="ps">多边形顺时针节点</param>
    Public Shared Function CalcArea(ByVal ps() As PointDouble) As Double
        ' Accumulates the shoelace sum; val starts at 0 as the default for a Double.
        Dim val As Double
        Dim i As Integer
        For i = 0 To ps.Length - 1 Step 1
            ' The last vertex pairs with the first to close the polygon.
            If (i = ps.Length - 1) Then
                val = val + (ps(i).X * ps(0).Y) - (ps(i).Y * ps(0).X)
            Else
                val = val + (ps(i).X * ps(i + 1).Y) - (ps(i).Y * ps(i + 1).X)
            End If
        Next
        ' Abs makes the result independent of winding, so either vertex order gives the same area.
        ' The square (0,0),(0,2),(2,2),(2,0) gives terms 0, -4, -4, 0, a sum of -8 and an area of
        ' 4. One or two points give 0, and an empty array gives 0 because the loop never runs.
        Return Abs(val / 2)
    End Function
    ''' <summary>
    ''' 求折线长度
    ''' </summary>
    ''' <param name="ps">多边形顺时针节点</param>
    Public Shared Function CalcLength(ByVal ps() As PointDouble) As Double
        Dim val As Double = 0
        ' Sums the open path only; unlike CalcArea, there is no closing segment back to the first
        ' point. A single point or an empty array returns 0 because the upper bound is below 0.
        For i As Integer = 0 To ps.Length - 2 Step 1
            val = val + CalcDistance(ps(i), ps(i + 1))
        Next
        Return val
    End Function
    ''' <summary>
    ''' 获取单体节点
    ''' </summary>
    ''' <param name="obj">单体指针</param>
    ''' <param name="ps">节点</param>
    Public Shared Sub GetObjPs(ByVal obj As GraphicsBlock, ByRef ps() As PointDouble)
        ' ps is cleared first, so every early exit (Nothing, text or an empty union) hands back
        ' Nothing, which IsFullContain reads as no points.
        ps = Nothing
        If obj Is Nothing Then Exit Sub
        If (TypeOf (obj) Is TextObjectBlock) Then
            Exit Sub
        ElseIf (TypeOf (obj) Is PolyLineBlock) Then
            ReDim Preserve ps((CType(obj, PolyLineBlock).ps.Length - 1))
            ' Arrays are reference types, so ps now refers to the polyline's own vertex array.
            ' Writing through ps after this changes the block's vertices.
            ps = (CType(obj, PolyLineBlock).ps)
        ElseIf (TypeOf (obj) Is ArcBlock) Then
            Dim ptTmp(1) As PointDouble
            ' GetArcTowPs fills ptTmp with the arc's two ends, found from the centre, the radius
            ' and the flipped angles.
            GetArcTowPs(GetOriginPtByMbr(CType(obj, ArcBlock).DblMbr), GetRadiusByMbr(CType(obj, ArcBlock).DblMbr),
                        360 - CType(obj, ArcBlock).EndAng, 360 - CType(obj, ArcBlock).StartAng, ptTmp)
            ReDim Preserve ps(3)
            ps(0) = ptTmp(0)
            ps(1) = ptTmp(1)
            ' h starts as half the chord. After the branch below, it holds the arc's height above
            ' the chord.
            Dim h As Double = (CalcDistance(ps(0), ps(1)) / 2)
            Dim r = GetRadiusByMbr(obj.DblMbr)
            ' Within 0.001 the chord is a diameter, so the arc is a half circle whose height
            ' equals r.
            If (Math.Abs(r - h) < 0.001) Then
                h = r
            Else
                ' Sagitta = r - Sqrt(r^2 - h^2). For example, r 10 and chord 16 give h 8,
                ' Sqrt(100-64) = 6, and a sagitta of 4. A sweep over 180 uses r + Sqrt(r^2 - h^2).
                Dim sweep As Double = CType(obj, ArcBlock).EndAng - CType(obj, ArcBlock).StartAng
                ' The sweep uses the stored angles, wrapped into 0 to 360. StartAng 300 and EndAng
                ' 60 give -240, which becomes 120.
                If (sweep < 0) Then sweep = sweep + 360
                h = Math.Sqrt((GetRadiusByMbr(obj.DblMbr) * GetRadiusByMbr(obj.DblMbr)) - (h * h))
                If (sweep > 180) Then
                    h = GetRadiusByMbr(obj.DblMbr) + h
                Else
                    h = GetRadiusByMbr(obj.DblMbr) - h
                End If
            End If
            ' Both chord ends are pushed h along the same perpendicular, so ps(0), ps(1), ps(3)
            ' and ps(2) form a rectangle that is the chord's length by the arc's height. The side
            ' it falls on follows from GetLineAngle and the endpoint order.
            Dim ang As Double = GetLineAngle(ps(0), ps(1)) + 90
            ps(2) = GetExtendPt(ps(0), ang, h)
            ps(3) = GetExtendPt(ps(1), ang, h)
        ElseIf (TypeOf (obj) Is EllipseBlock) Then
            ' A circle or ellipse block is boxed by the square of side 2r around its MBR centre.
            ' The corners go in the order (-r,+r), (-r,-r), (+r,-r), (+r,+r) from the centre, so
            ' centre (5,5) and r 2 give (3,7), (3,3), (7,3), (7,7).
            ReDim Preserve ps(3)
            Dim pt As PointDouble = GetOriginPtByMbr(obj.DblMbr)
            ' The radius is kept as a Double, so the square is built from the exact value.
            Dim r As Double = GetRadiusByMbr(obj.DblMbr)
            ps(0).X = pt.X - r
            ps(0).Y = pt.Y + r
            ps(1).X = pt.X - r
            ps(1).Y = pt.Y - r
            ps(2).X = pt.X + r
            ps(2).Y = pt.Y - r
            ps(3).X = pt.X + r
            ps(3).Y = pt.Y + r
        ElseIf (obj Is Nothing) Then
            Exit Sub
        Else
            ' Any other block is taken to be a UnionBlock; the implicit conversion raises
            ' InvalidCastException if it is not one.
            Dim unionObj As UnionBlock
            unionObj = obj
            If unionObj.data.Count = 0 Then
                Exit Sub
            Else
                Dim i As Integer
                ' data is read with indexes 1 to Count, so it is treated as one-based.
                For i = 1 To unionObj.data.Count
                    If (TypeOf (unionObj.data(i)) Is PolyLineBlock) Then
                        If (ps Is Nothing) Then
                            ' Each polyline member adds only its first two vertices, even if it
                            ' has more.
                            ReDim Preserve ps(1)
                            ps(0) = CType(unionObj.data(i), PolyLineBlock).ps(0)
                            ps(1) = CType(unionObj.data(i), PolyLineBlock).ps(1)
                        Else
                            ' An upper bound of Length + 1 adds two slots. A length of 2 becomes
                            ' 4, and the new points go at indexes 2 and 3.
                            ReDim Preserve ps((ps.Length + 1))
                            ps(ps.Length - 2) = CType(unionObj.data(i), PolyLineBlock).ps(0)
                            ps(ps.Length - 1) = CType(unionObj.data(i), PolyLineBlock).ps(1)
                        End If
                    Else
                        ' Members that are not polylines are treated as arcs: their ends come from
                        ' GetBegEndPoint, and a third point is added on the arc between them.
                        Dim begPt() As PointDouble = New PointDouble(1) {}
                        CType(unionObj.data(i), GraphicsBlock).GetBegEndPoint(begPt(0), begPt(1))
                        Dim midPt As PointDouble = Nothing
                        Dim begAng, endAng As Double
                        Dim orig As PointDouble
                        Dim r As Double
                        begAng = 360 - CType(unionObj.data(i), ArcBlock).EndAng
                        endAng = 360 - CType(unionObj.data(i), ArcBlock).StartAng
                        orig = GetOriginPtByMbr(CType(unionObj.data(i), GraphicsBlock).DblMbr)
                        r = GetRadiusByMbr(CType(unionObj.data(i), GraphicsBlock).DblMbr)
                        ' The middle point lies at the mean of the flipped angles, at radius r.
                        ' Flipped angles 270 and 360 put it at 315 degrees.
                        midPt = GetExtendPt(orig,
                                            (begAng + endAng) / 2,
                                            r)
                        If (ps Is Nothing) Then
                            ReDim Preserve ps(2)
                        Else
                            ' An upper bound of Length + 2 adds three slots. A length of 4 becomes
                            ' 7, so the begin, middle and end points land at 4, 5 and 6; a first
                            ' arc fills indexes 0 to 2.
                            ReDim Preserve ps((ps.Length + 2))
                        End If
                        ps(ps.Length - 3) = begPt(0)
                        ps(ps.Length - 2) = midPt
                        ps(ps.Length - 1) = begPt(1)
                    End If
                Next
            End If
        End If

    End Sub
    ''' <summary>
    ''' 求单体是否完全包含在另一个单体中
    ''' </summary>
    ''' <param name="srcObj">首单体指针(被包含对像)</param>
    ''' <param name="destObj">次单体指针(包含对像)</param>
    Public Shared Function IsFullContain(ByVal srcObj As GraphicsBlock, _
                                         ByVal destObj As GraphicsBlock) As Boolean
        Dim ps() As PointDouble = Nothing


        ' The points of destObj are tested against srcObj, so the result is True only when every
        ' point of destObj passes IsVisible with srcObj. If destObj gives no points (a text block,
        ' an empty union or Nothing), ps stays Nothing and the result is False.
        Call GetObjPs(destObj, ps)
        If (ps Is Nothing) Then Return False
        Dim i As Integer
        For i = 0 To ps.Length - 1 Step 1
            ' Stops at the first point that IsVisible rejects for srcObj, so the point order from
            ' GetObjPs only affects how early the loop ends.
            If (LayerObjectClass.IsVisible(srcObj, ps(i)) = False) Then
                Return False
            End If
        Next

        Return True
    End Function
    ''' <summary>
    ''' 求两线段是否重合
    ''' </summary>
    ''' <param name="pt1">线段1始结点</param>
    ''' <param name="pt2">线段1终结点</param>
    ''' <param name="pt3">线段2始结点</param>
    ''' <param name="pt4">线段2终结点</param>
    Public Shared Function IsSameLine(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, _
                                      ByVal pt3 As PointDouble, ByVal pt4 As PointDouble) As Boolean
        ' The endpoints may match in either order, so (0,0)-(5,0) and (5,0)-(0,0) count as the
        ' same segment through the second branch. How close the points must be is whatever
        ' IsSamePoint allows.
        If (IsSamePoint(pt1, pt3) = True AndAlso _
            IsSamePoint(pt2, pt4) = True) Then
            Return True
        ElseIf (IsSamePoint(pt1, pt4) = True AndAlso _
            IsSamePoint(pt2, pt3) = True) Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' 求两圆弧是否完全相同
    ''' </summary>
    ''' <param name="orig1">圆弧1圆心坐标</param>
    ''' <param name="r1">圆弧1半径</param>
    ''' <param name="startAng1">圆弧1起始角度(数学坐标系)</param>
    ''' <param name="endAng1">圆弧1结束角度(数学坐标系)</param>
    ''' <param name="orig2">圆弧2圆心坐标</param>
    ''' <param name="r2">圆弧2半径</param>
    ''' <param name="startAng2">圆弧2起始角度(数学坐标系)</param>
    ''' <param name="endAng2">圆弧2结束角度(数学坐标系)</param>
    Public Shared Function IsSameArc(ByVal orig1 As PointDouble, _
                                     ByVal r1 As Double, _
                                     ByVal startAng1 As Double, _
                                     ByVal endAng1 As Double, _
                                     ByVal orig2 As PointDouble, _
                                     ByVal r2 As Double, _
                                     ByVal startAng2 As Double, _
                                     ByVal endAng2 As Double) As Boolean
        ' The centres go through IsSamePoint and the radii through a fixed 0.1 tolerance. Radii 10
        ' and 10.05 pass; 10 and 10.2 do not.
        If (IsSamePoint(orig1, orig2) = True) Then
            If (System.Math.Abs(r1 - r2) < 0.1) Then
                Dim tmpPt1, tmpPt2, tmpPt3, tmpPt4 As PointDouble
                ' The angles are used as given, with no 360 flip, and each arc's ends are built
                ' from that arc's own centre and radius.
                tmpPt1 = GetExtendPt(orig1, startAng1, r1)
                tmpPt2 = GetExtendPt(orig1, endAng1, r1)
                tmpPt3 = GetExtendPt(orig2, startAng2, r2)
                tmpPt4 = GetExtendPt(orig2, endAng2, r2)
                ' Ends are matched start to start and end to end only, so the same arc given with
                ' its angles swapped returns False.
                If (IsSamePoint(tmpPt1, tmpPt3) AndAlso _
                    IsSamePoint(tmpPt2, tmpPt4)) Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' 求两直线或重叠
    ''' </summary>
    ''' <param name="line1">直线1</param>
    ''' <param name="line2">直线2</param>
    Public Shared Function IsOnSameLineOrArc(ByVal line1 As GraphicsBlock, ByVal line2 As GraphicsBlock) As Boolean
        ' A mixed pair (one polyline, one arc) and any other types fall through to False.
        If (TypeOf (line1) Is PolyLineBlock AndAlso TypeOf (line2) Is PolyLineBlock) Then
            Dim bpt1, bpt2 As PointDouble
            ' The segment ends come from each block's GetBegEndPoint and are compared with
            ' IsOnSameLine.
            Call line1.GetBegEndPoint(bpt1, bpt2)
            Dim bpt3, bpt4 As PointDouble
            Call line2.GetBegEndPoint(bpt3, bpt4)
            If (IsOnSameLine(bpt1, bpt2, bpt3, bpt4)) Then
                Return True
            End If
        ElseIf (TypeOf (line1) Is ArcBlock AndAlso TypeOf (line2) Is ArcBlock) Then
            Dim orig1 As PointDouble = GetOriginPtByMbr(line1.DblMbr)
            Dim r1 As Double = GetRadiusByMbr(line1.DblMbr)
            Dim orig2 As PointDouble = GetOriginPtByMbr(line2.DblMbr)
            Dim r2 As Double = GetRadiusByMbr(line2.DblMbr)
            ' Arcs match when they share a centre and the radii are exactly equal, unlike the 0.1
            ' tolerance in IsSameArc. The angles are not compared, so two arcs on one circle match
            ' even if their spans do not meet.
            If (IsSamePoint(orig1, orig2) AndAlso r1 = r2) Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' 求两直线或重叠
    ''' </summary>
    ''' <param name="line1pt1">直线1坐标1</param>
    ''' <param name="line1pt2">直线1坐标2</param>
    ''' <param name="line2pt1">直线2坐标1</param>
    ''' <param name="line2pt2">直线2坐标2</param>
    Public Shared Function IsOnSameLine(ByVal line1pt1 As PointDouble, ByVal line1pt2 As PointDouble, _
                                     ByVal line2pt1 As PointDouble, ByVal line2pt2 As PointDouble) As Boolean
        '判断是否同一直线
        If (IsParallel(line1pt1, line1pt2, line2pt1, line2pt2) = False) Then
            '非重合
            Return False
        Else
            If (GetPtToLine(line1pt1, line1pt2, line2pt1) < 2.0 OrElse _
            GetPtToLine(line1pt1, line1pt2, line2pt2) < 2.0) Then
                '重合
                Return True
            Else
                '非重合
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' 求小直线是否扣除大直线
    ''' </summary>
    ''' <param name="line1pt1">直线1坐标1</param>
    ''' <param name="line1pt2">直线1坐标2</param>
    ''' <param name="line2pt1">直线2坐标1</param>
    ''' <param name="line2pt2">直线2坐标2</param>
    Public Shared Function IsLineOnLine(ByVal line1pt1 As PointDouble, ByVal line1pt2 As PointDouble, _
                                        ByVal line2pt1 As PointDouble, ByVal line2pt2 As PointDouble) As Boolean
        '判断是否同一直线
        If (IsParallel(line1pt1, line1pt2, line2pt1, line2pt2) = False) Then
            '非重合
            Return False
        Else

            ' The longer segment becomes the container, and the shorter one is tested inside it.
            Dim line1Dis As Double = CalcDistance(line1pt1, line1pt2)
            Dim line2Dis As Double = CalcDistance(line2pt1, line2pt2)
            If (line1Dis > line2Dis) Then
                If (GetPtToLine(line1pt1, line1pt2, line2pt1) < 2.0 OrElse _
                GetPtToLine(line1pt1, line1pt2, line2pt2) < 2.0) Then
                    '重合
                    If (IsOnSect(line2pt1, line1pt1, line1pt2) AndAlso _
                        IsOnSect(line2pt2, line1pt1, line1pt2)) Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    '非重合
                    Return False
                End If
            Else
                If (GetPtToLine(line2pt1, line2pt2, line1pt1) < 2.0 OrElse _
                GetPtToLine(line2pt1, line2pt2, line1pt2) < 2.0) Then
                    '重合
                    If (IsOnSect(line1pt1, line2pt1, line2pt2) AndAlso _
                        IsOnSect(line1pt2, line2pt1, line2pt2)) Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    '非重合
                    Return False
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' 求直线是否完全相交
    ''' </summary>
    ''' <param name="line1pt1">直线1坐标1</param>
    ''' <param name="line1pt2">直线1坐标2</param>
    ''' <param name="line2pt1">直线2坐标1</param>
    ''' <param name="line2pt2">直线2坐标2</param>
    ''' <param name="IsOnlyPt">是否只算端点相交</param>
    Public Shared Function IsLineFullCantionLine(ByVal line1pt1 As PointDouble, ByVal line1pt2 As PointDouble, _
                                        ByVal line2pt1 As PointDouble, ByVal line2pt2 As PointDouble, _
                                        Optional ByVal IsOnlyPt As Boolean = False) As Boolean
        '判断是否平行相交
        If (IsParallel(line1pt1, line1pt2, line2pt1, line2pt2) = False) Then
            '平行不相交
            Return False
        End If
        If ((IsSamePoint(line1pt1, line2pt1) Or IsSamePoint(line1pt1, line2pt2)) AndAlso _
                   (IsSamePoint(line1pt2, line2pt1) Or IsSamePoint(line1pt2, line2pt2))) Then
            Return True
        ElseIf (GetPtToLine(line1pt1, line1pt2, line2pt1) < 2.0) Then
            '同条直线相交
            If (IsOnlyPt = False) Then
                If (IsSamePoint(line1pt1, line2pt1) = True) Then
                    If (IsBreakLine(line1pt1, line1pt2, line2pt2) = True) Then
                        Return True
                    Else
                        Return False
                    End If
                ElseIf (IsSamePoint(line1pt1, line2pt2) = True) Then
                    If (IsBreakLine(line1pt1, line1pt2, line2pt1) = True) Then
                        Return True
                    Else
                        Return False
                    End If
                ElseIf (IsSamePoint(line1pt2, line2pt1) = True) Then
                    If (IsBreakLine(line1pt1, line1pt2, line2pt2) = True) Then
                        Return True
                    Else
                        Return False
                    End If
                ElseIf (IsSamePoint(line1pt2, line2pt2) = True) Then
                    If (IsBreakLine(line1pt1, line1pt2, line2pt1) = True) Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    If (IsBreakLine(line1pt1, line1pt2, line2pt1) = True Or _
                        IsBreakLine(line1pt1, line1pt2, line2pt2) = True) Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Else
                ' With IsOnlyPt set, any shared end returns True without further checks. Without
                ' one, the same either-end test as above decides.
                If IsSamePoint(line1pt1, line2pt1) Then
                    Return True
                ElseIf IsSamePoint(line1pt1, line2pt2) Then
                    Return True
                ElseIf IsSamePoint(line1pt2, line2pt1) Then
                    Return True
                ElseIf IsSamePoint(line1pt2, line2pt2) Then
                    Return True
                Else
                    If (IsBreakLine(line1pt1, line1pt2, line2pt1) = True Or _
                        IsBreakLine(line1pt1, line1pt2, line2pt2) = True) Then
                        Return True
                    Else
                        Return False
                    End If
                End If

            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' 求直线是否相交
    ''' </summary>
    ''' <param name="line1pt1">直线1坐标1</param>
    ''' <param name="line1pt2">直线1坐标2</param>
    ''' <param name="line2pt1">直线2坐标1</param>
    ''' <param name="line2pt2">直线2坐标2</param>
    ''' <param name="IsOnlyPt">是否只算端点相交</param>
    Public Shared Function IsLineCantionLine(ByVal line1pt1 As PointDouble, ByVal line1pt2 As PointDouble, _
                                        ByVal line2pt1 As PointDouble, ByVal line2pt2 As PointDouble, _
                                        Optional ByVal IsOnlyPt As Boolean = False) As Boolean
        '判断是否平行相交
        If (IsParallel(line1pt1, line1pt2, line2pt1, line2pt2) = False) Then
            '平行不相交
            Return False
        End If
        If ((IsSamePoint(line1pt1, line2pt1) Or IsSamePoint(line1pt1, line2pt2)) AndAlso _
                   (IsSamePoint(line1pt2, line2pt1) Or IsSamePoint(line1pt2, line2pt2))) Then
            Return True
        ElseIf (GetPtToLine(line1pt1, line1pt2, line2pt1) < 2.0) Then
            '同条直线相交
            If (IsOnlyPt = False) Then
                If (IsSamePoint(line1pt1, line2pt1) = True) Then
                    If (IsBreakLine(line1pt1, line1pt2, line2pt2) = True Or _
                        IsBreakLine(line2pt1, line2pt2, line1pt2) = True) Then
                        Return True
                    Else
                        Return False
                    End If
                ElseIf (IsSamePoint(line1pt1, line2pt2) = True) Then
                    If (IsBreakLine(line1pt1, line1pt2, line2pt1) = True Or _
                        IsBreakLine(line2pt1, line2pt2, line1pt2) = True) Then
                        Return True
                    Else
                        Return False
                    End If
                ElseIf (IsSamePoint(line1pt2, line2pt1) = True) Then
                    If (IsBreakLine(line1pt1, line1pt2, line2pt2) = True Or _
                        IsBreakLine(line2pt1, line2pt2, line1pt1) = True) Then
                        Return True
                    Else
                        Return False
                    End If
                ElseIf (IsSamePoint(line1pt2, line2pt2) = True) Then
                    If (IsBreakLine(line1pt1, line1pt2, line2pt1) = True Or _
                        IsBreakLine(line2pt1, line2pt2, line1pt1) = True) Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    If (IsBreakLine(line1pt1, line1pt2, line2pt1) = True Or _
                        IsBreakLine(line1pt1, line1pt2, line2pt2) = True) Then
                        Return True
                    ElseIf (IsBreakLine(line2pt1, line2pt2, line1pt1) = True Or _
                        IsBreakLine(line2pt1, line2pt2, line1pt2) = True) Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Else
                ' With IsOnlyPt set, a shared end is enough. Otherwise the same two-way
                ' IsBreakLine test as the branch above decides.
                If IsSamePoint(line1pt1, line2pt1) Then
                    Return True
                ElseIf IsSamePoint(line1pt1, line2pt2) Then
                    Return True
                ElseIf IsSamePoint(line1pt2, line2pt1) Then
                    Return True
                ElseIf IsSamePoint(line1pt2, line2pt2) Then
                    Return True
                Else
                    If (IsBreakLine(line1pt1, line1pt2, line2pt1) = True Or _
                        IsBreakLine(line1pt1, line1pt2, line2pt2) = True) Then
                        Return True
                    ElseIf (IsBreakLine(line2pt1, line2pt2, line1pt1) = True Or _
                        IsBreakLine(line2pt1, line2pt2, line1pt2) = True) Then
                        Return True
                    Else
                        Return False
                    End If
                End If

            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' 求两直线重叠工程(可能存在的)
    ''' </summary>
    ''' <param name="line1pt1">直线1坐标1</param>
    ''' <param name="line1pt2">直线1坐标2</param>
    ''' <param name="line2pt1">直线2坐标1</param>
    ''' <param name="line2pt2">直线2坐标2</param>
    Public Shared Function GetOverLineLen(ByVal line1pt1 As PointDouble, ByVal line1pt2 As PointDouble, _
                                        ByVal line2pt1 As PointDouble, ByVal line2pt2 As PointDouble) As Double
        '首先判断是否平行相交
        If (IsParallel(line1pt1, line1pt2, line2pt1, line2pt2) = False) Then
            '平行不相交
            Return Nothing
        End If
        If ((IsSamePoint(line1pt1, line2pt1) Or IsSamePoint(line1pt1, line2pt2)) AndAlso _
                   (IsSamePoint(line1pt2, line2pt1) Or IsSamePoint(line1pt2, line2pt2))) Then
            Return CalcDistance(line1pt1, line1pt2)
        ElseIf (GetPtToLine(line1pt1, line1pt2, line2pt1) < 2.0) Then
            '同条直线相交
            If (IsSamePoint(line1pt1, line2pt1) = True) Then
                If (IsBreakLine(line1pt1, line1pt2, line2pt2) = True) Then
                    Return CalcDistance(line1pt1, line2pt2)
                ElseIf (IsBreakLine(line2pt1, line2pt2, line1pt2) = True) Then
                    Return CalcDistance(line1pt1, line1pt2)
                Else
                    Return Nothing
                End If
            ElseIf (IsSamePoint(line1pt1, line2pt2) = True) Then
                If (IsBreakLine(line1pt1, line1pt2, line2pt1) = True) Then
                    Return CalcDistance(line1pt1, line2pt1)
                ElseIf (IsBreakLine(line2pt1, line2pt2, line1pt2) = True) Then
                    Return CalcDistance(line1pt1, line1pt2)
                Else
                    Return Nothing
                End If
            ElseIf (IsSamePoint(line1pt2, line2pt1) = True) Then
                If (IsBreakLine(line1pt1, line1pt2, line2pt2) = True) Then
                    Return CalcDistance(line1pt2, line2pt2)
                ElseIf (IsBreakLine(line2pt1, line2pt2, line1pt1) = True) Then
                    Return CalcDistance(line1pt2, line1pt1)
                Else
                    Return Nothing
                End If
            ElseIf (IsSamePoint(line1pt2, line2pt2) = True) Then
                If (IsBreakLine(line1pt1, line1pt2, line2pt1) = True) Then
                    Return CalcDistance(line1pt2, line2pt1)
                ElseIf (IsBreakLine(line2pt1, line2pt2, line1pt1) = True) Then
                    Return CalcDistance(line1pt2, line1pt1)
                Else
                    Return Nothing
                End If
            Else
                ' No shared end: when one segment holds both ends of the other, the inner
                ' segment's length is returned.
                If (IsBreakLine(line1pt1, line1pt2, line2pt1) = True AndAlso _
                    IsBreakLine(line1pt1, line1pt2, line2pt2) = True) Then
                    Return CalcDistance(line2pt1, line2pt2)
                ElseIf (IsBreakLine(line2pt1, line2pt2, line1pt1) = True AndAlso _
                   IsBreakLine(line2pt1, line2pt2, line1pt2) = True) Then
                    Return CalcDistance(line1pt1, line1pt2)
                ElseIf (IsBreakLine(line1pt1, line1pt2, line2pt1) = True) Then
                    If (IsBreakLine(line2pt1, line2pt2, line1pt1) = True) Then
                        Return CalcDistance(line2pt1, line1pt1)
                    Else
                        ' Reached when line1pt1 is rejected; line1pt2 is used without being tested
                        ' itself.
                        Return CalcDistance(line2pt1, line1pt2)
                    End If
                ElseIf (IsBreakLine(line1pt1, line1pt2, line2pt2) = True) Then
                    If (IsBreakLine(line2pt1, line2pt2, line1pt1) = True) Then
                        Return CalcDistance(line2pt2, line1pt1)
                    Else
                        Return CalcDistance(line2pt2, line1pt2)
                    End If
                Else
                    Return Nothing
                End If
            End If
        Else
            Return Nothing
        End If
    End Function

End Class
