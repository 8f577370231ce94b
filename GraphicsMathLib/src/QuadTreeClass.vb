' Maintains a quadtree spatial index over GraphicsBlock objects keyed by integer id, so objects
' near a query rectangle can be found without scanning them all. Every node is a QuadStruct held
' in QuadStructDict by id, with children linked by id and -1 meaning no child, while GraphyDict
' holds the objects themselves. An insert first grows the root outward with ExtenQuadStruct until
' it contains the object's extent. It then adds the id to each deepest node the extent overlaps
' and lets SegmentQuadStruct split any node holding more than five ids. A node clears its list
' after splitting, and both lookups stop descending at the first overlapping node that holds ids.
Imports CadLib

Public Class QuadTreeClass

    ''' <summary>
    ''' Current root; ExtenQuadStruct replaces it through ByRef with a larger parent, so the root's
    ''' id changes while older nodes keep theirs.
    ''' </summary>
    Private RootQuadObj As QuadStruct
    ''' <summary>
    ''' Last ids handed out by the two counters; ids start at 1, are not reused after deletion, and
    ''' initData resets both to 0.
    ''' </summary>
    Dim GraphyMaxID As Integer = 0
    Dim QuadMaxID As Integer = 0
    Dim GraphyDict As New Dictionary(Of Integer, GraphicsBlock)
    Dim QuadStructDict As New Dictionary(Of Integer, QuadStruct)
    ''' <summary>
    ''' With the default 50, the first inserted object gets a square root whose half-side is at
    ''' least 50 * 1000 = 50000.
    ''' </summary>
    Public tem As Double = 50
    ''' <summary>
    ''' Passed to each QuadClass as its Integer MinLen, so the value is converted to Integer there.
    ''' </summary>
    Public MinLen As Double = 1000


    ''' <summary>
    ''' The root starts with id 1 and no bounds; InsertObj gives it bounds from the first object.
    ''' </summary>
    Public Sub New()
        Call InitQuadObj(RootQuadObj)
    End Sub

    ''' <summary>
    ''' 初始化数据
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub initData()
        ' Both dictionaries and counters are cleared before InitQuadObj, so the new root can take
        ' id 1 again without a duplicate key in QuadStructDict.
        GraphyDict.Clear()
        QuadStructDict.Clear()
        GraphyMaxID = 0
        QuadMaxID = 0
        Call InitQuadObj(RootQuadObj)
    End Sub

    ''' <summary>
    ''' 获取图元对象id
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetGraphyNextId() As Integer
        GraphyMaxID += 1
        Return GraphyMaxID
    End Function

    ''' <summary>
    ''' 获取四叉树结构id
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetQuadNextId() As Integer
        QuadMaxID += 1
        Return QuadMaxID
    End Function

    ''' <summary>
    ''' 初始化四叉树对象
    ''' </summary>
    ''' <param name="QuadStru"></param>
    ''' <remarks></remarks>
    Private Sub InitQuadObj(ByRef QuadStru As QuadStruct)
        ' QuadStru is ByRef, so the caller's variable receives the new node; each node is
        ' registered in QuadStructDict at once and has no bounds until the caller sets quadObj.
        QuadStru = New QuadStruct
        QuadStru.ObjIdList = New List(Of Integer)
        QuadStru.UpLeftId = -1
        QuadStru.UpRightId = -1
        QuadStru.DownLeftId = -1
        QuadStru.DownRightId = -1
        QuadStru.id = GetQuadNextId()
        QuadStructDict.Add(QuadStru.id, QuadStru)
    End Sub

    ''' <summary>
    ''' 插入图元
    ''' </summary>
    ''' <param name="Obj"></param>
    ''' <remarks></remarks>
    Public Sub InsertObj(ByVal Obj As GraphicsBlock)
        ' Ids come from the counter; GraphyDict.Add throws if the other overload already used this
        ' id.
        Dim objId As Integer = GetGraphyNextId()
        GraphyDict.Add(objId, Obj)

        Dim mbr As MBRDoubleVar = GetMbr(Obj)
        If RootQuadObj.quadObj Is Nothing Then
            ' For the first object, the root is a square centred on the object's extent. Example:
            ' an extent of 0..200 by 0..100 gives centre (100, 50) and half-side max(100, 50,
            ' 50000) = 50000, so the root spans -49900..50100 by -49950..50050.
            Dim p1 As New PointDouble((mbr.XMax + mbr.XMin) / 2.0, (mbr.YMax + mbr.YMin) / 2.0)
            Dim r As Double = Math.Max(Math.Max(Math.Abs(mbr.XMax - mbr.XMin) / 2.0, Math.Abs(mbr.YMax - mbr.YMin) / 2.0), tem * 1000)
            RootQuadObj.quadObj = New QuadClass(p1.X - r, p1.Y - r, p1.X + r, p1.Y + r, MinLen)
            RootQuadObj.ObjIdList.Add(objId)
            ' With a single id the root does not split, since splitting needs more than five ids.
            Call SegmentQuadStruct(RootQuadObj)
        Else
            '四叉树范围扩展
            If False = RootQuadObj.quadObj.IsContainMBRDbl(mbr) Then
                ' Growing comes first so that the lookup below finds nodes covering the whole
                ' extent, including any part that lay outside the old root.
                Call ExtenQuadStruct(mbr, RootQuadObj)
            End If
            '查找当前mbr所覆盖的四叉树结构列表
            Dim listQuadStruID As List(Of Integer) = GetOverQuadStructList(mbr, RootQuadObj)
            ' The list holds the deepest overlapping nodes, each of which either holds ids or has
            ' no children.
            If (listQuadStruID IsNot Nothing) AndAlso (listQuadStruID.Count > 0) Then
                ' Distinct and the Contains check keep an id from being added twice to the same
                ' node.
                listQuadStruID = listQuadStruID.Distinct().ToList()
                For i = 0 To listQuadStruID.Count - 1
                    If QuadStructDict.ContainsKey(listQuadStruID(i)) Then
                        Dim quadStru As QuadStruct = QuadStructDict(listQuadStruID(i))
                        If quadStru.ObjIdList.Contains(objId) Then Continue For
                        quadStru.ObjIdList.Add(objId)
                        ' Each node that gains the id may split now if it holds more than five
                        ' ids.
                        Call SegmentQuadStruct(quadStru)
                    End If
                Next
            End If
        End If

    End Sub
    ''' <summary>
    ''' Same steps as the other overload, but with a caller-chosen id that does not advance
    ''' GraphyMaxID, so a later counter id can equal it and make GraphyDict.Add throw.
    ''' </summary>
    Public Sub InsertObj(ByVal id As Integer, ByVal Obj As GraphicsBlock)
        GraphyDict.Add(id, Obj)

        Dim mbr As MBRDoubleVar = GetMbr(Obj)
        If RootQuadObj.quadObj Is Nothing Then
            Dim p1 As New PointDouble((mbr.XMax + mbr.XMin) / 2.0, (mbr.YMax + mbr.YMin) / 2.0)
            Dim r As Double = Math.Max(Math.Max(Math.Abs(mbr.XMax - mbr.XMin) / 2.0, Math.Abs(mbr.YMax - mbr.YMin) / 2.0), tem * 1000)
            RootQuadObj.quadObj = New QuadClass(p1.X - r, p1.Y - r, p1.X + r, p1.Y + r, MinLen)
            RootQuadObj.ObjIdList.Add(id)
            Call SegmentQuadStruct(RootQuadObj)
        Else
            '四叉树范围扩展
            If False = RootQuadObj.quadObj.IsContainMBRDbl(mbr) Then
                Call ExtenQuadStruct(mbr, RootQuadObj)
            End If
            '查找当前mbr所覆盖的四叉树结构列表
            Dim listQuadStruID As List(Of Integer) = GetOverQuadStructList(mbr, RootQuadObj)
            If (listQuadStruID IsNot Nothing) AndAlso (listQuadStruID.Count > 0) Then
                listQuadStruID = listQuadStruID.Distinct().ToList()
                For i = 0 To listQuadStruID.Count - 1
                    If QuadStructDict.ContainsKey(listQuadStruID(i)) Then
                        Dim quadStru As QuadStruct = QuadStructDict(listQuadStruID(i))
                        If quadStru.ObjIdList.Contains(id) Then Continue For
                        quadStru.ObjIdList.Add(id)
                        Call SegmentQuadStruct(quadStru)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' 删除图元对象
    ''' </summary>
    ''' <param name="id"></param>
    ''' <remarks></remarks>
    Public Sub DeleteObj(ByVal id As Integer)
        ' Unknown ids are ignored. The nodes are found from the object's current extent, so GetMbr
        ' must give the extent used at insertion for every node holding the id to be reached.
        If False = GraphyDict.ContainsKey(id) Then Exit Sub
        Dim Obj As GraphicsBlock = GetGraphyById(id)
        Dim mbr As MBRDoubleVar = GetMbr(Obj)
        Dim listQuadStruID As List(Of Integer) = GetOverQuadStructList(mbr, RootQuadObj)
        If (listQuadStruID IsNot Nothing) AndAlso (listQuadStruID.Count > 0) Then
            For i = 0 To listQuadStruID.Count - 1
                If QuadStructDict.ContainsKey(listQuadStruID(i)) Then
                    Dim quadStru As QuadStruct = QuadStructDict(listQuadStruID(i))
                    If quadStru.ObjIdList.Count > 0 Then
                        If False = quadStru.ObjIdList.Contains(id) Then Continue For
                        quadStru.ObjIdList.Remove(id)
                    End If
                End If
            Next
        End If
        ' Nodes emptied by the removal stay in the tree as leaves.
        GraphyDict.Remove(id)
    End Sub

    ''' <summary>
    ''' 根据范围查找图元对象
    ''' </summary>
    ''' <param name="mbr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetIdListByMBR(ByVal mbr As MBRDoubleVar) As List(Of Integer)
        ' Returns the ids held by every overlapping node. Objects are not tested one by one, so a
        ' returned id's own extent can miss mbr when it shares a node with it.
        Dim idlist As List(Of Integer) = GetOverList(mbr, RootQuadObj)
        Return idlist
    End Function

    ''' <summary>
    ''' 根据id查找图元对象
    ''' </summary>
    ''' <param name="id"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetGraphyById(ByVal id As Integer) As GraphicsBlock
        ' Returns Nothing for an unknown id.
        If GraphyDict.ContainsKey(id) Then
            Return GraphyDict(id)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' 获取所有的图元对象
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAllGraphy() As Dictionary(Of Integer, GraphicsBlock)
        ' Returns the internal dictionary itself, so changes made through it bypass the tree's
        ' node lists.
        Return GraphyDict
    End Function

    ''' <summary>
    ''' 根据给定的范围在四叉树结构中查找该范围所覆盖的最小四叉树结构id
    ''' </summary>
    ''' <param name="mbr"></param>
    ''' <param name="qStruct"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetOverQuadStructList(ByVal mbr As MBRDoubleVar, ByVal qStruct As QuadStruct) As List(Of Integer)
        ' A node without bounds, or one that does not overlap mbr even with the 0.01 tolerance,
        ' contributes nothing.
        Dim mbrList As New List(Of Integer)
        If qStruct.quadObj Is Nothing Then Return mbrList
        If False = qStruct.quadObj.IsOverMBRDbl(mbr) Then Return mbrList
        ' A node that holds ids or has no children counts as the bottom and is returned alone
        ' without descending; a node with children and no ids searches its four children in a
        ' fixed order.
        If qStruct.ObjIdList.Count > 0 OrElse (qStruct.DownLeftId = -1 AndAlso qStruct.DownRightId = -1 AndAlso qStruct.UpLeftId = -1 AndAlso qStruct.UpRightId = -1) Then
            Dim idList As New List(Of Integer)
            idList.Add(qStruct.id)
            Return idList
        End If
        Dim curList As New List(Of Integer)
        ' Child results are appended without filtering; InsertObj removes any duplicates with
        ' Distinct.
        If False = (qStruct.DownLeftId = -1) Then
            Dim tempStru As QuadStruct = QuadStructDict(qStruct.DownLeftId)
            curList = GetOverQuadStructList(mbr, tempStru)
            If curList IsNot Nothing AndAlso curList.Count > 0 Then
                For i = 0 To curList.Count - 1
                    mbrList.Add(curList(i))
                Next
            End If
        End If
        If False = (qStruct.DownRightId = -1) Then
            Dim tempStru As QuadStruct = QuadStructDict(qStruct.DownRightId)
            curList = GetOverQuadStructList(mbr, tempStru)
            If curList IsNot Nothing AndAlso curList.Count > 0 Then
                For i = 0 To curList.Count - 1
                    mbrList.Add(curList(i))
                Next
            End If
        End If
        If False = (qStruct.UpLeftId = -1) Then
            Dim tempStru As QuadStruct = QuadStructDict(qStruct.UpLeftId)
            curList = GetOverQuadStructList(mbr, tempStru)
            If curList IsNot Nothing AndAlso curList.Count > 0 Then
                For i = 0 To curList.Count - 1
                    mbrList.Add(curList(i))
                Next
            End If
        End If
        If False = (qStruct.UpRightId = -1) Then
            Dim tempStru As QuadStruct = QuadStructDict(qStruct.UpRightId)
            curList = GetOverQuadStructList(mbr, tempStru)
            If curList IsNot Nothing AndAlso curList.Count > 0 Then
                For i = 0 To curList.Count - 1
                    mbrList.Add(curList(i))
                Next
            End If
        End If
        Return mbrList
    End Function

    ''' <summary>
    ''' 根据给定的范围递归查找该范围所覆盖的图元对象id列表
    ''' </summary>
    ''' <param name="mbr"></param>
    ''' <param name="qStruct"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetOverList(ByVal mbr As MBRDoubleVar, ByVal qStruct As QuadStruct) As List(Of Integer)
        Dim mbrList As New List(Of Integer)
        If qStruct.quadObj Is Nothing Then Return mbrList
        If False = qStruct.quadObj.IsOverMBRDbl(mbr) Then Return mbrList
        '当前结构包含图元
        If qStruct.ObjIdList.Count > 0 Then
            For i = 0 To qStruct.ObjIdList.Count - 1
                ' An object overlapping several nodes is stored in each of them, so Contains
                ' filters repeats; it scans the list, so cost grows with the square of the result
                ' size.
                If mbrList.Contains(qStruct.ObjIdList(i)) Then Continue For
                mbrList.Add(qStruct.ObjIdList(i))
            Next
        Else
            Dim tempList As List(Of Integer) = Nothing

            ' Children are visited only when the node holds no ids, which is the state a node is
            ' left in after it splits.
            If False = (qStruct.DownLeftId = -1) Then
                Dim tempStru As QuadStruct = QuadStructDict(qStruct.DownLeftId)
                tempList = GetOverList(mbr, tempStru)
                If tempList IsNot Nothing AndAlso tempList.Count > 0 Then
                    For i = 0 To tempList.Count - 1
                        If mbrList.Contains(tempList(i)) Then Continue For
                        mbrList.Add(tempList(i))
                    Next
                End If
            End If

            If False = (qStruct.DownRightId = -1) Then
                Dim tempStru As QuadStruct = QuadStructDict(qStruct.DownRightId)
                tempList = GetOverList(mbr, tempStru)
                If tempList IsNot Nothing AndAlso tempList.Count > 0 Then
                    For i = 0 To tempList.Count - 1
                        If mbrList.Contains(tempList(i)) Then Continue For
                        mbrList.Add(tempList(i))
                    Next
                End If
            End If

            If False = (qStruct.UpLeftId = -1) Then
                Dim tempStru As QuadStruct = QuadStructDict(qStruct.UpLeftId)
                tempList = GetOverList(mbr, tempStru)
                If tempList IsNot Nothing AndAlso tempList.Count > 0 Then
                    For i = 0 To tempList.Count - 1
                        If mbrList.Contains(tempList(i)) Then Continue For
                        mbrList.Add(tempList(i))
                    Next
                End If
            End If

            If False = (qStruct.UpRightId = -1) Then
                Dim tempStru As QuadStruct = QuadStructDict(qStruct.UpRightId)
                tempList = GetOverList(mbr, tempStru)
                If tempList IsNot Nothing AndAlso tempList.Count > 0 Then
                    For i = 0 To tempList.Count - 1
                        If mbrList.Contains(tempList(i)) Then Continue For
                        mbrList.Add(tempList(i))
                    Next
                End If
            End If
        End If
        Return mbrList
    End Function

    ''' <summary>
    ''' 四叉树范围扩展
    ''' </summary>
    ''' <param name="curmbr"></param>
    ''' <param name="qStruct"></param>
    ''' <remarks></remarks>
    Private Function ExtenQuadStruct(ByVal curmbr As MBRDoubleVar, ByRef qStruct As QuadStruct) As Boolean
        ' Ends the recursion once the root contains curmbr; each pass doubles the root's side
        ' length.
        If qStruct.quadObj.IsContainMBRDbl(curmbr) Then Return False
        Dim quadEm As QuadEnum

        ' Only the maximum edges are compared. The old root goes to the lower-left of the new one
        ' when curmbr passes both its right and top edges, and otherwise to the quadrant opposite
        ' the growth. Example: root 0..100 by 0..100 and an extent of X 150..160, Y 50..60 gives
        ' UPLeft, so the root grows to 0..200 by -100..100.
        If curmbr.XMax > qStruct.quadObj.xMax Then
            If curmbr.YMax > qStruct.quadObj.yMax Then
                quadEm = QuadEnum.DownLeft
            Else
                quadEm = QuadEnum.UPLeft
            End If
        Else
            If curmbr.YMax > qStruct.quadObj.yMax Then
                quadEm = QuadEnum.DownRight
            Else
                quadEm = QuadEnum.UPRight
            End If
        End If

        Dim quadobj As QuadClass = Nothing
        ' quadobj receives the enlarged bounds through ByRef; the dictionary holds the old root in
        ' its chosen quadrant plus three new empty siblings.
        Dim quaStruDict As Dictionary(Of QuadEnum, QuadStruct) = GetQuadStructDict(qStruct, quadEm, quadobj)

        Dim rQuadStru As QuadStruct = Nothing
        ' The new root gets a fresh id and an empty list, so lookups descend into its four
        ' children.
        Call InitQuadObj(rQuadStru)
        rQuadStru.DownLeftId = quaStruDict(QuadEnum.DownLeft).id
        rQuadStru.DownRightId = quaStruDict(QuadEnum.DownRight).id
        rQuadStru.UpLeftId = quaStruDict(QuadEnum.UPLeft).id
        rQuadStru.UpRightId = quaStruDict(QuadEnum.UPRight).id
        rQuadStru.quadObj = quadobj
        ' qStruct is ByRef and InsertObj passes RootQuadObj, so this replaces the tree's root.
        qStruct = rQuadStru
        ' Recurses until containment; an extent far from the root needs several doublings.
        Call ExtenQuadStruct(curmbr, qStruct)
        Return True
    End Function

    ''' <summary>
    ''' 获取四叉树子树结构列表
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetQuadStructDict(ByVal qstru As QuadStruct, ByVal quadEm As QuadEnum, ByRef quadobj As QuadClass) As Dictionary(Of QuadEnum, QuadStruct)
        Dim xmax As Double = qstru.quadObj.xMax
        Dim ymax As Double = qstru.quadObj.yMax
        Dim xmin As Double = qstru.quadObj.xMin
        Dim ymin As Double = qstru.quadObj.yMin
        ' The width alone is used as the growth step for both axes, which relies on the node being
        ' square, as the root built in InsertObj is.
        Dim len As Double = qstru.quadObj.xMax - qstru.quadObj.xMin

        ' Growth direction by quadrant: DownLeft grows right and up, DownRight left and up, UPLeft
        ' right and down, UPRight left and down, so the old bounds become exactly that child of
        ' the new square.
        If quadEm = QuadEnum.DownLeft Then
            xmax += len
            ymax += len
        ElseIf quadEm = QuadEnum.DownRight Then
            xmin -= len
            ymax += len
        ElseIf quadEm = QuadEnum.UPLeft Then
            xmax += len
            ymin -= len
        Else
            xmin -= len
            ymin -= len
        End If
        quadobj = New QuadClass(xmin, ymin, xmax, ymax, MinLen)
        Dim dictQuadObj As Dictionary(Of QuadEnum, QuadClass) = quadobj.GetChildQuad
        Dim quaStru1 As QuadStruct = Nothing
        Dim quaStru2 As QuadStruct = Nothing
        Dim quaStru3 As QuadStruct = Nothing
        Dim quaStru4 As QuadStruct = Nothing
        If quadEm = QuadEnum.DownLeft Then
            ' The existing node object is reused in its quadrant, keeping its id, ids and
            ' children; only the other three nodes are created.
            quaStru1 = QuadStructDict(qstru.id)
        Else
            Call InitQuadObj(quaStru1)
            quaStru1.quadObj = dictQuadObj(QuadEnum.DownLeft)
        End If

        If quadEm = QuadEnum.DownRight Then
            quaStru2 = QuadStructDict(qstru.id)
        Else
            Call InitQuadObj(quaStru2)
            quaStru2.quadObj = dictQuadObj(QuadEnum.DownRight)
        End If

        If quadEm = QuadEnum.UPLeft Then
            quaStru3 = QuadStructDict(qstru.id)
        Else
            Call InitQuadObj(quaStru3)
            quaStru3.quadObj = dictQuadObj(QuadEnum.UPLeft)
        End If

        If quadEm = QuadEnum.UPRight Then
            quaStru4 = QuadStructDict(qstru.id)
        Else
            Call InitQuadObj(quaStru4)
            quaStru4.quadObj = dictQuadObj(QuadEnum.UPRight)
        End If

        Dim dictQuaStru As New Dictionary(Of QuadEnum, QuadStruct)

        dictQuaStru.Add(QuadEnum.DownLeft, quaStru1)
        dictQuaStru.Add(QuadEnum.DownRight, quaStru2)
        dictQuaStru.Add(QuadEnum.UPLeft, quaStru3)
        dictQuaStru.Add(QuadEnum.UPRight, quaStru4)
        Return dictQuaStru
    End Function

    ''' <summary>
    ''' 四叉树结构分割（为最小结构铺垫）
    ''' </summary>
    ''' <param name="QuadStructObj"></param>
    ''' <remarks></remarks>
    Private Function SegmentQuadStruct(ByVal QuadStructObj As QuadStruct) As Boolean
        ' For a node without bounds, more than five ids give it a square around their combined
        ' extent, after which it splits through the bounded branch; with five or fewer ids it
        ' stays unbounded.
        If QuadStructObj.quadObj Is Nothing Then '第一次插入节点时
            If QuadStructObj.ObjIdList.Count > 5 Then
                Dim xmaxValue As Double = Double.MinValue
                Dim ymaxValue As Double = Double.MinValue
                Dim xminValue As Double = Double.MaxValue
                Dim yminValue As Double = Double.MaxValue
                For i = 0 To QuadStructObj.ObjIdList.Count - 1
                    Dim id As Integer = QuadStructObj.ObjIdList(i)
                    Dim obj As GraphicsBlock = GraphyDict(id)
                    Dim mbr As MBRDoubleVar = GetMbr(obj)
                    If xmaxValue < mbr.XMax Then xmaxValue = mbr.XMax
                    If xminValue > mbr.XMin Then xminValue = mbr.XMin
                    If ymaxValue < mbr.YMax Then ymaxValue = mbr.YMax
                    If yminValue > mbr.YMin Then yminValue = mbr.YMin
                Next
                Dim xlen As Double = xmaxValue - xminValue
                Dim ylen As Double = ymaxValue - yminValue
                Dim xmid As Double = (xmaxValue + xminValue) / 2
                Dim ymid As Double = (ymaxValue + yminValue) / 2
                '将原区域变为正方形:以较大边的中心延伸
                If xlen > ylen Then
                    ymaxValue = ymid + xlen / 2.0
                    yminValue = ymid - xlen / 2.0
                ElseIf ylen > xlen Then
                    xmaxValue = xmid + ylen / 2.0
                    xminValue = xmid - ylen / 2.0
                Else

                End If
                QuadStructObj.quadObj = New QuadClass(xminValue, yminValue, xmaxValue, ymaxValue, MinLen)
                Return SegmentQuadStruct(QuadStructObj)
            Else
                Return False
            End If
        Else
            ' A node splits only when it holds more than five ids, so the sixth id triggers the
            ' split; a node below MinLen on both sides keeps all its ids.
            If QuadStructObj.ObjIdList.Count > 5 Then
                If QuadStructObj.quadObj.IsMinMBRStruct Then Return False
                Dim dictQuadObj As Dictionary(Of QuadEnum, QuadClass) = QuadStructObj.quadObj.GetChildQuad
                Dim quaStru1 As QuadStruct = Nothing
                ' The children are created and linked before the ids are handed out. Each child
                ' receives every id whose extent overlaps it, so an object crossing a cut line
                ' goes into two or four children.
                InitQuadObj(quaStru1)
                quaStru1.quadObj = dictQuadObj(QuadEnum.DownLeft)
                QuadStructObj.DownLeftId = quaStru1.id
                Dim quaStru2 As QuadStruct = Nothing
                InitQuadObj(quaStru2)
                quaStru2.quadObj = dictQuadObj(QuadEnum.DownRight)
                QuadStructObj.DownRightId = quaStru2.id
                Dim quaStru3 As QuadStruct = Nothing
                InitQuadObj(quaStru3)
                quaStru3.quadObj = dictQuadObj(QuadEnum.UPLeft)
                QuadStructObj.UpLeftId = quaStru3.id
                Dim quaStru4 As QuadStruct = Nothing
                InitQuadObj(quaStru4)
                quaStru4.quadObj = dictQuadObj(QuadEnum.UPRight)
                QuadStructObj.UpRightId = quaStru4.id

                '将当前四叉树结构中的点向下划分
                For i = 0 To QuadStructObj.ObjIdList.Count - 1
                    Dim id As Integer = QuadStructObj.ObjIdList(i)
                    Dim obj As GraphicsBlock = GraphyDict(id)
                    Dim mbr As MBRDoubleVar = GetMbr(obj)
                    If quaStru1.quadObj.IsOverMBRDbl(mbr) Then
                        quaStru1.ObjIdList.Add(id)
                    End If
                    If quaStru2.quadObj.IsOverMBRDbl(mbr) Then
                        quaStru2.ObjIdList.Add(id)
                    End If
                    If quaStru3.quadObj.IsOverMBRDbl(mbr) Then
                        quaStru3.ObjIdList.Add(id)
                    End If
                    If quaStru4.quadObj.IsOverMBRDbl(mbr) Then
                        quaStru4.ObjIdList.Add(id)
                    End If
                Next

                ' Children split recursively while they hold more than five ids. Only after that
                ' is this node's list cleared, which makes it an interior node, so both lookups
                ' descend past it.
                SegmentQuadStruct(quaStru1)
                SegmentQuadStruct(quaStru2)
                SegmentQuadStruct(quaStru3)
                SegmentQuadStruct(quaStru4)

                '清空当前四叉树结构中的点
                QuadStructObj.ObjIdList.Clear()
                Return True
            Else
                Return False
            End If
        End If
    End Function

End Class
