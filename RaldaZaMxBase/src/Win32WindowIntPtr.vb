''' <summary>
''' Wraps a raw window handle as IWin32Window. MainWindowHandle is zero when the process has no main
''' window.
''' </summary>
Public Class Win32WindowIntPtr
    Implements IWin32Window

    Private mIntPtr As IntPtr

    Private Sub New(ByVal pIntPtr As IntPtr)
        mIntPtr = pIntPtr
    End Sub

    Public ReadOnly Property Handle As IntPtr Implements IWin32Window.Handle
        Get
            Return mIntPtr
        End Get
    End Property

    Public Shared Function CreateCurrentProcess() As Win32WindowIntPtr
        Dim mainHandle As IntPtr = Process.GetCurrentProcess().MainWindowHandle
        Return New Win32WindowIntPtr(mainHandle)
    End Function
End Class
