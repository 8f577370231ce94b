' Pairs drawn line segments into walls. Candidate lines come from the shared box line store
' mRecoLineArc.BoxLineArry. Two lines become a wall only when their spacing matches a known wall
' width. Lines that find no partner are handed back to the store through AddDel. GetGroupByPath,
' GetLinesByWall, GetLinesByPole and GetFuzzyLines collect the candidates, GetPricetionBeamEage1
' and FuzzyRecoWall do the pairing, and IsContainsWidth, IsWallSegment and JudgeTwoLinesCoincide
' are the tests each pairing applies. Walls go either into a collection the caller supplies or
' into mWallArray.
Imports RaldaZa

Namespace CxFmLib
Public MustInherit Class BaseWall
    Inherits RecoLineComponet
    ''' <summary>
    ''' Holds the wall layer name, which defaults to "墙", and a loose collection for drawing data.
    ''' </summary>
    Protected mDrawDataClass As New DrawDataClass
    ''' <summary>
    ''' The set of allowed wall widths; every pairing step asks it, through IsContainsWidth, whether
    ''' a measured spacing is a wall width.
    ''' </summary>
    Protected mWidthSet As New BelneVia.WidthArray
    ''' <summary>
    ''' Receives the walls found by FuzzyRecoWall. It also supplies the layer filter for
    ''' GetFuzzyLines and the span check used in FuzzyRecoWall.
    ''' </summary>
    Protected mWallArray As New WallArray
    Protected mFollowParam As FollowRecoWallParam


    Protected Class DrawDataClass

        Public Property WallLayer As String = "墙"
        Public Property mWallCol As New Collection
    End Class
#Region "是否包含此宽度"
    '是否包含此宽度
    Protected Function IsContainsWidth(ByVal inW As Double,
                                       ByRef reW As Integer
                                      ) As Boolean
        ' The matching tolerance is the project's recognition accuracy setting, so changing that
        ' parameter widens or narrows every width match. reW receives the matched width, and
        ' callers store it as the wall width.
        Dim wallAccuracy As Integer = m_DbM.ProjectDefaultDb.Parameter(RenraRio.DB.BuildParameter.RecongnizeAccuracy).AsInteger
        Return mWidthSet.Contains(inW, reW, wallAccuracy)
    End Function
#End Region
#Region "获取从存在的一个交点引出的直线段集合"
    ''' <summary>
    ''' Splits the lines met by a path into groups of two or more: first by GetGroupByXline, then by
    ''' layer, then by spacing. Any group left with a single line goes back to the box store,
    ''' because a wall needs two lines.
    ''' </summary>
    Protected Function GetGroupByPath(ByVal pathPl As MxDrawXLib.MxDrawPolyline,
                                ByVal listObj As List(Of BelneVia.Geometry.CxLine)
                                ) As Collection
        Dim reColObj = GetGroupByXline(pathPl, listObj)
        ' Returns Nothing only when the first grouping is empty. If every group is later
        ' discarded, an empty Collection is returned instead, so callers must handle both.
        If reColObj.Count = 0 Then Return Nothing
        Dim reColObjs = New Collection
        For Each l In reColObj
            Dim l1 = CType(l, List(Of BelneVia.Geometry.CxLine))
            If l1.Count < 2 Then
                mRecoLineArc.BoxLineArry.AddDel(l1)
                Continue For
            End If
            Dim reCol = GetGroupByLayer(l1)
            For Each l2 In reCol
                Dim l22 = CType(l2, List(Of BelneVia.Geometry.CxLine))
                If l22.Count < 2 Then
                    mRecoLineArc.BoxLineArry.AddDel(l22)
                    Continue For
                End If
                ' The lines are ordered as parallel lines before GetGroupByDist, which splits them
                ' using a gap limit of 800.
                BelneVia.Sort.OrderClass.OrderListParallelCxLine(l22)
                Dim reCol3 = GetGroupByDist(l22, 800)
                For Each l3 In reCol3
                    Dim l33 = CType(l3, List(Of BelneVia.Geometry.CxLine))
                    If l33.Count < 2 Then
                        mRecoLineArc.BoxLineArry.AddDel(l33)
                        Continue For
                    End If
                    reColObjs.Add(l33)
                Next
            Next
        Next
        Return reColObjs
    End Function
#End Region
#Region "获取区域内角度垂直于悦视的集合"
    ''' <summary>
    ''' Collects lines on the given layer whose angle differs from ang and that cross the polygon pl
    ''' with exactly one end inside it.
    ''' </summary>
    Protected Function GetLinesByWall(ByVal pl As MxDrawXLib.MxDrawPolyline, ByVal ang As Double, layer As String) As List(Of BelneVia.Geometry.CxLine)
        '处理邻墙线,得到与区域相交的区域内垂直于墙邻墙线集合
        Dim reList As New List(Of BelneVia.Geometry.CxLine)
        Dim l As Integer = 0
        '获得选择区域的包围框的坐标点集合
        Dim Pts = pl.GetBoundingBox2
        ' The store is queried by the polygon's bounding box only; exact containment is tested per
        ' line below. Each returned object is used as a CxLine.
        Dim tveList As List(Of BelneVia.Geometry.ApiObject) = mRecoLineArc.BoxLineArry.GetInsectBox(Pts.Item(0), Pts.Item(1))
        For Each xMo As BelneVia.Geometry.CxLine In tveList
            If xMo.Layer <> layer Then Continue For '只在快捷选择条件为输入墙层的直线才进行分组操作
            ' Lines parallel to ang, in either direction, within a tolerance of 1 are left
            ' untouched.
            If MxBase.MxMath.GeometryMath.IsSameOrInverseAngle(xMo.Angle, ang, 1) Then Continue For
            ' A line with both ends inside the region is erased without being returned, so it
            ' drops out of later recognition.
            If MxBase.MxMath.PolylineUtil.IsPointInPolygon(xMo.StartPt, pl) AndAlso MxBase.MxMath.PolylineUtil.IsPointInPolygon(xMo.EndPt, pl) Then
                '都在面域内 删除
                xMo.Erased()
            ElseIf MxBase.MxMath.PolylineUtil.IsPointInPolygon(xMo.StartPt, pl) OrElse MxBase.MxMath.PolylineUtil.IsPointInPolygon(xMo.EndPt, pl) Then
                'i处罗地直线段
                reList.Add(xMo)
                xMo.Erased()
            Else
                '完全不再面域内的直线跳过
                Continue For
            End If
        Next
        ' One crossing line cannot form a pair, so it is put back and Nothing is returned. With
        ' zero crossings an empty list is returned.
        If reList.Count = 1 Then
            mRecoLineArc.BoxLineArry.AddDel(reList(0))
            Return Nothing
        End If
        Return reList
    End Function
#End Region
#Region "获取区域内的共柱直线"
    ''' <summary>
    ''' Like GetLinesByWall, but with no layer or angle filter, and lines lying wholly inside the
    ''' region are collected too. When IsTagged is set, only tagged lines count.
    ''' </summary>
    Protected Function GetLinesByPole(ByVal pl As MxDrawXLib.MxDrawPolyline, ByVal IsTagged As Boolean) As List(Of BelneVia.Geometry.CxLine)
        '处理邻墙线,得到与区域相交的区域内垂直于墙邻墙线集合
        Dim reList As New List(Of BelneVia.Geometry.CxLine)
        Dim l As Integer = 0
        '获得选择区域的包围框的坐标点集合
        Dim Pts = pl.GetBoundingBox2
        Dim tveList As List(Of BelneVia.Geometry.ApiObject) = mRecoLineArc.BoxLineArry.GetInsectBox(Pts.Item(0), Pts.Item(1))
        For Each xMo As BelneVia.Geometry.CxLine In tveList
            If IsTagged AndAlso xMo.IsTageed = False Then Continue For '指定图元类型,跳过不符合条件的图元所在图层
            If MxBase.MxMath.PolylineUtil.IsPointInPolygon(xMo.StartPt, pl) OrElse MxBase.MxMath.PolylineUtil.IsPointInPolygon(xMo.EndPt, pl) Then
                'i处罗地直线段
                reList.Add(xMo)
                xMo.Erased()
            End If
        Next
        ' A lone line is put back and the list is cleared, so callers get an empty list here
        ' rather than Nothing.
        If reList.Count = 1 Then
            mRecoLineArc.BoxLineArry.AddDel(reList(0))
            reList.Clear()
        End If
        Return reList
    End Function
#End Region
#Region "根据端点的联通关系以及垂直关系，两垂线均连接时，判断成墙，一头连接生成的墙比另一头矮"
    ''' <summary>
    ''' 根据端点的联通关系以及垂直关系，两垂线均连接时，判断成墙，一头连接生成的墙比另一头矮
    ''' </summary>
    Protected Sub GetPricetionBeamEage1(ByVal listCXle As List(Of BelneVia.Geometry.CxLine), ByRef reCol As Microsoft.VisualBasic.Collection)
        ' Pairs lines into walls added to reCol, then returns every unpaired line to the box
        ' store.
        If listCXle.Count < 2 Then Exit Sub
        Dim j As Integer
        Dim i As Integer = 0
        Dim leshort As BelneVia.Geometry.CxLine
        Dim lelong As BelneVia.Geometry.CxLine
        Dim distance As Double
        Dim w As Integer
        Dim isFind As Boolean
        Dim len As Double
        ' First pass: pairs only lines of the same colour. The index i stays put after a match,
        ' because removing the pair shifts the next line into slot i.
        While i < listCXle.Count
            leshort = listCXle(i)
            j = i + 1
            isFind = False
            While j < listCXle.Count
                lelong = listCXle(j)

                If leshort.Color <> lelong.Color Then
                    j = j + 1
                    Continue While '跳过非同一颜色的的组集合
                End If


                ' The spacing is the distance from lelong's end point to the line through leshort,
                ' and it must be an allowed width.
                distance = MxBase.MxMath.GeometryMath.GetPointToLineDistance(lelong.EndPt, leshort.StartPt, leshort.EndPt, True)
                If IsContainsWidth(distance, w) = False Then
                    j = j + 1
                    Continue While '跳过不符合墙宽的组集合
                End If

                ' The names do not reflect length. The longer line of the pair is passed first to
                ' JudgeTwoLinesCoincide, and lines of equal length skip that test.
                len = leshort.Distance - lelong.Distance
                If len > 0 Then
                    If JudgeTwoLinesCoincide(leshort, lelong) Then
                        j = j + 1
                        Continue While
                    End If
                ElseIf len < 0 Then
                    If JudgeTwoLinesCoincide(lelong, leshort) Then
                        j = j + 1
                        Continue While
                    End If
                End If

                Dim w1 = Wall.NewWall(leshort, lelong)
                w1.Width = w
                reCol.Add(w1)
                ' j is always greater than i, so removing j first leaves index i valid for the
                ' RemoveAt below.
                listCXle.RemoveAt(j)
                isFind = True
                Exit While
            End While
            If isFind Then
                listCXle.RemoveAt(i)
            Else
                i = i + 1
            End If
        End While

        ' With fewer than two lines left, no second pass can pair anything, so the leftovers go
        ' straight back to the store.
        If listCXle.Count < 2 Then
            mRecoLineArc.BoxLineArry.AddDel(listCXle)
            Exit Sub
        End If
        i = 0
        ' Second pass: the same pairing without the colour rule, so lines of different colours
        ' left from the first pass can still match.
        While i < listCXle.Count
            leshort = listCXle(i)
            j = i + 1
            isFind = False
            While j < listCXle.Count
                lelong = listCXle(j)
                distance = MxBase.MxMath.GeometryMath.GetPointToLineDistance(lelong.EndPt, leshort.StartPt, leshort.EndPt, True)
                If IsContainsWidth(distance, w) = False Then
                    j = j + 1
                    Continue While '跳过不符合墙宽的组集合
                End If

                Dim len3 As Double = leshort.Distance - lelong.Distance
                If len3 > 0 Then
                    If JudgeTwoLinesCoincide(leshort, lelong) Then
                        j = j + 1
                        Continue While
                    End If
                ElseIf len3 < 0 Then
                    If JudgeTwoLinesCoincide(lelong, leshort) Then
                        j = j + 1
                        Continue While
                    End If
                End If

                Dim w1 = Wall.NewWall(leshort, lelong)
                w1.Width = w
                reCol.Add(w1)
                listCXle.RemoveAt(j)
                isFind = True
                Exit While
            End While
            If isFind Then
                listCXle.RemoveAt(i)
            Else
                i = i + 1
            End If
        End While
        If listCXle.Count > 0 Then
            mRecoLineArc.BoxLineArry.AddDel(listCXle)
        End If
    End Sub
#End Region
#Region "判断两条线是否重合，较长的一条线是否包含较短的一条线"
    '较长的一条线是否包含较短的一条线
    Private Function JudgeTwoLinesCoincide(ByVal lelong As BelneVia.Geometry.CxLine, ByVal leshort As BelneVia.Geometry.CxLine, Optional CoincidenceCoefficient As Double = 0.2) As Boolean
        ' Returns True to reject a pair whose overlap along the longer line is small. It compares
        ' the short line's length, or the distance from a projected end to the far end of the long
        ' line, with CoincidenceCoefficient times the long line's length. Example: long line
        ' (0,0)-(1000,0), short line (900,300)-(1500,300). Only the start projects, its foot is
        ' (900,0), and 100/1000 = 0.1 < 0.2, so the pair is rejected.
        If lelong.IsProjectPtOnCurve(leshort.GetStartPoint) Then
            If lelong.IsProjectPtOnCurve(leshort.GetEndPoint) Then
                If (leshort.Distance / lelong.Distance) < CoincidenceCoefficient Then
                    Return True
                End If
            End If
            ' This check also runs when both ends project but the length ratio is 0.2 or more.
            Dim ps As MxDrawXLib.MxDrawPoint = MxBase.MxMath.GeometryMath.GetPedalPoint(leshort.GetStartPoint.x, leshort.GetStartPoint.y, lelong.GetStartPoint.x, lelong.GetStartPoint.y, lelong.GetEndPoint.x, lelong.GetEndPoint.y)
            If (MxBase.MxMath.GeometryMath.CalcDistance(ps, lelong.GetEndPoint, False) / lelong.Distance) < CoincidenceCoefficient Then
                Return True
            End If
        Else
            If lelong.IsProjectPtOnCurve(leshort.GetEndPoint) Then
                Dim pe As MxDrawXLib.MxDrawPoint = MxBase.MxMath.GeometryMath.GetPedalPoint(leshort.GetEndPoint.x, leshort.GetEndPoint.y, lelong.GetStartPoint.x, lelong.GetStartPoint.y, lelong.GetEndPoint.x, lelong.GetEndPoint.y)
                If (MxBase.MxMath.GeometryMath.CalcDistance(pe, lelong.GetStartPoint, False) / lelong.Distance) < CoincidenceCoefficient Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function
#End Region
#Region "模糊识别墙"
    ''' <summary>
    ''' Recognises walls among loose lines, adding them to mWallArray. Every line it does not use
    ''' goes back to the box store, so listLe ends empty.
    ''' </summary>
    Protected Sub FuzzyRecoWall(ByVal listLe As List(Of BelneVia.Geometry.CxLine))
        If listLe Is Nothing Then Exit Sub
        ' The polygon of the current working box, from mMinPt and mMaxPt, is used to probe each
        ' candidate pair.
        Dim Pl As MxDrawXLib.MxDrawPolyline = (New BelneVia.Box.CxBox(mMinPt, mMaxPt)).ToPolyline
        Dim i As Integer = 0
        Dim leshort As BelneVia.Geometry.CxLine
        Dim lelong As BelneVia.Geometry.CxLine
        Dim isFind As Boolean
        Dim i1 As Integer
        Dim w As Integer
        Dim distance As Double
        While i < listLe.Count
            leshort = listLe(i)
            isFind = False
            i1 = i + 1
            While i1 < listLe.Count
                lelong = listLe(i1)
                If leshort.Layer <> lelong.Layer Then
                    i1 = i1 + 1
                    Continue While '跳过非同一图层的的组集合
                End If

                If MxBase.MxMath.GeometryMath.IsSameOrInverseAngle(leshort.Angle, lelong.Angle, 1) = False Then
                    i1 = i1 + 1
                    Continue While '跳过角度不相同的的组集合
                End If

                distance = MxBase.MxMath.GeometryMath.GetPointToLineDistance(lelong.StartPt, leshort.StartPt, leshort.EndPt, True)
                If IsContainsWidth(distance, w) = False Then
                    i1 = i1 + 1
                    Continue While '跳过不符合墙宽的组集合
                End If

                If IsWallSegment(leshort.StartPt, leshort.EndPt, lelong.StartPt, lelong.EndPt) = False Then
                    i1 = i1 + 1
                    Continue While   '跳过不包含的组集合
                End If
                ' Builds a probe from the midpoint between leshort's start and its closest point
                ' on lelong. The probe runs along leshort's direction and is extended to meet the
                ' working box.
                Dim lmid As MxDrawXLib.MxDrawPoint = lelong.GetClosePt(leshort.StartPt, True)
                Dim lgcenter As MxDrawXLib.MxDrawPoint = MxBase.MxMath.GeometryMath.GetCenterPoint(lmid, leshort.StartPt)
                Dim lgep As MxDrawXLib.MxDrawPoint = MxBase.MxMath.GeometryMath.GetExtendPoint(lgcenter, leshort.GetRadian, 100)
                Dim lt As MxDrawXLib.MxDrawLine = MxBase.MxGraphic.GraphicConstruct.ConstructLine(lgcenter, lgep)
                Dim pts = Pl.IntersectWith(lt, MxDrawXLib.MCAD_McExtendOption.mcExtendOther)
                If pts.Count = 0 Then
                    i1 = i1 + 1
                    Continue While '跳过不包含的组集合
                End If
                ' The two intersection points are widened by half the gap between the lines into a
                ' box, which mWallArray must accept as a valid span.
                Dim cpts = MxBase.MxMath.GeometryMath.GetLineBoundPoints(pts.Item(0), pts.Item(1), lelong.GetCloseLength(leshort.StartPt, True) / 2)
                If mWallArray.IsTrueBeamSpan(New BelneVia.Box.CxBox(cpts), leshort.StartPt, lmid, 1) = False Then
                    i1 = i1 + 1
                    Continue While '跳过不满足墙盒子定义的集合
                End If
                Dim len As Double = leshort.Distance - lelong.Distance
                If len > 0 Then
                    If JudgeTwoLinesCoincide(leshort, lelong) Then
                        i1 = i1 + 1
                        Continue While
                    End If
                ElseIf len < 0 Then
                    If JudgeTwoLinesCoincide(lelong, leshort) Then
                        i1 = i1 + 1
                        Continue While
                    End If
                End If

                '有效的墙
                Dim w1 = Wall.NewWall(leshort, lelong)
                w1.Width = w
                mWallArray.Add(w1)
                listLe.RemoveAt(i1)
                isFind = True
                Exit While
            End While
            If isFind Then
                listLe.RemoveAt(i)
            Else
                i = i + 1
            End If
        End While


        ' Fuzzy pass: any layer, no span check, and length ratio limited to between 0.2 and 5.
        ' Walls found here are flagged IsFuzzyReco.
        i = 0
        While i < listLe.Count '第一层循环
            leshort = listLe(i)
            isFind = False
            ' i never advances in this loop, because index i is removed on every iteration, so i
            ' stays 0 and index 1 is the next line.
            i1 = 1
            While i1 < listLe.Count
                lelong = listLe(i1)
                If MxBase.MxMath.GeometryMath.IsSameOrInverseAngle(leshort.Angle, lelong.Angle, 1) = False Then
                    i1 = i1 + 1
                    Continue While '跳过角度不相同的的组集合
                End If

                distance = MxBase.MxMath.GeometryMath.GetPointToLineDistance(lelong.StartPt, leshort.StartPt, leshort.EndPt, True)
                If IsContainsWidth(distance, w) = False Then
                    i1 = i1 + 1
                    Continue While '跳过不符合墙宽的组集合
                End If

                ' Example: lengths 3000 and 500 give 6, which is above 5, so the pair is skipped
                ' as too unequal.
                Dim dr As Double = leshort.Distance / lelong.Distance

                If dr > 5 OrElse dr < 0.2 Then
                    i1 = i1 + 1
                    Continue While '跳过
                End If
                If IsWallSegment(leshort.StartPt, leshort.EndPt, lelong.StartPt, lelong.EndPt) = False Then
                    i1 = i1 + 1
                    Continue While   '跳过不包含的组集合
                End If
                Dim len As Double = leshort.Distance - lelong.Distance
                If len > 0 Then
                    If JudgeTwoLinesCoincide(leshort, lelong) Then
                        i1 = i1 + 1
                        Continue While
                    End If
                ElseIf len < 0 Then
                    If JudgeTwoLinesCoincide(lelong, leshort) Then
                        i1 = i1 + 1
                        Continue While
                    End If
                End If

                '有效的墙
                Dim w1 = Wall.NewWall(leshort, lelong)
                w1.Width = w
                w1.IsFuzzyReco = True
                mWallArray.Add(w1)
                listLe.RemoveAt(i1)
                isFind = True
                Exit While
            End While
            ' An unmatched line goes back to the store before the removal below, so no line is
            ' lost.
            If isFind = False Then
                '将第一层循环的集合加入回退盒子里面
                mRecoLineArc.BoxLineArry.AddDel(leshort)
            End If
            listLe.RemoveAt(i)
        End While
    End Sub
#End Region
#Region "获取模糊识别的线"
    ''' <summary>
    ''' Takes lines out of the box store for fuzzy recognition and erases each one taken. When isAi
    ''' is set, only lines on wall layers known to mWallArray are taken, using a layer match with a
    ''' tolerance of 0.2.
    ''' </summary>
    Protected Function GetFuzzyLines(ByVal isAi As Boolean) As List(Of BelneVia.Geometry.CxLine)
        Dim lista As New ArrayCxLine
        Dim l As Integer = 0
        If isAi Then
            Dim tveList As List(Of BelneVia.Geometry.CxLine) = mRecoLineArc.BoxLineArry.GetAllLine()
            For Each xMo As BelneVia.Geometry.CxLine In tveList
                If mWallArray.WallLayerColor.IsContainsLayer(xMo.Layer, 0.2) Then
                    ' End points are put into a consistent order before the lines are handed to
                    ' the pairing code.
                    BelneVia.Sort.OrderClass.PtOrder(xMo.StartPt, xMo.EndPt, 2)
                    lista.Add(xMo)
                    xMo.Erased()
                End If
            Next
        Else
            Dim tveList = mRecoLineArc.BoxLineArry.GetAllLine()

            For Each xMo As BelneVia.Geometry.CxLine In tveList
                BelneVia.Sort.OrderClass.PtOrder(xMo.StartPt, xMo.EndPt, 2)
                lista.Add(xMo)
                xMo.Erased()
            Next
        End If
        Return lista.ToList
    End Function
#End Region
#Region "是否为墙线段"
    ''' <summary>
    ''' 是否为墙线段
    ''' </summary>
    ''' <param name="tPt1">上边界线的一个端点</param>
    ''' <param name="tPt2">上边界线的另外一个端点</param>
    ''' <param name="bPt1">下边界线的一个端点</param>
    ''' <param name="bPt2">下边界线的另外一个端点</param>
    ''' <returns></returns>
    Protected Function IsWallSegment(ByVal tPt1 As MxDrawXLib.MxDrawPoint, ByVal tPt2 As MxDrawXLib.MxDrawPoint,
                                     ByVal bPt1 As MxDrawXLib.MxDrawPoint, ByVal bPt2 As MxDrawXLib.MxDrawPoint) As Boolean
        ' Projects both ends of the first segment onto the line through the second. Both the
        ' second segment's ends and these projected points are then put in the same order.
        Dim PedalPt1 As MxDrawXLib.MxDrawPoint = MxBase.MxMath.GeometryMath.GetPedalPoint(tPt1, bPt1, bPt2)
        Dim PedalPt2 As MxDrawXLib.MxDrawPoint = MxBase.MxMath.GeometryMath.GetPedalPoint(tPt2, bPt1, bPt2)

        BelneVia.Sort.OrderClass.PtOrder(bPt1, bPt2, 2)
        BelneVia.Sort.OrderClass.PtOrder(PedalPt1, PedalPt2, 2)
        ' Projections that meet the other segment only at its far end mean the two segments merely
        ' touch end to end, which is not a wall.
        If PedalPt1.IsEqualTo(bPt2, 5) Then Return False
        If PedalPt2.IsEqualTo(bPt1, 5) Then Return False

        ' Otherwise the segments count as a wall pair when any end point of either one projects
        ' onto the other segment.
        If MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(tPt1, bPt1, bPt2) Then Return True
        If MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(tPt2, bPt1, bPt2) Then Return True

        If MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(bPt1, tPt1, tPt2) Then Return True
        If MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(bPt2, tPt1, tPt2) Then Return True
        Return False
    End Function
#End Region

End Class
End Namespace
