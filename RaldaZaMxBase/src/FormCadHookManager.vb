Imports MxDrawXLib
Imports RaldaZa.MxBase.Hook
''' <summary>
''' One HookHandle is shared by every form. Each form gets one HookKeyFunction holding all drawings
''' added on it.
''' </summary>
Public Class FormCadHookManager

    Private Shared mHookKeyBoard As New HookHandle

    ''' <summary>
    ''' 绑定了窗体
    ''' </summary>
    ''' <param name="cad"></param>
    ''' <remarks></remarks>
    Public Shared Sub AddCadObj(ByVal cad As MxCadDraw)
        ' A drawing without a MainForm is not hooked.
        If cad.MainForm Is Nothing Then Exit Sub

        Dim Base As HookKeyFunction = Nothing
        If mHookKeyBoard.Contains(cad.MainForm.Handle) Then
            Base = mHookKeyBoard.GetHook(cad.MainForm.Handle)
        Else
            Base = New HookKeyFunction(cad.MainForm)
            mHookKeyBoard.AddHook(Base)
        End If

        ' Adding the same drawing twice lists it twice, and KeyDown then passes every key to it
        ' twice.
        Base.AddCad(cad)
    End Sub

    Public Class HookKeyFunction
        Inherits HookIntPtrBase

        Private ListCad As New List(Of MxCadDraw)
        Private Form As Form

        Public Sub New(ByVal form As Form)
            Me.Form = form
        End Sub

        Public Sub AddCad(ByVal cad As MxCadDraw)
            ListCad.Add(cad)
        End Sub

        ''' <summary>
        ''' 速度异常的快 在这里实现了键盘钩子，发送按键信息，那么冲突的问题就出现了
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Overrides Sub PreKeyMessage(ByVal e As HookKeyEventArgs)
            Dim IsRunCad As MxCadDraw = Nothing

            If GetRuningCad(IsRunCad) = False Then
                Exit Sub
            End If

            Dim Info As New WinAPIClass.GUITHREADINFO
            ' Space is rerouted only when a drawing runs a command, the caret is in this form and
            ' the check below passes.
            If WinAPIClass.IsEditCursor(Info) = True Then
                If Info.hwndActive <> Form.Handle Then
                    Exit Sub
                End If

                If Me.GetFocusHandle(Form.Handle) = False Then
                    Exit Sub
                End If

                ' The hooked space is cancelled and typed again with SendKeys.SendWait. IsSendKey
                ' is set before sending, and the sent space is let through once.
                If e.KeyCode = Keys.Space Then
                    If IsSendKey = True Then
                        IsSendKey = False
                    Else
                        e.IsCancle = True
                        IsSendKey = True
                        SendKeys.SendWait(ChrW(Keys.Space))
                    End If
                End If
            End If
            MyBase.PreKeyMessage(e)
        End Sub

        Private Function GetFocusHandle(ByVal handle As IntPtr) As Boolean
            Dim Info As New WinAPIClass.GUITHREADINFO
            WinAPIClass.IsEditCursor(Info)
            Dim CF As IntPtr = Info.hwndFocus

            Do
                If handle = CF Then
                    Return True
                Else
                    Dim parent As IntPtr = WinAPIClass.GetParent(CF)
                    If parent.ToInt32 = 0 Then
                        Exit Do
                    Else
                        CF = parent
                    End If
                End If
            Loop

            Return False
        End Function

        ''' <summary>
        ''' Every drawing that is running a command gets the key, not only the first one.
        ''' </summary>
        Public Overrides Sub KeyDown(ByVal e As HookKeyEventArgs)
            For Each cad In ListCad
                If cad.IsRuningCommand = True Then
                    cad.HookKeyDelegate(e)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Mouse input goes only to the first drawing running a command. It is dropped while
        ''' InputControl.isShowDialog is True.
        ''' </summary>
        Public Overrides Sub MouseEvent(ByVal e As HookMouseEventArgs)
            If InputControl.isShowDialog = True Then
                Exit Sub
            End If

            Dim runCad As MxCadDraw = Nothing
            If GetRuningCad(runCad) Then

                If e.Buttons = HookMouseButton.PressLeft Then
                    Dim Info As New WinAPIClass.GUITHREADINFO
                    If WinAPIClass.IsEditCursor(Info) = True Then
                    End If
                End If

                runCad.MxDraw.MakeCurrentOcx()
                runCad.HookMouseDelegate(e)
            End If
        End Sub

        ''' <summary>
        ''' The first running drawing in insertion order is chosen.
        ''' </summary>
        Private Function GetRuningCad(ByRef cad As MxCadDraw) As Boolean
            For Each tmpCad In ListCad
                If tmpCad.IsRuningCommand Then
                    cad = tmpCad
                    Return True
                End If
            Next
            Return False
        End Function

        Public Overloads Overrides Function GetFrom() As System.Windows.Forms.Form
            Return Form
        End Function
    End Class

End Class
