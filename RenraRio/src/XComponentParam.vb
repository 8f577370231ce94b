Imports BelneVia
Imports MxBase
Imports NetExtension
Imports System.Drawing.Imaging
Imports MxDrawXLib

''' <summary>
''' Reads and writes the parameters that drawing components keep on MxDraw custom entities, and
''' builds their outlines as polylines. Each placed entity stores in xdata the handle of a symbol
''' entity, and type-level values such as name, kind and width are read from that symbol through the
''' handle. Per-instance geometry lives on the entity itself, under string keys with a 1-based index
''' appended (point, bulge and count keys) or under sixteen matrix keys. Paired setters and getters
''' must build those keys the same way: SetFaceComponentProfile with GetBoardProfile,
''' SetCurveComponentLocationPoints with GetCurveComponentAng, SetMatrixInEntity with
''' GetMatrixByEntity, and the opening-list methods. Outline requests enter at GetComponentProfle,
''' which picks a per-kind builder from the entity Guid, and several methods rely on the shared
''' m_DbM for floors and the component drawing control.
''' </summary>
Public Class XComponentParam

    ''' <summary> The component type of slabs, under which their instances are layered. </summary>
    Public Const CPT_CLASS_LAYER As String = ComponentNameType.BoardType
    ''' <summary> The structure kind of a slab symbol (its component type "BSLJ"). </summary>
    Public Const STRUCT_TYPE_LAYER As String = "板受力筋"

    ''' <summary> The xdata name under which an entity keeps its symbol's handle (as SetBlockName writes it). </summary>
    Public Shared ReadOnly Property CPT_ID As String
        Get
            Return btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(404)
        End Get
    End Property

    ''' <summary>
    ''' One labelled group of distinct strings. pType holds the label and listStr holds the values.
    ''' </summary>
    Public Class StringType
        Public listStr As List(Of String)
        Public pType As String
        Public Sub New()
            listStr = New List(Of String)()
        End Sub
    End Class


    ''' <summary>
    ''' 获取某一类型类型构件所在图纸中所有的类型以及内容
    ''' </summary>
    ''' <param name="pType"></param>
    ''' <returns></returns>

    Public Shared Function GetListStringType(pType As String) As List(Of StringType)
        Dim strType As String = ""
        Dim types As New List(Of XDbSymble.XSymble)()
        ' Symbols of all five component types handled below are gathered for every floor in
        ' m_DbM.FloorManager, whatever pType asks for. Each branch then filters this one list by
        ' ComponentType.
        For Each flr In m_DbM.FloorManager.FloorList
            types.AddRange(m_DbM.MxDraw.GetXSymbleOfType(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(1176), flr.FloorId))
            types.AddRange(m_DbM.MxDraw.GetXSymbleOfType(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(1186), flr.FloorId))
            types.AddRange(m_DbM.MxDraw.GetXSymbleOfType(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(1164), flr.FloorId))
            types.AddRange(m_DbM.MxDraw.GetXSymbleOfType(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(998), flr.FloorId))
            types.AddRange(m_DbM.MxDraw.GetXSymbleOfType(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(3088), flr.FloorId))
        Next
        Dim listS = New List(Of StringType)()
        ' Each recognised pType yields its own labelled groups, with values kept in first-seen
        ' order and de-duplicated through List.Contains. So bjBz values "A", "B", "A" met across
        ' floors give listStr {"A", "B"}.
        If pType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(1176) Then
            Dim strate As New StringType()
            strate.pType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5296)
            For Each m In types
                If m.ComponentType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(1176) Then
                    ' The cast needs every symbol reported with this ComponentType to be an
                    ' XSymbleBoardMj, otherwise CType throws; the other branches rely on their
                    ' classes in the same way.
                    Dim mj = CType(m, XDbSymble.XSymbleBoardMj)
                    If strate.listStr.Contains(mj.bjBz) Then Continue For
                    strate.listStr.Add(mj.bjBz)
                End If
            Next
            listS.Add(strate)
        ElseIf pType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(1186) Then
            Dim strate As New StringType()
            strate.pType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5308)
            For Each m In types
                If m.ComponentType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(1186) Then
                    Dim dj = CType(m, XDbSymble.XSymbleBoardDj)
                    If strate.listStr.Contains(dj.bjBz) Then Continue For
                    strate.listStr.Add(dj.bjBz)
                End If
            Next
            listS.Add(strate)
        ElseIf pType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(1164) Then
            Dim strate As New StringType()
            strate.pType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5320)
            For Each m In types
                If m.ComponentType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(1164) Then
                    Dim kbm = CType(m, XDbSymble.XSymbleBoardKbmj)
                    If strate.listStr.Contains(kbm.bjBz) Then Continue For
                    strate.listStr.Add(kbm.bjBz)
                End If
            Next
            listS.Add(strate)
        ElseIf pType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(998) Then
            Dim strate As New StringType()
            strate.pType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5336)
            For Each m In types
                If m.ComponentType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(998) Then
                    Dim fj = CType(m, XDbSymble.XSymbleBoardFj)
                    If strate.listStr.Contains(fj.bjBz) Then Continue For
                    strate.listStr.Add(fj.bjBz)
                End If
            Next
            listS.Add(strate)
        ElseIf pType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(3088) Then
            ' This type yields four groups: full names, thicknesses, and the labels of two other
            ' slab types. Thicknesses are de-duplicated by their string form.
            Dim strate As New StringType()
            Dim strate1 As New StringType()
            strate.pType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5348)
            strate1.pType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5360)
            Dim strate2 As New StringType()
            Dim strate3 As New StringType()
            strate2.pType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5296)
            strate3.pType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5308)
            For Each m In types
                ' In this single pass, symbols of this type fill both the full-name and thickness
                ' groups. Symbols of the types from the first two branches fill strate2 and
                ' strate3, and those of the third and fourth branches are skipped.
                If m.ComponentType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(3088) Then
                    Dim fs = CType(m, XDbSymble.XSymbleBoard)
                    If Not strate.listStr.Contains(fs.FullName) Then
                        strate.listStr.Add(fs.FullName)
                    End If
                    If Not strate1.listStr.Contains(CStr(fs.Thick)) Then
                        strate1.listStr.Add(CStr(fs.Thick))
                    End If
                ElseIf m.ComponentType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(1176) Then
                    Dim mj = CType(m, XDbSymble.XSymbleBoardMj)
                    If Not strate2.listStr.Contains(mj.bjBz) Then
                        strate2.listStr.Add(mj.bjBz)
                    End If

                ElseIf m.ComponentType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(1186) Then
                    Dim dj = CType(m, XDbSymble.XSymbleBoardDj)
                    If Not strate3.listStr.Contains(dj.bjBz) Then
                        strate3.listStr.Add(dj.bjBz)
                    End If
                End If
            Next
            ' The order here is fixed, so in this case the list always has exactly four entries,
            ' empty groups included.
            listS.Add(strate)
            listS.Add(strate1)
            listS.Add(strate2)
            listS.Add(strate3)
        ElseIf pType = "" Then
            Dim str1 As New StringType()
            str1.pType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5296)
            Dim str2 As New StringType()
            str2.pType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5308)
            Dim str3 As New StringType()
            str3.pType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5320)
            Dim str4 As New StringType()
            str4.pType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5336)
            Dim str5 As New StringType()
            str5.pType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5348)
            For Each m In types
                If m.ComponentType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(1176) Then
                    Dim smj = CType(m, XDbSymble.XSymbleBoardMj)
                    If str1.listStr.Contains(smj.bjBz) Then Continue For
                    str1.listStr.Add(smj.bjBz)
                ElseIf m.ComponentType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(1186) Then
                    Dim smj = CType(m, XDbSymble.XSymbleBoardDj)
                    If str2.listStr.Contains(smj.bjBz) Then Continue For
                    str2.listStr.Add(smj.bjBz)
                ElseIf m.ComponentType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(1164) Then
                    Dim smj = CType(m, XDbSymble.XSymbleBoardKbmj)
                    If Not str3.listStr.Contains(smj.bjBz) Then
                        str3.listStr.Add(smj.bjBz)
                    End If

                ElseIf m.ComponentType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(998) Then
                    Dim smj = CType(m, XDbSymble.XSymbleBoardFj)
                    If Not str4.listStr.Contains(smj.bjBz) Then
                        str4.listStr.Add(smj.bjBz)
                    End If
                ElseIf m.ComponentType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(3088) Then
                    Dim smj = CType(m, XDbSymble.XSymbleBoard)
                    If str5.listStr.Contains(smj.FullName) Then Continue For
                    str5.listStr.Add(smj.FullName)
                End If
            Next
            listS.Add(str1)
            listS.Add(str2)
            listS.Add(str3)
            listS.Add(str4)
            listS.Add(str5)
        End If
        ' A pType that matches none of the branches returns an empty list, not Nothing.
        Return listS
    End Function

    Public Sub New()

    End Sub

    '' <summary>
    '' 设置块名手柄标记
    '' </summary>
    '' <param name="cus">MxDrawCustomEntity类型</param>
    '' <param name="handle"></param>

    Public Shared Sub SetBlockName(cus As Object, handle As String)
        ' A Nothing or non-custom argument is ignored without error. The handle is written as
        ' xdata under the same key that CPT_ID returns and that GetBlockName reads.
        Dim mcus = TryCast(cus, MxDrawXLib.MxDrawCustomEntity)
        If mcus Is Nothing Then Return
        mcus.SetxDataString(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(404), 0, handle)
    End Sub

    '' <summary>
    ''获取块名 
    '' </summary>
    '' <param name="cadObj">CAD对象</param>
    '' <param name="pEntId">对象id 必须为自定义实体 </param>
    Public Shared Function GetBlockName(cadObj As AxMxDrawXLib.AxMxDrawX, pEntId As Long) As String
        ' Returns Nothing when the id does not resolve to a custom entity.
        Dim Cadcus = TryCast(cadObj.ObjectIdToObject(pEntId), MxDrawXLib.MxDrawCustomEntity)
        If Cadcus Is Nothing Then Return Nothing
        Return GetBlockName(Cadcus)
    End Function

    '' <summary>
    ''获取块名
    '' </summary>
    '' <param name="pCus">自定义实体</param>
    Public Shared Function GetBlockName(pCus As MxDrawXLib.MxDrawCustomEntity) As String
        ' pCus is not checked for Nothing here; the other overload only calls this after its
        ' TryCast has succeeded.
        Dim name = pCus.GetxDataString2(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(404), 0)
        Return name
    End Function


    '获取构件种类如木构件砖墙柱梁板,等  
    Public Shared Function GetComponentType(cadObj As AxMxDrawXLib.AxMxDrawX, instanceId As Long) As String
        ' Uses two lookups: the instance's xdata gives the symbol handle, and the symbol entity
        ' holds the type-level string. The result is Nothing when that handle does not resolve to
        ' a custom entity. GetComponentFullName and GetComponentName follow the same path with
        ' different keys.
        Dim blockId = GetBlockName(cadObj, instanceId) '获取块手柄
        Dim tCus = TryCast(cadObj.HandleToObject(blockId), MxDrawXLib.MxDrawCustomEntity)
        If tCus Is Nothing Then Return Nothing
        Return tCus.GetString(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5368))
    End Function

    ' 获取构件的全称  
    Public Shared Function GetComponentFullName(cadObj As AxMxDrawXLib.AxMxDrawX, instanceId As Long) As String
        Dim blockId = GetBlockName(cadObj, instanceId) '获取块手柄
        Dim tCus = TryCast(cadObj.HandleToObject(blockId), MxDrawXLib.MxDrawCustomEntity)
        If tCus Is Nothing Then Return Nothing
        Return tCus.GetString(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5406))
    End Function

    ''' <summary>
    ''' Uses the same two-step lookup as GetComponentType. IsDefaultName treats a Nothing or empty
    ''' result from here as an error.
    ''' </summary>
    Public Shared Function GetComponentName(cadObj As AxMxDrawXLib.AxMxDrawX, instanceId As Long) As String
        Dim blockId = GetBlockName(cadObj, instanceId) '获取块手柄
        Dim tCus = TryCast(cadObj.HandleToObject(blockId), MxDrawXLib.MxDrawCustomEntity)
        If tCus Is Nothing Then Return Nothing
        Return tCus.GetString(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5428))
    End Function

    ''' <summary>
    ''' 获取类型曲线构件宽度
    ''' </summary>
    ''' <param name="cadObj"></param>
    ''' <param name="lineCptId"></param>
    ''' <returns></returns>

    Public Shared Function GetCurveComponentWith(cadObj As AxMxDrawXLib.AxMxDrawX, lineCptId As Long) As Double
        ' The width belongs to the symbol, not the instance, so every instance sharing a symbol
        ' reports the same width. A missing symbol reaches the other overload as Nothing and
        ' yields 0.
        Dim blockHandle = GetBlockName(cadObj, lineCptId)
        Dim tycus = TryCast(cadObj.HandleToObject(blockHandle), MxDrawXLib.MxDrawCustomEntity)
        Return GetCurveComponentWith(tycus)
    End Function

    ''' <summary>
    ''' Nothing gives 0, which callers cannot tell apart from a stored width of 0. The width is read
    ''' as a long integer.
    ''' </summary>
    Public Shared Function GetCurveComponentWith(pTypecus As MxDrawXLib.MxDrawCustomEntity) As Double
        If pTypecus Is Nothing Then Return 0
        Return pTypecus.GetLong(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(0))
    End Function

    '' <summary>
    ''' 获取类型曲线构件角度
    ''' </summary>
    Public Shared Function GetCurveComponentAng(CadObj As AxMxDrawXLib.AxMxDrawX, lineEntId As Long) As Double
        ' Unlike the width, the angle is read from the instance itself, from the two point keys
        ' that SetCurveComponentLocationPoints writes. CType throws if the id is not a custom
        ' entity. A negative bulge swaps those points when they are written, so the angle follows
        ' the stored order, which can be the reverse of the order the caller passed.
        Dim tyCusObj As Object = CadObj.ObjectIdToObject(lineEntId)
        Dim tyCus = CType(tyCusObj, MxDrawXLib.MxDrawCustomEntity)
        Dim startPTY = tyCus.GetPoint(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(76))
        Dim desPty = tyCus.GetPoint(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(92))
        Return RaldaZa.MxBase.MxMath.GeometryMath.GetLineRadian(startPTY, desPty)
    End Function

    '' <summary>
    ''获取板钢筋的轮廓，一般为四边形
    '' </summary>
    '' <param name="cusEnt">自定义实体</param>
    Public Shared Function GetBoardRebarProfile(cusEnt As MxDrawXLib.MxDrawCustomEntity) As MxDrawXLib.MxDrawPolyline
        ' Always reads exactly vertices 1 to 4 and ignores any stored count, leaving the polyline
        ' open. It uses the same point and bulge keys as GetBoardProfile.
        Dim pline As MxDrawXLib.MxDrawPolyline = New MxDrawXLib.MxDrawPolylineClass()
        For i = 1 To 4
            pline.AddVertexAt(cusEnt.GetPoint(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(184) & i), cusEnt.GetDouble(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(198) & i), -1, -1)
        Next
        pline.IsClosedStatus = False
        Return pline
    End Function

    '' <summary>
    '' 获取板的轮廓线
    '' </summary>
    '' <param name="cusEnt"></param>
    '' <returns></returns>
    Public Shared Function GetBoardProfile(cusEnt As MxDrawXLib.MxDrawCustomEntity) As MxDrawXLib.MxDrawPolyline
        Dim pline As MxDrawXLib.MxDrawPolyline = New MxDrawXLib.MxDrawPolylineClass()
        ' The count key gives how many 1-based vertices follow, and each key is the prefix with
        ' the index appended, so vertex 3 is read from ol99ukmDA(184) & "3". This is the layout
        ' SetFaceComponentProfile writes, so a saved polyline comes back with the same vertices
        ' and bulges, now closed. A count of 0 gives an empty closed polyline.
        Dim num = cusEnt.GetLong(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(108))
        For i = 1 To num
            pline.AddVertexAt(cusEnt.GetPoint(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(184) & i), cusEnt.GetDouble(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(198) & i), -1, -1)
        Next
        pline.IsClosedStatus = True
        Return pline
    End Function
    ' 获取曲线类型构件轮廓

    Public Shared Function GetCurveComponentProfle(CadObj As AxMxDrawXLib.AxMxDrawX, cusEnt As MxDrawXLib.MxDrawCustomEntity) As MxDrawXLib.MxDrawPolyline
        ' The location line is offset by half the symbol width on each side, so a width of 240
        ' gives an outline reaching 120 either side of the line. Nothing is returned if the line
        ' cannot be read or offset.
        Dim mline As MxDrawXLib.MxDrawPolyline = GetCurveComponentLocation(cusEnt)
        If mline Is Nothing Then Return Nothing
        Dim [with] = GetCurveComponentWith(CadObj, cusEnt.ObjectID)
        Dim pline = GetOffsetProfile(mline, [with] / 2)
        If pline Is Nothing Then Return Nothing
        pline.IsClosedStatus = True
        Dim ang = GetCurveComponentAng(CadObj, cusEnt.ObjectID)
        ' The instance angle is attached as xdata to the returned outline, not to the entity.
        pline.SetxDataDouble(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5444), 0, ang)
        Return pline
    End Function

    ''' <summary>
    ''' Dispatches on the custom entity's Guid. A non-custom object or an unknown Guid returns
    ''' Nothing. Two of the Guids return the open location line rather than a closed outline.
    ''' </summary>
    Public Shared Function GetComponentProfle(CadObj As AxMxDrawXLib.AxMxDrawX, cptEnt As Object) As MxDrawXLib.MxDrawPolyline
        Dim pline As MxDrawXLib.MxDrawPolyline = Nothing
        If TypeOf cptEnt Is MxDrawXLib.MxDrawCustomEntity Then
            Dim cptdcus = DirectCast(cptEnt, MxDrawXLib.MxDrawCustomEntity)
            Select Case cptdcus.Guid
                ' Two Guids, ol99ukmDA(3016) and ol99ukmDA(5458), share the curve-outline builder.
                ' Only ol99ukmDA(2710) goes through GetBoardProfile, and only ol99ukmDA(2654) goes
                ' through CustomBeam.
                Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(2672)
                    Return GetWindowProfle(CadObj, cptdcus)
                Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(3016)
                    Return GetCurveComponentProfle(CadObj, cptdcus)
                Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(2654)
                    Return GetBeamProfle(CadObj, cptdcus)
                Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(2978)
                    Return GetProfileByPointComponet(CadObj, cptdcus)
                Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5458)
                    Return GetCurveComponentProfle(CadObj, cptdcus)
                Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(2710)
                    Return GetBoardProfile(cptdcus)
                Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5484)
                    Return GetCurveComponentLocation(DirectCast(cptEnt, MxDrawXLib.MxDrawCustomEntity))
                Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(2596)
                    Return GetCurveComponentLocation(DirectCast(cptEnt, MxDrawXLib.MxDrawCustomEntity))
            End Select
        End If
        Return Nothing
    End Function

    '' <summary>
    ''获取梁的轮廓
    '' </summary>
    '' <param name="mCadObj">Cad对象</param>
    '' <param name="cusEntity">自定义实体</param>
    Public Shared Function GetBeamProfle(mCadObj As AxMxDrawXLib.AxMxDrawX, cusEntity As MxDrawXLib.MxDrawCustomEntity) As MxDrawXLib.MxDrawPolyline
        ' The outline is computed by CustomBeam from the passed control, while
        ' GetCurveComponentLocation builds its CustomBeam from m_DbM.CptCadObj.
        Dim tmpBeam As New TalteTro.CustomBeam(mCadObj, cusEntity)
        Dim pline As MxDrawXLib.MxDrawPolyline = tmpBeam.GetProfile()
        ' An empty profile is reported as Nothing rather than as a polyline with no vertices.
        If pline.NumVerts = 0 Then Return Nothing
        Return pline
    End Function

    '' <summary>
    ''获取门,窗类型的轮廓线，默认不加坐标
    '' </summary>
    '' <param name="mCadObj">自定义实体</param>
    '' <param name="cusEntity">自定义实体</param>
    Public Shared Function GetWindowProfle(mCadObj As AxMxDrawXLib.AxMxDrawX, cusEntity As MxDrawXLib.MxDrawCustomEntity) As MxDrawXLib.MxDrawPolyline
        ' The opening's centre comes from its own point key. Its direction and host width come
        ' from the host found through the host-handle xdata, the same key
        ' GetDoorWindowHoleHostHandle reads. Its length comes from its own symbol. A missing host
        ' returns Nothing.
        Dim pt = cusEntity.GetPoint(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(326))
        Dim hostObj As Object = mCadObj.HandleToObject(cusEntity.GetxDataString2(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(376), 0))
        If hostObj Is Nothing Then Return Nothing
        Dim hostId = CType(hostObj, MxDrawXLib.MxDrawEntity).ObjectID
        Dim ang = GetCurveComponentAng(mCadObj, hostId)
        Dim width = GetCurveComponentWith(mCadObj, hostId)
        ' 实际长度
        Dim myCptWidth As Double = GetXSymbleProAsInt(mCadObj, GetBlockName(cusEntity), btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(0))
        ' GetPedalLine builds a segment through pt from the host angle plus a quarter turn, with
        ' half the opening length on each side. GetLineBoundPoints then widens it by half the host
        ' width on each side, and those points form the closed outline.
        Dim pts = RaldaZa.MxBase.MxMath.GeometryMath.GetPedalLine(pt, RaldaZa.MxBase.MxMath.GeometryMath.AddRadian(ang, Math.PI / 2), myCptWidth / 2, myCptWidth / 2)
        Dim pts1 = RaldaZa.MxBase.MxMath.GeometryMath.GetLineBoundPoints(pts(0), pts(1), width / 2, width / 2)
        Return RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(pts1, True)
    End Function

    '' <summary>
    ''将线按照一定的宽度进行偏移
    '' </summary>
    '' <param name="pLine">目标线</param>
    '' <param name="width">偏移的宽度</param>
    Public Shared Function GetOffsetProfile(pLine As MxDrawXLib.MxDrawPolyline, width As Double) As MxDrawXLib.MxDrawPolyline
        ' Lines shorter than 1 unit are rejected, as is a zero tangent at the start, because the
        ' side vector below is made by normalising that tangent.
        If pLine.GetLength2() < 1 Then Return Nothing
        '获取第一段的切向量
        Dim pFirstDeriv As MxDrawXLib.MxDrawVector3d = Nothing
        If Not pLine.GetFirstDeriv(pLine.GetStartParam(), pFirstDeriv) Then
            Return Nothing
        End If
        If pFirstDeriv.IsZeroLength() Then
            Return Nothing
        End If
        '获取垂直向量
        pFirstDeriv.RotateBy(Math.PI / 2, Nothing)
        pFirstDeriv.Normalize()
        pFirstDeriv.Mult(width)
        ' For a line from (0,0) to (1000,0) with width 120, the tangent (1000,0) turns to
        ' (0,1000), normalises to (0,1) and scales to (0,120). So pt becomes (0,120) and pt2
        ' becomes (0,-120).
        Dim pt As MxDrawXLib.MxDrawPoint = pLine.GetPointAt(0)
        Dim pt2 As MxDrawXLib.MxDrawPoint = pLine.GetPointAt(0)

        ' pt and pt2 are the side points for the two OffsetCurves2 calls. The result only wraps
        ' the line when these two offsets come out on opposite sides of it.
        pt.x = pt.x + pFirstDeriv.x
        pt.y = pt.y + pFirstDeriv.y
        pt2.x = pt2.x - pFirstDeriv.x
        pt2.y = pt2.y - pFirstDeriv.y

        '构成一个闭合轮廓
        Dim pResbuf = pLine.OffsetCurves2(width, pt)
        ' AtObject(0) takes only the first curve of each offset result, and only its vertices 0
        ' and 1 are used below. The outline therefore fits a two-vertex location line, and further
        ' vertices of a longer line are not carried over.
        Dim profle1 As MxDrawXLib.MxDrawPolyline = CType(pResbuf.AtObject(0), MxDrawXLib.MxDrawPolyline)
        Dim pResbuf2 = pLine.OffsetCurves2(width, pt2)
        Dim profle2 As MxDrawXLib.MxDrawPolyline = CType(pResbuf2.AtObject(0), MxDrawXLib.MxDrawPolyline)
        Dim pNewPline As MxDrawXLib.MxDrawPolyline

        If profle1 Is Nothing OrElse profle2 Is Nothing Then
            Return Nothing
        Else
            pNewPline = New MxDrawXLib.MxDrawPolylineClass()
            ' Continuing the example, when each offset lies on the side of its point, the outline
            ' runs (0,120), (1000,120), (1000,-120), (0,-120).
            pNewPline.AddVertexAt(profle1.GetPointAt(0), profle1.GetBulgeAt(0), -1, -1)
            pNewPline.AddVertexAt(profle1.GetPointAt(1), profle1.GetBulgeAt(1), -1, -1)
            ' The second offset is walked backwards, from vertex 1 to vertex 0. Its bulge is
            ' negated because reversing an arc's direction flips the bulge sign. The closing
            ' vertex takes bulge 0, so the edge back to the first vertex is straight.
            pNewPline.AddVertexAt(profle2.GetPointAt(1), -profle2.GetBulgeAt(0), -1, -1)
            pNewPline.AddVertexAt(profle2.GetPointAt(0), 0, -1, -1)
            pNewPline.IsClosedStatus = True
            Return pNewPline

        End If

    End Function

    '' <summary>
    ''获取曲线构件的位置线的坐标点
    '' </summary>
    '' <param name="cxMLineEntity">自定义实体</param>
    Public Shared Function GetCurveComponentLocationPoints(cxMLineEntity As MxDrawXLib.MxDrawCustomEntity) As MxDrawXLib.MxDrawPoint()
        ' CreateAttrBase, called with m_DbM.CptCadObj, decides the path. With no instance, or with
        ' one that is not of the two beam types, every stored vertex is read by the count key. For
        ' those beam types only the first span's start and the last span's end are returned, so a
        ' beam of three spans gives two points. A stored count of 0 gives an empty array, since
        ' arr(-1) has no elements.
        Dim xins = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, CType(cxMLineEntity, MxDrawXLib.MxDrawEntity))
        If xins Is Nothing Then
            Dim num = cxMLineEntity.GetLong(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(108))
            Dim arr(num - 1) As MxDrawXLib.MxDrawPoint
            For i = 1 To num
                arr(i - 1) = cxMLineEntity.GetPoint(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(184) & i)
            Next
            Return arr
        End If
        If xins.ComponentType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(890) OrElse xins.ComponentType = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(908) Then
            Dim bm = CType(xins, RenraRio.XDbInstance.XInstanceBaseBeam)
            ' Requires SpanCount of at least 1, because SpanCount - 1 indexes the last span.
            Return New MxDrawXLib.MxDrawPoint() {bm.GetSpan(0).StartPt, bm.GetSpan(bm.SpanCount - 1).EndPt}
        End If
        Dim num2 = cxMLineEntity.GetLong(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(108))
        Dim arr2(num2 - 1) As MxDrawXLib.MxDrawPoint
        For i = 1 To num2
            arr2(i - 1) = cxMLineEntity.GetPoint(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(184) & i)
        Next
        Return arr2
    End Function

    '' <summary>
    ''设置曲线构件的坐标点
    '' </summary>
    '' <param name="cxMLineEntity">自定义构件</param>
    '' <param name="startPt">起点</param>
    '' <param name="endPt">终点</param>
    '' <param name="bulge">凸度</param>
    Public Shared Sub SetCurveComponentLocationPoints(cxMLineEntity As MxDrawXLib.MxDrawCustomEntity, startPt As MxDrawXLib.MxDrawPoint, endPt As MxDrawXLib.MxDrawPoint, Optional bulge As Double = 0)
        ' Points closer than 50 units throw before anything is written, so a failed call leaves
        ' the entity unchanged.
        If startPt.DistanceTo(endPt) < 50 Then
            Throw New Exception(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5516))
        End If
        Dim ptStart As MxDrawXLib.MxDrawPoint = startPt
        Dim ptEnd As MxDrawXLib.MxDrawPoint = endPt
        ' A negative bulge is stored as its positive value with the ends swapped; reversing an
        ' arc's direction flips the bulge sign, so the same arc is kept. For example, start A, end
        ' B and bulge -0.5 store B under the start key, A under the end key and 0.5 as the bulge.
        If bulge < 0 Then
            cxMLineEntity.SetPoint(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(92), ptStart)
            cxMLineEntity.SetPoint(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(76), ptEnd)
            cxMLineEntity.SetDouble(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(578), -bulge)
        Else
            cxMLineEntity.SetPoint(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(76), ptStart)
            cxMLineEntity.SetPoint(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(92), ptEnd)
            cxMLineEntity.SetDouble(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(578), bulge)
        End If
    End Sub

    '' <summary>
    ''设置曲线构件的轮廓，此类轮廓的起始点始终为基点
    '' </summary>
    '' <param name="cxMLineEntity">自定义实体</param>
    '' <param name="pl">多线</param>
    Public Shared Sub SetCurveComponentLocationPoints(cxMLineEntity As MxDrawXLib.MxDrawCustomEntity, pl As MxDrawXLib.MxDrawPolyline)
        ' Only the first vertex pair and the first bulge of pl are used. Any further vertices are
        ' dropped.
        SetCurveComponentLocationPoints(cxMLineEntity, pl.GetPointAt(0), pl.GetPointAt(1), pl.GetBulgeAt(0))
    End Sub

    '' <summary>
    '' 设置面类型的构件的轮廓
    '' </summary>
    '' <param name="cxMLineEntity">自定义实体</param>
    '' <param name="pl">多线</param>
    Public Shared Sub SetFaceComponentProfile(cxMLineEntity As MxDrawXLib.MxDrawCustomEntity, pl As MxDrawXLib.MxDrawPolyline)
        ' Writes the count first and then each vertex under 1-based keys, matching what
        ' GetBoardProfile and GetCurveComponentLocationPoints read. Only keys 1 to NumVerts are
        ' written.
        cxMLineEntity.SetLong(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(108), pl.NumVerts)
        For i = 1 To pl.NumVerts
            cxMLineEntity.SetPoint(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(184) & i, pl.GetPointAt(i - 1))
            cxMLineEntity.SetDouble(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(198) & i, pl.GetBulgeAt(i - 1))
        Next
    End Sub

    ''' <summary>
    ''' 获取构件中的凸度信息
    ''' </summary>
    ''' <param name="cxMLineEntity"></param>
    ''' <returns></returns>

    Public Shared Function GetCurveComponentBulge(cxMLineEntity As MxDrawXLib.MxDrawCustomEntity) As Double
        ' Reads the key that SetCurveComponentLocationPoints writes, which there only ever
        ' receives zero or a positive value.
        Return cxMLineEntity.GetDouble(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(578))
    End Function

    ''' <summary>
    ''' Beams defer to CustomBeam using m_DbM.CptCadObj rather than a passed control. Every other
    ''' entity is read as exactly two stored vertices, whatever its stored vertex count.
    ''' </summary>
    Public Shared Function GetCurveComponentLocation(cxMLineEntity As MxDrawXLib.MxDrawCustomEntity) As MxDrawXLib.MxDrawPolyline
        Dim pLine As MxDrawXLib.MxDrawPolyline = New MxDrawXLib.MxDrawPolylineClass()
        ' This is the Guid that GetComponentProfle sends to GetBeamProfle, so beams take their
        ' location from CustomBeam.GetLocation(False) instead of the stored vertices.
        If cxMLineEntity.Guid = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(2654) Then
            Dim beam As New TalteTro.CustomBeam(m_DbM.CptCadObj, cxMLineEntity)
            Return beam.GetLocation(False)
        End If
        For i = 1 To 2
            Dim pt As MxDrawXLib.MxDrawPoint = cxMLineEntity.GetPoint(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(184) & i)
            Dim bulge As Double = cxMLineEntity.GetDouble(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(198) & i)
            pLine.AddVertexAt(pt, bulge, -1, -1)
        Next
        Return pLine
    End Function
    ''' <summary>
    ''' The symbol geometry is in local coordinates and is placed by the stored matrix.
    ''' </summary>
    Friend Shared Function GetProfileByPointComponet(CadObj As AxMxDrawXLib.AxMxDrawX, cusDrawEntity As MxDrawXLib.MxDrawCustomEntity) As MxDrawXLib.MxDrawPolyline
        ' When CustomXSymble.Create gives Nothing, the result is Nothing. Otherwise its local
        ' geometry is moved by the matrix read from the sixteen keys that SetMatrixInEntity
        ' writes.
        Dim point = TalteTro.CustomXSymble.Create(CadObj, cusDrawEntity)
        If point Is Nothing Then Return Nothing
        Dim profile = point.GetGeometry()

        Dim pMatrix = GetMatrixByEntity(cusDrawEntity)
        profile.TransformBy(pMatrix)
        Return profile
    End Function

    '' <summary>
    ''获取点构件的坐标
    '' </summary>
    '' <param name="mCusIns">自定义实体</param>
    Public Shared Function GetPointComponentInsertPt(mCusIns As MxDrawXLib.MxDrawCustomEntity) As MxDrawXLib.MxDrawPoint
        ' Openings keep an explicit insertion point. Point components keep only the matrix, so a
        ' new point, taken as the origin, is transformed by it, which yields the matrix's
        ' translation. Any other Guid returns Nothing.
        If mCusIns.Guid = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(2672) Then
            Return mCusIns.GetPoint(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(326))
        End If
        If mCusIns.Guid = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(2978) Then
            Dim pMatrix = GetMatrixByEntity(mCusIns)
            Dim pt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass()

            pt.TransformBy(pMatrix)
            Return pt
        End If
        Return Nothing
    End Function

    '' <summary>
    ''获取块参数
    '' </summary>
    '' <param name="cadObj">cad对象</param>
    '' <param name="typeBloName">块手柄</param>
    '' <param name="keyName">键值</param>
    Public Shared Function GetXSymbleProAsDouble(cadObj As AxMxDrawXLib.AxMxDrawX, typeBloName As String, keyName As String) As Double
        ' typeBloName is a symbol handle as returned by GetBlockName. An unresolved or non-custom
        ' handle returns 0, which cannot be told apart from a stored 0. GetXSymbleProAsInt behaves
        ' the same but reads with GetLong.
        Dim typeCus = TryCast(cadObj.HandleToObject(typeBloName), MxDrawXLib.MxDrawCustomEntity)
        If typeCus Is Nothing Then Return 0
        Return typeCus.GetDouble(keyName)
    End Function

    Public Shared Function GetXSymbleProAsInt(cadObj As AxMxDrawXLib.AxMxDrawX, typeBloName As String, keyName As String) As Integer
        Dim typeCus = TryCast(cadObj.HandleToObject(typeBloName), MxDrawXLib.MxDrawCustomEntity)
        If typeCus Is Nothing Then Return 0
        Return typeCus.GetLong(keyName)
    End Function

    '' <summary>
    ''设置实体的绘制顺序
    '' </summary>
    '' <param name="cadObj">CAD对象</param>
    '' <param name="id">对象id</param>
    '' <param name="type">对象的GUID</param>
    Public Shared Sub SetEntityDrawOrder(cadObj As AxMxDrawXLib.AxMxDrawX, id As Long, type As String)
        ' An unmatched type leaves OrderValue at its default 0, which sits between the -50 and 50
        ' groups. Several types share one value, such as the four types at 500 and the six at
        ' 10000.
        Dim OrderValue As Integer
        Select Case type
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(2934)
                OrderValue = -100
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5552)
                OrderValue = -50
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(536)
                OrderValue = 50
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(3088)
                OrderValue = 100
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(3060)
                OrderValue = 150
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(908)
                OrderValue = 200
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(316)
                OrderValue = 250
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(890)
                OrderValue = 300
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(308)
                OrderValue = 350
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(3072)
                OrderValue = 400
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(3054)
                OrderValue = 450
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(1176)
                OrderValue = 500
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(1186)
                OrderValue = 500
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(1164)
                OrderValue = 500
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(998)
                OrderValue = 500
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5560)
                OrderValue = 10000
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5570)
                OrderValue = 10000
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5588)
                OrderValue = 10000
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5606)
                OrderValue = 10000
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5628)
                OrderValue = 10000
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5650)
                OrderValue = 10000
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5670)
                OrderValue = 10001
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5686)
                OrderValue = 10002
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5700)
                OrderValue = 10003
        End Select
        cadObj.SetEntityDrawOrder(id, OrderValue)
    End Sub

    '' <summary>
    ''获取墙中的门窗洞
    '' </summary>
    '' <param name="mxCadObj">cad对象</param>
    '' <param name="wallCus">墙自定义实体</param>
    Public Shared Function GetDoorWindowHoleByWall(mxCadObj As AxMxDrawXLib.AxMxDrawX, wallCus As MxDrawXLib.MxDrawCustomEntity) As List(Of MxDrawXLib.MxDrawEntity)
        ' The openings are kept as one comma-separated handle string. Handles that no longer
        ' resolve are skipped. The result is never Nothing, and it is empty when no list is
        ' stored.
        Dim handolstr = New List(Of MxDrawXLib.MxDrawEntity)()
        Dim guid = wallCus.GetxDataString2(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5714), 0)
        If guid Is Nothing OrElse guid = "" Then Return handolstr
        ' Pieces are not trimmed, so a handle with a space beside the comma does not resolve and
        ' is skipped.
        Dim ss = guid.Split(New [Char]() {","c})
        For Each s In ss
            Dim cus1 = TryCast(mxCadObj.HandleToObject(s), MxDrawXLib.MxDrawEntity)
            If cus1 Is Nothing Then Continue For
            handolstr.Add(cus1)
        Next

        Return handolstr
    End Function

    '' <summary>
    ''获取洞的宿主
    '' </summary>
    '' <param name="mcdcus">自定义口实体</param>
    Public Shared Function GetDoorWindowHoleHostHandle(mcdcus As MxDrawXLib.MxDrawCustomEntity) As String
        ' Reads the same xdata key GetWindowProfle uses to find an opening's host; a Nothing
        ' entity gives Nothing.
        If mcdcus Is Nothing Then Return Nothing
        Return mcdcus.GetxDataString2(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(376), 0)
    End Function

    '' <summary>
    ''设置墙中的洞口的id
    '' </summary>
    '' <param name="pEnt">墙实体</param>
    '' <param name="inHandles">所含洞口的id</param>
    Public Shared Sub SetDoorWindowHoleInWall(pEnt As MxDrawXLib.MxDrawEntity, ParamArray inHandles As String())
        ' Replaces the whole stored list rather than appending to it. An empty array writes a
        ' Nothing value.
        If inHandles Is Nothing Then Return
        Dim pKey As String = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5714)
        Dim separator As Char = ","c

        Dim pValue As String = Nothing
        ' Handles are joined with ',', so ("1A", "2B") gives "1A,2B", the form that
        ' GetDoorWindowHoleByWall and AddDoorWindowHoleInWall split. A handle repeated in
        ' inHandles is stored twice.
        For Each str As String In inHandles
            If pValue Is Nothing Then
                pValue = str
            Else
                pValue = pValue & separator & str
            End If
        Next

        pEnt.SetxDataString(pKey, 0, pValue)
    End Sub

    ''' <summary>
    ''' Appends one handle unless it is already present. GetDoorWindowHoleByWall splits on ',', so
    ''' the separator used here has to be that character.
    ''' </summary>
    Public Shared Sub AddDoorWindowHoleInWall(pEnt As MxDrawXLib.MxDrawEntity, hanle As String)
        If hanle Is Nothing Then Return
        Dim pKey As String = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5714)
        Dim str = pEnt.GetxDataString2(pKey, 0)
        If str Is Nothing OrElse str = "" Then
            pEnt.SetxDataString(pKey, 0, hanle)
        Else
            ' The duplicate test compares whole handles after splitting. With "1A,2B" stored,
            ' adding "2B" changes nothing, while adding "B" is appended because it matches no
            ' whole entry.
            If Array.IndexOf(str.Split(New [Char]() {","c}), hanle) >= 0 Then Return
            Dim val = str & btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(2642) & hanle
            pEnt.SetxDataString(pKey, 0, val)
        End If
    End Sub

    ''' <summary>
    ''' The openings are erased before the wall, because their handles are read from the wall's
    ''' xdata.
    ''' </summary>
    Public Shared Sub DeleteBrickWall(mxCadObj As AxMxDrawXLib.AxMxDrawX, wallCus As MxDrawXLib.MxDrawCustomEntity)
        Dim ents = GetDoorWindowHoleByWall(mxCadObj, wallCus)
        If ents IsNot Nothing Then
            For Each ent In ents
                ent.Erase()
            Next
        End If
        wallCus.Erase()

    End Sub

    '' <summary>
    ''获取构件的副本
    '' </summary>
    Public Shared Function CloneComponent(pEnt As MxDrawXLib.MxDrawEntity) As MxDrawXLib.MxDrawEntity
        ' Non-custom entities use Clone directly. Beams and walls go through CopyBeam and CopyWall
        ' in clone mode, so a cloned beam still references the original parts, and other Guids use
        ' Clone.
        If Not TypeOf pEnt Is MxDrawXLib.MxDrawCustomEntity Then
            Return CType(pEnt.Clone(), MxDrawXLib.MxDrawEntity)
        End If
        Dim cusEnt = CType(pEnt, MxDrawXLib.MxDrawCustomEntity)
        Dim ent As MxDrawXLib.MxDrawCustomEntity = Nothing
        Select Case cusEnt.Guid
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(2654)
                ent = CopyBeam(cusEnt, False)
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(3016)
                ent = CopyWall(cusEnt, , False)
            Case Else
                ent = CType(cusEnt.Clone(), MxDrawXLib.MxDrawCustomEntity)
        End Select
        Return TryCast(ent, MxDrawXLib.MxDrawEntity)
    End Function

    Public Shared Function CopyComponent(pEnt As MxDrawXLib.MxDrawEntity) As MxDrawXLib.MxDrawEntity
        ' Uses the same dispatch as CloneComponent but in copy mode, so a beam's parts are copied
        ' and relinked and a wall goes through CopyWall with isCopy True.
        If Not TypeOf pEnt Is MxDrawXLib.MxDrawCustomEntity Then
            Return CType(pEnt.Copy(), MxDrawXLib.MxDrawEntity)
        End If
        Dim cusEnt = CType(pEnt, MxDrawXLib.MxDrawCustomEntity)
        Dim ent As MxDrawXLib.MxDrawCustomEntity = Nothing
        Select Case cusEnt.Guid
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(2654)
                ent = CopyBeam(cusEnt)
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(3016)
                ent = CopyWall(cusEnt, , True)
            Case Else
                ent = CType(cusEnt.Copy(), MxDrawXLib.MxDrawCustomEntity)
        End Select
        Return TryCast(ent, MxDrawXLib.MxDrawEntity)
    End Function

    ''' <summary>
    ''' With isCopy, each referenced part stored under the numbered handle keys is copied too, and
    ''' the copy's keys are repointed to the new handles, so the copy shares no parts with the
    ''' original. With a clone, the references are left pointing at the original parts. Blank or
    ''' unresolved handles are skipped and stay as they were in the result.
    ''' </summary>
    Public Shared Function CopyBeam(beamCus As MxDrawXLib.MxDrawCustomEntity, Optional isCopy As Boolean = True) As MxDrawXLib.MxDrawCustomEntity
        Dim cus As MxDrawXLib.MxDrawCustomEntity
        If isCopy Then
            cus = CType(beamCus.Copy(), MxDrawXLib.MxDrawCustomEntity)
        Else
            cus = CType(beamCus.Clone(), MxDrawXLib.MxDrawCustomEntity)
        End If

        ' The part count comes from the ol99ukmDA(108) key, which holds vertex counts elsewhere.
        ' Parts are listed under ol99ukmDA(132) & i from 1, and each is looked up in the beam's
        ' own Database rather than through a drawing control.
        Dim num = beamCus.GetLong(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(108))
        For i = 1 To num
            Dim hanle = beamCus.GetString(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(132) & i)
            If String.IsNullOrWhiteSpace(hanle) Then Continue For
            Dim tmpCus = TryCast(beamCus.Database.HandleToObject(hanle), MxDrawXLib.MxDrawCustomEntity)
            If tmpCus Is Nothing Then Continue For
            If isCopy Then
                Dim cloneCus = CType(tmpCus.Copy(), MxDrawXLib.MxDrawCustomEntity)
                cus.SetString(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(132) & i, cloneCus.handle)
            End If
        Next
        Return cus
    End Function

    '' <summary>
    ''拷贝构件
    '' </summary>
    '' <param name="wallCus">自定义实体</param>
    '' <param name="isCopyMcd">是否拷贝洞</param>
    '' <param name="isCopy">是 拷贝，否 克隆</param>
    Public Shared Function CopyWall(wallCus As MxDrawXLib.MxDrawCustomEntity, Optional isCopyMcd As Boolean = False, Optional isCopy As Boolean = True) As MxDrawXLib.MxDrawCustomEntity
        ' isCopy chooses between Copy and Clone of the wall entity.
        Dim cus As MxDrawXLib.MxDrawCustomEntity
        If isCopy Then
            cus = CType(wallCus.Copy(), MxDrawXLib.MxDrawCustomEntity)
        Else
            cus = CType(wallCus.Clone(), MxDrawXLib.MxDrawCustomEntity)
        End If
        If isCopyMcd Then
        End If

        Return cus
    End Function

    ''' <summary>
    ''' Serves as the starting matrix that IsEntityMirror and SetPointComponentParam then translate,
    ''' rotate or mirror.
    ''' </summary>
    Public Shared Function CreateDefultMatrix() As MxDrawXLib.MxDrawMatrix3d
        Dim matrix As MxDrawXLib.MxDrawMatrix3d = New MxDrawXLib.MxDrawMatrix3dClass()
        matrix.Set(0, 0, 1)
        matrix.Set(0, 1, 0)
        matrix.Set(1, 0, 0)
        matrix.Set(1, 1, 1)
        matrix.Set(0, 2, 1)
        matrix.Set(1, 2, 0)
        matrix.Set(0, 3, 0)
        matrix.Set(1, 3, 1)
        Return matrix
    End Function

    '' <summary>
    ''将矩阵写到自定义结构中
    '' </summary>
    '' <param name="mx">自定义实体</param>
    '' <param name="pMatrix">矩阵</param>
    Friend Shared Sub SetMatrixInEntity(ByRef mx As MxDrawXLib.MxDrawCustomEntity, pMatrix As MxDrawXLib.MxDrawMatrix3d)
        ' All sixteen entries are written, rows 0 to 3 by columns 0 to 3, so a full 4x4 matrix
        ' round-trips through GetMatrixByEntity.
        For i As Short = 0 To 3
            For j As Short = 0 To 3
                ' The key is the prefix followed by the row and then the column, so row 0, column
                ' 3 uses prefix & "03". GetMatrixByEntity has to build keys the same way.
                Dim str As String = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5742) & CInt(i) & CInt(j)
                mx.SetDouble(str, pMatrix.Get(i, j))
            Next
        Next
    End Sub

    '' <summary>
    ''获取构件的矩阵
    '' </summary>
    '' <param name="mx">自定义实体</param>
    Public Shared Function GetMatrixByEntity(mx As MxDrawXLib.MxDrawCustomEntity) As MxDrawXLib.MxDrawMatrix3d
        ' Reads back the sixteen keys in the same row-then-column form that SetMatrixInEntity
        ' writes.
        Dim pMatrix As MxDrawXLib.MxDrawMatrix3d = New MxDrawXLib.MxDrawMatrix3dClass()
        For i As Short = 0 To 3
            For j As Short = 0 To 3
                Dim str As String = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5742) & CInt(i) & CInt(j)
                pMatrix.Set(i, j, mx.GetDouble(str))
            Next
        Next
        Return pMatrix
    End Function

    '' <summary>
    ''判断构件是否是镜像
    '' </summary>
    '' <param name="cus">自定义实体</param>
    Public Shared Function IsEntityMirror(cus As MxDrawXLib.MxDrawCustomEntity) As Boolean
        ' The stored matrix is compared with a rebuild that uses only its base point and the angle
        ' of its X axis, each applied to the test point (-300,-400). Results within 1 unit mean no
        ' mirroring. A stored 90-degree rotation about the origin maps the point to (400,-300)
        ' both ways, giving False. A mirror across the Y axis gives (300,-400) from the stored
        ' matrix, but (300,400) from the rebuild rotating by pi, giving True.
        Dim matrix As MxDrawXLib.MxDrawMatrix3d = GetMatrixByEntity(cus)
        Dim pBase As MxDrawXLib.MxDrawPoint = Nothing
        Dim pUcsX As MxDrawXLib.MxDrawVector3d = Nothing
        Dim pUcsY As MxDrawXLib.MxDrawVector3d = Nothing
        Dim pUcsZ As MxDrawXLib.MxDrawVector3d = Nothing
        matrix.GetCoordSystem(pBase, pUcsX, pUcsY, pUcsZ)
        Dim rota = pUcsX.Angle()
        Dim pt1 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass()
        Dim pt2 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass()
        pt1.x = -300
        pt1.y = -400
        pt2.x = -300
        pt2.y = -400
        pt1.TransformBy(matrix)
        Dim pMatrixMove As MxDrawXLib.MxDrawMatrix3d = CreateDefultMatrix()
        pMatrixMove.Translation(pBase.SumVector(New MxDrawXLib.MxDrawPointClass()))
        Dim pMatrixAngle As MxDrawXLib.MxDrawMatrix3d = CreateDefultMatrix()
        Dim rotate As MxDrawXLib.MxDrawVector3d = New MxDrawXLib.MxDrawVector3dClass()
        rotate.z = 1
        Dim insertPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass()
        insertPt.TransformBy(pMatrixMove)
        ' The rotation centre is the base point, because insertPt is the origin moved by the
        ' translation. PreMultBy applies the rotation after the move.
        pMatrixAngle.Rotation(rota, rotate, insertPt)
        pMatrixMove.PreMultBy(pMatrixAngle)

        pt2.TransformBy(pMatrixMove)
        If pt1.IsEqualTo(pt2, 1) Then
            Return False
        End If
        Return True
    End Function

    Public Shared Function IsObsoleteEntity(pEnt As MxDrawXLib.MxDrawEntity) As Boolean
        ' An entity counts as obsolete only when the xdata value under this key equals the key
        ' text itself.
        Return pEnt.GetxDataString2(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5758), 0) = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5758)
    End Function

    '' <summary>
    ''获取墙洞的中心点
    '' </summary>
    '' <param name="insertPt">插入点</param>
    '' <param name="angle">角度</param>
    '' <param name="halfWidth">门窗洞的宽度</param>
    Public Shared Function GetMcdCenterPoints(insertPt As MxDrawXLib.MxDrawPoint, angle As Double, halfWidth As Double) As List(Of MxDrawXLib.MxDrawPoint)
        ' Returns the points halfWidth from insertPt along angle and along angle plus pi. For
        ' insertPt (0,0), angle 0 and halfWidth 450, that gives (450,0) and (-450,0).
        Dim mcdPts = New List(Of MxDrawXLib.MxDrawPoint)()
        Dim rotation = RaldaZa.MxBase.MxMath.GeometryMath.AddRadian(angle, Math.PI)
        mcdPts.Add(RaldaZa.MxBase.MxMath.GeometryMath.GetExtendPoint(insertPt, angle, halfWidth))
        mcdPts.Add(RaldaZa.MxBase.MxMath.GeometryMath.GetExtendPoint(insertPt, rotation, halfWidth))
        Return mcdPts
    End Function

    '' <summary>
    ''设置基点构件的参数
    '' </summary>
    '' <param name="cusEntity">自定义实体</param>
    '' <param name="dAng">角度</param>
    '' <param name="isMirror">是否镜像</param>
    Public Shared Sub SetPointComponentParam(cusEntity As MxDrawXLib.MxDrawCustomEntity, dAng As Double, isMirror As Boolean)
        ' Only the old matrix's base point is kept: the origin is transformed by it, and the new
        ' matrix starts from CreateDefultMatrix with that translation. Any earlier rotation or
        ' mirror is therefore replaced by dAng and isMirror.
        Dim pMatrix As MxDrawXLib.MxDrawMatrix3d = GetMatrixByEntity(cusEntity)
        Dim point As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass()
        point.TransformBy(pMatrix)
        Dim pNewMatrix As MxDrawXLib.MxDrawMatrix3d = CreateDefultMatrix()

        pNewMatrix.Translation(point.SumVector(New MxDrawXLib.MxDrawPointClass()))
        ' The mirror axis runs from point to the point 1000 units away at pi/2. Each PreMultBy
        ' applies its matrix after the earlier ones, so the order is move, then mirror, then
        ' rotation.
        If isMirror Then
            Dim pMatrixMirro As MxDrawXLib.MxDrawMatrix3d = CreateDefultMatrix()

            Dim pt2 = RaldaZa.MxBase.MxMath.GeometryMath.GetExtendPoint(point, Math.PI / 2, 1000)
            pMatrixMirro.Mirroring(point, pt2)
            pNewMatrix.PreMultBy(pMatrixMirro)
        End If
        If dAng <> 0 Then
            Dim pMatrixAngle As MxDrawXLib.MxDrawMatrix3d = CreateDefultMatrix()
            Dim rotate As MxDrawXLib.MxDrawVector3d = New MxDrawXLib.MxDrawVector3dClass()
            rotate.z = 1
            ' dAng goes through AngleToRadian and then rotates about the Z axis through point. A
            ' zero angle skips this step.
            pMatrixAngle.Rotation(RaldaZa.MxBase.MxMath.GeometryMath.AngleToRadian(dAng), rotate, point)
            pNewMatrix.PreMultBy(pMatrixAngle)
        End If
        ' The result goes to the sixteen keys that GetMatrixByEntity, and through it
        ' GetPointComponentInsertPt and IsEntityMirror, read.
        SetMatrixInEntity(cusEntity, pNewMatrix)
        cusEntity.AssertWriteEnabled()

    End Sub

    '' <summary>
    ''判断构件名称是否具有特殊字符
    '' </summary>
    '' <param name="mxCadObj">MxCadObj</param>
    '' <param name="objId">构件对象id</param>
    Public Shared Function IsDefaultName(mxCadObj As AxMxDrawXLib.AxMxDrawX, objId As Long) As Boolean
        ' A Nothing or empty name throws with objId appended to the message instead of returning
        ' False. Otherwise a name containing any one of the eight tested substrings returns True.
        Dim name = GetComponentName(mxCadObj, objId)
        If name Is Nothing OrElse name = "" Then
            Throw New Exception(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5786) & objId)
        End If
        If name.Contains(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5808)) Then Return True
        If name.Contains(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5822)) Then Return True
        If name.Contains(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5836)) Then Return True
        If name.Contains(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5850)) Then Return True
        If name.Contains(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5868)) Then Return True
        If name.Contains(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5884)) Then Return True
        If name.Contains(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(308)) Then Return True
        If name.Contains(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5898)) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Sorts each Guid into line, point or face components. An unknown Guid gives None.
    ''' </summary>
    Public Shared Function GetComponentGraphyCategory(cusDrawEntity As MxDrawXLib.MxDrawCustomEntity) As EComponentGraphyCategory
        ' The Guids from ol99ukmDA(3016), ol99ukmDA(2596) and ol99ukmDA(2654) all map to curve
        ' components. The ones from ol99ukmDA(5458) and ol99ukmDA(5484), which GetComponentProfle
        ' handles, fall to None here.
        Select Case cusDrawEntity.Guid
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(3016)
                Return EComponentGraphyCategory.Curve_Component
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(2978)
                Return EComponentGraphyCategory.Point_Component
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(2672)
                Return EComponentGraphyCategory.Point_Component
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(2710)
                Return EComponentGraphyCategory.Face_Component
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(2596)
                Return EComponentGraphyCategory.Curve_Component
            Case btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(2654)
                Return EComponentGraphyCategory.Curve_Component
            Case Else
                Return EComponentGraphyCategory.None
        End Select
    End Function
End Class
