' Groups consecutive beam spans into one logical beam and derives that beam's shared data and its
' location curve. BeamSpanGroup keeps spans in the order Add receives them. Name, size, span text
' and category come from the first span, and the end level offset comes from the last.
' GetOffsetLocation calls GetBulge and merges the group into one two-vertex polyline from the
' first start point to the last end point. Every accessor indexes the list directly, so the group
' must hold at least one span before any property or method is used.
Imports RenraRio.XDbSymble
Imports BelneVia
Imports MxDrawXLib

Namespace XDbInstance
    ''' <summary>
    ''' Both span subclasses add no state of their own and report -1 from GetGuid.
    ''' </summary>
    Public Class XInstanceBeamSpan
        Inherits XInstanceBaseBeamSpan
        Public Sub New()
        End Sub

        Public Overrides Function GetGuid() As Integer
            Return -1
        End Function
    End Class

    Public Class XInstanceFoundationBeamSpan
        Inherits XInstanceBaseBeamSpan
        Public Sub New()
        End Sub

        Public Overrides Function GetGuid() As Integer
            Return -1
        End Function
    End Class

    ''' <summary>
    ''' Only carries a reference to the supporting instance handed to the constructor.
    ''' </summary>
    Public Class SupportInfo
        Public Instance As XInstance
        Public Sub New(ByVal pIns As XInstance)
            Instance = pIns
        End Sub
    End Class

    Public Class BeamSpanGroup
        ''' <summary>
        ''' List order is geometric order: index 0 is treated as the group's start and the last
        ''' index as its end.
        ''' </summary>
        Public mListGP As List(Of XInstanceBaseBeamSpan) = New List(Of XInstanceBaseBeamSpan)
        Public ReadOnly Property SpanStr As String
            Get
                Dim xbeam As XSymbleBaseBeam = CType(mListGP(0).GetXSymble(), XSymbleBaseBeam)
                Return xbeam.SpanStr
            End Get
        End Property
        Public ReadOnly Property RevitCategory As String
            Get
                ' The cast to XSymbleBaseBeam throws if the first span's symbol is another type.
                Return CType(mListGP(0).GetXSymble(), XSymbleBaseBeam).GetRevitCategory()
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return mListGP(0).GetXSymble().Name
            End Get
        End Property

        Public ReadOnly Property Width As Integer
            Get
                Return mListGP(0).GetDrawWidth
            End Get
        End Property

        Public ReadOnly Property Height As Integer
            Get
                Return mListGP(0).GetDrawHeight
            End Get
        End Property

        Public ReadOnly Property StartLevelOffset As Double
            Get
                Return mListGP(0).StartLevelOffset
            End Get
        End Property

        Public ReadOnly Property EndLevelOffset As Double
            Get
                ' Unlike the other properties, this one reads the last span, so the group's end
                ' elevation follows whichever span was added last.
                Return mListGP(mListGP.Count - 1).EndLevelOffset
            End Get
        End Property

        Public Function GetFullName() As String
            Dim xbeam As XSymbleBaseBeam = CType(mListGP(0).GetXSymble(), XSymbleBaseBeam)
            ' Width and Height here are the first span's draw sizes, so the full name never
            ' reflects a later span with different dimensions.
            Return TextUtil.CreateBeamName(xbeam.Name, Width, Height, xbeam.SpanStr)
        End Function

        ''' <summary>
        ''' A first span with zero bulge makes the whole group straight, whatever the later spans
        ''' hold. A single curved span returns its own bulge unchanged.
        ''' </summary>
        Public Function GetBulge() As Double
            Dim bulge As Double = mListGP(0).Bulge
            If bulge = 0 Then
                Return 0
            End If
            If mListGP.Count = 1 Then
                Return bulge
            End If
            ' For several spans the arc runs through three points: the group start, the first
            ' span's end as the middle point, and the group end. For spans A→B and B→C, the arc is
            ' A, B, C.
            Dim spt As MxDrawPoint = mListGP(0).StartPt
            Dim midp As MxDrawPoint = mListGP(0).EndPt
            Dim ept As MxDrawPoint = mListGP(mListGP.Count - 1).EndPt
            Dim marc As MxDrawArc = RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructArc(spt, midp, ept)
            ' When no arc can be built from the three points, the group is treated as straight.
            If marc Is Nothing Then
                Return 0
            End If
            Return RaldaZa.MxBase.MxMath.PolylineUtil.GetBulge(marc.StartAngle, marc.EndAngle)
        End Function

        Public Function GetOffsetLocation() As MxDrawPolyline
            Dim spt As MxDrawPoint = mListGP(0).StartPt
            Dim ept As MxDrawPoint = mListGP(mListGP.Count - 1).EndPt
            Dim bulge As Double = GetBulge()

            Dim xspan As XInstanceBaseBeamSpan = mListGP(0)
            Dim xlocationcurve As MxDrawPolyline = xspan.GetOffsetLocationCuve()

            Dim mylineArr As MxDrawPolyline = New MxDrawPolylineClass()
            ' The bulge sits on the first vertex, so the single segment from spt to ept carries
            ' the whole group's curvature.
            mylineArr.AddVertexAt(spt, bulge)
            mylineArr.AddVertexAt(ept)

            ' The shift direction is the start-to-end chord turned by +π/2. A chord along +X with
            ' offset 50 therefore moves the polyline 50 units along +Y. A negative offset moves it
            ' the other way.
            If mListGP(0).RightLeftOffset <> 0 Then
                Dim radAng As Double = RaldaZa.MxBase.MxMath.GeometryMath.GetLineRadian(mylineArr.GetStartPoint(), mylineArr.GetEndPoint())
                radAng = RaldaZa.MxBase.MxMath.GeometryMath.AddRadian(radAng, Math.PI / 2)
                Dim retpt = RaldaZa.MxBase.MxMath.GeometryMath.GetExtendPoint(New MxDrawPointClass, radAng, mListGP(0).RightLeftOffset)
                mylineArr.Move(New MxDrawPointClass(), retpt)
            End If
            Return mylineArr
        End Function

        Public Sub Add(ByVal arg As XInstanceBaseBeamSpan)
            mListGP.Add(arg)
        End Sub

    End Class


End Namespace
