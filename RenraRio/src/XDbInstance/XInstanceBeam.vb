' A beam instance whose structural category and concrete strength grade are read and written
' directly on the symbol object held in mXSymble, so they are not kept on the instance itself. The
' level offset works differently: it is stored per instance through GetDouble and SetDouble, and
' falls back to the symbol's value when none is stored. Setting it copies one rounded value to
' both the start and end offsets, which keeps the beam level.
Imports RenraRio.XDbInstance

Namespace XDbInstance
    ''' <summary>
    ''' 梁
    ''' </summary>
    Public Class XInstanceBeam
        Inherits XInstanceBaseBeam

#Region "集中标注"
        ''' <summary>
        ''' The combo list limits the property grid to four fixed categories, but the setter itself
        ''' accepts any string.
        ''' </summary>
        <FenreNexCommon.Sort.PropertyOrder(11)>
        <System.ComponentModel.DisplayName("结构类别")>
        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.TypeConverterAttribute(GetType(TypeConverterEx.ComboListConverter))>
        <TypeConverterEx.ComboList({"框架梁", "次梁", "连梁", "楼梯梁"})>
        <System.ComponentModel.Category("构件属性")>
        Public Overrides Property StructureType As String
            Get
                ' This cast, like the others in this class, requires mXSymble to be an
                ' XSymbleBeam, and throws InvalidCastException for any other symbol type.
                Return CType(Me.mXSymble, RenraRio.XDbSymble.XSymbleBeam).StructureType
            End Get
            Set(value As String)
                CType(Me.mXSymble, RenraRio.XDbSymble.XSymbleBeam).StructureType = value
            End Set
        End Property

        <System.ComponentModel.Category("构件属性")>
        <System.ComponentModel.Browsable(True)>
        <FenreNexCommon.Sort.PropertyOrder(12)>
        <System.ComponentModel.DisplayName("强度")>
        <System.ComponentModel.TypeConverterAttribute(GetType(RenraRio.TypeConverterEx.ConcreteStrengthGradeConverter))>
        Public Overrides Property ConcreteStrengthGrade As String
            Get
                Return CType(Me.mXSymble, RenraRio.XDbSymble.XSymbleBeam).ConcreteStrengthGrade
            End Get
            Set(value As String)
                CType(Me.mXSymble, RenraRio.XDbSymble.XSymbleBeam).ConcreteStrengthGrade = value
            End Set
        End Property
#End Region

#Region "尺寸数据"
        <FenreNexCommon.Sort.PropertyOrder(24)>
        <System.ComponentModel.DisplayName("标高偏移值(m)")>
        <System.ComponentModel.Category("尺寸")>
        Public Property LevelOffset As Double
            Get
                Dim value As Double = 0
                ' A value stored on the instance takes precedence; only when GetDouble finds none
                ' is the symbol's LevelOffset used as the default.
                If Not GetDouble(PropertyNameMap.g_PropertyName_LevelOffset, value) Then
                    value = CType(Me.mXSymble, RenraRio.XDbSymble.XSymbleBeam).LevelOffset
                End If
                Return value
            End Get
            Set(value As Double)
                ' Rounding to three decimals happens before storing, so 0.12345 is stored as 0.123
                ' and that same value is written to both ends.
                value = Math.Round(value, 3)
                SetDouble(PropertyNameMap.g_PropertyName_LevelOffset, value)
                '更新基本属性: 起始点标高偏移
                Me.StartLevelOffset = value
                '更新基本属性: 终止点标高偏移
                Me.EndLevelOffset = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Spans created for this beam are XInstanceBeamSpan.
        ''' </summary>
        Protected Overrides Function CreateXInstanceBaseBeamSpan() As XInstanceBaseBeamSpan
            Return New XInstanceBeamSpan
        End Function

        Public Overrides Function GetGuid() As Integer
            ' This is a fixed constant and differs from the 10005 that XInstanceFoundationBeam
            ' returns.
            Return 10006
        End Function
    End Class
End Namespace
