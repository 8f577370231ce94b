' Builds a sub-command on ExcuteSingleCmdBase that can only run inside another command. The
' constructor requires a parent that is already executing, and it binds directly to the given
' control with an empty ExcuteParam and CommandParam instead of going through InitParam. If
' isStartDyn is set, it starts dynamic drawing at once. GetName and ParentExcuteCommand are sealed
' to return an empty name and the stored parent.
Imports BelneVia.Net

Namespace Command
''' <summary>
''' 单一子命令，不能单独弹出命令。只能用于其他命令中引用，
'''  是一个不含数据库操作的一次性专用子命令
''' </summary>
Public MustInherit Class ExcuteSingleSubCmdBase
    Inherits ExcuteSingleCmdBase


    Private mParentExcute As IExcuteCommand
    Protected Sub New(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal parentExcute As IExcuteCommand, ByVal isStartDyn As Boolean)
        If parentExcute Is Nothing Then Throw New Exception(StrTmp.必须设置父命令)
        If Not parentExcute.Param.IsRunningExcute Then Throw New Exception(StrTmp.父命令未执行_不能设置为子命令)
        mParentExcute = parentExcute
        _CadCommondBounding.Init(pCadObj, New ExcuteParam, Me)
        _CadCommondBounding.ExcuteCommandInfo.CmdParam = New CommandParam

        If isStartDyn Then
            StartDynDraw()

        End If

    End Sub

    Public NotOverridable Overrides Function GetName() As String
        Return ""
    End Function

    Public NotOverridable Overrides ReadOnly Property ParentExcuteCommand As IExcuteCommand
        Get
            Return mParentExcute
        End Get
    End Property

End Class
End Namespace
