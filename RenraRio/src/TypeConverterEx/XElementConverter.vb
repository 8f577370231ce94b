' Builds the property list shown for one or several selected objects, keeping only the properties
' that every selected object has. GetData reads the grid context's PropertyValues through
' reflection to find the selection, either an array of objects or a single instance, and collects
' a descriptor collection for each. ConverterProperties then groups the reflected public
' properties by name across the instances. It wraps each kept descriptor in an
' ElementPropDescriptor carrying that group and sorts the result with PropertyOrderPair.
Imports System.ComponentModel
Namespace TypeConverterEx
Public Class XElementConverter
    ''' <summary>
    ''' The array branch casts the selection to Object(), so it expects an array of reference-type
    ''' elements. In the single case, descriptors come from context.Instance rather than from the
    ''' nested context's instance.
    ''' </summary>
    Private Shared Sub GetData(context As ITypeDescriptorContext, attributes As [Attribute](), ByRef listPdc As List(Of PropertyDescriptorCollection), ByRef reinses As Object())
        Dim v1 = context.GetType().GetProperty("PropertyValues").GetValue(context)
        If v1 IsNot Nothing AndAlso TypeOf v1 Is ITypeDescriptorContext Then
            Dim pv1 = CType(v1, ITypeDescriptorContext)
            If TypeOf pv1.Instance Is Array Then
                For Each itm In CType(pv1.Instance, Array)
                    Dim pdc = TypeDescriptor.GetProperties(itm, attributes)
                    listPdc.Add(pdc)
                Next
                reinses = CType(pv1.Instance, Object())
            Else
                Dim pdc = TypeDescriptor.GetProperties(context.Instance, attributes)
                listPdc.Add(pdc)
                reinses = {context.Instance}
            End If
        End If
    End Sub

    Public Shared Function ConverterProperties(context As ITypeDescriptorContext, attributes As [Attribute]()) As PropertyDescriptorCollection
        Dim listPdc As New List(Of PropertyDescriptorCollection)
        Dim reinses As Object() = Nothing
        GetData(context, attributes, listPdc, reinses)

        '得到Fields和Props的数组，然后，判断有没有多个实例，这些实例是否都有相同的Field或Prop
        '存放所有类型的Fields和Props
        Dim dic As New Dictionary(Of String, Info)

        ' Properties are matched by name only, so same-named properties on different types share
        ' one Info, and ListIns records which instances carry that name.
        For Each itm In reinses
            Dim propinfos = itm.GetType.GetProperties
            For Each propinfo In propinfos
                Dim fpInfo As Info = Nothing
                If dic.TryGetValue(propinfo.Name, fpInfo) Then
                    fpInfo.ListIns.Add(itm)
                Else
                    Dim myInfo As New Info
                    myInfo.ListIns.Add(itm)
                    myInfo.Name = propinfo.Name
                    myInfo.Pro = propinfo
                    dic.Add(propinfo.Name, myInfo)
                End If
            Next
        Next

        Dim dpdc As New Dictionary(Of String, ElementPropDescriptor)
        '可以设置每个成员的，Attribute，包括类别，只读等等。
        If reinses.Length = 1 Then
            '如果只是有一个实例的时候，就不需要判断是不是所有的实例都有相同的成员
            For Each pdc In listPdc
                For Each pd As PropertyDescriptor In pdc
                    dpdc.Add(pd.Name, New ElementPropDescriptor(pd, attributes, dic(pd.Name)))
                Next
            Next
        Else
            '当在选择了多个节点的情况下，上下文访问到的实例集合就不是一个了，只有只读特性才能设置进去。
            '一个个成员进行判断，如果存在不是所有实例都有此成员，那么就不加入集合
            '只把所有的实例都存在的加入
            For Each pdc In listPdc
                For Each pd As PropertyDescriptor In pdc
                    If dpdc.ContainsKey(pd.Name) Then
                        Continue For
                    End If
                    Dim model = dic(pd.Name)
                    ' Example: with three selected objects, a property found on only two has
                    ' ListIns.Count 2, not 3, and is dropped. The first descriptor seen for a name
                    ' is the one wrapped; later ones are skipped by the ContainsKey check.
                    If model.ListIns.Count <> reinses.Length Then Continue For
                    dpdc.Add(pd.Name,
                        New ElementPropDescriptor(pd, attributes, model))
                Next
            Next
        End If

        Dim listPd = dpdc.Values.ToList
        ' Sorting replaces the dictionary's insertion order with the order PropertyOrderPair
        ' defines.
        listPd.Sort(New PropertyOrderPair)
        Return New PropertyDescriptorCollection(listPd.ToArray)
    End Function
End Class
End Namespace
