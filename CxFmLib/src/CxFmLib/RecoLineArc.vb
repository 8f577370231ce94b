' Gathers the straight lines and arcs inside a drawing region into the box containers BoxLineArry
' and BoxArcArry. GetAllLines works in stages: tagged entities first, then curves around
' support-column outlines, then every other line and arc in the region. A shared id set keeps any
' entity from being added twice across these stages. Each entity goes through AddLineByEntity,
' which resolves its colour and breaks polylines into segments and arcs, then on to
' AddGroupLineArry. When IsSplitCurve is set, lines crossing column outlines are trimmed or cut;
' the BoxLineArry.IsTagged flag is switched between stages, so the order of calls matters.
Imports BelneVia.Geometry
Imports BelneVia
Imports AlriDor
Imports CadLib
Imports CadLib.BaseCAD
Imports MxDrawXLib
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath

Namespace CxFmLib
Public Class RecoLineArc

  ''' <summary>
  ''' Held by reference and changed later, since GetAllLines writes IsSplitCurve on it, so other
  ''' holders of the same parameter object see that change.
  ''' </summary>
  Private mRecoLineArcParam As RecoLineArcParam

  Public Property BoxLineArry As BoxLineArry
  Public Property BoxArcArry As BoxArcArry
  Public Property DrawObj As RecoSupportManager

  ''' <summary>
  ''' Written only by GetPoleEageLine, which stores a column-to-curve ratio here; Clone does not
  ''' copy it.
  ''' </summary>
  Public Property ResultParam As New ResultRecoParam

  Sub New(pRecoLineArcParam As RecoLineArcParam)
    mRecoLineArcParam = pRecoLineArcParam
    Me.BoxLineArry = New BoxLineArry(pRecoLineArcParam.MinPt, pRecoLineArcParam.MaxPt)
    Me.BoxArcArry = New BoxArcArry(pRecoLineArcParam.MinPt, pRecoLineArcParam.MaxPt)
    DrawObj = New RecoSupportManager(pRecoLineArcParam.MinPt, pRecoLineArcParam.MaxPt)

    ' Caches every layer record by name so AddLineByEntity can look up a ByLayer colour without
    ' going back to the database.
    Dim LayerIte2 As MxDrawLayerTableIterator = m_DbM.CptCadObj.GetDatabase.GetLayerTable().NewIterator
    LayerIte2.Start(True, True)
    Dim oLayer2 As MxDrawLayerTableRecord
    Do Until LayerIte2.Done
      oLayer2 = LayerIte2.GetRecord
      DicLayer.Add(oLayer2.Name, oLayer2)

      LayerIte2.Step(True, True)
    Loop
  End Sub
  ''' <summary>
  ''' Field initializers run before the constructor body, so this dictionary already exists when the
  ''' layer loop fills it.
  ''' </summary>
  Private DicLayer As New Dictionary(Of String, MxDrawLayerTableRecord)
  ''' <summary>
  ''' Joins the type names of a line and an arc into one comma-separated string, used as the type
  ''' filter for every GraphicFilter.GetEntityOfRect call.
  ''' </summary>
  Private EntityType As String = TypeName(New MxDrawLine) & "," & TypeName(New MxDrawArc)
  ''' <summary>
  ''' 获取立柱边线
  ''' </summary>
  ''' <param name="haset"></param>
  ''' <remarks></remarks>
  Private Sub GetPoleEageLine(ByRef haset As HashSet(Of Long), ByRef cal As BelneVia.CalLayerColor)
    ' Collects curves lying in the bounding box of each support-column outline and records their
    ' ids in haset, so GetAllLines leaves them out of its later region query.
    Dim listPol As List(Of MxDrawPolyline) = DrawObj.GetAllEage(GetType(SupportColumn))
    Dim listEtt As New List(Of MxDrawEntity)
    If listPol Is Nothing Then Exit Sub
    ' Runs before the loop below adds column-edge ids, so it gets only the ids haset already holds
    ' on entry.
    mRecoLineArcParam.IdSet.UnionWithRe(haset)
    For Each pol In listPol
      Dim box As MxDrawPoints = pol.GetBoundingBox2

      Dim listObj = GraphicFilter.GetEntityOfRect(box.Item(0), box.Item(1), "", EntityType, True, False)
      If listObj Is Nothing Then
        Continue For
      End If
      For Each en In listObj
        ' A curve can touch the boxes of two columns; the id check keeps it in listEtt only once.
        If haset.Contains(en.ObjectID) = False Then
          haset.Add(en.ObjectID)
          listEtt.Add(en)
        End If
      Next
    Next
    If listEtt.Count <> 0 Then
      ' Worked example: 4 column outlines and 16 collected curves give 4 / 16 = 0.25; with no
      ' curves the value is left unchanged.
      ResultParam.PoleInsectCurvePercentage = listPol.Count / listEtt.Count
    End If
    If mRecoLineArcParam.IsGetDataByColumnEage = True Then
      FilterBrickWallLine(listEtt, cal)
    End If
    AddLinesByObjs(listEtt)

  End Sub

  ''' <summary>
  ''' 根据砌体墙图层过滤出砌体线
  ''' </summary>
  ''' <param name="listObj"></param>
  Private Sub FilterBrickWallLine(ByRef listObj As List(Of MxDrawEntity), ByRef hasLay As CalLayerColor)
    ' Every collected layer is counted in hasLay before filtering; GetAllLines later uses these
    ' counts to pick a dominant layer.
    For Each en In listObj
      hasLay.AddLayer(en.Layer)
    Next
    Dim listLay = New List(Of String)
    listLay.AddRange(hasLay.GetContains(CstrCHO15_Air_2))
    listLay.AddRange(hasLay.GetContains(CstrCHO15_CircleAngle_2))

    If listLay IsNot Nothing Then
      hasLay.RemoveNoContains(listLay)


      ' Index loop without an increment after RemoveAt, so the element that moves into slot i is
      ' checked too.
      Dim i As Integer = 0
      Do While (i < listObj.Count)
        If hasLay.IsContainsLayer(listObj(i).Layer) = False Then
          listObj.RemoveAt(i)
          Continue Do
        End If
        i += 1
      Loop
    End If
  End Sub


  ''' <summary>
  ''' 线和圆弧分组
  ''' </summary>
  ''' <param name="listObj"></param>
  ''' <remarks></remarks>
  Private Sub AddLinesByObjs(ByVal listObj As List(Of MxDrawEntity))
    If listObj Is Nothing Then Exit Sub
    Dim listPolNoBulge As New List(Of MxDrawEntity)
    For Each en In listObj
      AddLineByEntity(en)
    Next
  End Sub
  Private Sub AddLineByEntity(ByVal curve As MxDrawEntity)
    Dim x As Integer
    ' Colour index 256 is the ByLayer value, so the layer's colour comes from the cache; a layer
    ' missing from DicLayer would throw here.
    If curve.colorIndex = 256 Then
      x = DicLayer(curve.Layer).Color.colorIndex
    Else
      x = curve.colorIndex
    End If
    Dim le As CxLine = Nothing
    If TypeOf curve Is MxDrawPolyline Then
      Dim pl As MxDrawPolyline = curve
      Dim width, widthEnd As Double
      ' With line-width recognition off, a polyline is dropped when the start width of its first
      ' segment is above zero.
      If mRecoLineArcParam.IsGetHasLineWidth = False Then '是否不识别带宽度的线
        pl.GetWidthsAt(0, width, widthEnd)
        If width > 0 Then
          Exit Sub
        End If
      End If
      ' A polyline that is really a single straight run becomes one CxLine that keeps the
      ' polyline's own ObjectID.
      If PolylineUtil.IsLine(pl) = True Then
        le = CxLine.CreateSC(pl.GetStartPoint, pl.GetEndPoint)
        le.SetParam(curve.Layer, curve.ObjectID, x)
      Else
        If PolylineUtil.IsCircle(pl) = True Then
          Exit Sub
        End If
        Dim listPl As New Collection
        ' Colinear vertices are merged first, so a run of straight segments yields one line;
        ' outlines shorter than 15 after the merge are ignored.
        pl = PolylineUtil.MergeColinearPoint(pl, 1)
        If pl Is Nothing OrElse pl.NumVerts = 0 OrElse pl.GetLength2 < 15 Then
          Exit Sub
        End If
        
        For i As Integer = 0 To pl.NumVerts - 1
          Dim i2 As Integer = i + 1
          ' For a closed polyline the last vertex wraps to vertex 0, so the closing segment is also processed.
          If i2 = pl.NumVerts AndAlso pl.IsClosed = False Then Exit For
          If i2 = pl.NumVerts Then i2 = 0
          If pl.GetBulgeAt(i) <> 0 Then
            Dim arc As MxDrawArc = PolylineUtil.ToArc(pl.GetPointAt(i), pl.GetPointAt(i2), pl.GetBulgeAt(i))
            If arc IsNot Nothing Then
              ' A bulged closing segment of an open polyline is skipped. If ToArc returns Nothing, the bulged segment
              ' falls through and is handled as a straight segment.
              If i2 = 0 AndAlso pl.IsClosed = False Then
                Continue For
              End If
              Dim ar As New CxArc(arc)
              ar.SetLayer(curve.Layer)
              ar.SetColor(x)
              AddGroupArcArry(ar)
              Continue For
            End If
            Dim isHas As Boolean = False
            ' listPl holds column outlines gathered by earlier AddGroupLineArry calls for this
            ' polyline; a segment with both ends inside one of them is skipped.
            For Each package As MxDrawPolyline In listPl
              If PolylineUtil.IsPointInPolygon(pl.GetPointAt(i), package) = True AndAlso PolylineUtil.IsPointInPolygon(pl.GetPointAt(i2), package) = True Then
                isHas = True
                Exit For
              End If
            Next
            If isHas = True Then
              Continue For
            End If
            Dim linear As CxLine = CxLine.CreateSC(pl.GetPointAt(i), pl.GetPointAt(i2))
            ' Segments get an id from AIApplication.GetMinDownId, not the polyline's ObjectID,
            ' because they are not entities of their own in the drawing.
            linear.SetParam(curve.Layer, AIApplication.GetMinDownId, x)
            AddGroupLineArry(linear, listPl)
          Else
            Dim isHas As Boolean = False
            For Each package As MxDrawPolyline In listPl
              If PolylineUtil.IsPointInPolygon(pl.GetPointAt(i), package) = True AndAlso PolylineUtil.IsPointInPolygon(pl.GetPointAt(i2), package) = True Then
                isHas = True
                Exit For
              End If
            Next
            If isHas = True Then
              Continue For
            End If
            Dim linear As CxLine = CxLine.CreateSC(pl.GetPointAt(i), pl.GetPointAt(i2))
            linear.SetParam(curve.Layer, AIApplication.GetMinDownId, x)
            AddGroupLineArry(linear, listPl)
          End If
        Next
      End If

    ElseIf TypeOf curve Is MxDrawLine Then
      le = CxLine.CreateSC(CType(curve, MxDrawLine))
      le.SetColor(x)
    ElseIf TypeOf curve Is MxDrawArc Then
      Dim ar2 As New CxArc(CType(curve, MxDrawArc))
      ar2.SetColor(x)
      AddGroupArcArry(ar2)
    ElseIf TypeOf curve Is MxDrawCircle Then

    End If
    If le Is Nothing Then
      Exit Sub
    End If
    ' Lines shorter than 2 drawing units are discarded as noise.
    If le.Distance < 2 Then
      Exit Sub
    End If
    AddGroupLineArry(le, Nothing)

  End Sub
  Private Sub GetTaggedData(ByRef hasSet As HashSet(Of Long))
    ' Tagged entities are added with BoxLineArry.IsTagged on and their ids stored, so the later
    ' stages skip them.
    Dim listObj = GraphicFilterTagged.GetVisibleTagged(mRecoLineArcParam.MinPt, mRecoLineArcParam.MaxPt, CstrCHO15_2, mRecoLineArcParam.TaggedType, Nothing, Nothing)
    If listObj IsNot Nothing Then
      For Each en In listObj
        hasSet.Add(en.ObjectID)
      Next
    End If

    BoxLineArry.IsTagged = True
    AddLinesByObjs(listObj)

    BoxLineArry.IsTagged = False
  End Sub

  ''' <summary>
  ''' 获取支撑体所有直线
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetAllLines() As BoxLineArry
    Dim haset As New HashSet(Of Long) '过滤有标记数据的ID
    Dim cal As New CalLayerColor
    GetTaggedData(haset)

    ' IsTagged stays on while column-edge curves are added, so they are grouped like tagged data.
    BoxLineArry.IsTagged = True
    '先获取立柱边线
    GetPoleEageLine(haset, cal)
    '边线数据绝大多数是连续在一个图层,则通过图层过滤
    Dim layer As String = cal.GetLayerByMoreThenAsString(0.3)

    Dim listObj = GraphicFilter.GetEntityOfRect(mRecoLineArcParam.MinPt, mRecoLineArcParam.MaxPt, layer, EntityType, True, False)
    If listObj Is Nothing Then
      ' Returns Nothing when the region query finds nothing, even though lines from the earlier
      ' stages are already in BoxLineArry.
      Return Nothing
    End If
    ' The brick-wall layer filter is applied only when no dominant layer was found and the active
    ' activity type is CstrCtivNameCWQt.
    If layer = "" AndAlso m_UiM.ActivityType = CstrCtivNameCWQt Then
      FilterBrickWallLine(listObj, cal)
    End If
    ' Drops every entity already taken as tagged data or as a column edge.
    listObj = listObj.Where(Function(o) haset.Contains(o.ObjectID) = False).ToList
    ' Lines in this stage go straight into BoxLineArry without any splitting against column
    ' outlines.
    mRecoLineArcParam.IsSplitCurve = False
    BoxLineArry.IsTagged = False
    AddLinesByObjs(listObj)
    Dim i As Integer = 0
    ' Removes empty arc boxes and calls InitMaxBouding on the rest; arcs are read from the
    ' BoxArcArry property, not from the return value.
    Do While i < BoxArcArry.Count
      If BoxArcArry.GetBox(i).Count = 0 Then
        BoxArcArry.Remove(i)
        Continue Do
      End If
      BoxArcArry.GetBox(i).InitMaxBouding()
      i += 1
    Loop
    Return BoxLineArry
  End Function


  Public Function GetAllLines(ByVal listObj As List(Of MxDrawEntity)) As BoxLineArry
    If listObj Is Nothing Then Return Nothing
    ' Unlike the parameterless overload, this one splits lines where they cross support-column
    ' outlines.
    mRecoLineArcParam.IsSplitCurve = True
    AddLinesByObjs(listObj)
    Dim i As Integer = 0
    Do While i < BoxArcArry.Count
      If BoxArcArry.GetBox(i).Count = 0 Then
        BoxArcArry.Remove(i)
        Continue Do
      End If
      BoxArcArry.GetBox(i).InitMaxBouding()
      i += 1
    Loop
    Return BoxLineArry
  End Function

  ''' <summary>
  ''' 圆弧分组
  ''' </summary>
  ''' <param name="arc"></param>
  ''' <remarks></remarks>
  Private Sub AddGroupArcArry(ByVal arc As CxArc)
    BoxArcArry.Add(arc)
  End Sub

  ''' <summary>
  ''' Returns True when the line can be kept whole, trimming an end that lies inside an outline on
  ''' the way; False tells the caller to split it.
  ''' </summary>
  Private Function IsNoSplit(ByVal listPl As List(Of MxDrawPolyline), ByRef le As CxLine) As Boolean
    If listPl Is Nothing OrElse listPl.Count = 0 Then
      Return True
    End If
    ' Lines crossing more than two outlines always go to SplitCurve.
    If listPl.Count > 2 Then
      Return False
    End If
    ' Endpoint tolerance is one unit above DrawObj.Scale.
    Dim d As Double = DrawObj.Scale + 1
    For Each pl In listPl
      Dim pts As MxDrawPoints = pl.IntersectWith(le.ToMxDrawLine, MCAD_McExtendOption.McExtendNone)
      If pts Is Nothing OrElse pts.Count = 0 Then
        Continue For
      End If
      ' A single crossing at one of the line's endpoints needs no change; a single crossing with
      ' one end inside the outline moves that end to a point found by GetExtendPoint from the
      ' other end through the crossing.
      If pts.Count = 1 Then
        If (le.StartPt.IsEqualTo(pts.Item(0), d) OrElse le.EndPt.IsEqualTo(pts.Item(0), d)) Then
          Continue For
        ElseIf PolylineUtil.IsPointInPolygon2(le.StartPt, pl, 1) Then
          le.StartPt = GeometryMath.GetExtendPoint(le.EndPt, pts.Item(0), DrawObj.Scale)
          Continue For
        ElseIf PolylineUtil.IsPointInPolygon2(le.EndPt, pl, 1) Then
          le.EndPt = GeometryMath.GetExtendPoint(le.StartPt, pts.Item(0), DrawObj.Scale)
          Continue For
        End If
      End If
      ' Reached for two or more crossings, or one crossing with neither end inside, so the line
      ' must be split.
      Return False

    Next
    Return True
  End Function


  ''' <summary>
  ''' 打断曲线
  ''' </summary>
  ''' <param name="listPl"></param>
  ''' <remarks></remarks>
  Private Function SplitCurve(ByVal le As MxDrawCurve, ByVal listPl As List(Of MxDrawPolyline)) As List(Of MxDrawLine)

    ' The line is drawn into the database so SplitCurves2 can run on a real MxDrawLine; the cast
    ' fails unless the curve is a line.
    Dim lineId As Long = m_DbM.CptCadObj.DrawEntity(le)
    Dim _oMxDrawLine As MxDrawLine = CType(m_DbM.CptCadObj.ObjectIdToObject(lineId), MxDrawLine)
    Dim listLine As New List(Of MxDrawLine)
    listLine.Add(_oMxDrawLine)
    Dim i As Integer = 0
    ' i stays 0 and each outline is removed as it is used, so the loop empties the caller's list.
    Do While i < listPl.Count
      Dim pl As MxDrawPolyline = listPl(i)
      listPl.RemoveAt(i)
      Dim j As Integer = 0
      ' Only the pieces there before this outline are cut by it; the pieces it adds are not cut
      ' by it again.
      Dim n As Integer = listLine.Count
      Do While j < n
        ' Once more than 100 pieces exist, every piece is erased and an empty list is returned, so
        ' the line is dropped entirely.
        If listLine.Count > 100 Then
          For Each _oLine In listLine
            _oLine.Erase()
          Next
          listLine.Clear()
          Exit Do
        End If

        Dim curLine As MxDrawLine = listLine(j)
        Dim pts As MxDrawPoints = pl.IntersectWith(curLine, MCAD_McExtendOption.McExtendNone)
        If pts Is Nothing OrElse pts.Count = 0 Then
          j += 1
          Continue Do
        End If
        Dim resbuf As MxDrawResbuf = New MxDrawResbufClass
        For k As Integer = 0 To pts.Count - 1
          resbuf.AddPoint(pts.Item(k))
        Next
        ' Splits the current piece at every crossing with this outline; when nothing is returned
        ' the piece is kept as it is.
        Dim _oMxDrawResbuf As MxDrawResbuf = curLine.SplitCurves2(resbuf)

        If _oMxDrawResbuf Is Nothing Then
          j += 1
          Continue Do
        End If
        ' j is not advanced after the removal because the next piece shifts into slot j; n shrinks
        ' to match.
        listLine.RemoveAt(j)
        n -= 1
        curLine.Erase()
        For k As Integer = 0 To _oMxDrawResbuf.Count - 1
          Dim oMxDrawLine As MxDrawLine = _oMxDrawResbuf.AtObject(k)
          ' Pieces with both ends inside the column are erased; a piece with one end inside has
          ' that end moved by GetExtendPoint using DrawObj.Scale.
          If PolylineUtil.IsPointInPolygon2(oMxDrawLine.StartPoint, pl, 1) AndAlso PolylineUtil.IsPointInPolygon2(oMxDrawLine.EndPoint, pl, 1) Then
            oMxDrawLine.Erase()
            Continue For
          End If
          If PolylineUtil.IsPointInPolygon2(oMxDrawLine.StartPoint, pl, 1) Then
            oMxDrawLine.StartPoint = GeometryMath.GetExtendPoint(oMxDrawLine.EndPoint, oMxDrawLine.StartPoint, DrawObj.Scale)
          End If
          If PolylineUtil.IsPointInPolygon2(oMxDrawLine.EndPoint, pl, 1) Then
            oMxDrawLine.EndPoint = GeometryMath.GetExtendPoint(oMxDrawLine.StartPoint, oMxDrawLine.EndPoint, DrawObj.Scale)
          End If
          listLine.Add(oMxDrawLine)
        Next
      Loop
    Loop
    Return listLine
  End Function

  ''' <summary>
  '''  直线分组
  ''' </summary>
  ''' <param name="le"></param>
  ''' <remarks></remarks>
  Private Sub AddGroupLineArry(ByVal le As CxLine, ByRef filterPlCol As Microsoft.VisualBasic.Collection)
    If le.Distance < 2 Then
      Exit Sub
    End If
    ' Without splitting, the line is stored as it is.
    If mRecoLineArcParam.IsSplitCurve = False Then
      Me.BoxLineArry.Add(le)
    Else
      Dim listPol As List(Of MxDrawPolyline) = DrawObj.GetEageByInsectLine(le.StartPt, le.EndPt, GetType(SupportColumn))

      ' Records each crossed outline in the caller's collection, keyed by ObjectID, so
      ' AddLineByEntity can skip later polyline segments lying inside it.
      If filterPlCol IsNot Nothing AndAlso listPol IsNot Nothing Then
        For Each pol In listPol
          Dim id As String = pol.ObjectID.ToString
          If filterPlCol.Contains(id) = False Then
            filterPlCol.Add(pol, id)
          End If
        Next
      End If

      ' IsNoSplit can change le's endpoints before it is stored.
      If IsNoSplit(listPol, le) = True Then
        Me.BoxLineArry.Add(le)
        Exit Sub
      End If

      Dim ListTemp As List(Of MxDrawLine) = SplitCurve(le.mEntity, listPol)
      For Each _l In ListTemp
        Dim _le2 As CxLine = New CxLine(_l)
        _le2.SetColor(le.Color).SetLayer(le.Layer)
        Me.BoxLineArry.Add(_le2)
        ' The pieces are database entities made by SplitCurve, so each one is erased after being
        ' copied into a CxLine.
        _l.Erase()
      Next
    End If

  End Sub
  Public Function Clone() As RecoLineArc
    ' The new instance re-reads the layer table and builds fresh boxes, which are then replaced by
    ' clones of this instance's boxes.
    Dim obj As New RecoLineArc(mRecoLineArcParam)
    obj.BoxArcArry = Me.BoxArcArry.Clone()
    obj.BoxLineArry = Me.BoxLineArry.Clone()
    ' DrawObj and the parameter object are shared, not copied.
    obj.DrawObj = Me.DrawObj
    Return obj
  End Function
End Class
End Namespace
