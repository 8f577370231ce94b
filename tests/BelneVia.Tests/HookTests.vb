Imports System.Reflection
Imports System.Windows.Forms
Imports BelneVia.Hook

Public Class HookTests
    <Fact>
    Public Sub ShortcutHistoryKeepsThreeKeysAndFlagsQuickRepeats()
        Dim h As New HistroyShortcutkey
        Assert.True(h.AddKeys(New Info(-1, Keys.ControlKey)))
        Assert.True(h.AddKeys(New Info(100, Keys.K)))
        ' The same key again within 400 ms replaces the last one and is a quick repeat.
        Assert.False(h.AddKeys(New Info(50, Keys.K)))
        Assert.True(h.AddKeys(New Info(500, Keys.C)))
        Assert.True(h.AddKeys(New Info(100, Keys.D)))
        Assert.Equal("K+C+D", h.GetContinueConbine())
        ' A pause over a second starts a new sequence.
        Assert.True(h.AddKeys(New Info(1500, Keys.E)))
        Assert.Equal("E", h.GetContinueConbine())
    End Sub

    ''' <summary>
    ''' The native low-level hook gets no key here (the Windows API stand-in), so the key is put where
    ''' the hook procedure leaves it and the timer's tick handler is run, as the hook's timer runs it.
    ''' </summary>
    Private Shared Sub Deliver(ByVal form As Form, ByVal key As Keys, ByVal quick As Boolean)
        Dim hook = GetType(HookManager).GetField("mHook", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim t = hook.GetType()
        Dim registered = t.GetMethod("GetHookKeyBase", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(hook, New Object() {form.Handle})
        t.GetField("mBase", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(hook, registered)
        t.GetField("tempE", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(hook, New KeyBoardEventArgs(CInt(key), New HistroyShortcutkey, quick))
        t.GetMethod("TimerKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(hook, New Object() {Nothing, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub KeyGoesToTheRegisteredFormAfterItsChildHandler()
        Using form As New Form
            Dim got As New List(Of String)
            HookManager.AddHook(form, Sub(e) got.Add("form:" & e.KeyCode.ToString()))
            HookManager.AddChildrenHook(form, Sub(e) got.Add("child:" & e.KeyCode.ToString()))
            Deliver(form, Keys.F3, False)
            Assert.Equal(New String() {"child:F3", "form:F3"}, got.ToArray())

            ' A quick repeat reaches the child handler only; a cancel by the child stops the form's.
            got.Clear()
            Deliver(form, Keys.F3, True)
            HookManager.AddChildrenHook(form, Sub(e) e.IsCancle = True)
            Deliver(form, Keys.F4, False)
            Assert.Equal(New String() {"child:F3"}, got.ToArray())

            HookManager.RemoveChildrenHook(form)
            Deliver(form, Keys.F5, False)
            Assert.Equal(New String() {"child:F3", "form:F5"}, got.ToArray())
        End Using
    End Sub
End Class
