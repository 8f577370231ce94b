' Represents a foundation beam symbol on the drawing, extending the base beam with a width,
' height, span and a structure category specific to foundations. The constructor validates the
' sizes, initialises from the drawing control and fills the mCus store, setting ComponentName
' after the other values. The strength grade falls back to the project-wide foundation-beam grade,
' and setting the top level recomputes both end offsets against the floor's level.
Imports System.ComponentModel
Imports BelneVia
Namespace XDbSymble
Public Class XSymbleFoundationBeam
    Inherits XSymbleBaseBeam
    <Browsable(False)>
    Public Overrides ReadOnly Property ComponentTypeOutSide As String
        Get
            Return "JC"
        End Get
    End Property
#Region "初始化"
    Friend Sub New()

    End Sub
    ''' <summary>
    ''' Width and height are validated before Init, so an invalid size throws without touching the
    ''' drawing.
    ''' </summary>
    Friend Sub New(bloRec As AxMxDrawXLib.AxMxDrawX, floor As Integer, name As String, width As Integer, height As Integer, span As String)
        IsInvalidIntValueThrowException(width, "宽度不是一个有效的数字")
        IsInvalidIntValueThrowException(height, "高度不是一个有效的数字")
        Init(bloRec)
        mCus.SetString(SymbleProperty.Name, name)
        mCus.SetLong(SymbleProperty.width, width)
        mCus.SetLong(SymbleProperty.height, height)
        mCus.SetLong(SymbleProperty.floor, floor)
        mCus.SetString(SymbleProperty.跨度, span)
        mCus.SetString(SymbleProperty.ComponentName, GetFullName)
        mCus.SetString(SymbleProperty.ComponentType, "JC")
    End Sub
#End Region
    <Sort.PropertyOrderAttribute(11)>
    <DisplayName("结构类别")>
    <TypeConverter(GetType(TypeConverterEx.ComboListConverter))>
    <Browsable(True)>
    <Category(CommonCategorys.构件属性)>
    <TypeConverterEx.ComboList("基础主梁", "基础联系梁", "基础次梁")>
    Public Overrides Property StructureType As String
        Get
            ' The category is stored under the 典型设计 key rather than a SymbleProperty key. The grid
            ' offers the three listed foundation-beam categories.
            Return mCus.GetString(典型设计.梁构件类型)
        End Get
        Set(ByVal value As String)
            mCus.SetString(典型设计.梁构件类型, value)
        End Set
    End Property
    <Browsable(True)>
    <Sort.PropertyOrderAttribute(12)>
    <TypeConverter(GetType(TypeConverterEx.ConcreteStrengthGradeConverter))>
    <DisplayName("强度")>
    <Category(CommonCategorys.构件属性)>
    Public Overrides Property ConcreteStrengthGrade As String
        Get
            Dim CS = mCus.GetString(SymbleProperty.构件强度)
            ' A blank stored grade falls back to the project setting for foundation beams, so
            ' changing that setting affects every beam that has no grade of its own.
            If String.IsNullOrWhiteSpace(CS) Then
                CS = m_DbM.ProjectDb.ProjectSet.ConcreteStrengthGrade.FoundationBeam
            End If
            Return CS
        End Get
        Set(ByVal value As String)
            mCus.SetString(SymbleProperty.构件强度, value)
        End Set
    End Property
    Public Overrides Function GetRevitCategory() As String
        Return "JC"
    End Function
    Public Overrides Sub RecoverDefult()
        ' Resets only the two level offsets, setting both to zero.
        StartLevelOffset = 0
        EndLevelOffset = 0
    End Sub

    <DisplayName("面标高(m)")>
    <Category(CommonCategorys.尺寸)>
    <Sort.PropertyOrderAttribute(24)>
    Public Property TopLevel As Double
        Get
            Dim Level As Double
            ' The return value is ignored. Level starts at 0, so 0 is returned whenever GetDouble
            ' does not assign it.
            If GetDouble(SymbleProperty.TopLevel, Level) = False Then
            End If
            Return Level
        End Get
        Set(ByVal value As Double)
            SetDouble(SymbleProperty.TopLevel, value)
            Dim floor = m_DbM.FloorManager.GetFloorLevelByFloorId(Me.FloorId)
            If floor Is Nothing Then Exit Property
            ' Each offset is the top level minus the floor level, rounded to three decimals
            ' (millimetres): a top of 3.2 on a floor at 3.0 gives 0.2 at both ends. If the floor
            ' is not found, TopLevel is still stored but the offsets keep their old values.
            StartLevelOffset = Math.Round(value - floor.Level, 3)
            EndLevelOffset = Math.Round(value - floor.Level, 3)
        End Set
    End Property

    Public Overrides Function GetGuid() As Integer
        Return 20005
    End Function
End Class
End Namespace
