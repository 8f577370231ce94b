' Represents a beam as an ordered chain of span entities. Each span is stored on the beam's own
' custom entity as a handle under "g_span" plus a 1-based number, and "g_spanCount" holds how many
' slots are in use. Adding, inserting and merging spans rewrite those slots and each span's
' "g_spanIndex" so that GetSpan and GetSpans keep reading the chain in order. Inserting and
' merging then re-check the span makeup against the symbol's span string and mark the beam and its
' rebar entities write-enabled. End level offsets are spread linearly over the spans by
' accumulated length, section and rebar properties pass through to the beam symbol, and rebar
' entities are linked back by handle so they can be drawn, asserted, erased or cleared together.
Imports RenraRio.DB
Imports RenraRio.XDbSymble
Imports RenraRio.XDbEntity
Imports CxFmDBDM.XDbInstance.CurveTradtional
Imports BelneVia
Imports MxDrawXLib
Imports RaldaZa.MxBase

Namespace XDbInstance
    ''' <summary>
    ''' Abstract beam over a curve whose span wrappers come from the derived class. The beam's own
    ''' data lives in mCus (its custom entity) and mXSymble (its symbol).
    ''' </summary>
    Public MustInherit Class XInstanceBaseBeam
        Inherits XInstanceCurve

        ''' <summary>
        ''' Factory for span wrappers; GetSpan, GetSpans, AddSpan and InsertSpan all build wrappers
        ''' through it and then bind them with SetData, so the derived class decides the concrete
        ''' span type.
        ''' </summary>
        Protected MustOverride Function CreateXInstanceBaseBeamSpan() As XInstanceBaseBeamSpan

        ''' <summary>
        ''' The instance's symbol as the beam symbol it is, so that its span members can be read.
        ''' </summary>
        Public Shadows Function GetXSymble() As XSymbleBaseBeam
            ' TryCast yields Nothing when the base symbol is not a beam symbol, whereas the CType
            ' casts used by the properties below throw in that case.
            Return TryCast(MyBase.GetXSymble(), XSymbleBaseBeam)
        End Function

        '更新梁标注错误
        Public Sub SetErrStr(Optional ByVal isNeedRefresh As Boolean = True)
            ' Flags or clears the Beam_SpanNotMapping error by comparing how many spans the drawn
            ' chain has with how many the symbol's span string describes.
            Dim pBeamAcm = CType(mXSymble, XSymbleBaseBeam)
            '----------错误：梁图元不匹配
            '获取梁图元的水平梁段数——即梁段水平跨数
            Dim spanHorCountBeam As Integer = 0
            '获取梁段性质为悬挑的梁段数
            Dim spanHorCount As Integer = 0
            ' Spans labelled "悬挑" are counted as cantilevers, and every other span is counted as
            ' an ordinary span.
            Dim vSpans = GetSpans()
            For Each item In vSpans
                If item.spanNumName = "悬挑" Then
                    spanHorCount += 1
                Else
                    spanHorCountBeam += 1
                End If
            Next

            Dim sNum As Integer = 0
            Dim sCantilever As Integer = 0
            ' Expected counts come from the symbol's span string, and "A" is tested before "B" and
            ' "C", so a string containing several letters takes the first branch. For example, if
            ' GetSpanNum returns 4 for an "A" string, the chain must hold 3 ordinary spans and 1
            ' cantilever; for a "B" string it must hold 2 and 2.
            If pBeamAcm.SpanStr.Contains("A") Then
                sNum = pBeamAcm.GetSpanNum - 1
                sCantilever = 1
            ElseIf pBeamAcm.SpanStr.Contains("B") Then
                sNum = pBeamAcm.GetSpanNum - 2
                sCantilever = 2
            ElseIf pBeamAcm.SpanStr.Contains("C") Then
                sNum = 0
                sCantilever = 1
            Else
                sNum = pBeamAcm.GetSpanNum
                sCantilever = 0
            End If

            '判读两者数量
            If spanHorCountBeam = sNum AndAlso spanHorCount = sCantilever Then
                CptErrorTypeUtil.ClearCptErrorTypeError(GetEntity, CptErrorType.Beam_SpanNotMapping)
            Else
                CptErrorTypeUtil.AddError(GetEntity, CptErrorType.Beam_SpanNotMapping)
            End If

            ' Raising the event lets listeners redraw the error state; callers changing several
            ' things can pass False and refresh once at the end.
            If isNeedRefresh Then
                m_DbM.RaiseUpdataErrorEnd(m_DbM.CptCadObj, New CxEvent.UpdataErrorEndArgs(GetXSymble))
            End If
        End Sub


        <System.ComponentModel.Browsable(False)>
        Public Property StartLevelOffset As Double
            Get
                Dim vLevelOffset As Double = 0.0
                ' A value stored on the instance under "g_startLevelOffset" wins; if none is
                ' stored, the symbol's start offset is used.
                Dim bol = GetDouble("g_startLevelOffset",
                     vLevelOffset)
                If bol Then
                Else
                    vLevelOffset = CType(mXSymble, XSymbleBaseBeam).StartLevelOffset
                End If
                Return vLevelOffset
            End Get
            Set(ByVal value As Double)
                ' Rounded to three decimals before storing, so the stored value and the span
                ' interpolation below use the same number.
                value = Math.Round(value, 3)
                SetDouble("g_startLevelOffset",
                     value)

                '设置各个梁段的高差
                Dim bIsAdd As Boolean = False   '标示是否是增加高差
                Dim vOldOffset As Double = 0.0
                ' Rewrites every span's start and end offsets by straight-line interpolation from
                ' the new start value to the current EndLevelOffset, weighted by accumulated span
                ' length over the beam's location length.
                Dim vEndOffset As Double = EndLevelOffset
                '先找出增加下沉或增加上浮
                If value > vEndOffset Then
                    bIsAdd = False
                    vOldOffset = value - vEndOffset
                Else
                    bIsAdd = True
                    vOldOffset = vEndOffset - value
                End If

                '总长度
                Dim vSumLen As Double = GetLocationCuve.GetLength2
                Dim vCurLen As Double = 0.0
                For Each item In GetSpans()
                    ' The span start uses the length before this span and the span end uses the
                    ' length after it, so adjacent spans share the same offset at their joint.
                    Dim vNewOffset As Double = vOldOffset * vCurLen / vSumLen
                    If bIsAdd = False Then
                        item.StartLevelOffset = value - vNewOffset
                    Else
                        item.StartLevelOffset = value + vNewOffset
                    End If
                    vCurLen += item.GetLocationCuve.GetLength2
                    vNewOffset = vOldOffset * vCurLen / vSumLen
                    If bIsAdd = False Then
                        item.EndLevelOffset = value - vNewOffset
                    Else
                        item.EndLevelOffset = value + vNewOffset
                    End If
                Next
            End Set
        End Property
        <System.ComponentModel.Browsable(False)>
        Public Property EndLevelOffset As Double
            Get
                Dim vLevelOffset As Double = 0.0
                ' A stored "g_endLevelOffset" wins; otherwise the symbol's end offset is used.
                Dim bol = GetDouble("g_endLevelOffset",
                     vLevelOffset)
                If bol Then
                Else
                    vLevelOffset = CType(mXSymble, XSymbleBaseBeam).EndLevelOffset
                End If
                Return vLevelOffset
            End Get
            Set(ByVal value As Double)
                value = Math.Round(value, 3)
                SetDouble("g_endLevelOffset",
                     value)

                '设置各个梁段的高差
                Dim bIsAdd As Boolean = False   '标示是否是增加高差
                Dim vOldOffset As Double = 0.0
                ' Interpolates every span from the current StartLevelOffset to the new end value.
                ' When the end drops, vOldOffset is negative and is added; when it rises,
                ' vOldOffset is again negative (begin minus value) and is subtracted. Example:
                ' begin 0.1 and new end 0.5 give vOldOffset -0.4, so offsets grow from 0.1 to 0.5
                ' along the length.
                Dim vBeginOffset As Double = StartLevelOffset
                '先找出增加下沉或增加上浮
                If value < vBeginOffset Then
                    bIsAdd = False
                    vOldOffset = value - vBeginOffset
                Else
                    bIsAdd = True
                    vOldOffset = vBeginOffset - value
                End If

                '总长度
                Dim vSumLen As Double = GetLocationCuve.GetLength2
                Dim vCurLen As Double = 0.0
                For Each item In GetSpans()
                    Dim vNewOffset As Double = vOldOffset * vCurLen / vSumLen
                    If bIsAdd = True Then
                        item.StartLevelOffset = vBeginOffset - vNewOffset
                    Else
                        item.StartLevelOffset = vBeginOffset + vNewOffset
                    End If
                    vCurLen += item.GetLocationCuve.GetLength2
                    vNewOffset = vOldOffset * vCurLen / vSumLen
                    If bIsAdd = True Then
                        item.EndLevelOffset = vBeginOffset - vNewOffset
                    Else
                        item.EndLevelOffset = vBeginOffset + vNewOffset
                    End If
                Next
            End Set
        End Property
        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property sPt As MxDrawPoint
            Get
                ' Start of the first span, fetched by slot 1; this relies on that slot resolving
                ' to a span entity.
                Dim vSpan = GetSpan(0)
                Return vSpan.StartPt
            End Get
        End Property
        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property ePt As MxDrawPoint
            Get
                ' End of the span in the last slot counted by the stored span count, not by
                ' GetSpans.
                Dim vSpan = GetSpan(SpanCount - 1)
                Return vSpan.EndPt
            End Get
        End Property
        <System.ComponentModel.Browsable(False)>
        Public Property JzFirstPt As MxDrawPoint
            Get
                ' Point persisted on the beam entity under its own key; the beam does not compute
                ' it.
                Return mCus.GetPoint("g_jzFirstPt")
            End Get
            Set(ByVal value As MxDrawPoint)
                mCus.SetPoint("g_jzFirstPt", value)
            End Set
        End Property
        <System.ComponentModel.Browsable(False)>
        Public Property JzSecondPt As MxDrawPoint
            Get
                Return mCus.GetPoint("g_jzSecondPt")
            End Get
            Set(ByVal value As MxDrawPoint)
                mCus.SetPoint("g_jzSecondPt", value)
            End Set
        End Property
        <System.ComponentModel.Browsable(False)>
        Public Property UseColor As Boolean
            Get
                ' Stored as a double; only exactly 1 reads as True, and any other stored number
                ' reads as False.
                If mCus.GetDouble("g_useColor") = 1 Then
                    Return True
                End If
                Return False
            End Get
            Set(value As Boolean)
                If value Then
                    mCus.SetDouble("g_useColor", 1)
                Else
                    mCus.SetDouble("g_useColor", 0)
                End If
            End Set
        End Property
        Public Sub SetSpanCount(ByVal spanCount As Integer)
            ' Writes the count alone without touching the "g_span" handle slots; GetSpans and
            ' GetSpan then read slots 1 up to this count.
            mCus.SetLong("g_spanCount", spanCount)
        End Sub
        ''' <summary>
        ''' The rebar properties from here on read and write straight through to the beam symbol,
        ''' and the CType cast throws if the symbol is not a beam symbol.
        ''' </summary>
        <System.ComponentModel.Category("钢筋")>
        <Sort.PropertyOrder(31)>
        <System.ComponentModel.DisplayName("箍筋")>
        Public Property Hooppj As String
            Get
                Dim pBeamDim = CType(mXSymble, XSymbleBaseBeam)
                Return pBeamDim.Hooppj
            End Get
            Set(ByVal value As String)
                Dim pBeamDim = CType(mXSymble, XSymbleBaseBeam)
                pBeamDim.Hooppj = value
            End Set
        End Property

        <System.ComponentModel.Browsable(False)>
        Public Property StirrupsNum As Integer
            Get
                Dim pBeamDim = CType(mXSymble, XSymbleBaseBeam)
                Return pBeamDim.StirrupsNum
            End Get
            Set(ByVal value As Integer)
                Dim pBeamDim = CType(mXSymble, XSymbleBaseBeam)
                pBeamDim.StirrupsNum = value
            End Set
        End Property
        <System.ComponentModel.DisplayName("上部通长筋")>
        <Sort.PropertyOrder(32)>
        <System.ComponentModel.Category("钢筋")>
        Public Property JzUp As String
            Get
                Dim pBeamDim = CType(mXSymble, XSymbleBaseBeam)
                Return pBeamDim.JzUp
            End Get
            Set(ByVal value As String)
                Dim pBeamDim = CType(mXSymble, XSymbleBaseBeam)
                pBeamDim.JzUp = value
            End Set
        End Property
        <Sort.PropertyOrder(33)>
        <System.ComponentModel.Category("钢筋")>
        <System.ComponentModel.DisplayName("下部通长筋")>
        Public Property JzDown As String
            Get
                Dim pBeamDim = CType(mXSymble, XSymbleBaseBeam)
                Return pBeamDim.JzDown
            End Get
            Set(ByVal value As String)
                Dim pBeamDim = CType(mXSymble, XSymbleBaseBeam)
                pBeamDim.JzDown = value
            End Set
        End Property
        <System.ComponentModel.DisplayName("腰筋")>
        <System.ComponentModel.Category("钢筋")>
        <Sort.PropertyOrder(34)>
        Public Property Sidesteel As String
            Get
                Dim pBeamDim = CType(mXSymble, XSymbleBaseBeam)
                Return pBeamDim.Sidesteel
            End Get
            Set(ByVal value As String)
                Dim pBeamDim = CType(mXSymble, XSymbleBaseBeam)
                pBeamDim.Sidesteel = value
            End Set
        End Property
        <Sort.PropertyOrder(35)>
        <System.ComponentModel.Category("钢筋")>
        <System.ComponentModel.DisplayName("拉筋")>
        Public Property Brace As String
            Get
                Dim pBeamDim = CType(mXSymble, XSymbleBaseBeam)
                Return pBeamDim.Brace
            End Get
            Set(ByVal value As String)
                Dim pBeamDim = CType(mXSymble, XSymbleBaseBeam)
                pBeamDim.Brace = value
            End Set
        End Property
        ''' <summary>
        ''' Width and Height pass through to the symbol like the rebar strings, but their setters
        ''' also call UpdateText so the annotation reflects the new section size.
        ''' </summary>
        <Sort.PropertyOrder(21)>
        <System.ComponentModel.Category("尺寸")>
        <System.ComponentModel.DisplayName("截面宽(mm)")>
        Public Property Width As Integer
            Get
                Dim pBeamDim = CType(mXSymble, XSymbleBaseBeam)
                Return pBeamDim.Width
            End Get
            Set(ByVal value As Integer)
                Dim pBeamDim = CType(mXSymble, XSymbleBaseBeam)
                pBeamDim.Width = value
                ' Refreshes the displayed text after the symbol's width changes.
                UpdateText()
            End Set
        End Property
        <Sort.PropertyOrder(22)>
        <System.ComponentModel.Category("尺寸")>
        <System.ComponentModel.DisplayName("截面高(mm)")>
        Public Property Height As Integer
            Get
                Dim pBeamDim = CType(mXSymble, XSymbleBaseBeam)
                Return pBeamDim.Height
            End Get
            Set(ByVal value As Integer)
                Dim pBeamDim = CType(mXSymble, XSymbleBaseBeam)
                pBeamDim.Height = value
                ' Refreshes the displayed text after the symbol's height changes.
                UpdateText()
            End Set
        End Property
        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property SpanCount As Integer
            Get
                ' The stored slot count; this can exceed GetSpans().Count when some slot's handle
                ' no longer resolves to a custom entity.
                Return mCus.GetLong("g_spanCount")
            End Get
        End Property
        <System.ComponentModel.DisplayName("实际跨数")>
        <Sort.PropertyOrder(23)>
        <System.ComponentModel.Category("尺寸")>
        Public ReadOnly Property SpanCountStr As String
            Get '默认实际跨数跟随梁段数走
                ' Derives the span string from the drawn chain: isA means the first span has a
                ' start support, and isC means the last span has an end support.
                Dim spanList As List(Of XInstanceBaseBeamSpan) = GetSpans()

                Dim isA = spanList.Count > 0 AndAlso Not String.IsNullOrWhiteSpace(spanList(0).StartSupportHandle)
                Dim isC = spanList.Count > 0 AndAlso Not String.IsNullOrWhiteSpace(spanList(spanList.Count - 1).EndSupportHandle)

                ' The default is the span count as text, so 0 spans give "0", and fully supported
                ' chains give their count.
                Dim vSpanStr As String = spanList.Count
                Select Case spanList.Count
                    Case 0
                    Case 1
                        ' A single span missing either support becomes "悬挑"; with both supports it
                        ' stays "1".
                        If Not isA OrElse Not isC Then
                            vSpanStr = "悬挑"
                        End If
                    Case 2
                        ' Two spans with no end supports give "B"; with exactly one end support
                        ' they give "一跨一悬挑"; with both they stay "2".
                        If Not isA AndAlso Not isC Then
                            vSpanStr = "B"
                        ElseIf Not isA AndAlso isC OrElse isA AndAlso Not isC Then
                            vSpanStr = "一跨一悬挑"
                        End If
                    ' For three or more spans, & binds looser than -, so 4 spans with neither end
                    ' support give "2B", and 4 spans with one support give "3A".
                    Case Else
                        If isA AndAlso isC Then
                            vSpanStr = spanList.Count
                        ElseIf Not isA AndAlso Not isC Then
                            vSpanStr = spanList.Count - 2 & "B"
                        Else
                            vSpanStr = spanList.Count - 1 & "A"
                        End If
                End Select
                Return vSpanStr
            End Get
        End Property
        <Sort.PropertyOrder(24)>
        <System.ComponentModel.Category("尺寸")>
        <System.ComponentModel.DisplayName("标注跨数")>
        Public ReadOnly Property SpanStr As String
            Get
                ' The symbol's annotated span string; SetErrStr checks the drawn chain against
                ' this value.
                Dim beamSpamData = CType(mXSymble, XSymbleBaseBeam)
                Return beamSpamData.SpanStr
            End Get
        End Property
        ''' <summary>
        ''' Appends a span after the current last slot; w and h are written as the span's "g_unidir"
        ''' and "g_bidir" values.
        ''' </summary>
        Public Function AddSpan(ByVal pLine As MxDrawPolyline, Optional ByVal w As Integer = 0, Optional ByVal h As Integer = 0) As XInstanceBaseBeamSpan
            ' Lines shorter than 50 are rejected before any entity is created, so the caller gets
            ' Nothing and the beam is unchanged.
            If pLine.GetLength2() < 50 Then
                Return Nothing
            End If
            Dim pCus As MxDrawCustomEntity = DrawXInstance.CreateMxCustomEntity(mCadObj, GlobalStrBase.g_Beam_Span_Name)
            ' New 1-based span number is the stored count plus one; for the first span vOffLen
            ' stays 0.
            Dim index As Integer = mCus.GetLong("g_spanCount") + 1
            '修正长度补差
            Dim vOffLen As Double
            If index <> 1 Then
                ' The previous span is slot index-1, which is passed to GetSpan as 0-based
                ' index-2.
                Dim vLastSpan = GetSpan(index - 2)
                If Not vLastSpan Is Nothing Then
                    Dim vLasLine = vLastSpan.GetLocationCuve
                    ' Whether or not the new line is parallel to the previous span, the gap
                    ' vector's length is taken as the offset. It is positive when the gap's angle
                    ' is within 0.01 rad of the previous span's direction turned by π/2, and
                    ' negative otherwise. The new line is then moved so its start meets the
                    ' previous span's end.
                    If MxMath.GeometryMath.IsParallel(vLasLine.GetStartPoint, vLasLine.GetEndPoint, pLine.GetStartPoint, pLine.GetEndPoint, 0.001, False) Then
                        Dim vLinkVec = pLine.GetStartPoint().SumVector(vLasLine.GetEndPoint)
                        Dim vJjAngle = MxMath.GeometryMath.AddRadian(MxMath.GeometryMath.GetLineRadian(vLasLine.GetStartPoint, vLasLine.GetEndPoint), Math.PI / 2)
                        If Math.Abs(vLinkVec.Angle() - vJjAngle) < 0.01 Then  '在轴线之上
                            vOffLen = vLinkVec.Length()
                        Else
                            vOffLen = -vLinkVec.Length()
                        End If
                        pLine.Move(pLine.GetStartPoint, vLasLine.GetEndPoint)
                    Else
                        Dim vLinkVec = pLine.GetStartPoint().SumVector(vLasLine.GetEndPoint)
                        Dim vJjAngle = MxMath.GeometryMath.AddRadian(MxMath.GeometryMath.GetLineRadian(vLasLine.GetStartPoint, vLasLine.GetEndPoint), Math.PI / 2)
                        If Math.Abs(vLinkVec.Angle() - vJjAngle) < 0.01 Then  '在轴线之上
                            vOffLen = vLinkVec.Length()
                        Else
                            vOffLen = -vLinkVec.Length()
                        End If
                        pLine.Move(pLine.GetStartPoint, vLasLine.GetEndPoint)
                    End If
                End If
            End If
            ' Location points, span number, w, h and layer are all written between BeginSetValue
            ' and EntSetValue.
            pCus.BeginSetValue()
            XComponentParam.SetCurveComponentLocationPoints(pCus, pLine)
            pCus.SetLong("g_spanIndex", index)
            pCus.SetLong("g_unidir", w)
            pCus.SetLong("g_bidir", h)
            pCus.Layer = GlobalStrBase.g_Beam_Span_Layer
            pCus.EntSetValue()
            ' The count and the handle slot are both needed for GetSpan and GetSpans to find the
            ' new span; writing only one would hide the span or read a wrong slot.
            mCus.SetLong("g_spanCount", index)

            mCus.SetString("g_span" & index, pCus.handle)
            pCus.AssertWriteEnabled()

            Dim data As XInstanceBaseBeamSpan = CreateXInstanceBaseBeamSpan()
            data.SetData(Me, pCus)
            ' Only gaps over 25 in magnitude become the span's side offset, rounded away from
            ' zero, so -37.5 becomes -38 and a gap of 20 is dropped.
            If Math.Abs(vOffLen) > 25 Then
                data.RightLeftOffset = Math.Round(vOffLen, MidpointRounding.AwayFromZero)
            End If
            Return data
        End Function

        ''' <summary>
        ''' Splits the 1-based span oriSpanNum at insertPt into two spans, with pHandle as the
        ''' support at the split point.
        ''' </summary>
        Public Function InsertSpan(ByVal oriSpanNum As Integer, ByVal insertPt As MxDrawPoint, ByVal pHandle As String) As XInstanceBaseBeamSpan
            '得到第oriSpanNum跨的数据
            Dim orgSpanData As XInstanceBaseBeamSpan = GetSpan(oriSpanNum - 1)
            Dim orgBeamSpan As MxDrawCustomEntity = orgSpanData.GetEntity
            Dim bulge1 As Double = 0, bulge2 As Double = 0

            ' For a curved span, an arc is fitted through start, split point and end, and each
            ' half's bulge is rebuilt from the angles of its ends to the arc centre; the sign
            ' follows the original bulge.
            If orgSpanData.Bulge <> 0 Then
                Dim arc As MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(orgSpanData.StartPt, insertPt, orgSpanData.EndPt)
                Dim a1 As Double = MxMath.GeometryMath.GetLineRadian(orgSpanData.EndPt, arc.Center)
                Dim a2 As Double = MxMath.GeometryMath.GetLineRadian(insertPt, arc.Center)
                Dim a3 As Double = MxMath.GeometryMath.GetLineRadian(orgSpanData.StartPt, arc.Center)
                If orgSpanData.Bulge > 0 Then
                    bulge1 = MxMath.PolylineUtil.GetBulge(a3, a2)
                    bulge2 = MxMath.PolylineUtil.GetBulge(a2, a1)
                Else
                    bulge1 = -MxMath.PolylineUtil.GetBulge(a2, a3)
                    bulge2 = -MxMath.PolylineUtil.GetBulge(a1, a2)
                End If
            End If

            Dim beamLine1 As MxDrawPolyline = New MxDrawPolyline()
            beamLine1.AddVertexAt(orgSpanData.StartPt, bulge1, -1, -1)
            beamLine1.AddVertexAt(insertPt, 0, -1, -1)
            ' Either half shorter than 10 aborts with Nothing before the original span is reshaped
            ' or any entity is created.
            If beamLine1.GetLength2 < 10 Then
                Return Nothing
            End If
            '新的第oriSpanNum + 1跨数据
            Dim beamLine2 As MxDrawPolyline = New MxDrawPolyline()
            beamLine2.AddVertexAt(insertPt, bulge2, -1, -1)
            beamLine2.AddVertexAt(orgSpanData.EndPt, 0, -1, -1)
            If beamLine2.GetLength2 < 10 Then
                Return Nothing
            End If

            ' The original entity keeps its slot and is shortened to the first half; the new
            ' entity takes the second half.
            XComponentParam.SetCurveComponentLocationPoints(orgBeamSpan, beamLine1)
            Dim newBeamSpan As MxDrawCustomEntity = DrawXInstance.CreateMxCustomEntity(mCadObj, GlobalStrBase.g_Beam_Span_Name)
            newBeamSpan.BeginSetValue()
            XComponentParam.SetCurveComponentLocationPoints(newBeamSpan, beamLine2)
            newBeamSpan.SetLong("g_spanIndex", oriSpanNum + 1)
            ' Unit, end support, range, top level, stake values and the same-dimension flag are
            ' copied from the original, so the second half keeps its settings.
            newBeamSpan.SetString("g_unit", orgBeamSpan.GetString("g_unit"))
            newBeamSpan.SetString("g_endSupporthandle", orgBeamSpan.GetString("g_endSupporthandle"))
            newBeamSpan.SetString("g_range", orgBeamSpan.GetString("g_range"))
            newBeamSpan.SetString("g_topLevel", orgBeamSpan.GetString("g_topLevel"))
            newBeamSpan.SetString("g_centralStake", orgBeamSpan.GetString("g_centralStake"))
            newBeamSpan.SetString("g_baseOnStake", orgBeamSpan.GetString("g_baseOnStake"))
            newBeamSpan.SetLong("g_bSameDim", orgBeamSpan.GetLong("g_bSameDim"))
            ' On-site width and height are carried over only when the original span has them;
            ' otherwise they are written as 0.
            If orgSpanData.HasSituDim Then ' 判断原来的梁段是否有现场实体尺寸
                newBeamSpan.SetLong("g_unidir", orgSpanData.SituWidth)
                newBeamSpan.SetLong("g_bidir", orgSpanData.SituHeight)
            Else
                newBeamSpan.SetLong("g_unidir", 0)
                newBeamSpan.SetLong("g_bidir", 0)
            End If

            newBeamSpan.Layer = GlobalStrBase.g_Beam_Span_Layer
            newBeamSpan.EntSetValue()

            Dim oldSpanCount As Integer = mCus.GetLong("g_spanCount")
            ' The list is read before the count changes, so list entry i-2 is the old span i-1.
            Dim gSpanList As List(Of XInstanceBaseBeamSpan) = GetSpans()
            '如果新增一跨不是最后一跨
            If oriSpanNum + 2 <= oldSpanCount + 1 Then
                For i = oriSpanNum + 2 To oldSpanCount + 1
                    For j = 0 To gSpanList.Count - 1
                        If i - 2 = j Then
                            Dim gSpan As XInstanceBaseBeamSpan = gSpanList(j) '原来的第i - 1跨，现在是i跨
                            gSpan.GetEntity.SetLong("g_spanIndex", i)
                            mCus.SetString("g_span" & i, gSpan.GetEntity.Handle)
                            Exit For
                        End If
                    Next
                Next
            End If
            mCus.SetLong("g_spanCount", oldSpanCount + 1)
            mCus.SetString("g_span" & oriSpanNum + 1, newBeamSpan.handle)
            Dim newSpanData As XInstanceBaseBeamSpan = CreateXInstanceBaseBeamSpan()
            newSpanData.SetData(Me, newBeamSpan)

            ' The new span starts at the split support and inherits the original end support; the
            ' original's end is read before it is overwritten by the split support.
            newSpanData.StartSupportHandle = pHandle

            newSpanData.EndSupportHandle = orgSpanData.EndSupportHandle
            orgSpanData.EndSupportHandle = pHandle

            ' Only the new span's rebar is drawn here; SetErrStr re-checks the span makeup and
            ' AsserMe marks the beam and all rebar entities write-enabled.
            newSpanData.DrawSpanRebar()
            SetErrStr()

            '跟新梁和梁段属性
            AsserMe()

            Return newSpanData
        End Function

        ''' <summary>
        ''' Joins the 1-based spans merge1 and merge2 into the first one, keeping merge1's entity
        ''' and erasing merge2's.
        ''' </summary>
        Public Function MergeSpan(ByVal merge1 As Integer, ByVal merge2 As Integer) As XInstanceBaseBeamSpan
            Dim pSpan As XInstanceBaseBeamSpan = GetSpan(merge1 - 1)
            Dim pCus As MxDrawCustomEntity = pSpan.GetEntity
            Dim pSpan2 As XInstanceBaseBeamSpan = GetSpan(merge2 - 1)
            Dim pCus2 As MxDrawCustomEntity = pSpan2.GetEntity
            Dim vBulge As Double = 0.0
            ' Only the first span's bulge decides curvature; a curved first span gets an arc
            ' fitted through its start, its end and the second span's end.
            If pSpan.Bulge <> 0 Then
                Dim vBgArc = MxGraphic.GraphicConstruct.ConstructArc(pSpan.StartPt, pSpan.EndPt, pSpan2.EndPt)
                Dim vAgl1 = MxMath.GeometryMath.GetLineAngle(pSpan.StartPt, vBgArc.Center)
                Dim vAngl2 = MxMath.GeometryMath.GetLineAngle(pSpan2.EndPt, vBgArc.Center)
                vBulge = MxMath.PolylineUtil.GetBulge(vAgl1, vAngl2)
            End If
            Dim nline As MxDrawPolyline = New MxDrawPolyline '创建新的单跨跨
            nline.AddVertexAt(pSpan.StartPt, vBulge, -1, -1)
            nline.AddVertexAt(pSpan2.EndPt, 0, -1, -1)

            ' The new two-vertex geometry is written directly into the entity's "g_bulge" and
            ' "g_array" keys, numbered from 1.
            For i As Integer = 0 To nline.NumVerts - 1
                Dim j = i + 1
                pCus.SetDouble("g_bulge" & j, nline.GetBulgeAt(i))
                pCus.SetPoint("g_array" & j, nline.GetPointAt(i))
            Next
            ' The merged span takes the second span's end support both on the entity key and
            ' through the wrapper.
            pCus.SetString("g_endSupporthandle", pCus2.GetString("g_endSupporthandle"))
            pSpan.EndSupportHandle = pSpan2.EndSupportHandle

            ' The second span's rebar is erased before its entity so its linked rebar is not left
            ' behind.
            pSpan2.EraseSpanRebar()
            pCus2.Erase()
            Dim vSpanCount As Integer = mCus.GetLong("g_spanCount")
            Dim gSpanList As List(Of XInstanceBaseBeamSpan) = GetSpans()
            '如果合并跨后面还有跨
            If merge2 <= vSpanCount - 1 Then
                For i = merge2 To vSpanCount - 1
                    For j = 0 To gSpanList.Count - 1
                        If j = i Then
                            Dim gSpan As XInstanceBaseBeamSpan = gSpanList(j) '原来的第i + 1跨，现在是i跨
                            gSpan.GetEntity.SetLong("g_spanIndex", i)
                            mCus.SetString("g_span" & i, gSpan.GetHandle)
                            Exit For
                        End If
                    Next
                Next
            End If
            mCus.SetLong("g_spanCount", vSpanCount - 1)

            SetErrStr()

            '跟新梁和梁段属性
            AsserMe()

            Return pSpan
        End Function

        ''' <summary>
        ''' Takes a 0-based index and reads slot index+1; it returns Nothing when the handle does
        ''' not resolve to a custom entity, and builds a fresh wrapper on each call.
        ''' </summary>
        Public Function GetSpan(ByVal index As Integer) As XInstanceBaseBeamSpan
            Dim spanHandle As String = mCus.GetString("g_span" & index + 1)
            Dim pSpan As MxDrawCustomEntity = TryCast(mCadObj.HandleToObject(spanHandle), MxDrawCustomEntity)
            If pSpan Is Nothing Then
                Return Nothing
            Else
                Dim data As XInstanceBaseBeamSpan = CreateXInstanceBaseBeamSpan()
                data.SetData(Me, pSpan)

                Return data
            End If
        End Function

        ''' <summary>
        ''' Direction of the first span's chord from start to end; Double.MaxValue signals that
        ''' there is no first span.
        ''' </summary>
        Public Function GetOrientation(ByVal isAngle As Boolean) As Double
            Dim pData As XInstanceBaseBeamSpan = GetSpan(0)
            If pData Is Nothing Then
                Return Double.MaxValue
            End If
            Dim pt1 As MxDrawPoint = pData.StartPt
            Dim pt2 As MxDrawPoint = pData.EndPt
            ' isAngle selects GetLineAngle; otherwise GetLineRadian is used.
            If isAngle Then
                Return MxMath.GeometryMath.GetLineAngle(pt1, pt2)
            Else
                Return MxMath.GeometryMath.GetLineRadian(pt1, pt2)
            End If
        End Function

        Public Sub DrawBeamRebar()
            ' The beam-wide "g_JZ" rebar is linked to the beam's own handle with span number 1,
            ' and its handle is kept so AsserRebar and EraseBeamRebar can find it.
            Dim tHandle = DrawBeamRebar(GlobalStrBase.g_JZ, 1, mCus.handle)
            mCus.SetString("g_JzBoundHandle", tHandle)
            For Each span In GetSpans()
                span.DrawSpanRebar()
            Next
        End Sub

        ''' <summary>
        ''' Creates one rebar entity linked back to mHandle and returns its handle for the caller to
        ''' store.
        ''' </summary>
        Public Function DrawBeamRebar(ByVal pRebarName As String, ByVal spanNum As Integer, ByVal mHandle As String) As String
            Dim pLayer = ""
            ' Layer is chosen by rebar type: JZ, busbar or main bar, side bar, and everything
            ' else.
            If pRebarName = GlobalStrBase.g_JZ Then
                pLayer = GlobalStrBase.g_Beam_JX_Layer
            ElseIf pRebarName = GlobalStrBase.g_Busbar OrElse pRebarName = GlobalStrBase.g_ZhuJin Then
                pLayer = GlobalStrBase.g_Beam_Span_up_steel_Layer
            ElseIf pRebarName = GlobalStrBase.g_Sidesteel Then
                pLayer = GlobalStrBase.g_Beam_side_steel_Layer
            Else
                pLayer = GlobalStrBase.g_Beam_other_Layer
            End If

            Dim pRebar = DrawXInstance.CreateMxCustomEntity(m_DbM.CptCadObj, XGlobalStrBase.g_CadLinkBeamRebarName)
            pRebar.BeginSetValue()
            pRebar.SetString(XGlobalStrBase.g_cad_rebar_type, pRebarName)
            pRebar.SetString(XGlobalStrBase.g_linkBeamHandleKey, mHandle)
            pRebar.SetLong(XGlobalStrBase.g_spanNumKey, spanNum) '此钢筋对应第几跨梁段
            pRebar.Layer = pLayer
            pRebar.EntSetValue()
            ' Fixed draw-order value 100001 applied to each created rebar entity.
            m_DbM.CptCadObj.SetEntityDrawOrder(pRebar.ObjectID, 100001)
            Return pRebar.handle
        End Function
        Public Sub AsserMe()
            ' The beam entity is marked write-enabled first, then its rebar entities.
            mCus.AssertWriteEnabled()
            AsserRebar()
        End Sub
        Public Sub AsserRebar()
            Dim JzBoundHandle As String = mCus.GetString("g_JzBoundHandle")
            ' An empty or missing handle skips the beam-wide rebar; a handle that no longer
            ' resolves is also skipped.
            If Not JzBoundHandle Is Nothing AndAlso Not JzBoundHandle = "" Then
                Dim ent = m_DbM.CptCadObj.HandleToObject(JzBoundHandle)
                If Not ent Is Nothing Then
                    Dim cus As MxDrawCustomEntity = ent
                    cus.AssertWriteEnabled()
                End If
            End If
            Dim i As Integer = 0
            ' Each span receives its 1-based position in the resolved list, which differs from its
            ' slot number if an earlier slot did not resolve.
            For Each span In GetSpans()
                i += 1
                span.AsserSpanRebar(i)
            Next
        End Sub
        Public Sub EraseBeamRebar()
            Dim JzBoundHandle As String = mCus.GetString("g_JzBoundHandle")
            If Not JzBoundHandle Is Nothing AndAlso Not JzBoundHandle = "" Then
                Dim ent = m_DbM.CptCadObj.HandleToObject(JzBoundHandle)
                If Not ent Is Nothing Then
                    Dim cus As MxDrawCustomEntity = ent
                    cus.Erase()
                End If
                ' The key is cleared even when the rebar entity was not found, so later calls skip
                ' it.
                mCus.SetString("g_JzBoundHandle", "")
            End If
            For Each span In GetSpans()
                span.EraseSpanRebar()
            Next
        End Sub
        ''' <summary>
        ''' Removes the support entity at the start (isStart True) or end of the 1-based span
        ''' spanNum, using the span entity's "g_ZzHandle" or "g_ZzHandle2" key.
        ''' </summary>
        Public Sub EraseZZ(ByVal isStart As Boolean, ByVal spanNum As Integer)
            Dim pSpan As XInstanceBaseBeamSpan = GetSpan(spanNum - 1)
            Dim handle As String = mCus.GetString("g_span" & spanNum)
            Dim pCus As MxDrawCustomEntity = TryCast(m_DbM.CptCadObj.HandleToObject(handle), MxDrawCustomEntity)
            If isStart Then
                handle = pCus.GetString("g_ZzHandle")
                ' Nothing and "" both compare equal to "" in VB, so a missing key exits without
                ' changes.
                If (handle Is Nothing) Or handle = "" Then
                    Exit Sub
                End If
                ' An already erased support is left alone, and the span's support handle and key
                ' are kept in that case.
                Dim bErase As Boolean = RaldaZa.MxBase.MxCustomMethod.IsErased(mCadObj, handle)
                If Not bErase Then
                    Dim obj = mCadObj.HandleToObject(handle)
                    If Not obj Is Nothing Then
                        CType(obj, MxDrawEntity).Erase()
                        ' After erasing, both the wrapper's start support and the stored key are
                        ' cleared, so SpanCountStr and SetErrStr no longer see a support there.
                        pSpan.StartSupportHandle = ""
                        pCus.SetString("g_ZzHandle", "")
                    End If
                End If
            Else
                handle = pCus.GetString("g_ZzHandle2")
                If (handle Is Nothing) Or handle = "" Then
                    Exit Sub
                End If
                Dim bErase As Boolean = RaldaZa.MxBase.MxCustomMethod.IsErased(mCadObj, handle)
                If Not bErase Then
                    Dim obj = mCadObj.HandleToObject(handle)
                    If Not obj Is Nothing Then
                        CType(obj, MxDrawEntity).Erase()
                        pSpan.EndSupportHandle = ""
                        pCus.SetString("g_ZzHandle2", "")
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Delegates to each resolved span; spans whose slots do not resolve are not visited.
        ''' </summary>
        Public Sub ClearBeamRebar()
            For Each span In GetSpans()
                span.ClearSpanRebar()
            Next
        End Sub

        Public Function GetSpans() As List(Of XInstanceBaseBeamSpan)
            Dim vSpanCount As Integer = mCus.GetLong("g_spanCount")
            Dim spanList As New List(Of XInstanceBaseBeamSpan)
            ' Reads slots 1 to the stored count in order and skips any slot whose handle does not
            ' resolve, so the result can be shorter than SpanCount; a count of 0 gives an empty
            ' list.
            For i As Integer = 1 To vSpanCount
                Dim handle As String = mCus.GetString("g_span" & i)
                Dim pCus As MxDrawCustomEntity = TryCast(mCadObj.HandleToObject(handle), MxDrawCustomEntity)
                If pCus Is Nothing Then
                    Continue For
                End If
                Dim data As XInstanceBaseBeamSpan = CreateXInstanceBaseBeamSpan()
                data.SetData(Me, pCus)
                spanList.Add(data)
            Next
            Return spanList
        End Function


        ''' <summary>
        ''' 梁按区段分成组
        ''' </summary>
        Public Function GetBeamSpanGroups() As List(Of BeamSpanGroup)
            ' Greedy grouping of consecutive spans. The first remaining span opens a group, and
            ' the next remaining span joins while the test passes; the first failure closes the
            ' group and that span opens the next one.
            Dim pGroupList As New List(Of BeamSpanGroup)
            Dim spanList = GetSpans()
            Dim i As Integer = 0
            ' i stays 0 and each pass removes items, so the loop ends when the list is empty.
            While (i < spanList.Count)
                Dim bsg As New BeamSpanGroup
                bsg.Add(spanList(i))
                spanList.RemoveAt(i)
                Dim j As Integer = 0
                ' j also stays 0, so only the immediately following span is compared with the
                ' group's last span.
                While (j < spanList.Count)
                    Dim span1 = bsg.mListGP.Item(bsg.mListGP.Count - 1)
                    Dim span2 = spanList.Item(j)

                    Dim line1 = span1.GetOffsetLocationCuve
                    Dim line2 = span2.GetOffsetLocationCuve
                    ' To join, a span must be colinear within tolerance 1 and have the same drawn
                    ' width and height. The previous span must also report AboutNextSpanSlope, and
                    ' the level offsets at the joint must agree within 0.01. Example: spans A, B,
                    ' C where B and C match each other but differ from A in width give groups [A]
                    ' and [B, C].
                    If MxMath.GeometryMath.IsTwoLineColinear(line1.GetStartPoint, line1.GetEndPoint, line2.GetStartPoint, line2.GetEndPoint, 1) = False Then Exit While
                    If span2.GetDrawWidth <> span1.GetDrawWidth OrElse span2.GetDrawHeight <> span1.GetDrawHeight Then Exit While
                    If span1.AboutNextSpanSlope = False Then Exit While
                    If Math.Abs(span1.EndLevelOffset - span2.StartLevelOffset) > 0.01 Then Exit While
                    spanList.RemoveAt(j)
                    bsg.Add(span2)
                End While
                pGroupList.Add(bsg)
            End While
            Return pGroupList
        End Function

        Public Function GetOffsetLocationCuve() As MxDrawPolyline
            ' The offset location is taken from a CustomBeam wrapper built over this beam's entity
            ' rather than from the span wrappers.
            Dim pCus As New RenraRio.TalteTro.CustomBeam(mCadObj, mCus)
            Return pCus.GetLocation(True)
        End Function
        Public Overrides Function GetGeometry() As MxDrawPolyline
            ' The drawn profile comes from XComponentParam's beam profile for this entity.
            Return XComponentParam.GetBeamProfle(mCadObj, mCus)
        End Function

    End Class
End Namespace
