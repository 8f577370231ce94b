Imports MxDrawXLib
Imports RaldaZa.MxBase.MxGraphic

''' <summary>
''' 块分解: lists the blocks among the entities BlockSelect gathered, by block name with their
''' counts, and explodes the references of the ticked names into the drawing, nested blocks down
''' to any depth when asked. Closing the window ends BlockSelect too.
''' </summary>
Public Class ExplosionBlock
    Inherits Form

    ''' <summary>The entities gathered by BlockSelect; only block references among them are used.</summary>
    Public listBlockReferenceObj As List(Of MxDrawEntity) = New List(Of MxDrawEntity)
    ''' <summary>True while the window is open.</summary>
    Public Shared isOpen As Boolean = False

    Friend WithEvents clbBlocks As New CheckedListBox
    Friend WithEvents chkNested As New CheckBox
    Friend WithEvents btnExplode As New Button
    Friend WithEvents btnCancel As New Button
    Private ReadOnly lblInfo As New Label

    Public Sub New()
        Me.Text = "块分解"
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(260, 300)
        lblInfo.SetBounds(8, 8, 244, 18)
        clbBlocks.SetBounds(8, 28, 244, 196)
        clbBlocks.CheckOnClick = True
        chkNested.SetBounds(8, 230, 244, 20)
        chkNested.Text = "分解块内嵌套的块"
        chkNested.Checked = True
        btnExplode.SetBounds(96, 262, 75, 26)
        btnExplode.Text = "分解"
        btnCancel.SetBounds(177, 262, 75, 26)
        btnCancel.Text = "取消"
        Me.AcceptButton = btnExplode
        Me.CancelButton = btnCancel
        Me.Controls.AddRange(New Control() {lblInfo, clbBlocks, chkNested, btnExplode, btnCancel})
    End Sub

    ''' <summary>The block references gathered, grouped by block name in the order first met.</summary>
    Private Function GroupByName() As Dictionary(Of String, List(Of MxDrawBlockReference))
        Dim groups As New Dictionary(Of String, List(Of MxDrawBlockReference))
        If listBlockReferenceObj Is Nothing Then Return groups
        For Each ent In listBlockReferenceObj
            Dim blockRef = TryCast(ent, MxDrawBlockReference)
            If blockRef Is Nothing Then Continue For
            Dim name = blockRef.GetBlockName()
            If Not groups.ContainsKey(name) Then groups.Add(name, New List(Of MxDrawBlockReference))
            groups(name).Add(blockRef)
        Next
        Return groups
    End Function

    Private Sub ExplosionBlock_Load(sender As Object, e As EventArgs) Handles Me.Load
        isOpen = True
        clbBlocks.Items.Clear()
        Dim groups = GroupByName()
        For Each pair In groups
            clbBlocks.Items.Add(New BlockItem(pair.Key, pair.Value.Count), True)
        Next
        lblInfo.Text = "共选中" & groups.Values.Sum(Function(l) l.Count) & "个块"
        btnExplode.Enabled = groups.Count > 0
        If projUiManage IsNot Nothing Then projUiManage.GuidanceTool.SetInfo("勾选要分解的块。")
    End Sub

    Private Sub btnExplode_Click(sender As Object, e As EventArgs) Handles btnExplode.Click
        Dim ticked As New HashSet(Of String)
        For Each item As BlockItem In clbBlocks.CheckedItems
            ticked.Add(item.Name)
        Next
        Dim cadObj = projDBManage.DrawingCadObj
        Dim count = 0
        For Each pair In GroupByName()
            If Not ticked.Contains(pair.Key) Then Continue For
            For Each blockRef In pair.Value
                count += ExplodeReference(cadObj, blockRef, chkNested.Checked)
            Next
        Next
        cadObj.UpdateDisplay()
        If projUiManage IsNot Nothing Then projUiManage.GuidanceTool.SetInfo("已分解" & count & "个块。")
        Me.Close()
    End Sub

    ''' <summary>
    ''' Explodes one block reference into the drawing and erases it; with nested, the block
    ''' references among its pieces are exploded in turn. Returns how many references were exploded.
    ''' </summary>
    Private Shared Function ExplodeReference(cadObj As AxMxDrawXLib.AxMxDrawX, blockRef As MxDrawBlockReference, nested As Boolean) As Integer
        Dim count = 0
        Dim pending As New Queue(Of MxDrawBlockReference)
        pending.Enqueue(blockRef)
        While pending.Count > 0
            Dim current = pending.Dequeue()
            Dim pieces = GraphicParameter.ExplodeEntity(cadObj, current, True)
            count += 1
            If Not nested Then Continue While
            For Each piece In pieces
                If TypeOf piece Is MxDrawBlockReference Then pending.Enqueue(CType(piece, MxDrawBlockReference))
            Next
        End While
        Return count
    End Function

    Private Sub ExplosionBlock_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        isOpen = False
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>A row of the list: a block name and how many references of it were gathered.</summary>
    Private Class BlockItem
        Public ReadOnly Name As String
        Private ReadOnly mCount As Integer
        Public Sub New(name As String, count As Integer)
            Me.Name = name
            mCount = count
        End Sub
        Public Overrides Function ToString() As String
            Return Name & " (" & mCount & ")"
        End Function
    End Class
End Class
