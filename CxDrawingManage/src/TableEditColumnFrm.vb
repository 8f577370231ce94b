''' <summary>
''' Writes the text box's contents into every row's cell in the grid's current column, then repaints
''' the grid. The caller must set mDataGridView to a grid that has a current cell before the button
''' is clicked.
''' </summary>
Public Class TableEditColumnFrm
    Public mDataGridView As DataGridView
    Private Sub btnFindNext_Click(sender As Object, e As EventArgs) Handles btnFindNext.Click
        ' An empty grid closes the form without editing anything.
        If mDataGridView.Rows.Count = 0 OrElse mDataGridView.Columns.Count = 0 Then
            Me.Close()
            Exit Sub
        End If
        Dim ColumnIndex As Integer = mDataGridView.CurrentCell.ColumnIndex
        For i As Integer = 0 To mDataGridView.RowCount - 1
            Dim mRow As DataGridViewRow = mDataGridView.Rows(i)
            For Each mCell As DataGridViewCell In mRow.Cells
                ' Columns 0 and 1 are never overwritten, so if the current cell sits in one of
                ' them the click changes nothing.
                If mCell.ColumnIndex = 0 OrElse mCell.ColumnIndex = 1 Then
                    Continue For
                End If
                If ColumnIndex = mCell.ColumnIndex Then
                    mCell.Value = txtEditText.Text
                End If
            Next
        Next
        ' Repaints the grid so the new values show at once.
        mDataGridView.Refresh()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

End Class
