' Declares the controls and state of a DevExpress ribbon main window: ribbon pages and groups,
' many bar buttons, a separate bar manager with one docked toolbar and its four dock controls, a
' table layout panel, a Windows Forms timer and an alert control. Every control field is declared
' WithEvents, so any method of the class can take its events through a Handles clause. A few plain
' fields follow: a public reference to a frmFmMainUser form, two lists that record hidden layers
' and entities, and a public Boolean flag. Each of these starts at its default, Nothing or False,
' except the two lists, which start empty.
Imports CxFmCommon, CxFmToolDM, CxFmUIDM, DevExpress.XtraGrid.Columns, DevControlEx, DevExpress.XtraEditors, DevExpress.XtraBars, DevExpress.XtraEditors.Controls, CxFmLibDM, ZenriRen, CxDrawingManageDM, System.Threading, DevExpress.XtraGrid.Views.Base, DevExpress.XtraGrid.Views.BandedGrid
Imports System.ComponentModel
Imports DevExpress.XtraTreeList
Imports System.Windows.Forms
Imports CxFmDBDM, MxBase, LockClassGJ, System.Reflection

Imports NetExtension
Imports MXCadDrawClass
Imports DevExpress.XtraGrid
Imports DevExpress.Utils

Imports DevExpress.XtraBars.Ribbon
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmFmMain

    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each WithEvents field here starts as Nothing and gets a control only when one is created and
    ''' assigned to it, so reading a button's properties before that assignment throws a
    ''' NullReferenceException; Friend makes every one reachable from any code in the same assembly,
    ''' not just this form.
    ''' </summary>
    Friend WithEvents BtnFunctionRotate As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnSupplementRecoDljc As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnSupplementRecoIFB As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnSupplementRecoPole As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnSupplementRecoBeam As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnSupplementRecoCoreWall As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnSupplementRecoBrickWall As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnSupplementRecoMcd As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnRecoBoard As DevExpress.XtraBars.BarButtonItem
    ''' <summary>
    ''' Items named only by a number carry no meaning in their names, and the numbers are neither in
    ''' sequence nor declared in order; the order of these field declarations has no effect on where
    ''' an item appears, which depends on the item links it is added to.
    ''' </summary>
    Friend WithEvents BarButtonItem3 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem4 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem5 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem6 As DevExpress.XtraBars.BarButtonItem
    ''' <summary>
    ''' A RibbonPageGroup shows only the items linked into its ItemLinks collection, so declaring
    ''' the field alone puts nothing on screen, and a group stays hidden until it is added to a
    ''' page.
    ''' </summary>
    Friend WithEvents RibbonPageGroup75 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarButtonItem8 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem9 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup76 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RbpEmpower As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    ''' <summary>
    ''' A RibbonPage appears as a tab only after it is added to a ribbon's Pages collection; its
    ''' groups and their buttons become visible only while that tab is selected.
    ''' </summary>
    Friend WithEvents RbpDrawingManage As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents BtnExportDwgToRevit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barBtnSave As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barBtnGraphTopmost As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnMirror As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnComponentCopy As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnDelete As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnDeviation As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnFunctionExtends As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnFunctionAlignments As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnRecoBulkSample As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnNavigationTree As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnCptList As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnCheckList As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnLookUpAttr As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnVisibleSetting As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnAxisParam As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem13 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnEditBulkSample As DevExpress.XtraBars.BarButtonItem
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread through the message loop and only while
    ''' Enabled is True, so its handler can touch these controls directly, but a slow handler
    ''' freezes the whole window until it returns.
    ''' </summary>
    Friend WithEvents tmrAutoSave As System.Windows.Forms.Timer
    ''' <summary>
    ''' An AlertControl shows small pop-up alert windows on request; the field itself displays
    ''' nothing until something calls its Show method.
    ''' </summary>
    Friend WithEvents acProjectAutoSave As DevExpress.XtraBars.Alerter.AlertControl
    Friend WithEvents BtnMarkEntity2 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnMarkEntity As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnLookUpText As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnHelp As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnAbout As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem17 As DevExpress.XtraBars.BarButtonItem
    ''' <summary>
    ''' BarDockControl objects are the edge areas into which a BarManager docks its bars; one per
    ''' side lets a toolbar be placed or dragged to the left, right, bottom or top of the form.
    ''' </summary>
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    ''' <summary>
    ''' This BarManager runs its own bars and items apart from MainRibbonControl; a bar item belongs
    ''' to a single manager, so an item made for the ribbon cannot simply be linked into
    ''' GuidanceToolBar without a matching item created under this manager.
    ''' </summary>
    Friend WithEvents barMgrGuidanceT As DevExpress.XtraBars.BarManager
    Friend WithEvents GuidanceToolBar As DevExpress.XtraBars.Bar
    ''' <summary>
    ''' A BarStaticItem shows text or an image instead of acting as a command button; setting its
    ''' Caption at run time changes the text shown on the toolbar at once.
    ''' </summary>
    Friend WithEvents BtnStaticTip As DevExpress.XtraBars.BarStaticItem
    ''' <summary>
    ''' A BarSubItem opens a drop-down listing the item links added to it, so the buttons it shows
    ''' are decided by its ItemLinks, not by any field here.
    ''' </summary>
    Friend WithEvents BarSubItem2 As DevExpress.XtraBars.BarSubItem
    Friend WithEvents BarSubItem3 As DevExpress.XtraBars.BarSubItem
    Friend WithEvents BtnContactCustomer As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnAddQQGroup As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnVideoHelp As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnBuyOnline As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barBtnSetting As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barBtnClose As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnBoardSet As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarChangeWindow As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem20 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnModelCheck As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnEngineerSet As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnCreateModelPickIns As DevExpress.XtraBars.BarButtonItem
    ''' <summary>
    ''' A TableLayoutPanel places its child controls in a grid of rows and columns whose sizes come
    ''' from its RowStyles and ColumnStyles, so moving a control means changing its row or column,
    ''' not its Location.
    ''' </summary>
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents BtnCad1 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnCad6 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnTagTree As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnRebarDefine As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnExplosionBlockTool As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnOverlapCheck As DevExpress.XtraBars.BarButtonItem
    ''' <summary>
    ''' This field is a BarSubItem, not a button: clicking it opens its drop-down of linked items
    ''' instead of running a command.
    ''' </summary>
    Friend WithEvents BarLayerVisible As DevExpress.XtraBars.BarSubItem
    Friend WithEvents BtnLayerVisible As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnEntityVisible As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnVisibleRecovery As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnComponentReplace As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnViewDrawing As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnPickFloorReco As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnSymbleCopy As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnDwgManage As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnBorderManage As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnBeamRebarEdit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BbtBoardRebar As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BbtBoardRebarEdit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnRaftBroad As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnThreePointTilt As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnCustomizeThreePoints As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnGradientArrow As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem24 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup6 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarButtonItem25 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnCancelRamp As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnModelCheck3W As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnAiPickPole As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnSupplementRecoAxis As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarBtnRvtTest As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnBeamZzSetForm As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem1 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnOpenDM As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem2 As DevExpress.XtraBars.BarButtonItem
    ''' <summary>
    ''' MainRibbonControl is a RibbonControl, the host that shows ribbon pages as tabs; ribbon pages
    ''' and groups appear only through it.
    ''' </summary>
    Friend WithEvents MainRibbonControl As DevExpress.XtraBars.Ribbon.RibbonControl
    ''' <summary>
    ''' Assigning a new control to a WithEvents field detaches the Handles methods from the old
    ''' control and attaches them to the new one, so replacing one of these buttons at run time
    ''' keeps its click handling.
    ''' </summary>
    Friend WithEvents BarButtonItem7 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem10 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem11 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem12 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem14 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem15 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem16 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem18 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem19 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem21 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem22 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem23 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem27 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem28 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem29 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem26 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem30 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem31 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem32 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem33 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem34 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem35 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem36 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup7 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup8 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarButtonItem37 As DevExpress.XtraBars.BarButtonItem

    ''' <summary>
    ''' Public and Nothing until assigned, so any code may replace or clear this reference at any
    ''' time, and each use must first check it for Nothing.
    ''' </summary>
    Public FrmFmMainUser As frmFmMainUser
    ''' <summary>
    ''' The layers PickEntityLayer hid, which BtnVisibleRecovery shows again; empty at first.
    ''' </summary>
    Private listLayer As New List(Of String)
    ''' <summary>
    ''' The entities PickEntity hid, which BtnVisibleRecovery shows again; empty at first.
    ''' </summary>
    Private listEntity As New List(Of MxDrawXLib.MxDrawEntity)
    ''' <summary>
    ''' As a Boolean field it starts as False; being a public field and not a property, setting it
    ''' runs no code and raises no change notification, so anything that depends on it must read it
    ''' again each time.
    ''' </summary>
    Public TXToolShow As Boolean

End Class
