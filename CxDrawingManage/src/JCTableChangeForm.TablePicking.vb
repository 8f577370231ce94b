' Turns table-like groups of CAD polylines and text picked from a drawing into editable grid rows,
' and then into JCData records shown in a DevExpress grid. Executing or a button starts a
' MyPickSelect command, and the picked groups come back through PickBoxChange. PickBoxData turns
' entities into cells, TableCurrency.DoTable arranges them into xtable, and Loadgrdsrc appends
' rows to grdSrcData with one JCData per row. SetColumnHeader and the header drop-downs name the
' columns, and InitLisJCData copies cell values into the matching JCData fields before Loadgrddest
' refreshes the destination grid. isNoEditAdding is raised while rows and records are being
' rebuilt in bulk.
Imports CadLib
Imports BelneVia
Imports BelneVia.Command

Partial Public Class JCTableChangeForm
    Inherits ExcuteFormCmdBase
    Implements PickBoxChange1

#Region "变量定义"

    ''' <summary>
    ''' Clears the CAD selection first so the new pick starts from nothing, then runs the same pick
    ''' command as Executing, passing selNum as the extra argument.
    ''' </summary>
    Private Sub SimpleButton5_Click(sender As Object, e As EventArgs) Handles SimpleButton5.Click
        ManageDeclare.projDBManage.DrawingCadObj.ClearCurrentSelect()
        ExcuteCmdManager.DoCommand(New MyPickSelect(Me), Me, False, selNum)
    End Sub


    ''' <summary>
    ''' inargs(0) is stored in IsOpent, so callers must pass at least one argument. The pick command
    ''' gets this form, the main form, False and 1. The keyboard hook is added after the pick
    ''' starts, and the method always returns True.
    ''' </summary>
    Protected Overrides Function Executing(pCadObj As AxMxDrawXLib.AxMxDrawX, ParamArray inargs() As Object) As Boolean
        Me.IsOpent = inargs(0)

        ManageDeclare.projDBManage.DrawingCadObj.ClearCurrentSelect()
        ExcuteCmdManager.DoCommand(New MyPickSelect(Me), New Object() {Me, ManageDeclare.projUiManage.MainForm, False, 1})

        ' Routes keyboard events to HookKeyDown so Delete can clear cells in the destination grid.
        Hook.HookManager.AddHook(Me, AddressOf HookKeyDown)
        Return True
    End Function

    ''' <summary>
    ''' On Delete, sets the JCData property behind each selected destination cell to an empty
    ''' string, chosen by column handle 0 to 19; cells in other columns are left alone. The handles
    ''' are offset from the header ordinals in InitLisJCData: handle 1 is JCName here, while JCName
    ''' has ordinal 2 there.
    ''' </summary>
    Private Sub HookKeyDown(e As Hook.KeyBoardEventArgs)
        If e.KeyCode = Keys.Delete Then
            Dim nstr = ""
            Dim gridCells = GridDestView.GetSelectedCells()
            For Each cell In gridCells
                Dim jcdata As JCData = GridDestView.GetRow(cell.RowHandle)
                If cell.Column.ColumnHandle = 0 Then
                    jcdata.Type = nstr
                ElseIf cell.Column.ColumnHandle = 1 Then
                    jcdata.JCName = nstr
                ElseIf cell.Column.ColumnHandle = 2 Then
                    jcdata.BaseElevation = nstr
                ElseIf cell.Column.ColumnHandle = 3 Then
                    jcdata.TopElevation = nstr
                ElseIf cell.Column.ColumnHandle = 4 Then
                    jcdata.SectionSizeS1 = nstr
                ElseIf cell.Column.ColumnHandle = 5 Then
                    jcdata.WidthA1 = nstr
                ElseIf cell.Column.ColumnHandle = 6 Then
                    jcdata.HeightB1 = nstr
                ElseIf cell.Column.ColumnHandle = 7 Then
                    jcdata.ThicknessH1 = nstr
                ElseIf cell.Column.ColumnHandle = 8 Then
                    jcdata.SectionSizeS2 = nstr
                ElseIf cell.Column.ColumnHandle = 9 Then
                    jcdata.WidthA2 = nstr
                ElseIf cell.Column.ColumnHandle = 10 Then
                    jcdata.HeightB2 = nstr
                ElseIf cell.Column.ColumnHandle = 11 Then
                    jcdata.ThicknessH2 = nstr
                ElseIf cell.Column.ColumnHandle = 12 Then
                    jcdata.SectionSizeS3 = nstr
                ElseIf cell.Column.ColumnHandle = 13 Then
                    jcdata.WidthA3 = nstr
                ElseIf cell.Column.ColumnHandle = 14 Then
                    jcdata.HeightB3 = nstr
                ElseIf cell.Column.ColumnHandle = 15 Then
                    jcdata.ThicknessH3 = nstr
                ElseIf cell.Column.ColumnHandle = 16 Then
                    jcdata.hxdj = nstr
                ElseIf cell.Column.ColumnHandle = 17 Then
                    jcdata.zxdj = nstr
                ElseIf cell.Column.ColumnHandle = 18 Then
                    jcdata.jdhxmj = nstr
                ElseIf cell.Column.ColumnHandle = 19 Then
                    jcdata.jdzxmj = nstr
                End If
            Next
            ' The grid is bound to the objects, so it must re-read them to show the cleared
            ' values.
            GridDestView.RefreshData()
        End If
    End Sub

    ''' <summary>
    ''' Returns the class's fully qualified type name.
    ''' </summary>
    Public Overrides Function GetName() As String
        Return GetType(JCTableChangeForm).ToString
    End Function

    ''' <summary>
    ''' Binds the destination grid to filterLisJCData, then shows or hides the second and third size
    ''' column groups according to the Type values present.
    ''' </summary>
    Private Sub TableDlg_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ManageDeclare.projUiManage.GuidanceTool.SetInfo("简称105")
        GridDestView.OptionsView.ColumnAutoWidth = False
        GridDest.DataSource = filterLisJCData

        ' Resets addID at the start of each session.
        addID = 0 '会话开始清0
        Panel1.Refresh()

        ' The level starts at 1. It rises to 2 for any 方框, 方格 or 单行 row and jumps to 3 for any 圆圈
        ' row. Because the 2 branch only raises the level, 3 wins in any order: types {圆圈, 方框}
        ' give 3, and only 圆孔 or other values give 1.
        Dim columType As Integer = 1
        For Each u In filterLisJCData
            If u.Type = "方框" Or u.Type = "方格" Or u.Type = "单行" Then
                If columType < 2 Then columType = 2
            ElseIf u.Type = "圆圈" Then
                columType = 3
            End If
        Next

        ' Level 1 hides handles 8 to 15. Level 2 hides 12 to 15 and shows 8 to 11. Level 3 shows 8
        ' to 15. Level 1 does not explicitly show anything.
        If columType = 1 Then
            For i = 0 To GridDestView.Columns.Count - 1
                If GridDestView.Columns(i).ColumnHandle = 8 Or GridDestView.Columns(i).ColumnHandle = 9 Or GridDestView.Columns(i).ColumnHandle = 10 Or GridDestView.Columns(i).ColumnHandle = 11 Or GridDestView.Columns(i).ColumnHandle = 12 Or GridDestView.Columns(i).ColumnHandle = 13 Or GridDestView.Columns(i).ColumnHandle = 14 Or GridDestView.Columns(i).ColumnHandle = 15 Then
                    GridDestView.Columns(i).Visible = False
                End If
            Next
        ElseIf columType = 2 Then
            For i = 0 To GridDestView.Columns.Count - 1
                If GridDestView.Columns(i).ColumnHandle = 12 Or GridDestView.Columns(i).ColumnHandle = 13 Or GridDestView.Columns(i).ColumnHandle = 14 Or GridDestView.Columns(i).ColumnHandle = 15 Then
                    GridDestView.Columns(i).Visible = False
                ElseIf GridDestView.Columns(i).ColumnHandle = 8 Or GridDestView.Columns(i).ColumnHandle = 9 Or GridDestView.Columns(i).ColumnHandle = 10 Or GridDestView.Columns(i).ColumnHandle = 11 Then
                    GridDestView.Columns(i).Visible = True
                End If
            Next
        ElseIf columType = 3 Then
            For i = 0 To GridDestView.Columns.Count - 1
                If GridDestView.Columns(i).ColumnHandle = 8 Or GridDestView.Columns(i).ColumnHandle = 9 Or GridDestView.Columns(i).ColumnHandle = 10 Or GridDestView.Columns(i).ColumnHandle = 11 Or GridDestView.Columns(i).ColumnHandle = 12 Or GridDestView.Columns(i).ColumnHandle = 13 Or GridDestView.Columns(i).ColumnHandle = 14 Or GridDestView.Columns(i).ColumnHandle = 15 Then
                    GridDestView.Columns(i).Visible = True
                End If
            Next
        End If


        ' Renumbers VisibleIndex over the visible columns in collection order, so the displayed
        ' order follows Columns with no gaps left by hidden ones.
        Dim vIndex = 0
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In GridDestView.Columns
            If column.Visible = False Then Continue For
            column.VisibleIndex = vIndex
            vIndex = vIndex + 1
        Next
        GridDestView.RefreshData()

        ' Items(0) must be a ToolStripComboBox, or the cast throws. It is cleared before the five
        ' type names are added, so reloading the form does not duplicate them.
        Dim tsComboB As ToolStripComboBox = ContextMenuStrip1.Items(0)
        tsComboB.Items.Clear()
        tsComboB.Items.Add("圆孔")
        tsComboB.Items.Add("方框")
        tsComboB.Items.Add("圆圈")
        tsComboB.Items.Add("方格")
        tsComboB.Items.Add("单行")
        tsComboB.Visible = True
    End Sub

    ''' <summary>
    ''' 拾取改变事件
    ''' </summary>
    ''' <param name="pickBox">根据拾取到的东西生成的元素类</param>
    ''' <param name="listPolylineHandle">元素类集合相关handle</param>
    ''' <remarks></remarks>
    Public Sub PickBoxChange(pickBox As Collection, listPolylineHandle As List(Of String))
        ' Picked handles accumulate in listHandle across calls. Each picked group is converted and
        ' appended to grdSrcData separately, and the destination grid is reloaded once at the end.
        ' Any exception sets IsOpent to False and shows the message with its stack trace.
        Try
            listHandle.AddRange(listPolylineHandle)
            For Each vdatapickbox In pickBox
                listCells = PickBoxData(vdatapickbox)

                ' RbHTable.Checked picks the table orientation, and DoTable fills xtable from
                ' listCells and sets XMaxColumnCount.
                TableCurrency.DoTable(RbHTable.Checked, 0, XMaxColumnCount, xtable, listCells)

                ' Adds 2 for the row-number and checkbox columns that precede the data columns.
                Loadgrdsrc(XMaxColumnCount + 2)
            Next

            Loadgrddest()
        Catch ex As Exception
            Me.IsOpent = False
            MsgBox(ex.Message + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps only entities that map to a PolyLineBlock or TextObjectBlock, dropping unmapped ones,
    ''' and hands both lists to ComTableServer to build the text cells.
    ''' </summary>
    Private Function PickBoxData(selobj As List(Of Object)) As List(Of Cell)
        Dim listText = New List(Of TextObjectBlock)
        Dim listObject = New List(Of PolyLineBlock)

        For i = 0 To selobj.Count - 1
            Dim xDrawEntity As MxDrawXLib.MxDrawEntity = CType(selobj(i), MxDrawXLib.MxDrawEntity)
            Dim vGraphy = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(xDrawEntity)
            If vGraphy Is Nothing Then Continue For
            If TypeOf vGraphy Is PolyLineBlock Then
                listObject.Add(CType(vGraphy, PolyLineBlock))
            ElseIf TypeOf vGraphy Is TextObjectBlock Then
                Dim curText As TextObjectBlock = CType(vGraphy, TextObjectBlock)
                ' Moves the text's insertion point to its centre, so the duplicate check and cell
                ' placement compare centres.
                TableCurrency.ChangeTextPtToCenter(curText)

                ManageDeclare.projDBManage.SystemDb.RebarStringChange.RebarStringChangeSub(curText.TextStr)
                Dim bolExist As Boolean = False
                For Each u In listText
                    ' Duplicate text means the same string within less than 2 units in both X and
                    ' Y. For example, "A" at (100,50) and "A" at (101.5,50.9) count as one, but
                    ' "A" at (102,50) is kept because the test is strict.
                    If u.TextStr = curText.TextStr AndAlso Math.Abs(u.X - curText.X) < 2 AndAlso Math.Abs(u.Y - curText.Y) < 2 Then
                        bolExist = True
                    End If
                Next
                If Not bolExist Then listText.Add(curText)
            End If
        Next


        Dim serTable = New ComTableServer(listObject, listText)
        Return serTable.GetAllTextCells
    End Function

    ''' <summary>
    ''' Appends one grid row per table row from 1 to the highest row index, using "" for rows absent
    ''' from xtable. It creates one JCData per row, then sets headers, removes unwanted rows and
    ''' refills the JCData fields. It does nothing when there are no cells or the table is empty.
    ''' </summary>
    Private Sub Loadgrdsrc(maxColumn As Integer)
        If listCells Is Nothing OrElse listCells.Count = 0 Then Exit Sub
        If xtable Is Nothing OrElse xtable.Count = 0 Then Exit Sub
        isNoEditAdding = True

        ' Creates the columns only on the first call; later picks reuse them.
        InitdgvColumn(TableCurrency.JcColumnHeaders, XMaxColumnCount)

        ' Collection is 1-based, so Item(Count) is the last entry added. The RowIndex of its first
        ' cell is taken as the number of rows.
        Dim vcolltion As Collection = xtable.Item(xtable.Count)
        Dim maxi As Integer = CType(vcolltion.Item(1), Cell).RowIndex
        For i = 1 To maxi
            Dim datavalue(maxColumn) As Object

            ' Numbering continues from rows already in the grid: with 3 rows present, the next row
            ' is labelled "4".
            Dim RowNum As Integer = grdSrcData.Rows.Count + 1
            datavalue(0) = RowNum.ToString
            datavalue(1) = False

            If xtable.Contains(i.ToString) = False Then
                For j = 2 To XMaxColumnCount + 2 Step 1
                    datavalue(j) = ""
                Next
            Else

                Dim vcolltiona As Collection = xtable.Item(i.ToString)
                Dim vint As Integer = vcolltiona.Count
                For ii = 1 To vint Step 1
                    ' Each cell's text goes to the array slot named by its ColumnIndex. Slots with
                    ' no cell stay Nothing.
                    datavalue(CType(vcolltiona.Item(ii), Cell).ColumnIndex) = CType(vcolltiona.Item(ii), Cell).Text
                Next
            End If

            Dim i_Row As Integer = Me.grdSrcData.Rows.Add(datavalue)

            Dim vItemData As New JCData
            ' ID is the grid row index returned by Rows.Add, which InitLisJCData uses to pair each
            ' record with its row.
            vItemData.ID = i_Row
            Me.LisJCData.Add(vItemData)
        Next


        ' Headers are guessed only once per form (see IsMatch). Later picks keep the headers
        ' already chosen.
        SetColumnHeader()

        TableCurrency.KcheckDelect(NoNeedRow, grdSrcData)

        Me.InitLisJCData()
        isNoEditAdding = False
    End Sub


    ''' <summary>
    ''' Matches source columns against the regular values and header names to guess each data
    ''' column's header, keyed by column index as a string. It applies these from column 2 onward
    ''' and then calls LoadColumHeader; IsMatch stops it from running again.
    ''' </summary>
    Private Sub SetColumnHeader()
        If IsMatch Then Exit Sub

        Dim headerColum As New Collection
        TableCurrency.GetHeaderColumn1(TableCurrency.JcRegularColumnValues, TableCurrency.JcColumnHeaders, grdSrcData, headerColum, NoNeedRow)
        IsMatch = True

        For i = 2 To grdSrcData.ColumnCount - 1 Step 1
            If headerColum.Contains(i.ToString) Then
                CType(grdSrcData.Columns(i), DataGridViewTextBoxColumn).HeaderText = headerColum.Item(i.ToString).ToString
            End If
        Next
        LoadColumHeader()
    End Sub

    ''' <summary>
    ''' Builds a row-number column, a checkbox column and ColumnCount drop-down text columns. Each
    ''' header drop-down lists every header name and raises SelectedIndexChanged when a name is
    ''' chosen.
    ''' </summary>
    Private Sub InitdgvColumn(ByVal columnNames() As String, ByVal ColumnCount As Integer)
        ' Existing columns are kept, so the first pick fixes the layout.
        If Me.grdSrcData.ColumnCount > 0 Then Exit Sub
        grdSrcData.Columns.Clear()
        If ColumnCount = 0 Then Exit Sub

        Dim IndexCol = New DataGridViewTextBoxColumn
        IndexCol.SortMode = DataGridViewColumnSortMode.NotSortable
        IndexCol.HeaderText = "序号"
        IndexCol.Width = 40
        grdSrcData.Columns.Add(IndexCol)

        Dim checkBox = New DataGridViewCheckBoxColumn
        checkBox.HeaderText = "操作"
        checkBox.Width = 40
        grdSrcData.Columns.Add(checkBox)

        For i = 0 To ColumnCount - 1
            Dim col = New DataGridViewDropList.DataGridViewDropListTextBoxColumn()
            If TypeOf (col.HeaderCell) Is DataGridViewDropList.DataGridViewDropListColumnHeader Then
                With CType(col.HeaderCell, DataGridViewDropList.DataGridViewDropListColumnHeader)
                    For j = 0 To columnNames.Length - 1
                        .dropDownListBox.Items.Add(columnNames(j))
                    Next
                    AddHandler .dropDownListBox.SelectedIndexChanged, AddressOf SelectedIndexChanged
                End With
            End If
            col.Width = 120
            grdSrcData.Columns.Add(col)
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds every JCData from the grid. Header names map to ordinals, where header k gets k+2.
    ''' Only columns whose header text is non-empty are read. For each row, the record with the same
    ''' ID is cleared, marked visible or not by IsNeedRow, and filled from the cells whose header
    ''' names a field.
    ''' </summary>
    Private Sub InitLisJCData()
        isNoEditAdding = True

        If Me.grdSrcData.Rows Is Nothing Then Exit Sub
        Dim nColName As New Collection
        For i = 0 To TableCurrency.JcColumnHeaders.Length - 1
            ' Keys are header names, so JcColumnHeaders must not repeat a name, or Collection.Add
            ' throws.
            nColName.Add(i + 2, TableCurrency.JcColumnHeaders(i))
        Next

        Dim nColIndex As New Collection
        For i = 2 To grdSrcData.ColumnCount - 1 Step 1
            Dim cellText = grdSrcData.Columns.Item(i).HeaderText
            If cellText.Length > 0 Then
                nColIndex.Add(i)
            End If
        Next

        ' For each row, scans the records and stops at the first with a matching ID; rows without
        ' one are skipped. Type is never cleared or set here.
        For i = 0 To grdSrcData.Rows.Count - 1 Step 1
            For Each u In Me.LisJCData
                If u.ID = i Then
                    u.JCName = Nothing
                    u.BaseElevation = Nothing
                    u.TopElevation = Nothing
                    u.SectionSizeS1 = Nothing
                    u.WidthA1 = Nothing
                    u.HeightB1 = Nothing
                    u.ThicknessH1 = Nothing
                    u.SectionSizeS2 = Nothing
                    u.WidthA2 = Nothing
                    u.HeightB2 = Nothing
                    u.ThicknessH2 = Nothing
                    u.SectionSizeS3 = Nothing
                    u.WidthA3 = Nothing
                    u.HeightB3 = Nothing
                    u.ThicknessH3 = Nothing
                    u.hxdj = Nothing
                    u.zxdj = Nothing
                    u.jdhxmj = Nothing
                    u.jdzxmj = Nothing

                    If TableCurrency.IsNeedRow(Me.grdSrcData.Rows(i), nColIndex) = False Then
                        u.Visible = False
                    Else
                        u.Visible = True
                    End If
                    For ii = 1 To nColIndex.Count Step 1
                        Dim columnIndex As Integer = nColIndex.Item(ii)

                        Dim columnName = Me.grdSrcData.Columns.Item(columnIndex).HeaderText
                        ' Columns whose header is not a known name are ignored. Collection key
                        ' lookup ignores letter case.
                        If Not nColName.Contains(columnName) Then Continue For
                        ' Example: if column 4's header equals JcColumnHeaders(0), its ordinal is
                        ' 2, so JCName gets that row's column 4 value.
                        If CType(nColName.Item(columnName), Integer) = 2 Then
                            u.JCName = Me.grdSrcData.Rows.Item(i).Cells(CInt(nColIndex.Item(ii))).Value
                        ElseIf CType(nColName.Item(columnName), Integer) = 3 Then
                            u.BaseElevation = Me.grdSrcData.Rows.Item(i).Cells(CInt(nColIndex.Item(ii))).Value
                        ElseIf CType(nColName.Item(columnName), Integer) = 4 Then
                            u.TopElevation = Me.grdSrcData.Rows.Item(i).Cells(CInt(nColIndex.Item(ii))).Value
                        ElseIf CType(nColName.Item(columnName), Integer) = 5 Then
                            u.SectionSizeS1 = Me.grdSrcData.Rows.Item(i).Cells(CInt(nColIndex.Item(ii))).Value
                        ElseIf CType(nColName.Item(columnName), Integer) = 6 Then
                            u.WidthA1 = Me.grdSrcData.Rows.Item(i).Cells(CInt(nColIndex.Item(ii))).Value
                        ElseIf CType(nColName.Item(columnName), Integer) = 7 Then
                            u.HeightB1 = Me.grdSrcData.Rows.Item(i).Cells(CInt(nColIndex.Item(ii))).Value
                        ElseIf CType(nColName.Item(columnName), Integer) = 8 Then
                            u.ThicknessH1 = Me.grdSrcData.Rows.Item(i).Cells(CInt(nColIndex.Item(ii))).Value
                        ElseIf CType(nColName.Item(columnName), Integer) = 9 Then
                            u.SectionSizeS2 = Me.grdSrcData.Rows.Item(i).Cells(CInt(nColIndex.Item(ii))).Value
                        ElseIf CType(nColName.Item(columnName), Integer) = 10 Then
                            u.WidthA2 = Me.grdSrcData.Rows.Item(i).Cells(CInt(nColIndex.Item(ii))).Value
                        ElseIf CType(nColName.Item(columnName), Integer) = 11 Then
                            u.HeightB2 = Me.grdSrcData.Rows.Item(i).Cells(CInt(nColIndex.Item(ii))).Value
                        ElseIf CType(nColName.Item(columnName), Integer) = 12 Then
                            u.ThicknessH2 = Me.grdSrcData.Rows.Item(i).Cells(CInt(nColIndex.Item(ii))).Value
                        ElseIf CType(nColName.Item(columnName), Integer) = 13 Then
                            u.SectionSizeS3 = Me.grdSrcData.Rows.Item(i).Cells(CInt(nColIndex.Item(ii))).Value
                        ElseIf CType(nColName.Item(columnName), Integer) = 14 Then
                            u.WidthA3 = Me.grdSrcData.Rows.Item(i).Cells(CInt(nColIndex.Item(ii))).Value
                        ElseIf CType(nColName.Item(columnName), Integer) = 15 Then
                            u.HeightB3 = Me.grdSrcData.Rows.Item(i).Cells(CInt(nColIndex.Item(ii))).Value
                        ElseIf CType(nColName.Item(columnName), Integer) = 16 Then
                            u.ThicknessH3 = Me.grdSrcData.Rows.Item(i).Cells(CInt(nColIndex.Item(ii))).Value
                        ElseIf CType(nColName.Item(columnName), Integer) = 17 Then
                            u.hxdj = Me.grdSrcData.Rows.Item(i).Cells(CInt(nColIndex.Item(ii))).Value
                        ElseIf CType(nColName.Item(columnName), Integer) = 18 Then
                            u.zxdj = Me.grdSrcData.Rows.Item(i).Cells(CInt(nColIndex.Item(ii))).Value
                        ElseIf CType(nColName.Item(columnName), Integer) = 19 Then
                            u.jdhxmj = Me.grdSrcData.Rows.Item(i).Cells(CInt(nColIndex.Item(ii))).Value
                        ElseIf CType(nColName.Item(columnName), Integer) = 20 Then
                            u.jdzxmj = Me.grdSrcData.Rows.Item(i).Cells(CInt(nColIndex.Item(ii))).Value
                        End If
                    Next
                    Exit For
                End If
            Next

        Next
        ' Clears the bulk-update flag so normal cell edits are handled again.
        isNoEditAdding = False
    End Sub

    ''' <summary>
    ''' 是否选中
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub grdSrcData_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdSrcData.CellContentClick
        ' Reads the grid's CurrentCell rather than e, and acts only on checkbox cells. It toggles
        ' the value itself, then rebuilds the records and the destination grid.
        If sender Is Nothing Then Exit Sub
        Dim u1 As DataGridViewCell = CType(sender, DataGridView).CurrentCell
        If Not TypeOf u1 Is DataGridViewCheckBoxCell Then Exit Sub
        Dim chxcell As DataGridViewCheckBoxCell = CType(u1, DataGridViewCheckBoxCell)
        ' CBool(Nothing) is False, so an unset checkbox becomes True on its first click.
        chxcell.Value = Not CBool(chxcell.Value)
        InitLisJCData()

        Loadgrddest()

        ' Ischeck holds the state after the toggle.
        Ischeck = chxcell.Value
    End Sub


#End Region

End Class
