' Builds the stored annotation records for one pole's rebar. Straight bars on layer fno are
' numbered in a single running sequence, either by the line-and-distance order from OrderCjByLine
' or by locating each bar against the crossing lines and arcs on layer fno+1. zjcol maps each
' bar's object id to its sequence number. The stirrup pass over layer fno+2 then uses zjcol to
' turn crossing-bar ids into those numbers, so the straight-bar pass must finish first. GetArcBfb
' turns a bar's position on an arc or ellipse into fractions, and the last two methods are
' geometry helpers that add or rebuild drawing objects.
Imports RebarChange.BaseFunc.FileFunc
Imports RebarChange.BaseFunc
Imports RebarChange.Cjfix
Imports RebarChange.fgjx
Imports RebarChange.Order

Partial Public Class PolegjzsClass
#Region "保存钢筋标注信息"
	''' <summary>
	''' Appends to zjinfoCol one ten-item collection per numbered straight bar and to gjinfoCol one
	''' five-item collection per stirrup. Neither collection is cleared first, and consumers read
	''' the items by position.
	''' </summary>
	Private Sub Savegj_ins_gjzs_info(ByVal jjcol As Collection, ByVal polename As String, ByVal ishxg As Boolean,
									 ByRef zjinfoCol As Collection, ByRef gjinfoCol As Collection)
		' isFxglgz is the negation of IssPro. It selects which straight-bar path runs and is also
		' stored in every record.
		Dim isFxglgz As Boolean = IIf(IssPro, False, True)
		Dim objs() As Integer
		CadObj.GetAllObjs(fno, objs)
		Dim zjno As Integer = 1
		Dim zjcol As New Collection
		Dim zjids As New List(Of String)
		'查找直筋
		If objs IsNot Nothing Then
			If Not isFxglgz Then
				' The outer key is the line number and the inner key is the distance.
				' SortedDictionary with string keys uses the default string comparer, so line keys
				' "1", "10", "2" are visited in that order.
				Dim byLineOfFid As New SortedDictionary(Of String, Dictionary(Of Double, String))(OrderCjByLine(objs, jjcol))
				For Each item In byLineOfFid
					Dim lineNo As String = item.Key
					Dim byDisOfFid As New SortedDictionary(Of Double, String)(item.Value)
					For Each item2 In byDisOfFid
						Dim juli As Double = item2.Key
						' The value is a comma list that needs at least eight items. Item 0 is the
						' id mapped in zjcol, and items 3 to 7 fill the record.
						Dim fids() As String = item2.Value.Split(",")
						Dim tfid As String = fids(0)
						Dim zjcc As Collection = New Collection
						zjcc.Add(polename, Nothing, Nothing, Nothing) '忽略附加
						zjcc.Add(zjno, Nothing, Nothing, Nothing) '序号
						zjcc.Add(lineNo, Nothing, Nothing, Nothing)
						zjcc.Add(juli, Nothing, Nothing, Nothing)
						zjcc.Add(fids(3), Nothing, Nothing, Nothing) '钢筋强度
						zjcc.Add(fids(4), Nothing, Nothing, Nothing) '钢筋规格
						zjcc.Add(isFxglgz, Nothing, Nothing, Nothing) '是否反向钢筋弯钩
						zjcc.Add(fids(5), Nothing, Nothing, Nothing)
						zjcc.Add(fids(6), Nothing, Nothing, Nothing)
						zjcc.Add(fids(7), Nothing, Nothing, Nothing)
						zjinfoCol.Add(zjcc, , , )
						' Collection.Add throws on a duplicate key, so an id seen again keeps the
						' number from its first record.
						If Not zjcol.Contains(tfid) Then
							zjcol.Add(zjno, tfid, , )
						End If

						' The number advances for every record, even when the id was already
						' mapped, so numbers stay equal to record positions in zjinfoCol.
						zjno = zjno + 1
					Next
				Next
			Else
				For Each tzjid As Integer In objs
					Dim cgobj As New CadLib.GraphyRec
					Dim cglayer As CadLib.GraphicsBlock = CadObj.GetObjValue(fno, tzjid, cgobj)
					' The caption is split on "-". Its last part is kept as tjjid, and a five-part
					' caption selects the two-crossing search below.
					Dim cjstr() As String = cgobj.caption.Split("-")
					Dim tjjid As String = cjstr(cjstr.Length - 1)
					Dim tpt As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(cglayer.DblMbr) '获取直筋中点
					Dim dis As Double = 0.0 '垂距
					Dim podsi As Integer = 0
					' Fills podsi, the key looked up in orderfidsCol, and dis for this bar's
					' midpoint.
					GetCJPosttionByPt(tpt, podsi, dis)  '获取垂距
					Dim tfid As String = "不相交"
					Dim zjclfid As String = ""
					Dim dfb As Double = 0.0
					Dim rationumber As Double = 1.0 '比例
					If cjstr.Length = 5 Then '刚好两根筋交在一起的情况
						Dim midPt As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(cglayer.DblMbr)
						Dim jjinfo As String = Nothing
						Dim xzjfid As Double = 0.0
						Dim yzjfid As Double = 0.0
						Dim arcobjs() As Integer = Nothing
						' Only objects on layer fno+1 with PenCode 1 are tested. A 100000-unit ray
						' is cast from the bar's midpoint at angle 0 and another at angle 90.
						' Among the objects each ray hits, the one with the smallest XMin (or
						' YMin) wins.
						CadObj.GetAllObjs(fno + 1, arcobjs)
						Dim minX As Double = Double.MaxValue
						Dim minY As Double = Double.MaxValue
						Dim xobj As CadLib.GraphicsBlock = Nothing
						Dim yobj As CadLib.GraphicsBlock = Nothing
						Dim bpt As CadLib.PointDouble = Nothing
						Dim ept As CadLib.PointDouble = Nothing
						For Each tarcfid As Integer In arcobjs
							Dim tarcobj As CadLib.GraphicsBlock = CadObj.GetObjValue(fno + 1, tarcfid)
							If tarcobj.PenCode = 1 Then
								tarcobj.GetBegEndPoint(bpt, ept)
								Dim tang As Double = GraphicsMathLib.ComponentMath.GetLineAngle(bpt, ept)
								Dim xpt As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetExtendPt(midPt, 0, 100000)
								Dim xline As CadLib.GraphicsBlock = GraphicsMathLib.LayerObjectClass.ConstructGraphy(midPt, xpt)
								If GraphicsMathLib.LayerObjectClass.IsIntersection(xline, tarcobj) Then
									If tarcobj.DblMbr.XMin < minX Then
										minX = tarcobj.DblMbr.XMin
										xobj = tarcobj
										xzjfid = tarcfid
									End If
								End If
								Dim ypt As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetExtendPt(midPt, 90, 100000)
								Dim yline As CadLib.GraphicsBlock = GraphicsMathLib.LayerObjectClass.ConstructGraphy(midPt, ypt)
								If GraphicsMathLib.LayerObjectClass.IsIntersection(yline, tarcobj) Then
									If tarcobj.DblMbr.YMin < minY Then
										minY = tarcobj.DblMbr.YMin
										yobj = tarcobj
										yzjfid = tarcfid
									End If
								End If
							End If
						Next
						Dim xbfb As Double = 0.0
						If xobj IsNot Nothing Then
							Dim sp As CadLib.PointDouble = Nothing
							Dim ep As CadLib.PointDouble = Nothing
							xobj.GetBegEndPoint(sp, ep)
							Dim xang As Double = GraphicsMathLib.ComponentMath.GetLineAngle(sp, ep)
							' xbfb is the fraction of the hit line's length from its ordered start
							' point to the perpendicular foot. For example, a foot 30 from sp on a
							' 200-long line gives 0.15. Values under 0.01, such as 0.005, snap to
							' 0.
							Orderps(sp, ep)
							Dim cpt As CadLib.PointDouble = GraphicsMathLib.ComponentMath.NormalLineInterSect(midPt, sp, ep)
							Dim sdis As Double = OrderClass.CalcDistance(sp, cpt)
							Dim edis As Double = OrderClass.CalcDistance(ep, cpt)
							Dim alldis As Double = OrderClass.CalcDistance(sp, ep)
							xbfb = sdis / alldis
							If xbfb < 0.01 Then xbfb = 0
							' Without a foot point this bar is skipped and gets no record or
							' sequence number.
							If GraphicsMathLib.ComponentMath.IsPtDblNothing(cpt) Then Continue For
							' jjinfo is reset to Nothing for each bar, so the x hit always starts
							' the string.
							If jjinfo Is Nothing Then
								jjinfo = xzjfid & btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(104) & xbfb
							ElseIf CADComponentMath.IsSameAngle(xang, 90, 2) Then
								jjinfo = jjinfo & btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(104) & xzjfid & btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(104) & xbfb
							Else
								jjinfo = xzjfid & btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(104) & xbfb & btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(104) & jjinfo
							End If
						End If
						Dim ybfb As Double = 0.0
						If yobj IsNot Nothing Then
							Dim sp As CadLib.PointDouble = Nothing
							Dim ep As CadLib.PointDouble = Nothing
							yobj.GetBegEndPoint(sp, ep)
							Dim yang As Double = GraphicsMathLib.ComponentMath.GetLineAngle(sp, ep)
							Orderps(sp, ep)
							Dim cpt As CadLib.PointDouble = GraphicsMathLib.ComponentMath.NormalLineInterSect(midPt, sp, ep)
							Dim sdis As Double = OrderClass.CalcDistance(sp, cpt)
							Dim edis As Double = OrderClass.CalcDistance(ep, cpt)
							Dim alldis As Double = OrderClass.CalcDistance(sp, ep)
							ybfb = sdis / alldis
							If ybfb < 0.01 Then ybfb = 0
							If GraphicsMathLib.ComponentMath.IsPtDblNothing(cpt) Then Continue For
							' A y hit is appended after the x entry when its line is within 2
							' degrees of 90, and placed before it otherwise. With no x hit it
							' starts the string.
							If jjinfo Is Nothing Then
								jjinfo = yzjfid & btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(104) & ybfb
							ElseIf CADComponentMath.IsSameAngle(yang, 90, 2) Then
								jjinfo = jjinfo & btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(104) & yzjfid & btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(104) & ybfb
							Else
								jjinfo = yzjfid & btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(104) & ybfb & btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(104) & jjinfo
							End If
						End If
						' A usable result holds id, fraction, id, fraction. If only one crossing
						' was found there are fewer than four parts, and the bar gets no record.
						If jjinfo Is Nothing Then Continue For
						cjstr = jjinfo.Split("-")
						If cjstr.Length < 4 Then Continue For
						' Both ids are translated through orderfidsCol, and dis is overwritten
						' with the first fraction, so this path stores a fraction rather than the
						' distance from GetCJPosttionByPt.
						tfid = orderfidsCol(cjstr(0))
						dis = CDbl(cjstr(1))
						zjclfid = orderfidsCol(cjstr(2))
						dfb = CDbl(cjstr(3))
					Else
						' If podsi is a key, its entry is used directly. Otherwise a single-entry
						' orderfidsCol takes that entry, with GetArcBfb measuring against
						' orderidCol(1). With more entries, GetzjfidAnddfb must return two nonzero
						' ids or the bar is skipped.
						If Not orderfidsCol.Contains(podsi.ToString) Then
							If orderfidsCol.Count = 1 Then
								tfid = orderfidsCol(1)
								GetArcBfb(cglayer, orderidCol(1), dis, rationumber)
							Else
								tfid = "不相交"
								Dim zjfid As Integer = 0
								Dim zjfid2 As Integer = 0
								GetzjfidAnddfb(cglayer, zjfid, dis, zjfid2, dfb)
								If zjfid = 0 OrElse zjfid2 = 0 Then Continue For
								tfid = orderfidsCol(zjfid.ToString)
								zjclfid = orderfidsCol(zjfid2.ToString)
							End If
						Else
							tfid = orderfidsCol(podsi.ToString)
						End If
					End If

					Dim gjclzj As Integer = 0
					' The bar spec comes from jjcol by object id, falling back to the object's
					' PenCode.
					If jjcol.Contains(tzjid.ToString) Then
						gjclzj = jjcol(tzjid.ToString)
					Else
						gjclzj = cglayer.PenCode
					End If
					' The item order matches the sorted path, but items 3 to 6 differ: crossing
					' id, distance or fraction, caption suffix and spec, instead of line,
					' distance, strength and spec.
					Dim clinfo As New Collection
					clinfo.Add(polename, Nothing, Nothing, Nothing) '忽略附加
					clinfo.Add(zjno, Nothing, Nothing, Nothing) '序号
					clinfo.Add(tfid, Nothing, Nothing, Nothing) '交筋id
					clinfo.Add(dis, Nothing, Nothing, Nothing) '垂距
					clinfo.Add(tjjid, Nothing, Nothing, Nothing) '序号
					clinfo.Add(gjclzj, Nothing, Nothing, Nothing) '钢筋规格
					clinfo.Add(isFxglgz, Nothing, Nothing, Nothing) '是否反向钢筋弯钩
					clinfo.Add(zjclfid, Nothing, Nothing, Nothing)
					clinfo.Add(dfb, Nothing, Nothing, Nothing)
					clinfo.Add(rationumber, Nothing, Nothing, Nothing)
					zjinfoCol.Add(clinfo, , , )
					If Not zjcol.Contains(tzjid.ToString) Then
						zjcol.Add(zjno, tzjid.ToString, , )
					End If
					zjno = zjno + 1
				Next
			End If
		End If

		'查找钢筋信息
		objs = Nothing
		' Stirrups are on layer fno+2. If there are none, the method ends with only zjinfoCol
		' filled.
		CadObj.GetAllObjs(fno + 2, objs)
		If objs Is Nothing Then Exit Sub
		For Each tgjfid As Integer In objs
			Dim cgobj As New CadLib.GraphyRec
			Dim cglayer As CadLib.GraphicsBlock = CadObj.GetObjValue(fno + 2, tgjfid, cgobj)
			Dim zjstr As String = ""
			GetzjInfoBygjfid(tgjfid, zjstr)
			Dim allzjidstr As Integer() = Nothing
			' cjfids holds a comma list of crossing-bar ids per stirrup. Non-numeric entries are
			' dropped, and the array grows by one slot per kept id.
			If cjfids.Contains(tgjfid.ToString) Then
				'判断交筋是否为数字
				Dim cjids As String = cjfids(tgjfid.ToString)
				Dim tcjids() As String = cjids.Split(",")
				For i As Integer = 0 To tcjids.Length - 1
					'判断取得是否为数字
					If IsNumeric(tcjids(i)) Then
						If allzjidstr Is Nothing Then
							ReDim allzjidstr(0)
						Else
							ReDim Preserve allzjidstr(allzjidstr.Length)
						End If
						allzjidstr(allzjidstr.Length - 1) = tcjids(i)
					End If
				Next
			End If
			'按顺时针排序
			If allzjidstr Is Nothing Then allzjidstr = New Integer() {}
			' With four or more crossing bars, the list is rotated to start at the lower-left bar
			' and closed back on it.
			If allzjidstr.Length >= 4 Then
				Dim typeCol As New Collection
				Dim leftDownPt As New CadLib.PointDouble(Integer.MaxValue, Integer.MaxValue) '获取左下角的那根筋作为起始筋
				Dim leftDownPtNo As Integer = -1
				Dim zjcjCenterPt(allzjidstr.Length - 1) As CadLib.PointDouble
				Dim gjclzj As New List(Of CadLib.GraphicsBlock) '临时存放交筋

				For i As Integer = 0 To allzjidstr.Length - 1
					Dim Cgobj2 As New CadLib.GraphyRec
					Dim cglayer2 As CadLib.GraphicsBlock = CadObj.GetObjValue(fno, allzjidstr(i), Cgobj2)
					gjclzj.Add(cglayer2) '增加交筋
					zjcjCenterPt(i) = New CadLib.PointDouble((cglayer2.DblMbr.XMax + cglayer2.DblMbr.XMin) / 2, (cglayer2.DblMbr.YMax + cglayer2.DblMbr.YMin) / 2)
				Next
				Dim alljjfidstr As String = ""
				For Each id As Integer In allzjidstr
					alljjfidstr = alljjfidstr & id & btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(504)
				Next
				For i As Integer = 0 To zjcjCenterPt.Length - 1
					Dim [type] As New CadLib.GraphyRec
					' A center more than 1 unit further left replaces the current start. A center
					' within 10 in x replaces it only if it is more than 1 unit lower. For
					' example, current (100,50) and candidate (105,20): dx is 5, and 50 is greater
					' than 21, so the candidate becomes the start.
					If leftDownPt.x > zjcjCenterPt(i).x + 1 Then
						leftDownPt = zjcjCenterPt(i)
						leftDownPtNo = i
					Else
						If Math.Abs(leftDownPt.x - zjcjCenterPt(i).x) < 10 Then
							If leftDownPt.y > zjcjCenterPt(i).y + 1 Then
								leftDownPt = zjcjCenterPt(i)
								leftDownPtNo = i
							End If
						End If
					End If
					typeCol.Add([type].type)
				Next
				'如果原始数据没有问题就根据leftDownPtNo（直筋的直筋）,对所有交筋进行顺时针排序
				Dim qzjfids() As String = alljjfidstr.Split(",")
				Dim qzjfid As String = qzjfids(leftDownPtNo)
				Dim qzjpt As CadLib.PointDouble = zjcjCenterPt(leftDownPtNo)
				alljjfidstr = ""
				Dim tzjcjCenterPt(zjcjCenterPt.Length - 1) As CadLib.PointDouble
				For i2 As Integer = leftDownPtNo To zjcjCenterPt.Length - 1
					tzjcjCenterPt(i2 - leftDownPtNo) = zjcjCenterPt(i2)
					alljjfidstr = alljjfidstr & qzjfids(i2).ToString & btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(504)
				Next
				For i2 As Integer = 0 To leftDownPtNo - 1
					tzjcjCenterPt(zjcjCenterPt.Length - leftDownPtNo + i2) = zjcjCenterPt(i2)
					alljjfidstr = alljjfidstr & qzjfids(i2).ToString & btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(504)
				Next
				alljjfidstr = String.Join(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(504), alljjfidstr.Split(",").Distinct.ToArray)
				alljjfidstr = alljjfidstr & qzjfid.ToString
				' The centre points get the same rotation, de-duplication and closing start point
				' as the ids.
				tzjcjCenterPt = tzjcjCenterPt.Distinct.ToArray
				ReDim Preserve tzjcjCenterPt(tzjcjCenterPt.Length)
				tzjcjCenterPt(tzjcjCenterPt.Length - 1) = qzjpt
				Dim tal() As String = alljjfidstr.Split(",")
				allzjidstr = (From x In tal Select CInt(x)).ToArray
			End If
			Dim fxjzjstr As String = ""
			' Each crossing id is replaced by that bar's sequence number from zjcol, keeping the
			' id's sign. For example, -17 whose bar is number 4 becomes -4. Ids with no numbered
			' bar are dropped.
			For Each tstr As String In allzjidstr
				If tstr Is Nothing OrElse tstr = "" Then Continue For
				If Not IsNumeric(tstr) Then Continue For
				Dim ta As Integer = CInt(tstr)
				Dim tflag As Integer = 1
				If ta < 0 Then tflag = -1
				ta = Math.Abs(ta)
				If Not zjcol.Contains(ta.ToString) Then Continue For
				Dim zjid As Integer = CInt(zjcol(ta.ToString))
				zjid = zjid * tflag
				fxjzjstr = fxjzjstr & zjid.ToString & btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(504)
			Next
			Dim gjinfos As New Collection
			gjinfos.Add(polename, Nothing, Nothing, Nothing) '忽略附加
			gjinfos.Add(fxjzjstr, Nothing, Nothing, Nothing)
			gjinfos.Add(zjstr, Nothing, Nothing, Nothing)
			gjinfos.Add(ishxg, Nothing, Nothing, Nothing)
			gjinfos.Add(isFxglgz, Nothing, Nothing, Nothing) '是否反向钢筋弯钩
			gjinfoCol.Add(gjinfos, , , )
		Next
	End Sub
#End Region
#Region "返回模改平面中固定百分比"
	''' <summary>
	''' Gives dfb, the fraction of the way along an arc, and ratio, the distance from obj's MBR
	''' centre to the arc's MBR centre divided by the radius taken from the arc's MBR.
	''' </summary>
	Public Sub GetArcBfb(ByVal obj As CadLib.GraphicsBlock, ByVal fid As Integer, ByRef dfb As Double, ByRef ratio As Double)
		'返返回距原的百分比
		'圆弧：以圆心起最终为点（按照逆时针计算距离,当返器如0.4时表示的是起始角+总夹角*0.4的位置）,
		Dim pt As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(obj.DblMbr)
		Dim arcobj As CadLib.GraphicsBlock = CadObj.GetObjValue(fno + 1, fid)
		Dim arcpt As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(arcobj.DblMbr)
		Dim arcr As Double = GraphicsMathLib.ComponentMath.GetRadiusByMbr(arcobj.DblMbr)
		If TypeOf arcobj Is CadLib.ArcBlock Then
			' The arc's angles are mirrored as 360 minus each, which swaps start and end. For
			' example, StartAng 30 and EndAng 120 give a range of 240 to 330. A line angle of 285
			' then gives 45/90 = 0.5, and angles below the start are lifted by 360.
			Dim tstartAng As Double = 360 - CType(arcobj, CadLib.ArcBlock).EndAng
			Dim tentAng As Double = 360 - CType(arcobj, CadLib.ArcBlock).StartAng
			Dim lineAng As Double = GraphicsMathLib.ComponentMath.GetLineAngle(pt, arcpt)
			If lineAng < tstartAng Then
				lineAng = lineAng + 360
			End If
			dfb = (lineAng - tstartAng) / (tentAng - tstartAng)
			Dim dis As Double = OrderClass.CalcDistance(pt, arcpt)
			ratio = dis / arcr
		ElseIf TypeOf arcobj Is CadLib.EllipseBlock Then
			' For an ellipse, the fraction is the angle from centre to point over 360. The ratio
			' is rounded to a whole number by CInt, so 0.6 becomes 1.
			Dim tstartAng As Double = GraphicsMathLib.ComponentMath.GetLineAngle(arcpt, pt)
			dfb = tstartAng / 360
			Dim dis As Double = OrderClass.CalcDistance(pt, arcpt)
			ratio = CInt(dis / arcr)
		End If
	End Sub
#End Region
#Region "绘制附加筋的中线"
	''' <summary>
	''' Measures the distance and angle between obj's MBR centre and the fixed point (5000000,
	''' 5000000) and passes them to GetMoveObj for a copy. The copy gets pen code 3 and a new id
	''' from GetNextLayerId, is appended to layer fno+1, and is returned.
	''' </summary>
	Private Function DrawMidObj(ByVal obj As CadLib.GraphicsBlock) As CadLib.GraphicsBlock
		Dim vMyx As CadLib.PointDouble
		vMyx.x = (obj.DblMbr.XMin + obj.DblMbr.XMax) / 2
		vMyx.y = (obj.DblMbr.YMin + obj.DblMbr.YMax) / 2
		Dim objvd As CadLib.PointDouble
		objvd.x = 5000000
		objvd.y = 5000000
		Dim dis As Double = OrderClass.CalcDistance(vMyx, objvd)
		Dim lineang As Double = GraphicsMathLib.ComponentMath.GetLineAngle(objvd, vMyx)
		Dim xdobj As CadLib.GraphicsBlock = Nothing
		GraphicsMathLib.LayerObjectClass.GetMoveObj(obj, dis, lineang, xdobj)
		Dim cgobj As New CadLib.GraphyRec
		cgobj.fid = GetNextLayerId()
		xdobj.PenCode = 3
		CadObj.AppendObject(fno + 1, xdobj, cgobj)
		Return xdobj
	End Function
#End Region
#Region "连续多段线"
	''' <summary>
	''' Replaces a polyline held in obj with one composite built from a segment for each pair of
	''' consecutive vertices, so n vertices give n-1 segments. The pen code is kept. Objects of any
	''' other type are left unchanged.
	''' </summary>
	Public Sub GetPolylineAndUnionBlock(ByRef obj As CadLib.GraphicsBlock)
		If TypeOf obj Is CadLib.PolyLineBlock Then
			Dim tpc As Integer = obj.PenCode
			Dim pls() As CadLib.PolyLineBlock = Nothing
			For i As Integer = 0 To CType(obj, CadLib.PolyLineBlock).ps.Length - 2
				If pls Is Nothing Then
					ReDim pls(0)
					Dim sp As CadLib.PointDouble = CType(obj, CadLib.PolyLineBlock).ps(i)
					Dim ep As CadLib.PointDouble = CType(obj, CadLib.PolyLineBlock).ps(i + 1)
					pls(0) = GraphicsMathLib.LayerObjectClass.ConstructGraphy(sp, ep)
				Else
					ReDim Preserve pls(pls.Length)
					Dim sp As CadLib.PointDouble = CType(obj, CadLib.PolyLineBlock).ps(i)
					Dim ep As CadLib.PointDouble = CType(obj, CadLib.PolyLineBlock).ps(i + 1)
					pls(pls.Length - 1) = GraphicsMathLib.LayerObjectClass.ConstructGraphy(sp, ep)
				End If
			Next
			obj = GraphicsMathLib.LayerObjectClass.ConstructGraphy(pls, Nothing)
			obj.PenCode = tpc
		End If
	End Sub
#End Region
End Class
