Namespace Global.DataGridViewDropList

    ''' <summary>
    ''' A text column of a DataGridView whose header cell carries a drop-down list of names: picking
    ''' one names the column (its HeaderText).
    ''' </summary>
    Public Class DataGridViewDropListTextBoxColumn
        Inherits DataGridViewTextBoxColumn

        Public Sub New()
            MyBase.New()
            Me.HeaderCell = New DataGridViewDropListColumnHeader()
            Me.SortMode = DataGridViewColumnSortMode.NotSortable
        End Sub
    End Class

    ''' <summary>The list of names that drops down under a column header.</summary>
    Public Class FilterListBox
        Inherits ListBox

        Public Sub New()
            Me.Visible = False
            Me.IntegralHeight = True
            Me.BorderStyle = BorderStyle.FixedSingle
            Me.TabStop = False
        End Sub
    End Class

    ''' <summary>
    ''' A column header cell with a drop-down button on its right. A click on the header shows
    ''' dropDownListBox under it; picking an item makes it the column's header text and hides the
    ''' list; Escape or leaving the list hides it unchanged. The cell joins SelectedIndexChanged when it
    ''' is made, before any other handler, so handlers joined later read the new header text.
    ''' </summary>
    Public Class DataGridViewDropListColumnHeader
        Inherits DataGridViewColumnHeaderCell

        Public ReadOnly dropDownListBox As New FilterListBox()
        Private Const ButtonWidth As Integer = 16

        Public Sub New()
            MyBase.New()
            AddHandler dropDownListBox.SelectedIndexChanged, AddressOf ListBox_SelectedIndexChanged
            AddHandler dropDownListBox.KeyDown, AddressOf ListBox_KeyDown
            AddHandler dropDownListBox.LostFocus, AddressOf ListBox_LostFocus
        End Sub

        Private Sub ListBox_SelectedIndexChanged(sender As Object, e As EventArgs)
            If dropDownListBox.SelectedItem Is Nothing OrElse Me.OwningColumn Is Nothing Then Return
            Me.OwningColumn.HeaderText = CStr(dropDownListBox.SelectedItem)
            HideDropDownList()
        End Sub

        Private Sub ListBox_KeyDown(sender As Object, e As KeyEventArgs)
            If e.KeyCode = Keys.Escape Then HideDropDownList()
        End Sub

        Private Sub ListBox_LostFocus(sender As Object, e As EventArgs)
            HideDropDownList()
        End Sub

        Protected Overrides Sub OnMouseClick(e As DataGridViewCellMouseEventArgs)
            MyBase.OnMouseClick(e)
            If e.Button = MouseButtons.Left Then ShowDropDownList()
        End Sub

        ''' <summary>Shows the list under the header, at least as wide as the column.</summary>
        Private Sub ShowDropDownList()
            Dim grid = Me.DataGridView
            If grid Is Nothing OrElse Me.OwningColumn Is Nothing Then Return
            If dropDownListBox.Parent IsNot grid Then grid.Controls.Add(dropDownListBox)
            Dim rect = grid.GetCellDisplayRectangle(Me.ColumnIndex, -1, False)
            dropDownListBox.SetBounds(rect.Left, rect.Bottom, Math.Max(rect.Width, 80),
                                      Math.Min(grid.ClientSize.Height - rect.Bottom, dropDownListBox.ItemHeight * Math.Max(1, Math.Min(dropDownListBox.Items.Count, 12)) + 4))
            ' No item is chosen while the list is open, so picking the current name counts too;
            ' with nothing chosen every handler of the list returns at once.
            dropDownListBox.SelectedIndex = -1
            dropDownListBox.Visible = True
            dropDownListBox.BringToFront()
            dropDownListBox.Focus()
        End Sub

        Private Sub HideDropDownList()
            If dropDownListBox.Visible Then dropDownListBox.Visible = False
            If Me.DataGridView IsNot Nothing Then Me.DataGridView.InvalidateCell(Me)
        End Sub

        Protected Overrides Sub Paint(graphics As Graphics, clipBounds As Rectangle, cellBounds As Rectangle, rowIndex As Integer,
                                      dataGridViewElementState As DataGridViewElementStates, value As Object, formattedValue As Object,
                                      errorText As String, cellStyle As DataGridViewCellStyle, advancedBorderStyle As DataGridViewAdvancedBorderStyle,
                                      paintParts As DataGridViewPaintParts)
            MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, dataGridViewElementState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
            ' The drop-down arrow on the right of the header.
            Dim cx = cellBounds.Right - ButtonWidth \ 2 - 2
            Dim cy = cellBounds.Top + cellBounds.Height \ 2
            graphics.FillPolygon(Brushes.Black, New Point() {New Point(cx - 4, cy - 2), New Point(cx + 4, cy - 2), New Point(cx, cy + 3)})
        End Sub
    End Class
End Namespace
