' Runs an interactive drawing command that gathers slab boards (StrCommon_20) or raft-foundation
' blocks, draws a magenta outline over each one, lets the user pick one board edge as the base
' line, and then shows a GradientArrow dialog. Shared fields carry the chosen boards, the
' base-line handle, the tilt axis and PositiveAngle between this command and the dialog, and
' OnClosed resets them. Executing hands the command to the command manager, which then calls
' CommandRunning. CommandRunning calls init and then loops over prompts: clicks inside a board add
' it through GetXSymbleParameter. A keyword, or boards that were already selected, switches to
' edge picking, where DynWorldDrawing previews the nearest edge through GetTopEntity and
' GetBaseXline. Cancelling erases the outlines and the base line.
Imports System.Windows.Forms
Imports RaldaZa
Imports RaldaZa.MxBase
Imports BelneVia
Imports DevExpress.XtraBars
Imports BelneVia.Box
Imports RenraRio.XDbBase.XPropSet
Imports RenraRio.XDbInstance
Imports DevExpress.XtraEditors
Imports RenraRio.XDbTemp

Namespace CxFmLib
Public Class GradientArrowParent
    Inherits BelneVia.Command.ExcuteMixedBase

    ''' <summary>
    ''' Read once from the active floor when the command object is created, so a floor change made
    ''' later does not reach these values.
    ''' </summary>
    Private FirstFloorNum As Integer = PubModule.m_UiM.ActivityFloor
    Private TopElevation As Double = PubModule.m_UiM.ActivityFloorNode.FloorLevel.TopLevel
    Private ButtonElevation As Double = PubModule.m_UiM.ActivityFloorNode.FloorLevel.Level
    ''' <summary>
    ''' Shared, so it outlives one run of the command; OnClosed clears it. Each entry pairs a board
    ''' entity handle with the handle of the outline polyline drawn for it.
    ''' </summary>
    Public Shared listXSymbleParameter As New List(Of GradientArrow.XSymbleParameter)
    ''' <summary>
    ''' Handle of the base line drawn in the drawing. An empty string means no edge has been picked
    ''' yet, and that gates both the edge prompt and the live preview.
    ''' </summary>
    Public Shared baseLineHandle As String
    Public Shared result As MxDrawXLib.MCAD_McUiPrStatus
    Public Shared TiltAxis As New MxDrawXLib.MxDrawLine
    Private BoardType As String
    ''' <summary>
    ''' Set by GetBaseXline to the angle from the board's inner point to its perpendicular foot on
    ''' the chosen base line.
    ''' </summary>
    Public Shared PositiveAngle As Double = 0
    Private pGradientArrow As New GradientArrow
    ''' <summary>
    ''' True when the user has not preselected any boards. False makes the next loop pass skip the
    ''' click prompt and act as if a keyword had been entered.
    ''' </summary>
    Private newlistIsNull As Boolean = True
    Protected Overrides Sub CommandRunning(id As Int16, ParamArray inObjs() As Object)
        Param.StartPressCategoryTypeExitExcute()
        Param.StartPressFloorExitExcute()

        PubModule.m_UiM.BarItemManage.SetButtonStyle(Const_Strings.StrGradientArrowParent, BarButtonStyle.Check)
        Dim pData As MxDrawXLib.MxDrawUiPrPoint = New MxDrawXLib.MxDrawUiPrPointClass
        Dim newList As New List(Of GradientArrow.XSymbleParameter)
        Dim pSelset As New MxDrawXLib.MxDrawSelectionSet
        ' Fills the set with the entities already selected in the drawing before the command
        ' started.
        pSelset.CurrentSelect(Nothing)
        Dim enlist As New List(Of MxDrawXLib.MxDrawEntity)
        For i = 0 To pSelset.Count - 1
            If TypeOf pSelset.Item(i) Is MxDrawXLib.MxDrawEntity Then
                Dim ent As MxDrawXLib.MxDrawEntity = pSelset.Item(i)
                Dim componentType As String = RenraRio.XComponentParam.GetComponentType(PubModule.m_DbM.CptCadObj, ent.ObjectID)
                ' Only slab boards and raft-foundation blocks are taken from the preselection;
                ' other entities are ignored.
                If componentType = Const_Strings.StrRaftFoundationBlock OrElse componentType = Const_Strings.StrCommon_20 Then
                    Dim info As RenraRio.XDbInstance.XInstance = RenraRio.XElementCreate.CreateAttrBase(PubModule.m_DbM.CptCadObj, pSelset.Item(i))
                    If info Is Nothing Then
                        Continue For
                    End If
                    For Each item As GradientArrow.XSymbleParameter In listXSymbleParameter
                        If item Is Nothing Then
                            Continue For
                        End If
                        If ent.handle = item.pEntityHandle Then
                            Continue For
                        End If
                    Next
                    ' Building the parameter also draws the board's outline, so each board
                    ' accepted here is highlighted at once.
                    Dim NewItem As GradientArrow.XSymbleParameter = GetXSymbleParameter(ent)
                    If NewItem IsNot Nothing Then
                        newList.Add(NewItem)
                        newlistIsNull = False
                    End If
                End If
            End If
        Next
        ' The dialog is prepared and hidden before the loop, because the loop branches on its
        ' Visible state.
        init(pGradientArrow)
        ' Runs until the user cancels; both cancel branches clean up, dispose the command and
        ' return.
        While True
            If pGradientArrow.Visible = True Then
                PubModule.m_UiM.GuidanceTool.SetInfo(Const_Strings.StrGradientArrowParent_1)
            Else
                PubModule.m_UiM.GuidanceTool.SetInfo(Const_Strings.StrGradientArrowParent_2)
            End If
            Dim pFirspiont As MxDrawXLib.MCAD_McUiPrStatus
            ' With a preselection, the prompt is skipped and the collected list replaces the
            ' shared list, which sends control into the keyword branch below.
            If newlistIsNull Then
                pFirspiont = pData.go()
            Else
                pFirspiont = MxDrawXLib.MCAD_McUiPrStatus.kKeyWord
                GradientArrowParent.listXSymbleParameter = newList
            End If
            ' Cancel at the first prompt removes every outline and the base line and restores the
            ' toolbar button before disposing.
            If pFirspiont = MxDrawXLib.MCAD_McUiPrStatus.kCancel Then
                ErasePl(GradientArrowParent.listXSymbleParameter)
                EraseXline(baseLineHandle)
                PubModule.m_UiM.BarItemManage.SetButtonStyle(Const_Strings.StrGradientArrowParent, BarButtonStyle.Default)
                pGradientArrow.Visible = False
                Me.Dispose()
                Return
            ElseIf pFirspiont = MxDrawXLib.MCAD_McUiPrStatus.kKeyWord Then
                ' While the dialog is open, a keyword is ignored unless a fresh preselection has
                ' arrived.
                If pGradientArrow.Visible = True Then
                    If newlistIsNull = True Then
                        Continue While
                    End If
                End If
                ' Reset so that the next pass prompts for a click again instead of reusing the
                ' preselection.
                newlistIsNull = True
                If GradientArrowParent.listXSymbleParameter IsNot Nothing AndAlso GradientArrowParent.listXSymbleParameter.Count > 0 Then

                    PubModule.m_UiM.GuidanceTool.SetInfo(Const_Strings.StrGradientArrowParent_3)
                    StartDynDraw()
                    Dim dataline As MxDrawXLib.MxDrawUiPrPoint = New MxDrawXLib.MxDrawUiPrPointClass
                    dataline.DynamicInputType = MxDrawXLib.MCAD_DynamicInputType.kSecondPt
                    dataline.InitUserDraw(Const_Strings.StrBoardPlListActingPointName)
                    Try
                        ' Repeats the edge prompt until an edge is found near the click. A click
                        ' that finds no board or no edge within range simply prompts again.
                        While (GradientArrowParent.listXSymbleParameter.Count <> 0)
                            If GradientArrowParent.baseLineHandle = "" Then
                                PubModule.m_UiM.GuidanceTool.SetInfo(Const_Strings.StrGradientArrowParent_5)
                            End If
                            pFirspiont = dataline.go()
                            If (pFirspiont = MxDrawXLib.MCAD_McUiPrStatus.kCancel) Then
                                EraseXline(baseLineHandle)
                                ErasePl(GradientArrowParent.listXSymbleParameter)
                                PubModule.m_UiM.BarItemManage.SetButtonStyle(Const_Strings.StrGradientArrowParent, BarButtonStyle.Default)
                                pGradientArrow.Visible = False
                                Me.Dispose()
                                Return
                            ElseIf (pFirspiont = MxDrawXLib.MCAD_McUiPrStatus.kNormal) Then
                                If GradientArrowParent.baseLineHandle = "" Then
                                    ' Only custom entities among the collected boards are
                                    ' considered, in a 200-unit window around the click.
                                    Dim topEntity As MxDrawXLib.MxDrawEntity = GetTopEntity(dataline.value, True, 200)
                                    If topEntity Is Nothing Then
                                        Continue While
                                    End If
                                    Dim BaseXline As MxDrawXLib.MxDrawLine = GetBaseXline(dataline.value, topEntity, False)
                                    If BaseXline Is Nothing Then
                                        Continue While
                                    End If
                                    ' Storing the handle ends the edge-picking mode;
                                    ' DynWorldDrawing stops previewing once it is non-empty.
                                    baseLineHandle = BaseXline.handle
                                    TiltAxis = BaseXline
                                    Exit While
                                End If
                            End If
                        End While
                    Catch ex As Exception
                        ' Any failure while picking an edge is shown to the user, and the outer
                        ' loop then continues.
                        MsgBox(ex.Message, vbOKOnly, 1)
                    End Try
                    ' The dialog opens only once a base line exists, so it always has a tilt axis
                    ' to work with.
                    If GradientArrowParent.baseLineHandle <> "" Then
                        pGradientArrow.Show(PubModule.m_UiM.MainForm)
                    End If
                Else
                    ' A keyword with no boards collected tells the user so, and clears any
                    ' leftover outlines and entries.
                    MsgBox(Const_Strings.StrGradientArrowParent_6, vbOKOnly, Const_Strings.NoticeTitle)
                    ErasePl(GradientArrowParent.listXSymbleParameter)
                    listXSymbleParameter.Clear()
                End If
            ElseIf pFirspiont = MxDrawXLib.MCAD_McUiPrStatus.kNormal Then
                ' Clicks made while the dialog is open do not add boards.
                If pGradientArrow.Visible = True Then
                    Continue While
                End If
                Dim pointTemp As MxDrawXLib.MxDrawPoint = pData.value
                Dim box As BelneVia.Box.CxBox
                Dim MxDrawPolyline As MxDrawXLib.MxDrawPolyline
                Dim listEnt As List(Of RenraRio.XDbInstance.XInstance)
                ' Search box around the click, with a size argument of 1000 for slab boards and
                ' 2000 otherwise.
                box = New BelneVia.Box.CxBox(pointTemp, 1000)
                ' Any active type other than a slab board is treated as a raft-foundation block
                ' from here on.
                If BoardType <> Const_Strings.StrCommon_20 Then
                    BoardType = Const_Strings.StrRaftFoundationBlock
                    box = New BelneVia.Box.CxBox(pointTemp, 2000)
                End If
                listEnt = PubModule.m_DbM.MxDraw.GetXInstaceByBox(BoardType, PubModule.m_UiM.ActivityFloor, box, RaldaZa.MxBase.MxFilterStyle.Crossing)
                If listEnt IsNot Nothing AndAlso listEnt.Count > 0 Then
                    For i = 0 To listEnt.Count - 1
                        MxDrawPolyline = listEnt(i).GetGeometry
                        ' The click must lie inside the board's outline polygon, with a tolerance
                        ' of 1, to count as choosing that board.
                        If MxMath.PolylineUtil.IsPointInPolygon2(pointTemp, MxDrawPolyline, 1) = True Then
                            Dim Params As RenraRio.XDbInstance.XInstance = listEnt(i)
                            If Params Is Nothing Then
                                Exit For
                            End If
                            Select Case Params.ComponentType
                                Case Const_Strings.StrRaftFoundationBlock, Const_Strings.StrCommon_20
                                    ' A board that is already in the list jumps to LineEnd, which
                                    ' skips the remaining candidates for this click and returns to
                                    ' the prompt.
                                    For Each item As GradientArrow.XSymbleParameter In listXSymbleParameter
                                        If item Is Nothing Then
                                            Continue For
                                        End If
                                        If listEnt(i).GetEntity.handle = item.pEntityHandle Then
                                            GoTo LineEnd
                                        End If
                                    Next
                                    Dim NewItem As GradientArrow.XSymbleParameter = GetXSymbleParameter(listEnt(i).GetEntity)
                                    If NewItem IsNot Nothing Then
                                        listXSymbleParameter.Add(NewItem)
                                    End If
                                ' The click landed inside a component that is neither a slab board
                                ' nor a raft block.
                                Case Else
                                    MsgBox(Const_Strings.StrGradientArrowParent_7, vbOKOnly, Const_Strings.NoticeTitle)
                            End Select
                        End If
                    Next i
                End If
            End If
LineEnd:
        End While
    End Sub
    ''' <summary>
    ''' Passes itself to the command manager, which is expected to call CommandRunning, and reports
    ''' success.
    ''' </summary>
    Protected Overrides Function Executing(pCadObj As AxMxDrawXLib.AxMxDrawX, ParamArray inargs() As Object) As Boolean
        BelneVia.Command.ExcuteCmdManager.DoCommand(Me)
        Return True
    End Function

    Public Overrides Function GetName() As String
        Return Const_Strings.StrGradientArrowParent
    End Function

    ''' <summary>
    ''' Live preview during edge picking. While no base line is set, the board edge nearest the
    ''' cursor is drawn as a thick yellow temporary line. GetBaseXline is called in preview mode, so
    ''' nothing is added to the drawing.
    ''' </summary>
    Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
        Dim pt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass With {
            .x = e.dX,
            .y = e.dY
        }
        If GradientArrowParent.baseLineHandle = "" Then
            ' Unlike the click handler, any non-text, non-hatch entity whose handle matches a
            ' collected board qualifies here, not only custom entities.
            Dim topEntity As MxDrawXLib.MxDrawEntity = GetTopEntity(pt, False, 200)
            If topEntity IsNot Nothing Then
                Dim BaseXline As MxDrawXLib.MxDrawLine = GetBaseXline(pt, topEntity, True)
                If BaseXline IsNot Nothing Then
                    ' The preview draws a clone with a heavier lineweight, so the edge returned by
                    ' GetBaseXline is not modified.
                    Dim pEntityClone As MxDrawXLib.MxDrawMcDbObject = BaseXline.Clone
                    Dim pEntity As MxDrawXLib.MxDrawEntity = pEntityClone
                    pEntity.Lineweight = MxDrawXLib.MCAD_LWEIGHT.kLnWt050
                    Dim cl As New MxDrawXLib.MxDrawMcCmColor()
                    cl.SetRGB(255, 255, 0)
                    Dim pWorldDraw As MxDrawXLib.MxDrawWorldDraw = e.pWorldDraw
                    pWorldDraw.SetColorIndex(cl.colorIndex())
                    pWorldDraw.DrawEntity(pEntity)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Prepares the dialog for the active board type. Slab boards and other types each get their
    ''' own set of eleven edge-elevation options, and the sixth option (index 5) is preselected. The
    ''' shared slope factor and angle from GradientArrow are copied in, and the form starts hidden.
    ''' BoardType is also stored on GradientArrow so the dialog sees the same type.
    ''' </summary>
    Private Sub init(pGradientArrow As GradientArrow)
        pGradientArrow.ActiveControl = pGradientArrow.SimpleButton2
        BoardType = PubModule.m_UiM.ActivityType
        GradientArrow.BoardType = BoardType
        If BoardType = Const_Strings.StrCommon_20 Then
            pGradientArrow.EdgeElevationComboBoxEdit.Properties.Items.AddRange(New Object() {Const_Strings.StrGradientArrowParent_8, Const_Strings.StrGradientArrowParent_9, Const_Strings.StrGradientArrowParent_10, Const_Strings.StrGradientArrowParent_11, Const_Strings.StrGradientArrowParent_12, Const_Strings.StrGradientArrowParent_13, Const_Strings.StrGradientArrowParent_14, Const_Strings.StrGradientArrowParent_15, Const_Strings.StrGradientArrowParent_16, Const_Strings.StrGradientArrowParent_17, Const_Strings.StrGradientArrowParent_18})
        Else
            pGradientArrow.EdgeElevationComboBoxEdit.Properties.Items.AddRange(New Object() {Const_Strings.StrGradientArrowParent_19, Const_Strings.StrGradientArrowParent_20, Const_Strings.StrGradientArrowParent_21, Const_Strings.StrGradientArrowParent_22, Const_Strings.StrGradientArrowParent_23, Const_Strings.StrGradientArrowParent_24, Const_Strings.StrGradientArrowParent_25, Const_Strings.StrGradientArrowParent_26, Const_Strings.StrGradientArrowParent_27, Const_Strings.StrGradientArrowParent_28, Const_Strings.StrGradientArrowParent_29})
        End If

        pGradientArrow.EdgeElevationComboBoxEdit.SelectedIndex = 5
        pGradientArrow.SlopeFactorComboBoxEdit.EditValue = GradientArrow.SlopeFactor
        pGradientArrow.AngleComboBoxEdit.EditValue = GradientArrow.SlopeAngle
        pGradientArrow.Visible = False

    End Sub

    ''' <summary>
    ''' Finds which collected board lies under a point. It makes a crossing selection over a square
    ''' of half-side range, so point (1000, 500) with range 200 selects over (800, 300)–(1200, 700).
    ''' Text and hatches are skipped, and so is anything that is not a custom entity when isSelCus
    ''' is set. Only entities whose handle matches a list entry are kept, each paired with the inner
    ''' point of its board. With no match it returns Nothing. With exactly two, it returns the one
    ''' whose inner point makes the larger-or-equal line angle from the point. Otherwise it returns
    ''' the last match.
    ''' </summary>
    Private Function GetTopEntity(ByVal pPoint As MxDrawXLib.MxDrawPoint, Optional ByVal isSelCus As Boolean = False, Optional ByVal range As Integer = 20) As MxDrawXLib.MxDrawEntity
        Dim firstPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        Dim secPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        firstPt.x = pPoint.x - range
        firstPt.y = pPoint.y - range
        secPt.x = pPoint.x + range
        secPt.y = pPoint.y + range
        Dim pSelset As New MxDrawXLib.MxDrawSelectionSet
        pSelset.Select(MxDrawXLib.MCAD_McSelect.kCrossing, firstPt, secPt, Nothing)
        Dim enlist As New List(Of MxDrawXLib.MxDrawEntity)
        Dim pY As Double = Double.MinValue
        Dim angleList As New List(Of MxDrawXLib.MxDrawPoint)
        For i = 0 To pSelset.Count - 1
            If TypeOf pSelset.Item(i) Is MxDrawXLib.MxDrawText Then
                Continue For
            End If
            If TypeOf pSelset.Item(i) Is MxDrawXLib.MxDrawHatch Then
                Continue For
            End If
            If isSelCus Then
                If Not TypeOf pSelset.Item(i) Is MxDrawXLib.MxDrawCustomEntity Then
                    Continue For
                End If
            End If
            For Each item As GradientArrow.XSymbleParameter In listXSymbleParameter
                If item.pEntityHandle = pSelset.Item(i).handle Then
                    enlist.Add(pSelset.Item(i))
                    angleList.Add(MxMath.PolylineUtil.GetPolylineInnerPt(item.pBoard.GetGeometry))
                End If
            Next

        Next
        If enlist.Count = 0 Then
            Return Nothing
        ElseIf enlist.Count = 2 Then
            Dim pt As MxDrawXLib.MxDrawPoint = pPoint
            If MxMath.GeometryMath.GetLineAngle(pt, angleList(0)) >= MxMath.GeometryMath.GetLineAngle(pt, angleList(1)) Then
                Return enlist(0)
            Else
                Return enlist(1)
            End If
        Else
            Return enlist(enlist.Count - 1)
        End If
    End Function


    ''' <summary>
    ''' Returns the board edge nearest to the point, but only if that edge is closer than 200 units.
    ''' For edge distances 350, 120 and 80 it picks the edge at 80; if every distance is 200 or
    ''' more, it returns Nothing. In preview mode the edge is returned as is. Otherwise the edge is
    ''' added to the drawing as a yellow line, PositiveAngle is set, and the added line is returned.
    ''' </summary>
    Private Function GetBaseXline(ByVal pPoint As MxDrawXLib.MxDrawPoint, ByVal topEntity As MxDrawXLib.MxDrawEntity, Optional ByVal isICadDynWorldDraw As Boolean = False) As MxDrawXLib.MxDrawLine
        Dim component As RenraRio.XDbInstance.XInstance = RenraRio.XElementCreate.CreateAttrBase(PubModule.m_DbM.CptCadObj, topEntity)
        If component Is Nothing Then
            Return Nothing
        End If
        Dim slabProfile As MxDrawXLib.MxDrawPolyline = component.GetGeometry
        If slabProfile Is Nothing Then
            Return Nothing
        End If
        ' Colinear vertices are merged with a tolerance of 1, so a straight side split by extra
        ' vertices is measured as a single line.
        slabProfile = MxMath.PolylineUtil.MergeColinearPoint(slabProfile, 1)
        Dim lineList As List(Of MxDrawXLib.MxDrawLine) = MxMath.PolylineUtil.ToLines(slabProfile)
        Dim BaseXline As MxDrawXLib.MxDrawLine
        BaseXline = Nothing
        Dim distance As Double = 200
        For Each item As MxDrawXLib.MxDrawLine In lineList
            Dim mindistance As Double = MxMath.GeometryMath.GetPointToLineDistance(pPoint, item.StartPoint, item.EndPoint, False)
            If distance > mindistance Then
                distance = mindistance
                BaseXline = item
            End If
        Next
        If BaseXline Is Nothing Then
            Return Nothing
        Else
            If isICadDynWorldDraw = False Then
                Dim cen As MxDrawXLib.MxDrawPoint = MxMath.PolylineUtil.GetPolylineInnerPt(slabProfile)
                Dim id As Long = PubModule.m_DbM.CptCadObj.DrawEntity(BaseXline)
                Dim pLine As MxDrawXLib.MxDrawLine = PubModule.m_DbM.CptCadObj.ObjectIdToObject(id)
                Dim colorbj As New MxDrawXLib.MxDrawMcCmColor()
                colorbj.SetRGB(255, 255, 0)
                pLine.TrueColor = colorbj
                pLine.Lineweight = MxDrawXLib.MCAD_LWEIGHT.kLnWt060
                ' Angle from the board's inner point to its perpendicular foot on the base line,
                ' which gives the direction from the board's inside toward that edge.
                PositiveAngle = MxMath.GeometryMath.GetLineAngle(cen, MxMath.GeometryMath.GetPedalPoint(cen, pLine.GetStartPoint(), pLine.GetEndPoint()))
                Return pLine
            Else
                Return BaseXline
            End If

        End If
    End Function



    ''' <summary>
    ''' Resets every shared field so the next run of the command starts with no boards, no base line
    ''' and a zero angle, then closes the dialog.
    ''' </summary>
    Protected Overrides Sub OnClosed()
        GradientArrowParent.listXSymbleParameter.Clear()
        GradientArrowParent.baseLineHandle = ""
        GradientArrowParent.result = Nothing
        GradientArrowParent.TiltAxis = Nothing
        PositiveAngle = 0
        PubModule.m_UiM.GuidanceTool.SetInfo(Const_Strings.StrOpenSpace)
        pGradientArrow.Close()
    End Sub
    ''' <summary>
    ''' Erases the outline polyline drawn for each entry, found by its stored handle. Entries that
    ''' are null or have no outline handle are skipped. The board entities themselves are left
    ''' untouched.
    ''' </summary>
    Private Sub ErasePl(ByVal listXSymbleParameter As List(Of GradientArrow.XSymbleParameter))
        If listXSymbleParameter.Count > 0 Then
            For Each item As GradientArrow.XSymbleParameter In listXSymbleParameter
                If item Is Nothing Then
                    Continue For
                End If
                If item.plHandle <> "" Then
                    Dim pl As MxDrawXLib.MxDrawPolyline = PubModule.m_DbM.CptCadObj.HandleToObject(item.plHandle)
                    pl.Erase()
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Erases the base line only when its handle resolves to a line entity; an empty handle or any
    ''' other object leaves the drawing unchanged.
    ''' </summary>
    Private Sub EraseXline(ByVal strBaseXline As String)
        If strBaseXline <> "" Then
            If PubModule.m_DbM.CptCadObj.HandleToObject(strBaseXline) IsNot Nothing Then
                Dim entity As Object = PubModule.m_DbM.CptCadObj.HandleToObject(strBaseXline)
                If entity IsNot Nothing Then
                    If TypeOf entity Is MxDrawXLib.MxDrawLine Then
                        CType(entity, MxDrawXLib.MxDrawLine).Erase()
                    End If
                End If

            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds the list entry for a board. The entity must be a custom entity whose block symbol is
    ''' a board symbol and whose component type matches that symbol, that is, an XSymbleBoard with
    ''' StrCommon_20 or an XSymbleRaftFoundationBoard with the raft-block type. In every other case
    ''' it returns Nothing. On success it reads the board's acting points, draws a closed magenta
    ''' copy of the board profile, and records the board, symbol and outline handles.
    ''' </summary>
    Private Function GetXSymbleParameter(ByVal pEntity As MxDrawXLib.MxDrawEntity) As GradientArrow.XSymbleParameter
        If TypeOf pEntity Is MxDrawXLib.MxDrawCustomEntity Then
            Dim TempXSymbleParameter As New GradientArrow.XSymbleParameter
            Dim blockName As String = RenraRio.XComponentParam.GetBlockName(PubModule.m_DbM.CptCadObj, pEntity.ObjectID)
            Dim pXsymble As RenraRio.XDbSymble.XSymble = PubModule.m_DbM.MxDraw.HandleToXSymble(blockName)
            If pXsymble IsNot Nothing Then
                If TypeOf pXsymble Is RenraRio.XDbSymble.XSymbleBoard Then
                    Dim info As RenraRio.XDbInstance.XInstance = RenraRio.XElementCreate.CreateAttrBase(PubModule.m_DbM.CptCadObj, pEntity)
                    If info IsNot Nothing Then
                        If info.ComponentType = Const_Strings.StrCommon_20 Then
                            Dim pl As MxDrawXLib.MxDrawPolyline = RenraRio.XComponentParam.GetBoardProfile(info.GetEntity)
                            If pl IsNot Nothing Then
                                ' The acting-point count is stored on the entity. For slab boards
                                ' the point names are numbered 1 to n; for raft blocks they are
                                ' numbered 0 to n-1.
                                Dim n As Integer = CType(info.GetEntity, MxDrawXLib.MxDrawCustomEntity).GetLong(Const_Strings.StrBoardPlList)
                                For j As Integer = 1 To n
                                    TempXSymbleParameter.Ptlist.Add(CType(info.GetEntity, MxDrawXLib.MxDrawCustomEntity).GetPoint(Const_Strings.StrBoardPlListActingPointName & j))
                                Next
                                pl.IsClosedStatus = True
                                ' The outline is added to the drawing and then re-fetched by its
                                ' new id, so the color, lineweight and handle are set on the
                                ' stored entity.
                                Dim addCirId As Long = PubModule.m_DbM.CptCadObj.DrawEntity(pl)
                                pl = PubModule.m_DbM.CptCadObj.ObjectIdToObject(addCirId)
                                pl.TrueColor = PubModule.m_DbM.MxDraw.GetColorByComponentType(255, 0, 255)
                                pl.Lineweight = MxDrawXLib.MCAD_LWEIGHT.kLnWt050
                                TempXSymbleParameter.pXSymble = pXsymble
                                TempXSymbleParameter.pEntityHandle = pEntity.handle
                                TempXSymbleParameter.pBoard = info
                                TempXSymbleParameter.plHandle = pl.handle
                                TempXSymbleParameter.pCustomEntity = pEntity
                                Return TempXSymbleParameter
                            End If
                        End If
                    End If
                ElseIf TypeOf pXsymble Is RenraRio.XDbSymble.XSymbleRaftFoundationBoard Then
                    Dim info As RenraRio.XDbInstance.XInstance = RenraRio.XElementCreate.CreateAttrBase(PubModule.m_DbM.CptCadObj, pEntity)
                    If info IsNot Nothing Then
                        If info.ComponentType = Const_Strings.StrRaftFoundationBlock Then
                            Dim pl As MxDrawXLib.MxDrawPolyline = RenraRio.XComponentParam.GetBoardProfile(info.GetEntity)
                            If pl IsNot Nothing Then
                                Dim n As Integer = CType(info.GetEntity, MxDrawXLib.MxDrawCustomEntity).GetLong(Const_Strings.StrBoardPlList)
                                For j As Integer = 0 To n - 1
                                    TempXSymbleParameter.Ptlist.Add(CType(info.GetEntity, MxDrawXLib.MxDrawCustomEntity).GetPoint(Const_Strings.StrBoardPlListActingPointName & j))
                                Next
                                pl.IsClosedStatus = True
                                Dim addCirId As Long = PubModule.m_DbM.CptCadObj.DrawEntity(pl)
                                pl = PubModule.m_DbM.CptCadObj.ObjectIdToObject(addCirId)
                                pl.TrueColor = PubModule.m_DbM.MxDraw.GetColorByComponentType(255, 0, 255)
                                pl.Lineweight = MxDrawXLib.MCAD_LWEIGHT.kLnWt050
                                TempXSymbleParameter.pXSymble = pXsymble
                                TempXSymbleParameter.pEntityHandle = pEntity.handle
                                TempXSymbleParameter.pBoard = info
                                TempXSymbleParameter.plHandle = pl.handle
                                TempXSymbleParameter.pCustomEntity = pEntity
                                Return TempXSymbleParameter
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return Nothing
    End Function


End Class
End Namespace
