Imports System.Threading

Public Class SingleProgress
    ''' <summary>
    ''' Only one progress session exists at a time, and Start replaces it.
    ''' </summary>
    Private Shared mProgressData As ProgressData


    Public Shared Sub Start(form As Form)
        ' Closes any previous wait form and stops its timer thread before opening a new one.
        Close()
        If mProgressData IsNot Nothing Then mProgressData.IsRun = False
        Dim data = New ProgressData(form, GetType(SingleProgressForm))
        mProgressData = data
        ' The lambda captures the local data rather than the shared field, so each thread checks
        ' its own run flag.
        Dim worker = New Thread(Sub() ProgressThread(data))
        worker.Start()
    End Sub

    Private Shared Sub ProgressThread(data As ProgressData)
        While data.IsRun
            ' Sends the elapsed time to the form about every 100 ms.
            data.mSplashScreenManager.SendCommand(SingleProgressForm.SplashScreenCommand.Time, data.GetTimeStr())
            Thread.Sleep(100)
            Application.DoEvents()
        End While

    End Sub

    ''' <summary>
    ''' Counts as closed when nothing was started or the form is no longer visible.
    ''' </summary>
    Private Shared Function IsClosed() As Boolean
        If mProgressData Is Nothing Then
            Return True
        End If
        Return Not mProgressData.mSplashScreenManager.IsSplashFormVisible
    End Function

    Public Shared Sub Close()
        If IsClosed() Then
            Return
        End If
        mProgressData.mSplashScreenManager.CloseWaitForm()
        mProgressData.IsRun = False
    End Sub

    Public Shared Sub SetProgress(tipInfo As String, val As Integer)
        If IsClosed() Then
            Return
        End If
        ' A cancel request surfaces as an exception at the caller's next progress update.
        If SingleProgressForm.IsCancle Then Throw New ProgressException()
        mProgressData.firstValue = val
        mProgressData.mSplashScreenManager.SendCommand(SingleProgressForm.SplashScreenCommand.FirstValue, New SingleProgressForm.DataInfo(tipInfo, val))

    End Sub

    Public Shared Function GetNumTime() As String
        ' Returns an empty string when no session has started.
        If mProgressData Is Nothing Then Return ""
        Return mProgressData.GetTimeStr()
    End Function

End Class
