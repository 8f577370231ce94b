' Nested command classes for the rebar editing control; each one runs an interactive loop on the
' drawing control, switches its toolbar button on when it starts, and switches it off when the
' loop ends. PutOnTwoPoint takes two clicks on the same straight edge line and spaces a parsed
' number of rebars evenly between them. PutAlignment collects two existing rebars and then places
' a new one at a corner of the rectangle they span. PutRectangle orders a polygon selection of
' rebars into a closed loop by angle and passes that loop to DrawGj. CommandRunning and
' DynWorldDrawing in each class share state through list and flag fields, so the live preview
' always reflects the clicks made so far.
Imports BelneVia.Box
Imports RaldaZa.MxBase
Imports MxDrawXLib
Imports MxBase
Imports BelneVia
Imports BelneVia.Command
Imports CxFmCommon.Dx
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxDx
Imports BelneVia.Geometry
Imports RenraRio.Rebar

Partial Public Class RebarEdit
    Inherits UserControl

#Region "节点数据两点插钢筋"
    Partial Private Class PutOnTwoPoint
        Inherits ExcuteSingleSubCmdBase

        ''' <summary>
        ''' Each accepted click adds one entry to listPointAndBhc for every straight Bhc edge under
        ''' the point, so a point where two edges meet adds two entries. The list keeps the first
        ''' pending click until a later click lands on the same edge.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            Dim rebarEditor As RebarEdit = inObjs(0)
            rebarEditor.SetButton(rebarEditor.BtnPutTwoPoint, True)

            Dim uiPrPt As New MxDrawUiPrPoint
            uiPrPt.DynamicInputType = MCAD_DynamicInputType.McDynamicInput_WCS
            uiPrPt.InitUserDraw("请选择插入钢筋起点")

            Dim excuteStaus As MCAD_McUiPrStatus
            ' The loop ends only when the prompt returns a status other than input, such as escape
            ' or cancel. When that happens the button is reset and any pending point is left in
            ' listPointAndBhc.
            Do
                excuteStaus = uiPrPt.go
                If excuteStaus <> MCAD_McUiPrStatus.McUiPrInput Then
                    rebarEditor.SetButton(rebarEditor.BtnPutTwoPoint, False)
                    Exit Sub
                End If

                For Each curBhc As Bhc In rebarEditor.currColumnRebar.pRebarManage.ListBhc
                    If Not curBhc.IsLine Then
                        Continue For
                    End If
                    Dim pPointAndBhc As New PointAndBhc
                    Dim pline As MxDrawLine = curBhc.GetLine
                    ' The final argument is a tolerance of 1.0 drawing units, so clicks slightly
                    ' off the edge still count as on it.
                    If MxMath.IsPointOnLine(uiPrPt.value, pline.StartPoint, pline.EndPoint, False, 1.0) Then
                        pPointAndBhc.pPoint = uiPrPt.value
                        pPointAndBhc.bhc = curBhc
                        listPointAndBhc.Add(pPointAndBhc)
                    End If
                Next

                ' The entry at index 0 is the pending start click. Only later entries on the same
                ' edge handle complete a pair.
                If listPointAndBhc.Count > 1 Then
                    Dim startPointAndBhc As PointAndBhc = listPointAndBhc(0)
                    For i = 1 To listPointAndBhc.Count - 1
                        Dim endPointAndBhc As PointAndBhc = listPointAndBhc(i)
                        If startPointAndBhc.bhc.BhcHandle = endPointAndBhc.bhc.BhcHandle Then
                            Dim exchangePointAndBhc As New PointAndBhc
                            ' Orders the pair by x and then by y, so both clicks sort the same way
                            ' whichever one came first.
                            If (startPointAndBhc.pPoint.x > endPointAndBhc.pPoint.x) Then
                                exchangePointAndBhc = startPointAndBhc
                                startPointAndBhc = endPointAndBhc
                                endPointAndBhc = exchangePointAndBhc
                            ElseIf (startPointAndBhc.pPoint.x = endPointAndBhc.pPoint.x) Then
                                If (startPointAndBhc.pPoint.y > endPointAndBhc.pPoint.y) Then
                                    exchangePointAndBhc = startPointAndBhc
                                    startPointAndBhc = endPointAndBhc
                                    endPointAndBhc = exchangePointAndBhc
                                End If
                            End If

                            Dim bjCount As Integer = 0
                            ' The editor's name field gives both the count and the rebar name, so
                            ' "4C20" yields bjCount 4 and name "C20". If no leading number parses,
                            ' the count stays 0 and nothing is drawn.
                            Dim bjName As String = GetInfo(rebarEditor.BtnZjName.EditValue, bjCount)
                            If bjCount <> 0 Then
                                Dim pline As MxDrawLine = startPointAndBhc.bhc.GetLine
                                ' Each placement is a fraction along the edge. dist1 is the edge
                                ' length and dist2 is the nearer click's distance from the edge
                                ' start. The gap between the clicks is divided into bjCount+1
                                ' equal steps. For example, a 1000-long edge with clicks at 200
                                ' and 600 and bjCount 3 gives dxDist 100 and fractions 0.3, 0.4
                                ' and 0.5.
                                Dim dist1 As Double = MxMath.CalcDistance(pline.StartPoint, pline.EndPoint, False)
                                Dim dist2 As Double = Math.Min(MxMath.CalcDistance(pline.StartPoint, startPointAndBhc.pPoint, False), MxMath.CalcDistance(pline.StartPoint, endPointAndBhc.pPoint, False))
                                Dim pDist As Double = MxMath.CalcDistance(startPointAndBhc.pPoint, endPointAndBhc.pPoint, False)
                                Dim bjDist As Double = 1 / (bjCount + 1)
                                Dim dxDist As Double = pDist * bjDist
                                For n = 1 To bjCount
                                    rebarEditor.DrawZj(startPointAndBhc.bhc, bjName, (dist2 + n * dxDist) / dist1, False)
                                Next
                                rebarEditor.currXSymbleColunm.ColumnRebar = rebarEditor.currColumnRebar
                                rebarEditor.UpdataZjStr(False)

                            End If
                            ' After a pair is used, the list is cleared so the next click starts a
                            ' new pair.
                            listPointAndBhc.Clear()
                            Exit For
                        End If
                    Next

                    ' If no later entry matched the start edge, the other entries are dropped and
                    ' only the start is kept, so the next click is paired with the same start.
                    If listPointAndBhc.Count <> 0 Then
                        listPointAndBhc.Clear()
                        listPointAndBhc.Add(startPointAndBhc)
                    End If

                End If
            Loop
        End Sub

        Protected Overrides Sub DynWorldDrawing(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            ' Draws a rubber-band line from the pending start click to the cursor, but only while
            ' exactly one click is waiting.
            If listPointAndBhc.Count = 1 Then
                Dim pMxDrawWorldDraw As MxDrawWorldDraw = e.pWorldDraw
                pMxDrawWorldDraw.SetColorIndex(1)
                pMxDrawWorldDraw.DrawLine(listPointAndBhc(0).pPoint.x, listPointAndBhc(0).pPoint.y, e.dX, e.dY)
            End If

        End Sub

        ''' <summary>
        ''' Splits a name into a leading integer count and the rest, returned as the name. The count
        ''' is written to bjCount only when the leading part is numeric; otherwise the caller's
        ''' value is kept. For example, "12C20" gives count 12 and name "C20".
        ''' </summary>
        Private Function GetInfo(ByVal zjName As String, ByRef bjCount As Integer) As String
            Dim chars() As Char = zjName.ToCharArray
            Dim index As Integer = 0
            ' index stays 0 both when the first character is not a digit and when every character
            ' is a digit.
            For i = 0 To chars.Count - 1
                If Not IsNumeric(chars(i)) Then
                    index = i
                    Exit For
                End If
            Next

            Dim numStr As String = ""
            ' With index 0, only the first character is tested. "C20" leaves the count unchanged
            ' and returns "C20", while all-digit "25" gives count 2 and returns "25". An empty
            ' string has no chars(0) to read.
            If index = 0 Then
                numStr += chars(0)
            Else
                For i = 0 To index - 1
                    numStr += chars(i)
                Next
            End If
            If IsNumeric(numStr) Then
                bjCount = CInt(numStr)
            End If

            Dim zJStr As String = ""
            ' The returned name starts at the first non-digit character. When index is 0, it is
            ' the whole input.
            For i = index To chars.Count - 1
                zJStr += chars(i)
            Next

            Return zJStr
        End Function

    End Class
#End Region
    ''' <summary>
    ''' Places a rebar at a corner of the axis-aligned rectangle whose diagonal runs between two
    ''' picked rebars. The first two clicks pick the rebars, and a third click commits the corner
    ''' shown in the preview.
    ''' </summary>
    Private Class PutAlignment
        Inherits ExcuteSingleSubCmdBase

        ''' <summary>
        ''' form is set from inObjs(0) at the start of CommandRunning, and DynWorldDrawing reads it
        ''' afterwards.
        ''' </summary>
        Private form As RebarEdit
        ''' <summary>
        ''' Holds the picked rebars in click order. Index 0 and index 1 are the two diagonal ends,
        ''' and the text of index 1 is used for the new rebar.
        ''' </summary>
        Private listZjData As New List(Of ZjData)
        ''' <summary>
        ''' pt receives the corner that DynWorldDrawing last found to be valid, or Nothing when the
        ''' cursor gives no valid corner. The third click reads it.
        ''' </summary>
        Private pt As MxDrawPoint = New MxDrawPoint
        ''' <summary>
        ''' isPut becomes True once two rebars are collected. It switches clicks from picking rebars
        ''' to placing one.
        ''' </summary>
        Private isPut As Boolean = False

        Public Sub New(ByVal AxMxDrawX1 As AxMxDrawXLib.AxMxDrawX, ByVal parentExcute As IExcuteCommand)
            MyBase.New(AxMxDrawX1, parentExcute, True)
        End Sub

        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            form = inObjs(0)
            form.SetButton(form.BtnPutAlignment, True)
            Dim uiPrPt As New MxDrawUiPrPoint
            uiPrPt.DynamicInputType = MCAD_DynamicInputType.McDynamicInput_WCS
            uiPrPt.InitUserDraw("请选择第一个主筋")

            Dim excuteStaus As MCAD_McUiPrStatus
            Do While (True)
                ' Clears the selection before each prompt so that an earlier pick does not carry
                ' over into the next one.
                form.AxMxDrawX1.ClearCurrentSelect()
                excuteStaus = uiPrPt.go

                ' Status 0 ends the command and removes the highlight from any rebars already
                ' picked.
                If excuteStaus = 0 Then
                    If Not listZjData Is Nothing Then
                        For Each item As ZjData In listZjData
                            Dim entity As MxDrawEntity = form.AxMxDrawX1.HandleToObject(item.zj.zjHandle)
                            entity.Highlight(False)
                        Next
                    End If

                    form.SetButton(form.BtnPutAlignment, False)
                    Exit Sub
                ElseIf excuteStaus = 1 Then
                    If isPut = False Then
                        ' Picking uses a box of size 10 around the click and takes entities inside
                        ' its outline. GetZjData receives the hits and the list, and its True
                        ' result gates highlighting the list's last entry.
                        Dim box As New CxBox(uiPrPt.value, 10.0)
                        Dim re As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPl(box.ToPolyline, "", Nothing, True, False)
                        If Not re Is Nothing AndAlso re.Count > 0 Then
                            If form.GetZjData(re, listZjData) Then
                                Dim entity As MxDrawEntity = form.AxMxDrawX1.HandleToObject(listZjData(listZjData.Count - 1).zj.zjHandle)
                                entity.Highlight(True)
                                ' Once two rebars are held, later clicks go to the placement
                                ' branch below.
                                If listZjData.Count = 2 Then
                                    isPut = True
                                End If
                            End If

                        End If
                    Else
                        ' A valid preview corner creates the rebar at pt using the second pick's
                        ' info. Without one, the click only resets. Either way, the highlights are
                        ' cleared so the next click picks a new first rebar.
                        If Not pt Is Nothing Then
                            form.Dzj(pt, listZjData(1).zj.info)
                            For Each item As ZjData In listZjData
                                Dim entity As MxDrawEntity = form.AxMxDrawX1.HandleToObject(item.zj.zjHandle)
                                entity.Highlight(False)
                            Next
                            listZjData.Clear()
                            pt = Nothing
                            isPut = False
                        Else
                            For Each item As ZjData In listZjData
                                Dim entity As MxDrawEntity = form.AxMxDrawX1.HandleToObject(item.zj.zjHandle)
                                entity.Highlight(False)
                            Next
                            listZjData.Clear()
                            isPut = False
                        End If
                    End If

                End If

            Loop

        End Sub

        Protected Overrides Sub DynWorldDrawing(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            ' The preview runs only after two rebars are picked. It also decides which corner the
            ' third click will commit.
            If isPut Then
                Dim pt As MxDrawPoint
                pt = New MxDrawPoint
                pt.x = e.dX
                pt.y = e.dY

                ' pt2 and pt3 are the other two corners of the rectangle spanned by the picked
                ' points. For picks at (0,0) and (100,50), they are (0,50) and (100,0).
                Dim pt2 As New MxDrawPoint
                Dim pt3 As New MxDrawPoint
                pt2.x = listZjData(0).zjPoint.x
                pt2.y = listZjData(1).zjPoint.y
                pt3.x = listZjData(1).zjPoint.x
                pt3.y = listZjData(0).zjPoint.y

                ' The cursor is classified against the line from the first pick to the second, and
                ' the corner on the same side is chosen. If the cursor matches neither corner's
                ' side, currPt stays a new default point.
                Dim pt_1 As EnumOrientation = FMMath.JudgePtOrientation1(listZjData(0).zjPoint, listZjData(1).zjPoint, pt)
                Dim pt2_1 As EnumOrientation = FMMath.JudgePtOrientation1(listZjData(0).zjPoint, listZjData(1).zjPoint, pt2)
                Dim pt3_1 As EnumOrientation = FMMath.JudgePtOrientation1(listZjData(0).zjPoint, listZjData(1).zjPoint, pt3)

                Dim currPt As New MxDrawPoint
                If pt_1 = pt2_1 Then
                    currPt = pt2
                ElseIf pt_1 = pt3_1 Then
                    currPt = pt3
                End If
                Dim mBcdCurve As MxDrawPolyline = form.mEageLineClass.mBhc
                ' The corner must lie inside the mBhc outline, within tolerances of 1.0, and must
                ' pass IsCanPut. Otherwise Me.pt is cleared and nothing is drawn, so the next
                ' click will not place a rebar.
                If Not MxMath.IsPointInPolygon(currPt, mBcdCurve, 1.0, 1.0) Then
                    Me.pt = Nothing
                    Exit Sub
                Else
                    If Not form.currColumnRebar.IsCanPut(currPt) Then
                        Me.pt = Nothing
                        Exit Sub
                    Else
                        Me.pt = currPt
                    End If

                End If

                ' Me.pt is used from here on, because the local pt above holds the cursor
                ' position.
                Dim pMxDrawWorldDraw As MxDrawWorldDraw = e.pWorldDraw
                Dim entityList As New List(Of MxDrawEntity)
                Dim circle As MxDrawCircle = GraphicConstruct.ConstructCircle(Me.pt, 10.0)
                entityList.Add(circle)
                Dim pl As MxDrawPolyline = MxMath.PolylineUtil.NewPolyline(circle)
                ' Rebuilds the radius-10 circle as polyline vertices and bulges, so it can serve
                ' as the boundary loop of a solid hatch.
                Dim resbuf As MxDrawResbuf = New MxDrawResbuf
                For i = 0 To (pl.NumVerts - 1)
                    resbuf.AddPoint(pl.GetPointAt(i))
                    resbuf.AddDouble(pl.GetBulgeAt(i))
                Next
                Dim hatch As MxDrawHatch = New MxDrawHatch
                hatch.AppendLoop(2, resbuf)
                entityList.Add(hatch)
                Dim entities(entityList.Count - 1) As MxDrawEntity
                For i = 0 To entityList.Count - 1
                    entities(i) = entityList(i)
                Next
                ' The circle and its hatch are wrapped in one block reference at the corner, drawn
                ' in colour index 1 and ordered behind the label.
                Dim blo As MxDrawBlockReference = GraphicConstruct.ConstructBlockReference(form.AxMxDrawX1, entities, Me.pt, "", False, True)

                form.AxMxDrawX1.SetEntityDrawOrder(blo.ObjectID, -2)
                pMxDrawWorldDraw.SetColorIndex(1)
                pMxDrawWorldDraw.DrawEntity(blo)

                ' The label shows the second pick's info. It is moved so that its centre lands on
                ' the corner, and drawn in colour index 7 on top of the marker.
                Dim dbText As MxDrawText = GraphicConstruct.ConstructText(listZjData(1).zj.info, Me.pt, 0.0, 10.0)
                Dim textpt As MxDrawPoint = GraphicParameter.GetTextCenterPt(dbText)
                dbText.Move(textpt, Me.pt)
                dbText.Lineweight = MCAD_LWEIGHT.Weight_50
                form.AxMxDrawX1.SetEntityDrawOrder(dbText.ObjectID, -1)
                pMxDrawWorldDraw.SetColorIndex(7)
                pMxDrawWorldDraw.DrawEntity(dbText)
                ' Guide lines join each picked rebar to the proposed corner.
                pMxDrawWorldDraw.DrawLine(listZjData(0).zjPoint.x, listZjData(0).zjPoint.y, Me.pt.x, Me.pt.y)
                pMxDrawWorldDraw.DrawLine(listZjData(1).zjPoint.x, listZjData(1).zjPoint.y, Me.pt.x, Me.pt.y)

            End If
        End Sub
    End Class

    ''' <summary>
    ''' Pairs a longitudinal rebar with its centre point. The commands use it to pass ordered rebar
    ''' positions to the editor's drawing methods.
    ''' </summary>
    Private Class ZjData
        Public zj As LongitudinalRebar
        Public zjPoint As New MxDrawPoint
    End Class

    ''' <summary>
    ''' Turns a polygon selection of longitudinal rebars into an ordered loop of centre points. It
    ''' starts from a corner rebar and, at each step, takes the neighbour with the smallest turning
    ''' angle.
    ''' </summary>
    Private Class PutRectangle
        Inherits ExcuteSingleSubCmdBase

        Public Sub New(ByVal AxMxDrawX1 As AxMxDrawXLib.AxMxDrawX, ByVal parentExcute As IExcuteCommand)
            MyBase.New(AxMxDrawX1, parentExcute, False)
        End Sub

        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            Dim rebarEditor As RebarEdit = inObjs(0)
            rebarEditor.SetButton(rebarEditor.BtnPutRectangle, True)

            Dim result As Boolean
            ' Repeats polygon selections until the user escapes, right-clicks or cancels, or
            ' enters a keyword with nothing selected.
            Do While (True)
                rebarEditor.AxMxDrawX1.ClearCurrentSelect()
                Dim ss As MxDrawSelectionSet = New MxDrawSelectionSet
                ss.Select(MCAD_McSelect.McSelectPolygon, Nothing, Nothing, Nothing)
                Dim exitState As MxExitState = MxCustomMethod.GetExitCommandState(rebarEditor.AxMxDrawX1)
                If exitState = MxExitState.Escape Or exitState = MxExitState.RightClick Then
                    result = True
                Else
                    result = exitState = MxExitState.Cancel
                End If


                If result Then
                    rebarEditor.SetButton(rebarEditor.BtnPutRectangle, False)
                    Exit Sub
                End If

                If exitState = MxExitState.KeyWord AndAlso ss.Count = 0 Then
                    rebarEditor.SetButton(rebarEditor.BtnPutRectangle, False)
                    Exit Sub
                End If

                ' Selected entities are matched to the manager's rebars by handle, and entities
                ' that are not rebars are skipped. Fewer than two matches draws nothing and
                ' prompts again.
                Dim listZJ As New List(Of LongitudinalRebar)
                For n = 0 To ss.Count - 1
                    For Each zj As LongitudinalRebar In rebarEditor.currColumnRebar.pRebarManage.ListLongitudinalRebar
                        If zj.zjHandle = ss.Item(n).handle Then
                            listZJ.Add(zj)
                            Exit For
                        End If
                    Next
                Next

                If listZJ.Count > 1 Then
                    Dim listZjData As New List(Of ZjData)
                    Dim startZjData As New ZjData
                    ' A rebar replaces the current start when its x is smaller than or within 0.1
                    ' of the current x, and its y is likewise. On a rectangular layout, this
                    ' settles on the smallest-x, smallest-y corner. When no rebar is better on
                    ' both axes, the one earlier in list order stays.
                    Dim lefScale As Double = Double.MaxValue
                    Dim topScale As Double = Double.MaxValue
                    For Each zj As LongitudinalRebar In listZJ
                        If zj.centerPtDx <= lefScale Then
                            If zj.centerPtDy <= topScale Then
                                Dim pt As New MxDrawPoint
                                pt.x = zj.centerPtDx
                                pt.y = zj.centerPtDy
                                startZjData.zj = zj
                                startZjData.zjPoint = pt
                                lefScale = zj.centerPtDx
                                topScale = zj.centerPtDy
                            Else
                                If Math.Abs(zj.centerPtDy - topScale) < 0.1 Then
                                    Dim pt As New MxDrawPoint
                                    pt.x = zj.centerPtDx
                                    pt.y = zj.centerPtDy
                                    startZjData.zj = zj
                                    startZjData.zjPoint = pt
                                    lefScale = zj.centerPtDx
                                    If zj.centerPtDy <= topScale Then
                                        topScale = zj.centerPtDy
                                    End If
                                End If

                            End If
                        Else
                            If Math.Abs(zj.centerPtDx - lefScale) < 0.1 Then
                                If zj.centerPtDy <= topScale Then
                                    Dim pt As New MxDrawPoint
                                    pt.x = zj.centerPtDx
                                    pt.y = zj.centerPtDy
                                    startZjData.zj = zj
                                    startZjData.zjPoint = pt
                                    topScale = zj.centerPtDy
                                    If zj.centerPtDx <= lefScale Then
                                        lefScale = zj.centerPtDx
                                    End If
                                Else
                                    If Math.Abs(zj.centerPtDy - topScale) < 0.1 Then
                                        Dim pt As New MxDrawPoint
                                        pt.x = zj.centerPtDx
                                        pt.y = zj.centerPtDy
                                        startZjData.zj = zj
                                        startZjData.zjPoint = pt
                                        If zj.centerPtDx <= lefScale Then
                                            lefScale = zj.centerPtDx
                                        End If
                                        If zj.centerPtDy <= topScale Then
                                            topScale = zj.centerPtDy
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next

                    listZjData.Add(startZjData)

                    ' The first step measures angles from a reference point 100 units below the
                    ' start, so the first edge is chosen relative to a fixed downward direction.
                    Dim refPt As New MxDrawPoint
                    refPt.x = startZjData.zjPoint.x
                    refPt.y = startZjData.zjPoint.y - 100

                    Dim first As Boolean = True
                    Do While (True)
                        Dim endZjData As New ZjData
                        ' The walk stops once the newest point is back on the start, within a
                        ' tolerance of 1.0, so the loop is closed.
                        If listZjData.Count > 1 Then
                            If MxMath.IsSamePoint(listZjData(0).zjPoint, listZjData(listZjData.Count - 1).zjPoint, 1.0) Then
                                Exit Do
                            End If

                        End If

                        ' miniAngle tracks the smallest turning angle found in this step. minDist
                        ' breaks ties between candidates whose angles are within 0.1.
                        Dim miniAngle As Double = Double.MaxValue
                        Dim minDist As Double = Double.MinValue
                        For Each zj As LongitudinalRebar In listZJ
                            If zj.zjHandle = listZjData(listZjData.Count - 1).zj.zjHandle Then
                                Continue For
                            End If

                            Dim pt As New MxDrawPoint
                            pt.x = zj.centerPtDx
                            pt.y = zj.centerPtDy
                            Dim angle As Double = 0.0
                            ' After the first step, the reference is MxMath.GetExtendPoint applied
                            ' to the previous segment with 100. Candidates whose angle is more
                            ' than 181 from it are skipped.
                            If first Then
                                angle = MxMath.GetTwoLineRotateAngle(refPt, listZjData(listZjData.Count - 1).zjPoint, pt)
                            Else
                                Dim str2 As MxDrawPoint = MxMath.GetExtendPoint(listZjData(listZjData.Count - 2).zjPoint, listZjData(listZjData.Count - 1).zjPoint, 100)
                                angle = MxMath.GetTwoLineRotateAngle(str2, listZjData(listZjData.Count - 1).zjPoint, pt)
                                If angle - 181 > 0 Then
                                    Continue For
                                End If
                            End If

                            ' When two candidates have nearly the same angle, as happens when
                            ' rebars lie on one line, the one farther away wins, provided it is
                            ' farther than the distance recorded with the current best angle.
                            If Math.Abs(angle - miniAngle) < 0.1 Then
                                Dim d As Double = MxMath.CalcDistance(listZjData(listZjData.Count - 1).zjPoint, pt, False)
                                If d > minDist Then
                                    endZjData.zj = zj
                                    endZjData.zjPoint = pt
                                    If angle < miniAngle Then
                                        miniAngle = angle
                                    End If

                                End If
                            ElseIf angle < miniAngle Then
                                ' A strictly smaller angle replaces the candidate and records its
                                ' distance for later tie checks.
                                minDist = MxMath.CalcDistance(listZjData(listZjData.Count - 1).zjPoint, pt, False)
                                endZjData.zj = zj
                                endZjData.zjPoint = pt
                                miniAngle = angle

                            End If

                        Next
                        ' The current last rebar is skipped only by handle. The start rebar is
                        ' never removed from listZJ, so the walk can come back to it and close.
                        first = False

                        If endZjData.zj Is Nothing Then
                            Exit Do
                        End If
                        ' Removing the chosen rebar keeps it from being picked twice, except for
                        ' the start, which stays available.
                        listZJ.Remove(endZjData.zj)
                        listZjData.Add(endZjData)

                    Loop

                    ' With only two rebars, the walk gives start, other and start. The closing
                    ' repeat is dropped so DrawGj gets just the two points. Longer loops keep
                    ' their closing repeat of the start.
                    If listZjData.Count = 3 Then
                        If MxMath.IsSamePoint(listZjData(0).zjPoint, listZjData(listZjData.Count - 1).zjPoint, 1.0) Then
                            listZjData.Remove(listZjData(listZjData.Count - 1))
                        End If
                    End If

                    ' The loop is drawn before the column symbol receives the updated rebar set
                    ' and before the description text is refreshed.
                    rebarEditor.DrawGj(listZjData)
                    rebarEditor.currXSymbleColunm.ColumnRebar = rebarEditor.currColumnRebar
                    rebarEditor.UpdataGjStr(False)
                End If


            Loop
        End Sub
    End Class

#Region "多线插筋命令"
    Partial Private Class PutMultline
        Inherits ExcuteSingleSubCmdBase

        ''' <summary>
        ''' form and listZjData are not assigned in the constructor.
        ''' </summary>
        Private form As RebarEdit
        Private listZjData As List(Of ZjData)

        ''' <summary>
        ''' Only passes the drawing control and parent command to the base, with True as the third
        ''' argument.
        ''' </summary>
        Public Sub New(ByVal AxMxDrawX1 As AxMxDrawXLib.AxMxDrawX, ByVal parentExcute As IExcuteCommand)
            MyBase.New(AxMxDrawX1, parentExcute, True)
        End Sub
    End Class
#End Region
End Class
