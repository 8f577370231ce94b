' Lets the user collect sample entities from the CAD drawing into two lists and turn them into
' axis lines. One list holds labels and dimensions (Sign) and the other holds axis edges (Side).
' Executing makes sure the project's rebar layer holds both lists, binds them to two grids and
' subscribes to floor, category and base-graphic changes. Each of those changes rebuilds the
' cached entity list for the active floor. The Pick sub-command merges picked entities into
' whichever list the last Pick button flagged, matching by layer, colour or handle as the radio
' buttons choose. Recognition resolves both lists to handles, filters either every cached entity
' or a window selection by them, and draws axes through RecoAxis; closing restores visibility,
' saves the drawing and unsubscribes.
Imports BelneVia.Command
Imports BelneVia.Command.ExcuteCmdManager
Imports BelneVia.Geometry
Imports CxFmCommon.Utilities
Imports RenraRio
Imports RenraRio.DB
Imports RenraRio.cadObjModule
Imports RenraRio.Enums
Imports RenraRio.XDbInstance
Imports DevControlEx.DevContrlUtil

Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports MxDrawXLib


Namespace CxFmLib
Public Class PickAxisForm
    Inherits ExcuteFormCmdBase

    ''' <summary>
    ''' Shared across instances; it is set once the form is shown in Executing and cleared in
    ''' FormClosed.
    ''' </summary>
    Public Shared IsOpen As Boolean = False
    ''' <summary>
    ''' Set by the first Pick button so the Pick sub-command routes picks into the Sign list; the
    ''' sub-command clears it when its pick session ends.
    ''' </summary>
    Dim mouseInSign As Boolean = False
    ''' <summary>
    ''' Set by the second Pick button to route picks into the Side list; Pick tests the Sign flag
    ''' first, so this only takes effect while that flag is false.
    ''' </summary>
    Dim mouseInSide As Boolean = False
    ''' <summary>
    ''' Handles of every entity resolved from the Sign rows, rebuilt by RecoInit and read by GetData
    ''' to sort candidate entities.
    ''' </summary>
    Dim listAllSignHandle As New List(Of String)
    ''' <summary>
    ''' Handles of every entity resolved from the Side rows, rebuilt by RecoInit alongside the Sign
    ''' handles.
    ''' </summary>
    Dim listAllSideHandle As New List(Of String)
    ''' <summary>
    ''' Non-custom entities of the shown, populated regions on the active floor, rebuilt by
    ''' RefreshData; SetAllEntityVisible toggles exactly these and whole-drawing recognition reads
    ''' them.
    ''' </summary>
    Dim listAllEntity As New List(Of MxDrawEntity)
    Dim maxLayer As Integer = 10000
    Dim rbfFilter As New MxDrawResbuf
    Dim rbfFilterLine As New MxDrawResbuf
    Dim rbfFilterCircle As New MxDrawResbuf

    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' 执行
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function Executing(pCadObj As AxMxDrawXLib.AxMxDrawX, ParamArray inargs() As Object) As Boolean
        ' Init runs before anything reads the grids, so both grids are bound to the stored Sign
        ' and Side lists; layer matching is the default mode for later picks.
        m_UiM.GuidanceTool.SetInfo("批量拾取模型外边框生成轴网")
        RbLayerPick.Checked = True
        Init()
        ' Each grid gets its own button editor in its Delete column, so a click deletes from the
        ' matching list; the two handlers differ only in which grid and list they touch.
        Dim rplLayer As RepositoryItemButtonEdit = CreateRepositoryItemButtonEdit("Delete")
        Dim rpbRebar As RepositoryItemButtonEdit = CreateRepositoryItemButtonEdit("Delete")

        Delete1.ColumnEdit = rplLayer
        Delete2.ColumnEdit = rpbRebar

        AddHandler rplLayer.ButtonClick, AddressOf RepositoryItemCheckEdit1_Delete
        AddHandler rpbRebar.ButtonClick, AddressOf RepositoryItemCheckEdit2_Delete

        ' All three data-manager events rebuild the entity cache, so changing the floor or the
        ' checked base graphics while the form is open changes what recognition sees; FormClosed
        ' removes the same delegates.
        AddHandler m_DbM.SelectFloorNodeChange, AddressOf SelectFloorNodeChange
        AddHandler m_DbM.SelectComponentCatagrayNodeChange, AddressOf SelectComponentCatagrayNodeChange
        AddHandler m_DbM.AfterCheckBaseGraphyNodeChange, AddressOf AfterCheckBaseGraphyNodeChange

        ' The cache is filled after subscribing and before the form is shown modelessly over the
        ' main window.
        RefreshData()
        IsOpen = True
        Show(m_UiM.MainForm)
        Return True
    End Function
    Private Sub PickAxisForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Clears highlights and makes every cached entity visible again, undoing the hiding done
        ' by picking and recognition. It then saves the drawing under its current file name so the
        ' drawn axes persist.
        m_DbM.CptCadObj.Cal("清空所有高亮")
        SetAllEntityVisible(True)
        m_DbM.CptCadObj.Refresh()
        m_DbM.CptCadObj.SaveDwgFile(m_DbM.CptCadObj.GetFileName)
        m_UiM.GuidanceTool.SetInfo("轴网识别完成")
        ' Removing the handlers stops a closed form from rebuilding its cache on later floor or
        ' graphic changes.
        RemoveHandler m_DbM.SelectFloorNodeChange, AddressOf SelectFloorNodeChange
        RemoveHandler m_DbM.SelectComponentCatagrayNodeChange, AddressOf SelectComponentCatagrayNodeChange
        RemoveHandler m_DbM.AfterCheckBaseGraphyNodeChange, AddressOf AfterCheckBaseGraphyNodeChange
        IsOpen = False
    End Sub

    ''' <summary>
    ''' 显示窗体标题
    ''' </summary>
    Public Overrides Function GetName() As String
        Return "识别轴网"
    End Function

    ''' <summary>
    ''' Each of the three handlers ignores its event arguments and simply rebuilds the entity cache.
    ''' </summary>
    Public Sub SelectFloorNodeChange(obj As Object, e As CxEvent.SelectFloorNodeChangeArgs)
        RefreshData()
    End Sub
    Public Sub SelectComponentCatagrayNodeChange(obj As Object, e As CxEvent.SelectComponentCatagrayNodeChangeArgs)
        RefreshData()
    End Sub
    Public Sub AfterCheckBaseGraphyNodeChange(obj As Object, e As CxEvent.AfterCheckBaseGraphyNodeChangeArgs)
        RefreshData()
    End Sub

    Private Sub RefreshData()
        ' Makes the component CAD control current before any entity query in this method runs
        ' against it.
        m_DbM.CptCadObj.MakeCurrentOcx()
        Dim activityLayerRegion As New List(Of DrawingRegion)
        ' A region qualifies only if it belongs to the active floor, has data and is shown; the
        ' three checks are independent, so their order does not matter.
        For Each pRegion In m_DbM.LayerManage.DrawingRegionDic
            If (Not pRegion.Value.Floors.Contains(m_UiM.ActivityFloor)) Then
                Continue For
            End If
            If (Not pRegion.Value.HasData) Then
                Continue For
            End If
            If (Not pRegion.Value.IsShow) Then
                Continue For
            End If
            activityLayerRegion.Add(pRegion.Value)
        Next
        ' Joins each qualifying region's ToStr with semicolons, e.g. regions giving "A" and "B"
        ' produce "A;B"; with no qualifying region the filter string stays empty.
        Dim filterStr As String = ""
        For Each activeRegion In activityLayerRegion
            If filterStr = "" Then
                filterStr = activeRegion.ToStr
            Else
                filterStr = filterStr & ";" & activeRegion.ToStr
            End If
        Next
        Dim allEntity As List(Of MxDrawXLib.MxDrawEntity) = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetAllEntity1(filterStr, Nothing, Nothing)
        ' Entities the form hid are shown again before they leave the list, as on close.
        SetAllEntityVisible(True)
        listAllEntity.Clear()

        ' Custom entities are skipped, so SetAllEntityVisible never hides or shows them and
        ' whole-drawing recognition never sees them.
        For Each _entity In allEntity
            If TypeOf _entity Is MxDrawCustomEntity Then
                Continue For
            End If
            listAllEntity.Add(_entity)
        Next

    End Sub

    Public Sub Init()
        ' The Sign and Side type layers are added only when the rebar layer itself is new; an
        ' existing rebar layer is used as found, and the binding below expects both type layers to
        ' exist.
        Dim rebarLayer = m_DbM.ProjectDb.GetRebarLayer(GeneralDefinition.ReBarLayerName)
        If rebarLayer Is Nothing Then
            Dim bar = m_DbM.ProjectDb.AddRebarLayer(GeneralDefinition.ReBarLayerName)
            m_DbM.ProjectDb.GetRebarLayer(GeneralDefinition.ReBarLayerName).AddRebarTypeLayer(GeneralDefinition.Layer_Sign)
            m_DbM.ProjectDb.GetRebarLayer(GeneralDefinition.ReBarLayerName).AddRebarTypeLayer(GeneralDefinition.Layer_Side)
        End If

        ' The grids are bound directly to the SLayers lists kept in the project database, so
        ' adding, deleting or clearing rows edits the stored sample definitions, and
        ' RefreshDataSource is needed after each change.
        GridControl1.DataSource = m_DbM.ProjectDb.GetRebarLayer(GeneralDefinition.ReBarLayerName).GetRebarTypeLayer(GeneralDefinition.Layer_Sign).SLayers
        GridControl2.DataSource = m_DbM.ProjectDb.GetRebarLayer(GeneralDefinition.ReBarLayerName).GetRebarTypeLayer(GeneralDefinition.Layer_Side).SLayers
    End Sub

    ''' <summary>
    ''' Before the focused Sign row is removed, the entities it describes are hidden and the view
    ''' refreshed; DeleteRow goes through the grid view, which removes the item from the bound list.
    ''' </summary>
    Private Sub RepositoryItemCheckEdit1_Delete(sender As Object, e As EventArgs)
        m_DbM.CptCadObj.Cal("清空所有高亮")

        Dim layerRow As DB.SLayer = CType(GridView1.GetRow(GridView1.FocusedRowHandle), DB.SLayer)
        ' When no row is focused GetRow yields Nothing and the hiding step is skipped, but
        ' DeleteRow is still called with the focused handle.
        If layerRow IsNot Nothing Then
            Dim listEntity = GetListSampleEntity(layerRow)
            For Each item In listEntity
                item.Visible = False
            Next
            m_DbM.CptCadObj.Refresh()
        End If

        GridView1.DeleteRow(GridView1.FocusedRowHandle)
        GridControl1.RefreshDataSource()
    End Sub
    ''' <summary>
    ''' Side counterpart of the Sign delete, working on the second grid and its list.
    ''' </summary>
    Private Sub RepositoryItemCheckEdit2_Delete(sender As Object, e As EventArgs)
        m_DbM.CptCadObj.Cal("清空所有高亮")

        Dim layerRow As DB.SLayer = CType(Gridview2.GetRow(Gridview2.FocusedRowHandle), DB.SLayer)
        If layerRow IsNot Nothing Then
            Dim listEntity = GetListSampleEntity(layerRow)
            For Each item In listEntity
                item.Visible = False
            Next
            m_DbM.CptCadObj.Refresh()
        End If

        Gridview2.DeleteRow(Gridview2.FocusedRowHandle)
        GridControl2.RefreshDataSource()
    End Sub

    ''' <summary>
    ''' Removes empty strings in place from an SLayer's colour and handle lists. The index advances
    ''' only when the current item is kept, since a removal shifts later items down; Remove by value
    ''' deletes the first empty string, which is always the one at i because every earlier item is
    ''' non-empty. Example: ["a","","","b"] keeps "a" at 0, removes at 1 twice, keeps "b" at 1,
    ''' leaving ["a","b"].
    ''' </summary>
    Private Sub ExNothing(ByRef pSLayer As DB.SLayer)
        Dim i As Integer = 0
        While i <= pSLayer.pColor.Count - 1
            If pSLayer.pColor(i) = "" Then
                pSLayer.pColor.Remove(pSLayer.pColor(i))
            Else
                i += 1
            End If
        End While
        i = 0
        While i <= pSLayer.pHandle.Count - 1
            If pSLayer.pHandle(i) = "" Then
                pSLayer.pHandle.Remove(pSLayer.pHandle(i))
            Else
                i += 1
            End If
        End While
    End Sub

    ''' <summary>
    ''' Concatenates the resolved entities of every row in order; an entity matched by two rows
    ''' appears twice, and each row is cleaned by ExNothing along the way.
    ''' </summary>
    Private Function GetListSampleHandle(listSLayer As List(Of DB.SLayer)) As List(Of MxDrawEntity)
        Dim listEntity As New List(Of MxDrawEntity)
        For Each item In listSLayer
            listEntity.AddRange(GetListSampleEntity(item))
        Next
        Return listEntity
    End Function

    ''' <summary>
    ''' Resolves one sample row to drawing entities with a fixed priority: stored handles first,
    ''' otherwise entities on the row's layer filtered by its colour strings, otherwise every entity
    ''' on that layer. ExNothing runs first, so a list holding only empty strings counts as empty
    ''' and falls through to the next rule. Example: no handles and colours ["0,255,0,0"] return
    ''' only the layer's entities whose colour string is exactly that.
    ''' </summary>
    Private Function GetListSampleEntity(pSLayer As DB.SLayer) As List(Of MxDrawEntity)
        Dim listEntity As New List(Of MxDrawEntity)
        ExNothing(pSLayer)
        If pSLayer.pHandle.Count > 0 Then
            '根据handle查找实体
            For Each pHandleStr In pSLayer.pHandle
                ' A handle that no longer resolves to an object is skipped without notice, so a
                ' row can resolve to fewer entities than it lists.
                Dim entity = m_DbM.CptCadObj.HandleToObject(pHandleStr)
                If entity IsNot Nothing Then
                    Dim mxEntity = CType(entity, MxDrawEntity)
                    If mxEntity IsNot Nothing Then
                        listEntity.Add(mxEntity)
                    End If
                End If
            Next
        Else
            '根据图层和颜色查找实体
            Dim allEntity = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetAllEntity(pSLayer.pLayer, Nothing, False)
            If pSLayer.pColor.Count > 0 Then
                If allEntity IsNot Nothing Then
                    For Each _entity In allEntity
                        ' Matching compares the strings built by GetColorStr, so stored colours
                        ' must be in exactly that format.
                        If pSLayer.pColor.Contains(GetColorStr(_entity)) Then
                            listEntity.Add(_entity)
                        End If
                    Next
                End If
            Else
                If allEntity IsNot Nothing Then
                    listEntity.AddRange(allEntity)
                End If
            End If
        End If
        Return listEntity
    End Function

    ''' <summary>
    ''' A picked entity paired with its colour string; the colour stays empty unless the pick was
    ''' made in colour mode, and AddDataByColor skips items with an empty colour.
    ''' </summary>
    Private Class PickData
        Public pEntity As MxDrawEntity = Nothing
        Public pColor As String = ""
        Public Sub New(pEntity As MxDrawEntity)
            Me.pEntity = pEntity
        End Sub
        Public Sub New(pEntity As MxDrawEntity, pColor As String)
            Me.pEntity = pEntity
            Me.pColor = pColor
        End Sub
    End Class

    ''' <summary>
    ''' Formats the entity's RGB as "0,R,G,B"; red 255, green 128 and blue 0 give "0,255,128,0".
    ''' This string is the key stored in SLayer colour lists.
    ''' </summary>
    Private Function GetColorStr(pickEntity As MxDrawEntity) As String
        Dim entityColor = RaldaZa.MxBase.MxGraphic.GraphicEdit.GetEntityColor(pickEntity)
        Return String.Format("0,{0},{1},{2}", entityColor.GetRed(), entityColor.GetGreen(), entityColor.GetBlue())
    End Function

    ''' <summary>
    ''' 通过图层获取pickEntity带文字的实体
    ''' </summary>
    Private Sub GetNeedEntityByLayer(pickEntity As MxDrawEntity, ByRef listPickData As List(Of PickData))
        ' For a block reference, its block definition is scanned first; any nested block reference
        ' shows a message and adds nothing for this pick. Otherwise each text attribute is added
        ' before the reference itself. Any other entity is added as it is.
        If TypeOf pickEntity Is MxDrawBlockReference Then
            Dim br As MxDrawBlockReference = pickEntity
            Dim collection As MxDrawBlockTableRecordIterator = br.BlockTableRecord.NewIterator
            Dim hasBR As Boolean = False
            While (Not collection.Done)
                Dim en As MxDrawEntity = collection.GetEntity()
                If TypeOf en Is MxDrawBlockReference Then
                    hasBR = True
                    Exit While
                End If
                collection.Step(True, True)
            End While
            If hasBR Then
                MsgBox("图纸被炸开过，不能框选识别", MsgBoxStyle.OkOnly, "提示")
                Exit Sub
            Else
                For i As Integer = 0 To br.AttributeCount - 1
                    If TypeOf br.AttributeItem(i) Is MxDrawText Then
                        Dim attribute As MxDrawText = br.AttributeItem(i)
                        listPickData.Add(New PickData(attribute))
                    End If
                Next
                listPickData.Add(New PickData(pickEntity))
            End If
        Else
            listPickData.Add(New PickData(pickEntity))
        End If
    End Sub

    ''' <summary>
    ''' 获取需要选择的实体
    ''' </summary>
    ''' <returns></returns>
    Private Sub GetNeedEntityByColor(pickEntity As MxDrawEntity, ByRef listEntity As List(Of PickData))
        ' Same block handling as the layer variant, but each item also carries its colour string,
        ' which AddDataByColor needs to record and match.
        If TypeOf pickEntity Is MxDrawBlockReference Then
            Dim br As MxDrawBlockReference = pickEntity
            Dim collection As MxDrawBlockTableRecordIterator = br.BlockTableRecord.NewIterator
            Dim hasBR As Boolean = False
            While (Not collection.Done)
                Dim en As MxDrawEntity = collection.GetEntity()
                If TypeOf en Is MxDrawBlockReference Then
                    hasBR = True
                    Exit While
                End If
                collection.Step(True, True)
            End While
            If hasBR Then
                MsgBox("图纸被炸开过，不能框选识别", MsgBoxStyle.OkOnly, "提示")
                Exit Sub
            Else
                For i As Integer = 0 To br.AttributeCount - 1
                    If TypeOf br.AttributeItem(i) Is MxDrawText Then
                        Dim attribute As MxDrawText = br.AttributeItem(i)
                        listEntity.Add(New PickData(attribute, GetColorStr(attribute)))
                    End If
                Next
                listEntity.Add(New PickData(pickEntity, GetColorStr(pickEntity)))
            End If
        Else
            listEntity.Add(New PickData(pickEntity, GetColorStr(pickEntity)))
        End If
    End Sub

    ''' <summary>
    ''' Same block handling as the layer variant, with no colour; kept separate so the Pick loop can
    ''' dispatch on the entity-mode radio button.
    ''' </summary>
    Private Sub GetNeedEntityByEntity(pickEntity As MxDrawEntity, ByRef listEntity As List(Of PickData))
        If TypeOf pickEntity Is MxDrawBlockReference Then
            Dim br As MxDrawBlockReference = pickEntity
            Dim collection As MxDrawBlockTableRecordIterator = br.BlockTableRecord.NewIterator
            Dim hasBR As Boolean = False
            While (Not collection.Done)
                Dim en As MxDrawEntity = collection.GetEntity()
                If TypeOf en Is MxDrawBlockReference Then
                    hasBR = True
                    Exit While
                End If
                collection.Step(True, True)
            End While
            If hasBR Then
                MsgBox("图纸被炸开过，不能框选识别", MsgBoxStyle.OkOnly, "提示")
                Exit Sub
            Else
                For i As Integer = 0 To br.AttributeCount - 1
                    If TypeOf br.AttributeItem(i) Is MxDrawText Then
                        Dim attribute As MxDrawText = br.AttributeItem(i)
                        listEntity.Add(New PickData(attribute))
                    End If
                Next
                listEntity.Add(New PickData(pickEntity))
            End If
        Else
            listEntity.Add(New PickData(pickEntity))
        End If
    End Sub

    ''' <summary>
    ''' Turns each picked item's layer into a whole-layer sample. If a row for that layer exists,
    ''' its handles and colours are cleared, so GetListSampleEntity falls back to every entity on
    ''' the layer. Otherwise a layer-only row is appended and every entity on that layer is hidden
    ''' at once. Several items on one layer, such as block attributes, collapse into one row.
    ''' </summary>
    Private Sub AddDataByLayer(listPickData As List(Of PickData), sampleType As String)
        If listPickData IsNot Nothing Then
            Dim slayers = m_DbM.ProjectDb.GetRebarLayer(GeneralDefinition.ReBarLayerName) _
                    .GetRebarTypeLayer(sampleType).SLayers
            For Each pickItem As PickData In listPickData
                Dim isExit As Boolean = False
                For Each layerItem As DB.SLayer In slayers
                    If ((layerItem.pLayer) = pickItem.pEntity.Layer) Then
                        layerItem.pHandle.Clear()
                        layerItem.pColor.Clear()
                        isExit = True
                        Exit For
                    End If
                Next
                If Not isExit Then
                    Dim data As New DB.SLayer
                    data.pLayer = pickItem.pEntity.Layer
                    slayers.Add(data)
                    Dim listEntity = GetListSampleEntity(data)
                    For Each item In listEntity
                        item.Visible = False
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' For each item with a colour, every entity on its layer with that colour is hidden first,
    ''' then the colour is recorded. A row with no colours is left alone because it already covers
    ''' the whole layer; a row with colours gains this one only if missing. A layer without a row
    ''' gets a new row holding just this colour.
    ''' </summary>
    Private Sub AddDataByColor(listPickData As List(Of PickData), sampleType As String)
        If listPickData IsNot Nothing Then
            Dim slayers = m_DbM.ProjectDb.GetRebarLayer(GeneralDefinition.ReBarLayerName) _
                    .GetRebarTypeLayer(sampleType).SLayers

            For Each pickItem As PickData In listPickData
                If pickItem.pColor = "" Then
                    Continue For
                End If

                '遍历隐藏相同颜色实体
                Dim allEntity = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetAllEntity(pickItem.pEntity.Layer, Nothing, False)
                For Each sampleEntity In allEntity
                    If GetColorStr(sampleEntity) = pickItem.pColor Then
                        sampleEntity.Visible = False
                    End If
                Next
                Dim isExit As Boolean = False
                For Each layerItem As DB.SLayer In slayers
                    If (layerItem.pLayer = pickItem.pEntity.Layer) Then
                        If layerItem.pColor.Count > 0 Then
                            If Not layerItem.pColor.Contains(pickItem.pColor) Then
                                layerItem.pColor.Add(pickItem.pColor)
                            End If
                        End If
                        isExit = True
                        Exit For
                    End If
                Next
                If Not isExit Then
                    Dim data As New DB.SLayer
                    data.pLayer = pickItem.pEntity.Layer
                    data.pColor.Add(pickItem.pColor)
                    slayers.Add(data)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Hides the picked entity and records its handle. An existing row for the layer gains the
    ''' handle only if it already lists handles and lacks this one; an empty handle list means layer
    ''' or colour matching and stays so. Example: a row on layer A holding ["1F"] becomes
    ''' ["1F","2B"] after picking 2B, and picking 2B again changes nothing.
    ''' </summary>
    Private Sub AddDataByEntity(listPickData As List(Of PickData), sampleType As String)
        If listPickData IsNot Nothing Then
            Dim slayers = m_DbM.ProjectDb.GetRebarLayer(GeneralDefinition.ReBarLayerName) _
                    .GetRebarTypeLayer(sampleType).SLayers

            For Each pickItem As PickData In listPickData
                ' Items whose entity has an empty handle are ignored, because a handle is the only
                ' key this mode stores.
                If pickItem.pEntity.handle = "" Then
                    Continue For
                End If
                pickItem.pEntity.Visible = False
                Dim isExit As Boolean = False
                For Each layerItem As DB.SLayer In slayers
                    If layerItem.pLayer = pickItem.pEntity.Layer Then
                        If layerItem.pHandle.Count > 0 Then
                            If Not layerItem.pHandle.Contains(pickItem.pEntity.handle) Then
                                layerItem.pHandle.Add(pickItem.pEntity.handle)
                            End If
                        End If
                        isExit = True
                        Exit For
                    End If
                Next
                If Not isExit Then
                    Dim data As New DB.SLayer
                    data.pLayer = pickItem.pEntity.Layer
                    data.pHandle.Add(pickItem.pEntity.handle)
                    slayers.Add(data)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Touches only the cached list, so entities outside the active regions, and custom entities,
    ''' keep whatever visibility they had.
    ''' </summary>
    Private Sub SetAllEntityVisible(pBool As Boolean)
        For Each en In listAllEntity
            en.Visible = pBool
        Next
    End Sub

    ''' <summary>
    ''' Resolves the rows again on every call, so edits to the lists show up in the next visibility
    ''' change.
    ''' </summary>
    Private Sub SetVisible(listLayer As List(Of DB.SLayer), isVisible As Boolean)
        If listLayer IsNot Nothing Then
            Dim allEntity = GetListSampleHandle(listLayer)
            For Each _entity In allEntity
                _entity.Visible = isVisible
            Next
        End If
    End Sub

    ''' <summary>
    ''' The flag is set before Pick starts because Pick reads it to choose the target list. All
    ''' cached entities are shown again, then the current Sign samples are hidden so entities
    ''' already chosen cannot be picked twice.
    ''' </summary>
    Private Sub SpbPick1_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles SpbPick1.Click
        mouseInSign = True
        SetAllEntityVisible(True)
        Dim listLayer As List(Of DB.SLayer) = CType(GridControl1.DataSource, List(Of DB.SLayer))
        SetVisible(listLayer, False)
        DoCommand(New Pick(Me), Me)
    End Sub

    ''' <summary>
    ''' Hides the entities of every Sign row before the stored list is emptied, since after clearing
    ''' they could no longer be resolved; the grid refreshes last.
    ''' </summary>
    Private Sub SpbClear1_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles SpbClear1.Click
        m_DbM.CptCadObj.Cal("清空所有高亮")

        Dim listLayer As List(Of DB.SLayer) = CType(GridControl1.DataSource, List(Of DB.SLayer))
        SetVisible(listLayer, False)
        m_DbM.CptCadObj.Refresh()
        m_DbM.ProjectDb.GetRebarLayer(GeneralDefinition.ReBarLayerName).GetRebarTypeLayer(GeneralDefinition.Layer_Sign).SLayers.Clear()
        GridControl1.RefreshDataSource()
    End Sub
    ''' <summary>
    ''' Side counterpart of the Sign pick; each pick session ends by clearing the Sign flag first,
    ''' so Sign routing cannot linger into a Side session.
    ''' </summary>
    Private Sub SpbPick2_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles SpbPick2.Click
        mouseInSide = True
        SetAllEntityVisible(True)
        Dim listLayer As List(Of DB.SLayer) = CType(GridControl2.DataSource, List(Of DB.SLayer))
        SetVisible(listLayer, False)
        DoCommand(New Pick(Me), Me)
    End Sub
    ''' <summary>
    ''' Side counterpart of the Sign clear, hiding the Side samples and then emptying the stored
    ''' Side list.
    ''' </summary>
    Private Sub SpbClear2_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles SpbClear2.Click
        m_DbM.CptCadObj.Cal("清空所有高亮")

        Dim listLayer = CType(GridControl2.DataSource, List(Of DB.SLayer))
        SetVisible(listLayer, False)
        m_DbM.CptCadObj.Refresh()
        m_DbM.ProjectDb.GetRebarLayer(GeneralDefinition.ReBarLayerName).GetRebarTypeLayer(GeneralDefinition.Layer_Side).SLayers.Clear()
        GridControl2.RefreshDataSource()
    End Sub

    ''' <summary>
    ''' Every Sign sample is shown first, since picking and deletion leave them hidden, and then
    ''' only the clicked row's entities are highlighted.
    ''' </summary>
    Private Sub GridView1_RowClick(sender As Object, e As RowClickEventArgs) Handles GridView1.RowClick
        Dim listLayer As List(Of DB.SLayer) = CType(GridControl1.DataSource, List(Of DB.SLayer))
        SetVisible(listLayer, True)

        m_DbM.CptCadObj.Cal("清空所有高亮")
        Dim layerRow As DB.SLayer = CType(GridView1.GetRow(e.RowHandle), DB.SLayer)
        Dim listEntity = GetListSampleEntity(layerRow)
        If (listEntity IsNot Nothing) Then
            For Each item In listEntity
                item.Highlight(True)
            Next
        End If
        m_DbM.CptCadObj.Refresh()
    End Sub

    ''' <summary>
    ''' Side counterpart of the Sign row click.
    ''' </summary>
    Private Sub GridView2_RowClick(sender As Object, e As RowClickEventArgs) Handles Gridview2.RowClick
        Dim listLayer = CType(GridControl2.DataSource, List(Of DB.SLayer))
        SetVisible(listLayer, True)

        m_DbM.CptCadObj.Cal("清空所有高亮")
        Dim layerRow As DB.SLayer = CType(Gridview2.GetRow(e.RowHandle), DB.SLayer)
        Dim listEntity = GetListSampleEntity(layerRow)
        If (listEntity IsNot Nothing) Then
            For Each item In listEntity
                item.Highlight(True)
            Next
        End If
        m_DbM.CptCadObj.Refresh()
    End Sub

    ''' <summary>
    ''' Prepares recognition by hiding all cached entities and then showing only the Sign and Side
    ''' samples, storing their handles for GetData. Sign may be empty but Side may not; with no Side
    ''' entities it shows a message and returns False. In that case the Sign samples are already
    ''' shown and their handles stored.
    ''' </summary>
    Private Function RecoInit() As Boolean
        m_DbM.CptCadObj.MakeCurrentOcx()
        SetAllEntityVisible(False)
        Dim listLayerSign = CType(GridControl1.DataSource, List(Of DB.SLayer))
        Dim listLayerSide = CType(GridControl2.DataSource, List(Of DB.SLayer))
        Dim listEntitySign = GetListSampleHandle(listLayerSign)
        Dim listEntitySide = GetListSampleHandle(listLayerSide)
        listAllSignHandle.Clear()
        listAllSideHandle.Clear()

        For Each pickEntity As MxDrawEntity In listEntitySign
            pickEntity.Visible = True
            listAllSignHandle.Add(pickEntity.handle)
        Next
        If listEntitySide.Count = 0 Then
            MsgBox("轴线边缘未选择！", MsgBoxStyle.OkOnly, "提示")
            Return False
        End If
        For Each pickEntity As MxDrawEntity In listEntitySide
            pickEntity.Visible = True
            listAllSideHandle.Add(pickEntity.handle)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Sorts candidates by handle membership; an entity in both handle lists goes to both outputs,
    ''' and one in neither is ignored. The output lists are filled, not replaced, so callers pass
    ''' fresh ones.
    ''' </summary>
    Private Sub GetData(listEntity As List(Of MxDrawEntity), ByRef listSignEntity As List(Of MxDrawEntity), ByRef listSideEntity As List(Of MxDrawEntity))
        For Each pickEntity As MxDrawEntity In listEntity
            If listAllSignHandle.Contains(pickEntity.handle) Then
                listSignEntity.Add(pickEntity)
            End If
            If listAllSideHandle.Contains(pickEntity.handle) Then
                listSideEntity.Add(pickEntity)
            End If
        Next
    End Sub

    '全部识别
    Private Sub SpbRecoAll_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles SpbRecoAll.Click
        ' Whole-drawing recognition stops if RecoInit fails; otherwise the entity of every
        ' existing axis instance is erased before new axes are drawn from the cached entities.
        Dim isInit As Boolean = RecoInit()
        If Not isInit Then
            Exit Sub
        End If
        Dim pAxis = AxisManager.CreateAxisManager(m_DbM.CptCadObj)
        If (pAxis IsNot Nothing) Then
            Dim listAxis As List(Of XDbInstance.XInstanceAxis) = pAxis.GetListAxisInstance()
            For Each axis1 As XDbInstance.XInstanceAxis In listAxis
                axis1.GetEntity().Erase()
            Next
        End If
        Dim listSignEntity As New List(Of MxDrawEntity)
        Dim listSideEntity As New List(Of MxDrawEntity)
        GetData(listAllEntity, listSignEntity, listSideEntity)
        RecoAxis(listSignEntity, listSideEntity)
        ' The recognition-end event is raised before the overlay question; the overlay runs only
        ' on Yes, and the form closes either way, which runs the save in FormClosed.
        m_DbM.RaiseRecoEnd(Me, New CxEvent.RecoEndEventArgs(False))
        Dim result = MsgBox("是否覆盖相同轴网？", MsgBoxStyle.YesNo, "提示")
        If result = MsgBoxResult.Yes Then
            Dim drawparam As New BelneVia.Execute.DrawingOverlayParam
            drawparam.IsAllOverlay = True '全部覆盖
            BelneVia.Execute.FunctionExtension.ExecuteDrawingOverlay(CadObj, drawparam, True)
        End If
        Close()
    End Sub

    ''' <summary>
    ''' RecoInit runs once here, so the handle lists used by the window-selection session stay fixed
    ''' until it ends.
    ''' </summary>
    Private Sub SpbKselect_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles SpbKselect.Click
        Dim isInit As Boolean = RecoInit()
        If Not isInit Then
            Exit Sub
        End If
        DoCommand(New K(Me), Me)
    End Sub

    ''' <summary>
    ''' The axis change object turns the Sign and Side entities into axis lines with optional end
    ''' labels, each copied into an AxisData. Each axis that does not match an existing one then
    ''' collects the dimensions whose extension-origin segment crosses a box around it. It is then
    ''' drawn with an end display chosen from its labels.
    ''' </summary>
    Private Sub RecoAxis(listSignEntity As List(Of MxDrawEntity), listSideEntity As List(Of MxDrawEntity))
        Dim listAxisData As New List(Of AxisData)
        Dim axisChange As New RebarChange.Axischange
        axisChange.InitInfoChange(listSignEntity, listSideEntity)
        Dim listAxis As New List(Of RebarChange.AxisLineClassMx)
        axisChange.ChangeAxis(listAxis)

        For Each axis1 As RebarChange.AxisLineClassMx In listAxis
            Dim startPt = RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructPoint(axis1.AxisLineSx, axis1.AxisLineSy, 0)
            Dim endPt = RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructPoint(axis1.AxisLineEx, axis1.AxisLineEy, 0)
            listAxisData.Add(New AxisData(startPt, endPt, axis1.AxisOperatorStart, axis1.AxisOperatorEnd))
        Next

        For Each axisItem As AxisData In listAxisData
            If IsHaveSameAxis(axisItem) Then
                Continue For
            End If

            ' Builds a closed polygon around the axis segment with a margin of 10 for the
            ' dimension intersection test.
            Dim axis1 = RaldaZa.MxBase.MxMath.GeometryMath.GetLineBoundPoints(axisItem.mStartPt, axisItem.mEndPt, 10)
            Dim axis2 = RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(axis1, True)

            Dim listAxisIntervalDim As New List(Of AxisIntervalDim)
            Dim i As Integer = 0
            ' A dimension attached to one axis is removed from listSignEntity, the caller's own
            ' list, so it cannot attach to a later axis; i does not advance after a removal
            ' because the next item shifts into slot i.
            While i <= listSignEntity.Count - 1
                Dim pickEntity = listSignEntity(i)
                If TypeOf pickEntity Is MxDrawDimension Then
                    Dim pDim As MxDrawDimension = pickEntity
                    Dim ptLine As MxDrawLine = GetDimensionLine(pDim)
                    If ptLine IsNot Nothing Then
                        Dim ptInterSection = ptLine.IntersectWith(axis2, MCAD_McExtendOption.mcExtendNone)
                        If ptInterSection IsNot Nothing AndAlso ptInterSection.Count > 0 Then
                            Dim XLine1Point = New MxDrawPointClass
                            Dim XLine2Point = New MxDrawPointClass
                            Dim DimLinePoint = New MxDrawPointClass
                            GetPoint(pDim, XLine1Point, XLine2Point, DimLinePoint)
                            listAxisIntervalDim.Add(New AxisIntervalDim(XLine1Point, XLine2Point, DimLinePoint))
                            listSignEntity.Remove(pickEntity)
                            Continue While
                        End If
                    End If
                End If
                i = i + 1
            End While
            axisItem.mListAxisIntervalDim = listAxisIntervalDim

            ' Label cases: no text gives EndShow.None, both texts give EndShow.Both with the start
            ' text, start only gives Start, end only gives Over with the end text. IsHaveSameAxis
            ' may have blanked a label first. Example: start "A" and end "A" with A already in use
            ' blanks the start, so the axis is drawn with Over and "A".
            If axisItem.mStartText = "" AndAlso axisItem.mEndText = "" Then

                AxisHandle.DrawAxis(axisItem.mStartPt, axisItem.mEndPt, "", EndShow.None, axisItem.mListAxisIntervalDim)
            ElseIf axisItem.mStartText <> "" AndAlso axisItem.mEndText <> "" Then

                AxisHandle.DrawAxis(axisItem.mStartPt, axisItem.mEndPt, axisItem.mStartText, EndShow.Both, axisItem.mListAxisIntervalDim)
            ElseIf axisItem.mStartText <> "" Then

                AxisHandle.DrawAxis(axisItem.mStartPt, axisItem.mEndPt, axisItem.mStartText, EndShow.Start, axisItem.mListAxisIntervalDim)
            ElseIf axisItem.mEndText <> "" Then

                AxisHandle.DrawAxis(axisItem.mStartPt, axisItem.mEndPt, axisItem.mEndText, EndShow.Over, axisItem.mListAxisIntervalDim)
            End If
        Next
    End Sub

    ''' <summary>
    '''  获取尺寸标注的连接线
    ''' </summary>
    ''' <param name="pDim"></param>
    ''' <returns></returns>
    Private Function GetDimensionLine(pDim As MxDrawDimension) As MxDrawLine
        ' Returns a segment between the two extension-line origins for aligned and rotated
        ' dimensions; any other dimension type returns the freshly created, unset line rather than
        ' Nothing.
        Dim ptLine As MxDrawLine = New MxDrawLine
        If TypeOf pDim Is MxDrawDimAligned Then
            Dim dimAligned As MxDrawDimAligned = pDim
            ptLine = RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructLine(dimAligned.XLine1Point, dimAligned.XLine2Point)
        ElseIf TypeOf pDim Is MxDrawDimRotated Then
            Dim dimRotated As MxDrawDimRotated = pDim
            ptLine = RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructLine(dimRotated.XLine1Point, dimRotated.XLine2Point)
        End If
        Return ptLine
    End Function

    ''' <summary>
    ''' Computes the points stored in AxisIntervalDim. With no text, or text rotation parallel or
    ''' antiparallel to the origin line within 0.6, both origins are kept. Otherwise both origins
    ''' are measured from a line through DimLinePoint along the text rotation. When XLine1Point's
    ''' distance is not smaller, XLine2Point becomes the first point; the second is where a line
    ''' through it at rotation1 meets a line through XLine1Point along the text. The opposite case
    ''' mirrors this, and DimLinePoint is copied unchanged.
    ''' </summary>
    Private Sub GetPoint(pDim As MxDrawDimension, ByRef XLine1Point As MxDrawPoint, ByRef XLine2Point As MxDrawPoint, ByRef DimLinePoint As MxDrawPoint)
        If TypeOf pDim Is MxDrawDimAligned Then
            Dim dimAligned As MxDrawDimAligned = pDim
            Dim dimText As MxDrawText = RaldaZa.MxBase.MxGraphic.GraphicParameter.GetDimensionMxDrawText(pDim)
            Dim dimlineAngle = RaldaZa.MxBase.MxMath.GeometryMath.GetLineAngle(dimAligned.XLine1Point, dimAligned.XLine2Point)
            If dimText Is Nothing OrElse RaldaZa.MxBase.MxMath.GeometryMath.IsSameOrInverseAngle(RaldaZa.MxBase.MxMath.GeometryMath.RadianToAngle(dimText.Rotation), dimlineAngle, 0.6) Then
                XLine1Point = dimAligned.XLine1Point
                XLine2Point = dimAligned.XLine2Point
            Else
                Dim pts As MxDrawPoint() = RaldaZa.MxBase.MxMath.GeometryMath.GetPedalLine(dimAligned.DimLinePoint, dimText.Rotation, 300, 300)
                ' rotation1 is the absolute difference between the text angle in degrees and 90,
                ' turned back into radians; a text rotation of 0 gives 90 degrees.
                Dim rotation1 As Double = RaldaZa.MxBase.MxMath.GeometryMath.AngleToRadian(Math.Abs(RaldaZa.MxBase.MxMath.GeometryMath.RadianToAngle(dimText.Rotation) - 90))
                If RaldaZa.MxBase.MxMath.GeometryMath.GetPointToLineDistance(dimAligned.XLine1Point, pts(0), pts(1), True) - RaldaZa.MxBase.MxMath.GeometryMath.GetPointToLineDistance(dimAligned.XLine2Point, pts(0), pts(1), True) >= 0 Then
                    Dim pts1 As MxDrawPoint() = RaldaZa.MxBase.MxMath.GeometryMath.GetPedalLine(dimAligned.XLine2Point, rotation1, 300, 300)
                    Dim pts2 As MxDrawPoint() = RaldaZa.MxBase.MxMath.GeometryMath.GetPedalLine(dimAligned.XLine1Point, dimText.Rotation, 300, 300)
                    XLine1Point = dimAligned.XLine2Point
                    XLine2Point = RaldaZa.MxBase.MxMath.GeometryMath.GetTwoLineIntersectPoint(pts1(0), pts1(1), pts2(0), pts2(1))
                Else
                    Dim pts1 As MxDrawPoint() = RaldaZa.MxBase.MxMath.GeometryMath.GetPedalLine(dimAligned.XLine1Point, rotation1, 300, 300)
                    Dim pts2 As MxDrawPoint() = RaldaZa.MxBase.MxMath.GeometryMath.GetPedalLine(dimAligned.XLine2Point, dimText.Rotation, 300, 300)
                    XLine2Point = dimAligned.XLine1Point
                    XLine1Point = RaldaZa.MxBase.MxMath.GeometryMath.GetTwoLineIntersectPoint(pts1(0), pts1(1), pts2(0), pts2(1))
                End If
            End If
            DimLinePoint = dimAligned.DimLinePoint
        ElseIf TypeOf pDim Is MxDrawDimRotated Then
            Dim dimRotated As MxDrawDimRotated = pDim
            Dim dimText As MxDrawText = RaldaZa.MxBase.MxGraphic.GraphicParameter.GetDimensionMxDrawText(pDim)
            Dim dimlineAngle = RaldaZa.MxBase.MxMath.GeometryMath.GetLineAngle(dimRotated.XLine1Point, dimRotated.XLine2Point)
            If dimText Is Nothing OrElse RaldaZa.MxBase.MxMath.GeometryMath.IsSameOrInverseAngle(RaldaZa.MxBase.MxMath.GeometryMath.RadianToAngle(dimText.Rotation), dimlineAngle, 0.6) Then
                XLine1Point = dimRotated.XLine1Point
                XLine2Point = dimRotated.XLine2Point
            Else
                Dim pts As MxDrawPoint() = RaldaZa.MxBase.MxMath.GeometryMath.GetPedalLine(dimRotated.DimLinePoint, dimText.Rotation, 300, 300)
                Dim rotation1 As Double = RaldaZa.MxBase.MxMath.GeometryMath.AngleToRadian(Math.Abs(RaldaZa.MxBase.MxMath.GeometryMath.RadianToAngle(dimText.Rotation) - 90))
                If RaldaZa.MxBase.MxMath.GeometryMath.GetPointToLineDistance(dimRotated.XLine1Point, pts(0), pts(1), True) - RaldaZa.MxBase.MxMath.GeometryMath.GetPointToLineDistance(dimRotated.XLine2Point, pts(0), pts(1), True) >= 0 Then
                    Dim pts1 As MxDrawPoint() = RaldaZa.MxBase.MxMath.GeometryMath.GetPedalLine(dimRotated.XLine2Point, rotation1, 300, 300)
                    Dim pts2 As MxDrawPoint() = RaldaZa.MxBase.MxMath.GeometryMath.GetPedalLine(dimRotated.XLine1Point, dimText.Rotation, 300, 300)
                    XLine1Point = dimRotated.XLine2Point
                    XLine2Point = RaldaZa.MxBase.MxMath.GeometryMath.GetTwoLineIntersectPoint(pts1(0), pts1(1), pts2(0), pts2(1))
                Else
                    Dim pts1 As MxDrawPoint() = RaldaZa.MxBase.MxMath.GeometryMath.GetPedalLine(dimRotated.XLine1Point, rotation1, 300, 300)
                    Dim pts2 As MxDrawPoint() = RaldaZa.MxBase.MxMath.GeometryMath.GetPedalLine(dimRotated.XLine2Point, dimText.Rotation, 300, 300)
                    XLine2Point = dimRotated.XLine1Point
                    XLine1Point = RaldaZa.MxBase.MxMath.GeometryMath.GetTwoLineIntersectPoint(pts1(0), pts1(1), pts2(0), pts2(1))
                End If
            End If
            DimLinePoint = dimRotated.DimLinePoint
        End If
    End Sub

    ''' <summary>
    ''' Sub-command that hides the form and the rebar layer, then loops on single-entity picks,
    ''' merging each into the flagged list and refreshing its grid at once. Any result other than
    ''' mcOk ends the session: the active flag is cleared, cached entities are hidden, samples of
    ''' both lists shown, and the rebar layer, form and guidance text restored.
    ''' </summary>
    Private Class Pick
        Inherits ExcuteSingleSubCmdBase


        Public Sub New(ByVal parentExcute As IExcuteCommand)
            MyBase.New(parentExcute, False)
        End Sub

        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs As Object())
            m_UiM.GuidanceTool.SetInfo("请选择要处理的实体！")
            ' Expects the owning form as its first argument, and reads its radio buttons, flags
            ' and grids directly.
            Dim flrForm = CType(inObjs(0), PickAxisForm)
            flrForm.Visible = False
            RaldaZa.MxBase.Layer.LayerOperate.SetLayerVisible(m_DbM.CptCadObj, GeneralDefinition.LayerName_ReBar, False)
            Dim UiPrEntity As MxDrawXLib.MxDrawUiPrEntity = New MxDrawXLib.MxDrawUiPrEntityClass
            Dim result As MxDrawXLib.MCAD_McUiPrStatus
            ' This list accumulates across every pick of one session and is passed whole to the
            ' add methods each time, so earlier picks are merged again. The layer, colour and
            ' handle checks in those methods stop rows from repeating.
            Dim listEntityData As New List(Of PickData)
            Do
                result = UiPrEntity.go()
                If result <> MxDrawXLib.MCAD_McUiPrStatus.mcOk Then
                    If flrForm.mouseInSign Then
                        flrForm.mouseInSign = False
                    ElseIf flrForm.mouseInSide Then
                        flrForm.mouseInSide = False
                    End If
                    Dim listLayer As New List(Of DB.SLayer)
                    Dim listLayer1 = CType(flrForm.GridControl1.DataSource, List(Of DB.SLayer))
                    If listLayer1 IsNot Nothing Then
                        listLayer.AddRange(listLayer1)
                    End If
                    Dim listLayer2 = CType(flrForm.GridControl2.DataSource, List(Of DB.SLayer))
                    If listLayer2 IsNot Nothing Then
                        listLayer.AddRange(listLayer2)
                    End If
                    ' Leaves only the collected samples of both lists visible among the cached
                    ' entities, so the user sees what has been gathered when the form returns.
                    flrForm.SetAllEntityVisible(False)
                    flrForm.SetVisible(listLayer, True)
                    RaldaZa.MxBase.Layer.LayerOperate.SetLayerVisible(m_DbM.CptCadObj, GeneralDefinition.LayerName_ReBar, True)

                    m_DbM.CptCadObj.Refresh()
                    flrForm.Visible = True
                    m_UiM.GuidanceTool.SetInfo("批量拾取模型外边框生成轴网")
                    Exit Sub
                Else
                    If flrForm.RbLayerPick.Checked Then
                        flrForm.GetNeedEntityByLayer(UiPrEntity.Entity, listEntityData)
                    ElseIf flrForm.RbColorPick.Checked Then
                        flrForm.GetNeedEntityByColor(UiPrEntity.Entity, listEntityData)
                    ElseIf flrForm.RbEntityPick.Checked Then
                        flrForm.GetNeedEntityByEntity(UiPrEntity.Entity, listEntityData)
                    End If

                    If flrForm.mouseInSign Then
                        If flrForm.RbLayerPick.Checked Then
                            flrForm.AddDataByLayer(listEntityData, GeneralDefinition.Layer_Sign)
                        ElseIf flrForm.RbColorPick.Checked Then
                            flrForm.AddDataByColor(listEntityData, GeneralDefinition.Layer_Sign)
                        ElseIf flrForm.RbEntityPick.Checked Then
                            flrForm.AddDataByEntity(listEntityData, GeneralDefinition.Layer_Sign)
                        End If
                        flrForm.GridControl1.RefreshDataSource()
                    ElseIf flrForm.mouseInSide Then
                        If flrForm.RbLayerPick.Checked Then
                            flrForm.AddDataByLayer(listEntityData, GeneralDefinition.Layer_Side)
                        ElseIf flrForm.RbColorPick.Checked Then
                            flrForm.AddDataByColor(listEntityData, GeneralDefinition.Layer_Side)
                        ElseIf flrForm.RbEntityPick.Checked Then
                            flrForm.AddDataByEntity(listEntityData, GeneralDefinition.Layer_Side)
                        End If
                        flrForm.GridControl2.RefreshDataSource()
                    End If
                End If
            Loop
        End Sub
    End Class


    '框选识别
    Private Class K
        Inherits ExcuteSingleSubCmdBase
        Public Sub New(ByVal parentExcute As IExcuteCommand)
            MyBase.New(parentExcute, False)
        End Sub
        ''' <summary>
        ''' Window-selection loop. Each selection is sorted against the handle lists RecoInit built,
        ''' recognised, drawn, and followed by a recognition-end event. An empty selection ends the
        ''' loop and shows the form again; the cached entities keep the visibility RecoInit gave
        ''' them.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs As Object())
            Dim flrForm = CType(inObjs(0), PickAxisForm)
            flrForm.Visible = False
            m_UiM.GuidanceTool.SetInfo("请框选轴线！")
            Do
                ' Clears any current selection before each new window selection, so its entities
                ' are not carried into the next pass.
                m_DbM.CptCadObj.ClearCurrentSelect()
                Dim pickset As MxDrawSelectionSet = New MxDrawXLib.MxDrawSelectionSetClass
                pickset.Select(CType(29, MCAD_McSelect), Nothing, Nothing, Nothing)
                If pickset.Count = 0 Then
                    flrForm.Visible = True
                    m_UiM.GuidanceTool.SetInfo("批量拾取模型外边框生成轴网")
                    Exit Sub
                End If
                Dim listEntity As List(Of MxDrawEntity) = New List(Of MxDrawEntity)
                For i As Integer = 0 To pickset.Count - 1
                    Dim pickEntity As MxDrawEntity = pickset.Item(i)
                    listEntity.Add(pickEntity)
                Next
                Dim listSignEntity As New List(Of MxDrawEntity)
                Dim listSideEntity As New List(Of MxDrawEntity)
                flrForm.GetData(listEntity, listSignEntity, listSideEntity)
                flrForm.RecoAxis(listSignEntity, listSideEntity)
                m_DbM.RaiseRecoEnd(Me, New CxEvent.RecoEndEventArgs(False))
            Loop
        End Sub
    End Class
    ''' <summary>
    ''' One recognised axis: its endpoints, its end labels (which IsHaveSameAxis may blank), and the
    ''' dimensions RecoAxis attaches; GetMline builds a line from the endpoints for intersection
    ''' tests.
    ''' </summary>
    Private Class AxisData
        Public mStartPt As New MxDrawPoint
        Public mEndPt As New MxDrawPoint
        Public mStartText As String = ""
        Public mEndText As String = ""
        Public mListAxisIntervalDim As New List(Of AxisIntervalDim)
        Public Sub New(pStartPt As MxDrawPoint, pEndPt As MxDrawPoint, pStartText As String, pEndText As String)
            mStartPt = pStartPt
            mEndPt = pEndPt
            mStartText = pStartText
            mEndText = pEndText
        End Sub
        Public Function GetMline() As MxDrawLine
            Return RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructLine(mStartPt, mEndPt)
        End Function
    End Class

    ''' <summary>
    ''' An axis counts as existing when a drawn axis line is colinear with it within tolerance 1 and
    ''' a box with margin 10 around that line crosses the new segment; the method then returns True
    ''' and the axis is skipped. Otherwise it returns False, but first blanks a label that is
    ''' already in use. The end label is checked only when the start label is empty.
    ''' </summary>
    Private Function IsHaveSameAxis(pAxisData As AxisData) As Boolean
        Dim pAxis = AxisManager.CreateAxisManager(m_DbM.CptCadObj)
        If pAxis Is Nothing Then
            Return False
        End If

        Dim listAxis = pAxis.GetAllAxisLine()
        For Each axis1 As CxLine In listAxis
            Dim mLine As MxDrawLine = axis1.ToMxDrawLine
            If RaldaZa.MxBase.MxMath.GeometryMath.IsTwoLineColinear(mLine.StartPoint, mLine.EndPoint, pAxisData.mStartPt, pAxisData.mEndPt, 1) Then
                Dim axis2 = RaldaZa.MxBase.MxMath.GeometryMath.GetLineBoundPoints(mLine.StartPoint, mLine.EndPoint, 10)
                Dim axis3 = RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(axis2, True)
                Dim intersectPts As MxDrawPoints = axis3.IntersectWith(pAxisData.GetMline, MCAD_McExtendOption.mcExtendNone)
                If intersectPts IsNot Nothing AndAlso intersectPts.Count > 0 Then
                    Return True
                End If
            End If
        Next

        If pAxisData.mStartText <> "" Then
            If pAxis.IsContains(pAxisData.mStartText) Then
                pAxisData.mStartText = ""
            End If
        ElseIf pAxisData.mEndText <> "" Then
            If pAxis.IsContains(pAxisData.mEndText) Then
                pAxisData.mEndText = ""
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' True when both are the same object, or when either end of pLine lies within 3000 of
    ''' dimLine's end point and the two lines are colinear within tolerance 1; dimLine's start point
    ''' is not tested for nearness.
    ''' </summary>
    Private Function IsAxisLine(pLine As MxDrawLine, dimLine As MxDrawLine) As Boolean
        If pLine.ObjectID = dimLine.ObjectID Then
            Return True
        End If
        If RaldaZa.MxBase.MxMath.GeometryMath.IsSamePoint(pLine.StartPoint, dimLine.EndPoint, 3000) OrElse RaldaZa.MxBase.MxMath.GeometryMath.IsSamePoint(pLine.EndPoint, dimLine.EndPoint, 3000) Then
            If RaldaZa.MxBase.MxMath.GeometryMath.IsTwoLineColinear(pLine.StartPoint, pLine.EndPoint, dimLine.StartPoint, dimLine.EndPoint, 1) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Tests which ends of lineObj lie inside the polygon, with tolerance 1, and orients the line
    ''' so its start is an inside end. When both are inside, the end nearer centerPt becomes the
    ''' start. Swaps change lineObj itself, and dimline points to that same object. With neither end
    ''' inside it returns False and leaves dimline untouched. Example: start outside and end inside
    ''' gives a swapped line and True.
    ''' </summary>
    Private Function LinePointSelEntity(lineObj As MxDrawLine, centerPt As MxDrawPoint, entityPolyline As MxDrawPolyline, ByRef dimline As MxDrawLine) As Boolean
        Dim hasStartPoint As Boolean = False
        Dim hasEndPoint As Boolean = False
        If RaldaZa.MxBase.MxMath.PolylineUtil.IsPointInPolygon2(lineObj.StartPoint, entityPolyline, 1) Then
            hasStartPoint = True
        End If
        If RaldaZa.MxBase.MxMath.PolylineUtil.IsPointInPolygon2(lineObj.EndPoint, entityPolyline, 1) Then
            hasEndPoint = True
        End If
        If hasStartPoint AndAlso hasEndPoint Then
            Dim distStart As Double = RaldaZa.MxBase.MxMath.GeometryMath.CalcDistance(centerPt, lineObj.StartPoint, False)
            Dim distEnd As Double = RaldaZa.MxBase.MxMath.GeometryMath.CalcDistance(centerPt, lineObj.EndPoint, False)
            If distStart < distEnd Then
                dimline = lineObj
            Else
                Dim temp = lineObj.StartPoint
                lineObj.StartPoint = lineObj.EndPoint
                lineObj.EndPoint = temp
                dimline = lineObj
            End If
            Return True
        Else
            If hasStartPoint Then
                dimline = lineObj
                Return True
            ElseIf hasEndPoint Then
                Dim temp = lineObj.StartPoint
                lineObj.StartPoint = lineObj.EndPoint
                lineObj.EndPoint = temp
                dimline = lineObj
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Closing runs the FormClosed cleanup, which restores visibility, saves the drawing and
    ''' unsubscribes.
    ''' </summary>
    Private Sub SpbClose_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles SpbClose.Click
        Close()
    End Sub

End Class
End Namespace
