' Builds a set of axis instances, either read from the axis layer of a CAD control or wrapped from
' a given list, and answers queries about them: emptiness, an end-display count check, padded
' bounds, plain lines and name lookup. When loading from the drawing, an axis whose display name
' is the mirror tag is kept apart as MirrorLine rather than stored in mList. GetMovePt pairs this
' manager with another one, groups each manager's axes by display name, and finds two crossing
' axes whose names exist in both. It intersects the same-named axes here and returns both
' intersection points. Every query reads the shared mList, which the private constructor creates
' and the two factories fill.
Imports MxDrawXLib

Public Class AxisManager
    ''' <summary>
    ''' Axes held by the manager. GetListAxisInstance hands out this same list object, so callers'
    ''' edits change the manager.
    ''' </summary>
    Private mList As List(Of XDbInstance.XInstanceAxis)
    Public Property MirrorLine As FenreNexCommon.Geometry.CxLine
    Public Property RecoIds As FenreNexCommon.CXObjIdSet
    Public Property ListAxisIntervalDim As List(Of XDbInstance.AxisIntervalDim)
    Public ReadOnly Property IsNull As Boolean
        Get
            Return mList.Count = 0
        End Get
    End Property
    ''' <summary>
    ''' Switches the control to current first, then turns each custom axis entity on the axis layer
    ''' into an instance. A Nothing entity set yields an empty manager, and entities whose instance
    ''' cannot be built are skipped. If several carry the mirror tag, the last one read sets
    ''' MirrorLine.
    ''' </summary>
    Public Shared Function CreateAxisManager(ByVal cadObj As AxMxDrawXLib.AxMxDrawX) As AxisManager
        cadObj.MakeCurrentOcx()

        Dim manager = New AxisManager()

        Dim layerName = CxString.LIINETAG_AXIS
        Dim ents = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetAllEntity(layerName, CADHelper.XTYPECUSTOMSTANDARDAXIS, False)
        If ents Is Nothing Then
            Return manager
        End If
        For Each ent As MxDrawCustomEntity In ents
            Dim instance = XElementCreate.CreateXInstanceAxis(cadObj, ent)
            If instance Is Nothing Then
                Continue For
            End If
            If instance.DisPlayName = XDbInstance.XInstanceAxis.MiarrorLineTag Then
                manager.MirrorLine = New FenreNexCommon.Geometry.CxLine(instance.Location().GetStartPoint(), instance.Location().GetEndPoint())
            Else
                manager.mList.Add(instance)
            End If
        Next

        Return manager
    End Function
    ''' <summary>
    ''' Uses listIns as the axis list without copying it, so later changes to that list show in the
    ''' manager. RecoIds is replaced by idset.
    ''' </summary>
    Public Shared Function CreateAxisManager(listIns As List(Of XDbInstance.XInstanceAxis),
                                             idset As FenreNexCommon.CXObjIdSet) As AxisManager
        Dim manager = New AxisManager()
        manager.mList = listIns
        manager.RecoIds = idset
        Return manager
    End Function
    ''' <summary>
    ''' Scores axes by their EndShow: Down or Right adds 1, All adds 2, and any other value adds
    ''' nothing. Returns True when the score is below half the axis count. With 4 axes of which one
    ''' is Down, 1 &lt; 2 gives True; two All axes give 4, so False. An empty list gives 0 &lt; 0,
    ''' so False.
    ''' </summary>
    Public Function IsMappingAxisDim() As Boolean
        Dim mappingCount = 0
        For Each insAxis In mList
            Select Case insAxis.EndShow
                Case XDbInstance.EndShow.Down, XDbInstance.EndShow.Right
                    mappingCount += 1
                Case XDbInstance.EndShow.All
                    mappingCount += 2
            End Select
        Next

        ' The division is floating point, so 5 axes give a threshold of 2.5 and a score of 2 still
        ' returns True.
        If mappingCount < mList.Count / 2 Then
            Return True
        End If

        Return False
    End Function
    Public Function GetListAxisInstance() As List(Of XDbInstance.XInstanceAxis)
        Return mList
    End Function
    ''' <summary>
    ''' Min starts at Double.MaxValue and max at Double.MinValue, so the first corner fed in
    ''' replaces both. The result is then padded by 1800 on every side. Corners spanning x 0 to 6000
    ''' and y 0 to 3000 come back as (-1800,-1800) and (7800,4800).
    ''' </summary>
    Public Function GetBounding() As MxDrawPoints
        Dim pMin As MxDrawPoint = New MxDrawPointClass()
        Dim pMax As MxDrawPoint = New MxDrawPointClass()
        pMin.x = Double.MaxValue
        pMin.y = Double.MaxValue

        pMax.x = Double.MinValue
        pMax.y = Double.MinValue

        For Each item In mList
            Dim bd = item.Location().GetBoundingBox2()
            ' Both corners of each axis's 2D bounding box go to GetMaxBoundingBox together with
            ' the running pMin and pMax.
            FenreNexCommon.Geometry.FMMath.GetMaxBoundingBox(pMin, pMax, bd.Item(0))
            FenreNexCommon.Geometry.FMMath.GetMaxBoundingBox(pMin, pMax, bd.Item(1))
        Next

        Dim bdres = New MxDrawPointsClass()
        bdres.Add(pMin.x - 1800, pMin.y - 1800, 0)
        bdres.Add(pMax.x + 1800, pMax.y + 1800, 0)

        Return bdres
    End Function
    Public Function GetAllAxisLine() As List(Of FenreNexCommon.Geometry.CxLine)
        Dim result = New List(Of FenreNexCommon.Geometry.CxLine)()
        For Each item In mList
            result.Add(New FenreNexCommon.Geometry.CxLine(item.Location().GetStartPoint(), item.Location().GetEndPoint()))
        Next
        Return result
    End Function
    ''' <summary>
    ''' Matches the whole display name as stored; no trimming or name filtering is applied here,
    ''' unlike in the matching methods.
    ''' </summary>
    Public Function IsContains(name As String) As Boolean
        For Each ins In mList
            If name = ins.DisPlayName Then
                Return True
            End If
        Next

        Return False
    End Function
    ''' <summary>
    ''' aimAxisHandle's axes are the ones searched for crossings. Exact display names are tried
    ''' first; filtered names are tried only if that finds nothing. originPt and aimPt are written
    ''' only when True is returned. originPt receives the crossing found among aimAxisHandle's axes,
    ''' and aimPt receives the crossing of the same-named axes in this manager.
    ''' </summary>
    Public Function GetMovePt(ByVal aimAxisHandle As AxisManager, ByRef originPt As MxDrawPoint, ByRef aimPt As MxDrawPoint) As Boolean
        Dim aimAxisDimCol = aimAxisHandle.GetAxisDimCol(False)
        Dim originAxisDimCol = GetAxisDimCol(False)
        If (GetRealMovePt(originAxisDimCol, aimAxisDimCol, originPt, aimPt, False) = True) Then
            Return True
        End If

        aimAxisDimCol = aimAxisHandle.GetAxisDimCol(True)
        originAxisDimCol = GetAxisDimCol(True)
        If (GetRealMovePt(originAxisDimCol, aimAxisDimCol, originPt, aimPt, True) = True) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Takes each axis of List1 in turn and looks through every axis of the aim collection for one
    ''' that is not parallel (angle tolerance argument 1). That axis's name, filtered when asked,
    ''' must exist in the origin collection and not be in listKeys, and the two segments must
    ''' actually intersect. The first such pair sets crossPt, key and both angles and ends the
    ''' search.
    ''' </summary>
    Private Function GetCrossPt(aimAxisDimCol As Dictionary(Of String, List(Of XDbInstance.XInstanceAxis)),
                                orignAxisDimCol As Dictionary(Of String, List(Of XDbInstance.XInstanceAxis)),
                                List1 As List(Of XDbInstance.XInstanceAxis),
                                ByRef crossPt As MxDrawPoint,
                                ByRef key As String, listKeys As List(Of String), ByRef angle1 As Double, ByRef angle2 As Double, Optional IsFilterAxisDimText As Boolean = True) As Boolean
        For Each itemLine1 In List1
            Dim line1 = New FenreNexCommon.Geometry.CxLine(itemLine1.Location().GetStartPoint(), itemLine1.Location().GetEndPoint())
            For Each kvp In aimAxisDimCol
                For Each itemLine2 In kvp.Value
                    Dim line2 = New FenreNexCommon.Geometry.CxLine(itemLine2.Location().GetStartPoint(), itemLine2.Location().GetEndPoint())
                    If RaldaZa.MxBase.MxMath.GeometryMath.IsSameOrInverseAngle(line1.Angle, line2.Angle, 1) Then
                        Continue For
                    End If
                    ' The key is built the same way the origin dictionary was keyed, so
                    ' ContainsKey compares like with like.
                    Dim key1 = If(IsFilterAxisDimText, FillterAxisDimText(itemLine2.DisPlayName), itemLine2.DisPlayName)
                    If Not orignAxisDimCol.ContainsKey(key1) Then
                        Continue For
                    End If

                    If IsFilterAxisDimText Then
                        key = FillterAxisDimText(itemLine2.DisPlayName)
                    Else
                        key = itemLine2.DisPlayName
                    End If

                    If listKeys.Contains(key) Then
                        Continue For
                    End If

                    Dim d1 As MxDrawLine = line1.ToMxDrawLine()
                    Dim d2 As MxDrawLine = line2.ToMxDrawLine()

                    If RaldaZa.MxBase.MxMath.GeometryMath.IsEntityInserct(d1, d2) = False Then
                        Continue For
                    End If
                    crossPt = RaldaZa.MxBase.MxMath.GeometryMath.GetTwoLineIntersectPoint(line1.StartPt, line1.EndPt, line2.StartPt, line2.EndPt)
                    angle2 = line2.Angle
                    angle1 = line1.Angle
                    Return True
                Next
            Next
        Next

        Return False
    End Function
    ''' <summary>
    ''' For each name group on the aim side, finds one crossing pair, then looks up the origin axes
    ''' with the same names and matching angles and intersects them. Each success stores {aim
    ''' crossing, origin crossing} and marks both names used, so a name joins at most one pair.
    ''' </summary>
    Private Function GetRealMovePt(ByVal orignAxisDimCol As Dictionary(Of String, List(Of XDbInstance.XInstanceAxis)),
                                   ByVal aimAxisDimCol As Dictionary(Of String, List(Of XDbInstance.XInstanceAxis)),
                                   ByRef originPt As MxDrawPoint, ByRef aimPt As MxDrawPoint, ByVal isFilterText As Boolean) As Boolean

        Dim listKeys = New List(Of String)()
        Dim lists As List(Of MxDrawPoint()) = New List(Of MxDrawPoint())()
        For Each kvp In aimAxisDimCol
            Dim key = kvp.Key
            Dim angle1 As Double
            Dim angle2 As Double
            Dim aixsKey As String
            Dim line1 As XDbInstance.XInstanceAxis
            Dim line2 As XDbInstance.XInstanceAxis

            If listKeys.Contains(key) Then
                Continue For
            End If

            If isFilterText Then
                key = FillterAxisDimText(key)
            End If

            If Not orignAxisDimCol.ContainsKey(key) Then
                Continue For
            End If
            Dim cp As MxDrawPoint = Nothing
            aixsKey = Nothing
            If Not GetCrossPt(aimAxisDimCol, orignAxisDimCol, kvp.Value, cp, aixsKey, listKeys, angle1, angle2, IsFilterAxisDimText:=isFilterText) Then
                Continue For
            End If

            ' Angles come from the aim axes, so an origin axis is matched only if it has the same
            ' or reversed direction.
            line1 = GetAxisByKey(orignAxisDimCol, key, angle1)
            line2 = GetAxisByKey(orignAxisDimCol, aixsKey, angle2)

            If line1 Is Nothing OrElse line2 Is Nothing Then
                Continue For
            End If


            Dim oline1 = New FenreNexCommon.Geometry.CxLine(line1.Location().GetStartPoint(), line1.Location().GetEndPoint())
            Dim oline2 = New FenreNexCommon.Geometry.CxLine(line2.Location().GetStartPoint(), line2.Location().GetEndPoint())

            Dim scrossPt = RaldaZa.MxBase.MxMath.GeometryMath.GetTwoLineIntersectPoint(oline1.StartPt, oline1.EndPt, oline2.StartPt, oline2.EndPt)

            If scrossPt Is Nothing Then
                Continue For
            End If

            listKeys.Add(key)
            listKeys.Add(aixsKey)
            lists.Add(New MxDrawPoint() {cp, scrossPt})


            ' Collection stops once six pairs are gathered.
            If lists.Count > 5 Then
                Exit For
            End If
        Next

        If lists.Count = 0 Then
            Return False
        End If

        If lists.Count = 1 Then
            aimPt = lists(0)(1)
            originPt = lists(0)(0)
            Return True
        End If
        ' Pairs are grouped by how far the two crossings lie apart. Each group takes the first
        ' remaining pair and every other pair whose length is within 2 of it, removing them from
        ' lists until lists is empty. Lengths 100, 101, 250 and 100.5 give groups {100, 101,
        ' 100.5} and {250}.
        Dim coll = New Collection()

        Dim i As Integer = 0
        While i < lists.Count()
            Dim len1 = lists(i)(0).DistanceTo(lists(i)(1))
            Dim listPt As List(Of MxDrawPoint()) = New List(Of MxDrawPoint())()
            listPt.Add(lists(i))
            lists.RemoveAt(i)
            Dim j As Integer = 0
            While j < lists.Count()
                Dim len2 = lists(j)(0).DistanceTo(lists(j)(1))
                If Math.Abs(len1 - len2) < 2 Then
                    listPt.Add(lists(j))
                    lists.RemoveAt(j)
                Else
                    j += 1
                End If
            End While
            coll.Add(listPt)
        End While


        ' Picks the largest group, and on a tie the one formed first because the test is strict.
        ' Its first pair is returned. Collection indexes start at 1.
        Dim maxCount As Integer = 0
        Dim maxIndex As Integer = -1

        For i = 1 To coll.Count()
            Dim count = DirectCast(coll(i), List(Of MxDrawPoint())).Count
            If count > maxCount Then
                maxCount = count
                maxIndex = i
            End If
        Next

        Dim llist = DirectCast(coll(maxIndex), List(Of MxDrawPoint()))
        aimPt = llist(0)(1)
        originPt = llist(0)(0)


        Return True
    End Function
    ''' <summary>
    ''' Groups axes by display name, raw or filtered, and skips Nothing or empty names. Axes that
    ''' share a name end up in one list.
    ''' </summary>
    Private Function GetAxisDimCol(Optional isFilterAxisDimText As Boolean = True) As Dictionary(Of String, List(Of XDbInstance.XInstanceAxis))
        Dim result = New Dictionary(Of String, List(Of XDbInstance.XInstanceAxis))()

        For Each axisDim In mList
            If String.IsNullOrEmpty(axisDim.DisPlayName) Then
                Continue For
            End If
            Dim filterStr As String = Nothing
            Dim lstTemp = New List(Of XDbInstance.XInstanceAxis)()
            If isFilterAxisDimText Then
                filterStr = FillterAxisDimText(axisDim.DisPlayName)
            Else
                filterStr = axisDim.DisPlayName
            End If
            If Not result.ContainsKey(filterStr) Then
                lstTemp.Add(axisDim)
                result.Add(filterStr, lstTemp)
            Else
                result(filterStr).Add(axisDim)
            End If
        Next

        Return result
    End Function
    ''' <summary>
    ''' The character class matches anything other than letters, digits, the range '+' to '.' (which
    ''' takes in '+', ',', '-' and '.'), CJK ideographs and space. Text with no such character is
    ''' returned trimmed. Otherwise the piece after the first one is returned, so "(A)" splits into
    ''' "", "A", "" and yields "A".
    ''' </summary>
    Private Function FillterAxisDimText(ByVal text As String) As String
        text = text.Trim()
        Dim re = New System.Text.RegularExpressions.Regex("[^A-Za-z0-9+-\.\u4E00-\u9FA5\u0020]")
        If re.IsMatch(text) = False Then
            Return text
        End If
        Dim vec = re.Split(text)

        Return vec(1).Trim()
    End Function
    ''' <summary>
    ''' Returns the first axis under aimkey whose angle is the same as or opposite to angle, with
    ''' tolerance argument 1, or Nothing. aimkey must be a key of the dictionary; the callers check
    ''' this beforehand.
    ''' </summary>
    Private Function GetAxisByKey(orignAxisDimCol As Dictionary(Of String, List(Of XDbInstance.XInstanceAxis)), aimkey As String, angle As Double) As XDbInstance.XInstanceAxis
        For Each itemLine In orignAxisDimCol(aimkey)
            Dim ln = New FenreNexCommon.Geometry.CxLine(itemLine.Location().GetStartPoint(), itemLine.Location().GetEndPoint())
            If RaldaZa.MxBase.MxMath.GeometryMath.IsSameOrInverseAngle(ln.Angle, angle, 1) Then
                Return itemLine
            End If
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' Counts intersecting axis pairs taken from two different name groups, visiting each pair of
    ''' groups once. With groups {A}, {B} and {1}, where A and B each cross 1 but not each other,
    ''' the result is 2.
    ''' </summary>
    Private Function GetCrossPtNum(aimAxisDimCol As Dictionary(Of String, List(Of XDbInstance.XInstanceAxis))) As Integer
        Dim result As Integer = 0
        Dim i As Integer = 0
        While i < aimAxisDimCol.Count
            Dim List1 = aimAxisDimCol.Values.ToList()(i)
            For Each itemLine1 In List1
                Dim line1 = New FenreNexCommon.Geometry.CxLine(itemLine1.Location().GetStartPoint(), itemLine1.Location().GetEndPoint())
                Dim j As Integer = i + 1
                While j < aimAxisDimCol.Count
                    Dim List2 = aimAxisDimCol.Values.ToList()(j)
                    For Each itemLine2 In List2
                        Dim line2 = New FenreNexCommon.Geometry.CxLine(itemLine2.Location().GetStartPoint(), itemLine2.Location().GetEndPoint())
                        Dim tr1 = line1.ToMxDrawLine()
                        Dim tr2 = line2.ToMxDrawLine()
                        If RaldaZa.MxBase.MxMath.GeometryMath.IsEntityInserct(tr1, tr2) = False Then
                            Continue For
                        End If
                        result += 1
                    Next
                    j += 1
                End While
            Next
            i += 1
        End While

        Return result
    End Function
    ''' <summary>
    ''' Private, so instances come only from the factories. Creating the collections here lets
    ''' IsNull and the list queries run on a manager that received no axes.
    ''' </summary>
    Private Sub New()
        mList = New List(Of XDbInstance.XInstanceAxis)()
        RecoIds = New FenreNexCommon.CXObjIdSet()
        ListAxisIntervalDim = New List(Of XDbInstance.AxisIntervalDim)()
    End Sub
End Class
