''' <summary>
''' 用户自定义组件接口
''' </summary>
Public Interface ICustomComponent
    ''' <summary>
    ''' Read-write: callers may read or replace the implementer's custom control.
    ''' </summary>
    Property CustomControl() As CustomComponent
End Interface
