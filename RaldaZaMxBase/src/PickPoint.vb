' Prompts for a single point. Ongo runs one prompt and, when it returns status 1, stores the point
' as CadObj.DynPreviousInputPoint. OnDynWorldDraw draws a crosshair at the cursor and records the
' cursor in CadObj.DynPt.
Imports AxMxDrawXLib
Imports MxDrawXLib
Imports RaldaZa.MxBase.MxGraphic
Public Class PickPoint
    Inherits PickBase
    Public Sub New(CadObj As MxCadDraw)
        MyBase.New(CadObj)
    End Sub
    Protected Overrides Function Ongo(getPoint As MxDrawUiPrPoint, Optional layName As String = "") As MCAD_McUiPrStatus
        Dim status = getPoint.go()
        CadObj.MainForm.Focus()
        If status = CType(1, MCAD_McUiPrStatus) Then
            CadObj.DynPreviousInputPoint = getPoint.value()
        End If
        Return status
    End Function
    ''' <summary>
    ''' Read from the prompt on every access, not cached here.
    ''' </summary>
    Public ReadOnly Property Value As MxDrawPoint
        Get
            Return getPoint.value()
        End Get
    End Property

    Protected Overrides Sub OnDynWorldDraw(e As _DMxDrawXEvents_DynWorldDrawEvent)
        Dim pDraw As MxDrawWorldDraw = e.pWorldDraw
        Dim pt As MxDrawPoint = CadObj.MxDraw.GetInputCursorPos()
        CadObj.DynPt = pt
        ' Each arm reaches 20 view units from the cursor, converted to document units so the cross
        ' keeps its screen size.
        Dim ng As Double = CadObj.MxDraw.ViewLongToDocCoord(20)

        Dim ptUName As MxDrawPoint = ConstructPoint(pt.x, pt.y + ng, 0)
        Dim ptDname As MxDrawPoint = ConstructPoint(pt.x, pt.y - ng, 0)
        Dim ptLeftName As MxDrawPoint = ConstructPoint(pt.x - ng, pt.y, 0)
        Dim ptRightName As MxDrawPoint = ConstructPoint(pt.x + ng, pt.y, 0)
        Dim U_D As MxDrawLine = ConstructLine(ptUName, ptDname)
        Dim L_R As MxDrawLine = ConstructLine(ptLeftName, ptRightName)
        Dim color = 7
        pDraw.SetColorIndex(color)
        pDraw.DrawEntity(U_D)
        pDraw.DrawEntity(L_R)
    End Sub

End Class
