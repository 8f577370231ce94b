' Builds axis-aligned 2D rectangles from points, point lists, a centre with a margin, or the
' bounding boxes of drawing entities, and turns them back into centre lines, a closed polyline or
' corner points. MxBox keeps two corner points and grows them in place through SetMaxBounding,
' which the entity-list constructor and both UnionBox overloads share. Intersection and
' containment tests pass the corners to GeometryMath. An empty MxBox starts inverted, with min at
' Double.MaxValue and max at Double.MinValue, so the first point merged becomes both corners.
' MxDrawMbr holds the same kind of extent as four plain doubles.
Imports MxDrawXLib
Imports System.Collections.Generic
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath

Public Class MxBox
    ''' <summary>
    ''' Lower-left and upper-right corners. Growth writes only their x and y; z is 0 wherever the
    ''' class builds the corners itself.
    ''' </summary>
    Public mMinPt As MxDrawPoint
    Public mMaxPt As MxDrawPoint

    ''' <summary>
    ''' Inverted empty box: the first point compared in SetMaxBounding replaces both corners.
    ''' </summary>
    Public Sub New()
        Me.New(Double.MaxValue, Double.MaxValue, Double.MinValue, Double.MinValue)
    End Sub

    ''' <summary>
    ''' Square of half-width prisent around pt. A zero margin becomes 2 and a negative one uses its
    ''' magnitude, so pt (5,5) with -1 gives (4,4)-(6,6).
    ''' </summary>
    Public Sub New(pt As MxDrawPoint, prisent As Double)
        If (prisent = 0) Then prisent = 2
        prisent = Math.Abs(prisent)
        mMinPt = New MxDrawPoint()
        mMaxPt = New MxDrawPoint()
        mMinPt.x = pt.x - prisent
        mMinPt.y = pt.y - prisent
        mMaxPt.x = pt.x + prisent
        mMaxPt.y = pt.y + prisent
    End Sub

    ''' <summary>
    ''' One scan for the extreme x and y. An empty collection leaves the inverted MaxValue/MinValue
    ''' corners.
    ''' </summary>
    Public Sub New(ps As MxDrawPoints)
        Dim maxX As Double = Double.MinValue
        Dim maxY As Double = Double.MinValue
        Dim minX As Double = Double.MaxValue
        Dim minY As Double = Double.MaxValue

        For i As Integer = 0 To ps.Count - 1
            Dim pt As MxDrawPoint = ps.Item(i)
            If (minX > pt.x) Then
                minX = pt.x
            End If

            If (minY > pt.y) Then
                minY = pt.y
            End If

            If (pt.x > maxX) Then
                maxX = pt.x
            End If

            If (pt.y > maxY) Then
                maxY = pt.y
            End If
        Next

        mMinPt = New MxDrawPoint()
        mMaxPt = New MxDrawPoint()
        mMinPt = ConstructPoint(minX, minY, 0)
        mMaxPt = ConstructPoint(maxX, maxY, 0)
    End Sub

    ''' <summary>
    ''' Same scan over an array, so point order does not matter: (10,5) and (2,8) give min (2,5) and
    ''' max (10,8).
    ''' </summary>
    Public Sub New(ParamArray ps As MxDrawPoint())
        Dim maxX As Double = Double.MinValue
        Dim maxY As Double = Double.MinValue
        Dim minX As Double = Double.MaxValue
        Dim minY As Double = Double.MaxValue

        For i As Integer = 0 To ps.Length - 1
            Dim pt As MxDrawPoint = ps(i)
            If minX > pt.x Then minX = pt.x
            If minY > pt.y Then minY = pt.y
            If pt.x > maxX Then maxX = pt.x
            If pt.y > maxY Then maxY = pt.y
        Next

        mMinPt = New MxDrawPoint()
        mMaxPt = New MxDrawPoint()
        mMinPt = ConstructPoint(minX, minY, 0)
        mMaxPt = ConstructPoint(maxX, maxY, 0)
    End Sub

    ''' <summary>
    ''' Corners are taken as given, with no check that min lies below max.
    ''' </summary>
    Public Sub New(minX As Double, minY As Double, maxX As Double, maxY As Double)
        mMinPt = ConstructPoint(minX, minY, 0)
        mMaxPt = ConstructPoint(maxX, maxY, 0)
    End Sub

    Public Sub New(minPt As MxDrawPoint, maxPt As MxDrawPoint)
        Me.mMinPt = minPt
        Me.mMaxPt = maxPt
    End Sub

    ''' <summary>
    ''' Merges the bounding box of each MxDrawEntity in the list. Other items are skipped, as are
    ''' entities whose GetBoundingBox2 returns nothing or not exactly two points. If none qualifies,
    ''' the box stays inverted.
    ''' </summary>
    Public Sub New(ilistEnt As IList)
        Me.New()

        For Each item As Object In ilistEnt
            If Not TypeOf item Is MxDrawEntity Then
            Else
                Dim ent As MxDrawEntity = DirectCast(item, MxDrawEntity)
                Dim pts = ent.GetBoundingBox2()
                If pts Is Nothing Then
                    Continue For
                End If
                If Not pts.Count = 2 Then
                    Continue For
                End If
                SetMaxBounding(pts.Item(0))
                SetMaxBounding(pts.Item(1))
            End If
        Next
    End Sub
    Public Sub UnionBox(minPt As MxDrawPoint, maxPt As MxDrawPoint)
        SetMaxBounding(minPt)
        SetMaxBounding(maxPt)
    End Sub
    Public Function GetCenterPt() As MxDrawPoint
        Return GeometryMath.GetCenterPoint(mMinPt, mMaxPt)
    End Function
    Public Sub UnionBox(pBox As MxBox)
        SetMaxBounding(pBox.mMinPt)
        SetMaxBounding(pBox.mMaxPt)
    End Sub

    ''' <summary>
    ''' Returns to the inverted empty state so that unions can start over.
    ''' </summary>
    Public Sub ReNew()
        mMinPt = ConstructPoint(Double.MaxValue, Double.MaxValue, 0)
        mMaxPt = ConstructPoint(Double.MinValue, Double.MinValue, 0)
    End Sub

    Public Sub ScaleBox(scanl As Double)
        GeometryMath.ScaleBoudingBox(mMinPt, mMaxPt, scanl)
    End Sub

    ''' <summary>
    ''' Returns the two centre lines: a vertical one at mid-x from the top edge to the bottom edge,
    ''' and a horizontal one at mid-y from the left edge to the right edge. For (0,0)-(10,4) these
    ''' are (5,4)-(5,0) and (0,2)-(10,2).
    ''' </summary>
    Public Function GetCrossLine() As MxDrawLine()
        Dim lePt1a, lePt2a, lePt1b, lePt2b As MxDrawPoint

        lePt1a = ConstructPoint(CDbl(mMinPt.x + mMaxPt.x) / 2.0, mMaxPt.y, 0)
        lePt1b = ConstructPoint(CDbl(mMinPt.x + mMaxPt.x) / 2.0, mMinPt.y, 0)
        lePt2a = ConstructPoint(mMinPt.x, CDbl(mMinPt.y + mMaxPt.y) / 2.0, 0)
        lePt2b = ConstructPoint(mMaxPt.x, CDbl(mMinPt.y + mMaxPt.y) / 2.0, 0)
        Dim mDrwaLine1, mDrwaLine2 As MxDrawLine

        mDrwaLine1 = ConstructLine(lePt1a, lePt1b)
        mDrwaLine2 = ConstructLine(lePt2a, lePt2b)
        Return New MxDrawLine() {mDrwaLine1, mDrwaLine2}

    End Function

    ''' <summary>
    ''' Widens each bound on its own, so merging another box's two corners yields the union of both
    ''' boxes.
    ''' </summary>
    Private Sub SetMaxBounding(pt As MxDrawPoint)
        If mMinPt.x > pt.x Then mMinPt.x = pt.x
        If mMinPt.y > pt.y Then mMinPt.y = pt.y
        If pt.x > mMaxPt.x Then mMaxPt.x = pt.x
        If pt.y > mMaxPt.y Then mMaxPt.y = pt.y
    End Sub

    ''' <summary>
    ''' Both overloads pass a tolerance of 1 to GeometryMath.
    ''' </summary>
    Public Function InsertctBox(box As MxBox) As Boolean
        Return GeometryMath.IsTwoRectangleIntersect2(mMinPt, mMaxPt, box.mMinPt, box.mMaxPt, 1)
    End Function

    Public Function InsertctBox(minPt As MxDrawPoint, maxPt As MxDrawPoint) As Boolean
        Return GeometryMath.IsTwoRectangleIntersect2(mMinPt, mMaxPt, minPt, maxPt, 1)
    End Function

    Public Function IsContansPt(lePt1 As MxDrawPoint) As Boolean
        Return GeometryMath.IsPointOnRectangle2(lePt1, mMinPt, mMaxPt, 1)
    End Function

    ''' <summary>
    ''' Corners run top-left, bottom-left, bottom-right, top-right, and the polyline is closed by
    ''' passing True. For (0,0)-(10,4) the vertices are (0,4),(0,0),(10,0),(10,4).
    ''' </summary>
    Public Function ToPolyline() As MxDrawPolyline
        Dim pts As MxDrawPoints = New MxDrawPoints()
        pts.Add(mMinPt.x, mMaxPt.y, 0)
        pts.Add2(mMinPt)
        pts.Add(mMaxPt.x, mMinPt.y, 0)
        pts.Add2(mMaxPt)
        Return PolylineUtil.NewPolyline(pts, True)
    End Function
    ''' <summary>
    ''' Same corner order as ToPolyline, returned as a list instead of an entity.
    ''' </summary>
    Public Function ToPoints() As List(Of MxDrawPoint)
        Dim pt1 = ConstructPoint(mMinPt.x, mMaxPt.y, 0)
        Dim pt2 = mMinPt
        Dim pt3 = ConstructPoint(mMaxPt.x, mMinPt.y, 0)
        Dim pt4 = mMaxPt
        Dim pts = New List(Of MxDrawPoint)
        pts.Add(pt1)
        pts.Add(pt2)
        pts.Add(pt3)
        pts.Add(pt4)
        Return pts
    End Function

    Public Overridable Sub InitMaxBouding()

    End Sub
End Class

''' <summary>
''' Extent stored as four doubles, starting inverted like an empty MxBox.
''' </summary>
Public Class MxDrawMbr
    Public xMin As Double = Double.MaxValue
    Public xMax As Double = Double.MinValue
    Public yMin As Double = Double.MaxValue
    Public yMax As Double = Double.MinValue

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Each coordinate is kept as given, without rounding. An empty array leaves the inverted
    ''' initial values.
    ''' </summary>
    Public Sub New(mxPts As MxDrawPoint())
        For Each ptItem In mxPts

            xMin = Math.Min(xMin, ptItem.x)
            xMax = Math.Max(xMax, ptItem.x)
            yMin = Math.Min(yMin, ptItem.y)
            yMax = Math.Max(yMax, ptItem.y)
        Next
    End Sub

    Public Sub New(xMin As Double, yMin As Double, xMax As Double, yMax As Double)
        Me.xMin = xMin
        Me.xMax = xMax
        Me.yMin = yMin
        Me.yMax = yMax
    End Sub
End Class
