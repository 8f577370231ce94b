' Finds the parts of a circle that overlap a drawing object and returns them as arcs.
' EllipOverLayGraphy takes the centre and radius from the ellipse's bounding rectangle, so the
' shape is handled as a circle. It collects the points where the object's segments or arcs cross
' that circle and passes them, with a full 0 to 360 arc, to OrderArc. It then tests the piece
' between each neighbouring pair of points and keeps the pieces that pass. UnionArc joins kept
' pieces that meet end to start into angle ranges, and each range becomes an ArcBlock on the same
' centre and radius.
Imports GraphicsMathLib.ComponentMath
Imports CadLib

Partial Public Class OverlayClass

    ''' <summary>
    ''' Reads ps as consecutive pairs, each pair being the start and end of one piece. It writes the
    ''' merged runs to rePs and their angles about ori to angs, two entries per run. When the end of
    ''' one pair matches the start of the next under IsSamePoint, the two pairs are joined into one
    ''' run held in pSame. Example: ps = A,B,B,C,D,E gives angs = angle(A), angle(C), angle(D),
    ''' angle(E). With fewer than two points it returns before touching angs or rePs.
    ''' </summary>
    Public Shared Sub UnionArc(ByVal ps() As PointDouble, ByVal ori As PointDouble, ByRef angs() As Double, ByRef rePs() As PointDouble)
        If ps Is Nothing OrElse ps.Length < 2 Then Return
        angs = Nothing
        ' A single pair needs no merging, so it is copied as one run.
        If ps.Length = 2 Then
            ReDim angs(1)
            ReDim rePs(1)
            angs(angs.Length - 2) = GetLineAngle(ps(0), ori)
            angs(angs.Length - 1) = GetLineAngle(ps(1), ori)
            rePs(rePs.Length - 2) = ps(0)
            rePs(rePs.Length - 1) = ps(1)
        Else
            '拓扑线段（ 中间节点 也是相邻两个线段的相交点 ）
            Dim pSame() As PointDouble = Nothing
            ' i walks the end point of each pair except the last, and ps(i+1) is the start of the
            ' following pair. The last pair is only read here through ps(i+2), so it is handled
            ' again after the loop.
            For i As Integer = 1 To ps.Length - 2 Step 2
                If IsSamePoint(ps(i), ps(i + 1)) Then
                    ' Opening a run keeps the start of the current pair. Continuing a run only
                    ' moves its end to the end of the next pair.
                    If pSame Is Nothing Then
                        ReDim pSame(1)
                        pSame(0) = ps(i - 1)
                        pSame(1) = ps(i + 2)
                    Else
                        pSame(1) = ps(i + 2)
                    End If
                Else
                    '不拓扑
                    If pSame Is Nothing Then
                        ' The current pair stands alone, so it is emitted as its own run. ReDim
                        ' Preserve to Length+1 grows both arrays by two slots, because the upper
                        ' bound is one less than the length.
                        If angs Is Nothing Then
                            ReDim angs(1)
                            ReDim rePs(1)
                        Else
                            ReDim Preserve angs(angs.Length + 1)
                            ReDim Preserve rePs(rePs.Length + 1)
                        End If
                        angs(angs.Length - 2) = GetLineAngle(ps(i - 1), ori)
                        angs(angs.Length - 1) = GetLineAngle(ps(i), ori)
                        rePs(rePs.Length - 2) = ps(i - 1)
                        rePs(rePs.Length - 1) = ps(i)
                    Else
                        ' A run has ended at ps(i), since pSame(1) was set to this point on the
                        ' previous step. The joined run is emitted and then cleared.
                        If angs Is Nothing Then
                            ReDim angs(1)
                            ReDim rePs(1)
                        Else
                            ReDim Preserve angs(angs.Length + 1)
                            ReDim Preserve rePs(rePs.Length + 1)
                        End If
                        angs(angs.Length - 2) = GetLineAngle(pSame(0), ori)
                        angs(angs.Length - 1) = GetLineAngle(pSame(1), ori)
                        rePs(rePs.Length - 2) = pSame(0)
                        rePs(rePs.Length - 1) = pSame(1)
                        pSame = Nothing
                    End If
                End If
            Next
            ' Flushes a run that is still open when the loop ends. In the input A,B,B,C,C,D the
            ' whole input becomes the single run A to D here.
            If pSame IsNot Nothing Then
                If angs Is Nothing Then
                    ReDim angs(1)
                    ReDim rePs(1)
                Else
                    ReDim Preserve angs(angs.Length + 1)
                    ReDim Preserve rePs(rePs.Length + 1)
                End If
                angs(angs.Length - 2) = GetLineAngle(pSame(0), ori)
                angs(angs.Length - 1) = GetLineAngle(pSame(1), ori)
                rePs(rePs.Length - 2) = pSame(0)
                rePs(rePs.Length - 1) = pSame(1)
            End If
            ' 添加最后一段线
            If IsSameAngle1(angs(angs.Length - 1), GetLineAngle(ps(ps.Length - 1), ori)) Then
                '最后一段弧距离头一段弧有重复节点
                Return
            ElseIf IsSameAngle1(angs(angs.Length - 1), GetLineAngle(ps(ps.Length - 2), ori)) Then
                ' The last stored run ends where the last pair starts, so it is stretched to the
                ' last pair's end instead of adding a new run. If the last run already ended at
                ' the last point, as in the A to D example, the check before this one has already
                ' returned.
                angs(angs.Length - 1) = GetLineAngle(ps(ps.Length - 1), ori)
                rePs(rePs.Length - 1) = ps(ps.Length - 1)
            Else
                ' Otherwise the last pair is separate and is appended. For A,B,B,C,D,E this adds D
                ' to E after the A to C run.
                ReDim Preserve angs(angs.Length + 1)
                ReDim Preserve rePs(rePs.Length + 1)
                angs(angs.Length - 2) = GetLineAngle(ps(ps.Length - 2), ori)
                angs(angs.Length - 1) = GetLineAngle(ps(ps.Length - 1), ori)
                rePs(rePs.Length - 2) = ps(ps.Length - 2)
                rePs(rePs.Length - 1) = ps(ps.Length - 1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' 求椭圆与 图形对象的重叠图形，  注意在椭圆上相邻点不能重复，
    ''' 在圆的两端不能有圆弧的起点角，
    ''' 在图形对象的线段节点不能是拓扑节点
    ''' </summary>
    ''' <param name="EllipObj">椭圆</param>
    ''' <param name="obj">图形对象</param>
    ''' <param name="Path">重叠路径</param>
    ''' <param name="ArcObjs">返回的重叠图形张成的圆弧集合</param>
    Public Shared Sub EllipOverLayGraphy(ByVal EllipObj As EllipseBlock, ByVal mbr1 As MBRDoubleVar, ByVal mbrcol1 As Collection, ByVal obj As GraphicsBlock, ByVal mbr2 As MBRDoubleVar, ByVal mbrcol2 As Collection, ByVal Path As System.Drawing.Drawing2D.GraphicsPath, ByVal IsLineOver As Boolean, ByRef ArcObjs() As ArcBlock)
        ' This returns before ArcObjs is cleared, so when obj is Nothing the caller's array is
        ' left as it was. After this point, ArcObjs stays Nothing whenever no overlap is found.
        If obj Is Nothing Then Return
        ArcObjs = Nothing
        '求椭圆的包容矩形大小
        If IsMbrOver(mbr1, mbr2) = False Then Return

        ' The centre and radius come only from the ellipse's bounding rectangle. The overlap is
        ' therefore computed against a circle, with the full 0 to 360 arc standing for the
        ' ellipse.
        Dim BasePt As PointDouble = GetOriginPtByMbr(EllipObj.DblMbr)
        Dim Radius As Double = GetRadiusByMbr(EllipObj.DblMbr)
        Dim startAng As Double = 0
        Dim endAng As Double = 360
        Dim StartPt As PointDouble
        Dim EndPt As PointDouble
        StartPt = New PointDouble
        EndPt = New PointDouble

        ' The points at 0 and 360 degrees seed the break-point list as its first two entries.
        ' Later intersections are compared only against these two.
        StartPt = GetExtendPt(BasePt, startAng, Radius)
        EndPt = GetExtendPt(BasePt, endAng, Radius)

        Dim EllipsePoints(1) As PointDouble
        EllipsePoints(0) = StartPt
        EllipsePoints(1) = EndPt
        ' This full-circle arc is used by OrderArc and GetMidPt in every branch below.
        Dim nowEllipseArcObj As ArcBlock = LayerObjectClass.ConstructGraphy(BasePt, Radius, startAng, endAng)

        If TypeOf obj Is PolyLineBlock Then
            Dim myObj As PolyLineBlock = CType(obj, PolyLineBlock)
            Dim TopoPolyBase(1) As PointDouble
            TopoPolyBase(0) = EllipsePoints(0)
            TopoPolyBase(1) = EllipsePoints(1)
            Dim myPs() As PointDouble
            myPs = myObj.ps

            '先建立拓扑线
            For j As Integer = 0 To myPs.Length - 2
                ' mbrcol2 is a 1-based Collection holding one bounding rectangle per segment, so
                ' segment j (myPs(j) to myPs(j+1)) uses item j+1. Segments whose rectangle misses
                ' the circle's rectangle are skipped.
                If IsMbrOver(mbr1, mbrcol2.Item(j + 1)) = False Then Continue For
                Dim tPs() As PointDouble = Nothing
                '获得线段与弧的交点
                GetArcLineIntersectPt(myPs(j), myPs(j + 1), BasePt, Radius, startAng, endAng, tPs)
                ' Fewer than two intersection points, such as a single tangent point, add no break
                ' points for this segment.
                If tPs Is Nothing OrElse tPs.Length < 2 Then Continue For
                For k As Integer = 0 To tPs.Length - 1
                    '获得          线段在弧上，                  交点在线段上，              交点在弧上，                 交点以前没有这个节点
                    If IsBreakArc(BasePt, Radius, startAng, endAng, tPs(k)) Then
                        ' A point is kept only if it lies on the circle's arc and on this segment,
                        ' and points matching either seed point are dropped. No other duplicates
                        ' are screened, so a crossing found again at a vertex shared by two
                        ' segments is added again.
                        If IsBreakLine(myPs(j), myPs(j + 1), tPs(k)) = False Then
                            Continue For
                        End If
                        If IsSamePoint(tPs(k), TopoPolyBase(0)) Or IsSamePoint(tPs(k), TopoPolyBase(1)) Then
                            Continue For
                        End If
                        ' The upper bound is set to the old length, so the array grows by exactly
                        ' one.
                        ReDim Preserve TopoPolyBase(TopoPolyBase.Length)
                        TopoPolyBase(TopoPolyBase.Length - 1) = tPs(k)
                    End If
                Next
            Next
            ' OrderArc receives the collected points and the full arc and may leave TopoPolyBase
            ' as Nothing. In that case the call ends with no arcs.
            OrderArc(TopoPolyBase, nowEllipseArcObj)
            If TopoPolyBase Is Nothing Then Return
            Dim myPoint As PointDouble = New PointDouble
            Dim thePs() As PointDouble = Nothing
            Dim ArcAng() As Double
            ' Each neighbouring pair of break points bounds one piece of the circle. The piece is
            ' tested at the midpoint that GetMidPt gives for it on the full arc.
            For j As Integer = 0 To TopoPolyBase.Length - 2
                myPoint = GetMidPt(nowEllipseArcObj, TopoPolyBase(j), TopoPolyBase(j + 1))
                Dim myPoint1 As PointDouble = New PointDouble
                ' When IsOnObjPath returns True, the piece is kept only if IsLineOver is set.
                ' Otherwise it is kept only when LayerObjectClass.IsVisible returns True for
                ' myPoint1, the point that IsOnObjPath fills in.
                If IsOnObjPath(obj, TopoPolyBase(j), TopoPolyBase(j + 1), myPoint, myPoint1) Then
                    If IsLineOver = False Then Continue For
                Else
                    If LayerObjectClass.IsVisible(obj, myPoint1) = False Then Continue For
                End If
                ' Kept pieces are stored as start/end pairs, two slots per piece, which is the
                ' layout UnionArc reads.
                If thePs Is Nothing Then
                    ReDim thePs(1)
                Else
                    ReDim Preserve thePs(thePs.Length + 1)
                End If
                thePs(thePs.Length - 2) = TopoPolyBase(j)
                thePs(thePs.Length - 1) = TopoPolyBase(j + 1)
            Next
            If thePs Is Nothing Then Return
            ArcAng = Nothing
            ' ArcAng comes back as start/end angle pairs about BasePt. The loop below therefore
            ' steps by two and builds one ArcBlock per pair on the circle's centre and radius.
            Call UnionArc(thePs, BasePt, ArcAng)

            For j As Integer = 0 To ArcAng.Length - 1 Step 2
                If ArcObjs Is Nothing Then
                    ReDim ArcObjs(0)
                Else
                    ReDim Preserve ArcObjs(ArcObjs.Length)
                End If
                ArcObjs(ArcObjs.Length - 1) = LayerObjectClass.ConstructGraphy(BasePt, Radius, ArcAng(j), ArcAng(j + 1))
            Next

        ElseIf TypeOf obj Is UnionBlock Then
            Dim myObj As UnionBlock = CType(obj, UnionBlock)
            Dim TopoPolyBase(1) As PointDouble
            TopoPolyBase(0) = EllipsePoints(0)
            TopoPolyBase(1) = EllipsePoints(1)
            Dim myPs() As PointDouble
            Dim obj1 As GraphicsBlock = Nothing

            ' Members of data are read with indices 1 to Count, and item i of mbrcol2 is the
            ' bounding rectangle of member i.
            For i As Integer = 1 To myObj.data.Count
                If IsMbrOver(mbr1, mbrcol2.Item(i)) = False Then Continue For

                obj1 = CType(CType(obj, UnionBlock).data.Item(i), GraphicsBlock)
                ' Polyline members are broken exactly as in the single-polyline branch. Every
                ' other member is cast to ArcBlock below and intersected as a circle.
                If TypeOf obj1 Is PolyLineBlock Then
                    myPs = CType(obj1, PolyLineBlock).ps
                    '先建立拓扑线
                    For j As Integer = 0 To myPs.Length - 2
                        Dim tPs() As PointDouble = Nothing
                        '获得线段与弧的交点
                        GetArcLineIntersectPt(myPs(j), myPs(j + 1), BasePt, Radius, startAng, endAng, tPs)
                        If tPs Is Nothing OrElse tPs.Length < 2 Then Continue For
                        For k As Integer = 0 To tPs.Length - 1
                            '获得          线段在弧上，                  交点在线段上，              交点在弧上，                 交点以前没有这个节点
                            If IsBreakArc(BasePt, Radius, startAng, endAng, tPs(k)) Then
                                If IsBreakLine(myPs(j), myPs(j + 1), tPs(k)) = False Then
                                    Continue For
                                End If
                                If IsSamePoint(tPs(k), TopoPolyBase(0)) Or IsSamePoint(tPs(k), TopoPolyBase(1)) Then
                                    Continue For
                                End If
                                ReDim Preserve TopoPolyBase(TopoPolyBase.Length)
                                TopoPolyBase(TopoPolyBase.Length - 1) = tPs(k)
                            End If
                        Next
                    Next
                Else
                    '从弧获得
                    Dim oriPt1 As PointDouble = GetOriginPtByMbr(obj1.DblMbr)
                    Dim Radius1 As Double = GetRadiusByMbr(obj1.DblMbr)
                    Dim tPs() As PointDouble = Nothing
                    ' GetTowArcIntersectPt is given only centres and radii, so the points are then
                    ' checked against both arcs' angle ranges.
                    GetTowArcIntersectPt(BasePt, Radius, oriPt1, Radius1, tPs)
                    If tPs Is Nothing OrElse tPs.Length < 2 Then Continue For
                    For k As Integer = 0 To tPs.Length - 1
                        '获得          线段在弧上，                  交点在线段上，              交点在弧上，                 交点以前没有这个节点
                        If IsBreakArc(BasePt, Radius, startAng, endAng, tPs(k)) Then
                            ' The member's angles are mirrored before the test. For example,
                            ' StartAng 30 and EndAng 90 are checked as the range 270 to 330.
                            If IsBreakArc(oriPt1, Radius1, 360 - CType(obj1, ArcBlock).EndAng, 360 - CType(obj1, ArcBlock).StartAng, tPs(k)) = False Then
                                Continue For
                            End If
                            If IsSamePoint(tPs(k), TopoPolyBase(0)) Or IsSamePoint(tPs(k), TopoPolyBase(1)) Then
                                Continue For
                            End If
                            ReDim Preserve TopoPolyBase(TopoPolyBase.Length)
                            TopoPolyBase(TopoPolyBase.Length - 1) = tPs(k)
                        End If
                    Next
                End If
            Next

            ' From here the union is handled like a single polyline. However, IsOnObjPath and
            ' IsVisible test the whole UnionBlock, not one member.
            OrderArc(TopoPolyBase, nowEllipseArcObj)
            If TopoPolyBase Is Nothing Then Return
            Dim myPoint As PointDouble = New PointDouble
            Dim thePs() As PointDouble = Nothing
            Dim ArcAng() As Double
            For j As Integer = 0 To TopoPolyBase.Length - 2
                myPoint = GetMidPt(nowEllipseArcObj, TopoPolyBase(j), TopoPolyBase(j + 1))
                Dim myPoint1 As PointDouble = New PointDouble
                If IsOnObjPath(obj, TopoPolyBase(j), TopoPolyBase(j + 1), myPoint, myPoint1) Then
                    If IsLineOver = False Then Continue For
                Else
                    If LayerObjectClass.IsVisible(obj, myPoint1) = False Then Continue For
                End If
                If thePs Is Nothing Then
                    ReDim thePs(1)
                Else
                    ReDim Preserve thePs(thePs.Length + 1)
                End If
                thePs(thePs.Length - 2) = TopoPolyBase(j)
                thePs(thePs.Length - 1) = TopoPolyBase(j + 1)
            Next
            If thePs Is Nothing Then Return
            ArcAng = Nothing
            Call UnionArc(thePs, BasePt, ArcAng)
            For j As Integer = 0 To ArcAng.Length - 1 Step 2
                If ArcObjs Is Nothing Then
                    ReDim ArcObjs(0)
                Else
                    ReDim Preserve ArcObjs(ArcObjs.Length)
                End If
                ArcObjs(ArcObjs.Length - 1) = LayerObjectClass.ConstructGraphy(BasePt, Radius, ArcAng(j), ArcAng(j + 1))
            Next

        ElseIf TypeOf obj Is ArcBlock Or TypeOf obj Is EllipseBlock Then
            Dim TopoPolyBase(1) As PointDouble
            TopoPolyBase(0) = EllipsePoints(0)
            TopoPolyBase(1) = EllipsePoints(1)
            Dim obj1 As GraphicsBlock = Nothing
            If IsMbrOver(mbr1, mbr2) = False Then Return
            obj1 = obj
            '求椭圆与圆弧的相交点
            '先建立拓扑线

            Dim oriPt1 As PointDouble = GetOriginPtByMbr(obj1.DblMbr)
            Dim Radius1 As Double = GetRadiusByMbr(obj1.DblMbr)

            Dim tPs() As PointDouble = Nothing
            ' This finds the intersections of the two circles from their centres and radii.
            GetTowArcIntersectPt(BasePt, Radius, oriPt1, Radius1, tPs)
            ' With fewer than two crossings, only a concentric pair gives a result: the whole
            ' circle at the smaller of the two radii. Circles with different centres give nothing.
            If tPs Is Nothing OrElse tPs.Length < 2 Then
                '完全重叠，没有交点，是圆圈
                If IsSamePoint(BasePt, oriPt1) Then
                    If ArcObjs Is Nothing Then
                        ReDim ArcObjs(0)
                    Else
                        ReDim Preserve ArcObjs(ArcObjs.Length)
                    End If
                    Dim minR As Double = 0
                    If Radius < Radius1 Then
                        minR = Radius
                    Else
                        minR = Radius1
                    End If
                    ' For example, radii 5 and 8 on one centre give a full circle of radius 5.
                    ArcObjs(ArcObjs.Length - 1) = LayerObjectClass.ConstructGraphy(BasePt, minR, 0, 360)
                    Return
                Else
                    Return
                End If
            End If
            For k As Integer = 0 To tPs.Length - 1
                '获得          线段在弧上，                  交点在线段上，              交点在弧上，                 交点以前没有这个节点
                If IsBreakArc(BasePt, Radius, startAng, endAng, tPs(k)) Then
                    ' Only an ArcBlock has its range checked, using the same mirrored angles as
                    ' the union branch. An EllipseBlock is treated as its whole circle.
                    If TypeOf obj1 Is ArcBlock AndAlso IsBreakArc(oriPt1, Radius1, 360 - CType(obj1, ArcBlock).EndAng, 360 - CType(obj1, ArcBlock).StartAng, tPs(k)) = False Then
                        Continue For
                    End If
                    If IsSamePoint(tPs(k), TopoPolyBase(0)) Or IsSamePoint(tPs(k), TopoPolyBase(1)) Then
                        Continue For
                    End If
                    ReDim Preserve TopoPolyBase(TopoPolyBase.Length)
                    TopoPolyBase(TopoPolyBase.Length - 1) = tPs(k)
                End If
            Next

            ' The rest matches the polyline branch: order the points, test each piece at its
            ' midpoint, merge with UnionArc and build the arcs.
            OrderArc(TopoPolyBase, nowEllipseArcObj)
            If TopoPolyBase Is Nothing Then Return
            Dim myPoint As PointDouble = New PointDouble
            Dim thePs() As PointDouble = Nothing
            Dim ArcAng() As Double
            For j As Integer = 0 To TopoPolyBase.Length - 2
                myPoint = GetMidPt(nowEllipseArcObj, TopoPolyBase(j), TopoPolyBase(j + 1))
                Dim myPoint1 As PointDouble = New PointDouble
                If IsOnObjPath(obj, TopoPolyBase(j), TopoPolyBase(j + 1), myPoint, myPoint1) Then
                    If IsLineOver = False Then Continue For
                Else
                    If LayerObjectClass.IsVisible(obj, myPoint1) = False Then Continue For
                End If
                If thePs Is Nothing Then
                    ReDim thePs(1)
                Else
                    ReDim Preserve thePs(thePs.Length + 1)
                End If
                thePs(thePs.Length - 2) = TopoPolyBase(j)
                thePs(thePs.Length - 1) = TopoPolyBase(j + 1)
            Next
            If thePs Is Nothing Then Return
            ArcAng = Nothing
            Call UnionArc(thePs, BasePt, ArcAng)
            For j As Integer = 0 To ArcAng.Length - 1 Step 2
                If ArcObjs Is Nothing Then
                    ReDim ArcObjs(0)
                Else
                    ReDim Preserve ArcObjs(ArcObjs.Length)
                End If
                ArcObjs(ArcObjs.Length - 1) = LayerObjectClass.ConstructGraphy(BasePt, Radius, ArcAng(j), ArcAng(j + 1))
            Next
        End If

    End Sub


End Class
