' Lets the user drag out a rectangular region on the CAD canvas and record it either as new
' coordinates for the active border node or as a new split-drawing border. CommandRunning runs an
' outer loop that makes sure a per-drawing layer exists, turns object snap on and ortho off, and
' gathers two clicked points into the shared listPt. GetCoorPt then turns those points into min
' and max corners. While exactly one point is held, DynWorldDrawing reads listPt to draw a preview
' rectangle that follows the cursor. In keep-name mode the command ends after UpdataCoor;
' otherwise GetSplitData asks for a name, GetSplitResult stores the border, and isExit tells the
' next prompt to ignore one exit state.
Imports BelneVia.Command
Imports MxDrawXLib
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.Layer

Public Class SplitDrawing
    Inherits ExcuteSingleCmdBase

    ''' <summary>
    ''' Owner window taken from inObjs(0); the naming dialog is shown with it as parent.
    ''' </summary>
    Dim form As Form

    ''' <summary>
    ''' Set by GetSplitResult after each stored region, so the next non-OK prompt status is used up
    ''' once instead of being read as the user quitting.
    ''' </summary>
    Private isExit As Boolean = False


    ''' <summary>
    ''' Shared with DynWorldDrawing; holds zero, one or two points and is emptied once each
    ''' rectangle has been read.
    ''' </summary>
    Dim listPt As New List(Of MxDrawPoint)

    Dim layerStr As String = ""
    ''' <summary>
    ''' Expects inObjs(0) to be the owner form and inObjs(1) a Boolean that selects keep-name
    ''' (update) mode.
    ''' </summary>
    Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
        Call StartDynDraw()
        form = inObjs(0)
        Dim isKeepName As Boolean = inObjs(1)
        Dim layerColor As New MxDrawMcCmColor
        ' Uses the same RGB as the preview in DynWorldDrawing, so the layer and the rubber-band
        ' rectangle match.
        layerColor.SetRGB(230, 81, 0)

        ' Includes the current drawing id, so each drawing gets its own sketch layer, which is
        ' created only when it is missing.
        layerStr = "分区草图" + CStr(projUiManage.ActivityDwgNode.GetCurrentDrawingId) + "图层"
        If LayerOperate.IsHaveLayer(projDBManage.DrawingCadObj, layerStr) = False Then
            LayerOperate.CreateLayer(projDBManage.DrawingCadObj, layerStr, layerColor, False)
        End If
        While (True)
            projDBManage.DrawingCadObj.ClearCurrentSelect()
            '启动捕捉
            If MxCadSystemVar.GetBlnSysVar(projDBManage.DrawingCadObj, MxCadSystemVar.MxblnSysVarName.Osmode) = False Then
                MxCadSystemVar.SetBlnSysVar(projDBManage.DrawingCadObj, MxCadSystemVar.MxblnSysVarName.Osmode, True)
            End If
            If MxCadSystemVar.GetBlnSysVar(projDBManage.DrawingCadObj, MxCadSystemVar.MxblnSysVarName.OrthoMode) Then
                MxCadSystemVar.SetBlnSysVar(projDBManage.DrawingCadObj, MxCadSystemVar.MxblnSysVarName.OrthoMode, False)
            End If
            Dim pPoint As New MxDrawUiPrPoint
            pPoint.InitUserDraw("指定边界的的第一点以及第二点")
            While (True)
                projUiManage.GuidanceTool.SetInfo("选择草图边界两个点")
                Dim getState As MCAD_McUiPrStatus = pPoint.go()
                If getState = MCAD_McUiPrStatus.mcUiPrOK Then
                    listPt.Add(pPoint.value)
                    If listPt.Count = 2 Then
                        Exit While
                    End If
                Else
                    ' Only the listed exit states are handled; any other state falls through and
                    ' the point prompt repeats.
                    Dim exitState As MxExitState = RaldaZa.MxBase.MxCustomMethod.GetExitCommandState(projDBManage.DrawingCadObj)
                    Select Case exitState
                        Case MxExitState.ExitEntEdit,
                             MxExitState.ExitNone,
                             MxExitState.ExitOther,
                             MxExitState.KeyReturn,
                             MxExitState.SnapEsc

                            If isExit Then
                                '本质不是退出的指令，只是绘制完成窗口后触发了esc出发了退出
                                isExit = False
                            Else
                                ' With no points picked the whole command ends; with one point the
                                ' point is dropped, which also stops the preview because it needs
                                ' exactly one point.
                                If listPt.Count = 0 Then
                                    projUiManage.GuidanceTool.SetInfo("退出模块" + GetName())
                                    Exit Sub
                                ElseIf listPt.Count = 1 Then
                                    '取消一个点选择，重新选择一个点
                                    listPt.Clear()
                                End If
                            End If

                    End Select

                End If
            End While
            Dim minPt As New MxDrawPoint
            Dim maxPt As New MxDrawPoint
            ' Example: clicks at (50,10) and (20,40) give minPt (20,10) and maxPt (50,40).
            GetCoorPt(listPt(0), listPt(1), minPt, maxPt)
            listPt.Clear()
            ' Keep-name mode updates the active border and ends after one rectangle; the other
            ' branch stays in the loop so more regions can be added.
            If isKeepName = True Then
                UpdataCoor(minPt, maxPt)
                projUiManage.GuidanceTool.SetInfo("退出模块" + GetName())
                Exit Sub
            Else
                GetCoor(minPt, maxPt)
            End If
        End While
    End Sub

    ''' <summary>
    ''' Orders x and y separately into the ByRef outputs and sets only those two components. When
    ''' values are equal the Else branch runs and both corners get the same value.
    ''' </summary>
    Private Sub GetCoorPt(ByVal pt1 As MxDrawPoint, ByVal pt2 As MxDrawPoint, ByRef minPt As MxDrawPoint, ByRef maxPt As MxDrawPoint)
        If pt1.x < pt2.x Then
            minPt.x = pt1.x
            maxPt.x = pt2.x
        Else
            minPt.x = pt2.x
            maxPt.x = pt1.x
        End If
        If pt1.y < pt2.y Then
            minPt.y = pt1.y
            maxPt.y = pt2.y
        Else
            minPt.y = pt2.y
            maxPt.y = pt1.y
        End If
    End Sub

    Public Overrides Function GetName() As String
        Return "分割图纸"
    End Function

    Private Sub UpdataCoor(ByVal minPt As MxDrawPoint, ByVal maxPt As MxDrawPoint)
        ' Reads the data record behind the active border node from its tree list and casts it to
        ' NewBorder, then writes the new corners under that record's ID.
        Dim pBorder As RenraRio.DB.NewBorder = CType(projUiManage.ActivityBorderNode.DevNode.TreeList.GetDataRecordByNode(projUiManage.ActivityBorderNode.DevNode), RenraRio.DB.NewBorder)
        pCxDrawingManageDb.newUpdateTreeListCoordinate(pBorder.ID, minPt, maxPt)

        pCxDrawingManageDb.loadTreeList(False)
    End Sub

    Protected Overrides Sub DynWorldDrawing(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
        ' Draws only while the first corner is fixed and the second is still being chosen.
        If listPt.Count = 1 Then
            If MxCadSystemVar.GetBlnSysVar(projDBManage.DrawingCadObj, MxCadSystemVar.MxblnSysVarName.TanentMode) Then
                MxCadSystemVar.SetBlnSysVar(projDBManage.DrawingCadObj, MxCadSystemVar.MxblnSysVarName.TanentMode, False)
            End If
            Dim pWorldDraw As MxDrawWorldDraw = CType(e.pWorldDraw, MxDrawWorldDraw)
            Dim pPt1 As New MxDrawPoint
            pPt1.x = e.dX
            pPt1.y = e.dY
            Dim pMinPt As New MxDrawPoint
            Dim pMaxPt As New MxDrawPoint
            ' Example: first point (0,0) and cursor (-10,5) give min (-10,0) and max (0,5), so
            ' point3 is (-10,5) and point4 is (0,0).
            GetCoorPt(listPt(0), pPt1, pMinPt, pMaxPt)
            Dim point3 As New MxDrawPoint
            Dim point4 As New MxDrawPoint
            point3.x = pMinPt.x
            point3.y = pMaxPt.y
            point4.x = pMaxPt.x
            point4.y = pMinPt.y
            ' Passes the corners as the bottom edge (min to point4) and the top edge (point3 to
            ' max).
            Dim pts As MxDrawPoints = BelneVia.Geometry.FMMath.TwoLineToPs(pMinPt, point4, point3, pMaxPt)
            Dim pMxDrawLine As MxDrawPolyline = MxMath.PolylineUtil.NewPolyline(pts, True)
            Dim layerColor As New MxDrawMcCmColor
            layerColor.SetRGB(230, 81, 0)
            pMxDrawLine.ConstantWidth = 300
            pWorldDraw.Color = layerColor.EntityColor
            pWorldDraw.Layer = layerStr
            pWorldDraw.DrawEntity(pMxDrawLine)
        End If
    End Sub

    ''' <summary>
    ''' Nothing is stored when the naming dialog is cancelled.
    ''' </summary>
    Private Sub GetCoor(ByVal minPt As MxDrawPoint, ByVal maxPt As MxDrawPoint)
        Dim keyCoorinate As New KeyValuePair(Of MxDrawPoint, MxDrawPoint)(minPt, maxPt)

        '选择是否用一个点创建新的图纸文件层结构
        Dim pSplitData As SplitData = GetSplitData()
        If pSplitData Is Nothing Then Exit Sub
        GetSplitResult(keyCoorinate, pSplitData)
    End Sub

    ''' <summary>
    ''' Shows a fresh dialog on each pass and disposes it, repeating until OK. Cancel returns
    ''' Nothing. Retry lets the user pick a text entity, and its trimmed text pre-fills the name in
    ''' the next dialog.
    ''' </summary>
    Private Function GetSplitData() As SplitData
        Dim pSplitData As New SplitData


        Dim pResult As DialogResult = DialogResult.None
        Do
            Dim frmSetName As New frmSetSplitDrawingName
            frmSetName.SplitDrawingName = pSplitData.splitName
            pResult = frmSetName.ShowDialog(form)
            If pResult = DialogResult.Cancel Then
                frmSetName.Dispose()
                Return Nothing
            ElseIf pResult = DialogResult.Retry Then
                Dim pPrText As New MxDrawUiPrEntity
                pPrText.isAllowNone = False
                pPrText.message = "请选择一个文字标注，作为分图名称"
                ' Entities that are not text are ignored and the pick repeats; a non-OK pick keeps
                ' the old name and returns to the dialog.
                While (True)
                    If pPrText.go = MCAD_McUiPrStatus.mcUiPrOK Then
                        If TypeOf (pPrText.Entity) Is MxDrawText Then
                            pSplitData.splitName = CType(pPrText.Entity, MxDrawText).TextString().Trim()
                            Exit While
                        End If
                    Else
                        Exit While
                    End If
                End While
            ElseIf pResult = DialogResult.OK Then
                pSplitData.splitName = frmSetName.SplitDrawingName
                pSplitData.strFloor = frmSetName.strFloor
                pSplitData.strGJ = frmSetName.strGJ
            End If
            frmSetName.Dispose()
        Loop Until (pResult = DialogResult.OK)
        Return pSplitData
    End Function

    ''' <summary>
    ''' Level 0 nodes also pass the drawing's file name without extension, while level 1 nodes omit
    ''' it. Any other level stores nothing and shows a message. The tree reloads in every case.
    ''' </summary>
    Private Sub GetSplitResult(ByVal keyCoordinate As KeyValuePair(Of MxDrawPoint, MxDrawPoint), ByVal pSplitData As SplitData)
        Dim isPass As Boolean = False
        Dim newBorderNodeID As Integer = 0
        If projUiManage.ActivityDwgNode.NetNode.Level = 0 Then
            Dim drawingName As String = IO.Path.GetFileNameWithoutExtension(projDBManage.DrawingCadObj.GetFileName())
            ' The node's Name is converted to an Integer and used as the parent id, so a
            ' non-numeric name makes the conversion throw.
            newBorderNodeID = pCxDrawingManageDb.newAddDrawingBorderNode(CType(projUiManage.ActivityDwgNode.NetNode.Name, Integer), pSplitData.splitName, keyCoordinate, pSplitData.strFloor, pSplitData.strGJ, projUiManage.ActivityDwgNode.NetNode.Level, drawingName)
            isPass = True

        ElseIf projUiManage.ActivityDwgNode.NetNode.Level = 1 Then
            newBorderNodeID = pCxDrawingManageDb.newAddDrawingBorderNode(CType(projUiManage.ActivityDwgNode.NetNode.Name, Integer), pSplitData.splitName, keyCoordinate, pSplitData.strFloor, pSplitData.strGJ, projUiManage.ActivityDwgNode.NetNode.Level)
            isPass = True
        Else
            '只有项目才允许新建图纸边界，其他树节点不允许创建
        End If
        pCxDrawingManageDb.loadTreeList(True)
        ' Set whether or not a border was created, so the exit state that follows the dialog
        ' closing does not end the command.
        isExit = True

        If isPass Then
        Else
            MsgBox("该图纸不允许创建分区图纸！", MsgBoxStyle.OkOnly, "提示")
        End If
    End Sub

    ''' <summary>
    ''' All fields default to empty strings; the Retry path fills only splitName, and floor and GJ
    ''' come only from an OK result.
    ''' </summary>
    Public Class SplitData
        Public splitName As String = ""
        Public strFloor As String = ""
        Public strGJ As String = ""
    End Class
End Class
