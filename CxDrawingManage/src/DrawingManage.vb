' Runs a drawing tree for a project: level 0 is the project root, level 1 holds one node per
' imported drawing, and deeper nodes are segments of a drawing. On load the form subscribes to
' events from the project database manager and fills the tree. Selecting a node sets which menu
' items are available, shows that drawing's layers in the drawing CAD control and raises
' ChangeDwgOp. Import is a queue: GetFiles stores the chosen paths in lisFileName, ImportDwg takes
' the first one, and OpenFile imports, converts and saves it before calling ImportDwg again. Batch
' segmentation hands this form to GetPlanBorder as a callback, so Change can carry the same step
' on to each following drawing.
Imports System.Text.RegularExpressions
Imports RaldaZa.MxBase
Imports RaldaZa.NetExtension
Imports System.IO
Imports RaldaZa.MxBase.MxGraphic

''' <summary>
''' Implements ChangeInterface1 so that GetPlanBorder commands can be given this form through
''' mChangeInterface1. Change takes the node just processed and starts the same plan-border
''' segmentation on its next sibling.
''' </summary>
Public Class DrawingManage
    Implements ChangeInterface1

    ''' <summary>
    ''' Name of the drawing most recently imported, renamed at level 1, or opened for segmentation.
    ''' </summary>
    Private Property dwgFileName As String
    ''' <summary>
    ''' Queue of file paths picked in the import dialog and not yet imported. ImportDwg removes them
    ''' one at a time from the front, and each OpenFile run ends by asking for the next one.
    ''' </summary>
    Private lisFileName As List(Of String) = New List(Of String)

#Region "加载"
    ''' <summary>
    ''' Registers handlers for the project manager's events, then fills tvwDrawingList from the
    ''' stored drawing view. The end of a drawing overlay is routed to LoadTreeList, which re-runs
    ''' the selection logic.
    ''' </summary>
    Private Sub DrawingManage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        AddHandler ManageDeclare.projDBManage.AutomaticSegmentation, AddressOf AutomaticSegmentation
        AddHandler ManageDeclare.projDBManage.DrawingFrameSegmentation, AddressOf DrawFrameSegmentation
        AddHandler ManageDeclare.projDBManage.GetFiles, AddressOf GetFiles
        AddHandler ManageDeclare.projDBManage.DrawingOverlayEnd, AddressOf LoadTreeList
        AddHandler ManageDeclare.projDBManage.ImportDwg, AddressOf ImportDwg
        AddHandler ManageDeclare.projDBManage.ChangeWorkName, AddressOf ChangeWorkName
        AddHandler ManageDeclare.projDBManage.RequestUpdateDrawingNode, AddressOf RequestUpdateDrawingNode

        ManageDeclare.pCxDrawingManageDb.LoadDrawingView(tvwDrawingList)
    End Sub
#End Region

    ''' <summary>
    ''' Re-selects the current node so AfterSelect runs again and refreshes the menus, layer
    ''' visibility and outline lines. The selection is cleared first because in WinForms, assigning
    ''' the node that is already selected raises no AfterSelect. If nothing was selected, nothing
    ''' ends up selected.
    ''' </summary>
    Private Sub LoadTreeList()
        Dim node As TreeNode = tvwDrawingList.SelectedNode
        tvwDrawingList.SelectedNode = Nothing
        tvwDrawingList.SelectedNode = node
        tvwDrawingList.SelectedNode = tvwDrawingList.SelectedNode


    End Sub

    ''' <summary>
    ''' Selects the first node in the top two levels whose text equals the requested name exactly.
    ''' The check is case-sensitive and looks only at direct children of each root, not at the roots
    ''' themselves or at deeper segment nodes. Selecting the node fires AfterSelect; a Nothing name
    ''' or a missing match changes nothing.
    ''' </summary>
    Private Sub RequestUpdateDrawingNode(ByVal obj As Object, ByVal e As RenraRio.CxEvent.RequestUpdateDrawingManagerEventArgs)

        If e.NodeDwgName Is Nothing Then Return
        For Each node As TreeNode In tvwDrawingList.Nodes
            For Each child As TreeNode In node.Nodes
                If child.Text = e.NodeDwgName Then
                    tvwDrawingList.SelectedNode = child
                    Return
                End If
            Next
        Next

    End Sub

#Region "操作属性"
    Private Sub tvwDrawingList_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwDrawingList.AfterSelect
        If e.Node Is Nothing Then Return
        ' Records the newly selected node as the active drawing node before any level-specific
        ' handling, so this also happens for the root.
        ManageDeclare.projUiManage.ActivityDwgNode.SetDwgNode((tvwDrawingList.SelectedNode))
        ' Level 0 (the project) allows only import, clears NodeName and returns after
        ' ChangeTreeList, because a root has no drawing whose layers could be shown. Level 1
        ' enables every drawing operation. Levels 2 and deeper match no case, so the menus keep
        ' whatever state the last root or drawing selection left them in.
        Select Case e.Node.Level
            Case 0
                RenraRio.DbManager.NodeName = ""

                Me.tsrMnuDrawingImport.Visible = True

                Me.tsrMnuDrawingMoveUp.Visible = False
                Me.barBtnDrawingMoveUp.Enabled = False

                Me.tsrMnuDrawingMoveDown.Visible = False
                Me.barBtnDrawingMoveDown.Enabled = False

                Me.tsrMnuDrawingDelete.Visible = False
                Me.barBtnDrawingDelete.Enabled = False

                Me.tsrMnuSplitDrawing.Visible = False

                Me.tsrMnuGetPlanBorder.Visible = False
                Me.tsrMnuRemoveDrawingChildNodes.Visible = False
                Me.tsmDeleChildNodes.Visible = False

                ManageDeclare.pCxDrawingManageDb.ChangeTreeList(e.Node.Text)
                Return
            Case 1
                RenraRio.DbManager.NodeName = e.Node.Text

                Me.tsrMnuDrawingImport.Visible = True

                Me.tsrMnuDrawingMoveUp.Visible = True
                Me.barBtnDrawingMoveUp.Enabled = True

                Me.tsrMnuDrawingMoveDown.Visible = True
                Me.barBtnDrawingMoveDown.Enabled = True

                Me.tsrMnuDrawingDelete.Visible = True
                Me.barBtnDrawingDelete.Enabled = True

                Me.tsrMnuSplitDrawing.Visible = True

                Me.tsrMnuGetPlanBorder.Visible = True
                Me.tsrMnuRemoveDrawingChildNodes.Visible = False
                tsmDeleChildNodes.Visible = True
        End Select


        ' Climbs from the selected node to its level-1 ancestor, the drawing it belongs to. For
        ' example, a level-3 segment node goes up twice. This loop is only reached for levels 1
        ' and up, because level 0 returned above.
        Dim drawingParentNode As TreeNode = e.Node
        While Not (drawingParentNode.Level = 1)
            drawingParentNode = drawingParentNode.Parent
        End While

        ManageDeclare.pCxDrawingManageDb.ChangeTreeList(e.Node.Text)

        ' Looks up the drawing record by the tree text. The code expects every level-1 node's text
        ' to match exactly one drawing name in the project database.
        Dim drawingDb As RenraRio.DB.Drawing = ManageDeclare.projDBManage.ProjectDb.GetDrawingByName(drawingParentNode.Text)

        Dim drawingId As Long = drawingDb.ID
        ' Shows the layers tied to this drawing's ID, which are the layers created when OpenFile
        ' imported the file under a name built from that ID.
        RenraRio.LayerManager.SetLayerVisibleById(ManageDeclare.projDBManage.DrawingCadObj, drawingId)

        '加载衬砌的外包络线或设计方的展开轮廓线
        ManageDeclare.pCxDrawingManageDb.drawingLineCoor()

        '设置当前活动节点
        RenraRio.DbUpdateUtil.SetActivityDrawingManager()
        ' Tells other listeners that the active drawing changed; this runs after the active node
        ' and layers are set, so they see the new state.
        ManageDeclare.projDBManage.RaiseChangeDwgOp(Me, New RenraRio.CxEvent.ChangeDwgOpEventArgs)
    End Sub

    ''' <summary>
    ''' Double-clicking a node starts an in-place label edit; AfterLabelEdit then decides whether
    ''' the new text is kept.
    ''' </summary>
    Private Sub tvwDrawingList_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwDrawingList.NodeMouseDoubleClick
        Call e.Node.BeginEdit()
    End Sub

    ''' <summary>
    ''' e.Label is Nothing when the user leaves the edit without changes. Blank text is refused with
    ''' a message, and text equal to the current label after trimming is cancelled without touching
    ''' the database. Otherwise the node's Name, which must hold a numeric node ID, is passed with
    ''' the new label to newUpdateDrawingNodeName. If that call fails, the edit is cancelled so the
    ''' tree keeps the old text.
    ''' </summary>
    Private Sub tvwDrawingList_AfterLabelEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles tvwDrawingList.AfterLabelEdit
        If e.Label Is Nothing Then Return
        If e.Label.Trim = "" Then
            MsgBox("不能将结点文字设置为空")
            e.CancelEdit = True
            Return
        End If
        If e.Node.Text.Trim() = e.Label.Trim() Then
            e.CancelEdit = True
            Return
        End If
        If ManageDeclare.pCxDrawingManageDb.newUpdateDrawingNodeName(CInt(e.Node.Name), e.Label) Then
            If e.Node.Level = 1 Then
                dwgFileName = e.Label
            End If
        Else
            e.CancelEdit = True
        End If
    End Sub

    ''' <summary>
    ''' Shared by the toolbar button and the context menu. The project root cannot be deleted. For
    ''' other nodes, after a confirmation whose default answer is No, the code removes border
    ''' graphics from the computation CAD control, then the drawing's entities from the drawing CAD
    ''' control, then the database node. The tree node is removed only if the database delete
    ''' succeeds. loadTreeList(False) runs even if the user answers No.
    ''' </summary>
    Private Sub barBtnDrawingDelete_ItemClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles barBtnDrawingDelete.ItemClick, tsrMnuDrawingDelete.Click

        If tvwDrawingList.SelectedNode Is Nothing Then Return

        Dim drawNode As TreeNode = tvwDrawingList.SelectedNode

        If drawNode.Level = 0 Then
            MessageBox.Show(Me, "无法删除工程名称结点！", "删除失败", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            If (MessageBox.Show(Me, "将删除名为“" & drawNode.Text() & "”的图纸，是否确认删除？", "删除确认", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = DialogResult.Yes) Then
                ' The border entity IDs are collected from the node ID and level before the node
                ' record is deleted, since they are looked up through that node.
                Dim borderList As List(Of Long) = ManageDeclare.pCxDrawingManageDb.newGetDeleBorderById(CInt(drawNode.Name), drawNode.Level)
                For Each entity As Long In borderList
                    BelneVia.MxDbOperation.DeleteBaseGraphyById(ManageDeclare.projDBManage.CptCadObj, entity)
                Next
                Dim ddId As RenraRio.DB.Drawing = ManageDeclare.projDBManage.ProjectDb.GetDrawingByName(drawNode.Text)
                ' A segment node below level 1 usually has a text that matches no drawing; in that
                ' case no drawing entities are deleted, only borders and the node.
                If Not ddId Is Nothing Then
                    RenraRio.LayerManager.DeleteEntitys(ManageDeclare.projDBManage.DrawingCadObj, ddId.ID)
                End If

                If ManageDeclare.pCxDrawingManageDb.newDeleteDrawingNodeById(CInt(drawNode.Name), drawNode.Level) Then
                    drawNode.Remove()
                End If
                ' Raised after both CAD controls and the database have been updated, so listeners
                ' see the final state.
                ManageDeclare.projDBManage.RaiseDeleteDrawingNodeEnd()

                ' When the root's drawing list has no drawings left, the project is flagged as new
                ' again and the bar items are refreshed, returning the interface to its
                ' empty-project state.
                If ManageDeclare.projDBManage.ProjectDb.DrawingDrawingList(0).DrawingDrawings.Count = 0 Then
                    ManageDeclare.projDBManage.ProjectDb.IsNewProject = True
                    ManageDeclare.projUiManage.BarItemManage.FloorChanged()
                End If
            End If

            ManageDeclare.pCxDrawingManageDb.loadTreeList(False)
        End If

    End Sub

    ''' <summary>
    ''' Deletes the selected node's drawing entities and its database node, and removes it from the
    ''' tree if the delete succeeds. Unlike the delete command, there is no confirmation, no border
    ''' cleanup and no event. It expects a node to be selected.
    ''' </summary>
    Public Sub removeCad()
        Dim drawNode As TreeNode = tvwDrawingList.SelectedNode

        '/////////////////////////删除cad
        Dim ddId As RenraRio.DB.Drawing = ManageDeclare.projDBManage.ProjectDb.GetDrawingByName(drawNode.Text)
        If Not ddId Is Nothing Then
            RenraRio.LayerManager.DeleteEntitys(ManageDeclare.projDBManage.DrawingCadObj, ddId.ID)
        End If

        If ManageDeclare.pCxDrawingManageDb.newDeleteDrawingNodeById(CInt(drawNode.Name), drawNode.Level) Then
            drawNode.Remove()
        End If
    End Sub
    ''' <summary>
    ''' Does the same as the level-1 part of AfterSelect, but starting from a drawing name. It
    ''' leaves the tree selection and the menus alone. NodeName must match a drawing in the project
    ''' database.
    ''' </summary>
    Public Sub changeNode(ByVal NodeName As String)
        '加载设计方的展开轮廓线
        ManageDeclare.pCxDrawingManageDb.ChangeTreeList(NodeName)

        Dim drawingDb As RenraRio.DB.Drawing = ManageDeclare.projDBManage.ProjectDb.GetDrawingByName(NodeName)

        Dim drawingId As Long = drawingDb.ID
        RenraRio.LayerManager.SetLayerVisibleById(ManageDeclare.projDBManage.DrawingCadObj, drawingId)

        '加载衬砌的外包络线或设计方的展开轮廓线
        ManageDeclare.pCxDrawingManageDb.drawingLineCoor()

        '设置当前活动节点
        RenraRio.DbUpdateUtil.SetActivityDrawingManager()
        ManageDeclare.projDBManage.RaiseChangeDwgOp(Me, New RenraRio.CxEvent.ChangeDwgOpEventArgs)
    End Sub
    ''' <summary>
    ''' Acts only when the root is selected. After a warning confirmation, it deletes border
    ''' graphics for the whole project, then every child node in the database. If that succeeds, it
    ''' zooms to the full extent and clears the tree's children. For any other level, it only
    ''' reloads the tree.
    ''' </summary>
    Private Sub tsrMnuRemoveDrawingChildNodes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsrMnuRemoveDrawingChildNodes.Click

        If tvwDrawingList.SelectedNode Is Nothing Then Return

        Dim drawParentNode As TreeNode = tvwDrawingList.SelectedNode
        Dim deleBorderList As List(Of Long) = Nothing
        If drawParentNode.Level = 0 Then
            If (MessageBox.Show(Me, "将在图纸树结点“" & drawParentNode.Text & "”下删除所有CAD图形，是否确认删除？", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes) Then

                '清空rxd CAD图形的相关信息
                deleBorderList = ManageDeclare.pCxDrawingManageDb.newGetDeleBorderById(CInt(drawParentNode.Name), drawParentNode.Level)
                For Each entity As Long In deleBorderList
                    BelneVia.MxDbOperation.DeleteBaseGraphyById(ManageDeclare.projDBManage.CptCadObj, entity)
                Next
                '清空cad图形的图元

                If ManageDeclare.pCxDrawingManageDb.newDeleteDrawingChildNodesById(CInt(drawParentNode.Name), drawParentNode.Level) Then
                    If drawParentNode.Level = 0 Then
                        ' Sends the zoom command text as if it were typed; the trailing carriage
                        ' return works like pressing Enter, so the command runs.
                        ManageDeclare.projDBManage.DrawingCadObj.SendStringToExecute("zoom a" + vbCr)
                    End If
                    drawParentNode.Nodes.Clear()
                End If
                ManageDeclare.projDBManage.RaiseDeleteDrawingNodeEnd()
            End If
        End If
        ManageDeclare.pCxDrawingManageDb.loadTreeList(False)
    End Sub

    ''' <summary>
    ''' For a selected drawing (level 1) it deletes that drawing's segmentation: border graphics,
    ''' then child nodes in the database. The outline lines are then removed before being drawn
    ''' again, so the old ones do not stay on screen beside the new ones. The tree itself is
    ''' refreshed by the loadTreeList call at the end rather than edited here.
    ''' </summary>
    Private Sub tsmDeleChildNodes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmDeleChildNodes.Click
        If tvwDrawingList.SelectedNode Is Nothing Then Return

        Dim drawParentNode As TreeNode = tvwDrawingList.SelectedNode
        Dim deleBorderList As List(Of Long) = Nothing
        If drawParentNode.Level = 1 Then
            If (MessageBox.Show(Me, "将在图纸树结点“" & drawParentNode.Text & "”下删除所有分段信息，是否确认删除？", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes) Then

                '清空rxd CAD图形的相关信息
                deleBorderList = ManageDeclare.pCxDrawingManageDb.newGetDeleBorderById(CInt(drawParentNode.Name), drawParentNode.Level)
                For Each entity As Long In deleBorderList
                    BelneVia.MxDbOperation.DeleteBaseGraphyById(ManageDeclare.projDBManage.CptCadObj, entity)
                Next
                '清空cad图形的图元

                If ManageDeclare.pCxDrawingManageDb.newDeleteDrawingChildNodesById(CInt(drawParentNode.Name), drawParentNode.Level) Then
                    ManageDeclare.pCxDrawingManageDb.deleteLineCoor()
                    ManageDeclare.pCxDrawingManageDb.drawingLineCoor()

                End If
                ManageDeclare.projDBManage.RaiseDeleteDrawingNodeEnd()
            End If
        End If
        ManageDeclare.pCxDrawingManageDb.loadTreeList(False)
    End Sub

    ''' <summary>
    ''' Renaming goes through the same label-edit path as a double-click, so AfterLabelEdit checks
    ''' it the same way.
    ''' </summary>
    Private Sub barBtnDrawingRename_ItemClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles barBtnDrawingRename.ItemClick, tsrMnuDrawingRename.Click
        If tvwDrawingList.SelectedNode Is Nothing Then Return

        tvwDrawingList.SelectedNode.BeginEdit()
    End Sub

    ''' <summary>
    ''' Swaps the selected node with its previous sibling. The database move is done first, and the
    ''' tree changes only if it succeeds. The source node object stays in the tree, so the selection
    ''' stays on it.
    ''' </summary>
    Private Sub barBtnDrawingMoveUp_ItemClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles barBtnDrawingMoveUp.ItemClick, tsrMnuDrawingMoveUp.Click
        If tvwDrawingList.SelectedNode Is Nothing OrElse tvwDrawingList.SelectedNode.Level = 0 OrElse tvwDrawingList.SelectedNode.Index = 0 Then
            Return
        End If


        Dim sourceNode As TreeNode = tvwDrawingList.SelectedNode
        Dim targetNode As TreeNode = sourceNode.Parent.Nodes.Item(sourceNode.Index - 1)
        Dim targetIndex As Integer = sourceNode.Index
        ' The previous sibling is cloned along with its subtree. Its expansion state is copied by
        ' hand below so the clone looks the same as the node it replaces.
        Dim newNode As TreeNode = targetNode.Clone()

        If targetNode.IsExpanded Then newNode.Expand()

        If ManageDeclare.pCxDrawingManageDb.newMoveDrawingNode(CInt(sourceNode.Name), CInt(targetNode.Name), True, sourceNode.Level, targetNode.Level) Then
            ' Worked example: the source is at index 3 and the target at index 2. Removing the
            ' target moves the source to index 2, and the clone is inserted at 3, so the two have
            ' swapped places.
            targetNode.Remove()
            sourceNode.Parent.Nodes.Insert(targetIndex, newNode)
        End If
    End Sub

    ''' <summary>
    ''' Swaps the selected non-root node with its next sibling. The database move runs first, with
    ''' False meaning downward, as opposed to True in the move-up handler.
    ''' </summary>
    Public Sub barBtnDrawingMoveDown_ItemClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles barBtnDrawingMoveDown.ItemClick, tsrMnuDrawingMoveDown.Click
        If tvwDrawingList.SelectedNode Is Nothing OrElse tvwDrawingList.SelectedNode.Level = 0 Then
            Return
        End If

        Dim sourceNode As TreeNode = tvwDrawingList.SelectedNode
        Dim targetIndex As Integer = sourceNode.Index
        Dim nodes As TreeNodeCollection = sourceNode.Parent.Nodes

        ' An index of Count - 1 means the node is already last, so there is nothing below it to
        ' swap with.
        If sourceNode.Index = nodes.Count - 1 Then
            Return
        End If

        Dim targetNode As TreeNode = nodes.Item(sourceNode.Index + 1)
        Dim newNode As TreeNode = targetNode.Clone()

        If targetNode.IsExpanded Then newNode.Expand()
        If ManageDeclare.pCxDrawingManageDb.newMoveDrawingNode(CInt(sourceNode.Name), CInt(targetNode.Name), False, sourceNode.Level, targetNode.Level) Then
            ' Worked example: the source is at index 2 and the target at index 3. Removing the
            ' target leaves the source at 2, and inserting the clone at 2 pushes the source to 3.
            targetNode.Remove()
            If sourceNode.Level = 0 Then
                tvwDrawingList.Nodes.Insert(targetIndex, newNode)
            Else
                sourceNode.Parent.Nodes.Insert(targetIndex, newNode)
            End If
        End If
    End Sub

    Private Sub tsrMnuExpandAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsrMnuExpandAll.Click
        Me.tvwDrawingList.ExpandAll()
    End Sub

    Private Sub tsrMnuCollapseAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsrMnuCollapseAll.Click
        Me.tvwDrawingList.CollapseAll()
    End Sub

    ''' <summary>
    ''' Shows the context menu at the cursor on a right-click, unless the bar items are locked. A
    ''' right-click does not change SelectedNode in a WinForms TreeView, so the menu items act on
    ''' the node that was selected before.
    ''' </summary>
    Private Sub tvwDrawingList_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwDrawingList.NodeMouseClick
        If (e.Button = System.Windows.Forms.MouseButtons.Right) Then
            If ManageDeclare.projUiManage.BarItemManage.IsLock Then
                Return
            End If
            cmsDawingList.Show(MousePosition)
        End If
    End Sub

    ''' <summary>
    ''' Passes an empty path so the file dialog's initial directory stays as it is.
    ''' </summary>
    Private Sub tsrMnuDrawingImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsrMnuDrawingImport.Click
        GetFiles(Nothing, New RenraRio.CxEvent.GetFilesEventArgs(""))
    End Sub

    ''' <summary>
    ''' Splitting needs at least one imported drawing. If there is none, the user is told and the
    ''' import dialog opens instead, and splitting does not continue after the import. Otherwise the
    ''' split-naming form runs as a command on the drawing CAD control, with the main form and False
    ''' as its arguments.
    ''' </summary>
    Private Sub tsrMnuSplitDrawing_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsrMnuSplitDrawing.Click
        If (ManageDeclare.projDBManage.ProjectDb.GetDrawings().Count = 0) Then
            MsgBox("请先导入图纸!", MsgBoxStyle.OkOnly, "提示")
            GetFiles(Nothing, New RenraRio.CxEvent.GetFilesEventArgs(""))
            Return
        End If
        BelneVia.Command.ExcuteCmdManager.Excute(ManageDeclare.projDBManage.DrawingCadObj, GetType(frmSetSplitDrawingName), New Object() {ManageDeclare.projUiManage.MainForm, False})
    End Sub

    ''' <summary>
    ''' Same guard as splitting; with drawings present it runs the AutoSegmentation command on the
    ''' drawing CAD control.
    ''' </summary>
    Private Sub barLargeBtnPlanBorder_ItemClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsrMnuGetPlanBorder.Click
        If (ManageDeclare.projDBManage.ProjectDb.GetDrawings().Count = 0) Then
            MsgBox("请先导入图纸!", MsgBoxStyle.OkOnly, "提示")
            GetFiles(Nothing, New RenraRio.CxEvent.GetFilesEventArgs(""))
            Return
        End If
        BelneVia.Command.ExcuteCmdManager.Excute(ManageDeclare.projDBManage.DrawingCadObj, GetType(AutoSegmentation))

    End Sub
#End Region

#Region "接口"

    ''' <summary>
    ''' Moves a batch segmentation on to the node's next sibling. The chain stops when there is no
    ''' next sibling, when the sibling's text matches no drawing, or when that drawing has no stored
    ''' file. Otherwise it opens the stored file, takes the database bounds and runs
    ''' PlaneSegmentation across them. It passes itself and the new node, so the command can call
    ''' Change again for the node after that.
    ''' </summary>
    Public Sub Change(ByVal node As System.Windows.Forms.TreeNode) Implements ChangeInterface1.Change

        Dim newNode As TreeNode = node.NextNode

        If newNode Is Nothing Then
            Return
        End If

        Dim nextDrawing As RenraRio.DB.Drawing = ManageDeclare.projDBManage.ProjectDb.GetDrawingByName(newNode.Text)
        If nextDrawing Is Nothing Then
            Return
        End If

        If ManageDeclare.projDBManage.FileManager.ContainsCustomFile(nextDrawing.ID) Then

            dwgFileName = newNode.Text
            ManageDeclare.projDBManage.FileManager.OpenCustomMxg(ManageDeclare.projDBManage.DrawingCadObj, nextDrawing.ID)
            '获取图纸边界
            Dim planBorderCmd As New GetPlanBorder(ManageDeclare.projDBManage.DrawingCadObj, tvwDrawingList, "图纸边界")
            ' A VB array declared with upper bound 3 has four elements, 0 to 3. They receive the
            ' bounds, and elements 0 and 1 and elements 2 and 3 form the two corner points.
            Dim _Limit(3) As Double
            ManageDeclare.projDBManage.DrawingCadObj.GetMcDbDatabaseBound(_Limit(0), _Limit(1), _Limit(2), _Limit(3))

            Dim point1 As MxDrawXLib.MxDrawPoint = MxGraphic.GraphicConstruct.ConstructPoint(_Limit(0), _Limit(1), 0)
            Dim point2 As MxDrawXLib.MxDrawPoint = MxGraphic.GraphicConstruct.ConstructPoint(_Limit(2), _Limit(3), 0)
            planBorderCmd.mChangeInterface1 = Me

            planBorderCmd.mCurrceNode = newNode

            planBorderCmd.PlaneSegmentation(point1, point2)
        End If

    End Sub


#End Region

    ''' <summary>
    ''' Handler for the automatic segmentation event; e.IsSuc is set to False to report failure or
    ''' cancellation to whoever raised it. On the root, a Yes answer segments the first drawing, and
    ''' the Change callback carries the work through the rest. On any other node, the user chooses
    ''' between drawing the border by hand and using the whole drawing's bounds.
    ''' </summary>
    Sub AutomaticSegmentation(ByVal obj As Object, ByVal e As RenraRio.CxEvent.AutomaticSegmentationArgs)

        If Me.tvwDrawingList.SelectedNode Is Nothing Then
            MsgBox("请先选中相关图纸树节点.", MsgBoxStyle.OkOnly, "提示")
            e.IsSuc = False
            Return
        End If
        If Me.tvwDrawingList.SelectedNode.Level = 0 Then

            Dim userIns As MsgBoxResult = MsgBox("是否对下属所有图纸进行分段?", MsgBoxStyle.YesNo, "提示")

            If userIns = MsgBoxResult.Yes Then

                ' A root with no drawings returns without changing e.IsSuc, so the caller keeps
                ' whatever value it set.
                If Me.tvwDrawingList.SelectedNode.Nodes.Count = 0 Then
                    Return
                End If
                Dim firstDrawing = ManageDeclare.projDBManage.ProjectDb.GetDrawingByName(Me.tvwDrawingList.SelectedNode.Nodes(0).Text)

                If firstDrawing Is Nothing Then
                    e.IsSuc = False
                    Exit Sub
                End If
                '打开选择的组别对
                If ManageDeclare.projDBManage.FileManager.ContainsCustomFile(firstDrawing.ID) Then

                    dwgFileName = Me.tvwDrawingList.SelectedNode.Nodes(0).Text
                    ManageDeclare.projDBManage.FileManager.OpenCustomMxg(ManageDeclare.projDBManage.DrawingCadObj, firstDrawing.ID)

                    '获取图纸边界
                    Dim planBorderCmd As New GetPlanBorder(ManageDeclare.projDBManage.DrawingCadObj, Me.tvwDrawingList, "图纸边界")
                    Dim _Limit(3) As Double
                    ManageDeclare.projDBManage.DrawingCadObj.GetMcDbDatabaseBound(_Limit(0), _Limit(1), _Limit(2), _Limit(3))

                    Dim point1 As MxDrawXLib.MxDrawPoint = MxGraphic.GraphicConstruct.ConstructPoint(_Limit(0), _Limit(1), 0)
                    Dim point2 As MxDrawXLib.MxDrawPoint = MxGraphic.GraphicConstruct.ConstructPoint(_Limit(2), _Limit(3), 0)
                    planBorderCmd.mChangeInterface1 = Me

                    planBorderCmd.mCurrceNode = Me.tvwDrawingList.SelectedNode.Nodes(0)

                    ' Only the first drawing is started here; the callback and mCurrceNode let the
                    ' command reach the following siblings through Change.
                    planBorderCmd.PlaneSegmentation(point1, point2)
                Else
                    e.IsSuc = False
                End If

            ElseIf userIns = MsgBoxResult.No Then
                e.IsSuc = False
                Exit Sub
            End If

        Else
            ManageDeclare.projUiManage.GuidanceTool.SetInfo("分段边界绘制")
            Dim tipFrm As New TipFrm("分段边界绘制", 160, ManageDeclare.projUiManage.MainForm)
            tipFrm.Show(ManageDeclare.projUiManage.MainForm)

            Dim SpliteMsgForm As New SpliteMsgForm("是否手动设置分段边界？", "分段边界绘制", "通过测量的建筑限界设置", Nothing, ManageDeclare.projUiManage.MainForm)

            SpliteMsgForm.ShowDialog(Me)

            ' The current CAD selection is cleared after the modal dialog closes and before any
            ' border command starts.
            ManageDeclare.projDBManage.DrawingCadObj.ClearCurrentSelect()

            ' The tip window is only flagged to close here; it was shown before the dialog so it
            ' stayed visible while the user chose.
            tipFrm.ToClose = True
            If SpliteMsgForm.result = MsgBoxResult.Yes Then
                ManageDeclare.projUiManage.GuidanceTool.SetInfo("建筑限界绘制")
                ' Yes starts an interactive plan-border command on the tree, in which the user
                ' draws the boundary.
                BelneVia.Command.ExcuteCmdManager.DoCommand(New GetPlanBorder(ManageDeclare.projDBManage.DrawingCadObj, Me.tvwDrawingList, "图纸边界"), Me.tvwDrawingList)

            ElseIf SpliteMsgForm.result = MsgBoxResult.No Then

                ' No segments across the full database bounds of the open drawing. No callback or
                ' current node is set, so this covers only this drawing and does not move on to
                ' later ones.
                Dim planBorderCmd As New GetPlanBorder(ManageDeclare.projDBManage.DrawingCadObj, Me.tvwDrawingList, "图纸边界")
                Dim _Limit(3) As Double
                ManageDeclare.projDBManage.DrawingCadObj.GetMcDbDatabaseBound(_Limit(0), _Limit(1), _Limit(2), _Limit(3))

                Dim point1 As MxDrawXLib.MxDrawPoint = MxGraphic.GraphicConstruct.ConstructPoint(_Limit(0), _Limit(1), 0)
                Dim point2 As MxDrawXLib.MxDrawPoint = MxGraphic.GraphicConstruct.ConstructPoint(_Limit(2), _Limit(3), 0)
                planBorderCmd.PlaneSegmentation(point1, point2)
            Else
                ManageDeclare.projUiManage.GuidanceTool.SetInfo("命令已取消...")
                e.IsSuc = False

            End If
        End If

    End Sub


    ''' <summary>
    ''' Handler for the drawing-frame segmentation event. After the dialog, both the Yes and No
    ''' answers run GetDrawingFrameBorder through the command manager with the tree and e; they
    ''' differ only in the 0 or 1 passed to DoCommand. Any other result marks the event as failed.
    ''' </summary>
    Sub DrawFrameSegmentation(ByVal obj As Object, ByVal e As RenraRio.CxEvent.DrawingFrameSegmentationArgs)

        If Me.tvwDrawingList.SelectedNode Is Nothing Then
            MsgBox("请先选中相关图纸树节点.", MsgBoxStyle.OkOnly, "提示")
            Return
        End If

        ManageDeclare.projUiManage.GuidanceTool.SetInfo("图幅分段边界绘制")
        Dim tipFrm As New TipFrm("图幅分段边界绘制", 160, ManageDeclare.projUiManage.MainForm)
        tipFrm.Show(ManageDeclare.projUiManage.MainForm)

        Dim SpliteMsgForm As New SpliteMsgForm("该图纸导入时，是否已对图幅设定过分段？", "分段边界绘制", "已设定", Nothing, ManageDeclare.projUiManage.MainForm)

        SpliteMsgForm.ShowDialog(Me)

        ManageDeclare.projDBManage.DrawingCadObj.ClearCurrentSelect()
        tipFrm.ToClose = True

        If SpliteMsgForm.result = MsgBoxResult.Yes Then
            ManageDeclare.projUiManage.GuidanceTool.SetInfo("建筑限界绘制")
            BelneVia.Command.ExcuteCmdManager.DoCommand(New GetDrawingFrameBorder(ManageDeclare.projDBManage.DrawingCadObj, Me.tvwDrawingList, "图幅边界"), Me.tvwDrawingList, 0, e)

        ElseIf SpliteMsgForm.result = MsgBoxResult.No Then
            BelneVia.Command.ExcuteCmdManager.DoCommand(New GetDrawingFrameBorder(ManageDeclare.projDBManage.DrawingCadObj, Me.tvwDrawingList, "图幅边界"), Me.tvwDrawingList, 1, e)
        Else

            ManageDeclare.projUiManage.GuidanceTool.SetInfo("命令已取消...")
            e.IsSuc = False

        End If


    End Sub


    ''' <summary>
    ''' Opens the multi-file import dialog and queues every chosen path before starting the import
    ''' chain. e is converted to GetFilesEventArgs, so callers must pass that type; an empty path
    ''' keeps the dialog's previous initial directory.
    ''' </summary>
    Sub GetFiles(ByVal obj As Object, ByVal e As RenraRio.CxEvent.CxEventArgs)

        Dim eArg As RenraRio.CxEvent.GetFilesEventArgs = e

        ManageDeclare.projUiManage.GuidanceTool.SetInfo("导入图纸")

        ' Clearing FileName stops the last picked file from being filled in again.
        Me.ofdDrawing.FileName = ""

        If Not eArg.path = "" Then
            Me.ofdDrawing.InitialDirectory = eArg.path
        End If

        If Me.ofdDrawing.ShowDialog(ManageDeclare.projUiManage.MainForm) = Windows.Forms.DialogResult.OK Then

            For Each iFileName As String In Me.ofdDrawing.FileNames
                lisFileName.Add(iFileName)
            Next
            ImportDwg()
        End If

        ManageDeclare.projUiManage.GuidanceTool.SetInfo("命令已取消...")

    End Sub

    ''' <summary>
    ''' Takes the oldest queued path and imports it; an empty queue ends the chain. It is also
    ''' subscribed to the ImportDwg event, so raising that event continues with the next queued
    ''' file.
    ''' </summary>
    Sub ImportDwg()

        If lisFileName.Count = 0 Then
            Exit Sub
        End If

        Dim fileName As String = lisFileName(0)
        lisFileName.RemoveAt(0)

        OpenFile(fileName)

    End Sub


#Region "导入图纸"
    ''' <summary>
    ''' Copies the root drawing list's name from the project database onto the tree's root node.
    ''' </summary>
    Sub ChangeWorkName()
        '更改工程名称
        Me.tvwDrawingList.Nodes(0).Text = ManageDeclare.projDBManage.ProjectDb.DrawingDrawingList(0).Name

    End Sub


    ''' <summary>
    ''' Imports one drawing file. It finds or creates its level-1 node, imports the file into the
    ''' drawing CAD control, unlocks every layer, turns multi-line texts and attribute definitions
    ''' into plain texts, stamps the drawing ID and saves. Finally it either opens the naming dialog
    ''' or moves on to the next queued file.
    ''' </summary>
    Public Sub OpenFile(ByVal pFileNames As String)
        '- 如果发现已导入该图纸，需重新输入新的文件名
        '- 读取cad中的图层，解除锁定状态
        '- 将【TZ】文字转为code-233的文字
        '- 属性块，将属性值改为文字
        Dim lastNode As TreeNode = Nothing

        ' The node name is the file name without its folder or extension; for example, a path
        ' ending in Tunnel.dwg gives Tunnel.
        Dim eFileName As String = System.IO.Path.GetFileNameWithoutExtension(pFileNames)


        ' Only the root's direct children are compared, so a matching name on a deeper segment
        ' node does not count as already imported.
        For Each eNodeDrawing As TreeNode In Me.tvwDrawingList.Nodes(0).Nodes
            If eNodeDrawing.Text = eFileName Then
                lastNode = eNodeDrawing
                Exit For
            End If
        Next

        If Not lastNode Is Nothing Then
            ' Cancel skips this file and goes straight on to the next queued one. OK resets the
            ' existing node and reloads the tree before importing again into the same drawing
            ' record.
            If (MessageBox.Show(Me, "已存在名称为“" & eFileName & "”的图纸，是否重新导入？", "重新导入", MessageBoxButtons.OKCancel) = DialogResult.Cancel) Then
                ImportDwg()
                Return
            End If
            ManageDeclare.pCxDrawingManageDb.newResetDrawingNameNodeById(CInt(lastNode.Name), lastNode.Level, lastNode)
            ManageDeclare.pCxDrawingManageDb.loadTreeList(False)
        Else
            ManageDeclare.pCxDrawingManageDb.newAddDrawingNameNode(eFileName, Me.tvwDrawingList.Nodes(0))
            ' The new node is taken as the root's last child, which relies on
            ' newAddDrawingNameNode appending it at the end.
            lastNode = Me.tvwDrawingList.Nodes(0).Nodes(Me.tvwDrawingList.Nodes(0).Nodes.Count - 1)
        End If
        Me.tvwDrawingList.Nodes(0).Expand()

        dwgFileName = eFileName

        Dim lastDrawing As RenraRio.DB.Drawing = ManageDeclare.projDBManage.ProjectDb.GetDrawingByName(lastNode.Text)
        ' The import name is built from the drawing ID, for example ID 7 gives "CxDwgDrawing_7", so
        ' each drawing gets its own layers, found by "_" and its ID as LayerManager shows and
        ' deletes a drawing's layers.
        BelneVia.MxDbOperation.ImportDwgToMxCadObj(ManageDeclare.projDBManage.DrawingCadObj, pFileNames, "CxDwgDrawing_" + CStr(lastDrawing.ID))

        ' Switches to the Model layout before the database is read, so the iteration and
        ' conversions below run against it.
        ManageDeclare.projDBManage.DrawingCadObj.SetCurrentLayout("Model")

        Dim dwgDb As MxDrawXLib.MxDrawDatabase = ManageDeclare.projDBManage.DrawingCadObj.GetDatabase()


        ' Every layer is unlocked, so the conversion steps that follow can erase and replace
        ' entities on any layer.
        Dim layerTableIterator As MxDrawXLib.MxDrawLayerTableIterator = dwgDb.GetLayerTable().NewIterator()
        layerTableIterator.Start(True, True)
        Dim layerTableRecord As MxDrawXLib.MxDrawLayerTableRecord
        While (False = layerTableIterator.Done())
            layerTableRecord = layerTableIterator.GetRecord()
            layerTableRecord.IsLocked = False
            layerTableIterator.Step(True, True)
        End While

        'NO34：将【TZ】字符串替换为code-233

        MTextToTexts()

        'NO8:处理属性块的属性值
        AttributeTextToTexts()

        ' The modified flag is cleared after all the conversions, and the drawing ID is written as
        ' the database remark before saving. The saved file can then be tied back to its drawing
        ' record.
        MxCadSystemVar.SetBlnSysVar(ManageDeclare.projDBManage.DrawingCadObj, MxCadSystemVar.MxblnSysVarName.IsModified, False)

        BelneVia.MxDbOperation.SetDatabaseRemark(ManageDeclare.projDBManage.DrawingCadObj, lastDrawing.ID.ToString)

        ' A failed save only shows a message; the import still goes on to update the caption and
        ' the selection.
        If (Not (ManageDeclare.projDBManage.FileManager.SaveMxg(ManageDeclare.projDBManage.DrawingCadObj))) Then
            MsgBox("图纸保存失败！")
        End If
        ' The form caption shows the project path and the name of the drawing just imported.
        Me.Text = "工程 - " + ManageDeclare.projDBManage.ProjectPath + " - " + " 图纸 " + "[" + eFileName + "]"


        ' Selecting the node fires AfterSelect, which shows the new drawing's layers and raises
        ' ChangeDwgOp.
        Me.tvwDrawingList.SelectedNode = lastNode

        Dim tzEntitys() As MxDrawXLib.MxDrawEntity = MxGraphic.GraphicFilter.GetTzEntity(ManageDeclare.projDBManage.DrawingCadObj)
        ' If any TZ entities are found, the chain pauses on a modeless dialog that is given their
        ' count and the drawing node; the next queued file is not started from here. Without them,
        ' the next file is imported straight away.
        If Not tzEntitys Is Nothing Then
            Dim nameFrm As New MsgBoxT3vb
            nameFrm.lisTzEntityCount = tzEntitys.Length
            nameFrm.nodeDrawing = Me.tvwDrawingList.SelectedNode
            nameFrm.Show(Me)
        Else
            ImportDwg()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Imports a file into the computation CAD control under a fixed import name, unlocks every
    ''' layer, clears the modified flag and writes the same fixed name as the remark. It creates no
    ''' tree node, runs no text conversion and does not save.
    ''' </summary>
    Public Sub EasyOpenFile(ByVal pFileNames As String)
        BelneVia.MxDbOperation.ImportDwgToMxCadObj(ManageDeclare.projDBManage.CptCadObj, pFileNames, "Cpt2Drawing")
        ManageDeclare.projDBManage.CptCadObj.SetCurrentLayout("Model")

        Dim dwgDb As MxDrawXLib.MxDrawDatabase = ManageDeclare.projDBManage.CptCadObj.GetDatabase()

        Dim layerTableIterator As MxDrawXLib.MxDrawLayerTableIterator = dwgDb.GetLayerTable().NewIterator()
        layerTableIterator.Start(True, True)
        Dim layerTableRecord As MxDrawXLib.MxDrawLayerTableRecord
        While (False = layerTableIterator.Done())
            layerTableRecord = layerTableIterator.GetRecord()
            layerTableRecord.IsLocked = False
            layerTableIterator.Step(True, True)
        End While

        MxCadSystemVar.SetBlnSysVar(ManageDeclare.projDBManage.CptCadObj, MxCadSystemVar.MxblnSysVarName.IsModified, False)

        BelneVia.MxDbOperation.SetDatabaseRemark(ManageDeclare.projDBManage.CptCadObj, "Cpt2Drawing")

    End Sub


    ''' <summary>
    ''' Checks the drawing's scale against the first entity found on dimension layers within the
    ''' full database bounds. Only aligned or rotated dimensions are judged; for any other type, bo
    ''' stays False and the scale-error message appears.
    ''' </summary>
    Private Sub ProportionTip()

        Dim planBorderCmd As New GetPlanBorder(ManageDeclare.projDBManage.DrawingCadObj, Me.tvwDrawingList, "图纸边界")
        Dim _Limit(3) As Double
        ManageDeclare.projDBManage.DrawingCadObj.GetMcDbDatabaseBound(_Limit(0), _Limit(1), _Limit(2), _Limit(3))

        Dim point1 As MxDrawXLib.MxDrawPoint = MxGraphic.GraphicConstruct.ConstructPoint(_Limit(0), _Limit(1), 0)
        Dim point2 As MxDrawXLib.MxDrawPoint = MxGraphic.GraphicConstruct.ConstructPoint(_Limit(2), _Limit(3), 0)


        Dim entityList As Generic.List(Of MxDrawXLib.MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfRect(point1, point2, "", "标注", True, False)

        If Not entityList Is Nothing Then
            Dim bo As Boolean = False
            If TypeOf entityList(0) Is MxDrawXLib.MxDrawDimAligned Then
                bo = JudgeProportion(entityList(0))
            ElseIf TypeOf entityList(0) Is MxDrawXLib.MxDrawDimRotated Then
                bo = JudgeProportion(entityList(0))
            End If
            If Not bo Then
                MsgBox("比例尺错误", MsgBoxStyle.OkOnly, "提示")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Explodes the dimension into temporary pieces and takes the first number found in its texts
    ''' (plain or multi-line). It then compares that number with the length of each straight line or
    ''' single-segment polyline among the pieces. The result is True if, for at least one of them,
    ''' the number minus the length is under 100.
    ''' </summary>
    Private Function JudgeProportion(ByVal sion As MxDrawXLib.MxDrawEntity) As Boolean
        Dim entityList As Generic.List(Of MxDrawXLib.MxDrawEntity) = MxGraphic.GraphicParameter.ExplodeEntity(ManageDeclare.projDBManage.DrawingCadObj, sion, False)
        Dim curMaxMileage As Double = -Double.MaxValue
        Dim curParsedMileage As Double = 0
        JudgeProportion = False
        For Each entityOnce As MxDrawXLib.MxDrawEntity In entityList
            If TypeOf entityOnce Is MxDrawXLib.MxDrawText Then
                Dim txt As MxDrawXLib.MxDrawText = entityOnce

                Dim tzstr As String = txt.TextString
                '将tzstr开头的空格去除。
                tzstr = Regex.Replace(tzstr, "^[\s]*", "")
                ' The alternatives are tried in order at each position: a number with digits on
                ' both sides of a point, then an integer, then a number starting with a point. For
                ' example, 12.5m gives 12.5 and .75 gives .75.
                Dim m As Match = System.Text.RegularExpressions.Regex.Match(tzstr, "[-+]?\d+\.\d+|[-+]?\d+|[-+]?\.\d+")

                If (Not m.Value = "") Then
                    ' The matched text is converted implicitly to Double, and only the first text
                    ' or multi-line text with a number is used.
                    curParsedMileage = m.Value
                    Exit For
                End If

            ElseIf TypeOf entityOnce Is MxDrawXLib.MxDrawMText Then
                Dim txt As MxDrawXLib.MxDrawMText = entityOnce

                Dim tzstr As String = txt.Contents
                '将tzstr开头的空格去除。
                tzstr = Regex.Replace(tzstr, "^[\s]*", "")
                Dim m As Match = System.Text.RegularExpressions.Regex.Match(tzstr, "[-+]?\d+\.\d+|[-+]?\d+|[-+]?\.\d+")


                If (Not m.Value = "") Then
                    curParsedMileage = m.Value
                    Exit For
                End If
            End If
        Next
        Dim res As Boolean = False
        '判定线是标尺
        For Each entity In entityList
            If TypeOf entity Is MxDrawXLib.MxDrawPolyline Then
                Dim pl As MxDrawXLib.MxDrawPolyline = entity
                If MxMath.PolylineUtil.IsLine(pl) Then
                    Dim dis As Double = MxMath.GeometryMath.CalcDistance(pl.GetStartPoint, pl.GetEndPoint, False)
                    ' Worked example: a number of 1000 and a line of 950 give 50, which passes. A
                    ' line longer than the number gives a negative difference, which also passes.
                    If (curParsedMileage - dis < 100) Then
                        res = True
                    End If
                End If
            ElseIf TypeOf entity Is MxDrawXLib.MxDrawLine Then
                Dim l As MxDrawXLib.MxDrawLine = entity
                Dim dis As Double = MxMath.GeometryMath.CalcDistance(l.StartPoint, l.EndPoint, False)
                If (curParsedMileage - dis < 100) Then
                    res = True
                End If
            End If
            ' Every exploded piece is erased after it is checked, texts included, so nothing from
            ' the explosion stays in the drawing.
            entity.Erase()
        Next
        JudgeProportion = res
    End Function

    ''' <summary>
    ''' Flattens nested blocks. Each block reference whose definition contains another block
    ''' reference is exploded. Its non-block pieces are drawn, and its inner references are added to
    ''' the end of the same list so they are examined in turn. The outer references are erased only
    ''' after the whole list is processed.
    ''' </summary>
    Private Sub ExplodeBlockInBlock()
        Dim blkList As List(Of MxDrawXLib.MxDrawEntity) = MxGraphic.GraphicFilter.GetAllEntity1("", "插入", Nothing)


        If Not blkList Is Nothing Then
            Dim lastBlockRef As List(Of MxDrawXLib.MxDrawEntity) = New List(Of MxDrawXLib.MxDrawEntity)
            Dim i As Integer = 0
            ' An index loop is used because the list grows while it is being walked; Count is read
            ' again on each pass, so appended references are visited too.
            While (Not i > blkList.Count - 1)
                Dim entity As MxDrawXLib.MxDrawEntity = blkList.Item(i)

                Dim mrBr As MxDrawXLib.MxDrawBlockReference = entity

                Dim isExistBlkRef As Boolean = IsBlockInBlock(mrBr)

                If isExistBlkRef Then
                    Dim explodeObjs As List(Of MxDrawXLib.MxDrawEntity) = GetExplodeObj(blkList.Item(i))
                    lastBlockRef.Add(blkList.Item(i))
                    If Not explodeObjs Is Nothing Then
                        blkList.AddRange(explodeObjs)
                    End If
                End If
                i += 1
            End While

            For Each bc As MxDrawXLib.MxDrawEntity In lastBlockRef
                bc.Erase()
            Next

        End If

    End Sub

    ''' <summary>
    ''' Walks the block's definition and stops at the first entity that is itself a block reference.
    ''' The COM iterator is released straight away rather than left for the garbage collector.
    ''' </summary>
    Private Function IsBlockInBlock(ByVal blockObj As MxDrawXLib.MxDrawBlockReference) As Boolean


        Dim mrBtrIter As MxDrawXLib.MxDrawBlockTableRecordIterator = blockObj.BlockTableRecord.NewIterator

        Dim res As Boolean = False
        Do While Not mrBtrIter.Done
            Dim entity As MxDrawXLib.MxDrawEntity = mrBtrIter.GetEntity
            If TypeOf entity Is MxDrawXLib.MxDrawBlockReference Then
                res = True
                Exit Do
            End If
            mrBtrIter.Step(True, True)
        Loop

        Marshal.ReleaseComObject(mrBtrIter)
        Return res
    End Function


    ''' <summary>
    ''' Explodes one entity, draws every non-block piece at once and returns only the
    ''' block-reference pieces. It returns Nothing rather than an empty list when there are none,
    ''' and the caller checks for Nothing.
    ''' </summary>
    Private Function GetExplodeObj(ByVal entityObj As MxDrawXLib.MxDrawEntity) As List(Of MxDrawXLib.MxDrawEntity)

        Dim objList As List(Of MxDrawXLib.MxDrawEntity) = MxGraphic.GraphicParameter.ExplodeEntity(ManageDeclare.projDBManage.DrawingCadObj, entityObj, False)

        Dim blkObjs As List(Of MxDrawXLib.MxDrawEntity) = New List(Of MxDrawXLib.MxDrawEntity)

        For Each ob As MxDrawXLib.MxDrawEntity In objList

            If TypeOf ob Is MxDrawXLib.MxDrawBlockReference Then
                blkObjs.Add(ob)
            Else
                ManageDeclare.projDBManage.DrawingCadObj.DrawEntity(ob)
            End If

        Next

        If Not blkObjs Is Nothing AndAlso blkObjs.Count > 0 Then
            Return blkObjs
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Passes every entity the filter returns for TEXT to the overload below, which rebuilds it as
    ''' merged plain texts; no matches means nothing to do.
    ''' </summary>
    Private Sub MTextToTexts()
        Dim pltxtEntityList As MxDrawXLib.MxDrawEntity() = MxGraphic.GraphicFilter.GetAllEntity("", "TEXT", False)
        If (pltxtEntityList Is Nothing) Then Return
        For Each pltxtEntity As MxDrawXLib.MxDrawEntity In pltxtEntityList
            MTextToTexts(pltxtEntity)
        Next
    End Sub

    ''' <summary>
    ''' Each attribute definition is replaced by a plain text that shows its tag, at the same
    ''' position, rotation and height, on the same layer. The definition is erased even if the new
    ''' text got no valid ID.
    ''' </summary>
    Private Sub AttributeTextToTexts()
        Dim atEntitys As MxDrawXLib.MxDrawEntity() = MxGraphic.GraphicFilter.GetAllEntity("", "ATTDEF", False)
        If (atEntitys Is Nothing) Then Return

        For Each atEntity In atEntitys
            Dim atDef As MxDrawXLib.MxDrawAttributeDefinition = atEntity
            Dim txtEntity As MxDrawXLib.MxDrawText = MxGraphic.GraphicConstruct.ConstructText(atDef.Tag, atDef.Position, atDef.Rotation, atDef.Height)
            Dim txtObjId As Long = ManageDeclare.projDBManage.DrawingCadObj.DrawEntity(txtEntity)
            If (txtObjId > 0) Then
                Dim entity As MxDrawXLib.MxDrawEntity = ManageDeclare.projDBManage.DrawingCadObj.ObjectIdToObject(txtObjId)
                entity.Layer = atEntity.Layer
            End If
            atEntity.Erase()
        Next

    End Sub

    ''' <summary>
    ''' Explodes the entity into text pieces and groups pieces that lie along the same baseline.
    ''' Each group is drawn as one text on the original layer, and the original entity is then
    ''' erased.
    ''' </summary>
    Private Sub MTextToTexts(ByVal pMtext As MxDrawXLib.MxDrawEntity)

        'TZ+(code-233是mtext)
        Dim entityList As Generic.List(Of MxDrawXLib.MxDrawEntity) = MxGraphic.GraphicParameter.ExplodeEntity(ManageDeclare.projDBManage.DrawingCadObj, pMtext, True)
        If entityList Is Nothing Then Return

        Dim coll As New Collection

        Dim firstTxt, txt As MxDrawXLib.MxDrawText
        Dim pt1, pt2, pt As MxDrawXLib.MxDrawPoint

        Do While entityList.Count > 0
            Dim appendList As New List(Of MxDrawXLib.MxDrawText)
            ' The pieces are cast implicitly to MxDrawText, so the explosion is expected to yield
            ' only texts.
            firstTxt = entityList(0)
            entityList.RemoveAt(0)
            appendList.Add(firstTxt)

            pt1 = firstTxt.AlignmentPoint
            ' The group's reference line runs from the first piece's alignment point, 100 units
            ' along its rotation; other pieces join if their alignment point is on that line,
            ' within a tolerance of 1.
            pt2 = MxMath.GeometryMath.GetExtendPoint(pt1, firstTxt.Rotation, 100)

            Dim i As Integer = 0
            Do While (i < entityList.Count)

                txt = entityList(i)
                pt = txt.AlignmentPoint

                If MxMath.GeometryMath.IsPointOnLine(pt, pt1, pt2, True, 1) Then
                    appendList.Add(txt)
                    ' A matched piece is removed without moving i forward, because the next piece
                    ' has just shifted into position i.
                    entityList.RemoveAt(i)
                Else
                    i += 1
                End If
            Loop
            coll.Add(appendList)

        Loop
        ' Each group's strings are joined in the order the pieces were collected: the first piece,
        ' then the others in list order. For example, pieces A, B and C give ABC.
        For Each lst As Generic.List(Of MxDrawXLib.MxDrawText) In coll
            Dim str As String = Nothing
            For Each textOnce As MxDrawXLib.MxDrawText In lst
                If str Is Nothing Then

                    str = textOnce.TextString
                Else
                    str += textOnce.TextString
                End If
            Next
            ' The first piece carries the joined string and is the only one drawn; the other
            ' pieces of the group are not added to the drawing.
            lst(0).TextString = str
            Dim drawId As Long = ManageDeclare.projDBManage.DrawingCadObj.DrawEntity(lst(0))


            Dim drawEntity As MxDrawXLib.MxDrawEntity = TryCast(ManageDeclare.projDBManage.DrawingCadObj.ObjectIdToObject(drawId), MxDrawXLib.MxDrawEntity)
            If drawEntity Is Nothing Then
                Continue For
            End If
            drawEntity.Layer = pMtext.Layer

        Next
        pMtext.Erase()
    End Sub
End Class
