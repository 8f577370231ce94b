' Groups drawing components that overlap or cross into connected sets, and compares two components
' by the layout of their parts. FZGraphy tests every pair with IsOverTowObj, stores each hit in
' both directions keyed by a 1-based order id, and walks that map with the recursive subfunction
' to emit one list per connected set. IsSamegj reduces each part to one representative line,
' orders the lines by angle key, then across parallel lines, then along each line. OrderLine then
' records where every other line crosses each one, and two components match when these ordered
' crossing tables agree.
Imports CadLib
Imports GraphicsMathLib

''' <summary>
''' Holds no fields; the methods work only on their arguments, plus PubModule.CadObj, which
''' GetTowGraphyCpt passes to the overlay routines.
''' </summary>
Public Class FZGraphyClass

    '''判读obj1 obj2是否相交
    ''' <param name="obj1"></param>
    ''' <param name="obj2"></param>
    ''' <returns></returns>
    Private Function GetTowGraphyCpt(ByVal obj1 As GraphicsBlock, ByVal obj2 As GraphicsBlock, ByRef rePt As PointDouble) As Boolean
        ' Returns the crossing point of two blocks through rePt, which is reset first, so callers
        ' see a fresh point on False. Two polylines, or two single-child UnionBlocks, are treated
        ' as segments: the intersection of their endpoint lines counts only if
        ' ComponentMath.IsBreakLine accepts it for both segments. Outside the two-polyline case
        ' both arguments go through DirectCast to UnionBlock. When obj1 has one child and obj2
        ' several, control reaches the final Return False.
        rePt = New PointDouble
        If TypeOf obj1 Is PolyLineBlock AndAlso TypeOf obj2 Is PolyLineBlock Then
            Dim gxPt As New PointDouble
            Dim gyPt As New PointDouble
            obj1.GetBegEndPoint(gxPt, gyPt)
            Dim gx2Pt As New PointDouble
            Dim gy2Pt As New PointDouble
            obj2.GetBegEndPoint(gx2Pt, gy2Pt)
            Dim rec = ComponentMath.GetTowLineIntersecPt(gxPt, gyPt, gx2Pt, gy2Pt)
            If ComponentMath.IsBreakLine(gxPt, gyPt, rec) = True AndAlso ComponentMath.IsBreakLine(gx2Pt, gy2Pt, rec) = True Then
                rePt = rec
                Return True
            End If
            Return False
        Else
            ' data is indexed from 1 here, so data(1) is the only child when Count is 1.
            If DirectCast(obj1, UnionBlock).data.Count = 1 Then
                Dim cxpt1 As New PointDouble
                Dim cypt1 As New PointDouble
                DirectCast(DirectCast(obj1, UnionBlock).data(1), GraphicsBlock).GetBegEndPoint(cxpt1, cypt1)
                If DirectCast(obj2, UnionBlock).data.Count = 1 Then
                    Dim cxpt2 As New PointDouble
                    Dim cypt2 As New PointDouble
                    DirectCast(obj2, UnionBlock).data(1).GetBegEndPoint(cxpt2, cypt2)
                    Dim rec2 = ComponentMath.GetTowLineIntersecPt(cxpt1, cypt1, cxpt2, cypt2)
                    If ComponentMath.IsBreakLine(cxpt1, cypt1, rec2) = True AndAlso ComponentMath.IsBreakLine(cxpt2, cypt2, rec2) = True Then
                        rePt = rec2
                        Return True
                    End If
                    Return False
                End If
            ElseIf DirectCast(obj2, UnionBlock).data.Count = 1 Then
                ' obj2 reduces to one line and obj1 is an area: the overlay routine returns the
                ' pieces of that line covered by obj1, and the midpoint of the first piece stands
                ' in as the crossing point.
                Dim gsArr As GraphicsBlock() = Nothing
                ''获取覆盖线对象
                OverlayClass.GetOverObj1Graphy(PubModule.CadObj, DirectCast(obj2, UnionBlock).data(1), obj1, gsArr)
                If (gsArr Is Nothing) Then Return False
                Dim cxpt1 As New PointDouble
                Dim cypt1 As New PointDouble
                gsArr(0).GetBegEndPoint(cxpt1, cypt1)
                ' Midpoint of the first covered piece; for example, ends (0,0) and (10,4) give
                ' (5,2).
                rePt = New PointDouble(cxpt1.X / 2 + cypt1.X / 2, cxpt1.Y / 2 + cypt1.Y / 2)
                Return True
            Else
                ' Both have several children: the bounding rectangle of the first overlap region
                ' supplies the point through ComponentMath.GetOriginPtByMbr.
                Dim arr As UnionBlock() = Nothing
                OverlayClass.GetOverGraphy(PubModule.CadObj, obj1, obj2, arr)
                If (arr Is Nothing) Then Return False
                rePt = ComponentMath.GetOriginPtByMbr(DirectCast(arr(0), GraphicsBlock).DblMbr)
                Return True
            End If
            Return False
        End If
    End Function
    ''' <summary>
    ''' 相交
    ''' </summary>
    ''' <param name="obj1"></param>
    ''' <param name="obj2"></param>
    ''' <returns></returns>
    Private Function IsOverTowObj(ByVal obj1 As GraphicsBlock, ByVal obj2 As GraphicsBlock) As Boolean
        ' Yes/no overlap test used by FZGraphy; unlike GetTowGraphyCpt, it also accepts a
        ' PolyLineBlock paired with a UnionBlock in either order. A single-child UnionBlock is
        ' reduced to its child's endpoints and tested as a segment. A multi-child one is an area,
        ' tested against a line with OverlayClass.IsLineOverAreaGraphy or against another area
        ' with OverlayClass.IsOverGraphy. An obj1 that is neither a polyline nor a UnionBlock
        ' gives False.
        If TypeOf obj1 Is PolyLineBlock AndAlso TypeOf obj2 Is PolyLineBlock Then
            Dim gxPt As New PointDouble
            Dim gyPt As New PointDouble
            obj1.GetBegEndPoint(gxPt, gyPt)
            Dim gx2Pt As New PointDouble
            Dim gy2Pt As New PointDouble
            obj2.GetBegEndPoint(gx2Pt, gy2Pt)
            Dim rec = ComponentMath.GetTowLineIntersecPt(gxPt, gyPt, gx2Pt, gy2Pt)
            If ComponentMath.IsBreakLine(gxPt, gyPt, rec) = True AndAlso ComponentMath.IsBreakLine(gx2Pt, gy2Pt, rec) = True Then
                Return True
            End If
            Return False
        ElseIf TypeOf obj1 Is PolyLineBlock AndAlso TypeOf obj2 Is UnionBlock Then
            If DirectCast(obj2, UnionBlock).data.Count = 1 Then
                Dim gxPt As New PointDouble
                Dim gyPt As New PointDouble
                obj1.GetBegEndPoint(gxPt, gyPt)
                Dim gx2Pt As New PointDouble
                Dim gy2Pt As New PointDouble
                DirectCast(obj2, UnionBlock).data(1).GetBegEndPoint(gx2Pt, gy2Pt)
                Dim rec = ComponentMath.GetTowLineIntersecPt(gxPt, gyPt, gx2Pt, gy2Pt)
                If ComponentMath.IsBreakLine(gxPt, gyPt, rec) = True AndAlso ComponentMath.IsBreakLine(gx2Pt, gy2Pt, rec) = True Then
                    Return True
                End If
                Return False
            Else
                ' In every IsLineOverAreaGraphy call the line goes first and the area second.
                If OverlayClass.IsLineOverAreaGraphy(obj1, obj2) = True Then
                    Return True
                End If
            End If
        ElseIf TypeOf obj1 Is UnionBlock AndAlso TypeOf obj2 Is PolyLineBlock Then
            If DirectCast(obj1, UnionBlock).data.Count = 1 Then
                Dim gxPt As New PointDouble
                Dim gyPt As New PointDouble
                obj2.GetBegEndPoint(gxPt, gyPt)
                Dim gx2Pt As New PointDouble
                Dim gy2Pt As New PointDouble
                DirectCast(obj1, UnionBlock).data(1).GetBegEndPoint(gx2Pt, gy2Pt)
                Dim rec = ComponentMath.GetTowLineIntersecPt(gxPt, gyPt, gx2Pt, gy2Pt)
                If ComponentMath.IsBreakLine(gxPt, gyPt, rec) = True AndAlso ComponentMath.IsBreakLine(gx2Pt, gy2Pt, rec) = True Then
                    Return True
                End If
                Return False
            Else
                ' Mirror of the branch above: the arguments are swapped so the polyline still
                ' comes first.
                If OverlayClass.IsLineOverAreaGraphy(obj2, obj1) = True Then
                    Return True
                End If
            End If
        ElseIf TypeOf obj1 Is UnionBlock Then
            If DirectCast(obj1, UnionBlock).data.Count = 1 Then
                Dim cxpt1 As New PointDouble
                Dim cypt1 As New PointDouble
                DirectCast(DirectCast(obj1, UnionBlock).data(1), GraphicsBlock).GetBegEndPoint(cxpt1, cypt1)
                If DirectCast(obj2, UnionBlock).data.Count = 1 Then
                    Dim cxpt2 As New PointDouble
                    Dim cypt2 As New PointDouble
                    DirectCast(obj2, UnionBlock).data(1).GetBegEndPoint(cxpt2, cypt2)
                    Dim rec2 = ComponentMath.GetTowLineIntersecPt(cxpt1, cypt1, cxpt2, cypt2)
                    If ComponentMath.IsBreakLine(cxpt1, cypt1, rec2) = True AndAlso ComponentMath.IsBreakLine(cxpt2, cypt2, rec2) = True Then
                        Return True
                    End If
                    Return False
                ElseIf OverlayClass.IsLineOverAreaGraphy(DirectCast(obj1, UnionBlock).data(1), obj2) = True Then
                    Return True
                End If
            Else
                If DirectCast(obj2, UnionBlock).data.Count = 1 Then
                    If OverlayClass.IsLineOverAreaGraphy(DirectCast(obj2, UnionBlock).data(1), obj1) = True Then
                        Return True
                    End If
                Else
                    ' Both are multi-child areas.
                    If OverlayClass.IsOverGraphy(obj2, obj1) = True Then
                        Return True
                    End If
                End If
            End If
        Else
            Return False
        End If
        Return False
    End Function
    Public Sub New()
    End Sub
    ''' <summary>
    ''' 计算构件间的覆盖关系
    ''' </summary>
    ''' <param name="bzlist"></param>
    Public Sub FZGraphy(ByVal bzlist As List(Of GraphyTableClass), ByRef fzlist As List(Of List(Of GraphyTableClass)))
        ' Copies each input into a fresh record carrying only obj and an orderId equal to its
        ' index plus one. subfunction relies on that equality to turn an id back into a list
        ' index. No other field of bzlist reaches fzlist.
        Dim gxlist As New List(Of GraphyTableClass)
        For i As Integer = 0 To bzlist.Count - 1
            Dim mtable As New GraphyTableClass
            mtable.orderId = i + 1
            mtable.obj = bzlist(i).obj
            gxlist.Add(mtable)
        Next
        ' col maps an orderId string to a Collection of the orderIds it overlaps. Only components
        ' with at least one overlap get an entry.
        Dim col As New Collection
        ' Each unordered pair is tested once, since n starts at m + 1, and a hit is stored in both
        ' directions so the walk below can reach either side. For n items this makes n(n-1)/2
        ' calls to IsOverTowObj, e.g. 45 for 10 items.
        For m As Integer = 0 To gxlist.Count - 2
            Dim objm = gxlist(m).obj
            For n As Integer = m + 1 To gxlist.Count - 1
                Dim objn = gxlist(n).obj
                If IsOverTowObj(objm, objn) = True Then
                    Dim tempCol As New Collection
                    If col.Contains(gxlist(m).orderId.ToString) Then
                        tempCol = col(gxlist(m).orderId.ToString)
                    Else
                        tempCol = New Collection
                        col.Add(tempCol, gxlist(m).orderId.ToString)
                    End If
                    tempCol.Add(gxlist(n).orderId)
                    Dim tempCol2 As New Collection
                    If col.Contains(gxlist(n).orderId.ToString) Then
                        tempCol2 = col(gxlist(n).orderId.ToString)
                    Else
                        tempCol2 = New Collection
                        col.Add(tempCol2, gxlist(n).orderId.ToString)
                    End If
                    tempCol2.Add(gxlist(m).orderId)
                End If
            Next
        Next
        ' tempx is the visited set keyed by orderId string. Each unvisited item starts a new group
        ' and is marked before the walk, so a neighbour that points back at it is skipped.
        ' Example: overlaps 1-2 and 2-3 with 4 isolated give groups [1,2,3] and [4]; an item with
        ' no overlaps becomes a group of one.
        fzlist = New List(Of List(Of GraphyTableClass))
        Dim tempx As New Collection
        For i As Integer = 0 To gxlist.Count - 1
            Dim gxtable = gxlist(i)
            If tempx.Contains(gxtable.orderId.ToString) Then
                Continue For
            End If
            tempx.Add(gxtable.orderId, gxtable.orderId.ToString)
            Dim fzgxlist = New List(Of GraphyTableClass)
            fzgxlist.Add(gxtable)
            fzlist.Add(fzgxlist)
            If col.Contains(gxtable.orderId.ToString) = True Then
                Dim tempCol As Collection = col(gxtable.orderId.ToString)
                subfunction(gxlist, col, tempCol, tempx, fzgxlist)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Depth-first walk from one group's start. tempCol holds neighbour orderIds in a 1-based
    ''' Collection. Each unvisited one is marked in reCol, appended to objlist and then walked
    ''' recursively, so items appear in discovery order. Recursion depth can reach the size of the
    ''' group. The return value is always True, and FZGraphy ignores it.
    ''' </summary>
    Private Function subfunction(ByVal gxlist As List(Of GraphyTableClass), ByVal fzcol As Collection, ByVal tempCol As Collection, ByRef reCol As Collection, ByRef objlist As List(Of GraphyTableClass)) As Boolean
        If tempCol Is Nothing Then
            Return True
        End If
        For i As Integer = 1 To tempCol.Count
            Dim msdt = tempCol(i).ToString
            If reCol.Contains(msdt) Then
                Continue For
            End If
            ' Marking before recursing stops cycles such as 1-2-3-1 from looping; CInt(msdt) - 1
            ' maps the orderId back to its gxlist index.
            reCol.Add(gxlist(CInt(msdt) - 1), msdt.ToString())
            objlist.Add(gxlist(CInt(msdt) - 1))
            If fzcol.Contains(msdt) = True Then
                Dim fzcol2 As Collection = fzcol(msdt)
                subfunction(gxlist, fzcol, fzcol2, reCol, objlist)
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' 判读两个构件复杂度是否一样
    ''' </summary>
    ''' <param name="gjList1"></param>
    ''' <param name="gjlist2"></param>
    ''' <returns></returns>
    Public Function IsSamegj(ByVal gjList1 As List(Of GraphyTableClass), ByVal gjlist2 As List(Of GraphyTableClass)) As Boolean
        ' Two lists match when they have the same number of parts and each position has an
        ' identical set of crossings once OrderLine has ordered both sides the same way. A
        ' crossing matches when it has the same crossing-line position and the same gx side label.
        ' A null list or differing counts give False at once.
        If gjList1 Is Nothing OrElse gjlist2 Is Nothing Then
            Return False
        End If
        If gjList1.Count <> gjlist2.Count Then
            Return False
        End If
        Dim p_OrderSameLine As Collection = Nothing
        GetOrderLine(gjlist2, p_OrderSameLine)
        Dim OrderSameLine As Collection = Nothing
        Dim IndexOrderCol As Collection = Nothing
        OrderLine(gjList1, OrderSameLine, IndexOrderCol)
        Dim p_OrderSameLine2 As Collection = Nothing
        Dim p_IndexOrderCol2 As Collection = Nothing
        OrderLine(gjlist2, p_OrderSameLine2, p_IndexOrderCol2)
        If OrderSameLine.Count <> p_OrderSameLine2.Count Then
            Return False
        End If
        Dim count As Integer = OrderSameLine.Count
        For i = 1 To count
            Dim p_obj1 As gjObjInfo = DirectCast(OrderSameLine(i), gjObjInfo)
            Dim p_obj2 As gjObjInfo = DirectCast(p_OrderSameLine2(i), gjObjInfo)
            ' IndexOrderCol has an entry only for a line that crosses at least one other line, so
            ' a line with no crossings makes the comparison fail. OrderId equals the position i,
            ' set by OrderSameLineObjs and again by OrderLine.
            If IndexOrderCol.Contains(p_obj1.OrderId.ToString) = False OrElse p_IndexOrderCol2.Contains(p_obj2.OrderId.ToString) = False Then
                Return False
            End If
            Dim col1 As Collection = IndexOrderCol(p_obj1.OrderId.ToString)
            Dim col2 As Collection = p_IndexOrderCol2(p_obj2.OrderId.ToString)
            If col1.Count <> col2.Count Then
                Return False
            End If
            ' For each crossing of line i in the first component, this looks for an entry in the
            ' second with the same gx and the same crossing-line position. Keys within one lcol
            ' are unique, so with equal counts this amounts to set equality.
            Dim c As Integer = col1.Count
            For j = 1 To c
                Dim gtable As gxTable = col1(j)
                Dim m As Integer = 1
                Dim k As Integer = col2.Count
                For m = 1 To k
                    Dim gtable2 As gxTable = col2(m)
                    If gtable.gx = gtable2.gx And gtable.orderId = gtable2.orderId Then
                        Exit For
                    End If
                Next
                ' When no Exit For fires, the For loop leaves m at k + 1, which marks a crossing
                ' with no match.
                If m > col2.Count Then
                    Return False
                End If
            Next
        Next
        Return True
    End Function
    ''' <summary>
    '''  获取同一直线上的对象
    ''' </summary>
    ''' <param name="objList"></param>
    ''' <param name="OrderSameLine"></param>
    ''' <remarks></remarks>
    Public Sub GetOrderLine(ByVal objList As List(Of GraphyTableClass), ByRef OrderSameLine As Collection)
        ' Builds one gjObjInfo per part, with Index set to the 0-based list position and LineObj
        ' set to a representative line, then hands them to fzSameAngleObjs for ordering. Every obj
        ' is cast to UnionBlock. With a null or empty list, OrderSameLine is left as passed;
        ' OrderLine sets it to Nothing beforehand and then exits.
        If objList Is Nothing OrElse objList.Count = 0 Then
            Exit Sub
        End If
        Dim SameLineCol As New Collection
        For i As Integer = 0 To objList.Count - 1
            Dim p_Obj As New gjObjInfo
            p_Obj.Index = i
            Dim obj = objList(i).obj
            ' A multi-child part is represented by the centre line of its bounding rectangle along
            ' the longer side. Example: X 0..100 and Y 0..20 give ldis 100 and ldis2 20, so the
            ' horizontal line (0,10)-(100,10) is used. A square gets the vertical line, because
            ' the test is strictly greater.
            If DirectCast(obj, UnionBlock).data.Count > 1 Then
                p_Obj.Obj = obj
                Dim limebjPt1 As New PointDouble(obj.DblMbr.XMin, (obj.DblMbr.YMax + obj.DblMbr.YMin) / 2)
                Dim limeobjPt2 As New PointDouble(obj.DblMbr.XMax, (obj.DblMbr.YMax + obj.DblMbr.YMin) / 2)
                Dim ldis As Double = OrderClass.CalcDistance(limebjPt1, limeobjPt2)
                Dim limebjPt3 As New PointDouble((obj.DblMbr.XMax + obj.DblMbr.XMin) / 2, obj.DblMbr.YMin)
                Dim limeobjPt4 As New PointDouble((obj.DblMbr.XMax + obj.DblMbr.XMin) / 2, obj.DblMbr.YMax)
                Dim ldis2 As Double = OrderClass.CalcDistance(limebjPt3, limeobjPt4)
                If ldis > ldis2 Then
                    p_Obj.LineObj = LayerObjectClass.ConstructGraphy(limebjPt1, limeobjPt2)
                Else
                    p_Obj.LineObj = LayerObjectClass.ConstructGraphy(limebjPt3, limeobjPt4)
                End If
                p_Obj.gscount = DirectCast(obj, UnionBlock).data.Count
            Else
                ' A single-child part uses its child's own begin and end points.
                Dim pt As New PointDouble
                Dim pt2 As New PointDouble
                DirectCast(DirectCast(obj, UnionBlock).data(1), GraphicsBlock).GetBegEndPoint(pt, pt2)
                p_Obj.Obj = obj
                p_Obj.LineObj = LayerObjectClass.ConstructGraphy(pt, pt2)
                p_Obj.gscount = DirectCast(obj, UnionBlock).data.Count
            End If
            SameLineCol.Add(p_Obj)
        Next
        OrderSameLine = Nothing
        fzSameAngleObjs(SameLineCol, OrderSameLine)
    End Sub
    ''' <summary>
    '''  线对象排序
    ''' </summary>
    ''' <param name="OrderSameLine"></param>
    ''' <param name="IndexOrderCol"></param>
    ''' <remarks></remarks>
    Public Sub OrderLine(ByVal objList As List(Of GraphyTableClass), ByRef OrderSameLine As Collection, ByRef IndexOrderCol As Collection)
        ' Orders the representative lines, then records for each line i which other lines j cross
        ' it and where. IndexOrderCol maps i to a Collection of gxTable keyed by j, with gx -1
        ' near pt1, 1 near pt2 and 0 in the middle. Lines that cross nothing get no entry.
        OrderSameLine = Nothing
        GetOrderLine(objList, OrderSameLine)
        If OrderSameLine Is Nothing Then Exit Sub
        IndexOrderCol = New Collection()
        Dim p_Count As Integer = OrderSameLine.Count
        For i = 1 To p_Count
            Dim lk As gjObjInfo = DirectCast(OrderSameLine(i), gjObjInfo)
            lk.OrderId = i
            Dim obj As GraphicsBlock = lk.LineObj
            Dim lcol As New Collection
            Dim pt1 As New PointDouble
            Dim pt2 As New PointDouble
            obj.GetBegEndPoint(pt1, pt2)
            ' The -1 and 1 labels below refer to pt1 and pt2 as they stand after this call.
            ComponentMath.OrderLine(pt1, pt2)
            For j = 1 To p_Count
                If i = j Then Continue For
                Dim lk2 As gjObjInfo = DirectCast(OrderSameLine(j), gjObjInfo)
                Dim obj2 As GraphicsBlock = lk2.LineObj
                Dim rep_Pt As New PointDouble
                ' Pairs with no crossing point are skipped, so only crossing lines enter the
                ' table.
                If GetTowGraphyCpt(obj, obj2, rep_Pt) = False Then Continue For
                ' lpt is the crossing referred onto line i; its distances to both ends and to the
                ' midpoint lpt2 decide the label.
                Dim lpt = ComponentMath.NormalLineInterSect(rep_Pt, pt1, pt2)
                Dim lpt2 As New PointDouble((pt1.X + pt2.X) / 2, (pt1.Y + pt2.Y) / 2)
                Dim ldis1 As Double = OrderClass.CalcDistance(pt1, lpt)
                Dim ldis2 As Double = OrderClass.CalcDistance(pt2, lpt)
                Dim ldis As Double = OrderClass.CalcDistance(lpt, lpt2)
                If IndexOrderCol.Contains(i.ToString) Then
                    lcol = IndexOrderCol(i.ToString)
                Else
                    lcol = New Collection()
                    IndexOrderCol.Add(lcol, i.ToString)
                End If
                Dim gtb As New gxTable()
                ' The end nearer to lpt wins unless the midpoint is nearer still, which splits the
                ' line into quarters. On a line from x 0 to 100, lpt at 10 gives ldis1 10 and ldis
                ' 40, so -1. At 30 it gives ldis1 30 and ldis 20, so 0. Exactly 25 gives -1
                ' because the test is strict, and the exact midpoint takes the pt2 branch and gets
                ' 0.
                If ldis1 < ldis2 Then
                    If ldis1 > ldis Then
                        gtb.gx = 0
                    Else
                        gtb.gx = -1
                    End If

                Else
                    If ldis2 > ldis Then
                        gtb.gx = 0
                    Else
                        gtb.gx = 1
                    End If
                End If
                gtb.orderId = j
                lcol.Add(gtb, j.ToString)
            Next
        Next
    End Sub
    ''' <summary>
    ''' 相同角度的位置排序
    ''' </summary>
    ''' <param name="objcol"></param>
    ''' <param name="orderSameLine">排序好的collection </param>
    ''' <remarks></remarks>
    Private Sub fzSameAngleObjs(ByVal objcol As Collection, ByRef orderSameLine As Collection)
        ' Groups lines by an integer angle key, orders the groups by ascending key, and passes
        ' them through FZSameLine and OrderSameLineObjs to get the final flat order. A polyline's
        ' angle is rounded by CInt, and values of 180 or more are reduced mod 180, so 270 becomes
        ' 90. An arc gets 400 plus 360 minus its end angle, e.g. 670 for end angle 90. An ellipse
        ' gets 400, and any other type stays at 0.
        If objcol Is Nothing Then Exit Sub
        Dim angleValue() As Integer = Nothing
        Dim SameAngleTable As New Collection
        For i = 1 To objcol.Count
            Dim gjinfo As gjObjInfo = DirectCast(objcol(i), gjObjInfo)
            Dim p_angle As Integer = 0
            Dim pobj = gjinfo.LineObj
            If TypeOf pobj Is PolyLineBlock Then
                Dim ApArcPt1 As PointDouble
                Dim ApArcPt2 As PointDouble
                pobj.GetBegEndPoint(ApArcPt1, ApArcPt2)
                p_angle = CInt(ComponentMath.GetLineAngle(ApArcPt1, ApArcPt2))
                If p_angle >= 180 Then
                    p_angle = p_angle Mod 180
                End If
            ElseIf TypeOf pobj Is ArcBlock Then   ''aArc
                Dim gv = CInt(360 - DirectCast(pobj, ArcBlock).EndAng)
                p_angle = 400 + gv
            ElseIf TypeOf pobj Is EllipseBlock Then
                p_angle = 400
            End If
            ' SameAngleTable maps each key string to its lines; angleValue lists each distinct key
            ' once, in first-seen order, and grows one slot at a time.
            Dim sameCol As Collection = Nothing
            If SameAngleTable.Contains(CStr(p_angle)) Then
                sameCol = SameAngleTable(CStr(p_angle))
            Else
                If angleValue Is Nothing Then
                    ReDim angleValue(0)
                Else
                    ReDim Preserve angleValue(angleValue.Length)
                End If
                angleValue(angleValue.Length - 1) = p_angle
                sameCol = New Collection
                SameAngleTable.Add(sameCol, CStr(p_angle))
            End If
            sameCol.Add(gjinfo)
        Next
        ' Ascending keys set the order in which angle groups reach FZSameLine, so keys of 400 and
        ' up follow all polylines. With empty input, angleValue stays Nothing and the result is an
        ' empty Collection.
        OrderAngle(angleValue)
        Dim sameAngleCol As New Collection
        If angleValue IsNot Nothing Then
            For Each angle As Integer In angleValue
                Dim tempcol As Collection = SameAngleTable(angle.ToString)
                sameAngleCol.Add(tempcol)
            Next
        End If
        Dim sameLineCol As Collection = Nothing
        FZSameLine(sameAngleCol, sameLineCol)
        OrderSameLineObjs(sameLineCol, orderSameLine)
    End Sub
    ''' <summary>
    ''' 相同角度的位置排序
    ''' </summary>
    ''' <param name="sameAngleCol"></param>
    ''' <param name="sameLineCol">排序好的collection </param>
    ''' <remarks></remarks>
    Private Sub FZSameLine(ByVal sameAngleCol As Collection, ByRef sameLineCol As Collection)
        ' Within each angle group, splits the lines into sets lying on one straight line, orders
        ' those sets across the line direction, and appends each set to sameLineCol as a
        ' Collection of gjObjInfo. A line joins the first stored representative on which
        ' ComponentMath.IsOnLine accepts both of its endpoints. Otherwise it becomes a new
        ' representative, whose array index is also its lineGroupCol key.
        If sameAngleCol Is Nothing Then Exit Sub
        sameLineCol = New Collection
        Dim lc As Integer = sameAngleCol.Count
        For i As Integer = 1 To lc
            Dim lshapeObj As LineShape() = Nothing
            Dim lineGroupCol As New Collection
            Dim tempCol As Collection = sameAngleCol(i)
            Dim tc As Integer = tempCol.Count
            For j As Integer = 1 To tc
                Dim obj = DirectCast(tempCol(j), gjObjInfo)
                Dim cx_pt1 As New PointDouble
                Dim cx_pt2 As New PointDouble
                obj.LineObj.GetBegEndPoint(cx_pt1, cx_pt2)
                If lshapeObj Is Nothing Then
                    ReDim lshapeObj(0)
                    Dim lSp As New LineShape
                    lSp.Pt1 = cx_pt1
                    lSp.pt2 = cx_pt2
                    lshapeObj(0) = lSp
                    Dim ccol As New Collection
                    ccol.Add(obj)
                    lineGroupCol.Add(ccol, CStr(lshapeObj.Length - 1))
                Else
                    Dim ic As Integer = 0
                    Dim c2 As Integer = lshapeObj.Length - 1
                    For ic = 0 To c2
                        Dim cx_p1 = lshapeObj(ic).Pt1
                        Dim cx_p2 = lshapeObj(ic).pt2
                        If ComponentMath.IsOnLine(cx_pt1, cx_p1, cx_p2) = True AndAlso ComponentMath.IsOnLine(cx_pt2, cx_p1, cx_p2) = True Then  '相同直线
                            Dim ccol As Collection = lineGroupCol(CStr(ic))
                            ccol.Add(obj)
                            Exit For
                        End If
                    Next
                    ' Without an Exit For, the loop leaves ic at lshapeObj.Length, meaning no
                    ' representative matched.
                    If ic >= lshapeObj.Length Then
                        ReDim Preserve lshapeObj(lshapeObj.Length)
                        Dim nls As New LineShape
                        nls.Pt1 = cx_pt1
                        nls.pt2 = cx_pt2
                        lshapeObj(lshapeObj.Length - 1) = nls
                        Dim ccol As New Collection
                        ccol.Add(obj)
                        lineGroupCol.Add(ccol, CStr(lshapeObj.Length - 1))
                    End If
                End If
            Next
            If lineGroupCol.Count = 0 Then
                Exit Sub
            End If
            Dim lpsA As PointDouble() = Nothing
            Dim intA As Integer() = Nothing
            ' If the first representative is near vertical (its X ends within 2 units), every
            ' representative is intersected with a horizontal reference line through that
            ' representative's Pt1. Otherwise a vertical reference line is used. The 1000 offset
            ' only fixes the reference line's direction.
            If Math.Abs(lshapeObj(0).Pt1.X - lshapeObj(0).pt2.X) < 2 Then
                Dim bPt = lshapeObj(0).Pt1
                Dim bPt2 As New PointDouble(lshapeObj(0).Pt1.X + 1000, lshapeObj(0).Pt1.Y)
                For ix As Integer = 0 To lshapeObj.Length - 1
                    Dim pt = ComponentMath.GetTowLineIntersecPt(lshapeObj(ix).Pt1, lshapeObj(ix).pt2, bPt, bPt2)
                    If lpsA Is Nothing Then
                        ReDim lpsA(0)
                        ReDim intA(0)
                    Else
                        ReDim Preserve lpsA(lpsA.Length)
                        ReDim Preserve intA(intA.Length)
                    End If
                    lpsA(lpsA.Length - 1) = pt
                    intA(intA.Length - 1) = ix
                Next
            Else
                Dim bPt = lshapeObj(0).Pt1
                Dim bPt2 As New PointDouble(lshapeObj(0).Pt1.X, lshapeObj(0).Pt1.Y + 1000)
                For ix As Integer = 0 To lshapeObj.Length - 1
                    Dim pt = ComponentMath.GetTowLineIntersecPt(lshapeObj(ix).Pt1, lshapeObj(ix).pt2, bPt, bPt2)
                    If lpsA Is Nothing Then
                        ReDim lpsA(0)
                        ReDim intA(0)
                    Else
                        ReDim Preserve lpsA(lpsA.Length)
                        ReDim Preserve intA(intA.Length)
                    End If
                    lpsA(lpsA.Length - 1) = pt
                    intA(intA.Length - 1) = ix
                Next
            End If
            ''对相交点进行排序
            Orderps(lpsA, intA)
            ' Orderps sorted the crossing points and indices together, so intA lists
            ' representatives in position order. Example: horizontal sets at y 50 and y 0 meet the
            ' vertical reference at the same X, so they are sorted by Y and the y 0 set comes
            ' first.
            For Each ids As Integer In intA
                Dim cols As Collection = lineGroupCol(CStr(ids))
                sameLineCol.Add(cols)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Orders the parts inside each same-line set by the midpoint of the original block obj.Obj,
    ''' not LineObj. It then appends them to orderLineObjCol, numbering OrderId from 1 across all
    ''' sets, so the final order is angle key, then set position, then position along the line.
    ''' </summary>
    Private Sub OrderSameLineObjs(ByVal sameLineCol As Collection, ByRef orderLineObjCol As Collection)
        If sameLineCol Is Nothing Then Exit Sub
        ''同一直线上的对象
        orderLineObjCol = New Collection
        Dim lc As Integer = sameLineCol.Count
        For i As Integer = 1 To lc
            Dim lpsA As PointDouble() = Nothing
            Dim intA As Integer() = Nothing
            Dim cols As Collection = sameLineCol(i)
            Dim col As Integer = cols.Count
            For j As Integer = 1 To col
                Dim obj As gjObjInfo = DirectCast(cols(j), gjObjInfo)
                Dim ApArcPt1 As PointDouble
                Dim ApArcPt2 As PointDouble
                ''找线对象的中点
                obj.Obj.GetBegEndPoint(ApArcPt1, ApArcPt2)
                Dim MiddlePt As New PointDouble((ApArcPt1.X + ApArcPt2.X) / 2, (ApArcPt1.Y + ApArcPt2.Y) / 2)
                If lpsA Is Nothing Then
                    ReDim lpsA(0)
                    ReDim intA(0)
                Else
                    ReDim Preserve lpsA(lpsA.Length)
                    ReDim Preserve intA(intA.Length)
                End If
                lpsA(lpsA.Length - 1) = MiddlePt
                ' intA keeps 1-based positions in cols so the sorted order can be read back from
                ' the Collection.
                intA(intA.Length - 1) = j
            Next
            Orderps(lpsA, intA)
            For ix As Integer = 0 To intA.Length - 1
                Dim abcdd = intA(ix)
                Dim aobj As gjObjInfo = DirectCast(cols(intA(ix)), gjObjInfo)
                aobj.OrderId = orderLineObjCol.Count + 1
                orderLineObjCol.Add(aobj)
            Next

        Next
    End Sub
    ''对角度进行排序
    Private Sub OrderAngle(ByRef Angles As Integer())
        ' Sorts the distinct angle keys ascending in place by swapping any later smaller value
        ' into slot i; a single key is left as it is.
        If Angles Is Nothing Then Exit Sub
        Dim lc As Integer = Angles.Length - 2
        ''选择排序法
        For i As Integer = 0 To lc
            For ix As Integer = i + 1 To Angles.Length - 1
                If Angles(i) > Angles(ix) Then
                    Dim ltemp As Integer = Angles(i)
                    Angles(i) = Angles(ix)
                    Angles(ix) = ltemp
                Else
                    Continue For
                End If
            Next
        Next

    End Sub

    ''对点进行排序
    Private Sub Orderps(ByRef ps As PointDouble(), ByRef fids As Integer())
        ' Sorts points ascending and applies every swap to fids too, so both arrays must have the
        ' same length and stay paired. The axis comes from the first two points only: if their X
        ' values differ by less than 2 the sort is by Y, otherwise by X. Example: (5,0), (6,30),
        ' (40,10) sort by Y to (5,0), (40,10), (6,30). Fewer than two points are left unchanged.
        If ps Is Nothing Then Exit Sub
        If ps.Length < 2 Then Exit Sub
        If Math.Abs(ps(0).X - ps(1).X) < 2 Then
            Dim lc As Integer = ps.Length - 2
            ''选择排序法
            For i As Integer = 0 To lc
                For ix As Integer = i + 1 To ps.Length - 1
                    If ps(i).Y > ps(ix).Y Then
                        Dim ltemp As PointDouble = ps(i)
                        ps(i) = ps(ix)
                        ps(ix) = ltemp
                        Dim itemp As Integer = fids(i)
                        fids(i) = fids(ix)
                        fids(ix) = itemp
                    Else
                        Continue For
                    End If
                Next
            Next
        Else
            Dim lc As Integer = ps.Length - 2
            ''选择排序法
            For i As Integer = 0 To lc
                For ix As Integer = i + 1 To ps.Length - 1
                    If ps(i).X > ps(ix).X Then
                        Dim ltemp As PointDouble = ps(i)
                        ps(i) = ps(ix)
                        ps(ix) = ltemp
                        Dim itemp As Integer = fids(i)
                        fids(i) = fids(ix)
                        fids(ix) = itemp
                    Else
                        Continue For
                    End If
                Next
            Next
        End If
    End Sub
End Class
