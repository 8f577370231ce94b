' Overlays drawing frames from a source MxDraw control onto a target control. For each drawing it
' finds axis lines inside the frame's bounds in the source and works out a shift that lines them
' up with axes already in the target. It then copies the frame's entities across onto a layer
' named after the drawing id. DrawingOverlayByInfo drives the run: it handles the first
' axis-reference drawing before the rest, collects per-drawing problems in one dictionary, and
' restores layer visibility at the end. Each copied source entity ends up with the handle of its
' copy stored in its extended data.
Imports AxMxDrawXLib
Imports RaldaZa.MxBase
Imports BelneVia
Imports RenraRio
Imports DevControlEx

Namespace CxFmLib
    Public Class DrawingOverlay
        Private mCadObj As AxMxDrawX
        Private mError As New ErrorClass
        ''' <summary>
        ''' Ids of drawings listed as mirror items in the project parameters, gathered once at
        ''' construction.
        ''' </summary>
        Private mMirrorIds As HashSet(Of Long)

        Public Sub New(pCadObj As AxMxDrawX)
            RenraRio.TalteTro.CxCustomEntityEvent.CreateDrawing(m_DbM, pCadObj)

            mCadObj = pCadObj

            Dim mirrorIds As New HashSet(Of Long)
            For Each data In m_DbM.ProjectDb.ProjectParameter.DrawingMirrorItem
                mirrorIds.Add(data.DrawingId)
            Next
            mMirrorIds = mirrorIds
        End Sub


        '''<summary>
        ''' 获取图纸中的轴线管理
        '''</summary>
        Private Function CreateAxisManager(info As RenraRio.DrawingInformation) As AxisManager

            ' Recognition runs on the source control, limited to the frame's min/max box, with
            ' blocks exploded and interval dimensions read; callers test IsNull on the result.
            Dim paramAxis As New DorroVio.AxisParam
            paramAxis.CadObj = m_DbM.DrawingCadObj
            paramAxis.IsExplode = True
            paramAxis.MinPt = info.MinPoint
            paramAxis.MaxPt = info.MaxPoint
            paramAxis.IsGetIntervalDim = True
            paramAxis.ExplodeBlockReferce = New DorroVio.AiFmExplodeBlock
            Dim AiReco = New DorroVio.AiRecoAxis(paramAxis)
            Dim axisManager = AiReco.GetAxisData()

            Return axisManager
        End Function

        '''<summary>
        ''' 更新单个图纸的联动信息
        '''</summary>
        Private Sub DrawingOverlayByInfo1(info As RenraRio.DrawingInformation, pDicErr As Dictionary(Of Long, String))
            Dim skipLayers As HashSet(Of String) = Nothing
            SingleProgress.SetProgress(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5574) & info.Name, 50)
            RenraRio.DbUpdateUtil.UpdateDrawingCatalogue(info.Name, info.Id)
            ' The source must be current because GetEntityOfRect below takes no control argument.
            m_DbM.DrawingCadObj.MakeCurrentOcx()

            Dim axisManger = CreateAxisManager(info)
            Dim targetAxisManager = AxisManager.CreateAxisManager(mCadObj)

            ' When no alignment is possible, the shift runs from the frame's min point to a
            ' freshly constructed point. Only the first error recorded for a drawing id is kept.
            Dim handle As New AxisHandle
            ' With no axes in the target there is nothing to align to, so the fallback shift is
            ' used; a missing source axis is still logged.
            If targetAxisManager.IsNull Then
                handle.MoveEndPt = New MxDrawXLib.MxDrawPointClass
                handle.MoveStartPt = info.MinPoint
                If axisManger.IsNull AndAlso Not pDicErr.ContainsKey(info.Id) Then
                    pDicErr.Add(info.Id, btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5590))
                End If
            Else
                If axisManger.IsNull Then
                    ' Once the target has axes, an axis-reference drawing must supply its own;
                    ' otherwise a MessageException stops the whole run.
                    If info.IsAxisRefer Then
                        Throw New MessageException(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5604))
                    End If

                    If Not pDicErr.ContainsKey(info.Id) Then
                        pDicErr.Add(info.Id, btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5590))
                    End If
                    handle.MoveEndPt = New MxDrawXLib.MxDrawPointClass
                    handle.MoveStartPt = info.MinPoint
                Else
                    ' GetMovePt fills the start and end points by matching source axes against
                    ' target axes; on failure this follows the same fallback as the no-axis case.
                    If Not targetAxisManager.GetMovePt(axisManger, handle.MoveStartPt, handle.MoveEndPt) Then
                        If info.IsAxisRefer Then
                            Throw New MessageException(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5650))
                        End If
                        Dim num = info.Id.ToString
                        If Not pDicErr.ContainsKey(info.Id) Then
                            pDicErr.Add(info.Id, btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5684))
                        End If
                        handle.MoveEndPt = New MxDrawXLib.MxDrawPointClass
                        handle.MoveStartPt = info.MinPoint
                    End If
                End If
            End If

            ' Layer for this drawing's copy, made from the prefix plus the drawing id. Its old
            ' contents in the target are deleted first, so repeating an overlay replaces the copy
            ' rather than stacking a second one.
            Dim newLyname = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(4422) & CStr(info.Id)

            BelneVia.MxDbOperation.DeleteEntitys(mCadObj, newLyname, True)
            m_DbM.DrawingCadObj.MakeCurrentOcx()

            Dim lsEnt = MxGraphic.GraphicFilter.GetEntityOfRect(info.MinPoint, info.MaxPoint, "", Nothing, False, False)
            If lsEnt Is Nothing Then
                Return
            End If

            ' Two layers of the drawing active in the UI are left out of the copy; their names are
            ' the same prefix and that drawing's id plus two suffixes.
            skipLayers = New HashSet(Of String)
            Dim activeStr = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(4422) & CStr(m_uiM.ActivityDwgNode.GetCurrentDrawingId())
            skipLayers.Add(activeStr & btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5700))
            skipLayers.Add(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(4422) & CStr(m_uiM.ActivityDwgNode.GetCurrentDrawingId()) & btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5740))

            Dim ents As MxDrawXLib.MxDrawEntity() = lsEnt.Where(Function(o) Not skipLayers.Contains(o.Layer)).Select(Function(o) o).ToArray

            Dim dicEnty As New Dictionary(Of String, MxDrawXLib.MxDrawEntity)
            For Each ent In ents
                ' Dimensions are still copied but are not tagged, so they get no link back.
                If TypeOf ent Is MxDrawXLib.MxDrawDimension Then
                    Continue For
                End If

                ' Each entity is tagged with its own handle before copying, so the copy carries
                ' the tag and can be matched after the explode.
                ent.SetxDataString(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5766), 0, ent.handle)
                dicEnty.Add(ent.handle, ent)
            Next

            If ents Is Nothing OrElse ents.Length = 0 Then
                Return
            End If

            ' Offset passed to the copy, combined from the two shift points by SumVector.
            Dim point = handle.MoveEndPt.SumVector(handle.MoveStartPt)

            Dim newBlock = MxGraphic.GraphicEdit.CopyEntityToMxCadObj(m_DbM.DrawingCadObj, mCadObj, newLyname, ents, point, "")

            ' Exploding the block leaves loose entities in the target. Each one's carried tag
            ' finds its source entity, whose tag is then overwritten with the copy's handle: a
            ' source entity with handle 1A whose copy gets 3F ends up tagged 3F.
            Dim sety = newBlock.Explode
            For i = 0 To sety.Count - 1
                Dim ety = CType(sety.AtObject(i), MxDrawXLib.MxDrawEntity)

                Dim handleStr = ety.GetxDataString2(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5766), 0)
                Dim ent As MxDrawXLib.MxDrawEntity = Nothing
                If dicEnty.TryGetValue(handleStr, ent) Then
                    ent.SetxDataString(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5766), 0, ety.handle)
                End If

                RenraRio.XComponentParam.SetEntityDrawOrder(mCadObj, ety.ObjectID, btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(76))
            Next

            ' The block itself is removed once its contents have been exploded.
            newBlock.Erase()

            mCadObj.MakeCurrentOcx()
            ' Entities matched by this filter in the target are erased before any axes are
            ' redrawn.
            Dim AxisEnts = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetAllEntity(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5798), Nothing, False)
            If AxisEnts IsNot Nothing Then
                For Each ent In AxisEnts
                    ent.Erase()
                Next
            End If

            If (info.IsAxisRefer) Then
                handle.DrawAxis(axisManger, info, mCadObj)
            End If

            ' A mirror line is drawn only if the target has none and this drawing is the project's
            ' mirror-axis border.
            If (targetAxisManager.MirrorLine Is Nothing) Then
                If (info.Id = m_DbM.ProjectDb.ProjectParameter.MirrorAxisBorderId) Then
                    handle.DrawMirrorLine(mCadObj, info)
                End If
            End If
            MxCustomMethod.UndoMark(mCadObj)
            mCadObj.ZoomAll()
        End Sub

        '''<summary>
        ''' 更新图框联动
        '''</summary>
        Public Sub DrawingOverlayByInfo(listNodes As List(Of RenraRio.DrawingInformation))
            Dim layer As New LayerManager(mCadObj)
            ' The visible layers are captured first so they can be restored at the end.
            Dim setPreviouslyVisLayer = layer.GetCurrentFloorVisibleLayer

            SingleProgress.SetProgress(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5804), 2)
            ' Progress step per drawing, e.g. with 4 drawings and no axis reference, the values
            ' 25, 50, 75 and 100 are sent.
            Dim val As Double = 100 / listNodes.Count
            Dim pDicErr As New Dictionary(Of Long, String)

            ' Only the first axis-reference drawing is overlaid here, ahead of the others, so its
            ' axes are in the target when the rest are aligned. It is then removed from the list
            ' and the loop exits at once, so the removal cannot shift the index, and its id is not
            ' among the ids reported at the end.
            For i = 0 To listNodes.Count - 1
                If listNodes(i).IsAxisRefer Then
                    SingleProgress.SetProgress(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5824), 1)
                    Dim num2 As String = Nothing
                    DrawingOverlayByInfo1(listNodes(i), pDicErr)
                    listNodes.RemoveAt(i)
                    Exit For
                End If
            Next

            Dim listNamj As New List(Of Long)
            For Each info In listNodes
                Dim intFloori = info.FloorNum(0)
                SingleProgress.SetProgress(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(5844) + info.Name, CInt(val))
                val += 100 / listNodes.Count
                DrawingOverlayByInfo1(info, pDicErr)
                listNamj.Add(info.Id)
            Next

            ' The count is used as a condition: any recorded error is stored in the project error
            ' data, and the affected ids are shown in the error form.
            If pDicErr.Count Then
                Dim ls2 = New List(Of Long)
                For Each kvp In pDicErr
                    m_DbM.ProjectDb.ErrorData.AddDwgOverlayErrData(kvp.Key, kvp.Value)
                    ls2.Add(kvp.Key)
                Next

                Dim pErrFrom = New ErrDrawingForm()
                pErrFrom.ShowFrom(ls2, mCadObj)

            End If

            ' Hide every layer, then re-show only those that were visible before the run.
            layer.SetAllLayerVisible(False, False)
            For Each vis In setPreviouslyVisLayer
                layer.SetLayerVisible(vis, True)
            Next

            ' Listeners receive the ids of the drawings handled in the second loop.
            m_DbM.RaiseDrawingOverlayEnd(Me, New CxEvent.DrawingOverlayEndArgs(listNamj))
            m_DbM.RaiseRequestUpdateDrawingOverlayFrm(Me, New CxEvent.UpdateDrawingOverlayFrmEventArgs, True)
        End Sub

    End Class

End Namespace
