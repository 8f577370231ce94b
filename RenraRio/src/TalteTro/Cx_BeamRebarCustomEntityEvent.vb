' Supplies the MxDraw custom-entity callbacks for beam rebar annotations. Each annotation entity
' stores a type string, a span index and the handle of its beam in XData; the handlers resolve
' that beam, pick the span, and lay out rebar text, frames, a leader line or a hatched triangle
' beside it. CxCustom_Explode draws through the world-draw object, while CxCustom_getGeomExtents
' repeats the same lookup and geometry and calls bounding-box overloads of DrawSpanRebar and
' DrawZZ, so the reported extents follow the drawing only while each pair is kept in step.
' Placement comes from GetTextPt, which offsets a segment of the span line sideways and then
' positions text along it; GetTextHandle stacks lines outward by advancing that offset, and
' GetTextAndBound frames a single label. Span ends are first moved onto support profiles by
' GetNewPointByZz or GetNewPointByZzCenter, and the grip, snap, move and transform callbacks do
' nothing.
Imports AxMxDrawXLib
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxGraphic
Imports RenraRio.XDbInstance
Imports RenraRio.XDbSymble
Imports MxDrawXLib

Namespace TalteTro
    ''' <summary>
    ''' 梁钢筋自定义实体
    ''' </summary>
    Friend Class Cx_BeamRebarCustomEntityEvent '线构件
        Inherits BaseCxCustomEntityEvent

        ''' <summary>
        ''' Only forwards both arguments to BaseCxCustomEntityEvent; this class declares no fields
        ''' of its own, so every handler recomputes its layout from the entity's XData and the beam
        ''' it points to.
        ''' </summary>
        Public Sub New(mDbm As DbManager, cadobj As AxMxDrawX)
            MyBase.New(mDbm, cadobj)
        End Sub

        ''' <summary>
        ''' Draws one annotation entity when the control explodes it. The entity's XData gives the
        ''' annotation type, the 1-based span index and the beam handle; the beam is rebuilt with
        ''' CreateAttrBase, and the span's position, section and rebar strings drive the drawing.
        ''' beamGJUp and beamGJDown become hatched triangles through DrawZZ, the span-rebar types go
        ''' to DrawSpanRebar, and beamConstructRebar is laid out inline as a framed text stack with
        ''' a leader back to the span.
        ''' </summary>
        Public Overrides Sub CxCustom_Explode(cusEntity As MxDrawCustomEntity, e As _DMxDrawXEvents_CustomEntity_ExplodeEvent)
            ' Returns before reading any XData when the manager has no MxDraw control;
            ' CxCustom_getGeomExtents makes no such check, so extents are still computed in that
            ' case.
            If mDbm.MxDraw Is Nothing Then Return '不在控件环境下
            Dim mxdraw As MxDrawWorldDraw = e.pDraw
            Dim sTypeName As String = cusEntity.GetString(CxDefine.BeamRebarTypeXData)
            If sTypeName = String.Empty Then Return '这是区分其他实体
            ' The beam is found through the handle stored in XData. A missing handle, a handle
            ' that no longer resolves, or an entity that CreateAttrBase does not turn into an
            ' XInstanceBaseBeam each end the call with nothing drawn, so a stale annotation simply
            ' disappears.
            Dim sBeamHandle As String = cusEntity.GetString(CxDefine.XBaseComponentToXIndex)
            If String.IsNullOrEmpty(sBeamHandle) Then Return
            Dim objBase As Object = CadObj.HandleToObject(sBeamHandle)
            If objBase Is Nothing Then Return
            Dim mEntity As MxDrawEntity = objBase
            ' CreateAttrBase rebuilds the beam's attribute object from the CAD entity on every
            ' event; nothing is cached between calls in this class.
            Dim XInsAttr As XInstance = XElementCreate.CreateAttrBase(CadObj, mEntity)
            If TypeOf XInsAttr Is XInstanceBaseBeam = False Then Return

            Dim XInsBeam As XInstanceBaseBeam = XInsAttr
            ' GetOrientation(True) supplies the text rotation in degrees; Double.MaxValue is
            ' treated as having no usable orientation and stops drawing.
            Dim dOrientation = XInsBeam.GetOrientation(True)
            If dOrientation = Double.MaxValue Then Return
            ' A tolerance of 0.5 degrees is used: 269.7 becomes 90, while 268 passes through
            ' unchanged.
            If Math.Abs(dOrientation - 270) < 0.5 Then
                dOrientation = 90 '上反向
            End If
            ' The stored span index is 1-based, as GetSpan below is called with spanIndex - 1; an
            ' index greater than SpanCount returns early.
            Dim spanIndex As Integer = cusEntity.GetLong(CxDefine.BeamRebarSpanIndexXData)
            If spanIndex > XInsBeam.SpanCount Then Return

            Dim xSpan As XInstanceBaseBeamSpan = XInsBeam.GetSpan(spanIndex - 1) '获取当前跨的矩形截面的宽和高
            If xSpan Is Nothing Then Return
            ' A zero in-situ width or height means the span keeps the beam's own section, so the
            ' beam value is used. The resulting pair is later compared with the beam section to
            ' decide whether a "w×h" line is shown.
            Dim width As Double = xSpan.SituWidth
            If width = 0 Then width = XInsBeam.Width
            Dim height As Double = xSpan.SituHeight
            If height = 0 Then height = XInsBeam.Height

            ' Mirroring is decided from the first span, not the current one, so all spans of one
            ' beam flip together. A first span within 1 unit of vertical is mirrored when it runs
            ' downward (start y above end y); otherwise it is mirrored when it runs right to left,
            ' e.g. from (5000,0) to (0,0).
            Dim isMirror As Boolean = False
            Dim spanFirst As XInstanceBaseBeamSpan = XInsBeam.GetSpan(0)
            Dim startPtFirst As MxDrawPoint = spanFirst.StartPt
            Dim endPtFirst As MxDrawPoint = spanFirst.EndPt
            If Math.Abs(startPtFirst.x - endPtFirst.x) < 1 Then
                If startPtFirst.y > endPtFirst.y Then
                    isMirror = True
                End If
            Else
                If startPtFirst.x > endPtFirst.x Then
                    isMirror = True
                End If
            End If

            ' beamGJUp anchors DrawZZ's triangle at the span start (isEnd False) and beamGJDown at
            ' the span end (isEnd True); the mirror flag decides which side of the span the
            ' triangle is built on.
            If sTypeName = CxDefine.beamGJUp Then
                DrawZZ(mxdraw, xSpan, dOrientation, False, isMirror)
            ElseIf sTypeName = CxDefine.beamGJDown Then
                DrawZZ(mxdraw, xSpan, dOrientation, True, isMirror)
            ElseIf sTypeName = CxDefine.beamHExtend Or sTypeName = CxDefine.beamBL Or sTypeName = CxDefine.beamSL Or sTypeName = CxDefine.beamEE Or sTypeName = CxDefine.beamEELX Then
                '画跨钢筋
                DrawSpanRebar(mxdraw, xSpan, width, height, dOrientation, sTypeName, XInsBeam.ComponentType, isMirror)
            ElseIf sTypeName = CxDefine.beamConstructRebar Then
                '构件内钢筋
                Dim XSymbleBeam As XSymbleBaseBeam = XInsBeam.GetXSymble
                ' The construct-rebar stack is drawn only while IsCEShowBeamRebarEdit is set; the
                ' span-rebar labels in DrawSpanRebar use the same gate, apart from the span
                ' number.
                If m_DbM.IsFormOpen.IsCEShowBeamRebarEdit = False Then Return
                ' Spans with a non-zero bulge get no stack, as the layout below works only on the
                ' straight line between StartPt and EndPt.
                If xSpan.Bulge <> 0 Then Return
                Dim startPt As MxDrawPoint = xSpan.StartPt
                Dim endPt As MxDrawPoint = xSpan.EndPt

                ' When mirrored, the rotation turns by 180 degrees and the endpoints swap, so text
                ' reads the other way and offsets land on the opposite side. Rotation wraps only
                ' above 360: 200 becomes 20, while exactly 180 gives 360 unchanged.
                If isMirror Then
                    dOrientation += 180
                    If dOrientation > 360 Then
                        dOrientation -= 360
                    End If
                    Dim temp As MxDrawPoint = startPt
                    startPt = endPt
                    endPt = temp
                End If
                ' dLength is a third of the span length; newEndPt and newStartPt come from
                ' GetExtendPoint with -2*dLength and -dLength, so a 6000-long span gives dLength
                ' 2000 and distances of -4000 and -2000. In the layout calls below newEndPt is
                ' passed as the start argument and newStartPt as the end argument.
                Dim dLength As Double = startPt.DistanceTo(endPt) / 3
                Dim newEndPt As MxDrawPoint = GeometryMath.GetExtendPoint(startPt, endPt, -2 * dLength)
                Dim newStartPt As MxDrawPoint = GeometryMath.GetExtendPoint(startPt, endPt, -dLength)

                Dim strJZ As String = ""
                Dim top As Double = 0 '标头
                Dim countration As Integer = 0
                ' For a frame beam the top label comes from the instance's LevelOffset, which
                ' requires XInsBeam to be an XInstanceBeam at run time; countration stays 0 on
                ' this path, so the stack is not lifted.
                If XSymbleBeam.ComponentType = XComponentDefine.beamType Then
                    Dim XInsBeamVar As XInstanceBeam = XInsBeam
                    top = XInsBeamVar.LevelOffset '顶标高
                    If XSymbleBeam.JzUp = "" AndAlso XSymbleBeam.JzDown = "" Then
                        strJZ = ""
                    Else
                        ' With JzDown empty only JzUp is shown; otherwise both are joined as
                        ' "JzUp/JzDown". If only JzUp is empty the text begins with the slash,
                        ' e.g. "/X".
                        If XSymbleBeam.JzDown = "" Then
                            strJZ = XSymbleBeam.JzUp
                        Else
                            strJZ = XSymbleBeam.JzUp + "/" + XSymbleBeam.JzDown
                        End If
                    End If
                Else
                    '判断构件剖面与默认的不一样的时候，要多加一行
                    If xSpan.LevelOffset <> 0 Then countration += 1
                    ' For other component types countration counts the lines that DrawSpanRebar's
                    ' foundation-beam beamEELX branch stacks on the same isUp side: non-zero
                    ' LevelOffset, a changed section, and non-empty Sidesteel, Hooppj and
                    ' Bottomsteel.
                    If width <> xSpan.mXInstanceBaseBeam.Width OrElse height <> xSpan.mXInstanceBaseBeam.Height Then countration += 1
                    If xSpan.Sidesteel <> "" Then countration += 1
                    If xSpan.Hooppj <> "" Then countration += 1
                    If xSpan.Bottomsteel <> "" Then countration += 1
                    ' One is taken off a non-zero count, so the stack is lifted by one line per
                    ' entry beyond the first: a span with LevelOffset and Sidesteel set counts 2,
                    ' becomes 1, and extendExtra becomes one RebarTextHeigh + 20.
                    If countration <> 0 Then countration -= 1
                    ' This branch requires the beam to be an XInstanceFoundationBeam; its TopLevel
                    ' replaces LevelOffset as the top label.
                    Dim XInsFoundationBeam As XInstanceFoundationBeam = XInsBeam
                    top = XInsFoundationBeam.TopLevel
                    If XSymbleBeam.JzUp = "" AndAlso XSymbleBeam.JzDown = "" Then
                        strJZ = ""
                    Else
                        ' The order is reversed from the frame-beam case: JzDown comes first, and
                        ' with only JzDown empty the text begins with the slash.
                        If XSymbleBeam.JzUp = "" Then
                            strJZ = XSymbleBeam.JzDown
                        Else
                            strJZ = XSymbleBeam.JzDown + "/" + XSymbleBeam.JzUp
                        End If
                    End If
                End If

                ' Lines are stacked in list order, starting nearest the span: top level (only if
                ' non-zero), side steel, level string, hoop, then the symbol's full name. Empty
                ' strings stay in the list, but GetTextHandle skips them without advancing the
                ' offset, so they leave no gap.
                Dim lstText As New List(Of String)
                ' A zero top level adds no line; any other value is converted to text as it is
                ' added to the string list.
                If top <> 0 Then lstText.Add(top)
                lstText.Add(XSymbleBeam.Sidesteel) '侧边钢筋
                lstText.Add(strJZ) '标高
                lstText.Add(XSymbleBeam.Hooppj)
                lstText.Add(XInsBeam.GetXSymble.FullName)
                '找出最大宽度
                Dim totalMaxWidth As Double = 0
                ' totalMaxWidth is the widest measured line. It is passed to GetTextHandle as
                ' disMax with isJz True, so every line is positioned as if it had this width and
                ' all lines share one position along the span.
                For Each item As String In lstText
                    Dim textWidth As Double = GetTextWidth(item)
                    If textWidth > totalMaxWidth Then totalMaxWidth = textWidth
                Next

                Dim lstText_ZZLeftE As New List(Of MxDrawEntity)
                '向上平移
                Dim extendExtra As Integer = (m_DbM.SystemDb.SystemConfig.RebarTextHeigh + 20) * countration
                ' The first line sits width + 200 out from the span segment and each non-empty
                ' line adds RebarTextHeigh + 20: with width 300, RebarTextHeigh 250, no extra and
                ' four non-empty lines, the lines sit at 500, 770, 1040 and 1310, leaving
                ' extendValueNow at 1580.
                Dim extendValueNow As Double = width + 200 + extendExtra
                For Each item As String In lstText
                    GetTextHandle(newEndPt, newStartPt, True, dOrientation, item, totalMaxWidth, True, XInsBeam.ComponentType, extendValueNow, lstText_ZZLeftE)
                Next

                ' Texts are drawn before the frame and the leader.
                For Each ent As MxDrawEntity In lstText_ZZLeftE
                    mxdraw.DrawEntity(ent)
                Next

                ' The frame runs from the first line's offset to extendValueNow - 20 (1560 in the
                ' example above). Both points use totalMaxWidth, so they share a position along
                ' the span and the line between them crosses it.
                Dim ptStartPL As MxDrawPoint = GetTextPt(newEndPt, newStartPt, width + 200 + extendExtra, totalMaxWidth, True, 0, XInsBeam.ComponentType)
                Dim ptEndPL As MxDrawPoint = GetTextPt(newEndPt, newStartPt, extendValueNow - 20, totalMaxWidth, True, 0, XInsBeam.ComponentType)
                ' GetLineBoundPoints widens that crossing line by totalMaxWidth on one side into a
                ' rectangle covering the text column; ScalePolyline with 20 then adjusts it before
                ' drawing.
                Dim pts As MxDrawPoints = GeometryMath.GetLineBoundPoints(ptStartPL, ptEndPL, 0, 0, totalMaxWidth, 0) '获取矩形的四个点坐标
                Dim polyPL As MxDrawPolyline = PolylineUtil.NewPolyline(pts, True)
                polyPL = PolylineUtil.ScalePolyline(polyPL, 20)
                ' Frames and leaders in this class are all drawn with lineweight mcLnWt030.
                polyPL.Lineweight = MCAD_LWEIGHT.mcLnWt030
                mxdraw.DrawEntity(polyPL)

                ' Vertex 3 of the frame starts the leader; GetPedalPoint drops it perpendicularly
                ' onto the line through startPt and endPt, and the line between the two ties the
                ' stack back to the beam. A missing vertex or a failed line construction only
                ' omits the leader.
                Dim ptZZ As MxDrawPoint = polyPL.GetPointAt(3)
                If ptZZ IsNot Nothing Then
                    Dim ptCh As MxDrawPoint = GeometryMath.GetPedalPoint(ptZZ.x, ptZZ.y, startPt.x, startPt.y, endPt.x, endPt.y)
                    Dim line As MxDrawLine = GraphicConstruct.ConstructLine(ptZZ, ptCh)
                    If line IsNot Nothing Then
                        line.Lineweight = MCAD_LWEIGHT.mcLnWt030
                        mxdraw.DrawEntity(line)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' 钢筋图形实体
        ''' </summary>
        Private Sub DrawSpanRebar(pDraw As MxDrawWorldDraw, pSpan As XInstanceBaseBeamSpan, w As Double, h As Double, pTextRotation As Double, pRebarName As String, pType As String, isMirror As Boolean)
            ' Draws one span-level label selected by pRebarName; spans with a non-zero bulge are
            ' skipped. The bounding-box overload further down repeats every case and must change
            ' with it, since the control sizes the entity from that copy.
            If pSpan.Bulge <> 0 Then Return
            Dim startPt As MxDrawPoint = pSpan.StartPt
            Dim endPt As MxDrawPoint = pSpan.EndPt

            '处理柱子精细支座，获取新的起点
            GetNewPointByZz(pSpan, startPt, endPt)

            ' The endpoints have already been moved onto the support faces by GetNewPointByZz; the
            ' mirror step then swaps them and turns the text by 180 degrees, with the same wrap
            ' rule as the construct-rebar layout.
            If isMirror Then
                pTextRotation += 180
                If pTextRotation > 360 Then
                    pTextRotation -= 360
                End If
                Dim temp As MxDrawPoint = startPt
                startPt = endPt
                endPt = temp
            End If
            ' The same thirds split as in CxCustom_Explode, but taken from the trimmed endpoints,
            ' so these labels sit relative to the clear span between supports.
            Dim dLength As Double = startPt.DistanceTo(endPt) / 3
            Dim newEndPt As MxDrawPoint = GeometryMath.GetExtendPoint(startPt, endPt, -2 * dLength)
            Dim newStartPt As MxDrawPoint = GeometryMath.GetExtendPoint(startPt, endPt, -dLength)

            Select Case pRebarName
                Case CxDefine.beamHExtend '上通长筋
                    '画跨数
                    Dim midPt As MxDrawPoint = GeometryMath.GetCenterPoint(newStartPt, newEndPt)
                    ' The span number is created at text height 300 at midPt, then moved so that
                    ' its own centre, rather than its insertion point, lands on the midpoint
                    ' between the two third points. It is drawn regardless of
                    ' IsCEShowBeamRebarEdit.
                    Dim textspan As MxDrawText = GraphicConstruct.ConstructText(pSpan.spanNumName, midPt, pTextRotation, 300)
                    '移动文字位置
                    Dim textCenterPt As MxDrawPoint = GraphicParameter.GetTextCenterPt(textspan)
                    textspan.Move(textCenterPt, midPt)
                    pDraw.DrawEntity(textspan)
                Case CxDefine.beamBL '标头
                    If m_DbM.IsFormOpen.IsCEShowBeamRebarEdit = False Then Return
                    Dim listEntity As New List(Of MxDrawEntity)
                    ' After a mirror swap the span's original start is endPt, so the head label
                    ' uses the segment from newStartPt to endPt with right alignment (2);
                    ' unmirrored it uses startPt to newEndPt with left alignment (1). Either way
                    ' the segment reaches the span's original start.
                    If isMirror Then
                        GetTextAndBound(newStartPt, endPt, pTextRotation, pSpan.Leftsteel, w, 2, pType, listEntity)
                    Else
                        GetTextAndBound(startPt, newEndPt, pTextRotation, pSpan.Leftsteel, w, 1, pType, listEntity)
                    End If
                    For Each entItem In listEntity
                        pDraw.DrawEntity(entItem)
                    Next
                Case CxDefine.beamEE '标尾
                    If m_DbM.IsFormOpen.IsCEShowBeamRebarEdit = False Then Return
                    Dim listEntity As New List(Of MxDrawEntity)
                    ' The tail label is the reverse of the head label: the segment that reaches
                    ' the span's original end, with left alignment when mirrored and right
                    ' alignment otherwise.
                    If isMirror Then
                        GetTextAndBound(startPt, newEndPt, pTextRotation, pSpan.Rightsteel, w, 1, pType, listEntity)
                    Else
                        GetTextAndBound(newStartPt, endPt, pTextRotation, pSpan.Rightsteel, w, 2, pType, listEntity)
                    End If
                    For Each entItem In listEntity
                        pDraw.DrawEntity(entItem)
                    Next
                Case CxDefine.beamSL '中间筋
                    If m_DbM.IsFormOpen.IsCEShowBeamRebarEdit = False Then Return
                    Dim listEntity As New List(Of MxDrawEntity)
                    ' The middle label is centred (alignment 0) on the segment between the two
                    ' third points.
                    GetTextAndBound(newEndPt, newStartPt, pTextRotation, pSpan.Centersteel, w, 0, pType, listEntity)
                    For Each entItem In listEntity
                        pDraw.DrawEntity(entItem)
                    Next
                Case CxDefine.beamEELX
                    If m_DbM.IsFormOpen.IsCEShowBeamRebarEdit = False Then Return
                    If pType = XComponentDefine.beamType Then '框架梁样式
                        Dim listEntity As New List(Of MxDrawEntity)
                        '先处理下面的
                        Dim distance As Double = w / 2 + m_DbM.SystemDb.SystemConfig.RebarTextHeigh * 2
                        GetTextHandle(newEndPt, newStartPt, False, pTextRotation, pSpan.Bottomsteel, 0, False, pType, distance, listEntity)
                        '箍筋
                        GetTextHandle(newEndPt, newStartPt, False, pTextRotation, pSpan.Hooppj, 0, False, pType, distance, listEntity)
                        GetTextHandle(newEndPt, newStartPt, False, pTextRotation, pSpan.Sidesteel, 0, False, pType, distance, listEntity)
                        '判断是否剖面样式有修改，如无修改，则不出现，如有修改，则要显示
                        If w <> pSpan.mXInstanceBaseBeam.Width OrElse h <> pSpan.mXInstanceBaseBeam.Height Then
                            ' The "w×h" line appears only when w or h differs from the beam's
                            ' section, that is when the span carries its own non-zero SituWidth or
                            ' SituHeight of another size.
                            GetTextHandle(newEndPt, newStartPt, False, pTextRotation, w & "×" & h, 0, False, pType, distance, listEntity)
                        End If
                        If pSpan.LevelOffset <> 0 Then
                            GetTextHandle(newEndPt, newStartPt, False, pTextRotation, pSpan.LevelOffset, 0, False, pType, distance, listEntity)
                        End If
                        '求取最大值
                        Dim textMaxWidth As Double = 0
                        ' Every entry in listEntity here comes from GetTextHandle and is an
                        ' MxDrawText, so the loop can type its variable as text; the widest one
                        ' sets the frame's width.
                        For Each txt As MxDrawText In listEntity
                            Dim disAble As Double = GraphicParameter.GetTextLength(txt)
                            If disAble > textMaxWidth Then textMaxWidth = disAble
                        Next
                        ' When no line was added, a placeholder frame 2·RebarTextHeigh wide is
                        ' drawn, unscaled, from w/2 + RebarTextHeigh to w/2 + 2·RebarTextHeigh +
                        ' 20, so the span still shows where these labels go.
                        If textMaxWidth = 0 Then
                            textMaxWidth = m_DbM.SystemDb.SystemConfig.RebarTextHeigh * 2
                            Dim textMidPt As MxDrawPoint = GetTextPt(newEndPt, newStartPt, w / 2 + m_DbM.SystemDb.SystemConfig.RebarTextHeigh, textMaxWidth, False, 0, pType)
                            Dim textEndPt As MxDrawPoint = GetTextPt(newEndPt, newStartPt, w / 2 + m_DbM.SystemDb.SystemConfig.RebarTextHeigh + m_DbM.SystemDb.SystemConfig.RebarTextHeigh + 20, textMaxWidth, False, 0, pType)
                            Dim pts As MxDrawPoints = GeometryMath.GetLineBoundPoints(textMidPt, textEndPt, textMaxWidth, 0, 0, 0) '获取矩形的四个点坐标
                            Dim polyPL As MxDrawPolyline = PolylineUtil.NewPolyline(pts, True)
                            For Each entItem In listEntity
                                pDraw.DrawEntity(entItem)
                            Next
                            polyPL.Lineweight = MCAD_LWEIGHT.mcLnWt030
                            pDraw.DrawEntity(polyPL)

                        Else
                            ' Otherwise the frame spans w/2 + RebarTextHeigh to distance -
                            ' RebarTextHeigh - 20. With w 300 and RebarTextHeigh 250, two lines
                            ' move distance from 650 to 1190, so the frame covers 400 to 920
                            ' before being scaled by 20.
                            Dim textMidPt As MxDrawPoint = GetTextPt(newEndPt, newStartPt, w / 2 + m_DbM.SystemDb.SystemConfig.RebarTextHeigh, textMaxWidth, False, 0, pType)
                            Dim textEndPt As MxDrawPoint = GetTextPt(newEndPt, newStartPt, distance - m_DbM.SystemDb.SystemConfig.RebarTextHeigh - 20, textMaxWidth, False, 0, pType)
                            Dim pts As MxDrawPoints = GeometryMath.GetLineBoundPoints(textMidPt, textEndPt, textMaxWidth, 0, 0, 0) '获取矩形的四个点坐标
                            Dim polyPL As MxDrawPolyline = PolylineUtil.NewPolyline(pts, True)
                            polyPL = PolylineUtil.ScalePolyline(polyPL, 20)
                            For Each entItem In listEntity
                                pDraw.DrawEntity(entItem)
                            Next
                            polyPL.Lineweight = MCAD_LWEIGHT.mcLnWt030
                            pDraw.DrawEntity(polyPL)
                        End If
                    ElseIf pType = XComponentDefine.foundationBeamType Then '基础梁样式
                        Dim listEntity As New List(Of MxDrawEntity)
                        ' Foundation-beam lines go on the isUp side, starting at w/2 +
                        ' RebarTextHeigh, in the order level offset, section, side, hoop, bottom;
                        ' this is the stack that countration in the construct-rebar layout counts.
                        Dim distance As Double = w / 2 + m_DbM.SystemDb.SystemConfig.RebarTextHeigh
                        '标高
                        If pSpan.LevelOffset <> 0 Then
                            GetTextHandle(newEndPt, newStartPt, True, pTextRotation, pSpan.LevelOffset, 0, False, pType, distance, listEntity)
                        End If
                        '判断是否剖面样式有修改，如无修改，则不出现，如有修改，则要显示
                        If w <> pSpan.mXInstanceBaseBeam.Width OrElse h <> pSpan.mXInstanceBaseBeam.Height Then
                            GetTextHandle(newEndPt, newStartPt, True, pTextRotation, w & "×" & h, 0, False, pType, distance, listEntity)
                        End If

                        GetTextHandle(newEndPt, newStartPt, True, pTextRotation, pSpan.Sidesteel, 0, False, pType, distance, listEntity)
                        '箍筋
                        GetTextHandle(newEndPt, newStartPt, True, pTextRotation, pSpan.Hooppj, 0, False, pType, distance, listEntity)
                        '底部钢筋
                        GetTextHandle(newEndPt, newStartPt, True, pTextRotation, pSpan.Bottomsteel, 0, False, pType, distance, listEntity)
                        '注意宽度根据文字的大小来决定,但是需要为矩形的一边
                        '求取最大值
                        Dim textMaxWidth As Double = 0
                        For Each txt As MxDrawText In listEntity
                            Dim disAble As Double = GraphicParameter.GetTextLength(txt)
                            If disAble > textMaxWidth Then textMaxWidth = disAble
                        Next
                        If textMaxWidth = 0 Then
                            textMaxWidth = m_DbM.SystemDb.SystemConfig.RebarTextHeigh * 2
                            ' The placeholder here spans w/2 + RebarTextHeigh to w/2 +
                            ' 2·RebarTextHeigh, without the extra 20 of the frame-beam
                            ' placeholder, and takes its width from GetLineBoundPoints' fifth
                            ' argument.
                            Dim textMidPt As MxDrawPoint = GetTextPt(newEndPt, newStartPt, w / 2 + m_DbM.SystemDb.SystemConfig.RebarTextHeigh, textMaxWidth, True, 0, pType)
                            Dim textEndPt As MxDrawPoint = GetTextPt(newEndPt, newStartPt, w / 2 + m_DbM.SystemDb.SystemConfig.RebarTextHeigh + m_DbM.SystemDb.SystemConfig.RebarTextHeigh, textMaxWidth, True, 0, pType)
                            Dim pts As MxDrawPoints = GeometryMath.GetLineBoundPoints(textMidPt, textEndPt, 0, 0, textMaxWidth, 0) '获取矩形的四个点坐标
                            Dim polyPL As MxDrawPolyline = PolylineUtil.NewPolyline(pts, True)
                            For Each entItem In listEntity
                                pDraw.DrawEntity(entItem)
                            Next
                            polyPL.Lineweight = MCAD_LWEIGHT.mcLnWt030
                            pDraw.DrawEntity(polyPL)

                        Else
                            Dim textMidPt As MxDrawPoint = GetTextPt(newEndPt, newStartPt, w / 2 + m_DbM.SystemDb.SystemConfig.RebarTextHeigh, textMaxWidth, True, 0, pType)
                            ' The frame ends at distance - 20, that is 20 short of where a next
                            ' line would start: with w 300, RebarTextHeigh 250 and three lines,
                            ' distance grows from 400 to 1210 and the frame covers 400 to 1190.
                            Dim textEndPt As MxDrawPoint = GetTextPt(newEndPt, newStartPt, distance - 20, textMaxWidth, True, 0, pType)
                            Dim pts As MxDrawPoints = GeometryMath.GetLineBoundPoints(textMidPt, textEndPt, 0, 0, textMaxWidth, 0) '获取矩形的四个点坐标
                            Dim polyPL As MxDrawPolyline = PolylineUtil.NewPolyline(pts, True)
                            polyPL = PolylineUtil.ScalePolyline(polyPL, 20)
                            For Each entItem In listEntity
                                pDraw.DrawEntity(entItem)
                            Next
                            polyPL.Lineweight = MCAD_LWEIGHT.mcLnWt030
                            pDraw.DrawEntity(polyPL)
                        End If
                    End If
                ' Other type names draw nothing.
                Case Else
            End Select
        End Sub

        ''' <summary>
        ''' 获取标头，标尾，中间钢筋的标注 
        ''' </summary>
        ''' <param name="isCenter">是否是中间,0=居中，1=左，2=右</param>
        ''' <param name="pType">框架梁或者基础梁</param>
        Private Sub GetTextAndBound(startPt As MxDrawPoint, endPt As MxDrawPoint, pTextRotation As Double, str As String, extendValue As Double, isCenter As Integer, pType As String, ByRef listEntity As List(Of MxDrawEntity))
            ' Adds one label and its frame to listEntity, text first and frame last; an empty
            ' string adds a placeholder frame alone. The bounding-box overload of DrawSpanRebar
            ' reads the last entry as the frame, so that order must hold, and pType must be one of
            ' the two beam types for anything to be added.
            If str = String.Empty Then
                '这是为空的默认框
                If pType = XComponentDefine.beamType Then
                    ' The placeholder frame is 2·RebarTextHeigh wide and spans offsets extendValue
                    ' - 20 to extendValue + RebarTextHeigh + 20, on the isUp side for frame beams.
                    Dim textMidPt As MxDrawPoint = GetTextPt(startPt, endPt, extendValue - 20, m_DbM.SystemDb.SystemConfig.RebarTextHeigh * 2, True, isCenter, pType)
                    Dim textEndPt As MxDrawPoint = GetTextPt(startPt, endPt, extendValue + m_DbM.SystemDb.SystemConfig.RebarTextHeigh + 20, m_DbM.SystemDb.SystemConfig.RebarTextHeigh * 2, True, isCenter, pType)
                    Dim pts As MxDrawPoints = GeometryMath.GetLineBoundPoints(textEndPt, textMidPt, m_DbM.SystemDb.SystemConfig.RebarTextHeigh * 2, 0, 0, 0) '获取矩形的四个点坐标
                    Dim polyPL As MxDrawPolyline = PolylineUtil.NewPolyline(pts, True)
                    polyPL.Lineweight = MCAD_LWEIGHT.mcLnWt030
                    listEntity.Add(polyPL)
                ElseIf pType = XComponentDefine.foundationBeamType Then
                    ' Foundation beams place the placeholder on the other side and pass its width
                    ' as the fifth argument of GetLineBoundPoints instead of the third.
                    Dim textMidPt As MxDrawPoint = GetTextPt(startPt, endPt, extendValue - 20, m_DbM.SystemDb.SystemConfig.RebarTextHeigh * 2, False, isCenter, pType)
                    Dim textEndPt As MxDrawPoint = GetTextPt(startPt, endPt, extendValue + m_DbM.SystemDb.SystemConfig.RebarTextHeigh + 20, m_DbM.SystemDb.SystemConfig.RebarTextHeigh * 2, False, isCenter, pType)
                    Dim pts As MxDrawPoints = GeometryMath.GetLineBoundPoints(textEndPt, textMidPt, 0, 0, m_DbM.SystemDb.SystemConfig.RebarTextHeigh * 2, 0) '获取矩形的四个点坐标
                    Dim polyPL As MxDrawPolyline = PolylineUtil.NewPolyline(pts, True)
                    polyPL.Lineweight = MCAD_LWEIGHT.mcLnWt030
                    listEntity.Add(polyPL)
                Else
                End If
            Else
                If pType = XComponentDefine.beamType Then
                    ' Frame-beam labels sit at extendValue with the requested alignment; the frame
                    ' is built from the text's own bound points and scaled by 20, so it follows
                    ' the text's rotation.
                    Dim textWidth As Double = GetTextWidth(str)
                    Dim ptGJT As MxDrawPoint = GetTextPt(startPt, endPt, extendValue, textWidth, True, isCenter, pType)
                    Dim txt As MxDrawText = GraphicConstruct.ConstructText(str, ptGJT, pTextRotation, m_DbM.SystemDb.SystemConfig.RebarTextHeigh)
                    Dim pts As MxDrawPoint() = GraphicParameter.GetTextBoundPts(txt)
                    Dim polyPL As MxDrawPolyline = PolylineUtil.NewPolyline(pts, True)
                    polyPL = PolylineUtil.ScalePolyline(polyPL, 20)
                    listEntity.Add(txt)
                    polyPL.Lineweight = MCAD_LWEIGHT.mcLnWt030
                    listEntity.Add(polyPL)
                ElseIf pType = XComponentDefine.foundationBeamType Then
                    Dim textWidth As Double = GetTextWidth(str)
                    ' Foundation-beam labels are pushed one RebarTextHeigh further out than
                    ' frame-beam labels and placed on the isUp False side.
                    Dim ptGJT As MxDrawPoint = GetTextPt(startPt, endPt, extendValue + m_DbM.SystemDb.SystemConfig.RebarTextHeigh, textWidth, False, isCenter, pType)
                    Dim txt As MxDrawText = GraphicConstruct.ConstructText(str, ptGJT, pTextRotation, m_DbM.SystemDb.SystemConfig.RebarTextHeigh)
                    Dim pts As MxDrawPoint() = GraphicParameter.GetTextBoundPts(txt)
                    Dim polyPL As MxDrawPolyline = PolylineUtil.NewPolyline(pts, True)
                    polyPL = PolylineUtil.ScalePolyline(polyPL, 20)
                    listEntity.Add(txt)
                    polyPL.Lineweight = MCAD_LWEIGHT.mcLnWt030
                    listEntity.Add(polyPL)
                Else
                End If
            End If
        End Sub

        ''' <summary>
        ''' Adds one stacked text line and advances the shared offset. An empty string adds nothing
        ''' and leaves extendValue unchanged. With isJz True the line is placed using disMax rather
        ''' than its own width, giving every line of a stack the same position along the span;
        ''' otherwise it is centred by its own measured width. Each added line moves extendValue out
        ''' by RebarTextHeigh + 20, e.g. from 500 to 770 for a height of 250.
        ''' </summary>
        Private Sub GetTextHandle(startPt As MxDrawPoint, endPt As MxDrawPoint, isUp As Boolean, pTextRotation As Double, str As String, disMax As Double, isJz As Boolean, pType As String, ByRef extendValue As Double, ByRef listText As List(Of MxDrawEntity))
            If str <> String.Empty Then
                Dim textWidth As Double
                If isJz Then
                    textWidth = disMax
                Else
                    textWidth = GetTextWidth(str)
                End If
                Dim ptGJT As MxDrawPoint = GetTextPt(startPt, endPt, extendValue, textWidth, isUp, 0, pType)
                Dim txt As MxDrawText = GraphicConstruct.ConstructText(str, ptGJT, pTextRotation, m_DbM.SystemDb.SystemConfig.RebarTextHeigh)
                listText.Add(txt)
                extendValue += (m_DbM.SystemDb.SystemConfig.RebarTextHeigh + 20)
            End If
        End Sub

        ''' <summary>
        ''' 获取字符串的宽度
        ''' </summary>
        Private Function GetTextWidth(str As String) As Double
            ' Measures by building a throwaway text at the origin with rotation 0 and the
            ' configured rebar text height, so the result is the unrotated length used for all
            ' label sizing; an empty string returns 0 without creating text.
            If str = String.Empty Then Return 0
            Dim pt As MxDrawPoint = New MxDrawPointClass
            pt.x = 0
            pt.y = 0
            Dim txt As MxDrawText = GraphicConstruct.ConstructText(str, pt, 0, m_DbM.SystemDb.SystemConfig.RebarTextHeigh)
            Return GraphicParameter.GetTextLength(txt)
        End Function

        ''' <summary>
        ''' Returns the insertion point for a text of width textWidth placed extendValue away from
        ''' the segment startPt–endPt. Both beam types put isUp True on the side given by
        ''' GetLineBoundPoints' third argument (corners 2 and 3) and isUp False on the
        ''' fifth-argument side (corners 0 and 1). Alignment codes 1 and 2 are honoured only on the
        ''' isUp side for frame beams and only on the other side for foundation beams; everywhere
        ''' else the text is centred.
        ''' </summary>
        Private Function GetTextPt(startPt As MxDrawPoint, endPt As MxDrawPoint, extendValue As Double, textWidth As Double, isUp As Boolean, isCenter As Integer, pType As String) As MxDrawPoint
            ' pts is replaced in every typed branch; these initial objects matter only when pType
            ' matches neither beam type.
            Dim pts As MxDrawPoints = New MxDrawPointsClass
            Dim ptEnd As MxDrawPoint = New MxDrawPointClass
            If pType = XComponentDefine.beamType Then
                If isUp Then
                    pts = GeometryMath.GetLineBoundPoints(startPt, endPt, extendValue, 0, 0, 0) '获取矩形的四个点坐标
                    ' Centred: GetExtendPoint shifts from the midpoint of the offset edge by half
                    ' the text width, e.g. 500 for a 1000-wide text, so equal widths always give
                    ' equal positions.
                    If isCenter = 0 Then
                        Dim ptcenter As MxDrawPoint = GeometryMath.GetCenterPoint(pts.Item(2), pts.Item(3))
                        ptEnd = GeometryMath.GetExtendPoint(pts.Item(3), ptcenter, -(textWidth / 2))
                    ElseIf isCenter = 1 Then '左边
                        ' Left and right alignment keep a 200 margin from the edge's corners; the
                        ' right case also subtracts textWidth so the text ends, rather than
                        ' starts, 200 from its corner.
                        ptEnd = GeometryMath.GetExtendPoint(pts.Item(2), pts.Item(3), -200)
                    ElseIf isCenter = 2 Then '右边
                        ptEnd = GeometryMath.GetExtendPoint(pts.Item(3), pts.Item(2), -200 - textWidth)
                    End If
                Else
                    pts = GeometryMath.GetLineBoundPoints(startPt, endPt, 0, 0, extendValue, 0) '获取矩形的四个点坐标
                    Dim ptcenter As MxDrawPoint = GeometryMath.GetCenterPoint(pts.Item(0), pts.Item(1))
                    ptEnd = GeometryMath.GetExtendPoint(pts.Item(0), ptcenter, -(textWidth / 2))
                End If
            ElseIf pType = XComponentDefine.foundationBeamType Then
                If isUp = False Then
                    pts = GeometryMath.GetLineBoundPoints(startPt, endPt, 0, 0, extendValue, 0) '获取矩形的四个点坐标
                    If isCenter = 0 Then
                        Dim ptcenter As MxDrawPoint = GeometryMath.GetCenterPoint(pts.Item(0), pts.Item(1))
                        ptEnd = GeometryMath.GetExtendPoint(pts.Item(0), ptcenter, -(textWidth / 2))
                    ElseIf isCenter = 1 Then '左边
                        ptEnd = GeometryMath.GetExtendPoint(pts.Item(1), pts.Item(0), -200)
                    ElseIf isCenter = 2 Then '右边
                        ptEnd = GeometryMath.GetExtendPoint(pts.Item(0), pts.Item(1), -200 - textWidth)
                    End If
                Else
                    pts = GeometryMath.GetLineBoundPoints(startPt, endPt, extendValue, 0, 0, 0) '获取矩形的四个点坐标
                    Dim ptcenter As MxDrawPoint = GeometryMath.GetCenterPoint(pts.Item(2), pts.Item(3))
                    ptEnd = GeometryMath.GetExtendPoint(pts.Item(3), ptcenter, -(textWidth / 2))
                End If
            Else
            End If
            ' Any other pType, or an alignment code not handled on the chosen side, returns the
            ' fresh point created at the top of the function.
            Return ptEnd
        End Function

        ''' <summary>
        ''' Reports the entity's bounding box to the control. It repeats Explode's lookup,
        ''' orientation, span and mirror steps, then asks the matching bounding-box overload for two
        ''' corner points; the construct-rebar case rebuilds the stack frame inline. It checks
        ''' neither IsCEShowBeamRebarEdit nor MxDraw, so extents are reported even when Explode
        ''' draws nothing.
        ''' </summary>
        Public Overrides Sub CxCustom_getGeomExtents(cusEntity As MxDrawCustomEntity, e As _DMxDrawXEvents_CustomEntity_getGeomExtentsEvent)
            Dim sTypeName As String = cusEntity.GetString(CxDefine.BeamRebarTypeXData)
            If sTypeName = String.Empty Then Return '这是区分其他实体
            ' Each failed lookup below returns without setting any bound on e.
            Dim sBeamHandle As String = cusEntity.GetString(CxDefine.XBaseComponentToXIndex)
            If String.IsNullOrEmpty(sBeamHandle) Then Return
            Dim objBase As Object = CadObj.HandleToObject(sBeamHandle)
            If objBase Is Nothing Then Return
            Dim mEntity As MxDrawEntity = objBase
            Dim XInsAttr As XInstance = XElementCreate.CreateAttrBase(CadObj, mEntity)
            If TypeOf XInsAttr Is XInstanceBaseBeam = False Then Return

            Dim XInsBeam As XInstanceBaseBeam = XInsAttr
            ' The same orientation rule as in Explode, including the 270-to-90 replacement, so
            ' boxes are measured with the drawn rotation.
            Dim dOrientation = XInsBeam.GetOrientation(True)
            If dOrientation = Double.MaxValue Then Return
            If Math.Abs(dOrientation - 270) < 0.5 Then
                dOrientation = 90 '上反向
            End If
            Dim spanIndex As Integer = cusEntity.GetLong(CxDefine.BeamRebarSpanIndexXData)
            ' The same 1-based span index check as in Explode.
            If spanIndex > XInsBeam.SpanCount Then Return

            Dim xSpan As XInstanceBaseBeamSpan = XInsBeam.GetSpan(spanIndex - 1) '获取当前跨的矩形截面的宽和高
            If xSpan Is Nothing Then Return
            Dim width As Double = xSpan.SituWidth
            If width = 0 Then width = XInsBeam.Width
            Dim height As Double = xSpan.SituHeight
            If height = 0 Then height = XInsBeam.Height

            ' Both box points start as new points and are replaced by GetBoundingBox through the
            ' ByRef arguments of the helpers.
            Dim startPtBox As MxDrawPoint = New MxDrawPointClass, endPtBox As MxDrawPoint = New MxDrawPointClass
            Dim isMirror As Boolean = False
            ' This mirror test must stay identical to Explode's, or boxes and drawings will sit on
            ' opposite sides of the span.
            Dim spanFirst As XInstanceBaseBeamSpan = XInsBeam.GetSpan(0)
            Dim startPtFirst As MxDrawPoint = spanFirst.StartPt
            Dim endPtFirst As MxDrawPoint = spanFirst.EndPt
            If Math.Abs(startPtFirst.x - endPtFirst.x) < 1 Then
                If startPtFirst.y > endPtFirst.y Then
                    isMirror = True
                End If
            Else
                If startPtFirst.x > endPtFirst.x Then
                    isMirror = True
                End If
            End If


            '外包框矩形范围获取
            If sTypeName = CxDefine.beamHExtend OrElse sTypeName = CxDefine.beamBL OrElse sTypeName = CxDefine.beamSL OrElse sTypeName = CxDefine.beamEE OrElse sTypeName = CxDefine.beamEELX Then
                ' Span-rebar types take their box from the second DrawSpanRebar overload, fed with
                ' the same values Explode passes to the drawing one.
                DrawSpanRebar(xSpan, width, height, dOrientation, sTypeName, XInsBeam.ComponentType, startPtBox, endPtBox, isMirror)
            ElseIf sTypeName = CxDefine.beamGJUp OrElse sTypeName = CxDefine.beamGJDown Then
                ' beamGJDown yields isEnd True, matching the flag Explode passes to the drawing
                ' DrawZZ.
                DrawZZ(xSpan, sTypeName = CxDefine.beamGJDown, isMirror, startPtBox, endPtBox)
            ElseIf sTypeName = CxDefine.beamConstructRebar Then
                '构件内钢筋
                Dim XSymbleBeam As XSymbleBaseBeam = XInsBeam.GetXSymble
                ' From here the construct-rebar layout is the same as in CxCustom_Explode, without
                ' drawing and without the IsCEShowBeamRebarEdit gate; any change there must be
                ' repeated here or the box will not match.
                If xSpan.Bulge <> 0 Then Return
                Dim startPt As MxDrawPoint = xSpan.StartPt
                Dim endPt As MxDrawPoint = xSpan.EndPt

                If isMirror Then
                    dOrientation += 180
                    If dOrientation > 360 Then
                        dOrientation -= 360
                    End If
                    Dim temp As MxDrawPoint = startPt
                    startPt = endPt
                    endPt = temp
                End If
                Dim dLength As Double = startPt.DistanceTo(endPt) / 3
                Dim newEndPt As MxDrawPoint = GeometryMath.GetExtendPoint(startPt, endPt, -2 * dLength)
                Dim newStartPt As MxDrawPoint = GeometryMath.GetExtendPoint(startPt, endPt, -dLength)

                Dim strJZ As String = ""
                Dim top As Double = 0 '标头
                Dim countration As Integer = 0
                If XSymbleBeam.ComponentType = XComponentDefine.beamType Then
                    Dim XInsBeamVar As XInstanceBeam = XInsBeam
                    top = XInsBeamVar.LevelOffset '顶标高
                    If XSymbleBeam.JzUp = "" AndAlso XSymbleBeam.JzDown = "" Then
                        strJZ = ""
                    Else
                        If XSymbleBeam.JzDown = "" Then
                            strJZ = XSymbleBeam.JzUp
                        Else
                            strJZ = XSymbleBeam.JzUp + "/" + XSymbleBeam.JzDown
                        End If
                    End If
                Else
                    '判断构件剖面与默认的不一样的时候，要多加一行
                    If xSpan.LevelOffset <> 0 Then countration += 1
                    If width <> xSpan.mXInstanceBaseBeam.Width OrElse height <> xSpan.mXInstanceBaseBeam.Height Then countration += 1
                    If xSpan.Sidesteel <> "" Then countration += 1
                    If xSpan.Hooppj <> "" Then countration += 1
                    If xSpan.Bottomsteel <> "" Then countration += 1
                    If countration <> 0 Then countration -= 1
                    Dim XInsFoundationBeam As XInstanceFoundationBeam = XInsBeam
                    top = XInsFoundationBeam.TopLevel
                    If XSymbleBeam.JzUp = "" AndAlso XSymbleBeam.JzDown = "" Then
                        strJZ = ""
                    Else
                        If XSymbleBeam.JzUp = "" Then
                            strJZ = XSymbleBeam.JzDown
                        Else
                            strJZ = XSymbleBeam.JzDown + "/" + XSymbleBeam.JzUp
                        End If
                    End If
                End If

                Dim lstText As New List(Of String)
                ' The top label is added only when non-zero, as in Explode, so the stack height
                ' and frame size match.
                If top <> 0 Then lstText.Add(top)
                lstText.Add(XSymbleBeam.Sidesteel) '侧边钢筋
                lstText.Add(strJZ) '标高
                lstText.Add(XSymbleBeam.Hooppj)
                lstText.Add(XInsBeam.GetXSymble.FullName)
                '找出最大宽度
                Dim totalMaxWidth As Double = 0
                For Each item As String In lstText
                    Dim textWidth As Double = GetTextWidth(item)
                    If textWidth > totalMaxWidth Then totalMaxWidth = textWidth
                Next

                Dim lstText_ZZLeftE As New List(Of MxDrawEntity)
                '向上平移
                Dim extendExtra As Integer = (m_DbM.SystemDb.SystemConfig.RebarTextHeigh + 20) * countration
                Dim extendValueNow As Double = width + 200 + extendExtra
                For Each item As String In lstText
                    GetTextHandle(newEndPt, newStartPt, True, dOrientation, item, totalMaxWidth, True, XInsBeam.ComponentType, extendValueNow, lstText_ZZLeftE)
                Next
                Dim ptStartPL As MxDrawPoint = GetTextPt(newEndPt, newStartPt, width + 200 + extendExtra, totalMaxWidth, True, 0, XInsBeam.ComponentType)
                Dim ptEndPL As MxDrawPoint = GetTextPt(newEndPt, newStartPt, extendValueNow - 20, totalMaxWidth, True, 0, XInsBeam.ComponentType)
                Dim pts As MxDrawPoints = GeometryMath.GetLineBoundPoints(ptStartPL, ptEndPL, 0, 0, totalMaxWidth, 0) '获取矩形的四个点坐标
                Dim polyPL As MxDrawPolyline = PolylineUtil.NewPolyline(pts, True)
                polyPL = PolylineUtil.ScalePolyline(polyPL, 20)
                ' Only the frame's box is reported; the texts lie inside it, and the leader that
                ' Explode draws toward the span is not added.
                polyPL.GetBoundingBox(startPtBox, endPtBox)
            End If

            ' Bounds are written only when both corners are non-Nothing after the helper calls.
            If (Not startPtBox Is Nothing) AndAlso (Not endPtBox Is Nothing) Then
                e.dMinX = startPtBox.x
                e.dMinY = startPtBox.y
                e.dMaxX = endPtBox.x
                e.dMaxY = endPtBox.y
            End If
        End Sub

        ''' <summary>
        ''' Bounding-box counterpart of the drawing DrawSpanRebar: same trimming, mirror and thirds
        ''' split, and for each case the box of the entity that frames the label. It ignores
        ''' IsCEShowBeamRebarEdit.
        ''' </summary>
        Private Sub DrawSpanRebar(pSpan As XInstanceBaseBeamSpan, w As Double, h As Double, pTextRotation As Double, pRebarName As String, pType As String, ByRef minPt As MxDrawPoint, ByRef maxPt As MxDrawPoint, isMirror As Boolean)
            If pSpan.Bulge <> 0 Then Return
            Dim startPt As MxDrawPoint = pSpan.StartPt
            Dim endPt As MxDrawPoint = pSpan.EndPt

            '处理柱子精细支座，获取新的起点
            GetNewPointByZz(pSpan, startPt, endPt)

            If isMirror Then
                pTextRotation += 180
                If pTextRotation > 360 Then
                    pTextRotation -= 360
                End If
                Dim temp As MxDrawPoint = startPt
                startPt = endPt
                endPt = temp
            End If
            Dim dLength As Double = startPt.DistanceTo(endPt) / 3
            Dim newEndPt As MxDrawPoint = GeometryMath.GetExtendPoint(startPt, endPt, -2 * dLength)
            Dim newStartPt As MxDrawPoint = GeometryMath.GetExtendPoint(startPt, endPt, -dLength)

            Select Case pRebarName
                Case CxDefine.beamHExtend '上通长筋
                    Dim midPt As MxDrawPoint = GeometryMath.GetCenterPoint(newStartPt, newEndPt)
                    Dim textspan As MxDrawText = GraphicConstruct.ConstructText(pSpan.spanNumName, midPt, pTextRotation, 300)
                    Dim textCenterPt As MxDrawPoint = GraphicParameter.GetTextCenterPt(textspan)
                    textspan.Move(textCenterPt, midPt)
                    ' The span number's box is taken after the move, so it matches the drawn text.
                    textspan.GetBoundingBox(minPt, maxPt)
                Case CxDefine.beamBL '标头
                    Dim listEntity As New List(Of MxDrawEntity)
                    If isMirror Then
                        GetTextAndBound(newStartPt, endPt, pTextRotation, pSpan.Leftsteel, w, 2, pType, listEntity)
                    Else
                        GetTextAndBound(startPt, newEndPt, pTextRotation, pSpan.Leftsteel, w, 1, pType, listEntity)
                    End If
                    ' The last entry is the frame from GetTextAndBound, which encloses the text;
                    ' this relies on GetTextAndBound having added at least one entity, which it
                    ' does for both beam component types.
                    Dim ent As MxDrawEntity = listEntity(listEntity.Count - 1)
                    ent.GetBoundingBox(minPt, maxPt)
                Case CxDefine.beamEE '标尾
                    Dim listEntity As New List(Of MxDrawEntity)
                    If isMirror Then
                        GetTextAndBound(startPt, newEndPt, pTextRotation, pSpan.Rightsteel, w, 1, pType, listEntity)
                    Else
                        GetTextAndBound(newStartPt, endPt, pTextRotation, pSpan.Rightsteel, w, 2, pType, listEntity)
                    End If
                    Dim ent As MxDrawEntity = listEntity(listEntity.Count - 1)
                    ent.GetBoundingBox(minPt, maxPt)
                Case CxDefine.beamSL '中间筋
                    Dim listEntity As New List(Of MxDrawEntity)
                    ' For the middle label the box again comes from the frame, which sits last in
                    ' the list.
                    GetTextAndBound(newEndPt, newStartPt, pTextRotation, pSpan.Centersteel, w, 0, pType, listEntity)
                    Dim ent As MxDrawEntity = listEntity(listEntity.Count - 1)
                    ent.GetBoundingBox(minPt, maxPt)
                Case CxDefine.beamEELX
                    If pType = XComponentDefine.beamType Then '框架梁样式
                        Dim listEntity As New List(Of MxDrawEntity)
                        '先处理下面的
                        Dim distance As Double = w / 2 + m_DbM.SystemDb.SystemConfig.RebarTextHeigh * 2
                        ' The lines are stacked exactly as in the drawing overload so distance
                        ' ends at the same value; only the frame's box is kept.
                        GetTextHandle(newEndPt, newStartPt, False, pTextRotation, pSpan.Bottomsteel, 0, False, pType, distance, listEntity)
                        '箍筋
                        GetTextHandle(newEndPt, newStartPt, False, pTextRotation, pSpan.Hooppj, 0, False, pType, distance, listEntity)
                        GetTextHandle(newEndPt, newStartPt, False, pTextRotation, pSpan.Sidesteel, 0, False, pType, distance, listEntity)
                        '判断是否剖面样式有修改，如无修改，则不出现，如有修改，则要显示
                        If w <> pSpan.mXInstanceBaseBeam.Width OrElse h <> pSpan.mXInstanceBaseBeam.Height Then
                            GetTextHandle(newEndPt, newStartPt, False, pTextRotation, w & "×" & h, 0, False, pType, distance, listEntity)
                        End If
                        If pSpan.LevelOffset <> 0 Then
                            GetTextHandle(newEndPt, newStartPt, False, pTextRotation, pSpan.LevelOffset, 0, False, pType, distance, listEntity)
                        End If
                        '求取最大值
                        Dim textMaxWidth As Double = 0
                        For Each txt As MxDrawText In listEntity
                            Dim disAble As Double = GraphicParameter.GetTextLength(txt)
                            If disAble > textMaxWidth Then textMaxWidth = disAble
                        Next
                        If textMaxWidth = 0 Then
                            textMaxWidth = m_DbM.SystemDb.SystemConfig.RebarTextHeigh * 2
                            Dim textMidPt As MxDrawPoint = GetTextPt(newEndPt, newStartPt, w / 2 + m_DbM.SystemDb.SystemConfig.RebarTextHeigh, textMaxWidth, False, 0, pType)
                            Dim textEndPt As MxDrawPoint = GetTextPt(newEndPt, newStartPt, w / 2 + m_DbM.SystemDb.SystemConfig.RebarTextHeigh + m_DbM.SystemDb.SystemConfig.RebarTextHeigh + 20, textMaxWidth, False, 0, pType)
                            Dim pts As MxDrawPoints = GeometryMath.GetLineBoundPoints(textMidPt, textEndPt, textMaxWidth, 0, 0, 0) '获取矩形的四个点坐标
                            Dim polyPL As MxDrawPolyline = PolylineUtil.NewPolyline(pts, True)
                            ' The placeholder branch reports its unscaled frame and the other
                            ' branch its scaled frame, each matching what the drawing overload
                            ' draws.
                            polyPL.GetBoundingBox(minPt, maxPt)
                        Else
                            Dim textMidPt As MxDrawPoint = GetTextPt(newEndPt, newStartPt, w / 2 + m_DbM.SystemDb.SystemConfig.RebarTextHeigh, textMaxWidth, False, 0, pType)
                            Dim textEndPt As MxDrawPoint = GetTextPt(newEndPt, newStartPt, distance - m_DbM.SystemDb.SystemConfig.RebarTextHeigh - 20, textMaxWidth, False, 0, pType)
                            Dim pts As MxDrawPoints = GeometryMath.GetLineBoundPoints(textMidPt, textEndPt, textMaxWidth, 0, 0, 0) '获取矩形的四个点坐标
                            Dim polyPL As MxDrawPolyline = PolylineUtil.NewPolyline(pts, True)
                            polyPL = PolylineUtil.ScalePolyline(polyPL, 20)
                            polyPL.GetBoundingBox(minPt, maxPt)
                        End If
                    ElseIf pType = XComponentDefine.foundationBeamType Then '基础梁样式
                        Dim listEntity As New List(Of MxDrawEntity)
                        Dim distance As Double = w / 2 + m_DbM.SystemDb.SystemConfig.RebarTextHeigh
                        '标高
                        If pSpan.LevelOffset <> 0 Then
                            ' Foundation-beam stacking mirrors the drawing overload line for line,
                            ' so the frame computed below has the same extent.
                            GetTextHandle(newEndPt, newStartPt, True, pTextRotation, pSpan.LevelOffset, 0, False, pType, distance, listEntity)
                        End If
                        '判断是否剖面样式有修改，如无修改，则不出现，如有修改，则要显示
                        If w <> pSpan.mXInstanceBaseBeam.Width OrElse h <> pSpan.mXInstanceBaseBeam.Height Then
                            GetTextHandle(newEndPt, newStartPt, True, pTextRotation, w & "×" & h, 0, False, pType, distance, listEntity)
                        End If

                        GetTextHandle(newEndPt, newStartPt, True, pTextRotation, pSpan.Sidesteel, 0, False, pType, distance, listEntity)
                        '箍筋
                        GetTextHandle(newEndPt, newStartPt, True, pTextRotation, pSpan.Hooppj, 0, False, pType, distance, listEntity)
                        '底部钢筋
                        GetTextHandle(newEndPt, newStartPt, True, pTextRotation, pSpan.Bottomsteel, 0, False, pType, distance, listEntity)
                        '注意宽度根据文字的大小来决定,但是需要为矩形的一边
                        '求取最大值
                        Dim textMaxWidth As Double = 0
                        For Each txt As MxDrawText In listEntity
                            Dim disAble As Double = GraphicParameter.GetTextLength(txt)
                            If disAble > textMaxWidth Then textMaxWidth = disAble
                        Next
                        If textMaxWidth = 0 Then
                            textMaxWidth = m_DbM.SystemDb.SystemConfig.RebarTextHeigh * 2
                            Dim textMidPt As MxDrawPoint = GetTextPt(newEndPt, newStartPt, w / 2 + m_DbM.SystemDb.SystemConfig.RebarTextHeigh, textMaxWidth, True, 0, pType)
                            Dim textEndPt As MxDrawPoint = GetTextPt(newEndPt, newStartPt, w / 2 + m_DbM.SystemDb.SystemConfig.RebarTextHeigh + m_DbM.SystemDb.SystemConfig.RebarTextHeigh, textMaxWidth, True, 0, pType)
                            Dim pts As MxDrawPoints = GeometryMath.GetLineBoundPoints(textMidPt, textEndPt, 0, 0, textMaxWidth, 0) '获取矩形的四个点坐标
                            Dim polyPL As MxDrawPolyline = PolylineUtil.NewPolyline(pts, True)
                            polyPL.GetBoundingBox(minPt, maxPt)
                        Else
                            Dim textMidPt As MxDrawPoint = GetTextPt(newEndPt, newStartPt, w / 2 + m_DbM.SystemDb.SystemConfig.RebarTextHeigh, textMaxWidth, True, 0, pType)
                            Dim textEndPt As MxDrawPoint = GetTextPt(newEndPt, newStartPt, distance - 20, textMaxWidth, True, 0, pType)
                            Dim pts As MxDrawPoints = GeometryMath.GetLineBoundPoints(textMidPt, textEndPt, 0, 0, textMaxWidth, 0) '获取矩形的四个点坐标
                            Dim polyPL As MxDrawPolyline = PolylineUtil.NewPolyline(pts, True)
                            polyPL = PolylineUtil.ScalePolyline(polyPL, 20)
                            polyPL.GetBoundingBox(minPt, maxPt)
                        End If
                    End If
                ' Other type names leave minPt and maxPt as the caller's new points.
                Case Else
            End Select
        End Sub

        Public Overrides Sub CxCustom_getGripPoints(cusEntity As MxDrawCustomEntity, e As _DMxDrawXEvents_CustomEntity_getGripPointsEvent)
            ' No grip points are supplied, so the entity offers none to drag.
            Return
        End Sub

        Public Overrides Sub CxCustom_getOsnapPoints(cus As MxDrawCustomEntity, e As _DMxDrawXEvents_CustomEntity_getOsnapPointsEvent)
            ' No snap points are supplied for this entity.
            Return
        End Sub

        Public Overrides Sub CxCustom_moveGripPointsAt(cus As MxDrawCustomEntity, e As _DMxDrawXEvents_CustomEntity_moveGripPointsAtEvent)
            ' With no grips there is nothing to move; the handler leaves the entity unchanged.
            Return
        End Sub

        Public Overrides Sub CxCustom_transformBy(cus As MxDrawCustomEntity, e As _DMxDrawXEvents_CustomEntity_transformByEvent)
            ' Transforms are ignored; positions are always recomputed from the beam's span data on
            ' the next explode.
            Return
        End Sub

        ''' <summary>
        ''' 处理起点和终点包含柱子时候的支座
        ''' </summary>
        Private Sub GetNewPointByZz(pSpan As XInstanceBaseBeamSpan, ByRef startPt As MxDrawPoint, ByRef endPt As MxDrawPoint)
            ' Trims a span to its supports' faces: the straight line between the endpoints is
            ' intersected, without extension, with the profile polyline of each support found from
            ' StartSupportHandle and EndSupportHandle. With one hit that point is used; with
            ' several, the start takes the hit nearest endPt and the end the hit nearest startPt,
            ' the face toward the span. E.g. a start column spanning x -200..200 crossed by a line
            ' from (-500,0) to (6000,0) gives hits at -200 and 200, and 200 is chosen.
            Dim isStartChange As Boolean = False
            Dim isEndChange As Boolean = False
            Dim lineCreate As MxDrawLine = GraphicConstruct.ConstructLine(startPt, endPt)
            Dim ptStart As MxDrawPoint = New MxDrawPointClass
            Dim ptEnd As MxDrawPoint = New MxDrawPointClass
            Dim startSupportHandle As String = pSpan.StartSupportHandle
            Dim endSupportHandle As String = pSpan.EndSupportHandle

            ' A handle that does not resolve, or a profile with no intersection, leaves that end
            ' unchanged.
            Dim objStart As Object = m_DbM.CptCadObj.HandleToObject(startSupportHandle)
            If objStart IsNot Nothing Then
                Dim polystart As MxDrawPolyline = XComponentParam.GetComponentProfle(m_DbM.CptCadObj, objStart)
                Dim ptStartCols As MxDrawPoints = polystart.IntersectWith(lineCreate, MCAD_McExtendOption.mcExtendNothing)
                If ptStartCols Is Nothing OrElse ptStartCols.Count = 0 Then
                Else
                    isStartChange = True
                    If ptStartCols.Count = 1 Then
                        ptStart = ptStartCols.Item(0)
                    ElseIf ptStartCols.Count > 1 Then '寻找最近的那个点
                        Dim disMin As Double = Double.MaxValue
                        For m = 0 To ptStartCols.Count - 1
                            Dim dis = ptStartCols.Item(m).DistanceTo(endPt)
                            If dis < disMin Then
                                disMin = dis
                                ptStart = ptStartCols.Item(m)
                            End If
                        Next
                    End If
                End If
            End If

            Dim objEnd As Object = m_DbM.CptCadObj.HandleToObject(endSupportHandle)
            If objEnd IsNot Nothing Then
                Dim polyEnd As MxDrawPolyline = XComponentParam.GetComponentProfle(m_DbM.CptCadObj, objEnd)
                Dim ptEndCols As MxDrawPoints = polyEnd.IntersectWith(lineCreate, MCAD_McExtendOption.mcExtendNothing)
                If ptEndCols Is Nothing OrElse ptEndCols.Count = 0 Then
                Else
                    isEndChange = True
                    If ptEndCols.Count = 1 Then
                        ptEnd = ptEndCols.Item(0)
                    ElseIf ptEndCols.Count > 1 Then
                        Dim disMin As Double = Double.MaxValue
                        For m = 0 To ptEndCols.Count - 1
                            Dim dis = ptEndCols.Item(m).DistanceTo(startPt)
                            If dis < disMin Then
                                disMin = dis
                                ptEnd = ptEndCols.Item(m)
                            End If
                        Next
                    End If
                End If
            End If

            ' New endpoints are applied only after both searches, so the end search measures
            ' distances from the original startPt.
            If isStartChange Then startPt = ptStart
            If isEndChange Then endPt = ptEnd
        End Sub

        Private Sub GetNewPointByZzCenter(pSpan As XInstanceBaseBeamSpan, ByRef startPt As MxDrawPoint, ByRef endPt As MxDrawPoint)
            ' Moves outer span ends to the centre of their support rather than its face:
            ' intersections are taken with mcExtendThisEntity, and when there are at least two,
            ' the midpoint of the two farthest-apart hits from GetMaxLenTwoPoint becomes the
            ' endpoint. A single hit or none leaves the point unchanged. E.g. hits at (-200,0) and
            ' (200,0) move the start to (0,0).
            Dim lineCreate As MxDrawLine = GraphicConstruct.ConstructLine(startPt, endPt)
            '处理单跨梁的端点支座情况
            If pSpan.mXInstanceBaseBeam.SpanCount = 1 Then
                Dim objStart As Object = m_DbM.CptCadObj.HandleToObject(pSpan.StartSupportHandle)
                If objStart IsNot Nothing Then
                    Dim polystart As MxDrawPolyline = XComponentParam.GetComponentProfle(m_DbM.CptCadObj, objStart)
                    Dim ptStartCols As MxDrawPoints = polystart.IntersectWith(lineCreate, MCAD_McExtendOption.mcExtendThisEntity)
                    If ptStartCols Is Nothing OrElse ptStartCols.Count = 0 Then
                    Else
                        If ptStartCols.Count > 1 Then
                            Dim lstPt As New List(Of MxDrawPoint)
                            For m = 0 To ptStartCols.Count - 1
                                lstPt.Add(ptStartCols.Item(m))
                            Next
                            Dim maxTwoPt As MxDrawPoints = GeometryMath.GetMaxLenTwoPoint(lstPt.ToArray)
                            If maxTwoPt IsNot Nothing AndAlso maxTwoPt.Count = 2 Then
                                startPt = GeometryMath.GetCenterPoint(maxTwoPt.Item(0), maxTwoPt.Item(1))
                            End If
                        End If
                    End If
                End If

                Dim objEnd As Object = m_DbM.CptCadObj.HandleToObject(pSpan.EndSupportHandle)
                If objEnd IsNot Nothing Then
                    Dim polyNext As MxDrawPolyline = XComponentParam.GetComponentProfle(m_DbM.CptCadObj, objEnd)
                    Dim ptEndCols As MxDrawPoints = polyNext.IntersectWith(lineCreate, MCAD_McExtendOption.mcExtendThisEntity)
                    If ptEndCols Is Nothing OrElse ptEndCols.Count = 0 Then

                    Else
                        If ptEndCols.Count > 1 Then
                            Dim lstPt As New List(Of MxDrawPoint)
                            For m = 0 To ptEndCols.Count - 1
                                lstPt.Add(ptEndCols.Item(m))
                            Next
                            Dim maxTwoPt As MxDrawPoints = GeometryMath.GetMaxLenTwoPoint(lstPt.ToArray)
                            If maxTwoPt IsNot Nothing AndAlso maxTwoPt.Count = 2 Then
                                endPt = GeometryMath.GetCenterPoint(maxTwoPt.Item(0), maxTwoPt.Item(1))
                            End If
                        End If
                    End If
                End If
            ElseIf pSpan.mXInstanceBaseBeam.SpanCount > 1 Then
                '处理开始点
                If pSpan.spanNum = 1 Then
                    '当前是第一跨
                    Dim objStart As Object = m_DbM.CptCadObj.HandleToObject(pSpan.StartSupportHandle)
                    ' In a multi-span beam only the first span's start and the last span's end
                    ' move; ends at intermediate supports stay where the span data put them.
                    If objStart IsNot Nothing Then
                        Dim polystart As MxDrawPolyline = XComponentParam.GetComponentProfle(m_DbM.CptCadObj, objStart)
                        Dim ptStartCols As MxDrawPoints = polystart.IntersectWith(lineCreate, MCAD_McExtendOption.mcExtendThisEntity)
                        If ptStartCols Is Nothing OrElse ptStartCols.Count = 0 Then
                        Else

                            If ptStartCols.Count > 1 Then
                                Dim lstPt As New List(Of MxDrawPoint)
                                For m = 0 To ptStartCols.Count - 1
                                    lstPt.Add(ptStartCols.Item(m))
                                Next
                                Dim maxTwoPt As MxDrawPoints = GeometryMath.GetMaxLenTwoPoint(lstPt.ToArray)
                                If maxTwoPt IsNot Nothing AndAlso maxTwoPt.Count = 2 Then
                                    startPt = GeometryMath.GetCenterPoint(maxTwoPt.Item(0), maxTwoPt.Item(1))
                                End If
                            End If
                        End If
                    End If
                End If


                ' The end search still uses lineCreate built from the original points, so the
                ' start adjustment above does not affect it.
                If pSpan.spanNum = pSpan.mXInstanceBaseBeam.SpanCount Then
                    '当前所选择的跨是最后一跨
                    Dim objEnd As Object = m_DbM.CptCadObj.HandleToObject(pSpan.EndSupportHandle)
                    If objEnd IsNot Nothing Then
                        Dim polyNext As MxDrawPolyline = XComponentParam.GetComponentProfle(m_DbM.CptCadObj, objEnd)
                        Dim ptEndCols As MxDrawPoints = polyNext.IntersectWith(lineCreate, MCAD_McExtendOption.mcExtendThisEntity)
                        If ptEndCols Is Nothing OrElse ptEndCols.Count = 0 Then

                        Else

                            If ptEndCols.Count > 1 Then
                                Dim lstPt As New List(Of MxDrawPoint)
                                For m = 0 To ptEndCols.Count - 1
                                    lstPt.Add(ptEndCols.Item(m))
                                Next
                                Dim maxTwoPt As MxDrawPoints = GeometryMath.GetMaxLenTwoPoint(lstPt.ToArray)
                                If maxTwoPt IsNot Nothing AndAlso maxTwoPt.Count = 2 Then
                                    endPt = GeometryMath.GetCenterPoint(maxTwoPt.Item(0), maxTwoPt.Item(1))
                                End If
                            End If
                        End If
                    End If
                End If

            End If
        End Sub

        ''' <summary>
        ''' 跃层梁上下阴影
        ''' </summary>
        Private Sub DrawZZ(pDraw As MxDrawWorldDraw, pSpan As XInstanceBaseBeamSpan, pTextRotation As Double, isEnd As Boolean, isMirror As Boolean)
            ' Draws a hatched triangle at one end of the span after moving the outer ends to the
            ' support centre. GetExtendPoint with distances 400 and -400 gives the two points
            ' around startPt (isEnd False) or endPt (isEnd True) from which the triangle's
            ' rectangle is built.
            Dim startPt As MxDrawPoint = pSpan.StartPt
            Dim endPt As MxDrawPoint = pSpan.EndPt
            GetNewPointByZzCenter(pSpan, startPt, endPt)
            '处理支座
            Dim extendStartPt As MxDrawPoint = New MxDrawPointClass
            Dim extendEndPt As MxDrawPoint = New MxDrawPointClass
            Dim centerPoint As MxDrawPoint = New MxDrawPointClass
            If isEnd Then
                extendEndPt = GeometryMath.GetExtendPoint(startPt, endPt, 400)
                extendStartPt = GeometryMath.GetExtendPoint(startPt, endPt, -400)
                centerPoint = endPt
            Else
                extendStartPt = GeometryMath.GetExtendPoint(endPt, startPt, 400)
                extendEndPt = GeometryMath.GetExtendPoint(endPt, startPt, -400)
                centerPoint = startPt
            End If
            Dim lstGJT As New List(Of MxDrawPoint)
            If isMirror Then
                ' Mirrored beams offset 300 on the third-argument side and 400 on the fifth; the
                ' base is corners 3 and 2 and the apex is the midpoint of corners 0 and 1 on the
                ' opposite edge. Unmirrored beams swap both the distances and the corners.
                Dim pts As MxDrawPoints = GeometryMath.GetLineBoundPoints(extendStartPt, extendEndPt, 300, 0, 400, 0) '获取矩形的四个点坐标
                ' Anything other than four corners ends the call with nothing drawn.
                If pts Is Nothing OrElse Not (pts.Count = 4) Then
                    Return
                End If
                Dim ptCenter As MxDrawPoint = GeometryMath.GetCenterPoint(pts.Item(0), pts.Item(1))
                lstGJT.Add(pts.Item(3))
                lstGJT.Add(pts.Item(2))
                lstGJT.Add(ptCenter)
                ' The first point is repeated so the hatch loop closes.
                lstGJT.Add(pts.Item(3))
            Else
                Dim pts As MxDrawPoints = GeometryMath.GetLineBoundPoints(extendStartPt, extendEndPt, 400, 0, 300, 0) '获取矩形的四个点坐标
                If pts Is Nothing OrElse Not (pts.Count = 4) Then
                    Return
                End If
                Dim ptCenter As MxDrawPoint = GeometryMath.GetCenterPoint(pts.Item(2), pts.Item(3))
                lstGJT.Add(pts.Item(0))
                lstGJT.Add(pts.Item(1))
                lstGJT.Add(ptCenter)
                lstGJT.Add(pts.Item(0))
            End If

            Dim pRb As New MxDrawResbuf
            For i = 0 To lstGJT.Count - 1
                ' Each vertex is followed by a bulge of 0, so every edge of the loop is straight.
                pRb.AddPoint(lstGJT(i))
                pRb.AddDouble(0)
            Next

            Dim hatch As New MxDrawHatch
            hatch.AppendLoop(2, pRb)
            ' The hatch is given a transparency of 180 through SetHatchTransparency before it is
            ' drawn.
            GraphicEdit.SetHatchTransparency(hatch, 180)
            pDraw.DrawEntity(hatch)
        End Sub

        ''' <summary>
        ''' 跃层梁上下阴影的外包范围，与绘制时的三角形一致
        ''' </summary>
        Private Sub DrawZZ(pSpan As XInstanceBaseBeamSpan, isEnd As Boolean, isMirror As Boolean, ByRef minPt As MxDrawPoint, ByRef maxPt As MxDrawPoint)
            ' Repeats the drawing overload's support adjustment, base points and corner choice,
            ' but builds a closed three-point polyline, with no repeated closing point, and
            ' returns its box.
            Dim startPt As MxDrawPoint = pSpan.StartPt
            Dim endPt As MxDrawPoint = pSpan.EndPt
            GetNewPointByZzCenter(pSpan, startPt, endPt)
            Dim extendStartPt As MxDrawPoint
            Dim extendEndPt As MxDrawPoint
            If isEnd Then
                extendEndPt = GeometryMath.GetExtendPoint(startPt, endPt, 400)
                extendStartPt = GeometryMath.GetExtendPoint(startPt, endPt, -400)
            Else
                extendStartPt = GeometryMath.GetExtendPoint(endPt, startPt, 400)
                extendEndPt = GeometryMath.GetExtendPoint(endPt, startPt, -400)
            End If
            Dim lstGJT As New List(Of MxDrawPoint)
            If isMirror Then
                Dim pts As MxDrawPoints = GeometryMath.GetLineBoundPoints(extendStartPt, extendEndPt, 300, 0, 400, 0) '获取矩形的四个点坐标
                If pts Is Nothing OrElse Not (pts.Count = 4) Then Return
                lstGJT.Add(pts.Item(3))
                lstGJT.Add(pts.Item(2))
                lstGJT.Add(GeometryMath.GetCenterPoint(pts.Item(0), pts.Item(1)))
            Else
                Dim pts As MxDrawPoints = GeometryMath.GetLineBoundPoints(extendStartPt, extendEndPt, 400, 0, 300, 0) '获取矩形的四个点坐标
                If pts Is Nothing OrElse Not (pts.Count = 4) Then Return
                lstGJT.Add(pts.Item(0))
                lstGJT.Add(pts.Item(1))
                lstGJT.Add(GeometryMath.GetCenterPoint(pts.Item(2), pts.Item(3)))
            End If
            Dim polyPL As MxDrawPolyline = PolylineUtil.NewPolyline(lstGJT.ToArray, True)
            polyPL.GetBoundingBox(minPt, maxPt)
        End Sub

        Private Sub DrawPointSign(pDraw As MxDrawWorldDraw, sourcePoint As MxDrawPoint)
            Dim pUpLeft As MxDrawPoint = New MxDrawPointClass
            Dim pDownRight As MxDrawPoint = New MxDrawPointClass
            Dim pLeftDown As MxDrawPoint = New MxDrawPointClass
            Dim pRightUp As MxDrawPoint = New MxDrawPointClass

            ' Draws an X marker: two diagonals crossing at sourcePoint, each running from -50 to
            ' +50 in both x and y.
            pUpLeft.x = sourcePoint.x - 50
            pUpLeft.y = sourcePoint.y - 50
            pDownRight.x = sourcePoint.x + 50
            pDownRight.y = sourcePoint.y + 50

            pLeftDown.x = sourcePoint.x - 50
            pLeftDown.y = sourcePoint.y + 50
            pRightUp.x = sourcePoint.x + 50
            pRightUp.y = sourcePoint.y - 50

            Dim line As MxDrawLine = GraphicConstruct.ConstructLine(pUpLeft, pDownRight)
            Dim line1 As MxDrawLine = GraphicConstruct.ConstructLine(pLeftDown, pRightUp)

            ' The world-draw colour is set to RGB 255,255,255 before the two lines are drawn.
            pDraw.Color = Layer.LayerOperate.ConvertColorToInt32(255, 255, 255)
            pDraw.DrawEntity(line)
            pDraw.DrawEntity(line1)

        End Sub

    End Class
End Namespace
