' Models beam segments that run between two points, each with a real width, an optional bulge,
' optional start and end supports and an optional BeamDim. GroupGriderParagraph holds a chain of
' segments and keeps them ordered: straight segments are placed by projecting their end points
' onto a reference line that the first added segment fixes, and arc segments are placed by their
' distance to the first segment. The group then cuts the chain into GriderSpan runs, either at
' supports or one segment per span, and packs those runs into Beam objects. When grouping, each
' BeamDim's SpanNum decides how many spans one beam takes.
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports ZenriRen
Imports BelneVia
Imports BelneVia.Box
Imports BelneVia.Sort
Imports CxFmCommon.Support
Imports DorroVio
Imports AlriDor
Imports MxDrawXLib
Imports RebarChange

Namespace CxFmLib

  ''' <summary>
  ''' A single beam segment. Its geometry comes only from StartPt, EndPt, Bulge and RealWidth, and
  ''' its supports decide where spans and beams are cut.
  ''' </summary>
  Public Class GriderParagraph
    Implements IGriderDim

    ''' <summary>
    ''' Set only in the constructor, from AIApplication.GetMaxUpId(), so every new segment takes a
    ''' fresh id at creation time.
    ''' </summary>
    Public ReadOnly Property Id As Long


    Public Property DimNotSure As Boolean

    Public Property StartPt As MxDrawPoint
    Public Property EndPt As MxDrawPoint
    Public Property Bulge As Double
    ''' <summary>
    ''' Both supports start out as empty Support objects, not Nothing, so callers test them with
    ''' IsNothing() rather than comparing to Nothing.
    ''' </summary>
    Public Property StartSupport() As Support = New Support
    Public Property EndSupport() As Support = New Support
    ''' <summary>
    ''' 中心线
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property VerticalLine As Geometry.CxLine
      Get
        ' The line is built on first read and then cached. It is never rebuilt, so later changes
        ' to StartPt, EndPt or RealWidth do not reach it.
        If _VerticalLine Is Nothing Then
          Dim ang As Double = MxMath.GeometryMath.GetLineRadian(StartPt, EndPt)
          ' The line comes from StartPt, the segment's direction in radians and half the real
          ' width on each side, so its length equals RealWidth.
          Dim pts = MxMath.GeometryMath.GetPedalLine(StartPt, ang, RealWidth / 2, RealWidth / 2)
          ' The two points are ordered by X before the line is built, so the line's direction does
          ' not depend on which way the segment was drawn.
          OrderPtByPt_X(pts(0), pts(1))
          _VerticalLine = New Geometry.CxLine(pts(0), pts(1))
        End If
        Return _VerticalLine
      End Get
    End Property
    Private _VerticalLine As Geometry.CxLine


    ''' <summary>
    ''' 初始化梁参数
    ''' </summary>
    Public Sub New(sPt As MxDrawPoint, ePt As MxDrawPoint, pRealWidth As Integer, Optional bugle As Double = 0)
      Me.StartPt = sPt
      Me.EndPt = ePt
      Me.RealWidth = pRealWidth
      Me.Bulge = bugle
      _Id = AIApplication.GetMaxUpId()
    End Sub

    ''' <summary>
    ''' The arc is rebuilt from StartPt, EndPt and Bulge on each call and is not cached.
    ''' </summary>
    Public Function GetArc() As Geometry.CxArc
      Dim AArc As MxDrawArc = PolylineUtil.ToArc(StartPt, EndPt, Bulge)
      Return New Geometry.CxArc(AArc)
    End Function

    Public ReadOnly Property HasSituDim As Boolean Implements IGriderDim.HasSituDim
      Get
        ' The in-situ dimension counts only when both values are nonzero. A width of 300 with a
        ' height of 0 gives False.
        If SituWidth = 0 OrElse SituHeight = 0 Then
          Return False
        Else
          Return True
        End If
      End Get
    End Property
    Public Property BeamDim() As BeamInfo.BeamDim Implements IGriderDim.BeamDim
    Public Property RealWidth As Integer Implements IGriderDim.RealWidth
    Public Property SituWidth As Integer Implements IGriderDim.SituWidth
    Public Property SituHeight As Integer Implements IGriderDim.SituHeight
    Public Property Layer() As String
    Public Function GetCrossStartId() As Long
      ' A segment with no start support returns 0. Callers compare against Nothing, which is 0 for
      ' Long.
      If StartSupport.IsNothing Then
        Return 0
      Else
        Return StartSupport.GetCrossId()
      End If
    End Function
    Public Function GetCrossEndId() As Long
      If EndSupport.IsNothing Then
        Return 0
      Else
        Return EndSupport.GetCrossId()
      End If
    End Function

    ''' <summary>
    ''' Holds the outline from the latest ToPolyline call and is overwritten on each call.
    ''' </summary>
    Private _plofile As MxDrawPolyline


    Public Function ToPolyline() As MxDrawPolyline
      ' The outline is offset by half the real width on each side of the start-to-end line, so a
      ' width of 300 gives 150 on each side.
      Dim pts = MxMath.GeometryMath.GetLineBoundPoints(StartPt, EndPt, RealWidth / 2)
      _plofile = MxMath.PolylineUtil.NewPolyline(pts)
      Return _plofile
    End Function
  End Class


  ''' <summary>
  ''' An ordered chain of segments that can be cut into spans and beams. mLeveLine is only set by
  ''' Add, so ordering through Add depends on the first segment that Add received.
  ''' </summary>
  Public Class GroupGriderParagraph
    Inherits CxBox
    Implements IADUS(Of GriderParagraph)

    ''' <summary>
    ''' Records the id of each segment passed to Add or AddArc. Remove does not take ids out of it.
    ''' </summary>
    Public mHasId As New List(Of Long)

    Private mList As New List(Of GriderParagraph)

    ''' <summary>
    ''' 中心线
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property VerticalLine As Geometry.CxLine
      Get
        ' Uses the first segment, so an empty group raises an index error.
        Return mList(0).VerticalLine
      End Get
    End Property

    ''' <summary>
    ''' 水平线
    ''' </summary>
    Private mLeveLine As Geometry.CxLine

    Private num As Integer = 0


    Public ReadOnly Property Count() As Integer Implements IADUS(Of GriderParagraph).Count
      Get
        Return mList.Count
      End Get
    End Property

    ''' <summary>
    ''' 获取已有车附轴号的个数（一个group只会有一个通长筋）
    ''' </summary>
    ''' <returns></returns>
    Public Function GetBeamDimCount() As Integer
      Dim dimCount = 0
      For Each gp In mList
        ' Counts segments rather than span numbers. Compare IsTrueSupport, which sums SpanNum.
        If Not gp.BeamDim Is Nothing Then
          dimCount += 1
        End If
      Next
      Return dimCount
    End Function

    ''' <summary>
    ''' 获取第一个轴号
    ''' </summary>
    ''' <returns></returns>
    Public Function GetFirstBeamDim() As BeamInfo.BeamDim
      For Each Gp In mList
        If Not Gp.BeamDim Is Nothing Then
          Return Gp.BeamDim
        End If
      Next
      Return Nothing
    End Function

    ''' <summary>
    ''' 获取支座id
    ''' </summary>
    ''' <returns></returns>
    Public Function GetSupportIds() As List(Of Long)
      ' Collects support ids without duplicates. Per segment, the end id is taken before the start
      ' id, and zero ids mean no support.
      Dim ids As New List(Of Long)
      For Each gp In mList
        Dim id = gp.GetCrossEndId()
        If Not id = Nothing Then
          If Not ids.Contains(id) Then
            ids.Add(id)
          End If
        End If
        id = gp.GetCrossStartId()
        If Not id = Nothing Then
          If Not ids.Contains(id) Then
            ids.Add(id)
          End If
        End If
      Next
      Return ids
    End Function
    ''' <summary>
    ''' 从第一个基于顺序插入段筋
    ''' </summary>
    ''' <param name="pGp"></param>
    Public Sub Add(pGp As GriderParagraph) Implements IADUS(Of GriderParagraph).Add
      ' The id is recorded even when the ordering checks below find no slot. In that case the
      ' segment is not put in the list.
      If Not mHasId.Contains(pGp.Id) Then
        mHasId.Add(pGp.Id)
      End If
      If mList.Count = 0 Then
        ' The first segment fixes the reference line. Every later Add projects end points onto it.
        mLeveLine = New Geometry.CxLine(pGp.StartPt, pGp.EndPt)
        ' An angle within 1 of 90 or 270, but not within 0.05 of it, is treated as nearly
        ' vertical. The line is then redrawn as exactly vertical, 10000 long, from the start
        ' point.
        If (MxMath.GeometryMath.IsSameAngle(mLeveLine.Angle, 90, 1) AndAlso Not MxMath.GeometryMath.IsSameAngle(mLeveLine.Angle, 90, 0.05)) OrElse (MxMath.GeometryMath.IsSameAngle(mLeveLine.Angle, 270, 1) AndAlso Not MxMath.GeometryMath.IsSameAngle(mLeveLine.Angle, 270, 0.05)) Then
          mLeveLine.EndPt = GeometryMath.GetExtendPoint(pGp.StartPt, GeometryMath.AngleToRadian(90), 10000)
        End If
        mList.Add(pGp)
        Return
      End If
      ' The end points are compared after projection onto the reference line with a tolerance of
      ' 2. The new segment goes in front of the head, after the tail, or between the first pair of
      ' neighbours it fits.
      If IsMaxGriderParagraph(mList(0), pGp) Then
        mList.Insert(0, pGp)
        Return
      End If
      If IsMaxGriderParagraph(pGp, mList(mList.Count - 1)) Then
        mList.Add(pGp)
        Return
      End If
      ' Only adjacent pairs are tested. If none brackets the new segment, the method ends without
      ' inserting it.
      For n As Integer = 0 To mList.Count - 2
        Dim sGp As GriderParagraph = mList(n)
        Dim eGp As GriderParagraph = mList(n + 1)
        If IsMaxGriderParagraph(pGp, sGp) AndAlso IsMaxGriderParagraph(eGp, pGp) Then
          mList.Insert(n + 1, pGp)
          Exit Sub
        End If
      Next
    End Sub
    Public Sub AddArc(pGp As GriderParagraph)
      If Not mHasId.Contains(pGp.Id) Then
        mHasId.Add(pGp.Id)
      End If
      ' Arc segments skip the reference line. They are placed by looking only at the current first
      ' segment.
      If mList.Count = 0 Then
        mList.Add(pGp)
        Return
      End If
      ' If the new end point is closer to the first segment's start, the new segment is put in
      ' front. Otherwise it is appended, even when it lies nearer the head than the tail.
      Dim disStart = pGp.EndPt.DistanceTo(mList(0).StartPt)
      Dim disEnd = pGp.EndPt.DistanceTo(mList(0).EndPt)

      If disStart < disEnd Then
        mList.Insert(0, pGp)
      Else
        mList.Add(pGp)
      End If
    End Sub

    ''' <summary>
    ''' Compares end angles after unwrapping. For example, a start of 5.5 and an end of 0.5 become
    ''' 5.5 and about 6.78, so an arc that crosses zero still compares correctly.
    ''' </summary>
    Private Function IsMaxArcGriderParagraph(sGp As GriderParagraph, eGp As GriderParagraph) As Boolean
      Dim sArc = sGp.GetArc()
      Dim eArc = eGp.GetArc()
      Dim sStartAngle As Double = sArc.StartAngle
      Dim sEndAngle As Double = sArc.EndAngle
      If sStartAngle > sEndAngle Then sEndAngle += 2 * Math.PI
      Dim eStartAngle As Double = eArc.StartAngle
      Dim eEndAngle As Double = eArc.EndAngle
      If eStartAngle > eEndAngle Then eEndAngle += 2 * Math.PI
      Return eEndAngle > sEndAngle
    End Function

    ''' <summary>
    ''' Needs mLeveLine, which only Add sets. Both end points are projected onto the extended
    ''' reference line and compared by IsMaxPt with a tolerance of 2.
    ''' </summary>
    Private Function IsMaxGriderParagraph(sGp As GriderParagraph, eGp As GriderParagraph) As Boolean
      Dim sPt As MxDrawPoint = Nothing
      Dim ePt As MxDrawPoint = Nothing
      sPt = mLeveLine.GetClosePt(sGp.EndPt, True)
      ePt = mLeveLine.GetClosePt(eGp.EndPt, True)
      Return BelneVia.Sort.OrderClass.IsMaxPt(sPt, ePt, 2)
    End Function


    Public Function Item(index As Integer) As GriderParagraph Implements IADUS(Of GriderParagraph).Item
      Return mList(index)
    End Function

    ''' <summary>
    ''' Only the list entry is removed. The id stays in mHasId.
    ''' </summary>
    Public Sub Remove(index As Integer) Implements IADUS(Of GriderParagraph).Remove
      mList.RemoveAt(index)
    End Sub

    ''' <summary>
    ''' 获取梁下所有Paragraphid
    ''' </summary>
    ''' <returns></returns>
    Public Function GetAllParagraphId() As List(Of Long)
      Return (From m In mList Select m.Id).ToList()
    End Function
    ''' <summary>
    ''' 是否只有一个梁附轴号的
    ''' </summary>
    ''' <returns></returns>
    Public Function IsOnlyOneBeamDim() As Boolean
      ' Returns False as soon as a second BeamDim is found, and False when none is found.
      Dim existDim As Boolean = False
      For Each Gp In mList
        If Not Gp.BeamDim Is Nothing Then
          If existDim = True Then
            Return False
          Else
            existDim = True
          End If
        End If
      Next
      Return existDim
    End Function

    ''' <summary>
    ''' 获取一个与id无关的的假梁
    ''' </summary>
    ''' <returns></returns>
    Public Function GetOnlyFalseOneBeam() As Beam
      ' All support-based spans go into a single beam that is flagged as not a support beam.
      Dim spans = GetTrueGriderSpan()
      Dim falseBeam = Beam.NewBeam(spans)
      falseBeam.IsSupportBeam = False
      Return falseBeam
    End Function
    ''' <summary>
    ''' 是否按支座分梁，并且支座数量正确
    ''' </summary>
    ''' <param name="dimCount"></param>
    ''' <param name="reSpanNum"></param>
    ''' <returns></returns>
    Public Function IsTrueSupport(Optional ByRef dimCount As Integer = 0, Optional ByRef reSpanNum As Integer = 0) As Boolean
      ' The counted value is the sum of each BeamDim's SpanNum, not the number of BeamDims.
      Dim supportIds As New List(Of Long)
      Dim beamDimCount = 0
      For i As Int32 = 0 To mList.Count - 1
        Dim Gp = mList(i)
        If Not Gp.BeamDim Is Nothing Then
          beamDimCount = beamDimCount + Gp.BeamDim.SpanNum
        End If
        Dim startId As Long = Gp.GetCrossStartId()
        Dim endId As Long = Gp.GetCrossEndId()
        If Not startId = Nothing Then
          If Not supportIds.Contains(startId) Then
            supportIds.Add(startId)
          End If
        End If
        If Not endId = Nothing Then
          If Not supportIds.Contains(endId) Then
            supportIds.Add(endId)
          End If
        End If
      Next

      ' With no supports the method returns False at once, and the ByRef outputs keep the values
      ' the caller passed in.
      If supportIds.Count = 0 Then
        Return False
      End If
      '实际净跨数
      Dim startSupportId = mList(0).GetCrossStartId()
      ' The span count is derived from the distinct supports. With supports at both ends and 2
      ' between them, 4 ids give 3 spans. With only one end supported, 3 ids give 3 spans. With
      ' neither end supported, 2 ids give 3 spans.
      Dim endSupportId = mList(mList.Count - 1).GetCrossEndId()
      Dim realSpanCount = supportIds.Count
      If Not startSupportId = Nothing AndAlso Not endSupportId = Nothing Then
        realSpanCount = realSpanCount - 1
      ElseIf startSupportId = Nothing AndAlso endSupportId = Nothing Then
        realSpanCount = realSpanCount + 1
      End If
      dimCount = beamDimCount
      reSpanNum = realSpanCount
      '实际跨数为轴号的格式量
      Return realSpanCount = beamDimCount
    End Function
    ''' <summary>
    ''' 按支座分梁(server)
    ''' </summary>
    ''' <returns></returns>
    Public Function GetBeamByTureSupport() As List(Of Beam)
      ' Spans are consumed from this list until it is empty, and each pass of the outer loop
      ' builds one beam.
      Dim spans = GetTrueGriderSpan()
      Dim isExist = False
      Dim beams As New List(Of Beam)
      Dim beamDimCount = GetBeamDimCount()
      While True
        Dim index = 0
        Dim spanNum = 0
        Dim tempSpans As New List(Of GriderSpan)
        While index < spans.Count
          Dim gs = spans(index)
          ' The first BeamDim in a pass sets how many spans the beam takes. A second BeamDim stops
          ' the pass before its span, and that span starts the next pass.
          If Not gs.BeamDim Is Nothing Then
            If spanNum = 0 Then
              spanNum = gs.BeamDim.SpanNum
            Else
              '多个轴号的情况
              beamDimCount = beamDimCount - 1
              Exit While
            End If
          End If
          spans.RemoveAt(index)
          tempSpans.Add(gs)
          ' The last remaining dimension, where beamDimCount is 1, never stops on count, so it
          ' takes every span that is left. For example, with spans A(dim 2), B, C(dim 1) and D,
          ' the beams are [A,B] and [C,D].
          If tempSpans.Count = spanNum AndAlso beamDimCount <> 1 Then
            '多个轴号的情况
            beamDimCount = beamDimCount - 1
            Exit While
          End If
        End While
        ' A beam that Beam.NewBeam returns as Nothing is skipped, and its spans are not put back.
        Dim tempBeam = Beam.NewBeam(tempSpans)
        If Not tempBeam Is Nothing Then
          tempBeam.IsSupportBeam = True
          beams.Add(tempBeam)
          isExist = True
        End If
        If spans.Count = 0 Then
          Exit While
        End If
      End While
      Return beams
    End Function
    ''' <summary>
    ''' 获取假支座的梁
    ''' </summary>
    ''' <returns></returns>
    Public Function GetBeamByFalseSupport() As List(Of Beam)
      ' Each segment becomes its own one-segment span here. The inner loop exits after one item.
      Dim Gps = mList.ToList()
      Dim Spans As New List(Of GriderSpan)
      While True
        Dim index = 0
        Dim TempSpan As New GriderSpan
        While index < Gps.Count
          Dim Gp = Gps(index)
          Gps.RemoveAt(index)
          TempSpan.Add(Gp)
          Exit While
        End While
        If Not TempSpan.Count = 0 Then Spans.Add(TempSpan)
        If Gps.Count = 0 Then Exit While
      End While
      Dim isExist = False
      Dim beams As New List(Of Beam)
      Dim beamDimCount = GetBeamDimCount()
      ' The grouping is the same as in GetBeamByTureSupport, but it runs over the single-segment
      ' spans, so SpanNum counts segments here.
      While True
        Dim index = 0
        Dim spanNum = 0
        Dim tempSpans As New List(Of GriderSpan)
        While index < Spans.Count
          Dim gs = Spans(index)
          If Not gs.BeamDim Is Nothing Then
            If spanNum = 0 Then
              spanNum = gs.BeamDim.SpanNum
            Else
              '多个轴号的情况
              beamDimCount = beamDimCount - 1
              Exit While
            End If
          End If
          Spans.RemoveAt(index)
          tempSpans.Add(gs)
          If tempSpans.Count = spanNum AndAlso beamDimCount <> 1 Then
            '多个轴号的情况
            beamDimCount = beamDimCount - 1
            Exit While
          End If
        End While
        Dim tempBeam = Beam.NewBeam(tempSpans)
        If Not tempBeam Is Nothing Then
          ' These beams are also flagged as support beams.
          tempBeam.IsSupportBeam = True
          beams.Add(tempBeam)
          isExist = True
        End If
        If Spans.Count = 0 Then
          Exit While
        End If
      End While
      Return beams
    End Function
    Public Function GetBeamByFalseMSupport() As List(Of Beam)
      ' Each segment is wrapped as its own span, and all of them go into one beam.
      Dim Gps = mList.ToList()
      Dim Spans As New List(Of GriderSpan)
      While True
        Dim index = 0
        Dim TempSpan As New GriderSpan
        While index < Gps.Count
          Dim Gp = Gps(index)
          Gps.RemoveAt(index)
          TempSpan.Add(Gp)
          Exit While
        End While
        If Not TempSpan.Count = 0 Then Spans.Add(TempSpan)
        If Gps.Count = 0 Then Exit While
      End While
      Dim resultBeam As Beam = Beam.NewBeam(Spans)
      Return {resultBeam}.ToList()
    End Function

    ''' <summary>
    ''' 获取假支座情况下的尺寸线
    ''' </summary>
    ''' <returns></returns>
    Public Function GetFalseGriderSpans() As List(Of GriderSpan)
      ' Consecutive segments are merged into one span until a support, a change of direction or a
      ' width change ends the run.
      Dim Gps = mList.ToList()
      Dim Spans As New List(Of GriderSpan)
      While Gps.Count <> 0
        Dim index = 0
        Dim TempSpan As New GriderSpan
        TempSpan.Add(Gps(0))
        Gps.RemoveAt(0)
        ' index stays 0, so the loop always checks the next unplaced segment. Each merge removes
        ' that segment from the front.
        While index < Gps.Count
          Dim fGp As GriderParagraph = TempSpan.Item(TempSpan.Count - 1)
          Dim Gp = Gps(index)
          '先判断是否有支座
          If Not fGp.GetCrossEndId() = Nothing Then Exit While
          ' The run is broken by an end support on the previous segment or a start support on the
          ' next one.
          If Not Gp.GetCrossStartId() = Nothing Then Exit While
          If Not GeometryMath.IsTwoLineColinear(fGp.StartPt, fGp.EndPt, Gp.StartPt, Gp.EndPt, 1) Then Exit While
          ' Widths within 5 of each other count as equal, so 300 and 304 merge but 300 and 306 do
          ' not.
          If Math.Abs(fGp.RealWidth - Gp.RealWidth) > 5 Then Exit While
          TempSpan.Add(Gp)
          Gps.RemoveAt(index)
        End While
        If Not TempSpan.Count = 0 Then Spans.Add(TempSpan)
        If Gps.Count = 0 Then Exit While
      End While
      Return Spans
    End Function

    ''' <summary>
    ''' A span ends after a segment that has an end support, or before a segment that has a start
    ''' support. Supports therefore always fall on span boundaries.
    ''' </summary>
    Private Function GetTrueGriderSpan() As List(Of GriderSpan)
      Dim Gps = mList.ToList()
      Dim Spans As New List(Of GriderSpan)
      While True
        Dim index = 0
        Dim TempSpan As New GriderSpan
        While index < Gps.Count
          Dim Gp As GriderParagraph = Gps(index)
          Gps.RemoveAt(index)
          TempSpan.Add(Gp)
          '如果本段存在end支座
          If Gp.EndSupport.IsNothing = False Then Exit While
          '如果下一段梁存在start支座
          If Gps.Count = 0 Then Exit While
          ' The next segment is checked here so that its start support begins a new span.
          If Gps(0).StartSupport.IsNothing = False Then Exit While
        End While
        If Not TempSpan.Count = 0 Then Spans.Add(TempSpan)
        If Gps.Count = 0 Then Exit While
      End While
      Return Spans
    End Function


    Public Overrides Sub InitMaxBouding()
      MyBase.ReNew()
      For Each gp In mList
        ' Each call to ToPolyline rebuilds the segment's outline and replaces the cached _plofile.
        ' Only the two corner points of its bounding box are fed into the box.
        Dim pts = gp.ToPolyline().GetBoundingBox2()
        MyBase.GetMaxBounding(pts.Item(0))
        MyBase.GetMaxBounding(pts.Item(1))
      Next
      ' The box is reset first, so it covers only the current segments before it is scaled.
      ScaleBox(2)
    End Sub

    ''' <summary>
    ''' Box bounds are not copied here, and the clone's list is separate, so Add and Remove on one
    ''' do not affect the other.
    ''' </summary>
    Public Function Clone() As GroupGriderParagraph
      Dim newJt As New GroupGriderParagraph()
      ' Only the list is copied, and the segments themselves are shared. mHasId starts out empty
      ' in the clone, and the ordering line is shared.
      newJt.mList = mList.ToList()
      newJt.mLeveLine = mLeveLine
      Return newJt
    End Function
  End Class

End Namespace
