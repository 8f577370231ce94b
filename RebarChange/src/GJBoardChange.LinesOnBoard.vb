' Measures, for rebar entries of type ZFYJIN or YFYJIN, the nearest distance from the middle of
' the entry's board edge to a qualifying outline on each side of that edge. It also supplies the
' geometry helpers this measurement needs. LinesOnBoardSetBZFW builds a sweep segment
' perpendicular to the edge and queries quadTreeZz in BoardQuadData with a box around it. It keeps
' only the candidate outlines that GetProfle finds touching one of the entry's beams or core
' walls, then intersects each kept outline with the sweep. GetLocationLeftAndRight orders the
' edge's endpoints, and GetDirection tells which side of that ordered edge a hit lies on; the
' shortest hit per side is written to bzfwLen1 or bzfwLen2.
Option Strict Off
Option Explicit On

Imports MxDrawXLib
Imports System.Runtime.InteropServices
Imports System.Collections.Generic

Imports CadLib
Imports GraphicsMathLib
Imports MXCADDRAWCLASS

Partial Public Class GJBoardChange

    ''' <summary>
    ''' Each dictionary is paired with the quad tree beside it: ids returned by a tree's
    ''' GetIdListByMBR are looked up in the matching dictionary, and an id the dictionary lacks is
    ''' skipped through TryGetValue.
    ''' </summary>
    Class BoardQuadDataClass
        Public zzObjs As New Dictionary(Of Integer, BaseProfle)
        Public quadTreeZz As New QuadTreeClass

        Public bzObjs As New Dictionary(Of Integer, TextData)
        Public quadTreeBz As New QuadTreeClass

        Public boardObjs As New Dictionary(Of Integer, BoardProfle)
        Public quadTreeBoard As New QuadTreeClass
    End Class

    Private Class ScopeGraphyDataClass
        Public ScopeSizeLines As New List(Of GraphicsBlock)     '宽度参照线
        Public ScopeLines As New List(Of GraphicsBlock)         '楼板边或其他边线
        Public ScopeArcs As New List(Of ArcBlock)               '圆弧对象组
    End Class
    ''' <summary>
    ''' Returns True when Profle meets BeseProfle_, allowing some extension of either shape, and
    ''' leaves the accepted crossing in pt. On a False return pt may still hold a rejected
    ''' candidate. A pair where BeseProfle_ is a polyline and Profle is neither a polyline nor an
    ''' arc falls through every branch and returns False.
    ''' </summary>
    Private Function GetProfle(Profle As GraphicsBlock, BeseProfle_ As GraphicsBlock, ByRef pt As PointDouble) As Boolean
        If BeseProfle_ Is Nothing Or Profle Is Nothing Then Return False
        Dim isIntersect As Boolean = False
        Dim bpt As New PointDouble, ept As New PointDouble
        Dim MPt As New PointDouble, NPt As New PointDouble
        Dim MNobj As GraphicsBlock, bzlObj As GraphicsBlock
        ' Only the first two vertices of each polyline are used, so each is treated as a single
        ' straight segment.
        If TypeOf BeseProfle_ Is PolyLineBlock AndAlso TypeOf Profle Is PolyLineBlock Then '线与线
            Profle.GetBegEndPoint(bpt, ept)
            bpt = GetExtendPt(ept, bpt, 250)
            ept = GetExtendPt(bpt, ept, 250)
            ' The base segment is ordered and stretched 1500 at both ends, while Profle is
            ' stretched only 250. A crossing near the base's ends still counts, but it must lie
            ' within 250 of Profle's own ends.
            GetLocationLeftAndRight(DirectCast(BeseProfle_, PolyLineBlock).ps(0), DirectCast(BeseProfle_, PolyLineBlock).ps(1), MPt, NPt)
            MPt = GetExtendPt(NPt, MPt, 1500)
            NPt = GetExtendPt(MPt, NPt, 1500)
            MNobj = ConstructGraphy(MPt, NPt)
            bzlObj = ConstructGraphy(bpt, ept)
            ' The coarse object test runs first; the exact point then comes from the two infinite
            ' lines and is accepted only if it falls on Profle's stretched segment.
            If IsIntersection(bzlObj, MNobj) Then
                pt = GetTowLineIntersecPt(MPt, NPt, bpt, ept)
                If Not GraphicsMathLib.ComponentMath.IsOnSect(pt, bpt, ept) Then Return False
                isIntersect = True
            End If
        ElseIf TypeOf Profle Is ArcBlock Then '线与圆弧
            ' Both shapes are stretched by 280 for a quick reject: the pair is dropped only when
            ' neither the stretched pair nor the original pair intersects.
            Dim BeseProfleExtendObj As GraphicsBlock = Nothing
            '延伸线段
            BeseProfleExtendObj = GetExtendLineArc(BeseProfle_, 280)
            '延伸圆弧
            Dim ProfleExtendObj As GraphicsBlock = Nothing
            ProfleExtendObj = GetExtendLineArc(Profle, 280)
            If IsIntersection(BeseProfleExtendObj, ProfleExtendObj) = False AndAlso IsIntersection(BeseProfle_, Profle) = False Then
                Return False
            End If
            If TypeOf BeseProfle_ Is ArcBlock Then '圆弧与圆弧
                Dim pts() As PointDouble = Nothing
                ' An arc's centre and radius come from its bounding box. Its angular range is
                ' passed as 360 minus its end angle through 360 minus its start angle, the same
                ' convention used by every IsINArc call in this file.
                Dim pt9 As PointDouble = GetOriginPtByMbr(Profle.DblMbr), radius As Double = GetRadiusByMbr(Profle.DblMbr),
                    stAng1 As Double = 360 - DirectCast(Profle, ArcBlock).EndAng, endAng2 As Double = 360 - DirectCast(Profle, ArcBlock).StartAng,
                    pt10 As PointDouble = GetOriginPtByMbr(BeseProfle_.DblMbr), radius11 As Double = GetRadiusByMbr(BeseProfle_.DblMbr)
                GetTowArcIntersectPt(pt9, radius, pt10, radius11, pts)
                ' Circle-circle intersection gives up to two points; the first one inside Profle's
                ' arc range, within a tolerance of 3, is accepted.
                If pts Is Nothing OrElse pts.Length = 0 Then Return False
                For i = 0 To pts.Length - 1
                    pt = pts(i)
                    If Not IsINArc(pt, pt9, radius, stAng1, endAng2, 3) Then
                        Continue For
                    Else
                        isIntersect = True
                        Exit For
                    End If
                Next
            ElseIf TypeOf BeseProfle_ Is PolyLineBlock Then '线与圆弧
                Dim pts() As PointDouble = Nothing
                Dim pt9 As PointDouble = GetOriginPtByMbr(Profle.DblMbr), radius As Double = GetRadiusByMbr(Profle.DblMbr),
                    stAng1 As Double = 360 - DirectCast(Profle, ArcBlock).EndAng, endAng2 As Double = 360 - DirectCast(Profle, ArcBlock).StartAng
                ' The unstretched base segment is intersected here, and hits are checked against
                ' Profle's arc range.
                DirectCast(BeseProfle_, PolyLineBlock).GetBegEndPoint(bpt, ept)
                '计算线与圆弧的交点
                GetArcLineIntersectPt(bpt, ept, pt9, radius, stAng1, endAng2, pts)
                If pts Is Nothing OrElse pts.Length = 0 Then Return False
                For i = 0 To pts.Length - 1
                    pt = pts(i)
                    If Not IsINArc(pt, pt9, radius, stAng1, endAng2, 3) Then
                        Continue For
                    Else
                        isIntersect = True
                        Exit For
                    End If
                Next
            End If
        ElseIf TypeOf BeseProfle_ Is ArcBlock Then
            ' This branch is reached only when Profle is not an arc, so BeseProfle_ is the arc and
            ' Profle is normally a polyline.
            Dim BeseProfleExtendObj As GraphicsBlock = Nothing
            '延伸线段
            BeseProfleExtendObj = GetExtendLineArc(BeseProfle_, 280)
            '延伸圆弧
            Dim ProfleExtendObj As GraphicsBlock = Nothing
            ProfleExtendObj = GetExtendLineArc(Profle, 280)
            If IsIntersection(BeseProfleExtendObj, ProfleExtendObj) = False AndAlso IsIntersection(BeseProfle_, Profle) = False Then
                Return False
            End If
            If TypeOf Profle Is ArcBlock Then '圆弧与圆弧
                Dim pts() As PointDouble = Nothing
                Dim pt9 As PointDouble = GetOriginPtByMbr(Profle.DblMbr), radius As Double = GetRadiusByMbr(Profle.DblMbr),
                    stAng1 As Double = 360 - DirectCast(Profle, ArcBlock).EndAng, endAng2 As Double = 360 - DirectCast(Profle, ArcBlock).StartAng,
                    pt10 As PointDouble = GetOriginPtByMbr(BeseProfle_.DblMbr), radius11 As Double = GetRadiusByMbr(BeseProfle_.DblMbr)
                GetTowArcIntersectPt(pt9, radius, pt10, radius11, pts)
                If pts Is Nothing OrElse pts.Length = 0 Then Return False
                For i = 0 To pts.Length - 1
                    pt = pts(i)
                    If Not IsINArc(pt, pt9, radius, stAng1, endAng2, 3) Then
                        Continue For
                    Else
                        isIntersect = True
                        Exit For
                    End If
                Next
            ElseIf TypeOf Profle Is PolyLineBlock Then '线与圆弧
                Profle.GetBegEndPoint(bpt, ept)

                ' Profle is stretched 200 at both ends. A crossing with the base arc is accepted
                ' when it lies on that stretched segment; it is not checked against the arc's
                ' angular range here.
                bpt = GetExtendPt(ept, bpt, 200)
                ept = GetExtendPt(bpt, ept, 200)
                Dim pts() As PointDouble = Nothing
                Dim pt9 As PointDouble = GetOriginPtByMbr(BeseProfle_.DblMbr), radius As Double = GetRadiusByMbr(BeseProfle_.DblMbr),
                    stAng1 As Double = 360 - DirectCast(BeseProfle_, ArcBlock).EndAng, endAng2 As Double = 360 - DirectCast(BeseProfle_, ArcBlock).StartAng
                '计算线与圆弧的交点
                GetArcLineIntersectPt(bpt, ept, pt9, radius, stAng1, endAng2, pts)
                If pts Is Nothing OrElse pts.Length = 0 Then Return False
                For i = 0 To pts.Length - 1
                    pt = pts(i)
                    If Not GraphicsMathLib.ComponentMath.IsOnSect(pt, bpt, ept) Then
                        Continue For
                    Else
                        isIntersect = True
                        Exit For
                    End If
                Next
            End If
        End If
        ' isIntersect becomes True only inside a branch that also assigned the accepted point to
        ' pt.
        Return isIntersect
    End Function

    ''' <summary>
    ''' 线段上的钢筋 除圆柱墙之外的钢筋计算侧面负弯矩筋
    ''' </summary>
    ''' <param name="pBoardParam"></param>
    ''' <param name="infoList"></param>
    ''' <remarks></remarks>
    Private Sub LinesOnBoardSetBZFW(pBoardParam As BoardParam, dicUIInfo As Dictionary(Of String, String), ETheSameBoard As Collection, ByRef infoList As List(Of BoardInfoClass))
        For Each a In infoList
            Dim BoardProfleList As New List(Of BoardProfle)
            ' Entries whose bjType description is neither of the two rebar kinds are skipped.
            If a.bjType <> E_RebarTypeE.ZFYJIN.ToDescription() AndAlso a.bjType <> E_RebarTypeE.YFYJIN.ToDescription() Then Continue For
            For Each b In a.BoardList
                ' A board takes part only if ETheSameBoard holds a key for its Id or for its MxId.
                If Not (ETheSameBoard.Contains(b.Id) OrElse ETheSameBoard.Contains((b.MxId))) Then Continue For
                ' Once an entry has a bzfwLineObj, none of its boards are measured again.
                If a.bzfwLineObj IsNot Nothing Then Continue For
                Dim lineAngle As Double = GraphicsMathLib.ComponentMath.GetLineAngle(a.boardLine.ps(0), a.boardLine.ps(1))
                Dim dic As New Dictionary(Of Integer, String)
                If ETheSameBoard.Contains(b.Id) Then
                    dic = ETheSameBoard(CStr(b.Id))
                ElseIf ETheSameBoard.Contains((b.MxId)) Then
                    dic = ETheSameBoard(b.MxId)
                End If
                ' dic has Integer keys, so with Option Strict Off the Double angle is converted to
                ' the nearest whole number before the lookup. For example, an edge angle of 45.4
                ' looks up key 45.
                If Not dic.ContainsKey(lineAngle) Then Continue For
                Dim oneNegativeMoment As String = dic(lineAngle)
                ' The stored value is a comma-separated list of rebar type names. The board
                ' qualifies only if this entry's bjType appears in it at least twice, e.g. "A,B,A"
                ' qualifies for type A.
                Dim lineArray() As String = oneNegativeMoment.Split(",")
                Dim a1 As Integer = 0
                For Each c In lineArray
                    If a.bjType = c Then
                        a1 += 1
                    End If
                Next
                If a1 < 2 Then
                    Continue For
                End If
                ' With no beams and no core walls there is nothing for GetProfle to test the
                ' candidates against.
                If a.BeamList.Count = 0 AndAlso a.CoreWallList.Count = 0 Then
                    Continue For
                End If
                Dim LeftPt As New PointDouble, RightPt As New PointDouble
                '获取左右点
                GetLocationLeftAndRight(a.boardLine.ps(0), a.boardLine.ps(1), LeftPt, RightPt)
                '右-左偏移角度
                Dim LeftOffAngle As Double = GraphicsMathLib.ComponentMath.GetLineAngle(LeftPt, RightPt),
                    RightOffAngle As Double = GraphicsMathLib.ComponentMath.GetLineAngle(RightPt, LeftPt)
                ' Adding 90 to each direction gives the two perpendiculars. For example, if the
                ' two directions read 270 and 90, LeftOffAngle becomes 360 and is reset to 0, and
                ' RightOffAngle becomes 180. Only an exact 360 is wrapped.
                LeftOffAngle = LeftOffAngle + 90
                RightOffAngle = RightOffAngle + 90
                If LeftOffAngle = 360 Then LeftOffAngle = LeftOffAngle - 360
                If RightOffAngle = 360 Then RightOffAngle = RightOffAngle - 360
                Dim pt1 As PointDouble = GetLineArcMiddlePoint(a.boardLine)
                Dim pt2 As New PointDouble
                Dim transPtObj() As GraphicsBlock = Nothing
                If a.BoardList.Count = 0 Then
                    Continue For
                End If
                ' transPtObj is passed ByRef for every board of the entry. If it ends up set, the
                ' middle of its first element replaces the edge midpoint as the sweep origin.
                For Each ob1 In a.BoardList
                    GetOverObj1Graphy(CadObj, a.boardLine, ob1.Profle, transPtObj)
                Next
                If transPtObj IsNot Nothing Then
                    pt1 = GetLineArcMiddlePoint(transPtObj(0))
                End If
                ' The sweep half-length starts at 3000 and grows to the longest beam or core-wall
                ' outline. maxMbr accumulates their bounding boxes so that the quad tree query
                ' covers all of them.
                Dim LinearLen As Double = 3000, maxMbr As MBRDoubleVar = Nothing
                '计算扫描方位线  墙柱宽
                For Each c In a.BeamList
                    If c.Profle Is Nothing Then Continue For
                    Dim mbr As MBRDoubleVar = c.Profle.DblMbr
                    If maxMbr Is Nothing Then maxMbr = mbr
                    maxMbr = GetMaxMbr(maxMbr, mbr)
                    If c.Profle.CalcLen > LinearLen Then LinearLen = c.Profle.CalcLen
                Next
                For Each c In a.CoreWallList
                    If c.Profle Is Nothing Then Continue For
                    Dim mbr As MBRDoubleVar = c.Profle.DblMbr
                    If maxMbr Is Nothing Then maxMbr = mbr
                    maxMbr = GetMaxMbr(maxMbr, mbr)
                    If c.Profle.CalcLen > LinearLen Then LinearLen = c.Profle.CalcLen
                Next
                '根据向两侧偏移得到扫描方位预创建线宽参照线
                Dim rightPt1 As PointDouble = GetExtendPt(pt1, RightOffAngle, LinearLen),
                    leftPt1 As PointDouble = GetExtendPt(pt1, LeftOffAngle, LinearLen)
                ' The sweep segment's own box is merged in, so candidates lying only along the
                ' sweep are also returned.
                If maxMbr Is Nothing Then
                    maxMbr = ConstructGraphy(rightPt1, leftPt1).DblMbr
                Else
                    maxMbr = GetMaxMbr(maxMbr, ConstructGraphy(rightPt1, leftPt1).DblMbr)
                End If
                ' A candidate may lie in several quad tree cells, so Distinct removes repeated ids
                ' before each outline is measured.
                Dim sweepIndexList As List(Of Integer) = BoardQuadData.quadTreeZz.GetIdListByMBR(maxMbr)
                ' No candidates skips only this board; later boards and entries in infoList are
                ' still measured.
                If sweepIndexList Is Nothing OrElse sweepIndexList.Count = 0 Then Continue For
                sweepIndexList = sweepIndexList.Distinct.ToList
                For Each cId In sweepIndexList
                    Dim basePro As BaseProfle = Nothing
                    If Not BoardQuadData.zzObjs.TryGetValue(cId, basePro) Then Continue For
                    ' IndependentProfle outlines are never measured.
                    If TypeOf basePro Is IndependentProfle Then Continue For
                    Dim bjObj As GraphicsBlock = Nothing
                    bjObj = basePro.Profle
                    If bjObj Is Nothing Then Continue For
                    Dim isIntersect As Boolean = False
                    For Each BeamPro1 In a.BeamList
                        If BeamPro1.Profle Is Nothing Then Continue For
                        ' The candidate outline is passed as Profle and the beam or core wall as
                        ' the base. Beams are tried first, and core walls only when no beam
                        ' touched the candidate. The point GetProfle leaves in pt2 is overwritten
                        ' below by the sweep crossing.
                        isIntersect = GetProfle(bjObj, BeamPro1.Profle, pt2)
                        If isIntersect Then Exit For
                    Next
                    If isIntersect = False Then
                        For Each CoreWallPro1 In a.CoreWallList
                            If CoreWallPro1.Profle Is Nothing Then Continue For
                            isIntersect = GetProfle(bjObj, CoreWallPro1.Profle, pt2)
                            If isIntersect Then Exit For
                        Next
                    End If
                    If isIntersect = False Then Continue For
                    ' An arc candidate must be cut by the sweep segment inside its own arc range.
                    If TypeOf bjObj Is ArcBlock Then
                        Dim pts() As PointDouble = Nothing
                        Dim pt9 As PointDouble = GetOriginPtByMbr(bjObj.DblMbr), radius As Double = GetRadiusByMbr(bjObj.DblMbr),
                            stAng1 As Double = 360 - DirectCast(bjObj, ArcBlock).EndAng, endAng2 As Double = 360 - DirectCast(bjObj, ArcBlock).StartAng
                        '计算线与圆弧的交点
                        GetArcLineIntersectPt(rightPt1, leftPt1, pt9, radius, stAng1, endAng2, pts)
                        If pts Is Nothing OrElse pts.Length = 0 Then
                            Continue For
                        End If
                        Dim isIntersect1 As Boolean = False
                        For i = 0 To pts.Length - 1
                            pt2 = pts(i)
                            If Not IsINArc(pt2, pt9, radius, stAng1, endAng2, 3) Then
                                Continue For
                            Else
                                isIntersect1 = True
                                Exit For
                            End If
                        Next
                        If isIntersect1 = False Then
                            Continue For
                        End If
                    Else
                        ' A straight candidate is ordered and stretched 200 at both ends. The
                        ' crossing is computed with the infinite sweep line and must lie on the
                        ' stretched candidate; it is not checked against the sweep's length.
                        Dim pt6 As New PointDouble
                        Dim pt7 As New PointDouble
                        GetLocationLeftAndRight(DirectCast(bjObj, PolyLineBlock).ps(0), DirectCast(bjObj, PolyLineBlock).ps(1), pt6, pt7)
                        pt6 = GetExtendPt(pt7, pt6, 200)
                        pt7 = GetExtendPt(pt6, pt7, 200)
                        pt2 = GetTowLineIntersecPt(pt6, pt7, rightPt1, leftPt1)
                        If Not GraphicsMathLib.ComponentMath.IsOnSect(pt2, pt6, pt7) Then
                            Continue For
                        End If
                    End If
                    ' A hit on the line through the edge, where GetDirection returns 0, counts for
                    ' neither side.
                    Dim leftRightDir As Integer = GetDirection(LeftPt, RightPt, pt2)
                    If leftRightDir = 1 Then
                        Dim PtDis As Double = CalcDistance(pt2, pt1)
                        ' Each length only ever shrinks, so bzfwLen1 and bzfwLen2 must start large
                        ' enough before this runs. Distances of 0.01 or less are ignored as
                        ' coincident with the origin.
                        If PtDis > 0.01 AndAlso PtDis < a.bzfwLen1 Then
                            a.bzfwLen1 = PtDis
                        End If
                    End If
                    If leftRightDir = -1 Then
                        Dim PtDis As Double = CalcDistance(pt2, pt1)
                        If PtDis > 0.01 AndAlso PtDis < a.bzfwLen2 Then
                            a.bzfwLen2 = PtDis
                        End If
                    End If
                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' The argument's contents are never read: a new dictionary is built, mapping ten control
    ''' descriptions to layer descriptions. Add throws if two of these controls share a description.
    ''' </summary>
    Private Function GetUIDicInfo(dicUIInfo As Dictionary(Of String, String)) As Dictionary(Of String, String)
        dicUIInfo = New Dictionary(Of String, String)
        dicUIInfo.Add(E_CtrlInfoUI.GJSDYGJTextDis.ToDescription, E_CtrlInfoUI.GJSDKJLayer.ToDescription)
        dicUIInfo.Add(E_CtrlInfoUI.GJSDFGJTextDis.ToDescription, E_CtrlInfoUI.GJSDKJLayer.ToDescription)
        dicUIInfo.Add(E_CtrlInfoUI.GJSDYCTextDis.ToDescription, E_CtrlInfoUI.GJSDKJLayer.ToDescription)
        dicUIInfo.Add(E_CtrlInfoUI.GJSDFCTextDis.ToDescription, E_CtrlInfoUI.GJSDKJLayer.ToDescription)

        dicUIInfo.Add(E_CtrlInfoUI.GJSDYGJText.ToDescription, E_CtrlInfoUI.GJKJGJYLayer.ToDescription)
        dicUIInfo.Add(E_CtrlInfoUI.GJSDFGJText.ToDescription, E_CtrlInfoUI.GJKJGJYLayer.ToDescription)

        dicUIInfo.Add(E_CtrlInfoUI.GJSDYCNum.ToDescription, E_CtrlInfoUI.GJKJCJSLayer.ToDescription)
        dicUIInfo.Add(E_CtrlInfoUI.GJSDFCNum.ToDescription, E_CtrlInfoUI.GJKJCJSLayer.ToDescription)

        dicUIInfo.Add(E_CtrlInfoUI.GJSDJBZFWFW.ToDescription, E_CtrlInfoUI.JBZFWQuFanWeiLayer.ToDescription)
        dicUIInfo.Add(E_CtrlInfoUI.GJSDJBZFWBZJ.ToDescription, E_CtrlInfoUI.JBZFWQuFanWeiLayer.ToDescription)
        dicUIInfo.Add(E_CtrlInfoUI.GJSDJBZFWScope.ToDescription, E_CtrlInfoUI.JBZFWQuFanWeiLayer.ToDescription)
        Return dicUIInfo
    End Function
    '矩形区域面域  由多段线进行偏移得到
    Public Shared Sub ConstructArea(ByVal polyObj As GraphicsBlock, ByVal Width As Double, ByRef Area As GraphicsBlock)
        Area = CADCommGraphyClass.GetAreaObj(polyObj, Width)
    End Sub
    ''' <summary>
    ''' Side test of pt against the line through pt1 and pt2. For a near-vertical line (X within 1),
    ''' the sign depends only on X: a larger X gives -1. Otherwise the line's Y at pt.X is compared
    ''' with pt.Y, and a gap over 3 decides the sign. For example, pt1 (0,0), pt2 (100,0) and pt
    ''' (50,10) give a gap of 10, so the result is 1.
    ''' </summary>
    Private Function GetDirection(pt1 As PointDouble, pt2 As PointDouble, pt As PointDouble) As Integer  '1表示向左偏移  -1表示向右偏移
        If Math.Abs(pt1.X - pt2.X) < 1 Then
            If Math.Abs(pt.X - pt1.X) < 1 Then
                Return 0
            ElseIf pt.X > pt1.X Then
                Return -1
            Else
                Return 1
            End If
        End If
        ' The tolerance of 3 is measured vertically, not perpendicular to the line, so steep lines
        ' get a narrower band of 0 results.
        If Math.Abs(pt.Y - pt1.Y - (pt1.Y - pt2.Y) / (pt1.X - pt2.X) * (pt.X - pt1.X)) > 3 Then

            If pt.Y - pt1.Y - (pt1.Y - pt2.Y) / (pt1.X - pt2.X) * (pt.X - pt1.X) > 0 Then
                Return 1
            Else
                Return -1
            End If
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Orders a segment's endpoints. If their Y values differ by more than 1, the lower one becomes
    ''' LeftCurve; otherwise the one with smaller X does. For example, bpt (100,0.5) and ept (0,0)
    ''' differ in Y by only 0.5, so ept becomes LeftCurve.
    ''' </summary>
    Public Shared Sub GetLocationLeftAndRight(ByVal bpt As PointDouble, ByVal ept As PointDouble, ByRef LeftCurve As PointDouble, ByRef RightCurve As PointDouble)

        If Math.Abs(bpt.Y - ept.Y) > 1 Then
            ' Both values are rounded to 5 places and a margin of 0.00001 is added, so near-ties
            ' fall to the Else branch, where bpt becomes RightCurve.
            If Math.Round(bpt.Y, 5) + 0.00001 < Math.Round(ept.Y, 5) Then
                RightCurve = ept
                LeftCurve = bpt
            Else
                '方向不明很有可能因为小数点精度引起误差 需再次判断
                RightCurve = bpt
                LeftCurve = ept
            End If
        ElseIf Math.Abs(bpt.Y - ept.Y) <= 1 AndAlso Math.Abs(bpt.Y - ept.Y) >= 0 Then
            If Math.Round(bpt.X, 5) + 0.00001 < Math.Round(ept.X, 5) Then
                RightCurve = ept
                LeftCurve = bpt
            Else
                '方向不明很有可能因为小数点精度引起误差 需再次判断
                RightCurve = bpt
                LeftCurve = ept
            End If
        Else
            RightCurve = ept
            LeftCurve = bpt
        End If

    End Sub

End Class
