''' <summary>
''' Resolves overlaps between column rebar annotations and already drawn ones, using a list handed
''' over through Init. Confirm replaces each entry's old annotation with a new column annotation
''' linked to its rebar instance. Cancel removes that floor from the entry's own rebar. With
''' CheckBox1 ticked all remaining entries are handled in one click, otherwise only the first. Once
''' the list is empty, the dialog result becomes Yes or No.
''' </summary>
Public Class XsymbleCoverTip

    ''' <summary>
    ''' Counts annotations created by SureColumn across clicks, so the caller can read it
    ''' afterwards.
    ''' </summary>
    Public newCount As Integer = 0
    Private listSameData As List(Of BulkSampleCustom.SameData)

    ''' <summary>
    ''' Only the reference is kept, so entries the buttons remove also disappear from the caller's
    ''' list.
    ''' </summary>
    Public Sub Init(listSameData As List(Of BulkSampleCustom.SameData))
        Me.listSameData = listSameData
    End Sub

    Private Sub SpbTrue_Click(sender As Object, e As EventArgs) Handles SpbTrue.Click
        SureColumn()
    End Sub

    Private Sub SpbCancle_Click(sender As Object, e As EventArgs) Handles SpbCancle.Click
        CancleColumn()
    End Sub

    ''' <summary>
    ''' 删除显示图层的钢筋柱
    ''' </summary>
    Private Sub DeleteColumnRebarFloor(ByVal tem As BulkSampleCustom.SameData)
        ' Every other rebar with the same full name loses this floor; the Id check leaves the
        ' entry's own instance untouched.
        For Each columnReboar In ManageDeclare.projDBManage.mXSymbleColumnRebar.listXInstanceColumnRebar
            If columnReboar.Id = tem.pXInstanceColumnRebar.Id Then
                Continue For
            End If
            If columnReboar.mFullName = tem.pXInstanceColumnRebar.mFullName Then
                columnReboar.DeleteFloor(tem.pFloorId)
            End If
        Next
    End Sub

    ''' <summary>
    ''' 将一个相同数据的柱配筋覆盖标注修改为新标注
    ''' </summary>
    Private Sub SureColumn()
        If CheckBox1.Checked Then
            Dim i As Integer = 0
            ' i stays 0, so each pass takes the current head and Remove shrinks the list until it
            ' is empty.
            Do While listSameData.Count <> 0
                Dim tem As BulkSampleCustom.SameData = listSameData(i)
                '将旧标注删除
                ManageDeclare.projDBManage.MxDraw.DeleteByXSymble(tem.aimXSymble, True)
                '创建新标注
                Dim newXSymbleColunm As RenraRio.XDbSymble.XSymbleColunm = ManageDeclare.projDBManage.MxDraw.CreateXSymbleColunm(tem.pXInstanceColumnRebar.mName, tem.pFloorId, tem.pXInstanceColumnRebar.GetEageLine())
                '关联柱
                newXSymbleColunm.columnRebarHandle = tem.pXInstanceColumnRebar.GetHandle()

                newCount += 1
                '删除相同柱子配筋图层的配筋
                DeleteColumnRebarFloor(tem)

                listSameData.Remove(tem)
            Loop
        Else
            ' Exit For right after Remove ends the enumeration before the changed list is read
            ' again, which would throw.
            For Each tem As BulkSampleCustom.SameData In listSameData
                '将旧标注删除
                ManageDeclare.projDBManage.MxDraw.DeleteByXSymble(tem.aimXSymble, True)
                '创建新标注
                Dim newXSymbleColunm As RenraRio.XDbSymble.XSymbleColunm = ManageDeclare.projDBManage.MxDraw.CreateXSymbleColunm(tem.pXInstanceColumnRebar.mName, tem.pFloorId, tem.pXInstanceColumnRebar.GetEageLine())
                '关联柱
                newXSymbleColunm.columnRebarHandle = tem.pXInstanceColumnRebar.GetHandle()

                newCount += 1
                '删除相同柱子配筋图层的配筋
                DeleteColumnRebarFloor(tem)

                listSameData.Remove(tem)

                If listSameData.Count <> 0 Then
                    ' Shows the next pending entry's floor number and annotation name for the next
                    ' click.
                    Label1.Text = "第" & ManageDeclare.projDBManage.FloorManager.GetFloorLevelByFloorId(listSameData(0).pFloorId).NumDisplay & "层中有柱" & listSameData(0).aimXSymble.FullName & "与已绘制的柱配筋重叠。"
                End If
                Exit For
            Next
        End If
        ' Setting DialogResult closes a modally shown form; while entries remain it stays open.
        If listSameData.Count = 0 Then
            DialogResult = DialogResult.Yes
        End If
    End Sub

    ''' <summary>
    ''' 取消标注柱配筋
    ''' </summary>
    Private Sub CancleColumn()
        If CheckBox1.Checked Then
            Dim i As Integer = 0
            Do While listSameData.Count <> 0
                Dim tem As BulkSampleCustom.SameData = listSameData(i)
                ' Cancelling creates no annotation and keeps the old one.
                tem.pXInstanceColumnRebar.DeleteFloor(tem.pFloorId)
                listSameData.Remove(tem)
            Loop
        Else
            For Each tem As BulkSampleCustom.SameData In listSameData
                tem.pXInstanceColumnRebar.DeleteFloor(tem.pFloorId)
                listSameData.Remove(tem)
                If listSameData.Count <> 0 Then
                    Label1.Text = "第" & ManageDeclare.projDBManage.FloorManager.GetFloorLevelByFloorId(listSameData(0).pFloorId).NumDisplay & "层中有柱" & listSameData(0).aimXSymble.FullName & "与已绘制的柱配筋重叠。"
                End If
                Exit For
            Next
        End If
        If listSameData.Count = 0 Then
            DialogResult = DialogResult.No
        End If
    End Sub

End Class
