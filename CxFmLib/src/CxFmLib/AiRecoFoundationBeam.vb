' Recognizes foundation beams from drawing entities inside the rectangle mMinPt to mMaxPt and
' returns them through a JCLHandle. GetHandle runs a fixed pipeline: set up parameters, collect
' dimension text, gather and prune curves, find beam edges between supports, attach dimensions,
' join spans into beams, add arc beams and, if a project setting allows, nameless beams. Each step
' reads state an earlier step fills: InitData creates mBeamSpanArray and its rule parameters,
' GetAllCurves sets mRecoLineArc, and span recognition fills mBeamSpanArray, so the call order
' must stay as it is. The span-end overrides look for a neighbouring column first and fall back to
' a foundation support.
Imports DorroVio
Imports DorroVio.BeamInfo
Imports RaldaZa
Imports RaldaZa.MxBase
Imports RenraRio.DB
Imports CxFmFunctionLibraryDM
Imports BelneVia
Imports RenraRio
Imports DevControlEx
Namespace CxFmLib
Public Class AiRecoFoundationBeam
    Inherits AiRecognitionBeam

    ''' <summary>
    ''' Created once in the constructor; every GetHandle call refills this same instance with
    ''' SetObjCol and returns it.
    ''' </summary>
    Protected mJCLHandle As JCLHandle

    Public Sub New()
        MyBase.New
        mJCLHandle = New JCLHandle()
    End Sub

    Public Overrides Function GetHandle() As CxDrawHandle
        InitData()
        DoubleProgress.SetProgressCPT(10008, DoubleProgress.GetCurProgressCPT)
        GetDimetionText()
        DoubleProgress.SetProgressCPT(26122, DoubleProgress.GetCurProgressCPT)
        GetAllCurves()
        ' Without box lines there is nothing to pair into beam edges, so recognition stops here
        ' with a message exception instead of running the later steps on empty data.
        If mRecoLineArc.BoxLineArry.IsNull() Then
            Throw New MessageException(GetErrPrefix() & 26140)
        End If

        DoubleProgress.SetProgressCPT(26162, DoubleProgress.GetCurProgressCPT)
        RecoAllSpanBeam()
        DoubleProgress.SetProgressCPT(26180, DoubleProgress.GetCurProgressCPT)
        RecoCombineLastDimetion()
        DoubleProgress.SetProgressCPT(26202, DoubleProgress.GetCurProgressCPT)
        Dim beamArray = ConnectSpanBeam()
        DoubleProgress.SetProgressCPT(26220, DoubleProgress.GetCurProgressCPT)
        RecoArcBeam(mRecoLineArc.BoxArcArry.GetListCxArc(mBeamSpanArray.LayerColor), beamArray)
        ' Nameless beams are looked for only when the project parameter read in GetRecoParam is
        ' true; they are matched against the beams already connected in beamArray.
        If mBeamSpanArray.BeamRecoParam.IsGetNoNameBeam Then
            DoubleProgress.SetProgressCPT(26242, DoubleProgress.GetCurProgressCPT)
            Dim jclType As String = PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.识图_梁识图_无名称梁识别类型).AsString()
            RecoNoNameBeam(beamArray, jclType)
        End If
        mJCLHandle.SetObjCol(beamArray.ToCollection)
        Return mJCLHandle
    End Function

    ''' <summary>
    ''' Must run before GetAllCurves, which reads mBeamSpanArray.BeamRecoParam for its removal
    ''' distances. The ids from the axis handle are collected here and handed to the curve reader in
    ''' GetAllCurves.
    ''' </summary>
    Protected Sub InitData()
        mFilterClass = FilterClassUtil.GetFBTypeFilter(False)
        mIdSet.UnionWith(MyBase.AxisHandle.RecoIds)
        mBeamSpanArray = New FlloweRecoBeamSpanParam(mMinPt, mMaxPt)
        mDimArray = New BeamInfo.BeamDimArray(mMinPt, mMaxPt)
        mBeamSpanArray.BeamRecoParam = GetRecoParam()
    End Sub

    ''' <summary>
    ''' Copies project-level recognition settings into a fresh rule object; any field not set here
    ''' keeps whatever default BeamRecoRuleParam gives it.
    ''' </summary>
    Private Function GetRecoParam() As BeamRecoRuleParam
        Dim recoParam As New BeamRecoRuleParam()
        recoParam.DelCurveInPolygonByColumn_ExpendDist = PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.识图_梁识图_延伸构件删线以及删梁距离).AsDouble()
        recoParam.CTextToCSize_MinDist = PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.识图_梁识图_梁宽度到标注距离).AsDouble()
        recoParam.GetSpanByColumn_ExpendDist = PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.识图_梁识图_通过柱定梁跨延伸的距离).AsDouble()
        recoParam.GetSpanByIF_ExpendDist = PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.识图_梁识图_通过承台定梁跨延伸的距离).AsDouble()
        recoParam.GetDimLineByLayer_MinPercentage = PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.识图_梁识图_梁标注最小百分比).AsDouble()
        recoParam.GetDimLineByText_RLExpendDist = PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.识图_梁识图_梁标注文字延伸值).AsDouble()
        recoParam.NodimlineDimToBeamMaxDist = PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.识图_梁识图_通过标注识别无标注梁的最大距离).AsDouble()
        recoParam.DimLineToSpan_MaxDist = PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.识图_梁识图_利用标注识别无标注梁的最大距离).AsDouble()
        recoParam.IsGetNoNameBeam = PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.识图_梁识图_是否要识别无名称梁).AsBoolean()
        Return recoParam
    End Function

    ''' <summary>
    ''' Columns are handled before foundation supports. For columns, a second pass with the project
    ''' angle value runs only when the first pass at 15 leaves PoleInsectCurvePercentage below 1,
    ''' and JudgeSupportAngle is switched on first. For foundation supports both passes always run.
    ''' </summary>
    Protected Sub RecoAllSpanBeam()
        Dim spanCollColumn =
                mRecoLineArc.DrawObj.GetAllSupport(GetType(SupportColumn))
        If spanCollColumn.Count <> 0 Then
            AiRecoBeamEageLine(spanCollColumn, 15)
            If mRecoLineArc.ResultParam.PoleInsectCurvePercentage < 1 Then
                mBeamDimParam.JudgeSupportAngle = True
                AiRecoBeamEageLine(spanCollColumn, PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.识图_梁识图_桩承台角度差).AsInteger())
            End If

        End If
        Dim spanCollIF =
                mRecoLineArc.DrawObj.GetAllSupport(GetType(SupportIF))
        If spanCollIF.Count <> 0 Then
            ' The component type and the line removal are set before the edge passes so that those
            ' passes see the foundation layer's lines already cleared.
            mBeamSpanArray.RecoComponentType = mRecoLineArc.DrawObj.DLJCLayer
            RemoveInDljcLines()
            AiRecoBeamEageLine(spanCollIF, 15)
            AiRecoBeamEageLine(spanCollIF, PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.识图_梁识图_桩承台角度差).AsInteger())
        End If
        ' Called after all edge passes so the bounds cover every span found.
        mBeamSpanArray.InitMaxBouding()
    End Sub

    Protected Sub RecoCombineLastDimetion()
        RecoAllBeamDim()
        GetDbBeamDimData()
        MappingBeamSpanDim()
    End Sub

    ''' <summary>
    ''' Fills width and height for dimensions that have no size of their own, using database symbols
    ''' of the same type and floor matched by name. If several symbols share a name, the first one
    ''' in the list wins because of Exit For. With no symbols the dimensions are left unchanged.
    ''' </summary>
    Protected Sub GetDbBeamDimData()
        Dim dbBeamSymbleList As List(Of XDbSymble.XSymble) =
                PubModule.m_DbM.MxDraw.GetXSymbleOfType(XDb.XDbSymbleType.基础梁, mFloorNum)
        If dbBeamSymbleList Is Nothing OrElse dbBeamSymbleList.Count = 0 Then
            Return
        End If
        For Each beamDim In mDimArray.BoxBeamDims.GetAllItems
            If beamDim.IsHasSize Then Continue For
            For Each symbleBeam As XDbSymble.XSymbleFoundationBeam In dbBeamSymbleList
                If symbleBeam.Name = beamDim.Name Then
                    beamDim.Height = symbleBeam.Height
                    beamDim.Width = symbleBeam.Width
                    Exit For
                End If
            Next
        Next
        ' Dimensions found without a dimension line get the same name lookup as the boxed ones
        ' above.
        For Each beamDim As BeamInfo.BeamDim In mBeamDimParam.NoDimLineBeamDimCol
            If beamDim.IsHasSize Then Continue For
            For Each symbleBeam As XDbSymble.XSymbleFoundationBeam In dbBeamSymbleList
                If symbleBeam.Name = beamDim.Name Then
                    beamDim.Height = symbleBeam.Height
                    beamDim.Width = symbleBeam.Width
                    Exit For
                End If
            Next
        Next
    End Sub

    Protected Sub GetAllCurves()
        Dim curveParam = New RecoLineArcParam()
        curveParam.IsSplitCurve = True
        curveParam.MinPt = mMinPt
        curveParam.MaxPt = mMaxPt
        curveParam.TaggedType = ETaggedType.梁跨
        Dim allCurves = New RecoLineArc(curveParam)
        Dim columnCol As Collection = New Collection
        Dim ICol As Collection = New Collection
        Dim jclType As String = PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.识图_梁识图_基础图框读取类型).AsString()
        ' The setting picks which outlines are read: only columns, only foundation outlines, or
        ' both for any other value. The unused collection stays empty, so with only foundation
        ' outlines no curves are removed around columns further down.
        Select Case jclType
            Case "柱子图层"
                columnCol = GetAllPointCptEageLineCol(通用常量_柱.ZZ_Layer, mFloorNum)
            Case "独基图层"
                ICol = GetAllPointCptEageLineCol(通用常量_柱.JCL_Layer, mFloorNum)
            Case Else
                columnCol = GetAllPointCptEageLineCol(通用常量_柱.ZZ_Layer, mFloorNum)
                ICol = GetAllPointCptEageLineCol(通用常量_柱.JCL_Layer, mFloorNum)
        End Select

        Dim jcqColl =
            GetWallProfileCol(通用常量_墙.QT_Layer, mFloorNum)
        allCurves.DrawObj.DrawColumn(columnCol)
        allCurves.DrawObj.DrawIndependentFoundation(ICol)

        ' Tagged entities are cleared and the id set is assigned before GetAllLines, since the
        ' lines are read in that call.
        EliminateTageedData(ETaggedType.梁跨)
        curveParam.IdSet = mIdSet
        allCurves.GetAllLines()

        ' Curves lying inside wall profiles and inside column outlines are dropped, each polygon
        ' grown by its own distance, so they are not taken as beam edges.
        RemoveInCloseCurve(allCurves, jcqColl, mBeamSpanArray.BeamRecoParam.DelCurveInPolygonByCorewall_ExpendDist)
        RemoveInCloseCurve(allCurves, columnCol, mBeamSpanArray.BeamRecoParam.DelCurveInPolygonByColumn_ExpendDist)

        mRecoLineArc = allCurves
        ' Dimension recognition gets its own object from Clone, while mRecoLineArc is used for
        ' span work.
        mDimRecoLineArc = allCurves.Clone
    End Sub

    ''' <summary>
    ''' Collects DIMTEXT entities in the rectangle and keeps only untagged ones or those tagged 连梁
    ''' before recognizing dimensions from them. If the query returns Nothing, no dimensions are
    ''' recognized.
    ''' </summary>
    Private Sub GetDimetionText()
        Const filterDimText As String = "DIMTEXT"

        Dim dimTextEntCol = MxGraphic.GraphicFilter.GetEntityOfRect(mMinPt, mMaxPt, "",
                                filterDimText, True, False)
        If dimTextEntCol Is Nothing Then Return
        Dim dimTextEntColIdx As Integer = 0
        ' The index advances only when an entity is kept, because RemoveAt shifts the next entity
        ' into the current slot. For tags [无, 梁跨, 连梁]: slot 0 is kept, slot 1 is removed, the 连梁
        ' entity moves into slot 1 and is kept, and the list ends with two entities.
        Do While dimTextEntColIdx < dimTextEntCol.Count
            Dim dimTextEnt = dimTextEntCol(dimTextEntColIdx)
            Dim textTaggedValue =
                    GraphicFilterTagged.GetTaggedValue(dimTextEnt, CxTaggedStrings.CxLineArcText)
            If textTaggedValue = ETaggedType.无 Then
                dimTextEntColIdx += 1
            ElseIf textTaggedValue = ETaggedType.连梁 Then
                dimTextEntColIdx += 1
            Else
                dimTextEntCol.RemoveAt(dimTextEntColIdx)
            End If
        Loop
        RecoBeamDimetion(dimTextEntCol)
    End Sub

    Public Overrides Function GetComponentType() As String
        Return XDb.XDbSymbleType.基础梁
    End Function

    ''' <summary>
    ''' Probes the span's line around its start, between the point reached with 100 and the one
    ''' reached with -10 from GetExtendPoint, for an intersecting support. Columns are tried first
    ''' and their angle is recorded with AddAngle. Foundation supports are tried only if no column
    ''' was hit, and no angle is recorded for them.
    ''' </summary>
    Protected Overrides Sub SetBeamSpanStartCrossPole(ByRef span As BeamSpan)
        '设置跨的旁边延伸的第一个柱子
        If Not span.StartSupport.IsNothing Then Return
        Const extendLen As Double = 100
        Dim spanLen = span.GetRealWidth
        Dim curLine = span.ToLine
        Dim newEndPt = MxMath.GeometryMath.GetExtendPoint(curLine.EndPoint, curLine.StartPoint, extendLen)
        Dim prevEndPt = MxMath.GeometryMath.GetExtendPoint(curLine.EndPoint, curLine.StartPoint, -10)
        If span.StartSupport.IsNothing Then
            Dim col = mRecoLineArc.DrawObj.GetSupportByInsectLine(newEndPt, prevEndPt, GetType(SupportColumn))
            If col.Count <> 0 Then
                span.StartSupport.AddSupport(col)
                AiRecoBeam.AddAngle(curLine, col)
            End If
        End If
        If span.StartSupport.IsNothing Then
            Dim col = mRecoLineArc.DrawObj.GetSupportByInsectLine(newEndPt, prevEndPt, GetType(SupportIF))
            If col.Count <> 0 Then
                span.StartSupport.AddSupport(col)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the start-side search, probing around the span's end point with the same 100 and
    ''' -10 distances and the same column-first order.
    ''' </summary>
    Protected Overrides Sub SetBeamSpanEndCrossPole(ByRef span As BeamSpan)
        '设置跨的旁边延伸的第一个柱子
        If Not span.EndSupport.IsNothing Then Return
        Const extendLen As Double = 100
        Dim spanLen = span.GetRealWidth
        Dim curLine = span.ToLine
        Dim nextStartPt = MxMath.GeometryMath.GetExtendPoint(curLine.StartPoint, curLine.EndPoint, extendLen)
        Dim newEndPt = MxMath.GeometryMath.GetExtendPoint(curLine.StartPoint, curLine.EndPoint, -10)
        If span.EndSupport.IsNothing Then
            Dim col = mRecoLineArc.DrawObj.GetSupportByInsectLine(nextStartPt, newEndPt, GetType(SupportColumn))
            If col.Count <> 0 Then
                span.EndSupport.AddSupport(col)
                AiRecoBeam.AddAngle(curLine, col)
            End If
        End If
        If span.EndSupport.IsNothing Then
            Dim col = mRecoLineArc.DrawObj.GetSupportByInsectLine(nextStartPt, newEndPt, GetType(SupportIF))
            If col.Count <> 0 Then
                span.EndSupport.AddSupport(col)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Joins spans in ordered passes: single spans with a supported end, then spans with columns at
    ''' both ends, then spans with columns or foundation supports. After that come second-support
    ''' beams and fuzzy matching, with SetOtherBeamSpanSupport rerun after each later pass so
    ''' supports found on the side are picked up. Only beams gathered in spanBeamCol are added to
    ''' the caller's beamArray.
    ''' </summary>
    Protected Overrides Sub ConnectSpanBeamFramBeam(ByRef beamArray As BeamArray, ByVal listGp As List(Of GriderParagraph))
        Dim spanBeamCol As Collection = New Collection
        Dim indexBeam As BeamArray = New BeamArray(beamArray.MgrBox)
        Dim spanList As List(Of GriderSpan) = New List(Of GriderSpan)
        '连接有一端是柱子（构件）的跨布置成梁
        Get1SpanBeam(indexBeam, listGp)
        '先连接两端都是柱子的
        GetFirstSupportBeams(indexBeam, listGp, {GetType(SupportColumn)})
        '然后才能連接有上城一端时柱子的
        GetFirstSupportBeams(indexBeam, listGp, {GetType(SupportColumn), GetType(SupportIF)})
        SetOtherBeamSpanSupport(indexBeam, spanBeamCol, spanList)
        GetSecondSupportBeams(indexBeam, listGp)
        SetOtherBeamSpanSupport(indexBeam, spanBeamCol, spanList)
        '进行模糊识别
        FuzzRecoBeam(indexBeam, listGp)
        '最后要再查找旁边柱子
        SetOtherBeamSpanSupport(indexBeam, spanBeamCol, spanList)
        For Each beam As Beam In spanBeamCol
            beamArray.AddBeam(beam)
        Next
    End Sub
End Class
End Namespace
