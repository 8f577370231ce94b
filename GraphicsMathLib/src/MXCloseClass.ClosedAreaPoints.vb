' Collects closed areas from the point data of MXCloseClass and turns point sets into graphics
' objects. GetAllClose visits every stored Data entry not marked on both sides, hands it to
' GetIntCloseBackPs, then copies the resulting BackPs loops of three or more points into the
' caller's array. GetBegEndConiPs cuts a point list down to the loop that closes on its last
' point. GetColsePs trims mirrored ends from a loop and tests a probe point near its second vertex
' against a GraphicsPath to return a Boolean. PsToGraphy converts one loop into a GraphicsBlock.
Imports CadLib

Partial Public Class MXCloseClass

    ' Private BackPs() As Collection

    ' 反出 所有的闭合区域
    Sub GetAllClose(ByVal fno As Integer, ByRef Ps() As Collection)
        ' These early exits return before Ps is reset, so the caller's array is left as it was
        ' when there are fewer than two entries.
        If Me.DataPsCol Is Nothing Then Exit Sub
        If Me.DataPsCol.Count < 2 Then Exit Sub
        Dim d0 As Data
        d0 = New Data()
        ' DataPsCol is keyed by the string of an index from 1 to MaxIndex, so keys that are
        ' missing are simply skipped.
        For i = 1 To Me.MaxIndex
            If Me.DataPsCol.Contains(CStr(i)) Then
                d0 = DataPsCol.Item(CStr(i))
                If d0.Left = True AndAlso d0.Right = True Then
                Else
                    GetIntCloseBackPs(d0)
                End If
            End If
        Next

        ' Ps is cleared here and stays Nothing if BackPs is Nothing or no loop has three points.
        Ps = Nothing

        If Me.BackPs Is Nothing = False Then
            Dim tmpc As Integer = Me.BackPs.Length - 1

            For i = 0 To tmpc
                '反出来的闭合面积点数 小于3的不要了 肯定有问题
                If Me.BackPs(i).Count < 3 Then GoTo hg000

                ' Ps grows by one slot per accepted loop, so its indices stay dense even when
                ' loops are skipped.
                If Ps Is Nothing Then
                    ReDim Ps(0)
                    Ps(0) = New Collection()
                Else
                    ReDim Preserve Ps(Ps.Length)
                    Ps(Ps.Length - 1) = New Collection()
                End If


                Dim counti As Integer = Me.BackPs(i).Count
                ' Collection items are 1-based, so the copy runs from 1 to Count.
                For j = 1 To counti
                    Ps(Ps.Length - 1).Add(Me.BackPs(i).Item(j))
                Next
hg000:
            Next
        End If


    End Sub


    Private Function GetBegEndConiPs(ByVal closeList As ArrayList) As ArrayList
        If closeList Is Nothing Then Return New ArrayList()
        If closeList.Count = 0 Then Return New ArrayList()

            ' The loop is closed by the first earlier point equal to the last point. For A,B,C,D,B
            ' the match is at index 1 and the result is B,C,D,B.
            Dim endDb As PointDouble = CType(closeList(closeList.Count - 1), UserPoint).Pt
            For i = 0 To closeList.Count - 2
                Dim menPt As PointDouble = CType(closeList(i), UserPoint).Pt
                If ComponentMath.IsSamePoint(endDb, menPt) Then
                    Dim closedLoop As New ArrayList
                    ' When the match is the first point the whole list is already the loop and is
                    ' returned as the same object.
                    If i = 0 Then Return closeList
                    closedLoop.Add(CType(closeList(closeList.Count - 1), UserPoint))
                    For ii = i + 1 To closeList.Count - 1
                        closedLoop.Add(closeList(ii))

                    Next
                    Return closedLoop
                End If

            Next
        ' No earlier point matches the last one, or the list has one point, so there is no loop.
        Return New ArrayList()
    End Function


    ''' <summary>
    ''' 获取闭合面积点集
    ''' </summary>
    ''' <param name="IsS">是否顺时针选择</param>
    Private Function GetColsePs(ByVal closePs As ArrayList, ByRef reClosePs As ArrayList, ByVal IsIntClose As Boolean, ByVal IsS As Boolean) As Boolean
        Dim ii As Integer = 0
        Dim tmpC As New ArrayList
        For ii = 0 To closePs.Count - 1
            ' The ends are compared in mirrored pairs. With seven points and the first mismatch at
            ' index 2, indices 1 to 5 are kept.
            If ComponentMath.IsSamePoint(CType(closePs(ii), UserPoint).Pt, CType(closePs(closePs.Count - ii - 1), UserPoint).Pt) = False Then
                If ii = 1 Then
                    ' Here reClosePs refers to the same list as closePs, not a copy.
                    reClosePs = closePs
                Else
                    reClosePs = New ArrayList()
                    reClosePs.Clear()
                    For jj = ii - 1 To closePs.Count - ii
                        reClosePs.Add(closePs(jj))
                    Next
                End If
                Exit For
            End If
        Next
        If reClosePs.Count = 0 Then Return False
        Dim pts(reClosePs.Count - 1) As System.Drawing.PointF
        For i = 0 To reClosePs.Count - 1
            Dim pp As UserPoint = CType(reClosePs(i), UserPoint)
            pts(i) = New System.Drawing.PointF(pp.Pt.X, pp.Pt.Y)
        Next

        Dim RePath As System.Drawing.Drawing2D.GraphicsPath
        RePath = Nothing

        RePath = New System.Drawing.Drawing2D.GraphicsPath()
        Try


        ' AddLines builds an open path, but IsVisible tests it as a filled, implicitly closed
        ' area.
        RePath.AddLines(pts)

        If RePath Is Nothing Then Return False
        Dim pt1, pt2, pt3 As PointDouble
        pt1 = New PointDouble()
        pt2 = New PointDouble()
        pt3 = New PointDouble()

        ' At least three points are read, so reClosePs must hold three or more.
        pt1 = CType(reClosePs(0), UserPoint).Pt
        pt2 = CType(reClosePs(1), UserPoint).Pt
        pt3 = CType(reClosePs(2), UserPoint).Pt

        ' isT records whether the angle at pt2 between pt1 and pt3 is under 180, measured in the
        ' order chosen by IsS.
        Dim isT As Boolean = False
        Dim ang As Double = 0
        If IsS Then
            ang = ComponentMath.GetTowLinesAngle(pt3, pt1, pt2)
            If ang < 180 Then
                isT = True
            Else
                isT = False
            End If
        Else
            ang = ComponentMath.GetTowLinesAngle(pt1, pt3, pt2)
            If ang < 180 Then
                isT = True
            Else
                isT = False
            End If
        End If

        Dim CenterAng As Double = 0
        Dim CenterPt As PointDouble = New PointDouble()
        If IsS Then
            If isT Then
                Dim ang1 As Double = ComponentMath.GetLineAngle(pt1, pt2)
                CenterAng = ComponentMath.GetTowLinesAngle(pt1, pt3, pt2)
                ang1 = ang1 + CenterAng / 2
                ' The probe lies 5 units from pt2, offset from one edge by half the corner angle.
                CenterPt = ComponentMath.GetExtendPt(pt2, ang1, 5)
            Else
                Dim ang1 As Double = ComponentMath.GetLineAngle(pt3, pt2)
                CenterAng = ComponentMath.GetTowLinesAngle(pt3, pt1, pt2)
                ang1 = ang1 + CenterAng / 2
                CenterPt = ComponentMath.GetExtendPt(pt2, ang1, 5)
            End If
        Else
            If isT Then

                Dim ang1 As Double = ComponentMath.GetLineAngle(pt3, pt2)
                CenterAng = ComponentMath.GetTowLinesAngle(pt3, pt1, pt2)
                ang1 = ang1 + CenterAng / 2
                CenterPt = ComponentMath.GetExtendPt(pt2, ang1, 5)
            Else


                Dim ang1 As Double = ComponentMath.GetLineAngle(pt1, pt2)
                CenterAng = ComponentMath.GetTowLinesAngle(pt1, pt3, pt2)
                ang1 = ang1 + CenterAng / 2
                CenterPt = ComponentMath.GetExtendPt(pt2, ang1, 5)

            End If
        End If


        ' The result is True when (isT equals probe-inside) differs from IsIntClose. For example,
        ' isT True and probe inside gives Not IsIntClose.
        If isT Then

            If RePath.IsVisible(CSng(CenterPt.X), CSng(CenterPt.Y)) Then
                If IsIntClose Then
                    Return False
                Else
                    Return True
                End If
            Else
                If IsIntClose Then
                    Return True
                Else
                    Return False
                End If
            End If
        Else

            If RePath.IsVisible(CSng(CenterPt.X), CSng(CenterPt.Y)) Then
                If IsIntClose Then
                    Return True
                Else
                    Return False
                End If
            Else
                If IsIntClose Then
                    Return False
                Else
                    Return True
                End If
            End If
        End If
        Finally
            ' Finally runs after each Return in the Try, so the path is always disposed.
            RePath.Dispose()
        End Try

    End Function


    Public Sub PsToGraphy(ByVal Ps As Collection, ByRef obj As GraphicsBlock)

        ' The 1-based Collection is copied into a 0-based array in the same order.
        Dim pList(Ps.Count - 1) As PointDouble
        For i As Integer = 1 To Ps.Count
            pList(i - 1) = CType(Ps(i), UserPoint).Pt
        Next
        obj = LayerObjectClass.ConstructGraphy(pList)
    End Sub


End Class
