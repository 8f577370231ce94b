Imports MxDrawXLib

Namespace MxGraphic
    ''' <summary>Changes made to drawing objects.</summary>
    Public Module GraphicEdit

        ''' <summary>Stores the hatch's transparency (0 opaque to 255 clear) in its "transparency" property.</summary>
        Public Sub SetHatchTransparency(hatch As MxDrawHatch, transparency As Integer)
            Dim rb As MxDrawResbuf = New MxDrawResbuf()
            rb.AddLong(Math.Max(0, Math.Min(255, transparency)))
            hatch.SetProp("transparency", rb)
        End Sub

        ''' <summary>The colour the entity shows: its own, or its layer's when it is ByLayer.</summary>
        Public Function GetEntityColor(entity As MxDrawEntity) As MxDrawMcCmColor
            Dim color As MxDrawMcCmColor = entity.TrueColor
            If color.IsByLayer() AndAlso entity.Database IsNot Nothing Then
                Dim rec As MxDrawLayerTableRecord = TryCast(entity.Database.GetLayerTable().GetAt(entity.Layer, False), MxDrawLayerTableRecord)
                If rec IsNot Nothing Then Return rec.Color
            End If
            Return color
        End Function

        ''' <summary>
        ''' Copies the entities into the target drawing as one block reference on layerName,
        ''' moved by offset. An empty blockName takes a new numbered name.
        ''' </summary>
        Public Function CopyEntityToMxCadObj(sourceCad As AxMxDrawXLib.AxMxDrawX, targetCad As AxMxDrawXLib.AxMxDrawX, layerName As String, entities As IEnumerable(Of MxDrawEntity), offset As MxDrawVector3d, blockName As String) As MxDrawBlockReference
            Dim moved As New List(Of MxDrawEntity)
            Dim mat As MxDrawMatrix3d = New MxDrawMatrix3d()
            mat.Translation(offset)
            For Each ent In entities
                If ent Is Nothing Then Continue For
                Dim copy As MxDrawEntity = ent.Clone()
                copy.TransformBy(mat)
                moved.Add(copy)
            Next
            If Not String.IsNullOrEmpty(layerName) AndAlso Not Layer.LayerOperate.IsHaveLayer(targetCad, layerName) Then
                targetCad.AddLayer(layerName)
            End If
            Dim blockRef As MxDrawBlockReference = GraphicConstruct.ConstructBlockReference(targetCad, moved, GraphicConstruct.ConstructPoint(0, 0), blockName, False, True)
            If blockRef IsNot Nothing Then targetCad.DrawEntity(blockRef)
            If blockRef IsNot Nothing AndAlso Not String.IsNullOrEmpty(layerName) Then blockRef.Layer = layerName
            Return blockRef
        End Function

    End Module
End Namespace
