' Holds one command's state flags and parameters, owned by the command's binding and exposed
' through each base class's Param property. Apart from IsRunningCommand and IsRunningExcute, whose
' setters are Friend, each flag is only switched on by its Start method, and only
' IsPressEscExitExcute can be cleared again. ExcuteCmdManager reads these flags on running
' commands to decide whether a new command is refused, replaces them or runs alongside them.
Imports MxDrawXLib
Imports AxMxDrawXLib


Namespace Command
    ''' <summary>
    ''' 指令性息
    ''' </summary>
    Public Class ExcuteCommandInfo

        Private _IsStartDrawTool As Boolean

        ''' <summary>
        ''' IsPressExcuteExitExcute starts as True, so by default ExcuteCmdManager ends or stops
        ''' this command when another one is started after it. No member in this class turns it back
        ''' off.
        ''' </summary>
        Friend Sub New()
            _IsPressExcuteExitExcute = True
        End Sub

        Public ReadOnly Property IsStartDrawTool As Boolean
            Get
                Return _IsStartDrawTool
            End Get
        End Property
        Public Sub StartDrawTool()
            _IsStartDrawTool = True
        End Sub

        Dim _IsRunningCommand As Boolean

        ''' <summary>
        ''' 是否运行指令中
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property IsRunningCommand() As Boolean
            Get
                Return _IsRunningCommand
            End Get
            Set(ByVal value As Boolean)
                _IsRunningCommand = value
            End Set
        End Property

        Dim _IsRunningExcute As Boolean

        ''' <summary>
        ''' Set to True by the bases' Execute. ExcuteCmdManager treats the last recorded command as
        ''' something to end only while this is True, and ExcuteSingleSubCmdBase refuses to start
        ''' under a parent where it is False.
        ''' </summary>
        Public Property IsRunningExcute As Boolean
            Get
                Return _IsRunningExcute
            End Get
            Friend Set(ByVal value As Boolean)
                _IsRunningExcute = value
            End Set
        End Property

        Dim _PressEscExitExcute As Boolean
        ''' <summary>
        ''' 是否按下Esc结束执行
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsPressEscExitExcute() As Boolean
            Get
                Return _PressEscExitExcute
            End Get
        End Property
        ''' <summary>
        ''' 开始按Esc结束执行
        ''' </summary>
        Public Sub StartPressEscExitExcute()
            _PressEscExitExcute = True
        End Sub

        '关闭按下Esc结束执行
        Public Sub ClosePressEscExitExcute()
            _PressEscExitExcute = False
        End Sub

        Dim _IsShieldPressSameRunningExcute As Boolean

        ''' <summary>
        ''' Read by ExcuteCmdManager on an already running command of the same name: when set, a
        ''' second start returns the new command without running it.
        ''' </summary>
        Public ReadOnly Property IsShieldPressSameRunningExcute As Boolean
            Get
                Return _IsShieldPressSameRunningExcute
            End Get
        End Property
        Public Sub StartShieldPressSameRunningExcute()
            _IsShieldPressSameRunningExcute = True
        End Sub

        Dim _IsPressExcuteExitExcute As Boolean

        ''' <summary>
        ''' 是否按结束
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend ReadOnly Property IsPressExcuteExitExcute() As Boolean
            Get
                Return _IsPressExcuteExitExcute
            End Get
        End Property
        Public Sub StartPressExcuteExitExcute()
            _IsPressExcuteExitExcute = True
        End Sub

        Dim _IsPressSameExcuteOnlyRunningCommand As Boolean

        ''' <summary>
        ''' 保留命令
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsPressSameExcuteOnlyRunningCommand As Boolean
            Get
                Return _IsPressSameExcuteOnlyRunningCommand
            End Get
        End Property
        ''' <summary>
        ''' 保留命令
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub StartPressSameExcuteOnlyRunningCommand()
            _IsPressSameExcuteOnlyRunningCommand = True
        End Sub


        Dim _IsPressFloorExitExcute As Boolean
        ''' <summary>
        ''' 是否按下楼层任一项结束执行
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsPressFloorExitExcute() As Boolean
            Get
                Return _IsPressFloorExitExcute
            End Get
        End Property

        ''' <summary>
        ''' 开始按下楼层任一项结束执行
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub StartPressFloorExitExcute()
            _IsPressFloorExitExcute = True
        End Sub

        Dim _IsPressCategoryTypeExitExcute As Boolean


        ''' <summary>
        ''' 是否按下构件分类任一项结束执行
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsPressCategoryTypeExitExcute() As Boolean
            Get
                Return _IsPressCategoryTypeExitExcute
            End Get
        End Property

        ''' <summary>
        ''' 开始按下构件分类任一项结束执行
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub StartPressCategoryTypeExitExcute()
            _IsPressCategoryTypeExitExcute = True
        End Sub

        Dim _IsPressMainPageExitExcute As Boolean


        ''' <summary>
        ''' 是否按下主界面结束执行
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsPressMainPageExitExcute() As Boolean
            Get
                Return _IsPressMainPageExitExcute
            End Get
        End Property

        ''' <summary>
        ''' 开始按下主界面结束执行
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub StartPressMainPageExitExcute()
            _IsPressMainPageExitExcute = True
        End Sub

        ''' <summary>
        ''' Both are Friend, so only code in this assembly can set them; ExcuteSingleSubCmdBase's
        ''' constructor assigns CmdParam.
        ''' </summary>
        Friend Property ExcuteParam As ExcuteParam

        Friend Property CmdParam As CommandParam
        Public Property Button As Object

    End Class
End Namespace
