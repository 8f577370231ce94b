''' <summary>
''' Shows a help grid of term and definition pairs: on load it fills the list with two fixed entries
''' and binds it to the grid, and the button closes the form.
''' </summary>
Public Class HelpFrm
    Public Class TPFData
        Public Property pChar As String
        Public Property pDefinition As String
    End Class
    Public Datas As New List(Of TPFData)

    Private Sub HelpFrm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Datas.Add(New TPFData With {.pChar = "线宽类型", .pDefinition = "为柔性板上的焊盘进行镂空印制，暂定使用0.25线宽"})
        Datas.Add(New TPFData With {.pChar = "线宽溢出", .pDefinition = "线宽溢出指围绕此字符图层上的部分主图形（例如外框）等宽整体溢出的线宽，上述例子为每边溢出0.06线宽。"})
        ' Binding the list makes each TPFData property a grid column.
        gcColorSetting.DataSource = Datas
        gcColorSetting.RefreshDataSource()
    End Sub

    Private Sub btnRangeSearch_Click(sender As Object, e As EventArgs) Handles btnRangeSearch.Click
        ' Only closes the form, despite the button's name.
        Me.Close()
    End Sub
End Class
