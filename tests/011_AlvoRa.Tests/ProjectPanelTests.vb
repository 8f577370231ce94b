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
            Assert.Equal("CxDwgDrawing" & id & "#TITLE", title.Layer)
        Finally
            frm.Dispose()
        End Try
    End Sub

End Class
