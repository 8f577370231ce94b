Imports System.Reflection
Imports System.Windows.Forms
Imports AlvoRa

' The program behind its licence check (the licence stand-in refuses, so the start itself never gets
' here): the application made for a project folder the test makes, and the main window opened on it,
' as MyApplication.InitData does after a successful check.
Public Class MainWindowTests

    ''' <summary>The fault a window's handler raised last (Mono would show it in a dialog).</summary>
    Private Shared mFault As Exception

    Shared Sub New()
        AddHandler Application.ThreadException, Sub(s, e) mFault = e.Exception
    End Sub

    Private Shared ReadOnly RunTimeFiles As String() = {"SysData.pre", "DefaultProjectDefault.pre", "config.cxbase", "config.cxlib", "config.cdb", "db.xml", "DbData\Rebar.xml", "CacheFiles\Template.mxg", "Template\共享参数.xml"}

    ''' <summary>Opens the main window on a new project in a new folder; returns the window.</summary>
    Friend Shared Function OpenMainWindow() As frmFmMain
        Dim root = Path.Combine(Path.GetTempPath(), "t011_" & Guid.NewGuid().ToString("N"))
        Dim sysDir = Path.Combine(root, "sys") & Path.DirectorySeparatorChar
        Dim projDir = Path.Combine(root, "proj") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(projDir)
        Dim here = Path.GetDirectoryName(GetType(MainWindowTests).Assembly.Location)
        For Each f In RunTimeFiles
            Dim rel = f.Replace("\"c, Path.DirectorySeparatorChar)
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(sysDir, rel)))
            File.Copy(Path.Combine(here, rel), Path.Combine(sysDir, rel))
        Next

        m_App = AlriDor.AIApplicationCreate.Create(sysDir, projDir, "P")
        m_App.DbM.ReadData(True)
        ' The project's list of drawings, the root of the drawing tree (the template makes none).
        m_App.DbM.ProjectDb.Add(New RenraRio.DB.DrawingList("P"))
        m_FrmMain = New frmFmMain()
        m_FrmMain.FrmFmMainUser = New frmFmMainUser()
        m_App.DbM.FloorManager = New RenraRio.FloorManager(New List(Of RenraRio.FloorLevel))
        CxFmRevitLib.Init.Init(sysDir)
        ' Load joins the window to the session, installs the keyboard hook (through the Windows API
        ' stand-in) and runs to its end: ChangeButtonVisitable, whose settings file name is a hidden
        ' string, loads the program's folder itself, which is refused.
        mFault = Nothing
        m_FrmMain.Show()
        Assert.IsType(Of UnauthorizedAccessException)(mFault)
        Assert.Contains("ChangeButtonVisitable", mFault.StackTrace)
        Return m_FrmMain
    End Function

    <Fact>
    Public Sub MainWindow_OpensWithItsRibbonDrawingPanelAndCadControls()
        Dim frm = OpenMainWindow()
        Try
            Assert.Same(frm, m_App.UiM.MainForm)
            Assert.Contains(frm.RbpDrawingManage, frm.MainRibbonControl.Pages)
            Assert.Contains(frm.RibbonPage1, frm.MainRibbonControl.Pages)
            Assert.Same(frm.PanelControl2, frm.FrmFmMainUser.Parent)
            Assert.Same(frm.FrmFmMainUser.DpDrawingManager, frm.FrmFmMainUser.pDrawingInfoControl.Parent.Parent)
            Assert.Same(frm, m_App.DrawingCadObj.FindForm())
            Assert.Same(frm, m_App.CptCadObj.FindForm())
            Assert.IsType(Of DevExpress.XtraBars.Docking.DockPanel)(m_App.UiM.ControlManage.GetItem(AlriDor.EControlName.UpdataProperty))

            ' The command page works in the component CAD control, which comes to the front.
            frm.MainRibbonControl.SelectedPage = frm.RibbonPage1
            Assert.Same(m_App.CptCadObj, m_App.DbM.ActivityCadObj)
            Assert.Equal(0, m_App.CptCadObj.Parent.Controls.GetChildIndex(m_App.CptCadObj))
        Finally
            frm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub SaveButton_WritesTheProject()
        Dim frm = OpenMainWindow()
        Try
            ' As after opening a project: the work has its file, so saving asks for none.
            Dim projectFile = m_App.DbM.GetSrcProjectPath()
            CxFmRevitLib.Init.SaveNewWork(projectFile)
            File.Delete(projectFile)

            frm.BarButtonItem7.PerformClick()

            Assert.True(File.Exists(projectFile))
        Finally
            frm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ClosingWhenTheSaveFails_KeepsTheWindowAndTheWorkAndSavesOnTheNextClose()
        Dim frm = OpenMainWindow()
        Try
            Dim projectFile = m_App.DbM.GetSrcProjectPath()
            CxFmRevitLib.Init.SaveNewWork(projectFile)
            File.Delete(projectFile)
            File.WriteAllText(m_App.DbM.GetProjectBakFristPath(), "")
            ' A folder stands where the project file goes, so the save asked for on closing fails.
            Directory.CreateDirectory(projectFile)

            AnswerDialogs(projectFile, AddressOf frm.Close)

            Assert.False(frm.IsDisposed)
            Assert.False(m_App.DbM.IsCloseForm)
            Assert.True(File.Exists(m_App.DbM.GetProjectBakFristPath()))

            Directory.Delete(projectFile)
            AnswerDialogs(projectFile, AddressOf frm.Close)

            Assert.True(File.Exists(projectFile))
            Assert.True(m_App.DbM.IsCloseForm)
        Finally
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Runs click while a timer of the window's thread answers each modal window it opens: a message
    ''' box with its default button, the file dialog (Mono's own window, which opens on a Desktop
    ''' folder that need not exist) with the folder of file and then file. After 20 s every modal
    ''' window is closed and the test fails, so none can hold the run.
    ''' </summary>
    Friend Shared Sub AnswerDialogs(file As String, click As Action)
        Dim answered As New HashSet(Of Form)
        Dim watch = Stopwatch.StartNew()
        Dim timedOut = False
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                        If watch.Elapsed.TotalSeconds > 20 Then timedOut = True : f.Close() : Continue For
                        If Not answered.Add(f) Then Continue For
                        Dim ok = CType(f.AcceptButton, Button)
                        Dim name = f.Controls.OfType(Of ComboBox)().FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                        ' Answered after the tick: a click that opens another modal window must not hold the timer.
                        f.BeginInvoke(New Action(
                            Sub()
                                If name IsNot Nothing Then name.Text = Path.GetDirectoryName(file) : ok.PerformClick() : name.Text = file
                                ok.PerformClick()
                            End Sub))
                    Next
                End Sub
            timer.Start()
            click()
        End Using
        Assert.False(timedOut, "a window was left unanswered")
    End Sub

    <Fact>
    Public Sub ImportThroughTheSplitButton_PutsTheDrawingInTheTree()
        Dim frm = OpenMainWindow()
        Try
            ' A drawing file of the CAD control, one line in it.
            Dim cad As New AxMxDrawXLib.AxMxDrawX()
            cad.DrawLine(0, 0, 1000, 0)
            Dim dwg = Path.Combine(m_App.DbM.ProjectPath, "in", "F1.dwg")
            Directory.CreateDirectory(Path.GetDirectoryName(dwg))
            Assert.True(cad.SaveDwgFile(dwg))

            ' With no drawing yet, the split asks for the drawings to import.
            AnswerDialogs(dwg, AddressOf frm.BtnDrawingSplitAuto.PerformClick)

            Dim tree = frm.FrmFmMainUser.pDrawingInfoControl.pDrawingManage.tvwDrawingList
            Assert.Equal("F1", tree.Nodes(0).Nodes.Cast(Of TreeNode)().Single().Text)
            Assert.Equal("F1", m_App.DbM.ProjectDb.GetDrawings().Single().Name)
        Finally
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>A drawing region of floor 1 for the component type, as the catalogue files a project border.</summary>
    Friend Shared Sub AddRegion(componentType As String)
        Dim region As New RenraRio.DB.Border With {.ID = 7, .Name = "B", .XMin = -5000, .YMin = -5000, .XMax = 20000, .YMax = 20000}
        region.FloorNums.Add(1)
        region.ComponentTypes.Add(componentType)
        Dim dwg As New RenraRio.DB.Drawing("D")
        dwg.Add(region)
        Dim list As New RenraRio.DB.DrawingList("L")
        list.Add(dwg)
        m_App.DbM.ProjectDb.Add(list)
    End Sub

    <Fact>
    Public Sub BrickWallButton_RecognisesTheWallOfTheActiveFloor()
        Dim frm = OpenMainWindow()
        Try
            AddRegion("砌体墙")
            ' Two wall lines 200 apart, a brick wall width of the project.
            Dim cad = m_App.CptCadObj
            cad.LayerName = "WALL"
            cad.DrawLine(0, 0, 6000, 0)
            cad.DrawLine(0, 200, 6000, 200)
            m_App.DbM.RefreshLayerManage()

            frm.BtnSupplementRecoBrickWall.PerformClick()

            Dim all As New MxDrawXLib.MxDrawSelectionSet
            all.AllSelect()
            Dim wall = Enumerable.Range(0, all.Count).Select(Function(i) all.Item(i)).OfType(Of MxDrawXLib.MxDrawCustomEntity)().Single(Function(w) w.GetLong("nCount") = 2)
            Assert.Equal({100.0, 100.0}, {wall.GetPoint("ptVertex1").y, wall.GetPoint("ptVertex2").y})
            Assert.Equal("砌体墙", m_App.UiM.ActivityType)
        Finally
            frm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub EscapeKey_EndsTheRunningCommand()
        Dim frm = OpenMainWindow()
        Dim closed As New List(Of BelneVia.Command.IExcuteCommand)
        Dim onClosed As BelneVia.Command.ExcuteCmdManager.OnClosedEventHandler = Sub(c) closed.Add(c)
        AddHandler BelneVia.Command.ExcuteCmdManager.OnClosed, onClosed
        Try
            frm.BtnExplosionBlockTool.PerformClick()
            Dim esc As New BelneVia.Hook.KeyBoardEventArgs(CInt(Keys.Escape), New BelneVia.Hook.HistroyShortcutkey, False)

            Call New KeyBoardManager(m_App.UiM).HookKeyDown(esc)

            Assert.IsType(Of CxDrawingManage.BlockSelect)(closed.Single())
        Finally
            RemoveHandler BelneVia.Command.ExcuteCmdManager.OnClosed, onClosed
            frm.Dispose()
        End Try
    End Sub

End Class
