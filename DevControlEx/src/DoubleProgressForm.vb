Imports DevExpress.XtraEditors
Imports DevExpress.XtraWaitForm

''' <summary>
''' The progress window DoubleProgress shows: an overall bar, a bar for the current component, the
''' time taken and a cancel button. A cancel is only noted (IsCancle); the job sees it at its next
''' SetProgress or SetProgressCPT.
''' </summary>
Public Class DoubleProgressForm
    Inherits WaitForm

    Public Enum SplashScreenCommand
        ''' <summary>Argument: the elapsed time as text.</summary>
        Time
        ''' <summary>Argument: a DataInfo for the overall bar.</summary>
        FirstValue
        ''' <summary>Argument: a DataInfo for the component bar.</summary>
        SencendValue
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

    Private ReadOnly lblFirst As New LabelControl()
    Private ReadOnly pbFirst As New ProgressBar()
    Private ReadOnly lblSecond As New LabelControl()
    Private ReadOnly pbSecond As New ProgressBar()
    Private ReadOnly lblTime As New LabelControl()
    Friend WithEvents btnCancel As New SimpleButton()

    Public Sub New()
        IsCancle = False
        ProgressFormLayout.Arrange(Me, New Control() {lblFirst, pbFirst, lblSecond, pbSecond}, lblTime, btnCancel)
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
                ProgressFormLayout.Show(lblFirst, pbFirst, CType(arg, DataInfo).TipInfo, CType(arg, DataInfo).Value)
            Case SplashScreenCommand.SencendValue
                ProgressFormLayout.Show(lblSecond, pbSecond, CType(arg, DataInfo).TipInfo, CType(arg, DataInfo).Value)
        End Select
    End Sub
End Class
