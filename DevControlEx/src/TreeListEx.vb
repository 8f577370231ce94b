Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes

''' <summary>
''' The project's tree list: its nodes are NodeEx (callers cast them so), and three switches set
''' in the designers.
''' </summary>
Public Class TreeListEx
    Inherits TreeList

    Private mIsCloseDefaultEditorRightMenu As Boolean
    Private mLinking As Boolean

    ''' <summary>
    ''' The callers' rows of the first level take the parent value -1 (a row of parent 0 is a child
    ''' of the row keyed 0, as the floor lists and the border groups of key 0 are built).
    ''' </summary>
    Public Sub New()
        RootValue = -1
    End Sub

    ''' <summary>
    ''' True: the cell editors of the columns show no context menu (cut/copy/paste).
    ''' </summary>
    Public Property IsCloseDefaultEditorRightMenu As Boolean
        Get
            Return mIsCloseDefaultEditorRightMenu
        End Get
        Set(value As Boolean)
            mIsCloseDefaultEditorRightMenu = value
            HookEditorMenus()
        End Set
    End Property

    ''' <summary>
    ''' True: a frozen node (NodeEx.IsFrozen) may take the focus; False: the focus stays where it is.
    ''' </summary>
    Public Property IsFocusedFrozenNode As Boolean

    ''' <summary>
    ''' True: checking a node checks all below it, and each parent shows whether all, some or none
    ''' of its children are checked.
    ''' </summary>
    Public Property IsOpenLinkStake As Boolean

    Protected Overrides Function CreateNode(nodeID As Integer, owner As TreeListNodes, tag As Object) As TreeListNode
        Return New NodeEx(nodeID, owner)
    End Function

    Private Sub TreeListEx_AfterCheckNode(sender As Object, e As NodeEventArgs) Handles Me.AfterCheckNode
        If Not IsOpenLinkStake OrElse mLinking Then Return
        mLinking = True
        Try
            Dim state = If(e.Node.Checked, CheckState.Checked, CheckState.Unchecked)
            SetChildrenState(e.Node, state)
            Dim parent = e.Node.ParentNode
            While parent IsNot Nothing
                parent.CheckState = GetParentState(parent)
                parent = parent.ParentNode
            End While
        Finally
            mLinking = False
        End Try
    End Sub

    Private Shared Sub SetChildrenState(node As TreeListNode, state As CheckState)
        For Each child As TreeListNode In node.Nodes
            child.CheckState = state
            SetChildrenState(child, state)
        Next
    End Sub

    Private Shared Function GetParentState(parent As TreeListNode) As CheckState
        Dim checkedCount = 0
        For Each child As TreeListNode In parent.Nodes
            If child.CheckState = CheckState.Indeterminate Then Return CheckState.Indeterminate
            If child.CheckState = CheckState.Checked Then checkedCount += 1
        Next
        If checkedCount = 0 Then Return CheckState.Unchecked
        If checkedCount = parent.Nodes.Count Then Return CheckState.Checked
        Return CheckState.Indeterminate
    End Function

    Protected Overrides Sub OnBeforeSelect(e As TreeViewCancelEventArgs)
        Dim node = If(e.Node Is Nothing, Nothing, TryCast(e.Node.Tag, NodeEx))
        If node IsNot Nothing AndAlso node.IsFrozen AndAlso Not IsFocusedFrozenNode Then
            e.Cancel = True
            Return
        End If
        MyBase.OnBeforeSelect(e)
    End Sub

    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        MyBase.OnHandleCreated(e)
        HookEditorMenus()
    End Sub

    ' The editors are the columns' repository items; each gets the handler once.
    Private Sub HookEditorMenus()
        If Not mIsCloseDefaultEditorRightMenu Then Return
        For Each column In Columns
            Dim item As RepositoryItem = column.ColumnEdit
            If item Is Nothing Then Continue For
            RemoveHandler item.BeforeShowMenu, AddressOf ClearEditorMenu
            AddHandler item.BeforeShowMenu, AddressOf ClearEditorMenu
        Next
    End Sub

    Private Sub ClearEditorMenu(sender As Object, e As DevExpress.XtraEditors.Controls.BeforeShowMenuEventArgs)
        If mIsCloseDefaultEditorRightMenu Then e.Menu.Items.Clear()
    End Sub
End Class
