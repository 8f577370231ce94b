' Recognizes beams in a rectangular window of one floor from drawing lines, arcs and beam text,
' building on AiRecognitionBeam. GetHandle runs a fixed pipeline: load recognition parameters,
' read beam text, gather curves with columns and core walls drawn in as supports, recognize spans
' from edge lines, attach dimensions, join spans into beams, then add arc beams and, if enabled,
' unnamed beams. Each step fills inherited fields (mRecoLineArc, mBeamSpanArray, mDimArray,
' mBeamDimParam) that later steps read, so the order cannot change. GetAllBeams is a Shared entry
' point that sets the window, floor, axes and entity ids from the whole drawing before calling
' GetHandle.
Imports ZenriRen
Imports ZenriRen.Coordinates
Imports BelneVia
Imports CxFmCommon.Constants
Imports BelneVia.Geometry
Imports RenraRio
Imports RenraRio.DB
Imports RenraRio.DB.BuildParameter
Imports DorroVio
Imports DorroVio.BeamInfo
Imports CxFmFunctionLibrary.Datas
Imports CxFmFunctionLibrary.GriderUtils
Imports CxFmFunctionLibrary.RecoRule
Imports CxFmFunctionLibrary.RecoRule.Param
Imports CxFmFunctionLibrary.TypeDefine
Imports CxFmLibDM.ModifyBeamLib
Imports CxFmToolDM.Machine
Imports CxOba.Common.Geometry
Imports CxOba.Common.Math
Imports CxOba.Manager
Imports DevControlEx
Imports DevExpress.XtraEditors
Imports MxDrawXLib
Imports NetExtension
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.SnapCpts.IntersectionPts
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa

Namespace CxFmLib
    Public Class AiRecoBeam
        Inherits AiRecognitionBeam


        ''' <summary>
        ''' Created in the constructor and given the recognized beams at the end of GetHandle; the
        ''' same instance is returned even when recognition stops early.
        ''' </summary>
        Protected mBeamHandle As BeamHandle '抛出对象

        Public Sub New()
            MyBase.New()

            mBeamHandle = New BeamHandle
        End Sub

        Public Overrides Function GetHandle() As CxDrawHandle
            ' Must run first: it creates mBeamSpanArray and mDimArray and loads the parameters
            ' that every later step reads.
            InitData()

            DoubleProgress.SetProgressCPT(10008, DoubleProgress.GetCurProgressCPT())
            GetDimetionText()

            DoubleProgress.SetProgressCPT(10024, DoubleProgress.GetCurProgressCPT())
            GetAllCurves()

            ' With no boxed lines there is nothing to recognize, so the empty handle is returned
            ' and no later step runs.
            If mRecoLineArc.BoxLineArry.IsNull Then Return mBeamHandle

            DoubleProgress.SetProgressCPT(10046, DoubleProgress.GetCurProgressCPT())
            ' Spans are recognized before dimensions so that RecoCombineLastDimetion has spans to
            ' map dimensions onto.
            RecoAllSpanBeam()

            DoubleProgress.SetProgressCPT(10064, DoubleProgress.GetCurProgressCPT())
            RecoCombineLastDimetion()

            DoubleProgress.SetProgressCPT(10082, DoubleProgress.GetCurProgressCPT())
            ' The joined beams in BeamArr are what arc, unnamed-beam and cleanup steps extend or
            ' prune.
            Dim BeamArr = ConnectSpanBeam()
            DoubleProgress.SetProgressCPT(10096, DoubleProgress.GetCurProgressCPT())
            ' Only arcs whose layer color matches the span array's LayerColor are passed in.
            RecoArcBeam(mRecoLineArc.BoxArcArry.GetListCxArc(mBeamSpanArray.LayerColor), BeamArr)

            ' Unnamed beams are recognized only when the project parameter enables it, using the
            ' project's beam dimension layer.
            If mBeamSpanArray.BeamRecoParam.IsGetNoNameBeam Then
                DoubleProgress.SetProgressCPT(10114, DoubleProgress.GetCurProgressCPT())
                Dim BeamDimLayer As String
                BeamDimLayer = m_DbM.ProjectDefaultDb.Parameter(BeamDimLayer_STR).AsString
                RecoNoNameBeam(BeamArr, BeamDimLayer)
            End If

            ' Invalid beams are removed before BeamArr becomes the handle's object collection.
            DeleteErrorBeam(BeamArr)
            mBeamHandle.SetObjCol(BeamArr.ToCollection)

            Return mBeamHandle
        End Function


        ''' <summary>
        ''' Builds a RecoLineArc over the window that splits curves, keeps closed curves and is
        ''' tagged as Beam. Columns and core walls are drawn in first, then lines are read and
        ''' curves inside their outlines are dropped. Throws if this floor has no recognized
        ''' columns.
        ''' </summary>
        Private Sub GetAllCurves()
            Dim LineArcParam As New RecoLineArcParam

            LineArcParam.IsSplitCurve = True
            LineArcParam.MinPt = mMinPt
            LineArcParam.MaxPt = mMaxPt
            LineArcParam.IsGetClose = True
            Dim TagType = ETaggedType.Beam
            LineArcParam.TaggedType = TagType

            Dim LineArc = New RecoLineArc(LineArcParam)

            ' 获得柱子剖面线
            Dim ColPll = GetAllPointCptEageLineCol(XDbSymble.CLASS_TYPE, mFloorNum)
            ' Columns are a precondition: without column outlines no span could find a support, so
            ' recognition stops with a message asking for columns to be recognized first.
            If ColPll Is Nothing OrElse ColPll.Count = 0 Then Throw New MessageException("未识别到" & mFloorNum & "层柱子,请先识别柱子.")
            ' 获得核心筒轮廓线
            Dim CoreWallCol As Collection = GetWallProfileCol(CorewallSymble.CLASS_TYPE, mFloorNum)
            ' 排除柱子
            LineArc.DrawObj.DrawColumn(ColPll)
            ' 排除核心筒
            LineArc.DrawObj.DrawCoreWall(CoreWallCol)

            '排除不相关的已识别梁的线
            EliminateTageedData(ETaggedType.Beam)

            ' IdSet is set on the same parameter object RecoLineArc was built with, before
            ' GetAllLines reads the lines.
            LineArcParam.IdSet = mIdSet
            LineArc.GetAllLines()

            ' Curves inside core wall outlines go first, then those inside columns, each outline
            ' widened by its own project distance.
            RemoveInCloseCurve(LineArc, CoreWallCol, mBeamSpanArray.BeamRecoParam.DelCurveInPolygonByCorewall_ExpendDist)
            RemoveInCloseCurve(LineArc, ColPll, mBeamSpanArray.BeamRecoParam.DelCurveInPolygonByColumn_ExpendDist)

            mRecoLineArc = LineArc
            ' The clone is kept as mDimRecoLineArc for dimension work, apart from mRecoLineArc.
            mDimRecoLineArc = LineArc.Clone
        End Sub
        ''' <summary>
        ''' Needs mMinPt, mMaxPt and AxisHandle set beforehand; GetAllBeams sets them.
        ''' </summary>
        Protected Sub InitData()
            mFilterClass = FilterClassUtil.GetBeamTypeFilter(False)

            ' Ids already recognized by the axis handle are added to the working id set.
            mIdSet.UnionWith(AxisHandle.RecoIds)
            mBeamSpanArray = New FlloweRecoBeamSpanParam(mMinPt, mMaxPt)
            mDimArray = New BeamDimArray(mMinPt, mMaxPt)

            mBeamSpanArray.BeamRecoParam = GetRecoParam()
        End Sub
        ''' <summary>
        ''' Reads every recognition threshold from the project's default database parameters.
        ''' </summary>
        Private Function GetRecoParam() As BeamRecoRuleParam
            Dim Param As New BeamRecoRuleParam

            Param.DelCurveInPolygonByColumn_ExpendDist = m_DbM.ProjectDefaultDb.Parameter(AiBeam_DelCurveInPolygonByColumn_Dist).AsDouble
            Param.DelCurveInPolygonByCorewall_ExpendDist = m_DbM.ProjectDefaultDb.Parameter(AiBeam_DelCurveInPolygonByCorewall_Dist).AsDouble
            Param.CTextToCSize_MinDist = m_DbM.ProjectDefaultDb.Parameter(AiBeam_CTextToCSize_MinDist).AsDouble
            Param.GetSpanByColumn_ExpendDist = m_DbM.ProjectDefaultDb.Parameter(AiBeam_GetSpanByColumn_Dist).AsDouble
            Param.GetSpanByCorewall_ExpendDist = m_DbM.ProjectDefaultDb.Parameter(AiBeam_GetSpanByCorewall_Dist).AsDouble
            Param.GetDimLineByLayer_MinPercentage = m_DbM.ProjectDefaultDb.Parameter(AiBeam_GetDimLineByLayer_MinPercentage).AsDouble
            Param.GetDimLineByText_RLExpendDist = m_DbM.ProjectDefaultDb.Parameter(AiBeam_GetDimLineByText_RLDist).AsDouble
            ' GetSpanByBeam_ExpendDist reads the same parameter as GetSpanByColumn_ExpendDist, so
            ' changing that parameter changes both.
            Param.GetSpanByBeam_ExpendDist = m_DbM.ProjectDefaultDb.Parameter(AiBeam_GetSpanByColumn_Dist).AsDouble
            Param.NodimlineDimToBeamMaxDist = m_DbM.ProjectDefaultDb.Parameter(AiBeam_NodimlineDimToBeamMaxDist).AsDouble
            Param.DimLineToSpan_MaxDist = m_DbM.ProjectDefaultDb.Parameter(AiBeam_DimLineToSpan_MaxDist).AsDouble
            Param.BeamMinWidth = m_DbM.ProjectDefaultDb.Parameter(BeamMinWidth_INT).AsInteger
            Param.BeamMaxWidth = m_DbM.ProjectDefaultDb.Parameter(BeamMaxWidth_INT).AsInteger
            Param.IsGetNoNameBeam = m_DbM.ProjectDefaultDb.Parameter(IsGetNoNameBeam_BOOL).AsBoolean
            Param.IsGetBandBeam = m_DbM.ProjectDefaultDb.Parameter(IsGetBandBeam_BOOL).AsBoolean
            Param.SpanMaxDist = m_DbM.ProjectDefaultDb.Parameter(AiBeam_BeamSpanMerge_ShortSpanMaxDist).AsInteger
            Return Param
        End Function

        ''' <summary>
        ''' Recognizes spans from beam edge lines against columns in three passes: distance 15,
        ''' distance 15 again with width mapping off and support angles checked, then the configured
        ''' column distance. A core wall pass follows if any core walls exist.
        ''' </summary>
        Protected Sub RecoAllSpanBeam()
            mBeamSpanArray.RecoComponentType = mRecoLineArc.DrawObj.PoleLayer
            Dim AllColumns As List(Of SupportBase)
            AllColumns = mRecoLineArc.DrawObj.GetAllSupport(GetType(SupportColumn))
            AiRecoBeamEageLine(AllColumns, 15)

            mBeamDimParam.IsMappingWidth = False
            mBeamDimParam.JudgeSupportAngle = True
            AiRecoBeamEageLine(AllColumns, 15)


            ' 以最远值，重新识别跨
            AiRecoBeamEageLine(AllColumns, mBeamSpanArray.BeamRecoParam.GetSpanByColumn_ExpendDist)

            Dim ListSp = mRecoLineArc.DrawObj.GetAllSupport(GetType(SupportCoreWall))
            If ListSp.Count <> 0 Then
                AiRecoBeamEageLine(ListSp, mBeamSpanArray.BeamRecoParam.GetSpanByCorewall_ExpendDist)
            End If

            ' Called after all passes so that the bounds cover every span found.
            mBeamSpanArray.InitMaxBouding()
        End Sub

        ''' <summary>
        ''' Recognizes beam dimensions, fills in missing sizes from beams already in the drawing,
        ''' then maps dimensions to spans.
        ''' </summary>
        Protected Sub RecoCombineLastDimetion()
            DoubleProgress.SetProgressCPT(10064, DoubleProgress.GetCurProgressCPT())
            RecoAllBeamDim()
            GetDbBeamDimData()

            DoubleProgress.SetProgressCPT(10166, DoubleProgress.GetCurProgressCPT())
            MappingBeamSpanDim()
        End Sub
        ''' <summary>
        ''' For each dimension with no size, copies Height and Width from the first beam symbol on
        ''' this floor with the same name. Boxed dimensions skip symbols flagged IsRecoNew;
        ''' dimensions with no dimension line do not. Does nothing if the floor has no beam symbols.
        ''' </summary>
        Protected Sub GetDbBeamDimData()
            Dim ListDb = m_DbM.MxDraw.GetXSymbleOfType(BeamSymble.CLASS_TYPE, mFloorNum)

            If ListDb Is Nothing OrElse ListDb.Count = 0 Then Exit Sub

            For Each BoxBeam As BoxItemArray(Of BeamDim) In mDimArray.BoxBeamDims
                For i = 0 To BoxBeam.Count - 1
                    Dim Dim1 = BoxBeam.Item(i)
                    If Dim1.IsHasSize Then Continue For

                    For Each Symble As XDbSymble.XSymbleBeam In ListDb
                        If Symble.IsRecoNew Then Continue For
                        If Symble.Name = Dim1.Name Then
                            Dim1.Height = Symble.Height
                            Dim1.Width = Symble.Width
                            Exit For
                        End If
                    Next
                Next
            Next
            For Each NoLineDim As BeamDim In mBeamDimParam.NoDimLineBeamDimCol
                If NoLineDim.IsHasSize Then Continue For

                For Each Symble As XDbSymble.XSymbleBeam In ListDb
                    If Symble.Name = NoLineDim.Name Then
                        NoLineDim.Height = Symble.Height
                        NoLineDim.Width = Symble.Width
                        Exit For
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Keeps only text on the beam text layer that is untagged or tagged as Beam, then passes
        ''' it to dimension recognition.
        ''' </summary>
        Private Sub GetDimetionText()
            Dim MxDrawObjs As List(Of MxDrawEntity)

            Dim TextLayer As String
            TextLayer = BeamTextLayer
            MxDrawObjs = GraphicFilter.GetEntityOfRect(mMinPt, mMaxPt, "", TextLayer, True, False)
            If MxDrawObjs Is Nothing Then Exit Sub
            Dim Ix As Integer = 0
            ' Ix advances only when an item is kept, so a removal does not skip the next item.
            ' Example: [A None, B other, C Beam] keeps A (Ix 1), removes B so C moves to index 1,
            ' keeps C (Ix 2), and the loop ends.
            While Ix < MxDrawObjs.Count
                Dim MxDrawObj = MxDrawObjs(Ix)
                Dim tagetType As ETaggedType = GraphicFilterTagged.GetTaggedValue(MxDrawObj, BeamTextLayer)
                Select Case tagetType
                    Case ETaggedType.None
                        Ix += 1
                    Case ETaggedType.Beam
                        Ix += 1
                    Case Else
                        MxDrawObjs.RemoveAt(Ix)
                End Select
            End While

            RecoBeamDimetion(MxDrawObjs)
        End Sub

        Public Overrides Function GetComponentType() As String
            Return BeamSymble.CLASS_TYPE
        End Function

        ''' <summary>
        ''' Runs only when the span's start has no support. SpPt and SpPt2 are taken from the span
        ''' line through its start point at distances BeamToSupport_MaxDist and -10. Columns, then
        ''' core walls, crossing the segment between them are added as start supports, and the beam
        ''' direction is recorded on them.
        ''' </summary>
        Protected Overrides Sub SetBeamSpanStartCrossPole(ByRef Span As BeamSpan)
            If Span.StartSupport.IsNothing = False Then Exit Sub

            Dim ColumnDist As Double
            ColumnDist = mBeamSpanArray.BeamRecoParam.BeamToSupport_MaxDist
            Dim LeTemp As MxDrawLine

            LeTemp = Span.ToLine

            Dim SpPt = GeometryMath.GetExtendPoint(LeTemp.EndPoint, LeTemp.StartPoint, ColumnDist)
            Dim SpPt2 = GeometryMath.GetExtendPoint(LeTemp.EndPoint, LeTemp.StartPoint, -10)

            If Span.StartSupport.IsNothing Then
                Dim ListSp As List(Of SupportBase)
                ListSp = mRecoLineArc.DrawObj.GetSupportByInsectLine(SpPt, SpPt2, GetType(SupportColumn))
                If ListSp.Count <> 0 Then
                    Span.StartSupport.AddSupport(ListSp)

                    AddAngle(LeTemp, ListSp)
                End If
                ListSp = mRecoLineArc.DrawObj.GetSupportByInsectLine(SpPt, SpPt2, GetType(SupportCoreWall))
                If ListSp.Count <> 0 Then
                    Span.StartSupport.AddSupport(ListSp)

                    AddAngle(LeTemp, ListSp)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Same as the start case, but the probe segment is taken through the span's end point and
        ''' fills EndSupport.
        ''' </summary>
        Protected Overrides Sub SetBeamSpanEndCrossPole(ByRef Span As BeamSpan)
            If Span.EndSupport.IsNothing = False Then Exit Sub
            Dim ColumnDist As Double
            ColumnDist = mBeamSpanArray.BeamRecoParam.BeamToSupport_MaxDist

            Dim LeTemp As MxDrawLine

            LeTemp = Span.ToLine
            Dim SpPt = GeometryMath.GetExtendPoint(LeTemp.StartPoint, LeTemp.EndPoint, ColumnDist)
            Dim SpPt2 = GeometryMath.GetExtendPoint(LeTemp.StartPoint, LeTemp.EndPoint, -10)

            If Span.EndSupport.IsNothing Then
                Dim ListSp As List(Of SupportBase)
                ListSp = mRecoLineArc.DrawObj.GetSupportByInsectLine(SpPt, SpPt2, GetType(SupportColumn))
                If ListSp.Count <> 0 Then
                    Span.EndSupport.AddSupport(ListSp)

                    AddAngle(LeTemp, ListSp)
                End If
                ListSp = mRecoLineArc.DrawObj.GetSupportByInsectLine(SpPt, SpPt2, GetType(SupportCoreWall))
                If ListSp.Count <> 0 Then
                    Span.EndSupport.AddSupport(ListSp)

                    AddAngle(LeTemp, ListSp)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Records the beam direction on the first support only, so it always points from the
        ''' support toward the far end. If the start lies inside the outline (tolerance 1), the
        ''' line's angle is used; if the end lies inside, 180 is added. Otherwise the end nearer an
        ''' inner point of the outline counts as the support end. Example: a line from (0,0) to
        ''' (100,0) whose end lies inside records 0+180. Callers pass a non-empty list.
        ''' </summary>
        Public Shared Sub AddAngle(le As MxDrawLine, listSp As List(Of SupportBase))
            Dim CLine = CxLine.CreateSC(le.StartPoint, le.EndPoint)

            If PolylineUtil.IsPointInPolygon2(CLine.StartPt, listSp(0).EageLine, 1) Then
                listSp(0).AddAngle(CLine.Angle)
            ElseIf PolylineUtil.IsPointInPolygon2(CLine.EndPt, listSp(0).EageLine, 1) Then
                Dim NewAngle = GeometryMath.AddAngle(CLine.Angle, 180)
                listSp(0).AddAngle(NewAngle)
            Else
                Dim PolylineInnerPt = PolylineUtil.GetPolylineInnerPt(listSp(0).EageLine)

                If GeometryMath.CalcDistance(PolylineInnerPt, CLine.StartPt, False) < GeometryMath.CalcDistance(PolylineInnerPt, CLine.EndPt, False) Then
                    listSp(0).AddAngle(CLine.Angle)
                Else
                    Dim NewAngle = GeometryMath.AddAngle(CLine.Angle, 180)
                    listSp(0).AddAngle(NewAngle)
                End If
            End If
        End Sub


        ''' <summary>
        ''' Joins spans into beams in three passes: single-span and first-support beams, then
        ''' second-support beams, then fuzzy recognition. ColArray is a working array on the same
        ''' MgrBox. The SetOtherBeamSpanSupport call after each pass fills ColBeam, whose beams are
        ''' finally added to beamArray.
        ''' </summary>
        Protected Overrides Sub ConnectSpanBeamFramBeam(ByRef beamArray As BeamArray, listGp As List(Of GriderParagraph))
            Dim ColBeam As New Collection
            Dim ColArray As New BeamArray(beamArray.MgrBox)
            Dim ListSp As New List(Of GriderSpan)
            Get1SpanBeam(ColArray, listGp)
            GetFirstSupportBeams(ColArray, listGp)
            SetOtherBeamSpanSupport(ColArray, ColBeam, ListSp)

            GetSecondSupportBeams(ColArray, listGp)
            SetOtherBeamSpanSupport(ColArray, ColBeam, ListSp)

            FuzzRecoBeam(ColArray, listGp)
            SetOtherBeamSpanSupport(ColArray, ColBeam, ListSp)

            For Each ngx As Beam In ColBeam
                beamArray.AddBeam(ngx)
            Next
        End Sub


        '获得全部梁
        Public Shared Function GetAllBeams(hasId As HashSet(Of Long)) As BeamHandle
            ' Sets up a fresh recognizer over the whole drawing's bounds on the active floor, with
            ' a new axis manager.
            Dim RecoBeam = New AiRecoBeam

            Dim PtRes = MxCustomMethod.GetMxDbBound(m_DbM.CptCadObj)
            RecoBeam.mMinPt = PtRes.Item(0)
            RecoBeam.mMaxPt = PtRes.Item(1)
            RecoBeam.mFloorNum = m_UiM.ActivityFloor
            RecoBeam.AxisHandle = AxisManager.CreateAxisManager(m_DbM.CptCadObj)

            Dim list = GraphicFilter.GetEntityOfRect(PtRes.Item(0), PtRes.Item(1), "", Nothing, True, False)
            Dim idSet = New HashSet(Of Long)
            For Each e In list
                idSet.Add(e.ObjectID)
            Next

            ' Entities whose ids are in hasId are excluded, so they are not recognized again.
            idSet.ExceptWith(hasId)
            RecoBeam.mIdSet.AddRange(idSet)

            Dim regions = m_DbM.LayerManage.GetIDGroups(RecoBeam.mFloorNum, RecoBeam.GetComponentType)
            If Not regions Is Nothing Then
                ' Only the first layer id group for this floor and component type is used as the
                ' drawing region.
                RecoBeam.CustomsRecoParam.DrawingRegion = regions(0)
            End If
            Dim handle = RecoBeam.GetHandle
            ' GetHandle returns mBeamHandle, so the cast to BeamHandle holds for this class.
            If handle Is Nothing Then
                Return Nothing
            End If
            Return DirectCast(handle, BeamHandle)
        End Function

    End Class
End Namespace
