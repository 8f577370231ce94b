' Shows the components of the active floor and component type as a two-level tree and drives
' editing of them. Level-0 rows are groups, and level-1 rows are components whose ParentID equals
' a group's ID. The list is rebuilt from PubModule.m_DbM.MxDraw.GetComponentTreeList whenever one
' of the drawing, floor, category or attribute events subscribed on Load fires, and focus is then
' restored by ID or by full name. Focus changes use the CptListBase chosen by component type to
' filter the context and bar menus to the captions it returns. Menu actions run as nested command
' classes through ExcuteCmdManager with the form as their first argument, and left clicks start
' drawing tools that are deferred through two timers.
Imports System.ComponentModel
Imports System.Drawing
Imports BelneVia.Command
Imports DevExpress.XtraBars
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes

Namespace CxFmLib
Public Class ComponentList
    ''' <summary>
    ''' Bound as the tree's DataSource. Every refresh clears it, has GetComponentTreeList refill it
    ''' for the active floor and type, and then rebinds it.
    ''' </summary>
    Public list As List(Of RenraRio.GJListBdData.NewXSymbleOfType) = New List(Of RenraRio.GJListBdData.NewXSymbleOfType)
    ''' <summary>
    ''' True from creation until the first refresh completes, and again during every rebind.
    ''' ComponentTreeList_MouseDown ignores clicks while it is set, so if Load finds no active
    ''' floor, clicks are ignored until some refresh has run.
    ''' </summary>
    Dim mFirstload As Boolean = True

#Region"定义变量"
    Dim PutOnType As Integer = 0
    Private IsNoticeUI As Boolean = True

    ''' <summary>
    ''' Names already visited by the search box. Each search click focuses the first match not in
    ''' this list, so repeated clicks step through the matches.
    ''' </summary>
    Private SearchNames As New List(Of String)()
#End Region

#Region"加载，刷新"
    ''' <summary>
    ''' Subscriptions come first. Init must run before GetCptListBase, because the type dictionary
    ''' is empty until Init fills it. The tree is loaded only when a non-zero ActivityFloor and an
    ''' ActivityType are set; otherwise mCptListBase stays Nothing and the menu filtering below is
    ''' skipped.
    ''' </summary>
    Private Sub ComponentListForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load


        AddHandler PubModule.m_DbM.MxDraw.AddXSymbleEnd, AddressOf AddXSymbleEnd
        AddHandler PubModule.m_DbM.SelectComponentCatagrayNodeChange, AddressOf SelectComponentCatagrayNodeChange
        AddHandler PubModule.m_DbM.SelectFloorNodeChange, AddressOf SelectFloorNodeChange
        AddHandler PubModule.m_DbM.RefreshLookUpAttr, AddressOf RefreshLookUpAttr
        AddHandler PubModule.m_DbM.RecoEnd, AddressOf RecoEnd

        Init()
        If PubModule.m_UiM.ActivityFloor <> 0 AndAlso PubModule.m_UiM.ActivityType IsNot Nothing Then
            Call GetCptListBase(PubModule.m_UiM.ActivityType)
            Call RefreshTreeList(False)
        End If

        If mCptListBase IsNot Nothing Then
        ' GetNewName(0) gives the captions that apply with no group selected. Each context-menu
        ' item and bar link is shown only when its text appears in that array.
        Dim str As String() = mCptListBase.GetNewName(0)
        For Each item As Object In Me.cmTreeList.Items
            If TypeOf (item) Is ToolStripMenuItem Then
                Dim tsm As ToolStripMenuItem = CType(item, ToolStripMenuItem)
                If str.Contains(tsm.Text) Then
                    tsm.Visible = True
                Else
                    tsm.Visible = False
                End If
            End If
        Next
        For Each biltem As BarItemLink In Me.PopMenuCreate.ItemLinks
            If str.Contains(biltem.Caption) Then
                biltem.Item.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
            Else
                biltem.Item.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
            End If
        Next
        End If
        ' These six fixed items are set after the filtering loops, so their visibility overrides
        ' the caption match. The clear commands stay available, while copy, delete and special
        ' modify stay hidden until a row is focused.
        Me.TsmClearNoUse.Visible = True
        Me.TsmClearPickFloor.Visible = True
        Me.TsmClearAll.Visible = True
        Me.TsmCopy.Visible = False
        Me.TsmDelete.Visible = False
        Me.TsmSpecialModify.Visible = False

    End Sub


    ''' <summary>
    ''' For a symbol event whose full name equals the focused row's symbol FullName, only that row's
    ''' StrName is updated and repainted, with no rebuild. Any other symbol event rebuilds and
    ''' refocuses the previous row by ID. Instance events rebuild without restoring focus. Nothing
    ''' happens when the focused row has no record or no symbol.
    ''' </summary>
    Public Sub RefreshLookUpAttr(ByVal obj As Object, ByVal e As RenraRio.CxEvent.RefreshLookUpAttrEventArgs)
        If e.IsSymble Then
            Dim data As RenraRio.GJListBdData.NewXSymbleOfType = Me.ComponentTreeList.GetDataRecordByNode(Me.ComponentTreeList.FocusedNode)
            If data Is Nothing OrElse data.myXSymble Is Nothing Then Exit Sub
            If e.GetFullName = data.myXSymble.FullName Then
                data.StrName = data.myXSymble.FullName
                Me.ComponentTreeList.RefreshDataSource()
            Else
                Me.RefreshTreeList1(True, True)
            End If
        ElseIf e.IsIntance Then
            Me.RefreshTreeList1(False, False)
        End If
    End Sub

#End Region
#Region"更新treelist"

    ''' <summary>
    ''' Runs when recognition ends and rebuilds without restoring focus.
    ''' </summary>
    Private Sub RecoEnd()
        Me.RefreshTreeList1(True, False)
    End Sub

    ''' <summary>
    ''' Rebuilds for the floor now held in PubModule.m_UiM.ActivityFloor and expands all groups.
    ''' </summary>
    Private Sub SelectFloorNodeChange(ByVal obj As Object, ByVal e As RenraRio.CxEvent.SelectFloorNodeChangeArgs)
        Me.RefreshTreeList1(True, False)
        Me.ComponentTreeList.ExpandAll()
    End Sub
    ''' <summary>
    ''' The handler object is switched before rebuilding, so menus filtered on the next focus change
    ''' match the new type. e.Type must be a key registered in Init.
    ''' </summary>
    Private Sub SelectComponentCatagrayNodeChange(ByVal obj As Object, ByVal e As RenraRio.CxEvent.SelectComponentCatagrayNodeChangeArgs)

        Call GetCptListBase(e.Type)
        Me.RefreshTreeList1(True, False)

    End Sub


    ''' <summary>
    ''' A Nothing symbol only rebuilds. Otherwise the two flags act independently. With both set,
    ''' the tree is rebuilt twice, and the second pass focuses the new symbol by FullName, replacing
    ''' the focus restored by ID.
    ''' </summary>
    Private Sub AddXSymbleEnd(ByVal drawEx As Object, ByVal e As RenraRio.CxEvent.AddXSymbleEndArgs)
        If e.Sy Is Nothing Then
            RefreshTreeList1(True, False)
            Exit Sub
        End If
        If e.RefreshParam.IsRefreshUI Then
            RefreshTreeList1(True, False)
        End If
        If e.RefreshParam.IsFocused Then
            RefreshTreeList1(True, True)
            FocusNode(e.Sy)
        End If
    End Sub

    ''' <summary>
    ''' Stores pIsNoticeUI, then rebuilds the tree; pIsFocusedNode keeps the focused row across the
    ''' rebuild. The focused record is saved before list.Clear and afterwards matched by ID against
    ''' the new records. Only level-1 rows are searched, so a focused group row is not restored.
    ''' Example: if the focus was on a component with ID 12, it moves to whichever level-1 node now
    ''' has ID 12, or stays where the rebind left it if none has.
    ''' </summary>
    Private Sub RefreshTreeList1(ByVal pIsNoticeUI As Boolean, ByVal pIsFocusedNode As Boolean)
        IsNoticeUI = pIsNoticeUI

        Dim focusedObj As Object = Nothing
        If pIsFocusedNode Then
            If Me.ComponentTreeList.FocusedNode IsNot Nothing Then
                focusedObj = Me.ComponentTreeList.GetDataRecordByNode(Me.ComponentTreeList.FocusedNode)

            End If
        End If
        Me.list.Clear()
        PubModule.m_DbM.MxDraw.GetComponentTreeList(PubModule.m_UiM.ActivityFloor, PubModule.m_UiM.ActivityType, list)
        ' mFirstload is raised around the rebind so that ComponentTreeList_MouseDown skips clicks
        ' arriving during it.
        Me.mFirstload = True
        Me.ComponentTreeList.DataSource = list
        Me.ComponentTreeList.RefreshDataSource()
        Me.ComponentTreeList.ExpandAll()
        Me.mFirstload = False
        If focusedObj IsNot Nothing Then
            If TypeOf (focusedObj) Is RenraRio.GJListBdData.NewXSymbleOfType Then
                Dim oldData As RenraRio.GJListBdData.NewXSymbleOfType = CType(focusedObj, RenraRio.GJListBdData.NewXSymbleOfType)

                ' IsFind carries the inner loop's success out to the outer loop, because Exit For
                ' leaves only the innermost For.
                For Each node As TreeListNode In Me.ComponentTreeList.Nodes
                    Dim IsFind As Boolean = False
                    For Each childNode As TreeListNode In node.Nodes
                        Dim data As RenraRio.GJListBdData.NewXSymbleOfType = Me.ComponentTreeList.GetDataRecordByNode(childNode)
                        If data.ID = oldData.ID Then
                            Me.ComponentTreeList.FocusedNode = childNode
                            IsFind = True
                            Exit For
                        End If
                    Next
                    If IsFind Then
                        Exit For
                    End If
                Next
            End If
        End If


    End Sub
    ''' <summary>
    ''' Performs the same rebuild and focus restore as RefreshTreeList1, except that IsNoticeUI is
    ''' left unchanged. Load calls it with False.
    ''' </summary>
    Private Sub RefreshTreeList(ByVal isFocusedNode As Boolean)
        Dim focusedObj As Object = Nothing
        If isFocusedNode Then
            If Me.ComponentTreeList.FocusedNode IsNot Nothing Then
                focusedObj = Me.ComponentTreeList.GetDataRecordByNode(Me.ComponentTreeList.FocusedNode)
            End If
        End If
        Me.list.Clear()

        PubModule.m_DbM.MxDraw.GetComponentTreeList(PubModule.m_UiM.ActivityFloor, PubModule.m_UiM.ActivityType, list)
        Me.mFirstload = True
        Me.ComponentTreeList.DataSource = list
        Me.ComponentTreeList.RefreshDataSource()
        Me.ComponentTreeList.ExpandAll()
        Me.mFirstload = False
        If focusedObj IsNot Nothing Then
            If TypeOf (focusedObj) Is RenraRio.GJListBdData.NewXSymbleOfType Then
                Dim oldData As RenraRio.GJListBdData.NewXSymbleOfType = CType(focusedObj, RenraRio.GJListBdData.NewXSymbleOfType)

                For Each node As TreeListNode In Me.ComponentTreeList.Nodes
                    Dim IsFind As Boolean = False
                    For Each childNode As TreeListNode In node.Nodes
                        Dim data As RenraRio.GJListBdData.NewXSymbleOfType = Me.ComponentTreeList.GetDataRecordByNode(childNode)
                        If data.ID = oldData.ID Then
                            Me.ComponentTreeList.FocusedNode = childNode
                            IsFind = True
                            Exit For
                        End If
                    Next
                    If IsFind Then
                        Exit For
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Matches level-1 rows by comparing StrName with the symbol's FullName, which is the same text
    ''' RefreshLookUpAttr writes into StrName. Exit For stops only the inner loop, so the remaining
    ''' groups are still scanned and a later match would take the focus.
    ''' </summary>
    Private Sub FocusNode(ByVal pXsymble As RenraRio.XDbSymble.XSymble)
        For Each node As TreeListNode In Me.ComponentTreeList.Nodes
            For Each childNode As TreeListNode In node.Nodes
                Dim data As RenraRio.GJListBdData.NewXSymbleOfType = Me.ComponentTreeList.GetDataRecordByNode(childNode)
                If data.StrName = pXsymble.FullName Then
                    Me.ComponentTreeList.FocusedNode = childNode
                    Exit For
                End If
            Next
        Next

    End Sub
#End Region
#Region"右键菜单"
    ''' <summary>
    ''' A Nothing node resets the menus to the no-selection set and relies on mCptListBase already
    ''' being assigned. For a focused record, the node is passed to ActivityCptNode and a type-node
    ''' change is raised with its symbol. The menus are then filtered by level: a group row uses its
    ''' own ID as the GetNewName key and a component row uses its ParentID, so a group and its
    ''' components show the same creation captions.
    ''' </summary>
    Private Sub ComponentTreeList_FocusedNodeChanged(ByVal sender As Object, ByVal e As DevExpress.XtraTreeList.FocusedNodeChangedEventArgs) Handles ComponentTreeList.FocusedNodeChanged
        If e.Node Is Nothing Then
            Dim str As String() = mCptListBase.GetNewName(0)
            For Each item As Object In Me.cmTreeList.Items
                If TypeOf (item) Is ToolStripMenuItem Then
                    Dim tsm As ToolStripMenuItem = CType(item, ToolStripMenuItem)
                    If str.Contains(tsm.Text) Then
                        tsm.Visible = True
                    Else
                        tsm.Visible = False
                    End If
                End If
            Next
            For Each biltem As BarItemLink In Me.PopMenuCreate.ItemLinks
                If str.Contains(biltem.Caption) Then
                    biltem.Item.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
                Else
                    biltem.Item.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
                End If
            Next
            Me.TsmClearNoUse.Visible = True
            Me.TsmClearPickFloor.Visible = True
            Me.TsmClearAll.Visible = True
            Me.TsmCopy.Visible = False
            Me.TsmDelete.Visible = False
            Me.TsmSpecialModify.Visible = False
            Exit Sub
        End If

        Me.ComponentTreeList.Appearance.FocusedCell.BackColor = Color.DodgerBlue

        If Me.ComponentTreeList.FocusedNode IsNot Nothing Then
            Dim data As RenraRio.GJListBdData.NewXSymbleOfType = Me.ComponentTreeList.GetDataRecordByNode(Me.ComponentTreeList.FocusedNode)
            ' A focused row without a record stops before the notification and leaves the menus as
            ' they were.
            If data Is Nothing Then
                Exit Sub
            End If
            PubModule.m_UiM.ActivityCptNode.RefreshCptNode(Me.ComponentTreeList.FocusedNode)
            PubModule.m_DbM.RaiseSelectComponentTypeNodeChange(Me.ComponentTreeList, New RenraRio.CxEvent.SelectComponentTypeNodeChangeArgs(data.myXSymble))
            Select Case Me.ComponentTreeList.FocusedNode.Level
                Case 0
                    If mCptListBase IsNot Nothing Then
                        Dim str As String() = mCptListBase.GetNewName(data.ID)
                        For Each item As Object In Me.cmTreeList.Items
                            If TypeOf (item) Is ToolStripMenuItem Then
                                Dim tsm As ToolStripMenuItem = CType(item, ToolStripMenuItem)
                                If str.Contains(tsm.Text) Then
                                    tsm.Visible = True
                                Else
                                    tsm.Visible = False
                                End If
                            End If
                        Next
                        For Each biltem As BarItemLink In Me.PopMenuCreate.ItemLinks
                            If str.Contains(biltem.Caption) Then
                                biltem.Item.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
                            Else
                                biltem.Item.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
                            End If
                        Next
                    End If

                    ' Group rows allow delete, which removes all their children, but not copy.
                    Me.TsmClearNoUse.Visible = True
                    Me.TsmClearPickFloor.Visible = True
                    Me.TsmClearAll.Visible = True
                    Me.TsmCopy.Visible = False
                    Me.TsmDelete.Visible = True
                    Me.TsmSpecialModify.Visible = False

                Case 1
                    If mCptListBase IsNot Nothing Then
                        Dim str As String() = mCptListBase.GetNewName(data.ParentID)
                        For Each item As Object In Me.cmTreeList.Items
                            If TypeOf (item) Is ToolStripMenuItem Then
                                Dim tsm As ToolStripMenuItem = CType(item, ToolStripMenuItem)
                                If str.Contains(tsm.Text) Then
                                    tsm.Visible = True
                                Else
                                    tsm.Visible = False
                                End If
                            End If
                        Next
                        For Each biltem As BarItemLink In Me.PopMenuCreate.ItemLinks
                            If str.Contains(biltem.Caption) Then
                                biltem.Item.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
                            Else
                                biltem.Item.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
                            End If
                        Next
                    End If
                    Me.TsmClearNoUse.Visible = True
                    Me.TsmClearPickFloor.Visible = True
                    Me.TsmClearAll.Visible = True
                    Me.TsmCopy.Visible = True
                    Me.TsmDelete.Visible = True
                    ' Special modify is offered only for components under group 0 or group 2, the
                    ' two cases TsmSpecialModify_Click handles.
                    If data.ParentID = 0 OrElse data.ParentID = 2 Then

                        Me.TsmSpecialModify.Visible = True
                    Else
                        Me.TsmSpecialModify.Visible = False
                    End If
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Copies the focused component's symbol through MxDraw, then gives the copy a unique name by
    ''' appending 副本 and a counter, and finally refreshes and focuses the copy. Rows without a
    ''' record or symbol are ignored.
    ''' </summary>
    Private Class BtnCopyFun
        Inherits BelneVia.Command.ExcuteSingleCmdBase
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            Dim obj As ComponentList = inObjs(0)
            Dim data As RenraRio.GJListBdData.NewXSymbleOfType = obj.ComponentTreeList.GetDataRecordByNode(obj.ComponentTreeList.FocusedNode)
            If data Is Nothing Then
                Exit Sub
            End If
            If data.myXSymble Is Nothing Then
                Exit Sub
            End If
            Dim newSymble = PubModule.m_DbM.MxDraw.CopyByXSymble(data.myXSymble, False, "")
            ' The counter is raised while any existing name of the same type and floor contains
            ' the base name plus 副本 plus i, and the scan repeats until a full pass finds none.
            ' Example: with A副本1 and A副本2 present, the first pass moves i from 1 to 2 on the first
            ' name and to 3 on the second, and the next pass finds nothing, so the copy becomes
            ' A副本3. Contains is a substring test, so A副本10 also blocks A副本1.
            Dim i As Integer = 1
            Dim isTaken As Boolean = True
            While isTaken
                isTaken = False
                For Each xSy In PubModule.m_DbM.MxDraw.GetXSymbleOfType(data.myXSymble.ComponentType, data.myXSymble.FloorId)
                    While xSy.Name.Contains(newSymble.Name & "副本" & i)
                        i = i + 1
                        isTaken = True
                    End While
                Next
            End While
            newSymble.Name = newSymble.Name & "副本" & i

            ' For the RcKzDy type, ColumnRebar is also taken from the source symbol; both casts
            ' assume such symbols are XSymbleColunm.
            If newSymble.ComponentType = "RcKzDy" Then
                Dim newKZ As RenraRio.XDbSymble.XSymbleColunm = newSymble
                newKZ.ColumnRebar = CType(data.myXSymble, RenraRio.XDbSymble.XSymbleColunm).ColumnRebar

            End If

            ' The rebuild must come before FocusNode because the copy's row exists only once the
            ' list is refilled. FocusNode then finds the row by its new FullName.
            obj.RefreshTreeList1(True, False)
            obj.FocusNode(newSymble)
        End Sub


        ''' <summary>
        ''' Name under which the command manager runs this command.
        ''' </summary>
        Public Overrides Function GetName() As String
            Return "树形控件菜单复制"
        End Function
    End Class

    Private Sub TsmCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsmCopy.Click, BarBtnCopy.ItemClick
        ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(BtnCopyFun), Me)
    End Sub

    ''' <summary>
    ''' Deletes the focused level-1 component from the drawing and removes its row from the bound
    ''' list, then repaints without a full rebuild. For XSymbleColunm symbols, ColumnRebar is first
    ''' assigned to itself so that its property setter runs before deletion.
    ''' </summary>
    Private Class TsmDeleteFun
        Inherits BelneVia.Command.ExcuteSingleCmdBase
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            Dim obj As ComponentList = inObjs(0)


            Dim list As List(Of RenraRio.GJListBdData.NewXSymbleOfType) = obj.ComponentTreeList.DataSource

            Dim data As RenraRio.GJListBdData.NewXSymbleOfType = obj.ComponentTreeList.GetDataRecordByNode(obj.ComponentTreeList.FocusedNode)
            If TypeOf data.myXSymble Is RenraRio.XDbSymble.XSymbleColunm Then
                Dim kz As RenraRio.XDbSymble.XSymbleColunm = data.myXSymble
                kz.ColumnRebar = kz.ColumnRebar
            End If
            PubModule.m_DbM.MxDraw.DeleteByXSymble(data.myXSymble, True)
            list.Remove(data)
            obj.ComponentTreeList.RefreshDataSource()
        End Sub


        Public Overrides Function GetName() As String
            Return "树形控件菜单删除"
        End Function
    End Class
    ''' <summary>
    ''' Deletes every component of the focused group after a Yes/No confirmation. The index advances
    ''' only when the current row is kept, since List.Remove shifts later rows down. Example: with
    ''' rows g, c1, c2, x, where only c1 and c2 have ParentID equal to g's ID, c1 is removed at
    ''' index 1, c2 moves to index 1 and is removed next, and then i reaches x. All collected
    ''' symbols are deleted in one DeleteByXSymble call. The group row itself stays, and the repaint
    ''' runs even when the answer is No.
    ''' </summary>
    Private Class TsmDeleteChildsFun
        Inherits BelneVia.Command.ExcuteSingleCmdBase
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            Dim obj As ComponentList = inObjs(0)
            Dim data As RenraRio.GJListBdData.NewXSymbleOfType = obj.ComponentTreeList.GetDataRecordByNode(obj.ComponentTreeList.FocusedNode)

            If MessageBox.Show(obj, "是否删除" & data.StrName & "全部构件？", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then

                Dim list As List(Of RenraRio.GJListBdData.NewXSymbleOfType) = obj.ComponentTreeList.DataSource
                Dim syList As New List(Of RenraRio.XDbSymble.XSymble)
                Dim i As Integer = 0
                While i <= list.Count - 1
                    If list(i).ParentID = data.ID Then
                        If TypeOf list(i).myXSymble Is RenraRio.XDbSymble.XSymbleColunm Then
                            Dim kz As RenraRio.XDbSymble.XSymbleColunm = list(i).myXSymble
                            kz.ColumnRebar = kz.ColumnRebar
                        End If
                        syList.Add(list(i).myXSymble)
                        list.Remove(list(i))
                    Else
                        i = i + 1
                    End If
                End While

                PubModule.m_DbM.MxDraw.DeleteByXSymble(syList)
            End If



            obj.ComponentTreeList.RefreshDataSource()
        End Sub


        Public Overrides Function GetName() As String
            Return "树形控件菜单删除"
        End Function
    End Class
    ''' <summary>
    ''' A level-1 row deletes one component and a level-0 row deletes all children of the group;
    ''' with no focus, nothing happens.
    ''' </summary>
    Private Sub TsmDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsmDelete.Click, BarBtnDelete.ItemClick
        If Me.ComponentTreeList.FocusedNode Is Nothing Then
            Exit Sub
        End If
        If Me.ComponentTreeList.FocusedNode.Level = 1 Then
            ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(TsmDeleteFun), Me)
        ElseIf Me.ComponentTreeList.FocusedNode.Level = 0 Then
            ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(TsmDeleteChildsFun), Me)
        End If


    End Sub

    ''' <summary>
    ''' Clears unused components of the active floor and type, then rebuilds keeping focus by ID. No
    ''' focus is restored if the focused component was among those removed.
    ''' </summary>
    Private Class TsmClearNoUseFun
        Inherits BelneVia.Command.ExcuteSingleCmdBase
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            Dim obj As ComponentList = inObjs(0)
            PubModule.m_DbM.MxDraw.ClearNoUse(PubModule.m_UiM.ActivityFloor, PubModule.m_UiM.ActivityType)
            obj.RefreshTreeList1(True, True)
        End Sub


        Public Overrides Function GetName() As String
            Return "树形控件菜单清理不使用的构件"
        End Function
    End Class
    Private Sub TsmClearNoUse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsmClearNoUse.Click, BarBtnClearNoUseType.ItemClick
        ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(TsmClearNoUseFun), Me)
    End Sub

    ''' <summary>
    ''' ClearPickFloor receives no arguments, unlike the other menu commands.
    ''' </summary>
    Private Sub TsmClearPickFloor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsmClearPickFloor.Click, BarBtnSelectDelete.ItemClick
        ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(ClearPickFloor))
    End Sub

    ''' <summary>
    ''' ClearAll is given only the active type, not the floor, and the rebuild afterwards drops
    ''' focus.
    ''' </summary>
    Private Class TsmClearAllFun
        Inherits BelneVia.Command.ExcuteSingleCmdBase
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            Dim obj As ComponentList = inObjs(0)
            PubModule.m_DbM.MxDraw.ClearAll(PubModule.m_UiM.ActivityType)
            obj.RefreshTreeList1(True, False)
        End Sub


        Public Overrides Function GetName() As String
            Return "树形控件菜单清理所有构件图元"
        End Function
    End Class

    Private Sub TsmClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsmClearAll.Click, BarBtnDeleteAllType.ItemClick
        ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(TsmClearAllFun), Me)
    End Sub

    ''' <summary>
    ''' Only level-1 rows qualify. ParentID 0 needs an XSymbleIFSpecial symbol and starts DrawTool
    ''' with mode 1 and type RcJcL; ParentID 2 needs XSymbleColunmSpecial and uses mode 2 and
    ''' RcKzDy. Running commands are stopped before the tool starts, and any other symbol type does
    ''' nothing.
    ''' </summary>
    Private Sub TsmSpecialModify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsmSpecialModify.Click
        If Me.ComponentTreeList.FocusedNode Is Nothing Then
            Exit Sub
        End If
        If Me.ComponentTreeList.FocusedNode.Level = 1 Then
            Dim data As RenraRio.GJListBdData.NewXSymbleOfType = Me.ComponentTreeList.GetDataRecordByNode(Me.ComponentTreeList.FocusedNode)
            If data.ParentID = 0 Then
                If TypeOf (data.myXSymble) Is RenraRio.XDbSymble.XSymbleIFSpecial Then
                    PubModule.m_DbM.CptCadObj.StopAllCommand()
                    ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(CydeTro.DrawTool), data.myXSymble, 1, "RcJcL")
                End If
            ElseIf data.ParentID = 2 Then
                If TypeOf (data.myXSymble) Is RenraRio.XDbSymble.XSymbleColunmSpecial Then
                    PubModule.m_DbM.CptCadObj.StopAllCommand()
                    ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(CydeTro.DrawTool), data.myXSymble, 2, "RcKzDy")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles an inline rename of a component. The new name is the node's first-column display
    ''' text with any (0) removed. The comparison list comes from ParentID on the active floor: 0
    ''' RcJcL, 1 RcJcLB, 2 RcKzDy, 3 RcLl1L, 4 RcQl2L, 5 RcQl2PQ, 6 RcQqJSQ, 7 UniversalCpt, 8
    ''' RcWjZc, 9 RcWjCs, 10 RcFbJl. Any other ParentID leaves the list empty, so no duplicate check
    ''' is made.
    ''' </summary>
    Private Sub ComponentTreeList_CellValueChanged(ByVal sender As Object, ByVal e As DevExpress.XtraTreeList.CellValueChangedEventArgs) Handles ComponentTreeList.CellValueChanged
        If Me.ComponentTreeList.FocusedNode Is Nothing Then
            Exit Sub
        End If
        If Me.ComponentTreeList.FocusedNode.Level = 1 Then
            Dim data As RenraRio.GJListBdData.NewXSymbleOfType = Me.ComponentTreeList.GetDataRecordByNode(Me.ComponentTreeList.FocusedNode)
            Dim newName As String = e.Node.GetDisplayText(0).Replace("(0)", "")
            Dim list As New List(Of RenraRio.XDbSymble.XSymble)
            If data.ParentID = 0 Then
                list = PubModule.m_DbM.MxDraw.GetXSymbleOfType("RcJcL", PubModule.m_UiM.ActivityFloor)
            ElseIf data.ParentID = 1 Then
                list = PubModule.m_DbM.MxDraw.GetXSymbleOfType("RcJcLB", PubModule.m_UiM.ActivityFloor)
            ElseIf data.ParentID = 2 Then
                list = PubModule.m_DbM.MxDraw.GetXSymbleOfType("RcKzDy", PubModule.m_UiM.ActivityFloor)
            ElseIf data.ParentID = 3 Then
                list = PubModule.m_DbM.MxDraw.GetXSymbleOfType("RcLl1L", PubModule.m_UiM.ActivityFloor)
            ElseIf data.ParentID = 4 Then
                list = PubModule.m_DbM.MxDraw.GetXSymbleOfType("RcQl2L", PubModule.m_UiM.ActivityFloor)
            ElseIf data.ParentID = 5 Then
                list = PubModule.m_DbM.MxDraw.GetXSymbleOfType("RcQl2PQ", PubModule.m_UiM.ActivityFloor)
            ElseIf data.ParentID = 6 Then
                list = PubModule.m_DbM.MxDraw.GetXSymbleOfType("RcQqJSQ", PubModule.m_UiM.ActivityFloor)
            ElseIf data.ParentID = 7 Then
                list = PubModule.m_DbM.MxDraw.GetXSymbleOfType("UniversalCpt", PubModule.m_UiM.ActivityFloor)
            ElseIf data.ParentID = 8 Then
                list = PubModule.m_DbM.MxDraw.GetXSymbleOfType("RcWjZc", PubModule.m_UiM.ActivityFloor)
            ElseIf data.ParentID = 9 Then
                list = PubModule.m_DbM.MxDraw.GetXSymbleOfType("RcWjCs", PubModule.m_UiM.ActivityFloor)
            ElseIf data.ParentID = 10 Then
                list = PubModule.m_DbM.MxDraw.GetXSymbleOfType("RcFbJl", PubModule.m_UiM.ActivityFloor)
            End If
            RenameJudge(data, newName, list)
        End If
    End Sub

    ''' <summary>
    ''' originFullName is the part FullName adds around Name, found by removing Name from FullName;
    ''' stripping it from the edited text recovers the bare name. Example: Name A with FullName A(2)
    ''' gives (2), so an edit to B(2) yields B. An empty result is rejected, and so is a name
    ''' matching another symbol's Name with the same remainder. Rejection reassigns the unchanged
    ''' Name. Refresh and the rebuild run in every case, so the cell ends up showing the symbol's
    ''' actual name.
    ''' </summary>
    Private Sub RenameJudge(nodeData As RenraRio.GJListBdData.NewXSymbleOfType, newName As String, allComponent As List(Of RenraRio.XDbSymble.XSymble))
        Dim xsy As RenraRio.XDbSymble.XSymble = nodeData.myXSymble
        Dim originFullName As String = xsy.FullName.Replace(xsy.Name, "")
        If originFullName <> "" Then newName = newName.Replace(originFullName, "")

        If newName = "" Then
            MsgBox("重命名后将不使用任何名字，这是无效的操作，已阻止。", MsgBoxStyle.OkOnly, "提示")
            xsy.Name = xsy.Name
        Else
            Dim isRename As Boolean = False
            For Each xsy2 In allComponent
                Dim fullName2 = xsy2.FullName.Replace(xsy2.Name, "")
                If xsy2.Name = newName AndAlso fullName2 = originFullName Then
                    MsgBox("已存在构件“" & newName & "”，请不要输入重复的名字。", MsgBoxStyle.OkOnly, "提示")
                    xsy.Name = xsy.Name
                    isRename = True
                    Exit For
                End If
            Next
            If Not isRename Then
                xsy.Name = newName
            End If
        End If
        xsy.Refresh(False)
        Me.RefreshTreeList1(True, True)

    End Sub

    ''' <summary>
    ''' Group rows are read-only: editing is cancelled whenever the focused row is at level 0.
    ''' </summary>
    Private Sub ComponentTreeList_ShowingEditor(sender As Object, e As CancelEventArgs) Handles ComponentTreeList.ShowingEditor
        If Me.ComponentTreeList.FocusedNode.Level = 0 Then
            e.Cancel = True
        End If
    End Sub


    ''' <summary>
    ''' Only left clicks that hit a node act. The clicked node is announced the same way as a focus
    ''' change. What follows depends on the symbol's ComponentType: the three board types start
    ''' BoardRebarDrawSlj and RcWjCs starts BoardRebarDrawFj, each followed by Timer2 with tag 1 or
    ''' 2. Any other type schedules DynamicDrawing for the node through Timer1. Rows without a
    ''' symbol stop after the announcement.
    ''' </summary>
    Private Sub ComponentTreeList_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ComponentTreeList.MouseDown

        If e.Button = Windows.Forms.MouseButtons.Left Then

            Dim myEvent As New Point(e.X, e.Y)

            Dim objHitInfo As DevExpress.XtraTreeList.TreeListHitInfo = Me.ComponentTreeList.CalcHitInfo(myEvent)
            If mFirstload Then
                Exit Sub
            End If
            If objHitInfo.Node Is Nothing Then
                Exit Sub
            Else

                Dim data As RenraRio.GJListBdData.NewXSymbleOfType = Me.ComponentTreeList.GetDataRecordByNode(objHitInfo.Node)
                PubModule.m_UiM.ActivityCptNode.RefreshCptNode(objHitInfo.Node)
                PubModule.m_DbM.RaiseSelectComponentTypeNodeChange(Me.ComponentTreeList, New RenraRio.CxEvent.SelectComponentTypeNodeChangeArgs(data.myXSymble))
                If data.myXSymble IsNot Nothing Then

                    If data.myXSymble.ComponentType = "BoardOrdinary" Then
                        ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(BoardRebarDrawSlj))

                        ' The follow-up runs on the timer's tick, after this mouse handler
                        ' returns. Tag is read only then, so setting it after Start is enough.
                        Timer2.Start()
                        Timer2.Tag = 1
                    ElseIf data.myXSymble.ComponentType = "BoardFlat" Then
                        ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(BoardRebarDrawSlj))
                        Timer2.Start()
                        Timer2.Tag = 1
                    ElseIf data.myXSymble.ComponentType = "BoardSlope" Then
                        ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(BoardRebarDrawSlj))
                        Timer2.Start()
                        Timer2.Tag = 1
                    ElseIf data.myXSymble.ComponentType = "RcWjCs" Then
                        ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(BoardRebarDrawFj))
                        Timer2.Start()
                        Timer2.Tag = 2
                    Else
                        Timer1.Start()
                        Timer1.Tag = objHitInfo.Node
                    End If
                End If

            End If

        End If


    End Sub

    ''' <summary>
    ''' Resets BoardIsShow to 0, then picks the draw mode by ParentID. 0, 2 and 7 draw lines with
    ''' PutOnDrawingGeneral mode 0. 1, 3, 4 and 5 draw polylines with mode 1. 6 and 10 set polyline
    ''' and run the DrawBoard command. ParentID 8, 9 or any other value draws nothing.
    ''' </summary>
    Private Sub DynamicDrawing(ByVal currNode As TreeListNode)

        PubModule.m_UiM.DrawParam.BoardIsShow = 0
        Dim data As RenraRio.GJListBdData.NewXSymbleOfType = Me.ComponentTreeList.GetDataRecordByNode(currNode)
        If data Is Nothing Then
            Exit Sub
        End If
        If data.ParentID = 0 OrElse data.ParentID = 2 OrElse data.ParentID = 7 Then
            PubModule.m_UiM.CurrentDrawType = BelneVia.DrawType.Line
            GeneralDrawingMethod.PutOnDrawingGeneral(0, Nothing, True)
        ElseIf data.ParentID = 1 OrElse data.ParentID = 3 OrElse data.ParentID = 4 OrElse data.ParentID = 5 Then
            PubModule.m_UiM.CurrentDrawType = BelneVia.DrawType.Polyline
            GeneralDrawingMethod.PutOnDrawingGeneral(1, Nothing, True)
        ElseIf data.ParentID = 6 OrElse data.ParentID = 10 Then
            PubModule.m_UiM.CurrentDrawType = BelneVia.DrawType.Polyline
            ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(DrawBoard))
        End If
    End Sub

    ''' <summary>
    ''' Timer1.Tag holds the node stored by MouseDown. Stopping right after the call makes each
    ''' Start produce exactly one drawing.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        DynamicDrawing(Me.Timer1.Tag)
        Me.Timer1.Stop()
    End Sub
    ''' <summary>
    ''' Tag 1 follows the slj command started in MouseDown and tag 2 the fj command; any other value
    ''' only stops the timer.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick

        Dim tag As Integer = Timer2.Tag
        If tag = 1 Then
            CustomBoardRebar.DrawBoardRebarSlj(Nothing)
        ElseIf tag = 2 Then
            CustomBoardRebar.DrawBoardRebarFj()
        End If
        Me.Timer2.Stop()
    End Sub

#End Region

#Region"构件搜索"
    ''' <summary>
    ''' Steps through matching component rows on each click or Enter. Matches are leaf nodes whose
    ''' StrName contains the text, in tree order. Visited names are reset when the text is blank,
    ''' when nothing matches, when every match has been visited, or when a visited name no longer
    ''' contains the text. Example: with matches A1 and A2 for A, clicks focus A1 and then A2; the
    ''' third click sees two matches and two visited names, clears them and focuses A1 again.
    ''' </summary>
    Private Sub ButtonEdit1_ButtonClick(sender As System.Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ButtonEdit1.ButtonClick
        Dim str As String = Me.ButtonEdit1.Text
        If String.IsNullOrWhiteSpace(str) Then
            SearchNames.Clear()
            Exit Sub
        End If
        Dim lstSearch As New List(Of DevControlEx.NodeEx)
        For Each node As DevControlEx.NodeEx In Me.ComponentTreeList.Nodes
            GetAllNodes(node, lstSearch, str)
        Next
        If lstSearch.Count = 0 OrElse lstSearch.Count = SearchNames.Count Then
            SearchNames.Clear()
        End If
        ' A visited name lacking the current text means the search term has changed, so the cycle
        ' starts over.
        For Each name As String In SearchNames
            If name.Contains(str) Then

            Else
                SearchNames.Clear()
                Exit For
            End If
        Next
        ' Every entry already contains the text, so the first entry not yet visited is focused and
        ' recorded, and the loop ends.
        For Each nodeEx As DevControlEx.NodeEx In lstSearch
            Dim accData As RenraRio.GJListBdData.NewXSymbleOfType = Me.ComponentTreeList.GetDataRecordByNode(nodeEx)
            If accData.StrName.Contains(str) Then

                If SearchNames.Contains(accData.StrName) Then
                    Continue For
                Else
                    SearchNames.Add(accData.StrName)
                    Me.ComponentTreeList.FocusedNode = nodeEx
                End If

                Exit For
            End If

        Next
    End Sub
    ''' <summary>
    ''' Depth-first walk that adds only leaf nodes whose StrName contains value; a node with
    ''' children is never added itself. Every node is cast to NodeEx.
    ''' </summary>
    Private Sub GetAllNodes(ByVal node As DevControlEx.NodeEx, ByRef reList As List(Of DevControlEx.NodeEx), ByVal value As String)
        If node.HasChildren Then
            For Each n As DevControlEx.NodeEx In node.Nodes
                GetAllNodes(n, reList, value)

            Next
        Else

            Dim accData As RenraRio.GJListBdData.NewXSymbleOfType = Me.ComponentTreeList.GetDataRecordByNode(node)
            If accData.StrName.Contains(value) Then
                reList.Add(node)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Enter behaves like a button click and steps to the next match.
    ''' </summary>
    Private Sub ButtonEdit1_KeyUp(sender As Object, e As KeyEventArgs) Handles ButtonEdit1.KeyUp
        If e.KeyCode = Keys.Enter Then
            ButtonEdit1_ButtonClick(Nothing, Nothing)
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Maps a component type string to the CptListBase that supplies its menu captions. It is
    ''' filled by Init.
    ''' </summary>
    Dim dic As New Dictionary(Of String, CptListBase)
    ''' <summary>
    ''' Every handler is built with the form and both menus, so it can work on the same context menu
    ''' and bar popup this form filters.
    ''' </summary>
    Private Sub Init()
        dic.Add("EndsLine", New CptAxis(Me, Me.cmTreeList, Me.PopMenuCreate))
        dic.Add("RcFbJl", New CptFBJC(Me, Me.cmTreeList, Me.PopMenuCreate))
        dic.Add("RcJcL", New CptDLJC(Me, Me.cmTreeList, Me.PopMenuCreate))
        dic.Add("RcJcLB", New CptJCL(Me, Me.cmTreeList, Me.PopMenuCreate))
        dic.Add("RcKzDy", New CptColumn(Me, Me.cmTreeList, Me.PopMenuCreate))
        dic.Add("RcLl1L", New CptBeam(Me, Me.cmTreeList, Me.PopMenuCreate))
        dic.Add("RcQl2L", New CptCoreWall(Me, Me.cmTreeList, Me.PopMenuCreate))
        dic.Add("RcQl2PQ", New CptBrickWall(Me, Me.cmTreeList, Me.PopMenuCreate))
        dic.Add("RcQqJSQ", New CptBoard(Me, Me.cmTreeList, Me.PopMenuCreate))
        dic.Add("UniversalCpt", New CptMcd(Me, Me.cmTreeList, Me.PopMenuCreate))

    End Sub
    Dim mCptListBase As CptListBase
    ''' <summary>
    ''' Dictionary.Item throws KeyNotFoundException for a type not registered in Init, which leaves
    ''' mCptListBase at its previous handler.
    ''' </summary>
    Private Sub GetCptListBase(ByVal cptType As String)
        mCptListBase = dic.Item(cptType)

    End Sub
End Class
End Namespace
