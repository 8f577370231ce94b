' Exposes groups of property values to the ComponentModel type-descriptor system for property-grid
' style editing. Info joins one property across several objects: it reports a shared value or a
' placeholder, and writes one value back to all of them. XPropertys is its own
' ICustomTypeDescriptor: the attribute-taking GetProperties wraps each added XProperty in an
' XPropDescriptor, while the other members defer to reflected TypeDescriptor data.
' PropertyOrderPair orders descriptors by PropertyOrderAttribute, and the two TypeConverter
' classes supply drop-down lists, one from a comma-separated string and one a fixed yes/no pair
' mapped to Boolean.
Imports System.ComponentModel
Imports System.Reflection
Imports FenreNexCommon.Sort
Namespace TypeConverterEx
''' <summary>
''' A marker with no members; Info.IsReadOnly only checks whether a property carries it.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class MultiSamePropertyReadonly
    Inherits Attribute
End Class
''' <summary>
''' Holds one property shared by every object in ListIns. Pro reads the first object, and Name is
''' used to look the property up again on each other object's own runtime type.
''' </summary>
Public Class Info
    Public Name As String
    Public Pro As PropertyInfo
    Public ListIns As New List(Of Object)
    ''' <summary>
    ''' True as soon as Pro carries at least one MultiSamePropertyReadonly.
    ''' </summary>
    ReadOnly Property IsReadOnly As Boolean
        Get
            Dim arr = Pro.GetCustomAttributes(GetType(MultiSamePropertyReadonly), True)
            If arr.Length = 0 Then Return False
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Reads the first object's value through Pro, then compares it with each later object by
    ''' Object.Equals; the first mismatch returns a fixed placeholder string instead. Example:
    ''' values 3, 3, 5 give the placeholder, and values 3, 3, 3 give 3. ListIns needs at least one
    ''' object, because index 0 is read unconditionally.
    ''' </summary>
    Public Function GetValue() As Object
        Dim value1 = Pro.GetValue(ListIns(0))
        For i = 1 To ListIns.Count - 1
            ' Looking up by Name on each object's own type lets objects of different classes be
            ' edited together, as long as each has a public property with that name.
            Dim value2 = ListIns(i).GetType().GetProperty(Name).GetValue(ListIns(i))
            If Object.Equals(value1, value2) Then
                Continue For
            End If
            Return "多个值"
        Next
        Return value1
    End Function
    ''' <summary>
    ''' Writes the same value to every object in ListIns with one reflection lookup per object.
    ''' Objects set before a later failure keep the new value.
    ''' </summary>
    Sub SetValue(value As Object)
        For Each item In ListIns
            item.GetType().GetProperty(Name).SetValue(item, value)
        Next
    End Sub
End Class
''' <summary>
''' 按照属性描述符所修饰的优先级排序
''' </summary>
Public Class PropertyOrderPair
    Implements IComparer(Of PropertyDescriptor)

    ''' <summary>
    ''' Sorts ascending by PropertyOrderAttribute. Descriptors without the attribute sort after
    ''' those with it and compare equal to each other.
    ''' </summary>
    Function Compare(ByVal x As PropertyDescriptor,
                     ByVal y As PropertyDescriptor) _
                     As Integer Implements IComparer(Of System.ComponentModel.PropertyDescriptor).Compare
        Dim pdx As PropertyOrderAttribute = DirectCast(x.Attributes(GetType(PropertyOrderAttribute)), PropertyOrderAttribute)
        Dim pdy As PropertyOrderAttribute = DirectCast(y.Attributes(GetType(PropertyOrderAttribute)), PropertyOrderAttribute)
        If pdx Is Nothing AndAlso pdy Is Nothing Then Return 0
        If pdx Is Nothing Then Return 1
        If pdy Is Nothing Then Return -1
        ' Example: orders 2 and 5 fall through to -1, so the order-2 descriptor sorts first.
        If pdx.PropertyOrderAttribute = pdy.PropertyOrderAttribute Then Return 0
        If pdx.PropertyOrderAttribute > pdy.PropertyOrderAttribute Then Return 1
        Return -1
    End Function
End Class
''' <summary>
''' 动态集合类
''' </summary>
Public Class XPropertys
    Implements ICustomTypeDescriptor
    ''' <summary>
    ''' Filled only by Add; only the GetProperties overload that takes attributes turns these
    ''' entries into descriptors.
    ''' </summary>
    Private mList As New List(Of XProperty)
    ''' <summary>
    ''' Passing True asks TypeDescriptor for plain reflected metadata and bypasses this
    ''' ICustomTypeDescriptor; without that flag these calls would route back into this class.
    ''' </summary>
    Public Function GetAttributes() As System.ComponentModel.AttributeCollection Implements ICustomTypeDescriptor.GetAttributes

        Return TypeDescriptor.GetAttributes(Me, True)

    End Function

    Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName

        Return TypeDescriptor.GetClassName(Me, True)

    End Function

    Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName

        Return TypeDescriptor.GetComponentName(Me, True)

    End Function

    Public Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter

        Return TypeDescriptor.GetConverter(Me, True)

    End Function

    Public Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent

        Return TypeDescriptor.GetDefaultEvent(Me, True)

    End Function

    Public Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty

        Return TypeDescriptor.GetDefaultProperty(Me, True)

    End Function

    Public Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements ICustomTypeDescriptor.GetEditor

        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)

    End Function

    Public Function GetEvents(ByVal attributes() As Attribute) As System.ComponentModel.EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents

        Return TypeDescriptor.GetEvents(Me, attributes, True)

    End Function

    Public Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents

        Return TypeDescriptor.GetEvents(Me, True)

    End Function

    ''' <summary>
    ''' Builds one XPropDescriptor per stored XProperty, in Add order. Each gets the caller's
    ''' attributes plus a DefaultValueAttribute holding that item's Value at the time of the call.
    ''' The attributes are copied onto the descriptors, not used as a filter, so every stored item
    ''' is returned. attributes must not be Nothing, because List.AddRange rejects a null
    ''' collection.
    ''' </summary>
    Public Function GetProperties(ByVal attributes() As Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties


        Dim list As New ArrayList
        For i As Integer = 0 To mList.Count - 1
            Dim newList As New List(Of Attribute)
            newList.AddRange(attributes)
            newList.Add(New DefaultValueAttribute(mList(i).Value))
            Dim descriptor As New XPropDescriptor(mList(i), newList.ToArray)
            list.Add(descriptor)
        Next

        ' ArrayList.ToArray with a Type builds a typed array, which is why the DirectCast to
        ' PropertyDescriptor() succeeds.
        Dim props As PropertyDescriptor() = DirectCast(list.ToArray(GetType(System.ComponentModel.PropertyDescriptor)), PropertyDescriptor())

        Return New System.ComponentModel.PropertyDescriptorCollection(props)
    End Function

    ''' <summary>
    ''' Unlike the overload above, this returns the class's reflected properties, not the XProperty
    ''' entries.
    ''' </summary>
    Public Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties

        Return TypeDescriptor.GetProperties(Me, True)

    End Function

    ''' <summary>
    ''' Every descriptor, including the XPropDescriptor ones, is resolved against this collection
    ''' object.
    ''' </summary>
    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner

        Return Me

    End Function
    ''' <summary>
    ''' 添加新属性
    ''' </summary>
    ''' <param name="pXProperty"></param>
    Public Sub Add(pXProperty As XProperty)
        mList.Add(pXProperty)
    End Sub
End Class
''' <summary>
''' Offers a drop-down built from a comma-separated string, and passes values through unchanged in
''' both directions.
''' </summary>
Public Class ComboBoxItemTypeConvert
    Inherits TypeConverter
    Private mListComboStr As New List(Of String)
    Private mIsEdite As Boolean
    ''' <summary>
    ''' 构造函数
    ''' </summary>
    ''' <param name="arrStr">comboBox1 item str</param>
    Sub New(arrStr As String, isEdite As Boolean)
        ' Stores the negation: isEdite True makes GetStandardValuesExclusive return False, which
        ' allows typed text besides the list entries.
        Me.mIsEdite = Not isEdite
        ' Split keeps empty pieces and surrounding spaces. Example: "A,B" gives two entries, while
        ' "A,,B" gives three, one of them empty.
        Dim str = arrStr.Split(","c)
        For i As Integer = 0 To str.Length - 1
            mListComboStr.Add(str(i))
        Next
    End Sub
    Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function
    Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
        Return New TypeConverter.StandardValuesCollection(mListComboStr)
    End Function
    ''' <summary>
    ''' Accepts every source and target type; ConvertFrom and ConvertTo return the object exactly as
    ''' given.
    ''' </summary>
    Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext,
                                            ByVal sourceType As Type) As Boolean
        Return True
    End Function

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext,
                                          ByVal culture As System.Globalization.CultureInfo,
                                          ByVal obj As Object) As Object
        Return obj
    End Function
    Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext,
                                           ByVal destinationType As Type) As Boolean
        Return True
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext,
                                        ByVal culture As System.Globalization.CultureInfo,
                                        ByVal obj As Object, ByVal destinationType As Type) As Object
        Return obj
    End Function
    Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
        Return mIsEdite
    End Function

End Class
''' <summary>
''' Shows Boolean values as the two strings 是 and 否 and parses those strings back into Booleans.
''' </summary>
Public Class YesNoConverter
    Inherits TypeConverter
    Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext,
                                             ByVal sourceType As Type) As Boolean
        Return True
    End Function

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext,
                                          ByVal culture As System.Globalization.CultureInfo,
                                          ByVal value As Object) As Object
        ' Only the exact strings 是 and 否 become Booleans; any other value is returned as given.
        If value.ToString = "是" Then
            Return True
        ElseIf value.ToString = "否" Then
            Return False
        Else
            Return value
        End If
    End Function
    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext,
                                        ByVal culture As System.Globalization.CultureInfo,
                                        ByVal value As Object,
                                        ByVal destinationType As Type) As Object
        ' CStr turns a Boolean True into "True", which Boolean.TryParse accepts, so it is shown as
        ' 是. Values that do not parse as Boolean come back unchanged, whatever destinationType is.
        Dim bRet As Boolean
        If Boolean.TryParse(CStr(value), bRet) Then
            If bRet Then Return "是"
            Return "否"
        End If
        Return value
    End Function
    Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
        Dim arrStr As String = "是,否"
        Dim arr = arrStr.Split(","c)
        Return New TypeConverter.StandardValuesCollection(arr)
    End Function
    Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' The list is exclusive, so only the two entries can be chosen and no free text is allowed.
    ''' </summary>
    Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function
End Class
End Namespace
