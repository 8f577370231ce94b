Imports System.ComponentModel

Namespace TypeConverterEx

    ''' <summary>
    ''' A property added at run time to an XPropertys collection: a name, a value and how the
    ''' property grid shows it.
    ''' </summary>
    Public Class XProperty
        Public Property Name As String = ""
        Public Property Value As Object
        Public Property Category As String = ""
        Public Property Description As String = ""
        Public Property [ReadOnly] As Boolean
        Public Property Visible As Boolean = True
    End Class

    ''' <summary>
    ''' Shows one XProperty in the property grid; reads and writes its Value.
    ''' </summary>
    Public Class XPropDescriptor
        Inherits PropertyDescriptor

        Private ReadOnly mProp As XProperty

        Public Sub New(ByVal prop As XProperty, ByVal attrs As Attribute())
            MyBase.New(prop.Name, attrs)
            mProp = prop
        End Sub

        Public Overrides ReadOnly Property Category As String
            Get
                Return mProp.Category
            End Get
        End Property

        Public Overrides ReadOnly Property Description As String
            Get
                Return mProp.Description
            End Get
        End Property

        Public Overrides ReadOnly Property IsBrowsable As Boolean
            Get
                Return mProp.Visible
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType As Type
            Get
                Return GetType(XPropertys)
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                Return mProp.ReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property PropertyType As Type
            Get
                If mProp.Value Is Nothing Then Return GetType(String)
                Return mProp.Value.GetType()
            End Get
        End Property

        Public Overrides Function CanResetValue(component As Object) As Boolean
            Return False
        End Function

        Public Overrides Function GetValue(component As Object) As Object
            Return mProp.Value
        End Function

        Public Overrides Sub ResetValue(component As Object)
        End Sub

        Public Overrides Sub SetValue(component As Object, value As Object)
            mProp.Value = value
        End Sub

        Public Overrides Function ShouldSerializeValue(component As Object) As Boolean
            Return False
        End Function
    End Class

    ''' <summary>
    ''' A property of the selected elements: shown like the element's own descriptor, its value is
    ''' the shared value of all selected elements ("多个值" when they differ, see Info) and a new
    ''' value goes to all of them. Read-only when several are selected and the property is marked
    ''' MultiSamePropertyReadonly.
    ''' </summary>
    Public Class ElementPropDescriptor
        Inherits PropertyDescriptor

        Private ReadOnly mPd As PropertyDescriptor
        Private ReadOnly mInfo As Info

        Public Sub New(ByVal pd As PropertyDescriptor, ByVal attrs As Attribute(), ByVal info As Info)
            MyBase.New(pd, attrs)
            mPd = pd
            mInfo = info
        End Sub

        Public Overrides ReadOnly Property ComponentType As Type
            Get
                Return mPd.ComponentType
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                If mPd.IsReadOnly Then Return True
                Return mInfo.ListIns.Count > 1 AndAlso mInfo.IsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property PropertyType As Type
            Get
                Return mPd.PropertyType
            End Get
        End Property

        Public Overrides Function CanResetValue(component As Object) As Boolean
            Return False
        End Function

        Public Overrides Function GetValue(component As Object) As Object
            Return mInfo.GetValue()
        End Function

        Public Overrides Sub ResetValue(component As Object)
        End Sub

        Public Overrides Sub SetValue(component As Object, value As Object)
            mInfo.SetValue(value)
            OnValueChanged(component, EventArgs.Empty)
        End Sub

        Public Overrides Function ShouldSerializeValue(component As Object) As Boolean
            Return False
        End Function
    End Class

End Namespace
