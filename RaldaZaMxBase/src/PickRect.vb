' Lets the user pick two corners of a rectangle and collects the entities inside it into
' EntityArr. Ongo turns OSMODE off for both picks, restores it on every return and stores the
' first corner in framePt. OnDynWorldDraw reads framePt to show a small square at the cursor
' before the first corner, then the growing rectangle.
Imports System.Drawing
Imports MxDrawXLib
Imports AxMxDrawXLib
Imports RaldaZa.MxBase.MxGraphic

''' <summary>
''' 选择一个矩形
''' </summary>
Public Class PickRect
    Inherits PickBase
    ''' <summary>
    ''' Stays Nothing until the first pick succeeds, and that is what switches the preview mode.
    ''' </summary>
    Private framePt As MxDrawPoint = Nothing
    Private _EntityArr As MxDrawEntity() = Nothing
    Sub New(ByVal CadObj As MxCadDraw)
        MyBase.New(CadObj)
    End Sub
    ''' <summary>
    ''' Stays Nothing until a second corner is picked. A later failed pick leaves the last result in
    ''' place.
    ''' </summary>
    Public ReadOnly Property EntityArr As MxDrawEntity()
        Get
            Return _EntityArr
        End Get

    End Property

    Protected Overrides Function Ongo(ByVal getPoint As MxDrawUiPrPoint, Optional ByVal layerNames As String = "") As MCAD_McUiPrStatus
        Dim isOsModel As Boolean = RaldaZa.MxBase.MxCadSystemVar.GetBlnSysVar(CadObj.MxDraw, MxCadSystemVar.MxblnSysVarName.OSMODE)
        RaldaZa.MxBase.MxCadSystemVar.SetBlnSysVar(CadObj.MxDraw, MxCadSystemVar.MxblnSysVarName.OSMODE, False)
        Dim state = getPoint.go
        CadObj.MainForm.Focus()
        If state <> MCAD_McUiPrStatus.McUiPr_STATUS_NORMAL Then
            MxCadSystemVar.SetBlnSysVar(CadObj.MxDraw, MxCadSystemVar.MxblnSysVarName.OSMODE, isOsModel)
            Return state
        Else
            framePt = getPoint.value
        End If

        state = getPoint.go
        CadObj.MainForm.Focus()
        If state <> MCAD_McUiPrStatus.McUiPr_STATUS_NORMAL Then
            MxCadSystemVar.SetBlnSysVar(CadObj.MxDraw, MxCadSystemVar.MxblnSysVarName.OSMODE, isOsModel)
            Return state
        Else
            Dim pt = getPoint.value
            Dim mxBox = New MxBox(New MxDrawPoint() {pt, framePt})
            ' The corners may come in either order. MxBox is built from both, and the search uses
            ' its mMinPt and mMaxPt with the given layer names.
            Dim listEnt = GraphicFilter.GetEntityOfRect(mxBox.mMinPt, mxBox.mMaxPt, layerNames, Nothing, True, False)

            _EntityArr = listEnt.ToArray
            MxCadSystemVar.SetBlnSysVar(CadObj.MxDraw, MxCadSystemVar.MxblnSysVarName.OSMODE, isOsModel)
            Return state
        End If

    End Function
    Protected Overrides Sub OnDynWorldDraw(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
        Dim worldDraw As MxDrawWorldDraw = e.pWorldDraw
        Dim pt = GraphicConstruct.ConstructPoint(e.dX, e.dY, 0)
        If framePt IsNot Nothing Then
            Dim mxBox = New MxBox(New MxDrawPoint() {pt, framePt})
            Dim plRect = mxBox.ToPolyline
            If plRect Is Nothing Then
                Return
            End If

            SetDynDrawColor(worldDraw, Color.White)

            ' Only the preview style depends on direction. With the first corner at x = 10, a
            ' cursor at x = 15 draws solid, while a cursor at x = 10 or 4 draws the dashed line
            ' type. The selection call is the same either way.
            If pt.x > framePt.x Then
                worldDraw.DrawEntity(plRect)
            Else
                worldDraw.LineType = Layer.LineType.ACAD_ISO02W100.ToString
                worldDraw.DrawEntity(plRect)
            End If
        Else
            ' Six view units are converted to drawing units, so the marker keeps its on-screen
            ' size at any zoom.
            Dim rectLen = CadObj.MxDraw.ViewLongToDocCoord(6)
            SetDynDrawColor(worldDraw, Color.White)
            Dim mxBox = New MxBox(pt, rectLen)
            Dim plRect = mxBox.ToPolyline
            worldDraw.DrawEntity(plRect)
        End If
    End Sub
End Class
