' Installs a keyboard hook with thread id 0 and routes key-down presses to registered forms.
' AddHook maps each form's window handle to its HookKeyBase and installs the hook on first use.
' HOOKProcReturn finds the target through the foreground window or the focus window's parent
' chain, and lets keys pass while the foreground thread shows a caret. It then records the press
' in HistroyShortcutkey and stores the event and target in tempE and mBase. The timer's next tick
' runs TimerKeyDown on the UI thread, so only the latest press before that tick is delivered.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing

Namespace Hook
    Friend Class Hook
        ''' <summary>
        ''' Holds the handle from SetWindowsHookEx. A value of 0 means no hook is installed: AddHook
        ''' checks this before installing, and StopHook restores it after unhooking.
        ''' </summary>
        Private hHook As Integer = 0

        Private HistroyShortcutkey As New HistroyShortcutkey
        ''' <summary>
        ''' Registered handlers keyed by their form's window handle; each handle maps to at most one
        ''' handler.
        ''' </summary>
        Private mDicHookBase As New Dictionary(Of IntPtr, HookKeyBase)
        ''' <summary>
        ''' Keeps the delegate passed to native code reachable while the hook is installed, since a
        ''' delegate referenced only by native code could be collected.
        ''' </summary>
        Private KeyboardHookProcedure As HookProc
        ''' <summary>
        ''' A Windows Forms timer used as a one-shot delay. It is started on each handled key down
        ''' and stopped in its own Tick, so handlers run on the UI thread rather than inside the
        ''' hook callback.
        ''' </summary>
        Private mTimer As New Timer()
        ''' <summary>
        ''' The pending event and its target, written by HOOKProcReturn and read by TimerKeyDown; a
        ''' second press before the tick overwrites both.
        ''' </summary>
        Private tempE As KeyBoardEventArgs
        Private mBase As HookKeyBase
        Private Sub TimerKeyDown(sender As Object, e As EventArgs)
            mTimer.Stop()
            ' The child handler runs first, even for quick repeats. Setting IsCancle on the shared
            ' args keeps the form's HookKeyDown from running.
            If mBase.mChildrenHookKeyDown IsNot Nothing Then
                mBase.mChildrenHookKeyDown.Invoke(tempE)
            End If
            If tempE.IsCancle Then
                Return
            End If
            ' A press of the same key within 400 ms of the previous one, such as a held key
            ' repeating, reaches only the child handler.
            If tempE.IsSameQuickly Then
                Return
            End If

            mBase.HookKeyDown(tempE)
        End Sub
        Friend Function GetHookKeyBase(intPtr As IntPtr) As HookKeyBase
            Dim mHook As HookKeyBase = Nothing
            mDicHookBase.TryGetValue(intPtr, mHook)
            ' Returns Nothing when the handle is not registered.
            Return mHook
        End Function
        Private Function GetFocusHandle(ByRef base As HookKeyBase) As Boolean
            ' Walks up from the focused window through its parents until a registered handle
            ' matches; for example, a text box inside a panel on a registered form matches at the
            ' form. A zero parent ends the walk with False.
            Dim CurrentControl = GetFocus()
            While True
                If mDicHookBase.TryGetValue(CurrentControl, base) Then
                    Return True
                End If
                Dim mp = GetParent(CurrentControl)
                If mp.ToInt32() = 0 Then Exit While

                CurrentControl = mp
            End While
            Return False
        End Function
        Private Function HOOKProcReturn(nCode As Integer, wParam As Integer, lParam As IntPtr) As Integer
            ' Only message &H100 is acted on; every other message goes straight to the next hook.
            If wParam <> &H100 Then
                Return CallNextHookEx(hHook, nCode, wParam, lParam)
            End If
            ' The foreground window is tried first, then the focus chain. Keys for windows not
            ' registered here pass through untouched.
            Dim TempHandle = GetForegroundWindow()
            Dim mHook As HookKeyBase = Nothing
            If Not mDicHookBase.TryGetValue(TempHandle, mHook) Then
                If Not GetFocusHandle(mHook) Then
                    Return CallNextHookEx(hHook, nCode, wParam, lParam)
                End If
            End If
            ' While the foreground thread shows a caret, for example in a text box, keys are left
            ' for typing and not handled as shortcuts.
            If IsEditCursor() Then
                Return CallNextHookEx(hHook, nCode, wParam, lParam)
            End If
            ' lParam points to the native key record, and only its virtual-key code is used.
            Dim kbh As KeyboardHookStruct = DirectCast(Marshal.PtrToStructure(lParam, GetType(KeyboardHookStruct)), KeyboardHookStruct)
            Dim mkey = CType(kbh.vkCode, Keys)


            Select Case wParam
                Case &H100
                    Dim blnSameQuickly = False
                    ' The first press into an empty history gets -1 ms, which AddKeys adds without
                    ' the reset or repeat checks. Later presses use the stopwatch time since the
                    ' previous handled press, and a False result marks a same-key repeat within
                    ' 400 ms.
                    If HistroyShortcutkey.IsNull Then
                        HistroyShortcutkey.AddKeys(New Info(-1, mkey))
                    Else
                        HistroyShortcutkey.Stopwatch.Stop()
                        Dim sencond = HistroyShortcutkey.Stopwatch.ElapsedMilliseconds
                        If Not HistroyShortcutkey.AddKeys(New Info(sencond, mkey)) Then
                            HistroyShortcutkey.Stopwatch.Restart()
                            blnSameQuickly = True
                        End If
                    End If
                    ' The args hold the live history, so if more presses arrive before the tick,
                    ' handlers see them too.
                    tempE = New KeyBoardEventArgs(CInt(mkey), HistroyShortcutkey, blnSameQuickly)
                    mBase = mHook
                    mTimer.Start()

                    ' Restarting here makes the next press measure its gap from this one.
                    HistroyShortcutkey.Stopwatch.Restart()
                    Return 0
                Case &H101

                Case &H104

                Case &H105

            End Select

            Return CallNextHookEx(hHook, nCode, wParam, lParam)
        End Function
        ''' <summary>
        ''' Appends one line to log.txt in the application folder, creating the file if needed.
        ''' </summary>
        Public Shared Sub WriteLog(msg As String)
            Dim mFileLog = Application.StartupPath & "\log.txt"
            System.IO.File.AppendAllText(mFileLog, msg & vbCrLf)
        End Sub
        ''' <summary>
        ''' Sequential layout lets Marshal.PtrToStructure fill these fields from the native key
        ''' record in this order.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)> _
        Public Class KeyboardHookStruct
            Public vkCode As Integer
            Public scanCode As Integer
            Public flags As Integer
            Public time As Integer
            Public dwExtraInfo As Integer
        End Class

        ''' <summary>
        ''' 矩形结构体
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)> _
        Public Structure RECT
            Private Left As Integer
            Private Top As Integer
            Private Right As Integer
            Private Bottom As Integer
        End Structure
        ''' <summary>
        ''' 窗体线程结构体
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)> _
        Public Structure GUITHREADINFO
            Public cbSize As Integer
            Public flags As Integer
            Public hwndActive As IntPtr
            Public hwndFocus As IntPtr
            Public hwndCapture As IntPtr
            Public hwndMenuOwner As IntPtr
            Public hwndMoveSize As IntPtr
            Public hwndCaret As IntPtr
            Public rectCaret As RECT
        End Structure


        <DllImport("User32.dll")> _
        Public Shared Function GetCursorPos(ByRef lpPoint As Point) As Boolean
        End Function
        <DllImport("User32.dll")> _
        Public Shared Function WindowFromPoint(lpPoint As Point) As IntPtr
        End Function
        ''' <summary>
        ''' Returns zero for a window without a parent, which ends the walk in GetFocusHandle.
        ''' </summary>
        <DllImport("User32.dll")> _
        Public Shared Function GetParent(lpPoint As IntPtr) As IntPtr
        End Function
        <DllImport("User32.dll")> _
        Public Shared Function GetFocus() As IntPtr
        End Function



        <DllImport("User32.dll", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)> _
        Public Shared Function CallNextHookEx(idHook As Integer, nCode As Integer, wParam As IntPtr, lParam As IntPtr) As Integer
        End Function


        <DllImport("User32.dll")> _
        Private Shared Function GetForegroundWindow() As IntPtr
        End Function


        <DllImport("User32.dll", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)> _
        Public Shared Function GetWindowThreadProcessId(hwnd As IntPtr, ID As Integer) As Integer
        End Function


        <DllImport("User32.dll")> _
        Private Shared Function GetGUIThreadInfo(idThread As Integer, ByRef lpgui As GUITHREADINFO) As Boolean
        End Function


        Public Delegate Function HookProc(nCode As Integer, wParam As Integer, lParam As IntPtr) As Integer


        <DllImport("User32.dll", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)> _
        Public Shared Function SetWindowsHookEx(idHook As Integer, lpfn As HookProc, hInstance As IntPtr, threadId As Integer) As Integer
        End Function


        <DllImport("kernel32.dll", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)> _
        Public Shared Function GetModuleHandle(lpModuleName As String) As IntPtr
        End Function


        <DllImport("User32.dll", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)> _
        Public Shared Function UnhookWindowsHookEx(idHook As Integer) As Boolean
        End Function
        ''' <summary>
        ''' Registering the same form again replaces its old handler. The hook and the Tick handler
        ''' are installed only while hHook is 0, so later registrations only add dictionary entries.
        ''' </summary>
        Public Sub AddHook(pHookKeyBase As HookKeyBase)
            Dim pIntPr = pHookKeyBase.Handle
            If mDicHookBase.ContainsKey(pIntPr) Then
                mDicHookBase.Remove(pIntPr)
            End If
            mDicHookBase.Add(pIntPr, pHookKeyBase)
            If hHook = 0 Then
                KeyboardHookProcedure = New HookProc(AddressOf HOOKProcReturn)
                Dim currentProcess As Process = System.Diagnostics.Process.GetCurrentProcess()
                Dim currentModule As ProcessModule = currentProcess.MainModule
                Dim hInstance As IntPtr = GetModuleHandle(currentModule.ModuleName)
                ' Thread id 0 with the main module's handle ties the hook to all threads rather
                ' than one. The returned handle is later passed to CallNextHookEx and
                ' UnhookWindowsHookEx.
                hHook = SetWindowsHookEx(13, KeyboardHookProcedure, hInstance, 0)
                AddHandler mTimer.Tick, AddressOf TimerKeyDown
            End If
        End Sub
        Friend Function StopHook() As Boolean
            ' On success hHook returns to 0 and the Tick handler is detached, so a later AddHook
            ' can install again. Registered forms stay in the dictionary.
            Dim result = UnhookWindowsHookEx(hHook)
            If result Then
                hHook = 0
                RemoveHandler mTimer.Tick, AddressOf TimerKeyDown
            End If
            Return result
        End Function
        ''' <summary>
        ''' Unregisters one form; the hook stays installed even when no forms remain.
        ''' </summary>
        Friend Sub Remove(pIntPr As IntPtr)
            If mDicHookBase.ContainsKey(pIntPr) Then
                mDicHookBase.Remove(pIntPr)
            End If
        End Sub
        ''' <summary>
        ''' Returns True when the foreground window's GUI thread currently has a caret window; a
        ''' failed query counts as no caret.
        ''' </summary>
        Private Shared Function IsEditCursor() As Boolean
            Dim mControl As IntPtr = GetForegroundWindow()

            Dim ControlThreadId = GetWindowThreadProcessId(mControl, IntPtr.Zero.ToInt32())
            Dim guiThreadInfo As GUITHREADINFO = New GUITHREADINFO()
            ' cbSize must hold the marshalled size before GetGUIThreadInfo is called.
            guiThreadInfo.cbSize = Marshal.SizeOf(guiThreadInfo)
            If GetGUIThreadInfo(ControlThreadId, guiThreadInfo) = False Then
                Return False
            Else
                If guiThreadInfo.hwndCaret = IntPtr.Zero Then
                    Return False
                Else
                    Return True
                End If

            End If
        End Function
    End Class
End Namespace
