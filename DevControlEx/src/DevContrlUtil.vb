' Helpers for DevExpress editors. Two of them stop right-click menus from showing any items by
' adding a shared handler that empties the menu just before it opens. A factory builds a button
' editor whose text cannot be typed into and which has one captioned glyph button per argument.
' Nothing is stored between calls, and each subscribe call adds one more handler.
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars.Docking
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

''' <summary>
''' 常用的devexpress控件函数
''' </summary>
Public Class DevContrlUtil

    ''' <summary>
    ''' The handler clears the menu items on every showing, not just once.
    ''' </summary>
    Public Shared Sub ReMoveRightMenu(ByVal pTextEdit As TextEdit)
        AddHandler pTextEdit.Properties.BeforeShowMenu, AddressOf CloseShownRightMenu
    End Sub
    ''' <summary>
    ''' 关闭
    ''' </summary>
    Private Shared Sub CloseShownRightMenu(ByVal sender As Object, ByVal e As BeforeShowMenuEventArgs)
        CType(e.Menu, DXSubMenuItem).Items.Clear()
    End Sub

    Public Shared Sub ReMoveDockManagerRightMenu(pDockManager As DockManager)
        AddHandler pDockManager.PopupMenuShowing, AddressOf DockManager1_PopupMenuShowing
    End Sub
    Private Shared Sub DockManager1_PopupMenuShowing(ByVal sender As Object, ByVal e As PopupMenuShowingEventArgs)
        CType(e.Menu, DXSubMenuItem).Items.Clear()
    End Sub

    ''' <summary>
    ''' Each string becomes one button caption, in argument order. With no arguments the editor ends
    ''' up with no buttons, because the default buttons are cleared first.
    ''' </summary>
    Public Shared Function CreateRepositoryItemButtonEdit(ParamArray params As String()) As RepositoryItemButtonEdit
        Dim pRepositoryItemButtonEdit As RepositoryItemButtonEdit = New RepositoryItemButtonEdit()
        pRepositoryItemButtonEdit.AppearanceDisabled.Options.UseTextOptions = True
        pRepositoryItemButtonEdit.AppearanceDisabled.TextOptions.HAlignment = HorzAlignment.Near
        pRepositoryItemButtonEdit.AutoHeight = False
        ' Users can only press the buttons, not type into the text area.
        pRepositoryItemButtonEdit.TextEditStyle = TextEditStyles.DisableTextEditor
        pRepositoryItemButtonEdit.ButtonsStyle = BorderStyles.HotFlat
        pRepositoryItemButtonEdit.Buttons.Clear()
        Dim pEditorButton As EditorButton = Nothing
        For Each param As String In params
            pEditorButton = New EditorButton()
            pEditorButton.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph
            pEditorButton.Caption = param
            pRepositoryItemButtonEdit.Buttons.Add(pEditorButton)
        Next
        Return pRepositoryItemButtonEdit
    End Function
End Class
