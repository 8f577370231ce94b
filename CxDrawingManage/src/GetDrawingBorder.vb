' Finds the rectangular border of a drawing sheet in the active MxDraw control, given the sheet's
' name. The constructor runs one filtered selection of text entities and sorts them into keyword
' buckets by their contents. GetDrawingBorderByName picks a bucket with the same keyword tests and
' ranks fuzzy matches with GetMatchTextEntity. It then passes each candidate, best first, to
' GetDrawingBound. That method searches outward from the text for a frame: a block reference,
' possibly widened by GetBlockExtendBouder, or a network of near-orthogonal lines collected by
' GetConnectCurve. DrawingNameLocationIsMatch must accept the text's position inside that frame.
' The buckets are filled only in the constructor, so lookups see the drawing as it was at
' construction time.
Imports CxFmCommon.UICommon
Imports RaldaZa.MxBase.MxMath
Imports MxDrawXLib
Imports System.Runtime.InteropServices
Imports BelneVia

Public Class GetDrawingBorder
    ''' <summary>
    ''' Control this instance reads from; it is made current in the constructor before any selection
    ''' set is built.
    ''' </summary>
    Private cadObj As AxMxDrawXLib.AxMxDrawX
    Dim lisSingleTu As New System.Collections.Generic.List(Of MxDrawEntity)
    Dim lisBorderKeyWord As New System.Collections.Generic.List(Of KeyValuePair(Of String, MxDrawEntity))
    ''' <summary>
    ''' Texts containing "图幅" together with "小", "中" or "大", each stored under its merged text from
    ''' MergeCloseTextEntity. Vertical ones may appear twice, once per reading order.
    ''' </summary>
    Dim lisTu1 As New System.Collections.Generic.List(Of KeyValuePair(Of String, MxDrawEntity))
    ''' <summary>
    ''' Texts containing "图幅" that take none of the other "图幅" branches, stored under their own text
    ''' with "%%" removed.
    ''' </summary>
    Dim lisTu2 As New System.Collections.Generic.List(Of KeyValuePair(Of String, MxDrawEntity))
    ''' <summary>
    ''' Keyed buckets for "专业" texts, "编号" texts and everything else, in that order of precedence; a
    ''' text lands in exactly one bucket.
    ''' </summary>
    Dim lisSm As New System.Collections.Generic.List(Of KeyValuePair(Of String, MxDrawEntity))
    Dim lisB As New System.Collections.Generic.List(Of KeyValuePair(Of String, MxDrawEntity))
    Dim lisQt As New System.Collections.Generic.List(Of KeyValuePair(Of String, MxDrawEntity))
    ''' <summary>
    ''' Keywords counted by BlockIsDrawingBound to decide whether a block's contents look like a
    ''' title block.
    ''' </summary>
    Dim lisKeyWord As New System.Collections.Generic.List(Of String) From {"翻新工程", "施工图纸", "改造工程", "设计图纸", "施工说明", "平面图", "走廊", "图例", "目录", "其他"}
    Public Sub New(ByRef cadObj As AxMxDrawXLib.AxMxDrawX)
        Me.cadObj = cadObj
        ' The control is made current first, so the selections below and in the lookup methods run
        ' against this drawing.
        cadObj.MakeCurrentOcx()
        Dim resbuf As New MxDrawResbufClass
        Dim ss As MxDrawSelectionSet = cadObj.NewSelectionSet()
        ' Base filter for every selection in the constructor. The same resbuf later gets a
        ' temporary layer entry per text.
        resbuf.AddStringEx("图框", 5020)
        ss.AllSelect(resbuf)
        ' With no matching entities all buckets stay empty, and every later lookup returns an
        ' empty pair.
        If ss.Count = 0 Then
            Marshal.ReleaseComObject(resbuf)
            Return
        End If
        Dim drawingName As String = ""
        For i = 0 To ss.Count - 1
            ' Anything that is not MxDrawText is cast to MxDrawMText, so the filter is expected to
            ' yield only single-line or multi-line text.
            If TypeOf (ss.Item(i)) Is MxDrawText Then
                drawingName = DirectCast(ss.Item(i), MxDrawText).TextString.Replace("%%", "")
            Else
                drawingName = DirectCast(ss.Item(i), MxDrawMText).Contents.Replace("%%", "")
            End If
            If drawingName.Contains("图幅") Then
                If drawingName.Length = 1 Then
                    lisSingleTu.Add(ss.Item(i))
                ElseIf drawingName = "A" OrElse drawingName = "B1" OrElse drawingName = "B2" OrElse drawingName = "B3" Then
                    lisBorderKeyWord.Add(New KeyValuePair(Of String, MxDrawEntity)(drawingName, ss.Item(i)))
                ElseIf drawingName.Contains("小") OrElse drawingName.Contains("中") OrElse drawingName.Contains("大") Then
                    Dim mergeString As String = ""
                    ' A layer filter entry with group code 8 is appended so neighbour merging only
                    ' considers text on the same layer as this one.
                    resbuf.AddStringEx(DirectCast(ss.Item(i), MxDrawEntity).Layer, 8)
                    lisTu1.Add(New KeyValuePair(Of String, MxDrawEntity)(MergeCloseTextEntity(ss.Item(i), resbuf, mergeString), ss.Item(i)))
                    ' The layer entry is removed right after use. The resbuf is shared across
                    ' iterations and must hold only the base filter again for the next text.
                    resbuf.Remove(resbuf.Count - 1)
                    ' mergeString is filled only for vertical text with neighbours. It holds the
                    ' pieces in bottom-to-top order, while the key added above is top-to-bottom,
                    ' so both readings can be matched.
                    If mergeString <> "" Then
                        lisTu1.Add(New KeyValuePair(Of String, MxDrawEntity)(mergeString, ss.Item(i)))
                    End If
                Else
                    lisTu2.Add(New KeyValuePair(Of String, MxDrawEntity)(drawingName, ss.Item(i)))
                End If
            ElseIf drawingName.Contains("专业") Then
                lisSm.Add(New KeyValuePair(Of String, MxDrawEntity)(drawingName, ss.Item(i)))
            ElseIf drawingName.Contains("编号") Then
                lisB.Add(New KeyValuePair(Of String, MxDrawEntity)(drawingName, ss.Item(i)))
            Else
                lisQt.Add(New KeyValuePair(Of String, MxDrawEntity)(drawingName, ss.Item(i)))
            End If

        Next
        Marshal.ReleaseComObject(resbuf)
    End Sub
    ''' <summary>
    ''' Returns the min/max corners of the frame whose name text best matches drawingName. Returns
    ''' an empty pair whose Key is Nothing when nothing matches or no frame is found.
    ''' </summary>
    Public Function GetDrawingBorderByName(drawingName As String) As KeyValuePair(Of MxDrawPoint, MxDrawPoint)
        Dim lisTextCompare As List(Of TextCompare) = Nothing
        If drawingName.Contains("图幅") Then
            ' Names without a size marker or "B3" are matched only against lisTu2. The others try
            ' the merged texts in lisTu1 first and fall back to lisTu2 when nothing there scores
            ' high enough.
            If Not drawingName.Contains("小") AndAlso Not drawingName.Contains("中") AndAlso Not drawingName.Contains("大") AndAlso Not drawingName.Contains("B3") Then
                lisTextCompare = GetMatchTextEntity(drawingName, lisTu2)
            Else
                lisTextCompare = GetMatchTextEntity(drawingName, lisTu1)
                If Nothing Is lisTextCompare Then
                    lisTextCompare = GetMatchTextEntity(drawingName, lisTu2)
                End If
            End If
        ElseIf drawingName.Contains("专业") Then
            lisTextCompare = GetMatchTextEntity(drawingName, lisSm)
        ElseIf drawingName.Contains("编号") Then
            lisTextCompare = GetMatchTextEntity(drawingName, lisB)
        Else
            lisTextCompare = GetMatchTextEntity(drawingName, lisQt)
        End If
        ' GetMatchTextEntity returns Nothing rather than an empty list when no candidate passes,
        ' so this check covers the no-match case.
        If lisTextCompare Is Nothing Then Return Nothing
        ' Candidates arrive sorted best first. The first whose geometry yields a border wins, so a
        ' strong text match that sits outside any frame is skipped in favour of a weaker one.
        For Each tc As TextCompare In lisTextCompare
            Dim drawingBound As KeyValuePair(Of MxDrawPoint, MxDrawPoint) = GetDrawingBound(tc.TextEntity)
            If Not drawingBound.Key Is Nothing Then
                Return drawingBound
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Joins a text with nearby texts on the same line or column and returns the combined string.
    ''' strVertical gets the bottom-to-top joining for vertical text and is left untouched
    ''' otherwise.
    ''' </summary>
    Private Function MergeCloseTextEntity(textEntity As MxDrawEntity, rbfFilter As MxDrawResbuf, Optional ByRef strVertical As String = "") As String
        Dim textString As String = ""
        Dim rotationAngle As Double = 0
        Dim minPt As MxDrawPoint = Nothing
        Dim maxPt As MxDrawPoint = Nothing
        Dim sset As MxDrawSelectionSet
        Dim centerValue As Double
        Dim dicText As SortedDictionary(Of Double, String)
        If TypeOf textEntity Is MxDrawText Then
            Dim textObj As MxDrawText = DirectCast(textEntity, MxDrawText)
            rotationAngle = textObj.Rotation
            textString = textObj.TextString
        Else
            Dim mtextObj As MxDrawMText = DirectCast(textEntity, MxDrawMText)
            rotationAngle = mtextObj.Rotation
            textString = mtextObj.Contents
        End If
        ' The search box is the text's own box widened by its width on both sides along x for
        ' near-horizontal text, or by its height along y otherwise. For example, x 100..130
        ' becomes 70..160.
        textEntity.GetBoundingBox(minPt, maxPt)
        If Math.Abs(rotationAngle) < 0.1 OrElse Math.Abs(rotationAngle - Math.PI) < 0.1 Then
            Dim textWidth As Double = maxPt.x - minPt.x
            minPt.x -= textWidth
            maxPt.x += textWidth
        Else
            Dim textHeight As Double = maxPt.y - minPt.y
            minPt.y -= textHeight
            maxPt.y += textHeight
        End If
        sset = New MxDrawSelectionSetClass
        sset.Select(MCAD_McSelect.mcSelectionSetCrossing, minPt, maxPt, rbfFilter)
        ' Only the text itself was found, so its own string is returned with "%%" removed but
        ' untrimmed.
        If sset.Count = 1 Then
            Return textString.Replace("%%", "")
        Else
            textString = ""
            centerValue = 0
            dicText = New SortedDictionary(Of Double, String)
            ' Near-vertical text (cosine under 0.1) is ordered by the vertical centre of each
            ' piece. All other text is ordered by horizontal centre.
            If Math.Abs(Math.Cos(rotationAngle)) < 0.1 Then
                For i As Integer = 0 To sset.Count - 1
                    sset.Item(i).GetBoundingBox(minPt, maxPt)
                    centerValue = (minPt.y + maxPt.y) / 2
                    ' Centres that collide are nudged up by 0.1 until free, so two pieces at the
                    ' same height are both kept, in selection order.
                    While dicText.ContainsKey(centerValue)
                        centerValue += 0.1
                    End While
                    If TypeOf sset.Item(i) Is MxDrawText Then
                        dicText.Add(centerValue, DirectCast(sset.Item(i), MxDrawText).TextString)
                    Else
                        dicText.Add(centerValue, DirectCast(sset.Item(i), MxDrawMText).Contents)
                    End If
                    ' Neighbours longer than six characters are dropped, so long unrelated labels
                    ' caught by the box are not glued on; the original text is always kept
                    ' whatever its length.
                    If sset.Item(i).ObjectID <> textEntity.ObjectID AndAlso dicText(centerValue).Length > 6 Then
                        dicText.Remove(centerValue)
                    End If
                Next
                ' The sorted dictionary walks centres in ascending y. Appending builds the
                ' bottom-to-top string, and prepending builds the top-to-bottom result.
                For Each item As KeyValuePair(Of Double, String) In dicText
                    strVertical &= item.Value
                    textString = item.Value & textString
                Next
            Else
                For i As Integer = 0 To sset.Count - 1
                    sset.Item(i).GetBoundingBox(minPt, maxPt)
                    centerValue = (minPt.x + maxPt.x) / 2
                    While dicText.ContainsKey(centerValue)
                        centerValue += 0.1
                    End While
                    If TypeOf sset.Item(i) Is MxDrawText Then
                        dicText.Add(centerValue, DirectCast(sset.Item(i), MxDrawText).TextString)
                    Else
                        dicText.Add(centerValue, DirectCast(sset.Item(i), MxDrawMText).Contents)
                    End If
                    If sset.Item(i).ObjectID <> textEntity.ObjectID AndAlso dicText(centerValue).Length > 6 Then
                        dicText.Remove(centerValue)
                    End If
                Next
                ' Ascending x gives the pieces in left-to-right order.
                For Each item As KeyValuePair(Of Double, String) In dicText
                    textString &= item.Value
                Next
            End If
            Return textString.Trim().Replace("%%", "")
        End If
    End Function
    Private Function MergeSingleTextEntity(textEntity As MxDrawEntity, rbfFilter As MxDrawResbuf) As String
        Dim rotationAngle As Double = 0
        Dim textString As String = Nothing
        Dim minPt As MxDrawPoint = Nothing
        Dim maxPt As MxDrawPoint = Nothing
        Dim sset As MxDrawSelectionSet
        If TypeOf textEntity Is MxDrawText Then
            Dim textObj As MxDrawText = DirectCast(textEntity, MxDrawText)
            rotationAngle = textObj.Rotation
            textString = textObj.TextString
        Else
            Dim mtextObj As MxDrawMText = DirectCast(textEntity, MxDrawMText)
            rotationAngle = mtextObj.Rotation
            textString = mtextObj.Contents
        End If
        textEntity.GetBoundingBox(minPt, maxPt)
        If Math.Abs(rotationAngle) < 0.1 OrElse Math.Abs(rotationAngle - Math.PI) < 0.1 Then
            Dim textWidth As Double = maxPt.x - minPt.x
            minPt.x -= textWidth
            maxPt.x += textWidth
        Else
            Dim textHeight As Double = maxPt.y - minPt.y
            minPt.y -= textHeight
            maxPt.y += textHeight
        End If
        sset = New MxDrawSelectionSetClass
        sset.Select(MCAD_McSelect.mcSelectionSetCrossing, minPt, maxPt, rbfFilter)
        Return Nothing
    End Function
    ''' <summary>
    ''' Orders matches by descending similarity. On a tie the longer matched string comes first.
    ''' </summary>
    Private Class TextSort
        Inherits Comparer(Of TextCompare)

        Public Overrides Function Compare(x As TextCompare, y As TextCompare) As Integer
            ' The comparison is reversed (y against x), which puts higher similarity first when
            ' sorted.
            Dim compareSimilarValue As Integer = y.SimilarValue.CompareTo(x.SimilarValue)
            If compareSimilarValue > 0 Then
                Return 1
            ElseIf compareSimilarValue = 0 Then
                Return y.SorceString.Length.CompareTo(x.SorceString.Length)
            Else
                Return -1
            End If
        End Function
    End Class
    ''' <summary>
    ''' Scores every keyed text in the bucket against each space-separated word of searchString.
    ''' Returns all pairs that pass three filters, sorted by TextSort, or Nothing if none pass. One
    ''' entity can appear several times.
    ''' </summary>
    Private Function GetMatchTextEntity(searchString As String, lisTargetString As List(Of KeyValuePair(Of String, MxDrawEntity))) As List(Of TextCompare)
        Dim separators As Char() = {" "c}
        Dim words As String() = searchString.Split(separators, StringSplitOptions.RemoveEmptyEntries)
        Dim commonCount As Integer = 0
        Dim similarValue As Double = 0
        Dim lisTextCompare As New List(Of TextCompare)
        For Each word As String In words
            Dim searchLength As Integer = word.Length
            Dim lisTextChar As Char() = word.ToCharArray
            For Each item As KeyValuePair(Of String, MxDrawEntity) In lisTargetString
                ' Length prefilter: with a 4-character word, keys of 2 to 12 characters go on. A
                ' 1-character key is below 1.2, and 13 or more is above 12.
                If item.Key.Length > 3 * searchLength OrElse item.Key.Length < 0.3 * searchLength Then
                    Continue For
                End If
                commonCount = 0
                ' Counts how many characters of the word, repeats included, occur anywhere in the
                ' key. At least 60% are required, so a 5-character word needs 3 hits.
                Dim lisSearchChar As List(Of Char) = item.Key.ToCharArray.ToList
                For Each searchChar As Char In lisTextChar
                    If lisSearchChar.Contains(searchChar) Then commonCount += 1
                Next
                If commonCount / searchLength < 0.6 Then Continue For
                ' Only candidates that pass the cheap filters reach the library similarity call,
                ' and they must score at least 0.75.
                similarValue = BelneVia.RegexClass.GetStringSimilarityValue(word, item.Key, False)
                If similarValue < 0.75 Then Continue For
                lisTextCompare.Add(New TextCompare(similarValue, item.Key, item.Value))
            Next
        Next
        If lisTextCompare.Count = 0 Then Return Nothing
        lisTextCompare.Sort(New TextSort)
        Return lisTextCompare
    End Function
    ''' <summary>
    ''' Appends the non-empty text of every text and multiline text in the block definition to
    ''' lisText. It recurses into nested block references, so text at any depth is gathered.
    ''' </summary>
    Private Sub GetBlockAllText(recBlock As MxDrawBlockTableRecord, ByRef lisText As List(Of String))
        Dim drawingName As String = ""
        Dim blockEntity As MxDrawEntity = Nothing
        Dim blockIterator As MxDrawBlockTableRecordIterator = recBlock.NewIterator
        While blockIterator.Done() = False
            blockEntity = blockIterator.GetEntity
            If TypeOf (blockEntity) Is MxDrawText Then
                drawingName = DirectCast(blockEntity, MxDrawText).TextString.Replace("%%", "")
                If drawingName <> "" Then
                    lisText.Add(drawingName)
                End If
            ElseIf TypeOf (blockEntity) Is MxDrawMText Then
                drawingName = DirectCast(blockEntity, MxDrawMText).Contents.Replace("%%", "")
                If drawingName <> "" Then
                    lisText.Add(drawingName)
                End If
            ElseIf TypeOf (blockEntity) Is MxDrawBlockReference Then
                GetBlockAllText(DirectCast(blockEntity, MxDrawBlockReference).BlockTableRecord, lisText)
            End If
            ' Both arguments are passed as True to the iterator's Step, and the loop ends when
            ' Done reports the end.
            blockIterator.Step(True, True)
        End While
        Marshal.ReleaseComObject(blockIterator)
    End Sub
    ''' <summary>
    ''' Decides from its text whether a block reference is a sheet title block; more than five
    ''' keyword hits are needed.
    ''' </summary>
    Private Function BlockIsDrawingBound(blockObj As MxDrawBlockReference) As Boolean
        Dim hitCount As Integer = 0
        Dim lisAllText As New List(Of String)
        GetBlockAllText(blockObj.BlockTableRecord, lisAllText)
        For Each tempText As String In lisAllText
            For Each keyWord As String In lisKeyWord
                If tempText.Contains(keyWord) Then
                    hitCount += 1
                    ' The hit total is cumulative. Once it passes 3, each further text adds at
                    ' most one hit before leaving the keyword loop, so a block needs many matching
                    ' texts rather than one dense one.
                    If hitCount > 3 Then Exit For
                End If
            Next
        Next
        Return hitCount > 5
    End Function
    ''' <summary>
    ''' Grows a block's bounding box by merging the boxes of other entities found near its
    ''' lower-left and upper-right corners. The window around each corner is a square of half-size
    ''' extendValue.
    ''' </summary>
    Private Function GetBlockExtendBouder(blockObj As MxDrawBlockReference, extendValue As Integer) As KeyValuePair(Of MxDrawPoint, MxDrawPoint)
        Dim resbuf As MxDrawResbuf = New MxDrawResbufClass
        Dim sset As MxDrawSelectionSet = New MxDrawSelectionSetClass
        Dim bouderMinPt As MxDrawPoint = Nothing
        Dim bouderMaxPt As MxDrawPoint = Nothing
        Dim ptExtendMinPt As MxDrawPoint = New MxDrawPointClass
        Dim ptExtendMaxPt As MxDrawPoint = New MxDrawPointClass
        blockObj.GetBoundingBox(bouderMinPt, bouderMaxPt)
        ' The filter value comes from CommonPick.ExcludeLayerColor under code 5020, and it applies
        ' to both corner searches.
        resbuf.AddStringEx(CommonPick.ExcludeLayerColor, 5020)
        ' With extendValue 20 and the lower-left corner at (0,0), the window is (-20,-20) to
        ' (20,20).
        ptExtendMinPt.x = bouderMinPt.x - extendValue
        ptExtendMinPt.y = bouderMinPt.y - extendValue
        ptExtendMaxPt.x = bouderMinPt.x + extendValue
        ptExtendMaxPt.y = bouderMinPt.y + extendValue
        sset.Select(MCAD_McSelect.mcSelectionSetCrossing, ptExtendMinPt, ptExtendMaxPt, resbuf)
        For i As Integer = 0 To sset.Count - 1
            If sset.Item(i).ObjectID = blockObj.ObjectID Then Continue For
            sset.Item(i).GetBoundingBox(ptExtendMinPt, ptExtendMaxPt)
            ' Only entities that GeometryMath.IsTwoRectangleInclude relates to the current box,
            ' with tolerance 5, are merged. Their min and max then widen the box one axis at a
            ' time.
            If GeometryMath.IsTwoRectangleInclude(bouderMinPt, bouderMaxPt, ptExtendMinPt, ptExtendMaxPt, 5) = False Then Continue For
            If bouderMinPt.x > ptExtendMinPt.x Then
                bouderMinPt.x = ptExtendMinPt.x
            End If
            If bouderMinPt.y > ptExtendMinPt.y Then
                bouderMinPt.y = ptExtendMinPt.y
            End If
            If bouderMaxPt.x < ptExtendMaxPt.x Then
                bouderMaxPt.x = ptExtendMaxPt.x
            End If
            If bouderMaxPt.y < ptExtendMaxPt.y Then
                bouderMaxPt.y = ptExtendMaxPt.y
            End If
        Next
        ' The second window is centred on the upper-right corner as already widened by the first
        ' pass.
        ptExtendMinPt.x = bouderMaxPt.x - extendValue
        ptExtendMinPt.y = bouderMaxPt.y - extendValue
        ptExtendMaxPt.x = bouderMaxPt.x + extendValue
        ptExtendMaxPt.y = bouderMaxPt.y + extendValue
        sset.Select(MCAD_McSelect.mcSelectionSetCrossing, ptExtendMinPt, ptExtendMaxPt, resbuf)
        ' The resbuf is released here; the loop below only reads the finished selection.
        Marshal.ReleaseComObject(resbuf)

        For i As Integer = 0 To sset.Count - 1
            If sset.Item(i).ObjectID = blockObj.ObjectID Then Continue For
            sset.Item(i).GetBoundingBox(ptExtendMinPt, ptExtendMaxPt)
            If GeometryMath.IsTwoRectangleInclude(bouderMinPt, bouderMaxPt, ptExtendMinPt, ptExtendMaxPt, 5) = False Then Continue For
            If bouderMinPt.x > ptExtendMinPt.x Then
                bouderMinPt.x = ptExtendMinPt.x
            End If
            If bouderMinPt.y > ptExtendMinPt.y Then
                bouderMinPt.y = ptExtendMinPt.y
            End If
            If bouderMaxPt.x < ptExtendMaxPt.x Then
                bouderMaxPt.x = ptExtendMaxPt.x
            End If
            If bouderMaxPt.y < ptExtendMaxPt.y Then
                bouderMaxPt.y = ptExtendMaxPt.y
            End If
        Next
        Return New KeyValuePair(Of MxDrawPoint, MxDrawPoint)(bouderMinPt, bouderMaxPt)
    End Function
    ''' <summary>
    ''' Treats a line as orthogonal when the absolute cosine of its angle is below 0.1 or above 0.9.
    ''' That means within about 5.7 degrees of vertical or about 25.8 degrees of horizontal.
    ''' </summary>
    Private Function CurveIsOrthogonal(curveObj As MxDrawCurve) As Boolean
        Dim radian As Double = 0
        If TypeOf curveObj Is MxDrawLine Then
            radian = GeometryMath.GetLineRadian(curveObj.GetStartPoint, curveObj.GetEndPoint)
            Dim cosValue As Double = Math.Abs(Math.Cos(radian))
            If cosValue < 0.1 OrElse cosValue > 0.9 Then
                Return True
            End If
        ElseIf TypeOf curveObj Is MxDrawPolyline Then
            ' A polyline with fewer than two vertices has no segments and counts as
            ' orthogonal. Other curves are not orthogonal.
            Dim ployCurve As MxDrawPolyline = curveObj
            For i As Integer = 0 To ployCurve.NumVerts - 2
                radian = GeometryMath.GetLineRadian(ployCurve.GetPointAt(i), ployCurve.GetPointAt(i + 1))
                Dim cosValue As Double = Math.Abs(Math.Cos(radian))
                ' Any polyline segment outside both bands makes the whole polyline non-orthogonal.
                If cosValue > 0.1 AndAlso cosValue < 0.9 Then Return False
            Next
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Flood-fills connected geometry into dicCurveObj, keyed by ObjectID. It searches square
    ''' windows of half-size offsetValue around both ends of curveObj. Block references are added
    ''' without following them, and orthogonal curves are added and followed recursively.
    ''' </summary>
    Private Sub GetConnectCurve(curveObj As MxDrawCurve, rbfFilter As MxDrawResbuf, dicCurveObj As Dictionary(Of Long, MxDrawEntity), Optional offsetValue As Integer = 50)
        ' The size cap is checked only on entry, so one call's loops can still add past 50 entries
        ' before deeper calls stop.
        If dicCurveObj.Count > 50 Then Return
        Dim curveEndPoint As MxDrawPoint = curveObj.GetEndPoint
        Dim curveStartPoint As MxDrawPoint = curveObj.GetStartPoint()
        Dim ptStartMin As MxDrawPoint = New MxDrawPointClass()
        Dim ptStartMax As MxDrawPoint = New MxDrawPointClass()
        Dim tempCurve As MxDrawCurve = Nothing
        Dim connectSs As MxDrawSelectionSet = New MxDrawSelectionSetClass
        ptStartMin.x = curveStartPoint.x - offsetValue
        ptStartMin.y = curveStartPoint.y - offsetValue
        ptStartMax.x = curveStartPoint.x + offsetValue
        ptStartMax.y = curveStartPoint.y + offsetValue
        connectSs.Select(MCAD_McSelect.mcSelectionSetCrossing, ptStartMin, ptStartMax, rbfFilter)
        For i As Integer = 0 To connectSs.Count - 1
            ' Entities already in the dictionary are skipped, which keeps the recursion from
            ' looping back along a closed frame.
            If dicCurveObj.ContainsKey(connectSs.Item(i).ObjectID) Then Continue For
            If TypeOf connectSs.Item(i) Is MxDrawBlockReference Then
                dicCurveObj.Add(connectSs.Item(i).ObjectID, connectSs.Item(i))
                Continue For
            End If
            tempCurve = connectSs.Item(i)
            If CurveIsOrthogonal(tempCurve) = True Then
                dicCurveObj.Add(tempCurve.ObjectID, connectSs.Item(i))
                GetConnectCurve(tempCurve, rbfFilter, dicCurveObj, offsetValue)
            End If
        Next

        ' Same search repeated around the end point, with its own selection set.
        Dim connectEndSs As MxDrawSelectionSet = New MxDrawSelectionSetClass
        ptStartMin.x = curveEndPoint.x - offsetValue
        ptStartMin.y = curveEndPoint.y - offsetValue
        ptStartMax.x = curveEndPoint.x + offsetValue
        ptStartMax.y = curveEndPoint.y + offsetValue
        connectEndSs.Select(MCAD_McSelect.mcSelectionSetCrossing, ptStartMin, ptStartMax, rbfFilter)
        For i As Integer = 0 To connectEndSs.Count - 1
            If dicCurveObj.ContainsKey(connectEndSs.Item(i).ObjectID) Then Continue For
            If TypeOf connectEndSs.Item(i) Is MxDrawBlockReference Then
                dicCurveObj.Add(connectEndSs.Item(i).ObjectID, connectEndSs.Item(i))
                Continue For
            End If
            tempCurve = connectEndSs.Item(i)
            If tempCurve Is Nothing Then Continue For
            If CurveIsOrthogonal(tempCurve) = True Then
                dicCurveObj.Add(tempCurve.ObjectID, connectEndSs.Item(i))
                GetConnectCurve(tempCurve, rbfFilter, dicCurveObj, offsetValue)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns the union of the bounding boxes of all entities in the dictionary. For an empty
    ''' dictionary the result keeps min at Double.MaxValue and max at Double.MinValue.
    ''' </summary>
    Private Function GetDrawingBorderCoordinate(dicEntityObj As Dictionary(Of Long, MxDrawEntity)) As KeyValuePair(Of MxDrawPoint, MxDrawPoint)
        Dim tempMinPt As MxDrawPoint = Nothing
        Dim tempMaxPt As MxDrawPoint = Nothing
        Dim minPt As MxDrawPoint = New MxDrawPointClass
        Dim maxPt As MxDrawPoint = New MxDrawPointClass
        minPt.x = Double.MaxValue
        minPt.y = Double.MaxValue
        maxPt.x = Double.MinValue
        maxPt.y = Double.MinValue
        For Each entityObj As MxDrawEntity In dicEntityObj.Values
            entityObj.GetBoundingBox(tempMinPt, tempMaxPt)
            If minPt.x > tempMinPt.x Then
                minPt.x = tempMinPt.x
            End If
            If minPt.y > tempMinPt.y Then
                minPt.y = tempMinPt.y
            End If
            If maxPt.x < tempMaxPt.x Then
                maxPt.x = tempMaxPt.x
            End If
            If maxPt.y < tempMaxPt.y Then
                maxPt.y = tempMaxPt.y
            End If
        Next
        Return New KeyValuePair(Of MxDrawPoint, MxDrawPoint)(minPt, maxPt)
    End Function
    ''' <summary>
    ''' Accepts a candidate frame only if the text's centre lies on the rectangle and sits in the
    ''' title-block strip for the frame's orientation.
    ''' </summary>
    Private Function DrawingNameLocationIsMatch(textEntity As MxDrawEntity, minPt As MxDrawPoint, maxPt As MxDrawPoint) As Boolean
        Dim width As Double = maxPt.x - minPt.x
        Dim height As Double = maxPt.y - minPt.y
        Dim middlePt As MxDrawPoint = New MxDrawPointClass
        Dim entityRect As MxDrawPoints = textEntity.GetBoundingBox2
        middlePt.x = (entityRect.Item(0).x + entityRect.Item(1).x) / 2
        middlePt.y = (entityRect.Item(0).y + entityRect.Item(1).y) / 2
        ' The centre is tested with GeometryMath.IsPointOnRectangle at tolerance 0.5 before any
        ' position rules apply.
        If GeometryMath.IsPointOnRectangle(middlePt, minPt, maxPt, 0.5) = False Then Return False
        ' Landscape frames need a width-to-height ratio over 1.2, and the centre must be in the
        ' right seventh or the bottom quarter. For 840 by 594 from the origin, that is x between
        ' 720 and 840, or y between 0 and 148.5.
        If width > height Then
            If height > 0 AndAlso width / height > 1.2 Then
                If Not (middlePt.x > maxPt.x - width / 7 AndAlso middlePt.x < maxPt.x) Then
                    If Not (middlePt.y < minPt.y + height / 4 AndAlso middlePt.y > minPt.y) Then
                        Return False
                    End If
                End If
            Else
                Return False
            End If
        Else
            ' Portrait frames mirror the rule: the bottom seventh or the right quarter.
            ' Near-square frames and frames with zero width or height are rejected.
            If width > 0 AndAlso height / width > 1.2 Then
                If Not (middlePt.y < minPt.y + height / 7 AndAlso middlePt.y > minPt.y) Then
                    If Not (middlePt.x > maxPt.x - width / 4 AndAlso middlePt.x < maxPt.x) Then
                        Return False
                    End If
                End If
            Else
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Finds the frame around one name text. It grows a search box from the text until something on
    ''' a filtered layer crosses it, then tests block frames before line frames. Non-text entities
    ''' give an empty pair.
    ''' </summary>
    Private Function GetDrawingBound(textEntity As MxDrawEntity) As KeyValuePair(Of MxDrawPoint, MxDrawPoint)
        Dim rotationAngle As Double = 0
        If TypeOf textEntity Is MxDrawText Then
            rotationAngle = DirectCast(textEntity, MxDrawText).Rotation
        ElseIf TypeOf textEntity Is MxDrawMText Then
            rotationAngle = DirectCast(textEntity, MxDrawMText).Rotation
        Else
            Return Nothing
        End If
        Dim offsetValue As Integer = 50
        Dim rotationPI As Boolean = False
        Dim resbuf As MxDrawResbuf = New MxDrawResbufClass
        Dim bouderMinPt As MxDrawPoint = Nothing
        Dim bouderMaxPt As MxDrawPoint = Nothing
        textEntity.GetBoundingBox(bouderMinPt, bouderMaxPt)
        Dim sset As MxDrawSelectionSet = New MxDrawSelectionSetClass
        ' The "图框*" pattern also matches longer values that start with "图框".
        resbuf.AddStringEx("图框*", 5020)
        Dim offsetHeight As Double
        Dim offsetWidth As Double
        ' Vertical text grows its box upward by a quarter of its height per step. Other text grows
        ' leftward by a quarter of its width. After 16 steps the box has grown by four times that
        ' dimension.
        If Math.Abs(Math.Cos(rotationAngle)) < 0.1 Then
            rotationPI = True
            offsetHeight = (bouderMaxPt.y - bouderMinPt.y) / 4
            ' offsetValue becomes a fifth of the text's other dimension, converted to Integer. It
            ' is later used as the corner window for block extension and the joint window for line
            ' tracing.
            offsetValue = (bouderMaxPt.x - bouderMinPt.x) / 5
            For i As Integer = 1 To 16
                bouderMaxPt.y += offsetHeight
                sset.Select(MCAD_McSelect.mcSelectionSetCrossing, bouderMinPt, bouderMaxPt, resbuf)
                If sset.Count > 0 Then
                    Exit For
                End If
            Next
        Else
            ' For horizontal text 80 wide and 20 high, each step moves the left edge 20, and
            ' offsetValue becomes 4.
            offsetWidth = (bouderMaxPt.x - bouderMinPt.x) / 4
            offsetValue = (bouderMaxPt.y - bouderMinPt.y) / 5
            For i As Integer = 1 To 16
                bouderMinPt.x -= offsetWidth
                sset.Select(MCAD_McSelect.mcSelectionSetCrossing, bouderMinPt, bouderMaxPt, resbuf)
                If sset.Count > 0 Then
                    Exit For
                End If
            Next
        End If

        ' Nothing crossed the box within 16 steps, so there is no frame to test.
        If sset.Count = 0 Then
            Marshal.ReleaseComObject(resbuf)
            Return Nothing
        End If
        ' Block references are tried first, in selection order, and the first accepted one is
        ' returned.
        For i As Integer = 0 To sset.Count - 1
            If TypeOf sset.Item(i) Is MxDrawBlockReference Then
                ' bouderMinPt and bouderMaxPt are overwritten with this block's box, so the text
                ' box is no longer held past this point.
                sset.Item(i).GetBoundingBox(bouderMinPt, bouderMaxPt)
                ' A title-like block is tried with its own box, then with the widened box from
                ' GetBlockExtendBouder. Other blocks are accepted only on their own box.
                If BlockIsDrawingBound(sset.Item(i)) = True Then
                    If DrawingNameLocationIsMatch(textEntity, bouderMinPt, bouderMaxPt) = True Then
                        Marshal.ReleaseComObject(resbuf)
                        Return GetBlockExtendBouder(sset.Item(i), offsetValue)
                    Else
                        Dim blockorderExtend As KeyValuePair(Of MxDrawPoint, MxDrawPoint) = GetBlockExtendBouder(sset.Item(i), offsetValue)
                        If DrawingNameLocationIsMatch(textEntity, blockorderExtend.Key, blockorderExtend.Value) = True Then
                            Marshal.ReleaseComObject(resbuf)
                            Return blockorderExtend
                        End If
                    End If
                Else
                    If DrawingNameLocationIsMatch(textEntity, bouderMinPt, bouderMaxPt) = True Then
                        Marshal.ReleaseComObject(resbuf)
                        Return New KeyValuePair(Of MxDrawPoint, MxDrawPoint)(bouderMinPt, bouderMaxPt)
                    End If
                End If
            End If
        Next
        ' Falls back to frames drawn from loose lines and polylines.
        For i As Integer = 0 To sset.Count - 1
            If TypeOf sset.Item(i) Is MxDrawBlockReference Then
                Continue For
            ElseIf TypeOf sset.Item(i) Is MxDrawPolyline Then
                Dim tempPolyLine As MxDrawPolyline = sset.Item(i)
                ' Two-vertex polylines use their real angle. Longer polylines get an angle that
                ' always passes the direction test below, and the orthogonality check decides
                ' instead.
                If tempPolyLine.NumVerts = 2 Then
                    rotationAngle = GeometryMath.GetLineRadian(tempPolyLine.GetStartPoint, tempPolyLine.GetEndPoint)
                ElseIf rotationPI Then
                    rotationAngle = 0
                Else
                    rotationAngle = Math.PI / 2
                End If
            ElseIf TypeOf sset.Item(i) Is MxDrawLine Then
                Dim tempLinePolyLine As MxDrawLine = sset.Item(i)
                rotationAngle = GeometryMath.GetLineRadian(tempLinePolyLine.StartPoint, tempLinePolyLine.EndPoint)
            Else
                Continue For
            End If
            ' Vertical text grew upward, so the frame edge it hit should be horizontal (sine under
            ' 0.1). Horizontal text grew leftward and needs a vertical edge (cosine under 0.1).
            If rotationPI Then
                If Not (Math.Abs(Math.Sin(rotationAngle)) < 0.1) Then Continue For
            Else
                If Not (Math.Abs(Math.Cos(rotationAngle)) < 0.1) Then Continue For
            End If

            If CurveIsOrthogonal(sset.Item(i)) = False Then Continue For
            Dim tempCurve As MxDrawCurve = sset.Item(i)
            Dim dicCurveObj As Dictionary(Of Long, MxDrawEntity) = New Dictionary(Of Long, MxDrawEntity)
            dicCurveObj.Add(tempCurve.ObjectID, sset.Item(i))
            ' A polyline's constant width, rounded to an integer, becomes the joint search
            ' half-size. Plain lines use offsetValue.
            If TypeOf tempCurve Is MxDrawPolyline Then
                GetConnectCurve(tempCurve, resbuf, dicCurveObj, CInt(DirectCast(tempCurve, MxDrawPolyline).ConstantWidth))
            Else
                GetConnectCurve(tempCurve, resbuf, dicCurveObj, offsetValue)
            End If
            ' The traced network's combined box is the candidate frame and must pass the same
            ' title-position test as blocks.
            Dim centerKey As KeyValuePair(Of MxDrawPoint, MxDrawPoint) = GetDrawingBorderCoordinate(dicCurveObj)
            If Not centerKey.Key Is Nothing AndAlso DrawingNameLocationIsMatch(textEntity, centerKey.Key, centerKey.Value) Then
                Marshal.ReleaseComObject(resbuf)
                Return centerKey
            End If
        Next
        Marshal.ReleaseComObject(resbuf)
        Return Nothing
    End Function
    ''' <summary>
    ''' One ranked match: its similarity score, the bucket key it was scored against, and the text
    ''' entity that key came from.
    ''' </summary>
    Private Structure TextCompare
        Public Sub New(similarity As Double, sourceText As String, entity As MxDrawEntity)
            Me.SimilarValue = similarity
            Me.SorceString = sourceText
            Me.TextEntity = entity
        End Sub
        Public Property SimilarValue As Double
        Public Property SorceString As String
        Public Property TextEntity As MxDrawEntity
    End Structure
End Class
