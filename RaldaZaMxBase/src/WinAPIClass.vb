Imports System.Runtime.InteropServices

#Region "为了消除按下空格键的时候不响应的问题，但是测试的时候会截获其他程序的空格键"
''' <summary>
''' Win32 declarations shared by the hooks and the focus and caret checks. Every member here except
''' IsEditCursor calls straight into user32 or kernel32.
''' </summary>
Public Class WinAPIClass

    ''' <summary>
    ''' The fields only reserve the space that rectCaret takes inside GUITHREADINFO. Their order and
    ''' Integer size must stay as they are.
    ''' </summary>
    Public Structure RECT
        Private Left As Integer
        Private Top As Integer
        Private Right As Integer
        Private Bottom As Integer
    End Structure

    <DllImport("User32.dll", EntryPoint:="GetCursor")>
    Public Shared Function GetCursor() As IntPtr

    End Function

    <DllImport("User32.dll", EntryPoint:="GetParent")>
    Public Shared Function GetParent(ByVal lpPoint As System.IntPtr) As IntPtr

    End Function

    <DllImport("User32.dll", EntryPoint:="GetFocus")>
    Public Shared Function GetFocus() As IntPtr

    End Function

    <DllImport("User32.dll", EntryPoint:="mouse_event")>
    Public Shared Sub mouse_event(ByVal dwFlags As Int64, ByVal dx As Int64, ByVal dy As Int64, ByVal cButtons As Int64, ByVal dwExtraInfo As Int64)

    End Sub


    <DllImport("User32.dll", EntryPoint:="SetFocus")>
    Public Shared Function SetFocus(ByVal lPr As IntPtr) As IntPtr

    End Function

#Region "消息定义"
    ''' <summary>
    ''' GetGUIThreadInfo fills this by position, so field order and types must match the native
    ''' layout exactly.
    ''' </summary>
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


    <DllImport("user32.dll")>
    Public Shared Function GetGUIThreadInfo(ByVal idThread As Integer,
                                            ByRef lpgui As GUITHREADINFO) As Boolean

    End Function

    <DllImport("User32.dll", EntryPoint:="GetWindowThreadProcessId", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)>
    Public Shared Function GetWindowThreadProcessId(ByVal hwnd As IntPtr, ByVal ID As Int32) As Int32

    End Function

    <DllImport("user32.dll")>
    Public Shared Function GetForegroundWindow() As IntPtr

    End Function

    ''' <summary>
    ''' Returns True only when the foreground window's thread reports a caret window, as happens
    ''' while a text box is being edited. Returns False when GetGUIThreadInfo fails. The filled
    ''' structure goes back through the ByRef argument.
    ''' </summary>
    Public Shared Function IsEditCursor(Optional ByRef guiThreadInfo As GUITHREADINFO = Nothing) As Boolean
        Dim hWindow As IntPtr = WinAPIClass.GetForegroundWindow()
        ' Get the thread ID of the target window so we can query its parameters
        Dim targetThreadID As Integer = WinAPIClass.GetWindowThreadProcessId(hWindow, IntPtr.Zero)
        ' Call GetGUIThreadInfo to get info about target thread

        ' Marshal.SizeOf(guiThreadInfo)是必须设置的参数，否则每次都去新的 guiThreadInfo 都是空的
        guiThreadInfo.cbSize = System.Runtime.InteropServices.Marshal.SizeOf(guiThreadInfo)

        If (Not WinAPIClass.GetGUIThreadInfo(targetThreadID, guiThreadInfo)) Then
            Return False
        End If

        ' Return True if the target window has the focus and is in the caret state
        If guiThreadInfo.hwndCaret = IntPtr.Zero Then
            Return False
        Else
            Return True
        End If

    End Function

#End Region

#Region "键盘钩子结构"
    ''' <summary>
    ''' One signature serves both low-level hooks. Windows keeps calling the delegate, so the caller
    ''' must hold a reference to it for as long as the hook is installed.
    ''' </summary>
    Public Delegate Function HookProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
    <DllImport("user32.dll", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)>
    Public Shared Function SetWindowsHookEx(ByVal idHook As Integer, ByVal lpfn As HookProc, ByVal hInstance As IntPtr, ByVal threadId As Integer) As Integer

    End Function

    ''' <summary>
    ''' Sequential layout lets Marshal.PtrToStructure copy the hook's lParam into these fields in
    ''' declared order. Reordering them changes which value each field receives.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Class KeyboardHookStruct
        Public vkCode As Integer
        Public ScanCode As Integer
        Public Flags As Integer
        Public Time As Integer
        Public DwExtraInfo As Integer
        Public Overrides Function ToString() As String
            Dim info As String = String.Format("vkCode:{0};scanCode:{1};flags:{2};dwExtraInfo:{3};time:{4}",
                                               vkCode, ScanCode, Flags, DwExtraInfo, Time)
            Return info
        End Function
    End Class

    <DllImport("user32.dll", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)>
    Public Shared Function CallNextHookEx(ByVal idHook As Integer, ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer

    End Function

    <DllImport("kernel32.dll", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)>
    Public Shared Function GetModuleHandle(ByVal lpModuleName As String) As IntPtr
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)>
    Public Shared Function UnhookWindowsHookEx(ByVal idHook As Integer) As Boolean

    End Function

#End Region

End Class
#End Region
