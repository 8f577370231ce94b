' Turns the candidate girder pieces found for a girder group into final straight girders,
' collected in linelastcol, and arc girders, collected in arcLastcol. GetSingleGirderData first
' checks that enough non-cantilever pieces were found, measured against a span count taken from
' each group girder's lbz. It then lets GetMainGirder pick a main piece and hands everything to
' AddGirder. AddGirder copies the main lbz onto every piece, resolves size and offset through
' GetGirderPosData, and calls GroupGirderLine to pair opposite side shapes into output girders.
' AddGirderData then emits the main girder itself. GetGirderByCommonSupport and
' GetCantileverGirder grow a group by following shared supports, and the output paths recurse into
' FoldGirder whenever one is present.
Imports BaseDataDefine
Imports CadLib
Imports CADCompTools
Imports CADEditorControl
Imports RebarChange.PublicClass

Partial Public Class ComGirderChangeClass

    ''' <summary>
    ''' 根据分类进行梁组连梁及区分弧段，当是钢筋较为复杂时需进行分类
    ''' </summary>
    Private Sub GroupGirderLine(ByRef girder As Girder, confirmGirder As Girder)

        ' Pairs each shape in confirmGirder.llist0 with a matching shape in llist1 and turns each
        ' pair into a new output girder. Both side lists first pass through LianTongGirder and
        ' ConnectJoinGirderLine, so the pairing below works on the lists as those calls leave
        ' them.
        LianTongGirder(confirmGirder.llist0)
        LianTongGirder(confirmGirder.llist1)
        ConnectJoinGirderLine(confirmGirder.llist0, confirmGirder.llist1)

        ' The center line's end points are shifted sideways by half the lbz width, once in each
        ' direction, to build the two boundary lines that every straight girder made here
        ' receives. For a width of 300 the lines sit 150 on either side of the center line.
        Dim ptstart, ptend As CadLib.PointDouble
        confirmGirder.CenterLine.GetBegEndPoint(ptstart, ptend)
        ' Two copies of the end points are needed because MoveByCross moves the points handed to
        ' it and returns nothing; the first pair moves by +width/2 and the second by -width/2.
        Dim confirmpt(1) As PointDouble
        confirmpt(0) = ptstart
        confirmpt(1) = ptend

        Dim confirmpt1(1) As PointDouble
        confirmpt1(0) = ptstart
        confirmpt1(1) = ptend

        GraphicsMathLib.ComponentMath.MoveByCross(confirmpt(0), confirmpt(1), confirmGirder.lbz.width / 2)
        GraphicsMathLib.ComponentMath.MoveByCross(confirmpt1(0), confirmpt1(1), -confirmGirder.lbz.width / 2)

        Dim confirmspan1Line1 = GraphicsMathLib.LayerObjectClass.ConstructGraphy(confirmpt(0), confirmpt(1))
        Dim confirmspan1Line2 = GraphicsMathLib.LayerObjectClass.ConstructGraphy(confirmpt1(0), confirmpt1(1))

        ' One SpanDataClass instance is built from the first span entry, so SpanDataList must hold
        ' at least one item. The same instance is added to every straight girder created in this
        ' call, so changing it through one girder changes it for all of them.
        Dim spandata As New SpanDataClass

        spandata.SupportList = confirmGirder.SpanDataList(0).SupportList

        spandata.GirderLine1 = confirmspan1Line1
        spandata.GirderLine2 = confirmspan1Line2
        spandata.Width = confirmGirder.SpanDataList(0).Width
        spandata.Height = confirmGirder.SpanDataList(0).Height

        Dim m As Integer = 0
        Dim n As Integer = 0
        ' The branch is chosen by the type of the main girder's first llist0 shape, so
        ' girder.llist0 must not be empty. The two branches differ only in whether the new
        ' girder's size is overwritten always or only when it differs from girder.lbz.
        If TypeOf (girder.llist0(0)) Is PublicClass.GirderLineShape Then
            Dim ls1 As PublicClass.GirderLineShape = CType(girder.llist0(0), PublicClass.GirderLineShape)
            Dim ls2 As PublicClass.GirderLineShape = CType(girder.llist1(0), PublicClass.GirderLineShape)
            ' m advances only when no partner was found, because a successful pair removes element
            ' m and shifts the next shape into that index. Example: with llist0 = [A, B] and A
            ' paired, B becomes index 0 and is examined next without m changing.
            While (m <= confirmGirder.llist0.Count - 1)
                Dim gsObj As PublicClass.GirderShape = CType(confirmGirder.llist0(m), PublicClass.GirderShape)
                Dim lined = False
                n = 0
                If TypeOf (gsObj) Is PublicClass.GirderLineShape Then
                    Dim gsl = CType(gsObj, PublicClass.GirderLineShape)
                    While (n <= confirmGirder.llist1.Count - 1)
                        Dim gsObjc As PublicClass.GirderShape = CType(confirmGirder.llist1(n), PublicClass.GirderShape)
                        If TypeOf (gsObjc) Is PublicClass.GirderLineShape Then
                            Dim gsLc = CType(gsObjc, PublicClass.GirderLineShape)
                            ' A line pair needs LineProjectionline with a tolerance of 1 to
                            ' succeed. Non-matching llist1 shapes are skipped and stay available
                            ' for later llist0 shapes.
                            If CADComponentMath.LineProjectionline(gsl.Pt1, gsl.pt2, gsLc.Pt1, gsLc.pt2, 1) = False Then
                                n = n + 1
                                Continue While
                            End If
                            ' Every output girder gets the two offset boundary lines rather than
                            ' the matched shapes, so the matched pair only decides whether a
                            ' girder is created, not its geometry.
                            Dim giredinnew1 As New Girder
                            giredinnew1.bn = girder.bn
                            giredinnew1.CenterLine = confirmGirder.CenterLine
                            giredinnew1.llist0 = New ArrayList
                            giredinnew1.llist1 = New ArrayList
                            giredinnew1.llist0.Add(GetGirderLineShape(confirmspan1Line1))
                            giredinnew1.llist1.Add(GetGirderLineShape(confirmspan1Line2))

                            giredinnew1.lbz = girder.lbz
                            giredinnew1.mainGirder = confirmGirder.mainGirder

                            ' The lbz size is overwritten from the first span entry only when its
                            ' height or width differs from the main girder's lbz.
                            If confirmGirder.SpanDataList(0).Height <> girder.lbz.higth OrElse confirmGirder.SpanDataList(0).Width <> girder.lbz.width Then
                                giredinnew1.lbz.width = confirmGirder.SpanDataList(0).Width
                                giredinnew1.lbz.higth = confirmGirder.SpanDataList(0).Height
                            End If

                            giredinnew1.SpanDataList.Add(spandata)
                            giredinnew1.SupportList.AddRange(confirmGirder.SupportList) '对于相同的支座，位置一定相同，无需赋值
                            giredinnew1.groupId = girder.groupId
                            linelastcol.Add(giredinnew1)
                            ' Both matched shapes are removed so neither is paired again. Whatever
                            ' is still in the two lists after the loop had no partner.
                            confirmGirder.llist1.RemoveAt(n)
                            confirmGirder.llist0.RemoveAt(m)
                            lined = True
                            Exit While
                        End If
                        n = n + 1
                    End While

                ElseIf TypeOf (gsObj) Is PublicClass.GirderArcShape Then
                    Dim arc As PublicClass.GirderArcShape = CType(gsObj, PublicClass.GirderArcShape)
                    ' Arc shapes are paired only when the center line is an ArcBlock; otherwise
                    ' the arc is skipped and left in llist0.
                    If TypeOf (confirmGirder.CenterLine) IsNot CadLib.ArcBlock Then
                        m += 1
                        Continue While
                    End If
                    While (n <= confirmGirder.llist1.Count - 1)
                        Dim gs As PublicClass.GirderShape = CType(confirmGirder.llist1(n), PublicClass.GirderShape)
                        If TypeOf (gs) Is PublicClass.GirderArcShape Then
                            Dim arc1 As PublicClass.GirderArcShape = CType(gs, PublicClass.GirderArcShape)
                            ' An arc pair is accepted when ArcProjectionArc returns True. Unlike
                            ' the straight case, the matched arcs themselves become arcObj1 and
                            ' arcObj2.
                            If ArcProjectionArc(arc, arc1) Then
                                Dim arc2 As New ArcGirder
                                arc2.arcCenterObj = confirmGirder.CenterLine
                                arc2.arcObj1 = arc
                                arc2.arcObj2 = arc1
                                arc2.bn = girder.bn

                                arc2.lbz = girder.lbz
                                arc2.mainGirder = confirmGirder.mainGirder
                                ' The angle range is mirrored and swapped. startang 30 and endAng
                                ' 90 become startang 270 and endAng 330, the same 360-minus
                                ' conversion AddGirderData uses.
                                arc2.endAng = 360 - confirmGirder.startang
                                arc2.startang = 360 - confirmGirder.endAng
                                arc2.radius = confirmGirder.radius
                                arc2.originpt = confirmGirder.originpt
                                arc2.SupportList.AddRange(confirmGirder.SupportList)
                                arc2.groupId = girder.groupId
                                arcLastcol.Add(arc2)
                                confirmGirder.llist1.RemoveAt(n)
                                confirmGirder.llist0.RemoveAt(m)
                                lined = True
                                Exit While
                            End If
                        End If
                        n = n + 1
                    End While
                End If
                If lined Then
                Else
                    m += 1
                End If
            End While
        Else
            ' Same pairing loop as above, except that the lbz width and height are always taken
            ' from the first span entry.
            While (m <= confirmGirder.llist0.Count - 1)
                Dim shape As PublicClass.GirderShape = CType(confirmGirder.llist0(m), PublicClass.GirderShape)
                Dim lined = False
                n = 0
                If TypeOf shape Is PublicClass.GirderLineShape Then
                    Dim ls = CType(shape, PublicClass.GirderLineShape)
                    While (n <= confirmGirder.llist1.Count - 1)
                        Dim shape1 As PublicClass.GirderShape = CType(confirmGirder.llist1(n), PublicClass.GirderShape)
                        If TypeOf shape1 Is PublicClass.GirderLineShape Then
                            Dim ls1 = CType(shape1, PublicClass.GirderLineShape)
                            If CADComponentMath.LineProjectionline(ls.Pt1, ls.pt2, ls1.Pt1, ls1.pt2, 1) = False Then
                                n = n + 1
                                Continue While
                            End If

                            Dim giredinnew1 As New Girder
                            giredinnew1.bn = girder.bn

                            giredinnew1.mainGirder = confirmGirder.mainGirder
                            giredinnew1.CenterLine = confirmGirder.CenterLine
                            giredinnew1.llist0 = New ArrayList
                            giredinnew1.llist1 = New ArrayList
                            giredinnew1.llist0.Add(GetGirderLineShape(confirmspan1Line1))
                            giredinnew1.llist1.Add(GetGirderLineShape(confirmspan1Line2))

                            giredinnew1.lbz = girder.lbz
                            giredinnew1.lbz.width = confirmGirder.SpanDataList(0).Width  '获取梁大小范围
                            giredinnew1.lbz.higth = confirmGirder.SpanDataList(0).Height
                            giredinnew1.SpanDataList.Add(spandata)
                            giredinnew1.SupportList.AddRange(confirmGirder.SupportList) '对于相同的支座，则位置一定相同，无需复制只是引用
                            giredinnew1.groupId = girder.groupId
                            linelastcol.Add(giredinnew1)

                            confirmGirder.llist1.RemoveAt(n)
                            confirmGirder.llist0.RemoveAt(m)

                            lined = True
                            Exit While
                        End If
                        n = n + 1

                    End While
                ElseIf TypeOf (shape) Is PublicClass.GirderArcShape Then
                    If TypeOf confirmGirder.CenterLine IsNot CadLib.ArcBlock Then
                        m += 1
                        Continue While
                    End If
                    Dim arc As PublicClass.GirderArcShape = CType(shape, PublicClass.GirderArcShape)
                    While (n <= confirmGirder.llist1.Count - 1)
                        Dim shape1 As PublicClass.GirderShape = CType(confirmGirder.llist1(n), PublicClass.GirderShape)
                        If TypeOf shape1 Is PublicClass.GirderArcShape Then
                            Dim arc1 As PublicClass.GirderArcShape = CType(shape1, PublicClass.GirderArcShape)
                            If ArcProjectionArc(arc, arc1) Then
                                Dim arc2 As New ArcGirder
                                arc2.arcCenterObj = confirmGirder.CenterLine
                                arc2.arcObj1 = arc
                                arc2.arcObj2 = arc1
                                arc2.bn = girder.bn

                                arc2.lbz = girder.lbz
                                arc2.mainGirder = confirmGirder.mainGirder
                                arc2.endAng = 360 - confirmGirder.startang
                                arc2.startang = 360 - confirmGirder.endAng
                                arc2.radius = confirmGirder.radius
                                arc2.originpt = confirmGirder.originpt
                                arc2.SupportList.AddRange(confirmGirder.SupportList)
                                arc2.groupId = girder.groupId
                                arcLastcol.Add(arc2)

                                confirmGirder.llist1.RemoveAt(n)
                                confirmGirder.llist0.RemoveAt(m)
                                lined = True
                                Exit While
                            End If
                        End If
                        n = n + 1
                    End While
                End If
                If lined Then
                Else
                    m += 1
                End If
            End While

        End If

        ' Fold girders are processed recursively against the same main girder, so their pairs land
        ' in the same output collections with the same groupId.
        If confirmGirder.FoldGirder IsNot Nothing Then
            GroupGirderLine(girder, confirmGirder.FoldGirder)
        End If
    End Sub

    ''' <summary>
    ''' Moves girders from newGirderList into confirmGirderList when one of their first-span
    ''' supports matches a support already in allSupportList, either by equal SupportID or by
    ''' intersecting support graphics. The moved girder's supports are appended so later girders can
    ''' connect through them. When isEqual is set, the search stops once ksCount reaches lnumber.
    ''' When IsCantilever is set, cantilever girders are skipped. Duplicate SupportIDs are removed
    ''' at the end.
    ''' </summary>
    Private Sub GetGirderByCommonSupport(newGirderList As List(Of Girder), ByRef ksCount As Integer, lnumber As Integer,
                                         ByRef confirmGirderList As List(Of Girder), ByRef allSupportList As List(Of SupportClass),
                                         isEqual As Boolean, IsCantilever As Boolean)

        If newGirderList.Count = 0 Then Exit Sub
        Dim i As Integer = 0

        While i <= newGirderList.Count - 1
            ' This is checked before every candidate, so the loop stops as soon as the count
            ' reaches lnumber, even partway through the list.
            If isEqual AndAlso ksCount = lnumber Then

                Exit While
            End If

            Dim condirmofGirder1 As Girder = newGirderList(i)
            If IsCantilever AndAlso condirmofGirder1.IsCantilever Then
                i += 1
                Continue While
            End If
            Dim supportlist = condirmofGirder1.SpanDataList(0).SupportList
            For Each supportInfo In allSupportList
                Dim p = 0
                ' p is declared outside the loop, so after a full pass without Exit For it equals
                ' supportlist.Count. The check below therefore detects a match by p still lying
                ' inside the list range.
                For p = 0 To supportlist.Count - 1
                    Dim suppotGra = supportlist(p)
                    If supportInfo.SupportID = suppotGra.SupportID OrElse CADCommGraphyClass.TowGrapsIsIntersect(supportInfo.SupportGrap, suppotGra.SupportGrap) = True Then
                        Exit For
                    End If
                Next
                If p <= supportlist.Count - 1 Then
                    ' The first accepted girder adds an extra 1. A non-cantilever first girder
                    ' takes ksCount from 0 to 2, each later non-cantilever adds 1, and a
                    ' cantilever adds only that initial 1, and only if it comes first.
                    If ksCount = 0 Then
                        ksCount += 1
                    End If
                    If condirmofGirder1.IsCantilever = False Then
                        ksCount += 1
                    End If
                    confirmGirderList.Add(condirmofGirder1)
                    allSupportList.AddRange(supportlist) '对于相同的支座，则位置一定相同，无需复制只是引用
                    ' After removal the scan restarts from index 0, because the supports just
                    ' appended may now connect girders that were rejected earlier. Continue While
                    ' also leaves the For Each over allSupportList, which was just extended.
                    newGirderList.RemoveAt(i)
                    i = 0

                    Continue While
                End If
            Next
            i += 1
        End While

        ' Duplicates by SupportID are removed from the end backwards, keeping the earliest
        ' occurrence. Example: IDs [5, 7, 5] become [5, 7].
        For p = allSupportList.Count - 1 To 0 Step -1
            Dim supportGra = allSupportList(p)
            For k = p - 1 To 0 Step -1
                Dim gra = allSupportList(k)
                If supportGra.SupportID = gra.SupportID Then
                    allSupportList.RemoveAt(p)
                    Exit For
                End If
            Next k
        Next p
    End Sub

    ''' <summary>
    ''' For each girder of the group, looks for at most one piece in newGirderList that belongs to
    ''' it and moves that piece into mainGirderList, with the girder's lbz and mainGirder set. If
    ''' the girder's lbz.LineList has lines, a piece matches when any of those lines, extended by
    ''' 300, intersects any of the piece's side shapes. Otherwise a piece matches when a shape of
    ''' girder.llist0 and a shape of the piece pass LineProjetAndParallHalf with a tolerance of 2.
    ''' </summary>
    Private Sub GetMainGirder(GirderData As GirderGroupDataClass, newGirderList As List(Of Girder), mainGirderList As List(Of Girder))
        For i = 0 To GirderData.GirderList.Count - 1
            Dim girder As Girder = GirderData.GirderList(i)
            Dim isIntersection = False
            Dim gList As List(Of CadLib.GraphicsBlock) = girder.lbz.LineList
            If gList IsNot Nothing AndAlso gList.Count > 0 Then
                For j = 0 To newGirderList.Count - 1
                    Dim confirmGirder As Girder = newGirderList(j)
                    For Each lxObj In gList
                        ' When GetExtendLineArc returns Nothing, the original line is tested
                        ' without extension.
                        Dim extendLine = GraphicsMathLib.LayerObjectClass.GetExtendLineArc(lxObj, 300)
                        If extendLine Is Nothing Then
                            extendLine = lxObj
                        End If
                        Dim ptstart, ptend As PointDouble
                        extendLine.GetBegEndPoint(ptstart, ptend)

                        ' llist0 is searched before llist1, and a hit on either side marks the
                        ' whole piece.
                        For Each shape In confirmGirder.llist0
                            Dim obj As CadLib.GraphicsBlock = Nothing
                            If TypeOf (shape) Is PublicClass.GirderLineShape Then
                                obj = CType(shape, PublicClass.GirderLineShape).lineObj
                                If GraphicsMathLib.LayerObjectClass.IsIntersection(obj, extendLine) Then
                                    isIntersection = True
                                    Exit For
                                End If
                            ElseIf TypeOf (shape) Is PublicClass.GirderArcShape Then
                                obj = CType(shape, PublicClass.GirderArcShape).arcobj
                                If GraphicsMathLib.LayerObjectClass.IsIntersection(obj, extendLine) Then
                                    isIntersection = True
                                    Exit For
                                End If
                            End If
                        Next
                        If isIntersection Then
                            Exit For
                        End If
                        For Each shape In confirmGirder.llist1
                            Dim obj As CadLib.GraphicsBlock = Nothing
                            If TypeOf (shape) Is PublicClass.GirderLineShape Then
                                obj = CType(shape, PublicClass.GirderLineShape).lineObj
                                If GraphicsMathLib.LayerObjectClass.IsIntersection(obj, extendLine) Then
                                    isIntersection = True
                                    Exit For
                                End If
                            ElseIf TypeOf (shape) Is PublicClass.GirderArcShape Then
                                obj = CType(shape, PublicClass.GirderArcShape).arcobj
                                If GraphicsMathLib.LayerObjectClass.IsIntersection(obj, extendLine) Then
                                    isIntersection = True
                                    Exit For
                                End If
                            End If
                        Next

                        If isIntersection Then
                            Exit For
                        End If
                    Next
                    ' RemoveAt inside the For j loop is followed at once by Exit For, so the
                    ' shifted indices are never read. The next group girder starts a fresh scan of
                    ' the shortened list.
                    If isIntersection Then
                        confirmGirder.lbz = girder.lbz
                        confirmGirder.mainGirder = True
                        mainGirderList.Add(confirmGirder)
                        newGirderList.RemoveAt(j)
                        Exit For
                    End If
                Next
            Else

                For j = 0 To newGirderList.Count - 1
                    Dim confirmGirder As Girder = newGirderList(j)
                    For Each shape In girder.llist0

                        Dim findGirderLine1 As CadLib.GraphicsBlock = Nothing
                        If TypeOf (shape) Is PublicClass.GirderLineShape Then

                            findGirderLine1 = CType(shape, PublicClass.GirderLineShape).lineObj
                        ElseIf TypeOf (shape) Is PublicClass.GirderArcShape Then
                            findGirderLine1 = CType(shape, PublicClass.GirderArcShape).arcobj
                        End If

                        Dim ptstart, ptend As PointDouble
                        ' findGirderLine1 is only set for line and arc shapes, so the side lists
                        ' are expected to hold just these two shape types.
                        findGirderLine1.GetBegEndPoint(ptstart, ptend)

                        For Each shape1 In confirmGirder.llist0
                            Dim findGirderLine2 As CadLib.GraphicsBlock = Nothing
                            If TypeOf (shape1) Is PublicClass.GirderLineShape Then
                                findGirderLine2 = CType(shape1, PublicClass.GirderLineShape).lineObj
                            ElseIf TypeOf (shape1) Is PublicClass.GirderArcShape Then
                                findGirderLine2 = CType(shape1, PublicClass.GirderArcShape).arcobj
                            End If
                            Dim ptstart2, ptend2 As PointDouble
                            findGirderLine2.GetBegEndPoint(ptstart2, ptend2)
                            ' Only the start and end points are compared here, so an arc shape is
                            ' judged by the chord between its ends.
                            If CADComponentMath.LineProjetAndParallHalf(ptstart, ptend, ptstart2, ptend2, 2) = False Then
                                Continue For
                            End If
                            isIntersection = True
                            Exit For
                        Next
                        If isIntersection Then
                            Exit For
                        End If
                        For Each shape1 In confirmGirder.llist1
                            Dim findGirderLine2 As CadLib.GraphicsBlock = Nothing
                            If TypeOf (shape1) Is PublicClass.GirderLineShape Then
                                findGirderLine2 = CType(shape1, PublicClass.GirderLineShape).lineObj
                            ElseIf TypeOf (shape1) Is PublicClass.GirderArcShape Then
                                findGirderLine2 = CType(shape1, PublicClass.GirderArcShape).arcobj
                            End If
                            Dim ptstart2, ptend2 As PointDouble
                            findGirderLine2.GetBegEndPoint(ptstart2, ptend2)
                            If CADComponentMath.LineProjetAndParallHalf(ptstart, ptend, ptstart2, ptend2, 2) = False Then
                                Continue For
                            End If
                            isIntersection = True
                            Exit For
                        Next

                        If isIntersection Then
                            Exit For
                        End If

                    Next
                    If isIntersection Then
                        confirmGirder.lbz = girder.lbz
                        confirmGirder.mainGirder = True
                        mainGirderList.Add(confirmGirder)
                        newGirderList.RemoveAt(j)
                        Exit For
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Attaches cantilever pieces from newGirderList to newGirderData through shared SupportIDs,
    ''' depending on whether girder.lbz.SpansStr contains 右 or 左 (右 is tested first). ConfirmGirder
    ''' is set when the group then holds exactly one cantilever for 右 or exactly two for 左. The
    ''' passed newGirderData is changed in place and also returned.
    ''' </summary>
    Private Function GetCantileverGirder(girder As Girder, newGirderList As List(Of Girder), newGirderData As GirderGroupDataClass) As GirderGroupDataClass
        If girder.lbz.SpansStr IsNot Nothing AndAlso girder.lbz.SpansStr.ToUpper.Contains("右") Then
            Dim ls As Integer = 0
            ' The list is walked backwards so that RemoveAt(j) does not shift pieces still to be
            ' visited. Each cantilever piece is tested against the group's current supports and
            ' taken at most once.
            For j = newGirderList.Count - 1 To 0 Step -1
                Dim iscantilever1 As Boolean = False
                If newGirderList(j).IsCantilever = False Then
                    Continue For
                End If
                Dim findGirder = newGirderList(j)
                For Each supportInfo In newGirderData.SupportList
                    For Each supportInfo1 In findGirder.SupportList
                        If supportInfo.SupportID = supportInfo1.SupportID Then
                            iscantilever1 = True
                            ' The support list being enumerated is extended here, so both loops
                            ' are left at once through Exit For and the iscantilever1 check before
                            ' enumeration moves on.
                            newGirderData.SupportList.AddRange(findGirder.SupportList)
                            newGirderData.GirderSpanDataList.Add(findGirder)
                            newGirderList.RemoveAt(j)
                            Exit For

                        End If
                    Next
                    If iscantilever1 Then
                        Exit For
                    End If
                Next

            Next
            For Each spanGirder In newGirderData.GirderSpanDataList
                If spanGirder.IsCantilever = False Then
                    Continue For
                End If
                ls += 1
            Next
            ' The count includes any cantilevers already in GirderSpanDataList before this call,
            ' not just those added here.
            If ls = 1 Then
                newGirderData.ConfirmGirder = True

            End If
        ElseIf girder.lbz.SpansStr IsNot Nothing AndAlso girder.lbz.SpansStr.ToUpper.Contains("左") Then
            Dim iscantilever = False
            Dim ls As Integer = 0
            Dim j = 0
            ' This is a While loop over a growing list: supports appended from a taken piece are
            ' visited later, so cantilevers chained support to support can all be collected. Each
            ' support pulls in at most one piece.
            While (j <= newGirderData.SupportList.Count - 1)
                iscantilever = False
                Dim support = newGirderData.SupportList(j)
                For k = newGirderList.Count - 1 To 0 Step -1
                    If newGirderList(k).IsCantilever = False Then
                        Continue For
                    End If
                    Dim findGirder = newGirderList(k)
                    For Each supportInfo In findGirder.SupportList
                        If support.SupportID = supportInfo.SupportID Then
                            newGirderData.SupportList.AddRange(findGirder.SupportList)
                            newGirderData.GirderSpanDataList.Add(findGirder)
                            newGirderList.RemoveAt(k)
                            iscantilever = True
                            Exit For
                        End If
                    Next
                    If iscantilever Then
                        Exit For
                    End If
                Next
                j += 1
            End While
            For Each spanGirder In newGirderData.GirderSpanDataList
                If spanGirder.IsCantilever = False Then
                    Continue For
                End If
                ls += 1
            Next
            If ls = 2 Then
                newGirderData.ConfirmGirder = True

            End If

        End If
        Return newGirderData
    End Function

    ''' <summary>
    ''' Returns False when newGirderList is empty, or when type is below 4 and the list holds fewer
    ''' non-cantilever pieces than the span count derived from GirderData. Otherwise it hands the
    ''' pieces to AddGirder and returns True.
    ''' </summary>
    Private Function GetSingleGirderData(GirderData As GirderGroupDataClass, ByRef newGirderList As List(Of Girder), ByRef girder As Girder, type As Integer) As Boolean
        Dim ls As Integer = 0
        ' The expected span count sums lbz.num over the group's girders, minus 1 when SpansStr
        ' contains 右 and minus 2 when it contains 左. Example: num 3 with 左 counts 1 and num 4 with
        ' 右 counts 3, for a total of 4.
        For l = GirderData.GirderList.Count - 1 To 0 Step -1
            Dim groupGirder As Girder = GirderData.GirderList(l)
            Dim lsgirder = 0
            lsgirder = groupGirder.lbz.num
            If groupGirder.lbz.SpansStr IsNot Nothing AndAlso groupGirder.lbz.SpansStr.ToUpper.Contains("右") Then
                lsgirder -= 1
            ElseIf groupGirder.lbz.SpansStr IsNot Nothing AndAlso groupGirder.lbz.SpansStr.ToUpper.Contains("左") Then
                lsgirder -= 2
            End If
            ls += lsgirder
        Next
        ' JudgeFoldBeam runs before counting, so the count below sees newGirderList as that call
        ' leaves it.
        JudgeFoldBeam(newGirderList)
        Dim lsnew = 0
        For Each newGirder In newGirderList
            If newGirder.IsCantilever Then
                Continue For
            End If
            lsnew += 1
        Next
        ' For type 4 and above, the span count check is skipped entirely.
        If type >= 4 Then
        Else
            If lsnew < ls Then
                Return False
            End If
        End If
        If newGirderList.Count > 0 Then
            Dim gj = 0
            Dim gc = 0
            For Each newGirder In newGirderList
                If newGirder.IsCantilever = False Then
                    gj += 1
                Else
                    gc += 1
                End If
            Next
            Dim newGirderList1 As New List(Of Girder)
            ' GetMainGirder removes any piece it picks from newGirderList, so AddGirder receives
            ' only the remaining pieces. Only the first picked piece becomes the main girder, and
            ' its lbz name objects are deleted instead of those of the passed girder.
            GetMainGirder(GirderData, newGirderList, newGirderList1)
            If newGirderList1.Count > 0 Then
                Dim GirderConfirm = newGirderList1(0)
                DeleteGirderNameObj(GirderData, GirderConfirm.lbz)
                AddGirder(GirderData, newGirderList, GirderConfirm)

            Else
                DeleteGirderNameObj(GirderData, girder.lbz)
                AddGirder(GirderData, newGirderList, girder)

            End If
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Gives each piece the main girder's lbz and matching span sizes, resolves size (mode 1) and
    ''' offset (mode 2) through GetGirderPosData, then splits the piece into output girders with
    ''' GroupGirderLine. The main girder is emitted last, through AddGirderData.
    ''' </summary>
    Private Sub AddGirder(GirderData As GirderGroupDataClass, ByRef newGirderList As List(Of Girder), ByRef mainGirder As Girder)
        ' The group id is set here, before any piece is grouped, because GroupGirderLine copies
        ' mainGirder.groupId onto every output girder it creates.
        mainGirder.groupId = GirderData.id
        For Each newGirder In newGirderList
            newGirder.groupId = GirderData.id

            newGirder.lbz = mainGirder.lbz
            If newGirder.FoldGirder IsNot Nothing Then
                newGirder.FoldGirder.lbz = mainGirder.lbz
            End If
            ' Span widths and heights are copied from lbz before the size lookup, so they already
            ' hold the main girder's dimensions if that lookup changes nothing.
            For Each spandata In newGirder.SpanDataList
                spandata.Width = newGirder.lbz.width
                spandata.Height = newGirder.lbz.higth
            Next

            ' When the size lookup returns False, lbz and the span sizes are reset to the main
            ' girder's values.
            If GetGirderPosData(GirderData.GirderSizeList, newGirder, 1) = False Then
                newGirder.lbz = mainGirder.lbz
                For Each spandata In newGirder.SpanDataList
                    spandata.Width = mainGirder.lbz.width
                    spandata.Height = mainGirder.lbz.higth
                Next
            End If
            GetGirderPosData(GirderData.GirderOffsetList, newGirder, 2)
            ' GroupGirderLine must run after sizes are settled, because it copies the first span
            ' entry's width and height into the output girders.
            GroupGirderLine(mainGirder, newGirder)
        Next
        AddGirderData(GirderData, mainGirder)
    End Sub

    ''' <summary>
    ''' Emits the main girder. Straight girders are cleaned, joined, sized and added to linelastcol,
    ''' while arc girders are rebuilt as an ArcGirder in arcLastcol. Either way, a FoldGirder is
    ''' processed recursively after its parent and with the parent's lbz.
    ''' </summary>
    Private Sub AddGirderData(GirderData As GirderGroupDataClass, mainGirder As Girder)
        mainGirder.groupId = GirderData.id
        If mainGirder.isArcGirder = False Then
            '连接梁构件线
            DeleLineByOver(mainGirder.llist0)
            ' DeleLineByOver runs on both side lists before the same joining calls that
            ' GroupGirderLine uses on pieces.
            DeleLineByOver(mainGirder.llist1)
            LianTongGirder(mainGirder.llist0)
            LianTongGirder(mainGirder.llist1)
            ConnectJoinGirderLine(mainGirder.llist0, mainGirder.llist1)
            If mainGirder.FoldGirder IsNot Nothing Then
                mainGirder.FoldGirder.lbz = mainGirder.lbz
            End If
            For Each spandata In mainGirder.SpanDataList
                spandata.Width = mainGirder.lbz.width
                spandata.Height = mainGirder.lbz.higth
            Next

            ' Span sizes are written from lbz both before and after the lookup, so when
            ' GetGirderPosData returns False the spans follow whatever lbz then holds.
            If GetGirderPosData(GirderData.GirderSizeList, mainGirder, 1) = False Then

                For Each spandata In mainGirder.SpanDataList
                    spandata.Width = mainGirder.lbz.width
                    spandata.Height = mainGirder.lbz.higth
                Next
            End If
            GetGirderPosData(GirderData.GirderOffsetList, mainGirder, 2)
            ' The girder is added after size and offset are resolved and before its fold girder,
            ' so the parent precedes the fold in linelastcol.
            linelastcol.Add(mainGirder)
            If mainGirder.FoldGirder IsNot Nothing Then
                AddGirderData(GirderData, mainGirder.FoldGirder)
            End If
        Else
            Dim arc As New ArcGirder

            Dim ang1, ang2 As Double
            ' The center arc is rebuilt from originpt and radius using the mirrored angles.
            ' startang 30 and endAng 90 give an arc from 270 to 330.
            ang1 = 360 - mainGirder.endAng
            ang2 = 360 - mainGirder.startang
            Dim arc1 = GraphicsMathLib.LayerObjectClass.ConstructGraphy1(mainGirder.originpt, mainGirder.radius, ang1, ang2)
            arc.arcCenterObj = arc1

            ' Only the first shape of each side list is used, and it must be a GirderArcShape for
            ' the cast to succeed. This path copies no SupportList onto the ArcGirder and does not
            ' call GetGirderPosData.
            arc.arcObj1 = CType(mainGirder.llist0(0), PublicClass.GirderArcShape)
            arc.arcObj2 = CType(mainGirder.llist1(0), PublicClass.GirderArcShape)
            arc.bn = mainGirder.bn

            arc.lbz = mainGirder.lbz
            arc.mainGirder = mainGirder.mainGirder
            arc.endAng = 360 - mainGirder.startang
            arc.startang = 360 - mainGirder.endAng
            arc.groupId = mainGirder.groupId
            arc.radius = mainGirder.radius
            arc.originpt = mainGirder.originpt
            arcLastcol.Add(arc)

            If mainGirder.FoldGirder IsNot Nothing Then
                mainGirder.FoldGirder.lbz = mainGirder.lbz
                AddGirderData(GirderData, mainGirder.FoldGirder)
            End If
        End If
    End Sub

End Class
