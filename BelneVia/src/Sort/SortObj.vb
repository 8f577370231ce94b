' Reorders lists in place and supports property-grid display. SortObject gets a name for each item
' (its ToString, or a property read by reflection). ValueData splits each name into tokens, and
' OrderData sorts by the first token, groups equal tokens and recurses on the rest, so digit runs
' compare as numbers. SortFloorObj instead reads an integer per item, turns it into Num and
' InterNum through RegexClass.GetFloorNum, and sorts on those. Both paths record each item's
' original index, copy the list, clear it and re-add the items by index, while PropertySorter and
' PropertyOrderPair1 order property descriptors by PropertyOrderAttribute.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Reflection
Namespace Sort
#Region "类集合排序"
    Public Class SortObjClass
        ''' <summary>
        ''' Uses each item's ToString as its name; a Nothing item gets an empty name, which the core
        ''' overload later replaces by a placeholder.
        ''' </summary>
        Public Shared Function SortObject(ByVal pList As IList) As IList
            Dim listName As New List(Of String) '名称列表
            For index As Integer = 0 To pList.Count - 1
                '得到设备的名称
                Dim pValue As Object = pList(index)
                If pValue Is Nothing Then
                    listName.Add("")
                Else
                    listName.Add(pValue.ToString)
                End If
            Next
            ' listName is a List(Of String), so this binds to the overload taking the name list,
            ' not the one taking a property name.
            Return SortObject(pList, listName)
        End Function
        Public Shared Function SortObject(ByVal pList As IList, ByVal propertyName As String) As IList
            If pList Is Nothing Then Return pList
            Dim listName As New List(Of String) '名称列表
            For index As Integer = 0 To pList.Count - 1
                '得到设备的名称
                Dim pValue As Object = pList(index)
                If pValue Is Nothing Then
                    listName.Add("")
                Else
                    ' The property is looked up on each item's runtime type, so mixed-type lists
                    ' work; an item without the property falls back to its ToString, and a
                    ' property value of Nothing counts as an empty name.
                    Dim pNameObj As PropertyInfo = pValue.GetType.GetProperty(propertyName)
                    If pNameObj Is Nothing Then
                        listName.Add(pValue.ToString)
                    Else
                        Dim value2 As Object = pNameObj.GetValue(pValue)
                        If value2 Is Nothing Then
                            listName.Add("")
                        Else
                            listName.Add(value2.ToString)
                        End If
                    End If
                End If
            Next
            Return SortObject(pList, listName)
        End Function
        ''' <summary>
        ''' 排序列表
        ''' </summary>
        ''' <param name="pList">列表</param>
        ''' <param name="listName">排序的名称数据</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function SortObject(ByVal pList As IList, ByVal listName As List(Of String)) As IList
            '获取排序的顺序列表
            Dim dataList As New List(Of ValueData)
            For index As Integer = 0 To listName.Count - 1
                Dim value As String = listName(index)
                ' Empty or missing names become one fixed placeholder text, so they sort as that
                ' text and every ValueData starts with at least one token.
                If value Is Nothing OrElse value = "" Then value = "无名称"
                Dim curData As New ValueData(index, value)
                dataList.Add(curData)
            Next
            Dim orderList As New List(Of ValueData)
            OrderData(dataList, orderList)
            '排序列列表
            Dim sortNameList As New List(Of Object)
            Dim sortObjList As New List(Of Object)
            ' The copy is taken before Clear because the original positions are still needed to
            ' refill the list.
            For Each it In pList
                sortObjList.Add(it)
            Next
            pList.Clear()
            For Each it As ValueData In orderList
                pList.Add(sortObjList(it.Index))
            Next
            Return pList
        End Function
        ''' <summary>
        ''' 排序
        ''' </summary>
        ''' <param name="inList"></param>
        ''' <param name="reList"></param>
        ''' <remarks></remarks>
        Private Shared Sub OrderData(ByRef inList As List(Of ValueData), ByRef reList As List(Of ValueData))
            '对inlist 进行排序
            inList.Sort(New OrderValueData)
            '使用collection集合对分组进行结算
            Dim tempCol As New Collection '临时遍历
            ' After sorting by first token, each item moves into a group keyed by the string form
            ' of that token's hash code. The Collection keeps groups in first-insertion order,
            ' which is the sorted order. Example: A10, A2 and B give tokens [A,10], [A,2] and [B].
            ' Groups A and B form, and each item's first token is dropped, leaving [10], [2] and
            ' [].
            While inList.Count > 0
                Dim tempValue As ValueData = inList(0)
                inList.RemoveAt(0)
                '加入到集合中
                Dim tempKey As String = tempValue.Key.GetHashCode
                If tempCol.Contains(tempKey) Then
                    CType(tempCol.Item(tempKey), List(Of ValueData)).Add(tempValue)
                Else
                    Dim nList = New List(Of ValueData)
                    nList.Add(tempValue)
                    tempCol.Add(nList, tempKey)
                End If
                ' Dropping the consumed token makes Key return the next token for the recursive
                ' pass. The list is not empty here, because recursion only receives items whose
                ' Key is not Nothing.
                tempValue.listChar.RemoveAt(0)
            End While
            '遍历集合
            For Each it As List(Of ValueData) In tempCol
                '检查无 key 则直接加入到reList中
                '如果个数为1则也直接加入到reList中
                If it.Count = 1 Then
                    reList.AddRange(it)
                    Continue For
                End If
                '然后在进行排序
                Dim index As Integer = 0
                ' Items with no tokens left are names that end at this point, so they are output
                ' before longer names sharing the prefix: A comes before A1.
                While index < it.Count
                    If it(index).Key Is Nothing Then
                        reList.Add(it(index))
                        it.RemoveAt(index)
                    Else
                        index += 1
                    End If
                End While
                If it.Count = 0 Then Continue For
                ' Recursing on the rest of the A group compares 10 and 2 numerically, so A2 is
                ' appended before A10, and only then B.
                OrderData(it, reList)
            Next
        End Sub
        ''' <summary>
        ''' 设备排序
        ''' </summary>
        ''' <param name="pList">列表</param>
        ''' <param name="propertyName">设备绑定的楼层名称</param>  
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function SortFloorObj(ByVal pList As IList, ByVal propertyName As String) As IList
            If pList Is Nothing Then Return pList
            ' A Nothing item, a missing property or a Nothing value each count as floor value 0;
            ' any other value goes through CInt, so it must be convertible to Integer.
            Dim listFloorId As New List(Of Integer) '名称列表
            For index As Integer = 0 To pList.Count - 1
                '得到设备的名称
                Dim pValue As Object = pList(index)
                If pValue Is Nothing Then
                    listFloorId.Add(0)
                Else
                    Dim pNameObj As PropertyInfo = pValue.GetType.GetProperty(propertyName)
                    If pNameObj Is Nothing Then
                        listFloorId.Add(0)
                    Else
                        Dim value2 As Object = pNameObj.GetValue(pValue)
                        If value2 Is Nothing Then
                            listFloorId.Add(0)
                        Else
                            listFloorId.Add(CInt(value2))
                        End If
                    End If
                End If
            Next
            Return SortFloorObj(pList, listFloorId)
        End Function
        ''' <summary>
        ''' 设备排序
        ''' </summary>
        ''' <param name="pList">列表</param> 
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function SortFloorObj(ByVal pList As IList) As IList
            If pList Is Nothing Then Return pList
            Dim listFloorId As New List(Of Integer) '名称列表
            ' Here the items themselves are the floor values, each converted with CInt.
            For index As Integer = 0 To pList.Count - 1
                '得到设备的名称 
                listFloorId.Add(CInt(pList(index)))
            Next
            Return SortFloorObj(pList, listFloorId)
        End Function
        ''' <summary>
        ''' 排序列表
        ''' </summary> 
        ''' <param name="listFloorId">设备的楼层id</param> 
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function SortFloorObj(ByVal pfloors As IList, ByVal listFloorId As List(Of Integer)) As IList
            '获取排序的顺序列表
            Dim dataList As New List(Of ValueFloorData)
            ' As with SortObject, listFloorId must line up with pfloors by position.
            ' ValueFloorData takes the value first and the index second, the reverse of ValueData.
            For index As Integer = 0 To listFloorId.Count - 1
                Dim curData As New ValueFloorData(listFloorId(index), index)
                dataList.Add(curData)
            Next
            ' Ordering is by Num, then InterNum. List.Sort is not stable, so items whose two
            ' numbers are both equal may change their relative order.
            dataList.Sort(New OrderValueFloorData)
            '排序列列表
            Dim sortObjList As New List(Of Object)
            For Each it In pfloors
                sortObjList.Add(it)
            Next
            pfloors.Clear()
            For Each it As ValueFloorData In dataList
                pfloors.Add(sortObjList(it.Index))
            Next
            Return pfloors
        End Function
    End Class
    ''' <summary>
    ''' Holds one item's original position plus the two sort numbers that RegexClass.GetFloorNum
    ''' fills in from its floor value.
    ''' </summary>
    Friend Class ValueFloorData
        Public Property Index As Integer
        Public Property InterNum As Integer
        Public Property Num As Integer
        Public Sub New(ByVal value As Integer, pIndex As Integer)
            RegexClass.GetFloorNum(value, Num, InterNum)
            Index = pIndex
        End Sub
    End Class
    Friend Class OrderValueFloorData
        Implements IComparer(Of ValueFloorData)
        ''' <summary>
        ''' Sorts ascending by Num, with InterNum breaking ties; it returns 0 only when both match.
        ''' </summary>
        Public Function Compare(x As ValueFloorData, y As ValueFloorData) As Integer Implements IComparer(Of ValueFloorData).Compare
            If x.Num = y.Num Then
                If x.InterNum = y.InterNum Then Return 0
                If x.InterNum > y.InterNum Then
                    Return 1
                ElseIf x.InterNum < y.InterNum Then
                    Return -1
                Else
                    Return 0
                End If
            End If
            If x.Num > y.Num Then
                Return 1
            ElseIf x.Num < y.Num Then
                Return -1
            Else
                Return 0
            End If
        End Function
    End Class
    ''' <summary>
    ''' Tokenized name of one item: each run of consecutive digits is one token, and every other
    ''' character is a token of its own.
    ''' </summary>
    Friend Class ValueData
        Public Property Index As Integer
        Public listChar As New List(Of String)
        Public ReadOnly Property Key As String
            Get
                ' Key is Nothing once all tokens are consumed, which OrderData uses to detect a
                ' name that has ended.
                If listChar.Count = 0 Then Return Nothing
                Return listChar(0)
            End Get
        End Property
        Public Sub New(ByVal pIndex As Integer, ByVal value As String)
            Index = pIndex
            Dim tempChar As List(Of Char) = value.ToCharArray.ToList
            Dim tempStr As String = Nothing
            ' Example: Floor12B yields F, l, o, o, r, 12, B; a trailing digit run is added after
            ' the loop.
            While tempChar.Count > 0
                Dim curChar As Char = tempChar(0)
                tempChar.RemoveAt(0)
                If IsNumeric(curChar) Then
                    tempStr &= curChar
                Else
                    If tempStr IsNot Nothing Then
                        listChar.Add(tempStr)
                        tempStr = Nothing
                    End If
                    listChar.Add(curChar)
                End If
            End While
            If tempStr IsNot Nothing Then listChar.Add(tempStr)
        End Sub
    End Class
    Friend Class OrderValueData
        Implements IComparer(Of ValueData)
        ''' <summary>
        ''' Decides the order of first tokens, and equal tokens give 0. Tokens that parse as Int32
        ''' sort before other tokens and compare by value, with ties such as 02 and 2 falling back
        ''' to ordinal comparison. A digit run too long for Int32 fails to parse and is compared as
        ''' text. Two non-numeric tokens compare as strings, giving 1 or -1.
        ''' </summary>
        Public Function Compare(x As ValueData, y As ValueData) As Integer Implements IComparer(Of ValueData).Compare
            If x.Key = y.Key Then Return 0
            Dim isXnume As Boolean = Integer.TryParse(x.Key, 0)
            Dim isYnume As Boolean = Integer.TryParse(y.Key, 0)
            If isXnume AndAlso isYnume Then
                Integer.TryParse(x.Key, 0)
                If CInt(x.Key) > CInt(y.Key) Then Return 1
                If CInt(x.Key) = CInt(y.Key) Then Return String.CompareOrdinal(x.Key, y.Key)
                Return -1
            ElseIf Not isXnume AndAlso isYnume Then
                Return 1
            ElseIf isXnume AndAlso Not isYnume Then
                Return -1
            End If
            If x.Key > y.Key Then
                Return 1
            End If
            Return -1
        End Function
    End Class
    <AttributeUsage(System.AttributeTargets.[Class])>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Class PropertySorter
        Inherits ExpandableObjectConverter
        Public Overrides Function GetPropertiesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function
        ''' <summary>
        ''' Descriptors come from TypeDescriptor for the value itself, using the requested attribute
        ''' filter, and are copied into a list so they can be re-sorted.
        ''' </summary>
        Public Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, ByVal value As Object, ByVal attributes As Attribute()) As PropertyDescriptorCollection
            Dim pdc As PropertyDescriptorCollection
            pdc = TypeDescriptor.GetProperties(value, attributes)
            Dim orderedProperties As New List(Of PropertyDescriptor)
            For Each pd As PropertyDescriptor In pdc
                orderedProperties.Add(pd)
            Next
            ' Sorted by ascending Order. Descriptors without PropertyOrderAttribute come after
            ' those with it.
            orderedProperties.Sort(New PropertyOrderPair1())
            Return New PropertyDescriptorCollection(orderedProperties.ToArray())
        End Function
    End Class

#Region "属性排序"
    ''' <summary>
    ''' 属性排序备用
    ''' </summary>
    ''' <remarks></remarks>
    Public Class PropertyOrderPair1
        Implements IComparer(Of PropertyDescriptor)
        ''' <summary>
        ''' Returns -1 when only x carries PropertyOrderAttribute, so attributed properties come
        ''' first. Equal Order values, or two unattributed descriptors, give 0, leaving their
        ''' relative order to the sort.
        ''' </summary>
        Public Function Compare(ByVal x As System.ComponentModel.PropertyDescriptor, ByVal y As System.ComponentModel.PropertyDescriptor) As Integer Implements System.Collections.Generic.IComparer(Of System.ComponentModel.PropertyDescriptor).Compare
            Dim xAttr As Attribute = x.Attributes(GetType(PropertyOrderAttribute))
            Dim yAttr As Attribute = y.Attributes(GetType(PropertyOrderAttribute))
            If xAttr Is Nothing AndAlso yAttr Is Nothing Then Return 0
            If xAttr Is Nothing Then Return 1
            If yAttr Is Nothing Then Return -1
            Dim xOrderAttr As PropertyOrderAttribute = xAttr
            Dim yOrderAttr As PropertyOrderAttribute = yAttr
            If xOrderAttr.Order = yOrderAttr.Order Then Return 0
            If xOrderAttr.Order > yOrderAttr.Order Then Return 1
            Return -1
        End Function
    End Class
    <AttributeUsage(AttributeTargets.All)>
    Public Class PropertyOrderAttribute
        Inherits Attribute
        Private _Oder As Integer
        Public Sub New(ByVal num As Integer)
            _Oder = num
        End Sub
        ''' <summary>
        ''' Order and PropertyOrderAttribute both return the number given to the constructor.
        ''' </summary>
        Public ReadOnly Property Order() As Integer
            Get
                Return _Oder
            End Get
        End Property
        Public ReadOnly Property PropertyOrderAttribute() As Integer
            Get
                Return _Oder
            End Get
        End Property
    End Class
#End Region

#End Region
    ''' <summary>
    ''' 选择编辑器
    ''' </summary>
    ''' <remarks></remarks>
    Public Class NameEditor
        Inherits UITypeEditor
        ''' <summary>
        ''' Tells the property grid to show a drop-down button for properties that use this editor.
        ''' </summary>
        Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
            Return UITypeEditorEditStyle.DropDown
        End Function
        Public Overrides Function EditValue(context As System.ComponentModel.ITypeDescriptorContext, provider As System.IServiceProvider, value As Object) As Object
            Return Nothing
        End Function
    End Class
    Public Class NameConverter
        Inherits TypeConverter
        ''' <summary>
        ''' Reports that standard values are supported, accepts any source type, and ConvertFrom
        ''' hands the value back unchanged.
        ''' </summary>
        Public Overrides Function GetStandardValuesSupported(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function
        ''' <summary>
        ''' 确定是否可以转换
        ''' </summary>
        ''' <param name="context"></param>
        ''' <param name="sourceType"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function CanConvertFrom(context As System.ComponentModel.ITypeDescriptorContext, sourceType As System.Type) As Boolean
            Return True
        End Function
        ''' <summary>
        ''' 将对象转换为字符串
        ''' </summary>
        ''' <param name="context"></param>
        ''' <param name="culture"></param>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function ConvertFrom(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object) As Object
            Return value
        End Function
    End Class
End Namespace
