' Lets the user pick CAD entities and records their layers in two per-drawing lists, sign layers
' and side-line layers, each shown in its own grid. Init ensures the project database has an entry
' for the drawing file and type, then binds each grid directly to the stored list, so grid deletes
' and clears change the stored data. The pick buttons set one of two exclusive mode flags, then
' start the nested Pick command, which reads that flag to decide which list gets the picked
' layers. Layers in a list are hidden while the user picks, and CloseFormOp makes every listed
' layer visible again.
Imports DevExpress.XtraEditors.Controls
Imports System.Collections.Generic
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Views.Grid
Imports RaldaZa.MxBase
Imports MxDrawXLib
Imports DevControlEx
Imports RaldaZa.MxBase.Layer
Imports BelneVia.Command
Imports RaldaZa.MxBase.MxGraphic

Public Class PickLayerUse
    ''' <summary>
    ''' CAD control whose layers are shown, hidden and refreshed by every handler; it must be set
    ''' before any button or row event fires.
    ''' </summary>
    Public mxCadObj As AxMxDrawXLib.AxMxDrawX

    ''' <summary>
    ''' Window hidden while Pick runs so the drawing can be clicked, and shown again when picking
    ''' ends or is cancelled.
    ''' </summary>
    Public pWfPickLayer As WfPickLayer

    ''' <summary>
    ''' Second key, after the file name, for the layer record in the project database; it also picks
    ''' the group box captions in Init.
    ''' </summary>
    Public typeStr As String = ""

    Dim pFileName As String = ""

    ''' <summary>
    ''' Exactly one of these two flags is set by a pick button and cleared by Pick when it finishes,
    ''' telling Pick which list receives the layers.
    ''' </summary>
    Dim mouseInSign As Boolean = False
    Dim mouseInSide As Boolean = False

    Dim lisHighlightEntity As New List(Of MxDrawXLib.MxDrawEntity)

    Private Sub PickLayerUse_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Two separate button editors are created so that each grid's delete column raises its own
        ' handler and acts on its own view.
        Dim reDel As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit = DevContrlUtil.CreateRepositoryItemButtonEdit("删除")
        Dim reDel2 As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit = DevContrlUtil.CreateRepositoryItemButtonEdit("删除")
        DeleteSign.ColumnEdit = reDel
        Delete.ColumnEdit = reDel2
        AddHandler reDel.ButtonClick, AddressOf RepositoryItemCheckEdit1_Delete
        AddHandler reDel2.ButtonClick, AddressOf RepositoryItemCheckEdit2_Delete
    End Sub

    ''' <summary>
    ''' Must be called after typeStr is set, because the database lookup and the captions depend on
    ''' it.
    ''' </summary>
    Public Sub Init(ByVal cadStr As String)
        If Me.typeStr = "电缆" Then
            GroupBox3.Text = "符号层定位"
            GroupBox4.Text = "旁线支定位层"
        Else
            GroupBox3.Text = "符号层定位"
            GroupBox4.Text = "回路中图元"
        End If
        Me.pFileName = cadStr
        If ManageDeclare.projDBManage.ProjectDb.GetDwgGjLayer(pFileName) Is Nothing Then
            Dim gjLayer As RenraRio.DB.DwgGjLayer = ManageDeclare.projDBManage.ProjectDb.AddDwgGjLayer(pFileName)
            ManageDeclare.projDBManage.ProjectDb.GetDwgGjLayer(pFileName).AddGjLayer(typeStr)
        Else
            If ManageDeclare.projDBManage.ProjectDb.GetDwgGjLayer(pFileName).GetGjLayer(typeStr) Is Nothing Then
                ManageDeclare.projDBManage.ProjectDb.GetDwgGjLayer(pFileName).AddGjLayer(typeStr)
            End If
        End If
        ' The grids hold the live database lists, not copies, which is why Pick and the clear
        ' buttons can edit the list and then just refresh the grid.
        GridControlSign.DataSource = ManageDeclare.projDBManage.ProjectDb.GetDwgGjLayer(pFileName).GetGjLayer(typeStr).SignLayers
        GridControl.DataSource = ManageDeclare.projDBManage.ProjectDb.GetDwgGjLayer(pFileName).GetGjLayer(typeStr).SideLineLayers
    End Sub

    ''' <summary>
    ''' Deletes the focused sign row. The layer is made visible first because a listed layer may
    ''' have been hidden during a pick.
    ''' </summary>
    Private Sub RepositoryItemCheckEdit1_Delete(ByVal sender As Object, ByVal e As System.EventArgs)
        mxCadObj.Cal("Selshow")
        Dim strLayer As String = CType(GridViewSign.GetRow(GridViewSign.FocusedRowHandle), RenraRio.DB.SignLayer).StrLayer
        RaldaZa.MxBase.Layer.LayerOperate.SetLayerVisible(mxCadObj, strLayer, True)
        mxCadObj.Refresh()

        ' Removing the row from the view also removes it from the bound SignLayers list.
        GridViewSign.DeleteRow(GridViewSign.FocusedRowHandle)
        GridControlSign.RefreshDataSource()
    End Sub

    Private Sub RepositoryItemCheckEdit2_Delete(ByVal sender As Object, ByVal e As System.EventArgs)
        mxCadObj.Cal("Selshow")
        Dim strLayer As String = CType(GridView.GetRow(GridView.FocusedRowHandle), RenraRio.DB.SideLineLayer).StrLayer
        RaldaZa.MxBase.Layer.LayerOperate.SetLayerVisible(mxCadObj, strLayer, True)
        mxCadObj.Refresh()

        GridView.DeleteRow(GridView.FocusedRowHandle)
        GridControl.RefreshDataSource()
    End Sub

    ''' <summary>
    ''' Side-line layers are shown so they can be picked, and sign layers already listed are hidden
    ''' so they cannot be picked again.
    ''' </summary>
    Private Sub SpbPickSign_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpbPickSign.Click
        mouseInSign = True
        mouseInSide = False
        Dim lisGjLayer As List(Of RenraRio.DB.SideLineLayer) = GridControl.DataSource
        If lisGjLayer IsNot Nothing Then
            For Each GjLayer As RenraRio.DB.SideLineLayer In lisGjLayer
                LayerOperate.SetLayerVisible(mxCadObj, GjLayer.StrLayer, True)
            Next
        End If

        Dim lisSignLayer As List(Of RenraRio.DB.SignLayer) = GridControlSign.DataSource
        If lisSignLayer IsNot Nothing Then
            For Each signLayer As RenraRio.DB.SignLayer In lisSignLayer
                LayerOperate.SetLayerVisible(mxCadObj, signLayer.StrLayer, False)
            Next
        End If

        ' The sub-command runs only under a running command named "Pick"; if none is running, the
        ' flags are set but nothing else happens.
        Dim pCmd As BelneVia.Command.IExcuteCommand = ExcuteCmdManager.GetRuningExcute("Pick")
        If pCmd Is Nothing = False Then
            BelneVia.Command.ExcuteCmdManager.DoCommand(New Pick(pCmd), Me)
        End If
    End Sub

    ''' <summary>
    ''' Restores visibility of every sign layer before emptying the stored list, since afterwards
    ''' the layer names are no longer known.
    ''' </summary>
    Private Sub SpbClearSign_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpbClearSign.Click
        mxCadObj.Cal("Selshow")
        Dim lisGjLayer As List(Of RenraRio.DB.SignLayer) = GridControlSign.DataSource
        If lisGjLayer IsNot Nothing Then
            For Each GjLayer As RenraRio.DB.SignLayer In lisGjLayer
                LayerOperate.SetLayerVisible(mxCadObj, GjLayer.StrLayer, True)
            Next
        End If
        mxCadObj.Refresh()
        ManageDeclare.projDBManage.ProjectDb.GetDwgGjLayer(pFileName).GetGjLayer(typeStr).SignLayers.Clear()
        GridControlSign.RefreshDataSource()
    End Sub

    ''' <summary>
    ''' Mirror of SpbPickSign_Click with the roles of the two lists swapped.
    ''' </summary>
    Private Sub SpbPick_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpbPick.Click
        mouseInSide = True
        mouseInSign = False
        Dim lisGjLayer1 As List(Of RenraRio.DB.SignLayer) = GridControlSign.DataSource
        If lisGjLayer1 IsNot Nothing Then
            For Each GjLayer As RenraRio.DB.SignLayer In lisGjLayer1
                LayerOperate.SetLayerVisible(mxCadObj, GjLayer.StrLayer, True)
            Next
        End If

        Dim lisSignLayer As List(Of RenraRio.DB.SideLineLayer) = GridControl.DataSource
        If lisSignLayer IsNot Nothing Then
            For Each signLayer As RenraRio.DB.SideLineLayer In lisSignLayer
                LayerOperate.SetLayerVisible(mxCadObj, signLayer.StrLayer, False)
            Next
        End If

        Dim pCmd As BelneVia.Command.IExcuteCommand = ExcuteCmdManager.GetRuningExcute("Pick")
        If pCmd Is Nothing = False Then
            BelneVia.Command.ExcuteCmdManager.DoCommand(New Pick(pCmd), Me)
        End If
    End Sub

    Private Sub SpbClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpbClear.Click
        mxCadObj.Cal("Selshow")
        Dim lisGjLayer As List(Of RenraRio.DB.SideLineLayer) = GridControl.DataSource
        If lisGjLayer IsNot Nothing Then
            For Each GjLayer As RenraRio.DB.SideLineLayer In lisGjLayer
                LayerOperate.SetLayerVisible(mxCadObj, GjLayer.StrLayer, True)
            Next
        End If
        mxCadObj.Refresh()
        ManageDeclare.projDBManage.ProjectDb.GetDwgGjLayer(pFileName).GetGjLayer(typeStr).SideLineLayers.Clear()
        GridControl.RefreshDataSource()
    End Sub

    ''' <summary>
    ''' Shows every sign layer again, then highlights all entities on the clicked row's layer. For
    ''' example, clicking a row for layer "A" makes "A" visible and highlights everything on it.
    ''' </summary>
    Private Sub GridViewSign_RowClick(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowClickEventArgs) Handles GridViewSign.RowClick
        Dim lisGjLayer As List(Of RenraRio.DB.SignLayer) = GridControlSign.DataSource
        If lisGjLayer IsNot Nothing Then
            For Each GjLayer As RenraRio.DB.SignLayer In lisGjLayer
                LayerOperate.SetLayerVisible(mxCadObj, GjLayer.StrLayer, True)
            Next
        End If
        mxCadObj.Cal("Selshow")
        Dim layerName As String = CType(GridViewSign.GetRow(e.RowHandle), RenraRio.DB.SignLayer).StrLayer
        ' A Nothing result means the layer has no entities, and then nothing is highlighted.
        Dim lisEntity As MxDrawEntity() = GraphicFilter.GetAllEntity(layerName, Nothing, False)
        If lisEntity IsNot Nothing Then
            For Each ent As MxDrawEntity In lisEntity
                ent.Highlight(True)
            Next
        End If
        mxCadObj.Refresh()
    End Sub

    Private Sub GridView_RowClick(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowClickEventArgs) Handles GridView.RowClick
        Dim lisGjLayer As List(Of RenraRio.DB.SideLineLayer) = GridControl.DataSource
        If lisGjLayer IsNot Nothing Then
            For Each GjLayer As RenraRio.DB.SideLineLayer In lisGjLayer
                LayerOperate.SetLayerVisible(mxCadObj, GjLayer.StrLayer, True)
            Next
        End If
        mxCadObj.Cal("Selshow")
        Dim layerName As String = CType(GridView.GetRow(e.RowHandle), RenraRio.DB.SideLineLayer).StrLayer
        Dim lisEntity As MxDrawEntity() = GraphicFilter.GetAllEntity(layerName, Nothing, False)
        If lisEntity IsNot Nothing Then
            For Each ent As MxDrawEntity In lisEntity
                ent.Highlight(True)
            Next
        End If
        mxCadObj.Refresh()
    End Sub


    ''' <summary>
    ''' Numbers rows from 1 in the indicator column: handle 0 shows "1" and handle 4 shows "5".
    ''' Negative handles, which are not data rows, show no text.
    ''' </summary>
    Private Sub GridViewSign_CustomDrawRowIndicator(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowIndicatorCustomDrawEventArgs) Handles GridViewSign.CustomDrawRowIndicator
        If e.RowHandle >= 0 AndAlso e.Info.IsRowIndicator Then
            e.Info.DisplayText = (e.RowHandle + 1).ToString()
        Else
            e.Info.DisplayText = ""
        End If
    End Sub

    Private Sub GridView_CustomDrawRowIndicator(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowIndicatorCustomDrawEventArgs) Handles GridView.CustomDrawRowIndicator
        If e.RowHandle >= 0 AndAlso e.Info.IsRowIndicator Then
            e.Info.DisplayText = (e.RowHandle + 1).ToString()
        Else
            e.Info.DisplayText = ""
        End If
    End Sub

    ''' <summary>
    ''' Restores visibility of every layer in both lists; call it when the form closes so that no
    ''' hidden layer stays hidden in the drawing.
    ''' </summary>
    Public Sub CloseFormOp()
        mxCadObj.Cal("Selshow")
        Dim lisSignLayer As List(Of RenraRio.DB.SignLayer) = GridControlSign.DataSource
        If lisSignLayer IsNot Nothing Then
            For Each signLayer As RenraRio.DB.SignLayer In lisSignLayer
                LayerOperate.SetLayerVisible(mxCadObj, signLayer.StrLayer, True)
            Next
        End If

        Dim lisGjLayer As List(Of RenraRio.DB.SideLineLayer) = GridControl.DataSource
        If lisGjLayer IsNot Nothing Then
            For Each GjLayer As RenraRio.DB.SideLineLayer In lisGjLayer
                LayerOperate.SetLayerVisible(mxCadObj, GjLayer.StrLayer, True)
            Next
        End If
        mxCadObj.Refresh()
    End Sub

    ''' <summary>
    ''' Interactive pick loop, run by ExcuteCmdManager with this form passed as the first input
    ''' object.
    ''' </summary>
    Private Class Pick
        Inherits ExcuteSingleSubCmdBase

        Public Sub New(ByVal parentExcute As BelneVia.Command.IExcuteCommand)
            MyBase.New(parentExcute, False)
        End Sub

        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            Dim pickLayer As PickLayerUse = inObjs(0)
            ' The pick window is hidden for the whole loop and shown again on both the cancel path
            ' and the normal path.
            pickLayer.pWfPickLayer.Visible = False
            Dim pPrEty As MxDrawXLib.MxDrawUiPrEntity = New MxDrawXLib.MxDrawUiPrEntityClass
            ' lisEnity collects the entities whose layers will be recorded, and lisHight collects
            ' every highlighted entity so the highlights can be undone after the loop.
            Dim lisEnity As New List(Of MxDrawXLib.MxDrawEntity)
            Dim lisHight As New List(Of MxDrawXLib.MxDrawEntity)
            Dim status As MxDrawXLib.MCAD_McUiPrStatus
            ' Each successful pick runs one pass of the loop. Any status other than mcOk ends the
            ' loop, and the last status decides below whether the picks are kept.
            While True
                status = pPrEty.go()
                If status <> MxDrawXLib.MCAD_McUiPrStatus.mcOk Then
                    Exit While
                End If
                ' Highlights every entity on the picked entity's layer, showing the user which
                ' layer the pick covers.
                Dim lisEntity As MxDrawXLib.MxDrawEntity() = GraphicFilter.GetAllEntity(pPrEty.Entity.Layer, Nothing, False)
                If lisEntity IsNot Nothing Then
                    For Each ent As MxDrawXLib.MxDrawEntity In lisEntity
                        ent.Highlight(True)
                    Next
                    lisHight.AddRange(lisEntity)
                End If
                ' A block reference is accepted only if its block has no nested block reference.
                ' The iterator stops at the first nested one it finds.
                If TypeOf pPrEty.Entity Is MxDrawBlockReference Then
                    Dim mxBlockRef As MxDrawBlockReference = pPrEty.Entity
                    Dim blockItr As MxDrawBlockTableRecordIterator = mxBlockRef.BlockTableRecord.NewIterator
                    Dim isLoop As Boolean = False
                    While blockItr.Done = False
                        If TypeOf blockItr.GetEntity Is MxDrawBlockReference Then
                            isLoop = True
                            Exit While
                        End If
                        blockItr.Step(True, True)
                    End While
                    If isLoop Then
                        MsgBox("块中包含有图块", MsgBoxStyle.OkOnly, "")
                        ' A rejected block adds nothing to lisEnity, but its layer stays
                        ' highlighted until the loop ends.
                        Continue While
                    End If


                    ' Text attributes of the block are collected too, so their layers are recorded
                    ' along with the block's own layer.
                    For i As Integer = 0 To mxBlockRef.AttributeCount - 1 Step 1
                        If TypeOf mxBlockRef.AttributeItem(i) Is MxDrawText Then
                            Dim txt1 As MxDrawText = mxBlockRef.AttributeItem(i)
                            lisEnity.Add(txt1)
                        End If
                    Next
                    lisEnity.Add(pPrEty.Entity)
                Else
                    lisEnity.Add(pPrEty.Entity)
                End If
            End While

            For Each ent As MxDrawXLib.MxDrawEntity In lisHight
                ent.Highlight(False)
            Next

            ' On cancel, every pick in this run is discarded: the active flag is cleared and the
            ' window reshown, with no change to either list.
            If status = MxDrawXLib.MCAD_McUiPrStatus.mcCancel Then
                If pickLayer.mouseInSign Then
                    pickLayer.mouseInSign = False
                Else
                    pickLayer.mouseInSide = False
                End If
                pickLayer.pWfPickLayer.Visible = True
                Exit Sub
            End If

            If pickLayer.mouseInSign Then
                If lisEnity IsNot Nothing Then
                    ' Adds each collected entity's layer unless the list already has it, then
                    ' hides that layer. The check runs against the growing list, so two picks on
                    ' layer "A" add "A" once.
                    Dim lisSignLayer As List(Of RenraRio.DB.SignLayer) = ManageDeclare.projDBManage.ProjectDb.GetDwgGjLayer(pickLayer.pFileName).GetGjLayer(pickLayer.typeStr).SignLayers
                    For Each ent As MxDrawEntity In lisEnity
                        Dim sameLayer As Boolean = False
                        For Each signLayer As RenraRio.DB.SignLayer In lisSignLayer
                            If signLayer.StrLayer = ent.Layer Then
                                sameLayer = True
                                Exit For
                            End If
                        Next
                        If sameLayer Then Continue For
                        '这个时候需要添加到符号层中
                        Dim signlayer1 As RenraRio.DB.SignLayer = New RenraRio.DB.SignLayer
                        signlayer1.StrLayer = ent.Layer
                        lisSignLayer.Add(signlayer1)
                        Call RaldaZa.MxBase.Layer.LayerOperate.SetLayerVisible(pickLayer.mxCadObj, ent.Layer, False)
                    Next
                End If
                pickLayer.GridControlSign.RefreshDataSource()
                pickLayer.mouseInSign = False
            ElseIf pickLayer.mouseInSide Then
                If lisEnity IsNot Nothing Then
                    Dim lisGjLayer As List(Of RenraRio.DB.SideLineLayer) = ManageDeclare.projDBManage.ProjectDb.GetDwgGjLayer(pickLayer.pFileName).GetGjLayer(pickLayer.typeStr).SideLineLayers
                    For Each ent As MxDrawEntity In lisEnity
                        Dim sameLayer As Boolean = False
                        For Each signLayer As RenraRio.DB.SideLineLayer In lisGjLayer
                            If signLayer.StrLayer = ent.Layer Then
                                sameLayer = True
                                Exit For
                            End If
                        Next
                        If sameLayer Then Continue For
                        Dim signlayer1 As RenraRio.DB.SideLineLayer = New RenraRio.DB.SideLineLayer
                        signlayer1.StrLayer = ent.Layer
                        lisGjLayer.Add(signlayer1)
                        Call RaldaZa.MxBase.Layer.LayerOperate.SetLayerVisible(pickLayer.mxCadObj, ent.Layer, False)
                    Next
                End If
                pickLayer.GridControl.RefreshDataSource()
                pickLayer.mouseInSide = False
            End If

            pickLayer.pWfPickLayer.Visible = True
        End Sub
    End Class
End Class
