' Shows an integer mode value and a boolean tracing setting read from the given drawing control,
' and lets the user edit them. On load, the mode is split into one checkbox per bit, plus an
' overall box driven by the 16384 bit. On OK, the checked boxes are summed back into a mode, and
' both values are written to the control. Select-all and clear-all only change checkboxes, so
' nothing reaches the control unless OK is pressed.
Imports AxMxDrawXLib
Imports RaldaZa.MxBase.MxCadSystemVar

Namespace Tool
Public Class OsmodeSetForm

    Private mxCadObj As AxMxDrawX
    Private isHandleMainCheckedChanged As Boolean = True
    Private isHandleSubCheckedChanged As Boolean = True

    ''' <summary>
    ''' Load reads the control's settings and OK writes them back, so it must be a live control
    ''' before the form is shown.
    ''' </summary>
    Public Sub New(ByVal mxCadObj As AxMxDrawX)
        InitializeComponent()
        Me.mxCadObj = mxCadObj
    End Sub

    Private Sub frmOsmodeSet_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A value at or above 16384 means the overall box is off. For 16387, the box is unchecked
        ' and 3 remains, which then checks End and Mid below.
        Dim mode As Integer = GetOSMODEValue(mxCadObj)

        If mode < 16384 Then
            Me.chkUseObjCatch.Checked = True
        Else
            Me.chkUseObjCatch.Checked = False
            mode = mode - 16384
        End If

        chkUseTrackObjCatch.Checked = GetBlnSysVar(mxCadObj, MxblnSysVarName.DYNTRACE)

        ' Each box mirrors one bit of what remains. Bit 1024 has no box.
        Me.chkOsModeEnd.Checked = ((mode And 1) = 1)
        Me.chkOsModeMid.Checked = ((mode And 2) = 2)
        Me.chkOsModeCenter.Checked = ((mode And 4) = 4)
        Me.chkOsModeNode.Checked = ((mode And 8) = 8)
        Me.chkOsModeQuad.Checked = ((mode And 16) = 16)
        Me.chkOsModeInsect.Checked = ((mode And 32) = 32)
        Me.chkOsModeExt.Checked = ((mode And 4096) = 4096)
        Me.chkOsModeIns.Checked = ((mode And 64) = 64)
        Me.chkOsModePedal.Checked = ((mode And 128) = 128)
        Me.chkOsModeTan.Checked = ((mode And 256) = 256)
        Me.chkOsModeNear.Checked = ((mode And 512) = 512)
        Me.chkOsModeApp.Checked = ((mode And 2048) = 2048)
        Me.chkOsModeParallel.Checked = ((mode And 8192) = 8192)

    End Sub

    ''' <summary>
    ''' These buttons only toggle boxes; the mode is built from them later, in OK.
    ''' </summary>
    Private Sub btnSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectAll.Click
        Me.chkOsModeEnd.Checked = True
        Me.chkOsModeMid.Checked = True
        Me.chkOsModeCenter.Checked = True
        Me.chkOsModeNode.Checked = True
        Me.chkOsModeQuad.Checked = True
        Me.chkOsModeInsect.Checked = True
        Me.chkOsModeExt.Checked = True
        Me.chkOsModeIns.Checked = True
        Me.chkOsModePedal.Checked = True
        Me.chkOsModeTan.Checked = True
        Me.chkOsModeNear.Checked = True
        Me.chkOsModeApp.Checked = True
        Me.chkOsModeParallel.Checked = True
    End Sub

    Private Sub btnCancelAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelAll.Click
        Me.chkOsModeEnd.Checked = False
        Me.chkOsModeMid.Checked = False
        Me.chkOsModeCenter.Checked = False
        Me.chkOsModeNode.Checked = False
        Me.chkOsModeQuad.Checked = False
        Me.chkOsModeInsect.Checked = False
        Me.chkOsModeExt.Checked = False
        Me.chkOsModeIns.Checked = False
        Me.chkOsModePedal.Checked = False
        Me.chkOsModeTan.Checked = False
        Me.chkOsModeNear.Checked = False
        Me.chkOsModeApp.Checked = False
        Me.chkOsModeParallel.Checked = False
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The mode is rebuilt from zero, so bits without a box, such as 1024, are dropped from the
        ' previous value.
        Dim nMode As Integer = 0
        If Me.chkOsModeEnd.Checked Then nMode += 1
        If Me.chkOsModeMid.Checked Then nMode += 2
        If Me.chkOsModeCenter.Checked Then nMode += 4
        If Me.chkOsModeNode.Checked Then nMode += 8
        If Me.chkOsModeQuad.Checked Then nMode += 16
        If Me.chkOsModeInsect.Checked Then nMode += 32
        If Me.chkOsModeExt.Checked Then nMode += 4096
        If Me.chkOsModeIns.Checked Then nMode += 64
        If Me.chkOsModePedal.Checked Then nMode += 128
        If Me.chkOsModeTan.Checked Then nMode += 256
        If Me.chkOsModeNear.Checked Then nMode += 512
        If Me.chkOsModeApp.Checked Then nMode += 2048
        If Me.chkOsModeParallel.Checked Then nMode += 8192
        If Me.chkUseObjCatch.Checked = False Then
            ' 16384 is added only when some bit is set, so with nothing checked the stored value
            ' is 0. End and Mid with the box unchecked give 3 + 16384 = 16387, which Load reads
            ' back the same way.
            If nMode > 0 Then nMode += 16384
        End If
        SetOSMODEValue(mxCadObj, nMode)

        SetBlnSysVar(mxCadObj, MxblnSysVarName.DYNTRACE, chkUseTrackObjCatch.Checked)
        ' Setting DialogResult closes a modally shown form and returns OK to the caller.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

End Class
End Namespace
