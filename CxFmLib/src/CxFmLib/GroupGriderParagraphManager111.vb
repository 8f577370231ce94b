' Collects beam segments (GriderParagraph) into groups of parallel, overlapping segments, and
' resolves overlaps inside each group so that redundant segments are dropped. A BeamSpan or a
' ready segment enters through AddBeamSpan or AddGriderParagraph. The public overload picks the
' first group whose reference line is parallel to the segment and overlaps it by projection. The
' private overload then weighs the newcomer against each member, using containment, collinearity,
' shared supports and the layer weight from CalLayerColor to decide which segment survives. When
' one segment replaces another, the winner takes the loser's BeamDim if it has none of its own,
' and the surviving members can then be listed, classified by beam type or removed by id.
Imports BelneVia
Imports BelneVia.Geometry
Imports BelneVia.Sort
Imports MxDrawXLib
Imports RaldaZa.MxBase.MxMath

Namespace CxFmLib
Public Class GroupGriderParagraphManager111
    ''' <summary>
    ''' Supplies the layer weight (GetMLayerPercent) that settles conflicts between crossing
    ''' segments which are neither contained nor collinear.
    ''' </summary>
    Dim LayerColor As CalLayerColor

    Private minPt, maxPt As MxDrawPoint

    ''' <param name="pLayerColor">图层和颜色</param>
    ''' <param name="minPt">左上点</param>
    ''' <param name="maxPt">右下点</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal pLayerColor As CalLayerColor, ByVal minPt As MxDrawPoint, ByVal maxPt As MxDrawPoint)
        LayerColor = pLayerColor
        Me.minPt = minPt
        Me.maxPt = maxPt
    End Sub

    ''' <summary>
    ''' Each entry is a group of parallel, overlapping segments; groups are created only in
    ''' AddGriderParagraph and dropped only when RemoveGriderParagraphById empties them.
    ''' </summary>
    Private mList As New List(Of GroupGriderParagraph)
    Private mMaxId As Integer
    ''' <summary>
    ''' 向mList中添加一条CxPenGriderParagraph链表
    ''' </summary>
    ''' <param name="bs">连梁</param>
    ''' <remarks></remarks>
    Public Sub AddBeamSpan(bs As BeamSpan)
        Dim line As MxDrawLine = bs.ToLine
        ' Width is the span's real width passed through CInt, so it is rounded to a whole number;
        ' height and width below are rounded the same way.
        Dim gp As New GriderParagraph(line.StartPoint, line.EndPoint, CInt(bs.GetRealWidth), 0)
        gp.BeamDim = bs.BeamDim
        gp.StartSupport = bs.StartSupport
        gp.EndSupport = bs.EndSupport
        gp.SituHeight = CInt(bs.Height)
        gp.SituWidth = CInt(bs.Width)
        gp.Layer = bs.LayerColor.GetLayer
        AddGriderParagraph(gp)
    End Sub

    ''' <summary>
    ''' 向mList中添加一条CxPenGriderParagraph链表
    ''' </summary>
    ''' <param name="gp">预添加的CxPenGriderParagraph</param>
    ''' <remarks></remarks>
    Public Sub AddGriderParagraph(ByVal gp As GriderParagraph)
        ' The group's VerticalLine serves as its reference line, and the first group that is
        ' parallel within tolerance 1 and overlaps the segment receives it; if none matches, the
        ' segment starts a new group of its own.
        Dim gpLine As CxLine = gp.VerticalLine

        For Each p In mList
            Dim pline As CxLine = p.VerticalLine
            If Not GeometryMath.IsSameOrInverseAngle(gpLine.Angle, pline.Angle, 1) Then
                Continue For
            End If

            ' The three projection tests cover partial overlap from either end, and the third also
            ' catches a new segment that fully spans the group line.
            If GeometryMath.IsPointProjectOnSegment(gpLine.StartPt, pline.StartPt, pline.EndPt) OrElse
                GeometryMath.IsPointProjectOnSegment(gpLine.EndPt, pline.StartPt, pline.EndPt) OrElse
                GeometryMath.IsPointProjectOnSegment(pline.StartPt, gpLine.StartPt, gpLine.EndPt) Then
                AddGriderParagraph(p, gp)
                Return
            End If
        Next
        Dim pggp As New GroupGriderParagraph
        pggp.Add(gp)
        mList.Add(pggp)
    End Sub
    ''' <summary>
    ''' Walks the group with a manual index because members may be removed mid-loop; after a
    ''' removal, index i is left unchanged so the next member, which has shifted into slot i, is
    ''' still checked. Each Return discards drawGp, while reaching the end of the loop adds it.
    ''' </summary>
    Private Sub AddGriderParagraph(ByRef pggp As GroupGriderParagraph, ByVal drawGp As GriderParagraph)

        Dim layerPercent As Double = LayerColor.GetMLayerPercent(drawGp.Layer)

        Dim polyline As MxDrawPolyline = drawGp.ToPolyline
        ' This scaled copy (factor 4) is used only in the test of whether an existing member
        ' already covers the new segment.
        Dim sclPolyline As MxDrawPolyline = PolylineUtil.ScalePolyline(polyline, 4)

        Dim i As Integer = 0

        While i < pggp.Count
            Dim gp As GriderParagraph = pggp.Item(i)
            Dim polyline2 As MxDrawPolyline = gp.ToPolyline

            ' Only members whose outline intersects the new one are compared; members that do not
            ' intersect it stay untouched.
            If GeometryMath.IsEntityInserct(polyline, polyline2, MCAD_McExtendOption.mcExtendNone, Nothing) Then
                If PolylineUtil.IsContains(polyline2, sclPolyline) Then

                    SetGriderParagraphBeamDim(gp, drawGp)

                    Return
                ElseIf PolylineUtil.IsContains(polyline, polyline2) Then

                    SetGriderParagraphBeamDim(drawGp, gp)

                    pggp.Remove(i)
                    Continue While
                Else

                    ' Collinear segments are resolved by trimming or by shared supports;
                    ' GetSameLineDrawLine may shorten drawGp before it is added.
                    If GeometryMath.IsTwoLineColinear(drawGp.StartPt, drawGp.EndPt, gp.StartPt, gp.EndPt, 1) Then
                        If GetSameLineDrawLine(drawGp, gp) Then
                            SetGriderParagraphBeamDim(gp, drawGp)
                            Return
                        End If
                        i += 1
                        Continue While
                    Else
                        Dim layer As String = drawGp.Layer

                        ' Above a layer weight of 0.3 the decision is geometric; otherwise the
                        ' heavier layer wins and ties keep the existing member.
                        If LayerColor.GetMLayerPercent(layer) > 0.3 Then
                            If GetDeffrendLineDrawLine(drawGp, gp) Then
                                SetGriderParagraphBeamDim(gp, drawGp)
                                Return
                            End If
                            SetGriderParagraphBeamDim(drawGp, gp)
                            pggp.Remove(i)
                            Continue While
                        Else
                            If layerPercent > LayerColor.GetMLayerPercent(gp.Layer) Then

                                SetGriderParagraphBeamDim(drawGp, gp)

                                pggp.Remove(i)
                                Continue While
                            Else
                                SetGriderParagraphBeamDim(gp, drawGp)
                                Return
                            End If
                        End If

                    End If

                End If
            End If

            i += 1
        End While
        pggp.Add(drawGp)
    End Sub
    ''' <summary>
    ''' Copies BeamDim only when the target has none and the source has one, so a BeamDim that is
    ''' already set is never overwritten.
    ''' </summary>
    Private Sub SetGriderParagraphBeamDim(ByRef preGp As GriderParagraph, ByVal gp2 As GriderParagraph)
        If preGp.BeamDim IsNot Nothing Then
            Return
        End If
        If gp2.BeamDim Is Nothing Then
            Return
        End If

        preGp.BeamDim = gp2.BeamDim
    End Sub
    ''' <summary>
    ''' Projects gp2's endpoints onto drawgp's line and returns True only when that projection
    ''' contains drawgp within tolerance 1; the caller then discards drawgp. All other cases return
    ''' False.
    ''' </summary>
    Private Function GetDeffrendLineDrawLine(ByRef drawgp As GriderParagraph, ByVal gp2 As GriderParagraph) As Boolean
        Dim pedalPoint1 As MxDrawPoint = GeometryMath.GetPedalPoint(gp2.StartPt, drawgp.StartPt, drawgp.EndPt)
        Dim pedalPoint2 As MxDrawPoint = GeometryMath.GetPedalPoint(gp2.EndPt, drawgp.StartPt, drawgp.EndPt)

        If FMMath.IsContainLine(pedalPoint1, pedalPoint2, drawgp.StartPt, drawgp.EndPt, 1) Then

            Return True
        End If
        If FMMath.IsContainLine(drawgp.StartPt, drawgp.EndPt, pedalPoint1, pedalPoint2, 1) Then
            Return False
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns True when drawGp is redundant next to the collinear gp2. When the two only partly
    ''' overlap, drawGp is clipped at gp2's nearer endpoint, and True is returned only if fewer than
    ''' 10 units remain. For example, a remainder of 6 units is discarded, while one of 40 units is
    ''' kept in its trimmed form.
    ''' </summary>
    Private Function GetSameLineDrawLine(ByRef drawGp As GriderParagraph, ByRef gp2 As GriderParagraph) As Boolean
        Dim pedalPoint1 As MxDrawPoint = gp2.StartPt
        Dim pedalPoint2 As MxDrawPoint = gp2.EndPt
        If FMMath.IsContainLine(pedalPoint1, pedalPoint2, drawGp.StartPt, drawGp.EndPt, 1) Then

            Return True
        End If
        If FMMath.IsContainLine(drawGp.StartPt, drawGp.EndPt, pedalPoint1, pedalPoint2, 1) Then
            Return False
        End If

        ' Without any cover between the two segments, they count as duplicates only if they share
        ' a support.
        If Not GeometryMath.IsSegmentCoverSegment(pedalPoint1, pedalPoint2, drawGp.StartPt, drawGp.EndPt, False) Then
            Return IsSameSupport(drawGp, gp2)
        End If

        If OrderClass.IsMaxPt(pedalPoint2, drawGp.EndPt, 2) AndAlso
            OrderClass.IsMaxPt(drawGp.EndPt, pedalPoint1, 2) Then
            drawGp.EndPt = pedalPoint1
            If drawGp.StartPt.DistanceTo(drawGp.EndPt) < 10 Then
                Return True
            End If
            Return False
        End If
        If OrderClass.IsMaxPt(drawGp.EndPt, pedalPoint2, 2) AndAlso
            OrderClass.IsMaxPt(pedalPoint2, drawGp.StartPt, 2) Then
            drawGp.StartPt = pedalPoint2
            If drawGp.StartPt.DistanceTo(drawGp.EndPt) < 10 Then
                Return True
            End If
            Return False
        End If

        Return False
    End Function
    ''' <summary>
    ''' Matching start supports are checked first, then matching end supports, each compared by
    ''' GetCrossId. On a match, gp2 is stretched to the two points GetMaxLenTwoPoint picks from all
    ''' four endpoints, and True tells the caller to drop drawGp.
    ''' </summary>
    Private Function IsSameSupport(ByRef drawGp As GriderParagraph, ByRef gp2 As GriderParagraph) As Boolean
        If Not drawGp.StartSupport.IsNothing AndAlso
            Not gp2.StartSupport.IsNothing Then
            If drawGp.StartSupport.GetCrossId = gp2.StartSupport.GetCrossId Then
                Dim pts As MxDrawPoints = GeometryMath.GetMaxLenTwoPoint(drawGp.StartPt, drawGp.EndPt, gp2.StartPt, gp2.EndPt)
                gp2.StartPt = pts.Item(0)
                gp2.EndPt = pts.Item(1)
                OrderClass.PtOrder(drawGp.StartPt, drawGp.EndPt, 2)
                Return True
            End If
        End If

        If Not drawGp.EndSupport.IsNothing AndAlso
            Not gp2.EndSupport.IsNothing Then
            If drawGp.EndSupport.GetCrossId = gp2.EndSupport.GetCrossId Then
                Dim pts As MxDrawPoints = GeometryMath.GetMaxLenTwoPoint(drawGp.StartPt, drawGp.EndPt, gp2.StartPt, gp2.EndPt)
                gp2.StartPt = pts.Item(0)
                gp2.EndPt = pts.Item(1)
                OrderClass.PtOrder(drawGp.StartPt, drawGp.EndPt, 2)
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' 通过id移除一个CxPenGriderParagraph
    ''' </summary>
    ''' <param name="id"></param>
    ''' <remarks></remarks>
    Public Sub RemoveGriderParagraphById(ByVal id As Long)
        ' Only the first group whose mHasId holds the id is touched, and only the first member
        ' with that Id is removed. An emptied group is deleted, and the loop ends right after, so
        ' RemoveAt cannot upset the loop index.
        For i As Integer = 0 To mList.Count - 1

            Dim pggp As GroupGriderParagraph = mList.Item(i)
            If pggp.mHasId.Contains(id) = False Then
                Continue For
            End If
            For j As Integer = 0 To pggp.Count - 1
                If pggp.Item(j).Id = id Then
                    pggp.Remove(j)
                    Exit For
                End If
            Next

            If pggp.Count = 0 Then
                mList.RemoveAt(i)
            End If

            Exit For
        Next
    End Sub
    ''' <summary>
    ''' 通过id集合移除CxPenGriderParagraph集合
    ''' </summary>
    ''' <param name="ids"></param>
    ''' <remarks></remarks>
    Public Sub RemoveGriderParagraphById(ByVal ids As IEnumerable(Of Long))
        For Each iId In ids
            RemoveGriderParagraphById(iId)
        Next
    End Sub
    ''' <summary>
    ''' 获取分类的GriderParagraph
    ''' </summary>
    ''' <param name="listFrmParagraph">窗的集合</param>
    ''' <param name="listOtherParagraph">其他构造物集合</param>
    ''' <remarks></remarks>
    Public Sub GetClassGriderParagraph(ByRef listFrmParagraph As List(Of GriderParagraph),
                                       ByRef listOtherParagraph As List(Of GriderParagraph))
        ' The caller's lists are replaced rather than appended to. Members without a BeamDim go
        ' into neither list, and btFrm beams go to the first list while every other type goes to
        ' the second.
        listFrmParagraph = New List(Of GriderParagraph)
        listOtherParagraph = New List(Of GriderParagraph)
        For Each pggp In mList
            For i = 0 To pggp.Count - 1
                Dim gp As GriderParagraph = pggp.Item(i)
                If gp.BeamDim Is Nothing Then
                    Continue For
                End If
                If gp.BeamDim.BeamType = btFrm Then
                    listFrmParagraph.Add(gp)
                Else
                    listOtherParagraph.Add(gp)
                End If
            Next

        Next
    End Sub
    ''' <summary>
    ''' 通过id获取GroupGriderParagraph
    ''' </summary>
    ''' <param name="id">id</param>
    ''' <returns>id对应的GroupGriderParagraph</returns>
    ''' <remarks></remarks>
    Public Function GetGroupGriderParagraphById(ByVal id As Long) As GroupGriderParagraph

        For Each pggp In mList
            If pggp.mHasId.Contains(id) = False Then
                Continue For
            End If
            Return pggp
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' 获取管理的所有GroupGriderParagraph
    ''' </summary>
    ''' <returns>管理的所有GroupGriderParagraph</returns>
    ''' <remarks></remarks>
    Public Function GetALLGroupGriderParagraph() As List(Of GroupGriderParagraph)
        ' Returns the internal list itself, so adding or removing groups through it changes this
        ' manager's contents.
        Return mList
    End Function
    Public Sub InitMaxBouding()

        For Each pggp In mList
            pggp.InitMaxBouding()
        Next
    End Sub

    ''' <summary>
    ''' 获取管理的所有GroupGriderParagraph组成的梁
    ''' </summary>
    ''' <returns>所有GroupGriderParagraph管理组成的梁</returns>
    ''' <remarks></remarks>
    Public Function GetAllGriderParagraph() As List(Of GriderParagraph)
        ' Flattens all groups into a new list in group order; unlike the group list, this list is
        ' separate from the manager's own storage.
        Dim retList As New List(Of GriderParagraph)
        For Each pggp In mList
            For i = 0 To pggp.Count - 1
                retList.Add(pggp.Item(i))
            Next
        Next
        Return retList
    End Function
End Class
End Namespace
