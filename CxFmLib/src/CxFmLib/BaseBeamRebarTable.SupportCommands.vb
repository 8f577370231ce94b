' Three interactive commands keep track of the supports that split a foundation beam into spans.
' CheckZZ has the user pick one main beam and then pick supports one at a time. A picked support
' is either bound to a free span end or inserted as a new span boundary where it crosses the beam.
' A picked bare support line is instead removed by merging spans. DeleteZZ removes window-selected
' support lines from whichever beam on the active floor references them, and RefreshZz regenerates
' supports and rebar for selected beams; each tints its button while running and repeats until
' cancel or an empty selection.
Imports System.Text
Imports RaldaZa.MxBase
Imports BelneVia.Command
Imports CxFmCommon.Toolbar
Imports RenraRio
Imports RenraRio.XDbInstance
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList
Imports MxDrawXLib
Namespace CxFmLib
Partial Public Class BaseBeamRebarTable
    Inherits System.Windows.Forms.UserControl

    Partial Private Class CheckZZ
        Inherits ExcuteSingleSubCmdBase
        ''' <summary>
        ''' inObjs(0) must be the triggering SimpleButton. The pick prompt is created once and
        ''' reused for every pass of the loop below.
        ''' </summary>
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            Dim s As SimpleButton = inObjs(0)
            s.Appearance.BackColor = System.Drawing.Color.LightSteelBlue
            ' Clears any pick-first selection so the first pick starts from a fresh state.
            Call m_DbM.CptCadObj.ClearCurrentSelect()
            Dim Pr As MxDrawXLib.MxDrawUiPrEntity
            Pr = New MxDrawXLib.MxDrawUiPrEntityClass()
            ' checkList only receives an entry while it is empty, so it holds at most one item,
            ' and index 0 is the main beam for the rest of the command. The two highlight lists
            ' record every support and support marker that gets lit, so that cancelling can switch
            ' them all off.
            Dim checkList As List(Of CheckData) = New List(Of CheckData)
            Dim highlightEList As List(Of MxDrawEntity) = New List(Of MxDrawEntity)
            Dim highlightZzEList As List(Of MxDrawEntity) = New List(Of MxDrawEntity)
            m_UiM.GuidanceTool.SetInfo("选择需要检查的主体构件：")
            ' One pick per pass. Cancelling the pick is the only way out; any other status just
            ' repeats the loop.
            While 1
                Dim res As MxDrawXLib.MCAD_McUiPrStatus = Pr.go()
                ' On cancel, every highlight this command turned on is undone, the button tint is
                ' cleared, and the command ends.
                If res = MxDrawXLib.MCAD_McUiPrStatus.mcCanel Then
                    Dim ck As CheckData
                    For Each ck In checkList
                        ck.pEntity.Highlight(False)
                    Next

                    Dim ent As MxDrawEntity
                    For Each ent In highlightEList
                        ent.Highlight(False)
                    Next

                    Dim ent2 As MxDrawEntity
                    For Each ent2 In highlightZzEList
                        ent2.Highlight(False)
                    Next

                    s.Appearance.BackColor = System.Drawing.Color.FromArgb(0, 0, 0, 0)
                    Return
                End If

                If res = MxDrawXLib.MCAD_McUiPrStatus.mcOk Then

                    Dim ent As MxDrawEntity = Pr.Entity
                    ' The first accepted pick must resolve to a foundation-beam instance. Anything
                    ' else is ignored, and the prompt stays on the main-member step.
                    If checkList.Count = 0 Then
                        If TypeOf ent Is MxDrawCustomEntity Then
                            Dim customEnt As MxDrawCustomEntity = ent
                            Dim xBaseEnt As XInstance = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, ent)
                            If xBaseEnt IsNot Nothing Then
                                If TypeOf xBaseEnt Is XInstanceBaseBeam Then
                                    Dim ck As New CheckData()
                                    ck.pEntity = ent
                                    ck.pXInstanceBaseBeam = xBaseEnt
                                    ' Erasing and redrawing regenerates the beam's rebar from its
                                    ' current spans before any support editing begins.
                                    ck.pXInstanceBaseBeam.EraseBeamRebar()
                                    ck.pXInstanceBaseBeam.DrawBeamRebar()

                                    checkList.Add(ck)
                                    ent.Highlight(True)
                                    m_UiM.GuidanceTool.SetInfo("选择需要检查的支座：")
                                End If
                            End If
                        End If
                    Else
                        Dim supportBaseEnt As XInstance
                        If TypeOf ent Is MxDrawCustomEntity Then
                            ' Picking the main beam again is skipped without a message.
                            If ent.handle = checkList(0).pEntity.handle Then
                                Continue While
                            End If
                            Dim customEnt As MxDrawCustomEntity = ent
                            ' If no instance can be built from the pick, the Else branch further
                            ' down treats it as a bare support-line entity to be removed.
                            supportBaseEnt = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, ent)
                            If supportBaseEnt IsNot Nothing Then
                                Dim isSupport As Boolean = False
                                Dim locationLine As MxDrawXLib.MxDrawPolyline = New MxDrawXLib.MxDrawPolylineClass()
                                ' Only beams and core walls supply a location line. Columns and
                                ' independent foundations keep the empty polyline created above.
                                If TypeOf supportBaseEnt Is XInstanceBaseBeam Then
                                    Dim supportBeam As XInstanceBaseBeam = supportBaseEnt
                                    locationLine = supportBeam.GetLocationCuve()
                                    ' Collapses colinear vertices of the beam's location line
                                    ' (argument 1) before it is used for the crossing
                                    ' intersection.
                                    locationLine = MxMath.PolylineUtil.MergeColinearPoint(locationLine, 1)
                                    isSupport = True
                                ElseIf TypeOf supportBaseEnt Is XInstanceColumn Then
                                    isSupport = True
                                ElseIf TypeOf supportBaseEnt Is XInstanceIndependentFoundation Then
                                    isSupport = True
                                ElseIf TypeOf supportBaseEnt Is XInstanceCoreWall Then
                                    Dim coreWall As XInstanceCoreWall = supportBaseEnt
                                    locationLine = coreWall.GetLocationCuve()
                                    isSupport = True
                                End If

                                If isSupport Then
                                    Dim ck As CheckData = checkList(0)
                                    Dim spanList As List(Of XInstanceBaseBeamSpan) = ck.pXInstanceBaseBeam.GetSpans()
                                    ' nowM is the 1-based position of the current span. It is the
                                    ' index passed to InsertSpan.
                                    Dim nowM As Integer = 0
                                    Dim isDo As Boolean = False
                                    ' The support outline is scaled (argument 5), and the
                                    ' containment tests also pass 300, so the matching region is
                                    ' wider than the bare outline.
                                    Dim scaleChsth As MxDrawXLib.MxDrawPolyline = MxMath.PolylineUtil.ScalePolyline(supportBaseEnt.GetGeometry, 5)
                                    Dim sp As XInstanceBaseBeamSpan
                                    For Each sp In spanList
                                        nowM += 1
                                        ' A span whose start lies in the region is bound only if
                                        ' its start handle is still empty. If the start is already
                                        ' bound, that span is left alone: its end and the crossing
                                        ' cases are not tried.
                                        If MxMath.PolylineUtil.IsPointInPolygon2(sp.StartPt, scaleChsth, 300) Then
                                            If sp.StartSupportHandle = "" Then
                                                ent.Highlight(True)
                                                highlightEList.Add(ent)
                                                ' Storing the support handle on the span and then
                                                ' redrawing the span's rebar makes the new support
                                                ' take effect in the drawing. The first successful
                                                ' binding ends the span scan.
                                                sp.StartSupportHandle = ent.handle
                                                sp.EraseSpanRebar()
                                                sp.DrawSpanRebar()

                                                ' The support marker drawn at the span start is
                                                ' highlighted and recorded so that cancel can
                                                ' unlight it.
                                                Dim ent2 As MxDrawEntity = sp.DrawStartZZEntity
                                                If ent2 IsNot Nothing Then
                                                    ent2.Highlight(True)
                                                    highlightZzEList.Add(ent2)
                                                End If

                                                ck.pXInstanceBaseBeam.SetErrStr(True)
                                                ck.pEntity.Highlight(True)
                                                isDo = True
                                                Exit For
                                            End If
                                        ElseIf MxMath.PolylineUtil.IsPointInPolygon2(sp.EndPt, scaleChsth, 300) Then
                                            If sp.EndSupportHandle = "" Then
                                                ent.Highlight(True)
                                                highlightEList.Add(ent)
                                                sp.EndSupportHandle = ent.handle
                                                sp.EraseSpanRebar()
                                                sp.DrawSpanRebar()

                                                Dim ent2 As MxDrawEntity = sp.DrawEndZZEntity
                                                If ent2 IsNot Nothing Then
                                                    ent2.Highlight(True)
                                                    highlightZzEList.Add(ent2)
                                                End If

                                                ck.pXInstanceBaseBeam.SetErrStr(True)
                                                ck.pEntity.Highlight(True)
                                                isDo = True
                                                Exit For
                                            End If
                                        Else

                                            ' Neither span endpoint is in the region, so the
                                            ' support can only cross the span's interior. The
                                            ' support's component type decides how the split point
                                            ' is found.
                                            Select Case supportBaseEnt.ComponentType
                                                Case "XXLT::基础梁", "相交支座点", "XJ::独立基础条"
                                                    ' For beam-like supports, the outline must cut the
                                                    ' main beam's geometry at least twice, meaning the
                                                    ' support really straddles the beam. The split point
                                                    ' is then where the support's location line,
                                                    ' extended, meets this span's centreline, and
                                                    ' exactly one such point is required.
                                                    Dim endPoints As MxDrawXLib.MxDrawPoints = scaleChsth.IntersectWith(ck.pXInstanceBaseBeam.GetGeometry, MxDrawXLib.MCAD_McExtendOption.mcExtendNone)
                                                    If endPoints IsNot Nothing AndAlso endPoints.Count > 1 Then
                                                        Dim spPoint As MxDrawXLib.MxDrawPoints

                                                        spPoint = locationLine.IntersectWith(sp.GetLocationCuve(), MxDrawXLib.MCAD_McExtendOption.mcExtendThisEntity)
                                                        If spPoint IsNot Nothing AndAlso spPoint.Count = 1 Then
                                                            ent.Highlight(True)
                                                            highlightEList.Add(ent)
                                                            ' Splits the span at the found point and gives the
                                                            ' new boundary this support's handle. No Exit For
                                                            ' follows, so the remaining spans are still tested
                                                            ' against the same support.
                                                            Dim newSp As XInstanceBaseBeamSpan = ck.pXInstanceBaseBeam.InsertSpan(nowM, spPoint.Item(0), ent.handle)
                                                            If Not newSp Is Nothing Then
                                                                Dim ent2 As MxDrawEntity = newSp.DrawStartZZEntity
                                                                If ent2 IsNot Nothing Then
                                                                    ent2.Highlight(True)
                                                                    highlightZzEList.Add(ent2)
                                                                End If
                                                            End If
                                                            ck.pEntity.Highlight(True)
                                                            isDo = True
                                                        End If
                                                    End If
                                                Case "支座线", "相交支座线"
                                                    ' For support lines, the outline must cut this
                                                    ' span's own centreline at least twice.
                                                    Dim endPoints As MxDrawXLib.MxDrawPoints = scaleChsth.IntersectWith(sp.GetLocationCuve(), MxDrawXLib.MCAD_McExtendOption.mcExtendNone)
                                                    If endPoints IsNot Nothing AndAlso endPoints.Count > 1 Then
                                                        ent.Highlight(True)
                                                        highlightEList.Add(ent)
                                                        Dim p As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass()
                                                        ' A straight span (bulge 0) is split at the midpoint
                                                        ' of the two intersections furthest apart. For
                                                        ' example, crossings at x=100 and x=400 along the
                                                        ' span give a split at x=250. A curved span uses the
                                                        ' first intersection.
                                                        If sp.Bulge = 0 Then
                                                            Dim points(endPoints.Count - 1) As MxDrawXLib.MxDrawPoint
                                                            Dim iP As Integer
                                                            For iP = 0 To endPoints.Count - 1
                                                                points(iP) = endPoints.Item(iP)
                                                            Next
                                                            Dim ps As MxDrawXLib.MxDrawPoints = MxMath.GeometryMath.GetMaxLenTwoPoint(points)
                                                            p = MxMath.GeometryMath.GetCenterPoint(ps.Item(0), ps.Item(1))
                                                        Else
                                                            p = endPoints.Item(0)
                                                        End If

                                                        Dim newSp As XInstanceBaseBeamSpan = ck.pXInstanceBaseBeam.InsertSpan(nowM, p, ent.handle)
                                                        If Not newSp Is Nothing Then
                                                            Dim ent2 As MxDrawEntity = newSp.DrawStartZZEntity
                                                            If ent2 IsNot Nothing Then
                                                                ent2.Highlight(True)
                                                                highlightZzEList.Add(ent2)
                                                            End If
                                                        End If
                                                        ck.pEntity.Highlight(True)
                                                        isDo = True
                                                    End If
                                            End Select

                                        End If

                                    Next
                                    ' Shown when no span was bound or split by this support.
                                    If isDo = False Then
                                        MsgBox("当前选中支座不在该构件选中支座位置。", MsgBoxStyle.OkOnly, "提示")
                                    End If
                                Else
                                    ' Shown when the picked instance is not a beam, column,
                                    ' independent foundation or core wall.
                                    MsgBox("当前选中的单个图元不支持绘制类型。", MsgBoxStyle.OkOnly, "提示")
                                End If
                            Else
                                ' Support-line removal: the picked entity's handle is matched
                                ' against the start and end support handles stored on each span's
                                ' entity, and the first match is handled.
                                Select Case customEnt.GetString("ComponentType")
                                    Case "支座线", "相交支座线"
                                        Dim ck As CheckData = checkList(0)

                                        Dim spanList As List(Of XInstanceBaseBeamSpan) = ck.pXInstanceBaseBeam.GetSpans()
                                        Dim nowM As Integer = 0
                                        For Each sp As XInstanceBaseBeamSpan In spanList
                                            nowM += 1

                                            Dim startZz As MxDrawCustomEntity = sp.GetEntity
                                            Dim startHandle As String = startZz.GetString("StartSupportHandle")
                                            Dim endHandle As String = startZz.GetString("EndSupportHandle")

                                            If startHandle = customEnt.handle Then
                                                ' A support at the start of the first span is the
                                                ' beam's outer end. There, only its marker is erased
                                                ' and the span's rebar is reasserted. An inner
                                                ' support is removed by clearing the handle and
                                                ' merging this span into the previous one.
                                                If nowM = 1 Then
                                                    ck.pXInstanceBaseBeam.EraseZZ(True, nowM)
                                                    ck.pXInstanceBaseBeam.SetErrStr(True)
                                                    sp.AsserSpanRebar(1)
                                                Else
                                                    sp.StartSupportHandle = ""
                                                    ck.pXInstanceBaseBeam.MergeSpan(nowM - 1, nowM)
                                                End If
                                                ck.pEntity.Highlight(True)
                                                Exit For
                                            ElseIf endHandle = customEnt.handle Then
                                                ' Mirror of the start case. The end of the last span
                                                ' only loses its marker, while an inner end merges
                                                ' this span with the next.
                                                If nowM = spanList.Count Then
                                                    ck.pXInstanceBaseBeam.EraseZZ(False, nowM)
                                                    ck.pXInstanceBaseBeam.SetErrStr(True)
                                                    sp.AsserSpanRebar(spanList.Count)
                                                Else
                                                    sp.EndSupportHandle = ""
                                                    ck.pXInstanceBaseBeam.MergeSpan(nowM, nowM + 1)
                                                End If
                                                ck.pEntity.Highlight(True)
                                                Exit For
                                            End If
                                        Next

                                End Select
                            End If
                        End If
                    End If
                End If
                ' The button tint is cleared after every pick, even though the loop keeps running
                ' until cancel.
                s.Appearance.BackColor = System.Drawing.Color.FromArgb(0, 0, 0, 0)

            End While
        End Sub
    End Class

    Private Class DeleteZZ
        Inherits ExcuteSingleSubCmdBase

        Public Sub New(parentExcute As IExcuteCommand)
            MyBase.New(parentExcute, False)
        End Sub

        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            Dim s As SimpleButton = inObjs(0)
            s.Appearance.BackColor = System.Drawing.Color.LightSteelBlue
            Dim Pr As MxDrawXLib.MxDrawUiPrEntity
            Pr = New MxDrawXLib.MxDrawUiPrEntityClass()

            ' Candidate owners of the supports are gathered once per command run. They are all
            ' foundation beams and foundation strips on the active floor, and a Nothing result for
            ' either type is skipped.
            Dim searchObj As List(Of XInstance) = New List(Of XInstance)
            Dim searchBaseBeam As List(Of XInstance) = m_DbM.MxDraw.GetXInstace("XXLT::基础梁", m_UiM.ActivityFloor)
            If searchBaseBeam IsNot Nothing Then
                searchObj.AddRange(searchBaseBeam)
            End If
            Dim searchFoundationStrip As List(Of XInstance) = m_DbM.MxDraw.GetXInstace("XJ::独立基础条", m_UiM.ActivityFloor)
            If searchFoundationStrip IsNot Nothing Then
                searchObj.AddRange(searchFoundationStrip)
            End If
' Target of the GoTo at the end. Each pass asks for a new window selection, so the command repeats
' until an empty selection ends it.
XiuGaiTAG:
            m_UiM.GuidanceTool.SetInfo("选择需要删除的支座：")
            ' Clears the pick-first selection so Select always prompts the user.
            m_DbM.CptCadObj.ClearCurrentSelect()
            Dim selectSet As MxDrawXLib.MxDrawSelectionSet = New MxDrawSelectionSet()
            selectSet.Select()
            If (selectSet.Count = 0) Then
                s.Appearance.BackColor = System.Drawing.Color.FromArgb(0, 0, 0, 0)
                Return
            End If
            Dim searchZZList As List(Of MxDrawCustomEntity) = New List(Of MxDrawCustomEntity)
            Dim ik As Integer
            ' Only custom entities whose component type is one of the two support-line types are
            ' kept for removal.
            For ik = 0 To selectSet.Count - 1
                Dim entc As MxDrawEntity = selectSet.Item(ik)
                If TypeOf entc Is MxDrawCustomEntity Then
                    Dim cEntc As MxDrawCustomEntity = entc
                    Select Case cEntc.GetString("ComponentType")
                        Case "支座线", "相交支座线"
                            searchZZList.Add(cEntc)
                    End Select
                End If
            Next
            If searchZZList.Count > 0 Then
                m_UiM.GuidanceTool.SetInfo("删除支座将合并所处的跨，则跨内配筋被删除。")
                ' Answering No changes nothing, and the command returns to selection.
                If (System.Windows.Forms.MessageBox.Show(m_UiM.MainForm, "选中的图元中包含跨支座，是否删除包含的支座？", "提示", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Exclamation) = System.Windows.Forms.DialogResult.Yes) Then
                    Dim iz As Integer = 0
                    ' iz walks searchZZList. A support that is found and handled is removed from
                    ' the list, and GoTo OKTAG skips the increment, so the item that shifted into
                    ' position iz is processed next. For example, with three lines where the first
                    ' is found, the list shrinks to two and iz stays 0. A line that no beam
                    ' references is passed over by iz += 1.
                    Do While (1)
                        If iz > searchZZList.Count - 1 Then
                            Exit Do
                        End If

                        Dim earasCe As MxDrawCustomEntity = searchZZList(iz)
                        ' Each support is looked up across all candidate owners in turn and,
                        ' within each owner, across its spans. The first matching handle wins and
                        ' ends the search for that support.
                        For Each bb As XInstanceBaseBeam In searchObj
                            Dim ckBaseBeaenvm As XInstanceBaseBeam = bb
                            ' Spans are re-read for every owner on every lookup, so merges made
                            ' while removing earlier supports are already reflected.
                            Dim spanList As List(Of XInstanceBaseBeamSpan) = ckBaseBeaenvm.GetSpans()
                            Dim nowM As Integer = 0

                            Dim sp As XInstanceBaseBeamSpan
                            For Each sp In spanList
                                nowM += 1

                                Dim startZz As MxDrawCustomEntity = sp.GetEntity
                                Dim startHandle As String = startZz.GetString("StartSupportHandle")
                                Dim endHandle As String = startZz.GetString("EndSupportHandle")

                                ' Same rule as in CheckZZ. An outer end of the beam only loses its
                                ' marker and has its rebar reasserted, while an inner support is
                                ' removed by merging the two adjacent spans.
                                If startHandle = earasCe.handle Then
                                    If nowM = 1 Then
                                        ckBaseBeaenvm.EraseZZ(True, nowM)
                                        ckBaseBeaenvm.SetErrStr(True)
                                        sp.AsserSpanRebar(1)
                                    Else
                                        sp.StartSupportHandle = ""
                                        ckBaseBeaenvm.MergeSpan(nowM - 1, nowM)
                                    End If
                                    searchZZList.RemoveAt(iz)

                                    GoTo OKTAG
                                ElseIf endHandle = earasCe.handle Then
                                    If nowM = spanList.Count Then
                                        ckBaseBeaenvm.EraseZZ(False, nowM)
                                        ckBaseBeaenvm.SetErrStr(True)
                                        sp.AsserSpanRebar(spanList.Count)
                                    Else
                                        sp.EndSupportHandle = ""
                                        ckBaseBeaenvm.MergeSpan(nowM, nowM + 1)
                                    End If
                                    searchZZList.RemoveAt(iz)

                                    GoTo OKTAG
                                End If
                            Next
                        Next
                        iz += 1
OKTAG:
                    Loop
                End If

            Else
                ' Reached when the selection contains no support line. The current guidance text
                ' is prefixed to the message.
                MsgBox(m_UiM.GuidanceTool.CurrentInfo & "至少选中一个构件。", MsgBoxStyle.OkOnly, "提示")
            End If
            ' Loops back for another selection whatever the outcome.
            GoTo XiuGaiTAG
        End Sub
    End Class

    Private Class RefreshZz
        Inherits ExcuteSingleSubCmdBase

        Public Sub New(parentExcute As IExcuteCommand)
            MyBase.New(parentExcute, False)
        End Sub
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            Dim s As SimpleButton = inObjs(0)
            s.Appearance.BackColor = System.Drawing.Color.LightSteelBlue
            Dim Pr As MxDrawXLib.MxDrawUiPrEntity
            Pr = New MxDrawXLib.MxDrawUiPrEntityClass()
XiuGaiTAGRe:
            m_UiM.GuidanceTool.SetInfo("选择需要更新的支座或支座线：")
            Dim selectSet As MxDrawSelectionSet = New MxDrawSelectionSet()
            ' An existing pick-first selection is used if there is one; otherwise the user is
            ' prompted to select. Either way, an empty result ends the command.
            selectSet.CurrentSelect()
            If selectSet.Count = 0 Then
                selectSet.Select()
                If (selectSet.Count = 0) Then
                    s.Appearance.BackColor = System.Drawing.Color.FromArgb(0, 0, 0, 0)
                    Return
                End If
            End If

            ' Only selected custom entities that resolve to foundation-beam instances are
            ' refreshed; anything else in the selection is ignored.
            Dim carchmPr As List(Of XInstanceBaseBeam) = New List(Of XInstanceBaseBeam)
            Dim i As Integer = 0
            For i = 0 To selectSet.Count - 1
                Dim tem As MxDrawEntity = selectSet.Item(i)
                If TypeOf tem Is MxDrawCustomEntity Then
                    Dim xEn As XInstance = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, tem)
                    If TypeOf xEn Is XInstanceBaseBeam Then
                        carchmPr.Add(xEn)
                    End If
                End If
            Next

            If carchmPr.Count > 0 Then

                For Each bbenInto As XInstanceBaseBeam In carchmPr
                    ' Rebar is erased before RefreshZzFun runs and redrawn after it, so the drawn
                    ' rebar follows the regenerated supports.
                    bbenInto.EraseBeamRebar()

                    Call CustomRebarFun.RefreshZzFun(bbenInto, True, False)

                    bbenInto.DrawBeamRebar()
                Next
                ' The display is updated once after all beams are processed, and only when at
                ' least one beam was found.
                m_DbM.CptCadObj.UpdateDisplay()
            End If

            ' The next pass starts with CurrentSelect. Without clearing the selection here, the
            ' same selection would be picked up and reprocessed at once instead of prompting, and
            ' the command would never end.
            m_DbM.CptCadObj.ClearCurrentSelect()
            GoTo XiuGaiTAGRe
        End Sub

    End Class

End Class
End Namespace
