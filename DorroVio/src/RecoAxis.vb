' Recognizes axis lines in a CAD drawing from centre-line geometry and from axis markers
' (dimensions built from a circle and a label), collecting each result as an Axis in mAxisList.
' mIdSet is shared by every search: an entity whose ObjectID is in it is skipped, and each
' successful match adds its IDs, so one drawing entity is not claimed by two axes or dimensions.
' mFllowRecoAxisParam carries the grouped axis dimensions and the layer statistics from one step
' to the next. Recognition steps take dimension groups out of AxisDimGroupCol or
' AxisDimNoAixsDimLineCol once they are matched, and add the matched axis layer to mLayerColor,
' which the fuzzy search later reads. Explode and MTextToTexts change the drawing itself: they
' explode blocks, erase the originals, and merge split text.
Imports FenreNexCommon
Imports FenreNexCommon.Geometry
Imports MxDrawXLib
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase

Public MustInherit Class RecoAxis
    ''' <summary>
    ''' Axes recognized so far; RecoAxisIntervalDim walks it to find interval dimensions beside each
    ''' axis's markers.
    ''' </summary>
    Protected mAxisList As AxisList = New AxisList
    Protected mAxisParam As AxisParam
    ''' <summary>
    ''' ObjectIDs of entities already claimed as axis lines, dimension lines or interval dimensions.
    ''' Every entity query below filters against it.
    ''' </summary>
    Protected mIdSet As CXObjIdSet = New CXObjIdSet

    Public Sub New(pAxisParam As AxisParam)
        mAxisParam = pAxisParam
    End Sub

    ''' <summary>
    ''' State shared across the recognition steps: raw and grouped axis dimensions plus layer
    ''' statistics.
    ''' </summary>
    Protected mFllowRecoAxisParam As FllowRecoAxisParam = New FllowRecoAxisParam

    Protected Class FllowRecoAxisParam
        ''' <summary>
        ''' Raw dimensions added through AddDim. GetAxisDimByGroup removes them from this collection
        ''' as it groups them, so it is empty after that call.
        ''' </summary>
        Public mListDim As Collection = New Collection
        Public Property IsNoAxisDimLine As Boolean
        Public Property AxisDimGroupCol As New Collection
        ''' <summary>
        ''' Dimension groups that have no dimension line; RecoPreciseAxisLine matches them through
        ''' their circles instead.
        ''' </summary>
        Public Property AxisDimNoAixsDimLineCol As New Collection
        ''' <summary>
        ''' Layer statistics of recognized axis curves; FuzzyRecoAxisLine asks it for the layers
        ''' that pass a 0.3 threshold.
        ''' </summary>
        Public Property mLayerColor As New CalLayerColor
        Public Property DimLineLayerColor As New CalLayerColor

        ''' <summary>
        ''' Stores the dimension and counts the layer of its first dimension line in
        ''' DimLineLayerColor.
        ''' </summary>
        Public Sub AddDim(pDim As AxisDim)
            mListDim.Add(pDim)
            DimLineLayerColor.AddLayer(pDim.FirstDimLineLayer)
        End Sub

        ''' <summary>
        ''' Works in two phases. GroupingByRow first splits the dimensions into rows of parallel
        ''' markers that line up side by side. Each dimension in a row then collects, from every
        ''' other row with the same or opposite angle, the first dimension that has the same Text.
        ''' Example: rows A and B each hold labels "1" and "2" and point in opposite directions; the
        ''' result is {A1,B1} and {A2,B2}. A dimension with no partner gives a group of one.
        ''' </summary>
        Public Function GetAxisDimByGroup() As Collection
            Dim ListDimCol As Collection = GroupingByRow(mListDim)
            Dim GroupCol As Collection = New Collection
            Dim i As Integer = 1
            While i <= ListDimCol.Count
                Dim CXDimCol As List(Of AxisDim) = ListDimCol(i)
                ' The current row is removed before pairing so GetUioninAxisDimCol only searches
                ' other rows. i never advances, and the loop ends once every row is gone.
                ListDimCol.Remove(i)
                Dim j As Integer = 0
                While j < CXDimCol.Count
                    Dim Dim1 As AxisDim = CXDimCol(j)
                    ' j stays 0 because each processed dimension is removed, shifting the next one
                    ' into position 0.
                    CXDimCol.RemoveAt(j)
                    Dim UioninCXAxisDimCol As AxisDimArray = GetUioninAxisDimCol(Dim1, ListDimCol)
                    Call GroupCol.Add(UioninCXAxisDimCol)
                End While
            End While
            Return GroupCol
        End Function

        ''' <summary>
        ''' Greedy row building. The first remaining dimension is the seed. A probe segment starts
        ''' at the seed's centre and runs 1000 units at its angle plus 90. A later dimension joins
        ''' the row if its angle matches within tolerance 1 and its dimension polyline's end line
        ''' crosses the probe. Matched items and the seed are removed from the input, so the input
        ''' ends up empty.
        ''' </summary>
        Private Function GroupingByRow(pCXAxisDimCol As Collection) As Collection
            Dim GroupCol As Collection = New Collection
            Dim i As Integer = 1
            While i <= pCXAxisDimCol.Count
                Dim pCXAxisDim As AxisDim = CType(pCXAxisDimCol(i), AxisDim)
                Dim ListDim As List(Of AxisDim) = New List(Of AxisDim)
                ListDim.Add(pCXAxisDim)
                Dim pt1 As MxDrawPoint = pCXAxisDim.GetCenterPt
                ' The probe runs across the marker direction, so markers standing side by side
                ' along a drawing edge fall into one row.
                Dim pt2 As MxDrawPoint = GeometryMath.GetExtendPoint(pt1, pCXAxisDim.Angle + 90, 1000)
                ' j starts just after the seed. After a removal, Continue While skips the
                ' increment because the next item has shifted into slot j.
                Dim j As Integer = i + 1
                While j <= pCXAxisDimCol.Count
                    Dim dimSrcNext As AxisDim = CType(pCXAxisDimCol(j), AxisDim)
                    If GeometryMath.IsSameAngle(pCXAxisDim.Angle, dimSrcNext.Angle, 1) Then
                        Dim sPt As MxDrawPoint = Nothing
                        Dim ePt As MxDrawPoint = Nothing
                        PolylineUtil.GetEndLine(dimSrcNext.DimPolyline, sPt, ePt)
                        If GeometryMath.IsTwoLineIntersect(pt1, pt2, sPt, ePt, True, True, 1) Then
                            ListDim.Add(dimSrcNext)
                            pCXAxisDimCol.Remove(j)
                            Continue While
                        End If
                    End If
                    j = j + 1
                End While
                ' i stays 1. Removing the seed makes the next unmatched dimension the seed of the
                ' next row.
                pCXAxisDimCol.Remove(i)
                GroupCol.Add(ListDim)
            End While
            Return GroupCol
        End Function

        ''' <summary>
        ''' Builds one union group. From each row that is parallel or antiparallel to pDim1
        ''' (tolerance 1), it takes at most one dimension: the first whose Text equals pDim1.Text.
        ''' Taken dimensions are removed from their row, and emptied rows are removed from the
        ''' collection, so the caller's row count can shrink.
        ''' </summary>
        Private Function GetUioninAxisDimCol(pDim1 As AxisDim, ByRef pCXAxisDimCol As Collection) As AxisDimArray
            Dim UnionCol As AxisDimArray = New AxisDimArray
            UnionCol.Add(pDim1)
            Dim i As Integer = 1
            While i <= pCXAxisDimCol.Count
                Dim lDimCol As List(Of AxisDim) = pCXAxisDimCol(i)
                ' Only the row's first element is checked, since GroupingByRow built each row from
                ' dimensions of matching angle.
                If Not GeometryMath.IsSameOrInverseAngle(pDim1.Angle, lDimCol(0).Angle, 1) Then
                    i = i + 1
                    Continue While
                End If
                Dim j As Integer = 0
                While j < lDimCol.Count
                    Dim dim2 As AxisDim = lDimCol(j)
                    If pDim1.Text <> dim2.Text Then
                        j = j + 1
                        Continue While
                    End If
                    UnionCol.Add(dim2)
                    lDimCol.RemoveAt(j)
                    Exit While
                End While
                ' An emptied row is removed without advancing i, because the next row has moved
                ' into slot i.
                If lDimCol.Count = 0 Then
                    pCXAxisDimCol.Remove(i)
                    Continue While
                End If
                i = i + 1
            End While

            Return UnionCol
        End Function

        ''' <summary>
        ''' Groups purely by equal Text, with no geometric test. The input collection is consumed,
        ''' so it is empty on return. Each group is an AxisDimArray that starts with the first
        ''' remaining dimension.
        ''' </summary>
        Public Function GetNoAxisDimByGroup(pCXAxisDimCol As Collection) As Collection
            Dim GroupCol As Collection = New Collection
            Dim i As Integer = 1
            While i <= pCXAxisDimCol.Count
                Dim pAxisDim As AxisDim = CType(pCXAxisDimCol(i), AxisDim)
                pCXAxisDimCol.Remove(i)
                Dim AxisDimCol As AxisDimArray = New AxisDimArray
                AxisDimCol.Add(pAxisDim)
                Dim j As Integer = 1
                While j <= pCXAxisDimCol.Count
                    Dim tempAxisDim As AxisDim = CType(pCXAxisDimCol(j), AxisDim)
                    If pAxisDim.Text = tempAxisDim.Text Then
                        AxisDimCol.Add(tempAxisDim)
                        pCXAxisDimCol.Remove(j)
                        Continue While
                    End If
                    j = j + 1
                End While
                GroupCol.Add(AxisDimCol)
            End While
            Return GroupCol
        End Function
    End Class


#Region "第一步搜索轴线"
    ''' <summary>
    ''' When no layer is given, uses the layers that mLayerColor reports above 0.3. It returns early
    ''' when none qualify or when the rectangle query returns Nothing.
    ''' </summary>
    Protected Sub FuzzyRecoAxisLine(Optional layerStr As String = "")
        If layerStr Is Nothing OrElse layerStr = "" Then
            layerStr = mFllowRecoAxisParam.mLayerColor.GetLayerByMoreThenAsString(0.3)
        End If
        If layerStr Is Nothing OrElse layerStr = "" Then
            Return
        End If
        ' Only entities that match the centre-line type filter inside the axis-parameter rectangle
        ' are considered.
        Dim lTypeStr As String = CxDxfStr.CLINE
        Dim CurveCol As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfRect(mAxisParam.MinPt, mAxisParam.MaxPt, layerStr, lTypeStr, True, False)
        If CurveCol Is Nothing Then
            Return
        End If
        ' "/" yields a Double, so there is no integer truncation. Example: 2 recorded layers and
        ' 40 curves give 0.05, below 0.1, so only the short-curve pass runs. If the list is empty,
        ' the ratio is Infinity or NaN, the test is false, and the loop below does nothing.
        If mFllowRecoAxisParam.mLayerColor.LayerCount / CurveCol.Count < 0.1 Then
            For Each curve As MxDrawCurve In CurveCol
                ' Curves with GetLength2 under 10000 are released from mIdSet, which makes them
                ' available to later searches again.
                If curve.GetLength2 < 10000 Then
                    Call mIdSet.Remove(curve.ObjectID)
                End If
            Next
        Else
            For Each pEntity As MxDrawEntity In CurveCol
                If mIdSet.Contains(pEntity.ObjectID) Then
                    Continue For
                End If
                ' Straight polylines are only marked as claimed and produce no axis. Polylines
                ' that are not straight are left alone.
                If TypeOf pEntity Is MxDrawPolyline Then
                    Dim line As MxDrawPolyline = pEntity
                    If PolylineUtil.IsLine(line) Then
                        mIdSet.Add(pEntity.ObjectID)
                    End If
                Else
                    ' Any entity that is not a polyline becomes a new axis, and FuzzyRecoAxisDim
                    ' tries to attach its marker group.
                    mIdSet.Add(pEntity.ObjectID)
                    Dim newAxis As Axis = New Axis
                    newAxis.Curve = CxLine.CreateSC(pEntity)
                    FuzzyRecoAxisDim(newAxis)
                    Call mAxisList.AddCXAxis(newAxis)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Attaches the first group whose first dimension has a dimension-line end point lying on the
    ''' axis segment (tolerance 1). That group is removed from AxisDimGroupCol so no later step can
    ''' reuse it. If nothing matches, the axis keeps its dimension array unchanged.
    ''' </summary>
    Protected Sub FuzzyRecoAxisDim(ByRef axis As Axis)
        If mFllowRecoAxisParam.AxisDimGroupCol Is Nothing OrElse mFllowRecoAxisParam.AxisDimGroupCol.Count = 0 Then
            Return
        End If
        Dim i As Integer = 1
        Dim sPt As MxDrawPoint = axis.Curve.GetStartPoint
        Dim ePt As MxDrawPoint = axis.Curve.GetEndPoint
        While i <= mFllowRecoAxisParam.AxisDimGroupCol.Count
            Dim lAxisDimCol As AxisDimArray = mFllowRecoAxisParam.AxisDimGroupCol(i)
            Dim dimLineEndPt As MxDrawPoint = lAxisDimCol.Item(0).GetDimLineEndPt
            If GeometryMath.IsPointOnLine(dimLineEndPt, sPt, ePt, True, 1) Then
                axis.AxisDimArray = lAxisDimCol
                mFllowRecoAxisParam.AxisDimGroupCol.Remove(i)
                Return
            End If
            i = i + 1
        End While
    End Sub

    ''' <summary>
    ''' Records tempCurve as the dimension's first line: the curve is claimed, and its layer and
    ''' colour index are copied onto the dimension. A polyline is cloned whole. A plain line is
    ''' appended to a fresh polyline, and then the private overload tries to append a second
    ''' segment.
    ''' </summary>
    Protected Sub GetDimSecendLineByLine(ByRef pCXAxisDim As AxisDim, tempCurve As MxDrawCurve)
        mIdSet.Add(tempCurve.ObjectID)
        pCXAxisDim.FirstDimLineLayer = tempCurve.Layer
        pCXAxisDim.FirstDimLineColor = GraphicEdit.GetEntityColor(tempCurve).colorIndex
        Dim line As MxDrawPolyline = New MxDrawPolyline
        If TypeOf tempCurve Is MxDrawPolyline Then
            Dim oldLine As MxDrawPolyline = tempCurve
            ' The polyline branch replaces the fresh polyline with a clone and does not search for
            ' a second segment.
            line = GraphicConstruct.ClonePolyline(oldLine)
            pCXAxisDim.SetDimPolyline(line)
        Else
            Dim tmpLine As MxDrawLine = tempCurve
            PolylineUtil.AddLineOnEnd(tmpLine, line, 2)
            pCXAxisDim.SetDimPolyline(line)
            GetDimSecendLineByLine(pCXAxisDim)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Searches within radius 2 of the dimension line's end point for a second segment. On the
    ''' first line's layer it needs at least two hits. If exactly one is found there, it searches
    ''' every layer again but keeps only entities with the first line's colour index.
    ''' </summary>
    Private Sub GetDimSecendLineByLine(pDim As AxisDim)
        Dim pt As MxDrawPoint = pDim.GetDimLineEndPt
        Dim pEntityList As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfPoint(pt, 2, pDim.FirstDimLineLayer, CxDxfStr.CLINE, False)
        If pEntityList.Count = 1 Then
            pEntityList = GraphicFilter.GetEntityOfPoint(pt, 2, Nothing, CxDxfStr.CLINE, False)
            pEntityList = pEntityList.Where(Function(o As MxDrawEntity) GraphicEdit.GetEntityColor(o).colorIndex = pDim.FirstDimLineColor).Select(Function(o As MxDrawEntity) o).ToList
        End If
        ' With fewer than two entities at the end point, the only one present is taken to be the
        ' existing line, and nothing is appended.
        If pEntityList.Count < 2 Then
            Return
        End If
        ' Candidates must be unclaimed plain lines that are neither perpendicular to nor collinear
        ' with the current dimension line, so only a bent continuation remains.
        Dim lineList As List(Of MxDrawEntity) = pEntityList.Where(Function(o As MxDrawEntity) Not mIdSet.Contains(o.ObjectID)).Select(Function(o As MxDrawEntity) o).ToList
        Dim line As MxDrawLine
        Dim i As Integer = 0
        While i < lineList.Count
            If Not TypeOf lineList(i) Is MxDrawLine Then
                lineList.RemoveAt(i)
                Continue While
            End If
            line = lineList(i)
            If GeometryMath.IsTwoLineVerticle(line.StartPoint, line.EndPoint, pDim.GetDimLineStartPt, pDim.GetDimLineEndPt) Then
                lineList.RemoveAt(i)
                Continue While
            End If
            If GeometryMath.IsTwoLineColinear(line.StartPoint, line.EndPoint, pDim.GetDimLineStartPt, pDim.GetDimLineEndPt, 1) Then
                lineList.RemoveAt(i)
                Continue While
            End If
            i = i + 1
        End While
        If lineList.Count = 0 Then
            Return
        End If
        ' Whether one candidate or several remain, the first one in query order is appended with
        ' AddLineOnEnd (tolerance 2) and claimed.
        If lineList.Count = 1 Then
            line = lineList(0)
            PolylineUtil.AddLineOnEnd(line, pDim.DimPolyline, 2)
            mIdSet.Add(line.ObjectID)
            Return
        End If
        Dim line1 As MxDrawLine = lineList(0)
        PolylineUtil.AddLineOnEnd(line1, pDim.DimPolyline, 2)
        mIdSet.Add(line1.ObjectID)
    End Sub

#Region "第二步：根据标注回去轴线"
    '求与标注同轴的尺寸标注
    Protected Function RecoAxisIntervalDim() As List(Of AxisIntervalDim)
        ' For each dimension that has a polyline, queries a band 5 units wide around its dimension
        ' line for entities matching the AXIS_Dim filter. Unclaimed non-line hits are wrapped as
        ' AxisIntervalDim and claimed, so a dimension shared by neighbouring axes is returned
        ' once.
        Dim AxisIntervalDimCol As List(Of AxisIntervalDim) = New List(Of AxisIntervalDim)
        Dim i As Integer
        For i = 0 To mAxisList.Count - 1
            Dim pCXAxis As Axis = mAxisList.Item(i)
            For J = 0 To pCXAxis.AxisDimArray.Count - 1
                Dim pCXAxisDim As AxisDim = pCXAxis.AxisDimArray.Item(J)
                If pCXAxisDim.DimPolyline Is Nothing Then Continue For
                Dim pt1 As MxDrawPoint = pCXAxisDim.GetDimLineStartPt
                Dim pt2 As MxDrawPoint = pCXAxisDim.GetDimLineEndPt
                Dim regStr As String = CxDxfStr.AXIS_Dim
                Dim pEntityList As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfPs(GeometryMath.GetLineBoundPoints(pt1, pt2, 5), "", regStr, True, False)
                If pEntityList Is Nothing Then
                    Continue For
                End If
                For Each Entity As MxDrawEntity In pEntityList
                    If mIdSet.Contains(Entity.ObjectID) Then
                        Continue For
                    End If

                    If TypeOf Entity Is MxDrawLine Then
                    Else
                        ' CType throws InvalidCastException if a hit is neither a line nor an
                        ' MxDrawDimension.
                        AxisIntervalDimCol.Add(New AxisIntervalDim(CType(Entity, MxDrawDimension)))
                        mIdSet.Add(Entity.ObjectID)
                    End If
                Next
            Next
        Next

        Return AxisIntervalDimCol
    End Function

    ''' <summary>
    ''' Turns each remaining dimension group into an axis. A single marker first tries real line
    ''' matching. Both a failed single marker and any pair fall back to an auxiliary line computed
    ''' by the axis. Groups of three or more are left in place. A successful group is removed
    ''' without advancing i, so afterwards only groups of three or more are left in AxisDimGroupCol.
    ''' </summary>
    Protected Sub RecoAxisLine()
        Dim i As Integer = 1
        While i <= mFllowRecoAxisParam.AxisDimGroupCol.Count
            Dim pAxisDimArray As AxisDimArray = mFllowRecoAxisParam.AxisDimGroupCol(i)
            Dim axisLine As Axis = New Axis
            Dim IsSuccess As Boolean = False
            If pAxisDimArray.Count = 1 Then
                Dim CXAxisDim As AxisDim = pAxisDimArray.Item(0)
                IsSuccess = RecoAxisLineBy1AxisDim(CXAxisDim, axisLine)
                If Not IsSuccess Then
                    ' RecoAxisLineBy1AxisDim adds the dimension to axisLine before any early
                    ' return, so the auxiliary line is built from it even on failure.
                    axisLine.Curve = axisLine.GetAuxiliaryAxisLine()
                    IsSuccess = True
                End If
            ElseIf pAxisDimArray.Count = 2 Then
                axisLine.AxisDimArray = pAxisDimArray
                axisLine.Curve = axisLine.GetAuxiliaryAxisLine()
                IsSuccess = True
            ElseIf pAxisDimArray.Count = 3 Then
            End If
            If IsSuccess Then
                Call mAxisList.AddCXAxis(axisLine)
                mFllowRecoAxisParam.mLayerColor.AddLayerColor(axisLine.CurveLayerColor)
                mFllowRecoAxisParam.AxisDimGroupCol.Remove(i)
            Else
                i = i + 1
            End If
        End While
        If mFllowRecoAxisParam.IsNoAxisDimLine Then
        End If
    End Sub

    ''' <summary>
    ''' Strict variant with no auxiliary fallback. Groups of one or two whose line cannot be found
    ''' stay in AxisDimGroupCol for later steps. The second loop resolves groups without dimension
    ''' lines through GetDimFirstCurveByCircle.
    ''' </summary>
    Protected Sub RecoPreciseAxisLine()
        Dim i As Integer = 1
        While i <= mFllowRecoAxisParam.AxisDimGroupCol.Count
            Dim pAxisDimArray As AxisDimArray = mFllowRecoAxisParam.AxisDimGroupCol(i)
            Dim axisLine As Axis = New Axis
            Dim IsSuccess As Boolean = False
            If pAxisDimArray.Count = 1 Then
                IsSuccess = RecoAxisLineBy1AxisDim(pAxisDimArray.Item(0), axisLine)
            ElseIf pAxisDimArray.Count = 2 Then
                IsSuccess = RecoAxisLineBy2AxisDim(pAxisDimArray.Item(0), pAxisDimArray.Item(1), axisLine)
            End If
            If IsSuccess Then
                Call mAxisList.AddCXAxis(axisLine)
                mFllowRecoAxisParam.mLayerColor.AddLayerColor(axisLine.CurveLayerColor)
                mFllowRecoAxisParam.AxisDimGroupCol.Remove(i)
            Else
                i = i + 1
            End If
        End While
        i = 1
        While i <= mFllowRecoAxisParam.AxisDimNoAixsDimLineCol.Count
            Dim CXAxisDimArray As AxisDimArray = mFllowRecoAxisParam.AxisDimNoAixsDimLineCol(i)
            Dim axisLine As Axis = New Axis
            Dim IsSuccess As Boolean = False
            Dim line As CxLine = GetDimFirstCurveByCircle(CXAxisDimArray)
            If line Is Nothing Then
                i = i + 1
                Continue While
            End If
            axisLine.Curve = line
            axisLine.AxisDimArray = CXAxisDimArray
            Call mAxisList.AddCXAxis(axisLine)
            ' Removing the group without advancing i lets the next group shift into slot i.
            mFllowRecoAxisParam.AxisDimNoAixsDimLineCol.Remove(i)
            mFllowRecoAxisParam.mLayerColor.AddLayerColor(axisLine.CurveLayerColor)
        End While
    End Sub

    ''' <summary>
    ''' For each marker, gathers centre-line curves inside the circle's bounding box after
    ''' ScaleBoudingBox with 60. It drops curved polylines, curves meeting the circle at exactly two
    ''' points, and curves on the DIM layer. Exactly one curve must remain, with GetLength2 of at
    ''' least 6000. Every marker's curve must be collinear with the others and on the same layer.
    ''' Example: markers at both ends of one axis each find one segment, and the result spans the
    ''' two farthest endpoints of the pair.
    ''' </summary>
    Private Function GetDimFirstCurveByCircle(pAxisDimArray As AxisDimArray) As CxLine
        Dim XAxisLine As MxDrawCurve = Nothing
        Dim line As CxLine = Nothing
        Dim idList As List(Of Long) = New List(Of Long)
        For i = 0 To pAxisDimArray.Count - 1
            Dim pDim As AxisDim = pAxisDimArray.Item(i)
            Dim minPt As MxDrawPoint = New MxDrawPoint
            Dim maxPt As MxDrawPoint = New MxDrawPoint
            pDim.EntityCircle.GetBoundingBox(minPt, maxPt)
            GeometryMath.ScaleBoudingBox(minPt, maxPt, 60)
            Dim lTypeStr As String = CxDxfStr.CLINE
            Dim CurveCol As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfRect(minPt, maxPt, "", lTypeStr, True, False)
            ' A marker with no curve nearby is skipped. If every marker is skipped, line stays
            ' Nothing and the function returns Nothing.
            If CurveCol Is Nothing Then
                Continue For
            End If
            Dim j As Integer = 0
            While j < CurveCol.Count
                Dim curve As MxDrawCurve = CType(CurveCol(j), MxDrawCurve)
                If TypeOf curve Is MxDrawPolyline AndAlso Not PolylineUtil.IsLine(curve) Then
                    CurveCol.RemoveAt(j)
                    Continue While
                End If
                Dim pointCol As MxDrawPoints = curve.IntersectWith(pDim.EntityCircle, MCAD_McExtendOption.mcExtendNone)
                If pointCol.Count = 2 Then
                    CurveCol.RemoveAt(j)
                    Continue While
                End If
                If curve.Layer = CxDxfStr.DIM Then
                    CurveCol.RemoveAt(j)
                    Continue While
                End If
                j = j + 1
            End While
            If CurveCol.Count <> 1 Then
                Return Nothing
            End If
            Dim pCurve As MxDrawCurve = CType(CurveCol(0), MxDrawCurve)
            If pCurve.GetLength2 < 6000 Then
                Return Nothing
            End If
            If line Is Nothing Then
                line = New CxLine(pCurve.GetStartPoint, pCurve.GetEndPoint)
                line.Layer = pCurve.Layer
                idList.Add(pCurve.ObjectID)
            Else
                If GeometryMath.IsTwoLineColinear(line.StartPt, line.EndPt, pCurve.GetStartPoint, pCurve.GetEndPoint, 1) _
                AndAlso line.Layer = pCurve.Layer Then
                    Dim ptList As MxDrawPoints = GeometryMath.GetMaxLenTwoPoint({line.StartPt, line.EndPt, pCurve.GetStartPoint, pCurve.GetEndPoint})
                    line.StartPt = ptList.Item(0)
                    line.EndPt = ptList.Item(1)
                    idList.Add(pCurve.ObjectID)
                Else
                    Return Nothing
                End If
            End If
        Next
        If line Is Nothing Then
            Return Nothing
        End If
        ' IDs are claimed only after every marker has agreed, so a failed match leaves mIdSet
        ' untouched.
        mIdSet.AddRange(idList)
        Return line
    End Function

    ''' <summary>
    ''' Adds both dimensions to the axis first. It then searches a band 10 units wide between their
    ''' dimension-line end points. Candidates must be unclaimed MxDrawLine entities with GetLength2
    ''' of at least 5000, collinear with the two end points, and passing IsAxisLine. Lines contained
    ''' in another candidate are then dropped.
    ''' </summary>
    Private Function RecoAxisLineBy2AxisDim(pDim1 As AxisDim, pDim2 As AxisDim, ByRef pCxAxis As Axis, Optional layerStr As String = "") As Boolean
        pCxAxis.AxisDimArray.Add(pDim1)
        pCxAxis.AxisDimArray.Add(pDim2)
        Dim pt1 As MxDrawPoint = pDim1.GetDimLineEndPt()
        Dim pt2 As MxDrawPoint = pDim2.GetDimLineEndPt()
        Dim ptList As MxDrawPoints = GeometryMath.GetLineBoundPoints(pt1, pt2, 10)
        Dim strReg As String = CxDxfStr.CLINE
        Dim lineList As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfPs(ptList, layerStr, strReg, True, False)
        If lineList Is Nothing Then
            Return False
        End If
        Dim i As Integer = 0
        Dim newLineCol As List(Of MxDrawLine) = New List(Of MxDrawLine)
        Dim IssError As Boolean = False
        While i < lineList.Count
            If Not TypeOf lineList(i) Is MxDrawLine Then
                lineList.RemoveAt(i)
                Continue While
            End If
            Dim line As MxDrawLine = lineList(i)
            If mIdSet.Contains(line.ObjectID) Then
                lineList.RemoveAt(i)
                Continue While
            End If
            If line.GetLength2 < 5000 Then
                lineList.RemoveAt(i)
                Continue While
            End If
            If Not GeometryMath.IsTwoLineColinear(pt1, pt2, line.GetStartPoint, line.GetEndPoint, 1) Then
                lineList.RemoveAt(i)
                Continue While
            End If
            If Not IsAxisLine(line, pt1, pt2) Then
                lineList.RemoveAt(i)
                Continue While
            End If
            IssError = True
            newLineCol.Add(line)
            i = i + 1
        End While
        If newLineCol.Count = 0 Then
            Return False
        End If
        RemoveAbandonAixsLine(newLineCol)
        If IssError Then
            ' Each survivor is claimed and its layer counted, but Curve is overwritten on every
            ' pass, so the last survivor becomes the axis curve.
            For Each line As MxDrawLine In newLineCol
                mIdSet.Add(line.ObjectID)
                pCxAxis.Curve = CxLine.CreateSC(line)
                pCxAxis.CurveLayerColor.AddLayer(line.Layer)
            Next
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' True when either endpoint of the line lies within 50*50 = 2500 of either given point.
    ''' Example: a line starting 300 away from sPt passes on the first test.
    ''' </summary>
    Private Function IsAxisLine(le As MxDrawLine, sPt As MxDrawPoint, ePt As MxDrawPoint) As Boolean
        Dim len As Double = le.GetStartPoint.DistanceTo(sPt)
        If len <= 50 * 50 Then
            Return True
        End If
        len = le.GetStartPoint.DistanceTo(ePt)
        If len <= 50 * 50 Then
            Return True
        End If
        len = le.GetEndPoint.DistanceTo(ePt)
        If len <= 50 * 50 Then
            Return True
        End If
        len = le.GetEndPoint.DistanceTo(sPt)
        If len <= 50 * 50 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Pairwise containment filter with tolerance 1. If line i contains line j, j is removed and
    ''' the scan continues. If j contains i, i is removed and i is not advanced, so the line that
    ''' shifted into slot i is compared next.
    ''' </summary>
    Private Sub RemoveAbandonAixsLine(ByRef listObj As List(Of MxDrawLine))
        Dim i As Integer = 0
        While i < listObj.Count
            Dim line As MxDrawLine = listObj(i)
            Dim j As Integer = i + 1
            Dim isDeleteI As Boolean = False
            While j < listObj.Count
                Dim line2 As MxDrawLine = listObj(j)
                If FMMath.IsContainLine(line.StartPoint, line.EndPoint, line2.StartPoint, line2.EndPoint, 1) Then
                    listObj.RemoveAt(j)
                    Continue While
                ElseIf FMMath.IsContainLine(line2.StartPoint, line2.EndPoint, line.StartPoint, line.EndPoint, 1) Then
                    listObj.RemoveAt(i)
                    isDeleteI = True
                    Exit While
                End If
                j = j + 1
            End While
            If Not isDeleteI Then
                i = i + 1
            End If
        End While
    End Sub

    Private Function RecoAxisLineBy1AxisDim(pDim As AxisDim, ByRef pCxAxis As Axis, Optional layerStr As String = "") As Boolean
        '同心圆标注轴线情况较少，主要有三种：
        '1. 圆与轴线正好为同心，整体重合
        '2. 轴线与标注圆的一条线为同一条线，也就是一头处于圆心处
        '3. 轴线与标注组成的直线，一个处于标注圆心处，一个处于圆的背面方向
        '我们可以根据这三种情况快速判断轴线是否存在，并且求出轴线
        pCxAxis.AxisDimArray.Add(pDim)
        ' Candidates are unclaimed straight curves parallel to the final segment of the dimension
        ' polyline, found near its end.
        Dim lineList As List(Of MxDrawEntity) = GetAxisLineByPolyline(pDim.DimPolyline, layerStr)
        If lineList Is Nothing OrElse lineList.Count < 1 Then
            Return False
        End If
        ' Picks the candidate with the greatest endpoint distance. The list is non-empty and any
        ' finite distance exceeds Double.MinValue, so i is always set.
        Dim i As Integer = -1
        Dim length As Double = Double.MinValue
        For j As Integer = 0 To lineList.Count - 1
            Dim line As MxDrawCurve = lineList(j)
            Dim len As Double = GeometryMath.CalcDistance(line.GetStartPoint, line.GetEndPoint, False)
            If len > length Then
                i = j
                length = len
            End If
        Next
        Dim maxLine As MxDrawCurve = lineList(i)
        If maxLine.GetLength2 < 5000 Then
            Return False
        End If

        Dim intersectPts As MxDrawPoints = Nothing
        ' A candidate that crosses the marker circle (no extension) is rejected; the intersection
        ' points themselves are not used.
        If GeometryMath.IsEntityInserct(maxLine, pDim.EntityCircle, MCAD_McExtendOption.mcExtendNone, intersectPts) Then
            Return False
        End If
        pCxAxis.CurveLayerColor.AddLayer(maxLine.Layer)
        mIdSet.Add(maxLine.ObjectID)
        ' A straight polyline is rebuilt as a plain line from its endpoints, so Curve is always
        ' created from a line entity.
        If TypeOf maxLine Is MxDrawPolyline Then
            Dim line = GraphicConstruct.ConstructLine(maxLine.GetStartPoint, maxLine.GetEndPoint)
            pCxAxis.Curve = CxLine.CreateSC(line)
        Else
            pCxAxis.Curve = CxLine.CreateSC(maxLine)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Takes the polyline's last two vertices, pt2 to pt1, and derives pt3 from them with distance
    ''' 2500. It then queries a band 5 units wide around pt1-pt3. The polyline needs at least two
    ''' vertices. Candidates that are claimed, curved, or not parallel (tolerance 0.001) are
    ''' dropped.
    ''' </summary>
    Private Function GetAxisLineByPolyline(ByVal polyline As MxDrawPolyline, Optional layerStr As String = "") As List(Of MxDrawEntity)
        If polyline Is Nothing Then
            Return Nothing
        End If
        Dim pt1 As MxDrawPoint = polyline.GetPointAt(polyline.NumVerts - 1)
        Dim pt2 As MxDrawPoint = polyline.GetPointAt(polyline.NumVerts - 2)
        Dim pt3 As MxDrawPoint = GeometryMath.GetExtendPoint(pt2, pt1, 50 * 50)
        Dim strReg As String = CxDxfStr.CLINE
        Dim ptList As MxDrawPoints = GeometryMath.GetLineBoundPoints(pt1, pt3, 5)
        Dim lineList As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfPs(ptList, layerStr, strReg, True, False)
        If lineList Is Nothing Then
            Return Nothing
        End If
        Dim newLineCol As List(Of MxDrawEntity) = New List(Of MxDrawEntity)
        '剔除掉非平行的轴线
        For Each pEntity As MxDrawEntity In lineList
            If mIdSet.Contains(pEntity.ObjectID) Then
                Continue For
            End If
            Dim line As MxDrawCurve = pEntity
            If TypeOf line Is MxDrawPolyline Then
                If Not PolylineUtil.IsLine(line) Then
                    Continue For
                End If
            End If
            If Not GeometryMath.IsParallel(line.GetStartPoint, line.GetEndPoint, pt1, pt3, 0.001, False) Then
                Continue For
            End If
            newLineCol.Add(pEntity)
        Next
        ' The minimum length of 2000 is applied only when a single candidate is left. When several
        ' are left, the caller chooses among them.
        If newLineCol.Count = 1 Then
            Dim line As MxDrawCurve = newLineCol.Item(0)
            If line.GetLength2 < 2000 Then
                Return Nothing
            End If
        End If
        Return newLineCol
    End Function
#End Region

#Region "爆炸块"
    ''' <summary>
    ''' Runs only when IsExplode is set. Each pass queries block references in the rectangle again,
    ''' because exploding creates new entities, including nested blocks. BlockIdSet holds the blocks
    ''' that were declined, so later passes skip them. The loop ends when no unskipped block is
    ''' left. Multiline text is then split and merged.
    ''' </summary>
    Protected Sub Explode()
        Dim BlockIdSet As CXObjIdSet = New CXObjIdSet
        If mAxisParam.ExplodeBlockReferce Is Nothing Then
            ' The explode helper is created on first use and shared through mAxisParam. InitData
            ' receives this call's BlockIdSet.
            mAxisParam.ExplodeBlockReferce = New AiFmExplodeBlock
        End If
        mAxisParam.ExplodeBlockReferce.InitData(mAxisParam, BlockIdSet)
        If mAxisParam.IsExplode Then
            While True
                Dim pEntityList As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfRect(mAxisParam.MinPt, mAxisParam.MaxPt, Nothing, CxDxfStr.BLOCKREFERCE, True, False)
                If pEntityList Is Nothing OrElse pEntityList.Count = 0 Then
                    Exit While
                End If
                Dim i As Integer = 0
                While i < pEntityList.Count
                    Dim pEntity As MxDrawEntity = pEntityList.Item(i)
                    If BlockIdSet.Contains(pEntity.ObjectID) Then
                        pEntityList.RemoveAt(i)
                        Continue While
                    End If
                    i += 1
                End While
                If pEntityList.Count = 0 Then
                    Exit While
                End If
                For i = 0 To pEntityList.Count - 1
                    Dim BlockRef As MxDrawBlockReference = pEntityList(i)
                    ' Blocks that look like axis markers are always exploded, so their circle and
                    ' text become visible to the recognition steps.
                    If IsBlockAttributeAxis1(BlockRef) Then
                        Call ExplodeBlock(BlockRef)
                    Else
                        Dim IsMustExplode As Boolean
                        ' When IsMustExplode comes back set, the block is neither exploded nor
                        ' added to BlockIdSet.
                        If mAxisParam.ExplodeBlockReferce.IsExplodeBlockReferce(BlockRef, IsMustExplode) Then
                            If IsMustExplode Then
                                Continue For
                            End If
                            Call ExplodeBlock(BlockRef)
                        Else
                            If IsMustExplode Then
                                Continue For
                            End If
                            BlockIdSet.Add(BlockRef.ObjectID)
                        End If
                    End If
                Next
            End While
            Call MTextToTexts()
        End If
    End Sub

    ''' <summary>
    ''' Explodes the block into its member entities, fixes their layer where needed, and then erases
    ''' the block reference.
    ''' </summary>
    Private Sub ExplodeBlock(blockObj As MxDrawBlockReference)
        Dim results As MxDrawResbuf = blockObj.Explode
        For i As Integer = 0 To results.Count - 1 '将块的实际组成爆炸出来
            Dim pEntity As MxDrawEntity = results.AtObject(i)
            If pEntity.Layer = "*0" Then '爆炸后的layer相同，图块的entity为0时，需要特殊处理一下图层
                pEntity.Layer = blockObj.Layer
                pEntity.colorIndex = MCAD_COLOR.mcByLayer
            End If
        Next
        blockObj.Erase()
    End Sub

    ''' <summary>
    ''' Reads the block definition and gives up once it has read six entities; at most five are
    ''' allowed. If the definition alone does not match, the reference is exploded once per visible
    ''' attribute, replacing the previous batch each time, and only the last batch is tested. All
    ''' temporary entities are erased before returning.
    ''' </summary>
    Private Function IsBlockAttributeAxis1(blockObj As MxDrawBlockReference) As Boolean
        Dim btr As MxDrawBlockTableRecordIterator = blockObj.BlockTableRecord.NewIterator
        btr.Start(True, True)
        Dim pEntit As MxDrawEntity
        Dim i As Integer = 0
        Dim listObj As List(Of MxDrawEntity) = New List(Of MxDrawEntity)
        While Not btr.Done
            pEntit = btr.GetEntity
            listObj.Add(pEntit)
            btr.Step(True, True)
            i += 1
            If i > 5 Then
                Return False
            End If
        End While
        If IsBlockAxisDim(listObj) Then
            Return True
        End If
        ' The list is cleared without erasing because these entities belong to the block
        ' definition, not to temporary explode output.
        listObj.Clear()
        If blockObj.AttributeCount = 0 Then
            Return False
        End If
        For i = 0 To blockObj.AttributeCount - 1
            Dim pAttr As MxDrawAttribute = blockObj.AttributeItem(i)
            If pAttr.IsInvisible Then
                Continue For
            End If
            Dim re As MxDrawResbuf = blockObj.Explode
            For Each oldObj As MxDrawEntity In listObj
                oldObj.Erase()
            Next
            listObj.Clear()
            For j As Integer = 0 To re.Count - 1
                listObj.Add(re.AtObject(j))
            Next
        Next
        Dim IsRe As Boolean = IsBlockAxisDim(listObj)
        For Each obj As MxDrawEntity In listObj
            obj.Erase()
        Next
        Return IsRe
    End Function

    ''' <summary>
    ''' Needs at most five entities, including a circle and a text with non-blank TextString whose
    ''' centre passes FMMath.IsPtOnCircle for that circle. If there are several circles or texts,
    ''' the last of each is used.
    ''' </summary>
    Private Function IsBlockAxisDim(blockObj As List(Of MxDrawEntity)) As Boolean
        If blockObj.Count > 5 Then
            Return False
        End If
        Dim i As Integer = 0
        Dim pText As MxDrawText = Nothing
        Dim pCircle As MxDrawCircle = Nothing
        For Each obj As MxDrawEntity In blockObj
            If i > 5 Then
                Return False
            End If
            If TypeOf obj Is MxDrawCircle Then
                pCircle = obj
            ElseIf TypeOf obj Is MxDrawText Then
                pText = obj
            End If
        Next
        If pCircle IsNot Nothing AndAlso pText IsNot Nothing Then
            If String.IsNullOrWhiteSpace(pText.TextString) Then
                Return False
            End If
            If FMMath.IsPtOnCircle(pCircle, GraphicParameter.GetTextCenterPt(pText)) Then
                Return True
            End If
        End If
        Return False
    End Function
#End Region

#Region "将分解块中的mtext分解成单行text，并将高程中有\P的合并成一行"
    ''' <summary>
    ''' Splits every MTEXT entity in the drawing, with no rectangle limit, through the per-entity
    ''' overload.
    ''' </summary>
    Private Sub MTextToTexts()
        Dim entityListObj() As MxDrawEntity = GraphicFilter.GetAllEntity("", CxDxfStr.MTEXT, False)
        If entityListObj Is Nothing Then
            Return
        End If
        For Each obj As MxDrawEntity In entityListObj
            MTextToTexts(obj)
        Next
    End Sub

    ''' <summary>
    ''' Explodes the mtext into text entities and groups them greedily. A piece joins the first
    ''' piece's group when its alignment point lies on the line from that piece's alignment point,
    ''' extended 100 units at its Rotation. Each group's text is joined in list order into its first
    ''' piece, and the rest are erased. Example: pieces "A", "B", "C", with A and C on one line,
    ''' give "AC" and "B".
    ''' </summary>
    Private Sub MTextToTexts(pMtext As MxDrawEntity)
        Dim newEntityList As List(Of MxDrawEntity) = GraphicParameter.ExplodeEntity(mAxisParam.CadObj, pMtext, True)
        If newEntityList Is Nothing Then
            Return
        End If
        Dim dimList As Collection = New Collection
        While newEntityList.Count > 0
            Dim pList As List(Of MxDrawText) = New List(Of MxDrawText)
            ' The cast assumes every exploded piece is an MxDrawText; any other entity type
            ' throws.
            Dim pDimText As MxDrawText = newEntityList(0)
            newEntityList.RemoveAt(0)
            pList.Add(pDimText)
            Dim pt1 As MxDrawPoint = pDimText.AlignmentPoint
            Dim pt2 As MxDrawPoint = GeometryMath.GetExtendPoint(pt1, pDimText.Rotation, 100)
            Dim i As Integer = 0
            While i < newEntityList.Count
                Dim dimText As MxDrawText = newEntityList(i)
                Dim pt3 As MxDrawPoint = dimText.AlignmentPoint
                If GeometryMath.IsPointOnLine(pt3, pt1, pt2, True, 1) Then
                    pList.Add(dimText)
                    newEntityList.RemoveAt(i)
                    Continue While
                End If
                i = i + 1
            End While
            dimList.Add(pList)
        End While
        For Each pList As List(Of MxDrawText) In dimList
            Dim text As String = Nothing
            For Each dimText1 As MxDrawText In pList
                If text Is Nothing Then
                    text = dimText1.TextString
                Else
                    text += dimText1.TextString
                End If
            Next
            pList(0).TextString = text
            For k As Integer = 1 To pList.Count - 1
                pList(k).Erase()
            Next
        Next
        ' The source mtext is erased only after its pieces have been merged.
        pMtext.Erase()
    End Sub
#End Region

End Class
