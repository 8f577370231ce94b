Imports RenraRio.DB

' The application object of 006 on a project folder the test makes, with the program's files of
' 007 beside it; the CAD controls are the stand-in's.
Public Class ApplicationTests

    Private Shared ReadOnly RunTimeFiles As String() = {"SysData.pre", "DefaultProjectDefault.pre", "config.cxbase", "config.cxlib", "config.cdb", "db.xml", "DbData\Rebar.xml", "CacheFiles\Template.mxg", "Template\共享参数.xml"}

    ' A program folder and a project folder, both ending in a separator as the session joins paths.
    Private Shared Function NewFolders(ByRef projDir As String) As String
        Dim root = Path.Combine(Path.GetTempPath(), "t006_" & Guid.NewGuid().ToString("N"))
        Dim sysDir = Path.Combine(root, "sys") & Path.DirectorySeparatorChar
        projDir = Path.Combine(root, "proj") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(projDir)
        Dim here = Path.GetDirectoryName(GetType(ApplicationTests).Assembly.Location)
        For Each f In RunTimeFiles
            Dim rel = f.Replace("\"c, Path.DirectorySeparatorChar)
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(sysDir, rel)))
            File.Copy(Path.Combine(here, rel), Path.Combine(sysDir, rel))
        Next
        Return sysDir
    End Function

    <Fact>
    Public Sub Create_OnASavedProject_ReadsItsDrawingsIntoTheSession()
        Dim projDir As String = Nothing
        Dim sysDir = NewFolders(projDir)
        Dim first = AlriDor.AIApplicationCreate.Create(sysDir, projDir, "P1")
        Assert.Same(first.DrawingCadObj, first.DbM.DrawingCadObj)
        Dim list As New DrawingList("图纸")
        first.DbM.ProjectDb.Add(list)
        list.Add3("一层平面")
        Assert.True(first.DbM.SaveProject())
        first.DbM.CloseAll()

        Dim app = AlriDor.AIApplicationCreate.Create(sysDir, projDir, "P1")

        Assert.Same(app, AlriDor.AIApplication.App)
        Assert.NotNull(app.DbM.ProjectDb.DrawingDrawingList.Single().GetDrawing("一层平面"))
        Assert.NotNull(app.DbM.MxDraw)
        app.DbM.CloseAll()
    End Sub

    <Fact>
    Public Sub ActiveFloorAndDrawing_RaiseTheirChangeEvents_OnlyOnAChange()
        Dim projDir As String = Nothing
        Dim sysDir = NewFolders(projDir)
        Dim app = AlriDor.AIApplicationCreate.Create(sysDir, projDir, "P3")
        Dim db = app.DbM
        db.FloorManager = New RenraRio.FloorManager(New List(Of RenraRio.FloorLevel))
        db.FloorManager.AddFloor(1, 3000, 2)
        Dim list As New DrawingList("图纸")
        db.ProjectDb.Add(list)
        list.Add3("二层平面")

        Dim floors As New List(Of Integer)
        Dim drawingNames As New List(Of String)
        AddHandler db.SelectFloorNodeChange, Sub(s, e) floors.Add(e.Floor)
        AddHandler db.SelectDwgNodeChanged, Sub(s, e) drawingNames.Add(app.UiM.ActivityDwgNode.GetCurrentDrawingName())

        Dim second = db.FloorManager.GetFloorLevel(2)
        app.UiM.ActivityFloorNode.SetActivityFloor(second)
        app.UiM.ActivityFloorNode.SetActivityFloor(second)
        app.UiM.ActivityDwgNode.SetDwgNode(New Windows.Forms.TreeNode("二层平面"))

        Assert.Equal({second.FloorId}, floors.ToArray())
        Assert.Equal({"二层平面"}, drawingNames.ToArray())
        Assert.Same(second, app.UiM.ActivityFloorNode.FloorLevel)
        db.CloseAll()
    End Sub
    <Fact>
    Public Sub InitBoundingData_RegistersTheWindowsNamedPanels_AndFollowsTheSessionsRequests()
        Dim projDir As String = Nothing
        Dim sysDir = NewFolders(projDir)
        Dim app = AlriDor.AIApplicationCreate.Create(sysDir, projDir, "P4")
        Using window As New Windows.Forms.Form()
            Dim panel As New DevExpress.XtraBars.Docking.DockPanel With {.Name = "UpdataProperty"}
            window.Controls.Add(panel)
            app.UiM.MainForm = window
            app.UiM.InitBoundingData()

            Assert.Same(panel, app.UiM.ControlManage.GetItem(AlriDor.EControlName.UpdataProperty))
            RenraRio.DbUpdateUtil.SetActivityModeManager()
            Assert.Same(app.CptCadObj, app.DbM.ActivityCadObj)
            app.DbM.RaiseSelectComponentCatagrayNodeChange(Nothing, New RenraRio.CxEvent.SelectComponentCatagrayNodeChangeArgs("柱"))
            Assert.Equal("柱", app.UiM.ActivityType)
            app.UiM.RemoveBoundingData()
        End Using
        app.DbM.CloseAll()
    End Sub

    <Fact>
    Public Sub Lock_DisablesTheRibbonItems_ButTheLicenceButton()
        Dim ui As New AlriDor.UIManager(Nothing)
        Dim ribbon As New DevExpress.XtraBars.Ribbon.RibbonControl()
        Dim save As New DevExpress.XtraBars.BarButtonItem With {.Name = "BarButtonItem7"}
        Dim licence As New DevExpress.XtraBars.BarButtonItem With {.Name = "BarButtonItem37"}
        ribbon.Items.Add(save)
        ribbon.Items.Add(licence)
        ui.MainRibbonControl = ribbon
        Try
            ui.BarItemManage.IsLock = True
            ui.BarItemManage.LockChanged()
            Assert.False(save.Enabled)
            Assert.True(licence.Enabled)
        Finally
            ui.BarItemManage.IsLock = False
            ui.BarItemManage.LockChanged()
        End Try
        Assert.True(save.Enabled)
    End Sub
End Class
