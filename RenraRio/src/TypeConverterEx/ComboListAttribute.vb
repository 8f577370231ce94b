' Supplies a property grid drop-down whose choices come from a ComboListAttribute placed on the
' property itself. ComboListConverter finds that attribute through the descriptor context the
' first time it needs values, caches it, and offers its strings as standard values, while string
' input passes through unchanged. The attribute holds the choice list given to its constructor and
' a flag saying whether typed text is allowed besides the list.
Imports System.ComponentModel
Imports System.Windows.Forms.Design
Imports System.Windows.Forms

Namespace TypeConverterEx
''' <summary>
''' 在获取属性集合的时候，属性对象给定的类型转换器会转换成标准值集合
''' </summary>
Public Class ComboListConverter
    Inherits TypeConverter
    '可以通过扩展内部参数设置为源类型和目标类型
    ''' <summary>
    ''' 会获取属性的所有附加属性，查找Editor类型属性
    ''' 需要替换原来的类型编辑器，而这个属性是在运行时通过反射获得的
    ''' </summary>
    Private mComboAttr As ComboListAttribute
    ''' <summary>
    ''' Starts with an empty attribute, so GetComboAttr sees IsNothing and searches the property's
    ''' own attributes on first use.
    ''' </summary>
    Public Sub New()
        mComboAttr = New ComboListAttribute()
    End Sub

    ''' <summary>
    ''' Returns the cached attribute, searching the property's attributes only while the cache has
    ''' no values. The first ComboListAttribute found replaces the cache; when the property has
    ''' none, the empty one stays and the drop-down has no choices.
    ''' </summary>
    Private Function GetComboAttr(context As ITypeDescriptorContext) As ComboListAttribute
        If mComboAttr.IsNothing Then
            For Each itm In context.PropertyDescriptor.Attributes
                If (TypeOf itm Is ComboListAttribute) Then
                    mComboAttr = itm
                    Exit For
                End If
            Next
        End If
        Return mComboAttr
    End Function


    Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
        Return True
    End Function

    Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object) As Object
        If TypeOf value Is String Then
            Return value
        End If
        Return MyBase.ConvertFrom(context, culture, value)
    End Function


    Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
        Dim comboAttr = GetComboAttr(context)
        Return New StandardValuesCollection(comboAttr.GetValues)
    End Function

    Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
        Dim comboAttr = GetComboAttr(context)
        ' An editable attribute makes the list a set of suggestions, so the grid also accepts
        ' typed text.
        If comboAttr.IsEdite Then
            Return False
        End If
        Return True
    End Function

End Class


<AttributeUsage(AttributeTargets.Property)>
Public Class ComboListAttribute
    Inherits Attribute
    Dim pArgs As String()
    Dim pIsEdite As Boolean
    Public Sub New(ByVal ParamArray arg() As String)
        '需要的话，也可以增加类型编辑器的参数设置
        pArgs = arg
    End Sub

    Public Function GetValues() As String()
        Return pArgs
    End Function

    ''' <summary>
    ''' True for both a null and a zero-length argument array; a constructor call with no arguments
    ''' gives the zero-length one.
    ''' </summary>
    Public ReadOnly Property IsNothing As Boolean
        Get
            If pArgs Is Nothing Then
                Return True
            ElseIf pArgs.Length = 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsEdite As Boolean
        Get
            Return pIsEdite
        End Get
    End Property
End Class
End Namespace
