' Holds a closed area as a collection of arc and polyline segments, loads it from and writes it
' back to a flat array of doubles, and answers hit tests, perimeter and area for it. Read appends
' segments parsed from the array. SortSegment then drops degenerate lines and reorders the
' collection by greedy nearest-endpoint chaining; GetValues, CalcLen and CalcArea call it, and the
' isSort flag records that it has run. IsVisiable and CalcArea both walk the ordered segments end
' to end to build a polygon in which arcs are replaced by chords, then correct for each arc by
' testing or weighing the circular segment it cuts off. The private helpers compare points within
' one unit, measure line directions in degrees, and find polygon orientation and area.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Public NotInheritable Class UnionBlock
    Inherits GraphicsBlock

    '数据块链表，它实际记录的是一个封闭区域的所有线段与圆弧
    Public data As New Collection
    ''' <summary>
    ''' Set by SortSegment and cleared by Read and by the polygon branch of CalcArea, so CalcLen and
    ''' CalcArea re-sort only when segments may be out of chain order.
    ''' </summary>
    Private isSort As Boolean = False
    Sub New()
        ' Read hands this code to CoreObj.GetObj together with the record fields.
        ObjCode = GraphyType.Area
    End Sub

    ''' <summary>
    ''' Fetches the record's parameter array from CoreObj and passes it to the array overload;
    ''' returns False only when GetObj yields no object.
    ''' </summary>
    Public Overrides Function Read(ByRef CoreObj As MapFileCoreLib.MIGraphy, ByVal fno As Integer, ByVal fid As Integer, ByRef rec As GraphyRec) As Boolean
        Dim Param() As Double = Nothing
        Dim obj As Object = Nothing
        CoreObj.GetObj(fno, fid, rec.caption, rec.type, rec.status, ObjCode, obj)
        If obj Is Nothing Then Return False
        Param = obj
        Read(CoreObj, Param)
        Param = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Parses pen, pattern, segment count, the bounding box as two file-coordinate corners, and
    ''' then each segment in turn. A segment whose first value is 0 is an arc of seven values (flag,
    ''' box corners, start and end angle); any other first value is a polyline's point count n,
    ''' followed by 2n coordinates. New segments are appended to data without clearing it.
    ''' </summary>
    Public Overrides Function Read(ByRef CoreObj As MapFileCoreLib.MIGraphy, ByRef param() As Double) As Boolean

        PenCode = param(0)
        PatternCode = param(1)
        Dim pointCount% = param(2)
        CoreObj.FileToReal(param(3), param(4), DblMbr.XMin, DblMbr.YMin)
        CoreObj.FileToReal(param(5), param(6), DblMbr.XMax, DblMbr.YMax)
        DblMbr.GetMaxMin()
        ' Index of the first segment's flag, just past the seven header values at indices 0 to 6.
        Dim tempindex% = 7
        Dim i%, j%
        Dim P1X#, P1Y#
        For i = 0 To pointCount - 1
            If param(tempindex) = 0 Then
                Dim p As New ArcBlock
                CoreObj.FileToReal(param(tempindex + 1), param(tempindex + 2), p.DblMbr.XMin, p.DblMbr.YMin)
                CoreObj.FileToReal(param(tempindex + 3), param(tempindex + 4), p.DblMbr.XMax, p.DblMbr.YMax)
                p.StartAng = param(tempindex + 5)
                p.EndAng = param(tempindex + 6)
                ' Keeps the sweep EndAng minus StartAng positive: a stored arc from 350 to 10
                ' becomes -10 to 10, a 20 degree sweep; GetValues adds 360 back on output.
                If p.StartAng > p.EndAng Then p.StartAng -= 360
                data.Add(p)
                ' Seven values consumed: the flag plus six arc fields.
                tempindex += 7
            Else
                Dim p As New PolyLineBlock
                ' Starts the polyline's box at the Integer extremes so that the first point sets
                ' all four bounds through Math.Min and Math.Max.
                p.DblMbr.XMin = 2147483647
                p.DblMbr.YMin = 2147483647
                p.DblMbr.XMax = -2147483648
                p.DblMbr.YMax = -2147483648
                ' The flag value is itself the point count; ReDim to count minus one gives exactly
                ' that many points.
                ReDim p.ps(CInt(param(tempindex)) - 1)
                tempindex += 1
                For j = 0 To p.ps.Length - 1
                    CoreObj.FileToReal(param(tempindex + j * 2), param(tempindex + j * 2 + 1), P1X, P1Y)
                    p.ps(j).X = P1X
                    p.ps(j).Y = P1Y
                    p.DblMbr.XMin = Math.Min(p.DblMbr.XMin, P1X)
                    p.DblMbr.YMin = Math.Min(p.DblMbr.YMin, P1Y)
                    p.DblMbr.XMax = Math.Max(p.DblMbr.XMax, P1X)
                    p.DblMbr.YMax = Math.Max(p.DblMbr.YMax, P1Y)
                Next
                data.Add(p)
                ' Skips the 2n coordinates that follow the count, so a 3-point polyline takes 7
                ' values in all.
                tempindex += p.ps.Length * 2
            End If
        Next
        ' New segments arrive in file order, so the collection is marked unsorted.
        isSort = False
        Return True
    End Function


    ''' <summary>
    ''' 排序DATA中的块，根据就近接续的原则
    ''' </summary>
    ''' <remarks></remarks>
    Public Function SortSegment() As Integer
        ' Reorders data so that each segment starts near where the previous one ended, then
        ' returns how many doubles GetValues needs after its count slot: 7 per arc and 2n+1 per
        ' n-point polyline. Zero-length lines are dropped first so they cannot be picked as links.
        RemoveRepeatPt()
        Dim sign%() '标示数组，表示对应的segment是否已被接续到
        Dim i%
        If data.Count = 0 Then Return 0


        Dim k%
        Dim p1 As PolyLineBlock
        Dim p2 As Collection
        Dim pts() As PointDouble
        p2 = New Collection
        ' pts holds two points per segment, the begin at 2i-2 and the end at 2i-1 for 1-based
        ' segment i, gathered before data is cleared.
        ReDim pts(data.Count * 2 - 1)
        ReDim sign(data.Count - 1)
        For i = 1 To data.Count
            DirectCast(data.Item(i), GraphicsBlock).GetBegEndPoint(pts((i * 2) - 2), pts((i * 2) - 1))
            p2.Add(data.Item(i))
        Next
        ' p2 keeps the original order, and data is rebuilt from it, always starting with the
        ' original first segment.
        data.Clear()
        data.Add(p2.Item(1))
        Dim BegX#, BegY#
        Dim NextIndex% = 0 '下一个需要接续的segment编号

        '寻找下一个segment
        BegX = pts(1).X
        ' The chain starts from the first segment's end point, so that segment keeps its stored
        ' direction.
        BegY = pts(1).Y
        Dim minDis# = Double.MaxValue
        Dim t_dis#
        Dim NextX#, NextY#
        ' Greedy nearest neighbour: each pass scans the unused segments 2..n and measures the
        ' Manhattan distance from the current point to both of their ends. The nearer end becomes
        ' the join, and the opposite end becomes the new current point. Segments are only
        ' reordered, never reversed.
        While data.Count < p2.Count
            NextIndex = -1
            For i = 2 To p2.Count
                ' sign marks segments already placed; index 0 is never set, but the scan starts at
                ' segment 2, so the first segment is excluded anyway.
                If sign(i - 1) = 0 Then
                    ' Example: with the current point at (10,0) and a candidate running from
                    ' (10,10) to (10,0), the begin gives 10 and the end gives 0, so the candidate
                    ' is chosen with (10,10) as the next current point.
                    t_dis = (Math.Abs(BegX - pts(i * 2 - 2).X) + Math.Abs(BegY - pts(i * 2 - 2).Y))
                    If t_dis < minDis Then
                        NextIndex = i
                        minDis = t_dis
                        NextX = pts(i * 2 - 1).X
                        NextY = pts(i * 2 - 1).Y
                    End If
                    t_dis = (Math.Abs(BegX - pts(i * 2 - 1).X) + Math.Abs(BegY - pts(i * 2 - 1).Y))
                    If t_dis < minDis Then
                        NextIndex = i
                        minDis = t_dis
                        NextX = pts(i * 2 - 2).X
                        NextY = pts(i * 2 - 2).Y
                    End If
                End If
            Next
            data.Add(p2.Item(NextIndex))

            sign(NextIndex - 1) = 1

            ' Reset so the next pass compares afresh rather than against the distance just picked.
            minDis = Double.MaxValue

            BegX = NextX
            BegY = NextY
        End While
        p2 = Nothing
        ' Runs after ordering because it only looks at neighbours that are adjacent in the chain.
        Romove121Line()

        '最后计算data里面的线段的参数数

        k = 0
        ' Counts the output size from the final collection, after both removals, so that GetValues
        ' sizes its array to match.
        For i = 1 To data.Count
            If TypeOf (data.Item(i)) Is ArcBlock Then
                Dim p As ArcBlock = DirectCast(data.Item((i)), ArcBlock)
                k += 7
            Else
                p1 = DirectCast(data.Item((i)), PolyLineBlock)
                k += p1.ps.Length * 2 + 1
            End If
        Next
        isSort = True
        Return k
    End Function

    ''' <summary>
    ''' 移除连续的两个重复点
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RemoveRepeatPt()
        ' Walks backwards so that removing item i does not shift the items still to be visited;
        ' only two-point polylines whose ends lie within 0.0001 on both axes are removed, while
        ' arcs and longer polylines stay.
        Dim i As Integer
        For i = data.Count To 1 Step -1
            If Not TypeOf (data.Item(i)) Is ArcBlock Then
                Dim p As PolyLineBlock = DirectCast(data.Item(i), PolyLineBlock)
                If p.ps.Length = 2 Then
                    If Math.Abs(p.ps(0).X - p.ps(1).X) < 0.0001 AndAlso Math.Abs(p.ps(0).Y - p.ps(1).Y) < 0.0001 Then
                        data.Remove(i) '移除实线
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' 移除两个生长在一起的串在一起的2点线
    ''' </summary>
    ''' <remarks>需要调用SortSegment保证两条线是连在一起的</remarks>
    Public Sub Romove121Line()
        ' Removes a two-point polyline together with the polyline right after it when that next
        ' one's first two points are the same pair reversed within 0.0001, that is, a line drawn
        ' out and straight back.
        Dim i As Integer
        For i = data.Count To 1 Step -1
            If Not TypeOf (data.Item(i)) Is ArcBlock Then
                Dim p1 As PolyLineBlock = DirectCast(data.Item(i), PolyLineBlock)
                If p1.ps.Length = 2 Then
                    ' The bounds check keeps the last item from looking past the end; pairs are
                    ' not checked across the wrap from the last item to the first.
                    If i + 1 <= data.Count AndAlso TypeOf (data.Item(i + 1)) Is PolyLineBlock Then
                        Dim p2 As PolyLineBlock = DirectCast(data.Item(i + 1), PolyLineBlock)
                        If Math.Abs(p2.ps(1).X - p1.ps(0).X) < 0.0001 AndAlso Math.Abs(p2.ps(1).Y - p1.ps(0).Y) < 0.0001 AndAlso Math.Abs(p2.ps(0).X - p1.ps(1).X) < 0.0001 AndAlso Math.Abs(p2.ps(0).Y - p1.ps(1).Y) < 0.0001 Then
                            ' Removes i+1 first so that index i still names the earlier line.
                            data.Remove(i + 1)
                            data.Remove(i)
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    Public Overrides Function GetValues() As Double()
        ' Returns Nothing for an empty area, and again below if sorting removed every segment.
        If data Is Nothing OrElse data.Count = 0 Then Return Nothing

        ' SortSegment reorders and prunes data itself, so calling GetValues changes the object;
        ' its return value sizes the output.
        Dim k As Integer = SortSegment() '取出Data的数值，首先排序

        If data.Count = 0 Then Return Nothing

        ' Param(k) gives k+1 slots: index 0 holds the segment count and indices 1..k hold the
        ' segments. Example: one arc plus a 3-point polyline gives k = 7 + 7 = 14, a 15-element
        ' array.
        Dim Param(k) As Double
        k = 1
        Dim j As Integer
        '保存线长个数
        Param(0) = data.Count
        Dim i As Integer
        For i = 1 To data.Count
            ' Each segment is written in the same shape Read parses, but the array starts directly
            ' with the count, with no pen, pattern or bounding-box header, and coordinates are
            ' written as held in memory.
            If TypeOf (data.Item(i)) Is ArcBlock Then
                Dim p As ArcBlock = DirectCast(data.Item(i), ArcBlock)
                Param(k) = 0
                Param(k + 1) = p.DblMbr.XMin
                Param(k + 2) = p.DblMbr.YMin
                Param(k + 3) = p.DblMbr.XMax
                Param(k + 4) = p.DblMbr.YMax
                ' Undoes Read's shift back into 0..360 in the output only, so
                ' -10 becomes 350.
                Param(k + 5) = If(p.StartAng < 0, p.StartAng + 360, p.StartAng)
                Param(k + 6) = If(p.EndAng < 0, p.EndAng + 360, p.EndAng)
                k += 7
            Else
                Dim p1 As PolyLineBlock = DirectCast(data.Item(i), PolyLineBlock)
                ' The point count doubles as the non-zero polyline flag that Read tests for.
                Param(k) = p1.ps.Length
                k += 1
                For j = 0 To p1.ps.Length - 1
                    Param(k + j * 2) = p1.ps(j).X
                    Param(k + j * 2 + 1) = p1.ps(j).Y
                Next
                k += p1.ps.Length * 2
            End If
        Next
        Return Param
    End Function

    ''' <summary>
    ''' The Point, PointDouble and integer overloads all funnel into the Double version below.
    ''' </summary>
    Public Function IsVisiable(ByVal pt As Point) As Boolean
        Return IsVisiable(pt.X, pt.Y)
    End Function
    Public Function IsVisiable(ByVal pt As PointDouble) As Boolean
        Return IsVisiable(pt.X, pt.Y)
    End Function
    Public Function IsVisiable(ByVal x%, ByVal y%) As Boolean
        Return IsVisiable(CDbl(x), CDbl(y))
    End Function

    ''' <summary>
    ''' Tests whether (x, y) falls inside the closed area. It tries a bounding-box check first, then
    ''' a ring-sector shortcut for four alternating arc and line segments, and otherwise a chord
    ''' polygon corrected arc by arc. It uses data in its current order and does not sort it first.
    ''' </summary>
    Public Function IsVisiable(ByVal x#, ByVal y#) As Boolean

        ' Cheap rejection on the area's own box before any GraphicsPath work.
        If Not DblMbr.IsVisible(x, y) Then
            Return False
        End If
        Using p As GraphicsPath = New GraphicsPath

        ' Four segments alternating arc, line, arc, line in either phase are treated as a ring
        ' sector: inside the wider arc's pie but outside the narrower arc's pie.
        If data.Count = 4 Then
            Dim arc1 As ArcBlock = Nothing
            Dim arc2 As ArcBlock = Nothing

            If TypeOf data(1) Is ArcBlock AndAlso TypeOf data(2) Is PolyLineBlock AndAlso TypeOf data(3) Is ArcBlock AndAlso TypeOf data(4) Is PolyLineBlock Then
                arc1 = CType(data(1), ArcBlock)
                arc2 = CType(data(3), ArcBlock)
            ElseIf TypeOf data(1) Is PolyLineBlock AndAlso TypeOf data(2) Is ArcBlock AndAlso TypeOf data(3) Is PolyLineBlock AndAlso TypeOf data(4) Is ArcBlock Then
                arc1 = CType(data(2), ArcBlock)
                arc2 = CType(data(4), ArcBlock)
            End If

            ' When the four segments do not alternate this way, both arcs stay Nothing and the
            ' general test below runs.
            If arc1 IsNot Nothing Then
                ' The arc with the smaller box width is taken as the inner one, and a point in its
                ' pie is outside the area.
                If arc1.DblMbr.XMax - arc1.DblMbr.XMin < arc2.DblMbr.XMax - arc2.DblMbr.XMin Then
                    ' GDI+ measures angles clockwise, so starting at -EndAng and sweeping
                    ' EndAng-StartAng covers the stored StartAng..EndAng range with its sign
                    ' flipped; every arc in this method is drawn with the same conversion.
                    p.AddPie(arc1.DblMbr.GetBound, CSng(-arc1.EndAng), CSng(arc1.EndAng - arc1.StartAng))
                    If p.IsVisible(CSng(x), CSng(y)) Then
                        Return False
                    Else
                        p.Reset()
                        p.AddPie(arc2.DblMbr.GetBound, CSng(-arc2.EndAng), CSng(arc2.EndAng - arc2.StartAng))
                        Return p.IsVisible(CSng(x), CSng(y))
                    End If
                Else
                    p.AddPie(arc2.DblMbr.GetBound, CSng(-arc2.EndAng), CSng(arc2.EndAng - arc2.StartAng))
                    If p.IsVisible(CSng(x), CSng(y)) Then
                        Return False
                    Else
                        p.Reset()
                        p.AddPie(arc1.DblMbr.GetBound, CSng(-arc1.EndAng), CSng(arc1.EndAng - arc1.StartAng))
                        Return p.IsVisible(CSng(x), CSng(y))
                    End If
                End If
            End If
        End If


        Dim p1 As PointF = Nothing
        Dim p2 As PointF = Nothing
        Dim p3 As PointF = Nothing
        Dim p4 As PointF = Nothing
        Dim subIndex0 As Double
        Dim subIndex1 As Double
        Dim pathData As New Collection
        Dim repInt As Integer
        ' The Math.Min index falls back to the first segment when it is alone.
        DirectCast(data(1), GraphicsBlock).GetBegEndPoint(p1, p3)
        DirectCast(data(Math.Min(2, data.Count)), GraphicsBlock).GetBegEndPoint(p2, p4)
        ' subIndex0 is how close the first segment's begin lies to either end of the second
        ' segment, and subIndex1 is the same for its end. The end farther from the second segment
        ' becomes the starting cursor, so the walk leaves segment one heading toward segment two.
        subIndex0 = Math.Min(Math.Abs(p1.X - p2.X) + Math.Abs(p1.Y - p2.Y), Math.Abs(p1.X - p4.X) + Math.Abs(p1.Y - p4.Y))
        subIndex1 = Math.Min(Math.Abs(p3.X - p2.X) + Math.Abs(p3.Y - p2.Y), Math.Abs(p3.X - p4.X) + Math.Abs(p3.Y - p4.Y))
        If subIndex0 <= subIndex1 Then
            subIndex0 = p3.X
            subIndex1 = p3.Y
        Else
            subIndex0 = p1.X
            subIndex1 = p1.Y
        End If

        '将所有Polyline的点放入 pathData,遇到arc则暂时搁置，然后计算形成polygon区域，再判断双线的并
        For Each t As GraphicsBlock In data
            ' Each segment is entered from whichever end is nearer the cursor. A polyline adds all
            ' of its points except the last in that direction, and an arc adds only its entry
            ' point, so arcs become chords and shared joints are not doubled. The cursor then
            ' moves to the exit end.
            t.GetBegEndPoint(p1, p3)
            If Math.Abs(p1.X - subIndex0) + Math.Abs(p1.Y - subIndex1) <= Math.Abs(p3.X - subIndex0) + Math.Abs(p3.Y - subIndex1) Then
                If TypeOf t Is PolyLineBlock Then
                    For repInt = 0 To DirectCast(t, PolyLineBlock).ps.Length - 2
                        pathData.Add(DirectCast(t, PolyLineBlock).ps(repInt).GetPointF())
                    Next
                Else
                    pathData.Add(p1)
                End If
                subIndex0 = p3.X
                subIndex1 = p3.Y
            Else
                If TypeOf t Is PolyLineBlock Then
                    ' Reverse order runs from the last point down to index 1, leaving out the
                    ' point that the next segment starts from.
                    For repInt = DirectCast(t, PolyLineBlock).ps.Length - 1 To 1 Step -1
                        pathData.Add(DirectCast(t, PolyLineBlock).ps(repInt).GetPointF())
                    Next
                Else
                    pathData.Add(p3)
                End If
                subIndex0 = p1.X
                subIndex1 = p1.Y
            End If
        Next

        ' Fewer than three vertices means there is no polygon, as with a lone arc or two arcs. The
        ' point is then inside if it lies in any arc's figure, which IsVisible closes with the
        ' arc's chord.
        If pathData.Count < 3 Then
            For Each t As GraphicsBlock In data
                If TypeOf t Is ArcBlock Then
                    With DirectCast(t, ArcBlock)
                        p.Reset()
                        p.AddArc(.DblMbr.GetBound, CSng(-.EndAng), CSng(.EndAng - .StartAng))
                        If p.IsVisible(CSng(x), CSng(y)) Then Return True
                    End With
                End If
            Next
            Return False
        Else
            ' Copies the 1-based Collection into the 0-based array that AddPolygon takes.
            Dim GirPointArray(pathData.Count - 1) As PointF
            For repInt = 0 To pathData.Count - 1
                GirPointArray(repInt) = pathData.Item(repInt + 1)
            Next
            Using polygonPath As GraphicsPath = New GraphicsPath
            polygonPath.AddPolygon(GirPointArray)
            For Each t As GraphicsBlock In data
                If TypeOf t Is ArcBlock Then
                    With DirectCast(t, ArcBlock)
                        ' An arc whose midpoint lies inside the chord polygon bulges inward, so
                        ' its circular segment is cut out of the area. An arc whose midpoint lies
                        ' outside bulges outward, so its segment is added. A hit on either kind
                        ' decides the answer before the polygon test.
                        If polygonPath.IsVisible(.GetMediaPoint) Then
                            p.Reset()
                            p.AddArc(.DblMbr.GetBound, CSng(-.EndAng), CSng(.EndAng - .StartAng))
                            If p.IsVisible(CSng(x), CSng(y)) Then
                                Return False
                            End If
                        Else
                            p.Reset()
                            p.AddArc(.DblMbr.GetBound, CSng(-.EndAng), CSng(.EndAng - .StartAng))
                            If p.IsVisible(CSng(x), CSng(y)) Then
                                Return True
                            End If
                        End If
                    End With
                End If
            Next

            ' No arc segment claimed the point, so plain polygon containment decides.
            Return polygonPath.IsVisible(CSng(x), CSng(y))
            End Using
        End If
        End Using

    End Function

    Public Overrides Function CalcLen() As Double
        Dim d As Double '长度累加和
        ' The sum of lengths does not depend on order, but sorting can still remove zero-length
        ' and doubled lines, which changes the total.
        If Not isSort Then SortSegment()
        Dim t As GraphicsBlock
        d = 0
        For Each t In data
            d += t.CalcLen
        Next
        Return MathClass.CTDbl(d)
    End Function

    ''' <summary>
    ''' Computes the area as the chord polygon through all segment joints by the shoelace formula,
    ''' plus or minus each arc's own CalcArea depending on the direction in which the walk passes
    ''' the arc.
    ''' </summary>
    Public Overrides Function CalcArea() As Double
        '图形的面积
        Dim Temps As New Collection
        Dim d As Double '面积累加和
        ' Needs data in chain order, since the walk below assumes each segment touches the next.
        If Not isSort Then SortSegment()

        Dim iLoop As Integer '循环变量
        Dim iCount As Integer '循环总数
        iCount = data.Count
        Select Case data.Count
            Case Is = 0
                Return 0
            ' A single segment is left to compute its own area.
            Case Is = 1
                Dim firstBlock As GraphicsBlock = DirectCast(data.Item(1), GraphicsBlock)
                If firstBlock Is Nothing Then Return 0
                Return firstBlock.CalcArea
        End Select

        Dim begPoint As PointDouble = Nothing
        Dim endPoint As PointDouble = Nothing
        Dim begPoint2 As PointDouble = Nothing
        Dim endPoint2 As PointDouble = Nothing
        Dim begPointF As PointF = Nothing
        Dim endPointF As PointF = Nothing
        Dim subIndex0 As Double
        Dim subIndex1 As Double
        ' Temps is still empty here, so both arrays start with no elements and are resized once
        ' the vertices are known.
        Dim GirPointArray(Temps.Count - 1) As PointF
        Dim PtArray(Temps.Count - 1) As PointDouble
        Dim GirPath As GraphicsPath
        Dim t As GraphicsBlock

        ' Same starting rule as IsVisiable: the first segment's end farther from the second
        ' segment becomes the cursor.
        DirectCast(data.Item(1), GraphicsBlock).GetBegEndPoint(begPoint, endPoint)
        DirectCast(data.Item(2), GraphicsBlock).GetBegEndPoint(begPoint2, endPoint2)
        subIndex0 = Math.Min(Math.Abs(begPoint.X - begPoint2.X) + Math.Abs(begPoint.Y - begPoint2.Y), Math.Abs(begPoint.X - endPoint2.X) + Math.Abs(begPoint.Y - endPoint2.Y))
        subIndex1 = Math.Min(Math.Abs(endPoint.X - begPoint2.X) + Math.Abs(endPoint.Y - begPoint2.Y), Math.Abs(endPoint.X - endPoint2.X) + Math.Abs(endPoint.Y - endPoint2.Y))
        If subIndex0 <= subIndex1 Then
            subIndex0 = endPoint.X
            subIndex1 = endPoint.Y
        Else
            subIndex0 = begPoint.X
            subIndex1 = begPoint.Y
        End If

        '将所有polyline的点放入 pathData,遇到arc则暂时搁置，然后计算形成polygon区域，再判断双线的并
        For Each t In data
            ' Collects PointDouble vertices the same way IsVisiable collects PointF ones: entry
            ' end first, last point left out, one vertex per arc.
            t.GetBegEndPoint(begPoint, endPoint)
            If Math.Abs(begPoint.X - subIndex0) + Math.Abs(begPoint.Y - subIndex1) <= Math.Abs(endPoint.X - subIndex0) + Math.Abs(endPoint.Y - subIndex1) Then
                If TypeOf t Is PolyLineBlock Then
                    For iLoop = 0 To DirectCast(t, PolyLineBlock).ps.Length - 2
                        Temps.Add(DirectCast(t, PolyLineBlock).ps(iLoop))
                    Next
                Else
                    Temps.Add(begPoint)
                End If
                subIndex0 = endPoint.X
                subIndex1 = endPoint.Y
            Else
                If TypeOf t Is PolyLineBlock Then
                    For iLoop = DirectCast(t, PolyLineBlock).ps.Length - 1 To 1 Step -1
                        Temps.Add(DirectCast(t, PolyLineBlock).ps(iLoop))
                    Next
                Else
                    Temps.Add(endPoint)
                End If
                subIndex0 = begPoint.X
                subIndex1 = begPoint.Y
            End If
        Next

        If Temps.Count < 3 Then
            ' Example: a chain of two arcs yields only two vertices, so the result is the sum of
            ' the two arcs' own areas, and any polyline in such a short chain adds nothing.
            d = 0
            '如果没有任何polyline，则将每个arc的面积加入
            For Each t In data
                If TypeOf t Is ArcBlock Then
                    With DirectCast(t, ArcBlock)
                        d += .CalcArea
                    End With
                End If
            Next
            Return d
        Else
            '将所有polyline的总面积计算
            ReDim GirPointArray(Temps.Count - 1)
            ReDim PtArray(Temps.Count - 1)
            For iLoop = 0 To Temps.Count - 1
                PtArray(iLoop) = Temps.Item(iLoop + 1)
                GirPointArray(iLoop) = New PointF(PtArray(iLoop).X, PtArray(iLoop).Y)
            Next
            ' Polygon area is unsigned here; the orientation test below decides which arcs add and
            ' which subtract.
            d = CalcAreas(PtArray)

            '加入arc的面积
            GirPath = New GraphicsPath
            GirPath.AddPolygon(GirPointArray)

            '检测线的方向并加入arc的面积，根据逆时针则加，反之则减，但是由于退化的arc无方向，可能会累计减去一个较大值，考虑是否存在弓形
            Dim vIndex As Integer = 0
            If IsAntiClockwise(GirPointArray) Then
                For iLoop = 1 To data.Count
                    t = DirectCast(data.Item(iLoop), GraphicsBlock)
                    If TypeOf t Is ArcBlock Then
                        With DirectCast(t, ArcBlock)
                            .GetBegEndPoint(begPointF, endPointF)
                            ' For a polygon that IsAntiClockwise reports True, an arc entered at
                            ' its begin point (matched within one unit) adds its area and one
                            ' entered at its end subtracts it; the branch below swaps these signs.
                            If IsSamePoint(GirPointArray(vIndex), begPointF) Then
                                d += .CalcArea
                            Else
                                d -= .CalcArea
                            End If
                        End With
                        vIndex += 1
                    Else
                        vIndex += DirectCast(t, PolyLineBlock).ps.Length - 1
                    End If
                Next
            Else
                For iLoop = 1 To data.Count
                    t = DirectCast(data.Item(iLoop), GraphicsBlock)
                    If TypeOf t Is ArcBlock Then
                        With DirectCast(t, ArcBlock)
                            .GetBegEndPoint(begPointF, endPointF)
                            If IsSamePoint(GirPointArray(vIndex), begPointF) Then
                                d -= .CalcArea
                            Else
                                d += .CalcArea
                            End If
                        End With
                        vIndex += 1
                    Else
                        vIndex += DirectCast(t, PolyLineBlock).ps.Length - 1
                    End If
                Next
            End If
            ' Cleared after a polygon-branch computation, so the next CalcLen or CalcArea sorts
            ' again.
            isSort = False
            ' Absolute value, since subtractions may leave the running total negative.
            Return MathClass.CTDbl(Math.Abs(d))
        End If
    End Function

    ''' <summary>
    ''' Shoelace formula with the last point wrapping to the first; the absolute half-sum makes the
    ''' result independent of vertex order. Example: (0,0),(1,0),(1,1),(0,1) sums 0+1+1+0 = 2,
    ''' giving area 1.
    ''' </summary>
    Private Function CalcAreas(ByVal ps() As PointDouble) As Double
        '计算多边形的面积
        Dim d As Double '累计总数
        Dim i As Integer '循环变量
        For i = 0 To ps.Length - 1
            If i = ps.Length - 1 Then
                d += ps(i).X * ps(0).Y - ps(i).Y * ps(0).X
            Else
                d += ps(i).X * ps(i + 1).Y - ps(i).Y * ps(i + 1).X
            End If
        Next
        Return Math.Abs(d * 0.5)
    End Function

    ''' <summary>
    ''' Builds a GraphicsPath by chaining data from the first segment, keeping NextPointDouble at
    ''' the current joint. It needs at least two segments. Any exception shows a message box and
    ''' leaves Path as built so far, or Nothing if the failure came before the path was created.
    ''' </summary>
    Private Sub DataTransPath(ByVal data As Collection, ByRef Path As GraphicsPath)
        '将Data里面的segment集合的信息转化成GraphicsPath，只管计算面积
        Dim NextPointDouble As PointDouble = Nothing
        Dim t As GraphicsBlock
        Dim i As Integer
        Path = Nothing
        If data Is Nothing OrElse data.Count = 0 Then Exit Sub
        Try
            Dim p1 As GraphicsBlock = DirectCast(data.Item(1), GraphicsBlock)
            Dim p2 As GraphicsBlock = DirectCast(data.Item(2), GraphicsBlock)
            If p1 Is Nothing Or p2 Is Nothing Then Exit Sub
            Dim sp1 As PointDouble = Nothing
            Dim ep1 As PointDouble = Nothing
            Dim sp2 As PointDouble = Nothing
            Dim ep2 As PointDouble = Nothing
            Path = New GraphicsPath

            p1.GetBegEndPoint(sp1, ep1)
            p2.GetBegEndPoint(sp2, ep2)
            ' The first segment's begin is taken as the joint with segment two if it touches
            ' either end of that segment within one unit; otherwise its end is.
            If IsSamePoint(sp1, sp2) Or IsSamePoint(sp1, ep2) Then
                NextPointDouble = sp1
            Else
                NextPointDouble = ep1 '选取polyline的方向，后面的polyline  的方向将默认顺序
            End If

            ' A first polyline contributes a single line from one of its first two points to the
            ' joint.
            If TypeOf (p1) Is PolyLineBlock Then
                If IsSamePoint(NextPointDouble, DirectCast(p1, PolyLineBlock).ps(0)) Then
                    Path.AddLine(DirectCast(p1, PolyLineBlock).ps(1).GetPointF(), NextPointDouble.GetPointF())
                Else
                    Path.AddLine(DirectCast(p1, PolyLineBlock).ps(0).GetPointF(), NextPointDouble.GetPointF())
                End If
            ElseIf TypeOf (p1) Is ArcBlock Then
                Dim CadRec As New RectangleF
                CadRec.X = DirectCast(p1, ArcBlock).DblMbr.XMin
                CadRec.Y = DirectCast(p1, ArcBlock).DblMbr.YMin
                CadRec.Width = DirectCast(p1, ArcBlock).DblMbr.XMax - DirectCast(p1, ArcBlock).DblMbr.XMin
                ' Height copies width, so the arc is drawn on a circle even if the box is not
                ' square.
                CadRec.Height = CadRec.Width

                ' GetArcTowPs receives these as its two angles, 360 minus EndAng and 360 minus
                ' StartAng, and p(0) is then compared with the joint.
                Dim mStartAng As Double = 360 - DirectCast(p1, ArcBlock).EndAng
                Dim mSwepAng As Double = 360 - DirectCast(p1, ArcBlock).StartAng
                Dim CadArcPt As PointDouble = New PointDouble((p1.DblMbr.XMax + p1.DblMbr.XMin) / 2, (p1.DblMbr.YMax + p1.DblMbr.YMin) / 2)
                Dim CadRadius As Double = (p1.DblMbr.XMax - p1.DblMbr.XMin) / 2
                Dim p As PointDouble() = New PointDouble(1) {}
                Call GetArcTowPs(CadArcPt, CadRadius, mStartAng, mSwepAng, p)
                If IsSamePoint(NextPointDouble, p(0)) Then
                    Path.AddArc(CadRec, CSng(360 - DirectCast(p1, ArcBlock).StartAng), DirectCast(p1, ArcBlock).StartAng - DirectCast(p1, ArcBlock).EndAng)
                Else
                    Path.AddArc(CadRec, CSng(360 - DirectCast(p1, ArcBlock).EndAng), DirectCast(p1, ArcBlock).EndAng - DirectCast(p1, ArcBlock).StartAng)
                End If
            End If
        Catch ex As Exception
            MsgBox("计算面积时发生错误：" & ex.Message)
            Exit Sub
        End Try

        Try
            ' Each later polyline adds one line from the joint to its second or first point and
            ' moves the joint there. Each arc is drawn in whichever direction starts at the joint,
            ' and the joint moves to the arc's other computed end.
            For i = 2 To data.Count
                t = DirectCast(data.Item(i), GraphicsBlock)
                If t Is Nothing Then
                ElseIf TypeOf (t) Is PolyLineBlock Then
                    If IsSamePoint(NextPointDouble, DirectCast(t, PolyLineBlock).ps(0)) Then
                        Path.AddLine(NextPointDouble.GetPointF(), DirectCast(t, PolyLineBlock).ps(1).GetPointF())
                        NextPointDouble = DirectCast(t, PolyLineBlock).ps(1)
                    Else
                        Path.AddLine(NextPointDouble.GetPointF(), DirectCast(t, PolyLineBlock).ps(0).GetPointF())
                        NextPointDouble = DirectCast(t, PolyLineBlock).ps(0)
                    End If
                ElseIf TypeOf (t) Is ArcBlock Then
                    Dim CadRec As New RectangleF
                    CadRec.X = DirectCast(t, ArcBlock).DblMbr.XMin
                    CadRec.Y = DirectCast(t, ArcBlock).DblMbr.YMin
                    CadRec.Width = DirectCast(t, ArcBlock).DblMbr.XMax - DirectCast(t, ArcBlock).DblMbr.XMin
                    CadRec.Height = CadRec.Width

                    Dim mStartAng As Double = 360 - DirectCast(t, ArcBlock).EndAng
                    Dim mSwepAng As Double = 360 - DirectCast(t, ArcBlock).StartAng
                    Dim CadArcPt As PointDouble = New PointDouble((t.DblMbr.XMax + t.DblMbr.XMin) / 2, (t.DblMbr.YMax + t.DblMbr.YMin) / 2)
                    Dim CadRadius As Double = (t.DblMbr.XMax - t.DblMbr.XMin) / 2
                    Dim p As PointDouble() = New PointDouble(1) {}
                    Call GetArcTowPs(CadArcPt, CadRadius, mStartAng, mSwepAng, p)
                    If IsSamePoint(NextPointDouble, p(0)) Then
                        Path.AddArc(CadRec, CSng(360 - DirectCast(t, ArcBlock).EndAng), DirectCast(t, ArcBlock).EndAng - DirectCast(t, ArcBlock).StartAng)
                        NextPointDouble = p(1)
                    Else
                        Path.AddArc(CadRec, CSng(360 - DirectCast(t, ArcBlock).StartAng), DirectCast(t, ArcBlock).StartAng - DirectCast(t, ArcBlock).EndAng)
                        NextPointDouble = p(0)
                    End If
                End If
            Next
        Catch ex As Exception
            MsgBox("计算面积时发生错误：" & ex.Message)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Returns the points at two angles, in degrees from the positive X axis, on the circle with
    ''' the given centre and radius; the fourth parameter is used as the second angle. Example:
    ''' centre (0,0), radius 2, angles 0 and 90 give (2,0) and about (0,2).
    ''' </summary>
    Private Sub GetArcTowPs(ByVal OriginPt As PointDouble, ByVal Radius As Double, ByVal StartAngle As Double, ByVal EndAngle As Double, ByRef Ps() As PointDouble)
        '计算圆弧的首尾坐标点
        ReDim Ps(1)
        Ps(0).X = OriginPt.X + Math.Cos(StartAngle * Math.PI / 180) * Radius
        Ps(0).Y = OriginPt.Y + Math.Sin(StartAngle * Math.PI / 180) * Radius
        Ps(1).X = OriginPt.X + Math.Cos(EndAngle * Math.PI / 180) * Radius
        Ps(1).Y = OriginPt.Y + Math.Sin(EndAngle * Math.PI / 180) * Radius
    End Sub

    ''' <summary>
    ''' Treats the origin as an empty point, so a real point at (0,0) also reports True.
    ''' </summary>
    Private Function IsPtDblNothing(ByVal pt As PointDouble) As Boolean
        If pt.X = 0 AndAlso pt.Y = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Points match when both axis differences are at most 1 unit, a much looser tolerance than the
    ''' 0.0001 used when removing repeated or doubled lines.
    ''' </summary>
    Private Function IsSamePoint(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble) As Boolean
        If Math.Abs(pt1.X - pt2.X) <= 1 And Math.Abs(pt1.Y - pt2.Y) <= 1 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Picks three points with a turn of at least 30 degrees and steps 5 units from the middle one
    ''' along the bisector of the angle measured there. It reports whether that probe lies inside
    ''' the polygon formed by all the points.
    ''' </summary>
    Private Function IsIntPs(ByVal Ps() As PointF) As Boolean
        Dim p1 As New PointF
        Dim p2 As New PointF
        Dim p3 As New PointF
        GetThreePt(Ps, p1, p2, p3)

        '计算夹角
        Dim FlatAng As Double = 0
        Dim TagAng As Double
        TagAng = GetLineAngle(p1, p2)
        FlatAng = GetTowLinesAngle(p1, p3, p2)
        ' The direction from p2 toward p1, plus half the angle swept to p3, gives the bisector.
        TagAng = TagAng + FlatAng / 2
        Dim sp As PointF = GetExtendPt(p2, TagAng, 5)
        Dim p As New GraphicsPath
        p.AddPolygon(Ps)
        If p.IsVisible(sp) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Same probe as the overload above, but tested against a path the caller supplies.
    ''' </summary>
    Private Function IsIntPs(ByVal Ps() As PointF, ByVal Path As GraphicsPath) As Boolean
        Dim p1 As New PointF
        Dim p2 As New PointF
        Dim p3 As New PointF
        GetThreePt(Ps, p1, p2, p3)

        '计算夹角
        Dim FlatAng As Double = 0
        Dim TagAng As Double
        TagAng = GetLineAngle(p1, p2)
        FlatAng = GetTowLinesAngle(p1, p3, p2)
        TagAng = TagAng + FlatAng / 2
        Dim sp As PointF = GetExtendPt(p2, TagAng, 5)

        If Path.IsVisible(sp) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Sums the cross products of each edge's two ends taken relative to the first point, which is
    ''' twice the signed area, and returns True only when the sum is negative. Example:
    ''' (0,0),(0,1),(1,1),(1,0) gives 0-1-1+0 = -2, so True; that order runs clockwise when Y points
    ''' up.
    ''' </summary>
    Private Function IsAntiClockwise(ByVal ps() As PointF) As Boolean
        '判断多边形的坐标是否按顺时针分布
        Dim d As Double '累计总数
        Dim i As Integer '循环变量
        Dim firstPoint As PointF = ps(0)
        For i = 0 To ps.Length - 1
            Dim diff1 As New PointF(ps(i).X - firstPoint.X, ps(i).Y - firstPoint.Y)
            Dim diff2 As PointF
            If i = ps.Length - 1 Then
                diff2 = New PointF(ps(0).X - firstPoint.X, ps(0).Y - firstPoint.Y)
            Else
                diff2 = New PointF(ps(i + 1).X - firstPoint.X, ps(i + 1).Y - firstPoint.Y)
            End If
            d += (diff1.X * diff2.Y - diff1.Y * diff2.X)

        Next
        If d < 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the angle at CrossPt from the ray toward StartPt to the ray toward EndPt, in
    ''' GetLineAngle's direction and kept within 0..360. Example: StartPt (1,0), EndPt (0,1),
    ''' CrossPt (0,0) gives 90-0 = 90.
    ''' </summary>
    Private Function GetTowLinesAngle(ByVal StartPt As PointF, ByVal EndPt As PointF, ByVal CrossPt As PointF) As Double
        Dim t11 As Double = GetLineAngle(StartPt, CrossPt)
        Dim t2 As Double = GetLineAngle(EndPt, CrossPt) - t11
        If t2 < 0 Then
            Return t2 + 360
        Else
            Return t2
        End If
    End Function

    Private Function GetLineAngle(ByVal p1 As PointF, ByVal p2 As PointF) As Double
        Return GetLineAngle(p1.X, p1.Y, p2.X, p2.Y)
    End Function
    ''' <summary>
    ''' Returns the direction in degrees, 0..360, of the vector from (x2,y2) to (x1,y1). The axis
    ''' cases are answered directly, and coincident points give 0.
    ''' </summary>
    Private Function GetLineAngle(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        '计算线的角度
        If x1 = x2 Then
            If y1 = y2 Then
                Return 0
            ElseIf y1 > y2 Then
                Return 90
            Else
                Return 270
            End If
        ElseIf y1 = y2 Then
            If x1 > x2 Then
                Return 0
            Else
                Return 180
            End If
        Else
            ' The magnitude of Atan is rounded to whole degrees by CInt and then placed in its
            ' quadrant. Example: x1=-1, y1=-1, x2=0, y2=0 gives 45, and since x1 < x2 and y1 < y2
            ' the result is 45+180 = 225.
            GetLineAngle = Math.Abs(CInt(Math.Atan((y1 - y2) / (x1 - x2)) * 180 / Math.PI)) '求角度
            If x1 > x2 Then
                '第一象限
                '第四象限
                If y1 < y2 Then GetLineAngle = 360 - GetLineAngle
            Else
                '第二象限
                '第三象限
                If y1 > y2 Then
                    GetLineAngle = 180 - GetLineAngle
                Else
                    GetLineAngle = GetLineAngle + 180
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' pt is a structure passed ByVal, so moving it changes only the local copy that is returned.
    ''' On an exception the message is shown, and Nothing yields the default PointF at (0,0).
    ''' </summary>
    Private Function GetExtendPt(ByVal pt As PointF, ByVal Angle As Double, ByVal Length As Double) As PointF
        '获取延伸点
        Try
            pt.X += CSng(Length * Math.Cos(Angle * Math.PI / 180))
            pt.Y += CSng(Length * Math.Sin(Angle * Math.PI / 180))
            Return pt
        Catch ex As Exception
            MsgBox(ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same one-unit rule as the PointDouble overload, for PointF values such as the polygon
    ''' vertices in CalcArea.
    ''' </summary>
    Private Function IsSamePoint(ByVal pt1 As PointF, ByVal pt2 As PointF) As Boolean
        If Math.Abs(pt1.X - pt2.X) <= 1 And Math.Abs(pt1.Y - pt2.Y) <= 1 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Uses the points as they are when there are exactly three. Otherwise it takes the first
    ''' consecutive triple whose angle at the middle point, from GetTowLinesAngle, is at least 30
    ''' degrees.
    ''' </summary>
    Private Sub GetThreePt(ByVal Ps() As PointF, ByRef Pt1 As PointF, ByRef Pt2 As PointF, ByRef Pt3 As PointF)
        '取得三个角度差不多少于30度的点
        Dim pointArrayList As New ArrayList
        Dim iLoop As Integer
        If Ps.Length = 3 Then
            Pt1 = Ps(0)
            Pt2 = Ps(1)
            Pt3 = Ps(2)
        Else
            iLoop = 0
            For iLoop = 0 To Ps.Length - 3
                Pt1 = Ps(iLoop)
                Pt2 = Ps(iLoop + 1)
                Pt3 = Ps(iLoop + 2)
                If GetTowLinesAngle(Pt1, Pt3, Pt2) >= 30 Then Exit For
            Next
            ' A loop that ran to the end leaves iLoop at Length-2, one past its limit, and the
            ' triples that wrap round the end are tried: first (n-2, n-1, 0), and failing that
            ' (n-1, 0, 1) with no further check. Example: with 5 points and no match, iLoop ends
            ' at 3.
            If iLoop > Ps.Length - 3 Then
                Pt1 = Ps(Ps.Length - 2)
                Pt2 = Ps(Ps.Length - 1)
                Pt3 = Ps(0)
                If GetTowLinesAngle(Pt1, Pt3, Pt2) < 30 Then
                    Pt1 = Ps(Ps.Length - 1)
                    Pt2 = Ps(0)
                    Pt3 = Ps(1)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Has no body, so the ByRef points come back as the caller passed them.
    ''' </summary>
    Private Sub GetThreePt(ByVal data As Collection, ByRef Pt1 As PointF, ByRef Pt2 As PointF, ByRef Pt3 As PointF)
    End Sub


End Class
