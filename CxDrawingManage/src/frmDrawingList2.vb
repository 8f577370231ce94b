' Manages a grid of drawing records, each with a rectangular boundary on the CAD canvas, and lets
' the user redraw, tag, check and export them. The nested CommRun command hides the form and
' collects two clicked corners while previewing a rubber-band rectangle. It then writes the
' normalized min and max corners into the focused row's Keyvalue and replaces that row's boundary
' polyline, whose handle is kept in judgePolyLine. Grid focus and canvas selection are linked both
' ways: focusing a row zooms to its box, and selecting a boundary polyline focuses its row, with
' reCoordinates suppressing the zoom for that one change. Load hooks the canvas and drawing-change
' events and FormClosed erases the boundaries and unhooks them, so mxCadObj must be set before the
' form loads.
Imports AxMxDrawXLib
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports BelneVia.Command
Imports BelneVia.Geometry
Imports MxDrawXLib

Public Class frmDrawingList2

    ''' <summary>
    ''' Two-point command that redraws the focused row's boundary; it is started through
    ''' ExcuteCmdManager with the form as its only argument and keeps its collected points so
    ''' DynWorldDrawing can preview after the first click.
    ''' </summary>
    Private Class CommRun
        Inherits ExcuteSingleSubCmdBase
        '选择的2个点坐标
        Private listPt As New List(Of MxDrawPoint)
        ''' <summary>
        ''' Built in CommandRunning and reused by the preview, so the preview and the final polyline
        ''' sit on the same per-drawing layer.
        ''' </summary>
        Private layerStr As String = ""

        Public Sub New(parentExcute As IExcuteCommand)
            MyBase.New(parentExcute, True)
        End Sub

        ''' <summary>
        ''' Expects inObjs(0) to be the owning form and reads and writes that form's currDataObj, so
        ''' SimpleButton1 must set currDataObj before starting the command.
        ''' </summary>
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            '参数获取

            Dim pthmGraph = CType(inObjs(0), frmDrawingList2)
            ' The form is hidden so the canvas can take the clicks; every exit path below, cancel
            ' or success, makes it visible again.
            pthmGraph.Visible = False
            pthmGraph.mxCadObj.ClearCurrentSelect()

            ' These system variables are written only when they differ from the wanted value,
            ' switching on interFaceTemp and hiding the UI while the user picks.
            If (Not MxCadSystemVar.GetBlnSysVar(pthmGraph.mxCadObj, MxCadSystemVar.MxblnSysVarName.interFaceTemp)) Then
                MxCadSystemVar.SetBlnSysVar(pthmGraph.mxCadObj, MxCadSystemVar.MxblnSysVarName.interFaceTemp, True)
            End If
            If (MxCadSystemVar.GetBlnSysVar(pthmGraph.mxCadObj, MxCadSystemVar.MxblnSysVarName.IsUIVisible)) Then
                MxCadSystemVar.SetBlnSysVar(pthmGraph.mxCadObj, MxCadSystemVar.MxblnSysVarName.IsUIVisible, False)
            End If

            Dim colcolor As New MxDrawMcCmColor
            colcolor.SetRGB(230, 81, 0)
            ' Layer name is the boundary prefix, the current drawing's id and the line suffix, so
            ' each drawing gets its own boundary layer, created once in orange if it is missing.
            layerStr = CxLayerPreName.FuHeDanYuanBianJie.ToString() & CStr(ManageDeclare.projUiManage.ActivityDwgNode.GetCurrentDrawingId()) & CxLayerPreName.LineSuffix
            If Not Layer.LayerOperate.IsHaveLayer(projDBManage.DrawingCadObj, layerStr) Then
                Layer.LayerOperate.CreateLayer(projDBManage.DrawingCadObj, layerStr, colcolor, False)
            End If

            Dim mxPt As New MxDrawUiPrPoint
            mxPt.InitUserDraw("请选择边界的2个点")
            ' go() is retried while it does not return a normal point; an escape, cancel, right
            ' click or close ends the command with the form shown again, and any other state
            ' simply re-prompts.
            While (mxPt.go() <> MxDrawXLib.MCAD_McUiPrStatus.UI_PRNORMAL)
                Select Case MxCustomMethod.GetExitCommandState(pthmGraph.mxCadObj)
                    Case MxExitState.enm_Escape, MxExitState.enm_Cancel, MxExitState.enm_RightClick, MxExitState.enm_CloseCommand
                        pthmGraph.Visible = True
                        Return
                End Select
            End While

            ' Once listPt holds one point, DynWorldDrawing starts previewing the rectangle.
            listPt.Add(mxPt.value())

            ' The same prompt object is reused for the second corner; the loop ends as soon as a
            ' second point is stored.
            While (listPt.Count <> 2)
                While (mxPt.go() <> MxDrawXLib.MCAD_McUiPrStatus.UI_PRNORMAL)
                    Select Case MxCustomMethod.GetExitCommandState(pthmGraph.mxCadObj)
                        Case MxExitState.enm_Escape, MxExitState.enm_Cancel, MxExitState.enm_RightClick, MxExitState.enm_CloseCommand
                            pthmGraph.Visible = True
                            Return
                    End Select
                End While
                listPt.Add(mxPt.value())
            End While
            Dim mxMinPt As New MxDrawPoint()
            Dim mxMaxPt As New MxDrawPoint()

            ' Corners are normalized so Key holds the smaller x and y and Value the larger,
            ' whichever order the user clicked in.
            GetCoorPt(listPt(0), listPt(1), mxMinPt, mxMaxPt)
            pthmGraph.currDataObj.Keyvalue.Key.x = mxMinPt.x
            pthmGraph.currDataObj.Keyvalue.Key.y = mxMinPt.y


            pthmGraph.currDataObj.Keyvalue.Value.x = mxMaxPt.x
            pthmGraph.currDataObj.Keyvalue.Value.y = mxMaxPt.y

            ' The row's previous boundary, if its handle still resolves, is erased first so the
            ' row keeps a single boundary polyline.
            If pthmGraph.mxCadObj.HandleToObject(pthmGraph.currDataObj.judgePolyLine) IsNot Nothing Then
                CType(pthmGraph.mxCadObj.HandleToObject(pthmGraph.currDataObj.judgePolyLine), MxDrawPolyline).Erase()
            End If
            Dim ptUpperLeft = New MxDrawPoint
            Dim ptLowerRight = New MxDrawPoint
            ptLowerRight.x = mxMinPt.x
            ptLowerRight.y = mxMaxPt.y
            ptUpperLeft.x = mxMaxPt.x
            ptUpperLeft.y = mxMinPt.y
            ' Closed polyline built from the points TwoLineToPs returns for the min corner,
            ' (max.x, min.y), (min.x, max.y) and the max corner; the preview passes the same four
            ' corners, so preview and result match.
            Dim lstPoint = FMMath.TwoLineToPs(mxMinPt, ptUpperLeft, ptLowerRight, mxMaxPt)
            Dim plId = pthmGraph.mxCadObj.DrawEntity(PolylineUtil.NewPolyline(lstPoint, True))
            Dim mxPolyline As MxDrawPolyline = pthmGraph.mxCadObj.ObjectIdToObject(plId)
            Dim colorBoundaryLine = New MxDrawMcCmColor()
            colorBoundaryLine.SetRGB(230, 81, 0)
            mxPolyline.TrueColor = colorBoundaryLine
            mxPolyline.LineType = "ACAD_ISO04W100"
            mxPolyline.ConstantWidth = 300
            mxPolyline.Layer = layerStr
            ' Storing the new handle is what lets FormClosed, ChangeDwgOp and SelectModified find
            ' this boundary later.
            pthmGraph.currDataObj.judgePolyLine = mxPolyline.handle

            MsgBox("赋值完毕！", MsgBoxStyle.OkOnly, "请注意！")
            pthmGraph.mxCadObj.Refresh()
            pthmGraph.Visible = True
        End Sub

        ''' <summary>
        ''' Rubber-band preview drawn only while exactly one corner has been picked, using the
        ''' cursor position e.dX, e.dY as the opposite corner.
        ''' </summary>
        Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            '动态画图
            If (Me.listPt.Count = 1) Then
                ' BACKZOOM is switched off during the preview whenever it is found on.
                If (MxCadSystemVar.GetBlnSysVar(projDBManage.DrawingCadObj, MxCadSystemVar.MxblnSysVarName.BACKZOOM)) Then
                    MxCadSystemVar.SetBlnSysVar(projDBManage.DrawingCadObj, MxCadSystemVar.MxblnSysVarName.BACKZOOM, False)
                End If
                Dim mxWd As MxDrawWorldDraw = e.pWorldDraw
                Dim first = Me.listPt(0)
                '当前点
                Dim second As New MxDrawPoint()
                second.x = e.dX
                second.y = e.dY
                Dim mxMinPt As New MxDrawPoint()
                Dim mxMaxPt As New MxDrawPoint()

                GetCoorPt(first, second, mxMinPt, mxMaxPt)
                Dim ptLowerRight = New MxDrawPoint
                Dim ptUpperLeft = New MxDrawPoint
                '左上角
                ptUpperLeft.x = mxMinPt.x
                ptUpperLeft.y = mxMaxPt.y
                '右下角
                ptLowerRight.x = mxMaxPt.x
                ptLowerRight.y = mxMinPt.y
                Dim lstPoint = FMMath.TwoLineToPs(mxMinPt, ptLowerRight, ptUpperLeft, mxMaxPt)
                Dim polyline As MxDrawPolyline = PolylineUtil.NewPolyline(lstPoint, True)
                Dim colorBoundaryLine = New MxDrawMcCmColor()
                colorBoundaryLine.SetRGB(230, 81, 0)
                ' Width 300 and the orange colour mirror the final boundary so the preview looks
                ' like the result.
                polyline.ConstantWidth = 300
                mxWd.Color = colorBoundaryLine.EntityColor
                mxWd.Layer = layerStr
                mxWd.DrawEntity(polyline)
            End If
        End Sub

        ''' <summary>
        ''' Splits two arbitrary corners into min and max per axis; for example (10, 50) and (40,
        ''' 20) give min (10, 20) and max (40, 50). On equal coordinates the else branch runs and
        ''' both get the same value. The output points must already exist, since only their x and y
        ''' are written.
        ''' </summary>
        Private Sub GetCoorPt(pt1 As MxDrawPoint, pt2 As MxDrawPoint, ByRef minPt As MxDrawPoint, ByRef maxPt As MxDrawPoint)
            If (pt1.x < pt2.x) Then
                minPt.x = pt1.x
                maxPt.x = pt2.x
            Else
                minPt.x = pt2.x
                maxPt.x = pt1.x
            End If
            If (pt1.y < pt2.y) Then
                minPt.y = pt1.y
                maxPt.y = pt2.y
            Else
                minPt.y = pt2.y
                maxPt.y = pt1.y
            End If
        End Sub
    End Class

    Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Canvas control supplied by the caller; Load subscribes to its SelectModified event, so it
    ''' must be assigned before the form is shown.
    ''' </summary>
    Public mxCadObj As AxMxDrawX

    ''' <summary>
    ''' The subscriptions added here are removed in FormClosed; the drawing-change handler redraws
    ''' all boundaries when the open file matches NodeDrawing.
    ''' </summary>
    Private Sub frmDrawingList2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ManageDeclare.projUiManage.GuidanceTool.SetInfo("框选图纸范围")
        AddHandler mxCadObj.SelectModified, AddressOf mxCadObj_SelectModified
        AddHandler ManageDeclare.projDBManage.ChangeDwgOp, AddressOf Me.ChangeDwgOp
    End Sub

    ''' <summary>
    ''' Its Text is compared with the open file name by the zoom and redraw handlers, and when it is
    ''' Nothing local save just closes the form.
    ''' </summary>
    Property NodeDrawing As TreeNode
    Property GetBoder As GetPlanBorder

    ''' <summary>
    ''' Row the two-point command writes into; SimpleButton1 sets it from the focused row.
    ''' </summary>
    Property currDataObj As DrawingType

    Private Property SelectMinPt As MxDrawPoint = New MxDrawPointClass
    Private Property SelectMaxPt As MxDrawPoint = New MxDrawPointClass

    ''' <summary>
    ''' Set by SelectModified when it moves focus to a different row, so the next FocusedRowChanged
    ''' skips its zoom and then clears the flag.
    ''' </summary>
    Private reCoordinates As Boolean = False
    ''' <summary>
    ''' Component names typed into the building column that the database list does not contain;
    ''' local save passes each one to AddNewBorder.
    ''' </summary>
    Private AddGouJianList As New List(Of String)

    ''' <summary>
    ''' Erases each row's boundary whose handle still resolves to a polyline, reloads the tree and
    ''' unhooks the events added in Load.
    ''' </summary>
    Private Sub frmDrawingList2_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Dim rowIndex = Me.GridView1.RowCount - 1
        For index = 0 To rowIndex
            Dim drawingCell As DrawingType = GridView1.GetRow(index)
            If Me.mxCadObj.HandleToObject(drawingCell.judgePolyLine) Is Nothing Then
                Continue For
            Else
                If TypeOf (mxCadObj.HandleToObject(drawingCell.judgePolyLine)) Is MxDrawPolyline Then
                    CType(mxCadObj.HandleToObject(drawingCell.judgePolyLine), MxDrawPolyline).Erase()
                End If
            End If
        Next

        ManageDeclare.pCxDrawingManageDb.loadTreeList(False)
        RemoveHandler projDBManage.ChangeDwgOp, AddressOf Me.ChangeDwgOp
        RemoveHandler mxCadObj.SelectModified, AddressOf mxCadObj_SelectModified
        ManageDeclare.projUiManage.GuidanceTool.SetInfo("拖动或点击试一试，选中节点就能看到图纸啦，切换右侧的选项卡集看层次，栋总信息，单元详细信息集")

        ' The running command is ended only when a GetBoder exists without a change interface;
        ' when one exists, the button handlers call Change on it instead.
        If Not GetBoder Is Nothing AndAlso GetBoder.mChangeInterface1 Is Nothing Then
            ExcuteCmdManager.CloseEndExcute()
        End If
    End Sub

    Private Sub GridView1_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles GridView1.CellValueChanged
        Dim drawing As DrawingType = Me.GridView1.GetRow(e.RowHandle)
        ' For the building column, full-width commas and enumeration commas are turned into
        ' commas, so "A，B、C" is rebuilt as ",A,B,C" and trimmed to "A,B,C".
        If e.Column.Caption = "楼栋" Then
            Dim dataGouJianList As List(Of String) = CydeTro.PubModule.m_DbM.SystemDb.ComponentType.NewGetListType(RenraRio.DbManager.NodeName)

            Dim listGouJianStr = CType(GridView1.GetRow(e.RowHandle), DrawingType).GouJian.Replace("，", ",").Replace("、", ",").Split({","c})
            Dim goujianBack As String = ""
            For Each gouJiansingle In listGouJianStr
                ' Each piece, including an empty one from doubled commas, is compared with the
                ' database list, and every unknown piece is appended, even if it was recorded
                ' before.
                If Not dataGouJianList.Contains(gouJiansingle) Then
                    AddGouJianList.Add(gouJiansingle)
                End If
                goujianBack = goujianBack & "," & gouJiansingle
            Next
            goujianBack = goujianBack.Trim(",")
            CType(GridView1.GetRow(e.RowHandle), DrawingType).GouJian = goujianBack

        Else
            ' ChangeStrFloorAndExSign turns the floor text into comma-separated floor ids and sets
            ' en; the messages below treat 1 as a non-continuous choice and 2 as a range
            ' containing invalid floors.
            Dim initStr As String = drawing.FloorNum
            Dim en As Integer = 0
            Dim strbeechange As String = projDBManage.SystemDb.ChangeStrFloorAndExSign(drawing.FloorNum, False, False, en)
            Dim floorlist = strbeechange.Split(",")
            If Not floorlist Is Nothing Then
                If floorlist.Count > 0 Then
                    Dim back As String = ""
                    For index = 0 To floorlist.Length - 1
                        If floorlist(index) = "" Then
                            Continue For
                        End If
                        ' Pieces containing the grpEx marker are kept as they are; every other
                        ' non-empty piece must parse as an integer floor id and is replaced by
                        ' that floor's display number.
                        If floorlist(index).Contains(CxGeometricObjectType.grpEx.ToString) Then
                            back = back & "," & floorlist(index)
                        Else
                            Dim fl = projDBManage.FloorManager.GetFloorLevelByFloorId(CInt(floorlist(index)))
                            back = back & "," & fl.NumDisplay
                        End If
                    Next
                    ' Mid from position 2 drops the leading comma left by the join; ",a,b" becomes
                    ' "a,b".
                    back = Microsoft.VisualBasic.Mid(back, 2)
                    drawing.FloorNum = back
                End If
            End If
            ' Warnings appear only when the normalized text differs from what was typed.
            If initStr <> drawing.FloorNum Then
                If en = 1 Then
                    MsgBox("请选择连续的楼层！", MsgBoxStyle.OkOnly, "请注意！")
                ElseIf en = 2 Then
                    MsgBox("连续区间中出现了无效楼层，这些楼层会被过滤掉！", MsgBoxStyle.OkOnly, "请注意！")
                End If
            End If
            CType(GridView1.GetRow(e.RowHandle), DrawingType).FloorNum = drawing.FloorNum
        End If
    End Sub

    ''' <summary>
    ''' Checks every row, then refreshes so the check column repaints.
    ''' </summary>
    Private Sub SimpleButton3_Click(sender As Object, e As EventArgs) Handles SimpleButton3.Click
        Dim rowIndex = Me.GridView1.RowCount - 1
        For index = 0 To rowIndex
            Dim model As DrawingType = Me.GridView1.GetRow(index)
            model.Pcheck = True
        Next
        GridView1.RefreshData()
    End Sub

    ''' <summary>
    ''' Inverts each row's check individually, so a mixed selection becomes its complement.
    ''' </summary>
    Private Sub SimpleButton4_Click(sender As Object, e As EventArgs) Handles SimpleButton4.Click
        Dim rowIndex = Me.GridView1.RowCount - 1
        For index = 0 To rowIndex
            Dim model As DrawingType = Me.GridView1.GetRow(index)
            model.Pcheck = Not model.Pcheck
        Next
        GridView1.RefreshData()
    End Sub

    ''' <summary>
    ''' Exports the checked rows: the form is hidden, same-name drawings under NodeDrawing are
    ''' excluded, and only when ExcludeSameName reports count 0 is a folder asked for and the
    ''' ExportDwg command run.
    ''' </summary>
    Private Sub SimpleButton5_Click(sender As Object, e As EventArgs) Handles SimpleButton5.Click
        Me.Visible = False
        '先排除选中的同名图纸
        Dim listDrawing = New List(Of DrawingType)
        Dim rowIndex = Me.GridView1.RowCount - 1
        For index = 0 To rowIndex
            Dim model As DrawingType = Me.GridView1.GetRow(index)
            If Not model.Pcheck Then
                Continue For
            End If
            listDrawing.Add(model)
        Next

        Dim count As Integer = 0
        TreeOperation.ExcludeSameName(listDrawing, NodeDrawing, count)
        Me.Cursor = Cursors.Default
        If count = 0 Then
            Dim path = GetShowDialogPath()
            ' GetShowDialogPath returns Nothing on cancel, and in VB Nothing compares equal to "",
            ' so cancelling reshows the form and leaves it open.
            If path = "" Then
                Me.Visible = True
                Exit Sub
            Else
                Dim runExcute = ExcuteCmdManager.GetRuningExcute(GetType(frmDrawingList3))
                ExcuteCmdManager.DoCommand(New frmDrawingList3.ExportDwg(runExcute), listDrawing, Me, path, False, "", False)
            End If
        End If
        ' Closing runs FormClosed, which erases the boundaries and unhooks events before the
        ' change interface refreshes the current node.
        Me.Close()
        If Not GetBoder.mChangeInterface1 Is Nothing Then
            GetBoder.mChangeInterface1.Change(GetBoder.mCurrceNode)
        End If

    End Sub

    ''' <summary>
    ''' The project source folder is created if missing so the dialog can open there, and removed
    ''' again when it was created here and the user cancels or picks another folder.
    ''' </summary>
    Private Function GetShowDialogPath() As String
        Dim dt As New FolderBrowserDialog()
        Dim origialPath As String = projDBManage.ProjectSrcPath
        Dim isexists As Boolean = False 'root-dwg目录不存在
        If Not System.IO.Directory.Exists(origialPath) Then
            System.IO.Directory.CreateDirectory(origialPath)
            isexists = True
        End If
        dt.SelectedPath = origialPath
        Dim result = dt.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            Dim path As String = dt.SelectedPath
            If isexists AndAlso path <> origialPath Then
                ' Non-recursive delete, so it succeeds only while the folder is still empty.
                System.IO.Directory.Delete(origialPath)
            End If
            Return path
        Else
            If isexists = True Then
                System.IO.Directory.Delete(origialPath)
            End If
            Return Nothing
        End If

    End Function

#Region "本地保存"
    ''' <summary>
    ''' With no NodeDrawing it just closes; otherwise it first registers the collected component
    ''' names, then excludes same-name drawings and closes only when ExcludeSameName reports zero.
    ''' </summary>
    Private Sub SimpleButton6_Click(sender As Object, e As EventArgs) Handles SimpleButton6.Click

        Cursor = Cursors.WaitCursor
        '先排除选中的同名图纸
        Dim listDrawing = New List(Of DrawingType)
        Dim rowIndex = Me.GridView1.RowCount - 1
        For index = 0 To rowIndex
            Dim model As DrawingType = Me.GridView1.GetRow(index)
            If Not model.Pcheck Then
                Continue For
            End If
            listDrawing.Add(model)
        Next

        Dim count As Integer = 0
        If NodeDrawing Is Nothing Then
            Me.Close()
            If Not GetBoder.mChangeInterface1 Is Nothing Then
                GetBoder.mChangeInterface1.Change(GetBoder.mCurrceNode)
            End If
        Else
            For Each item In AddGouJianList
                '增加楼栋
                ManageDeclare.pCxDrawingManageDb.AddNewBorder(RenraRio.DbManager.NodeName, item)
            Next

            '排除同名再继续
            TreeOperation.ExcludeSameName(listDrawing, NodeDrawing, count)
            Me.Cursor = Cursors.Default
            If count = 0 Then
                Me.Close()
                If GetBoder IsNot Nothing Then
                    If GetBoder.mChangeInterface1 Is Nothing Then
                    Else
                        GetBoder.mChangeInterface1.Change(GetBoder.mCurrceNode)
                    End If

                End If
            End If
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Opens the floor picker with the floors matching the current text preselected; the editor
    ''' value changes only when the picker returns True with its string.
    ''' </summary>
    Private Sub beFloorNum_ButtonClick(sender As System.Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles beFloorNum.ButtonClick
        Dim btEdit As DevExpress.XtraEditors.ButtonEdit = CType(sender, DevExpress.XtraEditors.ButtonEdit)
        Dim lst As New List(Of RenraRio.FloorLevel)
        If btEdit.EditValue IsNot Nothing Then
            lst = projDBManage.FloorManager.GetFloorLevelsByAllDisplay(CStr(btEdit.EditValue))
        End If
        Dim frmSetF As New CydeTro.frmFloorSet
        Dim retstring As String = Nothing
        If frmSetF.ShowFrom(projDBManage.FloorManager.FloorList, lst, retstring) Then
            btEdit.EditValue = retstring
        End If
    End Sub

    ''' <summary>
    ''' Passes the current comma list into the type dialog and on OK joins the non-Nothing results
    ''' back with commas; an empty result array leaves the value unchanged.
    ''' </summary>
    Private Sub beComponentType_ButtonClick(sender As System.Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles beComponentType.ButtonClick
        Dim btEdit As DevExpress.XtraEditors.ButtonEdit = CType(sender, DevExpress.XtraEditors.ButtonEdit)
        Dim frmSetF As New CydeTro.frmDrawingTypeSet
        frmSetF.ComponentTypes = If(CType(btEdit.EditValue, String), "").Split(",")
        Dim ret As System.Windows.Forms.DialogResult = frmSetF.ShowDialog(Me)
        If ret = DialogResult.OK Then
            If frmSetF IsNot Nothing Then
                If frmSetF.ComponentTypes.Length > 0 Then
                    Dim retString As String = ""
                    For Each item In frmSetF.ComponentTypes
                        If item IsNot Nothing Then
                            retString = retString & "," & item
                        End If

                    Next
                    retString = retString.Trim(",")
                    btEdit.EditValue = retString
                End If

            End If

        End If

    End Sub

#Region "Cxv21修改"

    ''' <summary>
    ''' Unless suppressed by reCoordinates, updates the manager data for NodeDrawing when the open
    ''' file differs from it, clears the canvas selection and zooms to the focused row's box.
    ''' </summary>
    Private Sub GridView1_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridView1.FocusedRowChanged
        If Me.reCoordinates Then
            reCoordinates = False
        Else
            Dim pathName = mxCadObj.GetFileName
            Dim fileName = IO.Path.GetFileNameWithoutExtension(pathName)
            If Not NodeDrawing Is Nothing Then
                If fileName <> NodeDrawing.Text Then
                    Call RenraRio.DbUpdateUtil.UpdateDrawingManager(NodeDrawing.Text)
                End If
            End If
            mxCadObj.ClearCurrentSelect()
            Dim drawing As DrawingType = Me.GridView1.GetRow(e.FocusedRowHandle)
            Dim listPoint = drawing.Keyvalue
            If Not listPoint.Key Is Nothing AndAlso Not listPoint.Value Is Nothing Then
                ' The box is widened by 3000 units on each side; Key (0, 0) and Value (10000,
                ' 8000) give the window (-3000, -3000) to (13000, 11000).
                mxCadObj.ZoomWindow(listPoint.Key.x - 3000, listPoint.Key.y - 3000, listPoint.Value.x + 3000, listPoint.Value.y + 3000)
                mxCadObj.UpdateDisplay()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Acts only when the open file's name without extension equals NodeDrawing.Text; it erases
    ''' every row's boundary and redraws all of them from Keyvalue, refreshing each judgePolyLine
    ''' handle.
    ''' </summary>
    Private Sub ChangeDwgOp(ByVal obj As Object, ByVal e As RenraRio.CxEvent.ChangeDwgOpEventArgs)
        Dim pathName = mxCadObj.GetFileName()
        Dim fileName = IO.Path.GetFileNameWithoutExtension(pathName)
        If NodeDrawing Is Nothing Then
            Exit Sub
        Else
            If fileName <> NodeDrawing.Text Then
                Exit Sub
            End If
        End If
        Dim rowIndex = Me.GridView1.RowCount - 1
        For index = 0 To rowIndex
            Dim drawingCell As DrawingType = GridView1.GetRow(index)
            If Me.mxCadObj.HandleToObject(drawingCell.judgePolyLine) Is Nothing Then
                Continue For
            Else
                If TypeOf (mxCadObj.HandleToObject(drawingCell.judgePolyLine)) Is MxDrawPolyline Then
                    CType(mxCadObj.HandleToObject(drawingCell.judgePolyLine), MxDrawPolyline).Erase()
                End If
            End If
        Next
        ' Redrawn boundaries set no true colour and go on the layer from GetDrawingBoundLayer
        ' rather than the per-drawing name CommRun builds.
        Dim rowIndexs = GridView1.RowCount - 1
        For index = 0 To rowIndexs
            Dim drawingCell As DrawingType = GridView1.GetRow(index)
            Dim ptUpperLeft = New MxDrawPoint
            Dim ptLowerRight = New MxDrawPoint
            ptLowerRight.x = drawingCell.Keyvalue.Key.x
            ptLowerRight.y = drawingCell.Keyvalue.Value.y
            ptUpperLeft.x = drawingCell.Keyvalue.Value.x
            ptUpperLeft.y = drawingCell.Keyvalue.Key.y
            Dim lstPoint = FMMath.TwoLineToPs(drawingCell.Keyvalue.Key, ptUpperLeft, ptLowerRight, drawingCell.Keyvalue.Value)
            Dim plId = mxCadObj.DrawEntity(PolylineUtil.NewPolyline(lstPoint, True))
            Dim mxPolyline As MxDrawPolyline = mxCadObj.ObjectIdToObject(plId)
            mxPolyline.LineType = "ACAD_ISO04W100"
            mxPolyline.ConstantWidth = 300
            mxPolyline.Layer = CxDrawingManageDb.GetDrawingBoundLayer()
            drawingCell.judgePolyLine = mxPolyline.handle()
        Next
        mxCadObj.UpdateDisplay()

    End Sub

    ''' <summary>
    ''' Row numbers are one-based, so handle 0 shows "1"; negative handles and non-indicator cells
    ''' show nothing.
    ''' </summary>
    Private Sub GridView1_CustomDrawRowIndicator(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowIndicatorCustomDrawEventArgs) _
        Handles GridView1.CustomDrawRowIndicator
        If e.RowHandle >= 0 AndAlso e.Info.IsRowIndicator Then
            e.Info.DisplayText = (e.RowHandle + 1).ToString
        Else
            e.Info.DisplayText = ""
        End If

    End Sub

    ''' <summary>
    ''' Sets the component types of the selected rows, or of the first row when none is selected,
    ''' from a type dialog that starts empty; on cancel nothing is assigned.
    ''' </summary>
    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles SimpleButton2.Click
        Dim dlg As New CydeTro.frmDrawingTypeSet
        Dim retString As String = ""
        dlg.ComponentTypes = retString.Split(",")
        Dim ret As System.Windows.Forms.DialogResult = dlg.ShowDialog(Me)
        If ret = DialogResult.OK Then
            If dlg IsNot Nothing Then
                If dlg.ComponentTypes.Length > 0 Then

                    For Each item In dlg.ComponentTypes
                        If item IsNot Nothing Then
                            retString = retString & "," & item
                        End If
                    Next
                    retString = retString.Trim(",")
                End If
            End If
            Dim rowIndexs = GridView1.GetSelectedRows()
            If rowIndexs.Count > 0 Then
                For Each item In rowIndexs
                    Dim coverRoom As DrawingType = GridView1.GetRow(item)
                    coverRoom.GouJian = retString
                Next
            Else
                Dim coverRoom As DrawingType = GridView1.GetRow(0)
                If coverRoom IsNot Nothing Then
                    coverRoom.GouJian = retString
                End If
            End If

        End If
        GridView1.RefreshData()
    End Sub

    ''' <summary>
    ''' Starts CommRun for the focused row; the parent command is the running command for this form
    ''' type, or the active one when there is none.
    ''' </summary>
    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        If GridView1.FocusedValue Is Nothing Then
            Return
        End If
        currDataObj = Me.GridView1.GetRow(Me.GridView1.FocusedRowHandle)
        Dim command As IExcuteCommand = ExcuteCmdManager.GetRuningExcute(GetType(frmDrawingList2))
        If (command Is Nothing) Then
            command = ExcuteCmdManager.ActivityExcuteCommand.pICmd
        End If
        ExcuteCmdManager.DoCommand(New CommRun(command), Me)
    End Sub

    ''' <summary>
    ''' Maps a single newly selected canvas entity back to its row by comparing its ObjectID with
    ''' each row's boundary polyline; removals and multi-entity additions are ignored.
    ''' </summary>
    Private Sub mxCadObj_SelectModified(sender As Object, e As AxMxDrawXLib._DMxDrawXEvents_SelectModifiedEvent)
        '手动修改绑定的图纸边界
        If e.isAdd = False Then
            Return
        End If
        Dim result = CType(e.pModifyId, MxDrawXLib.MxDrawResbuf)
        If result Is Nothing Then
            Return
        End If

        If (result.Count <> 1) Then Return
        Dim scurId As Long
        Dim mxCurEntity As MxDrawXLib.MxDrawEntity = result.AtObject(0)
        scurId = mxCurEntity.ObjectID
        Dim rowIndex = Me.GridView1.RowCount - 1
        For index = 0 To rowIndex
            Dim drawingCell As DrawingType = GridView1.GetRow(index)
            If Me.mxCadObj.HandleToObject(drawingCell.judgePolyLine) Is Nothing Then
                Continue For
            Else
                If TypeOf (mxCadObj.HandleToObject(drawingCell.judgePolyLine)) Is MxDrawPolyline Then
                    Dim rgid = CType(mxCadObj.HandleToObject(drawingCell.judgePolyLine), MxDrawPolyline).ObjectID
                    If (rgid = scurId) Then ' the same

                        ' Set only when focus moves to another row, so the FocusedRowChanged that
                        ' follows skips its zoom and the view stays where the user clicked.
                        Me.reCoordinates = (GridView1.FocusedRowHandle <> index)

                        GridView1.FocusedRowHandle = index
                        ' Selection is rebuilt to just this entity after the focus change, which
                        ' may have cleared it.
                        Me.mxCadObj.ClearCurrentSelect()
                        Me.mxCadObj.AddCurrentSelect(scurId, True, False)
                        Me.mxCadObj.UpdateDisplay()
                        Exit For
                    End If
                End If
            End If


        Next
    End Sub

    ''' <summary>
    ''' Every cell of the focused row is painted DodgerBlue.
    ''' </summary>
    Private Sub GridView1_CustomDrawCell(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles GridView1.CustomDrawCell
        If e.RowHandle = Me.GridView1.FocusedRowHandle Then
            e.Appearance.BackColor = System.Drawing.Color.DodgerBlue
        End If
    End Sub

    ''' <summary>
    ''' A left click in the 选择 column toggles that row's check directly, refreshes, and moves focus
    ''' to the row.
    ''' </summary>
    Private Sub GridView1_MouseDown(sender As Object, e As MouseEventArgs) Handles GridView1.MouseDown
        If e.Button = MouseButtons.Left Then
            Dim pt = New Point(e.X, e.Y)
            Dim hitinfo As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = GridView1.CalcHitInfo(pt)
            If hitinfo.Column Is Nothing Then Return
            If hitinfo.Column.Caption = "选择" Then
                Dim cellSelect = CType(GridView1.GetRow(hitinfo.RowHandle), DrawingType)
                If cellSelect Is Nothing Then Return
                Dim currentPcheck = cellSelect.Pcheck
                If (cellSelect.Pcheck) Then
                    cellSelect.Pcheck = False
                Else
                    cellSelect.Pcheck = True
                End If
                GridView1.RefreshData()
                GridView1.FocusedRowHandle = hitinfo.RowHandle

            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs GetTextComm1 on the drawing canvas with the focused row and the grid as its arguments.
    ''' </summary>
    Private Sub SimpleButton7_Click(sender As Object, e As EventArgs) Handles SimpleButton7.Click
        If GridView1.FocusedValue Is Nothing Then
            Return
        End If

        Dim drawingCell As DrawingType = Me.GridView1.GetRow(Me.GridView1.FocusedRowHandle)
        ExcuteCmdManager.Excute(projDBManage.DrawingCadObj, GetType(DrawingCatalogue.GetTextComm1), drawingCell, GridView1)

    End Sub
#End Region

End Class
