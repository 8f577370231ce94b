' Lets the user define rows that pair axis codes with target axis-code ranges and a set of
' drawings, bound to the project's AxisComponentCopyItem. Setting DbManager must happen first: it
' binds the grid, loads the drawing list into the tree and fills dicBorderMapping, which the
' display-text handlers use to turn stored drawing IDs into names. The drawing picker works
' through a popup tree. On opening, the tree's check marks are set from the focused row's
' DrawingIdItem, and on closing the checked nodes are written back to it. Typed separator
' characters are normalized to the full-width tilde and the ASCII comma that the range check and
' the list splitting expect.
Imports RenraRio
Imports RenraRio.DB
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports System.Text.RegularExpressions
Public Class AxisComponentCopyParamControl

    Private _dbManager As DbManager
    Private axisComponentCopyItem As AxisComponentCopyItem
    ''' <summary>
    ''' Needs digits, a full-width tilde and more digits at the start of the text, e.g. "3～12".
    ''' Because only the start is anchored, anything after the second number is not checked.
    ''' </summary>
    Private ReadOnly reNumAxisRange As New Regex("^\d+～\d+")
    ''' <summary>
    ''' Maps a border ID to its tree record so stored drawing IDs can be shown as names. It is
    ''' filled once in the DbManager setter.
    ''' </summary>
    Private ReadOnly dicBorderMapping As New Dictionary(Of Long, NewBorder)
    ''' <summary>
    ''' Maps a border ID to its tree node. It is built on the first popup and reused afterwards, so
    ''' the check marks and the stored IDs share the same keys.
    ''' </summary>
    Private ReadOnly dicNodeMapping As New Dictionary(Of Long, TreeListNode)

    Public Property DbManager As DbManager
        Get
            Return _dbManager
        End Get
        Set(ByVal value As DbManager)
            _dbManager = value
            ' Makes sure the grid has at least one row to edit when the project has none.
            axisComponentCopyItem = DbManager.ProjectDb.ProjectParameter.AxisComponentCopyItem
            If axisComponentCopyItem.Item.Count = 0 Then
                axisComponentCopyItem.Add()
            End If
            gcAxisCode.DataSource = axisComponentCopyItem
            Dim nodeName As New HashSet(Of String)
            Dim DBDSBorder As New List(Of NewBorder)
            Dim popupBorder As New Dictionary(Of Long, Object)
            ' Entries with a negative ParentID are left out. Of entries that share a display
            ' value, only the first is kept. dicBorderMapping is never cleared and Add throws on a
            ' repeated ID, so this setter can run only once per control.
            For Each nb As NewBorder In DbManager.ProjectDb.GetTreeListDS(popupBorder, RenraRio.DbManager.NodeName)
                If nb.ParentID < 0 OrElse nodeName.Contains(nb.Value) Then
                    Continue For
                End If
                DBDSBorder.Add(nb)
                dicBorderMapping.Add(nb.myBorder.ID, nb)
                nodeName.Add(nb.Value)
            Next
            tlDrawing.DataSource = DBDSBorder
        End Set
    End Property

    Private Sub btnAddAxisCode_Click(sender As Object, e As EventArgs) Handles btnAddAxisCode.Click
        axisComponentCopyItem.Add()
        gvwAxisCode.RefreshData()
    End Sub

    Private Sub btnAddTargetAxisCode_Click(sender As Object, e As EventArgs) Handles btnAddTargetAxisCode.Click
        '每次添加一行轴号范围，可重复添加
        If String.IsNullOrEmpty(txtStartAxisCode.Text) Then
            MessageBox.Show(Me, "空轴号范围，添加失败！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        If String.IsNullOrEmpty(txtEndAxisCode.Text) Then
            MessageBox.Show(Me, "空轴号范围，添加失败！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' For example, start "3" and end "8" give "3～8". TargetAxisCode holds such ranges joined
        ' by commas.
        Dim codeRange As String = txtStartAxisCode.Text & "～" & txtEndAxisCode.Text
        Dim m As Match = reNumAxisRange.Match(codeRange)
        If m.Success Then
            ' Relies on a row being focused. There is no handle check here, unlike in the delete
            ' handler.
            Dim axisComponentCopyData As AxisComponentCopyData = CType(gvwAxisCode.GetFocusedRow(), AxisComponentCopyData)
            If String.IsNullOrEmpty(axisComponentCopyData.TargetAxisCode) Then
                axisComponentCopyData.TargetAxisCode = codeRange
            Else
                ' Duplicates are found by exact string match only, so "3～8" and "03～8" are both
                ' accepted.
                If axisComponentCopyData.TargetAxisCode.Split(","c).Contains(codeRange) Then
                    MessageBox.Show(Me, "该轴号段已存在于列表中！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If
                axisComponentCopyData.TargetAxisCode &= "," & codeRange
            End If
            gvwAxisCode.RefreshRow(gvwAxisCode.FocusedRowHandle)
        Else
            MessageBox.Show(Me, "轴号格式错误，添加失败！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub btnDeleteAxisCode_Click(sender As Object, e As EventArgs) Handles btnDeleteAxisCode.Click
        ' A negative handle means no data row is focused.
        If gvwAxisCode.FocusedRowHandle < 0 Then
            Return
        End If
        Dim axisComponentCopyData As AxisComponentCopyData = CType(gvwAxisCode.GetFocusedRow(), AxisComponentCopyData)
        axisComponentCopyItem.Remove(axisComponentCopyData)
        gvwAxisCode.RefreshData()
    End Sub

    Private Sub gvwAxisCode_CustomColumnDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles gvwAxisCode.CustomColumnDisplayText
        If Not e.Column.Equals(gdcDrawingName) Then
            Return
        End If
        ' The drawing-name column is bound to a HashSet of border IDs.
        Dim drawingIDs As HashSet(Of Long) = CType(e.Value, HashSet(Of Long))
        If drawingIDs.Count = 0 Then
            e.DisplayText = "未选择"
            Return
        End If
        Dim drawingName As String = Nothing
        For Each drawingID As Long In drawingIDs
            If Not dicBorderMapping.ContainsKey(drawingID) Then
                Continue For
            End If
            ' Concatenating onto Nothing acts like an empty string. IDs {5, 9} with names A and B
            ' build ",A,B", and Mid from position 2 gives "A,B". IDs with no record are skipped,
            ' and if none are known the cell shows the not-selected text.
            drawingName &= "," & CStr(dicBorderMapping(drawingID).Value)
        Next
        If String.IsNullOrEmpty(drawingName) Then
            e.DisplayText = "未选择"
            Return
        End If
        e.DisplayText = Mid(drawingName, 2)
    End Sub

    Private Sub gvwAxisCode_CustomDrawRowIndicator(sender As Object, e As RowIndicatorCustomDrawEventArgs) Handles gvwAxisCode.CustomDrawRowIndicator
        If e.RowHandle >= 0 AndAlso e.Info.IsRowIndicator Then
            ' Shows 1-based row numbers in the indicator column.
            e.Info.DisplayText = (e.RowHandle + 1).ToString()
        End If
    End Sub

    Private Sub riPceDrawingName_CloseUp(sender As Object, e As CloseUpEventArgs) Handles riPceDrawingName.CloseUp
        Dim axisComponentCopyData As AxisComponentCopyData = CType(gvwAxisCode.GetFocusedRow(), AxisComponentCopyData)
        ' Replaces the row's whole selection with exactly the nodes that are checked when the
        ' popup closes.
        axisComponentCopyData.DrawingIdItem.Clear()
        For Each pair As KeyValuePair(Of Long, TreeListNode) In dicNodeMapping
            If Not pair.Value.Checked Then
                Continue For
            End If
            axisComponentCopyData.DrawingIdItem.Add(pair.Key)
        Next
    End Sub

    Private Sub riPceDrawingName_Popup(sender As Object, e As EventArgs) Handles riPceDrawingName.Popup
        If tlDrawing.FocusedNode Is Nothing Then
            Return
        End If
        If dicNodeMapping.Count = 0 Then
            ' Only top-level nodes are enumerated, so child nodes never get a checkbox mapping.
            For Each treeListNode As TreeListNode In tlDrawing.Nodes
                Dim nb As NewBorder = CType(tlDrawing.GetDataRecordByNode(treeListNode), NewBorder)
                dicNodeMapping.Add(nb.myBorder.ID, treeListNode)
            Next
        End If

        ' When the focused node has no previous sibling, the catalogue is updated for the first
        ' node.
        If tlDrawing.FocusedNode.PrevNode Is Nothing AndAlso tlDrawing.Nodes.Count > 0 Then
            Dim nextBorder As NewBorder = CType(tlDrawing.GetDataRecordByNode(tlDrawing.Nodes(0)), NewBorder)
            DbUpdateUtil.UpdateDrawingCatalogue(nextBorder.Value, nextBorder.myBorder.ID)
        End If

        Dim axisComponentCopyData As AxisComponentCopyData = CType(gvwAxisCode.GetFocusedRow(), AxisComponentCopyData)
        For Each pair As KeyValuePair(Of Long, TreeListNode) In dicNodeMapping
            ' Restores check marks from the focused row, so each row keeps its own selection in
            ' the shared tree.
            pair.Value.Checked = axisComponentCopyData.DrawingIdItem.Contains(pair.Key)
        Next
    End Sub

    Private Sub riPceDrawingName_QueryDisplayText(sender As Object, e As QueryDisplayTextEventArgs) Handles riPceDrawingName.QueryDisplayText
        ' Values that are not ID sets keep the editor's default text.
        If Not (TypeOf e.EditValue Is HashSet(Of Long)) Then
            Return
        End If
        Dim drawingIDs As HashSet(Of Long) = CType(e.EditValue, HashSet(Of Long))
        If drawingIDs.Count = 0 Then
            e.DisplayText = "未选择"
            Return
        End If
        Dim drawingName As String = Nothing
        For Each drawingID As Long In drawingIDs
            If Not dicBorderMapping.ContainsKey(drawingID) Then
                Continue For
            End If
            drawingName &= "," & CStr(dicBorderMapping(drawingID).Value)
        Next
        If String.IsNullOrEmpty(drawingName) Then
            e.DisplayText = "未选择"
            Return
        End If
        e.DisplayText = Mid(drawingName, 2)
    End Sub

    Private Sub riTxtAxisCode_KeyPress(sender As Object, e As KeyPressEventArgs) Handles riTxtAxisCode.KeyPress, riPceTargetAxisCode.KeyPress
        Select Case e.KeyChar
            ' Common dash and tilde keys become the full-width tilde that the range regex
            ' requires.
            Case "-"c, "`"c, "~"c, "·"c
                e.KeyChar = "～"c
            Case "，"c
                e.KeyChar = ","c
            Case " "c
                ' Setting the key to character 0 drops spaces from the input.
                e.KeyChar = ChrW(0)
        End Select
    End Sub

    Private Sub tlDrawing_FocusedNodeChanged(sender As Object, e As FocusedNodeChangedEventArgs) Handles tlDrawing.FocusedNodeChanged
        ' Each focus change in the tree updates the drawing catalogue with the newly focused
        ' node's name and ID.
        Dim nextBorder As NewBorder = CType(tlDrawing.GetDataRecordByNode(tlDrawing.FocusedNode), NewBorder)
        DbUpdateUtil.UpdateDrawingCatalogue(nextBorder.Value, nextBorder.myBorder.ID)
    End Sub

End Class
