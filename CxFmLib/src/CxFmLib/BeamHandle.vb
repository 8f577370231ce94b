' Turns recognised beam data into drawn beam instances on a floor, reusing or creating beam
' symbols keyed by a name built from the dimension name, width, height and span text. Draw runs
' the full pipeline: it fills the symbol cache, draws each beam in mObjCol, adds instances built
' from mirrored entities, closes beams on the floor, shows the floor's layers, refreshes rebar
' data, flags ambiguous beams and then starts beam rebar recognition. DrawInsBeam records group
' ids in NotSureInsDic, and SetNotSureBeam reads them later in the same Draw call. DrawBeam draws
' one beam with a level offset, and CopyEntityToFloorNum replaces a floor's beams with copies of
' given entities and their symbols.
Imports RaldaZa

Imports BelneVia
Imports RenraRio
Imports RenraRio.XDbInstance
Imports RenraRio.XDbSymble
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.Layer
Imports Comp = RenraRio.XDbInstance.XInstanceBeam
Imports System.Linq
Imports AxMxDrawXLib
Imports MxDrawXLib
Imports RaldaZa.MxBase.MxMath
Imports DevControlEx

Namespace CxFmLib
Public Class BeamHandle
    Inherits CxDrawHandle
    ''' <summary>
    ''' Symbols stored by FullName, while CreateXSymble looks up by the TextUtil.CreateBeamName
    ''' result, so a symbol is reused only when that name equals a stored FullName.
    ''' </summary>
    Private mSymbleDic As New Dictionary(Of String, XSymble)
    ''' <summary>
    ''' Maps a drawn instance id to its source beam's MoreThenOneDimInGroupID; only nonzero group
    ''' ids are stored, and Add throws if an id appears twice.
    ''' </summary>
    Private NotSureInsDic As New Dictionary(Of Int64, Integer)
    Public Sub New()
        ComponentType = ComponentName.梁
    End Sub

    Private Sub InitXSymble(floor As Integer, isDelXsymble As Boolean)
        Dim mxSymbleList As List(Of XSymble) = PubModule.m_DbM.MxDraw.GetXSymbleOfType(ComponentName.梁, floor)
        ' With no beam symbols on the floor the cache is emptied; otherwise entries are only
        ' added, so symbols cached by earlier calls remain.
        If mxSymbleList Is Nothing OrElse mxSymbleList.Count = 0 Then
            mSymbleDic.Clear()
            Return
        End If
        For Each xsb In mxSymbleList
            ' On duplicate FullName the first symbol seen is kept.
            If Not mSymbleDic.ContainsKey(xsb.FullName) Then
                mSymbleDic.Add(xsb.FullName, xsb)
            End If
        Next
    End Sub

    Public Overrides Sub Draw(mxCadObj As AxMxDrawX, pDrawData As DrawComponentInfo)
        Dim param = New InsParamBeam(pDrawData.FloorNum)
        DrawAimCadData(mxCadObj, pDrawData)
        InitXSymble(pDrawData.FloorNum, pDrawData.IsDeleteCpt)
        Dim listIns As New List(Of Comp)
        For Each pBeam As Beam In mObjCol
            ' Beams that yield no instance (a span shorter than 50 or no spans added) are skipped
            ' and never reach RecoResult.
            Dim pComp = DrawInsBeam(pBeam, pDrawData.FloorNum)
            If pComp Is Nothing Then
                Continue For
            End If
            listIns.Add(pComp)
            RecoResult.AddIns(pComp)
        Next
        Dim listEntity As New List(Of MxDrawEntity)
        ' Mirrored entities join listIns for closing and rebar refresh but are not added to
        ' RecoResult.
        If MirrorData(pDrawData.DrawingId, listEntity) Then
            For Each ent As MxDrawEntity In listEntity
                Dim pComp = XElementCreate.CreateAttrBase(PubModule.m_DbM.CptCadObj, ent)
                If pComp IsNot Nothing Then
                    listIns.Add(CType(pComp, Comp))
                End If
            Next
        End If
        DoubleProgress.SetProgressCPT("加载梁符号", DoubleProgress.GetCurProgressCPT() + 5)
        Dim tempSetClose = New SetClose()
        tempSetClose.SubSetClose(New List(Of Integer) From {param.FloorNum}, pDrawData.ComponentType)
        Dim layerMan = New LayerManager(PubModule.m_DbM.CptCadObj)
        ' Start and Commit bracket the visibility change, the rebar refresh and the error marking
        ' below.
        layerMan.Start()
        layerMan.SetLayerVisible(pDrawData.FloorNum, True, False, True, False)
        PubModule.m_DbM.CptCadObj.UpdateDisplay()
        For Each beamIns In listIns
            CustomRebarFun.RefreshZzFun(beamIns, False, False)
        Next
        SetNotSureBeam(listIns)
        layerMan.Commit()
        DoubleProgress.SetProgressCPT("生成控筋", DoubleProgress.GetCurProgressCPT() + 10)
        Dim mRecoBeamRebar As New RecoBeamRebar
        mRecoBeamRebar.RecoRebarByXInstanceBaseBeams(True, ComponentName.梁)

    End Sub

    ''' <summary>
    ''' Example: NotSureInsDic {101→7, 102→7, 103→9}; if only instance 101 carries
    ''' JzMoreThenOneDimensionInGroup, group 7 is collected, so 101 and 102 get NotSureBeam and 103
    ''' does not.
    ''' </summary>
    Private Sub SetNotSureBeam(listBeam As List(Of XInstanceBeam))
        If NotSureInsDic.Count = 0 Then
            Return
        End If
        Dim listBeamId As New List(Of Integer)
        Dim constBeamIdList As New List(Of Int64)
        For Each pBeam In listBeam
            If pBeam.GetErrors().Contains(DB.CptErrorType.JzMoreThenOneDimensionInGroup) Then
                If NotSureInsDic.ContainsKey(pBeam.Id) Then
                    listBeamId.Add(NotSureInsDic(pBeam.Id))
                End If
            End If
        Next
        For Each kvp In NotSureInsDic
            If listBeamId.Contains(kvp.Value) Then
                constBeamIdList.Add(kvp.Key)
            End If
        Next
        For Each pBeam In listBeam
            If constBeamIdList.Contains(pBeam.Id) Then
                DB.CptErrorTypeUtil.AddError(pBeam.GetEntity, DB.CptErrorType.NotSureBeam)
            End If
        Next
    End Sub

    Private Function CreateXSymble(pBeam As Beam, floor As Integer) As XSymbleBeam
        ' A width of 0 is filled from the beam geometry before the name is built, so the name and
        ' any new symbol use the measured width.
        If pBeam.BeamDim.Width = 0 Then
            pBeam.BeamDim.Width = pBeam.GetWidth()
        End If
        Dim beamBlockName = TextUtil.CreateBeamName(pBeam.BeamDim.Name, pBeam.BeamDim.Width, pBeam.BeamDim.Height, pBeam.BeamDim.SpanStr)
        Dim pSymbleBeam As XSymbleBeam = Nothing
        If mSymbleDic.ContainsKey(beamBlockName) Then
            pSymbleBeam = CType(mSymbleDic(beamBlockName), XSymbleBeam)
        Else
            pSymbleBeam = PubModule.m_DbM.MxDraw.CreateXSymbleBeam(pBeam.BeamDim.Name, floor, pBeam.BeamDim.Width, pBeam.BeamDim.Height, pBeam.BeamDim.SpanStr, False)
            ' Marks the symbol as created during this recognition rather than loaded from the
            ' floor.
            pSymbleBeam.IsRecoNew = True
            If Not mSymbleDic.ContainsKey(pSymbleBeam.FullName) Then
                mSymbleDic.Add(pSymbleBeam.FullName, pSymbleBeam)
            End If
        End If
        Return pSymbleBeam
    End Function

    Private Function DrawInsBeam(pBeam As Beam, floor As Integer) As XInstanceBeam
        Dim pSymble = CreateXSymble(pBeam, floor)
        Dim insBeam = DrawXInstance.DrawBeam(pSymble)
        Dim dimPoly As MxDrawPoints = Nothing
        If pBeam.BeamDim.EntiyPolyline IsNot Nothing Then
            dimPoly = PolylineUtil.ToPoints(pBeam.BeamDim.EntiyPolyline)
        End If
        ' Only the first two points of the dimension polyline are used, and only when it has at
        ' least two.
        If dimPoly IsNot Nothing AndAlso dimPoly.Count > 1 Then
            insBeam.JzFirstPt = dimPoly.Item(0)
            insBeam.JzSecondPt = dimPoly.Item(1)
        End If

        Dim linkSpanList = pBeam.ToLinkListSpan
        For i = 0 To linkSpanList.Count - 1
            Dim gSpan = linkSpanList(i)
            Dim len = gSpan.GetCenterPolyline.GetLength2()
            ' One span shorter than 50 discards the whole instance, even after earlier spans were
            ' added.
            If len < 50 Then
                insBeam.GetEntity.Erase()
                Return Nothing
            End If
            Dim pSpan As XInstanceBaseBeamSpan
            ' In-situ width and height override the span; otherwise 0, 0 is passed.
            If gSpan.HasSituDim Then
                pSpan = insBeam.AddSpan(gSpan.GetCenterPolyline, gSpan.SituWidth, gSpan.SituHeight)
            Else
                pSpan = insBeam.AddSpan(gSpan.GetCenterPolyline, 0, 0)
            End If
            If pSpan Is Nothing Then
                Continue For
            End If
        Next

        ' If every AddSpan returned Nothing the empty instance is erased.
        If insBeam.SpanCount = 0 Then
            insBeam.GetEntity.Erase()
            Return Nothing
        End If
        ' The group id is recorded only for instances that survive, so SetNotSureBeam never sees
        ' erased ones.
        If pBeam.MoreThenOneDimInGroupID <> 0 Then
            NotSureInsDic.Add(insBeam.Id, pBeam.MoreThenOneDimInGroupID)
        End If
        Dim pErr = pBeam.GetBeamErr()
        If Not pErr.IsNothing Then
            DB.CptErrorTypeUtil.SetError(insBeam.GetEntity, pErr.GetErrors)
        End If
        insBeam.Refresh(False)
        Return insBeam
    End Function

    ''' <summary>
    ''' Uses a fresh handle, so its symbol cache holds only this floor's symbols; dBeamCount grows
    ''' only when an instance is drawn, and pyNum sets both start and end level offsets.
    ''' </summary>
    Public Shared Sub DrawBeam(mxCadObj As AxMxDrawX, pBeam As Beam, pParamClass As XDbInstance.InsParamBeam, pyNum As Double, ByRef dBeamCount As Integer)
        Dim pHandle As New BeamHandle
        pHandle.InitXSymble(pParamClass.FloorNum, False)
        LayerOperate.SetLayerVisible(PubModule.m_DbM.CptCadObj, pParamClass.GetCptLayer, True)
        Dim pInsBeam = pHandle.DrawInsBeam(pBeam, pParamClass.FloorNum)
        If pInsBeam Is Nothing Then
            Return
        End If
        pInsBeam.StartLevelOffset = pyNum
        pInsBeam.EndLevelOffset = pyNum
        dBeamCount += 1
        Dim tempSetClose = New SetClose()
        ' Closes this one beam, then refreshes it and its rebar data with both flags on, unlike
        ' the batch path in Draw.
        tempSetClose.SetCloseBeam(pInsBeam.GetEntity)
        pInsBeam.Refresh(False)
        CustomRebarFun.RefreshZzFun(pInsBeam, True, True)
    End Sub

    Public Overrides Sub CopyEntityToFloorNum(mxCadObj As AxMxDrawX, param As CopyInfoParam)
        Dim pParamClass = New InsParamBeam(param.FloorId)
        ' Existing beams on the target floor are deleted before copying.
        PubModule.m_DbM.MxDraw.DeleteByComponentType(ComponentName.梁, param.FloorId, True)

        Dim pEntColl = GetGroupByBlockName(mxCadObj, param.Datas)
        For Each itemColle As List(Of MxDrawEntity) In pEntColl

            ' Each group shares one block name, so the first entity's name selects the symbol
            ' copied once for the whole group.
            Dim friendOrgName As String = XComponentParam.GetBlockName(mxCadObj, itemColle(0).ObjectID)
            Dim beamSymble = PubModule.m_DbM.MxDraw.CopyByXSymble(PubModule.m_DbM.MxDraw.HandleToXSymble(friendOrgName), param.FloorId, False, False)
            ' A group whose symbol cannot be copied is skipped entirely.
            If beamSymble Is Nothing Then Continue For
            For Each pEnt As MxDrawCustomEntity In itemColle
                Dim attachEnt = XComponentParam.CopyBeam(pEnt, True)
                attachEnt.Layer = pParamClass.GetCptLayer
                ' Each copy is moved to the target floor's layer and rebound to the copied
                ' symbol's handle.
                XComponentParam.SetBlockName(attachEnt, beamSymble.GetHandle)
            Next
        Next
    End Sub
End Class
End Namespace
