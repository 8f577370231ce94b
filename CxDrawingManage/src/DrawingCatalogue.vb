' Shows drawing borders as a two-level tree and keeps that tree and the MxDraw CAD view in step
' with each other. Level 0 holds group nodes and level 1 holds border nodes. Focusing a border
' node zooms the CAD view to that border and updates the active drawing. Selecting a border
' polyline in CAD, or a RequestUpdateBorderNode event, focuses the matching node again. Edits made
' in the tree go through pCxDrawingManageDb, then the tree is reloaded and projDBManage events are
' raised so other views refresh. The Load handler must run first, because it gives the tree
' control to pCxDrawingManageDb and subscribes the event handlers.
Imports BelneVia.Command
Imports RenraRio
Imports RenraRio.DB
Imports AlriDor
Imports MxDrawXLib
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTreeList

Public Class DrawingCatalogue

    Private IsUserSelcetNode As Boolean

    Private reCoordinates As Boolean = False
    Private Sub DrawingCatalogue_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The three subscriptions tie this panel to shared project state: border update requests,
        ' CAD selection changes and floor changes in the database.
        AddHandler projDBManage.RequestUpdateBorderNode, AddressOf RequestUpdateBorderNode
        AddHandler projDBManage.DrawingCadObj.SelectModified, AddressOf mxCadObj_SelectModified
        AddHandler projDBManage.DbFloorChanged, AddressOf RefreshTreeList

        ' The shared db object gets this form's tree before the first loadTreeList call, and every
        ' later reload in this class goes through that object.
        pCxDrawingManageDb.tlGJClassify = Me.tlGJClassify
        pCxDrawingManageDb.loadTreeList(False)
    End Sub

    ''' <summary>
    ''' 第一次加载所有节点为展开状态
    ''' </summary>
    Public Sub FirstExpand()
        Me.tlGJClassify.ExpandAll()
    End Sub

    ''' <summary>
    ''' Handles DbFloorChanged. It reloads with False, like most reloads here; only the
    ''' single-border delete reloads with True.
    ''' </summary>
    Private Sub RefreshTreeList()
        pCxDrawingManageDb.loadTreeList(False)
    End Sub

    '选中同步框线
    Private Sub mxCadObj_SelectModified(ByVal sender As Object, ByVal e As AxMxDrawXLib._DMxDrawXEvents_SelectModifiedEvent)
        ' CAD selection changes are ignored while ExplosionBlock is open.
        If ExplosionBlock.isOpen = True Then
            Exit Sub
        End If
        ' Only additions to the selection are handled, so clearing or removing a selection never
        ' moves the tree focus.
        If e.isAdd = False Then
            Exit Sub
        End If
        Dim pModifyId As MxDrawResbuf = CType(e.pModifyId, MxDrawResbuf)
        ReCoordinate(pModifyId)
    End Sub

    ''' <summary>
    ''' 更新框线
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub RequestUpdateBorderNode(ByVal obj As Object, e As RenraRio.CxEvent.RequestUpdateDrawingCatalogueEventArgs)
        ' The walk below looks only at level-1 children of the top nodes and stops at the first
        ' border whose myBorder.ID equals e.Id.
        If e.NodeDwgName Is Nothing Then
            Return
        End If
        Me.IsUserSelcetNode = True
        For Each parentNode As TreeListNode In Me.tlGJClassify.Nodes
            For Each cNode As TreeListNode In parentNode.Nodes
                Dim nData As NewBorder = Me.tlGJClassify.GetDataRecordByNode(cNode)
                Dim pId = nData.myBorder.ID
                If pId = e.Id Then
                    '图框Id 相同  选中节点。  
                    If Me.tlGJClassify.FocusedNode.Equals(cNode) Then
                        ' When this branch runs, FocusedNodeChanged fires twice: once for the
                        ' parent at level 0, which only sets menus, and then for the border, which
                        ' zooms.
                        Me.tlGJClassify.FocusedNode = cNode.ParentNode '先选中父节点，否则不触发FocusedNodeChanged事件。
                    End If
                    Me.tlGJClassify.FocusedNode = cNode
                    Return
                End If
            Next
        Next
    End Sub


    Private Sub tlGJClassify_FocusedNodeChanged(sender As Object, e As DevExpress.XtraTreeList.FocusedNodeChangedEventArgs) Handles tlGJClassify.FocusedNodeChanged
        If e.Node Is Nothing Then
            Exit Sub
        End If

        ' ActivityBorderNode is replaced on every focus change, for group nodes as well as border
        ' nodes.
        projUiManage.ActivityBorderNode = New ActivityBorderNode(tlGJClassify.FocusedNode)

        ' Context-menu items follow the node level. Level 0 leaves the method here, so the zoom
        ' and SetActivityDrawingManager below run only for other levels.
        Select Case e.Node.Level
            Case 0   'Gj         
                ToolStripMenuItemDC.Visible = True
                ToolStripMenuItemOpen.Visible = True
                ToolStripMenuItemClose.Visible = True
                ToolStripMenuItemDelect.Visible = False
                ToolStripMenuItemBD.Visible = False
                ToolStripMenuItemChange.Visible = False
                tsmGetName.Visible = False
                TsmReName.Visible = False
                Exit Sub
            Case 1   'Title          
                ToolStripMenuItemDC.Visible = False
                ToolStripMenuItemOpen.Visible = True
                ToolStripMenuItemClose.Visible = True
                ToolStripMenuItemDelect.Visible = True
                ToolStripMenuItemBD.Visible = True
                ToolStripMenuItemChange.Visible = True
                tsmGetName.Visible = True
                TsmReName.Visible = True

        End Select

        If tlGJClassify.FocusedNode.Level = 1 Then

            Dim pBorderName As String = pCxDrawingManageDb.newGetParentBorderNameById(tlGJClassify.FocusedNode)
            Dim pId As Long = pCxDrawingManageDb.newGetParentIdById(tlGJClassify.FocusedNode)
            DbUpdateUtil.UpdateDrawingManager(pBorderName)

            ' Layer visibility is switched only when the border belongs to a drawing other than
            ' the current one.
            If pId <> projUiManage.ActivityDwgNode.GetCurrentDrawingId Then
                LayerManager.SetLayerVisibleById(projDBManage.DrawingCadObj, pId)
            End If
            projDBManage.DrawingCadObj.ClearCurrentSelect()

            ' Indexes 0 and 1 are widened downward and 2 and 3 upward. For example, a border at
            ' (0,0)-(42000,29700) zooms to (-3000,-3000)-(45000,32700). When no coordinates come
            ' back, the view is left unchanged.
            Dim coordinate As Double() = pCxDrawingManageDb.newGetDrawingCoordinateById(tlGJClassify.FocusedNode)
            If coordinate IsNot Nothing Then
                projDBManage.DrawingCadObj.ZoomWindow(coordinate(0) - 3000, coordinate(1) - 3000, coordinate(2) + 3000, coordinate(3) + 3000)
                projDBManage.DrawingCadObj.UpdateDisplay()
            End If
        End If

        DbUpdateUtil.SetActivityDrawingManager()

    End Sub

    ''' <summary>
    ''' 修改图则的页数
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub tlGJClassify_CellValueChanged(sender As Object, e As DevExpress.XtraTreeList.CellValueChangedEventArgs) Handles tlGJClassify.CellValueChanged
        ' The level check uses the focused node, but the saved texts come from the edited node
        ' e.Node, columns 0 and 1. The database is written first, then the tree is reloaded, then
        ' listeners are told.
        If (tlGJClassify.FocusedNode Is Nothing) Then
            Exit Sub
        End If
        If tlGJClassify.FocusedNode.Level = 1 Then
            pCxDrawingManageDb.newUpdateDrawingPlanInfo(tlGJClassify.FocusedNode, e.Node.GetDisplayText(0), e.Node.GetDisplayText(1))
            pCxDrawingManageDb.loadTreeList(False)

            projDBManage.RaiseBorderFloorChanged(Me, New CxEvent.BorderFloorChangedArgs(1))
        End If
    End Sub

    ''' <summary>
    ''' 父节点不能修改
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub tlGJClassify_ShowingEditor(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles tlGJClassify.ShowingEditor

        ' Group nodes can never enter edit mode. This also blocks the rename path started by
        ' TsmReName.
        If tlGJClassify.FocusedNode.Level = 0 Then
            e.Cancel = True
        End If


    End Sub

    Private Sub ToolStripMenuItemClose_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemClose.Click
        tlGJClassify.CollapseAll()
    End Sub

    Private Sub ToolStripMenuItemOpen_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemOpen.Click
        tlGJClassify.ExpandAll()
    End Sub

    Private Sub tsmGetName_Click(sender As Object, e As EventArgs) Handles tsmGetName.Click
        If tlGJClassify.FocusedNode Is Nothing Then Return
        ' The tree control is passed as the only argument; GetTextComm reads it back from
        ' inObjs(0).
        ExcuteCmdManager.Excute(projDBManage.DrawingCadObj, GetType(GetTextComm), New Object() {tlGJClassify})
    End Sub

    Private Sub ToolStripMenuItemDelect_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemDelect.Click
        If tlGJClassify.FocusedNode Is Nothing Then
            Exit Sub
        End If
        Dim pCurrentNode As TreeListNode = tlGJClassify.FocusedNode

        If pCurrentNode.Level = 0 Then
            MessageBox.Show(Me, "父节点不能删除，删除请删除其子节点！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        ElseIf pCurrentNode.Level = 1 Then
            Dim child As NewBorder = tlGJClassify.GetDataRecordByNode(pCurrentNode)
            ' The confirmation defaults to No (Button2), so pressing Enter does not delete.
            Dim dig As DialogResult = MessageBox.Show(Me, "是否删除节点‘" + child.Value + "’及相应数据？", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2)
            If dig = DialogResult.Yes Then
                ' The tree is reloaded and listeners are notified only when the database delete
                ' reports success.
                If pCxDrawingManageDb.newDeleteTreeListNodeById(child.ID) Then
                    pCxDrawingManageDb.loadTreeList(True)
                    projDBManage.RaiseDeleteDrawingNodeEnd()
                End If
            End If
        End If


        tlGJClassify.Refresh()
    End Sub

    Private Sub ToolStripMenuItemDC_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemDC.Click

        If tlGJClassify.FocusedNode Is Nothing Then
            Exit Sub
        End If
        Dim pCurrentNode As TreeListNode = tlGJClassify.FocusedNode

        If pCurrentNode.Level = 0 Then

            Dim parent As NewBorder = tlGJClassify.GetDataRecordByNode(pCurrentNode)
            ' This prompt sets no default button, so Yes is the default, unlike the single-node
            ' delete.
            Dim dig As DialogResult = MessageBox.Show(Me, "是否删除节点‘" + parent.Value + "’及所有子节点？", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)

            If dig = DialogResult.Yes Then
                ' Removes every child border of the group in one call. The group node itself is
                ' not deleted here.
                pCxDrawingManageDb.newDeleteTreeListChildNodesById(parent)
                pCxDrawingManageDb.loadTreeList(False)
                projDBManage.RaiseDeleteDrawingNodeEnd()
            End If

        ElseIf pCurrentNode.Level = 1 Then

            MessageBox.Show(Me, "无下级节点，请执行删除！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        tlGJClassify.Refresh()
    End Sub

    Private Sub ToolStripMenuItemBD_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemBD.Click

        ' Starts the SplitDrawing command with the main form and True. The tree is refreshed right
        ' away rather than after the command ends.
        ExcuteCmdManager.Excute(projDBManage.DrawingCadObj, GetType(SplitDrawing), New Object() {projUiManage.MainForm, True})

        tlGJClassify.Refresh()
    End Sub
    ''' <summary>
    ''' 修改框选
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ToolStripMenuItemChange_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemChange.Click

        If tlGJClassify.FocusedNode Is Nothing Then
            Exit Sub
        End If
        Dim pCurrentNode As TreeListNode = tlGJClassify.FocusedNode
        If pCurrentNode.Level = 1 Then
            Dim nBorder As NewBorder = tlGJClassify.GetDataRecordByNode(tlGJClassify.FocusedNode)
            ' The border is re-read using its data record, then the tree is reloaded and
            ' BorderTypeChanged is raised with a Nothing string argument.
            pCxDrawingManageDb.newGetBorderGJByNewBorder(nBorder)
            pCxDrawingManageDb.loadTreeList(False)
            Dim rArg As RenraRio.CxEvent.BorderTypeChangedArgs = New RenraRio.CxEvent.BorderTypeChangedArgs(CType(Nothing, String))
            projDBManage.RaiseBorderTypeChanged(Me, rArg)
        Else
            Exit Sub
        End If

    End Sub

    Private Sub TsmReName_Click(sender As Object, e As EventArgs) Handles TsmReName.Click
        If tlGJClassify.FocusedNode Is Nothing Then
            Exit Sub
        End If
        ' Opens the cell editor on the focused node. Group nodes are stopped by ShowingEditor, and
        ' a finished edit is saved by the CellValueChanged handler.
        tlGJClassify.ShowEditor()
    End Sub

    ''' <summary>
    ''' 端节点单元焦点
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub tlGJClassify_CustomDrawNodeCell(sender As Object, e As CustomDrawNodeCellEventArgs) Handles tlGJClassify.CustomDrawNodeCell

        ' Every cell of the focused node is painted DodgerBlue, so the whole focused row stands
        ' out.
        If e.Node.Focused Then
            e.Appearance.BackColor = Color.DodgerBlue
        End If
    End Sub

    ''' <summary>
    ''' 更新框线，坐标
    ''' </summary>
    ''' <param name="ref2">被选择的多段线</param>
    ''' <remarks></remarks>
    Private Sub ReCoordinate(ByVal ref2 As MxDrawResbuf)
        If ref2 Is Nothing Then Exit Sub
        ' Only a selection of exactly one entity is matched; multi-selections and empty ones are
        ' ignored.
        If ref2.Count <> 1 Then Exit Sub

        Dim m_parentPolylineHandle As String
        Dim pEntity As MxDrawEntity = CType(ref2.AtObject(0), MxDrawEntity)
        m_parentPolylineHandle = pEntity.handle
        Dim pBorderNodeId As Long
        '找出多段线对应框线节点的ID
        For Each itemCompare As KeyValuePair(Of String, Long) In pCxDrawingManageDb.lisJudgePolyline
            If itemCompare.Key = m_parentPolylineHandle Then
                pBorderNodeId = itemCompare.Value
                Exit For
            End If
        Next

        For Each cFloor In tlGJClassify.Nodes '楼层节点
            Dim cBorder As TreeListNode = CType(cFloor, TreeListNode)
            Dim bFalg As Boolean = False
            For Each cChildBorder In cBorder.Nodes '框线节点
                Dim tNode As TreeListNode = CType(cChildBorder, TreeListNode)
                If tNode.Level = 0 Then
                    Exit For
                Else
                    Dim pNodeBorderData As NewBorder = tlGJClassify.GetDataRecordByNode(tNode)
                    If pNodeBorderData.myBorder.ID = pBorderNodeId Then
                        bFalg = True
                        reCoordinates = True
                        ' Setting FocusedNode raises FocusedNodeChanged, which zooms to the border
                        ' and clears the selection again. The helper polyline is added back to the
                        ' selection only after that.
                        projDBManage.DrawingCadObj.ClearCurrentSelect()
                        tlGJClassify.FocusedNode = tNode '更新节点
                        If tlGJClassify.FocusedNode.Level = 1 Then
                            Dim border As NewBorder = tlGJClassify.GetDataRecordByNode(tlGJClassify.FocusedNode)
                            Dim polyline As MxDrawPolyline = pCxDrawingManageDb.GetFzLine(border.myBorder.ID)
                            If polyline IsNot Nothing Then
                                projDBManage.DrawingCadObj.AddCurrentSelect(polyline.ObjectID, True, False)
                            End If
                        End If
                        projDBManage.DrawingCadObj.UpdateDisplay()
                        Exit For
                    End If
                End If
            Next
            ' bFalg ends the outer loop after the first match, so at most one node is focused.
            If bFalg = True Then
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' 获取下一个框线的名称
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Function GetText() As String

        ' Blocks in a prompt loop. Picking anything other than a text entity prompts again. A pick
        ' of text returns its trimmed string, and any other prompt status, such as a cancel,
        ' returns an empty string. The tip window is closed through ToClose on both exits.
        Dim pBorderName As String = ""
        projUiManage.GuidanceTool.SetInfo("  选择命令：取名称，请选择比例标签！")
        Dim tfTitle = New TipFrm("选择命令：取名称，请选择比例标签！", 200, projUiManage.MainForm)
        tfTitle.Show(projUiManage.MainForm)
        Dim pTextObj As MxDrawUiPrEntity = New MxDrawUiPrEntityClass
        ' isAllowNone is False, so an empty pick does not count as success.
        pTextObj.isAllowNone = False
        pTextObj.message = "\n选择命令：取名称，请选择比例标签！"

        While True
            If pTextObj.go() = MCAD_McUiPrStatus.mcOk Then
                If TypeOf pTextObj.Entity Is MxDrawText Then
                    pBorderName = CType(pTextObj.Entity, MxDrawText).TextString.Trim
                    tfTitle.ToClose = True
                    Exit While
                End If
            Else
                tfTitle.ToClose = True
                Exit While
            End If
        End While
        projUiManage.GuidanceTool.SetInfo(" 取名称完成，请进行下一步操作！")
        Return pBorderName
    End Function

    Private Class GetTextComm
        Inherits ExcuteSingleCmdBase

        Public Sub New()

        End Sub

        ''' <summary>
        ''' inObjs(0) must be the tree control, passed in by tsmGetName_Click.
        ''' </summary>
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            Dim pBorderName As String = ""
            Dim tlGJClassify As DevControlEx.TreeListEx = CType(inObjs(0), DevControlEx.TreeListEx)
            ' The focused node is captured before the blocking pick, so the rename applies to the
            ' node that was focused when the command started.
            Dim CurrentNode As TreeListNode = tlGJClassify.FocusedNode
            pBorderName = DrawingCatalogue.GetText()
            If pBorderName <> "" Then
                Dim dataRecordList As List(Of NewBorder) = tlGJClassify.DataSource
                ' Records are matched by Value, not by identity. If two borders share a name, the
                ' first one in the list is renamed even when the other was focused.
                For Each data As NewBorder In dataRecordList
                    If data.Value = tlGJClassify.GetDataRecordByNode(CurrentNode).Value Then
                        data.Value = pBorderName
                        Exit For
                    End If
                Next
                ' Assigning DataSource again makes the tree show the changed Value before it is
                ' saved.
                tlGJClassify.DataSource = dataRecordList
                ' Saves columns 0 and 1 of the captured node, then reloads and raises the same
                ' BorderFloorChanged notice as a manual cell edit.
                pCxDrawingManageDb.newUpdateDrawingPlanInfo(CurrentNode, CurrentNode.GetDisplayText(0), CurrentNode.GetDisplayText(1))
                pCxDrawingManageDb.loadTreeList(False)
                projDBManage.RaiseBorderFloorChanged(Me, New RenraRio.CxEvent.BorderFloorChangedArgs(1))
            End If
            tlGJClassify.Refresh()
        End Sub

        Public Overrides Function GetName() As String
            ' Uses the same command key as GetTextComm1.
            Return Keys.KeyGetText
        End Function
    End Class

    Public Class GetTextComm1
        Inherits BelneVia.Command.ExcuteSingleCmdBase

        ''' <summary>
        ''' inObjs(0) must be a DrawingType and inObjs(1) the GridView that shows it.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            Dim pBorderName As String = ""
            Dim drawType As DrawingType = CType(inObjs(0), DrawingType)
            Dim view As GridView = CType(inObjs(1), GridView)
            pBorderName = DrawingCatalogue.GetText()
            If pBorderName <> "" Then
                ' An empty result, such as a cancelled pick, keeps the old DrawingName, but the
                ' grid is refreshed either way.
                drawType.DrawingName = pBorderName
            End If
            view.RefreshData()
        End Sub

        ' 继承获得命令的名称方法
        Public Overrides Function GetName() As String
            Return Keys.KeyGetText
        End Function

    End Class

End Class
