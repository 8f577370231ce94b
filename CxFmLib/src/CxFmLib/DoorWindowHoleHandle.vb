' Turns recognised door, window and opening records into drawing instances attached to their
' walls, and copies existing ones to another floor. For each stored Mcd, Draw calls
' DrawDoorWindowHole, which picks a symbol by McdDim.Type, snaps the centre of Pt1–Pt2 onto the
' wall's location line, places the instance and registers its handle with the wall.
' CopyEntityToFloorNum clears the target floor's DoorWindowHole components and copies each block's
' symbol. CopyDoorWindowHole then re-attaches each copied instance to a wall found under it on the
' target floor.
Namespace CxFmLib
Public Class DoorWindowHoleHandle
    Inherits CxDrawHandle
    Public Sub New()
        MyBase.New()
        ' This is the same key that CopyEntityToFloorNum passes to DeleteByComponentType.
        Me.ComponentType = "DoorWindowHole"
    End Sub
    Public Overrides Sub Draw(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, ByVal pDrawData As DrawComponentInfo)
        Dim pParamClassBase = New RenraRio.XDbInstance.InsParamDoorWindowHole(pDrawData.FloorNum)
        ' When IsDeleteCpt is set, earlier components on this floor's layer are deleted before
        ' redrawing.
        If pDrawData.IsDeleteCpt Then Call BelneVia.MxDbOperation.DeleteEntitys(mxCadObj, pParamClassBase.GetCptLayer(), False)
        For Each pMcd As Mcd In mObjCol
            Dim pInst As RenraRio.XDbInstance.XInstance = DrawDoorWindowHole(pMcd, pParamClassBase)
            ' Items whose wall cannot be resolved, whose type has no symbol, or whose placement
            ' fails are skipped.
            If pInst Is Nothing Then Continue For
            Me.RecoResult.AddIns(pInst)
        Next
    End Sub


    ''' <summary>
    ''' Returns Nothing when WallId no longer resolves, when the type is not "M", "C" or "MDoor", or
    ''' when placement fails. "M" and "MDoor" both give a door symbol and "C" gives a window.
    ''' </summary>
    Private Function DrawDoorWindowHole(pMcd As Mcd, pParamClassMcd As RenraRio.XDbInstance.InsParamDoorWindowHole) As RenraRio.XDbInstance.XInstance
        '门窗所以附着构件，'由识别的门窗返回为墙
        Dim pWall As MxDrawXLib.MxDrawEntity = PubModule.m_DbM.CptCadObj.ObjectIdToObject(pMcd.WallId)
        If pWall Is Nothing Then
            Return Nothing
        End If
        Dim pListText = New List(Of String)
        '开洞
        Dim pSymDoorWindowHole As RenraRio.XDbSymble.XSymbleDoorWindowHole = Nothing
        Select Case pMcd.McdDim.Type
            Case "M"
                pSymDoorWindowHole = PubModule.m_DbM.MxDraw.CreateXSymbleDoor(pMcd.McdDim.Text, CInt(pMcd.McdDim.Width), CInt(pMcd.McdDim.Height), pParamClassMcd.FloorNum, False)
            Case "C"
                pSymDoorWindowHole = PubModule.m_DbM.MxDraw.CreateXSymbleWindow(pMcd.McdDim.Text, CInt(pMcd.McdDim.Width), CInt(pMcd.McdDim.Height), pParamClassMcd.FloorNum, False)
            Case "MDoor"
                pSymDoorWindowHole = PubModule.m_DbM.MxDraw.CreateXSymbleDoor(pMcd.McdDim.Text, CInt(pMcd.McdDim.Width), CInt(pMcd.McdDim.Height), pParamClassMcd.FloorNum, False)
        End Select
        If pSymDoorWindowHole Is Nothing Then Return Nothing

        pSymDoorWindowHole.StructureType = pMcd.McdDim.Type
        Dim pBasePt = RaldaZa.MxBase.MxMath.GeometryMath.GetCenterPoint(pMcd.Pt1, pMcd.Pt2)
        Dim pline = RenraRio.XComponentParam.GetCurveComponentLocation(pWall)
        ' Snaps the opening centre onto the wall's location line. For example, a centre at (1000,
        ' 120) over a wall running from (0, 0) to (2000, 0) becomes (1000, 0).
        pBasePt = pline.GetClosestPointTo2(pBasePt, True)
        Dim pDoorWindowHole As RenraRio.XDbInstance.XInstanceDoorWindowHole = RenraRio.DrawXInstance.DrawDoorWindowHole(pSymDoorWindowHole, pMcd.WallId, pBasePt, pParamClassMcd)

        If pDoorWindowHole Is Nothing Then Return Nothing
        Dim pEntity As MxDrawXLib.MxDrawEntity = pDoorWindowHole.GetEntity
        pMcd.GetError()
        ' Errors gathered by GetError are written onto the entity only when there are any.
        If Not pMcd.Err.IsNothing Then RenraRio.DB.CptErrorTypeUtil.SetError(pEntity, pMcd.Err.GetErrors)
        pListText.Add(pEntity.handle)
        RenraRio.XComponentParam.AddDoorWindowHoleInWall(pWall, pEntity.handle)
        Return pDoorWindowHole
    End Function

    Public Overrides Sub CopyEntityToFloorNum(mxCadObj As AxMxDrawXLib.AxMxDrawX, param As CopyInfoParam)
        Dim pParamClassbase = New RenraRio.XDbInstance.InsParamDoorWindowHole(param.FloorId)
        PubModule.m_DbM.MxDraw.DeleteByComponentType("DoorWindowHole", param.FloorId, False)
        ' Entities are grouped by block name, and each group's first entity supplies the symbol,
        ' which is copied once per group.
        Dim pCol = GetGroupByBlockName(mxCadObj, param.Datas)
        For Each pListEntity As List(Of MxDrawXLib.MxDrawEntity) In pCol
            Dim pSym = RenraRio.XComponentParam.GetBlockName(mxCadObj, pListEntity.Item(0).ObjectID)
            '注意：pSym返回的是块句柄应该与 PubModule.m_DbM.MxDraw.HandleToXSymble 功能雷同
            '为了和HandleToXSymble 返回的类型一致需要重新执行PubModule.m_DbM.MxDraw.HandleToXSymble 放回  XSymbleBase
            Dim pNewSym = PubModule.m_DbM.MxDraw.HandleToXSymble(pSym)
            Dim pSymGradeBeam As RenraRio.XDbSymble.XSymble = PubModule.m_DbM.MxDraw.CopyByXSymble(pNewSym, param.FloorId, False, False)
            ' If the symbol copy fails, none of that group's instances are copied.
            If pSymGradeBeam Is Nothing Then Continue For
            CopyDoorWindowHole(pListEntity, param.FloorId)
        Next

    End Sub
    ''' <summary>
    ''' The target floor's wall layer is shown during the search and hidden at the end, whatever its
    ''' earlier state.
    ''' </summary>
    Private Sub CopyDoorWindowHole(listObj As List(Of MxDrawXLib.MxDrawEntity), floor As Integer)
        Dim sLayer As String = "0" & "$" & floor & "$S_CMPS"
        RaldaZa.MxBase.Layer.LayerOperate.SetLayerVisible(PubModule.m_DbM.CptCadObj, sLayer, True)
        PubModule.m_DbM.CptCadObj.UpdateDisplay()
        For Each obj As MxDrawXLib.MxDrawCustomEntity In listObj
            Dim pBasePt As MxDrawXLib.MxDrawPoint = obj.GetPoint(1)
            Dim pMinPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
            Dim pMaxPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
            obj.GetBoundingBox(pMinPt, pMaxPt)
            ' The box is grown by 5 so that walls touching the instance edge are found.
            RaldaZa.MxBase.MxMath.GeometryMath.ScaleBoudingBox(pMinPt, pMaxPt, 5)
            Dim pListEntty As List(Of MxDrawXLib.MxDrawEntity) = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityOfRect(pMinPt, pMaxPt, sLayer, Nothing, True, False)
            If pListEntty Is Nothing Then Continue For
            For Each pEntity As MxDrawXLib.MxDrawEntity In pListEntty
                Dim pPoints() As MxDrawXLib.MxDrawPoint = RenraRio.XComponentParam.GetCurveComponentLocationPoints(pEntity)
                ' The first wall whose location line passes through the instance's point 1
                ' (tolerance 1) receives the copy, and the "CopyInfo" xdata stores that wall's
                ' handle.
                If RaldaZa.MxBase.MxMath.GeometryMath.IsPointOnLine(pBasePt, pPoints(0), pPoints(1), False, 1) Then
                    Dim pDoorWindowHole As MxDrawXLib.MxDrawCustomEntity = PubModule.m_DbM.MxDraw.CopyInstanceTo(obj, floor, False)
                    RenraRio.XComponentParam.AddDoorWindowHoleInWall(pEntity, pDoorWindowHole.handle)
                    pDoorWindowHole.SetxDataString("CopyInfo", 0, pEntity.handle)
                    Exit For
                End If
            Next
        Next
        RaldaZa.MxBase.Layer.LayerOperate.SetLayerVisible(PubModule.m_DbM.CptCadObj, sLayer, False)
        PubModule.m_DbM.CptCadObj.UpdateDisplay()
    End Sub

End Class
End Namespace
