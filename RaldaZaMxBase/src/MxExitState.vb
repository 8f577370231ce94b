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
    ''' <summary>
    ''' Names other parts use for the states above. States the control does not report (picks
    ''' of an edit session, keywords, tab or double clicks) get values of their own from 7 on,
    ''' so they never match a reported state. A selection ended normally leaves Enter (or Blank),
    ''' as GraphicFilter.GetEntityByUser reads it, so EnterUp, on which the edit commands leave
    ''' their selection, is not Enter; a selection left with Esc picked nothing (EntSel_IsNothing).
    ''' </summary>
    AllSuccess = 0
    mxetOk = 0
    none = 0
    ExitNone = 0
    ExitState_None = 0
    Escape = 1
    ESCEnter = 1
    EscExecuteExit = 1
    ExitState_Esc = 1
    enm_Escape = 1
    McEscapeState = 1
    SnapEsc = 1
    Cancel = 1
    CancelEnter = 1
    enm_Cancel = 1
    mxetCancel = 1
    UserBreak = 1
    UserExit = 1
    KeyHookExit = 1
    ExcuteExit = 1
    CloseACADEnter = 1
    PressCtrlC = 1
    EntSel_IsNothing = 1
    KeyReturn = 2
    McEnterState = 2
    mxetReturn = 2
    UserReturn = 2
    Space = 3
    McSpaceState = 3
    RightClick = 4
    Rightkey = 4
    enm_RightClick = 4
    McCommandState = 5
    ExitState_NewCommand = 5
    enm_CloseCommand = 5
    ResetCmd = 5
    BreakCommand = 5
    Undefined = 6
    ErrorEnter = 6
    ExitOther = 6
    KeyWord = 7
    ExitState_KeyWord = 7
    Move = 8
    Copy = 9
    Close = 10
    mxetClose = 10
    Back = 11
    TabClick = 12
    DoubleClick = 13
    EntSel_IsCustom = 14
    EntSel_IsInvalid = 15
    CategoryExit = 17
    ExitEntEdit = 18
    mxetCancelContinue = 19
    mxetCancelReturn = 20
    mxetReturnContinue = 21
    EnterUp = 22
End Enum
