' Models beams as a centre segment with an integer width and an optional bulge, and groups beams
' in one collection. Beam derives its drawing geometry on demand: an ordered line, an arc from the
' bulge, an outline polyline offset by half the width, and a cached cross line at StartPt.
' GroupBeam keeps a beam list and an id list that Add and Remove change together at the same
' index, and builds its bounding box from every member's outline.
Imports RaldaZa.MxBase
Imports MxDrawXLib
Imports BelneVia.Geometry
Imports BelneVia.Sort

Public Class Beam

    Public RevitId As Long

    Public Property StartPt As MxDrawPoint
    Public Property EndPt As MxDrawPoint
    Public Property Bulge As Double
     
    Public ReadOnly Property Angle As Double
        Get
            Return MxMath.GeometryMath.GetLineAngle(StartPt, EndPt)
        End Get
    End Property


    Private _VerticalLine As CxLine


    Public ReadOnly Property VerticalLine As CxLine
        Get
            ' Computed on first read only, so later changes to StartPt, EndPt or RealWidth leave
            ' the cached line as it was.
            If _VerticalLine Is Nothing Then
                Dim lineRadian As Double = MxMath.GeometryMath.GetLineRadian(StartPt, EndPt)
                Dim pts() As MxDrawPoint = MxMath.GeometryMath.GetPedalLine(StartPt, lineRadian, RealWidth / 2, RealWidth / 2)
                ' Uses the same PtOrder call as ToLine, so both results share one endpoint
                ' ordering.
                OrderClass.PtOrder(pts(0), pts(1), 2)
                _VerticalLine = New CxLine(pts(0), pts(1))
            End If
            Return _VerticalLine
        End Get
    End Property

    Public Sub New(ByVal sPt As MxDrawPoint, ByVal ePt As MxDrawPoint, ByVal pRealWidth As Integer, Optional bugle As Double = 0)
        StartPt = sPt
        EndPt = ePt
        RealWidth = pRealWidth
        Me.Bulge = bugle
    End Sub

    Public Function ToLine() As MxDrawLine
        ' Ordering works on locals, so the StartPt and EndPt properties are not reassigned.
        Dim sPt = StartPt, ePt = EndPt
        OrderClass.PtOrder(sPt, ePt, 2)
        Return MxGraphic.GraphicConstruct.ConstructLine(sPt, ePt)
    End Function


    Public Function GetArc() As CxArc
        Dim mArc = MxMath.PolylineUtil.ToArc(StartPt, EndPt, Bulge)
        Dim aArc As New CxArc(mArc)
        Return aArc
    End Function

    Public Property BeamDim As BeamInfo.BeamDim

    Public Property RealWidth As Integer


    Dim _plofile As MxDrawPolyline
    Public Function ToPolyline() As MxDrawPolyline
        Dim pts As MxDrawPoints
        ' In VB "/" is floating division, so a RealWidth of 5 gives an offset of 2.5, not 2.
        pts = MxMath.GeometryMath.GetLineBoundPoints(StartPt, EndPt, RealWidth / 2)
        ' Each call builds a new polyline and overwrites _plofile.
        _plofile = MxMath.PolylineUtil.NewPolyline(pts, True)
        Return _plofile
    End Function
End Class


' 同一组梁集合,按照自身的沿轴方向组织
Public Class GroupBeam
    Inherits BelneVia.Box.CxBox
    Implements BelneVia.Box.IADUS(Of Beam)

    Dim IdList As New List(Of Long)
    Dim mList As New List(Of Beam)

    Public BeamDim As BeamInfo.BeamDim

    Public ReadOnly Property VerticalLine As CxLine
        Get
            ' Comes from the first beam, so an empty group throws ArgumentOutOfRangeException.
            Return mList(0).VerticalLine
        End Get
    End Property


    Public ReadOnly Property Count As Integer Implements BelneVia.Box.IADUS(Of Beam).Count
        Get
            Return mList.Count
        End Get
    End Property

    Public Sub Add(pGp As Beam) Implements BelneVia.Box.IADUS(Of Beam).Add
        mList.Add(pGp)
        IdList.Add(pGp.RevitId)
    End Sub

    Public Function Item(index As Integer) As Beam Implements BelneVia.Box.IADUS(Of Beam).Item
        Return mList.Item(index)
    End Function

    Public Sub Remove(index As Integer) Implements BelneVia.Box.IADUS(Of Beam).Remove
        ' Both lists drop the same index, which keeps each id aligned with its beam.
        mList.RemoveAt(index)
        IdList.RemoveAt(index)
    End Sub
    Public Overrides Sub InitMaxBouding()
        ' Each member's outline bounding box passes its two corner points to GetMaxBounding, and
        ' ScaleBox(2) is applied after all are gathered.
        ReNew()
        For Each tb In mList
            Dim mPts = tb.ToPolyline.GetBoundingBox2
            GetMaxBounding(mPts.Item(0))
            GetMaxBounding(mPts.Item(1))
        Next
        ScaleBox(2)
    End Sub

    Public Function Clone() As GroupBeam
        ' Both lists are new, but they hold the same Beam objects, and BeamDim is not copied.
        Dim mp As New GroupBeam
        mp.mList = mList.ToList()
        mp.IdList = IdList.ToList()
        Return mp
    End Function

    Public Function GetIdList() As List(Of Long)
        ' Returns the internal list itself, so caller edits go out of step with the beam list.
        Return IdList
    End Function

    Public Function GetDimId() As Long
        If Me.BeamDim Is Nothing Then Return 0
        Return BeamDim.RevitId
    End Function

End Class
