' Defines an abstract column symbol that keeps its structure type, strength grade, top and bottom
' levels and rebar link in the mCus and XData stores. A missing grade or level is read from the
' floor's defaults each time, and that default is not written back. Column rebar comes from one of
' two sources: a linked rebar entity found by handle, or a JSON copy kept in XData. The JSON copy
' takes precedence when present. Assigning rebar writes JSON and clears the handle, so later reads
' depend only on XData.
Imports System.ComponentModel
Imports BelneVia
Imports BelneVia.Sort
Imports RenraRio.TypeConverterEx
Imports RenraRio.XDbElement

Namespace XDbSymble
Public MustInherit Class XSymbleColunm
    Inherits XSymblePoint

    ''' <summary>
    ''' This is the cached rebar object. It is created in the constructor, so the getter returns a
    ''' non-Nothing object even when neither source has data.
    ''' </summary>
    Private _ColumnRebar As DB.ColumnRebar
    Protected Sub New()
        MyBase.New()
        _ColumnRebar = New DB.ColumnRebar
    End Sub

    <Browsable(False)>
    Overrides ReadOnly Property ComponentTypeOutSide As String
        Get
            Return STRUCTURE_COLUMN
        End Get
    End Property
    ''' <summary>
    ''' 构造柱 and 暗柱 both map to STRUCTURE_COLUMN. Any other type, such as 框架柱, is returned as its own
    ''' category string.
    ''' </summary>
    Public Overrides Function GetRevitCategory() As String
        Select Case StructureType
            Case 构造柱
                Return STRUCTURE_COLUMN
            Case 暗柱
                Return STRUCTURE_COLUMN
            Case Else
                Return StructureType
        End Select
    End Function
    <Category("构件属性")>
    <Browsable(True)>
    <TypeConverter(GetType(ConcreteStrengthGradeConverter))>
    <PropertyOrder(13)>
    <DisplayName("强度")>
    Public Overrides Property ConcreteStrengthGrade As String
        Get
            Dim olds As String = mCus.GetString("ConcreteStrengthGrade")
            ' A blank stored grade falls back to the floor level's PoleLevel. If the floor has no
            ' level, the blank or Nothing value is returned as stored.
            If String.IsNullOrWhiteSpace(olds) Then
                Dim levelId As FloorLevel = m_DbM.FloorManager.GetFloorLevelByFloorId(Me.FloorId)
                If levelId IsNot Nothing Then
                    olds = levelId.PoleLevel
                End If
            End If
            Return olds
        End Get
        Set(ByVal value As String)
            mCus.SetString("ConcreteStrengthGrade", value)
        End Set
    End Property
    <Browsable(True)>
    <DisplayName("结构类别")>
    <PropertyOrder(12)>
    <TypeConverter(GetType(ComboListConverter))>
    <ComboList(New String() {"框架柱", "构造柱", "暗柱", "端柱"})>
    <Category("构件属性")>
    Public Overrides Property StructureType As String
        Get
            Return mCus.GetString("StructureType")
        End Get
        Set(ByVal value As String)
            mCus.SetString("StructureType", value)
        End Set
    End Property
    ''' <summary>
    ''' Calls the base Init first, then records the floor and marks the component as a column.
    ''' </summary>
    Protected Overloads Sub Init(pRec As AxMxDrawXLib.AxMxDrawX, floor As Integer)
        MyBase.Init(pRec)
        mCus.SetLong("FloorId", floor)
        mCus.SetString("ComponentType", STRUCTURE_COLUMN)
    End Sub
    <PropertyOrder(28)>
    <Category("尺寸")>
    <DisplayName("顶标高(m)")>
    Public Property TopLevel As Double
        Get
            Dim Value As Double
            ' When no level is stored, a floor parameter object is built on every read and its
            ' default level is returned.
            If GetDouble("TopLevel", Value) = False Then
                '获取默认层的label设置
                Dim pParam As New XDbInstance.InsParamColumn(FloorId)
                Return pParam.TopLevel
            Else
                Return Value
            End If
        End Get
        Set(ByVal value As Double)
            ' The value is rounded to three decimals before storing, for example 3.14159 becomes
            ' 3.142.
            SetDouble("TopLevel", Math.Round(value, 3))
        End Set
    End Property
    <PropertyOrder(29)>
    <DisplayName("底标高(m)")>
    <Category("尺寸")>
    Public Property BottomLevel As Double
        Get
            Dim Value As Double
            If GetDouble("BottomLevel", Value) = False Then
                '获取默认层的label设置
                Dim pParam As New XDbInstance.InsParamColumn(FloorId)
                Return pParam.BottonLevel
            Else
                Return Value
            End If
        End Get
        Set(ByVal value As Double)
            SetDouble("BottomLevel", Math.Round(value, 3))
        End Set
    End Property
    <Browsable(False)>
    Public Property columnRebarHandle As String
        Get
            Return mCus.GetString("ColumnRebarHandle")
        End Get
        Set(ByVal value As String)
            mCus.SetString("ColumnRebarHandle", value)
        End Set
    End Property
    <Browsable(False)>
    Public Property ColumnRebar As DB.ColumnRebar
        Get
            ' If the handle resolves to an entity, the cached object takes that entity's
            ' encryption area and longitudinal and hoop rebar lists.
            If columnRebarHandle <> "" Then
                Dim aEnti = m_DbM.DrawingCadObj.HandleToObject(columnRebarHandle)
                If aEnti IsNot Nothing Then

                    Dim pInsColumnRebar As RenraRio.XDbInstance.XInstanceColumnRebar
                    pInsColumnRebar = RenraRio.XElementCreate.CreateXInstanceColumnRebar(aEnti)
                    _ColumnRebar.pRebarManage.EncryptionArea = pInsColumnRebar.mEncryptionArea
                    _ColumnRebar.pRebarManage.ListLongitudinalRebar = pInsColumnRebar.GetListLongitudinalRebar
                    _ColumnRebar.pRebarManage.ListHoopingRebar = pInsColumnRebar.GetListHoopingRebar
                End If
            End If
            Dim str = GetXDataString(KEY_COLUMN_rebar)
            ' Non-empty JSON in XData replaces the whole cached object, so it overrides anything
            ' just copied from the linked entity.
            If Not str Is Nothing AndAlso str <> "" Then
                _ColumnRebar = CType(BelneVia.CustomClass.JsonToObject(str, GetType(RenraRio.DB.ColumnRebar)), DB.ColumnRebar)
            End If
            Return _ColumnRebar
        End Get
        Set(ByVal value As DB.ColumnRebar)

            ' Assigning Nothing is ignored, and the existing rebar and handle stay as they are.
            If value Is Nothing Then Exit Property
            If columnRebarHandle <> "" Then
                Dim aEnti = m_DbM.DrawingCadObj.HandleToObject(columnRebarHandle)
                If aEnti IsNot Nothing Then

                    Dim pInsColumnRebar As RenraRio.XDbInstance.XInstanceColumnRebar
                    pInsColumnRebar = RenraRio.XElementCreate.CreateXInstanceColumnRebar(aEnti)
                    ' Removes this floor's entry from the linked rebar instance before the link is
                    ' dropped.
                    pInsColumnRebar.DeleteFloor(FloorId)
                End If
            End If
            _ColumnRebar = value
            Dim str = BelneVia.CustomClass.ObjectToJson(value)
            SetXData(KEY_COLUMN_rebar, str)
            ' Clearing the handle means later reads skip the entity lookup and use the stored JSON
            ' alone.
            columnRebarHandle = ""
        End Set
    End Property
    ''' <summary>
    ''' Both levels are written directly to mCus as 0, without going through the rounding setters.
    ''' </summary>
    Public Overrides Sub RecoverDefult()
        mCus.SetDouble("BottomLevel", 0)
        mCus.SetDouble("TopLevel", 0)
    End Sub
End Class
End Namespace
