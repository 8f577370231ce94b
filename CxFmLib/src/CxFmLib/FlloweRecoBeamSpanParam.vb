' Splits a drawing's bounding rectangle into a grid of cells about 5000 units wide for spatial
' lookup of beam spans. Each accepted span is stored in a collection and also leaves one
' connecting line in BoxCxLineArry, which IsTrueBeamSpan later searches. The constructor must run
' before Add, because Add writes to BoxCxLineArry. InitMaxBouding drops grid cells that ended up
' empty.
Imports MxDrawXLib
Imports RaldaZa.MxBase.MxMath
Imports BelneVia.Geometry
Imports BelneVia.Box


Namespace CxFmLib
Public Class FlloweRecoBeamSpanParam
    ''' <summary>
    ''' 梁的跨识别规则
    ''' </summary>
    Public Property BeamRecoParam As BeamRecoRuleParam
    Public Sub New(ByVal minPt As MxDrawPoint, ByVal maxPt As MxDrawPoint)
        Dim ptList As New MxDrawPoints
        ptList.Add2(minPt)
        ptList.Add2(maxPt)
        Dim deltX As Double = ptList.Item(1).x - ptList.Item(0).x
        Dim deltY As Double = ptList.Item(1).y - ptList.Item(0).y
        ' CInt rounds to the nearest whole number, so 12000 / 5000 = 2.4 gives 2 cells, each 6000
        ' wide; a width under 2500 gives 0, and the cell then spans the whole width.
        Dim xNum As Long = CInt(deltX / 5000)
        Dim yNum As Long = CInt(deltY / 5000)
        Dim deltX_2 As Double = deltX
        Dim deltY_2 As Double = deltY
        If xNum <> 0 Then
            deltX_2 = deltX / xNum
        End If
        If yNum <> 0 Then
            deltY_2 = deltY / yNum
        End If
        ' Both bounds are inclusive, so there are (xNum+1)*(yNum+1) cells and the last row and
        ' column lie past maxPt. For example, with xNum = 2 the column starts are 0, 6000 and
        ' 12000 from minPt.
        For i As Long = 0 To xNum
            For j As Long = 0 To yNum
                Dim firstPt As New MxDrawPoint
                Dim secondPt As New MxDrawPoint
                firstPt.x = ptList.Item(0).x + deltX_2 * i
                firstPt.y = ptList.Item(0).y + deltY_2 * j
                secondPt.x = firstPt.x + deltX_2
                secondPt.y = firstPt.y + deltY_2
                BoxBeamSpans.Add(New BoxBeamSpan(firstPt, secondPt))
            Next
        Next
        BoxCxLineArry = New BelneVia.Box.BoxObjectArry(minPt, maxPt)
    End Sub

    Private Property mBeamSpanCol As New Collection
    Public Property BoxBeamSpans As New List(Of BoxBeamSpan)
    Public Property LayerColor As New BelneVia.CalLayerColor
    Public Property RecoComponentType As String
    Public Property BoxCxLineArry As BelneVia.Box.BoxObjectArry
    Public Sub AddBeamSpanInBox(ByVal pBeamSpan As BeamSpan)
        ' The span goes only into the first cell whose box intersects it. If no cell intersects,
        ' it is not stored at all.
        For Each beamSpanBox In BoxBeamSpans
            If beamSpanBox.InsertctBox(pBeamSpan.CxBox) = False Then
                Continue For
            Else
                beamSpanBox.Add(pBeamSpan)
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Counts the spans taken by Add, not the grid cells.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Count = mBeamSpanCol.Count
        End Get
    End Property
    Public Sub Add(ByVal arg As BeamSpan)
        ' Spans shorter than 5 are ignored completely and are not counted.
        If arg.GetLength() < 5 Then Exit Sub
        LayerColor.AddLayerColor(arg.LayerColor)
        mBeamSpanCol.Add(arg)
        ' Links the start of List1's first line to the closest point on List2's first line. Both
        ' lists must be non-empty.
        Dim pt1 As MxDrawPoint = arg.List1.Item(0).StartPt
        Dim pt2 As MxDrawPoint = arg.List2.Item(0).GetClosePt(pt1)
        BoxCxLineArry.Add(CxLine.CreateSC(pt1, pt2))
    End Sub

    ''' <summary>
    ''' The VB Collection is 1-based, so Remove and Item expect indexes starting at 1.
    ''' </summary>
    Public Sub Remove(ByVal index As Integer)
        mBeamSpanCol.Remove(index)
    End Sub

    Public Function Item(ByVal index As Integer) As BeamSpan
        Item = mBeamSpanCol.Item(index)
    End Function

    Public Property GroupGriderParagraphManager As GroupGriderParagraphManager


    Public Function IsTrueBeamSpan(ByVal pBox As BelneVia.Box.CxBox, ByVal pt1 As MxDrawPoint, ByVal pt2 As MxDrawPoint, Optional ByVal presion As Double = 200) As Boolean
        ' Both ends are recomputed with an extension of -5; the second call uses the pt1 already
        ' changed here.
        pt1 = GeometryMath.GetExtendPoint(pt2, pt1, -5)
        pt2 = GeometryMath.GetExtendPoint(pt1, pt2, -5)
        Dim angle As Double = GeometryMath.GetLineAngle(pt1, pt2)
        For i As Integer = 0 To BoxCxLineArry.Count - 1
            If BoxCxLineArry.GetBox(i).Count = 0 Then
                Continue For
            End If
            Dim box = BoxCxLineArry.GetBox(i)
            ' Only grid boxes that overlap pBox, within a tolerance of 1, are searched.
            If GeometryMath.IsTwoRectangleIntersect2(box.CxBox.mMinPt, box.CxBox.mMaxPt, pBox.mMinPt, pBox.mMaxPt, 1) Then
                For k As Integer = 0 To box.Count - 1
                    Dim dxline As CxLine = box.Item(k)
                    If GeometryMath.IsSameOrInverseAngle(angle, dxline.Angle, 1) Then
                        Dim resultPt1 As MxDrawPoint = dxline.GetClosePt(pt1)
                        Dim resultPt2 As MxDrawPoint = dxline.GetClosePt(pt2)
                        If GeometryMath.IsSegmentCoverSegment(resultPt1, resultPt2, dxline.StartPt, dxline.EndPt) Then
                            ' The longest distance among the four points, minus the stored line's
                            ' length, is how far the projected candidate reaches past that line.
                            ' For example, a stored line of 3000 with a spread of 3150 leaves 150,
                            ' which is within the default 200, so the result is True.
                            Dim ptList As MxDrawPoints = GeometryMath.GetMaxLenTwoPoint(New MxDrawPoint() {resultPt1, resultPt2, dxline.StartPt, dxline.EndPt})
                            Dim leninbeamSpan As Double = ptList.Item(0).DistanceTo(ptList.Item(1)) - dxline.Distance
                            If leninbeamSpan > presion Then
                                Continue For
                            Else
                                Return True
                            End If
                        End If
                    End If
                Next
            End If
        Next
        Return False
    End Function

    Public Sub InitMaxBouding()
        Dim i As Integer = 0
        ' The index moves on only when a cell is kept, because RemoveAt shifts the following cells
        ' down by one.
        While i < BoxBeamSpans.Count
            If BoxBeamSpans(i).Count = 0 Then
                BoxBeamSpans.RemoveAt(i)
            Else
                BoxBeamSpans(i).InitMaxBouding()
                i = i + 1
            End If
        End While
    End Sub
End Class

End Namespace
