' Shows one shared DevExpress wait form through a static SplashScreenManager; Start replaces any
' open form, and the setters and Close act only while it is visible.
Imports DevExpress.XtraSplashScreen

Public Class LoadingProgress
    Private Shared mSsmgr As SplashScreenManager 

    Public Shared Sub SetDescription(v As String)
        If IsClosed() Then Return
        mSsmgr.SetWaitFormDescription(v)
    End Sub

    Public Shared Sub SetCaption(v As String)
        If IsClosed() Then Return
        mSsmgr.SetWaitFormCaption(v)
    End Sub

    Public Shared Sub Start(form As Windows.Forms.Form)
        ' Shuts any earlier wait form before the shared manager is replaced.
        Close()

        If form Is Nothing Then
            ' A blank Form becomes the parent when none is given.
            form = New Windows.Forms.Form()
        End If

        mSsmgr = New SplashScreenManager(form, GetType(LoadingProgressForm), True, True)
        mSsmgr.ShowWaitForm()
        mSsmgr.SetWaitFormCaption("请稍等")
        mSsmgr.SetWaitFormDescription("正在加载中...")
    End Sub

    Public Shared Sub Close()
        If IsClosed() Then Return
        mSsmgr.CloseWaitForm()
    End Sub

    ''' <summary>
    ''' True before Start or once the form is hidden, so the other calls then do nothing.
    ''' </summary>
    Private Shared Function IsClosed() As Boolean
        If mSsmgr IsNot Nothing Then
            If mSsmgr.IsSplashFormVisible Then Return False
        End If
        Return True
    End Function
End Class

Public Class ProgressException
    Inherits Exception

    Public Const ExceptionMsg = "进度条取消异常"
    ''' <summary>
    ''' Returns only the constant, without type name or stack trace.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ExceptionMsg
    End Function
End Class
