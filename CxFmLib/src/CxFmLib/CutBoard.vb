' Implements a board-cutting command. The user picks a raft-foundation board or cushion, its
' outline is highlighted, and cut lines stored as RaftFoundationCutData entities then split it
' into new boards. Executing starts the nested CutBoardFun prompt, and a successful pick there
' calls Init. Init stores the picked instance and the highlight polyline in shared fields that the
' shared DrawNewBoard reads later, so Init must run before DrawNewBoard cuts anything. OnClosed
' removes the cut lines and the highlight and resets BoardIsShow to 0, which lets the prompt
' accept a board pick again.
Imports System.Windows.Forms

Imports RaldaZa
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath

Imports BelneVia
Imports CxFmCommon.Common
Imports BelneVia.Command


Imports RenraRio
Imports RenraRio.CxEvent
Imports RenraRio.XDbInstance
Imports RenraRio.XDbSymble

Imports AlriDor
Imports MxDrawXLib

Namespace CxFmLib
    Public Class CutBoard
        Inherits ExcuteMixedBase

        ''' <summary>
        ''' Shared so that the shared DrawNewBoard can reach the instance picked in Init; it holds
        ''' the last picked board until Init replaces it.
        ''' </summary>
        Private Shared currXInstance As XInstance = Nothing

        ''' <summary>
        ''' Magenta copy of the picked board's outline. It is the first curve given to the region
        ''' search and the boundary that every resulting region must lie within.
        ''' </summary>
        Private Shared oriPolyline As MxDrawPolyline = Nothing


        Protected Overrides Function Executing(pCadObj As AxMxDrawXLib.AxMxDrawX, ParamArray inargs() As Object) As Boolean

            MyBase.Param.StartPressExcuteExitExcute()
            MyBase.Param.StartPressFloorExitExcute()
            MyBase.Param.StartPressCategoryTypeExitExcute()

            '-添加钢筋
            m_UiM.DrawParam.BoardOrRampBoard = m_UiM.ActivityType
            ' CommandRunning reads a CutBoard from inObjs(0) and calls its Init once a board is
            ' picked.
            ExcuteCmdManager.DoCommand(New CutBoardFun(Me), Me)

            Return True
        End Function

        Public Overrides Function GetName() As String
            Return "CutBoard"
        End Function

        Protected Overrides Sub OnClosed()
            '清除掉起始重煊布澳找龅愣薏计
            Dim pEnts() As MxDrawEntity = MxGraphic.GraphicFilter.GetAllEntity("", m_DbM.ProjectCode, False)
            Dim pListCut As New List(Of MxDrawCustomEntity)
            If Not pEnts Is Nothing Then
                For Each pEnt As MxDrawEntity In pEnts
                    Dim pCutBoard As MxDrawCustomEntity = pEnt
                    If pCutBoard.GetString("mcname") = ComponentName.RaftFoundationCutData Then
                        pListCut.Add(pCutBoard)
                    End If
                Next
            End If
            For Each pCutEnt As MxDrawCustomEntity In pListCut
                pCutEnt.Erase()
            Next

            ' The highlight is erased and the shared field is cleared, so it no longer refers to
            ' an erased entity.
            If Not oriPolyline Is Nothing Then
                oriPolyline.Erase()
                oriPolyline = Nothing
            End If
            m_DbM.CptCadObj.UpdateDisplay()
            m_UiM.ControlManage.SetVisible(EControlName.RaftFoundation_ucCutBoard, False)
            ' Resetting the flag to 0 lets CutBoardFun accept a board pick again.
            m_UiM.DrawParam.BoardIsShow = 0
        End Sub

        Public Sub Init(pXInstance As XInstance)
            ' While the flag is 1, the pick loop in CutBoardFun ignores picked entities.
            m_UiM.DrawParam.BoardIsShow = 1
            m_UiM.ControlManage.SetVisible(EControlName.RaftFoundation_ucCutBoard, True)
            currXInstance = pXInstance
            Dim DrawOriEntID As Long
            ' Draws the instance geometry as a new entity and keeps it as the highlight, in
            ' magenta (255,0,255) with lineweight 0.30.
            DrawOriEntID = m_DbM.CptCadObj.DrawEntity(pXInstance.GetGeometry)
            oriPolyline = m_DbM.CptCadObj.ObjectIdToObject(DrawOriEntID)
            oriPolyline.TrueColor = m_DbM.MxDraw.GetColorByComponentType(255, 0, 255) '设置辅助色
            oriPolyline.Lineweight = MCAD_LWEIGHT.mcLnWt030  '设置线宽
            m_DbM.CptCadObj.UpdateDisplay()
        End Sub


        ''' <summary>
        ''' Called with isCancle True to drop the drawn cut lines, or False to split the picked
        ''' board along them; every path ends the command through CloseEndExcute.
        ''' </summary>
        Public Shared Sub DrawNewBoard(isCancle As Boolean)
            Dim pEnts() As MxDrawEntity = MxGraphic.GraphicFilter.GetAllEntity("", m_DbM.ProjectCode, False)
            Dim pListCut As New List(Of MxDrawCustomEntity)
            If Not pEnts Is Nothing Then
                For Each pEnt As MxDrawEntity In pEnts
                    Dim pCutBoard As MxDrawCustomEntity = pEnt
                    If pCutBoard.GetString("mcname") = ComponentName.RaftFoundationCutData Then
                        pListCut.Add(pCutBoard)
                    End If
                Next
            End If

            ' With no cut lines there is nothing to cut or delete, so the command just ends.
            If pListCut.Count = 0 Then
                ExcuteCmdManager.CloseEndExcute()
                Exit Sub
            End If

            If isCancle Then
                '只删除起始重煊布
                For Each pCutEnt As MxDrawCustomEntity In pListCut
                    pCutEnt.Erase()
                Next
                ExcuteCmdManager.CloseEndExcute()
                Exit Sub
            Else

                Dim i As Integer = 0
                ' Drops cut lines whose first two location points coincide within tolerance 1. The
                ' index advances only when nothing was removed: with three lines where the second
                ' is degenerate, i goes from 0 to 1, the removal shifts the third line to index 1,
                ' and that line is checked next.
                While i <= pListCut.Count - 1
                    Dim points() As MxDrawPoint = XComponentParam.GetCurveComponentLocationPoints(pListCut(i))
                    If (GeometryMath.IsSamePoint(points(0), points(1), 1)) Then
                        pListCut(i).Erase()
                        pListCut.RemoveAt(i)
                    Else
                        i = i + 1
                    End If
                End While

                ' The outline goes in first, followed by one curve per cut line, and the region
                ' search works on all of them together.
                Dim pListLine = New Collection

                pListLine.Add(oriPolyline)

                For Each pCuttEnts In pListCut

                    Dim CurveDistance As Double = pCuttEnts.GetDouble(ParamName.DisBulgeBase)  '距离
                    Dim points1 As MxDrawPoint = pCuttEnts.GetPoint(ParamName.PointBulgeStartPoint)   '起点
                    Dim points2 As MxDrawPoint = pCuttEnts.GetPoint(ParamName.PointBulgeEndPoint)   '终点
                    ' A distance of exactly 0 means a straight cut; any other value is passed to
                    ' ConstructArc as the bulge distance between the two end points.
                    Select Case CurveDistance
                        Case 0
                            Dim Line As MxDrawLine = MxGraphic.GraphicConstruct.ConstructLine(points1, points2)
                            pListLine.Add(Line)

                        Case Else
                            Dim Arcs As MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(m_DbM.CptCadObj, points1, points2, CurveDistance)
                            pListLine.Add(Arcs)

                    End Select

                Next

                ' Returns the smallest closed regions formed by the outline and the cut curves, as
                ' polylines.
                Dim PResult1 = ZenriRen.CloseClass.GetMultiMinArea(pListLine)

                If Not PResult1 Is Nothing AndAlso PResult1.Count > 0 Then

                    For Each billPO As MxDrawPolyline In PResult1
                        Dim polyline2 As MxDrawPolyline = billPO
                        Dim inside As Boolean = False
                        ' Vertices are zero-based, hence i1 - 1. A single vertex that fails the
                        ' point-in-polygon test against the outline, with tolerance 1, sets the
                        ' flag, and that region is skipped.
                        For i1 = 1 To polyline2.NumVerts
                            Dim p1 As MxDrawPoint = polyline2.GetPointAt(i1 - 1)

                            If PolylineUtil.IsPointInPolygon2(p1, oriPolyline, 1) = False Then
                                inside = True
                                Exit For
                            End If
                        Next

                        If inside = True Then
                            Continue For
                        End If

                        ' Each new board reuses the original symbol, so cast-in-place boards and
                        ' raft-foundation boards each keep their own drawing routine; any other
                        ' symbol type draws nothing.
                        If TypeOf currXInstance.GetXSymble Is XSymbleBoard Then  '现浇板
                            DrawXInstance.DrawBoard(currXInstance.GetXSymble, polyline2, Nothing)
                        ElseIf TypeOf currXInstance.GetXSymble Is XSymbleRaftFoundationBoard Then '桩承台底板
                            DrawXInstance.DrawRFBoard(currXInstance.GetXSymble, polyline2, 0, Nothing)
                        End If
                    Next
                    ' The original board is erased only when at least one region was returned. If
                    ' the search returns nothing, the board stays, but the cut lines are still
                    ' removed below.
                    currXInstance.GetEntity.Erase()

                End If

                For Each pCutEnt As MxDrawCustomEntity In pListCut
                    pCutEnt.Erase()
                Next

                ExcuteCmdManager.CloseEndExcute()
                Exit Sub
            End If
        End Sub

        Private Class CutBoardFun
            Inherits ExcuteSingleSubCmdBase

            Public Sub New(parentExcute As IExcuteCommand)
                MyBase.New(parentExcute, False)
            End Sub

            Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
                ' The caller passes the CutBoard command as the first argument.
                Dim pParam As CutBoard = inObjs(0)
                Dim picUiPrEntity As MxDrawUiPrEntity = New MxDrawUiPrEntity


                While True
                    '剖切线

                    m_UiM.GuidanceTool.SetInfo("选择剖切线或起终点绘制")

                    ' Cancel ends picking, raises AddInstanceEnd and disposes the command; any
                    ' status other than Normal just repeats the prompt.
                    Dim status As MCAD_McUiPrStatus = picUiPrEntity.go
                    If status = MCAD_McUiPrStatus.mcUiPrCancel Then

                        m_DbM.RaiseAddInstanceEnd(Me, New AddInstanceEndEventArgs)
                        pParam.Dispose()
                        Exit While
                    ElseIf status = MCAD_McUiPrStatus.mcUiPrNormal Then


                        Dim pCadEnt = picUiPrEntity.Entity
                        ' A pick counts only while no board is shown, and only for a custom entity
                        ' whose component type is RaftFoundationBoard or RaftFoundationCushion;
                        ' any other pick repeats the prompt.
                        If m_UiM.DrawParam.BoardIsShow = 0 Then
                            If TypeOf pCadEnt Is MxDrawCustomEntity Then
                                Dim mxcustom As MxDrawCustomEntity = pCadEnt
                                Dim pType As String = XComponentParam.GetComponentType(m_DbM.CptCadObj, mxcustom.ObjectID)
                                If pType = "RaftFoundationBoard" OrElse pType = "RaftFoundationCushion" Then
                                    Dim pInstance As XInstance = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, pCadEnt)
                                    ' If no instance can be built from the entity, the prompt
                                    ' repeats.
                                    If pInstance Is Nothing Then
                                        Continue While
                                    End If
                                    pParam.Init(pInstance)


                                    ' After Init, drawing switches to raft-foundation boards with
                                    ' no last point, and the loop ends.
                                    m_UiM.CurrentDrawType = DrawType.RaftFoundationBoard
                                    m_UiM.DrawParam.BoardLastPt = Nothing
                                    GeneralDrawingMethod.PutOnDrawingGeneral(m_UiM.CurrentDrawType, Nothing, True)
                                    Exit While

                                End If
                            End If
                        End If

                    End If
                End While

            End Sub

        End Class

    End Class
End Namespace
