' Keeps the column mapping of an imported source grid in step with the standard headers and
' refreshes the preview grid from it. A change in a header filter box reloads the header choices,
' reloads the data and then rebuilds the preview list. The preview list holds only the visible
' items of LisJCData. The clear button empties the source columns, the data and the failed ids,
' then refreshes the preview so it shows nothing.
Imports BelneVia
Imports DataGridViewDropList
Imports Microsoft.VisualBasic.Collection

Partial Public Class JCTableChangeForm
    Inherits BelneVia.Command.ExcuteFormCmdBase
    Implements PickBoxChange1

#Region "需求变更"

    Private Sub SelectedIndexChanged(sender As Object, e As EventArgs)
        Dim headerFilterBox As DataGridViewDropList.FilterListBox = sender
        ' A cleared selection changes nothing, so nothing is reloaded.
        If headerFilterBox.SelectedItem Is Nothing Then
            Exit Sub
        End If

        ' Headers are settled first so the data load and the preview rebuild see the final
        ' mapping.
        LoadColumHeader()   'load 下拉列表内容
        InitLisJCData()     'load 过滤过的数据，直接照搬源grd
        Loadgrddest()
    End Sub

    ''' <summary>
    ''' 加载下拉列表中的选项，筛选列别，已有源数据的滤除
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadColumHeader()
        ' Keyed by header text, so JcColumnHeaders must be distinct or Add raises an error.
        Dim icoll As New Collection
        For i As Integer = 0 To TableCurrency.JcColumnHeaders.Length - 1
            icoll.Add(TableCurrency.JcColumnHeaders(i), TableCurrency.JcColumnHeaders(i))
        Next

        If grdSrcData.ColumnCount > 2 Then
            ' The first two columns are never mapped.
            For i1 As Integer = 2 To grdSrcData.ColumnCount - 1
                Dim temName As String = grdSrcData.Columns(i1).HeaderText
                ' Removing claimed headers gives each standard header to at most one column. With
                ' headers A, B, C and columns B, X, column X becomes NOMATCH and each list offers
                ' NOMATCH, A, C.
                If icoll.Contains(temName) Then
                    icoll.Remove(temName)
                Else
                    grdSrcData.Columns(i1).HeaderText = NOMATCH
                End If
            Next
        End If


        For i2 As Integer = 2 To grdSrcData.ColumnCount - 1
            Dim Head As DataGridViewDropList.DataGridViewDropListColumnHeader = CType(grdSrcData.Columns(i2), DataGridViewTextBoxColumn).HeaderCell
            Head.dropDownListBox.Items.Clear()
            Head.dropDownListBox.Items.Add(NOMATCH)
            ' Collection indexes start at 1.
            For i3 As Integer = 1 To icoll.Count
                Head.dropDownListBox.Items.Add(icoll(i3))
            Next
        Next


    End Sub

    ''' <summary>
    ''' 加载可预览或提交的数据GridControl
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Loadgrddest()
        ' This shared flag is raised only while the preview list is rebuilt and refreshed.
        CxDrawingManage.JCTableChangeForm.isNoEditAdding = True
        filterLisJCData.Clear()
        For Each header As JCData In LisJCData
            If header.Visible = True Then
                filterLisJCData.Add(header)
            End If
        Next
        Me.GridDest.RefreshDataSource()
        CxDrawingManage.JCTableChangeForm.isNoEditAdding = False
    End Sub


    Private Sub SpbClear_Click(sender As Object, e As EventArgs) Handles SpbClear.Click
        grdSrcData.Columns.Clear()
        LisJCData.Clear()
        lisNoSuccessId.Clear()
        ' LisJCData is now empty, so the preview is left empty.
        Loadgrddest()
        IsMatch = False
    End Sub
#End Region

End Class
