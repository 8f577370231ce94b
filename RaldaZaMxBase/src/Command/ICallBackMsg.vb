Namespace Command
'''<summary>
''' 系统函数的回掉
'''</summary>

Public Delegate Sub CommandRunFunc(ByVal inObjs As Object())
'''<summary>
''' 窗体关闭的回掉
'''</summary>
Public Delegate Sub CallBackClosed(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal tag As Object)

End Namespace
