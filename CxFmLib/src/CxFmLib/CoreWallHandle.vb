' Creates core wall symbols and instances in an MxDraw CAD control and copies existing core walls
' to another floor. DrawCoreWall handles a single wall: it closes that entity and raises the
' add-instance-end event. Draw works in bulk over the handle's collected walls, records each
' instance, and then runs one closing pass for the whole floor. CopyEntityToFloorNum clears the
' target floor's core walls and then copies each block-name group with a fresh symbol.
Imports BelneVia
Imports RenraRio
Imports RenraRio.Common
Imports RenraRio.XDbInstance
Imports MxDrawXLib

Namespace CxFmLib
Public Class CoreWallHandle
    Inherits CxDrawHandle

    Public Sub New()
        ComponentType = ComponentConst.CoreWall
    End Sub

    Public Shared Sub DrawCoreWall(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX,
                               ByVal pCxWall As CxWall,
                               ByVal pInsParam As XDbInstance.InsParamCoreWall)
        Dim objHandle As New CoreWallHandle
        Dim wallSymble = m_DbM.MxDraw.CreateXSymbleCoreWall(
        pCxWall.WallDim.GetDefultName, pInsParam.FloorNum, pCxWall.Width, False)

        Dim pIns As XInstanceCoreWall = DrawXInstance.DrawCoreWall(wallSymble, pCxWall.GetCenterPolyline, pInsParam)
        If pIns Is Nothing Then
            Exit Sub
        End If
        ' The structure type is assigned only when an instance was actually drawn.
        wallSymble.StructureType = pCxWall.WallDim.StructureType

        Dim entWall = pIns.GetEntity

        Dim setClose As New SetClose()
        setClose.SetCloseCoreWall(entWall)
        m_DbM.RaiseAddInstanceEnd(mxCadObj, New RenraRio.CxEvent.AddInstanceEndEventArgs(entWall))
    End Sub

    Public Overrides Sub Draw(mxCadObj As AxMxDrawXLib.AxMxDrawX, pDrawData As DrawComponentInfo)
        DrawAimCadData(mxCadObj, pDrawData)
        ' A single parameter object built from the drawing's floor number serves every wall in the
        ' loop and the closing pass below.
        Dim wallParam As New XDbInstance.InsParamCoreWall(pDrawData.FloorNum)
        For Each pWall As CxWall In mObjCol
            Dim centerPolyline As MxDrawPolyline = pWall.GetCenterPolyline()
            ' A wall is skipped when GetLength2 of its center polyline is below 50, so it gets
            ' neither a symbol nor an instance.
            If centerPolyline.GetLength2() < 50 Then
                Continue For
            End If

            Dim wallSymble = m_DbM.MxDraw.CreateXSymbleCoreWall(GetWallName(pWall), pDrawData.FloorNum, pWall.Width, False)

            Dim pIns As XInstanceCoreWall = DrawXInstance.DrawCoreWall(wallSymble, centerPolyline, wallParam)
            If pIns Is Nothing Then
                Continue For
            End If
            Me.RecoResult.AddIns(pIns)
        Next

        Dim setClose As New SetClose()
        ' Closing runs once for the floor after all walls exist, not per wall as in DrawCoreWall.
        setClose.SubSetClose(New List(Of Integer) From {wallParam.FloorNum}, pDrawData.ComponentType)

        MirrorData(pDrawData.DrawingId, Nothing)
    End Sub

    ''' <summary>
    ''' 获取核心筒名称
    ''' </summary>
    ''' <param name="pCxWall"></param>
    ''' <returns></returns>
    Private Function GetWallName(pCxWall As CxWall) As String
        Dim wallName = pCxWall.WallDim.GetDefultName
        ' When the default name equals the dimension type, a non-blank project CoreWallDefName
        ' parameter replaces it; otherwise the default name is kept.
        If wallName = pCxWall.WallDim.Type Then
            Dim customName = m_DbM.ProjectDefaultDb.Parameter(RenraRio.DB.BuildParameter.CoreWallDefName).AsString
            If Not String.IsNullOrWhiteSpace(customName) Then
                wallName = customName
            End If
        End If
        Return wallName
    End Function

    Public Overrides Sub CopyEntityToFloorNum(mxCadObj As AxMxDrawXLib.AxMxDrawX, param As CopyInfoParam)
        Dim insCopyParam As New XDbInstance.InsParamCoreWall(param.FloorId)

        ' Existing core walls on the target floor are removed first, so the copy replaces them
        ' instead of adding duplicates.
        m_DbM.MxDraw.DeleteByComponentType(ComponentConst.CoreWall, param.FloorId, True)

        Dim objCol = GetGroupByBlockName(mxCadObj, param.Datas)
        For Each ents As List(Of MxDrawEntity) In objCol
            ' Each group shares one block name, so the first entity identifies the symbol to copy.
            Dim blockName = XComponentParam.GetBlockName(mxCadObj, ents(0).ObjectID)
            Dim pCopySymble = m_DbM.MxDraw.CopyByXSymble(m_DbM.MxDraw.HandleToXSymble(blockName), param.FloorId, False, False)
            ' A group whose symbol copy fails is skipped entirely.
            If pCopySymble Is Nothing Then Continue For

            For Each subEnt In ents
                Dim copyEnt As MxDrawEntity = subEnt.Copy

                copyEnt.Layer = insCopyParam.GetCptLayer
                ' Each copied entity is rebound to the new symbol's handle, tying it to the target
                ' floor's symbol.
                XComponentParam.SetBlockName(copyEnt, pCopySymble.GetHandle)
                copyEnt.AssertWriteEnabled()
            Next
        Next
    End Sub
End Class
End Namespace
