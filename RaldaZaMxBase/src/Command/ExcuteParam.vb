' Carries command arguments plus a flag bypassing ExcuteCmdManager's running-command checks.
Imports RaldaZa.MxBase.Command

Namespace Command
    Public Class ExcuteParam
        Public Property inArgs As Object()
        '放弃执行判断 方便某些方法不能重新再执行方法判断
        Public Property IsShielExcuteJudge As Boolean
    End Class
End Namespace
