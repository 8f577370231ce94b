''' <summary>
''' Maps each EXElementGuid member to the element class and related id declared by an
''' EXElementTypeAttribute on that member. The map is built by reflection on the first lookup and
''' cached in a shared dictionary, after which both getters are plain dictionary reads. Members
''' without the attribute are simply absent from the map.
''' </summary>
Friend Class XElementGuidConfig
    Private Class GuidData
        Public type As Type
        Public RelativeId As EXElementGuid
        Public Id As EXElementGuid
    End Class

    Private Shared _AllName As Dictionary(Of EXElementGuid, GuidData)

    Private Shared Function GetAllData() As Dictionary(Of EXElementGuid, GuidData)
        If _AllName Is Nothing Then
            _AllName = New Dictionary(Of EXElementGuid, GuidData)
            Dim mType As Type = GetType(EXElementGuid)

            Dim etNames As String() = mType.GetEnumNames()
            For Each item As String In etNames
                ' Enum.Parse by name returns the member's value, so two names sharing one value
                ' would collide, and Add would throw ArgumentException.
                Dim etv As EXElementGuid = CType([Enum].Parse(mType, item), EXElementGuid)
                Dim fid As Reflection.FieldInfo = mType.GetField(item)

                ' AttributeUsage leaves AllowMultiple at its default of False, so each member
                ' yields at most one attribute.
                Dim vat As Object() = fid.GetCustomAttributes(GetType(EXElementTypeAttribute), False)

                For Each obj As Object In vat
                    If TypeOf obj Is EXElementTypeAttribute Then
                        Dim att As EXElementTypeAttribute = CType(obj, EXElementTypeAttribute)

                        Dim gnt As New GuidData
                        gnt.Id = etv
                        gnt.RelativeId = att.RelativeId
                        gnt.type = att.Value
                        _AllName.Add(etv, gnt)
                    End If
                Next
            Next
        End If
        Return _AllName
    End Function




    Public Shared Function GetXElementType(ByVal id As EXElementGuid) As Type
        Dim lst As Dictionary(Of EXElementGuid, GuidData) = GetAllData()
        Dim gnt As GuidData = Nothing
        If lst.TryGetValue(id, gnt) Then
            Return gnt.type
        End If

        Return Nothing
    End Function

    Public Shared Function GetXElementRelativeId(ByVal id As EXElementGuid) As EXElementGuid
        Dim lst As Dictionary(Of EXElementGuid, GuidData) = GetAllData()
        Dim gnt As GuidData = Nothing
        If lst.TryGetValue(id, gnt) Then
            Return gnt.RelativeId
        End If

        ' Nothing for an enum return type is its zero value, so an unregistered id gives the same
        ' result as a member whose relative id is zero.
        Return Nothing
    End Function
End Class


<AttributeUsage(AttributeTargets.All)>
Friend Class EXElementTypeAttribute
    Inherits Attribute
    Private _type As Type
    Private _relativeId As EXElementGuid

    Public Sub New(Value As Type, relativeId As EXElementGuid)
        _type = Value
        _relativeId = relativeId
    End Sub

    Public ReadOnly Property Value() As Type
        Get
            Return _type
        End Get
    End Property

    Public ReadOnly Property RelativeId As EXElementGuid
        Get
            Return _relativeId
        End Get
    End Property
End Class
