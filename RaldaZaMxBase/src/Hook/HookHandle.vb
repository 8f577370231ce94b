Namespace Hook
''' <summary>
''' Installs one low-level keyboard hook and one mouse hook for the whole process. Their input goes
''' to the registered form that is foreground or holds focus.
''' </summary>
Public Class HookHandle

    Private keyBoardHook As Integer = 0
    Private mouseHook As Integer = 0
    ''' <summary>
    ''' These fields keep the delegates alive while the hooks are installed.
    ''' </summary>
    Private KeyboardHookProcedure As WinAPIClass.HookProc
    Private MouseHookProcedure As WinAPIClass.HookProc
    Private mDicKeyBoardHookBase As New Dictionary(Of IntPtr, HookIntPtrBase)

    Public ReadOnly Property Count As Integer
        Get
            Return mDicKeyBoardHookBase.Count
        End Get
    End Property

    ''' <summary>
    ''' Walks from the focused window up through its parents until one is registered. Stops with
    ''' False when a window's parent is zero.
    ''' </summary>
    Private Function GetFocusHandle(ByRef base As HookIntPtrBase) As Boolean
        Dim focusHandle As IntPtr = WinAPIClass.GetFocus()

        Do
            If mDicKeyBoardHookBase.TryGetValue(focusHandle, base) Then
                Return True
            Else
                Dim parent As IntPtr = WinAPIClass.GetParent(focusHandle)
                If parent.ToInt32 = 0 Then
                    Exit Do
                Else
                    focusHandle = parent
                End If
            End If
        Loop

        Return False
    End Function

    Private Function KeyBoardHOOKProcReturn(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
        Dim msg As Integer = CInt(wParam)
        If Not (msg = 256) Then
            Return WinAPIClass.CallNextHookEx(keyBoardHook, nCode, wParam, lParam)
        End If

        Dim foreground As IntPtr = WinAPIClass.GetForegroundWindow()
        Dim hookBase As HookIntPtrBase = Nothing
        ' The foreground window is tried first, and the focus chain is only walked when it is not
        ' registered. Input that belongs to no registered form is passed on.
        If Not mDicKeyBoardHookBase.TryGetValue(foreground, hookBase) Then
            If Not GetFocusHandle(hookBase) Then
                Return WinAPIClass.CallNextHookEx(keyBoardHook, nCode, wParam, lParam)
            End If
        End If

        Dim hookStruct As WinAPIClass.KeyboardHookStruct = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(lParam, GetType(WinAPIClass.KeyboardHookStruct)), WinAPIClass.KeyboardHookStruct)
        Dim key As Keys = CType(hookStruct.vkCode, Keys)
        Dim args As New HookKeyEventArgs(key)

        ' PreKeyMessage can cancel before KeyDown sees the key. Returning 1 keeps the key from
        ' going any further.
        hookBase.PreKeyMessage(args)
        If args.IsCancle Then
            Return 1
        Else
            hookBase.KeyDown(args)
            If args.IsCancle Then
                Return 1
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Only the listed messages are forwarded, and each message number is cast straight to
    ''' HookMouseButton. Every path passes the message on to the next hook, so mouse input is never blocked.
    ''' </summary>
    Private Function MouseHookProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
        Dim msg As Integer = CInt(wParam)
        Select Case msg
            Case 513, 514, 516, 517, 519, 520
                Dim hookBase As HookIntPtrBase = Nothing
                If Not GetFocusHandle(hookBase) Then
                    Return WinAPIClass.CallNextHookEx(mouseHook, nCode, wParam, lParam)
                End If

                Dim args As New HookMouseEventArgs
                args.Buttons = CType(msg, HookMouseButton)
                hookBase.MouseEvent(args)
        End Select

        Return WinAPIClass.CallNextHookEx(mouseHook, nCode, wParam, lParam)
    End Function

    ''' <summary>
    ''' A handle that is already registered is ignored, so a second call neither adds a handler nor
    ''' replaces the base. Each hook is installed only while its handle is zero.
    ''' </summary>
    Public Sub AddHook(ByVal pHookKeyBase As HookIntPtrBase)
        Dim handle As IntPtr = pHookKeyBase.Handle
        If mDicKeyBoardHookBase.ContainsKey(handle) Then
            Exit Sub
        End If

        mDicKeyBoardHookBase.Add(handle, pHookKeyBase)
        ' Apart from StopHook, closing the form is the only way an entry leaves the dictionary.
        AddHandler pHookKeyBase.GetFrom().FormClosed, AddressOf FormClosedEventHandler

        If keyBoardHook = 0 Then
            KeyboardHookProcedure = New WinAPIClass.HookProc(AddressOf KeyBoardHOOKProcReturn)
            Dim curProcess As Process = Process.GetCurrentProcess()
            Dim curModule As ProcessModule = curProcess.MainModule
            Dim hInstance As IntPtr = WinAPIClass.GetModuleHandle(curModule.ModuleName)
            Dim WH_KEYBOARD_LL As Integer = 13
            keyBoardHook = WinAPIClass.SetWindowsHookEx(WH_KEYBOARD_LL, KeyboardHookProcedure, hInstance, 0)
        End If

        If mouseHook = 0 Then
            MouseHookProcedure = New WinAPIClass.HookProc(AddressOf MouseHookProc)
            Dim WH_MOUSE_LL As Integer = 14
            mouseHook = WinAPIClass.SetWindowsHookEx(WH_MOUSE_LL, MouseHookProcedure, IntPtr.Zero, 0)
        End If
    End Sub

    Private Sub FormClosedEventHandler(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        Dim closedForm As Form = CType(sender, Form)
        mDicKeyBoardHookBase.Remove(closedForm.Handle)
        RemoveHandler closedForm.FormClosed, AddressOf FormClosedEventHandler

        ' When the last form closes, both hooks are removed. StopHook zeroes the handles, so a
        ' later AddHook installs the hooks again.
        If mDicKeyBoardHookBase.Count = 0 Then
            StopHook()
        End If
    End Sub

    Public Function GetHook(ByVal handle As IntPtr) As HookIntPtrBase
        Dim hookBase As HookIntPtrBase = Nothing
        mDicKeyBoardHookBase.TryGetValue(handle, hookBase)
        Return hookBase
    End Function

    Public Function Contains(ByVal handle As IntPtr) As Boolean
        Return mDicKeyBoardHookBase.ContainsKey(handle)
    End Function

    ''' <summary>
    ''' Unhooks both, forgets every form even if an unhook fails, and returns True only when both
    ''' unhooks succeed.
    ''' </summary>
    Friend Function StopHook() As Boolean
        Dim retKeyboard As Boolean = WinAPIClass.UnhookWindowsHookEx(keyBoardHook)
        Dim retMouse As Boolean = WinAPIClass.UnhookWindowsHookEx(mouseHook)
        mDicKeyBoardHookBase.Clear()
        keyBoardHook = 0
        mouseHook = 0
        Return retKeyboard AndAlso retMouse
    End Function

End Class

''' <summary>
''' Handle is read from GetFrom() on every call and is the dictionary key. GetFrom must therefore
''' keep returning the same form.
''' </summary>
Public MustInherit Class HookIntPtrBase
    Public IsSendKey As Boolean

    Public MustOverride Function GetFrom() As Form

    Friend ReadOnly Property Handle As IntPtr
        Get
            Return GetFrom().Handle
        End Get
    End Property

    Public Overridable Sub PreKeyMessage(ByVal e As HookKeyEventArgs)
    End Sub

    Public Overridable Sub KeyDown(ByVal e As HookKeyEventArgs)
    End Sub

    Public Overridable Sub KeyUp(ByVal e As HookKeyEventArgs)
    End Sub

    Public Overridable Sub MouseEvent(ByVal e As HookMouseEventArgs)
    End Sub
End Class

Public Class HookKeyEventArgs
    Public ReadOnly Property KeyCode As Keys
    Public Property IsCancle As Boolean

    Public Sub New(ByVal code As Integer)
        _KeyCode = CType(code, Keys)
    End Sub
End Class

Public Class HookMouseEventArgs
    Public Buttons As HookMouseButton
End Class
End Namespace
