' Event data for one key down: the virtual-key code, the shared key history, and whether it was a
' quick repeat of the previous key. A child handler can set IsCancle to stop the form's
' HookKeyDown.
Imports System.Windows.Forms
Namespace Hook
Public Class KeyBoardEventArgs
        Private _Code As Integer
        Private _isSameQuickly As Boolean
        Sub New(ByVal code As Integer, histroyShortcutkey As HistroyShortcutkey, ByVal pisSameQuickly As Boolean)
            _Code = code
            Me.HistroyShortcutkey = histroyShortcutkey
            _isSameQuickly = pisSameQuickly
        End Sub
        Public ReadOnly Property IsSameQuickly As Boolean
            Get
                Return _isSameQuickly
            End Get
        End Property
        Public Property HistroyShortcutkey As HistroyShortcutkey
        Public ReadOnly Property KeyCode() As Keys
            Get
                Return CType(_Code, Keys)

            End Get
        End Property
        Public Property IsCancle As Boolean
    End Class
End Namespace
