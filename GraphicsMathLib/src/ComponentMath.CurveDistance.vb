' Geometry helpers for lines, arcs, circles, unions and text blocks. They find the point a given
' fraction along a line or arc, classify a point against a directed line, and snap angles to
' preset values. They also map a block across the line through two points, split a rectangular
' outline into length and width, and find the shortest distance between two lines or arcs. Lines
' are read only through the begin and end points from GetBegEndPoint, and arcs through the centre
' and radius derived from DblMbr plus their start and end angles, which GetPointOnLineArc and
' CalcTwoArcNearestDistance turn into 360 minus the stored value. Several entry points answer
' Nothing input or an unsupported type with a default PointDouble, Nothing, False or
' Integer.MaxValue instead of throwing, and CalcTwoCurveNearestDistance dispatches by block type
' to the distance routines below.
Imports System.Collections.Generic
Imports CadLib

Partial Public Class ComponentMath
    ''' <summary>
    ''' Returns the point reached after walking CalcLen() * parameter from whichever end of the line
    ''' or arc matches referenceStartPt; when referenceStartPt matches neither end, the walk starts
    ''' from the second end (pt1 for lines, the endAng side for arcs unless the pt1 check fails).
    ''' </summary>
    Public Shared Function GetPointOnLineArc(obj As GraphicsBlock, referenceStartPt As PointDouble, parameter As Double) As PointDouble
        If obj Is Nothing Then
            Return New PointDouble()
        End If
        ' Only fractions from 0 to 1 inclusive are accepted; anything else, like a Nothing block,
        ' yields a default PointDouble.
        If parameter < 0 OrElse parameter > 1 Then
            Return New PointDouble()
        End If
        If TypeOf obj Is PolyLineBlock Then
            Dim pt0 As New PointDouble()
            Dim pt1 As New PointDouble()
            obj.GetBegEndPoint(pt0, pt1)
            ' Example: a line of length 10 with parameter 0.3 gives lenPar = 3.
            Dim lenPar As Double = obj.CalcLen() * parameter
            ' A line counts as vertical when its X coordinates differ by less than one unit, so an
            ' almost-vertical line is walked straight along Y from the chosen end and its small X
            ' drift is ignored.
            If Math.Abs(pt0.X - pt1.X) < 1 Then
                ' Example: pt0 = (0,0), pt1 = (0,10), lenPar = 3 gives (0,3) when starting at pt0
                ' and (0,7) when starting at pt1, because the walk always heads toward the other
                ' end.
                If pt0.Y < pt1.Y Then
                    If IsSamePoint(referenceStartPt, pt0) Then
                        Return New PointDouble(pt0.X, pt0.Y + lenPar)
                    Else
                        Return New PointDouble(pt1.X, pt1.Y - lenPar)
                    End If
                Else
                    If IsSamePoint(referenceStartPt, pt0) Then
                        Return New PointDouble(pt0.X, pt0.Y - lenPar)
                    Else
                        Return New PointDouble(pt1.X, pt1.Y + lenPar)
                    End If

                End If
            ElseIf Math.Abs(pt0.Y - pt1.Y) < 1 Then
                ' Horizontal case, same rule as the vertical one but along X, with the same
                ' one-unit tolerance on Y.
                If pt0.X < pt1.X Then
                    If IsSamePoint(referenceStartPt, pt0) Then
                        Return New PointDouble(pt0.X + lenPar, pt0.Y)
                    Else
                        Return New PointDouble(pt1.X - lenPar, pt1.Y)
                    End If
                Else
                    If IsSamePoint(referenceStartPt, pt0) Then
                        Return New PointDouble(pt0.X - lenPar, pt0.Y)
                    Else
                        Return New PointDouble(pt1.X + lenPar, pt1.Y)
                    End If
                End If
            Else
                ' Oblique lines are split by X order and by comparing absolute Y values. Equal
                ' absolute Y values are taken by the first two cases.
                Dim ang As Double = 0
                ' GetLineAngle returns degrees, so each branch converts to radians before taking
                ' Cos and Sin; which endpoint pair is passed and whether the offset is added or
                ' subtracted differ per branch, so change them together.
                If pt0.X < pt1.X AndAlso Math.Abs(pt0.Y) <= Math.Abs(pt1.Y) Then
                    If IsSamePoint(referenceStartPt, pt0) Then
                        ang = GetLineAngle(pt1, pt0) * Math.PI / 180.0
                        Return New PointDouble(pt0.X + lenPar * Math.Cos(ang), pt0.Y + lenPar * Math.Sin(ang))
                    Else
                        ang = GetLineAngle(pt0, pt1) * Math.PI / 180.0
                        Return New PointDouble(pt1.X + lenPar * Math.Cos(ang), pt1.Y + lenPar * Math.Sin(ang))
                    End If

                ElseIf pt1.X < pt0.X AndAlso Math.Abs(pt1.Y) <= Math.Abs(pt0.Y) Then
                    If IsSamePoint(referenceStartPt, pt0) Then
                        ang = GetLineAngle(pt1, pt0) * Math.PI / 180.0
                        Return New PointDouble(pt0.X + lenPar * Math.Cos(ang), pt0.Y + lenPar * Math.Sin(ang))
                    Else
                        ang = GetLineAngle(pt0, pt1) * Math.PI / 180.0
                        Return New PointDouble(pt1.X + lenPar * Math.Cos(ang), pt1.Y + lenPar * Math.Sin(ang))
                    End If

                ElseIf pt0.X < pt1.X AndAlso Math.Abs(pt0.Y) > Math.Abs(pt1.Y) Then
                    ' In this branch and the next, one angle is computed before the start end is
                    ' tested, and the sign of the offset, not the argument order, picks the
                    ' walking direction.
                    ang = GetLineAngle(pt0, pt1) * Math.PI / 180.0
                    If IsSamePoint(referenceStartPt, pt0) Then
                        Return New PointDouble(pt0.X - lenPar * Math.Cos(ang), pt0.Y - lenPar * Math.Sin(ang))
                    Else
                        Return New PointDouble(pt1.X + lenPar * Math.Cos(ang), pt1.Y + lenPar * Math.Sin(ang))
                    End If

                ElseIf pt1.X < pt0.X AndAlso Math.Abs(pt1.Y) > Math.Abs(pt0.Y) Then
                    ang = GetLineAngle(pt1, pt0) * Math.PI / 180.0
                    If IsSamePoint(referenceStartPt, pt0) Then
                        Return New PointDouble(pt0.X + lenPar * Math.Cos(ang), pt0.Y + lenPar * Math.Sin(ang))
                    Else
                        Return New PointDouble(pt1.X - lenPar * Math.Cos(ang), pt1.Y - lenPar * Math.Sin(ang))
                    End If
                End If
            End If
        ElseIf TypeOf obj Is ArcBlock Then
            ' The arc's centre and radius come from its bounding rectangle, so the arc is treated
            ' as circular.
            Dim originPt As PointDouble = GetOriginPtByMbr((CType(obj, ArcBlock)).DblMbr)
            Dim radius As Double = GetRadiusByMbr((CType(obj, ArcBlock)).DblMbr)
            ' Stored angles are turned around with 360 minus the value, which also swaps start and
            ' end: StartAng 30 and EndAng 90 become startAng 270 and endAng 330.
            Dim startAng As Double = 360.0 - CType(obj, ArcBlock).EndAng
            Dim endAng As Double = 360.0 - CType(obj, ArcBlock).StartAng
            Dim pt0 As New PointDouble()
            Dim pt1 As New PointDouble()
            obj.GetBegEndPoint(pt0, pt1)
            Dim ang1 As Double = GetLineAngle(pt0, originPt)
            Dim ang2 As Double = GetLineAngle(pt1, originPt)
            Dim lenPar As Double = obj.CalcLen() * parameter
            ' Converts the walked arc length to degrees: lenPar 5 on radius 10 is 0.5 rad, about
            ' 28.65 degrees.
            Dim addAngVal As Double = lenPar / radius * 180D / Math.PI
            Dim newAng As Double = startAng
            If IsSamePoint(referenceStartPt, pt0) Then
                ' Checks whether pt0 sits at startAng (0.01 degree tolerance); if so the walk goes
                ' forward from startAng, otherwise backward from endAng.
                If Math.Abs(startAng - ang1) < 0.01 Then
                    newAng = startAng + addAngVal
                Else
                    newAng = endAng - addAngVal
                End If
            Else
                ' Mirror of the pt0 check but with a 0.001 degree tolerance: if pt1 sits at endAng
                ' the walk goes backward from it, otherwise forward from startAng.
                If Math.Abs(endAng - ang2) < 0.001 Then
                    newAng = endAng - addAngVal
                Else
                    newAng = startAng + addAngVal
                End If
            End If
            ' Converts the final angle back to a point on the circle around the centre.
            Dim x1 As Double = originPt.X + radius * Math.Cos(newAng * Math.PI / 180.0)
            Dim y1 As Double = originPt.Y + radius * Math.Sin(newAng * Math.PI / 180.0)
            Return New PointDouble(x1, y1)
        End If
        ' Reached for block types other than lines and arcs.
        Return New PointDouble()
    End Function

    ''' <summary>
    ''' Signed cross product of (linePt1 - linePt0) and (pt - linePt0); its sign picks the text
    ''' looked up through FindOrientationInfo.
    ''' </summary>
    Public Function JudgePtOrientation(linePt0 As PointDouble, linePt1 As PointDouble, pt As PointDouble) As String
        ' Example: line (0,0) to (10,0) and pt (5,2) give 0*5 + 10*2 + 0 - 0 = 20, which is
        ' positive and maps to TurnRight.
        Dim orientation As Double = (linePt0.Y - linePt1.Y) * pt.X + (linePt1.X - linePt0.X) * pt.Y + linePt0.X * linePt1.Y - linePt1.X * linePt0.Y
        Dim orientationStr As String = String.Empty
        ' Values within 0.0001 of zero, meaning pt is on the infinite line, map to SamePoint; a
        ' NaN value matches no branch and String.Empty is returned.
        If Math.Abs(orientation) < 0.0001 Then
            orientationStr = FindOrientationInfo(OrientationInfo.SamePoint)
        ElseIf orientation < 0 Then
            orientationStr = FindOrientationInfo(OrientationInfo.TurnLeft)
        ElseIf orientation > 0 Then
            orientationStr = FindOrientationInfo(OrientationInfo.TurnRight)
        End If
        Return orientationStr
    End Function

    ''' <summary>
    ''' Changes the caller's point in place through ByRef, shifting X by 0.0001 only when
    ''' IsPtDblNothing flags it.
    ''' </summary>
    Public Shared Sub ConstructPointdouble(ByRef pt As PointDouble)
        If IsPtDblNothing(pt) Then
            pt.X += 0.0001
        End If
    End Sub

    ''' <summary>
    ''' Finds the vertex shared by two lines and returns line1's far end in spt, line2's far end in
    ''' ept and the shared vertex in cpt, the same (end, end, vertex) order CalcArea passes to
    ''' GetTowLinesAngle.
    ''' </summary>
    Public Shared Sub GetTwoLinePointsInOrder(line1 As GraphicsBlock, line2 As GraphicsBlock, ByRef spt As PointDouble, ByRef ept As PointDouble, ByRef cpt As PointDouble)
        Dim line1pt0 As New PointDouble()
        Dim line1pt1 As New PointDouble()
        line1.GetBegEndPoint(line1pt0, line1pt1)
        Dim line2pt0 As New PointDouble()
        Dim line2pt1 As New PointDouble()
        line2.GetBegEndPoint(line2pt0, line2pt1)
        Dim pt3 As New PointDouble()
        ' Both IsSamePoint calls run because Or does not short-circuit; the result is true when
        ' line1's begin point matches either end of line2.
        If IsSamePoint(line1pt0, line2pt0) Or IsSamePoint(line1pt0, line2pt1) Then
            pt3 = line1pt0
            spt = line1pt1
            ept = If(IsSamePoint(line1pt0, line2pt0), line2pt1, line2pt0)
            cpt = pt3
        Else
            ' Otherwise line1's end point is taken as the shared vertex without checking it, so
            ' lines with no common endpoint still get outputs: cpt = line1pt1 and ept = line2pt0
            ' unless line1pt1 equals it.
            pt3 = line1pt1
            spt = line1pt0
            ept = If(IsSamePoint(line1pt1, line2pt0), line2pt1, line2pt0)
            cpt = pt3
        End If
    End Sub

    ''' <summary>
    ''' Snaps an angle in degrees to 30, 45, 60, 90 or 135 and writes the snapped value back through
    ''' ByRef.
    ''' </summary>
    Public Shared Function IsAllowAngle(ByRef ang As Double) As Boolean
        Dim result As Boolean = False
        ' Ranges: [1,37.5) to 30, [37.5,52.5) to 45, [52.5,75) to 60, [75,112.5] to 90,
        ' (112.5,179] to 135; so 50 becomes 45, 112.5 becomes 90 and 120 becomes 135.
        If 1 <= ang And ang < 37.5 Then
            ang = 30
            result = True
        ElseIf 37.5 <= ang And ang < 52.5 Then
            ang = 45
            result = True
        ElseIf 52.5 <= ang And ang < 75 Then
            ang = 60
            result = True
        ElseIf 75 <= ang And ang <= 112.5 Then
            ang = 90
            result = True
        ElseIf 112.5 < ang And ang <= 179 Then
            ang = 135
            result = True
        End If
        ' Angles below 1 or above 179 return False and leave ang untouched.
        Return result
    End Function

    ''' <summary>
    ''' Builds a block whose points are mapped through GetJXPt with pt1 and pt2, copying PenCode and
    ''' PatternCode; returns Nothing for Nothing input, unsupported types or a failed
    ''' ConstructGraphy.
    ''' </summary>
    Public Shared Function GetMirrorObj(pt1 As PointDouble, pt2 As PointDouble, obj As GraphicsBlock) As GraphicsBlock
        ' The axis angle is used only by the text branch.
        Dim lineAng As Double = GetLineAngle(pt1, pt2)
        If obj Is Nothing Then
            Return Nothing
        End If
        Dim newObject As GraphicsBlock = Nothing
        If TypeOf obj Is PolyLineBlock Then
            ' Every vertex is mapped, so the new line keeps the vertex count and order of the
            ' source.
            Dim points(CType(obj, PolyLineBlock).ps.Length - 1) As PointDouble
            For i As Integer = 0 To CType(obj, PolyLineBlock).ps.Length - 1
                points(i) = GetJXPt(pt1, pt2, CType(obj, PolyLineBlock).ps(i))
            Next
            newObject = LayerObjectClass.ConstructGraphy(points)
            If newObject Is Nothing Then
                Return Nothing
            End If
            newObject.PatternCode = obj.PatternCode
            newObject.PenCode = obj.PenCode
        ElseIf TypeOf obj Is EllipseBlock Then
            ' The ellipse is rebuilt from a mapped centre and the radius from its bounding
            ' rectangle, so it comes back as a circle of that radius.
            Dim pt As PointDouble = GetOriginPtByMbr(obj.DblMbr)
            Dim radio As Double = GetRadiusByMbr(obj.DblMbr)
            pt = GetJXPt(pt1, pt2, pt)
            newObject = LayerObjectClass.ConstructGraphy(pt, radio)
            If newObject Is Nothing Then
                Return Nothing
            End If
            newObject.PenCode = obj.PenCode
            newObject.PatternCode = obj.PatternCode
        ElseIf TypeOf obj Is UnionBlock Then
            Dim lineObj As GraphicsBlock = Nothing
            Dim newObjects As GraphicsBlock() = Nothing
            ' UnionBlock.data is indexed from 1 to Count; members that are neither lines nor arcs
            ' are skipped.
            For i As Integer = 1 To CType(obj, UnionBlock).data.Count
                lineObj = CType(obj, UnionBlock).data(i)
                If TypeOf lineObj Is PolyLineBlock Then
                    Dim points(CType(lineObj, PolyLineBlock).ps.Length - 1) As PointDouble
                    For m As Integer = 0 To CType(lineObj, PolyLineBlock).ps.Length - 1
                        points(m) = GetJXPt(pt1, pt2, CType(lineObj, PolyLineBlock).ps(m))
                    Next
                    lineObj = LayerObjectClass.ConstructGraphy(points)
                    ' The result array grows by one slot per kept member, copying the array each
                    ' time through ReDim Preserve.
                    If newObjects Is Nothing Then
                        ReDim newObjects(0)
                    Else
                        ReDim Preserve newObjects(newObjects.Length)
                    End If
                    newObjects(newObjects.Length - 1) = lineObj
                ElseIf TypeOf lineObj Is ArcBlock Then
                    ' Arc members are rebuilt like a standalone arc: the centre and both endpoints
                    ' are mapped, and new start and end angles are measured from the mapped
                    ' centre.
                    Dim pt As PointDouble = GetOriginPtByMbr(lineObj.DblMbr)
                    pt = GetJXPt(pt1, pt2, pt)
                    Dim sPt As New PointDouble()
                    Dim ePt As New PointDouble()
                    CType(lineObj, ArcBlock).GetBegEndPoint(sPt, ePt)
                    Dim ang As Double = GetTowLinesAngle(sPt, ePt, pt)
                    sPt = GetJXPt(pt1, pt2, sPt)
                    ePt = GetJXPt(pt1, pt2, ePt)
                    ' The radius is taken as the distance from the mapped start point to the
                    ' mapped centre, not from the bounding rectangle.
                    Dim radio As Double = CalcDistance(sPt, pt)
                    Dim lineAng1 As Double = GetLineAngle(sPt, pt)
                    Dim lineAng2 As Double = GetLineAngle(ePt, pt)
                    newObject = LayerObjectClass.ConstructGraphy(pt, radio, lineAng1, lineAng2)
                    If newObjects Is Nothing Then
                        ReDim newObjects(0)
                    Else
                        ReDim Preserve newObjects(newObjects.Length)
                    End If
                    newObjects(newObjects.Length - 1) = newObject
                Else
                    Continue For
                End If
            Next
            ' If no member was a line or an arc, newObjects is still Nothing when it is passed
            ' here.
            newObject = LayerObjectClass.ConstructGraphy(newObjects)
            If newObject Is Nothing Then
                Return Nothing
            End If
            ' Only the new union gets the source's pen and pattern codes; its members keep
            ' whatever ConstructGraphy gave them.
            newObject.PenCode = obj.PenCode
            newObject.PatternCode = obj.PatternCode
        ElseIf TypeOf obj Is ArcBlock Then
            ' A standalone arc uses the same rebuild as arc members inside a union.
            Dim pt As PointDouble = GetOriginPtByMbr((CType(obj, ArcBlock)).DblMbr)
            pt = GetJXPt(pt1, pt2, pt)
            Dim sPt As New PointDouble()
            Dim ePt As New PointDouble()
            CType(obj, ArcBlock).GetBegEndPoint(sPt, ePt)
            Dim ang As Double = GetTowLinesAngle(sPt, ePt, pt)
            sPt = GetJXPt(pt1, pt2, sPt)
            ePt = GetJXPt(pt1, pt2, ePt)
            Dim radio As Double = CalcDistance(sPt, pt)
            Dim lineAng1 As Double = GetLineAngle(sPt, pt)
            Dim lineAng2 As Double = GetLineAngle(ePt, pt)
            newObject = LayerObjectClass.ConstructGraphy(pt, radio, lineAng1, lineAng2)
            If newObject Is Nothing Then
                Return Nothing
            End If
            newObject.PenCode = obj.PenCode
            newObject.PatternCode = obj.PatternCode
        ElseIf TypeOf obj Is TextObjectBlock Then
            Dim pt As New PointDouble()
            pt.X = CType(obj, TextObjectBlock).X
            pt.Y = CType(obj, TextObjectBlock).Y
            Dim currentAng As Double = CType(obj, TextObjectBlock).Angle
            pt = GetJXPt(pt1, pt2, pt)
            ' Text is changed on the source object itself, and the same instance is returned, so
            ' the caller's original block moves.
            CType(obj, TextObjectBlock).X = pt.X
            CType(obj, TextObjectBlock).Y = pt.Y
            ' Folds the axis angle before reflecting: an angle in (0,90) is negated and one in
            ' (90,180) becomes 180 minus it; 0, 90 and 180 pass through.
            If lineAng > 0 AndAlso lineAng < 90 Then
                lineAng = -lineAng
            ElseIf lineAng > 90 AndAlso lineAng < 180 Then
                lineAng = 180 - lineAng
            End If
            ' Reflecting a direction about an axis at angle a gives 2a minus the direction;
            ' example: axis 30 folds to -30, text angle 10 gives -60 - 10 = -70.
            currentAng = lineAng * 2 - currentAng
            ' Brings the angle back into [-90, 90] by a half turn, so 120 becomes -60 and the text
            ' does not end up upside down.
            If currentAng > 90 Then
                currentAng = currentAng - 180
            ElseIf currentAng < -90 Then
                currentAng = currentAng + 180
            End If
            ' CInt rounds to the nearest integer, with halves going to the even integer, so
            ' fractional angles are lost here.
            CType(obj, TextObjectBlock).Angle = CInt(currentAng)
            newObject = obj
        Else
            Return Nothing
        End If
        Return newObject
    End Function

    ''' <summary>
    ''' Tries to read a closed outline as a rectangle, summing one long side into lenth and one
    ''' short side into width; area is always set from CalcArea, and False means the outline was not
    ''' recognised and lenth and width are zero.
    ''' </summary>
    Public Shared Function CalcArea(graphy As GraphicsBlock, ByRef lenth As Double, ByRef width As Double, ByRef area As Double) As Boolean
        lenth = 0.0
        width = 0.0
        area = 0.0
        If graphy Is Nothing Then
            Return False
        End If
        If TypeOf graphy Is PolyLineBlock Then
            Dim curGraphy As PolyLineBlock = CType(graphy, PolyLineBlock)
            Dim preP As New PointDouble()
            Dim nextP As New PointDouble()
            Dim p As New PointDouble()
            Dim angle As Double = 0.0
            Dim expandParam As Integer = 0
            ' Expects a closed polyline whose last point repeats the first, so each vertex from
            ' ps(1) to the last is visited once as a corner.
            For i As Integer = 1 To curGraphy.ps.Length - 1

                preP = curGraphy.ps(i - 1)
                If i = curGraphy.ps.Length - 1 Then
                    ' At the closing vertex the next point wraps to ps(1), skipping ps(0), which
                    ' equals the closing vertex itself.
                    nextP = curGraphy.ps(1)
                Else
                    nextP = curGraphy.ps(i + 1)
                End If
                p = curGraphy.ps(i)
                ' Angle at p between the edges to preP and nextP: 180 means p is mid-side and 90
                ' means a corner.
                angle = GetTowLinesAngle(preP, nextP, p)
                ' expandParam counts corners seen so far, and each segment preP to p is credited
                ' by that count: sides before corner 1 go to lenth, before corner 2 to width, the
                ' two opposite sides are not counted, and after corner 4 go back to lenth.
                If IsSameAngle(angle, 180.0) Then
                    If expandParam = 0 Then
                        lenth = lenth + CalcDistance(preP, p)
                    ElseIf expandParam = 1 Then
                        width = width + CalcDistance(preP, p)
                    ElseIf expandParam = 4 Then
                        ' Finishes a first side that started mid-way: for
                        ' (5,0),(10,0),(10,5),(0,5),(0,0),(5,0) the first corner adds 5 to lenth,
                        ' and this branch adds the closing piece (0,0)-(5,0) for lenth 10.
                        lenth = lenth + CalcDistance(preP, p)
                    Else
                        Continue For
                    End If
                ElseIf IsSameAngle(angle, 90.0) Then
                    ' Example: (0,0),(10,0),(10,5),(0,5),(0,0) has four corners, giving lenth 10
                    ' from the first edge and width 5 from the second before returning True.
                    If expandParam = 0 Then
                        expandParam = expandParam + 1
                        lenth = lenth + CalcDistance(preP, p)
                    ElseIf expandParam = 1 Then
                        expandParam = expandParam + 1
                        width = width + CalcDistance(preP, p)
                    Else
                        expandParam = expandParam + 1
                        ' A fifth right-angle corner means the outline is not a rectangle.
                        If expandParam > 4 Then
                            lenth = 0.0
                            width = 0.0
                            area = graphy.CalcArea()
                            Return False
                        End If
                    End If
                Else
                    ' Any corner that is neither straight nor square rejects the outline.
                    lenth = 0.0
                    width = 0.0
                    area = graphy.CalcArea()
                    Return False
                End If
            Next
        ElseIf TypeOf graphy Is UnionBlock Then
            ' Same corner-counting scheme, applied to the joints between consecutive union
            ' members.
            Dim expandParam As Integer = 0
            Dim angle As Double = 0.0
            For j As Integer = 1 To CType(graphy, UnionBlock).data.Count
                Dim obj1 As GraphicsBlock = CType(graphy, UnionBlock).data(j)
                Dim obj2 As GraphicsBlock = Nothing
                ' Members are paired cyclically, so the last member is checked against the first.
                If j = CType(graphy, UnionBlock).data.Count Then
                    obj2 = CType(graphy, UnionBlock).data(1)
                Else
                    obj2 = CType(graphy, UnionBlock).data(j + 1)
                End If
                Dim pt As New PointDouble()
                Dim pt1 As New PointDouble()
                Dim pt2 As New PointDouble()
                If TypeOf obj1 Is PolyLineBlock AndAlso TypeOf obj2 Is PolyLineBlock Then
                    Dim lpt0 As New PointDouble()
                    Dim lpt1 As New PointDouble()
                    obj1.GetBegEndPoint(lpt0, lpt1)
                    Dim lpt4 As New PointDouble()
                    Dim lpt5 As New PointDouble()
                    obj2.GetBegEndPoint(lpt4, lpt5)
                    ' Locates the endpoint the two members share; pt2 becomes that joint, pt is
                    ' obj1's far end and pt1 is obj2's far end, so pt to pt2 is the member being
                    ' credited.
                    If IsSamePoint(lpt0, lpt4) Then
                        pt = lpt1
                        pt2 = lpt0
                        pt1 = lpt5
                    ElseIf IsSamePoint(lpt0, lpt5) Then
                        pt = lpt1
                        pt2 = lpt0
                        pt1 = lpt4
                    ElseIf IsSamePoint(lpt1, lpt4) Then
                        pt = lpt0
                        pt2 = lpt1
                        pt1 = lpt5
                    ElseIf IsSamePoint(lpt1, lpt5) Then
                        pt = lpt0
                        pt2 = lpt1
                        pt1 = lpt4
                    Else
                        ' Members that do not touch end to end cannot form a closed rectangle.
                        width = 0.0
                        lenth = 0
                        area = graphy.CalcArea()
                        Return False
                    End If
                    ' Angle at the joint between the two members, read like the polyline case.
                    angle = GetTowLinesAngle(pt, pt1, pt2)
                    If IsSameAngle(angle, 180.0) Then
                        If expandParam = 0 Then
                            lenth = lenth + CalcDistance(pt, pt2)
                        ElseIf expandParam = 1 Then
                            width = width + CalcDistance(pt, pt2)
                        ElseIf expandParam = 4 Then
                            lenth = lenth + CalcDistance(pt, pt2)
                        Else
                            Continue For
                        End If
                    ElseIf IsSameAngle(angle, 90.0) Then
                        If expandParam = 0 Then
                            expandParam += 1
                            lenth = lenth + CalcDistance(pt, pt2)
                        ElseIf expandParam = 1 Then
                            expandParam += 1
                            width = width + CalcDistance(pt, pt2)
                        Else
                            expandParam += 1
                            If expandParam > 4 Then
                                lenth = 0.0
                                width = 0.0
                                area = graphy.CalcArea()
                                Return False
                            End If
                        End If
                    Else
                        lenth = 0.0
                        width = 0.0
                        area = graphy.CalcArea()
                        Return False
                    End If
                Else
                    ' Any member that is not a line, such as an arc, rejects the union.
                    lenth = 0.0
                    width = 0.0
                    area = graphy.CalcArea()
                    Return False
                End If
            Next
        Else
            ' Other block types only report their area.
            area = graphy.CalcArea()
            Return False
        End If
        ' Also reached when the polyline has fewer than two points, so the loop never runs and
        ' lenth and width stay zero.
        area = graphy.CalcArea()
        Return True
    End Function

    ''' <summary>
    ''' Picks the routine for the pair of block types; the result is Integer.MaxValue widened to
    ''' Double when either block is Nothing or the pair is not line/arc.
    ''' </summary>
    Public Shared Function CalcTwoCurveNearestDistance(gb1 As GraphicsBlock, gb2 As GraphicsBlock) As Double
        If gb1 Is Nothing OrElse gb2 Is Nothing Then
            Return Integer.MaxValue
        End If
        If TypeOf gb1 Is PolyLineBlock AndAlso TypeOf gb2 Is PolyLineBlock Then
            Return CalcTwoLineNearestDistance(CType(gb1, PolyLineBlock), CType(gb2, PolyLineBlock))
        ElseIf TypeOf gb1 Is PolyLineBlock AndAlso TypeOf gb2 Is ArcBlock Then
            Return CalcLineArcNearestDistance(CType(gb1, PolyLineBlock), CType(gb2, ArcBlock))
        ElseIf TypeOf gb1 Is ArcBlock AndAlso TypeOf gb2 Is PolyLineBlock Then
            ' The line always goes first to CalcLineArcNearestDistance, whatever the argument
            ' order here.
            Return CalcLineArcNearestDistance(CType(gb2, PolyLineBlock), CType(gb1, ArcBlock))
        ElseIf TypeOf gb1 Is ArcBlock AndAlso TypeOf gb2 Is ArcBlock Then
            Return CalcTwoArcNearestDistance(CType(gb1, ArcBlock), CType(gb2, ArcBlock))
        Else
            Return Integer.MaxValue
        End If
    End Function

    ''' <summary>
    ''' Works only on the two begin/end points of each polyline, treating each as a single segment.
    ''' </summary>
    Public Shared Function CalcTwoLineNearestDistance(plb1 As PolyLineBlock, plb2 As PolyLineBlock) As Double
        Dim pt0 As New PointDouble()
        Dim pt1 As New PointDouble()
        plb1.GetBegEndPoint(pt0, pt1)
        Dim pt2 As New PointDouble()
        Dim pt3 As New PointDouble()
        plb2.GetBegEndPoint(pt2, pt3)
        ' Parallel segments never cross, so the distance is either zero when they touch or a
        ' perpendicular gap or endpoint gap.
        If IsParallel(pt0, pt1, pt2, pt3) Then
            ' For parallel segments, an endpoint of either segment lying on the other means they touch.
            If IsOnSect(pt2, pt0, pt1) OrElse IsOnSect(pt3, pt0, pt1) OrElse IsOnSect(pt0, pt2, pt3) OrElse IsOnSect(pt1, pt2, pt3) Then
                Return 0
            End If
            ' For parallel segments, the distance is the same for every perpendicular foot that
            ' lands inside the other segment.
            Dim mPt As PointDouble = NormalLineInterSect(pt2, pt0, pt1)
            ' The first perpendicular foot that falls inside the other segment gives the answer
            ' directly.
            If Not IsPtDblNothing(mPt) AndAlso IsOnSect(mPt, pt0, pt1) Then
                Return CalcDistance(mPt, pt2)
            End If
            mPt = NormalLineInterSect(pt3, pt0, pt1)
            If Not IsPtDblNothing(mPt) AndAlso IsOnSect(mPt, pt0, pt1) Then
                Return CalcDistance(mPt, pt3)
            End If
            mPt = NormalLineInterSect(pt0, pt2, pt3)
            If Not IsPtDblNothing(mPt) AndAlso IsOnSect(mPt, pt2, pt3) Then
                Return CalcDistance(mPt, pt0)
            End If
            ' Segments that do not overlap side by side fall back to the smallest of the four
            ' endpoint-to-endpoint distances.
            Dim nearistPointDistance As Double = Integer.MaxValue
            nearistPointDistance = Math.Min(CalcDistance(pt0, pt2), nearistPointDistance)
            nearistPointDistance = Math.Min(CalcDistance(pt0, pt3), nearistPointDistance)
            nearistPointDistance = Math.Min(CalcDistance(pt1, pt2), nearistPointDistance)
            nearistPointDistance = Math.Min(CalcDistance(pt1, pt3), nearistPointDistance)
            Return nearistPointDistance
        Else
            ' For non-parallel segments the crossing point of the two infinite lines is found
            ' first.
            Dim intersectPt As PointDouble = GetTowLineIntersecPt(pt0, pt1, pt2, pt3)
            If IsPtDblNothing(intersectPt) Then
                'Exception: line is a point, or two lines are parallel.
                Return Integer.MaxValue
            Else
                ' A crossing inside both segments means distance zero.
                If IsOnSect(intersectPt, pt0, pt1) AndAlso IsOnSect(intersectPt, pt2, pt3) Then
                    Return 0
                Else
                    ' Otherwise takes the smallest perpendicular distance from an endpoint to the
                    ' other segment; example: (0,0)-(10,0) and (3,2)-(3,5) cross at (3,0) outside
                    ' the second segment, and (3,2) drops onto (3,0), giving 2.
                    Dim nearistPointDistance As Double = Integer.MaxValue
                    Dim mPt As PointDouble = NormalLineInterSect(pt2, pt0, pt1)
                    If Not IsPtDblNothing(mPt) AndAlso IsOnSect(mPt, pt0, pt1) Then
                        nearistPointDistance = Math.Min(CalcDistance(mPt, pt2), nearistPointDistance)
                    End If
                    mPt = NormalLineInterSect(pt3, pt0, pt1)
                    If Not IsPtDblNothing(mPt) AndAlso IsOnSect(mPt, pt0, pt1) Then
                        nearistPointDistance = Math.Min(CalcDistance(mPt, pt3), nearistPointDistance)
                    End If
                    mPt = NormalLineInterSect(pt0, pt2, pt3)
                    If Not IsPtDblNothing(mPt) AndAlso IsOnSect(mPt, pt2, pt3) Then
                        nearistPointDistance = Math.Min(CalcDistance(mPt, pt0), nearistPointDistance)
                    End If
                    mPt = NormalLineInterSect(pt1, pt2, pt3)
                    If Not IsPtDblNothing(mPt) AndAlso IsOnSect(mPt, pt2, pt3) Then
                        nearistPointDistance = Math.Min(CalcDistance(mPt, pt1), nearistPointDistance)
                    End If
                    ' Endpoint-to-endpoint distances are used only when no perpendicular foot
                    ' landed inside a segment.
                    If nearistPointDistance <> Integer.MaxValue Then
                        Return nearistPointDistance
                    Else
                        nearistPointDistance = Math.Min(CalcDistance(pt2, pt0), nearistPointDistance)
                        nearistPointDistance = Math.Min(CalcDistance(pt2, pt1), nearistPointDistance)
                        nearistPointDistance = Math.Min(CalcDistance(pt3, pt0), nearistPointDistance)
                        nearistPointDistance = Math.Min(CalcDistance(pt3, pt1), nearistPointDistance)
                        Return nearistPointDistance
                    End If
                End If
            End If

        End If
    End Function

    ''' <summary>
    ''' Returns zero when the arcs cross; otherwise the smallest of the candidate distances gathered
    ''' below, starting from Integer.MaxValue.
    ''' </summary>
    Public Shared Function CalcTwoArcNearestDistance(ac1 As ArcBlock, ac2 As ArcBlock) As Double
        Dim radius1 As Double = GetRadiusByMbr(ac1.DblMbr)
        Dim originPt1 As PointDouble = GetOriginPtByMbr(ac1.DblMbr)
        ' Same 360 minus angle conversion and start/end swap as in GetPointOnLineArc, so both arcs
        ' are in the convention the intersection helpers take.
        Dim startAng1 As Double = 360.0 - ac1.EndAng
        Dim endAng1 As Double = 360.0 - ac1.StartAng
        Dim radius2 As Double = GetRadiusByMbr(ac2.DblMbr)
        Dim originPt2 As PointDouble = GetOriginPtByMbr(ac2.DblMbr)
        Dim startAng2 As Double = 360.0 - ac2.EndAng
        Dim endAng2 As Double = 360.0 - ac2.StartAng
        Dim nearistDistance As Double = Integer.MaxValue

        Dim arc1ArcIntersectPt As PointDouble() = Nothing
        ' Circle-circle crossings are filtered again with IsOnArc on both arcs before zero is
        ' returned.
        GetTowArcIntersectPt(originPt1, radius1, startAng1, endAng1, originPt2, radius2, startAng2, endAng2, arc1ArcIntersectPt)
        If arc1ArcIntersectPt IsNot Nothing Then
            For Each intsPt As PointDouble In arc1ArcIntersectPt
                If IsOnArc(intsPt, ac1) AndAlso IsOnArc(intsPt, ac2) Then
                    Return 0.0
                End If
            Next
        End If

        Dim arcLine1Pts As PointDouble() = Nothing
        ' Both arcs are intersected with the line through the two centres, where two circles come
        ' closest, and every pair of those points is measured.
        Call GetArcLineIntersectPt(originPt1, originPt2, originPt1, radius1, startAng1, endAng1, arcLine1Pts)
        Dim arcLine2Pts As PointDouble() = Nothing
        Call GetArcLineIntersectPt(originPt1, originPt2, originPt2, radius2, startAng2, endAng2, arcLine2Pts)
        If arcLine1Pts IsNot Nothing AndAlso arcLine2Pts IsNot Nothing Then
            For Each onLine1Pt As PointDouble In arcLine1Pts
                For Each onLine2Pt As PointDouble In arcLine2Pts
                    nearistDistance = Math.Min(CalcDistance(onLine1Pt, onLine2Pt), nearistDistance)
                Next
            Next
        End If

        '判断端点间距离
        Dim ac1Pt0 As New PointDouble()
        Dim ac1Pt1 As New PointDouble()
        ' Endpoints are collected into lists so the endpoint-pair loop and the projection loops
        ' below share them.
        ac1.GetBegEndPoint(ac1Pt0, ac1Pt1)
        Dim ac2Pt0 As New PointDouble()
        Dim ac2Pt1 As New PointDouble()
        ac2.GetBegEndPoint(ac2Pt0, ac2Pt1)
        Dim pointList1 As New List(Of PointDouble)()
        pointList1.Add(ac1Pt0)
        pointList1.Add(ac1Pt1)
        Dim pointList2 As New List(Of PointDouble)()
        pointList2.Add(ac2Pt0)
        pointList2.Add(ac2Pt1)
        For Each pt1 As PointDouble In pointList1
            For Each pt2 As PointDouble In pointList2
                nearistDistance = Math.Min(CalcDistance(pt1, pt2), nearistDistance)
            Next
        Next

        '计算端点垂点间距离
        Dim projectionPt As New PointDouble()
        ' Each endpoint of one arc is projected onto the other arc; when the projection lies on
        ' that arc, the distances from this arc's endpoints to it become candidates.
        For Each pt1 As PointDouble In pointList1
            projectionPt = ProjectPointToArc(pt1, ac2)
            If IsOnArc(projectionPt, ac2) Then
                For Each pt2 As PointDouble In pointList1
                    nearistDistance = Math.Min(CalcDistance(pt2, projectionPt), nearistDistance)
                Next
            End If
        Next
        For Each pt1 As PointDouble In pointList2
            projectionPt = ProjectPointToArc(pt1, ac1)
            If IsOnArc(projectionPt, ac1) Then
                For Each pt2 As PointDouble In pointList2
                    nearistDistance = Math.Min(CalcDistance(pt2, projectionPt), nearistDistance)
                Next
            End If
        Next
        ' Endpoint pairs always supply a candidate, so the result is never left at
        ' Integer.MaxValue here.
        Return nearistDistance
    End Function

End Class
