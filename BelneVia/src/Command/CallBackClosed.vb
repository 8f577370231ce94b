Imports AxMxDrawXLib

Namespace Command
''' <summary>
''' 回调
''' </summary>
''' <param name="pCadObj">do</param>
''' <param name="tag">tag</param>
''' <remarks></remarks>
Public Delegate Sub CallBackClosed(ByVal pCadObj As AxMxDrawX, ByVal tag As Object)

End Namespace
