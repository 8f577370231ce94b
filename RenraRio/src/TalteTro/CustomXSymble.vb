' Wraps a custom-entity definition record found from an instance, and reads its geometry and
' layout values from the definition's stored fields. Display options and transparency are read
' from system database settings keyed by the component type. Create resolves the definition
' through the block name stored on the instance and binds it with SetBlockRec, and the other
' members read values from that record. The raft-thickness and offset getters let the instance's
' own value win and fall back to the definition's value when the instance holds zero.
Imports BelneVia.Sort
Imports RenraRio.System.Database
Imports MxDrawXLib
Imports NetExtension.String

Namespace TalteTro
Friend Class CustomXSymble
    Inherits XDbSymble.XSymble

    Sub New()

    End Sub


    ''' <summary>
    ''' Returns Nothing when the instance has no block name or the name does not resolve to an
    ''' object in the drawing. The name is used as a handle.
    ''' </summary>
    Public Shared Function Create(cadObj As AxMxDrawXLib.AxMxDrawX, pCustomEntity As MxDrawCustomEntity) As CustomXSymble
        Dim pSym As CustomXSymble = New CustomXSymble
        Dim blockname As String = XComponentParam.GetBlockName(pCustomEntity)
        If String.IsNullOrEmpty(blockname) Then Return Nothing
        Dim ptemp As Object = cadObj.HandleToObject(blockname)
        If ptemp Is Nothing Then Return Nothing
        Dim pDf As MxDrawCustomEntity = ptemp
        pSym.SetBlockRec(cadObj, pDf)
        Return pSym

    End Function

    ''' <summary>
    ''' Width and Height are stored as longs, so any fractional part is lost before widening to
    ''' Double.
    ''' </summary>
    Public ReadOnly Property Width As Double
        Get
            Return mCus.GetLong(ACusto_Width)
        End Get
    End Property
    Public ReadOnly Property Height As Double
        Get
            Return mCus.GetLong(ACusto_Height)
        End Get
    End Property
    '构件唯一标识
    Public ReadOnly Property ElementGuid As EXElementGuid
        Get
            Return CType(mCus.GetLong(ACusto_ElementGuid), EXElementGuid)
        End Get
    End Property
    Public ReadOnly Property Transparency As Integer
        Get
            ' When no colour item exists for the component type, a default transparency of 150 is
            ' used.
            Dim cls As DB.GjColorItem = m_DbM.SystemDb.GjColor.GetGjColorItemByType(ComponentType)
            If cls Is Nothing Then Return 150
            Return CInt(cls.GetTransparency())
        End Get
    End Property
    Public ReadOnly Property DiplayFullName As Boolean
        Get
            Return m_DbM.SystemDb.ComponentType.GetIsDisplayFullName(ComponentType)
        End Get
    End Property
    Public ReadOnly Property DiplayName As Boolean
        Get
            Return m_DbM.SystemDb.ComponentType.GetIsDisplayName(ComponentType)
        End Get
    End Property
    Public ReadOnly Property DiplaySize As Boolean
        Get
            Return m_DbM.SystemDb.ComponentType.GetIsDisplaySize(ComponentType)
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentTypeOutSide As String
        Get
            Return ""
        End Get
    End Property
    Public Function GetBlockPt() As MxDrawPoint
        Return New MxDrawPoint
    End Function
    ''' <summary>
    ''' Both flags on gives FullName, name only gives Name, and size only gives FullName with Name
    ''' removed. Both flags off gives an empty string.
    ''' </summary>
    Public Function GetDisplayName() As String
        Dim strTemp = ""
        If Me.DiplayName AndAlso Me.DiplaySize Then
            strTemp = Me.FullName
        ElseIf Me.DiplayName AndAlso Me.DiplaySize = False Then
            strTemp = Me.Name
        ElseIf Me.DiplayName = False AndAlso Me.DiplaySize Then
            strTemp = Me.FullName.Replace(Me.Name, "")
        End If
        Return strTemp
    End Function
    '获取图元
    Public Overrides Function GetGeometry() As MxDrawPolyline
        ' Points are keyed by prefix plus a 1-based index. A missing point is skipped together
        ' with its bulge, and the result is always flagged closed.
        Dim pl As MxDrawPolyline = New MxDrawPolyline
        Dim nCount As Integer = mCus.GetLong(ACusto_PointCount)
        For i As Integer = 1 To nCount
            Dim pt = mCus.GetPoint(ACusto_Point & i)
            If pt Is Nothing Then Continue For
            pl.AddVertexAt(pt, mCus.GetDouble(ACusto_bulge & i))
        Next
        pl.IsClosedStatus = True
        Return pl
    End Function
    Public Function GetRaftTopLevel(ByVal pInsCus As MxDrawCustomEntity) As Double
        Dim d As Double
        d = pInsCus.GetDouble(ACusto_RaftThickness)
        ' A zero on the instance counts as unset, so an instance cannot override the definition to
        ' exactly zero.
        If d = 0 Then d = mCus.GetDouble(ACusto_RaftThickness)
        Return d
    End Function
    Public Function GetOffset(ByVal pInsCus As MxDrawCustomEntity) As Double
        Dim d As Double
        d = pInsCus.GetDouble(ACusto_Offset)
        ' Uses the same zero fallback as GetRaftTopLevel.
        If d = 0 Then d = mCus.GetDouble(ACusto_Offset)
        Return d
    End Function
#Region "重写XSymble方法"

    Public Overrides Sub RecoverDefult()
        Throw New NotImplementedException()
    End Sub

    Protected Overrides Sub Commit()
        Throw New NotImplementedException()
    End Sub

    Protected Overrides Function GetFullName() As String
        Throw New NotImplementedException()
    End Function

    Public Overrides Function GetGuid() As Integer
        Return -1
    End Function

#End Region
End Class
End Namespace
