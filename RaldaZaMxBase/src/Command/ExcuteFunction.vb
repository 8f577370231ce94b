' Wraps a CommandRunFunc delegate as a command. ExcuteCommandFunction calls it with a CAD
' command's results when that command completes, while ExcuteFunction calls it with the input
' arguments directly during Execute.
Imports System
Imports RaldaZa.MxBase.Command

Namespace Command
    Public Class ExcuteCommandFunction
        Inherits ExcuteSingleCmdBase
        Private _Run As CommandRunFunc
        Public Sub New(ByVal pRun As CommandRunFunc)
            _Run = pRun
        End Sub
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            _Run.Invoke(inObjs)
        End Sub

        ''' <summary>
        ''' The delegate's hash code serves as the name, so wrappers around equal delegates count as
        ''' the same command in ExcuteCmdManager.
        ''' </summary>
        Public Overrides Function GetName() As String
            Return Me._Run.GetHashCode.ToString
        End Function

    End Class

    Public Class ExcuteFunction
        Inherits ExcuteSingleFuctionBase

        Private _Run As CommandRunFunc
        Public Sub New(ByVal pRun As CommandRunFunc)
            _Run = pRun
        End Sub

        Public Overrides Function GetName() As String
            Return Me._Run.GetHashCode.ToString
        End Function
        Protected Overrides Function Executing(pCadObj As MxCadDraw, ParamArray inargs() As Object) As Boolean
            _Run.Invoke(inargs)
            Return True
        End Function

    End Class
End Namespace
