' Implements a command form that finds drawing-frame block references and passes their bounding
' boxes on as one collection. Executing fills the block and layer combo boxes, shows the form and
' wires the block-highlight handler. Each button passes a numeric code to
' ExcuteCmdManager.DoCommand, and CommandRunning branches on those same codes in its first
' argument. SelectType is set by a button before its code runs and decides how ChangeDrawingNum
' builds lisBlockEntities. ChangeDrawingNum must run, through code 2 or 3, before code 1, because
' code 1 only forwards the DrawingPtDic that ChangeDrawingNum rebuilds.
Imports RaldaZa.MxBase
Imports MxDrawXLib
Imports RaldaZa.MxBase.MxGraphic
Imports AxMxDrawXLib
Imports BelneVia.Command
Imports RenraRio.CxEvent

Public Class DrawingFrameSplitFrm
    Inherits ExcuteFormCmdBase

    ''' <summary>
    ''' SelectType stays 0 until a button sets it: 1 means frames the user picked (btnKX) and 2
    ''' means every block in the drawing (btnAll).
    ''' </summary>
    Dim MxCadObj As AxMxDrawX, lisSelectEntities As New List(Of MxDrawEntity), lisBlockEntities As New List(Of MxDrawBlockReference), SelectType As Integer = 0
    ''' <summary>
    ''' Groups every block reference in the drawing by block name; it is filled in Executing and
    ''' re-read by ChangeDrawingNum when the chosen name is missing.
    ''' </summary>
    Dim BlockDic As New Dictionary(Of String, List(Of MxDrawBlockReference))
    Dim Layerlist As Dictionary(Of String, MxDrawLayerTableRecord)
    ''' <summary>
    ''' Holds one entry per block in lisBlockEntities, with the two corners returned by
    ''' GetBoundingBox; ChangeDrawingNum rebuilds it on every call.
    ''' </summary>
    Dim DrawingPtDic As New Dictionary(Of MxDrawPoint, MxDrawPoint)
    Public Sub New()

        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。

    End Sub
#Region "面板开始的设置"
    Protected Overrides Function Executing(pCadObj As AxMxDrawX, ParamArray inargs() As Object) As Boolean
        MxCadObj = pCadObj
        BlockDic = GetAllBlock()
        cbBlock.Items.AddRange(BlockDic.Keys.ToArray)
        If cbBlock.Items.Count > 0 Then
            cbBlock.SelectedIndex = 0
        End If

        Layerlist = GetAllLayer(MxCadObj)
        cbLayer.Items.AddRange(Layerlist.Keys.ToArray)
        ' Unlike the block list, there is no count check here, so the drawing is expected to hold
        ' at least one layer.
        cbLayer.SelectedIndex = 0
        rbBlock.Checked = True
        cbLayer.Enabled = False
        btnLayer.Enabled = False
        ManageDeclare.projUiManage.GuidanceTool.SetInfo("输入命令行：")
        Me.Show(ManageDeclare.projUiManage.MainForm)
        ' The handler is attached only after SelectedIndex was set above, so the initial selection
        ' does not highlight anything in the drawing.
        AddHandler cbBlock.SelectedValueChanged, AddressOf cbBlock_SelectedValueChanged
        Return True
    End Function
    ''' <summary>
    ''' 获取所有块
    ''' </summary>
    ''' <returns></returns>
    Public Function GetAllBlock() As Dictionary(Of String, List(Of MxDrawBlockReference))
        ' For example, three references of block "A" and one of "B" give two keys: "A" with three
        ' references and "B" with one.
        Dim dic As New Dictionary(Of String, List(Of MxDrawBlockReference))
        Dim Blocks As MxDrawBlockReference() = GraphicFilter.GetAllBlock("", Nothing, False)
        For Each Block In Blocks
            If dic.ContainsKey(Block.GetBlockName()) Then
                dic.Item(Block.GetBlockName).Add(Block)
            Else
                dic.Add(Block.GetBlockName(), New List(Of MxDrawBlockReference) From {Block})
            End If
        Next
        Return dic
    End Function
    ''' <summary>
    ''' 获取图层
    ''' </summary>
    ''' <param name="MxCadObj"></param>
    ''' <returns></returns>
    Public Shared Function GetAllLayer(MxCadObj As AxMxDrawX) As Dictionary(Of String, MxDrawLayerTableRecord)
        ' Records that come back as Nothing are skipped; Dictionary.Add throws ArgumentException
        ' if the same layer name appears twice.
        Dim dic As New Dictionary(Of String, MxDrawLayerTableRecord)
        Dim layerTable As MxDrawLayerTable = MxCadObj.GetDatabase().GetLayerTable
        Dim layerIterator As MxDrawLayerTableIterator = layerTable.NewIterator()
        ' 遍历图层
        layerIterator.Start(True, True)
        While Not layerIterator.Done()

            Dim layerDef As MxDrawLayerTableRecord = layerIterator.GetRecord()

            If layerDef IsNot Nothing Then
                dic.Add(layerDef.Name, layerDef)
            End If

            ' 获取下一个图层
            layerIterator.[Step](True, True)
        End While


        Return dic
    End Function
    Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
        ' Code 1 forwards DrawingPtDic as it stands; if neither code 2 nor code 3 has run, it is
        ' still empty.
        If CInt(inObjs(0)) = 1 Then
            Dim args As New DrawingFrameSegmentationArgs(DrawingPtDic)
            ManageDeclare.projDBManage.RaiseDrawingFrameSegmentation(Me, args)
            Return
        End If
        If CInt(inObjs(0)) = 2 Then
            ' GetEntity replaces lisBlockEntities with the user's selection, and ChangeDrawingNum
            ' then narrows it to the chosen block name.
            Call GetEntity(rbBlock.Checked)
            ChangeDrawingNum()
            Return
        End If

        If CInt(inObjs(0)) = 3 Then
            ChangeDrawingNum()
            Return
        End If
        If CInt(inObjs(0)) = 4 Then
            SelectEntity(True)
            Return
        End If
        If CInt(inObjs(0)) = 5 Then
            SelectEntity(False)
        End If

    End Sub
    Public Sub ChangeDrawingNum()
        Dim Itemcount As Integer = 0
        If SelectType = 1 Then
            If rbBlock.Checked Then
                ' Keeps only references whose name matches the combo box. For example, five picked
                ' references of which three are the selected block give a count of 3. SelectedItem
                ' must not be Nothing here.
                lisBlockEntities = lisBlockEntities.Where(Function(x) x.GetBlockName = cbBlock.SelectedItem.ToString()).ToList()
                Itemcount = lisBlockEntities.Count
            Else

            End If

        ElseIf SelectType = 2 Then
            If rbBlock.Checked Then
                ' ToList copies, so later filtering never shrinks the list held in BlockDic. A name
                ' added later by SelectEntity is not a key, so the drawing's blocks are read again.
                If Not BlockDic.ContainsKey(cbBlock.SelectedItem.ToString()) Then BlockDic = GetAllBlock()
                If BlockDic.ContainsKey(cbBlock.SelectedItem.ToString()) Then
                    lisBlockEntities = BlockDic.Item(cbBlock.SelectedItem.ToString()).ToList()
                Else
                    lisBlockEntities = New List(Of MxDrawBlockReference)
                End If
                Itemcount = lisBlockEntities.Count
            Else

            End If
        Else

        End If
        ' Itemcount stays 0 in layer mode or while SelectType is still 0.
        lbDrawingNum.Text = "图框数量：" & Itemcount
        ' Cleared first so frames from an earlier selection are never passed to segmentation.
        DrawingPtDic.Clear()
        If rbBlock.Checked Then
            For Each Bl In lisBlockEntities
                ' New point objects are made for each block so that each entry keeps its own
                ' corners.
                Dim p1 As MxDrawPoint = New MxDrawPointClass, p2 As MxDrawPoint = New MxDrawPointClass
                Bl.GetBoundingBox(p1, p2)
                DrawingPtDic.Add(p1, p2)
            Next
        Else


        End If
    End Sub
#End Region
    ''' <summary>
    ''' Empties both lists before prompting. If the selection holds nothing usable for the current
    ''' mode, it warns once and asks again. The second result is accepted as it is.
    ''' </summary>
    Public Sub GetEntity(IsBlock As Boolean)
        lisSelectEntities.Clear()
        lisBlockEntities.Clear()
        MxCadObj.MakeCurrentOcx()
        Dim entities As MxDrawEntity(), blocks As MxDrawBlockReference(), vdim As MxDrawDimension() = Nothing
        GraphicFilter.GetSelectEntityByUser(entities, blocks, vdim, "", "", True, False)
        ' entities is read without a Nothing check, while blocks is tested for Nothing first.
        If (entities.Length = 0 AndAlso Not IsBlock) OrElse ((blocks Is Nothing OrElse blocks.Length = 0) AndAlso IsBlock) Then
            Dim CommandR3 = MessageBox.Show(Me, "选择的实体有误，请重新选择。", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            vdim = Nothing
            GraphicFilter.GetSelectEntityByUser(entities, blocks, vdim, "", "", True, False)
        End If
        ' When blocks is Nothing, lisBlockEntities stays as the list cleared above.
        If blocks IsNot Nothing Then
            lisBlockEntities = blocks.ToList()
        End If
        For Each ent In entities
            lisSelectEntities.Add(ent)
        Next
    End Sub
    ''' <summary>
    ''' Hides the form while the user picks in the drawing. It loops until it gets a pick of the
    ''' right kind or the prompt ends without mcOk. A name not already in the combo box is added to
    ''' it.
    ''' </summary>
    Public Sub SelectEntity(IsBlock As Boolean)
        Dim note As String = "请选择块：", gitnote As String = "键盘输入："
        If Not IsBlock Then
            note = "请选择一个要拆分的图层："
            gitnote = "键盘输入："
        End If
        Dim uiPrEnt As MxDrawUiPrEntity = New MxDrawUiPrEntityClass()
        uiPrEnt.isAllowNone = False
        uiPrEnt.message = note
        ManageDeclare.projUiManage.GuidanceTool.SetInfo(gitnote)
        Me.Visible = False

        While (True)
            Dim uiPrEnt1 As MxDrawUiPrEntity = New MxDrawUiPrEntityClass()
            uiPrEnt1.isAllowNone = False
            uiPrEnt1.message = note
            ' Any status other than mcOk ends the loop and leaves both combo boxes unchanged.
            If uiPrEnt1.go() = MCAD_McUiPrStatus.mcOk Then

                If IsBlock Then
                    ' In block mode, a pick that is not a block reference falls through and
                    ' prompts again.
                    If TypeOf uiPrEnt1.Entity Is MxDrawBlockReference Then
                        Dim BlockName As String = CType(uiPrEnt1.Entity, MxDrawBlockReference).GetBlockName()
                        If cbBlock.Items.Contains(BlockName) Then
                            ' Setting SelectedIndex raises cbBlock_SelectedValueChanged, which
                            ' selects that block's references in the drawing.
                            cbBlock.SelectedIndex = cbBlock.Items.IndexOf(BlockName)
                        Else
                            cbBlock.Items.Add(BlockName)
                            cbBlock.SelectedIndex = cbBlock.Items.Count - 1
                        End If
                        Exit While
                    End If
                Else
                    ' In layer mode, any entity is accepted, and its layer name decides the combo
                    ' box entry.
                    If TypeOf (uiPrEnt1.Entity) Is MxDrawEntity Then
                        If cbLayer.Items.Contains(CType(uiPrEnt1.Entity(), MxDrawEntity).Layer) Then
                            cbLayer.SelectedIndex = cbLayer.Items.IndexOf(CType(uiPrEnt1.Entity(), MxDrawEntity).Layer)
                        Else
                            cbLayer.Items.Add(CType(uiPrEnt1.Entity(), MxDrawEntity).Layer)
                            cbLayer.SelectedIndex = cbLayer.Items.Count - 1
                        End If
                        Exit While
                    End If
                End If
            Else
                Exit While
            End If

        End While

        ' Reached on every exit from the loop, so the form and the prompt text are always
        ' restored.
        Me.Visible = True
        ManageDeclare.projUiManage.GuidanceTool.SetInfo("输入命令行：")
    End Sub
    Public Overrides Function GetName() As String
        Return "图框拆分"
    End Function
#Region "UI设置"

    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        ExcuteCmdManager.DoCommand(Me, 1)
    End Sub
    Private Sub btnKX_Click(sender As Object, e As EventArgs) Handles btnKX.Click
        ' SelectType is set before DoCommand because ChangeDrawingNum reads it while handling the
        ' code.
        SelectType = 1
        ExcuteCmdManager.DoCommand(Me, 2)
    End Sub
    Private Sub btnAll_Click(sender As Object, e As EventArgs) Handles btnAll.Click
        SelectType = 2
        ExcuteCmdManager.DoCommand(Me, 3)
    End Sub

    Private Sub btnBlock_Click(sender As Object, e As EventArgs) Handles btnBlock.Click
        ' Ignored unless block mode is active, so code 4 only runs for block picking.
        If rbBlock.Checked = False Then
            Return
        End If
        ExcuteCmdManager.DoCommand(Me, 4)
    End Sub

    Private Sub btnLayer_Click(sender As Object, e As EventArgs) Handles btnLayer.Click
        If rbLayer.Checked = False Then
            Return
        End If
        ExcuteCmdManager.DoCommand(Me, 5)
    End Sub
    ''' <summary>
    ''' Acts only when this button becomes unchecked. The rbBlock handler enables the layer controls
    ''' when rbBlock loses its check, so each handler covers one direction.
    ''' </summary>
    Private Sub rbLayer_CheckedChanged(sender As Object, e As EventArgs) Handles rbLayer.CheckedChanged
        If Not rbLayer.Checked Then
            cbLayer.Enabled = False
            btnLayer.Enabled = False
            cbBlock.Enabled = True
            btnBlock.Enabled = True
        End If
    End Sub

    Private Sub rbBlock_CheckedChanged(sender As Object, e As EventArgs) Handles rbBlock.CheckedChanged
        If Not rbBlock.Checked Then
            cbBlock.Enabled = False
            btnBlock.Enabled = False
            cbLayer.Enabled = True
            btnLayer.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Replaces the drawing's current selection with every reference of the chosen block. A name
    ''' added by SelectEntity that is not a key in BlockDic leaves the selection unchanged.
    ''' </summary>
    Private Sub cbBlock_SelectedValueChanged(sender As Object, e As EventArgs)
        Dim BlockName As String = cbBlock.SelectedItem.ToString()
        If BlockDic.ContainsKey(BlockName) Then
            MxCadObj.MakeCurrentOcx()
            MxCadObj.ClearCurrentSelect()
            For Each Block In BlockDic.Item(BlockName)
                MxCadObj.AddCurrentSelect(Block.ObjectID, True, False)
            Next
            ' Redraws so the new selection is visible at once.
            MxCadObj.UpdateDisplay()
        End If
    End Sub
#End Region

End Class
