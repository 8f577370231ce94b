Namespace Command
    ''' <summary>Receives the result of a drawing command the object started.</summary>
    Public Interface ICommandRunning
        Sub CommandRunning(id As Short, inObjs() As Object)
    End Interface

    ''' <summary>Runs the body of a function on the drawing.</summary>
    Public Interface IExecuting
        Function Executing(cadObj As MxCadDraw, ParamArray inargs() As Object) As Boolean
    End Interface

    Partial Public Interface IExcuteCommand
        ''' <summary>Run flags of the command (running, what ends it).</summary>
        ReadOnly Property Param As ExcuteCommandInfo
    End Interface
End Namespace
