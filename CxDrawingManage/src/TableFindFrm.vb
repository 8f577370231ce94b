' Provides find-and-replace over the DataGridView passed in through mDataGridView, matching whole
' cell text case-insensitively and skipping the first two columns. FindData rebuilds listFindCell
' only when the search text changes, tinting matches and marking the first as current. Every
' button handler calls FindData before acting on the list. Find Next moves the current-match
' marker forward, wraps to the start and skips cells already replaced. mBaseColor is captured on
' load, before any search, because searches and closing repaint cells with it.
Imports System.Windows.Forms
Imports System.Drawing
Imports MxDrawXLib

Public Class TableFindFrm
    Public mDataGridView As DataGridView
    Public mBaseColor As Color
    ''' <summary>
    ''' Wraps one matched cell; isChange marks it as already replaced so Find Next skips it, and
    ''' isSelect marks it as the current match.
    ''' </summary>
    Public Class FindCell
        Public mDataGridViewCell As DataGridViewCell = Nothing
        Public isChange As Boolean = False
        Public isSelect As Boolean = False
        Public Sub New(ByVal pDataGridViewCell As DataGridViewCell)
            mDataGridViewCell = pDataGridViewCell
        End Sub
    End Class
    Public listFindCell As New List(Of FindCell)
    ''' <summary>
    ''' Upper-cased text of the previous search; comparing against it decides whether the match list
    ''' is rebuilt or kept.
    ''' </summary>
    Public lastStr As String = ""
    ''' <summary>
    ''' isRefresh is set True only when the list is rebuilt and is never reset here, so callers pass
    ''' in False to tell a fresh search from stepping onward.
    ''' </summary>
    Public Sub FindData(ByRef isRefresh As Boolean)
        ' Selection is cleared on every call, even when the search text is empty.
        mDataGridView.ClearSelection()
        If txtFindText.Text = "" Then
            Exit Sub
        End If
        Dim findStr As String = txtFindText.Text
        findStr = findStr.ToUpper
        ' Repeating the same text keeps listFindCell, its isChange flags and the current position,
        ' and no cell colours are reapplied.
        If findStr <> lastStr Then
            listFindCell.Clear()
            For nRow As Integer = 0 To mDataGridView.RowCount - 1
                Dim nDataGridViewRow As DataGridViewRow
                nDataGridViewRow = mDataGridView.Rows(nRow)
                For Each _DataGridViewCell As DataGridViewCell In nDataGridViewRow.Cells
                    If _DataGridViewCell.Value Is Nothing Then Continue For
                    If _DataGridViewCell.ColumnIndex = 0 OrElse _DataGridViewCell.ColumnIndex = 1 Then
                        Continue For
                    End If
                    Dim strValue As String = _DataGridViewCell.Value.ToString
                    ' The match is on the whole value, not a substring: searching "ab" matches
                    ' "AB" but not "ABC".
                    If strValue.ToUpper() = findStr Then
                        _DataGridViewCell.Style.BackColor = Color.BurlyWood
                        listFindCell.Add(New FindCell(_DataGridViewCell))
                    Else
                        ' Non-matching cells go back to the base colour, so highlights from an
                        ' earlier search disappear.
                        _DataGridViewCell.Style.BackColor = mBaseColor
                    End If
                Next
            Next
            If listFindCell.Count > 0 Then
                listFindCell(0).isSelect = True
            End If
            isRefresh = True
        End If
        lastStr = findStr
    End Sub
    Private Sub btnReplaceAll_Click(sender As Object, e As EventArgs) Handles btnReplaceAll.Click
        Dim boolRef As Boolean = False
        If txtFindText.Text = "" Then
            Exit Sub
        End If
        ' Because lastStr still equals the search text after a replace, later calls keep the old
        ' list, and replaced cells stay in it flagged by isChange.
        FindData(boolRef)
        For Each _FindCell As FindCell In listFindCell
            _FindCell.mDataGridViewCell.Value = txtReplaceText.Text
            _FindCell.isChange = True
            _FindCell.mDataGridViewCell.Style.BackColor = mBaseColor
            _FindCell.mDataGridViewCell.Selected = _FindCell.isSelect
        Next
        mDataGridView.Refresh()
    End Sub

    Private Sub btnReplaceOne_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReplaceOne.Click
        Dim boolRef As Boolean = False
        If txtFindText.Text = "" Then
            Exit Sub
        End If
        FindData(boolRef)
        For Each _FindCell As FindCell In listFindCell
            ' Only the current match is replaced, and its isSelect stays True, so Find Next
            ' resumes from it.
            If _FindCell.isSelect Then
                _FindCell.mDataGridViewCell.Value = txtReplaceText.Text
                _FindCell.isChange = True
                _FindCell.mDataGridViewCell.Style.BackColor = mBaseColor
                _FindCell.mDataGridViewCell.Selected = _FindCell.isSelect
            End If
        Next
        mDataGridView.Refresh()
    End Sub

    Private Sub btnFindNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFindNext.Click
        Dim boolRef As Boolean = False
        FindData(boolRef)
        ' After a fresh search, only the first match, if any, ends up selected.
        If boolRef Then
            For Each _FindCell As FindCell In listFindCell
                _FindCell.mDataGridViewCell.Selected = _FindCell.isSelect
            Next
        Else
            Dim lastSelectIndex As Integer = 0
            For index As Integer = 0 To listFindCell.Count - 1
                Dim _FindCell As FindCell = listFindCell(index)
                If _FindCell.isSelect Then
                    _FindCell.isSelect = False
                    lastSelectIndex = index
                    Exit For
                End If
            Next
            ' Example with three matches and the current one at index 2: lastSelectIndex becomes
            ' 3, which exceeds 2, so the message shows and the search restarts at 0. If none was
            ' current, the index goes from 0 to 1, skipping index 0.
            lastSelectIndex += 1
            If (listFindCell.Count > 0) Then
                If lastSelectIndex > listFindCell.Count - 1 Then
                    MsgBox("查找完成！", MsgBoxStyle.OkOnly, "")
                    lastSelectIndex = 0
                End If
                Dim isFind As Boolean = False
                For index As Integer = lastSelectIndex To listFindCell.Count - 1
                    If listFindCell(index).isChange = False Then
                        listFindCell(index).mDataGridViewCell.Selected = True
                        listFindCell(index).isSelect = True
                        isFind = True
                        Exit For
                    End If
                Next
                ' Wrap-around pass over the indexes before the start; if every match has been
                ' replaced, nothing is selected.
                If isFind = False Then
                    For index As Integer = 0 To lastSelectIndex - 1
                        If listFindCell(index).isChange = False Then
                            listFindCell(index).mDataGridViewCell.Selected = True
                            listFindCell(index).isSelect = True
                            Exit For
                        End If
                    Next
                End If
            End If
        End If
        mDataGridView.Refresh()
    End Sub
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub


    Private Sub TableFindFrm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        For nRow As Integer = 0 To mDataGridView.RowCount - 1
            Dim nDataGridViewRow As DataGridViewRow
            nDataGridViewRow = mDataGridView.Rows(nRow)
            For Each _DataGridViewCell As DataGridViewCell In nDataGridViewRow.Cells
                If _DataGridViewCell.Value Is Nothing Then Continue For
                ' mBaseColor comes from the style of the first cell that has a value and is later
                ' applied to all non-empty cells.
                mBaseColor = _DataGridViewCell.Style.BackColor
                Exit Sub
            Next
        Next
    End Sub

    Private Sub TableFindFrm_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        For nRow As Integer = 0 To mDataGridView.RowCount - 1
            Dim nDataGridViewRow As DataGridViewRow
            nDataGridViewRow = mDataGridView.Rows(nRow)
            For Each _DataGridViewCell As DataGridViewCell In nDataGridViewRow.Cells
                If _DataGridViewCell.Value Is Nothing Then Continue For
                ' Closing repaints every non-empty cell with the base colour, removing search
                ' highlights.
                _DataGridViewCell.Style.BackColor = mBaseColor
            Next
        Next
    End Sub
End Class
