' Static entry point over one shared Hook instance. Forms register handlers through AddHook, and
' child handlers attach by window handle to forms that are already registered.
Imports System.Windows.Forms
Namespace Hook
Public Class HookManager

        Private Shared mHook As Hook = New Hook()

        Public Sub New()
        End Sub

        Public Shared Sub AddHook(ByVal pHookKeyBase As HookKeyBase)
            mHook.AddHook(pHookKeyBase)
        End Sub
        Public Shared Sub AddHook(ByVal pIntPr As Form, ByVal pfunc As HookKeyDown)
            mHook.AddHook(New TempHookKey(pIntPr, pfunc))
        End Sub
        ''' <summary>
        ''' Does nothing unless the form is already registered. Each form holds one child handler,
        ''' so a new call replaces the old one.
        ''' </summary>
        Public Shared Sub AddChildrenHook(ByVal pForm As Form, ByVal pfunc As HookKeyDown)
            Dim mBase = mHook.GetHookKeyBase(pForm.Handle)
            If mBase IsNot Nothing Then
                mBase.mChildrenHookKeyDown = pfunc
            End If

        End Sub

        Public Shared Sub StopHook()
            mHook.StopHook()
            ' A fresh Hook drops all registrations and the key history; the next AddHook installs
            ' a new hook.
            mHook = New Hook
        End Sub
        Public Shared Sub RemoveChildrenHook(ByVal pForm As Form)
            Dim mBase = mHook.GetHookKeyBase(pForm.Handle)
            If mBase IsNot Nothing Then
                mBase.mChildrenHookKeyDown = Nothing
            End If
        End Sub
    End Class
End Namespace
