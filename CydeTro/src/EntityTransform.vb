' Copies or mirrors the components on one level's layer using the axis grid lines. CopyFromAxis
' looks up two source axes and two target axes by label in m_DicAxis. It finds where each chosen
' axis crosses the other axes and builds a slightly shrunk quadrilateral between the source axes.
' It then selects the components inside that shape and moves copies from the source axis to the
' matching target axis. MirrorByAxis splits the bounding box of the active drawing along a given
' axis and mirrors the components of both halves across it. Both paths run each new copy through
' IsExistsSameEntity, which discards a copy that lands on a named component and erases
' default-named components it replaces.
Imports BelneVia
Imports RenraRio
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxGraphic
Imports System.Windows.Forms
Imports MxDrawXLib
Imports ZenriRen

Public Class EntityTransform
    ''' <summary>
    ''' Level being processed. CopyFromAxis and MirrorByAxis set it on entry, and
    ''' GetUnionAreaByEntity reads it to build "LV" layer names, so that helper uses whichever entry
    ''' point ran last.
    ''' </summary>
    Public Shared CurrentLevelNum As Integer
    Public Sub New()

    End Sub

    ''' <summary>
    ''' 按轴线复制图元
    ''' </summary>
    ''' <param name="levelNum">楼层号</param>
    ''' <param name="entityType">图元类型</param>
    ''' <param name="FromLine1Text">起始轴线1文本</param>
    ''' <param name="FromLine2Text">起始轴线2文本</param>
    ''' <param name="targetLine1Text">目标轴线1文本</param>
    ''' <param name="targetLine2Text">目标轴线2文本</param>
    Public Shared Sub CopyFromAxis(ByVal levelNum As Integer, ByVal entityType As String, ByVal FromLine1Text As String, ByVal FromLine2Text As String, ByVal targetLine1Text As String, ByVal targetLine2Text As String)
        CurrentLevelNum = levelNum
        ' The axis table is filled only when it has not been built yet; later calls, even for
        ' another level, reuse it unchanged.
        If m_DicAxis Is Nothing Then
            GetAxisDic()
        End If
        Dim startLine As MxDrawLine = Nothing
        Dim endLine As MxDrawLine = Nothing
        Dim targetLine As MxDrawLine = Nothing
        ' Returns early, after a message, when any of the four axis labels is missing from the
        ' table.
        If Not GetCopyAxisLines(FromLine1Text, FromLine2Text, targetLine1Text, targetLine2Text, startLine, endLine, targetLine) Then
            Exit Sub
        End If
        Dim startLineStartPt As MxDrawPoint = New MxDrawPointClass()
        Dim startLineEndPt As MxDrawPoint = New MxDrawPointClass()
        Dim endLinestartPt As MxDrawPoint = New MxDrawPointClass()
        Dim endLineEndPt As MxDrawPoint = New MxDrawPointClass()
        Dim targetLineStartPt As MxDrawPoint = New MxDrawPointClass()
        Dim targetLineEndPt As MxDrawPoint = New MxDrawPointClass()
        ' Each call stores the highest and lowest crossings of that axis with the other axes, so a
        ' "start" point is the top end and an "end" point the bottom end.
        GetIntersectEndPt(startLine, startLineStartPt, startLineEndPt)
        GetIntersectEndPt(endLine, endLinestartPt, endLineEndPt)
        GetIntersectEndPt(targetLine, targetLineStartPt, targetLineEndPt)
        Dim bankInclusiveArea As MxDrawPoints = New MxDrawPointsClass()
        ' The coordinates are copied out because GetSmallerPoly mutates startLineStartPt in place.
        ' The move must go from the unshrunk top crossing of the source axis to the top crossing
        ' of the target axis; source X=0 and target X=24000 at the same top Y give a shift of
        ' 24000 along X.
        Dim targetLineRefrencePoint As MxDrawPoint = New MxDrawPointClass()
        targetLineRefrencePoint.X = startLineStartPt.X
        targetLineRefrencePoint.Y = startLineStartPt.Y
        ' Pulls every corner 5 units inward so the selection region does not pick up the axis
        ' lines themselves.
        GetSmallerPoly(startLineStartPt, startLineEndPt, endLinestartPt, endLineEndPt)
        ' The corners run down the start axis, across, and up the end axis, which gives a
        ' quadrilateral whose edges do not cross.
        bankInclusiveArea.Add2(startLineStartPt)
        bankInclusiveArea.Add2(startLineEndPt)
        bankInclusiveArea.Add2(endLineEndPt)
        bankInclusiveArea.Add2(endLinestartPt)
        Dim ents As List(Of MxDrawEntity) = GetEntitiesByBoundPts(levelNum, entityType, bankInclusiveArea)
        ' An empty selection shows a message and copies nothing.
        If ents.Count = 0 Then
            MessageBox.Show("所选轴线范围内没有需要复制的图元！")
            Exit Sub
        End If
        CopyTo(ents, targetLineRefrencePoint, targetLineStartPt)
    End Sub

    ''' <summary>
    ''' 依轴线镜像图元
    ''' </summary>
    ''' <param name="levelNum">楼层号</param>
    ''' <param name="entityType">图元类型</param>
    ''' <param name="mirrorAxis">镜像轴线范围</param>
    Public Shared Function MirrorByAxis(ByVal levelNum As Integer, ByVal entityType As String, ByVal mirrorAxis As MxDrawLine) As List(Of MxDrawEntity)
        ' Stays empty and is returned as is when the axis does not split the drawing into exactly
        ' two regions.
        Dim ents As New List(Of MxDrawEntity)
        CurrentLevelNum = levelNum
        If m_DicAxis Is Nothing Then
            GetAxisDic()
        End If
        Dim leftBoundPts As MxDrawPoints = New MxDrawPointsClass()
        Dim rightBoundPts As MxDrawPoints = New MxDrawPointsClass()
        Dim drawPoint1 As MxDrawPoint = New MxDrawPointClass()
        Dim drawPoint2 As MxDrawPoint = New MxDrawPointClass()
        If Not GetBoundPtsForMirror(mirrorAxis, leftBoundPts, rightBoundPts, drawPoint1, drawPoint2) Then
            Return ents
        End If

        Dim leftEnts As List(Of MxDrawEntity) = GetEntitiesByBoundPts(levelNum, entityType, leftBoundPts)
        Dim rightEnts As List(Of MxDrawEntity) = GetEntitiesByBoundPts(levelNum, entityType, rightBoundPts)
        ' Each half is mirrored across the same line, so the result combines reflected copies from
        ' both sides.
        ents.AddRange(MirrorTo(leftEnts, drawPoint1, drawPoint2))
        ents.AddRange(MirrorTo(rightEnts, drawPoint1, drawPoint2))
        Return ents
    End Function

    ''' <summary>
    ''' 获取镜像相关点
    ''' </summary>
    ''' <param name="mirrorAxis">镜像轴</param>
    ''' <param name="leftBoundPts">镜像轴左侧区域点</param>
    ''' <param name="rightBoundPts">镜像轴右侧区域点</param>
    ''' <param name="targetPt1">目标对点1</param>
    ''' <param name="targetPt2">目标对点</param>
    Private Shared Function GetBoundPtsForMirror(ByVal mirrorAxis As MxDrawLine,
                                                 ByRef leftBoundPts As MxDrawPoints,
                                                 ByRef rightBoundPts As MxDrawPoints,
                                                 ByRef targetPt1 As MxDrawPoint,
                                                 ByRef targetPt2 As MxDrawPoint) As Boolean
        Dim activeCADDBMinPt As MxDrawPoint = New MxDrawPointClass()
        Dim activeCADDBMaxPt As MxDrawPoint = New MxDrawPointClass()
        ' The extents of the active drawing database become a rectangle, so the mirror axis is
        ' split within the drawing's extents.
        MxCustomMethod.GetMxDbBound(AppDbManager.ActivityCadObj, activeCADDBMinPt, activeCADDBMaxPt)
        Dim drawArea As Box.CxBox = New Box.CxBox(activeCADDBMinPt, activeCADDBMaxPt)
        Dim areaPL As MxDrawPolyline = drawArea.ToPolyline()
        ' With extension on both sides the axis meets the rectangle's edges; Item(0) and Item(1)
        ' are taken as the two ends of the chord.
        Dim intersectPts As MxDrawPoints = areaPL.IntersectWith(mirrorAxis, MCAD_McExtendOption.mcExtendBoth)
        Dim interSectAxis As MxDrawLine = New MxDrawLineClass()
        interSectAxis.StartPoint = intersectPts.Item(0)
        interSectAxis.EndPoint = intersectPts.Item(1)
        Dim splitAreas As List(Of MxDrawPolyline) = CloseClass.GetMultiMinArea(New MxDrawCurve() {interSectAxis, areaPL})
        ' Splitting the rectangle by the chord must yield exactly two regions; any other count
        ' aborts the mirror.
        If splitAreas.Count <> 2 Then
            Return False
        End If

        ' The first returned region fills leftBoundPts and the second fills rightBoundPts, in the
        ' order GetMultiMinArea gives them, with no side test.
        For countI As Integer = 0 To splitAreas(0).NumVerts - 1
            leftBoundPts.Add2(splitAreas(0).GetPointAt(countI))
        Next
        For countI As Integer = 0 To splitAreas(1).NumVerts - 1
            rightBoundPts.Add2(splitAreas(1).GetPointAt(countI))
        Next
        ' The ends of the chord define the mirror line; it lies on the same infinite line as the
        ' given axis.
        targetPt1 = interSectAxis.StartPoint
        targetPt2 = interSectAxis.EndPoint
        Return True
    End Function

    ''' <summary>
    ''' 获取图元集合
    ''' </summary>
    ''' <param name="levelNum">层号</param>
    ''' <param name="entityType">图元类型</param>
    Private Shared Function GetEntitiesByBoundPts(ByVal levelNum As Integer, ByVal entityType As String, ByVal boundPts As MxDrawPoints) As List(Of MxDrawEntity)
        ' The layer name joins the prefix, level and type; level 3 with type "墙" gives "LV3墙", and
        ' only that layer is searched.
        Dim layerName As String = "LV" & levelNum & entityType
        Dim ents As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfPs(boundPts, layerName, Nothing, True, False)
        Return ents
    End Function


    ''' <summary>
    ''' 图元复制
    ''' </summary>
    ''' <param name="listEnts">图元集合</param>
    ''' <param name="fromPt">起点</param>
    ''' <param name="toPt">终点</param>
    Private Shared Function CopyTo(ByVal listEnts As List(Of MxDrawEntity), ByVal fromPt As MxDrawPoint, ByVal toPt As MxDrawPoint) As List(Of MxDrawEntity)
        ' Keyed by the ObjectID of each new copy, so IsExistsSameEntity can ignore copies made
        ' earlier in the same batch.
        Dim copyedEnts As New Dictionary(Of Long, MxDrawEntity)
        Dim copyedEntList As New List(Of MxDrawEntity)
        For i As Integer = 0 To listEnts.Count - 1
            ' Source components with a default name are skipped and never copied.
            Dim IsDefault As Boolean = XComponentParam.IsDefaultName(AppDbManager.CptCadObj, listEnts(i).ObjectID)
            If IsDefault Then Continue For
            AppDbManager.CptCadObj.MakeCurrentOcx()
            Dim newEnt As MxDrawEntity = XComponentParam.CopyComponent(listEnts(i))
            newEnt.Move(fromPt, toPt)
            ' A copy that clashes with an existing component is erased and left out of the result;
            ' the ContainsKey guard removes an entry only if that ID was already recorded.
            If IsExistsSameEntity(newEnt, copyedEnts) Then
                If copyedEnts.ContainsKey(newEnt.ObjectID) Then
                    copyedEnts.Remove(newEnt.ObjectID)
                End If
                newEnt.Erase()
                Continue For
            End If
            copyedEnts.Add(newEnt.ObjectID, newEnt)
        Next
        AppDbManager.CptCadObj.MakeCurrentOcx()
        AppDbManager.ActivityCadObj.UpdateDisplay()
        ' Returns only the copies that survived the clash check.
        Return copyedEnts.Values.ToList
    End Function

    ''' <summary>
    ''' 图元镜像
    ''' </summary>
    ''' <param name="listEnts">图元集合</param>
    ''' <param name="mirrorLinePt1">镜像轴点1</param>
    ''' <param name="mirrorLinePt2">镜像轴点2</param>
    Private Shared Function MirrorTo(ByVal listEnts As List(Of MxDrawEntity), ByVal mirrorLinePt1 As MxDrawPoint, ByVal mirrorLinePt2 As MxDrawPoint) As List(Of MxDrawEntity)
        ' Follows the same flow as CopyTo but reflects each copy across the line through the two
        ' points instead of translating it.
        Dim retEnts As New Dictionary(Of Long, MxDrawEntity)
        For countI As Integer = 0 To listEnts.Count - 1
            Dim IsDefault As Boolean = XComponentParam.IsDefaultName(AppDbManager.CptCadObj, listEnts(countI).ObjectID)
            If IsDefault Then Continue For
            AppDbManager.CptCadObj.MakeCurrentOcx()
            Dim newEnt As MxDrawEntity = XComponentParam.CopyComponent(listEnts(countI))
            MxCustomMethod.Mirror(newEnt, mirrorLinePt1, mirrorLinePt2)
            If IsExistsSameEntity(newEnt, retEnts) Then
                If retEnts.ContainsKey(newEnt.ObjectID) Then
                    retEnts.Remove(newEnt.ObjectID)
                End If
                newEnt.Erase()
                Continue For
            End If
            retEnts.Add(newEnt.ObjectID, newEnt)
        Next
        AppDbManager.CptCadObj.MakeCurrentOcx()
        AppDbManager.ActivityCadObj.UpdateDisplay()
        Return retEnts.Values.ToList
    End Function

    Private Shared Function GetCopyAxisLines(ByVal FromLine1Text As String, ByVal FromLine2Text As String, ByVal targetLine1Text As String, ByVal targetLine2Text As String,
                                             ByRef startLine As MxDrawLine, ByRef endLine As MxDrawLine, ByRef targetLine As MxDrawLine) As Boolean
        ' Fails when any of the four labels is absent: the first three are tested together under
        ' Not, and the fourth is tested separately through OrElse.
        If Not (m_DicAxis.ContainsKey(FromLine1Text) _
          AndAlso m_DicAxis.ContainsKey(FromLine2Text) _
          AndAlso m_DicAxis.ContainsKey(targetLine1Text)) _
          OrElse Not m_DicAxis.ContainsKey(targetLine2Text) Then
            MessageBox.Show("此楼层中无该轴线！")
            Return False
        End If
        startLine = m_DicAxis(FromLine1Text)
        endLine = m_DicAxis(FromLine2Text)
        Dim targetLine1 As MxDrawLine = m_DicAxis(targetLine1Text)
        Dim targetLine2 As MxDrawLine = m_DicAxis(targetLine2Text)
        ' Picks the target axis on the same side as the start axis by comparing StartPoint.X.
        ' Sources at X=0 and 6000 with targets at 24000 and 30000 choose 24000. endLine and the
        ' second target only steer this choice.
        If startLine.StartPoint.X < endLine.StartPoint.X Then
            targetLine = IIf(targetLine1.StartPoint.X < targetLine2.StartPoint.X, targetLine1, targetLine2)
        Else
            targetLine = IIf(targetLine1.StartPoint.X >= targetLine2.StartPoint.X, targetLine1, targetLine2)
        End If
        Return True
    End Function

    ''' <summary>
    ''' 是否存在相同的图元
    ''' </summary>
    ''' <param name="entity">图元</param>
    ''' <param name="copiedEnts">图元集合</param>
    Private Shared Function IsExistsSameEntity(ByVal entity As MxDrawEntity, ByVal copiedEnts As Dictionary(Of Long, MxDrawEntity)) As Boolean
        Dim polyline As MxDrawPolyline = XComponentParam.GetComponentProfle(AppDbManager.CptCadObj, entity)
        ' A component with no profile is treated as having no clash, so its copy is kept.
        If polyline Is Nothing Then Return False
        Dim bounds As MxDrawPoints = New MxDrawPointsClass()
        For countI As Integer = 0 To polyline.NumVerts - 1
            bounds.Add2(polyline.GetPointAt(countI))
        Next
        ' Candidates are entities on the copy's own layer that are found by its profile polyline.
        Dim gis As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfPl(polyline, entity.Layer, Nothing, True, True)
        If gis.Count = 0 Then Return False
        ' Excludes the copy itself and copies already made in this batch, so copies from one run
        ' never reject one another.
        Dim checkGis As IEnumerable(Of MxDrawEntity) = gis.Where(
            Function(e)
                Return e.ObjectID <> entity.ObjectID AndAlso Not copiedEnts.ContainsKey(e.ObjectID)
            End Function)
        Dim entType As String = XComponentParam.GetComponentType(AppDbManager.CptCadObj, entity.ObjectID)
        If checkGis.Count > 0 Then
            ' For these three types only the first candidate decides. A default-named candidate is
            ' erased and the copy is kept; a named one causes the copy to be discarded.
            If entType.Equals("拱") OrElse entType.Equals("梁") _
                OrElse entType.Equals("其它") Then
                Dim defaultName As Boolean = XComponentParam.IsDefaultName(AppDbManager.CptCadObj, checkGis(0).ObjectID)
                If defaultName Then
                    checkGis(0).Erase()
                    Return False
                End If
                Return True
            Else
                Dim copiedList As List(Of MxDrawEntity) = New List(Of MxDrawEntity)()
                ' Building or structure outlines (or, for cables, the other layers of the level)
                ' around the copy. IsOverlay uses them to ignore overlaps that lie entirely inside
                ' them.
                Dim unionPoly As List(Of MxDrawPolyline) = GetUnionAreaByEntity(entity, bounds, entType)
                For i As Integer = 0 To checkGis.Count - 1
                    Dim checkEntity As MxDrawEntity = checkGis(i)
                    ' For these linear types only parallel candidates can clash; candidates that
                    ' cross the copy are skipped.
                    If entType.Equals("墙") OrElse entType.Equals("板分割") _
                        OrElse entType.Equals("地面导线") _
                        OrElse entType.Equals("电气设施") Then
                        If Not IsParallelLine(entity, checkEntity) Then
                            Continue For
                        End If
                    End If

                    ' The first overlapping named candidate rejects the copy at once, and any
                    ' default-named candidates collected so far are left in place. Collected
                    ' candidates are erased only when no named one overlaps.
                    If IsOverlay(checkEntity, entity, unionPoly) Then
                        Dim IsDefault As Boolean = XComponentParam.IsDefaultName(AppDbManager.CptCadObj, checkEntity.ObjectID)
                        If IsDefault = False Then Return True
                        copiedList.Add(checkEntity)
                        Continue For
                    End If
                Next
                For Each mxEntity As MxDrawEntity In copiedList
                    mxEntity.Erase()
                Next
                Return False
            End If
        Else
            ' No other candidate on the layer means no clash.
            Return False
        End If
    End Function

    ''' <summary>
    ''' 是否存在平行线段
    ''' </summary>
    ''' <param name="entity1">图元</param>
    ''' <param name="entity2">图元</param>
    Private Shared Function IsParallelLine(ByVal entity1 As MxDrawEntity, ByVal entity2 As MxDrawEntity) As Boolean
        ' Compares only the first and last points of each location polyline, so a bent location is
        ' judged by its chord, with tolerance 0.05.
        Dim componentLine1 As MxDrawPolyline = XComponentParam.GetCurveComponentLocation(entity1)
        Dim componentLine2 As MxDrawPolyline = XComponentParam.GetCurveComponentLocation(entity2)
        Dim startPt1 As MxDrawPoint = componentLine1.GetStartPoint()
        Dim endPt1 As MxDrawPoint = componentLine1.GetEndPoint()
        Dim startPt2 As MxDrawPoint = componentLine2.GetStartPoint()
        Dim endPt2 As MxDrawPoint = componentLine2.GetEndPoint()
        If MxMath.GeometryMath.IsParallel(startPt1, endPt1, startPt2, endPt2, 0.05, False) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' 是否存在重叠面积
    ''' </summary>
    ''' <param name="entity1">图元1</param>
    ''' <param name="entity2">图元2</param>
    ''' <param name="listUnionPoly">已生成的全部相对于起始图元的相交面积</param>
    Private Shared Function IsOverlay(ByVal entity1 As MxDrawEntity, ByVal entity2 As MxDrawEntity, ByVal listUnionPoly As List(Of MxDrawPolyline)) As Boolean
        Dim copyEnt1 As MxDrawCustomEntity = entity1
        Dim profile1 As MxDrawPolyline = XComponentParam.GetComponentProfle(AppDbManager.CptCadObj, copyEnt1)
        Dim locationPt1 As MxDrawPoint() = XComponentParam.GetCurveComponentLocationPoints(copyEnt1)
        Dim copyEnt2 As MxDrawCustomEntity = entity2
        Dim profile2 As MxDrawPolyline = XComponentParam.GetComponentProfle(AppDbManager.CptCadObj, copyEnt2)
        Dim locationPt2 As MxDrawPoint() = XComponentParam.GetCurveComponentLocationPoints(copyEnt2)

        ' Nothing comes back when the two profiles do not overlap.
        Dim intersectArea As MxDrawPolyline = ComFunction.GetIntersectArea(profile1, profile2)
        If intersectArea Is Nothing Then Return False
        If listUnionPoly IsNot Nothing AndAlso listUnionPoly.Count > 0 Then
            For Each poly As MxDrawPolyline In listUnionPoly
                ' An overlap lying wholly inside one of the union areas does not count as a clash.
                If MxMath.PolylineUtil.IsContains(poly, intersectArea) Then
                    Return False
                End If
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' 获取图元对应的重叠区域
    ''' </summary>
    ''' <param name="entity">图元</param>
    ''' <param name="boundPts">边界点</param>
    ''' <param name="entType">图元类型</param>
    Private Shared Function GetUnionAreaByEntity(ByVal entity As MxDrawEntity, ByVal boundPts As MxDrawPoints, ByVal entType As String) As List(Of MxDrawPolyline)
        Dim copyEnt As MxDrawEntity = entity
        Dim areaPolys As List(Of MxDrawPolyline) = New List(Of MxDrawPolyline)
        ' Searches the copy's profile region; the layer filtering is applied below.
        Dim gis As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfPs(boundPts, "", Nothing, True, True)
        If gis IsNot Nothing AndAlso gis.Count > 0 Then
            Dim resultGis As IEnumerable(Of MxDrawEntity) = Nothing
            ' For cables, keeps only layers of the current level. At level 1 "LV1建筑" passes but
            ' "LV12建筑" is rejected because the character after "LV1" is a digit. The cable's own
            ' layer and a layer named exactly "电缆" are also dropped.
            If entType.Equals("电缆") Then
                resultGis = gis.Where(Function(e)
                                          Return e.Layer.StartsWith("LV" & CurrentLevelNum) _
                                              AndAlso Not (e.Layer.Length > ("LV" & CurrentLevelNum).Length AndAlso Char.IsDigit(e.Layer(("LV" & CurrentLevelNum).Length))) _
                                              AndAlso Not e.Layer = copyEnt.Layer _
                                              AndAlso Not e.Layer = "电缆"
                                      End Function)
            Else
                ' For other types, only the building and structure layers of the current level
                ' count.
                resultGis = gis.Where(Function(e)
                                          Return e.Layer.Equals("LV" & CurrentLevelNum & "建筑") OrElse e.Layer.Equals("LV" & CurrentLevelNum & "结构")
                                      End Function)
            End If
            If resultGis IsNot Nothing AndAlso resultGis.Count > 0 Then
                Dim rePolys As List(Of MxDrawEntity) = New List(Of MxDrawEntity)
                For Each ent As MxDrawEntity In resultGis
                    ' Only custom entities supply profiles; GetMultiMaxArea combines them into the
                    ' returned areas.
                    If TypeOf ent Is MxDrawCustomEntity Then
                        Dim copyEntTemp As MxDrawCustomEntity = ent
                        Dim profile As MxDrawPolyline = XComponentParam.GetComponentProfle(AppDbManager.CptCadObj, copyEntTemp)
                        rePolys.Add(profile)
                    End If
                Next
                areaPolys = MxCloseClass.GetMultiMaxArea(rePolys)
            End If
        End If
        ' An empty list means IsOverlay treats every profile overlap as a clash.
        Return areaPolys
    End Function

    ''' <summary>
    ''' 获取交点
    ''' </summary>
    ''' <param name="axisLine">起始轴线</param>
    ''' <param name="startPt">起始点</param>
    ''' <param name="endPt">终点</param>
    Private Shared Sub GetIntersectEndPt(ByVal axisLine As MxDrawLine, ByRef startPt As MxDrawPoint, ByRef endPt As MxDrawPoint)
        ' isFirst makes the first crossing set both points, whatever values they held on entry;
        ' with no crossings both stay as the caller passed them.
        Dim isFirst As Boolean = True
        For Each item As KeyValuePair(Of String, MxDrawLine) In m_DicAxis
            If axisLine.ObjectID = item.Value.ObjectID Then Continue For
            ' mcExtendThisEntity extends only axisLine, so the other axis must really reach the
            ' crossing point.
            Dim intersectPts As MxDrawPoints = axisLine.IntersectWith(item.Value, MCAD_McExtendOption.mcExtendThisEntity)
            If intersectPts Is Nothing OrElse intersectPts.Count <= 0 Then Continue For
            ' startPt keeps the highest Y and endPt the lowest. Crossings at Y=0, 6000 and 12000
            ' give startPt at 12000 and endPt at 0.
            If isFirst OrElse startPt Is Nothing OrElse startPt.Y < intersectPts.Item(0).Y Then
                startPt = intersectPts.Item(0)
            End If
            If isFirst OrElse endPt Is Nothing OrElse endPt.Y > intersectPts.Item(0).Y Then
                endPt = intersectPts.Item(0)
            End If
            isFirst = False
        Next
    End Sub

    ''' <summary>
    ''' 将范围缩小，确保不要把轴线选到
    ''' </summary>
    ''' <param name="pt1">点1</param>
    ''' <param name="pt2">点2</param>
    ''' <param name="pt3">点3</param>
    ''' <param name="pt4">点4</param>
    Private Shared Sub GetSmallerPoly(ByRef pt1 As MxDrawPoint, ByRef pt2 As MxDrawPoint, ByRef pt3 As MxDrawPoint, ByRef pt4 As MxDrawPoint)
        ' Mutates the point objects in place. pt1/pt2 are the ends of one axis and pt3/pt4 of the
        ' other, taken to be in the same top/bottom order. Ends at (0,12000), (0,0), (6000,12000)
        ' and (6000,0) become (5,11995), (5,5), (5995,11995) and (5995,5).
        If pt1.Y < pt2.Y Then
            pt1.Y += 5
            pt2.Y -= 5
            pt3.Y += 5
            pt4.Y -= 5
        Else
            pt1.Y -= 5
            pt2.Y += 5
            pt3.Y -= 5
            pt4.Y += 5
        End If
        If pt1.X < pt3.X Then
            pt1.X += 5
            pt3.X -= 5
            pt2.X += 5
            pt4.X -= 5
        Else
            pt1.X -= 5
            pt3.X += 5
            pt2.X -= 5
            pt4.X += 5
        End If
    End Sub
End Class
