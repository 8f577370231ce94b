' Builds floor slab outlines for the active floor from beam, core wall and column instances, then
' turns each outline into a Board whose thickness and settlement come from the floor's board
' settings and its hatch regions. GetCptEagle gathers beam and wall centre lines into the shared
' mgr, adds short zero-width connector lines, and emits extended edges. GetBoardEages feeds those
' edges to BoardClass and indexes the closed outlines in mBoradBox. RemoveBoardProfile or
' ClickCreateBoradGetHandle then drops, recuts or merges the outlines against columns, beams,
' walls and holes. InitData must run first because it loads ExpendLen and the column index that
' every later step queries.
Imports BelneVia
Imports BelneVia.Geometry
Imports BelneVia.Box
Imports RaldaZa
Imports RaldaZa.MxBase
Imports MxDrawXLib
Imports RaldaZa.MxBase.MxMath
Imports RenraRio
Imports RenraRio.DB
Imports CxFmLib.XComponentFactory
Imports ZenriRen

Namespace CxFmLib
Partial Public Class BuilderBoard
    Inherits RecoBase
    ''' <summary>
    ''' Box index of column outlines, filled by InitData. IsInColumn, RemovereDundantBoard and
    ''' GetCptEagle query it. It is Shared, so all instances see the last floor initialised.
    ''' </summary>
    Public Shared mColumnBox As BoxManager
    Private mBoxEntityArry As BoxEntityArry
    ''' <summary>
    ''' Candidate board outlines from GetBoardEages. RemoveBoardProfile and
    ''' ClickCreateBoradGetHandle rewrite entries with SetMxEntity or drop them with Erased.
    ''' </summary>
    Public mBoradBox As BoxManager

    Private ReadOnly entityTypeAppName As String = ModStdCommandCm.XDATA_ENTITY
    ''' <summary>
    ''' Read once per instance. It is compared with edgeModeAssociate and edgeModeIntersection, and
    ''' any other value takes the third ("else") handling path throughout the class.
    ''' </summary>
    Public CreateBoardRule As String = m_DbM.ProjectDefaultDb.Parameter(BuildParameter.CreateBoardRule).AsString
    Private BuildWay As String = m_DbM.ProjectDefaultDb.Parameter(BuildParameter.BuildWay).AsString ' 建模方法

    ''' <summary>
    ''' Shared index of TempCurve beam and wall centre lines plus zero-width connectors, rebuilt by
    ''' GetCptEagle. It outlives the instance so that repeated clicks on the same floor and build
    ''' way can reuse it.
    ''' </summary>
    Public Shared mgr As BoxManager
    ''' <summary>
    ''' Full-width copies of oblique beams and walls, collected by AddObliqueProfile in associate
    ''' mode. ReplaceWidth later adds them to mgr.
    ''' </summary>
    Public Shared ObliqueProfileList As New List(Of TempCurve)
    ''' <summary>
    ''' Floor number mgr was last built for. Together with BuildWayAgo it decides whether a click
    ''' forces a rebuild.
    ''' </summary>
    Public Shared FloorNum As Integer
    ''' <summary>
    ''' A centre line plus a width, with the outline derived by offsetting Width/2 to each side. A
    ''' Width of 0 marks helper lines, which the beam and wall containment tests skip.
    ''' </summary>
    Public Class TempCurve
        Inherits ApiObject
        Private _Profile As MxDrawPolyline
        Private _Location As MxDrawPolyline
        Public Width As Double
        Public Sub New()
            MyBase.SetApiObjctDefautId()
        End Sub
        Public ReadOnly Property Profile As MxDrawPolyline  ' 楼板边界
            Get
                If _Profile Is Nothing Then
                    _Profile = XComponentParam.GetOffsetProfile(Location, Width / 2)
                End If
                Return _Profile
            End Get
        End Property
        Public Property Location As MxDrawPolyline ' 楼板定位线条
            Get
                Return _Location
            End Get
            Set(value As MxDrawPolyline)
                ' The first assignment leaves the outline to be computed lazily, because GetBeam
                ' and GetCoreWall set Width after Location. Later assignments (Reverse, merging,
                ' extending) recompute it at once with the Width current at that moment.
                If _Location Is Nothing Then
                    _Location = value
                Else
                    _Location = value
                    _Profile = XComponentParam.GetOffsetProfile(Location, Width / 2)
                End If
            End Set
        End Property
        Public ReadOnly Property IsArc As Boolean
            Get
                ' Only the bulge of the first segment is examined, so a polyline whose arc is in a
                ' later segment reports False.
                If Not Location.GetBulgeAt(0) = 0.0 Then
                    Return True
                End If
                Return False
            End Get
        End Property
        Public ReadOnly Property StartPt As MxDrawPoint
            Get
                Return Location.GetStartPoint()
            End Get
        End Property
        Public ReadOnly Property EndPt As MxDrawPoint
            Get
                Return Location.GetEndPoint()
            End Get
        End Property
        Public Sub Reverse()
            ' Goes through the Location setter, so the outline is recomputed. GetCptEagle uses
            ' this to make StartPt face a column.
            Me.Location = MxBase.MxMath.PolylineUtil.Reverse(Me.Location)
        End Sub

        Protected Overrides Function GetBoundingBox() As MxDrawPoints
            ' The box comes from the offset outline, not the centre line, so box queries find
            ' curves whose widths overlap.
            Return Me.Profile.GetBoundingBox2()
        End Function
        Public Overrides Function Copy(Optional isDeep As Boolean = False) As Geometry.ApiObject
            ' TempCurve instances are never copied; callers get Nothing.
            Return Nothing
        End Function
    End Class


    Public mMgrBoardSet As MgrBoardSet
    ''' <summary>
    ''' Wraps the floor's board setting items. An item's list index is the value GetMaxShade stores
    ''' on each hatch outline and IsShadeProfie reads back.
    ''' </summary>
    Public Class MgrBoardSet
        Private listBoardSet As List(Of BoardSettingItem)
        Public ReadOnly Property IsNull As Boolean
            Get
                ' An empty list makes IsShadeProfie return False. As a result, GetSedimentation
                ' and GetDefaultThick are only reached with a non-empty list.
                Return listBoardSet.Count = 0
            End Get
        End Property
        Sub New(floor As Integer)
            Me.listBoardSet = m_DbM.ProjectDb.ProjectSet.BoardProperty.GetBoardSettingItem(floor)
        End Sub
        ReadOnly Property Items As List(Of BoardSettingItem)
            Get
                Return listBoardSet
            End Get
        End Property
        Public Function GetSedimentation(index As Integer) As Double ' 获取沉降
            ' No empty check here; the index must come from IsShadeProfie.
            Return Me.listBoardSet(index).Sedimentation
        End Function

        Public Function GetShadeSedimentation(index As Integer) As Double ' 获取沉降
            ' Callers pass 0 for profiles outside every hatch region. The result is 0 with no
            ' settings, otherwise the first item's ShadeSedimentation.
            If IsNull Then
                Return 0
            Else
                Return Me.listBoardSet(index).ShadeSedimentation
            End If
        End Function
        ' 获取本楼层板厚
        Public ReadOnly Property FloorDefaultThick As Integer
            Get
                ' With no settings for the floor, the default is 100; otherwise it is the first
                ' item's Thick.
                If Me.IsNull Then
                    Return 100
                Else
                    Return Me.listBoardSet(0).Thick
                End If
            End Get
        End Property
        Public Function GetDefaultThick(index As Integer) As Integer
            ' A ShadeThick of 0 counts as unset. For example, Thick 120 with ShadeThick 0 gives
            ' 120, while ShadeThick 150 gives 150.
            If listBoardSet(index).ShadeThick = 0 Then
                Return Me.listBoardSet(index).Thick
            Else
                Return listBoardSet(index).ShadeThick
            End If
        End Function
    End Class

    Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Returns True for the first hatch region that fully contains the profile; profiles only
    ''' partly inside a region do not count. paramIndex receives the setting index GetMaxShade wrote
    ''' under XDATA_SHADE_SETTING_INDEX and is left untouched when the result is False.
    ''' </summary>
    Public Function IsShadeProfie(listMaxShadeClose As List(Of MxDrawPolyline), ByVal profile As MxDrawPolyline, ByRef paramIndex As Integer) As Boolean
        If Me.mMgrBoardSet.IsNull Then Return False
        For Each maxShape As MxDrawPolyline In listMaxShadeClose
            If Not MxBase.MxMath.PolylineUtil.IsContains(maxShape, profile) Then
                Continue For
            Else
                paramIndex = maxShape.GetxDataLong2(XDATA_SHADE_SETTING_INDEX, 0)
                Return True
            End If
        Next
        Return False
    End Function


    Public Shared BuildWayAgo As String ' 上一次执行的建模方法
    ''' <summary>
    ''' Loads ExpendLen and the column index. It returns False when the floor's layer is absent, and
    ''' both callers then return Nothing.
    ''' </summary>
    Public Function InitData() As Boolean
        ExpendLen = m_DbM.ProjectDefaultDb.Parameter(BuildParameter.ExpendLen).AsDouble
        Dim layerName As String = XComponentName.Column & mFloorNum & XComponentName.Beam
        ' The layer key is the Column name, the floor number and the Beam name concatenated.
        If Not m_DbM.LayerManage.CptLayerDic.ContainsKey(layerName) Then Return False

        ' Column geometry is read while the component drawing is current.
        m_DbM.CptCadObj.MakeCurrentOcx()
        '得到柱子信息
        Dim listIns As List(Of XDbInstance.XInstance) = m_DbM.MxDraw.GetXInstace(XComponentName.Column, mFloorNum)
        Dim listColumn As New List(Of MxDrawPolyline)

        For Each tempins In listIns
            Dim tempEntExpl As MxDrawPolyline = tempins.GetGeometry()
            ' Circular columns stay out of the column index, so they never cause an outline to be
            ' discarded as lying inside a column.
            If PolylineUtil.IsCircle(tempEntExpl) Then
                Continue For
            End If
            listColumn.Add(tempEntExpl)
        Next
        ' With no usable columns, an empty grid of 5000-unit cells over the drawing bounds is used
        ' instead. Later FiltleByBox calls still work and simply find nothing.
        If listColumn.Count = 0 Then
            Dim bnd As MxDrawPoints = MxCustomMethod.GetMxDbBound(m_DbM.CptCadObj)
            Dim arry2(,) As CxBox = CxBoxUtity.GetSplitBoxs3(bnd.Item(0), bnd.Item(1), 5000)
            Me.mColumnBox = New BoxManager(arry2)
        Else
            Me.mColumnBox = CxBoxUtity.CreateBoxManager(listColumn)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Order matters here. InitData comes first, GetCptEagle builds mgr and the edge collection,
    ''' GetBoardEages builds mBoradBox, and RemoveBoardProfile filters it. One Board is then created
    ''' per remaining outline.
    ''' </summary>
    Public Overrides Function GetHandle() As CxDrawHandle
        If Not InitData() Then Return Nothing
        '得到轮廓线集合
        Dim boardProfileCol As Collection = GetCptEagle()

        If Not GetBoardEages(boardProfileCol) Then Return Nothing

        Dim BeamWallCol As Collection = RemoveBoardProfile()

        Dim _Handle As New BoardHandle

        ' mMgrBoardSet must exist before GetMaxShade, which iterates its items.
        mMgrBoardSet = New MgrBoardSet(mFloorNum)
        Dim classname As String = XComponentName.BoardDim
        Dim thick As Integer = mMgrBoardSet.FloorDefaultThick   '本楼层板的厚度
        '先拿到所有的阴影线的区域，
        ' 或据图块的位置，得到相交的阴影线，即为图块所在阴影线的编号，根据编号去找对应板设置中阴影线设置，根据对应的阴影线设置中板的默认厚度与阴影的厚度大小来确定 所创建板的厚度
        Dim listMaxShadeClose As List(Of MxDrawPolyline) = Me.GetMaxShade()
        ' GetMaxShade leaves the component drawing current, so the active drawing is made current
        ' again before boards are created.
        m_DbM.ActivityCadObj.MakeCurrentOcx()
        For Each profile As MxDrawPolyline In BeamWallCol

            Dim bdd As New BoardDim(classname)
            ' Each board starts from the floor default; a containing hatch region overrides both
            ' thickness and settlement.
            bdd.Thick = thick
            Dim board As New Board


            Dim setIndex As Integer
            ' setIndex is the settings index of the containing hatch region. For example, if index
            ' 2 has Thick 120 and ShadeThick 150, the board gets 150 and item 2's Sedimentation.
            If IsShadeProfie(listMaxShadeClose, profile, setIndex) Then
                bdd.Thick = mMgrBoardSet.GetDefaultThick(setIndex)
                board.Sedimentation = mMgrBoardSet.GetSedimentation(setIndex)
            Else
                ' Outside every hatch region, settlement comes from the first setting's
                ' ShadeSedimentation, or 0 when the floor has no settings.
                board.Sedimentation = mMgrBoardSet.GetShadeSedimentation(0)
            End If
            Try
                ' Collinear vertices within 1.0 are merged. An exception in merging or in building
                ' the geometry skips only this outline, which is then not added.
                Dim byprofile As MxDrawPolyline = PolylineUtil.MergeColinearPoint(profile, 1.0)
                board.Geometry = New BelneVia.Geometry.CxSpecial(byprofile)
            Catch ex As Exception
                Continue For
            End Try
            board.BoardDim = bdd
            _Handle.Add(board)
        Next
        Return _Handle
    End Function

    ''' <summary>
    ''' Set in InitData. JoinTheCollection uses it to extend straight edges, and the connector code
    ''' uses it as the minimum gap worth bridging.
    ''' </summary>
    Private ExpendLen As Double
    ''' <summary>
    ''' Builds at most one board: the first outline in mBoradBox, with three or more vertices, that
    ''' contains the clicked point within 1.0. It returns Nothing when no outline qualifies, when
    ''' the matched outline is a hole, or when InitData or GetBoardEages fails.
    ''' </summary>
    Public Function ClickCreateBoradGetHandle(ByVal inputpt As MxDrawPoint) As CxDrawHandle


        Dim boardProfileCol As New Collection  '轮廓线集合
        ' 如果是第一次单击创建，则需要初始化所有数据，
        '                  单击创建第二及以上，则只初始化创建楼板所需的边（计算模式设置为不合并时，则每次单击都方便）
        If mgr Is Nothing OrElse mgr.ColumnLength = 0 OrElse (FloorNum <> m_UiM.ActivityFloorNode.FloorLevel.Num) OrElse BuildWayAgo <> Me.BuildWay Then
            If Not InitData() Then Return Nothing
            ' GetCptEagle already calls JoinTheCollection internally, so both branches end with
            ' edges from mgr.
            boardProfileCol = GetCptEagle()  '得到轮廓线集合
            FloorNum = m_UiM.ActivityFloorNode.FloorLevel.Num
            BuildWayAgo = Me.BuildWay
        Else
            JoinTheCollection(boardProfileCol)
        End If


        ' mBoradBox is rebuilt on every click, including the reuse path.
        If Not GetBoardEages(boardProfileCol) Then Return Nothing '得到楼板最小轮廓边界
        For Each boradEntEx As TalteTro In mBoradBox.GetAll(False) ' 依次遍历所有 Curve 曲线信息，整理单击点附近的最小扩内轮廓
            Dim boradPl As MxDrawPolyline = boradEntEx.Entity
            ' Fewer than three vertices cannot enclose the click.
            If boradPl.NumVerts < 3 Then
                Continue For
            End If
            Dim boardHandle As New BoardHandle
            If PolylineUtil.IsPointInPolygon2(inputpt, boradPl, 1.0) Then '搜索到位于单击点所在的最小的轮廓；
                ' The default CalculateArea of True also rejects outlines that are 80% or more
                ' covered, not only fully contained ones.
                If IsInColumn(boradPl) OrElse IsInBeamOrCorewall(boradPl) Then ' 如果该轮廓已经处于框架梁内则不创建
                    Continue For
                End If
                ' 选择关联计算模式， 2016年09月22日修改 ‘计算楼板’后，后续第二个单击创建不能创建模型 mantis edu15318
                If Me.CreateBoardRule = MxBase.MxGraphic.DrawModeConstants.edgeModeAssociate Then ' 如果是关联，则需要重新寻找内部轮廓的最小环，因为第一次搜索的是当时所有 范围信息的最小使用
                    Dim listByRemoveRedundant As List(Of MxDrawPolyline) = RemovereDundantBoard(boradPl)
                    If listByRemoveRedundant.Count = 1 Then
                        boradPl = listByRemoveRedundant.Item(0)
                    ElseIf listByRemoveRedundant.Count > 1 Then
                        For Each tempHoleProfile As MxDrawPolyline In listByRemoveRedundant
                            ' Columns are tested by containment only here (CalculateArea False).
                            If IsInColumn(tempHoleProfile, False) OrElse IsInBeamOrCorewall(tempHoleProfile) Then Continue For ' 单击创建时，只考虑创建 带洞口的模式
                            If IsBoardHole(tempHoleProfile) Then
                                Continue For
                            Else
                                If MxBase.MxMath.PolylineUtil.IsPointInPolygon2(inputpt, tempHoleProfile, 1.0) Then
                                    boradPl = tempHoleProfile
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    ' Writes the refined outline back into mBoradBox.
                    boradEntEx.SetMxEntity((boradPl))
                ElseIf Me.CreateBoardRule <> MxBase.MxGraphic.DrawModeConstants.edgeModeIntersection Then
                    '如果是不关联，则还需要考虑是否与房间重叠
                    Dim DeleteOverlapBoardPl As MxDrawPolyline = DeleteOverlapBoard1(boradEntEx)
                    If Not DeleteOverlapBoardPl Is Nothing Then
                        boradPl = DeleteOverlapBoardPl
                    End If
                End If
                ' A hole ends the search: leaving the loop reaches Return Nothing.
                If IsBoardHole(boradPl) Then
                    Exit For
                Else
                    '创建单块板
                    mMgrBoardSet = New MgrBoardSet(mFloorNum)
                    Dim classname As String = XComponentName.BoardDim
                    Dim thick As Integer = mMgrBoardSet.FloorDefaultThick   '本楼层板的厚度
                    '先拿到所有的阴影线的区域，
                    ' 或据图块的位置，得到相交的阴影线，即为图块所在阴影线的编号，根据编号去找对应板设置中阴影线设置，根据对应的阴影线设置中板的默认厚度与阴影的厚度大小来确定 所创建板的厚度
                    Dim listMaxShadeClose As List(Of MxDrawPolyline) = Me.GetMaxShade()
                    m_DbM.ActivityCadObj.MakeCurrentOcx()


                    Dim bdd As New BoardDim(classname)
                    bdd.Thick = thick
                    Dim board As New Board

                    Dim setIndex As Integer
                    If IsShadeProfie(listMaxShadeClose, boradPl, setIndex) Then
                        bdd.Thick = mMgrBoardSet.GetDefaultThick(setIndex)
                        board.Sedimentation = mMgrBoardSet.GetSedimentation(setIndex)
                    Else
                        board.Sedimentation = mMgrBoardSet.GetShadeSedimentation(0)
                    End If
                    ' Unlike GetHandle, exceptions from merging here are not caught.
                    boradPl = PolylineUtil.MergeColinearPoint(boradPl, 1.0)
                    board.Geometry = New BelneVia.Geometry.CxSpecial(boradPl)
                    board.BoardDim = bdd
                    boardHandle.Add(board)
                    Return boardHandle
                End If
            End If
        Next
        Return Nothing
    End Function

    '计算 Cpt 层中 C-A 层中所有 Curve 曲线元素
    Public Function GetBoardEages(ByVal boardProfileCol As Collection) As Boolean
        Dim IsNeedbjhoun As Boolean = True
        If Me.CreateBoardRule = MxBase.MxGraphic.DrawModeConstants.edgeModeIntersection Then
            ' Overwrites the width that JoinTheCollection stored under XDATA with 0 before the
            ' edges reach BoardClass.GetBoard.
            For Each pl As MxDrawEntity In boardProfileCol
                pl.SetxDataDouble(ModStdCommCad.XDATA, 0, 0.0)
            Next
        ElseIf Me.CreateBoardRule = MxBase.MxGraphic.DrawModeConstants.edgeModeAssociate Then
            IsNeedbjhoun = False
        End If
        Dim boardObj As New BoardClass
        Dim listByCloseCurve As List(Of MxDrawPolyline) = boardObj.GetBoard(boardProfileCol, IsNeedbjhoun)
        If listByCloseCurve Is Nothing OrElse listByCloseCurve.Count = 0 Then Return False

        '2016年09月15日修正  mantis1766: 不关联时创建不出楼板
        If Me.CreateBoardRule = MxBase.MxGraphic.DrawModeConstants.edgeModeAssociate Then
            ' Arc outlines are split only in associate mode.
            Me.SegmentationCurve(listByCloseCurve) 'mantis-122 当创建转换层板时,暗梁未处理 暗梁跨中问题
        End If
        ' Replaces mBoradBox entirely with the new outlines.
        mBoradBox = CxBoxUtity.CreateBoxManager(listByCloseCurve)
        Return True
    End Function

    ''' <summary>
    ''' Each closed curve with at least one arc segment is replaced by the pieces GetMultiMinArea
    ''' returns for it alone. Straight-only curves stay as they are.
    ''' </summary>
    Private Sub SegmentationCurve(listClose As List(Of MxDrawPolyline))
        Dim listTouCurve As New List(Of MxDrawPolyline)
        Dim listTouResult As New List(Of MxDrawPolyline)
        For Each tempPl As MxDrawPolyline In listClose
            Dim num As Integer = tempPl.NumVerts - 1
            For profileIndex As Integer = 0 To num
                If Not tempPl.GetBulgeAt(profileIndex) = 0.0 Then

                    Dim _listClose As List(Of MxDrawPolyline) = ZenriRen.CloseClass.GetMultiMinArea(New MxDrawPolyline() {tempPl})
                    listTouCurve.Add(tempPl)
                    For Each tempCurve As MxDrawPolyline In _listClose
                        listTouResult.Add(tempCurve)
                    Next
                    ' A curve is split once even when it has several arc segments.
                    Exit For
                End If
            Next
        Next
        ' Removal and addition happen after the loop, because changing a List(Of T) while
        ' enumerating it with For Each throws InvalidOperationException.
        For Each pl As MxDrawPolyline In listTouCurve
            listClose.Remove(pl)
        Next
        For Each pl As MxDrawPolyline In listTouResult
            listClose.Add(pl)
        Next
    End Sub

    ''' <summary>
    ''' 1.1	其中有被粗 梁、暗梁覆盖的线 2.1	其中已经有2个线条完全重合了，那么覆盖Q的线，
    ''' 与Q没有公共部分，与Q有公共部分的不算
    ''' </summary>
    Private Function RemoveBoardProfile() As Collection
        Dim boardProfileCol As New Collection
        ' Must run before the tests below. It adds the full-width oblique curves to mgr, which so
        ' far held them only with zero width, so IsInBeamOrCorewall can see their outlines.
        ReplaceWidth()

        ' Entries are rewritten or erased in place; the second loop then collects the survivors.
        For Each boardEntity As TalteTro In mBoradBox.GetAll(False)
            If boardEntity Is Nothing Then Continue For
            Dim boardProfilePl As MxDrawPolyline = boardEntity.Entity

            If boardProfilePl Is Nothing Then Continue For
            Dim boardNumverts As Integer = boardProfilePl.NumVerts
            ' Degenerate outlines are erased and never reach the result.
            If boardNumverts < 3 Then
                boardEntity.Erased()
                Continue For
            End If
            ' In associate mode, outlines in a column, beam or wall are dropped. Others are recut
            ' by RemovereDundantBoard: one piece replaces the entry, while several pieces are
            ' filtered and added directly to the result and the entry is erased.
            If Me.CreateBoardRule = MxBase.MxGraphic.DrawModeConstants.edgeModeAssociate Then
                '关联的，需要移除柱子、剪力墙外，还需要剪除洞口
                Dim tempIsIn As Boolean = IsInColumn(boardProfilePl)
                Dim tempIsIn2 As Boolean = IsInBeamOrCorewall(boardProfilePl, False)
                If tempIsIn OrElse tempIsIn2 Then
                    boardEntity.Erased()

                    Continue For
                Else
                    ' Outlines with arcs return an empty list, which leaves the entry unchanged
                    ' and falls through to the hole check.
                    Dim ListRemoveProfile As List(Of MxDrawPolyline) = RemovereDundantBoard(boardProfilePl) ' 对楼板进行无用合并处理
                    ' 调整原先 boardEntity 的轮廓线图形信息
                    If ListRemoveProfile.Count = 1 Then
                        boardEntity.SetMxEntity(ListRemoveProfile.Item(0))
                    ElseIf ListRemoveProfile.Count > 1 Then

                        ' 获取剩下的轮廓线，
                        For Each tempboardPl As MxDrawPolyline In ListRemoveProfile

                            Dim tempIsIn1 As Boolean = IsInColumn(tempboardPl)
                            Dim tempIsIn3 As Boolean = IsInBeamOrCorewall(tempboardPl, False)
                            If tempIsIn1 OrElse tempIsIn3 Then
                                Continue For
                            Else
                                Dim tempIsBoardHole As Boolean = IsBoardHole(tempboardPl)
                                If tempIsBoardHole Then
                                    Continue For
                                Else
                                    ' These pieces bypass mBoradBox; their original entry is
                                    ' erased below, so the final loop does not add it again.
                                    boardProfileCol.Add(tempboardPl)
                                End If
                            End If
                        Next

                        boardEntity.Erased()
                        Continue For

                    End If

                End If
            Else
                ' In the other modes, an outline inside a column, beam or wall is merged into a
                ' neighbour and erased only when the merge succeeds. An unmerged one stays in
                ' mBoradBox and reaches the result, and Continue For also skips its hole check.
                Dim tempIsIn As Boolean = IsInColumn(boardProfilePl, False)
                Dim tempIsIn2 As Boolean = IsInBeamOrCorewall(boardProfilePl, False)
                If tempIsIn OrElse tempIsIn2 Then
                    Dim successMerge As Boolean = MergeBoard(boardEntity)
                    If successMerge Then
                        boardEntity.Erased()

                    End If
                    Continue For
                ElseIf Me.CreateBoardRule <> MxBase.MxGraphic.DrawModeConstants.edgeModeIntersection Then
                    Dim CleplEx As MxDrawPolyline = DeleteOverlapBoard(boardEntity) ' 删除重叠的Board，并生成一个新的 board
                    If Not CleplEx Is Nothing Then
                        boardProfilePl = CleplEx

                    End If
                    ' The entry is written back even when no overlap piece replaced it.
                    boardEntity.SetMxEntity(boardProfilePl)

                End If
            End If
            ' In the associate single-piece branch, boardProfilePl is still the outline from
            ' before the replacement.
            Dim tempIsBoardHole1 As Boolean = IsBoardHole(boardProfilePl)
            If tempIsBoardHole1 Then
                boardEntity.Erased()
            End If
        Next

        ' Collects every entry that still holds an entity, including single-piece replacements.
        For Each tempEar As TalteTro In Me.mBoradBox.GetAll(False)
            If tempEar.Entity Is Nothing Then
                Continue For
            Else
                boardProfileCol.Add(tempEar.Entity)
            End If

        Next

        Return boardProfileCol
    End Function


    ''' <summary>
    ''' Picks the neighbouring outline sharing the most edges, breaking ties by overlapping length,
    ''' and replaces that neighbour's outline with GetSingleMaxArea of both. Returns False when
    ''' there is no neighbour or no shared edge; the caller then keeps this outline.
    ''' </summary>
    Private Function MergeBoard(ByRef pEntEx As TalteTro) As Boolean
        Dim pListResult As List(Of ApiObject) = mBoradBox.FiltleByBox(pEntEx.GetCxBox())
        Dim boardPl As MxDrawPolyline = pEntEx.Entity
        If boardPl Is Nothing Then Return False
        If PolylineUtil.IsCircle(boardPl) Then Return False
        Dim boardLines As New List(Of MxDrawLine)
        boardLines = PolylineUtil.ToLines(boardPl)
        ' 获取插入点所在的最大面积的线环(
        '---由原先根据面积最大修改为 根据重叠边的数目长度最长 edu15117
        Dim BoardId As Long = pEntEx.Id
        ' Excludes the outline itself by Id.
        pListResult = pListResult.Where(Function(o) o.Id <> BoardId).ToList
        If pListResult IsNot Nothing AndAlso pListResult.Count > 0 Then
            Dim index As Integer = 0

            Dim NimByOverlap As Integer = 0 '根据重叠边的数目长度最长 edu15117
            Dim length As Double = 0
            For index1 As Integer = 0 To pListResult.Count - 1
                Dim cpBoardExx As TalteTro = pListResult.Item(index1)
                '  根据两坐标点判断是否重合，相当的耗时
                Dim comPl As MxDrawPolyline = cpBoardExx.Entity
                ' A neighbour with no entity ends the whole search with False, not just this
                ' candidate.
                If comPl Is Nothing Then Return False
                Dim comLines As List(Of MxDrawLine) = PolylineUtil.ToLines(comPl)
                Dim OverlapLineDb As Integer = 0 '性能需要测试 edu15117
                Dim overlaplength As Double = 0
                For Each cline As MxDrawLine In comLines
                    For Each bLine As MxDrawLine In boardLines
                        ' A board edge counts when both of its endpoints lie on the neighbour edge
                        ' within 1.0. Each edge pairing is counted separately.
                        If GeometryMath.IsPointOnLine(bLine.GetStartPoint, cline.GetStartPoint, cline.GetEndPoint, False, 1.0) AndAlso GeometryMath.IsPointOnLine(bLine.GetEndPoint, cline.GetStartPoint, cline.GetEndPoint, False, 1.0) Then
                            OverlapLineDb += 1
                            overlaplength += bLine.GetLength2
                        End If
                    Next
                Next
                ' For example, neighbour A sharing 2 edges totalling 3000 and neighbour B sharing
                ' 2 edges totalling 4500 gives B. A neighbour sharing 3 edges beats both
                ' regardless of length.
                If OverlapLineDb > NimByOverlap Then
                    index = index1
                    NimByOverlap = OverlapLineDb
                    length = overlaplength
                ElseIf OverlapLineDb = NimByOverlap Then
                    If overlaplength > length Then
                        index = index1
                        length = overlaplength
                    End If
                End If
            Next

            ' Neighbours that only touch without a shared edge are not merged.
            If NimByOverlap = 0 Then
                Return False
            End If

            Dim targetBoard As TalteTro = pListResult(index)

            Dim MaxAreaPl As MxDrawPolyline = _
                ZenriRen.CloseClass.GetSingleMaxArea(New MxDrawEntity() {pEntEx.Entity, targetBoard.Entity})

            targetBoard.SetMxEntity(MaxAreaPl)
            Return True
        Else
            Return False

        End If
    End Function


    ''' <summary>
    ''' Returns the pieces the outline should become after cutting by beams, walls and then columns:
    ''' the original, one piece, or two pieces. It returns Nothing only for a Nothing input.
    ''' </summary>
    Function RemovereDundantBoard(ByRef pl As MxDrawPolyline) As List(Of MxDrawPolyline)
        If Not pl Is Nothing Then
            Dim listRedundantBoard As New List(Of MxDrawPolyline) '功用：存放合并板后所得的多个轮廓线
            Dim BoardsWaitMerge As New List(Of MxDrawPolyline)      'pl与所有得到的备选轮廓线进行合并后各自得到的多个轮廓线
            Dim boundBox As MxDrawPoints = pl.GetBoundingBox2 '功用：外围边框
            Dim AreaBoardIntersect As New List(Of MxDrawPolyline)
            ' Outlines with arcs skip the beam and wall cut. AreaBoardIntersect then stays empty,
            ' so the result is an empty list.
            If Not IsBulgeAt(pl) Then
                ' Every curve in mgr is tested, not only those near the outline.
                Dim pListResult As List(Of ApiObject) = mgr.GetAll(False)
                Dim pComBiList As New List(Of MxDrawPolyline)                      '功用：暂时存放备选轮廓线
                For Each pEx As TempCurve In pListResult
                    ' Zero-width helper lines do not cut boards.
                    If pEx.Width = 0 Then Continue For

                    Dim pCp As MxDrawPolyline = pEx.Profile
                    Dim tempCpResult As List(Of MxDrawPolyline)
                    If MxMath.GeometryMath.IsEntityInserct(pl, pCp) Then
                        tempCpResult = ZenriRen.CloseClass.GetMultiMinArea(New MxDrawPolyline() {pl, pCp})
                        For Each closeLinetemp As MxDrawPolyline In tempCpResult
                            If closeLinetemp.IsClosed() Then
                                ' A piece inside the slightly enlarged beam or wall outline is
                                ' part of the beam or wall itself, not slab.
                                Dim pplScale As MxDrawPolyline = MxMath.PolylineUtil.ScalePolyline(pCp, 3.0)
                                If MxMath.PolylineUtil.IsContains(pplScale, closeLinetemp) Then '剔除属于pEX的一部分
                                    Continue For
                                End If
                                pComBiList.Add(closeLinetemp) '把合并后的各个轮廓线存入pComBiList
                            End If
                        Next


                    End If
                Next
                ' Pieces cut by different beams overlap; reducing them again leaves minimal
                ' regions.
                pComBiList = ZenriRen.CloseClass.GetMultiMinArea(pComBiList) '剔除板与板切割出来的重复轮廓线
                ' Keeps the largest piece, adds the second largest when the largest covers under
                ' 80%, or falls back to the outline itself.
                AreaBoardIntersect = maxArea1(pl, pComBiList)
            End If


            ' Columns are looked up around the original outline's box, which was taken before pl
            ' is reassigned below.
            Dim pListResult1 As List(Of ApiObject) = Me.mColumnBox.FiltleByBox(boundBox.Item(0), boundBox.Item(1))

            For Each tempPl As MxDrawPolyline In AreaBoardIntersect
                ' pl is ByRef, so the caller's variable ends up holding the last piece processed.
                pl = tempPl

                Dim ColumnCore As New List(Of MxDrawPolyline)
                For Each pEx As TalteTro In pListResult1
                    Dim pCp As MxDrawPolyline = pEx.Entity
                    Dim pplScale As MxDrawPolyline = MxMath.PolylineUtil.ScalePolyline(pCp, 3.0)
                    If MxMath.GeometryMath.IsEntityInserct(pl, pCp) Then
                        ColumnCore.Add(pCp)
                    End If
                Next

                Dim groupPl As New List(Of MxDrawPolyline)
                ' The piece itself joins the list so GetMultiMinArea splits it along the column
                ' outlines.
                ColumnCore.Add(pl)
                ColumnCore = ZenriRen.CloseClass.GetMultiMinArea(ColumnCore)
                groupPl = maxArea1(pl, ColumnCore)
                For Each temp As MxDrawPolyline In groupPl
                    listRedundantBoard.Add(temp)
                Next
                ColumnCore.Clear()
            Next
            Return listRedundantBoard
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Unlike TempCurve.IsArc, every segment's bulge is examined.
    ''' </summary>
    Private Function IsBulgeAt(pl As MxDrawPolyline) As Boolean '功用：判断pl是否有弧
        Dim num As Integer = pl.NumVerts - 1
        For profileIndex As Integer = 0 To num
            If Not pl.GetBulgeAt(profileIndex) = 0.0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Cuts this outline against every other mBoradBox outline it intersects and keeps the parts
    ''' outside them. Returns Nothing when nothing remains, the single part, or the largest minimal
    ''' region.
    ''' </summary>
    Function DeleteOverlapBoard(ByRef pEntEx As TalteTro) As MxDrawPolyline
        Dim pPoly As MxDrawPolyline = pEntEx.Entity
        If pPoly Is Nothing Then Return Nothing
        If PolylineUtil.IsCircle(pPoly) Then Return Nothing
        Dim reList As List(Of MxDrawPolyline) = Nothing
        Dim CompareList As New List(Of MxDrawPolyline)    '功用：存放新创建的头，检索与之交互的图块，并进行多线合并
        Dim pListResult As List(Of ApiObject) = mBoradBox.FiltleByBox(pEntEx.GetCxBox)
        ' 判断创建的楼板不能跟已经存在的楼板重叠
        Dim BoardId As Long = pEntEx.Id
        pListResult = pListResult.Where(Function(o) o.Id <> BoardId).ToList

        If pListResult IsNot Nothing AndAlso pListResult.Count > 0 Then
            For m As Integer = 0 To pListResult.Count - 1
                ' 获取重叠的面积的轨迹，利用分割线，只能分割两个2d中有相交的部分，而故需要考虑是否和原先的 Board 相交，记录下相交部分
                Dim exbx As TalteTro = pListResult.Item(m)
                Dim tempPl As MxDrawPolyline = exbx.Entity
                Dim Isbl3 As Boolean = GeometryMath.IsEntityInserct(tempPl, pPoly)
                If Isbl3 Then
                    reList = ZenriRen.CloseClass.GetMultiMinArea(New MxDrawPolyline() {pPoly, tempPl})
                    For Each linetemp As MxDrawPolyline In reList
                        If linetemp.IsClosed() Then
                            ' Pieces inside the slightly enlarged neighbour, and pieces identical
                            ' to it, belong to the neighbour; only the remainder of this outline
                            ' is kept.
                            Dim pplScale As MxDrawPolyline = PolylineUtil.ScalePolyline(tempPl, 3.0) '原先的board扩大一点
                            If PolylineUtil.IsContains(pplScale, linetemp) Then '3.删除pplScale里有的图元
                                Continue For
                            End If
                            If PolylineUtil.IsSamePolyline(linetemp, tempPl) Then  '有些情况下无法获取重叠面积百分比,因为底下indexLines获取不到，GetMultiMinArea可以获取与boardProfileEx的相同 
                                Continue For
                            End If
                            CompareList.Add(linetemp)
                        End If
                    Next
                End If
            Next
        End If

        If CompareList.Count = 0 Then
            Return Nothing
        ElseIf CompareList.Count = 1 Then
            Return CompareList.Item(0)  '当次模式只选1个，则直接取该区域
        Else
            CompareList = ZenriRen.CloseClass.GetMultiMinArea(CompareList) '现在创建板与所有图块相交的公共部分合并为最小轮廓线
            Return maxArea(CompareList) ' 再得到重叠面积最大的区域
        End If


    End Function


    ''' <summary>
    ''' Same procedure as DeleteOverlapBoard, but it compares against Board instances already in the
    ''' drawing for mFloorNum instead of other candidate outlines.
    ''' </summary>
    Function DeleteOverlapBoard1(ByRef pEntEx As TalteTro) As MxDrawPolyline
        Dim pPoly As MxDrawPolyline = pEntEx.Entity
        If pPoly Is Nothing Then Return Nothing
        If PolylineUtil.IsCircle(pPoly) Then Return Nothing
        Dim reList As List(Of MxDrawPolyline) = Nothing
        Dim CompareList As New List(Of MxDrawPolyline)    '功用：存放新创建的头，检索与之交互的图块，并进行多线合并
        ' 判断创建的楼板不能跟已经存在的楼板重叠
        Dim BoardId As Long = pEntEx.Id
        Dim listCurve As List(Of XDbInstance.XInstance) = m_DbM.MxDraw.GetXInstace(XComponentName.Board, mFloorNum)
        If listCurve IsNot Nothing AndAlso listCurve.Count > 0 Then
            For m As Integer = 0 To listCurve.Count - 1
                ' 获取重叠的面积的轨迹，利用分割线，只能分割两个2d中有相交的部分，而故需要考虑是否和原先的 Board 相交，记录下相交部分
                Dim tempPl As MxDrawPolyline = listCurve(m).GetGeometry
                Dim Isbl3 As Boolean = GeometryMath.IsEntityInserct(tempPl, pPoly)
                If Isbl3 Then
                    reList = ZenriRen.CloseClass.GetMultiMinArea(New MxDrawPolyline() {pPoly, tempPl})
                    For Each linetemp As MxDrawPolyline In reList
                        If linetemp.IsClosed() Then
                            Dim pplScale As MxDrawPolyline = PolylineUtil.ScalePolyline(tempPl, 3.0) '原先的board扩大一点
                            If PolylineUtil.IsContains(pplScale, linetemp) Then '3.删除pplScale里有的图元
                                Continue For
                            End If
                            If PolylineUtil.IsSamePolyline(linetemp, tempPl) Then  '有些情况下无法获取重叠面积百分比,因为底下indexLines获取不到，GetMultiMinArea可以获取与boardProfileEx的相同 
                                Continue For
                            End If
                            CompareList.Add(linetemp)
                        End If
                    Next
                End If
            Next
        End If
        If CompareList.Count = 0 Then
            Return Nothing
        ElseIf CompareList.Count = 1 Then
            Return CompareList.Item(0)  '当次模式只选1个，则直接取该区域
        Else
            CompareList = ZenriRen.CloseClass.GetMultiMinArea(CompareList) '现在创建板与所有图块相交的公共部分合并为最小轮廓线
            Return maxArea(CompareList) ' 再得到重叠面积最大的区域
        End If


    End Function


    ''' <summary>
    ''' Ties keep the first polyline. An empty list returns a new empty polyline rather than
    ''' Nothing.
    ''' </summary>
    Private Function maxArea(Result As List(Of MxDrawPolyline)) As MxDrawPolyline
        Dim maxAreaValue As Double = Double.MinValue

        Dim maxPl As MxDrawPolyline = New MxDrawPolyline
        For Each pl As MxDrawPolyline In Result
            Dim area As Double = pl.GetArea2
            If area > maxAreaValue Then
                maxAreaValue = area
                maxPl = pl
            End If
        Next
        Return maxPl
    End Function


    ''' <summary>
    ''' Example with a line area of 100: a largest piece of 85 gives 0.85, and only that piece is
    ''' kept. Pieces of 70 and 20 give 0.7 &lt; 0.8, so both are kept with a sum ratio of 0.9.
    ''' Pieces of 30 and 15 give 0.45 &lt; 0.5, so the original line is returned alone.
    ''' </summary>
    Private Function maxArea1(line As MxDrawPolyline, Result As List(Of MxDrawPolyline)) As List(Of MxDrawPolyline)   'Result 与 Line 交互的面积大于Line面积的0.8 
        Dim maxAreaValue As Double = Double.MinValue
        Dim maxPl As New MxDrawPolyline
        Dim maxPlList As New List(Of MxDrawPolyline)
        maxPl = maxArea(Result)
        maxPlList.Add(maxPl) '不管是柱和剪力墙都可能会切成两半，也即重叠区域为两块
        Dim pre As Double = maxPl.GetArea2 / line.GetArea2 '重叠率80%
        If pre < 0.8 Then
            ' Removes the piece from the caller's list.
            Result.Remove(maxPl)
            maxPlList.Add(maxArea(Result))
        End If

        If maxPlList.Count > 1 Then
            Dim pre1 As Double = (maxPlList.Item(0).GetArea2 + maxPlList.Item(1).GetArea2) / line.GetArea2
            If pre1 < 0.5 Then
                maxPlList.Clear()
                maxPlList.Add(line)
            End If
        End If

        Return maxPlList
    End Function

    ''' <summary>
    ''' True when any entity inside the outline carries the value 1 under entityTypeAppName at index
    ''' 0.
    ''' </summary>
    Function IsBoardHole(ByVal boradPl As MxDrawPolyline) As Boolean
        Dim entSet As MxDrawSelectionSet = New MxDrawSelectionSetClass
        Dim boardPoints As MxDrawPoints = New MxDrawPointsClass
        If Not boradPl.IsClosedStatus Then
            ' Mutates the argument: an unclosed outline gets its first point appended as a closing
            ' vertex.
            boradPl.AddVertexAt(boradPl.GetPointAt(0), 0, -1.0, -1.0)
        End If

        For i As Integer = 0 To boradPl.NumVerts - 1
            boardPoints.Add2(boradPl.GetPointAt(i))
        Next
        If Not GeometryMath.IsSamePoint(boardPoints.Item(0), boardPoints.Item(boardPoints.Count - 1), 1.0) Then
            boardPoints.Add2(boardPoints.Item(0))
        End If
        ' Looks up entities lying within the outline.
        Dim boardInEnts As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPl(boradPl, "", Nothing, True, False)
        If Not boardInEnts Is Nothing AndAlso boardInEnts.Count > 0 Then
            For i As Integer = 0 To boardInEnts.Count - 1
                Dim xdataValue As Integer = boardInEnts(i).GetxDataLong2(entityTypeAppName, 0)
                If xdataValue = 1 Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function

    ''' <summary>
    ''' Collects the enlarged hatch regions of every setting, tagging each with its setting index so
    ''' IsShadeProfie can map a region back to its settings.
    ''' </summary>
    Public Function GetMaxShade() As List(Of MxDrawPolyline)
        Dim listAllMaxShade As New List(Of MxDrawPolyline)
        For indexSet As Integer = 0 To mMgrBoardSet.Items.Count - 1
            Dim setItem As BoardSettingItem = mMgrBoardSet.Items(indexSet)
            Dim listMaxShade As List(Of MxDrawPolyline) = Me.GetMaxShade(setItem.ToListShadeGraphy)
            For Each maxPline As MxDrawPolyline In listMaxShade
                maxPline.SetxDataLong(XDATA_SHADE_SETTING_INDEX, 0, indexSet)
                listAllMaxShade.Add(maxPline)
            Next
        Next
        Return listAllMaxShade
    End Function

    Private Function GetMaxShade(ByVal listShadeGraphy As List(Of String)) As List(Of MxDrawPolyline)
        Dim listMaxShape As New List(Of MxDrawPolyline)

        ' Switches to the component drawing; callers must make the active drawing current again
        ' afterwards.
        m_DbM.CptCadObj.MakeCurrentOcx()
        Dim pArray As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfRect(
                                                mMinPt, mMaxPt,
                                               Nothing, ModStdCommCad.HATCH, True, False)
        If pArray Is Nothing OrElse pArray.Count = 0 Then Return listMaxShape
        Dim listByFilter As New List(Of MxDrawEntity)
        ' Only hatches whose pattern is listed for this setting contribute their boundary loops,
        ' cloned so the hatch itself is left untouched.
        For Each tempip As MxDrawHatch In pArray
            If listShadeGraphy.Contains(tempip.PatternName) Then
                Dim pHatch As MxDrawHatch = TryCast(tempip, MxDrawHatch)
                If pHatch Is Nothing Then Continue For
                Dim p As MxDrawResbuf = pHatch.GetPolylines()
                If p.Count > 0 Then
                    Dim num As Integer = p.Count - 1
                    For i As Integer = 0 To num
                        Dim pPoly As MxDrawPolyline = p.AtObject(i)
                        listByFilter.Add(pPoly.Clone)
                    Next
                End If
            End If
        Next
        ' Keeps the largest enclosing regions of the collected loops.
        listMaxShape = ZenriRen.CloseClass.GetMultiMaxArea(listByFilter)

        Dim newmaxResult As New List(Of MxDrawPolyline)
        If listMaxShape IsNot Nothing AndAlso listMaxShape.Count > 0 Then
            For Each tempPl As MxDrawPolyline In listMaxShape
                ' The enlargement grows with size: a region of area 1,000,000 gives √1,000,000 ×
                ' 0.2 = 200 passed to ScalePolyline.
                newmaxResult.Add(PolylineUtil.ScalePolyline(tempPl, Math.Sqrt(tempPl.GetArea2) * 0.2))
            Next
        End If
        Return newmaxResult
    End Function

    ''' <summary>
    ''' 是否在柱图块内部
    ''' </summary>
    Public Function IsInColumn(ByVal pl As MxDrawPolyline, Optional CalculateArea As Boolean = True) As Boolean '功用：判断某轮廓线是否在柱子里面，CalculateArea为True需要计算面积，为False时不用计算面积
        ' True when the outline lies inside a slightly enlarged column outline. With
        ' CalculateArea, it is also True when the shared area is at least 80% of the outline's
        ' area. A missing bounding box counts as inside, so callers drop the outline.
        Dim boardBound As MxDrawPoints = pl.GetBoundingBox2
        If boardBound Is Nothing Then Return True


        Dim pListResult As List(Of ApiObject) = mColumnBox.FiltleByBox(boardBound.Item(0), boardBound.Item(1))
        For Each exbx As TalteTro In pListResult
            Dim tempPl As MxDrawPolyline = exbx.Entity
            tempPl = PolylineUtil.ScalePolyline(tempPl, 3.0)

            Dim tempResult As Boolean = PolylineUtil.IsContains(tempPl, pl)
            If tempResult Then Return True

            If CalculateArea Then
                If Not GeometryMath.IsEntityInserct(tempPl, pl) Then Continue For
                ' For example, a shared area of 85 over an outline area of 100 gives 0.85 ≥ 0.8,
                ' which is True.
                Dim areaGrade As Double = Me.GetPublicArea(pl, tempPl) / pl.GetArea2
                If areaGrade >= 0.8 Then
                    Return True
                End If
            End If
        Next
        Return False

    End Function
    ''' <summary>
    ''' Same two tests as IsInColumn, applied to beam and wall outlines from mgr and skipping
    ''' zero-width helper lines.
    ''' </summary>
    Public Function IsInBeamOrCorewall(ByVal pl As MxDrawPolyline, Optional CalculateArea As Boolean = True) As Boolean
        Dim boardBound As MxDrawPoints = pl.GetBoundingBox2
        If boardBound Is Nothing Then Return True
        Dim pListResult As List(Of ApiObject) = Me.mgr.FiltleByBox(boardBound.Item(0), boardBound.Item(1))



        For index As Integer = 0 To pListResult.Count - 1

            ' mgr only ever holds TempCurve items, so the cast holds.
            Dim exbx As TempCurve = pListResult.Item(index)

            If exbx.Width = 0 Then Continue For
            Dim tempPl As MxDrawPolyline = exbx.Profile

            tempPl = PolylineUtil.ScalePolyline(tempPl, 3.0)

            Dim tempResult As Boolean = PolylineUtil.IsContains(tempPl, pl)
            If tempResult Then Return True

            If CalculateArea Then


                If Not GeometryMath.IsEntityInserct(tempPl, pl) Then Continue For
                Dim areaGrade As Double = Me.GetPublicArea(pl, tempPl) / pl.GetArea2
                If areaGrade >= 0.8 Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' 本函数功用：求出标注出梁线的面积
    ''' </summary>
    ''' <param name="pl">闭合的轮廓线</param>
    ''' <param name="tempEntExpl">梁线(不闭合)</param>
    Private Function GetPublicArea(pl As MxDrawPolyline, tempEntExpl As MxDrawPolyline) As Double
        Dim lst As New List(Of MxDrawPolyline)
        Dim area As Double = 0
        ' Splits the two outlines into minimal regions and sums the areas of those lying in both.
        ' The outlines are enlarged after splitting so that regions bounded by their edges still
        ' test as contained.
        lst = ZenriRen.CloseClass.GetMultiMinArea(New MxDrawPolyline() {
                                                     pl,
                                                     tempEntExpl
                                                      })
        pl = PolylineUtil.ScalePolyline(pl, 3.0)
        tempEntExpl = PolylineUtil.ScalePolyline(tempEntExpl, 3.0)
        For Each plCurve As MxDrawPolyline In lst

            If PolylineUtil.IsContains(tempEntExpl, plCurve) AndAlso PolylineUtil.IsContains(pl, plCurve) Then
                area += plCurve.GetArea2
            End If
        Next
        Return area
    End Function

    ''' <summary>
    ''' Draws into the component drawing every board outline near an oblique curve that shares an
    ''' edge with its outline. A Nothing entity ends the whole procedure, not just that candidate.
    ''' </summary>
    Private Sub ReplaceBoard()
        For Each temp As TempCurve In ObliqueProfileList
            Dim pListResult As List(Of ApiObject) = mBoradBox.FiltleByBox(temp.GetCxBox)
            Dim pl As MxDrawPolyline = temp.Profile
            If Not pListResult Is Nothing AndAlso pListResult.Count > 0 Then
                For m As Integer = 0 To pListResult.Count - 1

                    Dim exbx As TalteTro = pListResult.Item(m)
                    Dim tempPl As MxDrawPolyline = exbx.Entity
                    If tempPl Is Nothing Then Return
                    If PolylineUtil.ExitsCoverEage(tempPl, pl) Then
                        m_DbM.CptCadObj.DrawEntity(tempPl)
                    End If
                Next

            End If
        Next
    End Sub
    Private Sub ReplaceWidth()
        For Each temp As TempCurve In ObliqueProfileList
            ' Each call adds the whole list to mgr again.
            mgr.Add(temp)
        Next
    End Sub

    ''' <summary>
    ''' 做法：沿着pl的起点到终点的方向，在开始做一条延伸线，在做起点做一条延伸线，最后pl便成为一条闭合线，pl用来代替pl
    ''' </summary>
    ''' <param name="OPpl">斜楼板柱子图元的中心线</param>
    Private Function ReplaceLine(OPpl As MxDrawPolyline) As MxDrawPolyline
        ' Builds a line from the first vertex to the last and hands it to AddLineOnEnd with
        ' tolerance 1.0. The same polyline object is returned.
        Dim line As MxDrawLine = New MxDrawLineClass
        line.StartPoint = OPpl.GetPointAt(0)
        line.EndPoint = OPpl.GetPointAt(OPpl.NumVerts - 1)
        PolylineUtil.AddLineOnEnd(line, OPpl, 1.0)
        Return OPpl
    End Function


    ''' <summary>
    ''' Rebuilds mgr from this floor's beams (plus core walls for BuildWayAgo's wall mode), adds
    ''' connector lines, aligns curves near columns, and returns the extended edges for
    ''' GetBoardEages.
    ''' </summary>
    Public Function GetCptEagle() As Collection
        Dim arry2(,) As CxBox = CxBoxUtity.GetSplitBoxs3(mMinPt, mMaxPt, 5000)
        ' A fresh 5000-unit grid over mMinPt..mMaxPt replaces the shared index. The oblique list
        ' is cleared so GetBeam refills it for this floor only.
        mgr = New BoxManager(arry2)
        ObliqueProfileList.Clear()
        Dim listIns As List(Of XDbInstance.XInstance) = m_DbM.MxDraw.GetXInstace(XComponentName.Beam, mFloorNum)
        GetBeam(listIns)

        ' Walls are used only for BuildWayConst.外墙. ExtenBeamIntersectWall runs before the walls
        ' are added, so it extends only beams toward walls.
        If Me.BuildWay = XDBInstance.BuildWayConst.外墙 Then
            '得到乾到外墙, 2016年10月8日
            Dim coreBewallList As List(Of XDbInstance.XInstance) = m_DbM.MxDraw.GetXInstace(XComponentName.CoreWall, mFloorNum)
            Dim listCoreIns As New List(Of BuilderBoard.TempCurve)
            GetCoreWall(coreBewallList, listCoreIns)
            ExtenBeamIntersectWall(listCoreIns)
            For Each item As BuilderBoard.TempCurve In listCoreIns
                mgr.Add(item)
            Next
        End If

        ' Bridges gaps where a straight, non-parallel neighbour stops short of a beam: each end
        ' inside the enlarged outline gets a zero-width connector to its foot on this curve's
        ' line.
        For Each temp As TempCurve In mgr.GetAll(False)
            ' Widths below 1 cover the zero-width helpers created here and elsewhere.
            If temp.Width < 1 Then Continue For
            If temp.IsArc Then Continue For '圆弧的签调整了，之后移采取调整这里
            Dim pl As MxDrawPolyline = temp.Profile
            pl = PolylineUtil.ScalePolyline(pl, 2.0)
            Dim boxmgr As MxDrawPoints = pl.GetBoundingBox2
            Dim width As Double = temp.Width
            Dim pListResult As List(Of ApiObject) = mgr.FiltleByBox(boxmgr.Item(0), boxmgr.Item(1))

            ' A result of one is this curve alone.
            If pListResult.Count <= 1 Then Continue For
            For index As Integer = 0 To pListResult.Count - 1
                Dim profile As BuilderBoard.TempCurve = pListResult.Item(index)

                If profile Is temp Then Continue For
                If profile.IsArc Then Continue For

                If Not MxBase.MxMath.GeometryMath.IsParallel(temp.StartPt(), temp.EndPt, profile.StartPt(), profile.EndPt, 0.0175, False) Then

                    If GeometryMath.IsEntityInserct(profile.Profile, pl) Then

                        ' Curves whose centre lines already meet need no connector.
                        If Not GeometryMath.IsEntityInserct(temp.Location, profile.Location) Then
                            If PolylineUtil.IsPointInPolygon(profile.StartPt, pl) Then
                                ' With ExpendLen 50, an end 300 away gets a connector, provided
                                ' 300 does not exceed the beam width that CreateTempCurve uses as
                                ' its limit. An end 40 away is covered by edge extension instead.
                                If GeometryMath.GetPointToLineDistance(profile.StartPt, temp.StartPt, temp.EndPt, True) > ExpendLen Then
                                    Dim p1 As MxDrawPoint = profile.StartPt
                                    Dim p2 As MxDrawPoint = GeometryMath.GetPedalPoint(profile.StartPt, temp.StartPt, temp.EndPt)
                                    CreateTempCurve(mgr, p1, p2, width)
                                End If
                            End If
                            If PolylineUtil.IsPointInPolygon(profile.EndPt, pl) Then
                                If GeometryMath.GetPointToLineDistance(profile.EndPt, temp.StartPt, temp.EndPt, True) > ExpendLen Then
                                    Dim p1 As MxDrawPoint = GeometryMath.GetPedalPoint(profile.EndPt, temp.StartPt, temp.EndPt)
                                    Dim p2 As MxDrawPoint = profile.EndPt
                                    CreateTempCurve(mgr, p1, p2, width)
                                End If
                            End If

                        End If



                    End If
                End If
            Next
        Next


        Dim boardColEx As Collection = New Collection
        ' For each column, curves ending within its outline enlarged by 20 are gathered and
        ' oriented so StartPt lies at the column.
        For Each boardEntity As TalteTro In mColumnBox.GetAll(False)
            Dim boardPlEx As MxDrawPolyline = boardEntity.Entity
            Dim plExSacle As MxDrawPolyline = PolylineUtil.ScalePolyline(boardPlEx, 20.0)
            Dim bx As MxDrawPoints = plExSacle.GetBoundingBox2
            Dim plTemp As List(Of ApiObject) = Me.mgr.FiltleByBox(bx(0), bx(1))
            Dim listtemp As New List(Of TempCurve)
            For index As Integer = 0 To plTemp.Count - 1
                Dim tempEx As TempCurve = plTemp.Item(index)
                If PolylineUtil.IsPointInPolygon(tempEx.StartPt, plExSacle) Then
                    listtemp.Add(tempEx)
                ElseIf PolylineUtil.IsPointInPolygon(tempEx.EndPt, plExSacle) Then
                    ' Reverse changes the curve held in mgr permanently, not just the copy in this
                    ' list.
                    tempEx.Reverse()
                    listtemp.Add(tempEx)
                End If

            Next
            Me.ConnetClosePtParallel3(mgr, listtemp, boardPlEx)
        Next


        ' Fills the new collection from the final contents of mgr.
        JoinTheCollection(boardColEx)

        Return boardColEx
    End Function

    ''' <summary>
    ''' 获取梁数据的轮廓线封闭区域
    ''' </summary>
    Private Sub GetBeam(ByRef listIns As List(Of XDbInstance.XInstance))

        ' 获取c-c楼层数据 ，先做此模式
        For Each temp As XDbInstance.XInstanceBeam In listIns
            ' One TempCurve per span group, located by its offset location.
            Dim listTempBeam As List(Of XDbInstance.BeamSpanGroup) = temp.GetBeamSpanGroups()
            For Each beam As XDbInstance.BeamSpanGroup In listTempBeam


                Dim profilTemp As New BuilderBoard.TempCurve
                profilTemp.Location = beam.GetOffsetLocation()
                If profilTemp.Location Is Nothing Then Continue For ' edu18622

                ' In associate mode, oblique spans stay in mgr as zero-width lines while a
                ' full-width copy goes to ObliqueProfileList. For example, a span at 45° takes
                ' this path.
                If CreateBoardRule = MxBase.MxGraphic.DrawModeConstants.edgeModeAssociate Then
                    If AddObliqueProfile(profilTemp, beam.Width) Then
                        profilTemp.Width = 0 ' 应该是用宽度为0的线代替
                    Else
                        profilTemp.Width = beam.Width
                    End If
                Else
                    profilTemp.Width = beam.Width
                End If
                mgr.Add(profilTemp)
            Next
        Next
    End Sub

    Private Sub GetCoreWall(ByRef listCore As List(Of XDbInstance.XInstance), ByRef listCoreIns As List(Of TempCurve))
        ' Same treatment as GetBeam, but the results go to listCoreIns instead of mgr.
        For Each temp As XDbInstance.XInstanceCoreWall In listCore
            Dim profilTemp As New BuilderBoard.TempCurve
            profilTemp.Location = temp.GetLocationCuve()

            If profilTemp.Location Is Nothing Then Continue For ' edu18622

            If CreateBoardRule = MxBase.MxGraphic.DrawModeConstants.edgeModeAssociate Then
                If AddObliqueProfile(profilTemp, (temp.Width)) Then
                    profilTemp.Width = 0 ' 应该是用宽度为0的线代替
                Else
                    profilTemp.Width = temp.Width
                End If
            Else
                profilTemp.Width = temp.Width
            End If
            listCoreIns.Add(profilTemp)
        Next
    End Sub
    ''' <summary>
    ''' Extends beams that come near a straight wall but neither parallel it nor cross it, so that
    ''' they reach the wall's location line.
    ''' </summary>
    Private Sub ExtenBeamIntersectWall(ByRef listCoreIns As List(Of TempCurve))
        For Each temp As TempCurve In listCoreIns
            If temp.IsArc Then Continue For
            Dim pout As MxDrawPoints = (temp.Profile.GetBoundingBox2())
            Dim listByFilter As List(Of ApiObject) = Me.mgr.FiltleByBox(pout.Item(0), pout.Item(1))
            For Each profil As TempCurve In listByFilter
                If profil.IsArc Then Continue For
                ' The wall outline is enlarged by 5 so beams ending just short of it are still
                ' caught.
                Dim cptTemp As MxDrawPolyline = PolylineUtil.ScalePolyline(temp.Profile, 5.0)
                Dim bl As Boolean = GeometryMath.IsEntityInserct(cptTemp, profil.Profile)
                If bl Then

                    If GeometryMath.IsParallel(temp.StartPt, temp.EndPt, profil.StartPt, profil.EndPt, 0.005, False) Then
                        Continue For
                    End If

                    If GeometryMath.IsTwoLineIntersect(temp.StartPt, temp.EndPt, profil.StartPt, profil.EndPt, False, False, 1.0) Then
                        Continue For
                    End If

                    ' Intersection of the two infinite lines. The beam's new location is built
                    ' from the two points that GetMaxLenTwoPoint picks among this point and the
                    ' beam's ends.
                    Dim pt As MxDrawPoint = GeometryMath.GetTwoLineIntersectPoint(temp.StartPt, temp.EndPt, profil.StartPt, profil.EndPt)

                    If pt Is Nothing Then Continue For
                    Dim pt3 As MxDrawPoints = GeometryMath.GetMaxLenTwoPoint(New MxDrawPoint() {pt, profil.StartPt, profil.EndPt})

                    ' The setter recomputes the beam's outline with its current width.
                    profil.Location = PolylineUtil.NewPolyline(pt3, False)


                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Skips connectors longer than the limit or shorter than 1.0. GetCptEagle passes the beam
    ''' width, so with width 300 a gap of 250 is bridged and a gap of 350 is not.
    ''' </summary>
    Private Sub CreateTempCurve(ByRef mgr As BoxManager, pt1 As MxDrawPoint, pt2 As MxDrawPoint, Optional distence As Double = 400.0)
        If GeometryMath.CalcDistance(pt1, pt2, False) > distence Then ' 大于 400 的线不连接
            Return
        End If
        If GeometryMath.IsSamePoint(pt1, pt2, 1.0) Then
            Return
        End If
        Dim templeft As New TempCurve
        templeft.Width = 0.0 '设置宽度为0，辅助线不参与计算
        templeft.Location = PolylineUtil.NewPolyline(New MxDrawPoint() {pt1, pt2}, False)
        mgr.Add(templeft)
    End Sub
    ''' <summary>
    ''' 功用：若有与斜边平行的边
    ''' </summary>
    ''' <param name="newCurve"></param>
    ''' <param name="width"></param>
    Private Function AddObliqueProfile(ByVal newCurve As BuilderBoard.TempCurve, width As Double) As Boolean '创建一个轮廓线，
        '在由梁创建楼板的过程中，当时的iscal true 时，所有的轮廓线都是小于70的线，
        '由柱子创建楼板，梁的轮廓质心线墙取的图层 PUB 是在上一层，所有当时的iscal是true时，所有的的轮廓全是小于70
        If CreateBoardRule <> MxBase.MxGraphic.DrawModeConstants.edgeModeAssociate Then Return False
        If newCurve.IsArc Then Return False
        ' The width is set on the incoming curve before copying, so the copy carries the real
        ' width even though the caller then zeroes the original.
        newCurve.Width = width
        Dim rot As Double = MxMath.GeometryMath.GetLineAngle(newCurve.Location.GetStartPoint, newCurve.Location.GetEndPoint)

        ' Angles are tested in degrees. Within 1° of an axis counts as orthogonal: 90.5 returns
        ' False, while 45 or 120 counts as oblique.
        If (rot >= 0.0 AndAlso rot <= 1.0) OrElse (rot >= 89.0 AndAlso rot <= 91.0) OrElse
           (rot >= 179.0 AndAlso rot <= 181.0) OrElse (rot >= 269.0 AndAlso rot <= 271.0) OrElse
           (rot >= 359.0 AndAlso rot <= 360.0) Then Return False


        ' The copy shares the same Location object as the original curve.
        Dim profilePl As New TempCurve
        profilePl.Location = newCurve.Location
        profilePl.Width = newCurve.Width
        ObliqueProfileList.Add(profilePl)
        Return True
    End Function

    ''' <summary>
    ''' Tidies curves meeting one column. Same-width collinear curves are merged, nearby parallel
    ''' curves whose starts are offset get zero-width connectors, and near-collinear ones are
    ''' snapped onto a common line.
    ''' </summary>
    Private Sub ConnetClosePtParallel3(ByRef mgr As BoxManager, tempListLe As List(Of TempCurve), pl As MxDrawPolyline)
        '0.2mm容差的小缝隙..(2个板的宽度不同但是中心线共线的情况)
        'edu18370线条删除差0.2mm
        Dim ib As Integer = 0
        ' While loops are used because merged items are removed from the list during the scan.
        While ib < tempListLe.Count
            Dim tempbIndex As TempCurve = tempListLe.Item(ib)
            Dim jb As Integer = ib + 1
            While jb < tempListLe.Count
                Dim tempCpIndex As TempCurve = tempListLe.Item(jb)

                If Not GeometryMath.IsParallel(tempbIndex.StartPt, tempbIndex.EndPt, tempCpIndex.StartPt, tempCpIndex.EndPt, 0.005, False) Then
                    jb += 1
                    Continue While
                End If

                If GeometryMath.IsTwoLineColinear(tempbIndex.StartPt, tempbIndex.EndPt, tempCpIndex.StartPt, tempCpIndex.EndPt, 0.1) Then
                    'mantis-EDU18638: 要根据中心线判断是否共线，注意好容差
                    'mantis-EDU18584:

                    ' mantis ：EDU18639:如果没有宽度时的也是不需要处理的，会出现BUG： EDU18647
                    If CInt(tempbIndex.Width) = CInt(tempCpIndex.Width) Then
                        ' Widths are compared after CInt, so 200.4 and 199.6 both round to 200 and
                        ' match. The merged curve spans the two points GetMaxLenTwoPoint chooses
                        ' from the four ends.
                        Dim pts As MxDrawPoints = GeometryMath.GetMaxLenTwoPoint(New MxDrawPoint() {tempbIndex.StartPt, tempbIndex.EndPt, tempCpIndex.StartPt, tempCpIndex.EndPt})
                        tempCpIndex.Erased()

                        tempbIndex.Location = PolylineUtil.NewPolyline(pts, False)
                        tempListLe.Item(ib) = tempbIndex
                        ' jb is not advanced, because the next item has shifted into this slot.
                        tempListLe.RemoveAt(jb)
                        Continue While
                    End If
                End If

                ' Only parallel curves whose slightly enlarged outlines touch are bridged.
                If Not GeometryMath.IsEntityInserct(PolylineUtil.ScalePolyline(tempbIndex.Profile, 2.0), PolylineUtil.ScalePolyline(tempCpIndex.Profile, 2.0)) Then
                    jb += 1
                    Continue While
                End If
                If Not GeometryMath.IsPointProjectOnSegment(tempbIndex.StartPt, tempCpIndex.StartPt(), tempCpIndex.EndPt()) Then
                    jb += 1
                    Continue While
                End If
                Dim lengthDistence1 As Double = GeometryMath.GetPointToLineDistance(tempbIndex.StartPt, tempCpIndex.StartPt(), tempCpIndex.EndPt, True)
                ' A connector joins the start of the first curve to its foot on the other line
                ' when the offset exceeds ExpendLen. It is also drawn into the component drawing.
                If lengthDistence1 > ExpendLen Then
                    Dim ppt As MxDrawPoint = GeometryMath.GetPedalPoint(tempbIndex.StartPt, tempCpIndex.StartPt, tempCpIndex.EndPt)
                    Dim ppt2 As MxDrawPoint = tempbIndex.StartPt
                    Dim tempConvert As New TempCurve
                    tempConvert.Width = 0
                    tempConvert.Location = PolylineUtil.NewPolyline(New MxDrawPoint() {ppt, ppt2}, False)
                    m_DbM.CptCadObj.DrawEntity(tempConvert.Location)
                    mgr.Add(tempConvert)
                End If
                jb += 1
            End While
            ib += 1
        End While
        ' Second pass: with a looser tolerance of 2.0, curves that are collinear but offset by
        ' more than 0.3 are moved onto the other curve's line by projecting both of their ends.
        For ib2 As Integer = 0 To tempListLe.Count - 1
            Dim tempbIndex As TempCurve = tempListLe.Item(ib2)
            For jb2 As Integer = ib2 + 1 To tempListLe.Count - 1
                Dim tempCpIndex As TempCurve = tempListLe.Item(jb2)

                If GeometryMath.IsTwoLineColinear(tempbIndex.StartPt, tempbIndex.EndPt, tempCpIndex.StartPt, tempCpIndex.EndPt, 2.0) Then
                    If (GeometryMath.GetPointToLineDistance(tempCpIndex.StartPt, tempbIndex.StartPt, tempbIndex.EndPt, True) > 0.3) Then
                        Dim ppt As MxDrawPoint = GeometryMath.GetPedalPoint(tempbIndex.StartPt, tempCpIndex.StartPt, tempCpIndex.EndPt)
                        Dim ppt2 As MxDrawPoint = GeometryMath.GetPedalPoint(tempbIndex.EndPt, tempCpIndex.StartPt, tempCpIndex.EndPt)
                        tempbIndex.Location = PolylineUtil.NewPolyline(New MxDrawPoint() {ppt, ppt2}, False)
                    End If
                    Continue For
                End If
            Next
        Next


    End Sub

    Private Sub JoinTheCollection(ByRef cptCol As Collection)
        For Each temp As TempCurve In mgr.GetAll(False)
            ' The width is stored on the centre line for every curve, and additionally on the
            ' extended line for straight curves.
            temp.Location.SetxDataDouble(ModStdCommCad.XDATA, 0, temp.Width)
            If temp.IsArc Then
                cptCol.Add(temp.Location)
            Else
                Dim line As MxDrawLine = New MxDrawLineClass
                ' Straight curves are extended by ExpendLen at both ends. With ExpendLen 50, a
                ' segment from 0 to 1000 along x becomes −50 to 1050, so neighbouring edges
                ' overlap and close loops. Arcs are passed through unextended.
                line.StartPoint = GeometryMath.GetExtendPoint(temp.EndPt, temp.StartPt, ExpendLen)
                line.EndPoint = GeometryMath.GetExtendPoint(temp.StartPt, temp.EndPt, ExpendLen)
                line.SetxDataDouble(ModStdCommCad.XDATA, 0, temp.Width)
                cptCol.Add(line)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Identifies built components as boards.
    ''' </summary>
    Public Overrides Function GetComponentType() As String
        Return XComponentName.Board
    End Function

End Class
End Namespace
