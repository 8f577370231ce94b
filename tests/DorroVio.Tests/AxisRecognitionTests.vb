Imports AxMxDrawXLib
Imports MxDrawXLib
Imports RaldaZa.MxBase.MxGraphic
Imports RenraRio.XDbInstance

''' <summary>Axis grids drawn in the control stand-in and recognised by AiRecoAxis.</summary>
Public Class AxisRecognitionTests

    ' Axes 1-3 run up at x = 0, 6000, 12000 and A-C across at y = 0, 6000, 12000, each from -1000 to
    ' 13000. A bubble sits at the top or left end: a 1000 leader on from the axis end, then a circle
    ' of radius 400 with the name in it.
    Private Shared Function DrawGrid(cad As AxMxDrawX, skipBubble As String, Optional polylineAxis As String = "") As AxisParam
        Dim names() As String = {"1", "2", "3", "A", "B", "C"}
        For i As Integer = 0 To 2
            Dim c As Double = i * 6000
            If names(i) = polylineAxis Then
                ' The axis drawn as a two-point polyline instead of a line.
                Dim pl As New MxDrawPolyline
                pl.AddVertexAt(GraphicConstruct.ConstructPoint(c, -1000))
                pl.AddVertexAt(GraphicConstruct.ConstructPoint(c, 13000))
                cad.DrawEntity(pl)
            Else
                cad.DrawLine(c, -1000, c, 13000)
            End If
            cad.DrawLine(-1000, c, 13000, c)
            If names(i) <> skipBubble Then DrawBubble(cad, c, 13000, 0, 1, names(i))
            If names(i + 3) <> skipBubble Then DrawBubble(cad, -1000, c, -1, 0, names(i + 3))
        Next
        cad.MakeCurrentOcx()
        Return New AxisParam With {.CadObj = cad, .MinPt = GraphicConstruct.ConstructPoint(-5000, -5000),
            .MaxPt = GraphicConstruct.ConstructPoint(20000, 20000), .IsExplode = False}
    End Function

    Private Shared Sub DrawBubble(cad As AxMxDrawX, x As Double, y As Double, dx As Double, dy As Double, name As String)
        cad.DrawLine(x, y, x + dx * 1000, y + dy * 1000)
        Dim cx As Double = x + dx * 1400, cy As Double = y + dy * 1400
        cad.DrawCircle(cx, cy, 400)
        cad.DrawText(cx, cy, name, 350, 0, MCAD_McHorizontalAlignment.mcHorizontalAlignmentCenter, MCAD_McVerticalAlignment.mcVerticalAlignmentMiddle)
    End Sub

    Private Shared Function Describe(axis As XInstanceAxis) As String
        Dim pl As MxDrawPolyline = axis.Location
        Dim p0 As MxDrawPoint = pl.GetPointAt(0), p1 As MxDrawPoint = pl.GetPointAt(1)
        Dim ends As String = If(axis.EndShow = EndShow.Start, "Start", If(axis.EndShow = EndShow.End, "End", If(axis.EndShow = EndShow.All, "All", "None")))
        Return String.Format("{0}:{1},{2}-{3},{4}:{5}", axis.DisPlayName, p0.x, p0.y, p1.x, p1.y, ends)
    End Function

    <Fact>
    Public Sub GetAxisData_NamesEveryAxisOfTheGrid()
        Using cad As New AxMxDrawX()
            Dim found = New AiRecoAxis(DrawGrid(cad, "")).GetAxisData().GetListAxisInstance().Select(AddressOf Describe).OrderBy(Function(s) s).ToList()
            ' Each axis reaches to the bubble end of its leader. Its ends are ordered lower-left
            ' first, so the bubbles of 1-3 are at the end and those of A-C at the start.
            Assert.Equal({"1:0,-1000-0,14000:End", "2:6000,-1000-6000,14000:End", "3:12000,-1000-12000,14000:End",
                          "A:-2000,0-13000,0:Start", "B:-2000,6000-13000,6000:Start", "C:-2000,12000-13000,12000:Start"}, found)
        End Using
    End Sub

    <Fact>
    Public Sub GetAxisData_AxisDrawnAsAPolylineDoesNotStopTheRecognition()
        Using cad As New AxMxDrawX()
            Dim found = New AiRecoAxis(DrawGrid(cad, "", "2")).GetAxisData().GetListAxisInstance()
            Assert.Equal({"1", "2", "3", "A", "B", "C"}, found.Select(Function(a) a.DisPlayName).OrderBy(Function(n) n))
        End Using
    End Sub

    <Fact>
    Public Sub GetAxisData_AxisWithoutBubbleIsKeptUnnamed()
        Using cad As New AxMxDrawX()
            Dim found = New AiRecoAxis(DrawGrid(cad, "2")).GetAxisData().GetListAxisInstance()
            Assert.Equal(6, found.Count)
            Dim unnamed = found.Where(Function(a) a.DisPlayName Is Nothing).ToList()
            Assert.Single(unnamed)
            Assert.Equal(":6000,-1000-6000,13000:None", Describe(unnamed(0)))
            Assert.Equal({"1", "3", "A", "B", "C"}, found.Select(Function(a) a.DisPlayName).Where(Function(n) n IsNot Nothing).OrderBy(Function(n) n))
        End Using
    End Sub

    <Fact>
    Public Sub GetAxisData_BubbleWithoutAxisLineGivesAnAxis10000PastItsLeader()
        Using cad As New AxMxDrawX()
            ' Only the bubble of axis 2 is drawn: its leader runs up from (6000, 13000) to 14000.
            DrawBubble(cad, 6000, 13000, 0, 1, "2")
            cad.MakeCurrentOcx()
            Dim param As New AxisParam With {.CadObj = cad, .MinPt = GraphicConstruct.ConstructPoint(-5000, -5000),
                .MaxPt = GraphicConstruct.ConstructPoint(20000, 20000), .IsExplode = False}
            Dim found = New AiRecoAxis(param).GetAxisData().GetListAxisInstance().Select(AddressOf Describe).ToList()
            ' With no line under the leader, the axis is its last segment extended 10000 past its end.
            Assert.Equal({"2:6000,3000-6000,14000:End"}, found)
        End Using
    End Sub

End Class
