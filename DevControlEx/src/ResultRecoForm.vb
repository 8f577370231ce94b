Imports DevExpress.XtraEditors

''' <summary>
''' The report after a recognition run: the time it took and the error levels found in the
''' recognised components. "Don't show again" turns the report into a short notice for the rest
''' of the session (IsShieldNextTips).
''' </summary>
Public Class ResultRecoForm
    Inherits XtraForm

    ''' <summary>True once the user asked not to see the report again.</summary>
    Public Shared IsShieldNextTips As Boolean

    Private ReadOnly lblInfo As New LabelControl()
    Private ReadOnly lstLevel As New ListBox()
    Private ReadOnly ceNoMore As New CheckEdit()
    Private WithEvents btnOk As New SimpleButton()

    Public Shared Sub ShowResultRecoForm(info As String, levelList As List(Of Integer))
        Using frm As New ResultRecoForm(info, levelList)
            frm.ShowDialog()
        End Using
    End Sub

    Private Sub New(info As String, levelList As List(Of Integer))
        Text = "识别结果"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(320, 220)
        lblInfo.Text = info
        lblInfo.Location = New Point(12, 12)
        lstLevel.Location = New Point(12, 36)
        lstLevel.Size = New Size(296, 110)
        For Each level In levelList.OrderBy(Function(l) l)
            lstLevel.Items.Add("错误级别 " & level)
        Next
        ceNoMore.Text = "不再提示"
        ceNoMore.Location = New Point(12, 158)
        btnOk.Text = "确定"
        btnOk.Location = New Point(233, 184)
        btnOk.DialogResult = DialogResult.OK
        AcceptButton = btnOk
        Controls.AddRange(New Control() {lblInfo, lstLevel, ceNoMore, btnOk})
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        IsShieldNextTips = ceNoMore.Checked
    End Sub
End Class
