' Trims or extends custom curve components against an axis line picked in a CAD drawing, and
' supplies the helpers that find and handle that axis. CutExtendCustomEntity treats a zero-bulge
' component as a straight segment and any other as an arc. It uses JudgePtOrientation to test
' which side of the axis a point lies on, and GetHalfAng to unwrap arc angles. GetTopEntity picks
' the highest-drawn entity near a point. GetBaseXline gets an axis from GetBaseLine, lengthens it
' with ExtendBaseLine and draws it, and EraseXline removes a line by its handle. GetAlignmentData
' applies the same nearest-segment search but also returns the foot point.
Imports System.Collections.Generic
Imports RenraRio.XComponentParam
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxGraphic
Imports MxDrawXLib
Imports System.Math

Namespace CxFmLib
Partial Public Class GeneralFunction

	''' <summary>
	''' 按基准轴剪切或延伸自定义实体
	''' </summary>
	''' <param name="topEntity"></param>
	''' <param name="baseXLine"></param>
	''' <param name="cutPoint"></param>
	''' <param name="isTime"></param>
	''' <param name="tempPolyline"></param>
	Private Sub CutExtendCustomEntity(ByVal topEntity As MxDrawXLib.MxDrawEntity, ByVal baseXLine As MxDrawXLib.MxDrawLine, ByVal cutPoint As MxDrawXLib.MxDrawPoint, Optional ByVal isTime As Boolean = False, Optional ByRef tempPolyline As MxDrawXLib.MxDrawPolyline = Nothing)
		' Only custom entities are changed; any other entity is ignored. When isTime is True
		' nothing is written back. Only the two arc-extension branches hand their would-be result
		' out through tempPolyline, so straight cases and arc trims leave tempPolyline untouched.
		If TypeOf (topEntity) Is MxDrawXLib.MxDrawCustomEntity Then
			Dim customEntity As MxDrawXLib.MxDrawCustomEntity = CType(topEntity, MxDrawXLib.MxDrawCustomEntity)
			Dim locationPoints As MxDrawXLib.MxDrawPoint() = RenraRio.XComponentParam.GetCurveComponentLocationPoints(customEntity)
			Dim bulge As Double = RenraRio.XComponentParam.GetCurveComponentBulge(customEntity)
			If bulge = 0 Then
				' A straight component with any point count other than two is left alone.
				If locationPoints.Count() = 2 Then
					Dim intersectPoint As MxDrawXLib.MxDrawPoint = GeometryMath.GetTwoLineIntersectPoint(locationPoints(0), locationPoints(1), baseXLine.StartPoint, baseXLine.EndPoint)
					' A Nothing intersection leaves the component unchanged.
					If intersectPoint IsNot Nothing Then
						Dim order0 As String = JudgePtOrientation(baseXLine.StartPoint, baseXLine.EndPoint, locationPoints(0))
						Dim order1 As String = JudgePtOrientation(baseXLine.StartPoint, baseXLine.EndPoint, locationPoints(1))
						' Both ends on the same side of the axis means the segment stops short of
						' it, so it is extended rather than trimmed.
						If order0 = order1 Then
							Dim lineAngle As Double = GeometryMath.GetLineAngle(locationPoints(0), locationPoints(1))
							Dim baseAngle As Double = GeometryMath.GetLineAngle(baseXLine.StartPoint, baseXLine.EndPoint)
							Dim diffAngle As Double = Math.Abs(lineAngle - baseAngle)
							' Folds the difference so a direction and its reverse compare alike;
							' for example 350 becomes 170.
							If diffAngle > 180 Then diffAngle -= 180
							' Segments within 20 degrees of parallel to the axis are skipped. For
							' example, a line at 90 against an axis at 0 gives 90 and passes,
							' while a difference of 10 or 170 fails.
							If 20 < diffAngle AndAlso diffAngle < 160 Then
								Dim dis0 As Double = GeometryMath.CalcDistance(intersectPoint, locationPoints(0), False)
								Dim dis1 As Double = GeometryMath.CalcDistance(intersectPoint, locationPoints(1), False)
								' The farther end stays fixed and the nearer end is moved onto the
								' axis. For example, distances of 8 and 3 keep end 0 and replace
								' end 1 with the intersection.
								If dis0 > dis1 Then
									If Not isTime Then RenraRio.XComponentParam.SetCurveComponentLocationPoints(customEntity, locationPoints(0), intersectPoint, 0)
								Else
									If Not isTime Then RenraRio.XComponentParam.SetCurveComponentLocationPoints(customEntity, locationPoints(1), intersectPoint, 0)
								End If
							End If
						Else
							' The ends lie on different sides, or one lies on the axis, so the
							' segment is trimmed to the intersection.
							Dim lineAngle As Double = GeometryMath.GetLineAngle(locationPoints(0), locationPoints(1))
							Dim baseAngle As Double = GeometryMath.GetLineAngle(baseXLine.StartPoint, baseXLine.EndPoint)
							Dim diffAngle As Double = Math.Abs(lineAngle - baseAngle)
							If diffAngle > 180 Then diffAngle -= 180
							If 20 < diffAngle AndAlso diffAngle < 160 Then
								Dim cutOrder As String = JudgePtOrientation(baseXLine.StartPoint, baseXLine.EndPoint, cutPoint)
								' The end on cutPoint's side is kept. If cutPoint lies on the axis
								' or on end 1's side, end 1 is kept.
								If cutOrder = order0 Then
									If Not isTime Then RenraRio.XComponentParam.SetCurveComponentLocationPoints(customEntity, locationPoints(0), intersectPoint, 0)
								Else
									If Not isTime Then RenraRio.XComponentParam.SetCurveComponentLocationPoints(customEntity, locationPoints(1), intersectPoint, 0)
								End If
							End If
						End If
					End If
				End If
			Else
				' Arc case: the location polyline is converted to an arc so that its center,
				' radius and angles are available.
				Dim locationPolyline As MxDrawXLib.MxDrawPolyline = RenraRio.XComponentParam.GetCurveComponentLocation(customEntity)
				Dim arc As MxDrawXLib.MxDrawArc = PolylineUtil.ToArc(locationPolyline)
				Dim extendPoints As MxDrawXLib.MxDrawPoints = New MxDrawXLib.MxDrawPointsClass
				' extendPoints holds the crossings with the arc extended; anything other than
				' exactly two aborts the method.
				GeometryMath.IsEntityInserct(locationPolyline, baseXLine, MxDrawXLib.MCAD_McExtendOption.mcExtendThisEntity, extendPoints)
				If extendPoints Is Nothing OrElse Not extendPoints.Count = 2 Then Return
				Dim intersectPoints As MxDrawXLib.MxDrawPoints = New MxDrawXLib.MxDrawPointsClass
				' The number of crossings with the arc as drawn selects one of the three cases
				' below.
				GeometryMath.IsEntityInserct(locationPolyline, baseXLine, MxDrawXLib.MCAD_McExtendOption.mcExtendNone, intersectPoints)
				' Angles are in degrees. GetHalfAng unwraps them; for example, start 300, end 60
				' and cut 330 become -60, 60 and -30.
				Dim sAng As Double = GeometryMath.RadianToAngle(arc.StartAngle)
				Dim eAng As Double = GeometryMath.RadianToAngle(arc.EndAngle)
				Dim cutAng As Double = GeometryMath.GetLineAngle(arc.Center, cutPoint)
				GetHalfAng(sAng, eAng, cutAng)
				' midAng splits the arc into a start half and an end half.
				Dim midAng As Double = (eAng + sAng) / 2
				' The arc misses the axis. extendArc runs through both extended crossings and the
				' arc start. The half that holds cutPoint decides which crossing becomes the new
				' first or last of the three location points. A cut angle outside sAng..eAng
				' leaves newPolyline as Nothing, so nothing changes.
				If intersectPoints.Count = 0 Then
					Dim extendArc As MxDrawXLib.MxDrawArc = GraphicConstruct.ConstructArc(extendPoints.Item(0), arc.GetStartPoint(), extendPoints.Item(1))
					Dim newPolyline As MxDrawXLib.MxDrawPolyline = Nothing
					If sAng <= cutAng AndAlso cutAng <= midAng Then
						newPolyline = PolylineUtil.NewPolyline(extendArc.GetStartPoint(), arc.GetStartPoint(), arc.GetEndPoint())
					ElseIf midAng < cutAng AndAlso cutAng <= eAng Then
						newPolyline = PolylineUtil.NewPolyline(arc.GetStartPoint(), arc.GetEndPoint(), extendArc.GetEndPoint())
					End If
					If newPolyline IsNot Nothing Then
						If isTime Then
							tempPolyline = newPolyline
						Else
							RenraRio.XComponentParam.SetCurveComponentLocationPoints(customEntity, newPolyline)
						End If
					End If
				ElseIf intersectPoints.Count = 1 Then
					' One crossing: the extended crossing that matches it within 1 unit is the
					' near one, and the other becomes farPoint.
					Dim farPoint As MxDrawXLib.MxDrawPoint = extendPoints.Item(1)
					Dim ang0 As Double = GeometryMath.GetLineAngle(arc.Center, extendPoints.Item(0))
					Dim ang1 As Double = GeometryMath.GetLineAngle(arc.Center, extendPoints.Item(1))
					Dim nearAng As Double = ang0
					Dim farAng As Double = ang1
					If Not GeometryMath.IsSamePoint(intersectPoints.Item(0), extendPoints.Item(0), 1) Then
						farPoint = extendPoints.Item(0)
						nearAng = ang1
						farAng = ang0
					End If
					' Shifts nearAng into the unwrapped range; halfAng0 and halfAng1 bisect the
					' pieces before and after the crossing.
					If nearAng > eAng Then nearAng -= 360
					Dim halfAng0 As Double = (nearAng + sAng) / 2
					Dim halfAng1 As Double = (eAng + nearAng) / 2
					' Example: sAng 0, eAng 180 and a crossing at 90 give halves at 45 and 135. A
					' cut at 30 extends the start back to farPoint, 60 keeps 0..90, 100 keeps
					' 90..180, and 150 extends the end to farPoint.
					If sAng <= cutAng AndAlso cutAng <= nearAng Then
						If sAng <= cutAng AndAlso cutAng <= halfAng0 Then
							Dim newPolyline As MxDrawXLib.MxDrawPolyline = PolylineUtil.NewPolyline(farPoint, arc.GetStartPoint(), arc.GetEndPoint())
							If newPolyline IsNot Nothing Then
								If isTime Then
									tempPolyline = newPolyline
								Else
									RenraRio.XComponentParam.SetCurveComponentLocationPoints(customEntity, newPolyline)
								End If
							End If
						ElseIf halfAng0 < cutAng AndAlso cutAng <= eAng Then
							' The outer test caps cutAng at nearAng, so this branch keeps the
							' start side up to the crossing.
							Dim cutArc As MxDrawXLib.MxDrawArc = GraphicConstruct.ConstructArc(GeometryMath.AngleToRadian(sAng), GeometryMath.AngleToRadian(nearAng), arc.Center, arc.Radius)
							Dim newPolyline As MxDrawXLib.MxDrawPolyline = PolylineUtil.NewPolyline(cutArc)
							If newPolyline IsNot Nothing Then
								If Not isTime Then RenraRio.XComponentParam.SetCurveComponentLocationPoints(customEntity, newPolyline)
							End If
						End If
					Else
						' A cut angle below sAng also reaches this Else but matches neither inner
						' test, so nothing changes.
						If nearAng <= cutAng AndAlso cutAng <= halfAng1 Then
							Dim cutArc As MxDrawXLib.MxDrawArc = GraphicConstruct.ConstructArc(GeometryMath.AngleToRadian(nearAng), GeometryMath.AngleToRadian(eAng), arc.Center, arc.Radius)
							Dim newPolyline As MxDrawXLib.MxDrawPolyline = PolylineUtil.NewPolyline(cutArc)
							If newPolyline IsNot Nothing Then
								If Not isTime Then RenraRio.XComponentParam.SetCurveComponentLocationPoints(customEntity, newPolyline)
							End If
						ElseIf halfAng1 < cutAng AndAlso cutAng <= eAng Then
							Dim newPolyline As MxDrawXLib.MxDrawPolyline = PolylineUtil.NewPolyline(arc.GetStartPoint(), arc.GetEndPoint(), farPoint)
							If newPolyline IsNot Nothing Then
								If isTime Then
									tempPolyline = newPolyline
								Else
									RenraRio.XComponentParam.SetCurveComponentLocationPoints(customEntity, newPolyline)
								End If
							End If
						End If
					End If
				ElseIf intersectPoints.Count = 2 Then
					' Two crossings: angles more than 0.1 degree beyond eAng are shifted down by
					' 360 into the unwrapped range, then sorted so that ang0 <= ang1.
					Dim ang0 As Double = GeometryMath.GetLineAngle(arc.Center, extendPoints.Item(0))
					Dim ang1 As Double = GeometryMath.GetLineAngle(arc.Center, extendPoints.Item(1))
					If ang0 - eAng > 0.1 Then ang0 -= 360
					If ang1 - eAng > 0.1 Then ang1 -= 360
					Dim midAngle As Double
					Dim cutArc As MxDrawXLib.MxDrawArc
					Dim newPolyline As MxDrawXLib.MxDrawPolyline
					If ang0 > ang1 Then
						Dim tempAng As Double = ang0
						ang0 = ang1
						ang1 = tempAng
					End If
					' Example: sAng 0, eAng 180 and crossings at 60 and 120 give midAngle 90. A
					' cut at 30 keeps 0..60, 75 keeps 60..180, 100 keeps 0..120, and 150 keeps
					' 120..180.
					midAngle = (ang0 + ang1) / 2
					cutArc = New MxDrawXLib.MxDrawArcClass
					If sAng <= cutAng AndAlso cutAng < ang0 Then
						cutArc = GraphicConstruct.ConstructArc(GeometryMath.AngleToRadian(sAng), GeometryMath.AngleToRadian(ang0), arc.Center, arc.Radius)
					ElseIf ang0 <= cutAng AndAlso cutAng < midAngle Then
						cutArc = GraphicConstruct.ConstructArc(GeometryMath.AngleToRadian(ang0), GeometryMath.AngleToRadian(eAng), arc.Center, arc.Radius)
					ElseIf midAngle <= cutAng AndAlso cutAng < ang1 Then
						cutArc = GraphicConstruct.ConstructArc(GeometryMath.AngleToRadian(sAng), GeometryMath.AngleToRadian(ang1), arc.Center, arc.Radius)
					ElseIf ang1 <= cutAng AndAlso cutAng < eAng Then
						cutArc = GraphicConstruct.ConstructArc(GeometryMath.AngleToRadian(ang1), GeometryMath.AngleToRadian(eAng), arc.Center, arc.Radius)
					End If
					newPolyline = PolylineUtil.NewPolyline(cutArc)
					If newPolyline IsNot Nothing Then
						If Not isTime Then RenraRio.XComponentParam.SetCurveComponentLocationPoints(customEntity, newPolyline)
					End If
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' 调整圆弧角度范围
	''' </summary>
	''' <param name="sAng"></param>
	''' <param name="eAng"></param>
	''' <param name="getCutPointAng"></param>
	Private Sub GetHalfAng(ByRef sAng As Double, ByRef eAng As Double, ByRef getCutPointAng As Double)
		' Only a wrapped arc, whose start angle is above its end angle, is unwrapped. A cut angle
		' above eAng is shifted with it so that both share one range, while a cut angle at or
		' below eAng stays as it is.
		If sAng > eAng Then
			sAng = sAng - 360
			If getCutPointAng > eAng Then getCutPointAng = getCutPointAng - 360
		End If
	End Sub

	''' <summary>
	''' 求直线点序
	''' </summary>
	''' <param name="linePt0"></param>
	''' <param name="linePt1"></param>
	''' <param name="pt"></param>
	''' <returns></returns>
	Public Function JudgePtOrientation(ByVal linePt0 As MxDrawPoint, ByVal linePt1 As MxDrawPoint, ByVal pt As MxDrawPoint) As String
		' The value is twice the signed area of the triangle pt0, pt1, pt. It is positive when pt
		' lies left of the direction pt0 to pt1 with y up. For example, the line (0,0)-(10,0) with
		' pt (5,3) gives 30, which is "Ⅱ"; pt (5,-3) gives -30, which is "Ⅰ".
		Dim ordertemp = (linePt0.y - linePt1.y) * pt.x + (linePt1.x - linePt0.x) * pt.y + linePt0.x * linePt1.y - linePt1.x * linePt0.y
		Dim strOrder As String = String.Empty

		' The 0.0001 tolerance applies to this product, not to a distance, so its reach shrinks as
		' the line gets longer. A NaN product matches no branch, and the empty string is returned.
		If Math.Abs(ordertemp) < 0.0001 Then
			strOrder = "Ⅲ"
		ElseIf ordertemp < 0 Then
			strOrder = "Ⅰ"
		ElseIf ordertemp > 0 Then
			strOrder = "Ⅱ"
		End If
		Return strOrder
	End Function


	''' <summary>
	''' 获取顶部实体
	''' </summary>
	''' <param name="pCadObj"></param>
	''' <param name="pPoint"></param>
	''' <param name="range"></param>
	''' <returns></returns>
	Private Function GetTopEntity(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal pPoint As MxDrawXLib.MxDrawPoint, Optional ByVal range As Integer = 20) As MxDrawXLib.MxDrawEntity
		' The search box is the square of ±range drawing units around pPoint.
		Dim pPoint1 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
		Dim pPoint2 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
		pPoint1.x = pPoint.x - range
		pPoint1.y = pPoint.y - range
		pPoint2.x = pPoint.x + range
		pPoint2.y = pPoint.y + range


		Dim pSelectionSet As MxDrawXLib.MxDrawSelectionSet
		pSelectionSet = New MxDrawXLib.MxDrawSelectionSetClass
		' Crossing selection also catches entities that only touch the box.
		pSelectionSet.Select(MxDrawXLib.MCAD_McSelect.mcSelectionSetCrossing, pPoint1, pPoint2, Nothing)

		Dim enrityList As New List(Of MxDrawXLib.MxDrawEntity)
		Dim tempVal As Double = Double.MinValue
		' A candidate is appended whenever its draw order equals or beats the running maximum, so
		' the last one appended is the highest, and ties go to the later item. For example, orders
		' 3, 1, 5, 5 append the first, third and fourth items and return the fourth.
		For nIndex As Integer = 0 To pSelectionSet.Count - 1
			Dim obje As Object = TryCast(pSelectionSet.Item(nIndex), MxDrawXLib.MxDrawEntity)
			' Text and hatch entities are skipped, so they can never be returned as the top
			' entity.
			If TypeOf (obje) Is MxDrawText Then Continue For '寻找元件中剔除文字信息
			If TypeOf (obje) Is MxDrawHatch Then Continue For
			Dim drawOrder = pCadObj.GetEntityDrawOrder(CType(pSelectionSet.Item(nIndex), MxDrawXLib.MxDrawEntity).ObjectID)
			If drawOrder >= tempVal Then
				tempVal = drawOrder
				enrityList.Add(pSelectionSet.Item(nIndex))
			End If
		Next

		' Nothing is returned when the box holds no entities or only skipped ones.
		If enrityList.Count = 0 Then Return Nothing
		Return enrityList(enrityList.Count - 1)
	End Function

	''' <summary>
	''' 获取基准轴
	''' </summary>
	''' <param name="pCadObj"></param>
	''' <param name="pPoint"></param>
	''' <returns></returns>
	Private Function GetBaseXline(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal pPoint As MxDrawXLib.MxDrawPoint, ByVal topEntity As MxDrawXLib.MxDrawEntity, Optional isICadDynWorldDraw As Boolean = False) As MxDrawXLib.MxDrawLine
		' Returns Nothing when no axis line lies near pPoint.
		Dim baseLine = GetBaseLine(pCadObj, topEntity, pPoint)
		If baseLine IsNot Nothing Then
			' With the flag False, the axis is lengthened, added to the drawing and styled yellow
			' with a 0.30 line weight. The returned drawing object has a handle, which EraseXline
			' can later use to remove it.
			If isICadDynWorldDraw = False Then
				Dim extendBaseLine = Me.ExtendBaseLine(baseLine)
				Dim handle As Long = pCadObj.DrawEntity(extendBaseLine)

				Dim baseXLine As MxDrawLine = CType(pCadObj.ObjectIdToObject(handle), MxDrawLine)
				Dim mxColor As MxDrawMcCmColor = New MxDrawMcCmColorClass
				mxColor.SetRGB(255, 255, 0)
				baseXLine.TrueColor = mxColor
				baseXLine.Lineweight = MxDrawXLib.MCAD_LWEIGHT.mcLnWt030
				Return baseXLine
			Else
				' With the flag True nothing is added, and the unlengthened line is returned.
				Return baseLine
			End If
		Else
			Return Nothing
		End If
	End Function

	''' <summary>
	''' 删除基准轴
	''' </summary>
	''' <param name="pCadObj"></param>
	''' <param name="strBaseXline"></param>
	Private Sub EraseXline(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal strBaseXline As String)
		' An empty handle is ignored. Only an object that turns out to be a line is erased.
		If Not strBaseXline = "" Then
			Dim baseLine = pCadObj.HandleToObject(strBaseXline)
			If Not baseLine Is Nothing Then
				Dim ob As Object = pCadObj.HandleToObject(strBaseXline)
				If ob IsNot Nothing Then
					If TypeOf (ob) Is MxDrawLine Then
						Dim templine As MxDrawLine = CType(ob, MxDrawLine)
						templine.Erase()
					End If
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' 延长直线
	''' </summary>
	''' <param name="temBaseLine"></param>
	''' <returns></returns>
	Private Function ExtendBaseLine(ByVal temBaseLine As MxDrawXLib.MxDrawLine) As MxDrawXLib.MxDrawLine
		Dim tempLine As MxDrawXLib.MxDrawLine = New MxDrawXLib.MxDrawLineClass
		' Each end comes from GetExtendPoint at 200000 units, with the point order swapped for the
		' second end. The result is a long axis for the crossing tests in CutExtendCustomEntity.
		Dim point0 As MxDrawXLib.MxDrawPoint = GeometryMath.GetExtendPoint(temBaseLine.StartPoint, temBaseLine.EndPoint, 200000)
		Dim point1 As MxDrawXLib.MxDrawPoint = GeometryMath.GetExtendPoint(temBaseLine.EndPoint, temBaseLine.StartPoint, 200000)
		tempLine.StartPoint = point0
		tempLine.EndPoint = point1
		Return tempLine
	End Function
	''' <summary>
	''' 获取基准轴
	''' </summary>
	''' <param name="pCadObj"></param>
	''' <param name="entityObjA"></param>
	''' <param name="basePoint"></param>
	''' <returns></returns>
	Private Function GetBaseLine(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal entityObjA As MxDrawXLib.MxDrawEntity, ByVal basePoint As MxDrawXLib.MxDrawPoint) As MxDrawXLib.MxDrawLine
		' dis starts at 20, so only a segment whose perpendicular foot lies on it within tolerance
		' 1 and that is under 20 units from basePoint can qualify; the nearest one wins.
		Dim getBasePoint As Boolean = False
		Dim baseLine As MxDrawXLib.MxDrawLine = New MxDrawXLib.MxDrawLineClass
		Dim dis As Double = 20

		If TypeOf (entityObjA) Is MxDrawXLib.MxDrawLine Then
			' A line entity is taken as it is, with no distance check.
			baseLine = CType(entityObjA, MxDrawXLib.MxDrawLine)
			getBasePoint = True
		ElseIf TypeOf (entityObjA) Is MxDrawXLib.MxDrawPolyline Then
			Dim plines As List(Of MxDrawLine) = PolylineUtil.ToLines(CType(entityObjA, MxDrawXLib.MxDrawPolyline))
			For Each line As MxDrawXLib.MxDrawLine In plines
				Dim pPedalA = GeometryMath.GetPedalPoint(basePoint, line.StartPoint, line.EndPoint)
				Dim flag As Boolean = GeometryMath.IsPointOnLine(pPedalA, line.StartPoint, line.EndPoint, True, 1)
				If Not flag Then Continue For
				Dim tempDis = GeometryMath.CalcDistance(basePoint, pPedalA, False)
				If tempDis < dis Then
					dis = tempDis
					baseLine = line
					getBasePoint = True
				End If
			Next
		ElseIf TypeOf (entityObjA) Is MxDrawXLib.MxDrawBlockReference Then
			' Each exploded piece of the block is iterated as a line, under the same
			' nearest-segment rule.
			Dim explodeObjA = GetExplodeObj(pCadObj, entityObjA)
			If explodeObjA Is Nothing Then
			Else

				For Each line As MxDrawXLib.MxDrawLine In explodeObjA
					Dim pPedalA = GeometryMath.GetPedalPoint(basePoint, line.StartPoint, line.EndPoint)
					Dim flag As Boolean = GeometryMath.IsPointOnLine(pPedalA, line.StartPoint, line.EndPoint, True, 1)
					If Not flag Then Continue For
					Dim tempDis = GeometryMath.CalcDistance(basePoint, pPedalA, False)
					If tempDis < dis Then
						dis = tempDis
						baseLine = line
						getBasePoint = True
					End If
				Next
				' The exploded pieces are in the drawing, so all but the chosen line are erased
				' and the chosen line is replaced by a copy and then erased as well.
				For Each obj As MxDrawXLib.MxDrawLine In explodeObjA
					If obj.ObjectID = baseLine.ObjectID Then
					Else
						obj.Erase()
					End If
				Next
				If getBasePoint Then
					Dim chosenLine As MxDrawXLib.MxDrawLine = baseLine
					baseLine = GraphicConstruct.ConstructLine(chosenLine.StartPoint, chosenLine.EndPoint)
					chosenLine.Erase()
				End If
			End If
		End If
		' Nothing is returned when no candidate qualified.
		If getBasePoint Then
			Return baseLine
		Else
			Return Nothing
		End If
	End Function


	''' <summary>
	''' 获取关联数据
	''' </summary>
	''' <param name="pCadObj"></param>
	''' <param name="entityObjB"></param>
	''' <param name="pointB"></param>
	''' <returns></returns>
	Private Function GetAlignmentData(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal entityObjB As MxDrawXLib.MxDrawEntity, ByVal pointB As MxDrawXLib.MxDrawPoint) As AlignmentData
		' Applies the same 20-unit nearest-segment rule as GetBaseLine, but also records the
		' perpendicular foot as basePoint.
		Dim getBasePoint As Boolean = False
		Dim dataB As New AlignmentData
		Dim dis As Double = 20

		If TypeOf (entityObjB) Is MxDrawXLib.MxDrawLine Then
			Dim line As MxDrawXLib.MxDrawLine = CType(entityObjB, MxDrawXLib.MxDrawLine)
			Dim pPedalB = GeometryMath.GetPedalPoint(pointB, line.StartPoint, line.EndPoint)
			If GeometryMath.IsPointOnLine(pPedalB, line.StartPoint, line.EndPoint, True, 1) Then
				Dim tempDis = GeometryMath.CalcDistance(pointB, pPedalB, False)
				If tempDis < dis Then
					dataB.basePoint = pPedalB
					' Unlike GetBaseLine, a line entity must pass the foot and distance tests, and
					' a copy is stored.
					dataB.baseLine = GraphicConstruct.ConstructLine(line.StartPoint, line.EndPoint)
					getBasePoint = True
				End If
			End If
		ElseIf TypeOf (entityObjB) Is MxDrawXLib.MxDrawPolyline Then
			Dim plines = PolylineUtil.ToLines(CType(entityObjB, MxDrawXLib.MxDrawPolyline))
			For Each line In plines
				Dim pPedalB = GeometryMath.GetPedalPoint(pointB, line.StartPoint, line.EndPoint)
				If GeometryMath.IsPointOnLine(pPedalB, line.StartPoint, line.EndPoint, True, 1) Then
					Dim tempDis = GeometryMath.CalcDistance(pointB, pPedalB, False)
					If tempDis < dis Then
						dis = tempDis
						dataB.basePoint = pPedalB
						' A polyline segment is stored as returned by ToLines, without copying.
						dataB.baseLine = line
						getBasePoint = True
					End If
				End If
			Next
		ElseIf TypeOf (entityObjB) Is MxDrawXLib.MxDrawBlockReference Then
			Dim explodeObjA = GetExplodeObj(pCadObj, entityObjB)
			If Not explodeObjA Is Nothing Then

				For Each line As MxDrawXLib.MxDrawLine In explodeObjA
					Dim pPedalB = GeometryMath.GetPedalPoint(pointB, line.StartPoint, line.EndPoint)
					If GeometryMath.IsPointOnLine(pPedalB, line.StartPoint, line.EndPoint, True, 1) Then
						Dim tempDis = GeometryMath.CalcDistance(pointB, pPedalB, False)
						If tempDis < dis Then
							dis = tempDis
							dataB.basePoint = pPedalB
							' A copy is stored because every exploded piece is erased below.
							dataB.baseLine = GraphicConstruct.ConstructLine(line.StartPoint, line.EndPoint)
							getBasePoint = True
						End If
					End If
				Next
				For Each obj As MxDrawXLib.MxDrawLine In explodeObjA
					obj.Erase()
				Next
			End If
		End If

		' Nothing is returned when no segment qualified, so callers must check for Nothing.
		If getBasePoint Then
			Return dataB
		Else
			Return Nothing
		End If
	End Function

End Class
End Namespace
