Imports System.Threading

Public Class SingleProgress
    Private Shared mProgressData As ProgressData


    Public Shared Sub Start(form As Form)
        Close()
        mProgressData = New ProgressData(form, GetType(SingleProgressForm))
        Dim worker = New Thread(AddressOf ProgressThread)
        worker.Start()
    End Sub

    Private Shared Sub ProgressThread()
        While mProgressData.IsRun
            mProgressData.mSplashScreenManager.SendCommand(SingleProgressForm.SplashScreenCommand.Time, mProgressData.GetTimeStr())
            Thread.Sleep(100)
            Application.DoEvents()
        End While

    End Sub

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
        If SingleProgressForm.IsCancle Then Throw New ProgressException()
        mProgressData.firstValue = val
        mProgressData.mSplashScreenManager.SendCommand(SingleProgressForm.SplashScreenCommand.FirstValue, New SingleProgressForm.DataInfo(tipInfo, val))

    End Sub

    Public Shared Function GetNumTime() As String
        If mProgressData Is Nothing Then Return ""
        Return mProgressData.GetTimeStr()
    End Function

End Class
