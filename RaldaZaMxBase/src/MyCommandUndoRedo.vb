' Places a rectangle or circle at each picked point, chosen by the last R or C key pressed. The
' key hook, the live preview and the pick loop all read key, so all three follow the same shape,
' and NewStep is called before each shape is drawn.
Imports System.Windows.Forms
Imports RaldaZa.MxBase.Command
Imports RaldaZa.MxBase.Hook
Imports RaldaZa.MxBase.MxGraphic
Imports MxDrawXLib

''' <summary>
''' 单独执行的命令测试
''' </summary>
Public Class MyCommandUndoRedo

    Inherits ExcuteSingleCmdBase

    ''' <summary>
    ''' Starts as R, so rectangles are drawn until C is pressed.
    ''' </summary>
    Private key As Keys = Keys.R

    Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
        StartDynDraw(inObjs)
        Dim pickPt As New PickPoint(Me.MxDrawEx)
        pickPt.SetTipValue("按R为画矩形；按C为画圆")
        Do
            Dim state = pickPt.go("")
            ' Any non-normal status, such as cancel, ends the command.
            If state <> MCAD_McUiPrStatus.McUiPr_STATUS_NORMAL Then
                Return
            End If
            If state = MCAD_McUiPrStatus.McUiPr_STATUS_NORMAL Then
                Dim pt = pickPt.Value
                Dim ent = GetEntityByPoint(pt)
                If ent Is Nothing Then
                    Continue Do
                End If
                MxDrawEx.NewStep()
                MxDrawEx.MxDraw.DrawEntity(ent)
            End If
        Loop
    End Sub

    Protected Overrides Sub OnKeyEvent(e As HookKeyEventArgs)

        Select Case e.KeyCode
            Case Keys.R, Keys.C
                ' The event is flagged cancelled, and the dynamic drawing is refreshed so the
                ' preview follows the new shape.
                e.IsCancle = True
                key = e.KeyCode
                MxCustomMethod.UpdateDynWorldDraw(MxDrawEx.MxDraw)
                Exit Select
        End Select
    End Sub

    Private Function GetEntityByPoint(pt As MxDrawXLib.MxDrawPoint) As MxDrawXLib.MxDrawEntity
        ' Both shapes use length 50 at the given point. Any other key value yields Nothing, which
        ' callers treat as nothing to draw.
        Dim length As Double = 50
        Dim ent As MxDrawEntity = Nothing
        If key = Keys.R Then
            Dim box As New MxBox(pt, length)
            ent = box.ToPolyline
        ElseIf key = Keys.C Then
            ent = GraphicConstruct.ConstructCircle(pt, length)
        End If
        Return ent
    End Function

    Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
        Dim pt = GraphicConstruct.ConstructPoint(e.dX, e.dY)
        Dim worldDraw As MxDrawWorldDraw = e.pWorldDraw
        Dim ent = GetEntityByPoint(pt)
        If ent Is Nothing Then
            Return
        End If
        worldDraw.DrawEntity(ent)
    End Sub

    Public Overrides Function GetName() As String
        Return "MyCommand命令"
    End Function


End Class
