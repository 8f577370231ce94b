' Keeps a list of JCData records (LisJCData, with filterLisJCData as the set scanned for types) in
' step with two grids: a WinForms DataGridView grdSrcData of source rows and a DevExpress view
' GridDestView that shows and edits the records. Editing a source cell rebuilds the list and
' reloads the view. Deleting view rows removes the matching IDs from LisJCData and reloads.
' Editing one view cell copies the value to every other selected cell, and a change of Type
' decides which of columns 8–15 are visible. Closing the form erases the drawing entities whose
' handles were collected in listHandle.
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class JCTableChangeForm
    Inherits BelneVia.Command.ExcuteFormCmdBase
    Implements PickBoxChange1

    ''' <summary>
    ''' Every selected row is resolved to its JCData before Loadgrddest runs, so the row handles
    ''' from GetSelectedRows still match the rows being read. Records are matched by ID, not by
    ''' position, and only the first record with that ID is removed. With no selected row, nothing
    ''' is removed and focus is left alone.
    ''' </summary>
    Private Sub SpbDeleteGrddestRow_Click(sender As Object, e As EventArgs) Handles SpbDeleteGrddestRow.Click
        Dim lisRow = GridDestView.GetSelectedRows()
        For Each row As Integer In lisRow
            Dim selData = CType(GridDestView.GetRow(row), JCData)
            For r As Integer = 0 To LisJCData.Count - 1
                If LisJCData(r).ID = selData.ID Then
                    LisJCData.RemoveAt(r)
                    Exit For
                End If
            Next
        Next
        Loadgrddest()
        ' Deleting several rows sends focus to the first row. Deleting one row keeps the same
        ' handle, which now holds the following record. If the deleted row was the last one, its
        ' handle equals the new RowCount and focus steps back one: with 5 rows and handle 4
        ' deleted, RowCount becomes 4, so focus goes to 3.
        If lisRow.Count > 1 Then
            GridDestView.FocusedRowHandle = 0
        ElseIf lisRow.Count = 1 Then
            If lisRow(0) = GridDestView.RowCount Then
                GridDestView.FocusedRowHandle = lisRow(0) - 1
            Else
                GridDestView.FocusedRowHandle = lisRow(0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The list is rebuilt before it is reloaded. Loadgrddest run first would show the records as
    ''' they were before the edit.
    ''' </summary>
    Private Sub grdSrcData_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles grdSrcData.CellEndEdit
        InitLisJCData()
        Loadgrddest()
    End Sub

    ''' <summary>
    ''' The pick-count from the interface call is stored in selNum before the call is passed to the
    ''' two-argument PickBoxChange overload, so that overload already sees the new count.
    ''' </summary>
    Private Sub PickBoxChange(pickBox As Microsoft.VisualBasic.Collection, listPolylineHandle As List(Of String), pSelNum As Integer) Implements PickBoxChange1.PickBoxChange
        selNum = pSelNum
        PickBoxChange(pickBox, listPolylineHandle)
    End Sub
    Private Sub JCTableChangeForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Each handle that still resolves to a drawing entity is erased. Handles that no longer
        ' resolve, and objects that are not MxDrawEntity, are skipped. The list is then cleared so
        ' a later pass cannot erase them again. The drawing is refreshed and the IsOpent flag and
        ' guidance text are reset even when listHandle is Nothing.
        If Not listHandle Is Nothing Then
            For Each stm In listHandle
                If Not projDBManage.DrawingCadObj.HandleToObject(stm) Is Nothing Then
                    '得到表框对象 
                    Dim Obj As Object = projDBManage.DrawingCadObj.HandleToObject(stm)
                    If Obj Is Nothing Then
                        Continue For
                    End If
                    If TypeOf Obj Is MxDrawXLib.MxDrawEntity Then
                        Dim tmpPolyline As MxDrawXLib.MxDrawEntity = Obj
                        tmpPolyline.Erase()

                    End If
                End If
            Next
            listHandle.Clear()
        End If
        projDBManage.DrawingCadObj.Refresh()
        IsOpent = False
        projUiManage.GuidanceTool.SetInfo("")
    End Sub
    ''' <summary>
    ''' 自定义序号列
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub GridDestView_CustomDrawRowIndicator(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowIndicatorCustomDrawEventArgs) Handles GridDestView.CustomDrawRowIndicator
        ' Data rows get 1-based numbers, so row handle 0 shows "1". Any other indicator cell, such
        ' as a negative handle for a total or group row, shows the "合计" label instead.
        If e.RowHandle >= 0 AndAlso e.Info.IsRowIndicator Then
            e.Info.DisplayText = (e.RowHandle + 1).ToString()
        Else
            e.Info.DisplayText = "合计"
        End If
    End Sub

    ''' <summary>
    ''' 选中行更改时触发，行到行
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub GridDestView_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridDestView.FocusedRowChanged
        ' The source selection is cleared first so only the matching row stays selected. The
        ' record's ID is compared with the source row's Index, so ID 3 selects and scrolls to
        ' grdSrcData row 3. When focus moves to a handle with no record, GetRow gives Nothing and
        ' the source grid is left with no selection.
        grdSrcData.ClearSelection()
        Dim entity As JCData = CType(GridDestView.GetRow(e.FocusedRowHandle), JCData)
        If entity Is Nothing Then
            Return
        End If
        For i As Integer = 0 To grdSrcData.Rows.Count - 1
            If entity.ID = grdSrcData.Rows(i).Index Then
                grdSrcData.Rows(i).Selected = True
                grdSrcData.FirstDisplayedScrollingRowIndex = i
                Exit For
            End If
        Next

    End Sub

    Private Sub Panel1_Paint(sender As Object, e As PaintEventArgs) Handles Panel1.Paint
        ' The resource image is drawn unscaled at the panel's top-left corner on every paint.
        Dim bitmap As Image = My.Resources.Resources.基础注释
        Dim vPoint As New PointF
        vPoint.X = 0
        vPoint.Y = 0
        e.Graphics.DrawImage(bitmap, vPoint)
    End Sub
    ''' <summary>
    ''' 改变改单元格，突出显示行内容
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub GridDestView_CustomDrawCell(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles GridDestView.CustomDrawCell
        ' lisNoSuccessId holds 1-based IDs, so ID n marks row handle n-1: ID 3 colours row handle
        ' 2. Cells in those rows get a yellow background, except cells that are currently
        ' selected, so the selection highlight stays visible. This runs for every drawn cell, so
        ' both lists are scanned on each cell paint.
        Dim selCells As GridCell() = GridDestView.GetSelectedCells()
        For Each ID As Integer In lisNoSuccessId
            If e.RowHandle = ID - 1 Then
                Dim bl As Boolean = False
                If Not selCells Is Nothing Then
                    For Each cell As GridCell In selCells
                        If cell.RowHandle = e.RowHandle AndAlso cell.Column.ColumnHandle = e.Column.ColumnHandle Then
                            bl = True
                            Exit For
                        End If
                    Next
                End If

                If Not bl Then
                    e.Appearance.BackColor = Color.Yellow
                End If


            End If
        Next

    End Sub

    ''' <summary>
    ''' The edited cell already holds the new value. Every other selected cell receives the same
    ''' text through the column-handle-to-property mapping below. Columns with handles above 19 are
    ''' not copied.
    ''' </summary>
    Private Sub GridDestView_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles GridDestView.CellValueChanged
        Dim newVal As String = e.Value.ToString()
        Dim selCells As GridCell() = GridDestView.GetSelectedCells()
        For Each cell As GridCell In selCells
            If cell.RowHandle = e.RowHandle AndAlso cell.Column.ColumnHandle = e.Column.ColumnHandle Then
                Continue For
            End If
            Dim entity As JCData = CType(GridDestView.GetRow(cell.RowHandle), JCData)
            ' Column handles 0–19 map in order to Type, JCName, the two elevations, three groups
            ' of section size/width/height/thickness (4–7, 8–11, 12–15), and the four fields hxdj,
            ' zxdj, jdhxmj and jdzxmj.
            If cell.Column.ColumnHandle = 0 Then
                entity.Type = newVal
            ElseIf cell.Column.ColumnHandle = 1 Then
                entity.JCName = newVal
            ElseIf cell.Column.ColumnHandle = 2 Then
                entity.BaseElevation = newVal
            ElseIf cell.Column.ColumnHandle = 3 Then
                entity.TopElevation = newVal
            ElseIf cell.Column.ColumnHandle = 4 Then
                entity.SectionSizeS1 = newVal
            ElseIf cell.Column.ColumnHandle = 5 Then
                entity.WidthA1 = newVal
            ElseIf cell.Column.ColumnHandle = 6 Then
                entity.HeightB1 = newVal
            ElseIf cell.Column.ColumnHandle = 7 Then
                entity.ThicknessH1 = newVal
            ElseIf cell.Column.ColumnHandle = 8 Then
                entity.SectionSizeS2 = newVal
            ElseIf cell.Column.ColumnHandle = 9 Then
                entity.WidthA2 = newVal
            ElseIf cell.Column.ColumnHandle = 10 Then
                entity.HeightB2 = newVal
            ElseIf cell.Column.ColumnHandle = 11 Then
                entity.ThicknessH2 = newVal
            ElseIf cell.Column.ColumnHandle = 12 Then
                entity.SectionSizeS3 = newVal
            ElseIf cell.Column.ColumnHandle = 13 Then
                entity.WidthA3 = newVal
            ElseIf cell.Column.ColumnHandle = 14 Then
                entity.HeightB3 = newVal
            ElseIf cell.Column.ColumnHandle = 15 Then
                entity.ThicknessH3 = newVal
            ElseIf cell.Column.ColumnHandle = 16 Then
                entity.hxdj = newVal
            ElseIf cell.Column.ColumnHandle = 17 Then
                entity.zxdj = newVal
            ElseIf cell.Column.ColumnHandle = 18 Then
                entity.jdhxmj = newVal
            ElseIf cell.Column.ColumnHandle = 19 Then
                entity.jdzxmj = newVal
            End If

        Next
        ' showType starts at 1. Any item of the first three listed types raises it to 2, but only
        ' while it is below 2. Any "雨水口" item sets it to 3, so 3 wins whatever the order: [集水井,
        ' 雨水口, 跌水井] gives 2, then 3, and it stays 3.
        Dim showType As Integer = 1
        For Each itm In filterLisJCData
            If itm.Type = "集水井" OrElse itm.Type = "跌水井" OrElse itm.Type = "<unreadable>" Then
                If showType < 2 Then
                    showType = 2
                End If
            ElseIf itm.Type = "雨水口" Then
                showType = 3
            End If
        Next
        ' Only column handles 8–15 are touched. Level 1 hides 8–15, level 2 shows 8–11 and hides
        ' 12–15, and level 3 shows all of 8–15.
        If showType = 1 Then
            For c As Integer = 0 To GridDestView.Columns.Count - 1
                If GridDestView.Columns(c).ColumnHandle = 8 OrElse GridDestView.Columns(c).ColumnHandle = 9 OrElse GridDestView.Columns(c).ColumnHandle = 10 OrElse GridDestView.Columns(c).ColumnHandle = 11 OrElse GridDestView.Columns(c).ColumnHandle = 12 OrElse GridDestView.Columns(c).ColumnHandle = 13 OrElse GridDestView.Columns(c).ColumnHandle = 14 OrElse GridDestView.Columns(c).ColumnHandle = 15 Then
                    GridDestView.Columns(c).Visible = False
                End If

            Next
        ElseIf showType = 2 Then
            For c As Integer = 0 To GridDestView.Columns.Count - 1
                If GridDestView.Columns(c).ColumnHandle = 12 OrElse GridDestView.Columns(c).ColumnHandle = 13 OrElse GridDestView.Columns(c).ColumnHandle = 14 OrElse GridDestView.Columns(c).ColumnHandle = 15 Then
                    GridDestView.Columns(c).Visible = False
                ElseIf GridDestView.Columns(c).ColumnHandle = 8 OrElse GridDestView.Columns(c).ColumnHandle = 9 OrElse GridDestView.Columns(c).ColumnHandle = 10 OrElse GridDestView.Columns(c).ColumnHandle = 11 Then
                    GridDestView.Columns(c).Visible = True
                End If

            Next
        ElseIf showType = 3 Then
            For c As Integer = 0 To GridDestView.Columns.Count - 1
                If GridDestView.Columns(c).ColumnHandle = 8 OrElse GridDestView.Columns(c).ColumnHandle = 9 OrElse GridDestView.Columns(c).ColumnHandle = 10 OrElse GridDestView.Columns(c).ColumnHandle = 11 OrElse GridDestView.Columns(c).ColumnHandle = 12 OrElse GridDestView.Columns(c).ColumnHandle = 13 OrElse GridDestView.Columns(c).ColumnHandle = 14 OrElse GridDestView.Columns(c).ColumnHandle = 15 Then
                    GridDestView.Columns(c).Visible = True
                End If

            Next
        End If

        ' VisibleIndex is renumbered from 0 over the visible columns in collection order. Columns
        ' that have just been re-shown therefore return to their place in the Columns order, and
        ' the visible positions have no gaps.
        Dim visibleIndex As Integer = 0
        For Each col As GridColumn In GridDestView.Columns
            If Not col.Visible Then
                Continue For
            End If
            col.VisibleIndex = visibleIndex
            visibleIndex += 1
        Next

        GridDestView.RefreshData()

    End Sub
    ''' <summary>
    ''' Doubles the values in the selected cells of the elevation columns (2, 3) and the
    ''' width/height/thickness columns (5–7, 9–11, 13–15). Section-size columns 4, 8 and 12, and the
    ''' text columns, are left alone. A value must pass IsNumeric, so "1.5" becomes 3 while an empty
    ''' or non-numeric value stays unchanged.
    ''' </summary>
    Private Sub SpbNumX2_Click(sender As Object, e As EventArgs) Handles SpbNumX2.Click
        Dim selCells As GridCell() = GridDestView.GetSelectedCells()
        For Each cell As GridCell In selCells
            Dim entity As JCData = CType(GridDestView.GetRow(cell.RowHandle), JCData)
            If cell.Column.ColumnHandle = 2 Then
                If IsNumeric(entity.BaseElevation) Then
                    entity.BaseElevation = CDbl(entity.BaseElevation) * 2
                End If
            ElseIf cell.Column.ColumnHandle = 3 Then
                If IsNumeric(entity.TopElevation) Then
                    entity.TopElevation = CDbl(entity.TopElevation) * 2
                End If
            ElseIf cell.Column.ColumnHandle = 5 Then
                If IsNumeric(entity.WidthA1) Then
                    entity.WidthA1 = CDbl(entity.WidthA1) * 2
                End If
            ElseIf cell.Column.ColumnHandle = 6 Then
                If IsNumeric(entity.HeightB1) Then
                    entity.HeightB1 = CDbl(entity.HeightB1) * 2
                End If
            ElseIf cell.Column.ColumnHandle = 7 Then
                If IsNumeric(entity.ThicknessH1) Then
                    entity.ThicknessH1 = CDbl(entity.ThicknessH1) * 2
                End If
            ElseIf cell.Column.ColumnHandle = 9 Then
                If IsNumeric(entity.WidthA2) Then
                    entity.WidthA2 = CDbl(entity.WidthA2) * 2
                End If
            ElseIf cell.Column.ColumnHandle = 10 Then
                If IsNumeric(entity.HeightB2) Then
                    entity.HeightB2 = CDbl(entity.HeightB2) * 2
                End If
            ElseIf cell.Column.ColumnHandle = 11 Then
                If IsNumeric(entity.ThicknessH2) Then
                    entity.ThicknessH2 = CDbl(entity.ThicknessH2) * 2
                End If
            ElseIf cell.Column.ColumnHandle = 13 Then
                If IsNumeric(entity.WidthA3) Then
                    entity.WidthA3 = CDbl(entity.WidthA3) * 2
                End If
            ElseIf cell.Column.ColumnHandle = 14 Then
                If IsNumeric(entity.HeightB3) Then
                    entity.HeightB3 = CDbl(entity.HeightB3) * 2
                End If
            ElseIf cell.Column.ColumnHandle = 15 Then
                If IsNumeric(entity.ThicknessH3) Then
                    entity.ThicknessH3 = CDbl(entity.ThicknessH3) * 2
                End If
            End If
        Next
        GridDestView.RefreshData()

    End Sub

    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        ' Hands a new PutOnSign command, built with this form, to the shared command manager to
        ' run.
        BelneVia.Command.ExcuteCmdManager.DoCommand(New PutOnSign(Me))
    End Sub

    ''' <summary>
    ''' The chosen text is written only to selected cells in column 0, the Type column. Because Type
    ''' may have changed, the column visibility from CellValueChanged is repeated here. The two
    ''' copies of that logic must be kept the same.
    ''' </summary>
    Private Sub ToolStripComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ToolStripComboBox1.SelectedIndexChanged
        Dim newVal As String = ToolStripComboBox1.Text
        Dim selCells As GridCell() = GridDestView.GetSelectedCells()
        For Each cell As GridCell In selCells
            Dim entity As JCData = CType(GridDestView.GetRow(cell.RowHandle), JCData)
            If cell.Column.ColumnHandle = 0 Then
                entity.Type = newVal
            End If
        Next

        Dim showType As Integer = 1
        For Each itm In filterLisJCData
            If itm.Type = "集水井" OrElse itm.Type = "跌水井" OrElse itm.Type = "<unreadable>" Then
                If showType < 2 Then
                    showType = 2
                End If
            ElseIf itm.Type = "雨水口" Then
                showType = 3
            End If
        Next
        If showType = 1 Then
            For c As Integer = 0 To GridDestView.Columns.Count - 1
                If GridDestView.Columns(c).ColumnHandle = 8 OrElse GridDestView.Columns(c).ColumnHandle = 9 OrElse GridDestView.Columns(c).ColumnHandle = 10 OrElse GridDestView.Columns(c).ColumnHandle = 11 OrElse GridDestView.Columns(c).ColumnHandle = 12 OrElse GridDestView.Columns(c).ColumnHandle = 13 OrElse GridDestView.Columns(c).ColumnHandle = 14 OrElse GridDestView.Columns(c).ColumnHandle = 15 Then
                    GridDestView.Columns(c).Visible = False
                End If

            Next
        ElseIf showType = 2 Then
            For c As Integer = 0 To GridDestView.Columns.Count - 1
                If GridDestView.Columns(c).ColumnHandle = 12 OrElse GridDestView.Columns(c).ColumnHandle = 13 OrElse GridDestView.Columns(c).ColumnHandle = 14 OrElse GridDestView.Columns(c).ColumnHandle = 15 Then
                    GridDestView.Columns(c).Visible = False
                ElseIf GridDestView.Columns(c).ColumnHandle = 8 OrElse GridDestView.Columns(c).ColumnHandle = 9 OrElse GridDestView.Columns(c).ColumnHandle = 10 OrElse GridDestView.Columns(c).ColumnHandle = 11 Then
                    GridDestView.Columns(c).Visible = True
                End If

            Next
        ElseIf showType = 3 Then
            For c As Integer = 0 To GridDestView.Columns.Count - 1
                If GridDestView.Columns(c).ColumnHandle = 8 OrElse GridDestView.Columns(c).ColumnHandle = 9 OrElse GridDestView.Columns(c).ColumnHandle = 10 OrElse GridDestView.Columns(c).ColumnHandle = 11 OrElse GridDestView.Columns(c).ColumnHandle = 12 OrElse GridDestView.Columns(c).ColumnHandle = 13 OrElse GridDestView.Columns(c).ColumnHandle = 14 OrElse GridDestView.Columns(c).ColumnHandle = 15 Then
                    GridDestView.Columns(c).Visible = True
                End If

            Next
        End If

        Dim visibleIndex As Integer = 0
        For Each col As GridColumn In GridDestView.Columns
            If Not col.Visible Then
                Continue For
            End If
            col.VisibleIndex = visibleIndex
            visibleIndex += 1
        Next

        GridDestView.RefreshData()
    End Sub

    Private Sub GridDestView_FocusedColumnChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedColumnChangedEventArgs) Handles GridDestView.FocusedColumnChanged
        ' The first item of the context menu is treated as the type combo box. It is shown only
        ' while the focused column has handle 0, which matches the combo handler writing only to
        ' that column.
        Dim dropDownCmb As ToolStripComboBox = ContextMenuStrip1.Items(0)
        If GridDestView.FocusedColumn.ColumnHandle = 0 Then
            dropDownCmb.Visible = True
        Else
            dropDownCmb.Visible = False
        End If
    End Sub

End Class
