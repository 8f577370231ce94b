Namespace Command
    Partial Public Class ExcuteSingleCmdBase
        ''' <summary>
        ''' Handles the one CAD command this class runs; CommandRun ends and closes the command after it.
        ''' </summary>
        Protected MustOverride Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object) Implements ICommandRunning.CommandRunning
    End Class

    Partial Public Class ExcuteSingleSubCmdBase
        ''' <summary>
        ''' A sub-command on the parent's own control.
        ''' </summary>
        Protected Sub New(ByVal parentExcute As IExcuteCommand)
            Me.New(parentExcute, False)
        End Sub

        Protected Sub New(ByVal parentExcute As IExcuteCommand, ByVal isStartDyn As Boolean)
            Me.New(ParentCadObj(parentExcute), parentExcute, isStartDyn)
        End Sub

        ''' <summary>
        ''' As the three-argument constructor; with isPressEscExitExcute the command is marked to end on Esc.
        ''' </summary>
        Protected Sub New(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal parentExcute As IExcuteCommand, ByVal isStartDyn As Boolean, ByVal isPressEscExitExcute As Boolean)
            Me.New(pCadObj, parentExcute, isStartDyn)
            If isPressEscExitExcute Then Param.StartPressEscExitExcute()
        End Sub

        ''' <summary>
        ''' Nothing for a missing parent, so the main constructor reports that case itself.
        ''' </summary>
        Private Shared Function ParentCadObj(ByVal parentExcute As IExcuteCommand) As AxMxDrawXLib.AxMxDrawX
            If parentExcute Is Nothing Then Return Nothing
            Return parentExcute.CadObj
        End Function
    End Class
End Namespace
