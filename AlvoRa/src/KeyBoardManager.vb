Imports BelneVia.Command
Imports BelneVia.Hook

''' <summary>
''' The keys of the main window (and of the windows that pass their keys here): Esc ends the command
''' that runs; Space or Enter, while none runs, starts the last command again, as on a CAD command
''' line.
''' </summary>
Public Class KeyBoardManager
    Inherits HookKeyBase

    Private ReadOnly mUiM As AlriDor.UIManager

    Public Sub New(ByVal pUiM As AlriDor.UIManager)
        mUiM = pUiM
    End Sub

    Public Overrides Function GetFrom() As Form
        Return mUiM.MainForm
    End Function

    Public Overrides Sub HookKeyDown(ByVal e As KeyBoardEventArgs)
        Select Case e.KeyCode
            Case Keys.Escape
                ExcuteCmdManager.CloseEndExcute()
            Case Keys.Space, Keys.Enter
                If ExcuteCmdManager.GetRuningExcutes().Count = 0 Then ExcuteCmdManager.ExcutePre()
        End Select
    End Sub
End Class
