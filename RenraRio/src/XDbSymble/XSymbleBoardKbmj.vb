' Defines an interior partition board symbol that stores its values in mCus, like the overhang
' board, but is built on XSymbleBoardSlj. The constructor records the name, marker, floor, parent,
' component type and start type, then applies 900 to both lengths through the validating setters.
' The nested converter offers a fixed start-type list that does not depend on the lengths.
Imports System.ComponentModel
Imports BelneVia.Sort

Namespace XDbSymble
Public Class XSymbleBoardKbmj
    Inherits XSymbleBoardSlj
    <Browsable(False)>
    Public Overrides ReadOnly Property ComponentTypeOutSide As String
        Get
            Return "开间隔板"
        End Get
    End Property
    Friend Sub New()
        MyBase.New()
    End Sub
    Friend Sub New(bloRec As AxMxDrawXLib.AxMxDrawX, floor As Integer, name As String, bjBz As String, pBjTCType As String)
        MyBase.New()
        MyBase.Init(bloRec)
        mCus.SetString("MC", name)
        mCus.SetString("BJBZ", bjBz)
        mCus.SetLong("FloorId", floor)
        mCus.SetString("ParentId", GetFullName())
        mCus.SetString("ComponentType", "开间隔板")
        mCus.SetString("BJTCType", pBjTCType)
        ' Both assignments pass the setter checks, so 900 is stored unchanged.
        bjLeftSize = 900
        bjRightSize = 900
    End Sub
    <PropertyOrder(32), Category("钢筋信息"), DisplayName("左(下)挑长(mm)")>
    Public Property bjLeftSize As Integer
        Get
            Return mCus.GetLong("BjLeftSize")
        End Get
        Set(ByVal value As Integer)
            ' A negative input shows a message and keeps the old value.
            If value < 0 Then
                MsgBox("挑长必须为非负数", vbOKOnly, "错误")
            Else
                ' Lengths below 100 are stored as 0, for example 99 becomes 0.
                If value < 100 Then
                    value = 0
                End If
                mCus.SetLong("BjLeftSize", value)
            End If

        End Set
    End Property
    <PropertyOrder(33), Category("钢筋信息"), DisplayName("右(上)挑长(mm)")>
    Public Property bjRightSize As Integer
        Get
            Return mCus.GetLong("BjRightSize")
        End Get
        Set(ByVal value As Integer)
            ' This setter has no below-100 rounding, so 40 is stored as 40.
            If value < 0 Then
                MsgBox("挑长必须为非负数", vbOKOnly, "错误")
            Else
                mCus.SetLong("BjRightSize", value)
            End If
        End Set
    End Property
    <PropertyOrder(34), Category("钢筋信息"), DisplayName("标注起始位置")>
    <TypeConverter(GetType(BjTCTypeConverter))>
    Public Property bjTCType As String
        Get
            Return mCus.GetString("BJTCType")
        End Get
        Set(value As String)
            ' Empty text, Nothing, or text outside the three constants leaves the stored type
            ' unchanged.
            If value Is Nothing Or value = "" Then
                Exit Property
            End If
            If value <> 起于柱边 AndAlso value <> 起于板边 AndAlso value <> 起于轴线 Then
                Exit Property
            End If
            mCus.SetString("BJTCType", value)
        End Set
    End Property
    Public Overrides Function GetGuid() As Integer
        ' This type id is 20020, while the overhang board returns 20021.
        Return 20020
    End Function
    Public Class BjTCTypeConverter
        Inherits StringConverter
        Public Overrides Function CanConvertFrom(context As System.ComponentModel.ITypeDescriptorContext, sourceType As System.Type) As Boolean
            Return True
        End Function
        Public Overrides Function GetStandardValuesSupported(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetStandardValues(context As System.ComponentModel.ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
            Dim strs As String = ""
            ' When the display name matches, the list is always 起于三者 split on commas. Otherwise
            ' the result is one empty entry.
            Select Case context.PropertyDescriptor.DisplayName
                Case 界面显示
                    strs = 起于三者
                Case Else
            End Select
            Dim list As String() = strs.Split(","c)
            Return New TypeConverter.StandardValuesCollection(list)
        End Function
        ''' <summary>
        ''' True limits the grid to the offered values.
        ''' </summary>
        Public Overrides Function GetStandardValuesExclusive(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function
    End Class
End Class
End Namespace
