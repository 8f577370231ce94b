Imports AxMxDrawXLib
Imports BelneVia.Command
Imports MxDrawXLib
Imports CxFmLib

' The edit commands of GeneralFunction on the component drawing, answered through the stand-in's
' command line. The entities are picked first, as with grips, so no selection prompt is asked;
' Esc on the command line ends the command at the prompt it asks next.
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

    <Fact>
    Public Sub Move_FromABasePointToAnother_ShiftsThePickedEntity()
        Dim cad As AxMxDrawX = Nothing
        Dim app = Session(cad)
        Dim id = cad.DrawLine(0, 0, 100, 0)
        cad.AddCurrentSelect(id, True, False)
        cad.SendStringToExecute("0,0" & vbLf & "50,20" & vbLf)
        EndWithEsc(cad, Sub() GeneralFunction.GetMove(cad, Nothing))
        Assert.Equal("50,20-150,20", Ends(cad, id))
        app.DbM.CloseAll()
    End Sub

    <Fact>
    Public Sub Rotate_ByTheAngleOfTheSecondPoint_TurnsThePickedEntity()
        Dim cad As AxMxDrawX = Nothing
        Dim app = Session(cad)
        Dim id = cad.DrawLine(0, 0, 100, 0)
        cad.AddCurrentSelect(id, True, False)
        cad.SendStringToExecute("0,0" & vbLf & "0,10" & vbLf)
        EndWithEsc(cad, Sub() GeneralFunction.GetRotate(cad, Nothing))
        Assert.Equal("0,0-0,100", Ends(cad, id))
        app.DbM.CloseAll()
    End Sub

    <Fact>
    Public Sub Delete_ErasesThePickedEntity_AndLeavesTheOthers()
        Dim cad As AxMxDrawX = Nothing
        Dim app = Session(cad)
        Dim gone = cad.DrawLine(0, 0, 100, 0)
        Dim kept = cad.DrawLine(0, 50, 100, 50)
        cad.AddCurrentSelect(gone, True, False)
        EndWithEsc(cad, Sub() GeneralFunction.GetDelete(cad, Nothing))
        Dim all As New MxDrawSelectionSet
        all.AllSelect()
        Assert.Equal({kept}, Enumerable.Range(0, all.Count).Select(Function(i) all.Item(i).ObjectID).ToArray())
        app.DbM.CloseAll()
    End Sub

    ' The copy stays where the entity was and the entity goes to the new point; a second round picks
    ' the copy and Esc at its base point ends the command.
    <Fact>
    Public Sub Copy_FromABasePointToAnother_LeavesACopyBehind()
        Dim cad As AxMxDrawX = Nothing
        Dim app = Session(cad)
        Dim id = cad.DrawLine(0, 0, 100, 0)
        cad.AddCurrentSelect(id, True, False)
        cad.SendStringToExecute("0,0" & vbLf & "50,20" & vbLf & "100,0" & vbLf & vbLf)
        EndWithEsc(cad, Sub() GeneralFunction.GetCopy(cad, Nothing))
        Dim all As New MxDrawSelectionSet
        all.AllSelect()
        Dim lines = Enumerable.Range(0, all.Count).Select(Function(i) all.Item(i)).OfType(Of MxDrawLine)()
        Assert.Equal({"0,0-100,0", "50,20-150,20"}, lines.Select(Function(l) Ends(cad, l.ObjectID)).OrderBy(Function(t) t).ToArray())
        app.DbM.CloseAll()
    End Sub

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
End Class
