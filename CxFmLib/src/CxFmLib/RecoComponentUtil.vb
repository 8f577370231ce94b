' Runs automatic recognition of building components from CAD drawing regions and draws the results
' as component entities. The shared entry points build a RecoSord of component types and floors,
' then either queue a per-type command or run RecoAllComponent directly. RecoAllComponent loops
' over each type group and its floor nodes, calling RecoComponent to get a draw handle, drawing it
' and copying the result to the node's other floors. Every recognition pass goes through
' SetActivityIDGroup, which keeps only the current region's layers visible, and through
' CreateRecoBase, which picks the recognizer and updates the progress bar. The board builders
' generate board entities first and then recognize them, either for whole floors or for one
' clicked board.
Imports RaldaZa.MxBase.MxCustomMethod
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.Layer
Imports BelneVia
Imports BelneVia.Box
Imports BelneVia.Geometry
Imports RenraRio

Namespace CxFmLib
Public Class RecoComponentUtil
    ''' <summary>
    ''' Layer manager passed to the constructor; RecoAllComponent uses it to hide every layer before
    ''' recognition starts.
    ''' </summary>
    Dim mLayerManage As LayerManager


    ''' <summary>
    ''' Region whose layers are currently shown; SetActivityIDGroup reads it to hide the previous
    ''' region's layers before showing the next one.
    ''' </summary>
    Dim ActivityIDGroup As DrawingRegion

    Public Sub New(ByVal pLayerManage As LayerManager)

        mLayerManage = pLayerManage
    End Sub


    ''' <summary>
    ''' Maps a component type string to its recognizer and sets a fixed progress value for that type
    ''' first. Any type string without a case returns Nothing, and callers then skip recognition for
    ''' that group.
    ''' </summary>
    Private Function CreateRecoBase(ByVal type As String) As RecoBase
        Dim reco As RecoBase = Nothing
        Select Case type
            Case "基础"
                SetBarInfo(type, 30)
                reco = New AiRecoIF
            Case "基础梁"
                SetBarInfo(type, 70)
                reco = New AiRecoFoundationBeam
            Case "柱"
                SetBarInfo(type, 50)
                reco = New AiRecoColumn
            Case "梁"
                SetBarInfo(type, 60)
                reco = New AiRecoBeam
            Case "砌体墙"
                SetBarInfo(type, 90)
                reco = New AiRecoBrickWall
            Case "门窗洞"
                SetBarInfo(type, 90)
                reco = New AiRecoDoorWindowHole
            Case "剪力墙"
                SetBarInfo(type, 95)
                reco = New AiRecoCoreWall
            Case "板"
                SetBarInfo(type, 96)
                reco = New RecoBoard

        End Select
        Return reco
    End Function

    Private Sub SetBarInfo(ByVal msg As String, ByVal v As Double)
        DevControlEx.DoubleProgress.SetProgressCPT("智能识别" & msg, v)
    End Sub

    ''' <summary>
    ''' Rebuilds boards for every listed floor, draws them, then recognizes boards for those floors
    ''' through RecoAllComponent.
    ''' </summary>
    Public Function BuildRecoBoard(ByVal floors As List(Of Integer)) As RecoResult
        DevControlEx.DoubleProgress.SetProgressCPT("重新生成所有模板...", 20)
        PubModule.m_DbM.save()
        ' Progress step per floor: with 4 floors the step is 25, so reported values run 25, 50,
        ' 75, 100.
        Dim len As Double = 100 / floors.Count
        Dim ei As Double = len
        DevControlEx.DoubleProgress.SetProgress("生成模板中...", 50)
        For i = 0 To floors.Count - 1
            DbUpdateUtil.UpdateFloorCategory(floors(i), "板", True)
            Dim creat As New BuilderBoard()
            Dim bound = GetMxDbBound(PubModule.m_DbM.CptCadObj)
            creat.SetBox(bound(0), bound(1))
            creat.mFloorNum = floors(i)
            Dim drHand = creat.GetHandle()
            ' A floor that yields no handle is skipped without advancing ei, so the next drawn
            ' floor reports the same progress value.
            If drHand Is Nothing Then
                Continue For
            End If
            DevControlEx.DoubleProgress.SetProgressCPT("生成楼层" & creat.mFloorNum & "板", ei)
            ei += len

            Dim compinfo As New DrawComponentInfo
            compinfo.ComponentType = "板"
            compinfo.FloorNum = creat.mFloorNum

            drHand.Draw(PubModule.m_DbM.CptCadObj, compinfo)
        Next

        Dim recoSord As New RecoSord(PubModule.m_DbM, New List(Of String) From {"板"}, floors)
        Return RecoAllComponent(recoSord)

    End Function

    ''' <summary>
    ''' Builds a single board at the clicked point and recognizes boards only inside that board's
    ''' bounding box on its floor.
    ''' </summary>
    Public Function BuildRecoBoardByClick(ByVal CreateBoard As BuilderBoard, ByVal inputpt As MxDrawXLib.MxDrawPoint) As Boolean
        Dim drhand = CreateBoard.ClickCreateBoradGetHandle(inputpt)
        If drhand Is Nothing Then
            MsgBox("生成板失败", vbOKOnly, "提示")
            Return False
        End If
        ' The second item of the handle is taken as the new board, and its box limits the
        ' recognition area passed to RecoComponent1.
        Dim boad As Board = drhand.Item(1)
        Dim box As CxBox = boad.Geometry.GetCxBox()
        Dim compinfo As New DrawComponentInfo
        compinfo.ComponentType = "板"
        compinfo.FloorNum = CreateBoard.mFloorNum
        ' IsDeleteCpt is set False before drawing the clicked board.
        compinfo.IsDeleteCpt = False
        drhand.Draw(PubModule.m_DbM.CptCadObj, compinfo)
        Dim floors As New List(Of Integer)
        floors.Add(CreateBoard.mFloorNum)
        Dim recoSord As New RecoSord(PubModule.m_DbM, New List(Of String) From {"板"}, floors)

        For Each idgroups In recoSord.TypeOfDrawingRegions
            For Each FloorNode In idgroups.ListDraw
                Dim handels = RecoComponent1(idgroups.Type, FloorNode.FirstFloorId, FloorNode.Dr, box.mMinPt, box.mMaxPt)
                If handels Is Nothing OrElse handels.Count = 0 Then
                    Continue For
                End If
                handels.Draw(PubModule.m_DbM.CptCadObj, handels.DrawComponentInfo)
                ' For a mirrored drawing region, once a mirror line exists, the component layer is
                ' made visible and the recognized entities of the node's first floor are mirrored
                ' across that line.
                If PubModule.m_DbM.ProjectDb.ProjectParameter.ContainsDrawingMirrorId(FloorNode.Id) Then
                    Dim axis = Global.RenraRio.AxisManager.CreateAxisManager(PubModule.m_DbM.CptCadObj)
                    If axis.MirrorLine Is Nothing = False Then
                        Dim layerName = handels.DrawComponentInfo.GetComponetLayer()
                        LayerOperate.SetLayerVisible(PubModule.m_DbM.CptCadObj, layerName, True)
                        PubModule.m_DbM.CptCadObj.UpdateDisplay()
                        CydeTro.EntityTransform.MirrorByAxis(FloorNode.Floors(0), idgroups.Type, axis.MirrorLine.ToMxDrawLine())
                    End If
                End If
            Next
        Next
        PubModule.m_DbM.RaiseRecoEnd()
        Return True
    End Function

    ''' <summary>
    ''' Queues a recognition command for the active type and floor; each case passes the same
    ''' RecoSord to its command type, and a type with no case, the board type included, runs
    ''' nothing.
    ''' </summary>
    Public Shared Sub RecoCurrentCpt()
        Dim type = PubModule.m_UiM.ActivityType
        Dim floor = PubModule.m_UiM.ActivityFloor
        Dim recoSord As New RecoSord(PubModule.m_DbM, New List(Of String) From {type}, New List(Of Integer) From {floor})

        Select Case PubModule.m_UiM.ActivityType
            Case "柱"
                Command.ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(ExcuteFunRecoColumn), {recoSord})
            Case "基础"

                Command.ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(ExcuteFunRecoIF), {recoSord})
            Case "剪力墙"

                Command.ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(ExcuteFunRecoCoreWall), {recoSord})
            Case "砌体墙"
                Command.ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(ExcuteFunRecoBrickWall), {recoSord})
            Case "梁"

                Command.ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(ExcuteFunRecoBeam), {recoSord})
            Case "基础梁"

                Command.ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(ExcuteFunRecoFoundationBeam), {recoSord})
            Case "门窗洞"
                Command.ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(ExcuteFunRecoDoorWindowHole), {recoSord})
        End Select
    End Sub
    ''' <summary>
    ''' Shared entry that runs RecoAllComponent under the progress dialog and then reports the
    ''' outcome.
    ''' </summary>
    Public Shared Sub RecoAllCpt(ByVal RecoSord As RecoSord)
        PubModule.m_DbM.CptCadObj.MakeCurrentOcx()
        Dim layerManage As New RenraRio.LayerManager(PubModule.m_DbM.CptCadObj)
        Dim recoUtil As New RecoComponentUtil(layerManage)
        Dim isErr = False
        Dim recoResult As CxFmLib.RecoResult = Nothing
        Try
            DevControlEx.DoubleProgress.Start(PubModule.m_UiM.MainForm)
            recoResult = recoUtil.RecoAllComponent(RecoSord)
            DevControlEx.DoubleProgress.Close()
        Catch ex As Exception
            ' The progress dialog is closed on both the success and the exception path, and the
            ' exception is passed to CxExceptionUtil instead of being rethrown.
            DevControlEx.DoubleProgress.Close()
            CxExceptionUtil.CatchException(ex, True)
            isErr = True
        Finally
            ' RaiseRecoEnd and the ribbon page switch run whether or not recognition failed.
            PubModule.m_DbM.RaiseRecoEnd()
            PubModule.m_UiM.SetRibbonSelectPage(PubModule.m_UiM.ActivityType, "构件")
        End Try
        ' The drawing is saved before the error check, so it is saved even after a failed run.
        RecoAllComponet.SaveDwg()

        If isErr Then
            Return
        End If
        PubModule.m_UiM.MainForm.Focus()

        ' Error levels are collected from the combined result; level 3 is added once when the
        ' active floor reports an unused name for the active type.
        Dim levelList = recoResult.GetErrorLevle()
        Dim newModel As New NewModelCheckData(PubModule.m_UiM.ActivityFloor)
        If newModel.IsNoUsedName(PubModule.m_UiM.ActivityType) Then
            If Not levelList.Contains(3) Then
                levelList.Add(3)
            End If
        End If
        ' With no error levels, or when further tips are shielded, only a brief tooltip with the
        ' elapsed time is shown; otherwise the result form lists the levels.
        If levelList.Count = 0 OrElse DevControlEx.ResultRecoForm.IsShieldNextTips Then
            DevControlEx.AlertToolTips.Start(PubModule.m_UiM.MainForm, "提示", "识别完成，用时：" & DevControlEx.DoubleProgress.GetNumTime())
            Return
        End If

        DevControlEx.ResultRecoForm.ShowResultRecoForm("识别完成，用时：" & DevControlEx.DoubleProgress.GetNumTime(), levelList)

    End Sub

    ''' <summary>
    ''' Recognizes every type group and floor node in the RecoSord and merges each handle's result
    ''' into one RecoResult.
    ''' </summary>
    Private Function RecoAllComponent(ByVal RecoSord As RecoSord) As RecoResult
        Dim recoResult As New RecoResult()
        PubModule.m_DbM.CptCadObj.ZoomAll()
        ' UI refresh is switched off for the whole loop and turned back on in the Finally block,
        ' even when recognition throws.
        PubModule.m_DbM.MxDraw.RefreshParam.IsRefreshUI = False
        mLayerManage.SetAllLayerVisible(False, False)
        Dim deletelay As New List(Of String)
        Try
        Dim pre As Double = 0
        For Each idGroups In RecoSord.TypeOfDrawingRegions

            ' pre grows by 100 / RecoSord.Count once per type group before its floors are
            ' processed; with Count 4 the groups report 25, 50, 75 and 100.
            pre += 100 / RecoSord.Count
            Dim len As Double = 100 / RecoSord.Count
            For Each FloorNode In idGroups.ListDraw
                DbUpdateUtil.UpdateFloorCategory(FloorNode.FirstFloorId, idGroups.Type, False)
                DevControlEx.DoubleProgress.SetProgress("识别" & RegexClass.GetFloorDisplay(FloorNode.FirstFloorId) & "层" & idGroups.Type & "...", pre)


                Dim handels = RecoComponent(idGroups.Type, FloorNode.FirstFloorId, FloorNode.Dr)
                If handels Is Nothing OrElse handels.Count = 0 Then
                    Continue For
                End If

                DevControlEx.DoubleProgress.SetProgressCPT("生成楼层" & handels.ComponentType, DevControlEx.DoubleProgress.GetCurProgressCPT())
                Dim layerName = handels.DrawComponentInfo.GetComponetLayer()
                ' Only the first draw onto a given layer in this run keeps the handle's own
                ' IsDeleteCpt setting; later draws onto the same layer have it set False.
                If deletelay.Contains(layerName) Then
                    handels.DrawComponentInfo.IsDeleteCpt = False
                End If

                UndoMark(PubModule.m_DbM.CptCadObj)
                handels.Draw(PubModule.m_DbM.CptCadObj, handels.DrawComponentInfo)
                ' The node's extra floors receive copies of what was drawn for Floors(0), selected
                ' by a filter string built from that floor and the type; a node with one floor
                ' copies nothing.
                For i = 1 To FloorNode.Floors.Count - 1
                    Dim copyFloorNum = FloorNode.Floors(i)
                    Dim sel = "l0" & FloorNode.Floors(0) & idGroups.Type
                    Dim cpts = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetAllEntity1(sel, CxFmLib.RecoBase.CptLayPre, Nothing)
                    If cpts Is Nothing = False Then
                        Dim copyInfo As New CopyInfoParam(cpts, copyFloorNum, False)
                        handels.CopyEntityToFloorNum(PubModule.m_DbM.CptCadObj, copyInfo)
                    End If
                Next


                handels.RecoResult.CopyTo(recoResult)

                ' Each layer is hidden right after it is drawn and remembered in deletelay, so the
                ' next region starts from a clean view.
                LayerOperate.SetLayerVisible(PubModule.m_DbM.CptCadObj, layerName, False)
                PubModule.m_DbM.CptCadObj.UpdateDisplay()
                deletelay.Add(layerName)

            Next
        Next
        Finally
        ' Of the drawn layers, only those whose floor equals the active floor are made visible
        ' again.
        For Each disableLay In deletelay
            Dim floor = LayerManager.GetFloorByLayer(disableLay)
            If floor = PubModule.m_UiM.ActivityFloor Then
                LayerOperate.SetLayerVisible(PubModule.m_DbM.CptCadObj, disableLay, True)
            End If
        Next
        PubModule.m_DbM.MxDraw.RefreshParam.IsRefreshUI = True
        End Try
        Return recoResult
    End Function

    ''' <summary>
    ''' Makes idGroup the active region by hiding the boundary-search helper layer and the previous
    ''' region's layers, then showing idGroup's layers, so only one region's layers are visible at a
    ''' time.
    ''' </summary>
    Private Sub SetActivityIDGroup(ByVal idGroup As DrawingRegion)
        PubModule.m_DbM.CptCadObj.MakeCurrentOcx()
        LayerOperate.SetLayerVisible(PubModule.m_DbM.CptCadObj, "0~辅助~识别辅助~边界搜索", False)
        If ActivityIDGroup Is Nothing = False Then
            For Each lay In ActivityIDGroup.Layers
                LayerOperate.SetLayerVisible(PubModule.m_DbM.CptCadObj, lay, False)
            Next
        End If
        ActivityIDGroup = idGroup
        For Each lay In idGroup.Layers
            LayerOperate.SetLayerVisible(PubModule.m_DbM.CptCadObj, lay, True)
        Next
        PubModule.m_DbM.CptCadObj.UpdateDisplay()

    End Sub

    ''' <summary>
    ''' Builds the axis data that recognizers use, detected within the given box of the current
    ''' drawing without exploding entities or collecting interval dimensions.
    ''' </summary>
    Private Function CreateAxisManager(ByVal minPt As MxDrawXLib.MxDrawPoint,
                                       ByVal maxPt As MxDrawXLib.MxDrawPoint) As RenraRio.AxisManager

        '创建辅助轴
        Dim axisParam As New DorroVio.AxisParam
        axisParam.CadObj = PubModule.m_DbM.CptCadObj
        axisParam.IsExplode = False
        axisParam.MinPt = minPt
        axisParam.MaxPt = maxPt
        axisParam.IsGetIntervalDim = False
        Dim axis As New DorroVio.AiRecoAxis(axisParam)
        Return axis.GetAxisData()
    End Function

    ''' <summary>
    ''' Recognizes one type on one floor inside a drawing region and returns the handle tagged with
    ''' type, floor and region id. SetActivityIDGroup runs first so the box and axis are taken from
    ''' the region's visible layers.
    ''' </summary>
    Private Function RecoComponent(ByVal type As String, ByVal floor As Integer, ByVal idGroup As DrawingRegion) As CxDrawHandle

        SetActivityIDGroup(idGroup)

        Dim mindbpoint As MxDrawXLib.MxDrawPoint = Nothing
        Dim maxdbpoint As MxDrawXLib.MxDrawPoint = Nothing


        ' The bounds of the drawing are fetched and then passed to ScaleBoudingBox with 100 before
        ' being used as the recognition box.
        GetMxDbBound(PubModule.m_DbM.CptCadObj, mindbpoint, maxdbpoint)

        GeometryMath.ScaleBoudingBox(mindbpoint, maxdbpoint, 100)

        Dim CreateReco As RecoBase = CreateRecoBase(type)
        If CreateReco Is Nothing Then
            Return Nothing
        End If

        ' The axis manager is created before the try block, so a failure there is not wrapped with
        ' the recognizer's error prefix.
        Dim axisObj = CreateAxisManager(mindbpoint, maxdbpoint)
        CreateReco.CustomsRecoParam.DrawingRegion = idGroup
        Dim drawhandle As CxDrawHandle = Nothing
        Try
            CreateReco.mFloorNum = floor
            '设置范围
            CreateReco.SetAxisHandle(axisObj, New CxBox(mindbpoint, maxdbpoint))
            drawhandle = CreateReco.GetHandle()
            If drawhandle Is Nothing Then
                Return Nothing
            End If
            '设置构件额外参数
            Dim drinfo As New DrawComponentInfo
            drinfo.SetComponentType(CreateReco.GetComponentType())
            drinfo.SetFloorNum(floor)
            drinfo.DrawingId = CInt(idGroup.Id)

            drawhandle.DrawComponentInfo = drinfo
        Catch ex As Exception
            If ex.ToString() IsNot Nothing Then
                Throw New StackTraceException(ex, CreateReco.GetErrPrefix)
            Else
                Throw ex
            End If
        End Try
        Return drawhandle
    End Function


    ''' <summary>
    ''' Same flow as RecoComponent but the recognition box comes from the caller instead of the
    ''' drawing bounds, and DrawingId is not set on the component info.
    ''' </summary>
    Private Function RecoComponent1(ByVal type As String, ByVal floor As Integer, ByVal idGroup As DrawingRegion, ByVal minPt As MxDrawXLib.MxDrawPoint, ByVal maxPt As MxDrawXLib.MxDrawPoint) As CxDrawHandle

        SetActivityIDGroup(idGroup)


        ' ScaleBoudingBox is applied to the caller's points with 100 before they build the box and
        ' axis.
        GeometryMath.ScaleBoudingBox(minPt, maxPt, 100)

        Dim CreateReco As RecoBase = CreateRecoBase(type)
        If CreateReco Is Nothing Then
            Return Nothing
        End If

        Dim axisObj = CreateAxisManager(minPt, maxPt)
        CreateReco.CustomsRecoParam.DrawingRegion = idGroup
        Dim drawhandle As CxDrawHandle = Nothing
        Try
            CreateReco.mFloorNum = floor
            '设置范围
            CreateReco.SetAxisHandle(axisObj, New CxBox(minPt, maxPt))
            drawhandle = CreateReco.GetHandle()
            If drawhandle Is Nothing Then
                Return Nothing
            End If
            '设置构件额外参数
            Dim drinfo As New DrawComponentInfo
            drinfo.SetComponentType(CreateReco.GetComponentType())
            drinfo.SetFloorNum(floor)

            drawhandle.DrawComponentInfo = drinfo
        Catch ex As Exception
            If ex.ToString() IsNot Nothing Then
                Throw New StackTraceException(ex, CreateReco.GetErrPrefix)
            Else
                Throw ex
            End If
        End Try
        Return drawhandle
    End Function

End Class
End Namespace
