' Turns a table picked from the CAD drawing into core-wall symbols. Picked polylines and texts
' become cells, and the cells fill a free-form source grid (grdSrcData). The user maps its columns
' to wall fields through drop-down headers. Each source row then becomes a WallData item whose
' setters normalise names, floors and rebar strings, and the visible items are shown in the
' DevExpress grid (GridDest). On save, every valid row becomes one wall per floor, and clashes
' with existing walls go to a dialog. The main flow is Executing → PickBoxChange → PickBoxData →
' DoTable → Loadgrdsrc → InitLisWallData → Loadgrddest. The shared state is LisWallData,
' filterLisWallData and the isNoEditAdding flag.
Imports System.ComponentModel
Imports System.Text.RegularExpressions

Imports CxDrawingManage.TableCurrency

Imports RenraRio
Imports RenraRio.XDbSymble
Imports CydeTro
Imports CxFmUI.UserContorl
Imports BelneVia.Command
Imports BelneVia.Hook
Imports CadLib
Imports GraphicsMathLib
Imports NetExtension
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxGraphic
Imports MxDrawXLib

''' <summary>
''' Command form run by the command manager; implementing PickBoxChange1 lets the pick command hand
''' the selected entities back through PickBoxChange.
''' </summary>
Public Class WallTableChangeForm : Inherits ExcuteFormCmdBase
    Implements PickBoxChange1

    ''' <summary>
    ''' Shared open flag, set from the first argument of Executing and cleared when the form closes
    ''' or when picking throws.
    ''' </summary>
    Public Shared IsOpent As Boolean = False
    ''' <summary>
    ''' Cells of the most recently picked table; Loadgrdsrc does nothing while this is empty.
    ''' </summary>
    Dim listCells As List(Of Cell)
    ''' <summary>
    ''' Row collection passed to DoTable; Loadgrdsrc reads it by row-number string keys, each item
    ''' being a Collection of Cell, and takes the last item's first cell as the highest row index.
    ''' </summary>
    Dim xtable As Collection = Nothing
    Dim Ischeck As Boolean = False
    ''' <summary>
    ''' Set after the first header match so SetColumnHeader runs only once per table; SpbClear
    ''' resets it.
    ''' </summary>
    Dim IsMatch As Boolean = False  '是否可以自动匹配分析表头
    ''' <summary>
    ''' Count of data columns: InitdgvColumn creates this many drop-down columns after the id and
    ''' delete columns, so a source row spans this value plus two columns.
    ''' </summary>
    Dim XMaxColumnCount As Integer = 0
    Public NoNeedRow As Integer = 0
#Region "用于保存数据的"

    ''' <summary>
    ''' One destination-grid row. ID equals the grdSrcData row index for picked rows and is negative
    ''' for rows added by hand, so the two kinds never collide.
    ''' </summary>
    Private Class WallData

        Public ID As Integer
        ''' <summary>
        ''' Decided by IsNeedRow in InitLisWallData (rows added by hand are set True); Loadgrddest
        ''' binds only visible items.
        ''' </summary>
        Public Visible As Boolean
        Private changeWallName As String
        ''' <summary>
        ''' Nothing and "" are both stored as ""; any other name goes through ExkSign first.
        ''' </summary>
        <DisplayName("墙名称")>
        Public Property WallName As String
            Set(value As String)
                If value Is Nothing Then
                    changeWallName = ""
                    Exit Property
                End If
                If value = "" Then
                    changeWallName = ""
                    Exit Property
                End If
                ExkSign(value)
                changeWallName = value
            End Set
            Get
                Return changeWallName
            End Get
        End Property

        Private changeFloorNum As String
        ''' <summary>
        ''' The setter standardises the text, then treats each comma-separated piece as a floor id
        ''' and stores that floor's NumDisplay; pieces containing 标高 are kept as written, and ids
        ''' with no floor are dropped.
        ''' </summary>
        <DisplayName("楼层号/标高")>
        Public Property FloorNum As String
            Set(value As String)
                ' The error position filled in by the standardising call is not used afterwards.
                Dim errPos = 0
                '先标准化
                Dim resstr As String = ManageDeclare.projDBManage.SystemDb.ChangeStrFloorAndExSign(value, False, True, errPos)
                '再转成ID
                Dim collFloor = resstr.Split(",")

                ' Pieces are appended with a leading comma. For example, ids 3 and 5 give
                ' ",d3,d5", where d3 and d5 stand for the displays, and Mid(res, 2) strips the
                ' first comma; if no piece survives, the stored value is "".
                Dim res As String = ""
                For Each stFloor In collFloor
                    If stFloor = "" Then Continue For
                    If stFloor.Contains("标高") Then
                        res &= "," & stFloor
                        Continue For
                    End If

                    Dim floor = ManageDeclare.projDBManage.FloorManager.GetFloorLevelByFloorId(stFloor)
                    If floor IsNot Nothing Then
                        res &= "," & floor.NumDisplay
                    End If

                Next
                changeFloorNum = Mid(res, 2)

            End Set
            Get
                Return changeFloorNum
            End Get
        End Property

        ''' <summary>
        ''' Stored as typed; on save only the first run of digits becomes the width, so "300厚" gives
        ''' 300.
        ''' </summary>
        <DisplayName("墙厚")>
        Public Property Width As String

        Private changeHGJ As String
        ''' <summary>
        ''' The setter uppercases the text and treats the CJK "一" as "@". Each "+" part goes through
        ''' MatchRowNum with a row count of 1, or the whole value with 2. Only the part matched by
        ''' the configured 水平分布钢筋 pattern is kept. A failed match stores "" and shows the pattern's
        ''' explanation unless a bulk load is running.
        ''' </summary>
        <DisplayName("水平分布钢筋")>
        Public Property HGJ As String
            Set(value As String)
                If value Is Nothing Then
                    changeHGJ = ""
                    Exit Property
                End If
                If value = "" Then
                    changeHGJ = ""
                    Exit Property
                End If

                value = value.ToUpper

                value = value.Replace("一", "@")

                Dim strdest As String = ""
                Dim regexclass As RenraRio.DB.AiFmSysDataConfig.RebarRegexClass
                Dim resmatch As Match

                '多个单元格自动合并
                If value.Contains("+") Then
                    Dim collstr() = value.Split("+")
                    For Each stritem In collstr
                        strdest &= "+" & MatchRowNum(stritem, 1)
                    Next
                    strdest = Mid(strdest, 2)
                Else
                    ' Example: "C10@200" becomes "@12100@C10@200", and "3C10@200" takes its
                    ' leading digit as the row count, giving "@13100@C10@200".
                    strdest = MatchRowNum(value, 2)
                    '单个单元格自动格式化
                End If

                regexclass = ManageDeclare.projDBManage.SystemDb.GetRebarMatchItem("水平分布钢筋")
                resmatch = Regex.Match(strdest, regexclass.Value)

                If resmatch.Success Then
                    changeHGJ = resmatch.Value
                Else
                    ' isNoEditAdding is True while Loadgrdsrc, InitLisWallData or Loadgrddest fill
                    ' items, so programmatic assignments stay silent and only user edits raise the
                    ' message.
                    If isNoEditAdding = False Then
                        MsgBox(regexclass.Explain, , "提示")
                    End If
                    changeHGJ = ""
                End If
            End Set
            Get
                Return changeHGJ
            End Get
        End Property

        Private changeVGJ As String
        ''' <summary>
        ''' Same normalisation as HGJ, checked against the 垂直分布钢筋 pattern.
        ''' </summary>
        <DisplayName("垂直分布钢筋")>
        Public Property VGJ As String
            Set(value As String)
                If value Is Nothing Then
                    changeVGJ = ""
                    Exit Property
                End If
                If value = "" Then
                    changeVGJ = ""
                    Exit Property
                End If

                value = value.ToUpper

                value = value.Replace("一", "@")

                Dim strdest As String = ""
                Dim regexclass As RenraRio.DB.AiFmSysDataConfig.RebarRegexClass
                Dim resmatch As Match

                '多个单元格自动合并
                If value.Contains("+") Then
                    Dim collstr() = value.Split("+")
                    For Each stritem In collstr
                        strdest &= "+" & MatchRowNum(stritem, 1)
                    Next
                    strdest = Mid(strdest, 2)
                Else
                    strdest = MatchRowNum(value, 2)
                    '单个单元格自动格式化
                End If

                regexclass = ManageDeclare.projDBManage.SystemDb.GetRebarMatchItem("垂直分布钢筋")
                resmatch = Regex.Match(strdest, regexclass.Value)

                If resmatch.Success Then
                    changeVGJ = resmatch.Value
                Else
                    If isNoEditAdding = False Then
                        MsgBox(regexclass.Explain, , "提示")
                    End If
                    changeVGJ = ""
                End If
            End Set
            Get
                Return changeVGJ
            End Get
        End Property

        Private changeBrace As String
        ''' <summary>
        ''' The setter uppercases the text, maps "一" to "@" and runs ExkSign. It rewrites one kind
        ''' of diameter glyph to "%%C" and keeps only the first "@" through ChangeAt. The result is
        ''' then matched against the 砼墙拉筋 pattern.
        ''' </summary>
        <DisplayName("砼墙拉筋")>
        Public Property Brace As String
            Set(value As String)
                If value Is Nothing Then
                    changeBrace = ""
                    Exit Property
                End If
                If value = "" Then
                    changeBrace = ""
                    Exit Property
                End If

                value = value.ToUpper

                value = value.Replace("一", "@")
                ExkSign(value)

                ' The branches are exclusive, so only the first glyph kind found is replaced; a
                ' string mixing two kinds keeps the second one.
                If value.Contains("Φ") Then
                    value = value.Replace("Φ", "%%C")
                ElseIf value.Contains("φ") Then
                    value = value.Replace("φ", "%%C")
                ElseIf value.Contains("Ф") Then
                    value = value.Replace("Ф", "%%C")
                ElseIf value.Contains("∮") Then
                    value = value.Replace("∮", "%%C")
                End If

                ChangeAt(value)

                Dim regexclass = ManageDeclare.projDBManage.SystemDb.GetRebarMatchItem("砼墙拉筋")
                Dim resmatch = Regex.Match(value, regexclass.Value)
                If resmatch.Success Then
                    changeBrace = resmatch.Value
                Else
                    '@范围
                    Dim resat As Match = Regex.Match(value, "(@[0-9]+|/[0-9]+)+$")
                    If resat.Success Then
                        resat = Regex.Match(resat.Value, "[0-9]+")
                        resmatch = Regex.Match(value & "%%C" & resat.Value, regexclass.Value)
                        If resmatch.Success Then
                            changeBrace = resmatch.Value
                            Exit Property
                        End If
                    End If

                    If isNoEditAdding = False Then
                        MsgBox(regexclass.Explain, , "提示")
                    End If
                    changeBrace = ""
                End If
            End Set
            Get
                Return changeBrace
            End Get
        End Property

        ''' <summary>
        ''' Keeps the first "@" and turns every later one into "*", so "A@B@C" becomes "A@B*C"; the
        ''' caller's string is replaced through ByRef.
        ''' </summary>
        Private Sub ChangeAt(ByRef value As String)
            value.Trim()
            Dim lst = value.ToCharArray().ToList
            Dim icout = 0
            Dim strdest = ""
            For Each ch In lst
                If ch = "@" Then
                    icout = icout + 1
                    If icout > 1 Then
                        ch = "*"
                    End If
                End If

                strdest = strdest & ch
            Next

            value = strdest
        End Sub

        ''' <summary>
        ''' Trims the text, converts full-width parentheses to ASCII, drops every lowercase "x",
        ''' then removes whatever the pattern matches. The removal is repeated until a pass leaves
        ''' the string unchanged.
        ''' </summary>
        Private Sub ExkSign(ByRef value As String)
            value = value.Trim()
            Dim lst = value.ToCharArray().ToList
            Dim strdest = ""
            For Each ch In lst
                If ch = "（" Then
                    ch = "("
                ElseIf ch = "）" Then
                    ch = ")"
                End If
                strdest = strdest & ch
            Next

            While True
                If strdest.Contains("x") Then
                    strdest = strdest.Replace("x", "")
                Else
                    Exit While
                End If
            End While
            While True
                Dim reExk1 = Regex.Match(strdest, "(±|(|)|±\*\d+|\*\d+##[^##\(]+\([^\(\)]+\))")
                ' The second test stops the loop when the regex matches only empty text, because
                ' replacing that changes nothing and would otherwise loop forever.
                If reExk1.Success AndAlso Regex.Replace(strdest, "(±|(|)|±\*\d+|\*\d+##[^##\(]+\([^\(\)]+\))", "") <> strdest Then
                    strdest = Regex.Replace(strdest, "(±|(|)|±\*\d+|\*\d+##[^##\(]+\([^\(\)]+\))", "")
                Else
                    Exit While
                End If
            End While

            value = strdest
        End Sub

        Private Function MatchRowNum(value As String, rowNum As Integer) As String
            Dim strdest As String = ""
            value = value.Trim()
            Dim lst = value.ToCharArray().ToList
            If lst.Count < 3 Then Return strdest
            If IsNumeric(lst.Item(0)) Then
                Dim ich = lst.Item(0)
                lst.RemoveAt(0)
                Dim strr As String = ""
                For Each ch In lst
                    strr &= ch
                Next
                strdest = "@1" & ich & "100@" & strr
            ElseIf value.StartsWith("@1") AndAlso IsNumeric(lst(2)) Then
                strdest = value
            Else
                strdest = "@1" & rowNum & "100@" & value
            End If

            Return strdest
        End Function

    End Class

    ''' <summary>
    ''' Master list of every row ever loaded or added. The grid shows only filterLisWallData, which
    ''' Loadgrddest rebuilds from this list.
    ''' </summary>
    Private LisWallData As New List(Of WallData)
    ''' <summary>
    ''' Reset to 0 on load and decremented before use, so hand-added rows get ids -1, -2 and so on.
    ''' </summary>
    Dim addID As Integer
    ''' <summary>
    ''' 1-based destination row numbers that failed on the last save; CustomDrawCell paints them
    ''' yellow.
    ''' </summary>
    Dim lisNoSuccessId As New List(Of Integer)

    Shared isNoEditAdding As Boolean = False
    ''' <summary>
    ''' Maps a WallSymbol's hash code to its 0-based destination row, so errors found per floor can
    ''' name the row.
    ''' </summary>
    Dim TableToXml As New Dictionary(Of Long, Integer)
#End Region

#Region "数据加载过程"
    ''' <summary>
    ''' The same list instance stays bound as DataSource; Loadgrddest clears and refills it rather
    ''' than replacing it, so the binding survives.
    ''' </summary>
    Private filterLisWallData As New List(Of WallData) '用来过滤显示数据

    ''' <summary>
    ''' Binds the filtered list once; later changes reach the grid through RefreshDataSource or
    ''' RefreshData.
    ''' </summary>
    Private Sub TableDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ManageDeclare.projUiManage.GuidanceTool.SetInfo("键入““ESC””键退出指令")
        GridDestView.OptionsView.ColumnAutoWidth = False
        GridDest.DataSource = filterLisWallData

        addID = 0
    End Sub

    ''' <summary>
    ''' Starts another pick with the last selection count; the result comes back through the
    ''' PickBoxChange1 callback.
    ''' </summary>
    Private Sub SimpleButton5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton5.Click
        ManageDeclare.projDBManage.DrawingCadObj.ClearCurrentSelect()
        ExcuteCmdManager.DoCommand(New MyPickSelect(Me), Me, False, selNum)
    End Sub

    ''' <summary>
    ''' Every picked group is turned into cells and appended to the source grid, and the destination
    ''' grid is rebuilt once at the end. Any exception clears IsOpent and shows the message with its
    ''' stack trace.
    ''' </summary>
    Public Sub PickBoxChange(ByVal pickBox As Collection, ByVal listPolylineHandle As List(Of String))
        Try
            ' These handles are erased in FormClosed.
            listHandle.AddRange(listPolylineHandle)

            For Each item As List(Of Object) In pickBox
                '生成对象
                '通过点拾取出来的数据，只加入墙，门窗表，其他不可能，没法加
                listCells = PickBoxData(item)

                ' Loadgrdsrc then reads xtable and XMaxColumnCount, so rows appear only if DoTable
                ' has filled them.
                DoTable(RbHTable.Checked, 3, XMaxColumnCount, xtable, listCells)

                ' The extra 2 covers the id and delete columns in front of the data columns.
                Loadgrdsrc(XMaxColumnCount + 2)
            Next
            Loadgrddest()

        Catch ex As Exception
            IsOpent = False
            MsgBox(ex.Message + ex.StackTrace)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Keeps polylines and texts, centres each text's point and passes its string through the rebar
    ''' conversion. ComTableServer then builds the cells from both lists.
    ''' </summary>
    Private Function PickBoxData(selobj As List(Of Object)) As List(Of Cell)
        Dim GraphArrypl = New List(Of PolyLineBlock)()
        Dim GraphArryText = New List(Of TextObjectBlock)()

        For i As Integer = 0 To selobj.Count - 1
            Dim entity As MxDrawEntity = selobj(i)
            Dim Graph = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(entity)
            If Graph Is Nothing Then
                Continue For
            End If
            If (TypeOf Graph Is PolyLineBlock) Then
                GraphArrypl.Add(Graph)
            ElseIf (TypeOf Graph Is TextObjectBlock) Then
                Dim TextObj As TextObjectBlock = CType(Graph, TextObjectBlock)
                TableCurrency.ChangeTextPtToCenter(TextObj)
                ManageDeclare.projDBManage.SystemDb.RebarStringChange.RebarStringChangeSub(TextObj.TextStr)
                Dim ibl = False

                For Each val As TextObjectBlock In GraphArryText
                    ' Texts with equal strings less than 2 units apart on both axes count as one.
                    ' "Q1" at (100,200) and at (101.5,200.5) gives one cell; at (103,200) it gives
                    ' two.
                    If val.TextStr = TextObj.TextStr AndAlso Math.Abs(val.X - TextObj.X) < 2 AndAlso Math.Abs(val.Y - TextObj.Y) < 2 Then
                        ibl = True
                    End If
                Next
                If Not ibl Then
                    GraphArryText.Add(TextObj)
                End If


            End If
        Next


        Dim comTa = New ComTableServer(GraphArrypl, GraphArryText)
        Return comTa.GetAllTextCells()
    End Function

    ''' <summary>
    ''' Appends one grid row per row index up to the last xtable row and pairs each with a new
    ''' WallData whose ID is the added row's index. Header matching, row filtering and field mapping
    ''' follow.
    ''' </summary>
    Private Sub Loadgrdsrc(maxColumn As Integer)
        isNoEditAdding = True

        If Me.listCells Is Nothing OrElse Me.listCells.Count = 0 Then Exit Sub
        If xtable Is Nothing OrElse xtable.Count = 0 Then Exit Sub

        InitdgvColumn(WallColumnHeaders, XMaxColumnCount)

        ' Collection indices are 1-based, so Item(Count) is the last row group.
        Dim col = DirectCast(xtable.Item(xtable.Count), Collection)
        Dim c = DirectCast(col.Item(1), Cell)
        Dim maxrow = c.RowIndex
        For j = 1 To maxrow
            Dim row(maxColumn) As Object
            ' The id column shows a 1-based running number that continues across several picks.
            Dim RowIndex = Me.grdSrcData.Rows.Count + 1
            row(0) = RowIndex.ToString()
            row(1) = False
            ' Row numbers missing from xtable still produce a blank row, which keeps grid indices
            ' and row numbers aligned.
            If xtable.Contains(j.ToString) = False Then
                For i1 = 2 To XMaxColumnCount + 2
                    row(i1) = ""
                Next
            Else
                Dim listRow As Collection = xtable.Item(j.ToString())
                For i1 = 1 To listRow.Count
                    ' Each cell goes to the grid column equal to its ColumnIndex.
                    row(DirectCast(listRow.Item(i1), Cell).ColumnIndex) = DirectCast(listRow.Item(i1), Cell).Text
                Next
            End If
            Dim rowId = Me.grdSrcData.Rows.Add(row)
            Dim item As New WallData
            item.ID = rowId
            LisWallData.Add(item)
        Next
        SetColumnHeader()

        '删除不要的行,只显示match命令得到的行
        KcheckDelect(NoNeedRow, grdSrcData)

        InitLisWallData()
        isNoEditAdding = False
    End Sub

    ''' <summary>
    ''' GetHeaderColumn1 fills a collection keyed by column-index string with the recognised header;
    ''' matched columns take that header, and LoadColumHeader then rebuilds the drop-down choices.
    ''' </summary>
    Private Sub SetColumnHeader()
        If IsMatch Then Exit Sub
        Dim ColumnTtitleMatch As New Collection
        GetHeaderColumn1(WallRegularColumnValues, WallColumnHeaders, Me.grdSrcData, ColumnTtitleMatch, Me.NoNeedRow)
        IsMatch = True
        '匹配列标题完成
        For j = 2 To Me.grdSrcData.ColumnCount - 1
            If ColumnTtitleMatch.Contains(j.ToString) = True Then
                DirectCast(Me.grdSrcData.Columns(j), DataGridViewTextBoxColumn).HeaderText = ColumnTtitleMatch.Item(j.ToString).ToString
            End If
        Next

        LoadColumHeader()
    End Sub

    ''' <summary>
    ''' Columns are built only while the grid has none, so later picks reuse the first layout until
    ''' SpbClear removes the columns.
    ''' </summary>
    Private Sub InitdgvColumn(columnNames As String(), ColumnCount As Integer)
        If grdSrcData.ColumnCount > 0 Then Exit Sub
        grdSrcData.Columns.Clear()
        If ColumnCount = 0 Then Exit Sub


        Dim txtColumn As New DataGridViewTextBoxColumn()
        txtColumn.SortMode = DataGridViewColumnSortMode.NotSortable
        txtColumn.HeaderText = "id"
        txtColumn.Width = 40
        grdSrcData.Columns.Add(txtColumn)
        Dim col As New System.Windows.Forms.DataGridViewCheckBoxColumn
        col.HeaderText = "删除"
        col.Width = 40
        grdSrcData.Columns.Add(col)

        For i = 0 To ColumnCount - 1
            Dim dropListColumn As DataGridViewDropList.DataGridViewDropListTextBoxColumn = New DataGridViewDropList.DataGridViewDropListTextBoxColumn
            If (TypeOf dropListColumn.HeaderCell Is DataGridViewDropList.DataGridViewDropListColumnHeader) Then
                Dim ath As DataGridViewDropList.DataGridViewDropListColumnHeader = CType(dropListColumn.HeaderCell, DataGridViewDropList.DataGridViewDropListColumnHeader)
                For k = 0 To (columnNames.Length - 1)
                    ath.dropDownListBox.Items.Add(columnNames(k))
                Next
                ' Choosing a name in any header's list goes to SelectedIndexChanged, which remaps
                ' all rows.
                AddHandler ath.dropDownListBox.SelectedIndexChanged, AddressOf SelectedIndexChanged
            End If
            dropListColumn.Width = 120
            grdSrcData.Columns.Add(dropListColumn)
        Next
    End Sub

    ''' <summary>
    ''' 初始化要生成的数据
    ''' </summary>
    Private Sub InitLisWallData()
        isNoEditAdding = True
        If Me.grdSrcData.Rows Is Nothing Then Exit Sub

        Dim ColumnHeadersColl As New Collection
        ' Header name → field slot. The i-th entry of WallColumnHeaders maps to i+2, and slots 2
        ' to 7 are name, floor, width, horizontal bar, vertical bar and tie bar in that order.
        For i = 0 To WallColumnHeaders.Length - 1
            ColumnHeadersColl.Add(i + 2, WallColumnHeaders(i))
        Next

        '初始化用户设置的列
        Dim userSetColumns As New Collection
        For j = 2 To Me.grdSrcData.ColumnCount - 1
            Dim head = Me.grdSrcData.Columns(j).HeaderText
            ' The placeholder header is not empty, so such columns are collected here but skipped
            ' below because the placeholder is not a known name.
            If head.Length > 0 Then
                userSetColumns.Add(j)
            End If
        Next

        For j = 0 To Me.grdSrcData.Rows.Count - 1
            '找到原来的那一行，重新初始化数据
            For Each item In LisWallData
                If item.ID = j Then

                    ' Clearing every field first means a column no longer mapped stops
                    ' contributing, and no old value lingers.
                    item.WallName = Nothing
                    item.FloorNum = Nothing
                    item.Width = Nothing
                    item.HGJ = Nothing
                    item.VGJ = Nothing
                    item.Brace = Nothing
                    If IsNeedRow(Me.grdSrcData.Rows(j), userSetColumns) = False Then
                        item.Visible = False
                    Else
                        item.Visible = True
                    End If

                    '遍历该行，将值对赋进去
                    For i2 = 1 To userSetColumns.Count
                        Dim currentUserColIndex As Integer = userSetColumns.Item(i2)
                        Dim headText As String = Me.grdSrcData.Columns(currentUserColIndex).HeaderText
                        If Not ColumnHeadersColl.Contains(headText) Then Continue For
                        ' Example: if the first header name is chosen on grid column 5, the slot
                        ' is 2, so column 5's text becomes WallName.
                        Dim realColIndex As Integer = ColumnHeadersColl.Item(headText)
                        If realColIndex = 2 Then
                            item.WallName = CType(Me.grdSrcData.Rows(j).Cells(userSetColumns.Item(i2)).Value, String)
                        ElseIf realColIndex = 3 Then
                            item.FloorNum = CType(Me.grdSrcData.Rows(j).Cells(userSetColumns.Item(i2)).Value, String)
                        ElseIf realColIndex = 4 Then
                            item.Width = CType(Me.grdSrcData.Rows(j).Cells(userSetColumns.Item(i2)).Value, String)
                        ElseIf realColIndex = 5 Then
                            item.HGJ = CType(Me.grdSrcData.Rows(j).Cells(userSetColumns.Item(i2)).Value, String)
                        ElseIf realColIndex = 6 Then
                            item.VGJ = CType(Me.grdSrcData.Rows(j).Cells(userSetColumns.Item(i2)).Value, String)
                        ElseIf realColIndex = 7 Then
                            item.Brace = CType(Me.grdSrcData.Rows(j).Cells(userSetColumns.Item(i2)).Value, String)
                        End If

                    Next
                    Exit For
                End If
            Next
        Next
        isNoEditAdding = False
    End Sub

    ''' <summary>
    ''' Toggles the delete checkbox by hand, then remaps and reloads so IsNeedRow can hide or show
    ''' rows at once.
    ''' </summary>
    Private Sub grdSrcData_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdSrcData.CellContentClick
        If sender Is Nothing Then Exit Sub

        Dim temcell As DataGridViewCell = CType(sender, DataGridView).CurrentCell
        If Not TypeOf temcell Is DataGridViewCheckBoxCell Then Exit Sub
        Dim cell As DataGridViewCheckBoxCell = DirectCast(temcell, DataGridViewCheckBoxCell)
        cell.Value = Not CBool(cell.Value)
        '将原始数据加入到LisWallData表中
        InitLisWallData()
        Loadgrddest()
        Ischeck = CBool(cell.Value)
    End Sub

    ''' <summary>
    ''' After a header choice, the drop-down lists are rebuilt so each name can be picked once, and
    ''' all rows are remapped.
    ''' </summary>
    Private Sub SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim box As DataGridViewDropList.FilterListBox = CType(sender, DataGridViewDropList.FilterListBox)
        If box.SelectedItem Is Nothing Then Exit Sub
        LoadColumHeader()
        '将原始数据加入到LisWallData表中
        InitLisWallData()

        Loadgrddest()
    End Sub

    ''' <summary>
    ''' Starts from all header names and removes each one already used by a data column. Any other
    ''' header, including a repeat of a name taken by an earlier column, is reset to the
    ''' placeholder. Every drop-down then lists the placeholder plus the names still free.
    ''' </summary>
    Private Sub LoadColumHeader()
        Dim LstColumn As New Collection
        For j = 0 To WallColumnHeaders.Length - 1
            LstColumn.Add(WallColumnHeaders(j), WallColumnHeaders(j))
        Next
        If Me.grdSrcData.ColumnCount <= 2 Then '只有id列
        Else
            For j = 2 To Me.grdSrcData.ColumnCount - 1
                Dim sst = Me.grdSrcData.Columns(j).HeaderText
                If LstColumn.Contains(sst) Then
                    LstColumn.Remove(sst)
                Else
                    Me.grdSrcData.Columns(j).HeaderText = "待选取标题"
                End If
            Next
        End If

        '先在第一列加入空，再依次加入剩下项目，然后删除已选项目
        For j As Integer = 2 To Me.grdSrcData.ColumnCount - 1
            Dim filterClo As DataGridViewDropList.DataGridViewDropListColumnHeader = CType(CType(Me.grdSrcData.Columns(j), DataGridViewTextBoxColumn).HeaderCell, DataGridViewDropList.DataGridViewDropListColumnHeader)
            filterClo.dropDownListBox.Items.Clear()
            filterClo.dropDownListBox.Items.Add("待选取标题")
            For k = 1 To LstColumn.Count
                filterClo.dropDownListBox.Items.Add(LstColumn.Item(k))
            Next
        Next

    End Sub


    ''' <summary>
    ''' Selection count handed to the pick command; the callback updates it.
    ''' </summary>
    Dim selNum As Integer = 1

#Region "PickBoxChange接口的实现"

    ''' <summary>
    ''' Interface entry point: stores the count for the next pick, then runs the normal import.
    ''' </summary>
    Private Sub PickBoxChange(pickBox As Collection, listPolylineHandle As List(Of String), pSelNum As Integer) Implements PickBoxChange1.PickBoxChange
        selNum = pSelNum
        PickBoxChange(pickBox, listPolylineHandle)
    End Sub

#End Region

    Private listHandle As New List(Of String)
    ''' <summary>
    ''' Erases every entity still resolvable from the recorded handles, then clears the open flag
    ''' and the guidance text.
    ''' </summary>
    Private Sub WallTableChangeForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        If listHandle IsNot Nothing Then
            For Each stHandle In listHandle
                If ManageDeclare.projDBManage.DrawingCadObj.HandleToObject(stHandle) IsNot Nothing Then
                    Dim entity = ManageDeclare.projDBManage.DrawingCadObj.HandleToObject(stHandle)
                    If entity Is Nothing Then Continue For  '可能绘制失败了
                    If TypeOf entity Is MxDrawEntity Then
                        CType(entity, MxDrawEntity).Erase()
                    End If
                End If
            Next
        End If
        listHandle.Clear()
        ManageDeclare.projDBManage.DrawingCadObj.Refresh()
        IsOpent = False
        ManageDeclare.projUiManage.GuidanceTool.SetInfo("")
    End Sub

#End Region

#Region "实现如何修改表格"


    ''' <summary>
    ''' Row headers show 1-based numbers; the indicator header cell shows "id".
    ''' </summary>
    Private Sub GridDestView_CustomDrawRowIndicator(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowIndicatorCustomDrawEventArgs) Handles GridDestView.CustomDrawRowIndicator
        If Not e.RowHandle < 0 AndAlso e.Info.IsRowIndicator Then
            e.Info.DisplayText = (e.RowHandle + 1).ToString
        Else
            e.Info.DisplayText = "id"
        End If

    End Sub

    ''' <summary>
    ''' 鼠标选择某行时，目标层选择相应目的行
    ''' </summary>
    Private Sub GridDestView_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridDestView.FocusedRowChanged
        Me.grdSrcData.ClearSelection()
        Dim w = DirectCast(Me.GridDestView.GetRow(e.FocusedRowHandle), WallData)
        If w Is Nothing Then Exit Sub

        For i1 = 0 To Me.grdSrcData.Rows.Count - 1
            If w.ID = Me.grdSrcData.Rows(i1).Index Then
                Me.grdSrcData.Rows(i1).Selected = True
                Me.grdSrcData.FirstDisplayedScrollingRowIndex = i1
                Exit For
            End If
        Next


    End Sub

    ''' <summary>
    ''' 水平楼层标高设置
    ''' </summary>
    Private Sub SpbFloorSelect_Click(sender As Object, e As EventArgs) Handles SpbFloorSelect.Click
        Dim rows() As Integer = Me.GridDestView.GetSelectedRows()

        Dim floorSetForm As New frmFloorSet
        Dim resxml As String = Nothing
        If floorSetForm.ShowFrom(ManageDeclare.projDBManage.FloorManager.FloorList, Nothing, resxml) = False Then Exit Sub

        For Each row In rows
            Dim w As WallData = DirectCast(Me.GridDestView.GetRow(row), WallData)
            w.FloorNum = resxml
        Next

        Me.GridDestView.RefreshData()
    End Sub


    ''' <summary>
    ''' Failed rows are stored 1-based, hence failedRow - 1. Selected cells keep their normal
    ''' colour, so the selection stays visible.
    ''' </summary>
    Private Sub GridDestView_CustomDrawCell(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles GridDestView.CustomDrawCell
        Dim gridCells() As DevExpress.XtraGrid.Views.Base.GridCell = Me.GridDestView.GetSelectedCells
        For Each failedRow In lisNoSuccessId
            If e.RowHandle = failedRow - 1 Then
                Dim isSelected = False
                If gridCells IsNot Nothing Then
                    For Each item In gridCells
                        If item.RowHandle = e.RowHandle AndAlso item.Column.ColumnHandle = e.Column.ColumnHandle Then
                            isSelected = True
                            Exit For
                        End If
                    Next
                End If
                If isSelected = False Then
                    e.Appearance.BackColor = Drawing.Color.Yellow
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies the edited value into every other selected cell through the WallData setters, which
    ''' gives multi-cell fill. Column handles 0 to 5 are name, floor, width, horizontal bar,
    ''' vertical bar and tie bar.
    ''' </summary>
    Private Sub GridDestView_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles GridDestView.CellValueChanged
        Dim strValue As String = e.Value.ToString
        Dim gridCells() As DevExpress.XtraGrid.Views.Base.GridCell = Me.GridDestView.GetSelectedCells

        For Each item In gridCells
            ' The edited cell itself was already written by the grid.
            If item.RowHandle = e.RowHandle AndAlso item.Column.ColumnHandle = e.Column.ColumnHandle Then
                Continue For
            End If
            Dim w = DirectCast(Me.GridDestView.GetRow(item.RowHandle), WallData)
            If item.Column.ColumnHandle = 0 Then
                w.WallName = strValue
            ElseIf item.Column.ColumnHandle = 1 Then
                w.FloorNum = strValue
            ElseIf item.Column.ColumnHandle = 2 Then
                w.Width = strValue
            ElseIf item.Column.ColumnHandle = 3 Then
                w.HGJ = strValue
            ElseIf item.Column.ColumnHandle = 4 Then
                w.VGJ = strValue
            ElseIf item.Column.ColumnHandle = 5 Then
                w.Brace = strValue
            End If

        Next

        Me.GridDestView.RefreshData()

    End Sub

#End Region

#Region "保存数据过程"
    ''' <summary>
    ''' Registered in Executing: Delete empties every selected cell through the setters.
    ''' </summary>
    Private Sub HookKeyDown(e As KeyBoardEventArgs)
        If e.KeyCode = Keys.Delete Then

            Dim emptyText As String = ""
            Dim gridCells() As DevExpress.XtraGrid.Views.Base.GridCell = Me.GridDestView.GetSelectedCells

            For Each item In gridCells
                Dim w = DirectCast(Me.GridDestView.GetRow(item.RowHandle), WallData)
                If item.Column.ColumnHandle = 0 Then
                    w.WallName = emptyText
                ElseIf item.Column.ColumnHandle = 1 Then
                    w.FloorNum = emptyText
                ElseIf item.Column.ColumnHandle = 2 Then
                    w.Width = emptyText
                ElseIf item.Column.ColumnHandle = 3 Then
                    w.HGJ = emptyText
                ElseIf item.Column.ColumnHandle = 4 Then
                    w.VGJ = emptyText
                ElseIf item.Column.ColumnHandle = 5 Then
                    w.Brace = emptyText
                End If
            Next
            Me.GridDestView.RefreshData()
        End If
    End Sub

    ''' <summary>
    ''' Takes the open flag from the first argument, starts the first pick with a count of 1 and
    ''' hooks the keyboard for Delete.
    ''' </summary>
    Protected Overrides Function Executing(pCadObj As AxMxDrawXLib.AxMxDrawX, ParamArray inargs() As Object) As Boolean
        IsOpent = inargs(0)
        ManageDeclare.projDBManage.DrawingCadObj.ClearCurrentSelect()
        ExcuteCmdManager.DoCommand(New MyPickSelect(Me), Me, ManageDeclare.projUiManage.MainForm, False, 1)

        HookManager.AddHook(Me, New HookKeyDown(AddressOf HookKeyDown))
        Return True
    End Function

    Public Overrides Function GetName() As String
        Return "设置表格修改器"
    End Function

#End Region

    ''' <summary>
    ''' Removing all columns also empties the grid rows, so the next pick rebuilds the layout and
    ''' matches headers again.
    ''' </summary>
    Private Sub SpbClear_Click(sender As Object, e As EventArgs) Handles SpbClear.Click
        Me.grdSrcData.Columns.Clear()
        LisWallData.Clear()
        lisNoSuccessId.Clear()
        Loadgrddest()
        IsMatch = False
    End Sub

    ''' <summary>
    ''' 加载windows页面的目的数据
    ''' </summary>
    Private Sub Loadgrddest()
        isNoEditAdding = True
        filterLisWallData.Clear()

        For Each item In LisWallData
            If item.Visible = True Then
                filterLisWallData.Add(item)
            End If
        Next
        Me.GridDest.RefreshDataSource()
        isNoEditAdding = False
    End Sub

    ''' <summary>
    ''' UI refresh is paused for the whole save. Each grid row becomes a WallSymbol; rows without a
    ''' name, floor or width are reported. For each valid symbol every floor id is then tried: an
    ''' existing core wall with the same name, width and floor is queued for the clash dialog,
    ''' otherwise a new wall is created. Results are saved and summarised.
    ''' </summary>
    Private Sub SpbSaveData_Click(sender As Object, e As EventArgs) Handles SpbSaveData.Click


        ManageDeclare.projDBManage.MxDraw.RefreshParam.IsRefreshUI = False


        Dim lisWallSymbol As New List(Of RenraRio.DB.WallSymbol)
        TableToXml.Clear()
        lisNoSuccessId.Clear()

        '遍历窗体上的数据，加入到数据库中
        Dim LisError As New List(Of String)
        For i = 0 To Me.GridDestView.RowCount - 1
            Dim vWallSymbol As New RenraRio.DB.WallSymbol
            For j = 0 To Me.GridDestView.Columns.Count - 1
                If Me.GridDestView.GetRowCellValue(i, Me.GridDestView.Columns(j)) Is Nothing Then Continue For
                Dim value = Me.GridDestView.GetRowCellValue(i, Me.GridDestView.Columns(j))
                Dim stvalue As String = value
                If j = 0 Then
                    vWallSymbol.Name = stvalue
                ElseIf j = 1 Then
                    vWallSymbol.FloorNum = stvalue
                ElseIf j = 2 Then
                    Dim resW = Regex.Match(stvalue, "[0-9]+").Value
                    If resW <> "" Then
                        vWallSymbol.Width = CInt(resW)
                    End If
                ElseIf j = 3 Then
                    vWallSymbol.HGJ = stvalue
                ElseIf j = 4 Then
                    vWallSymbol.VGJ = stvalue
                ElseIf j = 5 Then
                    vWallSymbol.Brace = stvalue
                End If
            Next

            ' FloorNum now holds comma-separated floor ids; each non-empty piece is later passed
            ' through CInt.
            vWallSymbol.FloorNum = changeFloorStrToId(vWallSymbol.FloorNum)

            If vWallSymbol.Name Is Nothing Or vWallSymbol.Name = "" Or vWallSymbol.FloorNum = "" Or vWallSymbol.Width = 0 Then
                '说明当前xsymble数据不够
                LisError.Add("第" & i + 1 & "行参数不够，没有生成")
                lisNoSuccessId.Add(i + 1)
            Else
                ' Only valid symbols are recorded, so later per-floor errors can find their row.
                TableToXml.Add(vWallSymbol.GetHashCode, i)
                lisWallSymbol.Add(vWallSymbol)
            End If
        Next

        Dim msgNum As Integer = 0

        ' Existing walls are read once, before the loop, so walls created by this save are not
        ' compared with each other.
        Dim vFirstXSymbles = ManageDeclare.projDBManage.MxDraw.GetXSymbleOfType("CORE_WALL")

        Dim lis As New List(Of KeyValuePair(Of RenraRio.DB.WallSymbol, Integer))
        For Each vWallSymbol In lisWallSymbol '对于每个墙

            Dim s = vWallSymbol.FloorNum.Split(",")
            '存在楼层合并  i对应每个楼层
            For Each i As String In s
                ' An empty piece ends that symbol's floors: "" gives an error right away, and
                ' "3,,5" handles floor 3 and stops at the gap.
                If i = "" Then '次状态为  楼层空白的情况
                    If TableToXml.ContainsKey(vWallSymbol.GetHashCode) Then
                        Dim rowIndex = TableToXml.Item(vWallSymbol.GetHashCode) + 1
                        LisError.Add("第" & rowIndex & "行参数不够，没有生成")
                        lisNoSuccessId.Add(rowIndex)
                    End If
                    Exit For
                ElseIf vFirstXSymbles IsNot Nothing Then

                    Dim ibl As Boolean = False

                    For Each xSymbol In vFirstXSymbles
                        If TypeOf (xSymbol) Is RenraRio.XDbSymble.XSymbleCoreWall Then
                            Dim xwall = DirectCast(xSymbol, RenraRio.XDbSymble.XSymbleCoreWall) 'XSymbleCoreWall
                            If vWallSymbol.Name = xwall.Name AndAlso vWallSymbol.Width = xwall.Width _
                                AndAlso CInt(i) = xwall.FloorId Then
                                lis.Add(New KeyValuePair(Of RenraRio.DB.WallSymbol, Integer)(vWallSymbol, CInt(i)))
                                ibl = True
                                Exit For
                            End If
                        End If
                    Next
                    If ibl Then
                        Continue For
                    End If

                End If

                ' Reached when no existing wall matched, or when there are no existing walls at
                ' all.
                Dim firstxSymbleWall = ManageDeclare.projDBManage.MxDraw.CreateXSymbleCoreWall(vWallSymbol.Name, CInt(i), vWallSymbol.Width, False)
                If firstxSymbleWall Is Nothing Then
                    If TableToXml.ContainsKey(vWallSymbol.GetHashCode) Then
                        Dim rowIndex = TableToXml.Item(vWallSymbol.GetHashCode) + 1
                        LisError.Add("第" & rowIndex & "行参数不够，没有生成" & i & "层")
                        lisNoSuccessId.Add(rowIndex)
                    End If
                Else
                    '赋值
                    firstxSymbleWall.spfb = vWallSymbol.HGJ
                    firstxSymbleWall.czfb = vWallSymbol.VGJ
                    firstxSymbleWall.qtljj = vWallSymbol.Brace

                    msgNum = msgNum + 1
                End If

            Next

        Next
        Dim listok = 0
        If lis.Count > 0 Then
            '弹出窗体处理
            Dim frm As New TableCoverProgress()

            ' The dialog is shown again until lis is empty or the user cancels.
            While lis.Count > 0
                frm.Label1.Text = "当前处理对象" & lis.Item(0).Key.Name & "处于层"
                frm.InitWall(lis, "CORE_WALL")

                If frm.ShowDialog() = DialogResult.Cancel Then
                    Exit While
                End If
            End While
            ' Walls resolved in the clash dialog are added to the success count.
            listok = frm.temLisCount
            frm.Close()
            frm.Dispose()
        End If


        ' Messages appear only when the project save succeeds; the error list is joined in the
        ' order found.
        If ManageDeclare.projDBManage.Save() Then

            '提示哪些写错了
            If LisError Is Nothing OrElse LisError.Count = 0 Then

                If msgNum + listok <> 0 Then
                    MsgBox("成功生成墙" & msgNum + listok & "个", , "提示")
                End If
            Else
                Dim errstr As String = ""
                '排序
                Dim sortr As New TableCurrency.SortRowNum
                ' Sorts the failed row numbers used for yellow highlighting.
                lisNoSuccessId.Sort(sortr)
                For Each st In LisError
                    errstr &= ";" & st
                Next
                errstr = Mid(errstr, 2)
                MsgBox("成功生成墙" & msgNum + listok & "个,楼层数据不全，没生成:" & errstr & "位于第一层" & ".可以在尝试修改楼层，重新生成一下", , "提示")
            End If
        End If

        ' Refresh is turned back on and the end event is raised once, so listeners update after
        ' the whole batch.
        ManageDeclare.projDBManage.MxDraw.RefreshParam.IsRefreshUI = True
        ManageDeclare.projDBManage.MxDraw.RaiseAddXSymbleEnd(Me, New RenraRio.CxEvent.AddXSymbleEndArgs(Nothing, Nothing))
        Me.GridDestView.RefreshData()
        ManageDeclare.projUiManage.GuidanceTool.SetInfo("保存生成的墙数据")
    End Sub

    ''' <summary>
    ''' Adds an empty visible row with the next negative id and focuses it.
    ''' </summary>
    Private Sub SpbAddGrddestRow_Click(sender As Object, e As EventArgs) Handles SpbAddGrddestRow.Click

        Dim cell = New WallData()

        cell.Visible = True
        addID = addID - 1
        cell.ID = addID
        LisWallData.Add(cell)
        Loadgrddest()
        Me.GridDestView.FocusedRowHandle = Me.GridDestView.RowCount - 1

    End Sub

    ''' <summary>
    ''' Removes each selected item from the master list by ID, reloads, then moves focus. Several
    ''' rows go to the top. A single row keeps its position, or steps back one if it was last:
    ''' deleting handle 4 of 5 leaves 4 rows, so focus goes to 3.
    ''' </summary>
    Private Sub SpbDeleteGrddestRow_Click(sender As Object, e As EventArgs) Handles SpbDeleteGrddestRow.Click
        Dim selrows() As Integer = Me.GridDestView.GetSelectedRows
        For Each ch In selrows
            Dim w = DirectCast(Me.GridDestView.GetRow(ch), WallData)
            For j = 0 To Me.LisWallData.Count - 1
                If j > Me.LisWallData.Count - 1 Then Exit For

                If Me.LisWallData(j).ID = w.ID Then
                    Me.LisWallData.RemoveAt(j)
                    Exit For
                End If
            Next
        Next
        Loadgrddest()

        If selrows.Count > 1 Then
            Me.GridDestView.FocusedRowHandle = 0
        ElseIf selrows.Count = 1 Then
            If selrows(0) = Me.GridDestView.RowCount() Then
                Me.GridDestView.FocusedRowHandle = selrows(0) - 1
            Else
                Me.GridDestView.FocusedRowHandle = selrows(0)
            End If

        End If

    End Sub

    ''' <summary>
    ''' A hand edit in the source grid remaps every row and reloads the destination grid.
    ''' </summary>
    Private Sub grdSrcData_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles grdSrcData.CellEndEdit
        InitLisWallData()
        Loadgrddest()
    End Sub

    ''' <summary>
    ''' Sub-command that places a "XSymble_无名称" text at each clicked point on a layer named after
    ''' the current drawing id, until the point prompt returns anything other than OK.
    ''' </summary>
    Private Class PutOnSign : Inherits ExcuteSingleSubCmdBase

        Public Sub New(parentExcute As IExcuteCommand)
            MyBase.New(parentExcute, False)

        End Sub

        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            StartDynDraw()
            Dim blBegin As Boolean = False
            Dim uiPrPoi = New MxDrawUiPrPointClass
            uiPrPoi.DynamicInputType = MCAD_DynamicInputType.mccdStaticInput
            uiPrPoi.InitUserDraw("点取放置标记的位置")

            While uiPrPoi.go = MCAD_McUiPrStatus.mcOk

                Dim txtobj As MxDrawText = GraphicConstruct.ConstructText("XSymble_无名称", uiPrPoi.value, 0, 300)
                txtobj.Layer = "OBJECT层" & ManageDeclare.projUiManage.ActivityDwgNode.GetCurrentDrawingId & "_INXSYMBLELAYER"
                ManageDeclare.projDBManage.DrawingCadObj.DrawEntity(txtobj)

            End While

        End Sub


        ''' <summary>
        ''' Draws the same text in yellow at the cursor as a live preview.
        ''' </summary>
        Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)

            Dim Temwd As MxDrawWorldDraw = e.pWorldDraw
            Dim ptt As MxDrawPoint = New MxDrawPoint()
            ptt.X = e.dX
            ptt.Y = e.dY

            Dim txtobj As MxDrawText = GraphicConstruct.ConstructText("XSymble_无名称", ptt, 0, 300)
            Temwd.Color = Layer.LayerOperate.ConvertColorToInt32(255, 255, 0)
            Temwd.DrawEntity(txtobj)

        End Sub

    End Class


    ''' <summary>
    ''' Starts placing markers.
    ''' </summary>
    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        ExcuteCmdManager.DoCommand(New PutOnSign(Me))
    End Sub

End Class
