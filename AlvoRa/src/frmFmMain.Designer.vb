Partial Class frmFmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim pageGroup2 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
        Dim SuperToolTip4 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem4 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem4 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem5 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFmMain))
        Dim ribbonPageGroup4 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
        Dim pageGroup7 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
        Dim ribbonPageGroup12 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
        Dim reduceOperation10 As DevExpress.XtraBars.Ribbon.ReduceOperation = New DevExpress.XtraBars.Ribbon.ReduceOperation()
        Dim reduceOperation11 As DevExpress.XtraBars.Ribbon.ReduceOperation = New DevExpress.XtraBars.Ribbon.ReduceOperation()
        Dim reduceOperation12 As DevExpress.XtraBars.Ribbon.ReduceOperation = New DevExpress.XtraBars.Ribbon.ReduceOperation()
        Dim reduceOperation14 As DevExpress.XtraBars.Ribbon.ReduceOperation = New DevExpress.XtraBars.Ribbon.ReduceOperation()
        Dim ReduceOperation39 As DevExpress.XtraBars.Ribbon.ReduceOperation = New DevExpress.XtraBars.Ribbon.ReduceOperation()
        Dim reduceOperation15 As DevExpress.XtraBars.Ribbon.ReduceOperation = New DevExpress.XtraBars.Ribbon.ReduceOperation()
        Dim ReduceOperation48 As DevExpress.XtraBars.Ribbon.ReduceOperation = New DevExpress.XtraBars.Ribbon.ReduceOperation()
        Dim ReduceOperation51 As DevExpress.XtraBars.Ribbon.ReduceOperation = New DevExpress.XtraBars.Ribbon.ReduceOperation()
        Dim reduceOperation16 As DevExpress.XtraBars.Ribbon.ReduceOperation = New DevExpress.XtraBars.Ribbon.ReduceOperation()
        Me.BtnImportDwg = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnFloorSet = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem7 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem15 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem10 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem37 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem30 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem2 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem23 = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnCad1 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem27 = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnLayerVisible = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnEntityVisible = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnVisibleRecovery = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem28 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem29 = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnLookUpText = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem31 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem16 = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnDrawingSplitAuto = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem22 = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnDrawingSplitUser = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnExportDwg = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem18 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem19 = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnExplosionBlockTool = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnCad6 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem21 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem11 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem32 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem33 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem34 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem35 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem36 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem12 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem14 = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnThreePointTilt = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnCustomizeThreePoints = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnGradientArrow = New DevExpress.XtraBars.BarButtonItem()
        Me.MainRibbonControl = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.barBtnDist = New DevExpress.XtraBars.BarButtonItem()
        Me.barBtnGraphButtomost = New DevExpress.XtraBars.BarButtonItem()
        Me.barBtnSaveAs = New DevExpress.XtraBars.BarButtonItem()
        Me.barBtnUndo = New DevExpress.XtraBars.BarButtonItem()
        Me.barBtnRedo = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnPickTableDljc = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnPickTablePole = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnPickTableBeam = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnPickTableCoreWall = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnPickTableMcd = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnOverlayDrawingAuto = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnOverlayDrawingUser = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnEmpower = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnPageBase = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnRecoAuto = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnComponentCopyAll = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnCreateModelAuto = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnCreateModelUser = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnIntelligenceRecoTier = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnSupplementDrawAxis = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnDrawToolPoint = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnDrawToolLine = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnDrawToolArc = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnDrawToolCircle = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnDrawToolRectangle = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnFunctionAlignment = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnFunctionExtend = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnFunctionMove = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnFunctionCopy = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnFunctionInterrupt = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnFunctionMergeBoard = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnFunctionCutBoard = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnFunctionRotate = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnSupplementRecoDljc = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnSupplementRecoIFB = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnSupplementRecoPole = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnSupplementRecoBeam = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnSupplementRecoCoreWall = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnSupplementRecoBrickWall = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnSupplementRecoMcd = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnRecoBoard = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem3 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem4 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem5 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem6 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem8 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem9 = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnExportDwgToRevit = New DevExpress.XtraBars.BarButtonItem()
        Me.barBtnSave = New DevExpress.XtraBars.BarButtonItem()
        Me.barBtnGraphTopmost = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnMirror = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnComponentCopy = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnDelete = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnDeviation = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnFunctionExtends = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnFunctionAlignments = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnRecoBulkSample = New DevExpress.XtraBars.BarButtonItem()
        Me.btnNavigationTree = New DevExpress.XtraBars.BarButtonItem()
        Me.btnCptList = New DevExpress.XtraBars.BarButtonItem()
        Me.btnCheckList = New DevExpress.XtraBars.BarButtonItem()
        Me.btnLookUpAttr = New DevExpress.XtraBars.BarButtonItem()
        Me.btnVisibleSetting = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnAxisParam = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem13 = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnEditBulkSample = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnMarkEntity2 = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnMarkEntity = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnHelp = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnAbout = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem17 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarSubItem2 = New DevExpress.XtraBars.BarSubItem()
        Me.BarSubItem3 = New DevExpress.XtraBars.BarSubItem()
        Me.BtnContactCustomer = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnAddQQGroup = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnVideoHelp = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnBuyOnline = New DevExpress.XtraBars.BarButtonItem()
        Me.barBtnSetting = New DevExpress.XtraBars.BarButtonItem()
        Me.barBtnClose = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnBoardSet = New DevExpress.XtraBars.BarButtonItem()
        Me.BarChangeWindow = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem20 = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnModelCheck = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnEngineerSet = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnCreateModelPickIns = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnTagTree = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnRebarDefine = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnOverlapCheck = New DevExpress.XtraBars.BarButtonItem()
        Me.BarLayerVisible = New DevExpress.XtraBars.BarSubItem()
        Me.BtnComponentReplace = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnViewDrawing = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnPickFloorReco = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnSymbleCopy = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnDwgManage = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnBorderManage = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnBeamRebarEdit = New DevExpress.XtraBars.BarButtonItem()
        Me.BbtBoardRebar = New DevExpress.XtraBars.BarButtonItem()
        Me.BbtBoardRebarEdit = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnRaftBroad = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnCancelRamp = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnModelCheck3W = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnAiPickPole = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnSupplementRecoAxis = New DevExpress.XtraBars.BarButtonItem()
        Me.BarBtnRvtTest = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnBeamZzSetForm = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem1 = New DevExpress.XtraBars.BarButtonItem()
        Me.btnOpenDM = New DevExpress.XtraBars.BarButtonItem()
        Me.RbpDrawingManage = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup7 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup8 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.tmrDynDraw = New System.Windows.Forms.Timer(Me.components)
        Me.RibbonPageGroup11 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.PanelControl2 = New DevExpress.XtraEditors.PanelControl()
        Me.cRibbonPageGroupLookUpComponent = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup3 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup75 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup76 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RbpEmpower = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.tmrAutoSave = New System.Windows.Forms.Timer(Me.components)
        Me.acProjectAutoSave = New DevExpress.XtraBars.Alerter.AlertControl(Me.components)
        Me.barMgrGuidanceT = New DevExpress.XtraBars.BarManager(Me.components)
        Me.GuidanceToolBar = New DevExpress.XtraBars.Bar()
        Me.BtnStaticTip = New DevExpress.XtraBars.BarStaticItem()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.BarButtonItem24 = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup6 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarButtonItem25 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem26 = New DevExpress.XtraBars.BarButtonItem()
        pageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        ribbonPageGroup4 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        pageGroup7 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        ribbonPageGroup12 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        CType(Me.MainRibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.barMgrGuidanceT, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ribbonPageGroup2
        '
        pageGroup2.AllowTextClipping = False
        pageGroup2.ItemLinks.Add(Me.BtnImportDwg)
        pageGroup2.ItemLinks.Add(Me.BtnFloorSet)
        pageGroup2.ItemLinks.Add(Me.BarButtonItem7)
        pageGroup2.ItemLinks.Add(Me.BarButtonItem15)
        pageGroup2.ItemLinks.Add(Me.BarButtonItem10)
        pageGroup2.MergeOrder = 1
        pageGroup2.Name = "ribbonPageGroup2"
        pageGroup2.ShowCaptionButton = False
        '
        'BtnImportDwg
        '
        Me.BtnImportDwg.Caption = "导入CAD"
        ToolTipTitleItem4.Text = "分割图纸"
        ToolTipItem4.LeftIndent = 6
        ToolTipItem4.Text = "分割图纸已调整到““图纸管理””中，可在““图纸管理””——““图纸列表””中点击““分割图纸””，在弹出的窗口中修改图纸范围坐标，并继续分割图纸，或删除不需要的图纸。"
        ToolTipTitleItem5.LeftIndent = 6
        ToolTipTitleItem5.Text = "导入CAD"
        SuperToolTip4.Items.Add(ToolTipTitleItem4)
        SuperToolTip4.Items.Add(ToolTipItem4)
        SuperToolTip4.Items.Add(ToolTipTitleItem5)
        Me.BtnImportDwg.DropDownSuperTip = SuperToolTip4
        Me.BtnImportDwg.Id = 100
        Me.BtnImportDwg.ImageOptions.LargeImage = CType(resources.GetObject("BtnImportDwg.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnImportDwg.Name = "BtnImportDwg"
        Me.BtnImportDwg.Tag = "DrawingManage"
        '
        'BtnFloorSet
        '
        Me.BtnFloorSet.Caption = "设置楼层"
        Me.BtnFloorSet.Id = 101
        Me.BtnFloorSet.ImageOptions.LargeImage = CType(resources.GetObject("BtnFloorSet.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnFloorSet.Name = "BtnFloorSet"
        Me.BtnFloorSet.Tag = "FloorSet"
        '
        'BarButtonItem7
        '
        Me.BarButtonItem7.Caption = "楼层设置"
        Me.BarButtonItem7.Id = 168
        Me.BarButtonItem7.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem7.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem7.Name = "BarButtonItem7"
        '
        'BarButtonItem15
        '
        Me.BarButtonItem15.Caption = "设计信息"
        Me.BarButtonItem15.Id = 173
        Me.BarButtonItem15.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem15.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem15.Name = "BarButtonItem15"
        '
        'BarButtonItem10
        '
        Me.BarButtonItem10.Caption = "BarButtonItem10"
        Me.BarButtonItem10.Id = 169
        Me.BarButtonItem10.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem10.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem10.Name = "BarButtonItem10"
        Me.BarButtonItem10.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'ribbonPageGroup4
        '
        ribbonPageGroup4.AllowTextClipping = False
        ribbonPageGroup4.ItemLinks.Add(Me.BarButtonItem37)
        ribbonPageGroup4.ItemLinks.Add(Me.BarButtonItem30)
        ribbonPageGroup4.ItemLinks.Add(Me.BarButtonItem2)
        ribbonPageGroup4.Name = "ribbonPageGroup4"
        ribbonPageGroup4.ShowCaptionButton = False
        ribbonPageGroup4.State = DevExpress.XtraBars.Ribbon.RibbonPageGroupState.Expanded
        ribbonPageGroup4.Text = "ribbonPageGroup4"
        '
        'BarButtonItem37
        '
        Me.BarButtonItem37.Caption = "图纸检查"
        Me.BarButtonItem37.Id = 191
        Me.BarButtonItem37.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem37.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem37.Name = "BarButtonItem37"
        '
        'BarButtonItem30
        '
        Me.BarButtonItem30.Caption = "坐标标注"
        Me.BarButtonItem30.Id = 183
        Me.BarButtonItem30.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem30.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem30.Name = "BarButtonItem30"
        '
        'BarButtonItem2
        '
        Me.BarButtonItem2.Caption = "同层查找"
        Me.BarButtonItem2.Id = 167
        Me.BarButtonItem2.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem2.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem2.Name = "BarButtonItem2"
        '
        'ribbonPageGroup7
        '
        pageGroup7.AllowTextClipping = False
        pageGroup7.ItemLinks.Add(Me.BarButtonItem23)
        pageGroup7.ItemLinks.Add(Me.BtnCad1)
        pageGroup7.ItemLinks.Add(Me.BarButtonItem27)
        pageGroup7.ItemLinks.Add(Me.BtnLayerVisible)
        pageGroup7.ItemLinks.Add(Me.BtnEntityVisible)
        pageGroup7.ItemLinks.Add(Me.BtnVisibleRecovery)
        pageGroup7.ItemLinks.Add(Me.BarButtonItem28)
        pageGroup7.ItemLinks.Add(Me.BarButtonItem29)
        pageGroup7.Name = "ribbonPageGroup7"
        pageGroup7.ShowCaptionButton = False
        pageGroup7.Text = "ribbonPageGroup7"
        '
        'BarButtonItem23
        '
        Me.BarButtonItem23.Caption = "踏步方向"
        Me.BarButtonItem23.Id = 179
        Me.BarButtonItem23.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem23.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem23.Name = "BarButtonItem23"
        '
        'BtnCad1
        '
        Me.BtnCad1.Caption = "屏蔽CAD"
        Me.BtnCad1.Id = 2
        Me.BtnCad1.ImageOptions.Image = CType(resources.GetObject("BtnCad1.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnCad1.ImageOptions.LargeImage = CType(resources.GetObject("BtnCad1.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnCad1.Name = "BtnCad1"
        Me.BtnCad1.Tag = "屏蔽CAD"
        '
        'BarButtonItem27
        '
        Me.BarButtonItem27.Caption = "图元分析"
        Me.BarButtonItem27.Id = 180
        Me.BarButtonItem27.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem27.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem27.Name = "BarButtonItem27"
        '
        'BtnLayerVisible
        '
        Me.BtnLayerVisible.Caption = "图层设置"
        Me.BtnLayerVisible.Id = 18
        Me.BtnLayerVisible.ImageOptions.Image = CType(resources.GetObject("BtnLayerVisible.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnLayerVisible.ImageOptions.LargeImage = CType(resources.GetObject("BtnLayerVisible.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnLayerVisible.Name = "BtnLayerVisible"
        '
        'BtnEntityVisible
        '
        Me.BtnEntityVisible.Caption = "图元设置"
        Me.BtnEntityVisible.Id = 19
        Me.BtnEntityVisible.ImageOptions.Image = CType(resources.GetObject("BtnEntityVisible.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnEntityVisible.ImageOptions.LargeImage = CType(resources.GetObject("BtnEntityVisible.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnEntityVisible.Name = "BtnEntityVisible"
        '
        'BtnVisibleRecovery
        '
        Me.BtnVisibleRecovery.Caption = "显示恢复"
        Me.BtnVisibleRecovery.Id = 20
        Me.BtnVisibleRecovery.ImageOptions.Image = CType(resources.GetObject("BtnVisibleRecovery.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnVisibleRecovery.ImageOptions.LargeImage = CType(resources.GetObject("BtnVisibleRecovery.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnVisibleRecovery.Name = "BtnVisibleRecovery"
        '
        'BarButtonItem28
        '
        Me.BarButtonItem28.Caption = "图框复制"
        Me.BarButtonItem28.Id = 181
        Me.BarButtonItem28.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem28.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem28.Name = "BarButtonItem28"
        '
        'BarButtonItem29
        '
        Me.BarButtonItem29.Caption = "文字修改"
        Me.BarButtonItem29.Id = 182
        Me.BarButtonItem29.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem29.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem29.Name = "BarButtonItem29"
        '
        'ribbonPageGroup12
        '
        ribbonPageGroup12.AllowTextClipping = False
        ribbonPageGroup12.ItemLinks.Add(Me.BtnLookUpText)
        ribbonPageGroup12.ItemLinks.Add(Me.BarButtonItem31)
        ribbonPageGroup12.ItemLinks.Add(Me.BarButtonItem16)
        ribbonPageGroup12.Name = "ribbonPageGroup12"
        ribbonPageGroup12.ShowCaptionButton = False
        ribbonPageGroup12.Text = "ribbonPageGroup12"
        '
        'BtnLookUpText
        '
        Me.BtnLookUpText.Caption = "原位标注"
        Me.BtnLookUpText.Id = 10
        Me.BtnLookUpText.ImageOptions.LargeImage = CType(resources.GetObject("BtnLookUpText.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnLookUpText.Name = "BtnLookUpText"
        Me.BtnLookUpText.Tag = "原位标注"
        '
        'BarButtonItem31
        '
        Me.BarButtonItem31.Caption = "墙体标注"
        Me.BarButtonItem31.Id = 184
        Me.BarButtonItem31.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem31.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem31.Name = "BarButtonItem31"
        '
        'BarButtonItem16
        '
        Me.BarButtonItem16.Caption = "天正标注"
        Me.BarButtonItem16.Id = 174
        Me.BarButtonItem16.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem16.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem16.Name = "BarButtonItem16"
        Me.BarButtonItem16.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'BtnDrawingSplitAuto
        '
        Me.BtnDrawingSplitAuto.Caption = "分割图纸"
        Me.BtnDrawingSplitAuto.Id = 102
        Me.BtnDrawingSplitAuto.ImageOptions.LargeImage = CType(resources.GetObject("BtnDrawingSplitAuto.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnDrawingSplitAuto.Name = "BtnDrawingSplitAuto"
        Me.BtnDrawingSplitAuto.Tag = "分割图纸"
        '
        'BarButtonItem22
        '
        Me.BarButtonItem22.Caption = "影响绘图区"
        Me.BarButtonItem22.Id = 178
        Me.BarButtonItem22.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem22.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem22.Name = "BarButtonItem22"
        Me.BarButtonItem22.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'BtnDrawingSplitUser
        '
        Me.BtnDrawingSplitUser.Caption = "分割图纸"
        Me.BtnDrawingSplitUser.Id = 103
        Me.BtnDrawingSplitUser.ImageOptions.LargeImage = CType(resources.GetObject("BtnDrawingSplitUser.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnDrawingSplitUser.Name = "BtnDrawingSplitUser"
        Me.BtnDrawingSplitUser.Tag = "分割图纸"
        '
        'BtnExportDwg
        '
        Me.BtnExportDwg.Caption = "发布到施工图"
        Me.BtnExportDwg.Id = 119
        Me.BtnExportDwg.ImageOptions.Image = CType(resources.GetObject("BtnExportDwg.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnExportDwg.ImageOptions.LargeImage = CType(resources.GetObject("BtnExportDwg.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnExportDwg.Name = "BtnExportDwg"
        Me.BtnExportDwg.Tag = "发布到施工图"
        '
        'BarButtonItem18
        '
        Me.BarButtonItem18.Caption = "发布到内框"
        Me.BarButtonItem18.Id = 175
        Me.BarButtonItem18.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem18.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem18.Name = "BarButtonItem18"
        Me.BarButtonItem18.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'BarButtonItem19
        '
        Me.BarButtonItem19.Caption = "保存图纸"
        Me.BarButtonItem19.Id = 176
        Me.BarButtonItem19.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem19.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem19.Name = "BarButtonItem19"
        Me.BarButtonItem19.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'BtnExplosionBlockTool
        '
        Me.BtnExplosionBlockTool.Caption = "炸块"
        Me.BtnExplosionBlockTool.Id = 13
        Me.BtnExplosionBlockTool.ImageOptions.Image = CType(resources.GetObject("BtnExplosionBlockTool.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnExplosionBlockTool.ImageOptions.LargeImage = CType(resources.GetObject("BtnExplosionBlockTool.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnExplosionBlockTool.Name = "BtnExplosionBlockTool"
        Me.BtnExplosionBlockTool.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        Me.BtnExplosionBlockTool.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'BtnCad6
        '
        Me.BtnCad6.Caption = "平移图纸"
        Me.BtnCad6.Id = 7
        Me.BtnCad6.ImageOptions.Image = CType(resources.GetObject("BtnCad6.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnCad6.ImageOptions.LargeImage = CType(resources.GetObject("BtnCad6.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnCad6.Name = "BtnCad6"
        Me.BtnCad6.Tag = "平移图纸"
        '
        'BarButtonItem21
        '
        Me.BarButtonItem21.Caption = "映射原始图纸"
        Me.BarButtonItem21.Id = 177
        Me.BarButtonItem21.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem21.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem21.Name = "BarButtonItem21"
        '
        'BarButtonItem11
        '
        Me.BarButtonItem11.Caption = "识别管理"
        Me.BarButtonItem11.Id = 170
        Me.BarButtonItem11.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem11.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem11.Name = "BarButtonItem11"
        '
        'BarButtonItem32
        '
        Me.BarButtonItem32.Caption = "铺梁板"
        Me.BarButtonItem32.Id = 185
        Me.BarButtonItem32.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem32.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem32.Name = "BarButtonItem32"
        '
        'BarButtonItem33
        '
        Me.BarButtonItem33.Caption = "砌墙"
        Me.BarButtonItem33.Id = 186
        Me.BarButtonItem33.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem33.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem33.Name = "BarButtonItem33"
        '
        'BarButtonItem34
        '
        Me.BarButtonItem34.Caption = "砌墙(自动)"
        Me.BarButtonItem34.Id = 187
        Me.BarButtonItem34.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem34.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem34.Name = "BarButtonItem34"
        '
        'BarButtonItem35
        '
        Me.BarButtonItem35.Caption = "插门窗"
        Me.BarButtonItem35.Id = 188
        Me.BarButtonItem35.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem35.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem35.Name = "BarButtonItem35"
        '
        'BarButtonItem36
        '
        Me.BarButtonItem36.Caption = "智能成墙"
        Me.BarButtonItem36.Id = 189
        Me.BarButtonItem36.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem36.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem36.Name = "BarButtonItem36"
        '
        'BarButtonItem12
        '
        Me.BarButtonItem12.Caption = "施工图模型处理"
        Me.BarButtonItem12.Id = 171
        Me.BarButtonItem12.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem12.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem12.Name = "BarButtonItem12"
        '
        'BarButtonItem14
        '
        Me.BarButtonItem14.Caption = "创建装配式房屋"
        Me.BarButtonItem14.Id = 172
        Me.BarButtonItem14.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem14.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem14.Name = "BarButtonItem14"
        '
        'BtnThreePointTilt
        '
        Me.BtnThreePointTilt.Caption = "三点倾斜"
        Me.BtnThreePointTilt.Id = 59
        Me.BtnThreePointTilt.ImageOptions.Image = CType(resources.GetObject("BtnThreePointTilt.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnThreePointTilt.Name = "BtnThreePointTilt"
        '
        'BtnCustomizeThreePoints
        '
        Me.BtnCustomizeThreePoints.Caption = "自定义三点"
        Me.BtnCustomizeThreePoints.Id = 60
        Me.BtnCustomizeThreePoints.ImageOptions.Image = CType(resources.GetObject("BtnCustomizeThreePoints.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnCustomizeThreePoints.Name = "BtnCustomizeThreePoints"
        '
        'BtnGradientArrow
        '
        Me.BtnGradientArrow.Caption = "渐变箭头"
        Me.BtnGradientArrow.Id = 61
        Me.BtnGradientArrow.ImageOptions.Image = CType(resources.GetObject("BtnGradientArrow.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnGradientArrow.Name = "BtnGradientArrow"
        '
        'MainRibbonControl
        '
        Me.MainRibbonControl.AllowCustomization = True
        Me.MainRibbonControl.AllowDrop = True
        Me.MainRibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("MainRibbonControl.ApplicationButtonImageOptions.Image"), System.Drawing.Image)
        Me.MainRibbonControl.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.MainRibbonControl.ColorScheme = DevExpress.XtraBars.Ribbon.RibbonControlColorScheme.Green
        Me.MainRibbonControl.DrawGroupCaptions = DevExpress.Utils.DefaultBoolean.[False]
        Me.MainRibbonControl.DrawGroupsBorderMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.MainRibbonControl.ExpandCollapseItem.Id = 0
        Me.MainRibbonControl.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.MainRibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.MainRibbonControl.ExpandCollapseItem, Me.barBtnDist, Me.barBtnGraphButtomost, Me.barBtnSaveAs, Me.barBtnUndo, Me.barBtnRedo, Me.BtnImportDwg, Me.BtnFloorSet, Me.BtnDrawingSplitAuto, Me.BtnDrawingSplitUser, Me.BtnPickTableDljc, Me.BtnPickTablePole, Me.BtnPickTableBeam, Me.BtnPickTableCoreWall, Me.BtnPickTableMcd, Me.BtnOverlayDrawingAuto, Me.BtnOverlayDrawingUser, Me.BtnEmpower, Me.BtnPageBase, Me.BtnRecoAuto, Me.BtnComponentCopyAll, Me.BtnCreateModelAuto, Me.BtnCreateModelUser, Me.BtnExportDwg, Me.BtnIntelligenceRecoTier, Me.BtnSupplementDrawAxis, Me.BtnDrawToolPoint, Me.BtnDrawToolLine, Me.BtnDrawToolArc, Me.BtnDrawToolCircle, Me.BtnDrawToolRectangle, Me.BtnFunctionAlignment, Me.BtnFunctionExtend, Me.BtnFunctionMove, Me.BtnFunctionCopy, Me.BtnFunctionInterrupt, Me.BtnFunctionMergeBoard, Me.BtnFunctionCutBoard, Me.BtnFunctionRotate, Me.BtnSupplementRecoDljc, Me.BtnSupplementRecoIFB, Me.BtnSupplementRecoPole, Me.BtnSupplementRecoBeam, Me.BtnSupplementRecoCoreWall, Me.BtnSupplementRecoBrickWall, Me.BtnSupplementRecoMcd, Me.BtnRecoBoard, Me.BarButtonItem3, Me.BarButtonItem4, Me.BarButtonItem5, Me.BarButtonItem6, Me.BarButtonItem8, Me.BarButtonItem9, Me.BtnExportDwgToRevit, Me.barBtnSave, Me.barBtnGraphTopmost, Me.BtnMirror, Me.BtnComponentCopy, Me.BtnDelete, Me.BtnDeviation, Me.BtnFunctionExtends, Me.BtnFunctionAlignments, Me.BtnRecoBulkSample, Me.btnNavigationTree, Me.btnCptList, Me.btnCheckList, Me.btnLookUpAttr, Me.btnVisibleSetting, Me.BtnAxisParam, Me.BarButtonItem13, Me.BtnEditBulkSample, Me.BtnMarkEntity2, Me.BtnMarkEntity, Me.BtnLookUpText, Me.BtnHelp, Me.BtnAbout, Me.BarButtonItem17, Me.BarSubItem2, Me.BarSubItem3, Me.BtnContactCustomer, Me.BtnAddQQGroup, Me.BtnVideoHelp, Me.BtnBuyOnline, Me.barBtnSetting, Me.barBtnClose, Me.BtnBoardSet, Me.BarChangeWindow, Me.BarButtonItem20, Me.BtnModelCheck, Me.BtnEngineerSet, Me.BtnCreateModelPickIns, Me.BtnCad1, Me.BtnCad6, Me.BtnTagTree, Me.BtnRebarDefine, Me.BtnExplosionBlockTool, Me.BtnOverlapCheck, Me.BarLayerVisible, Me.BtnComponentReplace, Me.BtnViewDrawing, Me.BtnLayerVisible, Me.BtnEntityVisible, Me.BtnVisibleRecovery, Me.BtnPickFloorReco, Me.BtnSymbleCopy, Me.BtnDwgManage, Me.BtnBorderManage, Me.BtnBeamRebarEdit, Me.BbtBoardRebar, Me.BbtBoardRebarEdit, Me.BtnRaftBroad, Me.BtnThreePointTilt, Me.BtnCustomizeThreePoints, Me.BtnGradientArrow, Me.BtnCancelRamp, Me.BtnModelCheck3W, Me.BtnAiPickPole, Me.BtnSupplementRecoAxis, Me.BarBtnRvtTest, Me.BtnBeamZzSetForm, Me.BarButtonItem1, Me.btnOpenDM, Me.BarButtonItem2, Me.BarButtonItem7, Me.BarButtonItem10, Me.BarButtonItem11, Me.BarButtonItem12, Me.BarButtonItem14, Me.BarButtonItem15, Me.BarButtonItem16, Me.BarButtonItem18, Me.BarButtonItem19, Me.BarButtonItem21, Me.BarButtonItem22, Me.BarButtonItem23, Me.BarButtonItem27, Me.BarButtonItem28, Me.BarButtonItem29, Me.BarButtonItem30, Me.BarButtonItem31, Me.BarButtonItem32, Me.BarButtonItem33, Me.BarButtonItem34, Me.BarButtonItem35, Me.BarButtonItem36, Me.BarButtonItem37})
        Me.MainRibbonControl.Location = New System.Drawing.Point(0, 0)
        Me.MainRibbonControl.MaxItemId = 192
        Me.MainRibbonControl.Name = "MainRibbonControl"
        Me.MainRibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RbpDrawingManage})
        Me.MainRibbonControl.QuickToolbarItemLinks.Add(Me.barBtnSave)
        Me.MainRibbonControl.QuickToolbarItemLinks.Add(Me.barBtnSaveAs)
        Me.MainRibbonControl.QuickToolbarItemLinks.Add(Me.barBtnDist)
        Me.MainRibbonControl.QuickToolbarItemLinks.Add(Me.barBtnGraphTopmost)
        Me.MainRibbonControl.QuickToolbarItemLinks.Add(Me.barBtnGraphButtomost)
        Me.MainRibbonControl.QuickToolbarItemLinks.Add(Me.BarChangeWindow)
        Me.MainRibbonControl.RibbonCaptionAlignment = DevExpress.XtraBars.Ribbon.RibbonCaptionAlignment.Left
        Me.MainRibbonControl.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonControlStyle.Office2007
        Me.MainRibbonControl.ShowApplicationButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.MainRibbonControl.ShowCategoryInCaption = False
        Me.MainRibbonControl.ShowExpandCollapseButton = DevExpress.Utils.DefaultBoolean.[True]
        Me.MainRibbonControl.ShowToolbarCustomizeItem = False
        Me.MainRibbonControl.Size = New System.Drawing.Size(1924, 128)
        Me.MainRibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'barBtnDist
        '
        Me.barBtnDist.Caption = "距离标注"
        Me.barBtnDist.Id = 44
        Me.barBtnDist.ImageOptions.Image = CType(resources.GetObject("barBtnDist.ImageOptions.Image"), System.Drawing.Image)
        Me.barBtnDist.Name = "barBtnDist"
        Me.barBtnDist.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'barBtnGraphButtomost
        '
        Me.barBtnGraphButtomost.Caption = "图形置底"
        Me.barBtnGraphButtomost.Id = 56
        Me.barBtnGraphButtomost.ImageOptions.Image = CType(resources.GetObject("barBtnGraphButtomost.ImageOptions.Image"), System.Drawing.Image)
        Me.barBtnGraphButtomost.Name = "barBtnGraphButtomost"
        Me.barBtnGraphButtomost.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'barBtnSaveAs
        '
        Me.barBtnSaveAs.Caption = "另存为"
        Me.barBtnSaveAs.Id = 7
        Me.barBtnSaveAs.ImageOptions.Image = CType(resources.GetObject("barBtnSaveAs.ImageOptions.Image"), System.Drawing.Image)
        Me.barBtnSaveAs.ImageOptions.LargeImage = CType(resources.GetObject("barBtnSaveAs.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.barBtnSaveAs.Name = "barBtnSaveAs"
        Me.barBtnSaveAs.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'barBtnUndo
        '
        Me.barBtnUndo.Caption = "撤消"
        Me.barBtnUndo.Id = 10
        Me.barBtnUndo.ImageOptions.Image = CType(resources.GetObject("barBtnUndo.ImageOptions.Image"), System.Drawing.Image)
        Me.barBtnUndo.ImageOptions.LargeImage = CType(resources.GetObject("barBtnUndo.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.barBtnUndo.Name = "barBtnUndo"
        '
        'barBtnRedo
        '
        Me.barBtnRedo.Caption = "重做"
        Me.barBtnRedo.Id = 11
        Me.barBtnRedo.ImageOptions.Image = CType(resources.GetObject("barBtnRedo.ImageOptions.Image"), System.Drawing.Image)
        Me.barBtnRedo.ImageOptions.LargeImage = CType(resources.GetObject("barBtnRedo.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.barBtnRedo.Name = "barBtnRedo"
        '
        'BtnPickTableDljc
        '
        Me.BtnPickTableDljc.Caption = "导入地下室车位表"
        Me.BtnPickTableDljc.Id = 104
        Me.BtnPickTableDljc.ImageOptions.Image = CType(resources.GetObject("BtnPickTableDljc.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnPickTableDljc.Name = "BtnPickTableDljc"
        Me.BtnPickTableDljc.Tag = ""
        '
        'BtnPickTablePole
        '
        Me.BtnPickTablePole.Caption = "导入柱大样表"
        Me.BtnPickTablePole.Id = 105
        Me.BtnPickTablePole.ImageOptions.Image = CType(resources.GetObject("BtnPickTablePole.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnPickTablePole.Name = "BtnPickTablePole"
        Me.BtnPickTablePole.Tag = ""
        '
        'BtnPickTableBeam
        '
        Me.BtnPickTableBeam.Caption = "导入梁大样表"
        Me.BtnPickTableBeam.Id = 106
        Me.BtnPickTableBeam.ImageOptions.Image = CType(resources.GetObject("BtnPickTableBeam.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnPickTableBeam.Name = "BtnPickTableBeam"
        Me.BtnPickTableBeam.Tag = ""
        '
        'BtnPickTableCoreWall
        '
        Me.BtnPickTableCoreWall.Caption = "导入剪力墙大样表"
        Me.BtnPickTableCoreWall.Id = 107
        Me.BtnPickTableCoreWall.ImageOptions.Image = CType(resources.GetObject("BtnPickTableCoreWall.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnPickTableCoreWall.Name = "BtnPickTableCoreWall"
        Me.BtnPickTableCoreWall.Tag = ""
        '
        'BtnPickTableMcd
        '
        Me.BtnPickTableMcd.Caption = "导入门窗大样表"
        Me.BtnPickTableMcd.Id = 108
        Me.BtnPickTableMcd.ImageOptions.Image = CType(resources.GetObject("BtnPickTableMcd.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnPickTableMcd.Name = "BtnPickTableMcd"
        Me.BtnPickTableMcd.Tag = ""
        '
        'BtnOverlayDrawingAuto
        '
        Me.BtnOverlayDrawingAuto.Caption = "叠加施工图"
        Me.BtnOverlayDrawingAuto.Id = 109
        Me.BtnOverlayDrawingAuto.ImageOptions.Image = CType(resources.GetObject("BtnOverlayDrawingAuto.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnOverlayDrawingAuto.ImageOptions.LargeImage = CType(resources.GetObject("BtnOverlayDrawingAuto.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnOverlayDrawingAuto.Name = "BtnOverlayDrawingAuto"
        Me.BtnOverlayDrawingAuto.Tag = "叠加施工图"
        '
        'BtnOverlayDrawingUser
        '
        Me.BtnOverlayDrawingUser.Caption = "叠加整理图"
        Me.BtnOverlayDrawingUser.Id = 110
        Me.BtnOverlayDrawingUser.ImageOptions.LargeImage = CType(resources.GetObject("BtnOverlayDrawingUser.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnOverlayDrawingUser.Name = "BtnOverlayDrawingUser"
        Me.BtnOverlayDrawingUser.Tag = "叠加整理图"
        '
        'BtnEmpower
        '
        Me.BtnEmpower.Caption = "智能识别"
        Me.BtnEmpower.Id = 111
        Me.BtnEmpower.ImageOptions.LargeImage = CType(resources.GetObject("BtnEmpower.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnEmpower.ItemAppearance.Pressed.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.BtnEmpower.ItemAppearance.Pressed.Options.UseBackColor = True
        Me.BtnEmpower.Name = "BtnEmpower"
        Me.BtnEmpower.Tag = "智能识别"
        '
        'BtnPageBase
        '
        Me.BtnPageBase.Caption = "套图框"
        Me.BtnPageBase.Id = 112
        Me.BtnPageBase.ImageOptions.Image = CType(resources.GetObject("BtnPageBase.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnPageBase.Name = "BtnPageBase"
        Me.BtnPageBase.Tag = "套图框"
        '
        'BtnRecoAuto
        '
        Me.BtnRecoAuto.Caption = "识别一键优化"
        Me.BtnRecoAuto.Id = 113
        Me.BtnRecoAuto.ImageOptions.LargeImage = CType(resources.GetObject("BtnRecoAuto.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnRecoAuto.Name = "BtnRecoAuto"
        Me.BtnRecoAuto.Tag = "识别一键优化"
        '
        'BtnComponentCopyAll
        '
        Me.BtnComponentCopyAll.Caption = "构件识别一键优化"
        Me.BtnComponentCopyAll.Id = 114
        Me.BtnComponentCopyAll.ImageOptions.Image = CType(resources.GetObject("BtnComponentCopyAll.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnComponentCopyAll.Name = "BtnComponentCopyAll"
        Me.BtnComponentCopyAll.Tag = "构件识别一键优化"
        '
        'BtnCreateModelAuto
        '
        Me.BtnCreateModelAuto.Caption = "优化建模"
        Me.BtnCreateModelAuto.Id = 116
        Me.BtnCreateModelAuto.ImageOptions.LargeImage = CType(resources.GetObject("BtnCreateModelAuto.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnCreateModelAuto.Name = "BtnCreateModelAuto"
        Me.BtnCreateModelAuto.Tag = "优化建模"
        '
        'BtnCreateModelUser
        '
        Me.BtnCreateModelUser.Caption = "生成Revit模型"
        Me.BtnCreateModelUser.Id = 117
        Me.BtnCreateModelUser.ImageOptions.Image = CType(resources.GetObject("BtnCreateModelUser.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnCreateModelUser.Name = "BtnCreateModelUser"
        Me.BtnCreateModelUser.Tag = "生成Revit模型"
        '
        'BtnIntelligenceRecoTier
        '
        Me.BtnIntelligenceRecoTier.Caption = "智能识别分层"
        Me.BtnIntelligenceRecoTier.Id = 120
        Me.BtnIntelligenceRecoTier.ImageOptions.Image = CType(resources.GetObject("BtnIntelligenceRecoTier.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnIntelligenceRecoTier.Name = "BtnIntelligenceRecoTier"
        Me.BtnIntelligenceRecoTier.Tag = "智能识别分层"
        '
        'BtnSupplementDrawAxis
        '
        Me.BtnSupplementDrawAxis.AccessibleName = ""
        Me.BtnSupplementDrawAxis.Caption = "生成轴网线"
        Me.BtnSupplementDrawAxis.Id = 122
        Me.BtnSupplementDrawAxis.ImageOptions.Image = CType(resources.GetObject("BtnSupplementDrawAxis.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnSupplementDrawAxis.ImageOptions.LargeImage = CType(resources.GetObject("BtnSupplementDrawAxis.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnSupplementDrawAxis.Name = "BtnSupplementDrawAxis"
        Me.BtnSupplementDrawAxis.Tag = ""
        '
        'BtnDrawToolPoint
        '
        Me.BtnDrawToolPoint.Caption = "插入点"
        Me.BtnDrawToolPoint.Id = 123
        Me.BtnDrawToolPoint.ImageOptions.Image = CType(resources.GetObject("BtnDrawToolPoint.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnDrawToolPoint.ItemAppearance.Normal.BackColor = System.Drawing.Color.White
        Me.BtnDrawToolPoint.ItemAppearance.Normal.Options.UseBackColor = True
        Me.BtnDrawToolPoint.ItemAppearance.Pressed.BackColor = System.Drawing.Color.White
        Me.BtnDrawToolPoint.ItemAppearance.Pressed.Options.UseBackColor = True
        Me.BtnDrawToolPoint.Name = "BtnDrawToolPoint"
        Me.BtnDrawToolPoint.Tag = "插入点"
        '
        'BtnDrawToolLine
        '
        Me.BtnDrawToolLine.Caption = "直线(ZX)"
        Me.BtnDrawToolLine.Id = 124
        Me.BtnDrawToolLine.ImageOptions.Image = CType(resources.GetObject("BtnDrawToolLine.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnDrawToolLine.ImageOptions.LargeImage = CType(resources.GetObject("BtnDrawToolLine.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnDrawToolLine.Name = "BtnDrawToolLine"
        Me.BtnDrawToolLine.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        Me.BtnDrawToolLine.Tag = "直线(ZX)"
        '
        'BtnDrawToolArc
        '
        Me.BtnDrawToolArc.Caption = "弧线"
        Me.BtnDrawToolArc.Id = 125
        Me.BtnDrawToolArc.ImageOptions.Image = CType(resources.GetObject("BtnDrawToolArc.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnDrawToolArc.Name = "BtnDrawToolArc"
        Me.BtnDrawToolArc.Tag = "弧线"
        '
        'BtnDrawToolCircle
        '
        Me.BtnDrawToolCircle.Caption = "圆"
        Me.BtnDrawToolCircle.Id = 126
        Me.BtnDrawToolCircle.ImageOptions.Image = CType(resources.GetObject("BtnDrawToolCircle.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnDrawToolCircle.Name = "BtnDrawToolCircle"
        Me.BtnDrawToolCircle.Tag = "圆"
        '
        'BtnDrawToolRectangle
        '
        Me.BtnDrawToolRectangle.Caption = "矩形"
        Me.BtnDrawToolRectangle.Id = 127
        Me.BtnDrawToolRectangle.ImageOptions.Image = CType(resources.GetObject("BtnDrawToolRectangle.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnDrawToolRectangle.Name = "BtnDrawToolRectangle"
        Me.BtnDrawToolRectangle.Tag = "矩形"
        '
        'BtnFunctionAlignment
        '
        Me.BtnFunctionAlignment.Caption = "对齐"
        Me.BtnFunctionAlignment.Id = 128
        Me.BtnFunctionAlignment.ImageOptions.Image = CType(resources.GetObject("BtnFunctionAlignment.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnFunctionAlignment.Name = "BtnFunctionAlignment"
        Me.BtnFunctionAlignment.Tag = "对齐"
        '
        'BtnFunctionExtend
        '
        Me.BtnFunctionExtend.Caption = "延伸"
        Me.BtnFunctionExtend.Id = 129
        Me.BtnFunctionExtend.ImageOptions.Image = CType(resources.GetObject("BtnFunctionExtend.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnFunctionExtend.Name = "BtnFunctionExtend"
        Me.BtnFunctionExtend.Tag = "延伸"
        '
        'BtnFunctionMove
        '
        Me.BtnFunctionMove.Caption = "移动"
        Me.BtnFunctionMove.Id = 130
        Me.BtnFunctionMove.ImageOptions.Image = CType(resources.GetObject("BtnFunctionMove.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnFunctionMove.Name = "BtnFunctionMove"
        Me.BtnFunctionMove.Tag = "移动"
        '
        'BtnFunctionCopy
        '
        Me.BtnFunctionCopy.Caption = "复制"
        Me.BtnFunctionCopy.Id = 131
        Me.BtnFunctionCopy.ImageOptions.Image = CType(resources.GetObject("BtnFunctionCopy.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnFunctionCopy.Name = "BtnFunctionCopy"
        Me.BtnFunctionCopy.Tag = ""
        '
        'BtnFunctionInterrupt
        '
        Me.BtnFunctionInterrupt.Caption = "打断"
        Me.BtnFunctionInterrupt.Id = 132
        Me.BtnFunctionInterrupt.ImageOptions.Image = CType(resources.GetObject("BtnFunctionInterrupt.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnFunctionInterrupt.Name = "BtnFunctionInterrupt"
        Me.BtnFunctionInterrupt.Tag = "打断"
        '
        'BtnFunctionMergeBoard
        '
        Me.BtnFunctionMergeBoard.Caption = "合并板"
        Me.BtnFunctionMergeBoard.Id = 133
        Me.BtnFunctionMergeBoard.ImageOptions.Image = CType(resources.GetObject("BtnFunctionMergeBoard.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnFunctionMergeBoard.Name = "BtnFunctionMergeBoard"
        Me.BtnFunctionMergeBoard.Tag = "合并板"
        '
        'BtnFunctionCutBoard
        '
        Me.BtnFunctionCutBoard.Caption = "切割板"
        Me.BtnFunctionCutBoard.Id = 134
        Me.BtnFunctionCutBoard.ImageOptions.Image = CType(resources.GetObject("BtnFunctionCutBoard.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnFunctionCutBoard.Name = "BtnFunctionCutBoard"
        Me.BtnFunctionCutBoard.Tag = "切割板"
        '
        'BtnFunctionRotate
        '
        Me.BtnFunctionRotate.Caption = "旋转"
        Me.BtnFunctionRotate.Id = 135
        Me.BtnFunctionRotate.ImageOptions.Image = CType(resources.GetObject("BtnFunctionRotate.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnFunctionRotate.Name = "BtnFunctionRotate"
        Me.BtnFunctionRotate.Tag = "旋转"
        '
        'BtnSupplementRecoDljc
        '
        Me.BtnSupplementRecoDljc.AccessibleName = ""
        Me.BtnSupplementRecoDljc.Caption = "识别"
        Me.BtnSupplementRecoDljc.Id = 140
        Me.BtnSupplementRecoDljc.ImageOptions.Image = CType(resources.GetObject("BtnSupplementRecoDljc.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnSupplementRecoDljc.Name = "BtnSupplementRecoDljc"
        Me.BtnSupplementRecoDljc.Tag = ""
        '
        'BtnSupplementRecoIFB
        '
        Me.BtnSupplementRecoIFB.AccessibleName = ""
        Me.BtnSupplementRecoIFB.Caption = "识别"
        Me.BtnSupplementRecoIFB.Id = 141
        Me.BtnSupplementRecoIFB.ImageOptions.Image = CType(resources.GetObject("BtnSupplementRecoIFB.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnSupplementRecoIFB.Name = "BtnSupplementRecoIFB"
        Me.BtnSupplementRecoIFB.Tag = ""
        '
        'BtnSupplementRecoPole
        '
        Me.BtnSupplementRecoPole.AccessibleName = ""
        Me.BtnSupplementRecoPole.Caption = "识别"
        Me.BtnSupplementRecoPole.Id = 142
        Me.BtnSupplementRecoPole.ImageOptions.Image = CType(resources.GetObject("BtnSupplementRecoPole.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnSupplementRecoPole.Name = "BtnSupplementRecoPole"
        Me.BtnSupplementRecoPole.Tag = ""
        '
        'BtnSupplementRecoBeam
        '
        Me.BtnSupplementRecoBeam.AccessibleName = ""
        Me.BtnSupplementRecoBeam.Caption = "识别"
        Me.BtnSupplementRecoBeam.Id = 143
        Me.BtnSupplementRecoBeam.ImageOptions.Image = CType(resources.GetObject("BtnSupplementRecoBeam.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnSupplementRecoBeam.Name = "BtnSupplementRecoBeam"
        Me.BtnSupplementRecoBeam.Tag = ""
        '
        'BtnSupplementRecoCoreWall
        '
        Me.BtnSupplementRecoCoreWall.AccessibleName = "识别"
        Me.BtnSupplementRecoCoreWall.Caption = "识别"
        Me.BtnSupplementRecoCoreWall.Id = 144
        Me.BtnSupplementRecoCoreWall.ImageOptions.Image = CType(resources.GetObject("BtnSupplementRecoCoreWall.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnSupplementRecoCoreWall.Name = "BtnSupplementRecoCoreWall"
        Me.BtnSupplementRecoCoreWall.Tag = "识别"
        '
        'BtnSupplementRecoBrickWall
        '
        Me.BtnSupplementRecoBrickWall.AccessibleName = ""
        Me.BtnSupplementRecoBrickWall.Caption = "识别"
        Me.BtnSupplementRecoBrickWall.Id = 145
        Me.BtnSupplementRecoBrickWall.ImageOptions.Image = CType(resources.GetObject("BtnSupplementRecoBrickWall.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnSupplementRecoBrickWall.Name = "BtnSupplementRecoBrickWall"
        Me.BtnSupplementRecoBrickWall.Tag = ""
        '
        'BtnSupplementRecoMcd
        '
        Me.BtnSupplementRecoMcd.AccessibleName = ""
        Me.BtnSupplementRecoMcd.Caption = "识别"
        Me.BtnSupplementRecoMcd.Id = 146
        Me.BtnSupplementRecoMcd.ImageOptions.Image = CType(resources.GetObject("BtnSupplementRecoMcd.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnSupplementRecoMcd.Name = "BtnSupplementRecoMcd"
        Me.BtnSupplementRecoMcd.Tag = ""
        '
        'BtnRecoBoard
        '
        Me.BtnRecoBoard.Caption = "楼板识别"
        Me.BtnRecoBoard.Id = 147
        Me.BtnRecoBoard.ImageOptions.LargeImage = CType(resources.GetObject("BtnRecoBoard.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnRecoBoard.Name = "BtnRecoBoard"
        Me.BtnRecoBoard.Tag = "楼板识别"
        '
        'BarButtonItem3
        '
        Me.BarButtonItem3.Caption = "重新生成"
        Me.BarButtonItem3.Id = 149
        Me.BarButtonItem3.Name = "BarButtonItem3"
        '
        'BarButtonItem4
        '
        Me.BarButtonItem4.Caption = "高程统计"
        Me.BarButtonItem4.Id = 150
        Me.BarButtonItem4.Name = "BarButtonItem4"
        '
        'BarButtonItem5
        '
        Me.BarButtonItem5.Caption = "柱高统计"
        Me.BarButtonItem5.Id = 151
        Me.BarButtonItem5.Name = "BarButtonItem5"
        '
        'BarButtonItem6
        '
        Me.BarButtonItem6.Caption = "柱子上移"
        Me.BarButtonItem6.Id = 152
        Me.BarButtonItem6.Name = "BarButtonItem6"
        '
        'BarButtonItem8
        '
        Me.BarButtonItem8.Caption = "柱子上移"
        Me.BarButtonItem8.Id = 155
        Me.BarButtonItem8.Name = "BarButtonItem8"
        '
        'BarButtonItem9
        '
        Me.BarButtonItem9.Caption = "自动保存"
        Me.BarButtonItem9.Id = 156
        Me.BarButtonItem9.Name = "BarButtonItem9"
        '
        'BtnExportDwgToRevit
        '
        Me.BtnExportDwgToRevit.Caption = "生成到Revit"
        Me.BtnExportDwgToRevit.Enabled = False
        Me.BtnExportDwgToRevit.Id = 160
        Me.BtnExportDwgToRevit.ImageOptions.Image = CType(resources.GetObject("BtnExportDwgToRevit.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnExportDwgToRevit.Name = "BtnExportDwgToRevit"
        Me.BtnExportDwgToRevit.Tag = "生成到Revit"
        Me.BtnExportDwgToRevit.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'barBtnSave
        '
        Me.barBtnSave.Caption = "保存"
        Me.barBtnSave.Id = 161
        Me.barBtnSave.ImageOptions.Image = CType(resources.GetObject("barBtnSave.ImageOptions.Image"), System.Drawing.Image)
        Me.barBtnSave.ImageOptions.LargeImage = CType(resources.GetObject("barBtnSave.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.barBtnSave.Name = "barBtnSave"
        Me.barBtnSave.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'barBtnGraphTopmost
        '
        Me.barBtnGraphTopmost.Caption = "图形置顶"
        Me.barBtnGraphTopmost.Id = 162
        Me.barBtnGraphTopmost.ImageOptions.Image = CType(resources.GetObject("barBtnGraphTopmost.ImageOptions.Image"), System.Drawing.Image)
        Me.barBtnGraphTopmost.Name = "barBtnGraphTopmost"
        Me.barBtnGraphTopmost.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'BtnMirror
        '
        Me.BtnMirror.Caption = "镜像"
        Me.BtnMirror.Id = 163
        Me.BtnMirror.ImageOptions.Image = CType(resources.GetObject("BtnMirror.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnMirror.Name = "BtnMirror"
        Me.BtnMirror.Tag = "镜像"
        '
        'BtnComponentCopy
        '
        Me.BtnComponentCopy.Caption = "构件复制"
        Me.BtnComponentCopy.Id = 165
        Me.BtnComponentCopy.ImageOptions.Image = CType(resources.GetObject("BtnComponentCopy.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnComponentCopy.Name = "BtnComponentCopy"
        Me.BtnComponentCopy.Tag = "构件复制"
        '
        'BtnDelete
        '
        Me.BtnDelete.Caption = "删除"
        Me.BtnDelete.Id = 166
        Me.BtnDelete.ImageOptions.Image = CType(resources.GetObject("BtnDelete.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.Tag = "删除"
        '
        'BtnDeviation
        '
        Me.BtnDeviation.Caption = "偏移"
        Me.BtnDeviation.Id = 167
        Me.BtnDeviation.ImageOptions.Image = CType(resources.GetObject("BtnDeviation.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnDeviation.Name = "BtnDeviation"
        Me.BtnDeviation.Tag = "偏移"
        '
        'BtnFunctionExtends
        '
        Me.BtnFunctionExtends.Caption = "延伸"
        Me.BtnFunctionExtends.Id = 168
        Me.BtnFunctionExtends.ImageOptions.Image = CType(resources.GetObject("BtnFunctionExtends.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnFunctionExtends.Name = "BtnFunctionExtends"
        Me.BtnFunctionExtends.Tag = "延伸"
        '
        'BtnFunctionAlignments
        '
        Me.BtnFunctionAlignments.Caption = "对齐"
        Me.BtnFunctionAlignments.Id = 169
        Me.BtnFunctionAlignments.ImageOptions.Image = CType(resources.GetObject("BtnFunctionAlignments.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnFunctionAlignments.Name = "BtnFunctionAlignments"
        Me.BtnFunctionAlignments.Tag = "对齐"
        '
        'BtnRecoBulkSample
        '
        Me.BtnRecoBulkSample.Caption = "生成大样表"
        Me.BtnRecoBulkSample.Id = 170
        Me.BtnRecoBulkSample.ImageOptions.LargeImage = CType(resources.GetObject("BtnRecoBulkSample.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnRecoBulkSample.Name = "BtnRecoBulkSample"
        Me.BtnRecoBulkSample.Tag = "生成大样表"
        '
        'btnNavigationTree
        '
        Me.btnNavigationTree.Caption = "查看模型树"
        Me.btnNavigationTree.Id = 175
        Me.btnNavigationTree.ImageOptions.Image = CType(resources.GetObject("btnNavigationTree.ImageOptions.Image"), System.Drawing.Image)
        Me.btnNavigationTree.Name = "btnNavigationTree"
        Me.btnNavigationTree.Tag = "查看模型树"
        '
        'btnCptList
        '
        Me.btnCptList.Caption = "构件表"
        Me.btnCptList.Id = 177
        Me.btnCptList.ImageOptions.Image = CType(resources.GetObject("btnCptList.ImageOptions.Image"), System.Drawing.Image)
        Me.btnCptList.Name = "btnCptList"
        Me.btnCptList.Tag = "构件表"
        '
        'btnCheckList
        '
        Me.btnCheckList.Caption = "校验项"
        Me.btnCheckList.Id = 178
        Me.btnCheckList.ImageOptions.Image = CType(resources.GetObject("btnCheckList.ImageOptions.Image"), System.Drawing.Image)
        Me.btnCheckList.Name = "btnCheckList"
        Me.btnCheckList.Tag = "校验项"
        '
        'btnLookUpAttr
        '
        Me.btnLookUpAttr.Caption = "属性提取"
        Me.btnLookUpAttr.Id = 179
        Me.btnLookUpAttr.ImageOptions.Image = CType(resources.GetObject("btnLookUpAttr.ImageOptions.Image"), System.Drawing.Image)
        Me.btnLookUpAttr.Name = "btnLookUpAttr"
        Me.btnLookUpAttr.Tag = "属性提取"
        '
        'btnVisibleSetting
        '
        Me.btnVisibleSetting.Caption = "批量控制"
        Me.btnVisibleSetting.Id = 180
        Me.btnVisibleSetting.ImageOptions.Image = CType(resources.GetObject("btnVisibleSetting.ImageOptions.Image"), System.Drawing.Image)
        Me.btnVisibleSetting.Name = "btnVisibleSetting"
        Me.btnVisibleSetting.Tag = "批量控制"
        '
        'BtnAxisParam
        '
        Me.BtnAxisParam.Caption = "轴网参数"
        Me.BtnAxisParam.Id = 2
        Me.BtnAxisParam.ImageOptions.LargeImage = CType(resources.GetObject("BtnAxisParam.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnAxisParam.Name = "BtnAxisParam"
        Me.BtnAxisParam.Tag = ""
        '
        'BarButtonItem13
        '
        Me.BarButtonItem13.Caption = "楼梯编辑"
        Me.BarButtonItem13.Id = 4
        Me.BarButtonItem13.Name = "BarButtonItem13"
        '
        'BtnEditBulkSample
        '
        Me.BtnEditBulkSample.Caption = "构件列表"
        Me.BtnEditBulkSample.Id = 5
        Me.BtnEditBulkSample.ImageOptions.LargeImage = CType(resources.GetObject("BtnEditBulkSample.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnEditBulkSample.Name = "BtnEditBulkSample"
        Me.BtnEditBulkSample.Tag = "楼梯编辑"
        '
        'BtnMarkEntity2
        '
        Me.BtnMarkEntity2.Caption = "单体标注"
        Me.BtnMarkEntity2.Id = 8
        Me.BtnMarkEntity2.ImageOptions.LargeImage = CType(resources.GetObject("BtnMarkEntity2.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnMarkEntity2.Name = "BtnMarkEntity2"
        Me.BtnMarkEntity2.Tag = "标识单体"
        '
        'BtnMarkEntity
        '
        Me.BtnMarkEntity.Caption = "单体标注"
        Me.BtnMarkEntity.Id = 9
        Me.BtnMarkEntity.ImageOptions.LargeImage = CType(resources.GetObject("BtnMarkEntity.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnMarkEntity.Name = "BtnMarkEntity"
        Me.BtnMarkEntity.Tag = ""
        '
        'BtnHelp
        '
        Me.BtnHelp.Caption = "帮助"
        Me.BtnHelp.Id = 13
        Me.BtnHelp.ImageOptions.Image = CType(resources.GetObject("BtnHelp.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnHelp.Name = "BtnHelp"
        '
        'BtnAbout
        '
        Me.BtnAbout.Caption = "关于"
        Me.BtnAbout.Id = 14
        Me.BtnAbout.ImageOptions.Image = CType(resources.GetObject("BtnAbout.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnAbout.Name = "BtnAbout"
        '
        'BarButtonItem17
        '
        Me.BarButtonItem17.Caption = "BarButtonItem17"
        Me.BarButtonItem17.Id = 19
        Me.BarButtonItem17.Name = "BarButtonItem17"
        '
        'BarSubItem2
        '
        Me.BarSubItem2.AccessibleName = ""
        Me.BarSubItem2.Caption = "对齐"
        Me.BarSubItem2.Id = 22
        Me.BarSubItem2.ImageOptions.Image = CType(resources.GetObject("BarSubItem2.ImageOptions.Image"), System.Drawing.Image)
        Me.BarSubItem2.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.BtnFunctionAlignment), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnFunctionAlignments)})
        Me.BarSubItem2.Name = "BarSubItem2"
        '
        'BarSubItem3
        '
        Me.BarSubItem3.AccessibleName = ""
        Me.BarSubItem3.Caption = "延伸"
        Me.BarSubItem3.Id = 23
        Me.BarSubItem3.ImageOptions.Image = CType(resources.GetObject("BarSubItem3.ImageOptions.Image"), System.Drawing.Image)
        Me.BarSubItem3.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.BtnFunctionExtend), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnFunctionExtends)})
        Me.BarSubItem3.Name = "BarSubItem3"
        '
        'BtnContactCustomer
        '
        Me.BtnContactCustomer.Caption = "联系客服"
        Me.BtnContactCustomer.Id = 31
        Me.BtnContactCustomer.ImageOptions.Image = CType(resources.GetObject("BtnContactCustomer.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnContactCustomer.Name = "BtnContactCustomer"
        '
        'BtnAddQQGroup
        '
        Me.BtnAddQQGroup.Caption = "加入Q群"
        Me.BtnAddQQGroup.Id = 32
        Me.BtnAddQQGroup.ImageOptions.Image = CType(resources.GetObject("BtnAddQQGroup.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnAddQQGroup.Name = "BtnAddQQGroup"
        '
        'BtnVideoHelp
        '
        Me.BtnVideoHelp.Caption = "视频帮助"
        Me.BtnVideoHelp.Id = 33
        Me.BtnVideoHelp.ImageOptions.Image = CType(resources.GetObject("BtnVideoHelp.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnVideoHelp.Name = "BtnVideoHelp"
        '
        'BtnBuyOnline
        '
        Me.BtnBuyOnline.Caption = "在线购买"
        Me.BtnBuyOnline.Id = 34
        Me.BtnBuyOnline.ImageOptions.Image = CType(resources.GetObject("BtnBuyOnline.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnBuyOnline.Name = "BtnBuyOnline"
        '
        'barBtnSetting
        '
        Me.barBtnSetting.Caption = "设置"
        Me.barBtnSetting.Id = 36
        Me.barBtnSetting.ImageOptions.Image = CType(resources.GetObject("barBtnSetting.ImageOptions.Image"), System.Drawing.Image)
        Me.barBtnSetting.ImageOptions.LargeImage = CType(resources.GetObject("barBtnSetting.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.barBtnSetting.Name = "barBtnSetting"
        '
        'barBtnClose
        '
        Me.barBtnClose.Caption = " "
        Me.barBtnClose.Id = 37
        Me.barBtnClose.ImageOptions.Image = CType(resources.GetObject("barBtnClose.ImageOptions.Image"), System.Drawing.Image)
        Me.barBtnClose.ImageOptions.LargeImage = CType(resources.GetObject("barBtnClose.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.barBtnClose.Name = "barBtnClose"
        '
        'BtnBoardSet
        '
        Me.BtnBoardSet.Caption = "板设置"
        Me.BtnBoardSet.Id = 38
        Me.BtnBoardSet.ImageOptions.LargeImage = CType(resources.GetObject("BtnBoardSet.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnBoardSet.Name = "BtnBoardSet"
        Me.BtnBoardSet.Tag = ""
        '
        'BarChangeWindow
        '
        Me.BarChangeWindow.Caption = "窗口切换"
        Me.BarChangeWindow.Id = 39
        Me.BarChangeWindow.ImageOptions.Image = CType(resources.GetObject("BarChangeWindow.ImageOptions.Image"), System.Drawing.Image)
        Me.BarChangeWindow.ImageOptions.LargeImage = CType(resources.GetObject("BarChangeWindow.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarChangeWindow.Name = "BarChangeWindow"
        Me.BarChangeWindow.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'BarButtonItem20
        '
        Me.BarButtonItem20.Caption = "0"
        Me.BarButtonItem20.Id = 43
        Me.BarButtonItem20.Name = "BarButtonItem20"
        '
        'BtnModelCheck
        '
        Me.BtnModelCheck.Caption = "始终最上"
        Me.BtnModelCheck.Id = 44
        Me.BtnModelCheck.ImageOptions.Image = CType(resources.GetObject("BtnModelCheck.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnModelCheck.Name = "BtnModelCheck"
        Me.BtnModelCheck.Tag = "0"
        '
        'BtnEngineerSet
        '
        Me.BtnEngineerSet.Caption = "工程设置"
        Me.BtnEngineerSet.Id = 50
        Me.BtnEngineerSet.ImageOptions.LargeImage = CType(resources.GetObject("BtnEngineerSet.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnEngineerSet.Name = "BtnEngineerSet"
        Me.BtnEngineerSet.Tag = "BtnEngineerSet"
        '
        'BtnCreateModelPickIns
        '
        Me.BtnCreateModelPickIns.Caption = "创建Pick模型"
        Me.BtnCreateModelPickIns.Id = 51
        Me.BtnCreateModelPickIns.ImageOptions.Image = CType(resources.GetObject("BtnCreateModelPickIns.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnCreateModelPickIns.Name = "BtnCreateModelPickIns"
        Me.BtnCreateModelPickIns.Tag = "创建普通Pick模型"
        '
        'BtnTagTree
        '
        Me.BtnTagTree.Caption = "标签树  "
        Me.BtnTagTree.Id = 8
        Me.BtnTagTree.ImageOptions.Image = CType(resources.GetObject("BtnTagTree.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnTagTree.Name = "BtnTagTree"
        '
        'BtnRebarDefine
        '
        Me.BtnRebarDefine.Caption = "钢筋定义"
        Me.BtnRebarDefine.Id = 9
        Me.BtnRebarDefine.ImageOptions.LargeImage = CType(resources.GetObject("BtnRebarDefine.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnRebarDefine.Name = "BtnRebarDefine"
        '
        'BtnOverlapCheck
        '
        Me.BtnOverlapCheck.Caption = "图纸叠图"
        Me.BtnOverlapCheck.Id = 14
        Me.BtnOverlapCheck.ImageOptions.LargeImage = CType(resources.GetObject("BtnOverlapCheck.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnOverlapCheck.Name = "BtnOverlapCheck"
        '
        'BarLayerVisible
        '
        Me.BarLayerVisible.AccessibleName = ""
        Me.BarLayerVisible.Caption = "图层设置"
        Me.BarLayerVisible.Id = 15
        Me.BarLayerVisible.ImageOptions.Image = CType(resources.GetObject("BarLayerVisible.ImageOptions.Image"), System.Drawing.Image)
        Me.BarLayerVisible.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.BtnLayerVisible), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnEntityVisible), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnVisibleRecovery)})
        Me.BarLayerVisible.Name = "BarLayerVisible"
        '
        'BtnComponentReplace
        '
        Me.BtnComponentReplace.Caption = "构件替换"
        Me.BtnComponentReplace.Id = 16
        Me.BtnComponentReplace.ImageOptions.Image = CType(resources.GetObject("BtnComponentReplace.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnComponentReplace.Name = "BtnComponentReplace"
        '
        'BtnViewDrawing
        '
        Me.BtnViewDrawing.Caption = "返回图纸"
        Me.BtnViewDrawing.Id = 17
        Me.BtnViewDrawing.ImageOptions.Image = CType(resources.GetObject("BtnViewDrawing.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnViewDrawing.Name = "BtnViewDrawing"
        '
        'BtnPickFloorReco
        '
        Me.BtnPickFloorReco.Caption = "选择楼层识别"
        Me.BtnPickFloorReco.Id = 22
        Me.BtnPickFloorReco.ImageOptions.Image = CType(resources.GetObject("BtnPickFloorReco.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnPickFloorReco.Name = "BtnPickFloorReco"
        '
        'BtnSymbleCopy
        '
        Me.BtnSymbleCopy.Caption = "符号复制"
        Me.BtnSymbleCopy.Id = 23
        Me.BtnSymbleCopy.ImageOptions.Image = CType(resources.GetObject("BtnSymbleCopy.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnSymbleCopy.Name = "BtnSymbleCopy"
        '
        'BtnDwgManage
        '
        Me.BtnDwgManage.Caption = "图纸管理"
        Me.BtnDwgManage.Id = 27
        Me.BtnDwgManage.ImageOptions.Image = CType(resources.GetObject("BtnDwgManage.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnDwgManage.Name = "BtnDwgManage"
        '
        'BtnBorderManage
        '
        Me.BtnBorderManage.Caption = "图框管理"
        Me.BtnBorderManage.Id = 28
        Me.BtnBorderManage.ImageOptions.Image = CType(resources.GetObject("BtnBorderManage.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnBorderManage.Name = "BtnBorderManage"
        '
        'BtnBeamRebarEdit
        '
        Me.BtnBeamRebarEdit.Caption = "梁钢筋编辑"
        Me.BtnBeamRebarEdit.Id = 30
        Me.BtnBeamRebarEdit.ImageOptions.LargeImage = CType(resources.GetObject("BtnBeamRebarEdit.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnBeamRebarEdit.Name = "BtnBeamRebarEdit"
        '
        'BbtBoardRebar
        '
        Me.BbtBoardRebar.Caption = "板钢筋"
        Me.BbtBoardRebar.Id = 32
        Me.BbtBoardRebar.ImageOptions.LargeImage = CType(resources.GetObject("BbtBoardRebar.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BbtBoardRebar.Name = "BbtBoardRebar"
        '
        'BbtBoardRebarEdit
        '
        Me.BbtBoardRebarEdit.Caption = "板钢筋编辑"
        Me.BbtBoardRebarEdit.Id = 1
        Me.BbtBoardRebarEdit.ImageOptions.LargeImage = CType(resources.GetObject("BbtBoardRebarEdit.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BbtBoardRebarEdit.Name = "BbtBoardRebarEdit"
        '
        'BtnRaftBroad
        '
        Me.BtnRaftBroad.Caption = "筏板分割"
        Me.BtnRaftBroad.Id = 56
        Me.BtnRaftBroad.ImageOptions.LargeImage = CType(resources.GetObject("BtnRaftBroad.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnRaftBroad.Name = "BtnRaftBroad"
        Me.BtnRaftBroad.Tag = "筏板分割"
        '
        'BtnCancelRamp
        '
        Me.BtnCancelRamp.Caption = "取消踏步"
        Me.BtnCancelRamp.Id = 68
        Me.BtnCancelRamp.ImageOptions.LargeImage = CType(resources.GetObject("BtnCancelRamp.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnCancelRamp.Name = "BtnCancelRamp"
        '
        'BtnModelCheck3W
        '
        Me.BtnModelCheck3W.Caption = "南方3W代码检查"
        Me.BtnModelCheck3W.Id = 69
        Me.BtnModelCheck3W.ImageOptions.Image = CType(resources.GetObject("BtnModelCheck3W.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnModelCheck3W.Name = "BtnModelCheck3W"
        '
        'BtnAiPickPole
        '
        Me.BtnAiPickPole.Caption = "AI秒提柱子"
        Me.BtnAiPickPole.Id = 70
        Me.BtnAiPickPole.ImageOptions.Image = CType(resources.GetObject("BtnAiPickPole.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnAiPickPole.Name = "BtnAiPickPole"
        '
        'BtnSupplementRecoAxis
        '
        Me.BtnSupplementRecoAxis.Caption = "轴网识别"
        Me.BtnSupplementRecoAxis.Id = 71
        Me.BtnSupplementRecoAxis.ImageOptions.LargeImage = CType(resources.GetObject("BtnSupplementRecoAxis.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnSupplementRecoAxis.Name = "BtnSupplementRecoAxis"
        '
        'BarBtnRvtTest
        '
        Me.BarBtnRvtTest.Caption = "施工图导出"
        Me.BarBtnRvtTest.Id = 72
        Me.BarBtnRvtTest.Name = "BarBtnRvtTest"
        Me.BarBtnRvtTest.Tag = "施工图导出"
        '
        'BtnBeamZzSetForm
        '
        Me.BtnBeamZzSetForm.Caption = "设置增值"
        Me.BtnBeamZzSetForm.Id = 76
        Me.BtnBeamZzSetForm.ImageOptions.LargeImage = CType(resources.GetObject("BtnBeamZzSetForm.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnBeamZzSetForm.Name = "BtnBeamZzSetForm"
        '
        'BarButtonItem1
        '
        Me.BarButtonItem1.Caption = "BarButtonItem1"
        Me.BarButtonItem1.Id = 165
        Me.BarButtonItem1.Name = "BarButtonItem1"
        '
        'btnOpenDM
        '
        Me.btnOpenDM.Caption = "图纸管理"
        Me.btnOpenDM.Id = 166
        Me.btnOpenDM.ImageOptions.Image = CType(resources.GetObject("btnOpenDM.ImageOptions.Image"), System.Drawing.Image)
        Me.btnOpenDM.ImageOptions.LargeImage = CType(resources.GetObject("btnOpenDM.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.btnOpenDM.Name = "btnOpenDM"
        Me.btnOpenDM.Tag = "图纸管理"
        '
        'RbpDrawingManage
        '
        Me.RbpDrawingManage.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {pageGroup2, Me.RibbonPageGroup7, pageGroup7, Me.RibbonPageGroup8, ribbonPageGroup12, ribbonPageGroup4})
        Me.RbpDrawingManage.Name = "RbpDrawingManage"
        reduceOperation10.Behavior = DevExpress.XtraBars.Ribbon.ReduceOperationBehavior.[Single]
        reduceOperation10.Group = Nothing
        reduceOperation10.ItemLinkIndex = 0
        reduceOperation10.ItemLinksCount = 0
        reduceOperation10.Operation = DevExpress.XtraBars.Ribbon.ReduceOperationType.ButtonGroups
        reduceOperation11.Behavior = DevExpress.XtraBars.Ribbon.ReduceOperationBehavior.[Single]
        reduceOperation11.Group = Nothing
        reduceOperation11.ItemLinkIndex = 0
        reduceOperation11.ItemLinksCount = 0
        reduceOperation11.Operation = DevExpress.XtraBars.Ribbon.ReduceOperationType.ButtonGroups
        reduceOperation12.Behavior = DevExpress.XtraBars.Ribbon.ReduceOperationBehavior.[Single]
        reduceOperation12.Group = Nothing
        reduceOperation12.ItemLinkIndex = 0
        reduceOperation12.ItemLinksCount = 0
        reduceOperation12.Operation = DevExpress.XtraBars.Ribbon.ReduceOperationType.ButtonGroups
        reduceOperation14.Behavior = DevExpress.XtraBars.Ribbon.ReduceOperationBehavior.[Single]
        reduceOperation14.Group = Nothing
        reduceOperation14.ItemLinkIndex = 0
        reduceOperation14.ItemLinksCount = 0
        reduceOperation14.Operation = DevExpress.XtraBars.Ribbon.ReduceOperationType.ButtonGroups
        ReduceOperation39.Behavior = DevExpress.XtraBars.Ribbon.ReduceOperationBehavior.[Single]
        ReduceOperation39.Group = pageGroup2
        ReduceOperation39.ItemLinkIndex = 0
        ReduceOperation39.ItemLinksCount = 3
        ReduceOperation39.Operation = DevExpress.XtraBars.Ribbon.ReduceOperationType.ButtonGroups
        reduceOperation15.Behavior = DevExpress.XtraBars.Ribbon.ReduceOperationBehavior.[Single]
        reduceOperation15.Group = Nothing
        reduceOperation15.ItemLinkIndex = 0
        reduceOperation15.ItemLinksCount = 0
        reduceOperation15.Operation = DevExpress.XtraBars.Ribbon.ReduceOperationType.ButtonGroups
        ReduceOperation48.Behavior = DevExpress.XtraBars.Ribbon.ReduceOperationBehavior.[Single]
        ReduceOperation48.Group = Nothing
        ReduceOperation48.ItemLinkIndex = 0
        ReduceOperation48.ItemLinksCount = 0
        ReduceOperation48.Operation = DevExpress.XtraBars.Ribbon.ReduceOperationType.ButtonGroups
        ReduceOperation51.Behavior = DevExpress.XtraBars.Ribbon.ReduceOperationBehavior.[Single]
        ReduceOperation51.Group = Nothing
        ReduceOperation51.ItemLinkIndex = 0
        ReduceOperation51.ItemLinksCount = 0
        ReduceOperation51.Operation = DevExpress.XtraBars.Ribbon.ReduceOperationType.ButtonGroups
        reduceOperation16.Behavior = DevExpress.XtraBars.Ribbon.ReduceOperationBehavior.[Single]
        reduceOperation16.Group = Nothing
        reduceOperation16.ItemLinkIndex = 0
        reduceOperation16.ItemLinksCount = 0
        reduceOperation16.Operation = DevExpress.XtraBars.Ribbon.ReduceOperationType.SmallButtons
        Me.RbpDrawingManage.ReduceOperations.Add(reduceOperation10)
        Me.RbpDrawingManage.ReduceOperations.Add(reduceOperation11)
        Me.RbpDrawingManage.ReduceOperations.Add(reduceOperation12)
        Me.RbpDrawingManage.ReduceOperations.Add(reduceOperation14)
        Me.RbpDrawingManage.ReduceOperations.Add(ReduceOperation39)
        Me.RbpDrawingManage.ReduceOperations.Add(reduceOperation15)
        Me.RbpDrawingManage.ReduceOperations.Add(ReduceOperation48)
        Me.RbpDrawingManage.ReduceOperations.Add(ReduceOperation51)
        Me.RbpDrawingManage.ReduceOperations.Add(reduceOperation16)
        Me.RbpDrawingManage.Tag = "图纸管理"
        Me.RbpDrawingManage.Text = "主菜单"
        '
        'RibbonPageGroup7
        '
        Me.RibbonPageGroup7.ItemLinks.Add(Me.BtnDrawingSplitAuto)
        Me.RibbonPageGroup7.ItemLinks.Add(Me.BarButtonItem22)
        Me.RibbonPageGroup7.ItemLinks.Add(Me.BtnDrawingSplitUser)
        Me.RibbonPageGroup7.ItemLinks.Add(Me.BarButtonItem21)
        Me.RibbonPageGroup7.ItemLinks.Add(Me.BtnExportDwg)
        Me.RibbonPageGroup7.ItemLinks.Add(Me.BarButtonItem18)
        Me.RibbonPageGroup7.ItemLinks.Add(Me.BarButtonItem19)
        Me.RibbonPageGroup7.ItemLinks.Add(Me.BtnExplosionBlockTool)
        Me.RibbonPageGroup7.ItemLinks.Add(Me.BtnCad6)
        Me.RibbonPageGroup7.Name = "RibbonPageGroup7"
        Me.RibbonPageGroup7.Text = "RibbonPageGroup7"
        '
        'RibbonPageGroup8
        '
        Me.RibbonPageGroup8.ItemLinks.Add(Me.BarButtonItem11)
        Me.RibbonPageGroup8.ItemLinks.Add(Me.BarButtonItem32)
        Me.RibbonPageGroup8.ItemLinks.Add(Me.BarButtonItem33)
        Me.RibbonPageGroup8.ItemLinks.Add(Me.BarButtonItem35)
        Me.RibbonPageGroup8.ItemLinks.Add(Me.BarButtonItem34)
        Me.RibbonPageGroup8.ItemLinks.Add(Me.BarButtonItem36)
        Me.RibbonPageGroup8.ItemLinks.Add(Me.BarButtonItem12)
        Me.RibbonPageGroup8.ItemLinks.Add(Me.BarButtonItem14)
        Me.RibbonPageGroup8.Name = "RibbonPageGroup8"
        Me.RibbonPageGroup8.Text = "RibbonPageGroup8"
        '
        'RibbonPageGroup11
        '
        Me.RibbonPageGroup11.Name = "RibbonPageGroup11"
        Me.RibbonPageGroup11.ShowCaptionButton = False
        Me.RibbonPageGroup11.Text = "图元信息"
        '
        'PanelControl2
        '
        Me.PanelControl2.AllowDrop = True
        Me.PanelControl2.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.PanelControl2.Appearance.Options.UseBackColor = True
        Me.PanelControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelControl2.Location = New System.Drawing.Point(3, 11)
        Me.PanelControl2.Name = "PanelControl2"
        Me.PanelControl2.Size = New System.Drawing.Size(1918, 433)
        Me.PanelControl2.TabIndex = 4
        '
        'cRibbonPageGroupLookUpComponent
        '
        Me.cRibbonPageGroupLookUpComponent.AllowTextClipping = False
        Me.cRibbonPageGroupLookUpComponent.ItemsLayout = DevExpress.XtraBars.Ribbon.RibbonPageGroupItemsLayout.ThreeRows
        Me.cRibbonPageGroupLookUpComponent.Name = "cRibbonPageGroupLookUpComponent"
        Me.cRibbonPageGroupLookUpComponent.ShowCaptionButton = False
        Me.cRibbonPageGroupLookUpComponent.Text = "识别命令"
        '
        'RibbonPageGroup2
        '
        Me.RibbonPageGroup2.AllowTextClipping = False
        Me.RibbonPageGroup2.Name = "RibbonPageGroup2"
        Me.RibbonPageGroup2.ShowCaptionButton = False
        Me.RibbonPageGroup2.Text = "移动"
        '
        'RibbonPageGroup3
        '
        Me.RibbonPageGroup3.AllowTextClipping = False
        Me.RibbonPageGroup3.Name = "RibbonPageGroup3"
        Me.RibbonPageGroup3.ShowCaptionButton = False
        Me.RibbonPageGroup3.Text = "移动"
        '
        'RibbonPageGroup75
        '
        Me.RibbonPageGroup75.Name = "RibbonPageGroup75"
        Me.RibbonPageGroup75.ShowCaptionButton = False
        Me.RibbonPageGroup75.Text = "图纸组管理"
        Me.RibbonPageGroup75.Visible = False
        '
        'RibbonPageGroup76
        '
        Me.RibbonPageGroup76.Name = "RibbonPageGroup76"
        Me.RibbonPageGroup76.Text = "图纸组管理"
        Me.RibbonPageGroup76.Visible = False
        '
        'RbpEmpower
        '
        Me.RbpEmpower.Name = "RbpEmpower"
        Me.RbpEmpower.ShowCaptionButton = False
        Me.RbpEmpower.Text = "智能识别"
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "RibbonPage1"
        '
        'tmrAutoSave
        '
        Me.tmrAutoSave.Enabled = True
        Me.tmrAutoSave.Interval = 600000
        '
        'barMgrGuidanceT
        '
        Me.barMgrGuidanceT.AllowShowToolbarsPopup = False
        Me.barMgrGuidanceT.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.GuidanceToolBar})
        Me.barMgrGuidanceT.DockControls.Add(Me.barDockControlTop)
        Me.barMgrGuidanceT.DockControls.Add(Me.barDockControlBottom)
        Me.barMgrGuidanceT.DockControls.Add(Me.barDockControlLeft)
        Me.barMgrGuidanceT.DockControls.Add(Me.barDockControlRight)
        Me.barMgrGuidanceT.Form = Me
        Me.barMgrGuidanceT.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BtnStaticTip})
        Me.barMgrGuidanceT.MaxItemId = 2
        Me.barMgrGuidanceT.StatusBar = Me.GuidanceToolBar
        '
        'GuidanceToolBar
        '
        Me.GuidanceToolBar.BarName = "指引栏"
        Me.GuidanceToolBar.CanDockStyle = DevExpress.XtraBars.BarCanDockStyle.Bottom
        Me.GuidanceToolBar.DockCol = 0
        Me.GuidanceToolBar.DockRow = 0
        Me.GuidanceToolBar.DockStyle = DevExpress.XtraBars.BarDockStyle.Bottom
        Me.GuidanceToolBar.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.BtnStaticTip)})
        Me.GuidanceToolBar.OptionsBar.AllowQuickCustomization = False
        Me.GuidanceToolBar.OptionsBar.DrawDragBorder = False
        Me.GuidanceToolBar.OptionsBar.UseWholeRow = True
        Me.GuidanceToolBar.Text = "指引栏"
        '
        'BtnStaticTip
        '
        Me.BtnStaticTip.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Left
        Me.BtnStaticTip.ContentHorizontalAlignment = DevExpress.XtraBars.BarItemContentAlignment.Far
        Me.BtnStaticTip.Id = 0
        Me.BtnStaticTip.Name = "BtnStaticTip"
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Manager = Me.barMgrGuidanceT
        Me.barDockControlTop.Size = New System.Drawing.Size(1924, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 575)
        Me.barDockControlBottom.Manager = Me.barMgrGuidanceT
        Me.barDockControlBottom.Size = New System.Drawing.Size(1924, 27)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Manager = Me.barMgrGuidanceT
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 575)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(1924, 0)
        Me.barDockControlRight.Manager = Me.barMgrGuidanceT
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 575)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AllowDrop = True
        Me.TableLayoutPanel1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.PanelControl2, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 128)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 8.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(1924, 447)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'BarButtonItem24
        '
        Me.BarButtonItem24.Id = -1
        Me.BarButtonItem24.Name = "BarButtonItem24"
        '
        'RibbonPageGroup6
        '
        Me.RibbonPageGroup6.Name = "RibbonPageGroup6"
        '
        'BarButtonItem25
        '
        Me.BarButtonItem25.Caption = "三点倾斜"
        Me.BarButtonItem25.Id = 59
        Me.BarButtonItem25.ImageOptions.Image = CType(resources.GetObject("BarButtonItem25.ImageOptions.Image"), System.Drawing.Image)
        Me.BarButtonItem25.Name = "BarButtonItem25"
        '
        'BarButtonItem26
        '
        Me.BarButtonItem26.Caption = "踏步方向"
        Me.BarButtonItem26.Id = 179
        Me.BarButtonItem26.Name = "BarButtonItem26"
        '
        'frmFmMain
        '
        Me.AllowDraggingByPageCategory = DevExpress.Utils.DefaultBoolean.[True]
        Me.AllowDrop = True
        Me.Appearance.Options.UseFont = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1924, 602)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.MainRibbonControl)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Font = New System.Drawing.Font("Microsoft YaHei", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.IsMdiContainer = True
        Me.KeyPreview = True
        Me.Name = "frmFmMain"
        Me.Ribbon = Me.MainRibbonControl
        Me.ShowIcon = False
        Me.Text = "AigGjForm"
        CType(Me.MainRibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.barMgrGuidanceT, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
