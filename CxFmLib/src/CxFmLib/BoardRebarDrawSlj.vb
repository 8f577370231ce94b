' Custom board-rebar drawing command. It runs the same start sequence as the selection command but
' shows the CustomBoardRebar panel. Closing hides that panel, ends attribute lookup and clears
' CustomBoardRebar's range polyline.
Imports AlriDor
Imports AxMxDrawXLib
Imports BelneVia.Command

Namespace CxFmLib
    Public Class BoardRebarDrawSlj
        Inherits ExcuteMixedBase

        Protected Overrides Function Executing(pCadObj As AxMxDrawX, ParamArray inargs() As Object) As Boolean
            Param.StartPressExcuteExitExcute()
            Param.StartPressCategoryTypeExitExcute()
            Param.StartPressFloorExitExcute()
            Call LookUpAttr.Start(Me, {m_UiM.ActivityCptNode.Sy})
            Call m_UiM.ControlManage.SetVisible(EControlName.CustomBoardRebar, True)
            Return True
        End Function

        Public Overrides Function GetName() As String
            Return "BoardRebarDrawFj"
        End Function

        Protected Overrides Sub OnClosed()
            Call m_UiM.ControlManage.SetVisible(EControlName.CustomBoardRebar, False)
            Call LookUpAttr.Close()
            ' The range polyline is cleared last so that it does not outlive the command, even
            ' though the panel is already hidden.
            CustomBoardRebar.ClearRangePolyline()
        End Sub
    End Class
End Namespace
