' Links pole-name labels and their annotation groups to pole outlines. GetNameGraphicsGroup pulls
' name texts out of the general text list and groups them with leader lines through the shared
' UnionGraphyClass state. Groups whose lines touch a pole are attached to it as concentrated
' annotations. Each matching standalone name is then bound to that pole, and the side it sits on
' becomes nameLocation. GetPoleName gives each still-free name, in row/column order, to the
' nearest eligible pole and then drops outlying names. IsSameName compares two name strings, and
' IsSameGraphy compares two shapes by side ratio and orientation.
Imports System.Text.RegularExpressions
Imports CadLib
Imports GraphicsMathLib

Partial Public Class GJPoleChange
    ''' <summary>
    ''' IsSameName strips this pattern's matches from both names before comparing them.
    ''' </summary>
    Private regexSize As Regex
    ''' <summary>
    ''' 几何匹配
    ''' </summary>
    Private Function IsSameGraphy(ByVal defualtObj As UnionBlock, ByVal aimObj As UnionBlock, Optional ByRef wcValue As Double = Double.MaxValue) As Boolean
        ' Items 1 and 2 of each UnionBlock are read as two adjacent sides, so at least four items
        ' are required.
        If defualtObj.data.Count < 4 OrElse aimObj.data.Count < 4 Then Return False
        '参照物长度
        Dim defualtLine1 As PolyLineBlock = defualtObj.data.Item(1), defualtLine2 As PolyLineBlock = defualtObj.data.Item(2)
        Dim defualtLine1len = defualtLine1.CalcLen
        Dim defualtLine2len = defualtLine2.CalcLen
        ' The ratio is long side over short side, so it is always at least 1 and does not depend
        ' on which item is longer.
        Dim defualtLenBig = 0.0
        Dim defualtLineBig As PolyLineBlock = Nothing
        'defualtLen/aimLen矩形大于1
        If defualtLine1len > defualtLine2len Then
            defualtLineBig = defualtLine1
            defualtLenBig = defualtLine1len / defualtLine2len
        Else
            defualtLineBig = defualtLine2
            defualtLenBig = defualtLine2len / defualtLine1len
        End If
        ' Nothing inside the loop changes except the tolerance, which steps 0.5, 1.0 … 4.0. The
        ' result is True exactly when the ratio difference is below 4.0, and wcValue gets that
        ' difference. Example: 600×300 gives 2 and 900×300 gives 3, a difference of 1. The 0.5 and
        ' 1.0 steps fail, 1.5 succeeds, and wcValue becomes 1.
        Dim wcLast = 0.5
        While wcLast <= 4.0
            Dim aimline1 As PolyLineBlock = aimObj.data.Item(1), aimline2 As PolyLineBlock = aimObj.data.Item(2)
            Dim aimline1len = aimline1.CalcLen
            Dim aimline2len = aimline2.CalcLen
            Dim aimlenBig = 0.0
            Dim aimLineBig As PolyLineBlock = Nothing
            If aimline1len > aimline2len Then
                aimLineBig = aimline1
                aimlenBig = aimline1len / aimline2len
            Else
                aimLineBig = aimline2
                aimlenBig = aimline2len / aimline1len
            End If
            ' Orientation is checked only when both shapes have sides differing by more than 2.
            ' For near-squares the "long" side is arbitrary, so it is skipped. Otherwise the long
            ' sides must be parallel.
            If Math.Abs(aimline1len - aimline2len) > 2 AndAlso Math.Abs(defualtLine1len - defualtLine2len) > 2 Then
                If Not LayerObjectClass.IsParallelObj(defualtLineBig, aimLineBig) Then Return False
            End If
            If Math.Abs(defualtLenBig - aimlenBig) < wcLast Then
                wcValue = Math.Abs(defualtLenBig - aimlenBig)
                Return True
            End If
            wcLast += 0.5

        End While
        Return False
    End Function


    ''' <summary>
    '''已经获得了所有的类型，然后根据坐标获得名称文本
    ''' </summary>
    Private Sub GetPoleName(ByVal PoleDataGroupList As List(Of PoleDataGroupClass), ByVal nameBzList As List(Of TextObjectBlock), ByVal nameLocation As String)
        ' Poles whose first concentrated annotation already carries a name are never given a
        ' positional name here. Both passes skip them.
        If nameBzList.Count = 0 Then Exit Sub

        ' Choosing the distance rule depends on whether any pole in the whole list has
        ' concentrated annotations.
        Dim hasSegment As Boolean = PoleDataGroupList.Where(Function(e) e.ColumnDetailsData.ColumnDetailsConcentTextList.Count > 0).Count > 0
        Dim nameOrderBy = New Collection, nameSortList = New Collection
        Dim nameOrder As New RowColumnOrderClass
        For Each tempName In nameBzList
            nameOrderBy.Add(tempName)
        Next
        ' Names are handled in the order GetNextAreaMbr yields them from the row/column sort.
        ' Several names may still end up on the same pole.
        nameOrder.OrderRowColumn(nameOrderBy, nameSortList)
        Dim nameResult As String = ""
        While True
            Dim nameAreaMbr As MBRDoubleVar = Nothing, nameObj As RowColumInfo = Nothing
            If nameOrder.GetNextAreaMbr(nameSortList, nameAreaMbr, nameObj) = False Then Exit While
            Dim nameText As TextObjectBlock = nameObj.Obj
            Dim minDistance As Double = Double.MaxValue
            Dim minPoleIndex As Integer = -1
            For pi As Integer = 0 To PoleDataGroupList.Count - 1
                Dim tempPoleData = PoleDataGroupList(pi)
                If tempPoleData.ColumnDetailsData.ColumnDetailsConcentTextList.Count > 0 _
                    AndAlso tempPoleData.ColumnDetailsData.ColumnDetailsConcentTextList(0).ColumnDetailsText.NameTexts.Count > 0 Then
                    Continue For
                End If
                Dim polyObj = PoleDataGroupList(pi).PoleObj, nameGraphy As UnionBlock = CADCommTextClass.GetGraphyByText(nameText)
                ' A nameLocation holding one of 上/下/左/右 excludes poles for which the name lies on
                ' the opposite side. A name that overlaps the pole's box on both axes leaves
                ' nameResultByPole empty and is never excluded.
                If Not String.IsNullOrEmpty(nameLocation) Then
                    Dim nameResultByPole = ""
                    ' 上 is chosen when the text box lies entirely below the pole's Y range, 下 when
                    ' entirely above, then 左/右 by X. This is the same test GetNameGraphicsGroup
                    ' uses to set nameLocation.
                    If nameGraphy.DblMbr.YMax < polyObj.DblMbr.YMin Then
                        nameResultByPole = "上"
                    ElseIf nameGraphy.DblMbr.YMin > polyObj.DblMbr.YMax Then
                        nameResultByPole = "下"
                    ElseIf nameGraphy.DblMbr.XMax < polyObj.DblMbr.XMin Then
                        nameResultByPole = "左"
                    ElseIf nameGraphy.DblMbr.XMin > polyObj.DblMbr.XMax Then
                        nameResultByPole = "右"
                    End If
                    If nameLocation = "上" AndAlso nameResultByPole = "下" Then Continue For
                    If nameLocation = "下" AndAlso nameResultByPole = "上" Then Continue For
                    If nameLocation = "左" AndAlso nameResultByPole = "右" Then Continue For
                    If nameLocation = "右" AndAlso nameResultByPole = "左" Then Continue For
                End If
                Dim distance As Double = CADCommGraphyClass.GraphyToGraphyMinDistance(polyObj, nameGraphy)
                If hasSegment Then
                    ' A pole with a table line group accepts names up to 5500 away. The name's
                    ' centre X must also fall within the X extent of items 1 and 2 of that group.
                    If tempPoleData.tableLineGroupObj IsNot Nothing Then
                        If distance > 5500 OrElse distance > minDistance Then Continue For
                        Dim nameOrigin = ComponentMath.GetOriginPtByMbr(nameGraphy.DblMbr)
                        Dim tempHeaderArr As GraphicsBlock() = {CType(tempPoleData.tableLineGroupObj, UnionBlock).data(1), CType(tempPoleData.tableLineGroupObj, UnionBlock).data(2)}
                        Dim tempHeaderGraphy = LayerObjectClass.ConstructGraphy(tempHeaderArr)
                        If nameOrigin.X > tempHeaderGraphy.DblMbr.XMax Then Continue For
                        If nameOrigin.X < tempHeaderGraphy.DblMbr.XMin Then Continue For
                    Else
                        ' Without a table line group, the limit tightens to 3000 when other poles
                        ' have segments.
                        If distance > 3000 OrElse distance > minDistance Then Continue For
                    End If
                Else
                    If distance > 5500 OrElse distance > minDistance Then Continue For
                End If
                ' Because only strictly greater distances are rejected, a tie goes to the later
                ' pole in the list.
                minDistance = distance
                minPoleIndex = pi
            Next
            If minPoleIndex <> -1 Then
                PoleDataGroupList(minPoleIndex).ColumnDetailsData.ColumnDetailsPosText.NameTexts.Add(RebarCommClass.AddGraphyTable(nameText))
            End If
        End While
        ' Second pass: a pole holding several positional names keeps only those with another of
        ' its names within 1500. For example, two names 800 apart plus one 4000 away leaves the
        ' two close ones.
        For pi As Integer = 0 To PoleDataGroupList.Count - 1
            Dim tempPoleData = PoleDataGroupList(pi)
            If tempPoleData.ColumnDetailsData.ColumnDetailsConcentTextList.Count > 0 _
                AndAlso tempPoleData.ColumnDetailsData.ColumnDetailsConcentTextList(0).ColumnDetailsText.NameTexts.Count > 0 Then
                Continue For
            End If
            ' With zero or one name there is no neighbour to compare against, so the list is kept
            ' as is.
            If tempPoleData.ColumnDetailsData.ColumnDetailsPosText.NameTexts.Count <= 1 Then
                Continue For
            End If
            Dim polyObj = PoleDataGroupList(pi).PoleObj
            Dim moveNameList As New List(Of GraphyTableClass)
            '筛选出相对较远的文本
            For ni As Integer = tempPoleData.ColumnDetailsData.ColumnDetailsPosText.NameTexts.Count - 1 To 0 Step -1
                Dim tempNameBz = tempPoleData.ColumnDetailsData.ColumnDetailsPosText.NameTexts(ni).obj
                Dim tempNameGraphy As UnionBlock = CADCommTextClass.GetGraphyByText(tempNameBz)
                Dim hasNear = False
                For j As Integer = tempPoleData.ColumnDetailsData.ColumnDetailsPosText.NameTexts.Count - 1 To 0 Step -1
                    If j = ni Then Continue For
                    Dim otherNameText = tempPoleData.ColumnDetailsData.ColumnDetailsPosText.NameTexts(j).obj
                    Dim otherNameGraphy As UnionBlock = CADCommTextClass.GetGraphyByText(otherNameText)
                    Dim tempdistance = CADCommGraphyClass.GraphyToGraphyMinDistance(tempNameGraphy, otherNameGraphy)
                    If tempdistance > 1500 Then
                        Continue For
                    End If
                    hasNear = True
                    Exit For
                Next
                If hasNear Then Continue For
                moveNameList.Add(tempPoleData.ColumnDetailsData.ColumnDetailsPosText.NameTexts(ni))
                tempPoleData.ColumnDetailsData.ColumnDetailsPosText.NameTexts.RemoveAt(ni)
            Next
            ' If every name was isolated, the one nearest the pole outline is put back, so the
            ' pole keeps exactly one name. The others removed in this pass are not reassigned.
            If tempPoleData.ColumnDetailsData.ColumnDetailsPosText.NameTexts.Count = 0 AndAlso moveNameList.Count > 0 Then
                Dim minDistance As Double = Double.MaxValue
                Dim minNameText As GraphyTableClass = Nothing
                For ni As Integer = 0 To moveNameList.Count - 1
                    Dim tempNameText = moveNameList(ni)
                    Dim tempNameBz = tempNameText.obj
                    Dim tempNameGraphy As UnionBlock = CADCommTextClass.GetGraphyByText(tempNameBz)
                    Dim tempdistance = CADCommGraphyClass.GraphyToGraphyMinDistance(tempNameGraphy, polyObj)
                    If tempdistance < minDistance Then
                        minDistance = tempdistance
                        minNameText = tempNameText
                    End If
                Next
                If minNameText IsNot Nothing Then
                    tempPoleData.ColumnDetailsData.ColumnDetailsPosText.NameTexts.Add(minNameText)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' 提取所有和名称结合的集中标注
    ''' </summary>
    Private Sub GetNameGraphicsGroup(ByRef bzLineList As List(Of GraphicsBlock), ByRef bzTextList As List(Of TextObjectBlock), ByVal PoleDataGroupList As List(Of PoleDataGroupClass), ByRef nameBzList As List(Of TextObjectBlock), ByRef nameLocation As String)
        ' Reverse order lets each recognised name text be removed from bzTextList while iterating.
        For ti As Integer = bzTextList.Count - 1 To 0 Step -1
            Dim bzText As TextObjectBlock = bzTextList(ti)
            If Not RebarCommClass.IsPoleNameKey(bzText.TextStr) Then Continue For
            nameBzList.Add(bzText)
            bzTextList.RemoveAt(ti)
        Next

        Dim NameGroupList As New List(Of UnionGraphyClass.GraphicsGroupClass)
        ' Name texts and leader lines are grouped inside UnionGraphyClass. Afterwards the line and
        ' name lists are reloaded from what the class holds.
        UnionGraphyClass.Init(nameBzList, bzLineList)

        NameGroupList = GetUnionGroup()
        GetUnionTexts(NameGroupList)
        bzLineList = UnionGraphyClass.GetAllGraphics()
        nameBzList = UnionGraphyClass.GetAllTexts()
        ' otherTextList is a field of the class. The second GetUnionTexts pass runs on the same
        ' groups with the non-name texts loaded in UnionGraphyClass.
        bzTextList.AddRange(otherTextList)
        UnionGraphyClass.Init(bzTextList, Nothing)
        GetUnionTexts(NameGroupList)
        '根据索引匹配文本和 线
        For gi = NameGroupList.Count - 1 To 0 Step -1
            Dim tempGraphyGroup As UnionGraphyClass.GraphicsGroupClass = NameGroupList(gi)

            For Each pile In PoleDataGroupList
                Dim polyObj = pile.PoleObj
                Dim hasIntersect = False
                For Each tempGraphy In tempGraphyGroup.GraphyObjs
                    ' Each group line is extended by 50 before the intersection test, so a leader
                    ' stopping just short of the outline still counts.
                    Dim extendgraphy = LayerObjectClass.GetExtendLineArc(tempGraphy, 50)
                    If CADCommGraphyClass.TowGrapsIsIntersect(polyObj, extendgraphy) = False Then
                        Continue For
                    End If
                    hasIntersect = True
                    Exit For
                Next
                If hasIntersect = False Then Continue For
                Dim tempColumnDetailsConcentTextClass = New ColumnDetailsConcentTextClass
                tempColumnDetailsConcentTextClass.GraphyList = tempGraphyGroup.GraphyObjs
                tempColumnDetailsConcentTextClass.type = DataTypeEnum.ConcentrateLine
                ' Texts are sorted into size, internal bar, hoop, level and name lists by
                ' GetnameType. Texts of any other type are not stored.
                For ti = tempGraphyGroup.TextList.Count - 1 To 0 Step -1
                    Dim tempText = tempGraphyGroup.TextList(ti)
                    Dim tempTextGraphy As UnionBlock = CADCommTextClass.GetGraphyByText(tempText)
                    Dim tempNameType = RebarCommClass.GetnameType(tempText.TextStr)
                    Dim tempGraphyTable = RebarCommClass.AddGraphyTable(tempText)
                    tempGraphyTable.type = DataTypeEnum.ConcentrateInformation
                    If tempNameType = NameTypeEnum.截面尺寸 Then
                        tempColumnDetailsConcentTextClass.ColumnDetailsText.SizeTexts.Add(tempGraphyTable)
                    ElseIf tempNameType = NameTypeEnum.內部筋 Then
                        tempColumnDetailsConcentTextClass.ColumnDetailsText.ZXSteelTexts.Add(tempGraphyTable)
                    ElseIf tempNameType = NameTypeEnum.核筋 Then
                        tempColumnDetailsConcentTextClass.ColumnDetailsText.HoopingTexts.Add(tempGraphyTable)
                    ElseIf tempNameType = NameTypeEnum.標高 Then
                        tempColumnDetailsConcentTextClass.ColumnDetailsText.LevelTexts.Add(tempGraphyTable)
                    ElseIf tempNameType = NameTypeEnum.桿名 Then
                        tempColumnDetailsConcentTextClass.ColumnDetailsText.NameTexts.Add(tempGraphyTable)
                    End If
                Next
                ' Removing at gi is safe because gi counts down. Exit For attaches the group to
                ' the first touching pole only and prevents a second RemoveAt for the same index.
                NameGroupList.RemoveAt(gi)
                pile.ColumnDetailsData.ColumnDetailsConcentTextList.Add(tempColumnDetailsConcentTextClass)
                Exit For
            Next
        Next
        ' Texts of groups left unattached are returned to the lists: 桿名 texts to nameBzList and
        ' all others to bzTextList.
        bzTextList = UnionGraphyClass.GetAllTexts()
        For gi = NameGroupList.Count - 1 To 0 Step -1
            Dim tempGraphyGroup As UnionGraphyClass.GraphicsGroupClass = NameGroupList(gi)
            For Each txt In tempGraphyGroup.TextList
                Dim nameType = RebarCommClass.GetnameType(txt.TextStr)
                If nameType = NameTypeEnum.桿名 Then
                    nameBzList.Add(txt)
                Else
                    bzTextList.Add(txt)
                End If
            Next
        Next

        '筛选角柱的集中标注
        For i As Integer = PoleDataGroupList.Count - 1 To 0 Step -1
            ' Stops once every free name has been consumed by the corner-pole matching below.
            If nameBzList.Count = 0 Then Exit Sub
            Dim tempPoleGroup = PoleDataGroupList(i)
            Dim polyObj = tempPoleGroup.PoleObj
            If tempPoleGroup.ColumnDetailsData.ColumnDetailsConcentTextList.Count = 0 Then Continue For
            For Each tempColumnDetailsConcentText In tempPoleGroup.ColumnDetailsData.ColumnDetailsConcentTextList
                If tempColumnDetailsConcentText.ColumnDetailsText.NameTexts.Count = 0 Then
                    Continue For
                End If
                For Each tempPolename In tempColumnDetailsConcentText.ColumnDetailsText.NameTexts
                    Dim compareName As String = CType(tempPolename.obj, TextObjectBlock).TextStr
                    If nameBzList.Count = 0 Then Exit For
                    'nameType = 1是截面或者集中标注有名称文本
                    Dim isFindSame As Boolean = False
                    ' minDistance is shared by all variants from TextProcessMode for one name. A
                    ' later variant's match therefore has to be at least as close as an earlier
                    ' one.
                    Dim minDistance As Double = Double.MaxValue
                    ' TextProcessMode with mode 1 turns the annotation's name into one or more
                    ' comparable name strings.
                    For Each nameTextTableList In TextProcessMode(New List(Of GraphyTableClass) From {tempPolename}, 1).Values
                        For Each nameTextTable In nameTextTableList
                            Dim tempName = CType(nameTextTable.obj, TextObjectBlock).TextStr
                            Dim minPoleIndex As Integer = -1
                            For ni = nameBzList.Count - 1 To 0 Step -1
                                Dim nameBz As TextObjectBlock = nameBzList(ni)
                                Dim poleNameGraph As UnionBlock = CADCommTextClass.GetGraphyByText(nameBz)
                                ' A free name qualifies if it matches either the processed variant
                                ' or the annotation's raw text. It must also lie within 5500 of
                                ' the pole, and the closest one wins.
                                If Not IsSameName(nameBz.TextStr, tempName) AndAlso Not IsSameName(nameBz.TextStr, compareName) Then Continue For
                                Dim distance As Double = CADCommGraphyClass.GraphyToGraphyMinDistance(polyObj, poleNameGraph)
                                If distance > 5500 OrElse distance > minDistance Then Continue For
                                minDistance = distance
                                minPoleIndex = ni
                            Next
                            If minPoleIndex <> -1 Then
                                Dim poleNameText = nameBzList(minPoleIndex)
                                ' Only the first match sets nameLocation. Because it is ByRef,
                                ' that side then governs the filtering in GetPoleName.
                                If String.IsNullOrEmpty(nameLocation) Then
                                    Dim polenameGraphy As UnionBlock = CADCommTextClass.GetGraphyByText(poleNameText)
                                    Dim polePoly = PoleDataGroupList(i).PoleObj
                                    If polenameGraphy.DblMbr.YMax < polePoly.DblMbr.YMin Then
                                        nameLocation = "上"
                                    ElseIf polenameGraphy.DblMbr.YMin > polePoly.DblMbr.YMax Then
                                        nameLocation = "下"
                                    ElseIf polenameGraphy.DblMbr.XMax < polePoly.DblMbr.XMin Then
                                        nameLocation = "左"
                                    ElseIf polenameGraphy.DblMbr.XMin > polePoly.DblMbr.XMax Then
                                        nameLocation = "右"
                                    End If
                                End If
                                PoleDataGroupList(i).ColumnDetailsData.ColumnDetailsPosText.NameTexts.Add(RebarCommClass.AddGraphyTable(poleNameText))
                                ' Removing the matched label keeps GetPoleName from assigning it
                                ' to another pole.
                                nameBzList.RemoveAt(minPoleIndex)
                            End If
                        Next
                    Next
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' 名称全匹配或者找一个大的，其他的都能匹配上
    ''' </summary>
    Private Function IsSameName(ByVal pName As String, ByVal mName As String) As Boolean
        Dim regex As New Regex("[\Wa-zA-Z]")
        Dim regexNumBegin As New Regex("^[\d\-\.]")
        Dim dic As New Dictionary(Of Integer, Integer)
        '先移除规格
        If regexSize.IsMatch(pName) Then pName = regexSize.Replace(pName, "").Trim
        If regexSize.IsMatch(mName) Then mName = regexSize.Replace(mName, "").Trim
        ' False when pName is non-empty but lacks mName, or when pName is empty and mName is not.
        ' Two empty strings pass and end with True below.
        If Not (String.IsNullOrEmpty(pName) OrElse pName.Contains(mName)) OrElse (Not String.IsNullOrEmpty(mName) AndAlso String.IsNullOrEmpty(pName)) Then Return False
        If Not pName.Contains(mName) Then Return False
        ' Only the first occurrence of mName is examined. Any prefix before it is allowed.
        Dim pIndex = pName.IndexOf(mName)
        Dim iIndex = pIndex + mName.Length
        If pName.Length = iIndex Then Return True
        Dim otherLeter = pName.Chars(iIndex)
        ' The character right after the match decides. A non-word character or ASCII letter
        ' rejects, while a digit, underscore or other letter accepts. Example: "KZ1a" against
        ' "KZ1" is False, and "KZ12" against "KZ1" is True.
        If regex.IsMatch(otherLeter) Then Return False
        Return True
    End Function
End Class
