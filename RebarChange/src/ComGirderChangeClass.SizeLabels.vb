' Matches girder labels to sizes and lines, then groups girder lines and checks them against
' recognition rules. Labels that carry only a name get their width and height from sized labels:
' first by same name and number, then by name alone, then from the nearest position size text
' beside their leader line. Position size texts first pick a nearby line from a quad tree in four
' passes, then absorb neighbouring parallel texts. Recognition buckets straight girders by angle,
' adds arc girders as one extra group, and accepts groups by rule levels 1 to 4. The methods share
' class state such as posSizeBZList, lineShapeList, LineQuadTree, LbzNameList and
' findSizeGirderNames.
Option Strict Off
Imports System.Math
Imports GraphicsMathLib
Imports CadLib

Partial Public Class ComGirderChangeClass


    ''' <summary>
    ''' Copies width and height from sized labels in pbCol onto name-only labels. The exact
    ''' name-and-number pass runs before the name-only pass, so an exact match always wins. Matched
    ''' labels move from onlynamebncol into pbCol, so later labels can match them too. LbzNameList
    ''' is then updated in place with the same two-stage order.
    ''' </summary>
    Private Sub FindSizeBySameName(ByRef pbCol As List(Of Lbz), ByRef onlynamebncol As List(Of Lbz))
        Dim I As Integer = 0
        While I <= onlynamebncol.Count - 1
            Dim tmplb As Lbz = onlynamebncol.Item(I)
            Dim issizeFind As Boolean = False
            For Each tmpbz As Lbz In pbCol
                If tmplb.name = tmpbz.name AndAlso tmplb.num = tmpbz.num Then
                    tmplb.width = tmpbz.width
                    tmplb.higth = tmpbz.higth
                    tmplb.isOnlyName = False
                    ' Only exact name-and-number matches are recorded in findSizeGirderNames, as
                    ' the name, the span string and a fixed suffix.
                    findSizeGirderNames.Add(tmplb.name + "_" + tmplb.SpansStr + "系列连梁")
                    ' pbCol is changed while a For Each runs over it. The Exit For right after is
                    ' required, because List enumeration throws on the next step once the list has
                    ' been modified.
                    pbCol.Add(tmplb)
                    onlynamebncol.RemoveAt(I)
                    issizeFind = True
                    Exit For
                End If
            Next
            If issizeFind Then
                Continue While
            End If
            I += 1
        End While

        ' The second pass only sees labels that had no exact match. Here the first sized label
        ' with the same name supplies the size, whatever its number.
        I = 0
        While I <= onlynamebncol.Count - 1
            Dim tmplb As Lbz = onlynamebncol.Item(I)
            Dim issizeFind As Boolean = False
            For Each tmpbz As Lbz In pbCol
                If tmplb.name = tmpbz.name Then
                    tmplb.width = tmpbz.width
                    tmplb.higth = tmpbz.higth
                    tmplb.isOnlyName = False
                    pbCol.Add(tmplb)
                    onlynamebncol.RemoveAt(I)
                    issizeFind = True
                    Exit For
                End If
            Next
            If issizeFind Then
                Continue While
            End If
            I += 1
        End While

        ' Holds the indices of LbzNameList entries resolved by name and number. This keeps the
        ' name-only pass below from overwriting them with the first same-name size it finds.
        Dim exactFound As New HashSet(Of Integer)
        For I = 0 To LbzNameList.Count - 1
            Dim tmplb As Lbz = LbzNameList.Item(I)

            For Each tmpbz As Lbz In pbCol
                If tmplb.name = tmpbz.name AndAlso tmplb.num = tmpbz.num Then
                    tmplb.width = tmpbz.width
                    tmplb.higth = tmpbz.higth
                    findSizeGirderNames.Add(tmplb.name + "_" + tmplb.SpansStr + "系列连梁")
                    tmplb.isOnlyName = False
                    LbzNameList.Item(I) = tmplb
                    exactFound.Add(I)
                    Exit For
                End If
            Next
        Next

        For I = 0 To LbzNameList.Count - 1
            Dim tmplb As Lbz = LbzNameList.Item(I)
            If exactFound.Contains(I) Then Continue For
            For Each tmpbz As Lbz In pbCol
                If tmplb.name = tmpbz.name Then
                    tmplb.width = tmpbz.width
                    tmplb.higth = tmpbz.higth
                    tmplb.isOnlyName = False
                    LbzNameList.Item(I) = tmplb
                    Exit For
                End If

            Next


        Next

    End Sub

    ''' <summary>
    ''' For each remaining name-only label, searches posSizeBZList for a size text at the same angle
    ''' (within 2) whose origin projects onto the label's first line. Its box must also overlap the
    ''' label text box widened by 350, and it must lie on the same side of that line as the label
    ''' text. The nearest such text supplies width and height. Both entries are then removed, so one
    ''' size text serves one label.
    ''' </summary>
    Private Sub GetNonSizeBZByCuBz(ByRef pbCol As List(Of Lbz), ByRef onlynamebncol As List(Of Lbz))
        Dim I As Integer = 0
        While I <= onlynamebncol.Count - 1
            Dim tmplb As Lbz = onlynamebncol.Item(I)
            ' The label must have at least one line. That line's begin and end points are the
            ' reference segment for the projection and side tests.
            Dim tmpBLock As GraphicsBlock = tmplb.LineList(0)
            Dim p1 As PointDouble
            Dim p2 As PointDouble
            tmpBLock.GetBegEndPoint(p1, p2)
            Dim txtBlock = CADCommTextClass.GetGraphyByText(tmplb.comtext.textObj)
            Dim textMbr = CADCommGraphyClass.ExtenMBR(txtBlock.DblMbr, 350)
            Dim posisde = CADCommGraphyClass.GetDirection(p1, p2, tmplb.comtext.pt)
            Dim minJuLiNum As Integer = -1
            Dim miniSize As Double = Double.MaxValue
            For I2 As Integer = 0 To posSizeBZList.Count - 1
                Dim tmpPostextSize As Lbz = posSizeBZList(I2)
                If CADComponentMath.IsSameAngle(tmplb.comtext.textObj.Angle, tmpPostextSize.comtext.textObj.Angle, 2) = False Then
                    Continue For
                End If
                Dim ptnew = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(CType(tmpPostextSize.comtext.textObj, GraphicsBlock).DblMbr)
                Dim TempNormalPt = GraphicsMathLib.ComponentMath.NormalLineInterSect(ptnew, p1, p2)
                If GraphicsMathLib.ComponentMath.IsBreakLine(p1, p2, TempNormalPt) Then
                    Dim SizeBlock = CADCommTextClass.GetGraphyByText(tmpPostextSize.comtext.textObj)
                    Dim sizembr = SizeBlock.DblMbr
                    If GraphicsMathLib.OverlayClass.IsMbrOver(textMbr, sizembr) Then
                        Dim postside = CADCommGraphyClass.GetDirection(p1, p2, tmpPostextSize.comtext.pt)
                        If posisde = postside Then
                            Dim juli = GraphicsMathLib.ComponentMath.CalcDistance(tmplb.comtext.pt, tmpPostextSize.comtext.pt)
                            ' Because the test uses <=, a later candidate at an equal distance
                            ' replaces an earlier one.
                            If juli <= miniSize Then
                                miniSize = juli
                                minJuLiNum = I2
                            End If
                        End If
                    End If
                End If
            Next
            If minJuLiNum <> -1 Then
                Dim tmpnewsizeBz = posSizeBZList.Item(minJuLiNum)
                tmplb.isOnlyName = False
                tmplb.width = tmpnewsizeBz.width
                tmplb.higth = tmpnewsizeBz.higth
                pbCol.Add(tmplb)
                onlynamebncol.RemoveAt(I)
                posSizeBZList.RemoveAt(minJuLiNum)

            Else
                I += 1
            End If
        End While
    End Sub

   
    ''' <summary>
    ''' Orders girders into angle groups and runs group recognition against the class-level
    ''' lineShapeList. It can then rebuild lineShapeList from the lines that are left.
    ''' </summary>
    Private Sub GirderRecognition(ByVal girderList As List(Of Girder), ByRef arcGirderList As List(Of ArcGirder))
        Dim orderGirderList As List(Of List(Of Girder)) = OrderGirderLine(girderList)
        GirderRecognitionBylineGroup(orderGirderList, lineShapeList, arcGirderList)
        AddNonUseGirderLine()
    End Sub

    Private Sub AddNonUseGirderLine()
        ' Only when IsChangeNoName is set: lines lying inside finished girders are deleted first,
        ' then every remaining line in LineQuadTree is regrouped by angle.
        If IsChangeNoName Then
            DeleteClutterLine()
            lineShapeList.Clear()
            Dim LineGraphs = LineQuadTree.GetAllGraphy()
            For Each lineGraphy As GraphicsBlock In LineGraphs.Values
                Dim tmplineShap = GetGirderLineShape(lineGraphy)
                Dim tmpAngle As Double
                Dim tmplist As New List(Of PublicClass.GirderLineShape)
                Dim isFind As Boolean = False
                For I = 0 To lineShapeList.Count - 1
                    tmplist = lineShapeList.Item(I)
                    tmpAngle = tmplist(0).Angle

                    ' A shape is compared only with the first member of each group, so that member
                    ' fixes the group's angle. The shape joins the first group within 2 and
                    ' otherwise starts a new group.
                    If (CADComponentMath.IsSameAngle(tmplineShap.Angle, tmpAngle, 2)) Then
                        tmplist.Add(tmplineShap)
                        isFind = True
                        Exit For
                    End If
                Next
                If isFind Then
                    Continue For
                End If
                tmplist = New List(Of PublicClass.GirderLineShape)
                tmplist.Add(tmplineShap)
                lineShapeList.Add(tmplist)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Buckets girders by the integer angle of the first line in LList0, after its end points are
    ''' put into left-to-right order. Each girder is also marked as a main girder. The buckets are
    ''' returned largest first, each ordered by OrderGirderByKS.
    ''' </summary>
    Private Function OrderGirderLine(ByVal girderList As List(Of Girder)) As List(Of List(Of Girder))
        Dim pt1 As PointDouble
        Dim pt2 As PointDouble

        Dim OrderGirderDic As New Dictionary(Of Integer, List(Of Girder))
        For Each tmpGirder As Girder In girderList
            CADCommGraphyClass.GetLocationLeftAndRight(CType(tmpGirder.LList0(0), PublicClass.GirderLineShape).Pt1, CType(tmpGirder.LList0(0), PublicClass.GirderLineShape).pt2, pt1, pt2)
            tmpGirder.mainGirder = True
            Dim angle = GraphicsMathLib.ComponentMath.GetLineAngle(pt1, pt2)
            ' Under Option Strict Off the Double angle is rounded into the key. For example, 44.6
            ' and 45.4 both fall into bucket 45, while 45.6 goes to 46.
            Dim key As Integer = angle
            Dim tmp As List(Of Girder) = Nothing
            If Not OrderGirderDic.TryGetValue(key, tmp) Then
                tmp = New List(Of Girder)
                OrderGirderDic.Add(key, tmp)
            End If
            tmp.Add(tmpGirder)

        Next

        Dim orderGirderList As New List(Of List(Of Girder))
        For Each tmp As List(Of Girder) In OrderGirderDic.Values
            orderGirderList.Add(tmp)
        Next

        ' A pairwise swap sort by descending count puts the angle group with the most girders
        ' first.
        For I = 0 To orderGirderList.Count - 1
            For J = I + 1 To orderGirderList.Count - 1
                If orderGirderList(J).Count > orderGirderList(I).Count Then
                    Dim tmpGirderList = orderGirderList(I)
                    orderGirderList(I) = orderGirderList(J)
                    orderGirderList(J) = tmpGirderList
                End If
            Next
        Next
        For Each tmpGirderList In orderGirderList
            OrderGirderByKS(tmpGirderList)
        Next
        ' lineShapeList is also sorted by group size, largest first. This changes class state even
        ' though only the girder groups are returned.
        For I = 0 To lineShapeList.Count - 1
            For J = I + 1 To lineShapeList.Count - 1
                If lineShapeList(J).Count > lineShapeList(I).Count Then
                    Dim tmpGirderList = lineShapeList(I)
                    lineShapeList(I) = lineShapeList(J)
                    lineShapeList(J) = tmpGirderList
                End If
            Next
        Next


       
        Return orderGirderList
    End Function

    ''' <summary>
    ''' For each girder in linelastcol, finds lines in LineQuadTree within the centre line's box
    ''' widened by half the girder width. Lines fully inside the area built around the centre line
    ''' are deleted. For example, a width of 300 gives a half-width of 150.
    ''' </summary>
    Private Sub DeleteClutterLine()
        For Each sgirder As Girder In linelastcol
            Dim mainLine = CType(sgirder.llist0(0), PublicClass.GirderLineShape).lineObj
            Dim nearLine = CType(sgirder.llist1(0), PublicClass.GirderLineShape).lineObj
            Dim lineIDList As List(Of Integer) = LineQuadTree.GetIdListByMBR(CADCommGraphyClass.ExtenMBR(sgirder.CenterLine.DblMbr, sgirder.lbz.width / 2))
            ' Nothing near this girder means there is nothing to delete.
            If lineIDList Is Nothing OrElse lineIDList.Count = 0 Then
                Continue For
            End If
            ' Duplicate ids are dropped so each line is tested and deleted once.
            lineIDList = lineIDList.Distinct.ToList
            Dim tmpArea As GraphicsBlock = CADCommGraphyClass.GetAreaObj(sgirder.CenterLine, CInt(sgirder.lbz.width / 2))
            For I As Integer = lineIDList.Count - 1 To 0 Step -1
                Dim tmpObj = LineQuadTree.GetGraphyById(lineIDList.Item(I))
                If GraphicsMathLib.LayerObjectClass.IsAreaFullContain(tmpArea, tmpObj) Then
                    LineQuadTree.DeleteObj(lineIDList.Item(I))
                End If

            Next

        Next

    End Sub

    ''' <summary>
    ''' Seeds each label's textObjList with its own text. Line selection then runs with a search
    ''' distance of 1000 in a fixed order: perpendicular with a single hit, perpendicular nearest of
    ''' many, parallel with a single hit, parallel nearest of many. After that, neighbouring texts
    ''' are grouped in.
    ''' </summary>
    Private Sub SetPosBz(ByVal quadTree As QuadTreeClass)
        For Each pobz As Lbz In posSizeBZList
            pobz.comtext.textObjList.Add(pobz.comtext.textObj)

        Next
        PosSizeTextSelectline(posSizeBZList, quadTree, 1000, False, False)
        PosSizeTextSelectline(posSizeBZList, quadTree, 1000, False, True)
        PosSizeTextSelectline(posSizeBZList, quadTree, 1000, True, False)
        PosSizeTextSelectline(posSizeBZList, quadTree, 1000, True, True)
        GroupText(posSizeBZList, otherBzList)

    End Sub


    ''' <summary>
    ''' For labels that have no selected line, collects texts from otherBzList at the same angle
    ''' (within 2) whose boxes overlap the label text box widened by 200 and that
    ''' LineProjetAndParallHalf accepts against the text's baseline. Accepted texts are appended to
    ''' textObjList and removed from the temporary quad tree, so each text joins at most one label.
    ''' </summary>
    Private Sub GroupText(posBzList As List(Of Lbz), ByVal otherBzList As List(Of CadLib.TextObjectBlock))
        ' With no other texts there is nothing to group.
        If otherBzList.Count = 0 Then
            Exit Sub

        End If

        Dim tmpquadTree As New QuadTreeClass
        For Each cuBzObj As TextObjectBlock In otherBzList

            tmpquadTree.InsertObj(cuBzObj)
        Next

        For I As Integer = 0 To posBzList.Count - 1
            Dim J As Integer = 0

            ' The count is re-read on every loop, so texts appended during grouping are visited as
            ' J grows. Their own neighbours are searched in turn, which lets a chain of texts
            ' build up.
            While J <= posBzList(I).comtext.textObjList.Count - 1

                ' This test does not depend on J, so a label that already has lines skips all of
                ' its texts.
                If posBzList(I).LineList IsNot Nothing AndAlso posBzList(I).LineList.Count > 0 Then
                    J += 1
                    Continue While
                End If

                Dim PosComText As CadLib.TextObjectBlock = posBzList(I).comtext.textObjList(J)
                Dim textAngle As Integer = PosComText.Angle
                Dim tmptextBlock = CADCommTextClass.GetGraphyByText(PosComText)
                Dim tmptextBlockMbr = CADCommGraphyClass.ExtenMBR(tmptextBlock.DblMbr, 200)
                Dim minPt1 As PointDouble = New PointDouble(PosComText.X, PosComText.Y)
                Dim minPt2 As PointDouble = CADCommTextClass.GetTextOtherPt(PosComText)
                Dim PosPt1 As CadLib.PointDouble
                Dim PosPt2 As CadLib.PointDouble
                Dim IdList As New List(Of Integer)
                IdList.AddRange(tmpquadTree.GetIdListByMBR(tmptextBlockMbr))
                ' When nothing lies near this text, grouping stops for the whole label, including
                ' any texts later in its list.
                If IdList Is Nothing OrElse IdList.Count = 0 Then
                    Exit While
                End If

                IdList = IdList.Distinct.ToList
                For K As Integer = IdList.Count - 1 To 0 Step -1
                    Dim tmpId As Integer = IdList(K)
                    Dim tmpCuBz As TextObjectBlock = tmpquadTree.GetGraphyById(tmpId)

                    If tmpCuBz Is Nothing Then
                        Continue For
                    End If

                    Dim cuBzAngle As Integer = tmpCuBz.Angle
                    If Not CADComponentMath.IsSameAngle(textAngle, cuBzAngle, 2) Then
                        Continue For
                    End If
                    Dim tmpCuBzBlock = CADCommTextClass.GetGraphyByText(tmpCuBz)
                    Dim tmpCuBzMbr = tmpCuBzBlock.DblMbr
                    If GraphicsMathLib.OverlayClass.IsMbrOver(tmptextBlockMbr, tmpCuBzMbr) = False Then
                        Continue For
                    End If
                    PosPt1 = New PointDouble(tmpCuBz.X, tmpCuBz.Y)
                    PosPt2 = CADCommTextClass.GetTextOtherPt(tmpCuBz)

                    ' Both the label text and the candidate are represented by their insertion
                    ' point and the text's other end point.
                    If CADComponentMath.LineProjetAndParallHalf(minPt1, minPt2, PosPt1, PosPt2, 2) Then
                        posBzList(I).comtext.textObjList.Add(tmpCuBz)
                        tmpquadTree.DeleteObj(tmpId)
                    End If
                Next
                J += 1
            End While

        Next


    End Sub

    ''' <summary>
    ''' 文字选线函数
    ''' </summary>
    ''' <param name="textcol"></param>
    ''' <param name="quadTree"></param>
    ''' <param name="pdlen"></param>
    ''' <param name="isSameAngle">线和文字的角度关系，true为同方向，false为垂直</param>
    ''' <remarks></remarks>
    Private Sub PosSizeTextSelectline(ByRef textcol As List(Of Lbz), quadTree As QuadTreeClass, pdlen As Integer, ByVal isSameAngle As Boolean, moreBreak As Boolean)
        ' For each label text, finds lines in quadTree within the text box widened by pdlen. A
        ' candidate line must contain the perpendicular foot of either the insertion point or the
        ' text midpoint. Its angle must be perpendicular (isSameAngle False) or parallel (True) to
        ' the text within 5, and its distance to the text must be below pdlen.
        If textcol Is Nothing OrElse textcol.Count = 0 Then
            Exit Sub
        End If

        ' An empty quad tree means no label can pick a line.
        If quadTree.GetAllGraphy().Count = 0 Then
            Exit Sub
        End If
        Dim distancelen As Double
        ' num is only read when juli < pdlen, and juli only drops below pdlen in the same
        ' iteration that sets num.
        Dim num As Integer
        Dim I As Integer = 0
        While I <= textcol.Count - 1
            Dim tmptxtobj As Lbz = textcol(I)
            Dim midPt As PointDouble = CADCommTextClass.GetTextMidPt(tmptxtobj.comtext.textObj)

            ' Counts the lines that qualify. Without moreBreak, exactly one line must qualify for
            ' the match to be treated as unambiguous.
            Dim breakFsNum As Integer = 0
            Dim juli As Double = Double.MaxValue

            Dim tmptextBlockMbr = CADCommGraphyClass.ExtenMBR(CType(tmptxtobj.comtext.textObj, GraphicsBlock).DblMbr, pdlen)
            Dim IdList As List(Of Integer) = quadTree.GetIdListByMBR(tmptextBlockMbr)

            If IdList Is Nothing OrElse IdList.Count = 0 Then
                I = I + 1
                Continue While
            End If
            IdList = IdList.Distinct.ToList
            For J As Integer = 0 To IdList.Count - 1
                Dim tmpid As Integer = IdList(J)
                Dim tmpLineObj As GraphicsBlock = quadTree.GetGraphyById(tmpid)
                Dim pt1 As PointDouble
                Dim pt2 As PointDouble
                tmpLineObj.GetBegEndPoint(pt1, pt2)

                Dim tmpAngel = GraphicsMathLib.ComponentMath.GetLineAngle(pt1, pt2)
                Dim breakPT = GraphicsMathLib.ComponentMath.NormalLineInterSect(tmptxtobj.comtext.pt, pt1, pt2)
                Dim breakPT2 = GraphicsMathLib.ComponentMath.NormalLineInterSect(midPt, pt1, pt2)

                If Not (GraphicsMathLib.ComponentMath.IsBreakLine(pt1, pt2, breakPT) OrElse GraphicsMathLib.ComponentMath.IsBreakLine(pt1, pt2, breakPT2)) Then
                    Continue For
                End If

                If Not isSameAngle Then
                    '垂直
                    If CADComponentMath.IsVerticalAngle(tmpAngel, tmptxtobj.comtext.angle, 5) Then
                        distancelen = CADCommTextClass.GetPtToTextMinlen(tmptxtobj.comtext.textObj, pt1, pt2)
                        If distancelen < pdlen Then
                            breakFsNum += 1
                            If distancelen < juli Then
                                juli = distancelen
                                num = J
                            End If
                        End If
                    End If
                Else
                    '同向
                    If CADComponentMath.IsParallelAngle(tmpAngel, tmptxtobj.comtext.angle, 5) Then
                        distancelen = CADCommTextClass.GetPtToTextMinlen(tmptxtobj.comtext.textObj, pt1, pt2)
                        If distancelen < pdlen Then
                            breakFsNum += 1
                            If distancelen < juli Then
                                juli = distancelen
                                num = J
                            End If
                        End If
                    End If

                End If
            Next
            ' Example with pdlen 1000 and lines at 300 and 700: breakFsNum is 2, so a pass with
            ' moreBreak False assigns nothing, while a pass with moreBreak True takes the line at
            ' 300.
            If juli < pdlen AndAlso (breakFsNum = 1 OrElse moreBreak = True) Then
                Dim tmpLineObj As GraphicsBlock = quadTree.GetGraphyById(IdList(num))
                tmptxtobj.distanceLen = juli
                tmptxtobj.LineList = New List(Of CadLib.GraphicsBlock)
                tmptxtobj.LineList.Add(tmpLineObj)
                ' The chosen line is deleted from the quad tree so no later label or pass can
                ' select it again. GetlbzLineList then works from this first line.
                quadTree.DeleteObj(IdList(num))
                GetlbzLineList(tmptxtobj, quadTree)
                textcol(I) = tmptxtobj
            End If

            I = I + 1

        End While
    End Sub
    ''' <summary>
    ''' Turns arc girders into Girder objects and builds group data for every girder group. The
    ''' groups are numbered, position size and offset labels are attached, and each group is checked
    ''' by recognition rules before being moved into m_GirderDataList.
    ''' </summary>
    Private Sub GirderRecognitionBylineGroup(ByRef girderList As List(Of List(Of Girder)), ByVal lineShapeList As List(Of List(Of PublicClass.GirderLineShape)), ByVal arcGirderList As List(Of ArcGirder))

        ' Exits only when there are no straight groups and no arcs.
        If girderList.Count = 0 AndAlso arcLastcol.Count = 0 Then
            Exit Sub
        End If

        Dim girderDataList As New List(Of GirderGroupDataClass)
        Dim arcGirderSing As New List(Of Girder)
        For Each tmpArc As ArcGirder In arcLastcol
            Dim girder As New Girder
            girder.CenterLine = tmpArc.arcCenterObj
            girder.mainGirder = tmpArc.mainGirder
            girder.lbz = tmpArc.lbz
            girder.LList0.Add(tmpArc.arcObj1)
            girder.LList1.Add(tmpArc.arcObj2)
            girder.bn = tmpArc.bn
            girder.endAng = tmpArc.endAng
            girder.startang = tmpArc.startang
            girder.radius = tmpArc.radius
            girder.originpt = tmpArc.originpt
            girder.isArcGirder = True
            arcGirderSing.Add(girder)
        Next
        ' All arcs form one extra group. arcLastcol is cleared so the same arcs are not converted
        ' again.
        If arcGirderSing.Count > 0 Then
            girderList.Add(arcGirderSing)
            arcLastcol.Clear()
        End If

        Dim I As Integer = 0


        While I <= girderList.Count - 1
            Dim supportList As List(Of Girder) = girderList(I)

            GetGirderGroupData(supportList, lineShapeList, girderList, girderDataList, PoleGraphsList, arcGirderList)
        End While

        If girderDataList.Count = 0 Then
            Exit Sub
        End If
        ' Ids equal each group's index before any removal.
        For ID As Integer = 0 To girderDataList.Count - 1
            girderDataList(ID).id = ID
        Next

        GetPosBzData(girderDataList, posSizeBZList, True, 1)
        GetPosBzData(girderDataList, posSizeBZList, False, 1)
        GetPosBzData(girderDataList, offsetList, False, 2)
        ' Iterates backwards because accepted groups are removed. Groups passing rule 1 against
        ' PoleGraphsList are accepted first.
        For ID As Integer = girderDataList.Count - 1 To 0 Step -1
            Dim girderData As GirderGroupDataClass = girderDataList(ID)

            If GirderRecognitionRule(girderData, PoleGraphsList, 1) Then
                m_GirderDataList.Add(girderData)
                girderDataList.RemoveAt(ID)
            End If

        Next

        ' Each remaining group is moved to m_GirderDataList whatever the outcome. Rules 2 to 4 are
        ' then tried with support lists built from the groups still in girderDataList, which
        ' excludes the current group because it is removed first.
        For ID As Integer = girderDataList.Count - 1 To 0 Step -1
            Dim girderData As GirderGroupDataClass = girderDataList(ID)

            m_GirderDataList.Add(girderData)
            girderDataList.RemoveAt(ID)
            Dim tmppoleSupporList As New List(Of SupportClass)
            tmppoleSupporList = GetGirderSupport(2, girderDataList)

            If tmppoleSupporList.Count > 0 Then
                If GirderRecognitionRule(girderData, tmppoleSupporList, 2) Then
                    Continue For
                End If
            End If

            Dim tmppoleSupporList2 As New List(Of SupportClass)
            tmppoleSupporList2.AddRange(GetGirderSupport(3, girderDataList))

            If tmppoleSupporList2.Count > 0 Then
                ' The support sets are cumulative: rule 3 sees the level 2 and level 3 supports
                ' together, and rule 4 adds the level 4 supports to the accumulated list. Continue
                ' For stops the escalation at the first rule that passes.
                tmppoleSupporList.AddRange(tmppoleSupporList2)
                If GirderRecognitionRule(girderData, tmppoleSupporList, 3) Then
                    Continue For
                End If
            End If

            tmppoleSupporList.AddRange(GetGirderSupport(4, girderDataList))
            If GirderRecognitionRule(girderData, tmppoleSupporList, 4) Then
                Continue For
            End If

        Next


    End Sub


End Class
