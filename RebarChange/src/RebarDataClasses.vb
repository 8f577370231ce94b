Imports CadLib
Imports MxDrawXLib

' Input and data classes of the recognisers, with the members their callers use.

''' <summary>What ComGirderChangeClass.Init takes: beam labels, leader lines, beam lines, supports.</summary>
Public Class GirderRebarDataClass
    Public bzTextList As New List(Of TextObjectBlock)
    Public bzLineList As New List(Of GraphicsBlock)
    Public graphyObjList As New List(Of GraphicsBlock)
    Public PoleGraphsList As New List(Of SupportClass)
    ''' <summary>Beam class name → the name prefixes that mark it (e.g. 框架梁 → KL, WKL).</summary>
    Public NameKeyDic As New Dictionary(Of String, String())
End Class

''' <summary>One span of a beam: its outline and whether it is a cantilever.</summary>
Public Class GirderSpanDataClass
    Public GirderSpanGrap As GraphicsBlock
    Public IsCantilever As Boolean = False
End Class

''' <summary>A core wall picked in the drawing, for slab-rebar recognition.</summary>
Public Class CoreWallData
    Public MxId As String = ""
    Public Profle As MxDrawEntity
    Public width As Double
End Class

''' <summary>A beam picked in the drawing, for slab-rebar recognition.</summary>
Public Class BeamData
    Public MxId As String = ""
    Public Profle As MxDrawEntity
    Public width As Double
End Class

''' <summary>A slab outline picked in the drawing.</summary>
Public Class BoardData
    Public MxId As String = ""
    Public Profle As MxDrawEntity
End Class

''' <summary>A pipe line with its diameter and serial number.</summary>
Public Class AZFMDataClass
    Public id As Integer
    Public Obj1 As GraphicsBlock
    Public LayerName As String = ""
    Public LayerColor As Integer
    Public Diameter As Double
    Public SerialNumber As String = ""
    Public Sub New()
    End Sub
    Public Sub New(obj As GraphicsBlock, layerName As String, layerColor As Integer, diameter As Double)
        Obj1 = obj
        Me.LayerName = layerName
        Me.LayerColor = layerColor
        Me.Diameter = diameter
    End Sub
End Class

''' <summary>A slab (pavement) outline and the level texts met at each corner.</summary>
Public Class PavementDataClass
    Public Id As Integer
    Public FloorName As String
    Public Ply As String
    Public Obj As GraphicsBlock
    ''' <summary>Every corner of the outline, each with the level text given to it (Nothing until one is).</summary>
    Public PointHeightDic As New Dictionary(Of PointDouble, TextObjDataClass)
    Public Sub New(id As Integer, floorName As String, ply As String, obj As GraphicsBlock)
        Me.Id = id
        Me.FloorName = floorName
        Me.Ply = ply
        Me.Obj = obj
        If TypeOf obj Is UnionBlock Then
            For Each part As GraphicsBlock In CType(obj, UnionBlock).data
                Dim b As PointDouble, e As PointDouble
                part.GetBegEndPoint(b, e)
                If Not PointHeightDic.ContainsKey(b) Then PointHeightDic.Add(b, Nothing)
                If Not PointHeightDic.ContainsKey(e) Then PointHeightDic.Add(e, Nothing)
            Next
        ElseIf TypeOf obj Is PolyLineBlock Then
            For Each p As PointDouble In CType(obj, PolyLineBlock).ps
                If Not PointHeightDic.ContainsKey(p) Then PointHeightDic.Add(p, Nothing)
            Next
        End If
    End Sub
End Class

''' <summary>A level text given to a slab corner, with its distance; a confirmed one is not replaced.</summary>
Public Class TextObjDataClass
    Public TextObj As TextObjectBlock
    Public MinLen As Double
    Public ConfirmHeight As Boolean
    Public Sub New(textObj As TextObjectBlock, minLen As Double, confirmHeight As Boolean)
        Me.TextObj = textObj
        Me.MinLen = minLen
        Me.ConfirmHeight = confirmHeight
    End Sub
End Class

''' <summary>A recognised column: outline, name text, size and the leader lines of its label.</summary>
Public Class pole
    Public graphyObj As GraphicsBlock
    Public zBzStr As TextObjectBlock
    Public widh As Double
    Public height As Double
    Public lineList As List(Of GraphicsBlock)
    ''' <summary>Distance of a name text paired by nearness; Double.MaxValue when the pairing is fixed.</summary>
    Public minLen As Double = Double.MaxValue
End Class

''' <summary>A recognised straight axis line and its bubbles.</summary>
Public Class AxisLineClass
    Public AxisLine As GraphicsBlock
    Public AxisOperator As zfSign()
End Class

''' <summary>A recognised arc axis and its bubbles.</summary>
Public Class AxisArcClass
    Public OriginPt As PointDouble
    Public Radius As Double
    Public StartAngle As Double
    Public EndAngle As Double
    Public AxisOperator As zfSign()
End Class

''' <summary>An axis line as coordinates with the bubble label at each end ("" for none).</summary>
Public Class AxisLineClassMx
    Public AxisLineSx As Double
    Public AxisLineSy As Double
    Public AxisLineEx As Double
    Public AxisLineEy As Double
    Public AxisOperatorStart As String = ""
    Public AxisOperatorEnd As String = ""
End Class

''' <summary>Orders parallel axis lines across their direction (by X for upright lines, else by Y).</summary>
Public Class myReverserClass
    Implements IComparer
    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        Dim a As line = CType(x, line), b As line = CType(y, line)
        Dim dx = Math.Abs(a.linept1.X - a.linept0.X), dy = Math.Abs(a.linept1.Y - a.linept0.Y)
        Dim ka As Double, kb As Double
        If dy > dx Then
            ka = (a.linept0.X + a.linept1.X) / 2 : kb = (b.linept0.X + b.linept1.X) / 2
        Else
            ka = (a.linept0.Y + a.linept1.Y) / 2 : kb = (b.linept0.Y + b.linept1.Y) / 2
        End If
        Return ka.CompareTo(kb)
    End Function
End Class

''' <summary>One tie layer (cj) of a saved column rebar record.</summary>
Public Class CjClass
    Public id As String
    Public linexh As Integer
    Public dfb As String
    Public info As String
    Public isjj As String
    Public isedit As Double
    Public linexh1 As String
    Public dfb1 As String
    Public ratio As String
End Class

''' <summary>One bar (gj) of a saved column rebar record.</summary>
Public Class GjClass
    Public cjxy As String
    Public info As String
    Public ishxg As String
    Public isedit As Integer
End Class

''' <summary>A column's rebar as PolegjzsClass.SaveIns packs it.</summary>
Public Class ColumnRebarManage
    Public InsID As Integer = -1
    Public TextStr As TextObjectBlock
    Public Name As String
    Public FloorStr As String
    Public SizeStr As String
    Public EageLine As MxDrawPolyline
    Public PoleArea As GraphicsBlock
    Public ListCj As New List(Of CjClass)
    Public ListGj As New List(Of GjClass)
    Public textDataList As New List(Of GraphicsBlock)
    Public kernelHooping As String = ""
End Class

''' <summary>Turns a level name or elevation into a floor number from the level definitions.</summary>
Public Class CADFloorChangeClass
    Private ReadOnly levels As List(Of CADFloorDefinition)
    Private ReadOnly offset As Double
    Public Sub New(levelDefinitions As List(Of CADFloorDefinition), offsetValue As Double)
        levels = If(levelDefinitions, New List(Of CADFloorDefinition))
        offset = offsetValue
    End Sub
    ''' <summary>
    ''' The floor number of the level named str; when no name fits and str is a number, of the level
    ''' at that elevation (metres, plus the offset; in millimetres when isMillimetre). "" if none.
    ''' </summary>
    Public Function ChangeStrFloor(str As String, isMillimetre As Boolean) As String
        If String.IsNullOrEmpty(str) Then Return ""
        For Each lv In levels
            If lv.mName = str Then Return If(lv.Number, "")
        Next
        Dim v As Double
        If Double.TryParse(str.Trim(), v) Then
            If isMillimetre Then v /= 1000
            For Each lv In levels
                If Math.Abs(lv.mElevation + offset - v) < 0.001 Then Return If(lv.Number, "")
            Next
        End If
        Return ""
    End Function
End Class

''' <summary>A graphic with its record id, as the tie-ordering code keeps it.</summary>
Public Class fidObj
    Public fid As Integer
    Public obj As GraphicsBlock
End Class

''' <summary>A layout graphic with the line that stands for it, for comparing layouts.</summary>
Public Class gjObjInfo
    Public Index As Integer
    Public OrderId As Integer
    Public Obj As GraphicsBlock
    Public LineObj As GraphicsBlock
    Public gscount As Integer
End Class

''' <summary>Side (-1, 0, 1) of one graphic against a line, by order id.</summary>
Public Class gxTable
    Public gx As Integer
    Public orderId As Integer
End Class
