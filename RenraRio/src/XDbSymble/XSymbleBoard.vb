' Defines the slab symbols placed on the drawing: a slab that carries a name and a thickness, and
' an abstract rebar base whose two concrete subclasses carry a reinforcement annotation. Every
' constructor calls Init on the drawing control first, then writes its values into the mCus store,
' and sets ComponentName last because GetFullName reads the name, thickness or annotation back
' from that store. Property getters and setters read and write mCus directly, so the property
' grid, the converters and the name builders all share that one store. BjConverter supplies the
' drop-down choices for the annotation, and the bjBz setter normalises and checks whatever is
' entered.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports RenraRio.DB
Imports RenraRio.XDbSymble
Imports BelneVia
Namespace XDbSymble
Public Class XSymbleBoard
    Inherits XSymble
    <Browsable(False)>
    Public Overrides ReadOnly Property ComponentTypeOutSide As String
        Get
            Return "BSLJ"
        End Get
    End Property
    ''' <summary>
    ''' Thickness is checked before Init, so an invalid value throws before anything is written to
    ''' the drawing or the store.
    ''' </summary>
    Friend Sub New(bloRec As AxMxDrawXLib.AxMxDrawX, floor As Integer, name As String, thick As Integer)
        IsInvalidIntValueThrowException(thick, "厚度不是一个有效的数字")
        Init(bloRec)
        mCus.SetString(SymbleProperty.Name, name)
        mCus.SetLong(SymbleProperty.厚度, thick)
        mCus.SetLong(SymbleProperty.floor, floor)
        ' Written after Name and 厚度 are stored, because GetFullName builds the name from Name and
        ' Thick read back through mCus.
        mCus.SetString(SymbleProperty.ComponentName, GetFullName)
        ' Matches ComponentTypeOutSide, which returns the same code.
        mCus.SetString(SymbleProperty.ComponentType, "BSLJ")
    End Sub
    <Browsable(True)>
    <Category(CommonCategorys.构件属性)>
    <DisplayName("结构类别")>
    <Sort.PropertyOrderAttribute(11)>
    Public Overrides Property StructureType As String
        Get
            ' The category is fixed, and the setter below discards any value, so the grid always
            ' shows this text.
            Return "板受力筋"
        End Get
        Set(ByVal value As String)

        End Set
    End Property
    <Browsable(True)>
    <Sort.PropertyOrderAttribute(12)>
    <Category(CommonCategorys.构件属性)>
    <TypeConverter(GetType(TypeConverterEx.ConcreteStrengthGradeConverter))>
    <DisplayName("强度")>
    Public Overrides Property ConcreteStrengthGrade As String
        Get
            Dim CS = mCus.GetString(SymbleProperty.构件强度)
            ' When no grade is stored on the symbol, the floor's BoardLevel is used instead. If
            ' the floor lookup returns Nothing, the blank stored value is returned unchanged.
            If String.IsNullOrWhiteSpace(CS) Then
                Dim floor = m_DbM.FloorManager.GetFloorLevelByFloorId(Me.FloorId)
                If floor IsNot Nothing Then
                    CS = floor.BoardLevel
                End If
            End If
            Return CS
        End Get
        Set(ByVal value As String)
            ' Storing a blank value makes the getter fall back to the floor's grade again.
            mCus.SetString(SymbleProperty.构件强度, value)
        End Set
    End Property
    Friend Sub New()

    End Sub
    Protected Overrides Function GetFullName() As String
        Return TextUtil.CreateBoardName(Name, Thick)
    End Function
    <DisplayName("厚度(mm)")>
    <Sort.PropertyOrderAttribute(21)>
    <Category(CommonCategorys.尺寸)>
    Public Property Thick As Integer
        Get
            Return mCus.GetLong(SymbleProperty.厚度)
        End Get
        Set(ByVal value As Integer)
            ' An invalid thickness is ignored silently here, whereas the constructor throws on
            ' one. A valid thickness is stored and then Commit is called.
            If IsInvalidIntValue(value) Then
                Return
            End If
            mCus.SetLong(SymbleProperty.厚度, value)
            Commit()
        End Set
    End Property
    Public Overrides Sub RecoverDefult()
    End Sub
    <DisplayName("标高偏移值(m)")>
    <Sort.PropertyOrderAttribute(29)>
    <Category(CommonCategorys.尺寸)>
    Public Property Offset As Double
        Get
            Return mCus.GetDouble(SymbleProperty.OffSet)
        End Get
        Set(ByVal value As Double)
            ' The same value is written under both OffSet and 面标高.
            mCus.SetDouble(SymbleProperty.OffSet, value)
            mCus.SetDouble(SymbleProperty.面标高, value)
        End Set
    End Property
    Public Overrides Function GetGuid() As Integer
        Return 20015
    End Function
End Class

Public MustInherit Class XSymbleBoardRebar
    Inherits XSymble
    Protected Sub New()

    End Sub
    <DisplayName("板配筋标注")>
    <Category(CommonCategorys.钢筋信息)>
    <TypeConverter(GetType(BjConverter))>
    <Sort.PropertyOrderAttribute(31)>
    Public Property bjBz As String
        Get
            Return mCus.GetString(SymbleProperty.板配筋标注)
        End Get
        Set(ByVal value As String)
            ' A blank entry leaves the stored annotation unchanged.
            If value Is Nothing Or value = "" Then Return
            value = value.ToUpper()
            ' Upper-casing runs first, so a lower-case φ becomes Φ and then C along with an
            ' upper-case one. For example, φ8@200 becomes C8@200 before matching.
            value = value.Replace("Φ", "C")
            Dim match As AiFmSysDataConfig.RebarRegexClass = m_DbM.SystemDb.GetRebarMatchItem("正则表达式")
            Dim m = Regex.Match(value, match.Value)
            ' Only the matched substring is stored, so any text outside the match is dropped. When
            ' there is no match, nothing is stored and the pattern's Explain text is shown in a
            ' message box.
            If m.Success Then
                value = m.Value
                mCus.SetString(SymbleProperty.板配筋标注, value)
                Commit()
            Else
                MsgBox(match.Explain, , "提示")
            End If
        End Set
    End Property
    Public Overrides Sub RecoverDefult()

    End Sub
    Protected Overrides Function GetFullName() As String
        ' Built from Name and the stored annotation, so subclasses must store both before asking
        ' for the full name.
        Return TextUtil.CreateBoardRebarName(Name, Me.bjBz)
    End Function

    ''' <summary>
    ''' Gives the property grid a drop-down of annotation choices for bjBz. Because
    ''' GetStandardValuesExclusive returns False, the user can still type other text, which then
    ''' goes through the bjBz setter check.
    ''' </summary>
    Public Class BjConverter
        Inherits StringConverter
        Public Sub New()

        End Sub
        Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
            Return True
        End Function
        Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
            Dim str As String = ""
            Dim displayName As String = context.PropertyDescriptor.DisplayName
            Dim values As String()
            ' Choices are gathered only under these conditions and only when the instance is a
            ' single XSymble rather than a list of selected objects. The list(0) access assumes
            ' XComponentParam returns at least one entry for the type.
            If displayName = "" Then
                If Not TypeOf context.Instance Is IList Then
                    If CType(context.Instance, XSymble).ComponentType = "LJMJ" Then
                        Dim list As List(Of XComponentParam.StringType) = XComponentParam.GetListStringType("LJMJ")
                        For Each item As String In list(0).listStr
                            str = str & "" & item
                        Next
                        ' Mid drops the first character of the joined text before it is split on
                        ' commas below.
                        str = Mid(str, 2)
                    ElseIf CType(context.Instance, XSymble).ComponentType = "LJDJ" Then
                        Dim list As List(Of XComponentParam.StringType) = XComponentParam.GetListStringType("LJDJ")
                        For Each item As String In list(0).listStr
                            str = str & "" & item
                        Next
                        str = Mid(str, 2)
                    ElseIf CType(context.Instance, XSymble).ComponentType = "" Then
                        Dim list As List(Of XComponentParam.StringType) = XComponentParam.GetListStringType("")
                        For Each item As String In list(0).listStr
                            str = str & "" & item
                        Next
                        str = Mid(str, 2)
                    ElseIf CType(context.Instance, XSymble).ComponentType = "" Then
                        Dim list As List(Of XComponentParam.StringType) = XComponentParam.GetListStringType("")
                        For Each item As String In list(0).listStr
                            str = str & "" & item
                        Next
                        str = Mid(str, 2)
                    End If
                End If
            End If
            ' Each comma-separated piece becomes one choice in the drop-down.
            values = str.Split(","c)
            Return New StandardValuesCollection(values)
        End Function
        Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
            Return False
        End Function
    End Class
End Class
Public MustInherit Class XSymbleBoardSlj
    Inherits XSymbleBoardRebar
    Protected Sub New()

    End Sub
    <DisplayName("构件类型")>
    <Sort.PropertyOrderAttribute(2)>
    <Category(CommonCategorys.构件属性)>
    Public ReadOnly Property ComponentType1 As String
        Get
            ' Shows the stored ComponentType code read-only in the grid, so the LJMJ or LJDJ code
            ' set by the constructors is visible.
            Return mCus.GetString(SymbleProperty.ComponentType)
        End Get
    End Property
End Class
Public Class XSymbleBoardMj
    Inherits XSymbleBoardSlj
    <Browsable(False)>
    Public Overrides ReadOnly Property ComponentTypeOutSide As String
        Get
            Return "LJMJ"
        End Get
    End Property
    Friend Sub New()

    End Sub

    ''' <summary>
    ''' The annotation is written straight into mCus, so it skips the upper-casing and regex check
    ''' done by the bjBz setter. It is stored before ComponentName because GetFullName reads it.
    ''' </summary>
    Friend Sub New(bloRec As AxMxDrawXLib.AxMxDrawX, floor As Integer, name As String, bjBz As String)
        Init(bloRec)
        mCus.SetString(SymbleProperty.Name, name)
        mCus.SetString(SymbleProperty.板配筋标注, bjBz)
        mCus.SetLong(SymbleProperty.floor, floor)
        mCus.SetString(SymbleProperty.ComponentName, GetFullName)
        mCus.SetString(SymbleProperty.ComponentType, "LJMJ")
    End Sub
    Public Overrides Function GetGuid() As Integer
        Return 20018
    End Function
End Class
Public Class XSymbleBoardDj
    Inherits XSymbleBoardSlj
    <Browsable(False)>
    Public Overrides ReadOnly Property ComponentTypeOutSide As String
        Get
            Return "LJDJ"
        End Get
    End Property
    Friend Sub New()

    End Sub

    ''' <summary>
    ''' Follows the same order as the LJMJ constructor: the annotation is stored before
    ''' ComponentName, which is built from it.
    ''' </summary>
    Friend Sub New(bloRec As AxMxDrawXLib.AxMxDrawX, floor As Integer, name As String, bjBz As String)
        Init(bloRec)
        mCus.SetString(SymbleProperty.Name, name)
        mCus.SetString(SymbleProperty.板配筋标注, bjBz)
        mCus.SetLong(SymbleProperty.floor, floor)
        mCus.SetString(SymbleProperty.ComponentName, GetFullName)
        mCus.SetString(SymbleProperty.ComponentType, "LJDJ")
    End Sub

    Public Overrides Function GetGuid() As Integer
        Return 20019
    End Function
End Class
End Namespace
