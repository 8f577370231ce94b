' Draws foundation beams of the JCL component type into the CAD drawing for one floor and turns
' each Beam into an XInstanceFoundationBeam with its spans, top level, errors and rebar. Draw runs
' the whole batch: InitXSymble fills the symbol cache from the floor's existing symbols,
' DrawInsBeam builds one instance per beam through CreateXSymble, and layer display, rebar
' refresh, rebar recognition and mirroring follow. DrawJCL is a shared entry that draws a single
' beam with a fresh handle. The cache must be filled before CreateXSymble runs, so beams that
' share a key reuse one symbol rather than creating duplicates.
Imports AxMxDrawXLib
Imports RaldaZa.MxBase
Imports BelneVia
Imports BelneVia.Box
Imports RenraRio
Imports RenraRio.DB
Imports RenraRio.DB.BaseData
Imports DorroVio
Imports MxDrawXLib

Namespace CxFmLib

    Public Class JCLHandle
        Inherits CxDrawHandle

        ''' <summary>
        ''' Symbol cache keyed by FullName, shared between InitXSymble and CreateXSymble for the
        ''' lifetime of this handle.
        ''' </summary>
        Dim mSymbleDic As New Dictionary(Of String, XDbSymble.XSymble)

        Public Sub New()
            MyBase.New()
            Me.ComponentType = ComponentTypeEnum.JCL
        End Sub
        ''' <summary>
        ''' Adds the floor's existing JCL symbols to the cache and skips names already present; when
        ''' the floor has none, the cache is cleared so symbols from another floor are not reused.
        ''' </summary>
        Private Sub InitXSymble(floor As Integer, isDelXsymble As Boolean)
            Dim listXSymble = m_DbM.MxDraw.GetXSymbleOfType(ComponentTypeEnum.JCL, floor)
            If listXSymble Is Nothing OrElse listXSymble.Count = 0 Then
                mSymbleDic.Clear()
                Return
            End If
            For Each pItem In listXSymble
                If mSymbleDic.ContainsKey(pItem.FullName) = False Then
                    mSymbleDic.Add(pItem.FullName, pItem)
                End If
            Next
        End Sub
        Public Overrides Sub Draw(mxCadObj As AxMxDrawX, pDrawData As DrawComponentInfo)
            ' Used only to derive each beam's top level from its section height.
            Dim param2 As New XDbInstance.InsParamFoundationBeam(pDrawData.FloorNum)
            DrawAimCadData(mxCadObj, pDrawData)
            ' Must run before DrawInsBeam so that CreateXSymble can find existing symbols.
            Me.InitXSymble(pDrawData.FloorNum, False)
            Dim listBeamXInstance As New List(Of XDbInstance.XInstanceFoundationBeam)
            For Each item As Beam In mObjCol
                Dim xbeamIns = DrawInsBeam(item, pDrawData.FloorNum)
                ' A rejected beam has already had its entity erased inside DrawInsBeam.
                If xbeamIns Is Nothing Then
                    Continue For
                End If
                Dim topLevel = param2.GetTopLevel(item.BeamDim.Height)
                ' The same top level is written to the shared symbol and to the instance.
                CType(xbeamIns.GetXSymble, XDbSymble.XSymbleFoundationBeam).TopLevel = topLevel
                xbeamIns.TopLevel = topLevel
                listBeamXInstance.Add(xbeamIns)
                RecoResult.AddIns(xbeamIns)
            Next

            ' The floor's layers are made visible and the display is updated before rebar is
            ' refreshed; Commit runs only after all instances are refreshed.
            Dim lm As New LayerManager(m_DbM.CptCadObj)
            lm.Start()
            lm.SetLayerVisible(pDrawData.FloorNum, True, False, True, False)
            m_DbM.CptCadObj.UpdateDisplay()

            For Each itemIns In listBeamXInstance
                CustomRebarFun.RefreshZzFun(itemIns, False, False)
            Next
            lm.Commit()
            ' Moves the progress bar forward by 10 from its current value.
            DevControlEx.DoubleProgress.SetProgressCPT("正在还原主梁配筋...", DevControlEx.DoubleProgress.GetCurProgressCPT + 10)
            Dim reco As New RecoBeamRebar
            ' Runs once after all instances exist, because it recognises rebar across every
            ' foundation-beam instance.
            reco.RecoRebarByXInstanceBaseBeams(True, ComponentTypeEnum.JCL)
            MirrorData(pDrawData.DrawingId, Nothing)
        End Sub

        ''' <summary>
        ''' Returns Nothing after erasing the new entity when any span's centre line is 50 or
        ''' shorter, or when no span was added. For example, spans of 300 and 50 stop at the second
        ''' span.
        ''' </summary>
        Private Function DrawInsBeam(pBeam As Beam, floor As Integer) As XDbInstance.XInstanceFoundationBeam
            Dim xBeamSymble = CreateXSymble(pBeam, floor)
            Dim xBeamIns As XDbInstance.XInstanceFoundationBeam = DrawXInstance.DrawFoundationBeam(xBeamSymble)
            Dim ptArr As MxDrawPoints = Nothing

            If pBeam.BeamDim.EntiyPolyline IsNot Nothing Then
                ptArr = RaldaZa.MxBase.MxMath.PolylineUtil.ToPoints(pBeam.BeamDim.EntiyPolyline)
            End If
            ' Needs at least two points; the first two become the instance's JzFirstPt and
            ' JzSecondPt.
            If ptArr IsNot Nothing AndAlso ptArr.Count > 1 Then
                xBeamIns.JzFirstPt = ptArr.Item(0)
                xBeamIns.JzSecondPt = ptArr.Item(1)
            End If
            Dim listTempSpan As List(Of GriderSpan) = pBeam.ToLinkListSpan
            Dim errNew As ErrorClass
            For i = 0 To listTempSpan.Count - 1
                Dim tmpSpan = listTempSpan(i)
                If tmpSpan.GetCenterPolyline.GetLength2 < 50 Then
                    xBeamIns.GetEntity.Erase()
                    Return Nothing
                End If
                If tmpSpan.GetCenterPolyline.GetLength2 <= 50 Then
                    xBeamIns.GetEntity.Erase()
                    Return Nothing
                End If
                Dim newxInsSpan As XDbInstance.XInstanceBaseBeamSpan
                ' Spans without an in-situ dimension pass width and height 0.
                If tmpSpan.HasSituDim Then
                    newxInsSpan = xBeamIns.AddSpan(tmpSpan.GetCenterPolyline, tmpSpan.SituWidth, tmpSpan.SituHeight)
                Else
                    newxInsSpan = xBeamIns.AddSpan(tmpSpan.GetCenterPolyline, 0, 0)
                End If
                If newxInsSpan Is Nothing Then
                End If
            Next
            If xBeamIns.SpanCount = 0 Then
                xBeamIns.GetEntity.Erase()
                Return Nothing
            End If


            ' Beam errors are attached to the entity before the final refresh.
            errNew = pBeam.GetBeamErr
            If errNew.IsNothing = False Then
                CptErrorTypeUtil.SetError(xBeamIns.GetEntity, errNew.GetErrors)
            End If
            xBeamIns.Refresh(False)
            Return xBeamIns
        End Function

        ''' <summary>
        ''' 创建新的基础梁Xsymble
        ''' </summary>
        ''' <returns></returns>
        Private Function CreateXSymble(pBeam As Beam, floor As Integer) As XDbSymble.XSymbleFoundationBeam
            '类型-宽-高-跨度 =构件：原始标注（要求）
            If pBeam.BeamDim.Width = 0 Then
                ' A width of 0 is replaced on the beam itself, so both the key and any newly
                ' created symbol use the real width.
                pBeam.BeamDim.Width = pBeam.GetWidth
            End If
            ' The key combines name, width, height and span string, so beams that match in all
            ' four share one symbol.
            Dim key = BelneVia.TextUtil.CreateBeamName(pBeam.BeamDim.Name, pBeam.BeamDim.Width, pBeam.BeamDim.Height, pBeam.BeamDim.SpanStr)
            Dim xBeamSymble As XDbSymble.XSymbleFoundationBeam = Nothing
            If mSymbleDic.ContainsKey(key) Then
                xBeamSymble = CType(mSymbleDic(key), XDbSymble.XSymbleFoundationBeam)
            Else
                'name, floor, width, height, spanStr
                xBeamSymble = m_DbM.MxDraw.CreateXSymbleFoundationBeam(pBeam.BeamDim.Name, floor, pBeam.BeamDim.Width, pBeam.BeamDim.Height, pBeam.BeamDim.SpanStr, False)
                ' Marks symbols created during this run as opposed to ones loaded by InitXSymble.
                xBeamSymble.IsRecoNew = True
                ' Stored under FullName, which later InitXSymble calls also use.
                If mSymbleDic.ContainsKey(xBeamSymble.FullName) = False Then
                    mSymbleDic.Add(xBeamSymble.FullName, xBeamSymble)
                End If
            End If
            Return xBeamSymble
        End Function

        ''' <summary>
        ''' dBeamCount receives the span count only when the beam is drawn; otherwise it keeps its
        ''' incoming value.
        ''' </summary>
        Public Shared Sub DrawJCL(mxCadObj As AxMxDrawX, pBeam As Beam, pParamClass As XDbInstance.InsParamFoundationBeam, ByRef dBeamCount As Integer)
            Dim jclHandle As New JCLHandle()
            jclHandle.InitXSymble(pParamClass.FloorNum, False)
            ' The component layer is made visible before drawing.
            RaldaZa.MxBase.Layer.LayerOperate.SetLayerVisible(m_DbM.CptCadObj, pParamClass.GetCptLayer, True)
            Dim xBeamIns = jclHandle.DrawInsBeam(pBeam, pParamClass.FloorNum)
            If xBeamIns Is Nothing Then
                Return
            End If
            dBeamCount = xBeamIns.SpanCount
            CustomRebarFun.RefreshZzFun(xBeamIns, True, True)
        End Sub
    End Class
End Namespace
