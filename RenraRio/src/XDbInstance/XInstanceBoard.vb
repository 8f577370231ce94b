' Exposes a board instance's data to a property grid, routing each value to one of two stores. The
' type-level data is kept in mXSymble, cast to XSymbleBoard, and the per-instance data is kept in
' the keyed custom store mCus. Visible properties carry category, display name and order
' attributes, and the order numbers fix their sequence in the grid. Properties marked
' Browsable(False) only read and write points, angles, levels and flags in mCus under fixed string
' keys. GetGeometry passes that same mCus store to XComponentParam.GetBoardProfile, so the
' returned profile depends on what those setters have written.
Imports RenraRio.XDbInstance
Imports RenraRio.XDbSymble
Imports BelneVia.Sort
Imports MxDrawXLib

Namespace XDbInstance
    Partial Public Class XInstanceBoard
        Inherits XInstance
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Reads and writes mXSymble, not mCus, so the value lives with the symbol object rather
        ''' than in this instance's custom data.
        ''' </summary>
        <System.ComponentModel.Category("构件属性")>
        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.DisplayName("结构类别")>
        <BelneVia.Sort.PropertyOrderAttribute(11)>
        Public Overrides Property StructureType As String
            Get
                Return mXSymble.StructureType
            End Get
            Set(ByVal value As String)
                mXSymble.StructureType = value
            End Set
        End Property

        ''' <summary>
        ''' The named converter controls how the grid edits this string. The cast throws if mXSymble
        ''' is not an XSymbleBoard.
        ''' </summary>
        <System.ComponentModel.Category("构件属性")>
        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.TypeConverter(GetType(TypeConverterEx.ConcreteStrengthGradeConverter))>
        <System.ComponentModel.DisplayName("强度")>
        <BelneVia.Sort.PropertyOrderAttribute(12)>
        Public Overrides Property ConcreteStrengthGrade As String
            Get
                Return CType(mXSymble, XSymbleBoard).ConcreteStrengthGrade
            End Get
            Set(ByVal value As String)
                CType(mXSymble, XSymbleBoard).ConcreteStrengthGrade = value
            End Set
        End Property

        <System.ComponentModel.Category("尺寸")>
        <System.ComponentModel.DisplayName("厚度(mm)")>
        <BelneVia.Sort.PropertyOrderAttribute(21)>
        Public Property Thick As Integer
            Get
                Return CType(mXSymble, XSymbleBoard).Thick
            End Get
            Set(ByVal value As Integer)
                ' UpdateText runs after the symbol is changed, so it sees the new thickness.
                CType(mXSymble, XSymbleBoard).Thick = value
                Me.UpdateText()
            End Set
        End Property

        <System.ComponentModel.Category("尺寸")>
        <BelneVia.Sort.PropertyOrderAttribute(29)>
        <System.ComponentModel.DisplayName("标高偏移值(m)")>
        Public Property Offset As Double
            Get
                ' A stored instance value of zero counts as unset and falls back to the symbol.
                ' For example, with symbol Offset 0.3 and nothing stored, the getter returns 0.3.
                ' After setting -0.1 it returns -0.1.
                Dim dd As Double = mCus.GetDouble("楼板标高偏移")
                If dd = 0 Then
                    Return CType(mXSymble, XSymbleBoard).Offset
                Else
                    Return dd
                End If
            End Get
            Set(ByVal value As Double)
                ' Only the instance store is written. Setting 0 therefore does not give an offset
                ' of zero: it makes the getter fall back to the symbol's Offset again.
                mCus.SetDouble("楼板标高偏移", value)
            End Set
        End Property


        Public Overrides Function GetGeometry() As MxDrawXLib.MxDrawPolyline
            ' The profile is built from the custom data, not from any field of this class.
            Return XComponentParam.GetBoardProfile(mCus)
        End Function

        <System.ComponentModel.Browsable(False)>
        Public Property IsRamp As Boolean
            Get
                Return mCus.GetLong("IsRamp") <> 0
            End Get
            Set(ByVal value As Boolean)
                ' CInt(True) in VB is -1, so true is stored as -1. The getter treats any nonzero
                ' value as true.
                mCus.SetLong("IsRamp", CInt(value))
            End Set
        End Property

        <System.ComponentModel.Browsable(False)>
        Public Property ArrowSpt As MxDrawPoint
            Get
                ' The hidden point and angle properties pass values straight through to mCus with
                ' no checking or conversion. What a missing key returns depends on mCus.
                Return mCus.GetPoint("ArrowSpt")
            End Get
            Set(ByVal value As MxDrawPoint)
                mCus.SetPoint("ArrowSpt", value)
            End Set
        End Property

        <System.ComponentModel.Browsable(False)>
        Public Property ArrowEpt As MxDrawPoint
            Get
                Return mCus.GetPoint("ArrowEpt")
            End Get
            Set(ByVal value As MxDrawPoint)
                mCus.SetPoint("ArrowEpt", value)
            End Set
        End Property

        <System.ComponentModel.Browsable(False)>
        Public Property ArrowtoAxisSpt As MxDrawPoint
            Get
                Return mCus.GetPoint("ArrowtoAxisSpt")
            End Get
            Set(ByVal value As MxDrawPoint)
                mCus.SetPoint("ArrowtoAxisSpt", value)
            End Set
        End Property

        <System.ComponentModel.Browsable(False)>
        Public Property ArrowtoAxisEpt As MxDrawPoint
            Get
                Return mCus.GetPoint("ArrowtoAxisEpt")
            End Get
            Set(ByVal value As MxDrawPoint)
                mCus.SetPoint("ArrowtoAxisEpt", value)
            End Set
        End Property

        <System.ComponentModel.Browsable(False)>
        Public Property Radian As Double
            Get
                Return mCus.GetDouble("Radian")
            End Get
            Set(ByVal value As Double)
                mCus.SetDouble("Radian", value)
            End Set
        End Property

        <System.ComponentModel.Browsable(False)>
        Public Property AxisSpt As MxDrawPoint
            Get
                Return mCus.GetPoint("AxisSpt")
            End Get
            Set(ByVal value As MxDrawPoint)
                mCus.SetPoint("AxisSpt", value)
            End Set
        End Property

        <System.ComponentModel.Browsable(False)>
        Public Property AxisEpt As MxDrawPoint
            Get
                Return mCus.GetPoint("AxisEpt")
            End Get
            Set(ByVal value As MxDrawPoint)
                mCus.SetPoint("AxisEpt", value)
            End Set
        End Property

        <System.ComponentModel.Browsable(False)>
        Public Property PositiveAngle As Double
            Get
                Return mCus.GetDouble("PositiveAngle")
            End Get
            Set(ByVal value As Double)
                mCus.SetDouble("PositiveAngle", value)
            End Set
        End Property

        <System.ComponentModel.Browsable(False)>
        Public Property PtFirst As MxDrawPoint
            Get
                ' Each Pt/Level pair keeps a point and its level offset under separate keys, so
                ' setting one does not change its partner.
                Return mCus.GetPoint("Pt_First_Top")
            End Get
            Set(ByVal value As MxDrawPoint)
                mCus.SetPoint("Pt_First_Top", value)
            End Set
        End Property

        <System.ComponentModel.Browsable(False)>
        Public Property LevelFirst As Double
            Get
                Return mCus.GetDouble("Level_First_Offset")
            End Get
            Set(ByVal value As Double)
                mCus.SetDouble("Level_First_Offset", value)
            End Set
        End Property

        <System.ComponentModel.Browsable(False)>
        Public Property PtSecond As MxDrawPoint
            Get
                Return mCus.GetPoint("Pt_Second_Top")
            End Get
            Set(ByVal value As MxDrawPoint)
                mCus.SetPoint("Pt_Second_Top", value)
            End Set
        End Property

        <System.ComponentModel.Browsable(False)>
        Public Property LevelSecond As Double
            Get
                Return mCus.GetDouble("Level_Second_Offset")
            End Get
            Set(ByVal value As Double)
                mCus.SetDouble("Level_Second_Offset", value)
            End Set
        End Property

        <System.ComponentModel.Browsable(False)>
        Public Property PtThird As MxDrawPoint
            Get
                Return mCus.GetPoint("Pt_Third_Top")
            End Get
            Set(ByVal value As MxDrawPoint)
                mCus.SetPoint("Pt_Third_Top", value)
            End Set
        End Property

        <System.ComponentModel.Browsable(False)>
        Public Property LevelThird As Double
            Get
                Return mCus.GetDouble("level_third_offset")
            End Get
            Set(ByVal value As Double)
                mCus.SetDouble("level_third_offset", value)
            End Set
        End Property

        <System.ComponentModel.Browsable(False)>
        Public Property CreateWay As Integer
            Get
                ' Stored as a long; what each value means is decided by the code that reads it.
                Return mCus.GetLong("createway")
            End Get
            Set(ByVal value As Integer)
                mCus.SetLong("createway", value)
            End Set
        End Property

        ''' <summary>
        ''' Returns a fixed identifier for this type, unlike the beam span classes, which return -1.
        ''' </summary>
        Public Overrides Function GetGuid() As Integer
            Return 10015
        End Function
    End Class



End Namespace
