' Recognises doors, windows and openings on a floor drawing and binds each one to a wall on that
' floor's 0$<floor>$S_CMPS layer. The results are gathered in a DoorWindowHoleHandle. GetHandle
' makes the wall layer visible and runs RecoAllDoorWindowHole to collect CxMcd candidates from
' dimension texts and layers. McdMappingWall then pairs each candidate with a wall curve. Doors
' and windows are matched by line geometry in CombineWindow, and all other candidates are matched
' by a box search in CombineOtherCxMcd. Each matched candidate has its dimension text ids tagged
' under LayerTagCxMcd.
Namespace CxFmLib
Public Class AiRecoDoorWindowHole
    Inherits RecoMcd


    ''' <summary>
    ''' Holds mapped Mcd objects across calls. GetHandle adds to it and returns this same instance,
    ''' and nothing shown here clears it.
    ''' </summary>
    Private mDcdHandle As DoorWindowHoleHandle = New DoorWindowHoleHandle()

    Public Overrides Function GetHandle() As CxDrawHandle
        ' Wall layer name for the current floor; for example, floor 3 gives "0$3$S_CMPS".
        Dim pFloorLayer As String = "0$" & mFloorNum & "$S_CMPS"
        ' The original visibility is kept so that the layer is hidden again at the end only if it
        ' started out hidden.
        Dim pPreLayerisVisible = RaldaZa.MxBase.Layer.LayerOperate.IsLayerVisible(PubModule.m_DbM.CptCadObj, pFloorLayer)
        If pPreLayerisVisible = False Then
            RaldaZa.MxBase.Layer.LayerOperate.SetLayerVisible(PubModule.m_DbM.CptCadObj, pFloorLayer, True)
            PubModule.m_DbM.CptCadObj.UpdateDisplay()
        End If

        Dim pCol = RecoAllDoorWindowHole()

        ' Doors and windows are removed from pCol as they are mapped, so afterwards pCol holds
        ' only the other candidates.
        Dim pListMcd As List(Of Mcd) = McdMappingWall(pCol)

        For Each pMcd In pListMcd
            mDcdHandle.Add(pMcd)
        Next

        If pPreLayerisVisible = False Then RaldaZa.MxBase.Layer.LayerOperate.SetLayerVisible(PubModule.m_DbM.CptCadObj, pFloorLayer, False)
        Return mDcdHandle
    End Function


    ''' <summary>
    ''' The filter, database collection and wall-width fields are set before any recognition step
    ''' runs. Invalid tagged texts are removed before dimensions are read. ConbinMcdWithDim runs
    ''' only after the text-based and layer-based searches have filled mMcdCol.
    ''' </summary>
    Public Overrides Function RecoAllDoorWindowHole() As Collection
        mFilterClass = RenraRio.FilterClassUtil.GetMCDTypeFilter(False)
        mXmlMcdCol = GetDbDoorWindowHoleCol()
        mWidthSet = RenraRio.FilterClassUtil.GetBrickWallWith()
        Me.EliminateTageedData(BelneVia.ETaggedType.enumInvalidText)
        Call DevControlEx.DoubleProgress.SetProgress("识别门窗标注", DevControlEx.DoubleProgress.GetCurProgressCPT)
        Me.RecoMcdDim("")
        Call DevControlEx.DoubleProgress.SetProgress("识别门窗并生成对象框", DevControlEx.DoubleProgress.GetCurProgressCPT)
        Dim sLayer As String = ""
        RecoWindowByTexts(sLayer)

        Call DevControlEx.DoubleProgress.SetProgress("识别门窗", DevControlEx.DoubleProgress.GetCurProgressCPT)

        sLayer = ""
        RecoDoorByTexts(sLayer)
        ' Layers chosen by LayerColor with a threshold of 0.3 feed a third, layer-based search.
        Dim sWallLayer = mCxMcdArray.LayerColor.GetLayerByMoreThenAsString(0.3)
        RecoMcdByLayer(sWallLayer)


        Call DevControlEx.DoubleProgress.SetProgress("识别完成", DevControlEx.DoubleProgress.GetCurProgressCPT)

        Call Me.ConbinMcdWithDim(mMcdCol)
        ' Folds leftover entries of mCxMcdArray into nearby results that point the same way.
        GetOtherMcd(mMcdCol)
        Return mMcdCol
    End Function
    ''' <summary>
    ''' For each result that has a start line, scans mCxMcdArray for entries closer than the average
    ''' of the two widths whose angles are the same or reversed within tolerance 1. Such an entry's
    ''' curves are absorbed and the entry is removed. For example, widths 900 and 1500 give a
    ''' threshold of 1200.
    ''' </summary>
    Protected Sub GetOtherMcd(ByRef reMcdCol As Collection)
        Dim pNewCol As Collection = New Collection()
        For Each pMcd As CxMcd In reMcdCol
            If pMcd.StartLine Is Nothing Then
                Continue For
            End If
            Dim i As Integer = 0
            While (i < mCxMcdArray.Count)
                Dim pOtherCxMcd As CxMcd = mCxMcdArray.Item(i)
                If pOtherCxMcd.StartLine Is Nothing Then
                    i = i + 1
                    Continue While
                End If
                If pMcd.GetMinLenByTwoCxMcd(pOtherCxMcd) < (pMcd.GetDoorWindowHole.Width + pOtherCxMcd.GetDoorWindowHole.Width) / 2 Then
                    If RaldaZa.MxBase.MxMath.GeometryMath.IsSameOrInverseAngle(pMcd.StartLine.Angle, pOtherCxMcd.StartLine.Angle, 1) Then
                        pMcd.AddCurve(pOtherCxMcd.ListCurve)
                        mCxMcdArray.Remove(i)
                        ' The scan restarts at 0 because Remove shifts the later items down.
                        i = 0
                    Else
                        i = i + 1
                    End If

                Else
                    i = i + 1
                End If
            End While
        Next
    End Sub
    ''' <summary>
    ''' The Collection is 1-based. i only advances when nothing is removed, because Remove(i) moves
    ''' the next item into slot i. A candidate for which no wall is found is left out of the
    ''' returned list.
    ''' </summary>
    Protected Function McdMappingWall(inCol As Collection) As List(Of Mcd)
        Dim reList As List(Of Mcd) = New List(Of Mcd)
        Dim i As Integer = 1
        While Not i > inCol.Count
            Dim pCxMcd As CxMcd = inCol(i)
            If TypeOf (pCxMcd) Is CxWindow Then
                CombineWindow(pCxMcd, reList)
                inCol.Remove(i)
            ElseIf TypeOf (pCxMcd) Is CxDoor Then
                CombineWindow(pCxMcd, reList)
                inCol.Remove(i)
            Else
                i = i + 1
            End If
        End While
        For Each pCxMcd As CxMcd In inCol
            CombineOtherCxMcd(pCxMcd, reList)
        Next
        Return reList
    End Function
    ''' <summary>
    ''' Searches the candidate's bounding box, grown by 150, for wall curves on the floor layer. A
    ''' single hit is used as is. With several hits, the wall whose profile is nearest the box
    ''' centre is chosen, but only if that distance is under 5000. The Mcd is built by GetMcd from
    ''' the chosen wall's two location points.
    ''' </summary>
    Protected Sub CombineOtherCxMcd(ByVal pCxMcd As CxMcd, ByRef reListMcd As List(Of Mcd))
        Dim pMinPt As MxDrawXLib.MxDrawPoint = Nothing
        Dim pMaxPt As MxDrawXLib.MxDrawPoint = Nothing
        pCxMcd.GetBoundingBox(pMinPt, pMaxPt)
        RaldaZa.MxBase.MxMath.GeometryMath.ScaleBoudingBox(pMinPt, pMaxPt, 150)
        Dim sLayer As String = "0" & "$" & Me.mFloorNum & "$S_CMPS"
        Dim pList = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityOfRect(pMinPt, pMaxPt, sLayer, DbGraphicFilter.enumCodeCurve, True, False)
        If pList Is Nothing Then
            Return
        End If

        If pList.Count = 1 Then
            Dim pPoints() As MxDrawXLib.MxDrawPoint = RenraRio.XComponentParam.GetCurveComponentLocationPoints(pList.Item(0))
            Dim pMcd As Mcd = pCxMcd.GetMcd(New BelneVia.Geometry.CxLine(pPoints(0), pPoints(1)))
            BelneVia.GraphicFilterTagged.SetTagged(PubModule.m_DbM.CptCadObj, "LayerTagCxMcd", BelneVia.ETaggedType.enumTextId, pCxMcd.McdDim.TextIds)
            reListMcd.Add(pMcd)
        Else
            Dim iIndex As Integer
            Dim dDisMin As Double = Double.MaxValue
            Dim pCenterPt As MxDrawXLib.MxDrawPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetCenterPoint(pMinPt, pMaxPt)
            For i = 0 To pList.Count - 1
                Dim mPl As MxDrawXLib.MxDrawPolyline = RenraRio.XComponentParam.GetComponentProfle(PubModule.m_DbM.CptCadObj, pList.Item(i))
                Dim dDis As Double = RaldaZa.MxBase.MxMath.GeometryMath.GetPointToCurveDistance(mPl, pCenterPt, False)
                If dDisMin > dDis Then
                    dDisMin = dDis
                    iIndex = i
                End If
            Next
            If dDisMin < 5000 Then
                Dim pPoints() As MxDrawXLib.MxDrawPoint = RenraRio.XComponentParam.GetCurveComponentLocationPoints(pList.Item(iIndex))
                Dim pMcd As Mcd = pCxMcd.GetMcd(New BelneVia.Geometry.CxLine(pPoints(0), pPoints(1)))
                BelneVia.GraphicFilterTagged.SetTagged(PubModule.m_DbM.CptCadObj, "LayerTagCxMcd", BelneVia.ETaggedType.enumTextId, pCxMcd.McdDim.TextIds)
                reListMcd.Add(pMcd)
            End If


        End If

    End Sub
    ''' <summary>
    ''' Builds a segment from the start line's ends with GetExtendPoint at 200 and a band of 300
    ''' around it, then collects the wall curves inside that band. A colinear wall (tolerance 1) is
    ''' taken at once. Otherwise the thinnest wall parallel within 0.025 is used; for example,
    ''' between parallel widths 240 and 200, the 200 wall is chosen.
    ''' </summary>
    Protected Sub CombineWindow(ByVal pCxMcd As CxMcd, ByRef reListMcd As List(Of Mcd))
        Dim pMinPt As MxDrawXLib.MxDrawPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetExtendPoint(pCxMcd.StartLine.StartPt, pCxMcd.StartLine.EndPt, 200)
        Dim pMaxPt As MxDrawXLib.MxDrawPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetExtendPoint(pCxMcd.StartLine.EndPt, pCxMcd.StartLine.StartPt, 200)
        Dim pts As MxDrawXLib.MxDrawPoints = RaldaZa.MxBase.MxMath.GeometryMath.GetLineBoundPoints(pMinPt, pMaxPt, 300)
        Dim sLayer As String = "0" & "$" & Me.mFloorNum & "$S_CMPS"
        Dim pList = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityOfPs(pts, sLayer, DbGraphicFilter.enumCodeCurve, True, False)
        ' pMcd is given a WallId and added only when a wall is chosen.
        Dim pMcd As Mcd = pCxMcd.GetDoorWindowHole
        If pList Is Nothing Then Return

        Dim iIndex As Integer = -1
        Dim dWidthMin As Double = Double.MaxValue
        Dim pReList As List(Of MxDrawXLib.MxDrawEntity) = New List(Of MxDrawXLib.MxDrawEntity)
        Dim pCenterPt As MxDrawXLib.MxDrawPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetCenterPoint(pMinPt, pMaxPt)

        For i = 0 To pList.Count - 1
            Dim pCurve As MxDrawXLib.MxDrawCustomEntity = pList.Item(i)
            Dim pPoints() As MxDrawXLib.MxDrawPoint = RenraRio.XComponentParam.GetCurveComponentLocationPoints(pCurve)
            ' Walls whose location segment the band centre projects onto are preferred.
            If RaldaZa.MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(pCenterPt, pPoints(0), pPoints(1)) Then
                pReList.Add(pCurve)
            End If
        Next

        ' Falls back to every found wall when the centre projects onto none of them.
        If pReList.Count = 0 Then pReList = pList

        For i As Integer = 0 To pReList.Count - 1
            Dim pCurve As MxDrawXLib.MxDrawCustomEntity = pReList.Item(i)
            Dim pPoints() As MxDrawXLib.MxDrawPoint = RenraRio.XComponentParam.GetCurveComponentLocationPoints(pCurve)
            Dim bIsColinear As Boolean = RaldaZa.MxBase.MxMath.GeometryMath.IsTwoLineColinear(pMinPt, pMaxPt, pPoints(0), pPoints(1), 1)
            If bIsColinear Then
                pMcd.WallId = pReList.Item(i).ObjectID
                BelneVia.GraphicFilterTagged.SetTagged(PubModule.m_DbM.CptCadObj, "LayerTagCxMcd", BelneVia.ETaggedType.enumTextId, pCxMcd.McdDim.TextIds)
                reListMcd.Add(pMcd)
                Return
            End If
        Next

        For i = 0 To pReList.Count - 1
            Dim pCurve As MxDrawXLib.MxDrawCustomEntity = pReList.Item(i)
            Dim pPoints() As MxDrawXLib.MxDrawPoint = RenraRio.XComponentParam.GetCurveComponentLocationPoints(pCurve)
            Dim bIsParallel As Boolean = RaldaZa.MxBase.MxMath.GeometryMath.IsParallel(pMinPt, pMaxPt, pPoints(0), pPoints(1), 0.025, False)
            If bIsParallel Then
                Dim dWidth As Double = RenraRio.XComponentParam.GetCurveComponentWith(PubModule.m_DbM.CptCadObj, pCurve.ObjectID)
                If dWidthMin > dWidth Then
                    iIndex = i
                    dWidthMin = dWidth
                End If
            End If
        Next

        If iIndex <> -1 Then
            pMcd.WallId = pReList.Item(iIndex).ObjectID
            BelneVia.GraphicFilterTagged.SetTagged(PubModule.m_DbM.CptCadObj, "LayerTagCxMcd", BelneVia.ETaggedType.enumTextId, pCxMcd.McdDim.TextIds)
            reListMcd.Add(pMcd)
        End If


    End Sub

End Class
End Namespace
