' Runs the main ribbon form's lifecycle and its project file commands. Loading hands the form,
' ribbon and active floor to m_App.UiM and makes the drawing control the active CAD object, then
' starts the auto-save timer, a keyboard hook and the button visibility settings; closing undoes
' these in reverse. Closing, the save buttons and the auto-save tick each call deleteLineCoor
' before storing and drawingLineCoor afterwards whenever the form stays open. The ribbon page
' decides which of the two CAD controls is active. A floor setting file rebuilds m_App and runs
' the load handler again.
Imports System.IO
Imports RaldaZa.MxBase
Imports DevExpress.XtraBars.Alerter
Imports BelneVia.Command
Imports BelneVia.Hook
Imports CxFmCommon.BaseClass.CxConstantLib
Imports RenraRio
Imports AlriDor
Imports CxFmLib
Imports CxFmRevitLib
Imports CxDrawingManage
Imports DevControlEx

Partial Public Class frmFmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Runs both as the Load event and from BtnFloorSet. Without m_App the form closes. Without DbM
    ''' it returns with nothing set up. An exception inside the Try is shown, closes the progress
    ''' display and skips every later step, all of which need DbM.
    ''' </summary>
    Private Sub frmFmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RegisterMx.RegisterControl()
        Try
            If m_App Is Nothing Then
                Me.Close()
                Exit Sub
            ElseIf m_App.DbM Is Nothing Then
                Exit Sub
            End If
            LoadingProgress.Start(Me)
            RebarChange.InitClass.Init(m_App.DbM.SystemPath, m_App.DbM.ProjectPath, m_App.DbM.ProjectName)
            FrmFmMainUser.Dock = DockStyle.Fill
            PanelControl2.Controls.Add(FrmFmMainUser)
            m_App.UiM.MainForm = Me
            m_App.UiM.MainRibbonControl = MainRibbonControl

            m_App.UiM.InitBoundingData()
            ' The active floor (the bottom one while none was chosen) gives the model commands its levels.
            m_App.UiM.ActivityFloorNode.SetActivityFloor(m_App.DbM.FloorManager.GetFloorLevelByFloorId(m_App.UiM.ActivityFloor), False)
            MxCadSystemVar.SetBlnSysVar(m_App.DbM.CptCadObj, MxCadSystemVar.MxblnSysVarName.FilterNoCommand, False)
            Me.Text = m_App.DbM.ProjectSrcPath & m_App.DbM.ProjectName
            Me.WindowState = FormWindowState.Maximized

        Catch ex As Exception
            MsgBox(ex.Message & ex.StackTrace)
            LoadingProgress.Close()
            Exit Sub

        End Try
        ' The drawing control starts active, which matches what the page handler picks when the
        ' drawing manage page is selected.
        m_App.DbM.ActivityCadObj = m_App.DbM.DrawingCadObj
        m_App.DbM.ActivityCadObj.MakeCurrentOcx()
        m_App.UiM.GuidanceTool = New GuidanceTool(GuidanceToolBar)
        ' The configured value is taken as it stands here, while AutoSaveTimeChanged accepts only
        ' positive values.
        tmrAutoSave.Interval = m_App.DbM.SystemDb.SystemConfig.AutoSaveTime
        AddHandler m_App.DbM.AutoSaveTimeChanged, AddressOf AutoSaveTimeChanged
        m_App.DrawingCadObj.ShowToolBars = False
        m_App.DrawingCadObj.ShowCommandWindow = False
        ' The hook added here is removed by HookManager.StopHook when the form closes.
        HookManager.AddHook(New KeyBoardManager(m_App.UiM))
        ChangeButtonVisitable()
        ' The Load event passes the form and BtnFloorSet passes a boxed Boolean, so neither path
        ' shows this dialog; it appears only when a caller passes Nothing as sender.
        If sender Is Nothing Then
            Dim UserInfo = New LockClass.UserInfo()
            UserInfo.VisibleUserBtn = False
            UserInfo.ShowDialog(Me)
        End If

    End Sub

    ''' <summary>
    ''' Reads an XML file from the executable's folder. Each child of the chosen node either adds a
    ''' button name to the hidden list or adds a name and hint pair. Both collections then go to
    ''' BarItemManage. Dictionary.Add throws ArgumentException when the same name appears twice in
    ''' the hint branch.
    ''' </summary>
    Public Sub ChangeButtonVisitable()
        Dim tPath = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)
        Dim doc = New Xml.XmlDocument()
        doc.Load(tPath & DicKey(""))
        If doc Is Nothing Then Exit Sub
        Dim unVisiables = New List(Of String)
        Dim unVisibleNode = CType(doc.SelectSingleNode(DicKey("")), Xml.XmlElement)
        Dim buttonHints = New Dictionary(Of String, String)
        For Each el As Xml.XmlElement In unVisibleNode.ChildNodes
            Dim btnName As String = el.GetAttribute(DicKey(""))
            If btnName = DicKey("") Then
                unVisiables.Add(el.GetAttribute(DicKey("")))
            Else
                buttonHints.Add(el.GetAttribute(DicKey("")), el.GetAttribute(DicKey("")))
            End If

        Next
        m_App.UiM.BarItemManage.ButtonVisitChanged(unVisiables)
        m_App.UiM.BarItemManage.ButtonHintChanged(buttonHints)

    End Sub

    ''' <summary>
    ''' Given to CloseMxCmd, so Close runs again, and this close handler runs again, after the
    ''' running CAD command ends.
    ''' </summary>
    Private Sub CallBackClose()
        Me.Close()

    End Sub

    ''' <summary>
    ''' While a CAD command runs, the close is cancelled and retried through CallBackClose.
    ''' Otherwise the handler removes the lock file when locked, asks whether to save, deletes the
    ''' first backup file and tears down what Load set up.
    ''' </summary>
    Private Sub frmFmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim MxCmdName As String = Nothing
        Dim LockFile As String
        If m_App Is Nothing Then Exit Sub
        m_App.DbM.ActivityCadObj.MakeCurrentOcx()
        With m_App.DbM.ActivityCadObj
            If .IsRuningCommand(MxCmdName) Then
                CloseMxCommand.CloseMxCmd(m_App.DbM.ActivityCadObj, AddressOf CallBackClose, Nothing)

                e.Cancel = True
            Else
                If m_App.UiM.BarItemManage.IsLock Then
                    Try
                        ' Any failure deleting the lock file is ignored, so closing goes on.
                        LockFile = Path.GetDirectoryName(Me.GetType().Assembly.Location) & DicKey("")
                        File.Delete(LockFile)
                    Catch ex As Exception

                    End Try

                End If
                Dim ClosedAnswer As MsgBoxResult
                Try
                    ' The ramp line and beam rebar are cleared before the prompt, so Cancel leaves
                    ' them cleared.
                    ThreePointTilt.ClearRampLine()
                    CustomRebarFun.ClearBeamRebar(True)
                    ' Yes saves and No discards, and both clear the line coordinates. Cancel ends
                    ' the pending command and keeps the form open. A failed save keeps it open too.
                    ClosedAnswer = MsgBox(DicKey(""), MsgBoxStyle.YesNoCancel, DicKey(""))
                    If ClosedAnswer = MsgBoxResult.Yes Then
                        CxDrawingManageDb.GetCxDrawingManageDb.deleteLineCoor()
                        If CxFmRevitLib.Init.IsNewWork Then
                            SaveWork()
                        Else
                            Call ProjectSave.Save()
                        End If
                    ElseIf ClosedAnswer = MsgBoxResult.No Then
                        CxDrawingManageDb.GetCxDrawingManageDb.deleteLineCoor()
                    ElseIf ClosedAnswer = MsgBoxResult.Cancel Then
                        BelneVia.Command.ExcuteCmdManager.CloseEndExcute()
                        e.Cancel = True
                        Exit Sub
                    End If
                Catch ex As Exception
                    MsgBox(ex.Message & ex.StackTrace)
                    ' Only a failure after Yes keeps the form open. A failure in the clearing
                    ' calls or after No lets closing continue.
                    If ClosedAnswer = MsgBoxResult.Yes Then
                        e.Cancel = True
                        Exit Sub
                    End If
                End Try

                Try
                    ' The backup file is deleted and IsCloseForm is set only when the close is not
                    ' cancelled. Teardown below runs even when this step fails.
                    If Not e.Cancel Then
                        File.Delete(m_App.DbM.GetProjectBakFristPath)
                        m_App.DbM.IsCloseForm = True
                    End If
                Catch ex As Exception
                    MsgBox(ex.Message & ex.StackTrace)
                End Try
                ' Disposes running commands first, then bounding data, DbM and the auto-save
                ' handler, then stops the hook.
                For Each cmd In BelneVia.Command.ExcuteCmdManager.GetRuningExcutes
                    cmd.Dispose()
                Next
                m_App.UiM.RemoveBoundingData()
                m_App.DbM.CloseAll()

                RemoveHandler m_App.DbM.AutoSaveTimeChanged, AddressOf AutoSaveTimeChanged
                HookManager.StopHook()
            End If

        End With

    End Sub

    ''' <summary>
    ''' Returns False and changes nothing when the dialog is cancelled. On OK the first drawing list
    ''' takes the file name without its extension (a chosen path ending in Tower.xyz gives Tower),
    ''' the name change is raised, the caption becomes the full path, the path is stored as the new
    ''' work, and SaveAs runs. True is returned once SaveAs returns without throwing.
    ''' </summary>
    Public Function SaveWork() As Boolean
        Dim saveFileDialog1 As New SaveFileDialog()
        saveFileDialog1.Title = DicKey("")
        saveFileDialog1.FileName = ""
        saveFileDialog1.Filter = DicKey("")
        If saveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Dim DrDrawinglist = m_App.DbM.ProjectDb.DrawingDrawingList(0)
            DrDrawinglist.Name = IO.Path.GetFileNameWithoutExtension(saveFileDialog1.FileName)

            m_App.DbM.RaiseChangeWorkName()
            Me.Text = saveFileDialog1.FileName
            CxFmRevitLib.Init.SaveNewWork(saveFileDialog1.FileName)
            ProjectSave.SaveAs()

        Else
            Return False
        End If
        Return True
    End Function


    ''' <summary>
    ''' Does nothing while UiM is still loading. The drawing manage page activates DrawingCadObj,
    ''' and every other page activates CptCadObj. The chosen control is then made current.
    ''' </summary>
    Private Sub MainRibbonControl_SelectedPageChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MainRibbonControl.SelectedPageChanged
        If m_App Is Nothing Then Exit Sub
        If m_App.UiM.IsInitLoading Then Exit Sub
        Dim actString As String = MainRibbonControl.SelectedPage.Text
        If actString = RbpDrawingManage.Text Then
            m_App.DbM.ActivityCadObj = m_App.DbM.DrawingCadObj
            DbUpdateUtil.SetActivityDrawingManager()
        Else
            m_App.DbM.ActivityCadObj = m_App.DbM.CptCadObj
            DbUpdateUtil.SetActivityModeManager()
        End If
        m_App.DbM.ActivityCadObj.MakeCurrentOcx()

    End Sub

    Private Sub MainRibbonControl_ShowCustomizationMenu(ByVal sender As Object, ByVal e As DevExpress.XtraBars.Ribbon.RibbonCustomizationMenuEventArgs) Handles MainRibbonControl.ShowCustomizationMenu
        ' Keeps the ribbon's customization menu from opening.
        e.ShowCustomizationMenu = False
    End Sub
    Private Sub tmrAutoSave_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrAutoSave.Tick
        If m_App.DbM Is Nothing Then Exit Sub
        CxDrawingManageDb.GetCxDrawingManageDb.deleteLineCoor()
        ' The timer is stopped during the save and restarted only when SaveProject returns True,
        ' so a False result leaves auto-save stopped. The line coordinates are drawn again either
        ' way.
        tmrAutoSave.Enabled = False
        If m_App.DbM.SaveProject Then
            acProjectAutoSave.Show(Me, DicKey(""), DicKey("") & m_App.DbM.ProjectSrcPath & m_App.DbM.ProjectName & DicKey("") & Date.Now.ToString(DicKey("")) & DicKey(""))
            tmrAutoSave.Enabled = True
        End If

        CxDrawingManageDb.GetCxDrawingManageDb.drawingLineCoor()
    End Sub

    ''' <summary>
    ''' Values of zero or below are ignored, because the WinForms timer rejects an interval below 1
    ''' with an exception.
    ''' </summary>
    Private Sub AutoSaveTimeChanged(sender As Object, e As EventArgs)
        Dim AutoSaveTime As Integer = m_App.DbM.SystemDb.SystemConfig.AutoSaveTime
        If AutoSaveTime > 0 Then
            tmrAutoSave.Interval = AutoSaveTime
        End If
    End Sub

    ''' <summary>
    ''' ProjectSave.Save runs first. For new work the file dialog follows. When Save returns False,
    ''' the guidance text is skipped, but the coordinates are still drawn again and a history backup
    ''' is still made.
    ''' </summary>
    Private Sub barBtnSave_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barBtnSave.ItemClick
        CxDrawingManageDb.GetCxDrawingManageDb.deleteLineCoor()
        If ProjectSave.Save Then
            If CxFmRevitLib.Init.IsNewWork Then
                ' Cancelling the file dialog draws the line coordinates again and returns here,
                ' skipping the history backup below.
                If Not SaveWork() Then
                    CxDrawingManageDb.GetCxDrawingManageDb.drawingLineCoor()
                    Exit Sub
                End If
            End If

            m_App.UiM.GuidanceTool.SetInfo(DicKey(""))
        End If
        CxDrawingManageDb.GetCxDrawingManageDb.drawingLineCoor()
        m_App.DbM.BakHistoryProject()
    End Sub

    Private Sub barBtnSaveAs_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barBtnSaveAs.ItemClick
        CxDrawingManageDb.GetCxDrawingManageDb.deleteLineCoor()
        If Not SaveWork() Then
            CxDrawingManageDb.GetCxDrawingManageDb.drawingLineCoor()
            Exit Sub
        End If
        ' After a successful Save As, this replaces the caption SaveWork set with ProjectSrcPath.
        Me.Text = m_App.DbM.ProjectSrcPath
        CxDrawingManageDb.GetCxDrawingManageDb.drawingLineCoor()

    End Sub

    Private Sub barBtnDist_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barBtnDist.ItemClick
        ' Sends a command string to whichever CAD control the current ribbon page made active, as
        ' do the next two buttons.
        m_App.DbM.ActivityCadObj.SendStringToExecute(DicKey(""))
    End Sub

    Private Sub barBtnGraphTopmost_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barBtnGraphTopmost.ItemClick
        m_App.DbM.ActivityCadObj.SendStringToExecute(DicKey(""))
    End Sub

    Private Sub barBtnGraphButtomost_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barBtnGraphButtomost.ItemClick
        m_App.DbM.ActivityCadObj.SendStringToExecute(DicKey(""))
    End Sub

    Private Sub BarChangeWindow_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarChangeWindow.ItemClick
        ' Switches between two ribbon pages: when the first page is selected the second is chosen,
        ' and otherwise the first.
        Dim tagTabName As String = DicKey("")
        If MainRibbonControl.SelectedPage.Text = tagTabName Then
            tagTabName = DicKey("")
        End If
        m_App.UiM.SetRibbonSelectPage(m_App.UiM.ActivityType, tagTabName)
    End Sub

    ''' <summary>
    ''' Reads attribute 0 of a node in the XML settings file. When its text converts to True, the
    ''' common folder is the executable's folder plus a path from another node. Otherwise an empty
    ''' folder is passed. Text that VB cannot convert to Boolean throws InvalidCastException.
    ''' </summary>
    Private Sub BtnImportDwg_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnImportDwg.ItemClick
        Dim tPath = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)
        Dim doc = New Xml.XmlDocument()
        doc.Load(tPath & DicKey(""))
        If doc Is Nothing Then Exit Sub

        Dim Node = CType(doc.SelectSingleNode(DicKey("")), Xml.XmlElement)
        Dim Att As Xml.XmlNode = Node.Attributes.Item(0)
        Dim Pin As String = Att.Value
        Dim commonFileDir = ""

        If Pin Then
            Dim UnVisibleNode = CType(doc.SelectSingleNode(DicKey("")), Xml.XmlElement)
            commonFileDir = UnVisibleNode.GetAttribute(DicKey(""))
            commonFileDir = tPath & commonFileDir

        End If

        m_App.DbM.RaiseGetFiles(Nothing, New RenraRio.CxEvent.GetFilesEventArgs(commonFileDir))
        ' Only an import that leaves drawings in the first list marks the project as not new and
        ' refreshes the floor bar items.
        If m_App.DbM.ProjectDb.DrawingDrawingList(0).DrawingDrawings.Count > 0 Then
            m_App.DbM.ProjectDb.IsNewProject = False
            m_App.UiM.BarItemManage.FloorChanged()
        End If

    End Sub

    ''' <summary>
    ''' Builds a new m_App from the executable's folder and the chosen file's folder and name. The
    ''' progress display is closed and the method returns when no DbM results. It starts with an
    ''' empty floor list and replaces the user panel with a fresh instance, which Load then docks
    ''' into PanelControl2.
    ''' </summary>
    Private Sub BtnFloorSet_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnFloorSet.ItemClick
        Dim dialog As New OpenFileDialog()
        dialog.Title = DicKey("")
        dialog.Filter = DicKey("")
        If dialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Dim fiPath = Path.GetDirectoryName(dialog.FileName) & DicKey("")
            Dim tPath = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location) & DicKey("")
            Dim proName As String = Path.GetFileNameWithoutExtension(dialog.FileName)
            LoadingProgress.SetDescription(DicKey(""))
            m_App = AIApplicationCreate.Create(tPath, fiPath, proName)
            If m_App.DbM Is Nothing Then
                LoadingProgress.Close()
                Exit Sub
            End If

            Dim FloorList As New List(Of FloorLevel)
            m_App.DbM.FloorManager = New FloorManager(FloorList)
            Dim cadInit As MXCadDrawClass.InitClass
            cadInit = New MXCadDrawClass.InitClass()
            cadInit.InitAiFm(tPath & DicKey(""))

            m_FrmMain = Me
            m_FrmMain.FrmFmMainUser.Dispose()
            m_FrmMain.FrmFmMainUser = New frmFmMainUser
            m_App.DbM.ProjectDb.IsNewProject = False
            ' A boxed Boolean is passed as sender so Load skips the user dialog.
            frmFmMain_Load(New Boolean(), Nothing)
            CxFmRevitLib.Init.SaveNewWork(fiPath)
            m_App.DbM.ProjectDb.IsNewProject = False
            m_App.UiM.BarItemManage.FloorChanged()

        Else
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' With no drawings it shows a message, asks for files with an empty folder and returns. At
    ''' level 0 it only shows a message and still continues. Segmentation always runs on
    ''' DrawingCadObj, whichever control is active.
    ''' </summary>
    Private Sub BtnDrawingSplitAuto_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnDrawingSplitAuto.ItemClick
        If m_App.DbM.ProjectDb.GetDrawings.Count = 0 Then
            MsgBox(DicKey(""), , DicKey(""))
            m_App.DbM.RaiseGetFiles(Nothing, New RenraRio.CxEvent.GetFilesEventArgs(""))
            Exit Sub
        ElseIf m_App.UiM.ActivityDwgNode.NetNode.Level = 0 Then
            MsgBox(DicKey(""), MsgBoxStyle.Information, DicKey(""))
        End If
        BelneVia.Command.ExcuteCmdManager.Excute(m_App.DbM.DrawingCadObj, GetType(CxDrawingManage.AutoSegmentation))
    End Sub

End Class
