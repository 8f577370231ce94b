' Turns door-and-window schedule tables picked from a CAD drawing into door and window symbols on
' every floor. Picked polylines and texts are parsed into cells and laid out row by row in the
' source grid grdSrcData. The user maps that grid's column headers to known field names. Each
' source row backs one MCDData item, and the visible items are shown in the DevExpress grid
' GridDest for editing. Saving turns each shown row into a DoorWindowHoleSymbol, creates it on all
' floors unless an identical symbol already exists, and reports the rows that failed. Item IDs
' equal source row indexes, so InitLisMCDData must run before Loadgrddest whenever source cells or
' headers change.
Imports System.ComponentModel
Imports BelneVia.Command
Imports CxFmDrawingManage
Imports RenraRio
Imports RaldaZa.MxBase
Imports RenraRio.DB
Imports BelneVia.Hook
Imports RenraRio.XDbSymble
Imports CadLib
Imports DataGridViewDropList
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Text.RegularExpressions
Imports System.Math
''' <summary>
''' Form command that stays open while the user picks tables. It implements PickBoxChange1 so the
''' pick command can hand each selection back to it.
''' </summary>
Public Class MCDTableChangeForm
    Inherits BelneVia.Command.ExcuteFormCmdBase
    Implements PickBoxChange1
#Region "字段"
    ''' <summary>
    ''' Cells of the table box parsed most recently. Loadgrdsrc reads them and returns at once when
    ''' the list is Nothing or empty.
    ''' </summary>
    Private listCells As List(Of Cell)
    ''' <summary>
    ''' Set from the first command argument in Executing, and cleared when the form closes or a pick
    ''' throws.
    ''' </summary>
    Public Shared IsOpent As Boolean = False '是否启用
    ''' <summary>
    ''' 模式选择框
    ''' </summary>
    ''' <remarks></remarks>
    Dim xtable As Collection = Nothing
    ''' <summary>
    ''' 是否选中模式1数量行
    ''' </summary>
    ''' <remarks></remarks>
    Dim Ischeck As Boolean = False
    ''' <summary>
    ''' 是否自动匹配
    ''' </summary>
    ''' <remarks></remarks>
    Dim IsMatch As Boolean = False
    ''' <summary>
    ''' 制表符总列数
    ''' </summary>
    ''' <remarks></remarks>
    Dim XMaxColumnCount As Integer = 0
    ''' <summary>
    ''' 模式1序列
    ''' </summary>
    ''' <remarks></remarks>
    Public NoNeedRow As Integer = 0
    ''' <summary>
    ''' 门窗数据
    ''' </summary>
    ''' <remarks></remarks>
    Dim LisMCDData As New List(Of MCDData)
    ''' <summary>
    ''' Counter for rows added by hand. It only goes down from 0, giving IDs -1, -2 and so on, which
    ''' can never equal a source row index.
    ''' </summary>
    Dim addID As Integer
    ''' <summary>
    ''' 未创建成功的行号
    ''' </summary>
    ''' <remarks></remarks>
    Dim lisNoSuccessId As New List(Of Integer)
    ''' <summary>
    ''' 键为获取到数据的Hahscode，值为行号
    ''' </summary>
    ''' <remarks></remarks>
    Dim TableToXml As New Dictionary(Of Long, Integer)
    ''' <summary>
    ''' Visible subset of LisMCDData. It is the DataSource of GridDest, so it is cleared and
    ''' refilled in place rather than replaced.
    ''' </summary>
    Private filterLisMCDData As New List(Of MCDData)
    ''' <summary>
    ''' 选中的单元格
    ''' </summary>
    ''' <remarks></remarks>
    Private listHandle As New List(Of String)
    ''' <summary>
    ''' Selection mode last reported by the pick command, reused when the user picks again.
    ''' </summary>
    Dim selNum As Integer = 1
#End Region

#Region "必要属性或方法"
    ''' <summary>
    ''' Starts the pick command with selection mode 1 and hooks keyboard input, so the Delete key
    ''' can blank grid cells while the form is open.
    ''' </summary>
    Protected Overrides Function Executing(pCadObj As AxMxDrawXLib.AxMxDrawX, ParamArray inargs() As Object) As Boolean
        IsOpent = inargs(0)
        projDBManage.DrawingCadObj.ClearCurrentSelect()
        BelneVia.Command.ExcuteCmdManager.DoCommand(New MyPickSelect(Me), Me, projUiManage.MainForm, False, 1)
        BelneVia.Hook.HookManager.AddHook(Me, AddressOf HookKeyDown)
        Return True
    End Function

    ''' <summary>
    ''' With Delete pressed, every selected cell in GridDestView gets an empty string. Column
    ''' handles 0 to 6 map to Type, McType, MCDName, SectionSize, Width, Height and HeightC in that
    ''' order, the same order SpbSaveData and GridDestView_CellValueChanged rely on.
    ''' </summary>
    Private Sub HookKeyDown(e As KeyBoardEventArgs)

        If e.KeyCode = Keys.Delete Then
            Dim str As String = ""
            Dim l As GridCell() = GridDestView.GetSelectedCells()
            For Each item As GridCell In l
                Dim data As MCDData = GridDestView.GetRow(item.RowHandle)
                If item.Column.ColumnHandle = 0 Then
                    data.Type = str
                ElseIf item.Column.ColumnHandle = 1 Then
                    data.McType = str
                ElseIf item.Column.ColumnHandle = 2 Then
                    data.MCDName = str
                ElseIf item.Column.ColumnHandle = 3 Then
                    data.SectionSize = str
                ElseIf item.Column.ColumnHandle = 4 Then
                    data.Width = str
                ElseIf item.Column.ColumnHandle = 5 Then
                    data.Height = str
                ElseIf item.Column.ColumnHandle = 6 Then
                    data.HeightC = str
                End If
            Next
            ' Redraws the grid so the blanked values appear.
            GridDestView.RefreshData()
        End If
    End Sub

    Public Overrides Function GetName() As String
        Return "门窗构件转换"
    End Function
#End Region

#Region "页面操作"
    ''' <summary>
    ''' Binds GridDest to filterLisMCDData once; later loads only refresh the data source. addID
    ''' restarts here so manual IDs begin at -1.
    ''' </summary>
    Private Sub TableDlg_Load(sender As Object, e As EventArgs) Handles Me.Load
        projUiManage.GuidanceTool.SetInfo("请按住ctrl键拾取单个框选门窗表格，在““标记””模式下只需点击左键即可标记表格。直至合并多个门窗表格。")
        GridDestView.OptionsView.ColumnAutoWidth = False
        GridDest.DataSource = filterLisMCDData
        addID = 0
    End Sub

    ''' <summary>
    ''' Picks again with the mode of the last pick. Rows from the new tables are appended below the
    ''' existing source rows, not swapped for them.
    ''' </summary>
    Private Sub SimpleButton5_Click(sender As Object, e As EventArgs) Handles SimpleButton5.Click
        projDBManage.DrawingCadObj.ClearCurrentSelect()
        BelneVia.Command.ExcuteCmdManager.DoCommand(New MyPickSelect(Me), Me, False, selNum)
    End Sub
#End Region

#Region "拾取表格数据"
    ''' <summary>
    ''' Polyline handles are kept so the outlines can be erased when the form closes. Each box is
    ''' parsed into cells, TableCurrency.DoTable rebuilds xtable and XMaxColumnCount from them, and
    ''' the rows are appended to the source grid. The destination grid is rebuilt once, after all
    ''' boxes.
    ''' </summary>
    Public Sub PickBoxChange(pickBox As Collection, listPolylineHandle As List(Of String))
        Try
            listHandle.AddRange(listPolylineHandle)
            For Each box As List(Of Object) In pickBox
                listCells = PickBoxData(box)
                '只需要构造一个标志的表格数据
                TableCurrency.DoTable(RbHTable.Checked, 4, XMaxColumnCount, xtable, listCells)
                ' maxColumn is XMaxColumnCount + 2 because the source grid has a serial column and
                ' a delete checkbox before the table columns.
                Loadgrdsrc(XMaxColumnCount + 2)
            Next
            Loadgrddest()
        Catch ex As Exception
            IsOpent = False
            ' Any failure while parsing ends the session flag and shows the message together with
            ' its stack trace.
            MsgBox(ex.Message + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' 选择表格返回表格数据
    ''' </summary>
    ''' <param name="selobj">选择表格内的所有多段线和单行文字</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function PickBoxData(selobj As List(Of Object)) As List(Of Cell)
        ' Sorts the selected entities into polylines and texts, then hands both lists to
        ' ComTableServer, which splits them into text cells.
        Dim lisTextObjectBlock As New List(Of TextObjectBlock)
        Dim lisPolyLineBlock As New List(Of PolyLineBlock)
        For i As Integer = 0 To selobj.Count - 1
            Dim ent As MxDrawXLib.MxDrawEntity = selobj(i)
            Dim general As GraphicsBlock = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(ent)
            ' Entities with no graphic conversion are skipped.
            If general Is Nothing Then
                Continue For
            End If
            If TypeOf general Is PolyLineBlock Then
                lisPolyLineBlock.Add(general)
            ElseIf TypeOf general Is TextObjectBlock Then
                Dim Text As TextObjectBlock = general
                ' Each text is moved to its centre point before comparison, so duplicates are
                ' judged by centre position.
                TableCurrency.ChangeTextPtToCenter(Text)

                projDBManage.SystemDb.RebarStringChange.RebarStringChangeSub(Text.TextStr)
                ' A text counts as a duplicate when its string matches an already kept text and
                ' its centre lies within 2 drawing units of it on both axes. For example, "M1021"
                ' at (100,50) and again at (101.5,50.8) is kept only once.
                Dim isContain As Boolean = False
                For Each textChange As TextObjectBlock In lisTextObjectBlock
                    If textChange.TextStr = Text.TextStr AndAlso Abs(textChange.X - Text.X) < 2 AndAlso Abs(textChange.Y - Text.Y) < 2 Then
                        isContain = True
                    End If
                Next
                If isContain = False Then
                    lisTextObjectBlock.Add(Text)
                End If

            End If
        Next
        Dim comTableServer As New ComTableServer(lisPolyLineBlock, lisTextObjectBlock)
        Return comTableServer.GetAllTextCells()
    End Function

    ''' <summary>
    ''' Appends one grid row for each table row, from 1 up to the row index of the first cell in the
    ''' last row collection of xtable. Row numbers missing from xtable become blank rows, so grid
    ''' rows stay aligned with table rows. Each new grid row gets an MCDData whose ID is that row's
    ''' grid index.
    ''' </summary>
    Private Sub Loadgrdsrc(maxColumn As Integer)
        If listCells Is Nothing OrElse listCells.Count = 0 Then
            Return

        End If
        If xtable Is Nothing OrElse xtable.Count = 0 Then
            Return
        End If
        ' Columns are only created when the grid has none, so the first picked table fixes the
        ' column layout.
        InitdgvColumn(TableCurrency.MCDColumnHeaders, XMaxColumnCount)
        Dim iRowIndex As Integer = CType(CType(xtable(xtable.Count), Collection).Item(1), Cell).RowIndex
        For index As Integer = 1 To iRowIndex
            ' The array has maxColumn + 1 slots, indices 0 to XMaxColumnCount + 2. That covers the
            ' serial, the checkbox and each table cell placed at its Cell.ColumnIndex.
            Dim objValue As Object() = New Object(maxColumn) {}
            ' Serial numbers continue across picks: with 12 rows already present, the next row is
            ' numbered 13.
            Dim iRows As Integer = grdSrcData.Rows.Count + 1
            objValue(0) = iRows.ToString()
            objValue(1) = False
            If Not xtable.Contains(index.ToString()) Then
                For iCol As Integer = 2 To XMaxColumnCount + 2
                    objValue(iCol) = ""
                Next
            Else
                Dim iRowCollect As Collection = xtable(index.ToString())
                For musCol As Integer = 1 To iRowCollect.Count
                    objValue(CType(iRowCollect.Item(musCol), Cell).ColumnIndex) = CType(iRowCollect.Item(musCol), Cell).Text
                Next
            End If
            ' The index returned by Rows.Add becomes the item ID, which ties the item to this grid
            ' row for InitLisMCDData and GridDestView_FocusedRowChanged.
            Dim indexRow As Integer = grdSrcData.Rows.Add(objValue)
            Dim mcdata As New MCDData
            mcdata.ID = indexRow
            LisMCDData.Add(mcdata)
        Next
        ' Header matching runs only on the first load. Then TableCurrency.KcheckDelect is applied
        ' with NoNeedRow, and the items are refilled from the grid.
        SetColumnHeader()
        TableCurrency.KcheckDelect(NoNeedRow, grdSrcData)
        InitLisMCDData()
    End Sub

    ''' <summary>
    ''' 匹配列名
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetColumnHeader()
        ' IsMatch stays true until SpbClear resets it, so headers the user has chosen are not
        ' overwritten by later picks.
        If IsMatch Then
            Return
        End If
        Dim needHeader As New Collection
        ' TableCurrency.GetHeaderColumn1 fills needHeader with header names keyed by the column
        ' index as text. Columns without an entry keep their current header.
        TableCurrency.GetHeaderColumn1(TableCurrency.MCDRegularColumnValues, TableCurrency.MCDColumnHeaders, grdSrcData, needHeader, NoNeedRow)
        IsMatch = True
        For index As Integer = 2 To grdSrcData.ColumnCount - 1
            If needHeader.Contains(index.ToString) Then
                CType(grdSrcData.Columns.Item(index), DataGridViewTextBoxColumn).HeaderText = needHeader(index.ToString).ToString
            End If
        Next
        ' LoadColumHeader then blanks unknown or repeated headers and rebuilds every header
        ' drop-down.
        LoadColumHeader()
    End Sub

    ''' <summary>
    ''' The layout is column 0 serial, column 1 delete checkbox, then ColumnCount drop-list columns.
    ''' Each header list offers every name in columnNames, and choosing a name raises
    ''' SelectedIndexChanged.
    ''' </summary>
    Private Sub InitdgvColumn(ByVal columnNames() As String, ByVal ColumnCount As Integer)
        If grdSrcData.ColumnCount > 0 Then Exit Sub
        grdSrcData.Columns.Clear()
        If ColumnCount <> 0 Then
            Dim serialNum As New DataGridViewTextBoxColumn
            serialNum.SortMode = DataGridViewColumnSortMode.NotSortable
            serialNum.HeaderText = "序号"
            serialNum.Width = 40
            grdSrcData.Columns.Add(serialNum)

            Dim checkboxColumn As New DataGridViewCheckBoxColumn
            checkboxColumn.HeaderText = "删除"
            checkboxColumn.Width = 40
            grdSrcData.Columns.Add(checkboxColumn)

            For index As Integer = 0 To ColumnCount - 1
                Dim column As DataGridViewTextBoxColumn = New DataGridViewDropListTextBoxColumn()
                If TypeOf column.HeaderCell Is DataGridViewDropListColumnHeader Then
                    Dim pColumnHeader As DataGridViewDropListColumnHeader = CType(column.HeaderCell, DataGridViewDropListColumnHeader)
                    For temIndex As Integer = 0 To columnNames.Length - 1
                        pColumnHeader.dropDownListBox.Items.Add(columnNames(temIndex))
                    Next
                    AddHandler pColumnHeader.dropDownListBox.SelectedIndexChanged, AddressOf SelectedIndexChanged
                End If
                column.Width = 120
                grdSrcData.Columns.Add(column)
            Next
        End If

    End Sub

    ''' <summary>
    ''' 初始化数据
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitLisMCDData()
        ' Refills each MCDData bound to a source row. needheader maps each known header name to
        ' its position plus 2, so the names at positions 0 to 5 of TableCurrency.MCDColumnHeaders
        ' select McType, MCDName, SectionSize, Width, Height and HeightC. Columns 0 and 1, and
        ' columns with blank headers, are not scanned.
        If grdSrcData.Rows Is Nothing Then
            Return
        End If
        '提取匹配表表头列数
        Dim needheader As Collection
        Dim srcTable As Collection
        '初始化匹配表
        '先获取此时原始数据表表头所在列集合
        Dim rowindex As Integer = 0
        needheader = New Collection
        For index As Integer = 0 To TableCurrency.MCDColumnHeaders.Length - 1
            needheader.Add(index + 2, TableCurrency.MCDColumnHeaders(index))
        Next
        srcTable = New Collection
        For index As Integer = 2 To grdSrcData.ColumnCount - 1 '序号列和是否选中列不用扫描
            Dim colheader As String = grdSrcData.Columns(index).HeaderText
            If Not colheader.Length > 0 Then
                Continue For
            End If
            srcTable.Add(index)
        Next
        ' Fields are cleared before refilling, so moving a header off a column leaves no stale
        ' value. Type is not cleared here. Manual rows with negative IDs match no grid row and
        ' keep their data.
        For rowindex = 0 To grdSrcData.Rows.Count - 1
            For Each itrem In LisMCDData
                If itrem.ID = rowindex Then
                    itrem.McType = Nothing
                    itrem.MCDName = Nothing
                    itrem.SectionSize = Nothing
                    itrem.Width = Nothing
                    itrem.Height = Nothing
                    itrem.HeightC = Nothing
                    '更新是否可见状态
                    If Not TableCurrency.IsNeedRow(grdSrcData.Rows(rowindex), srcTable) Then
                        '不用显示
                        itrem.Visible = False
                    Else
                        ' Only visible items reach GridDest. Hidden items stay in LisMCDData and
                        ' can reappear on the next rebuild.
                        itrem.Visible = True
                    End If
                    ' Each header column found in needheader copies its cell value into the
                    ' matching field. For example, a column headed with the name at position 2
                    ' (value 4) fills SectionSize.
                    For temIndex As Integer = 1 To srcTable.Count
                        Dim temcolindex As Integer = srcTable(temIndex)
                        Dim temheader As String = grdSrcData.Columns(temcolindex).HeaderText
                        If Not needheader.Contains(temheader) Then
                            Continue For
                        End If
                        If CInt(needheader(temheader)) = 2 Then
                            itrem.McType = grdSrcData.Rows(rowindex).Cells(CInt(srcTable(temIndex))).Value
                        ElseIf CInt(needheader(temheader)) = 3 Then
                            itrem.MCDName = grdSrcData.Rows(rowindex).Cells(CInt(srcTable(temIndex))).Value
                        ElseIf CInt(needheader(temheader)) = 4 Then
                            itrem.SectionSize = grdSrcData.Rows(rowindex).Cells(CInt(srcTable(temIndex))).Value
                        ElseIf CInt(needheader(temheader)) = 5 Then
                            itrem.Width = grdSrcData.Rows(rowindex).Cells(CInt(srcTable(temIndex))).Value
                        ElseIf CInt(needheader(temheader)) = 6 Then
                            itrem.Height = grdSrcData.Rows(rowindex).Cells(CInt(srcTable(temIndex))).Value
                        ElseIf CInt(needheader(temheader)) = 7 Then
                            itrem.HeightC = grdSrcData.Rows(rowindex).Cells(CInt(srcTable(temIndex))).Value
                        End If
                    Next
                    ' IDs are unique, so the search stops at the first match.
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' The checkbox value is flipped here directly. Then every item and the destination grid are
    ''' rebuilt from the new state, and Ischeck records the new value.
    ''' </summary>
    Private Sub grdSrcData_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdSrcData.CellContentClick
        If sender Is Nothing Then
            Return
        End If
        If TypeOf CType(sender, DataGridView).CurrentCell Is DataGridViewCheckBoxCell Then
            Dim cell As DataGridViewCheckBoxCell = CType(sender, DataGridView).CurrentCell

            cell.Value = Not CBool(cell.Value)
            InitLisMCDData()
            Loadgrddest()
            Ischeck = CBool(cell.Value)
        End If
    End Sub

    ''' <summary>
    ''' Runs when a header drop-down choice changes. Headers are re-checked for repeats, then items
    ''' and the destination grid are rebuilt.
    ''' </summary>
    Private Sub SelectedIndexChanged(sender As Object, e As EventArgs)
        Dim listbox As FilterListBox = CType(sender, FilterListBox)
        If listbox.SelectedItem Is Nothing Then
            Return
        End If
        LoadColumHeader()
        InitLisMCDData()
        Loadgrddest()
    End Sub

    ''' <summary>
    ''' Keeps each known header on at most one column. The first column holding a name claims it,
    ''' and any later column with the same name, or with an unknown name, gets a blank header. Every
    ''' drop-down then offers a blank entry plus the names still unclaimed: with names A, B, C and
    ''' one column headed B, each list shows "", A and C.
    ''' </summary>
    Private Sub LoadColumHeader()
        Dim tempHeaders As New Collection
        For Each info In TableCurrency.MCDColumnHeaders
            tempHeaders.Add(info, info)
        Next
        If grdSrcData.ColumnCount > 2 Then
            For index1 As Integer = 2 To grdSrcData.ColumnCount - 1
                Dim columnHeaderText As String = grdSrcData.Columns(index1).HeaderText
                If tempHeaders.Contains(columnHeaderText) Then
                    tempHeaders.Remove(columnHeaderText)
                Else
                    grdSrcData.Columns(index1).HeaderText = ""
                    Continue For
                End If
            Next
        End If

        For index As Integer = 2 To grdSrcData.ColumnCount - 1
            Dim cell As DataGridViewDropListColumnHeader = CType(CType(grdSrcData.Columns(index), DataGridViewTextBoxColumn).HeaderCell, DataGridViewDropListColumnHeader)
            cell.dropDownListBox.Items.Clear()
            cell.dropDownListBox.Items.Add("")
            For tempIndex As Integer = 1 To tempHeaders.Count
                cell.dropDownListBox.Items.Add(tempHeaders(tempIndex))
            Next
        Next

    End Sub

    ''' <summary>
    ''' Copies the visible items into the bound list in LisMCDData order, then refreshes GridDest so
    ''' it reads the new contents.
    ''' </summary>
    Private Sub Loadgrddest()
        filterLisMCDData.Clear()
        For Each itrem As MCDData In LisMCDData
            If itrem.Visible Then
                filterLisMCDData.Add(itrem)
            End If
        Next
        GridDest.RefreshDataSource()
    End Sub

    ''' <summary>
    ''' Resets the source grid and all items. IsMatch is cleared so the next pick matches headers
    ''' again, and InitdgvColumn rebuilds the columns because the grid now has none.
    ''' </summary>
    Private Sub SpbClear_Click(sender As Object, e As EventArgs) Handles SpbClear.Click
        grdSrcData.Columns.Clear()
        LisMCDData.Clear()
        lisNoSuccessId.Clear()
        Loadgrddest()
        IsMatch = False
    End Sub

    ''' <summary>
    ''' UI refresh is switched off while symbols are created and switched back on at the end,
    ''' followed by a single AddXSymbleEnd event.
    ''' </summary>
    Private Sub SpbSaveData_Click(sender As Object, e As EventArgs) Handles SpbSaveData.Click
        projDBManage.MxDraw.RefreshParam.IsRefreshUI = False

        Dim xZhuList As New List(Of DoorWindowHoleSymbol)
        TableToXml.Clear()
        lisNoSuccessId.Clear()

        '保存到数据库
        For i As Integer = 0 To GridDestView.RowCount - 1
            Dim item As New DoorWindowHoleSymbol
            Dim setHaveSize As Boolean = False
            Dim setHaveWidth As Boolean = False
            Dim setHaveHeight As Boolean = False
            For j As Integer = 0 To GridDestView.Columns.Count - 1
                If GridDestView.GetRowCellValue(i, GridDestView.Columns(j)) Is Nothing Then
                    Continue For
                End If
                Dim itemValue As String = CType(GridDestView.GetRowCellValue(i, GridDestView.Columns(j)), String)
                If j = 0 Then
                    item.Type = itemValue
                ElseIf j = 1 Then
                    item.McType = itemValue
                ElseIf j = 2 Then
                    item.Name = itemValue
                ElseIf j = 3 Then
                    item.SectionSize = itemValue
                    setHaveSize = True
                ElseIf j = 4 Then
                    ' Only digits at the very start of the text are taken: "1200mm" gives 1200,
                    ' while "W1200" gives an empty match and leaves the width unset.
                    Dim w As String = Regex.Match(itemValue, "\d*").Value
                    If w <> "" Then
                        item.Width = CInt(w)
                        setHaveWidth = True
                    End If
                ElseIf j = 5 Then
                    Dim h As String = Regex.Match(itemValue, "\d*").Value
                    If h <> "" Then
                        item.Height = CInt(h)
                        setHaveHeight = True
                    End If
                ElseIf j = 6 Then
                    Dim hc As String = Regex.Match(itemValue, "\d*").Value
                    If hc <> "" Then
                        item.HeightC = CInt(hc)
                    Else
                        ' An empty or non-numeric sill value falls back to the project default for
                        ' doors or for windows.
                        If item.Type = "门" Then
                            item.HeightC = projDBManage.ProjectDefaultDb.Parameter(BuildParameter.h_dmdh).AsInteger
                        ElseIf item.Type = "窗" Then
                            item.HeightC = projDBManage.ProjectDefaultDb.Parameter(BuildParameter.h_cthg).AsInteger
                        End If

                    End If
                End If
            Next
            ' TableCurrency.SizeBd receives which of section size, width and height were given,
            ' together with those values.
            TableCurrency.SizeBd(setHaveSize, setHaveWidth, setHaveHeight, item.SectionSize, item.Width, item.Height)
            ' A row without a name, or with zero width or height, is reported as failed by its
            ' 1-based row number.
            If item.Name Is Nothing Or item.Name = "" Or item.Width = 0 Or item.Height = 0 Then
                lisNoSuccessId.Add(i + 1)
            Else
                ' The other rows are keyed by the item's hash code to their 0-based row, so later
                ' creation failures can be traced back to a row.
                TableToXml.Add(item.GetHashCode, i)
                xZhuList.Add(item)
            End If
        Next
        ' Gathers every existing door, window and hole symbol on all floors, so duplicates are
        ' found project-wide. The floor IDs are kept for creation.
        Dim floorLevels As List(Of RenraRio.FloorLevel) = projDBManage.FloorManager.FloorList
        Dim layerIdList As New List(Of Integer)
        '在楼层上创建

        Dim oneFloorXSymble As New List(Of XSymble)
        For Each item As FloorLevel In floorLevels
            layerIdList.Add(item.FloorId)

            Dim xlist As List(Of XSymble) = projDBManage.MxDraw.GetXSymbleOfType(XSymbleCode.XDoorWindowHoleSymbol, item.FloorId)
            If xlist IsNot Nothing AndAlso xlist.Count > 0 Then
                oneFloorXSymble.AddRange(xlist)
            End If
        Next


        '判断是否导入完
        Dim count As Integer = 0

        Dim xIMList As New List(Of DoorWindowHoleSymbol)


        ' Doors and windows are handled alike. An item whose name, width and height equal an
        ' existing symbol of the same kind is queued in xIMList instead of being created.
        For Each itemZhuMes As DoorWindowHoleSymbol In xZhuList
            '单独针对门提示重复替换
            If itemZhuMes.Type = "门" Then
                Dim isRc As Boolean = False
                If oneFloorXSymble IsNot Nothing Then
                    For Each itemsxble As XSymble In oneFloorXSymble
                        If TypeOf itemsxble Is XSymbleDoor Then
                            Dim tempSxbleDoor As XSymbleDoor = CType(itemsxble, XSymbleDoor)
                            If itemZhuMes.Name = tempSxbleDoor.Name AndAlso itemZhuMes.Width = tempSxbleDoor.Width AndAlso itemZhuMes.Height = tempSxbleDoor.Height Then
                                xIMList.Add(itemZhuMes)
                                isRc = True
                                Exit For
                            End If
                        End If
                    Next
                    If isRc Then
                        Continue For
                    End If
                End If
                Dim isMessage As Boolean = False
                Dim count1 As Integer = 0
                For Each temp As Integer In layerIdList
                    ' The symbol is created once per floor. A failure on any floor reports the row
                    ' once, and success on at least one floor counts the item once, so an item
                    ' created on 3 floors adds 1 to count.
                    Dim Symbol As XSymbleDoorWindowHole = projDBManage.MxDraw.CreateXSymbleDoor(itemZhuMes.Name, itemZhuMes.Width, itemZhuMes.Height, temp, False)
                    If Symbol Is Nothing Then
                        If Not isMessage Then
                            If TableToXml.ContainsKey(itemZhuMes.GetHashCode) Then
                                Dim tempIndex As Integer = TableToXml(itemZhuMes.GetHashCode) + 1
                                lisNoSuccessId.Add(tempIndex)
                                isMessage = True
                            End If
                        End If
                    Else
                        Symbol.McType = itemZhuMes.McType
                        Symbol.WindowHeight = itemZhuMes.HeightC
                        If Not count1 > 0 Then
                            count += 1
                            count1 += 1
                        End If
                    End If
                Next
            ElseIf itemZhuMes.Type = "窗" Then
                Dim isRc As Boolean = False
                If oneFloorXSymble IsNot Nothing Then
                    For Each itemsxble As XSymble In oneFloorXSymble
                        If TypeOf itemsxble Is XSymbleWindow Then
                            Dim tempSxbleDoor As XSymbleWindow = CType(itemsxble, XSymbleWindow)
                            If itemZhuMes.Name = tempSxbleDoor.Name AndAlso itemZhuMes.Width = tempSxbleDoor.Width AndAlso itemZhuMes.Height = tempSxbleDoor.Height Then
                                xIMList.Add(itemZhuMes)
                                isRc = True
                                Exit For
                            End If
                        End If
                    Next
                    If isRc Then
                        Continue For
                    End If
                End If
                Dim isMessage As Boolean = False
                Dim count1 As Integer = 0
                For Each temp As Integer In layerIdList
                    ' Same per-floor creation as for doors, using the window creator.
                    Dim Symbol As XSymbleDoorWindowHole = projDBManage.MxDraw.CreateXSymbleWindow(itemZhuMes.Name, itemZhuMes.Width, itemZhuMes.Height, temp, False)
                    If Symbol Is Nothing Then
                        If Not isMessage Then
                            If TableToXml.ContainsKey(itemZhuMes.GetHashCode) Then
                                Dim tempIndex As Integer = TableToXml(itemZhuMes.GetHashCode) + 1
                                lisNoSuccessId.Add(tempIndex)
                                isMessage = True
                            End If
                        End If
                    Else
                        Symbol.McType = itemZhuMes.McType
                        Symbol.WindowHeight = itemZhuMes.HeightC
                        If Not count1 > 0 Then
                            count += 1
                            count1 += 1
                        End If
                    End If
                Next
            Else
                ' Only the types "门" and "窗" are created, so a row of any other type is listed as
                ' failed.
                If TableToXml.ContainsKey(itemZhuMes.GetHashCode) Then
                    Dim tempIndex As Integer = TableToXml(itemZhuMes.GetHashCode) + 1
                    lisNoSuccessId.Add(tempIndex)
                End If
            End If

        Next

        Dim countU As Integer = 0
        If xIMList.Count > 0 Then
            Dim isMessageForm As New TableCoverProgress
            ' The duplicate dialog is shown again while xIMList still has items, and Cancel stops
            ' early. The dialog's temLisCount is added to the success total.
            While xIMList.Count > 0
                isMessageForm.Label1.Text = "请选择处理框中" + xIMList(0).Name + "重复项"
                isMessageForm.InitMCD(xIMList, XSymbleCode.XDoorWindowHoleSymbol, layerIdList)
                If isMessageForm.ShowDialog = DialogResult.Cancel Then
                    Exit While
                End If
            End While
            countU = isMessageForm.temLisCount
            isMessageForm.Close()
            isMessageForm.Dispose()
        End If

        ' The summary messages appear only when the project save succeeds.
        If projDBManage.Save() Then
            If lisNoSuccessId IsNot Nothing AndAlso lisNoSuccessId.Count <> 0 Then
                Dim temString As String = ""
                Dim temSortRowNum As New TableCurrency.SortRowNum
                ' Failed rows are sorted with TableCurrency.SortRowNum before they are listed.
                lisNoSuccessId.Sort(temSortRowNum)
                For Each itemA As Integer In lisNoSuccessId
                    temString = temString & "、" & itemA & "行"
                Next
                ' Mid with start 2 drops the leading separator: rows 3 and 5 give "、3行、5行", which
                ' becomes "3行、5行".
                temString = Mid(temString, 2)
                MsgBox("成功导入" & count + countU & "条数据,如下几行未导入成功：" + temString + "请核实行中数据！", MsgBoxStyle.OkOnly, "提示")
            Else
                ' With no failures and nothing imported, no message is shown.
                If count + countU <> 0 Then
                    MsgBox("成功导入" & count + countU & "条数据", MsgBoxStyle.OkOnly, "提示")
                End If
            End If
        End If

        projDBManage.MxDraw.RefreshParam.IsRefreshUI = True
        projDBManage.MxDraw.RaiseAddXSymbleEnd(Me, New RenraRio.CxEvent.AddXSymbleEndArgs(Nothing, Nothing))
        GridDestView.RefreshData()
        projUiManage.GuidanceTool.SetInfo("成功保存")

    End Sub
    ''' <summary>
    ''' A manual row is visible from the start and gets the next negative ID. The new last row is
    ''' then focused.
    ''' </summary>
    Private Sub SpbAddGrddestRow_Click(sender As Object, e As EventArgs) Handles SpbAddGrddestRow.Click
        Dim item As New MCDData
        item.Visible = True
        addID -= 1
        item.ID = addID
        LisMCDData.Add(item)
        Loadgrddest()
        GridDestView.FocusedRowHandle = (GridDestView.RowCount - 1)

    End Sub

    ''' <summary>
    ''' Items are removed from LisMCDData by ID, not by position, because the grid shows only the
    ''' visible subset.
    ''' </summary>
    Private Sub SpbDeleteGrddestRow_Click(sender As Object, e As EventArgs) Handles SpbDeleteGrddestRow.Click
        Dim rowHandles As Integer() = GridDestView.GetSelectedRows

        For Each itemIndex As Integer In rowHandles
            Dim item As MCDData = GridDestView.GetRow(itemIndex)
            For temIndex As Integer = 0 To LisMCDData.Count - 1
                If temIndex > LisMCDData.Count - 1 Then
                    Exit For
                End If
                If LisMCDData(temIndex).ID = item.ID Then
                    LisMCDData.RemoveAt(temIndex)
                    Exit For
                End If
            Next
        Next

        Loadgrddest()

        ' After several deletions focus goes to the first row. After one deletion focus stays at
        ' the same position, or moves up when the deleted row was last: deleting handle 4 of 5
        ' rows leaves 4 rows and focuses handle 3.
        If rowHandles.Count > 1 Then
            GridDestView.FocusedRowHandle = 0
        ElseIf rowHandles.Count = 1 Then
            If rowHandles(0) = GridDestView.RowCount Then
                GridDestView.FocusedRowHandle = rowHandles(0) - 1
            Else
                GridDestView.FocusedRowHandle = rowHandles(0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Edits in the source grid are pushed into the items and the destination grid right away.
    ''' </summary>
    Private Sub grdSrcData_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles grdSrcData.CellEndEdit
        InitLisMCDData()
        Loadgrddest()
    End Sub

    ''' <summary>
    ''' Interface entry used by the pick command. It stores the selection mode before processing the
    ''' boxes.
    ''' </summary>
    Private Sub PickBoxChange1(pickBox As Collection, listPolylineHandle As List(Of String), pSelNum As Integer) Implements PickBoxChange1.PickBoxChange
        selNum = pSelNum
        PickBoxChange(pickBox, listPolylineHandle)
    End Sub
#End Region
    ''' <summary>
    ''' Erases every recorded entity still present in the drawing, then clears the list, refreshes
    ''' the view, clears IsOpent and resets the guidance text.
    ''' </summary>
    Private Sub MCDTableChangeForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If listHandle IsNot Nothing Then
            For Each temHandle As String In listHandle
                If projDBManage.DrawingCadObj.HandleToObject(temHandle) Is Nothing Then
                    Continue For
                End If
                Dim temobj = projDBManage.DrawingCadObj.HandleToObject(temHandle)
                If temobj Is Nothing Then
                    Continue For
                End If
                If TypeOf temobj Is MxDrawXLib.MxDrawEntity Then
                    CType(temobj, MxDrawXLib.MxDrawEntity).Erase()
                End If
            Next
        End If
        listHandle.Clear()

        projDBManage.DrawingCadObj.Refresh()
        IsOpent = False
        projUiManage.GuidanceTool.SetInfo()
    End Sub

    ''' <summary>
    ''' Row numbers are 1-based, the same numbering lisNoSuccessId uses.
    ''' </summary>
    Private Sub GridDestView_CustomDrawRowIndicator(sender As Object, e As RowIndicatorCustomDrawEventArgs) Handles GridDestView.CustomDrawRowIndicator
        If e.RowHandle >= 0 AndAlso e.Info.IsRowIndicator Then
            e.Info.DisplayText = (e.RowHandle + 1).ToString()
        Else
            e.Info.DisplayText = "序号"
        End If
    End Sub

    ''' <summary>
    ''' Selects and scrolls to the source row whose index equals the item's ID. Manual rows, having
    ''' negative IDs, match nothing.
    ''' </summary>
    Private Sub GridDestView_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles GridDestView.FocusedRowChanged
        grdSrcData.ClearSelection()
        Dim row As MCDData = GridDestView.GetRow(e.FocusedRowHandle)
        If row Is Nothing Then
            Return
        End If
        For temIndex As Integer = 0 To grdSrcData.Rows.Count - 1
            If row.ID = grdSrcData.Rows(temIndex).Index Then
                grdSrcData.Rows(temIndex).Selected = True
                grdSrcData.FirstDisplayedScrollingRowIndex = temIndex
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Rows listed as failed at the last save are painted yellow. Cells in the current selection
    ''' are left unpainted so the selection stays visible. lisNoSuccessId holds 1-based numbers,
    ''' hence the minus 1.
    ''' </summary>
    Private Sub GridDestView_CustomDrawCell(sender As Object, e As RowCellCustomDrawEventArgs) Handles GridDestView.CustomDrawCell
        Dim iCells As GridCell() = GridDestView.GetSelectedCells()

        For Each iNoSucID As Integer In lisNoSuccessId
            If e.RowHandle = iNoSucID - 1 Then
                Dim b As Boolean = False
                If iCells IsNot Nothing Then
                    For Each temIcell As GridCell In iCells
                        If temIcell.RowHandle = e.RowHandle AndAlso temIcell.Column.ColumnHandle = e.Column.ColumnHandle Then
                            b = True
                            Exit For
                        End If
                    Next
                End If
                If b = False Then
                    e.Appearance.BackColor = Color.Yellow
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies the value just entered into every other selected cell, using the same column-handle
    ''' mapping as HookKeyDown, so one edit can fill several rows.
    ''' </summary>
    Private Sub GridDestView_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles GridDestView.CellValueChanged
        Dim itemValuse As String = CType(e.Value, Object).ToString
        Dim iCells As GridCell() = GridDestView.GetSelectedCells()
        For Each iCell As GridCell In iCells
            If iCell.RowHandle = e.RowHandle AndAlso iCell.Column.ColumnHandle = e.Column.ColumnHandle Then
                Continue For
            End If
            Dim data As MCDData = GridDestView.GetRow(iCell.RowHandle)
            If iCell.Column.ColumnHandle = 0 Then
                data.Type = itemValuse
            ElseIf iCell.Column.ColumnHandle = 1 Then
                data.McType = itemValuse
            ElseIf iCell.Column.ColumnHandle = 2 Then
                data.MCDName = itemValuse
            ElseIf iCell.Column.ColumnHandle = 3 Then
                data.SectionSize = itemValuse
            ElseIf iCell.Column.ColumnHandle = 4 Then
                data.Width = itemValuse
            ElseIf iCell.Column.ColumnHandle = 5 Then
                data.Height = itemValuse
            ElseIf iCell.Column.ColumnHandle = 6 Then
                data.HeightC = itemValuse
            End If
        Next
        GridDestView.RefreshData()

    End Sub

    '标记
    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        ' Starts the marking command, which places labels on the drawing.
        BelneVia.Command.ExcuteCmdManager.DoCommand(New PutOnSign(Me))
    End Sub

    ''' <summary>
    ''' 构件数据类
    ''' </summary>
    ''' <remarks></remarks>
    Private Class MCDData
        ''' <summary>
        ''' Index of the source grid row this item mirrors, or a negative number for a row added by
        ''' hand.
        ''' </summary>
        Public ID As Integer
        ''' <summary>
        ''' Set by InitLisMCDData for source rows and true for manual rows. Only visible items are
        ''' bound to GridDest.
        ''' </summary>
        Public Visible As Boolean
        <DisplayName("构件类型")>
        Public Property Type As String
            Get
                ' A stored type wins. Otherwise the type is guessed from the name, with M or m
                ' checked before B, b, C or c, so "MC1" is a door and "C1518" a window. A name
                ' with none of these letters yields the stored type, which may be Nothing.
                If pType IsNot Nothing Then
                    Return pType
                Else
                    If MCDName Is Nothing Then
                        Return ""
                    ElseIf MCDName.Contains("M") OrElse MCDName.Contains("m") Then
                        Return "门"
                    ElseIf MCDName.Contains("B") OrElse MCDName.Contains("b") Then
                        Return "窗"
                    ElseIf MCDName.Contains("C") OrElse MCDName.Contains("c") Then
                        Return "窗"
                    Else
                        Return pType
                    End If
                End If

            End Get
            Set(ByVal value As String)
                ' Only "门" and "窗" are stored; any other value leaves the stored type unchanged.
                Dim typeList As New List(Of String)
                typeList.Add("门")
                typeList.Add("窗")
                If Not typeList.Contains(value) Then
                    value = ""
                Else
                    pType = value
                End If

            End Set
        End Property

        Private pType As String
        ''' <summary>
        ''' 门窗类型
        ''' </summary>
        ''' <remarks></remarks>
        <DisplayName("门窗类型")>
        Public Property McType As String


        ''' <summary>
        ''' 构件名称
        ''' </summary>
        ''' <remarks></remarks>
        <DisplayName("门窗编号")>
        Public Property MCDName As String


        ''' <summary>
        ''' 截面尺寸
        ''' </summary>
        ''' <remarks></remarks>
        <DisplayName("截面尺寸")>
        Public Property SectionSize As String


        ''' <summary>
        ''' 宽
        ''' </summary>
        ''' <remarks></remarks>
        <DisplayName("截面宽")>
        Public Property Width As String


        ''' <summary>
        ''' 高
        ''' </summary>
        ''' <remarks></remarks>
        <DisplayName("截面高")>
        Public Property Height As String

        ''' <summary>
        ''' 高度
        ''' </summary>
        ''' <remarks></remarks>
        <DisplayName("门底高/窗台高度")>
        Public Property HeightC As String
            Get
                ' With no type worked out, 0 is returned. A set value wins, and Nothing counts as
                ' unset. Otherwise the project default sill height for doors or windows is
                ' returned as text.
                If Type Is Nothing Then
                    Return 0
                Else
                    Dim reType As String = ""
                    If temHeight <> "" Then
                        reType = temHeight
                    Else
                        If Type = "门" Then
                            reType = projDBManage.ProjectDefaultDb.Parameter(BuildParameter.h_dmdh).AsString
                        ElseIf Type = "窗" Then
                            reType = projDBManage.ProjectDefaultDb.Parameter(BuildParameter.h_cthg).AsString
                        End If
                    End If
                    Return reType
                End If

            End Get
            Set(ByVal value As String)
                temHeight = value
            End Set
        End Property

        Private temHeight As String
    End Class

    ''' <summary>
    ''' Marking command: each point the user picks gets a "标记" text of height 300, on a layer named
    ''' after the current drawing ID, until the prompt stops returning status 1.
    ''' </summary>
    Private Class PutOnSign
        Inherits ExcuteSingleSubCmdBase
        Public Sub New(ByVal parentExcute As IExcuteCommand)
            MyBase.New(parentExcute, False)
        End Sub
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            MyBase.StartDynDraw()
            Dim s As Boolean = False
            Dim wcsPt As New MxDrawXLib.MxDrawUiPrPoint
            wcsPt.DynamicInputType = CType(4, MxDrawXLib.MCAD_DynamicInputType)
            wcsPt.InitUserDraw("请选择标记位置")
            While wcsPt.go = CType(1, MxDrawXLib.MCAD_McUiPrStatus)
                Dim txt As MxDrawXLib.MxDrawText = RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructText("标记", wcsPt.value, 0, 300)
                txt.Layer = "标记图层" & projUiManage.ActivityDwgNode.GetCurrentDrawingId & "门窗转换"
                projDBManage.DrawingCadObj.DrawEntity(txt)
            End While
        End Sub

        ''' <summary>
        ''' Preview shown while picking: the same text drawn at the cursor with colour components
        ''' 255, 255 and 0.
        ''' </summary>
        Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            Dim wdraw As MxDrawXLib.MxDrawWorldDraw = e.pWorldDraw
            Dim wcsPt As New MxDrawXLib.MxDrawPoint
            wcsPt.x = e.dX
            wcsPt.y = e.dY
            Dim txt As MxDrawXLib.MxDrawText = RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructText("标记", wcsPt, 0, 300)
            wdraw.Color = RaldaZa.MxBase.Layer.LayerOperate.ConvertColorToInt32(&HFF, &HFF, 0)
            wdraw.DrawEntity(txt)
        End Sub
    End Class
End Class
