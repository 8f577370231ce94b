' Snaps overlapping structural components on a floor into agreed positions, following the
' placement rules listed below. The floor-list SubSetClose loops over floors. For each floor it
' fills per-class ComponentBox lists through GetAllComponentBox and then runs cover routines
' chosen by component type. SetClosePole, SetCloseCoreWall and SetCloseBeam take a single entity
' instead: they read the floor number from its layer name and fill the lists from a local search.
' The lists, currFloor and currComponentType are shared state that each entry point overwrites, so
' a cover routine reads whatever the latest collection step left there.
Imports RenraRio
Imports RaldaZa.MxBase
Imports System.Text.RegularExpressions

Imports MxDrawXLib

Namespace CxFmLib
Partial Public Class SetClose
    '柱与剪力墙重叠定位规则：最终位置在重叠区域墙截面的中心
    '剪力墙与剪力墙重叠定位规则：最终位置在重叠区域墙截面的中心
    '梁与剪力墙重叠定位规则：两构件的局部坐标系上下边界（根据剪力墙墙轴线划分区域边界）划分内，取两轴线的中点
    '砖墙与柱重叠定位规则：靠砖墙柱边重叠且不与砖墙周边的构件交叉的柱边，若都交叉则整体平移
    '砖墙与剪力墙重叠定位规则：靠砖墙剪力墙边重叠、不与砖墙周边的构件交叉且面积大于砖墙的剪力墙边、不与其他剪力墙边重叠的剪力墙边，若都交叉则整体平移
    '砖墙与砖墙重叠定位规则：砖墙整体平移
    '墙与梁墙定位规则：靠梁边重叠的墙边，梁边围合区域所有的墙边平移，否则梁边整体平移

    Private listPoleBox As List(Of ComponentBox)
    ''' <summary>
    ''' Each list holds ComponentBox wrappers (bounding box plus entity) for one component class on
    ''' currFloor. The collection methods clear and refill them before the cover routines read them.
    ''' </summary>
    Private listCoreWallBox As List(Of ComponentBox)
    Private listBeamBox As List(Of ComponentBox)
    Private listBrickWallBox As List(Of ComponentBox)
    ''' <summary>
    ''' Floor number used to build layer filters of the form "(Layer=" + floor + suffix. It is set
    ''' either by the floors loop or from the first run of digits in an entity's layer name.
    ''' </summary>
    Private currFloor As Integer
    ''' <summary>
    ''' Decides which one extra list GetAllComponentBox fills beside the pole list.
    ''' </summary>
    Private currComponentType As String

    ''' <summary>
    ''' Runs the two global initialisation calls before the lists are created, once per new
    ''' instance.
    ''' </summary>
    Public Sub New()
        CommandObj.CommandCollImp()
        LayerManager.InitGlobelVar()
        listPoleBox = New List(Of ComponentBox)
        listCoreWallBox = New List(Of ComponentBox)
        listBeamBox = New List(Of ComponentBox)
        listBrickWallBox = New List(Of ComponentBox)
    End Sub

    ''' <summary>
    ''' Processes each requested floor in turn with the same component type. The layer manager
    ''' opened here is committed only after every floor is done.
    ''' </summary>
    Public Sub SubSetClose(floors As List(Of Integer), componentType As String)
        Dim layerMgr As RenraRio.LayerManager = New RenraRio.LayerManager(m_DbM.CptCadObj)
        layerMgr.Start()

        For Each floor As Integer In floors
            ' Both fields must be set before GetAllComponentBox, because its filters and its list
            ' choice read them.
            currFloor = floor
            currComponentType = componentType
            '已归位的图层打开
            layerMgr.SetLayerVisible(floor, True, False, True, False)
            '刷新
            m_DbM.CptCadObj.UpdateDisplay()

            ' Refills all four lists for this floor, so nothing from the previous floor carries
            ' over.
            GetAllComponentBox()

            ' The pole-related routine runs before the same-type routine, so poles are placed
            ' first. A type matching none of m_jzS, m_jzL or m_jzQ leaves the floor unchanged
            ' after collection.
            If componentType = m_jzS Then
                ' The count guards skip a routine when the floor has none of the components it
                ' iterates.
                If listPoleBox.Count <> 0 Then
                    CoreWallCoverPole()
                End If
                If listCoreWallBox.Count <> 0 Then
                    CoreCoverCore()
                End If
            ElseIf componentType = m_jzL Then
                If listPoleBox.Count <> 0 Then
                    BeamAndCoreCoverPole()
                End If
                If listBeamBox.Count <> 0 Then
                    BeamCoverCoreBeam()
                End If
            ElseIf componentType = m_jzQ Then
                If listPoleBox.Count <> 0 Then
                    BrickWallCoverPole()
                End If
                If listBrickWallBox.Count <> 0 Then
                    BrickCoverCoreBrick()
                End If
            End If
        Next

        ' Applies the layer changes made across all floors in one step.
        layerMgr.Commit()
    End Sub

    ''' <summary>
    ''' Clears all four lists, always collects poles, then collects exactly one more class chosen by
    ''' currComponentType. Only pole boxes get mPolyline, the component profile that
    ''' CoreWallCoverPole expands. The other boxes store just the bounding box and entity.
    ''' </summary>
    Private Sub GetAllComponentBox()
        listPoleBox.Clear()
        listCoreWallBox.Clear()
        listBeamBox.Clear()
        listBrickWallBox.Clear()

        ' The suffix string completes the filter expression after the floor number.
        Dim gFilter As String = "(Layer=" + CStr(currFloor) + m_jzX
        Dim bResult As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetAllEntity1(gFilter, ChangeAsstName, Nothing)
        ' A Nothing result means no matches, and the list stays empty.
        If bResult IsNot Nothing Then
            For Each ent As MxDrawEntity In bResult

                Dim start As MxDrawPoint = New MxDrawPointClass()
                Dim [end] As MxDrawPoint = New MxDrawPointClass()
                ' GetBoundingBox fills the two points in place, so fresh point objects are made
                ' for each entity.
                ent.GetBoundingBox(start, [end])

                Dim funcBox As ComponentBox = New ComponentBox(start, [end])
                funcBox.mEntity = ent
                funcBox.mPolyline = XComponentParam.GetComponentProfle(m_DbM.CptCadObj, ent)

                listPoleBox.Add(funcBox)
            Next
        End If

        ' Only the list matching the current type is filled here; the other two stay empty after
        ' the clears above.
        If currComponentType = ComponentType.CoreWall Then
            Dim gFilter1 As String = "(Layer=" + CStr(currFloor) + m_jzS
            Dim bResult1 As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetAllEntity1(gFilter1, ChangeAsstName, Nothing)
            If bResult1 IsNot Nothing Then
                For Each ent As MxDrawEntity In bResult1
                    Dim start As MxDrawPoint = New MxDrawPointClass()
                    Dim [end] As MxDrawPoint = New MxDrawPointClass()
                    ent.GetBoundingBox(start, [end])

                    Dim funcBox As ComponentBox = New ComponentBox(start, [end])
                    funcBox.mEntity = ent
                    listCoreWallBox.Add(funcBox)
                Next
            End If
        ElseIf currComponentType = ComponentType.Beam Then
            Dim gFilter2 As String = "(Layer=" + CStr(currFloor) + m_jzL
            Dim bResult2 As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetAllEntity1(gFilter2, ChangeAsstName, Nothing)
            If bResult2 IsNot Nothing Then
                For Each ent As MxDrawEntity In bResult2
                    Dim start As MxDrawPoint = New MxDrawPointClass()
                    Dim [end] As MxDrawPoint = New MxDrawPointClass()
                    ent.GetBoundingBox(start, [end])

                    Dim funcBox As ComponentBox = New ComponentBox(start, [end])
                    funcBox.mEntity = ent
                    listBeamBox.Add(funcBox)
                Next
            End If
        ElseIf currComponentType = ComponentType.BrickWall Then
            Dim gFilter3 As String = "(Layer=" + CStr(currFloor) + m_jzQ
            Dim bResult3 As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetAllEntity1(gFilter3, ChangeAsstName, Nothing)
            If bResult3 IsNot Nothing Then
                For Each ent As MxDrawEntity In bResult3
                    Dim start As MxDrawPoint = New MxDrawPointClass()
                    Dim [end] As MxDrawPoint = New MxDrawPointClass()
                    ent.GetBoundingBox(start, [end])

                    Dim funcBox As ComponentBox = New ComponentBox(start, [end])
                    funcBox.mEntity = ent
                    listBrickWallBox.Add(funcBox)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Re-places one pole. For example, a layer named "12_A" gives floor 12, and only the first
    ''' digit run counts, so "2-3" gives 2.
    ''' </summary>
    Public Sub SetClosePole(pole As MxDrawEntity)
        Dim layer As String = pole.Layer
        currFloor = CInt(Regex.Match(layer, "[0-9]+").Value)
        ' Only the pole list is reset, and it ends up holding just this pole.
        listPoleBox.Clear()

        Dim start1 As MxDrawPoint = New MxDrawPointClass()
        Dim end1 As MxDrawPoint = New MxDrawPointClass()
        pole.GetBoundingBox(start1, end1)

        Dim funcBox As ComponentBox = New ComponentBox(start1, end1)
        funcBox.mEntity = pole
        funcBox.mPolyline = XComponentParam.GetComponentProfle(m_DbM.CptCadObj, pole)
        listPoleBox.Add(funcBox)

        ' All three pole routines run unconditionally. CoreWallCoverPole searches core walls
        ' itself around the pole profile, so it needs only listPoleBox.
        CoreWallCoverPole()
        BeamAndCoreCoverPole()
        BrickWallCoverPole()
    End Sub

    ''' <summary>
    ''' Only custom entities are handled; anything else returns without change.
    ''' </summary>
    Public Sub SetCloseCoreWall(coreWall As MxDrawEntity)
        If Not TypeOf coreWall Is MxDrawCustomEntity Then
            Exit Sub
        End If

        Dim layer As String = coreWall.Layer
        currFloor = CInt(Regex.Match(layer, "[0-9]+").Value)

        ' Calls the single-entity SubSetClose overload, which uses currFloor for its filters.
        SubSetClose(coreWall)
    End Sub

    ''' <summary>
    ''' Same path as SetCloseCoreWall, reached with a beam entity.
    ''' </summary>
    Public Sub SetCloseBeam(beam As MxDrawEntity)
        If Not TypeOf beam Is MxDrawCustomEntity Then
            Exit Sub
        End If

        Dim layer As String = beam.Layer
        currFloor = CInt(Regex.Match(layer, "[0-9]+").Value)

        SubSetClose(beam)
    End Sub

    Public Sub SetCloseBrickWall(brickWall As MxDrawEntity)
    End Sub

    ''' <summary>
    ''' Re-places poles at both end points of the changed component, then handles walls and beams
    ''' near its outline. A component whose type is not CoreWall is read as a beam, taking sPt, ePt
    ''' and its geometry.
    ''' </summary>
    Private Sub SubSetClose(changeObj As MxDrawEntity)
        Dim xInstance As XDbInstance.XInstance = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, changeObj)
        Dim points As List(Of MxDrawPoint) = New List(Of MxDrawPoint)
        Dim pline As MxDrawPolyline = New MxDrawPolylineClass()
        If xInstance.ComponentType = ComponentType.CoreWall Then
            Dim coreWall As XDbInstance.XInstanceCoreWall = CType(xInstance, XDbInstance.XInstanceCoreWall)
            points.Add(coreWall.StartPt)
            points.Add(coreWall.EndPt)
            pline = coreWall.GetGeometry()
        Else
            Dim beam As XDbInstance.XInstanceBeam = CType(xInstance, XDbInstance.XInstanceBeam)
            points.Add(beam.sPt)
            points.Add(beam.ePt)
            pline = beam.GetGeometry()
        End If

        ' Pole filter for the same floor, used for the end-point searches below.
        Dim filter As String = "(Layer=" + CStr(currFloor) + m_jzX
        Dim entityList As List(Of MxDrawEntity) = New List(Of MxDrawEntity)
        '找到相交的柱子重新定位
        For Each point As MxDrawPoint In points
            ' Searches for poles at each end point with 101 passed as the search argument. A pole
            ' found at both end points is added twice and so is re-placed twice.
            Dim polesEnts As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPoint(point, 101, filter, ChangeAsstName, False)
            If polesEnts.Count > 0 Then
                entityList.AddRange(polesEnts)
            End If
        Next
        For Each pole As MxDrawEntity In entityList

            ' SetClosePole resets currFloor from the pole's layer and replaces listPoleBox with
            ' this single pole.
            SetClosePole(pole)
        Next

        If pline IsNot Nothing Then
            ' The outline is expanded by 101 to form the search area for neighbouring components.
            Dim scalePolyline As MxDrawPolyline = MxMath.PolylineUtil.ScalePolyline(pline, 101)
            If scalePolyline IsNot Nothing Then
                ' The lists are refilled only after the poles have been moved, so they reflect the
                ' updated positions.
                GetNeedComponentBox(scalePolyline)
                If listCoreWallBox.Count <> 0 Then
                    CoreCoverCore()
                End If
                If listBeamBox.Count <> 0 Then
                    BeamCoverCoreBeam()
                End If
                If listBrickWallBox.Count <> 0 Then
                    BrickCoverCoreBrick()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refills the core-wall, beam and brick-wall lists from entities found by the polyline search,
    ''' one filter per class. listPoleBox is left as it is, and mPolyline is not set on these boxes.
    ''' </summary>
    Private Sub GetNeedComponentBox(pPolyline As MxDrawPolyline)
        listCoreWallBox.Clear()
        listBeamBox.Clear()
        listBrickWallBox.Clear()

        Dim filter1 As String = "(Layer=" + CStr(currFloor) + m_jzS
        Dim filter2 As String = "(Layer=" + CStr(currFloor) + m_jzL
        Dim filter3 As String = "(Layer=" + CStr(currFloor) + m_jzQ

        Dim bResult As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPl(pPolyline, filter1, ChangeAsstName, True, False)
        Dim bResult1 As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPl(pPolyline, filter2, ChangeAsstName, True, False)
        Dim bResult2 As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPl(pPolyline, filter3, ChangeAsstName, True, False)
        If bResult IsNot Nothing Then
            For Each ent As MxDrawEntity In bResult
                Dim start As MxDrawPoint = New MxDrawPointClass()
                Dim [end] As MxDrawPoint = New MxDrawPointClass()
                ent.GetBoundingBox(start, [end])

                Dim funcBox As ComponentBox = New ComponentBox(start, [end])
                funcBox.mEntity = ent
                listCoreWallBox.Add(funcBox)
            Next
        End If

        If bResult1 IsNot Nothing Then
            For Each ent As MxDrawEntity In bResult1
                Dim start As MxDrawPoint = New MxDrawPointClass()
                Dim [end] As MxDrawPoint = New MxDrawPointClass()
                ent.GetBoundingBox(start, [end])

                Dim funcBox As ComponentBox = New ComponentBox(start, [end])
                funcBox.mEntity = ent
                listBeamBox.Add(funcBox)
            Next
        End If

        If bResult2 IsNot Nothing Then
            For Each ent As MxDrawEntity In bResult2
                Dim start As MxDrawPoint = New MxDrawPointClass()
                Dim [end] As MxDrawPoint = New MxDrawPointClass()
                ent.GetBoundingBox(start, [end])

                Dim funcBox As ComponentBox = New ComponentBox(start, [end])
                funcBox.mEntity = ent
                listBrickWallBox.Add(funcBox)
            Next
        End If
    End Sub

    ''' <summary>
    ''' For each pole, the profile is grown by the project's CoreWall_EndToColumn_MaxDist plus 0.1
    ''' and used to search core walls. For example, with a maximum of 200 the profile is expanded by
    ''' 200.1, so walls lying exactly at the limit are still caught.
    ''' </summary>
    Public Sub CoreWallCoverPole()
        For Each poleBox As ComponentBox In listPoleBox
            Dim filter As String = "(Layer=" + CStr(currFloor) + m_jzS

            Dim polyline As MxDrawPolyline = New MxDrawPolylineClass()
            ' The parameter is read again on every pole iteration.
            Dim expandMargin As Double = m_DbM.ProjectDefaultDb.Parameter(RenraRio.DB.BuildParameter.CoreWall_EndToColumn_MaxDist).AsDouble()
            polyline = MxMath.PolylineUtil.ScalePolyline(poleBox.mPolyline, expandMargin + 0.1)
            Dim bResult As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPl(polyline, filter, ChangeAsstName, True, False)

            If bResult Is Nothing Then
                ' No core walls near this pole, so nothing is adjusted for it.
                Continue For
            End If

            Dim coreWallBox As List(Of MxDrawCustomEntity) = New List(Of MxDrawCustomEntity)
            For i = 0 To bResult.Count - 1
                Dim allEnt As MxDrawEntity = bResult.Item(i)
                Dim coreWall As MxDrawCustomEntity = CType(allEnt, MxDrawCustomEntity)

                coreWallBox.Add(coreWall)
            Next

            ' The unexpanded profile is passed on, so placement is measured against the real pole
            ' outline.
            CoverJudgeConnectCore(coreWallBox, poleBox.mPolyline)
        Next
    End Sub

    ''' <summary>
    ''' With no walls it does nothing; with one it places that wall against the pole side. With
    ''' several, it tries to join each wall to another wall at a connection point, and a joined
    ''' partner is removed and later erased. Walls with no usable partner go to
    ''' OneCrossCoverPoleside. i is advanced by hand because cross shrinks during the loop.
    ''' </summary>
    Private Sub CoverJudgeConnectCore(cross As List(Of MxDrawCustomEntity), polePath As MxDrawPolyline)
        If cross.Count = 0 Then
            Exit Sub
        End If

        If cross.Count = 1 Then
            OneCrossCoverPoleside(cross(0), polePath)
        Else
            ' entList is the pool of join candidates. It keeps walls already processed, so an
            ' earlier wall can still become a later wall's partner.
            Dim entList As List(Of MxDrawCustomEntity) = New List(Of MxDrawCustomEntity)
            entList.AddRange(cross)

            Dim dealEntList As List(Of MxDrawCustomEntity) = New List(Of MxDrawCustomEntity)
            Dim nullEntList As List(Of MxDrawCustomEntity) = New List(Of MxDrawCustomEntity)
            Dim i As Integer = 0
            While i <= cross.Count - 1
                Dim pts As MxDrawPoint() = XComponentParam.GetCurveComponentLocationPoints(cross(i))
                Dim dBulge As Double = XComponentParam.GetCurveComponentBulge(cross(i))
                '判断是否需要两个构件连接
                Dim spt As MxDrawPoint = pts(0)
                Dim ept As MxDrawPoint = pts(1)

                ' distance is the straight-line length between the wall's two location points,
                ' used below to test whether the connection point lies past an end.
                Dim distance As Double = MxMath.GeometryMath.CalcDistance(pts(0), pts(1), False)

                Dim nearPt As MxDrawPoint = New MxDrawPointClass()
                Dim exist As Boolean = False
                Dim engjEnt As MxDrawCustomEntity = New MxDrawCustomEntityClass()
                For Each ent1 As MxDrawCustomEntity In entList
                    ' Handles are compared so a wall is never paired with itself.
                    If cross(i).handle = ent1.handle Then
                        Continue For
                    End If
                    Dim intersectFlag As Boolean = False
                    Dim bConnect As Boolean = False
                    Dim point As MxDrawPoint = GetTowObjPtConnect(cross(i), ent1, polePath, intersectFlag, bConnect)
                    If point IsNot Nothing Then
                        If bConnect Then
                            Dim spt2pt As Double = MxMath.GeometryMath.CalcDistance(pts(0), point, False)
                            Dim ept2pt As Double = MxMath.GeometryMath.CalcDistance(pts(1), point, False)

                            ' The wall is joined only if the point lies beyond its nearer end. For
                            ' example, a wall from (0,0) to (1000,0) has distance 1000. Point
                            ' (1300,0) gives 1300 > 1000.1, so the start is kept and the end moves
                            ' to (1300,0). Point (800,0) gives 800, fails the test, and the next
                            ' candidate is tried.
                            If spt2pt > ept2pt Then
                                If spt2pt > distance + 0.1 Then
                                    spt = pts(0)
                                    ept = pts(1)

                                    nearPt = point
                                    exist = True

                                    engjEnt = ent1
                                    Exit For
                                End If
                            Else
                                If ept2pt > distance + 0.1 Then
                                    spt = pts(1)
                                    ept = pts(0)

                                    nearPt = point
                                    exist = True

                                    engjEnt = ent1
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next

                '连接两个构件
                If exist Then
                    Dim existFlag As Boolean = False
                    ' Checks whether the partner was already processed, meaning it sat at an index
                    ' below i.
                    For Each ent2 As MxDrawCustomEntity In dealEntList
                        If ent2.handle = engjEnt.handle Then
                            existFlag = True
                            Exit For
                        End If
                    Next
                    dealEntList.Add(cross(i))
                    XComponentParam.SetCurveComponentLocationPoints(cross(i), spt, nearPt, dBulge)
                    entList.Remove(engjEnt)

                    ' Removing an earlier partner shifts cross down, so i already points at the
                    ' next wall. Removing a later partner does not, so i must advance.
                    cross.Remove(engjEnt)
                    nullEntList.Add(engjEnt)
                    If existFlag = False Then
                        i += 1
                    End If
                Else
                    ' No partner qualified, so the wall is placed on the pole side by itself.
                    OneCrossCoverPoleside(cross(i), polePath)
                    dealEntList.Add(cross(i))
                    i += 1
                End If
            End While

            '删除连接掉的构件
            If nullEntList IsNot Nothing Then
                ' Absorbed partners are erased only after the loop, once no iteration still reads
                ' them.
                For Each nullEnt As MxDrawCustomEntity In nullEntList
                    nullEnt.Erase()
                Next
            End If
        End If
    End Sub

End Class
End Namespace
