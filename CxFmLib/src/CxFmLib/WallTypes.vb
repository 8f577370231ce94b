' Written for 008 from its wall recognisers (BaseWall, RecoCoreWall, AiRecoCoreWall, AiRecoBrickWall,
' RecoBrickWall, WallArray, CoreWallHandle): the wall found from two parallel edge lines (Wall), the
' wall as drawn, a centre curve with a width (CxWall), its label (WallDim) and the walls and labels
' one recognition run collects (FollowRecoWallParam).
Imports BelneVia
Imports BelneVia.Box
Imports BelneVia.Geometry
Imports MxDrawXLib
Imports RaldaZa.MxBase.MxMath

Namespace CxFmLib

    ''' <summary>One edge of a wall: a run of colinear lines in one direction.</summary>
    Public Class WallEdge
        Private ReadOnly mLines As New List(Of CxLine)

        Public Sub New(line As CxLine)
            mLines.Add(line)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mLines.Count
            End Get
        End Property

        Public Function GetLineAt(index As Integer) As CxLine
            Return mLines(index)
        End Function

        Public Function GetStarPt() As MxDrawPoint
            Return mLines(0).StartPt
        End Function

        Public Function GetEndPt() As MxDrawPoint
            Return mLines(mLines.Count - 1).EndPt
        End Function
    End Class

    ''' <summary>
    ''' A wall as found from a pair of parallel edge lines (List1 and List2, both running in the
    ''' first line's direction), before it becomes a CxWall.
    ''' </summary>
    Public Class Wall
        Public Property Id As Integer
        ''' <summary>The standard width the pair matched; the callers set it.</summary>
        Public Property Width As Integer
        ''' <summary>Found by the loose second pass (no layer or box test).</summary>
        Public Property IsFuzzyReco As Boolean
        Public Property LayerColor As New CalLayerColor
        Public ReadOnly Property List1 As New List(Of WallEdge)
        Public ReadOnly Property List2 As New List(Of WallEdge)
        ''' <summary>The end lines closing the wall at its ends (AddWallLine).</summary>
        Private ReadOnly mEndLines As New List(Of CxLine)

        Private Sub New()
        End Sub

        Public Shared Function NewWall(lineA As CxLine, lineB As CxLine) As Wall
            Dim w As New Wall
            Dim a As New CxLine(lineA.GetStartPoint, lineA.GetEndPoint) With {.Layer = lineA.Layer, .Color = lineA.Color}
            a.SetId(lineA.Id)
            Dim b As New CxLine(lineB.GetStartPoint, lineB.GetEndPoint) With {.Layer = lineB.Layer, .Color = lineB.Color}
            b.SetId(lineB.Id)
            ' Both edges run the same way, so their ends pair up start to start.
            Dim dot As Double = (a.EndPt.x - a.StartPt.x) * (b.EndPt.x - b.StartPt.x) + (a.EndPt.y - a.StartPt.y) * (b.EndPt.y - b.StartPt.y)
            If dot < 0 Then b.Reverse2()
            w.List1.Add(New WallEdge(a))
            w.List2.Add(New WallEdge(b))
            w.LayerColor.AddLayerColor(a.Layer, a.Color)
            w.LayerColor.AddLayerColor(b.Layer, b.Color)
            w.Width = CInt(Math.Round(GeometryMath.GetPointToLineDistance(b.StartPt, a.StartPt, a.EndPt, True)))
            Return w
        End Function

        ''' <summary>Edge one from its first start to its last end.</summary>
        Public Function GetList1End() As CxLine
            Return New CxLine(List1(0).GetStarPt, List1(List1.Count - 1).GetEndPt)
        End Function

        Public Function GetList2End() As CxLine
            Return New CxLine(List2(0).GetStarPt, List2(List2.Count - 1).GetEndPt)
        End Function

        Public ReadOnly Property Angle As Double
            Get
                Dim e1 = GetList1End()
                Return GeometryMath.GetLineAngle(e1.StartPt, e1.EndPt)
            End Get
        End Property

        Public Sub AddWallLine(line As CxLine)
            mEndLines.Add(line)
            LayerColor.AddLayerColor(line.Layer, line.Color)
        End Sub

        ''' <summary>The ids of every line the wall was built from, edges and ends.</summary>
        Public Function GetAllLineId() As List(Of Long)
            Dim ids As New List(Of Long)
            For Each edge In List1.Concat(List2)
                For i As Integer = 0 To edge.Count - 1
                    ids.Add(edge.GetLineAt(i).Id)
                Next
            Next
            For Each line In mEndLines
                ids.Add(line.Id)
            Next
            Return ids
        End Function

        ''' <summary>
        ''' The outline: edge one's extent and the projection of edge two's onto it, whichever spans
        ''' farther, closed across to edge two (0 and 1 on edge one, 2 opposite 1, 3 opposite 0).
        ''' </summary>
        Private Function ToPs() As MxDrawPoints
            Dim e1 = GetList1End()
            Dim e2 = GetList2End()
            Dim p1 As MxDrawPoint = GeometryMath.GetPedalPoint(e2.StartPt, e1.StartPt, e1.EndPt)
            Dim p2 As MxDrawPoint = GeometryMath.GetPedalPoint(e2.EndPt, e1.StartPt, e1.EndPt)
            Dim ends As MxDrawPoints = GeometryMath.GetMaxLenTwoPoint(e1.StartPt, e1.EndPt, p1, p2)
            Dim s As MxDrawPoint = ends.Item(0), e As MxDrawPoint = ends.Item(1)
            If Not GeometryMath.IsSameAngle(GeometryMath.GetLineAngle(s, e), e1.Angle, 1.0) Then
                Dim t = s : s = e : e = t
            End If
            Dim ps As New MxDrawPoints
            ps.Add2(s)
            ps.Add2(e)
            ps.Add2(GeometryMath.GetPedalPoint(e, e2.StartPt, e2.EndPt))
            ps.Add2(GeometryMath.GetPedalPoint(s, e2.StartPt, e2.EndPt))
            Return ps
        End Function

        ''' <summary>The centre line, from the middle of one end to the middle of the other.</summary>
        Public Function ToLine() As MxDrawLine
            Dim ps As MxDrawPoints = ToPs()
            Return RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructLine(GeometryMath.GetCenterPoint(ps.Item(0), ps.Item(3)),
                                                                          GeometryMath.GetCenterPoint(ps.Item(1), ps.Item(2)))
        End Function

        ''' <summary>The outline, its start pushed out by expendStart and its end by expendEnd.</summary>
        Public Function ToPolyline(Optional expendStart As Double = 0.0, Optional expendEnd As Double = 0.0) As MxDrawPolyline
            If expendStart = 0 AndAlso expendEnd = 0 Then Return PolylineUtil.NewPolyline(ToPs(), True)
            Dim ps As MxDrawPoints = ToPs()
            Dim line As MxDrawLine = ToLine()
            Dim sp As MxDrawPoint = GeometryMath.GetExtendPoint(line.EndPoint, line.StartPoint, expendStart)
            Dim ep As MxDrawPoint = GeometryMath.GetExtendPoint(line.StartPoint, line.EndPoint, expendEnd)
            Dim half As Double = GeometryMath.GetPointToLineDistance(ps.Item(0), ps.Item(3), ps.Item(2), True) * 0.5
            Return PolylineUtil.NewPolyline(GeometryMath.GetLineBoundPoints(sp, ep, half), True)
        End Function
    End Class

    ''' <summary>The label of a wall: its text, the leader line found for it, its name and structure type.</summary>
    Public Class WallDim
        ''' <summary>The wall kind, the name of a wall without a label.</summary>
        Public Property Type As String
        Public Property Name As String
        Public Property StructureType As String
        Public Property EntityText As MxDrawText
        ''' <summary>Candidate leader lines near the text.</summary>
        Public Property FirstLines As New List(Of CxCurve)
        ''' <summary>The leader chosen; Nothing when the label has none.</summary>
        Public Property CxLine As CxCurve
        Public Property LineLayer As String

        Public Sub New()
        End Sub

        Public Sub New(type As String)
            Me.Type = type
            Me.StructureType = type
        End Sub

        ''' <summary>The label's name, or the wall kind where it has none.</summary>
        Public Function GetDefultName() As String
            If String.IsNullOrEmpty(Name) Then Return Type
            Return Name
        End Function

        Public ReadOnly Property TextId As Long
            Get
                Return EntityText.ObjectID
            End Get
        End Property

        ''' <summary>A new box around the text on each read (callers grow it).</summary>
        Public ReadOnly Property CxBox As BelneVia.Box.CxBox
            Get
                Dim minPt As MxDrawPoint = Nothing, maxPt As MxDrawPoint = Nothing
                EntityText.GetBoundingBox(minPt, maxPt)
                Return New BelneVia.Box.CxBox(minPt, maxPt)
            End Get
        End Property
    End Class

    ''' <summary>A wall to draw: a centre curve (line or arc) with a width, its label and its openings.</summary>
    Public Class CxWall
        Inherits ApiObject

        Private mCurve As CxCurve
        Private mWidth As Double
        Private mProfile As MxDrawPolyline
        Private ReadOnly mMcds As New List(Of Mcd)

        Public Property WallDim As WallDim
        Public Property Layer As String
        ''' <summary>The wall's line carries a beam label: it is a beam, not a wall.</summary>
        Public Property IsBeam As Boolean

        Private Sub New()
            SetApiObjctDefautId()
        End Sub

        Public Shared Function NewBrickWall(pt1 As MxDrawPoint, pt2 As MxDrawPoint, width As Double, bulge As Double) As CxWall
            Return NewWall(pt1, pt2, width, bulge, New WallDim(BelneVia.ComponentNameType.BrickwallType))
        End Function

        Public Shared Function NewCoreWall(pt1 As MxDrawPoint, pt2 As MxDrawPoint, width As Double, name As String, bulge As Double) As CxWall
            Dim wallDim As New WallDim(BelneVia.ComponentNameType.CorewallType)
            If Not String.IsNullOrEmpty(name) Then wallDim.Name = name
            Return NewWall(pt1, pt2, width, bulge, wallDim)
        End Function

        Private Shared Function NewWall(pt1 As MxDrawPoint, pt2 As MxDrawPoint, width As Double, bulge As Double, wallDim As WallDim) As CxWall
            Dim w As New CxWall
            w.WallDim = wallDim
            w.mWidth = width
            If bulge = 0 Then
                w.mCurve = New CxLine(pt1, pt2)
            Else
                w.mCurve = New CxArc(PolylineUtil.ToArc(pt1, pt2, bulge))
            End If
            Return w
        End Function

        ''' <summary>The centre curve; setting it drops the cached outline.</summary>
        Public Property Curve As CxCurve
            Get
                Return mCurve
            End Get
            Set(value As CxCurve)
                mCurve = value
                mProfile = Nothing
            End Set
        End Property

        Public Property Width As Double
            Get
                Return mWidth
            End Get
            Set(value As Double)
                mWidth = value
                mProfile = Nothing
            End Set
        End Property

        ''' <summary>Direction from the curve's start to its end.</summary>
        Public ReadOnly Property Angle As Double
            Get
                Return GeometryMath.GetLineAngle(mCurve.GetStartPoint, mCurve.GetEndPoint)
            End Get
        End Property

        ''' <summary>The outline, the curve widened by half the width to each side; isRefresh rebuilds it.</summary>
        Public Function GetProfile(isRefresh As Boolean) As MxDrawPolyline
            If mProfile Is Nothing OrElse isRefresh Then mProfile = BuildProfile()
            Return mProfile
        End Function

        Private Function BuildProfile() As MxDrawPolyline
            Dim half As Double = mWidth / 2
            Dim arc = TryCast(mCurve, CxArc)
            If arc Is Nothing Then
                Return PolylineUtil.NewPolyline(GeometryMath.GetLineBoundPoints(mCurve.GetStartPoint, mCurve.GetEndPoint, half), True)
            End If
            Dim sweep As Double = arc.EndAngle - arc.StartAngle
            If sweep < 0 Then sweep += 2 * Math.PI
            Dim b As Double = Math.Tan(sweep / 4)
            Dim pl As New MxDrawPolyline
            Dim rOut As Double = arc.Radius + half, rIn As Double = Math.Max(arc.Radius - half, 0)
            pl.AddVertexAt(PointAt(arc.Center, rOut, arc.StartAngle), b)
            pl.AddVertexAt(PointAt(arc.Center, rOut, arc.EndAngle), 0)
            pl.AddVertexAt(PointAt(arc.Center, rIn, arc.EndAngle), -b)
            pl.AddVertexAt(PointAt(arc.Center, rIn, arc.StartAngle), 0)
            pl.IsClosedStatus = True
            Return pl
        End Function

        Private Shared Function PointAt(center As MxDrawPoint, radius As Double, radian As Double) As MxDrawPoint
            Return RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructPoint(center.x + radius * Math.Cos(radian), center.y + radius * Math.Sin(radian), 0)
        End Function

        ''' <summary>The centre curve as a polyline (an arc keeps its bulge).</summary>
        Public Function GetCenterPolyline() As MxDrawPolyline
            Dim arc = TryCast(mCurve, CxArc)
            If arc IsNot Nothing Then Return PolylineUtil.NewPolyline(CType(arc.mEntity, MxDrawArc))
            Return PolylineUtil.NewPolyline(New List(Of MxDrawPoint) From {mCurve.GetStartPoint, mCurve.GetEndPoint}, False)
        End Function

        ''' <summary>The openings (doors, windows, columns) placed on this wall.</summary>
        Public Function McdList() As List(Of Mcd)
            Return mMcds
        End Function

        Public Sub AddCxMcd(mcd As Mcd)
            If mcd IsNot Nothing AndAlso Not mMcds.Contains(mcd) Then mMcds.Add(mcd)
        End Sub

        Public Sub AddRangeCxMcd(mcds As IEnumerable(Of Mcd))
            For Each m In mcds
                AddCxMcd(m)
            Next
        End Sub

        Protected Overrides Function GetBoundingBox() As MxDrawPoints
            Return GetProfile(False).GetBoundingBox2
        End Function

        Public Overrides Function Copy(Optional isDeep As Boolean = False) As ApiObject
            Dim w As CxWall = NewWall(mCurve.GetStartPoint, mCurve.GetEndPoint, mWidth, 0, WallDim)
            w.mCurve = mCurve
            w.Layer = Layer
            w.IsBeam = IsBeam
            w.AddRangeCxMcd(mMcds)
            Return w
        End Function
    End Class

    ''' <summary>
    ''' What one wall recognition run over the area [minPt, maxPt] collects: the walls, kept in boxes
    ''' by place so neighbours are found without scanning all; the walls made from openings; the
    ''' joined result (LastWallCol); and the core-wall and beam labels with the layers their leaders lie on.
    ''' </summary>
    Public Class FollowRecoWallParam
        ''' <summary>Side of the square cells the area is split into.</summary>
        Private Const CellSize As Double = 10000
        Private ReadOnly mMinPt As MxDrawPoint
        Private ReadOnly mCells As New Dictionary(Of String, BoxCxWall)

        Public ReadOnly Property ListBoxWall As New List(Of BoxCxWall)
        Public ReadOnly Property ListMcdCxWall As New List(Of CxWall)
        Public Property LastWallCol As New Collection
        Public ReadOnly Property ListCoreDim As New List(Of WallDim)
        Public ReadOnly Property ListBeamDim As New List(Of WallDim)
        Public ReadOnly Property CoreDimLayerColor As New CalLayerColor
        Public ReadOnly Property BeamDimLayerColor As New CalLayerColor

        Public Sub New(minPt As MxDrawPoint, maxPt As MxDrawPoint)
            mMinPt = If(minPt, RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructPoint(0, 0, 0))
        End Sub

        ''' <summary>Files a wall in the box of the cell its middle lies in, growing the box to hold it.</summary>
        Public Sub AddRealCxWall(wall As CxWall)
            Dim mid As MxDrawPoint = GeometryMath.GetCenterPoint(wall.Curve.GetStartPoint, wall.Curve.GetEndPoint)
            Dim ix As Integer = CInt(Math.Floor((mid.x - mMinPt.x) / CellSize))
            Dim iy As Integer = CInt(Math.Floor((mid.y - mMinPt.y) / CellSize))
            Dim key As String = ix & "," & iy
            Dim bounds As MxDrawPoints = wall.GetProfile(False).GetBoundingBox2
            Dim box As BoxCxWall = Nothing
            If Not mCells.TryGetValue(key, box) Then
                box = New BoxCxWall(bounds.Item(0), bounds.Item(1))
                mCells.Add(key, box)
                ListBoxWall.Add(box)
            Else
                box.UnionBox(bounds.Item(0), bounds.Item(1))
            End If
            box.Add(wall)
        End Sub

        Public Sub AddWall(wall As CxWall)
            AddRealCxWall(wall)
        End Sub

        ''' <summary>A wall from a pair of edges: the drawn wall takes the edges' layer.</summary>
        Public Sub AddWall(wall As Wall, cxWall As CxWall)
            cxWall.Layer = wall.LayerColor.GetLayer()
            AddRealCxWall(cxWall)
        End Sub

        ''' <summary>An opening with no wall to sit in becomes a wall of its own, carrying it.</summary>
        Public Sub AddWall(mcd As Mcd)
            Dim wall As CxWall = CxWall.NewBrickWall(mcd.Pt1, mcd.Pt2, mcd.Width, mcd.Bugle)
            wall.Layer = mcd.Layer
            wall.AddCxMcd(mcd)
            ListMcdCxWall.Add(wall)
        End Sub

        Public Sub AddCoreDim(wallDim As WallDim)
            ListCoreDim.Add(wallDim)
            If wallDim.CxLine IsNot Nothing Then CoreDimLayerColor.AddLayer(wallDim.CxLine.Layer)
        End Sub

        Public Sub AddBeamDim(wallDim As WallDim)
            ListBeamDim.Add(wallDim)
            If wallDim.CxLine IsNot Nothing Then BeamDimLayerColor.AddLayer(wallDim.CxLine.Layer)
        End Sub

        ''' <summary>Shrinks each box back to the walls it holds.</summary>
        Public Sub InitMaxBouding()
            For Each wallBox In ListBoxWall
                If wallBox.Count > 0 Then wallBox.InitMaxBouding()
            Next
        End Sub
    End Class

End Namespace
