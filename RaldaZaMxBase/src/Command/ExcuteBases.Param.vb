Imports AxMxDrawXLib

Namespace Command
    Partial Public Class ExcuteFormCmdBase
        Private ReadOnly Property IExcuteCommand_Param As ExcuteCommandInfo Implements IExcuteCommand.Param
            Get
                Return Param
            End Get
        End Property

        Private ReadOnly Property IExcuteCommand_MxDrawEx As MxCadDraw Implements IExcuteCommand.MxDrawEx
            Get
                Return MxDrawEx
            End Get
        End Property
    End Class

    Partial Public MustInherit Class ExcuteMixedBase
        ''' <summary>Body of the function, run once when it starts; drawing commands may follow through DoCommand.</summary>
        Protected MustOverride Function Executing(ByVal pCadObj As MxCadDraw, ByVal ParamArray inargs() As Object) As Boolean

        Private Function IExecuting_Executing(cadObj As MxCadDraw, ParamArray inargs() As Object) As Boolean Implements IExecuting.Executing
            Return Executing(cadObj, inargs)
        End Function

        Private ReadOnly Property IExcuteCommand_Param As ExcuteCommandInfo Implements IExcuteCommand.Param
            Get
                Return Param
            End Get
        End Property

        Private ReadOnly Property IExcuteCommand_MxDrawEx As MxCadDraw Implements IExcuteCommand.MxDrawEx
            Get
                Return MxDrawEx
            End Get
        End Property
    End Class

    Partial Public MustInherit Class ExcuteSingleCmdBase
        ''' <summary>Handles the result of the command; the command is cleaned up afterwards.</summary>
        Protected MustOverride Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)

        Private Sub ICommandRunning_CommandRunning(id As Short, inObjs() As Object) Implements ICommandRunning.CommandRunning
            CommandRunning(id, inObjs)
        End Sub

        Private ReadOnly Property IExcuteCommand_Param As ExcuteCommandInfo Implements IExcuteCommand.Param
            Get
                Return Param
            End Get
        End Property

        Private ReadOnly Property IExcuteCommand_MxDrawEx As MxCadDraw Implements IExcuteCommand.MxDrawEx
            Get
                Return MxDrawEx
            End Get
        End Property
    End Class

    Partial Public MustInherit Class ExcuteSingleFuctionBase
        ''' <summary>Body of the function; it runs once and the function then closes.</summary>
        Protected MustOverride Function Executing(ByVal pCadObj As MxCadDraw, ByVal ParamArray inargs() As Object) As Boolean

        Private Function IExecuting_Executing(cadObj As MxCadDraw, ParamArray inargs() As Object) As Boolean Implements IExecuting.Executing
            Return Executing(cadObj, inargs)
        End Function

        ''' <summary>A one-shot function starts no drawing command, so no result arrives.</summary>
        Private Sub IExcuteCommand_CommandRun(id As Short, ParamArray inObjs() As Object) Implements IExcuteCommand.CommandRun
        End Sub

        ''' <summary>A one-shot function draws no preview.</summary>
        Private Sub IExcuteCommand_DynWorldDraw(e As _DMxDrawXEvents_DynWorldDrawEvent) Implements IExcuteCommand.DynWorldDraw
        End Sub

        Private ReadOnly Property IExcuteCommand_Param As ExcuteCommandInfo Implements IExcuteCommand.Param
            Get
                Return Param
            End Get
        End Property

        Private ReadOnly Property IExcuteCommand_MxDrawEx As MxCadDraw Implements IExcuteCommand.MxDrawEx
            Get
                Return MxDrawEx
            End Get
        End Property
    End Class
End Namespace
