' Shows the attributes of the selected drawing symbols or instances in a property grid, and lets
' the user rename a symbol or rebind instances to another symbol of the same component type and
' floor. Data enters through the shared Start method or through database-manager events, and goes
' to RefreshData. RefreshData picks a symbol mode or an instance mode and sets the combo box, the
' buttons and the grid for that mode. Edits in the grid or the combo box are written back to the
' elements. The control then resets the drawing selection, redraws the drawing and raises refresh
' events. The form's Load must run before Start, because Start uses the instance that Load
' records.
Imports BelneVia
Imports RenraRio
Imports RenraRio.TypeConverterEx
Imports RenraRio.XDbInstance
Imports RenraRio.XDbSymble
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraVerticalGrid.Events


Namespace CxFmLib
''' <summary>
''' The user control behind the lookup panel. Its grid and name combo box are handled only through
''' the event handlers below.
''' </summary>
Public Class LookUpAttr
    Inherits UserControl
    ''' <summary>
    ''' Wraps an element so that it can be an item in the combo box. ToString gives the short Name
    ''' for the edit text, and CustomItemDisplayText shows FullName in the drop-down list.
    ''' </summary>
    Private Class XElemData
        Public Sub New(xEle As XElementBase)
            mxEle = xEle
        End Sub
        Public Property mxEle As XElementBase
        Public Overrides Function ToString() As String
            Return mxEle.Name
        End Function
    End Class

    ''' <summary>
    ''' A command that lets the user pick a text entity in the drawing and then feeds that text back
    ''' to the control as a new name.
    ''' </summary>
    Private Class PickEntityName
        Inherits Command.ExcuteSingleSubCmdBase

        Private mLookUpAttr As LookUpAttr
        Private mValue As String
        Private arrElem As XElementBase()
        Public Sub New(parentExcute As BelneVia.Command.IExcuteCommand)
            MyBase.New(parentExcute)
        End Sub

        ''' <summary>
        ''' inObjs must be (LookUpAttr, XElementBase()), matching the order that btnPicKText_Click
        ''' passes to DoCommand.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            Me.mLookUpAttr = CType(inObjs(0), LookUpAttr)
            Me.arrElem = CType(inObjs(1), XElementBase())
            mValue = PickInstanceName()
        End Sub

        Public Function PickInstanceName() As String
            Dim mxPr As New MxDrawXLib.MxDrawUiPrEntity
            Dim resFilter As New MxDrawXLib.MxDrawResbuf
            ' Limits the interactive pick to text entities by means of a filter buffer.
            resFilter.AddStringEx(TextObj.TEXT.DName, 5020)
            mxPr.setFilter(resFilter)

            Dim pRe = mxPr.go()
            ' A cancelled or failed pick returns Nothing. OnClosed still forwards that Nothing to
            ' SetPickInstanceName.
            If (pRe <> MxDrawXLib.MCAD_McUiPrStatus.mcuiprOk) Then
                Return Nothing
            Else
                Dim txt As String = CType(mxPr.Entity, MxDrawXLib.MxDrawText).TextString
                ' Characters that the regex helper flags are replaced, so the picked text can be
                ' used as a name.
                If RegexClass.IsCantainsRvtUserlessChar(txt) Then
                    txt = RegexClass.ReplaceRvtUserlessChar(txt)
                End If
                Return txt
            End If
        End Function

        ''' <summary>
        ''' Runs after the command ends and hands the picked value and the original selection back
        ''' to the control.
        ''' </summary>
        Protected Overrides Sub OnClosed()
            mLookUpAttr.SetPickInstanceName(Me.mValue, Me.arrElem)
        End Sub
    End Class
    ''' <summary>
    ''' Maps component type to row caption to colour for symbols. It is filled by
    ''' ReadPropertyColorData in Load and read when row headers are drawn.
    ''' </summary>
    Private mtypeDicCT As Dictionary(Of String, Dictionary(Of String, Color))
    ''' <summary>
    ''' Has the same shape as mtypeDicCT but applies to instances.
    ''' </summary>
    Private mtypeDicCI As Dictionary(Of String, Dictionary(Of String, Color))
    Private mIsSetting As Boolean
    Private mParentCmd As BelneVia.Command.IExcuteCommand
    ''' <summary>
    ''' The shared Start method has no instance parameter, so it works through whichever control
    ''' last ran Load.
    ''' </summary>
    Private Shared mLookUpAttr As LookUpAttr '存储当前实例

    Private Sub LookUpAttr_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Both subscriptions go on the database manager, so deletions and update requests made
        ' elsewhere reach this panel.
        AddHandler m_DbM.DeleteEntityEnd, AddressOf DeleteEntityEnd
        AddHandler m_DbM.RequestUpdateLookUpAttr, AddressOf RequestUpdateLookUpAttr
        XmlEx.ReadXmlConfig.ReadPropertyColorData(mtypeDicCT, mtypeDicCI)
        Me.RefreshData()
        mLookUpAttr = Me
    End Sub

    ''' <summary>
    ''' Turns off auto-complete in combo editors and keeps their selection visible.
    ''' </summary>
    Private Sub PropertyGridControlLookUp_CustomRecordCellEdit(sender As Object, e As GetCustomRowCellEditEventArgs) Handles _
            PropertyGridControlLookUp.CustomRecordCellEdit
        If (TypeOf (e.RepositoryItem) Is DevExpress.XtraEditors.Repository.RepositoryItemComboBox) Then
            Dim cr = CType(e.RepositoryItem, DevExpress.XtraEditors.Repository.RepositoryItemComboBox)
            cr.HideSelection = False
            cr.AutoComplete = False
        End If
    End Sub

    Private Sub RequestUpdateLookUpAttr(obj As Object, e As CxEvent.RequestUpdateLookUpAttrEventArgs)
        ' Name mode only repaints the current values. DataGrid mode rebinds to the elements in the
        ' event. Clear mode empties the panel.
        Select Case e.UpdateMode
            Case CxEvent.ERequestLookUpAttrMode.Name
                PropertyGridControlLookUp.RefreshAllProperties
            Case CxEvent.ERequestLookUpAttrMode.DataGrid
                mLookUpAttr.RefreshData(e.XElems)
            Case CxEvent.ERequestLookUpAttrMode.Clear
                mLookUpAttr.ClearUIData()
        End Select
    End Sub

    Private Sub DeleteEntityEnd(ByVal obj As Object, ByVal e As CxEvent.DeleteEntityEndEventArgs)
        Me.PropertyGridControlLookUp.Rows.Clear
    End Sub

    ''' <summary>
    ''' Colours a row caption when the colour table for the selected element's component type lists
    ''' that caption. Types or captions that are not in the table keep the default colour.
    ''' </summary>
    Private Sub PropertyGridControlLookUp_CustomDrawRowHeaderCell(sender As Object, e As CustomDrawRowHeaderCellEventArgs) Handles _
            PropertyGridControlLookUp.CustomDrawRowHeaderCell
        If(Me.PropertyGridControlLookUp.SelectedObject Is Nothing) Then
            Return
        End If

        If(TypeOf Me.PropertyGridControlLookUp.SelectedObject Is XSymble) Then
            Dim sy As XSymble = CType(Me.PropertyGridControlLookUp.SelectedObject, XSymble)
            If(Not mtypeDicCT.ContainsKey(sy.ComponentType)) Then
                Return
            End If
            Dim caDic As Dictionary(Of String, Color) = mtypeDicCT(sy.ComponentType)
            If(caDic.ContainsKey(e.Caption)) Then
                e.Appearance.ForeColor= caDic(e.Caption)
            End If
        ElseIf(TypeOf Me.PropertyGridControlLookUp.SelectedObject Is XInstance) then
            Dim ins As XInstance = CType(Me.PropertyGridControlLookUp.SelectedObject, XInstance)
            If(Not mtypeDicCI.ContainsKey(ins.ComponentType)) Then
                Return
            End If
            Dim caDic As Dictionary(Of String, Color) = mtypeDicCI(ins.ComponentType)
            If(caDic.ContainsKey(e.Caption)) Then
                e.Appearance.ForeColor= caDic(e.Caption)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Picks a replacement message by checking where a marker character sits in the grid's error
    ''' text, compared with the length of the rejected value. If nothing matches, the original text
    ''' is kept.
    ''' </summary>
    Private Sub PropertyGridControlLookUp_InvalidValueException(sender As Object, e As InvalidValueExceptionEventArgs) Handles _
            PropertyGridControlLookUp.InvalidValueException
        Dim errorString As String = e.Value
        Dim e1 = e.ErrorText
        If (InStr(e1, "值") = Len(errorString) + 5) Then
            e.ErrorText = "必须介于(-999999999)" & "和" & "(999999999)之间。"
        ElseIf (InStr(e1, "大") = Len(errorString) + 5) Then
            e.ErrorText = "必须是一个大于或等于(0)" & "的值。"
        ElseIf (InStr(e1, "长") = Len(errorString) + 5) Then
            e.ErrorText = "必须是一个大于或等于(0)" & "的值。"
        End If
    End Sub

    ''' <summary>
    ''' 切换图元映射类型
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ComboBoxEdit1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
            NameComEdit.SelectedIndexChanged
        If (mIsSetting) Then
            Return
        End If
        If(Me.NameComEdit.SelectedIndex=-1) Then
            Return
        End If
        If (Me.NameComEdit.SelectedText = "") Then
            Return
        End If
        SelectInstanceChangeSymble()
       
    End Sub

    ''' <summary>
    ''' Moves every selected instance to the symbol chosen in the combo box. In symbol mode it does
    ''' nothing.
    ''' </summary>
    Private sub SelectInstanceChangeSymble()
        If(IsSelectedIsSymble()) Then
            Return
        End If
        ' In instance mode every combo item wraps an XSymble, so casting mxEle is valid here.
        Dim data As XElemData = CType(Me.NameComEdit.EditValue,XElemData)
        Dim arrInsObj As XElementBase() = PropertyGridControlLookUp.SelectedObjects
        ' UpdateSelectInstanceErrorAndSymble rebinds arrInsObj to the instances it returns. The
        ' selection, the grid and the event below therefore all use those instances.
        UpdateSelectInstanceErrorAndSymble(arrInsObj, CType(data.mxEle, XSymble))
        UpdateSelectInstanceSelect(arrInsObj)
        PropertyGridControlLookUp.SelectedObjects = arrInsObj
        
        m_DbM.RaiseRefreshLookUpAttr(Me,new CxEvent.RefreshLookUpAttrEventArgs(arrInsObj, True, False))
        m_DbM.CptCadObj.UpdateDisplay()
    End sub

    Private Sub PropertyGridControlLookUp_MouseLeave(sender As Object, e As EventArgs) Handles _
            PropertyGridControlLookUp.MouseLeave
        ' When the pointer leaves the grid and the grid has no focus, a pending edit is committed
        ' so it is not lost.
        If Not Me.PropertyGridControlLookUp.Focused Then
            Me.PropertyGridControlLookUp.PostEditor()
        End If
    End Sub

    Private Sub PropertyGridControlLookUp_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles _
            PropertyGridControlLookUp.CellValueChanged
        If (Me.PropertyGridControlLookUp.SelectedObject Is Nothing) Then
            Return
        End If

        ' After a symbol edit only the refresh event is raised. After an instance edit the
        ' instances are also reselected, the drawing is redrawn and the owning symbol is
        ' refreshed.
        If (IsSelectedIsSymble()) Then
            Dim selects As XElementBase() = PropertyGridControlLookUp.SelectedObjects
            m_DbM.RaiseRefreshLookUpAttr(Me,New CxEvent.RefreshLookUpAttrEventArgs(selects, False, True))
        Else
            Dim selectIns As XElementBase() = PropertyGridControlLookUp.SelectedObjects
            m_DbM.RaiseRefreshLookUpAttr(Me,New CxEvent.RefreshLookUpAttrEventArgs(selectIns, False, True))
            UpdateSelectInstanceSelect(selectIns)
            m_DbM.CptCadObj.UpdateDisplay()
            Dim targetSy As XSymble = CType(Me.PropertyGridControlLookUp.SelectedObject, XInstance).GetXSymble
            ' The argument to Refresh depends on whether the base beam table form is open.
            If(m_DbM.IsFormOpen.IsBaseBeamTableOpen) Then
                targetSy.Refresh(True)
            Else
                targetSy.Refresh(False)
            End If
        End If
       
    End Sub

    ''' <summary>
    ''' 强制规定标注只能选择Combo数据，不能直接在文本框录入。
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ComboBoxEdit1_LostFocus(sender As Object, e As EventArgs) Handles NameComEdit.LostFocus
        Dim txt As String = Me.NameComEdit.Text.Trim
        If (String.IsNullOrWhiteSpace(txt)) Then
            Return
        End If

        ' A non-string EditValue means an item was picked from the list rather than typed. The
        ' instances are rebound only when that item differs from the current instance's symbol.
        If Not (TypeOf Me.NameComEdit.EditValue Is String) Then
            Dim curIns As XInstance = TryCast(Me.PropertyGridControlLookUp.SelectedObject, XInstance)
            Dim curData As XElemData = TryCast(Me.NameComEdit.EditValue, XElemData)
            If curIns IsNot Nothing AndAlso curData IsNot Nothing AndAlso curIns.GetXSymble().Id = curData.mxEle.Id Then
                Return
            End If
            SelectInstanceChangeSymble()
            Return
        End If
        If SelectedIsNothing() Then
            Return
        End If

        ' Names with characters flagged by the regex helper are refused, and the previous value is
        ' restored.
        If BelneVia.RegexClass.IsCantainsRvtUserlessChar(txt) Then
            MsgBox("请输入系统可以使用的字符.")
            Me.NameComEdit.EditValue = Me.NameComEdit.OldEditValue
        Else
            Dim arrElem As XElementBase() = Me.PropertyGridControlLookUp.SelectedObjects
            Dim mxE As XElementBase = arrElem(0)
           
            ' In symbol mode the symbol is renamed in place. In instance mode the instances are
            ' pointed at a symbol with the typed name.
            If TypeOf (mxE) Is XSymble Then 
                ChangeXSymbleName(txt,arrElem)
                m_DbM.RaiseRefreshLookUpAttr(Me,New CxEvent.RefreshLookUpAttrEventArgs(arrElem, True, False))
            ElseIf TypeOf (mxE) Is XInstance Then 
                ' Typing the name the instance already has changes nothing.
                If(mxE.Name = txt) Then
                    Return
                End If
                UpdateSelectInstanceSelect(arrElem)
                ChangeInstanceName(txt, arrElem)
                m_DbM.RaiseRefreshLookUpAttr(Me,New CxEvent.RefreshLookUpAttrEventArgs(Me.PropertyGridControlLookUp.SelectedObjects, True, False))
            End If
            

        End If

    End Sub

    ''' <summary>
    ''' Clears error marks on the selected instances' entities. The button is enabled only in
    ''' instance mode when an error exists, so the XInstance loop cast holds.
    ''' </summary>
    Private Sub btnCanleSign_Click(sender As Object, e As EventArgs) Handles btnCanleSign.Click
        If (Me.PropertyGridControlLookUp.SelectedObjects Is Nothing) Then
            Return
        End If

        Dim arrElem As XElementBase() = Me.PropertyGridControlLookUp.SelectedObjects
        Dim isCleared As Boolean = False
        For Each item As XInstance In arrElem
            Dim pObjTempEnti As MxDrawXLib.MxDrawEntity = item.GetEntity
            ' An instance whose component type has no colour is skipped, even if its entity has
            ' errors.
            Dim mxColor As MxDrawXLib.MxDrawMcCmColor = m_DbM.SystemDb.GjColor.GetGjColorItemByType(item.ComponentType).GetMxColor()
            If(mxColor Is Nothing) Then
                Continue For
            End If
            If (DB.CptErrorTypeUtil.HasError(pObjTempEnti)) Then
                DB.CptErrorTypeUtil.ClearAllError(pObjTempEnti)
                pObjTempEnti.AssertWriteEnabled
                
                isCleared = True
            End If

        Next
        If (isCleared) Then
            m_DbM.CptCadObj.UpdateDisplay()
            ' Only the symbol of the first selected instance is reported in the error-end event.
            Dim sy = m_DbM.MxDraw.GetXSymbleByInsId(arrElem(0).Id)
            m_DbM.RaiseUpdataErrorEnd(Me, New CxEvent.UpdataErrorEndArgs(sy))
        End If
    End Sub

    Private Sub btnPicKText_Click(sender As Object, e As EventArgs) Handles btnPicKText.Click
        Dim arrElem As XElementBase() = Me.PropertyGridControlLookUp.SelectedObjects
        ' Passes Me and the selection in the order that PickEntityName.CommandRunning expects.
        Command.ExcuteCmdManager.DoCommand(New PickEntityName(Me.mParentCmd), Me, arrElem)
    End Sub

    Private Sub NameComEdit_Properties_CustomItemDisplayText(sender As Object, e As DevExpress.XtraEditors.CustomItemDisplayTextEventArgs) Handles _
            NameComEdit.Properties.CustomItemDisplayText
        Dim value = TryCast(e.Item, XElemData)
        If value IsNot Nothing Then
            e.DisplayText = value.mxEle.FullName
        End If
    End Sub

    ''' <summary>
    ''' Empty or missing input clears the panel. Otherwise the type of the first element chooses the
    ''' mode for the whole array.
    ''' </summary>
    Private Sub RefreshData(Byval ParamArray atrr As XElementBase())
        If(atrr Is Nothing OrElse atrr.Count() = 0) Then
            ClearUIData()
            Return
        End If
        
        Dim mxE As XElementBase = atrr(0)
        If TypeOf (mxE) Is XSymble Then
            Me.btnPicKText.Enabled = False
            Me.NameComEdit.Enabled = True
            Me.btnCanleSign.Enabled = False
            ' Setting the selection to Nothing first makes the grid bind again even when the same
            ' array is passed.
            Me.PropertyGridControlLookUp.SelectedObjects = Nothing
            Me.PropertyGridControlLookUp.SelectedObjects = atrr
            Me.NameComEdit.Properties.Items.Clear()
            Me.NameComEdit.Properties.Items.Add(New XElemData(mxE))
            Me.NameComEdit.EditValue = NameComEdit.Properties.Items(0)
            
            ' In symbol mode the drop-down button is hidden, so the symbol's name can only be
            ' typed.
            DirectCast(Me.NameComEdit.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons(0).Visible = False
        ElseIf TypeOf (mxE) Is XInstance Then
            ' If the instances point at different symbols, no single name applies, so renaming and
            ' picking are disabled.
            Dim isEr, hasDifName As Boolean
            IsErrorAndDifName(atrr, isEr, hasDifName)
            Me.btnCanleSign.Enabled = isEr

            If (hasDifName) Then
                Me.NameComEdit.EditValue = ""
                Me.NameComEdit.Enabled = False
                Me.btnPicKText.Enabled = False
            Else
                Me.btnPicKText.Enabled = True
                Me.NameComEdit.Enabled = True
                Dim selectIns As XInstance = CType(mxE, XInstance)
                ' Lists every symbol of the same component type and floor, sorted by name. It
                ' preselects the one whose FullName equals the instance's FullName. For example,
                ' with items B1, B2 and B3 and a match on B2, index becomes 1. With no match the
                ' first item stays selected.
                Dim listSymbls As List(Of XSymble) = m_DbM.MxDraw.GetXSymbleOfType(selectIns.ComponentType, selectIns.FloorId)
                listSymbls = CType(Sort.SortObjClass.SortObject(listSymbls, "Name"), List(Of XSymble))
                Me.NameComEdit.Properties.Items.Clear()
                Dim index = 0
                For Each item As XSymble In listSymbls
                    Dim j = Me.NameComEdit.Properties.Items.Add(New XElemData(item))
                    If (selectIns.FullName = item.FullName) Then
                        index = j
                    End If
                Next
                Me.NameComEdit.EditValue = NameComEdit.Properties.Items(index)
                
                DirectCast(Me.NameComEdit.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).Buttons(0).Visible = True
            End If

            Me.PropertyGridControlLookUp.Rows.Clear()
            Me.PropertyGridControlLookUp.SelectedObjects = atrr
            m_DbM.CptCadObj.UpdateDisplay()
        End If
    End Sub

    ''' <summary>
    ''' hasError becomes true as soon as any instance's entity has an error. hasDifName becomes true
    ''' when any instance's symbol Id differs from the first one read.
    ''' </summary>
    Private Sub IsErrorAndDifName(atrr As XElementBase(), ByRef hasError As Boolean, ByRef hasDifName As Boolean)
        hasError=False
        For Each itemIns As XInstance In atrr
            Dim pObjTempEnti As MxDrawXLib.MxDrawEntity = itemIns.GetEntity
            If (RenraRio.DB.CptErrorTypeUtil.HasError(pObjTempEnti)) Then
                hasError = True
                Exit For
            End If
        Next
        
        
        Dim tempId As Long
        hasDifName=False
        For Each itemIns As XInstance In atrr
            If tempId = 0 Then
                tempId = itemIns.GetXSymble().Id
            Else
                If  Not(tempId = itemIns.GetXSymble().Id ) Then
                    hasDifName=True
                    Exit For
                End If
            End If
        Next
          
    End Sub

    Private Sub ClearUIData()
        Me.PropertyGridControlLookUp.SelectedObject = Nothing
        Me.NameComEdit.EditValue = ""
        Me.NameComEdit.Enabled = False
        Me.btnPicKText.Enabled = False
        Me.btnCanleSign.Enabled = False
    End Sub

    ''' <summary>
    ''' Replaces the drawing's current selection with the ids of the given instances. Every element
    ''' must be an XInstance.
    ''' </summary>
    Private Sub UpdateSelectInstanceSelect(arrIns As XElementBase())
        m_DbM.ClearAllSelect()
        Dim listSelect As New List(Of Long)
        For Each ins As XInstance In arrIns
            listSelect.Add(ins.Id)
        Next
        m_DbM.AddCurrentSelect(listSelect)
    End Sub

    ''' <summary>
    ''' Rebinds each instance to sy through ChangeXSymbleRe and clears error marks on the original
    ''' entities. arrIns is then replaced with the non-Nothing results, so a failed rebind drops
    ''' that instance from the selection.
    ''' </summary>
    Private Sub UpdateSelectInstanceErrorAndSymble(ByRef arrIns As XElementBase(), sy As XSymble)
        Dim listInstance As New List(Of XInstance)
        For Each ins As XInstance In arrIns
            Dim changeIns As XInstance = ins.ChangeXSymbleRe(sy)
            If (changeIns IsNot Nothing) Then
                listInstance.Add(changeIns)
            End If
            If (DB.CptErrorTypeUtil.HasError(ins.GetEntity())) Then
                DB.CptErrorTypeUtil.ClearAllError(ins.GetEntity())
            End If
        Next
        arrIns = listInstance.ToArray()
        UpdataPropertyControl.Start(sy, False)
    End Sub

    Private Function IsSelectedIsSymble() As Boolean
        Dim mxE As XSymble = TryCast(Me.PropertyGridControlLookUp.SelectedObject, XSymble)
        If (mxE Is Nothing) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Counts as empty when no object is bound or when the bound array has no elements.
    ''' </summary>
    Private Function SelectedIsNothing() As Boolean
        If (Me.PropertyGridControlLookUp.SelectedObject Is Nothing OrElse (CType(Me.PropertyGridControlLookUp.SelectedObjects, Object()).Length = 
                 0)) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' 更新元件库名称并且更新绘图内容
    ''' </summary>
    ''' <param name="displayName"></param>
    ''' <param name="arrElem"></param>
    Private Sub ChangeXSymbleName(displayName As String, arrElem As XElementBase())
        ' The new full name comes from replacing the short name inside the full name. For example,
        ' FullName "A-KL1" with Name "KL1" renamed to "KL2" gives "A-KL2". Every occurrence of the
        ' old name is replaced.
        If (displayName = arrElem(0).Name) Then
            Return
        End If
        Dim mxE As XSymble = CType(arrElem(0), XSymble)
        Dim fullName As String = mxE.FullName
        Dim newFullName As String = fullName.Replace(mxE.Name, displayName)
        Dim listSymbls As List(Of XSymble) = m_DbM.MxDraw.GetXSymbleOfType(mxE.ComponentType, mxE.FloorId)
        ' A name that is already used by a symbol of the same type and floor cancels the rename
        ' and restores the old combo value.
        For Each item As XSymble In listSymbls
            If item.FullName = newFullName Then
                MsgBox("此名字与已有元件库相同,操作已取消.")
                Me.NameComEdit.EditValue = Me.NameComEdit.OldEditValue
                Return
            End If
        Next
        mxE.Name = displayName
        ' The structure type is derived from the name, so it is recomputed after the rename.
        ChangeStructureType(mxE)

        PropertyGridControlLookUp.RefreshAllProperties()
        m_DbM.CptCadObj.UpdateDisplay()
    End Sub

    ''' <summary>
    ''' 改变当前的 Instance 指向的元件库
    ''' </summary>
    ''' <param name="displayName"></param>
    ''' <param name="arrElem"></param>
    Private Sub ChangeInstanceName(displayName As String, arrElem As XElementBase())
        If (displayName = arrElem(0).Name) Then
            Return
        End If

        ' The new name is built from the symbol of the first instance, in the same way as in
        ' ChangeXSymbleName.
        Dim smySource As XSymble = CType(arrElem(0), XInstance).GetXSymble
        Dim fullName As String = smySource.FullName
        Dim newFullName As String = fullName.Replace(smySource.Name, displayName)

        Dim changeSy As XSymble = Nothing
        Dim listSymbls As List(Of XSymble) = m_DbM.MxDraw.GetXSymbleOfType(smySource.ComponentType, smySource.FloorId)
        For Each item As XSymble In listSymbls
            If item.FullName = newFullName Then
                changeSy = item
                Exit For
            End If
        Next
        ' When no symbol with that name exists, the source symbol is copied under the new name and
        ' the copy's structure type is set from that name.
        If (changeSy Is Nothing) Then
            changeSy = m_DbM.MxDraw.CopyByXSymble(smySource, False, displayName)
            ChangeStructureType(changeSy)
        End If

        ' arrElem is passed ByVal to this method, so the rebound array is pushed to the drawing
        ' selection and the grid here.
        UpdateSelectInstanceErrorAndSymble(arrElem, changeSy)
        UpdateSelectInstanceSelect(arrElem)
        PropertyGridControlLookUp.SelectedObjects = arrElem

        PropertyGridControlLookUp.RefreshAllProperties()
        m_DbM.CptCadObj.UpdateDisplay()
    End Sub

    Private Sub ChangeStructureType(ByRef aimSy As XSymble)
        ' The filter for the component type maps a name to a structure type. Without a filter the
        ' structure type stays unchanged.
        Dim type As FilterClass = FilterClassUtil.GetTypeFilter(aimSy.ComponentType, True)
        If (type Is Nothing) Then
            Return
        End If
        Dim sType = type.GetClassType(aimSy.Name)
        If (aimSy.StructureType = sType) Then
            Return
        End If
        aimSy.StructureType = sType
    End Sub

    ''' <summary>
    ''' Puts the picked text into the combo box and runs the same logic that handles loss of focus.
    ''' The original elements are then added back to the drawing selection.
    ''' </summary>
    Public Sub SetPickInstanceName(value As String, arrElem As XElementBase())
        If (SelectedIsNothing()) Then
            Return
        End If

        Me.NameComEdit.Text = value
        ' The lost-focus handler reads only control state, so the Nothing arguments are not used.
        ComboBoxEdit1_LostFocus(Nothing, Nothing)

        Dim ids As List(Of Long) = New List(Of Long)()
        For Each element As XElementBase In arrElem
            ids.Add(element.Id)
        Next
        m_DbM.AddCurrentSelect(ids)
    End Sub

    Private Sub PropertyGridControlLookUp_CustomPropertyDescriptors(sender As Object, 
                                                                    e As CustomPropertyDescriptorsEventArgs) Handles PropertyGridControlLookUp.CustomPropertyDescriptors
        ' Grid rows come from the element converter's property descriptors, not from the default
        ' reflection.
        e.Properties = XElementConverter.ConverterProperties(e.Context, e.Attributes)
    End Sub

    Private Sub PropertyGridControlLookUp_CustomDrawRowValueCell(sender As Object, e As _
                                                                 CustomDrawRowValueCellEventArgs) Handles _
        PropertyGridControlLookUp.CustomDrawRowValueCell
        ' Properties that are read-only at their source are shown in the grid but cannot be
        ' edited.
        If e.Properties.IsSourceReadOnly Then 
            e.Properties.AllowEdit = False
        End If
    End Sub

    ''' <summary>
    ''' Entry point for callers outside the control. It records the parent command that the pick
    ''' command needs and refreshes the panel with the given elements.
    ''' </summary>
    Public Shared Sub Start(parentCmd As BelneVia.Command.IExcuteCommand, Byval ParamArray atrr As XElementBase())
        mLookUpAttr.mParentCmd = parentCmd
        mLookUpAttr.RefreshData(atrr)
    End Sub

    Public Shared Sub Close()
    End Sub
End Class
End Namespace
