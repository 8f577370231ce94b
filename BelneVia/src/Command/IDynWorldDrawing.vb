' Lets an implementer handle the CAD control's dynamic world-draw event arguments.
Imports AxMxDrawXLib

Namespace Command
''' <summary>
''' 动态绘制事件
''' </summary>
''' <remarks></remarks>
Public Interface IDynWorldDrawing
    Sub DynWorldDrawing(ByVal e As _DMxDrawXEvents_DynWorldDrawEvent)
End Interface
End Namespace
