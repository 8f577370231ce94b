' Draws a sample column section into a CAD drawing control. It draws the outer edge and its hatch,
' the stirrup boundary inset from it, the longitudinal bars, the stirrups, size dimensions and
' text labels, and writes handles and positions back into the ColumnRebar data. Draw is the entry
' point, and it stores the control in the cadObj field that DrawZj, GetListDim and DrawBz read, so
' those run only after Draw or ZoomPolyline has set it. Bar positions are kept as a 1-based line
' index plus a fraction along that line, so the lines from GetListBhcLine must come out in a
' repeatable order. GetListBhcLine also fills the Shared baseLine1 and baseLine2 that the Sort2
' comparer reads during SortListBhcLine. RotateRebarManage re-expresses those indexes and
' fractions after the section is rotated or mirrored.
Imports RaldaZa.MxBase
Imports RenraRio
Imports RenraRio.Rebar
Imports BelneVia
Imports System.Drawing.Drawing2D
Imports CxFmToolDM.Function
Imports System.Text.RegularExpressions
''' <summary>
''' Per-instance state is only the cadObj field; the nested comparers and small data classes at the
''' end serve line ordering, dimension chaining and the lookup of bars by id.
''' </summary>
Public Class BulkSampleCustom
    ''' <summary>
    ''' Drawing control used by the instance methods that take no control argument (DrawZj,
    ''' GetListDim, DrawBz, test1, test). It is assigned only in Draw and ZoomPolyline, so those
    ''' methods fail on a fresh instance until one of the two has run.
    ''' </summary>
    Dim cadObj As AxMxDrawXLib.AxMxDrawX

    ''' <summary>
    ''' Horizontal and vertical reference lines, each 100000 units long, starting at the
    ''' bounding-box minimum corner of the last boundary passed to GetListBhcLine. They are Shared
    ''' and are read by Sort2, so a sort only means something right after GetListBhcLine has set
    ''' them for the same boundary.
    ''' </summary>
    Private Shared baseLine1 As MxDrawXLib.MxDrawLine
    Private Shared baseLine2 As MxDrawXLib.MxDrawLine

    ''' <summary>
    ''' Builds the whole section for pColumnRebar from the outer edge. ListBhc is replaced, each
    ''' drawn longitudinal bar and stirrup gets its handle written back, and the three label handles
    ''' are stored on pColumnRebar.
    ''' </summary>
    Public Sub Draw(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal eageLine As MxDrawXLib.MxDrawPolyline, ByRef pColumnRebar As RenraRio.DB.ColumnRebar)
        ' The edge is cloned before offsetting, so eageLine keeps its own vertices; the -20 result
        ' is the boundary that the bar positions, the Bhc records and the stirrup lines are built
        ' from.
        Dim newLine As MxDrawXLib.MxDrawPolyline = DirectCast(eageLine.Clone, MxDrawXLib.MxDrawPolyline)
        Dim newScaleLine As MxDrawXLib.MxDrawPolyline = MxMath.PolylineUtil.ScalePolyline(newLine, -20)
        cadObj = pCadObj
        '边框线绘制
        Dim edgeId As Long = cadObj.DrawEntity(eageLine)
        Dim edgePolyline As MxDrawXLib.MxDrawPolyline = cadObj.ObjectIdToObject(edgeId)
        edgePolyline.colorIndex = MxDrawXLib.MCAD_COLOR.MCAD_COLOR_WHITE
        edgePolyline.Lineweight = MxDrawXLib.MCAD_LWEIGHT.MxDrawLineWeight_035
        cadObj.SetEntityDrawOrder(edgePolyline.ObjectID, 10005)


        '填充
        Dim pres As MxDrawXLib.MxDrawResbuf = New MxDrawXLib.MxDrawResbufClass

        ' The hatch loop gets one point and one bulge per vertex, so arc segments of the edge keep
        ' their curvature in the fill.
        For i = 0 To eageLine.NumVerts - 1
            pres.AddPoint(eageLine.GetPointAt(i))
            pres.AddDouble(eageLine.GetBulgeAt(i))
        Next

        Dim hatch As New MxDrawXLib.MxDrawHatchClass
        hatch.AppendLoop(2, pres)
        Dim hatchId As Long = cadObj.DrawEntity(hatch)
        Dim mxhatch As MxDrawXLib.MxDrawHatch = cadObj.ObjectIdToObject(hatchId)
        mxhatch.colorIndex = MxDrawXLib.MCAD_COLOR.MCAD_COLOR_BLUE
        MxGraphic.GraphicEdit.SetHatchTransparency(mxhatch, 120)
        cadObj.SetEntityDrawOrder(mxhatch.ObjectID, 10000)

        '钢筋绘制
        If MxMath.PolylineUtil.IsCircle(newScaleLine) Then
            Dim bhcId As Long = cadObj.DrawEntity(newScaleLine)
            Dim bhcPolyline As MxDrawXLib.MxDrawPolyline = cadObj.ObjectIdToObject(bhcId)
            bhcPolyline.colorIndex = MxDrawXLib.MCAD_COLOR.MCAD_COLOR_WHITE
            bhcPolyline.Lineweight = MxDrawXLib.MCAD_LWEIGHT.MxDrawLineWeight_035
            cadObj.SetEntityDrawOrder(bhcPolyline.ObjectID, 10001)
            ' The circle is derived from the polyline that was actually drawn, so its centre and
            ' radius match the handle stored in the same record.
            Dim bhcCircle As MxDrawXLib.MxDrawCircle = MxMath.PolylineUtil.ToCircle(bhcPolyline)
            Dim bhc As Rebar.Bhc = New Rebar.Bhc
            bhc.Id = 0
            bhc.BhcHandle = bhcPolyline.handle
            bhc.IsLine = False
            bhc.CenterPtX = bhcCircle.Center.x
            bhc.CenterPtY = bhcCircle.Center.y
            bhc.Radius = bhcCircle.Radius
            ' ListBhc is cleared before adding, so drawing the same column again replaces the
            ' boundary records instead of piling them up.
            pColumnRebar.pRebarManage.ListBhc.Clear()
            pColumnRebar.pRebarManage.ListBhc.Add(bhc)
            DrawCircleRebar(pCadObj, pColumnRebar, bhcPolyline)
        Else
            ' This order must match the order used when the bars' linexh indexes were recorded,
            ' because DrawRebar looks lines up by those indexes.
            Dim listLine As List(Of MxDrawXLib.MxDrawLine) = GetListBhcLine(newScaleLine)
            pColumnRebar.pRebarManage.ListBhc.Clear()
            For i = 0 To listLine.Count - 1
                Dim lineId As Long = cadObj.DrawEntity(listLine(i))
                Dim Line As MxDrawXLib.MxDrawLine = cadObj.ObjectIdToObject(lineId)
                Line.colorIndex = MxDrawXLib.MCAD_COLOR.MCAD_COLOR_WHITE
                Line.Lineweight = MxDrawXLib.MCAD_LWEIGHT.MxDrawLineWeight_035
                cadObj.SetEntityDrawOrder(Line.ObjectID, 10001)
                Dim bhc As Rebar.Bhc = New Rebar.Bhc
                ' Id is the 0-based list index, while longitudinal bars refer to lines with a
                ' 1-based linexh, so Bhc Id 0 is the line a bar calls "1".
                bhc.Id = i
                bhc.BhcHandle = Line.handle
                bhc.IsLine = True
                bhc.StartPtX = Line.StartPoint.x
                bhc.StartPtY = Line.StartPoint.y
                bhc.EndPtX = Line.EndPoint.x
                bhc.EndPtY = Line.EndPoint.y
                pColumnRebar.pRebarManage.ListBhc.Add(bhc)
            Next
            '四边形 计算 center
            Dim ptMin As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
            Dim ptMax As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
            ' The centre passed on for single-point stirrups is the middle of the outer edge's
            ' bounding box, not of the inset boundary.
            eageLine.GetBoundingBox(ptMin, ptMax)
            Dim centerPt As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetCenterPoint(ptMin, ptMax)
            DrawRebar(pCadObj, pColumnRebar, listLine, centerPt)
        End If

        '标注
        Dim listDim As List(Of MxDrawXLib.MxDrawDimAligned) = GetListDim(eageLine)
        For Each mxdim As MxDrawXLib.MxDrawDimAligned In listDim
            MxDbOperation.SetCxDimStyle(pCadObj, mxdim)
            mxdim.SetDimVarDouble(271, 1)
            mxdim.colorIndex = MxDrawXLib.MCAD_COLOR.MCAD_COLOR_GREEN
            cadObj.SetEntityDrawOrder(mxdim.ObjectID, 10006)
        Next
        '绘制纵筋标注
        DrawZjStr(pColumnRebar, cadObj)
        '绘制钢筋标注文字
        DrawGjStr(pColumnRebar, cadObj)
        '绘制加密区
        DrawEncryptionArea(pColumnRebar, cadObj)
    End Sub
    ''' <summary>
    ''' 获取旋转镜像后的配筋管理类
    ''' </summary>
    Public Function RotateRebarManage(ByVal baseRebarManage As Rebar.RebarManage, ByVal basePolyline As MxDrawXLib.MxDrawPolyline, _
                                      ByVal rotateAng As Double, ByVal isMirror As Boolean) As Rebar.RebarManage
        ' Works on a clone, so baseRebarManage keeps its values. A circular boundary, and 0 or 360
        ' degrees without a mirror, return the clone with no change.
        Dim newRebarManage As Rebar.RebarManage = baseRebarManage.Clone
        If MxMath.PolylineUtil.IsCircle(basePolyline) Then
            Return newRebarManage
        End If
        ' Only exactly 0 or 360 counts as no rotation; a value such as 720 still goes through the
        ' full re-indexing below.
        If rotateAng = 0 OrElse rotateAng = 360 Then
            If isMirror = False Then
                Return newRebarManage
            End If
        End If

        ' Uses the same -20 inset and the same GetListBhcLine ordering as Draw, so each linexh
        ' resolves to the line the bar was placed on.
        Dim newPolyline As MxDrawXLib.MxDrawPolyline = MxMath.PolylineUtil.ScalePolyline(basePolyline, -20)
        Dim minPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        Dim maxPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        Dim centerPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        newPolyline.GetBoundingBox(minPt, maxPt)
        centerPt = MxMath.GeometryMath.GetCenterPoint(minPt, maxPt)
        Dim listLine As List(Of MxDrawXLib.MxDrawLine) = GetListBhcLine(newPolyline)
        Dim listZjData As List(Of ZjData) = New List(Of ZjData)

        ' The first pass turns every bar into an absolute point before anything moves. A bar with
        ' an empty linexh1 sits on one line at the fraction dfb of its length. Bars whose index is
        ' past the line count are left out of listZjData and keep their old values.
        For Each zj As Rebar.LongitudinalRebar In newRebarManage.ListLongitudinalRebar
            If zj.linexh1 = "" Then
                If CInt(zj.linexh) > listLine.Count Then
                    Continue For
                End If
                Dim line As MxDrawXLib.MxDrawLine = listLine(CInt(zj.linexh) - 1)
                Dim distance As Double = MxMath.GeometryMath.CalcDistance(line.StartPoint, line.EndPoint, False) * zj.dfb
                Dim zjPoint As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(line.EndPoint, line.StartPoint, -distance)
                Dim newZjData As ZjData = New ZjData
                newZjData.zj = zj
                newZjData.zjPoint = zjPoint
                listZjData.Add(newZjData)
            Else
                If CInt(zj.linexh) > listLine.Count Then
                    Continue For
                End If
                If CInt(zj.linexh1) > listLine.Count Then
                    Continue For
                End If

                ' A bar with two indexes takes x from its point on line linexh and y from its
                ' point on line linexh1, which places it where the two offsets meet.
                Dim line1 As MxDrawXLib.MxDrawLine = listLine(CInt(zj.linexh) - 1)
                Dim line2 As MxDrawXLib.MxDrawLine = listLine(CInt(zj.linexh1) - 1)
                Dim distance As Double = MxMath.GeometryMath.CalcDistance(line1.StartPoint, line1.EndPoint, False) * zj.dfb
                Dim distance1 As Double = MxMath.GeometryMath.CalcDistance(line2.StartPoint, line2.EndPoint, False) * zj.dfb1
                Dim zjPoint1 As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(line1.EndPoint, line1.StartPoint, -distance)
                Dim zjPoint2 As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(line2.EndPoint, line2.StartPoint, -distance1)
                Dim zjPoint As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
                zjPoint.x = zjPoint1.x
                zjPoint.y = zjPoint2.y
                Dim newZjData As ZjData = New ZjData
                newZjData.zj = zj
                newZjData.zjPoint = zjPoint
                listZjData.Add(newZjData)
            End If
        Next

        ' The boundary is rotated about the bounding-box centre of the inset boundary, then
        ' mirrored, and then its lines are rebuilt and re-sorted. The new indexes refer to that
        ' new order. mirrorX is twice the x of the vertical mirror line (a vertex plus its image).
        newPolyline.Rotate(centerPt, MxMath.GeometryMath.AngleToRadian(rotateAng))
        Dim mirrorX As Double = newPolyline.GetPointAt(0).x
        If isMirror = True Then
            newPolyline = MxMath.PolylineUtil.GetMirrorPolyline(newPolyline, 90)
            mirrorX = mirrorX + newPolyline.GetPointAt(0).x
        End If

        Dim listRotateLine As List(Of MxDrawXLib.MxDrawLine) = GetListBhcLine(newPolyline)

        For Each zjItem As ZjData In listZjData
            ' The bar points are rotated about the same centre as the boundary, and mirrored with it.
            zjItem.zjPoint = MxMath.GeometryMath.RotatePoint(centerPt, zjItem.zjPoint, rotateAng)
            If isMirror = True Then
                ' For example, if the first vertex is at x 100 and its mirrored image is at x 300,
                ' mirrorX is 400 and a bar at x 150 moves to 250, its reflection about x 200.
                zjItem.zjPoint.x = mirrorX - zjItem.zjPoint.x
            End If
            Dim isTrue As Boolean = False
            ' A bar that lies on a rotated line within tolerance 1 is re-indexed to the first such
            ' line in list order. Its dfb becomes its distance from that line's start over the
            ' line's length: 100 along a 400-long third line gives dfb 0.25 and linexh "3". Any
            ' second index is cleared.
            For i = 0 To listRotateLine.Count - 1
                Dim curLine As MxDrawXLib.MxDrawLine = listRotateLine(i)
                If MxMath.GeometryMath.IsPointOnLine(zjItem.zjPoint, curLine.StartPoint, curLine.EndPoint, False, 1) = True Then
                    Dim cl1 As Double = curLine.StartPoint.DistanceTo(zjItem.zjPoint)
                    Dim cl2 As Double = curLine.StartPoint.DistanceTo(curLine.EndPoint)
                    zjItem.zj.dfb = cl1 / cl2
                    zjItem.zj.linexh = CStr(i + 1)
                    zjItem.zj.dfb1 = 0
                    zjItem.zj.linexh1 = ""
                    isTrue = True
                    Exit For
                End If
            Next
            '角筋
            If isTrue = False Then
                Dim num As Integer = 0
                For i = 0 To listRotateLine.Count - 1
                    Dim curLine As MxDrawXLib.MxDrawLine = listRotateLine(i)
                    Dim pt As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetPedalPoint(zjItem.zjPoint, curLine.StartPoint, curLine.EndPoint)
                    If MxMath.GeometryMath.IsPointOnLine(pt, curLine.StartPoint, curLine.EndPoint, False, 1) = True Then
                        Dim cl1 As Double = curLine.StartPoint.DistanceTo(pt)
                        Dim cl2 As Double = curLine.StartPoint.DistanceTo(curLine.EndPoint)
                        If num = 0 Then
                            zjItem.zj.dfb = cl1 / cl2
                            zjItem.zj.linexh = CStr(i + 1)
                        ElseIf num = 1 Then
                            zjItem.zj.dfb1 = cl1 / cl2
                            zjItem.zj.linexh1 = CStr(i + 1)
                        End If
                        num = num + 1
                        If num = 2 Then
                            Exit For
                        End If
                    End If
                Next
            End If
        Next

        ' The index and fraction edits above were made through the ZjData entries, whose zj field
        ' holds the bars taken from the clone's ListLongitudinalRebar.
        Return newRebarManage
    End Function
    ''' <summary>
    ''' 绘制名称 备注
    ''' </summary>
    Public Shared Sub DrawName(ByRef pColumnRebar As RenraRio.DB.ColumnRebar, ByVal cadobj As AxMxDrawXLib.AxMxDrawX)
        Dim insertPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        insertPt.x = pColumnRebar.x
        insertPt.y = pColumnRebar.y - 200
        ' Writes the 备注: label with pName 200 units below the column point at text height 100;
        ' unlike DrawZjStr, DrawGjStr and DrawEncryptionArea, it stores no handle.
        Dim mtext As MxDrawXLib.MxDrawText = MxGraphic.GraphicConstruct.ConstructText("备注:" & pColumnRebar.pName, insertPt, 0, 100)
        Dim textId As Long = cadobj.DrawEntity(mtext)
        Dim dbText As MxDrawXLib.MxDrawText = cadobj.ObjectIdToObject(textId)
        dbText.colorIndex = MxDrawXLib.MCAD_COLOR.MCAD_COLOR_WHITE
        dbText.Lineweight = MxDrawXLib.MCAD_LWEIGHT.MxDrawLineWeight_050
        cadobj.SetEntityDrawOrder(dbText.ObjectID, 10007)
    End Sub
    ''' <summary>
    ''' 绘制层
    ''' </summary>
    Public Shared Sub DrawFloor(ByRef pColumnRebar As RenraRio.DB.ColumnRebar, ByVal cadobj As AxMxDrawXLib.AxMxDrawX)
        Dim insertPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        insertPt.x = pColumnRebar.x
        insertPt.y = pColumnRebar.y - 400
        ' The floor text is whatever FloorManager returns as the display number for pFloor. The
        ' label goes 400 units below the column point, and nothing is written back to
        ' pColumnRebar.
        Dim mtext As MxDrawXLib.MxDrawText = MxGraphic.GraphicConstruct.ConstructText("层:" & ManageDeclare.projDBManage.FloorManager.GetDisplayNumStrByFloorIdStr(pColumnRebar.pFloor), insertPt, 0, 100)
        Dim textId As Long = cadobj.DrawEntity(mtext)
        Dim dbText As MxDrawXLib.MxDrawText = cadobj.ObjectIdToObject(textId)
        dbText.colorIndex = MxDrawXLib.MCAD_COLOR.MCAD_COLOR_WHITE
        dbText.Lineweight = MxDrawXLib.MCAD_LWEIGHT.MxDrawLineWeight_050
        cadobj.SetEntityDrawOrder(dbText.ObjectID, 10007)
    End Sub
    ''' <summary>
    ''' 绘制纵筋标注
    ''' </summary>
    Public Shared Sub DrawZjStr(ByRef pColumnRebar As RenraRio.DB.ColumnRebar, ByVal cadobj As AxMxDrawXLib.AxMxDrawX)
        Dim insertPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        insertPt.x = pColumnRebar.x
        insertPt.y = pColumnRebar.y - 200
        Dim isError As Boolean = False
        Dim zjName As String = ""
        ' GetListZjName fills both the text and an error flag through its ByRef arguments; text
        ' that comes back flagged is drawn red instead of white.
        pColumnRebar.GetListZjName(isError, zjName)
        Dim mtext As MxDrawXLib.MxDrawText = MxGraphic.GraphicConstruct.ConstructText("纵筋：" & zjName, insertPt, 0, 100)
        Dim textId As Long = cadobj.DrawEntity(mtext)
        Dim dbText As MxDrawXLib.MxDrawText = cadobj.ObjectIdToObject(textId)
        If isError Then
            dbText.colorIndex = MxDrawXLib.MCAD_COLOR.MCAD_COLOR_RED
        Else
            dbText.colorIndex = MxDrawXLib.MCAD_COLOR.MCAD_COLOR_WHITE
        End If
        dbText.Lineweight = MxDrawXLib.MCAD_LWEIGHT.MxDrawLineWeight_050
        cadobj.SetEntityDrawOrder(dbText.ObjectID, 10007)
        ' The text's handle is recorded on pColumnRebar, so the drawn label can be found again by
        ' handle.
        pColumnRebar.pZjStrHandle = dbText.handle
    End Sub
    ''' <summary>
    ''' 绘制钢筋标注文字
    ''' </summary>
    Public Shared Sub DrawGjStr(ByRef pColumnRebar As RenraRio.DB.ColumnRebar, ByVal cadobj As AxMxDrawXLib.AxMxDrawX)
        Dim insertPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        insertPt.x = pColumnRebar.x
        insertPt.y = pColumnRebar.y - 400
        Dim isError As Boolean = False
        Dim gjName As String = ""
        ' Same pattern as the longitudinal label: GetListGjName supplies the text and an error
        ' flag, and a flagged label turns red. Its handle goes into pGjStrHandle.
        pColumnRebar.GetListGjName(isError, gjName)
        Dim mtext As MxDrawXLib.MxDrawText = MxGraphic.GraphicConstruct.ConstructText("箍筋：" & gjName, insertPt, 0, 100)
        Dim textId As Long = cadobj.DrawEntity(mtext)
        Dim dbText As MxDrawXLib.MxDrawText = cadobj.ObjectIdToObject(textId)
        If isError Then
            dbText.colorIndex = MxDrawXLib.MCAD_COLOR.MCAD_COLOR_RED
        Else
            dbText.colorIndex = MxDrawXLib.MCAD_COLOR.MCAD_COLOR_WHITE
        End If
        dbText.Lineweight = MxDrawXLib.MCAD_LWEIGHT.MxDrawLineWeight_050
        cadobj.SetEntityDrawOrder(dbText.ObjectID, 10007)
        pColumnRebar.pGjStrHandle = dbText.handle
    End Sub
    ''' <summary>
    ''' 绘制加密区
    ''' </summary>
    Public Shared Sub DrawEncryptionArea(ByRef pColumnRebar As RenraRio.DB.ColumnRebar, ByVal cadobj As AxMxDrawXLib.AxMxDrawX)
        Dim insertPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        insertPt.x = pColumnRebar.x
        insertPt.y = pColumnRebar.y - 600
        ' EncryptionArea is appended in its string form after the prefix, so 500 gives 加密区：L≥500.
        ' The handle is kept in pEncryptionAreaHandle.
        Dim mtext As MxDrawXLib.MxDrawText = MxGraphic.GraphicConstruct.ConstructText("加密区：L≥" & pColumnRebar.pRebarManage.EncryptionArea, insertPt, 0, 100)
        Dim textId As Long = cadobj.DrawEntity(mtext)
        Dim dbText As MxDrawXLib.MxDrawText = cadobj.ObjectIdToObject(textId)
        dbText.colorIndex = MxDrawXLib.MCAD_COLOR.MCAD_COLOR_WHITE
        dbText.Lineweight = MxDrawXLib.MCAD_LWEIGHT.MxDrawLineWeight_050
        cadobj.SetEntityDrawOrder(dbText.ObjectID, 10007)
        pColumnRebar.pEncryptionAreaHandle = dbText.handle
    End Sub
    ''' <summary>
    ''' 按指定图纸大小约束绘制比例放大
    ''' </summary>
    Public Sub ZoomPolyline(ByVal currCadObj As AxMxDrawXLib.AxMxDrawX, ByVal mSizeStr As String, ByVal minPt As MxDrawXLib.MxDrawPoint, ByRef mEageLine As MxDrawXLib.MxDrawPolyline)
        ' Scales the edge in place about minPt so that its longest straight segment, or its radius
        ' for a circle, becomes the typed size. The method also sets the cadObj field.
        cadObj = currCadObj
        Dim fBsPolyLineScale As Double = 0 '图层计算比例尺
        If mSizeStr = "" Then '用户未指定图纸大小
            ' With no size given, the ratio comes from GetZoomRatio for this edge instead.
            fBsPolyLineScale = BelneVia.MxDbOperation.GetZoomRatio(cadObj, mEageLine, "")
        Else
            If MxMath.PolylineUtil.IsCircle(mEageLine) = False Then
                Dim outerLen As Double = Double.MinValue
                '获取外部文字标注中边值最大的一个值,适用于文本为 1000mmx1500mm除以20图用户图设置纸尺寸
                If (mSizeStr.Contains("x")) Then '图框尺寸包含多个部分，适用于"1000x1500
                    Dim splitchArray() As String = mSizeStr.Split("x"c)
                    For i As Integer = 0 To splitchArray.Length() - 1 '把长宽中最大的值放入数组中
                        If (IsNumeric(splitchArray(i))) Then
                            ' CInt rounds a decimal part, so a part written as 1500.6 counts as
                            ' 1501.
                            Dim Size As Integer = CInt(splitchArray(i))
                            If (Size > outerLen) Then
                                outerLen = Size
                            End If
                        End If
                    Next
                ElseIf (mSizeStr.Contains("X")) Then '图框尺寸包含多个部分，适用于"1000X1500
                    Dim splitchArray() As String = mSizeStr.Split("X"c)
                    For i As Integer = 0 To splitchArray.Length() - 1 '把长宽中最大的值放入数组中
                        If (IsNumeric(splitchArray(i))) Then
                            Dim Size As Integer = CInt(splitchArray(i))
                            If (Size > outerLen) Then
                                outerLen = Size
                            End If
                        End If
                    Next
                End If
                '获取最大边界长度
                Dim lineList As New List(Of MxDrawXLib.MxDrawArc)
                Dim arcList As New List(Of MxDrawXLib.MxDrawLine)
                Dim textList As List(Of MxDrawXLib.MxDrawText) = Nothing
                Dim circleList As List(Of MxDrawXLib.MxDrawCircle) = Nothing
                ' GetBaseData splits the edge into pieces, and the straight lines come back in
                ' arcList, which is the list measured below.
                BelneVia.MxDbOperation.GetBaseData(New MxDrawXLib.MxDrawPolyline() {mEageLine}, arcList, lineList, textList, circleList)
                Dim maxLen As Double = Double.MinValue
                For Each bsLineItem As MxDrawXLib.MxDrawLine In arcList
                    Dim linelen As Double = MxMath.GeometryMath.CalcDistance(bsLineItem.StartPoint, bsLineItem.EndPoint, False)
                    If (linelen > maxLen) Then
                        maxLen = linelen
                    End If
                Next

                ' The ratio is the largest typed size over the longest segment, so 1500 over 300
                ' gives 5. If either value is not positive, the ratio stays 0.
                If outerLen > 0 Then
                    If maxLen > 0 Then
                        fBsPolyLineScale = outerLen / maxLen
                    End If
                End If
            Else
                Dim circle As MxDrawXLib.MxDrawCircle = MxMath.PolylineUtil.ToCircle(mEageLine)
                ' For a circle, the first run of digits in the text is used, so "D600" gives 600.
                ' Dividing by a radius of 150 gives a ratio of 4, and after scaling the radius
                ' becomes 600.
                Dim mc As Match = Regex.Match(mSizeStr, "\d+")
                If mc.Success AndAlso IsNumeric(mc.Value) Then
                    Dim val As Integer = CInt(mc.Value)
                    fBsPolyLineScale = val / circle.Radius
                End If
            End If
        End If

        ' A zero ratio means no size could be derived; returning here leaves the edge as it was
        ' instead of scaling it to a point.
        If fBsPolyLineScale = 0 Then
            Exit Sub
        End If

        mEageLine.ScaleEntity(minPt, fBsPolyLineScale) '底图内放大比例
    End Sub

    ''' <summary>
    ''' Places every longitudinal bar on listLine through DrawZj, collecting the drawn positions in
    ''' listZjData, and then draws the stirrups from those positions. DrawZj draws through the
    ''' cadObj field, so Draw must have set it.
    ''' </summary>
    Public Sub DrawRebar(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal pColumnRebar As RenraRio.DB.ColumnRebar, _
                         ByVal listLine As List(Of MxDrawXLib.MxDrawLine), ByVal centerPt As MxDrawXLib.MxDrawPoint)
        Dim listZjData As List(Of ZjData) = New List(Of ZjData)
        '纵筋
        For Each zj As Rebar.LongitudinalRebar In pColumnRebar.pRebarManage.ListLongitudinalRebar
            If zj.linexh1 = "" Then
                ' Indexes past the end of listLine are skipped, so a bar recorded for a shape with
                ' more lines than this one is not drawn and gets no handle.
                If CInt(zj.linexh) > listLine.Count Then
                    Continue For
                End If
                Dim line As MxDrawXLib.MxDrawLine = listLine(CInt(zj.linexh) - 1)
                Dim distance As Double = MxMath.GeometryMath.CalcDistance(line.StartPoint, line.EndPoint, False) * zj.dfb
                ' The point lies on the line at the fraction dfb of its length; RotateRebarManage
                ' measures that fraction from the line's start point.
                Dim zjPoint As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(line.EndPoint, line.StartPoint, -distance)
                Me.DrawZj(zjPoint, zj, pColumnRebar, listZjData)
            Else
                If CInt(zj.linexh) > listLine.Count Then
                    Continue For
                End If
                If CInt(zj.linexh1) > listLine.Count Then
                    Continue For
                End If

                Dim line1 As MxDrawXLib.MxDrawLine = listLine(CInt(zj.linexh) - 1)
                Dim line2 As MxDrawXLib.MxDrawLine = listLine(CInt(zj.linexh1) - 1)
                Dim distance As Double = MxMath.GeometryMath.CalcDistance(line1.StartPoint, line1.EndPoint, False) * zj.dfb
                Dim distance1 As Double = MxMath.GeometryMath.CalcDistance(line2.StartPoint, line2.EndPoint, False) * zj.dfb1
                Dim zjPoint1 As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(line1.EndPoint, line1.StartPoint, -distance)
                Dim zjPoint2 As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(line2.EndPoint, line2.StartPoint, -distance1)
                Dim zjPoint As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
                ' The corner bar takes x from its point on the first line and y from its point on
                ' the second.
                zjPoint.x = zjPoint1.x
                zjPoint.y = zjPoint2.y
                Me.DrawZj(zjPoint, zj, pColumnRebar, listZjData)
            End If
        Next
        '箍筋
        For Each gj As Rebar.HoopingRebar In pColumnRebar.pRebarManage.ListHoopingRebar
            Dim listzjstr() As String = gj.cjxy.Split(","c)
            Dim listPoint As List(Of MxDrawXLib.MxDrawPoint) = New List(Of MxDrawXLib.MxDrawPoint)
            For Each zjstr As String In listzjstr
                If zjstr = "" Then
                    Continue For
                End If
                For Each zjItem As ZjData In listZjData
                    ' Each entry goes through CInt, so a non-numeric id throws and stops the
                    ' drawing at this stirrup.
                    If zjItem.zj.id = CInt(zjstr) Then
                        listPoint.Add(zjItem.zjPoint)
                        Exit For
                    End If
                Next
            Next
            ' One point gives a circular stirrup around centerPt, and two or more give a polyline
            ' stirrup. With none, nothing is drawn and gjHandle keeps its previous value.
            If listPoint.Count = 1 Then
                Me.DrawCircleGj(pCadObj, centerPt, listPoint(0), pColumnRebar, gj)
            ElseIf listPoint.Count > 1 Then
                Me.DrawGj(pCadObj, listPoint, pColumnRebar, gj)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Places bars on a circular boundary by angle: dfb is the fraction of a full turn from the
    ''' positive x direction, so 0.25 gives 90 degrees, the top of the circle. Bars with a non-empty
    ''' linexh1 are not drawn here.
    ''' </summary>
    Public Sub DrawCircleRebar(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal pColumnRebar As RenraRio.DB.ColumnRebar, ByVal pPolyline As MxDrawXLib.MxDrawPolyline)
        Dim listZjData As List(Of ZjData) = New List(Of ZjData)
        Dim circle As MxDrawXLib.MxDrawCircle = MxMath.PolylineUtil.ToCircle(pPolyline)
        Dim startPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        ' The ray's far end is 1 unit beyond the circle's rightmost point, so after rotation the
        ' segment reaches past the circle and crosses it.
        startPt.x = circle.Center.x + circle.Radius + 1
        startPt.y = circle.Center.y
        '纵筋
        For Each zj As Rebar.LongitudinalRebar In pColumnRebar.pRebarManage.ListLongitudinalRebar
            If zj.linexh1 = "" Then
                Dim line As MxDrawXLib.MxDrawLine = MxGraphic.GraphicConstruct.ConstructLine(circle.Center, startPt)
                Dim radian As Double = MxMath.GeometryMath.AngleToRadian(zj.dfb * 360)
                line.Rotate(circle.Center, radian)
                Dim points As MxDrawXLib.MxDrawPoints = line.IntersectWith(circle, CType(0, MxDrawXLib.MCAD_McExtendOption))
                If Not points Is Nothing Then
                    ' Any result other than exactly one crossing skips the bar.
                    If points.Count = 1 Then
                        ' A ratio other than 1 moves the point along the line through the centre
                        ' by Radius times ratio, so 20 units for a radius of 200 and ratio 0.1.
                        ' The point in the returned collection is overwritten, and DrawZj gets the
                        ' moved position.
                        If Not zj.ratio = 1 Then
                            '缩小后的半径
                            Dim scaleR As Double = circle.Radius * zj.ratio
                            Dim pt As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(points.Item(0), circle.Center, -scaleR)
                            points.Item(0).x = pt.x
                            points.Item(0).y = pt.y
                        End If
                        Me.DrawZj(points.Item(0), zj, pColumnRebar, listZjData)
                    End If
                End If
            End If
        Next
        '箍筋
        For Each gj As Rebar.HoopingRebar In pColumnRebar.pRebarManage.ListHoopingRebar
            Dim listzjstr() As String = gj.cjxy.Split(","c)
            Dim listPoint As List(Of MxDrawXLib.MxDrawPoint) = New List(Of MxDrawXLib.MxDrawPoint)
            For Each zjstr As String In listzjstr
                If zjstr = "" Then
                    Continue For
                End If
                For Each zjItem As ZjData In listZjData
                    If zjItem.zj.id = CInt(zjstr) Then
                        listPoint.Add(zjItem.zjPoint)
                        Exit For
                    End If
                Next
            Next
            If listPoint.Count = 1 Then
                ' Single-point stirrups on a circular section are centred on the circle's own
                ' centre.
                Me.DrawCircleGj(pCadObj, circle.Center, listPoint(0), pColumnRebar, gj)
            ElseIf listPoint.Count > 1 Then
                Me.DrawGj(pCadObj, listPoint, pColumnRebar, gj)
            End If
        Next
    End Sub
    ''' <summary>
    ''' 绘制箍筋
    ''' </summary>
    Public Sub DrawGj(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal listPoint As List(Of MxDrawXLib.MxDrawPoint), ByVal pColumnRebar As RenraRio.DB.ColumnRebar, ByRef gj As Rebar.HoopingRebar)
        Dim isClosed As Boolean = False
        ' First and last points within 0.1 of each other mark the stirrup as closed.
        If listPoint(0).IsEqualTo(listPoint(listPoint.Count - 1), 0.1) Then
            isClosed = True
        End If
        Dim pPoleGjzs As RebarChange.PolegjzsClass = New RebarChange.PolegjzsClass
        Dim pts(listPoint.Count - 1) As CadLib.PointDouble
        For i = 0 To listPoint.Count - 1
            pts(i) = New CadLib.PointDouble(listPoint(i).x, listPoint(i).y)
        Next
        ' PolegjzsClass builds the stirrup shape as a block. Only a UnionBlock result is drawn;
        ' any other result leaves gjHandle unchanged.
        Dim BlockObj As CadLib.GraphicsBlock = pPoleGjzs.ApendPolyGJ1(pts, isClosed)

        If TypeOf BlockObj Is CadLib.UnionBlock Then
            Dim listEntity As List(Of MxDrawXLib.MxDrawEntity) = New List(Of MxDrawXLib.MxDrawEntity)
            Dim tgbh As CadLib.UnionBlock = BlockObj
            ' tgbh.data is indexed from 1 to Count. For a PolyLineBlock, only its first two points
            ' become a line.
            For j = 1 To tgbh.data.Count
                If TypeOf tgbh.data(j) Is CadLib.PolyLineBlock Then '绘制多义线
                    Dim bzj As CadLib.PolyLineBlock = tgbh.data(j)
                    Dim bxLine As MxDrawXLib.MxDrawLine = New MxDrawXLib.MxDrawLineClass
                    Dim bxpts As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
                    Dim bxpte As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
                    bxpts.x = bzj.ps(0).X
                    bxpts.y = bzj.ps(0).Y
                    bxpte.x = bzj.ps(1).X
                    bxpte.y = bzj.ps(1).Y
                    bxLine.StartPoint = bxpts
                    bxLine.EndPoint = bxpte
                    bxLine.Lineweight = MxDrawXLib.MCAD_LWEIGHT.MxDrawLineWeight_050
                    listEntity.Add(bxLine)
                ElseIf TypeOf tgbh.data(j) Is CadLib.ArcBlock Then
                    Dim bzj As CadLib.ArcBlock = tgbh.data(j)
                    Dim pAraCenter As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
                    ' The arc's centre and radius come from the middle and half-width of the
                    ' block's bounding rectangle DblMbr.
                    pAraCenter.x = (bzj.DblMbr.XMax + bzj.DblMbr.XMin) / 2
                    pAraCenter.y = (bzj.DblMbr.YMax + bzj.DblMbr.YMin) / 2
                    Dim pAraR As Double = (bzj.DblMbr.XMax - bzj.DblMbr.XMin) / 2
                    ' Both angles are reflected as 360 minus the angle, with start and end swapped
                    ' to keep the sweep direction: StartAng 30 and EndAng 90 become 270 to 330
                    ' degrees, then radians.
                    Dim angS As Double = (360 - bzj.EndAng) / 180 * Math.PI
                    Dim angE As Double = (360 - bzj.StartAng) / 180 * Math.PI
                    Dim bArc As MxDrawXLib.MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(angS, angE, pAraCenter, pAraR)
                    bArc.Lineweight = MxDrawXLib.MCAD_LWEIGHT.MxDrawLineWeight_050
                    listEntity.Add(bArc)
                End If
            Next

            Dim listEnt(listEntity.Count - 1) As MxDrawXLib.MxDrawEntity
            Dim ptMin As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
            Dim ptMax As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
            ' The union of all the entity boxes gives the block's base point at its centre. ptMin
            ' and ptMax are reused for each entity and then overwritten with the totals.
            Dim ptMinX As Double = Double.MaxValue
            Dim ptMinY As Double = Double.MaxValue
            Dim ptMaxX As Double = Double.MinValue
            Dim ptMaxY As Double = Double.MinValue
            For iindex = 0 To listEntity.Count - 1
                listEnt(iindex) = listEntity(iindex)
                listEntity(iindex).GetBoundingBox(ptMin, ptMax)
                If ptMinX > ptMin.x Then
                    ptMinX = ptMin.x
                End If
                If ptMinY > ptMin.y Then
                    ptMinY = ptMin.y
                End If
                If ptMaxX < ptMax.x Then
                    ptMaxX = ptMax.x
                End If
                If ptMaxY < ptMax.y Then
                    ptMaxY = ptMax.y
                End If
            Next
            ptMin.x = ptMinX
            ptMin.y = ptMinY
            ptMax.x = ptMaxX
            ptMax.y = ptMaxY
            Dim centerPt As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetCenterPoint(ptMin, ptMax)
            ' The block is drawn red at draw order 10007, above the bars, and its handle is stored
            ' on the stirrup as gjHandle.
            Dim columnBlockReference As MxDrawXLib.MxDrawBlockReference = MxGraphic.GraphicConstruct.ConstructBlockReference(pCadObj, listEnt, centerPt, "", True, True)
            columnBlockReference.colorIndex = MxDrawXLib.MCAD_COLOR.MCAD_COLOR_RED
            pCadObj.SetEntityDrawOrder(columnBlockReference.ObjectID, 10007)
            gj.gjHandle = columnBlockReference.handle
        End If
    End Sub
    ''' <summary>
    ''' 绘制圆形状的箍筋和点都在圆上
    ''' </summary>
    Public Sub DrawCircleGj(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal centerPt As MxDrawXLib.MxDrawPoint, ByVal pPoint As MxDrawXLib.MxDrawPoint, _
                            ByVal pColumnRebar As RenraRio.DB.ColumnRebar, ByRef gj As Rebar.HoopingRebar)
        Dim listEntity As List(Of MxDrawXLib.MxDrawEntity) = New List(Of MxDrawXLib.MxDrawEntity)
        ' The ring's radius is the bar's distance from the centre plus 10, so it runs along the
        ' outer side of the radius-10 bar circle that DrawZj draws.
        Dim radius As Double = MxMath.GeometryMath.CalcDistance(centerPt, pPoint, False) + 10
        Dim circle As MxDrawXLib.MxDrawCircle = MxGraphic.GraphicConstruct.ConstructCircle(centerPt, radius)
        circle.Lineweight = MxDrawXLib.MCAD_LWEIGHT.MxDrawLineWeight_050
        listEntity.Add(circle)

        ' Points at 2 and 358 degrees on the ring lie just above and below its rightmost point.
        ' Each one ends a 20-unit horizontal line that runs toward smaller x.
        Dim p1 As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(centerPt, MxMath.GeometryMath.AngleToRadian(2), radius)
        Dim p2 As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(centerPt, MxMath.GeometryMath.AngleToRadian(358), radius)

        Dim p1l1 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        Dim p1l2 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        Dim p2l1 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        Dim p2l2 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        p1l1.x = p1.x - 20
        p1l1.y = p1.y
        p1l2.x = p1.x
        p1l2.y = p1.y
        p2l1.x = p2.x - 20
        p2l1.y = p2.y
        p2l2.x = p2.x
        p2l2.y = p2.y
        Dim pl1 As MxDrawXLib.MxDrawLine = MxGraphic.GraphicConstruct.ConstructLine(p1l1, p1l2)
        Dim pl2 As MxDrawXLib.MxDrawLine = MxGraphic.GraphicConstruct.ConstructLine(p2l1, p2l2)
        pl1.Lineweight = MxDrawXLib.MCAD_LWEIGHT.MxDrawLineWeight_050
        pl2.Lineweight = MxDrawXLib.MCAD_LWEIGHT.MxDrawLineWeight_050
        listEntity.Add(pl1)
        listEntity.Add(pl2)
        Dim listEntity1(listEntity.Count - 1) As MxDrawXLib.MxDrawEntity
        For i = 0 To listEntity.Count - 1
            listEntity1(i) = listEntity(i)
        Next
        ' The block is based at the circle centre and stored on the stirrup like the other stirrup
        ' shapes.
        Dim columnBlockReference As MxDrawXLib.MxDrawBlockReference = MxGraphic.GraphicConstruct.ConstructBlockReference(pCadObj, listEntity1, centerPt, "", True, True)
        columnBlockReference.colorIndex = MxDrawXLib.MCAD_COLOR.MCAD_COLOR_RED
        pCadObj.SetEntityDrawOrder(columnBlockReference.ObjectID, 10007)
        gj.gjHandle = columnBlockReference.handle
    End Sub
    ''' <summary>
    ''' 绘制圆弧的箍筋
    ''' </summary>
    Public Sub DrawArcGj(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal listPoint As List(Of MxDrawXLib.MxDrawPoint), ByVal pColumnRebar As RenraRio.DB.ColumnRebar, ByRef gj As Rebar.HoopingRebar)
        Dim listEntity As List(Of MxDrawXLib.MxDrawEntity) = New List(Of MxDrawXLib.MxDrawEntity)
        ' The arc comes from the last three points, so the list needs at least three. When no arc
        ' can be built, nothing is drawn and gjHandle is untouched.
        Dim arc As MxDrawXLib.MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(listPoint(listPoint.Count - 3), listPoint(listPoint.Count - 2), listPoint(listPoint.Count - 1))
        If Not arc Is Nothing Then
            ' The start and end points are read before the radius grows by 10, so the hook arcs
            ' and lines are built on the original arc, while the drawn arc sits 10 units outside
            ' it.
            Dim startPt As MxDrawXLib.MxDrawPoint = arc.GetStartPoint
            Dim endPt As MxDrawXLib.MxDrawPoint = arc.GetEndPoint
            Dim l1Angle As Double = MxMath.GeometryMath.GetLineAngle(arc.GetStartPoint, arc.Center)
            ' Each end gets a point 10 units out, turned 135 degrees from the direction toward the
            ' centre: one way at the start and the opposite way at the end.
            Dim startAngle As Double = MxMath.GeometryMath.AddAngle(l1Angle, 135)
            Dim startExtendPt As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(arc.GetStartPoint, MxMath.GeometryMath.AngleToRadian(startAngle), 10)
            Dim l2Angle As Double = MxMath.GeometryMath.GetLineAngle(arc.GetEndPoint, arc.Center)
            Dim endAngle As Double = MxMath.GeometryMath.AddAngle(l2Angle, -135)
            Dim endExtendPt As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(arc.GetEndPoint, MxMath.GeometryMath.AngleToRadian(endAngle), 10)
            arc.Radius = arc.Radius + 10
            arc.Lineweight = MxDrawXLib.MCAD_LWEIGHT.MxDrawLineWeight_050
            listEntity.Add(arc)

            Dim startRadian As Double = MxMath.GeometryMath.GetLineRadian(startPt, startExtendPt)
            Dim endRadian As Double = MxMath.GeometryMath.GetLineRadian(startPt, endPt)
            ' Radius-10 arcs centred on the two end points sweep from the extension direction to
            ' the direction of the other end point.
            Dim startArc As MxDrawXLib.MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(startRadian, endRadian, startPt, 10)
            Dim startRadian1 As Double = MxMath.GeometryMath.GetLineRadian(endPt, startPt)
            Dim endRadian1 As Double = MxMath.GeometryMath.GetLineRadian(endPt, endExtendPt)
            Dim endArc As MxDrawXLib.MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(startRadian1, endRadian1, endPt, 10)
            startArc.Lineweight = MxDrawXLib.MCAD_LWEIGHT.MxDrawLineWeight_050
            endArc.Lineweight = MxDrawXLib.MCAD_LWEIGHT.MxDrawLineWeight_050
            listEntity.Add(startArc)
            listEntity.Add(endArc)

            Dim lineAngle As Double = MxMath.GeometryMath.GetLineAngle(startExtendPt, startPt)
            Dim pAngle As Double = MxMath.GeometryMath.AddAngle(lineAngle, 90)
            ' 20-unit lines start at points set at right angles off each extension direction,
            ' turned opposite ways at the two ends, and run to the extension points.
            Dim p1 As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(startExtendPt, MxMath.GeometryMath.AngleToRadian(pAngle), 20)

            Dim lineAngle1 As Double = MxMath.GeometryMath.GetLineAngle(endExtendPt, endPt)
            Dim pAngle1 As Double = MxMath.GeometryMath.AddAngle(lineAngle1, -90)
            Dim p2 As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(endExtendPt, MxMath.GeometryMath.AngleToRadian(pAngle1), 20)

            Dim pl1 As MxDrawXLib.MxDrawLine = MxGraphic.GraphicConstruct.ConstructLine(p1, startExtendPt)
            Dim pl2 As MxDrawXLib.MxDrawLine = MxGraphic.GraphicConstruct.ConstructLine(p2, endExtendPt)
            pl1.Lineweight = MxDrawXLib.MCAD_LWEIGHT.MxDrawLineWeight_050
            pl2.Lineweight = MxDrawXLib.MCAD_LWEIGHT.MxDrawLineWeight_050
            listEntity.Add(pl1)
            listEntity.Add(pl2)
            Dim listEntity1(listEntity.Count - 1) As MxDrawXLib.MxDrawEntity
            For i = 0 To listEntity.Count - 1
                listEntity1(i) = listEntity(i)
            Next
            Dim columnBlockReference As MxDrawXLib.MxDrawBlockReference = MxGraphic.GraphicConstruct.ConstructBlockReference(pCadObj, listEntity1, arc.Center, "", True, True)
            columnBlockReference.colorIndex = MxDrawXLib.MCAD_COLOR.MCAD_COLOR_RED
            pCadObj.SetEntityDrawOrder(columnBlockReference.ObjectID, 10007)
            gj.gjHandle = columnBlockReference.handle
        End If
    End Sub
    '绘制纵筋 说明：先画个圆 和圆对应的填充 闪必须等填充建立成功后，改变填充的颜色
    Public Sub DrawZj(ByVal centerPt As MxDrawXLib.MxDrawPoint, ByVal zj As Rebar.LongitudinalRebar, ByVal pColumnRebar As RenraRio.DB.ColumnRebar, ByRef listZjData As List(Of ZjData))
        Dim listEntity As List(Of MxDrawXLib.MxDrawEntity) = New List(Of MxDrawXLib.MxDrawEntity)
        ' Draws one bar as a radius-10 red circle with a red hatch and an optional label, merges
        ' them into a block through GroupBlock, and writes the centre and handle back to zj. It
        ' then appends a ZjData so that stirrups can find the bar by id. It uses the cadObj field,
        ' not a parameter.
        Dim circleId As Long = cadObj.DrawCircle(centerPt.x, centerPt.y, 10)
        Dim circle As MxDrawXLib.MxDrawCircle = cadObj.ObjectIdToObject(circleId)
        circle.colorIndex = MxDrawXLib.MCAD_COLOR.MCAD_COLOR_RED
        cadObj.SetEntityDrawOrder(circle.ObjectID, 10003)
        listEntity.Add(circle)
        ' The circle is turned into a polyline only to supply points and bulges for the hatch
        ' loop, in the same way as the section hatch in Draw.
        Dim zjPolyline As MxDrawXLib.MxDrawPolyline = MxMath.PolylineUtil.NewPolyline(circle)
        Dim pres As MxDrawXLib.MxDrawResbuf = New MxDrawXLib.MxDrawResbufClass
        For i = 0 To zjPolyline.NumVerts - 1
            pres.AddPoint(zjPolyline.GetPointAt(i))
            pres.AddDouble(zjPolyline.GetBulgeAt(i))
        Next
        Dim hatch As New MxDrawXLib.MxDrawHatchClass
        hatch.AppendLoop(2, pres)
        Dim hatchId As Long = cadObj.DrawEntity(hatch)
        Dim mxhatch As MxDrawXLib.MxDrawHatch = cadObj.ObjectIdToObject(hatchId)
        mxhatch.colorIndex = MxDrawXLib.MCAD_COLOR.MCAD_COLOR_RED
        MxGraphic.GraphicEdit.SetHatchTransparency(mxhatch, 150)
        cadObj.SetEntityDrawOrder(mxhatch.ObjectID, 10002)
        listEntity.Add(mxhatch)
        '写文字
        If Regex.IsMatch(zj.info, "C\d+") Then
            Dim mc As Match = Regex.Match(zj.info, "C\d+")
            ' Text of height 10 is built at the bar centre and then moved so that its own centre,
            ' not its insertion point, lands on the bar centre.
            Dim mtext As MxDrawXLib.MxDrawText = MxGraphic.GraphicConstruct.ConstructText(mc.Value, centerPt, 0, 10)
            Dim textcenterPt As MxDrawXLib.MxDrawPoint = MxGraphic.GraphicParameter.GetTextCenterPt(mtext) '文字的中心点
            mtext.Move(textcenterPt, centerPt)
            Dim textId As Long = cadObj.DrawEntity(mtext)
            Dim dbText As MxDrawXLib.MxDrawText = cadObj.ObjectIdToObject(textId)
            dbText.colorIndex = MxDrawXLib.MCAD_COLOR.MCAD_COLOR_WHITE
            dbText.Lineweight = MxDrawXLib.MCAD_LWEIGHT.MxDrawLineWeight_050
            cadObj.SetEntityDrawOrder(dbText.ObjectID, 10004)
            listEntity.Add(dbText)
        End If
        ' GroupBlock erases the circle, hatch and text once they are in the block, so only the
        ' block reference remains and its draw order replaces theirs.
        Dim columnBlockReference As MxDrawXLib.MxDrawBlockReference = GroupBlock(cadObj, listEntity, centerPt)
        cadObj.SetEntityDrawOrder(columnBlockReference.ObjectID, 10004)
        zj.centerPtDx = centerPt.x
        zj.centerPtDy = centerPt.y
        zj.zjHandle = columnBlockReference.handle

        Dim newZjData As ZjData = New ZjData
        newZjData.zj = zj
        newZjData.zjPoint = centerPt
        ' listZjData is the list that the stirrup loop in DrawRebar or DrawCircleRebar searches by
        ' zj.id.
        listZjData.Add(newZjData)
    End Sub
    ''' <summary>
    ''' 实体组成块
    ''' </summary>
    Public Shared Function GroupBlock(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, _
                                       ByVal listEntity As List(Of MxDrawXLib.MxDrawEntity), _
                                       ByVal centerPt As MxDrawXLib.MxDrawPoint) As MxDrawXLib.MxDrawBlockReference
        ' The entities must already be in the drawing, because each one is erased after
        ' ConstructBlockReference has built the block from them, and the reference is the only
        ' copy left. An empty list gives a zero-length array.
        Dim listEntity1(listEntity.Count - 1) As MxDrawXLib.MxDrawEntity
        For i = 0 To listEntity.Count - 1
            listEntity1(i) = listEntity(i)
        Next
        Dim columnBlockReference As MxDrawXLib.MxDrawBlockReference = MxGraphic.GraphicConstruct.ConstructBlockReference(cadObj, listEntity1, centerPt, "", True, False)
        For Each entity As MxDrawXLib.MxDrawEntity In listEntity
            entity.Erase()
        Next
        Return columnBlockReference
    End Function
    '绘制纵筋 说明：先画个圆 和圆对应的填充 闪必须等填充建立成功后，改变填充的颜色
    Public Shared Sub DrawZj(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal centerPt As MxDrawXLib.MxDrawPoint, _
                              ByVal pColumnRebar As RenraRio.DB.ColumnRebar, _
                              ByRef newLongitudinalRebar As Rebar.LongitudinalRebar)
        ' Shared form for a single bar. It takes the control as a parameter, colours the bar green
        ' when isjj is 4 and red otherwise, writes the whole info text instead of a C-number
        ' match, and adds no ZjData.
        Dim listEntity As List(Of MxDrawXLib.MxDrawEntity) = New List(Of MxDrawXLib.MxDrawEntity)
        Dim circleId As Long = cadObj.DrawCircle(centerPt.x, centerPt.y, 10)
        Dim circle As MxDrawXLib.MxDrawCircle = cadObj.ObjectIdToObject(circleId)
        If newLongitudinalRebar.isjj = 4 Then
            circle.colorIndex = MxDrawXLib.MCAD_COLOR.MCAD_COLOR_GREEN
        Else
            circle.colorIndex = MxDrawXLib.MCAD_COLOR.MCAD_COLOR_RED
        End If
        cadObj.SetEntityDrawOrder(circle.ObjectID, 10003)
        listEntity.Add(circle)
        Dim zjPolyline As MxDrawXLib.MxDrawPolyline = MxMath.PolylineUtil.NewPolyline(circle)
        Dim pres As MxDrawXLib.MxDrawResbuf = New MxDrawXLib.MxDrawResbufClass
        For i = 0 To zjPolyline.NumVerts - 1
            pres.AddPoint(zjPolyline.GetPointAt(i))
            pres.AddDouble(zjPolyline.GetBulgeAt(i))
        Next
        Dim hatch As New MxDrawXLib.MxDrawHatchClass
        hatch.AppendLoop(2, pres)
        Dim hatchId As Long = cadObj.DrawEntity(hatch)
        Dim mxhatch As MxDrawXLib.MxDrawHatch = cadObj.ObjectIdToObject(hatchId)
        If newLongitudinalRebar.isjj = 4 Then
            mxhatch.colorIndex = MxDrawXLib.MCAD_COLOR.MCAD_COLOR_GREEN
        Else
            mxhatch.colorIndex = MxDrawXLib.MCAD_COLOR.MCAD_COLOR_RED
        End If
        MxGraphic.GraphicEdit.SetHatchTransparency(mxhatch, 150)
        cadObj.SetEntityDrawOrder(mxhatch.ObjectID, 10002)
        listEntity.Add(mxhatch)
        '写文字
        If newLongitudinalRebar.info <> "" Then
            Dim mtext As MxDrawXLib.MxDrawText = MxGraphic.GraphicConstruct.ConstructText(newLongitudinalRebar.info, centerPt, 0, 10)
            Dim textcenterPt As MxDrawXLib.MxDrawPoint = MxGraphic.GraphicParameter.GetTextCenterPt(mtext) '文字的中心点
            mtext.Move(textcenterPt, centerPt)
            Dim textId As Long = cadObj.DrawEntity(mtext)
            Dim dbText As MxDrawXLib.MxDrawText = cadObj.ObjectIdToObject(textId)
            dbText.colorIndex = MxDrawXLib.MCAD_COLOR.MCAD_COLOR_WHITE
            dbText.Lineweight = MxDrawXLib.MCAD_LWEIGHT.MxDrawLineWeight_050
            cadObj.SetEntityDrawOrder(dbText.ObjectID, 10004)
            listEntity.Add(dbText)
        End If
        Dim columnBlockReference As MxDrawXLib.MxDrawBlockReference = GroupBlock(cadObj, listEntity, centerPt)
        cadObj.SetEntityDrawOrder(columnBlockReference.ObjectID, 10004)
        ' The centre and block handle are written to the ByRef bar, so the caller's object carries
        ' the new handle.
        newLongitudinalRebar.centerPtDx = centerPt.x
        newLongitudinalRebar.centerPtDy = centerPt.y
        newLongitudinalRebar.zjHandle = columnBlockReference.handle
    End Sub
    Public Function GetListBhcLine(ByVal bhcPolyline As MxDrawXLib.MxDrawPolyline) As List(Of MxDrawXLib.MxDrawLine)
        ' Turns the boundary into ordered straight lines and adds interior split lines. Vertices
        ' that are colinear within tolerance 1 are merged first, so each straight side is a single
        ' line.
        Dim mergePolyline As MxDrawXLib.MxDrawPolyline = MxMath.PolylineUtil.MergeColinearPoint(bhcPolyline, 1)
        Dim listCxLine As List(Of BelneVia.Geometry.CxLine) = BelneVia.Geometry.CxGeometryUtil.PolylineToCxLines(mergePolyline)

        Dim bhcMinPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        Dim bhcMaXPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        bhcPolyline.GetBoundingBox(bhcMinPt, bhcMaXPt)
        Dim hPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        Dim vPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        ' Both reference lines start at the bounding-box minimum corner and go 100000 units in +x
        ' and +y. They are stored in the Shared fields that Sort2 reads.
        hPt.x = bhcMinPt.x + 100000
        hPt.y = bhcMinPt.y
        vPt.x = bhcMinPt.x
        vPt.y = bhcMinPt.y + 100000
        baseLine1 = MxGraphic.GraphicConstruct.ConstructLine(bhcMinPt, hPt)
        baseLine2 = MxGraphic.GraphicConstruct.ConstructLine(bhcMinPt, vPt)

        ' certainCxline swaps each CxLine's ends so that StartPt is the left end, or the lower end
        ' when vertical, before the entities are collected.
        certainCxline(listCxLine)
        Dim listLine As List(Of MxDrawXLib.MxDrawLine) = New List(Of MxDrawXLib.MxDrawLine)
        For Each cxLine As BelneVia.Geometry.CxLine In listCxLine
            listLine.Add(cxLine.mEntity)
        Next
        ' errorNum walks the list while new lines are appended, so the new lines are extended too.
        ' A pass starts only while the list holds at most three times its starting size, so 6
        ' sides stop once there are more than 18 lines.
        Dim num As Integer = listLine.Count * 3
        Dim errorNum As Integer = 0
        While errorNum <= listLine.Count - 1
            If listLine.Count > num Then
                Exit While
            End If
            ' Forward extension: a segment from the line's end point to the point GetExtendPoint
            ' gives 5000 units away. It is skipped when isHaveSameLineAndInter finds an existing
            ' line already covering it from that end.
            Dim extendStartPt As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(listLine(errorNum).StartPoint, listLine(errorNum).EndPoint, 5000)
            Dim extendStartLine As MxDrawXLib.MxDrawLine = New MxDrawXLib.MxDrawLineClass
            extendStartLine.StartPoint = listLine(errorNum).EndPoint
            extendStartLine.EndPoint = extendStartPt
            If isHaveSameLineAndInter(extendStartLine, listLine, False) = False Then
                Dim distanceStart As Double = Double.MaxValue
                Dim startInterPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
                Dim startIntInterLine As MxDrawXLib.MxDrawLine = New MxDrawXLib.MxDrawLineClass
                For Each itemline As MxDrawXLib.MxDrawLine In listLine
                    ' Lines are matched by hash code to skip the line being extended.
                    If itemline.GetHashCode = listLine(errorNum).GetHashCode Then
                        Continue For
                    End If
                    If MxMath.GeometryMath.IsTwoLineIntersect(itemline.StartPoint, itemline.EndPoint, extendStartLine.StartPoint, extendStartLine.EndPoint, False, False, 1) = True Then
                        Dim inerPt As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetTwoLineIntersectPoint(itemline.StartPoint, itemline.EndPoint, extendStartLine.StartPoint, extendStartLine.EndPoint)
                        If Not inerPt Is Nothing Then '延长线交点到当前的线的起点的距离 取最小的
                            Dim distanceStart1 As Double = MxMath.GeometryMath.CalcDistance(extendStartLine.StartPoint, inerPt, False)
                            ' Crossings within 1 unit of the extension's start, which is the
                            ' line's own corner, are ignored, and the nearest remaining crossing
                            ' wins.
                            If distanceStart1 > 1 Then
                                If distanceStart1 < distanceStart Then
                                    distanceStart = distanceStart1
                                    startInterPt = inerPt
                                    startIntInterLine = itemline
                                End If
                            End If
                        End If
                    End If
                Next
                If distanceStart = Double.MaxValue Then

                Else
                    ' The split is kept only when the midpoint between the corner and the crossing
                    ' lies inside the boundary, so extensions that run outside are dropped. The
                    ' extension is cut at the crossing and added. The crossed line is cut there
                    ' too: its far part is added if longer than 10, and its near part is removed
                    ' if shorter than 10.
                    Dim centerStartPt As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetCenterPoint(startInterPt, listLine(errorNum).EndPoint)
                    If MxMath.PolylineUtil.IsPointInPolygon(centerStartPt, bhcPolyline) = True Then
                        extendStartLine.EndPoint = startInterPt
                        Dim newStartLine As MxDrawXLib.MxDrawLine = New MxDrawXLib.MxDrawLineClass
                        newStartLine.StartPoint = startInterPt
                        newStartLine.EndPoint = startIntInterLine.EndPoint
                        startIntInterLine.EndPoint = startInterPt
                        listLine.Add(extendStartLine)
                        Dim newStartLineLength As Double = MxMath.GeometryMath.CalcDistance(newStartLine.StartPoint, newStartLine.EndPoint, False)
                        If newStartLineLength > 10 Then
                            listLine.Add(newStartLine)
                        End If
                        Dim startIntInterLineLength As Double = MxMath.GeometryMath.CalcDistance(startIntInterLine.StartPoint, startIntInterLine.EndPoint, False)
                        If startIntInterLineLength < 10 Then
                            ' When the removed line sits before errorNum, errorNum is stepped back
                            ' so the increment at the end of the pass does not skip a line.
                            If listLine.IndexOf(startIntInterLine) < errorNum Then
                                errorNum = errorNum - 1
                            End If
                            listLine.Remove(startIntInterLine)
                        End If
                    End If
                End If
            End If

            ' Backward extension mirrors the forward one, starting from the line's start point and
            ' using the extension's end as the corner.
            Dim extendEndPt As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(listLine(errorNum).EndPoint, listLine(errorNum).StartPoint, 5000)
            Dim extendEndLine As MxDrawXLib.MxDrawLine = New MxDrawXLib.MxDrawLineClass
            extendEndLine.StartPoint = extendEndPt
            extendEndLine.EndPoint = listLine(errorNum).StartPoint
            If isHaveSameLineAndInter(extendEndLine, listLine, True) = False Then
                Dim distanceEnd As Double = Double.MaxValue
                Dim endInterPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
                Dim endIntInterLine As MxDrawXLib.MxDrawLine = New MxDrawXLib.MxDrawLineClass
                For Each itemline1 As MxDrawXLib.MxDrawLine In listLine
                    If itemline1.GetHashCode = listLine(errorNum).GetHashCode Then
                        Continue For
                    End If
                    If MxMath.GeometryMath.IsTwoLineIntersect(itemline1.StartPoint, itemline1.EndPoint, extendEndLine.StartPoint, extendEndLine.EndPoint, False, False, 1) = True Then
                        Dim inerPt As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetTwoLineIntersectPoint(itemline1.StartPoint, itemline1.EndPoint, extendEndLine.StartPoint, extendEndLine.EndPoint)
                        If Not inerPt Is Nothing Then '延长线交点到当前的线的起点的距离 取最小的
                            Dim distanceEnd1 As Double = MxMath.GeometryMath.CalcDistance(extendEndLine.EndPoint, inerPt, False)
                            If distanceEnd1 > 1 Then
                                If distanceEnd1 < distanceEnd Then
                                    distanceEnd = distanceEnd1
                                    endInterPt = inerPt
                                    endIntInterLine = itemline1
                                End If
                            End If
                        End If
                    End If
                Next
                If distanceEnd = Double.MaxValue Then

                Else
                    Dim centerEndPt As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetCenterPoint(endInterPt, listLine(errorNum).StartPoint)
                    If MxMath.PolylineUtil.IsPointInPolygon(centerEndPt, bhcPolyline) = True Then
                        extendEndLine.StartPoint = endInterPt
                        Dim newEndLine As MxDrawXLib.MxDrawLine = New MxDrawXLib.MxDrawLineClass
                        newEndLine.StartPoint = endInterPt
                        newEndLine.EndPoint = endIntInterLine.EndPoint
                        endIntInterLine.EndPoint = endInterPt
                        listLine.Add(extendEndLine)
                        Dim newEndLineLength As Double = MxMath.GeometryMath.CalcDistance(newEndLine.StartPoint, newEndLine.EndPoint, False)
                        If newEndLineLength > 10 Then
                            listLine.Add(newEndLine)
                        End If
                        Dim endIntInterLineLength As Double = MxMath.GeometryMath.CalcDistance(endIntInterLine.StartPoint, endIntInterLine.EndPoint, False)
                        If endIntInterLineLength < 10 Then
                            listLine.Remove(endIntInterLine)
                        End If
                    End If
                End If
            End If
            errorNum = errorNum + 1
        End While
        ' SortListBhcLine rebuilds the same list object in the final order that callers index by.
        SortListBhcLine(listLine)
        Return listLine
    End Function
    ''' <summary>
    ''' 钢筋边框排序方法
    ''' </summary>
    Public Sub SortListBhcLine(ByRef listLine As List(Of MxDrawXLib.MxDrawLine))
        ' Each line joins the first group whose first line it is colinear with, within tolerance
        ' 5, or else starts a new group. The input list is emptied in the process.
        Dim listLine1 As List(Of List(Of MxDrawXLib.MxDrawLine)) = New List(Of List(Of MxDrawXLib.MxDrawLine))
        '先把点位相同的分成相同的集合
        While listLine.Count <> 0
            Dim isSame As Boolean = False
            For Each listLine2 As List(Of MxDrawXLib.MxDrawLine) In listLine1
                If MxMath.GeometryMath.IsTwoLineColinear(listLine2(0).StartPoint, listLine2(0).EndPoint, listLine(0).StartPoint, listLine(0).EndPoint, 5) = True Then
                    listLine2.Add(listLine(0))
                    isSame = True
                    Exit For
                End If
            Next
            If isSame = False Then
                Dim listNewLine As List(Of MxDrawXLib.MxDrawLine) = New List(Of MxDrawXLib.MxDrawLine)
                listNewLine.Add(listLine(0))
                listLine1.Add(listNewLine)
            End If
            listLine.Remove(listLine(0))
        End While
        '集合排序
        Dim mSort2 As Sort2 = New Sort2
        ' Groups are ordered by Sort2, which reads the baseLine1 and baseLine2 left by the latest
        ' GetListBhcLine call.
        listLine1.Sort(mSort2) '多个集合进行排序
        Dim mSort3 As Sort3 = New Sort3
        Dim mSort4 As Sort4 = New Sort4

        For Each listLine2 As List(Of MxDrawXLib.MxDrawLine) In listLine1
            ' Inside a group, lines whose angle rounds to 90 degrees are ordered by start y and
            ' all others by start x, so a group measured at 270 degrees is sorted by x.
            Dim jd As Integer = CInt(MxMath.GeometryMath.RadianToAngle(MxMath.GeometryMath.GetLineRadian(listLine2(0).StartPoint, listLine2(0).EndPoint)))
            If jd = 90 Then
                listLine2.Sort(mSort4)
            Else
                listLine2.Sort(mSort3)
            End If
        Next
        '把有排序好的集合塞进去
        listLine.Clear()
        For Each listLine2 As List(Of MxDrawXLib.MxDrawLine) In listLine1
            listLine.AddRange(listLine2)
        Next
    End Sub
    Public Sub test1(ByVal allLine As List(Of MxDrawXLib.MxDrawLine))
        Dim num As Integer = 0
        For Each item As MxDrawXLib.MxDrawLine In allLine
            Dim pt As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetCenterPoint(item.StartPoint, item.EndPoint)
            ' Writes each line's list index at its midpoint at text height 100 through the cadObj
            ' field, which shows the order GetListBhcLine produced.
            Dim text As MxDrawXLib.MxDrawText = MxGraphic.GraphicConstruct.ConstructText(CStr(num), pt, 0, 100)
            cadObj.DrawEntity(text)
            num = num + 1
        Next
    End Sub
    Public Function isHaveSameLineAndInter(ByVal pl As MxDrawXLib.MxDrawLine, ByVal listLine As List(Of MxDrawXLib.MxDrawLine), Optional ByVal isEnd As Boolean = False) As Boolean
        '重复的线
        For Each item As MxDrawXLib.MxDrawLine In listLine
            ' Returns True when IsSegmentCoverSegment reports coverage between pl and a line that
            ' shares pl's start point (isEnd False) or end point (isEnd True) within 1 unit.
            ' GetListBhcLine passes the point where the extension leaves the original line.
            If MxMath.GeometryMath.IsSegmentCoverSegment(pl.StartPoint, pl.EndPoint, item.StartPoint, item.EndPoint, False) Then
                If isEnd = False Then
                    If MxMath.GeometryMath.IsSamePoint(pl.StartPoint, item.StartPoint, 1) = True OrElse MxMath.GeometryMath.IsSamePoint(pl.StartPoint, item.EndPoint, 1) = True Then
                        Return True
                    End If
                Else
                    If MxMath.GeometryMath.IsSamePoint(pl.EndPoint, item.StartPoint, 1) = True OrElse MxMath.GeometryMath.IsSamePoint(pl.EndPoint, item.EndPoint, 1) = True Then
                        Return True
                    End If
                End If
            End If
        Next

        ' False means no line in the list met both conditions.
        Return False
    End Function
    Public Function GetListDim(ByVal pPolyline As MxDrawXLib.MxDrawPolyline) As List(Of MxDrawXLib.MxDrawDimAligned)
        Dim listMxDim As List(Of MxDrawXLib.MxDrawDimAligned) = New List(Of MxDrawXLib.MxDrawDimAligned)
        '获取包围盒的最大值
        Dim minPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        Dim maxPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        pPolyline.GetBoundingBox(minPt, maxPt)
        ' Builds the dimensions for the edge and returns them already drawn. A circle gets a
        ' single dimension across the top of its bounding box, from the left edge to the right
        ' edge.
        If MxMath.PolylineUtil.IsCircle(pPolyline) = True Then
            '上面的
            Dim listtoppt As List(Of MxDrawXLib.MxDrawPoint) = New List(Of MxDrawXLib.MxDrawPoint)
            Dim circleTopPt1 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
            Dim circleTopPt2 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
            circleTopPt1.x = minPt.x
            circleTopPt1.y = maxPt.y
            circleTopPt2.x = maxPt.x
            circleTopPt2.y = maxPt.y
            listtoppt.Add(circleTopPt1)
            listtoppt.Add(circleTopPt2)
            DrawBz(listtoppt, True, listMxDim)
            Return listMxDim
        End If
        Dim LeftPt1 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        Dim LeftPt2 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        Dim TopPt1 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        Dim TopPt2 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        ' Projection targets: a horizontal line along the top edge (LeftPt1 to LeftPt2) and a
        ' vertical line along the right edge (TopPt1 to TopPt2), each reaching 10 units past the
        ' box.
        LeftPt1.x = minPt.x - 10
        LeftPt1.y = maxPt.y
        LeftPt2.x = maxPt.x + 10
        LeftPt2.y = maxPt.y

        TopPt1.x = maxPt.x
        TopPt1.y = minPt.y - 10
        TopPt2.x = maxPt.x
        TopPt2.y = maxPt.y + 10

        '获取两个辅助线与线的交点
        Dim listEntity As List(Of MxDrawXLib.MxDrawEntity) = New List(Of MxDrawXLib.MxDrawEntity)
        listEntity.Add(pPolyline)
        Dim listLine As List(Of MxDrawXLib.MxDrawLine) = New List(Of MxDrawXLib.MxDrawLine)
        Dim listArc As List(Of MxDrawXLib.MxDrawArc) = New List(Of MxDrawXLib.MxDrawArc)
        Dim listCircle As List(Of MxDrawXLib.MxDrawCircle) = New List(Of MxDrawXLib.MxDrawCircle)
        ' GetCxLineAndCxArc receives the cadObj field, so the control must already be set.
        BelneVia.MxDbOperation.GetCxLineAndCxArc(cadObj, listEntity, listLine, listArc, listCircle)
        '上边
        Dim listLeftPoint As List(Of MxDrawXLib.MxDrawPoint) = New List(Of MxDrawXLib.MxDrawPoint)
        Dim listTopPoint As List(Of MxDrawXLib.MxDrawPoint) = New List(Of MxDrawXLib.MxDrawPoint)
        ' Every line and arc end point is projected onto both targets, so each distinct vertex x
        ' becomes a stop on the top chain and each distinct y a stop on the right chain.
        For Each line As MxDrawXLib.MxDrawLine In listLine

            Dim pedalpt As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetPedalPoint(line.StartPoint.x, line.StartPoint.y, LeftPt1.x, LeftPt1.y, LeftPt2.x, LeftPt2.y)
            listLeftPoint.Add(pedalpt)

            Dim pedalpt1 As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetPedalPoint(line.EndPoint.x, line.EndPoint.y, LeftPt1.x, LeftPt1.y, LeftPt2.x, LeftPt2.y)
            listLeftPoint.Add(pedalpt1)

            '右边

            Dim pedalpt2 As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetPedalPoint(line.StartPoint.x, line.StartPoint.y, TopPt1.x, TopPt1.y, TopPt2.x, TopPt2.y)
            listTopPoint.Add(pedalpt2)

            Dim pedalpt3 As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetPedalPoint(line.EndPoint.x, line.EndPoint.y, TopPt1.x, TopPt1.y, TopPt2.x, TopPt2.y)
            listTopPoint.Add(pedalpt3)
        Next
        For Each arc As MxDrawXLib.MxDrawArc In listArc

            Dim pedalpt As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetPedalPoint(arc.GetStartPoint.x, arc.GetStartPoint.y, LeftPt1.x, LeftPt1.y, LeftPt2.x, LeftPt2.y)
            listLeftPoint.Add(pedalpt)

            Dim pedalpt1 As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetPedalPoint(arc.GetEndPoint.x, arc.GetEndPoint.y, LeftPt1.x, LeftPt1.y, LeftPt2.x, LeftPt2.y)
            listLeftPoint.Add(pedalpt1)

            '右边

            Dim pedalpt2 As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetPedalPoint(arc.GetStartPoint.x, arc.GetStartPoint.y, TopPt1.x, TopPt1.y, TopPt2.x, TopPt2.y)
            listTopPoint.Add(pedalpt2)

            Dim pedalpt3 As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetPedalPoint(arc.GetEndPoint.x, arc.GetEndPoint.y, TopPt1.x, TopPt1.y, TopPt2.x, TopPt2.y)
            listTopPoint.Add(pedalpt3)
        Next

        Dim sortpt1 As SortPt1 = New SortPt1
        Dim sortpt2 As SortPt2 = New SortPt2
        ' Points within 1 unit of each other are merged before sorting. The top points then run
        ' from largest to smallest x, and the right points from largest to smallest y.
        ExSamePt(listLeftPoint)
        ExSamePt(listTopPoint)

        listLeftPoint.Sort(sortpt1) '排序后方便标注
        listTopPoint.Sort(sortpt2)
        '画上面
        DrawBz(listLeftPoint, True, listMxDim)
        '画右边
        DrawBz(listTopPoint, False, listMxDim)
        Return listMxDim
    End Function
    Private Sub DrawBz(ByVal listPt As List(Of MxDrawXLib.MxDrawPoint), ByVal isTop As Boolean, ByRef listAligned As List(Of MxDrawXLib.MxDrawDimAligned))
        Dim startPt As MxDrawXLib.MxDrawPoint = Nothing
        ' listPt is consumed from the front. Each point after the first is dimensioned against the
        ' one before it, so n points give n - 1 dimensions, and the list is empty afterwards.
        While listPt.Count <> 0
            If startPt Is Nothing = False Then
                Dim centerPt As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetCenterPoint(startPt, listPt(0))
                Dim sid As Long = 0
                If isTop = True Then
                    ' For the top chain the text line sits 100 units above the midpoint of the
                    ' pair; otherwise it sits 100 units to the right.
                    sid = cadObj.DrawDimAligned(startPt.x, startPt.y, listPt(0).x, listPt(0).y, centerPt.x, centerPt.y + 100)
                Else
                    sid = cadObj.DrawDimAligned(startPt.x, startPt.y, listPt(0).x, listPt(0).y, centerPt.x + 100, centerPt.y)
                End If

                Dim mxdim As MxDrawXLib.MxDrawDimAligned = cadObj.ObjectIdToObject(sid)
                listAligned.Add(mxdim)

            End If
            startPt = listPt(0)
            listPt.Remove(listPt(0))
        End While

    End Sub
    Public Sub ExSamePt(ByRef listPt As List(Of MxDrawXLib.MxDrawPoint))
        Dim num As Integer = 0
        ' Removes a point whenever another point is within 1 unit of it, so only the last point of
        ' each near cluster survives. For A, B (near A) and C, it removes A and keeps B and C.
        While num <= listPt.Count - 1
            Dim isSame As Boolean = False
            For Each item As MxDrawXLib.MxDrawPoint In listPt
                If item.GetHashCode = listPt(num).GetHashCode Then
                    Continue For
                End If
                If MxMath.GeometryMath.IsSamePoint(item, listPt(num), 1) Then
                    isSame = True
                    Exit For
                End If
            Next
            If isSame = True Then
                ' The index advances only when nothing was removed, because removal shifts the
                ' next point into the same slot.
                listPt.Remove(listPt(num))
            Else
                num = num + 1
            End If
        End While
    End Sub
    ''' <summary>
    ''' Normalises the line directions and then orders the lines with the Sort comparer, which
    ''' decides by the side of one line on which the other's start point lies.
    ''' </summary>
    Public Sub SortLine(ByRef col As List(Of BelneVia.Geometry.CxLine))
        '确定起始点
        certainCxline(col)
        Dim mySort As Sort = New Sort
        col.Sort(mySort)
    End Sub
    Public Sub certainCxline(ByRef col As List(Of BelneVia.Geometry.CxLine))
        '确定起始点
        For Each cxline As BelneVia.Geometry.CxLine In col
            ' Ends are swapped so that StartPt is the left end. When the x values differ by less
            ' than 1, the line counts as vertical and StartPt becomes the lower end. So
            ' (100,0)-(0,0) becomes (0,0)-(100,0), and (0,50)-(0,0) becomes (0,0)-(0,50).
            If cxline.StartPt.x - cxline.EndPt.x > 1 Then
                Dim temppt As MxDrawXLib.MxDrawPoint = cxline.StartPt
                cxline.StartPt = cxline.EndPt
                cxline.EndPt = temppt
            ElseIf Math.Abs(cxline.StartPt.x - cxline.EndPt.x) < 1 Then
                If cxline.StartPt.y - cxline.EndPt.y > 1 Then
                    Dim temppt As MxDrawXLib.MxDrawPoint = cxline.StartPt
                    cxline.StartPt = cxline.EndPt
                    cxline.EndPt = temppt
                End If
            End If
        Next
    End Sub
    Public Sub test(ByVal pt As MxDrawXLib.MxDrawPoint)
        ' Draws a CxBox of size 10 around pt as a polyline through the cadObj field.
        Dim box As BelneVia.Box.CxBox = New BelneVia.Box.CxBox(pt, 10)
        Dim p As MxDrawXLib.MxDrawPolyline = box.ToPolyline
        cadObj.DrawEntity(p)
    End Sub
    '相同柱校验的相同数据存储类
    Public Class SameData
        Public pFloorId As Integer
        Public aimXSymble As RenraRio.XDbSymble.XSymble
        Public pXInstanceColumnRebar As RenraRio.XDbInstance.XInstanceColumnRebar
    End Class
    Public Class ZjData
        ''' <summary>
        ''' Pairs a bar with its point. Stirrup drawing finds bars by zj.id here, and
        ''' RotateRebarManage moves zjPoint before re-indexing zj.
        ''' </summary>
        Public zj As Rebar.LongitudinalRebar
        Public zjPoint As MxDrawXLib.MxDrawPoint
    End Class
    Public Class Sort2
        Implements IComparer(Of List(Of MxDrawXLib.MxDrawLine))
        ''' <summary>
        ''' Orders groups of colinear lines by the angle of each group's first line in whole
        ''' degrees, with 360 counted as 0, smallest angle first. Parallel groups are ordered by
        ''' offset instead.
        ''' </summary>
        Public Function Compare(ByVal x As System.Collections.Generic.List(Of MxDrawXLib.MxDrawLine), ByVal y As System.Collections.Generic.List(Of MxDrawXLib.MxDrawLine)) As Integer Implements System.Collections.Generic.IComparer(Of System.Collections.Generic.List(Of MxDrawXLib.MxDrawLine)).Compare
            If x.Equals(y) Then
                Return 0
            End If
            ' Angles are rounded to whole degrees, so two groups only a fraction of a degree apart
            ' count as parallel.
            Dim pl1jd As Integer = CInt(MxMath.GeometryMath.RadianToAngle(MxMath.GeometryMath.GetLineRadian(x(0).StartPoint, x(0).EndPoint)))
            Dim pl2jd As Integer = CInt(MxMath.GeometryMath.RadianToAngle(MxMath.GeometryMath.GetLineRadian(y(0).StartPoint, y(0).EndPoint)))
            If pl1jd = 360 Then
                pl1jd = 0
            End If
            If pl2jd = 360 Then
                pl2jd = 0
            End If
            If Math.Abs(pl1jd - pl2jd) < 1 Then '平行
                If Math.Abs(pl1jd - 90) < 1 OrElse Math.Abs(pl1jd - 270) < 1 Then
                    ' For vertical groups (90 or 270), P1 and P2 lie on baseLine1, and A is where
                    ' the line through them meets baseLine2. The group whose crossing is nearer A
                    ' sorts first, and any missing intersection makes the two groups compare
                    ' equal.
                    Dim pt1 = MxMath.GeometryMath.GetTwoLineIntersectPoint(baseLine1.StartPoint, baseLine1.EndPoint, x(0).StartPoint, x(0).EndPoint) '求出基准线和线1的交点P1
                    Dim pt2 = MxMath.GeometryMath.GetTwoLineIntersectPoint(baseLine1.StartPoint, baseLine1.EndPoint, y(0).StartPoint, y(0).EndPoint) '求出基准线和线2的交点P2
                    If Not pt1 Is Nothing Then
                        If Not pt2 Is Nothing Then
                            Dim ptA As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetTwoLineIntersectPoint(pt1, pt2, baseLine2.StartPoint, baseLine2.EndPoint)  '求出另一基准线与P1和P2连线的交点A
                            If Not ptA Is Nothing Then
                                Dim dis1 As Double = MxMath.GeometryMath.CalcDistance(pt1, ptA, False) '求出点A到P1的距离
                                Dim dis2 As Double = MxMath.GeometryMath.CalcDistance(pt2, ptA, False) '求出点A到P2的距离
                                If dis1 > dis2 Then
                                    Return 1
                                ElseIf dis1 < dis2 Then
                                    Return -1
                                End If
                                Return 0
                            End If
                        End If
                    End If
                    Return 0
                Else
                    ' Every other parallel pair is compared the same way with the base lines
                    ' swapped: crossings on baseLine2, with A on baseLine1.
                    Dim pt1 = MxMath.GeometryMath.GetTwoLineIntersectPoint(baseLine2.StartPoint, baseLine2.EndPoint, x(0).StartPoint, x(0).EndPoint) '求出基准线和线1的交点P1
                    Dim pt2 = MxMath.GeometryMath.GetTwoLineIntersectPoint(baseLine2.StartPoint, baseLine2.EndPoint, y(0).StartPoint, y(0).EndPoint) '求出基准线和线2的交点P2
                    If Not pt1 Is Nothing Then
                        If Not pt2 Is Nothing Then
                            Dim ptA As MxDrawXLib.MxDrawPoint = MxMath.GeometryMath.GetTwoLineIntersectPoint(pt1, pt2, baseLine1.StartPoint, baseLine1.EndPoint)  '求出另一基准线与P1和P2连线的交点A
                            If Not ptA Is Nothing Then
                                Dim dis1 As Double = MxMath.GeometryMath.CalcDistance(pt1, ptA, False) '求出点A到P1的距离
                                Dim dis2 As Double = MxMath.GeometryMath.CalcDistance(pt2, ptA, False) '求出点A到P2的距离
                                If dis1 > dis2 Then
                                    Return 1
                                ElseIf dis1 < dis2 Then
                                    Return -1
                                End If
                                Return 0
                            End If
                        End If
                    End If
                    Return 0

                End If
            Else
                ' Non-parallel groups compare by whole-degree angle alone, so a 0-degree group
                ' precedes a 45-degree one.
                If pl1jd > pl2jd Then
                    Return 1
                ElseIf pl1jd < pl2jd Then
                    Return -1
                End If
            End If
            Return 0
        End Function
    End Class
    Public Class Sort3
        Implements IComparer(Of MxDrawXLib.MxDrawLine)
        Public Function Compare(ByVal x As MxDrawXLib.MxDrawLine, ByVal y As MxDrawXLib.MxDrawLine) As Integer Implements System.Collections.Generic.IComparer(Of MxDrawXLib.MxDrawLine).Compare
            ' Ascending by start x; equal x values compare equal, and List.Sort does not keep the
            ' original order of ties.
            If x.StartPoint.x < y.StartPoint.x Then
                Return -1
            ElseIf x.StartPoint.x > y.StartPoint.x Then
                Return 1
            End If
            Return 0
        End Function
    End Class
    Public Class Sort4
        Implements IComparer(Of MxDrawXLib.MxDrawLine)
        Public Function Compare(ByVal x As MxDrawXLib.MxDrawLine, ByVal y As MxDrawXLib.MxDrawLine) As Integer Implements System.Collections.Generic.IComparer(Of MxDrawXLib.MxDrawLine).Compare
            ' Ascending by start y; used for groups whose angle rounds to 90 degrees.
            If x.StartPoint.y < y.StartPoint.y Then
                Return -1
            ElseIf x.StartPoint.y > y.StartPoint.y Then
                Return 1
            End If
            Return 0
        End Function
    End Class
    Public Class SortPt1
        Implements IComparer(Of MxDrawXLib.MxDrawPoint)
        Public Function Compare(ByVal x As MxDrawXLib.MxDrawPoint, ByVal y As MxDrawXLib.MxDrawPoint) As Integer Implements System.Collections.Generic.IComparer(Of MxDrawXLib.MxDrawPoint).Compare
            ' Descending by x: the point with the larger x comes first, which starts the top
            ' dimension chain at the right.
            If x.x < y.x Then
                Return 1
            ElseIf x.x > y.x Then
                Return -1
            End If
            Return 0
        End Function
    End Class
    Public Class SortPt2
        Implements IComparer(Of MxDrawXLib.MxDrawPoint)
        Public Function Compare(ByVal x As MxDrawXLib.MxDrawPoint, ByVal y As MxDrawXLib.MxDrawPoint) As Integer Implements System.Collections.Generic.IComparer(Of MxDrawXLib.MxDrawPoint).Compare
            ' Descending by y: the point with the larger y comes first, which starts the
            ' right-hand chain at the top.
            If x.y < y.y Then
                Return 1
            ElseIf x.y > y.y Then
                Return -1
            End If
            Return 0
        End Function
    End Class
    Public Class Sort
        Implements IComparer(Of BelneVia.Geometry.CxLine)
        Public Function Compare(ByVal x As BelneVia.Geometry.CxLine, ByVal y As BelneVia.Geometry.CxLine) As Integer Implements System.Collections.Generic.IComparer(Of BelneVia.Geometry.CxLine).Compare
            ' Returns 1 when y's start point is counterclockwise of x's line and -1 otherwise,
            ' collinear included, so it never reports two lines as equal.
            Dim orientation As String = JudgePtOrientation(x.StartPt, x.EndPt, y.StartPt)
            If orientation = "逆时针" Then
                Return 1
            Else
                Return -1
            End If
        End Function
        ''' <summary>
        ''' 判断该点在线的哪个方向 L 逆时针 顺时针
        ''' </summary>
        Public Function JudgePtOrientation(ByVal linePt0 As MxDrawXLib.MxDrawPoint, ByVal linePt1 As MxDrawXLib.MxDrawPoint, ByVal pt As MxDrawXLib.MxDrawPoint) As String
            Dim value As Double
            ' The value is the cross product of linePt1 minus linePt0 and pt minus linePt0. For
            ' the line (0,0)-(10,0) and pt (0,5) it is 10 times 5, which is 50, so the result is
            ' 逆时针. A value within 0.0001 of zero gives 3点共线.
            value = (linePt0.y - linePt1.y) * pt.x + (linePt1.x - linePt0.x) * pt.y + linePt0.x * linePt1.y - linePt1.x * linePt0.y '求行列式的值
            Dim orientation As String = String.Empty
            If Math.Abs(value) < 0.0001 Then
                orientation = "3点共线"
            ElseIf value < 0 Then
                orientation = "顺时针"
            ElseIf value > 0 Then
                orientation = "逆时针"
            End If
            Return orientation
        End Function
    End Class


End Class
