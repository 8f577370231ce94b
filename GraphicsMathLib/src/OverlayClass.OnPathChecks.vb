' Geometric tests that decide whether points, lines and arcs lie on a polyline, an arc, or a
' UnionBlock made of both. Alongside them are helpers that collect GetCrossPartObj pieces, sort
' and filter points along a line or arc, intersect a line with an axis-aligned line, and test
' lines, arcs and boxes against a bounding rectangle. Every path check dispatches on the runtime
' type of obj. A PolyLineBlock is tested segment by segment with ComponentMath.IsOnSect, and an
' ArcBlock goes through IsBreakArc, with centre and radius taken from DblMbr and angles rewritten
' as 360 minus the stored end and start. A UnionBlock is handled by walking its data children from
' index 1 and applying the polyline or arc rule to each. All members are Shared and keep no state
' between calls, and IsLineOverMbr builds on GetPt and GetAreaBitValue while IsArcOverMbr builds
' on IsMbrOver.
Option Strict Off
Option Explicit On

Imports CadLib
Imports CadLib.CadOperation
Imports System.Math
Imports GraphicsMathLib.CadFunctionClass
Imports System.Linq

Partial Public Class OverlayClass

    ''' <summary>
    ''' 求取点是否在线段包含的元素之上
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <param name="pt1"></param>
    ''' <param name="pt2"></param>
    ''' <param name="pt3"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> Public Shared Function IsOnObjPath(ByVal obj As GraphicsBlock, ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByRef pt3 As PointDouble) As Boolean

        ' The result starts as False, so every branch that finishes its loops without a match
        ' returns False. That includes a polyline with fewer than two vertices, whose segment loop
        ' never runs.
        IsOnObjPath = False
        ' On a null obj the ByRef pt3 is left as the caller passed it, because the midpoint is
        ' only assigned after this check.
        If obj Is Nothing Then
            Return False
        End If
        ''(pt1.x+pt2.x)/2  (pt1.y+pt2.y)/2用于代表线段的中点，中点在线段上的话，则该线段在弧线之内，认为被包含
        pt3 = New PointDouble((pt1.X + pt2.X) / 2, (pt1.Y + pt2.Y) / 2)
        If TypeOf obj Is PolyLineBlock Then
            Dim ps As PointDouble() = CType(obj, PolyLineBlock).Ps
            If ps Is Nothing Then
                Return False
            End If
            Dim i As Integer = 0
            Dim j As Integer = 0

            ' The three flags are declared inside this loop, so they reset for every segment: True
            ' needs pt1, pt2 and the midpoint pt3 all on one segment ps(i)–ps(i+1). Example:
            ' segment (0,0)-(10,0) with pt1 (2,0) and pt2 (8,0) gives pt3 (5,0), and all three
            ' hits on that one segment return True.
            For i = 0 To ps.Length - 2
                ''point on one line
                Dim pt1Flag As Boolean = False
                Dim pt2Flag As Boolean = False
                Dim pt3Flag As Boolean = False
                If pt1Flag = False Then
                    If ComponentMath.IsOnSect(pt1, ps(i), ps(i + 1)) = True Then
                        pt1Flag = True
                        ' Each test sets its flag and then checks all three, so the return fires
                        ' on whichever test completes the set.
                        If pt1Flag = True AndAlso pt2Flag = True AndAlso pt3Flag = True Then
                            Return True
                        End If
                    End If
                End If
                If pt2Flag = False Then
                    If ComponentMath.IsOnSect(pt2, ps(i), ps(i + 1)) = True Then
                        pt2Flag = True
                        If pt1Flag = True AndAlso pt2Flag = True AndAlso pt3Flag = True Then
                            Return True
                        End If
                    End If
                End If
                If pt3Flag = False Then
                    If ComponentMath.IsOnSect(pt3, ps(i), ps(i + 1)) = True Then
                        pt3Flag = True
                        If pt1Flag = True AndAlso pt2Flag = True AndAlso pt3Flag = True Then
                            Return True
                        End If
                    End If
                End If
            Next

        ElseIf TypeOf obj Is ArcBlock Then
            ' Centre and radius are derived from the arc's double bounding box DblMbr rather than
            ' read from the arc, so they are only as exact as that box.
            Dim cent As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
            Dim r As Double = ComponentMath.GetRadiusByMbr(obj.DblMbr)
            ' The stored angles become 360 minus each value, with the end taking the start's
            ' place: StartAng 30 and EndAng 90 give begAng 270 and endAng 330, the same 60-degree
            ' sweep measured the other way round.
            Dim begAng As Double = 360 - CType(obj, ArcBlock).EndAng
            Dim endAng As Double = 360 - CType(obj, ArcBlock).StartAng
            ''从两个方向计算，防止角度有变化
            Dim pt1flag As Boolean = False
            Dim pt2flag As Boolean = False
            Dim pt3flag As Boolean = False
            ' There is no loop for a single arc, so all three points must pass IsBreakArc against
            ' it; any miss falls through to the Return False at the end of the branch.
            If pt1flag = False Then
                If ComponentMath.IsBreakArc(cent, r, begAng, endAng, pt1) Then
                    pt1flag = True
                    If pt1flag = True AndAlso pt2flag = True AndAlso pt3flag = True Then
                        Return True
                    End If
                End If
            End If
            If pt2flag = False Then
                If ComponentMath.IsBreakArc(cent, r, begAng, endAng, pt2) Then
                    pt2flag = True
                    If pt1flag = True AndAlso pt2flag = True AndAlso pt3flag = True Then
                        Return True
                    End If
                End If

            End If
            ' Requiring the midpoint as well means a chord whose two ends sit on the arc is only
            ' accepted when its middle also passes IsBreakArc.
            If pt3flag = False Then
                If ComponentMath.IsBreakArc(cent, r, begAng, endAng, pt3) Then
                    pt3flag = True
                    If pt1flag = True AndAlso pt2flag = True AndAlso pt3flag = True Then
                        Return True
                    End If
                End If

            End If

            Return False
        ElseIf TypeOf obj Is UnionBlock Then
            Dim j As Integer = 0
            Dim temObj As GraphicsBlock = Nothing
            ' Children are read from data with indices 1 to Count. The flags are declared inside
            ' this loop, so they reset per child: all three points must lie on one child, though
            ' for a polyline child they may fall on different segments of it.
            For i As Integer = 1 To CType(obj, UnionBlock).data.Count
                Dim lineFirstFlag As Boolean = False
                Dim lineSecondFlag As Boolean = False
                Dim lineThirdFlag As Boolean = False
                ' For a polyline child each of its segments is tested.
                temObj = CType(CType(obj, UnionBlock).data(i), GraphicsBlock)
                If TypeOf temObj Is PolyLineBlock Then
                    Dim ps As PointDouble() = CType(temObj, PolyLineBlock).Ps
                    For j = 0 To ps.Length - 2
                        ''第一个点
                        If lineFirstFlag = False Then
                            If ComponentMath.IsOnSect(pt1, ps(j), ps(j + 1)) = True Then
                                lineFirstFlag = True
                                If lineFirstFlag = True AndAlso lineSecondFlag = True AndAlso lineThirdFlag = True Then
                                    Return True
                                End If
                            End If
                        End If
                        If lineSecondFlag = False Then
                            If ComponentMath.IsOnSect(pt2, ps(j), ps(j + 1)) = True Then
                                lineSecondFlag = True
                                If lineFirstFlag = True AndAlso lineSecondFlag = True AndAlso lineThirdFlag = True Then
                                    Return True
                                End If
                            End If
                        End If
                        If lineThirdFlag = False Then
                            If ComponentMath.IsOnSect(pt3, ps(j), ps(j + 1)) = True Then
                                lineThirdFlag = True
                                If lineFirstFlag = True AndAlso lineSecondFlag = True AndAlso lineThirdFlag = True Then
                                    Return True
                                End If
                            End If
                        End If
                    Next


                Else
                    ' Any child that is not a PolyLineBlock is cast to ArcBlock here, so union
                    ' children are expected to be polylines or arcs only; CType raises
                    ' InvalidCastException for any other GraphicsBlock.
                    Dim cent As PointDouble = ComponentMath.GetOriginPtByMbr(temObj.DblMbr)
                    Dim r As Double = ComponentMath.GetRadiusByMbr(temObj.DblMbr)
                    Dim begAng As Double = 360 - CType(temObj, ArcBlock).EndAng
                    Dim endAng As Double = 360 - CType(temObj, ArcBlock).StartAng
                    If lineFirstFlag = False Then
                        If ComponentMath.IsBreakArc(cent, r, begAng, endAng, pt1) Then
                            lineFirstFlag = True
                            If lineFirstFlag = True AndAlso lineSecondFlag = True AndAlso lineThirdFlag = True Then
                                Return True
                            End If
                        End If
                    End If
                    If lineSecondFlag = False Then
                        If ComponentMath.IsBreakArc(cent, r, begAng, endAng, pt2) Then
                            lineSecondFlag = True
                            If lineFirstFlag = True AndAlso lineSecondFlag = True AndAlso lineThirdFlag = True Then
                                Return True
                            End If
                        End If

                    End If
                    If lineThirdFlag = False Then
                        If ComponentMath.IsBreakArc(cent, r, begAng, endAng, pt3) Then
                            lineThirdFlag = True
                            If lineFirstFlag = True AndAlso lineSecondFlag = True AndAlso lineThirdFlag = True Then
                                Return True
                            End If
                        End If

                    End If

                End If

            Next
        Else
            ' A block of any other type is never reported as holding the points.
            Return False
        End If

    End Function

    ''' <summary>
    ''' 判断点是否在线段上
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <param name="pt1"></param>
    ''' <param name="pt2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> Public Shared Function IsOnObjPath1(ByVal obj As GraphicsBlock, ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByVal pt3 As PointDouble) As Boolean
        ' Unlike IsOnObjPath, pt3 is supplied by the caller instead of being derived as the
        ' midpoint, and it is passed ByVal, so nothing is written back.
        IsOnObjPath1 = False
        If obj Is Nothing Then
            Return False
        End If
        ' These flags are declared once for the whole call and never reset, so each point may be
        ' found on a different segment, or in a union on a different child. Example: polyline
        ' (0,0)-(10,0)-(10,10) with pt1 (2,0), pt2 (10,5), pt3 (5,0) sets pt1 and pt3 on the first
        ' segment and pt2 on the second, returning True.
        Dim pt1Flag As Boolean = False
        Dim pt2Flag As Boolean = False
        Dim pt3Flag As Boolean = False
        If TypeOf obj Is PolyLineBlock Then
            Dim ps As PointDouble() = CType(obj, PolyLineBlock).Ps
            If ps Is Nothing Then
                Return False
            End If
            Dim i As Integer = 0
            Dim j As Integer = 0

            ' A flag that is already set skips its IsOnSect call, so later segments only test the
            ' points still missing.
            For i = 0 To ps.Length - 2
                ''point on one line
                If pt1Flag = False Then
                    If ComponentMath.IsOnSect(pt1, ps(i), ps(i + 1)) = True Then
                        pt1Flag = True
                        If pt1Flag = True AndAlso pt2Flag = True AndAlso pt3Flag = True Then
                            Return True
                        End If
                    End If
                End If
                If pt2Flag = False Then
                    If ComponentMath.IsOnSect(pt2, ps(i), ps(i + 1)) = True Then
                        pt2Flag = True
                        If pt1Flag = True AndAlso pt2Flag = True AndAlso pt3Flag = True Then
                            Return True
                        End If
                    End If
                End If
                If pt3Flag = False Then
                    If ComponentMath.IsOnSect(pt3, ps(i), ps(i + 1)) = True Then
                        pt3Flag = True
                        If pt1Flag = True AndAlso pt2Flag = True AndAlso pt3Flag = True Then
                            Return True
                        End If
                    End If
                End If
            Next

        ElseIf TypeOf obj Is ArcBlock Then
            ' Centre, radius and the 360-minus angle pair are formed exactly as in IsOnObjPath;
            ' all three points must pass IsBreakArc against this one arc.
            Dim cent As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
            Dim r As Double = ComponentMath.GetRadiusByMbr(obj.DblMbr)
            Dim begAng As Double = 360 - CType(obj, ArcBlock).EndAng
            Dim endAng As Double = 360 - CType(obj, ArcBlock).StartAng
            ''从两个方向计算，防止角度有变化
            If pt1Flag = False Then
                If ComponentMath.IsBreakArc(cent, r, begAng, endAng, pt1) Then
                    pt1Flag = True
                    If pt1Flag = True AndAlso pt2Flag = True AndAlso pt3Flag = True Then
                        Return True
                    End If
                End If
            End If
            If pt2Flag = False Then
                If ComponentMath.IsBreakArc(cent, r, begAng, endAng, pt2) Then
                    pt2Flag = True
                    If pt1Flag = True AndAlso pt2Flag = True AndAlso pt3Flag = True Then
                        Return True
                    End If
                End If

            End If
            If pt3Flag = False Then
                If ComponentMath.IsBreakArc(cent, r, begAng, endAng, pt3) Then
                    pt3Flag = True
                    If pt1Flag = True AndAlso pt2Flag = True AndAlso pt3Flag = True Then
                        Return True
                    End If
                End If

            End If

            Return False
        ElseIf TypeOf obj Is UnionBlock Then
            Dim j As Integer = 0
            Dim temObj As GraphicsBlock = Nothing
            ' The flags carry across children, so each point only has to lie on some child.
            ' Polyline children are tested on each of their segments.
            For i As Integer = 1 To CType(obj, UnionBlock).data.Count


                temObj = CType(CType(obj, UnionBlock).data(i), GraphicsBlock)
                If TypeOf temObj Is PolyLineBlock Then
                    Dim ps As PointDouble() = CType(temObj, PolyLineBlock).Ps
                    ' Flags already set by earlier children stay set, so this child only has to
                    ' supply the points that are still missing.
                    For j = 0 To ps.Length - 2
                        ''第一个点
                        If pt1Flag = False Then
                            If ComponentMath.IsOnSect(pt1, ps(j), ps(j + 1)) = True Then
                                pt1Flag = True
                                If pt1Flag = True AndAlso pt2Flag = True AndAlso pt3Flag = True Then
                                    Return True
                                End If
                            End If
                        End If
                        If pt2Flag = False Then
                            If ComponentMath.IsOnSect(pt2, ps(j), ps(j + 1)) = True Then
                                pt2Flag = True
                                If pt1Flag = True AndAlso pt2Flag = True AndAlso pt3Flag = True Then
                                    Return True
                                End If
                            End If
                        End If
                        If pt3Flag = False Then
                            If ComponentMath.IsOnSect(pt3, ps(j), ps(j + 1)) = True Then
                                pt3Flag = True
                                If pt1Flag = True AndAlso pt2Flag = True AndAlso pt3Flag = True Then
                                    Return True
                                End If
                            End If
                        End If
                    Next

                Else
                    ' Non-polyline children are cast to ArcBlock, with the same angle conversion
                    ' as a standalone arc.
                    Dim cent As PointDouble = ComponentMath.GetOriginPtByMbr(temObj.DblMbr)
                    Dim r As Double = ComponentMath.GetRadiusByMbr(temObj.DblMbr)
                    Dim begAng As Double = 360 - CType(temObj, ArcBlock).EndAng
                    Dim endAng As Double = 360 - CType(temObj, ArcBlock).StartAng
                    If pt1Flag = False Then
                        If ComponentMath.IsBreakArc(cent, r, begAng, endAng, pt1) Then
                            pt1Flag = True
                            If pt1Flag = True AndAlso pt2Flag = True AndAlso pt3Flag = True Then
                                Return True
                            End If
                        End If
                    End If
                    If pt2Flag = False Then
                        If ComponentMath.IsBreakArc(cent, r, begAng, endAng, pt2) Then
                            pt2Flag = True
                            If pt1Flag = True AndAlso pt2Flag = True AndAlso pt3Flag = True Then
                                Return True
                            End If
                        End If
                    End If
                    If pt3Flag = False Then
                        If ComponentMath.IsBreakArc(cent, r, begAng, endAng, pt3) Then
                            pt3Flag = True
                            If pt1Flag = True AndAlso pt2Flag = True AndAlso pt3Flag = True Then
                                Return True
                            End If
                        End If
                    End If


                End If

            Next
        Else
            ' Any other block type returns False without testing the points.
            Return False
        End If

    End Function
    ''' <summary>
    ''' 判断点时候在复杂对象之上
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <param name="pt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> Public Shared Function IsOnObjPath(ByVal obj As GraphicsBlock, ByVal pt As PointDouble) As Boolean
        ' The single-point form needs no flags: it returns True on the first segment, arc or child
        ' that holds pt, and otherwise keeps this initial False.
        IsOnObjPath = False
        If obj Is Nothing Then
            Return False
        End If
        If TypeOf obj Is PolyLineBlock Then
            Dim ps As PointDouble() = CType(obj, PolyLineBlock).Ps
            If ps Is Nothing Then
                Return False
            End If
            Dim i As Integer = 0
            Dim j As Integer = 0

            ' With zero or one vertex this loop has no iterations, so such a polyline never holds
            ' pt.
            For i = 0 To ps.Length - 2
                If ComponentMath.IsOnSect(pt, ps(i), ps(i + 1)) = True Then
                    Return True
                End If

            Next

        ElseIf TypeOf obj Is ArcBlock Then
            ' The arc is tested with the same DblMbr-based centre, radius and 360-minus angles as
            ' the multi-point checks.
            Dim cent As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
            Dim r As Double = ComponentMath.GetRadiusByMbr(obj.DblMbr)
            Dim begAng As Double = 360 - CType(obj, ArcBlock).EndAng
            Dim endAng As Double = 360 - CType(obj, ArcBlock).StartAng
            ''从两个方向计算，防止角度有变化
            If ComponentMath.IsBreakArc(cent, r, begAng, endAng, pt) Then
                Return True
            End If

            Return False
        ElseIf TypeOf obj Is UnionBlock Then
            Dim j As Integer = 0
            Dim temObj As GraphicsBlock = Nothing
            ' The same child rules apply here: children are indexed from 1, each segment of a
            ' polyline child is used, and every other child must be an ArcBlock.
            For i As Integer = 1 To CType(obj, UnionBlock).data.Count
                ' The first child that holds pt ends the search, so later children are not
                ' examined.
                temObj = CType(obj, UnionBlock).data(i)
                If TypeOf temObj Is PolyLineBlock Then
                    Dim ps As PointDouble() = CType(temObj, PolyLineBlock).Ps
                    For j = 0 To ps.Length - 2
                        ''第一个点
                        If ComponentMath.IsOnSect(pt, ps(j), ps(j + 1)) = True Then
                            Return True
                        End If
                    Next
                Else
                    Dim cent As PointDouble = ComponentMath.GetOriginPtByMbr(temObj.DblMbr)
                    Dim r As Double = ComponentMath.GetRadiusByMbr(temObj.DblMbr)
                    Dim begAng As Double = 360 - CType(temObj, ArcBlock).EndAng
                    Dim endAng As Double = 360 - CType(temObj, ArcBlock).StartAng
                    If ComponentMath.IsBreakArc(cent, r, begAng, endAng, pt) Then
                        Return True
                    End If

                End If

            Next
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' 判断点是否在包含路径之上
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <param name="Lineobj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> Public Shared Function IsOnObjPath(ByVal obj As GraphicsBlock, ByVal Lineobj As GraphicsBlock) As Boolean
        ' Lineobj is reduced to its end points when it is a polyline, or to its centre, radius and
        ' angles when it is an arc, and obj is then dispatched on its own type. The return value
        ' is never cleared explicitly, so its default False stands when nothing matches, including
        ' a Lineobj that is neither polyline nor arc.
        If obj Is Nothing Then
            Return False
        End If
        If Lineobj Is Nothing Then
            Return False
        End If
        If TypeOf Lineobj Is PolyLineBlock Then
            Dim pt1 As PointDouble, pt2 As PointDouble

            ' Only the two end points from GetBegEndPoint are used, so interior vertices of
            ' Lineobj are never looked at. Example: Lineobj (0,0)-(5,5)-(10,0) against a segment
            ' (0,0)-(10,0) counts as on the path, since only (0,0) and (10,0) are checked.
            Lineobj.GetBegEndPoint(pt1, pt2)
            ''判断线的两端点是否在对象上，如果在，则判断线在对象之上
            If TypeOf obj Is PolyLineBlock Then
                Dim ps As PointDouble() = CType(obj, PolyLineBlock).Ps
                If ps Is Nothing Then
                    Return False
                End If
                Dim i As Integer = 0
                Dim j As Integer = 0

                ' pt2 is tested on the same segment that holds pt1, so a line whose ends fall on
                ' two different segments of obj is not reported as on the path.
                For i = 0 To ps.Length - 2
                    If ComponentMath.IsOnSect(pt1, ps(i), ps(i + 1)) = True Then

                        If ComponentMath.IsOnSect(pt2, ps(i), ps(i + 1)) = True Then
                            IsOnObjPath = True
                            Exit For

                        End If
                    End If
                Next

            ElseIf TypeOf obj Is ArcBlock Then

                Dim cent As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
                Dim r As Double = ComponentMath.GetRadiusByMbr(obj.DblMbr)
                Dim begAng As Double = 360 - CType(obj, ArcBlock).EndAng
                Dim endAng As Double = 360 - CType(obj, ArcBlock).StartAng

                ' Both end points must pass IsBreakArc against the one arc; a single miss sets
                ' False.
                If ComponentMath.IsBreakArc(cent, r, begAng, endAng, pt1) = True Then

                    If ComponentMath.IsBreakArc(cent, r, begAng, endAng, pt2) = True Then

                        IsOnObjPath = True
                    Else
                        IsOnObjPath = False
                    End If
                Else
                    IsOnObjPath = False
                End If

            ElseIf TypeOf obj Is UnionBlock Then
                Dim j As Integer = 0
                Dim temObj As GraphicsBlock = Nothing
                ' The Exit For in the segment loop leaves only that inner loop and the child loop
                ' continues, but the result stays True because nothing later sets it back to
                ' False. The Exit For in the arc branch leaves the child loop itself.
                For i As Integer = 1 To CType(obj, UnionBlock).data.Count
                    temObj = CType(obj, UnionBlock).data(i)
                    If TypeOf temObj Is PolyLineBlock Then
                        Dim ps As PointDouble() = CType(temObj, PolyLineBlock).Ps
                        For j = 0 To ps.Length - 2
                            ''第一个点
                            If ComponentMath.IsOnSect(pt1, ps(j), ps(j + 1)) = True Then
                                ''第二个点
                                If ComponentMath.IsOnSect(pt2, ps(j), ps(j + 1)) = True Then
                                    IsOnObjPath = True

                                    Exit For
                                End If

                            End If
                        Next
                    Else
                        Dim cent As PointDouble = ComponentMath.GetOriginPtByMbr(temObj.DblMbr)
                        Dim r As Double = ComponentMath.GetRadiusByMbr(temObj.DblMbr)
                        Dim begAng As Double = 360 - CType(temObj, ArcBlock).EndAng
                        Dim endAng As Double = 360 - CType(temObj, ArcBlock).StartAng

                        If ComponentMath.IsBreakArc(cent, r, begAng, endAng, pt1) = True Then

                            If ComponentMath.IsBreakArc(cent, r, begAng, endAng, pt2) = True Then

                                IsOnObjPath = True
                                Exit For
                            End If
                        End If

                    End If


                Next


            Else
                Return False
            End If
        ElseIf TypeOf Lineobj Is ArcBlock Then
            Dim pt1 As PointDouble, pt2 As PointDouble

            Lineobj.GetBegEndPoint(pt1, pt2)
            ''对弧线的话，如果两个端点在一个弧上，那么判断重合度大于90%则认为在弧的路径上
            Dim cent As PointDouble = ComponentMath.GetOriginPtByMbr(Lineobj.DblMbr)
            Dim r As Double = ComponentMath.GetRadiusByMbr(Lineobj.DblMbr)
            Dim begAng As Double = 360 - CType(Lineobj, ArcBlock).EndAng
            Dim endAng As Double = 360 - CType(Lineobj, ArcBlock).StartAng

            ' An arc Lineobj is never counted as lying on a polyline, whatever their positions.
            If TypeOf obj Is PolyLineBlock Then
                Return False

            ElseIf TypeOf obj Is ArcBlock Then
                ' IsArcOnArc receives obj's centre, radius and angles first and Lineobj's second.
                Dim cenOriObj As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
                Dim rOriObj As Double = ComponentMath.GetRadiusByMbr(obj.DblMbr)
                Dim begAngOriObj As Double = 360 - CType(obj, ArcBlock).EndAng
                Dim endAngOriObj As Double = 360 - CType(obj, ArcBlock).StartAng
                ''判断obj弧是否被lineobj弧所包含
                If ComponentMath.IsArcOnArc(cenOriObj, rOriObj, begAngOriObj, endAngOriObj, cent, _
                                            r, begAng, endAng) = True Then
                    Return True
                Else
                    Return False
                End If
            ElseIf TypeOf obj Is UnionBlock Then
                Dim temObj As GraphicsBlock = Nothing
                Dim j As Integer = 0

                For i As Integer = 1 To CType(obj, UnionBlock).data.Count
                    temObj = CType(obj, UnionBlock).data(i)
                    ' Polyline children are skipped, matching the rule that an arc never lies on a
                    ' polyline. The first arc child that passes IsArcOnArc returns True, and if
                    ' none passes the default False is returned.
                    If TypeOf temObj Is PolyLineBlock Then
                        ''下一个
                        Continue For

                    Else
                        ''获取弧之间的重合部分
                        Dim cenOriObj As PointDouble = ComponentMath.GetOriginPtByMbr(temObj.DblMbr)
                        Dim rOriObj As Double = ComponentMath.GetRadiusByMbr(temObj.DblMbr)
                        Dim begAngOriObj As Double = 360 - CType(temObj, ArcBlock).EndAng
                        Dim endAngOriObj As Double = 360 - CType(temObj, ArcBlock).StartAng
                        ''判断obj弧是否被lineobj弧所包含
                        If ComponentMath.IsArcOnArc(cenOriObj, rOriObj, begAngOriObj, endAngOriObj, cent, _
                                                    r, begAng, endAng) = True Then
                            Return True
                        End If
                    End If

                Next
            Else
                Return False
            End If

        End If
    End Function
    ''' <summary>
    ''' 获取点在对象之上的路径
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <param name="Lineobj"></param>
    ''' <param name="reObjs"></param>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> Public Shared Sub GetOnObjPath(ByVal obj As GraphicsBlock, ByVal Lineobj As GraphicsBlock, ByRef reObjs As GraphicsBlock())

        ' reObjs is reset first, so callers get Nothing, not an empty array, when no piece is
        ' found, when either input is null, or when obj is of an unsupported type.
        reObjs = Nothing
        If obj Is Nothing Then
            Return
        End If
        If Lineobj Is Nothing Then
            Return
        End If
        Dim pt1 As PointDouble, pt2 As PointDouble

        Lineobj.GetBegEndPoint(pt1, pt2)
        If TypeOf obj Is PolyLineBlock Then
            Dim ps As PointDouble() = CType(obj, PolyLineBlock).Ps
            If ps Is Nothing Then
                Return
            End If
            Dim i As Integer = 0
            Dim j As Integer = 0

            ' Each segment ps(i)–ps(i+1) is wrapped as a separate graphic by ConstructGraphy so
            ' that GetCrossPartObj compares it with Lineobj on its own. Results are appended in
            ' segment order, giving at most ps.Length - 1 pieces.
            For i = 0 To ps.Length - 2


                Dim temObj As GraphicsBlock = LayerObjectClass.ConstructGraphy(ps(i), ps(i + 1))
                Dim templineobj As GraphicsBlock = LayerObjectClass.GetCrossPartObj(temObj, Lineobj)
                If templineobj Is Nothing = False Then
                    If reObjs Is Nothing Then
                        ' ReDim reObjs(0) makes a one-element array, and ReDim Preserve to the
                        ' current Length grows it by exactly one, with the new slot at Length - 1.
                        ' Example: a length of 2 becomes upper bound 2, so length 3, and the piece
                        ' goes into index 2.
                        ReDim reObjs(0)
                    Else
                        ReDim Preserve reObjs(reObjs.Length)
                    End If
                    reObjs(reObjs.Length - 1) = templineobj
                Else


                    Continue For
                End If

            Next

        ElseIf TypeOf obj Is ArcBlock Then

            ' An arc is passed to GetCrossPartObj whole, so it contributes at most one piece.
            Dim templineobj As GraphicsBlock = LayerObjectClass.GetCrossPartObj(obj, Lineobj)

            If templineobj Is Nothing = False Then
                If reObjs Is Nothing Then
                    ReDim reObjs(0)
                Else
                    ReDim Preserve reObjs(reObjs.Length)
                End If
                reObjs(reObjs.Length - 1) = templineobj
            End If

        ElseIf TypeOf obj Is UnionBlock Then
            Dim j As Integer = 0
            Dim temObj As GraphicsBlock = Nothing
            ' A polyline child is passed to GetCrossPartObj whole rather than split into segments,
            ' unlike a top-level polyline, so each child contributes at most one piece. The
            ' polyline and arc branches do the same work.
            For i As Integer = 1 To CType(obj, UnionBlock).data.Count
                temObj = CType(obj, UnionBlock).data(i)
                Dim templineobj As GraphicsBlock
                If TypeOf temObj Is PolyLineBlock Then
                    templineobj = LayerObjectClass.GetCrossPartObj(temObj, Lineobj)

                    If templineobj Is Nothing = False Then
                        If reObjs Is Nothing Then
                            ReDim reObjs(0)
                        Else
                            ReDim Preserve reObjs(reObjs.Length)
                        End If
                        reObjs(reObjs.Length - 1) = templineobj
                    Else

                        Continue For
                    End If
                Else
                    templineobj = LayerObjectClass.GetCrossPartObj(temObj, Lineobj)
                    If templineobj Is Nothing = False Then
                        If reObjs Is Nothing Then
                            ReDim reObjs(0)
                        Else
                            ReDim Preserve reObjs(reObjs.Length)
                        End If
                        reObjs(reObjs.Length - 1) = templineobj
                    Else
                        Continue For
                    End If

                End If


            Next


        End If

    End Sub

    ''' <summary>
    ''' Sorts Ps with ComponentMath.OrderLineArc against a line graphic built from pt1 to pt2, then
    ''' keeps only the points that IsBreakLine places on the line pt1–pt2, in their sorted order. A
    ''' null Ps is left untouched.
    ''' </summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> Public Shared Sub OrderLine(ByRef Ps As PointDouble(), ByVal pt1 As PointDouble, ByVal pt2 As PointDouble)
        If Ps Is Nothing Then
            Return
        End If
        ComponentMath.OrderLineArc(Ps, LayerObjectClass.ConstructGraphy(pt1, pt2))
        Dim reps As PointDouble() = Nothing
        For i As Integer = 0 To Ps.Length - 1
            If ComponentMath.IsBreakLine(pt1, pt2, Ps(i)) = True Then
                If reps Is Nothing Then
                    ReDim reps(0)
                Else
                    ReDim Preserve reps(reps.Length)
                End If
                reps(reps.Length - 1) = Ps(i)
            Else


                Continue For
            End If

        Next
        ' The filtered array replaces the caller's reference, so rejected points are dropped
        ' rather than moved, and Ps becomes Nothing when no point passes.
        Ps = reps
    End Sub
    ''' <summary>
    ''' 对点进行排序
    ''' </summary>
    ''' <param name="Ps"></param>
    ''' <param name="obj"></param>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> Public Shared Sub OrderArc(ByRef Ps As PointDouble(), ByVal obj As ArcBlock)
        ' Centre and radius are read from obj before Ps is checked, so obj must not be Nothing
        ' even when Ps is.
        Dim cenOriObj As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
        Dim rOriObj As Double = ComponentMath.GetRadiusByMbr(obj.DblMbr)
        If Ps Is Nothing Then
            Return
        End If
        ' The points are sorted by OrderLineArc against the arc itself and then filtered with
        ' IsBreakArc, using the same 360-minus angle conversion as the path checks. Only points on
        ' the arc's span remain, in sorted order, and Ps becomes Nothing if none remain.
        ComponentMath.OrderLineArc(Ps, obj)
        Dim reps As PointDouble() = Nothing
        Dim pt1 As PointDouble, pt2 As PointDouble
        obj.GetBegEndPoint(pt1, pt2)
        For i As Integer = 0 To Ps.Length - 1
            If ComponentMath.IsBreakArc(cenOriObj, rOriObj, 360 - obj.EndAng, 360 - obj.StartAng, Ps(i)) = True Then
                If reps Is Nothing Then
                    ReDim reps(0)
                Else
                    ReDim Preserve reps(reps.Length)
                End If
                reps(reps.Length - 1) = Ps(i)
            Else


                Continue For
            End If

        Next
        Ps = reps


    End Sub
    ''' <summary>
    ''' 获取弧线中的中点
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <param name="Pt1"></param>
    ''' <param name="Pt2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> Public Shared Function GetMidPt(ByVal obj As ArcBlock, ByVal Pt1 As PointDouble, ByVal Pt2 As PointDouble) As PointDouble
        ' The midpoint is found by angle, not by chord. GetBegEndPtAngle gives the angles of Pt1
        ' and Pt2 on obj, their plain average is taken, and GetExtendPt goes out from the centre
        ' by the radius along that angle.
        Dim cenOriObj As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
        Dim rOriObj As Double = ComponentMath.GetRadiusByMbr(obj.DblMbr)
        Dim begAngOriObj As Double = 0
        Dim endAngOriObj As Double = 0
        LayerObjectClass.GetBegEndPtAngle(Pt1, Pt2, obj, begAngOriObj, endAngOriObj)
        ' Example: angles 30 and 90 average to 60, so the result is the point on obj's circle at
        ' 60 degrees.
        Dim reAng As Double = (begAngOriObj + endAngOriObj) / 2
        GetMidPt = ComponentMath.GetExtendPt(cenOriObj, reAng, rOriObj)
    End Function
    ''' <summary>
    ''' 获取直线的交点
    ''' </summary>
    ''' <param name="line1pt1"></param>
    ''' <param name="line1pt2"></param>
    ''' <param name="line2pt1"></param>
    ''' <param name="line2pt2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> Public Shared Function GetPt(ByVal line1pt1 As PointDouble, ByVal line1pt2 As PointDouble, ByVal line2pt1 As PointDouble, ByVal line2pt2 As PointDouble) As PointDouble

        ''是否垂直
        Dim Pt As PointDouble
        ' Intersects the infinite line through line1 with line2, which must be within 1.0 of
        ' vertical or horizontal. An oblique line2 returns Nothing, and the result is not limited
        ' to either segment's extent.
        If Abs(line2pt1.X - line2pt2.X) < 1.0# Then
            ' Two near-vertical lines are treated as parallel and give Nothing, which also keeps
            ' the slope below from dividing by a run under 1.
            If Abs(line1pt1.X - line1pt2.X) < 1 Then
                Return Nothing

            End If
            Pt.X = line2pt1.X
            ' Y follows line1's slope dy/dx from line1pt1 to the vertical line's x. Example: line1
            ' (0,0)-(10,5) and line2 at x = 4 give slope 0.5 and Pt (4, 2).
            Pt.Y = (line1pt1.Y - line1pt2.Y) / (line1pt1.X - line1pt2.X) * (line2pt1.X - line1pt1.X) + line1pt1.Y

        ElseIf Abs(line2pt1.Y - line2pt2.Y) < 1.0# Then
            ' Two near-horizontal lines likewise give Nothing and keep the inverse slope below
            ' from dividing by a rise under 1.
            If Abs(line1pt1.Y - line1pt2.Y) < 1.0# Then
                Return Nothing

            End If
            Pt.Y = line2pt1.Y

            ' X uses the inverse slope dx/dy. Example: line1 (0,0)-(10,5) and line2 at y = 2 give
            ' 10/5 = 2 and Pt (4, 2).
            Pt.X = (line1pt1.X - line1pt2.X) / (line1pt1.Y - line1pt2.Y) * (line2pt1.Y - line1pt1.Y) + line1pt1.X

        Else
            Return Nothing
        End If

        GetPt = Pt


    End Function

    ''' <summary>
    '''判断直线是否在mbr之内
    ''' </summary>
    ''' <param name="Obj"></param>
    ''' <param name="mbr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> Public Shared Function IsLineOverMbr(ByVal Obj As GraphicsBlock, ByVal mbr As MBRDoubleVar) As Boolean
        ' Only the begin and end points from GetBegEndPoint are used, so any object is tested as
        ' the straight line between them.
        Dim pt1 As PointDouble, pt2 As PointDouble
        Obj.GetBegEndPoint(pt1, pt2)
        Return IsLineOverMbr(pt1, pt2, mbr)

    End Function
    ''' <summary>
    ''' 判断直线是否在mbr之内
    ''' </summary>
    ''' <param name="mbr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> Public Shared Function IsLineOverMbr(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByVal mbr As MBRDoubleVar) As Boolean

        ''直线的两个点都在mbr之内
        Dim pos1 As Integer = GetAreaBitValue(pt1, mbr)
        ' GetAreaBitValue gives each end point an integer code relative to mbr, and a code of 0
        ' for both ends returns True at once.
        Dim pos2 As Integer = GetAreaBitValue(pt2, mbr)
        If pos1 = 0 AndAlso pos2 = 0 Then
            Return True
        Else
            ''直线在mbr之外
            If (pos1 And pos2) Then
                ' With Option Strict Off the Integer result of And is used as a Boolean, so any
                ' bit set in both codes rejects the line.
                Return False
            End If
        End If
        '# check whether obj is vertical or horizontal
        If Math.Abs(pt1.X - pt2.X) < 1.0# Then
            ''obj 垂直
            Return True
        ElseIf Math.Abs(pt1.Y - pt2.Y) < 1.0# Then
            ''obj 水平
            Return True
        End If

        ' Any line not rejected above that is within 1.0 of vertical or horizontal has already
        ' returned True. From here line1 has a run and a rise of at least 1, which lets GetPt
        ' produce a crossing with each edge, starting with the left edge x = XMin.
        Dim mbrline1pt1 As PointDouble = New PointDouble(mbr.XMin, mbr.YMin)
        Dim mbrline1pt2 As PointDouble = New PointDouble(mbr.XMin, mbr.YMax)
        Dim Pt As PointDouble = GetPt(pt1, pt2, mbrline1pt1, mbrline1pt2)
        ' pos02 and pos04 are both the code of the crossing Pt. The line is rejected when Pt
        ' shares a bit with each end; otherwise the end that shares a bit with Pt is moved onto
        ' Pt, with pt1 checked first.
        Dim pos01 As Integer = GetAreaBitValue(pt1, mbr)
        Dim pos02 As Integer = GetAreaBitValue(Pt, mbr)
        Dim pos03 As Integer = GetAreaBitValue(pt2, mbr)
        Dim pos04 As Integer = GetAreaBitValue(Pt, mbr)
        If ((pos01 And pos02)) AndAlso ((pos03 And pos04)) Then
            Return False
        ElseIf (pos01 And pos02) Then
            pt1 = Pt
        ElseIf (pos03 And pos04) Then
            pt2 = Pt
        End If

        ' The right edge x = XMax repeats the step on the end points as moved by the left edge, so
        ' the edge order left, right, bottom, top affects the result.
        mbrline1pt1 = New PointDouble(mbr.XMax, mbr.YMin)
        mbrline1pt2 = New PointDouble(mbr.XMax, mbr.YMax)
        Pt = GetPt(pt1, pt2, mbrline1pt1, mbrline1pt2)
        pos01 = GetAreaBitValue(pt1, mbr)
        pos02 = GetAreaBitValue(Pt, mbr)
        pos03 = GetAreaBitValue(pt2, mbr)
        pos04 = GetAreaBitValue(Pt, mbr)
        If (pos01 And pos02) AndAlso (pos03 And pos04) Then
            Return False
        ElseIf (pos01 And pos02) Then
            pt1 = Pt
        ElseIf (pos03 And pos04) Then
            pt2 = Pt
        End If
        ' Bottom edge y = YMin; if mbr is narrower than 1.0, GetPt's vertical test fires first and
        ' treats this edge as a vertical line at XMin.
        mbrline1pt1 = New PointDouble(mbr.XMin, mbr.YMin)
        mbrline1pt2 = New PointDouble(mbr.XMax, mbr.YMin)
        Pt = GetPt(pt1, pt2, mbrline1pt1, mbrline1pt2)
        pos01 = GetAreaBitValue(pt1, mbr)
        pos02 = GetAreaBitValue(Pt, mbr)
        pos03 = GetAreaBitValue(pt2, mbr)
        pos04 = GetAreaBitValue(Pt, mbr)
        If (pos01 And pos02) AndAlso (pos03 And pos04) Then
            Return False
        ElseIf (pos01 And pos02) Then
            pt1 = Pt
        ElseIf (pos03 And pos04) Then
            pt2 = Pt
        End If
        ' The top edge y = YMax only checks for rejection and moves no end point; a line that
        ' survives all four edges returns True.
        mbrline1pt1 = New PointDouble(mbr.XMin, mbr.YMax)
        mbrline1pt2 = New PointDouble(mbr.XMax, mbr.YMax)
        Pt = GetPt(pt1, pt2, mbrline1pt1, mbrline1pt2)
        pos01 = GetAreaBitValue(pt1, mbr)
        pos02 = GetAreaBitValue(Pt, mbr)
        pos03 = GetAreaBitValue(pt2, mbr)
        pos04 = GetAreaBitValue(Pt, mbr)
        If (pos01 And pos02) AndAlso (pos03 And pos04) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' 判断弧线是否在mbr之中
    ''' </summary>
    ''' <param name="Obj"></param>
    ''' <param name="mbr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> Public Shared Function IsArcOverMbr(ByVal Obj As ArcBlock, ByVal mbr As MBRDoubleVar) As Boolean
        ' The arc is tested through its bounding box from GetMbrByAreaObj, so it counts as over
        ' mbr whenever the two boxes overlap, even if the curve itself stays outside mbr.
        Dim oMbr As MBRDoubleVar = GetMbrByAreaObj(Obj)
        Return IsMbrOver(oMbr, mbr)
    End Function
    ''' <summary>
    ''' 判断两个Mbr是否相交
    ''' </summary>
    ''' <param name="mbr1"></param>
    ''' <param name="mbr2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> Public Shared Function IsMbrOver(ByVal mbr1 As MBRDoubleVar, ByVal mbr2 As MBRDoubleVar) As Boolean
        ' The boxes are disjoint only if one lies more than 1.0 beyond the other on x or y, so
        ' touching boxes count as overlapping. Example: mbr1.XMin 10.5 against mbr2.XMax 10 still
        ' overlaps on x, while 11.5 does not.
        If mbr1.XMin > mbr2.XMax + 1.0# Then
            Return False
        ElseIf mbr1.XMax < mbr2.XMin - 1.0# Then
            Return False
        ElseIf mbr1.YMin > mbr2.YMax + 1.0# Then
            Return False
        ElseIf mbr1.YMax < mbr2.YMin - 1.0# Then
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' 判断两个Mbr是否相交
    ''' </summary>
    ''' <param name="mbr1"></param>
    ''' <param name="mbr2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> Public Shared Function IsMbrOver(ByVal mbr1 As MBRVar, ByVal mbr2 As MBRVar) As Boolean
        ' Same test for MBRVar boxes with a tolerance of 1, so boxes up to 1 apart on either axis
        ' count as overlapping.
        If mbr1.XMin > mbr2.XMax + 1 Then
            Return False
        ElseIf mbr1.XMax < mbr2.XMin - 1 Then
            Return False
        ElseIf mbr1.YMin > mbr2.YMax + 1 Then
            Return False
        ElseIf mbr1.YMax < mbr2.YMin - 1 Then
            Return False
        End If

        Return True
    End Function


End Class
