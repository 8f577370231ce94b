' Command started from a button. Executing marks the button red and turns grip points on, Escape
' or a right press ends the command, and OnClosed restores the button's default color and turns
' grip points off.
Imports System.Drawing
Imports System.Windows.Forms
Imports RaldaZa.MxBase.Command
Imports RaldaZa.MxBase.Hook
Imports MxDrawXLib

''' <summary>
''' 通过按钮,把自己放入进去执行。
''' </summary>
Public Class MxFunction
    Inherits ExcuteMixedBase
    Private btn As Button
    Protected Overrides Function Executing(pCadObj As MxCadDraw, ParamArray inargs() As Object) As Boolean
        ' The first argument must be the Button, and OnClosed reads btn, so Executing has to run
        ' first.
        btn = inargs(0)
        btn.BackColor = Color.Red
        pCadObj.MxDraw.EnableGripPoint(True)
        Return True
    End Function

    Protected Overrides Sub OnKeyEvent(e As HookKeyEventArgs)
        If e.KeyCode = Keys.Escape Then
            MxDrawEx.MxDraw.ClearCurrentSelect()
            Dispose()
        End If
    End Sub

    Protected Overrides Sub OnMouse(e As HookMouseEventArgs)

        If e.Buttons = HookMouseButton.PressRight Then
            MxDrawEx.MxDraw.StopAllCommand()

        End If
    End Sub

    Public Overrides Function GetName() As String
        Return "MxFunction功能"
    End Function

    Protected Overrides Sub OnClosed()
        btn.BackColor = Color.FromName("Control")
        MxDrawEx.MxDraw.EnableGripPoint(False)

    End Sub
End Class
