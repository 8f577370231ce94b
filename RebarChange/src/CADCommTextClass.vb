' Treats a text object as a rotated rectangle and answers geometric questions about it. The
' rectangle is built from the insertion point, Angle in degrees, and a width and height taken from
' MBR or DblMbr. Most methods rebuild it as a closed five-point array (insertion point, far
' baseline end, far top corner, near top corner, then the insertion point again) and pass it to
' ComponentMath for distance, crossing or bounding-box work. Other members remove duplicate
' labels, move a label's insertion point, build its outline as polylines, pick reference points on
' it and reorder text lists. CADCommTextClass members are all shared and keep no state between
' calls.
Imports CadLib
Imports GraphicsMathLib


''' <summary>
''' Equality comparer that matches points through ComponentMath.IsSamePoint rather than by exact
''' coordinates.
''' </summary>
Public Class PointComparer
    Implements IEqualityComparer(Of PointDouble)

    Public Overloads Function Equals(x As PointDouble, y As PointDouble) As Boolean Implements IEqualityComparer(Of PointDouble).Equals
        Return ComponentMath.IsSamePoint(x, y)
    End Function

    Public Overloads Function GetHashCode(obj As PointDouble) As Integer Implements IEqualityComparer(Of PointDouble).GetHashCode
        ' Every point hashes to 0, so a HashSet or Dictionary using this comparer keeps all points
        ' in one bucket and decides matches through Equals alone. A coordinate-based hash could
        ' separate points that IsSamePoint accepts, if it allows any tolerance.
        Return 0
    End Function
End Class

Public Class CADCommTextClass
    ''' <summary>
    ''' Returns the smallest GetLineToPsMinlen distance from any edge of text1's rectangle to the
    ''' point array of text2's rectangle.
    ''' </summary>
    Public Shared Function GetTextToTextMinLen(text1 As TextObjectBlock, text2 As TextObjectBlock) As Double
        Dim ptArr1(), ptArr2() As PointDouble
        ptArr1 = CADCommTextClass.GetTextToPs(text1)
        ptArr2 = CADCommTextClass.GetTextToPs(text2)
        Dim minLen As Double
        ' The edge from corner 0 to 1 seeds minLen. The loop then covers edges 1-2, 2-3 and 3-4,
        ' where point 4 repeats point 0 to close the box.
        minLen = ComponentMath.GetLineToPsMinlen(ptArr1(0), ptArr1(1), ptArr2)
        For i = 1 To ptArr1.Length - 2
            Dim dist As Double
            dist = ComponentMath.GetLineToPsMinlen(ptArr1(i), ptArr1(i + 1), ptArr2)
            If minLen > dist Then minLen = dist
        Next
        Return minLen
    End Function
    Public Shared Function GetTextToPs(text As TextObjectBlock) As PointDouble()
        Dim lPt As New PointDouble(text.X, text.Y)
        Dim ptDy As Double = 0
        Dim ptDx As Double = 0
        Dim det As Double
        ' Height is MBR.YMax when nonzero, else the DblMbr height when it exceeds 10, else 200.
        ' Width follows the same rule on X. For example, MBR.YMax = 0 with DblMbr Y from 100 to
        ' 103.5 gives det 3.5, so the height becomes 200.
        If text.MBR.YMax <> 0 Then
            ptDy = text.MBR.YMax
        Else
            det = Math.Abs(text.DblMbr.YMax - text.DblMbr.YMin)
            If det > 10 Then
                ptDy = det
            Else
                ptDy = 200
            End If
        End If
        If text.MBR.XMax <> 0 Then
            ptDx = text.MBR.XMax
        Else
            det = Math.Abs(text.DblMbr.XMax - text.DblMbr.XMin)
            If det > 10 Then
                ptDx = det
            Else
                ptDx = 200
            End If
        End If
        ' Width runs along Angle and height along Angle + 90. The fifth point repeats the first so
        ' the array forms a closed outline of four edges.
        Dim ptArr(4) As PointDouble
        ptArr(0) = lPt
        ptArr(1) = ComponentMath.GetExtendPt(ptArr(0), text.Angle, ptDx)
        ptArr(2) = ComponentMath.GetExtendPt(ptArr(1), text.Angle + 90, ptDy)
        ptArr(3) = ComponentMath.GetExtendPt(ptArr(0), text.Angle + 90, ptDy)
        ptArr(4) = ptArr(0)
        Return ptArr
    End Function
    ''' <summary>
    ''' Builds the same rectangle as GetTextToPs, with the same size fallback, and returns its
    ''' GetLineToPsMinlen distance from the segment linept1-linept2.
    ''' </summary>
    Public Shared Function GetPtToTextMinlen(text As TextObjectBlock, linept1 As PointDouble, linept2 As PointDouble) As Double

        Dim ptDy As Double = 0
        Dim ptDx As Double = 0

        Dim det As Double
        If text.MBR.YMax <> 0 Then
            ptDy = text.MBR.YMax
        Else
            det = Math.Abs(text.DblMbr.YMax - text.DblMbr.YMin)
            If det > 10 Then
                ptDy = det
            Else
                ptDy = 200
            End If
        End If
        If text.MBR.XMax <> 0 Then
            ptDx = text.MBR.XMax
        Else
            det = Math.Abs(text.DblMbr.XMax - text.DblMbr.XMin)
            If det > 10 Then
                ptDx = det
            Else
                ptDx = 200
            End If
        End If


        Dim ptArr(4) As PointDouble
        Dim lPt As New PointDouble

        lPt.X = text.X
        lPt.Y = text.Y
        ptArr(0) = lPt

        ptArr(1) = ComponentMath.GetExtendPt(ptArr(0), text.Angle, ptDx)
        ptArr(2) = ComponentMath.GetExtendPt(ptArr(1), text.Angle + 90, ptDy)
        ptArr(3) = ComponentMath.GetExtendPt(ptArr(0), text.Angle + 90, ptDy)
        ptArr(4) = ptArr(0)
        Return ComponentMath.GetLineToPsMinlen(linept1, linept2, ptArr)
    End Function
    ''' <summary>
    ''' Removes each text whose string matches an earlier entry at nearly the same insertion point,
    ''' so the first occurrence survives.
    ''' </summary>
    Public Shared Sub DeleteTextBySamePoint(TextList As List(Of TextObjectBlock))

        ' Walking backward means RemoveAt(i) shifts only entries after i, which were already
        ' visited. Because j stays below i, its indices remain valid.
        For i = TextList.Count - 1 To 0 Step -1
            Dim text1 = TextList(i)
            For j = i - 1 To 0 Step -1
                Dim text2 = TextList(j)
                ' Both axes must differ by less than 2. Texts at (0,0) and (1.9,0) match, but
                ' (0,0) and (2,0) do not.
                If text1.TextStr = text2.TextStr AndAlso Math.Abs(text1.X - text2.X) < 2 AndAlso Math.Abs(text1.Y - text2.Y) < 2 Then
                    TextList.RemoveAt(i)
                    Exit For
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Same rule on a VB Collection, whose indices start at 1.
    ''' </summary>
    Public Shared Sub DeleteTextBySamePoint(ByRef TextList As Collection)

        For i = TextList.Count To 1 Step -1
            Dim text1 As TextObjectBlock = TextList.Item(i)
            For j = i - 1 To 1 Step -1
                Dim text2 As TextObjectBlock = TextList.Item(j)
                If text1.TextStr = text2.TextStr AndAlso Math.Abs(text1.X - text2.X) < 2 AndAlso Math.Abs(text1.Y - text2.Y) < 2 Then
                    TextList.Remove(i)
                    Exit For
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Builds the text's rectangle, turns it into a graphic and moves the insertion point to what
    ''' GetOriginPtByMbr derives from that graphic's DblMbr.
    ''' </summary>
    Public Shared Sub ChangeTextPtToCenter(ByRef comtext As TextObjectBlock)
        Dim ptDy As Double = 0
        Dim ptDx As Double = 0

        Dim det As Double
        If comtext.MBR.YMax <> 0 Then
            ptDy = comtext.MBR.YMax
        Else
            det = Math.Abs(comtext.DblMbr.YMax - comtext.DblMbr.YMin)
            If det > 10 Then
                ptDy = det
            Else
                ptDy = 200
            End If
        End If
        If comtext.MBR.XMax <> 0 Then
            ptDx = comtext.MBR.XMax
        Else
            det = Math.Abs(comtext.DblMbr.XMax - comtext.DblMbr.XMin)
            If det > 10 Then
                ptDx = det
            Else
                ptDx = 200
            End If
        End If
        Dim ptArr(4) As PointDouble
        ptArr(0) = New PointDouble(comtext.X, comtext.Y)
        ptArr(1) = ComponentMath.GetExtendPt(ptArr(0), comtext.Angle, ptDx)
        ptArr(2) = ComponentMath.GetExtendPt(ptArr(1), comtext.Angle + 90, ptDy)
        ptArr(3) = ComponentMath.GetExtendPt(ptArr(0), comtext.Angle + 90, ptDy)
        ptArr(4) = ptArr(0)

        Dim lObj = LayerObjectClass.ConstructGraphy(ptArr)
        ' When ConstructGraphy returns Nothing, the text keeps its old position.
        If lObj Is Nothing Then Exit Sub
        Dim NewPt = ComponentMath.GetOriginPtByMbr(lObj.DblMbr)
        comtext.X = NewPt.X
        comtext.Y = NewPt.Y
    End Sub

    ''' <summary>
    ''' Returns the text's rectangle as one graphic made of four two-point polylines, using the same
    ''' size fallback as GetTextToPs.
    ''' </summary>
    Public Shared Function GetGraphyByText(text As TextObjectBlock) As GraphicsBlock
        Dim Angle = text.Angle
        Dim lObj(3) As PolyLineBlock
        Dim lPt As New PointDouble(text.X, text.Y)
        Dim ExAngle As Double
        ExAngle = Angle + 90
        ' Subtracting 360 keeps the direction under 360 for Angle below 360. For example, Angle
        ' 300 gives 390, which is stored as 30.
        If ExAngle >= 360 Then ExAngle = ExAngle - 360

        Dim ptDy As Double = 0
        Dim ptDx As Double = 0
        Dim det As Double
        If text.MBR.YMax <> 0 Then
            ptDy = text.MBR.YMax
        Else
            det = Math.Abs(text.DblMbr.YMax - text.DblMbr.YMin)
            If det > 10 Then
                ptDy = det
            Else
                ptDy = 200
            End If
        End If
        If text.MBR.XMax <> 0 Then
            ptDx = text.MBR.XMax
        Else
            det = Math.Abs(text.DblMbr.XMax - text.DblMbr.XMin)
            If det > 10 Then
                ptDx = det
            Else
                ptDx = 200
            End If
        End If


        ' Edges go up the near side by the height, along the top by the width, down the far side,
        ' then back along the baseline.
        Dim ExPt1 As PointDouble = ComponentMath.GetExtendPt(lPt, ExAngle, ptDy)
        lObj(0) = LayerObjectClass.ConstructGraphy(lPt, ExPt1)

        Dim ExPt2 As PointDouble = ComponentMath.GetExtendPt(ExPt1, Angle, ptDx)
        lObj(1) = LayerObjectClass.ConstructGraphy(ExPt1, ExPt2)
        ' Angle + 270 points opposite to Angle + 90, so this edge drops from the top corner by the
        ' height to the far baseline end.
        ExAngle = Angle + 270
        If ExAngle >= 360 Then ExAngle -= 360
        Dim ExPt3 As PointDouble = ComponentMath.GetExtendPt(ExPt2, ExAngle, ptDy)

        lObj(2) = LayerObjectClass.ConstructGraphy(ExPt2, ExPt3)
        Dim ExPt4 = ComponentMath.GetExtendPt(ExPt3, 0 - Angle, ptDx)
        lObj(3) = LayerObjectClass.ConstructGraphy(ExPt3, lPt)
        Return LayerObjectClass.ConstructGraphy(lObj)
    End Function

    ''' <summary>
    ''' True when the insertion point or the midpoint lies within dist of the line through lPt1 and
    ''' lPt2, and IsBreakLine accepts the insertion point's foot on that segment.
    ''' </summary>
    Public Shared Function TextPtOnLine(text As TextObjectBlock, dist As Double, lPt1 As PointDouble, lPt2 As PointDouble, Optional ByVal Len As Double = Double.MaxValue) As Boolean
        Dim lPt As New PointDouble(text.X, text.Y)
        Dim midPt = CADCommTextClass.GetTextMidPt(text)

        Dim nPt1 = ComponentMath.NormalLineInterSect(lPt, lPt1, lPt2)
        Dim d1 = ComponentMath.CalcDistance(nPt1, lPt)
        Dim nPt2 = ComponentMath.NormalLineInterSect(midPt, lPt1, lPt2)
        Dim d2 = ComponentMath.CalcDistance(nPt2, midPt)

        ' Only one of the two reference points needs to be within dist.
        If d1 > dist AndAlso d2 > dist Then Return False
        ' The segment test uses only the insertion point's foot nPt1, even when the midpoint was
        ' the closer one.
        If Not ComponentMath.IsBreakLine(lPt1, lPt2, nPt1) Then Return False

        If d1 <= d2 Then
            Len = d1
        Else
            Len = d2
        End If
        Return True
    End Function

    Public Shared Function IsLineBreakPs(textObj As TextObjectBlock, linept1 As PointDouble, linept2 As PointDouble, Optional wucha As Double = 0) As Boolean
        ' Unlike the other methods, the size comes straight from MBR with no DblMbr or 200
        ' fallback, so a zero MBR gives a flat or zero-size rectangle.
        Dim xValue As Double = textObj.MBR.XMax
        Dim yValue As Double = textObj.MBR.YMax
        Dim lvPts(4) As PointDouble

        Dim lPt As New PointDouble(textObj.X, textObj.Y)
        ' A nonzero wucha trims that much from the start of the baseline. With width 500 and wucha
        ' 20, the start moves 20 along Angle and the width becomes 480, so the far end stays put.
        If wucha <> 0 Then
            xValue = xValue - wucha
            lPt = ComponentMath.GetExtendPt(lPt, textObj.Angle, wucha)
        End If


        lvPts(0) = lPt
        lvPts(1) = ComponentMath.GetExtendPt(lvPts(0), textObj.Angle, xValue)
        lvPts(2) = ComponentMath.GetExtendPt(lvPts(1), textObj.Angle + 90, yValue)
        lvPts(3) = ComponentMath.GetExtendPt(lvPts(0), textObj.Angle + 90, yValue)
        lvPts(4) = lvPts(0)

        Return GraphicsMathLib.ComponentMath.IsLineRectBreak(linept1, linept2, lvPts)
    End Function
    ''' <summary>
    ''' Steps half the height along Angle + 90, then half the width along Angle.
    ''' </summary>
    Public Shared Function GetTextMidPt(bzText As TextObjectBlock) As PointDouble
        Dim lvText As TextObjectBlock = bzText
        Dim ptDy As Double = 0
        Dim ptDx As Double = 0

        Dim det As Double
        If bzText.MBR.YMax <> 0 Then
            ptDy = bzText.MBR.YMax
        Else
            det = Math.Abs(bzText.DblMbr.YMax - bzText.DblMbr.YMin)
            If det > 10 Then
                ptDy = det
            Else
                ptDy = 200
            End If
        End If
        If bzText.MBR.XMax <> 0 Then
            ptDx = bzText.MBR.XMax
        Else
            det = Math.Abs(bzText.DblMbr.XMax - bzText.DblMbr.XMin)
            If det > 10 Then
                ptDx = det
            Else
                ptDx = 200
            End If
        End If
        Dim lPt As New PointDouble(lvText.X, lvText.Y)

        Dim pt1 As PointDouble
        Dim angle As Double = lvText.Angle + 90
        If angle >= 360 Then angle = angle - 360
        ' For example, Angle 0, insertion (0,0), width 400 and height 100 give pt1 at (0,50) and
        ' the result at (200,50).
        pt1 = ComponentMath.GetExtendPt(lPt, angle, ptDy / 2)
        angle = lvText.Angle
        If angle >= 360 Then angle = angle - 360
        Dim pt2 = ComponentMath.GetExtendPt(pt1, angle, ptDx / 2)
        Dim retPt As New PointDouble(pt2.X, pt2.Y)
        Return retPt
    End Function
    ''' <summary>
    ''' Returns a fresh copy of the insertion point.
    ''' </summary>
    Public Shared Function GetTextLeftPt(bzText As TextObjectBlock) As PointDouble
        Dim lvText As TextObjectBlock = bzText
        Dim retPt As New PointDouble(lvText.X, lvText.Y)
        Return retPt
    End Function
    ''' <summary>
    ''' Returns the far end of the baseline. Only the width is needed, using the same fallback as
    ''' the other methods.
    ''' </summary>
    Public Shared Function GetTextOtherPt(bzText As TextObjectBlock) As PointDouble
        Dim lvText As TextObjectBlock = bzText
        Dim ptDy As Double = 0
        Dim ptDx As Double = 0

        Dim det As Double
        If bzText.MBR.XMax <> 0 Then
            ptDx = bzText.MBR.XMax
        Else
            det = Math.Abs(bzText.DblMbr.XMax - bzText.DblMbr.XMin)
            If det > 10 Then
                ptDx = det
            Else
                ptDx = 200
            End If
        End If
        Dim lPt As New PointDouble(lvText.X, lvText.Y)

        Dim pt1 As PointDouble
        Dim angle As Double = lvText.Angle
        pt1 = ComponentMath.GetExtendPt(lPt, angle, ptDx)
        Dim retPt As New PointDouble(pt1.X, pt1.Y)
        Return retPt
    End Function
    ''' <summary>
    ''' Returns the same text objects in the order ComponentMath.MinPointToY leaves the index array,
    ''' pairing each insertion point with its original list index.
    ''' </summary>
    Public Shared Function OrderTextObjs(textList As List(Of TextObjectBlock)) As List(Of TextObjectBlock)

        Dim ptList As New List(Of PointDouble)
        Dim indexList As New List(Of Integer)
        For i = 0 To textList.Count - 1
            Dim text = textList(i)
            Dim insPt = New PointDouble(text.X, text.Y)
            ptList.Add(insPt)
            indexList.Add(i)
        Next

        Dim ptArr = ptList.ToArray
        Dim indexArr = indexList.ToArray
        ComponentMath.MinPointToX(ptArr, indexArr)

        ' Both arrays are rebuilt from the unsorted lists here, so the returned order depends only
        ' on how MinPointToY rearranges indexArr.
        ptArr = ptList.ToArray
        indexArr = indexList.ToArray
        ComponentMath.MinPointToY(ptArr, indexArr)

        Dim retList = New List(Of TextObjectBlock)
        For Each index As Integer In indexArr
            retList.Add(textList.Item(index))
        Next
        Return retList

    End Function

End Class
