' Defines a window symbol and an abstract independent-foundation symbol. Both keep their values in
' the mCus record under numeric keys, and their attributes lay the values out in a property grid.
' When nothing is stored, several getters fall back to defaults from InsParam objects or from the
' project settings. In the foundation, TopLevel, H1 and BottomLevel are linked: the bottom level
' is derived from the top level minus the H1 thickness. Rebar strings are normalised and checked
' against a pattern from the system database before they are stored.
Imports RenraRio.DB
Imports RenraRio.DB.AiFmSysDataConfig
Imports RenraRio.TypeConverterEx
Imports RenraRio.XDbInstance
Imports BelneVia
Imports BelneVia.Sort
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Namespace XDbSymble
''' <summary>
''' Window symbol that stores width, height, sill height and type in its record.
''' </summary>
Public Class XSymbleWindow
    Inherits XSymbleDoorWindowHole

    <Browsable(False)> Public Overrides ReadOnly Property ComponentTypeOutSide As String
        Get
            Return 4338
        End Get
    End Property

    ''' <summary>
    ''' Width and height are checked before Init runs. All mCus writes come after Init, and
    ''' GetFullName is called only once the name has been stored.
    ''' </summary>
    Friend Sub New(ByVal bloRec As AxMxDrawXLib.AxMxDrawX, name As String, floor As Integer, width As Integer, height As Integer)
        IsInvalidIntValueThrowException(width, 10258)
        IsInvalidIntValueThrowException(height, 10272)

        Init(bloRec, floor)

        mCus.SetLong(0, width)
        mCus.SetLong(56, height)
        mCus.SetString(5428, name)
        mCus.SetString(5406, GetFullName())
    End Sub

    ''' <summary>
    ''' Does no initialisation; the record is not set up here.
    ''' </summary>
    Friend Sub New()
    End Sub

    <PropertyOrder(21)> <DisplayName("窗宽(mm)")> <Category("尺寸")> Public Overrides Property Width As Integer
        Get
            Return mCus.GetLong(0)
        End Get
        Set(value As Integer)
            ' Invalid values are dropped without notice, and Commit runs only after a real write.
            If IsInvalidIntValue(value) Then Return
            mCus.SetLong(0, value)
            Commit()
        End Set
    End Property
    ''' <summary>
    ''' Same pattern as Width, but under its own key.
    ''' </summary>
    <PropertyOrder(22)> <DisplayName("窗高(mm)")> <Category("尺寸")> Public Overrides Property Height As Integer
        Get
            Return mCus.GetLong(56)
        End Get
        Set(value As Integer)
            If IsInvalidIntValue(value) Then Return
            mCus.SetLong(56, value)
            Commit()
        End Set
    End Property
    <PropertyOrder(23)> <DisplayName("窗台高度(mm)")> <Category("尺寸")> Public Overrides Property WindowHeight As Integer
        Get
            Dim value As Integer
            ' GetInteger returning False means no sill height is stored, so the floor's
            ' door/window default is used instead. The setter below does not call Commit, unlike
            ' Width and Height.
            If Not GetInteger(10016, value) Then
                 Dim InsParam As New InsParamDoorWindowHole(FloorId)
                 value = InsParam.WindowHeight
            End If
            Return value

        End Get
        Set(value As Integer)
            SetInteger(10016, value)
        End Set
    End Property

    <Category("构件属性")>
    <DisplayName("门窗类型")>
    <PropertyOrder(11)>
    Public Overrides Property McType As String
        Get
            Dim value As String = mCus.GetxDataString2(10598, 0)
            ' An empty stored type reads as "普通窗". The default is only returned, never written
            ' back.
            If value = "" Then
                value = "普通窗"
            End If
            Return value
        End Get
        Set(value As String)
            ' Nothing leaves the type unchanged. Other values have characters stripped by
            ' ReplaceRvtUserlessChar before storing.
            If value Is Nothing Then
                Return
            End If
            value = RegexClass.ReplaceRvtUserlessChar(value, "")
            mCus.SetxDataString(10598, 0, value)
        End Set
    End Property

    ''' <summary>
    ''' Returns a fixed integer identifier for this symbol type.
    ''' </summary>
    Public Overrides Function GetGuid() As Integer
        Return 20017
    End Function
End Class


''' <summary>
''' Abstract point symbol for independent foundations. Subclasses supply IFType and GetNumH, and
''' GetNumH feeds the default top-level calculation.
''' </summary>
Public MustInherit Class XSymbleIndependentFoundation
    Inherits XSymblePoint

    Public MustOverride ReadOnly Property IFType As String
    Public MustOverride Function GetNumH() As Double


    Protected Sub New()
    End Sub

    ''' <summary>
    ''' The same category string is also returned by GetRevitCategory and written by Init.
    ''' </summary>
    <Browsable(False)> Public Overrides ReadOnly Property ComponentTypeOutSide As String
        Get
            Return "RVT_IndependentFoundations"
        End Get
    End Property

    Public Overrides Function GetRevitCategory() As String
        Return "RVT_IndependentFoundations"
    End Function

    ''' <summary>
    ''' The grid offers only the two listed structure types; the setter stores any string as given.
    ''' </summary>
    <PropertyOrder(11)> <Category("构件属性")> <DisplayName("结构类别")> <TypeConverter(GetType(ComboListConverter))> <ComboList("独立基础", "矩形桩承台")> <System.ComponentModel.Browsable(True)>
    Public Overrides Property StructureType As String
        Get
            Return mCus.GetString(10288)
        End Get
        Set(value As String)
            mCus.SetString(10288, value)
        End Set
    End Property
    <PropertyOrder(12)> <Category("构件属性")> <DisplayName("强度")> <TypeConverter(GetType(ConcreteStrengthGradeConverter))> <System.ComponentModel.Browsable(True)>
    Public Overrides Property ConcreteStrengthGrade As String
        Get
            Dim v As String = mCus.GetString(10322)
            ' A blank or whitespace grade falls back to the project-wide independent-foundation
            ' grade.
            If String.IsNullOrWhiteSpace(v) Then
                v = m_DbM.ProjectDb.ProjectSet.ConcreteStrengthGrade.IndependentFoundation
            End If
            Return v
        End Get
        Set(value As String)
            mCus.SetString(10322, value)
        End Set
    End Property

    ''' <summary>
    ''' Runs the base Init first, then stores the floor and the category string in the record.
    ''' </summary>
    Protected Overloads Sub Init(ByVal pRec As AxMxDrawXLib.AxMxDrawX, floor As Integer)
        MyBase.Init(pRec) 
        mCus.SetLong(4486, floor)
        mCus.SetString(5368, "RVT_IndependentFoundations")
    End Sub


    <DisplayName("顶标高(m)")> <Category("尺寸")> <PropertyOrder(28)> Public Property TopLevel As Double
        Get
            Dim value As Double = mCus.GetDouble(212)
            ' A stored 0 counts as unset, so the level is computed from the floor parameters and
            ' GetNumH(). As a result, an exact top level of 0 cannot be kept, and RecoverDefult
            ' relies on this. The result is rounded to 3 decimals.
            If value = 0 Then
                Dim InsParam As New InsParamIF(FloorId)
                value = InsParam.GetTopLevel(GetNumH())
            End If
            value = Math.Round(value, 3)
            Return value
        End Get
        Set(value As Double)
            mCus.SetDouble(212, value)
        End Set
    End Property

    <DisplayName("底标高(m)")> <Category("尺寸")> <PropertyOrder(29)> Public Property BottomLevel As Double
        Get
            ' The bottom level is read from the H1 key in mm, not from the key the setter writes.
            ' For example, TopLevel -1.5 and H1 600 give -1.5 - 0.6 = -2.1, rounded to 2 decimals.
            Dim value As Double = mCus.GetLong(10660)
            value = TopLevel - value / 1000
            value = Math.Round(value, 2)
            Return value
        End Get
        Set(value As Double)
            ' The value takes effect through H1. Setting -2.1 with TopLevel -1.5 gives round(0.6 *
            ' 1000) = 600. If H1 rejects the value, BottomLevel keeps reading the old thickness.
            mCus.SetDouble(8324, value)
            H1 = CInt(Math.Round((TopLevel - value) * 1000))
        End Set
    End Property
    ''' <summary>
    ''' Builds a temporary parameter object with the given flag and level, then stores the level it
    ''' computes for this foundation's GetNumH().
    ''' </summary>
    Public Sub SetTopLevel(ByVal isTop As Boolean, ByVal level As Double)
        Dim InsParam As New InsParamIF(FloorId)
        InsParam.IsTopLevel = isTop
        InsParam.TopLevel = level
        TopLevel = InsParam.GetTopLevel(GetNumH())
    End Sub

    ''' <summary>
    ''' Writing 0 makes the TopLevel getter recompute the default.
    ''' </summary>
    Public Overrides Sub RecoverDefult()
        TopLevel = 0
    End Sub

    <Sort.PropertyOrder(23)> <DisplayName("厚度H1(mm)")> <Category("尺寸")> Public Property H1 As Integer
        Get
            Return mCus.GetLong(10660)
        End Get
        Set(value As Integer)
            ' Invalid thicknesses are ignored, which also affects the BottomLevel setter.
            If IsInvalidIntValue(value) Then Return
            mCus.SetLong(10660, value)
        End Set
    End Property
    <Browsable(False)> Public ReadOnly Property FloorNum As Integer
        Get
            Return FloorId
        End Get
    End Property
    ''' <summary>
    ''' Returns a rectangle b wide and h high, with one corner at the origin, z = 0, corners in
    ''' counterclockwise order.
    ''' </summary>
    Protected Function GetPs(ByVal b As Double, ByVal h As Double) As MxDrawXLib.MxDrawPoints
        Dim ps As New MxDrawXLib.MxDrawPointsClass
        ps.Add(0, 0, 0)
        ps.Add(b, 0, 0)
        ps.Add(b, h, 0)
        ps.Add(0, h, 0)
        Return ps
    End Function

    <PropertyOrder(31)> <Category("钢筋信息")> <DisplayName("纵向底筋")> Public Property zxdj As String
        Get
            Return mCus.GetString(10672)
        End Get
        Set(value As String)
            ' Nothing and "" both clear the stored value.
            If (value Is Nothing) Then
                mCus.SetString(10672, "")
                Exit Property
            End If
            If (value = "") Then
                mCus.SetString(10672, "")
                Exit Property
            End If
            ' Upper-casing turns a lowercase φ into Φ, so both forms become C before matching.
            value = value.ToUpper()
            value = value.Replace("Φ", "C")
            ' Only the matched part of the input is stored, so surrounding text is dropped. On no
            ' match, the pattern's explanation is shown and the old value stays.
            Dim reg As RebarRegexClass = m_DbM.SystemDb.GetRebarMatchItem(10688)
            Dim r As Match = Regex.Match(value, reg.Value)
            If r.Success Then
                mCus.SetString(10672, r.Value)
            Else
                MsgBox(reg.Explain, , "错误")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same normalise-and-match steps as the longitudinal bottom bars, with the same pattern item,
    ''' under another key.
    ''' </summary>
    <PropertyOrder(32)> <Category("钢筋信息")> <DisplayName("横向底筋")> Public Property hxdj As String
        Get
            Return mCus.GetString(10700)
        End Get
        Set(value As String)
            If (value Is Nothing) Then
                mCus.SetString(10700, "")
                Exit Property
            End If
            If (value = "") Then
                mCus.SetString(10700, "")
                Exit Property
            End If
            value = value.ToUpper()
            value = value.Replace("Φ", "C")
            Dim reg As RebarRegexClass = m_DbM.SystemDb.GetRebarMatchItem(10688)
            Dim r As Match = Regex.Match(value, reg.Value)
            If r.Success Then
                mCus.SetString(10700, r.Value)
            Else
                MsgBox(reg.Explain, , "错误")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Same rebar handling, stored under the longitudinal top-bar key.
    ''' </summary>
    <PropertyOrder(33)> <Category("钢筋信息")> <DisplayName("纵向面筋")> Public Property jdzxmj As String
        Get
            Return mCus.GetString(10716)
        End Get
        Set(value As String)
            If (value Is Nothing) Then
                mCus.SetString(10716, "")
                Exit Property
            End If
            If (value = "") Then
                mCus.SetString(10716, "")
                Exit Property
            End If
            value = value.ToUpper()
            value = value.Replace("Φ", "C")
            Dim reg As RebarRegexClass = m_DbM.SystemDb.GetRebarMatchItem(10688)
            Dim r As Match = Regex.Match(value, reg.Value)
            If r.Success Then
                mCus.SetString(10716, r.Value)
            Else
                MsgBox(reg.Explain, , "错误")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same rebar handling, stored under the transverse top-bar key.
    ''' </summary>
    <PropertyOrder(34)> <Category("钢筋信息")> <DisplayName("横向面筋")> Public Property jdhxmj As String
        Get
            Return mCus.GetString(10736)
        End Get
        Set(value As String)
            If (value Is Nothing) Then
                mCus.SetString(10736, "")
                Exit Property
            End If
            If (value = "") Then
                mCus.SetString(10736, "")
                Exit Property
            End If
            value = value.ToUpper()
            value = value.Replace("Φ", "C")
            Dim reg As RebarRegexClass = m_DbM.SystemDb.GetRebarMatchItem(10688)
            Dim r As Match = Regex.Match(value, reg.Value)
            If r.Success Then
                mCus.SetString(10736, r.Value)
            Else
                MsgBox(reg.Explain, , "错误")
            End If
        End Set
    End Property

End Class

End Namespace
