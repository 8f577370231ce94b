Imports AxMxDrawXLib

Namespace Command
    ''' <summary>
    ''' Receives the result of a CAD command started through DoCommand: the command id and the
    ''' arguments that were passed with it.
    ''' </summary>
    Public Interface ICommandRunning
        Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
    End Interface

    ''' <summary>
    ''' The work a command does when ExcuteCmdManager starts it, with the arguments given to Excute.
    ''' </summary>
    Public Interface IExecuting
        Function Executing(ByVal cadObj As AxMxDrawX, ByVal ParamArray inargs() As Object) As Boolean
    End Interface
End Namespace
