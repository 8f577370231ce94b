Imports AlvoRa

' Buttons of the main window whose jobs start once the window has given the session what they read.
Public Class ButtonTests

    ''' <summary>
    ''' The model tools (three-point tilt, gradient arrow, raft) read the active floor's levels when
    ''' they are made: the window sets the active floor when it opens.
    ''' </summary>
    <Fact>
    Public Sub RaftButton_OpensTheRaftFormOnTheActiveFloor()
        Dim frm = MainWindowTests.OpenMainWindow()
        Dim started As New List(Of BelneVia.Command.IExcuteCommand)
        Dim onStart As BelneVia.Command.ExcuteCmdManager.OnStartEventHandler = Sub(c) started.Add(c)
        AddHandler BelneVia.Command.ExcuteCmdManager.OnStart, onStart
        Try
            frm.BtnRaftBroad.PerformClick()

            Assert.Same(m_App.DbM.FloorManager.BottomFloor, m_App.UiM.ActivityFloorNode.FloorLevel)
            Assert.True(Assert.IsType(Of CxFmLib.CreateRaftFoundationBoard)(started.Single()).Visible)
        Finally
            RemoveHandler BelneVia.Command.ExcuteCmdManager.OnStart, onStart
            BelneVia.Command.ExcuteCmdManager.CloseEndExcute()
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The drawing page's tools work in the drawing CAD control, which is current once the window
    ''' opens: the layer of a picked entity is hidden, and the restore button shows it again.
    ''' </summary>
    <Fact>
    Public Sub LayerButtons_HideThePickedLayerAndShowItAgain()
        Dim frm = MainWindowTests.OpenMainWindow()
        Try
            Dim cad = m_App.DrawingCadObj
            cad.LayerName = "L1"
            cad.DrawLine(0, 0, 10, 0)
            cad.SendStringToExecute("5,0" & vbLf & vbLf)

            frm.BtnLayerVisible.PerformClick()
            Assert.False(RaldaZa.MxBase.Layer.LayerOperate.IsLayerVisible(cad, "L1"))

            frm.BtnVisibleRecovery.PerformClick()
            Assert.True(RaldaZa.MxBase.Layer.LayerOperate.IsLayerVisible(cad, "L1"))
        Finally
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The component list opens beside the drawing before any component type is chosen, as it is
    ''' when the window opens: it loads without a fault and lists nothing yet.
    ''' </summary>
    <Fact>
    Public Sub ComponentListButton_OpensTheListBeforeATypeIsChosen()
        Dim frm = MainWindowTests.OpenMainWindow()
        Dim fault As Exception = Nothing
        Dim onFault As Threading.ThreadExceptionEventHandler = Sub(s, e) fault = e.Exception
        AddHandler Windows.Forms.Application.ThreadException, onFault
        Try
            Assert.Null(m_App.UiM.ActivityType)

            frm.btnCptList.PerformClick()

            Assert.Null(fault)
            Dim list = frm.FrmFmMainUser.Controls.OfType(Of DevExpress.XtraBars.Docking.DockPanel)().
                SelectMany(Function(p) p.ControlContainer.Controls.OfType(Of CxFmLib.ComponentList)()).Single()
            Assert.True(list.Created)
            Assert.Empty(list.list)
        Finally
            RemoveHandler Windows.Forms.Application.ThreadException, onFault
            frm.Dispose()
        End Try
    End Sub

End Class
