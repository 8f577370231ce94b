' A dialog sets the spacing and count of grid lines in X and Y on a CAD control, and whether the
' 基线 layer is shown. Load fills the text boxes from the public fields and matches the checkbox to
' the layer's current visibility. Confirm copies the text back into those fields, then hands the
' saved list to a ToolFunc, which erases the old lines and draws new ones. The checkbox changes
' layer visibility at once, not on confirm. CurrCadObj must be set before the form loads.
Imports AxMxDrawXLib
Imports RaldaZa.MxBase.Layer

Public Class SetGrid
    'CAD控件
    Public CurrCadObj As AxMxDrawX
    '记录上一次的基线值
    Public lisbaseLine As New List(Of String)
    ''' <summary>
    ''' These fields are read on Load and overwritten on confirm, so values persist between showings
    ''' of one form instance.
    ''' </summary>
    Public StoredDistanceX As String = "5436"
    Public numX As String = "7814"
    Public StoredDistanceY As String = "5436"
    Public numY As String = "7814"

    Private Sub SetGrid_Load(sender As Object, e As EventArgs) Handles Me.Load
        TextEditDistanceX.Text = StoredDistanceX
        TextEditNumberX.Text = numX
        TextEditDistanceY.Text = StoredDistanceY
        TextEditNumberY.Text = numY
        '检查控制图层是否可视
        If LayerOperate.IsLayerVisible(CurrCadObj, "基线") Then
            ' Changing Checked raises CheckedChanged, which sets the layer's visibility again and
            ' refreshes the display.
            CheckEdit1.Checked = True
        Else
            CheckEdit1.Checked = False
        End If
    End Sub

    '取出数据
    Public Function GetGridData() As GridData
        ' Returns the text boxes' current strings unchecked, not the stored fields.
        Dim gd As New GridData()
        gd.DistanceX = TextEditDistanceX.Text
        gd.NumberX = TextEditNumberX.Text
        gd.DistanceY = TextEditDistanceY.Text
        gd.NumberY = TextEditNumberY.Text
        Return gd
    End Function
    Private Sub spbRecover_Click(sender As Object, e As EventArgs) Handles spbRecover.Click
        TextEditDistanceX.Text = "5436"
        TextEditNumberX.Text = "7814"
        TextEditDistanceY.Text = "5436"
        TextEditNumberY.Text = "7814"
        ' Reset leaves the stored fields as they are until confirm, but it makes the layer visible
        ' at once through CheckedChanged.
        CheckEdit1.Checked = True
    End Sub

    Private Sub spbMakeSure_Click(sender As Object, e As EventArgs) Handles spbMakeSure.Click
        StoredDistanceX = TextEditDistanceX.Text
        numX = TextEditNumberX.Text
        StoredDistanceY = TextEditDistanceY.Text
        numY = TextEditNumberY.Text

        '删除原来的基线
        '生成基线条数以及距离
        Dim tf As New ToolFunc

        '记录上一次的基线
        tf.lisbaseLine = Me.lisbaseLine

        ' Erasing comes first so the recorded old lines are gone before the new set is drawn.
        tf.eraseBaseLine(CurrCadObj)
        tf.drawBaseLine(CurrCadObj, TextEditDistanceX.Text, TextEditNumberX.Text, TextEditDistanceY.Text, TextEditNumberY.Text)
        Me.Close()
    End Sub

    Private Sub spbMakeCancle_Click(sender As Object, e As EventArgs) Handles spbMakeCancle.Click
        Me.Close()
    End Sub

    Private Sub CheckEdit1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckEdit1.CheckedChanged
        If CheckEdit1.Checked Then
            LayerOperate.SetLayerVisible(CurrCadObj, "基线", True)
            CurrCadObj.UpdateDisplay()
        Else
            LayerOperate.SetLayerVisible(CurrCadObj, "基线", False)
            CurrCadObj.UpdateDisplay()
        End If
    End Sub

    Private Sub SetGrid_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' This runs after every close, so DialogResult ends as Cancel whether confirm or cancel
        ' closed the form.
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Public Class GridData
        Public Property DistanceX As String
        Public Property NumberX As String
        Public Property DistanceY As String
        Public Property NumberY As String
    End Class
End Class
