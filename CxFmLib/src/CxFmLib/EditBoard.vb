' Lets the user redraw the outline of an existing board: the selected board entity is erased and
' replaced by editable magenta curve entities, which are later chained back into a polyline to
' draw a new board. Executing sets the display state and calls InitData, which keeps the board's
' symbol, original polyline and expansion length in shared fields. DrawNewBoardByEdit, a shared
' entry point, chains the remaining curves with GetNextPt, checks a single chain with JudgeIsCross
' and a closure test, and then draws the new board or asks the user whether to go on. OnClosed
' erases leftover curves and redraws the original board unless a new one was drawn.
Imports BelneVia.Command
Imports RenraRio
Imports RenraRio.XDbInstance
Imports RenraRio.XDbSymble
Imports CxFmLib
Imports AlriDor
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports MxDrawXLib

Namespace CxFmLib

Public Class EditBoard
    Inherits ExcuteMixedBase


    ''' <summary>
    ''' Shared so that the shared DrawNewBoardByEdit can reach the symbol that InitData captured;
    ''' OnClosed uses it again to restore the original board.
    ''' </summary>
    Private Shared pXSymble As XSymble = Nothing

    ''' <summary>
    ''' Outline of the board before editing, kept so OnClosed can redraw the board after InitData
    ''' has erased its entity.
    ''' </summary>
    Private Shared oriPolyline As MxDrawPolyline = Nothing

    ''' <summary>
    ''' Set to True only when DrawNewBoardByEdit has drawn a replacement board; OnClosed reads it to
    ''' skip the restore and then resets it.
    ''' </summary>
    Private Shared isDrawNewEdit As Boolean = False

    ''' <summary>
    ''' Assigned only for raft foundation boards and otherwise keeps its previous value; it is read
    ''' only on the raft foundation drawing paths.
    ''' </summary>
    Private Shared ExpendLen As Integer

    ''' <summary>
    ''' inargs(0) must be an XInstance, or DirectCast throws. BoardIsShow 2 and the unlocked refresh
    ''' set here are reversed in OnClosed, which sets 0 and locks again.
    ''' </summary>
    Protected Overrides Function Executing(pCadObj As AxMxDrawXLib.AxMxDrawX, ParamArray inargs() As Object) As Boolean
        Me.Param.StartPressExcuteExitExcute()
        Me.Param.StartPressFloorExitExcute()
        Me.Param.StartPressCategoryTypeExitExcute()

        Dim selectBoard = DirectCast(inargs(0), XInstance)
        m_UiM.DrawParam.BoardOrRampBoard = selectBoard.ComponentType

        m_UiM.DrawParam.BoardIsShow = 2

        m_UiM.ControlManage.SetVisible(EControlName.pComponentPropertyGrid, True)

        ComponentVisibleControl.RefreshLock(False)

        BaseGraphyVisibleControl.RefreshLock(False)

        ' InitData runs last because it erases the selected entity after reading its geometry and
        ' symbol.
        Me.InitData(selectBoard)
        Return True
    End Function


    Public Overrides Function GetName() As String
        Return "EditBoard"
    End Function


    ''' <summary>
    ''' Runs however the command ends, so the temporary curves are always removed here, whether or
    ''' not a new board was produced.
    ''' </summary>
    Protected Overrides Sub OnClosed()
        Dim allEntites = MxGraphic.GraphicFilter.GetAllEntity("", "EditBoardCurve", False)
        Dim listDrawCurve As New List(Of MxDrawCustomEntity)
        If allEntites IsNot Nothing Then
            For Each mxEntity In allEntites
                Dim mxCusEntity = DirectCast(mxEntity, MxDrawCustomEntity)
                ' Only entities tagged as curves in the EditBoardCurve filter are collected; they
                ' are gathered into a list first and erased in a second loop, not erased while the
                ' filter result is being enumerated.
                If mxCusEntity.GetString("CxDrawSymbolType") = "Curve" Then
                    listDrawCurve.Add(mxCusEntity)
                End If
            Next
        End If

        For Each mxCusEntity In listDrawCurve
            mxCusEntity.Erase()
        Next

        ' When no new board was drawn, the original is rebuilt from the saved symbol and polyline,
        ' since InitData erased it; a symbol of neither board type is not redrawn.
        If (Not isDrawNewEdit) Then
            If TypeOf pXSymble Is XSymbleBoard Then
                DrawXInstance.DrawBoard(DirectCast(pXSymble, XSymbleBoard), oriPolyline, Nothing)
            ElseIf TypeOf pXSymble Is XSymbleRaftFoundationBoard Then
                DrawXInstance.DrawRFBoard(DirectCast(pXSymble, XSymbleRaftFoundationBoard), oriPolyline, ExpendLen, Nothing)
            End If

        Else
            ' Cleared so the next edit session restores the original board again by default.
            isDrawNewEdit = False
        End If

        m_DbM.CptCadObj.UpdateDisplay()

        m_UiM.DrawParam.BoardIsShow = 0

        m_UiM.ControlManage.SetVisible(EControlName.pComponentPropertyGrid, False)

        ComponentVisibleControl.RefreshLock(True)

        BaseGraphyVisibleControl.RefreshLock(True)

    End Sub

    ''' <summary>
    ''' Turns the board outline into separate editable curves: GetBaseData splits the polyline into
    ''' lines and arcs, and each one is redrawn as a custom curve whose ends the user can change.
    ''' </summary>
    Public Sub InitData(pXInstance As XInstance)
        m_UiM.GuidanceTool.SetInfo("请画出需要编辑的板桥构件!")
        m_DbM.CptCadObj.ClearCurrentSelect()
        m_DbM.CptCadObj.UpdateDisplay()
        Dim comArcs As New List(Of MxDrawArc)

        Dim comLines As New List(Of MxDrawLine)

        ' GetBaseData takes an array of polylines, so the single outline is wrapped in a
        ' one-element array.
        Dim comBasePolyline() As MxDrawPolyline = {pXInstance.GetGeometry()}

        Dim comTexts As List(Of MxDrawText) = Nothing

        Dim comCircles As List(Of MxDrawCircle) = Nothing

        BelneVia.MxDbOperation.GetBaseData(comBasePolyline, comLines, comArcs, comTexts, comCircles)

        Dim comColor = m_DbM.MxDraw.GetColorByComponentType(255, 0, 255)

        For Each pArc As MxDrawArc In comArcs
            ' Arcs are passed as endpoints plus a bulge derived from their start and end angles,
            ' so the redrawn curve keeps the arc's curvature; lines below use bulge 0.
            m_DbM.MxDraw.DrawCustomCurve(pArc.GetStartPoint(), pArc.GetEndPoint(), PolylineUtil.GetBulge(pArc.StartAngle, pArc.EndAngle), comColor)
        Next

        For Each pLine As MxDrawLine In comLines
            m_DbM.MxDraw.DrawCustomCurve(pLine.StartPoint, pLine.EndPoint, 0, comColor)
        Next
        ' Only raft foundation boards carry an expansion length; the cast is safe because the
        ' component type was checked first.
        If (pXInstance.ComponentType = ComponentTypeStr.RaftFoundationBoard) Then
            ExpendLen = (DirectCast(pXInstance, XInstanceRaftFoundationBoard)).ShardeExpendLen
        End If
        oriPolyline = pXInstance.GetGeometry()
        pXSymble = pXInstance.GetXSymble()
        pXInstance.GetEntity().Erase()
    End Sub

    ''' <summary>
    ''' One connected chain of curves: the polyline built from it, the curve entities consumed while
    ''' chaining, and pMsgTip, which GetNextPt sets to 2 when a chain reached a point with more than
    ''' one continuation.
    ''' </summary>
    Public Class BoardLineData
        Public pPolyline As New List(Of MxDrawPolyline)
        Public listCus As New List(Of MxDrawCustomEntity)
        Public pMsgTip As Integer = 0
        Public pId As Integer = -1
    End Class

    ''' <summary>
    ''' Collects the user's curves, drops zero-length ones, chains the rest into connected polylines
    ''' and draws a new board only when there is exactly one chain that is closed and free of
    ''' crossings. isCancle erases the curves and ends the command.
    ''' </summary>
    Public Shared Sub DrawNewBoardByEdit(isCancle As Boolean)
        Dim allEntites = MxGraphic.GraphicFilter.GetAllEntity("", "EditBoardCurve", False)
        Dim listDrawCurve As New List(Of MxDrawCustomEntity)
        Dim i As Integer
        If allEntites IsNot Nothing Then
            For Each mxEntity In allEntites
                Dim mxCusEntity = DirectCast(mxEntity, MxDrawCustomEntity)
                If mxCusEntity.GetString("CxDrawSymbolType") = "Curve" Then
                    listDrawCurve.Add(mxCusEntity)
                End If
            Next
        End If
        ' With no curves left the user is told the old board was removed; OK returns with the
        ' command still running so edges can be drawn, and Cancel closes it.
        If listDrawCurve.Count = 0 Then
            If isCancle Then
                ExcuteCmdManager.CloseEndExcute()
                Exit Sub
            End If
            Dim recentResult As MsgBoxResult = MsgBox("原有板桥图形删除成功，请指定新板桥边缘。点击确认继续，点击取消推出此命令", MsgBoxStyle.OkCancel, "确认继续，取消退出")
            If recentResult = MsgBoxResult.Ok Then
                Exit Sub
            ElseIf recentResult = MsgBoxResult.Cancel Then
                ExcuteCmdManager.CloseEndExcute()
                Exit Sub
            End If

        End If
        ' A manual index is used because RemoveAt shifts the list; the index advances only when
        ' the current curve is kept.
        i = 0
        While True
            If i > listDrawCurve.Count - 1 Then
                Exit While
            End If
            Dim points = XComponentParam.GetCurveComponentLocationPoints(listDrawCurve(i))
            ' A curve whose two location points lie within 1 unit of each other has no length and
            ' would stop the chaining, so it is erased.
            If GeometryMath.IsSamePoint(points(0), points(1), 1) Then
                listDrawCurve(i).Erase()
                listDrawCurve.RemoveAt(i)
            Else
                i += 1
            End If
        End While
        ' tempCus keeps every curve for later erasing, because listDrawCurve is emptied as chains
        ' consume it.
        Dim tempCus As New List(Of MxDrawCustomEntity)
        tempCus.AddRange(listDrawCurve)
        If isCancle Then
            For Each mxCus In tempCus
                mxCus.Erase()
            Next
            ExcuteCmdManager.CloseEndExcute()
            Exit Sub
        End If
        Dim listNewBoardLineData = New List(Of BoardLineData)
        ' Each pass starts a chain at the first unused curve and extends it until GetNextPt stops.
        ' For curves A-B, C-B and C-A the chain runs A, B, C and then A again, with the C-B curve
        ' reversed.
        While listDrawCurve.Count
            Dim newBoardLineData = New BoardLineData
            newBoardLineData.listCus.Add(listDrawCurve(0))
            Dim newPolyline = New MxDrawPolyline
            Dim nextPt = New MxDrawPoint
            Dim bluge = XComponentParam.GetCurveComponentBulge(listDrawCurve(0))
            Dim ptArray = XComponentParam.GetCurveComponentLocationPoints(listDrawCurve(0))
            If bluge = 0 Then
                newPolyline.AddVertexAt(ptArray(0), 0, -1, -1)
                nextPt = ptArray(1)
            ElseIf bluge <> 0 Then
                newPolyline.AddVertexAt(ptArray(0), bluge, -1, -1)
                nextPt = ptArray(1)
            End If
            listDrawCurve.RemoveAt(0)
            While True
                Dim isHaveNext = True
                GetNextPt(newBoardLineData, listDrawCurve, nextPt, newPolyline, isHaveNext)
                If Not isHaveNext Then
                    Exit While
                End If
            End While

            ' A single curve with no continuation leaves one vertex, so its far end is added to
            ' give the polyline two points.
            If newPolyline.NumVerts = 1 Then newPolyline.AddVertexAt(nextPt, 0, -1, -1)
            newBoardLineData.pPolyline.Add(newPolyline)
            listNewBoardLineData.Add(newBoardLineData)
        End While
        ' More than one chain means the curves do not form one connected boundary. If every curve
        ' was dropped as zero-length there is no chain, and the sub returns without a message.
        If listNewBoardLineData.Count = 1 Then
            Dim newPolyline = listNewBoardLineData(0).pPolyline(0)
            ' The chain counts as closed when its ends meet within 0.1; the closing vertex added
            ' by GetNextPt repeats the first point exactly.
            Dim isClosed = PolylineUtil.IsClosed(newPolyline, 0.1)
            Dim isCross = JudgeIsCross(newPolyline)
            ' JudgeIsCross returns True when no crossing was found, so both tests must pass before
            ' the board is drawn.
            If isClosed And isCross Then
                If TypeOf pXSymble Is XSymbleBoard Then
                    DrawXInstance.DrawBoard(DirectCast(pXSymble, XSymbleBoard), newPolyline, Nothing)
                ElseIf TypeOf pXSymble Is XSymbleRaftFoundationBoard Then
                    DrawXInstance.DrawRFBoard(DirectCast(pXSymble, XSymbleRaftFoundationBoard), newPolyline, ExpendLen, Nothing)
                End If
                For Each curve In tempCus
                    curve.Erase()
                Next
                isDrawNewEdit = True
                ExcuteCmdManager.CloseEndExcute()
            Else
                Dim recentResult As MsgBoxResult
                If Not isCross Then
                    recentResult = MsgBox("生成新的板桥失败，当前指定的边缘构成的区域有线段相交，不闭合或不共点，建议尽量避免多段线相交、不闭合或布局不合理。点击切换画法重新指定板桥边缘， 点击确定退出此命令", MsgBoxStyle.OkCancel, "确认继续，取消退出")
                Else
                    ' A pMsgTip of 2 means the chain stopped at a branch point, which gets the
                    ' crossing message; any other open chain gets the message about too few edge
                    ' curves.
                    If listNewBoardLineData(0).pMsgTip = 2 Then
                        recentResult = MsgBox("生成新的板桥失败，当前指定的边缘构成的区域有线段相交，不闭合或不共点，建议尽量避免多段线相交、不闭合或布局不合理。点击切换画法重新指定板桥边缘， 点击确定退出此命令", MsgBoxStyle.OkCancel, "确认继续，取消退出")
                    Else
                        recentResult = MsgBox("生成新的板桥失败，当前指定的边缘曲线少于入选点。建议尽量在每个封闭区域有一个热区。点击切换画法重新指定板桥边缘，点击确定退出此命令", MsgBoxStyle.OkCancel, "确认继续，取消退出")
                    End If

                End If

                ' OK leaves the curves in place for another try; Cancel erases them and ends the
                ' command.
                If recentResult = MsgBoxResult.Ok Then
                    Exit Sub
                ElseIf recentResult = MsgBoxResult.Cancel Then
                    For Each curve In tempCus
                        curve.Erase()
                    Next
                    ExcuteCmdManager.CloseEndExcute()
                    Exit Sub
                End If
            End If
        ElseIf listNewBoardLineData.Count > 1 Then
            ' Several separate chains leave the curves in place on OK, so the user can connect
            ' them, while Cancel clears them and closes.
            Dim recentResult As MsgBoxResult = MsgBox("生成新的板桥失败，当前指定的边缘与已有边缘曲线有交点，建议尽量避免多段线相交、重叠或布局不合理。点击确定继续，点击取消推出此命令", MsgBoxStyle.OkCancel, "确认继续，取消退出")
            If recentResult = MsgBoxResult.Ok Then
                Exit Sub
            ElseIf recentResult = MsgBoxResult.Cancel Then
                For Each curve In tempCus
                    curve.Erase()
                Next
                ExcuteCmdManager.CloseEndExcute()
                Exit Sub
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns False as soon as two curves of the outline meet at a point that is not an endpoint
    ''' of the first curve, and True otherwise. Curves come from the CurveBoardName property when it
    ''' exists, else from splitting the polyline.
    ''' </summary>
    Public Shared Function JudgeIsCross(pPolyline As MxDrawPolyline) As Boolean
        Dim resbuf = pPolyline.GetProp("CurveBoardName")
        ' Without the CurveBoardName property the curves are taken from the polyline's own
        ' lines and arcs.
        Dim listCurve As New List(Of MxDrawCurve)
        If resbuf Is Nothing Then
            Dim baseLines As New List(Of MxDrawLine)
            Dim baseArcs As New List(Of MxDrawArc)
            Dim baseTexts As List(Of MxDrawText) = Nothing
            Dim baseCircles As List(Of MxDrawCircle) = Nothing
            Dim basePolyline() As MxDrawPolyline = {pPolyline}
            BelneVia.MxDbOperation.GetBaseData(basePolyline, baseLines, baseArcs, baseTexts, baseCircles)
            listCurve.AddRange(baseLines)
            listCurve.AddRange(baseArcs)
        Else
            ' Only entries of the property list that are MxDrawCurve objects are checked; other
            ' kinds of entries are skipped.
            For j = 0 To resbuf.Count - 1
                Dim obj = resbuf.AtObject(j)
                If TypeOf obj Is MxDrawCurve Then
                    listCurve.Add(DirectCast(obj, MxDrawCurve))
                End If
            Next
        End If
        For i = 0 To listCurve.Count - 1
            For j = 0 To listCurve.Count - 1
                If i = j Then
                    Continue For
                End If
                ' mcExtendNone limits the test to the real extent of both curves, so meeting
                ' points that exist only on extended curves are not reported.
                Dim pPoints = listCurve(i).IntersectWith(listCurve(j), MCAD_McExtendOption.mcExtendNone)
                If pPoints.Count > 0 Then
                    For k = 0 To pPoints.Count - 1
                        ' Shared corners are allowed: for lines A-B and B-C the meeting point B is
                        ' an endpoint of the first line within 0.1, so it is skipped, while a
                        ' point in the middle of a line returns False.
                        If Not pPoints.Item(k).IsEqualTo(listCurve(i).GetStartPoint(), 0.1) Then
                            If Not pPoints.Item(k).IsEqualTo(listCurve(i).GetEndPoint(), 0.1) Then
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
    ''' Extends the chain by one curve from nextPt. It looks for unused curves with an end within 1
    ''' unit of nextPt, appends a vertex, moves nextPt to the other end and removes the curve from
    ''' listDrawCurve. isHaveNext tells the caller whether to loop again.
    ''' </summary>
    Public Shared Sub GetNextPt(ByRef newBoardLineData As BoardLineData, ByRef listDrawCurve As List(Of MxDrawCustomEntity), ByRef nextPt As MxDrawPoint, ByRef pPolyline As MxDrawPolyline, ByRef isHaveNext As Boolean)
        Dim listEntity = New List(Of MxDrawCustomEntity)
        For Each pCus In listDrawCurve
            Dim bulge = XComponentParam.GetCurveComponentBulge(pCus)
            Dim ptArray = XComponentParam.GetCurveComponentLocationPoints(pCus)
            If GeometryMath.IsSamePoint(nextPt, ptArray(0), 1) OrElse GeometryMath.IsSamePoint(nextPt, ptArray(1), 1) Then
                listEntity.Add(pCus)
            End If
        Next
        If listEntity.Count = 1 Then
            Dim pCus = listEntity(0)
            listDrawCurve.Remove(pCus)
            Dim bulge = XComponentParam.GetCurveComponentBulge(pCus)
            Dim ptArray = XComponentParam.GetCurveComponentLocationPoints(pCus)
            ' A curve can be met from either end; when its second point touches nextPt it is
            ' walked backwards, so its bulge is negated to keep the arc bulging to the same side,
            ' for example 0.5 becomes -0.5.
            If GeometryMath.IsSamePoint(nextPt, ptArray(0), 1) Then
                If bulge = 0 Then
                    pPolyline.AddVertexAt(ptArray(0), 0, -1, -1)
                    nextPt = ptArray(1)
                ElseIf bulge <> 0 Then
                    pPolyline.AddVertexAt(ptArray(0), bulge, -1, -1)
                    nextPt = ptArray(1)
                End If
                newBoardLineData.listCus.Add(pCus)
                isHaveNext = True
                Exit Sub
            ElseIf GeometryMath.IsSamePoint(nextPt, ptArray(1), 1) Then
                If bulge = 0 Then
                    pPolyline.AddVertexAt(ptArray(1), 0, -1, -1)
                    nextPt = ptArray(0)
                ElseIf bulge <> 0 Then
                    pPolyline.AddVertexAt(ptArray(1), -bulge, -1, -1)
                    nextPt = ptArray(0)
                End If
                newBoardLineData.listCus.Add(pCus)
                isHaveNext = True
                Exit Sub
            End If
        ElseIf listEntity.Count > 1 Then
            ' A branch point ends the chain: all candidates are marked as used and pMsgTip is set
            ' to 2 for the caller's message.
            newBoardLineData.listCus.AddRange(listEntity)
            newBoardLineData.pMsgTip = 2
            For Each pCus In listEntity
                listDrawCurve.Remove(pCus)
            Next
        ElseIf listEntity.Count = 0 Then
            ' With no continuation, a chain whose end is back at its first point is closed by
            ' repeating that first vertex.
            If GeometryMath.IsSamePoint(pPolyline.GetPointAt(0), nextPt, 1) Then
                pPolyline.AddVertexAt(pPolyline.GetPointAt(0), 0, -1, -1)
            End If
        End If

        ' Reached by every path except a single match, so a branch or a dead end always stops the
        ' caller's loop.
        isHaveNext = False
    End Sub
End Class

End Namespace
