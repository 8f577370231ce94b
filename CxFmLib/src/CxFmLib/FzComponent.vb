' Lets the user pick a component type from a two-level tree and apply it to the custom entities
' held in listCus. On load the tree is filled for the active floor and currType, and the child
' node matching the first entity's symbol is focused. Double-clicking a child node writes that
' symbol's handle as every entity's block name, refreshes the display and closes the form. Closing
' clears the entity highlights and calls PickReplaceSub.
Imports RenraRio
Imports MxDrawXLib


Namespace CxFmLib
Public Class FzComponent
    Dim list As New List(Of GJListBdData.NewXSymbleOfType)
    ''' <summary>
    ''' Callers fill this and set currType before the form loads; Load reads listCus(0), so the list
    ''' must not be empty by then.
    ''' </summary>
    Public listCus As New List(Of MxDrawCustomEntity)
    Public currType As String = ""
    Private Sub FzComponent_Load(sender As Object, e As EventArgs) Handles Me.Load
        m_UiM.GuidanceTool.SetInfo("移动鼠标拾取编辑的构件...")
        m_DbM.MxDraw.GetComponentTreeList(m_UiM.ActivityFloor, currType, list)
        ComponentTreeList.DataSource = list
        ComponentTreeList.ExpandAll()
        ' Only the first entity decides which tree node starts focused; the other entities are not
        ' consulted.
        Dim cpt = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, listCus(0))
        For Each row As DevExpress.XtraTreeList.Nodes.TreeListNode In ComponentTreeList.Nodes
            For Each child As DevExpress.XtraTreeList.Nodes.TreeListNode In row.Nodes
                Dim data As GJListBdData.NewXSymbleOfType = ComponentTreeList.GetDataRecordByNode(child)
                ' Only level-1 children are searched; the first one whose full name matches gets
                ' focus and ends the whole load handler.
                If data.myXSymble.FullName = cpt.GetXSymble.FullName Then
                    ComponentTreeList.FocusedNode = child
                    Return
                End If
            Next
        Next
    End Sub

    Private Sub ComponentTreeList_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles ComponentTreeList.MouseDoubleClick
        Dim mousePoint As New Point(e.X, e.Y)
        Dim info As DevExpress.XtraTreeList.TreeListHitInfo = Me.ComponentTreeList.CalcHitInfo(mousePoint)

        If info.Node Is Nothing Then
            Return
        End If
        ' Level 0 nodes are group rows, so only a child node yields a symbol record that can be
        ' applied.
        If info.Node.Level = 1 Then
            Dim row As GJListBdData.NewXSymbleOfType = ComponentTreeList.GetDataRecordByNode(info.Node)
            Dim listCpt As New List(Of Long)
            For i As Integer = 0 To listCus.Count - 1
                Dim cpt = listCus(i)
                XComponentParam.SetBlockName(cpt, row.myXSymble.GetHandle())
                cpt.AssertWriteEnabled()
                listCpt.Add(cpt.ObjectID)
            Next
            ' The display is refreshed once, after every entity has been rewritten.
            m_DbM.CptCadObj.UpdateDisplay()
            Me.Close()
        End If
    End Sub

    Private Sub ComponentTreeList_FocusedNodeChanged(sender As Object, e As DevExpress.XtraTreeList.FocusedNodeChangedEventArgs) Handles ComponentTreeList.FocusedNodeChanged
        If e.Node Is Nothing Then
            Return
        End If
        ComponentTreeList.Appearance.FocusedCell.BackColor = Color.DodgerBlue
    End Sub

    Private Sub FzComponent_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        m_UiM.GuidanceTool.SetInfo("退出构件布置功能...")
        ' Runs however the form closes, including when no node was double-clicked.
        For Each item In listCus
            item.Highlight(False)
        Next
        Dim gf As New GeneralFunction
        gf.PickReplaceSub()
    End Sub
End Class
End Namespace
