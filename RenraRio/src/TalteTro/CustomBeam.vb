' Models a beam drawn as a custom CAD entity whose spans are separate custom entities referenced
' by handle. CustomBeam loads those spans in stored order and wraps each in a CustomSpan, which
' reads location, width, height and sideways offset from the span entity and falls back to the
' shared symbol when width or height is zero. The outline methods then walk the span list.
' GetProfile stitches every span's offset outline into one closed polygon, GetGripPoint and
' GetSameSpans split the list where direction or size changes, and GetSameProfile merges runs of
' matching spans into one outline each. GetGripPoint and GetSameSpans expect at least one span to
' have survived loading.
Imports RenraRio.TalteTro
Imports MxDrawXLib
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxGraphic

Namespace TalteTro
    ''' <summary>
    ''' Wraps one span entity. The constructor is private, so instances come only from Create, which
    ''' returns Nothing for a missing symbol or a too-short location.
    ''' </summary>
    Class CustomSpan

        ''' <summary>
        ''' 原控件
        ''' </summary>
        Public mCus As MxDrawCustomEntity

        ''' <summary>
        ''' Supplies the default width and height when the span entity stores zero for them.
        ''' </summary>
        Private mXsyble As CustomXSymble

        Private _Location As MxDrawPolyline
        ''' <summary>
        ''' 位置线
        ''' </summary>
        Public ReadOnly Property Location(Optional isGetOffset As Boolean = False) As MxDrawPolyline
            Get
                ' Rebuilt from the entity on every call, so the offset below never accumulates
                ' across calls. The field only holds the latest result.
                _Location = XComponentParam.GetCurveComponentLocation(mCus)
                ' 计算偏移值
                If isGetOffset AndAlso RightLeftOffset <> 0 Then
                    ' Example: a location running along +X has radian 0. Adding π/2 gives +Y, so a
                    ' RightLeftOffset of 100 moves the whole polyline 100 units to its left, and a
                    ' negative value moves it right.
                    Dim mRadian As Double = GeometryMath.GetLineRadian(_Location.GetStartPoint(), _Location.GetEndPoint())
                    ' 加90度
                    mRadian = GeometryMath.AddRadian(mRadian, Math.PI / 2)
                    ' The point is built from a fresh origin, so it acts as a displacement vector
                    ' for the Move call that follows.
                    Dim offsetPt As MxDrawPoint = GeometryMath.GetExtendPoint(New MxDrawPoint, mRadian, RightLeftOffset)
                    _Location.Move(New MxDrawPoint, offsetPt)
                End If

                Return _Location
            End Get
        End Property

        Private _Profile As MxDrawPolyline
        ''' <summary>
        ''' 截面外轮廓
        ''' </summary>
        Public ReadOnly Property Profile As MxDrawPolyline
            Get
                ' Computed once and then reused, so later changes to the entity's points, width or
                ' offset are not seen by this instance.
                If _Profile Is Nothing Then

                    '默认宽
                    Dim mDefaultWidth As Double = mCus.GetLong(PropertyToString(EnCustomBeam.CB_Width))
                    ' Width is read as an integer property, and zero means it is unset.
                    If mDefaultWidth = 0 Then mDefaultWidth = mXsyble.Width

                    ' Offsets the already side-shifted location by half the width on each side.
                    ' This gives a four-vertex outline that GetProfile and GetGripPoint read by
                    ' vertex index.
                    _Profile = XComponentParam.GetOffsetProfile(Location(True), mDefaultWidth / 2)

                End If

                Return _Profile
            End Get
        End Property

        ''' <summary>
        ''' 左右偏移，左为正
        ''' </summary>
        Public ReadOnly Property RightLeftOffset As Double
            Get
                '左右偏移，左为正
                Dim mRightLeftOffset As Double = mCus.GetDouble(PropertyToString(EnCustomBeam.CB_RightLeftOffset))

                Return mRightLeftOffset
            End Get
        End Property

        ''' <summary>
        ''' 宽
        ''' </summary>
        Public ReadOnly Property Width As Double
            Get
                '默认宽
                Dim mDefaultWidth As Double = mCus.GetLong(PropertyToString(EnCustomBeam.CB_Width))
                ' Zero falls back to the symbol width. Width and Profile use the same rule, so
                ' both agree on the size.
                If mDefaultWidth = 0 Then mDefaultWidth = mXsyble.Width
                Return mDefaultWidth
            End Get
        End Property

        ''' <summary>
        ''' 高
        ''' </summary>
        Public ReadOnly Property Height As Double
            Get
                '默认高
                Dim mDefaultHeight As Double = mCus.GetLong(PropertyToString(EnCustomBeam.CB_Height))
                ' Zero falls back to the symbol height.
                If mDefaultHeight = 0 Then mDefaultHeight = mXsyble.Height
                Return mDefaultHeight
            End Get
        End Property

        Private Sub New(sy As CustomXSymble, pCus As MxDrawCustomEntity)
            mCus = pCus
            mXsyble = sy
        End Sub

        ''' <summary>
        ''' 构造 创建
        ''' </summary>
        ''' <param name="sy"></param>
        ''' <param name="pCus"></param>
        ''' <returns></returns>
        Public Shared Function Create(sy As CustomXSymble, pCus As MxDrawCustomEntity) As CustomSpan

            ' Without a symbol there is no default size, so no span is built. The caller then
            ' erases the span entity.
            If sy Is Nothing Then Return Nothing

            Dim location As MxDrawPolyline = XComponentParam.GetCurveComponentLocation(pCus)
            ' Spans whose location length value is below 2 are rejected as degenerate.
            If location.GetLength2 < 2 Then

                Return Nothing
            End If

            Return New CustomSpan(sy, pCus)

        End Function

        ''' <summary>
        ''' 根据截面位置设置跨的位置
        ''' </summary>
        ''' <param name="startPt"></param>
        ''' <param name="endPt2"></param>
        ''' <param name="ver3d"></param>
        Public Sub SetSpanPosition(startPt As MxDrawPoint, endPt2 As MxDrawPoint, ver3d As MxDrawVector3d)
            ' Moves both span ends by a share of ver3d that depends on distance from endPt2. With
            ' length 1000, a span start 600 from endPt2 moves by 0.6 of the vector, a point at
            ' endPt2 does not move, and one at startPt moves fully. The length is the divisor for
            ' both ratios.
            Dim length As Double = startPt.DistanceTo(endPt2)

            '获取比例
            Dim dis As Double
            Dim vec As MxDrawVector3d
            Dim ratio As Double

            ' Only the plan (X, Y) part of the vector is used, so spans never shift in Z.
            vec = GraphicConstruct.ConstructVector3d(ver3d.x, ver3d.y, 0)

            Dim span_start As MxDrawPoint = Me.mCus.GetPoint(PropertyToString(EnCustomBeam.CB_Start))
            dis = span_start.DistanceTo(endPt2)
            ratio = dis / length

            vec.Mult(ratio)
            ' The shift is applied to span_start itself, and that point is then written back
            ' below.
            span_start.Sum(vec)


            Dim vec2 As MxDrawVector3d
            Dim ratio2 As Double

            ' A fresh vector is needed because vec has already been scaled for the start point.
            vec2 = GraphicConstruct.ConstructVector3d(ver3d.x, ver3d.y, 0)

            Dim span_End As MxDrawPoint = Me.mCus.GetPoint(PropertyToString(EnCustomBeam.CB_EndPoint))
            dis = span_End.DistanceTo(endPt2)
            ratio2 = dis / length

            vec2.Mult(ratio2)
            span_End.Sum(vec2)

            ' If the moved span would be shorter than 50, the entity is left untouched and neither
            ' point is written.
            If span_start.DistanceTo(span_End) < 50 Then
                Return
            End If
            Me.mCus.SetPoint(PropertyToString(EnCustomBeam.CB_Start), span_start)
            Me.mCus.SetPoint(PropertyToString(EnCustomBeam.CB_EndPoint), span_End)

        End Sub
    End Class

    ''' <summary>
    ''' Holds the beam entity, its symbol and its spans in the order the beam stores them.
    ''' </summary>
    Class CustomBeam

        Public Symble As CustomXSymble
        Public ListSpan As New Generic.List(Of CustomSpan)
        Public BeamCus As MxDrawCustomEntity


        ''' <summary>
        ''' 梁模型数据
        ''' </summary>
        Public Sub New(cadObj As AxMxDrawXLib.AxMxDrawX, cusEntity As MxDrawCustomEntity)

            ' Symble may be Nothing. In that case every span fails Create below and its entity is
            ' erased.
            Symble = CustomXSymble.Create(cadObj, cusEntity)
            BeamCus = cusEntity

            'span总数
            Dim spanCount As Integer
            spanCount = cusEntity.GetLong(PropertyToString(EnCustomBeam.CB_EntityCount))

            ' Span handles are stored under CB_EntityID keys suffixed 1 to count, not from 0.
            For i As Integer = 1 To spanCount

                Dim id As String
                id = cusEntity.GetString(PropertyToString(EnCustomBeam.CB_EntityID) & i)

                ' A handle that no longer resolves to a custom entity is skipped and leaves no gap
                ' in ListSpan.
                Dim pCus As MxDrawCustomEntity = TryCast(cadObj.HandleToObject(id), MxDrawCustomEntity)
                If pCus Is Nothing Then
                    Continue For
                End If

                ' An ObjectID of 0 means the beam is not in the drawing. Each span is then cloned,
                ' so edits through this model do not touch the entities the handles point to.
                If cusEntity.ObjectID = 0 Then
                    '如果是克隆的数据  是代码创建的，要clone出一个
                    pCus = CType(pCus.Clone, MxDrawCustomEntity)
                End If

                Dim span As CustomSpan = CustomSpan.Create(Symble, pCus)
                If span IsNot Nothing Then
                    ListSpan.Add(span)
                Else
                    ' A rejected span's entity is erased. For a cloned beam this is the clone;
                    ' otherwise it is the drawing entity.
                    pCus.Erase()
                End If
            Next

        End Sub

        ''' <summary>
        ''' Returns four outline corners, then the beam start, a point wherever a new run begins,
        ''' and the beam end. Requires at least one span.
        ''' </summary>
        Public Function GetGripPoint() As Generic.List(Of MxDrawPoint)

            Dim listGripPoint As New Generic.List(Of MxDrawPoint)
            '1 默认四个角点
            listGripPoint.Add(ListSpan(0).Profile.GetPointAt(0))
            listGripPoint.Add(ListSpan(0).Profile.GetPointAt(3))

            listGripPoint.Add(ListSpan(ListSpan.Count - 1).Profile.GetPointAt(1))
            listGripPoint.Add(ListSpan(ListSpan.Count - 1).Profile.GetPointAt(2))

            '3 中间的顶点

            listGripPoint.Add(ListSpan(0).Location(False).GetStartPoint)

            ' Mirrors ListSpan as it is walked, so mListTrunk(i - 1) is always the span just
            ' before ListSpan(i).
            Dim mListTrunk As New Generic.List(Of CustomSpan)

            mListTrunk.Add(ListSpan(0))

            For i As Integer = 1 To ListSpan.Count - 1

                Dim frontTrunk As CustomSpan = mListTrunk(i - 1)
                Dim endtrunk As CustomSpan = ListSpan(i)
                mListTrunk.Add(endtrunk)
                ' The empty Then branch adds nothing for continuing spans. A point is added only
                ' when direction, width, height or offset changes between neighbours. The test
                ' uses unshifted locations.
                If GeometryMath.IsTwoLineColinear(frontTrunk.Location(False).GetStartPoint,
                   frontTrunk.Location(False).GetEndPoint,
                   endtrunk.Location(False).GetStartPoint,
                   endtrunk.Location(False).GetEndPoint, 1) AndAlso
                    endtrunk.Width = frontTrunk.Width AndAlso
                    endtrunk.Height = frontTrunk.Height AndAlso
                    endtrunk.RightLeftOffset = frontTrunk.RightLeftOffset Then
                Else
                    listGripPoint.Add(endtrunk.Location(False).GetStartPoint)
                End If
            Next

            listGripPoint.Add(ListSpan(ListSpan.Count - 1).Location(False).GetEndPoint)
            Return listGripPoint
        End Function

        ''' <summary>
        ''' Splits spans into consecutive runs and returns one offset outline per run. An empty
        ''' ListSpan yields an empty list.
        ''' </summary>
        Public Function GetSameProfile() As Generic.List(Of MxDrawPolyline)

            Dim listRes As New Generic.List(Of MxDrawPolyline)
            Dim indexCurrent As Integer = 0
            Do While True

                Dim listSame As New Generic.List(Of CustomSpan)

                ' Consumes spans until one fails to match the run. indexCurrent is not advanced
                ' for that span, so it opens the next run.
                Do While indexCurrent < ListSpan.Count
                    Dim trunk As CustomSpan = ListSpan(indexCurrent)

                    '判断是否符合
                    If listSame.Count = 0 Then
                        listSame.Add(trunk)
                    Else
                        Dim frontTrunk As CustomSpan = listSame(0)
                        Dim endtrunk As CustomSpan = trunk
                        ' Each candidate is compared with the run's first span, using shifted
                        ' locations, and height is not checked. Spans that differ only in height
                        ' therefore share one outline.
                        If GeometryMath.IsTwoLineColinear(frontTrunk.Location(True).GetStartPoint,
                                                                   frontTrunk.Location(True).GetEndPoint,
                                                                   endtrunk.Location(True).GetStartPoint,
                                                                   endtrunk.Location(True).GetEndPoint, 1) AndAlso
                                endtrunk.Width = frontTrunk.Width AndAlso
                                endtrunk.RightLeftOffset = frontTrunk.RightLeftOffset Then
                            listSame.Add(trunk)
                        Else
                            ' Leaves only the inner loop. The outer loop goes on to build this
                            ' run's outline.
                            Exit Do
                        End If
                    End If
                    indexCurrent += 1
                Loop

                ' An empty run means indexCurrent has reached the end of ListSpan, so the outer
                ' loop stops.
                If listSame.Count = 0 Then
                    Exit Do
                End If

                Dim profile As MxDrawPolyline = Nothing

                '取最边上的数据，
                If listSame.Count = 1 Then
                    ' A lone span keeps its own location, including any bulge.
                    profile = listSame(0).Location(True)
                Else

                    Dim pt1 As MxDrawPoint = listSame(0).Location(True).GetStartPoint
                    Dim pt2 As MxDrawPoint = listSame(listSame.Count - 1).Location(True).GetEndPoint

                    ' Several spans collapse to a straight line from the first start to the last
                    ' end, so any arc shape inside the run is lost.
                    profile = PolylineUtil.NewPolyline(New MxDrawPoint() {pt1, pt2}, False)
                End If


                Dim offsetProfile As MxDrawPolyline = XComponentParam.GetOffsetProfile(profile, listSame(0).Width / 2)

                If offsetProfile Is Nothing Then

                    ' A run whose offset fails is dropped. Its spans have already been consumed,
                    ' so the loop goes on with the next run.
                    Continue Do
                Else
                    listRes.Add(offsetProfile)
                End If

            Loop


            Return listRes
        End Function

        ''' <summary>
        ''' Walks forward along each span's first side, then backward along the second side, giving
        ''' one closed outline around the whole beam.
        ''' </summary>
        Public Function GetProfile() As MxDrawPolyline
            Dim resProfile As MxDrawPolyline = New MxDrawPolyline

            '从起点到终点
            For Each entity As CustomSpan In ListSpan
                Dim oneProfile As MxDrawPolyline = entity.Profile
                ' Each side's own arc is kept through its bulge. The vertex ending the side gets
                ' bulge 0, so the link to the next span is straight.
                resProfile.AddVertexAt(oneProfile.GetPointAt(0), oneProfile.GetBulgeAt(0), -1, -1)
                resProfile.AddVertexAt(oneProfile.GetPointAt(1), 0, -1, -1)
            Next

            '从终点到起点
            For i As Integer = ListSpan.Count - 1 To 0 Step -1
                Dim oneProfile As MxDrawPolyline = ListSpan(i).Profile
                ' Vertices 2 to 3 run from end back to start, which matches the reverse walk.
                resProfile.AddVertexAt(oneProfile.GetPointAt(2), oneProfile.GetBulgeAt(2), -1, -1)
                resProfile.AddVertexAt(oneProfile.GetPointAt(3), 0, -1, -1)
            Next

            ' Closing the polyline joins the last start-side vertex back to the first one.
            resProfile.IsClosedStatus = True

            Return resProfile
        End Function

        ''' <summary>
        ''' 获取同样规格的支
        ''' </summary>
        ''' <param name="sameIndex"></param>
        ''' <param name="frontList"></param>
        ''' <param name="endList"></param>
        Public Sub GetSameSpans(sameIndex As Integer, ByRef frontList As Generic.List(Of CustomSpan), ByRef endList As Generic.List(Of CustomSpan))


            Dim res As New List(Of CustomSpan)
            ' Runs get keys 0, 1, 2 in order, so SpanDic.Count - 1 is always the key of the newest
            ' run.
            Dim SpanDic As New Generic.Dictionary(Of Integer, Generic.List(Of CustomSpan))

            For Each trunk As CustomSpan In ListSpan
                If SpanDic.Count = 0 Then
                    Dim span As New Generic.List(Of CustomSpan)
                    span.Add(trunk)
                    SpanDic.Add(0, span)
                Else
                    '判断是否符合
                    Dim frontTrunk As CustomSpan = SpanDic(SpanDic.Count - 1)(0)
                    Dim endtrunk As CustomSpan = trunk
                    ' Compared with the run's first span on width, height, colinearity of
                    ' unshifted locations, and offset.
                    If endtrunk.Width = frontTrunk.Width AndAlso
                                endtrunk.Height = frontTrunk.Height AndAlso
                        GeometryMath.IsTwoLineColinear(endtrunk.Location(False).GetStartPoint,
                   endtrunk.Location(False).GetEndPoint,
                   frontTrunk.Location(False).GetStartPoint,
                   frontTrunk.Location(False).GetEndPoint, 1) AndAlso
                   endtrunk.RightLeftOffset = frontTrunk.RightLeftOffset Then
                        SpanDic(SpanDic.Count - 1).Add(endtrunk)
                    Else
                        Dim span As New Generic.List(Of CustomSpan)
                        span.Add(endtrunk)
                        SpanDic.Add(SpanDic.Count, span)
                    End If

                End If

            Next

            ' sameIndex is a boundary between runs. 0 returns only the first run as endList, a
            ' value equal to the run count returns only the last run as frontList, and any other
            ' value returns both neighbours. Unassigned outputs keep their incoming value, and a
            ' missing key throws KeyNotFoundException.
            If sameIndex = 0 Then
                endList = SpanDic(sameIndex)
            ElseIf sameIndex = SpanDic.Count Then
                frontList = SpanDic(sameIndex - 1)
            Else

                frontList = SpanDic(sameIndex - 1)
                endList = SpanDic(sameIndex)
            End If

        End Sub

        ''' <summary>
        ''' 获取起点到终点的起点线
        ''' </summary>
        ''' <returns></returns>
        Public Function GetLocation(Optional isGetOffset As Boolean = False) As MxDrawPolyline
            ' Concatenates each span's first segment into one open polyline. Where one span ends
            ' at the next span's start, that point appears twice.
            Dim location As MxDrawPolyline = New MxDrawPolyline
            '从起点到终点
            For Each entity As CustomSpan In ListSpan
                Dim oneProfile As MxDrawPolyline = entity.Location(isGetOffset)
                location.AddVertexAt(oneProfile.GetPointAt(0), oneProfile.GetBulgeAt(0), -1, -1)
                location.AddVertexAt(oneProfile.GetPointAt(1), 0, -1, -1)
            Next

            Return location
        End Function

    End Class

End Namespace
