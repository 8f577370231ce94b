' Compares pairs of CAD pieces that are either straight segments (PolyLineBlock, read by its first
' two vertices) or circular arcs (ArcBlock, whose centre and radius come from its bounding
' rectangle DblMbr). It finds the overlap of two parallel segments or two concentric arcs, either
' as a new piece or as a rounded length, and finds their crossing point and offset points around a
' joint. Arc angles read from an ArcBlock are always turned into 360 minus the stored value before
' any use. GetCrossPartObj and GetCrossPartLen walk the same case table. GetTowGraphyIntOutPt and
' GetPs both start by finding the endpoint that two connected pieces share, and GetGraphyByPs
' rebuilds a chain of UserPoint entries into a UnionBlock. In GetCrossPartObj, GetCrossPartLen,
' GetTowGraphyPt and GetTowGraphyIntOutPt, type pairs outside the handled branches fall through to
' Nothing or 0.
Imports CadLib
Partial Public Class LayerObjectClass
    ''' <summary>
    ''' 求两个几何图形的相同几何中的一个图形
    ''' </summary>
    ''' <param name="obj1"></param>
    ''' <param name="obj2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetCrossPartObj(ByVal obj1 As CadLib.GraphicsBlock, ByVal obj2 As CadLib.GraphicsBlock) As CadLib.GraphicsBlock
        '求两个几何图形的相同几何
        '思路：
        '       将两个要素全部计算为直线几何，计算两几何点的相关关系，将其重叠的部分会最终要素
        '将任何几何要素都转化为两个点，而不是比较点和形状等
        If obj1 Is Nothing Or obj2 Is Nothing Then Return Nothing

        ' Only line with line and arc with arc are compared; any other pair reaches the final
        ' Return Nothing.
        If TypeOf obj1 Is CadLib.PolyLineBlock Then
            If TypeOf obj2 Is CadLib.PolyLineBlock Then
                ' Only ps(0) and ps(1) are read, so a polyline with more vertices is compared by
                ' its first leg alone.
                Dim obj1PtA As CadLib.PointDouble = CType(obj1, CadLib.PolyLineBlock).ps(0)
                Dim obj1PtB As CadLib.PointDouble = CType(obj1, CadLib.PolyLineBlock).ps(1)
                Dim obj2PtA As CadLib.PointDouble = CType(obj2, CadLib.PolyLineBlock).ps(0)
                Dim obj2PtB As CadLib.PointDouble = CType(obj2, CadLib.PolyLineBlock).ps(1)

                ' Segments that are not parallel can share at most a point, so no overlap piece is
                ' built for them.
                If GraphicsMathLib.ComponentMath.IsParallel(obj1PtA, obj1PtB, obj2PtA, obj2PtB) = False Then Return Nothing

                '判断重叠
                If ComponentMath.IsBreakLine(obj1PtA, obj1PtB, obj2PtA) Or ComponentMath.IsBreakLine(obj1PtA, obj1PtB, obj2PtB) Then
                    ' IsBreakLine is given a segment and a point, and the table asks it about each
                    ' endpoint against the other segment. If both ends of obj2 pass against obj1,
                    ' obj2 is the result. If one end of obj2 passes, it is paired with whichever
                    ' end of obj1 passes against obj2. If no end of obj2 passes, only obj1 lying
                    ' wholly on obj2 gives a result.
                    If ComponentMath.IsBreakLine(obj1PtA, obj1PtB, obj2PtA) AndAlso ComponentMath.IsBreakLine(obj1PtA, obj1PtB, obj2PtB) Then
                        '全部重叠
                        If CInt(ComponentMath.CalcDistance(obj2PtA, obj2PtB)) = 0 Then Return Nothing

                        ' Just above, overlaps whose length rounds to 0 under CInt are dropped.
                        ' CInt rounds half to even, so a length of 0.5 also gives 0 and is
                        ' dropped, while 0.6 gives 1 and is kept.
                        Return LayerObjectClass.ConstructGraphy(obj2PtA, obj2PtB)
                    ElseIf ComponentMath.IsBreakLine(obj1PtA, obj1PtB, obj2PtA) Then
                        ' When both ends of obj1 also pass against obj2, the segments cover each
                        ' other, so obj1's span is rebuilt.
                        If ComponentMath.IsBreakLine(obj2PtA, obj2PtB, obj1PtA) AndAlso ComponentMath.IsBreakLine(obj2PtA, obj2PtB, obj1PtB) Then
                            '全部重叠
                            If CInt(ComponentMath.CalcDistance(obj1PtA, obj1PtB)) = 0 Then Return Nothing

                            Return LayerObjectClass.ConstructGraphy(obj1PtA, obj1PtB)
                        ElseIf ComponentMath.IsBreakLine(obj2PtA, obj2PtB, obj1PtA) Then
                            ' obj2PtA lies on obj1 and obj1PtA lies on obj2, so the overlap runs
                            ' between these two endpoints.
                            If CInt(ComponentMath.CalcDistance(obj1PtA, obj2PtA)) = 0 Then Return Nothing

                            Return LayerObjectClass.ConstructGraphy(obj1PtA, obj2PtA)
                        Else
                            ' obj1PtA did not pass, so obj1PtB is taken as the other end of the
                            ' overlap without a further test.
                            If CInt(ComponentMath.CalcDistance(obj1PtB, obj2PtA)) = 0 Then Return Nothing

                            '前重合
                            Return LayerObjectClass.ConstructGraphy(obj1PtB, obj2PtA)
                        End If
                    Else
                        ' This mirrors the branch above, with obj2PtB as the end of obj2 that
                        ' passed against obj1.
                        If ComponentMath.IsBreakLine(obj2PtA, obj2PtB, obj1PtA) AndAlso ComponentMath.IsBreakLine(obj2PtA, obj2PtB, obj1PtB) Then
                            '全部重叠
                            If CInt(ComponentMath.CalcDistance(obj1PtA, obj1PtB)) = 0 Then Return Nothing

                            Return LayerObjectClass.ConstructGraphy(obj1PtA, obj1PtB)
                        ElseIf ComponentMath.IsBreakLine(obj2PtA, obj2PtB, obj1PtA) Then
                            If CInt(ComponentMath.CalcDistance(obj1PtA, obj2PtB)) = 0 Then Return Nothing

                            Return LayerObjectClass.ConstructGraphy(obj1PtA, obj2PtB)
                        Else
                            If CInt(ComponentMath.CalcDistance(obj1PtB, obj2PtB)) = 0 Then Return Nothing

                            Return LayerObjectClass.ConstructGraphy(obj1PtB, obj2PtB)
                        End If
                    End If
                Else
                    ' Neither end of obj2 passed, so the only overlap left is obj1 lying wholly on
                    ' obj2.
                    If ComponentMath.IsBreakLine(obj2PtA, obj2PtB, obj1PtA) AndAlso ComponentMath.IsBreakLine(obj2PtA, obj2PtB, obj1PtB) Then
                        '全部重叠
                        If CInt(ComponentMath.CalcDistance(obj1PtA, obj1PtB)) = 0 Then Return Nothing

                        Return LayerObjectClass.ConstructGraphy(obj1PtA, obj1PtB)
                    Else
                        Return Nothing
                    End If
                End If
            End If
        ElseIf TypeOf obj1 Is CadLib.ArcBlock Then
            If TypeOf obj2 Is CadLib.ArcBlock Then
                ' Centre and radius are derived from the bounding rectangle DblMbr, not from
                ' stored arc fields.
                Dim obj1PtO As CadLib.PointDouble = ComponentMath.GetOriginPtByMbr(obj1.DblMbr)
                Dim obj1PtRad As Double = ComponentMath.GetRadiusByMbr(obj1.DblMbr)

                Dim obj2PtRad As Double = ComponentMath.GetRadiusByMbr(obj2.DblMbr)
                ' Radii may differ by up to 5 units: radii 100 and 104 are still compared, but 100
                ' and 106 return Nothing.
                If 5 < Math.Abs(obj1PtRad - obj2PtRad) Then Return Nothing

                ' Stored angles are flipped as 360 minus the value. PtA is then placed at the end
                ' angle and PtB at the start angle.
                Dim obj1EndAng As Double = (360 - CType(obj1, CadLib.ArcBlock).EndAng)
                Dim obj1StartAng As Double = (360 - CType(obj1, CadLib.ArcBlock).StartAng)

                Dim obj2EndAng As Double = (360 - CType(obj2, CadLib.ArcBlock).EndAng)
                Dim obj2StartAng As Double = (360 - CType(obj2, CadLib.ArcBlock).StartAng)

                Dim obj1PtA As CadLib.PointDouble = ComponentMath.GetExtendPt(obj1PtO, obj1EndAng, obj1PtRad)
                Dim obj1PtB As CadLib.PointDouble = ComponentMath.GetExtendPt(obj1PtO, obj1StartAng, obj1PtRad)

                ' Both ends of obj2 are placed on obj1's circle with obj1's centre and radius.
                ' obj2's own centre must match obj1's, so two arcs are matched by angle only when
                ' they lie on the same circle.
                If ComponentMath.IsSamePoint(obj1PtO, ComponentMath.GetOriginPtByMbr(obj2.DblMbr)) = False Then Return Nothing
                Dim obj2PtA As CadLib.PointDouble = ComponentMath.GetExtendPt(obj1PtO, obj2EndAng, obj1PtRad)
                Dim obj2PtB As CadLib.PointDouble = ComponentMath.GetExtendPt(obj1PtO, obj2StartAng, obj1PtRad)

                ' Each call takes obj1PtA, a second point and the centre. obj12 measures obj1's
                ' own sweep from PtA, and obj13 and obj14 measure where obj2's end and start
                ' points sit from the same PtA. The case choice below compares only these three
                ' numbers.
                Dim obj12CrossAng As Double = ComponentMath.GetTowLinesAngle(obj1PtA, obj1PtB, obj1PtO)

                Dim obj13CrossAng As Double = ComponentMath.GetTowLinesAngle(obj1PtA, obj2PtA, obj1PtO)

                Dim obj14CrossAng As Double = ComponentMath.GetTowLinesAngle(obj1PtA, obj2PtB, obj1PtO)

                ' If neither arc contains the other and neither end of obj2 lies in obj1's sweep,
                ' the function returns here. GetCrossPartLen has no such check.
                If ComponentMath.IsArcContainArc(obj1PtO, obj2PtRad, obj2EndAng, obj2StartAng, obj1PtO, obj1PtRad, obj1EndAng, obj1StartAng) = False AndAlso
                                                    ComponentMath.IsArcContainArc(obj1PtO, obj1PtRad, obj1EndAng, obj1StartAng, obj1PtO, obj2PtRad, obj2EndAng, obj2StartAng) = False AndAlso
                                                    obj12CrossAng < obj13CrossAng AndAlso obj12CrossAng < obj14CrossAng Then
                    Return Nothing
                End If

                '最就是找到交叉点
                If obj12CrossAng >= obj13CrossAng AndAlso obj12CrossAng >= obj14CrossAng Then
                    ' Both of obj2's ends are within obj1's sweep from PtA. When obj2's end
                    ' measures less than its start, obj2 itself is returned, which is the caller's
                    ' own object and not a copy; otherwise the result is Nothing.
                    If obj13CrossAng < obj14CrossAng Then
                        Return obj2
                    Else
                        Return Nothing
                    End If
                ElseIf obj12CrossAng >= obj13CrossAng Then
                    ' Only obj2's end point is within obj1's sweep, so the shared arc runs on
                    ' obj1's circle from obj2's end angle to obj1's start angle. Mod 360 maps a
                    ' converted angle of exactly 360 (stored angle 0) back to 0.
                    Return LayerObjectClass.ConstructGraphy(obj1PtO, obj1PtRad, obj2EndAng Mod 360, obj1StartAng Mod 360)
                ElseIf obj12CrossAng >= obj14CrossAng Then
                    ' Only obj2's start point is within obj1's sweep, so the shared arc runs from
                    ' obj1's end angle to obj2's start angle.
                    Return LayerObjectClass.ConstructGraphy(obj1PtO, obj1PtRad, obj1EndAng Mod 360, obj2StartAng Mod 360)
                Else
                    If obj13CrossAng > obj14CrossAng Then
                        ' Neither end of obj2 is within obj1's sweep. If obj2's end measures more
                        ' than its start, obj1 itself, the caller's own object, is returned.
                        Return obj1
                    Else
                        Return Nothing
                    End If
                End If
            End If
        End If
        ' Reached only for a type pair other than two polylines or two arcs.
        Return Nothing
    End Function

    ''' <summary>
    ''' 两个几何体相交的长度 ： 主要对直线和折线有效果
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Function GetCrossPartLen(ByVal obj1 As CadLib.GraphicsBlock, ByVal obj2 As CadLib.GraphicsBlock) As Integer
        ' Walks the same case table as GetCrossPartObj but returns the overlap's length rounded by
        ' CInt. A result of 0 stands for no overlap, unmatched types or a null input.
        If obj1 Is Nothing Or obj2 Is Nothing Then Return 0

        If TypeOf obj1 Is CadLib.PolyLineBlock Then
            If TypeOf obj2 Is CadLib.PolyLineBlock Then
                Dim obj1PtA As CadLib.PointDouble = CType(obj1, CadLib.PolyLineBlock).ps(0)
                Dim obj1PtB As CadLib.PointDouble = CType(obj1, CadLib.PolyLineBlock).ps(1)
                Dim obj2PtA As CadLib.PointDouble = CType(obj2, CadLib.PolyLineBlock).ps(0)
                Dim obj2PtB As CadLib.PointDouble = CType(obj2, CadLib.PolyLineBlock).ps(1)

                If GraphicsMathLib.ComponentMath.IsParallel(obj1PtA, obj1PtB, obj2PtA, obj2PtB) = False Then Return 0

                '判断重叠
                If ComponentMath.IsBreakLine(obj1PtA, obj1PtB, obj2PtA) Or ComponentMath.IsBreakLine(obj1PtA, obj1PtB, obj2PtB) Then
                    If ComponentMath.IsBreakLine(obj1PtA, obj1PtB, obj2PtA) AndAlso ComponentMath.IsBreakLine(obj1PtA, obj1PtB, obj2PtB) Then
                        '全部重叠
                        Return CInt(ComponentMath.CalcDistance(obj2PtA, obj2PtB))
                    ElseIf ComponentMath.IsBreakLine(obj1PtA, obj1PtB, obj2PtA) Then
                        If ComponentMath.IsBreakLine(obj2PtA, obj2PtB, obj1PtA) AndAlso ComponentMath.IsBreakLine(obj2PtA, obj2PtB, obj1PtB) Then
                            '全部重叠
                            Return CInt(ComponentMath.CalcDistance(obj1PtA, obj1PtB))
                        ElseIf ComponentMath.IsBreakLine(obj2PtA, obj2PtB, obj1PtA) Then
                            ' Unlike GetCrossPartObj, no short-overlap filter is applied here; a
                            ' length that rounds to 0 simply comes back as 0.
                            Return CInt(ComponentMath.CalcDistance(obj1PtA, obj2PtA))
                        Else
                            '前重合
                            Return CInt(ComponentMath.CalcDistance(obj1PtB, obj2PtA))
                        End If
                    Else
                        If ComponentMath.IsBreakLine(obj2PtA, obj2PtB, obj1PtA) AndAlso ComponentMath.IsBreakLine(obj2PtA, obj2PtB, obj1PtB) Then
                            '全部重叠
                            Return CInt(ComponentMath.CalcDistance(obj1PtA, obj1PtB))
                        ElseIf ComponentMath.IsBreakLine(obj2PtA, obj2PtB, obj1PtA) Then
                            Return CInt(ComponentMath.CalcDistance(obj1PtA, obj2PtB))
                        Else
                            Return CInt(ComponentMath.CalcDistance(obj1PtB, obj2PtB))
                        End If
                    End If
                Else
                    If ComponentMath.IsBreakLine(obj2PtA, obj2PtB, obj1PtA) AndAlso ComponentMath.IsBreakLine(obj2PtA, obj2PtB, obj1PtB) Then
                        '全部重叠
                        Return CInt(ComponentMath.CalcDistance(obj1PtA, obj1PtB))
                    Else
                        Return 0
                    End If
                End If
            End If
        ElseIf TypeOf obj1 Is CadLib.ArcBlock Then
            If TypeOf obj2 Is CadLib.ArcBlock Then
                Dim obj1PtO As CadLib.PointDouble = ComponentMath.GetOriginPtByMbr(obj1.DblMbr)
                Dim obj1PtRad As Double = ComponentMath.GetRadiusByMbr(obj1.DblMbr)

                Dim obj2PtO As CadLib.PointDouble = ComponentMath.GetOriginPtByMbr(obj2.DblMbr)
                Dim obj2PtRad As Double = ComponentMath.GetRadiusByMbr(obj2.DblMbr)
                ' The radius tolerance is stricter than in GetCrossPartObj: the difference must be
                ' below 3, so radii 100 and 103 already give 0. The centres must also match before
                ' any angle work is done.
                If Not (Math.Abs(obj1PtRad - obj2PtRad) < 3) Then Return 0
                If ComponentMath.IsSamePoint(obj1PtO, obj2PtO) = False Then Return 0

                Dim obj1EndAng As Double = (360 - CType(obj1, CadLib.ArcBlock).EndAng)
                Dim obj1StartAng As Double = (360 - CType(obj1, CadLib.ArcBlock).StartAng)

                Dim obj2EndAng As Double = (360 - CType(obj2, CadLib.ArcBlock).EndAng)
                Dim obj2StartAng As Double = (360 - CType(obj2, CadLib.ArcBlock).StartAng)

                Dim obj1PtA As CadLib.PointDouble = ComponentMath.GetExtendPt(obj1PtO, obj1EndAng, obj1PtRad)
                Dim obj1PtB As CadLib.PointDouble = ComponentMath.GetExtendPt(obj1PtO, obj1StartAng, obj1PtRad)

                ' Both of obj2's ends are placed on obj1's circle with obj1's radius, so the small
                ' radius difference allowed above plays no further part.
                Dim obj2PtA As CadLib.PointDouble = ComponentMath.GetExtendPt(obj1PtO, obj2EndAng, obj1PtRad)
                Dim obj2PtB As CadLib.PointDouble = ComponentMath.GetExtendPt(obj1PtO, obj2StartAng, obj1PtRad)

                Dim obj12CrossAng As Double = ComponentMath.GetTowLinesAngle(obj1PtA, obj1PtB, obj1PtO)

                Dim obj13CrossAng As Double = ComponentMath.GetTowLinesAngle(obj1PtA, obj2PtA, obj1PtO)

                Dim obj14CrossAng As Double = ComponentMath.GetTowLinesAngle(obj1PtA, obj2PtB, obj1PtO)

                '最就是找到交叉点
                If obj12CrossAng >= obj13CrossAng AndAlso obj12CrossAng >= obj14CrossAng Then
                    If obj13CrossAng < obj14CrossAng Then
                        ' Both ends of obj2 are within obj1's sweep in the expected order, so
                        ' obj2's full CalcLen is returned, rounded.
                        Return CInt(obj2.CalcLen)
                    Else
                        Return 0
                    End If
                ElseIf obj12CrossAng >= obj13CrossAng Then
                    ' Arc length of a partial overlap is the span in degrees times 2πr over 360.
                    ' Adding 360 before Mod keeps the span positive across zero: a start of 10 and
                    ' an end of 350 give (10 − 350 + 360) Mod 360 = 20 degrees. With radius 100
                    ' that is 20 × 100 / 360 × 2π ≈ 34.9, returned as 35.
                    Return CInt(((obj1StartAng - obj2EndAng + 360) Mod 360) * obj1PtRad / 360 * Math.PI * 2)
                ElseIf obj12CrossAng >= obj14CrossAng Then
                    ' Mirror case from obj1's end angle to obj2's start angle, still on obj1's
                    ' radius.
                    Return CInt(((obj2StartAng - obj1EndAng + 360) Mod 360) * obj1PtRad / 360 * Math.PI * 2)
                Else
                    If obj13CrossAng > obj14CrossAng Then
                        ' obj1's full CalcLen is the overlap in this case.
                        Return CInt(obj1.CalcLen)
                    Else
                        Return 0
                    End If
                End If
            End If
        End If
        ' Reached only for a type pair other than two polylines or two arcs.
        Return 0
    End Function

    ''' <summary>
    ''' 根据几何点，按照有序的线连接组成一个图形
    ''' </summary>
    ''' <param name="Ps"></param>
    ''' <returns></returns>
    ''' <remarks>授权将串用，主要是对串中的要素进行组合，如果组合不能通过则，则不做处理</remarks>
    Public Shared Function GetGraphyByPs(ByVal Ps As Collection, ByVal CadObj As CadLib.CadCore) As CadLib.GraphicsBlock
        ' Ps is a 1-based Collection of UserPoint entries. Each consecutive pair Ps(i − 1), Ps(i)
        ' becomes one piece, whose kind comes from the second entry's fid and fno.
        If Ps Is Nothing Then Return Nothing

        Dim GraphicsObjs As Collection = New Collection

        Dim ResultObj As CadLib.GraphicsBlock

        Dim CurObj As CadLib.GraphicsBlock

        Dim i As Integer

        ' Starting at 2 means that zero or one entry produces no piece. A UnionBlock with an empty
        ' data collection is still returned, not Nothing.
        For i = 2 To Ps.Count Step 1
            Dim CurPs As UserPoint = CType(Ps(i), UserPoint)

            ' A fid of −1 marks a point with no source object, so a straight segment joins it to
            ' the previous point.
            If CurPs.fid = -1 Then
                GraphicsObjs.Add(LayerObjectClass.ConstructGraphy(CType(Ps(i - 1), UserPoint).Pt, CType(Ps(i), UserPoint).Pt))
            Else
                ' The source object is looked up in CadObj by fno and fid. When it is not found,
                ' the pair is skipped, which leaves a gap in the chain instead of failing.
                CurObj = CadObj.GetObjValue(CType(Ps(i), UserPoint).fno, CType(Ps(i), UserPoint).fid)
                If CurObj Is Nothing Then
                    Continue For
                End If
                ' A polyline source still yields just a straight segment between the two points,
                ' not the source's own vertices.
                If TypeOf CurObj Is CadLib.PolyLineBlock Then
                    GraphicsObjs.Add(LayerObjectClass.ConstructGraphy(CType(Ps(i - 1), UserPoint).Pt, CType(Ps(i), UserPoint).Pt))
                Else
                    ' Any other source type is rebuilt as an arc on the circle given by its
                    ' bounding rectangle. The arc spans the GetLineAngle values of the two points
                    ' against that centre.
                    Dim CurOrignPt As CadLib.PointDouble = ComponentMath.GetOriginPtByMbr(CurObj.DblMbr)
                    Dim CurAng1 As Double = ComponentMath.GetLineAngle(CType(Ps(i - 1), UserPoint).Pt, CurOrignPt)
                    Dim CurAng2 As Double = ComponentMath.GetLineAngle(CType(Ps(i), UserPoint).Pt, CurOrignPt)
                    ' The angles are first put in ascending order, whatever order the points came
                    ' in. For example, 200 and 30 become 30..200. When that range holds the source
                    ' arc's gap (the direction opposite its middle), the order is reversed so the
                    ' piece runs across the zero-degree direction.
                    If CurAng1 > CurAng2 Then
                        Dim ExAng As Double = CurAng1
                        CurAng1 = CurAng2
                        CurAng2 = ExAng
                    End If
                    If TypeOf CurObj Is CadLib.ArcBlock Then
                        Dim SrcEndAng As Double = (360 - CType(CurObj, CadLib.ArcBlock).EndAng)
                        Dim SrcStartAng As Double = (360 - CType(CurObj, CadLib.ArcBlock).StartAng)
                        ' Adding 360 when the start is below the end unwraps an arc that crosses
                        ' zero, so the mean of the two angles lands in its middle.
                        If SrcStartAng < SrcEndAng Then SrcStartAng += 360
                        ' Worked example: a converted end of 300 and start of 60 become 300 and
                        ' 420. Their mean is 360, plus 180 gives 540, and Mod 360 puts the gap at
                        ' 180.
                        Dim GapAng As Double = ((SrcEndAng + SrcStartAng) / 2 + 180) Mod 360
                        ' Only a gap strictly inside the ascending range triggers the swap.
                        ' Sources that are not ArcBlock keep the ascending order.
                        If GapAng > CurAng1 AndAlso GapAng < CurAng2 Then
                            Dim SwapAng As Double = CurAng1
                            CurAng1 = CurAng2
                            CurAng2 = SwapAng
                        End If
                    End If
                    ' The angles passed here are the GetLineAngle values, not converted arc
                    ' angles. The radius again comes from the bounding rectangle.
                    GraphicsObjs.Add(LayerObjectClass.ConstructGraphy(CurOrignPt, ComponentMath.GetRadiusByMbr(CurObj.DblMbr), CurAng1, CurAng2))
                End If
            End If
        Next

        Dim LineObj As New CadLib.UnionBlock
        ' The UnionBlock holds the same Collection instance that was filled above.
        LineObj.data = GraphicsObjs

        ResultObj = LineObj

        Return ResultObj
    End Function

    ''' <summary>
    ''' 获取两个图形的交点
    ''' </summary>
    ''' <param name="obj1"></param>
    ''' <param name="obj2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetTowGraphyPt(ByVal obj1 As CadLib.GraphicsBlock, ByVal obj2 As CadLib.GraphicsBlock) As CadLib.PointDouble
        If obj1 Is Nothing Or obj2 Is Nothing Then Return Nothing


        Dim obj1BegPt As CadLib.PointDouble
        Dim obj1EndPt As CadLib.PointDouble

        Dim obj2BegPt As CadLib.PointDouble
        Dim obj2EndPt As CadLib.PointDouble

        obj1.GetBegEndPoint(obj1BegPt, obj1EndPt)
        obj2.GetBegEndPoint(obj2BegPt, obj2EndPt)

        Dim ResultPt As CadLib.PointDouble = Nothing

        If TypeOf obj1 Is CadLib.PolyLineBlock Then
            If TypeOf obj2 Is CadLib.PolyLineBlock Then
                ' Each segment is read as its first two vertices, and whatever
                ' GetTowLineIntersecPt returns is the result.
                ResultPt = GraphicsMathLib.ComponentMath.GetTowLineIntersecPt(CType(obj1, CadLib.PolyLineBlock).ps(0), CType(obj1, CadLib.PolyLineBlock).ps(1), CType(obj2, CadLib.PolyLineBlock).ps(0), CType(obj2, CadLib.PolyLineBlock).ps(1))
            ElseIf TypeOf obj2 Is CadLib.ArcBlock Then
                Dim LineToArcPts() As CadLib.PointDouble = Nothing

                Dim LineToArcPt As CadLib.PointDouble

                Dim ArcOriginPt As CadLib.PointDouble = ComponentMath.GetOriginPtByMbr(obj2.DblMbr)
                Dim ArcRadious As Double = ComponentMath.GetRadiusByMbr(obj2.DblMbr)

                Dim ArcEndAng As Double = (360 - CType(obj2, CadLib.ArcBlock).EndAng)
                Dim ArcStartAng As Double = (360 - CType(obj2, CadLib.ArcBlock).StartAng)

                ' The candidates come back through the ByRef array. The arc is passed by centre,
                ' radius and its converted end and start angles.
                ComponentMath.GetArcLineIntersectPt(CType(obj1, CadLib.PolyLineBlock).ps(0), CType(obj1, CadLib.PolyLineBlock).ps(1), ArcOriginPt, ArcRadious, ArcEndAng, ArcStartAng, LineToArcPts)

                ' No candidate array means there is no crossing to choose from.
                If LineToArcPts Is Nothing Then Return Nothing

                ' The first candidate is the fallback. The loop replaces it with the first
                ' candidate that IsArcLineBreak accepts for this arc and segment, so a point is
                ' returned even when none passes.
                LineToArcPt = LineToArcPts(0)
                For Each pt As CadLib.PointDouble In LineToArcPts
                    If ComponentMath.IsArcLineBreak(ArcOriginPt, ArcRadious, ArcEndAng, ArcStartAng, CType(obj1, CadLib.PolyLineBlock).ps(0), CType(obj1, CadLib.PolyLineBlock).ps(1), pt) Then LineToArcPt = pt : Exit For
                Next
                ResultPt = LineToArcPt


            End If
        ElseIf TypeOf obj1 Is CadLib.ArcBlock Then
            If TypeOf obj2 Is CadLib.PolyLineBlock Then
                ' An arc with a line reuses the line-with-arc branch by swapping the arguments, so
                ' the argument order does not change the answer.
                ResultPt = GetTowGraphyPt(obj2, obj1)
            ElseIf TypeOf obj2 Is CadLib.ArcBlock Then
                Dim ArcToArcIntPt() As CadLib.PointDouble = Nothing

                ' Crossings of the two full circles are found first, each circle taken from its
                ' bounding rectangle; the arc extents are only checked in the loop.
                ComponentMath.GetTowArcIntersectPt(ComponentMath.GetOriginPtByMbr(obj1.DblMbr), ComponentMath.GetRadiusByMbr(obj1.DblMbr), ComponentMath.GetOriginPtByMbr(obj2.DblMbr), ComponentMath.GetRadiusByMbr(obj2.DblMbr), ArcToArcIntPt)

                If ArcToArcIntPt IsNot Nothing Then
                    ' The first circle crossing is kept when none passes IsArcArcBreak.
                    ResultPt = ArcToArcIntPt(0)
                    ' The crossing that lies on both arcs is preferred.
                    For Each pt As CadLib.PointDouble In ArcToArcIntPt
                        If ComponentMath.IsArcArcBreak(ComponentMath.GetOriginPtByMbr(obj1.DblMbr), ComponentMath.GetRadiusByMbr(obj1.DblMbr), 360 - CType(obj1, CadLib.ArcBlock).EndAng, 360 - CType(obj1, CadLib.ArcBlock).StartAng,
                                                       ComponentMath.GetOriginPtByMbr(obj2.DblMbr), ComponentMath.GetRadiusByMbr(obj2.DblMbr), 360 - CType(obj2, CadLib.ArcBlock).EndAng, 360 - CType(obj2, CadLib.ArcBlock).StartAng, pt) Then ResultPt = pt : Exit For
                    Next
                End If
            End If
        Else
            ' A first object that is neither polyline nor arc gives Nothing. A polyline or arc
            ' paired with another type leaves ResultPt as Nothing.
            Return Nothing
        End If

        Return ResultPt
    End Function

    ''' <summary>
    ''' 获取相交的外延多边形点
    ''' </summary>
    ''' <param name="obj1"></param>
    ''' <param name="length1">要素1的延伸距离</param>
    ''' <param name="obj2"></param>
    ''' <param name="length2">要素2的延伸距离</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetTowGraphyIntOutPt(ByVal obj1 As CadLib.GraphicsBlock, ByVal length1 As Double, ByVal obj2 As CadLib.GraphicsBlock, ByVal length2 As Double, Optional firPt As PointDouble = Nothing) As CadLib.PointDouble
        If obj1 Is Nothing Or obj2 Is Nothing Then Return Nothing


        Dim obj1BegPt As CadLib.PointDouble
        Dim obj1EndPt As CadLib.PointDouble

        Dim obj2BegPt As CadLib.PointDouble
        Dim obj2EndPt As CadLib.PointDouble

        obj1.GetBegEndPoint(obj1BegPt, obj1EndPt)
        obj2.GetBegEndPoint(obj2BegPt, obj2EndPt)

        '两个相连接的共点
        Dim firstObjCrossPt As PointDouble
        ' The two pieces are expected to join end to end. obj1's begin point is the joint when it
        ' matches either end of obj2; otherwise obj1's end point is taken as the joint without a
        ' check.
        If ComponentMath.IsSamePoint(obj1BegPt, obj2BegPt) Or ComponentMath.IsSamePoint(obj1BegPt, obj2EndPt) Then
            firstObjCrossPt = obj1BegPt
        Else
            firstObjCrossPt = obj1EndPt
        End If
        ' With both extension lengths 0 nothing is offset, so the joint itself is returned.
        If length1 = 0 AndAlso length2 = 0 Then
            '没有延伸长度直接返回相连接的共点
            Return firstObjCrossPt
        End If


        '对象1的其他端点
        Dim obj1TowPt As PointDouble '外面
        obj1TowPt = Nothing

        '对象2的另外一个点
        Dim obj2TowPt As PointDouble '里面
        obj2TowPt = Nothing

        ' Each piece's far end is the one that is not the joint. For obj2, a begin point that does
        ' not match the joint is taken as its far end.
        If ComponentMath.IsSamePoint(obj1BegPt, firstObjCrossPt) Then
            obj1TowPt = obj1EndPt
        Else
            obj1TowPt = obj1BegPt
        End If
        If ComponentMath.IsSamePoint(obj2BegPt, firstObjCrossPt) Then
            obj2TowPt = obj2EndPt
        Else
            obj2TowPt = obj2BegPt
        End If

        '获取外延面
        Dim OutPt As CadLib.PointDouble = Nothing

        If TypeOf obj1 Is CadLib.PolyLineBlock Then
            If TypeOf obj2 Is CadLib.PolyLineBlock Then
                ' Each helper writes its result into OutPt by reference. OutPt stays Nothing for
                ' type pairs not listed here, such as a polyline with another kind of block.
                GraphicsMathLib.ComponentMath.GetLineLineIntOutPt(obj1TowPt, length1, obj2TowPt, length2, firstObjCrossPt, OutPt)
            ElseIf TypeOf obj2 Is CadLib.ArcBlock Then
                Dim ArcOriginPt As CadLib.PointDouble = ComponentMath.GetOriginPtByMbr(obj2.DblMbr)
                Dim ArcRadious As Double = ComponentMath.GetRadiusByMbr(obj2.DblMbr)

                Dim ArcEndAng As Double = (360 - CType(obj2, CadLib.ArcBlock).EndAng)
                Dim ArcStartAng As Double = (360 - CType(obj2, CadLib.ArcBlock).StartAng)

                ' For a line with an arc, only the line's far end is passed; the arc goes in as
                ' centre, radius and converted angles, together with its own length.
                ComponentMath.GetLineArcIntOutPt(obj1TowPt, length1, ArcOriginPt, ArcRadious, ArcEndAng, ArcStartAng, length2, firstObjCrossPt, OutPt)
            End If
        ElseIf TypeOf obj1 Is CadLib.ArcBlock Then
            Dim ArcOriginPt As CadLib.PointDouble = ComponentMath.GetOriginPtByMbr(obj1.DblMbr)
            Dim ArcRadious As Double = ComponentMath.GetRadiusByMbr(obj1.DblMbr)

            Dim ArcEndAng As Double = (360 - CType(obj1, CadLib.ArcBlock).EndAng)
            Dim ArcStartAng As Double = (360 - CType(obj1, CadLib.ArcBlock).StartAng)

            If TypeOf obj2 Is CadLib.PolyLineBlock Then
                ' For an arc with a line, only obj2's far end is passed, because the arc is
                ' described by its centre, radius and angles.
                ComponentMath.GetArcLineIntOutPt(ArcOriginPt, ArcRadious, ArcEndAng, ArcStartAng, length1, obj2TowPt, length2, firstObjCrossPt, OutPt)
            ElseIf TypeOf obj2 Is CadLib.ArcBlock Then
                Dim endOrignPt As CadLib.PointDouble = ComponentMath.GetOriginPtByMbr(obj2.DblMbr)
                Dim endRadious As Double = ComponentMath.GetRadiusByMbr(obj2.DblMbr)

                Dim endEndAng As Double = (360 - CType(obj2, CadLib.ArcBlock).EndAng)
                Dim endStartAng As Double = (360 - CType(obj2, CadLib.ArcBlock).StartAng)

                ComponentMath.GetArcArcIntOutPt(ArcOriginPt, ArcRadious, ArcEndAng, ArcStartAng, length1, endOrignPt, endRadious, endEndAng, endStartAng, length2, firstObjCrossPt, OutPt)
            End If
        Else
            ' A first object that is neither polyline nor arc gives Nothing.
            Return Nothing
        End If

        Return OutPt
    End Function

    ''' <summary>
    ''' 获取直线平移后的点
    ''' </summary>
    ''' <param name="obj1"></param>
    ''' <param name="len1"></param>
    ''' <param name="obj2"></param>
    ''' <param name="len2"></param>
    ''' <param name="CrossPt"></param>
    ''' <param name="ps"></param>
    ''' <remarks></remarks>
    Public Shared Sub GetPs(ByVal obj1 As CadLib.GraphicsBlock, ByVal len1 As Integer, ByVal obj2 As CadLib.GraphicsBlock, ByVal len2 As Integer, ByVal CrossPt As CadLib.PointDouble, ByRef ps() As CadLib.PointDouble)
        ' Clearing ps first means an early exit on null input leaves it as Nothing. Each handled
        ' branch then resizes it to two points, at indices 0 and 1, with ReDim Preserve.
        ps = Nothing

        If obj1 Is Nothing Or obj2 Is Nothing Then Exit Sub

        Dim obj1PtBeg As CadLib.PointDouble
        Dim obj1PtEnd As CadLib.PointDouble
        obj1.GetBegEndPoint(obj1PtBeg, obj1PtEnd)

        Dim obj2PtBeg As CadLib.PointDouble
        Dim obj2PtEnd As CadLib.PointDouble
        obj2.GetBegEndPoint(obj2PtBeg, obj2PtEnd)

        ' When IsSameGraphy holds, obj1 alone supplies the base line and CrossPt marks which of
        ' its ends is the joint.
        If IsSameGraphy(obj1, obj2) Then
            ' In this branch, an obj1 that is not a polyline is cast to ArcBlock, so obj1 must be
            ' one of the two.
            If TypeOf obj1 Is CadLib.PolyLineBlock Then
                Dim obj1PtA As CadLib.PointDouble = CType(obj1, CadLib.PolyLineBlock).ps(0)
                Dim obj1PtB As CadLib.PointDouble = CType(obj1, CadLib.PolyLineBlock).ps(1)

                Dim BasePtA As New CadLib.PointDouble
                Dim BasePtB As New CadLib.PointDouble

                ' BasePtB ends up as the joint: obj1PtA when it matches CrossPt, otherwise
                ' obj1PtB, which is taken without a check.
                If ComponentMath.IsSamePoint(obj1PtA, CrossPt) Then
                    '如果与公共点为A
                    BasePtA = obj1PtB
                    BasePtB = obj1PtA
                Else
                    BasePtA = obj1PtA
                    BasePtB = obj1PtB
                    '在后面
                End If

                ' Adding 90 to the base line's angle gives its perpendicular. The two points sit
                ' len1 to either side of BasePtB along it.
                Dim ang As Double = ComponentMath.GetLineAngle(BasePtA, BasePtB) + 90

                obj1PtA = ComponentMath.GetExtendPt(BasePtB, ang, len1)
                obj1PtB = ComponentMath.GetExtendPt(BasePtB, ang, -len1)

                ReDim Preserve ps(1)

                ' The plus-side point comes first when the line from obj2's end point to it has
                ' the same angle as the base line; otherwise the minus side comes first.
                If ComponentMath.IsSameAngle(ComponentMath.GetLineAngle(BasePtA, BasePtB), ComponentMath.GetLineAngle(obj2PtEnd, obj1PtA)) Then
                    ps(0) = obj1PtA
                    ps(1) = obj1PtB
                Else
                    ps(0) = obj1PtB
                    ps(1) = obj1PtA
                End If
            Else
                Dim obj1PtO As CadLib.PointDouble = ComponentMath.GetOriginPtByMbr(obj1.DblMbr)
                Dim obj1PtRad As Double = ComponentMath.GetRadiusByMbr(obj1.DblMbr)

                Dim obj1EndAng As Double = (360 - CType(obj1, CadLib.ArcBlock).EndAng)
                Dim obj1StartAng As Double = (360 - CType(obj1, CadLib.ArcBlock).StartAng)

                ' For an arc, the base runs between the end point and the start point on its
                ' circle. The same perpendicular offset as for lines is then applied at the joint
                ' end.
                Dim obj1PtA As CadLib.PointDouble = ComponentMath.GetExtendPt(obj1PtO, obj1EndAng, obj1PtRad)
                Dim obj1PtB As CadLib.PointDouble = ComponentMath.GetExtendPt(obj1PtO, obj1StartAng, obj1PtRad)

                Dim BasePtA As New CadLib.PointDouble
                Dim BasePtB As New CadLib.PointDouble

                If ComponentMath.IsSamePoint(obj1PtA, CrossPt) Then
                    '如果与公共点为A
                    BasePtA = obj1PtB
                    BasePtB = obj1PtA
                Else
                    BasePtA = obj1PtA
                    BasePtB = obj1PtB
                    '在后面
                End If

                Dim ang As Double = ComponentMath.GetLineAngle(BasePtA, BasePtB) + 90

                obj1PtA = ComponentMath.GetExtendPt(BasePtB, ang, len1)
                obj1PtB = ComponentMath.GetExtendPt(BasePtB, ang, -len1)

                ReDim Preserve ps(1)

                ' The plus-side point comes first when its distance from the centre is within 2
                ' units of obj2's end point's distance from that centre.
                If Math.Abs(ComponentMath.CalcDistance(obj1PtA, obj1PtO) - ComponentMath.CalcDistance(obj2PtEnd, obj1PtO)) < 2 Then
                    ps(0) = obj1PtA
                    ps(1) = obj1PtB
                Else
                    ps(0) = obj1PtB
                    ps(1) = obj1PtA
                End If
            End If
        Else
            Dim BasePtA As New CadLib.PointDouble
            Dim BasePtB As New CadLib.PointDouble

            ' For two different pieces, BasePtA is obj1's end that matches an end of obj2 and
            ' BasePtB is its other end. All offsets below are built around BasePtB, and CrossPt
            ' plays no part in this branch.
            If ComponentMath.IsSamePoint(obj1PtBeg, obj2PtBeg) Or ComponentMath.IsSamePoint(obj1PtBeg, obj2PtEnd) Then
                BasePtA = obj1PtBeg
                BasePtB = obj1PtEnd
            Else
                BasePtA = obj1PtEnd
                BasePtB = obj1PtBeg
            End If

            Dim ang As Double = 0

            If TypeOf obj1 Is CadLib.PolyLineBlock Then
                If TypeOf obj2 Is CadLib.PolyLineBlock Then
                    ' Both points are offset from BasePtB along the same perpendicular, at
                    ' distances len1 and len2, so equal lengths give the same point twice.
                    ang = ComponentMath.GetLineAngle(BasePtA, BasePtB) + 90

                    ReDim Preserve ps(1)

                    ps(0) = ComponentMath.GetExtendPt(BasePtB, ang, len1)
                    ps(1) = ComponentMath.GetExtendPt(BasePtB, ang, len2)
                ElseIf TypeOf obj2 Is CadLib.ArcBlock Then
                    ReDim Preserve ps(1)

                    ang = ComponentMath.GetLineAngle(BasePtA, BasePtB) + 90

                    ps(0) = ComponentMath.GetExtendPt(BasePtB, ang, len1)
                    Dim obj2PtO As CadLib.PointDouble = ComponentMath.GetOriginPtByMbr(obj2.DblMbr)
                    Dim obj2PtRad As Double = ComponentMath.GetRadiusByMbr(obj2.DblMbr)

                    Dim obj2EndAng As Double = (360 - CType(obj2, CadLib.ArcBlock).EndAng)
                    Dim obj2StartAng As Double = (360 - CType(obj2, CadLib.ArcBlock).StartAng)
                    ' ang1 is BasePtB's GetLineAngle against obj2's centre, and it decides whether
                    ' obj2's end radial or start radial is used.
                    Dim ang1 As Double = ComponentMath.GetLineAngle(BasePtB, obj2PtO)
                    ' The angles are compared within 1 degree, across the wrap at 360. For
                    ' example, 359.5 against 0.2 counts as the end.
                    If Math.Abs(Math.IEEERemainder(ang1 - obj2EndAng, 360)) < 1 Then
                        ' On the end radial the radius grows by len2, and on the start radial it
                        ' shrinks by len2. For example, radius 100 and len2 5 give 105 or 95.
                        ps(1) = ComponentMath.GetExtendPt(obj2PtO, obj2EndAng, obj2PtRad + len2)
                    Else
                        ps(1) = ComponentMath.GetExtendPt(obj2PtO, obj2StartAng, obj2PtRad - len2)
                    End If
                End If
            ElseIf TypeOf obj1 Is CadLib.ArcBlock Then
                If TypeOf obj2 Is CadLib.PolyLineBlock Then
                    ReDim Preserve ps(1)

                    Dim obj1PtO As CadLib.PointDouble = ComponentMath.GetOriginPtByMbr(obj1.DblMbr)
                    Dim obj1PtRad As Double = ComponentMath.GetRadiusByMbr(obj1.DblMbr)

                    Dim obj1EndAng As Double = (360 - CType(obj1, CadLib.ArcBlock).EndAng)
                    Dim obj1StartAng As Double = (360 - CType(obj1, CadLib.ArcBlock).StartAng)
                    ' With an arc first, the radial is chosen from obj1's own centre and BasePtB.
                    ' The end side shrinks the radius by len1 and the start side grows it, the
                    ' reverse of the line-with-arc signs.
                    Dim ang1 As Double = ComponentMath.GetLineAngle(BasePtB, obj1PtO)
                    If Math.Abs(Math.IEEERemainder(ang1 - obj1EndAng, 360)) < 1 Then
                        ps(0) = ComponentMath.GetExtendPt(obj1PtO, obj1EndAng, obj1PtRad - len1)
                    Else
                        ps(0) = ComponentMath.GetExtendPt(obj1PtO, obj1StartAng, obj1PtRad + len1)
                    End If

                    ' ps(1) moves BasePtB by len2 along the GetLineAngle direction from BasePtB to
                    ' the arc's centre.
                    ang = ComponentMath.GetLineAngle(BasePtB, obj1PtO)
                    ps(1) = ComponentMath.GetExtendPt(BasePtB, ang, len2)

                ElseIf TypeOf obj2 Is CadLib.ArcBlock Then
                    Dim obj1PtO As CadLib.PointDouble = ComponentMath.GetOriginPtByMbr(obj1.DblMbr)
                    Dim obj1PtRad As Double = ComponentMath.GetRadiusByMbr(obj1.DblMbr)

                    Dim obj1EndAng As Double = (360 - CType(obj1, CadLib.ArcBlock).EndAng)
                    Dim obj1StartAng As Double = (360 - CType(obj1, CadLib.ArcBlock).StartAng)

                    ' Each arc gets one candidate on its end radial at radius minus len and one on
                    ' its start radial at radius plus len. GetNearPt, given BasePtB and the two
                    ' candidates, then decides which side each arc counts as.
                    Dim obj1PtA As CadLib.PointDouble = ComponentMath.GetExtendPt(obj1PtO, obj1EndAng, obj1PtRad - len1)
                    Dim obj1PtB As CadLib.PointDouble = ComponentMath.GetExtendPt(obj1PtO, obj1StartAng, obj1PtRad + len1)

                    Dim obj2PtO As CadLib.PointDouble = ComponentMath.GetOriginPtByMbr(obj2.DblMbr)
                    Dim obj2PtRad As Double = ComponentMath.GetRadiusByMbr(obj2.DblMbr)

                    Dim obj2EndAng As Double = (360 - CType(obj2, CadLib.ArcBlock).EndAng)
                    Dim obj2StartAng As Double = (360 - CType(obj2, CadLib.ArcBlock).StartAng)

                    Dim obj2PtA As CadLib.PointDouble = ComponentMath.GetExtendPt(obj2PtO, obj2EndAng, obj2PtRad - len2)
                    Dim obj2PtB As CadLib.PointDouble = ComponentMath.GetExtendPt(obj2PtO, obj2StartAng, obj2PtRad + len2)

                    ReDim Preserve ps(1)

                    ' For obj1, the end side means radius minus len1 and the other side means
                    ' plus. For obj2, the end side means radius plus len2 and the other side means
                    ' minus. Both final points lie on the radial at BasePtB's GetLineAngle against
                    ' each centre, not on the candidates themselves.
                    If ComponentMath.IsSamePoint(obj1PtA, ComponentMath.GetNearPt(BasePtB, obj1PtA, obj1PtB)) Then
                        If ComponentMath.IsSamePoint(obj2PtA, ComponentMath.GetNearPt(BasePtB, obj2PtA, obj2PtB)) Then
                            Dim ang1 As Double = ComponentMath.GetLineAngle(BasePtB, obj1PtO)
                            ' For example, radius 100 and len1 5 put ps(0) 95 units from obj1's
                            ' centre.
                            ps(0) = ComponentMath.GetExtendPt(obj1PtO, ang1, obj1PtRad - len1)
                            ang1 = ComponentMath.GetLineAngle(BasePtB, obj2PtO)
                            ps(1) = ComponentMath.GetExtendPt(obj2PtO, ang1, obj2PtRad + len2)
                        Else
                            Dim ang1 As Double = ComponentMath.GetLineAngle(BasePtB, obj1PtO)
                            ps(0) = ComponentMath.GetExtendPt(obj1PtO, ang1, obj1PtRad - len1)
                            ang1 = ComponentMath.GetLineAngle(BasePtB, obj2PtO)
                            ps(1) = ComponentMath.GetExtendPt(obj2PtO, ang1, obj2PtRad - len2)
                        End If
                    Else
                        If ComponentMath.IsSamePoint(obj2PtA, ComponentMath.GetNearPt(BasePtB, obj2PtA, obj2PtB)) Then
                            Dim ang1 As Double = ComponentMath.GetLineAngle(BasePtB, obj1PtO)
                            ps(0) = ComponentMath.GetExtendPt(obj1PtO, ang1, obj1PtRad + len1)
                            ang1 = ComponentMath.GetLineAngle(BasePtB, obj2PtO)
                            ps(1) = ComponentMath.GetExtendPt(obj2PtO, ang1, obj2PtRad + len2)
                        Else
                            Dim ang1 As Double = ComponentMath.GetLineAngle(BasePtB, obj1PtO)
                            ps(0) = ComponentMath.GetExtendPt(obj1PtO, ang1, obj1PtRad + len1)
                            ang1 = ComponentMath.GetLineAngle(BasePtB, obj2PtO)
                            ps(1) = ComponentMath.GetExtendPt(obj2PtO, ang1, obj2PtRad - len2)
                        End If
                    End If
                End If
            End If
        End If
    End Sub
End Class
