' Attaches annotation texts and node-detail drawings to the column (pole) groups of a drawing.
' GetTextObjByDetailGraphy gives whole graphics groups that touch a pole's detail graphics to that
' pole, and moves the texts of the groups left over into bzTextList. It then lets poles without a
' table take nearby hooping texts. GetTextObjByNameOrPoleObj grows each pole's text set outward
' from its existing texts and pole outline, claiming the nearest free annotation one at a time.
' GetDetailGraphys pairs each pole's hooping graphics with a detail drawing built from the shared
' rebarGraphyList and copies order ids across. Both text methods edit bzTextList in place and
' remove from it each text they claim.
Imports CadLib
Imports GraphicsMathLib
Imports MxDrawXLib
Imports System.Math
Imports RebarChange.UnionGraphyClass

Partial Public Class GJPoleChange
    ''' <summary>
    ''' Shared by all instances. GetDetailGraphys reads it to build candidate detail drawings, so it
    ''' must be filled before that call runs.
    ''' </summary>
    Public Shared rebarGraphyList As List(Of GraphicsBlock)

    '获取文字对象 
    '1、通过名称 筛选出大部分钢筋数据;
    '2、再通过 柱子对象直接判断标注数据
    Private Sub GetTextObjByNameOrPoleObj(bzTextList As List(Of TextObjectBlock), PoleDataGroupList As List(Of PoleDataGroupClass))
        ' Runs repeated nearest-neighbour passes for each pole group. Each pass finds the one free
        ' text in bzTextList that is closest to any text the group already holds or to the pole
        ' outline, claims it, and uses it as an anchor on the next pass. A group's loop ends when
        ' no text is near enough, or when the chosen text lies nearer to another pole.
        If bzTextList.Count = 0 Then Exit Sub
        Dim j, k As Integer
        Dim PoltTextList As List(Of TextObjectBlock)
        Dim PoleDataGroupObj As PoleDataGroupClass
        For j = 0 To PoleDataGroupList.Count - 1
            PoltTextList = New List(Of TextObjectBlock)
            PoleDataGroupObj = PoleDataGroupList(j)
            ' findbj marks the first pass, which accepts texts up to 3500 from an anchor. Later
            ' passes start from texts already claimed and allow only 1500, so a chain of labels
            ' can reach outward in short hops.
            Dim findbj As Boolean = True
            Dim textFind As Boolean = True
            While textFind
                Dim dist As Double = 0
                Dim index As Integer = -1
                Dim spaceText As Double = 0
                Dim tableTexts As New List(Of GraphicsBlock)
                ' The anchor set is rebuilt on every pass so that texts claimed on the previous
                ' pass count as anchors: classified ones through the position-text lists, and
                ' unclassified ones through PoltTextList.
                tableTexts = (From txt In PoleDataGroupObj.ColumnDetailsData.ColumnDetailsPosText.NameTexts Select txt.obj).ToList
                tableTexts.AddRange(From txt In PoleDataGroupObj.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts Select txt.obj)
                tableTexts.AddRange(From txt In PoleDataGroupObj.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts Select txt.obj)
                tableTexts.AddRange(From txt In PoleDataGroupObj.ColumnDetailsData.ColumnDetailsPosText.LevelTexts Select txt.obj)
                tableTexts.AddRange(From txt In PoleDataGroupObj.ColumnDetailsData.ColumnDetailsPosText.SizeTexts Select txt.obj)
                tableTexts.AddRange(PoltTextList)
                If bzTextList.Count = 0 Then Exit While
                ' dist keeps the best distance found so far across all candidates, so index ends
                ' at the candidate nearest to any anchor. Example on the first pass: text A lies
                ' 2000 from the pole and text B lies 800 from a size text. A sets dist to 2000,
                ' then B beats it and is chosen.
                dist = Double.MaxValue
                For k = 0 To bzTextList.Count - 1
                    Dim textobj As TextObjectBlock = bzTextList(k)
                    Dim graphyUnion As UnionBlock = CADCommTextClass.GetGraphyByText(textobj)
                    Dim textOriginPt As PointDouble = ComponentMath.GetOriginPtByMbr(graphyUnion.DblMbr)
                    ' With a table, a candidate counts only if its MBR centre falls within the X
                    ' span of the graphic built from the second and third members of the
                    ' table-line union. This keeps texts from neighbouring columns out.
                    If PoleDataGroupObj.tableLineGroupObj IsNot Nothing Then
                        Dim graphyList(1) As GraphicsBlock
                        graphyList(0) = CType(PoleDataGroupObj.tableLineGroupObj, UnionBlock).data(1)
                        graphyList(1) = CType(PoleDataGroupObj.tableLineGroupObj, UnionBlock).data(2)
                        Dim tableObj As GraphicsBlock = LayerObjectClass.ConstructGraphy(graphyList)
                        If textOriginPt.X > tableObj.DblMbr.XMax Then
                            Continue For
                        ElseIf textOriginPt.X < tableObj.DblMbr.XMin Then
                            Continue For
                        End If
                    End If
                    For Each graphyObj As GraphicsBlock In tableTexts
                        If graphyObj Is Nothing Then
                            Continue For
                        Else
                            Dim graphy As GraphicsBlock = CADCommTextClass.GetGraphyByText(CType(graphyObj, TextObjectBlock))
                            spaceText = CADCommGraphyClass.GraphyToGraphyMinDistance(graphyUnion, graphy)
                            If findbj Then
                                ' A distance equal to dist still replaces the choice, so when two
                                ' candidates tie the later one wins.
                                If spaceText > dist OrElse spaceText > 3500 Then Continue For
                            Else
                                If spaceText > dist OrElse spaceText > 1500 Then Continue For
                            End If
                            dist = spaceText
                            index = k
                        End If
                    Next
                    Dim poleobj As GraphicsBlock = PoleDataGroupObj.PoleObj
                    ' The pole outline is an anchor too. This is the last test for the candidate,
                    ' so Continue For here only skips the update.
                    spaceText = CADCommGraphyClass.GraphyToGraphyMinDistance(poleobj, graphyUnion)
                    If findbj Then
                        If spaceText > dist OrElse spaceText > 3500 Then Continue For
                    Else
                        If spaceText > dist OrElse spaceText > 1500 Then Continue For
                    End If
                    dist = spaceText
                    index = k
                Next
                ' Cleared after the first pass whatever the outcome, so every later pass uses the
                ' 1500 limit.
                findbj = False
                If index <> -1 Then
                    Dim textObj As TextObjectBlock = bzTextList(index)
                    Dim twoSpace As Double = Double.MaxValue
                    ' A group without a table checks whether the chosen text is at least as close
                    ' to another pole that has no rebar texts yet. If it is, the text stays in
                    ' bzTextList for that pole and this group's search stops.
                    If PoleDataGroupObj.tableLineGroupObj Is Nothing Then
                        Dim poltextgraphy As UnionBlock = CADCommTextClass.GetGraphyByText(textObj)
                        Dim textOriginPt As PointDouble = ComponentMath.GetOriginPtByMbr(poltextgraphy.DblMbr)
                        For m As Integer = 0 To PoleDataGroupList.Count - 1
                            If j = m Then Continue For
                            Dim poleDataGroupObj2 As PoleDataGroupClass = PoleDataGroupList(m)
                            If poleDataGroupObj2.tableLineGroupObj IsNot Nothing Then
                                Dim graphyList(1) As GraphicsBlock
                                graphyList(0) = CType(poleDataGroupObj2.tableLineGroupObj, UnionBlock).data(1)
                                graphyList(1) = CType(poleDataGroupObj2.tableLineGroupObj, UnionBlock).data(2)
                                Dim tableObj As GraphicsBlock = LayerObjectClass.ConstructGraphy(graphyList)
                                If textOriginPt.X > tableObj.DblMbr.XMax Then
                                    Continue For
                                ElseIf textOriginPt.X < tableObj.DblMbr.XMin Then
                                    Continue For
                                End If
                            End If
                            Dim tableGraphyList As New List(Of GraphicsBlock)
                            tableGraphyList.AddRange(From textObj1 In poleDataGroupObj2.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts Select textObj1.obj)
                            tableGraphyList.AddRange(From textObj1 In poleDataGroupObj2.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts Select textObj1.obj)
                            tableGraphyList.AddRange(From textObj1 In poleDataGroupObj2.ColumnDetailsData.ColumnDetailsPosText.LevelTexts Select textObj1.obj)
                            tableGraphyList.AddRange(From textObj1 In poleDataGroupObj2.ColumnDetailsData.ColumnDetailsPosText.SizeTexts Select textObj1.obj)
                            ' Other groups that already hold hooping, inner-bar, level or size
                            ' texts are not treated as competitors and are skipped. For the rest,
                            ' only their name texts and pole outline are compared.
                            If tableGraphyList.Count > 0 Then Continue For
                            tableGraphyList.AddRange((From textObj1 In poleDataGroupObj2.ColumnDetailsData.ColumnDetailsPosText.NameTexts Select textObj1.obj).ToList)
                            For Each graphyObj As GraphicsBlock In tableGraphyList
                                If graphyObj Is Nothing Then

                                Else
                                    Dim graphy As GraphicsBlock = CADCommTextClass.GetGraphyByText(CType(graphyObj, TextObjectBlock))
                                    spaceText = CADCommGraphyClass.GraphyToGraphyMinDistance(poltextgraphy, graphy)
                                    ' An equal distance also counts, so a tie goes to the other
                                    ' group. Exit For here leaves only the name loop; the pole
                                    ' check below still runs, but textFind stays False whatever it
                                    ' finds.
                                    If spaceText > dist Then
                                        Continue For
                                    Else
                                        textFind = False
                                        Exit For
                                    End If
                                End If
                            Next

                            Dim poleobj As GraphicsBlock = poleDataGroupObj2.PoleObj
                            spaceText = CADCommGraphyClass.GraphyToGraphyMinDistance(poleobj, poltextgraphy)
                            If spaceText > dist Then
                                Continue For
                            Else
                                textFind = False
                                Exit For
                            End If
                        Next
                    End If 'If PoleDataGroupObj.tableLineGroupObj Is Nothing Then
                    ' A claimed text leaves bzTextList, so no later pass or group can take it.
                    ' GetnameType decides which list receives it.
                    If textFind Then
                        bzTextList.RemoveAt(index)
                        Dim columnDetailTextObj As ColumnDetailsTextClass = PoleDataGroupObj.ColumnDetailsData.ColumnDetailsPosText
                        Dim textType As Integer = RebarCommClass.GetnameType(textObj.TextStr)
                        If textType = NameTypeEnum.截面尺寸 Then
                            columnDetailTextObj.SizeTexts.Add(RebarCommClass.AddGraphyTable(textObj))
                        ElseIf textType = NameTypeEnum.內部筋 Then
                            columnDetailTextObj.ZXSteelTexts.Add(RebarCommClass.AddGraphyTable(textObj))
                        ElseIf textType = NameTypeEnum.核筋 Then
                            columnDetailTextObj.HoopingTexts.Add(RebarCommClass.AddGraphyTable(textObj))
                        ElseIf textType = NameTypeEnum.標高 Then
                            columnDetailTextObj.LevelTexts.Add(RebarCommClass.AddGraphyTable(textObj))
                        Else
                            ' Texts of other types are not stored on the group and serve only as
                            ' anchors on the next pass.
                            PoltTextList.Add(textObj)
                        End If
                    End If
                Else 'If index <> -1 Then
                    ' No text is within range, so this group is finished.
                    textFind = False
                End If
            End While
        Next
    End Sub

    '通过框选指定范围查找标注文字
    Private Sub GetTextObjByDetailGraphy(bzTextList As List(Of TextObjectBlock), PoleDataGroupList As List(Of PoleDataGroupClass), graphicsGroupList As List(Of GraphicsGroupClass))

        ' Walks backwards because attached groups are removed with RemoveAt(i) inside the loop.
        ' Any group holding an inner-bar text is skipped and stays in graphicsGroupList.
        For i = graphicsGroupList.Count - 1 To 0 Step -1
            Dim graphicsGroup As GraphicsGroupClass = graphicsGroupList(i)
            Dim textobjs = From textobj In graphicsGroup.TextList Where RebarCommClass.GetnameType(textobj.TextStr) = NameTypeEnum.內部筋
            If textobjs IsNot Nothing AndAlso textobjs.Count > 0 Then
                Continue For
            End If
            ' A group goes to the first pole, in list order, that has a detail graphic
            ' intersecting the group's graphics. The intersected flag lets the break leave both
            ' the detail loop and the pole loop, so the removed group is not attached again.
            For Each poleDataGroupObj As PoleDataGroupClass In PoleDataGroupList
                Dim detailGraphyList As List(Of GraphyTableClass) = poleDataGroupObj.ColumnDetailsData.ColumnDetailsRebarGraphy.DetailGraphys
                Dim intersected As Boolean = False
                For Each detailGraphy As GraphyTableClass In detailGraphyList
                    If RebarCommClass.GroupGrphyIntersection(detailGraphy.obj, graphicsGroup.GraphyObjs) = False Then
                        Continue For
                    End If
                    Dim ColumnDetailsConcentTextObj As New ColumnDetailsConcentTextClass()
                    ColumnDetailsConcentTextObj.GraphyList = graphicsGroup.GraphyObjs
                    ColumnDetailsConcentTextObj.type = DataTypeEnum.DetailGraphyLine
                    ' Every text of the attached group is sorted by type into the
                    ' concentrated-text record. Texts of any other type are left out.
                    For k As Integer = graphicsGroup.TextList.Count - 1 To 0 Step -1
                        Dim tableTextObj As TextObjectBlock = graphicsGroup.TextList(k)
                        Dim textType As Integer = RebarCommClass.GetnameType(tableTextObj.TextStr)
                        If textType = NameTypeEnum.截面尺寸 Then
                            ColumnDetailsConcentTextObj.ColumnDetailsText.SizeTexts.Add(RebarCommClass.AddGraphyTable(tableTextObj))
                        ElseIf textType = NameTypeEnum.內部筋 Then
                            ColumnDetailsConcentTextObj.ColumnDetailsText.ZXSteelTexts.Add(RebarCommClass.AddGraphyTable(tableTextObj))
                        ElseIf textType = NameTypeEnum.核筋 Then
                            ColumnDetailsConcentTextObj.ColumnDetailsText.HoopingTexts.Add(RebarCommClass.AddGraphyTable(tableTextObj))
                        ElseIf textType = NameTypeEnum.標高 Then
                            ColumnDetailsConcentTextObj.ColumnDetailsText.LevelTexts.Add(RebarCommClass.AddGraphyTable(tableTextObj))
                        ElseIf textType = NameTypeEnum.桿名 Then
                            ColumnDetailsConcentTextObj.ColumnDetailsText.NameTexts.Add(RebarCommClass.AddGraphyTable(tableTextObj))
                        End If
                    Next
                    poleDataGroupObj.ColumnDetailsData.ColumnDetailsConcentTextList.Add(ColumnDetailsConcentTextObj)
                    graphicsGroupList.RemoveAt(i)
                    intersected = True
                    Exit For
                Next
                If intersected Then Exit For
            Next
        Next

        ' Texts of the groups no pole took, including the skipped inner-bar groups, join
        ' bzTextList for the later distance-based matching.
        For i = graphicsGroupList.Count - 1 To 0 Step -1
            Dim graphicsGroup As GraphicsGroupClass = graphicsGroupList(i)
            bzTextList.AddRange(graphicsGroup.TextList)
        Next

        ' Poles with a table are left out. For the others, each detail graphic is widened by 500,
        ' and hooping texts that overlap that area or whose insertion point lies inside it move
        ' from bzTextList to the pole's hooping texts.
        For Each poleDataGroupObj As PoleDataGroupClass In PoleDataGroupList
            Dim detailGraphyList As List(Of GraphyTableClass) = poleDataGroupObj.ColumnDetailsData.ColumnDetailsRebarGraphy.DetailGraphys
            If poleDataGroupObj.tableLineGroupObj IsNot Nothing Then
                Continue For
            End If
            For Each detailGraphy As GraphyTableClass In detailGraphyList
                Dim grconcent As GraphicsBlock = Nothing
                LayerObjectClass.GetExtenGraphy(detailGraphy.obj, 500, grconcent, False)
                ' Walks backwards so that RemoveAt(j) does not shift texts not yet visited. A text
                ' claimed for one detail graphic is gone before the next detail or pole is tested.
                For j = bzTextList.Count - 1 To 0 Step -1
                    Dim tableTextObj As TextObjectBlock = bzTextList(j)
                    Dim textType As Integer = RebarCommClass.GetnameType(tableTextObj.TextStr)
                    If Not textType = NameTypeEnum.核筋 Then
                        Continue For
                    End If
                    Dim graphy1 As UnionBlock = CADCommTextClass.GetGraphyByText(tableTextObj)
                    ' This test uses the text's insertion point (X, Y), not the MBR centre used
                    ' elsewhere.
                    Dim ot As PointDouble = New PointDouble(tableTextObj.X, tableTextObj.Y)
                    If CADCommGraphyClass.TowGrapsIsIntersect(grconcent, graphy1) = False AndAlso OverlayClass.IsPointInGraphy(grconcent, ot) = False Then

                    Else
                        Dim columnDetailTextObj As ColumnDetailsTextClass = poleDataGroupObj.ColumnDetailsData.ColumnDetailsPosText
                        If textType = 3 Then
                            columnDetailTextObj.HoopingTexts.Add(RebarCommClass.AddGraphyTable(tableTextObj))
                        End If
                        bzTextList.RemoveAt(j)
                    End If
                Next
            Next
        Next
    End Sub

    '通过节点详图红线获取详图编组
    Private Sub GetDetailGraphys(PoleDataGroupList As List(Of PoleDataGroupClass))
        ' Candidate detail drawings come from rebarGraphyList, through the overload and
        ' UnionDetailGraphy, as one member list per drawing. Each list is passed to OrderGraphys
        ' before matching.
        Dim Lines As List(Of List(Of PolyLineBlock)) = GetDetailGraphys(rebarGraphyList)

        Dim DetailtotalGraphys As List(Of List(Of GraphyTableClass)) = UnionDetailGraphy(Lines)
        ' With no drawings found, every pole keeps its DetailGraphys unchanged.
        If DetailtotalGraphys.Count = 0 Then Exit Sub

        For Each detailGraphyList As List(Of GraphyTableClass) In DetailtotalGraphys
            OrderGraphys(detailGraphyList)
        Next


        ' Ellipse poles are skipped. Each chosen drawing is removed from DetailtotalGraphys, so
        ' poles earlier in the list get first pick.
        For Each poleDataGroupObj As PoleDataGroupClass In PoleDataGroupList
            Dim poleobj As GraphicsBlock = poleDataGroupObj.PoleObj
            If TypeOf poleobj Is EllipseBlock Then
                Continue For
            End If
            ' ifindGraphy records candidate indexes already fully compared with this pole, so a
            ' candidate whose members failed to pair is not retried at larger radii. It is reset
            ' for each pole. The index shift caused by the later RemoveAt does no harm, because
            ' the radius loop exits straight after it.
            Dim ifindGraphy As New List(Of Integer)

            ' The search area grows from 2500 to 5000 in steps of 500, giving six radii, and the
            ' first radius that yields a match wins. Once every candidate has been compared, a
            ' larger radius cannot help.
            For z As Integer = 2500 To 5000 Step 500
                If ifindGraphy.Count = DetailtotalGraphys.Count Then Exit For
                Dim graphyextent As GraphicsBlock = Nothing
                If TypeOf poleobj Is UnionBlock Then
                    LayerObjectClass.GetExtenGraphy(poleobj, z, graphyextent, False)
                ElseIf TypeOf poleobj Is EllipseBlock Then
                    graphyextent = CADCommGraphyClass.GetUnionGraphyByMbr(CADCommGraphyClass.ExtenMBR(poleobj.DblMbr, z))
                End If
                Dim hoopingGraphys As List(Of GraphyTableClass) = poleDataGroupObj.ColumnDetailsData.ColumnDetailsRebarGraphy.HoopingGraphys

                Dim centDetailIndex As Integer = -1
                Dim centerDistance As Double = Double.MaxValue
                Dim dict As New Dictionary(Of Integer, Integer)
                ' A candidate must have as many members as the pole has hooping graphics, and at
                ' least one member that overlaps the search area or is centred inside it. A
                ' candidate failing either test is not marked, so it can be tried again at a
                ' larger radius. A pole with no hooping graphics never gets a drawing, because an
                ' empty candidate has no member near it.
                For m As Integer = DetailtotalGraphys.Count - 1 To 0 Step -1
                    If ifindGraphy.Contains(m) Then Continue For
                    Dim tabledetailGraphys As List(Of GraphyTableClass) = DetailtotalGraphys(m)
                    If tabledetailGraphys.Count <> hoopingGraphys.Count Then
                        Continue For
                    End If
                    Dim findCentBj As Boolean = False
                    For Each gd As GraphyTableClass In tabledetailGraphys
                        Dim centpt As PointDouble = ComponentMath.GetOriginPtByMbr(gd.obj.DblMbr)
                        If Not CADCommGraphyClass.TowGrapsIsIntersect(gd.obj, graphyextent) AndAlso Not OverlayClass.IsPointInGraphy(graphyextent, centpt) Then
                            Continue For
                        End If
                        findCentBj = True
                        Exit For
                    Next
                    If findCentBj = False Then Continue For

                    ' Members are split into unions of four or more parts and everything else, and
                    ' the hooping graphics are split the same way; the count of each kind must
                    ' agree. Example: two 4-part unions plus one line on each side passes, but two
                    ' unions against one union and two lines does not.
                    Dim detaiobjIndex As New List(Of GraphyTableClass)
                    Dim detaiobjcount As New List(Of GraphyTableClass)
                    For Each gd As GraphyTableClass In tabledetailGraphys
                        If TypeOf gd.obj Is UnionBlock Then
                            Dim unionobj As UnionBlock = CType(gd.obj, UnionBlock)
                            If unionobj.data.Count < 4 Then
                                detaiobjcount.Add(gd)
                                Continue For
                            End If

                            detaiobjIndex.Add(gd)
                        Else
                            detaiobjcount.Add(gd)
                        End If
                    Next

                    Dim hoopganyIndex As New List(Of GraphyTableClass)
                    Dim hoopganyCount As New List(Of GraphyTableClass)
                    For Each hoopGrapy As GraphyTableClass In hoopingGraphys
                        If TypeOf hoopGrapy.obj Is UnionBlock Then
                            Dim unionobj As UnionBlock = CType(hoopGrapy.obj, UnionBlock)
                            If unionobj.data.Count < 4 Then
                                hoopganyCount.Add(hoopGrapy)
                                Continue For
                            End If
                            hoopganyIndex.Add(hoopGrapy)
                        Else
                            hoopganyCount.Add(hoopGrapy)
                        End If
                    Next
                    If hoopganyIndex.Count <> detaiobjIndex.Count OrElse hoopganyCount.Count <> detaiobjcount.Count Then
                        Continue For
                    End If
                    Dim isSameBj As Boolean = False
                    Dim difDicts As New Dictionary(Of Integer, Integer)
                    ' Pairs each candidate member with an unpaired hooping graphic. difDicts maps
                    ' hooping index to member index, and its keys stop a hooping graphic from
                    ' being used twice. The first member left without a partner ends the pairing
                    ' and rejects the candidate.
                    For i As Integer = 0 To tabledetailGraphys.Count - 1
                        Dim tabledeatilobj As GraphyTableClass = tabledetailGraphys(i)
                        isSameBj = False
                        If TypeOf tabledeatilobj.obj Is UnionBlock AndAlso CType(tabledeatilobj.obj, UnionBlock).data.Count >= 4 Then
                            Dim dif As Double = Double.MaxValue
                            Dim targetIndex As Integer = -1
                            For j As Integer = 0 To hoopingGraphys.Count - 1
                                Dim tablegraghyobj As GraphyTableClass = hoopingGraphys(j)
                                If difDicts.ContainsKey(j) Then Continue For
                                If Not TypeOf tablegraghyobj.obj Is UnionBlock OrElse CType(tablegraghyobj.obj, UnionBlock).data.Count < 4 Then
                                    Continue For
                                End If

                                ' sum starts at 4 and is read after IsSameGraphy returns; among
                                ' the matching unions, the one with the smallest sum is paired.
                                Dim sum As Double = 4
                                Dim sameBj As Boolean = IsSameGraphy(CType(tablegraghyobj.obj, UnionBlock), CType(tabledeatilobj.obj, UnionBlock), sum)

                                If sameBj = False Then Continue For

                                If sum < dif Then
                                    dif = sum
                                    targetIndex = j
                                End If
                            Next
                            If targetIndex <> -1 Then
                                difDicts.Add(targetIndex, i)
                                isSameBj = True
                            End If
                        Else
                            ' Other members are matched by direction. The first unpaired non-union
                            ' hooping graphic that is parallel within a tolerance of 1 is taken,
                            ' because dif starts at Double.MaxValue and Exit For stops at the
                            ' first one that passes.
                            Dim lineobj1pt1 As PointDouble = Nothing, lineobj1pt2 As PointDouble = Nothing
                            tabledeatilobj.obj.GetBegEndPoint(lineobj1pt1, lineobj1pt2)
                            Dim angle As Double = ComponentMath.GetLineAngle(lineobj1pt1, lineobj1pt2)
                            Dim dif As Double = Double.MaxValue
                            Dim targetIndex As Integer = -1
                            For j As Integer = 0 To hoopingGraphys.Count - 1
                                Dim tablegraghyobj As GraphyTableClass = hoopingGraphys(j)
                                If difDicts.ContainsKey(j) Then Continue For
                                If TypeOf tablegraghyobj.obj Is UnionBlock AndAlso CType(tablegraghyobj.obj, UnionBlock).data.Count >= 4 Then
                                    Continue For
                                End If
                                Dim lineobj2pt1 As PointDouble = Nothing, lineobj2pt2 As PointDouble = Nothing
                                tablegraghyobj.obj.GetBegEndPoint(lineobj2pt1, lineobj2pt2)
                                Dim angle1 As Double = ComponentMath.GetLineAngle(lineobj2pt1, lineobj2pt2)
                                If Not CADComponentMath.IsParallelAngle(angle, angle1, 1) Then Continue For
                                Dim lineobj1len As Double = tablegraghyobj.obj.CalcLen
                                Dim lineobj2len As Double = tabledeatilobj.obj.CalcLen
                                Dim difLen As Double = Abs(lineobj1len - lineobj2len)
                                If difLen < dif Then
                                    dif = difLen
                                    targetIndex = j
                                    Exit For
                                End If
                            Next
                            If targetIndex <> -1 Then
                                difDicts.Add(targetIndex, i)
                                isSameBj = True
                            End If
                        End If
                        If isSameBj = False Then Exit For
                    Next
                    ' The candidate is marked as compared before the outcome is known, so a failed
                    ' pairing is never retried for this pole.
                    ifindGraphy.Add(m)
                    If Not isSameBj Then Continue For
                    ' Among fully paired candidates, the winner is the one whose nearest member
                    ' lies closest to any hooping graphic. Its pairing is kept in dict.
                    Dim distance As Double = Double.MaxValue
                    For Each hooping As GraphyTableClass In hoopingGraphys
                        For Each detail As GraphyTableClass In tabledetailGraphys
                            Dim temp As Double = CADCommGraphyClass.GraphyToGraphyMinDistance(hooping.obj, detail.obj)
                            If distance > temp Then
                                distance = temp
                            End If
                        Next
                    Next
                    If distance < centerDistance Then
                        centerDistance = distance
                        centDetailIndex = m
                        dict = difDicts
                    End If
                Next
                If centDetailIndex <> -1 Then
                    ' Each paired detail member takes the orderId of its hooping partner. The
                    ' drawing then becomes the pole's detail set and leaves the pool, so no other
                    ' pole can take it.
                    Dim tempdetailGraphys As List(Of GraphyTableClass) = DetailtotalGraphys(centDetailIndex)
                    For Each d In dict.Keys
                        Dim hp As GraphyTableClass = hoopingGraphys(d)
                        Dim det As GraphyTableClass = tempdetailGraphys(dict(d))
                        det.orderId = hp.orderId
                    Next
                    poleDataGroupObj.ColumnDetailsData.ColumnDetailsRebarGraphy.DetailGraphys = tempdetailGraphys
                    DetailtotalGraphys.RemoveAt(centDetailIndex)
                    Exit For
                End If

            Next
        Next
    End Sub

End Class
