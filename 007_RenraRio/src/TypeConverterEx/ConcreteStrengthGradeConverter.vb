Imports System.ComponentModel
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
    ''' Any source type is accepted for conversion.
    ''' </summary>
    Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
        ' Split keeps spaces and empty items: "C20, C25" yields " C25", and a trailing comma
        ' yields "".
        Dim datas = EltetorConcrete.ConcreteStrengthGradeList.Split(",")
        Return New StandardValuesCollection(datas)
    End Function

    Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The list is exclusive, so only listed grades can be chosen.
    ''' </summary>
    Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
        Return True
    End Function
End Class


End Namespace
