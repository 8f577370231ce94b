' Traces section lines through a network of linked segments: starting from one segment, it walks
' point by point and collects an outline, which becomes a closed point list if the walk returns to
' its start. AllPsIndexOf finds the current end point in AllPs, and LinkPsAngle lists the segments
' meeting there with their angles m. One helper per mode picks the next segment and returns its
' far endpoint. Each accepted step sets Left or Right on that segment's Data record in DataPsCol,
' and a helper never accepts a segment whose flag for that direction is already set. TempPs holds
' the outline, while ReTempPs holds the raw walked path whose last two points give the current
' heading.
Option Strict Off
Option Explicit On

Imports CadLib
Imports CadLib.General
Imports CadLib.CAD
Imports CadLib.MathFunciton
Imports MxDrawXLib
Imports System.Math

Partial Public Class MXCloseClass

#Region "按断面线绘制(复杂线)"

    '------------------按断面线绘制(复杂线)------------------------------
    Private Sub FindSLine(ByVal data As Data, ByRef tempBackPs As Collection, ByRef tempReBackPs As Collection, ByVal IsIntClose As Boolean)

        '获取另外两个断面点
        Dim TempPs As New ArrayList
        ' FindSLine walks forward from data.LinePs1 to data.LinePs2 using FindSLineThirdPt, and
        ' both lists start with those same two points.
        Dim ReTempPs As New ArrayList

        TempPs.Clear()
        ReTempPs.Clear()

        TempPs.Add(data.LinePs1)
        TempPs.Add(data.LinePs2)

        ReTempPs.Add(data.LinePs1)
        ReTempPs.Add(data.LinePs2)

        ' The walk only starts from a plain section line: if the second point joins more than two
        ' segments it counts as a fork, and the sub returns before tempBackPs and tempReBackPs are
        ' assigned, so the caller's collections stay as passed.
        Dim pos As Integer = AllPsIndexOf(AllPs, CType(ReTempPs(ReTempPs.Count - 1), UserPoint).Pt) '第二个点的索引

        Dim Count As Integer = LinkPsAngle(pos).Count

        '如果大于2则为分叉断面线
        If Count > 2 Then
            Exit Sub
        End If

        ' The starting segment is marked Left, which in this mode means walked from its LinePs1
        ' towards its LinePs2; removing and re-adding under the same Index key stores the updated
        ' record back into DataPsCol.
        Dim Data1 As Data = data
        Data1.Left = True
        DataPsCol.Remove(Data1.Index.ToString)
        DataPsCol.Add(Data1, Data1.Index.ToString)
        Dim Angle As Double = 0
        Dim PBPos As Integer = 0                         '第三个点的索引
        Dim IsIntKC As Boolean = False
        Dim prePt As UserPoint
        Dim curPt As UserPoint

        Do While 1
NextP:      curPt = ReTempPs(ReTempPs.Count - 1)
            prePt = ReTempPs(ReTempPs.Count - 2)

            ' Heading of the last walked step, which FindSLineThirdPt compares against each
            ' candidate's angle m.
            Angle = ComponentMath.GetLineAngle(prePt.Pt, curPt.Pt)
            PBPos = AllPsIndexOf(AllPs, CType(ReTempPs(ReTempPs.Count - 1), UserPoint).Pt)
            IsFindNextPt(PBPos)
            If IsIntKC = True Then Exit Do

            Dim ThirdPt As New UserPoint
            Dim PrePrePt As UserPoint = Nothing
            ' At the first step only the starting two points exist, so there is no point before
            ' prePt and PrePrePt is Nothing.
            If ReTempPs.Count = 2 Then
                PrePrePt = Nothing
            Else
                PrePrePt = ReTempPs(ReTempPs.Count - 3)
            End If

            ' On success ThirdPt is appended to both lists, so the next pass measures its heading
            ' from the new last step; a False return ends the walk.
            If FindSLineThirdPt(PBPos, PrePrePt, prePt, ReTempPs(ReTempPs.Count - 2), ReTempPs(ReTempPs.Count - 1), Angle, ThirdPt) = True Then
                TempPs.Add(ThirdPt)

                ReTempPs.Add(ThirdPt)

            Else
                Exit Do
            End If
        Loop

        ' Both outputs are reset here, so a walk that does not close returns two empty
        ' collections.
        tempBackPs = New Collection
        tempReBackPs = New Collection

        ' Only a walk of more than three points whose last point coincides with the first counts
        ' as closed; GetColsePs then builds the list added to tempBackPs, while tempReBackPs stays
        ' empty in this mode.
        If TempPs.Count > 3 Then
            If ComponentMath.IsSamePoint(CType(TempPs(TempPs.Count - 1), UserPoint).Pt, CType(TempPs(0), UserPoint).Pt) = True Then
                Dim tempCol As New ArrayList
                If GetColsePs(TempPs, tempCol, True, True) = False Then Exit Sub
                tempBackPs = New Collection
                For i As Integer = 0 To tempCol.Count - 1
                    tempBackPs.Add(tempCol(i))
                Next
            End If
        End If
    End Sub


    '下一个点(复杂线-广东)
    Private Function FindSLineThirdPt(ByVal pos As Integer, ByVal PrePrePt As UserPoint, ByVal PrePt As UserPoint, ByVal spt As UserPoint, ByVal Pt As UserPoint, ByVal Angle As Double, ByRef RePt As UserPoint) As Boolean

        ' Chooses the next point after Pt by scanning the segments meeting at AllPs index pos
        ' (LinkPsAngle is 1-based). RePt receives the far endpoint of the chosen segment, and that
        ' segment's Left or Right flag is set before True is returned.
        Dim angdif As Double = Double.MaxValue   '两个线之间的夹角
        Dim Angdiftemp As Double = 0
        Dim index As Integer = 1
        Dim DrawAngle1 As Double = ComponentMath.CalcDistance(spt.Pt, Pt.Pt)  '第一比较:距离
        Dim angleMaxCount As Integer = 1  '相同的角度的点个数
        Dim temp As New Angle
        For i As Integer = 1 To LinkPsAngle(pos).Count
            temp = LinkPsAngle(pos)(i)
            If Pt.Index = temp.Index Then
                Continue For
            End If

            '若只有两个十字路口(正常例子)
            If LinkPsAngle(pos).Count = 2 Then
                ' Two-segment point: a negative difference from the incoming heading gets 360
                ' added, e.g. Angle 10 and m 350 give -340, then 20.
                Angdiftemp = Angle - temp.m
                '判断线条的夹角是否大于30°
                If Angdiftemp < 0 Then Angdiftemp += 360
                ' Candidates within 30 degrees of the heading on either side of the wrap are
                ' skipped: Angle 350 with m 10 gives 340, and |340 - 360| = 20 rejects it.
                If Abs(Angdiftemp) < 30 OrElse Abs(Angdiftemp - 360) < 30 Then
                    GoTo nextPt
                End If

                ' The smallest remaining difference sets RePt and index. When a later candidate is
                ' not smaller, index still names the earlier choice, and the flag test below reads
                ' that earlier record.
                If Angdiftemp < angdif Then
                    angdif = Angdiftemp

                    ' RePt is the endpoint of the candidate that is not Pt, i.e. the point reached
                    ' by following it.
                    If ComponentMath.IsSamePoint(temp.LinePs1.Pt, Pt.Pt) Then
                        RePt = temp.LinePs2
                    Else
                        RePt = temp.LinePs1
                    End If

                    index = temp.Index
                End If

                Dim Data1 As Data = DataPsCol(index.ToString)

                ' Leaving Pt in the segment's LinePs1-to-LinePs2 direction uses the Left flag, and
                ' the opposite direction uses Right. If the flag is already set, the loop moves to
                ' the next candidate; otherwise the flag is stored back into DataPsCol and True is
                ' returned.
                If ComponentMath.IsSamePoint(Data1.LinePs1.Pt, Pt.Pt) Then
                    If Data1.Left = True Then
                        GoTo nextPt
                    Else
                        Data1.Left = True
                        DataPsCol.Remove(Data1.Index.ToString)
                        DataPsCol.Add(Data1, Data1.Index.ToString)
                        Return True
                    End If
                Else
                    If Data1.Right = True Then
                        GoTo nextPt
                    Else
                        Data1.Right = True
                        DataPsCol.Remove(Data1.Index.ToString)
                        DataPsCol.Add(Data1, Data1.Index.ToString)
                        Return True
                    End If
                End If
            Else    '若大于两个十字路口
                '第一比较:距离
                Dim DrawAngle As Double = ComponentMath.CalcDistance(temp.LinePs1.Pt, temp.LinePs2.Pt)
                ' Point with more than two segments: a candidate survives only if its length is
                ' within 100 of the length of the step from PrePrePt to PrePt, then the same 30
                ' degree filter applies. No minimum is searched here, so the first candidate
                ' passing both filters and the flag test is taken.
                Dim DrawAngle2 As Double = ComponentMath.CalcDistance(PrePrePt.Pt, PrePt.Pt)
                If Abs(DrawAngle - DrawAngle2) > 100 Then
                    GoTo nextPt
                End If

                Angdiftemp = Angle - temp.m

                '判断线条的夹角是否大于30°
                If Angdiftemp < 0 Then Angdiftemp += 360
                If Abs(Angdiftemp) < 30 OrElse Abs(Angdiftemp - 360) < 30 Then
                    GoTo nextPt
                End If

                If ComponentMath.IsSamePoint(temp.LinePs1.Pt, Pt.Pt) Then
                    RePt = temp.LinePs2
                Else
                    RePt = temp.LinePs1
                End If

                index = temp.Index

                Dim Data1 As Data = DataPsCol(index.ToString)

                If ComponentMath.IsSamePoint(Data1.LinePs1.Pt, Pt.Pt) Then
                    If Data1.Left = True Then
                        GoTo nextPt
                    Else
                        Data1.Left = True
                        DataPsCol.Remove(Data1.Index.ToString)
                        DataPsCol.Add(Data1, Data1.Index.ToString)
                        Return True
                    End If
                Else
                    If Data1.Right = True Then
                        GoTo nextPt
                    Else
                        Data1.Right = True
                        DataPsCol.Remove(Data1.Index.ToString)
                        DataPsCol.Add(Data1, Data1.Index.ToString)
                        Return True
                    End If
                End If
            End If
nextPt: Next
        ' False means no candidate was accepted; RePt may still hold the last one tried, and
        ' FindSLine ignores it in that case.
        Return False
    End Function

#End Region

#Region "按断面线绘制--局部(广东)"

    '------------------按断面线绘制(广东)----------------------
    Private Sub FindSCloseAreaGJ(ByVal data As Data, ByRef tempBackPs As Collection, ByRef tempReBackPs As Collection, ByVal IsIntClose As Boolean)

        '获取另外两个断面点
        Dim TempPs As New ArrayList
        ' Unlike FindSLine, this walk goes on through forks, turns back at dead ends and fills
        ' both outputs when it closes.
        Dim ReTempPs As New ArrayList

        TempPs.Clear()
        ReTempPs.Clear()

        TempPs.Add(data.LinePs1)
        TempPs.Add(data.LinePs2)

        ReTempPs.Add(data.LinePs1)
        ReTempPs.Add(data.LinePs2)


        ' The starting segment is marked Left, the same convention that FindSThirdPtGJ uses when
        ' it leaves a point from a segment's LinePs1.
        Dim Data1 As Data = data
        Data1.Left = True
        DataPsCol.Remove(Data1.Index.ToString)
        DataPsCol.Add(Data1, Data1.Index.ToString)

        Dim Angle As Double = 0
        '第三个点的索引
        Dim PBPos As Integer = 0
        Dim IsFindLJT As Boolean = False
        While 1

' The NextP label is re-entered after a dead-end reversal, so the heading is recomputed from the
' reversed step.
NextP:      Angle = ComponentMath.GetLineAngle(CType(ReTempPs(ReTempPs.Count - 2), UserPoint).Pt, CType(ReTempPs(ReTempPs.Count - 1), UserPoint).Pt)
            PBPos = AllPsIndexOf(AllPs, CType(ReTempPs(ReTempPs.Count - 1), UserPoint).Pt)
            ' When IsFindNextPt(PBPos) is False, an outline whose last point equals its first ends
            ' the walk; any other outline turns back.
            If IsFindNextPt(PBPos) = False Then
                '判断临时断面点是否闭合
                If ComponentMath.IsSamePoint(CType(TempPs(TempPs.Count - 1), UserPoint).Pt, CType(TempPs(0), UserPoint).Pt) Then
                    IsFindLJT = True
                Else
                    ' Turning back: the last outline point is dropped, and ReTempPs gets a point
                    ' with the last point's fno and fid but the previous point's coordinates, so
                    ' the next heading points back along the segment just walked.
                    TempPs.RemoveAt(TempPs.Count - 1)
                    Dim SecPt As PointDouble = CType(ReTempPs(ReTempPs.Count - 1), UserPoint).Pt
                    Dim PreSPt As UserPoint
                    PreSPt.fno = CType(ReTempPs(ReTempPs.Count - 1), UserPoint).fno
                    PreSPt.fid = CType(ReTempPs(ReTempPs.Count - 1), UserPoint).fid
                    PreSPt.Pt = CType(ReTempPs(ReTempPs.Count - 2), UserPoint).Pt
                    ReTempPs.Add(PreSPt)

                    ' The first segment listed at this point is the one walked back along. Its
                    ' flag for that direction (Left if its LinePs1 is SecPt, else Right) is set,
                    ' and if the flag was already set the sub returns without assigning either
                    ' output.
                    Dim LinkIndex As Integer = CType(LinkPsAngle(PBPos).Item(1), Angle).Index
                    Dim tempData As Data = DataPsCol(LinkIndex.ToString)
                    Data1 = tempData
                    If ComponentMath.IsSamePoint(Data1.LinePs1.Pt, SecPt) Then
                        If Data1.Left = True Then
                            Exit Sub
                        Else
                            Data1.Left = True
                            DataPsCol.Remove(Data1.Index.ToString)
                            DataPsCol.Add(Data1, Data1.Index.ToString)
                        End If
                    Else
                        If Data1.Right = True Then
                            Exit Sub
                        Else
                            Data1.Right = True
                            DataPsCol.Remove(Data1.Index.ToString)
                            DataPsCol.Add(Data1, Data1.Index.ToString)
                        End If
                    End If
                    GoTo NextP
                End If
            Else
                ' Otherwise the walk stops once the path is back at its first point, provided the
                ' outline has more than two points.
                If TempPs.Count > 2 AndAlso ComponentMath.IsSamePoint(CType(ReTempPs(0), UserPoint).Pt, CType(ReTempPs(ReTempPs.Count - 1), UserPoint).Pt) Then
                    IsFindLJT = True
                End If
            End If
            If IsFindLJT = True Then Exit While


            Dim ThirdPt As New UserPoint


            ' If the next point equals the point two back in TempPs (same coordinates and fid),
            ' the walk is retracing a spur, so the last outline point is removed instead of a new
            ' one being added; e.g. A, B, then back to A leaves A. ReTempPs records every step
            ' either way.
            If FindSThirdPtGJ(PBPos, ReTempPs(ReTempPs.Count - 2), ReTempPs(ReTempPs.Count - 1), Angle, ThirdPt) = True Then
                '不能重复
                If TempPs.Count >= 2 AndAlso ComponentMath.IsSamePoint(ThirdPt.Pt, CType(TempPs(TempPs.Count - 2), UserPoint).Pt) AndAlso ThirdPt.fid = CType(TempPs(TempPs.Count - 2), UserPoint).fid Then
                    '去掉最后一个
                    TempPs.RemoveAt(TempPs.Count - 1)
                Else
                    '将第三个点加入到断面点里
                    TempPs.Add(ThirdPt)
                End If
                ReTempPs.Add(ThirdPt)
            Else
                Exit While
            End If
        End While

        ' GetBegEndConiPs reworks the outline before the closure test, and its result replaces
        ' TempPs.
        TempPs = GetBegEndConiPs(TempPs)

        ' A closed outline of more than three points goes to GetColsePs with the caller's
        ' IsIntClose. On success, tempBackPs gets its points and tempReBackPs the whole walked
        ' path including reversals; if the walk did not close, neither output is assigned.
        If TempPs.Count > 3 Then
            If ComponentMath.IsSamePoint(CType(TempPs(TempPs.Count - 1), UserPoint).Pt, CType(TempPs(0), UserPoint).Pt) = True Then
                Dim TempCol As New ArrayList
                If GetColsePs(TempPs, TempCol, IsIntClose, True) = False Then
                    '没有返回true则是没有闭合
                    Exit Sub
                End If

                tempBackPs = New Collection
                For i As Integer = 0 To TempCol.Count - 1
                    tempBackPs.Add(TempCol(i))
                Next
                tempReBackPs = New Collection
                For i As Integer = 0 To ReTempPs.Count - 1
                    tempReBackPs.Add(ReTempPs(i))
                Next
            End If
        End If

    End Sub

    '下一个点(局部断面线-广东)
    Private Function FindSThirdPtGJ(ByVal pos As Integer, ByVal spt As UserPoint, ByVal Pt As UserPoint, ByVal Angle As Double, ByRef RePt As UserPoint) As Boolean

        ' Links whose angle is within 1 degree of the heading are not turn candidates; one of them
        ' whose length is within 0.1 of the step from spt to Pt is remembered in LincolIndex.
        ' Every other link competes on Angle - m, raised by 360 when negative, and the smallest
        ' wins: heading 90 with links at 30 and 150 gives 60 and 300, so the link at 30 is chosen.
        Dim angdif As Double = Double.MaxValue   '两个线之间的夹角
        Dim Angdiftemp As Double = 0
        Dim BYesOrnot As Boolean = True
        Dim index As Integer = 1
        Dim DrawAngle1 As Double = ComponentMath.CalcDistance(spt.Pt, Pt.Pt)  '第一比较:距离
        Dim LincolIndex As Integer = 1
        Dim LincolDis As Double
        Dim temp As Angle
        For i As Integer = 1 To LinkPsAngle(pos).Count
            temp = LinkPsAngle(pos)(i)
            If Abs(Angle - temp.m) < 1 Then
                LincolDis = ComponentMath.CalcDistance(temp.LinePs1.Pt, temp.LinePs2.Pt)
                If Abs(LincolDis - DrawAngle1) < 0.1 Then
                    LincolIndex = temp.Index
                End If
            Else
                BYesOrnot = False
                Angdiftemp = Angle - temp.m
                If Angdiftemp < 0 Then Angdiftemp += 360

                If Angdiftemp < angdif Then
                    angdif = Angdiftemp

                    If ComponentMath.IsSamePoint(temp.LinePs1.Pt, Pt.Pt) Then
                        RePt = temp.LinePs2
                    Else
                        RePt = temp.LinePs1
                    End If

                    index = temp.Index
                End If
            End If
        Next
        ' If no link left the heading, Pt is a dead end: RePt becomes spt, so the walk goes back,
        ' and the remembered segment's flag decides.
        If BYesOrnot = True Then
            RePt = spt
            Dim tempData As Data = DataPsCol(LincolIndex.ToString.ToString)
            Dim Data1 As Data = tempData
            ' Left when the segment starts at Pt, Right otherwise; an already-set flag returns
            ' False, which ends the caller's walk instead of trying another link.
            If ComponentMath.IsSamePoint(Data1.LinePs1.Pt, Pt.Pt) Then
                If Data1.Left = True Then
                    Return False
                Else
                    Data1.Left = True
                    DataPsCol.Remove(Data1.Index.ToString)
                    DataPsCol.Add(Data1, Data1.Index.ToString)
                    Return True
                End If
            Else
                If Data1.Right = True Then
                    Return False
                Else
                    Data1.Right = True
                    DataPsCol.Remove(Data1.Index.ToString)
                    DataPsCol.Add(Data1, Data1.Index.ToString)
                    Return True
                End If
            End If
        Else
            ' Turn case: only the single winning segment is tested, so if its flag is already set
            ' the result is False even when other links still have free flags.
            Dim tempData As Data = DataPsCol(index.ToString.ToString)
            Dim Data1 As Data = tempData
            If ComponentMath.IsSamePoint(Data1.LinePs1.Pt, Pt.Pt) Then
                If Data1.Left = True Then
                    Return False
                Else
                    Data1.Left = True
                    DataPsCol.Remove(Data1.Index.ToString)
                    DataPsCol.Add(Data1, Data1.Index.ToString)
                    Return True
                End If
            Else
                If Data1.Right = True Then
                    Return False
                Else
                    Data1.Right = True
                    DataPsCol.Remove(Data1.Index.ToString)
                    DataPsCol.Add(Data1, Data1.Index.ToString)
                    Return True
                End If
            End If
        End If
    End Function

#End Region

#Region "按断面线绘制(简单线)"

    '------------------按断面线绘制(简单线)----------------------------------------
    Private Sub FindNLine(ByVal data As Data, ByRef tempBackPs As Collection, ByRef tempReBackPs As Collection, ByVal IsIntClose As Boolean)

        '获取另外两个断面点
        Dim TempPs As New ArrayList
        ' Walks like FindSLine but uses FindNLineThirdPt and the opposite flag convention.
        Dim ReTempPs As New ArrayList

        TempPs.Clear()
        TempPs.Add(data.LinePs1)
        TempPs.Add(data.LinePs2)
        ReTempPs.Clear()
        ReTempPs.Add(data.LinePs1)
        ReTempPs.Add(data.LinePs2)

        ' Same fork test as FindSLine; returning here leaves the ByRef outputs unassigned.
        Dim pos As Integer = AllPsIndexOf(AllPs, CType(ReTempPs(ReTempPs.Count - 1), UserPoint).Pt) '第二个点的索引

        Dim Count As Integer = LinkPsAngle(pos).Count

        '如果大于2则为分叉断面线
        If Count > 2 Then
            Exit Sub
        End If

        ' In this mode Right marks the LinePs1-to-LinePs2 direction, matching FindNLineThirdPt.
        Dim Data1 As Data = data
        Data1.Right = True
        DataPsCol.Remove(Data1.Index.ToString)
        DataPsCol.Add(Data1, Data1.Index.ToString)

        Dim Angle As Double = 0
        Dim PBPos As Integer = 0                         '第三个点的索引
        Dim IsIntKC As Boolean = False

        While 1
NextP:      Angle = ComponentMath.GetLineAngle(CType(ReTempPs(ReTempPs.Count - 2), UserPoint).Pt, CType(ReTempPs(ReTempPs.Count - 1), UserPoint).Pt)
            PBPos = AllPsIndexOf(AllPs, CType(ReTempPs(ReTempPs.Count - 1), UserPoint).Pt)
            IsFindNextPt(PBPos)
            If IsIntKC = True Then Exit While

            Dim ThirdPt As New UserPoint

            Dim PrePrePt As UserPoint = Nothing
            If ReTempPs.Count = 2 Then
                PrePrePt = Nothing
            Else
                PrePrePt = ReTempPs(ReTempPs.Count - 3)
            End If

            ' PrePt and spt both receive the second-to-last point; PrePrePt and PrePt feed the
            ' length filter used at points with more than two segments.
            If FindNLineThirdPt(PBPos, PrePrePt, ReTempPs(ReTempPs.Count - 2), ReTempPs(ReTempPs.Count - 2), ReTempPs(ReTempPs.Count - 1), Angle, ThirdPt) = True Then
                TempPs.Add(ThirdPt)
                ReTempPs.Add(ThirdPt)
            Else
                Exit While
            End If


        End While


        tempBackPs = New Collection
        tempReBackPs = New Collection

        '对点进行排序,如果只有两个点或则三个点则直接加入临时的
        If TempPs.Count > 3 Then
            ' A closed walk of more than three points goes to GetColsePs with its last argument
            ' False, unlike the other two modes.
            If ComponentMath.IsSamePoint(CType(TempPs(TempPs.Count - 1), UserPoint).Pt, CType(TempPs(0), UserPoint).Pt) = True Then
                Dim tempCol As New ArrayList
                If GetColsePs(TempPs, tempCol, True, False) = False Then Exit Sub
                tempBackPs = New Collection
                For i As Integer = 0 To tempCol.Count - 1
                    tempBackPs.Add(tempCol(i))
                Next
            End If
        Else
            ' A walk of two or three points returns only its first two points, i.e. the starting
            ' segment, in tempBackPs.
            If TempPs.Count >= 2 Then
                For i As Integer = 0 To 1
                    tempBackPs.Add(TempPs(i))
                Next
            End If

        End If

    End Sub


    ''' <summary>
    ''' Next-point search for FindNLine; the angle difference is m - Angle, the reverse of
    ''' FindSLineThirdPt, raised by 360 when negative.
    ''' </summary>
    Public Function FindNLineThirdPt(ByVal pos As Integer, ByVal PrePrePt As UserPoint, ByVal PrePt As UserPoint, ByVal spt As UserPoint, ByVal Pt As UserPoint, ByVal Angle As Double, ByRef RePt As UserPoint) As Boolean
        Dim tempAngle As New Angle
        Dim angdif As Double = Double.MaxValue   '两个线之间的夹角
        Dim Angdiftemp As Double = 0
        Dim BYesOrnot As Boolean = True
        Dim index As Integer = 1
        Dim DrawAngle1 As Double = ComponentMath.CalcDistance(spt.Pt, Pt.Pt)  '第一比较:距离
        Dim angleMaxCount As Integer = 1  '相同的角度的点个数
        For i As Integer = 1 To LinkPsAngle(pos).Count
            tempAngle = LinkPsAngle(pos)(i)
            If Pt.Index = tempAngle.Index Then
                Continue For
            End If

            '若只有两个十字路口(正常例子)
            If LinkPsAngle(pos).Count = 2 Then
                ' At a two-segment point the choice does not depend on the angle: the first link
                ' not skipped is tried.
                Angdiftemp = tempAngle.m - Angle
                If Angdiftemp < 0 Then
                    Angdiftemp += 360
                End If

                If ComponentMath.IsSamePoint(tempAngle.LinePs1.Pt, Pt.Pt) Then
                    RePt = tempAngle.LinePs2
                Else
                    RePt = tempAngle.LinePs1
                End If

                index = tempAngle.Index
                Dim Data1 As Data = DataPsCol(index.ToString.ToString)

                ' Flags are the reverse of FindSLineThirdPt: Right when the segment starts at Pt,
                ' Left otherwise; a set flag moves on to the next link.
                If ComponentMath.IsSamePoint(Data1.LinePs1.Pt, Pt.Pt) Then
                    If Data1.Right = True Then
                        GoTo nextPt
                    Else
                        Data1.Right = True
                        DataPsCol.Remove(Data1.Index.ToString)
                        DataPsCol.Add(Data1, Data1.Index.ToString)
                        Return True
                    End If
                Else
                    If Data1.Left = True Then
                        GoTo nextPt
                    Else
                        Data1.Left = True
                        DataPsCol.Remove(Data1.Index.ToString)
                        DataPsCol.Add(Data1, Data1.Index.ToString)
                        Return True
                    End If
                End If
            Else    '若大于两个十字路口
                ' More than two segments: the same 100-unit length filter and 30 degree filter
                ' apply, and the first survivor with a free flag is taken; e.g. heading 100 and m
                ' 120 give 20, which is within 30, so that link is skipped.
                Dim DrawAngle As Double = ComponentMath.CalcDistance(tempAngle.LinePs1.Pt, tempAngle.LinePs2.Pt)
                Dim DrawAngle2 As Double = ComponentMath.CalcDistance(PrePrePt.Pt, PrePt.Pt)
                If Abs(DrawAngle - DrawAngle2) > 100 Then
                    GoTo nextPt
                End If

                Angdiftemp = tempAngle.m - Angle

                '判断线条的夹角是否大于30°
                If Angdiftemp < 0 Then
                    Angdiftemp += 360
                End If
                If Abs(Angdiftemp) < 30 OrElse Abs(Angdiftemp - 360) < 30 Then
                    GoTo nextPt
                End If

                If ComponentMath.IsSamePoint(tempAngle.LinePs1.Pt, Pt.Pt) Then
                    RePt = tempAngle.LinePs2
                Else
                    RePt = tempAngle.LinePs1
                End If

                index = tempAngle.Index

                Dim Data1 As Data = DataPsCol(index.ToString.ToString)

                If ComponentMath.IsSamePoint(Data1.LinePs1.Pt, Pt.Pt) Then
                    If Data1.Right = True Then
                        GoTo nextPt
                    Else
                        Data1.Right = True
                        DataPsCol.Remove(Data1.Index.ToString)
                        DataPsCol.Add(Data1, Data1.Index.ToString)
                        Return True
                    End If
                Else
                    If Data1.Left = True Then
                        GoTo nextPt
                    Else
                        Data1.Left = True
                        DataPsCol.Remove(Data1.Index.ToString)
                        DataPsCol.Add(Data1, Data1.Index.ToString)
                        Return True
                    End If
                End If

            End If
nextPt: Next
        ' False when every link was skipped, filtered out or already flagged.
        Return False
    End Function

#End Region

End Class
