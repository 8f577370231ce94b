' Lists text search results from a CAD drawing in a grid, lets the user jump to a result's drawing
' entity, export the rows to an .xls file, and close the window. Double-clicking a row selects the
' entity with that row's ObjectID and brings it into view. Export writes a header row and then one
' row per result to an NPOI HSSF workbook, reporting progress as it goes. Closing erases the
' parent search form's lisBlockExplodeEntities and shows that form again.
Imports System.ComponentModel
Imports DevExpress.XtraGrid.Views.Grid
Imports MxDrawXLib
Imports NPOI.SS.UserModel
Imports NPOI.HSSF.UserModel
Imports System.IO
Imports NPOI
Imports DevControlEx
Public Class TextResultFrm
    Public MxCadObj As AxMxDrawXLib.AxMxDrawX
    Public pForm As CADTextSearchFrm = Nothing
    Private Sub gvwColorSetting_DoubleClick(sender As Object, e As EventArgs) Handles gvwColorSetting.DoubleClick
        Dim mEntityInf As StringData = gvwColorSetting.GetFocusedRow()
        ' The selection is cleared outside the Try, so it is emptied even if the focused entity
        ' then fails to select.
        Me.MxCadObj.ClearCurrentSelect()
        Try
            MxCadObj.AddCurrentSelect(mEntityInf.Data.ObjectID, True, False)
            MxCadObj.PutEntityInView(mEntityInf.Data.ObjectID, 80)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnRangeSearch_Click(sender As Object, e As EventArgs) Handles btnRangeSearch.Click
        Me.Close()
    End Sub


    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim Data As List(Of StringData) = gvwColorSetting.DataSource
        If ExportExcel(Data) Then
            MessageBox.Show("导出完成！", "提示")
        End If
    End Sub
    Public Function ExportExcel(ProperData As List(Of StringData)) As Boolean
        Dim dialog As New SaveFileDialog()
        dialog.Title = "导出"
        dialog.FileName = "导出文件"
        dialog.Filter = "导出文件(*.xls)|*.xls"

        If (dialog.ShowDialog() = DialogResult.OK) Then
            SingleProgress.Start(PubModule.AppUiManager.MainForm)
            Dim book As New HSSFWorkbook()
            Dim booksheet As ISheet = book.CreateSheet("查询结果")
            SetRow(booksheet, 0, {"大类", "文字"}.ToList)
            ' Data rows start at index 1 because row 0 holds the header.
            Dim Num As Integer = 1
            For i = 0 To ProperData.Count - 1
                ' The value is a percentage, so with 4 results the second row reports 2 / 4 * 100
                ' = 50.
                SingleProgress.SetProgress("正在导出Excel", (i + 1) / ProperData.Count * 100)
                Dim Data As StringData = ProperData(i)
                SetRow(booksheet, Num, {Data.pClass, Data.pWord}.ToList)
                Num += 1
            Next

            Try
                Using file As FileStream = System.IO.File.Create(dialog.FileName)
                    book.Write(file)
                End Using
            Catch ex As Exception
                MsgBox("导出失败，请关闭文件再次尝试！", MsgBoxStyle.Information, "提示")
                SingleProgress.Close()
                Return False
            End Try
            SingleProgress.Close()
            Return True
        End If
        ' A cancelled dialog returns False without starting the progress display.
        Return False
    End Function
    Public Sub SetRow(table As ISheet, rowIndex As Integer, strList As List(Of String))
        Dim row = table.CreateRow(rowIndex)
        For i = 0 To strList.Count - 1
            Dim cell As ICell = row.CreateCell(i)
            cell.SetCellValue(strList(i))
        Next

    End Sub


    Private Sub TextResultFrm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If pForm IsNot Nothing Then
            For Each Entity In pForm.lisBlockExplodeEntities
                ' Erase failures are skipped one entity at a time, so the remaining entities are
                ' still erased and the form is still shown.
                Try
                    Entity.Erase()
                Catch
                End Try
            Next
            pForm.Visible = True
        End If

        ' The guidance text is reset whether or not pForm was set.
        PubModule.AppUiManager.GuidanceTool.SetInfo("选择图元")
    End Sub

End Class
