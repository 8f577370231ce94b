' A foundation beam instance whose structural category and strength grade are kept on its
' XSymbleFoundationBeam symbol. Its top level is an absolute elevation stored on the instance,
' with the symbol's TopLevel as the fallback. Setting it looks up the level of the instance's
' floor through the floor manager. It then turns the elevation into an offset from that floor and
' writes the offset to both the start and end offsets.
Imports RenraRio.XDbInstance

Namespace XDbInstance
    ''' <summary>
    ''' 基础梁
    ''' </summary>
    Public Class XInstanceFoundationBeam
        Inherits XInstanceBaseBeam

#Region "集中标注"
        <FenreNexCommon.Sort.PropertyOrder(11)>
        <System.ComponentModel.DisplayName("结构类别")>
        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.TypeConverterAttribute(GetType(TypeConverterEx.ComboListConverter))>
        <TypeConverterEx.ComboList({"基础主梁", "基础联系梁", "基础次梁"})>
        <System.ComponentModel.Category("构件属性")>
        Public Overrides Property StructureType As String
            Get
                Return CType(Me.mXSymble, RenraRio.XDbSymble.XSymbleFoundationBeam).StructureType
            End Get
            Set(value As String)
                CType(Me.mXSymble, RenraRio.XDbSymble.XSymbleFoundationBeam).StructureType = value
            End Set
        End Property

        <System.ComponentModel.Category("构件属性")>
        <System.ComponentModel.Browsable(True)>
        <FenreNexCommon.Sort.PropertyOrder(11)>
        <System.ComponentModel.DisplayName("强度")>
        <System.ComponentModel.TypeConverterAttribute(GetType(RenraRio.TypeConverterEx.ConcreteStrengthGradeConverter))>
        Public Overrides Property ConcreteStrengthGrade As String
            Get
                ' The cast requires mXSymble to be an XSymbleFoundationBeam; any other symbol type
                ' throws InvalidCastException.
                Return CType(Me.mXSymble, RenraRio.XDbSymble.XSymbleFoundationBeam).ConcreteStrengthGrade
            End Get
            Set(value As String)
                CType(Me.mXSymble, RenraRio.XDbSymble.XSymbleFoundationBeam).ConcreteStrengthGrade = value
            End Set
        End Property

#End Region

#Region "尺寸数据"
        <FenreNexCommon.Sort.PropertyOrder(24)>
        <System.ComponentModel.DisplayName("面标高(m)")>
        <System.ComponentModel.Category("尺寸")>
        Public Property TopLevel As Double
            Get
                Dim value As Double
                ' A stored instance value wins; otherwise the symbol's TopLevel is returned.
                If Not GetDouble(PropertyNameMap.g_PropertyName_TopLevel, value) Then
                    value = CType(Me.mXSymble, RenraRio.XDbSymble.XSymbleFoundationBeam).TopLevel
                End If
                Return value
            End Get
            Set(value As Double)
                Dim oFloorLevel As FloorLevel = m_DbM.FloorManager.GetFloorLevelByFloorId(Me.FloorId)
                ' If no floor is found for FloorId, the setter stores nothing, so both TopLevel
                ' and the end offsets keep their old values.
                If oFloorLevel Is Nothing Then Return
                Dim dLevelOff As Double
                ' The offset is measured from the floor level and rounded to three decimals, for
                ' example a top level of 2.5 on a floor at 3.0 gives -0.5.
                dLevelOff = Math.Round(value - oFloorLevel.Level, 3)
                ' The absolute value is stored unrounded, while only the derived offset is
                ' rounded.
                SetDouble(PropertyNameMap.g_PropertyName_TopLevel, value)
                '更新基本属性: 起始点标高偏移
                Me.StartLevelOffset = dLevelOff
                '更新基本属性: 终止点标高偏移
                Me.EndLevelOffset = dLevelOff
            End Set
        End Property
#End Region

        Protected Overrides Function CreateXInstanceBaseBeamSpan() As XInstanceBaseBeamSpan
            Return New XInstanceFoundationBeamSpan
        End Function

        Public Overrides Function GetGuid() As Integer
            ' This is a fixed constant and differs from the 10006 that XInstanceBeam returns.
            Return 10005
        End Function
    End Class
End Namespace
