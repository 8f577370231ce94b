Imports AxMxDrawXLib
Imports BelneVia.Command
Imports MxDrawXLib
Imports CxFmLib

' The edit commands of GeneralFunction on the component drawing, answered through the stand-in's
' command line (move, rotate, delete and copy are tried through the main window's buttons, 011's
' EditButtonTests); Esc on the command line ends the command at the prompt it asks next.
Public Class EditTests

    Private Shared Function Session(ByRef cad As AxMxDrawX) As AlriDor.AIApplication
        Dim app = RebarTextTests.OpenSession("E")
        Dim bar As New DevExpress.XtraBars.Bar()
        bar.AddItem(New DevExpress.XtraBars.BarStaticItem())
        app.UiM.GuidanceTool = New AlriDor.GuidanceTool(bar)
        cad = app.CptCadObj
        cad.MakeCurrentOcx()
        ExcuteCmdManager.InitDta()
        Return app
    End Function

    ''' <summary>Runs the command; when it asks beyond the answers queued, Esc is pressed on the command line.</summary>
    Private Shared Sub EndWithEsc(cad As AxMxDrawX, command As Action)
        Dim box = cad.Controls.Cast(Of System.Windows.Forms.Control)().SelectMany(Function(c) c.Controls.Cast(Of System.Windows.Forms.Control)()).OfType(Of System.Windows.Forms.TextBox)().Single()
        Dim keyDown = GetType(System.Windows.Forms.Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Using timer As New System.Windows.Forms.Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub() If cad.IsRuningCommand() Then keyDown.Invoke(box, {New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Escape)})
            timer.Start()
            command()
        End Using
    End Sub

    Private Shared Function Ends(cad As AxMxDrawX, id As Long) As String
        Dim ln = CType(cad.ObjectIdToObject(id), MxDrawLine)
        Return String.Format("{0:0},{1:0}-{2:0},{3:0}", ln.StartPoint.x, ln.StartPoint.y, ln.EndPoint.x, ln.EndPoint.y)
    End Function

    ' The first click takes the base line, the second the component's edge: the component turns
    ' parallel to the base line about the foot of the click and moves onto the line.
    <Fact>
    Public Sub Align_TurnsAComponentParallelToTheBaseLine_AndPutsItOnIt()
        Dim cad As AxMxDrawX = Nothing
        Dim app = Session(cad)
        cad.DrawLine(0, 0, 1000, 0)
        Dim id = cad.DrawLine(500, 100, 500 + 100 * Math.Cos(Math.PI / 6), 100 + 100 * Math.Sin(Math.PI / 6))
        cad.SendStringToExecute("10,0" & vbLf & "500,100" & vbLf)
        EndWithEsc(cad, Sub() Call New GeneralFunction().GetAlignment(cad, Nothing))
        Assert.Equal("500,0-600,0", Ends(cad, id))
        app.DbM.CloseAll()
    End Sub

    Private Shared Function Outline(ParamArray xy() As Double) As MxDrawPolyline
        Dim pl As New MxDrawPolyline
        For i = 0 To xy.Length - 1 Step 2
            Dim pt As New MxDrawPoint
            pt.x = xy(i)
            pt.y = xy(i + 1)
            pl.AddVertexAt(pt, 0, -1, -1)
        Next
        Return pl
    End Function

    ' The outline that confirming a board edit chains from its edges carries no curve list of its
    ' own, so the crossing check tests its own segments: a plain closed outline passes, a bow tie
    ' does not.
    <Fact>
    Public Sub EditBoard_ClosedOutlineOfTheEditedEdges_PassesTheCrossingCheck()
        Assert.True(EditBoard.JudgeIsCross(Outline(0, 0, 1000, 0, 1000, 800, 0, 800, 0, 0)))
        Assert.False(EditBoard.JudgeIsCross(Outline(0, 0, 1000, 800, 1000, 0, 0, 800, 0, 0)))
    End Sub
End Class
