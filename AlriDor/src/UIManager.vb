Imports System.ComponentModel
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Docking
Imports DevExpress.XtraBars.Ribbon
Imports RenraRio.CxEvent

''' <summary>
''' The state of the user interface: the main window and its ribbon, what is chosen (drawing,
''' floor, component, component type, panel), the status line and the tool settings.
''' </summary>
Public Class UIManager

    Private ReadOnly mDbM As RenraRio.DbManager

    Public Sub New(pDbM As RenraRio.DbManager)
        mDbM = pDbM
        BarItemManage = New BarItemManage(Me)
        ControlManage = New ControlManage()
        DrawParam = New DrawParam()
        ActivityDwgNode = New ActivityDwgNode()
        ActivityFloorNode = New ActivityFloorNode()
        ActivityCptNode = New ActivityCheckNode()
    End Sub

    Public Property MainForm As Form
    Public Property MainRibbonControl As RibbonControl
    ''' <summary>The status line; set by the main window when it loads.</summary>
    Public Property GuidanceTool As GuidanceTool
    Public ReadOnly Property BarItemManage As BarItemManage
    Public ReadOnly Property ControlManage As ControlManage
    Public ReadOnly Property DrawParam As DrawParam

    Public ReadOnly Property ActivityDwgNode As ActivityDwgNode
    Public ReadOnly Property ActivityFloorNode As ActivityFloorNode
    Public ReadOnly Property ActivityCptNode As ActivityCheckNode
    Public Property ActivityBorderNode As ActivityBorderNode
    ''' <summary>The dock panel the user works in; Nothing while none is chosen.</summary>
    Public Property ActivityDockPanal As ActivityDockPanal
    ''' <summary>The component type (category) chosen; Nothing while none is.</summary>
    Public Property ActivityType As String
    Public Property CurrentDrawType As BelneVia.DrawType

    ''' <summary>True while InitBoundingData joins the window to the session.</summary>
    Public ReadOnly Property IsInitLoading As Boolean

    ''' <summary>The number of the active floor (the bottom floor until one is chosen).</summary>
    Public ReadOnly Property ActivityFloor As Integer
        Get
            Return ActivityFloorNode.GetCurrentFloor()
        End Get
    End Property

    ''' <summary>
    ''' Joins the main window to the session, once MainForm and MainRibbonControl are set: its
    ''' controls named as in EControlName are registered in ControlManage, the dock panel the user
    ''' enters becomes ActivityDockPanal, and the session's requests to change CAD control and
    ''' component type reach this state.
    ''' </summary>
    Public Sub InitBoundingData()
        _IsInitLoading = True
        Try
            If MainForm IsNot Nothing Then RegisterControls(MainForm)
            AddHandler mDbM.RequsetChangeMxCadObj, AddressOf DbM_RequsetChangeMxCadObj
            AddHandler mDbM.SelectComponentCatagrayNodeChange, AddressOf DbM_SelectComponentCatagrayNodeChange
        Finally
            _IsInitLoading = False
        End Try
    End Sub

    ''' <summary>Undoes InitBoundingData when the main window closes.</summary>
    Public Sub RemoveBoundingData()
        RemoveHandler mDbM.RequsetChangeMxCadObj, AddressOf DbM_RequsetChangeMxCadObj
        RemoveHandler mDbM.SelectComponentCatagrayNodeChange, AddressOf DbM_SelectComponentCatagrayNodeChange
    End Sub

    ''' <summary>
    ''' Keeps activityType as the chosen component type and shows the ribbon page whose tag (or
    ''' caption) is tabName.
    ''' </summary>
    Public Sub SetRibbonSelectPage(activityType As String, tabName As String)
        Me.ActivityType = activityType
        If MainRibbonControl Is Nothing Then Return
        Dim page = MainRibbonControl.Pages.FirstOrDefault(Function(p) Equals(p.Tag, tabName))
        If page Is Nothing Then page = MainRibbonControl.Pages.FirstOrDefault(Function(p) p.Text = tabName)
        If page IsNot Nothing Then MainRibbonControl.SelectedPage = page
    End Sub

    Private Sub DbM_RequsetChangeMxCadObj(sender As Object, e As RequestChangeMxCadObjArgs)
        Dim cad = If(e.CadObjName = ERequestCadObjNameMode.ModeManager, mDbM.CptCadObj, mDbM.DrawingCadObj)
        If cad Is Nothing Then Return
        mDbM.ActivityCadObj = cad
        cad.MakeCurrentOcx()
    End Sub

    Private Sub DbM_SelectComponentCatagrayNodeChange(sender As Object, e As SelectComponentCatagrayNodeChangeArgs)
        ActivityType = e.Type
    End Sub

    ' Dock panels and tool bars are registered under the EControlName member their name gives.
    Private Sub RegisterControls(parent As Control)
        For Each c As Control In parent.Controls
            If TypeOf c Is DockPanel Then
                Register(c.Name, c)
                RemoveHandler c.Enter, AddressOf DockPanel_Enter
                AddHandler c.Enter, AddressOf DockPanel_Enter
            ElseIf TypeOf c Is BarDockControl AndAlso CType(c, BarDockControl).Manager IsNot Nothing Then
                For Each bar As Bar In CType(c, BarDockControl).Manager.Bars
                    Register(bar.BarName, bar)
                Next
            End If
            RegisterControls(c)
        Next
    End Sub

    ' The panel the user goes into becomes the active one.
    Private Sub DockPanel_Enter(sender As Object, e As EventArgs)
        ActivityDockPanal = New ActivityDockPanal(CType(sender, DockPanel))
    End Sub

    Private Sub Register(name As String, pControl As Component)
        If Not [Enum].GetNames(GetType(EControlName)).Contains(name) Then Return
        ControlManage.Add(CType([Enum].Parse(GetType(EControlName), name), EControlName), pControl)
    End Sub
End Class
