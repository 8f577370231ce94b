' Finds where straight lines and arcs meet areas built from polyline and arc blocks, and derives
' related distances and direction checks. The two LinePolyArea1 overloads dispatch by block type
' to the intersection helpers, turning flat Collections of alternating X and Y values into
' PointDouble items. LinePolyArea, LineArcArea, LineEllipArea and ArcArcArea collect crossings
' into such flat Collections and return how many they found. When they find only one crossing and
' needTwo is set, they append an endpoint chosen by an inside test, so the caller still gets a
' two-point span. Arc angles passed to the intersection and break helpers are mirrored as 360
' minus the stored angle, and every retPT argument is a ByRef accumulator created on first use.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Math
Imports CadLib

Partial Public Class ComponentMath

    ''' <summary>
    ''' 判断物体是否在面域内
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <param name="AreaObj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsOnArea(ByVal obj As GraphicsBlock, ByVal AreaObj As GraphicsBlock) As Boolean
        ' Returns True when the begin and end points of obj both pass IsOnSect against the same
        ' segment, so one segment of the area must carry the whole object; endpoints lying on two
        ' different edges do not count.
        Dim pt0 As PointDouble = New PointDouble
        Dim pt1 As PointDouble = New PointDouble
        obj.GetBegEndPoint(pt0, pt1)
        If TypeOf AreaObj Is PolyLineBlock Then
            ' Every consecutive vertex pair ps(i), ps(i+1) is tried, so a polyline with n vertices
            ' gives n-1 segments; no closing segment from the last vertex back to the first is
            ' tested.
            For i As Integer = 0 To DirectCast(AreaObj, PolyLineBlock).ps.Length - 2
                If IsOnSect(pt0, DirectCast(AreaObj, PolyLineBlock).ps(i), DirectCast(AreaObj, PolyLineBlock).ps(i + 1)) AndAlso _
                   IsOnSect(pt1, DirectCast(AreaObj, PolyLineBlock).ps(i), DirectCast(AreaObj, PolyLineBlock).ps(i + 1)) Then
                    Return True
                End If
            Next
        ElseIf TypeOf AreaObj Is UnionBlock Then
            ' UnionBlock members in data are walked with 1-based indexes, and each polyline member
            ' is tested only on its first segment ps(0)–ps(1); members of other types never
            ' produce a match.
            Dim tempObj As GraphicsBlock = Nothing
            Dim nums As Integer = DirectCast(AreaObj, UnionBlock).data.Count
            For i As Integer = 1 To nums
                tempObj = DirectCast(AreaObj, UnionBlock).data(i)
                If TypeOf tempObj Is PolyLineBlock Then
                    If IsOnSect(pt0, DirectCast(tempObj, PolyLineBlock).ps(0), DirectCast(tempObj, PolyLineBlock).ps(1)) AndAlso _
                       IsOnSect(pt1, DirectCast(tempObj, PolyLineBlock).ps(0), DirectCast(tempObj, PolyLineBlock).ps(1)) Then
                        Return True
                    End If
                ElseIf TypeOf tempObj Is ArcBlock Then

                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' 对象复杂封闭面积的单体线面积(单线和面域有交接点)
    ''' </summary>
    ''' <param name="lineObj">线对象</param>
    ''' <param name="AreaObj">面积</param>
    ''' <param name="retPT">交点</param>
    ''' <remarks></remarks>
    Public Shared Sub LinePolyArea1(ByVal lineObj As GraphicsBlock, ByVal AreaObj As GraphicsBlock, ByRef retPT As Collection)
        ' Polyline against polyline goes through LinePolyArea with needTwo True. Any pairing that
        ' involves a non-polyline casts that block to ArcBlock, so a block of another type makes
        ' DirectCast throw.
        If TypeOf lineObj Is PolyLineBlock Then
            If TypeOf AreaObj Is PolyLineBlock Then
                Dim retInfo As Collection = Nothing
                ' retInfo holds alternating X and Y values, so each step of 2 rebuilds one
                ' PointDouble; a result of 0 leaves retPT as passed in.
                If LinePolyArea(DirectCast(lineObj, PolyLineBlock), DirectCast(AreaObj, PolyLineBlock), retInfo, True) > 0 Then
                    If retPT Is Nothing Then retPT = New Collection
                    Dim nums As Integer = retInfo.Count
                    For i As Integer = 1 To nums Step 2
                        retPT.Add(New PointDouble(retInfo(i), retInfo(i + 1)))
                    Next
                End If
            Else
                Dim pt0 As PointDouble = New PointDouble
                Dim pt1 As PointDouble = New PointDouble
                lineObj.GetBegEndPoint(pt0, pt1)
                Dim center As PointDouble = GetOriginPtByMbr(AreaObj.DblMbr)
                Dim radius As Double = GetRadiusByMbr(AreaObj.DblMbr)
                ' The arc's sweep is mirrored and its ends swapped, so the range still runs low to
                ' high: StartAng 30 and EndAng 120 become stAng 240 and endAng 330.
                Dim stAng As Double = 360 - DirectCast(AreaObj, ArcBlock).EndAng
                Dim endAng As Double = 360 - DirectCast(AreaObj, ArcBlock).StartAng
                Dim retPts() As PointDouble = Nothing
                ' Candidate points from GetArcLineIntersectPt are kept only when IsArcLineBreak,
                ' given both the arc and the segment pt0–pt1, accepts them.
                GetArcLineIntersectPt(pt0, pt1, center, radius, stAng, endAng, retPts)
                If retPts Is Nothing Then Exit Sub
                For i As Integer = 0 To retPts.Length - 1
                    If IsArcLineBreak(center, radius, stAng, endAng, pt0, pt1, retPts(i)) Then
                        If retPT Is Nothing Then retPT = New Collection
                        retPT.Add(retPts(i))
                    End If
                Next
            End If
        Else
            If TypeOf AreaObj Is PolyLineBlock Then
                Dim pt0 As PointDouble = New PointDouble
                Dim pt1 As PointDouble = New PointDouble
                ' The polyline area is reduced to the single line from its begin point to its end
                ' point, so the inner vertices of a multi-segment polyline are not tested against
                ' the arc.
                AreaObj.GetBegEndPoint(pt0, pt1)
                Dim center As PointDouble = GetOriginPtByMbr(lineObj.DblMbr)
                Dim radius As Double = GetRadiusByMbr(lineObj.DblMbr)
                Dim stAng As Double = 360 - DirectCast(lineObj, ArcBlock).EndAng
                Dim endAng As Double = 360 - DirectCast(lineObj, ArcBlock).StartAng
                Dim retPts() As PointDouble = Nothing
                GetArcLineIntersectPt(pt0, pt1, center, radius, stAng, endAng, retPts)
                If retPts Is Nothing Then Exit Sub
                For i As Integer = 0 To retPts.Length - 1
                    If IsArcLineBreak(center, radius, stAng, endAng, pt0, pt1, retPts(i)) Then
                        If retPT Is Nothing Then retPT = New Collection
                        retPT.Add(retPts(i))
                    End If
                Next
            Else
                Dim center1 As PointDouble = GetOriginPtByMbr(lineObj.DblMbr)
                Dim radius1 As Double = GetRadiusByMbr(lineObj.DblMbr)
                Dim stAng1 As Double = 360 - DirectCast(lineObj, ArcBlock).EndAng
                Dim endAng1 As Double = 360 - DirectCast(lineObj, ArcBlock).StartAng
                Dim center2 As PointDouble = GetOriginPtByMbr(AreaObj.DblMbr)
                Dim radius2 As Double = GetRadiusByMbr(AreaObj.DblMbr)
                Dim stAng2 As Double = 360 - DirectCast(AreaObj, ArcBlock).EndAng
                Dim endAng2 As Double = 360 - DirectCast(AreaObj, ArcBlock).StartAng
                Dim retPts() As PointDouble = Nothing
                ' GetTowArcIntersectPt receives only centres and radii, so its points lie on the
                ' full circles; IsArcArcBreak then keeps only the points it accepts for both
                ' mirrored angle ranges.
                GetTowArcIntersectPt(center1, radius1, center2, radius2, retPts)
                If retPts Is Nothing Then Exit Sub
                For i As Integer = 0 To retPts.Length - 1
                    If IsArcArcBreak(center1, radius1, stAng1, endAng1, center2, radius2, stAng2, endAng2, retPts(i)) Then
                        If retPT Is Nothing Then retPT = New Collection
                        retPT.Add(retPts(i))
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' 对象复杂封闭面积的单体线面积(单线和面域有交接点)
    ''' </summary>
    ''' <param name="pt1">线起点</param>
    ''' <param name="pt2">线终点</param>
    ''' <param name="AreaObj">面积</param>
    ''' <param name="retPT">交点</param>
    ''' <remarks></remarks>
    Public Shared Sub LinePolyArea1(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByVal AreaObj As GraphicsBlock, ByRef retPT As Collection)
        ' A polyline area goes through the Sub form of LinePolyArea, which does no needTwo
        ' padding. Any other area is cast to ArcBlock and handled like the line–arc branch of the
        ' other overload.
        If TypeOf AreaObj Is PolyLineBlock Then
            Dim retInfo As Collection = Nothing
            LinePolyArea(pt1, pt2, DirectCast(AreaObj, PolyLineBlock), retInfo)
            ' With no crossing at all, retPT stays exactly as the caller passed it, even when that
            ' is Nothing.
            If retInfo Is Nothing Then Exit Sub
            If retPT Is Nothing Then retPT = New Collection
            Dim nums As Integer = retInfo.Count
            For i As Integer = 1 To nums Step 2
                retPT.Add(New PointDouble(retInfo(i), retInfo(i + 1)))
            Next
        Else
            Dim center As PointDouble = GetOriginPtByMbr(AreaObj.DblMbr)
            Dim radius As Double = GetRadiusByMbr(AreaObj.DblMbr)
            Dim stAng As Double = 360 - DirectCast(AreaObj, ArcBlock).EndAng
            Dim endAng As Double = 360 - DirectCast(AreaObj, ArcBlock).StartAng
            Dim retPts() As PointDouble = Nothing
            GetArcLineIntersectPt(pt1, pt2, center, radius, stAng, endAng, retPts)
            If retPts Is Nothing Then Exit Sub
            For i As Integer = 0 To retPts.Length - 1
                If IsArcLineBreak(center, radius, stAng, endAng, pt1, pt2, retPts(i)) Then
                    If retPT Is Nothing Then retPT = New Collection
                    retPT.Add(retPts(i))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' 复杂面积的单体线面积(单线和面域有交接点)
    ''' </summary>
    ''' <param name="lineObj">线对象</param>
    ''' <param name="polyObj">面积</param>
    ''' <param name="retPT">交点</param>
    ''' <remarks></remarks>
    Public Shared Function LinePolyArea(ByVal lineObj As PolyLineBlock, ByVal polyObj As PolyLineBlock, ByRef retPT As Collection, _
                                 Optional needTwo As Boolean = True) As Integer
        ' Each segment of polyObj is tested against the first segment of lineObj only. Overlapping
        ' segments contribute the points GetOverLineLen returns, and other segments contribute an
        ' accepted crossing. The count is then normalised: a single crossing may be padded to two
        ' points, and more than two are cut down to the first and last after ordering.
        Dim count As Integer = 0
        Dim i As Integer
        For i = 0 To polyObj.ps.Length - 2
            If IsLineAtLine(lineObj.ps(0), lineObj.ps(1), polyObj.ps(i), polyObj.ps(i + 1)) Then
                Dim retPTOver As Collection = Nothing
                GetOverLineLen(lineObj.ps(0), lineObj.ps(1), polyObj.ps(i), polyObj.ps(i + 1), retPTOver)
                ' An overlap that yields no points ends the whole search with 0, even if earlier
                ' segments already added crossings to retPT.
                If retPTOver.Count = 0 Then Return 0
                ' On the first find, the overlap coordinates are copied as Doubles and count rises
                ' by 2. Later overlaps are compared with the stored points through IsSamePoint
                ' before they are appended.
                If retPT Is Nothing Then
                    retPT = New Collection
                    For j As Integer = 1 To retPTOver.Count
                        retPT.Add(CDbl(retPTOver(j)))
                    Next
                    count += 2
                Else
                    For j As Integer = 1 To retPTOver.Count Step 2
                        Dim tempPt As PointDouble = New PointDouble(retPTOver(j), retPTOver(j + 1))
                        For K As Integer = 1 To retPT.Count Step 2
                            Dim retPt2 As PointDouble = New PointDouble(retPT(K), retPT(K + 1))
                            If IsSamePoint(tempPt, retPt2) Then
                                Continue For
                            Else
                                retPT.Add(tempPt.X)
                                retPT.Add(tempPt.Y)
                                count += 1
                            End If
                        Next
                    Next
                End If

            Else
                ' IsPtDblNothing catches the case where GetTowLineIntersecPt finds no point;
                ' IsLineLineBreak, given both segments, then decides whether the point counts.
                Dim pt0 As PointDouble = GetTowLineIntersecPt(lineObj.ps(0), lineObj.ps(1), polyObj.ps(i), polyObj.ps(i + 1))
                If Not IsPtDblNothing(pt0) Then
                    If IsLineLineBreak(lineObj.ps(0), lineObj.ps(1), polyObj.ps(i), polyObj.ps(i + 1), pt0) Then
                        If retPT Is Nothing Then retPT = New Collection
                        ' A crossing exactly at a polygon vertex is reported by both edges that
                        ' share that vertex; when exactly one point is stored, an identical second
                        ' one is skipped, so the vertex counts once.
                        If retPT.Count = 2 Then
                            Dim retPT1 As New PointDouble
                            retPT1.X = CDbl(retPT(1))
                            retPT1.Y = CDbl(retPT(2))
                            If IsSamePoint(retPT1, pt0) Then Continue For
                        End If
                        count += 1
                        retPT.Add(pt0.X)
                        retPT.Add(pt0.Y)
                    End If
                End If
            End If
        Next

        ' A single crossing, with needTwo set and a polygon of more than two vertices, is
        ' completed with a second point taken from lineObj's ends. LayerObjectClass.IsVisible on
        ' polyObj serves as the inside test. The added point is not counted, so the function still
        ' returns 1 while retPT holds two points.
        If count = 1 AndAlso needTwo = True AndAlso polyObj.ps.Length > 2 Then
            Dim gp As New GraphicsPath
            Dim tempPts() As Point = Nothing
            PsDblToPs(polyObj.ps, tempPts)
            gp.AddPolygon(tempPts)

            ' ptTemp is the one crossing found, read back from the first X and Y in retPT.
            Dim ptTemp As New PointDouble
            ptTemp.X = retPT(1)
            ptTemp.Y = retPT(2)
            ' When both ends are inside, the end that is not the crossing itself is added; for
            ' example, a crossing at ps(0) adds ps(1).
            If LayerObjectClass.IsVisible(polyObj, lineObj.ps(0)) AndAlso LayerObjectClass.IsVisible(polyObj, lineObj.ps(1)) Then
                If IsSamePoint(lineObj.ps(0), ptTemp) Then
                    retPT.Add(lineObj.ps(1).X)
                    retPT.Add(lineObj.ps(1).Y)
                Else
                    retPT.Add(lineObj.ps(0).X)
                    retPT.Add(lineObj.ps(0).Y)
                End If
            ElseIf LayerObjectClass.IsVisible(polyObj, lineObj.ps(0)) Then
                If IsSamePoint(lineObj.ps(0), ptTemp) Then
                    If IsOnArea(lineObj.ps(1), polyObj) Then
                        retPT.Add(lineObj.ps(1).X)
                        retPT.Add(lineObj.ps(1).Y)
                    Else
                        retPT.Add(lineObj.ps(0).X)
                        retPT.Add(lineObj.ps(0).Y)
                    End If
                Else
                    retPT.Add(lineObj.ps(0).X)
                    retPT.Add(lineObj.ps(0).Y)
                End If
            ElseIf LayerObjectClass.IsVisible(polyObj, lineObj.ps(1)) Then
                If IsSamePoint(lineObj.ps(1), ptTemp) Then
                    If IsOnArea(lineObj.ps(0), polyObj) Then
                        retPT.Add(lineObj.ps(0).X)
                        retPT.Add(lineObj.ps(0).Y)
                    Else
                        retPT.Add(lineObj.ps(1).X)
                        retPT.Add(lineObj.ps(1).Y)
                    End If
                Else
                    retPT.Add(lineObj.ps(1).X)
                    retPT.Add(lineObj.ps(1).Y)
                End If
            Else
                ' When neither end is inside, the crossing is duplicated, so the result still has
                ' two points, both equal.
                retPT.Add(CDbl(retPT(1)))
                retPT.Add(CDbl(retPT(2)))
            End If
            Call gp.Dispose()
        ElseIf count > 2 Then
            count = 2
            ' Sizing example: 6 stored values give an upper bound of CInt(6/2)-1 = 2, which is
            ' three points, and j = 1, 3, 5 map to indexes 0, 1, 2.
            Dim ptArr As PointDouble() = New PointDouble(CInt(retPT.Count / 2) - 1) {}
            For j As Integer = 1 To retPT.Count Step 2
                Dim pt As New PointDouble
                pt.X = retPT(j)
                pt.Y = retPT(j + 1)
                ptArr(CInt((j - 1) / 2)) = pt
            Next
            OrderLineArc(ptArr, New PolyLineBlock)
            ' If the point found first still heads the ordered array, the pair is written first to
            ' last; otherwise the ordered ends are written reversed.
            If IsSamePoint(New PointDouble(retPT(1), retPT(2)), ptArr(0)) Then
                retPT = Nothing
                retPT = New Collection
                retPT.Add(ptArr(0).X)
                retPT.Add(ptArr(0).Y)
                retPT.Add(ptArr(ptArr.Length - 1).X)
                retPT.Add(ptArr(ptArr.Length - 1).Y)
            Else
                retPT = Nothing
                retPT = New Collection
                retPT.Add(ptArr(ptArr.Length - 1).X)
                retPT.Add(ptArr(ptArr.Length - 1).Y)
                retPT.Add(ptArr(0).X)
                retPT.Add(ptArr(0).Y)
            End If
        End If
        Return count
    End Function

    ''' <summary>
    ''' 复杂面积的单体线面积(单线和面域有交接点)
    ''' </summary>
    ''' <param name="pt1">线起点</param>
    ''' <param name="pt2">线终点</param>
    ''' <param name="polyObj">面积</param>
    ''' <param name="retPT">交点</param>
    ''' <remarks></remarks>
    Public Shared Sub LinePolyArea(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByVal polyObj As PolyLineBlock, ByRef retPT As Collection)
        ' Collects crossings of the line pt1–pt2 with each polyObj segment, accepting a point when
        ' IsBreakLine, given only that polygon segment and the point, accepts it.
        Dim count As Integer = 0
        Dim i As Integer
        For i = 0 To polyObj.ps.Length - 2
            If IsLineAtLine(pt1, pt2, polyObj.ps(i), polyObj.ps(i + 1)) Then
                ' Once a segment passes IsLineAtLine, retPT is replaced by a new collection
                ' holding only that segment's two vertices and the loop stops, dropping any
                ' crossings gathered before.
                retPT = New Collection
                retPT.Add(polyObj.ps(i).X)
                retPT.Add(polyObj.ps(i).Y)
                retPT.Add(polyObj.ps(i + 1).X)
                retPT.Add(polyObj.ps(i + 1).Y)
                Exit For
            Else
                Dim pt0 As PointDouble = GetTowLineIntersecPt(pt1, pt2, polyObj.ps(i), polyObj.ps(i + 1))
                If Not IsPtDblNothing(pt0) Then
                    If IsBreakLine(polyObj.ps(i), polyObj.ps(i + 1), pt0) Then
                        If retPT Is Nothing Then retPT = New Collection
                        retPT.Add(pt0.X)
                        retPT.Add(pt0.Y)
                    Else
                        Continue For
                    End If
                End If
            End If
        Next
    End Sub

    Public Shared Function LineArcArea(ByVal lineObj As PolyLineBlock, ByVal arcObj As ArcBlock, ByRef retPT As Collection, Optional ByVal needTwo As Boolean = True) As Integer
        ' The first segment of lineObj is intersected with the circle whose centre and radius come
        ' from the arc's bounding box, over the mirrored angle range. Points that IsArcLineBreak
        ' accepts are appended as X,Y pairs and counted.
        Dim count As Integer = 0
        Dim retPts() As PointDouble = Nothing
        GetArcLineIntersectPt(lineObj.ps(0), lineObj.ps(1), GetOriginPtByMbr(arcObj.DblMbr), GetRadiusByMbr(arcObj.DblMbr), 360 - arcObj.EndAng, 360 - arcObj.StartAng, retPts)
        If retPts Is Nothing Then Return count
        For i As Integer = 0 To retPts.Length - 1
            If IsArcLineBreak(GetOriginPtByMbr(arcObj.DblMbr), GetRadiusByMbr(arcObj.DblMbr), 360 - arcObj.EndAng, 360 - arcObj.StartAng, lineObj.ps(0), lineObj.ps(1), retPts(i)) Then
                If retPT Is Nothing Then retPT = New Collection
                retPT.Add(retPts(i).X)
                retPT.Add(retPts(i).Y)
                count += 1
            End If
        Next
        ' With one crossing, lineObj.ps(0) is added if GraphicsPath.IsVisible reports it inside
        ' the arc path, and ps(1) is added otherwise; the extra point is not counted. The path
        ' uses the stored, unmirrored StartAng and EndAng.
        If count = 1 AndAlso needTwo = True Then
            Dim tmpGP As New GraphicsPath()
            tmpGP.AddArc(arcObj.DblMbr.GetBound, CSng(arcObj.StartAng), CSng(arcObj.EndAng))
            If tmpGP.IsVisible(PointDblToPoint(lineObj.ps(0))) Then
                retPT.Add(lineObj.ps(0).X)
                retPT.Add(lineObj.ps(0).Y)
            Else
                retPT.Add(lineObj.ps(1).X)
                retPT.Add(lineObj.ps(1).Y)
            End If
            tmpGP.Dispose()
        End If
        Return count
    End Function

    Public Shared Function LineEllipArea(ByVal lineObj As PolyLineBlock, ByVal arcObj As EllipseBlock, ByRef retPT As Collection, Optional ByVal needTwo As Boolean = True) As Integer
        ' The ellipse is intersected as a circle: GetRadiusByMbr gives one radius from the
        ' bounding box and the range is fixed at 0 to 360. The one-crossing fallback, by contrast,
        ' tests against the ellipse that AddEllipse fits in that box.
        Dim count As Integer = 0
        Dim retPts() As PointDouble = Nothing
        GetArcLineIntersectPt(lineObj.ps(0), lineObj.ps(1), GetOriginPtByMbr(arcObj.DblMbr), GetRadiusByMbr(arcObj.DblMbr), 0, 360, retPts)
        If retPts Is Nothing Then Return count
        For i As Integer = 0 To retPts.Length - 1
            If IsArcLineBreak(GetOriginPtByMbr(arcObj.DblMbr), GetRadiusByMbr(arcObj.DblMbr), 0, 360, lineObj.ps(0), lineObj.ps(1), retPts(i)) Then
                If retPT Is Nothing Then retPT = New Collection
                retPT.Add(retPts(i).X)
                retPT.Add(retPts(i).Y)
                count += 1
            End If
        Next
        If count = 1 AndAlso needTwo = True Then
            Dim tmpGP As New GraphicsPath()
            tmpGP.AddEllipse(arcObj.DblMbr.GetBound)
            If tmpGP.IsVisible(PointDblToPoint(lineObj.ps(0))) Then
                retPT.Add(lineObj.ps(0).X)
                retPT.Add(lineObj.ps(0).Y)
            Else
                retPT.Add(lineObj.ps(1).X)
                retPT.Add(lineObj.ps(1).Y)
            End If
            tmpGP.Dispose()
        End If
        Return count
    End Function

    Public Shared Function ArcArcArea(ByVal arcObj As ArcBlock, ByVal arcArea As ArcBlock, ByRef retPT As Collection, Optional ByVal needTwo As Boolean = True) As Integer
        ' Circle intersections of the two arcs are filtered by IsArcArcBreak using both mirrored
        ' ranges; each accepted point is appended and counted.
        Dim count As Integer = 0
        Dim retPts() As PointDouble = Nothing
        GetTowArcIntersectPt(GetOriginPtByMbr(arcObj.DblMbr), GetRadiusByMbr(arcObj.DblMbr), GetOriginPtByMbr(arcArea.DblMbr), GetRadiusByMbr(arcArea.DblMbr), retPts)
        If retPts Is Nothing Then Return count
        For i As Integer = 0 To retPts.Length - 1
            If IsArcArcBreak(GetOriginPtByMbr(arcObj.DblMbr), GetRadiusByMbr(arcObj.DblMbr), 360 - arcObj.EndAng, 360 - arcObj.StartAng, _
                             GetOriginPtByMbr(arcArea.DblMbr), GetRadiusByMbr(arcArea.DblMbr), 360 - arcArea.EndAng, 360 - arcArea.StartAng, retPts(i)) Then
                If retPT Is Nothing Then retPT = New Collection
                retPT.Add(retPts(i).X)
                retPT.Add(retPts(i).Y)
                count += 1
            End If
        Next
        ' With one crossing, arcObj's begin point is added when it falls inside arcArea's path,
        ' and its end point otherwise; as in LineArcArea, the extra point is not counted.
        If count = 1 AndAlso needTwo = True Then
            Dim tmpGP As New GraphicsPath()
            tmpGP.AddArc(arcArea.DblMbr.GetBound, CSng(arcArea.StartAng), CSng(arcArea.EndAng))
            Dim pt1 As New PointDouble
            Dim pt2 As New PointDouble
            arcObj.GetBegEndPoint(pt1, pt2)
            If tmpGP.IsVisible(PointDblToPoint(pt1)) Then
                retPT.Add(pt1.X)
                retPT.Add(pt1.Y)
            Else
                retPT.Add(pt2.X)
                retPT.Add(pt2.Y)
            End If
            tmpGP.Dispose()
        End If
        Return count
    End Function

    ''' <summary>
    ''' 判断图元的方向是否相同,图元包括分段线段，弧段
    ''' </summary>
    ''' <param name="srcObj"></param>
    ''' <param name="destObj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsSameDirect(ByVal srcObj As GraphicsBlock, ByVal destObj As GraphicsBlock) As Boolean
        ' Only like types are compared. Two polylines match when IsSameAngle accepts the angles of
        ' their first segments. Two arcs match when each bounding-box edge differs by less than 2
        ' units, for example XMin 10 and 11.5, and their angles play no part. Mixed types, other
        ' types and failed comparisons all end in False.
        If TypeOf srcObj Is PolyLineBlock Then
            If TypeOf destObj Is PolyLineBlock Then
                Dim tempSrc As PolyLineBlock = srcObj
                Dim tempDest As PolyLineBlock = destObj
                Dim angSrc As Double = GetLineAngle(tempSrc.ps(0), tempSrc.ps(1))
                Dim angDest As Double = GetLineAngle(tempDest.ps(0), tempDest.ps(1))
                If IsSameAngle(angSrc, angDest) Then Return True
            Else
                Return False
            End If
        ElseIf TypeOf srcObj Is ArcBlock Then
            If TypeOf destObj Is ArcBlock Then
                If Abs(srcObj.DblMbr.XMin - destObj.DblMbr.XMin) < 2 AndAlso _
                    Abs(srcObj.DblMbr.XMax - destObj.DblMbr.XMax) < 2 AndAlso _
                    Abs(srcObj.DblMbr.YMin - destObj.DblMbr.YMin) < 2 AndAlso _
                    Abs(srcObj.DblMbr.YMax - destObj.DblMbr.YMax) < 2 Then
                    Return True
                End If
            Else
                Return False
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' 背景高程与构筑物相连处的坡向箭头需要扣除重叠长度(目前一般是道路与水面)
    ''' 目前只用于背景高程斜坡绘制线段与其它构筑物的计算,故每段线从第一点开始计算
    ''' </summary>
    ''' <param name="srcObj">源构筑物</param>
    ''' <param name="refObj">参考构筑物</param>
    ''' <param name="width">重叠宽度</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DeductLineRepeatLen(ByVal srcObj As PolyLineBlock, ByVal refObj As PolyLineBlock, ByVal width As Integer, ByVal pt As PointDouble) As Integer
        ' The pair pts, filled from refObj's first segment, is offset by half the overlap width
        ' with MoveByCross. The result is the distance from pt to where srcObj's first segment
        ' meets that offset line, or 0 when the two do not meet.
        Dim pts(1) As PointDouble
        pts(0) = refObj.ps(0)
        pts(1) = refObj.ps(1)
        ' CInt rounds halves to even, so width 5 gives an offset of 2 and width 7 gives 4.
        MoveByCross(pts(0), pts(1), CInt(width / 2))       'find cross pt

        Dim crpt As PointDouble = GetTowLineIntersecPt(srcObj.ps(0), srcObj.ps(1), pts(0), pts(1))
        If IsPtDblNothing(crpt) Then Return 0
        ' The Integer return type rounds any fractional distance.
        Return CalcDistance(crpt, pt)
    End Function

    ''' <summary>
    ''' 背景高程与构筑物相连处的坡向箭头需要扣除重叠长度(目前一般是道路与水面)
    ''' 目前只用于背景高程斜坡绘制线段与其它构筑物的计算,故每段线从第一点开始计算
    ''' </summary>
    ''' <param name="srcObj">源构筑物</param>
    ''' <param name="refObj">参考构筑物</param>
    ''' <param name="width">重叠宽度</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DeductLineRepeatLen(ByVal srcObj As PolyLineBlock, ByVal refObj As ArcBlock, ByVal width As Integer, ByVal pt As PointDouble) As Integer
        Dim retPts() As PointDouble = Nothing
        ' The first crossing that IsBreakLine accepts on srcObj's first segment gives the distance
        ' from pt, on the circle width/2 outside refObj first and then on the one width/2 inside.
        ' When none qualifies, the function reaches its end and returns 0.
        GetArcLineIntersectPt(srcObj.ps(0), srcObj.ps(1), GetOriginPtByMbr(refObj.DblMbr), GetRadiusByMbr(refObj.DblMbr) + (width / 2), 360 - refObj.EndAng, 360 - refObj.StartAng, retPts)
        If retPts IsNot Nothing Then
            For i As Integer = 0 To retPts.Length - 1
                If IsBreakLine(srcObj.ps(0), srcObj.ps(1), retPts(i)) Then
                    Return CalcDistance(pt, retPts(i))
                End If
            Next
        End If

        ' retPts is cleared so the Nothing test after the second call reflects only the inner
        ' circle. Here width/2 is not rounded, so width 5 shifts the radius by 2.5 in each
        ' direction.
        retPts = Nothing
        GetArcLineIntersectPt(srcObj.ps(0), srcObj.ps(1), GetOriginPtByMbr(refObj.DblMbr), GetRadiusByMbr(refObj.DblMbr) - (width / 2), 360 - refObj.EndAng, 360 - refObj.StartAng, retPts)
        If retPts IsNot Nothing Then
            For i As Integer = 0 To retPts.Length - 1
                If IsBreakLine(srcObj.ps(0), srcObj.ps(1), retPts(i)) Then
                    Return CalcDistance(pt, retPts(i))
                End If
            Next
        End If
    End Function

End Class
