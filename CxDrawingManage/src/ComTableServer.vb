' Reads a table drawn in CAD as polylines and text, and turns it into a grid of cells. The
' constructor builds closed regions from the lines with CreateUnionByObj and CreateUnion, then
' drops the outer frame with ClearMaxClose. GetAllTextCells pairs each region with the texts whose
' centres fall inside it, joining them in reading order with OrderTexts. OrderCells then splits
' merged cells along the table's grid lines, numbers rows and columns through DoTable and
' CheckOrderValues, and sets XMaxColumnCount and YMaxColumnCount. Both the regions and the text
' list are used up as they are matched, so the constructor must run before GetAllTextCells.
Imports GraphicsMathLib
Imports CadLib
Public Class ComTableServer

    ''' <summary>
    ''' Holds the same List object the caller passed in. GetSpanCell removes each text it places, so
    ''' the caller's list shrinks too, and the texts left over are those that lie inside no region.
    ''' </summary>
    Private mlistT As New List(Of TextObjectBlock)
    Private mkeyList As New List(Of TextObjectBlock)

    Private mCellList As New List(Of Cell)
    Private mKeyCellList As New List(Of Cell)

    ''' <summary>
    ''' Written only by DoTable: the number of gaps between the merged vertical grid lines, which is
    ''' the column count. YMaxColumnCount is the row count, found the same way from the horizontal
    ''' lines.
    ''' </summary>
    Public XMaxColumnCount As Integer = 0
    Public YMaxColumnCount As Integer = 0


    ''' <summary>
    ''' Closed regions that have not yet taken a text. GetSpanCell removes each region it pairs, so
    ''' a second GetAllTextCells call only sees regions that got no text the first time.
    ''' </summary>
    Private mUnionCol As New Collection

    Public Sub New(ByVal listL As List(Of CadLib.PolyLineBlock), ByVal ListText As List(Of CadLib.TextObjectBlock))

        mlistT = ListText
        ' The regions are built once here, and every later step works on this collection.
        mUnionCol = UnionBlockCol(listL)

    End Sub

    ''' <summary>
    ''' 获取封闭区域集合
    ''' </summary>
    ''' <param name="listL"></param>
    ''' <remarks></remarks>
    Private Function UnionBlockCol(ByVal listL As List(Of CadLib.PolyLineBlock)) As Collection
        ' Copies the polylines into a GraphicsBlock array, the type CreateUnionByObj takes. An
        ' empty listL gives a zero-length array.
        Dim objs(listL.Count - 1) As GraphicsBlock
        For i = 0 To listL.Count - 1
            objs(i) = listL(i)
        Next

        UnionBlockCol = CreateUnionByObj(objs, False)

        ' CreateUnionByObj returns Nothing when no closed loop is found, and ClearMaxClose exits
        ' early in that case.
        ClearMaxClose(UnionBlockCol)

    End Function

    ''' <summary>
    ''' Finds the region with the largest XMax, the largest YMax, the smallest XMin and the smallest
    ''' YMin. It removes a region only when one region holds all four records, that is, when its box
    ''' encloses every other region's box.
    ''' </summary>
    Private Sub ClearMaxClose(ByRef mUnionCol As Collection)
        If mUnionCol Is Nothing Then Exit Sub

        Dim maxXMax = Double.MinValue '获取外包框最大区域集合
        Dim maxXMaxIndex = 0
        Dim maxYMax = Double.MinValue
        Dim maxYMaxIndex = 0
        Dim maxXMin = Double.MaxValue
        Dim maxXMinIndex = 0
        Dim maxYMin = Double.MaxValue
        Dim maxYMinIndex = 0

        ' The comparisons are strict, so on a tie the earlier index wins. If a cell that touches
        ' the frame's edge comes before the frame, the four indices differ and nothing is removed.
        For i = 1 To mUnionCol.Count
            Dim tempCol As UnionBlock = mUnionCol(i)
            If tempCol.DblMbr.XMax > maxXMax Then
                maxXMax = tempCol.DblMbr.XMax
                maxXMaxIndex = i
            End If

            If tempCol.DblMbr.YMax > maxYMax Then
                maxYMax = tempCol.DblMbr.YMax
                maxYMaxIndex = i
            End If

            If tempCol.DblMbr.XMin < maxXMin Then
                maxXMin = tempCol.DblMbr.XMin
                maxXMinIndex = i
            End If

            If tempCol.DblMbr.YMin < maxYMin Then
                maxYMin = tempCol.DblMbr.YMin
                maxYMinIndex = i
            End If

        Next
        If Not mUnionCol Is Nothing AndAlso mUnionCol.Count > 0 Then
            ' Example: a frame spanning 0..100 by 0..50 with cells inside it holds all four
            ' records, so the frame is removed and only the cells stay.
            If maxXMaxIndex = maxXMinIndex AndAlso maxYMaxIndex = maxYMinIndex AndAlso maxXMinIndex = maxYMinIndex Then
                ' Collection indices start at 1, which matches the loop above.
                mUnionCol.Remove(maxXMaxIndex)
            End If
        End If
    End Sub


    ''' <summary>
    ''' 获取所有表格
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetAllTextCells() As List(Of Cell)
        ' The result starts empty and stays empty when there are no regions.
        GetAllTextCells = New List(Of Cell)
        GetSpanCell(mlistT, mUnionCol, GetAllTextCells)
    End Function


    ''' <summary>
    ''' 获取封闭区域和文字的交点
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetSpanCell(ByVal listT As List(Of TextObjectBlock), ByRef col As Collection, ByRef listCell As List(Of Cell))
        ' Phase one gives each region at most one seed text: the first text found inside it. Phase
        ' two then adds the remaining texts to the regions that already have a seed.
        If col Is Nothing OrElse col.Count = 0 Then Exit Sub
        Dim index = 0
        Do While index < listT.Count
            Dim tempT = listT(index)
            ' Each text is tested by the centre of its bounding box, so a text that sticks out
            ' past a cell border still lands in one cell.
            Dim tpt As New PointDouble((tempT.DblMbr.XMin + tempT.DblMbr.XMax) / 2, (tempT.DblMbr.YMin + tempT.DblMbr.YMax) / 2)
            Dim tIndex = 1
            Dim isFind = False
            Do While tIndex <= col.Count
                Dim tempU As UnionBlock = col(tIndex)
                ' The cheap box-overlap test runs first, so the costlier IsVisible check only runs
                ' on nearby regions.
                If Not OverlayClass.IsMbrOver(tempT.DblMbr, tempU.DblMbr) Then
                    tIndex = tIndex + 1
                    Continue Do
                End If
                Dim newCell As New Cell
                If LayerObjectClass.IsVisible(tempU, tpt) Then

                    newCell.Text = tempT.TextStr
                    newCell.Union = tempU
                    ReDim newCell.tObjs(0)
                    newCell.tObjs(0) = tempT
                    listCell.Add(newCell)
                    ' Removing the region stops a second text from starting another cell in it.
                    ' The text is removed and index is not advanced, because the next text shifts
                    ' into this slot.
                    col.Remove(tIndex)
                    listT.RemoveAt(index)
                    isFind = True
                    Exit Do

                Else

                    tIndex = tIndex + 1
                    Continue Do

                End If

            Loop

            ' Only a text with no region is skipped. It stays in listT for phase two.
            If Not isFind Then
                index = index + 1
                Continue Do
            End If

        Loop

        ' Phase two: any text whose centre lies inside a seeded cell is appended to that cell.
        ' Texts inside no seeded region end up in no cell.
        For i = 0 To listCell.Count - 1 '合并文字
            Dim tempC = listCell(i)
            Dim index2 = 0
            Do While index2 < listT.Count
                Dim tempT = listT(index2)
                Dim tpt As New PointDouble((tempT.DblMbr.XMin + tempT.DblMbr.XMax) / 2, (tempT.DblMbr.YMin + tempT.DblMbr.YMax) / 2)

                If LayerObjectClass.IsVisible(tempC.Union, tpt) Then


                    ' Grows the array by one slot, keeping the existing entries, so the new text
                    ' goes at the last index.
                    ReDim Preserve tempC.tObjs(tempC.tObjs.Length)
                    tempC.tObjs(tempC.tObjs.Length - 1) = tempT
                    listT.RemoveAt(index2)


                Else
                    index2 = index2 + 1
                    Continue Do
                End If
            Loop

            ' OrderTexts rebuilds Text only when the cell has two or more texts. A single-text
            ' cell keeps the seed string.
            OrderTexts(tempC.tObjs, tempC.Text)

            ' Writing tempC back keeps the changes whether Cell is a class or a structure.
            listCell(i) = tempC
        Next

    End Sub

    ''' <summary>
    ''' True when the two boxes share a horizontal band: mbr1's top or bottom lies strictly inside
    ''' mbr2, or mbr2 lies strictly inside mbr1, or mbr1's middle lies inside mbr2. Example: 0..10
    ''' against 5..15 is true by the first test. Identical ranges are true by the middle test. 0..10
    ''' against 10..20 is false, since the bounds only touch.
    ''' </summary>
    Private Function IsRowOver(ByVal mbr1 As MBRDoubleVar, ByVal mbr2 As MBRDoubleVar) As Boolean


        If mbr1.YMax < mbr2.YMax AndAlso mbr1.YMax > mbr2.YMin Then
            IsRowOver = True
        ElseIf mbr1.YMin < mbr2.YMax AndAlso mbr1.YMin > mbr2.YMin Then
            IsRowOver = True
        ElseIf mbr2.YMax < mbr1.YMax AndAlso mbr2.YMin > mbr1.YMin Then
            IsRowOver = True
        ElseIf (mbr1.YMin + mbr1.YMax) / 2 > mbr2.YMin AndAlso (mbr1.YMin + mbr1.YMax) / 2 < mbr2.YMax Then
            IsRowOver = True
        End If

        Return IsRowOver

    End Function

    ''' <summary>
    ''' Sorts the texts into reading order, top row first and left to right within a row, using a
    ''' selection pass. It then joins their strings into reT. An array of zero or one text leaves
    ''' reT untouched.
    ''' </summary>
    Private Sub OrderTexts(ByRef texts() As TextObjectBlock, Optional ByRef reT As String = Nothing)

        If texts.Length = 1 OrElse texts.Length = 0 Then Exit Sub

        For i = 0 To texts.Length - 1
            Dim T = texts(i)
            Dim index = -1
            For j = i + 1 To texts.Length - 1

                '行越界
                If IsRowOver(T.DblMbr, texts(j).DblMbr) Then

                    If T.X > texts(j).X Then
                        T = texts(j)
                        index = j
                    End If

                Else

                    If T.Y < texts(j).Y Then
                        T = texts(j)
                        index = j
                    End If

                End If
            Next

            ' When no later text beats position i, the array is left as it is.
            If index = -1 Then Continue For
            texts(index) = texts(i)
            texts(i) = T
        Next

        Dim str = ""
        For Each text As TextObjectBlock In texts
            str += text.TextStr
        Next

        reT = str
    End Sub

    ''' <summary>
    ''' 合并面域
    ''' </summary>
    ''' <param name="objs"></param>
    ''' <remarks></remarks>
    Public Function CreateUnionByObj(ByVal objs() As GraphicsBlock, Optional ByVal isMax As Boolean = False) As Collection
        ' Draws the objects into a CAD object, asks MXCloseClass for closed loops, and turns each
        ' loop into a region with CreateUnion. isMax selects GetMaxCloseArea instead of
        ' GetAllClose. It returns Nothing when no loop is found.
        Dim Girder As New MXGirderBreakClass


        Dim xMin = 0.0
        Dim yMin = 0.0
        Dim xMax = 0.0
        Dim yMax = 0.0
        ' The zoom window is sized to the extent of the objects before they are drawn.
        MXCadDrawClass.MXCadDrawClass.GetZoomWindow(objs, xMin, xMax, yMin, yMax)
        Dim mDraw As New MXCadDrawClass.MXCadDrawClass
        mDraw.SetZoomWindow(xMin, xMax, yMin, yMax)

        Girder.DrawObj(objs)

        Dim clos As New MXCloseClass(Girder.MxCadObj)

        Dim cols() As Collection = Nothing
        ' CalParam runs before either loop query.
        clos.CalParam()
        If isMax Then
            clos.GetMaxCloseArea(cols, Nothing)
        Else
            clos.GetAllClose(cols)
        End If


        If cols Is Nothing OrElse cols.Length = 0 Then Return Nothing

        CreateUnionByObj = New Collection
        For i = 0 To cols.Length - 1

            ' A loop with fewer than four point entries is skipped, so it never produces a region.
            If cols(i).Count < 4 Then Continue For
            CreateUnion(Girder.MxCadObj, cols(i), CreateUnionByObj)
        Next

    End Function


    ''' <summary>
    ''' Turns one loop of UserPoints into a shape. Each pair of neighbouring points becomes a line
    ''' segment or an arc, depending on the type of the graphic that the later point's fid refers
    ''' to.
    ''' </summary>
    Private Sub CreateUnion(ByVal mxCadObj As MXCadDrawClass.MXCadDrawClass, ByVal col As Collection, ByRef objcol As Collection)

        Dim tempID As Long
        Dim tempG As CadLib.GraphicsBlock = Nothing
        Dim plines() As PolyLineBlock = Nothing
        Dim arcs() As ArcBlock = Nothing
        ' The loop starts at 2 so that col(i - 1) is always the start point of the edge that ends
        ' at col(i).
        For i = 2 To col.Count

            tempID = CType(col(i), UserPoint).fid

            tempG = mxCadObj.GetGraphyByid(tempID)


            If TypeOf tempG Is PolyLineBlock Then

                ' For a polyline, only the piece between the two loop points is rebuilt. A Nothing
                ' result, such as a degenerate pair, is skipped.
                tempG = LayerObjectClass.ConstructGraphy(CType(col(i - 1), UserPoint).Pt, CType(col(i), UserPoint).Pt)
                If tempG Is Nothing Then Continue For

                If plines Is Nothing Then
                    ReDim plines(0)
                Else
                    ReDim Preserve plines(plines.Length)
                End If

                plines(plines.Length - 1) = tempG

            Else

                Dim ptS = CType(col(i - 1), UserPoint).Pt
                Dim ptE = CType(col(i), UserPoint).Pt

                ' An arc is rebuilt with its centre and radius taken from the bounding box of the
                ' source graphic, and with angles spanning just ptS to ptE.
                Dim orePt = ComponentMath.GetOriginPtByMbr(tempG.DblMbr)

                Dim r = ComponentMath.GetRadiusByMbr(tempG.DblMbr)

                Dim startA As Double = 0
                Dim endA As Double = 0
                LayerObjectClass.GetBegEndPtAngle(ptS, ptE, CType(tempG, ArcBlock), startA, endA)
                tempG = LayerObjectClass.ConstructGraphy(orePt, r, startA, endA)

                If arcs Is Nothing Then
                    ReDim arcs(0)
                Else
                    ReDim Preserve arcs(arcs.Length)
                End If

                arcs(arcs.Length - 1) = tempG

            End If

        Next

        ' A loop made only of arcs is stored as an EllipseBlock with the first arc's bounding box.
        ' When a loop has polylines, its arcs are not used.
        If plines Is Nothing And Not arcs Is Nothing Then
            Dim tempE As New EllipseBlock
            tempE.DblMbr = arcs(0).DblMbr

            objcol.Add(tempE)

            Exit Sub
        End If


        Dim tempGp As GraphicsBlock = Nothing
        Dim uoG = LayerObjectClass.ConstructGraphy(plines, Nothing)

        If uoG Is Nothing Then Exit Sub

        LayerObjectClass.UionObjToUnion(Nothing, uoG, tempGp)

        ' Only unions whose data collection has exactly four entries are kept. Any other shape is
        ' dropped.
        If Not CType(tempGp, UnionBlock).data.Count = 4 Then Exit Sub

        objcol.Add(tempGp)

    End Sub

    ''' <summary>
    ''' 组合线
    ''' </summary>
    ''' <param name="lines"></param>
    ''' <remarks></remarks>
    Private Sub ZuHeLines(ByRef lines() As PolyLineBlock)

        ' Joins line segments that lie on the same line and touch end to end. Example:
        ' (0,0)-(10,0) and (10,0)-(20,0) become (0,0)-(20,0). An array that is Nothing or has one
        ' line is left as it is.
        If lines Is Nothing OrElse lines.Length <= 1 Then Exit Sub

        Dim tempList As New List(Of PolyLineBlock)

        '排序
        For Each line In lines
            ' Endpoints are ordered first, so a join only needs the end-to-start and start-to-end
            ' checks below.
            ComponentMath.OrderLine(line.ps(0), line.ps(1))
            tempList.Add(line)
        Next

        Dim i = 0
        Do While i < tempList.Count
            Dim pts() = tempList(i).ps
            Dim j = i + 1
            Do While j < tempList.Count
                Dim pts2() = tempList(j).ps
                '没找到在同一条线上的线
                If Not IsOnTheSameLine(pts(0), pts(1), pts2(0), pts2(1)) Then
                    j = j + 1
                    Continue Do
                End If

                '合并端点
                If ComponentMath.IsSamePoint(pts(1), pts2(0)) Then
                    pts(1) = pts2(1)
                    tempList(j).ps = pts
                    tempList.RemoveAt(j)
                    ' After a merge, j goes back to i + 1, because the longer segment may now meet
                    ' a line that was skipped earlier.
                    j = i + 1

                ElseIf ComponentMath.IsSamePoint(pts(0), pts2(1)) Then
                    pts(0) = pts2(0)
                    tempList(j).ps = pts
                    tempList.RemoveAt(j)
                    j = i + 1
                Else
                    j = j + 1
                End If


            Loop

            i = i + 1

        Loop


        ' lines is replaced by a new array holding only the surviving segments.
        lines = Nothing
        ReDim lines(tempList.Count - 1)
        For i = 0 To tempList.Count - 1

            lines(i) = tempList(i)

        Next


    End Sub

    ''' <summary>
    ''' 四条线是否在一条线上
    ''' </summary>
    ''' <param name="pt0"></param>
    ''' <param name="pt1"></param>
    ''' <param name="linept0"></param>
    ''' <param name="linept1"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsOnTheSameLine(ByVal pt0 As PointDouble, ByVal pt1 As PointDouble, ByVal linept0 As PointDouble, ByVal linept1 As PointDouble) As Boolean

        ' Collinear means the two lines are parallel and linept0 lies within 2 units of the line
        ' through pt0 and pt1. Return Nothing in a Boolean function gives False.
        If ComponentMath.IsParallel(pt0, pt1, linept0, linept1) Then

            Dim dis = ComponentMath.GetPtToLine(pt0, pt1, linept0)

            If dis <= 2 Then
                Return True
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If


    End Function

    ''' <summary>
    ''' 排序所有Cell
    ''' </summary>
    ''' <param name="list"></param>
    ''' <remarks></remarks>
    Public Sub OrderCells(ByVal list As List(Of Cell))

        Dim Xtable As Collection = Nothing
        Dim Ytable As Collection = Nothing
        If list Is Nothing Then Exit Sub
        ' DoTable works on a copy and may replace it with a new list. The caller's list is then
        ' cleared and refilled, so the caller sees the split cells in the same object.
        Dim cells As New List(Of Cell)(list)
        DoTable(cells, Xtable, Ytable)
        list.Clear()
        list.AddRange(cells)

    End Sub

    ''' <summary>
    ''' 获取每个Cell的行列号
    ''' </summary>
    ''' <param name="listCells">Cell集合</param>
    ''' <param name="Xtable">X行列集合</param>
    ''' <param name="Ytable">Y行列集合</param>
    ''' <remarks></remarks>
    Private Sub DoTable(ByRef listCells As List(Of Cell), ByRef Xtable As Collection, ByRef Ytable As Collection)
        ' With no cells, both tables are Nothing and the column counts are not changed.
        If listCells Is Nothing OrElse listCells.Count = 0 Then
            Xtable = Nothing
            Ytable = Nothing
            Exit Sub
        End If
        Dim startRowIndex = 1
        Dim XOrderValues() As Double = Nothing
        Dim YOrderValues() As Double = Nothing
        Dim colX As New Collection  '不可重复值
        Dim colY As New Collection  '不可重复值
        '获取不重复值
        For index = 0 To listCells.Count - 1
            Dim tempCell = listCells(index)
            Dim tX = ComponentMath.CTDbl(tempCell.Union.DblMbr.XMax, 1)
            Dim tY = ComponentMath.CTDbl(tempCell.Union.DblMbr.YMax, 1)
            If colX.Contains(tX) = False Then
                colX.Add(tX, tX)
                If XOrderValues Is Nothing Then
                    ReDim XOrderValues(0)
                Else
                    ReDim Preserve XOrderValues(XOrderValues.Length)
                End If
                XOrderValues(XOrderValues.Length - 1) = tX
            End If

            If colY.Contains(tY) = False Then
                colY.Add(tY, tY)
                If YOrderValues Is Nothing Then
                    ReDim YOrderValues(0)
                Else
                    ReDim Preserve YOrderValues(YOrderValues.Length)
                End If
                YOrderValues(YOrderValues.Length - 1) = tY
            End If
        Next

        ' The XMin and YMin edges are added after the XMax and YMax edges, so the arrays hold
        ' every distinct edge of every cell.
        For index = 0 To listCells.Count - 1

            Dim tempCell = listCells(index)
            Dim tX = ComponentMath.CTDbl(tempCell.Union.DblMbr.XMin, 1)
            Dim tY = ComponentMath.CTDbl(tempCell.Union.DblMbr.YMin, 1)
            If colX.Contains(tX) = False Then
                colX.Add(tX, tX)
                If XOrderValues Is Nothing Then
                    ReDim XOrderValues(0)
                Else
                    ReDim Preserve XOrderValues(XOrderValues.Length)
                End If
                XOrderValues(XOrderValues.Length - 1) = tX
            End If

            If colY.Contains(tY) = False Then
                colY.Add(tY, tY)
                If YOrderValues Is Nothing Then
                    ReDim YOrderValues(0)
                Else
                    ReDim Preserve YOrderValues(YOrderValues.Length)
                End If
                YOrderValues(YOrderValues.Length - 1) = tY
            End If
        Next


        '不重复值 排序
        For i = 0 To XOrderValues.Length - 2
            Dim index = i + 1
            For j = index To XOrderValues.Length - 1
                If XOrderValues(i) > XOrderValues(j) Then
                    Dim t = XOrderValues(i)
                    XOrderValues(i) = XOrderValues(j)
                    XOrderValues(j) = t

                End If
            Next
        Next

        ' The X values were sorted ascending above. The Y values are sorted descending, so index 0
        ' is the top line and row 1 is the top row.
        For i = 0 To YOrderValues.Length - 2
            Dim index = i + 1
            For j = index To YOrderValues.Length - 1
                If YOrderValues(i) < YOrderValues(j) Then
                    Dim t = YOrderValues(i)
                    YOrderValues(i) = YOrderValues(j)
                    YOrderValues(j) = t

                End If
            Next
        Next

        ' Merging lines closer than 10 units keeps nearly equal edges of neighbouring cells from
        ' creating thin extra columns or rows.
        CheckOrderValues(XOrderValues)

        CheckOrderValues(YOrderValues)

        '求重复值 中心线
        Dim deviation = 10

        '分开在不同的列
        Dim orderByX As New List(Of Cell)
        ' Splits each cell into one piece per column it spans. Example: with grid X values
        ' [0,100,200], a cell spanning 0..200 matches XMax at j=2 and XMin at t=0, giving the
        ' pieces 0..100 and 100..200. A cell whose edges match no grid value within 10 gives no
        ' piece.
        For i = 0 To listCells.Count - 1
            Dim tempC = listCells(i)
            For j = 0 To XOrderValues.Length - 1
                If Math.Abs(tempC.Union.DblMbr.XMax - XOrderValues(j)) < deviation Then
                    Dim isFind = False
                    For t = j - 1 To 0 Step -1
                        If Math.Abs(tempC.Union.DblMbr.XMin - XOrderValues(t)) < deviation Then
                            For k = t To j - 1

                                Dim newTempC As New Cell
                                newTempC.Text = tempC.Text
                                ' All pieces of one cell share the same tObjs array and Text.
                                newTempC.tObjs = tempC.tObjs
                                newTempC.Union = New UnionBlock
                                newTempC.Union.DblMbr.YMax = tempC.Union.DblMbr.YMax
                                newTempC.Union.DblMbr.YMin = tempC.Union.DblMbr.YMin


                                newTempC.Union.DblMbr.XMin = XOrderValues(k)

                                newTempC.Union.DblMbr.XMax = XOrderValues(k + 1)
                                orderByX.Add(newTempC)

                            Next
                            isFind = True
                        End If
                    Next
                    If isFind Then Exit For

                Else
                    Continue For
                End If
            Next
        Next

        ' Splits the column pieces by row in the same way, with Y running downward. Example: with
        ' grid Y values [100,50,0], a piece spanning 0..100 matches YMin at j=2 and YMax at t=0,
        ' giving the pieces 50..100 and 0..50.
        Dim orderByY As New List(Of Cell)
        For i = 0 To orderByX.Count - 1
            Dim tempC = orderByX(i)
            For j = 0 To YOrderValues.Length - 1
                If Math.Abs(tempC.Union.DblMbr.YMin - YOrderValues(j)) < deviation Then
                    Dim isFind = False
                    For t = j - 1 To 0 Step -1
                        If Math.Abs(tempC.Union.DblMbr.YMax - YOrderValues(t)) < deviation Then
                            For k = t To j - 1

                                Dim newTempC As New Cell
                                newTempC.Text = tempC.Text
                                newTempC.tObjs = tempC.tObjs
                                newTempC.Union = New UnionBlock
                                newTempC.Union.DblMbr.XMax = tempC.Union.DblMbr.XMax
                                newTempC.Union.DblMbr.XMin = tempC.Union.DblMbr.XMin

                                newTempC.Union.DblMbr.YMin = YOrderValues(k + 1)
                                newTempC.Union.DblMbr.YMax = YOrderValues(k)

                                orderByY.Add(newTempC)

                            Next
                            isFind = True
                        End If
                    Next
                    If isFind Then Exit For

                Else
                    Continue For
                End If
            Next
        Next

        ' From here listCells refers to the new list of pieces, and it reaches the caller through
        ' ByRef.
        listCells = orderByY


        For i = 0 To listCells.Count - 1
            Dim tempC = listCells(i)
            For j = 0 To XOrderValues.Length - 1
                If Math.Abs(tempC.Union.DblMbr.XMin - XOrderValues(j)) < deviation Then
                    ' The column index is the 1-based position of the piece's XMin in
                    ' XOrderValues, and the row index is the 1-based position of its YMax in
                    ' YOrderValues.
                    tempC.ColumnIndex = j + 1
                    Exit For
                End If

            Next

            For j = 0 To YOrderValues.Length - 1
                If Math.Abs(tempC.Union.DblMbr.YMax - YOrderValues(j)) < deviation Then
                    tempC.RowIndex = j + 1
                    Exit For
                End If

            Next

        Next

        ' Xtable maps a row number to a Collection of pieces keyed by column number. When two
        ' pieces fall on the same row and column, only the first is kept.
        Xtable = New Collection

        For i = 0 To listCells.Count - 1
            Dim tempC = listCells(i)
            Dim tempCol As Collection = Nothing
            If Xtable.Contains(tempC.RowIndex.ToString) Then

                tempCol = Xtable(tempC.RowIndex.ToString)

            Else
                tempCol = New Collection
                Xtable.Add(tempCol, tempC.RowIndex.ToString)
            End If

            If tempCol.Contains(tempC.ColumnIndex.ToString) Then
                Continue For
            Else
                tempCol.Add(tempC, tempC.ColumnIndex.ToString)
            End If

        Next

        ' Ytable is the mirror of Xtable: it maps a column number to the pieces in that column,
        ' keyed by row number.
        Ytable = New Collection

        For i = 0 To listCells.Count - 1
            Dim tempC = listCells(i)
            Dim tempRow As Collection = Nothing
            If Ytable.Contains(tempC.ColumnIndex.ToString) Then
                tempRow = Ytable(tempC.ColumnIndex.ToString)

            Else
                tempRow = New Collection
                Ytable.Add(tempRow, tempC.ColumnIndex.ToString)
            End If

            If tempRow.Contains(tempC.RowIndex.ToString) Then
                Continue For
            Else
                tempRow.Add(tempC, tempC.RowIndex.ToString)
            End If

        Next

        ' N grid lines bound N - 1 columns or rows.
        XMaxColumnCount = XOrderValues.Length - 1
        YMaxColumnCount = YOrderValues.Length - 1

    End Sub

    ''' <summary>
    ''' 检查排序值 删除相隔较近的值
    ''' </summary>
    ''' <param name="Ordervalues"></param>
    ''' <remarks></remarks>
    Private Sub CheckOrderValues(ByRef Ordervalues() As Double)
        ' Keeps the first value of each run whose values lie less than 10 from the last kept
        ' value, and relies on the input being sorted. Example: [0, 4, 12, 100] becomes [0, 12,
        ' 100], since 4 is within 10 of 0 and 12 is not.
        If Ordervalues Is Nothing Then Exit Sub
        Dim newvalues() As Double = Nothing
        For i = 0 To Ordervalues.Length - 1
            If newvalues Is Nothing Then
                ReDim newvalues(0)
                newvalues(newvalues.Length - 1) = Ordervalues(i)
                Continue For
            End If
            If Math.Abs(newvalues(newvalues.Length - 1) - Ordervalues(i)) < 10 Then
                Continue For
            Else
                ReDim Preserve newvalues(newvalues.Length)
                newvalues(newvalues.Length - 1) = Ordervalues(i)
            End If
        Next
        Ordervalues = newvalues
    End Sub

End Class
