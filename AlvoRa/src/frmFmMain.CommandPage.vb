Imports BelneVia.Command
Imports CxFmLib
Imports CxDrawingManage

' The commands of 004, 007, 008 and 009 that the designer has buttons for, on the page RibbonPage1 and
' the groups the designer creates for them (the axis parameters with the drawing page's tools, undo
' and redo on the quick access toolbar): each handler starts its command as the other handlers
' of this window start theirs. Model commands work in the component CAD control (CptCadObj), table
' pickers in the drawing CAD control.
Partial Public Class frmFmMain

    Public Sub New()
        InitializeComponent()
        AttachCommandPage()
    End Sub

    ''' <summary>Puts the command groups, each with the buttons of its kind, on RibbonPage1 and the page on the ribbon.</summary>
    Private Sub AttachCommandPage()
        AddLinks(RbpEmpower, BtnRecoAuto, BtnAiPickPole, BtnRecoBoard, BtnSupplementDrawAxis)
        AddLinks(cRibbonPageGroupLookUpComponent, BtnSupplementRecoPole, BtnSupplementRecoIFB, BtnSupplementRecoBeam,
                 BtnSupplementRecoCoreWall, BtnSupplementRecoBrickWall, BtnSupplementRecoMcd, BtnSupplementRecoDljc,
                 BtnPickTableDljc, BtnPickTableBeam, BtnPickTableCoreWall, BtnPickTableMcd)
        AddLinks(RibbonPageGroup2, BtnFunctionMove, BtnFunctionCopy, BtnFunctionRotate, BtnMirror, BtnDelete, BtnComponentCopy, BtnComponentReplace)
        AddLinks(RibbonPageGroup3, BtnFunctionAlignment, BtnFunctionAlignments, BtnDeviation, BtnFunctionInterrupt, BtnFunctionMergeBoard, BtnFunctionCutBoard)
        AddLinks(RibbonPageGroup11, btnCptList, btnCheckList, btnLookUpAttr, btnVisibleSetting)
        AddLinks(RibbonPageGroup6, BtnThreePointTilt, BtnCustomizeThreePoints, BtnGradientArrow, BtnCancelRamp, BtnRaftBroad,
                 BtnBeamRebarEdit, BbtBoardRebarEdit, BtnBeamZzSetForm, BtnOverlapCheck)
        RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {RbpEmpower, cRibbonPageGroupLookUpComponent,
            RibbonPageGroup2, RibbonPageGroup3, RibbonPageGroup11, RibbonPageGroup6})
        MainRibbonControl.Pages.Add(RibbonPage1)
        AddLinks(RibbonPageGroup7, BtnAxisParam)
        MainRibbonControl.QuickToolbarItemLinks.Add(barBtnUndo)
        MainRibbonControl.QuickToolbarItemLinks.Add(barBtnRedo)
    End Sub

    Private Shared Sub AddLinks(ByVal group As DevExpress.XtraBars.Ribbon.RibbonPageGroup, ParamArray items() As DevExpress.XtraBars.BarItem)
        For Each item In items
            item.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
            group.ItemLinks.Add(item)
        Next
    End Sub

#Region "智能识别"
    Private Sub BtnRecoAuto_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnRecoAuto.ItemClick
        ExcuteCmdManager.Excute(m_App.DbM.CptCadObj, GetType(OneClickRecognition))
    End Sub

    Private Sub BtnAiPickPole_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnAiPickPole.ItemClick
        ExcuteCmdManager.Excute(m_App.DbM.CptCadObj, GetType(AiPickPole))
    End Sub

    ''' <summary>
    ''' Builds and recognises the slabs of the active floor (008's BuilderBoard through
    ''' RecoComponentUtil.BuildRecoBoard), under the progress window, as RecoAllCpt runs recognition.
    ''' </summary>
    Private Sub BtnRecoBoard_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnRecoBoard.ItemClick
        m_App.DbM.CptCadObj.MakeCurrentOcx()
        Dim recoUtil As New RecoComponentUtil(New RenraRio.LayerManager(m_App.DbM.CptCadObj))
        DevControlEx.DoubleProgress.Start(Me)
        Try
            recoUtil.BuildRecoBoard(New List(Of Integer) From {m_App.UiM.ActivityFloor})
        Finally
            DevControlEx.DoubleProgress.Close()
            m_App.DbM.RaiseRecoEnd()
        End Try
    End Sub

    Private Sub BtnSupplementDrawAxis_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnSupplementDrawAxis.ItemClick
        ExcuteCmdManager.Excute(m_App.DbM.CptCadObj, GetType(PickAxisForm))
    End Sub
#End Region

#Region "识别命令"
    Private Sub BtnSupplementRecoPole_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnSupplementRecoPole.ItemClick
        StartReco("柱")
    End Sub

    Private Sub BtnSupplementRecoIFB_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnSupplementRecoIFB.ItemClick
        StartReco("基础")
    End Sub

    Private Sub BtnSupplementRecoBeam_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnSupplementRecoBeam.ItemClick
        StartReco("梁")
    End Sub

    Private Sub BtnSupplementRecoCoreWall_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnSupplementRecoCoreWall.ItemClick
        StartReco("剪力墙")
    End Sub

    Private Sub BtnSupplementRecoBrickWall_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnSupplementRecoBrickWall.ItemClick
        StartReco("砌体墙")
    End Sub

    Private Sub BtnSupplementRecoMcd_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnSupplementRecoMcd.ItemClick
        StartReco("门窗洞")
    End Sub

    Private Sub BtnSupplementRecoDljc_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnSupplementRecoDljc.ItemClick
        StartReco("基础梁")
    End Sub

    ''' <summary>
    ''' Makes componentType the chosen type and starts its recognition on the active floor
    ''' (008's RecoComponentUtil.RecoCurrentCpt).
    ''' </summary>
    Private Sub StartReco(ByVal componentType As String)
        m_App.UiM.ActivityType = componentType
        RecoComponentUtil.RecoCurrentCpt()
    End Sub

    Private Sub BtnPickTableDljc_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnPickTableDljc.ItemClick
        If JCTableChangeForm.IsOpent Then Exit Sub
        ExcuteCmdManager.Excute(m_App.DbM.DrawingCadObj, GetType(JCTableChangeForm), True)
    End Sub

    Private Sub BtnPickTableBeam_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnPickTableBeam.ItemClick
        If BeamTableChangeForm.IsOpent Then Exit Sub
        ExcuteCmdManager.Excute(m_App.DbM.DrawingCadObj, GetType(BeamTableChangeForm), True)
    End Sub

    Private Sub BtnPickTableCoreWall_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnPickTableCoreWall.ItemClick
        If WallTableChangeForm.IsOpent Then Exit Sub
        ExcuteCmdManager.Excute(m_App.DbM.DrawingCadObj, GetType(WallTableChangeForm), True)
    End Sub

    Private Sub BtnPickTableMcd_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnPickTableMcd.ItemClick
        If MCDTableChangeForm.IsOpent Then Exit Sub
        ExcuteCmdManager.Excute(m_App.DbM.DrawingCadObj, GetType(MCDTableChangeForm), True)
    End Sub
#End Region

#Region "移动"
    Private Sub BtnFunctionMove_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnFunctionMove.ItemClick
        GeneralFunction.GetMove(m_App.DbM.CptCadObj, BtnFunctionMove)
    End Sub

    Private Sub BtnFunctionCopy_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnFunctionCopy.ItemClick
        GeneralFunction.GetCopy(m_App.DbM.CptCadObj, BtnFunctionCopy)
    End Sub

    Private Sub BtnFunctionRotate_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnFunctionRotate.ItemClick
        GeneralFunction.GetRotate(m_App.DbM.CptCadObj, BtnFunctionRotate)
    End Sub

    Private Sub BtnMirror_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnMirror.ItemClick
        GeneralFunction.GetMirro(m_App.DbM.CptCadObj, BtnMirror)
    End Sub

    Private Sub BtnDelete_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnDelete.ItemClick
        GeneralFunction.GetDelete(m_App.DbM.CptCadObj, BtnDelete)
    End Sub

    ''' <summary>Copies the picked components to the floors chosen in 008's SelectCopyForm.</summary>
    Private Sub BtnComponentCopy_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnComponentCopy.ItemClick
        ExcuteCmdManager.Excute(m_App.DbM.CptCadObj, GetType(SelectCopyForm))
    End Sub

    ''' <summary>Gives the picked components of one type another symbol of that type (008's PickReplace).</summary>
    Private Sub BtnComponentReplace_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnComponentReplace.ItemClick
        Call New GeneralFunction().PickReplaceSub()
    End Sub

    Private Sub BtnFunctionAlignment_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnFunctionAlignment.ItemClick
        Call New GeneralFunction().GetAlignment(m_App.DbM.CptCadObj, BtnFunctionAlignment)
    End Sub

    Private Sub BtnFunctionAlignments_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnFunctionAlignments.ItemClick
        Call New GeneralFunction().GetAlignments(m_App.DbM.CptCadObj, BtnFunctionAlignments)
    End Sub

    Private Sub BtnDeviation_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnDeviation.ItemClick
        GeneralFunction.getDeviation()
    End Sub

    Private Sub BtnFunctionInterrupt_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnFunctionInterrupt.ItemClick
        Call New GeneralFunction().GetInterrupt()
    End Sub

    Private Sub BtnFunctionMergeBoard_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnFunctionMergeBoard.ItemClick
        Call New GeneralFunction().GetMerge()
    End Sub

    Private Sub BtnFunctionCutBoard_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnFunctionCutBoard.ItemClick
        GeneralFunction.GetCutBoard()
    End Sub
#End Region

#Region "撤消"
    Private Sub barBtnUndo_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barBtnUndo.ItemClick
        RenraRio.Undo.HistoryDataManager.Undo()
    End Sub

    Private Sub barBtnRedo_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barBtnRedo.ItemClick
        RenraRio.Undo.HistoryDataManager.Redo()
    End Sub
#End Region

#Region "图元信息"
    Private Sub btnCptList_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnCptList.ItemClick
        FrmFmMainUser.TogglePanel(Of ComponentList)("构建预览")
    End Sub

    Private Sub btnCheckList_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnCheckList.ItemClick
        FrmFmMainUser.TogglePanel(Of NewModelCheck)("审图")
    End Sub

    Private Sub btnLookUpAttr_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnLookUpAttr.ItemClick
        FrmFmMainUser.TogglePanel(Of LookUpAttr)(btnLookUpAttr.Caption)
    End Sub

    Private Sub btnVisibleSetting_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnVisibleSetting.ItemClick
        FrmFmMainUser.TogglePanel(Of LayerVisibleControl)(btnVisibleSetting.Caption)
    End Sub
#End Region

#Region "轴网参数"
    ''' <summary>The mirror axis of the drawings and the drawings it flips (004's AxisComponentParamForm).</summary>
    Private Sub BtnAxisParam_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnAxisParam.ItemClick
        ExcuteCmdManager.Excute(m_App.DbM.DrawingCadObj, GetType(CydeTro.AxisComponentParamForm))
    End Sub
#End Region

#Region "模型工具"
    Private Sub BtnThreePointTilt_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnThreePointTilt.ItemClick
        ExcuteCmdManager.Excute(m_App.DbM.CptCadObj, GetType(ThreePointTilt))
    End Sub

    Private Sub BtnCustomizeThreePoints_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnCustomizeThreePoints.ItemClick
        ExcuteCmdManager.Excute(m_App.DbM.CptCadObj, GetType(CustomizeThreePoints))
    End Sub

    Private Sub BtnGradientArrow_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnGradientArrow.ItemClick
        ExcuteCmdManager.Excute(m_App.DbM.CptCadObj, GetType(GradientArrowParent))
    End Sub

    Private Sub BtnCancelRamp_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnCancelRamp.ItemClick
        ExcuteCmdManager.Excute(m_App.DbM.CptCadObj, GetType(CancelRamp))
    End Sub

    Private Sub BtnRaftBroad_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnRaftBroad.ItemClick
        ExcuteCmdManager.Excute(m_App.DbM.CptCadObj, GetType(CreateRaftFoundationBoard))
    End Sub

    Private Sub BtnBeamRebarEdit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnBeamRebarEdit.ItemClick
        ExcuteCmdManager.Excute(m_App.DbM.CptCadObj, GetType(BaseBeamRebarTableClass))
    End Sub

    Private Sub BbtBoardRebarEdit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BbtBoardRebarEdit.ItemClick
        ExcuteCmdManager.Excute(m_App.DbM.CptCadObj, GetType(BoardRebarEdit))
    End Sub

    Private Sub BtnBeamZzSetForm_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnBeamZzSetForm.ItemClick
        ExcuteCmdManager.Excute(m_App.DbM.CptCadObj, GetType(BeamZzSetFrm))
    End Sub

    ''' <summary>Checks every floor and every recognised component type for overlapping components.</summary>
    Private Sub BtnOverlapCheck_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnOverlapCheck.ItemClick
        Dim frm As New OverlapCheckTable
        frm.mLevels = m_App.DbM.FloorManager.GetListFloorNum(True)
        frm.mListType = m_App.DbM.SystemDb.ComponentType.GetListTypeByReco
        frm.Show(Me)
    End Sub
#End Region

End Class
