Imports System.Xml.Serialization
Imports MxDrawXLib

Namespace Rebar

    ''' <summary>
    ''' The rebar layout of one column section: longitudinal bars, stirrups, the section's edges
    ''' (Bhc) and the stirrup spacing of the dense zone.
    ''' </summary>
    Public Class RebarManage
        <XmlAttribute("EncryptionArea")>
        Public Property EncryptionArea As String = ""
        <XmlElement("LongitudinalRebar")>
        Public Property ListLongitudinalRebar As New List(Of LongitudinalRebar)
        <XmlElement("HoopingRebar")>
        Public Property ListHoopingRebar As New List(Of HoopingRebar)
        <XmlElement("Bhc")>
        Public Property ListBhc As New List(Of Bhc)
        ''' <summary>
        ''' The section outline as X,Y pairs, filled by GetShape.
        ''' </summary>
        <XmlElement("ShapePoint")>
        Public Property ListShapePoint As New List(Of CADPoint)

        ''' <summary>
        ''' Drops the longitudinal bars that carry no rebar text, which cannot be exported.
        ''' </summary>
        Public Sub checkLongitudinalRebar()
            ListLongitudinalRebar.RemoveAll(Function(r) String.IsNullOrWhiteSpace(r.info))
        End Sub

        ''' <summary>
        ''' Records the outline of the column section from its polyline.
        ''' </summary>
        Public Sub GetShape(ByVal outline As MxDrawPolyline)
            ListShapePoint.Clear()
            If outline Is Nothing Then Return
            For i = 0 To outline.NumVerts - 1
                Dim pt As MxDrawPoint = outline.GetPointAt(i)
                ListShapePoint.Add(New CADPoint(pt.x, pt.y))
            Next
        End Sub

        Public Function Clone() As RebarManage
            Dim c As New RebarManage With {.EncryptionArea = EncryptionArea}
            For Each r In ListLongitudinalRebar
                c.ListLongitudinalRebar.Add(CType(r.MemberwiseCopy(), LongitudinalRebar))
            Next
            For Each h In ListHoopingRebar
                c.ListHoopingRebar.Add(CType(h.MemberwiseCopy(), HoopingRebar))
            Next
            For Each b In ListBhc
                c.ListBhc.Add(CType(b.MemberwiseCopy(), Bhc))
            Next
            For Each p In ListShapePoint
                c.ListShapePoint.Add(New CADPoint(p.X, p.Y))
            Next
            Return c
        End Function
    End Class

    ''' <summary>
    ''' A longitudinal bar: its rebar text, the edge it lies on (linexh, and linexh1 at a corner)
    ''' with its share of the edge length (dfb, dfb1), the kind of bar (isjj: 4 is a corner bar) and
    ''' its centre.
    ''' </summary>
    Public Class LongitudinalRebar
        <XmlAttribute> Public Property id As Integer
        <XmlAttribute> Public Property info As String = ""
        <XmlAttribute> Public Property linexh As String = ""
        <XmlAttribute> Public Property dfb As Double
        <XmlAttribute> Public Property linexh1 As String = ""
        <XmlAttribute> Public Property dfb1 As Double
        <XmlAttribute> Public Property isjj As Integer
        <XmlAttribute> Public Property isEdit As Integer
        <XmlAttribute> Public Property ratio As Double
        <XmlAttribute> Public Property centerPtDx As Double
        <XmlAttribute> Public Property centerPtDy As Double
        <XmlAttribute> Public Property zjHandle As String = ""

        Friend Function MemberwiseCopy() As Object
            Return MemberwiseClone()
        End Function
    End Class

    ''' <summary>
    ''' A stirrup: its rebar text, the bars it hooks (cjxy), whether it is a tie (ishxg).
    ''' </summary>
    Public Class HoopingRebar
        <XmlAttribute> Public Property cjxy As String = ""
        <XmlAttribute> Public Property info As String = ""
        <XmlAttribute> Public Property ishxg As Integer
        <XmlAttribute> Public Property isEdit As Integer
        <XmlAttribute> Public Property gjHandle As String = ""

        Friend Function MemberwiseCopy() As Object
            Return MemberwiseClone()
        End Function
    End Class

    ''' <summary>
    ''' An edge of the column section: a straight side (IsLine) or the circle of a round section.
    ''' </summary>
    Public Class Bhc
        <XmlAttribute> Public Property Id As Integer
        <XmlAttribute> Public Property BhcHandle As String = ""
        <XmlAttribute> Public Property IsLine As Boolean
        <XmlAttribute> Public Property StartPtX As Double
        <XmlAttribute> Public Property StartPtY As Double
        <XmlAttribute> Public Property EndPtX As Double
        <XmlAttribute> Public Property EndPtY As Double
        <XmlAttribute> Public Property CenterPtX As Double
        <XmlAttribute> Public Property CenterPtY As Double
        <XmlAttribute> Public Property Radius As Double

        Public Function GetLine() As MxDrawLine
            Dim l As MxDrawLine = New MxDrawLineClass()
            Dim s As New MxDrawPointClass
            s.x = StartPtX
            s.y = StartPtY
            Dim e As New MxDrawPointClass
            e.x = EndPtX
            e.y = EndPtY
            l.StartPoint = s
            l.EndPoint = e
            Return l
        End Function

        Public Function GetCircle() As MxDrawCircle
            Dim c As MxDrawCircle = New MxDrawCircleClass()
            Dim p As New MxDrawPointClass
            p.x = CenterPtX
            p.y = CenterPtY
            c.Center = p
            c.Radius = Radius
            Return c
        End Function

        Friend Function MemberwiseCopy() As Object
            Return MemberwiseClone()
        End Function
    End Class

End Namespace
