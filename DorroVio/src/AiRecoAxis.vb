' Recognizes an axis grid inside the rectangle given by AxisParam and packages it as an
' AxisManager. GetAxisData runs the steps in a fixed order: explode, collect circle-and-text axis
' labels with their leader lines into mFllowRecoAxisParam, run the base class line passes, then
' read mAxisList and mIdSet once those passes are done. Axis turns one recognized curve and its
' labels into a CxAxis, choosing which ends show the name, and AxisList converts every stored Axis
' in insertion order.
Imports RaldaZa.MxBase
Imports BelneVia
Imports BelneVia.Geometry
Imports MxDrawXLib

Public Class AiRecoAxis
    Inherits RecoAxis

    Public Sub New(pAxisParam As AxisParam)
        MyBase.New(pAxisParam)
    End Sub

    ''' <summary>
    ''' Interval dimensions are recognized only when IsGetIntervalDim is set; the label collection
    ''' must run before the line passes that follow it.
    ''' </summary>
    Public Function GetAxisData() As RenraRio.AxisManager
        MyBase.Explode() '先炸开
        Me.RecoAllAxisDimCol()
        MyBase.RecoPreciseAxisLine()
        MyBase.RecoAxisLine()
        MyBase.FuzzyRecoAxisLine("")
        Dim pAxisData As New AxisData
        If MyBase.mAxisParam.IsGetIntervalDim Then
            pAxisData.AxisIntervalDims = MyBase.RecoAxisIntervalDim()
        End If
        ' mIdSet holds the object IDs that were consumed; RecoAllAxisDimCol adds each accepted
        ' label circle and its text here.
        pAxisData.RecoIdSet = MyBase.mIdSet '识别后的对象集合
        pAxisData.ListAxis = mAxisList.ToListCxAxis()
        Return CreateAxisManager(pAxisData)
    End Function

    ''' <summary>
    ''' Each CxAxis is rebuilt as an XInstanceAxis from its name, location polyline and end-name
    ''' display, and then one AxisIntervalDim is appended per recognized interval.
    ''' </summary>
    Private Function CreateAxisManager(pAxisData As AxisData) As RenraRio.AxisManager
        '创建轴网管理器
        Dim listXInstancAxis As New List(Of RenraRio.XDbInstance.XInstanceAxis)
        For Each pItem In pAxisData.ListAxis
            listXInstancAxis.Add(New RenraRio.XDbInstance.XInstanceAxis(pItem.Name, pItem.Location, pItem.EndName))
        Next
        Dim aMan As RenraRio.AxisManager = RenraRio.AxisManager.CreateAxisManager(listXInstancAxis, pAxisData.RecoIdSet)
        '添加轴线区间
        For Each pItemInterval In pAxisData.AxisIntervalDims
            aMan.ListAxisIntervalDim.Add(New RenraRio.XDbInstance.AxisIntervalDim(pItemInterval.XLine1Point, pItemInterval.XLine2Point, pItemInterval.DimLinePoint))
        Next
        Return aMan
    End Function

#Region "灵活识别柯西轴网标注符号"

    ''' <summary>
    ''' Circles on any layer are candidates. A circle is dropped if a diameter-length curve touches
    ''' it or no text is found. Otherwise it is sorted by its number of candidate leader curves:
    ''' exactly one is resolved at once, several go to listDim for disambiguation, and none go to
    ''' pFirstCurveColCol. The function returns True in every case.
    ''' </summary>
    Protected Function RecoAllAxisDimCol() As Boolean '不管图层，都可能存在符合的对象，认为封闭即可
        '获取框选范围内的所有符合条件的 带有文字和圆形的 符合条件的
        Dim listCircle As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfRect(MyBase.mAxisParam.MinPt, MyBase.mAxisParam.MaxPt, "", DxfName.Circle, False, False) '获取所有圆形

        Dim pFirstCurveColCol As New Collection '集合的集合
        If listCircle Is Nothing Then
            listCircle = New List(Of MxDrawEntity)
        End If
        Dim listDim As New List(Of AxisDim)
        For Each pEntity As MxDrawEntity In listCircle
            '获取某个轴标
            Dim pCircle As MxDrawCircle = pEntity
            Dim minPt As New MxDrawPoint
            Dim maxPt As New MxDrawPoint
            pCircle.GetBoundingBox(minPt, maxPt)
            ' The box is widened before the query so that leader lines starting on or just outside
            ' the circle are picked up.
            MxMath.GeometryMath.ScaleBoudingBox(minPt, maxPt, 60)

            Dim sDxfName As String = DxfName.Insert
            Dim listEntityOfInsert As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfRect(minPt, maxPt, "", sDxfName, True, False)

            '需要判断内容圆是否闭合
            Dim listCurve As New List(Of MxDrawCurve)

            Dim bIsClosedCircle As Boolean = False
            ' A curve with an end on the circle whose length is within 0.5 of the diameter marks
            ' the circle as crossed. For example, radius 400 and length 800.3 differ by 0.3, so
            ' the circle is skipped. Once set, the flag stays True for the rest of the loop.
            For Each pEntity2 As MxDrawCurve In listEntityOfInsert
                If (Geometry.FMMath.IsPtOnCircle(pCircle, pEntity2.GetStartPoint) OrElse Geometry.FMMath.IsPtOnCircle(pCircle, pEntity2.GetEndPoint)) AndAlso Math.Abs(MxMath.GeometryMath.CalcDistance(pEntity2.GetStartPoint(), pEntity2.GetEndPoint(), False) - pCircle.Radius * 2) <= 0.5 Then
                    bIsClosedCircle = True
                Else
                    Continue For
                End If

            Next
            If bIsClosedCircle Then
                Continue For
            End If

            Dim pText As MxDrawText = GetDimTextByCircle(pEntity, "")
            If pText Is Nothing Then
                Continue For
            End If
            Dim pAxisDim As New AxisDim
            pAxisDim.EntityText = CType(pText.Clone(), MxDrawText)
            pAxisDim.EntityCircle = CType(pEntity.Clone(), MxDrawCircle)
            ' The text is tagged as AxisText in the CAD object so it is recognized as part of a
            ' label.
            BelneVia.GraphicFilterTagged.SetTagged(MyBase.mAxisParam.CadObj, "", ETaggedType.AxisText, New Long() {pText.ObjectID})
            Dim pcircles As List(Of MxDrawCurve) = GetDimFirstCurves(pEntity)
            ' Nothing and an empty list are both treated as having no leader curve.
            If pcircles IsNot Nothing AndAlso Not pcircles.Count = 0 Then

                If pcircles.Count = 1 Then
                    Dim pFristDim As MxDrawCurve = pcircles(0) '去掉这种重复选择集
                    GetDimSecendLineByLine(pAxisDim, pFristDim)
                    pAxisDim.FirstDimLineLayer = pFristDim.Layer
                    mFllowRecoAxisParam.AddDim(pAxisDim)
                Else
                    pAxisDim.FirstCurves = pcircles
                    listDim.Add(pAxisDim)
                End If
            Else
                pFirstCurveColCol.Add(pAxisDim)

            End If
            ' IDs are recorded for every label that got this far, whichever branch it took.
            mIdSet.Add(pEntity.ObjectID)
            mIdSet.Add(pText.ObjectID)
        Next
        ' Compares the known dimension-line layer count with the number of ambiguous labels; for
        ' example, 1 layer over 10 labels gives 0.1, so a collinearity pass runs first. With an
        ' empty listDim the Double division yields infinity or NaN, so the test is False.
        If (mFllowRecoAxisParam.DimLineLayerColor.LayerCount / listDim.Count) < 0.2 Then
            GetCloseDimLine(listDim)
        End If
        GetDimLineByLayer(listDim)

        ' Grouping runs only after every resolvable label has been added through AddDim.
        mFllowRecoAxisParam.AxisDimGroupCol = mFllowRecoAxisParam.GetAxisDimByGroup()
        mFllowRecoAxisParam.AxisDimNoAixsDimLineCol = mFllowRecoAxisParam.GetNoAxisDimByGroup(pFirstCurveColCol)

        Return True

    End Function

    ''' <summary>
    ''' Resolves labels whose candidate curves all lie on one line by taking the shortest curve as
    ''' the leader. A resolved label is removed at index i, so i is not advanced and the next label
    ''' slides into that slot. Labels that are not collinear stay in listDim for GetDimLineByLayer.
    ''' </summary>
    Private Sub GetCloseDimLine(listDim As List(Of AxisDim))
        Dim i As Integer = 0
        While i < listDim.Count - 1 '循环找到特性相近的对象组合
            If listDim.Count < 2 Then
                i += 1
                Continue While
            End If
            Dim pAxisDim As AxisDim = listDim(i)
            Dim pFirCurves As List(Of MxDrawCurve) = pAxisDim.FirstCurves
            If Not IsSameLine(pFirCurves) Then
                i += 1
                Continue While
            End If
            '获取最短的那一条
            Dim j As Integer = 0
            Dim index As Integer
            Dim minDist As Double = Double.MaxValue
            While j < pFirCurves.Count
                Dim pDist As Double = pFirCurves(j).GetLength2()
                If minDist > pDist Then
                    index = j
                    minDist = pDist

                End If
                j += 1
            End While
            ' index starts at 0, so the first curve is chosen if no length is smaller than
            ' Double.MaxValue.
            Dim pFirstDim As MxDrawCurve = pFirCurves(index)
            GetDimSecendLineByLine(pAxisDim, pFirstDim)
            pAxisDim.FirstDimLineLayer = pFirstDim.Layer

            mFllowRecoAxisParam.AddDim(pAxisDim)
            listDim.RemoveAt(i)
        End While
    End Sub

    ''' <summary>
    ''' Checks each neighbouring pair for collinearity with tolerance 1.0, so an empty or
    ''' single-curve list counts as the same line.
    ''' </summary>
    Private Function IsSameLine(curves As List(Of MxDrawCurve)) As Boolean
        For i As Integer = 0 To curves.Count - 2
            Dim pcur As MxDrawCurve = curves(i)
            Dim pcur2 As MxDrawCurve = curves(i + 1)
            If Not MxMath.GeometryMath.IsTwoLineColinear(pcur.GetStartPoint, pcur.GetEndPoint, pcur2.GetStartPoint, pcur2.GetEndPoint, 1.0) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Keeps only candidate curves on layers already known from DimLineLayerColor. A label with
    ''' none left is dropped, one left is used directly, and several are decided by distance to the
    ''' circle. Every label is removed from the caller's list, so it ends empty.
    ''' </summary>
    Private Sub GetDimLineByLayer(ByRef listDim As List(Of AxisDim))
        '没有正确圆标识的轴标，已被筛选掉
        Dim i As Integer = 0
        While i < listDim.Count
            Dim pAxisDim As AxisDim = listDim(i)
            Dim j As Integer = 0
            While j < pAxisDim.FirstCurves.Count

                If Not mFllowRecoAxisParam.DimLineLayerColor.IsContainsLayer(pAxisDim.FirstCurves(j).Layer) Then
                    pAxisDim.FirstCurves.RemoveAt(j)
                Else
                    j += 1
                End If

            End While
            If pAxisDim.FirstCurves.Count = 0 Then
            ElseIf pAxisDim.FirstCurves.Count = 1 Then
                Dim pFirstDim As MxDrawCurve = pAxisDim.FirstCurves(0) '去掉这种重复选择集
                GetDimSecendLineByLine(pAxisDim, pFirstDim)
                pAxisDim.FirstDimLineLayer = pFirstDim.Layer
                mFllowRecoAxisParam.AddDim(pAxisDim)

            Else


                '距离圆心An最近的一条线就是标注线
                Dim pFirstDim = GetDimFirstCurveByCircle(pAxisDim)
                GetDimSecendLineByLine(pAxisDim, pFirstDim)
                pAxisDim.FirstDimLineLayer = pFirstDim.Layer
                mFllowRecoAxisParam.AddDim(pAxisDim)

            End If
            listDim.RemoveAt(i)
        End While
    End Sub

    ''' <summary>
    ''' Removes from pdim.FirstCurves, in place, any curve with both ends on the circle or cutting
    ''' it at two points. It ignores curves on Rect_Layer and returns the remaining curve whose
    ''' nearer end is closest to the centre: with ends at 410 and 1200, the value 410 is used. It
    ''' returns Nothing when no curve qualifies.
    ''' </summary>
    Private Function GetDimFirstCurveByCircle(ByRef pdim As AxisDim) As MxDrawCurve
        '与轴标文字圆接近的线一定是标页线
        Dim pCurves As List(Of MxDrawCurve) = pdim.FirstCurves
        Dim pCadCircle As MxDrawCircle = pdim.EntityCircle
        Dim index As Integer = 0
        Dim j As Integer = -1
        Dim minDist As Double = Double.MaxValue
        While index < pCurves.Count
            Dim itemCurve As MxDrawCurve = pCurves(index)
            Dim inSertPoints As MxDrawPoints = Nothing
            If FMMath.IsPtOnCircle(pCadCircle, itemCurve.GetStartPoint) AndAlso FMMath.IsPtOnCircle(pCadCircle, itemCurve.GetEndPoint) Then
                ' The index is not advanced after a removal, so the curve that moved into this
                ' slot is examined next.
                pCurves.RemoveAt(index)
            Else
                If MxMath.GeometryMath.IsEntityInserct(pCadCircle, itemCurve, MCAD_McExtendOption.McOnBothOperands, inSertPoints) Then
                    If inSertPoints.Count = 2 Then
                        pCurves.RemoveAt(index)
                        Continue While
                    End If
                End If
                If itemCurve.Layer = Rect_Layer Then
                    index += 1
                Else
                    Dim itemDist1 = pCadCircle.Center.DistanceTo(itemCurve.GetStartPoint())
                    Dim itemDist2 = pCadCircle.Center.DistanceTo(itemCurve.GetEndPoint())
                    If itemDist1 > itemDist2 Then
                        itemDist1 = itemDist2
                    End If
                    If minDist > itemDist1 Then
                        j = index
                        minDist = itemDist1
                    End If
                    index += 1
                End If
            End If
        End While

        If j = -1 Then
            Return Nothing
        End If

        Return pCurves(j)
    End Function

    ''' <summary>
    ''' Collects candidate leader curves around the circle. It excludes curves whose GetLength2
    ''' exceeds 8000, chords and secants of the circle, curves on Rect_Layer, and duplicates. It
    ''' returns Nothing if the query finds nothing and an empty list if every curve is filtered out.
    ''' </summary>
    Private Function GetDimFirstCurves(circle As MxDrawCircle) As List(Of MxDrawCurve)
        Dim minPt As New MxDrawPoint
        Dim maxPt As New MxDrawPoint
        circle.GetBoundingBox(minPt, maxPt)
        MxMath.GeometryMath.ScaleBoudingBox(minPt, maxPt, 60)

        Dim sDxfName As String = DxfName.Insert
        Dim listEntityOfInsert As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfRect(minPt, maxPt, "", sDxfName, True, False)

        If listEntityOfInsert Is Nothing OrElse listEntityOfInsert.Count = 0 Then
            Return Nothing
        End If

        Dim listCurve As New List(Of MxDrawCurve)
        For Each pEntity As MxDrawCurve In listEntityOfInsert
            'std第一个准则，依据长度排除部分对象
            If pEntity.GetLength2() > 8000 Then
                Continue For
            End If
            If FMMath.IsPtOnCircle(circle, pEntity.GetStartPoint) AndAlso FMMath.IsPtOnCircle(circle, pEntity.GetEndPoint) Then
                Continue For
            End If
            Dim itemCircle = circle
            Dim inSertPoints As MxDrawPoints = Nothing
            If MxMath.GeometryMath.IsEntityInserct(itemCircle, pEntity, MCAD_McExtendOption.McOnBothOperands, inSertPoints) Then
                If inSertPoints.Count = 2 Then
                    Continue For
                End If
            End If
            If pEntity.Layer = Rect_Layer Then
                Continue For
            End If
            Dim lineRepeat As Boolean = False
            For Each item In listCurve
                ' Two curves are duplicates when their ends match within 1.0 in either direction,
                ' so a line drawn twice in opposite directions is kept once.
                If pEntity.GetStartPoint.IsEqualTo(item.GetStartPoint, 1.0) Then
                    If pEntity.GetEndPoint.IsEqualTo(item.GetEndPoint, 1.0) Then
                        lineRepeat = True
                        Exit For
                    End If
                ElseIf pEntity.GetStartPoint.IsEqualTo(item.GetEndPoint, 1.0) Then
                    If pEntity.GetEndPoint.IsEqualTo(item.GetStartPoint, 1.0) Then
                        lineRepeat = True
                        Exit For
                    End If
                End If
            Next

            If lineRepeat Then
                Continue For
            Else
                listCurve.Add(pEntity)
            End If

        Next

        Return listCurve

    End Function
#End Region
End Class

''' <summary>
''' One recognized axis: its label set, its geometric curve and the layer and colour of its labels.
''' </summary>
Public Class Axis
    Public Property AxisDimArray As AxisDimArray = New AxisDimArray '轴标
    Public Property Curve As CxLine '几何上面的一条线，不一定是直线，可以是曲线，也可能有多条线集合构成
    Public Property CurveLayerColor As CalLayerColor = New CalLayerColor '轴标所在图层颜色

    Public Function IsHaveName() As Boolean
        Return AxisDimArray.Name IsNot Nothing
    End Function


    ''' <summary>
    ''' The axis line comes from GetDrawAxisEntity, and PtOrder then orders its two ends with
    ''' tolerance 2.0. End display rules: without a name nothing is shown, two or more labels show
    ''' both ends, and a single label shows the end nearer its circle centre. For example, a centre
    ''' 300 from the start and 9000 from the end gives StartShow. Location is a straight two-vertex
    ''' polyline with zero bulge.
    ''' </summary>
    Public Function ToCxAxis() As CxAxis
        Dim cadAxisLine As CxLine = GetDrawAxisEntity()
        BelneVia.Sort.OrderClass.PtOrder(cadAxisLine.StartPt, cadAxisLine.EndPt, 2.0)

        Dim axSin As CxAxis = New CxAxis()
        axSin.Name = AxisDimArray.Name
        If Not IsHaveName() Then
            axSin.EndName = RenraRio.XDbInstance.EndShow.NotShow
        ElseIf AxisDimArray.Count > 1 Then
            axSin.EndName = RenraRio.XDbInstance.EndShow.BothShow
        ElseIf AxisDimArray.Count = 1 Then
            Dim d1 = AxisDimArray.Item(0).EntityCircle.Center.DistanceTo(cadAxisLine.StartPt)
            Dim d2 = AxisDimArray.Item(0).EntityCircle.Center.DistanceTo(cadAxisLine.EndPt)
            If d1 < d2 Then
                axSin.EndName = RenraRio.XDbInstance.EndShow.StartShow
            Else
                axSin.EndName = RenraRio.XDbInstance.EndShow.EndShow
            End If
        End If

        Dim axLine As MxDrawPolyline = New MxDrawPolyline()
        axLine.AddVertexAt(cadAxisLine.StartPt(), 0.0, -1.0, -1.0)
        axLine.AddVertexAt(cadAxisLine.EndPt(), 0.0, -1.0, -1.0)
        axSin.Location = axLine
        Return axSin
    End Function

    '获取标注半径延长线
    Public Function GetAuxiliaryAxisLine() As CxLine
        If (AxisDimArray.Count = 0) Then
            Return Nothing
        ElseIf (AxisDimArray.Count = 1) Then
            Dim axcircle As AxisDim = AxisDimArray.Item(0)
            Dim cadPt As MxDrawPoint = axcircle.DimPolyline.GetPointAt(axcircle.DimPolyline.NumVerts() - 2)
            Dim pPt As MxDrawPoint = axcircle.DimPolyline.GetPointAt(axcircle.DimPolyline.NumVerts() - 1)
            Dim crtPt As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(cadPt, pPt, 10000.0)
            Dim cadLine As CxLine = New CxLine(pPt, crtPt)
            Return cadLine

        ElseIf (AxisDimArray.Count = 2) Then
            Dim axcircle As AxisDim = AxisDimArray.Item(0)
            Dim axcircle2 As AxisDim = AxisDimArray.Item(1)
            Dim cadPt As MxDrawPoint = axcircle.DimPolyline.GetPointAt(axcircle.DimPolyline.NumVerts() - 1)
            Dim crtPt As MxDrawPoint = axcircle2.DimPolyline.GetPointAt(axcircle2.DimPolyline.NumVerts() - 1)
            Dim cadLine As CxLine = New CxLine(crtPt, cadPt)
            Return cadLine
        Else
            Return Nothing
        End If
    End Function

#Region "私有函数"
    '获取cad的轴线：连接标注1端点和轴线最近的点
    Private Function GetDrawAxisEntity() As CxLine
        Dim axLine As CxLine = New CxLine(Curve.StartPt, Curve.EndPt)
        Dim vertexPoints As List(Of MxDrawPoint) = New List(Of MxDrawPoint)
        If (AxisDimArray.Count = 1) Then
            vertexPoints.Add(axLine.StartPt)
            vertexPoints.Add(axLine.EndPt)
            GetDrawAxisEntity(vertexPoints, AxisDimArray.Item(0))
        ElseIf (AxisDimArray.Count > 1) Then
            GetDrawAxisEntity(vertexPoints, AxisDimArray.Item(0))
            GetDrawAxisEntity(vertexPoints, AxisDimArray.Item(1))
            If vertexPoints.Count < 2 Then
                Return axLine
            End If
        Else
            Return axLine
        End If

        Dim maxLinePts As MxDrawPoints = MxMath.GeometryMath.GetMaxLenTwoPoint(vertexPoints.ToArray())
        Dim maxLine As CxLine = New CxLine(maxLinePts.Item(0), maxLinePts.Item(1))
        Return maxLine
    End Function

    ''' <summary>
    ''' Adds two projected points, or none when the label has no DimPolyline.
    ''' </summary>
    Private Sub GetDrawAxisEntity(ByRef listPt As List(Of MxDrawPoint), ByRef pAxisDim As AxisDim)
        If pAxisDim.DimPolyline Is Nothing Then
            Return
        End If
        Dim axLine As CxLine = New CxLine(Curve.StartPt, Curve.EndPt)
        listPt.Add(axLine.GetClosePt(pAxisDim.DimPolyline.GetStartPoint(), True))
        listPt.Add(axLine.GetClosePt(pAxisDim.DimPolyline.GetEndPoint(), True))
    End Sub
#End Region

End Class

''' <summary>
''' Ordered holder of recognized axes; Item indexes directly into the list.
''' </summary>
Public Class AxisList
    Private mlist As List(Of Axis)

    Public ReadOnly Property Count As Integer
        Get
            Return mlist.Count
        End Get
    End Property

    Public Function Item(index As Integer) As Axis
        Return mlist(index)
    End Function

    Public Sub New()
        mlist = New List(Of Axis)
    End Sub

    Public Sub AddCXAxis(cxAxis As Axis)
        mlist.Add(cxAxis)
    End Sub

    ''' <summary>
    ''' Each Axis is converted by ToCxAxis in insertion order, so the result lines up index for
    ''' index with this list.
    ''' </summary>
    Public Function ToListCxAxis() As List(Of CxAxis)
        Dim llCxAxis As List(Of CxAxis) = New List(Of CxAxis)
        For Each pItem As Axis In mlist
            llCxAxis.Add(pItem.ToCxAxis())
        Next
        Return llCxAxis
    End Function

End Class
