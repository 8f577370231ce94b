' Runs four interactive commands of the RebarEdit control inside the MxDraw view: a chain of
' straight segments drawn with form.DrawGj, circles drawn with DrawCircleGj, three-point arcs
' drawn with DrawArcGj, and bulk editing of rebar info text. Each CommandRunning gets the
' RebarEdit as inObjs(0), marks its button active with SetButton, loops on a point prompt or a
' selection, and resets the button when it leaves. A clicked point becomes ZjData by collecting
' the entities inside a CxBox around it and passing them to form.GetZjData. Results go back by
' assigning form.currColumnRebar to currXSymbleColunm.ColumnRebar and refreshing the text with
' UpdataGjStr or UpdataZjStr. DynWorldDrawing draws the rubber-band preview from the same
' listZjData that CommandRunning fills, so that list is the state the two share.
Imports BelneVia.Box
Imports CxFmCommon.Click
Imports BelneVia.Command
Imports CxFmCommon.Key
Imports CxFmCommon.Window

Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxGraphic

Imports RenraRio.Rebar
Imports CxFmFunctionLibraryDM.SectionMap
Imports CxFmToolDM.CadHelper
Imports DevControlEx.CxFrmBaseV
Imports DevExpress.XtraEditors
Imports MxDrawXLib

Partial Public Class RebarEdit
    Inherits System.Windows.Forms.UserControl

#Region "画模式下，添加混凝土边界"

    ''' <summary>
    ''' 连续绘制钢筋中心点
    ''' </summary>
    ''' <remarks></remarks>
    Partial Private Class PutMultline
        Inherits ExcuteSingleSubCmdBase

        ''' <summary>
        ''' Runs until cancel. Each accepted pick can add a red temporary segment between the two
        ''' latest points. Any status other than OK or cancel commits the chain through DrawGj and
        ''' starts a new one without leaving the command. Example: picks A, B and C give segments
        ''' A–B and B–C; a later commit passes [A, B, C] to DrawGj and erases both segments.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            '获取初始化窗体
            form = CType(inObjs(0), RebarEdit)
            form.SetButton(form.BtnPutMultline, True)

            Dim drawpoint As New MxDrawUiPrPoint
            drawpoint.DynamicInputType = MCAD_DynamicInputType.MxDrawPoint
            drawpoint.InitUserDraw(GetResMsg(CJMsgResource.MsgType.CommandPromptDrawPoint))

            ' listZjData is a field, not a local, because DynWorldDrawing reads it to draw the
            ' preview line.
            listZjData = New List(Of ZjData)
            Dim listLine As New List(Of MxDrawLine)
            While True
                form.AxMxDrawX1.ClearCurrentSelect()
                Dim state As MCAD_McUiPrStatus = drawpoint.go()
                ' Cancel discards the uncommitted chain: the red segments are erased, but
                ' listZjData is never passed to DrawGj.
                If state = MCAD_McUiPrStatus.MxDrawPrCancel Then '返回 
                    If listLine.Count > 0 Then
                        For Each line As MxDrawLine In listLine
                            line.Erase()
                        Next
                    End If
                    form.SetButton(form.BtnPutMultline, False)
                    Exit While
                ElseIf state = MCAD_McUiPrStatus.MxDrawPrOK Then
                    ' Picking is by hit area: the entities inside a box of size 10 around the
                    ' clicked point are collected. A click that hits nothing, or for which
                    ' GetZjData returns False, adds no segment.
                    Dim box As New CxBox(drawpoint.value(), 10)
                    Dim entityList As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfPl(box.ToPolyline, "", Nothing, True, False)
                    If Not entityList Is Nothing AndAlso entityList.Count > 0 Then
                        If form.GetZjData(entityList, listZjData) Then
                            '绘连线
                            If listZjData.Count > 1 Then
                                Dim pt1 As MxDrawPoint = listZjData(listZjData.Count - 2).zjPoint
                                Dim pt2 As MxDrawPoint = listZjData(listZjData.Count - 1).zjPoint
                                Dim line As MxDrawLine = CType(form.AxMxDrawX1.ObjectIdToObject(form.AxMxDrawX1.DrawLine(pt1.x, pt1.y, pt2.x, pt2.y)), MxDrawLine)
                                line.colorIndex = MCAD_COLOR.MxDrawRed
                                listLine.Add(line)
                            End If
                        End If
                    End If
                Else
                    ' On commit the chain is drawn, the column symbol gets the current rebar and
                    ' the text is refreshed. The point list and the temporary lines are then
                    ' reset, so the next click begins a fresh chain.
                    form.DrawGj(listZjData)
                    form.currXSymbleColunm.ColumnRebar = form.currColumnRebar

                    form.UpdataGjStr(False)
                    listZjData.Clear()
                    If listLine.Count > 0 Then
                        For Each line As MxDrawLine In listLine
                            line.Erase()
                        Next
                    End If
                    listLine.Clear()
                End If
            End While
        End Sub

        Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            ' Nothing is previewed until the first point is accepted. After that, a line in colour
            ' index 1 follows the cursor from the last point.
            If listZjData.Count > 0 Then
                Dim worldDraw As MxDrawWorldDraw = CType(e.pWorldDraw, MxDrawWorldDraw)
                worldDraw.SetColorIndex(1)
                worldDraw.DrawLine(listZjData(listZjData.Count - 1).zjPoint.x, listZjData(listZjData.Count - 1).zjPoint.y, e.dX, e.dY)
            End If
        End Sub
    End Class

#End Region

#Region "画模式下，添加混凝土边界"

    ''' <summary>
    ''' 设置钢筋圆心点击后，点击添加圆
    ''' </summary>
    ''' <remarks></remarks>
    Private Class PutCircle
        Inherits ExcuteSingleSubCmdBase
        Private form As RebarEdit
        Public Sub New(ByVal AxMxDrawX1 As AxMxDrawXLib.AxMxDrawX, ByVal parentExcute As IExcuteCommand)
            MyBase.New(AxMxDrawX1, parentExcute, True)
        End Sub
        ''' <summary>
        ''' Each accepted pick draws a circle at once, so no chain is kept between picks. Any status
        ''' other than OK ends the command.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            form = CType(inObjs(0), RebarEdit)
            form.SetButton(form.BtnPutCircle, True)
            Dim drawpoint As New MxDrawUiPrPoint
            drawpoint.DynamicInputType = MCAD_DynamicInputType.MxDrawPoint
            drawpoint.InitUserDraw(GetResMsg(CJMsgResource.MsgType.CommandPromptDrawPoint))

            ' The list is local and grows with every pick, but only its last entry is used for
            ' each circle.
            Dim listZjData As New List(Of ZjData)
            While True
                form.AxMxDrawX1.ClearCurrentSelect()
                Dim state As MCAD_McUiPrStatus = drawpoint.go()
                If state = MCAD_McUiPrStatus.MxDrawPrOK Then
                    Dim box As New CxBox(drawpoint.value(), 10)
                    Dim entityList As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfPl(box.ToPolyline, "", Nothing, True, False)
                    If Not entityList Is Nothing AndAlso entityList.Count > 0 Then
                        If form.GetZjData(entityList, listZjData) Then
                            ' The circle is built from the last picked ZjData and the shared
                            ' centre form.mEageLineClass.mCenterPt.
                            form.DrawCircleGj(listZjData(listZjData.Count - 1), form.mEageLineClass.mCenterPt)
                            form.currXSymbleColunm.ColumnRebar = form.currColumnRebar

                            form.UpdataGjStr(False)
                        End If
                    End If
                Else
                    form.SetButton(form.BtnPutCircle, False)
                    Exit While
                End If
            End While
        End Sub

        Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            Dim worldDraw As MxDrawWorldDraw = CType(e.pWorldDraw, MxDrawWorldDraw)
            worldDraw.SetColorIndex(1)

            Dim pt As New MxDrawPoint
            pt.x = e.dX
            pt.y = e.dY
            ' The preview radius is the CalcDistance result between the cursor and the shared
            ' centre. This relies on form, which is set in CommandRunning.
            Dim radius As Double = MxMath.GeometryMath.CalcDistance(pt, form.mEageLineClass.mCenterPt, False)
            worldDraw.DrawCircle(form.mEageLineClass.mCenterPt.x, form.mEageLineClass.mCenterPt.y, radius)
        End Sub
    End Class

#End Region

#Region "画模式下，添加混凝土边界"

    ''' <summary>
    ''' 绘制圆弧
    ''' </summary>
    ''' <remarks></remarks>
    Private Class PutArc
        Inherits ExcuteSingleSubCmdBase
        Private form As RebarEdit
        Private listZjData As List(Of ZjData)
        Public Sub New(ByVal AxMxDrawX1 As AxMxDrawXLib.AxMxDrawX, ByVal parentExcute As IExcuteCommand)
            MyBase.New(AxMxDrawX1, parentExcute, True)
        End Sub
        ''' <summary>
        ''' Arcs are built from three accepted picks, and the end of each arc becomes the start of
        ''' the next. Example: picks A, B and C draw an arc from [A, B, C] and leave the list as
        ''' [C]; picks D and E then draw an arc from [C, D, E].
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            form = CType(inObjs(0), RebarEdit)
            form.SetButton(form.BtnPutArc, True)
            Dim drawpoint As New MxDrawUiPrPoint
            drawpoint.DynamicInputType = MCAD_DynamicInputType.MxDrawPoint
            drawpoint.InitUserDraw(GetResMsg(CJMsgResource.MsgType.CommandPromptDrawPoint))

            listZjData = New List(Of ZjData)
            ' Holds the most recent pick so it can seed the list again after the list is cleared.
            Dim lastZjData As New ZjData
            While True
                form.AxMxDrawX1.ClearCurrentSelect()
                Dim state As MCAD_McUiPrStatus = drawpoint.go()
                If state = MCAD_McUiPrStatus.MxDrawPrOK Then
                    Dim box As New CxBox(drawpoint.value(), 10)
                    Dim entityList As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfPl(box.ToPolyline, "", Nothing, True, False)
                    If Not entityList Is Nothing AndAlso entityList.Count > 0 Then
                        If form.GetZjData(entityList, listZjData) Then
                            lastZjData = listZjData(listZjData.Count - 1)
                            ' With fewer than three points nothing is drawn yet; only the preview
                            ' shows progress.
                            If listZjData.Count = 3 Then
                                form.DrawArcGj(listZjData)
                                form.currXSymbleColunm.ColumnRebar = form.currColumnRebar

                                form.UpdataGjStr(False)
                                listZjData.Clear()
                                listZjData.Add(lastZjData)
                            End If
                        End If
                    End If
                Else
                    form.SetButton(form.BtnPutArc, False)
                    Exit While
                End If
            End While
        End Sub

        Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            ' What is previewed depends on how many points are waiting. With one point, a line
            ' runs to the cursor. With two, the arc ConstructArc builds from the first point, the
            ' cursor and the second point, in that argument order, is shown. With any other count
            ' nothing is drawn.
            If listZjData.Count = 1 Then
                Dim worldDraw As MxDrawWorldDraw = CType(e.pWorldDraw, MxDrawWorldDraw)
                worldDraw.SetColorIndex(1)
                worldDraw.DrawLine(listZjData(listZjData.Count - 1).zjPoint.x, listZjData(listZjData.Count - 1).zjPoint.y, e.dX, e.dY)
            ElseIf listZjData.Count = 2 Then
                Dim worldDraw As MxDrawWorldDraw = CType(e.pWorldDraw, MxDrawWorldDraw)
                worldDraw.SetColorIndex(1)

                Dim pt As New MxDrawPoint
                pt.x = e.dX
                pt.y = e.dY
                Dim arc As MxDrawArc = GraphicConstruct.ConstructArc(listZjData(listZjData.Count - 2).zjPoint,
                                                               pt,
                                                               listZjData(listZjData.Count - 1).zjPoint)
                ' A frame where ConstructArc returns Nothing draws no preview.
                If Not arc Is Nothing Then
                    worldDraw.DrawEntity(arc)
                End If
            End If
        End Sub
    End Class

#End Region

#Region "修改钢筋类型的大小值"

    ''' <summary>
    ''' Each pass takes one selection and maps the selected entities to LongitudinalRebar and
    ''' HoopingRebar items by handle. It then opens DataModifyFrm with their distinct info strings,
    ''' so all of them can be set to one value.
    ''' </summary>
    Private Class DataModify
        Inherits ExcuteSingleSubCmdBase
        Public Sub New(ByVal AxMxDrawX1 As AxMxDrawXLib.AxMxDrawX, ByVal parentExcute As IExcuteCommand)
            MyBase.New(AxMxDrawX1, parentExcute, False)
        End Sub
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            Dim form As RebarEdit = CType(inObjs(0), RebarEdit)
            form.SetButton(form.BtnDataModify, True)
            While True
                form.AxMxDrawX1.ClearCurrentSelect()
                Dim select_set As New MxDrawSelectionSet
                select_set.Select(MCAD_McSelect.MxDrawSelectObject, Nothing, Nothing, Nothing)
                ' The exit state is read after Select returns. Only Back, TabClick, Enter or
                ' DoubleClick end the command; any other state goes on to process whatever was
                ' selected.
                Dim exitState As MxExitState = MxCustomMethod.GetExitCommandState(form.AxMxDrawX1)
                If exitState = MxExitState.Back OrElse
              exitState = MxExitState.TabClick OrElse
                exitState = MxExitState.Enter OrElse
                exitState = MxExitState.DoubleClick Then
                    form.SetButton(form.BtnDataModify, False)
                    Exit While
                End If

                Dim listZj As New List(Of LongitudinalRebar)
                Dim listGj As New List(Of HoopingRebar)
                ' Each selected entity is checked against both rebar lists. Exit For stops at the
                ' first equal handle, so one entity adds at most one rebar from each list.
                For i As Integer = 0 To select_set.Count - 1
                    For Each zj As LongitudinalRebar In form.currColumnRebar.pRebarManage.ListLongitudinalRebar
                        If zj.zjHandle = select_set.Item(i).handle Then
                            listZj.Add(zj)
                            Exit For
                        End If
                    Next

                    For Each gj As HoopingRebar In form.currColumnRebar.pRebarManage.ListHoopingRebar
                        If gj.gjHandle = select_set.Item(i).handle Then
                            listGj.Add(gj)
                            Exit For
                        End If
                    Next
                Next

                ' Collects the distinct info values in first-seen order, and the first one becomes
                ' the preselected combo item. Example: infos "a", "b", "a" give ["a", "b"], with
                ' "a" selected.
                Dim listZjValue As New List(Of String)
                For Each zj As LongitudinalRebar In listZj
                    If Not listZjValue.Contains(zj.info) Then
                        listZjValue.Add(zj.info)
                    End If
                Next

                Dim listGjValue As New List(Of String)
                For Each gj As HoopingRebar In listGj
                    If Not listGjValue.Contains(gj.info) Then
                        listGjValue.Add(gj.info)
                    End If
                Next

                ' isZjOrGjOrAll is 2 when both kinds were matched, 0 for LongitudinalRebar only
                ' and 1 for HoopingRebar only. When nothing matched, no dialog opens.
                If listZjValue.Count > 0 AndAlso listGjValue.Count > 0 Then
                    Dim frmDataModify As New DataModifyFrm
                    frmDataModify.isZjOrGjOrAll = 2
                    frmDataModify.CbL.Properties.Items.AddRange(listZjValue)
                    frmDataModify.CbL.SelectedItem = listZjValue(0)
                    frmDataModify.CbH.Properties.Items.AddRange(listGjValue)
                    frmDataModify.CbH.SelectedItem = listGjValue(0)

                    frmDataModify.ShowDialog()
                    If frmDataModify.DialogResult = DialogResult.OK Then
                        ' On OK every matched rebar takes the combo text, including those whose
                        ' info differed from the shown item. LongitudinalRebar items are also
                        ' passed one by one to UpdataZj, while HoopingRebar items only have info
                        ' set before the text refresh.
                        For Each zj As LongitudinalRebar In listZj
                            zj.info = frmDataModify.CbL.Text
                            form.UpdataZj(zj)
                        Next

                        For Each gj As HoopingRebar In listGj
                            gj.info = frmDataModify.CbH.Text
                        Next

                        form.UpdataZjStr(False)
                        form.UpdataGjStr(False)
                        form.currXSymbleColunm.ColumnRebar = form.currColumnRebar
                    End If
                    ' The dialog is disposed whatever the result, because a form shown with
                    ' ShowDialog is not disposed when it closes.
                    frmDataModify.Dispose()
                Else
                    If listZjValue.Count > 0 Then
                        Dim frmDataModify As New DataModifyFrm
                        frmDataModify.isZjOrGjOrAll = 0
                        frmDataModify.CbL.Properties.Items.AddRange(listZjValue)
                        frmDataModify.CbL.SelectedItem = listZjValue(0)

                        frmDataModify.ShowDialog()
                        If frmDataModify.DialogResult = DialogResult.OK Then
                            For Each zj As LongitudinalRebar In listZj
                                zj.info = frmDataModify.CbL.Text
                                form.UpdataZj(zj)
                            Next

                            form.UpdataZjStr(False)
                            form.currXSymbleColunm.ColumnRebar = form.currColumnRebar
                        End If
                        frmDataModify.Dispose()
                    ElseIf listGjValue.Count > 0 Then
                        Dim frmDataModify As New DataModifyFrm
                        frmDataModify.isZjOrGjOrAll = 1
                        frmDataModify.CbH.Properties.Items.AddRange(listGjValue)
                        frmDataModify.CbH.SelectedItem = listGjValue(0)

                        frmDataModify.ShowDialog()
                        If frmDataModify.DialogResult = DialogResult.OK Then
                            For Each gj As HoopingRebar In listGj
                                gj.info = frmDataModify.CbH.Text
                            Next

                            form.UpdataGjStr(False)
                            form.currXSymbleColunm.ColumnRebar = form.currColumnRebar
                        End If
                        frmDataModify.Dispose()
                    End If
                End If

                ' The view is redrawn on every pass, including passes where nothing matched.
                form.AxMxDrawX1.UpdateDisplay()
            End While
        End Sub
    End Class

#End Region
End Class
