Imports System.Drawing
Imports System.Windows.Forms
Imports AlvoRa

' The split button on a drawing of the tree: the notice (009's TipFrm) over the main window while
' the question of how to set the segment borders is asked, then the border command's prompt.
Public Class SplitFromDrawingNodeTests

    <Fact>
    Public Sub SplitOnADrawing_ShowsItsNoticeAsksAndGoesOnToThePrompt()
        Dim frm = MainWindowTests.OpenMainWindow()
        Try
            ' A new user's first drawing, imported through the split button, then picked in the tree.
            Dim cad As New AxMxDrawXLib.AxMxDrawX()
            cad.DrawLine(0, 0, 1000, 0)
            Dim dwg = Path.Combine(m_App.DbM.ProjectPath, "in", "F1.dwg")
            Directory.CreateDirectory(Path.GetDirectoryName(dwg))
            Assert.True(cad.SaveDwgFile(dwg))
            MainWindowTests.AnswerDialogs(dwg, AddressOf frm.BtnDrawingSplitAuto.PerformClick)
            Dim tree = frm.FrmFmMainUser.pDrawingInfoControl.pDrawingManage.tvwDrawingList
            tree.SelectedNode = tree.Nodes(0).Nodes(0)

            ' The question is answered Yes (borders set by hand); the command's prompt then gets an
            ' empty answer. After 20 s whatever still waits is ended, so nothing holds the run.
            Dim notice As Form = Nothing, question As String = Nothing, prompted = False
            Dim watch = Stopwatch.StartNew()
            Using timer As New Timer With {.Interval = 100}
                AddHandler timer.Tick,
                    Sub()
                        Dim ask = Application.OpenForms.OfType(Of CxDrawingManage.SpliteMsgForm)().FirstOrDefault()
                        If watch.Elapsed.TotalSeconds > 20 Then
                            If ask IsNot Nothing Then ask.Close()
                            m_App.DrawingCadObj.StopAllCommand()
                        ElseIf ask IsNot Nothing AndAlso question Is Nothing Then
                            notice = CxDrawingManage.TipFrm.FormList.LastOrDefault()
                            question = ask.Controls.OfType(Of Label)().Single().Text
                            ask.BeginInvoke(New Action(AddressOf CType(ask.AcceptButton, Button).PerformClick))
                        ElseIf ask Is Nothing AndAlso question IsNot Nothing AndAlso Not prompted AndAlso m_App.DrawingCadObj.IsRuningCommand() Then
                            prompted = True
                            m_App.DrawingCadObj.SendStringToExecute(vbLf)
                        End If
                    End Sub
                timer.Start()
                frm.BtnDrawingSplitAuto.PerformClick()
            End Using

            Assert.Equal("是否手动设置分段边界？", question)
            ' The notice stands 450 px right of and 150 px below the main window's corner on screen.
            Assert.True(notice.Visible)
            Assert.Equal("分段边界绘制", notice.Controls.OfType(Of Label)().Single().Text)
            Assert.Equal(frm.Location + New Size(450, 150), notice.Location)
            Assert.True(prompted, "the border command did not prompt")
        Finally
            BelneVia.Command.ExcuteCmdManager.CloseEndExcute()
            frm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub SplitAndFrameOnTheRoot_AskForAFileAndStartNoCommand()
        Dim frm = MainWindowTests.OpenMainWindow()
        Dim started As New List(Of BelneVia.Command.IExcuteCommand)
        Dim onStart As BelneVia.Command.ExcuteCmdManager.OnStartEventHandler = Sub(c) started.Add(c)
        AddHandler BelneVia.Command.ExcuteCmdManager.OnStart, onStart
        Try
            Dim cad As New AxMxDrawXLib.AxMxDrawX()
            cad.DrawLine(0, 0, 1000, 0)
            Dim dwg = Path.Combine(m_App.DbM.ProjectPath, "in", "F1.dwg")
            Directory.CreateDirectory(Path.GetDirectoryName(dwg))
            Assert.True(cad.SaveDwgFile(dwg))
            MainWindowTests.AnswerDialogs(dwg, AddressOf frm.BtnDrawingSplitAuto.PerformClick)
            Dim tree = frm.FrmFmMainUser.pDrawingInfoControl.pDrawingManage.tvwDrawingList
            tree.SelectedNode = tree.Nodes(0)

            ' The request for a file is closed; whatever a started command would then ask is ended.
            Using timer As New Timer With {.Interval = 100}
                AddHandler timer.Tick,
                    Sub()
                        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                            f.Close()
                        Next
                        m_App.DrawingCadObj.StopAllCommand()
                    End Sub
                timer.Start()
                frm.BtnDrawingSplitUser.PerformClick()
                frm.BarButtonItem21.PerformClick()
            End Using

            Assert.Empty(started)
        Finally
            RemoveHandler BelneVia.Command.ExcuteCmdManager.OnStart, onStart
            BelneVia.Command.ExcuteCmdManager.CloseEndExcute()
            frm.Dispose()
        End Try
    End Sub
End Class
