' Configures mirroring of axis numbers and drawing frames for the current project. Executing
' prepares the form, disables CustomControl and shows the form without blocking. The select button
' sets a flag and reruns the command, so CommandRunning does the interactive pick of a straight
' mirror line, stores its endpoints and enclosing border in the project parameters, and marks it.
' The drawing tree is filled on Shown with checks restored from DrawingMirrorItem, and
' SaveAxisComponentParam rebuilds that list from the checks before an overlay and on closing.
Imports RaldaZa.MxBase.MxGraphic
Imports FenreNexCommon.Execute
Imports RenraRio
Imports RenraRio.DB
Imports FenreNexUI
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports MxDrawXLib

Public Class AxisComponentParamForm
    Inherits FenreNexCommon.Command.ExcuteFormCmdBase

    '是否是选择镜像轴
    Dim isOnSelectMirrorAxis As Boolean
    ''' <summary>
    ''' Assigned in Executing, which also shows the form, so the Shown, pick and save code can rely
    ''' on it being set.
    ''' </summary>
    Dim curDbManager As DbManager

    Public Property CustomControl As New CustomComponent

    '开始
    Protected Overrides Function Executing(pCadObj As AxMxDrawXLib.AxMxDrawX, ParamArray inargs() As Object) As Boolean

        ' The copy tab page is detached from the tab control here, so the control built below
        ' lives inside a page that is not displayed unless it is added back.
        tapAxisComponent.TabPages.Remove(tapAxisCopy)

        curDbManager = AppDbManager

        Dim copyParamControl As New AxisComponentCopyParamControl
        copyParamControl.Dock = DockStyle.Fill
        copyParamControl.DbManager = curDbManager
        copyParamControl.Padding = New Padding(0)
        tapAxisCopy.Controls.Add(copyParamControl)

        '设置控件无效
        CustomControl.SetEnabled(False)

        ' Shown modeless and owned by the main form; closing it is what re-enables CustomControl.
        Me.Show(AppUiManager.MainForm)
        Return True
    End Function

    Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
        ' The command manager can call this for other reasons, so it only acts after
        ' btnSelectMirrorLine_Click has set the flag.
        If Not isOnSelectMirrorAxis Then
            Return
        End If

        '选择镜像轴
        Dim uiPrEnt As New MxDrawUiPrEntity
        uiPrEnt.isAllowNone = False
        uiPrEnt.message = "选择镜像轴"
        AppUiManager.GuidanceTool.SetInfo("选择镜像轴")
        '隐藏窗体
        Me.Visible = False
        Dim status As MCAD_McUiPrStatus = uiPrEnt.go()
        ' Keeps prompting after each rejected or unplaced pick until the user cancels the prompt.
        While status = MCAD_McUiPrStatus.mcOk

            Dim ent As MxDrawEntity = uiPrEnt.Entity()

            Dim curve As MxDrawCurve = Nothing
            ' Only straight segments qualify: a line, or a polyline with exactly two vertices and
            ' zero bulge at both, so arcs and longer polylines are rejected.
            If TypeOf ent Is MxDrawLine Then
                curve = ent
            ElseIf TypeOf ent Is MxDrawPolyline Then
                Dim polyline As MxDrawPolyline = ent
                If polyline.NumVerts = 2 Then
                    If polyline.GetBulgeAt(0) = 0 AndAlso polyline.GetBulgeAt(1) = 0 Then
                        curve = ent
                    End If
                End If
            End If

            If curve Is Nothing Then
                MessageBox.Show(Me, "所选实体不是镜像轴", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            Else
                Dim p1 As MxDrawPoint = curve.GetStartPoint
                Dim p2 As MxDrawPoint = curve.GetEndPoint

                Dim borderList As List(Of Border) = AppUiManager.ActivityDwgNode.GetCurrentAllBorder
                ' Edges are inclusive. With a border X 0..100, Y 0..50, endpoints (10,10) and
                ' (100,50) are inside, and the first border that contains both points is used.
                For Each curBorder As Border In borderList
                    '起点是否在图框内部
                    Dim IsPoint1InBorder As Boolean = curBorder.XMin <= p1.x AndAlso curBorder.XMax >= p1.x AndAlso curBorder.YMin <= p1.y AndAlso curBorder.YMax >= p1.y
                    Dim IsPoint2InBorder As Boolean = curBorder.XMin <= p2.x AndAlso curBorder.XMax >= p2.x AndAlso curBorder.YMin <= p2.y AndAlso curBorder.YMax >= p2.y
                    If Not IsPoint1InBorder OrElse Not IsPoint2InBorder Then
                        Continue For
                    End If

                    '原镜像线位置
                    Dim mirrorPoint1 As MxDrawPoint = New MxDrawPoint
                    Dim mirrorPoint2 As MxDrawPoint = New MxDrawPoint
                    mirrorPoint1.x = curDbManager.ProjectDb.ProjectParameter.MirrorAxisStarPoint.X
                    mirrorPoint1.y = curDbManager.ProjectDb.ProjectParameter.MirrorAxisStarPoint.Y
                    mirrorPoint2.x = curDbManager.ProjectDb.ProjectParameter.MirrorAxisEndPoint.X
                    mirrorPoint2.y = curDbManager.ProjectDb.ProjectParameter.MirrorAxisEndPoint.Y
                    '清除镜像位置旧的标记文本
                    ClearMirrotMarkText(mirrorPoint1)
                    ClearMirrotMarkText(mirrorPoint2)

                    '保存到数据库
                    curDbManager.ProjectDb.ProjectParameter.MirrorAxisBorderId = curBorder.ID
                    curDbManager.ProjectDb.ProjectParameter.MirrorAxisStarPoint = New CADPoint(p1.x, p1.y)
                    curDbManager.ProjectDb.ProjectParameter.MirrorAxisEndPoint = New CADPoint(p2.x, p2.y)
                    '把绘制文字放入选择集中，进行高亮显示
                    AppDbManager.DrawingCadObj.AddCurrentSelect(AppDbManager.DrawingCadObj.DrawText(p1.x, p1.y, "×", 200, 0, 1, 2), True, True)
                    '把绘制文字放入选择集中，进行高亮显示
                    AppDbManager.DrawingCadObj.AddCurrentSelect(AppDbManager.DrawingCadObj.DrawText(p2.x, p2.y, "×", 200, 0, 1, 2), True, True)

                    '设置镜像轴的拓展数据
                    AppDbManager.DrawingCadObj.AddCurrentSelect(curve.ObjectID, True, True)
                    ' Tags the chosen curve with extended data so it can be recognized as the
                    ' mirror axis.
                    curve.SetxDataLong("镜像轴", 0, 1)
                    ' Accepting the overlay closes the form, and FormClosing saves the checks
                    ' again; Exit Sub skips restoring visibility and the flag.
                    If OverlayDrawing() Then
                        Me.Close()
                        Exit Sub
                    End If
                    ' Declining the overlay leaves the whole pick loop, not just the border loop,
                    ' so the warning below is skipped and the form reappears.
                    Exit While
                Next
                ' Reached only when no border enclosed both endpoints; the prompt then repeats.
                MessageBox.Show(Me, "所选镜像轴没有位于任何图框内", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            status = uiPrEnt.go()
        End While

        Me.Visible = True
        isOnSelectMirrorAxis = False
        AppUiManager.GuidanceTool.SetInfo("轴号和图幅翻转")

    End Sub

    '重叠图纸
    Private Function OverlayDrawing() As Boolean
        ' Any answer except Yes leaves the new axis saved but skips the overlay.
        If MsgBox("是否需要立即重叠图纸?", MsgBoxStyle.YesNo, "温馨提示") <> MsgBoxResult.Yes Then
            Return False
        End If

        Dim curAxisManager = AxisManager.CreateAxisManager(curDbManager.CptCadObj)
        Dim overlayParam = New DrawingOverlayParam
        ' When no axis manager exists, the overlay covers all drawings and shows the axis
        ' reference; the mirror check is always turned on.
        If curAxisManager.IsNull Then
            overlayParam.IsAllOverlay = True
            overlayParam.IsShowAxisReferce = True
        End If
        overlayParam.IsCheckMirror = True

        ' Saves the tree checks first so the overlay works with the current mirror items.
        SaveAxisComponentParam()

        '重叠图纸
        FunctionExtension.ExecuteDrawingOverlay(CadObj, overlayParam, True)
        Return True
    End Function

    Private Sub AxisComponentParamForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        '读取工程图纸树，并展开
        Dim keyValueMap As New Dictionary(Of Long, Object)
        Dim borders = curDbManager.ProjectDb.GetTreeListDS(keyValueMap, DbManager.NodeName)
        tlDrawing.DataSource = borders
        tlDrawing.ExpandAll()

        '保存现有的镜像数据，用于勾选
        Dim mirrorData As New Dictionary(Of String, List(Of Long))
        ' Groups saved drawing ids by component type, which is matched against each top node's
        ' Value.
        For Each itemData In curDbManager.ProjectDb.ProjectParameter.DrawingMirrorItem
            If Not mirrorData.ContainsKey(itemData.ComponentType) Then
                mirrorData.Add(itemData.ComponentType, New List(Of Long))
            End If
            mirrorData(itemData.ComponentType).Add(itemData.DrawingId)
        Next

        '勾选镜像数据
        '父节点，若有一个子节点勾选，则整个父节点勾选，除非所有子节点都未勾选则整个父节点都不勾选
        For Each topNode As TreeListNode In tlDrawing.Nodes
            Dim titleTopBorder As NewBorder = tlDrawing.GetDataRecordByNode(topNode)
            ' Top nodes with no saved entry keep the tree's default check states.
            If Not mirrorData.ContainsKey(titleTopBorder.Value) Then
                Continue For
            End If

            '有镜像数据的子节点勾选
            Dim drawingIdList = mirrorData(titleTopBorder.Value)
            Dim existCheck As Boolean = False
            Dim existNoCheck As Boolean = False
            For Each othNode As TreeListNode In topNode.Nodes
                Dim drawBorder As NewBorder = tlDrawing.GetDataRecordByNode(othNode)
                If drawingIdList.Contains(drawBorder.myBorder.ID) Then '勾选
                    othNode.Checked = True
                    existCheck = True
                Else
                    othNode.Checked = False
                    existNoCheck = True
                End If
            Next

            '父节点 
            If existCheck AndAlso existNoCheck Then
                topNode.CheckState = CheckState.Indeterminate
            ElseIf existCheck Then
                topNode.CheckState = CheckState.Checked
            Else
                topNode.CheckState = CheckState.Unchecked
            End If
        Next
    End Sub

    '关闭窗体
    Private Sub axisComponentParamForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Saves on every close, including the close after an overlay.
        SaveAxisComponentParam()
    End Sub

    '保存工程图勾选的镜像数据
    Private Sub SaveAxisComponentParam()
        ' The list is rebuilt from scratch; only checked drawing nodes are stored, because the
        ' parent state is always derived from them.
        curDbManager.ProjectDb.ProjectParameter.DrawingMirrorItem.Clear()
        '父节点，产品型号
        For Each topNode As TreeListNode In tlDrawing.Nodes
            Dim titleTopBorder As NewBorder = tlDrawing.GetDataRecordByNode(topNode)
            '子节点，工程图纸
            For Each othNode As TreeListNode In topNode.Nodes
                If Not othNode.Checked Then
                    Continue For
                End If
                Dim drawBorder As NewBorder = tlDrawing.GetDataRecordByNode(othNode)
                curDbManager.ProjectDb.ProjectParameter.DrawingMirrorItem.Add(New DrawingMirrorData(titleTopBorder.Value, drawBorder.myBorder.ID))
            Next
        Next
    End Sub

    '关闭窗体
    Private Sub AxisComponentParamForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        '设置控件有效
        CustomControl.SetEnabled(True)
        AppUiManager.GuidanceTool.SetInfo("轴号和图幅翻转")
    End Sub

    '镜像轴选择
    Private Sub btnSelectMirrorLine_Click(sender As Object, e As EventArgs) Handles btnSelectMirrorLine.Click
        ' DoCommand runs this form as a command, which leads to CommandRunning doing the pick.
        isOnSelectMirrorAxis = True
        '执行命令
        FenreNexCommon.Command.ExcuteCmdManager.DoCommand(Me)
    End Sub

    Private Sub tlDrawing_FocusedNodeChanged(sender As Object, e As FocusedNodeChangedEventArgs) Handles tlDrawing.FocusedNodeChanged
        ' Top-level nodes are product groups; only drawing nodes update the catalogue.
        If e.Node.Level = 0 Then
            Return
        End If
        Dim line As NewBorder = tlDrawing.GetDataRecordByNode(tlDrawing.FocusedNode)
        DbUpdateUtil.UpdateDrawingCatalogue(line.Value, line.myBorder.ID)
    End Sub

    '清除镜像位置旧的标记文本
    Private Sub ClearMirrotMarkText(mirrorPoint As MxDrawPoint)
        ' Searches TEXT entities within 50 units of the point; only texts that are exactly "×" are
        ' erased, and other texts nearby stay.
        Dim entities As MxDrawXLib.MxDrawEntity() = GraphicFilter.GetEntityByPoint1(mirrorPoint, 50, "", "TEXT")
        If entities Is Nothing Then
            Return
        End If
        For Each ent In entities
            Dim mxText = CType(ent, MxDrawText)
            If mxText.TextString = "×" Then
                mxText.Erase()
            End If
        Next
    End Sub

    Private Sub AxisComponentParamForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        AppUiManager.GuidanceTool.SetInfo("轴号和图幅翻转")
    End Sub

    ''' <summary>
    ''' 获取名称
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function GetName() As String
        ' The same caption is placed in the guidance tool on load, after a pick and on close.
        Return "轴号和图幅翻转"
    End Function
End Class
