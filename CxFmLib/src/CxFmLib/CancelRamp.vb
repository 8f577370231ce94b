' Runs a command that removes the slope settings from pile caps ("承台") and raft foundation slabs
' ("基础底板"). Targets come from the current selection or from points the user picks. Each target is
' outlined with a temporary magenta polyline. A prompt status of 2 clears the ramp fields on every
' collected board and erases the outlines. A status of 0 erases any remaining outlines and ends
' the command. The shared flag newlistIsNull lets a preselection skip the first prompt and be
' applied at once.
Imports MxDrawXLib
Imports RaldaZa.MxBase
Imports RenraRio
Imports RenraRio.XDbInstance
Imports CxFmDirectory
Imports BelneVia.Command
Imports AlriDor
Imports RenraRio.XDbXrefMng
Imports RenraRio.XDbCore
Imports RenraRio.XComponentParam
Imports RenraRio.XDbSymble.XSymble
Imports RenraRio.XElementCreate
Imports CxFmToolDM
Imports RenraRio.XDbInstance.XInstanceBoard
Imports RenraRio.XDbInstance.XInstanceRaftFoundationBoard
Imports RenraRio.XDbSymble
Imports CxFmLibDM
Imports BelneVia
Imports BelneVia.Box
Imports CxFmUIDM
Imports RenraRio.XDbSymble.XSymbleAnchorReinforcement
Namespace CxFmLib
''' <summary>
''' A single command whose whole interaction runs inside CommandRunning, and whose display name
''' comes from GetName.
''' </summary>
Public Class CancelRamp
    Inherits ExcuteSingleCmdBase

#Region "--- Declare ------------------------------------------------------------------------"
    ''' <summary>
    ''' Holds one collected target: the board instance, its symbol, its drawing entity and handle,
    ''' and the handle of the temporary outline that ErasePl removes.
    ''' </summary>
    Private Class XSymbleParameter
        ''' <summary>
        ''' Handle of the highlight polyline that GetXSymbleParameter draws. An empty value means
        ''' ErasePl has nothing to erase.
        ''' </summary>
        Public plHandle As String = ""                 '多段线handle
        ''' <summary>
        ''' Handle of the board's own entity, compared against newly picked boards so that the same
        ''' board is not collected twice.
        ''' </summary>
        Public pEntityHandle As String = ""
        Public pBoard As XInstance = Nothing           ' 承台构件
        Public pXSymble As XSymble = Nothing           ' 承台样板
        Public pCustomEntity As MxDrawCustomEntity = Nothing
    End Class
    Private listXSymbleParameter As New List(Of XSymbleParameter)
    ''' <summary>
    ''' Component type used for the box search. A point pick turns any value other than "承台" into
    ''' "基础底板" for the rest of the command.
    ''' </summary>
    Private BoardType As String
    ''' <summary>
    ''' Becomes False when the preselection yields at least one target. The next loop pass then
    ''' skips the prompt and applies that list directly.
    ''' </summary>
    Private newlistIsNull As Boolean = True
#End Region

#Region "--- 执行函数 -----------------------------------------------------------------------"


    ''' <summary> 执行函数 </summary>
    ''' <param name="inObjs"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
        Param.StartPressCategoryTypeExitExcute()
        Param.StartPressFloorExitExcute()
        ' The active type decides which component kind a clicked point searches for.
        BoardType = m_UiM.ActivityType

        ' bar item down 状态
        m_UiM.BarItemManage.SetButtonStyle(CancelRampCmdName, DevExpress.XtraBars.BarButtonStyle.Check)

        ' A single point prompt object is reused for every pass of the loop.
        Dim ptRet As MxDrawUiPrPoint = New MxDrawUiPrPoint
        Dim listXSymbleParameter As New List(Of XSymbleParameter)
        Dim listXSymbleParameterNew As New List(Of XSymbleParameter)
        ' CurrentSelect fills the set with whatever the user had selected before the command
        ' started.
        Dim existingSelection As MxDrawSelectionSet = New MxDrawSelectionSet
        existingSelection.CurrentSelect()
        Dim selections As New List(Of MxDrawEntity)
        With existingSelection
            For i As Integer = 0 To .Count - 1
                If TypeOf .Item(i) Is MxDrawEntity Then
                    Dim dbEnt As MxDrawEntity = existingSelection.Item(i)
                    ' Only pile caps and raft slabs are considered. Every other selected entity is
                    ' ignored.
                    Dim strCptType As String = GetComponentType(m_DbM.CptCadObj, dbEnt.ObjectID)
                    If strCptType = "基础底板" Or strCptType = "承台" Then
                        Dim pBaseInstance As XInstance = CreateAttrBase(m_DbM.CptCadObj, existingSelection.Item(i))
                        If pBaseInstance Is Nothing Then Continue For
                        For Each fdd As XSymbleParameter In listXSymbleParameter
                            If Not fdd Is Nothing AndAlso dbEnt.handle = fdd.pEntityHandle Then Continue For
                        Next
                        ' GetXSymbleParameter returns Nothing for entities it cannot resolve, and
                        ' those are simply not collected.
                        Dim pXSymbleParameter As XSymbleParameter = GetXSymbleParameter(dbEnt)
                        If pXSymbleParameter IsNot Nothing Then
                            listXSymbleParameterNew.Add(pXSymbleParameter)
                            newlistIsNull = False
                        End If
                    End If
                End If
            Next
        End With
        ' The loop ends only through a status of 0. Statuses 1 and 2 each lead back to the prompt.
        While True
            m_UiM.GuidanceTool.SetInfo("取消坡度：请指定一个承台/基础底板：")
            Dim ReturnValue As MxDrawXLib.MCAD_McUiPrStatus
            ' With a preselection, the prompt is skipped and status 2 is used directly. This makes
            ' the preselected boards have their slopes cleared at once.
            If newlistIsNull = True Then
                ReturnValue = ptRet.go()
            Else
                ReturnValue = 2
                listXSymbleParameter = listXSymbleParameterNew
            End If


            ' Status 0 ends the command: the outlines of any boards collected but not processed
            ' are erased, and the toolbar button is restored.
            If ReturnValue = 0 Then
                ErasePl(listXSymbleParameter)
                m_UiM.BarItemManage.SetButtonStyle(CancelRampCmdName, DevExpress.XtraBars.BarButtonStyle.Default)
                Exit Sub
            ElseIf ReturnValue = 2 Then
                ' The flag is reset so that later passes prompt the user again instead of reusing
                ' the preselection.
                If newlistIsNull = False Then newlistIsNull = True
                If Not listXSymbleParameter Is Nothing OrElse listXSymbleParameter.Count <> 0 Then
                    For Each fdd As XSymbleParameter In listXSymbleParameter
                        '删除标示坡线

                        If TypeOf fdd.pBoard Is XInstanceRaftFoundationBoard Then
                            Dim Ramp As XInstanceRaftFoundationBoard = fdd.pBoard
                            ' Only boards that currently have a slope are changed. Flat boards are
                            ' left untouched apart from having their outline erased.
                            If Ramp.IsRamp Then
                                Ramp.IsRamp = False
                                ' One default-constructed point is assigned to every arrow, axis
                                ' and level-point field, and all three levels are set to 0.
                                Dim sps As New MxDrawPoint
                                Ramp.Radian = 0
                                Ramp.ArrowSpt = sps
                                Ramp.ArrowEpt = sps
                                Ramp.ArrowtoAxisSpt = sps
                                Ramp.ArrowtoAxisEpt = sps
                                Ramp.AxisSpt = sps
                                Ramp.AxisEpt = sps
                                Ramp.PtFirst = sps
                                Ramp.PtSecond = sps
                                Ramp.PtThird = sps
                                Ramp.LevelFirst = 0
                                Ramp.LevelSecond = 0
                                Ramp.LevelThird = 0
                            End If
                        Else
                            ' Every target that is not a raft slab is treated here as an
                            ' XInstanceBoard.
                            Dim Ramp As XInstanceBoard = fdd.pBoard
                            If Ramp.IsRamp Then
                                Ramp.IsRamp = False
                                Dim sps As New MxDrawPoint
                                Ramp.Radian = 0
                                Ramp.ArrowSpt = sps
                                Ramp.ArrowEpt = sps
                                Ramp.ArrowtoAxisSpt = sps
                                Ramp.ArrowtoAxisEpt = sps
                                Ramp.AxisSpt = sps
                                Ramp.AxisEpt = sps
                                Ramp.PtFirst = sps
                                Ramp.PtSecond = sps
                                Ramp.PtThird = sps
                                Ramp.LevelFirst = 0
                                Ramp.LevelSecond = 0
                                Ramp.LevelThird = 0
                            End If
                        End If


                    Next
                    ' The outlines are erased and the list is emptied so that the next pass starts
                    ' with no targets.
                    ErasePl(listXSymbleParameter)
                    listXSymbleParameter.Clear()
                Else

                End If
            ElseIf ReturnValue = 1 Then
                ' Status 1 means a point was picked. The boards near it are searched, and only
                ' those whose outline contains the point are collected.
                Dim sPt As MxDrawPoint = ptRet.value
                ' The search box is built with size 1000 around the point for pile caps. For any
                ' other active type, the type becomes "基础底板" and the box is rebuilt with 2000.
                Dim sptBox As BelneVia.Box.CxBox = New BelneVia.Box.CxBox(sPt, 1000)
                If BoardType <> "承台" Then
                    BoardType = "基础底板"
                    sptBox = New BelneVia.Box.CxBox(sPt, 2000)
                End If

                ' The search covers only instances of the chosen type on the active floor, using
                ' the current-selection filter style.
                Dim lt As List(Of XInstance) = m_DbM.MxDraw.GetXInstaceByBox(BoardType, m_UiM.ActivityFloor, sptBox, MxFilterStyle.CurrentSelectStyle)
                If lt Is Nothing OrElse lt.Count <= 0 Then
                Else
                    For i As Integer = 0 To lt.Count - 1
                        Dim pPoly As MxDrawXLib.MxDrawPolyline = lt.Item(i).GetGeometry
                        ' A board is taken only if the picked point lies inside its outline
                        ' polygon, with a tolerance of 1.0.
                        If MxMath.PolylineUtil.IsPointInPolygon2(sPt, pPoly, 1.0) Then
                            Dim pBaseInstance As XInstance = lt.Item(i)
                            If pBaseInstance Is Nothing Then Exit For

                            Select Case pBaseInstance.ComponentType
                                Case "基础底板", "承台"
                                    For Each fdd As XSymbleParameter In listXSymbleParameter
                                        If Not fdd Is Nothing Then
                                            ' A board that was already collected restarts the
                                            ' outer loop at the prompt. Nothing is added, and
                                            ' later boards under the same point are not examined.
                                            If pBaseInstance.GetEntity.handle = fdd.pEntityHandle Then Continue While
                                        End If
                                    Next

                                    ' The new target gets its magenta outline here and waits in
                                    ' the list until a status of 2 or 0.
                                    Dim pXSymbleParameter As XSymbleParameter = GetXSymbleParameter(pBaseInstance.GetEntity)
                                    If pXSymbleParameter IsNot Nothing Then
                                        listXSymbleParameter.Add(pXSymbleParameter)
                                    End If


                                Case Else
                                    ' The type filter in the search makes this branch reachable
                                    ' only if an instance reports a type other than the two
                                    ' accepted ones.
                                    MsgBox("请选择承台或者基础底板!!!", vbOKOnly, GetCmdName())
                            End Select

                        End If
                    Next
                End If
            End If
        End While
    End Sub
#End Region

#Region "--- 其他函数 -----------------------------------------------------------------------"


    ''' <summary> 获取命令名 </summary>
    ''' <returns>命令名</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetName() As String
        Return CancelRampCmdName
    End Function

    ''' <summary>
    ''' Erases the temporary outline of each entry that has one. Entries are kept; the caller clears
    ''' the list when needed.
    ''' </summary>
    Private Sub ErasePl(ByVal listXSymbleParameter As List(Of XSymbleParameter))
        If listXSymbleParameter.Count > 0 Then
            For Each d1 As XSymbleParameter In listXSymbleParameter
                If Not d1 Is Nothing Then
                    If d1.plHandle <> "" Then
                        ' The handle is resolved at erase time, so the outline must still exist in
                        ' the drawing.
                        Dim CADPl As MxDrawPolyline = m_DbM.CptCadObj.HandleToObject(d1.plHandle)
                        CADPl.Erase()
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary> 获取所需参数 </summary>
    ''' <param name="pEntity"></param>
    ''' <returns>所需参数</returns>
    ''' <remarks></remarks>
    Private Function GetXSymbleParameter(ByVal pEntity As MxDrawEntity) As XSymbleParameter
        ' Resolves a custom entity into a target record and draws its highlight. It returns
        ' Nothing for non-custom entities, unknown symbols, type mismatches or a missing profile.
        If TypeOf pEntity Is MxDrawCustomEntity Then
            Dim pXSymbleParameter As New XSymbleParameter
            ' The symbol is looked up by the entity's block name.
            Dim sName As String = GetBlockName(m_DbM.CptCadObj, pEntity.ObjectID)
            Dim pXSymble As XDbSymble.XSymble = m_DbM.MxDraw.HandleToXSymble(sName)
            If Not pXSymble Is Nothing Then
                ' A board symbol is accepted only when the instance reports "承台". A raft
                ' foundation symbol requires "基础底板".
                If TypeOf pXSymble Is XSymbleBoard Then
                    Dim pBaseInstance As XInstance = CreateAttrBase(m_DbM.CptCadObj, pEntity)
                    If Not pBaseInstance Is Nothing Then
                        If pBaseInstance.ComponentType = "承台" Then
                            ' The profile is closed and added to the drawing. It is then re-read
                            ' through its new object id, so that color and lineweight are set on
                            ' the drawn entity.
                            Dim pBasePolyline As MxDrawPolyline = GetBoardProfile(pBaseInstance.GetEntity)
                            If Not pBasePolyline Is Nothing Then
                                pBasePolyline.IsClosedStatus = True
                                pBasePolyline = m_DbM.CptCadObj.ObjectIdToObject(m_DbM.CptCadObj.DrawEntity(pBasePolyline))
                                ' Magenta (255, 0, 255) with lineweight 50 marks the board as
                                ' collected.
                                pBasePolyline.TrueColor = m_DbM.MxDraw.GetColorByComponentType(255, 0, 255)
                                pBasePolyline.Lineweight = 50
                                pXSymbleParameter.pXSymble = pXSymble
                                pXSymbleParameter.pEntityHandle = pEntity.handle
                                pXSymbleParameter.pBoard = pBaseInstance
                                pXSymbleParameter.plHandle = pBasePolyline.handle
                                pXSymbleParameter.pCustomEntity = pEntity
                                Dim pXInstanceBoard As XInstanceBoard = pBaseInstance
                                Return pXSymbleParameter
                            End If
                        End If
                    End If
                ElseIf TypeOf (pXSymble) Is XSymbleRaftFoundationBoard Then
                    Dim pBaseInstance As XInstance = CreateAttrBase(m_DbM.CptCadObj, pEntity)
                    If Not pBaseInstance Is Nothing Then
                        If pBaseInstance.ComponentType = "基础底板" Then
                            Dim pBasePolyline As MxDrawPolyline = GetBoardProfile(pBaseInstance.GetEntity)
                            If Not pBasePolyline Is Nothing Then
                                pBasePolyline.IsClosedStatus = True
                                pBasePolyline = m_DbM.CptCadObj.ObjectIdToObject(m_DbM.CptCadObj.DrawEntity(pBasePolyline))
                                pBasePolyline.TrueColor = m_DbM.MxDraw.GetColorByComponentType(255, 0, 255)
                                pBasePolyline.Lineweight = 50
                                pXSymbleParameter.pXSymble = pXSymble
                                pXSymbleParameter.pEntityHandle = pEntity.handle
                                pXSymbleParameter.pBoard = pBaseInstance
                                pXSymbleParameter.plHandle = pBasePolyline.handle
                                pXSymbleParameter.pCustomEntity = pEntity
                                Dim pBaseInstance2 As XInstanceRaftFoundationBoard = pBaseInstance
                                Return pXSymbleParameter
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Reached whenever any of the checks above fails, so callers must test for Nothing.
        Return Nothing
    End Function
#End Region

End Class
End Namespace
