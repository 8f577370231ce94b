Imports DevExpress.XtraSplashScreen

''' <summary>
''' Holds the state that SingleProgress shares with its timer thread: the wait-form manager, the
''' start time and the run flag.
''' </summary>
Friend Class ProgressData
    Public mSplashScreenManager As SplashScreenManager
    Public mStartTime As DateTime
    Public firstValue As Double
    ''' <summary>
    ''' The timer thread loops while this is True, and clearing it ends that loop.
    ''' </summary>
    Public IsRun As Boolean
    Public mForm As Form
    Public sencendValue As Double

    Public Sub New(form As Form, type As Type)
        IsRun = True
        ' The wait form is shown as soon as the object is built, and the start time is recorded
        ' right after.
        mSplashScreenManager = New SplashScreenManager(form, type, False, False)
        mSplashScreenManager.ShowWaitForm()
        mForm = form
        mStartTime = Now
    End Sub

    ''' <summary>
    ''' Subtracts the hour, minute and second fields and borrows across each. For example, a start
    ''' of 10:59:50 and a current time of 11:00:05 give -45 seconds and then 0 minutes, so the
    ''' result is "0时0分15秒".
    ''' </summary>
    Public Function GetTimeStr() As String
        Dim time = Now

        Dim hoursd = time.Hour - mStartTime.Hour
        Dim minsd = time.Minute - mStartTime.Minute
        Dim secd = time.Second - mStartTime.Second
        If secd < 0 Then
            minsd -= 1
            secd += 60
        End If

        If minsd < 0 Then
            ' When midnight has passed, start 23:59:50 and now 00:00:10 give hours -23+24-1=0, so
            ' the result is "0时0分20秒".
            If mStartTime.Date <> time.Date Then
                hoursd += 24
                hoursd -= 1
                minsd += 60
            Else
                hoursd -= 1
                minsd += 60
            End If
        End If

        If hoursd < 0 Then
            hoursd += 24
        End If

        Dim str = hoursd & "时" & minsd & "分" & secd & "秒"
        Return str
    End Function

End Class
