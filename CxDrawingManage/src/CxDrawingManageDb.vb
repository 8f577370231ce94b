' Keeps the project's drawing tree (one drawing list, its drawings and their bordered regions) in
' step with a WinForms TreeView, a DevExpress TreeList of component-type records, and frame
' polylines drawn on the CAD control. LoadDrawingView has to run first, because it fills the
' lookup dictionaries that the later methods resolve their ids through. TreeView nodes and the
' level-based methods identify objects by GetHashCode. The TreeList methods work through NewBorder
' records that wrap a real Border. Whenever the TreeList source changes, the frame polylines are
' erased and redrawn from the current drawing's borders.
Imports System.Text.RegularExpressions
Imports RenraRio
Imports RenraRio.DB
Imports BelneVia
Imports RaldaZa.MxBase.MxBaseXLib.Core
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath
Imports MxDrawXLib
Imports RaldaZa.MxBase.Layer
Imports System.Drawing
Imports System.Windows
Imports CydeTro
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList
Imports CxFmToolDM.JsonDeserialize.ComponentData
Imports CxFmToolDM.JsonDeserialize

Public Class CxDrawingManageDb
    ''' <summary>
    ''' Pairs the CAD handle of each frame polyline drawn by drawingLineCoor with the ID of the
    ''' border it outlines. GetFzLine looks frames up here by border ID, and deleteLineCoor erases
    ''' every listed handle and then empties the list.
    ''' </summary>
    Public lisJudgePolyline As New List(Of KeyValuePair(Of String, Long))
    ''' <summary>
    ''' Its data source is a List(Of NewBorder) holding parent and child records. loadTreeList and
    ''' ChangeTreeList replace that source, and the refocusing logic matches records by Value and
    ''' ParentID.
    ''' </summary>
    Public tlGJClassify As TreeList = New TreeList

    ''' <summary>
    ''' Highest border ID handed out so far. LoadDrawingView seeds it with the largest loaded border
    ''' ID, but never less than 100. Each newAddDrawingBorderNode call increments it before use, so
    ''' new IDs start at 101 or above.
    ''' </summary>
    Private maxID As Long

    ''' <summary>
    ''' Maps the GetHashCode of each DrawingList, Drawing and Border to the object itself. TreeView
    ''' node names and the integer ids passed to the level-based methods are these hash codes.
    ''' </summary>
    Private newDicDrawingNode As New Dictionary(Of Integer, Object)
    ''' <summary>
    ''' Maps NewBorder IDs to NewBorder records, filled by GetNewBorderList during loading. The
    ''' TreeList methods reach the underlying Border through myBorder.
    ''' </summary>
    Private newDicTreeListNode As New Dictionary(Of Long, Object)
    ''' <summary>
    ''' Caches the TreeList data source per node name, so ChangeTreeList can swap sources without
    ''' rebuilding them. loadTreeList writes the refreshed list back under DbManager.NodeName.
    ''' </summary>
    Private AllDrawingDic As New Dictionary(Of String, List(Of NewBorder))

#Region "load"
    ''' <summary>
    ''' Returns the shared pCxDrawingManageDb instance. LoadDrawingView also registers component
    ''' types through that same instance.
    ''' </summary>
    Public Shared Function GetCxDrawingManageDb() As CxDrawingManageDb
        Return pCxDrawingManageDb
    End Function

    ''' <summary>
    ''' Rebuilds the TreeView and all three lookups from the first drawing list only. When the
    ''' project has no lists, nothing is cleared or rebuilt.
    ''' </summary>
    Public Sub LoadDrawingView(tvwList As TreeView)
        If projDBManage.ProjectDb.DrawingDrawingList.Count = 0 Then
            Exit Sub
        End If

        Dim dList As DrawingList = projDBManage.ProjectDb.DrawingDrawingList(0)
        ' When the first list's name equals the fixed literal, the list is renamed to the project
        ' name, so the root node shows the project name.
        If dList.Name = "!图形" Then
            dList.Name = projDBManage.ProjectName
        End If

        ' BeginUpdate and EndUpdate suspend repainting while the nodes are rebuilt.
        tvwList.BeginUpdate()
        tvwList.Nodes.Clear()

        ' All three dictionaries are cleared together because their keys point at objects from the
        ' previous load. The Add calls below throw on a repeated key, so stale entries would break
        ' reloading.
        newDicDrawingNode.Clear()
        AllDrawingDic.Clear()
        newDicTreeListNode.Clear()

        Dim tempid As Integer = 0
        Dim tvwNode As TreeNode
        tvwNode = tvwList.Nodes.Add(dList.Name)
        tvwNode.Name = CStr(dList.GetHashCode())
        newDicDrawingNode.Add(dList.GetHashCode(), dList)

        ' The 100 acts as a floor. Loaded IDs 3 and 7 leave maxID at 100, while IDs 5 and 240 set
        ' it to 240, so the next new border gets 241.
        Dim tempMaxBorderId As Long = 100
        For Each drawingItem As Drawing In dList.DrawingDrawings
            tempid = drawingItem.GetHashCode()
            newDicDrawingNode.Add(tempid, drawingItem)

            ' The child node's key is the drawing's hash code, matching its newDicDrawingNode
            ' entry, so a selected node can be resolved back to its Drawing.
            Dim tvwChildNodeName As TreeNode = tvwNode.Nodes.Add(tempid.ToString(), drawingItem.Name)
            tvwChildNodeName.ImageIndex = 1
            tvwChildNodeName.SelectedImageIndex = 1

            Dim tempDicNewBorder As New Dictionary(Of String, List(Of NewBorder))
            ' GetNewBorderList builds this drawing's NewBorder records, filling tempDicNewBorder
            ' and adding entries to newDicTreeListNode. Drawing names must be unique, because
            ' AllDrawingDic.Add throws on a repeated key.
            AllDrawingDic.Add(drawingItem.Name, projDBManage.ProjectDb.GetNewBorderList(drawingItem.Name, drawingItem.DrawingBorders, New List(Of NewBorder),
                                                                                    New List(Of NewBorder), New List(Of NewBorder),
                                                                                    New List(Of NewBorder), New List(Of NewBorder),
                                                                                    New List(Of NewBorder), New List(Of NewBorder),
                                                                                    New List(Of NewBorder), tempDicNewBorder,
                                                                                    newDicTreeListNode))

            ' Each key that GetNewBorderList produced is registered as a component type under the
            ' drawing name. AddNewBorder skips blank names and types that are already known.
            For Each keyValue In tempDicNewBorder
                pCxDrawingManageDb.AddNewBorder(drawingItem.Name, keyValue.Key)
            Next
            For Each borderItem As Border In drawingItem.DrawingBorders
                tempid = borderItem.GetHashCode()
                newDicDrawingNode.Add(tempid, borderItem)

                If borderItem.ID > tempMaxBorderId Then
                    tempMaxBorderId = borderItem.ID
                End If
            Next
        Next

        maxID = tempMaxBorderId

        tvwNode.Expand()
        ' When at least one drawing exists, the first drawing becomes the selected node.
        If tvwList.Nodes(0).Nodes.Count > 0 Then
            tvwList.SelectedNode = tvwList.Nodes(0).Nodes(0)
        End If
        tvwList.EndUpdate()
    End Sub

    ''' <summary>
    ''' Returns True when pstr is in the component-type list for the current DbManager.NodeName, or
    ''' when it equals the one literal that is always treated as contained.
    ''' </summary>
    Public Function IsContainType(pstr As String) As Boolean
        Dim isIn As Boolean = False
        For Each item In CydeTro.PubModule.m_DbM.SystemDb.ComponentType.NewGetListType(DbManager.NodeName)
            If item = pstr Then
                isIn = True
                Exit For
            End If
        Next
        If pstr = "导向牌" Then
            isIn = True
        End If
        Return isIn
    End Function

    Public Sub AddNewBorder(key As String, pstr As String)
        ' Empty or whitespace-only type names are ignored.
        If pstr = "" OrElse pstr.Trim = "" Then
            Exit Sub
        End If
        ' Membership is checked against DbManager.NodeName's list, even though the add below files
        ' the type under key.
        If IsContainType(pstr) Then Exit Sub
        CydeTro.PubModule.m_DbM.SystemDb.ComponentType.AddComponentType(key, pstr)
    End Sub

    '刷新treeList
    Public Sub loadTreeList(Optional isDelete As Boolean = False)
        ' Reloads the TreeList from GetTreeListDS while keeping the user's place. Before the
        ' reload it remembers the old list, the focused record, and the record that follows it
        ' (the next sibling, otherwise the parent's next sibling). After the reload it compares
        ' the list sizes and refocuses accordingly.
        Dim oldLd = CType(tlGJClassify.DataSource, List(Of NewBorder))
        Dim oldNewBorder As NewBorder = CType(tlGJClassify.GetDataRecordByNode(tlGJClassify.FocusedNode), 
                                              NewBorder)
        Dim lastNewBorder As NewBorder = Nothing
        If tlGJClassify.FocusedNode IsNot Nothing Then
            If tlGJClassify.FocusedNode.NextNode IsNot Nothing Then
                lastNewBorder = CType(tlGJClassify.GetDataRecordByNode(tlGJClassify.FocusedNode.NextNode), NewBorder)
            ElseIf tlGJClassify.FocusedNode.ParentNode IsNot Nothing Then
                If tlGJClassify.FocusedNode.ParentNode.NextNode IsNot Nothing Then
                    lastNewBorder = CType(tlGJClassify.GetDataRecordByNode(tlGJClassify.FocusedNode.ParentNode.NextNode), NewBorder)
                End If
            End If
        End If

        ' Replacing DataSource discards the old nodes, which is why every record needed for
        ' refocusing is captured above first.
        tlGJClassify.DataSource = projDBManage.ProjectDb.
                                              GetTreeListDS(newDicTreeListNode, DbManager.NodeName)
        tlGJClassify.ExpandAll()

        Dim newLd = CType(tlGJClassify.DataSource, List(Of NewBorder))

        Dim isAdd As Boolean = False
        ' Worked cases: old list 5 records and new 6 means the change event fires and isAdd is
        ' set. Old 6 and new 5 means only the event fires. No old list, as on a first load, means
        ' neither happens.
        If oldLd IsNot Nothing Then
            If newLd.Count <> oldLd.Count Then
                '需要刷新性状标注
                projDBManage.RaiseBorderFloorChanged(Me,
                                     New CxEvent.BorderFloorChangedArgs(1))
            End If
            If newLd.Count > oldLd.Count Then
                isAdd = True
            End If
        End If

        ' Without an addition, focus returns to the record that had it. Top-level nodes match on
        ' Value alone, while child nodes must match both Value and ParentID, because the same
        ' Value can appear under several parents.
        If isAdd = False Then
            If oldNewBorder IsNot Nothing Then
                For Each parentNode As TreeListNode In tlGJClassify.Nodes
                    Dim flag As Boolean = False
                    Dim parentNB As NewBorder = CType(tlGJClassify.GetDataRecordByNode(parentNode), NewBorder)
                    If parentNB.Value = oldNewBorder.Value Then
                        tlGJClassify.FocusedNode = parentNode
                        Exit For
                    End If
                    For Each childNode As TreeListNode In parentNode.Nodes
                        Dim childNB As NewBorder = CType(tlGJClassify.GetDataRecordByNode(childNode), NewBorder)

                        If childNB.Value = oldNewBorder.Value Then
                            If childNB.ParentID = oldNewBorder.ParentID Then
                                tlGJClassify.FocusedNode = childNode
                                flag = True
                                Exit For
                            End If
                        End If
                    Next
                    If flag Then
                        Exit For
                    End If
                Next
                ' After a delete, the previously focused record is normally gone. This second
                ' search therefore runs afterwards and overrides the focus with the record
                ' captured as following it.
                If isDelete AndAlso lastNewBorder IsNot Nothing Then
                    For Each parentNode As TreeListNode In tlGJClassify.Nodes
                        Dim flag As Boolean = False
                        Dim parentNB As NewBorder = CType(tlGJClassify.GetDataRecordByNode(parentNode), NewBorder)
                        If parentNB.Value = lastNewBorder.Value Then
                            tlGJClassify.FocusedNode = parentNode
                            Exit For
                        End If
                        For Each childNode As TreeListNode In parentNode.Nodes
                            Dim childNB As NewBorder = CType(tlGJClassify.GetDataRecordByNode(childNode), NewBorder)

                            If childNB.Value = lastNewBorder.Value Then
                                If childNB.ParentID = lastNewBorder.ParentID Then
                                    tlGJClassify.FocusedNode = childNode
                                    flag = True
                                    Exit For
                                End If
                            End If
                        Next
                        If flag Then
                            Exit For
                        End If
                    Next
                End If
            End If
        Else
            ' After an addition, focus goes to the first child whose Value and ParentID pair is
            ' absent from the old list, which is the newly added record. Top-level nodes are not
            ' checked here.
            For Each parentNode As TreeListNode In tlGJClassify.Nodes
                Dim flag As Boolean = False
                For Each childNode As TreeListNode In parentNode.Nodes
                    Dim childNB As NewBorder = CType(tlGJClassify.GetDataRecordByNode(childNode), NewBorder)
                    If JudgeNewBorder(oldLd, childNB) Then
                        tlGJClassify.FocusedNode = childNode
                        flag = True
                        Exit For
                    End If
                Next
                If flag Then
                    Exit For
                End If
            Next
        End If

        '需要刷新性状标注
        deleteLineCoor()
        ' The old frames are erased just above before redrawing. Otherwise each refresh would
        ' leave another set of polylines, and another set of handles in lisJudgePolyline.
        drawingLineCoor()
        '刷新数据
        If DbManager.NodeName <> "" Then
            ' The refreshed source is stored back only under a node name that is already cached;
            ' new names are added by ChangeTreeList.
            If AllDrawingDic.ContainsKey(DbManager.NodeName) Then
                AllDrawingDic(DbManager.NodeName) = CType(tlGJClassify.DataSource, List(Of NewBorder))
            End If
        End If
    End Sub
    '根据绘图规则和层赋属性方式切换treeList数据源
    Public Sub ChangeTreeList(NodeName As String)
        ' Shows the cached source for NodeName, or fetches one from GetNewTreeListDS and caches
        ' it. Exceptions from ExpandAll are swallowed in both branches, and the frames are redrawn
        ' afterwards.
        If AllDrawingDic.ContainsKey(NodeName) Then  '有数据直接覆盖
            tlGJClassify.DataSource = AllDrawingDic(NodeName)
            Try
                tlGJClassify.ExpandAll()
            Catch ex As Exception
            End Try
        Else '没有重新获取并添加新图层数据
            Dim newBorderList As List(Of NewBorder) = projDBManage.ProjectDb.GetNewTreeListDS()
            tlGJClassify.DataSource = newBorderList
            AllDrawingDic.Add(NodeName, newBorderList)
            Try
                tlGJClassify.ExpandAll()
            Catch ex As Exception
            End Try
        End If
        '需要刷新性状标注
        deleteLineCoor()
        drawingLineCoor()
    End Sub

    ''' <summary>
    ''' Returns True when no record in listNewBorder has both pN's Value and its ParentID, meaning
    ''' pN is new. A record with the same Value under a different parent still counts as new.
    ''' </summary>
    Private Function JudgeNewBorder(listNewBorder As List(Of NewBorder), pN As NewBorder) As Boolean
        For Each newBorder In listNewBorder
            If newBorder.Value = pN.Value Then
                If newBorder.ParentID = pN.ParentID Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function
#End Region

#Region "操作drawing和border的节点"

    ' 新建绘图名节点
    Public Function newAddDrawingNameNode(drawingName As String, tvwNode As TreeNode) As Integer
        ' Creates a drawing in the first list with an ID one above the list's current maximum. It
        ' adds a TreeView child keyed by the drawing's hash code and registers the drawing; the
        ' returned hash code is the id later calls take.
        Dim newDrawingId As Long = projDBManage.ProjectDb.DrawingDrawingList(0).GetMaxDrawingId() + 1
        Dim newDrawing As New Drawing(newDrawingId)
        newDrawing.Name = drawingName
        Dim tvwChildNodeName As TreeNode = tvwNode.Nodes.Add(newDrawing.GetHashCode().ToString(), drawingName)
        tvwChildNodeName.ImageIndex = 1
        tvwChildNodeName.SelectedImageIndex = 1
        projDBManage.ProjectDb.DrawingDrawingList(0).Add(newDrawing)
        newDicDrawingNode.Add(newDrawing.GetHashCode(), newDrawing)

        Return newDrawing.GetHashCode()
    End Function

    ' 新建绘图区域节点
    Public Function newAddDrawingBorderNode(parentId As Integer, borderName As String, keyBorderPt As KeyValuePair(Of MxDrawPoint, MxDrawPoint), 
                                            strFloor As String, drawingType As String, level As Integer) As Integer
        ' Returns 0 when parentId is unknown, before maxID is touched.
        If Not newDicDrawingNode.ContainsKey(parentId) Then
            Return 0
        End If

        Dim tObject As Object = newDicDrawingNode(parentId)
        Dim drawingBorder As New Border()
        drawingBorder.Name = borderName
        ' IDs are taken from maxID, so every border created here gets an ID above all loaded ones.
        maxID = maxID + 1
        drawingBorder.ID = maxID
        ' A missing first point leaves all four coordinates at 0, which
        ' newGetDrawingCoordinateById later treats as having no coordinates.
        If keyBorderPt.Key Is Nothing Then
            drawingBorder.XMin = 0
            drawingBorder.YMin = 0
            drawingBorder.XMax = 0
            drawingBorder.YMax = 0
        Else
            drawingBorder.XMin = keyBorderPt.Key.x
            drawingBorder.YMin = keyBorderPt.Key.y
            drawingBorder.XMax = keyBorderPt.Value.x
            drawingBorder.YMax = keyBorderPt.Value.y
        End If
        ' strFloor is a comma-separated list. Items containing the literal marker are resolved
        ' through FloorManager.GetFloorIdByDisplayNum and dropped when that returns 0. Other items
        ' go through CInt, which throws on non-numeric text; for example, "1,2,3" adds 1, 2 and 3.
        If strFloor <> "" Then
            Dim fArr As String() = strFloor.Split(","c)
            For Each Item As String In fArr
                If Item.Contains("号楼") Then
                    Dim FloorNo As Integer = projDBManage.FloorManager.GetFloorIdByDisplayNum(Item)
                    If FloorNo <> 0 Then
                        drawingBorder.FloorNums.Add(FloorNo)
                    End If
                Else
                    drawingBorder.FloorNums.Add(CInt(Item))
                End If
            Next
        End If
        ' drawingType is split on commas and each piece is kept as it is, including empty pieces
        ' produced by doubled commas.
        If drawingType <> "" Then
            Dim tArr() As String = drawingType.Split(New Char() {","c})
            For Each tempStr As String In tArr
                drawingBorder.ComponentTypes.Add(tempStr)
            Next
        End If
        ' Level 1 means parentId names a Drawing, so the new border becomes that drawing's child.
        If level = 1 Then
            '判断区域名否有问题
            Dim nBorder As List(Of Border) = projDBManage.ProjectDb.GetAllBorder()
            Dim tempFlag As Boolean = True
            ' JudgeSameName renames the border on each clash and reports that it did, so the loop
            ' repeats until the name is unused among all borders. With "A" and "A(1)" already
            ' taken, "A" becomes "A(1)" and then "A(2)".
            While tempFlag
                tempFlag = JudgeSameName(nBorder, drawingBorder)
            End While
            Dim tDrawing As Drawing = tObject
            tDrawing.Add(drawingBorder)
        ElseIf level = 2 Then
            '判断区域名否有问题
            Dim nBorder As List(Of Border) = projDBManage.ProjectDb.GetAllBorder()
            Dim tempFlag As Boolean = True
            While tempFlag
                tempFlag = JudgeSameName(nBorder, drawingBorder)
            End While

            ' Level 2 means parentId names a Border, so the new border is added to that border's
            ' Drawing as a sibling.
            Dim tBorder As Border = tObject
            Dim tDrawing As Drawing = tBorder.Parent
            tDrawing.Add(drawingBorder)
        End If

        ' For any other level, the border is still registered and returned, but it has no parent.
        newDicDrawingNode.Add(drawingBorder.GetHashCode(), drawingBorder)
        Return drawingBorder.GetHashCode()
    End Function

    ' 新建绘图区域节点 复制时候调用
    Public Function newAddDrawingBorderNode(parentId As Integer, borderName As String, keyBorderPt As KeyValuePair(Of MxDrawPoint, MxDrawPoint), 
                                            strFloor As String, drawingType As String, level As Integer, str As String) As Integer
        ' This copy variant attaches the border only at level 0. There, parentId names a
        ' DrawingList and str names the target drawing within it.
        If Not newDicDrawingNode.ContainsKey(parentId) Then
            Return 0
        End If

        Dim tObject As Object = newDicDrawingNode(parentId)
        Dim drawingBorder As New Border()
        drawingBorder.Name = borderName
        maxID = maxID + 1
        drawingBorder.ID = maxID
        If keyBorderPt.Key Is Nothing Then
            drawingBorder.XMin = 0
            drawingBorder.YMin = 0
            drawingBorder.XMax = 0
            drawingBorder.YMax = 0
        Else
            drawingBorder.XMin = keyBorderPt.Key.x
            drawingBorder.YMin = keyBorderPt.Key.y
            drawingBorder.XMax = keyBorderPt.Value.x
            drawingBorder.YMax = keyBorderPt.Value.y
        End If
        If strFloor <> "" Then
            Dim fArr As String() = strFloor.Split(","c)
            For Each Item As String In fArr
                If Item.Contains("号楼") Then
                    Dim FloorNo As Integer = projDBManage.FloorManager.GetFloorIdByDisplayNum(Item)
                    If FloorNo <> 0 Then
                        drawingBorder.FloorNums.Add(FloorNo)
                    End If
                Else
                    drawingBorder.FloorNums.Add(CInt(Item))
                End If
            Next
        End If
        If drawingType <> "" Then
            Dim tArr() As String = drawingType.Split(New Char() {","c})
            For Each tempStr As String In tArr
                drawingBorder.ComponentTypes.Add(tempStr)
            Next
        End If
        If level = 0 Then
            '判断区域名否有问题
            Dim nBorder As List(Of Border) = projDBManage.ProjectDb.GetAllBorder()
            Dim tempFlag As Boolean = True
            While tempFlag
                tempFlag = JudgeSameName(nBorder, drawingBorder)
            End While
            Dim tDrawingList As DrawingList = tObject
            Dim tDrawing As Drawing = tDrawingList.GetDrawing(str)
            ' Returns 0 when str matches no drawing; by this point maxID has already advanced.
            If tDrawing Is Nothing Then
                Return 0
            Else
                tDrawing.Add(drawingBorder)
            End If
            ' Registration happens only in the level 0 branch, so other levels return a hash code
            ' that is not in newDicDrawingNode.
            newDicDrawingNode.Add(drawingBorder.GetHashCode(), drawingBorder)
        End If

        Return drawingBorder.GetHashCode()
    End Function


    ''' <summary>
    ''' When the name is already used in listBorder, this appends or increments a trailing integer
    ''' in parentheses, changing temBorder.Name in place, and returns whether the name was taken.
    ''' Examples: "B" becomes "B(1)", "B(4)" becomes "B(5)", and "B(-1)" becomes "B(0)".
    ''' </summary>
    Private Function JudgeSameName(listBorder As List(Of Border), ByRef temBorder As Border) As Boolean

        Dim isSame As Boolean = False
        For Each tempBorder1 As Border In listBorder
            If tempBorder1.Name = temBorder.Name Then
                '含有相同的名字
                isSame = True
                Exit For
            End If
        Next
        If isSame Then
            ' The pattern matches only an optionally negative integer in parentheses at the very
            ' end of the name, so "B(2)x" gets "(1)" appended instead.
            Dim m As Match = Regex.Match(temBorder.Name, "\((?<ext>\-?\d+)\)$")
            If m.Success Then
                Dim num As Integer = CInt(m.Groups("ext").Value) + 1
                temBorder.Name = Regex.Replace(temBorder.Name, "\((?<ext>\-?\d+)\)$", "")
                temBorder.Name = temBorder.Name & "(" & num & ")"
            Else
                temBorder.Name = temBorder.Name & "(" & 1 & ")"
            End If
        End If
        '$ 匹配结尾处
        Return isSame
    End Function

    ' 通过节点id获取元素id
    Public Function newGetDeleBorderById(id As Integer, level As Integer) As List(Of Long)
        ' Collects border IDs (not hash codes) under a DrawingList at level 0, across all its
        ' drawings, or under a Drawing at level 1. Returns Nothing for an unknown id or any other
        ' level, so callers must check for Nothing rather than only for an empty list.
        Dim listBorder As New List(Of Long)()
        If newDicDrawingNode.ContainsKey(id) Then
            Dim tempObject As Object = newDicDrawingNode(id)
            If level = 0 Then
                Dim tDrawingList As DrawingList = tempObject
                For Each drawingItem As Drawing In tDrawingList.DrawingDrawings
                    For Each tBorder As Border In drawingItem.DrawingBorders
                        listBorder.Add(tBorder.ID)
                    Next
                Next
                Return listBorder
            ElseIf level = 1 Then
                Dim tDrawing As Drawing = tempObject
                For Each tBorder As Border In tDrawing.DrawingBorders
                    listBorder.Add(tBorder.ID)
                Next
                Return listBorder
            End If
        End If
        Return Nothing
    End Function

    ' 删除节点
    Public Function newDeleteDrawingNodeById(id As Integer, level As Integer) As Boolean
        ' Detaches the object from its parent and drops only its own dictionary entry; the entries
        ' of its children remain in newDicDrawingNode.
        If newDicDrawingNode.ContainsKey(id) Then
            Dim tempObject As Object = newDicDrawingNode(id)
            If level = 0 Then
                Dim tDrawingList As DrawingList = tempObject
                tDrawingList.Parent.Remove(tDrawingList)
                newDicDrawingNode.Remove(id)
                Return True
            ElseIf level = 1 Then
                Dim tDrawing As Drawing = tempObject
                tDrawing.Parent.Remove(tDrawing)
                newDicDrawingNode.Remove(id)
                Return True
            ElseIf level = 2 Then
                Dim tBorder As Border = tempObject
                tBorder.Parent.Remove(tBorder)
                newDicDrawingNode.Remove(id)
                Return True
            End If
        End If
        Return False
    End Function

    ' 批量删除子节点
    Public Function newDeleteDrawingChildNodesById(id As Integer, level As Integer) As Boolean
        ' Dictionary entries are removed during iteration and the collection is cleared
        ' afterwards, since clearing inside the For Each would invalidate the enumerator. At level
        ' 0 only the drawings' entries are removed, not those of their borders.
        If newDicDrawingNode.ContainsKey(id) Then
            Dim tempObject As Object = newDicDrawingNode(id)
            If level = 0 Then
                Dim tDrawingList As DrawingList = tempObject
                For Each drawingItem As Drawing In tDrawingList.DrawingDrawings
                    newDicDrawingNode.Remove(drawingItem.GetHashCode())
                Next
                tDrawingList.DrawingDrawings.Clear()
                Return True
            ElseIf level = 1 Then
                Dim tDrawing As Drawing = tempObject
                For Each tBorder As Border In tDrawing.DrawingBorders
                    newDicDrawingNode.Remove(tBorder.GetHashCode())
                Next
                tDrawing.DrawingBorders.Clear()
                Return True
            End If
        End If
        Return False
    End Function

    Public Function newDeleteBorderByBorder(deleBorder As Border) As Boolean
        ' Returns False for a border that has no parent, leaving it untouched.
        If deleBorder.Parent IsNot Nothing Then
            deleBorder.Parent.Remove(deleBorder)
            Return True
        End If
        Return False
    End Function

    ' 删除区域
    Public Function newDeleteTreeListNodeById(id As Long) As Boolean
        ' A NewBorder shows a subset of its Border's component types (listComponent), and deleting
        ' it removes only those types. With border types A and B and a node listing A, the border
        ' keeps B. A node listing both A and B empties the border, so the CAD base graphic with
        ' the border's ID is deleted and the border is removed from its drawing.
        If newDicTreeListNode.ContainsKey(id) Then
            Dim tempObject As Object = newDicTreeListNode(id)
            Dim tBorder As NewBorder = tempObject
            For Each com In tBorder.listComponent
                tBorder.myBorder.ComponentTypes.Remove(com)
            Next
            If tBorder.myBorder.ComponentTypes.Count = 0 Then '已经没有构件类型了 删除基础图形
                MxDbOperation.DeleteBaseGraphyById(projDBManage.CptCadObj, tBorder.myBorder.ID)
                tBorder.myBorder.Parent.Remove(tBorder.myBorder)
            End If
            newDicTreeListNode.Remove(id)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Applies the same per-record deletion to every record in the current TreeList source whose
    ''' ParentID equals nodeData.ID, and also removes those records from the source list.
    ''' </summary>
    Public Sub newDeleteTreeListChildNodesById(nodeData As NewBorder)
        Dim listT As List(Of NewBorder) = CType(tlGJClassify.DataSource, List(Of NewBorder))
        Dim slat As Integer = 0
        ' The index advances only when nothing was removed, because removal shifts later records
        ' down. With children at 2 and 3, removing index 2 moves the old 3 into position 2, which
        ' is then checked next.
        While slat <= listT.Count - 1
            If listT(slat).ParentID = nodeData.ID Then
                If newDicTreeListNode.ContainsKey(listT(slat).ID) Then
                    Dim tempObject As Object = newDicTreeListNode(listT(slat).ID)
                    Dim tBorder As NewBorder = tempObject
                    For Each com In tBorder.listComponent
                        tBorder.myBorder.ComponentTypes.Remove(com)
                    Next
                    If tBorder.myBorder.ComponentTypes.Count = 0 Then '已经没有构件类型了 删除基础图形
                        MxDbOperation.DeleteBaseGraphyById(projDBManage.CptCadObj, tBorder.myBorder.ID)
                        tBorder.myBorder.Parent.Remove(tBorder.myBorder)
                    End If
                    newDicTreeListNode.Remove(listT(slat).ID)
                    listT.Remove(listT(slat))
                Else
                    slat += 1
                End If
            Else
                slat += 1
            End If
        End While
    End Sub
#End Region

#Region "更新坐标信息"

    ' 根据id获得坐标
    Public Function newGetDrawingCoordinateById(id As Integer) As Double()
        ' Returns {XMin, YMin, XMax, YMax} for a Border id. It returns Nothing for unknown ids,
        ' for non-Border objects, or when XMin or YMin is 0, so a border lying on either axis is
        ' reported the same way as an unplaced one.
        If Not newDicDrawingNode.ContainsKey(id) Then
            Return Nothing
        End If

        Dim tempObject As Object = newDicDrawingNode(id)
        If TypeOf tempObject Is Border Then
            Dim tempBorder As Border = tempObject
            If tempBorder.XMin <> 0 AndAlso tempBorder.YMin <> 0 AndAlso IsNumeric(tempBorder.XMin) Then
                Dim tempCoor As Double() = New Double(3) {}
                tempCoor(0) = tempBorder.XMin
                tempCoor(1) = tempBorder.YMin
                tempCoor(2) = tempBorder.XMax
                tempCoor(3) = tempBorder.YMax
                Return tempCoor
            Else
                Return Nothing
            End If
        End If
        Return Nothing
    End Function

    ' 根据id获得坐标 new
    Public Function newGetDrawingCoordinateById(selectNode As TreeListNode) As Double()
        ' This TreeList variant uses the record's ID to fetch the stored NewBorder from
        ' newDicTreeListNode, and the same zero rule applies to its Border.
        Dim selctNewBorder As NewBorder = CType(tlGJClassify.GetDataRecordByNode(selectNode), NewBorder)
        If newDicTreeListNode.ContainsKey(selctNewBorder.ID) Then
            Dim nnb As NewBorder = newDicTreeListNode(selctNewBorder.ID)
            If nnb.myBorder.XMin <> 0 AndAlso nnb.myBorder.YMin <> 0 AndAlso IsNumeric(nnb.myBorder.XMin) Then
                Dim tempCoor As Double() = New Double(3) {}
                tempCoor(0) = nnb.myBorder.XMin
                tempCoor(1) = nnb.myBorder.YMin
                tempCoor(2) = nnb.myBorder.XMax
                tempCoor(3) = nnb.myBorder.YMax
                Return tempCoor
            Else
                Return Nothing
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the name of the Drawing that owns the record's border. Returns "" when there is no
    ''' record or when its ID is not in newDicTreeListNode.
    ''' </summary>
    Public Function newGetParentBorderNameById(selectNode As TreeListNode) As String
        Dim selctNewBorder As NewBorder = CType(tlGJClassify.GetDataRecordByNode(selectNode), NewBorder)
        If selctNewBorder Is Nothing Then
            Return ""
        End If
        If newDicTreeListNode.ContainsKey(selctNewBorder.ID) Then
            Dim nnb As NewBorder = newDicTreeListNode(selctNewBorder.ID)
            Dim borderName As String = CType(nnb.myBorder.Parent, Drawing).Name
            If borderName IsNot Nothing Then
                Return borderName
            Else
                Return ""
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Returns the owning Drawing's ID, or 0 in the same missing cases.
    ''' </summary>
    Public Function newGetParentIdById(selectNode As TreeListNode) As Long
        Dim selctNewBorder As NewBorder = CType(tlGJClassify.GetDataRecordByNode(selectNode), NewBorder)
        If selctNewBorder Is Nothing Then
            Return 0
        End If
        If newDicTreeListNode.ContainsKey(selctNewBorder.ID) Then
            Dim nnb As NewBorder = newDicTreeListNode(selctNewBorder.ID)
            Return CType(nnb.myBorder.Parent, Drawing).ID
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Opens frmDrawingTypeSet with the record's current types. On OK, the record's listComponent
    ''' types are removed from its Border and the dialog's choices are added, skipping Nothing and
    ''' duplicates, so types contributed by other records stay. listComponent itself is not updated
    ''' here.
    ''' </summary>
    Public Sub newGetBorderGJByNewBorder(selectNewBorder As NewBorder)
        Dim doneNewBorder As NewBorder
        If newDicTreeListNode.ContainsKey(selectNewBorder.ID) Then
            doneNewBorder = newDicTreeListNode(selectNewBorder.ID)
            Dim frmSet As New frmDrawingTypeSet
            frmSet.ComponentTypes = doneNewBorder.GetStrComponentTypes().Split(","c)
            If frmSet.ShowDialog = Forms.DialogResult.OK Then
                For Each us In doneNewBorder.listComponent
                    doneNewBorder.myBorder.ComponentTypes.Remove(us)
                Next
                For Each item In frmSet.ComponentTypes
                    If item Is Nothing Then
                        Continue For
                    End If
                    If Not doneNewBorder.myBorder.ComponentTypes.Contains(item) Then
                        doneNewBorder.myBorder.ComponentTypes.Add(item)
                    End If
                Next
            End If
        End If
    End Sub

#End Region

#Region "drawing和treeList节点操作"

    ''' <summary>
    ''' Reorders within one parent collection only when both ids are known and at the same level;
    ''' the target's index is read before the source is removed. Tracing [A,B,C]: moving A onto C
    ''' gives index 2, removal gives [B,C], and insertion gives [B,C,A]. Moving C onto A gives
    ''' [C,A,B]. The target must share the source's parent, since otherwise IndexOf returns -1 and
    ''' Insert throws.
    ''' </summary>
    Public Function newMoveDrawingNode(sourceNodeId As Integer, targetNodeId As Integer, isBefore As Boolean,
                                       sourceNodeIdLevel As Integer, targetNodeIdLevel As Integer) As Boolean
        If newDicDrawingNode.ContainsKey(sourceNodeId) AndAlso newDicDrawingNode.ContainsKey(targetNodeId) Then
            Dim sourceObject As Object = newDicDrawingNode(sourceNodeId)
            Dim targetObject As Object = newDicDrawingNode(targetNodeId)
            If sourceNodeIdLevel = targetNodeIdLevel Then '相同级别节点操作
                If sourceNodeIdLevel = 0 Then
                    Dim newDrawingList As DrawingList = sourceObject
                    Dim tDrawingList As DrawingList = targetObject
                    Dim tParent As AiFmDataConfig = newDrawingList.Parent
                    Dim tListIndex As Integer = tParent.DrawingDrawingList.IndexOf(newDrawingList)
                    Dim targetIndex As Integer = tParent.DrawingDrawingList.IndexOf(tDrawingList)
                    tParent.DrawingDrawingList.Remove(newDrawingList)
                    tParent.DrawingDrawingList.Insert(targetIndex, newDrawingList)
                    Return True
                ElseIf sourceNodeIdLevel = 1 Then
                    Dim newDrawing As Drawing = sourceObject
                    Dim tDrawing As Drawing = targetObject
                    Dim tdrawingList As DrawingList = newDrawing.Parent
                    Dim tListIndex As Integer = tdrawingList.DrawingDrawings.IndexOf(newDrawing)
                    Dim targetIndex As Integer = tdrawingList.DrawingDrawings.IndexOf(tDrawing)
                    tdrawingList.DrawingDrawings.Remove(newDrawing)
                    tdrawingList.DrawingDrawings.Insert(targetIndex, newDrawing)
                    Return True
                ElseIf sourceNodeIdLevel = 2 Then
                    Dim newborder As Border = sourceObject
                    Dim tborder As Border = targetObject
                    Dim tDrawing As Drawing = newborder.Parent
                    Dim tListIndex As Integer = tDrawing.DrawingBorders.IndexOf(newborder)
                    Dim targetIndex As Integer = tDrawing.DrawingBorders.IndexOf(tborder)
                    tDrawing.DrawingBorders.Remove(newborder)
                    tDrawing.DrawingBorders.Insert(targetIndex, newborder)
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ' 更新节点文字信息
    Public Function newResetDrawingNameNodeById(id As Integer, level As Integer, ByRef tvwNode As TreeNode) As Boolean
        ' For a known Drawing id at level 1, all of that drawing's borders are cleared. The return
        ' value only reports whether the id is known, whatever the level.
        If newDicDrawingNode.ContainsKey(id) Then
            Dim tempObject As Object = newDicDrawingNode(id)
            If level = 1 Then
                Dim tempDrawing As Drawing = tempObject
                tempDrawing.DrawingBorders.Clear()
            End If
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region "更新"

    ''' <summary>
    ''' Works for any object derived from BaseClass; the assignment throws InvalidCastException if
    ''' the stored object is not one.
    ''' </summary>
    Public Function newUpdateDrawingNodeName(nodeId As Integer, name As String) As Boolean
        If newDicDrawingNode.ContainsKey(nodeId) Then
            Dim temObject As BaseClass = newDicDrawingNode(nodeId)
            temObject.Name = name
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Overwrites a Border's extent from two points, stored exactly as given, without reordering
    ''' min and max.
    ''' </summary>
    Public Function newUpdateRegionCoordinate(nodeId As Integer, minPt As MxDrawPoint, maxPt As MxDrawPoint) As Boolean
        If newDicDrawingNode.ContainsKey(nodeId) Then
            Dim tempObject As Object = newDicDrawingNode(nodeId)
            Dim tBorder As Border = tempObject
            tBorder.XMin = minPt.x
            tBorder.YMin = minPt.y
            tBorder.XMax = maxPt.x
            tBorder.YMax = maxPt.y
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Performs the same update through a NewBorder record, changing the Border that the record
    ''' wraps.
    ''' </summary>
    Public Function newUpdateTreeListCoordinate(nodeId As Long, minPt As MxDrawPoint, maxPt As MxDrawPoint) As Boolean
        If newDicTreeListNode.ContainsKey(nodeId) Then
            Dim tempObject As Object = newDicTreeListNode(nodeId)
            Dim tBorder As NewBorder = tempObject
            tBorder.myBorder.XMin = minPt.x
            tBorder.myBorder.YMin = minPt.y
            tBorder.myBorder.XMax = maxPt.x
            tBorder.myBorder.YMax = maxPt.y
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The floor string is first normalized by ChangeStrFloorAndExSign, which also sets tp. When
    ''' normalization changed the text, tp values 1 and 2 select which notice is shown. The Border's
    ''' floors are then rebuilt from the normalized text, with literal-marker items resolved to
    ''' floor IDs and dropped when 0, and finally the border is renamed.
    ''' </summary>
    Public Sub newUpdateDrawingPlanInfo(selectNode As TreeListNode, drawingName As String, floorNum As String)
        Dim selctNewBorder As NewBorder = CType(tlGJClassify.GetDataRecordByNode(selectNode), NewBorder)
        If newDicTreeListNode.ContainsKey(selctNewBorder.ID) Then
            Dim tempObject As Object = newDicTreeListNode(selctNewBorder.ID)
            Dim nnb As NewBorder = tempObject
            Dim oldfloorNum = floorNum
            Dim tp As Integer = 0
            floorNum = projDBManage.SystemDb.ChangeStrFloorAndExSign(floorNum, False, False, tp)
            If oldfloorNum <> floorNum Then
                If tp = 1 Then
                    MsgBox("修改后楼层序号不是序列，重新定义为自增序列，请查看是否符合您的需求！")
                ElseIf tp = 2 Then
                    MsgBox("修改后楼层序号不是序列，重新定义为自减序列，请查看是否符合您的需求！")
                End If
            End If

            ' The TreeList record's own floorStr is updated too, so the grid shows the normalized
            ' text.
            selctNewBorder.floorStr = floorNum
            If floorNum <> "" Then
                nnb.myBorder.FloorNums.Clear()
                Dim fArr As String() = floorNum.Split(","c)
                For Each fStr As String In fArr
                    If fStr = "" Then
                        Continue For
                    End If
                    If fStr.Contains("号楼") Then
                        Dim FloorNo As Integer = projDBManage.FloorManager.GetFloorIdByDisplayNum(fStr)
                        If FloorNo <> 0 Then
                            nnb.myBorder.FloorNums.Add(FloorNo)
                        End If
                    Else
                        nnb.myBorder.FloorNums.Add(CInt(fStr))
                    End If
                Next
            Else
                nnb.myBorder.FloorNums.Clear()
            End If
            nnb.myBorder.Name = drawingName
        End If
    End Sub

    ''' <summary>
    ''' Flattens every border of the first list into rows keyed by the border's hash code, the same
    ''' key newDicDrawingNode uses, so the id-based newUpdateDrawingPlanInfo can write edits back.
    ''' Floors and types are comma-joined: FloorNums [1,2,5] becomes "1,2,5", and an empty list
    ''' becomes "".
    ''' </summary>
    Public Function newGetDrawingPlanInfo() As DrawingListTable
        Dim listTable As New DrawingListTable()
        Dim drawingList As DrawingList = projDBManage.ProjectDb.DrawingDrawingList(0)
        For Each drawingItem As Drawing In drawingList.DrawingDrawings
            For Each tBorder As Border In drawingItem.DrawingBorders
                Dim tps As DrawingListData = listTable.AddData(tBorder.GetHashCode(), tBorder.Name)
                Dim FloorStr As String = ""
                If tBorder.FloorNums.Count = 1 Then
                    FloorStr = CStr(tBorder.FloorNums(0))
                ElseIf tBorder.FloorNums.Count > 1 Then
                    FloorStr = CStr(tBorder.FloorNums(0))
                    For i As Integer = 1 To tBorder.FloorNums.Count - 1
                        FloorStr = FloorStr & "," & CStr(tBorder.FloorNums(i))
                    Next
                End If
                Dim ComponentTypeStr As String = ""
                If tBorder.ComponentTypes.Count = 1 Then
                    ComponentTypeStr = tBorder.ComponentTypes(0)
                ElseIf tBorder.ComponentTypes.Count > 1 Then
                    ComponentTypeStr = tBorder.ComponentTypes(0)
                    For i As Integer = 1 To tBorder.ComponentTypes.Count - 1
                        ComponentTypeStr = ComponentTypeStr & "," & tBorder.ComponentTypes(i)
                    Next
                End If
                tps.FloorNum = FloorStr
                tps.ComponentType = ComponentTypeStr
                tps.xMin = tBorder.XMin
                tps.yMin = tBorder.YMin
                tps.xMax = tBorder.XMax
                tps.yMax = tBorder.YMax
                tps.ParentDrawingName = drawingItem.Name
            Next
        Next
        Return listTable
    End Function

    Public Sub newUpdateDrawingPlanInfo(id As Integer, drawingName As String, 
                                        floorNum As String, componentType As String,
                                        category As String)
        ' Writes a table row back to a Border. Floor items go straight through CInt with no
        ' literal-marker lookup, and blank items are skipped. An empty string clears the floors or
        ' types instead of keeping them.
        If newDicDrawingNode.ContainsKey(id) Then
            Dim tempObject As Object = newDicDrawingNode(id)
            Dim tBorder As Border = tempObject
            If floorNum <> "" Then
                tBorder.FloorNums.Clear()
                Dim fArr As String() = floorNum.Split(","c)
                For Each fStr As String In fArr
                    If fStr = "" Then
                        Continue For
                    End If
                    tBorder.FloorNums.Add(CInt(fStr))
                Next
            Else
                tBorder.FloorNums.Clear()
            End If
            If componentType <> "" Then
                tBorder.ComponentTypes.Clear()
                Dim cArr As String() = componentType.Split(","c)
                For Each cItem As String In cArr
                    If cItem = "" Then
                        Continue For
                    End If
                    tBorder.ComponentTypes.Add(cItem)
                Next
            Else
                tBorder.ComponentTypes.Clear()
            End If

            tBorder.Name = drawingName
        End If
    End Sub

    ''' <summary>
    ''' Builds a layer name from the current drawing ID and creates that layer with a fixed color
    ''' only if it is missing. Repeated calls from drawingLineCoor therefore reuse one layer per
    ''' drawing.
    ''' </summary>
    Public Shared Function GetDrawingBoundLayer() As String
        Dim drawingBoundColor As MxDrawMcCmColor = New MxDrawMcCmColor()
        drawingBoundColor.SetRGB(230, 81, 0)
        Dim drawingBoundLayerName As String = "图形" & projUiManage.ActivityDwgNode.GetCurrentDrawingId() & "边界"
        If Not LayerOperate.IsHaveLayer(projDBManage.DrawingCadObj, drawingBoundLayerName) Then
            LayerOperate.CreateLayer(projDBManage.DrawingCadObj, drawingBoundLayerName, drawingBoundColor, False)
        End If

        Return drawingBoundLayerName
    End Function

#End Region

#Region "坐标框线"
    ''' <summary>
    ''' Returns the frame polyline drawn for a border ID, or Nothing. Only the first pair with that
    ''' ID is examined, and a handle that no longer resolves to a polyline also yields Nothing.
    ''' </summary>
    Public Function GetFzLine(id As Long) As MxDrawPolyline
        If lisJudgePolyline IsNot Nothing Then
            For Each kvp As KeyValuePair(Of String, Long) In lisJudgePolyline
                If kvp.Value = id Then
                    If (projDBManage.DrawingCadObj.HandleToObject(kvp.Key) IsNot Nothing) Then
                        Dim polyline = projDBManage.DrawingCadObj.HandleToObject(kvp.Key)
                        If polyline IsNot Nothing AndAlso TypeOf (polyline) Is MxDrawPolyline Then
                            Return polyline
                        End If
                    End If
                    Exit For
                End If
            Next
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' Erases each listed handle that still resolves to a polyline, then empties the list, so
    ''' handles of entities that are already gone are skipped and dropped.
    ''' </summary>
    Public Sub deleteLineCoor()
        If lisJudgePolyline IsNot Nothing Then
            For Each kvp As KeyValuePair(Of String, Long) In lisJudgePolyline
                If (projDBManage.DrawingCadObj.HandleToObject(kvp.Key) IsNot Nothing) Then
                    Dim pPolyline As Object = projDBManage.DrawingCadObj.HandleToObject(kvp.Key)
                    If pPolyline Is Nothing Then
                        Continue For
                    End If
                    If TypeOf (pPolyline) Is MxDrawPolyline Then
                        CType(pPolyline, MxDrawPolyline).Erase()
                    End If
                End If
            Next
        End If

        lisJudgePolyline.Clear()
    End Sub

    ''' <summary>
    ''' Draws a frame for each border of the current drawing, styles it with the line type, width
    ''' and boundary layer, and records its handle together with the border ID. Returns early when
    ''' there is no CAD object or no current drawing.
    ''' </summary>
    Public Sub drawingLineCoor()
        If projDBManage.DrawingCadObj Is Nothing Then
            Return
        End If
        Dim activeNode As Drawing = projUiManage.ActivityDwgNode.GetCurrentDrawing()
        If activeNode Is Nothing Then
            Return
        End If
        projDBManage.DrawingCadObj.LineType = "ACAD_ISO04W100"

        For Each tBorder In activeNode.DrawingBorders
            Dim ptMin As MxDrawPoint = New MxDrawPointClass()
            Dim ptMax As MxDrawPoint = New MxDrawPointClass()
            ptMin.x = tBorder.XMin
            ptMin.y = tBorder.YMin
            ptMax.x = tBorder.XMax
            ptMax.y = tBorder.YMax
            Dim keyBorderPt = New KeyValuePair(Of MxDrawPoint, MxDrawPoint)(ptMin, ptMax)
            ' For a border with XMin 0, YMin 0, XMax 10 and YMax 5, lTopRight becomes (10, 0) and
            ' lBottomLeft becomes (0, 5). Together with the Key and Value points, the four corners
            ' of the rectangle are passed to TwoLineToPs.
            Dim lTopRight As MxDrawPoint = New MxDrawPointClass()
            Dim lBottomLeft As MxDrawPoint = New MxDrawPointClass()
            lBottomLeft.x = keyBorderPt.Key.x
            lBottomLeft.y = keyBorderPt.Value.y
            lTopRight.x = keyBorderPt.Value.x
            lTopRight.y = keyBorderPt.Key.y
            Dim a = BelneVia.Geometry.FMMath.TwoLineToPs(keyBorderPt.Key, lTopRight, lBottomLeft, keyBorderPt.Value)
            ' DrawEntity returns an object ID, and ObjectIdToObject fetches the entity so it can
            ' be styled. lisJudgePolyline stores the entity's handle, not this ID.
            Dim tLineId As Long = projDBManage.DrawingCadObj.DrawEntity((MxMath.PolylineUtil.NewPolyline(a, True)))
            Dim mpl As MxDrawPolyline = projDBManage.DrawingCadObj.ObjectIdToObject(tLineId)
            mpl.LineType = "ACAD_ISO04W100"
            mpl.ConstantWidth = 300
            mpl.Layer = GetDrawingBoundLayer()
            lisJudgePolyline.Add(New KeyValuePair(Of String, Long)(mpl.handle, tBorder.ID))
        Next

        ' A single UpdateDisplay after the loop repaints all the new frames at once.
        projDBManage.DrawingCadObj.UpdateDisplay()
    End Sub

    ''' <summary>
    ''' Looks up entities at the start point of judgePolyline and skips that polyline itself. It
    ''' then erases the first other polyline that PolylineUtil.IsSameClosedPolyline reports as
    ''' matching it.
    ''' </summary>
    Private Sub EraseExPolyline(judgePolyline As MxDrawPolyline)
        Dim ents = MxGraphic.GraphicFilter.GetEntityOfPoint(judgePolyline.GetStartPoint(), 1)
        For Each ent In ents
            If ent.handle = judgePolyline.handle Then
                Continue For
            End If
            If TypeOf ent Is MxDrawPolyline Then
                Dim tempPloyline As MxDrawPolyline = CType(ent, MxDrawPolyline)
                Dim templength As Double = 0.0
                Dim tempPt As MxDrawPoint = New MxDrawPointClass()

                If PolylineUtil.IsSameClosedPolyline(judgePolyline, tempPloyline, judgePolyline.GetStartPoint(), templength, False) Then
                    '相同的话就把ent删除
                    tempPloyline.Erase()
                    Exit For
                End If
            End If
        Next
    End Sub

#End Region
End Class
