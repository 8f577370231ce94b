' Clips lines and arcs against area shapes such as polylines, arcs, ellipses and unions, and
' supplies the geometric tests this needs: line-line intersection, point-on-segment and
' point-on-arc checks, arc length, and centre and radius taken from a bounding box. LineArea is
' the entry point: it picks a clipping routine by the runtime types of the line and the area, then
' normalises the result. Results go back through a ByRef VB Collection that holds flat
' coordinates, 1-based, as X1, Y1, X2, Y2. The Integer return value counts the clip points found
' (0, 1 or 2). A default-constructed PointDouble serves as the "no intersection" value.
Imports CadLib

Partial Public Class ComponentMath
    ''' <summary>
    ''' 获取两线段的交点坐标，
    ''' </summary>
    ''' <param name="line1pt1"></param>
    ''' <param name="line1pt2"></param>
    ''' <param name="line2pt1"></param>
    ''' <param name="line2pt2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetTowLineIntersecPt(ByVal line1pt1 As PointDouble, ByVal line1pt2 As PointDouble, ByVal line2pt1 As PointDouble, ByVal line2pt2 As PointDouble) As PointDouble
        ' The intersection is computed on the infinite lines through both point pairs; whether it
        ' lies inside both segments is a separate test (IsBreakLine / IsLineLineBreak).
        Dim retPt, crosspt As PointDouble
        crosspt = New PointDouble()
        ' A zero-length input segment has no direction, so the empty default point is returned
        ' before any slope is taken.
        If IsSamePoint(line1pt1, line1pt2) OrElse IsSamePoint(line2pt1, line2pt2) Then
            Return crosspt
        End If
        ' A shared endpoint is returned as-is before any slope arithmetic, so touching segments
        ' always give their exact common vertex rather than a rounded value.
        If IsSamePoint(line1pt1, line2pt1) OrElse IsSamePoint(line1pt1, line2pt2) Then
            ConstructPointdouble(line1pt1)
            Return line1pt1
        End If

        If IsSamePoint(line1pt2, line2pt1) OrElse IsSamePoint(line1pt2, line2pt2) Then
            ConstructPointdouble(line1pt2)
            Return line1pt2
        End If

        ' Near-vertical lines (X spread under 0.1) are handled apart so the slope division below
        ' never divides by zero or near zero. Two vertical lines give the empty point.
        If Math.Abs(line1pt1.X - line1pt2.X) < 0.1 AndAlso Math.Abs(line2pt1.X - line2pt2.X) < 0.1 Then
            Return New PointDouble()
        ElseIf Math.Abs(line1pt1.X - line1pt2.X) < 0.1 Then
            crosspt.X = line1pt1.X
            crosspt.Y = (line2pt1.Y - line2pt2.Y) / (line2pt1.X - line2pt2.X) * (line1pt1.X - line2pt1.X) + line2pt1.Y
            ConstructPointdouble(crosspt)
            Return crosspt
        ElseIf Math.Abs(line2pt1.X - line2pt2.X) < 0.1 Then
            crosspt.X = line2pt1.X
            crosspt.Y = (line1pt1.Y - line1pt2.Y) / (line1pt1.X - line1pt2.X) * (line2pt1.X - line1pt1.X) + line1pt1.Y
            ConstructPointdouble(crosspt)
            Return crosspt

        End If


        Dim K1, k2 As Double
        K1 = (line1pt1.Y - line1pt2.Y) / (line1pt1.X - line1pt2.X)
        k2 = (line2pt1.Y - line2pt2.Y) / (line2pt1.X - line2pt2.X)
        ' Slopes that differ by more than 0.001 count as crossing. Example: (0,0)-(10,10) gives K1
        ' = 1 and (0,10)-(10,0) gives k2 = -1, so X = (0 - 0 + 0 - 10)/(-2) = 5 and Y = (0 + 10 -
        ' 0)/2 = 5.
        If Math.Abs(K1 - k2) > 0.001 Then
            '线1与线2的交点坐标
            crosspt.X = (k2 * line2pt1.X - K1 * line1pt1.X + line1pt1.Y - line2pt1.Y) / (k2 - K1)

            ' Y is solved from both line equations at once rather than substituted back from X.
            crosspt.Y = ((line1pt1.X - line2pt1.X) * K1 * k2 + K1 * line2pt1.Y - k2 * line1pt1.Y) / (K1 - k2)
            ConstructPointdouble(crosspt)
            Return crosspt
        Else
            '两线平行
            '判断两线是否平行
            If IsParallel(line1pt1, line1pt2, line2pt1, line2pt2) Then
                '平行
                '判断是否在同一线上
                If IsSamePoint(line1pt1, line2pt1) Then
                    '判断两线是否反方向或向同方向
                    If Math.Abs(GetLineAngle(line1pt2, line1pt1) - GetLineAngle(line2pt2, line2pt1)) < 0.1 Then

                        Return (crosspt)
                    Else
                        crosspt = line1pt1
                        ConstructPointdouble(crosspt)
                        Return (crosspt)
                    End If
                ElseIf IsSamePoint(line1pt1, line2pt2) Then
                    If Math.Abs(GetLineAngle(line1pt2, line1pt1) - GetLineAngle(line2pt1, line2pt2)) < 0.1 Then

                        Return (crosspt)
                    Else
                        crosspt = line1pt1
                        ConstructPointdouble(crosspt)
                        Return (crosspt)
                    End If
                ElseIf IsSamePoint(line1pt2, line2pt1) Then
                    If Math.Abs(GetLineAngle(line1pt1, line1pt2) - GetLineAngle(line2pt2, line2pt1)) < 0.1 Then

                        Return (crosspt)
                    Else
                        crosspt = line1pt2
                        ConstructPointdouble(crosspt)
                        Return (crosspt)
                    End If
                ElseIf IsSamePoint(line1pt2, line2pt2) Then
                    If Math.Abs(GetLineAngle(line1pt1, line1pt2) - GetLineAngle(line2pt1, line2pt2)) < 0.1 Then

                        Return (crosspt)
                    Else
                        crosspt = line1pt2
                        ConstructPointdouble(crosspt)
                        Return (crosspt)
                    End If
                Else
                    '重合
                    Return (crosspt)
                End If
            Else

                '不在同一线上
                Return crosspt
            End If
        End If
        Return retPt
    End Function

    ''' <summary>
    ''' 判断点是否在线段上
    ''' </summary>
    ''' <param name="Linept1"></param>
    ''' <param name="LinePt2"></param>
    ''' <param name="CrossPt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsBreakLine(ByVal Linept1 As PointDouble, ByVal LinePt2 As PointDouble, ByVal CrossPt As PointDouble) As Boolean
        ' A point counts as on the segment when the distances from both ends add up to the segment
        ' length within an absolute 2 units. Example: for (0,0)-(10,0), the point (5,1) gives
        ' 5.099 + 5.099 - 10 = 0.198, which is true. The point (5,5) gives 14.14 - 10 = 4.14,
        ' which is false.
        Dim M2, k1, k2, L As Double
        L = CalcDistance(Linept1, LinePt2)
        M2 = CalcDistance(Linept1, CrossPt)
        k2 = CalcDistance(LinePt2, CrossPt)
        If Math.Abs(L - M2 - k2) <= 2 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Angles are in degrees. Example: R = 10, sAng = 0, eAng = 90 gives 2π·10·90/360 ≈ 15.708. If
    ''' eAng is smaller than sAng the length comes out negative.
    ''' </summary>
    Public Shared Function GetArcLen(ByVal orig As PointDouble, ByVal R As Double, ByVal sAng As Double, ByVal eAng As Double) As Double
        Dim len As Double = 0
        len = 2 * Math.PI * R * (eAng - sAng) / 360
        Return len
    End Function
    ''' <summary>
    ''' 判断交点是否在圆弧上
    ''' </summary>
    ''' <param name="OriginPt"></param>
    ''' <param name="Radius"></param>
    ''' <param name="StartAngle"></param>
    ''' <param name="EndAngle"></param>
    ''' <param name="CrossPt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function IsBreakArc(ByVal OriginPt As PointDouble, ByVal Radius As Double, ByVal StartAngle As Double, ByVal EndAngle As Double, ByVal CrossPt As PointDouble) As Boolean
        ' Delegates to IsOnArc with the angle range as given. The trailing 0 is passed through
        ' unchanged.
        Dim retVal As Boolean
        retVal = IsOnArc(CrossPt, OriginPt, Radius, StartAngle, EndAngle, 0)
        Return retVal
    End Function
    ''' <summary>
    ''' 直线直线相交检查
    ''' </summary>
    ''' <param name="Line1Pt1"></param>
    ''' <param name="Line1Pt2"></param>
    ''' <param name="Line2Pt1"></param>
    ''' <param name="Line2Pt2"></param>
    ''' <param name="CrossPt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function IsLineLineBreak(ByVal Line1Pt1 As PointDouble, ByVal Line1Pt2 As PointDouble, ByVal Line2Pt1 As PointDouble, ByVal Line2Pt2 As PointDouble, ByVal CrossPt As PointDouble) As Boolean
        ' The point must pass the loose on-segment test for both segments. AndAlso skips the
        ' second test when the first fails.
        If IsBreakLine(Line1Pt1, Line1Pt2, CrossPt) AndAlso IsBreakLine(Line2Pt1, Line2Pt2, CrossPt) Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' 圆弧直线相交检查
    ''' </summary>
    ''' <param name="OriginPt"></param>
    ''' <param name="Radius"></param>
    ''' <param name="StartAngle"></param>
    ''' <param name="EndAngle"></param>
    ''' <param name="Pt1"></param>
    ''' <param name="Pt2"></param>
    ''' <param name="CrossPt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function IsArcLineBreak(ByVal OriginPt As PointDouble, ByVal Radius As Double, ByVal StartAngle As Double, ByVal EndAngle As Double, ByVal Pt1 As PointDouble, ByVal Pt2 As PointDouble, ByVal CrossPt As PointDouble) As Boolean
        ' And (not AndAlso) evaluates both the arc test and the segment test every time.
        If IsBreakArc(OriginPt, Radius, StartAngle, EndAngle, CrossPt) And IsBreakLine(Pt1, Pt2, CrossPt) Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    '''  圆弧圆弧相交检查
    ''' </summary>
    ''' <param name="OriginPt1"></param>
    ''' <param name="Radius1"></param>
    ''' <param name="StartAngle1"></param>
    ''' <param name="EndAngle1"></param>
    ''' <param name="OriginPt2"></param>
    ''' <param name="Radius2"></param>
    ''' <param name="StartAngle2"></param>
    ''' <param name="EndAngle2"></param>
    ''' <param name="CrossPt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function IsArcArcBreak(ByVal OriginPt1 As PointDouble, ByVal Radius1 As Double, ByVal StartAngle1 As Double, ByVal EndAngle1 As Double, ByVal OriginPt2 As PointDouble, ByVal Radius2 As Double, ByVal StartAngle2 As Double, ByVal EndAngle2 As Double, ByVal CrossPt As PointDouble) As Boolean
        ' The point is accepted only if it lies on both arcs within their own angle ranges.
        If (IsBreakArc(OriginPt1, Radius1, StartAngle1, EndAngle1, CrossPt)) And (IsBreakArc(OriginPt2, Radius2, StartAngle2, EndAngle2, CrossPt)) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Centre is the midpoint of the bounding box. Example: X 0..20 and Y 10..30 give (10, 20).
    ''' </summary>
    Public Shared Function GetOriginPtByMbr(ByVal mbr As MBRDoubleVar) As PointDouble
        Dim retOrigin As PointDouble
        retOrigin = New PointDouble()
        retOrigin.X = (mbr.XMax + mbr.XMin) / 2
        retOrigin.Y = (mbr.YMax + mbr.YMin) / 2
        ' When the computed centre tests as the empty point under IsPtDblNothing, X is nudged by
        ' 0.0001 so callers don't read a real centre as "no point".
        If IsPtDblNothing(retOrigin) Then
            retOrigin.X += 0.0001
        End If
        Return retOrigin
    End Function
    ''' <summary>
    ''' Radius is half the bounding box width only, so the result is correct only when the box is
    ''' the full circle's square. Example: XMin 0 and XMax 20 give R = 10.
    ''' </summary>
    Public Shared Function GetRadiusByMbr(ByVal mbr As MBRDoubleVar) As Double
        Dim retR As Double = 0
        retR = (mbr.XMax - mbr.XMin) / 2
        Return retR
    End Function
    ''' <summary>
    ''' Overlay work is done by OverlayClass.GetOverObj1Graphy. Only the first crossing object's
    ''' begin and end points are reported, as four numbers in a new collection. Nothing from overlay
    ''' means False, and rePt is left untouched.
    ''' </summary>
    Public Shared Function GetOverObj(ByVal cadObj As CadCore, ByVal AreaObj As GraphicsBlock, ByVal LineObj As GraphicsBlock, ByRef rePt As Collection) As Boolean
        Dim crossObjs As GraphicsBlock() = Nothing

        OverlayClass.GetOverObj1Graphy(cadObj, LineObj, AreaObj, crossObjs)

        Dim beg As PointDouble
        Dim EndPT As PointDouble
        If crossObjs Is Nothing Then
            Return False
        End If

        rePt = New Collection
        crossObjs(0).GetBegEndPoint(beg, EndPT)
        rePt.Add(beg.X)
        rePt.Add(beg.Y)
        rePt.Add(EndPT.X)
        rePt.Add(EndPT.Y)
        Return True
    End Function

    ''' <summary>
    ''' 计算在区域内的线段组
    ''' </summary>
    ''' <param name="lineObj"></param>
    ''' <param name="areaObj"></param>
    ''' <param name="retPT"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function LineArea(ByVal lineObj As GraphicsBlock, ByVal areaObj As GraphicsBlock, ByRef retPT As Collection) As Integer
        ' Nothing for either argument exits with the default return 0 and leaves retPT untouched.
        Dim retVal As Integer = 0
        If lineObj Is Nothing Then
            Exit Function
        End If
        If areaObj Is Nothing Then
            Exit Function
        End If
        ' Dispatch is by the runtime type of the line first and the area second. Combinations not
        ' listed (for example an arc against an ellipse) fall through with 0 and reach the
        ' full-containment check at the end.
        If TypeOf lineObj Is PolyLineBlock Then '判断范围用多边形线段
            Dim polyobj As PolyLineBlock = lineObj
            If TypeOf areaObj Is PolyLineBlock Then
                '范围对象是多边形线段
                retVal = LinePolyArea(polyobj, areaObj, retPT, True)
            ElseIf TypeOf areaObj Is ArcBlock Then
                retVal = LineArcArea(polyobj, areaObj, retPT, True)
            ElseIf TypeOf areaObj Is EllipseBlock Then
                retVal = LineEllipArea(polyobj, areaObj, retPT, True)
            ElseIf TypeOf areaObj Is UnionBlock Then
                ' Each union member is clipped in turn into the same retTempPT2, which holds
                ' PointDouble items, not flat coordinates as retPT does.
                Dim i As Int32 = 0
                Dim retTempPT2 As Collection = Nothing
                For Each obj As GraphicsBlock In CType(areaObj, UnionBlock).data
                    ''---组合成一个范围对象
                    LinePolyArea1(polyobj, obj, retTempPT2)
                Next
                If retPT Is Nothing Then
                    retPT = New Collection
                End If
                Dim objpt1 As PointDouble
                Dim objpt2 As PointDouble
                lineObj.GetBegEndPoint(objpt1, objpt2)
                ' When both segment endpoints test visible in the union, the whole segment is
                ' returned unchanged and the per-member crossings are ignored.
                If LayerObjectClass.IsVisible(areaObj, objpt1) AndAlso LayerObjectClass.IsVisible(areaObj, objpt2) Then

                    retPT.Add(objpt1.X)
                    retPT.Add(objpt1.Y)
                    retPT.Add(objpt2.X)
                    retPT.Add(objpt2.Y)
                    retVal = 2
                    Return retVal
                Else
                    If retTempPT2 Is Nothing Then
                        Return 0
                    Else
                        ' With two or more crossings, the first crossing is paired with the first
                        ' later crossing that differs from it. If all are the same point, the last
                        ' one is used, so the result is always two points.
                        If Not retTempPT2.Count < 2 Then
                            retPT.Add(CType(retTempPT2(1), PointDouble).X)
                            retPT.Add(CType(retTempPT2(1), PointDouble).Y)
                            Dim i2 As Int32 = retTempPT2.Count
                            For j As Int32 = 2 To i2
                                If j = i2 OrElse Not IsSamePoint(CType(retTempPT2(1), PointDouble), CType(retTempPT2(j), PointDouble)) Then
                                    retPT.Add(CType(retTempPT2(j), PointDouble).X)
                                    retPT.Add(CType(retTempPT2(j), PointDouble).Y)
                                    Exit For
                                End If
                            Next
                            Return 2
                        ElseIf retTempPT2.Count = 1 Then
                            retPT.Add(CType(retTempPT2(1), PointDouble).X)
                            retPT.Add(CType(retTempPT2(1), PointDouble).Y)
                            If LayerObjectClass.IsVisible(areaObj, objpt1) Then
                                retPT.Add(polyobj.ps(0).X)
                                retPT.Add(polyobj.ps(0).Y)
                            ElseIf (LayerObjectClass.IsVisible(areaObj, objpt2)) Then
                                retPT.Add(objpt2.X)
                                retPT.Add(objpt2.Y)
                            Else
                                retPT.Add(CType(retTempPT2(1), PointDouble).X)
                                retPT.Add(CType(retTempPT2(1), PointDouble).Y)
                            End If
                            Return 1
                        End If
                    End If

                End If
            End If
        ElseIf TypeOf lineObj Is ArcBlock Then
            ' Arc clipping mirrors the polyline branch above. The union path hands the arc to
            ' LinePolyArea1 and applies the same pairing rules to its crossings.
            Dim arcObj As ArcBlock = lineObj
            If TypeOf areaObj Is PolyLineBlock Then
                '范围对象是多边形线段
                retVal = ArcPolyArea(arcObj, areaObj, retPT, True)
            ElseIf TypeOf areaObj Is ArcBlock Then
                '范围对象是多边形线段
                retVal = ArcArcArea(arcObj, areaObj, retPT, True)
            ElseIf TypeOf areaObj Is UnionBlock Then
                Dim i As Int32 = 0
                Dim retTempPT2 As Collection = Nothing
                For Each obj As GraphicsBlock In CType(areaObj, UnionBlock).data
                    ''---组合成一个范围对象
                    LinePolyArea1(arcObj, obj, retTempPT2)
                Next
                If retPT Is Nothing Then
                    retPT = New Collection
                End If
                Dim objpt1 As PointDouble
                Dim objpt2 As PointDouble
                lineObj.GetBegEndPoint(objpt1, objpt2)
                If LayerObjectClass.IsVisible(areaObj, objpt1) AndAlso LayerObjectClass.IsVisible(areaObj, objpt2) Then

                    retPT.Add(objpt1.X)
                    retPT.Add(objpt1.Y)
                    retPT.Add(objpt2.X)
                    retPT.Add(objpt2.Y)
                    retVal = 2
                    Return retVal
                Else
                    If retTempPT2 Is Nothing Then
                        Return 0
                    Else
                        If Not retTempPT2.Count < 2 Then
                            retPT.Add(CType(retTempPT2(1), PointDouble).X)
                            retPT.Add(CType(retTempPT2(1), PointDouble).Y)

                            Dim i2 As Int32 = retTempPT2.Count
                            For j As Int32 = 2 To i2
                                If j = i2 OrElse Not IsSamePoint(CType(retTempPT2(1), PointDouble), CType(retTempPT2(j), PointDouble)) Then

                                    retPT.Add(CType(retTempPT2(j), PointDouble).X)
                                    retPT.Add(CType(retTempPT2(j), PointDouble).Y)
                                    Exit For
                                End If
                            Next
                            Return 2
                        ElseIf retTempPT2.Count = 1 Then
                            retPT.Add(CType(retTempPT2(1), PointDouble).X)
                            retPT.Add(CType(retTempPT2(1), PointDouble).Y)
                            If LayerObjectClass.IsVisible(areaObj, objpt1) Then
                                retPT.Add(objpt1.X)
                                retPT.Add(objpt1.Y)
                            ElseIf (LayerObjectClass.IsVisible(areaObj, objpt2)) Then
                                retPT.Add(objpt2.X)
                                retPT.Add(objpt2.Y)
                            Else
                                retPT.Add(CType(retTempPT2(1), PointDouble).X)
                                retPT.Add(CType(retTempPT2(1), PointDouble).Y)
                            End If
                            Return 1
                        End If
                    End If

                End If
            End If
        End If
        ' A single crossing that left only one X,Y pair is repeated, so callers always read X1,
        ' Y1, X2, Y2. Example: {3, 4} becomes {3, 4, 3, 4}.
        If retVal = 1 Then
            If retPT.Count = 2 Then
                retPT.Add(retPT(1))
                retPT.Add(retPT(2))
            End If
        ElseIf retVal = 0 Then
            ' No crossings: any partial output is discarded. The segment is then returned whole
            ' only if the area fully contains it, so 0 means either wholly outside or unsupported.
            retPT = New Collection()
            retPT.Clear()
            If LayerObjectClass.IsFullContain(areaObj, lineObj) Then
                Dim objpt1, objpt2 As PointDouble
                lineObj.GetBegEndPoint(objpt1, objpt2)

                retPT.Add(objpt1.X)
                retPT.Add(objpt1.Y)
                retPT.Add(objpt2.X)
                retPT.Add(objpt2.Y)
                Return 2

            End If

        End If
        Return retVal
    End Function
    ''' <summary>
    ''' This overload always replaces retPT. A polyline area writes directly into it. A union area
    ''' appends every member's results in member order, duplicates included. Any other area type
    ''' leaves it empty.
    ''' </summary>
    Public Overloads Shared Sub LineArea(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByVal areaObj As GraphicsBlock, ByRef retPT As Collection)

        ''---组合成一个范围对象
        retPT = New Collection
        If TypeOf areaObj Is PolyLineBlock Then
            LinePolyArea(pt1, pt2, areaObj, retPT)
        ElseIf TypeOf areaObj Is UnionBlock Then
            Dim retTempPT2 As Collection = Nothing
            For Each obj As GraphicsBlock In CType(areaObj, UnionBlock).data
                LinePolyArea1(pt1, pt2, obj, retTempPT2)
                If Not retTempPT2 Is Nothing Then
                    Dim count As Integer = retTempPT2.Count
                    For j As Integer = 1 To count
                        retPT.Add(retTempPT2(j))
                    Next
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Crossings are found against the arc's full circle (0–360) on each polygon edge, then
    ''' filtered to those on both the edge and the arc's sweep. The output is flat X,Y pairs and the
    ''' return value counts the points kept.
    ''' </summary>
    Public Overloads Shared Function ArcPolyArea(ByVal arcObj As ArcBlock, ByVal polyObj As PolyLineBlock, ByRef retPT As Collection, Optional ByVal needTwo As Boolean = True) As Integer
        Dim crosscount As Integer = 0
        Dim cenpt As PointDouble = GetOriginPtByMbr(arcObj.DblMbr)
        Dim R As Double = GetRadiusByMbr(arcObj.DblMbr)
        Dim pi As Integer
        For pi = 0 To polyObj.ps.Length - 2
            Dim allPt As PointDouble() = Nothing
            GetArcLineIntersectPt(polyObj.ps(pi), polyObj.ps(pi + 1), cenpt, R, 0, 360, allPt)
            If retPT Is Nothing Then
                retPT = New Collection
            End If

            If allPt Is Nothing Then
                Continue For
            Else
                For cp As Integer = 0 To allPt.Length - 1
                    ' The sweep is tested as 360 - EndAng to 360 - StartAng, which mirrors the
                    ' arc's angles. Example: StartAng 30 and EndAng 90 are checked as the range
                    ' 270..330.
                    If IsArcLineBreak(cenpt, R, 360 - arcObj.EndAng, 360 - arcObj.StartAng, polyObj.ps(pi), polyObj.ps(pi + 1), allPt(cp)) Then
                        retPT.Add(allPt(cp).X)
                        retPT.Add(allPt(cp).Y)
                        crosscount = crosscount + 1
                    End If
                Next
            End If
            ' The stop is checked only after a whole edge is processed. An edge that yields two
            ' points after one was already found can push crosscount to 3.
            If crosscount >= 2 Then
                Exit For
            End If
        Next
        ' With one crossing and needTwo, the arc end that lies inside the polygon is added as the
        ' second point. If neither end is inside, the crossing is repeated. A polygon of two or
        ' fewer vertices returns 0 but keeps the one point already added.
        If crosscount = 1 AndAlso needTwo Then
            Dim pbeg, pend As PointDouble
            arcObj.GetBegEndPoint(pbeg, pend)
            If polyObj.ps.Length > 2 Then
                If LayerObjectClass.IsVisible(polyObj, pbeg) Then
                    retPT.Add(pbeg.X)
                    retPT.Add(pbeg.Y)

                ElseIf (LayerObjectClass.IsVisible(polyObj, pend)) Then
                    retPT.Add(pend.X)
                    retPT.Add(pend.Y)
                Else
                    retPT.Add(retPT(1))
                    retPT.Add(retPT(2))
                End If
            Else
                Return 0
            End If
        End If
        Return crosscount
    End Function

    ''' <summary>
    ''' ps is always reset first, so Nothing or an empty input yields Nothing. Otherwise each point
    ''' is converted one-to-one by PointDblToPoint and keeps its index.
    ''' </summary>
    Public Shared Sub PsDblToPs(ByVal psdbl() As PointDouble, ByRef ps() As System.Drawing.Point)
        ps = Nothing
        If psdbl Is Nothing OrElse psdbl.Length = 0 Then
            Exit Sub
        End If

        ReDim ps(0 To psdbl.Length - 1)
        For i As Integer = 0 To psdbl.Length - 1
            ps(i) = PointDblToPoint(psdbl(i))
        Next
    End Sub
    ''' <summary>
    ''' 判点是否在范围上，包第边缘上
    ''' </summary>
    ''' <param name="pt"></param>
    ''' <param name="AreaObj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsOnArea(ByVal pt As PointDouble, ByVal AreaObj As GraphicsBlock) As Boolean
        ' Only the boundary is tested: a polyline checks every edge ps(i)–ps(i+1), so a point
        ' strictly inside the area returns False.
        If TypeOf AreaObj Is PolyLineBlock Then
            For i As Integer = 0 To CType(AreaObj, PolyLineBlock).ps.Length - 2
                If IsOnSect(pt, CType(AreaObj, PolyLineBlock).ps(i), CType(AreaObj, PolyLineBlock).ps(i + 1)) Then
                    Return True
                End If
            Next
        ElseIf TypeOf AreaObj Is UnionBlock Then
            Dim obj As GraphicsBlock = Nothing
            ' Union members are read 1-based. Polyline members test only their first edge
            ' ps(0)–ps(1). Every other member is cast to ArcBlock and tested with IsOnArc. Area
            ' types other than polyline or union always return False.
            For i As Integer = 1 To CType(AreaObj, UnionBlock).data.Count
                obj = CType(AreaObj, UnionBlock).data(i)
                If TypeOf obj Is PolyLineBlock Then
                    If IsOnSect(pt, CType(obj, PolyLineBlock).ps(0), CType(obj, PolyLineBlock).ps(1)) Then
                        Return True
                    End If
                ElseIf IsOnArc(pt, CType(obj, ArcBlock)) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function
End Class
