' Defines several interactive CAD commands nested in GeneralFunction, each derived from
' ExcuteSingleCmdBase: a hover preview that highlights the base line under the cursor,
' interrupting a picked wall or beam, merging picked symbols, moving every entity of a drawing
' region, and copying a selection between two clicked points. Each command runs a prompt loop
' against the MxDraw control and shows guidance text through m_UiM. Each ends by raising
' AddInstanceEnd on m_DbM, by resetting its toolbar button through SetButton, or by both.
' Interrupt and Merge take the owning GeneralFunction as their first argument and hand the
' geometry work to its helpers. MoveBase and CopyFun take the drawing control first and a toolbar
' button second.
Imports RaldaZa.MxBase
Imports System.Windows.Forms
Imports BelneVia.Command
Imports FenreNexFunctionLibraryDM.CxStr
Imports DevExpress.XtraBars

Imports BelneVia
Imports RaldaZa.MxDrawMath
Imports RaldaZa.MxBase.MxGraphic
Imports CrossingLib.Wall3dCrossingFun.clsWall3dCrossingFun

Imports Base3dLib.Base3dCalCulate
Imports Base3dLib.Base3dCrossing
Imports Base3dLib.Base3dConstruct
Imports Base3dLib.cls3dLine
Imports Base3dLib.Base3dDraw
Imports ChangeCadSymble

Namespace CxFmLib
Partial Public Class GeneralFunction
    Partial Private Class Alignments
        Inherits ExcuteSingleCmdBase


        ''' <summary>
        ''' Runs while the cursor moves. It finds the topmost entity within a tolerance of 20 of the
        ''' cursor, asks the form for the base line tied to that entity, and draws that line thicker
        ''' and in yellow as a preview. Both branches of the baseLineHandle test run the same steps,
        ''' so the preview looks the same whether or not a base line has already been chosen.
        ''' </summary>
        Protected Overrides Sub DynWorldDrawing(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            Dim curPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
            curPt.x = e.dX
            curPt.y = e.dY
            If baseLineHandle = "" Then
                Dim topEntity As MxDrawXLib.MxDrawEntity = form.GetTopEntity(pCadObj, curPt, 20)
                If topEntity IsNot Nothing Then
                    Dim baseLine As MxDrawXLib.MxDrawLine = form.GetBaseXline(pCadObj, curPt, topEntity, True)
                    If baseLine IsNot Nothing Then
                        ' A clone is drawn instead of the line itself, so setting Lineweight on it
                        ' leaves the line in the drawing unchanged.
                        Dim cloneObj As MxDrawXLib.MxDrawMcDbObject = CType(baseLine, MxDrawXLib.MxDrawEntity).Clone()
                        Dim drawEntity As MxDrawXLib.MxDrawEntity = CType(cloneObj, MxDrawXLib.MxDrawEntity)
                        drawEntity.Lineweight = MxDrawXLib.MCAD_LWEIGHT.mcLnWt030
                        Dim drawColor As MxDrawXLib.MxDrawMcCmColor = New MxDrawXLib.MxDrawMcCmColor
                        drawColor.SetRGB(255, 255, 0)
                        Dim worldDraw As MxDrawXLib.MxDrawWorldDraw = CType(e.pWorldDraw, MxDrawXLib.MxDrawWorldDraw)
                        ' The color is built from RGB and then passed as its colorIndex, because
                        ' SetColorIndex takes an index rather than an RGB value.
                        worldDraw.SetColorIndex(drawColor.colorIndex)
                        worldDraw.DrawEntity(drawEntity)
                    End If
                End If
            Else
                Dim topEntity As MxDrawXLib.MxDrawEntity = form.GetTopEntity(pCadObj, curPt, 20)
                If topEntity IsNot Nothing Then
                    Dim baseLine As MxDrawXLib.MxDrawLine = form.GetBaseXline(pCadObj, curPt, topEntity, True)
                    If baseLine IsNot Nothing Then
                        Dim cloneObj As MxDrawXLib.MxDrawMcDbObject = CType(baseLine, MxDrawXLib.MxDrawEntity).Clone()
                        Dim drawEntity As MxDrawXLib.MxDrawEntity = CType(cloneObj, MxDrawXLib.MxDrawEntity)
                        drawEntity.Lineweight = MxDrawXLib.MCAD_LWEIGHT.mcLnWt030
                        Dim drawColor As MxDrawXLib.MxDrawMcCmColor = New MxDrawXLib.MxDrawMcCmColor
                        drawColor.SetRGB(255, 255, 0)
                        Dim worldDraw As MxDrawXLib.MxDrawWorldDraw = CType(e.pWorldDraw, MxDrawXLib.MxDrawWorldDraw)
                        worldDraw.SetColorIndex(drawColor.colorIndex)
                        worldDraw.DrawEntity(drawEntity)
                    End If
                End If
            End If
        End Sub

        Public Overrides Function GetName() As String
            Return "<Alignments command name>"
        End Function

    End Class

    ''' <summary>
    ''' Lets the user pick walls or beams one at a time and hands each to the GeneralFunction
    ''' interrupt helpers. The command ends on cancel or as soon as a helper reports it is finished;
    ''' otherwise it prompts for another pick.
    ''' </summary>
    Private Class InterruptFun
        Inherits ExcuteSingleCmdBase

        Public Sub New()
        End Sub

        ''' <summary>
        ''' inObjs(0) must be the GeneralFunction that supplies the interrupt and sign-erasing
        ''' helpers. m_ListEntity is cleared before each add, so it holds at most the one wall or
        ''' beam picked last.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            Dim pFunction As GeneralFunction = CType(inObjs(0), GeneralFunction)
            m_DbM.CptCadObj.ClearCurrentSelect()
            Dim uiPrEntity As MxDrawXLib.MxDrawUiPrEntity = New MxDrawXLib.MxDrawUiPrEntity
            Dim m_ListEntity As New List(Of MxDrawXLib.MxDrawEntity)
            While True
                m_UiM.GuidanceTool.SetInfo("<select a wall or beam to interrupt>")
                ' go() waits until the user picks or cancels. Any status other than cancel or OK
                ' just repeats the prompt.
                Dim status As MxDrawXLib.MCAD_McUiPrStatus = uiPrEntity.go()
                If status = MxDrawXLib.MCAD_McUiPrStatus.mcCanel Then
                    ' Count is 1 once any wall or beam has been picked, so the last picked entity
                    ' is unhighlighted before the command ends.
                    If m_ListEntity.Count = 1 Then m_ListEntity(0).Highlight(False)
                    m_DbM.RaiseAddInstanceEnd(Me, New RenraRio.CxEvent.AddInstanceEndEventArgs())
                    Return
                End If

                If status = MxDrawXLib.MCAD_McUiPrStatus.mcOk Then
                    If TypeOf uiPrEntity.Entity() Is MxDrawXLib.MxDrawCustomEntity Then
                        ' CreateAttrBase wraps the custom entity in its instance type, and the
                        ' TypeOf checks below decide whether it is a beam or a wall.
                        Dim pInstance As RenraRio.XDbInstance.XInstance = RenraRio.XElementCreate.CreateAttrBase(m_DbM.CptCadObj, uiPrEntity.Entity())
                        If TypeOf pInstance Is RenraRio.XDbInstance.XInstanceBaseBeam Then
                            uiPrEntity.Entity().Highlight(True)
                            m_ListEntity.Clear()
                            m_ListEntity.Add(uiPrEntity.Entity())
                            Dim signHandles As New List(Of String)
                            Dim isFinished As Boolean = False
                            Dim pBeam As RenraRio.XDbInstance.XInstanceBaseBeam = CType(pInstance, RenraRio.XDbInstance.XInstanceBaseBeam)
                            ' The helper fills signHandles with the handles of the sign entities
                            ' it draws. These are erased right afterwards whatever the result. A
                            ' True result ends the command.
                            isFinished = pFunction.InterruptBaseBeam(pBeam, signHandles)
                            pFunction.EraseSign(signHandles)
                            signHandles.Clear()
                            uiPrEntity.Entity().Highlight(False)
                            If isFinished Then
                                m_DbM.RaiseAddInstanceEnd(Me, New RenraRio.CxEvent.AddInstanceEndEventArgs())
                                Return
                            End If
                            ' A False result returns to the pick prompt for another wall or beam.
                            Continue While
                        End If

                        If TypeOf pInstance Is RenraRio.XDbInstance.XInstanceWall Then
                            uiPrEntity.Entity().Highlight(True)
                            m_ListEntity.Clear()
                            m_ListEntity.Add(uiPrEntity.Entity())
                            Dim signHandles As New List(Of String)
                            Dim isFinished As Boolean = False
                            Dim pWall As RenraRio.XDbInstance.XInstanceWall = CType(pInstance, RenraRio.XDbInstance.XInstanceWall)
                            ' A Bulge of 0 sends the wall to the straight-wall helper. Any other
                            ' value, for example 0.5, sends it to InterruptArcWall.
                            If pWall.Bulge = 0 Then
                                isFinished = pFunction.InterruptLineWall(pWall, signHandles)
                            Else
                                isFinished = pFunction.InterruptArcWall(pWall, signHandles)
                            End If
                            pFunction.EraseSign(signHandles)
                            signHandles.Clear()
                            uiPrEntity.Entity().Highlight(False)
                            If isFinished Then
                                m_DbM.RaiseAddInstanceEnd(Me, New RenraRio.CxEvent.AddInstanceEndEventArgs())
                                Return
                            End If
                            Continue While
                        End If
                    End If
                    ' Reached for entities that are not custom entities and for custom entities
                    ' that are neither beams nor walls, because both matching branches leave this
                    ' iteration early.
                    MsgBox("<selected entity is not a wall or beam>", MsgBoxStyle.OkOnly, "<message title>")
                End If
            End While
        End Sub

        Public Overrides Function GetName() As String
            Return "<InterruptFun command name>"
        End Function

    End Class

    ''' <summary>
    ''' Holds the data GetXSymbleParameter gathers for one picked symbol, which MergeTwoObj and
    ''' ErasePl then consume. The merge loop compares pEntityHandle to tell entries apart and to
    ''' skip duplicate picks.
    ''' </summary>
    Private Class XSymbleParameter
        Public plHandle As String = ""
        Public pEntityHandle As String = ""
        Public pBoard As RenraRio.XDbInstance.XInstance = Nothing
        Public pXSymble As RenraRio.XDbSymble.XSymble = Nothing
        Public pCustomEntity As MxDrawXLib.MxDrawCustomEntity = Nothing
    End Class

    ''' <summary>
    ''' Collects symbols picked one by one. When the prompt ends without a pick, it tries to merge
    ''' them pairwise and reports why any could not be merged.
    ''' </summary>
    Private Class Merge
        Inherits ExcuteSingleCmdBase

        Public Sub New()
        End Sub

        ''' <summary>
        ''' listParameter persists across prompts until a merge attempt runs or the command is
        ''' cancelled. ErasePl is called on it both before merging and on cancel.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            Dim pFunction As GeneralFunction = CType(inObjs(0), GeneralFunction)
            Dim uiPrEntity As MxDrawXLib.MxDrawUiPrEntity = New MxDrawXLib.MxDrawUiPrEntity
            Dim listParameter As New List(Of XSymbleParameter)
            While True
                m_UiM.GuidanceTool.SetInfo("<select symbols to merge>")
                Dim status As MxDrawXLib.MCAD_McUiPrStatus = uiPrEntity.go()
                If status = MxDrawXLib.MCAD_McUiPrStatus.mcCanel Then
                    pFunction.ErasePl(listParameter)
                    m_DbM.RaiseAddInstanceEnd(Me, New RenraRio.CxEvent.AddInstanceEndEventArgs())
                    Return
                End If

                ' With fewer than two symbols collected, an empty confirm does nothing and the
                ' list is kept for further picks.
                If status = MxDrawXLib.MCAD_McUiPrStatus.mcNone Then
                    If listParameter.Count > 1 Then
                        pFunction.ErasePl(listParameter)
                        Dim listError As New List(Of Integer)
                        Dim index As Integer = 0
                        ' Each symbol at index is tried against every other symbol. On a
                        ' successful merge it is removed and the loop restarts at the same index,
                        ' which now holds the next symbol. Example: with A, B, C, MergeTwoObj(B,
                        ' A) succeeding removes A, the list becomes B, C, and index 0 then tests B
                        ' against C.
                        While index <= listParameter.Count - 1
                            Dim pCurrent As XSymbleParameter = listParameter(index)
                            For Each pOther As XSymbleParameter In listParameter
                                If pOther.pEntityHandle = pCurrent.pEntityHandle Then
                                    Continue For
                                End If
                                Dim errorCode As Integer = 0
                                If pFunction.MergeTwoObj(pOther, pCurrent, errorCode) Then
                                    ' The list is changed while being enumerated, but Continue
                                    ' While leaves the For Each at once, before its enumerator
                                    ' advances again.
                                    listParameter.Remove(pCurrent)
                                    Continue While
                                End If
                                ' Each distinct failure code is kept once, in the order first
                                ' seen. Codes from pairs that failed before a later merge
                                ' succeeded are still kept.
                                If Not listError.Contains(errorCode) Then listError.Add(errorCode)
                            Next
                            index += 1
                        End While

                        ' More than one symbol left means some could not be merged. With one
                        ' distinct code, that code's message is shown. With several codes and none
                        ' equal to 1, the first code's message is shown. With 1 among several, the
                        ' first code other than 1 is shown. Example: codes 1, 4, 2 show the
                        ' message for 4.
                        If listParameter.Count > 1 Then
                            If listError.Count = 1 Then
                                If listError(0) = 1 Then
                                    MsgBox("<merge error 1>", MsgBoxStyle.OkOnly, "<message title>")
                                ElseIf listError(0) = 2 Then
                                    MsgBox("<merge error 2>", MsgBoxStyle.OkOnly, "<message title>")
                                ElseIf listError(0) = 3 Then
                                    MsgBox("<merge error 3>", MsgBoxStyle.OkOnly, "<message title>")
                                ElseIf listError(0) = 4 Then
                                    MsgBox("<merge error 4>", MsgBoxStyle.OkOnly, "<message title>")
                                ElseIf listError(0) = 5 Then
                                    MsgBox("<merge error 5>", MsgBoxStyle.OkOnly, "<message title>")
                                End If
                            ElseIf listError.Count > 1 Then
                                If Not listError.Contains(1) Then
                                    If listError(0) = 2 Then
                                        MsgBox("<merge error 2>", MsgBoxStyle.OkOnly, "<message title>")
                                    ElseIf listError(0) = 3 Then
                                        MsgBox("<merge error 3>", MsgBoxStyle.OkOnly, "<message title>")
                                    ElseIf listError(0) = 4 Then
                                        MsgBox("<merge error 4>", MsgBoxStyle.OkOnly, "<message title>")
                                    ElseIf listError(0) = 5 Then
                                        MsgBox("<merge error 5>", MsgBoxStyle.OkOnly, "<message title>")
                                    End If
                                Else
                                    For Each errorCode As Integer In listError
                                        If Not (errorCode = 1) Then
                                            If errorCode = 2 Then
                                                MsgBox("<merge error 2>", MsgBoxStyle.OkOnly, "<message title>")
                                            ElseIf errorCode = 3 Then
                                                MsgBox("<merge error 3>", MsgBoxStyle.OkOnly, "<message title>")
                                            ElseIf errorCode = 4 Then
                                                MsgBox("<merge error 4>", MsgBoxStyle.OkOnly, "<message title>")
                                            ElseIf errorCode = 5 Then
                                                MsgBox("<merge error 5>", MsgBoxStyle.OkOnly, "<message title>")
                                            End If
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        End If
                        ' The list is cleared after every attempt, so the following picks start a
                        ' new merge set.
                        listParameter.Clear()
                    End If
                ElseIf status = MxDrawXLib.MCAD_McUiPrStatus.mcOk Then
                    For Each pParameter As XSymbleParameter In listParameter
                        ' A symbol already in the list sends control back to the prompt, so
                        ' picking the same entity twice adds it only once.
                        If pParameter IsNot Nothing AndAlso uiPrEntity.Entity().handle = pParameter.pEntityHandle Then
                            Continue While
                        End If
                    Next
                    ' A Nothing result from GetXSymbleParameter is what triggers the message
                    ' below.
                    Dim pNewParameter As XSymbleParameter = pFunction.GetXSymbleParameter(uiPrEntity.Entity())
                    If pNewParameter IsNot Nothing Then
                        listParameter.Add(pNewParameter)
                    Else
                        MsgBox("<selected entity is not a symbol>", MsgBoxStyle.OkOnly, "<message title>")
                    End If
                End If
            End While
        End Sub

        Public Overrides Function GetName() As String
            Return "<Merge command name>"
        End Function

    End Class

    ''' <summary>
    ''' Moves every entity of the drawing region found at the picked base point by the vector from
    ''' the base point to the target point. It then clears that region's border overlay error.
    ''' </summary>
    Public Class MoveBase
        Inherits ExcuteSingleCmdBase

        Public Sub New()
        End Sub

        ''' <summary>
        ''' inObjs(0) is the drawing control and inObjs(1) an optional toolbar button. The button is
        ''' set at the start and reset on every exit path, including each early return.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            Dim pCadObj As AxMxDrawXLib.AxMxDrawX = CType(inObjs(0), AxMxDrawXLib.AxMxDrawX)
            Dim m_BtnCall As DevExpress.XtraBars.BarButtonItem = Nothing
            If inObjs(1) IsNot Nothing Then m_BtnCall = CType(inObjs(1), DevExpress.XtraBars.BarButtonItem)
            GeneralFunction.SetButton(m_BtnCall, True)
            Dim pUtility As MxDrawXLib.MxDrawUtility = New MxDrawXLib.MxDrawUtility
            m_UiM.GuidanceTool.SetInfo("<pick the base point>")
            Dim startPt As MxDrawXLib.MxDrawPoint = pUtility.GetPoint(Nothing, "")
            m_UiM.GuidanceTool.SetInfo("<pick the target point>")
            ' Passing startPt ties the target pick to the base point. If either pick returns
            ' Nothing, the command ends without moving anything.
            Dim endPt As MxDrawXLib.MxDrawPoint = pUtility.GetPoint(startPt, "")

            If startPt Is Nothing OrElse endPt Is Nothing Then
                GeneralFunction.SetButton(m_BtnCall, False)
                Return
            End If

            pCadObj.ClearCurrentSelect()
            Dim layerManager As New RenraRio.LayerManager(pCadObj)
            Dim visibleLayers As List(Of String) = layerManager.GetCurrentFloorVisibleLayer()
            ' Entities within 10.0 of the base point are searched for one on a region marker
            ' layer.
            Dim pointEntities As List(Of MxDrawXLib.MxDrawEntity) = GraphicFilter.GetEntityOfPoint(startPt, 10.0, Nothing, Nothing, False)
            If pointEntities Is Nothing Then
                GeneralFunction.SetButton(m_BtnCall, False)
                Return
            End If

            Dim regionName As String = Nothing
            For Each pEntity As MxDrawXLib.MxDrawEntity In pointEntities
                ' The region name is the layer text before the first underscore; for example, a
                ' layer R2_ followed by the tag gives R2. If several entities match, the last one
                ' wins.
                If pEntity.Layer.Contains("<region layer tag>") Then
                    regionName = pEntity.Layer.Split(New Char() {"_"c})(0)
                End If
            Next
            If regionName Is Nothing Then
                GeneralFunction.SetButton(m_BtnCall, False)
                Return
            End If

            ' A name that is not in DrawingRegionDic ends the command without moving anything.
            If Not layerManager.DrawingRegionDic.ContainsKey(regionName) Then
                GeneralFunction.SetButton(m_BtnCall, False)
                Return
            End If

            Dim pRegion As RenraRio.DrawingRegion = layerManager.DrawingRegionDic(regionName)
            ' The region's ToStr text is used as the filter that selects all of the region's
            ' entities.
            Dim regionEntities As List(Of MxDrawXLib.MxDrawEntity) = GraphicFilter.GetAllEntity1(pRegion.ToStr(), Nothing, Nothing)
            If regionEntities Is Nothing Then
                GeneralFunction.SetButton(m_BtnCall, False)
                Return
            End If

            ' The resbuf carries every region entity id followed by the base point and then the
            ' target point, in that order, as the arguments of the move command.
            Dim param As MxDrawXLib.MxDrawResbuf = New MxDrawXLib.MxDrawResbuf
            For Each pEntity As MxDrawXLib.MxDrawEntity In regionEntities
                param.AddObjectId(pEntity.ObjectID)
            Next
            param.AddPoint(startPt)
            param.AddPoint(endPt)
            pCadObj.SendStringToExecuteFun("<move command>", param)
            ' The border is looked up by the region's Id converted to Integer, and its overlay
            ' error message is cleared once the move has been sent.
            Dim pBorder As RenraRio.DB.Border = m_DbM.ProjectDb.GetBorder(CInt(pRegion.Id))
            pBorder.OverlayErrorMsg = Nothing
            GeneralFunction.SetButton(m_BtnCall, False)
        End Sub

        Public Overrides Function GetName() As String
            Return "<MoveBase command name>"
        End Function

    End Class

    Partial Private Class CopyFun
        Inherits ExcuteSingleCmdBase


        ''' <summary>
        ''' ConstructBlock starts as an empty block reference. It is replaced by one built from the
        ''' selection once the base point is picked.
        ''' </summary>
        Public Sub New()
            Me.ConstructBlock = New MxDrawXLib.MxDrawBlockReference
        End Sub

        ''' <summary>
        ''' Repeats select, base point and destination point until the user cancels. inObjs(0) is
        ''' the drawing control and inObjs(1) the toolbar button. The field Me.basePt tracks which
        ''' of the two clicks comes next; it is separate from the local basePt prompt object.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            Dim m_BtnCall As DevExpress.XtraBars.BarButtonItem = inObjs(1)
            GeneralFunction.SetButton(m_BtnCall, True)

            Dim pCadObj As AxMxDrawXLib.AxMxDrawX = CType(inObjs(0), AxMxDrawXLib.AxMxDrawX)
            ' Dynamic drawing is started once, before any copy in this run.
            Me.StartDynDraw()

            While (1)
                '启动选择集，可以源图元
                m_UiM.GuidanceTool.SetInfo("复制:请选择要复制的图元")
                Dim pSelectionSet As MxDrawXLib.MxDrawSelectionSet = New MxDrawXLib.MxDrawSelectionSet
                ' An existing selection is used as it is; the user is prompted to select only when
                ' nothing is already selected.
                pSelectionSet.CurrentSelect(Nothing)
                If (pSelectionSet.Count() = 0) Then

                    pSelectionSet.Select(MxDrawXLib.MCAD_McSelect.mcSelectionSetUserSelect, Nothing, Nothing, Nothing)
                    ' The exit state tells why selection ended. A custom, invalid, empty or reset
                    ' state ends the whole command and resets the button.
                    Dim eState As MxExitState = MxCustomMethod.GetExitCommandState(pCadObj)
                    If eState = MxExitState.EntSel_IsCustom OrElse eState = MxExitState.EntSel_IsInvalid OrElse _
                        eState = MxExitState.EntSel_IsNothing OrElse eState = MxExitState.ResetCmd Then
                        m_DbM.RaiseAddInstanceEnd(Me, New RenraRio.CxEvent.AddInstanceEndEventArgs())
                        GeneralFunction.SetButton(m_BtnCall, False)
                        Return

                    End If


                End If

                ' An empty selection after the prompt starts the selection step over.
                If pSelectionSet Is Nothing OrElse pSelectionSet.Count() = 0 Then
                    Continue While
                End If

                Dim m_ListEntity As New List(Of MxDrawXLib.MxDrawEntity)
                For i As Integer = 0 To pSelectionSet.Count() - 1

                    ' Only items that are MxDrawEntity are kept for copying.
                    If TypeOf pSelectionSet.Item(i) Is MxDrawXLib.MxDrawEntity Then
                        Dim pFlagEntity As MxDrawXLib.MxDrawEntity = pSelectionSet.Item(i)
                        m_ListEntity.Add(pFlagEntity)
                    End If
                Next
                Dim basePt As MxDrawXLib.MxDrawUiPrPoint = New MxDrawXLib.MxDrawUiPrPointClass()
                basePt.DynamicInputType = CType(4, MxDrawXLib.MCAD_DynamicInputType)
                basePt.InitUserDraw("")
                While (1)


                    ' Me.basePt is Nothing before the first click of each copy, which picks the
                    ' base point; the second click picks the destination.
                    If Me.basePt Is Nothing Then
                        m_UiM.GuidanceTool.SetInfo("单击需要复制的基点")
                    Else
                        m_UiM.GuidanceTool.SetInfo("单击复制后的新基点")
                    End If

                    Dim status As MxDrawXLib.MCAD_McUiPrStatus = basePt.go()
                    If status = MxDrawXLib.MCAD_McUiPrStatus.mcCanel Then
                        m_DbM.RaiseAddInstanceEnd(Me, New RenraRio.CxEvent.AddInstanceEndEventArgs())
                        GeneralFunction.SetButton(m_BtnCall, False)
                        Return
                    ElseIf status = MxDrawXLib.MCAD_McUiPrStatus.mcOk Then

                        If Me.basePt Is Nothing Then
                            Me.basePt = basePt.value()
                            ' A VB array bound is the upper index, so Count - 1 gives exactly
                            ' Count slots, one per selected entity.
                            Dim noSelectionEntities() As MxDrawXLib.MxDrawEntity = New MxDrawXLib.MxDrawEntity((m_ListEntity.Count - 1)) {}
                            For i As Integer = 0 To m_ListEntity.Count - 1
                                noSelectionEntities(i) = m_ListEntity(i)
                            Next

                            ' The block built from the selected entities at the base point is
                            ' stored in ConstructBlock.
                            Me.ConstructBlock = GraphicConstruct.ConstructBlockReference(pCadObj, noSelectionEntities, Me.basePt, "", False, False)

                        Else
                            Dim basePt1 As MxDrawXLib.MxDrawPoint = basePt.value()

                            For Each pEntity In m_ListEntity
                                ' copyEntity refers to the same entity as pEntity. CopyComponent
                                ' is called on it before the entity is moved by the vector from
                                ' the stored base point to the clicked point.
                                Dim copyEntity As MxDrawXLib.MxDrawEntity = pEntity
                                RenraRio.XComponentParam.CopyComponent(copyEntity)
                                pEntity.Move(Me.basePt, basePt1)

                            Next
                            ' Resetting the field and the selection and then leaving the inner
                            ' loop returns to the selection step, so another copy can start.
                            Me.basePt = Nothing
                            pCadObj.ClearCurrentSelect()
                            Exit While
                        End If
                    End If
                End While

            End While

        End Sub

    End Class


End Class
End Namespace
