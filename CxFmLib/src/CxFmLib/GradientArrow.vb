' Lets the user slope a set of picked floor boards from a tilt axis. The rate is entered either as
' a slope ratio or as an angle in degrees, and a start edge elevation sets how far the axis is
' moved before arrows are placed. The confirm handler reads shared state on GradientArrowParent
' (the picked boards, the axis line, its PositiveAngle and a temporary base line handle). It moves
' the axis, then writes arrow points, axis points and a signed rate onto each board. The confirm
' and reselect handlers both erase the temporary polylines and base line, clear that shared state
' and raise RecoEnd, while LostFocus handlers reset bad input to preset combo items.
Imports RaldaZa.MxBase.MxMath
Imports MxDrawXLib
Imports RenraRio.XDbInstance
Imports RenraRio.XDbSymble
Imports CxFmToolDM
Imports System.Math
Namespace CxFmLib
Public Class GradientArrow
    ''' <summary>
    ''' The floor number and both floor levels are read from m_UiM once, when the form is created,
    ''' so they reflect the floor that was active then and not at click time.
    ''' </summary>
    Private FirstFloorNum As Integer = m_UiM.ActivityFloor
    Private TopElevation As Double = m_UiM.ActivityFloorNode.FloorLevel.TopLevel '所在楼层楼地板顶标高
    Private ButtonElevation As Double = m_UiM.ActivityFloorNode.FloorLevel.Level  '当前楼层楼地板底标高
    Private result As MCAD_McUiPrStatus = New MCAD_McUiPrStatus
    ''' <summary>
    ''' The confirm handler refills TiltAxisLevel and Level on every pass: Level keeps the base
    ''' level, TiltAxisLevel becomes the user's start edge level, and their difference drives the
    ''' axis offset.
    ''' </summary>
    Private TiltAxisLevel As Double = 0 '坡度轴标高
    Private Level As Double = 0 '底标高
    ''' <summary>
    ''' The confirm handler compares BoardType with Const_Strings.StrCommon_20 to choose both the
    ''' base level and the board class that each picked board is cast to.
    ''' </summary>
    Public Shared BoardType As String '坡度轴所在楼面板的类型
    ''' <summary>
    ''' Despite its name, radian holds a slope ratio (rise per unit run), taken either straight from
    ''' the ratio box or as the tangent of the entered angle.
    ''' </summary>
    Private radian As Double = 0
    ''' <summary>
    ''' These are Shared, so the last texts saved by the confirm handler outlive any one instance of
    ''' the form.
    ''' </summary>
    Public Shared SlopeFactor As String = "0.000"  '保存上次输入的坡率值
    Public Shared SlopeAngle As String = "1d8′45.83″"  '保存上次输入的角度

    ''' <summary>
    ''' Holds one record per picked board: ErasePl uses plHandle to delete a temporary polyline, and
    ''' the confirm handler casts pBoard to the board class for the current BoardType.
    ''' </summary>
    Public Class XSymbleParameter
        Public plHandle As String = ""
        Public pEntityHandle As String = ""
        Public pBoard As XInstance = Nothing
        Public pXSymble As XSymble = Nothing
        Public pCustomEntity As MxDrawCustomEntity = Nothing
        Public Ptlist As New List(Of MxDrawPoint)
    End Class

    '删除所有范围内的楼板的坡向箭头
    Private Sub ErasePl(ByVal listXSymbleParameter As List(Of XSymbleParameter))
        ' Entries that are Nothing or have an empty handle are skipped, and the list itself is
        ' left intact, so callers clear it afterwards.
        If listXSymbleParameter.Count > 0 Then
            For Each pXSymbleParameter As XSymbleParameter In listXSymbleParameter
                If Not pXSymbleParameter Is Nothing Then
                    If pXSymbleParameter.plHandle <> "" Then
                        ' The handle result is assigned straight to a polyline variable, so it
                        ' must resolve to an MxDrawPolyline in the current drawing.
                        Dim PL As MxDrawPolyline = m_DbM.CptCadObj.HandleToObject(pXSymbleParameter.plHandle)
                        PL.Erase()
                    End If
                End If
            Next
        End If

    End Sub
    '重选
    Private Sub SimpleButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton1.Click
        ' Reselect undoes the temporary graphics and clears the pick state without writing
        ' anything to the boards. ErasePl must run before Clear because it reads the handles from
        ' the list.
        ErasePl(GradientArrowParent.listXSymbleParameter)
        GradientArrowParent.listXSymbleParameter.Clear()
        Call EraseXline(GradientArrowParent.baseLineHandle)
        GradientArrowParent.baseLineHandle = ""
        GradientArrowParent.TiltAxis = Nothing
        m_DbM.RaiseRecoEnd()
        ' The form is only hidden, so instance fields such as radian keep their values into the
        ' next use.
        Me.Visible = False
    End Sub
    ''' <summary>
    ''' Erases the object behind a handle only when the handle is non-empty, resolves to an object,
    ''' and that object is an MxDrawLine; anything else is left in place.
    ''' </summary>
    Private Sub EraseXline(ByVal strBaseXline As String)
        If strBaseXline <> "" Then
            If (Not (m_DbM.CptCadObj.HandleToObject(strBaseXline)) Is Nothing) Then
                Dim strXline As Object = m_DbM.CptCadObj.HandleToObject(strBaseXline)
                If Not (strXline Is Nothing) Then
                    If TypeOf (strXline) Is MxDrawLine Then
                        Call CType(strXline, MxDrawLine).Erase()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The two radio buttons choose between ratio input and angle input. Each handler forces the
    ''' other button to the opposite state. The nested CheckedChanged this triggers finds the pair
    ''' already opposite and changes nothing, so the exchange stops after one round.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        If RadioButton1.Checked = True Then
            RadioButton2.Checked = False
        Else
            RadioButton2.Checked = True
        End If
    End Sub

    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        If RadioButton2.Checked = True Then
            RadioButton1.Checked = False
        Else
            RadioButton1.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Confirm works in a fixed order: base level, slope ratio and start edge level first, then the
    ''' axis shift, then the update of every picked board, then cleanup.
    ''' GradientArrowParent.TiltAxis must already be set, because the shift reads its end points.
    ''' </summary>
    Private Sub SimpleButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton2.Click
        '用户点击坡度轴所在楼板的坡度生成按钮才把坡度轴所在标高设成坡度起点标高
        If BoardType = Const_Strings.StrCommon_20 Then
            ' Slabs slope from the floor top level; every other board type, rafts
            ' included, uses the floor bottom level.
            TiltAxisLevel = TopElevation
            Level = TopElevation  '坡度轴标高
        Else
            TiltAxisLevel = ButtonElevation
            Level = ButtonElevation  '坡度轴标高
        End If
        '根据选择的方式计算坡率
        If RadioButton1.Checked Then
            ' With ratio input, the text is converted implicitly to Double. LostFocus has already
            ' reset non-numeric or zero text to item 0.
            radian = Me.SlopeFactorComboBoxEdit.Text
        Else
            ' Only the text before the first d is used, as degrees. For example, 2d gives tan(2°)
            ' ≈ 0.0349, and the initial text 1d8′45.83″ yields tan(1°) because everything after
            ' the d is dropped.
            Dim str() As String = Split(Me.AngleComboBoxEdit.Text, "d")
            radian = Tan(GeometryMath.AngleToRadian(CType(str(0), Double)))
        End If
        '起始边缘标高
        If IsNumeric(EdgeElevationComboBoxEdit.Text.TrimEnd("m"c)) Then
            ' Plain numeric text replaces the base level outright, so "-500" counts as numeric and
            ' is absolute. Only non-numeric text reaches the "-" or "+" branches, which apply the
            ' part after the sign relative to the base. Any other text leaves the base level
            ' unchanged. A trailing unit m is dropped first, so "15.000m" reads as 15.000.
            TiltAxisLevel = EdgeElevationComboBoxEdit.Text.TrimEnd("m"c)
        ElseIf EdgeElevationComboBoxEdit.Text.Contains("-") Then
            Dim str() As String = Split(EdgeElevationComboBoxEdit.Text.TrimEnd("m"c), "-")
            TiltAxisLevel = TiltAxisLevel - str(1)
        ElseIf EdgeElevationComboBoxEdit.Text.Contains("+") Then
            Dim str() As String = Split(EdgeElevationComboBoxEdit.Text.TrimEnd("m"c), "+")
            TiltAxisLevel = TiltAxisLevel + str(1)
        End If
        ' The axis is shifted parallel by (TiltAxisLevel − Level) × 1000 / radian, the run over
        ' which the slope covers the level difference. The side point lies 1000 from the axis
        ' midpoint along PositiveAngle when the level difference and the ratio share a sign, and
        ' on the opposite side otherwise. Equal levels take the outer Else branch with an offset
        ' of zero. Example: start 15.0, base 14.4 and ratio 0.02 give 0.6 × 1000 / 0.02 = 30000
        ' toward PositiveAngle.
        Dim pt As MxDrawPoint
        If (Level < TiltAxisLevel) Then '偏移坡度轴
            If radian > 0 Then
                pt = GeometryMath.GetCenterPoint(GradientArrowParent.TiltAxis.GetStartPoint, GradientArrowParent.TiltAxis.GetEndPoint)
                pt = GeometryMath.GetExtendPoint(pt, GeometryMath.AngleToRadian(GradientArrowParent.PositiveAngle), 1000)
                Dim pl As MxDrawPolyline = PolylineUtil.NewPolyline(New MxDrawPoint() {GradientArrowParent.TiltAxis.GetStartPoint, GradientArrowParent.TiltAxis.GetEndPoint}, False)
                pl = PolylineUtil.OfferSet(pl, pt, (TiltAxisLevel - Level) * 1000 / radian)
                ' A new MxDrawLine replaces GradientArrowParent.TiltAxis, so the board loop below
                ' measures against the shifted axis rather than the picked one.
                Dim tiltAxis As MxDrawLine = New MxDrawLine
                tiltAxis.StartPoint = pl.GetStartPoint
                tiltAxis.EndPoint = pl.GetEndPoint
                GradientArrowParent.TiltAxis = tiltAxis
            Else
                pt = GeometryMath.GetCenterPoint(GradientArrowParent.TiltAxis.GetStartPoint, GradientArrowParent.TiltAxis.GetEndPoint)
                pt = GeometryMath.GetExtendPoint(pt, GeometryMath.AngleToRadian(GradientArrowParent.PositiveAngle), -1000)
                Dim pl As MxDrawPolyline = PolylineUtil.NewPolyline(New MxDrawPoint() {GradientArrowParent.TiltAxis.GetStartPoint, GradientArrowParent.TiltAxis.GetEndPoint}, False)
                pl = PolylineUtil.OfferSet(pl, pt, (TiltAxisLevel - Level) * 1000 / radian)
                Dim tiltAxis As MxDrawLine = New MxDrawLine
                tiltAxis.StartPoint = pl.GetStartPoint
                tiltAxis.EndPoint = pl.GetEndPoint
                GradientArrowParent.TiltAxis = tiltAxis
            End If
        Else
            If radian > 0 Then
                pt = GeometryMath.GetCenterPoint(GradientArrowParent.TiltAxis.GetStartPoint, GradientArrowParent.TiltAxis.GetEndPoint)
                pt = GeometryMath.GetExtendPoint(pt, GeometryMath.AngleToRadian(GradientArrowParent.PositiveAngle), -1000)
                Dim pl As MxDrawPolyline = PolylineUtil.NewPolyline(New MxDrawPoint() {GradientArrowParent.TiltAxis.GetStartPoint, GradientArrowParent.TiltAxis.GetEndPoint}, False)
                pl = PolylineUtil.OfferSet(pl, pt, (TiltAxisLevel - Level) * 1000 / radian)
                Dim tiltAxis As MxDrawLine = New MxDrawLine
                tiltAxis.StartPoint = pl.GetStartPoint
                tiltAxis.EndPoint = pl.GetEndPoint
                GradientArrowParent.TiltAxis = tiltAxis
            Else
                pt = GeometryMath.GetCenterPoint(GradientArrowParent.TiltAxis.GetStartPoint, GradientArrowParent.TiltAxis.GetEndPoint)
                pt = GeometryMath.GetExtendPoint(pt, GeometryMath.AngleToRadian(GradientArrowParent.PositiveAngle), 1000)
                Dim pl As MxDrawPolyline = PolylineUtil.NewPolyline(New MxDrawPoint() {GradientArrowParent.TiltAxis.GetStartPoint, GradientArrowParent.TiltAxis.GetEndPoint}, False)
                pl = PolylineUtil.OfferSet(pl, pt, (TiltAxisLevel - Level) * 1000 / radian)
                Dim tiltAxis As MxDrawLine = New MxDrawLine
                tiltAxis.StartPoint = pl.GetStartPoint
                tiltAxis.EndPoint = pl.GetEndPoint
                GradientArrowParent.TiltAxis = tiltAxis
            End If
        End If
        '插入坡度箭头、赋值
        For Each pXSymbleParameter As XSymbleParameter In GradientArrowParent.listXSymbleParameter
            ' Both branches run the same steps and differ only in the class pBoard is assigned to.
            ' A board whose runtime class does not match fails that implicit cast with an
            ' InvalidCastException.
            If BoardType <> Const_Strings.StrCommon_20 Then '筏板
                Dim pBoard As XInstanceRaftFoundationBoard = pXSymbleParameter.pBoard
                Dim pl As MxDrawPolyline = pBoard.GetGeometry
                ' An interior point and its perpendicular foot on the axis define the board's
                ' slope direction, running from the interior toward the axis.
                Dim ptInner As MxDrawPoint = PolylineUtil.GetPolylineInnerPt(pl)        '取得边界线内一点
                Dim twowayPt As MxDrawPoint = GeometryMath.GetPedalPoint(ptInner, GradientArrowParent.TiltAxis.StartPoint, GradientArrowParent.TiltAxis.EndPoint)
                ' If the interior point lies on the axis, the foot would coincide with it and give
                ' no direction. So the foot becomes that point, and the interior point is replaced
                ' by ptArr(1), which GetPedalLine builds from it and the axis direction with
                ' lengths 10 and 10.
                If GeometryMath.IsPointOnLine(ptInner, GradientArrowParent.TiltAxis.StartPoint, GradientArrowParent.TiltAxis.EndPoint, True, 1) Then
                    twowayPt = ptInner
                    Dim ptArr() As MxDrawPoint = GeometryMath.GetPedalLine(ptInner, GeometryMath.GetLineRadian(GradientArrowParent.TiltAxis.StartPoint, GradientArrowParent.TiltAxis.EndPoint), 10, 10)
                    ptInner = ptArr(1)
                Else
                    twowayPt = GeometryMath.GetPedalPoint(ptInner, GradientArrowParent.TiltAxis.StartPoint, GradientArrowParent.TiltAxis.EndPoint)
                End If
                ' The loop sorts boundary crossings of the line through the two points by
                ' direction. A crossing counts as near when the path from it to the interior point
                ' runs along lineAngle, so it lies on the side away from the axis. It counts as
                ' far when the path from the interior point to it runs along lineAngle, toward the
                ' axis. The closest crossing of each kind is kept, using an angle tolerance of 1,
                ' and a kind with no crossing keeps its new MxDrawPoint.
                Dim pts As MxDrawPoints = PolylineUtil.GetIntersectPointWithLine(pl, ptInner, twowayPt, True)
                Dim otherptNear As MxDrawPoint = New MxDrawPoint
                Dim otherptFar As MxDrawPoint = New MxDrawPoint
                Dim distanceFar As Double = Double.MaxValue
                Dim distanceNear As Double = Double.MaxValue
                Dim lineAngle As Double = GeometryMath.GetLineAngle(ptInner, twowayPt)
                For i As Integer = 0 To pts.Count - 1
                    Dim distanct As Double = GeometryMath.CalcDistance(pts.Item(i), ptInner, False)
                    If (GeometryMath.IsSameAngle(GeometryMath.GetLineAngle(pts.Item(i), ptInner), lineAngle, 1) = True) Then
                        '直线1
                        If distanct < distanceNear Then
                            distanceNear = distanct
                            otherptNear = pts.Item(i)
                        End If
                    End If
                    If (GeometryMath.IsSameAngle(GeometryMath.GetLineAngle(ptInner, pts.Item(i)), lineAngle, 1) = True) Then
                        '直线2
                        If distanct < distanceFar Then
                            distanceFar = distanct
                            otherptFar = pts.Item(i)
                        End If
                    End If
                Next
                ' Both arrow ends are inset from the crossings by a tenth of the span between
                ' them; for example, a 5000 span gives insets of 500.
                Dim distance As Double = GeometryMath.CalcDistance(otherptNear, otherptFar, False) * 0.1
                ' A board whose interior-to-axis direction matches PositiveAngle stores the ratio
                ' unchanged, and any other board stores it negated, so boards on opposite sides of
                ' the axis carry opposite signs.
                If GeometryMath.IsSameAngle(GeometryMath.GetLineAngle(ptInner, twowayPt), GradientArrowParent.PositiveAngle, 1) Then
                    pBoard.Radian = radian
                Else
                    pBoard.Radian = -radian
                End If
                ' The sign of Radian decides which crossing the arrow starts from, so ArrowSpt and
                ' ArrowEpt trade ends between the two cases.
                If pBoard.Radian < 0 Then
                    pBoard.ArrowSpt = GeometryMath.GetExtendPoint(otherptNear, otherptFar, -distance)
                    pBoard.ArrowEpt = GeometryMath.GetExtendPoint(otherptFar, otherptNear, -distance)
                Else
                    pBoard.ArrowSpt = GeometryMath.GetExtendPoint(otherptFar, otherptNear, -distance)
                    pBoard.ArrowEpt = GeometryMath.GetExtendPoint(otherptNear, otherptFar, -distance)
                End If
                ' ArrowtoAxis runs from the away-side crossing to the axis foot, and the board
                ' also stores the shifted axis ends and PositiveAngle.
                pBoard.ArrowtoAxisSpt = otherptNear
                pBoard.ArrowtoAxisEpt = twowayPt
                pBoard.PositiveAngle = GradientArrowParent.PositiveAngle
                pBoard.AxisSpt = GradientArrowParent.TiltAxis.GetStartPoint
                pBoard.AxisEpt = GradientArrowParent.TiltAxis.GetEndPoint
                ' The three point fields are all set to one new point, the three levels are set to
                ' zero, and every board this loop touches gets CreateWay 3 and IsRamp True.
                Dim pt1 As New MxDrawPoint
                pBoard.PtFirst = pt1
                pBoard.PtSecond = pt1
                pBoard.PtThird = pt1
                pBoard.LevelFirst = 0
                pBoard.LevelSecond = 0
                pBoard.LevelThird = 0
                pBoard.CreateWay = 3
                pBoard.IsRamp = True
            Else
                ' This branch repeats the steps above through XInstanceBoard, with the same
                ' near/far crossing logic and the same sign rule.
                Dim pBoard As XInstanceBoard = pXSymbleParameter.pBoard
                Dim pl As MxDrawPolyline = pBoard.GetGeometry
                Dim ptInner As MxDrawPoint = PolylineUtil.GetPolylineInnerPt(pl)        '取得边界线内一点
                Dim twowayPt As MxDrawPoint = GeometryMath.GetPedalPoint(ptInner, GradientArrowParent.TiltAxis.StartPoint, GradientArrowParent.TiltAxis.EndPoint)
                If GeometryMath.IsPointOnLine(ptInner, GradientArrowParent.TiltAxis.StartPoint, GradientArrowParent.TiltAxis.EndPoint, True, 1) Then
                    twowayPt = ptInner
                    Dim ptArr() As MxDrawPoint = GeometryMath.GetPedalLine(ptInner, GeometryMath.GetLineRadian(GradientArrowParent.TiltAxis.StartPoint, GradientArrowParent.TiltAxis.EndPoint), 10, 10)
                    ptInner = ptArr(1)
                Else
                    twowayPt = GeometryMath.GetPedalPoint(ptInner, GradientArrowParent.TiltAxis.StartPoint, GradientArrowParent.TiltAxis.EndPoint)
                End If
                Dim pts As MxDrawPoints = PolylineUtil.GetIntersectPointWithLine(pl, ptInner, twowayPt, True)
                Dim otherptNear As MxDrawPoint = New MxDrawPoint
                Dim otherptFar As MxDrawPoint = New MxDrawPoint
                Dim distanceFar As Double = Double.MaxValue
                Dim distanceNear As Double = Double.MaxValue
                Dim lineAngle As Double = GeometryMath.GetLineAngle(ptInner, twowayPt)
                For i As Integer = 0 To pts.Count - 1
                    Dim distanct As Double = GeometryMath.CalcDistance(pts.Item(i), ptInner, False)
                    If (GeometryMath.IsSameAngle(GeometryMath.GetLineAngle(pts.Item(i), ptInner), lineAngle, 1) = True) Then
                        '直线1
                        If distanct < distanceNear Then
                            distanceNear = distanct
                            otherptNear = pts.Item(i)
                        End If
                    End If
                    If (GeometryMath.IsSameAngle(GeometryMath.GetLineAngle(ptInner, pts.Item(i)), lineAngle, 1) = True) Then
                        '直线2
                        If distanct < distanceFar Then
                            distanceFar = distanct
                            otherptFar = pts.Item(i)
                        End If
                    End If
                Next
                Dim distance As Double = GeometryMath.CalcDistance(otherptNear, otherptFar, False) * 0.1
                If GeometryMath.IsSameAngle(GeometryMath.GetLineAngle(ptInner, twowayPt), GradientArrowParent.PositiveAngle, 1) Then
                    pBoard.Radian = radian
                Else
                    pBoard.Radian = -radian
                End If
                If pBoard.Radian < 0 Then
                    pBoard.ArrowSpt = GeometryMath.GetExtendPoint(otherptNear, otherptFar, -distance)
                    pBoard.ArrowEpt = GeometryMath.GetExtendPoint(otherptFar, otherptNear, -distance)
                Else
                    pBoard.ArrowSpt = GeometryMath.GetExtendPoint(otherptFar, otherptNear, -distance)
                    pBoard.ArrowEpt = GeometryMath.GetExtendPoint(otherptNear, otherptFar, -distance)
                End If
                pBoard.ArrowtoAxisSpt = otherptNear
                pBoard.ArrowtoAxisEpt = twowayPt
                pBoard.PositiveAngle = GradientArrowParent.PositiveAngle
                pBoard.AxisSpt = GradientArrowParent.TiltAxis.GetStartPoint
                pBoard.AxisEpt = GradientArrowParent.TiltAxis.GetEndPoint
                Dim pt1 As New MxDrawPoint
                pBoard.PtFirst = pt1
                pBoard.PtSecond = pt1
                pBoard.PtThird = pt1
                pBoard.LevelFirst = 0
                pBoard.LevelSecond = 0
                pBoard.LevelThird = 0
                pBoard.CreateWay = 3
                pBoard.IsRamp = True
            End If
        Next
        ' Cleanup mirrors the reselect handler, and ErasePl again runs before Clear because it
        ' needs the handles still in the list.
        Me.Visible = False
        '执行完后清空变量
        TiltAxisLevel = 0
        radian = 1
        Call ErasePl(GradientArrowParent.listXSymbleParameter)
        GradientArrowParent.listXSymbleParameter.Clear()
        Call EraseXline(GradientArrowParent.baseLineHandle)
        GradientArrowParent.baseLineHandle = ""
        GradientArrowParent.TiltAxis = Nothing
        ' The entered texts reach the shared fields only when the handler gets this far, so an
        ' exception earlier in the handler leaves the previous values in place.
        SlopeFactor = SlopeFactorComboBoxEdit.Text
        SlopeAngle = AngleComboBoxEdit.Text
        Me.Visible = False
        m_DbM.RaiseRecoEnd()
    End Sub
    ''' <summary>
    ''' Text that is neither numeric nor contains an m resets to combo item 5. Empty text is not
    ''' numeric and has no m, so it also takes this first branch.
    ''' </summary>
    Private Sub EdgeElevationComboBoxEdit_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EdgeElevationComboBoxEdit.LostFocus
        If Not IsNumeric(EdgeElevationComboBoxEdit.Text) AndAlso InStr(EdgeElevationComboBoxEdit.Text, "m") = 0 Then
            MsgBox("输入格式错误！请输入纯数值或单位是m的绝对数值，如14000、15.000m", MsgBoxStyle.OkOnly, "提示")
            EdgeElevationComboBoxEdit.SelectedIndex = 5
        Else
            If EdgeElevationComboBoxEdit.Text = vbNullString Then
                MsgBox("‘起始边缘标高’不能为空！请重新输入。", MsgBoxStyle.OkOnly, "提示")
                EdgeElevationComboBoxEdit.SelectedIndex = 5
            End If
        End If
    End Sub

    ''' <summary>
    ''' Key values 13 and 10 are carriage return and line feed. Moving focus to the confirm button
    ''' makes this box's LostFocus check run as soon as Enter is pressed.
    ''' </summary>
    Private Sub EdgeElevationComboBoxEdit_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EdgeElevationComboBoxEdit.KeyUp
        If e.KeyValue = 13 OrElse e.KeyValue = 10 Then
            Me.ActiveControl = Me.SimpleButton2
        End If
    End Sub

    ''' <summary>
    ''' Non-numeric text and zero both reset to item 0. Zero has to be kept from the confirm
    ''' handler, which divides by the ratio when shifting the axis.
    ''' </summary>
    Private Sub SlopeFactorComboBoxEdit_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SlopeFactorComboBoxEdit.LostFocus
        If Not IsNumeric(SlopeFactorComboBoxEdit.Text) Then
            MsgBox("坡率值范围是[0.000, 1.000]之间，请输入正确格式！", MsgBoxStyle.OkOnly, "提示")
            SlopeFactorComboBoxEdit.SelectedIndex = 0
        Else
            If SlopeFactorComboBoxEdit.Text = vbNullString OrElse CDbl(SlopeFactorComboBoxEdit.Text) = 0 Then
                MsgBox("坡率值范围是[0.000, 1.000]之间，请重新输入有效数值。", MsgBoxStyle.OkOnly, "提示")
                SlopeFactorComboBoxEdit.SelectedIndex = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Accepts a plain degree number with or without a trailing d. Any text after the d, or a
    ''' second d, resets to item 2, as do zero and values outside (−90, 90). A valid value is
    ''' rewritten as the number plus d, so 3 becomes 3d, which is the form the confirm handler
    ''' splits.
    ''' </summary>
    Private Sub AngleComboBoxEdit_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AngleComboBoxEdit.LostFocus
        Dim str() As String
        str = Split(AngleComboBoxEdit.Text, "d")
        If (str.Count > 1 AndAlso str(1) <> "") OrElse str.Count > 2 Then
            MsgBox("角度输入格式错误！", MsgBoxStyle.OkOnly, "提示")
            AngleComboBoxEdit.SelectedIndex = 2
        Else
            If Not IsNumeric(str(0)) Then
                MsgBox("角度输入格式错误！", MsgBoxStyle.OkOnly, "提示")
                AngleComboBoxEdit.SelectedIndex = 2
            Else
                If str(0) = vbNullString OrElse CDbl(str(0)) = 0 Then
                    MsgBox("角度值为零，不需要铺坡！", MsgBoxStyle.OkOnly, "提示")
                    AngleComboBoxEdit.SelectedIndex = 2
                Else
                    If CDbl(str(0)) <= -90 OrElse CDbl(str(0)) >= 90 Then
                        MsgBox("角度值应在(-90, 90)之间，请重新输入！", MsgBoxStyle.OkOnly, "提示")
                        AngleComboBoxEdit.SelectedIndex = 2
                    Else
                        AngleComboBoxEdit.Text = str(0) + "d"
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter handling here matches the edge elevation box: the LostFocus check runs before the
    ''' confirm button takes focus.
    ''' </summary>
    Private Sub SlopeFactorComboBoxEdit_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SlopeFactorComboBoxEdit.KeyUp
        If e.KeyValue = 13 OrElse e.KeyValue = 10 Then
            Me.ActiveControl = Me.SimpleButton2
        End If
    End Sub

    ''' <summary>
    ''' The same Enter handling applies here, so the angle check above rewrites or resets the text
    ''' before the confirm button gets focus.
    ''' </summary>
    Private Sub AngleComboBoxEdit_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles AngleComboBoxEdit.KeyUp
        If e.KeyValue = 13 OrElse e.KeyValue = 10 Then
            Me.ActiveControl = Me.SimpleButton2
        End If
    End Sub
End Class
End Namespace
