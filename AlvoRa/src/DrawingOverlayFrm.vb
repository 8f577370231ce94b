' Shows a non-modal window listing the overlay drawing's regions in a two-level tree, grouped by
' type, beside a CAD control that displays that drawing. Executing registers a keyboard hook, sets
' the shared isOpen flag and shows the form. Load then subscribes to the DbM update event, builds
' the CAD control, opens the "DrawingOverlay" drawing into it and fills the tree. Checking tree
' nodes shows or hides each region's layers, and export sends the checked regions on. Closing
' writes a remark into the drawing, saves it, clears isOpen and removes the event handler that
' Load added.
Imports AxMxDrawXLib
Imports RaldaZa.DataStructure
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.Layer
Imports RaldaZa.Utility
Imports BelneVia
Imports BelneVia.Hook
Imports BelneVia.Command
Imports RenraRio
Imports RenraRio.CxEvent
Imports RenraRio.Structure
Imports UIWpf

Public Class DrawingOverlayFrm
    Inherits ExcuteFormCmdBase


    ''' <summary>
    ''' Shared across all instances. It is set to True when the command runs and back to False in
    ''' FormClosing, so it reflects whether a window of this kind is currently showing.
    ''' </summary>
    Public Shared isOpen As Boolean = False

    ''' <summary>
    ''' Created in the Load handler. Every method that reads the tree data or toggles layers needs
    ''' this control, so they only work after Load has run.
    ''' </summary>
    Private mDrawingOverlayCadControl As DrawingOverlayCadControl
    ''' <summary>
    ''' Adds the keyboard hook before showing the form. Show with the main form as owner keeps the
    ''' window non-modal and above the main window. Returning True reports that the command started.
    ''' </summary>
    Protected Overrides Function Executing(pCadObj As AxMxDrawX, ParamArray inargs As Object()) As Boolean
        Dim keyManager As New KeyBoardManager(m_App.UiM)
        HookManager.AddHook(Me, AddressOf keyManager.HookKeyDown)
        isOpen = True

        Me.Show(m_App.UiM.MainForm)

        Return True
    End Function

    ''' <summary>
    ''' 指定返回的命令名称
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetName() As String
        Return "图纸叠加"
    End Function
    Private Sub DrawingOverlayFrm_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' This subscription is removed in FormClosing. Without that, update requests would keep
        ' reaching this form after it closes.
        AddHandler m_App.DbM.RequestUpdateDrawingOverlayFrm, AddressOf DbM_RequestUpdateDrawingOverlayFrm
        mDrawingOverlayCadControl = New DrawingOverlayCadControl
        mDrawingOverlayCadControl.Dock = DockStyle.Fill

        SplitContainer1.Panel2.Controls.Add(mDrawingOverlayCadControl)

        ' The drawing must be open before RefreshTreeListAimFloor, because the region list is read
        ' from the layers of this CAD object.
        m_App.DbM.FileManager.OpenCustomMxg(mDrawingOverlayCadControl.DrawingOverlayCadObj, "DrawingOverlay")
        RefreshTreeListAimFloor(True)
    End Sub

    ''' <summary>
    ''' Passes the event's flag straight through: True checks every node, and False restores the
    ''' check states the user had before the rebuild.
    ''' </summary>
    Public Sub DbM_RequestUpdateDrawingOverlayFrm(obj As Object, e As UpdateDrawingOverlayFrmEventArgs, isNeedChecked As Boolean)

        RefreshTreeListAimFloor(isNeedChecked)

    End Sub

    ''' <summary>
    ''' Rebuilds the tree from the current drawing. Before the data source is replaced, it records
    ''' each header and region node's Id and Checked state so they can be put back afterwards.
    ''' </summary>
    Private Sub RefreshTreeListAimFloor(ByVal isNeedChecked As Boolean)
        Dim listTreeNodeState = New List(Of KeyValuePair(Of Long, Boolean))
        For Each headerNode As DevExpress.XtraTreeList.Nodes.TreeListNode In TreeList.Nodes
            listTreeNodeState.Add(New KeyValuePair(Of Long, Boolean)(headerNode.Id, headerNode.Checked))

            For Each regionNode As DevExpress.XtraTreeList.Nodes.TreeListNode In headerNode.Nodes
                listTreeNodeState.Add(New KeyValuePair(Of Long, Boolean)(regionNode.Id, regionNode.Checked))
            Next
        Next

        ' Replacing the data source throws away the old nodes, which is why their states were
        ' copied first.
        TreeList.DataSource = GetListDrawingOverlayData()
        TreeList.ExpandAll()

        If isNeedChecked = True Then
            TreeList.CheckAll()
        Else
            ' Puts back each node's saved state by matching its Id, stopping at the first match. A
            ' node whose Id was not saved keeps whatever state the rebinding gave it.
            For Each headerNode As DevExpress.XtraTreeList.Nodes.TreeListNode In TreeList.Nodes
                For Each keyValue As KeyValuePair(Of Long, Boolean) In listTreeNodeState
                    If headerNode.Id = keyValue.Key Then
                        headerNode.Checked = keyValue.Value
                        Exit For
                    End If
                Next
                For Each regionNode As DevExpress.XtraTreeList.Nodes.TreeListNode In headerNode.Nodes
                    For Each keyValue As KeyValuePair(Of Long, Boolean) In listTreeNodeState
                        If regionNode.Id = keyValue.Key Then
                            regionNode.Checked = keyValue.Value
                            Exit For
                        End If
                    Next
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds the flat row list the tree binds to. A region joins every category whose type name it
    ''' contains, so one region can appear under several headers. Each category uses one negative
    ''' code, -2 for beams through -9 for plans, for both its region rows and its summary row.
    ''' </summary>
    Private Function GetListDrawingOverlayData() As List(Of DrawingOverlayData)
        Dim beamRows As New List(Of DrawingOverlayData)
        Dim dwgRows As New List(Of DrawingOverlayData)
        Dim wallRows As New List(Of DrawingOverlayData)
        Dim columnRows As New List(Of DrawingOverlayData)
        Dim modifiedRows As New List(Of DrawingOverlayData)
        Dim sectionRows As New List(Of DrawingOverlayData)
        Dim screenshotRows As New List(Of DrawingOverlayData)
        Dim planRows As New List(Of DrawingOverlayData)

        Dim regionLayerManager As New LayerManager(mDrawingOverlayCadControl.DrawingOverlayCadObj)
        If regionLayerManager IsNot Nothing AndAlso regionLayerManager.DrawingRegionDic.Count > 0 Then
            For Each kvp As KeyValuePair(Of String, DrawingRegion) In regionLayerManager.DrawingRegionDic
                ' Regions that report no data are left out of every category and every count.
                If kvp.Value.HasData = False Then
                    Continue For
                End If
                If kvp.Value.Types.Contains("梁") Then
                    beamRows.Add(New DrawingOverlayData(-2, kvp.Value))
                End If
                If kvp.Value.Types.Contains("柱") Then
                    columnRows.Add(New DrawingOverlayData(-3, kvp.Value))
                End If
                If kvp.Value.Types.Contains("墙") Then
                    wallRows.Add(New DrawingOverlayData(-4, kvp.Value))
                End If
                ' A region whose types include either "渲染" or "DWG" is put into the DWG group, and
                ' it is added only once even when both are present.
                If kvp.Value.Types.Contains("渲染") OrElse kvp.Value.Types.Contains("DWG") Then
                    dwgRows.Add(New DrawingOverlayData(-5, kvp.Value))
                End If
                If kvp.Value.Types.Contains("Modified") Then
                    modifiedRows.Add(New DrawingOverlayData(-6, kvp.Value))
                End If
                If kvp.Value.Types.Contains("截面") Then
                    sectionRows.Add(New DrawingOverlayData(-7, kvp.Value))
                End If
                If kvp.Value.Types.Contains("截图") Then
                    screenshotRows.Add(New DrawingOverlayData(-8, kvp.Value))
                End If
                If kvp.Value.Types.Contains("図面") Then
                    planRows.Add(New DrawingOverlayData(-9, kvp.Value))
                End If
            Next
        End If

        ' Each category is sorted on its own by lowest floor, then the categories are appended in
        ' a fixed order: beam, column, wall, DWG, modified, section, screenshot, plan.
        Dim comparer As New MinFloorComparer
        beamRows.Sort(comparer)
        columnRows.Sort(comparer)
        wallRows.Sort(comparer)
        dwgRows.Sort(comparer)
        modifiedRows.Sort(comparer)
        sectionRows.Sort(comparer)
        screenshotRows.Sort(comparer)
        planRows.Sort(comparer)
        Dim rows As New List(Of DrawingOverlayData)
        rows.AddRange(beamRows)
        rows.AddRange(columnRows)
        rows.AddRange(wallRows)
        rows.AddRange(dwgRows)
        rows.AddRange(modifiedRows)
        rows.AddRange(sectionRows)
        rows.AddRange(screenshotRows)
        rows.AddRange(planRows)
        ' One summary row per category follows the region rows. It takes -1 as its second argument
        ' and a text label built from the group size, so a category with three regions shows a
        ' count of 3 in its label.
        rows.Add(New DrawingOverlayData(-2, -1, "梁" & beamRows.Count & "个图纸区域"))
        rows.Add(New DrawingOverlayData(-3, -1, "柱" & columnRows.Count & "个图纸区域"))
        rows.Add(New DrawingOverlayData(-4, -1, "墙" & wallRows.Count & "个图纸区域"))
        rows.Add(New DrawingOverlayData(-5, -1, "DWG" & dwgRows.Count & "个图纸区域"))
        rows.Add(New DrawingOverlayData(-6, -1, "渲染" & modifiedRows.Count & "个图纸区域"))
        rows.Add(New DrawingOverlayData(-7, -1, "截面" & sectionRows.Count & "个图纸区域"))
        rows.Add(New DrawingOverlayData(-8, -1, "截图" & screenshotRows.Count & "个图纸区域"))
        rows.Add(New DrawingOverlayData(-9, -1, "図面" & planRows.Count & "个图纸区域"))
        Return rows
    End Function

    ''' <summary>
    ''' Orders regions by their lowest floor. A region with no floor sorts first. Otherwise it
    ''' compares Level, and on a tie it compares the floor's NumDisplay text.
    ''' </summary>
    Private Class MinFloorComparer
        Implements IComparer(Of DrawingOverlayData)

        Public Function Compare(x As DrawingOverlayData, y As DrawingOverlayData) As Integer Implements IComparer(Of DrawingOverlayData).Compare
            Dim xFloor As FloorLevel = x.mDrawingRegion.GetMinFloor
            Dim yFloor As FloorLevel = y.mDrawingRegion.GetMinFloor
            If xFloor Is Nothing Then
                If yFloor Is Nothing Then
                    Return 0
                End If
                Return -1
            Else
                If yFloor Is Nothing Then
                    Return 1
                End If
                If xFloor.Level > yFloor.Level Then
                    Return 1
                ElseIf xFloor.Level < yFloor.Level Then
                    Return -1
                End If

                ' The pattern is not anchored, so it finds a match anywhere in the text. Group 2
                ' is the first number, and group 4 is the optional second number after a separator
                ' such as "~". For "3~5Y.", group 2 is "3" and group 4 is "5".
                Dim xResultString = System.Text.RegularExpressions.Regex.Match(xFloor.NumDisplay, "(%%)?(\d+)([\~\-＋\+～\',\/](\d+)){0,1}[Y]\.")
                Dim yResultString = System.Text.RegularExpressions.Regex.Match(yFloor.NumDisplay, "(%%)?(\d+)([\~\-＋\+～\',\/](\d+)){0,1}[Y]\.")
                ' When neither text matches the pattern, two numeric texts compare as integers,
                ' and a non-numeric text sorts before a numeric one. Two non-numeric texts count
                ' as equal.
                If Not xResultString.Success AndAlso Not yResultString.Success Then
                    If IsNumeric(xFloor.NumDisplay) AndAlso IsNumeric(yFloor.NumDisplay) Then
                        If CInt(xFloor.NumDisplay) > CInt(yFloor.NumDisplay) Then
                            Return 1
                        ElseIf CInt(xFloor.NumDisplay) < CInt(yFloor.NumDisplay) Then
                            Return -1
                        Else
                            Return 0
                        End If
                    Else
                        If Not IsNumeric(xFloor.NumDisplay) AndAlso IsNumeric(yFloor.NumDisplay) Then
                            Return -1
                        Else
                            If IsNumeric(xFloor.NumDisplay) Then
                                Return 1
                            Else
                                Return 0
                            End If
                        End If
                    End If
                End If
                ' When both texts match, they compare on the first number and then on the second.
                ' Val turns a missing group 4 into 0, so "3Y." sorts before "3~5Y.".
                If xResultString.Success AndAlso yResultString.Success Then
                    Dim xNum = CInt(xResultString.Groups("2").Value)
                    Dim yNum = CInt(yResultString.Groups("2").Value)
                    If xNum > yNum Then
                        Return 1
                    ElseIf xNum < yNum Then
                        Return -1
                    Else
                        Dim xNum2 = CInt(Val(xResultString.Groups("4").Value))
                        Dim yNum2 = CInt(Val(yResultString.Groups("4").Value))
                        If xNum2 > yNum2 Then
                            Return 1
                        ElseIf xNum2 < yNum2 Then
                            Return -1
                        Else
                            Return 0
                        End If
                    End If
                ElseIf xResultString.Success Then
                    If IsNumeric(yFloor.NumDisplay) Then
                        Dim xNum = CInt(xResultString.Groups("2").Value)
                        If xNum > CInt(yFloor.NumDisplay) Then
                            Return 1
                        ElseIf xNum < CInt(yFloor.NumDisplay) Then
                            Return -1
                        Else
                            Return 1
                        End If
                    Else
                        Return 1
                    End If
                Else
                    ' This branch mirrors the one above with x and y swapped. The patterned y
                    ' sorts after a numeric x on a tie, and after a non-numeric x in every case.
                    If IsNumeric(xFloor.NumDisplay) Then
                        Dim yNum = CInt(yResultString.Groups("2").Value)
                        If yNum > CInt(xFloor.NumDisplay) Then
                            Return -1
                        ElseIf yNum < CInt(xFloor.NumDisplay) Then
                            Return 1
                        Else
                            Return -1
                        End If
                    Else
                        Return -1
                    End If
                End If
            End If
        End Function
    End Class

    Private Sub SpbOpen_Click(sender As Object, e As EventArgs) Handles SpbOpen.Click
        TreeList.ExpandAll()
    End Sub

    Private Sub SpbShrink_Click(sender As Object, e As EventArgs) Handles SpbShrink.Click
        TreeList.CollapseAll()
    End Sub

    ''' <summary>
    ''' Does nothing when no region is checked. Otherwise it runs the export command with the
    ''' overlay CAD object and the list of checked regions.
    ''' </summary>
    Private Sub SpbExportDwg_Click(sender As Object, e As EventArgs) Handles SpbExportDwg.Click
        Dim listNeedDrawingRegion As List(Of DrawingRegion) = GetListNeedDrawingRegion()
        If listNeedDrawingRegion.Count = 0 Then
            Return
        End If
        BelneVia.Command.ExcuteCmdManager.Excute(mDrawingOverlayCadControl.DrawingOverlayCadObj, GetType(CxFmRevitLib.ExportDwg), New Object() {mDrawingOverlayCadControl.DrawingOverlayCadObj, listNeedDrawingRegion})
    End Sub

    Private Sub SpbExportDwgToRevit_Click(sender As Object, e As EventArgs) Handles SpbExportDwgToRevit.Click
    End Sub

    ''' <summary>
    ''' Collects the regions of every checked child node, taking each region only once by its Id. A
    ''' region listed under both Beam and Column therefore appears once. Header and summary rows are
    ''' top-level nodes, so they never add a region.
    ''' </summary>
    Public Function GetListNeedDrawingRegion() As List(Of DrawingRegion)
        Dim isHasElementVisible As Boolean = False
        Dim listDrawingRegion As New List(Of DrawingRegion)
        For Each headerNode As DevExpress.XtraTreeList.Nodes.TreeListNode In TreeList.Nodes
            For Each regionNode As DevExpress.XtraTreeList.Nodes.TreeListNode In headerNode.Nodes
                ' This flag records that at least one region node exists, whether or not it is
                ' checked. The tip below appears only when every header has no children, and in
                ' that case an empty list is still returned.
                isHasElementVisible = True
                If regionNode.Checked Then
                    Dim overlayData As DrawingOverlayData = TreeList.GetDataRecordByNode(regionNode)
                    Dim isExist As Boolean = False
                    For Each existingRegion As DrawingRegion In listDrawingRegion
                        If existingRegion.Id = overlayData.mDrawingRegion.Id Then
                            isExist = True
                            Exit For
                        End If
                    Next
                    If isExist = False Then
                        listDrawingRegion.Add(overlayData.mDrawingRegion)
                    End If

                End If
            Next
        Next
        If isHasElementVisible = False Then
            Dim uiTip As New Tip
            uiTip.Init("没有构件可显示", True)
            uiTip.Show()
        End If
        Return listDrawingRegion
    End Function

    Private Sub SpbClose_Click(sender As Object, e As EventArgs) Handles SpbClose.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Writes the "DrawingOverlay" remark into the drawing before saving it, which matches the name
    ''' used when Load opens it.
    ''' </summary>
    Private Sub DrawingOverlayFrm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        isOpen = False
        BelneVia.MxDbOperation.SetDatabaseRemark(mDrawingOverlayCadControl.DrawingOverlayCadObj, "DrawingOverlay")
        m_App.DbM.FileManager.SaveMxg(mDrawingOverlayCadControl.DrawingOverlayCadObj)

        RemoveHandler m_App.DbM.RequestUpdateDrawingOverlayFrm, AddressOf DbM_RequestUpdateDrawingOverlayFrm
    End Sub

    ''' <summary>
    ''' Runs on node changes without checking which kind of change it was. It sets every layer of
    ''' the node's region to visible exactly when the node is checked, and skips rows that have no
    ''' region.
    ''' </summary>
    Private Sub TreeList_NodeChanged(sender As Object, e As DevExpress.XtraTreeList.NodeChangedEventArgs) Handles TreeList.NodeChanged
        Dim overlayData As DrawingOverlayData = TreeList.GetDataRecordByNode(e.Node)
        If overlayData.mDrawingRegion Is Nothing Then
            Return
        End If
        For Each layerName As String In overlayData.mDrawingRegion.Layers
            LayerOperate.SetLayerVisible(mDrawingOverlayCadControl.DrawingOverlayCadObj, layerName, e.Node.Checked)
        Next
        ' After each toggle the "其他" layer is forced visible, so unchecking regions never hides
        ' it. UpdateDisplay then redraws the control.
        LayerOperate.SetLayerVisible(mDrawingOverlayCadControl.DrawingOverlayCadObj, "其他", True)
        mDrawingOverlayCadControl.DrawingOverlayCadObj.UpdateDisplay()
    End Sub
    Private Sub BtnAllSelect_Click(sender As Object, e As EventArgs) Handles BtnAllSelect.Click
        TreeList.CheckAll()
    End Sub

    ''' <summary>
    ''' Inverts the check on every region node. Each header then takes the state of its children:
    ''' checked if all are checked, unchecked if none are, and indeterminate otherwise. For example,
    ''' children that were checked and unchecked become unchecked and checked, which gives an
    ''' indeterminate header. A header with no children is simply toggled.
    ''' </summary>
    Private Sub BtnBackSelect_Click(sender As Object, e As EventArgs) Handles BtnBackSelect.Click
        For Each headerNode As DevExpress.XtraTreeList.Nodes.TreeListNode In TreeList.Nodes
            If headerNode.Nodes.Count > 0 Then
                Dim isAllTrue As Boolean = True
                Dim isAllFalse As Boolean = True
                For Each regionNode As DevExpress.XtraTreeList.Nodes.TreeListNode In headerNode.Nodes
                    regionNode.Checked = Not regionNode.Checked
                    If Not regionNode.Checked Then
                        isAllTrue = False
                    Else
                        isAllFalse = False
                    End If
                Next
                If isAllTrue Then
                    headerNode.Checked = True
                ElseIf isAllFalse Then
                    headerNode.Checked = False
                Else
                    headerNode.CheckState = CheckState.Indeterminate
                End If
            Else
                headerNode.Checked = Not headerNode.Checked
            End If
        Next
    End Sub

    Private Sub BtnAllNoSelect_Click(sender As Object, e As EventArgs) Handles BtnAllNoSelect.Click
        TreeList.UncheckAll()
    End Sub
End Class
