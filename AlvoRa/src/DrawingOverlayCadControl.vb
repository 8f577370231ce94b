' Hosts an overlay CAD drawing control and wires its toolbar buttons to drawing actions. The two
' overlay buttons go through the shared command manager along with the application's main drawing
' object. The edit buttons pass the overlay drawing and the clicked button to
' CxFmLib.GeneralFunction helpers. Undo, redo and any key release in the drawing each end by
' raising the same update request on m_App.DbM.
Imports RenraRio

Public Class DrawingOverlayCadControl
    Public Sub New()
        ' 此调用是设计器所必需的。
        InitializeComponent()
        ' 在 InitializeComponent() 调用之后添加任何初始化。
    End Sub
    Private Sub BtnOverlayDrawingAuto_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnOverlayDrawingAuto.ItemClick
        ' The manager gets the application's main drawing object, a form type and this control's
        ' overlay drawing; the User button below differs only in passing DrawingOverlayFormSelect.
        BelneVia.Command.ExcuteCmdManager.Excute(m_App.DbM.DrawingCadObj, GetType(CxFmLib.DrawingOverlayFormAll), Me.DrawingOverlayCadObj)
    End Sub

    Private Sub BtnOverlayDrawingUser_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnOverlayDrawingUser.ItemClick
        BelneVia.Command.ExcuteCmdManager.Excute(m_App.DbM.DrawingCadObj, GetType(CxFmLib.DrawingOverlayFormSelect), Me.DrawingOverlayCadObj)
    End Sub

    Private Sub BtnPageBase_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnPageBase.ItemClick
        ' Each edit handler also passes its own button, so the helper receives the toolbar item
        ' that started the action together with the drawing.
        CxFmLib.GeneralFunction.GetMoveBase(DrawingOverlayCadObj, BtnPageBase)
    End Sub

    Private Sub BtnFunctionCopy_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnFunctionCopy.ItemClick
        CxFmLib.GeneralFunction.GetCopy(DrawingOverlayCadObj, BtnFunctionCopy)
    End Sub

    Private Sub BtnFunctionMove_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnFunctionMove.ItemClick
        CxFmLib.GeneralFunction.GetMove(DrawingOverlayCadObj, BtnFunctionMove)
    End Sub

    Private Sub BtnFunctionRotate_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnFunctionRotate.ItemClick
        CxFmLib.GeneralFunction.GetRotate(DrawingOverlayCadObj, BtnFunctionRotate)
    End Sub

    Private Sub BtnDelete_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnDelete.ItemClick
        CxFmLib.GeneralFunction.GetDelete(DrawingOverlayCadObj, BtnDelete)
    End Sub

    Private Sub BtnMirror_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnMirror.ItemClick
        CxFmLib.GeneralFunction.GetMirro(DrawingOverlayCadObj, BtnMirror)
    End Sub

    Private Sub BtnAlignment_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnAlignment.ItemClick
        ' Alignment is the only helper here called on a new GeneralFunction instance rather than
        ' as a shared method.
        Dim gf As New CxFmLib.GeneralFunction
        gf.GetAlignment(DrawingOverlayCadObj, BtnAlignment)
    End Sub

    Private Sub BtnUndo_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnUndo.ItemClick
        ' The trailing space ends the command text, as a space does at a CAD command prompt; the
        ' update request is then raised, as for redo below.
        Me.DrawingOverlayCadObj.SendStringToExecute("Undo ")
        m_App.DbM.RaiseRequestUpdateDrawingOverlayFrm(Me, New CxEvent.UpdateDrawingOverlayFrmEventArgs, False)
    End Sub

    Private Sub BtnRedo_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnRedo.ItemClick
        Me.DrawingOverlayCadObj.SendStringToExecute("Redo ")
        m_App.DbM.RaiseRequestUpdateDrawingOverlayFrm(Me, New CxEvent.UpdateDrawingOverlayFrmEventArgs, False)
    End Sub

    Private Sub DrawingOverlayCadObj_MxKeyUp(sender As Object, e As AxMxDrawXLib._DMxDrawXEvents_MxKeyUpEvent) Handles DrawingOverlayCadObj.MxKeyUp
        ' Refresh redraws the control after a keystroke, before the same update request is raised.
        Me.DrawingOverlayCadObj.Refresh()
        m_App.DbM.RaiseRequestUpdateDrawingOverlayFrm(Me, New CxEvent.UpdateDrawingOverlayFrmEventArgs, False)
    End Sub
End Class
