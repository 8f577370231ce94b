Namespace Command
''' <summary>
''' 执行命令时参数
''' </summary>
''' <remarks></remarks>
Public Enum FunctionType
    ''' <summary>
    ''' 绘图参数
    ''' </summary>
    ''' <remarks></remarks>
    DrawingType

    ''' <summary>
    ''' 确定是否点击确定获取相关的参数模式，执行完这一个参数就可以取消模式
    ''' </summary>
    ''' <remarks></remarks>
    IsOk
End Enum
End Namespace
