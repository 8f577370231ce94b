Imports MxDrawXLib
Imports RaldaZa.MxBase.MxMath

Namespace MxGraphic
    ''' <summary>Measures read from drawing objects.</summary>
    Public Module GraphicParameter

        ''' <summary>Point the text turns about: the insertion point, or the alignment point for aligned text.</summary>
        Private Function Anchor(text As MxDrawText) As MxDrawPoint
            If CInt(text.HorizontalMode) = 0 AndAlso CInt(text.VerticalMode) = 0 Then Return text.Position
            Return text.AlignmentPoint
        End Function

        ''' <summary>
        ''' Corners of the text's own box (turned with the text): lower-left, lower-right,
        ''' upper-right, upper-left as read along the text.
        ''' </summary>
        Public Function GetTextBoundPts(text As MxDrawText) As MxDrawPoint()
            Dim flat As MxDrawText = CType(text.Clone(), MxDrawText)
            flat.Rotation = 0
            Dim minPt As MxDrawPoint = Nothing, maxPt As MxDrawPoint = Nothing
            flat.GetBoundingBox(minPt, maxPt)
            Dim a As MxDrawPoint = Anchor(text)
            Dim ang As Double = GeometryMath.RadianToAngle(text.Rotation)
            Return New MxDrawPoint() {
                GeometryMath.RotatePoint(a, minPt, ang),
                GeometryMath.RotatePoint(a, GeometryMath.NewPt(maxPt.x, minPt.y), ang),
                GeometryMath.RotatePoint(a, maxPt, ang),
                GeometryMath.RotatePoint(a, GeometryMath.NewPt(minPt.x, maxPt.y), ang)}
        End Function

        ''' <summary>Length of the text along its direction.</summary>
        Public Function GetTextLength(text As MxDrawText) As Double
            Dim pts As MxDrawPoint() = GetTextBoundPts(text)
            Return GeometryMath.CalcDistance(pts(0), pts(1))
        End Function

        Public Function GetTextCenterPt(text As MxDrawText) As MxDrawPoint
            Dim pts As MxDrawPoint() = GetTextBoundPts(text)
            Return GeometryMath.GetCenterPoint(pts(0), pts(2))
        End Function

        ''' <summary>Line along the text at half its height, from its start to its end.</summary>
        Public Function GetTextCenterLine(text As MxDrawText) As MxDrawLine
            Dim pts As MxDrawPoint() = GetTextBoundPts(text)
            Return GraphicConstruct.ConstructLine(GeometryMath.GetCenterPoint(pts(0), pts(3)), GeometryMath.GetCenterPoint(pts(1), pts(2)))
        End Function

        ''' <summary>
        ''' The pieces an entity breaks into (not added to any database). isEraseSource erases the
        ''' entity itself afterwards; an entity that gives no pieces (cannot be exploded) stays.
        ''' </summary>
        Public Function ExplodeEntity(entity As MxDrawEntity, isEraseSource As Boolean) As MxDrawEntity()
            Dim res As MxDrawResbuf = entity.Explode()
            Dim list As New List(Of MxDrawEntity)
            If res IsNot Nothing Then
                For i As Integer = 0 To res.Count - 1
                    Dim e As MxDrawEntity = TryCast(res.AtObject(i), MxDrawEntity)
                    If e IsNot Nothing Then list.Add(e)
                Next
            End If
            If isEraseSource AndAlso list.Count > 0 Then entity.Erase()
            Return list.ToArray()
        End Function

        ''' <summary>
        ''' As ExplodeEntity, with the pieces added to the control's current space; Nothing when the
        ''' entity cannot be exploded (its callers then leave it as it is).
        ''' </summary>
        Public Function ExplodeEntity(cadObj As AxMxDrawXLib.AxMxDrawX, entity As MxDrawEntity, isEraseSource As Boolean) As List(Of MxDrawEntity)
            Dim space As MxDrawBlockTableRecord = cadObj.GetDatabase().CurrentSpace()
            Dim pieces = ExplodeEntity(entity, isEraseSource)
            If pieces.Length = 0 Then Return Nothing
            Dim list As New List(Of MxDrawEntity)
            For Each e In pieces
                space.AddEntity(e)
                list.Add(e)
            Next
            Return list
        End Function

        ''' <summary>The first text among the pieces of a dimension; Nothing if it has none.</summary>
        Public Function GetDimensionMxDrawText(dimension As MxDrawDimension) As MxDrawText
            For Each e In ExplodeEntity(dimension, False)
                If TypeOf e Is MxDrawText Then Return CType(e, MxDrawText)
                If TypeOf e Is MxDrawMText Then
                    Dim m As MxDrawMText = CType(e, MxDrawMText)
                    Return GraphicConstruct.ConstructText(m.Contents, m.Location, m.Rotation, m.TextHeight)
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>Text shown by a dimension; empty when it shows none.</summary>
        Public Function GetDimensionText(dimension As MxDrawDimension) As String
            Dim t As MxDrawText = GetDimensionMxDrawText(dimension)
            Return If(t Is Nothing, "", t.TextString)
        End Function

        ''' <summary>
        ''' Name of the first group of the drawing that holds the entity; empty when none does.
        ''' Groups are the entries of the ACAD_GROUP dictionary, read through GetGroup.
        ''' </summary>
        Public Function GetGroupNameByEntity(cadObj As AxMxDrawXLib.AxMxDrawX, entity As MxDrawEntity) As String
            Dim groups As MxDrawDictionary = TryCast(cadObj.GetNamedObjectsDictionary().GetAt("ACAD_GROUP", False), MxDrawDictionary)
            If groups Is Nothing Then Return ""
            Dim iter As MxDrawDictionaryIterator = groups.NewIterator()
            Do While Not iter.Done()
                Dim name As String = iter.Name
                Dim ids As MxDrawResbuf = TryCast(cadObj.GetGroup(name), MxDrawResbuf)
                If ids IsNot Nothing Then
                    For j As Integer = 0 To ids.Count - 1
                        If ids.AtObjectId(j) = entity.ObjectID Then Return name
                    Next
                End If
                iter.Step()
            Loop
            Return ""
        End Function

    End Module
End Namespace
