' Board-rebar edit command. It shows the EditBoardRebar panel and listens for floor selection
' changes while it is active. A floor change disposes the active command and clears the range
' polyline. Closing removes the listener, clears the polyline, hides the panel and posts a
' guidance message.
Imports AxMxDrawXLib
Imports BelneVia.Command
Imports RenraRio.CxEvent
Imports AlriDor

Namespace CxFmLib
    Public Class BoardRebarEdit
        Inherits ExcuteMixedBase
        Protected Overrides Function Executing(pCadObj As AxMxDrawX, ParamArray inargs() As Object) As Boolean
            Param.StartPressExcuteExitExcute()
            Param.StartPressCategoryTypeExitExcute()
            ' This must stay paired with the RemoveHandler in OnClosed; otherwise each run would
            ' add another subscription, and FloorChange would keep firing after close.
            AddHandler m_DbM.SelectFloorNodeChange, AddressOf FloorChange
            Call m_UiM.ControlManage.SetVisible(EControlName.EditBoardRebar, True)
            Return True
        End Function

        Public Overrides Function GetName() As String
            Return "BoardRebarEdit"
        End Function
        Protected Overrides Sub OnClosed()
            RemoveHandler m_DbM.SelectFloorNodeChange, AddressOf FloorChange
            CxFmLib.CustomBoardRebar.ClearRangePolyline()
            Call m_UiM.ControlManage.SetVisible(EControlName.EditBoardRebar, False)
            m_UiM.GuidanceTool.SetInfo("不支持编辑钢筋")
        End Sub

        Private Sub FloorChange(obj As Object, e As CxEventArgs)
            ' This disposes ExcuteCmdManager.ActivityExcuteCommand, which is whichever command is
            ' active and not necessarily this instance.
            ExcuteCmdManager.ActivityExcuteCommand.DisposeSub()
            CxFmLib.CustomBoardRebar.ClearRangePolyline()
        End Sub
    End Class
End Namespace
