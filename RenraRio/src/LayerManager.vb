' Tracks the layers of an MxDraw drawing in two tables and switches their visibility, lock state
' and contents. Region records come from the project database's borders and are keyed "_" plus id.
' Layers whose name has "_" are attached to the region named by the text after the first
' underscore, and layers named with PubLayer.CptLayer go into a separate component table. The
' constructor fills these tables in that order and then flags which layers hold selected entities.
' Per-floor methods take a component layer's floor from the first digit run in its name, and Start
' and Commit save and restore the current floor's visible layers.
Imports System.Text.RegularExpressions
Imports RaldaZa
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.Layer
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.Utils
Imports MxBase
Imports MxDrawXLib
''' <summary>
''' Each instance holds its own tables and control; the shared helpers use no instance state and
''' take the control they act on as a parameter.
''' </summary>
Public Class LayerManager

    ''' <summary>
    ''' 分组楼层信息
    ''' </summary>
    Private mGroupLayerDic As New Dictionary(Of String, DrawingRegion)

    ''' <summary>
    ''' 楼层构件与基础图形的关系
    ''' </summary>
    Private mCptBaseGraphyDic As New Dictionary(Of String, List(Of Int64))

    ''' <summary>
    ''' 图层与对象对应表。
    ''' </summary>
    Private mCptLayerDic As New Dictionary(Of String, CptLayer)

    ''' <summary>
    ''' The control that every instance method reads and changes; it is set once in the constructor.
    ''' </summary>
    Private mCadObj As AxMxDrawXLib.AxMxDrawX
    ''' <summary>
    ''' Holds the layer names saved by Start for Commit to restore; it is empty until Start runs, so
    ''' Commit alone leaves every managed layer hidden.
    ''' </summary>
    Private mCurrentLays As New List(Of String)

    ''' <summary>
    ''' Sets the shared layer state before layers are read. The layer names are built from DxConst's
    ''' prefixes and each LayerManager keeps its own tables, so there is no shared state to set.
    ''' </summary>
    Public Shared Sub InitGlobelVar()
    End Sub

    Public Sub New(cadObj As AxMxDrawXLib.AxMxDrawX)
        mCadObj = cadObj
        mCadObj.UpdateDisplay()

        ' GetListInfo must run first, because GetGroupLayer attaches layers only to region keys
        ' already in mGroupLayerDic. With floor 0 it also fills mCptBaseGraphyDic for every floor.
        mGroupLayerDic = GetListInfo()
        GetGroupLayer(cadObj)

        ' Runs last because it needs both the region table and the component table to be filled.
        InitHasEntityData()
    End Sub

    Private Sub InitHasEntityData()

        ' The control is made current before selecting, because the selection set is created with
        ' no reference to it.
        mCadObj.MakeCurrentOcx()

        Dim mxbuf = New MxDrawResbufClass()
        Dim codeValue As String = Pub.CodeValue(1005)
        mxbuf.AddStringEx(codeValue, 5020)
        Dim ss As MxDrawSelectionSet = New MxDrawSelectionSetClass()
        ' Selects every entity in the drawing that matches a filter made from Pub.CodeValue(1005)
        ' with type code 5020; only these entities count as data.
        ss.[Select](MCAD_McSelect.mcSelectionSetAll, Nothing, Nothing, mxbuf)

        ' Holds the distinct layer names of the selected entities, so a layer used by many
        ' entities is stored once.
        Dim lays As HashSet(Of String) = New HashSet(Of String)()
        Dim i As Integer
        For i = 0 To ss.Count - 1
            Dim layer As String = CType(ss.Item(i), MxDrawEntity).Layer
            If lays.Contains(layer) = False Then
                lays.Add(layer)
            End If
        Next

        ' A region has data when at least one of its layers holds a selected entity, and the inner
        ' loop stops at the first hit. HasData is only ever set to True here.
        For Each koov As KeyValuePair(Of String, DrawingRegion) In mGroupLayerDic
            For Each name In koov.Value.Layers
                If lays.Contains(name) Then
                    koov.Value.HasData = True
                    Exit For
                End If
            Next
        Next

        ' Component layers are matched by exact name; unmatched layers keep their existing HasData
        ' value.
        For Each item In mCptLayerDic
            If lays.Contains(item.Value.Name) Then
                item.Value.HasData = True
            Else
            End If
        Next
    End Sub

    ''' <summary>
    ''' 主要用于合图，添加分组
    ''' </summary>
    ''' <returns></returns>
    Private Function GetListInfo(Optional ByVal floor As Integer = 0) As Dictionary(Of String, DrawingRegion)
        Dim borders As List(Of RenraRio.DB.Border) = PubModule.m_DbM.ProjectDb.GetAllBorder()
        Dim re As New Dictionary(Of String, DrawingRegion)

        For Each item In borders
            ' Borders with no component types or no floors are skipped. With a non-zero floor,
            ' only borders listing that floor are kept.
            If item.ComponentTypes.Count = 0 Then
                Continue For
            End If

            If (item.FloorNums.Count = 0) Then
                Continue For
            End If

            ' 维两层
            If (floor <> 0) Then
                If item.FloorNums.Contains(floor) = False Then
                    Continue For
                End If
            End If

            Dim info As DrawingInformation = DrawingInformation.Create(item)
            If info Is Nothing Then Continue For

            ' A key has the same "_" & id form that GetGroupLayer builds from a layer name and
            ' IsContainsId builds from an id. A later border that yields an id already present is
            ' skipped, so the first one wins.
            Dim key As String = "_" & info.Id

            If re.ContainsKey(key) Then
                Continue For
            End If

            Dim dwgInfo As New DrawingRegion()

            dwgInfo.Floors = info.FloorNum
            dwgInfo.Types = info.ComponentType
            dwgInfo.Id = info.Id
            dwgInfo.Name = info.Name
            dwgInfo.DwgName = info.DwgName.ToLower
            re.Add(key, dwgInfo)

            '计算分组和项目模型之间的关系表
            If (floor = 0) Then
                For Each type In info.ComponentType
                    Dim typeList As String() = type.Split("、"c)
                    For Each subType In typeList
                        For Each insertfloor In info.FloorNum
                            Dim subKey As String = insertfloor & subType
                            If mCptBaseGraphyDic.ContainsKey(subKey) Then
                                Dim idList As List(Of Int64) = mCptBaseGraphyDic(subKey)
                                If idList.Contains(info.Id) Then Continue For
                                idList.Add(info.Id)
                            Else
                                mCptBaseGraphyDic.Add(subKey, {info.Id}.ToList)
                            End If
                        Next
                    Next
                Next
            Else
                For Each type In info.ComponentType
                    Dim typeList As String() = type.Split("、"c)
                    For Each subType In typeList
                        Dim subKey As String = floor & subType
                        If mCptBaseGraphyDic.ContainsKey(subKey) Then
                            Dim idList As List(Of Int64) = mCptBaseGraphyDic(subKey)
                            If idList.Contains(info.Id) Then Continue For
                            idList.Add(info.Id)
                        Else
                            mCptBaseGraphyDic.Add(subKey, {info.Id}.ToList)
                        End If
                    Next
                Next
            End If

        Next
        Return re
    End Function

    ''' <summary>
    ''' 获取分组图层信息
    ''' </summary>
    ''' <param name="cadObj"></param>
    ''' <param name="floor"></param>
    Private Sub GetGroupLayer(cadObj As AxMxDrawXLib.AxMxDrawX, Optional ByVal floor As Integer = 0)
        Dim db As MxDrawDatabase = cadObj.GetDatabase()
        Dim iter As MxDrawLayerTableIterator = db.GetLayerTable().NewIterator()
        ' The whole layer table is walked, and every branch must call iter.Step before Continue
        ' While, or the loop would not advance.
        iter.Start(True, True)

        While Not iter.Done
            Dim layerRecord As MxDrawLayerTableRecord = iter.GetRecord()
            Dim layerName As String = layerRecord.Name

            ' Names without "_", and the floor-0 stair layer, are treated as component layers and all of them are unlocked.
            ' Names with "_" are matched to a region by the text after the first underscore.
            If Not layerName.Contains("_") OrElse layerName = "0层_楼梯坡道" Then
                layerRecord.IsLocked = False
                If (layerName.Contains(PubLayer.CptLayer) OrElse layerName = "0层_楼梯坡道") Then
                    ' A component layer whose name yields floor 0 (no digits, or a number of 0) is
                    ' switched on but left out of mCptLayerDic, so no per-floor method touches it.
                    ' The stair layer is the exception and is registered.
                    If (GetFloorByLayer(layerName) = 0 AndAlso layerName <> "0层_楼梯坡道") Then
                        layerRecord.IsOff = False
                        iter.Step(True, True)
                        Continue While
                    End If
                    mCptLayerDic.Add(layerName, New CptLayer(layerRecord))
                End If

            ElseIf (layerName.Contains("_")) Then
                ' Split cuts at every underscore, so the key is the text between the first and
                ' second one: "P_42_Q" gives "_42". Layers whose key matches no region are left
                ' untouched, including their lock state.
                Dim layerInfo = layerName.Split("_"c)
                Dim key = "_" & layerInfo(1)

                If Not mGroupLayerDic.ContainsKey(key) Then
                    iter.Step(True, True)
                    Continue While
                End If

                Dim layerData = mGroupLayerDic(key)
                layerData.AddLayer(layerRecord)

                ' 第一个_后面的是ID。
            End If
            iter.Step(True, True)
        End While
    End Sub

    Public Sub SetAllLayerVisible(cptBn As Boolean, baseGraphyBn As Boolean)
        ' Region layers take baseGraphyBn and component layers take cptBn; layers that are in
        ' neither table are not changed.
        For Each item In mGroupLayerDic
            For Each layer As String In item.Value.Layers
                LayerOperate.SetLayerVisible(mCadObj, layer, baseGraphyBn)
            Next
        Next

        For Each item In mCptLayerDic
            LayerOperate.SetLayerVisible(mCadObj, item.Value.Name, cptBn)
        Next
    End Sub

    Public Sub SetAllBaseLayerVisible(baseGraphyBn As Boolean)
        For Each item In mGroupLayerDic
            For Each layer As String In item.Value.Layers
                LayerOperate.SetLayerVisible(mCadObj, layer, baseGraphyBn)
            Next
        Next
    End Sub

    Public Sub SetAllCptLayerVisible(cptBn As Boolean)
        For Each item In mCptLayerDic
            LayerOperate.SetLayerVisible(mCadObj, item.Value.Name, cptBn)
        Next
    End Sub

    ''' <summary>
    ''' 设置分组中的所有图层的可见性
    ''' </summary>
    ''' <param name="idGroup"></param>
    ''' <param name="bn"></param>
    Public Sub SetLayerVisible(ByVal idGroup As DrawingRegion, ByVal bn As Boolean)
        For Each item In idGroup.Layers
            LayerOperate.SetLayerVisible(mCadObj, item, bn)
        Next
    End Sub

    Public Sub SetLayerVisible(layer As String, bn As Boolean)
        LayerOperate.SetLayerVisible(mCadObj, layer, bn)
    End Sub

    ''' <summary>
    ''' 设置图图层可见性
    ''' </summary>
    ''' <param name="floor"></param>
    ''' <param name="cptBn">设置构件是否可见</param>
    ''' <param name="baseGraphBn">设置基础图形是否可见</param>
    Public Sub SetLayerVisible(floor As Integer, cptBn As Boolean, baseGraphBn As Boolean, Optional isSetCpt As Boolean = True, Optional isSetBase As Boolean = True)
        If (isSetBase) Then
            ' A region is switched as a whole when its floor list contains the floor, so a region
            ' on floors 2 and 3 changes for either floor.
            For Each item In mGroupLayerDic
                If Not item.Value.Floors.Contains(floor) Then
                    Continue For
                End If

                SetLayerVisible(item.Value, baseGraphBn)
            Next
        End If

        If (isSetCpt) Then
            For Each item In mCptLayerDic
                ' A name whose first digit run is 12 matches floor 12 only, not floor 1.
                Dim layerFloor As Integer = GetFloorByLayer(item.Value.Name)
                If layerFloor = floor Then
                    SetLayerVisible(item.Value.Name, cptBn)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' 获取独立基础所在楼层
    ''' </summary>
    ''' <returns></returns>
    Public Function GetIndependentFoundationFloor() As Integer
        For Each item In mGroupLayerDic
            ' The first region found whose type list contains that type decides the result, and
            ' the first floor in its list is returned.
            If item.Value.Types.Contains("独立基础") Then
                Return item.Value.Floors.Item(0)
            End If
        Next

        ' 如果没有独立基础，则返回最底层
        Return PubModule.m_DbM.FloorManager.BottomFloor.Num
    End Function

    ''' <summary>
    ''' 获取当前可见的图层
    ''' </summary>
    ''' <returns></returns>
    Public Function GetCurrentFloorVisibleLayer() As List(Of String)
        Dim re As New List(Of String)()
        ' The floor is taken from ActivityFloor in the project database, not from any value kept
        ' in this class.
        Dim curfloor As Integer = PubModule.m_DbM.ProjectDb.ActivityFloor

        '先将所有构建图层遍历一遍。
        For Each item In mCptLayerDic
            '可见的图层才需要判断。
            If (item.Value.IsOff = True) Then
                Continue For
            End If

            '与当前楼层相同的图层才是要显示的。
            Dim layerFloor As Integer = GetFloorByLayer(item.Value.Name)
            If layerFloor = curfloor Then
                re.Add(item.Value.Name)
            End If
        Next

        '遍历所有分组图层
        For Each item In mGroupLayerDic
            ' Regions are tested by their IsShow flag rather than by layer state; a shown region
            ' on the current floor adds all of its layers.
            If item.Value.IsShow = False Then
                Continue For
            End If

            If Not item.Value.Floors.Contains(curfloor) Then
                Continue For
            End If

            For Each layer As String In item.Value.Layers
                re.Add(layer)
            Next
        Next
        Return re
    End Function

    ''' <summary>
    ''' 获取当前楼层的所有可见的基础图形
    ''' </summary>
    ''' <returns></returns>
    Public Function GetCurrentFloorBaseLayer(ByVal isShow As Boolean, ByVal isLocked As Boolean) As List(Of DrawingRegion)
        Dim re As New List(Of DrawingRegion)
        Dim curfloor As Integer = PubModule.m_DbM.ProjectDb.ActivityFloor

        For Each item In mGroupLayerDic
            ' Both flags must match exactly, so a request for shown, unlocked regions leaves out
            ' shown regions that are locked.
            If item.Value.IsShow <> isShow Then
                Continue For
            End If

            If item.Value.IsLocked <> isLocked Then
                Continue For
            End If

            If Not item.Value.Floors.Contains(curfloor) Then
                Continue For
            End If

            re.Add(item.Value)
        Next
        Return re

    End Function
    Public Sub SetCurrentFloorBaseLayer(ByVal listLayer As List(Of DrawingRegion), ByVal isShow As Boolean, ByVal isLocked As Boolean)
        For Each item In listLayer
            ' For each region, the lock state is applied before visibility, in list order.
            item.SetLocked(isLocked)
            item.SetVisible(isShow)
        Next
    End Sub

    ''' <summary>
    ''' 根据图层获取其所在的楼层
    ''' </summary>
    ''' <param name="layer"></param>
    ''' <returns></returns>
    Public Shared Function GetFloorByLayer(ByVal layer As String) As Integer
        ' Takes the first run of digits, so "12层柱" gives 12. A name without digits gives an empty
        ' match and returns 0. A digit run beyond the Integer range makes CInt throw.
        Dim value As String = Regex.Match(layer, "\d+").Value
        If (IsNumeric(value)) Then
            Return CInt(value)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' 根据图层获取其所属的类型。
    ''' </summary>
    ''' <param name="layer">待获取的图层名称</param>
    ''' <returns></returns>
    Public Shared Function GetTypeByLayer(layer As String) As String
        ' Splitting at digit runs gives exactly two parts only when the name has one digit run,
        ' and the part after it is returned: "3层柱" gives "层柱". Names with no digits, or with
        ' several digit runs, give Nothing.
        Dim strs As String() = Regex.Split(layer, "\d+")
        If (strs.Length <> 2) Then Return Nothing
        Return strs(1)
    End Function

    ''' <summary>
    ''' 获取所有的可视分组
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property DrawingRegionDic() As Dictionary(Of String, DrawingRegion)
        Get
            ' The live dictionary is returned, so a caller that adds or removes entries changes
            ' this manager's state.
            Return mGroupLayerDic
        End Get
    End Property

    ''' <summary>
    ''' 获取所有构件类型与图层类型
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property CptLayerDic() As Dictionary(Of String, CptLayer)
        Get
            ' Returns the live table, as DrawingRegionDic does.
            Return mCptLayerDic
        End Get
    End Property

    ''' <summary>
    ''' 通过id判断可视分组信息
    ''' </summary>
    ''' <param name="id"></param>
    ''' <returns></returns>
    Public Function IsContainsId(id As Long, Optional ByRef idGroup As DrawingRegion = Nothing) As Boolean
        Dim key As String = "_" & id
        ' idGroup is assigned only when the key exists; when the function returns False, idGroup
        ' keeps whatever the caller passed in.
        If Not mGroupLayerDic.ContainsKey(key) Then Return False
        idGroup = mGroupLayerDic(key)
        Return True
    End Function

    ''' <summary>
    ''' 通过类型和楼层获取所有的可视分组
    ''' </summary>
    ''' <param name="floorNum"></param>
    ''' <param name="type"></param>
    ''' <returns></returns>
    Public Function GetIDGroups(floorNum As Integer, type As String) As List(Of DrawingRegion)
        Dim key As String = floorNum & type
        ' Returns Nothing, not an empty list, when the key is unknown or when none of its ids
        ' still has a region, so callers must test for Nothing.
        If Not mCptBaseGraphyDic.ContainsKey(key) Then Return Nothing
        Dim idList As List(Of Int64) = mCptBaseGraphyDic(key)

        Dim groups As New List(Of DrawingRegion)
        For Each id In idList
            Dim group As DrawingRegion = Nothing
            If Not IsContainsId(id, group) Then
                Continue For
            End If
            groups.Add(group)
        Next
        If groups.Count = 0 Then Return Nothing
        Return groups
    End Function

    ''' <summary>
    ''' 开始
    ''' </summary>
    Public Sub Start()
        ' Saves the current floor's visible layers so that Commit can put back exactly these after
        ' other calls have changed visibility.
        mCurrentLays = GetCurrentFloorVisibleLayer()
    End Sub

    ''' <summary>
    ''' 结束
    ''' </summary>
    Public Sub Commit()
        ' Every managed layer is hidden first and then the saved names are shown again; layers
        ' outside both tables keep whatever state they had.
        SetAllLayerVisible(False, False)

        For Each lay In mCurrentLays
            SetLayerVisible(lay, True)
        Next

        mCadObj.UpdateDisplay()
    End Sub

    ''' <summary>
    ''' 根据id显示构件
    ''' </summary>
    ''' <param name="targetCadObj"></param>
    ''' <param name="drawId"></param>
    Public Shared Sub SetLayerVisibleById(targetCadObj As AxMxDrawXLib.AxMxDrawX, drawId As Int64)

        Dim neLays As New HashSet(Of String)
        ' Layers in this set keep their current on/off state.
        neLays.Add("钢筋_Table")

        Dim db As MxDrawDatabase = targetCadObj.GetDatabase()
        Dim iter As MxDrawLayerTableIterator = db.GetLayerTable().NewIterator()
        iter.Start(True, True)

        Dim selfEqual As String = "_" & drawId

        While Not iter.Done
            Dim layerRecord As MxDrawLayerTableRecord = iter.GetRecord()
            '默认情况下构建图层全部隐藏。

            If (layerRecord.Name = "所有构件") Then
                ' This layer is always switched on, whatever the id.
                layerRecord.IsOff = False
                iter.Step(True, True)
                Continue While
            End If
            If (neLays.Contains(layerRecord.Name)) Then
                iter.Step(True, True)
                Continue While
            End If
            '分组的id 和当前id相同，则显示该图层。
            If Regex.IsMatch(layerRecord.Name, selfEqual & "(?!\d)") Then
                ' Every other layer whose name has "_" plus the id, not followed by another digit,
                ' is shown, and all the rest are hidden.
                layerRecord.IsOff = False
            Else
                layerRecord.IsOff = True
            End If
            iter.Step(True, True)
        End While
        targetCadObj.UpdateDisplay()
        ' The display is refreshed and zoomed to extents so that the shown layers fill the view.
        targetCadObj.ZoomAll()
    End Sub

    ''' <summary>
    ''' 删除指定分组id中的所有图元
    ''' </summary>
    Public Shared Function DeleteEntitys(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal id As Int64) As Boolean
        ' GetLayersByPrifix gives a comma-separated list of names, which the next line filters and
        ' passes on as one string.
        Dim layers As String = LayerOperate.GetLayersByPrifix(cadObj, "_" & id)
        ' Only names where the id is not followed by another digit, so id 4 leaves the layers of 42.
        If layers IsNot Nothing Then layers = String.Join(",", layers.Split(","c).Where(Function(n) Regex.IsMatch(n, "_" & id & "(?!\d)")))
        ' Entities are erased first. The loop below then removes only matching layers for which
        ' MxCustomMethod.IsUselessLayer returns True.
        DeleteEntitysByLayers(cadObj, layers)

        Dim db As MxDrawDatabase = cadObj.GetDatabase()
        Dim iter As MxDrawLayerTableIterator = db.GetLayerTable().NewIterator()

        Dim contain As String = "_" & id

        While Not (iter.Done)
            Dim layerRecord As MxDrawLayerTableRecord = iter.GetRecord()

            If Regex.IsMatch(layerRecord.Name, contain & "(?!\d)") Then
                If MxCustomMethod.IsUselessLayer(cadObj, layerRecord.Name) Then
                    layerRecord.Erase()
                End If
            End If

            iter.Step(True, True)

        End While
        ' Returns True whatever was erased.
        Return True
    End Function

    Private Shared Function DeleteEntitysByLayers(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal layers As String) As Boolean
        ' The control is made current first, because GraphicFilter.GetAllEntity is given no
        ' control.
        cadObj.MakeCurrentOcx()
        ' A null or empty list returns False without touching the drawing, while a filter that
        ' finds nothing returns True.
        If String.IsNullOrEmpty(layers) Then Return False
        Dim es As MxDrawEntity() = GraphicFilter.GetAllEntity(layers, Nothing, False)
        If es Is Nothing Then Return True
        For Each e As MxDrawEntity In es
            e.Erase()
        Next
        cadObj.UpdateDisplay()
        Return True
    End Function
End Class
