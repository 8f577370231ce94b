Imports System.Reflection
Imports System.Windows.Forms
Imports AlvoRa
Imports MxDrawXLib

' The edit buttons of the main window on two brick walls recognised from their wall lines and a plain
' line: the first wall is picked beforehand (as with grips), the line is picked on the CAD control's
' command line and the pick ended with Enter; Esc on the command line ends the command.
Public Class EditButtonTests

    Private Shared ReadOnly KeyDown As MethodInfo = GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance)

    ''' <summary>Walls at y = 100 and 3100 (lines 0/200 and 3000/3200), the line 0,6000-6000,6000; the first wall picked.</summary>
    Private Shared Function Drawing(frm As frmFmMain) As AxMxDrawXLib.AxMxDrawX
        frm.MainRibbonControl.SelectedPage = frm.RibbonPage1
        MainWindowTests.AddRegion("砌体墙")
        Dim cad = m_App.CptCadObj
        cad.LayerName = "WALL"
        For Each y In {0, 200, 3000, 3200}
            cad.DrawLine(0, y, 6000, y)
        Next
        m_App.DbM.RefreshLayerManage()
        frm.BtnSupplementRecoBrickWall.PerformClick()
        cad.LayerName = "0"
        cad.DrawLine(0, 6000, 6000, 6000)
        ' The recognition's own timers (closing its command) run out before the wall is picked.
        Dim quiet = Now.AddMilliseconds(300)
        While Now < quiet
            Application.DoEvents()
        End While
        Dim first = Entities(cad).OfType(Of MxDrawCustomEntity)().Single(Function(w) w.GetPoint("ptVertex1").y = 100)
        cad.AddCurrentSelect(first.ObjectID, True, False)
        Return cad
    End Function

    Private Shared Function Entities(cad As AxMxDrawXLib.AxMxDrawX) As IEnumerable(Of MxDrawEntity)
        Dim all As New MxDrawSelectionSet
        all.AllSelect()
        Return Enumerable.Range(0, all.Count).Select(Function(i) all.Item(i)).ToList()
    End Function

    ''' <summary>The walls' and the plain lines' ends, sorted; no preview block reference may be left.</summary>
    Private Shared Function Shapes(cad As AxMxDrawXLib.AxMxDrawX) As String()
        Dim ents = Entities(cad)
        Assert.Empty(ents.OfType(Of MxDrawBlockReference)())
        Dim walls = ents.OfType(Of MxDrawCustomEntity)().Where(Function(w) w.GetLong("nCount") = 2).Select(Function(w) Ends(w.GetPoint("ptVertex1"), w.GetPoint("ptVertex2")))
        Dim lines = ents.OfType(Of MxDrawLine)().Where(Function(l) l.Layer = "0").Select(Function(l) Ends(l.StartPoint, l.EndPoint))
        Return walls.Concat(lines).OrderBy(Function(s) s).ToArray()
    End Function

    Private Shared Function Ends(a As MxDrawPoint, b As MxDrawPoint) As String
        Return String.Format("{0:0},{1:0}-{2:0},{3:0}", a.x, a.y, b.x, b.y)
    End Function

    ''' <summary>
    ''' Clicks the button with the answers (lines split by "|") waiting on the command line; whenever
    ''' the command asks beyond them, Esc is pressed on the command line (three times at most).
    ''' Returns how often it was pressed.
    ''' </summary>
    Private Shared Function ClickToEsc(cad As AxMxDrawXLib.AxMxDrawX, button As DevExpress.XtraBars.BarButtonItem, answers As String) As Integer
        Dim box = CommandLine(cad)
        Dim escs = 0
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    If Not cad.IsRuningCommand() OrElse escs = 3 Then Return
                    escs += 1
                    KeyDown.Invoke(box, {New KeyEventArgs(Keys.Escape)})
                End Sub
            timer.Start()
            cad.SendStringToExecute(answers.Replace("|", vbLf) & vbLf)
            button.PerformClick()
        End Using
        Return escs
    End Function

    Private Shared Function CommandLine(c As Control) As TextBox
        For Each k As Control In c.Controls
            Dim box = If(TryCast(k, TextBox), CommandLine(k))
            If box IsNot Nothing Then Return box
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub MoveButton_MovesThePickedWallAndThenTheLinePickedOnTheCommandLine()
        Dim frm = MainWindowTests.OpenMainWindow()
        Try
            Dim cad = Drawing(frm)

            Assert.Equal(1, ClickToEsc(cad, frm.BtnFunctionMove, "0,0|0,100|3000,6000||0,0|100,0"))

            Assert.Equal({"0,200-6000,200", "0,3100-6000,3100", "100,6000-6100,6000"}, Shapes(cad))
        Finally
            frm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub CopyButton_LeavesACopyOfTheWallAndOfTheLineBehind()
        Dim frm = MainWindowTests.OpenMainWindow()
        Try
            Dim cad = Drawing(frm)

            Assert.Equal(1, ClickToEsc(cad, frm.BtnFunctionCopy, "0,0|0,1000|3000,6000||0,0|100,0"))

            Assert.Equal({"0,100-6000,100", "0,1100-6000,1100", "0,3100-6000,3100", "0,6000-6000,6000", "100,6000-6100,6000"}, Shapes(cad))
        Finally
            frm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub RotateButton_TurnsTheWallAndTheLineAboutTheirBasePoints()
        Dim frm = MainWindowTests.OpenMainWindow()
        Try
            Dim cad = Drawing(frm)

            Assert.Equal(1, ClickToEsc(cad, frm.BtnFunctionRotate, "0,100|0,200|3000,6000||0,6000|-10,6000"))

            Assert.Equal({"0,100-0,6100", "0,3100-6000,3100", "0,6000--6000,6000"}, Shapes(cad))
        Finally
            frm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub DeleteButton_ErasesThePickedWallAndThenTheLinePickedOnTheCommandLine()
        Dim frm = MainWindowTests.OpenMainWindow()
        Try
            Dim cad = Drawing(frm)

            Assert.Equal(1, ClickToEsc(cad, frm.BtnDelete, "3000,6000|"))

            Assert.Equal({"0,3100-6000,3100"}, Shapes(cad))
        Finally
            frm.Dispose()
        End Try
    End Sub

End Class
