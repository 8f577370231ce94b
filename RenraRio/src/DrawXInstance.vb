' Turns structural symbols into custom entities in the current drawing space and wraps each one in
' its matching instance object. Each public Draw method follows the same path.
' CreateMxCustomEntity obtains an empty custom entity of a given type, and values are written
' between BeginSetValue and EntSetValue. The symbol is linked through sy_Handle xdata or
' SetBlockName, then draw order and layer are set, and XElementCreate or SetData builds the
' instance. Point symbols get their placement as a transform matrix from DrawXInstancePoint2,
' while curve symbols store their polyline vertices as numbered properties. Multi-span beams pass
' each polyline through GetOrderLines so spans reach the instance end to end.
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports FenreNexCommon.Sort
Imports MxDrawXLib

''' <summary>
''' Holds only Shared members, so callers use it without creating an instance.
''' </summary>
Public Class DrawXInstance

    ''' <summary>
    ''' Returns Nothing up front when the symbol or insertion point is Nothing. Otherwise the
    ''' placement, rotation in degrees and mirroring are all encoded by DrawXInstancePoint2.
    ''' </summary>
    Public Shared Function DrawIndependentFoundation(ByVal sy As XDbSymble.XSymbleIndependentFoundation, insertPt As MxDrawPoint,
                                   Optional ByVal rotationAng As Double = 0,
                            Optional ByVal isMirror As Boolean = False,
                            Optional insParam As XDbInstance.InsParamIF = Nothing) As XDbInstance.XInstanceIndependentFoundation

        If sy Is Nothing OrElse insertPt Is Nothing Then
            Return Nothing
        End If

        Dim custome = DrawXInstancePoint2(sy, insertPt, rotationAng, isMirror)
        ' The layer is assigned after the helper has already called EntSetValue, so it is not part
        ' of the value-setting block.
        custome.Layer = sy.GetInstanceLayer()
        Return XElementCreate.CreateXInstanceIF(sy, custome)
    End Function
    ''' <summary>
    ''' Unlike the foundation variant, sy and insertPt are not checked here. The only Nothing result
    ''' comes from the helper returning no entity.
    ''' </summary>
    Public Shared Function DrawColunm(ByVal sy As XDbSymble.XSymbleColunm, insertPt As MxDrawPoint,
                            ByVal rotationAng As Double,
                            Optional ByVal isMirror As Boolean = False,
                            Optional insParam As XDbInstance.InsParamColumn = Nothing) As XDbInstance.XInstanceColumn

        Dim custome = DrawXInstancePoint2(sy, insertPt, rotationAng, isMirror)
        If custome Is Nothing Then Return Nothing

        custome.Layer = sy.GetInstanceLayer()
        Return XElementCreate.CreateXInstanceColunm(sy, custome)
    End Function
    ''' <summary>
    ''' Needs at least one span polyline and returns Nothing without one. The entity itself carries
    ''' no geometry; the spans are stored on the instance through AddSpan.
    ''' </summary>
    Public Shared Function DrawBeam(sy As XDbSymble.XSymbleBeam, ParamArray arraypl() As MxDrawPolyline) As XDbInstance.XInstanceBeam
        If arraypl.Length = 0 Then Return Nothing

        Dim custome = DrawXSymbleBeam(sy)
        If custome Is Nothing Then Return Nothing
        custome.Layer = sy.GetInstanceLayer()
        Dim instance = XElementCreate.CreateXInstanceBeam(sy, custome)

        '-------同一个图元的梁未使用一起画的情况暂不考虑
        '将线（从大到小）排序
        Dim listpl As New List(Of MxDrawPolyline)
        For Each pl As MxDrawPolyline In arraypl
            ' Each call orients the polyline and places it at the front or back of listpl, so the
            ' final order depends on both the input order and the distances between ends.
            GetOrderLines(pl, listpl)
        Next

        '将跨添加到实例
        For Each pl In listpl
            instance.AddSpan(pl, 0, 0)
        Next
        Return instance
    End Function

    ''' <summary>
    ''' Makes every span point the same way, then chains it next to the existing spans. Only
    ''' vertices 0 and 1 are compared, so for longer polylines the second vertex stands in for the
    ''' end.
    ''' </summary>
    Private Shared Sub GetOrderLines(pl As MxDrawPolyline, ByRef reListPl As List(Of MxDrawPolyline))
        Dim revPl = pl
        ' Reversal happens when vertex 1 does not pass IsMaxPt against vertex 0 in mode 2. After
        ' this step every span satisfies that test in the same direction.
        If OrderClass.IsMaxPt(pl.GetPointAt(1), pl.GetPointAt(0), 2) = False Then
            revPl = PolylineUtil.Reverse(pl)
        End If

        If reListPl.Count = 0 Then
            reListPl.Add(revPl)
            Exit Sub
        End If

        ' dis1 measures how close the new span's start is to the chain's tail, and dis2 how close
        ' its end is to the chain's head. Example: the list holds (0,0)-(100,0) and the new span
        ' runs (100,0)-(200,0); dis1 is 0 and dis2 is 200, so it is appended.
        Dim dis1 = revPl.GetPointAt(0).DistanceTo(reListPl(reListPl.Count - 1).GetPointAt(1))
        Dim dis2 = revPl.GetPointAt(1).DistanceTo(reListPl(0).GetPointAt(0))
        ' Equal distances fall to the Else branch, so ties insert the span at the front.
        If dis2 > dis1 Then
            reListPl.Add(revPl)
        Else
            reListPl.Insert(0, revPl)
        End If
    End Sub

    ''' <summary>
    ''' Creates a beam with no spans and fills the instance directly through SetData instead of
    ''' XElementCreate.
    ''' </summary>
    Public Shared Function DrawBeam(sy As XDbSymble.XSymbleBeam) As XDbInstance.XInstanceBeam
        Dim custome = DrawXSymbleBeam(sy)
        If custome Is Nothing Then Return Nothing
        custome.Layer = sy.GetInstanceLayer()
        Dim instance = New XDbInstance.XInstanceBeam
        instance.SetData(sy, custome, True)
        Return instance
    End Function

    ''' <summary>
    ''' Writes only the sy_Handle link to the owning symbol and no geometry. The caller is left to
    ''' set the layer.
    ''' </summary>
    Private Shared Function DrawXSymbleBeam(pXSymble As XDbSymble.XSymbleCurve) As MxDrawCustomEntity
        Dim custome = CreateMxCustomEntity(pXSymble.GetCadObj, mcsMxCadObjType_CXML_MXDrawBeam)
        custome.BeginSetValue()
        custome.SetxDataString("sy_Handle", 0, pXSymble.GetHandle())
        custome.EntSetValue()
        XComponentParam.SetEntityDrawOrder(pXSymble.GetCadObj, custome.ObjectID, pXSymble.ComponentType)
        Return custome
    End Function

    ''' <summary>
    ''' Same as DrawXSymbleBeam except that it also sets the layer, which is why the foundation beam
    ''' callers do not.
    ''' </summary>
    Private Shared Function DrawMxCustomFoundationBeam(sy As XDbSymble.XSymbleFoundationBeam) As MxDrawCustomEntity
        Dim pMxCustomBeam = CreateMxCustomEntity(sy.GetCadObj, mcsMxCadObjType_CXML_MXDrawBeam)
        pMxCustomBeam.BeginSetValue()
        pMxCustomBeam.SetxDataString("sy_Handle", 0, sy.GetHandle())
        pMxCustomBeam.EntSetValue()
        XComponentParam.SetEntityDrawOrder(sy.GetCadObj, pMxCustomBeam.ObjectID, sy.ComponentType)
        pMxCustomBeam.Layer = sy.GetInstanceLayer()
        Return pMxCustomBeam
    End Function

    Public Shared Function DrawFoundationBeam(sy As XDbSymble.XSymbleFoundationBeam) As XDbInstance.XInstanceFoundationBeam
        Dim foundation = DrawMxCustomFoundationBeam(sy)
        If foundation Is Nothing Then Return Nothing
        Dim instance = New XDbInstance.XInstanceFoundationBeam
        instance.SetData(sy, foundation, True)
        Return instance
    End Function
    ''' <summary>
    ''' Span handling matches the multi-span DrawBeam: an empty ParamArray returns Nothing and the
    ''' ordered spans are added with zero values.
    ''' </summary>
    Public Shared Function DrawFoundationBeam(sy As XDbSymble.XSymbleFoundationBeam, ParamArray arraypl() As MxDrawPolyline) As XDbInstance.XInstanceFoundationBeam

        If arraypl.Length = 0 Then Return Nothing

        Dim custome = DrawMxCustomFoundationBeam(sy)
        If custome Is Nothing Then Return Nothing

        Dim instance = XElementCreate.CreateXInstanceFoundationBeam(sy, custome)

        '-------同一个图元的梁未使用一起画的情况暂不考虑
        '将线（从大到小）排序
        Dim listpl As New List(Of MxDrawPolyline)
        For Each pl As MxDrawPolyline In arraypl
            GetOrderLines(pl, listpl)
        Next

        '将跨添加到实例
        For Each pl In listpl
            instance.AddSpan(pl, 0, 0)
        Next
        Return instance
    End Function


    Public Shared Function DrawBrickWall(sy As XDbSymble.XSymbleBrickWall, pl As MxDrawPolyline, Optional insParam As XDbInstance.InsParamBrickWall = Nothing) As XDbInstance.XInstanceBrickWall
        ' DrawXSymbleLine throws for paths shorter than 50, so a short brick wall raises an
        ' exception rather than returning Nothing.
        Dim custome = DrawXSymbleLine(sy, pl)
        If custome Is Nothing Then Return Nothing
        custome.Layer = sy.GetInstanceLayer()
        Return XElementCreate.CreateXInstanceBrickWall(sy, custome)
    End Function
    Public Shared Function DrawDoorWindowHole(sy As XDbSymble.XSymbleDoorWindowHole, hostId As Long, insertPt As MxDrawPoint, Optional insParam As XDbInstance.InsParamDoorWindowHole = Nothing) As XDbInstance.XInstanceDoorWindowHole
        ' The host is resolved from its object id only to read its handle, which is stored on the
        ' opening.
        Dim hostObj As MxDrawCustomEntity = sy.GetCadObj.ObjectIdToObject(hostId)


        Dim custome = CreateMxCustomEntity(sy.GetCadObj, mcsMxCadObjType_CXML_MXDrawDoourWindowHole)
        custome.BeginSetValue()
        custome.SetPoint("ptInsert", insertPt)
        custome.SetxDataString("hostHandle", 0, hostObj.handle)
        custome.SetxDataString("sy_Handle", 0, sy.GetHandle())
        custome.EntSetValue()
        XComponentParam.SetEntityDrawOrder(sy.GetCadObj, custome.ObjectID, sy.ComponentType)
        custome.Layer = sy.GetInstanceLayer()

        Dim host As MxDrawEntity = sy.GetCadObj.ObjectIdToObject(hostId)
        ' Registers the opening's handle on the host wall, so the link runs both ways: the opening
        ' stores hostHandle and the wall records the opening.
        XComponentParam.AddDoorWindowHoleInWall(host, custome.handle)

        Return XElementCreate.CreateXInstanceDoorWindowHole(sy, custome)
    End Function
    Public Shared Function DrawCoreWall(sy As XDbSymble.XSymbleCoreWall, pl As MxDrawPolyline, Optional insParam As XDbInstance.InsParamCoreWall = Nothing) As XDbInstance.XInstanceCoreWall
        Dim custome = DrawXSymbleLine(sy, pl)
        If custome Is Nothing Then Return Nothing
        custome.Layer = sy.GetInstanceLayer()
        Return XElementCreate.CreateXInstanceCoreWall(sy, custome)
    End Function
    Public Shared Function DrawBoard(sy As XDbSymble.XSymbleBoard, profile As MxDrawPolyline, Optional insParam As XDbInstance.InsParamBoard = Nothing) As XDbInstance.XInstanceBoard
        ' The vertex count is taken after merging, so nCount matches the number of ptVertex/dBulge
        ' pairs written below.
        profile = PolylineUtil.MergeColinearPoint(profile, 1)
        Dim custome = CreateMxCustomEntity(sy.GetCadObj, mcsMxCadObjType_CXML_MXDrawADSlab)
        custome.BeginSetValue()
        custome.SetLong("nCount", profile.NumVerts)
        Dim i_str As String = ""
        For i = 0 To profile.NumVerts - 1
            ' Keys are 1-based, so vertex 0 is stored as ptVertex1 and dBulge1.
            i_str = (i + 1).ToString
            custome.SetDouble("dBulge" + i_str, profile.GetBulgeAt(i))
            custome.SetPoint("ptVertex" + i_str, profile.GetPointAt(i))
        Next

        custome.SetxDataString("sy_Handle", 0, sy.GetHandle())
        custome.EntSetValue()
        XComponentParam.SetEntityDrawOrder(sy.GetCadObj, custome.ObjectID, sy.ComponentType)
        custome.Layer = sy.GetInstanceLayer()
        custome.AssertWriteEnabled()
        Return XElementCreate.CreateXInstanceBoard(sy, custome)
    End Function

    Public Shared Function DrawRFBoard(sy As XDbSymble.XSymbleRaftFoundationBoard, profile As MxDrawPolyline, Optional ByVal ExpendLen As Integer = 0, Optional insParam As XDbInstance.InsParamBoard = Nothing) As XDbInstance.XInstanceRaftFoundationBoard
        profile = PolylineUtil.MergeColinearPoint(profile, 1)
        Dim custome = CreateMxCustomEntity(sy.GetCadObj, mcsMxCadObjType_CXML_MXDrawADSlab)
        custome.BeginSetValue()
        custome.SetLong("nCount", profile.NumVerts)
        Dim i_str As String = ""
        For i = 0 To profile.NumVerts - 1
            i_str = (i + 1).ToString
            custome.SetDouble("dBulge" + i_str, profile.GetBulgeAt(i))
            custome.SetPoint("ptVertex" + i_str, profile.GetPointAt(i))
        Next
        ' Both ends receive the same ExpendLen, which defaults to 0.
        custome.SetLong("nExpendLenStart", ExpendLen)
        custome.SetLong("nExpendLanEnd", ExpendLen)
        custome.SetLong("m_nState", 0)
        custome.SetxDataString("sy_Handle", 0, sy.GetHandle())
        custome.EntSetValue()
        XComponentParam.SetEntityDrawOrder(sy.GetCadObj, custome.ObjectID, sy.ComponentType)
        custome.Layer = sy.GetInstanceLayer()
        custome.AssertWriteEnabled()
        Return XElementCreate.CreateXInstanceRaftFoundationBoard(sy, custome)
    End Function
    Public Shared Function DrawBoardRebar(sy As XDbSymble.XSymbleBoardRebar) As XDbInstance.XInstanceBoardRebar

        Dim custome = CreateMxCustomEntity(sy.GetCadObj, mcsMxCadObjType_CXML_MXDrawADSlabrebar)
        custome.BeginSetValue()
        custome.SetxDataString("sy_Handle", 0, sy.GetHandle())
        custome.EntSetValue()
        XComponentParam.SetEntityDrawOrder(sy.GetCadObj, custome.ObjectID, sy.ComponentType)
        custome.Layer = sy.GetInstanceLayer()
        custome.AssertWriteEnabled()
        Return XElementCreate.CreateXInstanceBoardRebar(sy, custome)
    End Function
    Public Shared Function DrawColumnRebar(drawingId As Long) As XDbInstance.XInstanceColumnRebar
        '这种情况只存在画节点的时候，除了梁与柱的间距mColBeamTextHeight，其他参数跟节点库无关，而mColBeamTextHeight属于ini设计通用参数，所以改为通用图层存储
        Dim sy = PubModule.m_DbM.mXSymbleColumnRebar
        Dim custome = CreateMxCustomEntity(sy.GetCadObj, mcsMxCadObjType_CXML_MXDrawSDTZ)
        custome.BeginSetValue()
        custome.SetString("TextInfo1", "TextInfo2")
        custome.SetxDataString("sy_Handle", 0, sy.GetHandle())
        ' Here the draw order and layer are set before EntSetValue, unlike the other Draw methods.
        XComponentParam.SetEntityDrawOrder(sy.GetCadObj, custome.ObjectID, sy.ComponentType)
        ' The layer name embeds drawingId between the node-tag prefix and the leader-tag suffix,
        ' so each drawing gets its own tag layer.
        custome.Layer = JcsFmStd.c_TagsLayer_Node & drawingId & JcsFmStd.c_LayerDivision & JcsFmStd.c_LayerLeaderTag
        custome.EntSetValue()
        Return XElementCreate.CreateXInstanceColumnRebar(sy, custome, drawingId)
    End Function
    Public Shared Function DrawAxis(sy As XDbSymble.XSymbleAxis, pl As MxDrawPolyline, name As String, Optional insParam As XDbInstance.InsParamAxis = Nothing) As XDbInstance.XInstanceAxis
        ' Throws instead of returning Nothing when the path is shorter than 50.
        If pl.GetLength2 < 50 Then
            Throw New Exception("画线时的长度不应小于" & 50 & "毫米。")
        End If
        Dim custome = CreateMxCustomEntity(sy.GetCadObj, mcsMxCadObjType_CXML_MXDrawAxis)
        custome.BeginSetValue()
        Dim i_str As String = ""
        For i = 0 To pl.NumVerts - 1
            i_str = (i + 1).ToString
            custome.SetDouble("dBulge" + i_str, pl.GetBulgeAt(i))
            custome.SetPoint("ptVertex" + i_str, pl.GetPointAt(i))
        Next
        custome.SetString("name", name)
        custome.EntSetValue()
        ' The axis is linked to its symbol through SetBlockName rather than sy_Handle xdata, and
        ' its draw order uses the fixed axis type instead of sy.ComponentType.
        XComponentParam.SetBlockName(custome, sy.GetHandle())
        XComponentParam.SetEntityDrawOrder(sy.GetCadObj, custome.ObjectID, XDataBase.mcsETypeSYAxis)
        custome.Layer = sy.GetInstanceLayer()
        custome.AssertWriteEnabled()
        ' The instance is built from the CAD control and the entity, not from the symbol.
        Return XElementCreate.CreateXInstanceAxis(sy.GetCadObj, custome)
    End Function
    ''' <summary>
    ''' Creates a custom entity of typeName in the current space. Reading the prefixed property
    ''' returns a result buffer whose first object id is the new entity. The buffer is emptied and
    ''' its COM reference released before the entity is returned.
    ''' </summary>
    Friend Shared Function CreateMxCustomEntity(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal typeName As String) As MxDrawCustomEntity
        Dim acBlkTblRec As MxDrawBlockTableRecord
        acBlkTblRec = CType(cadObj.GetDatabase(), MxDrawDatabase).CurrentSpace()

        Dim acResbuf As MxDrawResbuf = acBlkTblRec.GetProp(mcsMxCadObjPropPrefix + typeName)
        Dim MxTemp As MxDrawCustomEntity = cadObj.ObjectIdToObject(acResbuf.AtObjectId(0))
        acResbuf.RemoveAll()
        Marshal.ReleaseComObject(acResbuf)
        Return MxTemp
    End Function
    ''' <summary>
    ''' 根据插入点、旋转角度、镜像设置参数创建CAD中的CustomEntity，并设置好大样名称编号等属性
    ''' </summary>
    Private Shared Function DrawXInstancePoint2(pXSymble As XDbSymble.XSymblePoint, insertPt As MxDrawPoint, ByVal dAng As Double, Optional isMirror As Boolean = False) As MxDrawCustomEntity
        ' Every point symbol uses the Dot entity type, so only the matrix and the symbol link set
        ' below tell them apart.
        Dim custome = CreateMxCustomEntity(pXSymble.GetCadObj, mcsMxCadObjType_CXML_MXDrawDot)
        custome.BeginSetValue()
        '获得变换矩阵
        Dim mat3d = XComponentParam.CreateDefultMatrix()
        Dim symPt As MxDrawPoint = pXSymble.GetInsertPt() '这个插入点代表CAD自定义实体创建到另一个图纸的插入点

        ' The translation is the sum of both points. Example: insertPt (1000,500) and symPt
        ' (10,20) give a shift of (1010,520).
        mat3d.Translation(insertPt.SumVector(symPt))
        '设置镜像
        If isMirror Then
            Dim matMirror = XComponentParam.CreateDefultMatrix()
            Dim pMirror = New MxDrawPoint
            pMirror.x = symPt.x
            pMirror.y = symPt.y
            ' The mirror point is symPt moved by the current matrix. With the example above it
            ' lands at (1020,540).
            pMirror.TransformBy(mat3d)
            ' The second point lies 1000 units away at an angle of π/2, so the mirror line is
            ' vertical through pMirror and the flip reverses x.
            Dim pMirror2 As MxDrawPoint = GeometryMath.GetExtendPoint(pMirror, 0.5 * Math.PI, 1000)
            matMirror.Mirroring(pMirror, pMirror2)
            ' PreMultBy composes the mirror onto the existing translation. Since pMirror lies on
            ' the mirror line, that point itself stays in place.
            mat3d.PreMultBy(matMirror)
        End If
        '设置旋转
        If dAng <> 0 Then
            Dim pMxDrawMatrix3d = XComponentParam.CreateDefultMatrix()
            Dim pMxDrawVector3d = New MxDrawVector3d()
            pMxDrawVector3d.z = 1
            Dim center = New MxDrawPoint
            center.x = symPt.x
            center.y = symPt.y
            ' The center is computed through the matrix that already includes any mirror. Because
            ' a point on the mirror line does not move, it ends up at the same spot as pMirror.
            center.TransformBy(mat3d)
            ' dAng is converted from degrees and turned about +Z. A value of exactly 0 skips this
            ' block.
            pMxDrawMatrix3d.Rotation(GeometryMath.AngleToRadian(dAng), pMxDrawVector3d, center)
            mat3d.PreMultBy(pMxDrawMatrix3d)
        End If


        '设置变换矩阵、旋转、镜像、图库
        XComponentParam.SetMatrixInEntity(custome, mat3d)
        ' The symbol handle is stored through SetBlockName here, not as sy_Handle xdata.
        XComponentParam.SetBlockName(custome, pXSymble.GetHandle())
        custome.EntSetValue()
        XComponentParam.SetEntityDrawOrder(pXSymble.GetCadObj, custome.ObjectID, pXSymble.ComponentType)
        Return custome
    End Function
    Private Shared Function DrawXSymbleLine(pXSymble As XDbSymble.XSymbleCurve, pLine As MxDrawPolyline) As MxDrawCustomEntity
        '检查长度
        If pLine.GetLength2 < 50 Then
            Throw New Exception("画线时的长度不应小于" & 50 & "毫米。")
        End If

        ' Brick walls and core walls both use the CoreWall entity type, so only the linked symbol
        ' and the layer set by the caller distinguish them.
        Dim custome = CreateMxCustomEntity(pXSymble.GetCadObj, mcsMxCadObjType_CXML_MXDrawCoreWall)
        custome.BeginSetValue()
        ' nCount is written before any reversal, which uses the same polyline's vertex count.
        custome.SetLong("nCount", pLine.NumVerts)
        ' Z字形的线可能又偶数段，第一段线的起点在最上边，但最高值点并不在第一段线上
        ' 为了保证一致应该统一线的方向
        If OrderClass.IsMaxPt(pLine.GetPointAt(0), pLine.GetPointAt(1), 2) Then
            pLine = PolylineUtil.Reverse(pLine)
        End If

        For i = 0 To pLine.NumVerts - 1
            Dim j = i + 1
            ' The 1-based keys match the board layout, so vertex i is stored as ptVertex(i+1) and
            ' dBulge(i+1).
            custome.SetDouble("dBulge" + j.ToString, pLine.GetBulgeAt(i))
            custome.SetPoint("ptVertex" + j.ToString, pLine.GetPointAt(i))
        Next
        custome.SetxDataString("sy_Handle", 0, pXSymble.GetHandle())
        custome.EntSetValue()
        XComponentParam.SetEntityDrawOrder(pXSymble.GetCadObj, custome.ObjectID, pXSymble.ComponentType)

        Return custome
    End Function
End Class
