''' <summary>
''' Backed by UShort, so every value must stay within 0 to 65535.
''' </summary>
Public Enum MxExitState As UShort
    ''' <summary>
    ''' 执行完成
    ''' </summary>
    OK = 0
    ''' <summary>
    ''' 按ESC结束
    ''' </summary>
    Esc = 1
    ''' <summary>
    ''' Enter结束
    ''' </summary>
    Enter = 2
    ''' <summary>
    ''' 按空格
    ''' </summary>
    Blank = 3
    ''' <summary>
    ''' 鼠标右键
    ''' </summary>
    MouseRight = 4
    ''' <summary>
    ''' 输入命令取消
    ''' </summary>
    Command = 5
    ''' <summary>
    ''' 未知的结束方式
    ''' </summary>
    Unknown = 6
End Enum
