' Builds a list of pole records by pairing closed outlines from a CAD drawing with a name text and
' a width and height. Init must run first; ComPole then drives everything in order. GetBzSizeList
' splits the texts into names and sizes, and leader lines and texts are grouped. GetPoleData
' matches the groups to outlines in three passes, each looser than the last, and GetPoleName
' places leftover texts by containment and nearness. GetBzSize then fills sizes from the name text
' or from the annotation lines and size texts around each side. UnionGraphyClass holds shared
' state and is re-initialised several times: its graphyQuadTree holds the outlines not yet
' claimed, and each match deletes an outline so it is claimed once, while bzSizeList shrinks as
' size texts are used.
Imports System.Text.RegularExpressions
Imports CadLib

Public Class PoleChangeClass
    ''' <summary>
    ''' Matches a bare size of digits, a lowercase x and digits, such as 500x600; GetBzSize uses it
    ''' to find a size inside a name text.
    ''' </summary>
    Private regexSize1 As New Regex("\d+x\d+") '匹配箱柱纯尺寸
    ''' <summary>
    ''' Accepts digits, any one character from the bracket class, then digits; GetBzSizeList uses it
    ''' to pick size texts, and GetBzSize uses it to narrow a regexSize1 match.
    ''' </summary>
    Private regexSize2 As New Regex("\d+[×|+|-|*|x]\d+") '匹配箱柱尺寸
    ''' <summary>
    ''' Public so callers can read it after ComPole, which replaces it with the texts left
    ''' unassigned as names.
    ''' </summary>
    Public bzTextList As New List(Of TextObjectBlock) '标注文字列表
    Private bzLineList As New List(Of GraphicsBlock) '标注折线列表
    Private GraphyObjList As New List(Of GraphicsBlock) '图元列表 连续框线
    ''' <summary>
    ''' Filled by GetBzSizeList and used up by GetBzSize, which removes each entry once it is
    ''' summed, so a size text counts toward at most one side.
    ''' </summary>
    Private bzSizeList As New List(Of TextObjectBlock) '标注柱尺寸列表
    Private NameKyes As New List(Of String)  '名称关键字
    Private isRecognitionNoName As Boolean '是否识别无名柱
    Private defaultName As String     '默认柱名称  SZ

    ''' <summary>
    ''' Must run before ComPole. It stores the caller's list references, so the removals
    ''' GetBzSizeList makes from bzTextList also show in the caller's list.
    ''' </summary>
    Public Sub Init(bzTextList As List(Of TextObjectBlock), bzLineList As List(Of GraphicsBlock), GraphyObjList As List(Of GraphicsBlock), NameKyes As List(Of String), Optional isRecognitionNoName As Boolean = False, Optional defaultName As String = "")
        Me.bzTextList = bzTextList
        Me.bzLineList = bzLineList
        Me.GraphyObjList = GraphyObjList
        Me.NameKyes = NameKyes
        Me.isRecognitionNoName = isRecognitionNoName
        Me.defaultName = defaultName
    End Sub

    ''' <summary>
    ''' Rebuilds polesDataList from scratch. When point is not a default PointDouble, only the
    ''' closed outline containing it is used; otherwise every closed outline from GraphyObjList is
    ''' used. Returns with an empty list when no outline qualifies.
    ''' </summary>
    Public Sub ComPole(point As PointDouble, ByRef polesDataList As List(Of pole))
        ' Must come first: it takes size texts and texts without a name keyword out of bzTextList
        ' before UnionGraphyClass sees the list.
        GetBzSizeList(bzTextList)
        polesDataList.Clear()
        Dim closeGraphys As New List(Of GraphicsBlock)
        closeGraphys = CADCommGraphyClass.GetCloseGraphy(GraphyObjList, True)
        If Not point.Equals(New PointDouble()) Then
            Dim foundGraphy As GraphicsBlock = Nothing
            ' Because the search runs from the end, the last outline in the list that contains the
            ' point wins when outlines nest or overlap.
            For index As Integer = closeGraphys.Count - 1 To 0 Step -1
                Dim graphy As GraphicsBlock = closeGraphys(index)
                If Not GraphicsMathLib.OverlayClass.IsPointInGraphy(graphy, point) Then Continue For
                foundGraphy = graphy
                Exit For
            Next
            closeGraphys.Clear()
            If foundGraphy IsNot Nothing Then closeGraphys.Add(foundGraphy)
        End If
        If closeGraphys.Count = 0 Then Return
        ' This first Init loads the name texts and leader lines into UnionGraphyClass so they can
        ' be grouped.
        UnionGraphyClass.Init(bzTextList, bzLineList)
        UnionGraphyClass.DeleteLineByOver()
        UnionGraphyClass.DeleteTextBySamePoint()
        Dim groupList As List(Of UnionGraphyClass.GraphicsGroupClass) = GroupConcentrateData()
        Dim allTexts As List(Of TextObjectBlock) = UnionGraphyClass.GetAllTexts()
        Dim sizeTexts As New List(Of TextObjectBlock)
        ' Size texts at the same point are reduced to one first; those passing the Contains test
        ' then move to sizeTexts, and the rest stay in bzSizeList for GetBzSize.
        CADCommTextClass.DeleteTextBySamePoint(bzSizeList)
        ' Iterating backward means RemoveAt never shifts an entry that has not been visited yet.
        For index As Integer = bzSizeList.Count - 1 To 0 Step -1
            Dim sizeText As TextObjectBlock = bzSizeList(index)
            If Not sizeText.TextStr.Replace("", "").Replace("", "").Replace("", "").Contains("") Then Continue For
            sizeTexts.Add(sizeText)
            bzSizeList.RemoveAt(index)
        Next
        ' Reloads UnionGraphyClass with only the size texts, so GetUnionTexts finds sizes along
        ' each group's leader.
        UnionGraphyClass.Init(sizeTexts, Nothing)
        GetUnionTexts(groupList)
        ' Reloads again with the closed outlines; from here on, graphyQuadTree holds the outlines
        ' not yet claimed by a pole.
        UnionGraphyClass.Init(Nothing, closeGraphys)
        UnionGraphyClass.DeleteLineByOver()
        ' Three passes: first with isSameAngle, isVertical and onlyOne set and continueValue 0,
        ' then with isSameAngle cleared and continueValue 50, then with every flag cleared. Each
        ' match removes its group and outline, so a later pass only sees what the earlier ones
        ' left.
        polesDataList = GetPoleData(groupList, True, True, True, 0)
        polesDataList.AddRange(GetPoleData(groupList, False, True, True, 50))
        polesDataList.AddRange(GetPoleData(groupList, False, False, False, 50))
        ' Groups still unmatched offer their first text to the nearness pass; groups with an empty
        ' text list are skipped.
        For Each group As UnionGraphyClass.GraphicsGroupClass In groupList
            If group.TextList.Count = 0 Then
            Else
                allTexts.Add(group.TextList(0))
            End If
        Next
        GetPoleName(polesDataList, allTexts)
        ' The public field now refers to the texts GetPoleName left unassigned.
        bzTextList = allTexts
        ' Outlines that no pass claimed still become poles, with no name text;
        ' AddPoleNameByDefaultName may name them later.
        Dim allGraphics As List(Of GraphicsBlock) = UnionGraphyClass.GetAllGraphics()
        For Each graphy As GraphicsBlock In allGraphics
            Dim newPole As New pole
            newPole.graphyObj = graphy
            polesDataList.Add(newPole)
        Next
        GetBzSize(polesDataList)
        If isRecognitionNoName Then AddPoleNameByDefaultName(polesDataList)
    End Sub

    ''' <summary>
    ''' Gives each pole lacking a name text one built from defaultName and its size. An ellipse uses
    ''' its diameter: a radius of 249.6 rounds to 250 and gives 500, and since Math.Round takes
    ''' midpoints to even, 250.5 also gives 250. For a UnionBlock of the matching GetJMType, width
    ''' and height come from widh and height when non-zero, otherwise from the lengths of members 2
    ''' and 1, rounded by CInt.
    ''' </summary>
    Private Sub AddPoleNameByDefaultName(polesDataList As List(Of pole))
        For Each poleData As pole In polesDataList
            If poleData.zBzStr IsNot Nothing Then
            Else
                ' The block is created before the shape test, so a pole that is neither an ellipse
                ' nor a matching UnionBlock still gets a name text whose TextStr is not set here.
                poleData.zBzStr = New TextObjectBlock
                Dim graphy As GraphicsBlock = poleData.graphyObj
                If TypeOf graphy Is EllipseBlock Then
                    poleData.zBzStr.TextStr = defaultName & "" & (Math.Round(GraphicsMathLib.ComponentMath.GetRadiusByMbr(graphy.DblMbr)) * 2).ToString() & ""
                ElseIf TypeOf graphy Is UnionBlock Then
                    If GraphicsMathLib.SameGraphyClass.GetJMType(graphy) = "" Then
                        ' Member 2 gives the width and member 1 the height, so data must hold at
                        ' least three members here.
                        Dim width As Double = If(poleData.widh <> 0, poleData.widh, CInt(CType(CType(graphy, UnionBlock).data(2), GraphicsBlock).CalcLen()))
                        Dim height As Double = If(poleData.height <> 0, poleData.height, CInt(CType(CType(graphy, UnionBlock).data(1), GraphicsBlock).CalcLen()))
                        poleData.zBzStr.TextStr = defaultName & "" & width.ToString() & "" & height.ToString() & ""
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Assigns leftover texts in two stages. In the first, a text whose box overlaps an unclaimed
    ''' outline that TextFindGraphyByIsVisible accepts claims that outline as a new pole. In the
    ''' second, each remaining text looks for an existing pole it is nearer to than that pole's
    ''' current name. If one exists, the text takes over the pole and the displaced name joins the
    ''' end of nonUseTexts for another try; if not, a search up to 2000 away may find it an
    ''' unclaimed outline.
    ''' </summary>
    Private Sub GetPoleName(polesDataList As List(Of pole), nonUseTexts As List(Of TextObjectBlock))
        Dim index As Integer = 0
        ' index only advances when the current text stays; after RemoveAt, the next text slides
        ' into the same index.
        Do Until index > nonUseTexts.Count - 1
            Dim text As TextObjectBlock = nonUseTexts(index)
            Dim idList As List(Of Integer) = UnionGraphyClass.graphyQuadTree.GetIdListByMBR(text.DblMbr)
            If idList Is Nothing OrElse idList.Count = 0 Then
                index += 1
            Else
                Dim graphyId As Integer = UnionGraphyClass.TextFindGraphyByIsVisible(text)
                If graphyId <> -1 Then
                    Dim graphy As GraphicsBlock = UnionGraphyClass.graphyQuadTree.GetGraphyById(graphyId)
                    ' Deleting the outline from the quadtree stops any later text or pass from
                    ' claiming it again.
                    UnionGraphyClass.graphyQuadTree.DeleteObj(graphyId)
                    nonUseTexts.RemoveAt(index)
                    Dim newPole As New pole
                    newPole.graphyObj = graphy
                    newPole.zBzStr = text
                    polesDataList.Add(newPole)
                Else
                    index += 1
                End If
            End If
        Loop
        index = 0
        Do Until index > nonUseTexts.Count - 1
            Dim nameText As TextObjectBlock = nonUseTexts(index)
            Dim textGraphy As GraphicsBlock = CADCommTextClass.GetGraphyByText(nameText)
            Dim minDistance As Double = Double.MaxValue
            Dim nearIndex As Integer = -1
            For poleIndex As Integer = 0 To polesDataList.Count - 1
                Dim poleData As pole = polesDataList(poleIndex)
                ' Poles whose minLen is Double.MaxValue are never taken over in this stage.
                If poleData.minLen = Double.MaxValue Then Continue For
                Dim distance As Double = CADCommGraphyClass.GraphyToGraphyMinDistance(textGraphy, poleData.graphyObj)
                ' The text must beat the pole's recorded distance and also every earlier
                ' candidate. Example: pole A has minLen 300 and lies 200 away, and pole B has
                ' minLen 150 and lies 120 away; both qualify, and B wins with 120.
                If distance < poleData.minLen AndAlso distance < minDistance Then
                    minDistance = distance
                    nearIndex = poleIndex
                End If
            Next
            If nearIndex <> -1 Then
                Dim oldPole As pole = polesDataList(nearIndex)
                ' A new pole replaces the old entry, and its minLen records the winning distance,
                ' so any later text must come closer still.
                Dim changedPole As New pole
                changedPole.graphyObj = oldPole.graphyObj
                changedPole.zBzStr = nameText
                changedPole.minLen = minDistance
                nonUseTexts.RemoveAt(index)
                polesDataList.RemoveAt(nearIndex)
                ' The displaced name is put back at the end of the list so it can seek another
                ' pole within this same loop.
                nonUseTexts.Add(oldPole.zBzStr)
                polesDataList.Add(changedPole)
            Else
                minDistance = Double.MaxValue
                ' Fallback for a text no pole accepts: it searches unclaimed outlines up to 2000
                ' away; minDistance is reset first and afterwards stored as the new pole's minLen.
                Dim foundId As Integer = UnionGraphyClass.GetGraphyIdByTextFind(nameText, 2000, False, minDistance, 0)
                If foundId <> -1 Then
                    Dim foundGraphy As GraphicsBlock = UnionGraphyClass.graphyQuadTree.GetGraphyById(foundId)
                    UnionGraphyClass.graphyQuadTree.DeleteObj(foundId)
                    nonUseTexts.RemoveAt(index)
                    Dim foundPole As New pole
                    foundPole.graphyObj = foundGraphy
                    foundPole.zBzStr = nameText
                    foundPole.minLen = minDistance
                    polesDataList.Add(foundPole)
                Else
                    index += 1
                End If
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Splits the texts into names and sizes. A text whose processed string comes out null or empty
    ''' goes to bzSizeList. Otherwise, a text containing any NameKyes entry stays in bzTextList
    ''' whole: with key KZ, KZ1 400x500 stays, and GetBzSize later pulls the size out of it. Any
    ''' other text is removed, and if regexSize2 matches it, it is cut down to the match and kept as
    ''' a size.
    ''' </summary>
    Private Sub GetBzSizeList(ByRef bzTextList As List(Of TextObjectBlock))
        For index As Integer = bzTextList.Count - 1 To 0 Step -1
            Dim text As TextObjectBlock = bzTextList(index)
            Dim replacedStr As String
            Dim textCopy As TextObjectBlock = text
            RegexFM.Replaced(textCopy)
            replacedStr = Regex.Replace(text.TextStr, "", "")
            If String.IsNullOrEmpty(replacedStr) Then
                bzSizeList.Add(text)
                bzTextList.RemoveAt(index)
            Else
                Dim isName As Boolean = False
                For keyIndex As Integer = 0 To NameKyes.Count - 1
                    If Not text.TextStr.Contains(NameKyes(keyIndex)) Then Continue For
                    isName = True
                    Exit For
                Next
                If isName Then Continue For
                If Not isName AndAlso regexSize2.IsMatch(text.TextStr) Then
                    ' The trimmed string is what later stages parse as a size.
                    text.TextStr = regexSize2.Match(text.TextStr).Value
                    bzSizeList.Add(text)
                End If
                ' Reached for every text that is not a name, so a text that is neither a name nor
                ' a size leaves bzTextList and is dropped.
                bzTextList.RemoveAt(index)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Matches each group to an outline through its leader lines using BzLineFindGraphy with the
    ''' given flags. A match yields a pole holding the leader lines, the outline and TextList(0) as
    ''' its name. TextList(1), when present, is lowercased and split on x, and is used only if
    ''' exactly two parts result: 400X500 gives widh 400 and height 500, while 400x500x600 is
    ''' ignored. Matched groups are removed, so later passes skip them.
    ''' </summary>
    Private Function GetPoleData(nameGroupList As List(Of UnionGraphyClass.GraphicsGroupClass), isSameAngle As Boolean, isVertical As Boolean, onlyOne As Boolean, Optional continueValue As Integer = 0) As List(Of pole)
        Dim poleList As New List(Of pole)
        For index As Integer = nameGroupList.Count - 1 To 0 Step -1
            Dim group As UnionGraphyClass.GraphicsGroupClass = nameGroupList(index)
            ' Every group reaching here needs at least one text, since TextList(0) is read without
            ' a check.
            Dim graphyId As Integer = UnionGraphyClass.BzLineFindGraphy(group.GraphyObjs, group.TextList(0), isSameAngle, isVertical, onlyOne, continueValue)
            If graphyId <> -1 Then
                Dim graphy As GraphicsBlock = UnionGraphyClass.graphyQuadTree.GetGraphyById(graphyId)
                UnionGraphyClass.graphyQuadTree.DeleteObj(graphyId)
                Dim newPole As New pole
                newPole.lineList = group.GraphyObjs
                newPole.graphyObj = graphy
                newPole.zBzStr = group.TextList(0)
                If group.TextList.Count > 1 Then
                    Dim sizeStr As String = group.TextList(1).TextStr
                    sizeStr = sizeStr.Replace("", "").Replace("", "")
                    Dim sizes As String() = sizeStr.ToLower().Split("x"c)
                    If sizes.Length = 2 Then
                        newPole.widh = CDbl(sizes(0))
                        newPole.height = CDbl(sizes(1))
                    End If
                End If
                poleList.Add(newPole)
                nameGroupList.RemoveAt(index)
            End If
        Next
        Return poleList
    End Function

    ''' <summary>
    ''' Runs UnionTextAndGraphy five times with the same reach of 500 and different flag sets,
    ''' joining the results in call order; each call works on whatever UnionGraphyClass was last
    ''' loaded with, here the name texts and leader lines.
    ''' </summary>
    Private Function GroupConcentrateData() As List(Of UnionGraphyClass.GraphicsGroupClass)
        Dim groupList As List(Of UnionGraphyClass.GraphicsGroupClass) = UnionGraphyClass.UnionTextAndGraphy(500, False, True, True, True, False, True)
        groupList.AddRange(UnionGraphyClass.UnionTextAndGraphy(500, False, False, False, True, False, True))
        groupList.AddRange(UnionGraphyClass.UnionTextAndGraphy(500, True, True, True, True, False, True))
        groupList.AddRange(UnionGraphyClass.UnionTextAndGraphy(500, True, False, False, True, False, True))
        groupList.AddRange(UnionGraphyClass.UnionTextAndGraphy(500, False, False, False, True, True, True))
        Return groupList
    End Function

    ''' <summary>
    ''' For each group, finds texts lying along its first leader line within 350 of the leading
    ''' text, using the size texts UnionGraphyClass now holds. For a group marked ConstructLine, it
    ''' searches a built line instead, made from two points 1200 away from the leader's higher end
    ''' at angles 270 and 90, so that end sits at its middle. The leading text leaves TextList and
    ''' the found texts are appended to it.
    ''' </summary>
    Private Sub GetUnionTexts(graphicsGroupList As List(Of UnionGraphyClass.GraphicsGroupClass))
        Dim beginPt As PointDouble = Nothing
        Dim endPt As PointDouble = Nothing
        For Each group As UnionGraphyClass.GraphicsGroupClass In graphicsGroupList
            Dim graphy As GraphicsBlock = group.GraphyObjs(0)
            Dim findLen As Integer = 350
            If group.ConstructLine Then
                graphy.GetBegEndPoint(beginPt, endPt)
                Dim topPt As PointDouble = endPt
                ' The higher end is chosen by Y; on a tie, endPt is kept.
                If beginPt.Y > endPt.Y Then topPt = beginPt
                beginPt = GraphicsMathLib.ComponentMath.GetExtendPt(topPt, 270, 1200)
                endPt = GraphicsMathLib.ComponentMath.GetExtendPt(topPt, 90, 1200)
                graphy = GraphicsMathLib.LayerObjectClass.ConstructGraphy(beginPt, endPt)
            End If
            Dim firstText As TextObjectBlock = group.TextList(0)
            group.TextList.RemoveAt(0)
            Dim foundTexts As New List(Of TextObjectBlock)
            ' A group without ConstructLine must have a PolyLineBlock as its first object for this
            ' cast.
            foundTexts = UnionGraphyClass.TextAndLineFindTexts(firstText, CType(graphy, PolyLineBlock), findLen)
            group.TextList.AddRange(foundTexts)
        Next
    End Sub

    ''' <summary>
    ''' Fills widh and height in two ways. First, a name text holding a regexSize1 size has it cut
    ''' out and parsed: KZ1 500x600 leaves KZ1 with its trailing space, widh 500 and height 600.
    ''' Second, for poles still unsized whose outline is a UnionBlock accepted by IsJX, each
    ''' straight side gathers nearby annotation lines and sums the size texts between them.
    ''' </summary>
    Private Sub GetBzSize(ByRef polesDataList As List(Of pole))
        Dim lineQuadTree As GraphicsMathLib.QuadTreeClass
        Dim bzStr As String
        Dim sizeStr As String
        Dim sizes As String()
        For Each poleData As pole In polesDataList
            If poleData.zBzStr Is Nothing Then
            Else
                bzStr = poleData.zBzStr.TextStr
                If Not regexSize1.IsMatch(bzStr) Then Continue For
                sizeStr = regexSize1.Match(bzStr).Value
                poleData.zBzStr.TextStr = regexSize1.Replace(bzStr, "")
                sizeStr = regexSize2.Match(sizeStr).Value
                sizeStr = sizeStr.Replace("", "").Replace("", "").Replace("", "")
                sizes = sizeStr.Split("x"c)
                If sizes.Length <> 2 Then Continue For
                poleData.widh = CInt(sizes(0))
                poleData.height = CInt(sizes(1))
            End If
        Next
        ' With no size texts left, the line-based stage has nothing to sum, so it is skipped.
        If bzSizeList Is Nothing OrElse bzSizeList.Count = 0 Then Return
        ' Annotation lines go into their own quadtree so each side can look up nearby lines by
        ' bounding box.
        lineQuadTree = New GraphicsMathLib.QuadTreeClass
        For Each bzLine As GraphicsBlock In bzLineList
            lineQuadTree.InsertObj(bzLine)
        Next
        Dim beginPt As PointDouble = Nothing
        Dim endPt As PointDouble = Nothing
        For poleIndex As Integer = 0 To polesDataList.Count - 1
            Dim poleGraphy As GraphicsBlock = Nothing
            If TypeOf polesDataList(poleIndex) Is pole Then
                Dim checkPole As pole = polesDataList(poleIndex)
                ' Poles already sized from their name or group are not measured again.
                If checkPole.widh <> 0 OrElse checkPole.height <> 0 Then Continue For
                poleGraphy = checkPole.graphyObj
            End If
            If Not TypeOf poleGraphy Is UnionBlock OrElse Not GraphicsMathLib.SameGraphyClass.IsJX(poleGraphy) Then Continue For
            Dim originPt As PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(poleGraphy.DblMbr)
            For Each sideObj As GraphicsBlock In CType(poleGraphy, UnionBlock).data
                If Not TypeOf sideObj Is PolyLineBlock Then
                Else
                    Dim lineDict As New Dictionary(Of Integer, GraphicsBlock)
                    Dim areaObj As GraphicsBlock = CADCommGraphyClass.GetAreaObj(sideObj, 500)
                    sideObj.GetBegEndPoint(beginPt, endPt)
                    Dim sideAngle As Double = GraphicsMathLib.ComponentMath.GetLineAngle(beginPt, endPt)
                    Dim idList As List(Of Integer) = lineQuadTree.GetIdListByMBR(areaObj.DblMbr)
                    If idList Is Nothing OrElse idList.Count = 0 Then Continue For
                    ' Duplicates are removed because GetLineGraphy stores ids in a dictionary,
                    ' which rejects a repeated key.
                    idList = idList.Distinct().ToList()
                    lineDict = CType(GetLineGraphy(lineQuadTree, areaObj, beginPt, endPt, idList), Dictionary(Of Integer, GraphicsBlock))
                    Dim sortLines As List(Of GraphicsBlock) = lineDict.Values.ToList()
                    OrderClass.ParallelLineSort(sortLines)
                    Dim isFull As Boolean = True
                    If lineDict.Count < 2 Then
                        isFull = False
                    Else
                        Dim lineDistance As Double = CADCommGraphyClass.GraphyToGraphyMinDistance(sortLines.First(), sortLines.Last())
                        If Math.Abs(sideObj.CalcLen() - lineDistance) > 100 Then isFull = False
                    End If
                    If Not isFull Then
                        ' Retries with the side extended 50 past each end to catch lines just
                        ' beyond its corners; beginPt is moved first and then used to extend
                        ' endPt.
                        beginPt = GraphicsMathLib.ComponentMath.GetExtendPt(endPt, beginPt, 50)
                        endPt = GraphicsMathLib.ComponentMath.GetExtendPt(beginPt, endPt, 50)
                        lineDict = CType(GetLineGraphy(lineQuadTree, areaObj, beginPt, endPt, idList), Dictionary(Of Integer, GraphicsBlock))
                        sortLines = lineDict.Values.ToList()
                        OrderClass.ParallelLineSort(sortLines)
                    End If
                    If lineDict.Count < 2 Then Continue For
                    Dim sizeArea As New UnionBlock
                    ' Region between the outermost lines; other lines in it are added when they
                    ' are not arcs, IsCh accepts them against the side angle and they overlap the
                    ' region.
                    sizeArea = CType(CADCommGraphyClass.GetAreaObj(sortLines.First(), sortLines.Last()), UnionBlock)
                    idList = lineQuadTree.GetIdListByMBR(sizeArea.DblMbr)
                    If idList IsNot Nothing AndAlso idList.Count > 0 Then
                        idList = idList.Distinct().ToList()
                        For Each lineId As Integer In idList
                            If lineDict.ContainsKey(lineId) Then
                            Else
                                Dim lineObj As GraphicsBlock = lineQuadTree.GetGraphyById(lineId)
                                If TypeOf lineObj Is ArcBlock Then Continue For
                                Dim lineAngle As Double = CADCommGraphyClass.GetLineAngle(lineObj)
                                If Not GraphicsMathLib.ComponentMath.IsCh(sideAngle, lineAngle) Then Continue For
                                Dim lineMbr As MBRDoubleVar = CADCommGraphyClass.GetGraphyMBR(lineObj)
                                If Not CADCommGraphyClass.IsObjsOver(CType(sizeArea, GraphicsBlock), lineObj) Then Continue For
                                lineDict.Add(lineId, lineObj)
                            End If
                        Next
                    End If
                    ' Drops every line that has no partner passing LineProjetAndParallHalf with
                    ' tolerance 2.
                    For checkIndex As Integer = lineDict.Count - 1 To 0 Step -1
                        Dim checkLine As GraphicsBlock = lineDict.ElementAt(checkIndex).Value
                        Dim hasParallel As Boolean = False
                        For otherIndex As Integer = lineDict.Count - 1 To 0 Step -1
                            If otherIndex = checkIndex Then Continue For
                            Dim otherLine As GraphicsBlock = lineDict.ElementAt(otherIndex).Value
                            If Not CADComponentMath.LineProjetAndParallHalf(CType(checkLine, PolyLineBlock), CType(otherLine, PolyLineBlock), 2) Then Continue For
                            hasParallel = True
                            Exit For
                        Next
                        If Not hasParallel Then lineDict.Remove(lineDict.ElementAt(checkIndex).Key)
                    Next
                    If lineDict.Count < 2 Then Continue For
                    Dim sizeLines As New List(Of GraphicsBlock)
                    sizeLines.AddRange(lineDict.Values.ToList())
                    CADCommGraphyClass.DeleteOverLine(sizeLines)
                    OrderClass.ParallelLineSort(sizeLines)
                    Dim areaList As New List(Of GraphicsBlock)
                    For lineIndex As Integer = 0 To sizeLines.Count - 2
                        Dim twoLines(1) As PolyLineBlock
                        twoLines(0) = CType(sizeLines(lineIndex), PolyLineBlock)
                        twoLines(1) = CType(sizeLines(lineIndex + 1), PolyLineBlock)
                        Dim lineDist As Double = GraphicsMathLib.ComponentMath.GetTwoObjDist(CType(twoLines(0), GraphicsBlock), CType(twoLines(1), GraphicsBlock))
                        Dim centerLine As GraphicsBlock = CADCommGraphyClass.GetCenterLine(CType(twoLines(0), GraphicsBlock), CType(twoLines(1), GraphicsBlock))
                        If centerLine Is Nothing Then Continue For
                        Dim lineArea As GraphicsBlock = CADCommGraphyClass.GetAreaObj(centerLine, CInt(lineDist / 2))
                        areaList.Add(lineArea)
                    Next
                    ' unionArea gathers the members of all bands, so empty bands can search around
                    ' the whole dimension.
                    Dim unionArea As New UnionBlock
                    For areaIndex As Integer = areaList.Count - 1 To 0 Step -1
                        Dim areaUnion As GraphicsBlock = areaList(areaIndex)
                        For Each areaItem As GraphicsBlock In CType(areaUnion, UnionBlock).data
                            unionArea.data.Add(areaItem)
                        Next
                    Next
                    Dim sizeTotal As Double = 0
                    ' Size texts within 1 degree of the side's angle whose insertion point lies in
                    ' a band are summed and used up, and a band that received any text is done;
                    ' several texts in one band are all added.
                    For areaIndex As Integer = areaList.Count - 1 To 0 Step -1
                        Dim sizeAreaObj As GraphicsBlock = areaList(areaIndex)
                        Dim isFound As Boolean = False
                        For sizeIndex As Integer = bzSizeList.Count - 1 To 0 Step -1
                            Dim sizeText As TextObjectBlock = bzSizeList(sizeIndex)
                            If Not CADComponentMath.IsSameAngle(sideAngle, sizeText.Angle, 1) Then Continue For
                            Dim textPt As New PointDouble(sizeText.X, sizeText.Y)
                            If Not GraphicsMathLib.OverlayClass.IsPointInGraphy(sizeAreaObj, textPt) Then Continue For
                            sizeTotal += CDbl(sizeText.TextStr)
                            bzSizeList.RemoveAt(sizeIndex)
                            isFound = True
                        Next
                        If isFound Then areaList.RemoveAt(areaIndex)
                    Next
                    ' Each band still empty takes at most one text: the one whose left point lies
                    ' nearest the combined bands, among texts at the side's angle that overlap the
                    ' combined bands grown by 500.
                    If areaList.Count > 0 Then
                        For areaIndex As Integer = areaList.Count - 1 To 0 Step -1
                            Dim restArea As GraphicsBlock = areaList(areaIndex)
                            Dim extendArea As GraphicsBlock = Nothing
                            GraphicsMathLib.LayerObjectClass.GetExtenGraphy(CADCommGraphyClass.GetUnionBlockByMbr(unionArea), 500, extendArea, False)
                            Dim minLen As Double = Double.MaxValue
                            Dim nearIndex As Integer = -1
                            For sizeIndex As Integer = bzSizeList.Count - 1 To 0 Step -1
                                Dim sizeText As TextObjectBlock = bzSizeList(sizeIndex)
                                Dim textGraphy As GraphicsBlock = CADCommTextClass.GetGraphyByText(sizeText)
                                If Not CADComponentMath.IsSameAngle(sideAngle, sizeText.Angle, 1) Then Continue For
                                If Not CADCommGraphyClass.IsObjsOver(extendArea, textGraphy) Then Continue For
                                Dim ptLen As Double = CADComponentMath.GetPtToObjMinLen(CADCommTextClass.GetTextLeftPt(sizeText), unionArea)
                                If ptLen < minLen Then
                                    minLen = ptLen
                                    nearIndex = sizeIndex
                                End If
                            Next
                            If nearIndex <> -1 Then
                                Dim nearText As TextObjectBlock = bzSizeList(nearIndex)
                                sizeTotal += CDbl(nearText.TextStr)
                                bzSizeList.RemoveAt(nearIndex)
                                areaList.RemoveAt(areaIndex)
                            End If
                        Next
                    End If
                    ' The side's angle picks the dimension: about 90 updates height, about 180
                    ' updates width, and any other angle tries width, then height. The sum is kept
                    ' only when it is closer to the side length than the stored value. Example:
                    ' side 600, height 0 and sum 300+300 differ by 0 against 600, so height
                    ' becomes 600; a later side summing 580 gives 20 against 0, so height stays
                    ' 600.
                    If CADComponentMath.IsSameAngle(sideAngle, 90, 1) Then
                        If TypeOf polesDataList(poleIndex) Is pole Then
                            If Math.Abs(sideObj.CalcLen() - sizeTotal) < Math.Abs(polesDataList(poleIndex).height - sideObj.CalcLen()) Then polesDataList(poleIndex).height = sizeTotal
                        End If
                    ElseIf CADComponentMath.IsSameAngle(sideAngle, 180, 1) Then
                        If Math.Abs(sideObj.CalcLen() - sizeTotal) < Math.Abs(polesDataList(poleIndex).widh - sideObj.CalcLen()) Then polesDataList(poleIndex).widh = sizeTotal
                    Else
                        If Math.Abs(sideObj.CalcLen() - sizeTotal) < Math.Abs(polesDataList(poleIndex).widh - sideObj.CalcLen()) Then
                            polesDataList(poleIndex).widh = sizeTotal
                        ElseIf Math.Abs(sideObj.CalcLen() - sizeTotal) < Math.Abs(polesDataList(poleIndex).height - sideObj.CalcLen()) Then
                            polesDataList(poleIndex).height = sizeTotal
                        End If
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Collects the PolyLineBlocks in idList that overlap newObj1, whose direction IsCh accepts
    ''' against pt1-pt2, and whose begin point, passed with pt1 and pt2 through NormalLineInterSect,
    ''' gives a point IsBreakLine accepts. Returns a Dictionary keyed by quadtree id, typed as
    ''' Object, so callers cast it back; ids must be distinct, because Dictionary.Add throws on a
    ''' repeat.
    ''' </summary>
    Private Function GetLineGraphy(quadTree As GraphicsMathLib.QuadTreeClass, newObj1 As GraphicsBlock, pt1 As PointDouble, pt2 As PointDouble, idList As List(Of Integer)) As Object
        Dim lineDict As New Dictionary(Of Integer, GraphicsBlock)
        Dim lineAngle As Double = GraphicsMathLib.ComponentMath.GetLineAngle(pt1, pt2)
        Dim beginPt As PointDouble = Nothing
        Dim endPt As PointDouble = Nothing
        For Each graphyId As Integer In idList
            Dim graphy As GraphicsBlock = quadTree.GetGraphyById(graphyId)
            If Not TypeOf graphy Is PolyLineBlock Then
            Else
                If Not CADCommGraphyClass.IsObjsOver(newObj1, graphy) Then Continue For
                graphy.GetBegEndPoint(beginPt, endPt)
                Dim graphyAngle As Double = GraphicsMathLib.ComponentMath.GetLineAngle(beginPt, endPt)
                If GraphicsMathLib.ComponentMath.IsCh(lineAngle, graphyAngle) Then
                    Dim interPt As PointDouble = GraphicsMathLib.ComponentMath.NormalLineInterSect(beginPt, pt1, pt2)
                    If Not GraphicsMathLib.ComponentMath.IsBreakLine(pt1, pt2, interPt) Then Continue For
                    lineDict.Add(graphyId, graphy)
                End If
            End If
        Next
        Return lineDict
    End Function

End Class
