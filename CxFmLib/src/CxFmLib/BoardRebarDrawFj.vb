' Board-rebar selection command. Executing calls the Param press setup methods, starts attribute
' lookup for the active component node and shows the BoardRebarSelect panel. OnClosed hides the
' panel and ends the lookup again.
Imports AxMxDrawXLib
Imports BelneVia.Command
Imports CxFmLib.UI
Imports AlriDor

Namespace CxFmLib
    Public Class BoardRebarDrawFj
        Inherits ExcuteMixedBase
        Protected Overrides Function Executing(pCadObj As AxMxDrawX, ParamArray inargs() As Object) As Boolean
            Param.StartPressExcuteExitExcute()
            Param.StartPressCategoryTypeExitExcute()
            Param.StartPressFloorExitExcute()
            Call LookUpAttr.Start(Me, {m_UiM.ActivityCptNode.Sy})
            Call m_UiM.ControlManage.SetVisible(EControlName.BoardRebarSelect, True)
            Return True
        End Function

        Public Overrides Function GetName() As String
            Return "BoardRebarDrawFj"
        End Function

        ''' <summary>
        ''' Undoes what Executing showed, so the panel and the lookup do not stay active once the
        ''' command has closed.
        ''' </summary>
        Protected Overrides Sub OnClosed()
            Call m_UiM.ControlManage.SetVisible(EControlName.BoardRebarSelect, False)
            Call LookUpAttr.Close()
        End Sub
    End Class
End Namespace
