' Reads the rebar annotation texts drawn around foundation beams and writes the recognised values
' onto the beams and their spans. The public entry gathers candidate texts once into
' listBoxTextRebar. It then walks the beams in up to three passes: optional section notes at each
' beam's Jz points, then the top bars of each straight span, then its bottom bars and settlement
' offset. Each pass stores the current beam, span, doubled width and text orientation in fields
' that the search helpers read, so those fields must be set before SubSelRebar or MatchRebar runs.
' A matched text is recoloured and tagged 2 under JzReco, and when no selection polyline was
' given, later searches skip tagged texts, so one text is not claimed twice.
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath
Imports BelneVia
Imports BelneVia.Box
Imports RenraRio.XDbInstance
Imports MxDrawXLib

Namespace CxFmLib
  Public Class RecoBeamRebar
    ''' <summary>
    ''' Text direction of the current beam in radians, after a reading near 270 degrees is folded to
    ''' 90. Texts are accepted only when their rotation is within 0.1 of it, or differs from it by
    ''' about 2π.
    ''' </summary>
    Private Orientation As Double = 0
    ''' <summary>
    ''' Twice the current beam's Width, used as the size of the search band around a span.
    ''' </summary>
    Private RealWidth As Integer
    ''' <summary>
    ''' Candidate texts gathered by GetAllText at the start of each run; every box search filters
    ''' this list.
    ''' </summary>
    Private listBoxTextRebar As List(Of BoxTextRebar) = New List(Of BoxTextRebar)
    ''' <summary>
    ''' Beam under processing, set by each loop in RecoRebarByListXInstanceBaseBeam and read by
    ''' SubSelRebar, MatchRebar and RecoRebarBySpan.
    ''' </summary>
    Private MeXInstanceBaseBeam As XInstanceBaseBeam = Nothing
    ''' <summary>
    ''' Span under processing, set only in the span loops; MatchRebar and the bottom-bar search
    ''' write their values onto it.
    ''' </summary>
    Private MeXInstanceBaseBeamSpan As XInstanceBaseBeamSpan = Nothing
    ''' <summary>
    ''' Filter handed in by the caller; RemoveNoTrueSelBoxTextRebar only takes texts it contains as
    ''' anchors.
    ''' </summary>
    Private fileter As RenraRio.FilterClass
    Private usedColor As MxDrawMcCmColor
    Private noUsedColor As MxDrawMcCmColor
    ''' <summary>
    ''' True when no selection polyline was given; GetSelBoxTextRebar then leaves out texts already
    ''' tagged 2.
    ''' </summary>
    Private isOutOf2 As Boolean = True
    ''' <summary>
    ''' One straight line from start to end of each beam's location curve, used by the bottom-bar
    ''' search to limit its reach toward parallel beams.
    ''' </summary>
    Private listBaseBeamRange As List(Of MxDrawLine)
    Public Sub New()
      listBaseBeamRange = New List(Of MxDrawLine)
    End Sub

    ''' <summary>
    ''' Runs recognition on every beam of the active floor of the requested kind, Beam or FBeam,
    ''' with the matching filter. Any other pType returns without doing anything. Texts are always
    ''' refreshed, and no selection polyline is passed.
    ''' </summary>
    Public Sub RecoRebarByXInstanceBaseBeams(isNeedJz As Boolean, pType As String)
      Dim listXInstanceBase As New List(Of XInstance)
      Dim fileter As New RenraRio.FilterClass
      If pType = RenraRio.CADDATATYPE.Beam Then
        fileter = RenraRio.FilterClassUtil.GetBeamTypeFilter(True)
        listXInstanceBase = m_DbM.MxDraw.GetXInstace(RenraRio.CADDATATYPE.Beam, m_UiM.ActivityFloor)
      ElseIf pType = RenraRio.CADDATATYPE.FBeam Then
        fileter = RenraRio.FilterClassUtil.GetFBTypeFilter(True)
        listXInstanceBase = m_DbM.MxDraw.GetXInstace(RenraRio.CADDATATYPE.FBeam, m_UiM.ActivityFloor)
      Else
        Exit Sub
      End If
      RecoRebarByListXInstanceBaseBeam(True, isNeedJz, fileter, listXInstanceBase, Nothing)
    End Sub

    ''' <summary>
    ''' Every element of listXInstanceBase must be an XInstanceBaseBeam, since each loop below casts
    ''' it to that type. isNeedRefresh, pFileter, isNeedJz and selPolyline go to GetAllText;
    ''' selPolyline also decides whether tagged texts stay out of later searches.
    ''' </summary>
    Public Sub RecoRebarByListXInstanceBaseBeam(isNeedRefresh As Boolean, isNeedJz As Boolean, pFileter As RenraRio.FilterClass, listXInstanceBase As List(Of XInstance), selPolyline As MxDrawPolyline)
      If selPolyline Is Nothing Then
        isOutOf2 = True
      Else
        isOutOf2 = False
      End If
      Me.fileter = pFileter
      ' Colours are rebuilt on each run; usedColor marks every text that gets matched.
      usedColor = Layer.LayerOperate.ConstructMxColor(0, 255, 255)
      noUsedColor = Layer.LayerOperate.ConstructMxColor(128, 0, 255)
      listBoxTextRebar = GetAllText(isNeedRefresh, fileter, True, isNeedJz, selPolyline)

      ' Beams whose location curve is Nothing add no line, so the bottom-bar search never sees
      ' them as neighbours.
      For Each tmpBaseBeam As XInstanceBaseBeam In listXInstanceBase
        Dim curve As MxDrawPolyline = tmpBaseBeam.GetLocationCuve
        If curve IsNot Nothing Then
          listBaseBeamRange.Add(GraphicConstruct.ConstructLine(curve.GetStartPoint, curve.GetEndPoint))
        End If
      Next
      ' The section pass runs before any span is searched, so texts it tags are already out of the
      ' span searches when isOutOf2 is True.
      If isNeedJz Then
        For Each tmpBaseBeam As XInstanceBaseBeam In listXInstanceBase
          MeXInstanceBaseBeam = tmpBaseBeam
          RealWidth = MeXInstanceBaseBeam.Width * 2
          Orientation = MeXInstanceBaseBeam.GetOrientation(True)
          ' Double.MaxValue is the failure value of GetOrientation. The beam is reported and
          ' skipped here, and again in each later pass.
          If Orientation = Double.MaxValue Then
            MsgBox(tmpBaseBeam.FullName & "方向错误", vbOKOnly, "提醒")
            Continue For
          End If
          ' A reading within 0.5 degree of 270 is treated as 90: for example, 269.7 becomes 90 and
          ' then π/2 after the conversion below. Other values, such as 180, are kept.
          If Math.Abs(Orientation - 270) < 0.5 Then
            Orientation = 90
          End If
          Orientation = MxMath.GeometryMath.AngleToRadian(Orientation)
          ' Only beams that have both section points get the section search; the span fields are
          ' not used there.
          If MeXInstanceBaseBeam.JzFirstPt IsNot Nothing AndAlso MeXInstanceBaseBeam.JzSecondPt IsNot Nothing Then
            SubSelRebar(MeXInstanceBaseBeam.JzFirstPt, MeXInstanceBaseBeam.JzSecondPt, "基础梁上截筋")
          End If
        Next

      End If

      ' Top-bar pass. Old rebar values are cleared first; then each straight span is trimmed to
      ' its supports and searched for end and middle top bars.
      For Each tmpBaseBeam As XInstanceBaseBeam In listXInstanceBase
        tmpBaseBeam.ClearBeamRebar()
        MeXInstanceBaseBeam = tmpBaseBeam
        RealWidth = MeXInstanceBaseBeam.Width * 2
        Orientation = MeXInstanceBaseBeam.GetOrientation(True)
        If Orientation = Double.MaxValue Then
          MsgBox(tmpBaseBeam.FullName & "方向错误", vbOKOnly, "提醒")
          Continue For
        End If
        If Math.Abs(Orientation - 270) < 0.5 Then
          Orientation = 90
        End If
        Orientation = MxMath.GeometryMath.AngleToRadian(Orientation)
        Dim listXInstanceBaseBeamSpan As List(Of XInstanceBaseBeamSpan) = MeXInstanceBaseBeam.GetSpans
        If listXInstanceBaseBeamSpan Is Nothing OrElse listXInstanceBaseBeamSpan.Count = 0 Then
          Continue For
        End If
        '设置座柱
        SetZz()
        ' Support handles were filled from neighbouring spans just before this loop, so an empty
        ' handle here means the beam end is really free.
        For Each tmpSpan As XInstanceBaseBeamSpan In listXInstanceBaseBeamSpan
          ' Arc spans (non-zero Bulge) are skipped; only straight spans are searched.
          If tmpSpan.Bulge <> 0 Then
            Continue For
          End If
          MeXInstanceBaseBeamSpan = tmpSpan
          ' The ends are copied into new points, so trimming them to the support faces leaves the
          ' span's own StartPt and EndPt unchanged.
          Dim newStartPt As MxDrawPoint = New MxDrawPoint
          Dim newEndPt As MxDrawPoint = New MxDrawPoint
          newStartPt.x = MeXInstanceBaseBeamSpan.StartPt.x
          newStartPt.y = MeXInstanceBaseBeamSpan.StartPt.y
          newEndPt.x = MeXInstanceBaseBeamSpan.EndPt.x
          newEndPt.y = MeXInstanceBaseBeamSpan.EndPt.y
          ' After this call, each point lies on the inner face of its support where the support
          ' outline crosses the span line; otherwise it stays at the span end.
          GetNewPointByZz(MeXInstanceBaseBeamSpan, newStartPt, newEndPt)
          RecoRebarBySpan(newStartPt, newEndPt, False)
        Next
      Next

      ' Bottom pass. It runs only after every beam's top bars are read, so texts taken as top bars
      ' are skipped here. Settlement is matched after the bottom bars of the same span.
      For Each tmpBaseBeam As XInstanceBaseBeam In listXInstanceBase
        MeXInstanceBaseBeam = tmpBaseBeam
        RealWidth = MeXInstanceBaseBeam.Width * 2
        Orientation = MeXInstanceBaseBeam.GetOrientation(True)
        If Orientation = Double.MaxValue Then
          MsgBox(tmpBaseBeam.FullName & "方向错误", vbOKOnly, "提醒")
          Continue For
        End If
        If Math.Abs(Orientation - 270) < 0.5 Then
          Orientation = 90
        End If
        Orientation = MxMath.GeometryMath.AngleToRadian(Orientation)
        Dim listXInstanceBaseBeamSpan As List(Of XInstanceBaseBeamSpan) = MeXInstanceBaseBeam.GetSpans
        If listXInstanceBaseBeamSpan Is Nothing OrElse listXInstanceBaseBeamSpan.Count = 0 Then
          Continue For
        End If
        For Each tmpSpan As XInstanceBaseBeamSpan In listXInstanceBaseBeamSpan
          If tmpSpan.Bulge <> 0 Then
            Continue For
          End If
          MeXInstanceBaseBeamSpan = tmpSpan
          Dim newStartPt As MxDrawPoint = New MxDrawPoint
          Dim newEndPt As MxDrawPoint = New MxDrawPoint
          newStartPt.x = MeXInstanceBaseBeamSpan.StartPt.x
          newStartPt.y = MeXInstanceBaseBeamSpan.StartPt.y
          newEndPt.x = MeXInstanceBaseBeamSpan.EndPt.x
          newEndPt.y = MeXInstanceBaseBeamSpan.EndPt.y
          GetNewPointByZz(MeXInstanceBaseBeamSpan, newStartPt, newEndPt)
          RecoRebarBySpan(newStartPt, newEndPt, True)
          MatchSettlement(newStartPt, newEndPt)
        Next
      Next
      ' Runs once, after all passes, over the same beam list.
      MatchIntegration(listXInstanceBase)
    End Sub

    '设置座柱
    Private Sub SetZz()
      ' Fills empty support handles of the current beam's spans from their neighbours, so a
      ' support between two spans counts for both. With two spans, span 0's empty end takes span
      ' 1's start, and span 1's empty start takes span 0's end. The start of the first span and
      ' the end of the last are never filled.
      Dim listXInstanceBaseBeamSpan As List(Of XInstanceBaseBeamSpan) = MeXInstanceBaseBeam.GetSpans
      If listXInstanceBaseBeamSpan Is Nothing OrElse listXInstanceBaseBeamSpan.Count = 0 Then
        Exit Sub
      End If
      '两个SPAN
      If listXInstanceBaseBeamSpan.Count = 2 Then
        If listXInstanceBaseBeamSpan(0).EndSupportHandle = "" Then
          listXInstanceBaseBeamSpan(0).EndSupportHandle = listXInstanceBaseBeamSpan(1).StartSupportHandle
        End If
        If listXInstanceBaseBeamSpan(1).StartSupportHandle = "" Then
          listXInstanceBaseBeamSpan(1).StartSupportHandle = listXInstanceBaseBeamSpan(0).EndSupportHandle
        End If
      ElseIf listXInstanceBaseBeamSpan.Count > 2 Then
        ' Middle spans look both ways. The last span copies the previous span's end, which may
        ' itself have been filled earlier in this loop.
        For index As Integer = 0 To listXInstanceBaseBeamSpan.Count - 1
          If index = 0 Then
            If listXInstanceBaseBeamSpan(0).EndSupportHandle = "" Then
              listXInstanceBaseBeamSpan(0).EndSupportHandle = listXInstanceBaseBeamSpan(1).StartSupportHandle
            End If
          ElseIf index = listXInstanceBaseBeamSpan.Count - 1 Then
            If listXInstanceBaseBeamSpan(index).StartSupportHandle = "" Then
              listXInstanceBaseBeamSpan(index).StartSupportHandle = listXInstanceBaseBeamSpan(index - 1).EndSupportHandle
            End If
          Else
            If listXInstanceBaseBeamSpan(index).StartSupportHandle = "" Then
              listXInstanceBaseBeamSpan(index).StartSupportHandle = listXInstanceBaseBeamSpan(index - 1).EndSupportHandle
            End If
            If listXInstanceBaseBeamSpan(index).EndSupportHandle = "" Then
              listXInstanceBaseBeamSpan(index).EndSupportHandle = listXInstanceBaseBeamSpan(index + 1).StartSupportHandle
            End If
          End If
        Next
      End If
    End Sub

    '获取支座内部长度
    Private Sub GetNewPointByZz(pXInstanceBaseBeamSpan As XInstanceBaseBeamSpan, ByRef startPt As MxDrawPoint, ByRef endPt As MxDrawPoint)
      ' Moves startPt and endPt onto the faces of the start and end supports that look into the
      ' span. Each support outline is intersected with the span line, without extension. A point
      ' is replaced only when its support outline crosses that line, so a missing support or no
      ' crossing leaves the point as it is.
      Dim isHasStartZz As Boolean = False
      Dim isHasEndZz As Boolean = False
      ' spanLine is built once from the untrimmed points, so both support tests use the same line.
      Dim spanLine As MxDrawLine = GraphicConstruct.ConstructLine(startPt, endPt)
      Dim newStartPt As MxDrawPoint = New MxDrawPoint
      Dim newEndPt As MxDrawPoint = New MxDrawPoint
      Dim startSupports As SupportInfo = pXInstanceBaseBeamSpan.GetStartSupport()
      If startSupports IsNot Nothing Then
        Dim startInstancePoly As MxDrawPolyline = startSupports.Instance.GetGeometry()
        Dim startPoint As MxDrawPoints = startInstancePoly.IntersectWith(spanLine, MCAD_McExtendOption.mcExtendNone)
        If startPoint IsNot Nothing AndAlso startPoint.Count <> 0 Then
          isHasStartZz = True
          If startPoint.Count = 1 Then
            newStartPt = startPoint.Item(0)
          ElseIf startPoint.Count > 1 Then
            Dim mindis As Double = Double.MaxValue
            For index As Integer = 0 To startPoint.Count - 1
              Dim tmpDisn As Double = startPoint.Item(index).DistanceTo(endPt)
              If tmpDisn < mindis Then
                mindis = tmpDisn
                newStartPt = startPoint.Item(index)
              End If
            Next
          End If
        End If
      End If
      Dim endSupports As SupportInfo = pXInstanceBaseBeamSpan.GetEndSupport()
      If endSupports IsNot Nothing Then
        Dim endInstancePoly As MxDrawPolyline = endSupports.Instance.GetGeometry()
        Dim endPoint As MxDrawPoints = endInstancePoly.IntersectWith(spanLine, MCAD_McExtendOption.mcExtendNone)
        If endPoint IsNot Nothing AndAlso endPoint.Count <> 0 Then
          isHasEndZz = True
          If endPoint.Count = 1 Then
            newEndPt = endPoint.Item(0)
          ElseIf endPoint.Count > 1 Then
            Dim mindis As Double = Double.MaxValue
            For index As Integer = 0 To endPoint.Count - 1
              ' This keeps the hit nearest startPt, the face of the support toward the span.
              Dim tmpDisn As Double = endPoint.Item(index).DistanceTo(startPt)
              If tmpDisn < mindis Then
                mindis = tmpDisn
                newEndPt = endPoint.Item(index)
              End If
            Next
          End If
        End If
      End If
      ' Both ends are written back only after both searches, so the end search measures from the
      ' original startPt.
      If isHasStartZz Then
        startPt = newStartPt
      End If
      If isHasEndZz Then
        endPt = newEndPt
      End If
    End Sub

    '计算沉降
    Public Sub MatchSettlement(startPt As MxDrawPoint, endPt As MxDrawPoint)
      ' Searches a box around the trimmed span with offsets RealWidth and RealWidth + 400, keeping
      ' only texts whose centre falls inside it. The first aligned text that matches the
      ' settlement pattern sets both level offsets of the current span.
      Dim mBox As MxDrawPoints = GeometryMath.GetLineBoundPoints(startPt, endPt, RealWidth, 0, RealWidth + 400, 0)
      Dim selBoxTextRebar As List(Of BoxTextRebar) = GetSelBoxTextRebar(New BelneVia.Box.CxBox(mBox), True)
      MatchRebar(selBoxTextRebar, "沉降")
    End Sub

    '识钢筋并写入
    Private Sub RecoRebarBySpan(staPt As MxDrawPoint, endPt As MxDrawPoint, isNeedDown As Boolean)
      ' L is a third of the trimmed span. Offsets of -2L and -L along the line give the two inner
      ' cut points, so staPt to startUpPt, startUpPt to endUpPt, and endUpPt to endPt each cover a
      ' third. For example, a span 9000 long gives L = 3000.
      Dim length As Double = staPt.DistanceTo(endPt) / 3
      Dim startUpPt As MxDrawPoint = GeometryMath.GetExtendPoint(staPt, endPt, -2 * length)
      Dim endUpPt As MxDrawPoint = GeometryMath.GetExtendPoint(staPt, endPt, -1 * length)
      ' Top pass. End bars are searched at both ends, except at a free end: the first span
      ' (spanNum 1) with no start support handle, or the last span (spanNum equal to the span
      ' count) with no end support handle. spanNum is thus counted from 1.
      If isNeedDown = False Then
        Dim isNeedLeftSteel As Boolean = True
        Dim isNeedRightSteel As Boolean = True
        If MeXInstanceBaseBeamSpan.StartSupportHandle = "" Then
          If MeXInstanceBaseBeamSpan.spanNum = 1 Then
            isNeedLeftSteel = False
          End If
        End If
        If MeXInstanceBaseBeamSpan.EndSupportHandle = "" Then
          If MeXInstanceBaseBeamSpan.spanNum = MeXInstanceBaseBeam.GetSpans().Count Then
            isNeedRightSteel = False
          End If
        End If
        If isNeedLeftSteel Then
          SubSelRebar(staPt, startUpPt, "左端上部钢筋")
        End If
        If isNeedRightSteel Then
          SubSelRebar(endUpPt, endPt, "右端上部钢筋")
        End If
        ' The middle third is searched for the middle top bar in every top pass.
        SubSelRebar(startUpPt, endUpPt, "基础梁次梁上")
      Else
        ' The bottom pass searches only the middle third.
        SubSelRebar(startUpPt, endUpPt, "基础梁次梁下")
      End If
    End Sub

    '选择钢筋识别
    Private Sub SubSelRebar(startPt As MxDrawPoint, endPt As MxDrawPoint, locationStr As String)
      ' Dispatches on locationStr. The three top-bar cases search a band of RealWidth + 100, keep
      ' texts whose centre lies inside it, and hand them to MatchRebar; its result is not used
      ' further.
      If locationStr = "左端上部钢筋" Then
        Dim mBox As MxDrawPoints = GeometryMath.GetLineBoundPoints(startPt, endPt, RealWidth + 100, 0, 0, 0)
        Dim isSelBoxTextRebar As Boolean = False
        Dim selBoxTextRebar As List(Of BoxTextRebar) = GetSelBoxTextRebar(New BelneVia.Box.CxBox(mBox), True)
        isSelBoxTextRebar = MatchRebar(selBoxTextRebar, "左端上部筋")
      ElseIf locationStr = "基础梁次梁上" Then
        Dim mBox As MxDrawPoints = GeometryMath.GetLineBoundPoints(startPt, endPt, RealWidth + 100, 0, 0, 0)
        Dim selBoxTextRebar As List(Of BoxTextRebar) = GetSelBoxTextRebar(New BelneVia.Box.CxBox(mBox), True)
        Dim isSelBoxTextRebar As Boolean = False
        isSelBoxTextRebar = MatchRebar(selBoxTextRebar, "基础梁次梁上筋")
      ElseIf locationStr = "右端上部钢筋" Then
        Dim mBox As MxDrawPoints = GeometryMath.GetLineBoundPoints(startPt, endPt, RealWidth + 100, 0, 0, 0)
        Dim isSelBoxTextRebar As Boolean = False
        Dim selBoxTextRebar As List(Of BoxTextRebar) = GetSelBoxTextRebar(New BelneVia.Box.CxBox(mBox), True)
        isSelBoxTextRebar = MatchRebar(selBoxTextRebar, "右端上部筋")
      ElseIf locationStr = "基础梁次梁下" Then
        ' Reach starts at three times RealWidth. It shrinks to the distance from the span centre
        ' to the closest parallel beam line whose foot point lies on that line and for which
        ' JudgePtOrientation returns the tested value. For example, RealWidth 600 gives 1800, and
        ' such a beam 1200 away cuts it to 1200.
        Dim oneZjLenth As Integer = 3 * RealWidth
        For Each tmpBaseBeamRange As MxDrawLine In listBaseBeamRange
          If GeometryMath.IsParallel(tmpBaseBeamRange.StartPoint, tmpBaseBeamRange.EndPoint, startPt, endPt, 0.01, False) Then
            Dim centerPoint As MxDrawPoint = GeometryMath.GetCenterPoint(startPt, endPt)
            Dim pedalPoint As MxDrawPoint = GeometryMath.GetPedalPoint(centerPoint, tmpBaseBeamRange.StartPoint, tmpBaseBeamRange.EndPoint)
            Dim direction As String = MxDbOperation.JudgePtOrientation(startPt, endPt, pedalPoint)
            If direction = "右端上部钢筋" Then
              If GeometryMath.IsPointOnLine(pedalPoint, tmpBaseBeamRange.StartPoint, tmpBaseBeamRange.EndPoint, False, 1) Then
                Dim distance As Double = centerPoint.DistanceTo(pedalPoint)
                If distance < oneZjLenth Then
                  ' CInt rounds the distance to whole units.
                  oneZjLenth = CInt(distance)
                End If
              End If
            End If
          End If
        Next
        ' The box uses only the third offset, oneZjLenth, and skips the centre test, so any text
        ' touching it is a candidate.
        Dim mBox As MxDrawPoints = GeometryMath.GetLineBoundPoints(startPt, endPt, 0, 0, oneZjLenth, 0)
        Dim selBoxTextRebar As List(Of BoxTextRebar) = GetSelBoxTextRebar(New BelneVia.Box.CxBox(mBox), False)
        Dim rebarValue As String = ""
        For Each tmp As BoxTextRebar In selBoxTextRebar
          ' Only texts aligned with the beam count; the 2π term accepts a rotation near 2π when
          ' Orientation is near 0.
          If Math.Abs(Orientation - tmp.meText.Rotation) < 0.1 OrElse Math.Abs(Math.Abs(Orientation - tmp.meText.Rotation) - 2 * Math.PI) < 0.1 Then
            ' Patterns are tried in order: bottom, hoop, side. The first that matches decides. A
            ' bottom-bar match that IsTrueZj rejects records nothing and does not fall through to
            ' the other patterns. A later matching text overwrites an earlier value.
            If matchRebarValue("底筋", tmp.meStr, False, rebarValue, 0, False) Then
              If IsTrueZj(rebarValue) Then
                tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                tmp.meText.TrueColor = usedColor
                MeXInstanceBaseBeamSpan.Bottomsteel = rebarValue
              End If
            ElseIf matchRebarValue("箍筋", tmp.meStr, False, rebarValue, 0, False) Then
              tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
              tmp.meText.TrueColor = usedColor
              MeXInstanceBaseBeamSpan.Hooppj = rebarValue
            ElseIf matchRebarValue("侧筋", tmp.meStr, False, rebarValue, 0, False) Then
              tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
              tmp.meText.TrueColor = usedColor
              MeXInstanceBaseBeamSpan.Sidesteel = rebarValue
            End If
          End If
        Next
      ElseIf locationStr = "基础梁上截筋" Then
        ' Section search: a band of RealWidth on both offsets, without the centre test.
        ' RemoveNoTrueSelBoxTextRebar then trims it to texts lined up with an anchor text.
        Dim mBox As MxDrawPoints = GeometryMath.GetLineBoundPoints(startPt, endPt, RealWidth, 0, RealWidth, 0)
        Dim selBoxTextRebar As List(Of BoxTextRebar) = GetSelBoxTextRebar(New BelneVia.Box.CxBox(mBox), False)

        RemoveNoTrueSelBoxTextRebar(startPt, endPt, selBoxTextRebar)
        Dim rebarValue As String = ""
        For Each tmp As BoxTextRebar In selBoxTextRebar
          If Math.Abs(Orientation - tmp.meText.Rotation) < 0.1 OrElse Math.Abs(Math.Abs(Orientation - tmp.meText.Rotation) - 2 * Math.PI) < 0.1 Then
            ' Values go to the beam's symbol, not to the span. Matched texts get JzPreReco = 1 as
            ' well as JzReco = 2.
            Dim pXSymbleBaseBeam As RenraRio.XDbSymble.XSymbleBaseBeam = MeXInstanceBaseBeam.GetXSymble
            ' A text with an ASCII semicolon must split into exactly two parts, or it is ignored.
            ' For a Beam symbol, part 0 is read as the upper and part 1 as the lower section bar;
            ' for other types the order is swapped. Each part falls back to the side-bar pattern
            ' when its section pattern does not match.
            If tmp.meStr.Contains(";") Then
              If pXSymbleBaseBeam.ComponentType = RenraRio.CADDATATYPE.Beam Then
                Dim pzzstr As String() = tmp.meStr.Split(";"c)
                If pzzstr.Count = 2 Then
                  If matchRebarValue("截钢筋上柱", pzzstr(0), False, rebarValue, 0, False) Then
                    If IsTrueZj(rebarValue) Then
                      tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                      tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                      tmp.meText.TrueColor = usedColor
                      pXSymbleBaseBeam.JzUp = rebarValue
                    End If
                  ElseIf matchRebarValue("侧筋", pzzstr(0), False, rebarValue, 0, False) Then
                    tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                    tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                    tmp.meText.TrueColor = usedColor
                    pXSymbleBaseBeam.Sidesteel = rebarValue
                  End If
                  If matchRebarValue("截钢筋下柱", pzzstr(1), False, rebarValue, 0, False) Then
                    If IsTrueZj(rebarValue) Then
                      tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                      tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                      tmp.meText.TrueColor = usedColor
                      pXSymbleBaseBeam.JzDown = rebarValue
                    End If
                  ElseIf matchRebarValue("侧筋", pzzstr(1), False, rebarValue, 0, False) Then
                    tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                    tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                    tmp.meText.TrueColor = usedColor
                    pXSymbleBaseBeam.Sidesteel = rebarValue
                  End If
                End If
              Else
                Dim pzzstr As String() = tmp.meStr.Split(";"c)
                If pzzstr.Count = 2 Then
                  If matchRebarValue("截钢筋上柱", pzzstr(1), False, rebarValue, 0, False) Then
                    If IsTrueZj(rebarValue) Then
                      tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                      tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                      tmp.meText.TrueColor = usedColor
                      pXSymbleBaseBeam.JzUp = rebarValue
                    End If
                  ElseIf matchRebarValue("侧筋", pzzstr(1), False, rebarValue, 0, False) Then
                    tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                    tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                    tmp.meText.TrueColor = usedColor
                    pXSymbleBaseBeam.Sidesteel = rebarValue
                  End If
                  If matchRebarValue("截钢筋下柱", pzzstr(0), False, rebarValue, 0, False) Then
                    If IsTrueZj(rebarValue) Then
                      tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                      tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                      tmp.meText.TrueColor = usedColor
                      pXSymbleBaseBeam.JzDown = rebarValue
                    End If
                  ElseIf matchRebarValue("侧筋", pzzstr(0), False, rebarValue, 0, False) Then
                    tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                    tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                    tmp.meText.TrueColor = usedColor
                    pXSymbleBaseBeam.Sidesteel = rebarValue
                  End If
                End If
              End If
            ElseIf tmp.meStr.Contains("；") Then
              If pXSymbleBaseBeam.ComponentType = RenraRio.CADDATATYPE.Beam Then
                Dim pzzstr As String() = tmp.meStr.Split("；"c)
                If pzzstr.Count = 2 Then
                  If matchRebarValue("截钢筋上柱", pzzstr(0), False, rebarValue, 0, False) Then
                    If IsTrueZj(rebarValue) Then
                      tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                      tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                      tmp.meText.TrueColor = usedColor
                      pXSymbleBaseBeam.JzUp = rebarValue
                    End If
                  ElseIf matchRebarValue("侧筋", pzzstr(0), False, rebarValue, 0, False) Then
                    tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                    tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                    tmp.meText.TrueColor = usedColor
                    pXSymbleBaseBeam.Sidesteel = rebarValue
                  End If
                  If matchRebarValue("截钢筋下柱", pzzstr(1), False, rebarValue, 0, False) Then
                    If IsTrueZj(rebarValue) Then
                      tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                      tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                      tmp.meText.TrueColor = usedColor
                      pXSymbleBaseBeam.JzDown = rebarValue
                    End If
                  ElseIf matchRebarValue("侧筋", pzzstr(1), False, rebarValue, 0, False) Then
                    tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                    tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                    tmp.meText.TrueColor = usedColor
                    pXSymbleBaseBeam.Sidesteel = rebarValue
                  End If
                End If
              Else
                Dim pzzstr As String() = tmp.meStr.Split("；"c)
                If pzzstr.Count = 2 Then
                  If matchRebarValue("截钢筋上柱", pzzstr(1), False, rebarValue, 0, False) Then
                    If IsTrueZj(rebarValue) Then
                      tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                      tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                      tmp.meText.TrueColor = usedColor
                      pXSymbleBaseBeam.JzUp = rebarValue
                    End If
                  ElseIf matchRebarValue("侧筋", pzzstr(1), False, rebarValue, 0, False) Then
                    tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                    tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                    tmp.meText.TrueColor = usedColor
                    pXSymbleBaseBeam.Sidesteel = rebarValue
                  End If
                  If matchRebarValue("截钢筋下柱", pzzstr(0), False, rebarValue, 0, False) Then
                    If IsTrueZj(rebarValue) Then
                      tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                      tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                      tmp.meText.TrueColor = usedColor
                      pXSymbleBaseBeam.JzDown = rebarValue
                    End If
                  ElseIf matchRebarValue("侧筋", pzzstr(0), False, rebarValue, 0, False) Then
                    tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                    tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                    tmp.meText.TrueColor = usedColor
                    pXSymbleBaseBeam.Sidesteel = rebarValue
                  End If
                End If
              End If
            Else
              ' A single text on a Beam symbol is tried as upper section bar, side bar, hoop, then
              ' settlement. Settlement sets both beam level offsets, so rebarValue must then be
              ' numeric text for CDbl.
              If pXSymbleBaseBeam.ComponentType = RenraRio.CADDATATYPE.Beam Then
                If matchRebarValue("截钢筋上柱", tmp.meStr, False, rebarValue, 0, False) Then
                  If IsTrueZj(rebarValue) Then
                    tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                    tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                    tmp.meText.TrueColor = usedColor
                    pXSymbleBaseBeam.JzUp = rebarValue
                  End If
                ElseIf matchRebarValue("侧筋", tmp.meStr, False, rebarValue, 0, False) Then
                  tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                  tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                  tmp.meText.TrueColor = usedColor
                  pXSymbleBaseBeam.Sidesteel = rebarValue
                ElseIf matchRebarValue("箍筋", tmp.meStr, False, rebarValue, 0, False) Then
                  tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                  tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                  tmp.meText.TrueColor = usedColor
                  pXSymbleBaseBeam.Hooppj = rebarValue
                ElseIf matchRebarValue("沉降", tmp.meStr, False, rebarValue, MeXInstanceBaseBeam.Height, False) Then
                  tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                  tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                  tmp.meText.TrueColor = usedColor
                  MeXInstanceBaseBeam.StartLevelOffset = CDbl(rebarValue)
                  MeXInstanceBaseBeam.EndLevelOffset = CDbl(rebarValue)
                End If
              Else
                ' Other types try the lower section bar first and pass True as the last settlement
                ' argument, where the Beam case passes False.
                If matchRebarValue("截钢筋下柱", tmp.meStr, False, rebarValue, 0, False) Then
                  If IsTrueZj(rebarValue) Then
                    tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                    tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                    tmp.meText.TrueColor = usedColor
                    pXSymbleBaseBeam.JzDown = rebarValue
                  End If
                ElseIf matchRebarValue("侧筋", tmp.meStr, False, rebarValue, 0, False) Then
                  tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                  tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                  tmp.meText.TrueColor = usedColor
                  pXSymbleBaseBeam.Sidesteel = rebarValue
                ElseIf matchRebarValue("箍筋", tmp.meStr, False, rebarValue, 0, False) Then
                  tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                  tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                  tmp.meText.TrueColor = usedColor
                  pXSymbleBaseBeam.Hooppj = rebarValue
                ElseIf matchRebarValue("沉降", tmp.meStr, False, rebarValue, MeXInstanceBaseBeam.Height, True) Then
                  tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                  tmp.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzPreReco, 0, 1)
                  tmp.meText.TrueColor = usedColor
                  MeXInstanceBaseBeam.StartLevelOffset = CDbl(rebarValue)
                  MeXInstanceBaseBeam.EndLevelOffset = CDbl(rebarValue)
                End If
              End If
            End If
          End If
        Next
      End If
    End Sub

    '移除不是截钢筋上柱或者截钢筋下柱
    Private Sub RemoveNoTrueSelBoxTextRebar(startPt As MxDrawPoint, endPt As MxDrawPoint, ByRef selBoxTextRebar As List(Of BoxTextRebar))
      ' Keeps only the section texts that line up with an anchor text. The anchor is the text in
      ' the filter, rotated within 5 degrees of perpendicular to the span line, whose nearer
      ' centre-line end lies closest to that line. Its nearer end becomes newPZZPt, and isHasPZZ
      ' records whether that end is the start.
      Dim isHasPZZ As Boolean = False
      Dim newPZZPt As MxDrawPoint = New MxDrawPoint
      Dim pzzElementStr As String = ""
      Dim isHasNeedLenth As Boolean = False
      Dim lineAngle As Double = MxMath.GeometryMath.GetLineAngle(startPt, endPt)
      ' Angles are in degrees, folded into [0, 180) so a line and its reverse compare equal; for
      ' example, 250 becomes 70.
      If lineAngle >= 180 Then
        lineAngle = lineAngle - 180
      End If
      Dim minDisn As Double = Double.MaxValue
      For Each tmpBoxTextRebar As BoxTextRebar In selBoxTextRebar
        If fileter.Contains(tmpBoxTextRebar.meStr) Then
          Dim tmpAngle As Double = GeometryMath.RadianToAngle(tmpBoxTextRebar.meText.Rotation)
          If tmpAngle >= 180 Then
            tmpAngle = tmpAngle - 180
          End If
          ' For example, a line at 0 and a text at 88 differ by 88, within 5 of 90, so the text
          ' qualifies as an anchor candidate.
          If Math.Abs(Math.Abs(tmpAngle - lineAngle) - 90) < 5 Then
            Dim tmpCenterLine As MxDrawLine = GraphicParameter.GetTextCenterLine(tmpBoxTextRebar.meText)
            Dim spanStartPedalPoint As MxDrawPoint = GeometryMath.GetPedalPoint(tmpCenterLine.StartPoint, startPt, endPt)
            Dim spanEndPedalPoint As MxDrawPoint = GeometryMath.GetPedalPoint(tmpCenterLine.EndPoint, startPt, endPt)
            Dim startDisn As Double = GeometryMath.CalcDistance(spanStartPedalPoint, tmpCenterLine.StartPoint)
            Dim endDisn As Double = GeometryMath.CalcDistance(spanEndPedalPoint, tmpCenterLine.EndPoint)
            ' When both ends are equally far, the start end is taken.
            If startDisn > endDisn Then
              If endDisn < minDisn Then
                isHasPZZ = False
                minDisn = endDisn
                newPZZPt = tmpCenterLine.EndPoint
                isHasNeedLenth = True
                pzzElementStr = tmpBoxTextRebar.meStr
              End If
            Else
              If startDisn < minDisn Then
                isHasPZZ = True
                minDisn = startDisn
                newPZZPt = tmpCenterLine.StartPoint
                isHasNeedLenth = True
                pzzElementStr = tmpBoxTextRebar.meStr
              End If
            End If
          End If
        End If
      Next
      ' With no anchor, every candidate is dropped.
      If isHasNeedLenth = False Then
        selBoxTextRebar.Clear()
      Else
        Dim indexx As Integer = 0
        ' The index advances only when nothing is removed, so RemoveAt never skips the element
        ' that slides into place.
        While True
          If indexx > selBoxTextRebar.Count - 1 Then
            Exit While
          End If
          ' Texts with the anchor's string stay, the anchor among them.
          If selBoxTextRebar(indexx).meStr = pzzElementStr Then
            indexx = indexx + 1
            Continue While
          End If
          Dim tmpCenterLine As MxDrawLine = GraphicParameter.GetTextCenterLine(selBoxTextRebar(indexx).meText)
          Dim spanLineAngle As Double = 0
          If isHasPZZ Then
            spanLineAngle = GeometryMath.GetLineAngle(newPZZPt, tmpCenterLine.StartPoint)
          Else
            spanLineAngle = GeometryMath.GetLineAngle(newPZZPt, tmpCenterLine.EndPoint)
          End If
          If spanLineAngle >= 180 Then
            spanLineAngle = spanLineAngle - 180
          End If
          Dim caldis As Double = Math.Abs(lineAngle - spanLineAngle)
          If caldis > 90 Then
            caldis = 180 - caldis
          End If
          If caldis > CustomRebarFun.Angle Then
            selBoxTextRebar.RemoveAt(indexx)
          Else
            indexx = indexx + 1
          End If
        End While
      End If
    End Sub

    ''' <summary>
    ''' Returns False only when the text has digits right before the marker character and they read
    ''' below 10; text without that shape returns True. The leftmost match takes the whole digit
    ''' run, so 12 passes and 8 fails.
    ''' </summary>
    Private Function IsTrueZj(mStr As String) As Boolean
      Dim zjMatches = System.Text.RegularExpressions.Regex.Match(mStr, "(?<pre>\d+)С(?<pp>.*)$")
      If (zjMatches.Success) Then
        Dim tmpValueD As Integer = CInt(zjMatches.Groups("pre").Value)
        If tmpValueD < 10 Then
          Return False
        End If
      End If
      Return True
    End Function

    ''' <summary>
    ''' Returns, in list order, the candidate texts whose boxes intersect selBox. With isNeedRatio,
    ''' the text's box centre must also lie inside the box outline. When isOutOf2 is True, texts
    ''' whose JzReco value reads 2 are left out.
    ''' </summary>
    Private Function GetSelBoxTextRebar(selBox As CxBox, isNeedRatio As Boolean) As List(Of BoxTextRebar)
      Dim listRes As New List(Of BoxTextRebar)
      For Each tmpBoxRebar As BoxTextRebar In listBoxTextRebar
        If isOutOf2 Then
          Dim tmp2 As Integer = tmpBoxRebar.meText.GetxDataLong2(m_DbM.DefaultXData.JzAppSign.JzReco, 0)
          If tmp2 = 2 Then
            Continue For
          End If
        End If
        If selBox.InsertctBox(tmpBoxRebar) Then
          If isNeedRatio Then
            If RatioBox(selBox, tmpBoxRebar) Then
              listRes.Add(tmpBoxRebar)
            End If
          Else
            listRes.Add(tmpBoxRebar)
          End If
        End If
      Next
      Return listRes
    End Function

    ''' <summary>
    ''' Tests the centre of the text's min/max box against selBox turned into a polyline, so a text
    ''' that only grazes the box is rejected.
    ''' </summary>
    Private Function RatioBox(selBox As CxBox, pBoxTextRebar As BoxTextRebar) As Boolean
      Dim rectPoly As MxDrawPolyline = selBox.ToPolyline()
      Dim centerPt As MxDrawPoint = GeometryMath.GetCenterPoint(pBoxTextRebar.mMinPt, pBoxTextRebar.mMaxPt)
      If PolylineUtil.IsPointInPolygon(centerPt, rectPoly) Then
        Return True
      End If
      Return False
    End Function

    ''' <summary>
    ''' Uses only the first aligned text that matches rebarName and returns True at once, even when
    ''' IsTrueZj then rejects the value and nothing is written. Returns False for an empty list or
    ''' no match. The span's draw height is passed to matchRebarValue, and FBeam beams pass True as
    ''' the last argument.
    ''' </summary>
    Private Function MatchRebar(selBoxTextRebar As List(Of BoxTextRebar), rebarName As String) As Boolean
      Dim isNeedfanxiang As Boolean = False
      If MeXInstanceBaseBeam.ComponentType = RenraRio.CADDATATYPE.FBeam Then
        isNeedfanxiang = True
      Else
        isNeedfanxiang = False
      End If
      If selBoxTextRebar.Count = 0 Then
        Return False
      End If
      Dim mValueStr As String = ""
      For Each tmpTextRebar As BoxTextRebar In selBoxTextRebar
        If Math.Abs(Orientation - tmpTextRebar.meText.Rotation) < 0.1 OrElse Math.Abs(Math.Abs(Orientation - tmpTextRebar.meText.Rotation) - 2 * Math.PI) < 0.1 Then
          If matchRebarValue(rebarName.ToString(), tmpTextRebar.meStr, False, mValueStr, MeXInstanceBaseBeamSpan.GetDrawHeight(), isNeedfanxiang) Then
            If rebarName = "左端上部筋" Then
              If IsTrueZj(mValueStr) Then
                tmpTextRebar.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                tmpTextRebar.meText.TrueColor = usedColor
                MeXInstanceBaseBeamSpan.Leftsteel = mValueStr
              End If
            ElseIf rebarName = "右端上部筋" Then
              If IsTrueZj(mValueStr) Then
                tmpTextRebar.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                tmpTextRebar.meText.TrueColor = usedColor
                MeXInstanceBaseBeamSpan.Rightsteel = mValueStr
              End If
            ElseIf rebarName = "基础梁次梁上筋" Then
              If IsTrueZj(mValueStr) Then
                tmpTextRebar.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
                tmpTextRebar.meText.TrueColor = usedColor
                MeXInstanceBaseBeamSpan.Centersteel = mValueStr
              End If
            ElseIf rebarName = "沉降" Then
              tmpTextRebar.meText.SetxDataLong(m_DbM.DefaultXData.JzAppSign.JzReco, 0, 2)
              tmpTextRebar.meText.TrueColor = usedColor
              MeXInstanceBaseBeamSpan.StartLevelOffset = CDbl(mValueStr)
              MeXInstanceBaseBeamSpan.EndLevelOffset = CDbl(mValueStr)
            End If
            Return True
          End If
        End If
      Next
      Return False
    End Function
  End Class
End Namespace
