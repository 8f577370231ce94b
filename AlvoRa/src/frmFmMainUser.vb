Imports DevExpress.XtraBars.Docking
Imports AlriDor

''' <summary>
''' The client area of the main window: the drawing manager panel (009's DrawingInfoControl) on the
''' left, the open project's CAD controls in the middle (the one the session works in shown), and
''' the panels 008's commands show and hide through UIManager.ControlManage on the right. Made for
''' the application m_App holds when it is created.
''' </summary>
Public Class frmFmMainUser
    Inherits UserControl

    ''' <summary>The dock panel of the drawing tree.</summary>
    Public ReadOnly DpDrawingManager As DockPanel
    Public ReadOnly pDrawingInfoControl As CxDrawingManage.DrawingInfoControl

    ''' <summary>The panels 008 finds by name in ControlManage; hidden until a command shows one.</summary>
    Private Shared ReadOnly CommandPanels As EControlName() = {
        EControlName.UpdataProperty, EControlName.DPBaseBeamRebarTable, EControlName.CustomBoardRebar,
        EControlName.CurveToolControl, EControlName.BoardOption, EControlName.XElementPropertyAttrControl,
        EControlName.EditBoardRebar, EControlName.CxDevControlEx, EControlName.BoardRebarSelect,
        EControlName.pComponentPropertyGrid, EControlName.RaftFoundation_ucCutBoard}

    Private ReadOnly mCadPanel As New Panel With {.Dock = DockStyle.Fill}
    Private ReadOnly mApp As AIApplication
    Private mRibbon As DevExpress.XtraBars.Ribbon.RibbonControl
    Private ReadOnly mToolPanels As New Dictionary(Of Type, DockPanel)

    Public Sub New()
        mApp = m_App
        Controls.Add(mCadPanel)
        For Each panelName In CommandPanels
            Dim panel As New DockPanel With {.Name = panelName.ToString(), .Dock = DockingStyle.Right, .Width = 260}
            If panelName = EControlName.UpdataProperty Then
                panel.ControlContainer.Controls.Add(New CxFmLib.UpdataPropertyControl With {.Dock = DockStyle.Fill})
            End If
            panel.Visibility = DockVisibility.Hidden
            Controls.Add(panel)
            If mApp IsNot Nothing Then mApp.UiM.ControlManage.Add(panelName, panel)
        Next

        DpDrawingManager = New DockPanel With {.Name = "DpDrawingManager", .Text = "图纸管理", .Dock = DockingStyle.Left, .Width = 260}
        pDrawingInfoControl = New CxDrawingManage.DrawingInfoControl With {.Dock = DockStyle.Fill}
        DpDrawingManager.ControlContainer.Controls.Add(pDrawingInfoControl)
        Controls.Add(DpDrawingManager)

        If mApp IsNot Nothing Then
            mApp.CptCadObj.Dock = DockStyle.Fill
            mApp.DrawingCadObj.Dock = DockStyle.Fill
            mCadPanel.Controls.Add(mApp.CptCadObj)
            mCadPanel.Controls.Add(mApp.DrawingCadObj)
            ShowActivityCad()
        End If
    End Sub

    ''' <summary>Follows the main window's ribbon: a page change can change the CAD control worked in.</summary>
    Protected Overrides Sub OnParentChanged(e As EventArgs)
        MyBase.OnParentChanged(e)
        Dim main = TryCast(FindForm(), frmFmMain)
        If main Is Nothing OrElse main.MainRibbonControl Is mRibbon Then Return
        If mRibbon IsNot Nothing Then RemoveHandler mRibbon.SelectedPageChanged, AddressOf Ribbon_SelectedPageChanged
        mRibbon = main.MainRibbonControl
        AddHandler mRibbon.SelectedPageChanged, AddressOf Ribbon_SelectedPageChanged
    End Sub

    Private Sub Ribbon_SelectedPageChanged(sender As Object, e As EventArgs)
        ShowActivityCad()
    End Sub

    ''' <summary>Brings the CAD control the session works in (DbM.ActivityCadObj) to the front.</summary>
    Private Sub ShowActivityCad()
        If mApp Is Nothing Then Return
        Dim active = mApp.DbM.ActivityCadObj
        If active IsNot Nothing AndAlso active.Parent Is mCadPanel Then active.BringToFront()
    End Sub

    ''' <summary>
    ''' Shows the tool panel that holds a control of type T (made, with the caption, on first use),
    ''' or hides it while it is shown.
    ''' </summary>
    Friend Sub TogglePanel(Of T As {Control, New})(ByVal caption As String)
        Dim panel As DockPanel = Nothing
        If mToolPanels.TryGetValue(GetType(T), panel) Then
            panel.Visible = Not panel.Visible
            Return
        End If
        panel = New DockPanel With {.Text = caption, .Dock = DockingStyle.Right, .Width = 300}
        panel.ControlContainer.Controls.Add(New T With {.Dock = DockStyle.Fill})
        mToolPanels.Add(GetType(T), panel)
        Controls.Add(panel)
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso mRibbon IsNot Nothing Then
            RemoveHandler mRibbon.SelectedPageChanged, AddressOf Ribbon_SelectedPageChanged
            mRibbon = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
