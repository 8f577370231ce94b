Imports Draw = MXCadDrawClass.MXCadDrawClass

Public Class RoundTripTests
    <Fact> Public Sub PolylineGoesToTaggedLinesAndComesBack()
        Dim cad As New Draw()
        Dim pl As New CadLib.PolyLineBlock With {.ps = {New CadLib.PointDouble(0, 0), New CadLib.PointDouble(10, 0), New CadLib.PointDouble(10, 5)}}
        cad.DrawObj(pl, 7)
        Dim ents = cad.GetAllEntity()
        Assert.Equal(2, ents.Count)
        For i = 0 To 1
            Assert.Equal(7, cad.GetEntityType(ents(i).ObjectID))
            Dim back As CadLib.PolyLineBlock = Draw.GetGraphyByEntity(ents(i))
            Assert.Equal(pl.ps(i).X, back.ps(0).X) : Assert.Equal(pl.ps(i).Y, back.ps(0).Y)
            Assert.Equal(pl.ps(i + 1).X, back.ps(1).X) : Assert.Equal(pl.ps(i + 1).Y, back.ps(1).Y)
        Next
        ' A new object starts from an empty scratch drawing.
        Assert.Empty(New Draw().GetAllEntity())
    End Sub

    <Fact> Public Sub ArcKeepsItsAnglesThroughTheMirror()
        Dim cad As New Draw()
        Dim arc = CType(Draw.ConstructGraphy(New CadLib.PointDouble(5, 5), 2, 30, 120), CadLib.ArcBlock)
        cad.DrawObj(arc, 1)
        Dim mx As MxDrawArc = cad.GetAllEntity().Single()
        Assert.Equal(30.0, mx.StartAngle * 180 / Math.PI, 6)
        Assert.Equal(120.0, mx.EndAngle * 180 / Math.PI, 6)
    End Sub

    <Fact> Public Sub TextComesBackWithItsStringPlaceAndAngle()
        Dim t As New MxDrawText
        t.TextString = "KL1"
        t.Position = Draw.PointDoubleToMxDrawPoint(New CadLib.PointDouble(3, 4))
        t.Rotation = -Math.PI / 2
        Dim back As CadLib.TextObjectBlock = Draw.GetGraphyByEntity(t)
        Assert.Equal("KL1", back.TextStr)
        Assert.Equal(3.0, back.X) : Assert.Equal(4.0, back.Y)
        Assert.Equal(270, back.Angle)
        Assert.True(back.DblMbr.XMax > back.DblMbr.XMin)
    End Sub

    <Fact> Public Sub InitAiFmReadsTheSettingsBesideTheProgram()
        Dim dir = IO.Path.GetDirectoryName(GetType(CadLib.InitClass).Assembly.Location) & IO.Path.DirectorySeparatorChar
        Call New Global.MXCadDrawClass.InitClass().InitAiFm(dir)
        Assert.ThrowsAny(Of IO.IOException)(Sub() Call New Global.MXCadDrawClass.InitClass().InitAiFm(dir & "missing" & IO.Path.DirectorySeparatorChar))
    End Sub
End Class
