' Demo command that runs the base step, asks the user to select entities, and keeps in a list only
' those that are curves.
Imports MxDrawXLib

Public Class MyCommandDrawArrayCurve
    Inherits DemoBase
    Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
        MyBase.CommandRunning(id, inObjs)
        Dim selSet As New MxDrawSelectionSetClass
        selSet.Select(MCAD_McSelect.McSelect_User, Nothing, Nothing, Nothing)
        If selSet.Count = 0 Then
            Return
        End If
        Dim listCurv As New List(Of MxDrawCurve)
        For index = 0 To selSet.Count - 1
            Dim ent = selSet.Item(index)
            ' Entities that are not curves are dropped silently, so a selection holding no curves
            ' leaves listCurv empty and the method returns.
            Dim pl = TryCast(ent, MxDrawCurve)
            If pl IsNot Nothing Then
                listCurv.Add(pl)
            End If
        Next
        If listCurv.Count = 0 Then
            Return
        End If

    End Sub

    Public Overrides Function GetName() As String
        Return "MyCommandDrawArrayCurve"
    End Function
End Class
