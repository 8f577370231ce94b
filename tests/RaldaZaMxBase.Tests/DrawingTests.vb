Imports AxMxDrawXLib
Imports MxDrawXLib
Imports RaldaZa.MxBase.Layer
Imports RaldaZa.MxBase.MxGraphic

''' <summary>Layer and selection queries on a drawing held by the control stand-in.</summary>
Public Class DrawingTests

    <Fact>
    Public Sub GetLayersByPrifix_ListsMatchingLayersOrNothing()
        Using cad As New AxMxDrawX()
            cad.AddLayer("WALL_1")
            cad.AddLayer("BEAM_1")
            cad.AddLayer("WALL_2")
            Assert.Equal("WALL_1,WALL_2", LayerOperate.GetLayersByPrifix(cad, "WALL_"))
            Assert.Null(LayerOperate.GetLayersByPrifix(cad, "COLUMN"))
        End Using
    End Sub

    <Fact>
    Public Sub GetEntityOfRect_CrossingWindowAndLayer()
        Using cad As New AxMxDrawX()
            cad.AddLayer("BEAM")
            cad.DrawLine(0, 0, 10, 0)
            cad.LayerName = "BEAM"
            cad.DrawLine(0, 2, 3, 2)
            cad.DrawLine(100, 100, 110, 100)
            cad.MakeCurrentOcx()
            Dim minPt As MxDrawPoint = GraphicConstruct.ConstructPoint(-1, -1)
            Dim maxPt As MxDrawPoint = GraphicConstruct.ConstructPoint(5, 5)
            ' The box holds half of the first line and all of the second: a crossing selection
            ' takes both, a window only the second, and the layer filter only the BEAM one.
            Assert.Equal(2, GraphicFilter.GetEntityOfRect(minPt, maxPt).Count)
            Assert.Equal(1, GraphicFilter.GetEntityOfRect(minPt, maxPt, "", Nothing, False).Count)
            Dim onBeam As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfRect(minPt, maxPt, "BEAM")
            Assert.Equal(1, onBeam.Count)
            Assert.Equal("BEAM", onBeam(0).Layer)
        End Using
    End Sub

    <Fact>
    Public Sub GetEntityOfXData_WithoutLayerOrTypeFindsTheTaggedEntity()
        Using cad As New AxMxDrawX()
            Dim tagged = TryCast(cad.ObjectIdToObject(cad.DrawLine(0, 0, 10, 0)), MxDrawEntity)
            tagged.SetxDataLong("TAG", 0, 5)
            cad.DrawLine(0, 5, 10, 5)
            cad.MakeCurrentOcx()
            ' Layer and type are left at their defaults, so neither narrows the search.
            Dim found As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfXData("TAG", 5)
            Assert.Equal(1, found.Count)
            Assert.Equal(tagged.ObjectID, found(0).ObjectID)
        End Using
    End Sub

End Class
