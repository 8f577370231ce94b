' Groups drawing objects into a grid of rows and columns by how their bounding boxes overlap, then
' hands them out one at a time, each with an area box stretched towards its nearest neighbours.
' OrderRowColumn runs first: it wraps each object, forms row groups by Y overlap and column groups
' by X overlap, numbers rows top to bottom and columns left to right, and buckets the objects into
' sub-collections keyed "row,col". GetNextAreaMbr then walks that keyed collection in row-major
' order from a stored cursor, removing each object it returns. The overlap tests share the band
' fields maxYmbr/minYmbr and maxXmbr/minXmbr, which callers seed before each test.
Imports CadLib

Public Class RowColumnOrderClass
    ''' <summary>
    ''' 初始化时，行数，列数赋值为0
    ''' </summary>
    ''' <remarks></remarks>
    Private RowCount As Integer = 0
    ''' <summary>
    ''' RowCount and ColumnCount are written through ByRef by OrderRowIndex and OrderColumIndex;
    ''' GetNextAreaMbr returns False while either is still zero.
    ''' </summary>
    Private ColumnCount As Integer = 0

    ''' <summary>
    '''  按顺序获取时当前行索引
    ''' </summary>
    ''' <remarks></remarks>
    Private curRowIndex As Integer = 1
    ''' <summary>
    ''' 按顺序获取时当前列索引
    ''' </summary>
    ''' <remarks></remarks>
    Private curColumnIndex As Integer = 1

    ''' <summary>
    ''' Reports the cursor of GetNextAreaMbr; after a True result it is the cell of the object just
    ''' returned. Nothing in this class resets the cursor, so each instance gives one pass.
    ''' </summary>
    Public Sub GetCurRowColumn(ByRef rowindex As Integer, ByRef columnindex As Integer)
        rowindex = curRowIndex
        columnindex = curColumnIndex
    End Sub
    ''' <summary>
    ''' 初始化行列信息
    ''' </summary>
    ''' <param name="ObjCol"></param>
    ''' <remarks></remarks>
    Private Sub InitRowColumnInfo(ByVal ObjCol As Collection, ByRef RowColumnCol As Collection)
        ' On empty or Nothing input RowColumnCol is left as the caller passed it; OrderRowColumn
        ' then replaces a Nothing with an empty collection.
        If ObjCol Is Nothing OrElse ObjCol.Count = 0 Then Exit Sub
        RowColumnCol = New Collection

        For i As Integer = 1 To ObjCol.Count
            Dim rcinfoObj As New RowColumInfo
            rcinfoObj.Obj = ObjCol(i)
            ' IdIndex is the 1-based input position; OrderRowIndex and OrderColumIndex use it to
            ' match each group's first member after sorting.
            rcinfoObj.IdIndex = i

            RowColumnCol.Add(rcinfoObj, i.ToString)

        Next
    End Sub

    ''' <summary>
    ''' 按顺序获取边界 
    ''' 边界有当前对象，及距离行最近的俩个对象之间的空白区域，列最近的俩个对象之间的空白区域
    ''' </summary>
    ''' <param name="rcInfoCol">缓冲区集合，获取一个便从当前集合中 移除</param>
    ''' <param name="mbr"></param>
    ''' <returns>如果没有下一个边界时，返回false</returns>
    ''' <remarks></remarks>
    Public Function GetNextAreaMbr(ByVal rcInfoCol As Collection, ByRef mbr As MBRDoubleVar, ByRef currcInfoObj As RowColumInfo) As Boolean
        ' Needs OrderRowColumn to have run, and rcInfoCol must be the "row,col"-keyed collection
        ' it produced. Collection is a reference type, so the removals below change the caller's
        ' collection even though it is passed ByVal.
        If RowCount = 0 OrElse ColumnCount = 0 Then Return False

        currcInfoObj = Nothing

        ' The scan resumes at the stored cursor, so a cell that still holds objects is visited
        ' again on the next call.
        For i As Integer = curRowIndex To RowCount
            curRowIndex = i
            Dim j As Integer = 0
            For j = curColumnIndex To ColumnCount
                curColumnIndex = j
                ' Takes the first object of the first occupied cell and removes it; an emptied
                ' cell is removed so later scans skip it.
                If rcInfoCol.Contains(i.ToString + "," + j.ToString) Then
                    Dim colobj As Collection = rcInfoCol.Item(i.ToString + "," + j.ToString)
                    currcInfoObj = colobj(1)
                    colobj.Remove(1)
                    If colobj.Count = 0 Then
                        rcInfoCol.Remove(curRowIndex.ToString + "," + curColumnIndex.ToString)
                    End If
                    Exit For
                End If
            Next
            ' If the inner loop ran to the end without Exit For, j is ColumnCount + 1, meaning
            ' this row had nothing and the column cursor restarts at 1 for the next row.
            If j <= ColumnCount Then
                Exit For
            End If
            curColumnIndex = 1
        Next
        If currcInfoObj Is Nothing Then Return False
        If curRowIndex > RowCount Then Return False

        Dim mbrbeforerowobj As RowColumInfo = Nothing
        Dim mbrbeforecolumnobj As RowColumInfo = Nothing
        ' When the same cell still holds another object, that object is the nearest neighbour: to
        ' the right if it shares the row band, otherwise below.
        If rcInfoCol.Contains(curRowIndex.ToString + "," + curColumnIndex.ToString) Then
            Dim colobj As Collection = rcInfoCol.Item(curRowIndex.ToString + "," + curColumnIndex.ToString)
            Dim obj As RowColumInfo = colobj(1)
            maxYmbr = currcInfoObj.Obj.DblMbr.YMax
            minYmbr = currcInfoObj.Obj.DblMbr.YMin
            If IsRowOver(currcInfoObj.Obj.DblMbr, obj.Obj.DblMbr) = True Then
                mbrbeforerowobj = colobj(1)
            Else
                mbrbeforecolumnobj = colobj(1)
            End If
        End If

        '查找上一个拥有行重合图元的图元，计算标注边界
        If mbrbeforerowobj Is Nothing Then
            ' Right neighbour: the first occupied cell found when scanning later columns left to
            ' right, each from the current row downwards. It does not need to overlap the current
            ' object.
            For i As Integer = curColumnIndex + 1 To ColumnCount
                For j As Integer = curRowIndex To RowCount
                    If curColumnIndex = ColumnCount Then Exit For
                    If rcInfoCol.Contains(j.ToString + "," + i.ToString) Then
                        Dim colobj As Collection = rcInfoCol.Item(j.ToString + "," + i.ToString)
                        mbrbeforerowobj = colobj(1)
                        Exit For
                    End If
                Next
                If mbrbeforerowobj IsNot Nothing Then
                    Exit For
                End If
            Next
        End If

        If mbrbeforecolumnobj Is Nothing Then
            ' Lower neighbour: the first occupied cell found when scanning later rows top to
            ' bottom, each from the current column rightwards.
            For i As Integer = curRowIndex + 1 To RowCount
                For j As Integer = curColumnIndex To ColumnCount
                    If curRowIndex = RowCount Then Exit For
                    If rcInfoCol.Contains(i.ToString + "," + j.ToString) Then
                        Dim colobj As Collection = rcInfoCol.Item(i.ToString + "," + j.ToString)
                        mbrbeforecolumnobj = colobj(1)
                        Exit For
                    End If
                Next
                If mbrbeforecolumnobj IsNot Nothing Then
                    Exit For
                End If
            Next
        End If

        ' The area starts as the object's own box. Only XMin, XMax and YMin are widened; YMax is
        ' kept.
        mbr = New MBRDoubleVar
        mbr.XMax = currcInfoObj.Obj.DblMbr.XMax
        mbr.XMin = currcInfoObj.Obj.DblMbr.XMin
        mbr.YMax = currcInfoObj.Obj.DblMbr.YMax
        mbr.YMin = currcInfoObj.Obj.DblMbr.YMin

        ' Example: box X 0..1000 with a right neighbour at XMin 3000 gives X -1990..3000. In a 1×1
        ' grid XMin moves a further 1500, to -3490.
        mbr.XMin -= 1990
        If RowCount = 1 AndAlso ColumnCount = 1 Then mbr.XMin -= 1500

        If mbrbeforerowobj Is Nothing Then
            mbr.XMax += 2500
        Else
            ' The right edge only moves when a gap exists; if the boxes touch or overlap, XMax
            ' stays at the object's own edge.
            If currcInfoObj.Obj.DblMbr.XMax < mbrbeforerowobj.Obj.DblMbr.XMin Then
                mbr.XMax = mbrbeforerowobj.Obj.DblMbr.XMin
            End If
        End If

        If mbrbeforecolumnobj Is Nothing Then
            '默认比最大扫描位置的元素再大10米
            mbr.YMin -= 10000
        Else
            ' Likewise the bottom edge drops to the lower neighbour's top only when a gap lies
            ' between them.
            If currcInfoObj.Obj.DblMbr.YMin > mbrbeforecolumnobj.Obj.DblMbr.YMax Then
                mbr.YMin = mbrbeforecolumnobj.Obj.DblMbr.YMax
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' 例子
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub OrderRowColumn(ByVal ObjCol As Collection, ByRef RowColumnCol As Collection)
        ' Order matters: rows and columns must both be numbered before SetRowColumnIndex re-keys
        ' the collection by "row,col".
        InitRowColumnInfo(ObjCol, RowColumnCol)
        If RowColumnCol Is Nothing Then RowColumnCol = New Collection
        OrderRowIndex(RowColumnCol, RowCount)
        OrderColumIndex(RowColumnCol, ColumnCount)
        SetRowColumnIndex(RowColumnCol)
    End Sub

    ''' <summary>
    ''' 设置行列
    ''' </summary>
    ''' <param name="RowColumnCol"></param>
    ''' <remarks></remarks>
    Private Sub SetRowColumnIndex(ByRef RowColumnCol As Collection)
        ' An object lies in one row group and one column group, so several objects can share a
        ' "row,col" key; each key maps to a sub-collection.
        Dim retrowcolumncol As New Collection
        Dim colobj As Collection
        For i As Integer = 1 To RowColumnCol.Count
            Dim obj As RowColumInfo = RowColumnCol(i)
            If retrowcolumncol.Contains(obj.RowIndex.ToString + "," + obj.ColumnIndex.ToString) Then
                colobj = retrowcolumncol.Item(obj.RowIndex.ToString + "," + obj.ColumnIndex.ToString)
            Else
                colobj = New Collection
                retrowcolumncol.Add(colobj, obj.RowIndex.ToString + "," + obj.ColumnIndex.ToString)
            End If
            colobj.Add(obj)
        Next

        ' The caller's collection is swapped for the keyed one, so afterwards it holds
        ' sub-collections rather than RowColumInfo items.
        RowColumnCol = retrowcolumncol
        OrderCol(RowColumnCol)
    End Sub

    ''' <summary>
    ''' 排序列下面的元素
    ''' </summary>
    ''' <param name="RowColumnCol"></param>
    ''' <remarks></remarks>
    Private Sub OrderCol(ByRef RowColumnCol As Collection)
        If RowColumnCol Is Nothing OrElse RowColumnCol.Count = 0 Then Exit Sub
        For i As Integer = 1 To RowColumnCol.Count
            Dim colobj As Collection = RowColumnCol(i)
            If colobj.Count > 1 Then
                Dim objs(colobj.Count - 1) As RowColumInfo
                For j As Integer = 1 To colobj.Count
                    objs(j - 1) = colobj(j)
                Next
                maxYmbr = objs(0).Obj.DblMbr.YMax
                minYmbr = objs(0).Obj.DblMbr.YMin
                ' The first two members decide the sort axis for the whole cell: if they share a
                ' row band the cell is ordered left to right, otherwise top to bottom.
                If IsRowOver(objs(0).Obj.DblMbr, objs(1).Obj.DblMbr) = True Then
                    OrderObjsX(objs)
                Else
                    OrderObjsY(objs)
                End If

                colobj.Clear()
                For j As Integer = 0 To objs.Length - 1
                    colobj.Add(objs(j))
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' 排序行的下标
    ''' </summary>
    ''' <param name="RowColumnCol"></param>
    ''' <remarks></remarks>
    Private Sub OrderRowIndex(ByRef RowColumnCol As Collection, ByRef rowCount As Integer)
        ' Each unassigned object seeds a row group; removeIndexCol marks objects already placed so
        ' each object lands in exactly one group.
        Dim TowRowCol As New Collection
        Dim removeIndexCol As New Collection


        For i As Integer = 1 To RowColumnCol.Count
            If removeIndexCol.Contains(i.ToString) Then Continue For
            removeIndexCol.Add(i, i.ToString)
            Dim colobj As New Collection
            colobj.Add(RowColumnCol(i))
            Dim retcolobj As New Collection
            ' The Y band starts as the seed's range and grows as IsRowOver accepts partly
            ' overlapping objects. This lets the fifth test in IsRowOver pick up objects lying
            ' wholly inside the widened band.
            maxYmbr = DirectCast(RowColumnCol(i), RowColumInfo).Obj.DblMbr.YMax
            minYmbr = DirectCast(RowColumnCol(i), RowColumInfo).Obj.DblMbr.YMin

            For j As Integer = 1 To RowColumnCol.Count
                ' On the last pass every unplaced object is checked again against the band, which
                ' may have grown since it was first skipped.
                If j = RowColumnCol.Count Then
                    For k As Integer = 1 To RowColumnCol.Count
                        If removeIndexCol.Contains(k.ToString) Then Continue For
                        If IsRowOver(DirectCast(RowColumnCol(i), RowColumInfo).Obj.DblMbr,
                                     DirectCast(RowColumnCol(k), RowColumInfo).Obj.DblMbr) = True Then
                            removeIndexCol.Add(k, k.ToString)
                            colobj.Add(RowColumnCol(k))
                        End If
                    Next
                End If
                If removeIndexCol.Contains(j.ToString) Then Continue For
                If IsRowOver(DirectCast(RowColumnCol(i), RowColumInfo).Obj.DblMbr, DirectCast(RowColumnCol(j), RowColumInfo).Obj.DblMbr) = True Then
                    removeIndexCol.Add(j, j.ToString)
                    colobj.Add(RowColumnCol(j))
                End If
            Next

            OrderColumn(colobj)

            ' Each group is already sorted by XMin, so its first member is its leftmost object.
            TowRowCol.Add(colobj)
        Next

        If TowRowCol.Count = 0 Then Exit Sub

        Dim RowObjs() As RowColumInfo = Nothing
        For i As Integer = 1 To TowRowCol.Count
            Dim alsocolobj As Collection = TowRowCol(i)
            If alsocolobj.Count = 0 Then Continue For
            If RowObjs Is Nothing Then
                ReDim RowObjs(0)
            Else
                ReDim Preserve RowObjs(RowObjs.Length)
            End If
            ' The first (leftmost) member of each group represents that group in the row ordering.
            RowObjs(RowObjs.Length - 1) = alsocolobj(1)
        Next

        ' OrderObjsY sorts by YMax descending, so row 1 is the highest group. rowCount is the
        ' number of groups; with no groups the earlier Exit Sub leaves it unchanged.
        OrderObjsY(RowObjs)
        If RowObjs Is Nothing Then
            rowCount = 0
        Else
            rowCount = RowObjs.Length
        End If
        For i As Integer = 0 To RowObjs.Length - 1
            For j As Integer = 1 To TowRowCol.Count
                Dim alsocolobj As Collection = TowRowCol(j)
                If alsocolobj.Count = 0 Then Continue For
                Dim rcobj As RowColumInfo = alsocolobj(1)
                ' A group is found again by its first member's IdIndex, and every member gets that
                ' 1-based row number.
                If rcobj.IdIndex = RowObjs(i).IdIndex Then
                    For k As Integer = 1 To alsocolobj.Count
                        Dim obj As RowColumInfo = alsocolobj(k)
                        obj.RowIndex = i + 1
                    Next
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' 排序列的下标
    ''' </summary>
    ''' <param name="RowColumnCol"></param>
    ''' <remarks></remarks>
    Private Sub OrderColumIndex(ByRef RowColumnCol As Collection, ByRef ColumnCount As Integer)
        ' Mirrors OrderRowIndex on the X axis: groups are formed by IsColumnOver, each group is
        ' sorted top to bottom, and the groups are numbered by their top member's XMin ascending.
        Dim TowRowCol As New Collection
        Dim removeIndexCol As New Collection


        For i As Integer = 1 To RowColumnCol.Count
            If removeIndexCol.Contains(i.ToString) Then Continue For
            removeIndexCol.Add(i, i.ToString)
            Dim colobj As New Collection
            colobj.Add(RowColumnCol(i))
            Dim retcolobj As New Collection
            ' Seeds the X band that IsColumnOver widens and tests in its last branch.
            maxXmbr = DirectCast(RowColumnCol(i), RowColumInfo).Obj.DblMbr.XMax
            minXmbr = DirectCast(RowColumnCol(i), RowColumInfo).Obj.DblMbr.XMin

            For j As Integer = 1 To RowColumnCol.Count
                If j = RowColumnCol.Count Then
                    For k As Integer = 1 To RowColumnCol.Count
                        If removeIndexCol.Contains(k.ToString) Then Continue For
                        If IsColumnOver(DirectCast(RowColumnCol(i), RowColumInfo).Obj.DblMbr, DirectCast(RowColumnCol(k), RowColumInfo).Obj.DblMbr) = True Then
                            removeIndexCol.Add(k, k.ToString)
                            colobj.Add(RowColumnCol(k))
                        End If
                    Next
                End If
                If removeIndexCol.Contains(j.ToString) Then Continue For
                If IsColumnOver(DirectCast(RowColumnCol(i), RowColumInfo).Obj.DblMbr, DirectCast(RowColumnCol(j), RowColumInfo).Obj.DblMbr) = True Then
                    removeIndexCol.Add(j, j.ToString)
                    colobj.Add(RowColumnCol(j))
                End If
            Next

            OrderRow(colobj)

            TowRowCol.Add(colobj)
        Next

        If TowRowCol.Count = 0 Then Exit Sub

        Dim RowObjs() As RowColumInfo = Nothing
        For i As Integer = 1 To TowRowCol.Count
            Dim alsocolobj As Collection = TowRowCol(i)
            If alsocolobj.Count = 0 Then Continue For
            If RowObjs Is Nothing Then
                ReDim RowObjs(0)
            Else
                ReDim Preserve RowObjs(RowObjs.Length)
            End If
            RowObjs(RowObjs.Length - 1) = alsocolobj(1)
        Next

        ' OrderObjsX sorts ascending, so column 1 is the group whose top member lies furthest
        ' left.
        OrderObjsX(RowObjs)
        If RowObjs Is Nothing Then
            ColumnCount = 0
        Else
            ColumnCount = RowObjs.Length
        End If
        For i As Integer = 0 To RowObjs.Length - 1
            For j As Integer = 1 To TowRowCol.Count
                Dim alsocolobj As Collection = TowRowCol(j)
                If alsocolobj.Count = 0 Then Continue For
                Dim rcobj As RowColumInfo = alsocolobj(1)
                If rcobj.IdIndex = RowObjs(i).IdIndex Then
                    For k As Integer = 1 To alsocolobj.Count
                        Dim obj As RowColumInfo = alsocolobj(k)
                        obj.ColumnIndex = i + 1
                    Next
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' 排序一排列中第几个
    ''' </summary>
    ''' <param name="RowColumnCol"></param>
    ''' <remarks></remarks>
    Private Sub OrderColumn(ByRef RowColumnCol As Collection)
        If RowColumnCol Is Nothing OrElse RowColumnCol.Count = 0 Then Exit Sub
        ' Copies into an array, sorts by XMin ascending and rebuilds the collection in that order;
        ' the collection's items are added again without keys.
        Dim objs(RowColumnCol.Count - 1) As RowColumInfo

        For i As Integer = 1 To RowColumnCol.Count
            objs(i - 1) = RowColumnCol(i)
        Next
        OrderObjsX(objs)

        RowColumnCol.Clear()
        For i As Integer = 0 To objs.Length - 1
            RowColumnCol.Add(objs(i))
        Next
    End Sub
    ''' <summary>
    ''' 排序一列列中第几个
    ''' </summary>
    ''' <param name="RowColumnCol"></param>
    ''' <remarks></remarks>
    Private Sub OrderRow(ByRef RowColumnCol As Collection)
        If RowColumnCol Is Nothing OrElse RowColumnCol.Count = 0 Then Exit Sub
        Dim objs(RowColumnCol.Count - 1) As RowColumInfo

        For i As Integer = 1 To RowColumnCol.Count
            objs(i - 1) = RowColumnCol(i)
        Next
        ' Same as OrderColumn but sorted by YMax descending, top first.
        OrderObjsY(objs)

        RowColumnCol.Clear()
        For i As Integer = 0 To objs.Length - 1
            RowColumnCol.Add(objs(i))
        Next
    End Sub

    ''' <summary>
    ''' 排序数组
    ''' </summary>
    ''' <param name="Objs"></param>
    ''' <remarks></remarks>
    Private Sub OrderObjsX(ByRef Objs() As RowColumInfo)
        If Objs Is Nothing OrElse Objs.Length = 0 Then Exit Sub
        For i As Integer = 0 To Objs.Length - 2
            For j As Integer = i + 1 To Objs.Length - 1
                ' Exchange sort: after pass i, slot i holds the smallest XMin of the rest. Equal
                ' values are not swapped.
                If Objs(i).Obj.DblMbr.XMin > Objs(j).Obj.DblMbr.XMin Then
                    Dim minobj As RowColumInfo = Objs(i)
                    Objs(i) = Objs(j)
                    Objs(j) = minobj
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' 排序数组
    ''' </summary>
    ''' <param name="Objs"></param>
    ''' <remarks></remarks>
    Private Sub OrderObjsY(ByRef Objs() As RowColumInfo)
        If Objs Is Nothing OrElse Objs.Length = 0 Then Exit Sub
        For i As Integer = 0 To Objs.Length - 2
            For j As Integer = i + 1 To Objs.Length - 1
                ' Swaps when the later item is higher, giving YMax in descending order (top of the
                ' drawing first).
                If Objs(i).Obj.DblMbr.YMax < Objs(j).Obj.DblMbr.YMax Then
                    Dim minobj As RowColumInfo = Objs(i)
                    Objs(i) = Objs(j)
                    Objs(j) = minobj
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' 只要Y方向上有重合度就算重合（y上只要共用空间，x轴上可以没有间隙）
    ''' 第二个对象包含第一个对象中心点及模仁框选范所包含第一个对象的需要继续查找
    ''' </summary>
    ''' <param name="mbr1"></param>
    ''' <param name="mbr2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsRowOver(ByVal mbr1 As MBRDoubleVar, ByVal mbr2 As MBRDoubleVar) As Boolean
        ' The first four tests compare mbr2 with mbr1 using strict inequalities: mbr1's top inside
        ' mbr2, mbr1's bottom inside, mbr2 inside mbr1, or mbr1's centre inside mbr2. Example: Y
        ' 0..10 against 0..10 fails the first three and passes the centre test. Y 0..10 against
        ' 10..20 fails all four, so boxes that only touch do not share a row unless the band
        ' covers the second one.
        If mbr1.YMax < mbr2.YMax AndAlso mbr1.YMax > mbr2.YMin Then
            YSizeCompar(mbr1, mbr2)
            Return True
        ElseIf mbr1.YMin < mbr2.YMax AndAlso mbr1.YMin > mbr2.YMin Then
            YSizeCompar(mbr1, mbr2)
            Return True
        ElseIf mbr2.YMax < mbr1.YMax AndAlso mbr2.YMin > mbr1.YMin Then
            YSizeCompar(mbr1, mbr2)
            Return True
        ElseIf (mbr1.YMin + mbr1.YMax) / 2.0 > mbr2.YMin AndAlso (mbr1.YMin + mbr1.YMax) / 2.0 < mbr2.YMax Then
            YSizeCompar(mbr1, mbr2)
            Return True
        ElseIf maxYmbr >= mbr2.YMax AndAlso minYmbr <= mbr2.YMin Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Widens the shared Y band to include mbr2; mbr1 is not read.
    ''' </summary>
    Private Sub YSizeCompar(ByVal mbr1 As MBRDoubleVar, ByVal mbr2 As MBRDoubleVar)
        If maxYmbr < mbr2.YMax Then maxYmbr = mbr2.YMax
        If minYmbr > mbr2.YMin Then minYmbr = mbr2.YMin
    End Sub
    ''' <summary>
    ''' Shared Y band, in use during grouping, cell sorting and neighbour choice. It holds whatever
    ''' the last caller seeded and widened.
    ''' </summary>
    Private maxYmbr As Double
    Private minYmbr As Double

    ''' <summary>
    ''' 只要x方向上有重合度就算重合
    ''' 第二个对象包含第一个对象中心点及模仁框选范所包含第一个对象的需要继续查找
    ''' </summary>
    ''' <param name="mbr1"></param>
    ''' <param name="mbr2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsColumnOver(ByVal mbr1 As MBRDoubleVar, ByVal mbr2 As MBRDoubleVar) As Boolean
        ' Same four strict tests as IsRowOver, on X: edge inside, containment, or centre inside.
        If mbr1.XMax < mbr2.XMax AndAlso mbr1.XMax > mbr2.XMin Then
            XSizeCompar(mbr1, mbr2)
            Return True
        ElseIf mbr1.XMin < mbr2.XMax AndAlso mbr1.XMin > mbr2.XMin Then
            XSizeCompar(mbr1, mbr2)
            Return True
        ElseIf mbr2.XMax < mbr1.XMax AndAlso mbr2.XMin > mbr1.XMin Then
            XSizeCompar(mbr1, mbr2)
            Return True
        ElseIf (mbr1.XMin + mbr1.XMax) / 2.0 > mbr2.XMin AndAlso (mbr1.XMin + mbr1.XMax) / 2.0 < mbr2.XMax Then
            XSizeCompar(mbr1, mbr2)
            Return True
        ElseIf maxXmbr >= mbr2.XMax AndAlso minXmbr <= mbr2.XMin Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Ｘ轴上最大边界，最小边界
    ''' </summary>
    ''' <remarks></remarks>
    Private maxXmbr As Double
    Private minXmbr As Double

    ''' <summary>
    ''' Widens the shared X band to include mbr2; mbr1 is not read.
    ''' </summary>
    Private Sub XSizeCompar(ByVal mbr1 As MBRDoubleVar, ByVal mbr2 As MBRDoubleVar)
        If maxXmbr < mbr2.XMax Then maxXmbr = mbr2.XMax
        If minXmbr > mbr2.XMin Then minXmbr = mbr2.XMin
    End Sub
End Class
