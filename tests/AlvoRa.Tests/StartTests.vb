Imports System.Windows.Forms
Imports AlvoRa

' Parts of the first commit that only the main window's buttons start, tried through their buttons.
Public Class StartTests

    ''' <summary>Runs click while a timer answers No to each message box it opens (closes any other).</summary>
    Private Shared Sub AnswerNo(click As Action)
        Dim answered As New HashSet(Of Form)
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso x.Visible AndAlso answered.Add(x)).ToList()
                        Dim no = f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.DialogResult = DialogResult.No)
                        f.BeginInvoke(New Action(Sub() If no IsNot Nothing Then no.PerformClick() Else f.Close()))
                    Next
                End Sub
            timer.Start()
            click()
        End Using
    End Sub

    ''' <summary>
    ''' 轴网参数 (004's AxisComponentParamForm): the line picked in a border of the active drawing is
    ''' kept as the project's mirror axis and marked so, the overlay offered after it is declined, and
    ''' the drawing ticked under its group in the drawing list is kept when the window closes.
    ''' </summary>
    <Fact>
    Public Sub AxisParamButton_KeepsThePickedMirrorAxis_AndTheTickedDrawing()
        Dim frm = MainWindowTests.OpenMainWindow()
        Try
            Dim border As New RenraRio.DB.Border With {.ID = 7, .Name = "B", .XMin = 0, .YMin = 0, .XMax = 20000, .YMax = 20000}
            border.ComponentTypes.Add("基础")
            Dim dwg As New RenraRio.DB.Drawing("D")
            dwg.Add(border)
            m_App.DbM.ProjectDb.DrawingDrawingList(0).Add(dwg)
            m_App.UiM.ActivityDwgNode.NetNode = New TreeNode("D")
            RenraRio.DbManager.NodeName = "D"
            Dim cad = m_App.DrawingCadObj
            Dim axis = cad.DrawLine(1000, 500, 1000, 9000)

            frm.BtnAxisParam.PerformClick()
            Dim form = Application.OpenForms.OfType(Of CydeTro.AxisComponentParamForm)().Single()
            cad.SendStringToExecute("1000,4000" & vbLf)
            AnswerNo(AddressOf CType(form.Controls.Find("btnSelectMirrorLine", True).Single(), Button).PerformClick)
            Dim drawings = CType(form.Controls.Find("tlDrawing", True).Single(), DevExpress.XtraTreeList.TreeList)
            drawings.Nodes(0).Nodes(0).Checked = True
            form.Close()

            Dim param = m_App.DbM.ProjectDb.ProjectParameter
            Assert.Equal(7L, param.MirrorAxisBorderId)
            Assert.Equal({1000.0, 500.0, 1000.0, 9000.0}, {param.MirrorAxisStarPoint.X, param.MirrorAxisStarPoint.Y, param.MirrorAxisEndPoint.X, param.MirrorAxisEndPoint.Y})
            Assert.Equal(1, CType(cad.ObjectIdToObject(axis), MxDrawXLib.MxDrawEntity).GetxDataLong2("镜像轴", 0))
            Assert.Equal(7L, param.DrawingMirrorItem.Single().DrawingId)
        Finally
            RenraRio.DbManager.NodeName = ""
            BelneVia.Command.ExcuteCmdManager.CloseEndExcute()
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' 构件替换 (008's PickReplace): the column picked on the command line, the pick ended with Enter,
    ''' takes the symbol double-clicked in the list that opens (FzComponent); closing the list starts
    ''' the pick again, which Esc on the command line ends.
    ''' </summary>
    <Fact>
    Public Sub ComponentReplaceButton_GivesThePickedColumnTheSymbolChosenInTheList()
        Dim frm = MainWindowTests.OpenMainWindow()
        Try
            frm.MainRibbonControl.SelectedPage = frm.RibbonPage1
            m_App.DbM.ProjectDb.ActivityFloor = 1
            Dim kz1 = m_App.DbM.MxDraw.CreateXSymbleRectColunm("KZ1", 1, 400, 500)
            Dim kz2 = m_App.DbM.MxDraw.CreateXSymbleRectColunm("KZ2", 1, 600, 600)
            Dim column = RenraRio.DrawXInstance.DrawColunm(kz1, New MxDrawXLib.MxDrawPointClass With {.x = 1000, .y = 2000}, 0).GetEntity()
            Dim cad = m_App.CptCadObj

            cad.SendStringToExecute("1200,2000" & vbLf & vbLf)
            frm.BtnComponentReplace.PerformClick()
            Dim list As TreeView = CType(Application.OpenForms.OfType(Of CxFmLib.FzComponent)().Single().Controls.Find("ComponentTreeList", True).Single(), TreeView)
            Dim row = list.Nodes(0).Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text.StartsWith("KZ2"))
            Dim box = cad.Controls.Cast(Of Control)().SelectMany(Function(c) c.Controls.Cast(Of Control)()).OfType(Of TextBox)().Single()
            Dim onKey = GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Using timer As New Timer With {.Interval = 50}
                AddHandler timer.Tick, Sub() If cad.IsRuningCommand() Then onKey.Invoke(box, {New KeyEventArgs(Keys.Escape)})
                timer.Start()
                GetType(Control).GetMethod("OnMouseDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(list, {New MouseEventArgs(MouseButtons.Left, 2, row.Bounds.X + 2, row.Bounds.Y + 2, 0)})
            End Using

            Assert.Equal(kz2.GetHandle(), RenraRio.XComponentParam.GetBlockName(column))
            Assert.Empty(Application.OpenForms.OfType(Of CxFmLib.FzComponent)())
        Finally
            frm.Dispose()
        End Try
    End Sub

End Class
