' HookKeyBase is what the hook dispatches to: a form, overridable key handlers, and an optional
' child handler that Hook runs before HookKeyDown. TempHookKey wraps a form and a HookKeyDown
' delegate so a handler can be registered without subclassing.
Imports System.Windows.Forms

Namespace Hook
    Public Class TempHookKey
        Inherits HookKeyBase
        Private mForm As Form
        Private mFunc As HookKeyDown
        Public Sub New(pIntPr As Form, ByVal pfunc As HookKeyDown)
            mForm = pIntPr
            mFunc = pfunc
        End Sub
        Public Overrides Sub HookKeyDown(e As KeyBoardEventArgs)
            mFunc.Invoke(e)
        End Sub

        Public Overrides Function GetFrom() As Form
            Return (mForm)
        End Function
    End Class
    Public MustInherit Class HookKeyBase

        Friend mChildrenHookKeyDown As HookKeyDown
        Public MustOverride Function GetFrom() As Form
        Public Overridable Sub HookKeyDown(ByVal e As KeyBoardEventArgs)

        End Sub
        Public Overridable Sub HookKeyUp(ByVal e As KeyBoardEventArgs)

        End Sub
        ''' <summary>
        ''' Reads the form's Handle on each call, and AddHook uses it as the dictionary key.
        ''' </summary>
        Friend ReadOnly Property Handle As IntPtr
            Get
                Return GetFrom().Handle
            End Get
        End Property
    End Class
End Namespace
