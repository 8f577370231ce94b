' Base for recognisers that turn drawing curves into CxLine results and group CxArc objects.
' GetRemoveLines walks the curve groups in mListReMoveId, drops curves on other layers and breaks
' polylines into segments. It then hands each segment to GetSplitCurveByEage, which keeps the
' pieces not wholly inside the group's closed edge. The other helpers group arcs by centre, erase
' lines lying inside grown closed outlines, build text filter regions, and collect instance
' outlines tagged in xdata with their instance handle.
Imports BelneVia
Imports BelneVia.Geometry
Imports RenraRio
Imports RenraRio.XDbInstance
Imports DorroVio
Imports AlriDor
Imports MxDrawXLib
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxGraphic

Namespace CxFmLib
	Public MustInherit Class RecoLineComponet
		Inherits RecoBase
		Protected mRecoLineArc As RecoLineArc
		Protected mDimRecoLineArc As RecoLineArc
		Protected Function GetRemoveLines(pLayerColor As CalLayerColor) As List(Of CxLine)
			' Returns Nothing for no groups but an empty list when every curve is filtered out, so
			' callers meet both.
			If mListReMoveId.Count = 0 Then Return Nothing
			Dim listGuanXianLe = New List(Of CxLine)
			For Each rci As CurveInCloseEage In mListReMoveId
				Dim index As Integer = 0
				' A manual index is used because RemoveAt shifts later items; the index is not
				' advanced after a removal. The removal edits rci.ListCurve itself.
				While index < rci.ListCurve.Count
					Dim curve As MxDrawCurve = rci.ListCurve.Item(index)
					If Not pLayerColor.IsContainsLayer(curve.Layer) Then
						rci.ListCurve.RemoveAt(index)
						Continue While
					End If
					If TypeOf curve Is MxDrawPolyline Then
						Dim pl As MxDrawPolyline = CType(curve, MxDrawPolyline)
						' Polylines that merge to nothing, have no vertices or GetLength2 below 15
						' stay in the list but yield no lines.
						pl = PolylineUtil.MergeColinearPoint(pl, 1)
						If pl Is Nothing OrElse pl.NumVerts() = 0 OrElse pl.GetLength2() < 15 Then
							index += 1
							Continue While
						End If
						Dim lines As List(Of MxDrawLine) = PolylineUtil.ToLines(pl)
						For Each line As MxDrawLine In lines
							' A segment with both ends inside the edge is dropped unsplit; any
							' other segment goes on to splitting.
							If PolylineUtil.IsPointInPolygon(line.StartPoint, rci.Eage) AndAlso
							   PolylineUtil.IsPointInPolygon(line.EndPoint, rci.Eage) Then
								Continue For
							End If
							Dim cl = CxLine.CreateSC(line)
							' Polyline segments take the polyline's layer and a new id from
							' GetMaxUpId; plain lines below only get their colour set.
							cl.SetLayer(pl.Layer).SetColor(ColorClass.GetEntityColor(curve)).SetId(AIApplication.GetMaxUpId())
							GetSplitCurveByEage(rci.Eage, cl, listGuanXianLe)
						Next
					ElseIf TypeOf (curve) Is MxDrawLine Then
						Dim line As CxLine = CxLine.CreateSC(CType(curve, MxDrawLine))
						line.SetColor(ColorClass.GetEntityColor(curve))
						GetSplitCurveByEage(rci.Eage, line, listGuanXianLe)
					End If
					index += 1
				End While

			Next
			Return listGuanXianLe
		End Function

		''' <summary>
		''' Draws splitLine only to use SplitCurves2, then erases the drawn line and every piece.
		''' The entities drawn here are all erased before it returns, and the results are new CxLine
		''' objects holding the erased pieces' ObjectIDs.
		''' </summary>
		Private Sub GetSplitCurveByEage(closePl As MxDrawPolyline, splitLine As CxLine, ByRef reListLe As List(Of CxLine))
			Dim id As Long = m_DbM.DrawingCadObj.DrawEntity(splitLine.mEntity)
			Dim drawLine As MxDrawLine = m_DbM.DrawingCadObj.ObjectIdToObject(id)
			Dim intersertPoints As MxDrawPoints = PolylineUtil.GetIntersectPointWithLine(closePl, splitLine.StartPt, splitLine.EndPt, False)
			' Without crossing points the temporary line is erased and nothing is added to
			' reListLe.
			If intersertPoints Is Nothing OrElse intersertPoints.Count = 0 Then
				drawLine.Erase()
				Return
			End If
			Dim resBuf As MxDrawResbuf = New MxDrawResbufClass()
			For i As Integer = 0 To intersertPoints.Count - 1
				resBuf.AddPoint(intersertPoints.Item(i))
			Next
			Dim resuBuf As MxDrawResbuf = drawLine.SplitCurves2(resBuf)
			For i As Integer = 0 To resuBuf.Count - 1
				Dim dLine As MxDrawLine = resuBuf.AtObject(i)
				' Pieces with both ends inside (tolerance 1) are discarded; the rest are copied
				' with splitLine's colour and layer.
				If PolylineUtil.IsPointInPolygon2(dLine.StartPoint, closePl, 1) AndAlso _
				   PolylineUtil.IsPointInPolygon2(dLine.EndPoint, closePl, 1) Then
					dLine.Erase()
				Else
					Dim line As New CxLine(dLine.StartPoint, dLine.EndPoint)
					line.SetColor(splitLine.Color).SetId(dLine.ObjectID).SetLayer(splitLine.Layer)
					reListLe.Add(line)
					dLine.Erase()
				End If
			Next
			drawLine.Erase()
		End Sub

		''' <summary>
		''' Empties listArc. Each Collection item is a List(Of CxArc) seeded by the first remaining
		''' arc, with every arc whose centre IsEqualTo the seed's within 10. Matching is against the
		''' seed only, so two arcs close to each other but not to the seed land in different groups.
		''' </summary>
		Protected Function GetGroupByParallelArc(listArc As List(Of CxArc)) As Collection
			Dim col As New Collection()
			While (listArc.Count > 0)
				Dim ar As CxArc = listArc.Item(0)
				listArc.RemoveAt(0)
				Dim indexList As New List(Of CxArc)
				indexList.Add(ar)
				Dim index As Integer = 0
				While index < listArc.Count
					Dim otherAr As CxArc = listArc.Item(index)
					If ar.Center.IsEqualTo(otherAr.Center, 10) Then
						indexList.Add(otherAr)
						listArc.RemoveAt(index)
					Else
						index += 1
					End If
				End While
				col.Add(indexList)
			End While

			Return col
		End Function

		''' <summary>
		''' Grows each outline by scanl (default 20), queries BoxLineArry with the grown bounding
		''' box, and calls Erased on candidate lines with both ends inside the grown outline.
		''' Returns at once on Nothing or empty input.
		''' </summary>
		Protected Sub RemoveInCloseCurve(ByRef pRecoLineArc As RecoLineArc, plCol As ICollection, Optional scanl As Double = 20)
			If plCol Is Nothing OrElse plCol.Count = 0 Then Return
			For Each lPl As MxDrawPolyline In plCol
				Dim growlPl As MxDrawPolyline = PolylineUtil.ScalePolyline(lPl,
														  scanl)
				Dim grlowBoundingBoxPs As MxDrawPoints = growlPl.GetBoundingBox2()
				Dim collerd As List(Of ApiObject) = pRecoLineArc.BoxLineArry.GetInsectBox(grlowBoundingBoxPs.Item(0),
													 grlowBoundingBoxPs.Item(1))
				For Each objCurveLine As CxLine In collerd
					If PolylineUtil.IsPointInPolygon(objCurveLine.StartPt, growlPl) AndAlso
						PolylineUtil.IsPointInPolygon(objCurveLine.EndPt, growlPl) Then
						objCurveLine.Erased()
					End If
				Next
			Next
		End Sub

		Protected Sub GetTextFilterLeftRightPs(pText As MxDrawText, ByRef firstPs As MxDrawPoints,
											  ByRef secondPs As MxDrawPoints, expendTextLen As Double)

			DorroVio.RecoBase.GetTextFilterLeftRightPs(pText, firstPs, secondPs, expendTextLen)

		End Sub

		''' <summary>
		''' Builds two regions, one beyond each long side of the text. For example, expendTextLen
		''' 600 gives expendVal 200, so GetExtendPoint gets 202 and GetLineBoundPoints gets 400.
		''' </summary>
		Protected Sub GetTextFilterTopBottomPs(pText As MxDrawText, ByRef firstPs As MxDrawPoints,
										    ByRef secondPs As MxDrawPoints, expendTextLen As Double)
			Dim TextBoundPts() As MxDrawPoint = GraphicParameter.GetTextBoundPts(pText)
			Dim textAngle = GeometryMath.RadianToAngle(pText.Rotation)
			Dim linAngle = GeometryMath.GetLineAngle(TextBoundPts(0), TextBoundPts(1))

			Dim InsTextBoundPts(0 To TextBoundPts.Length - 1) As MxDrawPoint
			' Corners are rotated by one when edge 0–1 is not parallel or antiparallel to the text
			' rotation within 1, so 0–1 runs along the text.
			If GeometryMath.IsSameOrInverseAngle(textAngle, linAngle, 1) Then
				InsTextBoundPts = TextBoundPts
			Else
				InsTextBoundPts(0) = TextBoundPts(1)
				InsTextBoundPts(1) = TextBoundPts(2)
				InsTextBoundPts(2) = TextBoundPts(3)
				InsTextBoundPts(3) = TextBoundPts(0)
			End If
			Dim expendVal = expendTextLen / 2 - 100
			Dim firstPtPL As MxDrawPoint = GeometryMath.GetExtendPoint(InsTextBoundPts(3), InsTextBoundPts(0),
																	 expendVal + 2)
			Dim secondPtPL As MxDrawPoint = GeometryMath.GetExtendPoint(InsTextBoundPts(2), InsTextBoundPts(1),
																	   expendVal + 2)
			firstPs = GeometryMath.GetLineBoundPoints(firstPtPL, secondPtPL, expendVal + 200)
			Dim firstPt2PL As MxDrawPoint = GeometryMath.GetExtendPoint(InsTextBoundPts(0), InsTextBoundPts(3),
																  expendVal + 2)
			Dim secondPt2PL As MxDrawPoint = GeometryMath.GetExtendPoint(InsTextBoundPts(1), InsTextBoundPts(2),
																   expendVal + 2)
			secondPs = GeometryMath.GetLineBoundPoints(firstPt2PL, secondPt2PL, expendVal + 200)
		End Sub

		''' <summary>
		''' Returns an empty collection when there are no instances and skips instances without
		''' geometry. An outline whose first vertex has a bulge is replaced by its axis-aligned
		''' bounding rectangle; only vertex 0 is checked.
		''' </summary>
		Protected Function GetAllPointCptEageLineCol(type As String, floorNum As Integer) As Microsoft.VisualBasic.Collection
			Dim InsList As List(Of XInstance) = m_DbM.MxDraw.GetXInstace(type, floorNum)
			Dim newPlCol As New Microsoft.VisualBasic.Collection()
			If InsList Is Nothing Then Return newPlCol
			For Each ins As XInstance In InsList
				Dim pl As MxDrawPolyline = ins.GetGeometry()
				If pl Is Nothing Then
					Continue For
				End If
				If pl.GetBulgeAt(0) <> 0 Then
					Dim newPl As New MxDrawPolylineClass()
					Dim boundPts As MxDrawPoints = pl.GetBoundingBox2()
					newPl.AddVertexAt(boundPts.Item(0), 0, -1, -1)
					newPl.AddVertexAt(GraphicConstruct.ConstructPoint(boundPts.Item(1).x, boundPts.Item(0).y, 0), 0, -1,
									-1)
					newPl.AddVertexAt(boundPts.Item(1), 0, -1, -1)
					newPl.AddVertexAt(GraphicConstruct.ConstructPoint(boundPts.Item(0).x, boundPts.Item(1).y, 0), 0, -1,
									-1)
					newPl.IsClosedStatus = True
					' The instance handle in xdata lets later code map an outline back to its
					' instance.
					newPl.SetxDataString(XData.WallCurveInCloseEageObjId, 0, ins.GetHandle())
					newPlCol.Add(newPl)
				Else
					pl.SetxDataString(XData.WallCurveInCloseEageObjId, 0, ins.GetHandle())
					newPlCol.Add(pl)
				End If
			Next
			Return newPlCol
		End Function

		''' <summary>
		''' The For Each casts every instance to XInstanceWall. Each outline stores the angle from
		''' its location curve's start to end point, plus the instance handle.
		''' </summary>
		Protected Function GetWallProfileCol(type As String, floorNum As Integer) As Microsoft.VisualBasic.Collection
			Dim InsList As List(Of XInstance) = m_DbM.MxDraw.GetXInstace(type, floorNum)
			Dim newPlCol As New Microsoft.VisualBasic.Collection()
			If InsList Is Nothing Then Return newPlCol
			For Each ins As XInstanceWall In InsList
				Dim pl As MxDrawPolyline = ins.GetGeometry()
				If pl Is Nothing Then
					Continue For
				End If
				Dim locatePl As MxDrawPolyline = ins.GetLocationCuve()
				Dim angle = GeometryMath.GetLineAngle(locatePl.GetStartPoint(), locatePl.GetEndPoint())
				pl.SetxDataDouble(XData.WallLocationAngle, 0, angle)
				pl.SetxDataString(XData.WallCurveInCloseEageObjId, 0, ins.GetHandle())
				newPlCol.Add(pl)
			Next

			Return newPlCol
		End Function

	End Class

End Namespace
