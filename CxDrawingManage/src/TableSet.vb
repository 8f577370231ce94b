' Lets the user pick which columns of a DevExpress grid view are visible, using a checkbox list on
' a form. ShowFrom stores the grid view and a table type number, then shows the form. Its Load
' handler adds one item per column, checked when the column is visible. The OK button writes the
' checks back to the columns, while the other buttons only change checks or close. Closing clears
' the shared open flag that matches the table type.
Imports DevExpress.XtraGrid

Public Class TableSet
    ''' <summary>
    ''' Only FormClosed in this class sets these flags back to False, each for the type number 1 to
    ''' 5 stored by ShowFrom.
    ''' </summary>
    Public Shared IsOpentJc As Boolean = False
    Public Shared IsOpentPole As Boolean = False
    Public Shared IsOpentBeam As Boolean = False
    Public Shared IsOpentWall As Boolean = False
    Public Shared IsOpentMcd As Boolean = False

    Dim GridViewData As Views.Grid.GridView
    ''' <summary>
    ''' Stays -1 until ShowFrom sets it, and a value outside 1 to 5 leaves every flag untouched on
    ''' close.
    ''' </summary>
    Dim typeTable As Integer = -1

    ''' <summary>
    ''' 打开设置面板
    ''' </summary>
    ''' <param name="GridView1">表格数据源</param>
    ''' <param name="pForm">父窗体</param>
    Public Function ShowFrom(ByVal GridView1 As Views.Grid.GridView, ByVal pForm As Form, _
                             ByVal pTypeTable As Integer) As Boolean

        ' Load reads GridViewData, so it has to be assigned before Show raises Load.
        GridViewData = GridView1
        typeTable = pTypeTable
        Me.Show(pForm)

        Return True
    End Function


    Private Sub HeadersSet_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim cols As Columns.GridColumnCollection
        cols = GridViewData.Columns

        For Each col As Columns.GridColumn In cols
            Dim lstview As ListViewItem = ListView1.Items.Add(col.ToString)
            ' The item name is the column's ToString text, which the OK handler matches against
            ' columns.
            lstview.Name = col.ToString

            If col.Visible Then
                lstview.Checked = True
            End If
        Next

    End Sub

    Private Sub SimpleButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton1.Click


        Dim lstCheck As New List(Of String)
        Dim lstCheckNot As New List(Of String)
        For Each ckList As ListViewItem In ListView1.Items
            If ckList.Checked Then
                lstCheck.Add(ckList.Name)
            End If

            If Not ckList.Checked Then
                lstCheckNot.Add(ckList.Name)
            End If

        Next

        Dim i As Integer
        ' Hiding runs before showing, and each name changes only the first column whose text
        ' matches.
        For Each Text As String In lstCheckNot
            For i = 0 To GridViewData.Columns.Count - 1
                If GridViewData.Columns(i).ToString = Text Then
                    GridViewData.Columns(i).Visible = False
                    Exit For
                End If
            Next
        Next

        For Each text As String In lstCheck
            For i = 0 To GridViewData.Columns.Count - 1
                If GridViewData.Columns(i).ToString = text Then
                    GridViewData.Columns(i).Visible = True
                    Exit For
                End If
            Next
        Next

        ' intIndex starts at 0. Visible columns are renumbered in collection order, so with A
        ' visible, B hidden and C visible, A gets 0 and C gets 1.
        Dim intIndex As Integer
        For Each col As Columns.GridColumn In GridViewData.Columns
            If col.Visible = False Then
                Continue For
            End If

            col.VisibleIndex = intIndex
            intIndex = intIndex + 1
        Next

        Me.Close()

    End Sub

    Private Sub SimpleButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton2.Click

        For Each itm As ListViewItem In ListView1.Items
            itm.Checked = True
        Next

    End Sub

    Private Sub SimpleButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton3.Click

        ' Flips every check, so A checked and B unchecked become A unchecked and B checked.
        For Each itm As ListViewItem In ListView1.Items

            If Not itm.Checked Then
                itm.Checked = True
            Else
                itm.Checked = False
            End If

        Next

    End Sub

    Private Sub SimpleButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton4.Click
        Me.Close()
    End Sub

    Private Sub TableSet_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed


        ' Clears only the flag for the stored type, so type 3 resets IsOpentBeam.
        If typeTable = 1 Then
            IsOpentJc = False
        ElseIf typeTable = 2 Then
            IsOpentPole = False
        ElseIf typeTable = 3 Then
            IsOpentBeam = False
        ElseIf typeTable = 4 Then
            IsOpentWall = False
        ElseIf typeTable = 5 Then
            IsOpentMcd = False
        End If

    End Sub
End Class
