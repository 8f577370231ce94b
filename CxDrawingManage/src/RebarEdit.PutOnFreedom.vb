' Implements the rebar editor's interactive commands for placing bars inside the column outline
' held in form.mEageLineClass.mBhc. PutOnFreedom and PutOnFz take the editor form from inObjs(0)
' in CommandRunning. They then repeat point prompts until the prompt returns anything other than
' mcOk. DynWorldDrawing reads that same form field to preview a marker at the cursor. A click
' inside a circular outline is stored directly as a LongitudinalRebar, using the angle from the
' centre and the distance as a share of the radius. A click inside a polygon is located by
' projecting it onto stirrup edges of two different directions, and the result is handed to
' form.DrawZj.
Imports DevExpress.XtraEditors.Repository
Imports BelneVia.Command
Imports System.Math
Imports MxDrawXLib
Imports RaldaZa.MxBase
Imports RenraRio.Rebar
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxGraphic
Imports RenraRio
Imports BelneVia
Partial Public Class RebarEdit
    Inherits System.Windows.Forms.UserControl
#Region "布置钢筋"

    ''' <summary>
    ''' 自由布置
    ''' </summary>
    ''' <remarks></remarks>
    ''' 
    Partial Private Class PutOnFreedom
        Inherits BelneVia.Command.ExcuteSingleSubCmdBase

        ''' <summary>
        ''' Free placement loop: each accepted click inside the outline adds one longitudinal bar
        ''' carrying the label chosen in BtnZjName.
        ''' </summary>
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)

            ' inObjs(0) must be the RebarEdit form; every later step, including the cursor
            ' preview, reaches the geometry and rebar lists through this field.
            form = inObjs(0)
            ' Marks the free-placement button as active; it is switched off only when the prompt
            ' loop ends, not when a click is rejected.
            form.SetButton(form.BtnPutFreedom, True)

            '选择点
            Dim pPrPoint As New MxDrawXLib.MxDrawUiPrPoint
            ' Sets up user drawing on the point prompt so a preview can follow the cursor while
            ' picking.
            pPrPoint.InitUserDraw(MxDrawResource.MxDrawMsg)

            ' Each pass handles one click; rejected or unlocatable clicks fall through to the next
            ' prompt, so one command run can place many bars.
            While (True)
                Dim ptStatus As MCAD_McUiPrStatus = pPrPoint.Go()
                ' Any status other than mcOk ends the command and switches the button back off.
                If ptStatus <> MCAD_McUiPrStatus.mcOk Then
                    form.SetButton(form.BtnPutFreedom, False)
                    Exit While
                End If

                '要布置的点
                Dim ptPoint As MxDrawPoint = pPrPoint.Value
                ' The column outline; for a round column it is a polyline that PolylineUtil
                ' recognises as a circle.
                Dim pLine As MxDrawPolyline = form.mEageLineClass.mBhc
                '如果点进来的话
                If PolylineUtil.IsPointInPolygon(ptPoint, pLine, 1, 1) Then
                    '圆形的话，找最近的点

                    If PolylineUtil.IsCircle(pLine) Then

                        ' Round column: the bar is stored by polar position relative to the
                        ' outline's centre and radius, not by edge references.
                        Dim pCircle As MxDrawCircle = PolylineUtil.ToCircle(pLine)
                        '先计算与X轴正向的夹角的弧度值
                        Dim dfb1 As Double = GeometryMath.RadianToAngle(GeometryMath.GetLineRadian(pCircle.Center, ptPoint))

                        ' Example: with radius 300 and a click 150 from the centre at 90 degrees,
                        ' dfb below becomes 90/360 = 0.25 and ratio becomes 150/300 = 0.5.
                        Dim distancePP As Double = GeometryMath.CalcDistance(pCircle.Center, ptPoint, False)
                        '是否可以布置纵筋
                        If form.currColumnRebar.IsCanPut(ptPoint) = False Then
                            ' A refused position shows a message and returns to the prompt without
                            ' adding a bar.
                            MsgBox("不允许该位置布置纵筋", MsgBoxStyle.OkOnly, "提示")
                            Continue While
                        End If

                        Dim zJ As New LongitudinalRebar
                        zJ.info = GetInfo(form.BtnZjName.EditValue) '纵筋信息
                        ' id is computed before the Add below, so while the list only grows the
                        ' nth bar gets id n.
                        zJ.id = form.currColumnRebar.pRebarManage.ListLongitudinalRebar.Count + 1 '序号
                        zJ.isEdit = 1 '是否修改
                        zJ.isjj = 0 '是否节点区
                        zJ.linexh = "" '沿X向个数
                        ' dfb stores the angle as a fraction of a full turn; in the circular case
                        ' the Y-direction fields are left empty or zero.
                        zJ.dfb = dfb1 / 360 '相对位置
                        zJ.linexh1 = "" '沿Y向个数
                        zJ.dfb1 = 0 '相对位置
                        zJ.ratio = distancePP / pCircle.Radius '距箍筋边比例

                        '绘制纵筋
                        BulkSampleCustom.DrawZj(form.AxMxDrawX1, ptPoint, form.currColumnRebar, zJ)
                        '布置目标集
                        form.currColumnRebar.pRebarManage.ListLongitudinalRebar.Add(zJ)

                        ' Re-links the current rebar set to the column symbol after the bar list
                        ' has changed.
                        form.currXSymbleColunm.ColumnRebar = form.currColumnRebar
                        '更新个数
                        form.UpdataZjStr(False)
                    Else
                        '多边形

                        Dim pdXXbh As String = ""  '垂线交边的序号
                        Dim pdXYbh As String = ""  '垂线交边的序号
                        Dim pdXXFrist As Double = 0   '在线上的相对位置
                        Dim pdXYFrist As Double = 0  '在线上的相对位置
                        ' Holds the selected rebar label with its leading digits removed by
                        ' GetInfo; it is passed on to form.DrawZj.
                        Dim beginrebarNum As String '起点钢筋的处于的系列
                        beginrebarNum = GetInfo(form.BtnZjName.EditValue)
                        '当前系列是否已经取过点了（Y点）

                        Dim pdXYOk As Boolean = False
                        ' pdXXOk and pdXYOk record whether the first and second reference edges
                        ' have been found; the bar is drawn only when both are set.
                        Dim pdXXOk As Boolean = False

                        ' Groups of stirrup edges that are parallel to one another; each group
                        ' stands for one edge direction.
                        Dim ListResultLine As New List(Of List(Of Bhc))
                        '遍历所有箍筋，处理所有第一级线都在一级连线

                        '解析点所在的一级线
                        For Each pBhc As Bhc In form.currColumnRebar.pRebarManage.ListBhc
                            ' Only straight edges take part; arc edges are skipped.
                            If Not pBhc.IsLine Then Continue For
                            Dim pLine1 As MxDrawLine = pBhc.GetLine
                            Dim isHave As Boolean = False
                            For Each BhcItem As List(Of Bhc) In ListResultLine
                                '是否在同一条线上
                                Dim pLine2 As MxDrawLine = BhcItem(0).GetLine
                                ' An edge is compared only with the first member of each group,
                                ' within tolerance 0.001, and joins the first group that matches;
                                ' parallel edges on opposite sides of the column therefore share a
                                ' group.
                                If GeometryMath.IsParallel(pLine1.startpoint, pLine1.endpoint, pLine2.startpoint, pLine2.endpoint, 0.001, False) Then
                                    '同一级线加入系列
                                    BhcItem.Add(pBhc)
                                    isHave = True
                                    Exit For
                                End If
                            Next
                            ' No existing direction matched, so this edge starts a new group.
                            If Not isHave Then
                                '新线
                                Dim newListBhc As New List(Of Bhc)
                                newListBhc.Add(pBhc)
                                ListResultLine.Add(newListBhc)
                            End If
                        Next
                        '遍历所有箍筋，获取点所在的线
                        For Each resultItem As List(Of Bhc) In ListResultLine
                            ' Stops scanning groups once both references are set.
                            If pdXXOk AndAlso pdXYOk Then Exit For
                            '按的是第一级的线 

                            For Each bhc1 As Bhc In resultItem
                                Dim pSideLine As MxDrawLine = bhc1.GetLine
                                '投影点
                                If Not GeometryMath.IsPointProjectOnSegment(ptPoint, pSideLine.startpoint, pSideLine.endpoint) Then Continue For
                                ' PJ is the foot of the perpendicular from the click onto the
                                ' edge.
                                Dim PJ As MxDrawPoint = GeometryMath.GetPedalPoint(ptPoint.x, ptPoint.y, pSideLine.startpoint.x, pSideLine.startpoint.y, pSideLine.endpoint.x, pSideLine.endpoint.y)
                                ' sCx and sCy are the edge's direction components; they turn the
                                ' foot point into a fraction of the edge measured from its start
                                ' point.
                                Dim sCx As Double = pSideLine.endpoint.x - pSideLine.startpoint.x
                                Dim sCy As Double = pSideLine.endpoint.y - pSideLine.startpoint.y
                                ' A vertical edge can supply only the Y reference. Example: edge
                                ' (0,0)-(0,500) and click (80,200) give PJ (0,200), Ds 200 and
                                ' pdXYFrist 0.4. If Y is already set, the edge is passed over and
                                ' the scan continues within the group.
                                If sCx = 0 Then
                                    '距离
                                    If Not pdXYOk Then
                                        Dim Ds As Double = (PJ.y - pSideLine.startpoint.y)
                                        ' The stored edge number is one above the edge's Id, so Id
                                        ' 0 is stored as 1.
                                        pdXYbh = bhc1.Id + 1
                                        pdXYFrist = Ds / sCy
                                        pdXYOk = True
                                        ' Exit For leaves only this group, so each direction group
                                        ' supplies at most one reference, and the X and Y
                                        ' references come from edges of different directions.
                                        Exit For
                                    End If
                                Else
                                    ' A non-vertical edge fills the X reference first. A later
                                    ' sloped edge from another group fills the Y reference.
                                    If Not pdXXOk Then
                                        ' Example: edge (0,0)-(400,0) and click (100,50) give PJ
                                        ' (100,0), Ds 100 and pdXXFrist 0.25; the same edge drawn
                                        ' from (400,0) to (0,0) gives 0.75.
                                        Dim Ds As Double = (PJ.x - pSideLine.startpoint.x)
                                        pdXXbh = bhc1.Id + 1
                                        pdXXFrist = Ds / sCx
                                        pdXXOk = True
                                        Exit For
                                    Else
                                        ' A horizontal edge (sCy = 0) cannot supply the Y
                                        ' reference, which also keeps the division below away from
                                        ' zero.
                                        If Not pdXYOk AndAlso sCy <> 0 Then
                                            Dim Ds As Double = (PJ.y - pSideLine.startpoint.y)
                                            pdXYbh = bhc1.Id + 1
                                            pdXYFrist = Ds / sCy
                                            pdXYOk = True
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next
                        Next

                        '能定位，才绘制
                        If pdXXOk AndAlso pdXYOk Then
                            ' A click that cannot be tied to two edges is ignored without any
                            ' message. The final argument is False here, while the closed-stirrup
                            ' command passes True.
                            form.DrawZj(ptPoint, beginrebarNum, pdXXbh, pdXXFrist, pdXYbh, pdXYFrist, False)
                            form.currXSymbleColunm.ColumnRebar = form.currColumnRebar
                            '更新个数
                            form.UpdataZjStr(False)
                        End If

                    End If
                End If

            End While

        End Sub

        ''' <summary>
        ''' 动态绘图
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)


            ' Cursor preview: a filled circle of radius 10 plus the selected label, shown only
            ' while the cursor is inside the column outline.
            Dim pWorldDraw As MxDrawWorldDraw = e.pWorldDraw
            Dim pdraw As New MxDrawPoint
            pdraw.x = e.dX
            pdraw.y = e.dY
            Dim pLine As MxDrawPolyline = form.mEageLineClass.mBhc

            '不是在多边形区域内，不预览
            If Not PolylineUtil.IsPointInPolygon(pdraw, pLine, 1, 1) Then Return

            ' The circle and its hatch are collected and then wrapped in one block reference, so
            ' they are drawn as a single entity.
            Dim listEnt As New List(Of MxDrawEntity)
            '建圆
            Dim pCircle As MxDrawCircle = GraphicConstruct.ConstructCircle(pdraw, 10)
            listEnt.Add(pCircle)
            '创建填充
            Dim objPolyline As MxDrawXLib.MxDrawPolyline
            ' The circle is converted to a polyline because the hatch loop is built from vertices
            ' and bulges.
            objPolyline = PolylineUtil.NewPolyline(pCircle)

            Dim objResbuf As MxDrawResbuf = New MxDrawXLib.MxDrawResbuf
            ' Each vertex is written as a point followed by its bulge, in that order, for the
            ' hatch loop.
            For i As Integer = 0 To objPolyline.NumVerts - 1
                objResbuf.AddPoint(objPolyline.GetPointAt(i))
                objResbuf.AddDouble(objPolyline.GetBulgeAt(i))
            Next
            Dim objHatch1 As MxDrawXLib.MxDrawHatch
            objHatch1 = New MxDrawXLib.MxDrawHatch
            objHatch1.AppendLoop(2, objResbuf)

            listEnt.Add(objHatch1)

            ' The list is copied into an array because ConstructBlockReference takes the entities
            ' as an array.
            Dim ents(listEnt.Count - 1) As MxDrawEntity
            For i As Integer = 0 To listEnt.Count - 1
                ents(i) = listEnt(i)
            Next

            Dim pBlockRef As MxDrawBlockReference = GraphicConstruct.ConstructBlockReference(form.AxMxDrawX1, ents, pdraw, "", False, True)

            form.AxMxDrawX1.SetEntityDrawOrder(pBlockRef.ObjectID, -2)
            ' Free placement previews in colour index 1, while the closed-stirrup preview uses 3.
            pWorldDraw.SetColorIndex(1)

            pWorldDraw.DrawEntity(pBlockRef)

            '绘制纵筋名称
            If form.BtnZjName.EditValue IsNot Nothing AndAlso CStr(form.BtnZjName.EditValue) <> "" Then
                Dim WdZjName As String

                ' Uses the same digit-stripped text that CommandRunning stores on placed bars.
                WdZjName = GetInfo(form.BtnZjName.EditValue) '纵筋信息
                Dim sText As MxDrawText = GraphicConstruct.ConstructText(WdZjName, pdraw, 0, 10)
                ' Moves the text from its own centre onto the cursor so the label is centred on
                ' the marker.
                Dim TextCpt As MxDrawPoint = GraphicParameter.GetTextCenterPt(sText)
                sText.Move(TextCpt, pdraw)

                sText.Lineweight = MCAD_LWEIGHT.mcLnWt050  '设置线宽
                form.AxMxDrawX1.SetEntityDrawOrder(sText.ObjectID, -1)
                pWorldDraw.SetColorIndex(7)
                pWorldDraw.DrawEntity(sText)
            End If


        End Sub

        ''' <summary>
        ''' 获取信息
        ''' </summary>
        ''' <param name="zjName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetInfo(zjName As String) As String
            ' Nothing yields an empty label, which the caller stores as the bar's info.
            If zjName Is Nothing Then Return ""
            ' Finds the first non-numeric character and returns the string from there on. Example:
            ' "4C25" gives "C25" and "12C20" gives "C20". If every character is a digit, j stays 0
            ' and the whole string comes back unchanged, so "25" stays "25"; an empty string
            ' returns empty.
            Dim sArry = zjName.ToCharArray
            Dim j As Integer = 0
            For i As Integer = 0 To sArry.Count - 1
                If Not IsNumeric(sArry(i)) Then
                    j = i
                    Exit For
                End If
            Next
            Dim info As String = ""
            For i As Integer = j To sArry.Count - 1
                info += sArry(i)
            Next
            Return info
        End Function
    End Class
    ''' <summary>
    ''' 放置封闭箍
    ''' </summary>
    ''' <remarks></remarks>
    Private Class PutOnFz
        Inherits BelneVia.Command.ExcuteSingleSubCmdBase

        ''' <summary>
        ''' Assigned from inObjs(0) when the command runs; the preview reads it, so it must be set
        ''' before any preview is drawn.
        ''' </summary>
        Private form As RebarEdit

        Public Sub New(AxMxDrawX1 As AxMxDrawXLib.AxMxDrawX, parentExcute As BelneVia.Command.IExcuteCommand)
            MyBase.New(AxMxDrawX1, parentExcute, True, False)
        End Sub
        ''' <summary>
        ''' Same prompt loop as free placement, but bars carry no label, isjj is 4, DrawZj gets
        ''' True, and the bar-count text is not refreshed.
        ''' </summary>
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)

            form = inObjs(0)
            form.SetButton(form.BtnPutFz, True)
            Dim pPrPoint As New MxDrawXLib.MxDrawUiPrPoint
            pPrPoint.InitUserDraw(MxDrawResource.MxDrawMsg)

            While (True)
                Dim ptStatus As MCAD_McUiPrStatus = pPrPoint.Go()
                If ptStatus <> MCAD_McUiPrStatus.mcOk Then
                    form.SetButton(form.BtnPutFz, False)
                    Exit While
                End If

                '要布置的点
                Dim ptPoint As MxDrawPoint = pPrPoint.Value
                ' Unlike free placement, the inside test here is called with a single flag
                ' argument.
                Dim pLine As MxDrawPolyline = form.mEageLineClass.mBhc
                '如果点进来的话
                If PolylineUtil.IsPointInPolygon(ptPoint, pLine, 1) Then
                    '圆形的话，找最近的点
                    If PolylineUtil.IsCircle(pLine) Then

                        Dim pCircle As MxDrawCircle = PolylineUtil.ToCircle(pLine)
                        '先计算与X轴正向的夹角的弧度值
                        Dim dfb1 As Double = GeometryMath.RadianToAngle(GeometryMath.GetLineRadian(pCircle.Center, ptPoint))

                        Dim distancePP As Double = GeometryMath.CalcDistance(pCircle.Center, ptPoint, False)
                        '是否可以布置纵筋
                        If form.currColumnRebar.IsCanPut(ptPoint) = False Then
                            ' A refused position returns to the prompt without adding a bar.
                            MsgBox("不允许该位置布置纵筋", MsgBoxStyle.OkOnly, "提示")
                            Continue While
                        End If

                        Dim zJ As New LongitudinalRebar
                        ' Closed-stirrup bars carry an empty label, and isjj 4 sets them apart
                        ' from the 0 used by free placement.
                        zJ.info = "" '纵筋信息
                        zJ.id = form.currColumnRebar.pRebarManage.ListLongitudinalRebar.Count + 1 '序号
                        zJ.isEdit = 1 '是否修改
                        zJ.isjj = 4 '是否节点区
                        zJ.linexh = "" '沿X向个数
                        zJ.dfb = dfb1 / 360 '相对位置
                        zJ.linexh1 = "" '沿Y向个数
                        zJ.dfb1 = 0 '相对位置
                        zJ.ratio = distancePP / pCircle.Radius '距箍筋边比例

                        '绘制纵筋
                        BulkSampleCustom.DrawZj(form.AxMxDrawX1, ptPoint, form.currColumnRebar, zJ)
                        '布置目标集
                        form.currColumnRebar.pRebarManage.ListLongitudinalRebar.Add(zJ)

                        form.currXSymbleColunm.ColumnRebar = form.currColumnRebar

                    Else
                        '多边形

                        Dim pdXXbh As String = ""  '垂线交边的序号
                        Dim pdXYbh As String = ""  '垂线交边的序号
                        Dim pdXXFrist As Double = 0   '在线上的相对位置
                        Dim pdXYFrist As Double = 0  '在线上的相对位置
                        Dim beginrebarNum As String '起点钢筋的处于的系列
                        ' No series label is passed for this kind of bar.
                        beginrebarNum = ""


                        '当前系列是否已经取过点了（Y点）

                        Dim pdXYOk As Boolean = False
                        Dim pdXXOk As Boolean = False

                        ' Edge grouping and the reference search below follow the same rules as in
                        ' PutOnFreedom, including the one-reference-per-direction limit.
                        Dim ListResultLine As New List(Of List(Of Bhc))
                        '遍历所有箍筋，处理所有第一级线都在一级连线

                        '解析点所在的一级线
                        For Each pBhc As Bhc In form.currColumnRebar.pRebarManage.ListBhc
                            If Not pBhc.IsLine Then Continue For
                            Dim pLine1 As MxDrawLine = pBhc.GetLine
                            Dim isHave As Boolean = False
                            For Each BhcItem As List(Of Bhc) In ListResultLine
                                '是否在同一条线上
                                Dim pLine2 As MxDrawLine = BhcItem(0).GetLine
                                If GeometryMath.IsParallel(pLine1.startpoint, pLine1.endpoint, pLine2.startpoint, pLine2.endpoint, 0.001, False) Then
                                    '同一级线加入系列
                                    BhcItem.Add(pBhc)
                                    isHave = True
                                    Exit For
                                End If
                            Next
                            If Not isHave Then
                                '新线
                                Dim newListBhc As New List(Of Bhc)
                                newListBhc.Add(pBhc)
                                ListResultLine.Add(newListBhc)
                            End If
                        Next
                        '遍历所有箍筋，获取点所在的线
                        For Each resultItem As List(Of Bhc) In ListResultLine
                            If pdXXOk AndAlso pdXYOk Then Exit For
                            '按的是第一级的线 

                            For Each bhc1 As Bhc In resultItem
                                Dim pSideLine As MxDrawLine = bhc1.GetLine
                                '投影点
                                If Not GeometryMath.IsPointProjectOnSegment(ptPoint, pSideLine.startpoint, pSideLine.endpoint) Then Continue For
                                Dim PJ As MxDrawPoint = GeometryMath.GetPedalPoint(ptPoint.x, ptPoint.y, pSideLine.startpoint.x, pSideLine.startpoint.y, pSideLine.endpoint.x, pSideLine.endpoint.y)
                                Dim sCx As Double = pSideLine.endpoint.x - pSideLine.startpoint.x
                                Dim sCy As Double = pSideLine.endpoint.y - pSideLine.startpoint.y
                                If sCx = 0 Then
                                    '距离
                                    If Not pdXYOk Then
                                        Dim Ds As Double = (PJ.y - pSideLine.startpoint.y)
                                        pdXYbh = bhc1.Id + 1
                                        pdXYFrist = Ds / sCy
                                        pdXYOk = True
                                        Exit For
                                    End If
                                Else
                                    If Not pdXXOk Then
                                        Dim Ds As Double = (PJ.x - pSideLine.startpoint.x)
                                        pdXXbh = bhc1.Id + 1
                                        pdXXFrist = Ds / sCx
                                        pdXXOk = True
                                        Exit For
                                    Else
                                        If Not pdXYOk AndAlso sCy <> 0 Then
                                            Dim Ds As Double = (PJ.y - pSideLine.startpoint.y)
                                            pdXYbh = bhc1.Id + 1
                                            pdXYFrist = Ds / sCy
                                            pdXYOk = True
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next
                        Next

                        '能定位，才绘制
                        If pdXXOk AndAlso pdXYOk Then
                            ' Passes True where free placement passes False; the located point and
                            ' edge references are otherwise built the same way.
                            form.DrawZj(ptPoint, beginrebarNum, pdXXbh, pdXXFrist, pdXYbh, pdXYFrist, True)
                            form.currXSymbleColunm.ColumnRebar = form.currColumnRebar
                        End If

                    End If
                End If

            End While

        End Sub
        ''' <summary>
        ''' 动态绘图
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)


            ' Closed-stirrup preview: only the filled marker in colour index 3, with no label
            ' text.
            Dim pWorldDraw As MxDrawWorldDraw = e.pWorldDraw
            Dim pdraw As New MxDrawPoint
            pdraw.x = e.dX
            pdraw.y = e.dY
            Dim pLine As MxDrawPolyline = form.mEageLineClass.mBhc

            '不是在多边形区域内，不预览
            If Not PolylineUtil.IsPointInPolygon(pdraw, pLine, 1) Then Return

            Dim listEnt As New List(Of MxDrawEntity)
            '建圆
            Dim pCircle As MxDrawCircle = GraphicConstruct.ConstructCircle(pdraw, 10)
            listEnt.Add(pCircle)
            '创建填充
            Dim objPolyline As MxDrawXLib.MxDrawPolyline
            objPolyline = PolylineUtil.NewPolyline(pCircle)

            Dim objResbuf As MxDrawResbuf = New MxDrawXLib.MxDrawResbuf
            For i As Integer = 0 To objPolyline.NumVerts - 1
                objResbuf.AddPoint(objPolyline.GetPointAt(i))
                objResbuf.AddDouble(objPolyline.GetBulgeAt(i))
            Next
            Dim objHatch1 As MxDrawXLib.MxDrawHatch
            objHatch1 = New MxDrawXLib.MxDrawHatch
            objHatch1.AppendLoop(2, objResbuf)

            listEnt.Add(objHatch1)

            Dim ents(listEnt.Count - 1) As MxDrawEntity
            For i As Integer = 0 To listEnt.Count - 1
                ents(i) = listEnt(i)
            Next

            Dim pBlockRef As MxDrawBlockReference = GraphicConstruct.ConstructBlockReference(form.AxMxDrawX1, ents, pdraw, "", False, True)

            form.AxMxDrawX1.SetEntityDrawOrder(pBlockRef.ObjectID, -2)
            pWorldDraw.SetColorIndex(3)

            pWorldDraw.DrawEntity(pBlockRef)

        End Sub
    End Class
    ''' <summary>
    ''' 点和最近的边
    ''' </summary>
    ''' <remarks></remarks>
    Private Class PointAndBhc
        ''' <summary>
        ''' The stirrup edge paired with pPoint.
        ''' </summary>
        Public bhc As Bhc
        Public pPoint As MxDrawPoint
    End Class
    ''' <summary>
    ''' 两点确定布置范围
    ''' </summary>
    ''' <remarks></remarks>
    Partial Private Class PutOnTwoPoint
        Inherits BelneVia.Command.ExcuteSingleSubCmdBase
        ''' <summary>
        ''' Point–edge pairs for the two-point command; each command object starts with an empty
        ''' list.
        ''' </summary>
        Private listPointAndBhc As New List(Of PointAndBhc)

        Public Sub New(AxMxDrawX1 As AxMxDrawXLib.AxMxDrawX, parentExcute As BelneVia.Command.IExcuteCommand)
            MyBase.New(AxMxDrawX1, parentExcute, True, False)
        End Sub

    End Class
#End Region
End Class
