Imports AxMxDrawXLib
Imports MxDrawXLib
Imports RaldaZa.MxBase.MxGraphic

''' <summary>Sheets found and named by GetBorder.</summary>
Public Class BorderTests

    Private Shared Sub DrawSquare(cad As AxMxDrawX, x As Double)
        cad.DrawLine(x, 0, x + 10000, 0)
        cad.DrawLine(x + 10000, 0, x + 10000, 10000)
        cad.DrawLine(x + 10000, 10000, x, 10000)
        cad.DrawLine(x, 10000, x, 0)
    End Sub

    Private Shared Sub DrawTitle(cad As AxMxDrawX, x As Double, y As Double, text As String, height As Double)
        cad.DrawText(x, y, text, height, 0, MCAD_McHorizontalAlignment.mcHorizontalAlignmentCenter, MCAD_McVerticalAlignment.mcVerticalAlignmentMiddle)
    End Sub

    <Fact>
    Public Sub GetPlaneSegmentation_SplitsPlansAtWideGapsAndNamesThemByNearTitles()
        Using cad As New AxMxDrawX()
            ' Two plans 20000 apart, each with a title 2000 below it; a third title lies far from both.
            DrawSquare(cad, 0)
            DrawSquare(cad, 30000)
            DrawTitle(cad, 5000, -2000, "一层平面图", 500)
            DrawTitle(cad, 35000, -2000, "二层平面图", 500)
            DrawTitle(cad, 20000, 30000, "三层平面图", 500)
            cad.DrawText(5000, -1200, "说明", 300, 0, MCAD_McHorizontalAlignment.mcHorizontalAlignmentCenter, MCAD_McVerticalAlignment.mcVerticalAlignmentMiddle)
            cad.MakeCurrentOcx()
            Dim border As New GetBorder With {.DisAxisToBz = 3000}
            Dim sheets = border.GetPlaneSegmentation(cad, GraphicConstruct.ConstructPoint(-5000, -5000), GraphicConstruct.ConstructPoint(45000, 35000), "平面图$", "", "", True)
            Assert.Equal({"一层平面图", "二层平面图"}, sheets.Select(Function(s) s.StrTuming))
            Assert.Equal({0.0, 30000.0}, sheets.Select(Function(s) s.Keyvalue.Key.x))
            Assert.Equal({10000.0, 10000.0}, sheets.Select(Function(s) s.Keyvalue.Value.y))
            Assert.All(sheets, Sub(s) Assert.True(s.Keyvalue.Key.y < -2000))
            Assert.Equal(2, border.EntityList.Count)
        End Using
    End Sub

    <Fact>
    Public Sub GetDrawingFrameSegmentation_TakesTallestMatchingTextOfEachFrame()
        Using cad As New AxMxDrawX()
            DrawTitle(cad, 5000, 1000, "一层平面图", 500)
            DrawTitle(cad, 5000, 2000, "一层梁配筋图", 800)
            DrawTitle(cad, 5000, 3000, "结构说明", 900)
            cad.MakeCurrentOcx()
            Dim frames As New Dictionary(Of MxDrawPoint, MxDrawPoint)
            frames.Add(GraphicConstruct.ConstructPoint(0, 0), GraphicConstruct.ConstructPoint(10000, 5000))
            frames.Add(GraphicConstruct.ConstructPoint(20000, 0), GraphicConstruct.ConstructPoint(30000, 5000))
            Dim sheets = New GetBorder().GetDrawingFrameSegmentation(cad, frames, "图$", "说明", "", False)
            ' "结构说明" is the tallest but excluded; the empty frame keeps an empty title.
            Assert.Equal({"一层梁配筋图", ""}, sheets.Select(Function(s) s.StrTuming))
        End Using
    End Sub

End Class
