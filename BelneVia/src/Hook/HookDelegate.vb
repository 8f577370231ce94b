Namespace Hook
''' <summary>
''' 键盘委托传递
''' </summary>
''' <param name="e">按键参数</param>
Public Delegate Sub HookKeyDown(ByVal e As KeyBoardEventArgs)
End Namespace
