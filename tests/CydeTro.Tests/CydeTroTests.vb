Imports AxMxDrawXLib
Imports BelneVia.Command
Imports MxDrawXLib

' The text, layer and fill search windows, the floor picker, the drawing tool and the axis copy of
' 004, on a session of 006/007 whose CAD controls are the stand-in's; the drawings are made in the
' stand-in.
Public Class CydeTroTests

    Private Shared ReadOnly RunTimeFiles As String() = {"SysData.pre", "DefaultProjectDefault.pre", "config.cxbase", "config.cxlib", "config.cdb", "db.xml", "DbData\Rebar.xml", "CacheFiles\Template.mxg", "Template\共享参数.xml"}

    ' A session on a new project, as the main window has it: AIApplication.App with a status line.
    Private Shared Function NewApp() As AlriDor.AIApplication
        Dim root = Path.Combine(Path.GetTempPath(), "t004_" & Guid.NewGuid().ToString("N"))
        Dim sysDir = Path.Combine(root, "sys") & Path.DirectorySeparatorChar
        Dim projDir = Path.Combine(root, "proj") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(projDir)
        Dim here = Path.GetDirectoryName(GetType(CydeTroTests).Assembly.Location)
        For Each f In RunTimeFiles
            Dim rel = f.Replace("\"c, Path.DirectorySeparatorChar)
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(sysDir, rel)))
            File.Copy(Path.Combine(here, rel), Path.Combine(sysDir, rel))
        Next
        Dim app = AlriDor.AIApplicationCreate.Create(sysDir, projDir, "P")
        Dim bar As New DevExpress.XtraBars.Bar()
        bar.AddItem(New DevExpress.XtraBars.BarStaticItem())
        app.UiM.GuidanceTool = New AlriDor.GuidanceTool(bar)
        Return app
    End Function

    ' Opens the window on the drawing the way the main window's button does.
    Private Shared Function OpenWindow(cad As AxMxDrawX) As Form
        ExcuteCmdManager.InitDta()
        Return CType(ExcuteCmdManager.Excute(cad, GetType(CydeTro.CADTextSearchReplaceForm)), Form)
    End Function

    ' Runs act, closing every message box it raises; gives how many there were.
    Private Shared Function CloseMessages(act As Action) As Integer
        Dim shown = 0
        Dim closer As New Timer With {.Interval = 50}
        AddHandler closer.Tick, Sub()
                                    For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                                        shown += 1
                                        f.Close()
                                    Next
                                End Sub
        closer.Start()
        Try
            act()
        Finally
            closer.Stop()
        End Try
        Return shown
    End Function

    Private Shared Function Ctl(frm As Form, name As String) As Control
        Return frm.Controls.Find(name, True).Single()
    End Function

    Private Shared Function Find(frm As Form, text As String) As Integer
        Ctl(frm, "txtFindText").Text = text
        Return CloseMessages(Sub() CType(Ctl(frm, "btnTextFind"), Button).PerformClick())
    End Function

    Private Shared Function TextOf(e As MxDrawEntity) As String
        If TypeOf e Is MxDrawText Then Return CType(e, MxDrawText).TextString
        Return CType(e, MxDrawMText).Contents
    End Function

    Private Shared Function SelectedTexts(cad As AxMxDrawX) As String()
        cad.MakeCurrentOcx()
        Dim ss As New MxDrawSelectionSet
        ss.CurrentSelect()
        Return Enumerable.Range(0, ss.Count).Select(Function(i) TextOf(ss.Item(i))).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray()
    End Function

    ' KL1 and kl2 (an MTEXT) hold "KL"; WALL does not; KL3 does, but its layer is locked.
    Private Shared Sub DrawTexts(cad As AxMxDrawX)
        cad.MakeCurrentOcx()
        Dim ids = {cad.DrawText(0, 0, "KL1", 100, 0, 0, 0), cad.DrawMText(0, 500, "kl2", 100), cad.DrawText(0, 1000, "WALL", 100, 0, 0, 0), cad.DrawText(0, 1500, "KL3", 100, 0, 0, 0)}
        Dim locked = CType(cad.ObjectIdToObject(cad.AddLayer("锁定")), MxDrawLayerTableRecord)
        locked.IsLocked = True
        CType(cad.ObjectIdToObject(ids(3)), MxDrawEntity).Layer = "锁定"
    End Sub

    <Fact>
    Public Sub Find_SelectsTheTextsThatHoldTheFindText_AndNoOthers()
        Dim app = NewApp()
        Dim cad = app.DrawingCadObj
        DrawTexts(cad)
        Dim frm = OpenWindow(cad)

        Assert.Equal(1, Find(frm, "KL"))

        Assert.Equal({"KL1", "kl2"}, SelectedTexts(cad))
        Assert.True(Ctl(frm, "btnReplaceAll").Enabled)
        frm.Close()
        app.DbM.CloseAll()
    End Sub

    <Fact>
    Public Sub ReplaceAll_ChangesTheFoundTexts_Only()
        Dim app = NewApp()
        Dim cad = app.DrawingCadObj
        cad.MakeCurrentOcx()
        Dim ids = {cad.DrawText(0, 0, "A-1", 100, 0, 0, 0), cad.DrawMText(0, 500, "a-2", 100), cad.DrawText(0, 1000, "B-3", 100, 0, 0, 0)}
        Dim frm = OpenWindow(cad)
        Find(frm, "A")
        Ctl(frm, "txtReplaceText").Text = "C"

        Assert.Equal(1, CloseMessages(Sub() CType(Ctl(frm, "btnReplaceAll"), Button).PerformClick()))

        Assert.Equal({"C-1", "C-2", "B-3"}, ids.Select(Function(id) TextOf(CType(cad.ObjectIdToObject(id), MxDrawEntity))).ToArray())
        frm.Close()
        app.DbM.CloseAll()
    End Sub

    <Fact>
    Public Sub ReplaceAll_OfALongerFindText_ReplacesTheWholeRunOnly()
        Dim app = NewApp()
        Dim cad = app.DrawingCadObj
        cad.MakeCurrentOcx()
        Dim id = cad.DrawText(0, 0, "KL1 LK", 100, 0, 0, 0)
        Dim frm = OpenWindow(cad)
        Find(frm, "KL")
        Ctl(frm, "txtReplaceText").Text = "ZZ"

        CloseMessages(Sub() CType(Ctl(frm, "btnReplaceAll"), Button).PerformClick())

        Assert.Equal("ZZ1 LK", TextOf(CType(cad.ObjectIdToObject(id), MxDrawEntity)))
        frm.Close()
        app.DbM.CloseAll()
    End Sub

    <Fact>
    Public Sub Find_WithAnEmptyFindText_WarnsAndDropsTheLastFind()
        Dim app = NewApp()
        Dim cad = app.DrawingCadObj
        DrawTexts(cad)
        Dim frm = OpenWindow(cad)
        Find(frm, "KL")

        Assert.Equal(1, Find(frm, ""))

        Assert.Empty(SelectedTexts(cad))
        frm.Close()
        app.DbM.CloseAll()
    End Sub

    ' The find window lists the matches, those inside blocks too; the block's copies go with the list.
    <Fact>
    Public Sub TextFind_ListsMatchesInBlocksToo_AndErasesTheBlockCopiesWithTheList()
        Dim app = NewApp()
        Dim cad = app.DrawingCadObj
        DrawTexts(cad)
        Dim inner As New MxDrawText
        inner.TextString = "KL9"
        inner.Position = New MxDrawPoint With {.x = 0, .y = 0}
        inner.Height = 100
        cad.GetBlockTable().Add("B1").AddEntity(inner)
        CType(cad.GetDatabase().CurrentSpace(), MxDrawBlockTableRecord).InsertBlock(5000, 0, "B1", 1, 0)
        Dim all As New MxDrawSelectionSet
        all.AllSelect()
        Dim before = all.Count
        ExcuteCmdManager.InitDta()
        Dim frm = CType(ExcuteCmdManager.Excute(cad, GetType(CydeTro.CADTextSearchFrm)), Form)
        Ctl(frm, "txtFindText").Text = "kl"
        CType(Ctl(frm, "chkBlockText"), CheckBox).Checked = True

        CType(Ctl(frm, "btnFind"), Button).PerformClick()

        Dim list = Application.OpenForms.OfType(Of CydeTro.TextResultFrm)().Single()
        Dim rows = CType(CType(Ctl(list, "gcColorSetting"), DevExpress.XtraGrid.GridControl).DataSource, List(Of CydeTro.StringData))
        Assert.Equal({"KL1", "KL3", "KL9", "kl2"}, rows.Select(Function(r) r.pWord).OrderBy(Function(w) w, StringComparer.Ordinal).ToArray())
        Assert.Equal("块内文字", rows.Single(Function(r) r.pWord = "KL9").pClass)
        Assert.False(frm.Visible)
        list.Close()
        all.AllSelect()
        Assert.Equal(before, all.Count)
        Assert.True(frm.Visible)
        frm.Close()
        app.DbM.CloseAll()
    End Sub

    ' The component list's text entry: a point, then the text for it; Enter ends.
    <Fact>
    Public Sub DrawTool_OnALayer_PutsTheTypedTextAtThePickedPointOnThatLayer()
        Dim app = NewApp()
        Dim cad = app.CptCadObj
        cad.MakeCurrentOcx()
        cad.SendStringToExecute("100,200" & vbLf & "KZ1" & vbLf & vbLf)
        ExcuteCmdManager.InitDta()

        ExcuteCmdManager.Excute(cad, GetType(CydeTro.DrawTool), 0, "柱文字")

        Dim filter As New MxDrawResbuf
        filter.AddStringEx("柱文字", 8)
        Dim ss As New MxDrawSelectionSet
        ss.AllSelect(filter)
        Dim text = CType(ss.Item(0), MxDrawText)
        Assert.Equal(1, ss.Count)
        Assert.Equal("KZ1", text.TextString)
        Assert.Equal({100.0, 200.0}, {text.Position.x, text.Position.y})
        app.DbM.CloseAll()
    End Sub

    Private Shared Function SelectedCount(cad As AxMxDrawX) As Integer
        cad.MakeCurrentOcx()
        Dim ss As New MxDrawSelectionSet
        ss.CurrentSelect()
        Return ss.Count
    End Function

    <Fact>
    Public Sub LayerFind_ListsTheLayersHoldingTheText_AndSelectsTheChosenLayersEntities()
        Dim app = NewApp()
        Dim cad = app.DrawingCadObj
        cad.MakeCurrentOcx()
        For Each pair In {("墙线", 0), ("梁线", 1000), ("墙-虚线", 2000), ("墙-虚线", 3000)}
            cad.LayerName = pair.Item1
            cad.DrawLine(0, pair.Item2, 500, pair.Item2)
        Next
        ExcuteCmdManager.InitDta()
        Dim frm = CType(ExcuteCmdManager.Excute(cad, GetType(CydeTro.LayerSearchFrm)), Form)
        Ctl(frm, "txtFindText").Text = "墙"
        CType(Ctl(frm, "btnFind"), Button).PerformClick()
        Dim list = CType(Ctl(frm, "lstLayer"), ListBox)

        Assert.Equal({"墙线 (1)", "墙-虚线 (2)"}, list.Items.Cast(Of String)().ToArray())
        list.SelectedIndex = 1
        Assert.Equal(2, SelectedCount(cad))
        frm.Close()
        app.DbM.CloseAll()
    End Sub

    <Fact>
    Public Sub FillFind_ListsTheHatchesOfTheMatchingPattern_AndSelectsTheChosenOne()
        Dim app = NewApp()
        Dim cad = app.DrawingCadObj
        cad.MakeCurrentOcx()
        For Each pattern In {"ANSI31", "SOLID"}
            Dim hatch As New MxDrawHatch
            hatch.PatternName = pattern
            Dim loopPts As New MxDrawResbuf
            For Each xy In {(0, 0), (100, 0), (100, 100)}
                loopPts.AddPoint(New MxDrawPoint With {.x = xy.Item1, .y = xy.Item2})
            Next
            hatch.AppendLoop(0, loopPts)
            cad.DrawEntity(hatch)
        Next
        ExcuteCmdManager.InitDta()
        Dim frm = CType(ExcuteCmdManager.Excute(cad, GetType(CydeTro.FillSearchFrm)), Form)
        Ctl(frm, "txtFindText").Text = "ansi"
        CType(Ctl(frm, "btnFind"), Button).PerformClick()
        Dim list = CType(Ctl(frm, "lstFill"), ListBox)

        Assert.Equal({"ANSI31  [0]"}, list.Items.Cast(Of String)().ToArray())
        list.SelectedIndex = 0
        Assert.Equal(1, SelectedCount(cad))
        frm.Close()
        app.DbM.CloseAll()
    End Sub

    ' The floor picker of the drawing-list and table forms: ticked floors come back as display numbers.
    <Fact>
    Public Sub FloorSet_GivesTheTickedFloors_MezzaninesAsNumberCaretNumber()
        Dim first = RenraRio.FloorLevel.CreateFloorLevel(1, 3000, 0)
        Dim second = RenraRio.FloorLevel.CreateFloorLevel(2, 3000, 3000)
        Dim floors As New List(Of RenraRio.FloorLevel) From {first, second, RenraRio.FloorLevel.CreateInterFloorLevel(second, 1)}
        Dim result As String = Nothing
        Dim ticker As New Timer With {.Interval = 50}
        AddHandler ticker.Tick, Sub()
                                    Dim dlg = Application.OpenForms.OfType(Of CydeTro.frmFloorSet)().FirstOrDefault()
                                    If dlg Is Nothing Then Return
                                    ticker.Stop()
                                    CType(Ctl(dlg, "clbFloor"), CheckedListBox).SetItemChecked(2, True)
                                    CType(Ctl(dlg, "btnOK"), Button).PerformClick()
                                End Sub
        ticker.Start()

        Using picker As New CydeTro.frmFloorSet()
            Assert.True(picker.ShowFrom(floors, New List(Of RenraRio.FloorLevel) From {first}, result))
        End Using

        Assert.Equal("1,2^1", result)
    End Sub

    ' Every axis named must be on the floor; axis 3 is not, so nothing is copied.
    <Fact>
    Public Sub AxisCopy_ToAnAxisTheFloorLacks_WarnsAndCopiesNothing()
        Dim app = NewApp()
        Dim cad = app.CptCadObj
        cad.MakeCurrentOcx()
        Dim axes As New Dictionary(Of String, MxDrawLine)
        axes.Add("1", CType(cad.ObjectIdToObject(cad.DrawLine(0, -4000, 0, 4000)), MxDrawLine))
        axes.Add("2", CType(cad.ObjectIdToObject(cad.DrawLine(6000, -4000, 6000, 4000)), MxDrawLine))
        cad.DrawCircle(3000, 0, 200)
        CydeTro.PubModule.m_DicAxis = axes
        Dim ss As New MxDrawSelectionSet
        ss.AllSelect()
        Dim before = ss.Count

        Assert.Equal(1, CloseMessages(Sub() CydeTro.EntityTransform.CopyFromAxis(1, "柱", "1", "2", "2", "3")))

        ss.AllSelect()
        Assert.Equal(before, ss.Count)
        CydeTro.PubModule.m_DicAxis = Nothing
        app.DbM.CloseAll()
    End Sub

    ' The axis copy rules' grid and its target-range popup, on a project with no floors yet.
    Private Shared Function AxisCopyParams(app As AlriDor.AIApplication) As Form
        app.DbM.FloorManager = New RenraRio.FloorManager(New List(Of RenraRio.FloorLevel))
        Dim frm As New Form
        frm.Controls.Add(New CydeTro.AxisComponentCopyParamControl With {.DbManager = app.DbM})
        frm.Show()
        Return frm
    End Function

    ' Types a range into the target popup and presses its add button; gives how many messages came.
    Private Shared Function AddTargetRange(frm As Form, first As String, last As String) As Integer
        Ctl(frm, "txtStartAxisCode").Text = first
        Ctl(frm, "txtEndAxisCode").Text = last
        Return CloseMessages(Sub() CType(Ctl(frm, "btnAddTargetAxisCode"), Button).PerformClick())
    End Function

    ' The grid lists the project's rules; a range is refused only when the rule in focus already
    ' holds that very range.
    <Fact>
    Public Sub AxisCopyTargets_AddARangeThatIsPartOfAnotherRangesText_AndRefuseARepeat()
        Dim app = NewApp()
        Dim frm = AxisCopyParams(app)
        Dim rule = app.DbM.ProjectDb.ProjectParameter.AxisComponentCopyItem.Item(0)
        rule.TargetAxisCode = "13～120"

        Assert.Equal(0, AddTargetRange(frm, "3", "12"))
        Assert.Equal(1, AddTargetRange(frm, "3", "12"))

        Assert.Equal("13～120,3～12", rule.TargetAxisCode)
        frm.Close()
        app.DbM.CloseAll()
    End Sub
End Class
