Imports RaldaZa.MxBase.Layer

' The rest of AiRecoAxis (AiRecoAxis.vb): the marker text inside a circle and the layer whose
' curves are never taken as leaders.
Partial Public Class AiRecoAxis

    ''' <summary>
    ''' Layer of the outlines the program draws round the sheets of a drawing (009 draws them there);
    ''' a curve on it crosses markers by chance and is never a leader.
    ''' </summary>
    Protected Const Rect_Layer As String = FMConst.DrawingBoundLayer

    ''' <summary>
    ''' The marker's text: of the non-blank texts (on layerName, any layer when empty) whose centre
    ''' lies in the circle, the one whose centre is nearest the circle's centre. Nothing when none
    ''' does.
    ''' </summary>
    Protected Function GetDimTextByCircle(circleEntity As MxDrawEntity, layerName As String) As MxDrawText
        Dim pCircle As MxDrawCircle = CType(circleEntity, MxDrawCircle)
        Dim minPt As New MxDrawPoint
        Dim maxPt As New MxDrawPoint
        pCircle.GetBoundingBox(minPt, maxPt)
        Dim listText As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfRect(minPt, maxPt, layerName, DxfTypeName.Text, True, False)
        If listText Is Nothing Then
            Return Nothing
        End If
        Dim pBest As MxDrawText = Nothing
        Dim minDist As Double = Double.MaxValue
        For Each pEntity As MxDrawEntity In listText
            Dim pText As MxDrawText = TryCast(pEntity, MxDrawText)
            If pText Is Nothing OrElse String.IsNullOrWhiteSpace(pText.TextString) Then
                Continue For
            End If
            Dim centerPt As MxDrawPoint = GraphicParameter.GetTextCenterPt(pText)
            If Not FMMath.IsPtOnCircle(pCircle, centerPt) Then
                Continue For
            End If
            Dim dist As Double = pCircle.Center.DistanceTo(centerPt)
            If dist < minDist Then
                minDist = dist
                pBest = pText
            End If
        Next
        Return pBest
    End Function
End Class
