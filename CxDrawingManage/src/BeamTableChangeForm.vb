' Turns a box-selected beam schedule in the CAD drawing into editable beam rows and saves them as
' beam symbols per floor. Each picked box is read one of two ways. If every cell it yields passes
' the beam filter, it is read as a set of beam labels. Otherwise it is read as a table: its cells
' fill the source grid grdSrcData, header matching gives each column a field, InitLisBeamData
' copies the columns into BeamData rows, and Loadgrddest publishes the visible ones to the bound
' destination grid. LisBeamData is the shared store: table rows carry their non-negative
' source-grid row index as ID, while label and hand-added rows get decreasing negative IDs from
' addID, so the two never collide. The shared isNoEditAdding flag is raised around bulk loads so
' the BeamData setters reject bad rebar text without a message box.
Imports System.Text.RegularExpressions
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.Layer
Imports RenraRio
Imports BelneVia
Imports BelneVia.Command
Imports MxDrawXLib

''' <summary>
''' The form is also the callback target of its own box-pick command through PickBoxChange1, so
''' every finished pick arrives in PickBoxChange1_PickBoxChange.
''' </summary>
Public Class BeamTableChangeForm
    Inherits ExcuteFormCmdBase
    Implements PickBoxChange1

    ''' <summary>
    ''' Set from the first command argument in Executing and cleared both when the form closes and
    ''' when PickBoxChange catches an exception.
    ''' </summary>
    Public Shared IsOpent As Boolean = False

#Region "初始化数据"
    ''' <summary>
    ''' 选择框选区域构件类集合
    ''' </summary>
    ''' <remarks></remarks>
    Private listCells As List(Of Cell)
    ''' <summary>
    ''' 根据行列号 划分出的数据集合
    ''' </summary>
    ''' <remarks></remarks>
    Private xtable As Collection = Nothing
    ''' <summary>
    ''' 是否选中标识
    ''' </summary>
    ''' <remarks></remarks>
    Private Ischeck As Boolean = False
    ''' <summary>
    ''' 是否已经匹配
    ''' </summary>
    ''' <remarks></remarks>
    Private IsMatch As Boolean = False

    ''' <summary>
    ''' 表格最大列数
    ''' </summary>
    ''' <remarks></remarks>
    Private XMaxColumnCount As Integer = 0

    ''' <summary>
    ''' Handed to TableCurrency.GetHeaderColumn1 and KcheckDelect; this class only reads it, so it
    ''' stays 0 unless code outside the form sets it.
    ''' </summary>
    Public NoNeedRow As Integer = 0
#End Region

#Region "表格相关"
    ''' <summary>
    ''' 原始表格数据源
    ''' </summary>
    ''' <remarks></remarks>
    Private LisBeamData As New List(Of BeamData)
    ''' <summary>
    ''' 过滤后表格数据源
    ''' </summary>
    ''' <remarks></remarks>
    Private filterLisBeamData As New List(Of BeamData)
    ''' <summary>
    ''' 表格中新增行 会有问题 改为负数ID
    ''' </summary>
    ''' <remarks></remarks>
    Private addID As Integer

#End Region

#Region "保存相关"
    ''' <summary>
    ''' 不成功的ID集合
    ''' </summary>
    ''' <remarks></remarks>
    Private lisNoSuccessId As New List(Of Integer)
    ''' <summary>
    ''' 是否再编辑阶段
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared isNoEditAdding As Boolean = False
    ''' <summary>
    ''' 用于保存成功对应表格行号的保存字典
    ''' </summary>
    ''' <remarks></remarks>
    Private TableToXml As New Dictionary(Of Long, Integer)

#End Region
    ''' <summary>
    ''' 框选时生成的临时图形句柄，关闭窗口时删除
    ''' </summary>
    ''' <remarks></remarks>
    Private listHandle As New List(Of String)
    ''' <summary>
    ''' Count handed to the pick command when the user picks again; it starts at 1 to match the
    ''' first pick in Executing and is replaced by the value each pick callback reports.
    ''' </summary>
    Private selNum As Integer = 1

    ''' <summary>
    ''' One row of the destination grid. The DisplayName attributes supply the column captions, and
    ''' the column-handle mappings 0 to 10 in HookKeyDown, GridDestView_CellValueChanged and
    ''' SpbSaveData_Click follow the property declaration order. Setters normalise what they
    ''' receive, so reading a property back can give less than was written, or an empty string.
    ''' </summary>
    Private Class BeamData
        ''' <summary>
        ''' Non-negative values equal the grdSrcData row index the row was built from; negative
        ''' values come from addID for label rows and hand-added rows and match no source row.
        ''' </summary>
        Public ID As Integer
        ''' <summary>
        ''' Only rows with Visible set are copied into filterLisBeamData by Loadgrddest; for table
        ''' rows InitLisBeamData sets it from TableCurrency.IsNeedRow.
        ''' </summary>
        Public Visible As Boolean

        Private changeFloorNum As String
        Private changeElevation As String

        <ComponentModel.DisplayName("梁名称")> Public Property BeamName As String
        ''' <summary>
        ''' The setter converts the input with ChangeStrFloorAndExSign into a comma list of tokens.
        ''' Tokens containing "-ex" are kept as they are, other tokens are treated as floor ids and
        ''' replaced by that floor's NumDisplay, empty tokens are skipped, and ids with no floor are
        ''' dropped without notice.
        ''' </summary>
        <ComponentModel.DisplayName("楼层号/标高")> Public Property FloorNum As String
            Get
                Return changeFloorNum
            End Get
            Set(ByVal value As String)
                Dim floorType As Integer = 0
                Dim floorStr As String = projDBManage.SystemDb.ChangeStrFloorAndExSign(value, True, True, floorType)
                Dim lisfloorStr() As String = floorStr.Split(","c)
                Dim tempStr As String = ""

                For Each item In lisfloorStr
                    If item = "" Then

                    ElseIf item.Contains("-ex") Then
                        tempStr = tempStr & "," & item
                    Else
                        Dim tempFloor As FloorLevel = projDBManage.FloorManager.GetFloorLevelByFloorId(CInt(item))
                        If Not tempFloor Is Nothing Then
                            tempStr = tempStr & "," & tempFloor.NumDisplay
                        End If
                    End If
                Next
                ' Every kept token was appended with a leading comma, so Mid from position 2
                ' strips the first one; when nothing was kept the result is an empty string.
                changeFloorNum = Mid(tempStr, 2)
            End Set
        End Property

        ''' <summary>
        ''' Only a leading number survives. The pattern can match an empty string, so the first
        ''' match always starts at position 0: "-0.050m" keeps "-0.050", while "+0.300" or "m0.3"
        ''' match empty, fail IsNumeric and store "". A lone "-" is rejected the same way.
        ''' </summary>
        <ComponentModel.DisplayName("梁顶相对标高(m)")> Public Property RelativeElevation As String
            Get
                Return changeElevation
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then
                    changeElevation = ""
                Else
                    Dim tempMatch As Match = Regex.Match(value, "[-]?[0-9]*[\.]?[0-9]*")
                    If IsNumeric(tempMatch.Value) Then
                        changeElevation = tempMatch.Value
                    Else
                        changeElevation = ""
                    End If
                End If

            End Set
        End Property

        <ComponentModel.DisplayName("截面尺寸")> Public Property SectionSize As String
        <ComponentModel.DisplayName("截面宽")> Public Property Width As String
        <ComponentModel.DisplayName("截面高")> Public Property Height As String

        Private changeJzUp As String
        Private changeJzDown As String
        Private changeLeftlbar As String

        Private changeRightlbar As String
        Private changeHooppj As String
        Private changeSidesteel As String
        Private changeBrace As String

        ''' <summary>
        ''' Null or empty clears without a message. Otherwise the upper-cased text is matched
        ''' against the configured pattern for this rebar kind and only the matched substring is
        ''' stored. On no match the value is cleared and the configured explanation is shown, unless
        ''' isNoEditAdding marks a bulk load.
        ''' </summary>
        <ComponentModel.DisplayName("上部通长筋")> Public Property JzUp As String
            Get
                Return changeJzUp
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then
                    changeJzUp = ""
                Else
                    If value = "" Then
                        changeJzUp = ""
                    Else
                        value = value.ToUpper
                        Dim mItem As DB.AiFmSysDataConfig.RebarRegexClass = projDBManage.SystemDb.GetRebarMatchItem("上部通长筋")
                        Dim tempMatch As Match = Regex.Match(value, mItem.Value)
                        If tempMatch.Success Then
                            changeJzUp = tempMatch.Value
                        Else
                            If isNoEditAdding = False Then
                                MsgBox(mItem.Explain, MsgBoxStyle.OkOnly, "提示")
                            End If
                            changeJzUp = ""
                        End If
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' Same rule as JzUp, using the pattern configured for the bottom continuous bars.
        ''' </summary>
        <ComponentModel.DisplayName("下部通长筋")> Public Property JzDown As String
            Get
                Return changeJzDown
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then
                    changeJzDown = ""
                Else
                    If value = "" Then
                        changeJzDown = ""
                    Else
                        value = value.ToUpper
                        Dim mItem As DB.AiFmSysDataConfig.RebarRegexClass = projDBManage.SystemDb.GetRebarMatchItem("下部通长筋")
                        Dim tempMatch As Match = Regex.Match(value, mItem.Value)
                        If tempMatch.Success Then
                            changeJzDown = tempMatch.Value
                        Else
                            If isNoEditAdding = False Then
                                MsgBox(mItem.Explain, MsgBoxStyle.OkOnly, "提示")
                            End If
                            changeJzDown = ""
                        End If
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' The stored text never includes the leg count. The getter appends "-" &amp; stirrupsNum
        ''' &amp; "肢", and the setter strips such a suffix back into stirrupsNum, so writing a
        ''' read-back value does not double the suffix.
        ''' </summary>
        <ComponentModel.DisplayName("箍筋")> Public Property Hooppj As String
            Get
                ' changeHooppj starts as Nothing, and VB string comparison treats Nothing as equal
                ' to "", so an unset value reads back as "" rather than as "-2肢".
                If changeHooppj = "" Then
                    Return ""
                Else
                    Return changeHooppj & "-" & stirrupsNum & "肢"
                End If
            End Get

            Set(ByVal value As String)
                If value Is Nothing Then
                    changeHooppj = ""
                Else
                    If value = "" Then
                        changeHooppj = ""
                    Else
                        value = value.ToUpper
                        value = value.Replace("𠂇", "Φ")
                        Dim mItem As DB.AiFmSysDataConfig.RebarRegexClass = projDBManage.SystemDb.GetRebarMatchItem("箍筋")
                        ' Trace: "a8@100-4肢" is upper-cased to "A8@100-4肢". The "-4肢" is removed
                        ' and sets stirrupsNum to 4, leaving "A8@100" for the configured pattern;
                        ' if that matches, the getter returns "A8@100-4肢". Without a suffix,
                        ' stirrupsNum keeps its previous value.
                        Dim tempMatch As Match = Regex.Match(value, "[-]\d+[肢]")
                        If tempMatch.Success Then
                            Dim str As String = tempMatch.Value
                            value = value.Replace(str, "")
                            Dim intMatch As Match = Regex.Match(str, "\d+")
                            If intMatch.Success Then
                                stirrupsNum = CInt(intMatch.Value)
                            End If
                        End If

                        Dim tempMatch1 As Match = Regex.Match(value, mItem.Value)

                        If tempMatch1.Success Then
                            changeHooppj = tempMatch1.Value
                        Else
                            If isNoEditAdding = False Then
                                MsgBox(mItem.Explain, MsgBoxStyle.OkOnly, "提示")
                            End If
                            changeHooppj = ""
                        End If
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Besides upper-casing and replacing 𠂇 with Φ, the text goes through RebarStringChangeSub.
        ''' Then a "*" is inserted after a leading G or N that is followed by a digit, so "G4Φ12" is
        ''' tested as "G*4Φ12". If the pattern still fails and the text contains Φ, it is retried
        ''' once with "G" prepended; the retry does not insert the "*".
        ''' </summary>
        <ComponentModel.DisplayName("腰筋")> Public Property Sidesteel As String
            Get
                Return changeSidesteel
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then
                    changeSidesteel = ""
                Else
                    If value = "" Then
                        changeSidesteel = ""
                    Else
                        value = value.ToUpper
                        value = value.Replace("𠂇", "Φ")
                        Dim mItem As DB.AiFmSysDataConfig.RebarRegexClass = projDBManage.SystemDb.GetRebarMatchItem("腰筋")
                        projDBManage.SystemDb.RebarStringChange.RebarStringChangeSub(value)
                        Dim lisString = value.ToArray.ToList
                        If lisString.Count > 2 Then
                            If lisString(0) = "G" OrElse lisString(0) = "N" Then
                                If IsNumeric(lisString(1)) Then
                                    Dim firstString As String = lisString(0) & "*"
                                    If lisString.Count > 1 Then
                                        Dim count = lisString.Count - 1
                                        For i As Integer = 1 To count
                                            firstString = firstString & lisString.Item(i)
                                        Next
                                        value = firstString
                                    End If
                                End If
                            End If
                        End If
                        Dim tempMatch As Match = Regex.Match(value, mItem.Value)
                        If tempMatch.Success Then
                            changeSidesteel = tempMatch.Value
                        Else
                            If value.Contains("Φ") Then
                                value = "G" & value
                                tempMatch = Regex.Match(value, mItem.Value)
                                If tempMatch.Success Then
                                    changeSidesteel = tempMatch.Value
                                Else
                                    If isNoEditAdding = False Then
                                        MsgBox(mItem.Explain, MsgBoxStyle.OkOnly, "提示")
                                    End If
                                    changeSidesteel = ""
                                End If
                            Else
                                If isNoEditAdding = False Then
                                    MsgBox(mItem.Explain, MsgBoxStyle.OkOnly, "提示")
                                End If
                                changeSidesteel = ""
                            End If
                        End If
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' Checked against the configured pattern stored under the key "抗震加密筋", and silent during
        ''' bulk loads like the other rebar setters.
        ''' </summary>
        <ComponentModel.DisplayName("拉筋")> Public Property Brace As String
            Get
                Return changeBrace
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then
                    changeBrace = ""
                Else
                    If value = "" Then
                        changeBrace = ""
                    Else
                        value = value.ToUpper
                        value = value.Replace("𠂇", "Φ")
                        Dim mItem As DB.AiFmSysDataConfig.RebarRegexClass = projDBManage.SystemDb.GetRebarMatchItem("抗震加密筋")
                        Dim tempMatch As Match = Regex.Match(value, mItem.Value)
                        If tempMatch.Success Then
                            changeBrace = tempMatch.Value
                        Else
                            If isNoEditAdding = False Then
                                MsgBox(mItem.Explain, MsgBoxStyle.OkOnly, "提示")
                            End If
                            changeBrace = ""
                        End If
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' 加密筋肢数
        ''' </summary>
        ''' <remarks></remarks>
        Public stirrupsNum As Integer = 2
    End Class

    ''' <summary>
    ''' Texts gathered from one label cell: mName is the text that passes the beam filter (the last
    ''' one wins if several do), and listRebarStr keeps every other text in cell order.
    ''' </summary>
    Private Class RebarData
        Public listRebarStr As New List(Of String)


        Public Property mName As String
    End Class

    ''' <summary>
    ''' Result of parsing one beam label in RecoSpanAndSize. Width starts at 0 and Height at 10, and
    ''' these defaults reach the grid when a label is recognised but its size is not.
    ''' </summary>
    Public Class BeamDim
        Public Name As String
        Public Width As Integer
        Public Height As Integer = 10


        Private pSpanNum As Integer = 1
        Private pSpanStr As String = "(1)"
        ''' <summary>
        ''' Setting SpanNum leaves SpanStr alone, but setting SpanStr recomputes SpanNum through
        ''' RegexClass.GetSpanNum, so when both are set the later SpanStr assignment decides
        ''' SpanNum.
        ''' </summary>
        Public Property SpanNum As Integer
            Get
                Return pSpanNum
            End Get
            Set(value As Integer)
                pSpanNum = value
            End Set
        End Property
        Public Property SpanStr As String
            Get
                Return pSpanStr
            End Get
            Set(value As String)
                pSpanNum = RegexClass.GetSpanNum(value)
                pSpanStr = value
            End Set
        End Property
        Public Property IsRecoSize As Boolean = False

    End Class

    ''' <summary>
    ''' Entry point of the command. It records the open flag, clears the drawing selection, starts
    ''' the box-pick command with this form as callback target and a count of 1, and hooks the
    ''' keyboard so Delete can clear grid cells.
    ''' </summary>
    Protected Overrides Function Executing(pCadObj As AxMxDrawXLib.AxMxDrawX, ParamArray inargs() As Object) As Boolean
        IsOpent = CBool(inargs(0))
        projDBManage.DrawingCadObj.ClearCurrentSelect()
        ExcuteCmdManager.DoCommand(New MyPickSelect(Me), Me, projUiManage.MainForm, False, 1)
        BelneVia.Hook.HookManager.AddHook(Me, AddressOf HookKeyDown)
        Return True
    End Function

    ''' <summary>
    ''' Delete clears every selected destination cell by writing "" through the BeamData setters,
    ''' which treat an empty string as a silent clear, so no message boxes appear. Other keys are
    ''' ignored.
    ''' </summary>
    Private Sub HookKeyDown(e As BelneVia.Hook.KeyBoardEventArgs)
        If e.KeyCode = Keys.Delete Then
            Dim emptyStr As String = ""
            Dim selCells = GridDestView.GetSelectedCells()
            For Each selCell In selCells
                Dim selBeamData As BeamData = CType(GridDestView.GetRow(selCell.RowHandle), BeamData)
                ' Column handles 0 to 10 follow BeamData's property order; adding or reordering
                ' properties shifts this mapping and the matching ones in the value-changed and
                ' save handlers.
                If selCell.Column.ColumnHandle = 0 Then
                    selBeamData.BeamName = emptyStr
                ElseIf selCell.Column.ColumnHandle = 1 Then
                    selBeamData.FloorNum = emptyStr
                ElseIf selCell.Column.ColumnHandle = 2 Then
                    selBeamData.RelativeElevation = emptyStr
                ElseIf selCell.Column.ColumnHandle = 3 Then
                    selBeamData.SectionSize = emptyStr
                ElseIf selCell.Column.ColumnHandle = 4 Then
                    selBeamData.Width = emptyStr
                ElseIf selCell.Column.ColumnHandle = 5 Then
                    selBeamData.Height = emptyStr
                ElseIf selCell.Column.ColumnHandle = 6 Then
                    selBeamData.JzUp = emptyStr
                ElseIf selCell.Column.ColumnHandle = 7 Then
                    selBeamData.JzDown = emptyStr
                ElseIf selCell.Column.ColumnHandle = 8 Then
                    selBeamData.Hooppj = emptyStr
                ElseIf selCell.Column.ColumnHandle = 9 Then
                    selBeamData.Sidesteel = emptyStr
                ElseIf selCell.Column.ColumnHandle = 10 Then
                    selBeamData.Brace = emptyStr
                End If
            Next
            ' The rows were changed behind the grid's back, so it has to be told to reread them.
            GridDestView.RefreshData()
        End If
    End Sub

    ''' <summary>
    ''' Name this command is identified by.
    ''' </summary>
    Public Overrides Function GetName() As String
        Return "BeamTableChange"
    End Function

    ''' <summary>
    ''' The destination grid is bound once to filterLisBeamData; later code refills that same list
    ''' in place and calls RefreshDataSource, so it must never be replaced by a new list. Resetting
    ''' addID makes the first label or hand-added row get ID -1.
    ''' </summary>
    Private Sub TableDlg_Load(sender As Object, e As EventArgs) Handles Me.Load
        projUiManage.GuidanceTool.SetInfo("请框选梁表格区域")
        GridDestView.OptionsView.ColumnAutoWidth = False
        GridDest.DataSource = filterLisBeamData
        addID = 0
    End Sub

    ''' <summary>
    ''' Starts another box pick with the count reported by the last callback; its results are
    ''' appended to the existing rows rather than replacing them.
    ''' </summary>
    Private Sub SimpleButton5_Click(sender As Object, e As EventArgs) Handles SimpleButton5.Click
        projDBManage.DrawingCadObj.ClearCurrentSelect()
        ExcuteCmdManager.DoCommand(New MyPickSelect(Me), Me, False, selNum)
    End Sub

    ''' <summary>
    ''' Each item of pickBox is the entity list of one picked box. A box whose cells all pass the
    ''' beam filter becomes label rows parsed by RecoSpanAndSize and matchRebarValue; any other box
    ''' is laid out as a table through TableCurrency.DoTable and Loadgrdsrc. Label rows from all
    ''' boxes are sorted by name, turned into BeamData with negative IDs and appended to LisBeamData
    ''' before the destination grid is refreshed.
    ''' </summary>
    Public Sub PickBoxChange(pickBox As Collection, listPolylineHandle As List(Of String))
        Try
            Dim beamFilter As FilterClass = FilterClassUtil.GetBeamTypeFilter(False)
            Dim lisRebarData As New List(Of RebarData)
            ' Kept so FormClosed can erase these temporary outlines.
            listHandle.AddRange(listPolylineHandle)
            For Each item As Object In pickBox
                Dim selObjs As List(Of Object) = CType(item, List(Of Object))
                Dim boxStart As Integer = lisRebarData.Count
                ' listCells is a field and is overwritten for each box; Loadgrdsrc reads it, so at
                ' that point it holds the current box's cells.
                listCells = PickBoxData(selObjs)
                For Each aCell In listCells
                    ' A cell counts as a label only if its whole text passes the filter. Inside
                    ' it, the text that passes is the name and the rest are rebar strings.
                    If beamFilter.Contains(aCell.Text, Nothing) Then
                        Dim aRebarData As New RebarData
                        For Each tObj In aCell.tObjs
                            If beamFilter.Contains(tObj.TextStr, Nothing) Then
                                aRebarData.mName = tObj.TextStr
                            Else
                                aRebarData.listRebarStr.Add(tObj.TextStr)
                            End If
                        Next
                        lisRebarData.Add(aRebarData)
                    End If
                Next
                ' Only the label cells added for this box are counted. A box whose cells do not
                ' all pass the filter drops its own labels and goes down the table path.
                If Not lisRebarData.Count - boxStart = listCells.Count Then
                    ' Example: a box yielding 5 cells, 3 of which pass the filter, adds 3 labels.
                    ' Since 3 ≠ 5, those 3 are removed and the box is read as a table. A box with
                    ' no cells gives 0 = 0 and adds nothing.
                    lisRebarData.RemoveRange(boxStart, lisRebarData.Count - boxStart)
                    ' DoTable receives the cells, the RbHTable check state, the value 2, and the
                    ' fields XMaxColumnCount and xtable that Loadgrdsrc reads next. The row array
                    ' is sized XMaxColumnCount + 2 to leave room for the number and delete
                    ' columns.
                    TableCurrency.DoTable(RbHTable.Checked, 2, XMaxColumnCount, xtable, listCells)
                    Loadgrdsrc(XMaxColumnCount + 2)
                End If
            Next
            ' Sorting runs only when there is something to sort; label order across all boxes then
            ' follows mName.
            If lisRebarData.Count > 0 Then lisRebarData = CType(BelneVia.Sort.SortObjClass.SortObject(lisRebarData, "mName"), List(Of RebarData))
            For Each aRebarData In lisRebarData
                addID -= 1
                Dim newBeamData As New BeamData
                newBeamData.Visible = True
                newBeamData.ID = addID
                Dim aBeamDim As New BeamDim
                ' When the label is not recognised, the raw text becomes the name and width and
                ' height stay empty. When it is recognised, the parsed name and the BeamDim width
                ' and height are used, which are "0" and "10" if no size was found.
                If Not RecoSpanAndSize(aRebarData.mName, aBeamDim) Then
                    newBeamData.BeamName = aRebarData.mName
                Else
                    newBeamData.BeamName = aBeamDim.Name
                    newBeamData.Width = CStr(aBeamDim.Width)
                    newBeamData.Height = CStr(aBeamDim.Height)
                End If
                ' Each rebar string is routed by content. A string that a half-width or full-width
                ' semicolon splits into exactly two parts gives top bars from the first part and
                ' bottom bars from the second; any other split count is ignored. Anything else is
                ' tried as side bars, then stirrups, then top bars, and the first match wins. The
                ' Hooppj setter parses the "-N肢" suffix added by matchRebarValue back into
                ' stirrupsNum.
                For Each rebarStr In aRebarData.listRebarStr
                    If rebarStr.Contains(";") Then
                        Dim splitStr() As String = rebarStr.Split(";"c)
                        If splitStr.Count = 2 Then
                            Dim upStr As String = ""
                            Dim downStr As String = ""
                            If matchRebarValue("上部通长筋", splitStr(0), upStr) Then newBeamData.JzUp = upStr
                            If matchRebarValue("下部通长筋", splitStr(1), downStr) Then newBeamData.JzDown = downStr
                        End If
                    ElseIf rebarStr.Contains("；") Then
                        Dim splitStr() As String = rebarStr.Split("；"c)
                        If splitStr.Count = 2 Then
                            Dim upStr As String = ""
                            Dim downStr As String = ""
                            If matchRebarValue("上部通长筋", splitStr(0), upStr) Then newBeamData.JzUp = upStr
                            If matchRebarValue("下部通长筋", splitStr(1), downStr) Then newBeamData.JzDown = downStr
                        End If
                    Else
                        Dim mStr As String = ""
                        If matchRebarValue("腰筋", rebarStr, mStr) Then
                            newBeamData.Sidesteel = mStr
                        ElseIf matchRebarValue("箍筋", rebarStr, mStr) Then
                            newBeamData.Hooppj = mStr
                        ElseIf matchRebarValue("上部通长筋", rebarStr, mStr) Then
                            newBeamData.JzUp = mStr
                        End If
                    End If
                Next
                ' Label rows are visible and have negative IDs, so InitLisBeamData never
                ' overwrites them.
                LisBeamData.Add(newBeamData)
            Next
            Loadgrddest()
        Catch ex As Exception
            IsOpent = False
            MsgBox(ex.Message & ex.StackTrace, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Parses a beam label, such as a name followed by a span bracket and a size, into dimData.
    ''' Returns False for the header words "梁号" and "编号" and whenever a bracket-based branch finds
    ''' no usable bracket. A True result does not mean a size was found; IsRecoSize tells that.
    ''' </summary>
    Public Function RecoSpanAndSize(value As String, ByRef dimData As BeamDim) As Boolean
        value = value.Trim()
        If value = "梁号" OrElse value = "编号" Then
            Return False
        Else
            ' The text between the first "(" and ")" is taken, and a stirrup suffix that repeats
            ' it, "-" & text & "肢", is removed before parsing.
            Dim bracketStr As String = Regex.Match(value, "(?<=[(])[^)]*(?=[)])").Value
            If bracketStr <> "" Then value = value.Replace("-" & bracketStr & "肢", "")
            ' Full-width brackets are handed to RegexClass.Replace with "-" and "肢" as
            ' replacements, the same pairing matchRebarValue uses for rebar text.
            value = RegexClass.Replace(value, {"（", "）"}, {"-", "肢"})
            ' Everything from the first comma or semicolon, half- or full-width, is dropped:
            ' "KL2(3) 250x500,A8@100" is parsed as "KL2(3) 250x500".
            If Regex.IsMatch(value, "[,，;；]") Then
                Dim splitChar As Char = CChar(Regex.Match(value, "[,，;；]").Value)
                Dim splitIndex As Integer = value.IndexOf(splitChar)
                value = value.Substring(0, splitIndex)
            End If
            Dim regexObj As New RegexClass
            ' The four RegexClass patterns are tried in order, and the first match picks the
            ' branch. Branches 1 and 3 and the fallback need span content from
            ' GetBracketContentByBeam and take the name as the text before the first bracket.
            ' Branch 2 takes the text with the size removed as the name. Branch 4 keeps the whole
            ' text as the name.
            If regexObj.Regex1.IsMatch(value) Then
                If Not regexObj.GetBracketContentByBeam(value, dimData.SpanNum, dimData.SpanStr) Then Return False
                ' A half-width bracket is searched for first, then a full-width one; with neither,
                ' the label is rejected even though the span was already read.
                Dim bracketIndex As Integer = value.IndexOf("("c)
                If bracketIndex = -1 Then bracketIndex = value.IndexOf("（"c)
                If bracketIndex = -1 Then Return False
                Dim nameStr As String = value.Substring(0, bracketIndex).Trim()
                dimData.Name = nameStr
                ' Size text comes from GetSizeStr and is split into two numbers. Width and height
                ' are overwritten, and IsRecoSize set, only when SplitSizeStr succeeds; CInt
                ' rounds the values.
                Dim sizeStr As String = regexObj.GetSizeStr(value)
                Dim sizeWidth As Double, sizeHeight As Double
                If RegexClass.SplitSizeStr(sizeStr, sizeWidth, sizeHeight) Then
                    dimData.IsRecoSize = True
                    dimData.Width = CInt(sizeWidth)
                    dimData.Height = CInt(sizeHeight)
                End If
            ElseIf regexObj.Regex2.IsMatch(value) Then
                Dim sizeStr As String = regexObj.GetSizeStr(value)
                Dim sizeWidth As Double, sizeHeight As Double
                If RegexClass.SplitSizeStr(sizeStr, sizeWidth, sizeHeight) Then
                    dimData.IsRecoSize = True
                    dimData.Width = CInt(sizeWidth)
                    dimData.Height = CInt(sizeHeight)
                End If
                ' Here the size string is removed from the label and the rest is the name, so a
                ' label without a bracket can still be recognised.
                Dim nameStr As String = value.Replace(sizeStr, "").Trim()
                dimData.Name = nameStr
            ElseIf regexObj.Regex3.IsMatch(value) Then
                If Not regexObj.GetBracketContentByBeam(value, dimData.SpanNum, dimData.SpanStr) Then Return False
                Dim bracketIndex As Integer = value.IndexOf("("c)
                If bracketIndex = -1 Then bracketIndex = value.IndexOf("（"c)
                If bracketIndex = -1 Then Return False
                Dim nameStr As String = value.Substring(0, bracketIndex).Trim()
                dimData.Name = nameStr
                Dim sizeStr As String = regexObj.GetSizeStr(value)
                Dim sizeWidth As Double, sizeHeight As Double
                If RegexClass.SplitSizeStr(sizeStr, sizeWidth, sizeHeight) Then
                    dimData.IsRecoSize = True
                    dimData.Width = CInt(sizeWidth)
                    dimData.Height = CInt(sizeHeight)
                End If
            ElseIf regexObj.Regex4.IsMatch(value) Then
                Dim nameStr As String = value.Trim()
                dimData.Name = nameStr
                ' XL names get a span count of 1 and span text "XL"; because SpanStr is set
                ' second, SpanNum ends as whatever GetSpanNum gives for "XL".
                If nameStr.Contains("XL") Then
                    dimData.SpanNum = 1
                    dimData.SpanStr = "XL"
                End If
            Else
                ' Fallback: the text must contain upper-case letters followed by digits. The match
                ' is case-sensitive and the text is not upper-cased first, so a lower-case label
                ' fails here.
                Dim otherRegex As New Regex("[A-Z]+\d+")
                If Not otherRegex.IsMatch(value) Then Return False
                If Not regexObj.GetBracketContentByBeam(value, dimData.SpanNum, dimData.SpanStr) Then Return False
                Dim bracketIndex As Integer = value.IndexOf("("c)
                If bracketIndex = -1 Then bracketIndex = value.IndexOf("（"c)
                If bracketIndex = -1 Then Return False
                Dim nameStr As String = value.Substring(0, bracketIndex).Trim()
                dimData.Name = nameStr
                Dim sizeStr As String = regexObj.GetSizeStr(value)
                Dim sizeWidth As Double, sizeHeight As Double
                If RegexClass.SplitSizeStr(sizeStr, sizeWidth, sizeHeight) Then
                    dimData.IsRecoSize = True
                    dimData.Width = CInt(sizeWidth)
                    dimData.Height = CInt(sizeHeight)
                End If
            End If
            Return True
        End If
    End Function

    ''' <summary>
    ''' Normalises one rebar string and tests it against the configured pattern for rebarName. On
    ''' success, mStr receives the matched substring (with "-N肢" appended for stirrups) and True is
    ''' returned. Null, empty or "无" input, and any non-match, set mStr to "" and return False.
    ''' </summary>
    Public Function matchRebarValue(rebarName As String, value As String, ByRef mStr As String) As Boolean
        If Not (Not String.IsNullOrEmpty(value) AndAlso value <> "") OrElse value = "无" Then
            mStr = ""
            Return False
        Else
            value = value.ToUpper()
            ' Full-width brackets become "-" and "肢", so "A8@100（4）" reads as "A8@100-4肢"; 𠂇 and
            ' the text "%%132" are both replaced by Φ.
            value = value.Replace("（", "-")
            value = value.Replace("）", "肢")
            value = value.Replace("𠂇", "Φ")
            value = value.Replace("%%132", "Φ")
            ' For this kind, dashes and "肢" are removed altogether, so a bracketed count merges
            ' into the text.
            If rebarName = "抗震加密筋" Then
                value = value.Replace("-", "")
                value = value.Replace("肢", "")
            End If
            Dim mItem As DB.AiFmSysDataConfig.RebarRegexClass = projDBManage.SystemDb.GetRebarMatchItem(rebarName)
            ' Default leg count used when a stirrup string carries no "-N肢" suffix.
            Dim stirrupsNum As Integer = 2
            projDBManage.SystemDb.RebarStringChange.RebarStringChangeSub(value)
            Dim tempMatch As Match
            If rebarName = "箍筋" Then
                Dim lisChar As List(Of Char) = value.ToList()
                ' A stirrup string longer than 2 characters that starts with a digit must have a
                ' digit second: "4A8@100" is rejected outright, while "10A8@100" goes on.
                If lisChar.Count > 2 Then
                    If IsNumeric(lisChar(0)) Then
                        If Not IsNumeric(lisChar(1)) Then
                            mStr = ""
                            Return False
                        End If
                    End If
                End If
                ' The "-N肢" suffix is cut out and its number kept, so "A8@100-4肢" is matched as
                ' "A8@100" and reported as "A8@100-4肢"; without a suffix the result ends in "-2肢".
                Dim numMatch As Match = Regex.Match(value, "[-]\d+[肢]")
                If numMatch.Success Then
                    Dim numStr As String = numMatch.Value
                    value = value.Replace(numStr, "")
                    Dim intMatch As Match = Regex.Match(numStr, "\d+")
                    If intMatch.Success Then stirrupsNum = CInt(intMatch.Value)
                End If
            ElseIf rebarName = "腰筋" Then
                ' Side bars get the same "*" insertion as the Sidesteel setter: "N4C12" is tested
                ' as "N*4C12".
                Dim lisString = value.ToArray.ToList
                If lisString.Count > 2 Then
                    If lisString(0) = "G" OrElse lisString(0) = "N" Then
                        If IsNumeric(lisString(1)) Then
                            Dim firstString As String = lisString(0) & "*"
                            If lisString.Count > 1 Then
                                Dim count = lisString.Count - 1
                                For i As Integer = 1 To count
                                    firstString = firstString & lisString.Item(i)
                                Next
                                value = firstString
                            End If
                        End If
                    End If
                End If
            End If
            ' Normalisation can leave nothing, for example a stirrup string that was only a
            ' suffix; that counts as no match.
            If value = "" Then
                mStr = ""
                Return False
            Else
                tempMatch = Regex.Match(value, mItem.Value)
                If tempMatch.Success Then
                    mStr = tempMatch.Value
                    If rebarName = "箍筋" Then mStr = mStr & "-" & stirrupsNum & "肢"
                    Return True
                Else
                    ' A text containing Φ that fails the pattern is retried once with "G" in
                    ' front, for stirrups and side bars alike.
                    If value.Contains("Φ") Then
                        value = "G" & value
                        tempMatch = Regex.Match(value, mItem.Value)
                        If tempMatch.Success Then
                            mStr = tempMatch.Value
                            If rebarName = "箍筋" Then mStr = mStr & "-" & stirrupsNum & "肢"
                            Return True
                        Else
                            mStr = ""
                            Return False
                        End If
                    Else
                        mStr = ""
                        Return False
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Turns the entities of one box into table cells. Polylines are kept as grid lines, texts are
    ''' moved to their centre points and duplicates are dropped, and ComTableServer builds the cells
    ''' from both lists. Entities with no mapped graphic are skipped.
    ''' </summary>
    Private Function PickBoxData(selobj As List(Of Object)) As List(Of Cell)
        Dim lisText As New List(Of CadLib.TextObjectBlock)
        Dim lisPolyLine As New List(Of CadLib.PolyLineBlock)
        Dim tableServer As ComTableServer
        Dim lisCell As List(Of Cell)
        For i As Integer = 0 To selobj.Count - 1
            Dim ent As MxDrawEntity = CType(selobj(i), MxDrawEntity)
            Dim graphic As CadLib.GraphicsBlock = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(ent)
            If graphic Is Nothing Then
                Continue For
            End If
            If TypeOf graphic Is CadLib.PolyLineBlock Then
                lisPolyLine.Add(CType(graphic, CadLib.PolyLineBlock))
            ElseIf TypeOf graphic Is CadLib.TextObjectBlock Then
                Dim textObj As CadLib.TextObjectBlock = CType(graphic, CadLib.TextObjectBlock)
                TableCurrency.ChangeTextPtToCenter(textObj)
                projDBManage.SystemDb.RebarStringChange.RebarStringChangeSub(textObj.TextStr)
                Dim isExist As Boolean = False
                For Each existText In lisText
                    ' Two texts count as one if their strings are equal and their converted
                    ' positions differ by less than 2 in both X and Y. "KL1" at (100, 50) and
                    ' again at (101.5, 50.8) keeps only the first, while a copy at (103, 50) is
                    ' kept.
                    If existText.TextStr = textObj.TextStr AndAlso Math.Abs(existText.X - textObj.X) < 2 AndAlso Math.Abs(existText.Y - textObj.Y) < 2 Then isExist = True
                Next
                If Not isExist Then lisText.Add(textObj)
            End If
        Next
        tableServer = New ComTableServer(lisPolyLine, lisText)
        lisCell = tableServer.GetAllTextCells()
        Return lisCell
    End Function

    ''' <summary>
    ''' Appends the current table to grdSrcData and rebuilds its BeamData. Rows run from 1 to the
    ''' RowIndex of the first cell in the row collection added last to xtable. A row number missing
    ''' from xtable becomes an empty row, so a table with rows "1", "2" and "4" gives four grid rows
    ''' with the third blank. Each grid row gets a BeamData whose ID is the index Rows.Add returned,
    ''' which is what links the two grids.
    ''' </summary>
    Private Sub Loadgrdsrc(maxColumn As Integer)
        isNoEditAdding = True
        If listCells Is Nothing OrElse listCells.Count = 0 Then Return
        If xtable Is Nothing OrElse xtable.Count = 0 Then Return
        InitdgvColumn(TableCurrency.BeamColumnHeaders, XMaxColumnCount)
        Dim lastRow As Collection = CType(xtable(xtable.Count), Collection)
        Dim rowCount As Integer = CType(lastRow(1), Cell).RowIndex
        For i As Integer = 1 To rowCount
            Dim rowValues(maxColumn) As Object
            ' Row numbers continue after rows from earlier boxes, since they count the rows
            ' already in the grid.
            Dim rowNum As Integer = grdSrcData.Rows.Count + 1
            rowValues(0) = rowNum.ToString()
            rowValues(1) = False
            Dim rowIndex As Integer
            Dim newBeamData As BeamData
            If Not xtable.Contains(i.ToString()) Then
                For j As Integer = 2 To XMaxColumnCount + 2
                    rowValues(j) = ""
                Next
            Else
                Dim rowCells As Collection = CType(xtable(i.ToString()), Collection)
                For j As Integer = 1 To rowCells.Count
                    ' Cell ColumnIndex values are used directly as grid column positions, so they
                    ' have to start at 2 to leave the number and delete columns alone.
                    rowValues(CType(rowCells(j), Cell).ColumnIndex) = CType(rowCells(j), Cell).Text
                Next
            End If
            rowIndex = grdSrcData.Rows.Add(rowValues)
            newBeamData = New BeamData
            newBeamData.ID = rowIndex
            LisBeamData.Add(newBeamData)
        Next
        ' Once the rows are in, headers are guessed, TableCurrency.KcheckDelect runs over the
        ' grid, and InitLisBeamData fills the new BeamData entries.
        SetColumnHeader()
        TableCurrency.KcheckDelect(NoNeedRow, grdSrcData)
        InitLisBeamData()
        isNoEditAdding = False
    End Sub

    ''' <summary>
    ''' Guesses column headers once. headerCollection is read back by column index as a string and
    ''' written into the data column headers. IsMatch then blocks further guessing until
    ''' SpbClear_Click resets it, so later boxes keep the existing headers.
    ''' </summary>
    Private Sub SetColumnHeader()
        If IsMatch Then Return
        Dim headerCollection As New Collection
        TableCurrency.GetHeaderColumn1(TableCurrency.BeamRegularColumnValues, TableCurrency.BeamColumnHeaders, grdSrcData, headerCollection, NoNeedRow)
        IsMatch = True
        For i As Integer = 2 To grdSrcData.ColumnCount - 1
            If headerCollection.Contains(i.ToString()) Then CType(grdSrcData.Columns(i), DataGridViewTextBoxColumn).HeaderText = headerCollection(i.ToString()).ToString()
        Next
        ' Rebuilds the header drop-down lists so they offer only names still unused.
        LoadColumHeader()
    End Sub

    ''' <summary>
    ''' Builds the source grid columns only when it has none. Column 0 holds the row number and
    ''' column 1 the delete check box, followed by ColumnCount drop-list columns whose headers list
    ''' every beam header name and report a choice to SelectedIndexChanged. Later tables reuse these
    ''' columns, and a count of 0 leaves the grid empty.
    ''' </summary>
    Private Sub InitdgvColumn(columnNames() As String, ColumnCount As Integer)
        If grdSrcData.ColumnCount > 0 Then Return
        grdSrcData.Columns.Clear()
        If ColumnCount = 0 Then Return
        Dim numColumn As New DataGridViewTextBoxColumn
        numColumn.SortMode = DataGridViewColumnSortMode.NotSortable
        numColumn.HeaderText = "*"
        numColumn.Width = 40
        grdSrcData.Columns.Add(numColumn)
        Dim checkColumn As New DataGridViewCheckBoxColumn
        checkColumn.HeaderText = "删除"
        checkColumn.Width = 40
        grdSrcData.Columns.Add(checkColumn)
        For i As Integer = 0 To ColumnCount - 1
            Dim dropColumn As DataGridViewTextBoxColumn = New DataGridViewDropList.DataGridViewDropListTextBoxColumn()
            If TypeOf dropColumn.HeaderCell Is DataGridViewDropList.DataGridViewDropListColumnHeader Then
                Dim dropHeader As DataGridViewDropList.DataGridViewDropListColumnHeader = CType(dropColumn.HeaderCell, DataGridViewDropList.DataGridViewDropListColumnHeader)
                For j As Integer = 0 To columnNames.Length - 1
                    dropHeader.dropDownListBox.Items.Add(columnNames(j))
                Next
                AddHandler dropHeader.dropDownListBox.SelectedIndexChanged, AddressOf SelectedIndexChanged
            End If
            dropColumn.Width = 120
            grdSrcData.Columns.Add(dropColumn)
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds every table-derived BeamData from the current grid and header assignment.
    ''' headerIndex maps each name in BeamColumnHeaders to its position plus 2, and values 2 to 12
    ''' select BeamName through Brace in that order. The header array must therefore keep that order
    ''' and hold no duplicate names, which Collection.Add would reject. Only data columns with
    ''' non-empty header text are read.
    ''' </summary>
    Private Sub InitLisBeamData()
        isNoEditAdding = True
        If grdSrcData.Rows Is Nothing Then Return
        Dim headerIndex As New Collection
        For i As Integer = 0 To TableCurrency.BeamColumnHeaders.Length - 1
            headerIndex.Add(i + 2, TableCurrency.BeamColumnHeaders(i))
        Next
        Dim validColumns As New Collection
        For i As Integer = 2 To grdSrcData.ColumnCount - 1
            Dim columnHeader As String = grdSrcData.Columns(i).HeaderText
            If columnHeader.Length > 0 Then validColumns.Add(i)
        Next
        For rowIndex As Integer = 0 To grdSrcData.Rows.Count - 1
            For Each aBeamData In LisBeamData
                ' Each row is matched to the BeamData with the same ID. Negative IDs never match,
                ' so label and hand-added rows are untouched, and a row whose BeamData was deleted
                ' is not recreated.
                If aBeamData.ID = rowIndex Then
                    ' All fields are cleared first so a column that lost its header also loses its
                    ' value; the setters run with isNoEditAdding raised and so stay silent.
                    aBeamData.BeamName = Nothing
                    aBeamData.FloorNum = Nothing
                    aBeamData.RelativeElevation = Nothing
                    aBeamData.SectionSize = Nothing
                    aBeamData.Width = Nothing
                    aBeamData.Height = Nothing
                    aBeamData.JzUp = Nothing
                    aBeamData.JzDown = Nothing
                    aBeamData.Hooppj = Nothing
                    aBeamData.Sidesteel = Nothing
                    aBeamData.Brace = Nothing
                    If Not TableCurrency.IsNeedRow(grdSrcData.Rows(rowIndex), validColumns) Then
                        aBeamData.Visible = False
                    Else
                        aBeamData.Visible = True
                    End If
                    For j As Integer = 1 To validColumns.Count
                        Dim columnIndex As Integer = CInt(validColumns(j))
                        Dim headerText As String = grdSrcData.Columns(columnIndex).HeaderText
                        ' Columns headed with a name not in the list, such as "未匹配", are skipped;
                        ' when two columns carry the same name, the later one wins.
                        If Not headerIndex.Contains(headerText) Then
                            Continue For
                        End If
                        ' Example: a column headed with BeamColumnHeaders(3) maps to 5 and feeds
                        ' SectionSize.
                        If CInt(headerIndex(headerText)) = 2 Then
                            aBeamData.BeamName = CStr(grdSrcData.Rows(rowIndex).Cells(CInt(validColumns(j))).Value)
                        ElseIf CInt(headerIndex(headerText)) = 3 Then
                            aBeamData.FloorNum = CStr(grdSrcData.Rows(rowIndex).Cells(CInt(validColumns(j))).Value)
                        ElseIf CInt(headerIndex(headerText)) = 4 Then
                            aBeamData.RelativeElevation = CStr(grdSrcData.Rows(rowIndex).Cells(CInt(validColumns(j))).Value)
                        ElseIf CInt(headerIndex(headerText)) = 5 Then
                            aBeamData.SectionSize = CStr(grdSrcData.Rows(rowIndex).Cells(CInt(validColumns(j))).Value)
                        ElseIf CInt(headerIndex(headerText)) = 6 Then
                            aBeamData.Width = CStr(grdSrcData.Rows(rowIndex).Cells(CInt(validColumns(j))).Value)
                        ElseIf CInt(headerIndex(headerText)) = 7 Then
                            aBeamData.Height = CStr(grdSrcData.Rows(rowIndex).Cells(CInt(validColumns(j))).Value)
                        ElseIf CInt(headerIndex(headerText)) = 8 Then
                            aBeamData.JzUp = CStr(grdSrcData.Rows(rowIndex).Cells(CInt(validColumns(j))).Value)
                        ElseIf CInt(headerIndex(headerText)) = 9 Then
                            aBeamData.JzDown = CStr(grdSrcData.Rows(rowIndex).Cells(CInt(validColumns(j))).Value)
                        ElseIf CInt(headerIndex(headerText)) = 10 Then
                            aBeamData.Hooppj = CStr(grdSrcData.Rows(rowIndex).Cells(CInt(validColumns(j))).Value)
                        ElseIf CInt(headerIndex(headerText)) = 11 Then
                            aBeamData.Sidesteel = CStr(grdSrcData.Rows(rowIndex).Cells(CInt(validColumns(j))).Value)
                        ElseIf CInt(headerIndex(headerText)) = 12 Then
                            aBeamData.Brace = CStr(grdSrcData.Rows(rowIndex).Cells(CInt(validColumns(j))).Value)
                        End If
                    Next
                    Exit For
                End If
            Next
        Next
        isNoEditAdding = False
    End Sub

    ''' <summary>
    ''' The check box is toggled by hand and written back before InitLisBeamData runs, so the
    ''' rebuild reads the new state; clicks on other cells do nothing. Ischeck keeps the last
    ''' toggled value.
    ''' </summary>
    Private Sub grdSrcData_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdSrcData.CellContentClick
        If sender Is Nothing Then Return
        Dim curCell As DataGridViewCell = CType(sender, DataGridView).CurrentCell
        If Not TypeOf curCell Is DataGridViewCheckBoxCell Then Return
        Dim checkCell As DataGridViewCheckBoxCell = CType(curCell, DataGridViewCheckBoxCell)
        checkCell.Value = Not CBool(checkCell.Value)
        InitLisBeamData()
        Loadgrddest()
        Ischeck = CBool(checkCell.Value)
    End Sub

    ''' <summary>
    ''' Fired by a header drop-down. After a real choice the header lists are refreshed and both
    ''' grids rebuilt; a cleared selection is ignored.
    ''' </summary>
    Private Sub SelectedIndexChanged(sender As Object, e As EventArgs)
        Dim listBox As DataGridViewDropList.FilterListBox = CType(sender, DataGridViewDropList.FilterListBox)
        If listBox.SelectedItem Is Nothing Then Return
        LoadColumHeader()
        InitLisBeamData()
        Loadgrddest()
    End Sub

    ''' <summary>
    ''' Keeps each beam header name on at most one column. Starting from all names, each name
    ''' already used by a data column is taken out, and a column whose header is not in the list, or
    ''' repeats a name already taken, is renamed "未匹配". Every drop-down then lists "未匹配" plus the
    ''' unused names. With names A, B, C and columns headed B and "x", "x" becomes "未匹配" and each
    ''' list offers "未匹配", A and C.
    ''' </summary>
    Private Sub LoadColumHeader()
        Dim headers As New Collection
        For i As Integer = 0 To TableCurrency.BeamColumnHeaders.Length - 1
            headers.Add(TableCurrency.BeamColumnHeaders(i), TableCurrency.BeamColumnHeaders(i))
        Next
        If grdSrcData.ColumnCount > 2 Then
            For i As Integer = 2 To grdSrcData.ColumnCount - 1
                Dim headerText As String = grdSrcData.Columns(i).HeaderText
                If headers.Contains(headerText) Then
                    headers.Remove(headerText)
                Else
                    grdSrcData.Columns(i).HeaderText = "未匹配"
                End If
            Next
        End If
        For i As Integer = 2 To grdSrcData.ColumnCount - 1
            ' The cast assumes every column from index 2 up was created by InitdgvColumn with a
            ' drop-list header.
            Dim dropHeader As DataGridViewDropList.DataGridViewDropListColumnHeader = CType(CType(grdSrcData.Columns(i), DataGridViewTextBoxColumn).HeaderCell, DataGridViewDropList.DataGridViewDropListColumnHeader)
            dropHeader.dropDownListBox.Items.Clear()
            dropHeader.dropDownListBox.Items.Add("未匹配")
            For j As Integer = 1 To headers.Count
                dropHeader.dropDownListBox.Items.Add(headers(j))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Refills the bound list in place with the visible rows, in LisBeamData order, and asks the
    ''' grid to reread it; the flag keeps the setters silent while the grid reads rows.
    ''' </summary>
    Private Sub Loadgrddest()
        isNoEditAdding = True
        filterLisBeamData.Clear()
        For Each aBeamData In LisBeamData
            If aBeamData.Visible Then filterLisBeamData.Add(aBeamData)
        Next
        GridDest.RefreshDataSource()
        isNoEditAdding = False
    End Sub

    ''' <summary>
    ''' Drops the source grid columns so the next table rebuilds them, empties all rows and failure
    ''' marks, and resets IsMatch so headers are guessed again.
    ''' </summary>
    Private Sub SpbClear_Click(sender As Object, e As EventArgs) Handles SpbClear.Click
        grdSrcData.Columns.Clear()
        LisBeamData.Clear()
        lisNoSuccessId.Clear()
        Loadgrddest()
        IsMatch = False
    End Sub

    ''' <summary>
    ''' Saves the destination grid as beam symbols. Each row becomes a DB.BeamSymbol, and rows
    ''' missing a name, floors, width or height are reported by their 1-based number and marked in
    ''' lisNoSuccessId. Each remaining symbol is handled once per floor id: a beam with the same
    ''' name, width, height and floor is queued for the overwrite dialog, and anything else is
    ''' created. UI refresh is switched off for the whole run.
    ''' </summary>
    Private Sub SpbSaveData_Click(sender As Object, e As EventArgs) Handles SpbSaveData.Click
        projDBManage.MxDraw.RefreshParam.IsRefreshUI = False
        Dim lisBeamSymbol As New List(Of DB.BeamSymbol)
        TableToXml.Clear()
        lisNoSuccessId.Clear()
        Dim lisErrorMsg As New List(Of String)
        Dim successCount As Integer
        Dim lisXSymble As List(Of XDbSymble.XSymble)
        Dim lisExistBeam As List(Of KeyValuePair(Of DB.BeamSymbol, Integer))
        Dim coverCount As Integer
        ' Rows are read in grid order, so reported row numbers match the 1-based indicators from
        ' CustomDrawRowIndicator and the highlighting in CustomDrawCell.
        For i As Integer = 0 To GridDestView.RowCount - 1
            Dim aBeamSymbol As New DB.BeamSymbol
            Dim hasSize As Boolean = False
            Dim hasWidth As Boolean = False
            Dim hasHeight As Boolean = False
            For j As Integer = 0 To GridDestView.Columns.Count - 1
                If GridDestView.GetRowCellValue(i, GridDestView.Columns(j)) IsNot Nothing Then
                    Dim cellValue As String = CStr(GridDestView.GetRowCellValue(i, GridDestView.Columns(j)))
                    If j = 0 Then
                        aBeamSymbol.Name = cellValue
                    ElseIf j = 1 Then
                        aBeamSymbol.FloorNum = cellValue
                    ElseIf j = 2 Then
                        aBeamSymbol.RelativeElevation = cellValue
                    ElseIf j = 3 Then
                        aBeamSymbol.SectionSize = cellValue
                        hasSize = True
                    ElseIf j = 4 Then
                        ' Only the first run of digits counts: "300mm" gives 300, and a cell with
                        ' no digits leaves the width unset and hasWidth False.
                        Dim widthStr As String = Regex.Match(cellValue, "\d+").Value
                        If widthStr <> "" Then
                            aBeamSymbol.Width = CInt(widthStr)
                            hasWidth = True
                        End If
                    ElseIf j = 5 Then
                        Dim heightStr As String = Regex.Match(cellValue, "\d+").Value
                        If heightStr <> "" Then
                            aBeamSymbol.Height = CInt(heightStr)
                            hasHeight = True
                        End If
                    ElseIf j = 6 Then
                        aBeamSymbol.JzUp = cellValue
                    ElseIf j = 7 Then
                        aBeamSymbol.JzDown = cellValue
                    ElseIf j = 8 Then
                        aBeamSymbol.Hooppj = cellValue
                    ElseIf j = 9 Then
                        aBeamSymbol.Sidesteel = cellValue
                    ElseIf j = 10 Then
                        aBeamSymbol.Brace = cellValue
                    End If
                End If
            Next
            ' The three flags and size values go to TableCurrency.SizeBd before validation, and
            ' the floor text is turned back into ids by changeFloorStrToId.
            TableCurrency.SizeBd(hasSize, hasWidth, hasHeight, aBeamSymbol.SectionSize, aBeamSymbol.Width, aBeamSymbol.Height)
            aBeamSymbol.FloorNum = TableCurrency.changeFloorStrToId(aBeamSymbol.FloorNum)
            If aBeamSymbol.Name Is Nothing Or aBeamSymbol.Name = "" Or aBeamSymbol.FloorNum = "" Or aBeamSymbol.Height = 0 Or aBeamSymbol.Width = 0 Then
                lisErrorMsg.Add("第" & (i + 1) & "行数据不完整")
                lisNoSuccessId.Add(i + 1)
            Else
                ' TableToXml maps the symbol's hash code to its grid row, so later per-floor
                ' failures can be reported against that row.
                TableToXml.Add(aBeamSymbol.GetHashCode(), i)
                lisBeamSymbol.Add(aBeamSymbol)
            End If
        Next
        successCount = 0
        lisXSymble = projDBManage.MxDraw.GetXSymbleOfType("Beam")
        lisExistBeam = New List(Of KeyValuePair(Of DB.BeamSymbol, Integer))
        For Each aBeamSymbol In lisBeamSymbol
            ' A row whose converted floors read "3,5" yields two beams and adds 2 to successCount
            ' when both are created. An empty id reports the row as incomplete and skips its
            ' remaining floors.
            Dim floorIds() As String = aBeamSymbol.FloorNum.Split(","c)
            For Each floorId In floorIds
                If floorId = "" Then
                    If TableToXml.ContainsKey(aBeamSymbol.GetHashCode()) Then
                        Dim rowNum As Integer = TableToXml(aBeamSymbol.GetHashCode()) + 1
                        lisErrorMsg.Add("第" & rowNum & "行数据不完整")
                        lisNoSuccessId.Add(rowNum)
                    End If
                    Exit For
                End If
                Dim isExist As Boolean = False
                If lisXSymble IsNot Nothing Then
                    For Each aXSymble In lisXSymble
                        If TypeOf aXSymble Is XDbSymble.XSymbleBeam Then
                            Dim aXBeam As XDbSymble.XSymbleBeam = CType(aXSymble, XDbSymble.XSymbleBeam)
                            ' An existing beam matches only when name, width, height and floor id
                            ' are all equal; the first match queues the pair and ends the search.
                            If aBeamSymbol.Name = aXBeam.Name AndAlso aBeamSymbol.Width = aXBeam.Width AndAlso aBeamSymbol.Height = aXBeam.Height AndAlso CInt(floorId) = aXBeam.FloorId Then
                                lisExistBeam.Add(New KeyValuePair(Of DB.BeamSymbol, Integer)(aBeamSymbol, CInt(floorId)))
                                isExist = True
                                Exit For
                            End If
                        End If
                    Next
                End If
                If Not isExist Then
                    Dim spanStr As String = TableCurrency.MatchSpanStr(aBeamSymbol.Name)
                    ' The beam is created with span "(1)" and then given the span text
                    ' TableCurrency.MatchSpanStr derived from its name.
                    Dim newXBeam As XDbSymble.XSymbleBeam = projDBManage.MxDraw.CreateXSymbleBeam(aBeamSymbol.Name, CInt(floorId), aBeamSymbol.Width, aBeamSymbol.Height, "(1)", False)
                    If newXBeam Is Nothing Then
                        If TableToXml.ContainsKey(aBeamSymbol.GetHashCode()) Then
                            Dim rowNum As Integer = TableToXml(aBeamSymbol.GetHashCode()) + 1
                            lisErrorMsg.Add("第" & rowNum & "行，楼层" & floorId & "保存失败")
                            If Not lisNoSuccessId.Contains(rowNum) Then lisNoSuccessId.Add(rowNum)
                        End If
                    Else
                        ' StirrupsNum is fixed at 2 here; the count typed in the grid travels only
                        ' inside the Hooppj text.
                        newXBeam.StirrupsNum = 2
                        newXBeam.Hooppj = aBeamSymbol.Hooppj
                        newXBeam.JzUp = aBeamSymbol.JzUp
                        newXBeam.JzDown = aBeamSymbol.JzDown
                        newXBeam.Sidesteel = aBeamSymbol.Sidesteel
                        newXBeam.Brace = aBeamSymbol.Brace
                        newXBeam.SpanStr = spanStr
                        ' A numeric relative elevation is applied to both ends of the beam;
                        ' anything else leaves the offsets as created.
                        If IsNumeric(aBeamSymbol.RelativeElevation) Then
                            newXBeam.StartLevelOffset = CDbl(aBeamSymbol.RelativeElevation)
                            newXBeam.EndLevelOffset = CDbl(aBeamSymbol.RelativeElevation)
                        End If
                        successCount += 1
                    End If
                End If
            Next
        Next
        coverCount = 0
        Dim coverProgress As TableCoverProgress
        If lisExistBeam.Count > 0 Then
            coverProgress = New TableCoverProgress
            ' The dialog is shown again while queued beams remain, so each round has to shrink
            ' lisExistBeam; Cancel leaves the loop with the rest still queued. The number of
            ' overwritten beams is read from temLisCount.
            While lisExistBeam.Count > 0
                coverProgress.Label1.Text = "梁" & lisExistBeam(0).Key.Name & "已存在，是否覆盖？"
                coverProgress.InitBeam(lisExistBeam, "Beam")
                If coverProgress.ShowDialog() = DialogResult.Cancel Then
                    Exit While
                End If
            End While
            coverCount = coverProgress.temLisCount
            coverProgress.Close()
            coverProgress.Dispose()
        End If
        ' Messages appear only when the project save reports success. lisNoSuccessId is sorted by
        ' row number, and the error texts are joined with commas.
        If projDBManage.Save() Then
            If lisErrorMsg IsNot Nothing AndAlso lisErrorMsg.Count <> 0 Then
                Dim errorStr As String = ""
                Dim rowSort As New TableCurrency.SortRowNum
                lisNoSuccessId.Sort(rowSort)
                For Each msgStr In lisErrorMsg
                    errorStr = errorStr & "," & msgStr
                Next
                errorStr = Mid(errorStr, 2)
                MsgBox("成功保存" & (successCount + coverCount) & "条数据，以下数据未保存：" & errorStr & "，请检查！", MsgBoxStyle.OkOnly, "提示")
            Else
                If successCount + coverCount <> 0 Then MsgBox("成功保存" & (successCount + coverCount) & "条数据！", MsgBoxStyle.OkOnly, "提示")
            End If
        End If
        ' Refresh comes back on and the end event is raised once for the whole batch; RefreshData
        ' repaints the failed-row highlight.
        projDBManage.MxDraw.RefreshParam.IsRefreshUI = True
        projDBManage.MxDraw.RaiseAddXSymbleEnd(Me, New CxEvent.AddXSymbleEndArgs(Nothing, Nothing))
        GridDestView.RefreshData()
        projUiManage.GuidanceTool.SetInfo("梁表格数据保存完成")
    End Sub

    ''' <summary>
    ''' Only one settings window at a time, tracked by the shared TableSet.IsOpentBeam flag; it
    ''' receives the destination view, this form and the value 3.
    ''' </summary>
    Private Sub SpbGridSet_Click(sender As Object, e As EventArgs) Handles SpbGridSet.Click
        If TableSet.IsOpentBeam Then Return
        Dim tableSetForm As New TableSet
        TableSet.IsOpentBeam = True
        tableSetForm.ShowFrom(GridDestView, Me, 3)
    End Sub

    ''' <summary>
    ''' Adds an empty visible row with the next negative ID. It is last in LisBeamData and therefore
    ''' last in the grid, which is why focusing RowCount - 1 selects it.
    ''' </summary>
    Private Sub SpbAddGrddestRow_Click(sender As Object, e As EventArgs) Handles SpbAddGrddestRow.Click
        Dim newBeamData As New BeamData
        newBeamData.Visible = True
        addID -= 1
        newBeamData.ID = addID
        LisBeamData.Add(newBeamData)
        Loadgrddest()
        GridDestView.FocusedRowHandle = GridDestView.RowCount - 1
    End Sub

    ''' <summary>
    ''' Removes the BeamData behind each selected row, matched by ID, then moves focus. After a
    ''' multi-row delete, focus goes to row 0. Deleting handle 4 of five rows leaves RowCount 4, so
    ''' focus goes to handle 3; otherwise focus stays on the same handle, now the next row.
    ''' </summary>
    Private Sub SpbDeleteGrddestRow_Click(sender As Object, e As EventArgs) Handles SpbDeleteGrddestRow.Click
        Dim selRows = GridDestView.GetSelectedRows()
        For Each selRow In selRows
            Dim selBeamData As BeamData = CType(GridDestView.GetRow(selRow), BeamData)
            For i As Integer = 0 To LisBeamData.Count - 1
                If LisBeamData(i).ID = selBeamData.ID Then
                    LisBeamData.RemoveAt(i)
                    Exit For
                End If
            Next
        Next
        Loadgrddest()
        If selRows.Count > 1 Then
            GridDestView.FocusedRowHandle = 0
        ElseIf selRows.Count = 1 Then
            If selRows(0) = GridDestView.RowCount Then
                GridDestView.FocusedRowHandle = selRows(0) - 1
            Else
                GridDestView.FocusedRowHandle = selRows(0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Editing a source cell rebuilds the BeamData of table rows and republishes them.
    ''' </summary>
    Private Sub grdSrcData_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles grdSrcData.CellEndEdit
        InitLisBeamData()
        Loadgrddest()
    End Sub

    ''' <summary>
    ''' Callback from the pick command: stores the reported count for the next pick and processes
    ''' the boxes.
    ''' </summary>
    Private Sub PickBoxChange1_PickBoxChange(pickBox As Collection, listPolylineHandle As List(Of String), pSelNum As Integer) Implements PickBoxChange1.PickBoxChange
        selNum = pSelNum
        PickBoxChange(pickBox, listPolylineHandle)
    End Sub

    ''' <summary>
    ''' Erases every temporary outline recorded during picking, looked up by handle and skipped when
    ''' the handle no longer resolves. Then it redraws, clears the open flag and restores the
    ''' guidance text.
    ''' </summary>
    Private Sub BeamTableChangeForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If Not (Me.listHandle Is Nothing) Then
            For Each ahandle In Me.listHandle
                If Not projDBManage.DrawingCadObj.HandleToObject(ahandle) Is Nothing Then

                    Dim entity As Object = projDBManage.DrawingCadObj.HandleToObject(ahandle)
                    If entity Is Nothing Then Continue For
                    If TypeOf (entity) Is MxDrawEntity Then
                        CType(entity, MxDrawEntity).Erase()
                    End If
                End If
            Next
        End If
        Me.listHandle.Clear()
        projDBManage.DrawingCadObj.Refresh()
        IsOpent = False
        projUiManage.GuidanceTool.SetInfo("放码指示")
    End Sub

#Region "单元格绘制"

    ''' <summary>
    ''' Data rows show their 1-based position, matching the row numbers in save messages; every
    ''' other indicator shows "*".
    ''' </summary>
    Private Sub GridDestView_CustomDrawRowIndicator(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowIndicatorCustomDrawEventArgs) Handles GridDestView.CustomDrawRowIndicator
        If e.RowHandle >= 0 AndAlso e.Info.IsRowIndicator Then
            e.Info.DisplayText = (e.RowHandle + 1).ToString()
        Else
            e.Info.DisplayText = "*"
        End If
    End Sub

#End Region



    ''' <summary>
    ''' Selects and scrolls to the source row whose index equals the focused row's ID. Label and
    ''' hand-added rows have negative IDs, so for them the source selection is only cleared.
    ''' </summary>
    Private Sub GridDestView_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridDestView.FocusedRowChanged
        grdSrcData.ClearSelection()
        Dim selBeamData As BeamData = CType(GridDestView.GetRow(e.FocusedRowHandle), BeamData)
        If selBeamData Is Nothing Then Return

        For i As Integer = 0 To grdSrcData.Rows.Count - 1
            If selBeamData.ID = grdSrcData.Rows(i).Index Then
                grdSrcData.Rows(i).Selected = True
                grdSrcData.FirstDisplayedScrollingRowIndex = i
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Opens the floor picker over the project's floors. On confirmation the chosen text is written
    ''' to every selected row through the FloorNum setter, which converts it to display numbers;
    ''' cancelling changes nothing.
    ''' </summary>
    Private Sub SpbFloorSelect_Click(sender As Object, e As EventArgs) Handles SpbFloorSelect.Click
        Dim selHandles = GridDestView.GetSelectedRows
        Dim floorSet As New CydeTro.frmFloorSet
        Dim floorStr As String = ""
        If Not floorSet.ShowFrom(projDBManage.FloorManager.FloorList, CType(Nothing, List(Of FloorLevel)), floorStr) Then Return
        For Each SelHandele In selHandles

            Dim selBeamData As BeamData = CType(GridDestView.GetRow(SelHandele), BeamData)
            selBeamData.FloorNum = floorStr
        Next
        GridDestView.RefreshData()
    End Sub

    ''' <summary>
    ''' Paints cells of failed rows yellow. lisNoSuccessId holds 1-based row numbers, hence the "-
    ''' 1". Selected cells are left unpainted so the selection stays visible. The marks refer to
    ''' positions at save time and stay on those positions after rows are added or deleted.
    ''' </summary>
    Private Sub GridDestView_CustomDrawCell(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles GridDestView.CustomDrawCell
        Dim objs = GridDestView.GetSelectedCells()
        For Each failedRow In lisNoSuccessId
            If e.RowHandle = failedRow - 1 Then
                Dim bl As Boolean = False
                If Not (objs Is Nothing) Then
                    For Each Obj In objs
                        If Obj.RowHandle = e.RowHandle AndAlso Obj.Column.ColumnHandle = e.Column.ColumnHandle Then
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
    ''' Copies an edited value into every other selected cell, so selecting a range and typing once
    ''' fills it. Editing row 1 of column 6 with rows 2 and 3 also selected sets JzUp on all three.
    ''' Each target runs its own column's setter, so the same text may be kept in one column and
    ''' rejected in another.
    ''' </summary>
    Private Sub GridDestView_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles GridDestView.CellValueChanged
        Dim Value = e.Value.ToString
        Dim objss = GridDestView.GetSelectedCells
        For Each Obj In objss

            If Obj.RowHandle = e.RowHandle AndAlso Obj.Column.ColumnHandle = e.Column.ColumnHandle Then
                Continue For
            End If
            Dim selBeamData As BeamData = CType(GridDestView.GetRow(Obj.RowHandle), BeamData)
            If Obj.Column.ColumnHandle = 0 Then
                selBeamData.BeamName = Value
            ElseIf Obj.Column.ColumnHandle = 1 Then
                selBeamData.FloorNum = Value
            ElseIf Obj.Column.ColumnHandle = 2 Then
                selBeamData.RelativeElevation = Value
            ElseIf Obj.Column.ColumnHandle = 3 Then
                selBeamData.SectionSize = Value
            ElseIf Obj.Column.ColumnHandle = 4 Then
                selBeamData.Width = Value
            ElseIf Obj.Column.ColumnHandle = 5 Then
                selBeamData.Height = Value
            ElseIf Obj.Column.ColumnHandle = 6 Then
                selBeamData.JzUp = Value
            ElseIf Obj.Column.ColumnHandle = 7 Then
                selBeamData.JzDown = Value
            ElseIf Obj.Column.ColumnHandle = 8 Then
                selBeamData.Hooppj = Value
            ElseIf Obj.Column.ColumnHandle = 9 Then
                selBeamData.Sidesteel = Value
            ElseIf Obj.Column.ColumnHandle = 10 Then
                selBeamData.Brace = Value
            End If
        Next
        GridDestView.RefreshData()
    End Sub

    ''' <summary>
    ''' Starts PutOnSign, which places text markers in the drawing at points the user picks.
    ''' </summary>
    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        ExcuteCmdManager.DoCommand(New PutOnSign(Me))
    End Sub
    ''' <summary>
    ''' 让用户放置梁符号
    ''' </summary>
    ''' <remarks></remarks>
    Private Class PutOnSign
        Inherits ExcuteSingleSubCmdBase

        ''' <summary>
        ''' Sub-command owned by this form; the base receives False.
        ''' </summary>
        Public Sub New(parentExcute As IExcuteCommand)
            MyBase.New(parentExcute, False)
        End Sub
        ''' <summary>
        ''' Each confirmed point places a "BIGTEXT" text entity on the layer "BEAM" &amp; current
        ''' drawing id &amp; "-STBT". The loop keeps asking for points until the prompt returns
        ''' anything other than OK.
        ''' </summary>
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            Me.StartDynDraw()
            Dim mBox As Boolean = False
            Dim uiPoint As New MxDrawUiPrPoint()
            uiPoint.DynamicInputType = CType(4, MCAD_DynamicInputType)
            uiPoint.InitUserDraw("请选择梁符号插入点：")
            Do
                If uiPoint.go() = MCAD_McUiPrStatus.mcOk Then
                    Dim TestEnt As MxDrawText = MxGraphic.GraphicConstruct.ConstructText("BIGTEXT", uiPoint.value(), 0, 300)
                    TestEnt.Layer = "BEAM" & projUiManage.ActivityDwgNode.GetCurrentDrawingId & "-STBT"
                    projDBManage.DrawingCadObj.DrawEntity(TestEnt)
                Else
                    Return
                End If
            Loop

        End Sub
        ''' <summary>
        ''' Draws the same text at the cursor position in yellow, as a preview while the user picks
        ''' the point.
        ''' </summary>
        Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            Dim worldDraw As MxDrawWorldDraw = CType(e.pWorldDraw, MxDrawWorldDraw)
            Dim mPoint As New MxDrawPoint()
            mPoint.x = e.dX
            mPoint.y = e.dY
            Dim TestEnt As MxDrawText = MxGraphic.GraphicConstruct.ConstructText("BIGTEXT", mPoint, 0, 300)

            worldDraw.Color = LayerOperate.ConvertColorToInt32(255, 255, 0)
            worldDraw.DrawEntity(TestEnt)
        End Sub
    End Class


End Class
