Imports RaldaZa.MxBase.Layer

''' <summary>
''' Splits a drawing into sheets and names each by its title text (009 GetPlanBorder and
''' GetDrawingFrameBorder). A title is a single-line text that matches the title pattern and not the
''' exclusion pattern.
''' </summary>
Public Class GetBorder

    ''' <summary>
    ''' One sheet: its title (empty when none was found) and its box, Key the min corner and Value
    ''' the max corner.
    ''' </summary>
    Public Class OutPutData
        Public Property StrTuming As String
        Public Property Keyvalue As KeyValuePair(Of MxDrawPoint, MxDrawPoint)
    End Class

    ''' <summary>
    ''' Greatest distance between an axis grid and the dimensions and title that belong to it. Parts
    ''' of one plan lie closer together than this; a wider gap separates two plans.
    ''' </summary>
    Public Property DisAxisToBz As Double = 3000.0

    ''' <summary>
    ''' Outlines drawn round the titles that were used; the caller erases them when done.
    ''' </summary>
    Public Property EntityList As New List(Of MxDrawEntity)

    ''' <summary>
    ''' Box of entities, grown as a plan's parts are merged into it.
    ''' </summary>
    Private Class Extent
        Public MinX, MinY, MaxX, MaxY As Double

        Public Sub New(pEntity As MxDrawEntity)
            Dim minPt As New MxDrawPoint
            Dim maxPt As New MxDrawPoint
            pEntity.GetBoundingBox(minPt, maxPt)
            If minPt Is Nothing OrElse maxPt Is Nothing Then
                Throw New ArgumentException("entity without extent")
            End If
            MinX = minPt.x : MinY = minPt.y : MaxX = maxPt.x : MaxY = maxPt.y
        End Sub

        ''' <summary>
        ''' True when the gap between the two boxes is no wider than gap on both axes.
        ''' </summary>
        Public Function IsNear(other As Extent, gap As Double) As Boolean
            Return other.MinX - MaxX <= gap AndAlso MinX - other.MaxX <= gap AndAlso
                other.MinY - MaxY <= gap AndAlso MinY - other.MaxY <= gap
        End Function

        Public Sub Union(other As Extent)
            MinX = Math.Min(MinX, other.MinX) : MinY = Math.Min(MinY, other.MinY)
            MaxX = Math.Max(MaxX, other.MaxX) : MaxY = Math.Max(MaxY, other.MaxY)
        End Sub

        ''' <summary>
        ''' Distance from a point to the box, 0 inside it.
        ''' </summary>
        Public Function DistanceTo(x As Double, y As Double) As Double
            Dim dx As Double = Math.Max(0, Math.Max(MinX - x, x - MaxX))
            Dim dy As Double = Math.Max(0, Math.Max(MinY - y, y - MaxY))
            Return Math.Sqrt(dx * dx + dy * dy)
        End Function

        Public Function ToPair() As KeyValuePair(Of MxDrawPoint, MxDrawPoint)
            Return New KeyValuePair(Of MxDrawPoint, MxDrawPoint)(GraphicConstruct.ConstructPoint(MinX, MinY), GraphicConstruct.ConstructPoint(MaxX, MaxY))
        End Function
    End Class

    ''' <summary>
    ''' Splits the area minPt-maxPt into plans. Every entity wholly inside, except title texts and the
    ''' sheet outlines on the bound layer, is grouped with the others lying within DisAxisToBz of it.
    ''' Each title goes to the nearest group within DisAxisToBz of its centre, and a group named by
    ''' several titles keeps the nearest. A group without a title is no plan and is left out. The
    ''' sheets come in reading order, top row first. sure (whether the user may rename the sheets
    ''' afterwards) does not change the split.
    ''' </summary>
    Public Function GetPlaneSegmentation(cadObj As AxMxDrawXLib.AxMxDrawX, minPt As MxDrawPoint, maxPt As MxDrawPoint,
                                         regex As String, unRegex As String, sure As String, isShowTitle As Boolean) As List(Of OutPutData)
        Dim listEntity As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfRect(minPt, maxPt, "", Nothing, False, False)
        Dim titles As New List(Of MxDrawText)
        Dim groups As New List(Of Extent)
        For Each pEntity As MxDrawEntity In listEntity
            If pEntity.Layer = FMConst.DrawingBoundLayer Then
                Continue For
            End If
            Dim pText As MxDrawText = TryCast(pEntity, MxDrawText)
            If pText IsNot Nothing AndAlso IsTitle(pText.TextString, regex, unRegex) Then
                titles.Add(pText)
                Continue For
            End If
            Dim box As Extent
            Try
                box = New Extent(pEntity)
            Catch ex As ArgumentException
                Continue For
            End Try
            AddToGroups(groups, box)
        Next
        MergeGroups(groups)

        ' For each group, the nearest title and its distance.
        Dim named As New Dictionary(Of Extent, KeyValuePair(Of MxDrawText, Double))
        For Each pText As MxDrawText In titles
            Dim centerPt As MxDrawPoint = GraphicParameter.GetTextCenterPt(pText)
            Dim nearest As Extent = Nothing
            Dim minDist As Double = Double.MaxValue
            For Each box As Extent In groups
                Dim dist As Double = box.DistanceTo(centerPt.x, centerPt.y)
                If dist <= DisAxisToBz AndAlso dist < minDist Then
                    nearest = box
                    minDist = dist
                End If
            Next
            If nearest Is Nothing Then
                Continue For
            End If
            If Not named.ContainsKey(nearest) OrElse named(nearest).Value > minDist Then
                named(nearest) = New KeyValuePair(Of MxDrawText, Double)(pText, minDist)
            End If
        Next

        Dim result As New List(Of OutPutData)
        For Each pair In named.OrderByDescending(Function(o) o.Key.MaxY).ThenBy(Function(o) o.Key.MinX)
            Dim pText As MxDrawText = pair.Value.Key
            Dim box As Extent = pair.Key
            box.Union(New Extent(pText))
            result.Add(New OutPutData With {.StrTuming = pText.TextString.Trim(), .Keyvalue = box.ToPair()})
            If isShowTitle Then
                ShowTitle(cadObj, pText)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Names each given sheet frame (Key min corner, Value max corner) by the title text wholly
    ''' inside it; of several titles the tallest text wins, the first found on a tie. A frame without
    ''' one keeps an empty title so that the user can name it. One result per frame, in the
    ''' dictionary's order. sure does not change the result.
    ''' </summary>
    Public Function GetDrawingFrameSegmentation(cadObj As AxMxDrawXLib.AxMxDrawX, drawingPtDic As Dictionary(Of MxDrawPoint, MxDrawPoint),
                                                regex As String, unRegex As String, sure As String, isShowTitle As Boolean) As List(Of OutPutData)
        Dim result As New List(Of OutPutData)
        For Each frame As KeyValuePair(Of MxDrawPoint, MxDrawPoint) In drawingPtDic
            Dim listText As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfRect(frame.Key, frame.Value, "", DxfTypeName.Text, False, False)
            Dim title As MxDrawText = Nothing
            For Each pEntity As MxDrawEntity In listText
                Dim pText As MxDrawText = TryCast(pEntity, MxDrawText)
                If pText Is Nothing OrElse Not IsTitle(pText.TextString, regex, unRegex) Then
                    Continue For
                End If
                If title Is Nothing OrElse pText.Height > title.Height Then
                    title = pText
                End If
            Next
            Dim data As New OutPutData With {.StrTuming = "", .Keyvalue = frame}
            If title IsNot Nothing Then
                data.StrTuming = title.TextString.Trim()
                If isShowTitle Then
                    ShowTitle(cadObj, title)
                End If
            End If
            result.Add(data)
        Next
        Return result
    End Function

    ''' <summary>
    ''' A non-blank text that matches regex and, when unRegex is given, does not match it.
    ''' </summary>
    Private Shared Function IsTitle(text As String, regex As String, unRegex As String) As Boolean
        If String.IsNullOrWhiteSpace(text) Then
            Return False
        End If
        text = text.Trim()
        If Not String.IsNullOrEmpty(regex) AndAlso Not System.Text.RegularExpressions.Regex.IsMatch(text, regex) Then
            Return False
        End If
        If Not String.IsNullOrEmpty(unRegex) AndAlso System.Text.RegularExpressions.Regex.IsMatch(text, unRegex) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Merges box into every group it lies near, joining those groups into one.
    ''' </summary>
    Private Sub AddToGroups(groups As List(Of Extent), box As Extent)
        Dim target As Extent = Nothing
        Dim i As Integer = 0
        While i < groups.Count
            If groups(i).IsNear(box, DisAxisToBz) Then
                If target Is Nothing Then
                    target = groups(i)
                    target.Union(box)
                Else
                    target.Union(groups(i))
                    groups.RemoveAt(i)
                    Continue While
                End If
            End If
            i += 1
        End While
        If target Is Nothing Then
            groups.Add(box)
        End If
    End Sub

    ''' <summary>
    ''' A group grown by later boxes may have come near another: joins such groups until none are.
    ''' </summary>
    Private Sub MergeGroups(groups As List(Of Extent))
        Dim merged As Boolean = True
        While merged
            merged = False
            Dim i As Integer = 0
            While i < groups.Count
                Dim j As Integer = groups.Count - 1
                While j > i
                    If groups(i).IsNear(groups(j), DisAxisToBz) Then
                        groups(i).Union(groups(j))
                        groups.RemoveAt(j)
                        merged = True
                    End If
                    j -= 1
                End While
                i += 1
            End While
        End While
    End Sub

    ''' <summary>
    ''' Draws an outline round the title and keeps it in EntityList.
    ''' </summary>
    Private Sub ShowTitle(cadObj As AxMxDrawXLib.AxMxDrawX, pText As MxDrawText)
        Dim pts As MxDrawPoint() = GraphicParameter.GetTextBoundPts(pText)
        Dim id As Long = cadObj.DrawEntity(PolylineUtil.NewPolyline(pts, True))
        Dim outline As MxDrawEntity = TryCast(cadObj.ObjectIdToObject(id), MxDrawEntity)
        If outline IsNot Nothing Then
            EntityList.Add(outline)
        End If
    End Sub
End Class
