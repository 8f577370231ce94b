' Implements an abstract symbol element whose data is kept in a hidden custom entity (mCus) in the
' MxDraw drawing and read and written through keyed Get/Set calls. Init takes that entity from a
' property of the current space, puts it on a fixed layer, hides it and assigns a GUID, while
' SetBlockRec binds an entity that already exists; one of them must run before any property is
' used. Setting Name validates the value, stores it and calls Commit, which stores the full name
' from GetFullName and then calls Refresh on the linked instances. Instances are found by XData
' that holds this element's handle. The point subclass stores a closed outline as numbered
' vertices and bulges, and the curve subclass reads a stored width.
Imports RenraRio.XDbBase
Imports RenraRio.XDbInstance
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath.GeometryMath
Imports BelneVia.RegexClass
Imports System.ComponentModel

Namespace XDbSymble
    Partial Public MustInherit Class XSymble
        Inherits XElementBase
        ''' <summary>
        ''' 过滤恢复默认数据使用
        ''' </summary>
        Public MustOverride Sub RecoverDefult()

        ''' <summary>
        ''' 获取完整名字
        ''' </summary>
        Protected MustOverride Function GetFullName() As String
#Region "OK"
        ''' <summary>
        ''' The Revit category is returned as the StructureType value with no further mapping.
        ''' </summary>
        Public Overrides Function GetRevitCategory() As String
            Return StructureType
        End Function
        ''' <summary>
        ''' 初始化
        ''' </summary>
        Protected Overridable Sub Init(ByVal cadObj As AxMxDrawXLib.AxMxDrawX)
            Me.mCadObj = cadObj
            Dim bt As MxDrawXLib.MxDrawBlockTableRecord = CType(cadObj.GetDatabase(), MxDrawXLib.MxDrawDatabase).CurrentSpace()
            ' The current space's property under xCusKey yields a resbuf; its first object becomes
            ' the backing entity, and the resbuf is emptied only after that object is taken.
            Dim resbuf As MxDrawXLib.MxDrawResbuf = bt.GetProp(DxConst.xCusKey)
            Me.mCus = resbuf.AtObject(0)
            Me.mCus.Layer = DxConst.xCusLay
            resbuf.RemoveAll()
            Me.mCus.Visible = False
            SetGuid()
        End Sub
        ''' <summary>
        ''' 设置数据库
        ''' </summary>
        ''' <param name="pCus"></param>
        Friend Sub SetBlockRec(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal pCus As MxDrawXLib.MxDrawCustomEntity)
            ' Binds an existing custom entity without the layer, visibility and GUID setup that
            ' Init performs.
            Me.mCus = pCus
            Me.mCadObj = cadObj
        End Sub
        ''' <summary>
        ''' 获取数据库
        ''' </summary>
        ''' <returns></returns>
        Friend Function GetCadObj() As AxMxDrawXLib.AxMxDrawX
            Return Me.mCadObj
        End Function
        ''' <summary>
        ''' 获取楼层号
        ''' </summary>
        ''' <returns></returns>
        <Browsable(False)>
        Public Overrides ReadOnly Property FloorId As Integer
            Get
                ' The floor number is stored as a long under ZIndex.
                Return Me.mCus.GetLong(DxConst.ZIndex)
            End Get
        End Property
        ''' <summary>
        ''' 向图元中添加XData
        ''' </summary>
        Public Sub SetXData(ByVal name As String, ByVal v As String)
            ' Values live at index 0 of the named XData entry, the same index GetXDataString
            ' reads.
            Me.mCus.SetxDataString(name, 0, v)
        End Sub
        ''' <summary>
        ''' 获取XData
        ''' </summary>
        Public Function GetXDataString(ByVal name As String) As String
            Return Me.mCus.GetxDataString2(name, 0)
        End Function
        ''' <summary>
        ''' 获取实例图层
        ''' </summary>
        Friend Function GetInstanceLayer() As String
            ' Plain concatenation with no separators: floor 3 and type "Wall" give xInstanceLay
            ' followed by "3Wall".
            Return DxConst.xInstanceLay & FloorId & ComponentType
        End Function
        ''' <summary>
        ''' 提交事物时触发函数
        ''' </summary>
        Protected Overridable Sub Commit()
            ' The full name is rebuilt from the subclass after each change and stored before
            ' Refresh touches the instances.
            Me.mCus.SetString(DxConst.FjMc, GetFullName())
            Call Refresh()
        End Sub

        <Browsable(False)>
        <DisplayName("构件名称")>
        <FenreNexCommon.Sort.PropertyOrderAttribute(1)>
        <Category("构件属性")>
        Public Overrides Property Name As String
            Get
                Return Me.mCus.GetString(DxConst.FjMcName)
            End Get
            Set(ByVal value As String)
                ' Checks run in order: blank input throws ErrName, then invalid characters throw,
                ' then an unchanged value returns early so Commit and Refresh are not run.
                If String.IsNullOrWhiteSpace(value) Then
                    Throw New Exception(DxConst.ErrName)
                End If
                If IsCantainsRvtUserlessChar(value) Then
                    Throw New Exception(DxConst.FjMc & "中含有无效字符。" & RvtUserFileNameErr)
                End If
                If Me.mCus.GetString(DxConst.FjMcName) = value Then
                    Return
                End If
                Me.mCus.SetString(DxConst.FjMcName, value)
                Commit()
            End Set
        End Property

        <Browsable(False)>
        Public NotOverridable Overrides ReadOnly Property FullName() As String
            Get
                ' Reads whatever Commit last stored under FjMc; nothing is recomputed here.
                Return Me.mCus.GetString(DxConst.FjMc)
            End Get
        End Property


        ''' <summary>
        ''' 构件类型
        ''' </summary>
        <DisplayName("构件类型")>
        <Category("构件属性")>
        <FenreNexCommon.Sort.PropertyOrderAttribute(2)>
        <Browsable(False)>
        Public Overrides ReadOnly Property ComponentType As String
            Get
                Return Me.mCus.GetString(DxConst.FjType)
            End Get
        End Property

        ''' <summary>
        ''' Revit构件ID
        ''' </summary>
        <DisplayName("RevitId")>
        <Browsable(False)>
        <Category("构件属性")>
        Public Property RevitID As Integer
            Get
                ' The Revit ID is stored as a long in the custom entity.
                Return Me.mCus.GetLong(DxConst.RevitId)
            End Get
            Set(ByVal value As Integer)
                Me.mCus.SetLong(DxConst.RevitId, value)
            End Set
        End Property
        ''' <summary>
        ''' 是否恢复默认设置过
        ''' </summary>
        <Browsable(False)>
        Public Property IsRecoNew As Boolean
            Get
                ' Any nonzero stored value reads as True; the setter stores CInt(True), which is
                ' -1 in VB, and 0 for False.
                Return Me.mCus.GetLong(DxConst.IsRecoFlag) <> 0
            End Get
            Set(ByVal value As Boolean)
                Me.mCus.SetLong(DxConst.IsRecoFlag, CInt(value))
            End Set
        End Property
#End Region
        ''' <summary>
        ''' 刷新显示
        ''' </summary>
        Public Overrides Sub Refresh(Optional ByVal isRefreshOther As Boolean = False)
            Dim ilst = GetInstances()
            ' Instances are looked up fresh on each call, so a Nothing result simply ends the
            ' refresh.
            If ilst Is Nothing Then Return
            Dim pt0 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
            For Each inst In ilst
                inst.AssertWriteEnabled()
            Next
        End Sub
#Region "MustOverride"
        ''' <summary>
        ''' 获取实例
        ''' </summary>
        ''' <returns></returns>
        Public Function GetInstances() As List(Of MxDrawXLib.MxDrawEntity)
            ' Matches entities whose XDataRec_XInst record equals this element's handle; the
            ' result can be Nothing, which callers check.
            Return GraphicFilter.GetEntityOfXData(XDataRec_XInst, GetHandle(), "", "")
        End Function

        ''' <summary>
        ''' 获取实例
        ''' </summary>
        ''' <returns></returns>
        Public Function GetInstances2() As List(Of XInstance)

            ' Unlike GetInstances, this returns an empty list when nothing matches, and it drops
            ' entities that CreateAttrBase cannot wrap.
            Dim ilst As List(Of MxDrawXLib.MxDrawEntity) = GraphicFilter.GetEntityOfXData(XDataRec_XInst, GetHandle(), "", "")
            Dim retL As List(Of XInstance) = New List(Of XInstance)
            If ilst Is Nothing Then Return retL
            For Each inst In ilst
                Dim xInst = XElementCreate.CreateAttrBase(mCadObj, inst)
                If xInst IsNot Nothing Then retL.Add(xInst)
            Next
            Return retL
        End Function



        ''' <summary>
        ''' The base symbol has no outline; XSymblePoint overrides this to rebuild one from stored
        ''' vertices.
        ''' </summary>
        Public Overrides Function GetGeometry() As MxDrawXLib.MxDrawPolyline
            Return Nothing
        End Function

#End Region

    End Class

    Public MustInherit Class XSymblePoint
        Inherits XSymble


        ''' <summary>
        ''' 添加记录用记但不修改实体
        ''' </summary>
        Protected Sub AddRecordProfileHatch(ByVal inPl As MxDrawXLib.MxDrawPolyline)
            ' The clone keeps the caller's polyline unmoved; the copy is shifted from its
            ' bounding-box centre to a newly constructed point before being recorded.
            Dim pl As MxDrawXLib.MxDrawPolyline = CType(inPl.Clone, MxDrawXLib.MxDrawPolyline)
            Dim bx As MxDrawXLib.MxDrawPoints = pl.GetBoundingBox2()
            Dim pt0 As MxDrawXLib.MxDrawPoint = GetCenterPoint(bx.Item(0), bx.Item(1))
            Dim pt1 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
            pl.Move(pt0, pt1)
            UpdataRecord(pl)
        End Sub

        ''' <summary>
        ''' 更新数据
        ''' </summary>
        Protected Sub UpdataRecord(ByVal inPl As MxDrawXLib.MxDrawPolyline)
            ' The count is stored first and keys are numbered from 1, so three vertices are
            ' written as Point1 to Point3 and BulgeNum1 to BulgeNum3.
            Me.mCus.SetLong(DxConst.NumVerts, inPl.NumVerts)
            For i As Integer = 0 To inPl.NumVerts - 1
                Dim k = i + 1
                Me.mCus.SetPoint(DxConst.Point & k, inPl.GetPointAt(i))
                Me.mCus.SetDouble(DxConst.BulgeNum & k, inPl.GetBulgeAt(i))
            Next
        End Sub

        ''' <summary>
        ''' 获取插入点
        ''' </summary>
        ''' <returns></returns>
        Public Function GetInsertPt() As MxDrawXLib.MxDrawPoint
            ' Returns a newly constructed point; no stored data is read.
            Return New MxDrawXLib.MxDrawPointClass()
        End Function



        Public Overrides Function GetGeometry() As MxDrawXLib.MxDrawPolyline
            Dim pl As MxDrawXLib.MxDrawPolyline = New MxDrawXLib.MxDrawPolylineClass
            ' Reads back keys 1 to NumVerts as UpdataRecord wrote them; a count of 0 gives an
            ' empty polyline, which is still marked closed.
            Dim cou As Integer = mCus.GetLong(DxConst.NumVerts)
            For i As Integer = 1 To cou
                Dim pt As MxDrawXLib.MxDrawPoint = Me.mCus.GetPoint(DxConst.Point & i)
                ' Passing -1 for both widths follows the same call pattern for every vertex; only
                ' the point and bulge come from stored data.
                pl.AddVertexAt(pt, Me.mCus.GetDouble(DxConst.BulgeNum & i), -1, -1)
            Next
            pl.IsClosedStatus = True
            Return pl
        End Function
    End Class

    Public MustInherit Class XSymbleCurve
        Inherits XSymble


        ''' <summary>
        ''' 获取宽线
        ''' </summary>
        ''' <returns></returns>
        Public Function GetWidth() As Integer
            ' The width is read as a long under WidthGeo.
            Return Me.mCus.GetLong(DxConst.WidthGeo)
        End Function
    End Class
End Namespace
