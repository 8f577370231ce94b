' Walks connected drawing segments point by point to trace routes and closed areas. Points live in
' 1-based Collections, so item Count is the current point and item Count-1 is the one before it;
' together they give the heading for the next choice. The class members AllPs, LinkPsAngle and
' DataPsCol supply the links at each point. FindSThirdPt chooses the next link and records in
' DataPsCol which direction of each segment has been used, so a walk stops rather than reuse it.
' FindLine and GetEndLinesByPt follow one chain of segments. FindSCloseArea backs out of dead ends
' until the route closes, and the filter methods keep only routes whose area contains a given
' point.
Imports System.Drawing.Drawing2D
Imports System.Runtime
Imports System.Windows
Imports GraphicsMathLib.ComponentMath
Imports CadLib
Partial Public Class MXCloseClass
    ' Private BackPs() As Collection

    ''' <summary>
    ''' 找线
    ''' </summary>
    Private Sub FindLine(ByVal CadObj As CadLib.CadCore, ByVal spt As UserPoint, ByVal ept As UserPoint, ByVal type As Integer, ByVal IsS As Boolean, ByRef tempBackPs As Collection, ByRef PrePt As UserPoint, ByRef EndPt As UserPoint)
        ' PrePt is only set to a real point when the walk meets a point of another type; after a
        ' dead end it stays this fresh empty UserPoint.
        PrePt = New UserPoint
        ' The first two items fix the starting direction, because every step reads the heading
        ' from the last two items.
        tempBackPs = New Collection
        tempBackPs.Add(spt)
        tempBackPs.Add(ept)
        '======================================

        Dim PreBlock As GraphicsBlock = CadObj.GetObjValue(ept.fno, ept.fid)
        '======================================
        Dim Angle1 As Double = GetLineAngle(spt.Pt, ept.Pt)
        ' Angle1 is the heading of the starting segment; the stop test below compares later steps
        ' against it.
        Dim Angle As Double = 0
        Dim Pos As Integer = 0
        ' IsS only chooses between FindSThirdPt and FindNThirdPt; the two branches are otherwise
        ' the same.
        If IsS Then
            Do
                ' For arc blocks GetAngle returns a tangent-based heading rather than the chord
                ' direction.
                Angle = GetAngle(tempBackPs(tempBackPs.Count - 1), tempBackPs(tempBackPs.Count))
                Pos = AllPsIndexOf(AllPs, tempBackPs(tempBackPs.Count).Pt)
                ' The walk ends if the current point is not in AllPs or has no other link to move
                ' on to.
                If Not IsFindNextPt(Pos) Then
                    Exit Do
                End If

                Dim NextPt As New UserPoint
                If Not FindSThirdPt(Pos, tempBackPs(tempBackPs.Count - 1), tempBackPs(tempBackPs.Count), Angle, NextPt) Then
                    Exit Do
                End If
                Dim GTo As New GraphyRec
                Dim Toblock As GraphicsBlock = CadObj.GetObjValue(NextPt.fno, NextPt.fid, GTo)
                ' If both blocks are polylines, and the next block's ends lie on the line through
                ' spt and ept with the next step heading the same way as Angle1, the walk ends
                ' without adding that point.
                If TypeOf PreBlock Is PolyLineBlock AndAlso TypeOf Toblock Is PolyLineBlock Then
                    Dim Pt1 As New PointDouble, Pt2 As New PointDouble
                    Toblock.GetBegEndPoint(Pt1, Pt2)
                    If IsOnSameLine(Pt1, Pt2, spt.Pt, ept.Pt) Then
                        Dim NextAngle = GetLineAngle(tempBackPs(tempBackPs.Count).Pt, NextPt.Pt)
                        If IsSameAngle2(Angle1, NextAngle) Then Exit Do
                    End If
                End If
                ' Type 0 points pass along with the requested type. Any other type ends the walk:
                ' for type = 2 and GTo.type = 3, PrePt is the last accepted point and EndPt is the
                ' type-3 point, which is not added.
                If GTo.type = 0 Or GTo.type = type Then
                    tempBackPs.Add(NextPt)
                Else
                    PrePt = tempBackPs(tempBackPs.Count)
                    EndPt = NextPt
                    Exit Sub
                End If
            Loop
            ' The walk stopped without meeting another type, so the end is the last collected
            ' point and PrePt stays empty.
            EndPt = tempBackPs(tempBackPs.Count)
        Else
            Do
                Angle = GetAngle(tempBackPs(tempBackPs.Count - 1), tempBackPs(tempBackPs.Count))
                Pos = AllPsIndexOf(AllPs, tempBackPs(tempBackPs.Count).Pt)
                If Not IsFindNextPt(Pos) Then
                    Exit Do
                End If
                Dim NextPt As New UserPoint
                If Not FindNThirdPt(Pos, tempBackPs(tempBackPs.Count - 1), tempBackPs(tempBackPs.Count), Angle, NextPt) Then
                    Exit Do
                End If
                Dim GTo As New GraphyRec
                Dim Toblock As GraphicsBlock = CadObj.GetObjValue(NextPt.fno, NextPt.fid, GTo)
                If TypeOf PreBlock Is PolyLineBlock AndAlso TypeOf Toblock Is PolyLineBlock Then
                    Dim Pt1 As New PointDouble, Pt2 As New PointDouble
                    Toblock.GetBegEndPoint(Pt1, Pt2)
                    If IsOnSameLine(Pt1, Pt2, spt.Pt, ept.Pt) Then
                        Dim NextAngle = GetLineAngle(tempBackPs(tempBackPs.Count).Pt, NextPt.Pt)
                        If IsSameAngle2(Angle1, NextAngle) Then Exit Do
                    End If
                End If
                If GTo.type = 0 Or GTo.type = type Then
                    tempBackPs.Add(NextPt)
                Else
                    PrePt = tempBackPs(tempBackPs.Count)
                    EndPt = NextPt
                    Exit Sub
                End If
            Loop
            EndPt = tempBackPs(tempBackPs.Count)
        End If
    End Sub
    ''' <summary>
    ''' 找线
    ''' </summary>
    Private Sub FindLine(ByVal CadObj As CadLib.CadCore, ByVal spt As UserPoint, ByVal ept As UserPoint, ByVal type As Integer, ByVal IsS As Boolean, ByRef tempBackPs As Collection, ByRef PrePt As UserPoint, ByRef EndPt As UserPoint, ByRef towps() As UserPoint)
        ' towps stays Nothing until a type-0 point is accepted, and it never holds more than two
        ' points.
        towps = Nothing
        PrePt = New UserPoint
        tempBackPs = New Collection
        tempBackPs.Add(spt)
        tempBackPs.Add(ept)
        '======================================

        Dim PreBlock As GraphicsBlock = CadObj.GetObjValue(ept.fno, ept.fid)
        '======================================
        Dim Angle1 As Double = GetLineAngle(spt.Pt, ept.Pt)
        Dim Angle As Double = 0
        Dim Pos As Integer = 0
        If IsS Then
            Do
                Angle = GetAngle(tempBackPs(tempBackPs.Count - 1), tempBackPs(tempBackPs.Count))
                Pos = AllPsIndexOf(AllPs, tempBackPs(tempBackPs.Count).Pt)
                If Not IsFindNextPt(Pos) Then
                    Exit Do
                End If

                Dim NextPt As New UserPoint
                If Not FindSThirdPt(Pos, tempBackPs(tempBackPs.Count - 1), tempBackPs(tempBackPs.Count), Angle, NextPt) Then
                    Exit Do
                End If
                Dim GTo As New GraphyRec
                Dim Toblock As GraphicsBlock = CadObj.GetObjValue(NextPt.fno, NextPt.fid, GTo)
                If TypeOf PreBlock Is PolyLineBlock AndAlso TypeOf Toblock Is PolyLineBlock Then
                    Dim Pt1 As New PointDouble, Pt2 As New PointDouble
                    Toblock.GetBegEndPoint(Pt1, Pt2)
                    If IsOnSameLine(Pt1, Pt2, spt.Pt, ept.Pt) Then
                        Dim NextAngle = GetLineAngle(tempBackPs(tempBackPs.Count).Pt, NextPt.Pt)
                        If IsSameAngle2(Angle1, NextAngle) Then Exit Do
                    End If
                End If
                If GTo.type = 0 Or GTo.type = type Then
                    ' Records the first two type-0 points in the order they are met. With type-0
                    ' points p, q, r, towps is {p, q}, but r is still added to the route.
                    If GTo.type = 0 Then
                        If towps Is Nothing Then
                            ReDim towps(0)
                            towps(0) = NextPt
                        ElseIf towps.Length < 2 Then
                            ReDim Preserve towps(1)
                            towps(1) = NextPt
                        End If
                    End If
                    tempBackPs.Add(NextPt)
                Else
                    PrePt = tempBackPs(tempBackPs.Count)
                    EndPt = NextPt
                    Exit Sub
                End If
            Loop
            EndPt = tempBackPs(tempBackPs.Count)
        Else
            Do
                Angle = GetAngle(tempBackPs(tempBackPs.Count - 1), tempBackPs(tempBackPs.Count))
                Pos = AllPsIndexOf(AllPs, tempBackPs(tempBackPs.Count).Pt)
                If Not IsFindNextPt(Pos) Then
                    Exit Do
                End If
                Dim NextPt As New UserPoint
                If Not FindNThirdPt(Pos, tempBackPs(tempBackPs.Count - 1), tempBackPs(tempBackPs.Count), Angle, NextPt) Then
                    Exit Do
                End If
                Dim GTo As New GraphyRec
                Dim Toblock As GraphicsBlock = CadObj.GetObjValue(NextPt.fno, NextPt.fid, GTo)
                If TypeOf PreBlock Is PolyLineBlock AndAlso TypeOf Toblock Is PolyLineBlock Then
                    Dim Pt1 As New PointDouble, Pt2 As New PointDouble
                    Toblock.GetBegEndPoint(Pt1, Pt2)
                    If IsOnSameLine(Pt1, Pt2, spt.Pt, ept.Pt) Then
                        Dim NextAngle = GetLineAngle(tempBackPs(tempBackPs.Count).Pt, NextPt.Pt)
                        If IsSameAngle2(Angle1, NextAngle) Then Exit Do
                    End If
                End If
                If GTo.type = 0 Or GTo.type = type Then
                    ' Adding before recording, unlike the IsS branch, gives the same towps and
                    ' route.
                    tempBackPs.Add(NextPt)
                    If GTo.type = 0 Then
                        If towps Is Nothing Then
                            ReDim towps(0)
                            towps(0) = NextPt
                        ElseIf towps.Length < 2 Then
                            ReDim Preserve towps(1)
                            towps(1) = NextPt
                        End If
                    End If
                Else
                    PrePt = tempBackPs(tempBackPs.Count)
                    EndPt = NextPt
                    Exit Sub
                End If
            Loop
            EndPt = tempBackPs(tempBackPs.Count)
        End If
    End Sub

    ''' <summary>
    ''' Only follows FindSThirdPt choices and returns just the collected points, with no end or
    ''' boundary outputs.
    ''' </summary>
    Private Sub GetEndLinesByPt(ByVal CadObj As CadLib.CadCore, ByVal spt As UserPoint, ByVal ept As UserPoint, ByRef tempBackPs As Collection)
        tempBackPs = New Collection
        tempBackPs.Add(spt)
        tempBackPs.Add(ept)
        Dim Angle As Double = 0
        Dim Pos As Integer = 0
        Do
            Angle = GetAngle(tempBackPs(tempBackPs.Count - 1), tempBackPs(tempBackPs.Count))
            '===查找下一个相连的点
            Pos = AllPsIndexOf(AllPs, CType(tempBackPs(tempBackPs.Count), UserPoint).Pt)
            If Not IsFindNextPt(Pos) Then
                Exit Do
            End If

            Dim NextPt As New UserPoint
            If Not FindSThirdPt(Pos, tempBackPs(tempBackPs.Count - 1), tempBackPs(tempBackPs.Count), Angle, NextPt) Then
                Exit Do
            End If
            ' Stops when the next point belongs to the same entity as the previous point, so the
            ' walk does not turn back onto the segment it just left; that point is not added.
            If CType(tempBackPs(tempBackPs.Count - 1), UserPoint).fid = NextPt.fid Then
                Exit Do
            Else
                tempBackPs.Add(NextPt)
            End If

        Loop
    End Sub
    ''' <summary>
    ''' 是否能找到下一个点
    ''' </summary>
    Private Function IsFindNextPt(ByVal Pos As Integer) As Boolean
        ' AllPsIndexOf returns -1 when the point is not found.
        If Pos = -1 Or Pos > LinkPsAngle.Length Then
            Return False
        End If
        ' A single linked entry means only one segment meets this point, so there is nowhere else
        ' to go.
        If LinkPsAngle(Pos).Count = 1 Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' 搜索角度
    ''' </summary>
    Private Function GetAngle(ByVal userPt1 As UserPoint, ByVal userpt2 As UserPoint) As Double
        Dim pblck As GraphicsBlock = Nothing
        ' The heading depends on the block that owns the second point, which is the segment being
        ' arrived along.
        Dim pEty As MxDrawXLib.MxDrawEntity = MxCadObj.GetEntityByid(userpt2.fid)
        pblck = MxCadDrawClass.MXCadDrawClass.GetGraphyByEntity(pEty)
        If pblck Is Nothing Then
            Return GetLineAngle(userPt1.Pt, userpt2.Pt)
        ElseIf TypeOf pblck Is PolyLineBlock Then
            Return GetLineAngle(userPt1.Pt, userpt2.Pt)
        Else
            ' Centre and radius come from the block's bounding rectangle.
            Dim acPt As PointDouble = GetOriginPtByMbr(pblck.DblMbr)
            Dim acgr As Double = GetRadiusByMbr(pblck.DblMbr)
            Dim dsArg As Double = 0
            Dim deArg As Double = 0
            '========计算开始角度与中心角度
            GetBegEndPtAngle(userPt1.Pt, userpt2.Pt, pblck, dsArg, deArg)
            ' Tangent slope at userpt2, using the arc's begin and end angles and their mean as the
            ' mid angle.
            Dim d As Double = LayerObjectClass.GetTangentSlope(userpt2.Pt, acPt, acgr, dsArg, deArg, (dsArg + deArg) / 2)
            Dim CirclePoint As PointDouble = GetExtendPt(acPt, dsArg, acgr)
            ' Shifts the tangent one degree in opposite directions depending on which arc end
            ' userpt2 is: a tangent of 90 becomes 91 at the start-angle end and 89 otherwise.
            If IsSamePoint(userpt2.Pt, CirclePoint) Then
                d = d + 1
            Else
                d = d - 1
            End If
            Return d
        End If

    End Function
    ''' <summary>
    ''' 过滤含有指定点的路线
    ''' </summary>
    Private Sub FilterCloseAreaByPt(ByVal pt As PointDouble, ByRef BackPs() As Collection)
        If BackPs Is Nothing Then Exit Sub
        Dim Length As Integer = BackPs.Length - 1
        ' Failing routes are replaced with empty Collections rather than removed, so the array
        ' length and the positions of the other routes stay the same.
        For i As Integer = 0 To Length
            If Not IsCloseAreaByPt(BackPs(i), pt) Then
                BackPs(i) = New Collection
            Else

            End If
        Next
    End Sub
    Private Function IsCloseAreaByPt(ByVal Ps As Collection, ByVal Pt As PointDouble) As Boolean
        ' The route's points become a GraphicsPath; IsVisible tests whether pt lies inside its
        ' filled area, and the path is disposed after the test.
        Dim acgpath As New GraphicsPath
        PsTransPath(MxCadObj, Ps, acgpath)
        If acgpath Is Nothing Then
            Return False
        Else
            Dim r As Boolean = acgpath.IsVisible(PointDblToPoint(Pt))
            acgpath.Dispose()
            acgpath = Nothing
            Return r
        End If

    End Function
    ''' <summary>
    ''' 第一个点查找路线(有重复点)
    ''' </summary>
    Private Sub FindSCloseArea(ByVal data As Data, ByRef tempBackPs As Collection, ByRef tempReBackPs As Collection, ByVal IsIntClose As Boolean)
        ' tps holds the route with retraced steps cancelled out, while tpReps records every step
        ' taken, including the walks back out of dead ends.
        Dim tps As New ArrayList
        Dim tpReps As New ArrayList
        tps.Clear()
        tpReps.Clear()
        tps.Add(data.LinePs1)
        tps.Add(data.LinePs2)

        tpReps.Add(data.LinePs1)
        tpReps.Add(data.LinePs2)
        Dim adata As Data
        '=======

        adata = data
        '=====
        adata.Left = True
        ' Left marks a segment as walked from LinePs1 toward LinePs2, and Right marks the reverse.
        ' The change is kept by replacing the record under the same Index key.
        DataPsCol.Remove(adata.Index.ToString)
        DataPsCol.Add(adata, adata.Index.ToString)
        '=================================================
        Dim Angle As Double = 0
        Dim Pos As Integer = 0
        Dim IsFindCount As Boolean = False
        ' The outer loop ends when the route closes or no next point is found. It returns early
        ' when a direction it needs has already been used, leaving both outputs unchanged.
        Do Until IsFindCount
            Do
                ' Here the heading is the plain line angle of the last two recorded steps, not the
                ' arc-aware GetAngle.
                Angle = GetLineAngle(CType(tpReps(tpReps.Count - 2), UserPoint).Pt, CType(tpReps(tpReps.Count - 1), UserPoint).Pt)
                '===查找下一个相连的点
                Pos = AllPsIndexOf(AllPs, CType(tpReps(tpReps.Count - 1), UserPoint).Pt)
                If Not IsFindNextPt(Pos) Then
                    ' A dead end where the route's last point equals its first means the area is
                    ' already closed.
                    If IsSamePoint(CType(tps(tps.Count - 1), UserPoint).Pt, CType(tps(0), UserPoint).Pt) Then
                        IsFindCount = True
                        Exit Do
                    End If
                    '没有下一个相邻点
                    tps.RemoveAt(tps.Count - 1)
                    Dim Pt As PointDouble = CType(tpReps(tpReps.Count - 1), UserPoint).Pt
                    Dim NT As UserPoint
                    NT.fno = CType(tpReps(tpReps.Count - 1), UserPoint).fno
                    NT.fid = CType(tpReps(tpReps.Count - 1), UserPoint).fid
                    NT.Pt = CType(tpReps(tpReps.Count - 2), UserPoint).Pt
                    tpReps.Add(NT)

                    '添加原路退回
                    adata = DataPsCol(CType(LinkPsAngle(Pos)(1), Angle).Index.ToString)
                    If IsSamePoint(adata.LinePs1.Pt, Pt) Then
                        If adata.Left Then
                            Exit Sub
                        Else
                            adata.Left = True
                            DataPsCol.Remove(adata.Index.ToString)
                            DataPsCol.Add(adata, adata.Index.ToString)
                        End If
                    Else
                        If adata.Right Then
                            Exit Sub
                        Else
                            adata.Right = True
                            DataPsCol.Remove(adata.Index.ToString)
                            DataPsCol.Add(adata, adata.Index.ToString)
                        End If
                    End If
                Else
                    Exit Do
                End If
            Loop
            If IsFindCount Then Exit Do
            Dim NextPt As New UserPoint
            ' FindSThirdPt also flags the chosen segment's direction, and returns False when that
            ' direction was already used.
            If Not FindSThirdPt(Pos, tpReps(tpReps.Count - 2), tpReps(tpReps.Count - 1), Angle, NextPt) Then
                Exit Do
            End If
            ' A next point equal in position and entity to the second-to-last route point retraces
            ' the last step: with tps A, B, C and next B on the same entity, tps becomes A, B.
            If tps.Count >= 2 Then
                If IsSamePoint(NextPt.Pt, CType(tps(tps.Count - 2), UserPoint).Pt) AndAlso NextPt.fid = CType(tps(tps.Count - 2), UserPoint).fid Then
                    '原路返回
                    tps.RemoveAt(tps.Count - 1)
                Else
                    tps.Add(NextPt)
                End If
            Else
                tps.Add(NextPt)
            End If
            tpReps.Add(NextPt)
        Loop
        '处理首尾相连的点
        Dim Ps As ArrayList = GetBegEndConiPs(tps)
        tps = Ps
        ' Only a closed route with more than three points gives output; with A, B, C, A the count
        ' is 4 and the first and last points match.
        If tps.Count > 3 Then
            If IsSamePoint(CType(tps(tps.Count - 1), UserPoint).Pt, CType(tps(0), UserPoint).Pt) Then
                '封闭
                Dim Arps As New ArrayList
                ' If GetColsePs rejects the points, neither output is assigned.
                If Not GetColsePs(tps, Arps, IsIntClose, True) Then Exit Sub
                tempBackPs = New Collection
                For i As Integer = 0 To Arps.Count - 1
                    tempBackPs.Add(Arps(i))
                Next
                tempReBackPs = New Collection
                For i As Integer = 0 To tpReps.Count - 1
                    tempReBackPs.Add(tpReps(i))
                Next
            Else
            End If
        ElseIf tps.Count = 3 Then
        End If
    End Sub
    ''' <summary>
    ''' 搜索第三点
    ''' </summary>
    ''' <param name="pos">循环标记</param>
    ''' <param name="RePt">查找出的点</param>
    ''' <returns>查找结果</returns>
    Private Function FindSThirdPt(ByVal pos As Integer, ByVal spt As UserPoint, ByVal Pt As UserPoint, ByVal Angle As Double, ByRef RePt As UserPoint) As Boolean
        Dim Mind As New PointDouble(100, 6900)
        ' LMind keeps the smallest turn found so far, and Minr stays True until some link is
        ' accepted as a candidate.
        Dim LMind As Double = Double.MaxValue
        Dim MinA As Double = 0
        Dim Minr As Boolean = True
        Dim MinIndex As Integer = 1
        ' The incoming segment's length, used to recognise that segment among the links: a link
        ' within 0.1 of it gives FilterIndex.
        Dim Dst As Double = CalcDistance(spt.Pt, Pt.Pt)
        Dim FilterIndex As Integer = 1
        Dim ad As Angle
        '===找到两点确定的角度
        For i As Integer = 1 To LinkPsAngle(pos).Count
            ad = LinkPsAngle(pos)(i)
            ' Links from the current point's own entity are skipped when their angle is within 90
            ' of the heading. Links from other entities are skipped only when their angle equals
            ' the heading to within 0.00001.
            If ad.LinePs1.fid = Pt.fid Then
                If Math.Abs(Angle - ad.m) < 90 Then '过滤掉方向相反的块
                    Dim dst2 As Double = CalcDistance(ad.LinePs1.Pt, ad.LinePs2.Pt)
                    If Math.Abs(dst2 - Dst) < 0.1 Then
                        FilterIndex = ad.Index
                    End If
                    Continue For
                End If
            Else
                If Math.Abs(Angle - ad.m) < 0.00001 Then
                    Dim dst2 As Double = CalcDistance(ad.LinePs1.Pt, ad.LinePs2.Pt)
                    If Math.Abs(dst2 - Dst) < 0.1 Then
                        FilterIndex = ad.Index
                    End If
                    Continue For
                End If
            End If
            Minr = False
            ' Turn is the heading minus the link angle, wrapped into 0 to 360. With heading 30,
            ' links at 10, 50 and 200 give 20, 340 and 190, so the link at 10 wins.
            MinA = Angle - ad.m
            If MinA < 0 Then MinA += 360
            If MinA < LMind Then
                LMind = MinA
                ' The next point is the far end of the chosen link, whichever endpoint is not the
                ' current point.
                If IsSamePoint(ad.LinePs1.Pt, Pt.Pt) Then
                    RePt = ad.LinePs2
                Else
                    RePt = ad.LinePs1
                End If
                MinIndex = ad.Index
            End If
        Next
        ' No candidate: go back to spt along the remembered incoming segment, which is
        ' FilterIndex, or 1 if none matched.
        If Minr Then
            RePt = spt
            Dim data As Data = DataPsCol(FilterIndex.ToString.ToString)
            ' Flags the direction this segment is leaving from the current point and returns False
            ' if it was already flagged, so each direction of a segment is used at most once.
            If IsSamePoint(data.LinePs1.Pt, Pt.Pt) Then
                If data.Left Then
                    Return False
                Else
                    data.Left = True
                    DataPsCol.Remove(data.Index.ToString)
                    DataPsCol.Add(data, data.Index.ToString)
                    Return True
                End If
            Else

                If data.Right Then
                    Return False
                Else
                    data.Right = True
                    DataPsCol.Remove(data.Index.ToString)
                    DataPsCol.Add(data, data.Index.ToString)
                    Return True
                End If

            End If

        Else
            Dim data As Data = DataPsCol(MinIndex.ToString.ToString)
            If IsSamePoint(data.LinePs1.Pt, Pt.Pt) Then
                If data.Left Then
                    Return False
                Else
                    data.Left = True
                    DataPsCol.Remove(data.Index.ToString)
                    DataPsCol.Add(data, data.Index.ToString)
                    Return True
                End If
            Else

                If data.Right Then
                    Return False
                Else
                    data.Right = True
                    DataPsCol.Remove(data.Index.ToString)
                    DataPsCol.Add(data, data.Index.ToString)
                    Return True
                End If

            End If
        End If

    End Function

End Class
