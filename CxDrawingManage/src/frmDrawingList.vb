' Form that shows drawings in a checkable list, lets the user check every entry or invert the
' checks, and rename entries inline while rejecting blank names.
Imports AxMxDrawXLib
Public Class frmDrawingList

    Public mxCadObj As AxMxDrawX

    Property NodeDrawingCategory As TreeNode

    Private Sub lvwDrawingList_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles lvwDrawingList.AfterLabelEdit
        ' ListView passes Nothing here when editing ends without a change; cancelling keeps the
        ' previous text.
        If e.Label = Nothing Then
            e.CancelEdit = True
        ElseIf e.Label.Trim = "" Then
            e.CancelEdit = True
            MessageBox.Show(Me, "请输入有效图号专题名称！", "图号专题名称", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    Private Sub btnSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectAll.Click
        Dim items As ListViewItem
        For Each items In lvwDrawingList.Items
            items.Checked = True
        Next
    End Sub
    Private Sub btnSelectOther_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectOther.Click
        Dim items As ListViewItem
        For Each items In lvwDrawingList.Items
            ' Inverts each item separately, so two checked and one unchecked become one checked
            ' and two unchecked.
            items.Checked = Not items.Checked
        Next
    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()

    End Sub
End Class
