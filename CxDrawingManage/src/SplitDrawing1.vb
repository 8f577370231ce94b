' Runs an interactive command that lets the user mark a rectangular region on the current drawing
' and name it, then passes the result to the setup form received as the first command argument.
' CommandRunning saves three CAD system variables and collects two corner picks into listPt. While
' exactly one corner is held, DynWorldDrawing draws a live preview rectangle. The corners are then
' normalised by GetCoorPt, drawn as a dashed boundary polyline, and paired with a name picked from
' a text entity in GetSplitData. The saved system variables are put back on both the cancel path
' and the normal path.
Imports BelneVia.Command
Imports System.Windows.Forms
Imports BelneVia
Imports RenraRio.DB
Imports CxFmBase
Imports System.Drawing
Imports MxDrawXLib
Imports BelneVia.Geometry
Imports CxFmSchemeManageDM
Imports CxFmProjDM

''' <summary> 拆分图纸 </summary>
Public Class SplitDrawing1
    Inherits ExcuteSingleSubCmdBase

    ''' <summary>
    ''' Only read and reset in the shown code; when it is True, one cancel during point picking is
    ''' ignored instead of acting.
    ''' </summary>
    Private isExit As Boolean = False
    ''' <summary>
    ''' Holds the picked corners. DynWorldDrawing draws its preview only while this holds exactly
    ''' one point, so its count also controls the preview.
    ''' </summary>
    Private listPt As New List(Of MxDrawPoint)
    Private form As frmSetSplitDrawingName
    ''' <summary>
    ''' Layer name built per drawing id, shared with DynWorldDrawing so the preview is drawn on the
    ''' same layer.
    ''' </summary>
    Private layerStr As String = ""
    Public Sub New(parentExcute As BelneVia.Command.IExcuteCommand)
        MyBase.New(parentExcute)
    End Sub

    Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
        MyBase.StartDynDraw
        ' inObjs(0) must be the frmSetSplitDrawingName that receives the boundary, name and
        ' coordinates; inObjs(1) is read but not used below.
        form = inObjs(0)
        Dim blnSelectView As Boolean = inObjs(1)

        Dim color As New MxDrawMcCmColor
        color.SetRGB(230, 81, 0)
        layerStr = "拆分视口" & projUiManage.ActivityDwgNode.GetCurrentDrawingId & "的矩形框"
        
        ' Creates the per-drawing layer only when it is missing, so running the command again
        ' reuses it.
        If Not RaldaZa.MxBase.Layer.LayerOperate.IsHaveLayer(projDBManage.DrawingCadObj, layerStr) Then RaldaZa.MxBase.Layer.LayerOperate.CreateLayer(projDBManage.DrawingCadObj, layerStr, color, False)
        ' The osnap, tooltip and edit-mode values are captured before any change so RestoreSysVars
        ' can put them back; DynWorldDrawing switches osnap off during the preview.
        Dim oldOsnapOn As Boolean = RaldaZa.MxBase.MxCadSystemVar.GetBlnSysVar(projDBManage.DrawingCadObj, RaldaZa.MxBase.MxCadSystemVar.MxblnSysVarName.mxOsnapOn)
        Dim oldTooltips As Boolean = RaldaZa.MxBase.MxCadSystemVar.GetBlnSysVar(projDBManage.DrawingCadObj, RaldaZa.MxBase.MxCadSystemVar.MxblnSysVarName.mxEnableTooltips)
        Dim oldEditMode As Boolean = RaldaZa.MxBase.MxCadSystemVar.GetBlnSysVar(projDBManage.DrawingCadObj, RaldaZa.MxBase.MxCadSystemVar.MxblnSysVarName.mxEditMode)
NewChosePos:
        projDBManage.DrawingCadObj.ClearCurrentSelect()
        ' Edit mode is forced on and tooltips off for the duration of picking.
        If Not RaldaZa.MxBase.MxCadSystemVar.GetBlnSysVar(projDBManage.DrawingCadObj, RaldaZa.MxBase.MxCadSystemVar.MxblnSysVarName.mxEditMode) Then RaldaZa.MxBase.MxCadSystemVar.SetBlnSysVar(projDBManage.DrawingCadObj, RaldaZa.MxBase.MxCadSystemVar.MxblnSysVarName.mxEditMode, True)
        If RaldaZa.MxBase.MxCadSystemVar.GetBlnSysVar(projDBManage.DrawingCadObj, RaldaZa.MxBase.MxCadSystemVar.MxblnSysVarName.mxEnableTooltips) Then RaldaZa.MxBase.MxCadSystemVar.SetBlnSysVar(projDBManage.DrawingCadObj, RaldaZa.MxBase.MxCadSystemVar.MxblnSysVarName.mxEnableTooltips, False)
        Dim UiPrPoint As New MxDrawUiPrPoint
        UiPrPoint.InitUserDraw("选择拆分区域起点")

        Do
            projUiManage.GuidanceTool.SetInfo("请选择第一点,按右键或者Esc键退出命令")
            Dim ret = UiPrPoint.go()
            ' Each normal pick adds a corner, and the loop ends as soon as two are held.
            If ret = MCAD_McUiPrStatus.mxcPrNormal Then
                listPt.Add(UiPrPoint.value)
                If listPt.Count = 2 Then
                    Exit Do
                End If
            Else
                ' Any listed cancel-style exit either ends the command when no corner has been
                ' picked, or drops a single picked corner so the rectangle starts over; any other
                ' state simply prompts again.
                Select Case RaldaZa.MxBase.MxCustomMethod.GetExitCommandState(projDBManage.DrawingCadObj)
                    Case RaldaZa.MxBase.MxExitState.none, RaldaZa.MxBase.MxExitState.Enter, RaldaZa.MxBase.MxExitState.Rightkey, RaldaZa.MxBase.MxExitState.Esc, RaldaZa.MxBase.MxExitState.Space
                        If isExit Then
                            isExit = False
                        Else
                            If listPt.Count = 0 Then
                                Call projUiManage.GuidanceTool.SetInfo("退出拆分视口")
                                form.Close
                                RestoreSysVars(oldOsnapOn, oldTooltips, oldEditMode)
                                Exit Sub
                            ElseIf listPt.Count = 1 Then
                                listPt.Clear
                            Else
                              
                            End If
                        End If
                    Case Else
                        Continue Do
                End Select
            End If
        Loop

        Dim minPt As New MxDrawPoint
        Dim maxPt As New MxDrawPoint
        '根据两点转化成最大最小点
        GetCoorPt(listPt(0), listPt(1), minPt, maxPt)
        ' Emptying the list stops the dynamic preview, because DynWorldDrawing draws only at count
        ' 1.
        listPt.Clear()
        form.judgePolyLine = drawingTempLineCoor(minPt, maxPt)
        form.Visible = True
        ' The button stays disabled while GetCoor blocks on the name pick, and is enabled again
        ' once a name is chosen or the pick is cancelled.
        form.btnExtractName.Enabled = False
        GetCoor(minPt, maxPt)
        form.btnExtractName.Enabled = True
        RestoreSysVars(oldOsnapOn, oldTooltips, oldEditMode)
    End Sub

    Private Sub RestoreSysVars(osnapOn As Boolean, tooltips As Boolean, editMode As Boolean)
        RaldaZa.MxBase.MxCadSystemVar.SetBlnSysVar(projDBManage.DrawingCadObj, RaldaZa.MxBase.MxCadSystemVar.MxblnSysVarName.mxOsnapOn, osnapOn)
        RaldaZa.MxBase.MxCadSystemVar.SetBlnSysVar(projDBManage.DrawingCadObj, RaldaZa.MxBase.MxCadSystemVar.MxblnSysVarName.mxEnableTooltips, tooltips)
        RaldaZa.MxBase.MxCadSystemVar.SetBlnSysVar(projDBManage.DrawingCadObj, RaldaZa.MxBase.MxCadSystemVar.MxblnSysVarName.mxEditMode, editMode)
    End Sub

   
    ''' <summary>
    ''' Adds the chosen rectangle to the drawing as a dashed polyline, width 300, on the
    ''' drawing-boundary layer. It returns Nothing without drawing if there is no CAD object or
    ''' current drawing.
    ''' </summary>
    Public Function drawingTempLineCoor(minPt As MxDrawPoint, maxPt As MxDrawPoint) As MxDrawPolyline
        If projDBManage.DrawingCadObj Is Nothing Then Exit Function
        Dim drawing = projUiManage.ActivityDwgNode.GetCurrentDrawing
        If drawing Is Nothing Then Exit Function
        ' The CAD object's current line type is set to dashed before drawing, and the new entity's
        ' own line type is set again afterwards.
        projDBManage.DrawingCadObj.LineType = MxCadResourcesDefineName.LineTypeName.mxDashed
        Dim minMaxPt As New KeyValuePair(Of MxDrawPoint, MxDrawPoint)(minPt, maxPt)
        Dim secondPt As New MxDrawPoint
        Dim fourthPt As New MxDrawPoint
        ' Builds the two remaining corners from the min/max pair: secondPt is (max.x, min.y) and
        ' fourthPt is (min.x, max.y).
        fourthPt.x = minMaxPt.Key.x
        fourthPt.y = minMaxPt.Value.y
        secondPt.x = minMaxPt.Value.x
        secondPt.y = minMaxPt.Key.y
        Dim pts As MxDrawPoints = FMMath.TwoLineToPs(minMaxPt.Key, secondPt, fourthPt, minMaxPt.Value)
        '绘制多段线
        Dim id = projDBManage.DrawingCadObj.DrawEntity(RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(pts, True))
        Dim pe As MxDrawPolyline = projDBManage.DrawingCadObj.ObjectIdToObject(id)
        pe.LineType = MxCadResourcesDefineName.LineTypeName.mxDashed
        pe.ConstantWidth = 300
        pe.Layer = CxDrawingManageDb.GetDrawingBoundLayer()
        projDBManage.DrawingCadObj.UpdateDisplay()

        Return pe

    End Function


    ''' <summary>
    ''' On each cursor move after the first corner, draws a temporary rectangle from that corner to
    ''' the cursor, using the same orange and width 300 as the final boundary.
    ''' </summary>
    Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
        If listPt.Count = 1 Then
            ' Osnap is turned off only while previewing; RestoreSysVars later sets it back to the
            ' saved value.
            If RaldaZa.MxBase.MxCadSystemVar.GetBlnSysVar(projDBManage.DrawingCadObj, RaldaZa.MxBase.MxCadSystemVar.MxblnSysVarName.mxOsnapOn) Then RaldaZa.MxBase.MxCadSystemVar.SetBlnSysVar(projDBManage.DrawingCadObj, RaldaZa.MxBase.MxCadSystemVar.MxblnSysVarName.mxOsnapOn, False)
            Dim WorldDraw As MxDrawWorldDraw = e.pWorldDraw
            Dim EndPt As New MxDrawPoint

            EndPt.x = e.dX
            EndPt.y = e.dY

            Dim minPt As New MxDrawPoint
            Dim maxPt As New MxDrawPoint
            ' The cursor may lie on any side of the first corner, so the corners are ordered the
            ' same way as for the final rectangle.
            GetCoorPt(listPt(0), EndPt, minPt, maxPt)
            Dim secondPt As New MxDrawPoint
            Dim fourthPt As New MxDrawPoint
            fourthPt.x = minPt.x
            fourthPt.y = maxPt.y
            secondPt.x = maxPt.x
            secondPt.y = minPt.y
            Dim pts As MxDrawPoints = FMMath.TwoLineToPs(minPt, secondPt, fourthPt, maxPt)
            Dim linep As MxDrawPolyline = RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(pts, True)
            Dim color As New MxDrawMcCmColor
            color.SetRGB(230, 81, 0)
            linep.ConstantWidth = 300
            WorldDraw.Color = color.EntityColor
            WorldDraw.Layer = layerStr
            WorldDraw.DrawEntity(linep)
        End If
    End Sub

    ''' <summary>
    ''' Fills the caller's minPt and maxPt fields in place from the per-axis minimum and maximum.
    ''' Equal coordinates fall to the Else branch, which gives the same value on both sides.
    ''' </summary>
    Private Sub GetCoorPt(pt1 As MxDrawPoint, pt2 As MxDrawPoint, ByRef minPt As MxDrawPoint, ByRef maxPt As MxDrawPoint)
     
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

    Private Sub UpdataCoor(minPt As MxDrawPoint, maxPt As MxDrawPoint)
        Dim currentBorder As NewBorder = projUiManage.ActivityBorderNode.DevNode.TreeList.GetDataRecordByNode(projUiManage.ActivityBorderNode.DevNode)
        pCxDrawingManageDb.newUpdateTreeListCoordinate(currentBorder.ID, minPt, maxPt)
        pCxDrawingManageDb.loadTreeList(False)
    End Sub

    ''' <summary>
    ''' Asks for the name, then hands the form the name and the (min, max) coordinate pair.
    ''' </summary>
    Private Sub GetCoor(minPt As MxDrawPoint, maxPt As MxDrawPoint)
        Dim minMaxPt As New KeyValuePair(Of MxDrawPoint, MxDrawPoint)(minPt, maxPt)
        Dim splitData As SplitDrawing.SplitData = GetSplitData()
        form.SplitDrawingName = splitData.splitName
        form.keyCoordinate=minMaxPt
    End Sub

    ''' <summary>
    ''' Shows a tip window and repeats the entity pick until a plain text entity is chosen, taking
    ''' its trimmed text as the name. A pick of any other entity type asks again, while a cancelled
    ''' pick returns a SplitData with no name set.
    ''' </summary>
    Private Function GetSplitData() As SplitDrawing.SplitData
        Dim result As New SplitDrawing.SplitData
        projUiManage.GuidanceTool.SetInfo("请选择拆分后的名称")
        Dim frm As New TipFrm("请输入拆分后的名称", 200, projUiManage.MainForm)
        frm.Show(projUiManage.MainForm)
        Dim uipr As New MxDrawUiPrEntity()
        uipr.isAllowNone = False
        uipr.message = "选择名称文字"
        
        Do
            If uipr.go = MCAD_McUiPrStatus.mxcPrNormal Then
                If TypeOf uipr.Entity Is MxDrawText Then
                    Dim mtextEnt As MxDrawText = uipr.Entity
                    result.splitName = mtextEnt.TextString.Trim()
                    ' ToClose is set on both exit paths so the tip window is never left open.
                    frm.ToClose = True
                    Exit Do
                End If
            Else
                frm.ToClose = True
                Exit Do
            End If
        Loop
        projUiManage.GuidanceTool.SetInfo("完成拆分视口")
        Return result
    End Function
End Class
