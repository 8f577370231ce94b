' Places structural components into the drawing, either as a single outline moved to a picked
' point or as line-shaped members built from a chain of picked points. PutOnPoint turns a
' component outline into a transparent preview hatch placed at the cursor, and finds which brick
' wall contains a point. PutOnLine runs a prompt loop that appends each pick to listPt and creates
' a member from the points picked so far. Its DynWorldDrawing previews the next segment from the
' same listPt and isReturn state. Settings, the current symbol type and the last picked point live
' in PubModule.m_UiM.DrawParam, which the point pick also updates.
Imports CxFmCommon.Func
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath


Imports RenraRio.XDbInstance
Imports RenraRio.XDbSymble
Imports RenraRio


Namespace CxFmLib
Partial Public Class GeneralDrawingMethod

    ''' <summary>
    ''' 将构件放到指定点
    ''' </summary>
    ''' <remarks></remarks>
    Partial Private Class PutOnPoint
        Inherits BelneVia.Command.ExcuteSingleSubCmdBase

        ''' <summary>
        ''' Set by DynPoint to the centre of the placed hatch's bounding box, so it tracks the
        ''' outline's current position rather than the raw cursor point.
        ''' </summary>
        Private insertPt1 As MxDrawXLib.MxDrawPoint

        ''' <summary>
        ''' Builds the preview for point placement: applies mirror and rotation to the outline,
        ''' converts it to a hatch, and moves it so the chosen anchor lands on toPoint.
        ''' </summary>
        Private Function DynPoint(ByVal drawPolyline As MxDrawXLib.MxDrawPolyline, _
                                  ByVal insertPt As MxDrawXLib.MxDrawPoint, _
                                  ByVal toPoint As MxDrawXLib.MxDrawPoint) As MxDrawXLib.MxDrawHatch

            ' Records the vertex count of the unmirrored, unrotated outline in the shared draw
            ' parameters before any transform is applied.
            PubModule.m_UiM.DrawParam.PointCptPtCount = drawPolyline.NumVerts

            ' When mirroring is on, the local variable is replaced by the mirrored copy, so the
            ' rotation and vertex reads below work on the mirrored shape.
            If PubModule.m_UiM.DrawParam.PointCptIsMirror Then
                drawPolyline = MxMath.PolylineUtil.GetMirrorPolyline(drawPolyline, 90)
            End If

            ' The rotation angle is stored in degrees and converted to radians, and insertPt is
            ' the pivot. For example, 90 stored becomes about 1.5708 radians.
            drawPolyline.Rotate(insertPt, GeometryMath.AngleToRadian(PubModule.m_UiM.DrawParam.PointCptRotateAngle))

            ' Each vertex is written as a point followed by its bulge, so arc segments of the
            ' outline stay arcs in the hatch boundary.
            Dim rs As New MxDrawXLib.MxDrawResbuf
            For i As Integer = 0 To drawPolyline.NumVerts - 1
                rs.AddPoint(drawPolyline.GetPointAt(i))
                rs.AddDouble(drawPolyline.GetBulgeAt(i))
            Next
            Dim hatchDraw As New MxDrawXLib.MxDrawHatch
            ' All point and bulge pairs form one boundary loop of the hatch.
            hatchDraw.AppendLoop(2, rs)
            ' PointCptInsertIndex is treated as 1-based, and 0 keeps the given insertPt. With
            ' index 3, vertex 2 of the mirrored and rotated polyline becomes the anchor. That
            ' polyline is not moved, so the vertex is read in its pre-move position.
            If PubModule.m_UiM.DrawParam.PointCptInsertIndex <> 0 Then
                insertPt = drawPolyline.GetPointAt(PubModule.m_UiM.DrawParam.PointCptInsertIndex - 1)
            End If
            ' Translating by the vector from the anchor to toPoint puts the anchor exactly under
            ' the cursor.
            hatchDraw.Move(insertPt, toPoint)

            Dim pointMin As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint()
            Dim pointMax As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint()
            hatchDraw.GetBoundingBox(pointMin, pointMax)

            ' The centre is taken after the move, so it reflects the final placed position.
            Me.insertPt1 = GeometryMath.GetCenterPoint(pointMin, pointMax)

            MxGraphic.GraphicEdit.SetHatchTransparency(hatchDraw, 150)

            Return hatchDraw
        End Function
        ''' <summary>
        ''' Returns the brick wall whose profile contains toPoint, or Nothing when the list is empty
        ''' or no profile contains it.
        ''' </summary>
        Private Function IsInSide(ByVal listBrickWall As List(Of MxDrawXLib.MxDrawEntity), ByVal toPoint As MxDrawXLib.MxDrawPoint) As MxDrawXLib.MxDrawEntity
            If listBrickWall.Count = 0 Then
                Return Nothing
            End If

            ' Collects every wall that contains the point, because overlapping profiles can give
            ' more than one hit.
            Dim list As New List(Of MxDrawXLib.MxDrawEntity)
            Dim cxCpt As MxDrawXLib.MxDrawCustomEntity
            Dim polyline As MxDrawXLib.MxDrawPolyline
            For Each cxEntity In listBrickWall
                ' Each entry is cast to a custom entity, so the list is expected to hold only
                ' custom entities.
                cxCpt = CType(cxEntity, MxDrawXLib.MxDrawCustomEntity)
                polyline = XComponentParam.GetComponentProfle(PubModule.m_DbM.CptCadObj, cxCpt)
                ' The containment test uses the profile polyline read from the CAD object for this
                ' component, not the entity's own geometry.
                If (MxMath.PolylineUtil.IsPointInPolygon2(toPoint, polyline, 1)) Then
                    list.Add(cxEntity)
                End If
            Next
            ' With one hit, that wall is returned directly without the handle check.
            If list.Count = 1 Then
                Return list(0)
            ElseIf list.Count > 1 Then
                ' Among several hits, the wall whose handle matches pBrickWallHandle is preferred.
                For Each cxEntity In list
                    If cxEntity.handle = pBrickWallHandle Then
                        Return cxEntity
                    End If
                Next
                ' If no candidate matches the handle, the first containing wall in list order is
                ' used.
                Return list(0)
            Else
                Return Nothing
            End If
        End Function
    End Class

    ''' <summary>
    ''' Places line-shaped members (ParentID 1, 3, 4 or 5) along points picked one after another,
    ''' with a live preview of the segment being picked.
    ''' </summary>
    Private Class PutOnLine
        Inherits BelneVia.Command.ExcuteSingleSubCmdBase

        ''' <summary>
        ''' Points of the current chain in pick order. It is cleared only when a new pick follows a
        ''' break, and it is shared with the preview.
        ''' </summary>
        Private listPt As New List(Of MxDrawXLib.MxDrawPoint)
        ''' <summary>
        ''' True after a break, meaning the next pick starts a fresh chain. While set, the preview
        ''' draws nothing.
        ''' </summary>
        Private isReturn As Boolean
        Public Sub New(ByVal parentExcute As BelneVia.Command.IExcuteCommand)
            MyBase.New(parentExcute, True)

        End Sub

        ''' <summary>
        ''' Runs the pick loop until the user ends it, creating a member from the accumulated points
        ''' after every accepted pick once there are at least two.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            ' Without a selected symbol type there is nothing to place, so the command ends
            ' immediately.
            If PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType Is Nothing Then
                Exit Sub
            End If

            Dim isDraw As Boolean = False

            If PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 1 OrElse _
               PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 3 OrElse _
                    PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 4 _
                        OrElse PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 5 Then

                ' i counts prompts and includes a carried-over start point. It is used to tell
                ' whether the first prompt was broken with no chain begun.
                Dim i As Integer = 0
                ' A last point kept from an earlier run becomes the chain's start, so placement
                ' continues from where the previous command stopped.
                If PubModule.m_UiM.DrawParam.CurveCptLastPt IsNot Nothing Then
                    listPt.Add(PubModule.m_UiM.DrawParam.CurveCptLastPt)
                    i = i + 1
                End If

                Dim uiLine As New MxDrawXLib.MxDrawUiPrPoint
                uiLine.DynamicInputType = CType(4, MxDrawXLib.MCAD_DynamicInputType)

                uiLine.InitUserDraw("布置构件，请指定新的起点")

                ' Loops until one of the exit branches reaches Exit Sub.
                Do
                    i = i + 1

                    Dim uiState As MxDrawXLib.MCAD_McUiPrStatus = uiLine.go

                    ' Re-armed on every prompt because the break branch below turns it off with
                    ' ClosePressEscExitExcute.
                    CType(inObjs(0), BelneVia.Command.ExcuteCommandInfo).StartPressEscExitExcute()

                    ' Status 1 is the branch that reads uiLine.value as a picked point. Every
                    ' other status is handled as an exit or break.
                    If uiState = CType(1, MxDrawXLib.MCAD_McUiPrStatus) Then
                        ' The first pick after a break discards the old chain, so the new member
                        ' does not connect to it.
                        If isReturn Then
                            isReturn = False
                            listPt.Clear()
                        End If
                        ' The point is kept even if the member built from it is rejected below, so
                        ' the chain still continues from it.
                        listPt.Add(uiLine.value)

                        ' Stored globally so a later run of the command can resume from this
                        ' point.
                        PubModule.m_UiM.DrawParam.CurveCptLastPt = uiLine.value
                        ' A single point cannot form a member, so creation waits for the second
                        ' pick.
                        If listPt.Count > 1 Then
                            If PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 1 Then
                                Dim itemXSymble As XSymbleFoundationBeam = CType(PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleFoundationBeam)

                                ' The member outline is built from all accumulated points and the
                                ' symbol's full width. A Nothing result skips creation for this
                                ' pick.
                                Dim polyline1 As MxDrawXLib.MxDrawPolyline = GetLinePolyline(listPt, itemXSymble.Width)
                                If polyline1 IsNot Nothing Then
                                    Dim newXIns As MxDrawXLib.MxDrawEntity = DrawXInstance.DrawFoundationBeam(itemXSymble, polyline1).GetEntity()
                                    ' The entity is created first and tested afterwards, so a
                                    ' rejected placement must be erased explicitly.
                                    If JudgePutOn(newXIns) Then '如果不在墙上，则不布置
                                        MsgBox("没有布置在墙体上", MsgBoxStyle.OkOnly, "提示")

                                        newXIns.Erase()
                                    Else
                                        ' isDraw ensures the event carrying an entity is raised
                                        ' once per run, for the first accepted member. The closing
                                        ' event without an entity is raised on exit.
                                        If Not isDraw Then
                                            m_DbM.RaiseAddInstanceEnd(Me, New CxEvent.AddInstanceEndEventArgs(newXIns))
                                            isDraw = True
                                        End If
                                    End If
                                End If
                            ElseIf PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 3 Then

                                Dim itemXSymble As XSymbleBeam = CType(PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleBeam)

                                Dim polyline1 As MxDrawXLib.MxDrawPolyline = GetLinePolyline(listPt, itemXSymble.Width)
                                If polyline1 IsNot Nothing Then
                                    Dim mx_Entity As MxDrawXLib.MxDrawEntity = DrawXInstance.DrawBeam(itemXSymble, polyline1).GetEntity()
                                    If JudgePutOn(mx_Entity) Then '如果不在墙上，则不布置
                                        MsgBox("没有布置在墙体上", MsgBoxStyle.OkOnly, "提示")
                                        mx_Entity.Erase()
                                    Else
                                        If Not isDraw Then
                                            m_DbM.RaiseAddInstanceEnd(Me, New CxEvent.AddInstanceEndEventArgs(mx_Entity))
                                            isDraw = True
                                        End If

                                        ' Beams, core walls and brick walls get a closing step
                                        ' after creation. Foundation beams (ParentID 1) do not.
                                        Dim setClose As New SetClose
                                        setClose.SetCloseBeam(mx_Entity)
                                    End If
                                End If
                            ElseIf PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 4 Then
                                Dim itemXCoreWall As XSymbleCoreWall = CType(PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleCoreWall)

                                Dim polyline1 As MxDrawXLib.MxDrawPolyline = GetLinePolyline(listPt, itemXCoreWall.Width)
                                If polyline1 IsNot Nothing Then
                                    Dim mx_Entity As MxDrawXLib.MxDrawEntity = DrawXInstance.DrawCoreWall(itemXCoreWall, polyline1, Nothing).GetEntity()
                                    If JudgePutOn(mx_Entity) Then '如果不在墙上，则不布置
                                        MsgBox("没有布置在墙体上", MsgBoxStyle.OkOnly, "提示")
                                        mx_Entity.Erase()
                                    Else
                                        If Not isDraw Then
                                            m_DbM.RaiseAddInstanceEnd(Me, New CxEvent.AddInstanceEndEventArgs(mx_Entity))
                                            isDraw = True
                                        End If

                                        Dim setClose As New SetClose
                                        setClose.SetCloseCoreWall(mx_Entity)
                                    End If
                                End If

                            ElseIf PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 5 Then
                                Dim itemXBrickbody As XSymbleBrickWall = CType(PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleBrickWall)

                                Dim polyline1 As MxDrawXLib.MxDrawPolyline = GetLinePolyline(listPt, itemXBrickbody.Width)
                                If polyline1 IsNot Nothing Then
                                    Dim mx_Entity As MxDrawXLib.MxDrawEntity = DrawXInstance.DrawBrickWall(itemXBrickbody, polyline1, Nothing).GetEntity()
                                    If JudgePutOn(mx_Entity) Then '如果不在墙上，则不布置
                                        MsgBox("没有布置在墙体上", MsgBoxStyle.OkOnly, "提示")
                                        mx_Entity.Erase()
                                    Else
                                        If Not isDraw Then
                                            m_DbM.RaiseAddInstanceEnd(Me, New CxEvent.AddInstanceEndEventArgs(mx_Entity))
                                            isDraw = True
                                        End If

                                        Dim setClose As New SetClose
                                        setClose.SetCloseBrickWall(mx_Entity)
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' Any non-point status is classified into an exit state to decide between
                        ' ending the command and only breaking the chain.
                        Dim t_exitState As MxExitState = MxCustomMethod.GetExitCommandState(m_DbM.CptCadObj)

                        If t_exitState = MxExitState.ESC OrElse _
                            t_exitState = MxExitState.UserExit OrElse _
                            t_exitState = MxExitState.UserReturn Then
                            ' The closing event is raised only if something was placed in this
                            ' run.
                            If isDraw Then
                                m_DbM.RaiseAddInstanceEnd(Me, New CxEvent.AddInstanceEndEventArgs())
                            End If
                            Exit Sub
                        ElseIf t_exitState = MxExitState.UserBreak Then

                            ' A break forgets the stored last point, so a later run does not
                            ' resume from it.
                            PubModule.m_UiM.DrawParam.CurveCptLastPt = Nothing


                            ' Ortho mode is switched off on a break if it was on.
                            If MxCadSystemVar.GetBlnSysVar(m_DbM.CptCadObj, MxCadSystemVar.MxblnSysVarName.ORTHOMODE) Then
                                MxCadSystemVar.SetBlnSysVar(m_DbM.CptCadObj, MxCadSystemVar.MxblnSysVarName.ORTHOMODE, False)
                            End If

                            ' Ends on a second consecutive break, or on a break at the very first
                            ' prompt when there was no carried-over point. Example: with no
                            ' carried point, the first prompt has i = 1 and a break exits. With a
                            ' carried point, i = 2 and the break only sets isReturn.
                            If isReturn OrElse i = 1 Then
                                If isDraw Then
                                    m_DbM.RaiseAddInstanceEnd(Me, New CxEvent.AddInstanceEndEventArgs())
                                End If

                                Exit Sub
                            Else
                                ' Esc handling is turned off so the next prompt can start a new
                                ' chain instead of exiting. It is re-armed at the top of the loop.
                                CType(inObjs(0), BelneVia.Command.ExcuteCommandInfo).ClosePressEscExitExcute()
                                isReturn = True
                            End If
                        End If
                    End If

                Loop While True
            End If
        End Sub
        ''' <summary>
        ''' Draws the rubber-band preview from the chain's points to the cursor while a line member
        ''' is being placed.
        ''' </summary>
        Protected Overrides Sub DynWorldDrawing(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            If PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 1 OrElse _
               PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 3 OrElse _
                    PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 4 _
                        OrElse PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 5 Then
                ' Nothing is drawn before the first point exists.
                If listPt.Count = 0 Then Exit Sub
                ' After a break, the old chain is kept only until the next pick, so it is not
                ' previewed.
                If isReturn Then Exit Sub

                Dim wordDraw As MxDrawXLib.MxDrawWorldDraw = CType(e.pWorldDraw, MxDrawXLib.MxDrawWorldDraw)

                Dim width As Double = 0
                If PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 1 Then
                    ' Foundation beams and beams share one preview colour key. Core walls and
                    ' brick walls use another.
                    Dim t_c As Color = PubModule.m_DbM.SystemDb.GjColor.GetGjColorItemByType("CxFmLib.GeneralDrawingMethod.PutOnLine.LJC").GetColor
                    wordDraw.Color = Layer.LayerOperate.ConvertColorToInt32(t_c.R, t_c.G, t_c.B)

                    Dim itemXFoundation As XSymbleFoundationBeam = _
                        CType(PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleFoundationBeam)
                    ' Half the symbol width is passed to the preview. For example, a width of 240
                    ' gives 120.
                    width = itemXFoundation.Width / 2

                ElseIf PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 3 Then
                    Dim t_c As Color = PubModule.m_DbM.SystemDb.GjColor.GetGjColorItemByType("CxFmLib.GeneralDrawingMethod.PutOnLine.LJC").GetColor
                    wordDraw.Color = Layer.LayerOperate.ConvertColorToInt32(t_c.R, t_c.G, t_c.B)

                    Dim itemXBeam As XSymbleBeam = _
                        CType(PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleBeam)
                    width = itemXBeam.Width / 2

                ElseIf PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 4 Then
                    Dim t_c As Color = PubModule.m_DbM.SystemDb.GjColor.GetGjColorItemByType("CxFmLib.GeneralDrawingMethod.PutOnLine.LJC222").GetColor
                    wordDraw.Color = Layer.LayerOperate.ConvertColorToInt32(t_c.R, t_c.G, t_c.B)

                    Dim itemXCoreWall As XSymbleCoreWall = _
                        CType(PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleCoreWall)
                    width = itemXCoreWall.Width / 2

                ElseIf PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 5 Then
                    Dim t_c As Color = PubModule.m_DbM.SystemDb.GjColor.GetGjColorItemByType("CxFmLib.GeneralDrawingMethod.PutOnLine.LJC222").GetColor
                    wordDraw.Color = Layer.LayerOperate.ConvertColorToInt32(t_c.R, t_c.G, t_c.B)

                    Dim itemXBrickbody As XSymbleBrickWall = _
                        CType(PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleBrickWall)
                    width = itemXBrickbody.Width / 2

                End If

                ' The cursor position comes from the event's world coordinates, giving the open
                ' end of the previewed segment.
                Dim currentPosition As New MxDrawXLib.MxDrawPoint
                currentPosition.x = e.dX
                currentPosition.y = e.dY

                ' The preview hatch spans the accumulated points plus the cursor point at the
                ' given half-width.
                Dim hatchDraw As MxDrawXLib.MxDrawHatch = GeneralDrawingMethod.GetLineHatch(listPt, currentPosition, width)

                wordDraw.DrawEntity(hatchDraw)
            End If

        End Sub
    End Class

    Partial Private Class PutOnArc
        Inherits BelneVia.Command.ExcuteSingleSubCmdBase

        ''' <summary>
        ''' Holds the picked points for arc placement. Like PutOnLine, the constructor passes True
        ''' to the base command.
        ''' </summary>
        Private listPt As New List(Of MxDrawXLib.MxDrawPoint)
        Private isReturn As Boolean
        Public Sub New(ByVal parentExcute As BelneVia.Command.IExcuteCommand)
            MyBase.New(parentExcute, True)

        End Sub

        ''' <summary>
        ''' A second point list kept alongside listPt.
        ''' </summary>
        Private temListPt As List(Of MxDrawXLib.MxDrawPoint)


    End Class
End Class
End Namespace
