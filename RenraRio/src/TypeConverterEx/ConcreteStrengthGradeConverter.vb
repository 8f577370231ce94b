' Offers the concrete strength grades, held as a comma-separated list on EltetorConcrete, as a
' pick-only drop-down for a property, while string input is kept exactly as given.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports RaldaZa.Component

Namespace TypeConverterEx
''' <summary>
''' 混凝土强度等级转换器
''' </summary>
<ComVisible(True)>
Public Class ConcreteStrengthGradeConverter
    Inherits TypeConverter
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Strings are accepted for conversion, plus whatever the base converter accepts.
    ''' </summary>
    Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
        Return sourceType Is GetType(String) OrElse MyBase.CanConvertFrom(context, sourceType)
    End Function

    Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As CultureInfo, value As Object) As Object
        If TypeOf value Is String Then
            Return value
        End If
        Return MyBase.ConvertFrom(context, culture, value)
    End Function

    Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
        ' The list is split on every call. Nothing is trimmed, so a space after a comma stays part
        ' of the following grade.
        Dim datas = EltetorConcrete.ConcreteStrengthGradeList.Split(",")
        Return New StandardValuesCollection(datas)
    End Function

    Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Exclusive means the grid shows the grades as a fixed list rather than an editable text box,
    ''' even though ConvertFrom itself accepts any string.
    ''' </summary>
    Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
        Return True
    End Function
End Class


End Namespace
