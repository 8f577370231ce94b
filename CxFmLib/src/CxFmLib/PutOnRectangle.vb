' Lets the user place straight beams or walls by picking points in pairs, with a live preview from
' the last picked point to the cursor. CommandRunning loops on a point prompt. An odd pick stores
' a start point and clears isFirst, which starts the preview in DynWorldDrawing. An even pick
' turns the last two points into polylines with GetlistLineByRectangle and creates one instance of
' the current symbol type per polyline. The two methods share listPt, isFirst and pWidth, and only
' DynWorldDrawing writes pWidth, so placement uses the half-width from the latest preview.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports RaldaZa.MxBase.MxGraphic
Imports RenraRio.XComponentParam
Imports RenraRio.XDbInstance
Imports RenraRio.XDbProject
Imports RenraRio.XDbSymble
Imports BelneVia.Command
Imports MxDrawXLib
Imports RenraRio
Imports RenraRio.CxEvent
Imports RaldaZa.MxBase.MxGraphic.GraphicEdit
Imports RaldaZa.MxBase.Layer
Imports RaldaZa.MxBase.MxClass
Imports RaldaZa.MxBase.MxMath.GeometryMath
Imports RaldaZa.MxBase.MxMath.PolylineUtil
Imports RaldaZa.MxBase.MxMath.Lines
Imports FoundationOperation.Common
Imports RaldaZa.MxBase.Control


Namespace CxFmLib
Partial Public Class GeneralDrawingMethod
    Partial Private Class PutOnRectangle
        Inherits ExcuteSingleSubCmdBase

        ''' <summary>
        ''' All picked points in order; after a completed pair they stay in the list and only the
        ''' last one or two are read, so the count's parity shows whether a start point is pending.
        ''' </summary>
        Private listPt As List(Of MxDrawPoint)
        ''' <summary>
        ''' True when no start point is waiting for its partner; DynWorldDrawing draws nothing while
        ''' it is true.
        ''' </summary>
        Private isFirst As Boolean
        ''' <summary>
        ''' Half the current member width, written only by DynWorldDrawing and read by
        ''' CommandRunning when a pair completes; it stays 0 until a preview has run.
        ''' </summary>
        Private pWidth As Double

        ''' <summary>
        ''' Starts with no points, no pending start point and a zero half-width.
        ''' </summary>
        Public Sub New(ByVal parentExcute As IExcuteCommand)
            MyBase.New(parentExcute, True)
            listPt = New List(Of MxDrawPoint)()
            isFirst = True
            pWidth = 0
        End Sub

        ''' <summary>
        ''' Runs the whole placement loop until the user cancels with no start point pending.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs As Object())
            If PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType Is Nothing Then
                Exit Sub
            End If

            ' flag records whether this run has already announced a created entity, so that event
            ' fires at most once and the empty closing event fires only after something was
            ' created.
            Dim flag As Boolean = False
            If PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID <> XSymbleTypeEnum.GT_FoundationBeam Then
                If PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID <> XSymbleTypeEnum.GT_Beam Then
                    If PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID <> XSymbleTypeEnum.GT_CoreWall Then
                        If PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID <> XSymbleTypeEnum.GT_BrickWall Then
                            Exit Sub
                        End If
                    End If
                End If
            End If

            Dim resbuf As MxDrawUiPrPoint = New MxDrawUiPrPointClass()
            resbuf.DynamicInputType = CType(4, MCAD_DynamicInputType)
            resbuf.InitUserDraw(ModuleString.GL_XZDDIAN)

            Do

                ' Any status other than 1 counts as a cancel; the inner loop prompts again after
                ' discarding a start point instead of leaving.
                While resbuf.go() <> CType(1, MCAD_McUiPrStatus)

                    ' With no start point pending, a cancel ends the command, raising the empty
                    ' closing event only if at least one instance was created in this run.
                    If isFirst = True Then
                        If flag = True Then
                            m_DbM.RaiseAddInstanceEnd(Me, New RenraRio.CxEvent.AddInstanceEndEventArgs())
                        End If
                        Exit Sub
                    End If

                    ' A pending start point is discarded by emptying the list, and the prompt is
                    ' shown again, so a second cancel is needed to leave.
                    isFirst = True
                    listPt.Clear()

                End While

                listPt.Add(resbuf.value())

                ' An even count means this pick completes a pair: picks 1 and 2 form the first
                ' member, 3 and 4 the next, because the list is cleared only on a cancel or a
                ' failed build.
                If listPt.Count Mod 2 = 0 Then

                    ' Reset before building so the preview stops even if the pair is rejected.
                    isFirst = True
                    ' The pWidth used here is whatever the most recent preview left, 0 if none
                    ' ran.
                    Dim listPListLine As List(Of MxDrawPolyline) = GetlistLineByRectangle(listPt(listPt.Count - 2), listPt(listPt.Count - 1), pWidth)
                    ' On failure a message is shown and all points are dropped, so pairing
                    ' restarts from an empty list.
                    If listPListLine Is Nothing Then
                        MsgBox(ModuleString.GL_PWZBZDSRCZ, , ModuleString.CX_CXQSINGDHTS)
                        listPt.Clear()
                    Else

                        ' Each returned polyline becomes its own instance of the current symbol
                        ' type.
                        For Each pPline As MxDrawPolyline In listPListLine

                            If PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = XSymbleTypeEnum.GT_FoundationBeam Then

                                Dim tKBeam As XSymbleFoundationBeam = CType(PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleFoundationBeam)
                                ' Foundation beams are created without the SetClose step applied
                                ' to the other three types.
                                Dim ins As XInstanceFoundationBeam = DrawXInstance.DrawFoundationBeam(tKBeam, New MxDrawPolyline() {pPline})
                                ' Only the first entity created in this run is passed to
                                ' AddInstanceEnd.
                                If flag = False Then
                                    m_DbM.RaiseAddInstanceEnd(Me, New AddInstanceEndEventArgs(ins.GetEntity()))
                                    flag = True
                                End If
                            ElseIf PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = XSymbleTypeEnum.GT_Beam Then
                                Dim beam As XSymbleBeam = CType(PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleBeam)
                                Dim mxDrawEntity As MxDrawEntity = DrawXInstance.DrawBeam(beam, New MxDrawPolyline() {pPline}).GetEntity

                                If flag = False Then
                                    m_DbM.RaiseAddInstanceEnd(Me, New RenraRio.CxEvent.AddInstanceEndEventArgs(mxDrawEntity))
                                    flag = True
                                End If
                                ' Beams, core walls and brick walls each get their type-specific
                                ' SetClose call right after creation.
                                Dim setC As SetClose = New SetClose
                                setC.SetCloseBeam(mxDrawEntity)
                            ElseIf PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = XSymbleTypeEnum.GT_CoreWall Then

                                Dim corewall As XSymbleCoreWall = CType(PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleCoreWall)
                                Dim mxDrawEntity As MxDrawEntity = DrawXInstance.DrawCoreWall(corewall, pPline, Nothing).GetEntity
                                If flag = False Then
                                    m_DbM.RaiseAddInstanceEnd(Me, New RenraRio.CxEvent.AddInstanceEndEventArgs(mxDrawEntity))
                                    flag = True
                                End If
                                Dim setC As SetClose = New SetClose
                                setC.SetCloseCoreWall(mxDrawEntity)
                            ElseIf PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = XSymbleTypeEnum.GT_BrickWall Then
                                Dim brickWall As XSymbleBrickWall = CType(PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleBrickWall)
                                Dim brickInstance As XInstanceBrickWall = DrawXInstance.DrawBrickWall(brickWall, pPline, Nothing)
                                Dim mxDrawEntity As MxDrawEntity = brickInstance.GetEntity
                                If flag = False Then
                                    m_DbM.RaiseAddInstanceEnd(Me, New RenraRio.CxEvent.AddInstanceEndEventArgs(mxDrawEntity))
                                    flag = True
                                End If
                                Dim setB As SetClose = New SetClose
                                setB.SetCloseBrickWall(mxDrawEntity)
                            End If

                        Next

                    End If

                Else
                    ' An odd count makes this pick a start point, so the preview begins from it on
                    ' the next cursor move.
                    isFirst = False
                End If

            Loop

        End Sub

        ''' <summary>
        ''' Previews the members between the last pick and the cursor as hatched outlines, using the
        ''' same construction as placement so the preview matches what an even pick would create.
        ''' </summary>
        Protected Overrides Sub DynWorldDrawing(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            If PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID <> XSymbleTypeEnum.GT_FoundationBeam Then
                If PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID <> XSymbleTypeEnum.GT_Beam Then
                    If PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID <> XSymbleTypeEnum.GT_CoreWall Then
                        If PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID <> XSymbleTypeEnum.GT_BrickWall Then
                            Exit Sub
                        End If
                    End If
                End If
            End If


            ' Without a pending start point there is nothing to preview.
            If listPt.Count = 0 Then
                Exit Sub
            End If

            If isFirst = True Then
                Exit Sub
            End If

            Dim worldDraw As MxDrawWorldDraw = e.pWorldDraw

            If PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = XSymbleTypeEnum.GT_FoundationBeam Then
                Dim color As System.Drawing.Color = PubModule.m_DbM.SystemDb.GjColor.GetGjColorItemByType(GjColorSobstanceEnum.GJ_DATABEAM).GetColor()
                worldDraw.Color = ConvertColorToInt32(color.R, color.G, color.B)

                Dim fdBeam As XSymbleFoundationBeam = CType(PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleFoundationBeam)
                ' Each branch sets the preview colour for its type and refreshes pWidth, which
                ' CommandRunning reuses when the pair completes.
                pWidth = fdBeam.Width / 2

            ElseIf PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = XSymbleTypeEnum.GT_Beam Then
                Dim color As System.Drawing.Color = PubModule.m_DbM.SystemDb.GjColor.GetGjColorItemByType(GjColorSobstanceEnum.GJ_BEAM).GetColor()
                worldDraw.Color = ConvertColorToInt32(color.R, color.G, color.B)


                Dim beam As XSymbleBeam = CType(PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleBeam)

                pWidth = beam.Width / 2
            ElseIf PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = XSymbleTypeEnum.GT_CoreWall Then

                Dim color As System.Drawing.Color = PubModule.m_DbM.SystemDb.GjColor.GetGjColorItemByType(GjColorSobstanceEnum.GJ_CORWALL).GetColor()
                worldDraw.Color = ConvertColorToInt32(color.R, color.G, color.B)

                Dim corWall As XSymbleCoreWall = CType(PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleCoreWall)

                pWidth = corWall.Width / 2

            ElseIf PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = XSymbleTypeEnum.GT_BrickWall Then

                Dim color As System.Drawing.Color = PubModule.m_DbM.SystemDb.GjColor.GetGjColorItemByType(GjColorSobstanceEnum.GJ_BRICKWALL).GetColor()
                worldDraw.Color = ConvertColorToInt32(color.R, color.G, color.B)

                Dim brickWall As XSymbleBrickWall = CType(PubModule.m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleBrickWall)

                pWidth = brickWall.Width / 2

            End If

            Dim currPoint As MxDrawPoint = New MxDrawPoint
            currPoint.x = e.dX
            currPoint.y = e.dY

            ' The preview is suppressed until the cursor is at least one full width away: a width
            ' of 400 gives pWidth 200, so nothing shows closer than 400 units.
            Dim flag1 As Double = listPt(listPt.Count - 1).DistanceTo(currPoint)
            If flag1 < pWidth * 2 Then
                Exit Sub
            End If

            Dim drawPolylines As List(Of MxDrawPolyline) = GetlistLineByRectangle(listPt(listPt.Count - 1), currPoint, pWidth)
            If drawPolylines Is Nothing Then
                Exit Sub
            End If

            ' Each polyline is widened by pWidth into a closed outline, and a failed offset skips
            ' only that polyline.
            For Each drawPolyline As MxDrawPolyline In drawPolylines

                Dim oset1Line As MxDrawPolyline = GetOffsetProfile(drawPolyline, pWidth)

                If oset1Line IsNot Nothing Then

                    Dim hatch1 As MxDrawHatch = GetHatch(oset1Line)

                    worldDraw.DrawEntity(hatch1)

                End If

            Next

        End Sub
    End Class
End Class

End Namespace
