' Handles click editing of a column's rebar drawing. A mouse event finds the text or block
' reference under the cursor and opens a dialog to edit its string. The result is written back to
' the rebar model, and the affected entities and labels are redrawn. The update helpers each erase
' a drawn entity by its stored handle, redraw it from currColumnRebar, and can refill the name
' combo boxes. Nested command classes run selection loops that delete rebar or place corner and
' edge rebar on chosen boundaries until an exit state stops them. All of this code works on the
' form's currColumnRebar and reassigns currXSymbleColunm.ColumnRebar after each change.
Imports DevExpress.XtraBars
Imports Lordavio.Draw.Document.Rebar.Bulk.ColumnBulkSample
Imports RenraRio.Rebar.View
Imports MxBase
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath
Imports BelneVia.Command
Imports CxDrawingManage.BulkSampleCustom

Partial Public Class RebarEdit
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Picks one entity near the clicked point and edits it in place. Text is edited as a label
    ''' string, while a block reference is matched by handle against the hooping list first and then
    ''' the longitudinal list.
    ''' </summary>
    Private Sub AxMxDrawX1_MouseEvent(ByVal sender As System.Object, ByVal e As AxMxDrawXLib._DMxDrawXEvents_MouseEventEvent) Handles AxMxDrawX1.MouseEvent
        ' Only mouse events whose lType is 4 are acted on; every other event type falls through
        ' with no effect.
        If e.lType = 4 Then
            Dim pt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint With {.x = e.dX, .y = e.dY}
            Dim lstEntity As List(Of MxDrawXLib.MxDrawEntity) = GetEntityOfPoint(pt, 6, Nothing, "MxCADTextStyle", False)
            If lstEntity IsNot Nothing AndAlso lstEntity.Count > 0 Then
                ' A one-slot array holds the chosen entity; it stays Nothing when the hits contain
                ' neither text nor block references, and the Sub then returns.
                Dim entitis(0) As MxDrawXLib.MxDrawEntity
                Dim distMin As Double = Double.MaxValue
                For i As Integer = 0 To lstEntity.Count - 1
                    ' Any text hit wins outright, even if block references came earlier in the
                    ' list, because it overwrites the slot and ends the loop.
                    If TypeOf lstEntity(i) Is MxDrawXLib.MxDrawText Then
                        entitis(0) = lstEntity(i)
                        Exit For
                    ElseIf TypeOf lstEntity(i) Is MxDrawXLib.MxDrawBlockReference Then
                        Dim br As MxDrawXLib.MxDrawBlockReference = lstEntity(i)
                        ' Among block references, the one whose insertion position lies closest to
                        ' the click is kept; for example, references at distances 3.0 and 1.5
                        ' leave the one at 1.5.
                        Dim dist As Double = CalcDistance(br.Position, pt, False)
                        If dist < distMin Then
                            distMin = dist
                            entitis(0) = lstEntity(i)
                        End If
                    End If
                Next
                If entitis(0) Is Nothing Then Exit Sub
                If TypeOf entitis(0) Is MxDrawXLib.MxDrawText Then
                    Dim txt As MxDrawXLib.MxDrawText = entitis(0)
                    ' The string is captured before the dialog so UpdataRebarData can compare the
                    ' old value with the edited one.
                    Dim oldStr As String = txt.TextString
                    Dim frm As DataChangeFrm = New DataChangeFrm
                    frm.Text = "数据修改"
                    frm.tbName.Text = oldStr
                    frm.ShowDialog()
                    ' The dialog's text is written back whether or not the user changed it, and
                    ' the model update below always runs.
                    txt.TextString = frm.tbName.Text
                    frm.Dispose()
                    Dim newStr As String = txt.TextString
                    UpdataRebarData(txt, oldStr, newStr)
                    Me.AxMxDrawX1.UpdateDisplay()
                ElseIf TypeOf entitis(0) Is MxDrawXLib.MxDrawBlockReference Then
                    Dim isContant As Boolean = False
                    ' The hooping list is searched first; isContant keeps the longitudinal search
                    ' from running once a hooping match is found.
                    For Each gj As RenraRio.Rebar.HoopingRebar In currColumnRebar.pRebarManage.ListHoopingRebar
                        If gj.gjHandle = entitis(0).handle Then
                            Dim frm As DataChangeFrm = New DataChangeFrm
                            frm.Text = "数据修改"
                            frm.tbName.Text = gj.info
                            frm.ShowDialog()
                            gj.info = frm.tbName.Text
                            frm.Dispose()
                            isContant = True
                            ' Passing True also refreshes the hooping name combo box, so a renamed
                            ' entry becomes selectable.
                            UpdataGjStr(True)
                            Exit For
                        End If
                    Next
                    If isContant = False Then
                        For Each zj As RenraRio.Rebar.LongitudinalRebar In currColumnRebar.pRebarManage.ListLongitudinalRebar
                            If zj.zjHandle = entitis(0).handle Then
                                Dim frm As DataChangeFrm = New DataChangeFrm
                                frm.Text = "数据修改"
                                frm.tbName.Text = zj.info
                                frm.ShowDialog()
                                zj.info = frm.tbName.Text
                                frm.Dispose()
                                isContant = True
                                ' The bar's block is redrawn before its label so the label is
                                ' built from the updated model.
                                UpdataZj(zj)
                                UpdataZjStr(True)
                                Exit For
                            End If
                        Next
                    End If
                    If isContant Then
                        ' The edited rebar is handed back to currXSymbleColunm only when one of
                        ' the two lists contained the clicked handle.
                        currXSymbleColunm.ColumnRebar = currColumnRebar
                        Me.AxMxDrawX1.UpdateDisplay()
                    End If
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Decides what the edited text was by comparing its handle with the three label handles stored
    ''' on currColumnRebar. It then updates that part of the model and redraws it. A handle matching
    ''' none of them leaves the model unchanged.
    ''' </summary>
    Private Sub UpdataRebarData(pText As MxDrawXLib.MxDrawText, oldStr As String, newStr As String)

        If currColumnRebar Is Nothing Then Exit Sub
        If currColumnRebar.pZjStrHandle = pText.handle Then
            ' UpDataZj receives both the old and new strings; afterwards every longitudinal bar is
            ' redrawn, not just one, before the label is rebuilt.
            currColumnRebar.UpDataZj(oldStr, newStr)
            For Each zj As RenraRio.Rebar.LongitudinalRebar In currColumnRebar.pRebarManage.ListLongitudinalRebar
                UpdataZj(zj)
            Next
            UpdataZjStr(True)
            currXSymbleColunm.ColumnRebar = currColumnRebar
        ElseIf currColumnRebar.pGjStrHandle = pText.handle Then
            currColumnRebar.UpDataGj(oldStr, newStr)
            UpdataGjStr(True)
            currXSymbleColunm.ColumnRebar = currColumnRebar
        ElseIf currColumnRebar.pEncryptionAreaHandle = pText.handle Then
            ' Only the new string is passed here, unlike the two branches above.
            currColumnRebar.UpEncryptionArea(newStr)
            UpdataEncryptionArea()
            currXSymbleColunm.ColumnRebar = currColumnRebar
        End If
    End Sub
    ''' <summary>
    ''' Erases the bar's block by its handle and redraws it at the centre point stored on the bar,
    ''' using the current column rebar.
    ''' </summary>
    Private Sub UpdataZj(pZj As RenraRio.Rebar.LongitudinalRebar)
        EraseEntity(pZj.zjHandle)
        Dim pt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint With {.x = pZj.centerPtDx, .y = pZj.centerPtDy}
        BulkSampleCustom.DrawZj(Me.AxMxDrawX1, pt, currColumnRebar, pZj)
    End Sub
    ''' <summary>
    ''' Replaces the longitudinal label text by erasing it and drawing it again. With isNeed True it
    ''' also rebuilds the name combo box. The previous selection is kept if it is still among the
    ''' new names; otherwise the first name is selected.
    ''' </summary>
    Private Sub UpdataZjStr(Optional ByVal isNeed As Boolean = False)
        Dim zjStr As MxDrawXLib.MxDrawText = Me.AxMxDrawX1.HandleToObject(currColumnRebar.pZjStrHandle)
        zjStr.Erase()
        DrawZjStr(currColumnRebar, Me.AxMxDrawX1)
        If isNeed Then
            ' Read before the items are cleared, because clearing the list would otherwise lose
            ' track of which name was chosen.
            Dim oldEditValue = Me.BtnZjName.EditValue
            Me.RepositoryItemComboBox1.Items.Clear()
            Dim lstZjName = currColumnRebar.GetListZjName
            Me.RepositoryItemComboBox1.Items.AddRange(lstZjName)
            If Me.RepositoryItemComboBox1.Items.Contains(oldEditValue) Then
                Me.BtnZjName.EditValue = oldEditValue
            Else
                Me.BtnZjName.EditValue = lstZjName.Item(0)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Does for the hooping label and its combo box what UpdataZjStr does for the longitudinal one.
    ''' A Nothing selection is treated as an empty string before the Contains test.
    ''' </summary>
    Private Sub UpdataGjStr(Optional ByVal isNeed As Boolean = False)
        Dim gjStr As MxDrawXLib.MxDrawText = Me.AxMxDrawX1.HandleToObject(currColumnRebar.pGjStrHandle)
        gjStr.Erase()
        DrawGjStr(currColumnRebar, Me.AxMxDrawX1)
        If isNeed Then
            Dim oldEditValue As String = ""
            If Not Me.BtnGjName.EditValue Is Nothing Then
                oldEditValue = Me.BtnGjName.EditValue
            End If
            Me.RepositoryItemComboBox2.Items.Clear()
            Dim lstGjName = currColumnRebar.GetListGjName
            Me.RepositoryItemComboBox2.Items.AddRange(lstGjName)
            If Me.RepositoryItemComboBox2.Items.Contains(oldEditValue) Then
                Me.BtnGjName.EditValue = oldEditValue
            Else
                Me.BtnGjName.EditValue = lstGjName.Item(0)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Redraws the encryption-area text by erasing the entity at its stored handle and drawing it
    ''' again from currColumnRebar; no combo box is involved.
    ''' </summary>
    Private Sub UpdataEncryptionArea()
        Dim encText As MxDrawXLib.MxDrawText = Me.AxMxDrawX1.HandleToObject(currColumnRebar.pEncryptionAreaHandle)
        encText.Erase()
        DrawEncryptionArea(currColumnRebar, Me.AxMxDrawX1)
    End Sub

    ''' <summary>
    ''' 按钮状态设置
    ''' </summary>
    Private Sub SetButton(ByVal pButtom As BarButtonItem, ByVal IsCheck As Boolean)
        ' A checked button gets a light steel blue background and an unchecked one white; the
        ' commands use this to show which mode is active.
        If IsCheck Then
            pButtom.ItemAppearance.Normal.BackColor = Color.LightSteelBlue
        Else
            pButtom.ItemAppearance.Normal.BackColor = Color.White
        End If

    End Sub

    ''' <summary>
    ''' Starts the DataModify command only when a column rebar is loaded and icmd is set. The form
    ''' is passed as the command argument, the same way CommandRunning in the classes below reads
    ''' the form from inObjs(0).
    ''' </summary>
    Private Sub BtnDataModify_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnDataModify.ItemClick
        If currColumnRebar Is Nothing Then Exit Sub
        If icmd Is Nothing Then Exit Sub
        ExcuteCmdManager.DoCommand(New DataModify(Me.AxMxDrawX1, icmd), Me)
    End Sub
    ''' <summary>
    ''' 删除钢筋
    ''' </summary>
    Private Class DeleteRebar
        Inherits ExcuteSingleSubCmdBase

        ''' <summary>
        ''' The False passed to the base constructor is the same as in the two placement commands;
        ''' only PutOnFreedom passes True.
        ''' </summary>
        Public Sub New(AxMxDrawX1 As AxMxDrawXLib.AxMxDrawX, parentExcute As IExcuteCommand)
            MyBase.New(AxMxDrawX1, parentExcute, False)
        End Sub
        ''' <summary>
        ''' Repeats selection rounds until the exit state reports copy, cancel, move or close. Each
        ''' selected entity is matched against the hooping list and then the longitudinal list,
        ''' erased from the drawing and removed from its list.
        ''' </summary>
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            Dim form As RebarEdit = inObjs(0)
            form.SetButton(form.BtnDeleteRebar, True)
            While True
                form.AxMxDrawX1.ClearCurrentSelect()
                Dim ss As MxDrawXLib.MxDrawSelectionSet = New MxDrawXLib.MxDrawSelectionSetClass
                ss.Select(CType(8, MxDrawXLib.MCAD_McSelect), Nothing, Nothing, Nothing)
                Dim exitState As RaldaZa.MxBase.MxExitState = RaldaZa.MxBase.MxCustomMethod.GetExitCommandState(form.AxMxDrawX1)
                If exitState = RaldaZa.MxBase.MxExitState.Copy OrElse exitState = RaldaZa.MxBase.MxExitState.Cancel OrElse exitState = RaldaZa.MxBase.MxExitState.Move OrElse exitState = RaldaZa.MxBase.MxExitState.Close Then
                    form.SetButton(form.BtnDeleteRebar, False)
                    Exit While
                End If
                ' The selection is copied into a list before any entity is erased, so erasing does
                ' not change the collection being walked.
                Dim lstDeleteRebar As List(Of MxDrawXLib.MxDrawEntity) = New List(Of MxDrawXLib.MxDrawEntity)
                For i As Integer = 0 To ss.Count - 1
                    lstDeleteRebar.Add(ss.Item(i))
                Next
                For Each ent As MxDrawXLib.MxDrawEntity In lstDeleteRebar
                    Dim hasDo As Boolean = False
                    For i = 0 To form.currColumnRebar.pRebarManage.ListHoopingRebar.Count - 1
                        Dim gj = form.currColumnRebar.pRebarManage.ListHoopingRebar(i)
                        If gj.gjHandle = ent.handle Then
                            form.EraseEntity(gj.gjHandle)
                            ' Exit For follows right after Remove, so the index loop never
                            ' continues over the shortened list.
                            form.currColumnRebar.pRebarManage.ListHoopingRebar.Remove(gj)
                            form.currXSymbleColunm.ColumnRebar = form.currColumnRebar
                            hasDo = True
                            Exit For
                        End If
                    Next
                    If hasDo = False Then
                        For i = 0 To form.currColumnRebar.pRebarManage.ListLongitudinalRebar.Count - 1
                            Dim zj = form.currColumnRebar.pRebarManage.ListLongitudinalRebar(i)
                            If zj.zjHandle = ent.handle Then
                                form.EraseEntity(zj.zjHandle)
                                form.currColumnRebar.pRebarManage.ListLongitudinalRebar.Remove(zj)
                                form.currXSymbleColunm.ColumnRebar = form.currColumnRebar
                                Exit For
                            End If
                        Next
                    End If
                Next
                ' Labels are redrawn without the True flag, so the name combo boxes keep their
                ' current items after deletion.
                form.UpdataZjStr()
                form.UpdataGjStr()
                form.AxMxDrawX1.UpdateDisplay()
            End While

        End Sub
    End Class
    ''' <summary>
    ''' 放置角筋
    ''' </summary>
    Private Class PutOnJj
        Inherits ExcuteSingleSubCmdBase
        Public Sub New(AxMxDrawX1 As AxMxDrawXLib.AxMxDrawX, parentExcute As IExcuteCommand)
            MyBase.New(AxMxDrawX1, parentExcute, False)
        End Sub
        ''' <summary>
        ''' Places corner rebar on each selected boundary that matches a Bhc handle in the model.
        ''' DrawZj is called with 0 and 1, the two ends of the range that PutOnBj spaces its bars
        ''' across. Cancel ends the loop only when nothing was selected, so a cancel with a live
        ''' selection still places bars.
        ''' </summary>
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            Dim form As RebarEdit = inObjs(0)
            form.SetButton(form.BtnPutJj, True)
            While True
                form.AxMxDrawX1.ClearCurrentSelect()
                Dim ss As MxDrawXLib.MxDrawSelectionSet = New MxDrawXLib.MxDrawSelectionSetClass
                ss.Select(CType(30, MxDrawXLib.MCAD_McSelect), Nothing, Nothing, Nothing)
                Dim exitState As RaldaZa.MxBase.MxExitState = RaldaZa.MxBase.MxCustomMethod.GetExitCommandState(form.AxMxDrawX1)
                If exitState = RaldaZa.MxBase.MxExitState.Copy OrElse exitState = RaldaZa.MxBase.MxExitState.Move OrElse exitState = RaldaZa.MxBase.MxExitState.Close Then
                    form.SetButton(form.BtnPutJj, False)
                    Exit While
                End If
                If exitState = RaldaZa.MxBase.MxExitState.Cancel AndAlso ss.Count = 0 Then
                    form.SetButton(form.BtnPutJj, False)
                    Exit While
                End If
                If ss IsNot Nothing AndAlso ss.Count > 0 Then
                    For i As Integer = 0 To ss.Count - 1
                        For Each bhc As RenraRio.Rebar.Bhc In form.currColumnRebar.pRebarManage.ListBhc
                            If bhc.BhcHandle = ss.Item(i).handle Then
                                ' The selected name in BtnZjName is stripped of its leading digits
                                ' before drawing, so the count prefix is not part of the info
                                ' passed to DrawZj.
                                Dim zjInfo As String = GetInfo(form.BtnZjName.EditValue)
                                form.DrawZj(bhc, zjInfo, 0, False)
                                form.DrawZj(bhc, zjInfo, 1, False)
                            End If
                        Next
                    Next
                    form.currXSymbleColunm.ColumnRebar = form.currColumnRebar
                    form.UpdataZjStr()
                End If
            End While
        End Sub

        ''' <summary>
        ''' Returns the name from its first non-digit character to the end; for example, "4AB" gives
        ''' "AB". If the first character is not a digit, the whole name is returned.
        ''' </summary>
        Private Function GetInfo(zjName As String) As String
            Dim cs() As Char = zjName.ToCharArray
            Dim index As Integer = 0
            For i = 0 To cs.Count - 1
                If Not IsNumeric(cs(i)) Then
                    index = i
                    Exit For
                End If
            Next
            Dim returnInfo = ""
            For i = index To cs.Count - 1
                returnInfo = returnInfo & cs(i)
            Next
            Return returnInfo
        End Function
    End Class
    ''' <summary>
    ''' 放置边筋
    ''' </summary>
    Private Class PutOnBj
        Inherits ExcuteSingleSubCmdBase
        Public Sub New(AxMxDrawX1 As AxMxDrawXLib.AxMxDrawX, parentExcute As IExcuteCommand)
            MyBase.New(AxMxDrawX1, parentExcute, False)
        End Sub
        ''' <summary>
        ''' Places edge rebar on each selected boundary. The count read from the name's leading
        ''' digits decides how many bars are drawn and where, and a count of 0 draws none.
        ''' </summary>
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            Dim form As RebarEdit = inObjs(0)
            form.SetButton(form.BtnPutBj, True)

            While True
                form.AxMxDrawX1.ClearCurrentSelect()
                Dim ss As MxDrawXLib.MxDrawSelectionSet = New MxDrawXLib.MxDrawSelectionSetClass
                ss.Select(CType(30, MxDrawXLib.MCAD_McSelect), Nothing, Nothing, Nothing)
                Dim exitState As RaldaZa.MxBase.MxExitState = RaldaZa.MxBase.MxCustomMethod.GetExitCommandState(form.AxMxDrawX1)
                If exitState = RaldaZa.MxBase.MxExitState.Copy OrElse exitState = RaldaZa.MxBase.MxExitState.Move OrElse exitState = RaldaZa.MxBase.MxExitState.Close Then
                    form.SetButton(form.BtnPutBj, False)
                    Exit While
                End If
                If exitState = RaldaZa.MxBase.MxExitState.Cancel AndAlso ss.Count = 0 Then
                    form.SetButton(form.BtnPutBj, False)
                    Exit While
                End If
                If ss IsNot Nothing AndAlso ss.Count > 0 Then
                    For i As Integer = 0 To ss.Count - 1
                        For Each bhc As RenraRio.Rebar.Bhc In form.currColumnRebar.pRebarManage.ListBhc
                            If bhc.BhcHandle = ss.Item(i).handle Then
                                Dim bjCount As Integer = 0
                                Dim zjInfo As String = GetInfo(form.BtnZjName.EditValue, bjCount)
                                If bjCount <> 0 Then
                                    If bhc.IsLine = False Then
                                        ' A boundary that is not a line is closed, so bars are
                                        ' spaced from 0 without repeating the end; for example, 4
                                        ' bars get 0, 0.25, 0.5 and 0.75.
                                        Dim angle As Double = 1 / bjCount
                                        For p As Integer = 0 To bjCount - 1
                                            form.DrawZj(bhc, zjInfo, angle * p, True)
                                        Next
                                    Else
                                        ' On a line both ends are skipped; for example, 3 bars
                                        ' give a step of 1/4 and positions 0.25, 0.5 and 0.75.
                                        Dim angle As Double = 1 / (bjCount + 1)
                                        For p As Integer = 1 To bjCount
                                            form.DrawZj(bhc, zjInfo, angle * p, True)
                                        Next
                                    End If

                                End If

                            End If
                        Next
                    Next
                    form.currXSymbleColunm.ColumnRebar = form.currColumnRebar
                    form.UpdataZjStr()
                End If
            End While
        End Sub

        ''' <summary>
        ''' Splits a name such as "12AB" into a count of 12, returned through bjCount, and the text
        ''' "AB", returned as the result. A first character that is not a digit leaves bjCount
        ''' unchanged, so the caller's 0 stays.
        ''' </summary>
        Private Function GetInfo(zjName As String, ByRef bjCount As Integer) As String
            Dim cs() As Char = zjName.ToCharArray
            Dim index As Integer = 0
            For i = 0 To cs.Count - 1
                If Not IsNumeric(cs(i)) Then
                    index = i
                    Exit For
                End If
            Next
            Dim bjCountStr = ""
            ' When index is 0, only the first character is tested as the count.
            If index = 0 Then
                bjCountStr = bjCountStr & cs(0)
            Else
                For i = 0 To index - 1
                    bjCountStr = bjCountStr & cs(i)
                Next
            End If
            If IsNumeric(bjCountStr) Then
                ' The numeric string is converted to the integer count by Visual Basic's implicit
                ' conversion.
                bjCount = bjCountStr
            End If
            Dim returnInfo = ""
            For i = index To cs.Count - 1
                returnInfo = returnInfo & cs(i)
            Next
            Return returnInfo
        End Function
    End Class

    Partial Private Class PutOnFreedom
        Inherits ExcuteSingleSubCmdBase
        ''' <summary>
        ''' The form field is declared here but not assigned in this constructor.
        ''' </summary>
        Dim form As RebarEdit
        Public Sub New(AxMxDrawX1 As AxMxDrawXLib.AxMxDrawX, parentExcute As IExcuteCommand)
            ' This is the only command in this code that passes True to the base constructor.
            MyBase.New(AxMxDrawX1, parentExcute, True)
        End Sub

    End Class

    ''' <summary>
    ''' Holds a boundary polyline together with a scaled copy of it, its bounding box corners and
    ''' the centre of that box.
    ''' </summary>
    Public Class EageLineClass
        Public mEageLine As MxDrawXLib.MxDrawPolyline
        Public mBhc As MxDrawXLib.MxDrawPolyline
        Public mMinPt As MxDrawXLib.MxDrawPoint
        Public mMaxPt As MxDrawXLib.MxDrawPoint
        Public mCenterPt As MxDrawXLib.MxDrawPoint
        Public Sub New()

        End Sub
        ''' <summary>
        ''' The order matters: GetBoundingBox must fill mMinPt and mMaxPt before the centre is
        ''' computed from them. The scaled copy is made from the stored polyline with a factor of
        ''' -20.
        ''' </summary>
        Public Sub Init(ByVal pPolyline As MxDrawXLib.MxDrawPolyline)
            Me.mEageLine = pPolyline
            Me.mBhc = PolylineUtil.ScalePolyline(Me.mEageLine, -20)
            Me.mEageLine.GetBoundingBox(mMinPt, mMaxPt)
            Me.mCenterPt = GetCenterPoint(mMinPt, mMaxPt)
        End Sub
    End Class

End Class
