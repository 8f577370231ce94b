' Turns recognized drawing text into row-and-column tables, and turns PoleSymbol data into rebar
' definitions. InitData1 pairs the per-table-type keyword arrays into keyword-to-header groups,
' which GetHeaderColumn1 (for grid rows) and PriMatchHead (for lists of cells) use to pick a
' header row. DoTable snaps cell edges to tolerance-merged X and Y grids and splits merged cells
' along grid lines; it numbers rows from 1 and columns from 2, then hands the cells to
' refreshListCells, which pads and sorts them and stacks repeated side-by-side header blocks,
' before DoTable groups the result into a nested Collection. CreateRectRebar and CreateCircleRebar
' parse bar strings through GetInfo and GetGjType, then fill a ColumnRebar with LongitudinalRebar
' and HoopingRebar entries, taking extra hooping layouts from projDBManage.listSideType.
Imports CadLib
Imports CadLib.STable
Imports GraphicsMathLib
Imports RenraRio.DB
Imports RenraRio.XDbSymble
Imports RenraRio.Rebar
Imports RenraRio.DbManager

Public Class TableCurrency
    ''' <summary>
    ''' These twelve shared arrays are filled from the system database in the type initializer, so
    ''' they are read once, when the class is first used. Each pair is index-aligned: entry i of a
    ''' ...RegularColumnValues array is a comma-separated keyword list that belongs to entry i of
    ''' the matching ...ColumnHeaders array, and InitData1 relies on that alignment when it builds
    ''' its keyword groups.
    ''' </summary>
    Public Shared JcColumnHeaders() As String = projDBManage.SystemDb.TableMatchKeyWord.GetHeaderByType(TableMatchKeyWordTypeEnum.JC)
    Public Shared JcRegularColumnValues() As String = projDBManage.SystemDb.TableMatchKeyWord.GetKeyWordByType(TableMatchKeyWordTypeEnum.JC)
    Public Shared PoleColumnHeaders() As String = projDBManage.SystemDb.TableMatchKeyWord.GetHeaderByType(TableMatchKeyWordTypeEnum.POLE)
    Public Shared PoleRegularColumnValues() As String = projDBManage.SystemDb.TableMatchKeyWord.GetKeyWordByType(TableMatchKeyWordTypeEnum.POLE)
    Public Shared BeamColumnHeaders() As String = projDBManage.SystemDb.TableMatchKeyWord.GetHeaderByType(TableMatchKeyWordTypeEnum.GIRDER)
    Public Shared BeamRegularColumnValues() As String = projDBManage.SystemDb.TableMatchKeyWord.GetKeyWordByType(TableMatchKeyWordTypeEnum.GIRDER)
    Public Shared WallColumnHeaders() As String = projDBManage.SystemDb.TableMatchKeyWord.GetHeaderByType(TableMatchKeyWordTypeEnum.WALL)
    Public Shared WallRegularColumnValues() As String = projDBManage.SystemDb.TableMatchKeyWord.GetKeyWordByType(TableMatchKeyWordTypeEnum.WALL)
    Public Shared MCDColumnHeaders() As String = projDBManage.SystemDb.TableMatchKeyWord.GetHeaderByType(TableMatchKeyWordTypeEnum.MCD)
    Public Shared MCDRegularColumnValues() As String = projDBManage.SystemDb.TableMatchKeyWord.GetKeyWordByType(TableMatchKeyWordTypeEnum.MCD)
    Public Shared FloorColumnHeaders() As String = projDBManage.SystemDb.TableMatchKeyWord.GetHeaderByType(TableMatchKeyWordTypeEnum.FLOOR)
    Public Shared FloorRegularColumnValues() As String = projDBManage.SystemDb.TableMatchKeyWord.GetKeyWordByType(TableMatchKeyWordTypeEnum.FLOOR)

    ''' <summary>
    ''' Takes a comma-separated list of floor display numbers and returns the matching floor ids,
    ''' also comma-separated. Empty pieces are skipped, and any piece whose lookup gives 0 is left
    ''' out instead of being written as 0. A Nothing input returns an empty string instead of
    ''' throwing.
    ''' </summary>
    Public Shared Function changeFloorStrToId(ByVal floorStr As String) As String
        If floorStr Is Nothing Then
            Return ""
        Else
            Dim strFloorSecs As String() = floorStr.Split(",")
            Dim strTemp As String = ""
            For Each str As String In strFloorSecs
                If str = "" Then
                    Continue For
                Else
                    Dim intFloorId As Integer = projDBManage.FloorManager.GetFloorIdByDisplayNum(str)
                    If intFloorId <> 0 Then
                        strTemp = strTemp & "," & intFloorId
                    End If
                End If
            Next
            ' When strTemp is not empty it always starts with a comma, so Mid from position 2
            ' strips that comma. For example, "1,,3" resolving to ids 5 and 7 builds ",5,7" and
            ' returns "5,7". If nothing resolves, Mid of the empty string returns an empty string.
            Return Mid(strTemp, 2)
        End If
    End Function
    ''' <summary>
    ''' Reads width and height out of a section-size string into the ByRef arguments. It only does
    ''' so when sign1 is True and at least one of signA and signB is False; in every other case
    ''' width and height keep the values the caller passed.
    ''' </summary>
    Public Shared Sub SizeBd(ByVal sign1 As Boolean, ByVal signA As Boolean, ByVal signB As Boolean, ByVal sectionSize As String, ByRef width As Integer, ByRef height As Integer)
        ' A size written as letter-plus-digits on both sides of X, ＊ or * (for example B300*H600)
        ' matches this pattern, and the method then returns without changing width or height.
        Dim reg As New System.Text.RegularExpressions.Regex("^[A-Z][0-9]+[X＊*][A-Z][0-9]+$")
        If sign1 = True Then
            If signA = False OrElse signB = False Then
                If reg.IsMatch(sectionSize) = True Then
                    Return
                End If
                ' Separators are tried in a fixed order: lowercase x, then *, then uppercase X,
                ' then ×. The first one present wins, and only the first two pieces are read, so
                ' "400*600*800" gives width 400 and height 600. A piece that is not numeric leaves
                ' its ByRef value unchanged; "400x" sets width only.
                If sectionSize.Contains("x") Then
                    Dim sizes As String() = sectionSize.Split("x")
                    If IsNumeric(sizes(0)) Then
                        width = sizes(0)
                    End If
                    If IsNumeric(sizes(1)) Then
                        height = sizes(1)
                    End If
                ElseIf sectionSize.Contains("*") Then
                    Dim sizes As String() = sectionSize.Split("*")
                    If IsNumeric(sizes(0)) Then
                        width = sizes(0)
                    End If
                    If IsNumeric(sizes(1)) Then
                        height = sizes(1)
                    End If
                ElseIf sectionSize.Contains("X") Then
                    Dim sizes As String() = sectionSize.Split("X")
                    If IsNumeric(sizes(0)) Then
                        width = sizes(0)
                    End If
                    If IsNumeric(sizes(1)) Then
                        height = sizes(1)
                    End If
                ElseIf sectionSize.Contains("×") Then
                    Dim sizes As String() = sectionSize.Split("×")
                    If IsNumeric(sizes(0)) Then
                        width = sizes(0)
                    End If
                    If IsNumeric(sizes(1)) Then
                        height = sizes(1)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Ticks the checkbox in column 1 for the first NoNeedRow rows (the header rows counted by
    ''' GetHeaderColumn1), so that IsNeedRow later reports those rows as not needed.
    ''' </summary>
    Public Shared Sub KcheckDelect(ByVal NoNeedRow As Integer, ByVal grdSrcData As DataGridView)
        If NoNeedRow > 0 Then
            For j = 0 To NoNeedRow - 1 '把不需要识别的行checkbox勾上
                If grdSrcData.RowCount > 0 Then
                    ' The value is only set when column 1 really is a checkbox cell; this is the
                    ' same cell that IsNeedRow reads first.
                    If TypeOf grdSrcData.Rows(j).Cells(1) Is DataGridViewCheckBoxCell Then
                        Dim tmpDataGridViewcheckbox As DataGridViewCheckBoxCell = grdSrcData.Rows(j).Cells(1)
                        tmpDataGridViewcheckbox.Value = True
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Decides whether a grid row holds data worth processing. A ticked column-1 checkbox, or a
    ''' missing or empty column list, gives False. Otherwise the answer is True as soon as any of
    ''' the listed columns holds non-empty text. For example, with columns {3, 5}, an empty cell 3
    ''' and "KZ1" in cell 5, the result is True.
    ''' </summary>
    Public Shared Function IsNeedRow(ByVal row As DataGridViewRow, ByVal columnIndxCol As Collection) As Boolean
        ' The cell value is converted straight to Boolean, so a value that has never been set
        ' (Nothing) converts to False and the row goes on to the column check.
        If row.Cells(1).Value Then
            Return False
        ElseIf columnIndxCol Is Nothing OrElse columnIndxCol.Count = 0 Then
            Return False
        Else
            ' The Collection is 1-based, and each item is converted with CInt, so the items may be
            ' stored as numbers or as numeric strings.
            For j As Integer = 1 To columnIndxCol.Count
                If row.Cells(CInt(columnIndxCol(j))).Value Is Nothing OrElse row.Cells(CInt(columnIndxCol(j))).Value.ToString() = "" Then
                Else
                    Return True
                End If
            Next
            Return False
        End If

    End Function
    '添加关键字语句
    Public Shared Sub GetHeaderColumn1(ByVal RegularColumnValues() As String, ByVal ColumnHeaders() As String, ByVal grd As DataGridView, ByRef HeaderCol As Collection, ByRef NoNeedRow As Integer)

        ' Finds the grid row that best matches the header keywords for one table type. HeaderCol
        ' receives a Collection of header names keyed by column index string, and NoNeedRow
        ' receives the 1-based number of the chosen row, which is the count of rows above the data
        ' that KcheckDelect then ticks. HeaderCol must already be an instance on entry, because
        ' its Count is read. The keyword groups are built before the empty-grid check, so an empty
        ' grid still needs valid arrays.
        Dim Collist As List(Of Collection) = New List(Of Collection)()
        InitData1(RegularColumnValues, ColumnHeaders, Collist)
        If grd.RowCount = 0 Then Return
        For i As Integer = 0 To grd.RowCount - 1
            Dim matchKeyHeader As New Collection
            Dim keyList As New List(Of String)
            Dim flo As Boolean = False
            Dim flo1 As Boolean = False
            Dim flo2 As Boolean = False
            ' Scanning starts at column 2 because column 1 holds the checkbox that KcheckDelect
            ' and IsNeedRow use.
            For j As Integer = 2 To grd.ColumnCount - 1
                Dim istrue As Boolean = False
                If grd.Rows(i).Cells(j).Value Is Nothing Then
                    Continue For
                Else
                    Dim str As String = grd.Rows(i).Cells(j).Value.ToString() '去掉空格
                    str = str.Replace(" ", "") '去掉空格
                    ' Full-width colon and semicolon become ASCII and the text is lowercased.
                    ' Keywords from InitData1 are not normalized, so they only match if they are
                    ' stored in this same spaceless, lowercase, ASCII-punctuation form.
                    str = str.Replace("：", ":").Replace("；", ";")
                    str = LCase(str) '转消息

                    For Each col As Collection In Collist
                        For Each kvp As KeyValuePair(Of String, String) In col
                            ' All entries in one group share the same header, so these checks skip
                            ' whole groups. Once a floor column has matched, the height and width
                            ' groups are skipped for the rest of the row; once both height and
                            ' width have matched, the floor group is skipped. Exit For only leaves
                            ' the current group, and the scan then goes on to the next group.
                            If flo Then
                                If kvp.Value = TsysPropertyHead.Sys_Height Then Exit For
                                If kvp.Value = TsysPropertyHead.Sys_Width Then Exit For
                            ElseIf flo1 AndAlso flo2 Then
                                If kvp.Value = TsysPropertyHead.Sys_Floor Then Exit For
                            End If
                            If str = kvp.Key Then
                                ' keyList stops one keyword from being counted twice in a row. A
                                ' repeat marks the cell as handled without adding a header, so
                                ' only the first column carrying a keyword gets that header.
                                If keyList.Contains(str) Then
                                    istrue = True
                                    Exit For
                                Else
                                    keyList.Add(kvp.Key)
                                End If
                                If Not matchKeyHeader.Contains(j.ToString()) Then
                                    ' Exactly one flag is set here: the one for the header just
                                    ' matched, if that header is floor, height or width.
                                    If kvp.Value = TsysPropertyHead.Sys_Floor Then flo = True Else If kvp.Value = TsysPropertyHead.Sys_Height Then flo1 = True Else If kvp.Value = TsysPropertyHead.Sys_Width Then flo2 = True
                                    matchKeyHeader.Add(kvp.Value, j.ToString())
                                    istrue = True
                                    Exit For
                                End If
                            End If
                        Next
                        If istrue Then Exit For
                    Next
                End If
            Next
            ' A row replaces the current choice when it has more matches than the current choice.
            ' On a tie it replaces the choice only when it comes directly after the previously
            ' chosen row, because NoNeedRow holds that row's 1-based number. Example: rows 0 and 1
            ' both match 3 headers; row 0 sets NoNeedRow to 1, then row 1 passes the test 1 + 1 =
            ' 1 + 1 and moves NoNeedRow to 2.
            If matchKeyHeader.Count > 0 AndAlso matchKeyHeader.Count >= HeaderCol.Count Then
                If matchKeyHeader.Count = HeaderCol.Count Then
                    If NoNeedRow + 1 = i + 1 Then
                        HeaderCol = matchKeyHeader
                        NoNeedRow = i + 1
                    End If
                Else
                    HeaderCol = matchKeyHeader
                    NoNeedRow = i + 1
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' Does the same header matching as GetHeaderColumn1, but over a 1-based Collection of cell
    ''' lists produced by refreshListCells. Every cell is scanned from position 0, and only the
    ''' 0-based index of the chosen row is returned, through rowNum. The matched header Collection
    ''' stays local to this method. If no row matches, rowNum keeps the value the caller passed.
    ''' </summary>
    Public Shared Sub PriMatchHead(ByVal RegularColumnValues() As String, ByVal ColumnHeaders() As String, listRow As Collection, ByRef rowNum As Integer)
        If listRow.Count = 0 Then Return
        Dim Collist As List(Of Collection) = New List(Of Collection)()
        InitData1(RegularColumnValues, ColumnHeaders, Collist)
        Dim HeaderCol As Collection = New Collection
        For i As Integer = 0 To listRow.Count - 1
            Dim matchKeyHeader As New Collection
            Dim keyList As New List(Of String)
            Dim flo As Boolean = False
            Dim flo1 As Boolean = False
            Dim flo2 As Boolean = False
            ' listRow is a VB Collection, so the 0-based loop index is shifted by one. Because
            ' refreshListCells has already sorted and padded each row, a cell's position j follows
            ' its column order.
            Dim temrowCells As List(Of Cell) = listRow(i + 1)
            For j As Integer = 0 To temrowCells.Count - 1
                Dim istrue As Boolean = False
                If temrowCells(j).Text Is Nothing Then
                    Continue For
                Else
                    Dim str As String = temrowCells(j).Text '去掉空格
                    str = str.Replace(" ", "") '去掉空格
                    str = str.Replace("：", ":").Replace("；", ";")
                    str = LCase(str) '转消息

                    For Each col As Collection In Collist
                        For Each kvp As KeyValuePair(Of String, String) In col
                            If flo Then
                                If kvp.Value = TsysPropertyHead.Sys_Height Then Exit For
                                If kvp.Value = TsysPropertyHead.Sys_Width Then Exit For
                            ElseIf flo1 AndAlso flo2 Then
                                If kvp.Value = TsysPropertyHead.Sys_Floor Then Exit For
                            End If
                            If str = kvp.Key Then
                                If keyList.Contains(str) Then
                                    istrue = True
                                    Exit For
                                Else
                                    keyList.Add(kvp.Key)
                                End If
                                If Not matchKeyHeader.Contains(j.ToString()) Then
                                    If kvp.Value = TsysPropertyHead.Sys_Floor Then flo = True Else If kvp.Value = TsysPropertyHead.Sys_Height Then flo1 = True Else If kvp.Value = TsysPropertyHead.Sys_Width Then flo2 = True
                                    matchKeyHeader.Add(kvp.Value, j.ToString())
                                    istrue = True
                                    Exit For
                                End If
                            End If
                        Next
                        If istrue Then Exit For
                    Next
                End If
            Next
            If matchKeyHeader.Count > 0 AndAlso matchKeyHeader.Count >= HeaderCol.Count Then
                If matchKeyHeader.Count = HeaderCol.Count Then
                    ' rowNum is 0-based here, so a tie moves the choice only to the row right
                    ' after the current one. Example: row 0 matches 3 headers and sets rowNum to
                    ' 0; row 1 also matches 3, and 0 + 1 = 1, so rowNum becomes 1. A later tying
                    ' row that is not adjacent is ignored.
                    If rowNum + 1 = i Then
                        HeaderCol = matchKeyHeader
                        rowNum = i
                    End If
                Else
                    HeaderCol = matchKeyHeader
                    rowNum = i
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Normalizes the cells produced by DoTable. It groups cells into rows, pads missing columns
    ''' with empty cells, and sorts rows and cells. A tableType of -1 returns the cells flat. For
    ''' types 0 to 4 it also finds the header row, and when that row repeats its header texts across
    ''' the width, it stacks the side-by-side blocks below one another. listCells is replaced by a
    ''' new list in every path.
    ''' </summary>
    Public Shared Sub refreshListCells(ByVal tableType As Integer, ByRef listCells As List(Of Cell))
        Dim lstRows As List(Of List(Of Cell)) = New List(Of List(Of Cell))
        '先将单元格按行列排序
        For Each cell As Cell In listCells
            Dim flo As Boolean = False
            ' A cell joins the row whose first cell has the same RowIndex; otherwise it starts a
            ' new row. Every group therefore holds at least one cell, which SortRow depends on
            ' when it reads x(0).
            For Each rowCells As List(Of Cell) In lstRows
                If rowCells(0).RowIndex = cell.RowIndex Then
                    rowCells.Add(cell)
                    flo = True
                    Exit For
                End If
            Next
            If flo = False Then
                Dim rowCells As New List(Of Cell)
                rowCells.Add(cell)
                lstRows.Add(rowCells)
            End If
        Next
        Dim maxColumnCount As Integer = 0
        For Each rowCells As List(Of Cell) In lstRows
            For Each cell As Cell In rowCells
                If cell.ColumnIndex > maxColumnCount Then
                    maxColumnCount = cell.ColumnIndex
                End If

            Next
        Next
        For Each rowCells As List(Of Cell) In lstRows
            ' Each row is padded so that every column index from 2 to maxColumnCount + 1 is
            ' present. With a largest ColumnIndex of 4, for example, columns 2, 3, 4 and 5 are
            ' checked, and each missing one gets an empty cell carrying the row's index.
            For i As Integer = 0 To maxColumnCount - 1
                Dim flo As Boolean = False
                For Each cell As Cell In rowCells
                    If cell.ColumnIndex = i + 2 Then
                        flo = True
                        Exit For
                    End If
                Next
                If flo = False Then
                    Dim tmpc As New Cell
                    tmpc.Text = ""
                    tmpc.RowIndex = rowCells(0).RowIndex
                    tmpc.ColumnIndex = i + 2
                    rowCells.Add(tmpc)
                End If
            Next
        Next
        Dim sortRow As New SortRow
        Dim sortColumn As New SortColumn
        ' Rows are ordered by their first cell's RowIndex, and the cells in each row by
        ' ColumnIndex. Padding appends cells, but it does not change the first element, so sorting
        ' rows after padding still compares the original cells.
        lstRows.Sort(sortRow)
        For Each rowCells As List(Of Cell) In lstRows

            rowCells.Sort(sortColumn)
        Next
        If tableType = -1 Then
            Dim templistcells As New List(Of Cell)
            For Each rowCells As List(Of Cell) In lstRows
                templistcells.AddRange(rowCells)
            Next
            listCells = templistcells
        Else

            Dim rowCellsList As New Collection
            For Each rowCells As List(Of Cell) In lstRows
                rowCellsList.Add(rowCells)
            Next
            Dim rowNum As Integer = 0
            ' Types 0 to 4 select the JC, POLE, GIRDER, WALL and MCD keyword sets. Any other value
            ' leaves rowNum at 0, so the first row is treated as the header row.
            If tableType = 0 Then
                PriMatchHead(JcRegularColumnValues, JcColumnHeaders, rowCellsList, rowNum)
            ElseIf tableType = 1 Then
                PriMatchHead(PoleRegularColumnValues, PoleColumnHeaders, rowCellsList, rowNum)
            ElseIf tableType = 2 Then
                PriMatchHead(BeamRegularColumnValues, BeamColumnHeaders, rowCellsList, rowNum)
            ElseIf tableType = 3 Then
                PriMatchHead(WallRegularColumnValues, WallColumnHeaders, rowCellsList, rowNum)
            ElseIf tableType = 4 Then
                PriMatchHead(MCDRegularColumnValues, MCDColumnHeaders, rowCellsList, rowNum)
            End If
            Dim lstHeaderRow As List(Of String) = New List(Of String)
            Dim lstHeaderColumnIndex As List(Of List(Of Integer)) = New List(Of List(Of Integer))
            Dim startHeaderColumnIndex As Integer = 0
            Dim isFirst As Boolean = False
            ' Walks the header row left to right to find a repeated header block. Texts are
            ' collected until a cell equals the first collected text again. That closes a block of
            ' positions, and later repeats close further blocks. Example: header texts A,B,C,A,B,C
            ' close block [0,1,2] at position 3 and move the start to 3, and the final block is
            ' added after the loop.
            For i As Integer = 0 To lstRows(rowNum).Count - 1
                Dim cell As Cell = lstRows(rowNum)(i)
                If lstHeaderRow.Count > 0 Then
                    ' Equal neighbouring texts, such as one merged header cell split into
                    ' duplicate pieces, never close a block, even when they repeat the first text.
                    ' Once isFirst is set, lstHeaderRow stops growing, so it keeps only the first
                    ' block's texts.
                    If (lstHeaderRow(lstHeaderRow.Count - 1) = cell.Text) Then
                        If isFirst = False Then
                            lstHeaderRow.Add(cell.Text)
                        End If
                    Else
                        If lstHeaderRow(0) = cell.Text Then

                            Dim listColumnIndex As New List(Of Integer)
                            For j As Integer = startHeaderColumnIndex To i - 1
                                listColumnIndex.Add(j)
                            Next
                            lstHeaderColumnIndex.Add(listColumnIndex)
                            isFirst = True
                            startHeaderColumnIndex = i
                        Else
                            If isFirst = False Then
                                lstHeaderRow.Add(cell.Text)
                            End If
                        End If
                    End If
                Else
                    lstHeaderRow.Add(cell.Text)
                End If
            Next
            Dim isTrue As Boolean = False
            For Each columnIndexList As List(Of Integer) In lstHeaderColumnIndex
                ' If the last block start is not yet in any block, the remaining positions up to
                ' the end of the row form the final block. For A,B,C,A,B,C that final block is
                ' [3,4,5]; for a row with no repeat it is the whole row.
                If columnIndexList.Contains(startHeaderColumnIndex) Then
                    isTrue = True
                End If
            Next
            If isTrue = False Then
                Dim listColumnIndex As New List(Of Integer)
                For j As Integer = startHeaderColumnIndex To lstRows(rowNum).Count - 1
                    listColumnIndex.Add(j)
                Next

                lstHeaderColumnIndex.Add(listColumnIndex)
            End If
            ' With two or more blocks, a cell at block i, position j moves to row RowIndex +
            ' rowCount × i and column j + 2. Example: 5 rows and two blocks of 3; a cell in column
            ' 5 (position 3, so block 1, j 0) on row 2 moves to row 7, column 2. This assumes
            ' RowIndex runs from 1 to the row count.
            If lstHeaderColumnIndex.Count > 1 Then
                Dim maxNum As Integer = 0

                For Each colList As List(Of Integer) In lstHeaderColumnIndex
                    If colList.Count > maxNum Then
                        maxNum = colList.Count
                    End If
                Next
                ' maxNum is the widest block plus one, so the padding loop below covers columns 2
                ' to widest + 1, the same range that the j + 2 remapping produces.
                maxNum = maxNum + 1
                '先将两列的表第一张
                Dim count As Integer = lstHeaderColumnIndex.Count * lstRows.Count
                For Each rowCellList As List(Of Cell) In lstRows
                    For Each cell As Cell In rowCellList
                        For i As Integer = 0 To lstHeaderColumnIndex.Count - 1
                            Dim flo As Boolean = False
                            For j As Integer = 0 To lstHeaderColumnIndex(i).Count - 1
                                ' Block positions are 0-based, while column indices start at 2
                                ' (see DoTable), so the +2 converts one into the other.
                                If cell.ColumnIndex = lstHeaderColumnIndex(i)(j) + 2 Then
                                    cell.RowIndex = lstRows.Count * i + cell.RowIndex
                                    cell.ColumnIndex = j + 2
                                    flo = True
                                    Exit For
                                End If
                            Next
                            If flo Then Exit For
                        Next

                    Next
                Next
                Dim tmplistCells As New List(Of Cell)
                For Each listcell As List(Of Cell) In lstRows
                    tmplistCells.AddRange(listcell)
                Next
                ' Every row from 1 to blocks × rows and every column from 2 to maxNum gets an
                ' empty cell if nothing sits there. Padding is appended at the end, so after
                ' stacking the list is not sorted by row.
                For j As Integer = 1 To count
                    For i As Integer = 2 To maxNum
                        Dim flo As Boolean = False
                        For Each cell As Cell In tmplistCells
                            If cell.RowIndex = j AndAlso cell.ColumnIndex = i Then
                                flo = True
                                Exit For
                            End If
                        Next
                        If flo = False Then
                            Dim tmpcell As New Cell
                            tmpcell.Text = ""
                            tmpcell.RowIndex = j
                            tmpcell.ColumnIndex = i
                            tmplistCells.Add(tmpcell)
                        End If
                    Next
                Next
                listCells = tmplistCells
            Else
                Dim tmplistcells As New List(Of Cell)
                For Each rowCells As List(Of Cell) In lstRows
                    tmplistcells.AddRange(rowCells)
                Next
                listCells = tmplistcells
            End If
        End If
    End Sub

    ''' <summary>
    ''' Merges values that lie closer than wc to the last kept value. It expects sorted input, which
    ''' DoTable provides. Example: [0, 0.5, 3, 3.2, 10] with wc 1 becomes [0, 3, 10]. Because the
    ''' comparison is with the last kept value, not the previous raw value, [0, 0.8, 1.6] becomes
    ''' [0, 1.6]. An empty array comes back as Nothing, and a Nothing array is left as it is.
    ''' </summary>
    Public Shared Sub CheckOrderValues(ByRef Ordervalues() As Double, ByVal wc As Double)
        If Ordervalues Is Nothing Then Return

        Dim temps() As Double = Nothing
        For i As Integer = 0 To Ordervalues.Length - 1
            If temps Is Nothing Then
                ReDim temps(0)
                temps(temps.Length - 1) = Ordervalues(i)
            Else
                If Math.Abs(temps(temps.Length - 1) - Ordervalues(i)) < wc Then
                    Continue For
                Else
                    ReDim Preserve temps(temps.Length)
                    temps(temps.Length - 1) = Ordervalues(i)
                End If
            End If
        Next
        Ordervalues = temps
    End Sub
    '在文字上添加单元格
    Public Shared Sub DoTable(ByVal rbHTableCheck As Boolean, ByVal tableType As Integer, ByRef XMaxColumnCount As Integer, ByRef Xtable As Collection, ByRef listCells As List(Of Cell))

        If listCells Is Nothing OrElse listCells.Count = 0 Then
            Xtable = Nothing
            Return
        End If

        Dim Ordervalues_X() As Double = Nothing
        Dim Ordervalues_Y() As Double = Nothing
        Dim XcollectionValues As New Collection
        Dim YcollectionValues As New Collection
        For i As Integer = 0 To listCells.Count - 1
            Dim cell As Cell = CType(listCells(i), Cell)
            ' Edges are deduplicated by the strings CTDbl produces, not by raw doubles, and the
            ' array stores the value parsed back from that string. Right and top edges are
            ' collected first, then left and bottom edges in the second loop.
            Dim xMax As String = CTDbl(cell.Union.DblMbr.XMax, 1)
            Dim yMax As String = CTDbl(cell.Union.DblMbr.YMax, 1)
            If XcollectionValues.Contains(xMax) = False Then
                XcollectionValues.Add(xMax, xMax)
                If Ordervalues_X Is Nothing Then
                    ReDim Ordervalues_X(0)
                Else
                    ReDim Preserve Ordervalues_X(Ordervalues_X.Length)
                End If
                Ordervalues_X(Ordervalues_X.Length - 1) = CDbl(xMax)
            End If
            If YcollectionValues.Contains(yMax) = False Then
                YcollectionValues.Add(yMax, yMax)
                If Ordervalues_Y Is Nothing Then
                    ReDim Ordervalues_Y(0)
                Else
                    ReDim Preserve Ordervalues_Y(Ordervalues_Y.Length)
                End If
                Ordervalues_Y(Ordervalues_Y.Length - 1) = CDbl(yMax)
            End If
        Next
        For i As Integer = 0 To listCells.Count - 1
            Dim cell As Cell = CType(listCells(i), Cell)
            Dim xMin As String = CTDbl(cell.Union.DblMbr.XMin, 1)
            Dim yMin As String = CTDbl(cell.Union.DblMbr.YMin, 1)
            If XcollectionValues.Contains(xMin) = False Then
                XcollectionValues.Add(xMin, xMin)
                If Ordervalues_X Is Nothing Then
                    ReDim Ordervalues_X(0)
                Else
                    ReDim Preserve Ordervalues_X(Ordervalues_X.Length)
                End If
                Ordervalues_X(Ordervalues_X.Length - 1) = CDbl(xMin)
            End If
            If YcollectionValues.Contains(yMin) = False Then
                YcollectionValues.Add(yMin, yMin)
                If Ordervalues_Y Is Nothing Then
                    ReDim Ordervalues_Y(0)
                Else
                    ReDim Preserve Ordervalues_Y(Ordervalues_Y.Length)
                End If
                Ordervalues_Y(Ordervalues_Y.Length - 1) = CDbl(yMin)
            End If
        Next
        ' X edges are sorted ascending and Y edges descending, so grid index 0 holds the smallest
        ' X and the largest Y.
        For i As Integer = 0 To Ordervalues_X.Length - 2
            For j As Integer = i + 1 To Ordervalues_X.Length - 1
                If Ordervalues_X(i) > Ordervalues_X(j) Then
                    Dim b As Double = Ordervalues_X(i)
                    Ordervalues_X(i) = Ordervalues_X(j)
                    Ordervalues_X(j) = b
                End If
            Next
        Next
        For i As Integer = 0 To Ordervalues_Y.Length - 2
            For j As Integer = i + 1 To Ordervalues_Y.Length - 1
                If Ordervalues_Y(i) < Ordervalues_Y(j) Then
                    Dim b As Double = Ordervalues_Y(i)
                    Ordervalues_Y(i) = Ordervalues_Y(j)
                    Ordervalues_Y(j) = b
                End If
            Next
        Next
        ' The tolerance is half of the smallest cell width (xc) and half of the smallest cell
        ' height (yc), capped at 300 by the starting value of 600. Example: the narrowest cell is
        ' 200 wide, so xc is 100; if every cell is wider than 600, xc is 300. A zero-width cell
        ' makes xc zero, and then no edge can satisfy the strict < comparisons below.
        Dim xc As Double = 600
        Dim yc As Double = 600
        For Each cell As Cell In listCells
            Dim xs As Double = cell.Union.DblMbr.XMax - cell.Union.DblMbr.XMin
            If xs < xc Then xc = xs
            Dim ys As Double = cell.Union.DblMbr.YMax - cell.Union.DblMbr.YMin
            If ys < yc Then yc = ys
        Next
        xc = xc / 2
        yc = yc / 2
        CheckOrderValues(Ordervalues_X, xc)
        CheckOrderValues(Ordervalues_Y, yc)

        Dim tmplistCells As List(Of Cell) = New List(Of Cell)
        ' For each cell, the first grid line within xc of its right edge is found, then lines to
        ' the left that lie within xc of its left edge. One piece is emitted per grid interval in
        ' between, with the same text and the same Y range. Example: grid [0,100,200,300] and a
        ' cell spanning 0 to 300 give three pieces. A cell whose edges match no grid line is
        ' dropped.
        For i As Integer = 0 To listCells.Count - 1 '横向进行线合并
            Dim cell As Cell = CType(listCells(i), Cell)
            For j As Integer = 0 To Ordervalues_X.Length - 1
                If Math.Abs(cell.Union.DblMbr.XMax - Ordervalues_X(j)) < xc Then
                    Dim istru As Boolean = False
                    For k As Integer = j - 1 To 0 Step -1
                        If Math.Abs(cell.Union.DblMbr.XMin - Ordervalues_X(k)) < xc Then
                            For k1 As Integer = k To j - 1  '能找到对应的列值
                                Dim tmpeCell As New Cell
                                tmpeCell.Text = cell.Text
                                tmpeCell.tObjs = cell.tObjs
                                tmpeCell.Union = New UnionBlock
                                tmpeCell.Union.DblMbr.YMax = cell.Union.DblMbr.YMax
                                tmpeCell.Union.DblMbr.YMin = cell.Union.DblMbr.YMin
                                tmpeCell.Union.DblMbr.XMin = Ordervalues_X(k1)
                                tmpeCell.Union.DblMbr.XMax = Ordervalues_X(k1 + 1)

                                tmplistCells.Add(tmpeCell)
                            Next
                            istru = True
                        End If
                    Next
                    If istru Then Exit For
                Else
                    Continue For
                End If
            Next
        Next
        ' The same split is done vertically. Y runs descending, so the grid line matching the
        ' bottom edge has the larger index, and each piece spans from Ordervalues_Y(k1) at the top
        ' to Ordervalues_Y(k1 + 1) at the bottom.
        Dim newCells As List(Of Cell) = New List(Of Cell)
        For i As Integer = 0 To tmplistCells.Count - 1
            Dim cell As Cell = tmplistCells(i)
            For j As Integer = 0 To Ordervalues_Y.Length - 1
                If Math.Abs(cell.Union.DblMbr.YMin - Ordervalues_Y(j)) < yc Then
                    Dim istru As Boolean = False
                    For k As Integer = j - 1 To 0 Step -1
                        If Math.Abs(cell.Union.DblMbr.YMax - Ordervalues_Y(k)) < yc Then
                            For k1 As Integer = k To j - 1
                                Dim tmpeCell As New Cell
                                tmpeCell.Text = cell.Text
                                tmpeCell.tObjs = cell.tObjs
                                tmpeCell.Union = New UnionBlock
                                tmpeCell.Union.DblMbr.XMax = cell.Union.DblMbr.XMax
                                tmpeCell.Union.DblMbr.XMin = cell.Union.DblMbr.XMin
                                tmpeCell.Union.DblMbr.YMin = Ordervalues_Y(k1 + 1)
                                tmpeCell.Union.DblMbr.YMax = Ordervalues_Y(k1)

                                newCells.Add(tmpeCell)
                            Next
                            istru = True
                        End If
                    Next
                    If istru Then Exit For
                Else
                    Continue For
                End If
            Next
        Next
        listCells = newCells
        ' ColumnIndex is the 1-based index of the grid line matching the right edge. The leftmost
        ' line is never a right edge, so columns start at 2: with grid [0,100,200], a piece
        ' spanning 0 to 100 gets column 2. RowIndex uses the top edge in the descending Y grid, so
        ' the top row is 1.
        For i As Integer = 0 To listCells.Count - 1
            Dim cell As Cell = listCells(i)
            For j As Integer = 0 To Ordervalues_X.Length - 1
                If Math.Abs(cell.Union.DblMbr.XMax - Ordervalues_X(j)) < xc Then
                    cell.ColumnIndex = j + 1
                    Exit For
                End If
            Next

            For j As Integer = 0 To Ordervalues_Y.Length - 1
                If Math.Abs(cell.Union.DblMbr.YMax - Ordervalues_Y(j)) < yc Then
                    cell.RowIndex = j + 1
                    Exit For
                End If
            Next
        Next
        ' The transpose keeps the same bases: column 2 becomes row 1 and row 1 becomes column 2,
        ' so a cell at row 3, column 5 moves to row 4, column 4.
        If rbHTableCheck = True Then
            For Each cell As Cell In listCells
                Dim x As Integer = cell.RowIndex
                cell.RowIndex = cell.ColumnIndex - 1
                cell.ColumnIndex = x + 1
            Next
        End If

        refreshListCells(tableType, listCells)
        Xtable = New Collection
        ' Rows are added in the order they first appear in listCells. A second cell at an occupied
        ' row and column is discarded, so the first one wins.
        For i As Integer = 0 To listCells.Count - 1
            Dim cell As Cell = listCells(i)
            Dim rowCells As Collection = Nothing
            If Xtable.Contains(cell.RowIndex.ToString()) Then
                rowCells = Xtable(cell.RowIndex.ToString())
            Else
                rowCells = New Collection
                Xtable.Add(rowCells, cell.RowIndex.ToString())
            End If
            If rowCells.Contains(cell.ColumnIndex.ToString()) = False Then
                rowCells.Add(cell, cell.ColumnIndex.ToString())
            Else
                Continue For
            End If
        Next
        ' XMaxColumnCount is the number of cells in the first inserted row, not the maximum over
        ' all rows. After padding this is usually the full width.
        If Xtable.Count > 0 Then
            Dim aCollection As Collection = Xtable(1)
            XMaxColumnCount = aCollection.Count
        End If
    End Sub


    ''' <summary>
    ''' Builds one group per header. Each group holds KeyValuePair(keyword, header) entries, one per
    ''' comma-separated keyword in the aligned RegularColumnValues entry. ColumnHeaders must be at
    ''' least as long as RegularColumnValues. Groups keep the array order, and that order decides
    ''' which header wins when a keyword appears under several headers.
    ''' </summary>
    Public Shared Sub InitData1(ByVal RegularColumnValues() As String, ByVal ColumnHeaders() As String, ByRef Collist As List(Of Collection))
        For i As Integer = 0 To RegularColumnValues.Length - 1
            Dim itemc As New Collection
            Dim str As String = RegularColumnValues(i)
            Dim strarr As String() = str.Split(",")
            For j As Integer = 0 To strarr.Length - 1
                itemc.Add(New KeyValuePair(Of String, String)(strarr(j), ColumnHeaders(i)))
            Next
            Collist.Add(itemc)
        Next
    End Sub


    ''' <summary>
    ''' Instance variant of the header match that works column by column. In each column, the first
    ''' row whose space-stripped text is a keyword assigns that column's header, and later rows in
    ''' the same column are ignored. Text is not lowercased and its punctuation is not converted.
    ''' Collection key lookups are case-insensitive, though.
    ''' </summary>
    Private Sub GetHeaderColumn(ByVal RegularColumnValues() As String, ByVal ColumnHeaders() As String, ByVal grd As DataGridView, ByRef HeaderCol As Collection)

        Dim Collist As List(Of Collection) = New List(Of Collection)()
        InitData(RegularColumnValues, ColumnHeaders, Collist)

        For j As Integer = 2 To grd.ColumnCount - 1
            For i As Integer = 0 To grd.RowCount - 1
                If grd.Rows(i).Cells(j).Value Is Nothing Then
                    Continue For
                Else
                    Dim str As String = grd.Rows(i).Cells(j).Value.ToString() '去掉空格
                    str = str.Replace(" ", "") '去掉空格
                    For Each col As Collection In Collist
                        If col.Contains(str) Then
                            If Not HeaderCol.Contains(j.ToString()) Then
                                HeaderCol.Add(col(str), j.ToString())
                                Exit For
                            End If
                        End If
                    Next

                End If

            Next
        Next


    End Sub


    ''' <summary>
    ''' Like InitData1, but each group is a Collection keyed by keyword with the header as the
    ''' value. A keyword repeated within one header's list makes Collection.Add throw.
    ''' </summary>
    Private Sub InitData(ByVal RegularColumnValues() As String, ByVal ColumnHeaders() As String, ByRef Collist As List(Of Collection))
        For i As Integer = 0 To RegularColumnValues.Length - 1
            Dim itemc As New Collection
            Dim str As String = RegularColumnValues(i)
            Dim strarr As String() = str.Split(",")
            For j As Integer = 0 To strarr.Length - 1
                itemc.Add(ColumnHeaders(i), strarr(j))
            Next
            Collist.Add(itemc)
        Next

    End Sub
    ''' <summary>
    ''' Pulls a span number out of a beam string and removes the marked segment from beamStr through
    ''' ByRef. Example: "L1::span 3.5;;200x500" returns "3.5" and leaves "L1200x500". Nothing, an
    ''' empty string, strings without the markers, or a segment with no digits all return "0" and
    ''' leave beamStr unchanged.
    ''' </summary>
    Public Shared Function MatchSpanStr(ByRef beamStr As String) As String
        If beamStr Is Nothing OrElse beamStr = "" Then
            Return "0"
        ElseIf beamStr.Contains(":") AndAlso beamStr.Contains(";") Then
            ' The test above only needs a single ":" and ";", but this pattern needs "::" and
            ' ";;". When they are absent, the match value is empty, the number search finds
            ' nothing, and the result is "0". The pattern is greedy, so it runs from the first
            ' "::" to the last ";;", and the first number inside that stretch is used.
            Dim spanmatch As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(beamStr, "::(.+);;")
            Dim spanmatch1 As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(spanmatch.Value, "[0-9]+(\.[0-9]+)?")
            If spanmatch1.Value = "" Then
                Return "0"
            Else
                beamStr = beamStr.Replace(spanmatch.Value, "")
                Return spanmatch1.Value
            End If
        ElseIf beamStr.Contains("：") AndAlso beamStr.Contains("；") Then
            ' The full-width branch uses single "：" and "；" markers, with the same greedy
            ' behaviour and the same first-number rule.
            Dim spanmatch As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(beamStr, "：(.+)；")
            Dim spanmatch1 As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(spanmatch.Value, "[0-9]+(\.[0-9]+)?")
            If spanmatch1.Value = "" Then
                Return "0"
            Else
                beamStr = beamStr.Replace(spanmatch.Value, "")
                Return spanmatch1.Value
            End If
        Else
            Return "0"
        End If

    End Function
    ''' <summary>
    ''' Builds rebar for a rectangular column. The code from GetGjType must be 7 or less and must be
    ''' a key in dicType; it is replaced by the mapped value, and otherwise the symbol's ColumnRebar
    ''' is left unchanged. A non-empty Alllbars takes the path where every side has the same bar
    ''' count; otherwise corner, Blbars and Hlbars values are read separately. CreatZj returns the
    ''' per-side counts that CreatGj needs to compute bar ids.
    ''' </summary>
    Public Shared Sub CreateRectRebar(ByVal pole As PoleSymbol, ByVal dicType As Dictionary(Of Integer, Integer), ByRef XSymbleRectColunm As XSymbleColunmRect)
        Dim hGj As Integer = 0
        Dim zGj As Integer = 0
        Dim gjType As Integer = GetGjType(pole.StirrupType, hGj, zGj)
        If gjType > 7 Then Return
        If dicType.ContainsKey(gjType) Then
            gjType = dicType(gjType)
        Else
            Return
        End If
        Dim newColumnRebar As New ColumnRebar
        newColumnRebar.pName = XSymbleRectColunm.Name
        newColumnRebar.pFloor = XSymbleRectColunm.FloorId
        newColumnRebar.pRebarManage.ListLongitudinalRebar.Clear()
        newColumnRebar.pRebarManage.ListHoopingRebar.Clear()
        ' VB treats Nothing as equal to an empty string, so a Nothing Alllbars also takes the
        ' per-side path.
        If pole.Alllbars <> "" Then
            Dim zjCount As Double = 0
            CreatZj(pole.Alllbars, zjCount, newColumnRebar)
            CreatGj(pole.Stirrup, zjCount, hGj, zGj, newColumnRebar, gjType)
        Else
            Dim zjCountBj As Integer = 0
            Dim zjCountHj As Integer = 0
            CreatZj(pole, zjCountBj, zjCountHj, newColumnRebar)
            CreatGj(pole.Stirrup, zjCountBj, zjCountHj, hGj, zGj, newColumnRebar, gjType)
        End If

        newColumnRebar.pRebarManage.EncryptionArea = pole.EncryptionArea
        XSymbleRectColunm.ColumnRebar = newColumnRebar
    End Sub
    ''' <summary>
    ''' Creates the four corner bars plus evenly spaced bars on each side from a single count. Ids
    ''' are numbered from the list's current count, so on the fresh list from CreateRectRebar the
    ''' corner of side i has id (bjCount + 1) × (i − 1) + 1. If GetInfo returns Nothing, no bars are
    ''' added and bjCount keeps the caller's value.
    ''' </summary>
    Public Shared Sub CreatZj(ByVal alllbars As String, ByRef bjCount As Double, ByRef newColumnRebar As ColumnRebar)
        Dim zjCount As Integer = 0
        Dim info As String = GetInfo(alllbars, zjCount)
        If info Is Nothing Then Return
        ' The bars beyond the four corners are shared evenly across the four sides. An Alllbars
        ' starting with 12 gives 2 per side. 14 gives 2.5, and the Double loop then runs for j = 1
        ' and 2 with spacing 1/3.5. Counts below 4 give a negative value, and then no side bars
        ' are added.
        bjCount = (zjCount - 4) / 4
        For i As Integer = 1 To 4
            Dim zjr As New LongitudinalRebar
            zjr.id = newColumnRebar.pRebarManage.ListLongitudinalRebar.Count + 1
            zjr.info = info
            zjr.isjj = 1
            zjr.ratio = 0
            zjr.isEdit = 1
            zjr.linexh = i
            ' A corner bar's dfb is 0 on sides 1 and 4 and 1 on sides 2 and 3. Side bars take
            ' j/(bjCount + 1), for example 1/3 and 2/3 when there are 2 per side.
            If i = 1 Or i = 4 Then
                zjr.dfb = 0
            Else
                zjr.dfb = 1
            End If
            newColumnRebar.pRebarManage.ListLongitudinalRebar.Add(zjr)
            If bjCount > 0 Then
                Dim bjtimes As Double = 1 / (bjCount + 1)
                For j As Double = 1 To bjCount
                    Dim zjr1 As New LongitudinalRebar
                    zjr1.id = newColumnRebar.pRebarManage.ListLongitudinalRebar.Count + 1
                    zjr1.info = info
                    zjr1.isjj = 0
                    zjr1.ratio = 0
                    zjr1.isEdit = 1
                    zjr1.linexh = i
                    zjr1.dfb = j * bjtimes
                    newColumnRebar.pRebarManage.ListLongitudinalRebar.Add(zjr1)
                Next

            End If
        Next
    End Sub
    ''' <summary>
    ''' Per-side variant: Cornerbar supplies the corner info (its count is ignored), sides 1 and 2
    ''' use the Blbars count and info, and sides 3 and 4 use Hlbars. The counts are returned ByRef.
    ''' When a value is empty or Nothing, GetInfo leaves its count at the caller's value, 0 from
    ''' CreateRectRebar, so that side gets no intermediate bars.
    ''' </summary>
    Public Shared Sub CreatZj(ByVal pole As PoleSymbol, ByRef zjCountBj As Integer, ByRef zjCountHj As Integer, ByRef newColumnRebar As ColumnRebar)
        Dim zjCount As Integer = 0
        Dim corBarInfo As String = GetInfo(pole.Cornerbar, zjCount)
        Dim bjInfo As String = GetInfo(pole.Blbars, zjCountBj)
        Dim hjInfo As String = GetInfo(pole.Hlbars, zjCountHj)

        For i As Integer = 1 To 4
            Dim zjr As New LongitudinalRebar
            zjr.id = newColumnRebar.pRebarManage.ListLongitudinalRebar.Count + 1
            zjr.info = corBarInfo
            zjr.isjj = 1
            zjr.ratio = 0
            zjr.isEdit = 1
            zjr.linexh = i
            If i = 1 Or i = 4 Then
                zjr.dfb = 0
            Else
                zjr.dfb = 1
            End If
            newColumnRebar.pRebarManage.ListLongitudinalRebar.Add(zjr)
            If i = 1 Or i = 2 Then
                If zjCountBj > 0 Then
                    Dim bjtimes As Double = 1 / (zjCountBj + 1)
                    For j As Integer = 1 To zjCountBj
                        Dim zjr1 As New LongitudinalRebar
                        zjr1.id = newColumnRebar.pRebarManage.ListLongitudinalRebar.Count + 1
                        zjr1.info = bjInfo
                        zjr1.isjj = 0
                        zjr1.ratio = 0
                        zjr1.isEdit = 1
                        zjr1.linexh = i
                        zjr1.dfb = j * bjtimes
                        newColumnRebar.pRebarManage.ListLongitudinalRebar.Add(zjr1)
                    Next
                End If
            Else
                If zjCountHj > 0 Then
                    Dim hjtimes As Double = 1 / (zjCountHj + 1)
                    For j As Integer = 1 To zjCountHj
                        Dim zjr1 As New LongitudinalRebar
                        zjr1.id = newColumnRebar.pRebarManage.ListLongitudinalRebar.Count + 1
                        zjr1.info = hjInfo
                        zjr1.isjj = 0
                        zjr1.ratio = 0
                        zjr1.isEdit = 1
                        zjr1.linexh = i
                        zjr1.dfb = j * hjtimes
                        newColumnRebar.pRebarManage.ListLongitudinalRebar.Add(zjr1)
                    Next
                End If
            End If

        Next
    End Sub
    ''' <summary>
    ''' Adds hooping for the equal-count layout. The first entry always joins the four corner bars.
    ''' gjType 2 stops there. Types 1 and 5 add layouts from listSideType under hGj, and under zGj
    ''' with ids shifted by (bjCount + 1) × 2. Types 3, 4 and 5 add a fixed extra entry for counts
    ''' up to 5. Any other type gets only the outer entry.
    ''' </summary>
    Public Shared Sub CreatGj(ByVal stirrup As String, ByVal bjCount As Double, ByVal hGj As Integer, ByVal zGj As Integer, ByRef newColumnRebar As ColumnRebar, ByVal gjType As Integer)
        Dim gjr As New HoopingRebar
        gjr.isEdit = 1
        gjr.info = stirrup
        ' With CreatZj's numbering, the corners are ids 1, b + 2, 2(b + 1) + 1 and 3(b + 1) + 1,
        ' and the loop closes back at 1. For bjCount 2 the string is "1,10,4,7,1,", which matches
        ' corners at 1, 4, 7 and 10.
        gjr.cjxy = 1 & "," & ((bjCount + 1) * 3 + 1) & "," & (bjCount + 1 + 1) & "," & ((bjCount + 1) * 2 + 1) & "," & 1 & ","
        newColumnRebar.pRebarManage.ListHoopingRebar.Add(gjr)
        If gjType = 2 Then Return
        If gjType = 1 OrElse gjType = 5 Then
            If projDBManage.listSideType.ContainsKey(hGj) Then
                Dim listSidyeTypes As List(Of SideType) = projDBManage.listSideType(hGj)
                For Each sdt As SideType In listSidyeTypes
                    ' The match is a string comparison with CStr(bjCount), so a fractional count
                    ' such as 2.5 only matches an entry stored as "2.5".
                    If sdt.LongitudinalRebarCount = CStr(bjCount) Then
                        For Each s As String In sdt.listHoopingRebar
                            Dim tmpGRebar As New HoopingRebar
                            tmpGRebar.isEdit = 1
                            tmpGRebar.info = stirrup
                            tmpGRebar.cjxy = s
                            newColumnRebar.pRebarManage.ListHoopingRebar.Add(tmpGRebar)
                        Next
                    End If
                Next
            End If
            If projDBManage.listSideType.ContainsKey(zGj) Then
                ' The zGj layouts are shifted past sides 1 and 2. For bjCount 2 the offset is 6,
                ' so "2,3," becomes "8,9,". The Double is converted when GetHcjxy receives it as
                ' an Integer.
                Dim dfg As Double = (bjCount + 1) * 2
                Dim listSidyeTypes As List(Of SideType) = projDBManage.listSideType(zGj)
                For Each sdt As SideType In listSidyeTypes
                    If sdt.LongitudinalRebarCount = CStr(bjCount) Then
                        For Each s As String In sdt.listHoopingRebar
                            Dim tmpGRebar As New HoopingRebar
                            tmpGRebar.isEdit = 1
                            tmpGRebar.info = stirrup
                            tmpGRebar.cjxy = GetHcjxy(s, dfg)
                            newColumnRebar.pRebarManage.ListHoopingRebar.Add(tmpGRebar)
                        Next

                    End If
                Next
            End If
            If gjType = 5 Then

                ' The entry is added for any count of 5 or below. For 0, for negative counts or
                ' for fractional counts no branch sets cjxy, so the entry keeps whatever default
                ' HoopingRebar gives it.
                If bjCount <= 5 Then
                    Dim tmpGRebar As New HoopingRebar
                    tmpGRebar.isEdit = 1
                    tmpGRebar.info = stirrup
                    If bjCount = 1 Then
                        tmpGRebar.cjxy = "1,2,"
                    ElseIf bjCount = 2 Then
                        tmpGRebar.cjxy = "1,2,"
                    ElseIf bjCount = 3 Then
                        tmpGRebar.cjxy = "1,2,3,"
                    ElseIf bjCount = 4 Then
                        tmpGRebar.cjxy = "1,2,3,"
                    ElseIf bjCount = 5 Then
                        tmpGRebar.cjxy = "1,2,4,"
                    End If
                    newColumnRebar.pRebarManage.ListHoopingRebar.Add(tmpGRebar)
                End If
            End If
        ElseIf gjType = 3 Then
            ' Type 3 uses its own fixed id lists per count; the same "5 or below" rule and the
            ' same unset-cjxy case as for type 5 apply.
            If bjCount <= 5 Then
                Dim tmpGRebar As New HoopingRebar
                tmpGRebar.isEdit = 1
                tmpGRebar.info = stirrup
                If bjCount = 1 Then
                    tmpGRebar.cjxy = "1,2,4,"
                ElseIf bjCount = 2 Then
                    tmpGRebar.cjxy = "1,2,4,5,"
                ElseIf bjCount = 3 Then
                    tmpGRebar.cjxy = "1,2,3,4,5,"
                ElseIf bjCount = 4 Then
                    tmpGRebar.cjxy = "1,2,3,4,5,6,"
                ElseIf bjCount = 5 Then
                    tmpGRebar.cjxy = "1,2,3,4,6,7,"
                End If
                newColumnRebar.pRebarManage.ListHoopingRebar.Add(tmpGRebar)
            End If
        ElseIf gjType = 4 Then
            If bjCount <= 5 Then
                Dim tmpGRebar As New HoopingRebar
                tmpGRebar.isEdit = 1
                tmpGRebar.info = stirrup
                If bjCount = 1 Then
                    tmpGRebar.cjxy = "1,2,"
                ElseIf bjCount = 2 Then
                    tmpGRebar.cjxy = "1,2,"
                ElseIf bjCount = 3 Then
                    tmpGRebar.cjxy = "1,2,3,"
                ElseIf bjCount = 4 Then
                    tmpGRebar.cjxy = "1,2,3,"
                ElseIf bjCount = 5 Then
                    tmpGRebar.cjxy = "1,2,4,"
                End If
                newColumnRebar.pRebarManage.ListHoopingRebar.Add(tmpGRebar)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Per-side variant of CreatGj, used with the counts from the Blbars/Hlbars path. hGj layouts
    ''' must match zjCountBj and zGj layouts must match zjCountHj. The fixed extras for types 3, 4
    ''' and 5 are added only when both counts are equal and at most 5.
    ''' </summary>
    Public Shared Sub CreatGj(ByVal stirrup As String, ByVal zjCountBj As Integer, ByVal zjCountHj As Integer, ByVal hGj As Integer, ByVal zGj As Integer, ByRef newColumnRebar As ColumnRebar, ByVal gjType As Integer)
        Dim gjr As New HoopingRebar
        gjr.isEdit = 1
        gjr.info = stirrup
        ' The corner ids follow CreatZj(pole): 1, Bj + 2, 2(Bj + 1) + 1 and 2(Bj + 1) + Hj + 2.
        ' For Bj 2 and Hj 3 the result is "1,11,4,7,1,", since side 3 holds ids 7 to 10 and side 4
        ' starts at 11.
        gjr.cjxy = 1 & "," & ((zjCountBj + 1) * 2 + (zjCountHj + 1) + 1) & "," & (zjCountBj + 1 + 1) & "," & ((zjCountBj + 1) * 2 + 1) & "," & 1 & ","
        newColumnRebar.pRebarManage.ListHoopingRebar.Add(gjr)
        If gjType = 2 Then Return
        If gjType = 1 OrElse gjType = 5 Then
            If projDBManage.listSideType.ContainsKey(hGj) Then
                Dim listSidyeTypes As List(Of SideType) = projDBManage.listSideType(hGj)
                For Each sdt As SideType In listSidyeTypes
                    If sdt.LongitudinalRebarCount = CStr(zjCountBj) Then
                        For Each s As String In sdt.listHoopingRebar
                            Dim tmpGRebar As New HoopingRebar
                            tmpGRebar.isEdit = 1
                            tmpGRebar.info = stirrup
                            tmpGRebar.cjxy = s
                            newColumnRebar.pRebarManage.ListHoopingRebar.Add(tmpGRebar)
                        Next
                    End If
                Next
            End If
            If projDBManage.listSideType.ContainsKey(zGj) Then
                Dim dfg As Integer = (zjCountBj + 1) * 2
                Dim listSidyeTypes As List(Of SideType) = projDBManage.listSideType(zGj)
                For Each sdt As SideType In listSidyeTypes
                    If sdt.LongitudinalRebarCount = CStr(zjCountHj) Then
                        For Each s As String In sdt.listHoopingRebar
                            Dim tmpGRebar As New HoopingRebar
                            tmpGRebar.isEdit = 1
                            tmpGRebar.info = stirrup
                            tmpGRebar.cjxy = GetHcjxy(s, dfg)
                            newColumnRebar.pRebarManage.ListHoopingRebar.Add(tmpGRebar)
                        Next

                    End If
                Next
            End If
            If gjType = 5 Then

                If zjCountBj = zjCountHj AndAlso zjCountBj <= 5 Then
                    Dim tmpGRebar As New HoopingRebar
                    tmpGRebar.isEdit = 1
                    tmpGRebar.info = stirrup
                    If zjCountBj = 1 Then
                        tmpGRebar.cjxy = "1,2,"
                    ElseIf zjCountBj = 2 Then
                        tmpGRebar.cjxy = "1,2,"
                    ElseIf zjCountBj = 3 Then
                        tmpGRebar.cjxy = "1,2,3,"
                    ElseIf zjCountBj = 4 Then
                        tmpGRebar.cjxy = "1,2,3,"
                    ElseIf zjCountBj = 5 Then
                        tmpGRebar.cjxy = "1,2,4,"
                    End If
                    newColumnRebar.pRebarManage.ListHoopingRebar.Add(tmpGRebar)
                End If
            End If
        ElseIf gjType = 3 Then
            If zjCountBj = zjCountHj AndAlso zjCountBj <= 5 Then
                Dim tmpGRebar As New HoopingRebar
                tmpGRebar.isEdit = 1
                tmpGRebar.info = stirrup
                If zjCountBj = 1 Then
                    tmpGRebar.cjxy = "1,2,4,"
                ElseIf zjCountBj = 2 Then
                    tmpGRebar.cjxy = "1,2,4,5,"
                ElseIf zjCountBj = 3 Then
                    tmpGRebar.cjxy = "1,2,3,4,5,"
                ElseIf zjCountBj = 4 Then
                    tmpGRebar.cjxy = "1,2,3,4,5,6,"
                ElseIf zjCountBj = 5 Then
                    tmpGRebar.cjxy = "1,2,3,4,6,7,"
                End If
                newColumnRebar.pRebarManage.ListHoopingRebar.Add(tmpGRebar)
            End If
        ElseIf gjType = 4 Then
            If zjCountBj = zjCountHj AndAlso zjCountBj <= 5 Then
                Dim tmpGRebar As New HoopingRebar
                tmpGRebar.isEdit = 1
                tmpGRebar.info = stirrup
                If zjCountBj = 1 Then
                    tmpGRebar.cjxy = "1,2,"
                ElseIf zjCountBj = 2 Then
                    tmpGRebar.cjxy = "1,2,"
                ElseIf zjCountBj = 3 Then
                    tmpGRebar.cjxy = "1,2,3,"
                ElseIf zjCountBj = 4 Then
                    tmpGRebar.cjxy = "1,2,3,"
                ElseIf zjCountBj = 5 Then
                    tmpGRebar.cjxy = "1,2,4,"
                End If
                newColumnRebar.pRebarManage.ListHoopingRebar.Add(tmpGRebar)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds baseCount to every non-empty comma-separated item and keeps the trailing comma, so
    ''' "2,3," with 6 becomes "8,9,". Empty pieces, including the one after a trailing comma, are
    ''' dropped. A non-numeric item makes CInt throw.
    ''' </summary>
    Private Shared Function GetHcjxy(ByVal pCjxy As String, ByVal baseCount As Integer) As String
        Dim strs As String() = pCjxy.Split(",")
        Dim str As String = ""
        For i As Integer = 0 To strs.Length - 1
            If strs(i) = "" Then
                Continue For
            Else
                str = str & (CInt(strs(i)) + baseCount) & ","
            End If
        Next
        Return str
    End Function
    ''' <summary>
    ''' Builds rebar for a circular column with the same GetGjType and dicType gate as
    ''' CreateRectRebar. Mapped type 6 gives evenly spaced bars on one line and a single ring. Type
    ''' 7 adds layouts from listCircleHoopingRebar. Any other mapped type assigns a ColumnRebar with
    ''' empty bar lists. If Alllbars yields no info, the method returns before assigning anything.
    ''' </summary>
    Public Shared Sub CreateCircleRebar(ByVal pole As PoleSymbol, ByVal dicType As Dictionary(Of Integer, Integer), ByRef XSymbleCircleColunm As XSymbleColunmCircle)

        Dim hGj As Integer = 0
        Dim zGj As Integer = 0
        Dim gjType As Integer = GetGjType(pole.StirrupType, hGj, zGj)
        If gjType > 7 Then Return
        If dicType.ContainsKey(gjType) Then
            gjType = dicType(gjType)
        Else
            Return
        End If
        Dim newColumnRebar As New ColumnRebar
        newColumnRebar.pName = XSymbleCircleColunm.Name
        newColumnRebar.pFloor = XSymbleCircleColunm.FloorId
        newColumnRebar.pRebarManage.ListLongitudinalRebar.Clear()
        newColumnRebar.pRebarManage.ListHoopingRebar.Clear()

        If gjType = 6 Then
            Dim zjCount As Integer = 0
            Dim info As String = GetInfo(pole.Alllbars, zjCount)
            If info Is Nothing Then Return
            For i As Integer = 0 To zjCount - 1
                Dim zjr As New LongitudinalRebar
                zjr.id = i + 1
                zjr.info = info
                zjr.isjj = 1
                zjr.ratio = 1
                zjr.isEdit = 1
                zjr.linexh = 1
                ' Bars are spread over the full circle starting at 0: 8 bars give dfb 0, 0.125, …,
                ' 0.875, never 1.
                zjr.dfb = (1 / zjCount) * i
                newColumnRebar.pRebarManage.ListLongitudinalRebar.Add(zjr)
            Next
            Dim gjr As New HoopingRebar
            gjr.isEdit = 1
            gjr.info = pole.Stirrup
            gjr.cjxy = 1 & ","
            newColumnRebar.pRebarManage.ListHoopingRebar.Add(gjr)
        ElseIf gjType = 7 Then
            Dim zjCount As Integer = 0
            Dim info As String = GetInfo(pole.Alllbars, zjCount)
            If info Is Nothing Then Return
            For i As Integer = 0 To zjCount - 1
                Dim zjr As New LongitudinalRebar
                zjr.id = i + 1
                zjr.info = info
                zjr.isjj = 1
                zjr.ratio = 1
                zjr.isEdit = 1
                zjr.linexh = 1
                zjr.dfb = (1 / zjCount) * i
                newColumnRebar.pRebarManage.ListLongitudinalRebar.Add(zjr)
            Next
            Dim gjr As New HoopingRebar
            gjr.isEdit = 1
            gjr.info = pole.Stirrup
            gjr.cjxy = 1 & ","
            newColumnRebar.pRebarManage.ListHoopingRebar.Add(gjr)
            ' Layouts are chosen by half the bar count, so 8 bars look for a
            ' LongitudinalRebarCount of 4. An odd count gives a fractional value such as 3.5.
            Dim baseCount As Double = zjCount / 2
            If projDBManage.listSideType.ContainsKey(hGj) Then
                Dim listSidyeTypes As List(Of SideType) = projDBManage.listSideType(hGj)
                For Each sdt As SideType In listSidyeTypes
                    If sdt.LongitudinalRebarCount = baseCount Then
                        For Each s As String In sdt.listCircleHoopingRebar
                            Dim tmpGRebar As New HoopingRebar
                            tmpGRebar.isEdit = 1
                            tmpGRebar.info = pole.Stirrup
                            tmpGRebar.cjxy = s
                            newColumnRebar.pRebarManage.ListHoopingRebar.Add(tmpGRebar)
                        Next
                    End If
                Next
            End If
        End If
        newColumnRebar.pRebarManage.EncryptionArea = pole.EncryptionArea
        XSymbleCircleColunm.ColumnRebar = newColumnRebar
    End Sub
    ''' <summary>
    ''' Returns the numeric code of a StirrupType string and fills hGj and zGj from it. The text
    ''' inside the parentheses goes to hGj and the text after them to zGj. No parentheses, an empty
    ''' string or Nothing give 0. With nothing before "(" the code is 1; with a prefix, the code is
    ''' the first character if it is a digit, otherwise 1. Example: "(4)3" gives 1 with hGj 4 and
    ''' zGj 3; "3(4)4" gives 3.
    ''' </summary>
    Public Shared Function GetGjType(ByVal stirrupType As String, ByRef hGj As Integer, ByRef zGj As Integer) As Integer
        If stirrupType Is Nothing OrElse stirrupType = "" Then
            Return 0
        Else
            ' The greedy groups take everything up to the last ")" as a and the rest of the string
            ' as b. The matched text then runs to the end, so only the prefix before the first "("
            ' remains after Replace.
            Dim match As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(stirrupType, "\((?<a>.*)\)(?<b>.*)")
            If match.Success Then
                hGj = match.Groups("a").Value
                zGj = match.Groups("b").Value
                Dim temps As String = stirrupType
                temps = temps.Replace(match.Value, "")
                If temps = "" Then
                    Return 1
                Else
                    ' Only one character is read, so a prefix such as "12" gives 1, not 12.
                    If IsNumeric(stirrupType.First) Then
                        Dim stes As String = stirrupType.First
                        Return CInt(stes)
                    Else
                        Return 1
                    End If
                End If
            Else
                Return 0
            End If
        End If
    End Function
    ''' <summary>
    ''' Splits a bar string into a leading count, returned through zjCount, and the remaining text,
    ''' which is the return value. Example: "12ab" sets zjCount to 12 and returns "ab". Nothing or
    ''' an empty string returns Nothing and leaves zjCount alone.
    ''' </summary>
    Public Shared Function GetInfo(ByVal zjName As String, ByRef zjCount As Integer) As String
        If zjName Is Nothing Then Return Nothing
        If zjName = "" Then Return Nothing
        Dim tcs As Char() = zjName.ToCharArray()
        Dim index As Integer = 0
        For i As Integer = 0 To tcs.Count - 1
            If IsNumeric(tcs(i)) = False Then
                index = i
                Exit For
            End If
        Next
        Dim countStr As String = ""
        ' index stays 0 both when the first character is not a digit and when every character is a
        ' digit. In the first case countStr is not numeric, zjCount is unchanged and the whole
        ' string is returned. For an all-digit "12", zjCount becomes 1 and "12" is returned.
        If index = 0 Then
            countStr = countStr & tcs(0)
        Else
            For i As Integer = 0 To index - 1
                countStr = countStr & tcs(i)
            Next
        End If
        If IsNumeric(countStr) Then zjCount = CInt(countStr)
        Dim diamStr As String = ""
        For i As Integer = index To tcs.Count - 1
            diamStr = diamStr & tcs(i)
        Next
        Return diamStr
    End Function
    ''' <summary>
    ''' Maps a name to a value from mcdCol by testing the three keywords in order, so a name that
    ''' contains two of them uses the earlier test. Nothing or no match returns an empty string, and
    ''' mcdCol must hold each keyword as a key or the lookup throws.
    ''' </summary>
    Private Function GetMCDTypes(ByVal mcdName As String, ByVal mcdCol As Collection) As String
        If mcdName Is Nothing Then
            Return ""
        ElseIf mcdName.Contains("梯板") Then
            Return mcdCol("梯板").ToString()
        ElseIf mcdName.Contains("平板") Then
            Return mcdCol("平板").ToString()
        ElseIf mcdName.Contains("孔板") Then
            Return mcdCol("孔板").ToString()
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Same keyword-in-order lookup for girder names across four keywords; GirderCol must contain
    ''' each key that can be matched.
    ''' </summary>
    Private Function GetGirderTypes(ByVal GirderName As String, ByVal GirderCol As Collection) As String
        If GirderName Is Nothing Then
            Return ""
        ElseIf GirderName.Contains("主梁") Then
            Return GirderCol("主梁").ToString()
        ElseIf GirderName.Contains("连梁") Then
            Return GirderCol("连梁").ToString()
        ElseIf GirderName.Contains("次梁") Then
            Return GirderCol("次梁").ToString()
        ElseIf GirderName.Contains("框梁") Then
            Return GirderCol("框梁").ToString()
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Same keyword-in-order lookup for pole names across three keywords; PoleCol must contain each
    ''' key that can be matched.
    ''' </summary>
    Private Function GetPoleTypes(ByVal PoleName As String, ByVal PoleCol As Collection) As String
        If PoleName Is Nothing Then
            Return ""
        ElseIf PoleName.Contains("壁柱") Then
            Return PoleCol("壁柱").ToString()
        ElseIf PoleName.Contains("柱墩") Then
            Return PoleCol("柱墩").ToString()
        ElseIf PoleName.Contains("构造柱") Then
            Return PoleCol("构造柱").ToString()
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Moves a text's insertion point to the point GetOriginPtByMbr derives from the text's rotated
    ''' box. The box starts at (X, Y), runs MBR.XMax along Angle and MBR.YMax along Angle + 90, and
    ''' vs(4) repeats vs(0) to close the outline. If ConstructGraphy returns Nothing, the text keeps
    ''' its position.
    ''' </summary>
    Public Shared Sub ChangeTextPtToCenter(ByRef comtext As TextObjectBlock)
        Dim xVect As Double = comtext.MBR.XMax
        Dim yVect As Double = comtext.MBR.YMax
        Dim vs(4) As PointDouble
        vs(0) = New PointDouble(comtext.X, comtext.Y)
        vs(1) = GetExtendPt(vs(0), comtext.Angle, xVect)
        vs(2) = GetExtendPt(vs(1), comtext.Angle + 90, yVect)
        vs(3) = GetExtendPt(vs(0), comtext.Angle + 90, yVect)
        vs(4) = vs(0)
        Dim txtMBR As GraphicsBlock = LayerObjectClass.ConstructGraphy(vs)
        If txtMBR Is Nothing Then Return
        Dim newPoint As PointDouble = GetOriginPtByMbr(txtMBR.DblMbr)
        comtext.X = newPoint.X
        comtext.Y = newPoint.Y
    End Sub
    ''' <summary>
    ''' Ascending comparer for integers: returns 1, −1 or 0.
    ''' </summary>
    Public Class SortRowNum
        Implements IComparer(Of Integer)
        Public Function Compare(x As Integer, y As Integer) As Integer Implements IComparer(Of Integer).Compare
            If x > y Then
                Return 1
            ElseIf x < y Then
                Return -1
            Else
                Return 0
            End If
        End Function
    End Class
    ''' <summary>
    ''' Orders row lists by their first cell's RowIndex, so every list passed in must hold at least
    ''' one cell; the grouping in refreshListCells guarantees this.
    ''' </summary>
    Public Class SortRow
        Implements IComparer(Of List(Of Cell))
        Public Function Compare(x As List(Of Cell), y As List(Of Cell)) As Integer Implements IComparer(Of List(Of Cell)).Compare
            If x(0).RowIndex > y(0).RowIndex Then
                Return 1
            ElseIf x(0).RowIndex < y(0).RowIndex Then
                Return -1
            Else
                Return 0
            End If
        End Function
    End Class
    ''' <summary>
    ''' Orders cells by ascending ColumnIndex. List.Sort is not stable, so cells sharing a
    ''' ColumnIndex may come out in any order, and DoTable then keeps whichever of them comes first.
    ''' </summary>
    Public Class SortColumn
        Implements IComparer(Of Cell)
        Public Function Compare(x As Cell, y As Cell) As Integer Implements IComparer(Of Cell).Compare
            If x.ColumnIndex > y.ColumnIndex Then
                Return 1
            ElseIf x.ColumnIndex < y.ColumnIndex Then
                Return -1
            Else
                Return 0
            End If
        End Function
    End Class


End Class
