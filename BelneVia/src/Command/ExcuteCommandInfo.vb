' Holds per-command state as Boolean flags that callers switch on through the Start methods and
' read through the Is properties, plus two argument holders, ExcuteParam and CommandParam. Only
' code inside this assembly can create these objects, because the constructor is Friend. The Esc
' flag is the only one with a matching Close method, so every other flag stays True for the life
' of the object once it is set.
Namespace Command
    Public Class ExcuteCommandInfo
        Private _PressEscExitExcute As Boolean
        Private _IsShieldPressSameRunningExcute As Boolean
        Private _IsPressExcuteExitExcute As Boolean
        Private _IsPressSameExcuteOnlyRunningCommand As Boolean
        Private _IsPressFloorExitExcute As Boolean
        Private _IsPressCategoryTypeExitExcute As Boolean
        Private _IsPressMainPageExitExcute As Boolean

        Friend Sub New()

        End Sub
        ''' <summary>
        ''' Backed by the implicit _IsStartDrawTool field. StartDrawTool writes that field directly
        ''' because the property has no setter.
        ''' </summary>
        Public ReadOnly Property IsStartDrawTool As Boolean

        Public Sub StartDrawTool()
            _IsStartDrawTool = True
        End Sub

        ''' <summary>
        ''' 表示该命令是是否是为脚本而调用，若是则值为true
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property IsRunningCommand As Boolean

        ''' <summary>
        ''' Backing field for IsRunningExcute. Anyone can read the property, but only this assembly
        ''' can set it. The flags below are different: public Start methods set them.
        ''' </summary>
        Private _IsRunningExcute As Boolean

        ''' <summary>
        ''' 表示构件是否处于命令调用中
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsRunningExcute As Boolean
            Get
                Return _IsRunningExcute
            End Get
            Friend Set(ByVal value As Boolean)
                _IsRunningExcute = value
            End Set
        End Property

        ''' <summary>
        ''' 捕捉Esc跳出命令
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsPressEscExitExcute As Boolean
            Get
                Return _PressEscExitExcute
            End Get
        End Property

        Public Sub StartPressEscExitExcute()
            _PressEscExitExcute = True
        End Sub

        Public Sub ClosePressEscExitExcute()
            _PressEscExitExcute = False
        End Sub

        Public ReadOnly Property IsShieldPressSameRunningExcute As Boolean
            Get
                Return _IsShieldPressSameRunningExcute
            End Get
        End Property

        Public Sub StartShieldPressSameRunningExcute()
            _IsShieldPressSameRunningExcute = True
        End Sub

        ''' <summary>
        ''' Reading is limited to this assembly, but StartPressExcuteExitExcute is public. Outside
        ''' code can therefore set this flag but cannot read it back.
        ''' </summary>
        Friend ReadOnly Property IsPressExcuteExitExcute As Boolean
            Get
                Return _IsPressExcuteExitExcute
            End Get
        End Property

        Public Sub StartPressExcuteExitExcute()
            _IsPressExcuteExitExcute = True
        End Sub

        Public ReadOnly Property IsPressSameExcuteOnlyRunningCommand As Boolean
            Get
                Return _IsPressSameExcuteOnlyRunningCommand
            End Get
        End Property

        Public Sub StartPressSameExcuteOnlyRunningCommand()
            _IsPressSameExcuteOnlyRunningCommand = True
        End Sub

        Public ReadOnly Property IsPressFloorExitExcute As Boolean
            Get
                Return _IsPressFloorExitExcute
            End Get
        End Property

        Public Sub StartPressFloorExitExcute()
            _IsPressFloorExitExcute = True
        End Sub

        Public ReadOnly Property IsPressCategoryTypeExitExcute As Boolean
            Get
                Return _IsPressCategoryTypeExitExcute
            End Get
        End Property

        Public Sub StartPressCategoryTypeExitExcute()
            _IsPressCategoryTypeExitExcute = True
        End Sub

        Public ReadOnly Property IsPressMainPageExitExcute As Boolean
            Get
                Return _IsPressMainPageExitExcute
            End Get
        End Property

        Public Sub StartPressMainPageExitExcute()
            _IsPressMainPageExitExcute = True
        End Sub

        ''' <summary>
        ''' Friend access means only this assembly can attach or read the two argument holders.
        ''' </summary>
        Friend Property ExcuteParam As ExcuteParam

        Friend Property CmdParam As CommandParam
    End Class

    ''' <summary>
    ''' A plain data holder with a public parameterless constructor. inArgs is an untyped Object
    ''' array, so callers must agree on the type and order of each element.
    ''' </summary>
    Public Class ExcuteParam
        Public Sub New()

        End Sub

        ''' <summary>
        ''' 砼墙调用时，未能及时在识别窗体前捕捉到，所以把值放到调用中
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property inArgs As Object()

        Public Property IsShielExcuteJudge As Boolean
    End Class

    ''' <summary>
    ''' Command arguments: a Short Id, an untyped argument array and the IsStratDyn flag, all
    ''' publicly settable.
    ''' </summary>
    Public Class CommandParam
        Public Sub New()

        End Sub

        Public Property Id As Short

        Public Property inArgs As Object()

        Public Property IsStratDyn As Boolean

    End Class
End Namespace
