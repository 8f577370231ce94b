' Shared frame for interactive point prompts on an MxCadDraw. go hooks the dynamic-draw handler,
' saves the cursor and marks a command as running, then runs the subclass's Ongo prompt.
' Afterwards it undoes those steps in reverse and returns Ongo's status. While the prompt runs,
' each DynWorldDraw event first lets the subclass draw its preview, then draws the tip text and
' moves the dynamic input box next to the cursor.
Imports AxMxDrawXLib
Imports MxDrawXLib
Imports RaldaZa.MxBase.MxGraphic

Public MustInherit Class PickBase
    Protected CadObj As MxCadDraw
    Protected getPoint As MxDrawUiPrPoint
    ''' <summary>
    ''' Captured from CadObj at construction. SetTipValue and the tip drawing use this object, while
    ''' the value accessors read CadObj.DynInput afresh.
    ''' </summary>
    Private DynInput As DynInput
    Public Sub SetTipValue(tip As String)
        DynInput.TipValue = tip
    End Sub
    Public Property ShowDynInput As Boolean

    Public Sub New(CadObj As MxCadDraw)
        Me.CadObj = CadObj
        getPoint = New MxDrawUiPrPoint()

        getPoint.DynamicInputType = CType(4, MCAD_DynamicInputType)
        getPoint.InitUserDraw("Point")
        DynInput = CadObj.DynInput
    End Sub
    Public Function GetDynInputValue() As String
        Return CadObj.DynInput.Value
    End Function
    Public Sub SetDynInputValue(value As String)
        CadObj.DynInput.Value = value
    End Sub
    ''' <summary>
    ''' layName is only passed on to Ongo. The handler is removed after Ongo returns so that later
    ''' drawing events no longer reach this object.
    ''' </summary>
    Public Function go(Optional layName As String = "") As MCAD_McUiPrStatus
        AddHandler CadObj.MxDraw.DynWorldDraw, AddressOf CadObj_DynWorldDraw

        CadObj.MxDraw.SaveCursor()
        CadObj.DynInput.Visible = ShowDynInput
        CadObj.IsRuningCommand = True
        Dim status = Ongo(getPoint, layName)
        CadObj.MxDraw.RestoreCursor()
        CadObj.IsRuningCommand = False
        CadObj.DynInput.Visible = False
        RemoveHandler CadObj.MxDraw.DynWorldDraw, AddressOf CadObj_DynWorldDraw
        Return status
    End Function
    Private Sub MxDraw_MouseEvent(sender As Object, e As _DMxDrawXEvents_MouseEventEvent)

    End Sub
    Private Sub CadObj_DynWorldDraw(sender As Object, e As _DMxDrawXEvents_DynWorldDrawEvent)
        ' A failure in the subclass preview is swallowed so the tip and the input placement below
        ' still run.
        Try
            OnDynWorldDraw(e)
        Catch ex As Exception
        End Try
        If Not String.IsNullOrWhiteSpace(DynInput.TipValue) Then
            Dim pDraw As MxDrawWorldDraw = e.pWorldDraw
            Dim color = 7
            pDraw.SetColorIndex(color)
            ' Sizes are view units converted to document units, so the tip keeps a fixed on-screen
            ' size: 15 high, 12 right of the cursor and 27 below it.
            Dim FontHeight As Double = 15
            Dim FontHeight1 = CadObj.MxDraw.ViewLongToDocCoord(FontHeight)
            Dim tx As Double = e.dX + CadObj.MxDraw.ViewLongToDocCoord(12)
            Dim ty As Double = e.dY - CadObj.MxDraw.ViewLongToDocCoord(12 + FontHeight)
            pDraw.DrawText(tx, ty, DynInput.TipValue, FontHeight1, 0, CType(0, MCAD_McHorizontalAlignment), CType(1, MCAD_McVerticalAlignment))

        End If
        Dim curDynInput = CadObj.DynInput
        If curDynInput.Visible Then
            Dim pt = ConstructPoint(e.dX, e.dY, 0)
            Dim spt As MxDrawPoint = CadObj.MxDraw.DocToScreenCoord(pt.x, pt.y)
            ' Places the input box 20 pixels right of and 30 above the cursor's screen position,
            ' in the control's client coordinates.
            Dim set1 = CadObj.MxDraw.PointToClient(New Point(CInt(spt.x) + 20, CInt(spt.y) - 30))
            curDynInput.SetLocation(set1)
        End If
    End Sub

    ''' <summary>
    ''' The draw context takes a color index, so the RGB color is mapped to one through
    ''' MxDrawMcCmColor.
    ''' </summary>
    Protected Sub SetDynDrawColor(pDraw As MxDrawWorldDraw, pcolor As Color)
        Dim Color1 As MxDrawMcCmColor = New MxDrawMcCmColor()
        Color1.SetRGB(pcolor.R, pcolor.G, pcolor.B)
        pDraw.SetColorIndex(Color1.colorIndex)
    End Sub

    Protected MustOverride Function Ongo(getPoint As MxDrawXLib.MxDrawUiPrPoint, Optional layName As String = "") As MxDrawXLib.MCAD_McUiPrStatus

    Protected MustOverride Sub OnDynWorldDraw(e As _DMxDrawXEvents_DynWorldDrawEvent)

End Class
