' Groups the line segments of a beam's two parallel edges into List1 and List2 and derives its
' geometry from them. AddList1 and AddList2 keep each list colinear and pointing one shared way,
' and grow the span's bounding box as they go. From the end points of both lists, ToPs builds a
' four-corner outline and caches it. ToLine, ToPolyline and GetLength build on that outline, and
' ToStandard can flip the whole span. Both lists must hold at least one line before Angle, ToPs or
' any method built on them is used. BoxBeamSpan holds spans and rebuilds its own bounds from their
' boxes.
Imports BelneVia
Imports BelneVia.Box
Imports BelneVia.Geometry
Imports BelneVia.Sort
Imports MxDrawXLib
Imports RaldaZa
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Namespace CxFmLib
Public Class BeamSpan
    Implements IGetCxBox

    Public Property BeamDim As DorroVio.BeamInfo.BeamDim

    Private pBox As New CxBox
    Public Width As Double
    Public Height As Double
    ''' <summary>
    ''' Set by the first line ever added to either list, so List2 is oriented against the same
    ''' reference direction pAng as List1.
    ''' </summary>
    Private IsHaveAngle As Boolean
    Private pAng As Double
    Public Property TaggedSeek As Boolean = True
    Public Property DimNotSure As Boolean
    Public List1 As New List(Of CxLine)
    Public List2 As New List(Of CxLine)

    Public Property LayerColor As New CalLayerColor
    Public Property IsRecoedEndLine As Boolean = False

    ''' <summary>
    ''' Direction from the first start point of List1 to its last end point, not the direction of
    ''' any single segment.
    ''' </summary>
    Public ReadOnly Property Angle As Double
        Get
            Dim ps As MxDrawPoints = GetList1End()
            Return RaldaZa.MxBase.MxMath.GeometryMath.GetLineAngle(ps(0), ps(1))
        End Get
    End Property

    Public Property StartSupport As New Support
    Public Property EndSupport As New Support

    Public ReadOnly Property CxBox As CxBox Implements IGetCxBox.CxBox
        Get
            Return pBox
        End Get
    End Property
    Public Function AddList1(ByVal line As CxLine) As Boolean
        Return AddList(line, List1)
    End Function
    Public Function AddList2(ByVal line As CxLine) As Boolean
        Return AddList(line, List2)
    End Function
    ''' <summary>
    ''' The box and layer colour are updated before any check, so a rejected line still widens the
    ''' box. The line is copied, so reversing it leaves the caller's line unchanged. Example: the
    ''' first List1 line at 0° sets pAng to 0; a first List2 line at 180° is then reversed to 0°.
    ''' </summary>
    Private Function AddList(ByVal pline As CxLine, ByRef list As List(Of CxLine)) As Boolean
        pBox.GetMaxBounding(pline.StartPt)
        pBox.GetMaxBounding(pline.EndPt)
        LayerColor.AddLayerColor(pline.Layer, pline.Color)
        ' Any new line can change the list ends, so the cached outline is dropped.
        If proflePs IsNot Nothing Then
            proflePs = Nothing
        End If
        Dim oLine As New CxLine(pline.GetStartPoint, pline.GetEndPoint)
        Dim ang1 As Double = RaldaZa.MxBase.MxMath.GeometryMath.GetLineAngle(oLine.GetStartPoint, oLine.GetEndPoint)
        If list.Count = 0 Then
            ' A first line that is neither parallel nor opposite to pAng within 1° is still added,
            ' unreversed.
            If IsHaveAngle Then
                If RaldaZa.MxBase.MxMath.GeometryMath.IsSameOrInverseAngle(ang1, pAng, 1.0) Then
                    If RaldaZa.MxBase.MxMath.GeometryMath.IsInverseAngle(pAng, ang1, 1.0) Then oLine.Reverse2()
                Else

                End If
            Else
                pAng = ang1
                IsHaveAngle = True
            End If
            list.Add(oLine)
            Return True
        End If

        ' Later lines must be colinear with the list's first line within a tolerance of 1;
        ' otherwise they are refused with False.
        If Not RaldaZa.MxBase.MxMath.GeometryMath.IsTwoLineColinear(list.Item(0).GetStartPoint, list.Item(0).GetEndPoint,
                                    oLine.GetStartPoint, oLine.GetEndPoint, 1) Then
            Return False
        End If

        If RaldaZa.MxBase.MxMath.GeometryMath.IsSameAngle(pAng, ang1, 1.0) Then
            list.Add(oLine)
            Return True
        End If

        If RaldaZa.MxBase.MxMath.GeometryMath.IsInverseAngle(pAng, ang1, 1.0) Then
            oLine.Reverse2()
            list.Add(oLine)
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Assumes the segments were appended in order along the edge. It throws if List1 is empty.
    ''' </summary>
    Public Function GetList1End() As MxDrawPoints
        Dim ret As MxDrawPoints = New MxDrawPointsClass
        ret.Add2(List1(0).GetStartPoint)
        ret.Add2(List1(List1.Count - 1).GetEndPoint)
        Return ret
    End Function
    Public Function GetList2End() As MxDrawPoints
        Dim ret As MxDrawPoints = New MxDrawPointsClass
        ret.Add2(List2(0).GetStartPoint)
        ret.Add2(List2(List2.Count - 1).GetEndPoint)
        Return ret
    End Function
    Private proflePs As MxDrawPoints
    ''' <summary>
    ''' Returns the cached outline until AddList or ToStandard clears it.
    ''' </summary>
    Public Function ToPs() As MxDrawPoints
        If proflePs IsNot Nothing Then Return proflePs
        Dim ps1 As MxDrawPoints = GetList1End()
        Dim ps2 As MxDrawPoints = GetList2End()
        proflePs = ToPs(ps1(0), ps1(1), ps2(0), ps2(1))
        Return proflePs
    End Function
    Public Function ToLine() As MxDrawLine
        Dim ps As MxDrawPoints = Me.ToPs
        ' Corners 0 and 3 face each other across the width, as do corners 1 and 2, so their
        ' midpoints are the centerline's ends.
        Dim sPs As MxDrawPoint = GeometryMath.GetCenterPoint(ps(0), ps(3))
        Dim ePs As MxDrawPoint = GeometryMath.GetCenterPoint(ps(1), ps(2))
        Return MxGraphic.GraphicConstruct.ConstructLine(sPs, ePs)
    End Function

    ''' <summary>
    ''' With both extensions zero it returns the plain outline. Otherwise it extends the centerline
    ''' by expendStart past its start and by expendEnd past its end, then offsets it by half the
    ''' width on each side. The width is the distance from List1's start to the List2 line.
    ''' </summary>
    Public Function ToPolyline(Optional expendStart As Double = 0.0, Optional expendEnd As Double = 0.0) As MxDrawPolyline
        If expendEnd = 0 AndAlso expendStart = 0 Then
            Return PolylineUtil.NewPolyline(ToPs(), True)
        End If

        Dim line As MxDrawLine = Me.ToLine
        Dim sp As MxDrawPoint = MxBase.MxMath.GeometryMath.GetExtendPoint(line.EndPoint, line.StartPoint, expendStart)
        Dim ep As MxDrawPoint = MxBase.MxMath.GeometryMath.GetExtendPoint(line.StartPoint, line.EndPoint, expendEnd)

        Dim ps1 = Me.GetList1End
        Dim ps2 = Me.GetList2End

        Dim beamWidth As Double = MxBase.MxMath.GeometryMath.GetPointToLineDistance(ps1(0), ps2(0), ps2(1), True)

        Return MxMath.PolylineUtil.NewPolyline(MxBase.MxMath.GeometryMath.GetLineBoundPoints(sp, ep, beamWidth * 0.5), True)
    End Function



    Public Function GetLength() As Double
        Return Me.ToLine.GetLength2
    End Function

    ''' <summary>
    ''' Projects List2's ends onto the List1 line and keeps the farthest pair, so the outline covers
    ''' whichever edge reaches further. Example: List1 (0,0)-(10,0) and List2 (2,3)-(12,3) project
    ''' to (2,0) and (12,0). The pair kept is (0,0)-(12,0), which gives (0,0), (12,0), (12,3),
    ''' (0,3).
    ''' </summary>
    Private Function ToPs(ByVal linePt1 As MxDrawPoint, linePt2 As MxDrawPoint,
                      ByVal lePt1 As MxDrawPoint, ByVal lePt2 As MxDrawPoint) As MxDrawPoints


        Dim pPt1 As MxDrawPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetPedalPoint(lePt1, linePt1, linePt2)
        Dim pPt2 As MxDrawPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetPedalPoint(lePt2, linePt1, linePt2)

        Dim ps As MxDrawPoints = GetMaxLenPs(linePt1, linePt2, pPt1, pPt2)

        Dim landAng As Double = RaldaZa.MxBase.MxMath.GeometryMath.GetLineAngle(linePt1, linePt2)
        Dim nLandAng As Double = RaldaZa.MxBase.MxMath.GeometryMath.GetLineAngle(ps(0), ps(1))
        Dim aPt1 As MxDrawPoint
        Dim aPt2 As MxDrawPoint
        ' The chosen pair may come out against List1's direction. If so, it is swapped so the
        ' corners always follow List1.
        If RaldaZa.MxBase.MxMath.GeometryMath.IsSameAngle(nLandAng, landAng, 1.0) Then
            aPt1 = RaldaZa.MxBase.MxMath.GeometryMath.GetPedalPoint(ps(0), lePt1, lePt2)
            aPt2 = RaldaZa.MxBase.MxMath.GeometryMath.GetPedalPoint(ps(1), lePt1, lePt2)

            ' The far corners are added in reverse so the four points run around the rectangle.
            ps.Add2(aPt2)
            ps.Add2(aPt1)
            Return ps
        Else
            Dim nps As MxDrawPoints = New MxDrawPointsClass
            nps.Add2(ps(1))
            nps.Add2(ps(0))
            aPt1 = RaldaZa.MxBase.MxMath.GeometryMath.GetPedalPoint(nps(0), lePt1, lePt2)
            aPt2 = RaldaZa.MxBase.MxMath.GeometryMath.GetPedalPoint(nps(1), lePt1, lePt2)

            nps.Add2(aPt2)
            nps.Add2(aPt1)
            Return nps
        End If
    End Function
    ''' <summary>
    ''' Checks every pair (six pairs for four points). The strict greater-than keeps the first pair
    ''' found when lengths tie.
    ''' </summary>
    Private Function GetMaxLenPs(ByVal ParamArray ps() As MxDrawPoint) As MxDrawPoints
        Dim idx1, idx2 As Integer
        Dim maxLen As Double = Double.MinValue
        For i As Integer = 0 To ps.Length - 1 Step 1
            For j = i + 1 To ps.Length - 1 Step 1
                Dim len As Double = ps(i).DistanceTo(ps(j))
                If len > maxLen Then
                    maxLen = len
                    idx1 = i
                    idx2 = j
                End If
            Next
        Next

        Dim ret As MxDrawPoints = New MxDrawPointsClass
        ret.Add2(ps(idx1))
        ret.Add2(ps(idx2))
        Return ret
    End Function
    ''' <summary>
    ''' The tolerance is sin(1°) times the first segment's length. If OrderClass.IsMaxPt accepts the
    ''' current end point, nothing changes. Otherwise both lists are reversed, and each line's
    ''' points are passed through OrderClass.PtOrder. The supports are swapped and the cached
    ''' outline is cleared.
    ''' </summary>
    Public Sub ToStandard()

        Dim sPt As MxDrawPoint = Me.List1(0).StartPt
        Dim ePt As MxDrawPoint = Me.List1(0).EndPt
        Dim dis As Double = Math.Sin(GeometryMath.AngleToRadian(1)) * GeometryMath.CalcDistance(sPt, ePt, False)
        If OrderClass.IsMaxPt(ePt, sPt, dis) Then Return

        Me.List1.Reverse()
        For Each pline As CxLine In List1
            OrderClass.PtOrder(pline.StartPt, pline.EndPt, dis)
        Next

        Me.List2.Reverse()
        For Each pline As CxLine In List2
            OrderClass.PtOrder(pline.StartPt, pline.EndPt, dis)
        Next

        Dim pSup As Support = Me.StartSupport
        Me.StartSupport = Me.EndSupport
        Me.EndSupport = pSup

        If proflePs IsNot Nothing Then
            proflePs = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Cached width, where zero means not yet computed. ToStandard and AddList leave it as it is.
    ''' </summary>
    Private _Width As Double

    Public Function GetRealWidth() As Double


        If _Width = 0 Then
            Dim Ps1 As MxDrawPoints = Me.GetList1End
            Dim Ps2 As MxDrawPoints = Me.GetList2End
            ' Measured from List2's start to the List1 line, the reverse of the way ToPolyline
            ' measures.
            _Width = MxBase.MxMath.GeometryMath.GetPointToLineDistance(Ps2(0), Ps1(0), Ps1(1), True)

        End If
        Return _Width
    End Function
End Class

Public Class BoxBeamSpan
    Inherits CxBox
    Implements IADUS(Of BeamSpan)
    ''' <summary>
    ''' Backing store for the IADUS members.
    ''' </summary>
    Private mList As List(Of BeamSpan) = New List(Of BeamSpan)
    Public Sub New(minPt As MxDrawPoint, mMaxpt As MxDrawPoint)
        MyBase.New(minPt, mMaxpt)
    End Sub
    Public ReadOnly Property Count As Integer Implements IADUS(Of BeamSpan).Count
        Get
            Return mList.Count
        End Get
    End Property
    Public Sub Add(arg As BeamSpan) Implements IADUS(Of BeamSpan).Add
        mList.Add(arg)
    End Sub
    Public Sub Remove(index As Integer) Implements IADUS(Of BeamSpan).Remove
        mList.RemoveAt(index)
    End Sub
    Public Function Item(index As Integer) As BeamSpan Implements IADUS(Of BeamSpan).Item
        Return mList.Item(index)
    End Function
    ''' <summary>
    ''' ReNew clears the box, and then the box is grown to the union of every held span's box. The
    ''' result is then passed to ScaleBox with factor 2.
    ''' </summary>
    Public Overrides Sub InitMaxBouding()
        ReNew()
        For Each bm As BeamSpan In mList
            With bm.CxBox
                UnionBox(.mMinPt, .mMaxPt)
            End With
        Next
        ScaleBox(2)
    End Sub
End Class
End Namespace
