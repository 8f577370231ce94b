' Exposes isolated-foundation instances as editable objects whose dimensions live in the
' foundation symbol held in mXSymble. The abstract base holds the properties shared by all four
' shapes: structure type, concrete grade, foundation type, thickness H1 and the top/bottom levels.
' Each subclass adds its own section sizes and casts mXSymble to its own symbol type. Only the top
' level is stored on the instance, through mCus; the bottom level is always derived from it and
' the symbol's total height. The attributes order, group and label these properties for a property
' editor.
Imports System.ComponentModel
Imports FenreNexCommon
Imports RenraRio.XDbSymble

Namespace XDbInstance
    Public MustInherit Class XInstanceIndependentFoundation
        Inherits XInstancePoint

        Protected Sub New()
        End Sub

        ''' <summary>
        ''' The ComboList converter limits the editor to the two listed structure categories. The
        ''' value itself is stored on the symbol.
        ''' </summary>
        <TypeConverterEx.ComboList(New String() {"独立基础", "矩形桩承台"})>
        <DisplayName("结构类别")>
        <Category("构件属性")>
        <Sort.PropertyOrder(11)>
        <TypeConverter(GetType(TypeConverterEx.ComboListConverter))>
        <Browsable(True)>
        Public Overrides Property StructureType As String
            Get
                ' Every base accessor casts mXSymble to XSymbleIndependentFoundation, so any
                ' subclass must be bound to a symbol deriving from that type.
                Return CType(Me.mXSymble, XSymbleIndependentFoundation).StructureType
            End Get
            Set(value As String)
                CType(Me.mXSymble, XSymbleIndependentFoundation).StructureType = value
            End Set
        End Property

        <DisplayName("强度")>
        <Category("构件属性")>
        <Sort.PropertyOrder(12)>
        <TypeConverter(GetType(TypeConverterEx.ConcreteStrengthGradeConverter))>
        <Browsable(True)>
        Public Overrides Property ConcreteStrengthGrade As String
            Get
                Return CType(Me.mXSymble, XSymbleIndependentFoundation).ConcreteStrengthGrade
            End Get
            Set(value As String)
                CType(Me.mXSymble, XSymbleIndependentFoundation).ConcreteStrengthGrade = value
            End Set
        End Property

        <DisplayName("独立基础类型")>
        <Category("构件属性")>
        <Sort.PropertyOrder(13)>
        Public ReadOnly Property IndependentFoundationType As String
            Get
                ' Read-only because the foundation type comes from the symbol (IFType) and is not
                ' editable here.
                Return CType(Me.mXSymble, XSymbleIndependentFoundation).IFType
            End Get
        End Property

        <DisplayName("厚度H1(mm)")>
        <Category("尺寸")>
        <Sort.PropertyOrder(23)>
        Public Property H1 As Integer
            Get
                Return CType(Me.mXSymble, XSymbleIndependentFoundation).H1
            End Get
            Set(value As Integer)
                ' An unchanged value returns early, so re-entering the same thickness skips the
                ' symbol write and the UpdateText refresh.
                If CType(Me.mXSymble, XSymbleIndependentFoundation).H1 = value Then Return
                CType(Me.mXSymble, XSymbleIndependentFoundation).H1 = value
                UpdateText()
            End Set
        End Property

        <DisplayName("顶标高(m)")>
        <Category("尺寸")>
        <Sort.PropertyOrder(28)>
        Public Property TopLevel As Double
            Get
                ' The top level is kept per instance in mCus, in metres, unlike the millimetre
                ' section sizes held on the symbol.
                Dim dblLevel As Double = Me.mCus.GetDouble(XComponentParam.m_strTopLevel)
                ' A stored value of exactly 0 is treated as not set, and the symbol's TopLevel is
                ' used instead; a real top level of 0 therefore shows the symbol's value.
                If dblLevel = 0 Then dblLevel = CType(Me.mXSymble, XSymbleIndependentFoundation).TopLevel
                ' Rounded to two decimals (centimetre precision). For example, 1.2349 reads back
                ' as 1.23.
                dblLevel = Math.Round(dblLevel, 2)
                Return dblLevel
            End Get
            Set(value As Double)
                Me.mCus.SetDouble(XComponentParam.m_strTopLevel, value)
            End Set
        End Property

        <DisplayName("底标高(m)")>
        <Category("尺寸")>
        <Sort.PropertyOrder(29)>
        Public Property BottomLevel As Double
            Get
                ' GetNumH returns the foundation's total height in millimetres; dividing by 1000
                ' converts it to metres, matching the level units.
                Dim dblH As Double = CType(Me.mXSymble, XSymbleIndependentFoundation).GetNumH()
                ' Bottom = top − height. For example, TopLevel −1.50 with a height of 600 mm gives
                ' −1.50 − 0.60 = −2.10.
                Dim dblLevel As Double = Me.TopLevel - dblH / 1000
                dblLevel = Math.Round(dblLevel, 2)
                Return dblLevel
            End Get
            Set(value As Double)
                ' Setting the bottom level moves the top level instead, because only the top level
                ' is stored; the height stays fixed.
                Dim dblH As Double = CType(Me.mXSymble, XSymbleIndependentFoundation).GetNumH()
                ' Inverse of the getter: bottom −2.10 plus 600/1000 gives a stored top of −1.50.
                Dim dblLevel As Double = value + dblH / 1000
                dblLevel = Math.Round(dblLevel, 2)
                ' Written directly to mCus rather than through TopLevel, with the same two-decimal
                ' rounding applied first.
                Me.mCus.SetDouble(XComponentParam.m_strTopLevel, dblLevel)
            End Set
        End Property


    End Class

    ''' <summary>
    ''' First section shape: adds section sizes A1 and B1 on an XSymbleIFFirst symbol.
    ''' </summary>
    Public Class XInsIFFirst
        Inherits XInstanceIndependentFoundation

        Sub New()
        End Sub

        <DisplayName("截面长A1(mm)")>
        <Category("尺寸")>
        <Sort.PropertyOrder(21)>
        Public Property A1 As Integer
            Get
                Return CType(Me.mXSymble, XSymbleIFFirst).A1
            End Get
            Set(value As Integer)
                CType(Me.mXSymble, XSymbleIFFirst).A1 = value
                ' A1 and B1 refresh the text after each set, with no unchanged-value check like
                ' the one on H1.
                UpdateText()
            End Set
        End Property

        <DisplayName("截面高B1(mm)")>
        <Category("尺寸")>
        <Sort.PropertyOrder(22)>
        Public Property B1 As Integer
            Get
                Return CType(Me.mXSymble, XSymbleIFFirst).B1
            End Get
            Set(value As Integer)
                CType(Me.mXSymble, XSymbleIFFirst).B1 = value
                UpdateText()
            End Set
        End Property

        ''' <summary>
        ''' Per-class constants: 10007 here, 10008, 10011 and 10012 for the other shapes.
        ''' </summary>
        Public Overrides Function GetGuid() As Integer
            Return 10007
        End Function

    End Class

    ''' <summary>
    ''' Second section shape: adds a second section (A2, B2) and thickness H2 on an XSymbleIFSecond
    ''' symbol.
    ''' </summary>
    Public Class XInstanceIFSecond
        Inherits XInstanceIndependentFoundation

        Sub New()
        End Sub

        <DisplayName("截面长A1(mm)")>
        <Category("尺寸")>
        <Sort.PropertyOrder(21)>
        Public Property A1 As Integer
            Get
                Return CType(Me.mXSymble, XSymbleIFSecond).A1
            End Get
            Set(value As Integer)
                CType(Me.mXSymble, XSymbleIFSecond).A1 = value
                UpdateText()
            End Set
        End Property

        <DisplayName("截面高B1(mm)")>
        <Category("尺寸")>
        <Sort.PropertyOrder(22)>
        Public Property B1 As Integer
            Get
                Return CType(Me.mXSymble, XSymbleIFSecond).B1
            End Get
            Set(value As Integer)
                CType(Me.mXSymble, XSymbleIFSecond).B1 = value
                UpdateText()
            End Set
        End Property

        <DisplayName("截面宽A2(mm)")>
        <Category("尺寸")>
        <Sort.PropertyOrder(24)>
        Public Property A2 As Integer
            Get
                Return CType(Me.mXSymble, XSymbleIFSecond).A2
            End Get
            Set(value As Integer)
                ' A2, B2 and H2 update the symbol without calling UpdateText; only A1, B1 and the
                ' base H1 refresh the text.
                CType(Me.mXSymble, XSymbleIFSecond).A2 = value
            End Set
        End Property

        <DisplayName("截面高B2(mm)")>
        <Category("尺寸")>
        <Sort.PropertyOrder(25)>
        Public Property B2 As Integer
            Get
                Return CType(Me.mXSymble, XSymbleIFSecond).B2
            End Get
            Set(value As Integer)
                CType(Me.mXSymble, XSymbleIFSecond).B2 = value
            End Set
        End Property

        <DisplayName("厚度H2(mm)")>
        <Category("尺寸")>
        <Sort.PropertyOrder(26)>
        Public Property H2 As Integer
            Get
                Return CType(Me.mXSymble, XSymbleIFSecond).H2
            End Get
            Set(value As Integer)
                CType(Me.mXSymble, XSymbleIFSecond).H2 = value
            End Set
        End Property

        Public Overrides Function GetGuid() As Integer
            Return 10008
        End Function

    End Class

    ''' <summary>
    ''' Same property set as XInstanceIFSecond, but bound to an XSymbleIFSlope symbol.
    ''' </summary>
    Public Class XInstanceIFShope
        Inherits XInstanceIndependentFoundation

        Sub New()
        End Sub

        <DisplayName("截面宽A1(mm)")>
        <Category("尺寸")>
        <Sort.PropertyOrder(21)>
        Public Property A1 As Integer
            Get
                ' The cast requires mXSymble to be an XSymbleIFSlope; a different symbol type
                ' throws InvalidCastException on any access.
                Return CType(Me.mXSymble, XSymbleIFSlope).A1
            End Get
            Set(value As Integer)
                CType(Me.mXSymble, XSymbleIFSlope).A1 = value
                UpdateText()
            End Set
        End Property

        <DisplayName("截面高B1(mm)")>
        <Category("尺寸")>
        <Sort.PropertyOrder(22)>
        Public Property B1 As Integer
            Get
                Return CType(Me.mXSymble, XSymbleIFSlope).B1
            End Get
            Set(value As Integer)
                CType(Me.mXSymble, XSymbleIFSlope).B1 = value
                UpdateText()
            End Set
        End Property

        <DisplayName("截面宽A2(mm)")>
        <Category("尺寸")>
        <Sort.PropertyOrder(24)>
        Public Property A2 As Integer
            Get
                Return CType(Me.mXSymble, XSymbleIFSlope).A2
            End Get
            Set(value As Integer)
                CType(Me.mXSymble, XSymbleIFSlope).A2 = value
            End Set
        End Property

        <DisplayName("截面高B2(mm)")>
        <Category("尺寸")>
        <Sort.PropertyOrder(25)>
        Public Property B2 As Integer
            Get
                Return CType(Me.mXSymble, XSymbleIFSlope).B2
            End Get
            Set(value As Integer)
                CType(Me.mXSymble, XSymbleIFSlope).B2 = value
            End Set
        End Property

        <DisplayName("厚度H2(mm)")>
        <Category("尺寸")>
        <Sort.PropertyOrder(26)>
        Public Property H2 As Integer
            Get
                Return CType(Me.mXSymble, XSymbleIFSlope).H2
            End Get
            Set(value As Integer)
                CType(Me.mXSymble, XSymbleIFSlope).H2 = value
            End Set
        End Property

        Public Overrides Function GetGuid() As Integer
            Return 10011
        End Function

    End Class

    ''' <summary>
    ''' Same property set again, bound to an XSymbleIFInvertedPrism symbol.
    ''' </summary>
    Public Class XInstanceIFPrism
        Inherits XInstanceIndependentFoundation

        Sub New()
        End Sub

        <DisplayName("截面宽A1(mm)")>
        <Category("尺寸")>
        <Sort.PropertyOrder(21)>
        Public Property A1 As Integer
            Get
                ' As in the other shapes, only A1 and B1 trigger UpdateText.
                Return CType(Me.mXSymble, XSymbleIFInvertedPrism).A1
            End Get
            Set(value As Integer)
                CType(Me.mXSymble, XSymbleIFInvertedPrism).A1 = value
                UpdateText()
            End Set
        End Property

        <DisplayName("截面高B1(mm)")>
        <Category("尺寸")>
        <Sort.PropertyOrder(22)>
        Public Property B1 As Integer
            Get
                Return CType(Me.mXSymble, XSymbleIFInvertedPrism).B1
            End Get
            Set(value As Integer)
                CType(Me.mXSymble, XSymbleIFInvertedPrism).B1 = value
                UpdateText()
            End Set
        End Property

        <DisplayName("截面宽A2(mm)")>
        <Category("尺寸")>
        <Sort.PropertyOrder(24)>
        Public Property A2 As Integer
            Get
                Return CType(Me.mXSymble, XSymbleIFInvertedPrism).A2
            End Get
            Set(value As Integer)
                CType(Me.mXSymble, XSymbleIFInvertedPrism).A2 = value
            End Set
        End Property

        <DisplayName("截面高B2(mm)")>
        <Category("尺寸")>
        <Sort.PropertyOrder(25)>
        Public Property B2 As Integer
            Get
                Return CType(Me.mXSymble, XSymbleIFInvertedPrism).B2
            End Get
            Set(value As Integer)
                CType(Me.mXSymble, XSymbleIFInvertedPrism).B2 = value
            End Set
        End Property

        <DisplayName("厚度H2(mm)")>
        <Category("尺寸")>
        <Sort.PropertyOrder(26)>
        Public Property H2 As Integer
            Get
                Return CType(Me.mXSymble, XSymbleIFInvertedPrism).H2
            End Get
            Set(value As Integer)
                CType(Me.mXSymble, XSymbleIFInvertedPrism).H2 = value
            End Set
        End Property

        ''' <summary>
        ''' Returns this shape's own constant, distinct from the other three foundation classes.
        ''' </summary>
        Public Overrides Function GetGuid() As Integer
            Return 10012
        End Function

    End Class


End Namespace
