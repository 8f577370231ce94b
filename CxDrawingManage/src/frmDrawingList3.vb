' Lists the drawing borders found in a CAD drawing in a DevExpress grid and exports the checked
' ones as separate DWG files. Focusing a grid row zooms the CAD control to that border, and
' selecting a border polyline in the CAD control focuses the matching row; the `reCoordinates`
' flag stops that round trip from zooming again. Row names can be switched between drawing numbers
' and numbered node names, or replaced by a text picked in the drawing through the `CommRun`
' sub-command. Export collects the checked rows, rejects duplicate names and hands them to
' `ExportDwg`, which closes this form when it finishes.
Imports DevControlEx
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Public Class frmDrawingList3

    '成员属性
    Public mxCadObj As AxMxDrawXLib.AxMxDrawX
    Public Property NodeDrawing As TreeNode
    Public Property GetBoder As GetPlanBorder
    Public Property currDataObj As DrawingType
    ''' <summary>
    ''' Entities erased when the form closes; each erase failure is ignored.
    ''' </summary>
    Public EntityList As New List(Of MxDrawXLib.MxDrawEntity)      '实体列表
    Private Property SelectMinPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
    Private Property SelectMaxPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass

#Region "窗体事件"

    '窗体停靠
    Private Sub frmDrawingList2_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' The output folder box starts at the project source path until the user browses to
        ' another folder.
        projUiManage.GuidanceTool.SetInfo("【图纸列表】按住【Ctrl/Shift键】可选择多张图纸")
        AddHandler mxCadObj.SelectModified, AddressOf mxCadObj_SelectModified
        tbPath.Text = projDbManage.ProjectSrcPath
    End Sub
    '窗体关闭时
    Private Sub frmDrawingList2_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' The unsubscribe mirrors Load, so a closed form no longer reacts to CAD selections.
        RemoveHandler mxCadObj.SelectModified, AddressOf mxCadObj_SelectModified
        projUiManage.GuidanceTool.SetInfo("【图纸列表】按住【Ctrl/Shift键】可选择多张图纸")
        For Each item As MxDrawXLib.MxDrawEntity In EntityList
            Try
                item.Erase()
            Catch ex As Exception

            End Try
        Next
        ' Closing ends the running command, including when `ExportDwg` closes the form after an
        ' export.
        BelneVia.Command.ExcuteCmdManager.CloseEndExcute()
    End Sub
#End Region
    '手动修改楼层单元
    Private Sub GridView1_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles GridView1.CellValueChanged
        Dim drawingInfo As DrawingType = GridView1.GetRow(e.RowHandle)
        Dim datNum As String = drawingInfo.FloorNum
        Dim num As Integer = 0
        ' The edited floor text is normalised into a comma-separated list of floor ids before it
        ' is turned back into display text.
        Dim floorNumArray As String = projDbManage.SystemDb.ChangeStrFloorAndExSign(drawingInfo.FloorNum, False, False, num)
        Dim arr() As String = floorNumArray.Split(",")
        If Not arr Is Nothing AndAlso arr.Count > 0 Then
            Dim showStr As String = ""
            ' Each non-empty entry containing "-1" is kept as it is; any other entry is treated as
            ' a floor id and replaced by that floor's display number. Entries are joined with "、",
            ' so ids "a,,b" become "、X、Y" before the leading separator is removed.
            For i As Integer = 0 To arr.Length - 1
                If arr(i) = "" Then Continue For
                If arr(i).Contains("-1") Then
                    showStr &= "、" & arr(i)
                Else
                    Dim f = projDbManage.FloorManager.GetFloorLevelByFloorId(arr(i))
                    showStr &= "、" & f.NumDisplay
                End If
            Next
            ' Drops the leading separator. If every entry was empty, the floor text becomes an
            ' empty string.
            showStr = Mid(showStr, 2)
            drawingInfo.FloorNum = showStr
        End If
        CType(GridView1.GetRow(e.RowHandle), DrawingType).FloorNum = drawingInfo.FloorNum
    End Sub
    '全部选择
    Private Sub SimpleButton3_Click(sender As Object, e As EventArgs) Handles SimpleButton3.Click
        ' Ticks every row in the view's current order; `RefreshData` then redraws the check boxes.
        For i As Integer = 0 To GridView1.RowCount - 1
            Dim pBorder As DrawingType = GridView1.GetRow(i)
            pBorder.Pcheck = True
        Next
        GridView1.RefreshData()
    End Sub
    '全部反选
    Private Sub SimpleButton4_Click(sender As Object, e As EventArgs) Handles SimpleButton4.Click
        For i As Integer = 0 To GridView1.RowCount - 1
            Dim pBorder As DrawingType = GridView1.GetRow(i)
            ' Flips each row's check state independently, so already-ticked rows become unticked.
            pBorder.Pcheck = Not pBorder.Pcheck
        Next
        GridView1.RefreshData()
    End Sub
    '出图
    Private Sub SimpleButton6_Click(sender As Object, e As EventArgs) Handles SimpleButton6.Click
        Me.Cursor = Cursors.WaitCursor
        Dim pDateList As New List(Of DrawingType)
        For i As Integer = 0 To GridView1.RowCount - 1
            Dim pBorder As DrawingType = GridView1.GetRow(i)
            ' Only ticked rows are exported, in the order they appear in the grid.
            If Not pBorder.Pcheck Then Continue For
            pDateList.Add(pBorder)
        Next
        Dim noExportCount As Integer = 0
        ' Any duplicate names counted here cancel the whole export rather than only exporting the
        ' unique rows.
        TreeOperation.ExcludeSameName(pDateList, NodeDrawing, noExportCount)
        Me.Cursor = Cursors.Default
        If noExportCount <> 0 Then Exit Sub
        Dim cmd As BelneVia.Command.IExcuteCommand = BelneVia.Command.ExcuteCmdManager.GetRuningExcute("新建图纸列表")
        ' The arguments map by position to `ExportDwg.CommandRunning`: list, owner form, output
        ' folder, prefix flag, prefix text and the temp flag. False for the temp flag makes the
        ' export create a subfolder named after the current drawing.
        BelneVia.Command.ExcuteCmdManager.DoCommand(New ExportDwg(cmd), pDateList, Me, tbPath.Text, False, "", False)
    End Sub
#Region "绘制当前图纸,focusedRowChange事件"
    '重置Focused改变
    Private reCoordinates As Boolean = False

    '焦点更新时
    Private Sub GridView1_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridView1.FocusedRowChanged
        If reCoordinates Then
            reCoordinates = False
            Exit Sub
        End If
        ' When the open DWG file name differs from the node's text, the node's drawing record is
        ' updated before the view moves.
        Dim dwgName As String = mxCadObj.GetFileName()
        Dim drawingName As String = IO.Path.GetFileNameWithoutExtension(dwgName)
        If Not NodeDrawing Is Nothing AndAlso CStr(drawingName) <> CStr(NodeDrawing.Text) Then
            '进行缩略图保存,drawingName为关闭的图纸名称
            RenraRio.DbUpdateUtil.UpdateDrawingManager(NodeDrawing.Text)
        End If
        mxCadObj.ClearCurrentSelect()
        Dim drawingInfo As DrawingType = GridView1.GetRow(e.FocusedRowHandle)
        Dim keyValuePair As KeyValuePair(Of MxDrawXLib.MxDrawPoint, MxDrawXLib.MxDrawPoint) = drawingInfo.Keyvalue
        ' Rows without both border corners only clear the selection and do not zoom.
        If Not keyValuePair.Key Is Nothing AndAlso Not keyValuePair.Value Is Nothing Then
            ' Pads the border by 3000 drawing units on each side; corners (0,0) and (42000,29700)
            ' give the window (-3000,-3000) to (45000,32700).
            mxCadObj.ZoomWindow(keyValuePair.Key.x - 3000, keyValuePair.Key.y - 3000, keyValuePair.Value.x + 3000, keyValuePair.Value.y + 3000)
            mxCadObj.UpdateDisplay()
        End If
    End Sub
#End Region
    '自定重绘
    Private Sub GridView1_CustomDrawRowIndicator(sender As Object, e As RowIndicatorCustomDrawEventArgs) Handles GridView1.CustomDrawRowIndicator
        ' Data rows show a one-based number, so row handle 0 shows "1"; the indicator header shows
        ' the column title instead.
        If e.RowHandle >= 0 AndAlso e.Info.IsRowIndicator Then
            e.Info.DisplayText = (e.RowHandle + 1).ToString
        Else
            e.Info.DisplayText = "编号"
        End If
    End Sub
    '屏隔
    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        ' Renaming needs a focused row; -1 means no row is focused.
        If GridView1.FocusedRowHandle = -1 Then Exit Sub
        ' Stored so the rename target stays available while the form is hidden during picking.
        currDataObj = GridView1.GetRow(GridView1.FocusedRowHandle)
        Dim cmd As BelneVia.Command.IExcuteCommand = BelneVia.Command.ExcuteCmdManager.GetRuningExcute("新建图纸列表")
        BelneVia.Command.ExcuteCmdManager.DoCommand(New CommRun(cmd), Me)

    End Sub
    '选择偏移
    Private Sub mxCadObj_SelectModified(sender As Object, e As AxMxDrawXLib._DMxDrawXEvents_SelectModifiedEvent)
        ' Only single-entity additions to the selection are handled; removals and multi-entity
        ' selections are ignored.
        If e.isAdd = False Then Exit Sub
        Dim resultbuf = CType(e.pModifyId, MxDrawXLib.MxDrawResbuf)
        If resultbuf Is Nothing Then Exit Sub
        If resultbuf.Count <> 1 Then Exit Sub
        Dim mxEty As MxDrawXLib.MxDrawEntity = resultbuf.AtObject(0)
        Dim oId As Long = mxEty.ObjectID
        For i As Integer = 0 To GridView1.RowCount - 1
            Dim drawingInfo As DrawingType = GridView1.GetRow(i)
            ' Each row's stored handle is resolved to a CAD object, and only rows whose object is
            ' a polyline are compared by ObjectID with the selected entity.
            If Not mxCadObj.HandleToObject(drawingInfo.judgePolyLine) Is Nothing Then
                If TypeOf mxCadObj.HandleToObject(drawingInfo.judgePolyLine) Is MxDrawXLib.MxDrawPolyline Then
                    Dim mypoly As MxDrawXLib.MxDrawPolyline = CType(mxCadObj.HandleToObject(drawingInfo.judgePolyLine), MxDrawXLib.MxDrawPolyline)
                    Dim bxoid As Long = mypoly.ObjectID
                    If bxoid = oId Then
                        ' The flag brackets the focus change so `GridView1_FocusedRowChanged`
                        ' returns early instead of zooming away from what the user clicked. It is
                        ' reset right after, even if the focus did not actually change.
                        reCoordinates = True
                        GridView1.FocusedRowHandle = i
                        reCoordinates = False
                        ' Reselects only the matched border, and the loop stops at the first
                        ' matching row.
                        mxCadObj.ClearCurrentSelect()
                        mxCadObj.AddCurrentSelect(oId, True, False)
                        mxCadObj.UpdateDisplay()
                        Exit For
                    End If
                End If
            End If
        Next
    End Sub
    '自定义绘制单元格 设置背景色
    Private Sub GridView1_CustomDrawCell(sender As Object, e As RowCellCustomDrawEventArgs) Handles GridView1.CustomDrawCell
        ' The focused row is painted blue cell by cell, so the highlight moves with the focus
        ' after a redraw.
        If e.RowHandle = Me.GridView1.FocusedRowHandle Then
            e.Appearance.BackColor = Color.DodgerBlue
        End If
    End Sub
    '鼠标按下事件
    Private Sub GridView1_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles GridView1.MouseDown
        If e.Button <> MouseButtons.Left Then Exit Sub
        ' 获取鼠标下方的控件
        Dim currentControl As Point = New Point(e.X, e.Y)
        Dim gridViewInfo As GridHitInfo = GridView1.CalcHitInfo(currentControl)
        ' Clicks outside any column are ignored; only the column captioned "选择" toggles a check.
        If gridViewInfo.Column Is Nothing Then Exit Sub
        '列为复选框
        If gridViewInfo.Column.Caption = "选择" Then
            Dim pBorder As DrawingType = GridView1.GetRow(gridViewInfo.RowHandle)
            If pBorder Is Nothing Then Exit Sub
            Dim oldValue As Boolean = pBorder.Pcheck
            If pBorder.Pcheck = True Then
                pBorder.Pcheck = False
            Else
                pBorder.Pcheck = True
            End If
            ' Focusing the clicked row afterwards also fires `FocusedRowChanged`, so ticking a row
            ' zooms the drawing to it.
            GridView1.RefreshData()
            GridView1.FocusedRowHandle = gridViewInfo.RowHandle
        End If
    End Sub


    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs)
        Dim drawingInfo As DrawingType = GridView1.GetRow(GridView1.FocusedRowHandle)
        Dim gridData As List(Of DrawingType) = GridControl1.DataSource
        Dim index As Integer = 0
        ' Finds the focused row in the bound list by DrawingName, so the first row with the same
        ' name is the one moved.
        For Each dataInfo As DrawingType In gridData
            If drawingInfo.DrawingName = dataInfo.DrawingName Then
                Exit For
            End If
            index += 1
        Next
        ' The first row cannot move up; otherwise it is removed and reinserted one place earlier,
        ' and the focus follows it.
        If index = 0 Then Exit Sub
        gridData.RemoveAt(index)
        gridData.Insert(index - 1, drawingInfo)
        GridControl1.DataSource = gridData
        GridView1.FocusedRowHandle = index - 1
        GridView1.RefreshData()
    End Sub

    Private Sub SimpleButton5_Click(sender As Object, e As EventArgs)
        Dim drawingInfo As DrawingType = GridView1.GetRow(GridView1.FocusedRowHandle)
        Dim gridData As List(Of DrawingType) = GridControl1.DataSource
        Dim index As Integer = 0
        For Each dataInfo As DrawingType In gridData
            If drawingInfo.DrawingName = dataInfo.DrawingName Then
                Exit For
            End If
            index += 1
        Next
        ' The last row cannot move down; otherwise it swaps one place later and the focus follows
        ' it.
        If index = gridData.Count - 1 Then Exit Sub
        gridData.RemoveAt(index)
        gridData.Insert(index + 1, drawingInfo)
        GridControl1.DataSource = gridData
        GridView1.FocusedRowHandle = index + 1
        GridView1.RefreshData()
    End Sub
    '浏览按钮
    Private Sub SimpleButton7_Click(sender As Object, e As EventArgs) Handles SimpleButton7.Click
        Dim selectedpath As String = GetShowDialogPath()
        ' An empty result from the dialog leaves the current path unchanged.
        If selectedpath <> "" Then tbPath.Text = selectedpath
    End Sub
    '选择路径
    Private Function GetShowDialogPath() As String
        Dim sf As New FolderBrowserDialog
        Dim defaultPath As String = projDbManage.ProjectSrcPath
        Dim isIn As Boolean = False
        ' A missing project folder is created so the dialog can open there; `isIn` records that
        ' this method created it.
        If Not IO.Directory.Exists(defaultPath) Then
            IO.Directory.CreateDirectory(defaultPath)
            isIn = True
        End If
        sf.SelectedPath = defaultPath
        Dim result As DialogResult = sf.ShowDialog()
        If result = DialogResult.Cancel Then
            ' Cancel returns an empty path, which the Browse handler treats as no change.
            Return ""
        ElseIf result = DialogResult.OK Then
            Dim rs = sf.SelectedPath
            ' The created default folder is deleted again when the user picks a different folder.
            If isIn AndAlso rs <> defaultPath Then
                IO.Directory.Delete(defaultPath)
            End If
            Return rs
        Else
            ' Any result other than OK or Cancel also deletes a folder this method created and
            ' returns an empty path.
            If isIn Then
                IO.Directory.Delete(defaultPath)
            End If
            Return ""
        End If
    End Function
    '名称点击事件
    Private Sub RbFindName_CheckedChanged(sender As Object, e As EventArgs) Handles RbFindName.CheckedChanged
        If GridControl1.DataSource Is Nothing Then Exit Sub
        If RbFindName.Checked = True Then
            Dim borderList As List(Of DrawingType) = GridControl1.DataSource
            For Each borderModel As DrawingType In borderList
                ' Uses each row's drawing number as its name; this overwrites names changed by
                ' hand.
                borderModel.DrawingName = borderModel.DrawingNum
            Next
            GridControl1.RefreshDataSource()
        End If
    End Sub
    '编号点击事件
    Private Sub RbDefault_CheckedChanged(sender As Object, e As EventArgs) Handles RbDefault.CheckedChanged
        If GridControl1.DataSource Is Nothing Then Exit Sub
        If RbDefault.Checked = True Then
            Dim borderList As List(Of DrawingType) = GridControl1.DataSource
            Dim index As Integer = 1
            For Each borderModel As DrawingType In borderList
                ' Numbers the rows from 1 under the node name, so node "A" gives "A-1", "A-2" and
                ' so on in list order.
                borderModel.DrawingName = RenraRio.DbManager.NodeName & "-" & index
                index += 1
            Next
            GridControl1.RefreshDataSource()
        End If
    End Sub
    '列表重新提取名称
    Private Class CommRun
        Inherits BelneVia.Command.ExcuteSingleSubCmdBase

        ''' <summary>
        ''' Prompts the user in the drawing for a text entity and uses it to rename the focused row.
        ''' </summary>
        Dim listPt As New List(Of MxDrawXLib.MxDrawPoint)
        Dim layerStr As String = ""
        Public Sub New(ByVal parentExcute As BelneVia.Command.IExcuteCommand)
            MyBase.New(parentExcute, True)
        End Sub

        ' 重载执行
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            ' The first argument is the list form, passed by `SimpleButton1_Click`.
            Dim Dlg As frmDrawingList3 = CType(inObjs(0), frmDrawingList3)
            Dlg.mxCadObj.ClearCurrentSelect()

            Dim selTextPr As MxDrawXLib.MxDrawUiPrEntity = New MxDrawXLib.MxDrawUiPrEntityClass()
            selTextPr.isAllowNone = False
            selTextPr.message = "选择一个文字"
            CydeTro.PubModule.m_UiM.GuidanceTool.SetInfo("根据选择的文字重命名图纸")
            ' The form is hidden while the user picks in the drawing and is shown again on every
            ' exit path.
            Dlg.Visible = False
            ' Picking a non-text entity prompts again; status 1 with a text entity renames the
            ' row, and any other status leaves without a change.
            While True
                Dim selectresult = New MxDrawXLib.MxDrawUiPrEntity()
                selectresult.isAllowNone = False
                selectresult.message = "选择一个文字"
                Dim Reass As MxDrawXLib.MCAD_McUiPrStatus = selectresult.go()
                If Reass = 1 Then
                    If TypeOf selectresult.Entity Is MxDrawXLib.MxDrawText Then
                        Dim txt As MxDrawXLib.MxDrawText = CType(selectresult.Entity, MxDrawXLib.MxDrawText)
                        Dim txtstr As String = txt.TextString.Trim
                        Dim drawingInfo As DrawingType = Dlg.GridView1.GetRow(Dlg.GridView1.FocusedRowHandle)
                        ' Both the number and the displayed name take the trimmed text, so
                        ' switching the naming mode later keeps the picked text.
                        drawingInfo.DrawingNum = txtstr
                        drawingInfo.DrawingName = txtstr
                        Dlg.GridControl1.RefreshDataSource()
                        Exit While
                    End If
                Else
                    Dlg.Visible = True
                    Exit Sub
                End If
            End While
            Dlg.Visible = True
        End Sub
    End Class

#Region "批量出"
    ''' <summary>
    ''' Sub-command that saves each border's contents to its own DWG file while showing progress.
    ''' </summary>
    Public Class ExportDwg
        Inherits BelneVia.Command.ExcuteSingleSubCmdBase
        Public Sub New(ByVal parentExcute As BelneVia.Command.IExcuteCommand)
            MyBase.New(parentExcute, True)
        End Sub
        ''' <summary>
        ''' Folder created by `NewDirectory`; the export reads it right after the call to get the
        ''' numbered subfolder.
        ''' </summary>
        Public Shared tempPath As String = ""
        ' 重载执行
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            Dim dataList As List(Of DrawingType) = CType(inObjs(0), List(Of DrawingType))
            Dim dlg As Form = Nothing
            If Not inObjs(1) Is Nothing Then dlg = inObjs(1)
            Dim strpath As String = CStr(inObjs(2))
            ' Positional arguments: 0 list, 1 owner form or Nothing, 2 base folder, 3 prefix flag,
            ' 4 prefix text, 5 write straight into the base folder.
            Dim isTemp As Boolean = inObjs(5)
            SingleProgress.Start(projUiManage.MainForm)
            Try
                If isTemp = False Then
                    ' A fresh drawing-named folder is used directly; if it already exists, output
                    ' goes into a new numbered subfolder so earlier exports stay untouched.
                    strpath &= "\" & projUiManage.ActivityDwgNode.GetCurrentDrawingName & "\"
                    If Not IO.Directory.Exists(strpath & "\") Then
                        IO.Directory.CreateDirectory(strpath)
                    Else
                        NewDirectory(1, strpath)
                        strpath = tempPath
                    End If
                End If

                strpath = strpath & "\"
                '设置外分屏
                Dim sm As New Form1
                ' Progress is reported before each drawing: with 4 drawings the values are 25, 50,
                ' 75 and 100; with 3 they are 33, 67 and 100 after rounding.
                Dim num As Double = 100 / dataList.Count

                For Each data As DrawingType In dataList

                    SingleProgress.SetProgress("正在出图:" + data.DrawingName, CType(num, Integer))
                    num += 100 / dataList.Count
                    ' Makes the drawing control current before querying, since the queries below
                    ' take no control argument.
                    projDBManage.DrawingCadObj.MakeCurrentOcx()

                    '定义两个点
                    Dim pt1 = New MxDrawXLib.MxDrawPointClass
                    Dim pt2 = New MxDrawXLib.MxDrawPointClass
                    pt1.x = data.Keyvalue.Key.x
                    pt1.y = data.Keyvalue.Key.y
                    pt2.x = data.Keyvalue.Value.x
                    pt2.y = data.Keyvalue.Value.y
                    Dim entList = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityByRect(pt1, pt2, "", Nothing)

                    If Not entList Is Nothing AndAlso entList.Count > 0 Then
                        Dim listEnt As New List(Of MxDrawXLib.MxDrawEntity)
                        For Each ent As MxDrawXLib.MxDrawEntity In entList
                            '删掉全部图层中有 立管和阀门 的实体
                            If ent.Layer.Contains("00-立管及阀门") Then Continue For
                            ' Block references are exploded, and the pieces are kept in `listEnt`
                            ' so they can be erased after the save.
                            If TypeOf ent Is MxDrawXLib.MxDrawBlockReference Then

                                Dim mybxRef As MxDrawXLib.MxDrawBlockReference = CType(ent, MxDrawXLib.MxDrawBlockReference)
                                Dim mBxRv As MxDrawXLib.MxDrawResbuf = mybxRef.Explode()
                                For i As Integer = 0 To mBxRv.Count - 1
                                    Dim mEnty As MxDrawXLib.MxDrawEntity = mBxRv.AtObject(i)
                                    listEnt.Add(mEnty)
                                Next
                            End If
                        Next
                        ' The rectangle is queried a second time and block references are skipped,
                        ' so the saved set holds plain entities only.
                        entList = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityByRect(pt1, pt2, "", Nothing)
                        Dim listEntSave As New List(Of MxDrawXLib.MxDrawEntity)
                        For Each ent As MxDrawXLib.MxDrawEntity In entList
                            '删掉全部图层中有 立管和阀门 的实体
                            If ent.Layer.Contains("00-立管及阀门") Then Continue For
                            If TypeOf ent Is MxDrawXLib.MxDrawBlockReference Then Continue For
                            listEntSave.Add(ent)
                        Next


                        ' The prefix flag and text come from arguments 3 and 4.
                        Dim dwgname As String = GetDwgName(data, CType(inObjs(3), Boolean), CStr(inObjs(4)))
                        Dim path = strpath & dwgname


                        ' Only a successful save passes the border bounds and the file path to the
                        ' split-screen form.
                        If RaldaZa.MxBase.MxGraphic.GraphicFilter.SavePartToDwg(projDBManage.DrawingCadObj, listEntSave, path, Nothing) = True Then
                            Dim closeType As Integer = 0
                            sm.SetDwg(New Tuple(Of Double, Double, Double, Double, String)(pt1.x, pt1.y, pt2.x, pt2.y, path))
                        End If

                        ' Erases the exploded pieces again after each border, whether or not the
                        ' save succeeded; erase failures are ignored.
                        For Each item As MxDrawXLib.MxDrawEntity In listEnt
                            Try
                                item.Erase()
                            Catch ex As Exception

                            End Try
                        Next
                    End If

                Next

                '关闭状态条
                SingleProgress.Close()
                ' Reports the number of requested drawings, which includes any border where the
                ' query found nothing.
                MsgBox("完成出图/共" & dataList.Count & "张图纸,总用时" & DevControlEx.SingleProgress.GetNumTime() & "秒", MsgBoxStyle.OkOnly, "提示")
            Catch ex As Exception
                ''关闭状态条
                SingleProgress.Close()
                BelneVia.CxExceptionUtil.CatchException(ex, True)
            Finally
                ' Runs after success or failure. Closing the owner form triggers its FormClosed
                ' cleanup and ends the command.
                projDBManage.DrawingCadObj.UpdateDisplay()
                If Not dlg Is Nothing Then dlg.Close()
            End Try
        End Sub
        ''' <summary>
        ''' Tries `1_另存出图`, then `2_...`, and so on, creating the first free one; if 1 and 2 exist,
        ''' it creates 3 and stores that path in `tempPath`.
        ''' </summary>
        Public Sub NewDirectory(ByVal i As Integer, path As String)
            If IO.Directory.Exists(path & "\" & i & "_另存出图") Then
                NewDirectory(i + 1, path)
            Else
                IO.Directory.CreateDirectory(path & "\" & i & "_另存出图\")
                tempPath = (path & "\" & i & "_另存出图\")
            End If
        End Sub
        Public Shared Function GetDwgName(ByVal pBorder As DrawingType, ByVal isUsedPrefix As Boolean, Optional ByVal Prefix As String = "") As String
            ' Builds the file name from the drawing name, with the prefix in front when requested.
            ' Dashes become underscores before invalid file-name characters are filtered, so "A-1"
            ' with prefix "P-" becomes "P_A_1_另存出图".
            Dim rsName As String = pBorder.DrawingName & "_另存出图"
            If isUsedPrefix Then
                rsName = Prefix & rsName
            End If
            rsName = rsName.Replace("-", "_")
            Return BelneVia.RegexClass.FilterFileNameChar(rsName)
        End Function
    End Class

#End Region
End Class
