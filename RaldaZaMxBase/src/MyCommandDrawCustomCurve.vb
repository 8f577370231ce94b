' Draws a polyline point by point. Each normal pick appends a vertex to mxPl, DynWorldDrawing
' previews that polyline with a segment to the cursor, and Enter commits it to the drawing.
Imports RaldaZa.MxBase.MxGraphic
Imports MxDrawXLib

''' <summary>
''' 绘制自定义折线
''' </summary>
Public Class MyCommandDrawCustomCurve
    Inherits DemoBase
    Private mxPl As MxDrawXLib.MxDrawPolyline = New MxDrawPolylineClass
    Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
        MyBase.CommandRunning(id, inObjs)
        StartDynDraw()
        Dim pickPt As New PickPoint(Me.MxDrawEx)
        Do
            Dim state = pickPt.go("")
            pickPt.SetTipValue("按Enter退出")
            ' The exit state is checked after each pick. Enter leaves the loop and draws mxPl,
            ' while cancel returns and nothing is drawn.
            Dim exitState = MxCustomMethod.GetExitCommandState(MxDrawEx.MxDraw)
            If exitState = MxBase.MxExitState.Enter Then
                Exit Do
            End If
            If state = MCAD_McUiPrStatus.McUiPr_CANCEL Then
                Return
            End If
            If state = MCAD_McUiPrStatus.McUiPr_STATUS_NORMAL Then
                Dim pt = pickPt.Value
                mxPl.AddVertexAt(pt)
            End If

        Loop
        MxDrawEx.MxDraw.DrawEntity(mxPl)

    End Sub

    Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
        If mxPl.NumVerts < 1 Then
            Return
        End If
        Dim pt = GraphicConstruct.ConstructPoint(e.dX, e.dY)
        ' Works on a clone so the cursor point never enters mxPl. With two picked points the
        ' preview shows three vertices, the last at the cursor.
        Dim cloneObj = GraphicConstruct.ClonePolyline(mxPl)
        cloneObj.AddVertexAt(pt)
        Dim worldDraw As MxDrawWorldDraw = e.pWorldDraw
        worldDraw.DrawEntity(cloneObj)

    End Sub

    Public Overrides Function GetName() As String
        Return "画线"
    End Function

End Class
