' Recognises column outlines and the name and size labels that annotate them, then groups outlines
' with nearby labels. Labels are collected into a PoleDimManager, and candidate dimension lines
' are found around each one. Stages then resolve them in a fixed order (single candidate,
' same-layer nearest, remaining nearest), after which size texts are attached by a ray test and
' the labels are pushed into mRecoPointParam. Edge outlines come from polylines, hatches, circles,
' blocks, solids and chained loose lines, and pass through AddEageTotempListEage's thresholds.
' GetData joins touching edges and edges with nearby labels into groups. The inherited mIdSet is
' the shared record of consumed entity ids, so earlier stages claim lines that later stages must
' skip, and call order changes results.
Option Explicit On
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxGraphic
Imports BelneVia.Box
Imports BelneVia
Imports MxDrawXLib
Imports CxFmCommon.MxDbBase
Imports BelneVia.MxDbOperation
Imports BelneVia.Geometry

Namespace CxFmLib
''' <summary>
''' 自动识别公共类
''' </summary>
''' <remarks></remarks>
Partial Public MustInherit Class AiRecoPointCpt
    Inherits BasePole
    ''' <summary>
    ''' Ids checked whenever an edge is built. A hit sets IsTagged, which makes WeatherJudgeLayer
    ''' record the second, tagged code of each pair. Nothing in this class adds to the set, so it
    ''' must be filled before the edge passes run.
    ''' </summary>
    Protected PoleIdSet As New CXObjIdSet()
    Public Property JudgeLayer As Boolean = False
    ''' <summary>
    ''' Holds edges that passed the vertex-count, area and perimeter thresholds in
    ''' AddEageTotempListEage. RecoEdgeLine commits them through AddClose only in the no-axis
    ''' activity type. AddEageBySamePt scans them to reject new edges that cross an existing one.
    ''' </summary>
    Public Property tempListEage As New List(Of PoleEage)
    ''' <summary>
    ''' Its BoxLineArry is the spatial index of CxLine candidates that GetDimLineByTextMi and
    ''' RecoTextDimLineMi query, so it must be populated before those run.
    ''' </summary>
    Protected mRecoLineArc As RecoLineArc

    ''' <summary>
    ''' 识别尺寸线生成尺寸线数组
    ''' </summary>
    ''' <remarks></remarks>
    Protected mDimRecoLineArc As RecoLineArc

    ''' <summary>
    ''' 实体Box管理类
    ''' </summary>
    ''' <remarks></remarks>
    Protected mEntityBox As BoxManager

    ''' <summary>
    ''' 获取墙体名称文字和尺寸文字
    ''' </summary>
    ''' <param name="list"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetNameAndSizeMi(list As List(Of MxDrawText)) As PoleDimManager
        ' Sorts each text into a size or a name. Ids already in mIdSet are skipped. One-character
        ' texts are dropped. Size-regex matches go to PoleSizes, and texts recognised by
        ' mFilterClass become PoleDim entries. mSameTextEntityCalss.AddText returning False marks
        ' a repeat, so the same text is not recorded twice. mcdDimCol is not filled here; the
        ' manager is the only result.
        Dim mcdDimCol As New List(Of PoleDim)
        Dim mgrPole As New PoleDimManager
        For Each obj As MxDrawEntity In list
            If mIdSet.Contains(obj.ObjectID) Then
                Continue For
            End If
            If TypeOf obj Is MxDrawText Then
                Dim pText As MxDrawText = CType(obj, MxDrawText)
                ' TextString.Count counts characters, so a single-character label is discarded
                ' before any matching.
                If pText.TextString.Count = 1 Then
                    Continue For
                End If
                ' The size test runs before the name filter, so a text matching both is stored
                ' only as a size.
                If RegexClass.RegexSize.IsMatch(pText.TextString) Then
                    If mSameTextEntityCalss.AddText(pText) = False Then
                        Continue For
                    End If
                    mgrPole.PoleSizes.Add(pText)
                    Continue For
                End If
                If mFilterClass.Contains(pText.TextString, Nothing) Then
                    ' Tagging happens before the repeat check, so a repeated name text is still
                    ' tagged even though no PoleDim is made for it.
                    GraphicFilterTagged.SetTagged(obj, Field.Position, ETaggedType.Normal)
                    If mSameTextEntityCalss.AddText(pText) = False Then
                        Continue For
                    End If
                    Dim mcdDim As New PoleDim(pText)
                    mgrPole.PoleDims.Add(mcdDim)
                    Continue For
                End If

            ElseIf TypeOf obj Is MxDrawBlockReference Then
                Dim pBlock As MxDrawBlockReference = CType(obj, MxDrawBlockReference)
                ' A block yields a PoleDim only when GetPoleDimByBlockMi returns one. Block
                ' entries skip the repeat check that texts go through.
                Dim pPoleDim As PoleDim = GetPoleDimByBlockMi(pBlock)
                If pPoleDim Is Nothing Then
                    Continue For
                End If
                mgrPole.PoleDims.Add(pPoleDim)
            End If
        Next
        Return mgrPole
    End Function
    ''' <summary>
    ''' 获取尺寸线
    ''' </summary>
    ''' <param name="mgrPole"></param>
    ''' <remarks></remarks>
    Protected Sub GetDimLineMi(ByRef mgrPole As PoleDimManager)
        ' Every name first gets its candidate lines. The stages below each move resolved entries
        ' from PoleDims into RecedPoleDims and claim lines in mIdSet. Each stage therefore sees
        ' only leftovers and unclaimed lines, and reordering the stages changes which line a label
        ' gets.
        For Each mcdDim As PoleDim In mgrPole.PoleDims
            Dim mcdCxLineCol As List(Of BelneVia.Geometry.CxLine) = GetDimLineByTextMi(mcdDim.Text, "")
            mcdDim.ListDimCxLine = mcdCxLineCol
        Next
        ''获取只有一条线段的尺寸线
        GetOneTextDimMi(mgrPole)
        ''获取对应文字所在图层的尺寸线
        ''通过尺寸文字所在进行优先识别
        GetTextDimLayerPriorityMi(mgrPole)
        ''获取尺寸线是闭合线的尺寸
        GetTextDimClosedMi(mgrPole)
        ''获取柱子截面尺寸
        If mgrPole.PoleSizes.Count > 0 Then
            For Each pText As MxDrawText In mgrPole.PoleSizes
                Dim textCenter As MxDrawPoint = MxGraphic.GraphicParameter.GetTextCenterPt(pText)
                Dim textLen As Double = MxGraphic.GraphicParameter.GetTextLength(pText)
                ' Builds a probe segment from the text centre, pointing opposite the text
                ' direction (rotation plus pi). Its length is 200 plus half the text length. For a
                ' text 600 long at rotation 0, it runs 500 units toward negative x.
                Dim pt As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(textCenter, pText.Rotation + Math.PI, 200 + textLen / 2)
                ' A size text attaches to the first received entry that has no size yet and whose
                ' dim line is crossed by the probe. Exit For limits each size text to one entry.
                For i As Integer = 0 To mgrPole.RecedPoleDims.Count - 1
                    Dim pDim As PoleDim = mgrPole.RecedPoleDims.Item(i)
                    If Not pDim.SizeText Is Nothing Then
                        Continue For
                    End If
                    Dim dimLine As MxDrawPolyline = pDim.DimLine
                    If dimLine Is Nothing Then
                        Continue For
                    End If
                    Dim sPt As MxDrawPoint = dimLine.GetStartPoint()
                    Dim ePt As MxDrawPoint = dimLine.GetEndPoint()
                    ' The probe is tested against the straight chord from the dim line's first to
                    ' last vertex, not against its individual segments.
                    Dim isInsect As Boolean = MxMath.GeometryMath.IsTwoLineIntersect(textCenter, pt, sPt, ePt, False, False, 1)
                    If isInsect = False Then
                        Continue For
                    End If
                    pDim.SizeText = pText
                    Exit For
                Next
            Next
        End If
        ' Every received entry is passed on, including those whose DimLine stayed unset.
        For Each pdim As PoleDim In mgrPole.RecedPoleDims
            mRecoPointParam.AddDim(pdim)
        Next
    End Sub
    ''' <summary>
    ''' 获取文字所在的尺寸线
    ''' </summary>
    ''' <param name="pText">MxDraw文字</param>
    ''' <param name="layerStr">尺寸线所在图层,如果不填，就默认文字所在图层</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetDimLineByTextMi(ByVal pText As MxDrawText, Optional ByVal layerStr As String = "") As List(Of BelneVia.Geometry.CxLine)
        ' Gathers CxLine candidates beside a text. The text's bounding box is enlarged with the
        ' 300 argument, the line index is queried, and each line is filtered by its own box, claim
        ' state, Distance, crossing, angle and projection. Duplicates of a kept line are claimed
        ' in mIdSet rather than returned. layerStr is not read here.
        Dim textCenter As MxDrawPoint = MxGraphic.GraphicParameter.GetTextCenterPt(pText)
        Dim ptMin As MxDrawPoint = New MxDrawPointClass()
        Dim ptMax As MxDrawPoint = New MxDrawPointClass()
        pText.GetBoundingBox(ptMin, ptMax)
        ' Without this enlargement, only lines overlapping the glyphs themselves would be found,
        ' and dimension lines sit beside the text.
        MxMath.GeometryMath.ScaleBoudingBox(ptMin, ptMax, 300)
        Dim textLine As MxDrawLine = MxGraphic.GraphicParameter.GetTextCenterLine(pText)
        Dim textAngle As Double = MxMath.GeometryMath.RadianToAngle(pText.Rotation)
        ' The index returns items from cells touching the range. The per-line box test on the next
        ' kept line removes the ones that are only near it.
        Dim col As List(Of ApiObject) = mRecoLineArc.BoxLineArry.GetInsectBox(ptMin, ptMax)
        Dim result As New List(Of CxLine)
        For Each obj As BelneVia.Geometry.CxLine In col
            If obj.GetCxBox().InsertctBox(ptMin, ptMax) = False Then
                Continue For
            End If
            If mIdSet.Contains(obj.Id) Then
                Continue For
            End If
            ' Lines whose Distance exceeds 6000 are not treated as dimension lines for a label.
            If obj.Distance > 6000 Then
                Continue For
            End If
            ' A line crossing the text's centre line runs through the label rather than beside it,
            ' so it is rejected.
            If MxMath.GeometryMath.IsEntityInserct(obj.mEntity, textLine, MCAD_McExtendOption.mcExtendNone, Nothing) = True Then
                Continue For
            End If
            Dim angle As Double = obj.Angle
            ' Keeps lines within 1 of the text angle in either direction, or within 0.5 of
            ' perpendicular, using the tolerances as passed.
            If MxMath.GeometryMath.IsSameOrInverseAngle(angle, textAngle, 1) = False AndAlso MxMath.GeometryMath.IsTwoAngleVerticle(angle, textAngle, 0.5) = False Then
                Continue For
            End If

            ' Either the text centre or its insertion point must project onto the segment, which
            ' keeps only lines running alongside the text.
            If MxMath.GeometryMath.IsPointProjectOnSegment(textCenter, obj.GetStartPoint(), obj.GetEndPoint()) = False AndAlso MxMath.GeometryMath.IsPointProjectOnSegment(pText.Position, obj.GetStartPoint(), obj.GetEndPoint()) = False Then
                Continue For
            End If
            Dim isInresult As Boolean = False
            ' When this line overlaps one already kept, this line's id goes into mIdSet and
            ' it is not added.
            For Each CxLe As BelneVia.Geometry.CxLine In result
                If MxMath.GeometryMath.IsSameLine(obj.GetStartPoint, obj.GetEndPoint, CxLe.GetStartPoint, CxLe.GetEndPoint, 1) Then
                    mIdSet.Add(obj.Id)
                    isInresult = True
                    Exit For
                End If
            Next
            ' Because the first overlapping line in query order is the one kept, results depend on
            ' index order when duplicates exist.
            If isInresult = False Then
                result.Add(obj)
                Continue For
            End If
        Next


        Return result
    End Function
    ''' <summary>
    ''' 获取只有一条尺寸线的尺寸
    ''' </summary>
    ''' <param name="mgrPole"></param>
    ''' <remarks></remarks>
    Private Sub GetOneTextDimMi(ByVal mgrPole As PoleDimManager)
        ' Resolves names that have exactly one candidate. The index only advances when an entry is
        ' skipped, because RemoveAt shifts the next entry into position x.
        Dim x As Integer = 0
        While x < mgrPole.PoleDims.Count
            Dim mcdDim As PoleDim = mgrPole.PoleDims(x)
            If mcdDim.ListDimCxLine.Count <> 1 Then
                x += 1
                Continue While
            End If
            ' RecoTextDimLineMi fills this polyline and may extend it with one touching line,
            ' claiming both in mIdSet.
            Dim dimLine As New MxDrawPolyline
            RecoTextDimLineMi(dimLine, mcdDim.ListDimCxLine(0))
            mcdDim.DimLine = dimLine
            mgrPole.AddRecedPoleDim(mcdDim)
            mgrPole.PoleDims.RemoveAt(x)
        End While
    End Sub
    ''' <summary>
    ''' 是否存在闭合的文字
    ''' </summary>
    ''' <param name="mgrPole"></param>
    ''' <remarks></remarks>
    Private Sub GetTextDimClosedMi(ByVal mgrPole As PoleDimManager)
        ' Handles whatever the earlier stages left, taking every remaining entry out of PoleDims.
        ' Among unclaimed candidates that are parallel or perpendicular to the text, the one with
        ' the smallest distance from the text position wins. Entries with no unclaimed candidates,
        ' or none passing the angle test, are still received with DimLine unset. PoleDims is empty
        ' after this call.
        Dim i As Integer = 0
        While i < mgrPole.PoleDims.Count
            Dim mcdDim As PoleDim = mgrPole.PoleDims(i)
            Dim mcdDimCurveCol As List(Of BelneVia.Geometry.CxLine) = mcdDim.ListDimCxLine.Where(Function(o As BelneVia.Geometry.CxLine) Not mIdSet.Contains(o.Id)).ToList
            If mcdDimCurveCol.Count = 0 Then
                mgrPole.AddRecedPoleDim(mcdDim)
                mgrPole.PoleDims.RemoveAt(i)
                Continue While
            End If
            Dim textAngle As Double = MxMath.GeometryMath.RadianToAngle(mcdDim.Text.Rotation)
            Dim count As Integer = -1
            ' length starts at Double.MaxValue and count at -1, so count stays -1 only when every
            ' candidate fails the angle test.
            Dim length As Double = Double.MaxValue
            For x As Integer = 0 To mcdDimCurveCol.Count - 1
                Dim mcdcurve As BelneVia.Geometry.CxLine = mcdDimCurveCol(x)
                Dim angle As Double = mcdcurve.Angle
                If MxMath.GeometryMath.IsSameOrInverseAngle(angle, textAngle, 1) = False AndAlso MxMath.GeometryMath.IsTwoAngleVerticle(angle, textAngle, 0.5) = False Then
                    Continue For
                End If
                Dim len As Double = MxMath.GeometryMath.GetPointToLineDistance(mcdDim.Text.Position, mcdcurve.GetStartPoint(), mcdcurve.GetEndPoint(), True)
                If length > len Then
                    length = len
                    count = x
                End If
            Next
            If count = -1 Then
                mgrPole.AddRecedPoleDim(mcdDim)
                mgrPole.PoleDims.RemoveAt(i)
                Continue While
            End If
            Dim dimLine As New MxDrawPolyline
            ' The chosen line is claimed before RecoTextDimLineMi runs, so the extension search
            ' there cannot pick it again. RecoTextDimLineMi also adds it.
            mIdSet.Add(mcdDimCurveCol(count).Id)
            RecoTextDimLineMi(dimLine, mcdDimCurveCol(count))
            mcdDim.DimLine = dimLine
            mgrPole.AddRecedPoleDim(mcdDim)

            ' Removing at i without advancing lets the loop reach the next entry, which is now at
            ' index i.
            mgrPole.PoleDims.RemoveAt(i)
        End While
    End Sub
    ''' <summary>
    ''' 获取图层优先级
    ''' </summary>
    ''' <param name="mgrPole"> </param>
    ''' <remarks></remarks>
    Private Sub GetTextDimLayerPriorityMi(ByVal mgrPole As PoleDimManager)
        ' Gives priority to candidates on the text's own layer that are still unclaimed, choosing
        ' the nearest by curve distance from the text position. Entries with no such candidate
        ' stay in PoleDims for GetTextDimClosedMi.
        Dim i As Integer = 0
        While i < mgrPole.PoleDims.Count
            Dim pDim As PoleDim = mgrPole.PoleDims(i)
            Dim mcdDimCurveCol As List(Of BelneVia.Geometry.CxLine) = pDim.ListDimCxLine.Where(Function(c As BelneVia.Geometry.CxLine)
                                                                                                     Return c.Layer = pDim.Text.Layer AndAlso (Not mIdSet.Contains(c.Id))
                                                                                                 End Function).ToList
            If mcdDimCurveCol.Count = 0 Then
                i += 1
                Continue While
            End If
            Dim mcdTextPos As MxDrawPoint = pDim.Text.Position
            Dim length As Double = Double.MaxValue
            ' count defaults to 0, and the list is non-empty here. Any finite distance replaces
            ' it, so the first candidate is the fallback.
            Dim count As Integer
            For j As Integer = 0 To mcdDimCurveCol.Count - 1
                Dim cxline As BelneVia.Geometry.CxLine = mcdDimCurveCol(j)
                Dim dis As Double = MxMath.GeometryMath.GetPointToCurveDistance(cxline, mcdTextPos, False)
                If length > dis Then
                    length = dis
                    count = j
                End If
            Next
            Dim DimLine As MxDrawPolyline = New MxDrawPolyline
            RecoTextDimLineMi(DimLine, mcdDimCurveCol(count))
            pDim.DimLine = DimLine
            mgrPole.AddRecedPoleDim(pDim)
            mgrPole.PoleDims.RemoveAt(i)
        End While
    End Sub

    ''' <summary>
    ''' 根据文字，将相交的线段识别出尺寸线，不进行上下左右延伸
    ''' </summary>
    ''' <param name="pl"></param>
    ''' <param name="cxLe"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function RecoTextDimLineMi(ByRef pl As MxDrawPolyline, cxLe As BelneVia.Geometry.CxLine) As Boolean
        ' Turns one CxLine into a two-vertex polyline. It then tries to extend it by one
        ' neighbouring line that touches its end point, or failing that its start point, within
        ' ext. It returns True after an extension and False when none was found. Both the base and
        ' the added line are claimed. At most one line is added.
        mIdSet.Add(cxLe.Id)
        pl.AddVertexAt(cxLe.StartPt, 0, -1, -1)
        pl.AddVertexAt(cxLe.EndPt, 0, -1, -1)
        ' ext is both the size of the search box around the endpoint and the tolerance for
        ' endpoint equality.
        Dim ext As UShort = 10
        Dim pt As MxDrawPoint = cxLe.GetEndPoint
        Dim box As CxBox = New CxBox(pt, ext)
        Dim col As List(Of ApiObject) = mRecoLineArc.BoxLineArry.GetInsectBox(box.mMinPt, box.mMaxPt)
        For Each line As BelneVia.Geometry.CxLine In col
            If mIdSet.Contains(line.Id) Then
                Continue For
            End If
            ' Lines overlapping the base within 1 are not treated as continuations.
            If MxMath.GeometryMath.IsSameLine(line.GetStartPoint, line.GetEndPoint, cxLe.GetStartPoint, cxLe.GetEndPoint, 1) = True Then
                Continue For
            End If
            ' A neighbour qualifies when either of its endpoints lies within ext of the probed
            ' point. The first match in index order wins.
            If pt.IsEqualTo(line.StartPt, ext) = True OrElse pt.IsEqualTo(line.EndPt, ext) = True Then
                MxMath.PolylineUtil.AddLineOnEnd(line.ToMxDrawLine(), pl, ext)
                mIdSet.Add(line.Id)
                Return True
            End If
        Next
        ' The start-point search runs only when no neighbour touched the end point.
        pt = cxLe.GetStartPoint
        box = New CxBox(pt, ext)
        col = mRecoLineArc.BoxLineArry.GetInsectBox(box.mMinPt, box.mMaxPt)
        For Each line As BelneVia.Geometry.CxLine In col
            If mIdSet.Contains(line.Id) Then
                Continue For
            End If
            If MxMath.GeometryMath.IsSameLine(line.GetStartPoint, line.GetEndPoint, cxLe.GetStartPoint, cxLe.GetEndPoint, 1) = True Then
                Continue For
            End If
            If pt.IsEqualTo(line.StartPt, ext) = True OrElse pt.IsEqualTo(line.EndPt, ext) = True Then
                MxMath.PolylineUtil.AddLineOnEnd(line.ToMxDrawLine(), pl, ext)
                mIdSet.Add(line.Id)
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' 闭合尺寸线的两个端点，都有相交的线组成的实体
    ''' </summary>
    ''' <param name="dimPl">尺寸线</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsDimLineAi(ByVal dimPl As MxDrawPolyline) As Boolean
        ' Tests whether at least one end of the polyline has exactly one entity within 2 units. It
        ' returns False when both ends have more, or when either query returns Nothing.
        If dimPl IsNot Nothing Then
            Dim StartObj As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPoint(dimPl.GetStartPoint, 2, Nothing, Nothing, False)
            Dim EndObj As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPoint(dimPl.GetEndPoint, 2, Nothing, Nothing, False)
            If (StartObj IsNot Nothing) AndAlso (EndObj IsNot Nothing) Then
                If StartObj.Count = 1 OrElse EndObj.Count = 1 Then
                    Return True
                Else
                    Return False
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' 获取边界线
    ''' </summary>
    ''' <param name="listAxisLine">轴网线集合</param>
    ''' <remarks></remarks>
    Protected Sub RecoEdgeLine(ByVal listAxisLine As List(Of BelneVia.Geometry.CxLine), entityType As String)
        ' Each axis line defines a band of 50 around it. Entities of entityType inside the band go
        ' to GetloopEdge, which turns closed shapes into edges and stores loose pieces in
        ' mRecoPointParam.LineCol. Chaining through GetDiscreteEdgeLine runs only after all axis
        ' lines, because LineCol accumulates across them.
        For i As Integer = 0 To listAxisLine.Count - 1
            Dim axisLine As BelneVia.Geometry.CxLine = listAxisLine(i)
            Dim pt As MxDrawPoints = MxMath.GeometryMath.GetLineBoundPoints(axisLine.StartPt, axisLine.EndPt, 50)
            Dim ObjCol As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPs(pt, "", entityType, True, False)
            If ObjCol.Count = 0 Then
                Continue For
            End If
            GetloopEdge(ObjCol, mRecoPointParam)
        Next
        DoubleProgress.SetProgressCPT("获取边界线", DoubleProgress.GetCurProgressCPT())
        GetDiscreteEdgeLine(mRecoPointParam)
        ' Only the no-axis activity type commits tempListEage here. Otherwise the filtered edges
        ' are only kept in tempListEage.
        If m_UiM.ActivityType = "没有轴网识别" Then
            For Each MxPoleEage As PoleEage In tempListEage
                mRecoPointParam.AddClose(MxPoleEage)
            Next
        End If
    End Sub
    ''' <summary>
    ''' 获取离散的线段生成边界线
    ''' </summary>
    ''' <param name="pAxisLineData"></param>
    ''' <remarks></remarks>
    Protected Sub GetDiscreteEdgeLine(ByRef pAxisLineData As ManagePointParam)
        ' Grows each unclaimed loose curve into a connected set with GetEageLineByLine and records
        ' every resulting polyline as an edge. The seed is claimed after its polylines are
        ' recorded. mRecoPointParam.LineCol is cleared at the end. That is the same object as
        ' pAxisLineData when called from RecoEdgeLine.
        For Each pCurve As MxDrawCurve In pAxisLineData.LineCol
            If mIdSet.Contains(pCurve.ObjectID) Then
                Continue For
            End If
            Dim arrayPolyLine As List(Of MxDrawPolyline) = GetEageLineByLine(pCurve)
            If arrayPolyLine Is Nothing OrElse arrayPolyLine.Count = 0 Then
                Continue For
            End If
            For Each lo As MxDrawPolyline In arrayPolyLine
                If lo Is Nothing Then
                    Continue For
                End If
                ' Layer and colour come from the seed curve even when the polyline was built from
                ' several curves.
                Dim pPoleEage As PoleEage = New PoleEage(lo, pCurve.Layer, pCurve.TrueColor.colorIndex)
                If PoleIdSet.Contains(pCurve.ObjectID) = True Then
                    pPoleEage.IsTagged = True
                End If
                ' Code pair 21/31: 31 when the seed id is in PoleIdSet, otherwise 21.
                pPoleEage.PoleProRecoWay.Add(WeatherJudgeLayer(21, 31, pPoleEage.IsTagged))

                AddEageTotempListEage(pPoleEage, pAxisLineData)
            Next
            mIdSet.Add(pCurve.ObjectID)
        Next
        mRecoPointParam.LineCol.Clear()

    End Sub
    ''' <summary>
    ''' 通过直线获取边缘线
    ''' </summary>
    ''' <param name="le"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetEageLineByLine(le As MxDrawCurve) As List(Of MxDrawPolyline)
        ' Breadth-first search from the seed. Curves within 2 units of each visited curve's
        ' endpoints, on the seed's layer, are claimed and queued. Clones of every visited curve go
        ' into newIdCol, and their ids go into idCol so they can be released if no region forms.
        Dim layer As String = "32900 L"
        Dim idCol As New List(Of Long)
        idCol.Add(le.ObjectID)
        mIdSet.Add(le.ObjectID)
        Dim newIdCol As New List(Of MxDrawCurve)
        Dim newCol As New List(Of MxDrawCurve)
        newCol.Add(le)
        While newCol.Count > 0
            Dim newLe As MxDrawCurve = newCol(0)
            newCol.RemoveAt(0)
            newIdCol.Add(MxGraphic.GraphicConstruct.CloneCurve(newLe))
            Dim start1 As Boolean = False
            Dim onSCurveCol As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPoint(newLe.GetStartPoint, 2, le.Layer, layer, False)
            ' Neighbours are taken only when more than one entity sits at the point, since the
            ' visited curve itself is found there too.
            If (Not onSCurveCol Is Nothing) AndAlso onSCurveCol.Count > 1 Then
                For Each pCurve As MxDrawCurve In onSCurveCol
                    If mIdSet.Contains(pCurve.ObjectID) = True Then
                        Continue For
                    End If
                    mIdSet.Add(pCurve.ObjectID)
                    idCol.Add(pCurve.ObjectID)
                    newCol.Add(pCurve)
                Next
                start1 = True
            End If
            Dim onECurveCol As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPoint(newLe.GetEndPoint, 2, le.Layer, layer, False)
            If (Not onECurveCol Is Nothing) AndAlso onECurveCol.Count > 1 Then
                For Each pCurve As MxDrawCurve In onECurveCol
                    If mIdSet.Contains(pCurve.ObjectID) = True Then
                        Continue For
                    End If
                    mIdSet.Add(pCurve.ObjectID)
                    idCol.Add(pCurve.ObjectID)
                    newCol.Add(pCurve)
                Next
                start1 = True
            End If
        End While
        Dim param As List(Of MxDrawPolyline) = New List(Of MxDrawPolyline)
        ' In open-edge mode the pieces are chained end to end by GetNoClosePl. The list may then
        ' hold Nothing, which GetDiscreteEdgeLine skips.
        If mRecoPointParam.RuleParam.IsGetNoCloseEage = True Then
            param.Add(GetNoClosePl(newIdCol))
            Return param
        End If
        ' If no closed region can be formed, every id claimed by the search is released so later
        ' passes may still use those curves, and Nothing is returned.
        Dim plProfile As MxDrawPolyline = ZenriRen.CloseClass.GetSingleMaxArea(newIdCol)
        If plProfile Is Nothing Then
            For Each id As Long In idCol
                mIdSet.Remove(id)
            Next
            Return Nothing
        End If
        ' Merges collinear vertices within 1, so each straight run becomes one segment before
        ' vertices are compared below.
        plProfile = MxMath.PolylineUtil.MergeColinearPoint(plProfile, 1)
        ' In the no-axis activity type only the outer profile is returned.
        If m_UiM.ActivityType = "没有轴网识别" Then
            param.Add(plProfile)
            Return param
        End If
        ' Otherwise the smallest enclosed regions that share at least one vertex (within 1) with
        ' the outer profile are returned, excluding the profile itself. For a square with a cross
        ' drawn inside, the four quarter cells touch its corners, so four cells come back. If no
        ' region shares a vertex, the profile alone is returned.
        Dim plCol As List(Of MxDrawPolyline) = ZenriRen.CloseClass.GetMultiMinArea(newIdCol)
        For Each pl As MxDrawPolyline In plCol
            If MxMath.PolylineUtil.IsSamePolyline(pl, plProfile) = True Then
                Continue For
            End If
            pl = MxMath.PolylineUtil.MergeColinearPoint(pl, 1)
            For i As Integer = 0 To plProfile.NumVerts - 1
                Dim pt As MxDrawPoint = plProfile.GetPointAt(i)
                If pt Is Nothing Then
                    Exit For
                End If

                For j As Integer = 0 To pl.NumVerts - 1

                    Dim pointS As MxDrawPoint = pl.GetPointAt(j)
                    If pointS Is Nothing Then
                        Exit For
                    End If

                    If MxMath.GeometryMath.IsSamePoint(pt, pointS, 1) = True Then
                        param.Add(pl)
                        ' Jumps to label 1 so that a region sharing several vertices is added only
                        ' once.
                        GoTo 1
                    End If
                Next
            Next
1:
        Next
        If param Is Nothing OrElse param.Count = 0 Then
            param.Add(plProfile)
            Return param
        End If
        Return param
    End Function
    ''' <summary>
    ''' 获取
    ''' </summary>
    ''' <param name="listPl"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetNoClosePl(listPl As List(Of MxDrawCurve)) As MxDrawPolyline
        ' Greedily chains curves by their endpoints. It starts from the first curve's two points
        ' and repeatedly takes any remaining curve whose endpoint lies within 2 of the chain's
        ' head or tail, adding its other endpoint on that side. Only endpoints are kept, so the
        ' interior of arcs and polylines is dropped. Consumed curves are removed from the caller's
        ' list.
        If listPl.Count = 0 Then
            Return Nothing
        End If
        ' Example: segments (0,0)-(100,0), (100,0)-(100,100), (100,100)-(0,90) chain into the
        ' points (0,0), (100,0), (100,100), (0,90). The gap between head and tail is then 90.
        Dim ptList As New List(Of MxDrawPoint)
        ptList.Add(listPl(0).GetStartPoint)
        ptList.Add(listPl(0).GetEndPoint)
        listPl.RemoveAt(0)
        ' Each pass attaches at most one curve. The loop stops at the first pass where nothing
        ' attaches, so curves that never touch the chain remain in the list.
        Do
            Dim index As Integer = -1
            For i As Integer = 0 To listPl.Count - 1

                Dim pl As MxDrawCurve = listPl(i)
                Dim pp As MxDrawPoint = pl.GetStartPoint
                Dim pp1 As MxDrawPoint = pl.GetEndPoint
                If (ptList(0)).IsEqualTo(pp, 2) = True Then
                    ptList.Insert(0, pp1)
                    index = i
                    Exit For
                End If
                If (ptList(0)).IsEqualTo(pp1, 2) = True Then
                    ptList.Insert(0, pp)
                    index = i
                    Exit For
                End If
                If (ptList(ptList.Count - 1)).IsEqualTo(pp1, 2) = True Then
                    ptList.Add(pp)
                    index = i
                    Exit For
                End If
                If (ptList(ptList.Count - 1)).IsEqualTo(pp, 2) = True Then
                    ptList.Add(pp1)
                    index = i
                    Exit For
                End If
            Next
            If index <> -1 Then
                listPl.RemoveAt(index)

            Else
                Exit Do
            End If
        Loop
        ' A gap under 150 closes the chain, so the example's 90 qualifies. GetSingleMaxArea then
        ' returns the enclosed outline. Larger gaps return Nothing.
        If ptList(0).DistanceTo(ptList(ptList.Count - 1)) < 150 Then
            Dim pl2 As MxDrawPolyline = MxMath.PolylineUtil.NewPolyline(ptList.ToArray, True)
            Return ZenriRen.CloseClass.GetSingleMaxArea(New MxDrawPolyline() {pl2})
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' 移除离的太近的点或相同的点，对布尔处理后结果，可能出现这种情况
    ''' </summary>
    ''' <param name="pl"></param>
    ''' <remarks></remarks>
    Public Sub ReMoveClosePt(ByRef pl As MxDrawPolyline)
        ' Removes the first of any two consecutive vertices within 1 of each other. The index does
        ' not advance after a removal, so a run of near-equal points collapses to its last point.
        ' For example, (0,0),(0.5,0),(10,0) becomes (0.5,0),(10,0). The closing pair, last to
        ' first, is not compared.
        Dim index As Integer = 0
        While index < pl.NumVerts - 1
            Dim pt As MxDrawPoint = pl.GetPointAt(index)
            Dim pt2 As MxDrawPoint = pl.GetPointAt(index + 1)
            If pt.IsEqualTo(pt2, 1) Then
                pl.RemoveVertexAt(index)
            Else
                index += 1

            End If
        End While
    End Sub
    ''' <summary>
    ''' 通过离散的实体获取边界线
    ''' </summary>
    ''' <param name="listObj">实体列表</param>
    ''' <param name="pAxisLineData">轴网数据</param>
    ''' <remarks></remarks>
    Protected Sub GetloopEdge(ByVal listObj As List(Of MxDrawEntity), ByRef pAxisLineData As ManagePointParam)
        ' Classifies each entity and builds edges from closed shapes. Claimed entities and
        ' unsupported types are removed from listObj, and handled ones advance count. Open
        ' polylines and lines are only queued in LineCol, keyed by id string, and are chained
        ' later by GetDiscreteEdgeLine. Every edge goes through AddEageTotempListEage, which may
        ' still drop it.
        Dim count As Integer = 0
        While count < listObj.Count
            Dim pEntity As MxDrawEntity = listObj.Item(count)
            If mIdSet.Contains(pEntity.ObjectID) = True Then
                listObj.RemoveAt(count)
                Continue While
            End If
            If TypeOf pEntity Is MxDrawPolyline Then
                ' Works on a clone so that vertex removal and the closed flag do not change the
                ' drawing's entity.
                Dim pPolyline As MxDrawPolyline = pEntity.Clone
                If pPolyline.NumVerts > 20 Then ''移除一些离的太近的实体，这种实体一般是布尔结果
                    ReMoveClosePt(pPolyline)
                    ' With more than 20 vertices left after cleaning, the polyline is claimed and
                    ' dropped only in the no-axis activity type. Otherwise it continues with its
                    ' cleaned vertices.
                    If m_UiM.ActivityType = "没有轴网识别" AndAlso pPolyline.NumVerts > 20 Then
                        mIdSet.Add(pEntity.ObjectID)
                        listObj.RemoveAt(count)
                        Continue While
                    End If

                End If
                If mRecoPointParam.RuleParam.IsGetNoCloseEage = True Then    ''获取判断不是闭合的边
                    ' A near-closed polyline, with ends under 150 apart, is closed and recorded
                    ' with 15/25. A polyline recorded here skips the circle and closed checks
                    ' below.
                    If pPolyline.GetStartPoint.DistanceTo(pPolyline.GetEndPoint) < 150 Then
                        pPolyline.IsClosedStatus = True
                        Dim lProfile As MxDrawPolyline = ZenriRen.CloseClass.GetSingleMaxArea(pPolyline)
                        If Not lProfile Is Nothing Then
                            Dim EageType As PoleEage = New PoleEage(lProfile, pEntity.Layer, pEntity.TrueColor.colorIndex)
                            If PoleIdSet.Contains(pEntity.ObjectID) = True Then
                                EageType.IsTagged = True
                            End If
                            EageType.PoleProRecoWay.Add(WeatherJudgeLayer(15, 25, EageType.IsTagged))
                            AddEageTotempListEage(EageType, pAxisLineData)
                            mIdSet.Add(pEntity.ObjectID)
                            count += 1
                            Continue While
                        End If
                    End If
                End If
                ' Circle-shaped polylines are skipped unclaimed when circles are disabled or
                ' ToCircle fails. They stay in listObj and count moves past them.
                If MxMath.PolylineUtil.IsCircle(pPolyline) = True Then
                    If mRecoPointParam.RuleParam.IsGetCircle = False Then
                        count += 1
                        Continue While
                    End If

                    Dim cir As MxDrawCircle = MxMath.PolylineUtil.ToCircle(pPolyline)
                    If cir Is Nothing Then
                        count += 1
                        Continue While
                    End If
                    Dim EageCir As PoleEage = New PoleEage(MxMath.PolylineUtil.NewPolyline(cir), pEntity.Layer, pEntity.TrueColor.colorIndex)
                    If PoleIdSet.Contains(pEntity.ObjectID) = True Then
                        EageCir.IsTagged = True
                    End If
                    EageCir.PoleProRecoWay.Add(WeatherJudgeLayer(16, 26, EageCir.IsTagged))
                    EageCir.ListEntityId.Add(pEntity.ObjectID)
                    AddEageTotempListEage(EageCir, pAxisLineData)
                    mIdSet.Add(pEntity.ObjectID)
                ElseIf pPolyline.GetEndPoint.IsEqualTo(pPolyline.GetStartPoint, 2) Then
                    Dim lProfile As MxDrawPolyline = ZenriRen.CloseClass.GetSingleMaxArea(pPolyline)

                    ' When no outline forms, the entity is removed from listObj but not claimed,
                    ' so other passes may still use it.
                    If lProfile Is Nothing Then
                        listObj.RemoveAt(count)
                        Continue While
                    End If
                    Dim EagePc As PoleEage = New PoleEage(lProfile, pEntity.Layer, pEntity.TrueColor.colorIndex)
                    If PoleIdSet.Contains(pEntity.ObjectID) = True Then
                        EagePc.IsTagged = True
                    End If
                    EagePc.PoleProRecoWay.Add(WeatherJudgeLayer(17, 27, EagePc.IsTagged))
                    EagePc.ListEntityId.Add(pEntity.ObjectID)
                    AddEageTotempListEage(EagePc, pAxisLineData)
                    mIdSet.Add(pEntity.ObjectID)
                Else
                    ' Other open polylines are queued by id string for chaining. They are claimed
                    ' later by GetDiscreteEdgeLine, not here.
                    Dim lname As String = pEntity.ObjectID.ToString
                    If pAxisLineData.LineCol.Contains(lname) = False Then
                        pAxisLineData.LineCol.Add(pEntity, lname)
                    End If
                End If
            ElseIf TypeOf pEntity Is MxDrawHatch Then
                DoubleProgress.SetProgressCPT("获取实体填充边线", DoubleProgress.GetCurProgressCPT())
                ' The hatch's boundary loops are read one by one. Each is simplified by merging
                ' collinear points within 1, and loops that merge to Nothing are skipped.
                Dim resbuf As MxDrawResbuf = DirectCast(pEntity, MxDrawHatch).GetPolylines
                Dim index As Integer = 0
                Dim ListPolyline As New Collection
                ' index never goes negative, so this loop ends only when AtObject yields Nothing.
                While index > -1
                    Dim pPolyline As MxDrawPolyline = DirectCast(resbuf.AtObject(index), MxDrawPolyline)
                    If pPolyline Is Nothing Then
                        Exit While
                    End If

                    Dim jlPolyline As MxDrawPolyline = MxMath.PolylineUtil.MergeColinearPoint(pPolyline, 1)
                    If jlPolyline Is Nothing Then
                        index += 1
                        Continue While
                    End If
                    ListPolyline.Add(jlPolyline)
                    index += 1
                End While

                DoubleProgress.SetProgressCPT("把实体按照分区整合并获取实体的边线", DoubleProgress.GetCurProgressCPT())
                ' A hatch without usable loops is claimed, and the loop re-reads the same position
                ' without advancing count. The mIdSet check then removes it from listObj.
                If ListPolyline.Count = 0 Then
                    index += 1
                    mIdSet.Add(pEntity.ObjectID)
                    Continue While
                End If
                DoubleProgress.SetProgressCPT("获取填充组成的所有实体", DoubleProgress.GetCurProgressCPT())
                ' Every largest-area region of the loops becomes an edge with codes 18/29. If no
                ' region forms, the hatch stays unclaimed in listObj.
                Dim ListProfile As List(Of MxDrawPolyline) = ZenriRen.CloseClass.GetMultiMaxArea(ListPolyline)
                If ListProfile IsNot Nothing AndAlso ListProfile.Count <> 0 Then
                    For Each lProfile As MxDrawPolyline In ListProfile
                        Dim pEageHatch As PoleEage = New PoleEage(lProfile, pEntity.Layer, pEntity.TrueColor.colorIndex)
                        If PoleIdSet.Contains(pEntity.ObjectID) = True Then
                            pEageHatch.IsTagged = True
                        End If
                        pEageHatch.PoleProRecoWay.Add(WeatherJudgeLayer(18, 29, pEageHatch.IsTagged))
                        pEageHatch.ListEntityId.Add(pEntity.ObjectID)
                        AddEageTotempListEage(pEageHatch, pAxisLineData)

                    Next
                    mIdSet.Add(pEntity.ObjectID)
                End If
            ElseIf TypeOf pEntity Is MxDrawCircle Then
                ' Circles are left unclaimed in listObj when circle recognition is off.
                If mRecoPointParam.RuleParam.IsGetCircle = False Then
                    count += 1
                    Continue While
                End If
                DoubleProgress.SetProgressCPT("获取圆实体", DoubleProgress.GetCurProgressCPT())
                Dim pEageCir As PoleEage = New PoleEage(MxMath.PolylineUtil.NewPolyline(DirectCast(pEntity, MxDrawCircle)), pEntity.Layer, pEntity.TrueColor.colorIndex)
                If PoleIdSet.Contains(pEntity.ObjectID) = True Then
                    pEageCir.IsTagged = True
                End If
                pEageCir.PoleProRecoWay.Add(WeatherJudgeLayer(19, 29, pEageCir.IsTagged))
                pEageCir.ListEntityId.Add(pEntity.ObjectID)
                AddEageTotempListEage(pEageCir, pAxisLineData)
                mIdSet.Add(pEntity.ObjectID)
            ElseIf TypeOf pEntity Is MxDrawBlockReference Then
                DoubleProgress.SetProgressCPT("获取图块中的实体边界线的实体", DoubleProgress.GetCurProgressCPT())
                ' Blocks are exploded and handled by GetBlockEageLine, which claims the block only
                ' if it produced an edge.
                GetBlockEageLine(pAxisLineData, pEntity)
            ElseIf TypeOf pEntity Is MxDrawLine Then
                DoubleProgress.SetProgressCPT("获取离散线", DoubleProgress.GetCurProgressCPT())
                ' Lines are queued by id string, so a line reached from two axis bands is queued
                ' once.
                Dim lay As String = pEntity.ObjectID.ToString
                If pAxisLineData.LineCol.Contains(lay) = False Then
                    pAxisLineData.LineCol.Add(pEntity, lay)
                End If
            ElseIf TypeOf pEntity Is MxDrawSolid Then
                Dim pSolid As MxDrawSolid = pEntity
                Dim pl As MxDrawPolyline = New MxDrawPolylineClass
                pl.AddVertexAt(pSolid.GetPointAt(0), 0, -1, -1)
                pl.AddVertexAt(pSolid.GetPointAt(1), 0, -1, -1)
                ' Solid corners are taken in the order 0,1,3,2 because the last two corners of a
                ' solid are stored crosswise. This order gives a non-crossing four-sided outline.
                pl.AddVertexAt(pSolid.GetPointAt(3), 0, -1, -1)
                pl.AddVertexAt(pSolid.GetPointAt(2), 0, -1, -1)
                pl.IsClosedStatus = True
                Dim pPoleEage As PoleEage = New PoleEage(pl, pEntity.Layer, pEntity.TrueColor.colorIndex)
                If PoleIdSet.Contains(pEntity.ObjectID) = True Then
                    pPoleEage.IsTagged = True
                End If
                pPoleEage.PoleProRecoWay.Add(WeatherJudgeLayer(20, 30, pPoleEage.IsTagged))
                pPoleEage.ListEntityId.Add(pEntity.ObjectID)
                AddEageTotempListEage(pPoleEage, pAxisLineData)

                mIdSet.Add(pEntity.ObjectID)

            Else
                ' Any other entity type is dropped from listObj without being claimed.
                DoubleProgress.SetProgressCPT("由实体生成的边界线", DoubleProgress.GetCurProgressCPT())
                listObj.RemoveAt(count)
                Continue While
            End If
            count += 1
        End While
    End Sub
    ''' <summary>
    ''' 添加边界线到临时集合中
    ''' </summary>
    ''' <param name="pPoleEage">添加的边界线</param>
    ''' <remarks></remarks>
    Private Sub AddEageTotempListEage(ByVal pPoleEage As PoleEage, ByRef pAxisLineData As ManagePointParam)

        ' Drops an edge that is too small. A circle edge must have exactly 3 vertices. Any other
        ' edge needs at least EageMinPointNum vertices, an area of at least EageMinArea minus 599,
        ' and a perimeter of at least EageMinCircumference minus 2. With EageMinArea 10000, an
        ' area of 9401 is kept and 9400.5 is dropped. Dropped edges vanish silently, though
        ' callers may already have claimed their source entity.
        Dim pPolyline As MxDrawPolyline = pPoleEage.Profile
        If pPoleEage.IsCircle = True Then
            If pPolyline.NumVerts <> 3 Then
                Exit Sub
            End If
        Else
            If pPolyline.NumVerts < pAxisLineData.RuleParam.EageMinPointNum Then
                Exit Sub
            End If
        End If
        If pPolyline.GetArea2 < pAxisLineData.RuleParam.EageMinArea - 599 Then
            Exit Sub
        End If
        If pPolyline.GetLength2 < pAxisLineData.RuleParam.EageMinCircumference - 2 Then
            Exit Sub
        End If
        tempListEage.Add(pPoleEage)
    End Sub
    ''' <summary>
    ''' 从指定的离散实体集合中获取边界线,没有轴网线
    ''' </summary>
    ''' <param name="listObj">实体集合</param>
    ''' <param name="mRecoPointParam">生成数据</param>
    ''' <remarks></remarks>
    Protected Sub GetloopEdgeWithoutAxis(ByVal listObj As List(Of MxDrawEntity), ByRef mRecoPointParam As ManagePointParam, ByRef Profile As MxDrawPolyline)
        ' Variant for one boundary without axis lines. Edges are kept in a local list with fixed
        ' codes 45 to 48, not in tempListEage. Loose lines are gathered in col. Vertex tests use
        ' Profile scaled by 10, and circles, blocks and other types are dropped. After the scan,
        ' GetEageByLine builds regions from the loose lines only if no edge was found.
        ' AddEageBySamePt then commits the edges that touch a boundary vertex.
        Dim count As Integer = 0
        Dim col As New Collection
        Dim listEage As New List(Of PoleEage)
        Dim pProfile As MxDrawPolyline = MxMath.PolylineUtil.ScalePolyline(Profile, 10)
        While count < listObj.Count
            Dim pEntity As MxDrawEntity = listObj.Item(count)
            If mIdSet.Contains(pEntity.ObjectID) = True Then
                listObj.RemoveAt(count)
                Continue While
            End If
            If TypeOf pEntity Is MxDrawPolyline Then
                Dim pPolyline As MxDrawPolyline = pEntity.Clone
                ' Unlike GetloopEdge, a polyline with more than 20 vertices after cleaning is
                ' always claimed and dropped here, regardless of activity type.
                If pPolyline.NumVerts > 20 Then
                    ReMoveClosePt(pPolyline)
                    If pPolyline.NumVerts > 20 Then
                        mIdSet.Add(pEntity.ObjectID)
                        listObj.RemoveAt(count)
                        Continue While
                    End If
                End If
                ' A polyline with any tested vertex outside the scaled boundary is removed from
                ' listObj unclaimed.
                If IsPtOutPolyline(pPolyline, pProfile) Then
                    listObj.RemoveAt(count)
                    Continue While
                End If

                ' A polyline whose ends are under 150 apart is closed, and its largest enclosed
                ' outline becomes an edge with code 45.
                If mRecoPointParam.RuleParam.IsGetNoCloseEage = True Then
                    If pPolyline.GetStartPoint.DistanceTo(pPolyline.GetEndPoint) < 150 Then
                        pPolyline.IsClosedStatus = True
                        Dim lProfile As MxDrawPolyline = ZenriRen.CloseClass.GetSingleMaxArea(pPolyline)
                        If Not lProfile Is Nothing Then
                            Dim EageType As PoleEage = New PoleEage(lProfile, pEntity.Layer, pEntity.TrueColor.colorIndex)
                            EageType.PoleProRecoWay.Add(45)
                            listEage.Add(EageType)
                            mIdSet.Add(pEntity.ObjectID)
                            count += 1
                            Continue While
                        End If
                    End If
                End If
                If pPolyline.GetEndPoint.IsEqualTo(pPolyline.GetStartPoint, 2) Then
                    Dim lProfile As MxDrawPolyline = ZenriRen.CloseClass.GetSingleMaxArea(pPolyline)
                    If lProfile Is Nothing Then
                        listObj.RemoveAt(count)
                        Continue While
                    End If
                    Dim EagePc As PoleEage = New PoleEage(lProfile, pEntity.Layer, pEntity.TrueColor.colorIndex)
                    EagePc.PoleProRecoWay.Add(46)
                    EagePc.ListEntityId.Add(pEntity.ObjectID)
                    listEage.Add(EagePc)
                    mIdSet.Add(pEntity.ObjectID)
                Else
                    Dim lname As String = pEntity.ObjectID.ToString
                    ' Open polylines go into the local col, unless their id string is already a
                    ' key in mRecoPointParam.LineCol. col is not keyed, so nothing prevents the
                    ' same entity from being added twice.
                    If mRecoPointParam.LineCol.Contains(lname) = False Then
                        col.Add(pEntity)
                    End If
                End If
            ElseIf TypeOf pEntity Is MxDrawHatch Then
                ' Hatch loops are handled as in GetloopEdge, but each region is recorded with code
                ' 47 into the local list.
                Dim resbuf As MxDrawResbuf = DirectCast(pEntity, MxDrawHatch).GetPolylines
                Dim index As Integer = 0
                Dim ListPolyline As New Collection
                While index > -1
                    Dim pPolyline As MxDrawPolyline = DirectCast(resbuf.AtObject(index), MxDrawPolyline)
                    If pPolyline Is Nothing Then
                        Exit While
                    End If

                    Dim jlPolyline As MxDrawPolyline = MxMath.PolylineUtil.MergeColinearPoint(pPolyline, 1)
                    If jlPolyline Is Nothing Then
                        index += 1
                        Continue While
                    End If
                    ListPolyline.Add(jlPolyline)
                    index += 1
                End While
                ' The hatch is claimed, and the next pass at the same position removes it through
                ' the mIdSet check.
                If ListPolyline.Count = 0 Then
                    index += 1
                    mIdSet.Add(pEntity.ObjectID)
                    Continue While
                End If
                Dim ListProfile As List(Of MxDrawPolyline) = ZenriRen.CloseClass.GetMultiMaxArea(ListPolyline)
                If ListProfile IsNot Nothing AndAlso ListProfile.Count <> 0 Then
                    For Each lProfile As MxDrawPolyline In ListProfile
                        Dim pEageHatch As PoleEage = New PoleEage(lProfile, pEntity.Layer, pEntity.TrueColor.colorIndex)
                        pEageHatch.PoleProRecoWay.Add(47)
                        pEageHatch.ListEntityId.Add(pEntity.ObjectID)
                        listEage.Add(pEageHatch)
                    Next
                    mIdSet.Add(pEntity.ObjectID)
                End If

            ElseIf TypeOf pEntity Is MxDrawLine Then
                Dim lay As String = pEntity.ObjectID.ToString
                Dim spt As MxDrawPoint = DirectCast(pEntity, MxDrawLine).GetStartPoint
                ' A line is kept only if both ends lie inside the scaled boundary within 1.
                ' Otherwise it is removed from listObj unclaimed.
                If (Not MxMath.PolylineUtil.IsPointInPolygon2(DirectCast(pEntity, MxDrawLine).GetStartPoint, pProfile, 1)) OrElse (Not MxMath.PolylineUtil.IsPointInPolygon2(DirectCast(pEntity, MxDrawLine).GetEndPoint, pProfile, 1)) Then
                    listObj.RemoveAt(count)
                    Continue While
                End If
                If mRecoPointParam.LineCol.Contains(lay) = False Then
                    col.Add(pEntity)
                End If
            ElseIf TypeOf pEntity Is MxDrawSolid Then
                Dim pSolid As MxDrawSolid = pEntity
                Dim pl As MxDrawPolyline = New MxDrawPolylineClass
                pl.AddVertexAt(pSolid.GetPointAt(0), 0, -1, -1)
                pl.AddVertexAt(pSolid.GetPointAt(1), 0, -1, -1)
                pl.AddVertexAt(pSolid.GetPointAt(3), 0, -1, -1)
                pl.AddVertexAt(pSolid.GetPointAt(2), 0, -1, -1)
                pl.IsClosedStatus = True
                Dim pPoleEage As PoleEage = New PoleEage(pl, pEntity.Layer, pEntity.TrueColor.colorIndex)
                pPoleEage.PoleProRecoWay.Add(48)
                pPoleEage.ListEntityId.Add(pEntity.ObjectID)
                listEage.Add(pPoleEage)
                mIdSet.Add(pEntity.ObjectID)
            Else
                listObj.RemoveAt(count)
                Continue While
            End If
            count += 1
        End While
        ' Runs only after the scan, because it needs to know whether any edge was found and needs
        ' all loose lines in col.
        GetEageByLine(listEage, col, Profile)
        ' Edges are committed here, not in the scan above, so only edges touching a boundary
        ' vertex reach mRecoPointParam.
        AddEageBySamePt(listEage, Profile)
    End Sub
    ''' <summary>
    ''' 根据是否打标记，判断应该在哪个集合中
    ''' </summary>
    ''' <param name="a">没有标记的集合</param>
    ''' <param name="b">有标记的集合</param>
    ''' <param name="Istagged">是否有标记</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function WeatherJudgeLayer(a As Integer, b As Integer, Istagged As Boolean) As Integer
        ' Chooses between an untagged and a tagged code. For example, (21, 31, True) gives 31 and
        ' (21, 31, False) gives 21.
        If Istagged = True Then
            Return b
        Else
            Return a
        End If
    End Function
    ''' <summary>
    ''' 判断线是否在指定的区域外
    ''' </summary>
    ''' <param name="pPolyline">指定的线</param>
    ''' <param name="lProfile">指定区域</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsPtOutPolyline(ByVal pPolyline As MxDrawPolyline, ByVal lProfile As MxDrawPolyline) As Boolean
        ' Returns True at the first tested vertex outside lProfile, using tolerance 1. The loop
        ' stops at NumVerts - 2, so the last vertex is never tested. A polyline with one vertex
        ' therefore tests nothing and returns False.
        For i As Integer = 0 To pPolyline.NumVerts - 2
            If (Not MxMath.PolylineUtil.IsPointInPolygon2(pPolyline.GetPointAt(i), lProfile, 1)) Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' 通过线生成边界线
    ''' </summary>
    ''' <param name="ListEage">边界线集合</param>
    ''' <param name="LineCol">用于生成边界线的直线集合</param>
    ''' <param name="Profile">边界范围</param>
    ''' <remarks></remarks>
    Private Sub GetEageByLine(ByRef ListEage As List(Of PoleEage), ByRef LineCol As Collection, ByVal Profile As MxDrawPolyline)
        ' Runs only when no edge was found. The boundary is added to the caller's LineCol, which
        ' mutates that collection, and every smallest enclosed region is recorded with code 49.
        ' Layer, colour and id come from the region polyline itself.
        If ListEage.Count = 0 Then
            Dim col1 As List(Of MxDrawPolyline) = New List(Of MxDrawPolyline)
            LineCol.Add(Profile)
            col1 = ZenriRen.CloseClass.GetMultiMinArea(LineCol)
            If col1.Count = 0 Then
                Return
            End If
            For Each pl As MxDrawPolyline In col1
                Dim pEage As PoleEage = New PoleEage(pl, pl.Layer, pl.TrueColor.colorIndex)
                pEage.PoleProRecoWay.Add(49)
                pEage.ListEntityId.Add(pl.ObjectID)
                ListEage.Add(pEage)
            Next
        End If
    End Sub
    ''' <summary>
    ''' 如果有垂直相交的墙，就把相交的墙和Profile整合到一起生成边界线
    ''' </summary>
    ''' <param name="ListEage">边界线集合</param>
    ''' <param name="Profile">边界范围</param>
    ''' <remarks></remarks>
    Private Sub AddEageBySamePt(ByRef ListEage As List(Of PoleEage), ByVal Profile As MxDrawPolyline)
        ' For each edge other than the boundary itself, finds whether any boundary vertex
        ' coincides within 1 with any edge vertex. Such an edge is committed through AddClose only
        ' if it does not intersect any edge already in tempListEage, ignoring entries identical to
        ' the boundary.
        For Each pEage As PoleEage In ListEage
            If MxMath.PolylineUtil.IsSamePolyline(pEage.Profile, Profile) Then
                Continue For
            End If
            For i As Integer = 0 To Profile.NumVerts - 1
                Dim pt As MxDrawPoint = Profile.GetPointAt(i)
                If pt Is Nothing Then
                    Exit For
                End If

                For j As Integer = 0 To pEage.Profile.NumVerts - 1

                    Dim pointS As MxDrawPoint = pEage.Profile.GetPointAt(j)
                    If pointS Is Nothing Then
                        Exit For
                    End If

                    ' A single shared vertex is enough to decide. The GoTo then moves to the next
                    ' edge, so each edge is judged once.
                    If MxMath.GeometryMath.IsSamePoint(pt, pointS, 1) = True Then
                        Dim isInsct As Boolean = False
                        For Each pEage1 As PoleEage In tempListEage
                            If MxMath.PolylineUtil.IsSamePolyline(pEage1.Profile, Profile) Then
                                Continue For
                            End If
                            If MxMath.GeometryMath.IsEntityInserct(pEage.Profile, pEage1.Profile, MCAD_McExtendOption.mcExtendNone, Nothing) Then
                                isInsct = True
                                Exit For
                            End If
                        Next
                        If isInsct = False Then
                            mRecoPointParam.AddClose(pEage)
                        End If

                        GoTo 1
                    End If
                Next
            Next
1:
        Next
    End Sub
    ''' <summary>
    ''' 解析块获取边界线
    ''' </summary>
    ''' <param name="pAxisLineData">轴网数据</param>
    ''' <param name="pBlock">解析的块</param>
    ''' <remarks></remarks>
    Private Sub GetBlockEageLine(ByRef pAxisLineData As ManagePointParam, ByVal pBlock As MxDrawBlockReference)
        ' Explodes the block and builds edges from its pieces. Closed polylines of up to 10
        ' vertices become edges 22/32. Circles become 23/33, except in the no-axis component type.
        ' Open polylines and lines are gathered and joined into one largest outline, 24/34. All
        ' edges use the block's layer, colour and id.
        Dim pResbuf As MxDrawResbuf = pBlock.Explode
        Dim count As Integer = 0
        Dim col As Collection = New Collection
        Dim IsTagged As Boolean = False
        While count < pResbuf.Count
            ' Each exploded piece is cloned and the piece is then erased. Work continues on the
            ' clone.
            Dim pEntity As MxDrawEntity = pResbuf.AtObject(count).Clone()
            pResbuf.AtObject(count).Erase()
            If TypeOf pEntity Is MxDrawPolyline Then
                Dim pPolyline As MxDrawPolyline = pEntity
                ' Pieces with more than 10 vertices are skipped entirely. They are not gathered
                ' with the open pieces either.
                If pPolyline.NumVerts > 10 Then
                    count += 1
                    Continue While
                End If
                ' The tagged check here uses the clone's id, while the merged outline below uses
                ' the block's id.
                If MxMath.PolylineUtil.IsClosed(pPolyline, 0) = True Then
                    Dim p As PoleEage = New PoleEage(pPolyline, pBlock.Layer, pBlock.TrueColor.colorIndex)
                    If PoleIdSet.Contains(pEntity.ObjectID) = True Then
                        p.IsTagged = True
                    End If
                    p.PoleProRecoWay.Add(WeatherJudgeLayer(22, 32, p.IsTagged))
                    p.ListEntityId.Add(pBlock.ObjectID)
                    AddEageTotempListEage(p, pAxisLineData)
                    IsTagged = True
                Else
                    col.Add(pEntity)
                End If
            ElseIf TypeOf pEntity Is MxDrawCircle Then
                If GetComponentType() <> "没有轴网识别" Then
                    Dim p As PoleEage = New PoleEage(MxMath.PolylineUtil.NewPolyline(DirectCast(pEntity, MxDrawCircle)), pBlock.Layer, pBlock.TrueColor.colorIndex)
                    If PoleIdSet.Contains(pEntity.ObjectID) = True Then
                        p.IsTagged = True
                    End If
                    p.PoleProRecoWay.Add(WeatherJudgeLayer(23, 33, p.IsTagged))
                    p.ListEntityId.Add(pBlock.ObjectID)
                    AddEageTotempListEage(p, pAxisLineData)
                    IsTagged = True
                End If

            ElseIf TypeOf pEntity Is MxDrawLine Then
                col.Add(pEntity)
            End If
            count += 1
        End While
        ' The gathered open polylines and lines are joined into the single largest enclosed
        ' outline.
        If col.Count > 0 Then
            Dim EageType1 As MxDrawPolyline = ZenriRen.CloseClass.GetSingleMaxArea(col)
            If Not EageType1 Is Nothing Then
                Dim Eage1 As PoleEage = New PoleEage(EageType1, pBlock.Layer, pBlock.TrueColor.colorIndex)
                If PoleIdSet.Contains(pBlock.ObjectID) = True Then
                    Eage1.IsTagged = True
                End If
                Eage1.PoleProRecoWay.Add(WeatherJudgeLayer(24, 34, Eage1.IsTagged))
                Eage1.ListEntityId.Add(pBlock.ObjectID)
                AddEageTotempListEage(Eage1, pAxisLineData)
                IsTagged = True
            End If
        End If
        ' The block is claimed once any edge was built, even if AddEageTotempListEage then dropped
        ' it.
        If IsTagged = True Then
            mIdSet.Add(pBlock.ObjectID)
        End If
    End Sub


#Region "自动识别的"
    ''' <summary>
    ''' 根据MxDrawText 获取尺寸线
    ''' </summary>
    ''' <param name="pText"></param>
    ''' <param name="layerStr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetDimLineByText(ByVal pText As MxDrawText, Optional ByVal layerStr As String = "") As List(Of MxDrawCurve)
        ' MxDrawCurve counterpart of GetDimLineByTextMi that queries the drawing directly.
        ' Candidates near the enlarged text box must be unclaimed and no longer than
        ' DimlineMaxDist. They must not cross the text's centre line, and they must run alongside
        ' the text. Only lines get the parallel-or-perpendicular test, and closed polylines are
        ' rejected. It returns Nothing when the query returns Nothing or nothing survives.
        Dim textCenter As MxDrawPoint = MxGraphic.GraphicParameter.GetTextCenterPt(pText)
        Dim ptMin As MxDrawPoint = New MxDrawPointClass()
        Dim ptMax As MxDrawPoint = New MxDrawPointClass()
        pText.GetBoundingBox(ptMin, ptMax)
        MxMath.GeometryMath.ScaleBoudingBox(ptMin, ptMax, 300)
        Dim layer As String = "32900 L"
        Dim col1 As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfRect(ptMin, ptMax, layerStr, layer, True, False)
        If col1 Is Nothing Then
            Return Nothing
        End If
        Dim textLine As MxDrawLine = MxGraphic.GraphicParameter.GetTextCenterLine(pText)
        Dim textAngle As Double = MxMath.GeometryMath.RadianToAngle(pText.Rotation)
        Dim i As Integer = 0
        Dim result As New List(Of MxDrawCurve)
        While i < col1.Count
            Dim pCurve As MxDrawCurve = col1(i)
            If mIdSet.Contains(pCurve.ObjectID) Then
                col1.RemoveAt(i)
                Continue While
            End If
            If pCurve.GetLength2 > mRecoPointParam.RuleParam.DimlineMaxDist Then
                col1.RemoveAt(i)
                Continue While
            End If
            If MxMath.GeometryMath.IsEntityInserct(pCurve, textLine, MCAD_McExtendOption.mcExtendNone, Nothing) = True Then
                col1.RemoveAt(i)
                Continue While
            End If
            ' Arcs and open polylines pass without an angle test.
            If TypeOf pCurve Is MxDrawLine Then
                Dim pline As MxDrawLine = pCurve
                Dim angle As Double = MxMath.GeometryMath.GetLineAngle(pline.StartPoint, pline.EndPoint)
                If MxMath.GeometryMath.IsSameOrInverseAngle(angle, textAngle, 1) = False AndAlso MxMath.GeometryMath.IsTwoAngleVerticle(angle, textAngle, 0.5) = False Then
                    col1.RemoveAt(i)
                    Continue While
                End If
            ElseIf TypeOf pCurve Is MxDrawPolyline Then
                If MxMath.PolylineUtil.IsClosed(pCurve, 1) Then
                    col1.RemoveAt(i)
                    Continue While
                End If
            End If
            If MxMath.GeometryMath.IsPointProjectOnSegment(textCenter, pCurve.GetStartPoint(), pCurve.GetEndPoint()) = False AndAlso MxMath.GeometryMath.IsPointProjectOnSegment(pText.Position, pCurve.GetStartPoint(), pCurve.GetEndPoint()) = False Then
                col1.RemoveAt(i)
                Continue While
            End If
            Dim isInresult As Boolean = False
            For Each CxLe As MxDrawCurve In result
                If MxMath.GeometryMath.IsSameLine(pCurve.GetStartPoint, pCurve.GetEndPoint, CxLe.GetStartPoint, CxLe.GetEndPoint, 1) Then
                    mIdSet.Add(pCurve.ObjectID)
                    i += 1
                    ' A duplicate of an already kept curve is claimed and left in col1 without
                    ' being added to result. col1 can therefore hold more entries than result.
                    GoTo 1
                End If
            Next
            result.Add(pCurve)
            i += 1

1:
        End While
        ' The emptiness test is on col1, which still holds claimed duplicates, so a non-empty
        ' result is returned whenever anything survived.
        If col1.Count = 0 Then
            Return Nothing
        End If
        Return result
    End Function

    ''' <summary>
    ''' 对独立的墙体文字的尺寸识别
    ''' </summary>
    ''' <param name="mgr"></param>
    ''' <remarks></remarks>
    Protected Sub GetNameAndSize(ByRef mgr As PoleDimManager)
        ' Collects every text and block in the class's mMinPt to mMaxPt range with the given type
        ' filter. Size texts go to PoleSizes. Blocks are received at once with code 40. Name texts
        ' get candidate lines, and names without any candidate fall back to GetSlopeCurve with
        ' code 41. The resolution stages run afterwards, in RecoTextDim.
        Dim layer As String = "6684 L"
        '激活控件和文档
        m_DbM.CptCadObj.MakeCurrentOcx()
        '获取图层上所有文字
        Dim col As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfRect(Me.mMinPt, Me.mMaxPt, "", layer, True, False)
        If col Is Nothing Then
            Return
        End If
        Dim mcdDimCol As New List(Of PoleDim)
        For Each obj As MxDrawEntity In col
            If mIdSet.Contains(obj.ObjectID) Then
                Continue For
            End If
            Dim flgStr As String = Nothing
            If TypeOf obj Is MxDrawText Then
                Dim pText As MxDrawText = CType(obj, MxDrawText)
                ' As in GetNameAndSizeMi, the size test comes first, but there is no one-character
                ' filter at this point.
                If RegexClass.RegexSize.IsMatch(pText.TextString) Then
                    If mSameTextEntityCalss.AddText(pText) = False Then
                        Continue For
                    End If
                    mgr.PoleSizes.Add(pText)
                    Continue For
                End If
                ' Whatever Contains leaves in flgStr becomes the entry's StructureType.
                If mFilterClass.Contains(pText.TextString, flgStr) Then
                    GraphicFilterTagged.SetTagged(obj, Field.Position, ETaggedType.Normal)
                    If mSameTextEntityCalss.AddText(pText) = False Then
                        Continue For
                    End If
                    Dim mcdDim As New PoleDim(pText)
                    mcdDim.StructureType = flgStr
                    mcdDimCol.Add(mcdDim)
                    Continue For
                End If
            ElseIf TypeOf obj Is MxDrawBlockReference Then
                Dim pBlock As MxDrawBlockReference = CType(obj, MxDrawBlockReference)
                Dim pPoleDim As PoleDim = GetPoleDimByBlock(pBlock)
                If pPoleDim Is Nothing Then
                    Continue For
                End If
                pPoleDim.DimRecoWay.Add(40)
                mgr.AddRecedPoleDim(pPoleDim)
            End If

        Next
        ' The index advances only when a name stays in mcdDimCol. Entries moved to mgr.PoleDims or
        ' dropped are removed at i.
        Dim i As Integer = 0
        While i < mcdDimCol.Count
            Dim mcdDim As PoleDim = mcdDimCol(i)
            ' With connected-text merging on, neighbouring fragments are merged into the name.
            ' With it off, single-character names are dropped.
            If mRecoPointParam.RuleParam.IsGetConnectTextDim Then
                GetOtherPartText(mcdDim.Text, mcdDim)
            Else
                If mcdDim.Name.Length = 1 Then
                    mcdDimCol.RemoveAt(i)
                    Continue While
                End If
            End If
            ' Names with at least one candidate go to PoleDims for the stages in RecoTextDim.
            ' Names without any stay in mcdDimCol for the fallback below.
            Dim mcdDimLine As List(Of MxDrawCurve) = GetDimLineByText(mcdDim.Text, "")
            If Not mcdDimLine Is Nothing Then
                mcdDim.ListDimLine = mcdDimLine
                mgr.PoleDims.Add(mcdDim)
                mcdDimCol.RemoveAt(i)
                Continue While
            End If
            i += 1
        End While
        ''无法识别尺寸线则识别斜墙数据
        For Each pDim As PoleDim In mcdDimCol
            ' DimLine may be set to Nothing here. The entry is still received.
            Dim pl1 As MxDrawPolyline = GetSlopeCurve(pDim.Text)
            pDim.DimLine = pl1
            pDim.DimRecoWay.Add(41)
            mgr.AddRecedPoleDim(pDim)
        Next
    End Sub
    ''' <summary>
    ''' 获取连接文字
    ''' </summary>
    ''' <param name="pText">传入文字</param>
    ''' <param name="mcdDim">传入尺寸</param>
    ''' <remarks></remarks>
    Private Sub GetOtherPartText(pText As MxDrawText, ByRef mcdDim As PoleDim)
        ' Grows a name across neighbouring text fragments in both directions along the text. A
        ' fragment is accepted only if it sits in the search band, is unclaimed, and shares the
        ' original's layer and colour. It must also not be a name by itself and not be a repeat.
        ' Forward fragments are appended and backward ones prepended. For example, a fragment "B"
        ' after "A" gives "AB".
        mIdSet.Add(pText.ObjectID)
        Dim nameStr As String = pText.TextString
        Dim firstPs As MxDrawPoints = New MxDrawPointsClass()
        Dim secondPs As MxDrawPoints = New MxDrawPointsClass()
        ' The first bands use a spread of 150. Each following fragment's band uses 100.
        GetTextFiltEndPs(pText, firstPs, secondPs, 150)
        Dim textCol As List(Of MxDrawText) = New List(Of MxDrawText)
        Dim idCol As List(Of Long) = New List(Of Long)
        textCol.Add(pText)
        Dim t As MxDrawText = GetOtherPartFilterText(firstPs, pText.Layer, pText.colorIndex)
        While (Not t Is Nothing)
            ' A fragment the filter recognises as a name starts its own label, so the search stops
            ' there.
            If mFilterClass.Contains(t.TextString, Nothing) = True Then
                Exit While
            End If
            If mSameTextEntityCalss.AddText(t) = False Then
                Exit While
            End If
            mIdSet.Add(t.ObjectID)
            nameStr = nameStr + t.TextString
            textCol.Add(t)
            firstPs.RemoveAll()
            GetTextFiltEndPs(t, firstPs, Nothing, 100)
            t = GetOtherPartFilterText(firstPs, pText.Layer, pText.colorIndex)
        End While
        ' The backward search starts from the original text's band, not from the last forward
        ' fragment.
        t = GetOtherPartFilterText(secondPs, pText.Layer, pText.colorIndex)
        While (Not t Is Nothing)
            If mFilterClass.Contains(t.TextString, Nothing) = True Then
                Exit While
            End If
            If mSameTextEntityCalss.AddText(t) = False Then
                Exit While
            End If
            mIdSet.Add(t.ObjectID)
            nameStr = t.TextString + nameStr
            textCol.Insert(0, t)
            secondPs.RemoveAll()
            GetTextFiltEndPs(t, Nothing, secondPs, 100)
            t = GetOtherPartFilterText(secondPs, pText.Layer, pText.colorIndex)
        End While
        ' The merged string is trimmed, so spaces at the outer ends are removed.
        mcdDim.Name = nameStr.Trim()

    End Sub
    ''' <summary>
    ''' 过滤文字
    ''' </summary>
    ''' <param name="filterPs">过滤范围</param>
    ''' <param name="layerStr">图层</param>
    ''' <param name="mcad_">颜色</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetOtherPartFilterText(filterPs As MxDrawPoints, layerStr As String, mcad_ As MCAD_COLOR) As MxDrawText
        ' Queries the points' region with the given layer and Field.Position arguments. Claimed
        ' entities and those with a different colour index are dropped. The first remaining
        ' entity, in the order the query returned them, is cast to text.
        Dim col As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPs(filterPs, layerStr, Field.Position, True, False)
        If col Is Nothing Then
            Return Nothing
        End If
        Dim i As Integer = 0
        While i < col.Count
            Dim pEntity As MxDrawEntity = col(i)
            If mIdSet.Contains(pEntity.ObjectID) Then
                col.RemoveAt(i)
                Continue While
            End If
            If mcad_ <> pEntity.colorIndex Then
                col.RemoveAt(i)
                Continue While
            End If
            i += 1
        End While
        If col.Count = 0 Then
            Return Nothing
        End If
        Return DirectCast(col(0), MxDrawText)
    End Function
    ''' <summary>
    ''' 获取只是在一个方向的墙体文字尺寸线
    ''' </summary>
    ''' <param name="pText"></param>
    ''' <remarks></remarks>
    Private Sub GetTextFiltEndPs(ByVal pText As MxDrawText, ByRef firstPs As MxDrawPoints, ByRef secondPs As MxDrawPoints, ByVal expendTextLen As Double)
        ' Computes two search bands at opposite ends of the text from its four bound corners.
        ' Corners are reordered depending on whether the edge from corner 0 to corner 1 runs along
        ' the text angle within 1, so both cases give the same corner roles.
        Dim textPt() As MxDrawPoint = MxGraphic.GraphicParameter.GetTextBoundPts(pText)
        Dim textAngle As Double = MxMath.GeometryMath.RadianToAngle(pText.Rotation)
        Dim lineAngle As Double = MxMath.GeometryMath.GetLineAngle(textPt(0), textPt(1))
        Dim newPt(textPt.Length - 1) As MxDrawPoint
        If MxMath.GeometryMath.IsSameOrInverseAngle(textAngle, lineAngle, 1) = True Then
            newPt(0) = textPt(1)
            newPt(1) = textPt(2)
            newPt(2) = textPt(3)
            newPt(3) = textPt(0)
        Else
            newPt(0) = textPt(3)
            newPt(1) = textPt(2)
            newPt(2) = textPt(1)
            newPt(3) = textPt(0)
        End If
        ' width is expendTextLen / 2 - 100. For 150 this gives -25, so the corners are offset by
        ' -23 and the band uses 175. For 100 this gives -50, an offset of -48 and a band of 150.
        Dim width As Double = expendTextLen / 2 - 100
        Dim p3 As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(newPt(3), newPt(0), width + 2)
        Dim p2 As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(newPt(2), newPt(1), width + 2)
        ' firstPs is the band around the segment p3 to p2, built from the pair newPt(3) and
        ' newPt(2) moved along their sides.
        firstPs = MxMath.GeometryMath.GetLineBoundPoints(p3, p2, width + 200)
        Dim p0 As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(newPt(0), newPt(3), width + 2)
        Dim p1 As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(newPt(1), newPt(2), width + 2)
        ' secondPs is the band around the opposite pair. Callers pass Nothing for the band they do
        ' not need, so assigning to it has no effect on them.
        secondPs = MxMath.GeometryMath.GetLineBoundPoints(p0, p1, width + 200)
    End Sub
    ''' <summary>
    ''' 获取斜墙边缘线
    ''' </summary>
    ''' <param name="pText"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetSlopeCurve(ByVal pText As MxDrawText) As MxDrawPolyline
        ' Fallback for a name with no dimension line. It looks near the enlarged text box for a
        ' line that is neither parallel nor perpendicular to the text, which is the reverse of the
        ' dimension-line test. Lines longer than 6000, lines crossing the text's centre line and
        ' closed polylines are excluded. There is no projection test here, and the chosen curve is
        ' not claimed.
        Dim ptMin As MxDrawPoint = New MxDrawPointClass()
        Dim ptMax As MxDrawPoint = New MxDrawPointClass()
        pText.GetBoundingBox(ptMin, ptMax)
        MxMath.GeometryMath.ScaleBoudingBox(ptMin, ptMax, 300)
        Dim layer As String = "32900 L"
        '利用Box框选文字以内的数据
        Dim col1 As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfRect(ptMin, ptMax, "", layer, True, False)
        If col1 Is Nothing Then
            Return Nothing
        End If
        '获取文字中心线
        Dim textLine As MxDrawLine = MxGraphic.GraphicParameter.GetTextCenterLine(pText)
        Dim textAngle As Double = MxMath.GeometryMath.RadianToAngle(pText.Rotation)

        '过滤非平行线和超长线
        Dim i As Integer = 0
        Dim result As New List(Of MxDrawCurve)
        While i < col1.Count
            Dim pCurve As MxDrawCurve = col1(i)
            '判断线是否一被识别
            If mIdSet.Contains(pCurve.ObjectID) Then
                col1.RemoveAt(i)
                Continue While
            End If
            '剔除超过6000的线
            If pCurve.GetLength2 > 6000 Then
                col1.RemoveAt(i)
                Continue While
            End If
            '剔除与传入文字中心线相交的线
            If MxMath.GeometryMath.IsEntityInserct(pCurve, textLine, MCAD_McExtendOption.mcExtendNone, Nothing) = True Then
                col1.RemoveAt(i)
                Continue While
            End If
            If TypeOf pCurve Is MxDrawLine Then
                Dim pline As MxDrawLine = pCurve
                Dim lineAngle As Double = MxMath.GeometryMath.GetLineAngle(pline.StartPoint, pline.EndPoint)
                ' Parallel and perpendicular lines are removed here, so only slanted lines remain.
                If MxMath.GeometryMath.IsSameOrInverseAngle(lineAngle, textAngle, 1) = True OrElse MxMath.GeometryMath.IsTwoAngleVerticle(lineAngle, textAngle, 0.5) = True Then
                    col1.RemoveAt(i)
                    Continue While
                End If
            ElseIf TypeOf pCurve Is MxDrawPolyline Then
                If MxMath.PolylineUtil.IsClosed(pCurve, 1) Then
                    col1.RemoveAt(i)
                    Continue While
                End If
            End If
            Dim isInresult = False
            For Each CxLe As MxDrawCurve In result

                If MxMath.GeometryMath.IsSameLine(pCurve.GetStartPoint, pCurve.GetEndPoint, CxLe.GetStartPoint, CxLe.GetEndPoint, 1) = True Then
                    mIdSet.Add(pCurve.ObjectID)
                    i += 1
                    GoTo 1
                End If
            Next
            result.Add(pCurve)
            i += 1

1:
        End While
        ' Exactly one surviving entry is required, and claimed duplicates count toward that. Two
        ' distinct slanted lines return Nothing.
        If Not col1.Count = 1 Then
            Return Nothing
        End If
        ' Only the curve's endpoints are used, so an arc or polyline becomes its straight chord.
        Dim pl As MxDrawPolyline = New MxDrawPolylineClass
        pl.AddVertexAt(result(0).GetStartPoint, 0, -1, -1)
        pl.AddVertexAt(result(0).GetEndPoint, 0, -1, -1)
        Return pl
    End Function

    ''' <summary>
    ''' 根据提取的墙体尺寸、名称和尺寸边缘线获取，尺寸线，并对名称和尺寸进行匹配
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub RecoTextDim()
        ' Runs the full label pass. GetNameAndSize gathers labels. Three stages then resolve lines
        ' in order: single candidate (35), same-layer nearest (36) and remaining nearest (37, 38,
        ' 39). Size texts attach by the same probe as GetDimLineMi (42), and every received entry
        ' goes to mRecoPointParam.
        Dim mgr As New PoleDimManager
        GetNameAndSize(mgr)
        ''获取只有一条尺寸边缘线的尺寸
        GetOneTextDim(mgr)

        ''将图案优先级排序放在是否闭合尺寸线之前主要考虑这种情况
        ''1、所有尺寸线是否闭合，但是优先级最高的是非闭合尺寸线，而优先级低的是闭合尺寸线
        ''这样会造成优先级最高的无法识别，因为我们是根据尺寸线是否是闭合进行识别的

        ''获取对应文字所在图层的尺寸线
        ''通过尺寸文字所在进行优先识别
        GetTextDimLayerPriority(mgr)
        ''获取尺寸线是闭合线的尺寸
        GetTextDimClosed(mgr)

        '获取截面尺寸与尺寸的匹配
        If mgr.PoleSizes.Count > 0 Then
            For Each pText As MxDrawText In mgr.PoleSizes
                Dim textCenter As MxDrawPoint = MxGraphic.GraphicParameter.GetTextCenterPt(pText)
                Dim textLen As Double = MxGraphic.GraphicParameter.GetTextLength(pText)
                ' For a text 400 long the probe reaches 400 units from the centre, opposite the
                ' text direction.
                Dim pt As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(textCenter, pText.Rotation + Math.PI, 200 + textLen / 2)
                For i As Integer = 0 To mgr.RecedPoleDims.Count - 1
                    Dim pDim As PoleDim = mgr.RecedPoleDims.Item(i)
                    If Not pDim.SizeText Is Nothing Then
                        Continue For
                    End If
                    Dim dimLine As MxDrawPolyline = pDim.DimLine
                    If dimLine Is Nothing Then
                        Continue For
                    End If
                    Dim sPt As MxDrawPoint = dimLine.GetStartPoint()
                    Dim ePt As MxDrawPoint = dimLine.GetEndPoint()
                    Dim isInsect As Boolean = MxMath.GeometryMath.IsTwoLineIntersect(textCenter, pt, sPt, ePt, False, False, 1)
                    If isInsect = False Then
                        Continue For
                    End If
                    pDim.SizeText = pText
                    pDim.DimRecoWay.Add(42)
                    Exit For
                Next
            Next
        End If
        For Each pDim As PoleDim In mgr.RecedPoleDims
            mRecoPointParam.AddDim(pDim)
        Next
    End Sub
    ''' <summary>
    ''' 根据图层优先级进行尺寸线获取
    ''' </summary>
    ''' <param name="mgrPole">数据管理类</param>
    ''' <remarks></remarks>
    Private Sub GetTextDimLayerPriority(ByVal mgrPole As PoleDimManager)
        ' Like GetTextDimLayerPriorityMi, but candidates longer than twice TextToEageMaxDist are
        ' skipped. If all are skipped, count keeps its default 0. RecoTextDimLine1 then returns
        ' Nothing for that over-long first candidate, IsDimLine fails, and the entry is received
        ' with code 36 and no DimLine.
        Dim i As Integer = 0
        While i < mgrPole.PoleDims.Count
            Dim pDim As PoleDim = mgrPole.PoleDims(i)
            Dim mcdDimCurveCol As List(Of MxDrawCurve) = pDim.ListDimLine.Where(Function(c As MxDrawCurve)
                                                                                    Return c.Layer = pDim.Text.Layer AndAlso (Not mIdSet.Contains(c.ObjectID))
                                                                                End Function).ToList
            If mcdDimCurveCol.Count = 0 Then
                i += 1
                Continue While
            End If
            Dim mcdTextPos As MxDrawPoint = pDim.Text.Position
            Dim length As Double = Double.MaxValue
            Dim count As Integer
            For j As Integer = 0 To mcdDimCurveCol.Count - 1
                Dim cxline As MxDrawCurve = mcdDimCurveCol(j)
                If cxline.GetLength2 > mRecoPointParam.RuleParam.TextToEageMaxDist * 2 Then
                    Continue For
                End If
                Dim dis As Double = MxMath.GeometryMath.GetPointToCurveDistance(cxline, mcdTextPos, False)
                If length > dis Then
                    length = dis
                    count = j
                End If
            Next
            ' RecoTextDimLine1 claims the candidate even when IsDimLine later rejects the result.
            Dim DimLine As MxDrawPolyline = RecoTextDimLine1(mcdDimCurveCol(count), "")
            If IsDimLine(DimLine) = True Then
                mIdSet.Add(mcdDimCurveCol(count).ObjectID)
                pDim.DimLine = DimLine
            End If
            pDim.DimRecoWay.Add(36)
            mgrPole.AddRecedPoleDim(pDim)
            mgrPole.PoleDims.RemoveAt(i)
        End While
    End Sub
    ''' <summary>
    ''' 根据传入的曲线 进行尺寸线生成
    ''' </summary>
    ''' <param name="curve">曲线</param>
    ''' <param name="layerStr"> 图层</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function RecoTextDimLine1(curve As MxDrawCurve, layerStr As String) As MxDrawPolyline
        ' Builds a dim line from one curve. It returns Nothing for a missing curve or one longer
        ' than twice TextToEageMaxDist. A polyline is returned as the same object, not a copy. A
        ' line becomes a new polyline, extended by at most one neighbour touching either end
        ' within 10, as long as the combined length stays within the limit. The curve is always
        ' claimed.
        If curve Is Nothing Then
            Return Nothing
        End If
        If curve.GetLength2 > mRecoPointParam.RuleParam.TextToEageMaxDist * 2 Then
            Return Nothing
        End If
        mIdSet.Add(curve.ObjectID)
        Dim pl As MxDrawPolyline = New MxDrawPolylineClass
        If TypeOf curve Is MxDrawPolyline Then
            pl = CType(curve, MxDrawPolyline)
            Return pl
        End If
        Dim le As MxDrawLine = CType(curve, MxDrawLine)
        MxMath.PolylineUtil.AddLineOnEnd(le, pl, 2)
        Dim ext As UShort = 10
        Dim layer1 As String = "32900 L"

        If layerStr Is Nothing OrElse layerStr = "" Then
            layerStr = le.Layer
        End If
        ' The point queries use the line's own layer; layerStr is not passed to them.
        Dim entityCol As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPoint(le.GetEndPoint, ext, le.Layer, layer1, False)
        If entityCol Is Nothing Then
            entityCol = New List(Of MxDrawEntity)
        End If
        Dim entityCol2 As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPoint(le.GetStartPoint, ext, le.Layer, layer1, False)
        If entityCol2 Is Nothing Then
            entityCol2 = New List(Of MxDrawEntity)
        End If
        entityCol.AddRange(entityCol2.ToArray)
        ' Both queries return the line itself, so a count of 2 means each end touches nothing else
        ' and no extension is tried.
        If entityCol Is Nothing OrElse entityCol.Count = 2 Then
            Return pl
        End If
        If entityCol Is Nothing OrElse entityCol.Count = 1 Then
            Return pl
        End If
        For Each pEntity As MxDrawEntity In entityCol
            If pEntity.ObjectID = curve.ObjectID Then
                Continue For
            End If
            Dim pCurve As MxDrawCurve = pEntity
            If MxMath.GeometryMath.IsSameLine(pCurve.GetStartPoint(), pCurve.GetEndPoint(), curve.GetStartPoint(), curve.GetEndPoint(), 1) = True Then
                Continue For
            End If
            If TypeOf pEntity Is MxDrawLine Then
                ' A neighbour that would push the total past twice TextToEageMaxDist is skipped,
                ' and the next one is tried.
                If CType(pEntity, MxDrawLine).GetLength2 + pl.GetLength2 > mRecoPointParam.RuleParam.TextToEageMaxDist * 2 Then
                    Continue For
                End If
                MxMath.PolylineUtil.AddLineOnEnd(DirectCast(pEntity, MxDrawLine), pl, ext)
            Else
                ' Non-line neighbours contribute only the straight chord between their endpoints.
                Dim lin As MxDrawLine = MxGraphic.GraphicConstruct.ConstructLine(pCurve.GetStartPoint(), pCurve.GetEndPoint())
                If lin.GetLength2 + pl.GetLength2 > mRecoPointParam.RuleParam.TextToEageMaxDist * 2 Then
                    Continue For
                End If
                MxMath.PolylineUtil.AddLineOnEnd(lin, pl, ext)
            End If
            mIdSet.Add(pEntity.ObjectID)
            ' Stops after the first accepted neighbour and claims it.
            Exit For
        Next
        Return pl
    End Function

    ''' <summary>
    ''' 识别文字标注的是否是有效的尺寸线
    ''' </summary>
    ''' <param name="dimPl">尺寸线</param>
    ''' <returns> 是否是</returns>
    ''' <remarks></remarks>
    Private Function IsDimLine(dimPl As MxDrawPolyline) As Boolean
        ' Accepts a dim line when either end has exactly one entity within 2. Otherwise each end's
        ' entities are filtered to those on the first found entity's layer and still unclaimed. It
        ' accepts when either filtered list is empty, or when every entity at one end passed the
        ' filter. It rejects when either query returned Nothing.
        If dimPl Is Nothing Then
            Return False
        End If
        If dimPl IsNot Nothing Then
            Dim StartObj As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPoint(dimPl.GetStartPoint, 2, Nothing, Nothing, False)
            Dim EndObj As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPoint(dimPl.GetEndPoint, 2, Nothing, Nothing, False)
            If (StartObj IsNot Nothing) AndAlso (EndObj IsNot Nothing) Then
                If StartObj.Count = 1 OrElse EndObj.Count = 1 Then
                    Return True
                Else
                    Dim compsObj1 As List(Of MxDrawEntity) = StartObj.Where(Function(o As MxDrawEntity) o.Layer = StartObj(0).Layer AndAlso (Not mIdSet.Contains(o.ObjectID))).ToList()
                    Dim compsObj2 As List(Of MxDrawEntity) = EndObj.Where(Function(o As MxDrawEntity) o.Layer = EndObj(0).Layer AndAlso (Not mIdSet.Contains(o.ObjectID))).ToList()
                    If compsObj1.Count = 0 OrElse compsObj2.Count = 0 Then
                        Return True
                    Else
                        ' Example: two unclaimed entities at the start, both on the first one's
                        ' layer, give equal counts, so it returns True.
                        If StartObj.Count = compsObj1.Count OrElse EndObj.Count = compsObj2.Count Then
                            Return True
                        Else
                            Return False
                        End If
                    End If
                End If
            End If
        Else
            Return False
        End If
        Return False
    End Function
    ''' <summary>
    ''' 识别只有一个文字的尺寸
    ''' </summary>
    ''' <param name="mgrPole">管理类</param>
    ''' <remarks></remarks>
    Private Sub GetOneTextDim(ByVal mgrPole As PoleDimManager)
        ' Each entry with exactly one candidate is received with code 35, whether or not a valid
        ' DimLine was built.
        Dim i As Integer = 0
        While i < mgrPole.PoleDims.Count
            Dim pDim As PoleDim = mgrPole.PoleDims(i)
            If pDim.ListDimLine.Count <> 1 Then
                i += 1
                Continue While
            End If
            Dim dimLine As MxDrawPolyline = RecoTextDimLine1(pDim.ListDimLine(0), "")
            ' RecoTextDimLine1 has already claimed the line, so this add changes nothing.
            If IsDimLine(dimLine) = True Then
                mIdSet.Add(pDim.ListDimLine(0).ObjectID)
                pDim.DimLine = dimLine
            End If
            pDim.DimRecoWay.Add(35)
            mgrPole.AddRecedPoleDim(pDim)
            mgrPole.PoleDims.RemoveAt(i)
        End While
    End Sub
    ''' <summary>
    ''' 识别闭合的文字
    ''' </summary>
    ''' <param name="mgrPole">管理类</param>
    ''' <remarks></remarks>
    Private Sub GetTextDimClosed(ByVal mgrPole As PoleDimManager)
        ' Final stage. Every remaining entry leaves PoleDims: code 37 when all candidates are
        ' claimed, 38 when none passes the filters, and 39 when the nearest candidate by
        ' perpendicular distance is chosen.
        Dim i As Integer = 0
        While i < mgrPole.PoleDims.Count
            Dim pDim As PoleDim = mgrPole.PoleDims(i)
            Dim mcdDimCurveCol As List(Of MxDrawCurve) = pDim.ListDimLine.Where(Function(o As MxDrawCurve) Not mIdSet.Contains(o.ObjectID)).ToList
            If mcdDimCurveCol.Count = 0 Then
                pDim.DimRecoWay.Add(37)
                mgrPole.AddRecedPoleDim(pDim)
                mgrPole.PoleDims.RemoveAt(i)
                Continue While
            End If
            Dim textAngle As Double = MxMath.GeometryMath.RadianToAngle(pDim.Text.Rotation)
            Dim count As Integer = -1
            Dim length As Double = Double.MaxValue
            For x As Integer = 0 To mcdDimCurveCol.Count - 1
                Dim mcdcurve As MxDrawCurve = mcdDimCurveCol(x)
                ' Only straight lines get the angle test. Arcs and polylines compete on distance
                ' and length alone.
                If TypeOf mcdcurve Is MxDrawLine Then
                    Dim pline As MxDrawLine = mcdcurve
                    Dim lineAngle As Double = MxMath.GeometryMath.GetLineAngle(pline.StartPoint, pline.EndPoint)
                    If MxMath.GeometryMath.IsSameOrInverseAngle(lineAngle, textAngle, 1) = False AndAlso MxMath.GeometryMath.IsTwoAngleVerticle(lineAngle, textAngle, 0.5) = False Then
                        Continue For
                    End If
                End If
                If mcdcurve.GetLength2 > mRecoPointParam.RuleParam.TextToEageMaxDist * 2 Then
                    Continue For
                End If
                Dim len As Double = MxMath.GeometryMath.GetPointToLineDistance(pDim.Text.Position, mcdcurve.GetStartPoint(), mcdcurve.GetEndPoint(), True)
                If length > len Then
                    length = len
                    count = x
                End If
            Next
            ' count stays -1 only when every candidate failed the angle or length test.
            If count = -1 Then
                pDim.DimRecoWay.Add(38)
                mgrPole.AddRecedPoleDim(pDim)
                mgrPole.PoleDims.RemoveAt(i)
                Continue While
            End If
            Dim dimLine As MxDrawPolyline = RecoTextDimLine1(mcdDimCurveCol(count), "")
            If IsDimLine(dimLine) = True Then
                mIdSet.Add(mcdDimCurveCol(count).ObjectID)
                pDim.DimLine = dimLine
            End If
            pDim.DimRecoWay.Add(39)
            mgrPole.AddRecedPoleDim(pDim)


            mgrPole.PoleDims.RemoveAt(i)
        End While
    End Sub
#End Region
#Region "识别边界线的"
    ''' <summary>
    ''' 获取边线，并根据边线获取相应的圆弧和直线
    ''' </summary>
    ''' <param name="pEntity">获取边线的实体</param>
    ''' <param name="reArc">获取边线的生成圆弧</param>
    ''' <param name="reLines">获取边线的生成直线</param>
    ''' <remarks></remarks>
    Protected Sub GetEageLine(ByVal pEntity As MxDrawEntity, ByRef reArc As List(Of MxDrawArc), ByRef reLines As List(Of MxDrawLine))
        '''如果该实体是多段线
        If TypeOf pEntity Is MxDrawPolyline Then
            ' Decomposes an entity into straight lines and arcs through GetBaseData. Blocks and
            ' hatch loops recurse into their pieces. Solids become a closed four-corner polyline.
            ' Circles and circle-shaped polylines add nothing to either list.
            DoubleProgress.SetProgressCPT("获取由多段线生成的边界线的实体", DoubleProgress.GetCurProgressCPT())
            Dim plG As MxDrawPolyline = CType(pEntity.Clone(), MxDrawPolyline)
            If MxMath.PolylineUtil.IsCircle(plG) Then
                Dim cir As MxDrawCircle = MxMath.PolylineUtil.ToCircle(plG)
                ''圆暂时不做轴线的转换
            Else
                Dim listText As List(Of MxDrawText) = Nothing    '文字集合
                Dim listCir As List(Of MxDrawCircle) = Nothing
                GetBaseData(plG, reLines, reArc, listText, listCir)
            End If
        Else
            If TypeOf pEntity Is MxDrawCircle Then
                DoubleProgress.SetProgressCPT("获取圆实体", DoubleProgress.GetCurProgressCPT())
                Dim ptb As MxDrawCircle = CType(pEntity.Clone(), MxDrawCircle)
                ' A circle with a diameter under 349, for example radius 170, returns early.
                ' Larger circles reach the end without adding anything either.
                If ptb.Radius * 2 < 349 Then
                    Exit Sub
                End If
                ''圆暂时不做轴线的转换
            Else
                If TypeOf pEntity Is MxDrawBlockReference Then
                    Dim pBlock As MxDrawBlockReference = DirectCast(pEntity, MxDrawBlockReference)
                    ' Exploded pieces are recursed into and then erased.
                    Dim pResbuf As MxDrawResbuf = pBlock.Explode
                    For k As Integer = 0 To pResbuf.Count - 1
                        Dim pCs As MxDrawEntity = pResbuf.AtObject(k)
                        GetEageLine(pCs, reArc, reLines)
                        pCs.Erase()
                    Next
                Else
                    If TypeOf pEntity Is MxDrawLine Then
                        Dim Myline As MxDrawLine = CType(pEntity, MxDrawLine)
                        reLines.Add(MxGraphic.GraphicConstruct.ConstructLine(Myline.StartPoint, Myline.EndPoint))
                    Else
                        If TypeOf pEntity Is MxDrawHatch Then
                            Dim resbuf As MxDrawResbuf = DirectCast(pEntity, MxDrawHatch).GetPolylines
                            Dim index As Integer = 0
                            ' index never goes negative, so this loop ends only when AtObject
                            ' yields Nothing.
                            While index > -1

                                Dim pPolyline As MxDrawPolyline = DirectCast(resbuf.AtObject(index), MxDrawPolyline)

                                If pPolyline Is Nothing Then
                                    Exit While
                                End If
                                Dim jlPolyline As MxDrawPolyline = MxMath.PolylineUtil.MergeColinearPoint(pPolyline, 1)
                                If jlPolyline Is Nothing Then
                                    index += 1
                                    Continue While
                                End If
                                GetEageLine(jlPolyline, reArc, reLines)
                                index += 1
                            End While
                        Else
                            If TypeOf pEntity Is MxDrawSolid Then
                                Dim pSolid As MxDrawSolid = pEntity
                                Dim pl As MxDrawPolyline = New MxDrawPolylineClass
                                pl.AddVertexAt(pSolid.GetPointAt(0), 0, -1, -1)
                                pl.AddVertexAt(pSolid.GetPointAt(1), 0, -1, -1)
                                pl.AddVertexAt(pSolid.GetPointAt(3), 0, -1, -1)
                                pl.AddVertexAt(pSolid.GetPointAt(2), 0, -1, -1)
                                pl.IsClosedStatus = True
                                GetBaseData(pl, reLines, reArc, Nothing, Nothing)
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub
#End Region
#Region "生成边界线组"
    ''' <summary>
    ''' 获取柱子组
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetPoleEageGroup() As Collection
        ' Partitions all edges into connected groups. Two edges are linked when their profiles
        ' intersect or one contains the other. Each group is found by a breadth-first search and
        ' added to the result as a List(Of PoleEage). hasId holds edges already grouped, so each
        ' edge lands in exactly one group.
        Dim result As New Collection
        Dim plCol As List(Of PoleEage) = mRecoPointParam.GetAllPoleEage()
        Dim hasId As New HashSet(Of Long)
        For Each pPoleEage As PoleEage In plCol
            If hasId.Contains(pPoleEage.Id) Then
                Continue For
            End If
            Dim queue As New List(Of PoleEage)
            queue.Add(pPoleEage)
            Dim queHas As New HashSet(Of Long)
            Dim reList As New List(Of PoleEage)
            ' An edge is marked in queHas when dequeued, and found neighbours are marked when
            ' queued. Together these keep the search from revisiting an edge.
            While queue.Count > 0
                Dim tempPoleEage As PoleEage = queue(0)
                queue.RemoveAt(0)
                queHas.Add(tempPoleEage.Id)
                reList.Add(tempPoleEage)
                GetInsertctPoleEage(tempPoleEage, queHas, queue)
            End While
            hasId.UnionWith(queHas)
            result.Add(reList)
        Next
        Return result
    End Function

    ''' <summary>
    ''' 获取相交的所有边界线
    ''' </summary>
    ''' <param name="pPoleEage">要获取的边界线</param>
    ''' <param name="hasId">已经获取到数据</param>
    ''' <param name="reListPoleEage">返回的数据</param>
    ''' <remarks></remarks>
    Private Sub GetInsertctPoleEage(ByVal pPoleEage As PoleEage, ByRef hasId As HashSet(Of Long), ByRef reListPoleEage As List(Of PoleEage))
        ' Candidates come from the edge index filtered by this edge's bounding box. A candidate
        ' joins when the profiles intersect, or when either contains the other within 1. Joined
        ' edges are marked immediately, so an edge is queued at most once.
        Dim pts As MxDrawPoints = pPoleEage.Profile.GetBoundingBox2
        Dim plCol As List(Of ApiObject) = mRecoPointParam.mMgrPoleEage.FiltleByBox(pts(0), pts(1))
        For Each pPole As PoleEage In plCol
            If hasId.Contains(pPole.Id) Then
                Continue For
            End If
            If MxMath.GeometryMath.IsEntityInserct(pPoleEage.Profile, pPole.Profile, MCAD_McExtendOption.mcExtendNone, Nothing) Then
                reListPoleEage.Add(pPole)
                hasId.Add(pPole.Id)
            Else
                If MxMath.PolylineUtil.IsContains(pPoleEage.Profile, pPole.Profile, True, 1) OrElse MxMath.PolylineUtil.IsContains(pPole.Profile, pPoleEage.Profile, True, 1) Then
                    reListPoleEage.Add(pPole)
                    hasId.Add(pPole.Id)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Merges the edge groups with the label groups from GetGroupCol. For each edge group, every
    ''' label group containing any of its edges is absorbed with all its edges and labels. That
    ''' label group is then removed from gpT. Edges in no label group are added alone. Empty results
    ''' are skipped.
    ''' </summary>
    Public Function GetData(ByVal scanl As Double) As Collection
        Dim gpA As Collection = GetPoleEageGroup()
        Dim gpT As Collection = GetGroupCol(scanl)
        Dim result1 As New Collection

        For Each list As List(Of PoleEage) In gpA
            Dim GP1 As New BasePole.Group
            For Each pPoleEage As PoleEage In list
                Dim index As Integer = 1
                Dim isInsert As Boolean = False
                ' gpT is a 1-based Collection. The index advances only when nothing is removed,
                ' because Remove shifts the next group into place.
                While index <= gpT.Count
                    Dim pGroup As BasePole.Group = gpT.Item(index)
                    If pGroup.EageTextsCol.Contains(pPoleEage.Id.ToString) Then
                        For Each ET As BasePole.EageToText In pGroup.EageTextsCol
                            GP1.EageTextsCol.Add(ET, ET.Egae.Id.ToString)
                        Next
                        For Each ET As BasePole.TextToEage In pGroup.TextEagesCol
                            GP1.TextEagesCol.Add(ET, ET.PoleDim.Id.ToString)
                        Next
                        isInsert = True
                        gpT.Remove(index)
                    Else
                        index += 1
                    End If
                End While
                ' Skips an edge already brought in by an absorbed label group, since
                ' Collection.Add rejects a duplicate key.
                If isInsert = False Then
                    If GP1.EageTextsCol.Contains(pPoleEage.Id.ToString) Then
                        Continue For
                    End If
                    Dim ET As BasePole.EageToText = New BasePole.EageToText
                    ET.Egae = pPoleEage
                    GP1.EageTextsCol.Add(ET, pPoleEage.Id.ToString)
                End If
            Next
            If GP1.IsNull = True Then
                Continue For
            End If
            result1.Add(GP1)
        Next
        Return result1
    End Function

    ''' <summary>
    ''' 获取相交的尺寸集合 key endId
    ''' </summary>
    ''' <remarks></remarks>
    Private Function GetGroupCol(ByVal sCanle As Double) As Collection
        ' Links each unclaimed edge to the unclaimed labels within sCanle of it. EageTextsCol is
        ' keyed by edge id and lists its labels. TextEagesCol is keyed by label id and lists its
        ' edges. SplitGroup then turns these links into connected groups.
        Dim EageTextsCol As New Collection
        Dim TextEagesCol As New Collection
        Dim plEageCol As List(Of PoleEage) = mRecoPointParam.GetAllPoleEage()
        For Each pPoleEage As PoleEage In plEageCol
            If mIdSet.Contains(pPoleEage.Id) Then
                Continue For
            End If
            Dim listDim As List(Of PoleDim) = GetPoleDims(pPoleEage, sCanle)
            If listDim Is Nothing OrElse listDim.Count = 0 Then
                Continue For
            End If

            Dim listDim1 As New List(Of PoleDim)
            For Each pPoleDim As PoleDim In listDim
                If mIdSet.Contains(pPoleDim.Id) Then
                    Continue For
                End If
                listDim1.Add(pPoleDim)
                ' A label near several edges collects all of them under one key.
                If TextEagesCol.Contains(pPoleDim.Id.ToString) Then
                    Dim TE As BasePole.TextToEage = TextEagesCol.Item(pPoleDim.Id.ToString)
                    TE.ListEage.Add(pPoleEage)
                Else
                    Dim listEage As New List(Of PoleEage)
                    listEage.Add(pPoleEage)
                    Dim TE As BasePole.TextToEage = New BasePole.TextToEage
                    TE.PoleDim = pPoleDim
                    TE.ListEage.Add(pPoleEage)
                    TextEagesCol.Add(TE, pPoleDim.Id.ToString)
                End If
            Next
            ' An edge whose nearby labels are all claimed gets no entry.
            If listDim1.Count = 0 Then
                Continue For
            End If
            Dim ET As BasePole.EageToText = New BasePole.EageToText
            ET.Egae = pPoleEage
            ET.ListText = listDim1
            EageTextsCol.Add(ET, pPoleEage.Id.ToString)
        Next
        '合并组
        Return SplitGroup(EageTextsCol, TextEagesCol)
    End Function
    ''' <summary>
    ''' 对于出现组太大情况进行分拆
    ''' </summary>
    ''' <param name="EageTextsCol">边界线集合</param>
    ''' <param name="TextEagesCol">尺寸集合</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SplitGroup(ByRef EageTextsCol As Collection, ByRef TextEagesCol As Collection) As Collection
        ' Takes the first remaining edge and collects every edge and label reachable through
        ' shared links. Collected entries are removed from the source collections, so each lands
        ' in one group. Example: if label D1 is near edges E1 and E2, and D2 is near E2, starting
        ' from E1 gives one group of two edges and two labels.
        Dim resultGP As New Collection
        Dim count As Integer = 1
        ' count never changes, and the entry at 1 is removed on each pass, so the loop runs until
        ' EageTextsCol is empty.
        While count <= EageTextsCol.Count
            Dim ET As BasePole.EageToText = EageTextsCol.Item(count)
            Dim pGroup As New BasePole.Group
            EageTextsCol.Remove(count)
            pGroup.EageTextsCol.Add(ET, ET.Egae.Id.ToString)
            For Each pText As PoleDim In ET.ListText
                GetTEcol(EageTextsCol, TextEagesCol, pText.Id, pGroup.TextEagesCol, pGroup.EageTextsCol)
            Next
            ' A group with more than 50 edges loses its largest edge through DeleteMaxEage and is
            ' split again from its own collections.
            If pGroup.EageTextsCol.Count > 50 Then
                pGroup.DeleteMaxEage()
                Dim resultColl As Collection = SplitGroup(pGroup.EageTextsCol, pGroup.TextEagesCol)
                For Each pCollm As Object In resultColl
                    resultGP.Add(pCollm)
                Next
            Else
                resultGP.Add(pGroup)
            End If
        End While
        Return resultGP
    End Function
    ''' <summary>
    ''' 通过尺寸id获取对应的边界线集合
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetTEcol(ByRef EageTextsCol As Collection, ByRef TextEagesCol As Collection, ByVal textId As Long, ByRef TEcol As Collection, ByRef ETcol As Collection)
        ' Moves the label's entry into the group, then follows each of its edges. Removing it
        ' first stops the mutual recursion with GetETcol from visiting it twice. Recursion depth
        ' grows with the chain length.
        Dim textIdStr As String = textId.ToString
        If Not TextEagesCol.Contains(textIdStr) Then
            Exit Sub
        End If
        Dim TE As BasePole.TextToEage = TextEagesCol.Item(textIdStr)
        TextEagesCol.Remove(textIdStr)
        TEcol.Add(TE, textIdStr)
        For Each pPoleEage As PoleEage In TE.ListEage
            GetETcol(EageTextsCol, TextEagesCol, pPoleEage.Id, TEcol, ETcol)
        Next
    End Sub
    ''' <summary>
    ''' 通过边界线id获取尺寸集合
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetETcol(ByRef EageTextsCol As Collection, ByRef TextEagesCol As Collection, ByVal textId As Long, ByRef TEcol As Collection, ByRef ETcol As Collection)
        ' Mirror of GetTEcol for edges. textId here holds an edge id, and the edge's entry moves
        ' into ETcol before its labels are followed.
        Dim textIdStr As String = textId.ToString
        If Not EageTextsCol.Contains(textIdStr) Then
            Exit Sub
        End If
        Dim ET As BasePole.EageToText = EageTextsCol.Item(textIdStr)
        EageTextsCol.Remove(textIdStr)
        ETcol.Add(ET, textIdStr)
        For Each pPoleDim As PoleDim In ET.ListText
            GetTEcol(EageTextsCol, TextEagesCol, pPoleDim.Id, TEcol, ETcol)
        Next
    End Sub
    ''' <summary>
    ''' 获取和传入边界线相近的尺寸集合
    ''' </summary>
    ''' <param name="pPoleEage">传入边界线</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetPoleDims(ByVal pPoleEage As PoleEage, sCanle As Double) As List(Of PoleDim)
        ' Finds labels near an edge. The edge's bounding box is enlarged with sCanle to query the
        ' label index. A label is kept only when the smallest distance from any of its points to
        ' the profile is strictly below sCanle.
        Dim pMin As MxDrawPoint = New MxDrawPointClass()
        Dim pMax As MxDrawPoint = New MxDrawPointClass()
        pPoleEage.Profile.GetBoundingBox(pMin, pMax)
        MxMath.GeometryMath.ScaleBoudingBox(pMin, pMax, sCanle)
        Dim pcolDim As List(Of ApiObject) = mRecoPointParam.mMgrPoleDim.FiltleByBox(pMin, pMax)
        Dim result As New List(Of PoleDim)
        For Each aobj As ApiObject In pcolDim
            Dim pDim As PoleDim = CType(aobj, PoleDim)
            Dim minDis As Double = FMMath.GetMinlenByPsToPl(pPoleEage.Profile, pDim.GetAllPs())
            If minDis < sCanle Then
                result.Add(pDim)
            End If
        Next
        Return result
    End Function
#End Region
#Region "识别边界线的"
    ''' <summary>
    ''' 获取闭合的多端线
    ''' </summary>
    ''' <param name="arryBox">线数组</param>
    ''' <param name="reCol">结果集</param>
    ''' <remarks></remarks>
    Protected Sub GetPolylineGroup1(ByVal arryBox As ArrayPlBox, ByRef reCol As Collection)
        ' Groups polylines that share covered edges. A seed is taken from the grid, and a
        ' breadth-first search then pulls in any polyline for which ExitsCoverEage holds with a
        ' visited one. Pulled polylines are removed from their cell, and each finished group is
        ' appended to reCol as a PlBox. It ends when GetFirstPl finds no polyline.
        While True
            Dim pBox As PlBox = New PlBox()
            Dim pQue As List(Of MxDrawPolyline) = New List(Of MxDrawPolyline)
            Dim pl As MxDrawPolyline = arryBox.GetFirstPl()
            If pl Is Nothing Then
                Exit Sub
            End If
            pQue.Add(pl)
            While pQue.Count > 0
                Dim pp As MxDrawPolyline = pQue(0)
                pQue.RemoveAt(0)
                pBox.Add(pp)
                Dim pts As MxDrawPoints = pp.GetBoundingBox2()
                ' Only cells whose box touches the visited polyline's bounding box are searched.
                ' After InitMaxBox, a cell's box is the scaled extent of its members rather than
                ' its grid square.
                For Each pplBox1 As PlBox1 In arryBox.ListPlBox
                    If Not pplBox1.InsertctBox(pts(0), pts(1)) Then
                        Continue For
                    End If
                    Dim index As Integer = 0
                    While index < pplBox1.Count
                        Dim ppol As MxDrawPolyline = pplBox1.Item(index)
                        ' Removal does not advance the index, because the next polyline shifts
                        ' into the same position.
                        If MxMath.PolylineUtil.ExitsCoverEage(ppol, pp) Then
                            pQue.Add(ppol)
                            pplBox1.Remove(index)
                        Else
                            index += 1
                        End If
                    End While

                Next
            End While
            reCol.Add(pBox)
        End While
    End Sub
#End Region
#Region "判断围栏集合中一个的线是否在其他的线上"
    ''' <summary>
    ''' ''判断围栏集合中一个的线是否在其他的线上
    ''' </summary>
    ''' <param name="pBox">判断的围栏的集合</param>
    ''' <param name="pt1">判断第一个点</param>
    ''' <param name="pt2">判断第二个点</param>
    ''' <param name="index">判断索引号</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function IsLineOnPolyline(ByVal pBox As PlBox, ByVal pt1 As MxDrawPoint, ByVal pt2 As MxDrawPoint,
                                      index As Integer) As Boolean
        ' True when both points lie within 1 of some other polyline in the group. The entry at
        ' index is skipped so a polyline is not matched against itself.
        For i As Integer = 0 To pBox.Count - 1
            If i = index Then
                Continue For
            End If
            Dim cur As MxDrawCurve = pBox.Item(i)
            If MxMath.GeometryMath.IsPointOnCurve(cur, pt1, False, 1) AndAlso MxMath.GeometryMath.IsPointOnCurve(cur, pt2, False, 1) Then
                Return True
            End If
        Next
        Return False
    End Function
#End Region
#Region "删除魔柱墙核心筒"
    ''' <summary>
    ''' 删除魔柱墙核心筒的墙体线
    ''' </summary>
    ''' <param name="gpCol">识别魔柱墙的集合 Of PlBox</param>
    ''' <returns>删除后的所有线</returns>
    ''' <remarks></remarks>
    Public Function DeleteCoreWall(ByVal gpCol As Collection) As List(Of MxDrawPolyline)
        ' Removes thin pieces from each group and returns the remaining polylines of all groups
        ' together. A piece is removed when it has exactly five points and exactly two of its four
        ' segments lie on other polylines in the group. Those two segments must also be parallel
        ' within 0.001, so a strip whose two long sides lie on neighbouring walls goes. The groups
        ' in gpCol are changed in place.
        Dim result As New List(Of MxDrawPolyline)
        For Each gp As PlBox In gpCol
            Dim index As New List(Of Integer)
            For i As Integer = 0 To gp.Count - 1
                Dim pl As MxDrawPolyline = gp.Item(i)
                Dim pp As MxDrawPoints = MxMath.PolylineUtil.ToPoints(pl)
                If pp.Count <> 5 Then
                    Continue For
                End If
                Dim resultP As New List(Of MxDrawPoint)
                For j As Integer = 0 To pp.Count - 2
                    If IsLineOnPolyline(gp, pp.Item(j), pp.Item(j + 1), i) Then
                        resultP.Add(pp.Item(j))
                        resultP.Add(pp.Item(j + 1))
                    End If
                Next
                ' Each matching segment adds two points, so four points means exactly two matching
                ' segments.
                If resultP.Count <> 4 Then
                    Continue For
                End If
                If MxMath.GeometryMath.IsParallel(resultP(0), resultP(1), resultP(2), resultP(3), 0.001, False) Then
                    index.Add(i)
                End If
            Next
            ' Indices are removed from highest to lowest so earlier removals do not shift the
            ' later ones.
            index.Sort()
            index.Reverse()
            Dim newResult As New List(Of MxDrawCurve)
            For Each ind As Integer In index
                gp.RemoveAt(ind)
            Next
            result.AddRange(gp)
        Next
        Return result
    End Function
#End Region

    ''' <summary>
    ''' Grid of PlBox1 cells over an extent, used by GetPolylineGroup1. Add puts a polyline into
    ''' every cell its bounding box touches. InitMaxBox drops empty cells and refits the rest.
    ''' GetFirstPl removes and returns the first polyline of the first non-empty cell.
    ''' </summary>
    Protected Class ArrayPlBox
        Public ListPlBox As List(Of PlBox1)
        Public Sub New(minPt As MxDrawPoint, maxPt As MxDrawPoint)
            ListPlBox = New List(Of PlBox1)
            ' The extent is split into boxes with the 5000 argument, and each becomes an empty
            ' cell.
            Dim listBox As List(Of CxBox) = CxBoxUtity.GetSplitBoxs(minPt, maxPt, 5000)
            For Each pbox As CxBox In listBox
                ListPlBox.Add(New PlBox1(pbox.mMinPt, pbox.mMaxPt))
            Next
        End Sub
        ''' <summary>
        ''' 添加实体
        ''' </summary>
        ''' <param name="pl">添加的实体</param>
        ''' <remarks></remarks>
        Public Sub Add(pl As MxDrawPolyline)
            Dim pts As MxDrawPoints = pl.GetBoundingBox2()
            For Each ppbox As PlBox1 In ListPlBox
                If Not ppbox.InsertctBox(pts(0), pts(1)) Then
                    Continue For
                End If
                ppbox.Add(pl)
            Next

        End Sub
        ''' <summary>
        ''' 初始化每个箱子的范围
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub InitMaxBox()
            ' Empty cells are removed here, so GetPolylineGroup1 never scans them.
            Dim index As Integer = 0
            While index < ListPlBox.Count
                If ListPlBox(index).Count = 0 Then
                    ListPlBox.RemoveAt(index)
                    Continue While
                End If
                ListPlBox(index).InitMaxBouding()
                index += 1
            End While
        End Sub

        ''' <summary>
        ''' Returns Nothing once every cell is empty, which is what ends GetPolylineGroup1.
        ''' </summary>
        Public Function GetFirstPl() As MxDrawPolyline
            For Each ppbox As PlBox1 In ListPlBox
                If Not ppbox.Count = 0 Then
                    Dim pl As MxDrawPolyline = ppbox.Item(0)
                    ppbox.Remove(0)
                    Return pl
                End If
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' A box cell holding a list of polylines, reached through the IADUS members.
    ''' </summary>
    Protected Class PlBox1
        Inherits CxBox
        Implements IADUS(Of MxDrawPolyline)
        Private mList As List(Of MxDrawPolyline)
        Public Sub New(minPt As MxDrawPoint, maxPt As MxDrawPoint)
            MyBase.New(minPt, maxPt)
            mList = New List(Of MxDrawPolyline)
        End Sub

        Public ReadOnly Property Count As Integer Implements IADUS(Of MxDrawPolyline).Count
            Get
                Return mList.Count
            End Get
        End Property

        Public Sub Add(arg As MxDrawPolyline) Implements IADUS(Of MxDrawPolyline).Add
            mList.Add(arg)
        End Sub

        ''' <summary>
        ''' Resets the box, grows it to every member's bounding corners and scales it by 2. After
        ''' this the cell's box describes its contents rather than its original grid square.
        ''' </summary>
        Public Overrides Sub InitMaxBouding()
            MyBase.ReNew()
            For Each pl As MxDrawPolyline In mList
                Dim pts As MxDrawPoints = pl.GetBoundingBox2()
                MyBase.GetMaxBounding(pts(0))
                MyBase.GetMaxBounding(pts(1))
            Next
            MyBase.ScaleBox(2)
        End Sub

        Public Sub Remove(index As Integer) Implements IADUS(Of MxDrawPolyline).Remove
            mList.RemoveAt(index)
        End Sub

        Public Function Item(index As Integer) As MxDrawPolyline Implements IADUS(Of MxDrawPolyline).Item
            Return mList.Item(index)
        End Function
    End Class

    ''' <summary>
    ''' A list of polylines forming one group.
    ''' </summary>
    Protected Class PlBox
        Inherits List(Of MxDrawPolyline)
        Implements IGetCxBox

        ''' <summary>
        ''' The union of all members' bounding boxes, enlarged with the 5 argument. It is computed
        ''' anew on each read.
        ''' </summary>
        Public ReadOnly Property CxBox As CxBox Implements IGetCxBox.CxBox
            Get
                Dim minPt As MxDrawPoint = New MxDrawPointClass
                Dim maxPt As MxDrawPoint = New MxDrawPointClass
                For Each obj As MxDrawPolyline In Me
                    Dim pts As MxDrawPoints = obj.GetBoundingBox2()
                    FMMath.GetMaxBoundingBox(minPt, maxPt, pts(0))
                    FMMath.GetMaxBoundingBox(minPt, maxPt, pts(1))
                Next
                MxMath.GeometryMath.ScaleBoudingBox(minPt, maxPt, 5)
                Return New CxBox(minPt, maxPt)
            End Get
        End Property

    End Class
End Class
End Namespace
