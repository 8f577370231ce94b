' Defines the wall instances. Their width, structure type and concrete grade are read from and
' written to the wall symbol the instance wraps (mXSymble). Top and bottom levels work
' differently: each is looked up on the instance first and falls back to the symbol only when the
' instance holds no value. The abstract base holds the shared width and level properties. The
' brick and core-wall subclasses cast the same symbol to their own symbol type for the structure
' type, and the core wall also does so for the concrete grade. The attributes set how each
' property is grouped, named and ordered in a property grid.
Imports System.ComponentModel
Imports RenraRio.TypeConverterEx
Imports RenraRio.XDbSymble

Namespace XDbInstance
''' <summary>
''' 墙基类
''' 所有墙继承字类
''' </summary>
Public MustInherit Class XInstanceWall
    Inherits XInstanceCurve

    ''' <summary>
    ''' 厚度
    ''' </summary>
    ''' <returns></returns>
    <Category("尺寸")> <FenreNexCommon.Sort.PropertyOrder(21)>
    <DisplayName("厚度(mm)")>
    Public Property Width() As Integer
        Get
            ' DirectCast throws InvalidCastException when the symbol is not an XSymbleBaseWall, so
            ' every subclass must wrap a wall symbol.
            Return DirectCast(mXSymble, XSymbleBaseWall).Width
        End Get
        Set(ByVal Value As Integer)
            ' The width is stored on the symbol, not on the instance, so there is no per-instance
            ' width override like the one the levels below have.
            DirectCast(mXSymble, XSymbleBaseWall).Width = Value
            UpdateText()
        End Set
    End Property

    ''' <summary>
    ''' 顶标高
    ''' </summary>
    ''' <returns></returns>
    <Category("尺寸")> <FenreNexCommon.Sort.PropertyOrder(28)>
    <DisplayName("顶标高(m)")>
    Public Property TopLevel() As Double
        Get
            Dim outLevel As Double
            ' Once the setter has written an instance value, that value wins; the symbol's
            ' TopLevel is only the default.
            If Me.GetDouble(XConstKey.TopLevel, outLevel) = False Then
                Return DirectCast(mXSymble, XSymbleBaseWall).TopLevel
            Else
                Return outLevel
            End If
        End Get
        Set(ByVal Value As Double)
            ' The value is rounded to three decimals of a metre, which is a millimetre, before it
            ' is stored; for example 12.34567 becomes 12.346. It goes onto the instance and leaves
            ' the symbol's level unchanged.
            Me.SetDouble(XConstKey.TopLevel, Math.Round(Value, 3))
        End Set
    End Property

    ''' <summary>
    ''' 底标高
    ''' </summary>
    ''' <returns></returns>
    <Category("尺寸")>
    <DisplayName("底标高(m)")>
    <FenreNexCommon.Sort.PropertyOrder(29)>
    Public Property BottomLevel() As Double
        Get
            Dim outLevel As Double
            ' Uses the same lookup order as TopLevel: the instance key first, then the symbol
            ' value as the fallback.
            If Me.GetDouble(XConstKey.BottomLevel, outLevel) = False Then
                Return DirectCast(mXSymble, XSymbleBaseWall).BottomLevel
            Else
                Return outLevel
            End If
        End Get
        Set(ByVal Value As Double)
            Me.SetDouble(XConstKey.BottomLevel, Math.Round(Value, 3))
        End Set
    End Property

End Class

''' <summary>
''' 砌体墙
'''   例:XInstanceBrickWall
''' </summary>
Public Class XInstanceBrickWall
    Inherits XInstanceWall

    ''' <summary>
    ''' 结构类别
    ''' </summary>
    ''' <returns></returns>
    <TypeConverter(GetType(ComboListConverter))>
    <Category("构件属性")>
    <Browsable(True)>
    <DisplayName("结构类别")>
    <FenreNexCommon.Sort.PropertyOrder(11)>
    <ComboList("砌体内墙", "砌体外墙", "虚墙")>
    Public Overrides Property StructureType() As String
        Get
            Return DirectCast(mXSymble, XSymbleBrickWall).StructureType
        End Get
        Set(ByVal value As String)
            DirectCast(mXSymble, XSymbleBrickWall).StructureType = value
        End Set
    End Property

    Public Overrides Function GetGuid() As Integer
        Return 10014
    End Function
End Class

''' <summary>
''' 核心筒墙
'''    例:XInstanceCoreWall
''' </summary>
Public Class XInstanceCoreWall
    Inherits XInstanceWall

    ''' <summary>
    ''' 结构类别
    ''' </summary>
    ''' <returns></returns>
    <TypeConverter(GetType(ComboListConverter))>
    <FenreNexCommon.Sort.PropertyOrder(11)>
    <ComboList("砼内墙", "砼外墙", "虚墙")>
    <DisplayName("结构类别")>
    <Category("构件属性")>
    <Browsable(True)>
    Public Overrides Property StructureType() As String
        Get
            Return DirectCast(mXSymble, XSymbleCoreWall).StructureType
        End Get
        Set(ByVal value As String)
            DirectCast(mXSymble, XSymbleCoreWall).StructureType = value
        End Set
    End Property

    <Browsable(True)>
    <DisplayName("强度")>
    <Category("构件属性")>
    <FenreNexCommon.Sort.PropertyOrder(12)>
    <TypeConverter(GetType(ConcreteStrengthGradeConverter))>
    Public Overrides Property ConcreteStrengthGrade() As String
        Get
            ' Core walls carry a concrete strength grade on their symbol, while brick walls
            ' override only StructureType.
            Return DirectCast(mXSymble, XSymbleCoreWall).ConcreteStrengthGrade
        End Get
        Set(ByVal value As String)
            DirectCast(mXSymble, XSymbleCoreWall).ConcreteStrengthGrade = value
        End Set
    End Property

    Public Overrides Function GetGuid() As Integer
        Return 10013
    End Function
End Class
End Namespace
