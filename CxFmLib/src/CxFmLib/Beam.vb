' Models a beam as an ordered list of spans, where each span holds paragraphs (segments with start
' and end points, supports and widths), plus one BeamDim record describing the whole beam. The
' shared NewBeam and NewArcBeam factories build a beam from a paragraph, a paragraph group,
' existing spans or an arc selection, and pass the beam's BeamDim on to its spans. GetBeamErr
' checks span count, end supports, per-span height and width, and naming mode, collecting errors
' through AddError. ToLinkListSpan first snaps paragraphs inside each span onto one axis, then
' flips reversed paragraphs, then closes gaps between neighbouring spans by moving their touching
' endpoints.
Imports RaldaZa.MxBase
Imports BelneVia
Imports BelneVia.Box
Imports RenraRio
Imports RenraRio.DB
Imports DorroVio
Imports DorroVio.BeamInfo
Imports AlriDor
Imports MxDrawXLib
Imports Reinforce

Namespace CxFmLib
    ''' <summary>
    ''' Count, Item, Add and Remove expose the span list through IADUS; Insert sits outside that
    ''' interface and, unlike Add, never takes a BeamDim from the inserted span.
    ''' </summary>
    Public Class Beam
        Inherits ComponentBase
        Implements IADUS(Of GriderSpan)
        ' <summary>
        ' 梁的跨数
        ' </summary>
        Private mListGSA As New List(Of GriderSpan)

        ''' <summary>
        ''' The factories and InitBeamDim assign this same BeamDim object to every span, so spans
        ''' and beam read one shared dimension record.
        ''' </summary>
        Public Property BeamDim As BeamDim
        Public Property IsSupportBeam As Boolean
        Public Property MoreThenOneDimInGroupID As Integer = 0

        ''' <summary>
        ''' The order of precedence is a non-zero width on BeamDim, then the first span with an
        ''' in-situ dimension, then the real width of the first span. With a zero width and no
        ''' spans, the last step fails on the empty list.
        ''' </summary>
        Public Function GetWidth() As Integer
            If Me.BeamDim.Width <> 0 Then
                Return Me.BeamDim.Width
            Else
                For Each oGs In Me.mListGSA
                    If oGs.HasSituDim Then
                        Return oGs.SituWidth
                    End If
                Next
                Return Me.mListGSA(0).RealWidth
            End If
        End Function

        Public Function GetHeight() As Integer
            ' The BeamDim height wins unless it equals 10. In that case the first span with an
            ' in-situ dimension supplies the height, and if no span has one, the 10 itself is
            ' returned below.
            If Me.BeamDim.Height <> 10 Then
                Return Me.BeamDim.Height
            Else
                For Each oGs In Me.mListGSA
                    If oGs.HasSituDim Then
                        Return oGs.SituHeight
                    End If
                Next
            End If
            Return Me.BeamDim.Height
        End Function

        ''' <summary>
        ''' The private constructor means beams are only made by the shared factories, and each one
        ''' gets its API object id from AIApplication.GetMaxUpId.
        ''' </summary>
        Private Sub New()
            MyBase.SetApiObjctId(AIApplication.GetMaxUpId)
        End Sub

        ' <summary>
        ' 通过用户选择的梁创建
        ' </summary>
        Public Shared Function NewBeam(ByVal BeamDim As BeamInfo.BeamDim, ByVal pGriderParagraph As GriderParagraph) As Beam
            ' The result always has exactly one span holding just this paragraph, and the beam and
            ' the span share the BeamDim passed in.
            Dim oBeam As New Beam
            oBeam.BeamDim = BeamDim
            Dim newGSA As New GriderSpan
            newGSA.BeamDim = BeamDim
            newGSA.Add(pGriderParagraph)
            oBeam.Add(newGSA)
            Return oBeam
        End Function

        Public Shared Function NewBeam(ByVal BeamDim As BeamInfo.BeamDim, ByVal pGriderParagraph As GroupGriderParagraph) As Beam
            ' A one-paragraph group goes to the single-paragraph overload. Otherwise every
            ' paragraph is added in group order to one span, so this overload also returns a
            ' single span.
            If pGriderParagraph.Count = 1 Then
                Return NewBeam(BeamDim, pGriderParagraph.Item(0))
            End If
            Dim oBeam As New Beam
            oBeam.BeamDim = BeamDim
            Dim newGSA As New GriderSpan
            newGSA.BeamDim = BeamDim
            Dim i As Integer = 0
            While i <= pGriderParagraph.Count - 1
                Dim mGriderParagraph As GriderParagraph
                mGriderParagraph = pGriderParagraph.Item(i)
                newGSA.Add(mGriderParagraph)
                i += 1
            End While
            oBeam.Add(newGSA)
            Return oBeam
        End Function

        ' <summary>
        ' 由多个对象组成梁信息。。
        ' </summary>
        Public Shared Function NewBeam(ByVal listSpan As List(Of GriderSpan)) As Beam
            ' Nothing is returned for an empty list or when no span carries a BeamDim. The first
            ' non-null BeamDim then overwrites the dimension of every span, so all spans end up
            ' sharing it.
            If listSpan.Count = 0 Then
                Return Nothing
            End If
            Dim oBeam As New Beam
            For Each span In listSpan
                If span.BeamDim IsNot Nothing Then
                    oBeam.BeamDim = span.BeamDim
                    Exit For
                End If
            Next
            If oBeam.BeamDim Is Nothing Then
                Return Nothing
            End If
            For Each mgsa In listSpan
                mgsa.BeamDim = oBeam.BeamDim
                oBeam.Add(mgsa)
            Next
            Return oBeam
        End Function

        ' <summary>
        ' 添加圆弧梁选择的梁的集合。
        ' </summary>
        Public Shared Function NewArcBeam(ByVal pGoup As GroupGriderParagraph) As Beam
            ' Unlike NewBeam, each selected paragraph gets its own span, so a group of three
            ' paragraphs gives three spans. The group's first BeamDim is set afterwards and pushed
            ' to all spans by InitBeamDim; if it is Nothing, the spans keep whatever they had.
            Dim pBeamDim As BeamDim = pGoup.GetFirstBeamDim()
            Dim newBeam As New Beam
            For i As Integer = 0 To pGoup.Count - 1
                Dim newGSA As New GriderSpan
                newGSA.Add(pGoup.Item(i))
                newBeam.Add(newGSA)
            Next
            newBeam.BeamDim = pBeamDim
            newBeam.InitBeamDim()
            Return newBeam
        End Function

        ''' <summary>
        ''' 梁校核获取梁的错误信息.
        ''' </summary>
        Public Function GetBeamErr() As ErrorClass
            ' 端跨个数与编号不符.
            If Me.BeamDim.SpanNum <> Me.Count Then
                AddError(CptErrorType.BeamMissSpan)
            End If
            ' These flags are True when the end support is missing, so the cases below test for
            ' missing supports. Both reads need at least one span.
            Dim IsStartSupport As Boolean = mListGSA(0).StartSupport.IsNothing
            Dim IsEndSuppor As Boolean = mListGSA(mListGSA.Count - 1).EndSupport.IsNothing
            Dim cantileverBeam As ECantileverBeam = BeamDim.GetCantileverBeam
            ' All raises an error unless both ends have supports. The first A case expects the
            ' start without a support and the end with one. B expects both ends without supports.
            Select Case cantileverBeam
                Case ECantileverBeam.All
                    If IsStartSupport OrElse IsEndSuppor Then
                        AddError(CptErrorType.BeamMissSpan)  '非悬挑梁. 有一边不是支座
                    End If
                Case ECantileverBeam.A
                    If IsStartSupport = False OrElse IsEndSuppor = True Then
                        AddError(CptErrorType.BeamMissSpan)  '左悬挑 起点是支座或终点不是支座
                    End If
                Case ECantileverBeam.A
                    If IsStartSupport = IsEndSuppor Then
                        AddError(CptErrorType.BeamMissSpan)  '右悬挑 两边都不是支座
                    End If
                Case ECantileverBeam.B
                    If IsStartSupport = False OrElse IsEndSuppor = False Then
                        AddError(CptErrorType.BeamMissSpan)
                    End If
            End Select
            '跨间宽度与标注宽度不一致.
            For i = 0 To Me.mListGSA.Count - 1
                Dim gsa As GriderSpan = Me.mListGSA(i)
                ' Width is compared with a tolerance of 10, using the in-situ width when present
                ' and otherwise the span's BeamDim width. For example, an in-situ width of 300
                ' against a real width of 315 differs by 15 and is flagged, while 305 passes.
                If gsa.GetDrawHeight = 10 Then
                    AddError(CptErrorType.DimHeightNotSet)
                End If
                If gsa.HasSituDim Then
                    If Math.Abs(gsa.SituWidth - gsa.RealWidth) > 10 Then
                        AddError(CptErrorType.DimAttAndRealWidth)
                    End If
                Else
                    If Math.Abs(gsa.BeamDim.Width - gsa.RealWidth) > 10 Then
                        AddError(CptErrorType.DimAttAndRealWidth)
                    End If
                End If
                If gsa.DimNotSure Then
                    AddError(CptErrorType.DimNotSure)
                End If
            Next
            ' Any other NameMode value adds no naming error.
            Select Case BeamDim.NameMode
                Case ENameMode.NotNumber
                    AddError(CptErrorType.BeamNameNotNumber)
                Case ENameMode.NoMode
                    AddError(CptErrorType.BeamNameNoMode)
            End Select
            ' Err holds whatever AddError recorded in the checks above.
            Return Err
        End Function

        ' <summary>
        ' 按照顺序链接中线, 如果存在中线不连续则连接.
        ' </summary>
        ''' <returns>修改后的梁中线. </returns>
        Public Function ToLinkListSpan() As List(Of GriderSpan)
            '   1. 检查并设置中线.
            '   2. 判断中线是不相接.
            Me.CheckAndSetMidLine()
            '   3. 设置错误信息.
            Me.SetErrMidLine()

            ' CheckAndSetMidLine and SetErrMidLine have already changed paragraphs in place. With
            ' one span, the internal list itself is returned, not a copy.
            If Me.mListGSA.Count = 1 Then
                Return Me.mListGSA
            End If

            Dim listNewGsa As New List(Of GriderSpan)
            listNewGsa.Add(Me.mListGSA(0))

            For i As Integer = 1 To Me.mListGSA.Count - 1
                Dim lastSpan As GriderSpan = listNewGsa(listNewGsa.Count - 1)
                Dim currSpan As GriderSpan = Me.mListGSA(i)
                Dim lastPt As MxDrawPoint = lastSpan.Item(lastSpan.Count - 1).EndPt
                Dim currPt As MxDrawPoint = currSpan.Item(0).StartPt
                ' This is half the gap, so spans count as joined when their gap is under 0.02. For
                ' example, a gap of 0.015 gives 0.0075, and the span is added unchanged.
                Dim dis As Double = lastPt.DistanceTo(currPt) / 2

                ' 如果距离小于0.01  则直接连接.
                If dis < 0.01 Then
                    listNewGsa.Add(currSpan)
                Else
                    ' 如果距离大于0.01  则构造两条全新的线.
                    Dim pt As MxDrawPoint = MxMath.GeometryMath.GetCenterPoint(lastPt, currPt)  ' 中点
                    Dim currRadian As Double = MxMath.GeometryMath.GetLineRadian(currSpan.Item(0).StartPt, currSpan.Item(0).EndPt)
                    ' The point 1000 units out only fixes a second point of the guide line for
                    ' GetPedalPoint.
                    Dim pExtendPt As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(pt, MxMath.GeometryMath.AddRadian(currRadian, Math.PI / 2), 1000) '准线上的一点
                    lastSpan.Item(lastSpan.Count - 1).EndPt = MxMath.GeometryMath.GetPedalPoint(lastPt, pt, pExtendPt)
                    currSpan.Item(0).StartPt = MxMath.GeometryMath.GetPedalPoint(currPt, pt, pExtendPt)
                    '修复完成一条. 添加.
                    listNewGsa.Add(currSpan)
                End If
            Next
            Return listNewGsa
        End Function

        ' <summary>
        ' 检查并设置中线
        ' </summary>
        Private Sub CheckAndSetMidLine()
            ' In each span, paragraph indices are grouped by real width. For example, widths 300,
            ' 300 and 250 give {300:[0,1], 250:[2]}. Only spans with two or more distinct widths
            ' are adjusted, against the in-situ width, else the BeamDim width, else the first
            ' paragraph's width.
            For i As Integer = 0 To Me.mListGSA.Count - 1
                ' 1. 构建字典. key= 宽度   value= index
                Dim mDictKeyWidth As New Dictionary(Of Integer, List(Of Integer))
                For j As Integer = 0 To Me.mListGSA(i).Count - 1
                    Dim realWidth As Integer = Me.mListGSA(i).Item(j).RealWidth
                    If mDictKeyWidth.Keys.Contains(realWidth) Then
                        '更新
                        For Each entry In mDictKeyWidth
                            If entry.Key = realWidth Then
                                entry.Value.Add(j)
                                Exit For
                            End If
                        Next
                    Else
                        '新建
                        Dim listIndex As New List(Of Integer)
                        listIndex.Add(j)
                        mDictKeyWidth.Add(realWidth, listIndex)
                    End If
                Next
                ' 2. 两种宽度以上的开始校东
                If mDictKeyWidth.Count > 1 Then
                    If Me.mListGSA(i).HasSituDim Then
                        Me.SetMidLine(mDictKeyWidth, i, Me.mListGSA(i).SituWidth)
                    ElseIf Me.mListGSA(i).BeamDim IsNot Nothing Then
                        Me.SetMidLine(mDictKeyWidth, i, Me.mListGSA(i).BeamDim.Width)
                    Else
                        Me.SetMidLine(mDictKeyWidth, i, Me.mListGSA(i).Item(0).RealWidth)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' 传递参数进去的原始是.
        ''' </summary>
        Private Sub SetMidLine(WidthList As Dictionary(Of Integer, List(Of Integer)), i As Integer, width As Integer)
            ' A. 设置中线. 以选择的相近中线为主设置中线.
            Dim pAxisStart As MxDrawPoint = New MxDrawPointClass
            Dim pAxisEnd As MxDrawPoint = New MxDrawPointClass
            Dim YICHA As Double = Double.MaxValue
            Dim mAxIdList As New List(Of Integer)
            Dim wdth As Integer = 0
            For Each entry In WidthList
                If Math.Abs(entry.Key - width) < YICHA Then
                    YICHA = Math.Abs(entry.Key - width)
                    wdth = entry.Key
                    mAxIdList = entry.Value
                End If
            Next
            pAxisStart = Me.mListGSA(i).Item(mAxIdList(0)).StartPt
            pAxisEnd = Me.mListGSA(i).Item(mAxIdList(0)).EndPt

            ' Paragraphs of the chosen width that are not colinear within tolerance 1 are
            ' projected onto the axis. The axis paragraph itself is never moved, so the axis
            ' points stay fixed during the loop.
            For j = 1 To mAxIdList.Count - 1
                If MxMath.GeometryMath.IsTwoLineColinear(pAxisStart, pAxisEnd, Me.mListGSA(i).Item(mAxIdList(j)).StartPt, Me.mListGSA(i).Item(mAxIdList(j)).EndPt, 1) = False Then
                    Me.mListGSA(i).Item(mAxIdList(j)).StartPt = MxMath.GeometryMath.GetPedalPoint(Me.mListGSA(i).Item(mAxIdList(j)).StartPt, pAxisStart, pAxisEnd)
                    Me.mListGSA(i).Item(mAxIdList(j)).EndPt = MxMath.GeometryMath.GetPedalPoint(Me.mListGSA(i).Item(mAxIdList(j)).EndPt, pAxisStart, pAxisEnd)
                End If
            Next
            ' B. 设置剩余宽度的  错误中线.
            For Each entry In WidthList
                If entry.Key = wdth Then
                    Continue For '相同的跳过.
                End If
                For Each key In entry.Value
                    Me.mListGSA(i).Item(key).StartPt = MxMath.GeometryMath.GetPedalPoint(Me.mListGSA(i).Item(key).StartPt, pAxisStart, pAxisEnd)
                    Me.mListGSA(i).Item(key).EndPt = MxMath.GeometryMath.GetPedalPoint(Me.mListGSA(i).Item(key).EndPt, pAxisStart, pAxisEnd)
                Next
            Next
        End Sub

        ''' <summary>
        ''' The check is skipped for the whole beam if any paragraph has a non-zero Bulge, meaning
        ''' any arc.
        ''' </summary>
        Private Sub SetErrMidLine()
            '检查有无圆弧线.
            For i As Integer = 0 To Me.mListGSA.Count - 1
                For j As Integer = 0 To Me.mListGSA(i).Count - 1
                    Dim parag As GriderParagraph = Me.mListGSA(i).Item(j)
                    '如果有圆弧线的话, 则不继续.
                    If parag.Bulge <> 0 Then
                        Return
                    End If
                Next
            Next

            ' The reference direction runs from the first paragraph's start to the last
            ' paragraph's end and is computed once, before any swap below.
            Dim angle As Double = MxMath.GeometryMath.GetLineAngle(Me.mListGSA.First.Item(0).StartPt, Me.mListGSA.Last.Item(Me.mListGSA.Last.Count - 1).EndPt)
            ' 按照角度检查错误的中线.
            For i As Integer = 0 To Me.mListGSA.Count - 1
                For j As Integer = 0 To Me.mListGSA(i).Count - 1
                    Dim parag As GriderParagraph = Me.mListGSA(i).Item(j)
                    ' A paragraph pointing opposite to the reference within a tolerance of 20 is
                    ' reversed. Its supports are swapped along with its points, so each support
                    ' stays at its own point.
                    If MxMath.GeometryMath.IsInverseAngle(MxMath.GeometryMath.GetLineAngle(parag.StartPt, parag.EndPt), angle, 20) Then
                        Dim pt As MxDrawPoint = parag.StartPt
                        Dim ds As Support = parag.StartSupport
                        parag.StartPt = parag.EndPt
                        parag.StartSupport = parag.EndSupport
                        parag.EndPt = pt
                        parag.EndSupport = ds
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' The HashSet unions the paragraph ids of all spans, so an id shared by spans appears
        ''' once.
        ''' </summary>
        Public Function GetIds() As HashSet(Of Long)
            Dim mList As New HashSet(Of Long)
            For Each gsa As GriderSpan In Me.mListGSA
                mList.UnionWith(gsa.GetParagraphIds())
            Next
            Return mList
        End Function

        ''' <summary>
        ''' 初始化坐标系.挑空梁的时候只调用,[添加新的梁的数据字段],
        ''' </summary>
        Public Sub InitBeamDim()
            ' Without a BeamDim the spans keep their own dimensions.
            If BeamDim Is Nothing Then
                Return
            End If
            For Each pGSA In Me.mListGSA
                pGSA.BeamDim = BeamDim
            Next
        End Sub

        ''' <summary>
        ''' Only the first span is used, so on a bent or multi-span beam this is the first span's
        ''' direction. isAngle chooses GetLineAngle or GetLineRadian.
        ''' </summary>
        Public Function GetOrientation(ByVal isAngle As Boolean) As Double
            Dim ptStar As MxDrawPoint = Me.mListGSA.Item(0).GetStartPt
            Dim ptEnd As MxDrawPoint = Me.mListGSA.Item(0).GetEndPt
            If isAngle Then
                Return MxMath.GeometryMath.GetLineAngle(ptStar, ptEnd)
            Else
                Return MxMath.GeometryMath.GetLineRadian(ptStar, ptEnd)
            End If
        End Function

        Public ReadOnly Property Count As Integer Implements IADUS(Of GriderSpan).Count
            Get
                Return Me.mListGSA.Count
            End Get
        End Property

        Public Function Item(ByVal index As Integer) As GriderSpan Implements IADUS(Of GriderSpan).Item
            Return Me.mListGSA(index)
        End Function

        Public Sub Add(ByVal arg As GriderSpan) Implements IADUS(Of GriderSpan).Add
            ' Only the first added span that carries a BeamDim sets it; later spans never replace
            ' it.
            If Me.BeamDim Is Nothing Then
                If arg.BeamDim IsNot Nothing Then
                    Me.BeamDim = arg.BeamDim
                End If
            End If
            Me.mListGSA.Add(arg)
        End Sub

        Public Sub Remove(ByVal index As Integer) Implements IADUS(Of GriderSpan).Remove
            Me.mListGSA.RemoveAt(index)
        End Sub

        Public Sub Insert(ByVal index As Integer, ByVal pgs As GriderSpan)
            Me.mListGSA.Insert(index, pgs)
        End Sub

        Protected Overrides Function GetBoundingBox() As MxDrawPoints
            ' Each span's polyline contributes the two corner points of its box. CxBox then
            ' reduces them, and the same list is cleared and refilled with just the overall
            ' minimum and maximum corners.
            Dim points As MxDrawPoints = New MxDrawPointsClass
            For Each pGsa As GriderSpan In Me.mListGSA
                Dim pLine As MxDrawPolyline = pGsa.ToPolyline()
                Dim pBox As MxDrawPoints = pLine.GetBoundingBox2()
                points.Add2(pBox.Item(0))
                points.Add2(pBox.Item(1))
            Next
            Dim mbox As CxBox = New CxBox(points)
            points.RemoveAll()
            points.Add2(mbox.mMinPt)
            points.Add2(mbox.mMaxPt)
            Return points
        End Function
    End Class
End Namespace
