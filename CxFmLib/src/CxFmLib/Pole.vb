' Turns a drawing entity or a detected outline into a pole, pairing its geometry with its PoleDim.
' A polyline source is copied, has colinear points merged at tolerance 1 and becomes a rectangle
' geometry when IsRect passes, otherwise a special geometry. A circle is rebuilt from its centre
' and radius. Each constructor creates PoleRecoWay, so AddPoleProRecoWay can only be called after
' construction.
Imports CxFmCommon.Constant
Imports BelneVia.Geometry

Namespace CxFmLib
Public Class Pole
    Inherits ComponentBase
    Public PoleDim As CxFmLib.PoleDim
    Public PoleEage As CxFmLib.PoleEage
    Public Geometry As BelneVia.Geometry.CxGeometry
    Public Property Layer As String
    Public PoleRecoWay As List(Of Integer)

    ''' <summary>
    ''' Appends the outline codes, then the dimension codes, then num unless it is 0, so 0 means no
    ''' extra code; duplicates are kept. For example, ({15}, {35, 36}, 51) appends 15, 35, 36, 51.
    ''' </summary>
    Public Sub AddPoleProRecoWay(PoleEageRecoWayList As List(Of Integer), DimRecoWayList As List(Of Integer), Optional num As Integer = 0)
        For Each item In PoleEageRecoWayList
            PoleRecoWay.Add(item)
        Next
        For Each item In DimRecoWayList
            PoleRecoWay.Add(item)
        Next
        If Not num = 0 Then
            PoleRecoWay.Add(num)
        End If
    End Sub

    Sub New(ent As MxDrawXLib.MxDrawEntity, PoleDim As CxFmLib.PoleDim)
        MyBase.New()
        PoleRecoWay = New List(Of Integer)
        Layer = ent.Layer
        ' Work is done on a clone, and the polyline branch clones again before merging points.
        Dim Objent = CType(ent.Clone, MxDrawXLib.MxDrawEntity)
        If TypeOf Objent Is MxDrawXLib.MxDrawPolyline Then
            Dim copyPl As MxDrawXLib.MxDrawPolyline = CType(Objent.Clone, MxDrawXLib.MxDrawPolyline)
            ' Points are merged before IsRect runs, so its count of exactly 5 points applies to
            ' the merged shape.
            copyPl = RaldaZa.MxBase.MxMath.PolylineUtil.MergeColinearPoint(copyPl, 1)
            If IsRect(copyPl) Then
                Geometry = New BelneVia.Geometry.CxRect(copyPl)
            Else
                Geometry = New BelneVia.Geometry.CxSpecial(copyPl)
            End If
        ElseIf TypeOf Objent Is MxDrawXLib.MxDrawCircle Then
            Dim dcircle As MxDrawXLib.MxDrawCircle = CType(Objent, MxDrawXLib.MxDrawCircle)
            Dim copycircle = RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructCircle(dcircle.Center, dcircle.Radius)
            Geometry = New BelneVia.Geometry.CxCircle(copycircle)
        End If
        ' ent must be a polyline or a circle, so that Geometry exists before its Id is set from
        ' the source entity.
        Geometry.SetId(ent.ObjectID)

        Me.PoleDim = PoleDim
    End Sub

    ''' <summary>
    ''' Unlike the entity constructor, this one sets neither Layer nor the geometry Id. It builds
    ''' polyline geometry through CreateGeomety, without the IsRect test.
    ''' </summary>
    Sub New(pPoleEage As CxFmLib.PoleEage, pPoleDim As CxFmLib.PoleDim)
        MyBase.New()
        PoleRecoWay = New List(Of Integer)
        Dim Objent = CType(CType(pPoleEage.Profile, MxDrawXLib.MxDrawEntity).Clone, MxDrawXLib.MxDrawEntity)
        If TypeOf Objent Is MxDrawXLib.MxDrawPolyline Then
            Dim ent As MxDrawXLib.MxDrawPolyline = CType(Objent.Clone, MxDrawXLib.MxDrawPolyline)
            Geometry = CxGeometryUtil.CreateGeomety(ent)
        ElseIf TypeOf Objent Is MxDrawXLib.MxDrawCircle Then
            Dim ent As MxDrawXLib.MxDrawCircle = CType(Objent, MxDrawXLib.MxDrawCircle)
            Dim circle As MxDrawXLib.MxDrawCircle = RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructCircle(ent.Center, ent.Radius)
            Geometry = New BelneVia.Geometry.CxCircle(circle)
        End If
        Me.PoleEage = pPoleEage
        Me.PoleDim = pPoleDim
    End Sub
    ''' <summary>
    ''' Needs exactly 5 points. It then checks the corners at points 1 to 3: each incoming edge must
    ''' be at least 100 long and perpendicular to the next edge. A 4-point outline, or one edge of
    ''' 50, returns False.
    ''' </summary>
    Private Function IsRect(pl As MxDrawXLib.MxDrawPolyline) As Boolean
        Dim pts As MxDrawXLib.MxDrawPoints = RaldaZa.MxBase.MxMath.PolylineUtil.ToPoints(pl)
        If Not pts.Count = 5 Then Return False
        Dim result As Boolean = True
        For i = 1 To pts.Count - 2
            Dim pre = pts.Item(i - 1)
            Dim cur = pts.Item(i)
            Dim nex = pts.Item(i + 1)
            If pre.DistanceTo(cur) < 100 Then Return False
            If Not RaldaZa.MxBase.MxMath.GeometryMath.IsTwoLineVerticle(pre, cur, cur, nex) Then result = False : Exit For
        Next
        Return result
    End Function

    ''' <summary>
    ''' Integer codes stored in the PoleRecoWay, DimRecoWay and PoleProRecoWay lists. Values are
    ''' grouped in ranges, and 3, 4, 14, 43 and 44 are left unused.
    ''' </summary>
    Public Enum RecoWay As Integer
        常规1对1匹配第一次 = 1
        常规1对1匹配第二次 = 2

        常规最近距离匹配 = 5
        常规匹配已识别 = 6

        常规识别有带标注线的闭合区域 = 7
        常规字体交于边 = 8

        常规图层优先对应1对1匹配 = 9
        常规图层优先对应最近匹配 = 10

        常规轮廓找最近字体第一次 = 11
        常规字体找最近轮廓 = 12
        常规轮廓找最近字体第二次 = 13

        非闭合的多段线 = 15
        圆形多段线 = 16
        头尾误差2内的多段线 = 17
        闭合填充 = 18
        圆类型 = 19
        SOLID对象 = 20
        离散的边线组成的闭合区域 = 21
        块内的闭合多段线 = 22
        块内的圆类型 = 23
        块内的最大闭合区间 = 24

        被标记非闭合的多段线 = 25
        被标记圆形多段线 = 26
        被标记头尾误差2内的多段线 = 27
        被标记闭合填充 = 28
        被标记圆类型 = 29
        被标记SOLID对象 = 30
        被标记离散的边线组成的闭合区域 = 31
        被标记块内的闭合多段线 = 32
        被标记块内的圆类型 = 33
        被标记块内的最大闭合区间 = 34

        单条线的字体标注 = 35
        同图层的标注线 = 36
        排除已经识别过的标注线后无标注线 = 37
        最近的标注线 = 38
        第二条标注线 = 39
        块获取标注 = 40
        单根标注线为斜线或无标注线 = 41
        识别原位标注尺寸 = 42
        砼墙内的未闭合多段线 = 45
        砼墙内的头尾误差2内的多段线 = 46
        砼墙内的闭合填充 = 47
        砼墙内的SOLID对象 = 48
        砼墙内的线与大闭合区间组合成的轮廓 = 49

        无名称识别 = 50

        柱大样识别通过标注尺寸 = 51
        柱大样识别通过原位标注 = 52
        柱大样识别通过标注名称 = 53
        柱大样识别圆形轮廓 = 54

    End Enum
End Class

End Namespace
