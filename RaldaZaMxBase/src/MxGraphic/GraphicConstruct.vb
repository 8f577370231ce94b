Imports MxDrawXLib
Imports RaldaZa.MxBase.MxMath

Namespace MxGraphic
    ''' <summary>
    ''' Builds drawing objects that are not yet in a database (block references that replace their
    ''' sources excepted).
    ''' Angles are radians.
    ''' </summary>
    Public Module GraphicConstruct

        Public Function ConstructPoint(x As Double, y As Double, Optional z As Double = 0) As MxDrawPoint
            Return GeometryMath.NewPt(x, y, z)
        End Function

        Public Function ClonePoint(pt As MxDrawPoint) As MxDrawPoint
            If pt Is Nothing Then Return Nothing
            Return GeometryMath.NewPt(pt.x, pt.y, pt.z)
        End Function

        Public Function ConstructVector3d(x As Double, y As Double, z As Double) As MxDrawVector3d
            Dim v As MxDrawVector3d = New MxDrawVector3d()
            v.x = x
            v.y = y
            v.z = z
            Return v
        End Function

        Public Function ConstructLine(startPt As MxDrawPoint, endPt As MxDrawPoint) As MxDrawLine
            Dim line As MxDrawLine = New MxDrawLine()
            line.StartPoint = ClonePoint(startPt)
            line.EndPoint = ClonePoint(endPt)
            Return line
        End Function

        Public Function ConstructLine(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As MxDrawLine
            Return ConstructLine(GeometryMath.NewPt(x1, y1), GeometryMath.NewPt(x2, y2))
        End Function

        Public Function ConstructCircle(center As MxDrawPoint, radius As Double) As MxDrawCircle
            Dim c As MxDrawCircle = New MxDrawCircle()
            c.Center = ClonePoint(center)
            c.Radius = radius
            Return c
        End Function

        ''' <summary>Arc running counterclockwise from startAngle to endAngle.</summary>
        Public Function ConstructArc(startAngle As Double, endAngle As Double, center As MxDrawPoint, radius As Double) As MxDrawArc
            Dim arc As MxDrawArc = New MxDrawArc()
            arc.Center = ClonePoint(center)
            arc.Radius = radius
            arc.StartAngle = GeometryMath.NormRadian(startAngle)
            arc.EndAngle = GeometryMath.NormRadian(endAngle)
            Return arc
        End Function

        ''' <summary>Arc from startPt through midPt to endPt; Nothing when the points lie on one line.</summary>
        Public Function ConstructArc(startPt As MxDrawPoint, midPt As MxDrawPoint, endPt As MxDrawPoint) As MxDrawArc
            Dim b As Double = PolylineUtil.ThreePointBulge(startPt, midPt, endPt)
            If Double.IsNaN(b) Then Return Nothing
            Return PolylineUtil.ToArc(startPt, endPt, b)
        End Function

        ''' <summary>Arc of the polyline segment from pt1 to pt2 with the bulge; Nothing for a zero bulge.</summary>
        Public Function ConstructArc(cadObj As AxMxDrawXLib.AxMxDrawX, pt1 As MxDrawPoint, pt2 As MxDrawPoint, bulge As Double) As MxDrawArc
            Return PolylineUtil.ToArc(pt1, pt2, bulge)
        End Function

        Public Function ConstructText(text As String, position As MxDrawPoint, rotation As Double, height As Double) As MxDrawText
            Dim t As MxDrawText = New MxDrawText()
            t.TextString = text
            t.Position = ClonePoint(position)
            t.AlignmentPoint = ClonePoint(position)
            t.Rotation = rotation
            t.Height = height
            Return t
        End Function

        ''' <summary>A plain text with the look and placement of the given text (or attribute definition).</summary>
        Public Function CloneText(source As MxDrawText) As MxDrawText
            If source Is Nothing Then Return Nothing
            Dim t As MxDrawText = New MxDrawText()
            t.TextString = source.TextString
            t.Position = source.Position
            t.AlignmentPoint = source.AlignmentPoint
            t.Rotation = source.Rotation
            t.Height = source.Height
            t.WidthFactor = source.WidthFactor
            t.TextStyle = source.TextStyle
            t.HorizontalMode = source.HorizontalMode
            t.VerticalMode = source.VerticalMode
            t.Layer = source.Layer
            t.TrueColor = source.TrueColor
            Return t
        End Function

        Public Function ClonePolyline(source As MxDrawPolyline) As MxDrawPolyline
            If source Is Nothing Then Return Nothing
            Return CType(source.Clone(), MxDrawPolyline)
        End Function

        Public Function CloneCurve(source As MxDrawCurve) As MxDrawCurve
            If source Is Nothing Then Return Nothing
            Return CType(source.Clone(), MxDrawCurve)
        End Function

        ''' <summary>
        ''' Puts copies of the entities into a block definition, placed so that a reference at
        ''' basePt shows them where they are, and gives that reference. An empty or (with
        ''' isUniqueName) used name gets a new numbered name; otherwise the definition of that name
        ''' is extended. isEraseSource erases the given entities, and the reference takes their place
        ''' in the current space; without it the reference stays out of the drawing, as the other
        ''' constructs do (the edit commands and the rebar editor draw it as their preview).
        ''' </summary>
        Public Function ConstructBlockReference(cadObj As AxMxDrawXLib.AxMxDrawX, entities As IEnumerable(Of MxDrawEntity), basePt As MxDrawPoint, blockName As String, isEraseSource As Boolean, isUniqueName As Boolean) As MxDrawBlockReference
            Dim db As MxDrawDatabase = cadObj.GetDatabase()
            Dim blocks As MxDrawBlockTable = db.GetBlockTable()
            Dim name As String = blockName
            If String.IsNullOrEmpty(name) OrElse (isUniqueName AndAlso blocks.Has(name)) Then
                Dim root As String = If(String.IsNullOrEmpty(name), "MxBlock", name)
                Dim i As Integer = 1
                Do
                    name = root & "_" & i
                    i += 1
                Loop While blocks.Has(name)
            End If
            Dim rec As MxDrawBlockTableRecord = CType(blocks.GetAt(name, False), MxDrawBlockTableRecord)
            If rec Is Nothing Then rec = CType(blocks.Add(name), MxDrawBlockTableRecord)
            Dim mat As MxDrawMatrix3d = New MxDrawMatrix3d()
            mat.Translation(ConstructVector3d(-basePt.x, -basePt.y, -basePt.z))
            For Each ent In entities
                If ent Is Nothing Then Continue For
                Dim copy As MxDrawEntity = ent.Clone()
                copy.TransformBy(mat)
                rec.AddEntity(copy)
                If isEraseSource Then ent.Erase()
            Next
            Dim ref As MxDrawBlockReference = db.CurrentSpace().InsertBlock(basePt.x, basePt.y, name, 1.0, 0.0)
            If isEraseSource OrElse ref Is Nothing Then Return ref
            Dim construct As MxDrawBlockReference = CType(ref.Clone(), MxDrawBlockReference)
            ref.Erase()
            Return construct
        End Function

    End Module
End Namespace
