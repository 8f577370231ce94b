Imports AxMxDrawXLib
Imports MxDrawXLib
Imports BelneVia.Geometry

Public Class MxDbOperationTests
    <Fact>
    Public Sub RemarkIsKeptInTheDrawing()
        Using cad As New AxMxDrawX
            Assert.Equal("", MxDbOperation.GetDatabaseRemark(cad))
            MxDbOperation.SetDatabaseRemark(cad, "first")
            MxDbOperation.SetDatabaseRemark(cad, "second")
            Assert.Equal("second", MxDbOperation.GetDatabaseRemark(cad))
        End Using
    End Sub

    <Fact>
    Public Sub TextsOfABlockComeWithTheBlockAsHost()
        Using cad As New AxMxDrawX
            Dim db = cad.GetDatabase()
            Dim blk = db.GetBlockTable().Add("TAG")
            Dim t As New MxDrawText
            t.TextString = "KL1(2)"
            blk.AddEntity(t)
            Dim refId = db.CurrentSpace().InsertBlock(0, 0, "TAG", 1, 0).ObjectID
            Dim txtId = cad.DrawText(5, 5, "L2", 100, 0, 0, 0)
            Dim found As New List(Of CxText)
            MxDbOperation.GetTextData(New List(Of MxDrawEntity) From {cad.ObjectIdToObject(refId), cad.ObjectIdToObject(txtId)}, found)
            Assert.Equal(New String() {"KL1(2)", "L2"}, found.Select(Function(x) x.TextString).ToArray())
            Assert.Equal(refId, found(0).Reference)
            Assert.Equal(txtId, found(1).Id)
        End Using
    End Sub

    <Fact>
    Public Sub SideOfALine()
        Dim p0 As New MxDrawPoint With {.x = 0, .y = 0}
        Dim p1 As New MxDrawPoint With {.x = 10, .y = 0}
        Assert.Equal(RaldaZa.MxBase.MDM.Common.COMMON_POINT_RIGHT, MxDbOperation.JudgePtOrientation(p0, p1, New MxDrawPoint With {.x = 3, .y = 2}))
        Assert.Equal(RaldaZa.MxBase.MDM.Common.COMMON_POINT_LEFT, MxDbOperation.JudgePtOrientation(p0, p1, New MxDrawPoint With {.x = 3, .y = -2}))
        Assert.Equal(RaldaZa.MxBase.MDM.Common.COMMON_POINT_IN_LINE, MxDbOperation.JudgePtOrientation(p0, p1, New MxDrawPoint With {.x = 30, .y = 0}))
    End Sub
    <Fact>
    Public Sub EntitiesReduceToLinesArcsAndTexts()
        Using cad As New AxMxDrawX
            Dim db = cad.GetDatabase()
            Dim blk = db.GetBlockTable().Add("B1")
            Dim t As New MxDrawText
            t.TextString = "A"
            blk.AddEntity(t)
            blk.AddEntity(New MxDrawCircle With {.Center = New MxDrawPoint With {.x = 0, .y = 0}, .Radius = 5})
            Dim br = db.CurrentSpace().InsertBlock(100, 0, "B1", 1, 0)
            Dim pl As New MxDrawPolyline
            pl.AddVertexAt(New MxDrawPoint With {.x = 0, .y = 0})
            pl.AddVertexAt(New MxDrawPoint With {.x = 10, .y = 0}, 1)
            pl.AddVertexAt(New MxDrawPoint With {.x = 10, .y = 10})
            Dim lines As New List(Of MxDrawLine), arcs As New List(Of MxDrawArc), texts As New List(Of MxDrawText), circles As New List(Of MxDrawCircle)
            MxDbOperation.GetBaseData(New List(Of MxDrawEntity) From {pl, br}, lines, arcs, texts, circles)
            Assert.Equal(1, lines.Count)
            Assert.Equal(1, arcs.Count)
            Assert.Equal("A", texts.Single().TextString)
            Assert.Equal(100.0, circles.Single().Center.x, 6)
        End Using
    End Sub

End Class
