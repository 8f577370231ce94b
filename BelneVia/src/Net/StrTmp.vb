Namespace Net
    ''' <summary>
    ''' Messages of the command framework.
    ''' </summary>
    Friend NotInheritable Class StrTmp
        Private Sub New()
        End Sub

        Friend Shared ReadOnly Property 必须设置父命令 As String
            Get
                Return "必须设置父命令"
            End Get
        End Property

        Friend Shared ReadOnly Property 父命令未执行_不能设置为子命令 As String
            Get
                Return "父命令未执行,不能设置为子命令"
            End Get
        End Property

        Friend Shared ReadOnly Property 命令执行过程中_CallBackMxClosed_发生错误_请联系开发人员测试排查错误 As String
            Get
                Return "命令执行过程中(CallBackMxClosed)发生错误,请联系开发人员测试排查错误"
            End Get
        End Property
    End Class
End Namespace
