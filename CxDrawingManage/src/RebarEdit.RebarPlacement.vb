' Holds the placement handlers of the rebar editing control: toolbar clicks that show the bar-name
' bars, zoom to the column, and start placement or deletion commands, plus helpers that turn
' picked points or bars into rebar records. The command buttons all follow one pattern: they do
' nothing without a current column (currColumnRebar) and command interface (icmd), then hand a new
' command object built on AxMxDrawX1 and icmd to ExcuteCmdManager.DoCommand together with Me. The
' DrawZj, Dzj, DrawGj, DrawCircleGj and DrawArcGj helpers fill a LongitudinalRebar or
' HoopingRebar. Each draws it through BulkSampleCustom first and only then appends it to
' currColumnRebar.pRebarManage. New longitudinal bar ids come from that list's count plus one, so
' they depend on the list's current size.
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath
Imports BelneVia.Command
Imports RenraRio.DB
Imports RenraRio.Rebar
Imports RenraRio.XDbSymble
Imports DevControlEx
Imports DevExpress.XtraBars
Imports MxDrawXLib

Partial Public Class RebarEdit
    Inherits System.Windows.Forms.UserControl

    '传入的柱
    '控制的柱

    '命令接口

#Region "子键菜单"

#Region "插入纵筋"

    ''' <summary>
    ''' Toggles the longitudinal-bar name bar, and fills its combo only when the bar is being opened
    ''' (bState was False). An empty name list leaves the previous items in place. Without a current
    ''' column the bar still toggles but stays unfilled.
    ''' </summary>
    Private Sub BtnPutZj_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnPutZj.ItemClick
        Dim bState = BarZj.Visible
        BarZj.Visible = Not bState

        If Not bState Then


            '2016年10月17日13:43:30 纵筋下拉名字填充
            If Not currColumnRebar Is Nothing Then
                Dim mListName = currColumnRebar.GetListZjName
                If mListName.Count > 0 Then
                    Me.RepositoryItemComboBox1.Items.Clear()
                    Me.RepositoryItemComboBox1.Items.AddRange(mListName)
                    Me.BtnZjName.EditValue = mListName(0)
                End If

            End If
        End If

    End Sub

#End Region

#Region "插入箍筋"

    ''' <summary>
    ''' Same toggle-then-fill logic as the longitudinal name bar, but for hoop names. The first name
    ''' becomes the selected value that DrawGj, DrawCircleGj and DrawArcGj later read from
    ''' BtnGjName.
    ''' </summary>
    Private Sub BtnPutGj_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnPutGj.ItemClick
        Dim bState = BarGj.Visible
        BarGj.Visible = Not bState

        If Not bState Then

            '2016年10月17日13:43:30 箍筋下拉名字填充
            If Not currColumnRebar Is Nothing Then
                Dim mListName = currColumnRebar.GetListGjName
                If mListName.Count > 0 Then
                    Me.RepositoryItemComboBox2.Items.Clear()
                    Me.RepositoryItemComboBox2.Items.AddRange(mListName)
                    Me.BtnGjName.EditValue = mListName(0)
                End If
            End If

        End If

    End Sub

#End Region

#Region "删除钢筋"

    ''' <summary>
    ''' Deletion is carried out by a DeleteRebar command run through ExcuteCmdManager, and only when
    ''' both a column and the command interface exist.
    ''' </summary>
    Private Sub BtnDeleteRebar_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnDeleteRebar.ItemClick
        If currColumnRebar Is Nothing Then Exit Sub


        '2018年7月11日16:51:34
        If icmd IsNot Nothing Then
            ExcuteCmdManager.DoCommand(New DeleteRebar(AxMxDrawX1, icmd), Me)
        End If
    End Sub

#End Region

#Region "布置视图"


    '2016年11月4日19:43:40 根据handle号删除实体
    Private Sub EraseEntity(pHandle As String)
        ' An empty handle is skipped, and so is a handle that resolves to Nothing. DirectCast
        ' throws if the object found is not an MxDrawEntity.
        If pHandle <> "" Then
            Dim objPl = AxMxDrawX1.HandleToObject(pHandle)
            If objPl IsNot Nothing Then
                Dim pl = DirectCast(objPl, MxDrawEntity)
                pl.Erase()
            End If
        End If
    End Sub

    Private Sub BtnPutView_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnPutView.ItemClick
        PutOnView()
    End Sub

    Private Sub PutOnView()
        If currColumnRebar Is Nothing Then
            MsgBox("请先选择柱！", MsgBoxStyle.OkOnly, "提示")
        Else
            ' Zooms to the column's bounding box padded by 1000 drawing units on each side, e.g.
            ' min (0,0) and max (600,400) give the window (-1000,-1000) to (1600,1400).
            AxMxDrawX1.ZoomWindow(mEageLineClass.mMinPt.x - 1000, mEageLineClass.mMinPt.y - 1000, mEageLineClass.mMaxPt.x + 1000, mEageLineClass.mMaxPt.y + 1000)
            AxMxDrawX1.UpdateDisplay()
        End If
    End Sub

#End Region

#End Region

#Region "插入集中"

    Private Sub BtnPutJj_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnPutJj.ItemClick
        If currColumnRebar Is Nothing Then Exit Sub
        '2018年7月11日17:25:33

        If icmd IsNot Nothing Then
            ExcuteCmdManager.DoCommand(New PutOnJj(AxMxDrawX1, icmd), Me)
        End If
    End Sub

#End Region

#Region "插入边筋"

    '传入边筋点 则新增一根边筋
    Private Sub DrawZj(pBhc As Bhc, ByVal info As String, ByVal dfb As Double, Optional ByVal isBj As Boolean = False)
        ' dfb is the fraction along this protective-layer element. On an arc it only places edge
        ' bars; corner-bar requests are dropped silently.
        If pBhc.IsLine = False Then
            '是圆弧
            If isBj = False Then '不是边筋 是角筋则 不能在圆角处插入钢筋
                Exit Sub
            End If
            Dim pCircle = pBhc.GetCircle
            Dim pt1 = New MxDrawPoint
            ' Builds a ray from the centre along +x, one unit longer than the radius, and rotates
            ' it by dfb turns. dfb 0.25 gives 90 degrees, so the ray meets the circle straight
            ' above the centre. A bar is added only when exactly one intersection comes back.
            pt1.x = pCircle.Center.x + pCircle.Radius + 1
            pt1.y = pCircle.Center.y
            Dim pline = GraphicConstruct.ConstructLine(pCircle.Center, pt1)
            Dim dRadian As Double = MxMath.GeometryMath.AngleToRadian(dfb * 360)
            pline.Rotate(pCircle.Center, dRadian)
            Dim pts = pline.IntersectWith(pCircle)
            If Not pts Is Nothing Then
                If pts.Count = 1 Then
                    Dim putPoint = pts.Item(0)
                    If Not currColumnRebar.IsCanPut(putPoint) Then
                        Exit Sub
                    End If
                    Dim pLongitudinalRebar = New LongitudinalRebar()
                    pLongitudinalRebar.info = info
                    pLongitudinalRebar.id = currColumnRebar.pRebarManage.ListLongitudinalRebar.Count + 1
                    pLongitudinalRebar.isEdit = 1
                    pLongitudinalRebar.isjj = 0
                    ' Line references are stored one-based (Bhc Id + 1). Bars on arcs get ratio 1
                    ' here, while the straight-line branch below leaves ratio unset.
                    pLongitudinalRebar.linexh = pBhc.Id + 1
                    pLongitudinalRebar.dfb = dfb
                    pLongitudinalRebar.linexh1 = ""
                    pLongitudinalRebar.dfb1 = 0
                    pLongitudinalRebar.ratio = 1
                    BulkSampleCustom.DrawZj(AxMxDrawX1, putPoint, currColumnRebar, pLongitudinalRebar)
                    currColumnRebar.pRebarManage.ListLongitudinalRebar.Add(pLongitudinalRebar)

                End If
            End If


        Else

            Dim pline = pBhc.GetLine
            Dim putPoint = New MxDrawPoint '插入点
            Dim isCornerBar As Boolean = False
            ' Exact fractions 0 and 1 pick the start or end point and mark the bar as a corner bar
            ' (isjj 1). Every other fraction makes an edge bar.
            If dfb = 0 Then '起点
                putPoint.x = pline.StartPoint.x
                putPoint.y = pline.StartPoint.y
                isCornerBar = True
            ElseIf dfb = 1 Then ' 终点
                putPoint.x = pline.EndPoint.x
                putPoint.y = pline.EndPoint.y
                isCornerBar = True
            Else
                '非0/1
                Dim dis = MxMath.GeometryMath.CalcDistance(pline.StartPoint, pline.EndPoint, False) * dfb
                putPoint = MxMath.GeometryMath.GetExtendPoint(pline.EndPoint, pline.StartPoint, -dis)

            End If

            ' An occupied position is ignored without a message, unlike the point-based overload
            ' below.
            If Not currColumnRebar.IsCanPut(putPoint) Then
                Exit Sub
            End If


            Dim pLongitudinalRebar = New LongitudinalRebar()
            pLongitudinalRebar.info = info
            pLongitudinalRebar.id = currColumnRebar.pRebarManage.ListLongitudinalRebar.Count + 1
            pLongitudinalRebar.isEdit = 1
            If isCornerBar Then
                pLongitudinalRebar.isjj = 1
            Else
                pLongitudinalRebar.isjj = 0
            End If
            pLongitudinalRebar.linexh = pBhc.Id + 1
            pLongitudinalRebar.dfb = dfb
            pLongitudinalRebar.linexh1 = ""
            pLongitudinalRebar.dfb1 = 0
            BulkSampleCustom.DrawZj(AxMxDrawX1, putPoint, currColumnRebar, pLongitudinalRebar)
            currColumnRebar.pRebarManage.ListLongitudinalRebar.Add(pLongitudinalRebar)

        End If
    End Sub

    '其他方式的纵筋插入
    Private Sub DrawZj(putPoint As MxDrawPoint, ByVal info As String, ByVal linexh As String, ByVal dfb As Double, ByVal linexh1 As String, ByVal dfb1 As Double,
                       Optional ByVal isFz As Boolean = False)

        ' Used when the point is already known and its position is described by up to two line
        ' references (linexh/dfb and linexh1/dfb1). Unlike the Bhc overload, it warns when the
        ' spot is taken.
        If Not currColumnRebar.IsCanPut(putPoint) Then
            MsgBox("该位置已存在钢筋！", MsgBoxStyle.OkOnly, "提示")
            Exit Sub
        End If

        Dim pLongitudinalRebar = New LongitudinalRebar()
        pLongitudinalRebar.info = info
        pLongitudinalRebar.id = currColumnRebar.pRebarManage.ListLongitudinalRebar.Count + 1
        pLongitudinalRebar.isEdit = 1
        ' The four branches mark a corner bar only when both fractions are exactly 0 or 1, i.e.
        ' the point sits at an end of both reference lines. Any other mix gives isjj 0.
        If dfb = 0 AndAlso dfb1 = 0 Then
            pLongitudinalRebar.isjj = 1
        ElseIf dfb = 0 AndAlso dfb1 = 1 Then
            pLongitudinalRebar.isjj = 1
        ElseIf dfb = 1 AndAlso dfb1 = 0 Then
            pLongitudinalRebar.isjj = 1
        ElseIf dfb = 1 AndAlso dfb1 = 1 Then
            pLongitudinalRebar.isjj = 1
        Else
            pLongitudinalRebar.isjj = 0
        End If
        '放射
        If isFz Then
            pLongitudinalRebar.isjj = 4
            pLongitudinalRebar.info = ""
        End If
        pLongitudinalRebar.linexh = linexh
        pLongitudinalRebar.dfb = dfb
        pLongitudinalRebar.linexh1 = linexh1
        pLongitudinalRebar.dfb1 = dfb1
        BulkSampleCustom.DrawZj(AxMxDrawX1, putPoint, currColumnRebar, pLongitudinalRebar)
        currColumnRebar.pRebarManage.ListLongitudinalRebar.Add(pLongitudinalRebar)

    End Sub


    '传入点  边筋限定在老线上
    Private Sub Dzj(pt As MxDrawPoint, ByVal info As String)

        ' The column's outline decides the mode: a circular outline is described by angle and
        ' radius ratio, any other by references to two non-parallel protective lines.
        Dim pPolyline = mEageLineClass.mBhc

        If PolylineUtil.IsCircle(pPolyline) Then
            '是圆  转为圆弧型

            Dim pCircle = PolylineUtil.ToCircle(pPolyline)
            ' The angle from the centre to the point, in degrees, is later stored as a fraction of
            ' a turn. A point straight above the centre gives 90, stored as dfb 0.25.
            Dim dfb = GeometryMath.RadianToAngle(GeometryMath.GetLineRadian(pCircle.Center, pt)) '角度分比

            ' The ratio stores the radial position, e.g. a point 150 from the centre of a
            ' radius-300 circle gives ratio 0.5. The bar always refers to line LINDEX0.
            Dim dfb3 = GeometryMath.CalcDistance(pCircle.Center, pt, False) '离点长度
            If currColumnRebar.IsCanPut(pt) = False Then
                MsgBox("该位置已存在钢筋！", MsgBoxStyle.OkOnly, "提示")
                Exit Sub
            End If

            Dim pLongitudinalRebar = New LongitudinalRebar()
            pLongitudinalRebar.info = info
            pLongitudinalRebar.id = currColumnRebar.pRebarManage.ListLongitudinalRebar.Count + 1
            pLongitudinalRebar.isEdit = 1
            pLongitudinalRebar.isjj = 0
            pLongitudinalRebar.linexh = "LINDEX0"
            pLongitudinalRebar.dfb = dfb / 360
            pLongitudinalRebar.linexh1 = ""
            pLongitudinalRebar.dfb1 = 0
            pLongitudinalRebar.ratio = dfb3 / pCircle.Radius
            BulkSampleCustom.DrawZj(AxMxDrawX1, pt, currColumnRebar, pLongitudinalRebar)
            currColumnRebar.pRebarManage.ListLongitudinalRebar.Add(pLongitudinalRebar)

            ' Writes the modified column back to the current symbol before the bar text is
            ' refreshed.
            currXSymbleColunm.ColumnRebar = currColumnRebar
            UpdataZjStr(False)

        Else
            Dim linexh = ""
            Dim linexh1 = ""
            Dim dfb = 0.0
            Dim dfb1 = 0.0

            Dim bFindLinexh As Boolean = False
            Dim bFindLinexh1 As Boolean = False
            '封闭PL
            '2016年11月2日09:38:29 改为必须组成矩形 才能点边筋   同一方向必须有平行的两根线

            Dim ListMultiBhc As New List(Of List(Of Bhc))

            ' Groups the straight protective lines into families of parallel lines, comparing each
            ' line with the first member of every family at tolerance 0.001; arcs are skipped. A
            ' rectangular column gives two families of two lines each.
            For Each pBhc In currColumnRebar.pRebarManage.ListBhc   '遍历所有保护层线
                If pBhc.IsLine = False Then
                    '圆弧退出
                Else
                    '找到多个平行的保护层线 放入列表
                    Dim pline = pBhc.GetLine

                    Dim bExist As Boolean = False
                    For Each pList In ListMultiBhc
                        Dim pline1 = pList(0).GetLine
                        If GeometryMath.IsParallel(pline.StartPoint, pline.EndPoint, pline1.StartPoint, pline1.EndPoint, 0.001, False) Then
                            pList.Add(pBhc)
                            bExist = True
                            Exit For
                        End If
                    Next
                    If bExist = False Then
                        Dim newList = New List(Of Bhc)
                        newList.Add(pBhc)
                        ListMultiBhc.Add(newList)
                    End If
                End If
            Next
            ' Stops scanning once both references are set, so later families are never examined.
            For Each pList In ListMultiBhc
                '平行线
                If bFindLinexh AndAlso bFindLinexh1 Then
                    Exit For
                End If
                ' Each family gives at most one reference, taken from the first line the point
                ' projects onto. A vertical line (lineX = 0) sets only linexh1 from the y
                ' fraction. Any other line sets linexh from the x fraction first, and linexh1 only
                ' after that, and never a horizontal one (lineY = 0), which has no y fraction.
                For Each pBhc In pList
                    Dim pline = pBhc.GetLine
                    ' Only a line whose segment contains the foot of the perpendicular from the
                    ' point can serve as a reference.
                    If GeometryMath.IsPointProjectOnSegment(pt, pline.StartPoint, pline.EndPoint) Then
                        '有垂足
                        Dim PedalPoint = GeometryMath.GetPedalPoint(pt.x, pt.y, pline.StartPoint.x, pline.StartPoint.y, pline.EndPoint.x, pline.EndPoint.y)
                        Dim lineX = pline.EndPoint.x - pline.StartPoint.x
                        Dim lineY = pline.EndPoint.y - pline.StartPoint.y
                        If lineX = 0 Then
                            '平行两根线
                            If bFindLinexh1 = False Then
                                ' dfb1 is the foot's y offset over the line's y extent, e.g. a
                                ' line from (0,0) to (0,500) and a point at (100,200) give a foot
                                ' at (0,200) and dfb1 0.4.
                                Dim yy = PedalPoint.y - pline.StartPoint.y
                                linexh1 = pBhc.Id + 1
                                dfb1 = yy / lineY
                                bFindLinexh1 = True
                                Exit For
                            End If
                        Else
                            If bFindLinexh = False Then
                                ' dfb is the foot's x offset over the x extent, e.g. a line from
                                ' (0,0) to (800,0) and a point with x 200 give dfb 0.25. The Id +
                                ' 1 is stored as text in linexh.
                                Dim xx = PedalPoint.x - pline.StartPoint.x
                                linexh = pBhc.Id + 1
                                dfb = xx / lineX
                                bFindLinexh = True
                                Exit For
                            Else
                                If bFindLinexh1 = False AndAlso lineY <> 0 Then
                                    Dim yy = PedalPoint.y - pline.StartPoint.y
                                    linexh1 = pBhc.Id + 1
                                    dfb1 = yy / lineY
                                    bFindLinexh1 = True
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next


            Next

            ' Without two references the click adds nothing and shows no message.
            If bFindLinexh AndAlso bFindLinexh1 Then
                DrawZj(pt, info, linexh, dfb, linexh1, dfb1)
                currXSymbleColunm.ColumnRebar = currColumnRebar
                UpdataZjStr(False)

            End If

        End If

    End Sub

    Private Sub BtnPutBj_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnPutBj.ItemClick
        If currColumnRebar Is Nothing Then Exit Sub
        '2018年7月11日17:29:57
        If icmd IsNot Nothing Then
            ExcuteCmdManager.DoCommand(New PutOnBj(AxMxDrawX1, icmd), Me)
        End If
    End Sub

#End Region

#Region "插入自由"
    Private Sub BtnPutFreedom_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnPutFreedom.ItemClick
        If currColumnRebar Is Nothing Then Exit Sub

        '2018年7月11日17:30:55
        If icmd IsNot Nothing Then
            ExcuteCmdManager.DoCommand(New PutOnFreedom(AxMxDrawX1, icmd), Me)
        End If
    End Sub

#End Region

#Region "插入放射"

    Private Sub BtnPutFz_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnPutFz.ItemClick
        If currColumnRebar Is Nothing Then Exit Sub


        If icmd IsNot Nothing Then
            ExcuteCmdManager.DoCommand(New PutOnFz(AxMxDrawX1, icmd), Me)
        End If

    End Sub

#End Region

#Region "二点画线"
    Private Sub BtnPutTwoPoint_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnPutTwoPoint.ItemClick
        If currColumnRebar Is Nothing Then Exit Sub

        If icmd IsNot Nothing Then
            ExcuteCmdManager.DoCommand(New PutOnTwoPoint(AxMxDrawX1, icmd), Me)
        End If

    End Sub

#End Region

#Region "插入对齐纵筋"
    Private Sub BtnPutAlignment_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnPutAlignment.ItemClick
        If currColumnRebar Is Nothing Then Exit Sub

        If icmd IsNot Nothing Then
            ExcuteCmdManager.DoCommand(New PutAlignment(AxMxDrawX1, icmd), Me)
        End If

    End Sub

#End Region

#Region "插入矩形箍"

    '列表为顺序的4根筋的集合
    Private Sub DrawGj(ByVal listZjData As List(Of ZjData))
        ' The hoop's cjxy joins the ids of the given bars in list order, each followed by "/",
        ' e.g. ids 3, 5, 7, 9 give "3/5/7/9/". The point list keeps the same order for drawing.
        Dim cjxy As String = ""
        '主钢筋点集合
        Dim ListPoint = New List(Of MxDrawPoint)

        For Each pZjData In listZjData
            ListPoint.Add(pZjData.zjPoint)
            cjxy = cjxy & pZjData.zj.id & "/"
        Next


        Dim bulk = New BulkSampleCustom
        Dim hoop = New HoopingRebar()
        hoop.isEdit = 1
        hoop.ishxg = 0
        ' An unset hoop-name combo gives an empty name instead of Nothing. The same rule holds in
        ' both other hoop helpers.
        If BtnGjName.EditValue Is Nothing Then
            hoop.info = ""
        Else
            hoop.info = BtnGjName.EditValue
        End If
        hoop.cjxy = cjxy
        bulk.DrawGj(AxMxDrawX1, ListPoint, currColumnRebar, hoop)
        currColumnRebar.pRebarManage.ListHoopingRebar.Add(hoop)

    End Sub


#End Region

#Region "插入圆箍筋"

    Private Sub DrawCircleGj(ByVal pZjData As ZjData, centerPt As MxDrawPoint)


        ' A circular hoop refers to a single bar, so cjxy holds one id and a slash. The hoop is
        ' drawn from the given centre and that bar's point.
        Dim cjxy As String = ""

        '------------2016年8月4日16:26:12 增加

        cjxy = cjxy & pZjData.zj.id & "/"

        '-------------
        Dim bulk = New BulkSampleCustom
        Dim hoop = New HoopingRebar()
        hoop.isEdit = 1
        hoop.ishxg = 0
        If BtnGjName.EditValue Is Nothing Then
            hoop.info = ""
        Else
            hoop.info = BtnGjName.EditValue
        End If
        hoop.cjxy = cjxy
        bulk.DrawCircleGj(AxMxDrawX1, centerPt, pZjData.zjPoint, currColumnRebar, hoop)
        currColumnRebar.pRebarManage.ListHoopingRebar.Add(hoop)

    End Sub
#End Region

#Region "插入弧处箍筋"
    '三个点 第3个点为中心点
    Private Sub DrawArcGj(ByVal listZjData As List(Of ZjData))
        ' Needs at least three entries. They are reordered as 0, 2, 1, so the given centre (third
        ' entry) becomes the middle point.
        Dim cjxy As String = ""
        '最终排序数组
        Dim listZjData2 = New List(Of ZjData)()
        listZjData2.Add(listZjData(0))
        listZjData2.Add(listZjData(2))
        listZjData2.Add(listZjData(1))

        '主钢筋点集合
        Dim ListPoint = New List(Of MxDrawPoint)

        For i = 0 To listZjData2.Count - 1

            ListPoint.Add(listZjData2(i).zjPoint)
            ' LINEXHCHAR prefixes the first two ids in the new order, i.e. the first given bar and
            ' the centre. Input ids 4, 6, 9 give LINEXHCHAR4/, LINEXHCHAR9/ and 6/.
            If i <> 2 Then
                cjxy = cjxy & LINEXHCHAR & listZjData2(i).zj.id & "/"
            Else
                cjxy = cjxy & listZjData2(i).zj.id & "/"
            End If

        Next
        Dim bulk = New BulkSampleCustom
        Dim gangjin = New HoopingRebar()
        gangjin.isEdit = 1
        gangjin.ishxg = 0
        If BtnGjName.EditValue Is Nothing Then
            gangjin.info = ""
        Else
            gangjin.info = BtnGjName.EditValue

        End If

        gangjin.cjxy = cjxy
        bulk.DrawArcGj(AxMxDrawX1, ListPoint, currColumnRebar, gangjin)
        currColumnRebar.pRebarManage.ListHoopingRebar.Add(gangjin)


    End Sub
#End Region

#Region "锁定/解锁"

    '根据实体列表 返回纵筋信息列表 
    Private Function GetZjData(listEntity As List(Of MxDrawEntity), ByRef listZjData As List(Of ZjData)) As Boolean
        ' Scans entities against the column's bars by handle and returns True at the first match.
        ' So one call appends at most one ZjData, and a list with no matching entity returns False
        ' with nothing added.
        For Each pEntity In listEntity
            For Each pZj In currColumnRebar.pRebarManage.ListLongitudinalRebar
                If pZj.zjHandle = pEntity.handle Then

                    Dim zjdata = New ZjData()
                    ' The bar's stored centre coordinates become the ZjData point that the hoop
                    ' helpers draw from.
                    zjdata.zjPoint.x = pZj.centerPtDx
                    zjdata.zjPoint.y = pZj.centerPtDy
                    zjdata.zj = pZj

                    listZjData.Add(zjdata)
                    Return True
                End If
            Next
        Next
        Return False
    End Function

#End Region

#Region "矩形布筋"
    ''' <summary>
    ''' Rectangular placement runs as a PutRectangle command, guarded like the other placement
    ''' buttons.
    ''' </summary>
    Private Sub BtnPutRectangle_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnPutRectangle.ItemClick
        If currColumnRebar Is Nothing Then Exit Sub


        If icmd IsNot Nothing Then
            ExcuteCmdManager.DoCommand(New PutRectangle(AxMxDrawX1, icmd), Me)
        End If


    End Sub

#End Region

#Region "多线段布筋"
    ''' <summary>
    ''' Polyline placement runs as a PutMultline command under the same column and command-interface
    ''' checks.
    ''' </summary>
    Private Sub BtnPutMultline_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnPutMultline.ItemClick
        If currColumnRebar Is Nothing Then Exit Sub


        If icmd IsNot Nothing Then
            ExcuteCmdManager.DoCommand(New PutMultline(AxMxDrawX1, icmd), Me)
        End If

    End Sub

#End Region

#Region "圆形布筋"

    ''' <summary>
    ''' Circular placement runs as a PutCircle command and does nothing without a current column.
    ''' </summary>
    Private Sub BtnPutCircle_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnPutCircle.ItemClick
        If currColumnRebar Is Nothing Then Exit Sub

        If icmd IsNot Nothing Then
            ExcuteCmdManager.DoCommand(New PutCircle(AxMxDrawX1, icmd), Me)
        End If

    End Sub
#End Region

#Region "布置圆弧"
    ''' <summary>
    ''' Arc placement runs as a PutArc command, and is skipped when no command interface is set.
    ''' </summary>
    Private Sub BtnPutArc_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnPutArc.ItemClick
        If currColumnRebar Is Nothing Then Exit Sub

        If icmd IsNot Nothing Then
            ExcuteCmdManager.DoCommand(New PutArc(AxMxDrawX1, icmd), Me)
        End If

    End Sub
#End Region


End Class
