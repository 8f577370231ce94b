' Collects block references from the current drawing and hands them to an ExplosionBlock form. The
' user either takes every block inside the drawing's database bounds or picks entities through the
' nested SelectObj command, which keeps only block references. Both paths end in
' ShowExplosionBlock, which hides this form and closes it once the ExplosionBlock form closes. The
' shared isOpen flag is true from Load until FormClosed.
Imports System.Windows.Forms
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxGraphic
Imports MxDrawXLib
Imports AxMxDrawXLib

Public Class BlockSelect
    Inherits BelneVia.Command.ExcuteFormCmdBase

    Private Class SelectObj
        Inherits BelneVia.Command.ExcuteSingleSubCmdBase
        Public Sub New(parentExcute As BelneVia.Command.IExcuteCommand)
            MyBase.New(parentExcute, False)
        End Sub

        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            ' Expects the first argument to be the owning BlockSelect form.
            Dim tempObj As BlockSelect = inObjs(0)
            ' Hidden so the user can pick entities in the drawing.
            tempObj.Visible = False

            Dim tempSelectionSet As MxDrawSelectionSet = New MxDrawSelectionSet

            tempSelectionSet.Select(MCAD_McSelect.mcSelectionSetUserSelect, Nothing, Nothing, Nothing)

            ' Non-block entities are skipped, and found blocks are appended to whatever the list
            ' already holds.
            For i As Integer = 0 To tempSelectionSet.Count - 1
                If TypeOf tempSelectionSet.Item(i) Is MxDrawBlockReference Then
                    tempObj.listBlockReferenceObj.Add(tempSelectionSet.Item(i))
                End If
            Next

            tempObj.ShowExplosionBlock()
        End Sub
    End Class

    Public myParentForm As Form
    '判断窗体是否已打开
    Public Shared isOpen As Boolean = False

    Dim listBlockReferenceObj As List(Of MxDrawXLib.MxDrawEntity) = New List(Of MxDrawXLib.MxDrawEntity)

    Protected Overrides Function Executing(pCadObj As AxMxDrawXLib.AxMxDrawX, ParamArray inargs() As Object) As Boolean
        Me.Show()
        Return True
    End Function
    Public Overrides Function GetName() As String
        Return "块分解"
    End Function

    Private Sub BlockSelect_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        projUiManage.GuidanceTool.SetInfo("选择命令执行方式。")
        '窗体已打开
        isOpen = True
    End Sub

    Private Sub SpbAllSelect_Click(sender As Object, e As EventArgs) Handles SpbAllSelect.Click
        projDBManage.DrawingCadObj.MakeCurrentOcx()

        ' Filled as two corner pairs, (0,1) and (2,3), which then span the selection rectangle.
        Dim DbBound() As Double = New Double(3) {}
        projDBManage.DrawingCadObj.GetMcDbDatabaseBound(DbBound(0), DbBound(1), DbBound(2), DbBound(3))
        Dim pDbBound1 As MxDrawPoint = GraphicConstruct.ConstructPoint(DbBound(0), DbBound(1), 0)
        Dim pDbBound2 As MxDrawPoint = GraphicConstruct.ConstructPoint(DbBound(2), DbBound(3), 0)
        ' Replaces the list rather than appending, so earlier picks are dropped.
        listBlockReferenceObj = GraphicFilter.GetEntityOfRect(pDbBound1, pDbBound2, "", "插入", True, False)
        ShowExplosionBlock()
    End Sub

    Private Sub SpbKSelect_Click(sender As Object, e As EventArgs) Handles SpbKSelect.Click
        projUiManage.GuidanceTool.SetInfo("选择炸开方式。")
        projDBManage.DrawingCadObj.MakeCurrentOcx()
        ' The selection runs as a sub-command that calls back into this form.
        BelneVia.Command.ExcuteCmdManager.DoCommand(New SelectObj(Me), Me)
    End Sub

    Private Sub BlockSelect_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        projUiManage.GuidanceTool.SetInfo("选择要命令执行。")
        '窗体已关闭
        isOpen = False
    End Sub
    '显示炸开图框
    Private Sub ShowExplosionBlock()
        Dim FrmBlcok As ExplosionBlock = New ExplosionBlock
        ' The child form receives the same list instance, not a copy.
        FrmBlcok.listBlockReferenceObj = listBlockReferenceObj
        FrmBlcok.Show(myParentForm)
        ' Closing the child form also closes this one, which in turn clears isOpen.
        AddHandler FrmBlcok.FormClosed, AddressOf BolckFormClosed
        ' Hidden rather than closed so it stays alive until the child closes.
        Me.Visible = False
    End Sub

    Private Sub BolckFormClosed(sender As Object, e As EventArgs)
        Me.Close()
    End Sub
End Class
