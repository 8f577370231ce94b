' Lets the user pick component types from a checklist filled from the system database,
' pre-checking those already in ComponentTypes and writing the checked ones back when OK is
' clicked. The selection and check events drive each other so that one item stays checked and
' selected.
Option Strict Off
Option Explicit On

Imports RenraRio
Imports DevExpress.XtraEditors
Public Class frmDrawingTypeSet

    ''' <summary>
    ''' Load reads this, so the caller must set it before showing the form.
    ''' </summary>
    Public Property ComponentTypes As String()

    Private Sub frmDrawingTypeSet_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim lstComponentType As List(Of String) = AppDbManager.SystemDb.ComponentType.NewGetListType(DbManager.NodeName)

        For Each str As String In lstComponentType
            Dim item As ListViewItem = lvwComponentType.Items.Add(str)
            ' The match is an exact, case-sensitive string comparison.
            If System.Linq.Enumerable.Contains(ComponentTypes, item.Text) Then
                item.Checked = True
            End If
        Next


    End Sub

    Private Sub SimpleButton3_Click(sender As Object, e As EventArgs) Handles SimpleButton3.Click
        Dim lstStr As New List(Of String)
        For Each item As ListViewItem In lvwComponentType.Items
            If item.Checked Then
                lstStr.Add(item.Text)
            End If
        Next

        ' Replaces the array with the checked texts in list order; if nothing is checked, it
        ' becomes empty.
        ComponentTypes = lstStr.ToArray
        ' Setting DialogResult closes a modal form.
        DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub SimpleButton4_Click(sender As Object, e As EventArgs) Handles SimpleButton4.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub


    Private Sub lvwComponentType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvwComponentType.SelectedIndexChanged
        ' Makes the checked state mirror the selection; with nothing selected, every item ends up
        ' unchecked.
        For Each item As ListViewItem In lvwComponentType.Items
            If item.Selected Then
                item.Checked = True
            Else
                item.Checked = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' When an item becomes checked, every other checked item with different text is unchecked and
    ''' deselected, and then this item is selected.
    ''' </summary>
    Private Sub lvwComponentType_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles lvwComponentType.ItemChecked
        If e.Item.Checked Then
            For Each item As ListViewItem In lvwComponentType.Items
                If item.Checked Then
                    If e.Item.Text <> item.Text Then
                        item.Checked = False
                        item.Selected = False
                    End If
                End If
            Next

            e.Item.Selected = True
        End If
    End Sub
End Class
