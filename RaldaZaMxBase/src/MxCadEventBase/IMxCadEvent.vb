Imports AxMxDrawXLib
Namespace MxCadEventBase
''' <summary>
''' 响应Cad逻辑的接口
''' </summary>
Public Interface IMxCadEvent
    ''' <summary>
    ''' Release goes through MxDispose, not IDisposable, so a Using block cannot release an
    ''' IMxCadEvent.
    ''' </summary>
    ReadOnly Property IsDisposed As Boolean

    ''' <summary>
    ''' CAD控件的对象
    ''' </summary>
    ReadOnly Property MxCadObj As AxMxDrawXLib.AxMxDrawX

    ''' <summary>
    ''' 命令的ID号
    ''' </summary>
    ReadOnly Property CommandId As Short


    ''' <summary>
    ''' 完成命令
    ''' </summary>
    ''' <param name="e"></param>
    Sub ImplementCommandEvent(e As _DMxDrawXEvents_ImplementCommandEventEvent)

    ''' <summary>
    ''' 命令完成的时候
    ''' </summary>
    Sub CommandRuned()

    ''' <summary>
    ''' 动态绘画的时候
    ''' </summary>
    ''' <param name="e"></param>
    Sub DynWorldDraw(e As _DMxDrawXEvents_DynWorldDrawEvent)
    ''' <summary>
    ''' 键盘按下去时候发生
    ''' </summary>
    ''' <param name="key"></param>
    Sub KeyDown(key As Integer)
    ''' <summary>
    ''' 鼠标的事件
    ''' </summary>
    ''' <param name="e"></param>
    Sub MouseEvent(ByVal e As _DMxDrawXEvents_MouseEventEvent)

    ''' <summary>
    ''' Takes the control's event for a change in the current selection set.
    ''' </summary>
    Sub SelectModified(e As _DMxDrawXEvents_SelectModifiedEvent)

    ''' <summary>
    ''' 释放
    ''' </summary>
    Sub MxDispose()

    ''' <summary>
    ''' Prompt text from this handler reaches listeners through this event; sender is the raising
    ''' object.
    ''' </summary>
    Event TipMsgChanged(ByVal sender As Object, ByVal e As EventArg.TipMsgChangedEventArgs)

End Interface
End Namespace
