' Connects the main form's ribbon buttons to CAD work. Most handlers either start a command type
' through ExcuteCmdManager.Excute on DrawingCadObj or ActivityCadObj, or send a command string to
' the active CAD control with SendStringToExecute. Two nested command classes let the user pick
' entities and hide them, either one by one or by their whole layer, and record what they hid in
' the form's listEntity and listLayer. The recovery handler walks those two lists to show
' everything again and then empties them, so the lists are the only record of what is hidden. The
' save and open handlers call deleteLineCoor first and drawingLineCoor on every exit path.
Imports MxDrawXLib
Imports RaldaZa.MxBase.Layer
Imports BelneVia
Imports BelneVia.Command

Partial Public Class frmFmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Hides the layer of each entity the user picks. BtnLayerVisible starts it with the form as
    ''' its first argument, and BtnVisibleRecovery undoes it.
    ''' </summary>
    Private Class PickEntityLayer
        Inherits ExcuteSingleCmdBase
        Public Sub New()

        End Sub

        ''' <summary>
        ''' inObjs(0) must be a frmFmMain, which the button handler supplies by passing Me. The
        ''' current selection is cleared before the user is prompted to pick.
        ''' </summary>
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            Dim frmMain As frmFmMain = inObjs(0)
            m_App.DrawingCadObj.ClearCurrentSelect()
            Dim selection As MxDrawSelectionSet = New MxDrawSelectionSet
            selection.Select(MCAD_McSelect.mcSelectionSetUserSelect, Nothing, Nothing, Nothing)
            ' If the user picks nothing, the method returns before Refresh and changes nothing.
            If selection.Count = 0 Then Return
            Dim entity As MxDrawEntity
            Dim index As Integer
            For index = 0 To selection.Count - 1
                entity = selection.Item(index)
                ' Custom entities are neither hidden nor recorded. Their layer stays visible
                ' unless another picked, non-custom entity lies on the same layer.
                If TypeOf entity Is MxDrawCustomEntity Then '不加入自定义实体
                    Continue For
                End If
                ' Picking three lines that all lie on one layer hides that layer once and adds one
                ' name, so each layer name appears in listLayer at most once.
                If frmMain.listLayer.Contains(entity.Layer) Then Continue For
                ' The layer is hidden by name, and the same name is stored so that recovery can
                ' show it again.
                LayerOperate.SetLayerVisible(m_App.DrawingCadObj, entity.Layer, False)
                frmMain.listLayer.Add(entity.Layer)
            Next
            ' A single Refresh after the loop redraws every layer change at once.
            m_App.DrawingCadObj.Refresh()
        End Sub

        Public Overrides Function GetName() As String
            Return "PickEntityLayer"
        End Function
    End Class

    ''' <summary>
    ''' Follows the same flow as PickEntityLayer, but it hides each picked entity by itself and
    ''' stores the entity object in listEntity. Other entities on the same layer stay visible.
    ''' </summary>
    Private Class PickEntity
        Inherits ExcuteSingleCmdBase
        Public Sub New()

        End Sub

        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)

            Dim frmMain As frmFmMain = inObjs(0)
            m_App.DrawingCadObj.ClearCurrentSelect()
            Dim selection As MxDrawSelectionSet = New MxDrawSelectionSet
            selection.Select(MCAD_McSelect.mcSelectionSetUserSelect, Nothing, Nothing, Nothing)
            '判断所选是否有实体
            If selection.Count = 0 Then Return
            Dim entity As MxDrawEntity
            Dim index As Integer
            For index = 0 To selection.Count - 1
                entity = selection.Item(index)
                If TypeOf entity Is MxDrawCustomEntity Then '不加入自定义实体
                    Continue For
                End If
                ' An entity already in listEntity is skipped, so picking it a second time neither
                ' hides it again nor adds a second entry.
                If frmMain.listEntity.Contains(entity) Then Continue For
                ' Setting Visible to False affects only this entity; the layer's visibility is
                ' left as it is.
                entity.Visible = False
                frmMain.listEntity.Add(entity)
            Next
            m_App.DrawingCadObj.Refresh()
        End Sub
        Public Overrides Function GetName() As String
            Return "PickEntity"
        End Function
    End Class

    Partial Public Class ExportDwg
        Inherits ExcuteSingleCmdBase

        ''' <summary>
        ''' As a Shared field, it holds one value for all ExportDwg instances, and that value lasts
        ''' between runs in the same process. It starts as an empty string.
        ''' </summary>
        Public Shared tempPath As String = ""

        Public Sub New()

        End Sub
    End Class

    '拆分图纸
    Private Sub BtnDrawingSplitUser_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnDrawingSplitUser.ItemClick
        ' The split command runs only after both guards pass. First the project must report at
        ' least one drawing; if it has none, the file tree is asked to reload.
        If m_App.DbM.ProjectDb.GetDrawings.Count = 0 Then '没有底图时提示相见情况并更新文件目录树
            MsgBox("该节点下没有底图，请刷新文件目录树后查看是否添加了底图！", MsgBoxStyle.Information, "提示")
            m_App.DbM.RaiseGetFiles(Nothing, New RenraRio.CxEvent.GetFilesEventArgs(""))
            Exit Sub
        End If
        ' A node at Level 0 is rejected, so only nodes at deeper levels reach the split-name form.
        If m_App.UiM.ActivityDwgNode.NetNode.Level = 0 Then
            MsgBox("请选择要拆分的文件", MsgBoxStyle.Information, "提示")
            Exit Sub
        End If
        ' The form is passed as the command's first input object.
        Command.ExcuteCmdManager.Excute(m_App.DbM.DrawingCadObj, GetType(CxDrawingManage.frmSetSplitDrawingName), Me, False)
    End Sub

    '点语句跳转到上方
    Private Sub barBtnLookUpText_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnLookUpText.ItemClick
        Command.ExcuteCmdManager.Excute(m_App.DbM.ActivityCadObj, GetType(CydeTro.CADTextSearchReplaceForm))
    End Sub

    '分解块
    Private Sub BtnExplosionBlockTool_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnExplosionBlockTool.ItemClick
        ' While a BlockSelect is open, this check keeps a second one from starting.
        If CxDrawingManage.BlockSelect.isOpen Then Exit Sub
        Command.ExcuteCmdManager.Excute(m_App.DbM.ActivityCadObj, GetType(CxDrawingManage.BlockSelect))
    End Sub

    Private Sub BtnDwgManage_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnDwgManage.ItemClick
        ' Each click flips the drawing-manager dock panel's Visible property.
        FrmFmMainUser.DpDrawingManager.Visible = Not FrmFmMainUser.DpDrawingManager.Visible
    End Sub

    Private Sub barBtnCad1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnCad1.ItemClick
        m_App.DrawingCadObj.ShowToolBars = Not m_App.DrawingCadObj.ShowToolBars
        ' TXToolShow is set to match the toolbar state so that the toggle in BarButtonItem27
        ' starts from what is really shown.
        TXToolShow = m_App.DrawingCadObj.ShowToolBars
    End Sub

    Private Sub barBtnCad6_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnCad6.ItemClick
        m_App.DrawingCadObj.ShowCommandWindow = Not m_App.DrawingCadObj.ShowCommandWindow
    End Sub

    '根据所选实体隐藏图层
    Private Sub BtnLayerVisible_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnLayerVisible.ItemClick
        ' The guidance text is set before the command starts, so the prompt is already on screen
        ' while the user picks.
        m_App.UiM.GuidanceTool.SetInfo("请选择实体来获取图层")
        ' Me becomes inObjs(0) in PickEntityLayer.CommandRunning.
        Command.ExcuteCmdManager.Excute(m_App.DbM.DrawingCadObj, GetType(PickEntityLayer), Me)
    End Sub

    '实体隐藏
    Private Sub BtnEntityVisible_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnEntityVisible.ItemClick
        m_App.UiM.GuidanceTool.SetInfo("请选择需要隐藏的实体")
        ' Me becomes inObjs(0) in PickEntity.CommandRunning, which adds the hidden entities to
        ' this form's listEntity.
        Command.ExcuteCmdManager.Excute(m_App.DbM.DrawingCadObj, GetType(PickEntity), Me)
    End Sub

    '显示恢复
    Private Sub BtnVisibleRecovery_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnVisibleRecovery.ItemClick
        ' Every recorded layer is shown again, then every recorded entity. The lists are cleared
        ' only afterwards, so the next pick starts with empty records and the Contains checks in
        ' the pick commands skip nothing.
        For Each s As String In listLayer
            LayerOperate.SetLayerVisible(m_App.DrawingCadObj, s, True)
        Next
        For Each s As MxDrawEntity In listEntity
            s.Visible = True
        Next
        listLayer.Clear()
        listEntity.Clear()
        ' A single refresh redraws all restored layers and entities together.
        m_App.DrawingCadObj.Refresh()
    End Sub

    '导出图纸
    Private Sub BtnExportDwg_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnExportDwg.ItemClick
        Command.ExcuteCmdManager.Excute(m_App.DbM.DrawingCadObj, GetType(ExportDwg))
    End Sub

    '导出到revit
    Private Sub BtnExportDwgToRevit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnExportDwgToRevit.ItemClick
        ' Like the BlockSelect guard, this stops a second overlay form from starting while one is
        ' open.
        If DrawingOverlayFrm.isOpen Then Exit Sub
        Command.ExcuteCmdManager.Excute(m_App.DbM.DrawingCadObj, GetType(DrawingOverlayFrm))
    End Sub

    Private Sub btnOpenDM_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnOpenDM.ItemClick
    End Sub

    '标注转换工具里面
    Private Sub BarButtonItem2_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem2.ItemClick
        Try
            ' The path is built from the folder of the running assembly plus a fixed document
            ' name. Process.Start then opens the file with the program associated with it.
            Dim docPath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\"
            docPath += "通用文印.docx"
            Process.Start(docPath)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "提示")
        End Try
    End Sub

    '保存项目文件
    Private Sub BarButtonItem7_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem7.ItemClick
        ' Line coordinates are removed before the save step. Every path below draws them again.
        CxDrawingManage.CxDrawingManageDb.GetCxDrawingManageDb.deleteLineCoor()
        ' When Save is False, nothing is saved. Even so, the coordinates are redrawn and
        ' BakHistoryProject still runs at the end.
        If CxFmRevitLib.ProjectSave.Save = True Then
            ' SaveWork is called only for new work. For existing work, the success message appears
            ' without calling it.
            If CxFmRevitLib.Init.IsNewWork = True Then
                ' If SaveWork returns False, the line coordinates are drawn again and the method
                ' exits here, so BakHistoryProject below does not run.
                If SaveWork() = False Then
                    CxDrawingManage.CxDrawingManageDb.GetCxDrawingManageDb.drawingLineCoor()
                    Exit Sub
                End If
            End If
            m_App.UiM.GuidanceTool.SetInfo("数据库文件已成功保存")
        End If
        CxDrawingManage.CxDrawingManageDb.GetCxDrawingManageDb.drawingLineCoor()
        ' The history backup runs after the coordinates have been redrawn. It runs on every path
        ' except an early exit when SaveWork fails.
        m_App.DbM.BakHistoryProject()
    End Sub

    '打开项目文件
    Private Sub BarButtonItem10_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem10.ItemClick
        ' Removes line coordinates before SaveWork runs, the same way the save handler does.
        CxDrawingManage.CxDrawingManageDb.GetCxDrawingManageDb.deleteLineCoor()
        ' If SaveWork returns False, the title is not updated; the line coordinates are still
        ' drawn again.
        If Not SaveWork() Then
            CxDrawingManage.CxDrawingManageDb.GetCxDrawingManageDb.drawingLineCoor()
            Exit Sub
        End If
        ' The window title shows the project source path only after SaveWork has succeeded.
        Me.Text = m_App.DbM.ProjectSrcPath
        CxDrawingManage.CxDrawingManageDb.GetCxDrawingManageDb.drawingLineCoor()
    End Sub

    '底图版本叠加对比画框
    Private Sub BarButtonItem11_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem11.ItemClick
        ' The command name ends with a space, which ends the string so the CAD control runs the
        ' command. The handlers below use the same pattern.
        m_App.DbM.ActivityCadObj.SendStringToExecute("RectContrast ")
    End Sub

    '底图版本叠加对比擦除
    Private Sub BarButtonItem12_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem12.ItemClick
        m_App.DbM.ActivityCadObj.SendStringToExecute("ClearContrast ")
    End Sub

    '链接成片文件（从Revit获取的图元）
    Private Sub BarButtonItem14_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem14.ItemClick
        m_App.DbM.ActivityCadObj.SendStringToExecute("SetOverlayDwg ")
    End Sub

    '文件目录树
    Private Sub BarButtonItem15_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem15.ItemClick
        ' Only the Visible and Hidden states are toggled. Any other dock state, such as AutoHide,
        ' is left unchanged by a click.
        If m_FrmMain.FrmFmMainUser.DpDrawingManager.Visibility = DevExpress.XtraBars.Docking.DockVisibility.Visible Then
            m_FrmMain.FrmFmMainUser.DpDrawingManager.Visibility = DevExpress.XtraBars.Docking.DockVisibility.Hidden
        ElseIf m_FrmMain.FrmFmMainUser.DpDrawingManager.Visibility = DevExpress.XtraBars.Docking.DockVisibility.Hidden Then
            m_FrmMain.FrmFmMainUser.DpDrawingManager.Visibility = DevExpress.XtraBars.Docking.DockVisibility.Visible
        End If
    End Sub

    '文字查找替换（搜索框）
    Private Sub BarButtonItem16_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem16.ItemClick
        Command.ExcuteCmdManager.Excute(m_App.DbM.ActivityCadObj, GetType(CydeTro.CADTextSearchFrm))
    End Sub

    '图层查找替换（搜索框）
    Private Sub BarButtonItem18_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem18.ItemClick
        Command.ExcuteCmdManager.Excute(m_App.DbM.ActivityCadObj, GetType(CydeTro.LayerSearchFrm))
    End Sub

    '图块查找替换（搜索框）
    Private Sub BarButtonItem19_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem19.ItemClick
        Command.ExcuteCmdManager.Excute(m_App.DbM.ActivityCadObj, GetType(CydeTro.FillSearchFrm))
    End Sub

    '设置图框
    Private Sub BarButtonItem21_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem21.ItemClick
        ' Uses the same two guards as the split handler before starting DrawingFrame.
        If m_App.DbM.ProjectDb.GetDrawings.Count = 0 Then '没有底图时提示相见情况并更新文件目录树
            MsgBox("该节点下没有底图，请刷新文件目录树后查看是否添加了底图！", MsgBoxStyle.OkOnly, "提示")
            m_App.DbM.RaiseGetFiles(Nothing, New RenraRio.CxEvent.GetFilesEventArgs(""))
            Exit Sub
        End If
        If m_App.UiM.ActivityDwgNode.NetNode.Level = 0 Then
            MsgBox("请选择要拆分的文件", MsgBoxStyle.Information, "提示")
            Exit Sub
        End If
        Command.ExcuteCmdManager.Excute(m_App.DbM.DrawingCadObj, GetType(CxDrawingManage.DrawingFrame))
    End Sub

    '自动分段
    Private Sub BarButtonItem22_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem22.ItemClick
        ' This handler checks only that the project has drawings. Unlike the split and frame
        ' handlers, it does not check the node level.
        If m_App.DbM.ProjectDb.GetDrawings.Count = 0 Then
            MsgBox("该节点下没有底图，请刷新文件目录树后查看是否添加了底图！", MsgBoxStyle.OkOnly, "提示")
            m_App.DbM.RaiseGetFiles(Nothing, New RenraRio.CxEvent.GetFilesEventArgs(""))
            Exit Sub
        End If
        Command.ExcuteCmdManager.Excute(m_App.DbM.DrawingCadObj, GetType(CxDrawingManage.AutoSegmentation))
    End Sub

    '底图档案管理器
    Private Sub BarButtonItem23_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem23.ItemClick
        m_App.DbM.ActivityCadObj.SendStringToExecute("CxDrawingManage ")
    End Sub

    '段落标注
    Private Sub BarButtonItem28_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem28.ItemClick
        m_App.DbM.ActivityCadObj.SendStringToExecute("CxPMText ")
    End Sub


    'CAD序号管理工具
    Private Sub BarButtonItem29_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem29.ItemClick
        m_App.DbM.ActivityCadObj.SendStringToExecute("CxLableTool ")
    End Sub

    '导入点数
    Private Sub BarButtonItem32_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem32.ItemClick
        m_App.DbM.ActivityCadObj.SendStringToExecute("CxPointNum ")
    End Sub

    '导出点数
    Private Sub BarButtonItem33_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem33.ItemClick
        m_App.DbM.ActivityCadObj.SendStringToExecute("CxExportPointNum ")
    End Sub

    '点的修改
    Private Sub BarButtonItem34_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem34.ItemClick
        m_App.DbM.ActivityCadObj.SendStringToExecute("CxPointModify ")
    End Sub

    '点的标注
    Private Sub BarButtonItem35_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem35.ItemClick
        m_App.DbM.ActivityCadObj.SendStringToExecute("CXPointText ")
    End Sub

    '弯头检测
    Private Sub BarButtonItem36_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem36.ItemClick
        m_App.DbM.ActivityCadObj.SendStringToExecute("PointCheck ")
    End Sub

    '开孔统计
    Private Sub BarButtonItem31_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem31.ItemClick
        m_App.DbM.ActivityCadObj.SendStringToExecute("CxHoleStatistics ")
    End Sub

    '天银工具栏
    Private Sub BarButtonItem27_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem27.ItemClick
        ' Shows or hides the toolbar by name, based on TXToolShow, which BtnCad1 also writes. The
        ' flag is flipped so that the next click does the opposite.
        If TXToolShow Then
            m_App.DrawingCadObj.ShowToolBar("造价专业工具条", False) '加载工具栏
            TXToolShow = False
        Else
            m_App.DrawingCadObj.ShowToolBar("造价专业工具条", True) '加载工具栏            
            TXToolShow = True
        End If
    End Sub

    Private Sub BarButtonItem30_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem30.ItemClick
        ' The about form is shown modally and blocks the main form until it is closed.
        Dim frm As AboutForm = New AboutForm
        frm.ShowDialog()
    End Sub


    ''' <summary>
    ''' 读写锁
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub BarButtonItem37_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem37.ItemClick
        ' The login dialog returns a pair. When Item1 is False, the bar items are locked; when it
        ' is True, they are unlocked.
        Dim InputStr = LockClass.MemberLoginClass.MemberLoginUnnecessaryDialog
        If InputStr.Item1 = False Then
            If Not InputStr.Item2.Contains("") Then
                Dim msg As UserMsgFrm = New UserMsgFrm
                msg.ShowDialog()

            End If
            ' IsLock is set before LockChanged is called, so LockChanged reads the new lock state.
            m_App.UiM.BarItemManage.IsLock = True
            m_App.UiM.BarItemManage.LockChanged()
        Else
            m_App.UiM.BarItemManage.IsLock = False
            m_App.UiM.BarItemManage.LockChanged()
        End If

    End Sub


End Class
