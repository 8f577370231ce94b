''' <summary>
''' 联控组件的功能
''' </summary>
Public Enum LinkComponentFunction
    ''' <summary>
    ''' 显示网格
    ''' </summary>
    ShowGridMode
    ''' <summary>
    ''' 显示极轴跟踪
    ''' </summary>
    ShowPoloarTracee

    ''' <summary>
    ''' 显示正交
    ''' </summary>
    ShowORTHOMODE

    ''' <summary>
    ''' 显示智能捕捉
    ''' </summary>
    ShowOSMODE
End Enum
