' Static controller for a splash window with two progress values, keeping the current run in one
' shared ProgressData. Start closes any earlier run, opens a new one and starts a thread that
' sends the elapsed-time string to the form every 100 ms until Close clears IsRun. The setters
' pass each value to the form and throw ProgressException once the form's cancel flag is set. Most
' members return early or a default while no splash form is visible.
Imports DevExpress.XtraSplashScreen

Public Class DoubleProgress

    Private Shared mProgressData As ProgressData

    Public Shared Sub Start(form As Form)
        Close()
        mProgressData = New ProgressData(form, GetType(DoubleProgressForm))
        ' The thread captures this local copy, so it keeps checking its own run's IsRun even after
        ' a later Start replaces the shared field.
        Dim data As ProgressData = mProgressData
        Dim thread As New Threading.Thread(Sub() ProgressThread(data))
        thread.Start()
    End Sub
    Private Shared Sub ProgressThread(data As ProgressData)
        Do While data.IsRun
            data.mSplashScreenManager.SendCommand(DoubleProgressForm.SplashScreenCommand.Time, data.GetTimeStr())
            Threading.Thread.Sleep(100)
            System.Windows.Forms.Application.DoEvents()
        Loop
    End Sub

    Public Shared Sub SetProgress(tipInfo As String, val As Double)
        If IsClosed() Then
            Return
        End If

        If DoubleProgressForm.IsCancle Then
            Throw New ProgressException()
        End If
        mProgressData.firstValue = val
        ' The stored value keeps its fraction, but CInt rounds half to even before sending, so
        ' 42.5 reaches the form as 42.
        mProgressData.mSplashScreenManager.SendCommand(DoubleProgressForm.SplashScreenCommand.FirstValue, New DoubleProgressForm.DataInfo(tipInfo, CInt(val)))
    End Sub

    Public Shared Sub SetProgressCPT(tipInfo As String, val As Double)
        If IsClosed() Then
            Return
        End If
        If DoubleProgressForm.IsCancle Then
            Throw New ProgressException()
        End If
        mProgressData.sencendValue = val
        mProgressData.mSplashScreenManager.SendCommand(DoubleProgressForm.SplashScreenCommand.SencendValue, New DoubleProgressForm.DataInfo(tipInfo, CInt(val)))
    End Sub
    Public Shared Function GetCurProgress() As Double
        If IsClosed() Then
            Return 0
        End If
        Return mProgressData.firstValue
    End Function
    Public Shared Function GetCurProgressCPT() As Double
        If IsClosed() Then
            Return 0
        End If
        Return mProgressData.sencendValue
    End Function
    Public Shared Sub Close()
        If IsClosed() Then
            Return
        End If
        mProgressData.mSplashScreenManager.CloseWaitForm()
        mProgressData.IsRun = False
    End Sub
    Public Shared Function IsCancle() As Boolean
        Return DoubleProgressForm.IsCancle
    End Function
    Private Shared Function IsClosed() As Boolean
        ' Treated as closed when the run was never started or the splash form is no longer
        ' visible, even if IsRun is still set.
        If Not mProgressData Is Nothing AndAlso mProgressData.mSplashScreenManager.IsSplashFormVisible Then
            Return False
        Else
            Return True
        End If
    End Function
    Public Shared Function GetNumTime() As String
        ' Unlike the other getters, this checks only that a run was ever started, not that the
        ' form is visible.
        If mProgressData Is Nothing Then
            Return ""
        End If
        Return mProgressData.GetTimeStr()
    End Function
End Class
