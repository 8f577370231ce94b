Imports RenraRio.DB

''' <summary>
''' Picks the frames (borders) of the project's drawings to publish: every frame of every drawing is
''' listed as "drawing / frame"; listExportBorder holds the ticked ones after OK, and none otherwise.
''' </summary>
Public Class ExportDwgSelectFrm
    Inherits Form

    Public listExportBorder As New List(Of Border)

    Private ReadOnly mList As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
    Private ReadOnly mBorders As New List(Of Border)

    Public Sub New()
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(360, 420)
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
        Dim cancel As New Button With {.Text = "取消", .DialogResult = DialogResult.Cancel}
        Dim ok As New Button With {.Text = "确定", .DialogResult = DialogResult.OK}
        buttons.Controls.Add(cancel)
        buttons.Controls.Add(ok)
        Controls.Add(mList)
        Controls.Add(buttons)
        AcceptButton = ok
        CancelButton = cancel

        For Each drawing In m_App.DbM.ProjectDb.GetDrawings()
            For Each border In drawing.DrawingBorders
                mBorders.Add(border)
                mList.Items.Add(drawing.Name & " / " & border.Name)
            Next
        Next
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        listExportBorder.Clear()
        If DialogResult = DialogResult.OK Then
            For Each index As Integer In mList.CheckedIndices
                listExportBorder.Add(mBorders(index))
            Next
        End If
        MyBase.OnFormClosed(e)
    End Sub
End Class
