' Models a door or window drawn as a set of curves, plus a center line, and turns it into an Mcd
' opening object. Curves are gathered in ListCurve. StartLine is assigned through its public
' setter or, for CxOtherDoor, taken from its longest line. GetCenterLine then moves StartLine's
' ends to the two points GetMaxLenTwoPoint picks from all curve ends. The subclasses set McdType
' and override GetDoorWindowHole, which GetProf uses to get the outline's width. CxWindow reports
' a width of 0 until GetWindowRedefineData has run.
Imports MxDrawXLib
Imports BelneVia.Geometry
Imports DorroVio
Imports RaldaZa.MxBase.MxMath
Imports BelneVia
Namespace CxFmLib
Public Class CxMcd
    Public Property McdDim As McdDim
    Public Property McdType As String
    Public Property ListCurve() As List(Of CxCurve)
    ''' <summary>
    ''' Center line of the group; when it is Nothing, GetCenterLine, GetProf and
    ''' CxOtherDoor.GetDoorWindowHole return early.
    ''' </summary>
    Public Property StartLine() As CxLine
    Sub New()
        ListCurve = New List(Of CxCurve)
    End Sub
    Public ReadOnly Property Layer As String
        Get
            ' Taken from the first curve, so ListCurve must hold at least one curve before this is
            ' read.
            Return ListCurve(0).Layer
        End Get
    End Property
    ''' <summary>
    ''' 添加组成元素
    ''' </summary>
    ''' <param name="curves"></param>
    Public Sub AddCurve(curves As IEnumerable(Of CxCurve))
        ' Empty input returns before GetCenterLine, so the center line is recomputed only after
        ' curves are added; any exception is caught and dropped, which can leave ListCurve holding
        ' only part of the input.
        Try
            If curves.Count = 0 Then Return
            For Each curve In curves
                ListCurve.Add(curve)
            Next
            GetCenterLine()
        Catch ex As Exception
            Dim i As Integer = 0
        End Try
    End Sub
    ''' <summary>
    ''' 获取包围框
    ''' </summary>
    ''' <param name="minPt"></param>
    ''' <param name="maxPt"></param>
    Public Sub GetBoundingBox(ByRef minPt As MxDrawPoint, ByRef maxPt As MxDrawPoint)
        Dim pts As MxDrawPoints
        ' GetMaxBoundingBox gives two points, read here as the minimum corner and then the maximum
        ' corner.
        pts = FMMath.GetMaxBoundingBox(ListCurve)
        minPt = pts(0)
        maxPt = pts(1)
    End Sub
    ''' <summary>
    ''' 获取中心线，双线图和单线图转换过程中影响单线图的起始点，会导致房间边界点丢失
    ''' </summary>
    Public Function GetCenterLine() As Boolean
        ' Without a start line there is no direction to work along, so nothing changes and False
        ' is returned.
        If StartLine Is Nothing Then Return False
        Dim ptList As List(Of MxDrawPoint) = New List(Of MxDrawPoint)
        ptList.Add(StartLine.StartPt)
        ptList.Add(StartLine.EndPt)
        For Each curve In ListCurve
            ptList.Add(GetPedalPoint(curve.GetStartPoint(), StartLine.StartPt, StartLine.EndPt))
            ptList.Add(GetPedalPoint(curve.GetEndPoint(), StartLine.StartPt, StartLine.EndPt))
        Next
        ' The set holds StartLine's own ends plus each curve end passed through GetPedalPoint with
        ' StartLine's ends; the two points GetMaxLenTwoPoint picks from it become the new ends.
        Dim pts As MxDrawPoints = GetMaxLenTwoPoint(ptList.ToArray)
        StartLine.StartPt = pts(0)
        StartLine.EndPt = pts(1)
        Return True
    End Function
    ''' <summary>
    ''' 获取平面轮廓
    ''' </summary>
    ''' <returns></returns>
    Public Function GetProf() As MxDrawPolyline
        If StartLine Is Nothing Then Return Nothing
        Dim pt1 As MxDrawPoint = StartLine.StartPt
        Dim pt2 As MxDrawPoint = StartLine.EndPt
        '获取门窗宽度
        Dim width As Integer = GetDoorWindowHole.Width
        ' Width comes from the subclass override and half of it is passed on, so a door of width
        ' 200 gives an offset of 100 on each side of the center line.
        Return NewPolyline(GetLineBoundPoints(pt1, pt2, width / 2.0), True)
    End Function
    ''' <summary>
    ''' 判断是否相交
    ''' </summary>
    ''' <param name="line"></param>
    ''' <returns></returns>
    Public Function IsIntersectLine(line As MxDrawLine) As Boolean
        ' mcExtendNone tests the entities as drawn, without extending them; the center line is
        ' tested after every curve.
        For Each edge In ListCurve
            If GeometryMath.IsEntityInserct(edge.mEntity, line, MCAD_McExtendOption.mcExtendNone, Nothing) Then Return True
        Next
        If StartLine IsNot Nothing Then
            If GeometryMath.IsEntityInserct(StartLine.mEntity, line, MCAD_McExtendOption.mcExtendNone, Nothing) Then Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' 获取外部空间到该墙段的最小距离值
    ''' </summary>
    ''' <param name="pt"></param>
    ''' <returns></returns>
    Public Function GetMinLenPsToPt(pt As MxDrawPoint) As Double
        ' Starts at Double.MaxValue, so an empty ListCurve returns Double.MaxValue.
        Dim minLen As Double = Double.MaxValue
        For Each curve In ListCurve
            Dim len = GeometryMath.GetPointToCurveDistance(curve.mEntity, pt, False)
            If minLen > len Then minLen = len
        Next
        Return minLen
    End Function
    ''' <summary>
    ''' 拷贝完全复制，仅仅改变中心点位置
    ''' </summary>
    Public Function GetMcd(pWallCurve As CxCurve) As Mcd
        ' Uses pWallCurve's ends instead of StartLine, so the new Mcd lies along the given wall
        ' curve; only McdDim is carried over to it.
        Dim pts1 As List(Of MxDrawPoint) = New List(Of MxDrawPoint)
        For Each edge In ListCurve
            pts1.Add(GetPedalPoint(edge.GetStartPoint(), pWallCurve.GetStartPoint, pWallCurve.GetEndPoint))
            pts1.Add(GetPedalPoint(edge.GetEndPoint(), pWallCurve.GetStartPoint, pWallCurve.GetEndPoint))
        Next
        Dim pts As MxDrawPoints = GetMaxLenTwoPoint(pts1.ToArray)
        Dim newMcd = New Mcd(pts(0), pts(1))
        newMcd.McdDim = Me.McdDim
        Return newMcd
    End Function
    ''' <summary>
    ''' 获取门窗所有组成元素的端点
    ''' </summary>
    Public Function GetAllPoint() As List(Of MxDrawPoint)
        ' Two points per curve, start then end, in ListCurve order; StartLine is not included.
        Dim pts As List(Of MxDrawPoint) = New List(Of MxDrawPoint)
        For Each curve In ListCurve
            pts.Add(curve.GetStartPoint)
            pts.Add(curve.GetEndPoint)
        Next
        Return pts
    End Function
    ''' <summary>
    ''' 获取两个门窗之间的最小距离，若投影有重叠，则取非零最小距离，若无重叠则取最小距离。该函数只用于判断两个墙线之间的距离
    ''' </summary>
    ''' <param name="pMcd"></param>
    ''' <returns></returns>
    Public Function GetMinLenByTwoCxMcd(pMcd As CxMcd) As Double
        ' Both point sets come from GetAllPoint, so only curve ends are compared and the center
        ' lines are ignored.
        Dim pts1 As List(Of MxDrawPoint) = GetAllPoint()
        Dim pts2 As List(Of MxDrawPoint) = pMcd.GetAllPoint()
        Return FMMath.GetMinLenBy2Ps1(pts1.ToArray, pts2.ToArray)
    End Function
    ''' <summary>
    ''' 默认为无
    ''' </summary>
    ''' <returns></returns>
    Public Overridable Function GetDoorWindowHole() As Mcd
        ' The base class has no opening; GetProf depends on an override to supply the width.
        Return Nothing
    End Function
End Class
''' <summary>
''' 门，为门自定义数据类
''' </summary>
Public Class CxDoor
    Inherits CxMcd
    Sub New()
        MyBase.New()
        MyBase.McdType = Door
    End Sub
    Public Overrides Function GetDoorWindowHole() As Mcd
        ' The door always gets a fixed width of 200, whatever its curves are, and shares McdDim
        ' and Layer with this object; StartLine must already be set.
        Dim door = New Mcd(StartLine.StartPt, StartLine.EndPt, 0)
        door.Width = 200
        door.McdDim = McdDim
        door.Layer = Layer
        Return door
    End Function
End Class

''' <summary>
''' 窗户
''' </summary>
Public Class CxWindow
    Inherits CxMcd
    ''' <summary>
    ''' Measured width; stays 0 until GetWindowRedefineData runs.
    ''' </summary>
    Private pWidth As Double
    Sub New()
        MyBase.New()
        MyBase.McdType = Window
    End Sub
    Public ReadOnly Property Width As Double
        Get
            Return pWidth
        End Get
    End Property
    Public Sub GetWindowRedefineData()
        Dim p1 As MxDrawPoint = StartLine.StartPt
        ' The point from RotatePoint with angle 90 forms a second axis with StartLine's start. All
        ' curve ends plus StartLine's ends go through GetPedalPoint with that axis. The distance
        ' between the two points GetMaxLenTwoPoint returns is stored as the width.
        Dim p2 As MxDrawPoint = RotatePoint(p1, StartLine.EndPt, 90)
        Dim pts1 As List(Of MxDrawPoint) = GetAllPoint()
        Dim pts2 As List(Of MxDrawPoint) = New List(Of MxDrawPoint)
        pts1.Add(StartLine.StartPt)
        pts1.Add(StartLine.EndPt)
        For Each edge In pts1
            pts2.Add(GetPedalPoint(edge, p1, p2))
        Next
        Dim pts As MxDrawPoints = GetMaxLenTwoPoint(pts2.ToArray)
        pWidth = pts(0).DistanceTo(pts(1))
        ' The midpoint of that span and a point 100 units along StartLine's angle form a line
        ' through the middle of the window; StartLine's ends are moved onto it.
        Dim pt As MxDrawPoint = GetCenterPoint(pts(0), pts(1))
        Dim pt1 As MxDrawPoint = GetExtendPoint(pt, StartLine.GetRadian(), 100)
        Dim pt2 As MxDrawPoint = GetPedalPoint(StartLine.StartPt, pt, pt1)
        Dim pt3 As MxDrawPoint = GetPedalPoint(StartLine.EndPt, pt, pt1)
        StartLine.StartPt = pt2
        StartLine.EndPt = pt3
    End Sub
    Public Overrides Function GetDoorWindowHole() As Mcd
        Dim wind = New Mcd(StartLine.StartPt, StartLine.EndPt, 0)
        ' CInt rounds to the nearest integer with ties going to even, so 240.5 becomes 240 and
        ' 240.6 becomes 241.
        wind.Width = CInt(pWidth)
        wind.McdDim = McdDim
        wind.Layer = Layer
        Return wind
    End Function
End Class
''' <summary>
''' 其他门
''' </summary>
Public Class CxOtherDoor
    Inherits CxMcd
    ''' <summary>
    ''' AddCurve runs while StartLine is still Nothing, so its GetCenterLine call does nothing;
    ''' GetStandardLine afterwards sets the line and recomputes it.
    ''' </summary>
    Sub New(listLe As List(Of CxLine))
        MyBase.New()
        AddCurve(listLe)
        MyBase.McdType = Bao1
        GetStandardLine()
    End Sub
    Sub New(listLe As List(Of CxLine), listArc As List(Of CxArc))
        MyBase.New()
        ' Lists of CxLine and CxArc are accepted as IEnumerable of CxCurve through generic
        ' covariance.
        AddCurve(listLe)
        AddCurve(listArc)
        MyBase.McdType = Bao1
        GetStandardLine()
    End Sub
    Public Overrides Function GetDoorWindowHole() As Mcd
        ' Guards against the case where no CxLine was passed in, which leaves StartLine unset.
        If StartLine Is Nothing Then Return Nothing
        Dim door = New Mcd(StartLine.StartPt, StartLine.EndPt, 0)
        door.Width = 200
        door.McdDim = McdDim
        door.Layer = Layer
        Return door
    End Function
    ''' <summary>
    ''' 用最长边的中线作为其中心线
    ''' </summary>
    Private Sub GetStandardLine()
        '选择最长的边进行定义
        Dim idx As Integer = -1
        Dim max As Double = Double.MinValue
        For i = 0 To Me.ListCurve.Count - 1
            Dim line = TryCast(ListCurve(i), CxLine)
            ' Curves that are not lines are skipped, so arcs from the second constructor do not
            ' affect the choice of the longest line.
            If line Is Nothing Then Continue For
            ' The strict comparison keeps the first of several equally long lines.
            Dim len = Me.ListCurve(i).Distance()
            If len > max Then
                max = len
                idx = i
            End If
        Next
        ' When no line is found, StartLine stays Nothing.
        If idx = -1 Then Return
        Dim fLine = CType(ListCurve(idx), CxLine)
        ' StartLine becomes the same CxLine object held in ListCurve, so GetCenterLine rewrites
        ' that member's ends as well.
        StartLine = fLine
        GetCenterLine()
    End Sub
End Class
End Namespace
