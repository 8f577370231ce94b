' Implements the interactive board-drawing command: while it is active it shows board options and
' lets the user trace board lines, then turns each closed loop of those lines into a board or
' raft-foundation board instance. DrawNewBoardByDraw gathers the board-line custom entities, drops
' zero-length ones, and chains the rest end to end through repeated GetNextPt calls into one
' polyline per loop, each kept in a BoardLineData. A loop is accepted only if it is closed,
' JudgeIsCross finds no self-crossing and JudgeIsOverlap finds no intersection with another loop.
' Accepted loops become instances and their source lines are erased; rejected lines stay after Ok
' or are erased on Cancel, and OnClosed erases any board lines still left.
Imports BelneVia
Imports BelneVia.Command
Imports RenraRio

Imports CxFmLib
Imports AlriDor
Imports CxFmLib.PubModule
Imports System.Text
Imports CxFmCommon.Calculate
Imports CxFmLD
Imports CxFmDBDM
Imports CxFmLibDM.PubModule
Imports RenraRio.CxEvent
Imports RaldaZa.MxBase.MxGraphic.EntityFilter
Imports RaldaZa.MxBase.MxMath
Imports RenraRio.XDbInstance
Imports RenraRio.XDbSymble
Imports CxFmCommonDM
Imports Dradefen.NetExtension
Imports RaldaZa.MxBase
Imports RenraRio.XDbSymble.XSymbleAttrPresent
Imports CxFmUIDM
Imports CxFmUIDM.XUiDrawParam
Imports MxDrawXLib
Imports AxMxDrawXLib
Imports MxDrawXLib.MxDrawPointClass
Namespace CxFmLib
Public Class DrawBoard
    Inherits ExcuteMixedBase

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Prepares the command before drawing: starts the parameter handlers, copies the activity type
    ''' into BoardOrRampBoard, shows the board option control, starts attribute lookup on the active
    ''' node's symbol, clears BoardLastPt and hands control to the general drawing routine with the
    ''' Board draw type.
    ''' </summary>
    Protected Overrides Function Executing(pCadObj As AxMxDrawX, ParamArray inargs() As Object) As Boolean
        Param.StartPressExcuteExitExcute()
        Param.StartPressFloorExitExcute()
        Param.StartPressCategoryTypeExitExcute()
        m_UiM.DrawParam.BoardOrRampBoard = m_UiM.ActivityType
        m_UiM.DrawParam.BoardIsShow = 3
        m_UiM.ControlManage.SetVisible(EControlName.BoardOption, True)
        LookUpAttr.Start(Me, m_UiM.ActivityCptNode.Sy)
        m_UiM.DrawParam.BoardLastPt = Nothing
        GeneralDrawingMethod.PutOnDrawingGeneral(EDrawType.Board, Nothing, True)
        Return True
    End Function

    Public Overrides Function GetName() As String
        Return "绘制底板"
    End Function

    Protected Overrides Sub OnClosed()
        LookUpAttr.Close()

        ' Filters by the board-line entity type name, then keeps only entities whose
        ' component-name string equals the board-line label, so other entities of that type
        ' survive the cleanup.
        Dim listret() As MxDrawXLib.MxDrawEntity = MxGraphic.GraphicFilter.GetAllEntity("", EnumEx.GetName(EntType._BoardLine), False)
        Dim reboardline As List(Of MxDrawCustomEntity) = New List(Of MxDrawCustomEntity)
        If listret IsNot Nothing Then
            For Each line As MxDrawEntity In listret
                Dim l As MxDrawCustomEntity = line
                ' 底板线的新实体
                If l.GetString(BoardLine.GetBoardLine_BoardLine_LineComponentId_ChName) = "底板线" Then
                    reboardline.Add(l)
                End If
            Next
        End If
        ' Erasing is done in a second loop, after collection has finished walking the filter
        ' result.
        For Each itemreboardline As MxDrawCustomEntity In reboardline
            Dim rxitemreboardline As IMxDrawCustomEntity = itemreboardline
            rxitemreboardline.Erase()
        Next
        ' Refreshes the view so the erased lines disappear, then resets the show flag and hides
        ' the board options that Executing turned on.
        m_DbM.CptCadObj.UpdateDisplay()
        m_UiM.DrawParam.BoardIsShow = 0

        m_UiM.ControlManage.SetVisible(EControlName.BoardOption, False)

    End Sub


    ''' <summary>
    ''' 根据画线的实体绘制面自动生成底板
    ''' </summary>
    ''' <param name="isCancle">是否为撤销（退格）事件触发</param>
    Public Shared Sub DrawNewBoardByDraw(ByVal isCancle As Boolean)
        ' Collects the board lines with the same type-name and label filter used by OnClosed.
        Dim listret() As MxDrawXLib.MxDrawEntity = MxGraphic.GraphicFilter.GetAllEntity("", EnumEx.GetName(EntType._BoardLine), False)
        Dim listBoardDraw As List(Of MxDrawCustomEntity) = New List(Of MxDrawCustomEntity)
        If listret IsNot Nothing Then
            For Each line As MxDrawEntity In listret
                ' 画底板线的实体
                Dim l As MxDrawCustomEntity = line
                If l.GetString(BoardLine.GetBoardLine_BoardLine_LineComponentId_ChName) = "底板线" Then
                    listBoardDraw.Add(l)
                End If
            Next
        End If
        ' Without user-manager state nothing can be built, so every collected line is erased and
        ' the command is closed.
        If m_UiM Is Nothing Then
            MsgBox("当前用户绘制情况未知（不存在），请重新登录程序再试", MsgBoxStyle.OkOnly, "操作")
            For Each _cus As MxDrawCustomEntity In listBoardDraw
                Dim rcus As IMxDrawCustomEntity = _cus
                rcus.Erase()
            Next
            ExcuteCmdManager.CloseEndExcute()
            Exit Sub
        End If

        ' Each check below ends through ExitFun, which erases the lines and closes the command: no
        ' active panel, panel in check mode, no symbol, or a symbol that is neither an
        ' XSymbleBoard nor an XSymbleRaftFoundationBoard.
        If m_UiM.ActivityDockPanal Is Nothing Then
            ExitFun(listBoardDraw)
            Exit Sub
        End If

        If m_UiM.ActivityDockPanal.IsCheckModel Then
            ExitFun(listBoardDraw)
            Exit Sub
        End If
        If m_UiM.ActivityCptNode.NewXSymbleOfType Is Nothing Then
            ExitFun(listBoardDraw)
            Exit Sub
        End If
        If m_UiM.ActivityCptNode.NewXSymbleOfType.myXSymble Is Nothing Then
            ExitFun(listBoardDraw)
            Exit Sub
        End If
        If Not TypeOf m_UiM.ActivityCptNode.NewXSymbleOfType.myXSymble Is XSymbleBoard Then
            If TryCast(m_UiM.ActivityCptNode.NewXSymbleOfType.myXSymble, XSymbleRaftFoundationBoard) Is Nothing Then
                ExitFun(listBoardDraw)
                Exit Sub
            End If
        End If
        ' With no lines, a cancel event simply closes the command; otherwise Ok returns with the
        ' command still open for more drawing and Cancel closes it.
        If listBoardDraw.Count = 0 Then
            '收到没有封闭的面时应该可以退出指令而不是一直提示绘制
            If isCancle Then
                ExcuteCmdManager.CloseEndExcute()
                Exit Sub
            Else
                Dim bt1 = MsgBox("没有封闭的图形，请重新绘制,或点击取消退制指令", MsgBoxStyle.OkCancel, "操作")
                If bt1 = MsgBoxResult.Ok Then
                    Exit Sub
                ElseIf bt1 = MsgBoxResult.Cancel Then
                    ExcuteCmdManager.CloseEndExcute()
                    Exit Sub
                End If
            End If
        End If
        '删除图形上重复的线
        Dim i As Integer = 0
        ' Removes lines whose two location points lie within 1 unit of each other; the index
        ' advances only when nothing was removed, because RemoveAt shifts later items down into
        ' slot i.
        While i <= listBoardDraw.Count - 1
            Dim linePt As MxDrawPoint() = XComponentParam.GetCurveComponentLocationPoints(listBoardDraw(i))
            If MxMath.GeometryMath.IsSamePoint(linePt(0), linePt(1), 1) Then
                Dim ixentity As IMxDrawCustomEntity = listBoardDraw(i)
                ixentity.Erase()
                listBoardDraw.RemoveAt(i)
            Else
                i = i + 1
            End If
        End While
        ' A cancel event with lines present erases every remaining line and closes the command
        ' instead of building boards.
        If isCancle Then
            For Each _cus As MxDrawCustomEntity In listBoardDraw
                Dim rcus As IMxDrawCustomEntity = _cus
                rcus.Erase()
            Next
            ExcuteCmdManager.CloseEndExcute()
            Exit Sub
        End If
        '此列表数是有多少个封闭的面
        Dim listBoardLineData As New List(Of BoardLineData)
        Dim pId = -1
        ' Each pass removes at least the seed line from listBoardDraw, so the loop ends; pId
        ' values run 0, 1, 2 and so on, and JudgeIsOverlap relies on them being distinct.
        While listBoardDraw.Count <> 0
            pId = pId + 1
            Dim newBoardLineData As New BoardLineData
            newBoardLineData.pId = pId
            newBoardLineData.listCus.Add(listBoardDraw(0))

            Dim pPolyline As New MxDrawPolyline
            '定义线起点基点
            Dim newPt As New MxDrawPoint
            'listBoardDraw[i]是绘制一个一个图形，i是0开始，找到线的起点放在新实体内
            Dim bulge As Double = XComponentParam.GetCurveComponentBulge(listBoardDraw(0))
            Dim pPt = XComponentParam.GetCurveComponentLocationPoints(listBoardDraw(0))
            ' The seed line's start becomes the first vertex, carrying the bulge of the segment
            ' that leaves it, and newPt becomes its end point, where the search for the next line
            ' resumes.
            If bulge = 0 Then
                pPolyline.AddVertexAt(pPt(0))
                newPt = pPt(1)
            ElseIf bulge <> 0 Then
                pPolyline.AddVertexAt(pPt(0), bulge)
                newPt = pPt(1)
            End If

            '某个面的第一根线画完后删除
            listBoardDraw.RemoveAt(0)
            Dim isHaveNext As Boolean = True
            ' GetNextPt sets isHaveNext to False whenever it does not find exactly one continuing
            ' line, which ends this loop's chain.
            While (isHaveNext)
                isHaveNext = True
                GetNextPt(newBoardLineData, listBoardDraw, newPt, pPolyline, isHaveNext)
                If isHaveNext = False Then
                    Exit While
                End If
            End While
            '第二版添加，当只有一个点的时候，允许添加，宽度设置为0
            '当只有一个点的时候，闭合
            If pPolyline.NumVerts = 1 Then
                pPolyline.AddVertexAt(newPt)
            End If
            '某个面的加完后加入单个面的全部数据
            newBoardLineData.pPolyline.Add(pPolyline)

            listBoardLineData.Add(newBoardLineData)
        End While
        If listBoardLineData.Count > 0 Then
            Dim listInstance As New List(Of MxDrawEntity)
            Dim listBoardError As New List(Of BoardLineData)
            Dim isExitsh As Integer = 0
            For Each curBoardLine As BoardLineData In listBoardLineData
                ' Closing is tested at 0.1, a tighter tolerance than the 1 unit used to link
                ' lines.
                If MxMath.PolylineUtil.IsClosed(curBoardLine.pPolyline(0), 0.1) Then
                    If JudgeIsCross(curBoardLine.pPolyline(0)) Then
                        If JudgeIsOverlap(curBoardLine, listBoardLineData) Then
                            ' The symbol type selects the drawing routine, and only loops that
                            ' passed all three checks have their source lines erased.
                            If TypeOf m_UiM.ActivityCptNode.NewXSymbleOfType.myXSymble Is XSymbleBoard Then
                                Dim newBoardInstance = DrawXInstance.DrawBoard(m_UiM.ActivityCptNode.NewXSymbleOfType.myXSymble, curBoardLine.pPolyline(0), Nothing)
                                listInstance.Add(newBoardInstance.GetEntity)
                            Else
                                If TypeOf m_UiM.ActivityCptNode.NewXSymbleOfType.myXSymble Is XSymbleRaftFoundationBoard Then
                                    Dim newBoardInstance = DrawXInstance.DrawRFBoard(m_UiM.ActivityCptNode.NewXSymbleOfType.myXSymble, curBoardLine.pPolyline(0), 0, Nothing)
                                    listInstance.Add(newBoardInstance.GetEntity)
                                End If
                            End If
                            For Each line As MxDrawCustomEntity In curBoardLine.listCus
                                Dim _cus As IMxDrawCustomEntity = line
                                _cus.Erase()
                            Next
                        Else
                            ' isExitsh is 0 for no error, 1 when the only errors are plain open
                            ' loops, and 2 for crossing, overlap or a branching point; 2 is never
                            ' lowered because 1 is set only from 0.
                            isExitsh = 2
                            listBoardError.Add(curBoardLine)
                        End If

                    Else
                        isExitsh = 2
                        listBoardError.Add(curBoardLine)
                    End If
                Else
                    If curBoardLine.pMsgTip = 2 Then
                        isExitsh = 2
                    Else
                        If isExitsh = 0 Then
                            isExitsh = 1
                        End If
                    End If
                    listBoardError.Add(curBoardLine)
                End If
            Next
            If listInstance.Count > 0 Then
                ' Only the first created instance is passed in the add-instance event.
                m_DbM.RaiseAddInstanceEnd(Nothing, New RenraRio.CxEvent.AddInstanceEndEventArgs(listInstance(0)))
            End If
            ' On Ok the rejected lines and the command stay so the user can edit them, while
            ' accepted loops are already converted; Cancel erases every rejected loop's lines and
            ' closes; with no errors the command closes at once.
            If listBoardError.Count > 0 Then
                Dim isok As MsgBoxResult = 0
                If isExitsh = 1 Then
                    isok = MsgBox("有不是闭合面的操作，请再次修改绘制线，或点击取消，退出指令再重新生成已完成操作。", MsgBoxStyle.OkCancel, "操作")
                ElseIf isExitsh = 2 Then
                    isok = MsgBox("有未闭合的图形，面积为0或大于0，请修改后再绘制，或点击取消，退出指令再重新生成已完成操作。", MsgBoxStyle.OkCancel, "操作")
                End If
                If isok = MsgBoxResult.Ok Then
                    Exit Sub
                ElseIf isok = MsgBoxResult.Cancel Then
                    For Each newErrorData As BoardLineData In listBoardError
                        For Each line As MxDrawCustomEntity In newErrorData.listCus
                            Dim _cus As IMxDrawCustomEntity = line
                            _cus.Erase()
                        Next
                    Next
                    ExcuteCmdManager.CloseEndExcute()
                End If
            Else
                ExcuteCmdManager.CloseEndExcute()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False when this loop's polyline shares any intersection point with another loop's
    ''' polyline, so loops that only touch are rejected too; matching pId skips the comparison with
    ''' itself.
    ''' </summary>
    Public Shared Function JudgeIsOverlap(ByVal currBoardLineData As BoardLineData, ByVal newListBoardLineData As List(Of BoardLineData)) As Boolean

        For Each newBoardLineData As BoardLineData In newListBoardLineData
            If currBoardLineData.pId = newBoardLineData.pId Then
                Continue For
            End If
            Dim _points As MxDrawPoints = currBoardLineData.pPolyline(0).IntersectWith(newBoardLineData.pPolyline(0), MxDrawConst.McExtendOption.McExtendNone)
            If _points.Count > 0 Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' 判断这个线是不是互相交叉
    ''' </summary>
    ''' <param name="pPolyline">要判断的这根线</param>
    ''' <returns>True是没有互相交叉,false是互相交叉</returns>
    ''' <remarks></remarks>
    Public Shared Function JudgeIsCross(ByVal pPolyline As MxDrawPolyline) As Boolean
        ' Reads the curves stored on the polyline under FmCloseLineCutProp; without that property
        ' the loop is treated as crossing and False is returned.
        Dim byStyleResbuf = pPolyline.GetProp(FmCstDefine.FmCloseLineCutProp)
        If byStyleResbuf Is Nothing Then
            Return False
        End If
        Dim listDraw As List(Of MxDrawCurve) = New List(Of MxDrawCurve)
        For i As Integer = 0 To byStyleResbuf.Count - 1
            Dim mcdbobj As MxDrawMcDbObject = byStyleResbuf.AtObject(i)
            If TypeOf mcdbobj Is MxDrawCurve Then
                listDraw.Add(mcdbobj)
            End If
        Next

        ' Every ordered pair of curves is intersected, and any point away from pid1's start and
        ' end (tolerance 0.1) counts as a crossing; because both orders of each pair are visited,
        ' each curve's own endpoints are checked in turn.
        For pid1 As Integer = 0 To listDraw.Count - 1
            For pid2 As Integer = 0 To listDraw.Count - 1
                If pid1 = pid2 Then
                    Continue For
                End If
                Dim _points As MxDrawPoints = listDraw(pid1).IntersectWith(listDraw(pid2), MxDrawConst.McExtendOption.McExtendNone)
                If _points.Count > 0 Then
                    For pcount As Integer = 0 To _points.Count - 1
                        If Not _points.Item(pcount).IsEqualTo(listDraw(pid1).GetStartPoint, 0.1) Then
                            If Not _points.Item(pcount).IsEqualTo(listDraw(pid1).GetEndPoint, 0.1) Then
                                Return False
                            End If
                        End If
                    Next

                End If
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' 获取画的下一个根线的起始点
    ''' </summary>
    ''' <param name="newBoardLineData">底板线实体类</param>
    ''' <param name="listDrawCurve">需要判断的线实体</param>
    ''' <param name="nextPt">下一个点</param>
    ''' <param name="pPolyline">多段线，用于判断是不是</param>
    Public Shared Sub GetNextPt(ByRef newBoardLineData As BoardLineData, ByRef listDrawCurve As List(Of MxDrawCustomEntity), ByRef nextPt As MxDrawPoint, ByRef pPolyline As MxDrawPolyline, ByRef isHaveNext As Boolean)
        ' Collects every line still in the pool that has either end within 1 unit of nextPt.
        Dim listDrawCur As List(Of MxDrawCustomEntity) = New List(Of MxDrawCustomEntity)
        '获取 下一个起点是线的起点能连接的线，和位置是

        For Each cus As MxDrawCustomEntity In listDrawCurve
            Dim bulge As Double = XComponentParam.GetCurveComponentBulge(cus)
            Dim ptline As MxDrawPoint() = XComponentParam.GetCurveComponentLocationPoints(cus)
            If (MxMath.GeometryMath.IsSamePoint(nextPt, ptline(0), 1)) Then
                listDrawCur.Add(cus)
            ElseIf (MxMath.GeometryMath.IsSamePoint(nextPt, ptline(1), 1)) Then
                listDrawCur.Add(cus)
            End If
        Next
        ' Exactly one candidate extends the chain. Example: lines (0,0)-(10,0), (10,0)-(10,10) and
        ' (0,0)-(10,10) seeded from the first give vertices (0,0), (10,0), then (10,10) matched on
        ' the third line's end, then (0,0) again to close.
        If listDrawCur.Count = 1 Then
            Dim fcus As MxDrawCustomEntity = listDrawCur(0)
            listDrawCurve.Remove(fcus)
            Dim bulge As Double = XComponentParam.GetCurveComponentBulge(fcus)
            Dim ptline As MxDrawPoint() = XComponentParam.GetCurveComponentLocationPoints(fcus)
            If (MxMath.GeometryMath.IsSamePoint(nextPt, ptline(0), 1)) Then
                If bulge = 0 Then
                    pPolyline.AddVertexAt(ptline(0))
                    nextPt = ptline(1)
                ElseIf bulge <> 0 Then
                    pPolyline.AddVertexAt(ptline(0), bulge)
                    nextPt = ptline(1)
                End If
                newBoardLineData.listCus.Add(fcus)
                isHaveNext = True
                Exit Sub
            ElseIf (MxMath.GeometryMath.IsSamePoint(nextPt, ptline(1), 1)) Then
                ' Matching the end means the line is walked backwards, so its end becomes the
                ' vertex and the bulge is negated to keep the arc on the same side.
                If bulge = 0 Then
                    pPolyline.AddVertexAt(ptline(1))
                    nextPt = ptline(0)
                ElseIf bulge <> 0 Then
                    pPolyline.AddVertexAt(ptline(1), -bulge)
                    nextPt = ptline(0)
                End If
                newBoardLineData.listCus.Add(fcus)
                isHaveNext = True
                Exit Sub
            End If
        ElseIf listDrawCur.Count > 1 Then
            '起始点标记有错误线问题
            newBoardLineData.listCus.AddRange(listDrawCur)
            ' Several lines at one point form a branch: they are all attached to this loop's data,
            ' flagged with pMsgTip 2 and taken out of the pool so no later loop uses them, and the
            ' chain stops.
            newBoardLineData.pMsgTip = 2
            For Each line As MxDrawCustomEntity In listDrawCur
                listDrawCurve.Remove(line)
            Next
        ElseIf listDrawCur.Count = 0 Then
            ' With no candidate, a chain that has come back to its first vertex gets that vertex
            ' repeated at the end, which makes the polyline closed.
            If MxMath.GeometryMath.IsSamePoint(pPolyline.GetPointAt(0), nextPt, 1) Then
                pPolyline.AddVertexAt(pPolyline.GetPointAt(0))
            End If
        End If
        ' Reached on every path except a single successful match.
        isHaveNext = False
        Exit Sub

    End Sub


    ''' <summary>
    ''' Holds one chained loop: its polyline (only index 0 is used), the source lines to erase, the
    ''' branch flag pMsgTip, and the pId that tells loops apart.
    ''' </summary>
    Public Class BoardLineData
        Public pPolyline As List(Of MxDrawPolyline) = New List(Of MxDrawPolyline)
        Public listCus As List(Of MxDrawCustomEntity) = New List(Of MxDrawCustomEntity)
        ' 用作是否有提示
        Public pMsgTip As Integer = 0
        Public pId As Integer = -1
    End Class

    ''' <summary>
    ''' Shows the cannot-draw message, erases the given lines and closes the command, which ends the
    ''' validation checks in DrawNewBoardByDraw.
    ''' </summary>
    Public Shared Sub ExitFun(ByVal listDrawCurve As List(Of MxDrawCustomEntity))
        MsgBox("没有可绘制图形，请重新绘制（或命令行输入：VIEW快捷键回到岛视图）再使用命令绘制底板", MsgBoxStyle.OkOnly, "操作")
        For Each _cus As MxDrawCustomEntity In listDrawCurve
            Dim rcus As IMxDrawCustomEntity = _cus
            rcus.Erase()
        Next
        ExcuteCmdManager.CloseEndExcute()
    End Sub
End Class
End Namespace
