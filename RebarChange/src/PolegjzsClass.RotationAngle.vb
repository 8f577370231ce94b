' Works out the angle and pivot by which one composite block can be turned onto another with the
' same make-up, and returns the turned copy. GetRotateAreaGraphy turns each block into an ordered
' ring of points and then into per-edge records holding length, angle and end points.
' OrderGraphyInfo gives every cyclic start of that ring at a longest edge, and GetSubAngle shrinks
' an angle sequence to its shortest repeating unit, so a matching run of edges can be picked in
' each shape. The direction difference between matched edges becomes the angle, returned by
' reference together with the pivot in Pt. When no match is found, or a zero angle fails its side
' tests, the search reruns against the block LayerObjectClass.GetJXObj derives from rotateObj, and
' Isjx reports that path.
Imports CadLib
Imports GraphicsMathLib

Imports MxDrawXLib

Partial Public Class PolegjzsClass

    ''' <summary>
    ''' 获取两个可以通过旋转(或移动旋转)重合的图形的旋转角度
    ''' </summary>
    ''' <param name="defualtObj"></param>
    ''' <param name="rotateObj"></param>
    ''' <param name="angle"></param>
    ''' <param name="Pt"></param>
    ''' <param name="Isjx">判断其中一个物体是否是个交型物体，如果是则需要进行处理，</param>
    ''' <returns></returns>
    Private Function GetRotateAreaGraphy(defualtObj As UnionBlock, rotateObj As UnionBlock, ByRef angle As Double, ByRef Pt As PointDouble,
                                         Optional ByRef Isjx As Boolean = False) As GraphicsBlock
        ' A missing block, or blocks with different member counts, cannot be matched; angle, Pt
        ' and Isjx are then left as the caller passed them.
        If defualtObj Is Nothing Or rotateObj Is Nothing Then Return Nothing
        If defualtObj.data.Count <> rotateObj.data.Count Then Return Nothing
        Dim defualtObjPolylinCount As Integer = 0
        Dim defualtObjOthsGCount As Integer = 0

        Dim rotateObjPolylinCount As Integer = 0
        Dim rotateObjOthsGCount As Integer = 0
        Dim i As Integer = 0
        ' The loops read data from index 1 through Count and tally polylines against all other
        ' members. Both tallies must agree between the blocks, e.g. 3 polylines and 1 other on
        ' each side, or the function returns Nothing.
        For i = 1 To defualtObj.data.Count
            If TypeOf defualtObj.data(i) Is PolyLineBlock Then
                defualtObjPolylinCount = defualtObjPolylinCount + 1
            Else
                defualtObjOthsGCount = defualtObjOthsGCount + 1
            End If
        Next
        For i = 1 To rotateObj.data.Count
            If TypeOf rotateObj.data(i) Is PolyLineBlock Then
                rotateObjPolylinCount = rotateObjPolylinCount + 1
            Else
                rotateObjOthsGCount = rotateObjOthsGCount + 1
            End If
        Next

        If defualtObjPolylinCount <> rotateObjPolylinCount Or defualtObjOthsGCount <> rotateObjOthsGCount Then Return Nothing

        Dim defualtObjPtGroup() As PointDouble = Nothing
        Dim rotateObjPtGroup() As PointDouble = Nothing
        ' Each block is flattened into one point sequence and then put into the library's order.
        ' Everything after this compares the two sequences position by position, so their lengths
        ' must agree, which is checked below.
        Call GraphicsMathLib.LayerObjectClass.UnionTransOrderPs(defualtObj, defualtObjPtGroup)
        Call GraphicsMathLib.LayerObjectClass.UnionTransOrderPs(rotateObj, rotateObjPtGroup)

        Call GraphicsMathLib.LayerObjectClass.TransOrderPs(defualtObjPtGroup)
        Call GraphicsMathLib.LayerObjectClass.TransOrderPs(rotateObjPtGroup)
        ' At least two points are needed to form a single edge record.
        If defualtObjPtGroup Is Nothing OrElse defualtObjPtGroup.Length < 2 Then Return Nothing
        If rotateObjPtGroup Is Nothing OrElse rotateObjPtGroup.Length < 2 Then Return Nothing
        If defualtObjPtGroup.Length <> rotateObjPtGroup.Length Then Return Nothing
        ' An n-point group yields n-1 edge records, one per consecutive point pair. For example, 5
        ' points give 4 edges, which fits a ring whose last point repeats the first.
        Dim defalutObjGraphyInfo(defualtObjPtGroup.Length - 2) As GraphyInfo
        Dim rotateObjGraphyInfo(rotateObjPtGroup.Length - 2) As GraphyInfo

        ' Record k covers the edge from point k to point k+1, stored as pt2 to pt1. It holds that
        ' edge's length and an angle computed from the edge's end points and point k-1, the point
        ' before the edge start.
        For i = 2 To defualtObjPtGroup.Length - 1
            defalutObjGraphyInfo(i - 1).Len = ComponentMath.CalcDistance(defualtObjPtGroup(i), defualtObjPtGroup(i - 1))
            defalutObjGraphyInfo(i - 1).Ang = ComponentMath.GetTowLinesAngle(defualtObjPtGroup(i), defualtObjPtGroup(i - 2), defualtObjPtGroup(i - 1))
            defalutObjGraphyInfo(i - 1).pt1 = defualtObjPtGroup(i)
            defalutObjGraphyInfo(i - 1).pt2 = defualtObjPtGroup(i - 1)
        Next
        ' Edge 0 has no earlier point in the array, so its angle uses point Length-2 as the point
        ' before point 0, closing the sequence into a ring. It is filled after the loop because
        ' the loop starts at edge 1.
        defalutObjGraphyInfo(0).Len = ComponentMath.CalcDistance(defualtObjPtGroup(1), defualtObjPtGroup(0))
        defalutObjGraphyInfo(0).Ang = ComponentMath.GetTowLinesAngle(defualtObjPtGroup(1), defualtObjPtGroup(defualtObjPtGroup.Length - 2), defualtObjPtGroup(0))
        defalutObjGraphyInfo(0).pt1 = defualtObjPtGroup(1)
        defalutObjGraphyInfo(0).pt2 = defualtObjPtGroup(0)

        ' The rotated block goes through the same construction, giving an array of the same
        ' length.
        For i = 2 To rotateObjPtGroup.Length - 1
            rotateObjGraphyInfo(i - 1).Len = ComponentMath.CalcDistance(rotateObjPtGroup(i), rotateObjPtGroup(i - 1))
            rotateObjGraphyInfo(i - 1).Ang = ComponentMath.GetTowLinesAngle(rotateObjPtGroup(i), rotateObjPtGroup(i - 2), rotateObjPtGroup(i - 1))
            rotateObjGraphyInfo(i - 1).pt1 = rotateObjPtGroup(i)
            rotateObjGraphyInfo(i - 1).pt2 = rotateObjPtGroup(i - 1)
        Next
        rotateObjGraphyInfo(0).Len = ComponentMath.CalcDistance(rotateObjPtGroup(1), rotateObjPtGroup(0))
        rotateObjGraphyInfo(0).Ang = ComponentMath.GetTowLinesAngle(rotateObjPtGroup(1), rotateObjPtGroup(rotateObjPtGroup.Length - 2), rotateObjPtGroup(0))
        rotateObjGraphyInfo(0).pt1 = rotateObjPtGroup(1)
        rotateObjGraphyInfo(0).pt2 = rotateObjPtGroup(0)

        Dim reMaxLen As Double = 0
        ' Each list holds one cyclic copy of the edge records for every edge that ties for
        ' longest, so matching can start from any longest edge in either shape. The rotated
        ' block's maximum length is discarded by passing 0.
        Dim defalutObjGraphyInfolist As New List(Of GraphyInfo())
        OrderGraphyInfo(defalutObjGraphyInfo, defalutObjGraphyInfolist, reMaxLen)
        Dim rotateObjGraphyinfoList As New List(Of GraphyInfo())
        OrderGraphyInfo(rotateObjGraphyInfo, rotateObjGraphyinfoList, 0)

        ' Each cyclic start of the default block is tried in turn, and the first usable match
        ' returns. If the loop runs out, i ends equal to Count and the code after the loop runs
        ' the GetJXObj search; the zero-angle checks request that same path by setting i to Count
        ' before Exit For.
        For i = 0 To defalutObjGraphyInfolist.Count - 1
            Dim item = defalutObjGraphyInfolist(i)
            Dim maxlylinshuxing As List(Of GraphyInfo)
            Dim ang As New List(Of Double)
            For Each gr As GraphyInfo In item
                ang.Add(gr.Ang)
            Next

            ' The angle list is reduced to its shortest repeating unit, with the second edge's
            ' angle added when it holds one angle, and the loop below collects the first run of
            ' edges that matches it.
            ang = GetSubAngle(ang)
            ' A one-angle unit, such as a shape whose angles are all equal, is widened to two
            ' entries. The run found below then spans two edges, so a second reference edge with a
            ' different end point can exist.
            If ang.Count = 1 AndAlso item.Length > 1 Then ang.Add(item(1).Ang)
            '对每一个角度进行循环，构建最大的子集
            maxlylinshuxing = New List(Of GraphyInfo)
            ' This finds the first index where consecutive edges equal the unit, using exact
            ' equality rather than GetSubAngle's 0.01 tolerance. Matched edges accumulate and are
            ' cleared on an early mismatch. Example: angles [90,270,90,270] reduce to [90,270] and
            ' the run is edges 0 and 1.
            For index = 0 To item.Length - 1
                Dim remodyanginstance = item(index).Ang
                Dim j As Integer = 0
                For j = 0 To ang.Count - 1
                    If item(index + j).Ang <> ang(j) Then Exit For
                    maxlylinshuxing.Add(item(index + j))
                Next
                If j < ang.Count - 1 Then
                    maxlylinshuxing.Clear()
                Else
                    Exit For
                End If
            Next

            ' defuagraphy1 is the first edge of the run, and defuagraphy2 is the first run edge
            ' whose pt1 differs from it. Together the pair fixes both a position and a direction
            ' in the default shape.
            Dim defuagraphy1 = maxlylinshuxing.Where(Function(LIN) ComponentMath.Point2IsSame(LIN.pt1, maxlylinshuxing(0).pt1)).First
            Dim defuagraphy2 = maxlylinshuxing.Where(Function(LIN) Not ComponentMath.Point2IsSame(LIN.pt1, maxlylinshuxing(0).pt1)).First

            ' The best ratios start at 0, so |0-1| = 1 is the bar to beat. A first candidate is
            ' accepted only when both length ratios lie between 0 and 2: lengths 10 against 8 give
            ' 1.25 and pass, while 10 against 4 give 2.5 and fail.
            Dim needradio1 As Double = 0
            Dim needradio2 As Double = 0
            Dim needScale As List(Of GraphyInfo) = Nothing
            ' Every cyclic start of the rotated block is a candidate. It must agree with the
            ' current default start angle by angle, through IsSameAngle1, before any lengths are
            ' compared.
            For rotateObjI = 0 To rotateObjGraphyinfoList.Count - 1
                Dim rotateObjitem = rotateObjGraphyinfoList(rotateObjI)
                Dim rotatelistangListdistancelist As New List(Of Double)
                For Each lin As GraphyInfo In rotateObjitem
                    rotatelistangListdistancelist.Add(lin.Ang)
                Next
                '进行夹角判定
                Dim k As Integer = 0
                For k = 0 To item.Length - 1
                    If Not ComponentMath.IsSameAngle1(item(k).Ang, rotateObjitem(k).Ang) Then Exit For
                Next
                ' k only reaches item.Length when every angle agreed; otherwise the next candidate
                ' is tried.
                If k < item.Length Then Continue For
                rotatelistangListdistancelist = GetSubAngle(rotatelistangListdistancelist)
                If rotatelistangListdistancelist.Count = 1 AndAlso rotateObjitem.Length > 1 Then rotatelistangListdistancelist.Add(rotateObjitem(1).Ang)

                '对每一个角度进行循环，构建最大的子集
                Dim maxsameDistanceList As New List(Of GraphyInfo)
                ' The run is located in a copy so its edges can be removed. Whatever remains in
                ' rotateList is scored further down as a second candidate.
                Dim rotateList As List(Of GraphyInfo) = rotateObjitem.ToList()
                For index = 0 To rotateList.Count - 1
                    Dim templist As New List(Of Integer)
                    Dim j As Integer = 0
                    For j = 0 To rotatelistangListdistancelist.Count - 1
                        If rotateList(index + j).Ang <> rotatelistangListdistancelist(j) Then Exit For
                        maxsameDistanceList.Add(rotateList(index + j))
                        templist.Add(index + j)
                    Next
                    ' On success, the matched positions are removed from the highest down, so
                    ' earlier removals do not shift positions still waiting to be removed.
                    If j < rotatelistangListdistancelist.Count - 1 Then
                        maxsameDistanceList.Clear()
                    Else
                        For j = templist.Count - 1 To 0 Step -1
                            rotateList.RemoveAt(templist(j))
                        Next
                        Exit For
                    End If
                Next
                Dim rotatelistangListdistancelist1 = maxsameDistanceList.Where(Function(LIN) ComponentMath.Point2IsSame(LIN.pt1, maxsameDistanceList(0).pt1)).First
                Dim rotatelistangListdistancelist2 = maxsameDistanceList.Where(Function(LIN) Not ComponentMath.Point2IsSame(LIN.pt1, maxsameDistanceList(0).pt1)).First

                ' Each ratio divides a default length by the matching candidate length for the two
                ' reference edges. A candidate is kept when both ratios are at least as close to 1
                ' as the best so far, so on a tie the later candidate wins.
                Dim ration1 As Double = defuagraphy1.Len / rotatelistangListdistancelist1.Len
                Dim ration2 As Double = defuagraphy2.Len / rotatelistangListdistancelist2.Len

                If Math.Abs(ration1 - 1) <= Math.Abs(needradio1 - 1) AndAlso Math.Abs(ration2 - 1) <= Math.Abs(needradio2 - 1) Then
                    needradio1 = ration1
                    needradio2 = ration2
                    needScale = maxsameDistanceList
                End If

                ' When removing the run leaves exactly one unit's worth of edges, e.g. a 4-edge
                ' ring with a 2-edge unit, those remaining edges are scored as an alternative
                ' reference pair.
                If rotateList.Count = rotatelistangListdistancelist.Count Then
                    rotatelistangListdistancelist1 = rotateList.Where(Function(LIN) ComponentMath.Point2IsSame(LIN.pt1, rotateList(0).pt1)).First
                    rotatelistangListdistancelist2 = rotateList.Where(Function(LIN) Not ComponentMath.Point2IsSame(LIN.pt1, rotateList(0).pt1)).First

                    ration1 = defuagraphy1.Len / rotatelistangListdistancelist1.Len
                    ration2 = defuagraphy2.Len / rotatelistangListdistancelist2.Len

                    If Math.Abs(ration1 - 1) <= Math.Abs(needradio1 - 1) AndAlso Math.Abs(ration2 - 1) <= Math.Abs(needradio2 - 1) Then
                        needradio1 = ration1
                        needradio2 = ration2
                        needScale = rotateList
                    End If
                End If

            Next
            If needScale IsNot Nothing Then
                '如果存在的话，就是说，和这个子集中的直线垂直或平行的直线就是这个图元的标准线

                Dim dfBottomlin As GraphyInfo = needScale.Where(Function(LIN) ComponentMath.Point2IsSame(LIN.pt1, needScale(0).pt1)).First
                ' dfBottomlin is the chosen candidate's first edge, and this record is its first
                ' edge with a different pt1. This record is paired with defuagraphy2 to measure
                ' the turn, and its pt1 becomes the pivot.
                Dim rotatelistangListdistancelist As GraphyInfo = needScale.Where(Function(LIN) Not ComponentMath.Point2IsSame(LIN.pt1, needScale(0).pt1)).First


                ' The turn is the difference between the directions of the two paired edges, each
                ' measured from pt2 towards pt1.
                Dim x1 As Double = ComponentMath.GetLineAngle(defuagraphy2.pt2, defuagraphy2.pt1)
                Dim x2 As Double = ComponentMath.GetLineAngle(rotatelistangListdistancelist.pt2, rotatelistangListdistancelist.pt1)

                angle = x1 - x2

                ' CInt rounds to the nearest whole number, sending halves to the even neighbour,
                ' so 44.5 becomes 44 and 45.5 becomes 46. The 0.01 test below can therefore only
                ' catch an exact 0.
                angle = CInt(angle)

                If Math.Abs(angle) < 0.01 Then
                    angle = 0
                End If

                ' Negative turns are wrapped upward by 360. For example, x1 = 30 and x2 = 120 give
                ' -90, which is stored as 270.
                If angle < 0 Then
                    angle = 360 + angle
                End If

                ' A zero turn can mean the shapes already coincide or that the match landed on a
                ' symmetric counterpart. Where each shape's first reference edge lies, relative to
                ' lines through its bounding-box origin point, decides which case applies.
                If Math.Abs(angle - 0) < 0.01 Then
                    ''判断下是否属于图元重合的情况，这里就需要定义方向性
                    '定义一条直线垂直，一条直线平行
                    Dim dirptDefulat As PointDouble = ComponentMath.GetOriginPtByMbr(defualtObj.DblMbr)
                    Dim rotateptDefulat As PointDouble = ComponentMath.GetOriginPtByMbr(rotateObj.DblMbr)
                    ' For each block, one line runs 100000 each way along 90 and 270, and a second
                    ' along 0 and 180. Both pass through the origin point taken from that block's
                    ' DblMbr.
                    Dim dirDefulatplin As PolyLineBlock = LayerObjectClass.ConstructGraphy(
                        ComponentMath.GetExtendPt(dirptDefulat, 90, 100000),
                        ComponentMath.GetExtendPt(dirptDefulat, 270, 100000))
                    Dim dirRotateplin As PolyLineBlock = LayerObjectClass.ConstructGraphy(
                        ComponentMath.GetExtendPt(rotateptDefulat, 90, 100000),
                        ComponentMath.GetExtendPt(rotateptDefulat, 270, 100000))
                    Dim dirDefulatplin2 As PolyLineBlock = LayerObjectClass.ConstructGraphy(
                        ComponentMath.GetExtendPt(dirptDefulat, 0, 100000),
                        ComponentMath.GetExtendPt(dirptDefulat, 180, 100000))
                    Dim dirRotateplin3 As PolyLineBlock = LayerObjectClass.ConstructGraphy(
                        ComponentMath.GetExtendPt(rotateptDefulat, 0, 100000),
                        ComponentMath.GetExtendPt(rotateptDefulat, 180, 100000))


                    ' df1 and df2 are the points tested for their sides. dfgy and rtgy are each
                    ' shape's first reference edge, built as a block so it can be tested for
                    ' intersection.
                    Dim df1 As PointDouble = defuagraphy1.pt1
                    Dim df2 As PointDouble = dfBottomlin.pt1

                    Dim dfgy As GraphicsBlock = LayerObjectClass.ConstructGraphy(defuagraphy1.pt1, defuagraphy1.pt2)
                    Dim rtgy As GraphicsBlock = LayerObjectClass.ConstructGraphy(dfBottomlin.pt1, dfBottomlin.pt2)

                    ' When neither edge crosses its 90/270 line, the sides of df1 and df2 are
                    ' compared against both lines. The same sides in both shapes return Nothing;
                    ' any difference goes to the GetJXObj search.
                    If Not LayerObjectClass.IsIntersection(dirDefulatplin, dfgy) AndAlso
                        Not LayerObjectClass.IsIntersection(dirRotateplin, rtgy) Then
                        Dim dz1 As Integer = ComponentMath.GetDirection(dirDefulatplin.ps(0), dirDefulatplin.ps(1), df1)
                        Dim dz2 As Integer = ComponentMath.GetDirection(dirRotateplin.ps(0), dirRotateplin.ps(1), df2)
                        Dim dz3 As Integer = ComponentMath.GetDirection(dirDefulatplin2.ps(0), dirDefulatplin2.ps(1), df1)
                        Dim dz4 As Integer = ComponentMath.GetDirection(dirRotateplin3.ps(0), dirRotateplin3.ps(1), df2)
                        If dz1 = dz2 AndAlso dz3 = dz4 Then
                            Return Nothing
                        Else
                            i = defalutObjGraphyInfolist.Count
                            Exit For
                        End If
                    End If

                    ' If only the rotated shape's edge crosses its line, control also goes to the
                    ' GetJXObj search.
                    If Not LayerObjectClass.IsIntersection(dirDefulatplin, dfgy) AndAlso LayerObjectClass.IsIntersection(dirRotateplin, rtgy) Then
                        i = defalutObjGraphyInfolist.Count
                        Exit For
                    End If

                    If LayerObjectClass.IsIntersection(dirDefulatplin, dfgy) AndAlso Not LayerObjectClass.IsIntersection(dirRotateplin, rtgy) Then
                        i = defalutObjGraphyInfolist.Count
                        Exit For
                    End If

                    ' When both edges cross their lines, the search ends with no result.
                    Return Nothing
                End If

                ' Pt is set before the IsZFX check, so the caller receives the pivot even when
                ' angle is forced to 0 and Nothing is returned.
                Pt = rotatelistangListdistancelist.pt1
                If SameGraphyClass.IsZFX(defualtObj) Then
                    angle = 0
                    Return Nothing
                End If
                ' The result is rotateObj turned by angle about Pt.
                Return LayerObjectClass.GetRotateObj(rotateObj, angle, rotatelistangListdistancelist.pt1)

            End If
        Next

        ' Reached when the first pass ran out or a zero-angle check set i to Count. The default
        ' block's cyclic starts are reused unchanged, while the rotated side is rebuilt from the
        ' block GetJXObj produces from rotateObj.
        If i > defalutObjGraphyInfolist.Count - 1 Then

            Dim jx As GraphicsBlock = Nothing
            LayerObjectClass.GetJXObj(rotateObj, 0, jx)

            ' The new point group replaces rotateObjPtGroup, and its edge records overwrite
            ' rotateObjGraphyInfo in place using the same ring construction as the first pass.
            Call GraphicsMathLib.LayerObjectClass.UnionTransOrderPs(jx, rotateObjPtGroup)

            Call GraphicsMathLib.LayerObjectClass.TransOrderPs(rotateObjPtGroup)
            For i = 2 To rotateObjPtGroup.Length - 1
                rotateObjGraphyInfo(i - 1).Len = ComponentMath.CalcDistance(rotateObjPtGroup(i), rotateObjPtGroup(i - 1))
                rotateObjGraphyInfo(i - 1).Ang = ComponentMath.GetTowLinesAngle(rotateObjPtGroup(i), rotateObjPtGroup(i - 2), rotateObjPtGroup(i - 1))
                rotateObjGraphyInfo(i - 1).pt1 = rotateObjPtGroup(i)
                rotateObjGraphyInfo(i - 1).pt2 = rotateObjPtGroup(i - 1)
            Next
            rotateObjGraphyInfo(0).Len = ComponentMath.CalcDistance(rotateObjPtGroup(1), rotateObjPtGroup(0))
            rotateObjGraphyInfo(0).Ang = ComponentMath.GetTowLinesAngle(rotateObjPtGroup(1), rotateObjPtGroup(rotateObjPtGroup.Length - 2), rotateObjPtGroup(0))
            rotateObjGraphyInfo(0).pt1 = rotateObjPtGroup(1)
            rotateObjGraphyInfo(0).pt2 = rotateObjPtGroup(0)

            rotateObjGraphyinfoList = New List(Of GraphyInfo())
            OrderGraphyInfo(rotateObjGraphyInfo, rotateObjGraphyinfoList, 0)

            ' This pass mirrors the first but has no zero-angle side tests and no dfBottomlin, so
            ' any accepted match returns.
            For i = 0 To defalutObjGraphyInfolist.Count - 1
                Dim item = defalutObjGraphyInfolist(i)
                Dim maxlylinshuxing As List(Of GraphyInfo)
                Dim ang As New List(Of Double)
                For Each gr As GraphyInfo In item
                    ang.Add(gr.Ang)
                Next

                ang = GetSubAngle(ang)
                If ang.Count = 1 AndAlso item.Length > 1 Then ang.Add(item(1).Ang)
                '对每一个角度进行循环，构建最大的子集
                maxlylinshuxing = New List(Of GraphyInfo)
                For index = 0 To item.Length - 1
                    Dim remodyanginstance = item(index).Ang
                    Dim j As Integer = 0
                    For j = 0 To ang.Count - 1
                        If item(index + j).Ang <> ang(j) Then Exit For
                        maxlylinshuxing.Add(item(index + j))
                    Next
                    If j < ang.Count - 1 Then
                        maxlylinshuxing.Clear()
                    Else
                        Exit For
                    End If
                Next

                Dim defuagraphy1 = maxlylinshuxing.Where(Function(LIN) ComponentMath.Point2IsSame(LIN.pt1, maxlylinshuxing(0).pt1)).First
                Dim defuagraphy2 = maxlylinshuxing.Where(Function(LIN) Not ComponentMath.Point2IsSame(LIN.pt1, maxlylinshuxing(0).pt1)).First

                Dim needradio1 As Double = 0
                Dim needradio2 As Double = 0
                Dim needScale As List(Of GraphyInfo) = Nothing
                ' Candidates are scored exactly as in the first pass, this time against the cyclic
                ' starts of the GetJXObj block.
                For rotateObjI = 0 To rotateObjGraphyinfoList.Count - 1
                    Dim rotateObjitem = rotateObjGraphyinfoList(rotateObjI)
                    Dim rotatelistangListdistancelist As New List(Of Double)
                    For Each lin As GraphyInfo In rotateObjitem
                        rotatelistangListdistancelist.Add(lin.Ang)
                    Next
                    '进行夹角判定
                    Dim k As Integer = 0
                    For k = 0 To item.Length - 1
                        If Not ComponentMath.IsSameAngle1(item(k).Ang, rotateObjitem(k).Ang) Then Exit For
                    Next
                    If k < item.Length Then Continue For
                    rotatelistangListdistancelist = GetSubAngle(rotatelistangListdistancelist)
                    If rotatelistangListdistancelist.Count = 1 AndAlso rotateObjitem.Length > 1 Then rotatelistangListdistancelist.Add(rotateObjitem(1).Ang)

                    '对每一个角度进行循环，构建最大的子集
                    Dim maxsameDistanceList As New List(Of GraphyInfo)
                    Dim rotateList As List(Of GraphyInfo) = rotateObjitem.ToList()
                    For index = 0 To rotateList.Count - 1
                        Dim templist As New List(Of Integer)
                        Dim j As Integer = 0
                        For j = 0 To rotatelistangListdistancelist.Count - 1
                            If rotateList(index + j).Ang <> rotatelistangListdistancelist(j) Then Exit For
                            maxsameDistanceList.Add(rotateList(index + j))
                            templist.Add(index + j)
                        Next
                        If j < rotatelistangListdistancelist.Count - 1 Then
                            maxsameDistanceList.Clear()
                        Else
                            For j = templist.Count - 1 To 0 Step -1
                                rotateList.RemoveAt(templist(j))
                            Next
                            Exit For
                        End If
                    Next
                    Dim rotatelistangListdistancelist1 = maxsameDistanceList.Where(Function(LIN) ComponentMath.Point2IsSame(LIN.pt1, maxsameDistanceList(0).pt1)).First
                    Dim rotatelistangListdistancelist2 = maxsameDistanceList.Where(Function(LIN) Not ComponentMath.Point2IsSame(LIN.pt1, maxsameDistanceList(0).pt1)).First

                    Dim ration1 As Double = defuagraphy1.Len / rotatelistangListdistancelist1.Len
                    Dim ration2 As Double = defuagraphy2.Len / rotatelistangListdistancelist2.Len

                    If Math.Abs(ration1 - 1) <= Math.Abs(needradio1 - 1) AndAlso Math.Abs(ration2 - 1) <= Math.Abs(needradio2 - 1) Then
                        needradio1 = ration1
                        needradio2 = ration2
                        needScale = maxsameDistanceList
                    End If

                    If rotateList.Count = rotatelistangListdistancelist.Count Then
                        rotatelistangListdistancelist1 = rotateList.Where(Function(LIN) ComponentMath.Point2IsSame(LIN.pt1, rotateList(0).pt1)).First
                        rotatelistangListdistancelist2 = rotateList.Where(Function(LIN) Not ComponentMath.Point2IsSame(LIN.pt1, rotateList(0).pt1)).First

                        ration1 = defuagraphy1.Len / rotatelistangListdistancelist1.Len
                        ration2 = defuagraphy2.Len / rotatelistangListdistancelist2.Len

                        If Math.Abs(ration1 - 1) <= Math.Abs(needradio1 - 1) AndAlso Math.Abs(ration2 - 1) <= Math.Abs(needradio2 - 1) Then
                            needradio1 = ration1
                            needradio2 = ration2
                            needScale = rotateList
                        End If
                    End If

                Next
                If needScale IsNot Nothing Then
                    '如果存在的话，就是说，和这个子集中的直线垂直或平行的直线就是这个图元的标准线

                    Dim rotatelistangListdistancelist As GraphyInfo = needScale.Where(Function(LIN) Not ComponentMath.Point2IsSame(LIN.pt1, needScale(0).pt1)).First


                    Dim x1 As Double = ComponentMath.GetLineAngle(defuagraphy2.pt2, defuagraphy2.pt1)
                    Dim x2 As Double = ComponentMath.GetLineAngle(rotatelistangListdistancelist.pt2, rotatelistangListdistancelist.pt1)

                    angle = x1 - x2

                    angle = CInt(angle)

                    If Math.Abs(angle) < 0.01 Then
                        angle = 0
                    End If

                    If angle < 0 Then
                        angle = 360 + angle
                    End If

                    Pt = rotatelistangListdistancelist.pt1
                    ' Isjx is set before the IsZFX check, so it reads True even when Nothing is
                    ' returned with angle 0.
                    Isjx = True
                    If SameGraphyClass.IsZFX(defualtObj) Then
                        angle = 0
                        Return Nothing
                    End If
                    ' The returned block is the one from GetJXObj, not rotateObj, turned about Pt.
                    Return LayerObjectClass.GetRotateObj(jx, angle, rotatelistangListdistancelist.pt1)

                End If
            Next

        End If
        ' Reached when both passes fail. angle may already hold 0 if the zero-angle branch sent
        ' control to the GetJXObj search.
        Return Nothing

    End Function

    ''' <summary>
    ''' 将关于图元中的线段的信息按照长度进行排序
    ''' 1、构建一个数组类的序列。2、按照长度进行细分
    ''' </summary>
    ''' <param name="Graphyinfos"></param>
    ''' <param name="GraphyInfolist"></param>
    ''' <param name="reMaxLen"></param>
    Private Shared Sub OrderGraphyInfo(Graphyinfos() As GraphyInfo, ByRef GraphyInfolist As List(Of GraphyInfo()), ByRef reMaxLen As Double)
        ' A Nothing input leaves GraphyInfolist and reMaxLen as they were.
        If Graphyinfos Is Nothing Then Exit Sub
        ' The first pass finds the greatest edge length.
        Dim maxlen As Double = 0
        Dim zcang As Integer = 0
        For ig = 0 To Graphyinfos.Length - 1
            Dim len0 = Graphyinfos(ig).Len
            If maxlen < len0 Then
                zcang = ig
                maxlen = len0
            End If
        Next

        Dim index() As Integer = Nothing
        ' Every edge within 0.01 of that length counts as a longest edge, and ReDim Preserve grows
        ' index by one for each. Because the maximum itself always qualifies, index is never left
        ' Nothing for a non-empty input.
        For ig = 0 To Graphyinfos.Length - 1
            Dim len0 = Graphyinfos(ig).Len
            If Math.Abs(len0 - maxlen) < 0.01 Then
                If index Is Nothing Then
                    ReDim index(0)
                Else
                    ReDim Preserve index(index.Length)
                End If
                index(index.Length - 1) = ig
            End If
        Next

        ' For each longest edge, a full-length copy is built that starts at that edge and wraps
        ' round. For example, lengths [3,5,2,5] give [5,2,5,3] and [5,3,5,2].
        GraphyInfolist = New List(Of GraphyInfo())
        For Each ig In index
            Dim instance(Graphyinfos.Length - 1) As GraphyInfo
            ' Elements from ig to the end fill the front, then elements 0 to ig-1 fill the tail
            ' starting at Length - ig.
            For ig1 = ig To Graphyinfos.Length - 1
                instance(ig1 - ig) = Graphyinfos(ig1)
            Next
            For ig2 = 0 To ig - 1
                instance(Graphyinfos.Length - ig + ig2) = Graphyinfos(ig2)
            Next
            GraphyInfolist.Add(instance)
        Next
        reMaxLen = maxlen
    End Sub

    ''' <summary>
    ''' 获取最大的列表子集，使其存在最小的循环节(参时含有阵列时的情况)
    ''' </summary>
    ''' <param name="anglelist"></param>
    ''' <returns></returns>
    Public Shared Function GetSubAngle(anglelist As List(Of Double)) As List(Of Double)
        ' Nothing or an empty list gives Nothing.
        If anglelist Is Nothing OrElse anglelist.Count = 0 Then Return Nothing
        Dim anglelistCount As Integer = anglelist.Count

        ' Periods are tried from 1 upward, but only those that divide the count. A period fits
        ' when every element is within 0.01 of the element at the same position in the first
        ' block. The first fit is the shortest unit, returned as a new list of its first i angles.
        ' Example: [90,270,90,270] fails i=1 at the second element and fits at i=2, giving
        ' [90,270].
        Dim i As Integer = 1
        Do Until i >= anglelistCount
            If anglelistCount Mod i = 0 Then
                ' j is declared outside the loop so its final value shows whether the loop
                ' completed. It reaches Count only when no element broke the pattern.
                Dim j As Integer = 0
                For j = 0 To anglelistCount - 1
                    Dim num = j Mod i
                    If Math.Abs(anglelist(j) - anglelist(num)) < 0.01 Then
                        Continue For
                    Else
                        Exit For
                    End If
                Next
                '找到此时的子集
                If j > anglelistCount - 1 Then
                    Dim templist As New List(Of Double)
                    For k As Integer = 0 To i - 1
                        templist.Add(anglelist(k))
                    Next
                    Return templist
                Else
                    i = i + 1
                End If
            Else
                i = i + 1
            End If
        Loop

        ' No shorter period fits, as with a single angle or [90,270,180], so the input list itself
        ' is returned rather than a new list.
        Return anglelist
    End Function

End Class
