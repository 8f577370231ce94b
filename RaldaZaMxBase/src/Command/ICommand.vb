Imports AxMxDrawXLib
Namespace Command
''' <summary>
''' 命令组
''' </summary>
Public Interface IExcute
    ''' <summary>
    ''' 执行新命令 
    ''' </summary>
    Function Execute(ByVal cadObj As MxCadDraw,
                     ByVal param As ExcuteParam) As IExcuteCommand

    ''' <summary>
    ''' 获取命令信息
    ''' </summary>
    ''' <returns>名称</returns>
    Function GetName() As String

End Interface


''' <summary>
''' Values are set explicitly, so stored or compared numbers keep their meaning if members are
''' reordered.
''' </summary>
Public Enum FunctionType
    ''' <summary>
    ''' 绘制类函数
    ''' </summary>
    DrawingType = 0
    ''' <summary>
    ''' 是否确认执行
    ''' </summary>
    IsOk = 1
End Enum

''' <summary>
''' 绘制的接口
''' </summary>
Public Interface IDynWorldDrawing
    ''' <summary>
    ''' A type can implement only this to take part in dynamic drawing without being a full command.
    ''' </summary>
    Sub DynWorldDrawing(e As _DMxDrawXEvents_DynWorldDrawEvent)
End Interface

''' <summary>
''' 命令执行的接口
''' </summary>
Public Interface IExcuteCommand
    Inherits IExcute

    ''' <summary>
    ''' 上一个命令   
    ''' </summary>
    ReadOnly Property ParentExcuteCommand() As IExcuteCommand

    ''' <summary>
    ''' 初始化参数，对相关参数进行初始化
    ''' </summary>
    ''' <param name="CadObj"></param>
    ''' <param name="param"></param>
    Sub InitParam(ByVal CadObj As MxCadDraw,
                  ByVal param As ExcuteParam)


    ''' <summary>
    ''' 执行命令行
    ''' </summary>
    ''' <param name="param"></param>
    Sub DoCommand(ByVal param As CommandParam)

    ''' <summary>
    ''' 对于将要完成命令的盖子，回到之前命令，从而进行下一步的操作
    ''' </summary>
    Sub CommandRun(ByVal id As Int16, ByVal ParamArray inObjs As Object())

    ''' <summary>
    ''' 动态绘制RT108使用
    ''' </summary>
    ''' <param name="e"></param>
    Sub DynWorldDraw(e As _DMxDrawXEvents_DynWorldDrawEvent)

    ReadOnly Property MxDrawEx As MxCadDraw

    ''' <summary>
    ''' Declared directly rather than inherited from IDisposable, so an IExcuteCommand variable
    ''' cannot be released by a Using block.
    ''' </summary>
    Sub Dispose()
End Interface

End Namespace
