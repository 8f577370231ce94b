' Draws boards into the CAD control and copies them between floors. Draw makes a symbol and an
' instance on the drawing's floor for each stored Board, then mirrors the drawing's data.
' CopyEntityToFloorNum clears the target floor's layer-class components, then rebuilds them from
' the grouped entities.
Imports AxMxDrawXLib
Imports BelneVia
Imports RenraRio
Imports MxDrawXLib
Namespace CxFmLib
Public Class BoardHandle
    Inherits CxDrawHandle

    Public Overrides Sub Draw(ByVal mxCadObj As AxMxDrawX, ByVal pDrawData As DrawComponentInfo)

        Dim ParamBoard As New RenraRio.XDbInstance.InsParamBoard(pDrawData.FloorNum)  '具体构件参数
        '添加图纸信息
        DrawAimCadData(mxCadObj, pDrawData)

        Dim pBoard As Board = Nothing
        For Each pBoard In Me.mObjCol
            Dim pSymbleBoard As XDbSymble.XSymbleBoard
            Dim pInstanceBoard As XDbInstance.XInstanceBoard
            ' The symbol takes the board's dimension name and thickness; the instance places it at
            ' the board's geometry entity.
            pSymbleBoard = PubModule.m_DbM.MxDraw.CreateXSymbleBoard(pBoard.BoardDim.Name, ParamBoard.FloorNum, pBoard.BoardDim.Thick, False)
            pInstanceBoard = RenraRio.DrawXInstance.DrawBoard(pSymbleBoard, pBoard.Geometry.mEntity, ParamBoard)
            ' When no instance is produced, skipping avoids setting type and offset on Nothing.
            If pInstanceBoard Is Nothing Then GoTo NEXT_BOARD

            pSymbleBoard.StructureType = RenraRio.XComponentParam.STRUCT_TYPE_LAYER
            pInstanceBoard.Offset = pBoard.Sedimentation  '沉积号
NEXT_BOARD:
        Next

        MirrorData(pDrawData.DrawingId, Nothing) '镜像


    End Sub

    Public Overrides Sub CopyEntityToFloorNum(ByVal mxCadObj As AxMxDrawX, ByVal param As CopyInfoParam)

        Dim ParamBoard As New RenraRio.XDbInstance.InsParamBoard(param.FloorId)  '具体构件参数
        m_DbM.MxDraw.DeleteByComponentType(XComponentParam.CPT_CLASS_LAYER, param.FloorId, True)
        For Each items As List(Of MxDrawEntity) In Me.GetGroupByBlockName(mxCadObj, param.Datas)
            Dim pBlock As String
            Dim pSymble As XDbSymble.XSymble
            ' A group shares one block, so its first entity names the symbol that is copied once
            ' per group.
            pBlock = RenraRio.XComponentParam.GetBlockName(mxCadObj, items(0).ObjectID)
            pSymble = m_DbM.MxDraw.CopyByXSymble(m_DbM.MxDraw.HandleToXSymble(pBlock), param.FloorId, False, False)
            For Each entity As MxDrawEntity In items
                Dim txtEnt As MxDrawEntity = entity.Copy
                txtEnt.Layer = ParamBoard.GetCptLayer
                ' Storing the new symbol's handle under CPT_ID ties each copy to the target
                ' floor's symbol.
                txtEnt.SetxDataString(XComponentParam.CPT_ID, 0, pSymble.GetHandle)
            Next
        Next

    End Sub

End Class
End Namespace
