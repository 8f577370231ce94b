Imports System.Text.RegularExpressions
Imports CadLib

''' <summary>
''' Shared helpers of the column-detail recogniser: text kinds, rebar text parts and small
''' graphic tests.
''' </summary>
Public Class RebarCommClass
    ''' <summary>A hoop text such as Φ10@100/200 or A8-100.</summary>
    Public Shared regularHGJ As New Regex("[ΦφФ⌀%ABCDE]\d+\s*[@\-]\s*\d+(/\d+)?")
    ''' <summary>A longitudinal bar text such as 12Φ25 or 4C22+8C20.</summary>
    Private Shared ReadOnly regularZJ As New Regex("^\d+\s*[ΦφФ⌀%ABCDE]\d+")
    ''' <summary>A floor prefix in front of a column name.</summary>
    Public Shared regexFloor As String = "^[\d]+"
    ''' <summary>A section size such as 600*600 or 600×800.</summary>
    Public Shared regexSize As New Regex("[\d]+\s*[\*×xX]+\s*[\d]+")
    Private Shared ReadOnly regexLevel As New Regex("^[\-\+]?\d+\.\d+\s*[~～\-]\s*[\-\+]?\d+\.\d+|标高|基础顶")
    Private Shared ReadOnly regexPoleName As New Regex("^\d*(KZZ|KZ|GZ|YBZ|GBZ|AZ|LZ|QZ|XZ|YZ|DZ|Z)\d+", RegexOptions.IgnoreCase)
    ''' <summary>Errors met while drawing the recognised columns.</summary>
    Public Shared ErrStrs As New List(Of String)

    ''' <summary>Whether the text starts like a column name (a floor number may come first).</summary>
    Public Shared Function IsPoleNameKey(text As String) As Boolean
        If String.IsNullOrEmpty(text) Then Return False
        Return regexPoleName.IsMatch(text.Trim())
    End Function

    ''' <summary>The kind of a column-detail text, as a NameTypeEnum value (0 when none fits).</summary>
    Public Shared Function GetnameType(text As String) As Integer
        If String.IsNullOrEmpty(text) Then Return NameTypeEnum.其他
        Dim s As String = text.Trim()
        If regexLevel.IsMatch(s) Then Return NameTypeEnum.標高
        If regularHGJ.IsMatch(s) Then Return NameTypeEnum.核筋
        If regularZJ.IsMatch(s) Then Return NameTypeEnum.內部筋
        If IsPoleNameKey(s) Then Return NameTypeEnum.桿名
        If regexSize.IsMatch(s) Then Return NameTypeEnum.截面尺寸
        Return NameTypeEnum.其他
    End Function

    ''' <summary>A bar text without its count: "12Φ25" gives "Φ25".</summary>
    Public Shared Function GetZJInfo(text As String) As String
        If text Is Nothing Then Return ""
        Return Regex.Replace(text.Trim(), "^\d+\s*", "")
    End Function

    ''' <summary>The count in front of a bar text: "12Φ25" gives 12, and no count gives 0.</summary>
    Public Shared Function GetZJCountByInfo(text As String) As Integer
        If text Is Nothing Then Return 0
        Dim m = Regex.Match(text.Trim(), "^\d+")
        Return If(m.Success, CInt(m.Value), 0)
    End Function

    ''' <summary>A table entry for a text.</summary>
    Public Shared Function AddGraphyTable(text As TextObjectBlock) As GraphyTableClass
        Dim t As New GraphyTableClass
        t.obj = text
        Return t
    End Function

    ''' <summary>A copy of the entry whose text object carries the new string; the source is left as it is.</summary>
    Public Shared Function NewGraphyTableClass(source As GraphyTableClass, text As String) As GraphyTableClass
        Dim t As New GraphyTableClass
        t.orderId = source.orderId
        t.type = source.type
        Dim src As TextObjectBlock = TryCast(source.obj, TextObjectBlock)
        Dim txt As New TextObjectBlock
        If src IsNot Nothing Then
            txt.X = src.X : txt.Y = src.Y : txt.Angle = src.Angle : txt.TextSize = src.TextSize
            txt.MBR = src.MBR : txt.DblMbr = src.DblMbr : txt.PenCode = src.PenCode
        End If
        txt.TextStr = text
        t.obj = txt
        Return t
    End Function

    ''' <summary>Whether the graphic crosses or touches any of the graphics.</summary>
    Public Shared Function GroupGrphyIntersection(obj As GraphicsBlock, graphys As List(Of GraphicsBlock)) As Boolean
        If obj Is Nothing OrElse graphys Is Nothing Then Return False
        For Each g In graphys
            If g Is Nothing Then Continue For
            If CADCommGraphyClass.TowGrapsIsIntersect(obj, g) Then Return True
        Next
        Return False
    End Function

    ''' <summary>The cover: the least distance from a bar centre to the column outline.</summary>
    Public Shared Function GetPtToObjbhcPLy(pt As PointDouble, poleObj As GraphicsBlock) As Double
        Return CADComponentMath.GetPtToObjMinLen(pt, poleObj)
    End Function

    Public Shared Sub AddErrStrs(err As String)
        ErrStrs.Add(err)
    End Sub
End Class

''' <summary>Helpers of the pipe recognisers.</summary>
Public Class AZFMCommFunc
    Private Shared ReadOnly regexDiameter As New Regex("(?:DN|De|dn|de|Φ|φ|D)\s*(\d+(?:\.\d+)?)")

    ''' <summary>The diameter in a pipe label (DN100, De110, Φ50); 0 when there is none.</summary>
    Public Shared Function GetDiameter(text As String) As Double
        If String.IsNullOrEmpty(text) Then Return 0
        Dim m = regexDiameter.Match(text)
        If Not m.Success Then Return 0
        Return CDbl(m.Groups(1).Value)
    End Function

    ''' <summary>The same entries ordered by point, lowest first, then left to right.</summary>
    Public Shared Function OrderObjByPt(dic As Dictionary(Of PointDouble, AZFMDataClass)) As Dictionary(Of PointDouble, AZFMDataClass)
        Dim res As New Dictionary(Of PointDouble, AZFMDataClass)
        For Each kv In dic.OrderBy(Function(k) Math.Round(k.Key.Y, 3)).ThenBy(Function(k) k.Key.X)
            res.Add(kv.Key, kv.Value)
        Next
        Return res
    End Function

    ''' <summary>
    ''' Splits every pipe line where another pipe line crosses it inside its length. The first
    ''' piece keeps the id; the others get new ids from nextId, in the tree and the dictionary.
    ''' </summary>
    Public Shared Sub BreakLineByIntersect(quadTree As GraphicsMathLib.QuadTreeClass, pipeDatasDic As Dictionary(Of Integer, AZFMDataClass), ByRef nextId As Integer)
        Dim ids = pipeDatasDic.Keys.ToList()
        For Each id In ids
            Dim data = pipeDatasDic(id)
            Dim line As PolyLineBlock = TryCast(data.Obj1, PolyLineBlock)
            If line Is Nothing OrElse line.ps.Length <> 2 Then Continue For
            Dim a As PointDouble = line.ps(0), b As PointDouble = line.ps(1)
            Dim cuts As New List(Of PointDouble)
            For Each other In ids
                If other = id Then Continue For
                Dim o As PolyLineBlock = TryCast(pipeDatasDic(other).Obj1, PolyLineBlock)
                If o Is Nothing OrElse o.ps.Length <> 2 Then Continue For
                Dim p As PointDouble
                If Not SegmentCross(a, b, o.ps(0), o.ps(1), p) Then Continue For
                If GraphicsMathLib.ComponentMath.CalcDistance(p, a) < 1 OrElse GraphicsMathLib.ComponentMath.CalcDistance(p, b) < 1 Then Continue For
                cuts.Add(p)
            Next
            If cuts.Count = 0 Then Continue For
            cuts = cuts.OrderBy(Function(p) GraphicsMathLib.ComponentMath.CalcDistance(a, p)).ToList()
            cuts.Add(b)
            Dim start As PointDouble = a
            quadTree.DeleteObj(id)
            For i = 0 To cuts.Count - 1
                Dim piece As GraphicsBlock = GraphicsMathLib.LayerObjectClass.ConstructGraphy(start, cuts(i))
                If i = 0 Then
                    data.Obj1 = piece
                    quadTree.InsertObj(id, piece)
                Else
                    Dim nd As New AZFMDataClass(piece, data.LayerName, data.LayerColor, data.Diameter)
                    nd.id = nextId
                    pipeDatasDic.Add(nextId, nd)
                    quadTree.InsertObj(nextId, piece)
                    nextId += 1
                End If
                start = cuts(i)
            Next
        Next
    End Sub

    ''' <summary>A pipe without a diameter takes the diameter of a labelled pipe that shares an end point with it.</summary>
    Public Shared Sub SetNonDiameterPipeBySamePt(quadTree As GraphicsMathLib.QuadTreeClass, pipeDatasDic As Dictionary(Of Integer, AZFMDataClass))
        Dim changed As Boolean = True
        While changed
            changed = False
            For Each kv In pipeDatasDic
                If kv.Value.Diameter <> 0 OrElse kv.Value.Obj1 Is Nothing Then Continue For
                Dim b1 As PointDouble, e1 As PointDouble
                kv.Value.Obj1.GetBegEndPoint(b1, e1)
                For Each other In pipeDatasDic.Values
                    If other.Diameter = 0 OrElse other.Obj1 Is Nothing Then Continue For
                    Dim b2 As PointDouble, e2 As PointDouble
                    other.Obj1.GetBegEndPoint(b2, e2)
                    If CADComponentMath.IsSamePoint(b1, b2) OrElse CADComponentMath.IsSamePoint(b1, e2) OrElse
                       CADComponentMath.IsSamePoint(e1, b2) OrElse CADComponentMath.IsSamePoint(e1, e2) Then
                        kv.Value.Diameter = other.Diameter
                        changed = True
                        Exit For
                    End If
                Next
            Next
        End While
    End Sub

    Private Shared Function SegmentCross(p1 As PointDouble, p2 As PointDouble, p3 As PointDouble, p4 As PointDouble, ByRef res As PointDouble) As Boolean
        Dim d = (p2.X - p1.X) * (p4.Y - p3.Y) - (p2.Y - p1.Y) * (p4.X - p3.X)
        If Math.Abs(d) < 0.000001 Then Return False
        Dim t = ((p3.X - p1.X) * (p4.Y - p3.Y) - (p3.Y - p1.Y) * (p4.X - p3.X)) / d
        Dim u = ((p3.X - p1.X) * (p2.Y - p1.Y) - (p3.Y - p1.Y) * (p2.X - p1.X)) / d
        If t < 0 OrElse t > 1 OrElse u < 0 OrElse u > 1 Then Return False
        res = New PointDouble(p1.X + t * (p2.X - p1.X), p1.Y + t * (p2.Y - p1.Y))
        Return True
    End Function
End Class
