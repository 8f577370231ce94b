' Turns parsed drawing data into secondary-beam (girder) objects. Init stores the annotation
' texts, annotation lines, graphics, supports and name dictionary from a GirderRebarDataClass, and
' ComGirder then runs a fixed pipeline over them: parse annotations, add graphics, match
' annotations to lines, fill in missing sizes, build arc and line girders, attach offset texts,
' recognise, unify annotations within same-name groups, and finally split and merge segments. The
' steps talk to each other through the instance's list fields rather than through return values,
' so the call order in ComGirder matters: each step reads lists that earlier steps filled. The
' result bundles the straight girders with sizes, the straight girders without sizes, and the arc
' girders with and without sizes.
Imports System.Text.RegularExpressions
Imports CadLib
Imports GraphicsMathLib
Imports PublicClass
Partial Public Class ComGirderChangeClass
    ''' <summary>
    ''' Annotation-side line and arc shapes, parsed texts, and position or offset annotations are
    ''' collected here during a run; DataClear empties these at the start of each ComGirder call.
    ''' </summary>
    Private lbzlineList As New List(Of GirderLineShape)
    Private lbzArcList As New List(Of GirderArcShape)
    Public lbztextList As New List(Of Lbz)
    Public LbzNameList As New List(Of Lbz)
    Private posSizeBZList As New List(Of Lbz)
    Private offsetList As New List(Of Lbz)
    Private otherBzList As New List(Of TextObjectBlock)
    Private lineShapeList As New List(Of List(Of GirderLineShape))
    Private arcShapes As New List(Of GirderArcShape)
    ''' <summary>
    ''' Annotations that carry a size, passed with onlynamebncol into the quad-tree matching, the
    ''' size filling and the line joining in ComGirder.
    ''' </summary>
    Public bncol As New List(Of Lbz)
    Public onlynamebncol As New List(Of Lbz)
    ''' <summary>
    ''' Recognised girders kept per instance: girders with sizes and without sizes, both straight
    ''' and arc; ConnectGirder and ConnectArcGirder merge entries of these lists in place.
    ''' </summary>
    Protected linelastcol As New List(Of Girder)
    Protected noSizeLineCol As New List(Of Girder)
    Protected arcLastcol As New List(Of ArcGirder)
    Protected ArcNoSizeCol As New List(Of ArcGirder)
    Private spanID As Integer = 0
    Dim LineQuadTree As New QuadTreeClass
    ''' <summary>
    ''' Matches texts that begin with one or more of the listed bar-size or count tokens, as long as
    ''' the token run is not followed by a CJK character.
    ''' </summary>
    Dim regex As New Regex("^(4|5|6|S|10|12|14|16|20|22|25|30|32|1C|2C|3C)+(?![\u4e00-\u9fa5])")
    ''' <summary>
    ''' Matches exactly "1C32A", or "H" followed only by digits.
    ''' </summary>
    Dim regex1 As New Regex("^1C32A$|^H\d+$")
    ''' <summary>
    ''' Matches a count with the %%c diameter code (e.g. "2%%c12"), a "digits@digits" spacing, a
    ''' bare number, or "%%c" followed by digits.
    ''' </summary>
    Dim regex3 As New Regex("^\d+%\%c\d+|^\d+@\d+$|^\d+$|^\%\%c\d+$")
    ''' <summary>
    ''' Finds runs that start with CJK characters and may continue with letters, digits or more CJK
    ''' characters.
    ''' </summary>
    Dim regex4 As New Regex("([\u4e00-\u9fa5]+[A-Za-z0-9\u4e00-\u9fa5]*)+")
    Dim regex5 As New Regex("^50+&250$")
    Dim regex6 As New Regex("(\d+)B\+(\d+)*\D\*{0,2}(\d+)*\D([HL]S|[HLV]SA)")
    ''' <summary>
    ''' Pulls the two numbers out of a section size: for "300x600" the first alternative captures
    ''' 300 (it is followed by x, and that x is not CJK or '-') and the second captures 600 (it is
    ''' preceded by x).
    ''' </summary>
    Dim regexSize As New Regex("(\d+(?=[\*xX]))(?![\u4e00-\u9fa5\-])|(?<=[\*xX])(\d+)")
    Dim cptclass_name As String
    Dim nameKeyDic As New Dictionary(Of String, String())

    Dim size As Integer
    Dim minWidth As Integer
    Dim maxWidth As Integer
    Dim IsChangeNoName As Boolean

    Dim bzTextList As New List(Of TextObjectBlock)
    Dim bzLineList As New List(Of GraphicsBlock)
    Dim graphyObjList As New List(Of GraphicsBlock)
    Dim PoleGraphsList As New List(Of SupportClass)
    Private findSizeGirderNames As New List(Of String)
    ''' <summary>
    ''' Girders grouped under a "name\spans\" key, filled by SetPosBzBySameGirder for names listed
    ''' in findSizeGirderNames.
    ''' </summary>
    Private findGirders As New Dictionary(Of String, List(Of Girder))
    Public m_GirderDataList As New List(Of GirderGroupDataClass)
    Public m_NoUseGirders As New List(Of Girder)
    Private defaultName As String

    ''' <summary>
    ''' The Double limits go through CInt, which rounds to the nearest integer, so 1000.4 becomes
    ''' 1000 and 100.5 becomes 100 (ties go to even). The input lists are stored by reference, so
    ''' later steps work on the caller's GirderData lists.
    ''' </summary>
    Public Sub Init(GirderData As GirderRebarDataClass, Optional minWidth As Double = 100, Optional maxWidth As Double = 600, Optional size As Double = 1000, Optional IsChangeNoName As Boolean = False, Optional cptclass_name As String = "次梁", Optional defaultName As String = "")
        bzTextList = GirderData.bzTextList
        bzLineList = GirderData.bzLineList
        graphyObjList = GirderData.graphyObjList
        PoleGraphsList = GirderData.PoleGraphsList
        nameKeyDic = GirderData.NameKeyDic
        Me.size = CInt(size)
        Me.minWidth = CInt(minWidth)
        Me.maxWidth = CInt(maxWidth)
        Me.IsChangeNoName = IsChangeNoName
        Me.cptclass_name = cptclass_name
        Me.defaultName = defaultName
    End Sub

    ''' <summary>
    ''' Empties only the per-run working lists; bncol, onlynamebncol, the girder result lists,
    ''' findGirders and findSizeGirderNames are not touched here.
    ''' </summary>
    Private Sub DataClear()
        lbzlineList.Clear()
        lbzArcList.Clear()
        lbztextList.Clear()
        LbzNameList.Clear()
        posSizeBZList.Clear()
        offsetList.Clear()
        otherBzList.Clear()
        lineShapeList.Clear()
        arcShapes.Clear()
    End Sub
    ''' <summary>
    ''' Return container for ComGirder; it holds the four lists it is given, not copies of them.
    ''' </summary>
    Public Class GirderRecognitionDataClass
        Public linelastCol As List(Of Girder)
        Public noSizeLineCol As List(Of Girder)
        Public arcLastcol As List(Of ArcGirder)
        Public ArcNoSizeCol As List(Of ArcGirder)
        Public Sub New(ByVal _linelastCol As List(Of Girder), ByVal noSizeLineCol As List(Of Girder), ByVal arcLastcol As List(Of ArcGirder), ByVal ArcNoSizeCol As List(Of ArcGirder))
            Me.linelastCol = _linelastCol
            Me.noSizeLineCol = noSizeLineCol
            Me.arcLastcol = arcLastcol
            Me.ArcNoSizeCol = ArcNoSizeCol
        End Sub
    End Class
    ''' <summary>
    ''' Each step below reads what the previous ones left in the fields. The annotation texts and
    ''' lines are parsed first, then matched to graphics through the quad tree, then given missing
    ''' sizes from same-name annotations, and only after that are girders built and merged.
    ''' </summary>
    Public Function ComGirder() As GirderRecognitionDataClass
        Dim linelastCol1 As New List(Of Girder)
        Dim noSizeLineCol1 As New List(Of Girder)
        Dim arcLastcol1 As New List(Of ArcGirder)
        Dim ArcNoSizeCol1 As New List(Of ArcGirder)

        DataClear()

        For Each bz In bzTextList
            LbzAnalysis(bz)
        Next


        For Each line In bzLineList
            LbzAnalysis(line)
        Next

        For Each graphy In graphyObjList
            GraphicsAdd(graphy)
        Next

        QuadTreeMethod(bncol, onlynamebncol)

        GetNonSizeBZByCuBz(bncol, onlynamebncol)

        FindSizeBySameName(bncol, onlynamebncol)

        ' Joins each annotation's lines whose ends meet (tolerance 1), so that the girder builders
        ' see continuous lines.
        For Each _lbz In bncol
            CADCommGraphyClass.ConnectJoinLineIsSamePoint(_lbz.LineList, 1)
        Next
        For Each _lbz In onlynamebncol
            CADCommGraphyClass.ConnectJoinLineIsSamePoint(_lbz.LineList, 1)
        Next
        Dim AllArcGirderList As New List(Of ArcGirder)
        GetArcGirder(AllArcGirderList)

        Dim AlllineGirderList As New List(Of Girder)
        ' The quad tree returned by the line-girder builder is kept in the field for later
        ' lookups.
        LineQuadTree = GetGirderLineGraphy(AlllineGirderList, AllArcGirderList)
        ' Each offset annotation's own text object is added to its text list, so the 1000-unit
        ' search in lineSelectOffsetText also sees it.
        For Each offsetBz In offsetList
            offsetBz.comtext.textObjList.Add(offsetBz.comtext.textObj)
        Next
        lineSelectOffsetText(offsetList, AllArcGirderList, 1000)
        lineSelectOffsetText(offsetList, AlllineGirderList, 1000)
        GirderRecognition(AlllineGirderList, AllArcGirderList)
        ' This must follow GirderRecognition, because it reads linelastcol, the list that
        ' recognition fills.
        SetPosBzBySameGirder()
        ArcGirderSelectArcLastCol(AllArcGirderList)
        If IsChangeNoName Then
            GetnoNameLine()
        End If
        ' linelastCol1 receives the split segments of linelastcol; the other three results are the
        ' instance's own lists, shared with the returned object.
        AddGirderLine(linelastCol1)
        ConnectGirder(linelastCol1)
        ConnectArcGirder(arcLastcol)
        If IsChangeNoName Then
            ConnectGirder(noSizeLineCol)
            ConnectArcGirder(ArcNoSizeCol)
        End If
        noSizeLineCol1 = noSizeLineCol
        arcLastcol1 = arcLastcol
        ArcNoSizeCol1 = ArcNoSizeCol
        Dim result As New GirderRecognitionDataClass(linelastCol1, noSizeLineCol1, arcLastcol1, ArcNoSizeCol1)
        Return result
    End Function


    ''' <summary>
    ''' 次梁标注相同的梁段 标注一致，为实现这一目标，将截面尺寸或偏移值不同的梁段标注统一为同一组中第一个有标注的梁段的标注
    ''' </summary>
    Private Sub SetPosBzBySameGirder()
        ''按照规则名和跨数进行分组
        For Each curGirder In Me.linelastcol
            ' The key joins the annotation name and the span text with "\"; girders are grouped
            ' only when their key is listed in findSizeGirderNames.
            Dim findKey = curGirder.lbz.name + "\" + curGirder.lbz.SpansStr + "\"
            If findSizeGirderNames.Contains(findKey) Then
                If Not findGirders.ContainsKey(findKey) Then
                    Dim classList = New List(Of Girder)
                    classList.Add(curGirder)
                    findGirders.Add(findKey, classList)
                Else
                    findGirders(findKey).Add(curGirder)
                End If
            End If
        Next
        For Each girders In findGirders.Values '筛选出符合一定规则的次梁
            Dim countDic As New Dictionary(Of Integer, List(Of Girder)) '保存第几跨的梁段
            For Each curGirder In girders
                ' Within one name group, the girders are bucketed by groupId, with one bucket for
                ' each recognised run of spans.
                If Not countDic.ContainsKey(curGirder.groupId) Then
                    countDic.Add(curGirder.groupId, New Girder() {curGirder}.ToList())
                Else
                    countDic(curGirder.groupId).Add(curGirder)
                End If
            Next
            For I = 0 To countDic.Count - 1
                Dim tempGirders = countDic.ElementAt(I).Value
                ' The reference girder pGirder is the first mainGirder after OrderGirder sorts the
                ' bucket; a bucket with no mainGirder is skipped as a source.
                OrderGirder(tempGirders)
                Dim pGirder As Girder = Nothing
                For J = 0 To tempGirders.Count - 1
                    Dim curGirder = tempGirders.Item(J)
                    If curGirder.mainGirder Then
                        pGirder = curGirder
                        Exit For
                    End If
                Next
                If IsNothing(pGirder) Then
                    Continue For
                End If
                For K = I + 1 To countDic.Count - 1
                    Dim tempGirders1 = countDic.ElementAt(K).Value
                    OrderGirder(tempGirders1)
                    ' Buckets are compared position by position, and only when they hold the same
                    ' number of segments.
                    If tempGirders1.Count = tempGirders.Count Then
                        For L = 0 To tempGirders1.Count - 1
                            Dim girder1 = tempGirders.Item(L)
                            Dim girder2 = tempGirders1.Item(L)
                            Dim lbz1 As Lbz = girder1.lbz
                            Dim lbz2 As Lbz = girder2.lbz
                            ' Whichever segment differs from the reference size passes its size to
                            ' the segment that still has the reference size. Example: reference
                            ' 200x500, lbz1 250x600, lbz2 200x500 gives lbz2 250x600. When both
                            ' segments match the reference or both differ, nothing changes.
                            If (lbz1.width <> pGirder.lbz.width OrElse lbz1.higth <> pGirder.lbz.higth) AndAlso (lbz2.width = pGirder.lbz.width AndAlso lbz2.higth = pGirder.lbz.higth) Then
                                lbz2.width = lbz1.width
                                lbz2.higth = lbz1.higth
                                tempGirders1(L).lbz = lbz2
                            ElseIf (lbz2.width <> pGirder.lbz.width OrElse lbz2.higth <> pGirder.lbz.higth) AndAlso (lbz1.width = pGirder.lbz.width AndAlso lbz1.higth = pGirder.lbz.higth) Then
                                lbz1.width = lbz2.width
                                lbz1.higth = lbz2.higth
                                tempGirders(L).lbz = lbz1
                            End If
                            ' The offset value is unified independently of the size, by the same
                            ' rule.
                            If lbz1.offsetValue <> pGirder.lbz.offsetValue AndAlso lbz2.offsetValue = pGirder.lbz.offsetValue Then
                                lbz2.offsetValue = lbz1.offsetValue
                                tempGirders1(L).lbz = lbz2
                            ElseIf lbz2.offsetValue <> pGirder.lbz.offsetValue AndAlso lbz1.offsetValue = pGirder.lbz.offsetValue Then
                                lbz1.offsetValue = lbz2.offsetValue
                                tempGirders(L).lbz = lbz1
                            End If

                        Next
                    End If

                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' Merges girders that IsSameGirder accepts and whose ends meet within size units (1000 by
    ''' default). A girder with lbz.num = 1 and bn False is never used as the merge target, though
    ''' it can still be absorbed into another girder.
    ''' </summary>
    Private Sub ConnectGirder(ByRef GirderCol As List(Of Girder))
        Dim minLen As Double = size
        Dim coll As New Microsoft.VisualBasic.Collection

        Dim Index As Integer = 0
        While Index <= GirderCol.Count - 1
            Dim girder1 As Girder = GirderCol(Index)
            If girder1.lbz.num = 1 Then
                If girder1.bn = False Then
                    Index += 1
                    Continue While
                End If
            End If

            ' The side lines must be sorted so that the last line of girder1 and the first line of
            ' girder2 are the facing ends.
            OrderClass.GirderLineSort(girder1.llist0)
            OrderClass.GirderLineSort(girder1.llist1)

            Dim index1 As Integer = 0
            While index1 <= GirderCol.Count - 1
                If index1 = Index Then index1 += 1 : Continue While
                Dim girder2 As Girder = GirderCol(index1)
                ' IsSameGirder may swap girder1's two side lists so that side 0 of both girders
                ' lie on one line, which the side-0 comparison below relies on.
                If IsSameGirder(girder1, girder2) = False Then
                    index1 += 1
                    Continue While
                End If

                OrderClass.GirderLineSort(girder2.llist0)
                OrderClass.GirderLineSort(girder2.llist1)

                Dim line1 As GirderLineShape = girder1.llist0(girder1.llist0.Count - 1)
                Dim line2 As GirderLineShape = girder2.llist0(0)

                Dim ptList1(3) As PointDouble
                ptList1(0) = line1.Pt1
                ptList1(1) = line1.pt2
                ptList1(2) = line2.Pt1
                ptList1(3) = line2.pt2
                ' After the four end points are ordered, entries 1 and 2 are the inner ends of the
                ' two segments; if these are within minLen of each other, the gap is bridged.
                OrderClass.PtOrder2(ptList1, 2)
                If CADComponentMath.IsSamePoint(ptList1(1), ptList1(2), minLen) = True Then
                    ' The lines of girder2 are copied into girder1 as new shapes, so girder1 now
                    ' spans both segments.
                    For Each le In girder2.llist0
                        girder1.llist0.Add(CreateGirderLineShape(le))
                    Next
                    For Each le In girder2.llist1
                        girder1.llist1.Add(CreateGirderLineShape(le))
                    Next
                    OrderClass.GirderLineSort(girder1.llist0)
                    OrderClass.GirderLineSort(girder1.llist1)
                    Dim ptList(3) As PointDouble
                    ptList(0) = DirectCast(girder1.llist0(0), GirderLineShape).Pt1
                    ptList(1) = DirectCast(girder1.llist0(girder1.llist0.Count - 1), GirderLineShape).pt2
                    ptList(2) = DirectCast(girder1.llist1(0), GirderLineShape).Pt1
                    ptList(3) = DirectCast(girder1.llist1(girder1.llist1.Count - 1), GirderLineShape).pt2

                    ' Each edge's end point is moved by half the width toward the opposite edge,
                    ' and the center line runs from the first to the last of the re-ordered
                    ' points.
                    ComponentMath.MoveByCross(ptList(0), ptList(1), CInt(girder1.lbz.width / 2), ptList(2))
                    ComponentMath.MoveByCross(ptList(2), ptList(3), CInt(girder1.lbz.width / 2), ptList(0))
                    OrderClass.PtOrder(ptList, 2)
                    girder1.CenterLine = LayerObjectClass.ConstructGraphy(ptList(0), ptList(3))

                    girder1.SupportList.AddRange(girder2.SupportList)

                    ' Index -= 1 cancels the Index += 1 below, so the slot at Index is scanned
                    ' again; when girder2 came after girder1, that slot still holds the grown
                    ' girder1, so it can absorb further segments.
                    GirderCol.RemoveAt(index1)
                    Index -= 1
                    Exit While
                End If

                ' If the side-0 ends do not meet, the same test is repeated on the side-1 lines,
                ' with the same merge.
                line1 = girder1.llist1(girder1.llist1.Count - 1)
                line2 = girder2.llist1(0)
                ptList1(0) = line1.Pt1
                ptList1(1) = line1.pt2
                ptList1(2) = line2.Pt1
                ptList1(3) = line2.pt2
                OrderClass.PtOrder2(ptList1, 2)
                If CADComponentMath.IsSamePoint(ptList1(1), ptList1(2), minLen) = True Then
                    For Each le In girder2.llist0
                        girder1.llist0.Add(CreateGirderLineShape(le))
                    Next
                    For Each le In girder2.llist1
                        girder1.llist1.Add(CreateGirderLineShape(le))
                    Next
                    OrderClass.GirderLineSort(girder1.llist0)
                    OrderClass.GirderLineSort(girder1.llist1)
                    Dim ptList(3) As PointDouble
                    ptList(0) = DirectCast(girder1.llist0(0), GirderLineShape).Pt1
                    ptList(1) = DirectCast(girder1.llist0(girder1.llist0.Count - 1), GirderLineShape).pt2
                    ptList(2) = DirectCast(girder1.llist1(0), GirderLineShape).Pt1
                    ptList(3) = DirectCast(girder1.llist1(girder1.llist1.Count - 1), GirderLineShape).pt2


                    ComponentMath.MoveByCross(ptList(0), ptList(1), CInt(girder1.lbz.width / 2), ptList(2))
                    ComponentMath.MoveByCross(ptList(2), ptList(3), CInt(girder1.lbz.width / 2), ptList(0))
                    OrderClass.PtOrder(ptList, 2)
                    girder1.CenterLine = LayerObjectClass.ConstructGraphy(ptList(0), ptList(3))
                    girder1.SupportList.AddRange(girder2.SupportList)
                    GirderCol.RemoveAt(index1)
                    Index -= 1
                    Exit While
                End If

                index1 += 1
            End While

            Index += 1
        End While
    End Sub

    ''' <summary>
    ''' Arc version of ConnectGirder: arcs on the same circle whose end points come within size
    ''' units of each other are merged into one arc on girder1's center and radius.
    ''' </summary>
    Private Sub ConnectArcGirder(ByRef GirderCol As List(Of ArcGirder))
        Dim minLen As Double = size
        Dim coll As New Microsoft.VisualBasic.Collection

        Dim Index As Integer = 0
        While Index <= GirderCol.Count - 1
            Dim girder1 As ArcGirder = GirderCol(Index)
            If girder1.lbz.num = 1 Then
                If girder1.bn = False Then
                    Index += 1
                    Continue While
                End If
            End If
            Dim index1 = 0
            While index1 <= GirderCol.Count - 1
                If index1 = Index Then index1 += 1 : Continue While
                Dim girder2 As ArcGirder = GirderCol(index1)
                If IsSameArcGirder(girder1, girder2) = False Then
                    index1 += 1
                    Continue While
                End If
                Dim pt1 As New PointDouble
                Dim pt2 As New PointDouble
                girder1.arcCenterObj.GetBegEndPoint(pt1, pt2)
                Dim pt3 As New PointDouble
                Dim pt4 As New PointDouble
                girder2.arcCenterObj.GetBegEndPoint(pt3, pt4)
                ' The value is the smallest distance between the two end-point segments, despite
                ' its name; merging happens only when it is below minLen.
                Dim maxLen = ComponentMath.GetSectToSectMinLen(pt3, pt4, pt1, pt2)
                If maxLen < minLen Then
                    Dim angList As New List(Of Double)
                    angList.Add(girder1.startang)
                    angList.Add(girder1.endAng)
                    angList.Add(girder2.startang)
                    angList.Add(girder2.endAng)
                    ' The new span runs from the smallest to the largest of the four angles.
                    ' Example: 0–30 and 32–60 give 0–60.
                    angList.Sort()
                    girder1.arcCenterObj = CType(LayerObjectClass.ConstructGraphy1(girder1.originpt, girder1.radius, angList(0), angList(angList.Count - 1)), ArcBlock)
                    girder1.endAng = angList(angList.Count - 1)
                    girder1.startang = angList(0)
                    girder1.SupportList.AddRange(girder2.SupportList)

                    GirderCol.RemoveAt(index1)
                    Index -= 1
                    Exit While
                End If
                index1 += 1
            End While
            Index += 1
        End While
    End Sub

    ''' <summary>
    ''' Two girders match when their name, width, height and offset are equal and the first lines of
    ''' their sides are collinear (tolerances 1 and 3), either side 0 with side 0 or crossed.
    ''' </summary>
    Private Function IsSameGirder(ByRef girder1 As Girder, ByRef girder2 As Girder) As Boolean
        If girder1.lbz.name <> girder2.lbz.name Then Return False
        If girder1.lbz.width <> girder2.lbz.width Then Return False
        If girder1.lbz.higth <> girder2.lbz.higth Then Return False
        If girder1.lbz.offsetValue <> girder2.lbz.offsetValue Then Return False
        Dim line1 As GirderLineShape
        Dim line2 As GirderLineShape
        Dim line3 As GirderLineShape
        Dim line4 As GirderLineShape
        line1 = girder1.llist0(0)
        line2 = girder1.llist1(0)
        line3 = girder2.llist0(0)
        line4 = girder2.llist1(0)
        If CADComponentMath.IsOnTheSameLine(line1.Pt1, line1.pt2, line3.Pt1, line3.pt2, 1, 3) = True Then
            If CADComponentMath.IsOnTheSameLine(line2.Pt1, line2.pt2, line4.Pt1, line4.pt2, 1, 3) = True Then
                Return True
            End If
        End If

        If CADComponentMath.IsOnTheSameLine(line1.Pt1, line1.pt2, line4.Pt1, line4.pt2, 1, 3) = True Then
            If CADComponentMath.IsOnTheSameLine(line2.Pt1, line2.pt2, line3.Pt1, line3.pt2, 1, 3) = True Then
                ' In the crossed case, girder1's side lists are swapped so that the callers can
                ' always pair llist0 with llist0; because of this, the method changes its
                ' argument.
                Dim tem As ArrayList = girder1.llist0
                girder1.llist0 = girder1.llist1
                girder1.llist1 = tem
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same annotation checks as IsSameGirder, after which the two center arcs must lie on the same
    ''' line or arc.
    ''' </summary>
    Private Function IsSameArcGirder(ByRef girder1 As ArcGirder, ByRef girder2 As ArcGirder) As Boolean
        If girder1.lbz.name <> girder2.lbz.name Then Return False
        If girder1.lbz.width <> girder2.lbz.width Then Return False
        If girder1.lbz.higth <> girder2.lbz.higth Then Return False
        If girder1.lbz.offsetValue <> girder2.lbz.offsetValue Then Return False
        If ComponentMath.IsOnSameLineOrArc(girder1.arcCenterObj, girder2.arcCenterObj) = True Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Builds a new shape from the angle, id, line object and end points only; other members of the
    ''' shape keep their defaults.
    ''' </summary>
    Private Function CreateGirderLineShape(ByVal le As GirderLineShape) As GirderLineShape
        Dim gs As New GirderLineShape
        gs.Angle = le.Angle
        gs.id = le.id
        gs.lineObj = le.lineObj
        gs.Pt1 = le.Pt1
        gs.pt2 = le.pt2
        Return gs
    End Function
    Private Sub AddGirderLine(lineCol As List(Of Girder))
        For Each curGirder In Me.linelastcol
            ' When no width was read, it is taken as the distance from side 1's first start point
            ' to side 0's first line, e.g. 250 for edges 250 apart; if that distance is still 0,
            ' the girder is dropped.
            If curGirder.lbz.width = 0 Then
                Dim lineShape1 = CType(curGirder.llist0(0), GirderLineShape)
                Dim lineShape2 = CType(curGirder.llist1(0), GirderLineShape)
                curGirder.lbz.width = CInt(ComponentMath.GetPtToLine(lineShape1.Pt1, lineShape1.pt2, lineShape2.Pt1))
                If curGirder.lbz.width = 0 Then
                    Continue For
                End If
            End If

            Dim coll As New Microsoft.VisualBasic.Collection
            ' GetGirders splits the two side lists into separate girders; pieces lacking lines on
            ' either side are skipped.
            GetGirders(coll, curGirder.llist0, curGirder.llist1)
            For Each gs As Girder In coll
                If gs.llist0.Count = 0 OrElse gs.llist1.Count = 0 Then Continue For
                LianTongGirder(gs.llist0)
                LianTongGirder(gs.llist1)
                ' Each piece takes the parent's supports, annotation, center line and groupId.
                gs.SupportList = curGirder.SupportList
                gs.lbz = curGirder.lbz
                gs.CenterLine = curGirder.CenterLine
                gs.groupId = curGirder.groupId
                lineCol.Add(gs)
            Next
        Next
    End Sub

End Class
