' Pairs recognised column outlines ("edges") with their label texts ("dims") and turns each chosen
' pair into a Pole that is stored in a DataClass. A Group holds two cross-linked indexes of the
' candidates: each edge with the texts near it, and each text with the edges near it. The
' protected matching passes take pairs out of a group in a fixed priority: one-to-one counts,
' reuse of name/profile pairs already seen, layer preference, a leader line crossing exactly one
' edge, and finally the nearest distance. Each pass removes the paired items from both indexes, so
' later passes only see what is left. Helpers then read a pole's label text out of a block, and
' correct circle and rectangle sizes from nearby dimensions or from the drawing's zoom ratio.
#If Not _MxDrawNew_ Then
Imports RenraRio
Imports System.Text.RegularExpressions
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxGraphic
Imports BelneVia
Imports BelneVia.Geometry
Imports BelneVia.Box
Imports MxDrawXLib

Namespace CxFmLib
    Partial Public MustInherit Class BasePole
        Inherits RecoBase

        ''' <summary>
        ''' Tuning values for recognition, most of them in drawing units. Each field has a default
        ''' that a caller can override before matching starts.
        ''' </summary>
        Public Class RecoRuleParam
            ''' <summary>
            ''' 是否识别详图
            ''' </summary>
            ''' <remarks></remarks>
            Public IsRecoDetails As Boolean = True


            ''' <summary>
            ''' 是否识别绘制出标识线得边线（主要用于边线在墙中的独立柱）
            ''' </summary>
            Public IsRecoTagEageLine As Boolean = True
            ''' <summary>
            ''' 是否识别没有闭合的边线
            ''' </summary>
            ''' <remarks></remarks>
            Public IsRecoNoCloseEage As Boolean = False

            ''' <summary>
            ''' 是否识别多个同样的文字（联合者）
            ''' </summary>
            ''' <remarks></remarks>
            Public IsRecoMuiltText As Boolean = False

            Public IsRecoHatch As Boolean = False

            ''' <summary>
            ''' 如果根据这个方法判断 board 有核心筒，则认为是剪力墙，
            ''' 否则需要检查板是否有这种写字方法： 
            ''' 柱号 L**
            ''' 柱子尺寸 *** * *** 300*1300
            ''' 或  D3-11号ALS  350X1500
            ''' </summary>
            ''' <remarks></remarks>
            Public HasCoreWall As Boolean

            ''' <summary>
            ''' 分组之间的最大距离
            ''' </summary>
            ''' <remarks></remarks>
            Public SplitGroupDist As Double = 500

            Protected IsShadow As Boolean = True

            ''' <summary>
            ''' 标注距离中线的最大距离
            ''' </summary>
            Public DimlineMaxDist As Double = 20000

            ''' <summary>
            ''' 边的最小点数
            ''' </summary>
            Public EageMinPointNum As Integer = 4

            ''' <summary>
            ''' 边的最多点数
            ''' </summary>
            Public EageMaxPointNum As Double = 20

            ''' <summary>
            ''' 最小面积
            ''' </summary>
            Public EageMinArea As Double = 7800

            Public EageMinCircumference As Double = 1100

            ''' <summary>
            ''' 最大面积
            ''' </summary>
            Public EageMaxArea As Double = 2000000


            ''' <summary>
            ''' 边的最小长宽比
            ''' </summary>
            Public EageLengthWidthRatio As Double = 1

            ''' <summary>
            ''' 文字到多段线的最大距离
            ''' </summary>
            Public TextToEageMaxDist As Double = 1500

            Public IsGetCircle As Boolean

            '是否识别连接的字符标注
            Public IsGetConnectTextDim As Boolean

            Public IsGetNoCloseEage As Boolean

        End Class

        ''' <summary>
        ''' The matching passes below read RuleParam.TextToEageMaxDist from here as the largest
        ''' distance allowed between a text and an edge in a pairing.
        ''' </summary>
        Protected mRecoPointParam As ManagePointParam

        ''' <summary>
        ''' One cluster of candidate edges and texts, kept as two Microsoft.VisualBasic.Collection
        ''' indexes that mirror each other. Both are read by 1-based position, removed by position
        ''' or by the id's string key, and every removal shifts later items down by one. The loops
        ''' below therefore do not advance the position after a removal.
        ''' </summary>
        Protected Class Group
            ''' <summary>
            ''' 填充边集合，字典形式，key =  id ,value = eagetotext
            ''' </summary>
            ''' <remarks></remarks>
            Public EageTextsCol As Microsoft.VisualBasic.Collection

            ''' <summary>
            ''' 文字集合,字典形式,key = id,values = texttoeage
            ''' </summary>
            ''' <remarks></remarks>
            Public TextEagesCol As Microsoft.VisualBasic.Collection

            ''' <summary>
            ''' Both indexes start empty, so IsNull reports True until entries are added.
            ''' </summary>
            Sub New()
                EageTextsCol = New Microsoft.VisualBasic.Collection
                TextEagesCol = New Microsoft.VisualBasic.Collection
            End Sub


            ''' <summary>
            ''' 删除Text包含道Id
            ''' </summary>
            ''' <param name="Id"></param>
            ''' <param name="reListEage">return</param>
            ''' <remarks></remarks>
            Public Sub DeleteTextContainsId(ByVal Id As Long, Optional ByRef reListEage As List(Of PoleEage) = Nothing)
                ' Entries are keyed by the id's string form, so the same key removes the text's
                ' own entry in one step.
                Dim key As String = Id.ToString
                If TextEagesCol.Contains(key) Then
                    TextEagesCol.Remove(key)
                End If

                ' Walks every edge entry and detaches the text from it. An edge left with no texts
                ' is removed too, and is reported through reListEage when a list is supplied.
                Dim i As Integer = 1
                While i <= EageTextsCol.Count
                    Dim ETemp As BasePole.EageToText = CType(EageTextsCol.Item(i), BasePole.EageToText)
                    Dim ik As Integer = -1

                    For k = 0 To ETemp.ListText.Count - 1
                        If ETemp.ListText.Item(k).Id = Id Then
                            ik = k
                            Exit For
                        End If
                    Next

                    If ik <> -1 Then
                        ETemp.ListText.RemoveAt(ik)
                        If ETemp.ListText.Count = 0 Then
                            If reListEage IsNot Nothing Then
                                reListEage.Add(ETemp.Egae)
                            End If

                            ' Removing position i moves the next entry into i, so the loop
                            ' continues without incrementing.
                            EageTextsCol.Remove(i)
                            Continue While
                        End If
                    End If
                    i += 1
                End While
            End Sub


            ''' <summary>
            ''' Mirror of DeleteTextContainsId: drops the edge's own entry, then detaches the edge
            ''' from every text entry. A text left with no edges is removed and its PoleDim is
            ''' reported through reListDim.
            ''' </summary>
            Public Sub DeleteEageContainsId(ByVal Id As Long, Optional ByRef reListDim As List(Of PoleDim) = Nothing)
                Dim key As String = Id.ToString
                If EageTextsCol.Contains(key) Then
                    EageTextsCol.Remove(key)
                End If

                Dim i As Integer = 1
                While i <= TextEagesCol.Count
                    Dim ETemp As BasePole.TextToEage = CType(TextEagesCol.Item(i), BasePole.TextToEage)
                    Dim ik As Integer = -1

                    For k = 0 To ETemp.ListEage.Count - 1
                        If ETemp.ListEage.Item(k).Id = Id Then
                            ik = k
                            Exit For
                        End If
                    Next

                    If ik <> -1 Then
                        ETemp.ListEage.RemoveAt(ik)
                        If ETemp.ListEage.Count = 0 Then
                            If reListDim IsNot Nothing Then
                                reListDim.Add(ETemp.PoleDim)
                            End If

                            TextEagesCol.Remove(i)
                            Continue While
                        End If
                    End If
                    i += 1
                End While
            End Sub

            ''' <summary>
            ''' True as soon as either index is empty. A group with only edges or only texts can no
            ''' longer yield a pair, so callers treat it as finished.
            ''' </summary>
            Public ReadOnly Property IsNull() As Boolean
                Get
                    If Me.EageTextsCol.Count = 0 OrElse Me.TextEagesCol.Count = 0 Then
                        Return True
                    End If
                    Return False
                End Get
            End Property


            ''' <summary>
            ''' 删除同样包含集合中被包含的边
            ''' </summary>
            ''' <remarks></remarks>
            Public Function DeleteContainsEage() As List(Of Long)
                ' Compares each pair of edges once (j starts at i + 1). Whenever
                ' PolylineUtil.IsContains holds with one profile as the first argument and the
                ' other as the second, the one passed first is removed from both indexes, and its
                ' id is added to the returned list.
                Dim i As Integer = 1
                Dim reCol As New List(Of Long)
                While i <= EageTextsCol.Count
                    Dim ETemp As BasePole.EageToText = CType(EageTextsCol.Item(i), BasePole.EageToText)
                    Dim j As Integer = i + 1
                    Dim IsContains As Boolean = False

                    While j <= EageTextsCol.Count
                        Dim ETemp1 As BasePole.EageToText = CType(EageTextsCol.Item(j), BasePole.EageToText)
                        If PolylineUtil.IsContains(ETemp.Egae.Profile, ETemp1.Egae.Profile) Then
                            IsContains = True
                            Exit While
                        ElseIf PolylineUtil.IsContains(ETemp1.Egae.Profile, ETemp.Egae.Profile) Then
                            ' The later edge is removed by position, so j is not advanced.
                            ' DeleteEageContainsId then finds no keyed entry left and only
                            ' detaches the edge from the texts.
                            EageTextsCol.Remove(j)
                            DeleteEageContainsId(ETemp1.Egae.Id)
                            reCol.Add(ETemp1.Egae.Id)
                        Else
                            j += 1
                        End If
                    End While



                    ' Entry i was the first argument of a true test, so it is removed and the same
                    ' position is examined again with the next entry.
                    If IsContains Then
                        EageTextsCol.Remove(i)
                        DeleteEageContainsId(ETemp.Egae.Id)
                        reCol.Add(ETemp.Egae.Id)
                    Else
                        i += 1
                    End If
                End While

                Return reCol
            End Function

            ''' <summary>
            ''' 删除同样包含集合中包含的边
            ''' </summary>
            ''' <remarks></remarks>
            Public Function DeleteContainedEage() As List(Of Long)
                ' Same walk as DeleteContainsEage with the roles swapped: of two profiles in an
                ' IsContains relation, the one passed second is removed. Removed ids are returned.
                Dim i As Integer = 1
                Dim reCol As New List(Of Long)
                While i <= EageTextsCol.Count
                    Dim ETemp As BasePole.EageToText = CType(EageTextsCol.Item(i), BasePole.EageToText)
                    Dim j As Integer = i + 1
                    Dim IsContains As Boolean = False

                    While j <= EageTextsCol.Count
                        Dim ETemp1 As BasePole.EageToText = CType(EageTextsCol.Item(j), BasePole.EageToText)
                        If PolylineUtil.IsContains(ETemp.Egae.Profile, ETemp1.Egae.Profile) Then
                            EageTextsCol.Remove(j)
                            DeleteEageContainsId(ETemp1.Egae.Id)
                            reCol.Add(ETemp1.Egae.Id)
                        ElseIf PolylineUtil.IsContains(ETemp1.Egae.Profile, ETemp.Egae.Profile) Then
                            IsContains = True
                            Exit While
                        Else
                            j += 1
                        End If
                    End While

                    If IsContains Then
                        EageTextsCol.Remove(i)
                        DeleteEageContainsId(ETemp.Egae.Id)
                        reCol.Add(ETemp.Egae.Id)
                    Else
                        i += 1
                    End If
                End While

                Return reCol
            End Function


            ''' <summary>
            ''' 删除相交的轮廓
            ''' </summary>
            ''' <remarks></remarks>
            Public Function DeleteInserctAall() As List(Of Long)
                Dim reCol As New List(Of Long)
                ' With fewer than three edges nothing is removed. The rule below needs one edge to
                ' cross at least two others.
                If EageTextsCol.Count < 3 Then
                    Return reCol
                End If


                Dim i As Integer = 1
                ' Counts how many other current edges each edge intersects, and removes an edge
                ' that crosses more than one. Counts are recomputed against the shrinking
                ' collection. Example: A crosses B and C, while B and C only cross A. A's count is
                ' 2, so A is removed, and B and C then count 0 and stay.
                While i <= EageTextsCol.Count
                    Dim ETemp As BasePole.EageToText = CType(EageTextsCol.Item(i), BasePole.EageToText)
                    Dim j As Integer = 1
                    Dim Count As Integer = 0

                    While j <= EageTextsCol.Count
                        If i = j Then
                            j += 1
                            Continue While
                        End If
                        Dim ETemp1 As BasePole.EageToText = CType(EageTextsCol.Item(j), BasePole.EageToText)
                        If GeometryMath.IsEntityInserct(ETemp.Egae.Profile, ETemp1.Egae.Profile) Then
                            Count += 1
                        End If

                        j += 1
                    End While

                    ' After removal the next edge slides into position i, so i is kept.
                    If Count > 1 Then
                        EageTextsCol.Remove(i)
                        DeleteEageContainsId(ETemp.Egae.Id)
                        reCol.Add(ETemp.Egae.Id)
                    Else
                        i += 1
                    End If
                End While

                Return reCol

            End Function


            ''' <summary>
            ''' The argument is a regular expression pattern, matched against each edge's layer
            ''' name.
            ''' </summary>
            Public Function GetCountByLayer(ByVal layers As String) As Integer
                Dim layerRegex As New Regex(layers)
                Dim count As Integer = 0
                For Each tempEageToText In EageTextsCol
                    If (layerRegex.IsMatch(CType(tempEageToText, EageToText).Egae.Layer)) Then
                        count += 1
                    End If
                Next
                Return count
            End Function

            ''' <summary>
            ''' Counts the edges whose layer is known to the given CalLayerColor.
            ''' GetLayerPriorityByGroups compares this count with the number of texts.
            ''' </summary>
            Public Function GetContainEageLayerCount(ByVal layerColor As CalLayerColor) As Integer
                Dim count As Integer = 0
                For Each tempEageToText In EageTextsCol
                    If (layerColor.IsContainsLayer(CType(tempEageToText, EageToText).Egae.Layer)) Then
                        count += 1
                    End If
                Next
                Return count
            End Function

            ''' <summary>
            ''' Finds the edge with the greatest GetLength2 and removes it through
            ''' DeleteEageContainsId. On an empty group the id stays -1, that id is still passed to
            ''' DeleteEageContainsId, and -1 is returned.
            ''' </summary>
            Public Function DeleteMaxEage() As Long
                Dim maxLength As Double = Double.MinValue
                Dim id As Long = -1
                Dim count = EageTextsCol.Count
                For i As Integer = 1 To count
                    Dim eageItem As EageToText = CType(EageTextsCol.Item(i), EageToText)
                    Dim length = eageItem.Egae.Profile.GetLength2()
                    If (length > maxLength) Then
                        maxLength = length
                        id = eageItem.Egae.Id
                    End If
                Next
                DeleteEageContainsId(id)
                Return id
            End Function

            ''' <summary>
            ''' True only if every text has a leader line. An empty text index also gives True.
            ''' </summary>
            Public Function IsAllHasDimCurve() As Boolean
                For Each tempTextToEage In TextEagesCol
                    Dim textItem As TextToEage = CType(tempTextToEage, TextToEage)
                    If (textItem.PoleDim.DimLine Is Nothing) Then
                        Return False
                    End If
                Next
                Return True
            End Function

            ''' <summary>
            ''' True only if no text has a leader line. As with IsAllHasDimCurve, an empty text
            ''' index gives True, so both can be True at once.
            ''' </summary>
            Public Function IsAllNoDimCurve() As Boolean
                For Each tempTextToEage In TextEagesCol
                    Dim textItem As TextToEage = CType(tempTextToEage, TextToEage)
                    If (textItem.PoleDim.DimLine IsNot Nothing) Then
                        Return False
                    End If
                Next
                Return True
            End Function

            ''' <summary>
            ''' A point counts as on the curve when its closest point on the curve is less than 1
            ''' drawing unit away.
            ''' </summary>
            Private Function IsPtOnCurve(ByVal curve As MxDrawCurve, ByVal pt As MxDrawPoint) As Boolean
                Dim pt1 = curve.GetClosestPointTo2(pt, False)
                Dim dist = pt.DistanceTo(pt1)
                If dist < 1 Then
                    Return True
                End If
                Return False
            End Function

            ''' <summary>
            ''' Tells whether the segment pt1-pt2 lies on some other polyline edge of the group:
            ''' both end points must be within 1 unit of it. The edge at position index is skipped
            ''' so a segment is not matched against its own outline. Edges that are not polylines
            ''' are ignored.
            ''' </summary>
            Public Function IsLineOnPolyline(ByVal pt1 As MxDrawPoint, ByVal pt2 As MxDrawPoint, ByVal index As Integer) As Boolean
                Dim count = EageTextsCol.Count
                For i As Integer = 1 To count
                    If (index = i) Then
                        Continue For
                    End If
                    Dim eageItem = CType(EageTextsCol.Item(i), EageToText)
                    If (TypeOf (eageItem.Egae.Profile) Is MxDrawPolyline) Then
                        Dim curve As MxDrawCurve = CType(eageItem.Egae.Profile, MxDrawCurve)
                        If (IsPtOnCurve(curve, pt1) AndAlso IsPtOnCurve(curve, pt2)) Then
                            Return True
                        End If
                    End If
                Next
                Return False
            End Function

            ''' <summary>
            ''' Finds polyline edges with exactly five points whose segments lie on other edges, and
            ''' treats those edges as core walls. Their profiles are appended to listEage and the
            ''' edges are removed from the group. The method returns True on every path.
            ''' </summary>
            Public Function DeleteCoreWall(ByRef listEage As List(Of MxDrawCurve), ByRef listDimBlo As List(Of MxDrawBlockReference)) As Boolean
                Dim i As Integer = 1
                Dim listIndex As New List(Of Integer)
                While Not (i > EageTextsCol.Count)
                    Dim ETemp As BasePole.EageToText = CType(EageTextsCol.Item(i), BasePole.EageToText)
                    Dim ply = TryCast(ETemp.Egae.Profile, MxDrawPolyline)
                    If (ply Is Nothing) Then
                        i += 1
                        Continue While
                    End If

                    Dim points = PolylineUtil.ToPoints(ply)
                    ' Five points give four segments, k = 0 to 3, so only four-sided closed
                    ' outlines are examined.
                    If (points.Count <> 5) Then
                        i += 1
                        Continue While
                    End If
                    Dim listParralPt As New List(Of MxDrawPoint)
                    For k = 0 To points.Count - 2
                        If (IsLineOnPolyline(points.Item(k), points.Item(k + 1), i)) Then
                            listParralPt.Add(points.Item(k))
                            listParralPt.Add(points.Item(k + 1))
                        End If
                    Next

                    ' Exactly two shared segments give four points. They qualify only when those
                    ' two segments are parallel within 0.001, that is, the outline touches other
                    ' edges on two opposite sides.
                    If (listParralPt.Count = 4) Then
                        If (GeometryMath.IsParallel(listParralPt.Item(0), listParralPt.Item(1), listParralPt.Item(2), listParralPt.Item(3), 0.001, False)) Then
                            listIndex.Add(i)
                        End If
                    End If
                    i += 1
                End While

                ' Positions are removed from highest to lowest so each removal leaves the pending
                ' lower positions valid. Example: [2, 5] removes 5 first, then 2.
                listIndex.Sort()
                listIndex.Reverse()

                Dim listDel As New List(Of MxDrawCurve)
                For Each tempIndex In listIndex
                    Dim ETemp As BasePole.EageToText = CType(EageTextsCol.Item(tempIndex), BasePole.EageToText)
                    listEage.Add(CType(ETemp.Egae.Profile, MxDrawCurve))
                    EageTextsCol.Remove(tempIndex)
                    Dim id = ETemp.Egae.Id
                    DeleteEageContainsId(id)
                Next
                Return True
            End Function
        End Class

        ''' <summary>
        ''' 边，key = Id, value = ListText
        ''' </summary>
        ''' <remarks></remarks>
        Public Class EageToText
            ''' <summary>
            ''' The edge side of a Group entry: one outline and the label texts that are candidates
            ''' for it.
            ''' </summary>
            Public Egae As PoleEage
            Public ListText As List(Of PoleDim)

            Sub New()
                ListText = New List(Of PoleDim)
            End Sub

        End Class

        ''' <summary>
        ''' 文字，key = Id; ListEage
        ''' </summary>
        ''' <remarks></remarks>
        Public Class TextToEage
            ''' <summary>
            ''' The text side of a Group entry: one label and the edges that are candidates for it.
            ''' </summary>
            Public Property PoleDim As PoleDim

            Public Property ListEage As List(Of PoleEage)

            Sub New()
                ListEage = New List(Of PoleEage)
            End Sub

            ''' <summary>
            ''' 获取文字中心点
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function GetTextCenterPt() As MxDrawPoint
                ' With a leader line, the reference point is the midpoint of that line by length,
                ' not the text itself, so distance matching measures from the leader's middle.
                If Me.PoleDim.DimLine Is Nothing Then
                    Return GraphicParameter.GetTextCenterPt(Me.PoleDim.Text)
                Else
                    Return Me.PoleDim.DimLine.GetPointAtDist2(Me.PoleDim.DimLine.GetLength2 / 2)
                End If
            End Function
        End Class

        ''' <summary>
        ''' 数据类
        ''' </summary>
        Public Class DataClass
            ''' <summary>
            ''' 数据
            ''' </summary>
            ''' <remarks></remarks>
            Public mDataList As List(Of Pole) = New List(Of Pole)

            ''' <summary>
            ''' Collects the layers of all accepted poles. GetLayerPriorityByGroup builds its layer
            ''' pattern from it, and GetContainEageLayerCount counts against it.
            ''' </summary>
            Public Property LayerColor As New CalLayerColor

            ''' <summary>
            ''' Records an accepted pole: its layer, both ids, its result list entry, the tagging of
            ''' its recognised ids in the drawing, and, for polyline outlines, its name/profile pair
            ''' used by GetMappingReced.
            ''' </summary>
            Public Sub AddPole(ByVal pole As Pole)
                If Not pole.PoleEage.Layer Is Nothing Then
                    Me.LayerColor.AddLayer(pole.PoleEage.Layer)
                End If

                ' Both the text id and the edge id go into the same AddIds set.
                Me.AddIds.Add(pole.PoleDim.Id)
                Me.AddIds.Add(pole.PoleEage.Id)

                Me.mDataList.Add(pole)

                ' Marks the text's recognised entities as tagged, so later recognition can tell
                ' they are already in use.
                GraphicFilterTagged.SetTagged(PubModule.m_DbM.CptCadObj, TagedAC5210, ETaggedType.Pole, pole.PoleDim.RecoedIds)

                ' Circles end here. Any other geometry is cast to MxDrawPolyline below, so it must
                ' be a polyline or the cast fails.
                If TypeOf (pole.Geometry.mEntity) Is MxDrawCircle Then
                    Exit Sub
                End If

                ' Stores the outline under the text's name, so later texts with the same name can
                ' be matched to an identical outline.
                Me.AddSymble(pole.PoleDim.Name, CType(pole.Geometry.mEntity, MxDrawPolyline))
            End Sub

            Public Property NoNameEages As New List(Of PoleEage)

            Public Sub AddSymble(ByVal name As String, ByVal profile As MxDrawPolyline)
                ' An existing name has its list cleared first, so each name keeps only the latest
                ' profile.
                If (mDic.ContainsKey(name)) Then
                    mDic(name).Clear()
                    mDic(name).Add(profile)
                Else
                    Dim col As New List(Of MxDrawPolyline)
                    col.Add(profile)
                    mDic.Add(name, col)
                End If
            End Sub

            ''' <summary>
            ''' Maps a pole name to the profiles accepted for it. AddSymble writes it and IsContains
            ''' reads it.
            ''' </summary>
            Private mDic As New Dictionary(Of String, List(Of MxDrawPolyline))

            ''' <summary>
            ''' True when an outline with the same shape (PolylineUtil.IsSameClosedPolyline) was
            ''' already accepted under this name. An unknown name gives False.
            ''' </summary>
            Public Function IsContains(ByVal name As String, ByVal profile As MxDrawPolyline) As Boolean
                If Not mDic.ContainsKey(name) Then
                    Return False
                End If

                For Each tempProfile In mDic(name)
                    If PolylineUtil.IsSameClosedPolyline(profile, tempProfile) Then
                        Return True
                    End If

                Next

                Return False
            End Function

            ''' <summary>
            ''' Empty when created. Nothing in this class adds to it.
            ''' </summary>
            Public Property DeleteIds As New HashSet(Of Long)

            Public Property AddIds As New HashSet(Of Long)

        End Class


        ''' <summary>
        ''' 标注类
        ''' </summary>
        ''' <remarks></remarks>
        Private Class DimClass
            ''' <summary>
            ''' 第一个交点
            ''' </summary>
            ''' <remarks></remarks>
            Public Property XLine1Point() As MxDrawPoint

            ''' <summary>
            ''' 第二个交点
            ''' </summary>
            ''' <remarks></remarks>
            Public Property XLine2Point() As MxDrawPoint

            ''' <summary>
            ''' 标注线上的点
            ''' </summary>
            ''' <remarks></remarks>
            Public Property DimLinePoint() As MxDrawPoint

            ''' <summary>
            ''' 标注距离
            ''' </summary>
            ''' <remarks></remarks>
            Public Property DimDist() As Double


            ''' <summary>
            ''' Direction from the end of a dimension-line piece to the first extension point, or -1
            ''' when no such piece is found.
            ''' </summary>
            Public Property Angle() As Double

            Public Property IsNull() As Boolean

            ''' <summary>
            ''' Reads a dimension's text and its geometry. Text that is not numeric, or any
            ''' exception while reading, leaves IsNull = True, and the rest of the properties should
            ''' not be used.
            ''' </summary>
            Public Sub New(ByVal pDim As MxDrawDimension)
                Me.IsNull = False
                Try
                    Dim strContain As String = GraphicParameter.GetDimensionText(pDim)

                    ' A text such as "600" passes here. A text with letters or units fails and
                    ' marks the object empty.
                    If Not IsNumeric(strContain) Then
                        Me.IsNull = True
                        Exit Sub
                    End If

                    ' CType rounds a numeric string to the nearest Integer, so fractional text
                    ' loses its decimals.
                    Me.DimDist = CType(strContain, Integer)

                    ' Only aligned and rotated dimensions supply the extension points and the
                    ' dimension-line point. For other kinds these stay Nothing.
                    If TypeOf (pDim) Is MxDrawDimAligned Then
                        Dim pDimAligned As MxDrawDimAligned = CType(pDim, MxDrawDimAligned)
                        Me.XLine1Point = pDimAligned.XLine1Point
                        Me.XLine2Point = pDimAligned.XLine2Point
                        Me.DimLinePoint = pDimAligned.DimLinePoint

                    ElseIf TypeOf (pDim) Is MxDrawDimRotated Then
                        Dim RotatedPDim As MxDrawDimRotated = CType(pDim, MxDrawDimRotated)
                        Me.XLine1Point = RotatedPDim.XLine1Point
                        Me.XLine2Point = RotatedPDim.XLine2Point
                        Me.DimLinePoint = RotatedPDim.DimLinePoint
                    End If

                    ' Must run after the points are set, because GetAngle searches for XLine1Point
                    ' on the exploded lines.
                    Me.Angle = GetAngle(pDim)
                Catch ex As Exception
                    Me.IsNull = True
                End Try

            End Sub


            ''' <summary>
            ''' Same as the single-argument constructor, then moves both extension points onto the
            ''' line pt1-pt2 by dropping a perpendicular. This lets them be compared with the edge
            ''' being checked.
            ''' </summary>
            Public Sub New(ByVal pDim As MxDrawDimension, ByVal pt1 As MxDrawPoint, ByVal pt2 As MxDrawPoint)
                Me.New(pDim)

                If Me.IsNull Then
                    Exit Sub
                End If

                Me.XLine1Point = GeometryMath.GetPedalPoint(Me.XLine1Point, pt1, pt2)
                Me.XLine2Point = GeometryMath.GetPedalPoint(Me.XLine2Point, pt1, pt2)

            End Sub


            ''' <summary>
            ''' Explodes the dimension and finds the first line that passes through XLine1Point
            ''' within 1 unit. It returns the angle from that line's nearer end to XLine1Point, or
            ''' -1 when no line qualifies.
            ''' </summary>
            Private Function GetAngle(ByVal pDim As MxDrawDimension) As Double
                Dim dims As MxDrawEntity() = GraphicParameter.ExplodeEntity(pDim, False)
                For Each tempEntity In dims
                    If Not TypeOf tempEntity Is MxDrawLine Then
                        Continue For
                    End If

                    Dim tempLine As MxDrawLine = CType(tempEntity, MxDrawLine)
                    If GeometryMath.IsPointOnLine(Me.XLine1Point, tempLine.StartPoint, tempLine.EndPoint, True, 1) Then
                        Dim dimPoint As MxDrawPoint
                        ' The nearer end is taken so the angle has a stable direction, whichever
                        ' way the line was drawn.
                        If Me.XLine1Point.DistanceTo(tempLine.StartPoint) < Me.XLine1Point.DistanceTo(tempLine.EndPoint) Then
                            dimPoint = tempLine.StartPoint
                        Else
                            dimPoint = tempLine.EndPoint
                        End If

                        Return GeometryMath.GetLineAngle(dimPoint, Me.XLine1Point)
                    End If

                Next

                Return -1
            End Function

            ''' <summary>
            ''' A dimension counts as real when its text matches the measured distance between the
            ''' extension points within 1 unit. Example: text 600 with points 600.4 apart is real;
            ''' text 600 with points 300 apart is not.
            ''' </summary>
            Public Function IsReal() As Boolean
                Dim dist = Me.XLine1Point.DistanceTo(Me.XLine2Point)
                If Math.Abs(Me.DimDist - dist) < 1 Then
                    Return True
                End If

                Return False
            End Function


            ''' <summary>
            ''' Angle from the dimension-line point to its foot on the line pt1-pt2, which shows on
            ''' which side of that line the dimension sits.
            ''' </summary>
            Public Function GetAngle(ByVal pt1 As MxDrawPoint, ByVal pt2 As MxDrawPoint) As Double
                Dim dimPoint = GeometryMath.GetPedalPoint(Me.DimLinePoint, pt1, pt2)
                Return GeometryMath.GetLineAngle(Me.DimLinePoint, dimPoint)
            End Function
        End Class

        ''' <summary>
        ''' The class is MustInherit, so this constructor only runs from derived classes.
        ''' </summary>
        Protected Sub New()

        End Sub

        ''' <summary>
        ''' Builds a PoleDim from a block: takes the block's first text that passes both filters,
        ''' then tries to attach up to two connected lines from the block as its leader.
        ''' </summary>
        Protected Function GetPoleDimByBlockMi(ByVal block As MxDrawBlockReference) As PoleDim
            Dim dim1 As MxDrawText = Nothing
            Dim listLine As New List(Of MxDrawLine)
            Dim reBuf As MxDrawResbuf = block.Explode

            For i As Integer = 0 To reBuf.Count - 1
                ' Each exploded piece is cloned and the exploded original is erased, so the
                ' explode leaves nothing behind and only the clones are used.
                Dim tempEntity As MxDrawEntity = CType(reBuf.AtObject(i).Clone, MxDrawEntity)
                reBuf.AtObject(i).Erase()
                If TypeOf (tempEntity) Is MxDrawText Then
                    ' Only the first accepted text is used. Later texts in the block are skipped.
                    If dim1 IsNot Nothing Then
                        Continue For
                    End If

                    Dim pDimText As MxDrawText = CType(tempEntity, MxDrawText)
                    ' A text must pass mFilterClass and then be accepted by
                    ' mSameTextEntityCalss.AddText. If AddText rejects it, the next text is tried.
                    If Not Me.mFilterClass.Contains(pDimText.TextString) Then
                        Continue For
                    End If
                    If Not Me.mSameTextEntityCalss.AddText(pDimText) Then
                        Continue For
                    End If
                    dim1 = CType(tempEntity, MxDrawText)
                ElseIf TypeOf (tempEntity) Is MxDrawLine Then
                    Dim lLine As MxDrawLine = CType(tempEntity, MxDrawLine)

                    listLine.Add(lLine)

                End If
            Next

            ' A block with no accepted text yields Nothing.
            If dim1 Is Nothing Then
                Return Nothing
            End If

            Dim pDimText1 As MxDrawText = CType(dim1.Clone, MxDrawText)
            Dim pDim As New PoleDim(pDimText1)

            Dim textPoint As MxDrawPoint = GraphicParameter.GetTextCenterPt(pDimText1)
            ' The probe line goes through the text center at the text rotation plus 90 degrees, so
            ' it runs across the text's baseline. Its extent comes from GetPedalLine with 600 and
            ' 600.
            Dim textRadian = GeometryMath.AddRadian(pDimText1.Rotation, Math.PI * 0.5)
            Dim pts = GeometryMath.GetPedalLine(textPoint, textRadian, 600, 600)
            Dim polyline As New MxDrawPolyline
            Dim j As Integer = 0
            While j < listLine.Count
                Dim ltemp As MxDrawLine = listLine.Item(j)
                ' The first block line that crosses the probe within 1 unit becomes the start of
                ' the leader and is removed from the list, so it cannot be added twice.
                If GeometryMath.IsTwoLineIntersect(ltemp.StartPoint, ltemp.EndPoint, pts(0), pts(1), False, False, 1) Then
                    PolylineUtil.AddLineOnEnd(ltemp, polyline, 2)
                    listLine.RemoveAt(j)
                    Exit While
                End If
                j = j + 1
            End While

            ' Without a crossing line the PoleDim is returned with no DimLine. Later matching then
            ' uses the text center instead.
            If polyline.NumVerts = 0 Then
                Return pDim
            End If

            ' Appends the first remaining line whose start or end lies within 2 units of either
            ' end of the leader. The leader therefore has at most two segments.
            j = 0
            While j < listLine.Count
                Dim ltemp As MxDrawLine = listLine.Item(j)
                If ltemp.StartPoint.IsEqualTo(polyline.GetStartPoint, 2) OrElse ltemp.StartPoint.IsEqualTo(polyline.GetEndPoint(), 2) Then
                    PolylineUtil.AddLineOnEnd(ltemp, polyline, 2)
                    Exit While

                ElseIf ltemp.EndPoint.IsEqualTo(polyline.GetStartPoint(), 2) OrElse ltemp.EndPoint.IsEqualTo(polyline.GetEndPoint(), 2) Then
                    PolylineUtil.AddLineOnEnd(ltemp, polyline, 2)
                    Exit While
                End If
                j = j + 1
            End While

            pDim.DimLine = polyline
            Return pDim

        End Function

        ''' <summary>
        ''' 根据识别数量，判断是否是1：1
        ''' </summary>
        ''' <param name="pGroup"></param>
        ''' <remarks></remarks>
        Protected Sub Get1To1ByGroup(ByRef pGroup As BasePole.Group, ByRef pDataClass As BasePole.DataClass)
            ' First pass: each edge with exactly one candidate text becomes a pole, tagged with
            ' recognition-way value 1.
            Dim i1 As Integer = 1
            While i1 <= pGroup.EageTextsCol.Count
                Dim tempEageToText As BasePole.EageToText = CType(pGroup.EageTextsCol.Item(i1), BasePole.EageToText)

                ' Edges with several or no texts are left for the later passes.
                If tempEageToText.ListText.Count <> 1 Then
                    i1 = i1 + 1
                    Continue While
                End If

                Dim ptext = tempEageToText.ListText.Item(0)

                Dim pPole As Pole = New Pole(tempEageToText.Egae, ptext)


                pPole.AddPoleProRecoWay(tempEageToText.Egae.PoleProRecoWay, ptext.DimRecoWay, 1)

                pDataClass.AddPole(pPole)

                ' The edge is removed by position and then detached from all texts. Removing the
                ' text can also remove other edges that had only that text, so the position is not
                ' advanced.
                pGroup.EageTextsCol.Remove(i1)
                pGroup.DeleteEageContainsId(tempEageToText.Egae.Id)
                pGroup.DeleteTextContainsId(ptext.Id)

            End While

            i1 = 1
            ' Second pass: each text with exactly one remaining candidate edge becomes a pole,
            ' tagged 2.
            While i1 <= pGroup.TextEagesCol.Count
                Dim temp As TextToEage = CType(pGroup.TextEagesCol.Item(i1), TextToEage)

                If temp.ListEage.Count <> 1 Then
                    i1 = i1 + 1
                    Continue While
                End If

                Dim peage = temp.ListEage.Item(0)


                Dim pPole As Pole = New Pole(peage, temp.PoleDim)
                pPole.AddPoleProRecoWay(peage.PoleProRecoWay, temp.PoleDim.DimRecoWay, 2)
                pDataClass.AddPole(pPole)

                pGroup.TextEagesCol.Remove(i1)
                pGroup.DeleteEageContainsId(peage.Id)
                pGroup.DeleteTextContainsId(temp.PoleDim.Id)

            End While

            ' Third pass: each remaining text is paired with the edge whose outline is closest to
            ' the text's reference point, tagged 5. There is no distance limit, and only the two
            ' matched entries are removed.
            i1 = 1
            While i1 <= pGroup.TextEagesCol.Count
                Dim textItem = CType(pGroup.TextEagesCol.Item(i1), TextToEage)
                Dim textCenter = textItem.GetTextCenterPt()

                Dim minDist = Double.MaxValue
                Dim index = -1

                For j As Integer = 1 To pGroup.EageTextsCol.Count
                    Dim eageItem = CType(pGroup.EageTextsCol.Item(j), EageToText)
                    Dim pt = eageItem.Egae.Profile.GetClosestPointTo2(textCenter, False)
                    Dim dist = textCenter.DistanceTo(pt)

                    If (minDist > dist) Then
                        minDist = dist
                        index = j
                    End If
                Next

                ' No edge left: the rest of the texts stay in the group.
                If (index = -1) Then
                    Return
                End If

                Dim eageTextToEage = CType(pGroup.EageTextsCol.Item(index), EageToText)
                pGroup.EageTextsCol.Remove(index)

                Dim newPole = New Pole(eageTextToEage.Egae, textItem.PoleDim)
                newPole.AddPoleProRecoWay(eageTextToEage.Egae.PoleProRecoWay, textItem.PoleDim.DimRecoWay, 5)
                pDataClass.AddPole(newPole)

                pGroup.TextEagesCol.Remove(i1)
            End While


        End Sub


        ''' <summary>
        ''' 根据识别数量，判断是否是1：1
        ''' </summary>
        ''' <param name="dataCol"></param>
        ''' <remarks></remarks>
        Protected Sub Get1To1ByGroups(ByRef dataCol As Collection, ByRef pDataClass As BasePole.DataClass, ByVal isReal1To1 As Boolean)
            ' Runs Get1To1ByGroup on every group with as many edges as texts. When isReal1To1 is
            ' set, only groups with exactly one edge qualify.
            Dim i As Integer = 1
            While i <= dataCol.Count
                Dim tempGroup As BasePole.Group = CType(dataCol.Item(i), BasePole.Group)
                If (isReal1To1) Then
                    If (tempGroup.EageTextsCol.Count <> 1) Then
                        i += 1
                        Continue While
                    End If
                End If

                ' Groups with unequal counts are left in dataCol for other passes.
                If tempGroup.EageTextsCol.Count <> tempGroup.TextEagesCol.Count Then
                    i = i + 1
                    Continue While
                End If

                Get1To1ByGroup(tempGroup, pDataClass)

                ' A processed group leaves dataCol even if some of its entries could not be
                ' paired.
                dataCol.Remove(i)

            End While
        End Sub

        ''' <summary>
        ''' 获取优先级的柱
        ''' </summary>
        ''' <param name="dataCol"></param>
        ''' <param name="pDataClass"></param>
        ''' <remarks></remarks>
        Protected Sub GetLayerPriorityByGroups(ByVal dataCol As Collection, ByRef pDataClass As BasePole.DataClass, Optional ByVal isEqualCount As Boolean = True)
            ' Applies GetLayerPriorityByGroup to groups and drops the groups that end up empty.
            Dim i As Integer = 1
            While i <= dataCol.Count
                Dim tempGroup As BasePole.Group = CType(dataCol.Item(i), BasePole.Group)

                ' With isEqualCount, a group qualifies only when the number of its edges on known
                ' pole layers equals its number of texts.
                If (isEqualCount) Then
                    If (tempGroup.GetContainEageLayerCount(pDataClass.LayerColor) <> tempGroup.TextEagesCol.Count) Then
                        i += 1
                        Continue While
                    End If
                End If

                GetLayerPriorityByGroup(tempGroup, pDataClass)

                ' Removal shifts the next group into i, so i only advances for groups that still
                ' hold items.
                If (tempGroup.IsNull()) Then
                    dataCol.Remove(i)
                Else
                    i += 1
                End If


            End While
        End Sub

        ''' <summary>
        ''' Prefers edges on layers already used by accepted poles. A text with exactly one such
        ''' edge is paired first, then the rest are matched by position when the counts agree.
        ''' </summary>
        Protected Sub GetLayerPriorityByGroup(ByVal pGroup As BasePole.Group, ByRef pDataClass As BasePole.DataClass)
            If (pGroup.IsNull()) Then
                Return
            End If
            Dim layers = pDataClass.LayerColor.GetLayer()
            If (layers Is Nothing OrElse layers = "") Then
                Return
            End If

            ' Three constant strings are removed from the layer pattern before it is compiled into
            ' a regular expression.
            layers = layers.Replace(CMDRECCW.Text1126, "")
            layers = layers.Replace(CMDRECCW.Text036, "")
            layers = layers.Replace(CMDRECCW.Text1132, "")

            Dim layerRegex As New Regex(layers)
            Dim i As Integer = 1
            While i <= pGroup.TextEagesCol.Count
                Dim temp As TextToEage = CType(pGroup.TextEagesCol.Item(i), TextToEage)
                Dim listEage = temp.ListEage
                ' Edge layers have two of the same substrings removed before matching, so layer
                ' names that differ only by them still match the pattern.
                Dim listRet = listEage.Where(Function(ByVal en As PoleEage) layerRegex.IsMatch(en.Layer.Replace(CMDRECCW.Text036, "").Replace(CMDRECCW.Text1132, ""))).Select(Function(ByVal en As PoleEage) (en)).ToList()
                ' Only an unambiguous match is accepted. Texts with none or several matching edges
                ' stay for the steps below.
                If (listRet.Count = 1) Then
                    Dim pPole As Pole = New Pole(listRet(0), temp.PoleDim)
                    pPole.AddPoleProRecoWay(listRet(0).PoleProRecoWay, temp.PoleDim.DimRecoWay, 9)
                    pDataClass.AddPole(pPole)

                    pGroup.TextEagesCol.Remove(i)
                    pGroup.DeleteEageContainsId(listRet(0).Id)
                    pGroup.DeleteTextContainsId(temp.PoleDim.Id)
                Else
                    i += 1
                End If
            End While

            If (pGroup.TextEagesCol.Count = 0) Then
                Return
            End If

            ' Counts against the unstripped edge layers. If the count of matching edges differs
            ' from the count of remaining texts, the group is left for other passes.
            Dim count = pGroup.GetCountByLayer(layers)
            If (count <> pGroup.TextEagesCol.Count) Then
                Return
            End If

            i = 1
            ' Drops the edges outside the preferred layers, so the final pairing only considers
            ' those layers. Those edges are removed from the edge index only.
            While i <= pGroup.EageTextsCol.Count
                Dim tempEage = CType(pGroup.EageTextsCol.Item(i), EageToText)
                If Not layerRegex.IsMatch(tempEage.Egae.Layer) Then
                    pGroup.EageTextsCol.Remove(i)
                Else
                    i += 1
                End If
            End While

            ' At this point edge and text counts are equal, so every text can be given its own
            ' edge.
            GetEageCountEqualsDimCount(pGroup.EageTextsCol, pGroup.TextEagesCol, pDataClass)

        End Sub


        Protected Sub GetEageCountEqualsDimCount(ByRef etCol As Collection, ByRef teCol As Collection, ByRef pDataClass As BasePole.DataClass)
            ' Pairs by leader line first, then pairs the remaining texts by nearest edge.
            GetDimLinePriority(etCol, teCol, pDataClass)

            Dim i As Integer = 1
            While i <= teCol.Count
                Dim temp As TextToEage = CType(teCol.Item(i), TextToEage)
                ' The text is taken out before the search. If no edge is left, the method returns
                ' and that text is no longer in teCol.
                teCol.Remove(i)

                Dim textCenter = temp.GetTextCenterPt()
                Dim minDist = Double.MaxValue
                Dim index = -1

                For j As Integer = 1 To etCol.Count
                    Dim eageItem = CType(etCol.Item(j), EageToText)
                    Dim pt = eageItem.Egae.Profile.GetClosestPointTo2(textCenter, False)
                    Dim dist = textCenter.DistanceTo(pt)

                    If (minDist > dist) Then
                        minDist = dist
                        index = j
                    End If
                Next

                ' Returning here also leaves the texts after this one unpaired.
                If (index = -1) Then
                    Return
                End If

                Dim eageTextToEage = CType(etCol.Item(index), EageToText)
                etCol.Remove(index)
                Dim newPole = New Pole(eageTextToEage.Egae, temp.PoleDim)
                newPole.AddPoleProRecoWay(eageTextToEage.Egae.PoleProRecoWay, temp.PoleDim.DimRecoWay, 10)
                pDataClass.AddPole(newPole)
            End While

        End Sub

        ''' <summary>
        ''' A text whose leader line intersects exactly one edge is paired with it. No recognition
        ''' way is added here. Texts without leaders, or with no intersection, are skipped.
        ''' </summary>
        Protected Sub GetDimLinePriority(ByRef etCol As Collection, ByRef teCol As Collection, ByRef pDataClass As BasePole.DataClass)
            Dim isRepeat As Boolean = False
            Dim i As Integer = 1
            While i <= teCol.Count
                Dim temp As TextToEage = CType(teCol.Item(i), TextToEage)
                If (temp.PoleDim.DimLine Is Nothing) Then
                    i += 1
                    Continue While
                End If


                Dim index = -1
                Dim count = 0

                For j As Integer = 1 To etCol.Count
                    Dim eageItem = CType(etCol.Item(j), EageToText)
                    ' The last intersecting position is kept, which is only meaningful when
                    ' exactly one edge intersects.
                    If GeometryMath.IsEntityInserct(temp.PoleDim.DimLine, eageItem.Egae.Profile) Then
                        index = j
                        count += 1
                    End If
                Next

                ' More than one hit marks an ambiguity. The text stays, to be retried after some
                ' other text takes one of the edges.
                If (count <> 1) Then
                    If (count > 1) Then
                        isRepeat = True
                    End If
                    i += 1
                    Continue While
                End If

                Dim eageTextToEage = CType(etCol.Item(index), EageToText)
                etCol.Remove(index)
                teCol.Remove(i)
                Dim newPole = New Pole(eageTextToEage.Egae, temp.PoleDim)
                pDataClass.AddPole(newPole)
                ' After a pairing that follows an ambiguity, the scan restarts from the first
                ' text. Example: text A's leader crosses E1 and E2, and text B's crosses only E2.
                ' B takes E2, the scan restarts, and A now crosses only E1 and gets it.
                If (isRepeat) Then
                    i = 1
                    isRepeat = False
                End If
            End While
        End Sub

        ''' <summary>
        ''' 获取关闭的文字边
        ''' </summary>
        ''' <param name="pGroup"></param>
        ''' <param name="pDataClass"></param>
        ''' <remarks></remarks>
        Protected Sub GetCloseTextEage(ByRef pGroup As BasePole.Group, ByRef pDataClass As BasePole.DataClass)
            '组的文字多
            If pGroup.TextEagesCol.Count > pGroup.EageTextsCol.Count Then
                ' More texts than edges: each edge picks its nearest text, using the distance from
                ' the text's reference point to the outline, tagged 11.
                Dim ie As Integer = 1
                While ie <= pGroup.EageTextsCol.Count
                    Dim eageItem As BasePole.EageToText = CType(pGroup.EageTextsCol.Item(ie), BasePole.EageToText)

                    Dim dMinDistance As Double = Double.MaxValue

                    Dim iMinTextIndex As Integer = -1

                    Dim it As Integer = 1
                    While it <= pGroup.TextEagesCol.Count
                        Dim sTexttoEage As TextToEage = CType(pGroup.TextEagesCol.Item(it), TextToEage)
                        Dim dTempDis As Double = GeometryMath.GetPointToCurveDistance(CType(eageItem.Egae.Profile, MxDrawCurve), sTexttoEage.GetTextCenterPt, False)
                        If dMinDistance > dTempDis Then
                            dMinDistance = dTempDis
                            iMinTextIndex = it
                        End If
                        it += 1
                    End While

                    ' -1 means no texts are left, so no further edge can be paired.
                    If iMinTextIndex = -1 Then
                        Exit While
                    ElseIf dMinDistance > mRecoPointParam.RuleParam.TextToEageMaxDist Then
                        ie += 1
                        Continue While
                    Else
                        Dim sTexttoEage As TextToEage = CType(pGroup.TextEagesCol.Item(iMinTextIndex), TextToEage)

                        ' Both entries are removed by position. The edge at ie is replaced by the
                        ' next one, so ie is not advanced.
                        pGroup.TextEagesCol.Remove(iMinTextIndex)
                        pGroup.EageTextsCol.Remove(ie)
                        Dim newPole As Pole = New Pole(eageItem.Egae, sTexttoEage.PoleDim)
                        newPole.AddPoleProRecoWay(eageItem.Egae.PoleProRecoWay, sTexttoEage.PoleDim.DimRecoWay, 11)
                        pDataClass.AddPole(newPole)
                    End If


                End While


            Else
                ' Otherwise each text picks its nearest edge, tagged 12. In both branches a pair
                ' is refused when the distance exceeds TextToEageMaxDist.
                Dim it As Integer = 1
                While it <= pGroup.TextEagesCol.Count
                    Dim textItem As TextToEage = CType(pGroup.TextEagesCol.Item(it), TextToEage)
                    Dim textCenterPt As MxDrawPoint = textItem.GetTextCenterPt()


                    Dim dMinDistance As Double = Double.MaxValue

                    Dim iMinTextIndex As Integer = -1

                    Dim ie As Integer = 1
                    While ie <= pGroup.EageTextsCol.Count
                        Dim eageItem As BasePole.EageToText = CType(pGroup.EageTextsCol.Item(ie), BasePole.EageToText)

                        Dim textToEageCenterPt = eageItem.Egae.Profile.GetClosestPointTo2(textCenterPt, False)
                        Dim dTempDist As Double = textCenterPt.DistanceTo(textToEageCenterPt)

                        If dMinDistance > dTempDist Then
                            dMinDistance = dTempDist
                            iMinTextIndex = ie
                        End If
                        ie += 1
                    End While

                    If iMinTextIndex = -1 Then
                        Exit While
                    ElseIf dMinDistance > mRecoPointParam.RuleParam.TextToEageMaxDist Then
                        it += 1
                        Continue While
                    Else
                        ' The text is removed first, and the edge at iMinTextIndex is read
                        ' afterwards. The edge index is untouched by that removal, so the position
                        ' stays valid.
                        pGroup.TextEagesCol.Remove(it)
                        Dim eageItem As BasePole.EageToText = CType(pGroup.EageTextsCol.Item(iMinTextIndex), BasePole.EageToText)
                        pGroup.EageTextsCol.Remove(iMinTextIndex)
                        Dim newPole As Pole = New Pole(eageItem.Egae, textItem.PoleDim)
                        newPole.AddPoleProRecoWay(eageItem.Egae.PoleProRecoWay, textItem.PoleDim.DimRecoWay, 12)
                        pDataClass.AddPole(newPole)
                    End If
                End While
            End If

            ' Stops when either side is used up. Otherwise a final text-first pass, tagged 13,
            ' gives the leftovers of the first branch another chance.
            If pGroup.IsNull() Then Return

            Dim i As Integer = 1
            While i <= pGroup.TextEagesCol.Count
                Dim textItem As TextToEage = CType(pGroup.TextEagesCol.Item(i), TextToEage)
                Dim textCenterPt As MxDrawPoint = textItem.GetTextCenterPt()


                Dim dMinDistance As Double = Double.MaxValue

                Dim iMinTextIndex As Integer = -1

                Dim ie As Integer = 1
                While ie <= pGroup.EageTextsCol.Count
                    Dim eageItem As BasePole.EageToText = CType(pGroup.EageTextsCol.Item(ie), BasePole.EageToText)

                    Dim textToEageCenterPt = eageItem.Egae.Profile.GetClosestPointTo2(textCenterPt, False)
                    Dim dTempDist As Double = textCenterPt.DistanceTo(textToEageCenterPt)

                    If dMinDistance > dTempDist Then
                        dMinDistance = dTempDist
                        iMinTextIndex = ie
                    End If
                    ie += 1
                End While

                If iMinTextIndex = -1 Then
                    Exit While
                ElseIf dMinDistance > mRecoPointParam.RuleParam.TextToEageMaxDist Then
                    i += 1
                    Continue While
                Else
                    pGroup.TextEagesCol.Remove(i)
                    Dim eageItem As BasePole.EageToText = CType(pGroup.EageTextsCol.Item(iMinTextIndex), BasePole.EageToText)
                    pGroup.EageTextsCol.Remove(iMinTextIndex)
                    Dim newPole As Pole = New Pole(eageItem.Egae, textItem.PoleDim)
                    newPole.AddPoleProRecoWay(eageItem.Egae.PoleProRecoWay, textItem.PoleDim.DimRecoWay, 13)
                    pDataClass.AddPole(newPole)
                End If

            End While


        End Sub

        ''' <summary>
        ''' 获取文字中标注映射的边
        ''' </summary>
        ''' <param name="dataCol"></param>
        ''' <param name="pDataClass"></param>
        ''' <remarks></remarks>
        Protected Sub GetMappingReced(ByRef dataCol As Collection, ByRef pDataClass As BasePole.DataClass)
            ' Pairs a text with one of its candidate edges when that exact outline was already
            ' accepted under the same name, tagged 6. Groups emptied by this are removed from
            ' dataCol.
            Dim i1 As Integer = 1
            While i1 <= dataCol.Count
                Dim pGroup As BasePole.Group = CType(dataCol.Item(i1), BasePole.Group)
                Dim j1 As Integer = 1

                While j1 <= pGroup.TextEagesCol.Count

                    Dim textToEageTemp1 As BasePole.TextToEage = CType(pGroup.TextEagesCol.Item(j1), BasePole.TextToEage)

                    Dim destineEage As PoleEage = Nothing
                    ' The first matching candidate wins.
                    For Each eageTemp2 In textToEageTemp1.ListEage
                        If pDataClass.IsContains(textToEageTemp1.PoleDim.Name, eageTemp2.Profile) Then
                            destineEage = eageTemp2
                            Exit For
                        End If
                    Next

                    If destineEage IsNot Nothing Then
                        Dim newPole As New Pole(destineEage, textToEageTemp1.PoleDim)
                        newPole.AddPoleProRecoWay(destineEage.PoleProRecoWay, textToEageTemp1.PoleDim.DimRecoWay, 6)
                        pDataClass.AddPole(newPole)
                        pGroup.TextEagesCol.Remove(j1)
                        pGroup.DeleteEageContainsId(destineEage.Id)
                        pGroup.DeleteTextContainsId(textToEageTemp1.PoleDim.Id)
                    Else
                        j1 += 1
                    End If


                End While
                ' IsNull is True when either side is empty, so a group with only unpaired texts or
                ' only edges left is also dropped.
                If pGroup.IsNull Then
                    dataCol.Remove(i1)
                Else
                    i1 = i1 + 1
                End If
            End While


        End Sub

        ''' <summary>
        ''' 获取柱子的规格
        ''' </summary>
        ''' <param name="block"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function GetPoleDimByBlock(ByVal block As MxDrawBlockReference) As PoleDim
            ' Builds a PoleDim from a block in the same way as GetPoleDimByBlockMi: the first text
            ' that passes the filters, plus a leader of at most two connected block lines.
            Dim dim1 As MxDrawText = Nothing
            Dim listLine As New List(Of MxDrawLine)
            Dim reBuf As MxDrawResbuf = block.Explode

            ' Exploded pieces are cloned and the originals erased, as in GetPoleDimByBlockMi.
            For i As Integer = 0 To reBuf.Count - 1
                Dim tempEntity As MxDrawEntity = CType(reBuf.AtObject(i).Clone, MxDrawEntity)

                reBuf.AtObject(i).Erase()

                If TypeOf (tempEntity) Is MxDrawText Then
                    If dim1 IsNot Nothing Then
                        Continue For
                    End If

                    Dim pDimText As MxDrawText = CType(tempEntity, MxDrawText)
                    If Not Me.mFilterClass.Contains(pDimText.TextString) Then
                        Continue For
                    End If

                    If Not Me.mSameTextEntityCalss.AddText(pDimText) Then
                        Continue For
                    End If

                    dim1 = CType(tempEntity, MxDrawText)

                ElseIf TypeOf (tempEntity) Is MxDrawLine Then
                    Dim lLine As MxDrawLine = CType(tempEntity, MxDrawLine)

                    listLine.Add(lLine)

                End If
            Next

            If dim1 Is Nothing Then
                Return Nothing
            End If

            Dim pDimText1 As MxDrawText = CType(dim1.Clone, MxDrawText)
            Dim pDim As New PoleDim(pDimText1)

            Dim textPoint As MxDrawPoint = GraphicParameter.GetTextCenterPt(pDimText1)
            Dim textRadian = GeometryMath.AddRadian(pDimText1.Rotation, Math.PI * 0.5)
            ' The probe line across the text is built from the text rotation plus 90 degrees and
            ' the values 600 and 600. The first block line it crosses starts the leader.
            Dim pts = GeometryMath.GetPedalLine(textPoint, textRadian, 600, 600)
            Dim polyline As New MxDrawPolyline
            Dim j As Integer = 0
            While j < listLine.Count
                Dim ltemp As MxDrawLine = listLine.Item(j)
                If GeometryMath.IsTwoLineIntersect(ltemp.StartPoint, ltemp.EndPoint, pts(0), pts(1), False, False, 1) Then
                    PolylineUtil.AddLineOnEnd(ltemp, polyline, 2)
                    listLine.RemoveAt(j)
                    Exit While
                End If
                j = j + 1
            End While

            If polyline.NumVerts = 0 Then
                Return pDim
            End If

            j = 0
            ' Adds at most one more line, which must touch an end of the first within 2 units.
            While j < listLine.Count
                Dim ltemp As MxDrawLine = listLine.Item(j)
                If ltemp.StartPoint.IsEqualTo(polyline.GetStartPoint, 2) OrElse ltemp.StartPoint.IsEqualTo(polyline.GetEndPoint(), 2) Then
                    PolylineUtil.AddLineOnEnd(ltemp, polyline, 2)
                    Exit While

                ElseIf ltemp.EndPoint.IsEqualTo(polyline.GetStartPoint(), 2) OrElse ltemp.EndPoint.IsEqualTo(polyline.GetEndPoint(), 2) Then
                    PolylineUtil.AddLineOnEnd(ltemp, polyline, 2)
                    Exit While
                End If
                j = j + 1
            End While

            pDim.DimLine = polyline
            Return pDim
        End Function


        ''' <summary>
        ''' 获取圆的大小
        ''' </summary>
        ''' <param name="pPole"></param>
        ''' <remarks></remarks>
        Protected Sub GetPoleSizeByCircle(ByVal pPole As Pole)
            ' Corrects a circular pole's radius from the dimensions found along a side of its
            ' bounding box. The circle is changed in place and the geometry is rebuilt.
            Dim pEntity As MxDrawCircle = CType(pPole.Geometry.mEntity, MxDrawCircle)

            Dim listCol As New List(Of CxLine())

            Dim oPnts As MxDrawPoints = pEntity.GetBoundingBox2

            ' The bounding box becomes a rectangular polyline, so its sides can be searched for
            ' dimensions like the sides of a rectangular column.
            Dim boundary As MxDrawPolyline = New CxBox(oPnts.Item(0), oPnts.Item(1)).ToPolyline

            Dim boundCenterPt As MxDrawPoint = GeometryMath.GetCenterPoint(oPnts.Item(0), oPnts.Item(1))


            Dim dimDist As Double = 0

            ' Sides are tried in order, and the first side that returns any dimensions decides the
            ' result.
            For i As Integer = 0 To boundary.NumVerts - 2
                Dim pt1 As MxDrawPoint = boundary.GetPointAt(i)
                Dim pt2 As MxDrawPoint = boundary.GetPointAt(i + 1)

                ''get dim and dimline
                Dim listDim = Me.GetDimByPoleEage(boundCenterPt, pt1, pt2)

                If listDim Is Nothing OrElse listDim.Count = 0 Then Continue For

                For Each tempDimClass In listDim
                    dimDist = dimDist + tempDimClass.DimDist
                Next

                ' The values of all dimensions on that side are added up, so chained dimensions
                ' sum to a total. Example: 300 + 300 gives 600.
                Exit For
            Next

            If dimDist = 0 Then
                Return
            End If

            ' A diameter already within 2 units of the sum is left unchanged.
            If Math.Abs(pEntity.Radius * 2 - dimDist) < 2 Then
                Return
            End If

            ' Example: radius 250 (diameter 500) with a total of 600 becomes radius 300, and the
            ' pole gets recognition way 54.
            pEntity.Radius = dimDist / 2
            pPole.Geometry = New CxCircle(pEntity)
            pPole.PoleRecoWay.Add(54)
        End Sub

        Private Function GetDimByPoleEage(ByVal boundCenterPt As MxDrawPoint, ByVal eagePt1 As MxDrawPoint, ByVal eagePt2 As MxDrawPoint) As List(Of DimClass)
            ' The angle from the box center to its foot on the side gives the outward direction of
            ' that side.
            Dim pedalPt As MxDrawPoint = GeometryMath.GetPedalPoint(boundCenterPt, eagePt1, eagePt2)
            Dim ang As Double = GeometryMath.GetLineAngle(boundCenterPt, pedalPt)

            ''select dim on dim layer
            Dim rect As MxDrawPoints = GeometryMath.GetLineBoundPoints(eagePt1, eagePt2, 500)
            ' Dimensions are searched in a band built around the side with GetLineBoundPoints and
            ' the value 500.
            Dim filterType As String = DbType.Dimension
            Dim listDimEnt As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfPs(rect, "", filterType, True, False)

            If listDimEnt Is Nothing OrElse listDimEnt.Count = 0 Then
                Return Nothing
            End If

            Dim listDimClass As List(Of DimClass) = New List(Of DimClass)

            Dim haveReal As Boolean = False
            For Each tempEntity In listDimEnt
                Dim tempPDim As MxDrawDimension = CType(tempEntity, MxDrawDimension)
                Dim tempDim As DimClass = New DimClass(tempPDim, eagePt1, eagePt2)
                If tempDim.IsNull Then
                    Continue For
                End If

                ' Keeps only dimensions whose own angle is inverse to the outward angle within a
                ' tolerance of 1, as judged by GeometryMath.IsInverseAngle.
                If Not GeometryMath.IsInverseAngle(tempDim.Angle, ang, 1) Then
                    Continue For
                End If

                If tempPDim.Layer = CLCM_EXDIM Then
                    Continue For
                End If

                listDimClass.Add(tempDim)

                ' The flag is set by a kept dimension whose text does not match its measured
                ' length.
                If Not tempDim.IsReal Then
                    haveReal = True
                End If
            Next

            ' The list is returned only when the flag was set. Otherwise the caller gets Nothing
            ' even if dimensions were kept.
            If Not haveReal Then
                Return Nothing
            End If

            Return listDimClass

        End Function


        ''' <summary>
        ''' 判断是否是真实得标注线
        ''' </summary>
        ''' <param name="listDim">dim 集合</param>
        ''' <param name="pt1">边得第一点</param>
        ''' <param name="pt2">边的第二点</param>
        ''' <param name="reDims">返回的标注线</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function IsTureDimention(ByVal listDim As List(Of DimClass), ByVal pt1 As MxDrawPoint, ByVal pt2 As MxDrawPoint, ByRef reDims As CxLine()) As Boolean
            ' Checks the dimensions against the edge pt1-pt2. Dimensions whose extension points
            ' both project onto the segment are candidates, and a real one among them returns True
            ' at once. When only non-real candidates remain, reference lines are built into
            ' reDims.
            Dim listProTemp As New List(Of DimClass)
            Dim rDimTemp As DimClass = Nothing

            For Each eTemp As DimClass In listDim
                If GeometryMath.IsPointProjectOnSegment(eTemp.XLine1Point, pt1, pt2) AndAlso GeometryMath.IsPointProjectOnSegment(eTemp.XLine2Point, pt1, pt2) Then

                    If eTemp.IsReal Then '真实标注线
                        Return True
                    End If

                    listProTemp.Add(eTemp)
                Else

                    ' A real dimension that does not project onto the segment is remembered. If
                    ' several exist, the last one is kept.
                    If eTemp.IsReal Then
                        rDimTemp = eTemp
                    End If
                End If
            Next

            Dim intersectPoint As MxDrawPoint
            Dim dbAxisLineRad As Double

            ' No candidates on the segment gives False.
            If listProTemp.Count = 0 Then
                Return False
            Else
                ''获取辅助轴线

                Dim axisLine As CxLine = Me.GetInsectAxisLine(pt1, pt2)

                If axisLine Is Nothing Then
                    intersectPoint = Nothing

                    ' Without a crossing axis line, an anchor point is searched: an extension
                    ' point shared by the first two candidates within 2 units, or one shared with
                    ' the remembered real dimension. pt1 is used when none is found.
                    If rDimTemp Is Nothing Then
                        If listProTemp.Count < 2 Then
                            intersectPoint = pt1
                        Else

                            '获取交点
                            Dim dimUp = listProTemp(0)
                            Dim dimDown = listProTemp(1)
                            If dimUp.XLine1Point.IsEqualTo(dimDown.XLine1Point, 2) OrElse dimUp.XLine1Point.IsEqualTo(dimDown.XLine2Point, 2) Then
                                intersectPoint = dimUp.XLine1Point
                            ElseIf dimUp.XLine2Point.IsEqualTo(dimDown.XLine1Point, 2) OrElse dimUp.XLine2Point.IsEqualTo(dimDown.XLine2Point, 2) Then
                                intersectPoint = dimUp.XLine2Point
                            End If

                        End If
                    Else
                        For Each tempDim As DimClass In listProTemp
                            If rDimTemp.XLine1Point.IsEqualTo(tempDim.XLine1Point, 2) OrElse rDimTemp.XLine1Point.IsEqualTo(tempDim.XLine2Point, 2) Then
                                intersectPoint = rDimTemp.XLine1Point
                                Exit For
                            ElseIf rDimTemp.XLine2Point.IsEqualTo(tempDim.XLine1Point, 2) OrElse rDimTemp.XLine2Point.IsEqualTo(tempDim.XLine2Point, 2) Then
                                intersectPoint = rDimTemp.XLine2Point
                                Exit For
                            End If
                        Next
                    End If


                    If intersectPoint Is Nothing Then
                        intersectPoint = pt1
                    End If

                    ' GetLineAngle is treated here as degrees: 90 is added and the result is
                    ' converted to radians, giving a 200-unit line perpendicular to the edge from
                    ' the anchor.
                    dbAxisLineRad = GeometryMath.AddAngle(GeometryMath.GetLineAngle(pt1, pt2), 90)
                    dbAxisLineRad = GeometryMath.AngleToRadian(dbAxisLineRad)
                    Dim newPt = GeometryMath.GetExtendPoint(intersectPoint, dbAxisLineRad, 200)
                    reDims = GetBoundLines(listProTemp, New CxLine(intersectPoint, newPt))
                Else

                    reDims = GetBoundLines(listProTemp, axisLine)

                End If

                ' True is returned when no reference lines came out, and False when some did.
                If reDims Is Nothing OrElse reDims.Length = 0 Then
                    Return True
                Else
                    Return False
                End If
            End If

        End Function

        ''' <summary>
        ''' Builds one reference line for each dimension whose extension-point line meets the axis
        ''' line. A dimension parallel to the axis gives no intersection and is skipped.
        ''' </summary>
        Private Function GetBoundLines(ByVal listDim As List(Of DimClass), ByVal axisLine As CxLine) As CxLine()
            Dim listLe As New List(Of CxLine)
            For Each dim1 As DimClass In listDim
                ' The crossing point is on the infinite line through both extension points, so it
                ' can lie outside the dimension.
                Dim pPt As MxDrawPoint = GeometryMath.GetTwoLineIntersectPoint(axisLine.StartPt, axisLine.EndPt, dim1.XLine1Point, dim1.XLine2Point)

                If pPt Is Nothing Then
                ElseIf pPt.DistanceTo(dim1.XLine1Point) > pPt.DistanceTo(dim1.XLine2Point) Then
                    AddListLine(listLe, dim1.XLine1Point, dim1.DimDist, pPt, axisLine.GetRadian())
                Else
                    AddListLine(listLe, dim1.XLine2Point, dim1.DimDist, pPt, axisLine.GetRadian())
                End If

            Next

            ' A single reference line is paired with the axis line itself, so the caller gets two
            ' lines whenever any exist.
            If listLe.Count = 1 Then
                listLe.Add(axisLine)
            End If
            Return listLe.ToArray()

        End Function

        ''' <summary>
        ''' Places an 800-unit line along the axis direction, starting at a point offset from dimPt
        ''' along the dimPt-crossPt direction by minus the dimension value.
        ''' </summary>
        Private Sub AddListLine(ByRef listLe As List(Of CxLine), ByVal dimPt As MxDrawPoint, ByVal pdimDist As Double, ByVal crossPt As MxDrawPoint, ByVal axisLineAng As Double)
            Dim lePt1 As MxDrawPoint = GeometryMath.GetExtendPoint(dimPt, crossPt, -pdimDist)
            Dim lePt2 As MxDrawPoint = GeometryMath.GetExtendPoint(lePt1, axisLineAng, 800)

            ' If that line is colinear with one already in the list, the offset is taken with the
            ' opposite sign instead. Example: for a value of 600, -600 is replaced by +600, so two
            ' dimensions measured from the same point do not give the same line.
            For Each leTemp As CxLine In listLe
                If GeometryMath.IsTwoLineColinear(leTemp.StartPt, leTemp.EndPt, lePt1, lePt2, 1) Then
                    lePt1 = GeometryMath.GetExtendPoint(dimPt, crossPt, pdimDist)
                    lePt2 = GeometryMath.GetExtendPoint(lePt1, axisLineAng, 800)
                    Exit For
                End If
            Next

            listLe.Add(New CxLine(lePt1, lePt2))
        End Sub

        ''' <summary>
        ''' Returns the first axis line, in the order AxisHandle supplies them, that crosses the
        ''' segment pt1-pt2 within 1 unit, or Nothing.
        ''' </summary>
        Private Function GetInsectAxisLine(ByVal pt1 As MxDrawPoint, ByVal pt2 As MxDrawPoint) As CxLine
            Dim listLe As List(Of CxLine) = Me.AxisHandle.GetAllAxisLine()
            Dim pnts As MxDrawPoints = Nothing
            Dim bpt As MxDrawPoint = Nothing

            Dim listReturn As New List(Of CxLine)


            For i As Integer = 0 To listLe.Count - 1
                If (GeometryMath.IsTwoLineIntersect(pt1, pt2, listLe.Item(i).StartPt, listLe.Item(i).EndPt, False, False, 1)) Then
                    Return listLe.Item(i)
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' 根据缩放比例获取矩形柱的轮廓
        ''' </summary>
        ''' <param name="pPole"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function GetPoleSizeByRect(ByRef pPole As Pole) As Boolean
            ' Rescales a polyline pole outline by the zoom ratio MxDbOperation reports for it.
            ' False means the ratio could not be applied.
            Dim pEntity As MxDrawPolyline = CType(pPole.Geometry.mEntity, MxDrawPolyline)
            Dim zoomRatio As Double = MxDbOperation.GetZoomRatio(PubModule.m_DbM.ActivityCadObj, pEntity, "")

            ' A ratio of 0 is treated as failure. A ratio of 1 needs no change and counts as
            ' success.
            If zoomRatio = 0 Then
                Return False
            ElseIf zoomRatio = 1 Then
                Return True
            End If

            Dim points As MxDrawPoints = PolylineUtil.ToPoints(pEntity)
            Dim innerPt As MxDrawPoint = PolylineUtil.GetPolylineInnerPt(pEntity)
            Dim newPoints As MxDrawPoints = New MxDrawPoints

            For i As Integer = 0 To points.Count - 2
                ' Each point except the last is moved along its line to the polyline's inner
                ' point, using GetExtendPoint with minus its distance times the ratio. Example: a
                ' vertex 100 units from the inner point with ratio 2 is given an offset of -200.
                Dim extendPt As MxDrawPoint = GeometryMath.GetExtendPoint(points.Item(i), innerPt, -GeometryMath.CalcDistance(points.Item(i), innerPt, False) * zoomRatio)
                newPoints.Add2(extendPt)
            Next

            ' Fewer than four moved points cannot form the outline, so the pole is left unchanged.
            If newPoints.Count < 4 Then
                Return False
            End If

            Dim newProfile As MxDrawPolyline = PolylineUtil.NewPolyline(newPoints, True)
            ' The new closed outline replaces the edge but keeps its layer and color, and the pole
            ' gets recognition way 51.
            pPole.PoleEage = New PoleEage(newProfile, pPole.PoleEage.Layer, pPole.PoleEage.Color)
            pPole.PoleRecoWay.Add(51)
            Return True
        End Function

    End Class
End Namespace
#End If
