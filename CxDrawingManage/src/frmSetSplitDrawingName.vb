Imports MxDrawXLib

''' <summary>
''' 拆分图纸: the name, floors and component types of a region cut out of a drawing.
''' As a dialog (ShowDialog, from SplitDrawing) it answers OK with the values, Retry to pick the name
''' from a text of the drawing, or Cancel. As a command (started with the owner window and a Boolean)
''' it lets the user draw the region with SplitDrawing1, shows itself with the picked name, and on
''' 确定 adds the region as a drawing border, then starts over for the next region until the user
''' leaves the picking.
''' </summary>
Public Class frmSetSplitDrawingName
    Inherits BelneVia.Command.ExcuteFormCmdBase

    ''' <summary>The rectangle drawn for the region while it waits for its name (command use).</summary>
    Public judgePolyLine As MxDrawPolyline
    ''' <summary>The lower-left and upper-right corners of the region (command use).</summary>
    Public keyCoordinate As KeyValuePair(Of MxDrawPoint, MxDrawPoint)
    ''' <summary>The floors, comma-separated, as CxDrawingManageDb.newAddDrawingBorderNode reads them.</summary>
    Public strFloor As String = ""
    ''' <summary>The component types, comma-separated.</summary>
    Public strGJ As String = ""

    Friend WithEvents txtName As New TextBox
    Friend WithEvents txtFloor As New TextBox
    Friend WithEvents txtType As New TextBox
    Friend WithEvents btnFloor As New Button
    Friend WithEvents btnType As New Button
    Friend WithEvents btnExtractName As New Button
    Friend WithEvents btnOK As New Button
    Friend WithEvents btnCancel As New Button

    Private mSelectView As Boolean

    Public Sub New()
        Me.Text = "拆分图纸"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(300, 140)
        Dim y = 10
        For Each row In {New Object() {"图纸名称", txtName, Nothing}, New Object() {"楼层", txtFloor, btnFloor}, New Object() {"构件类型", txtType, btnType}}
            Dim lbl As New Label With {.Text = CStr(row(0)), .AutoSize = False}
            lbl.SetBounds(8, y + 3, 64, 18)
            Dim box As TextBox = CType(row(1), TextBox)
            box.SetBounds(74, y, If(row(2) Is Nothing, 218, 188), 21)
            Me.Controls.Add(lbl)
            Me.Controls.Add(box)
            If row(2) IsNot Nothing Then
                Dim btn As Button = CType(row(2), Button)
                btn.Text = "..."
                btn.SetBounds(266, y - 1, 26, 23)
                Me.Controls.Add(btn)
            End If
            y += 30
        Next
        txtFloor.ReadOnly = True
        txtType.ReadOnly = True
        btnExtractName.Text = "提取名称"
        btnExtractName.SetBounds(8, 104, 80, 26)
        btnOK.Text = "确定"
        btnOK.SetBounds(136, 104, 75, 26)
        btnCancel.Text = "取消"
        btnCancel.SetBounds(217, 104, 75, 26)
        Me.Controls.AddRange(New Control() {btnExtractName, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
    End Sub

    ''' <summary>The name the region gets.</summary>
    Public Property SplitDrawingName As String
        Get
            Return txtName.Text.Trim()
        End Get
        Set(value As String)
            txtName.Text = If(value, "")
        End Set
    End Property

    Public Overrides Function GetName() As String
        Return "拆分图纸"
    End Function

    ''' <summary>inargs: the owner window, and whether to pick in the current view (passed on).</summary>
    Protected Overrides Function Executing(pCadObj As AxMxDrawXLib.AxMxDrawX, ParamArray inargs() As Object) As Boolean
        If inargs IsNot Nothing AndAlso inargs.Length > 0 Then Me.Owner = TryCast(inargs(0), Form)
        If inargs IsNot Nothing AndAlso inargs.Length > 1 Then mSelectView = CBool(inargs(1))
        PickNextRegion()
        Return True
    End Function

    ''' <summary>Hides the window and lets the user draw the next region.</summary>
    Private Sub PickNextRegion()
        Me.Visible = False
        SplitDrawingName = ""
        strFloor = ""
        strGJ = ""
        txtFloor.Text = ""
        txtType.Text = ""
        judgePolyLine = Nothing
        keyCoordinate = Nothing
        projDBManage.DrawingCadObj.MakeCurrentOcx()
        BelneVia.Command.ExcuteCmdManager.DoCommand(New SplitDrawing1(Me), Me, mSelectView)
    End Sub

    Private Sub btnFloor_Click(sender As Object, e As EventArgs) Handles btnFloor.Click
        Dim lst As New List(Of RenraRio.FloorLevel)
        If strFloor <> "" Then lst = projDBManage.FloorManager.GetFloorLevelsByAllDisplay(strFloor)
        Dim frmSetF As New CydeTro.frmFloorSet
        Dim retstring As String = Nothing
        If frmSetF.ShowFrom(projDBManage.FloorManager.FloorList, lst, retstring) Then
            strFloor = If(retstring, "")
            txtFloor.Text = strFloor
        End If
    End Sub

    Private Sub btnType_Click(sender As Object, e As EventArgs) Handles btnType.Click
        Dim frmSetT As New CydeTro.frmDrawingTypeSet
        frmSetT.ComponentTypes = strGJ.Split(","c)
        If frmSetT.ShowDialog(Me) = DialogResult.OK AndAlso frmSetT.ComponentTypes IsNot Nothing Then
            strGJ = String.Join(",", frmSetT.ComponentTypes.Where(Function(t) Not String.IsNullOrEmpty(t)))
            txtType.Text = strGJ
        End If
    End Sub

    Private Sub btnExtractName_Click(sender As Object, e As EventArgs) Handles btnExtractName.Click
        If Me.Modal Then
            Me.DialogResult = DialogResult.Retry
            Return
        End If
        projDBManage.DrawingCadObj.MakeCurrentOcx()
        BelneVia.Command.ExcuteCmdManager.DoCommand(New PickName(Me), Me)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If SplitDrawingName = "" Then
            MsgBox("请输入图纸名称!", MsgBoxStyle.OkOnly, "提示")
            Return
        End If
        If Me.Modal Then
            Me.DialogResult = DialogResult.OK
            Return
        End If
        If Not AddRegion() Then MsgBox("该图纸不允许创建分区图纸！", MsgBoxStyle.OkOnly, "提示")
        PickNextRegion()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        If Me.Modal Then
            Me.DialogResult = DialogResult.Cancel
            Return
        End If
        Me.Close()
    End Sub

    ' A region drawn but not added goes away with the window, however it is closed.
    Private Sub frmSetSplitDrawingName_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        EraseRectangle()
    End Sub

    ''' <summary>
    ''' Adds the region as a border of the selected drawing node (a file at level 0, a drawing at
    ''' level 1) and draws the frames of the drawing anew in place of the rectangle. False when the
    ''' selected node takes no border.
    ''' </summary>
    Private Function AddRegion() As Boolean
        Dim node = projUiManage.ActivityDwgNode.NetNode
        Dim added As Boolean = False
        If node IsNot Nothing AndAlso keyCoordinate.Key IsNot Nothing Then
            If node.Level = 0 Then
                Dim drawingName As String = IO.Path.GetFileNameWithoutExtension(projDBManage.DrawingCadObj.GetFileName())
                added = pCxDrawingManageDb.newAddDrawingBorderNode(CInt(node.Name), SplitDrawingName, keyCoordinate, strFloor, strGJ, node.Level, drawingName) <> 0
            ElseIf node.Level = 1 Then
                added = pCxDrawingManageDb.newAddDrawingBorderNode(CInt(node.Name), SplitDrawingName, keyCoordinate, strFloor, strGJ, node.Level) <> 0
            End If
        End If
        EraseRectangle()
        pCxDrawingManageDb.loadTreeList(True)
        pCxDrawingManageDb.deleteLineCoor()
        pCxDrawingManageDb.drawingLineCoor()
        Return added
    End Function

    Private Sub EraseRectangle()
        If judgePolyLine IsNot Nothing Then
            Try
                judgePolyLine.Erase()
            Catch ex As Exception
            End Try
            judgePolyLine = Nothing
            projDBManage.DrawingCadObj.UpdateDisplay()
        End If
    End Sub

    ''' <summary>Picks a text of the drawing as the region's name; a pick that is no text asks again.</summary>
    Private Class PickName
        Inherits BelneVia.Command.ExcuteSingleSubCmdBase
        Public Sub New(parentExcute As BelneVia.Command.IExcuteCommand)
            MyBase.New(parentExcute, False)
        End Sub

        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            Dim form As frmSetSplitDrawingName = CType(inObjs(0), frmSetSplitDrawingName)
            form.btnExtractName.Enabled = False
            projUiManage.GuidanceTool.SetInfo("请选择拆分后的名称")
            Dim uipr As New MxDrawUiPrEntity()
            uipr.isAllowNone = False
            uipr.message = "选择名称文字"
            Do
                If uipr.go = MCAD_McUiPrStatus.mxcPrNormal Then
                    If TypeOf uipr.Entity Is MxDrawText Then
                        form.SplitDrawingName = CType(uipr.Entity, MxDrawText).TextString.Trim()
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
            Loop
            form.btnExtractName.Enabled = True
        End Sub
    End Class
End Class
