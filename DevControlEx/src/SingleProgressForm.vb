Imports DevExpress.XtraEditors
Imports DevExpress.XtraWaitForm

''' <summary>
''' The progress window SingleProgress shows: the job's text, one bar, the time taken and a cancel
''' button. A cancel is only noted (IsCancle); the job sees it at its next SetProgress.
''' </summary>
Public Class SingleProgressForm
    Inherits WaitForm

    Public Enum SplashScreenCommand
        ''' <summary>Argument: the elapsed time as text.</summary>
        Time
        ''' <summary>Argument: a DataInfo with the text and percent of the bar.</summary>
        FirstValue
    End Enum

    ''' <summary>The text and the value (0 to 100) of one bar.</summary>
    Public Class DataInfo
        Public Sub New(tipInfo As String, value As Integer)
            Me.TipInfo = tipInfo
            Me.Value = value
        End Sub
        Public Property TipInfo As String
        Public Property Value As Integer
    End Class

    ''' <summary>Set by the cancel button; cleared when a new window opens.</summary>
    Public Shared IsCancle As Boolean

    Private ReadOnly lblTip As New LabelControl()
    Private ReadOnly pbFirst As New ProgressBar()
    Private ReadOnly lblTime As New LabelControl()
    Friend WithEvents btnCancel As New SimpleButton()

    Public Sub New()
        IsCancle = False
        ProgressFormLayout.Arrange(Me, New Control() {lblTip, pbFirst}, lblTime, btnCancel)
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        IsCancle = True
        btnCancel.Enabled = False
    End Sub

    Public Overrides Sub ProcessCommand(cmd As [Enum], arg As Object)
        MyBase.ProcessCommand(cmd, arg)
        Select Case CType(cmd, SplashScreenCommand)
            Case SplashScreenCommand.Time
                lblTime.Text = CStr(arg)
            Case SplashScreenCommand.FirstValue
                ProgressFormLayout.Show(lblTip, pbFirst, CType(arg, DataInfo).TipInfo, CType(arg, DataInfo).Value)
        End Select
    End Sub
End Class
