' Base for the component lists. Each name from GetNewName is added to the tree's context menu and
' to the create popup. Clicks from either menu reach the one ItemClick override together with the
' clicked text.
Imports DevExpress.XtraBars
Imports RenraRio
Namespace CxFmLib
Public MustInherit Class CptListBase
    Public mComponentList As ComponentList
    Public MustOverride Function GetNewName(pId As Long) As String()
    Public MustOverride Sub ItemClick(sender As Object, btnName As String)
    Public Sub New(pComponentList As ComponentList, cmTreeList As ContextMenuStrip, PopMenuCreate As PopupMenu)
        mComponentList = pComponentList
        ' This runs before any derived constructor body. Overrides must therefore return names
        ' without depending on derived fields.
        Dim strs = GetNewName(-1)
        For Each strName In strs
            ' Axis names are never added, so CptAxis has no menu entries.
            If strName = DbAxis.TableName Then
                Continue For
            End If
            Dim item As ToolStripItem = cmTreeList.Items.Add(strName)
            AddHandler item.Click, AddressOf Click
            Dim psubitem = New DevExpress.XtraBars.BarButtonItem() With {.Caption = strName}
            PopMenuCreate.AddItem(psubitem)
            AddHandler psubitem.ItemClick, AddressOf ItemClick
        Next
    End Sub
    Private Sub Click(sender As Object, e As EventArgs)
        Dim menuitem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        ' The menu text is the table name it was created with.
        ItemClick(sender, menuitem.Text)
    End Sub
    Private Sub ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        ItemClick(sender, e.Link.Caption)
    End Sub

End Class
End Namespace
