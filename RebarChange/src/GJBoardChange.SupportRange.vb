' Works out the support range of a slab span for rebar detection. It classifies how a board line
' meets beams, core walls or independent members, sets the rebar type fields on a BoardInfoClass,
' and narrows the two range lengths bzfwLen1 and bzfwLen2 on either side. GetLineBeamOrWallByInter
' drives the flow: it seeds both lengths with Double.MaxValue, collects supports through GetZZ,
' and picks a branch by which support lists are filled. It then fills any length left at that
' sentinel from the first beam or core wall. RebarTypeByOtherZZ handles spans meeting only
' independent members, and GetNonSuppotBZFW builds a range outline from the shared scope lines,
' arcs and size lines, consuming arcs as it goes. GetETheSameBoard groups rebar types by element
' and angle in a shared Collection.
Option Strict Off
Option Explicit On
Imports BaseDll.DataTreatment
Imports CadLib
Imports GraphicsMathLib
Imports GraphicsMathLib.ComponentMath
Imports GraphicsMathLib.LayerObjectClass
Imports DM

Partial Public Class GJBoardChange
    ''' <summary>
    ''' Records info.bjType under an element key and the board line's angle. The key is the Id as
    ''' text when nonzero, otherwise MxId. The angle is rounded to Integer by CInt, so 89.6 and 90.4
    ''' share key 90. A second type at the same angle is appended with an underscore, so "U" then
    ''' "L" gives "U_L". When Id is 0 and MxId is empty, nothing is recorded.
    ''' </summary>
    Private Shared Sub GetETheSameBoard(ByVal ETheSameBoard As Collection, ByVal info As BoardInfoClass, ByVal floorEle As BoardProfle)
        Dim pt1 As New PointDouble
        Dim pt2 As New PointDouble
        ' The angle follows the end order returned by GetLocationLeftAndRight, not the order of
        ' ps(0) and ps(1).
        GetLocationLeftAndRight(info.boardLine.ps(0), info.boardLine.ps(1), pt1, pt2)
        Dim ang As Double = GraphicsMathLib.ComponentMath.GetLineAngle(pt1, pt2)
        Dim angDic As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
        If floorEle.Id <> 0 Then
            If ETheSameBoard.Contains(CStr(floorEle.Id)) Then
                angDic = ETheSameBoard.Item(CStr(floorEle.Id))
                If angDic.ContainsKey(CInt(ang)) Then
                    angDic(CInt(ang)) = angDic(CInt(ang)) & "_" & info.bjType
                Else
                    angDic.Add(CInt(ang), info.bjType)
                End If
            Else
                ' The new dictionary goes into the Collection before it is filled; the Collection
                ' holds the same instance, so the entry added on the next line is visible through
                ' it.
                ETheSameBoard.Add(angDic, CStr(floorEle.Id))
                angDic.Add(CInt(ang), info.bjType)
            End If
        ElseIf Not String.IsNullOrEmpty(floorEle.MxId) Then
            If ETheSameBoard.Contains(floorEle.MxId) Then
                angDic = ETheSameBoard.Item(floorEle.MxId)
                If angDic.ContainsKey(CInt(ang)) Then
                    angDic(CInt(ang)) = angDic(CInt(ang)) & "_" & info.bjType
                Else
                    angDic.Add(CInt(ang), info.bjType)
                End If
            Else
                ETheSameBoard.Add(angDic, floorEle.MxId)
                angDic.Add(CInt(ang), info.bjType)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Classifies the span between pt1 and pt2 by its supports and fills info's layout, rebar type
    ''' and range lengths; returns the code from the first GetZZ call.
    ''' </summary>
    Private Function GetLineBeamOrWallByInter(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByVal pBoardParam As BoardParam, ByRef info As BoardInfoClass) As Integer
        Dim retr As Integer = 0
        ' Double.MaxValue marks a range length as not yet found. RebarTypeByOtherZZ only lowers
        ' these values, and the blocks at the end replace any length still at this value.
        info.bzfwLen1 = Double.MaxValue
        info.bzfwLen2 = Double.MaxValue
        Dim baseProLst As New List(Of BaseProfle)
        retr = GetZZ(pt1, pt2, baseProLst, info, 1)
        ' Mode 2 is only tried when mode 1 returns 0 and independent columns exist; it shares
        ' baseProLst and info with the first call, and its return code is discarded.
        If retr = 0 AndAlso pBoardParam.IndependentCol.Count > 0 Then
            GetZZ(pt1, pt2, baseProLst, info, 2)
        End If
        ' Branch order matters. Any beam or core wall gives "序号2", and no support of any kind
        ' gives "序号3". Only independent members give "序号1" and defer to RebarTypeByOtherZZ.
        If info.BeamList.Count + info.CoreWallList.Count > 0 Then
            '在墙梁创建板
            Dim hasZZ As Boolean = True
            info.Layout = "序号2"
            GetBoard(pt1, pt2, pBoardParam, info, hasZZ)
            '根据支座判断板的类型，及计算板钢筋长度，支座范围
            RebarTypeByZZ(info)
            GetBZFWByBase(pt1, pt2, baseProLst, info)
        ElseIf info.BeamList.Count + info.CoreWallList.Count + info.IndependentList.Count = 0 Then
            Dim hasZZ As Boolean = False
            info.Layout = "序号3"
            GetBoard(pt1, pt2, pBoardParam, info, hasZZ)
            '根据支座判断板的类型，及计算板钢筋长度，支座范围
            RebarTypeByBoard(pt1, pt2, info)
            GetBZFWByBoard(pt1, pt2, info)
        ElseIf info.IndependentList.Count > 0 Then
            info.Layout = "序号1"
            GetBoard(pt1, pt2, pBoardParam, info, False)
            RebarTypeByOtherZZ(pt1, pt2, info)
        End If

        ' Fallback when the first length is still unset. The board line's crossing with the first
        ' beam (or, with no beam, the first core wall) is measured to that profile's end on the
        ' side GetDirection reports as 1. With neither list filled, pt stays the default point and
        ' the whole board line length is used.
        If info.bzfwLen1 = Double.MaxValue Then
            Dim pt As New PointDouble
            Dim pt11 As New PointDouble
            Dim pt12 As New PointDouble
            If info.BeamList.Count > 0 Then
                pt = LayerObjectClass.GetTowGraphyPt(info.BeamList.Item(0).Profle, info.boardLine)
                info.BeamList.Item(0).Profle.GetBegEndPoint(pt11, pt12)
            ElseIf info.CoreWallList.Count > 0 Then
                pt = LayerObjectClass.GetTowGraphyPt(info.CoreWallList.Item(0).Profle, info.boardLine)
                info.CoreWallList.Item(0).Profle.GetBegEndPoint(pt11, pt12)
            End If
            If Not pt.Equals(New PointDouble) Then
                Dim dir As Integer = GetDirection(pt1, pt2, pt11)
                If dir = 1 Then
                    info.bzfwLen1 = CalcDistance(pt11, pt)
                Else
                    info.bzfwLen1 = CalcDistance(pt12, pt)
                End If
            Else
                info.bzfwLen1 = info.boardLine.CalcLen
            End If
        End If
        ' Mirrors the block above for the second length, using the profile end on the -1 side; if
        ' pt11 lies on side 1, bzfwLen1 uses pt11 and bzfwLen2 uses pt12.
        If info.bzfwLen2 = Double.MaxValue Then
            Dim pt As New PointDouble
            Dim pt11 As New PointDouble
            Dim pt12 As New PointDouble
            If info.BeamList.Count > 0 Then
                pt = LayerObjectClass.GetTowGraphyPt(info.BeamList.Item(0).Profle, info.boardLine)
                info.BeamList.Item(0).Profle.GetBegEndPoint(pt11, pt12)
            ElseIf info.CoreWallList.Count > 0 Then
                pt = LayerObjectClass.GetTowGraphyPt(info.CoreWallList.Item(0).Profle, info.boardLine)
                info.CoreWallList.Item(0).Profle.GetBegEndPoint(pt11, pt12)
            End If
            If Not pt.Equals(New PointDouble) Then
                Dim dir As Integer = GetDirection(pt1, pt2, pt11)
                If dir = -1 Then
                    info.bzfwLen2 = CalcDistance(pt11, pt)
                Else
                    info.bzfwLen2 = CalcDistance(pt12, pt)
                End If
            Else
                info.bzfwLen2 = info.boardLine.CalcLen
            End If
        End If
        GetLineBeamOrWallByInter = retr
    End Function
    ''' <summary>
    ''' Handles spans whose only supports are independent members. It picks the rebar type from how
    ''' often the board line crosses them, trims the board line to a member edge, narrows both range
    ''' lengths and may set info.bzfwLineObj.
    ''' </summary>
    Private Sub RebarTypeByOtherZZ(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByVal info As BoardInfoClass)
        If info.IndependentList.Count = 1 Then
            Dim independentPosition As String = Nothing
            ' With a single member, a PointInBeam result of 2 hands the span to JudgeType and
            ' drops the member, so the span is left with no independent support.
            Dim intterm As Integer = PointInBeam(info, independentPosition)
            If intterm = 2 Then
                JudgeType(hookLines, info)
                info.IndependentList.Clear()
                Return
            End If
        End If
        Dim pts As New List(Of PointDouble)
        Dim pt11 As New PointDouble
        Dim pt12 As New PointDouble
        Dim uiGraphy As CadLib.GraphicsBlock = Nothing
        Dim dir As Integer
        ' Crossings from all members are pooled, and their count selects the case below.
        For Each independentProfile As IndependentProfle In info.IndependentList
            pts.AddRange(CADCommGraphyClass.GetTowObjsIntersectPts(info.boardLine, independentProfile.Profle))
        Next
        ' One crossing means a span end lies inside a member; info.pt keeps that crossing.
        If pts.Count = 1 Then
            info.bjType = "U"
            info.bjName = "无梁板U型筋"
            info.bjTCType = "TC14502"
            info.pt = pts(0)
            Dim uiGraphy2 As CadLib.GraphicsBlock = Nothing
            ' Takes the first child block of the member unions that the board line crosses; that
            ' child's two ends bound the range lengths.
            For Each profileItem In info.IndependentList
                For Each profileItemChild As CadLib.GraphicsBlock In DirectCast(profileItem.Profle, CadLib.UnionBlock).data
                    If Not CADCommGraphyClass.TowGrapsIsIntersect(info.boardLine, profileItemChild) Then Continue For
                    uiGraphy2 = profileItemChild
                    Exit For
                Next
            Next
            uiGraphy2.GetBegEndPoint(pt11, pt12)
            dir = GetDirection(pt1, pt2, pt11)
            ' Each end narrows the length for its side only when it is more than 0.01 from the
            ' crossing and shorter than the current value; a zero or longer distance leaves the
            ' length unchanged.
            If dir = 1 Then
                Dim dis As Double = CalcDistance(pts(0), pt11)
                If dis > 0.01 AndAlso dis < info.bzfwLen1 Then info.bzfwLen1 = dis
            End If
            If dir = -1 Then
                Dim dis As Double = CalcDistance(pts(0), pt11)
                If dis > 0.01 AndAlso dis < info.bzfwLen2 Then info.bzfwLen2 = dis
            End If
            dir = GetDirection(pt1, pt2, pt12)
            If dir = 1 Then
                Dim dis As Double = CalcDistance(pts(0), pt12)
                If dis > 0.01 AndAlso dis < info.bzfwLen1 Then info.bzfwLen1 = dis
            End If
            If dir = -1 Then
                Dim dis As Double = CalcDistance(pts(0), pt12)
                If dis > 0.01 AndAlso dis < info.bzfwLen2 Then info.bzfwLen2 = dis
            End If
            ' Whichever span end lies inside the first member is moved to the crossing, so the
            ' rebuilt board line stops at that member's edge; Direction records which end was cut.
            Dim isInDownBeam As Boolean = OverlayClass.IsPointInGraphy(info.IndependentList(0).Profle, pt1)

            If isInDownBeam Then
                info.Direction = "板垂直向下加构件"
                pt1 = pts(0)
                info.boardLine = LayerObjectClass.ConstructGraphy(pt1, pt2)
            Else
                info.Direction = "板水平向右加构件"
                pt2 = pts(0)
                info.boardLine = LayerObjectClass.ConstructGraphy(pt1, pt2)
            End If
            Return
        ElseIf info.IndependentList.Count = 1 AndAlso pts.Count = 2 OrElse (pts.Count <= info.IndependentList.Count * 2 AndAlso pts.Count > info.IndependentList.Count) Then
            '如果存在上边是梁和下边是板的情况，则说明梁的侧壁没有伸入板中，需要把板线调整到梁的侧壁(不含边坡)
            info.bjType = "U或侧U"
            info.bjName = "U型筋或侧U型筋"
            info.bjTCType = "TC05-08"
            Dim UIDirect As String = Nothing
            ' PointInBeam reports whether and on which side a U bar is present. The crossings are
            ' sorted first so that First and Last are the outer ones.
            Dim hasUI As Integer = PointInBeam(info, UIDirect)
            OrderClass.PtOrder(pts, 2)
            ' With no U side, both ends move to the outer crossings. With one U side, only that
            ' end moves, and an empty bjSize is seeded from the matching comma-separated part of
            ' dicUIInfo with 0 for the other side. For example, "a,b" gives "a_0" on the left or
            ' "0_b" on the right.
            If hasUI = 0 Then
                pt1 = pts.First
                pt2 = pts.Last
            ElseIf UIDirect = "左边为U" Then
                pt1 = pts.First
                If String.IsNullOrEmpty(info.bjSize) Then info.bjSize = dicUIInfo("上U筋左标注").Split(","c)(0) & "_" & 0
            ElseIf UIDirect = "右边为U" Then
                pt2 = pts.Last
                If String.IsNullOrEmpty(info.bjSize) Then info.bjSize = 0 & "_" & dicUIInfo("上U筋左标注").Split(","c)(1)
            End If

            info.boardLine = LayerObjectClass.ConstructGraphy(pt1, pt2)
            '板的底部与此构件相交的点
            For Each profileItem In info.IndependentList
                For Each profileItemChild As CadLib.GraphicsBlock In DirectCast(profileItem.Profle, CadLib.UnionBlock).data
                    If Not CADCommGraphyClass.TowGrapsIsIntersect(info.boardLine, profileItemChild) Then Continue For
                    uiGraphy = profileItemChild
                    Exit For
                Next
            Next
            ' Crossings are recomputed against the chosen child alone because the board line has
            ' just been rebuilt.
            pts = CADCommGraphyClass.GetTowObjsIntersectPts(info.boardLine, uiGraphy)
            uiGraphy.GetBegEndPoint(pt11, pt12)
            '跟bjSize的顺序是一样的
            dir = GetDirection(pt1, pt2, pt11)
            If dir = 1 Then
                Dim dis As Double = CalcDistance(pts(0), pt11)
                If dis > 0.01 AndAlso dis < info.bzfwLen1 Then info.bzfwLen1 = dis
            End If
            If dir = -1 Then
                Dim dis As Double = CalcDistance(pts(0), pt11)
                If dis > 0.01 AndAlso dis < info.bzfwLen2 Then info.bzfwLen2 = dis
            End If
            dir = GetDirection(pt1, pt2, pt12)
            If dir = 1 Then
                Dim dis As Double = CalcDistance(pts(0), pt12)
                If dis > 0.01 AndAlso dis < info.bzfwLen1 Then info.bzfwLen1 = dis
            End If
            If dir = -1 Then
                Dim dis As Double = CalcDistance(pts(0), pt12)
                If dis > 0.01 AndAlso dis < info.bzfwLen2 Then info.bzfwLen2 = dis
            End If
            ' The range outline comes from the first member's DblMbr, not from the child used for
            ' the lengths.
            Dim uiGraphy3 = CADCommGraphyClass.GetUnionGraphyByMbr(info.IndependentList.Item(0).Profle.DblMbr)
            info.bzfwLineObj = uiGraphy3
        ElseIf info.IndependentList.Count >= 1 Then
            ' Reached when the crossing count fits neither case above; only a span with both ends
            ' inside members is changed here.
            Dim isPt1In As Boolean = False
            Dim isPt2In As Boolean = False
            For Each independentProfile As IndependentProfle In info.IndependentList
                ' Each member is tested for both ends of the span.
                If OverlayClass.IsPointInGraphy(independentProfile.Profle, pt1) Then
                    isPt1In = True
                End If
                If OverlayClass.IsPointInGraphy(independentProfile.Profle, pt2) Then
                    isPt2In = True
                End If
            Next
            ' With both ends inside, JudgeType decides the type. A lone member is then dropped;
            ' otherwise the outline is built from the board line and one crossed child.
            If isPt1In AndAlso isPt2In Then
                JudgeType(hookLines, info)
                If info.IndependentList.Count = 1 Then
                    info.IndependentList.Clear()
                Else
                    Dim maxLine As GraphicsBlock = Nothing
                    For Each independentProfile As IndependentProfle In info.IndependentList
                        For Each profileItemChild As GraphicsBlock In DirectCast(independentProfile.Profle, UnionBlock).data
                            If Not CADCommGraphyClass.TowGrapsIsIntersect(info.boardLine, profileItemChild) Then Continue For
                            ' A child is skipped only when it is longer than the one kept, so the
                            ' shortest crossed child wins, with ties going to the later one.
                            If maxLine IsNot Nothing AndAlso profileItemChild.CalcLen > maxLine.CalcLen Then Continue For
                            maxLine = profileItemChild
                        Next
                    Next
                    ' If no child is crossed, bzfwLineObj is left unchanged.
                    If maxLine Is Nothing Then Return
                    Dim ary(0 To 1) As GraphicsBlock
                    ary(0) = maxLine : ary(1) = info.boardLine
                    Dim uiGraphy3 = LayerObjectClass.ConstructGraphy(ary)
                    info.bzfwLineObj = CADCommGraphyClass.GetUnionGraphyByMbr(uiGraphy3.DblMbr)
                End If

            End If
        End If

    End Sub
    ''' <summary>
    ''' Builds a range outline for a span from the scope data. It looks for a scope line that
    ''' crosses the board line at right angles and carries an arc, cuts that line at the size lines,
    ''' and spans the piece that crosses the board line.
    ''' </summary>
    Private Sub GetNonSuppotBZFW(ByRef info As BoardInfoClass)
        ' Scope lines are walked from the end, and the first one that yields an outline ends the
        ' search.
        For index As Integer = scopeGraphyData.ScopeLines.Count - 1 To 0 Step -1
            Dim lineGphy As CadLib.GraphicsBlock = scopeGraphyData.ScopeLines(index)
            Dim pt1 As New PointDouble
            Dim pt2 As New PointDouble
            GetLocationLeftAndRight(info.boardLine.ps(0), info.boardLine.ps(1), pt1, pt2)
            Dim pts As List(Of PointDouble) = CADCommGraphyClass.GetTowObjsIntersectPts(lineGphy, info.boardLine)
            If pts Is Nothing OrElse pts.Count = 0 Then Continue For
            If GraphicsMathLib.LayerObjectClass.IsVirticalObj(lineGphy, info.boardLine) = True Then
                '此直线与板跨方向垂直
                '并且此直线上没有支座
                Dim isHasInperndent As Boolean = False
                For index2 As Integer = scopeGraphyData.ScopeArcs.Count - 1 To 0 Step -1
                    Dim arc As CadLib.ArcBlock = scopeGraphyData.ScopeArcs(index2)
                    ' Only the outline built from the arc's DblMbr is tested, not the arc curve
                    ' itself.
                    Dim arcGraphy As CadLib.GraphicsBlock = CADCommGraphyClass.GetUnionGraphyByMbr(arc.DblMbr)
                    '与此直线相交的弧线，要在直线的范围内，不然会把板在范围外的侧边判断为边支座。只需要判断交点是否在在arc的范围内即可
                    If CADCommGraphyClass.TowGrapsIsIntersect(lineGphy, arcGraphy) = False OrElse GraphicsMathLib.OverlayClass.IsPointInGraphy(arcGraphy, pts(0)) = False Then Continue For
                    isHasInperndent = True
                    '从可服务的数据中删除，以免重复搜索
                    scopeGraphyData.ScopeArcs.RemoveAt(index2)
                    Exit For
                Next
                If isHasInperndent = False Then Continue For
                '找到范围内所有交点，组成分割此直线的线
                Dim pts2 As New List(Of PointDouble)
                For index5 As Integer = scopeGraphyData.ScopeSizeLines.Count - 1 To 0 Step -1
                    Dim sizeLnGphy As GraphicsBlock = scopeGraphyData.ScopeSizeLines(index5)
                    Dim pts4 As List(Of PointDouble) = CADCommGraphyClass.GetTowObjsIntersectPts(sizeLnGphy, lineGphy)
                    If pts4 Is Nothing OrElse pts4.Count = 0 Then Continue For
                    pts2.Add(pts4(0))
                Next
                ' With no size line crossing it, the whole scope line becomes the single piece.
                If pts2.Count = 0 Then
                    Dim ptSt2 As PointDouble = Nothing
                    Dim ptE2 As PointDouble = Nothing
                    lineGphy.GetBegEndPoint(ptSt2, ptE2)
                    pts2.Add(ptSt2) : pts2.Add(ptE2)
                End If
                ' Sorting makes consecutive points form the pieces tested below.
                OrderClass.PtOrder(pts2, 2)
                '查找到冰符号所在的线
                Dim bzfwLineObj2 As CadLib.GraphicsBlock = Nothing
                For index4 As Integer = 0 To pts2.Count - 2
                    Dim ptSt As PointDouble = pts2(index4)
                    Dim ptE As PointDouble = pts2(index4 + 1)
                    Dim iLnGphy2 As GraphicsBlock = GraphicsMathLib.LayerObjectClass.ConstructGraphy(ptSt, ptE)
                    If CADCommGraphyClass.TowGrapsIsIntersect(iLnGphy2, info.boardLine) Then
                        ' Each end of the crossing piece sets the length for its side to its
                        ' distance from the board line crossing; unlike the checks in
                        ' RebarTypeByOtherZZ, these overwrite. Ends 1200 and 800 away on sides 1
                        ' and -1 give bzfwLen1 = 1200 and bzfwLen2 = 800.
                        Dim dir As Integer = GetDirection(pt1, pt2, ptSt)
                        If dir = 1 Then
                            info.bzfwLen1 = CalcDistance(ptSt, pts(0))
                        Else
                            info.bzfwLen2 = CalcDistance(ptSt, pts(0))
                        End If
                        dir = GetDirection(pt1, pt2, ptE)
                        If dir = 1 Then
                            info.bzfwLen1 = CalcDistance(ptE, pts(0))
                        Else
                            info.bzfwLen2 = CalcDistance(ptE, pts(0))
                        End If
                        Dim jiaJiao As Double = GraphicsMathLib.ComponentMath.GetLineAngle(pt2, pt1)
                        Dim bzfwMVObj2 As GraphicsBlock = Nothing
                        ' The board line is shifted by bzfwLen1 at the pt2-to-pt1 angle plus 90
                        ' and by bzfwLen2 at that angle minus 90. The four shifted ends, reordered
                        ' by GetLocationLeftAndRight, form a closed outline whose first point is
                        ' repeated at the end.
                        LayerObjectClass.GetMoveObj(info.boardLine, info.bzfwLen1, jiaJiao + 90, bzfwMVObj2)
                        Dim bzfwMVObj3 As GraphicsBlock = Nothing
                        LayerObjectClass.GetMoveObj(info.boardLine, info.bzfwLen2, jiaJiao - 90, bzfwMVObj3)
                        Dim bzfwMVPt3 As PointDouble = Nothing
                        Dim bzfwMVPt4 As PointDouble = Nothing
                        bzfwMVObj2.GetBegEndPoint(bzfwMVPt3, bzfwMVPt4)
                        GetLocationLeftAndRight(bzfwMVPt3, bzfwMVPt4, bzfwMVPt3, bzfwMVPt4)
                        Dim bzfwMVPt5, bzfwMVPt6 As PointDouble
                        bzfwMVObj3.GetBegEndPoint(bzfwMVPt5, bzfwMVPt6)
                        GetLocationLeftAndRight(bzfwMVPt5, bzfwMVPt6, bzfwMVPt5, bzfwMVPt6)
                        Dim filePts(0 To 4) As PointDouble
                        filePts(0) = bzfwMVPt3 : filePts(1) = bzfwMVPt4
                        filePts(2) = bzfwMVPt6 : filePts(3) = bzfwMVPt5
                        filePts(4) = bzfwMVPt3
                        bzfwLineObj2 = GraphicsMathLib.LayerObjectClass.ConstructGraphy1(filePts)
                        Exit For
                    End If
                Next
                If bzfwLineObj2 IsNot Nothing Then
                    info.bzfwLineObj = bzfwLineObj2
                    Exit For
                End If
            End If
        Next
    End Sub
End Class
