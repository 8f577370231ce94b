' Shows model-check results for the active floor and activity type as a tree in modelCheckList,
' and rebuilds that tree whenever the model or the selection changes. Both RefreshData overloads
' refill the shared listObj through NewModelCheckData.GetBoundData and rebind it. The
' parameterless one first records the focused record so it can focus the same record again
' afterwards. Per-type view mode lives in listIsAll, toggled by the two menu items and read on
' every rebuild. A left click on a node passes its name, level and data records to the
' SelectNodeCheckModel command. Other handlers search names, colour rows by error level and clear
' marks in bulk.
Imports RenraRio
Imports RenraRio.DB
Imports RenraRio.XDbInstance
Imports BelneVia.Command
Imports RenraRio.XDbSymble
Imports RenraRio.CxEvent
Imports MxDrawXLib
Imports RenraRio.CxDrawDbxInterface
Imports System.Drawing

Namespace CxFmLib
''' <summary>
''' Every model event wired in Load ends in one of the two RefreshData overloads, so the tree is
''' always rebuilt from listObj rather than patched node by node.
''' </summary>
Public Class NewModelCheck

    ''' <summary>
    ''' Holds the view mode for one activity-type string. isAll starts True, so each type opens in
    ''' the all mode until the Seg menu item sets it False.
    ''' </summary>
    Private Class IsAll
        Public mType As String
        Public isAll As Boolean = True
        Public Sub New(ByVal pType As String)
            mType = pType
        End Sub
    End Class

    ''' <summary>
    ''' Snapshot of the focused record taken before a rebuild. A pLevel of -1 means nothing was
    ''' focused, and then no focus is restored.
    ''' </summary>
    Private Class OriData
        Public oriData As NewModelCheckData.CheckNode = Nothing
        Public oriParentData As NewModelCheckData.CheckNode = Nothing
        ''' <summary>
        ''' For a level-1 focus this is the next sibling; for a level-2 focus it is the parent's
        ''' next sibling. It is used as fallback focus when the original record is gone after the
        ''' rebuild.
        ''' </summary>
        Public oriNextData As NewModelCheckData.CheckNode = Nothing
        Public pLevel As Integer = -1
    End Class

    Private Sub NewModelCheck_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AddHandler PubModule.m_DbM.RecoEnd, AddressOf RefreshData
        AddHandler PubModule.m_DbM.SelectFloorNodeChange, AddressOf RefreshData
        AddHandler PubModule.m_DbM.SelectComponentCatagrayNodeChange, AddressOf SelectComponentCatagrayNodeChange
        AddHandler PubModule.m_DbM.AddInstanceEnd, AddressOf RefreshData1
        AddHandler PubModule.m_DbM.DeleteEntityEnd, AddressOf RefreshData
        AddHandler PubModule.m_DbM.MxDraw.AddXSymbleEnd, AddressOf AddXSymbleEnd
        AddHandler PubModule.m_DbM.MxDraw.XSymbleDelete, AddressOf RefreshData
        AddHandler PubModule.m_DbM.UpdataErrorEnd, AddressOf UpdataErrorEnd
        AddHandler PubModule.m_DbM.RefreshLookUpAttr, AddressOf RefreshLookUpAttr
        ' listIsAll gets nine entries, one per type string ActivityType is compared against. A
        ' type with no entry gives pIsAll False in RefreshData and leaves the menu items unchanged
        ' in FocusedNodeChanged.
        listIsAll.Add(New IsAll(CxFmData.CxFmLayer.ColumnLayer.ToString))
        listIsAll.Add(New IsAll(CxFmData.CxFmLayer.BeamLayer.ToString))
        listIsAll.Add(New IsAll(CxFmData.CxFmLayer.WallLayer.ToString))
        listIsAll.Add(New IsAll(CxFmData.CxFmLayer.DoorWindLayer.ToString))
        listIsAll.Add(New IsAll(CxFmData.CxFmLayer.FloorBoardLayer.ToString))
        listIsAll.Add(New IsAll(CxFmData.CxFmLayer.BuildBlockLayer.ToString))
        ' A literal rather than an enum name; GetData and GetAllNodes test the same literal to
        ' shift their levels by one.
        listIsAll.Add(New IsAll("构件"))
        listIsAll.Add(New IsAll(CxFmData.CxFmLayer.Section.ToString))
        listIsAll.Add(New IsAll(CxFmData.CxFmLayer.Material.ToString))
        ' Initial fill, run after every handler is attached.
        RefreshData()
    End Sub

    ''' <summary>
    ''' A symbol change only redraws the existing records. Otherwise, if the event names the focused
    ''' record's symbol, only that record's FullName is refreshed in place; any other name triggers
    ''' a full rebuild.
    ''' </summary>
    Public Sub RefreshLookUpAttr(obj As Object, e As RefreshLookUpAttrEventArgs)
        If e.IsSymble Then
            modelCheckList.RefreshDataSource()
        Else
            Dim curNode As NewModelCheckData.CheckNode = Me.modelCheckList.GetDataRecordByNode(Me.modelCheckList.FocusedNode)
            ' With no focused record, or one with no Name, the tree is left as it is.
            If curNode Is Nothing OrElse curNode.Name Is Nothing Then Exit Sub
            If e.GetFullName = curNode.GetXSymbleFullName Then
                curNode.FullName = curNode.GetXSymbleFullName
                modelCheckList.RefreshDataSource()
            Else
                RefreshData()
            End If
        End If
    End Sub

    Private Sub AddXSymbleEnd(drawEx As Object, e As AddXSymbleEndArgs)
        ' Adds that do not request a UI refresh leave the tree unchanged.
        If e.RefreshParam.IsRefreshUI Then
            RefreshData()
        End If

    End Sub

    Private Sub UpdataErrorEnd(obj As Object, e As UpdataErrorEndArgs)
        ' Text errors take the rebuild that restores the previous focus; other errors rebuild and
        ' then focus the node of the updated XSymble.
        If e.IsTextError Then
            RefreshData()
        Else
            RefreshData(e.XSymble)
        End If

    End Sub

    Private Sub SelectComponentCatagrayNodeChange(obj As Object, e As SelectComponentCatagrayNodeChangeArgs)
        RefreshData()

    End Sub

    ''' <summary>
    ''' Adapter matching the AddInstanceEnd signature.
    ''' </summary>
    Public Sub RefreshData1(obj As Object, e As CxEvent.AddInstanceEndEventArgs)
        RefreshData()
    End Sub

    ''' <summary>
    ''' Rebuild that focuses a given symbol instead of restoring the old focus. It clears the nodes
    ''' first and, unlike the parameterless overload, captures no previous focus.
    ''' </summary>
    Public Sub RefreshData(pXsymble As XSymble)


        ' While IsCheck is True, both overloads return without touching the tree.
        If IsCheck Then Exit Sub

        modelCheckList.ClearNodes()
        listObj.Clear()

        ' pIsAll stays False when ActivityType has no entry in listIsAll.
        Dim pIsAll As Boolean = False
        For Each it As IsAll In listIsAll
            If it.mType = PubModule.m_UiM.ActivityType Then
                pIsAll = it.isAll
                Exit For
            End If
        Next

        ' GetBoundData gets the active type, listObj and the mode, and listObj is then bound as
        ' the data source.
        Dim pCheck As New NewModelCheckData(PubModule.m_UiM.ActivityFloor)
        pCheck.GetBoundData(PubModule.m_UiM.ActivityType, listObj, pIsAll)

        Me.modelCheckList.DataSource = listObj
        Me.modelCheckList.RefreshDataSource()

        ' The tree is fully expanded after every rebuild, so expand and collapse state set by the
        ' user is not kept.
        Me.modelCheckList.ExpandAll()

        If pXsymble Is Nothing Then Exit Sub

        ' Only direct children of top-level nodes are compared, so a symbol whose record sits at
        ' level 2 or deeper gets no focus.
        For Each node As DevExpress.XtraTreeList.Nodes.TreeListNode In Me.modelCheckList.Nodes
            Dim isExit As Boolean = False
            For Each snode As DevExpress.XtraTreeList.Nodes.TreeListNode In node.Nodes
                Dim data As NewModelCheckData.CheckNode = Me.modelCheckList.GetDataRecordByNode(snode)
                If data.FullName = pXsymble.FullName Then
                    Me.modelCheckList.FocusedNode = snode
                    isExit = True
                    Exit For
                End If
            Next
            If isExit Then Exit For
        Next

    End Sub

    ''' <summary>
    ''' Rebuild that keeps the user's place: it records the focused record by level, rebuilds, then
    ''' searches the new nodes by FullName, because records and nodes are new objects after the
    ''' rebuild.
    ''' </summary>
    Public Sub RefreshData()
        If IsCheck Then Exit Sub

        Dim pOriData As New OriData
        If Me.modelCheckList.FocusedNode IsNot Nothing Then
            If Me.modelCheckList.FocusedNode.Level = 0 Then
                pOriData.pLevel = 0
                pOriData.oriData = Me.modelCheckList.GetDataRecordByNode(Me.modelCheckList.FocusedNode)
            ElseIf Me.modelCheckList.FocusedNode.Level = 1 Then
                pOriData.pLevel = 1
                pOriData.oriData = Me.modelCheckList.GetDataRecordByNode(Me.modelCheckList.FocusedNode)
                If Me.modelCheckList.FocusedNode.NextNode IsNot Nothing Then
                    pOriData.oriNextData = Me.modelCheckList.GetDataRecordByNode(Me.modelCheckList.FocusedNode.NextNode)
                End If
            ElseIf Me.modelCheckList.FocusedNode.Level = 2 Then
                pOriData.pLevel = 2
                pOriData.oriData = Me.modelCheckList.GetDataRecordByNode(Me.modelCheckList.FocusedNode)
                ' At level 2 the parent record is saved too, so the parent can take focus if the
                ' child is gone.
                pOriData.oriParentData = Me.modelCheckList.GetDataRecordByNode(Me.modelCheckList.FocusedNode.ParentNode)
                If Me.modelCheckList.FocusedNode.ParentNode.NextNode IsNot Nothing Then
                    pOriData.oriNextData = Me.modelCheckList.GetDataRecordByNode(Me.modelCheckList.FocusedNode.ParentNode.NextNode)
                End If
            End If

        End If

        ' The same list instance is reused; it is emptied before GetBoundData gets it.
        listObj.Clear()

        Dim pIsAll As Boolean = False
        For Each it As IsAll In listIsAll
            If it.mType = PubModule.m_UiM.ActivityType Then
                pIsAll = it.isAll
                Exit For
            End If
        Next

        Dim pCheck As New NewModelCheckData(PubModule.m_UiM.ActivityFloor)
        pCheck.GetBoundData(PubModule.m_UiM.ActivityType, listObj, pIsAll)

        Me.modelCheckList.DataSource = listObj
        Me.modelCheckList.RefreshDataSource()

        Me.modelCheckList.ExpandAll()

        If pOriData.pLevel = 0 Then
            For Each node As DevExpress.XtraTreeList.Nodes.TreeListNode In Me.modelCheckList.Nodes
                Dim data As NewModelCheckData.CheckNode = Me.modelCheckList.GetDataRecordByNode(node)
                ' Level 0: the top-level node with the same FullName gets focus.
                If node.Level = 0 AndAlso data.FullName = pOriData.oriData.FullName Then
                    Me.modelCheckList.FocusedNode = node
                    Exit For
                End If
            Next
        ElseIf pOriData.pLevel = 1 Then
            ' Level 1: each top-level node is searched for the original FullName first, then for
            ' the saved next sibling, before moving to the next top-level node. Example: with A,
            ' B, C under P and B focused, if B is gone after the rebuild, C gets focus.
            For Each node As DevExpress.XtraTreeList.Nodes.TreeListNode In Me.modelCheckList.Nodes
                Dim isExit As Boolean = False
                For Each snode As DevExpress.XtraTreeList.Nodes.TreeListNode In node.Nodes
                    Dim data As NewModelCheckData.CheckNode = Me.modelCheckList.GetDataRecordByNode(snode)
                    If data.FullName = pOriData.oriData.FullName Then
                        Me.modelCheckList.FocusedNode = snode
                        isExit = True
                        Exit For
                    End If
                Next
                If isExit Then Exit For
                If pOriData.oriNextData IsNot Nothing Then
                    For Each snode As DevExpress.XtraTreeList.Nodes.TreeListNode In node.Nodes
                        Dim data As NewModelCheckData.CheckNode = Me.modelCheckList.GetDataRecordByNode(snode)
                        If data.FullName = pOriData.oriNextData.FullName Then
                            Me.modelCheckList.FocusedNode = snode
                            isExit = True
                            Exit For
                        End If
                    Next
                End If

                If isExit Then Exit For
            Next

        ElseIf pOriData.pLevel = 2 Then
            ' Level 2: the parent is located by FullName among level-1 nodes, then the child under
            ' it. If the child is gone, the parent takes focus; if the parent is gone, the
            ' parent's next sibling does.
            For Each node As DevExpress.XtraTreeList.Nodes.TreeListNode In Me.modelCheckList.Nodes
                Dim isExit As Boolean = False
                For Each snode As DevExpress.XtraTreeList.Nodes.TreeListNode In node.Nodes
                    Dim data As NewModelCheckData.CheckNode = Me.modelCheckList.GetDataRecordByNode(snode)
                    If data.FullName = pOriData.oriParentData.FullName Then
                        Dim isExit1 As Boolean = False
                        For Each ssnode As DevExpress.XtraTreeList.Nodes.TreeListNode In snode.Nodes
                            Dim sdata As NewModelCheckData.CheckNode = Me.modelCheckList.GetDataRecordByNode(ssnode)
                            If sdata.FullName = pOriData.oriData.FullName Then
                                Me.modelCheckList.FocusedNode = ssnode
                                isExit1 = True
                                Exit For
                            End If
                        Next
                        If isExit1 = False Then
                            Me.modelCheckList.FocusedNode = snode
                        End If

                        isExit = True
                        Exit For
                    End If
                Next
                If isExit Then Exit For
                If pOriData.oriNextData IsNot Nothing Then
                    For Each snode As DevExpress.XtraTreeList.Nodes.TreeListNode In node.Nodes
                        Dim data As NewModelCheckData.CheckNode = Me.modelCheckList.GetDataRecordByNode(snode)
                        If data.FullName = pOriData.oriNextData.FullName Then
                            Me.modelCheckList.FocusedNode = snode
                            isExit = True
                            Exit For
                        End If
                    Next
                End If
                If isExit Then Exit For
            Next

        End If
    End Sub

    Private Sub ModelCheckList_NodeCellStyle(sender As Object, e As DevExpress.XtraTreeList.GetCustomNodeCellStyleEventArgs) Handles modelCheckList.NodeCellStyle
        ' Selected rows and root records (ParentID -1) keep the default style. A non-zero sign is
        ' cast to CptErrorLevel to pick the back colour.
        If e.Node.Selected Then Exit Sub
        Dim checkData As NewModelCheckData.CheckNode = Me.modelCheckList.GetDataRecordByNode(e.Node)
        If checkData Is Nothing Then Exit Sub
        If checkData.ParentID = -1 Then Exit Sub
        If checkData.sign <> 0 Then
            e.Appearance.BackColor = CptErrorTypeUtil.GetColorByErrorTypeLevle(CType(checkData.sign, CptErrorLevel))
        End If

    End Sub

    Private Sub modelCheckList_CustomDrawNodeCell(sender As Object, e As DevExpress.XtraTreeList.CustomDrawNodeCellEventArgs) Handles modelCheckList.CustomDrawNodeCell
        ' The focused node is painted DodgerBlue at draw time, over any error colour.
        If e.Node.Focused Then
            e.Appearance.BackColor = Color.DodgerBlue
        End If

    End Sub

    ''' <summary>
    ''' Maps a tree level to a list from mDataNode: level 1 gives ListCptData, level 2 gives
    ''' ErrData, and any other level gives an empty list. For "构件" the tree has one more level, so
    ''' level 2 gives ListCptData and level 3 gives ErrData.
    ''' </summary>
    Private Function GetData(level As Integer) As List(Of NewModelCheckData.Data)
        Dim mDataList As New List(Of NewModelCheckData.Data)
        If PubModule.m_UiM.ActivityType = "构件" Then
            level = level - 1
        End If
        If level = 1 Then
            ' A missing list gives an empty result, which makes MouseDown skip the command.
            If mDataNode.ListCptData Is Nothing Then Return mDataList
            For Each data In mDataNode.ListCptData
                mDataList.Add(data)
            Next

        ElseIf level = 2 Then
            If mDataNode.ErrData Is Nothing Then Return mDataList
            For Each data In mDataNode.ErrData
                mDataList.Add(data)
            Next
        End If
        Return mDataList
    End Function

    ''' <summary>
    ''' Record last focused or clicked; FocusedNodeChanged and MouseDown set it, and GetData reads
    ''' it.
    ''' </summary>
    Private mDataNode As NewModelCheckData.CheckNode
    Private Sub ModelCheckList_FocusedNodeChanged(sender As Object, e As DevExpress.XtraTreeList.FocusedNodeChangedEventArgs) Handles modelCheckList.FocusedNodeChanged
        If e.Node Is Nothing Then Exit Sub
        mDataNode = modelCheckList.GetDataRecordByNode(e.Node)

        For Each is1 As IsAll In listIsAll
            If is1.mType = PubModule.m_UiM.ActivityType Then
                ' In the all mode only Seg is shown, otherwise only All, so the menu always offers
                ' the mode not in use.
                If is1.isAll Then
                    ToolStripMenuItemSeg.Visible = True
                    ToolStripMenuItemAll.Visible = False
                Else
                    ToolStripMenuItemSeg.Visible = False
                    ToolStripMenuItemAll.Visible = True
                End If
                Exit For
            End If
        Next

    End Sub
    ''' <summary>
    ''' 左键选中
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub modelCheckList_MouseDown(sender As Object, e As MouseEventArgs) Handles modelCheckList.MouseDown

        ' Only the left button starts a selection.
        If e.Button <> MouseButtons.Left Then Exit Sub
        Dim pt As New Point(e.X, e.Y)

        Dim hitInfo As DevExpress.XtraTreeList.TreeListHitInfo = Me.modelCheckList.CalcHitInfo(pt)
        If hitInfo.Node Is Nothing Then
            Exit Sub
        End If
        mDataNode = modelCheckList.GetDataRecordByNode(hitInfo.Node)
        ' Strips every bracketed integer from the name, e.g. "KZ1[3]" becomes "KZ1".
        Dim name As String = System.Text.RegularExpressions.Regex.Replace(mDataNode.FullName, "\[\d+\]", "")
        Dim mData = GetData(hitInfo.Node.Level)
        If mData.Count = 0 Then Exit Sub
        ' inargs order is name, level, data, and Executing reads them in that order.
        ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(SelectNodeCheckModel), name, hitInfo.Node.Level, mData)
    End Sub

    Private Sub ToolStripMenuItemSeg_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemSeg.Click
        For Each is1 As IsAll In listIsAll
            If is1.mType = PubModule.m_UiM.ActivityType Then
                ' Switches the current type to the segmented mode; the rebuild then restores
                ' focus.
                is1.isAll = False
                Exit For
            End If
        Next
        RefreshData()
    End Sub

    Private Sub ToolStripMenuItemAll_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemAll.Click
        For Each is1 As IsAll In listIsAll
            If is1.mType = PubModule.m_UiM.ActivityType Then
                is1.isAll = True
                Exit For
            End If
        Next
        RefreshData()
    End Sub
    ''' <summary>
    ''' FullNames already reached by repeated searches with the same text, so each button click
    ''' steps to the next match.
    ''' </summary>
    Private SearchNames As New List(Of String)
    ''' <summary>
    ''' Collects nodes at the search level whose FullName contains the text, resets the history when
    ''' needed, then focuses the first match not yet visited and records it. Example: with matches
    ''' X1 and X2, clicks focus X1, then X2. On the third click, two matches equal two remembered
    ''' names, so the history is cleared and X1 is focused again.
    ''' </summary>
    Private Sub ButtonEdit1_Properties_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ButtonEdit1.Properties.ButtonClick

        ' 确保输入不为空
        Dim inputText As String = Me.ButtonEdit1.Text
        ' Blank text only clears the history; focus does not move.
        If String.IsNullOrWhiteSpace(inputText) Then
            Me.SearchNames.Clear()
            Return
        End If


        Dim nodeList As New List(Of DevControlEx.NodeEx)
        ' 遍历所有节点
        For Each node As DevControlEx.NodeEx In Me.modelCheckList.Nodes
            GetAllNodes(node, nodeList, inputText) ' 递归查找所有子节点
        Next
        ' No matches, or every match already visited, restarts the cycle.
        If nodeList.Count = 0 OrElse nodeList.Count = SearchNames.Count Then
            SearchNames.Clear()
        End If

        ' If any remembered name does not contain the current text, the text has changed, so the
        ' history starts over.
        For Each str As String In SearchNames
            If str.Contains(inputText) Then
                '包含的继续后续代码查找
            Else
                SearchNames.Clear()
                Exit For
            End If
        Next

        For Each enode As DevControlEx.NodeEx In nodeList
            Dim nodeData As NewModelCheckData.CheckNode = Me.modelCheckList.GetDataRecordByNode(enode)
            If nodeData.FullName.Contains(inputText) Then
                If SearchNames.Contains(nodeData.FullName) Then
                    Continue For
                End If
                SearchNames.Add(nodeData.FullName)
                Me.modelCheckList.FocusedNode = enode ' 设置聚焦到匹配项
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Recurses into children before testing the node itself. Only nodes at the search level are
    ''' added (1, or 2 for "构件"), so matches come out in tree order.
    ''' </summary>
    Private Sub GetAllNodes(node As DevControlEx.NodeEx, ByRef reList As List(Of DevControlEx.NodeEx), ByVal value As String)
        If node.HasChildren Then
            For Each childNode As DevControlEx.NodeEx In node.Nodes
                GetAllNodes(childNode, reList, value)
            Next
        End If
        Dim searchLevel As Integer = 1
        If PubModule.m_UiM.ActivityType = "构件" Then
            searchLevel = 2
        End If
        If node.Level = searchLevel Then
            Dim nodeData As NewModelCheckData.CheckNode = Me.modelCheckList.GetDataRecordByNode(node)
            If nodeData.FullName.Contains(value) Then
                reList.Add(node)
            End If
        End If
    End Sub
    ''' <summary>
    ''' 一键取消紫色标记
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub 一键取消紫色标记ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 一键取消紫色标记ToolStripMenuItem.Click
        ' Clears the TempShow error level from every ErrData entity of every record in listObj.
        ' The tree is rebuilt and the drawing redisplayed only if something was actually cleared.
        Dim isMdf As Boolean = False
        For Each node As NewModelCheckData.CheckNode In listObj
            If node.ErrData Is Nothing OrElse node.ErrData.Count = 0 Then
                Continue For
            End If
            For Each data In node.ErrData
                If CptErrorTypeUtil.HasError(data.pEnt, CptErrorLevel.TempShow) Then
                    CptErrorTypeUtil.ClearCptErrorLevelError(data.pEnt, CptErrorLevel.TempShow)
                    isMdf = True
                End If
            Next
        Next

        If isMdf Then
            RefreshData()
            PubModule.m_DbM.ActivityCadObj.UpdateDisplay()
        End If
    End Sub

    ''' <summary>
    ''' 一键取消蓝色标记
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub 一键取消蓝色标记ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 一键取消蓝色标记ToolStripMenuItem.Click
        ' Same as the purple-mark handler, but for the Error level.
        Dim isMdf As Boolean = False
        For Each node As NewModelCheckData.CheckNode In listObj
            If node.ErrData Is Nothing OrElse node.ErrData.Count = 0 Then
                Continue For
            End If
            For Each data In node.ErrData
                If CptErrorTypeUtil.HasError(data.pEnt, CptErrorLevel.Error) Then
                    CptErrorTypeUtil.ClearCptErrorLevelError(data.pEnt, CptErrorLevel.Error)
                    isMdf = True
                End If
            Next
        Next

        If isMdf Then
            RefreshData()
            PubModule.m_DbM.ActivityCadObj.UpdateDisplay()
        End If
    End Sub

    ''' <summary>
    ''' Bound data source, refilled in place by both RefreshData overloads and read by the
    ''' mark-clearing handlers.
    ''' </summary>
    Private listObj As New List(Of NewModelCheckData.CheckNode)
    Private IsCheck As Boolean

    Private listIsAll As New List(Of IsAll)


    ''' <summary>
    ''' Command run by left-clicking a node: it opens the error tool for the clicked records, then
    ''' builds an instance for each entity and opens the property and lookup tools on them.
    ''' </summary>
    Public Class SelectNodeCheckModel
        Inherits ExcuteMixedBase

        Private IsIns As Boolean
        Protected Overrides Function Executing(pCadObj As AxMxDrawXLib.AxMxDrawX, ParamArray inargs() As Object) As Boolean
            Param.StartPressEscExitExcute()
            Param.StartPressExcuteExitExcute()

            Dim name As String = inargs(0)
            ' level is read but not used further in this method.
            Dim level As Integer = inargs(1)
            Dim mData As List(Of NewModelCheckData.Data) = inargs(2)

            ' The error tool is started before any instance is created, so it is open even if
            ' creation stops early.
            Call ErrorUpdataToolNoError.Start(Me, name, mData)
            Dim listnew As New List(Of XInstance)
            For Each ins In mData
                Dim ent As MxDrawEntity = ins.pEnt

                Dim pIns As XInstance = XElementCreate.CreateAttrBase(PubModule.m_DbM.CptCadObj, ent)
                ' If any entity yields no instance, the method returns at once without opening the
                ' property and lookup tools.
                If pIns Is Nothing Then Return True
                listnew.Add(pIns)
            Next
            If listnew.Count <> 0 Then
                ' The property control shows the first instance's symbol, and LookUpAttr gets all
                ' instances. IsIns records that both were opened.
                UpdataPropertyControl.Start(listnew(0).GetXSymble, False)
                LookUpAttr.Start(Me, listnew.ToArray)
                IsIns = True
            End If

            Return True
        End Function

        Protected Overrides Sub OnClosed()
            ' The error tool is always closed. The property and lookup tools are closed only when
            ' Executing opened them.
            ErrorUpdataToolNoError.Close()
            If IsIns Then
                UpdataPropertyControl.Close()
                LookUpAttr.Close()
            End If
        End Sub

        Public Overrides Function GetName() As String
            Return "选中构件"
        End Function
    End Class

End Class
End Namespace
