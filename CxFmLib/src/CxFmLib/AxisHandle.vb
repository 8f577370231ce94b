' Draws grid axes, their end symbols and interval dimensions onto an MxDraw control, offsetting
' the drawing by the move from MoveStartPt to MoveEndPt. The instance DrawAxis first clears the
' "Axis" layer. It then draws each axis instance from the manager and each interval dimension, and
' both go through the shared DrawDimension helper. DrawMirrorLine adds a centre line taken from
' the project parameters, using the same offset. The shared DrawAxis builds one new axis from two
' points and draws its dimensions without any offset.
Imports RenraRio
Imports MxDrawXLib
Imports RaldaZa.MxBase.MxGraphic

Namespace CxFmLib
''' <summary>
''' 轴网绘制
''' </summary>
Public Class AxisHandle
    Inherits CxDrawHandle

    ''' <summary>
    ''' Start of the offset applied when drawing; the instance methods move geometry from
    ''' MoveStartPt to MoveEndPt, so both should be set before they are called.
    ''' </summary>
    Public Property MoveStartPt As MxDrawPoint
    Public Property MoveEndPt As MxDrawPoint


    Public Sub New()
        Me.ComponentType = ComponentTypeEnum.Axis
    End Sub



    Public Sub DrawAxis(ByVal mgr As AxisManager, ByVal info As DrawingInformation, ByVal cadobj As AxMxDrawXLib.AxMxDrawX)
        If cadobj Is Nothing Then
            Exit Sub
        End If

        Dim fromPt = MoveStartPt
        Dim toPt = MoveEndPt

        Dim mxDrawEx As New MxDrawEx(cadobj)
        Dim param As New XDbInstance.InsParamAxis
        Dim layer As String = "Axis"
        Dim isDrawName As Boolean = True
        ' Clears earlier entities on the "Axis" layer so that redrawing does not stack duplicates.
        ' Dimensions are put on the same layer further down for this reason.
        Call BelneVia.MxDbOperation.DeleteEntitys(cadobj, layer, False)
        For Each instaxis As XDbInstance.XInstanceAxis In mgr.GetListAxisInstance()
            Dim pLine As MxDrawPolyline = instaxis.Location
            ' Axes whose polyline GetLength2 is under 50 are skipped before any move, so the
            ' move-back below always pairs with its move.
            If pLine.GetLength2 < 50 Then
                Continue For
            End If

            ' Moves the instance's own Location polyline in place for drawing. The reverse move at
            ' the end of the loop puts the stored geometry back where it was.
            pLine.Move(fromPt, toPt)
            Dim pAxis = mxDrawEx.CreateXSymbleAxis(instaxis.EndShow.ToString(), instaxis.EndShow)
            If instaxis.DisPlayName Is Nothing Then
                If isDrawName Then
                    Call DrawXInstance.DrawAxis(pAxis, instaxis.Location, instaxis.DisPlayName, param)
                End If
            Else
                Call DrawXInstance.DrawAxis(pAxis, instaxis.Location, instaxis.DisPlayName, param)
            End If
            pLine.Move(toPt, fromPt)
        Next
        For Each dim1 In mgr.ListAxisIntervalDim
            Dim pEntity As MxDrawEntity = DrawDimension(cadobj, dim1, fromPt, toPt)
            If pEntity Is Nothing Then
                Continue For
            End If
            ' Puts the dimension on the "Axis" layer so that the next call's delete removes it.
            pEntity.Layer = layer
        Next
    End Sub

    Private Shared Function DrawDimension(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, ByVal pDim As XDbInstance.AxisIntervalDim, ByVal originPt As MxDrawPoint, ByVal aimPt As MxDrawPoint) As MxDrawEntity
        Dim objId As Long
        Dim dimLinePt As MxDrawPoint
        Dim xLinePt1 As MxDrawPoint
        Dim xLinePt2 As MxDrawPoint
        dimLinePt = New MxDrawPoint
        xLinePt1 = New MxDrawPoint
        xLinePt2 = New MxDrawPoint
        dimLinePt = GraphicConstruct.ClonePoint(pDim.DimLinePoint)
        xLinePt1 = GraphicConstruct.ClonePoint(pDim.XLine1Point)
        xLinePt2 = GraphicConstruct.ClonePoint(pDim.XLine2Point)
        ' The shared DrawAxis passes Nothing here, so its dimensions stay at their stored points.
        ' Otherwise all three points get the same vector added, keeping the dimension aligned with
        ' the moved axes.
        If originPt IsNot Nothing Then
            Dim tempVec As MxDrawVector3d = originPt.SumVector(aimPt)
            dimLinePt.Sum(tempVec)
            xLinePt1.Sum(tempVec)
            xLinePt2.Sum(tempVec)
        End If
        objId = mxCadObj.DrawDimAligned(xLinePt1.x, xLinePt1.y, xLinePt2.x, xLinePt2.y, dimLinePt.x, dimLinePt.y)
        ' An id of 0 is treated as nothing drawn and Nothing is returned, which both callers skip.
        If objId = 0 Then
            Return Nothing
        End If
        Dim pDimAlign As MxDrawDimension = mxCadObj.ObjectIdToObject(objId)
        Dim dValue As Double = 200
        pDimAlign.SetDimVarDouble(140, dValue)
        pDimAlign.SetDimVarInt(271, 0)
        ' After two dimension variables are changed, the dimension block is recomputed before the
        ' object is returned.
        pDimAlign.RecomputeDimBlock(True)
        Return mxCadObj.ObjectIdToObject(objId)
    End Function

    Public Sub DrawMirrorLine(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, ByVal info As DrawingInformation)
        Dim startPt1 = PubModule.m_DbM.ProjectDb.ProjectParameter.MirrorAxisStarPoint
        Dim endPt1 = PubModule.m_DbM.ProjectDb.ProjectParameter.MirrorAxisEndPoint

        Dim startPt As MxDrawPoint = GraphicConstruct.ConstructPoint(startPt1.X, startPt1.Y, 0)
        Dim endPt As MxDrawPoint = GraphicConstruct.ConstructPoint(endPt1.X, endPt1.Y, 0)

        ' Start and end points within tolerance 1 of each other give no centre line.
        If startPt.IsEqualTo(endPt, 1) Then
            Return
        End If

        Dim polyLine As MxDrawPolyline = New MxDrawPolyline
        polyLine.AddVertexAt(startPt, 0, -1, -1)
        polyLine.AddVertexAt(endPt, 0, -1, -1)

        ' Offsets the centre line by the same move as the axes in DrawAxis.
        polyLine.Move(MoveStartPt, MoveEndPt)

        Dim pAxis = PubModule.m_DbM.MxDraw.CreateXSymbleAxis(XDbInstance.EndShow.No.ToString(), XDbInstance.EndShow.No)
        DrawXInstance.DrawAxis(pAxis, polyLine, "中心线", Nothing)
    End Sub


    Public Shared Function DrawAxis(ByVal spt As MxDrawPoint, ByVal ept As MxDrawPoint, ByVal name As String _
                                    , ByVal pEndShow As XDbInstance.EndShow, ByVal listDim As List(Of XDbInstance.AxisIntervalDim)) As XDbInstance.XInstanceAxis
        BelneVia.Sort.OrderClass.PtOrder(spt, ept, 2)
        Dim polyLine As MxDrawPolyline = New MxDrawPolyline
        polyLine.AddVertexAt(spt, 0, -1, -1)
        polyLine.AddVertexAt(ept, 0, -1, -1)
        Dim pAxis = PubModule.m_DbM.MxDraw.CreateXSymbleAxis(pEndShow.ToString(), pEndShow)
        Dim pXInstance As XDbInstance.XInstanceAxis = DrawXInstance.DrawAxis(pAxis, polyLine, name, Nothing)
        For Each dimAxis In listDim
            ' No offset is given, and this draws on the shared CptCadObj control rather than on a
            ' passed-in one.
            Dim pEntity As MxDrawEntity = DrawDimension(PubModule.m_DbM.CptCadObj, dimAxis, Nothing, Nothing)
            If pEntity Is Nothing Then
                Continue For
            End If
            pEntity.Layer = "Axis"
        Next
        Return pXInstance
    End Function
End Class


End Namespace
