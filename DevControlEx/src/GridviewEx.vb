Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>
''' The project's grid view, with the switch its designers set: IsCloseDefaultEditorRightMenu.
''' </summary>
Public Class GridviewEx
    Inherits GridView

    Private mIsCloseDefaultEditorRightMenu As Boolean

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

    Private Sub GridviewEx_ShownEditor(sender As Object, e As EventArgs) Handles Me.ShownEditor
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
