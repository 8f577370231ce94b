Imports MxDrawXLib
''' <summary>
''' Shows the items of mIList in its own drawing. mIList must be set before the form loads.
''' </summary>
Friend Class ShowGraphyForm
    Public mIList As System.Collections.IList

    Dim CadObj As New MxCadDraw

    Private Sub ShowGraphyForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        CadObj.IsBoundingsEvent = False
        CadObj.ShowToolBars = True
        CadObj.ShowStatusBar = True
        CadObj.MxDraw.ShowCommandWindow = True

        CadObj.SetParentControl(Me)

        ' With Nothing the drawing stays empty. Items that are neither entities nor points are
        ' skipped, and each point goes to DrawCircle with 3.
        If mIList Is Nothing Then Exit Sub
        For Each obj In mIList
            If TypeOf obj Is MxDrawXLib.MxDrawEntity Then
                CadObj.DrawEntity(obj)
            ElseIf TypeOf obj Is MxDrawXLib.MxDrawPoint Then
                Dim pt = CType(obj, MxDrawXLib.MxDrawPoint)
                CadObj.DrawCircle(pt, 3)
            End If
        Next
    End Sub
End Class
