' Written for 008: the parts of the beam rebar table panel that its command BaseBeamRebarTableClass
' calls and that no file held (InitializeComponent, New, Start, Close, NeedChange), and the handlers
' of the panel's controls that nothing joined.
Imports BelneVia.Command
Imports RenraRio.XDbInstance
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.BandedGrid

Namespace CxFmLib
    Partial Public Class BaseBeamRebarTable

        Public Sub New()
            InitializeComponent()
        End Sub

        ''' <summary>Opens the panel for the command cmd: the panel's sub-commands run under it.</summary>
        Public Shared Sub Start(cmd As IExcuteCommand)
            If mBaseBeamRebarTable Is Nothing OrElse mBaseBeamRebarTable.IsDisposed Then
                mBaseBeamRebarTable = New BaseBeamRebarTable
            End If
            Dim table As BaseBeamRebarTable = mBaseBeamRebarTable
            table.mICmd = cmd

            Dim dock As DevExpress.XtraBars.Docking.DockPanel = HostDock()
            If dock IsNot Nothing Then
                If table.Parent IsNot dock.ControlContainer Then
                    table.Dock = DockStyle.Fill
                    dock.ControlContainer.Controls.Add(table)
                End If
                m_UiM.ControlManage.SetVisible(AlriDor.EControlName.DPBaseBeamRebarTable, True)
            End If

            table.isFirst = True
            table.TEBeamRebarTextHeight.EditValue = m_DbM.SystemDb.SystemConfig.RebarTextHeigh
            table.isFirst = False
            table.CEShowBeamRebarEdit.Checked = m_DbM.IsFormOpen.IsCEShowBeamRebarEdit

            RemoveHandler m_DbM.SelectModified, AddressOf table.CadSelectModified
            AddHandler m_DbM.SelectModified, AddressOf table.CadSelectModified
            table.ShowSelectedBaseBeam()
        End Sub

        ''' <summary>Closes the panel when its command ends.</summary>
        Public Shared Sub Close()
            Dim table As BaseBeamRebarTable = mBaseBeamRebarTable
            If table Is Nothing Then Return
            RemoveHandler m_DbM.SelectModified, AddressOf table.CadSelectModified
            table.ClearTable()
            table.mICmd = Nothing
            table.pCopyData = Nothing
            If HostDock() IsNot Nothing Then m_UiM.ControlManage.SetVisible(AlriDor.EControlName.DPBaseBeamRebarTable, False)
        End Sub

        ''' <summary>The dock panel the main window registered for the table; Nothing without one.</summary>
        Private Shared Function HostDock() As DevExpress.XtraBars.Docking.DockPanel
            Try
                Return TryCast(m_UiM.ControlManage.GetItem(AlriDor.EControlName.DPBaseBeamRebarTable), DevExpress.XtraBars.Docking.DockPanel)
            Catch ex As KeyNotFoundException
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The drawing changed under the panel: a floor change (isDelete False) leaves the shown beam
        ''' on another floor; a delete matters only where it took the shown beam.
        ''' </summary>
        Public Shared Sub NeedChange(isDelete As Boolean, listHandle As List(Of String))
            Dim table As BaseBeamRebarTable = mBaseBeamRebarTable
            If table Is Nothing OrElse table.mXInstanceBaseBeam Is Nothing Then Return
            If isDelete AndAlso (listHandle Is Nothing OrElse Not listHandle.Contains(table.mXInstanceBaseBeam.GetHandle())) Then Return
            table.ClearTable()
        End Sub

        ''' <summary>Shows the first foundation beam of the drawing's current selection.</summary>
        Private Sub CadSelectModified(sender As Object, e As RenraRio.CxEvent.SelectModifiedEventArgs)
            ShowSelectedBaseBeam()
        End Sub

        Private Sub ShowSelectedBaseBeam()
            Dim pSel As New MxDrawXLib.MxDrawSelectionSet
            pSel.CurrentSelect(Nothing)
            For i As Integer = 0 To pSel.Count - 1
                Dim ins As XInstance = RenraRio.XElementCreate.CreateAttrBase(m_DbM.CptCadObj, pSel.Item(i))
                If TypeOf ins Is XInstanceBaseBeam Then
                    ShowBaseBeam(CType(ins, XInstanceBaseBeam))
                    Return
                End If
            Next
        End Sub

        ''' <summary>One row for the beam, then one row for each of its spans.</summary>
        Private Sub ShowBaseBeam(beam As XInstanceBaseBeam)
            mXInstanceBaseBeam = beam
            listBDSpanRebarData = New List(Of BDSpanRebarData)
            listBDSpanRebarData.Add(New BDSpanRebarData With {.mXInstanceBaseBeam = beam, .isBaseBeam = True})
            For Each span As XInstanceBaseBeamSpan In beam.GetSpans()
                listBDSpanRebarData.Add(New BDSpanRebarData With {.mXInstanceBaseBeam = beam, .mSpan = span, .isBaseBeam = False})
            Next
            GridControl1.DataSource = listBDSpanRebarData
            BandedGridView1.RefreshData()
        End Sub

        Private Sub ClearTable()
            mXInstanceBaseBeam = Nothing
            listBDSpanRebarData = New List(Of BDSpanRebarData)
            GridControl1.DataSource = listBDSpanRebarData
            BandedGridView1.RefreshData()
        End Sub

        ''' <summary>After an edit of the rows: the beam is rebuilt and shown, and listeners are told.</summary>
        Private Sub AfterRowsEdited()
            BandedGridView1.RefreshData()
            If mXInstanceBaseBeam Is Nothing = False Then
                mXInstanceBaseBeam.AsserMe()
                m_DbM.CptCadObj.UpdateDisplay()
                RenraRio.DbUpdateUtil.RefreshLookUpAttr()
                m_DbM.RaiseRebarTableValueChanged(Me, New RenraRio.CxEvent.RebarTableValueChangedArgs())
            End If
        End Sub

        Private Sub CEAllVisible_CheckedChanged(sender As Object, e As EventArgs) Handles CEAllVisible.CheckedChanged
            CustomRebarFun.SetBeamNameVisible(CEAllVisible.Checked)
        End Sub

        Private Sub CEShowBeamRebarEdit_CheckedChanged(sender As Object, e As EventArgs) Handles CEShowBeamRebarEdit.CheckedChanged
            If m_DbM.IsFormOpen.IsCEShowBeamRebarEdit = CEShowBeamRebarEdit.Checked Then Return
            m_DbM.IsFormOpen.IsCEShowBeamRebarEdit = CEShowBeamRebarEdit.Checked
            BelneVia.MxDbOperation.Regon(m_DbM.CptCadObj)
        End Sub

        ''' <summary>Keeps the focused span row; its values are what 粘贴 puts into other spans.</summary>
        Private Sub SbCopySpanData_Click(sender As Object, e As EventArgs) Handles SbCopySpanData.Click
            Dim data As BDSpanRebarData = TryCast(BandedGridView1.GetRow(BandedGridView1.FocusedRowHandle), BDSpanRebarData)
            If data Is Nothing OrElse data.isBaseBeam Then Return
            pCopyData = data
        End Sub

        ''' <summary>Puts the copied span's values into the selected span rows.</summary>
        Private Sub SpPutSpanData_Click(sender As Object, e As EventArgs) Handles SpPutSpanData.Click
            If pCopyData Is Nothing OrElse listBDSpanRebarData Is Nothing Then Return
            BandedGridView1.PostEditor()
            Dim source As BDSpanRebarData = pCopyData
            For Each handle As Integer In BandedGridView1.GetSelectedRows()
                Dim data As BDSpanRebarData = TryCast(BandedGridView1.GetRow(handle), BDSpanRebarData)
                If data Is Nothing OrElse data.isBaseBeam OrElse data Is source Then Continue For
                PutSpanData(source, data)
            Next
            AfterRowsEdited()
        End Sub

        ''' <summary>The span values a span row can edit; end bars only where the target span has a support there.</summary>
        Private Shared Sub PutSpanData(source As BDSpanRebarData, target As BDSpanRebarData)
            target.mSection = source.mSection
            target.mDisToCenter = source.mDisToCenter
            If target.mSpan.StartSupportHandle <> "" Then target.mLeftRebar = source.mLeftRebar
            target.mCenterRebar = source.mCenterRebar
            If target.mSpan.EndSupportHandle <> "" Then target.mRightRebar = source.mRightRebar
            target.mJzDown = source.mJzDown
            target.mDownRebar = source.mDownRebar
            target.mJzSide = source.mJzSide
            target.mSideRebar = source.mSideRebar
            target.mBrace = source.mBrace
            target.mHooppj = source.mHooppj
            target.mStirrupsNum = source.mStirrupsNum
        End Sub

        ''' <summary>退出: ends the panel's command, whose close shuts the panel.</summary>
        Private Sub BtnExitBeamRebarTable_Click(sender As Object, e As EventArgs) Handles BtnExitBeamRebarTable.Click
            If mICmd Is Nothing Then
                Close()
            Else
                mICmd.Dispose()
            End If
        End Sub

        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Me.Panel1 = New System.Windows.Forms.Panel()
            Me.Panel2 = New System.Windows.Forms.Panel()
            Me.SplitterControl1 = New SplitterControl()
            Me.PanelControl1 = New PanelControl()
            Me.GridControl1 = New GridControl()
            Me.BandedGridView1 = New BandedGridView()
            Me.SbPick = New SimpleButton()
            Me.SbApplicationColumn = New SimpleButton()
            Me.SbDeleteColumn = New SimpleButton()
            Me.SbApplicationSameName = New SimpleButton()
            Me.SbCopySpanData = New SimpleButton()
            Me.SpPutSpanData = New SimpleButton()
            Me.SbSign = New SimpleButton()
            Me.SbNoSign = New SimpleButton()
            Me.BtnFindZZ = New SimpleButton()
            Me.BtnDeleteZZ = New SimpleButton()
            Me.BtnRefreshZz = New SimpleButton()
            Me.BtnRecoOriRebar = New SimpleButton()
            Me.BtnCheckRebarText = New SimpleButton()
            Me.BtnExitBeamRebarTable = New SimpleButton()
            Me.CEAllVisible = New CheckEdit()
            Me.CEShowBeamRebarEdit = New CheckEdit()
            Me.Label1 = New System.Windows.Forms.Label()
            Me.TEBeamRebarTextHeight = New TextEdit()
            Me.GridBand1 = New GridBand()
            Me.gridBand2 = New GridBand()
            Me.gridBand3 = New GridBand()
            Me.gridBand4 = New GridBand()
            Me.gridBand5 = New GridBand()
            Me.gridBand6 = New GridBand()
            Me.gridBand7 = New GridBand()
            Me.gridBand8 = New GridBand()
            Me.gridBand9 = New GridBand()
            Me.SuspendLayout()

            ' The grid's columns, one per row property, under bands as the rebar kinds group them.
            Dim cols As BandedGridColumn() = {
                NewColumn("mName", "名称"), NewColumn("mSpanNum", "跨号"),
                NewColumn("mStarDeviation", "起点标高偏差"), NewColumn("mEndDeviation", "终点标高偏差"),
                NewColumn("mSection", "断面"), NewColumn("mDisToCenter", "距中"),
                NewColumn("mJzUp", "上部通长筋"), NewColumn("mLeftRebar", "左支座筋"),
                NewColumn("mCenterRebar", "跨中筋"), NewColumn("mRightRebar", "右支座筋"),
                NewColumn("mJzDown", "下部通长筋"), NewColumn("mDownRebar", "下部筋"),
                NewColumn("mJzSide", "侧面通长筋"), NewColumn("mSideRebar", "侧面筋"),
                NewColumn("mBrace", "拉筋"), NewColumn("mHooppj", "箍筋"),
                NewColumn("mStirrupsNum", "肢数")}
            BandedGridColumn1 = cols(0) : BandedGridColumn2 = cols(1) : BandedGridColumn3 = cols(2) : BandedGridColumn4 = cols(3)
            BandedGridColumn5 = cols(4) : BandedGridColumn6 = cols(5) : BandedGridColumn7 = cols(6) : BandedGridColumn8 = cols(7)
            BandedGridColumn9 = cols(8) : BandedGridColumn10 = cols(9) : BandedGridColumn11 = cols(10) : BandedGridColumn12 = cols(11)
            BandedGridColumn13 = cols(12) : BandedGridColumn14 = cols(13) : BandedGridColumn15 = cols(14) : BandedGridColumn16 = cols(15)
            BandedGridColumn17 = cols(16)
            SetBand(GridBand1, "构件", cols(0), cols(1))
            SetBand(gridBand2, "标高", cols(2), cols(3))
            SetBand(gridBand3, "截面", cols(4), cols(5))
            SetBand(gridBand4, "上部钢筋", cols(6), cols(7), cols(8), cols(9))
            SetBand(gridBand5, "下部钢筋", cols(10), cols(11))
            SetBand(gridBand6, "侧面钢筋", cols(12), cols(13))
            SetBand(gridBand7, "拉筋", cols(14))
            SetBand(gridBand8, "箍筋", cols(15))
            SetBand(gridBand9, "肢数", cols(16))
            Me.BandedGridView1.Bands.AddRange(New GridBand() {GridBand1, gridBand2, gridBand3, gridBand4, gridBand5, gridBand6, gridBand7, gridBand8, gridBand9})
            Me.BandedGridView1.Columns.AddRange(cols)
            Me.BandedGridView1.GridControl = Me.GridControl1
            Me.BandedGridView1.Name = "BandedGridView1"
            Me.BandedGridView1.OptionsSelection.MultiSelect = True
            Me.BandedGridView1.OptionsView.ShowGroupPanel = False
            Me.GridControl1.MainView = Me.BandedGridView1
            Me.GridControl1.Dock = DockStyle.Fill
            Me.GridControl1.Name = "GridControl1"

            ' The button strip on the left, a splitter, then the grid.
            Dim buttons As Control() = {SbPick, SbApplicationColumn, SbDeleteColumn, SbApplicationSameName, SbCopySpanData, SpPutSpanData,
                                        SbSign, SbNoSign, BtnFindZZ, BtnDeleteZZ, BtnRefreshZz, BtnRecoOriRebar, BtnCheckRebarText,
                                        CEAllVisible, CEShowBeamRebarEdit, Label1, TEBeamRebarTextHeight, BtnExitBeamRebarTable}
            Dim captions As String() = {"拾取", "应用到列", "清空列", "应用到同名梁", "复制", "粘贴",
                                        "标注", "取消标注", "查找重复主筋", "删除重复主筋", "刷新主筋", "恢复原始配筋", "配筋文字检查",
                                        "显示名称", "显示钢筋", "文字高度", "", "退出"}
            Dim y As Integer = 4
            For i As Integer = 0 To buttons.Length - 1
                Dim c As Control = buttons(i)
                If captions(i) <> "" Then c.Text = captions(i)
                c.SetBounds(4, y, 110, 24)
                y += 28
                Me.PanelControl1.Controls.Add(c)
            Next
            Me.SbPick.Name = "SbPick" : Me.SbApplicationColumn.Name = "SbApplicationColumn" : Me.SbDeleteColumn.Name = "SbDeleteColumn"
            Me.SbApplicationSameName.Name = "SbApplicationSameName" : Me.SbCopySpanData.Name = "SbCopySpanData" : Me.SpPutSpanData.Name = "SpPutSpanData"
            Me.SbSign.Name = "SbSign" : Me.SbNoSign.Name = "SbNoSign" : Me.BtnFindZZ.Name = "BtnFindZZ" : Me.BtnDeleteZZ.Name = "BtnDeleteZZ"
            Me.BtnRefreshZz.Name = "BtnRefreshZz" : Me.BtnRecoOriRebar.Name = "BtnRecoOriRebar" : Me.BtnCheckRebarText.Name = "BtnCheckRebarText"
            Me.CEAllVisible.Name = "CEAllVisible" : Me.CEShowBeamRebarEdit.Name = "CEShowBeamRebarEdit" : Me.Label1.Name = "Label1"
            Me.TEBeamRebarTextHeight.Name = "TEBeamRebarTextHeight" : Me.BtnExitBeamRebarTable.Name = "BtnExitBeamRebarTable"
            Me.CEAllVisible.Checked = True

            Me.PanelControl1.Dock = DockStyle.Fill
            Me.PanelControl1.Name = "PanelControl1"
            Me.Panel1.Controls.Add(Me.PanelControl1)
            Me.Panel1.Dock = DockStyle.Left
            Me.Panel1.Width = 120
            Me.Panel1.Name = "Panel1"
            Me.SplitterControl1.Dock = DockStyle.Left
            Me.SplitterControl1.Name = "SplitterControl1"
            Me.Panel2.Controls.Add(Me.GridControl1)
            Me.Panel2.Dock = DockStyle.Fill
            Me.Panel2.Name = "Panel2"

            Me.Controls.Add(Me.Panel2)
            Me.Controls.Add(Me.SplitterControl1)
            Me.Controls.Add(Me.Panel1)
            Me.Name = "BaseBeamRebarTable"
            Me.Size = New System.Drawing.Size(900, 300)
            Me.ResumeLayout(False)
        End Sub

        Private Shared Function NewColumn(fieldName As String, caption As String) As BandedGridColumn
            Dim col As New BandedGridColumn()
            col.FieldName = fieldName
            col.Caption = caption
            col.Name = "col" & fieldName
            col.Visible = True
            Return col
        End Function

        Private Shared Sub SetBand(band As GridBand, caption As String, ParamArray cols As BandedGridColumn())
            band.Caption = caption
            band.Columns.AddRange(cols)
        End Sub

    End Class
End Namespace
