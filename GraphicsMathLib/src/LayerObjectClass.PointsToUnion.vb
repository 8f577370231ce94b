' Turns an ordered run of picked points into a UnionBlock made of straight segments and arcs, and
' computes tangent directions on such arcs. Each PsTransTo routine walks the input collection and
' looks up the drawing object each item references. It rebuilds either a two-point line or an arc
' whose center and radius come from that object's bounding box, appends it to Union.data, and
' collects points for the union's bounding box. The routines differ in where objects are looked
' up, in the record type read from the collection, and in how the bounding box is fed.
Imports System.Math
Imports System.Drawing.Drawing2D
Imports CadLib
Imports GraphicsMathLib.LayerObjectClass
Partial Public Class LayerObjectClass
    ''' <summary>
    ''' Returns a direction in degrees perpendicular to the radius through TanPt. The radius angle
    ''' is turned back 90 when TanPt coincides with the point at StartAngle, and forward 90
    ''' otherwise. Example: center (0,0) and TanPt (1,0), if GetLineAngle gives 0 there. At the
    ''' start point this yields -90, wrapped to 270; anywhere else it yields 90.
    ''' </summary>
    Public Shared Function GetTangentSlope(ByVal TanPt As PointDouble, ByVal OriginPt As PointDouble, ByVal Radius As Double, ByVal StartAngle As Double, ByVal EndAngle As Double, midAngel As Double) As Double
        Dim lineAngle As Double = ComponentMath.GetLineAngle(OriginPt, TanPt)
        Dim st As PointDouble = ComponentMath.GetExtendPt(OriginPt, StartAngle, Radius)
        Dim OneQuar As PointDouble = ComponentMath.GetExtendPt(OriginPt, EndAngle, Radius)
        ' IsSamePoint is the only test, so a TanPt that is on the arc but not exactly at the start
        ' takes the +90 branch. That includes the end point.
        If ComponentMath.IsSamePoint(TanPt, st) Then
            lineAngle = lineAngle - 90
        Else
            lineAngle = lineAngle + 90
        End If
        ' Only one wrap is applied in each direction, and neither boundary is wrapped. So exactly
        ' 0 and exactly 360 can both come back as results.
        If lineAngle < 0 Then
            lineAngle = lineAngle + 360
        End If
        If lineAngle > 360 Then
            lineAngle = lineAngle - 360
        End If
        GetTangentSlope = lineAngle
    End Function
    ''' <summary>
    ''' Pairs ps(ii-1) and ps(ii) as the start and end of one piece, so n UserPoints yield at most
    ''' n-1 pieces. The piece's kind comes from the object referenced by the later point's fno/fid.
    ''' Union is replaced by a new UnionBlock even when no piece is built.
    ''' </summary>
    Public Shared Sub PsTransToUnioninfo(ByVal CadObj As CadCore, ByVal ps As Collection, ByRef Union As UnionBlock)
        '使用记录构建联合记录信息
        Union = New UnionBlock
        Dim Pts() As PointDouble = Nothing
        Dim obj As GraphicsBlock = Nothing
        ' Collection is 1-based, and starting at 2 lets every pass read the previous point. With
        ' fewer than two points the body never runs, and Pts is still Nothing when handed to
        ' SetDblMbr.
        For ii = 2 To ps.Count
            Dim rec As New GraphyRec
            ' Each item must be a UserPoint; CType throws InvalidCastException otherwise.
            obj = CadObj.GetObjValue(CType(ps(ii), UserPoint).fno, CType(ps(ii), UserPoint).fid, rec)
            ' A point whose fno/fid resolves to nothing adds no piece and no points. The next pair
            ' still uses it as its start.
            If obj Is Nothing Then Continue For
            If TypeOf obj Is PolyLineBlock Then
                Dim poly As PolyLineBlock = ConstructGraphy(CType(ps(ii - 1), UserPoint).Pt, CType(ps(ii), UserPoint).Pt)
                ' Pieces whose looked-up record type is anything but 1 get ObjCode 2. No other
                ' routine here does this marking.
                If rec.type <> 1 Then
                    poly.ObjCode = 2
                End If
                Union.data.Add(poly)
                ' Pts grows by two slots per piece. ReDim Pts(1) gives length 2, and ReDim
                ' Preserve Pts(Length + 1) sets the upper bound one past the old end, so length 2
                ' becomes 4. The new endpoints go into the last two slots.
                If Pts Is Nothing Then
                    ReDim Pts(1)
                Else
                    ReDim Preserve Pts(Pts.Length + 1)
                End If
                Pts(Pts.Length - 2) = CType(ps(ii - 1), UserPoint).Pt
                Pts(Pts.Length - 1) = CType(ps(ii), UserPoint).Pt
            Else
                ' Every non-polyline object is treated as an arc. Its center and radius are
                ' derived from its bounding box, and GetBegEndPtAngle turns the two picked points
                ' into start and end angles.
                Dim beginAngle, endAngle As Double
                beginAngle = 0.0
                endAngle = 0.0
                Dim Origin As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
                Dim objBeg As PointDouble = CType(ps(ii - 1), UserPoint).Pt
                Dim objEnd As PointDouble = CType(ps(ii), UserPoint).Pt
                GetBegEndPtAngle(objBeg, objEnd, obj, beginAngle, endAngle)
                Union.data.Add(CType(ConstructGraphy(Origin, ComponentMath.GetRadiusByMbr(obj.DblMbr), beginAngle, endAngle), ArcBlock))
                If Pts Is Nothing Then
                    ReDim Pts(1)
                Else
                    ReDim Preserve Pts(Pts.Length + 1)
                End If
                ' Only the two picked endpoints of an arc are recorded, so the points passed to
                ' SetDblMbr do not include the arc's bulge between them. PsTransToUnion2 adds
                ' extreme points for some arcs.
                Pts(Pts.Length - 2) = CType(ps(ii - 1), UserPoint).Pt
                Pts(Pts.Length - 1) = CType(ps(ii), UserPoint).Pt
            End If
        Next
        ' The union's DblMbr is set from all collected endpoints at once, after the loop.
        SetDblMbr(Pts, Union.DblMbr)
    End Sub

    ''' <summary>
    ''' Reads CloseInfo records instead of UserPoints and starts at index 1, because each record
    ''' describes its own piece. The endpoints come from the record's Obj and the lookup key from
    ''' its fno/fid.
    ''' </summary>
    Public Shared Sub PsTransToUnioninfo1(ByVal CadObj As CadCore, ByVal ps As Collection, ByRef Union As UnionBlock)
        '使用记录构建联合记录信息
        Union = New UnionBlock
        Dim Pts() As PointDouble = Nothing
        Dim obj As GraphicsBlock = Nothing


        For ii = 1 To ps.Count
            Dim objBeg As New PointDouble
            Dim objEnd As New PointDouble
            ' GetBegEndPoint fills objBeg and objEnd. They serve both as the rebuilt line's ends
            ' and as the points from which the arc angles are computed.
            CType(ps(ii), CloseInfo).Obj.GetBegEndPoint(objBeg, objEnd)
            Dim rec As New GraphyRec
            obj = CadObj.GetObjValue(CType(ps(ii), CloseInfo).fno, CType(ps(ii), CloseInfo).fid, rec)
            If obj Is Nothing Then Continue For
            If TypeOf obj Is PolyLineBlock Then
                ' obj is reassigned to the new line, so the GetBegEndPoint below reads the rebuilt
                ' segment's ends.
                obj = ConstructGraphy(objBeg, objEnd)
                Union.data.Add(obj)
                If Pts Is Nothing Then
                    ReDim Pts(1)
                Else
                    ReDim Preserve Pts(Pts.Length + 1)
                End If
                ' The endpoints are written straight into the two newly added slots of Pts.
                obj.GetBegEndPoint(Pts(Pts.Length - 2), Pts(Pts.Length - 1))
            Else
                Dim beginAngle, endAngle As Double
                beginAngle = 0.0
                endAngle = 0.0
                Dim Origin As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
                GetBegEndPtAngle(objBeg, objEnd, obj, beginAngle, endAngle)
                Union.data.Add(CType(ConstructGraphy(Origin, ComponentMath.GetRadiusByMbr(obj.DblMbr), beginAngle, endAngle), ArcBlock))
                If Pts Is Nothing Then
                    ReDim Pts(1)
                Else
                    ReDim Preserve Pts(Pts.Length + 1)
                End If
                ' Here obj is still the looked-up drawing object, so the recorded points are that
                ' object's own ends rather than values taken from the new arc.
                obj.GetBegEndPoint(Pts(Pts.Length - 2), Pts(Pts.Length - 1))
            End If
        Next
        SetDblMbr(Pts, Union.DblMbr)
    End Sub
    ''' <summary>
    ''' Uses the same pairing as PsTransToUnioninfo. The GraphyRec filled by GetObjValue is not
    ''' consulted, so no piece gets an ObjCode.
    ''' </summary>
    Public Shared Sub PsTransToUnion1(ByVal CadObj As CadCore, ByVal ps As Collection, ByRef Union As UnionBlock)
        '使用记录构建联合记录信息
        Union = New UnionBlock
        Dim Pts() As PointDouble = Nothing
        Dim obj As GraphicsBlock = Nothing

        For ii = 2 To ps.Count
            Dim rec As New GraphyRec
            obj = CadObj.GetObjValue(CType(ps(ii), UserPoint).fno, CType(ps(ii), UserPoint).fid, rec)
            If obj Is Nothing Then Continue For
            If TypeOf obj Is PolyLineBlock Then
                Union.data.Add(CType(ConstructGraphy(CType(ps(ii - 1), UserPoint).Pt, CType(ps(ii), UserPoint).Pt), PolyLineBlock))
                If Pts Is Nothing Then
                    ReDim Pts(1)
                Else
                    ReDim Preserve Pts(Pts.Length + 1)
                End If
                Pts(Pts.Length - 2) = CType(ps(ii - 1), UserPoint).Pt
                Pts(Pts.Length - 1) = CType(ps(ii), UserPoint).Pt
            Else


                Dim beginAngle, endAngle As Double
                beginAngle = 0.0
                endAngle = 0.0
                Dim Origin As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
                Dim objBeg As PointDouble = CType(ps(ii - 1), UserPoint).Pt
                Dim objEnd As PointDouble = CType(ps(ii), UserPoint).Pt
                GetBegEndPtAngle(objBeg, objEnd, obj, beginAngle, endAngle)
                Union.data.Add(CType(ConstructGraphy(Origin, ComponentMath.GetRadiusByMbr(obj.DblMbr), beginAngle, endAngle), ArcBlock))
                If Pts Is Nothing Then
                    ReDim Pts(1)
                Else
                    ReDim Preserve Pts(Pts.Length + 1)
                End If
                Pts(Pts.Length - 2) = CType(ps(ii - 1), UserPoint).Pt
                Pts(Pts.Length - 1) = CType(ps(ii), UserPoint).Pt

            End If
        Next
        SetDblMbr(Pts, Union.DblMbr)
    End Sub
    ''' <summary>
    ''' Uses the GetObjValue overload without a GraphyRec. It sets the union box through
    ''' SetUnionDblMbr on the finished union rather than passing the Pts array to SetDblMbr.
    ''' </summary>
    Public Shared Sub PsTransToUnion(ByVal CadObj As CadCore, ByVal ps As Collection, ByRef Union As UnionBlock)
        '使用记录构建联合记录信息
        Union = New UnionBlock
        Dim Pts() As PointDouble = Nothing
        Dim obj As GraphicsBlock = Nothing
        For ii = 2 To ps.Count
            obj = CadObj.GetObjValue(CType(ps(ii), UserPoint).fno, CType(ps(ii), UserPoint).fid)
            If obj Is Nothing Then Continue For
            If TypeOf obj Is PolyLineBlock Then
                Union.data.Add(CType(ConstructGraphy(CType(ps(ii - 1), UserPoint).Pt, CType(ps(ii), UserPoint).Pt), PolyLineBlock))
                If Pts Is Nothing Then
                    ReDim Pts(1)
                Else
                    ReDim Preserve Pts(Pts.Length + 1)
                End If
                Pts(Pts.Length - 2) = CType(ps(ii - 1), UserPoint).Pt
                Pts(Pts.Length - 1) = CType(ps(ii), UserPoint).Pt
            Else
                Dim beginAngle, endAngle As Double
                beginAngle = 0.0
                endAngle = 0.0
                Dim Origin As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
                Dim objBeg As PointDouble = CType(ps(ii - 1), UserPoint).Pt
                Dim objEnd As PointDouble = CType(ps(ii), UserPoint).Pt
                GetBegEndPtAngle(objBeg, objEnd, obj, beginAngle, endAngle)
                Union.data.Add(CType(ConstructGraphy(Origin, ComponentMath.GetRadiusByMbr(obj.DblMbr), beginAngle, endAngle), ArcBlock))
                If Pts Is Nothing Then
                    ReDim Pts(1)
                Else
                    ReDim Preserve Pts(Pts.Length + 1)
                End If
                Pts(Pts.Length - 2) = CType(ps(ii - 1), UserPoint).Pt
                Pts(Pts.Length - 1) = CType(ps(ii), UserPoint).Pt
            End If
        Next
        SetUnionDblMbr(Union)
    End Sub

    ''' <summary>
    ''' Like PsTransToUnion, but only PolyLineBlock and ArcBlock objects make pieces; any other type
    ''' is skipped with no points. For certain arc spans it also records points from the box edges,
    ''' so the points fed to SetDblMbr reach past the two picks.
    ''' </summary>
    Public Shared Sub PsTransToUnion2(ByVal CadObj As CadCore, ByVal ps As Collection, ByRef Union As UnionBlock)
        '使用记录构建联合记录信息
        Union = New UnionBlock
        Dim Pts() As PointDouble = Nothing
        Dim obj As GraphicsBlock = Nothing
        For ii = 2 To ps.Count
            obj = CadObj.GetObjValue(CType(ps(ii), UserPoint).fno, CType(ps(ii), UserPoint).fid)
            If obj Is Nothing Then Continue For
            If TypeOf obj Is PolyLineBlock Then
                Union.data.Add(CType(ConstructGraphy(CType(ps(ii - 1), UserPoint).Pt, CType(ps(ii), UserPoint).Pt), PolyLineBlock))
                If Pts Is Nothing Then
                    ReDim Pts(1)
                Else
                    ReDim Preserve Pts(Pts.Length + 1)
                End If
                Pts(Pts.Length - 2) = CType(ps(ii - 1), UserPoint).Pt
                Pts(Pts.Length - 1) = CType(ps(ii), UserPoint).Pt
            ElseIf TypeOf obj Is ArcBlock Then
                Dim beginAngle, endAngle As Double
                beginAngle = 0.0
                endAngle = 0.0
                Dim Origin As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
                ' When the box-derived center is reported as an empty point, it is replaced by
                ' (0.0000001, 0.0000001) so the arc is built with a concrete center.
                If ComponentMath.IsPtDblNothing(Origin) Then
                    Origin.X = 0.0000001
                    Origin.Y = 0.0000001
                End If
                Dim objBeg As PointDouble = CType(ps(ii - 1), UserPoint).Pt
                Dim objEnd As PointDouble = CType(ps(ii), UserPoint).Pt
                GetBegEndPtAngle(objBeg, objEnd, obj, beginAngle, endAngle)
                ' DblMbr is read as the full circle's box: XMin + radius is the center's x, YMax
                ' the top and YMin the bottom. The extra points below are placed that way.
                Dim radius As Double = ComponentMath.GetRadiusByMbr(obj.DblMbr)
                Union.data.Add(CType(ConstructGraphy(Origin, radius, beginAngle, endAngle), ArcBlock))
                If Pts Is Nothing Then
                    ReDim Pts(1)
                Else
                    ReDim Preserve Pts(Pts.Length + 1)
                End If

                ' Angles are compared for exact equality, so only spans of exactly 180, 270, 0 or
                ' 90 take the special branches. Half arcs are told apart by their start angle. For
                ' example, begin 180 and end 0 gives a span of 180 and takes the begin=180 branch,
                ' storing the bottom point between the picks.
                If beginAngle = 0.0 AndAlso Math.Abs(endAngle - beginAngle) = 180 Then
                    'begAngle=0  endAngle=180
                    Pts(Pts.Length - 2) = CType(ps(ii - 1), UserPoint).Pt
                    ' In this case the first picked point, the top of the circle and the
                    ' second picked point are stored.
                    Pts(Pts.Length - 1) = New PointDouble(obj.DblMbr.XMin + radius, obj.DblMbr.YMax)
                    ' ReDim Preserve Pts(Pts.Length - 1 + 1) adds exactly one slot, so this piece
                    ' contributes three points. For example, a Pts of length 2 becomes 4 above and
                    ' then 5 here.
                    ReDim Preserve Pts(Pts.Length - 1 + 1)
                    Pts(Pts.Length - 1) = CType(ps(ii), UserPoint).Pt
                ElseIf beginAngle = 180 AndAlso Math.Abs(endAngle - beginAngle) = 180 Then
                    Pts(Pts.Length - 2) = CType(ps(ii - 1), UserPoint).Pt
                    Pts(Pts.Length - 1) = New PointDouble(obj.DblMbr.XMin + radius, obj.DblMbr.YMin)
                    ReDim Preserve Pts(Pts.Length - 1 + 1)
                    Pts(Pts.Length - 1) = CType(ps(ii), UserPoint).Pt
                ElseIf beginAngle = 90 AndAlso Math.Abs(endAngle - beginAngle) = 180 Then
                    ' For a half arc starting at 90 no picked point is stored. The top, bottom and
                    ' left-middle of the box stand in for it.
                    Pts(Pts.Length - 2) = New PointDouble(obj.DblMbr.XMin + radius, obj.DblMbr.YMax)
                    Pts(Pts.Length - 1) = New PointDouble(obj.DblMbr.XMin + radius, obj.DblMbr.YMin)
                    ReDim Preserve Pts(Pts.Length - 1 + 1)
                    Pts(Pts.Length - 1) = New PointDouble(obj.DblMbr.XMin, obj.DblMbr.YMin + radius)
                ElseIf beginAngle = 270 AndAlso Math.Abs(endAngle - beginAngle) = 180 Then
                    ' Mirror of the 90 case for a half arc starting at 270: bottom, top and
                    ' right-middle of the box are stored.
                    Pts(Pts.Length - 2) = New PointDouble(obj.DblMbr.XMin + radius, obj.DblMbr.YMin)
                    Pts(Pts.Length - 1) = New PointDouble(obj.DblMbr.XMin + radius, obj.DblMbr.YMax)
                    ReDim Preserve Pts(Pts.Length - 1 + 1)
                    Pts(Pts.Length - 1) = New PointDouble(obj.DblMbr.XMax, obj.DblMbr.YMin + radius)
                ElseIf Math.Abs(endAngle - beginAngle) = 270 OrElse Math.Abs(endAngle - beginAngle) = 0 Then
                    Pts(Pts.Length - 2) = CType(ps(ii - 1), UserPoint).Pt
                    Pts(Pts.Length - 1) = New PointDouble(obj.DblMbr.XMin + radius, obj.DblMbr.YMax)
                    ReDim Preserve Pts(Pts.Length + 1)
                    Pts(Pts.Length - 2) = CType(ps(ii), UserPoint).Pt
                    Pts(Pts.Length - 1) = New PointDouble(obj.DblMbr.XMin + radius, obj.DblMbr.YMin)
                ElseIf Math.Abs(endAngle - beginAngle) = 90 Then
                    '正常处理
                    Pts(Pts.Length - 2) = CType(ps(ii - 1), UserPoint).Pt
                    Pts(Pts.Length - 1) = CType(ps(ii), UserPoint).Pt
                Else
                    ' Any other span falls back to the two picked points only, the same as the
                    ' 90-degree case above.
                    Pts(Pts.Length - 2) = CType(ps(ii - 1), UserPoint).Pt
                    Pts(Pts.Length - 1) = CType(ps(ii), UserPoint).Pt
                End If
            End If

        Next
        ' All points, including the added box extremes, feed SetDblMbr.
        SetDblMbr(Pts, Union.DblMbr)
    End Sub
    ''' <summary>
    ''' Overload taking an MXCadDrawClass, where objects are found by fid alone through
    ''' GetGraphyByid. The pairing, arc rebuilding and SetDblMbr call match PsTransToUnion1.
    ''' </summary>
    Public Shared Sub PsTransToUnion(ByVal mxCadObj As MXCadDrawClass.MXCadDrawClass, ByVal ps As Collection, ByRef Union As UnionBlock)
        '使用记录构建联合记录信息
        Union = New UnionBlock
        Dim Pts() As PointDouble = Nothing
        Dim obj As GraphicsBlock = Nothing

        For ii = 2 To ps.Count
            obj = mxCadObj.GetGraphyByid(CType(ps(ii), UserPoint).fid)
            If obj Is Nothing Then Continue For
            If TypeOf obj Is PolyLineBlock Then
                Union.data.Add(CType(ConstructGraphy(CType(ps(ii - 1), UserPoint).Pt, CType(ps(ii), UserPoint).Pt), PolyLineBlock))
                If Pts Is Nothing Then
                    ReDim Pts(1)
                Else
                    ReDim Preserve Pts(Pts.Length + 1)
                End If
                Pts(Pts.Length - 2) = CType(ps(ii - 1), UserPoint).Pt
                Pts(Pts.Length - 1) = CType(ps(ii), UserPoint).Pt
            Else
                Dim beginAngle, endAngle As Double
                beginAngle = 0.0
                endAngle = 0.0
                Dim Origin As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
                Dim objBeg As PointDouble = CType(ps(ii - 1), UserPoint).Pt
                Dim objEnd As PointDouble = CType(ps(ii), UserPoint).Pt
                GetBegEndPtAngle(objBeg, objEnd, obj, beginAngle, endAngle)
                Union.data.Add(CType(ConstructGraphy(Origin, ComponentMath.GetRadiusByMbr(obj.DblMbr), beginAngle, endAngle), ArcBlock))
                If Pts Is Nothing Then
                    ReDim Pts(1)
                Else
                    ReDim Preserve Pts(Pts.Length + 1)
                End If
                Pts(Pts.Length - 2) = CType(ps(ii - 1), UserPoint).Pt
                Pts(Pts.Length - 1) = CType(ps(ii), UserPoint).Pt
            End If
        Next
        SetDblMbr(Pts, Union.DblMbr)
    End Sub


End Class
