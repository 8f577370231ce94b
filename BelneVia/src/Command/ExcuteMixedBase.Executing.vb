Namespace Command
    Partial Public Class ExcuteMixedBase
        ''' <summary>
        ''' Runs once when the command starts; the arguments are those given to ExcuteCmdManager.Excute.
        ''' </summary>
        Protected MustOverride Function Executing(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal ParamArray inargs() As Object) As Boolean Implements IExecuting.Executing
    End Class
End Namespace
