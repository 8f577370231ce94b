Imports System.Windows.Forms
Imports AlvoRa

' The project and drawing panel behind the licence check: saving after a save-as, importing a
' drawing with its texts, the automatic split of an imported drawing and the beam rebar categories.
Public Class ProjectPanelTests

    ''' <summary>Imports a drawing file of the CAD control through the split button, as a new user does.</summary>
    Private Shared Sub Import(frm As frmFmMain, dwg As String, draw As Action(Of AxMxDrawXLib.AxMxDrawX))
        Dim cad As New AxMxDrawXLib.AxMxDrawX()
        draw(cad)
        Directory.CreateDirectory(Path.GetDirectoryName(dwg))
        Assert.True(cad.SaveDwgFile(dwg))
        MainWindowTests.AnswerDialogs(dwg, AddressOf frm.BtnDrawingSplitAuto.PerformClick)
    End Sub

    <Fact>
    Public Sub SaveAfterSaveAs_WritesIntoTheChosenFolder()
        Dim frm = MainWindowTests.OpenMainWindow()
        Try
            Dim saved = Path.Combine(m_App.DbM.ProjectPath, "saved", "W1.pro")
            Directory.CreateDirectory(Path.GetDirectoryName(saved))
            MainWindowTests.AnswerDialogs(saved, AddressOf frm.barBtnSaveAs.PerformClick)
            File.Delete(saved)

            frm.barBtnSave.PerformClick()

            Assert.True(File.Exists(saved))
        Finally
            frm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub Import_KeepsTheTextsOfTheDrawingOnItsLayers()
        Dim frm = MainWindowTests.OpenMainWindow()
        Try
            Import(frm, Path.Combine(m_App.DbM.ProjectPath, "in", "F1.dwg"),
                   Sub(cad)
                       cad.LayerName = "TITLE"
                       cad.DrawText(0, 0, "PLAN-1", 500, 0, MxDrawXLib.MCAD_McHorizontalAlignment.mcHorizontalAlignmentLeft, MxDrawXLib.MCAD_McVerticalAlignment.mcVerticalAlignmentBaseline)
                   End Sub)

            Dim texts As New List(Of MxDrawXLib.MxDrawText)
            Dim iter = m_App.DrawingCadObj.GetDatabase().CurrentSpace().NewIterator()
            While Not iter.Done()
                If TypeOf iter.GetEntity() Is MxDrawXLib.MxDrawText Then texts.Add(iter.GetEntity())
                iter.Step(True, True)
            End While
            Dim title = Assert.Single(texts)
            Assert.Equal("PLAN-1", title.TextString)
            ' The imported layers take the drawing's prefix, and the text stays on its layer.
            Dim id = m_App.DbM.ProjectDb.GetDrawingByName("F1").ID
            Assert.Equal("CxDwgDrawing_" & id & "#TITLE", title.Layer)
        Finally
            frm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub SplitAutoOnTheRoot_OfADrawingWithTwoTitledPlans_MakesTwoFrames()
        Dim frm = MainWindowTests.OpenMainWindow()
        Try
            ' Two plans far apart, each a frame of lines with its title under it.
            Import(frm, Path.Combine(m_App.DbM.ProjectPath, "in", "总图.dwg"),
                   Sub(cad)
                       For Each plan In {New With {.X = 0.0, .Title = "一层平面图"}, New With {.X = 100000.0, .Title = "二层平面图"}}
                           cad.DrawLine(plan.X, 0, plan.X + 20000, 0)
                           cad.DrawLine(plan.X + 20000, 0, plan.X + 20000, 15000)
                           cad.DrawLine(plan.X + 20000, 15000, plan.X, 15000)
                           cad.DrawLine(plan.X, 15000, plan.X, 0)
                           cad.DrawText(plan.X + 10000, -1000, plan.Title, 500, 0, MxDrawXLib.MCAD_McHorizontalAlignment.mcHorizontalAlignmentCenter, MxDrawXLib.MCAD_McVerticalAlignment.mcVerticalAlignmentMiddle)
                       Next
                   End Sub)
            Dim tree = frm.FrmFmMainUser.pDrawingInfoControl.pDrawingManage.tvwDrawingList
            tree.SelectedNode = tree.Nodes(0)

            MainWindowTests.AnswerDialogs("", AddressOf frm.BtnDrawingSplitAuto.PerformClick)
            Dim list = Application.OpenForms.OfType(Of CxDrawingManage.frmDrawingList2)().Single()
            CType(list.Controls.Find("SimpleButton6", True).Single(), Button).PerformClick()

            Dim names = m_App.DbM.ProjectDb.GetDrawingByName("总图").DrawingBorders.Select(Function(b) b.Name).ToArray()
            Assert.Equal(2, names.Length)
            Assert.Contains("一层平面图", names)
            Assert.Contains("二层平面图", names)
        Finally
            frm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub BeamRebarCategoriesButton_OpensOnTheProjectsCategories()
        Dim frm = MainWindowTests.OpenMainWindow()
        Try
            frm.BtnBeamZzSetForm.PerformClick()

            Dim setFrm = Application.OpenForms.OfType(Of CxFmLib.BeamZzSetFrm)().Single()
            Dim grid = CType(setFrm.Controls.Find("GridZzControl", True).Single(), DevExpress.XtraGrid.GridControl)
            Dim shown = CType(grid.DataSource, List(Of RenraRio.DB.AiFmDataConfig.BeamZzData))
            Assert.Contains("框架梁", shown.Select(Function(c) c.Name))
            Dim chosen = CType(setFrm.Controls.Find("TlDefault", True).Single(), DevExpress.XtraTreeList.TreeList)
            Assert.Same(shown(0).DefaultBZzDatas, chosen.DataSource)
            Assert.NotEmpty(shown(0).DefaultBZzDatas)
        Finally
            BelneVia.Command.ExcuteCmdManager.CloseEndExcute()
            frm.Dispose()
        End Try
    End Sub

End Class
