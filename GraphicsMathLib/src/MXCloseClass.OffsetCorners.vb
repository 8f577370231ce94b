' Computes offset outlines at the corners of a closed point chain. Each corner joins the segment
' arriving at a point with the segment leaving it, and each segment is pushed out by half an
' entity width plus an extension. A point whose fid is -1 stands for a plain straight segment; any
' other fid is looked up through MxCadObj. A polyline entity is replaced by the straight chord
' between the two chain points, and any other entity is rebuilt as an arc through them. The two
' point functions intersect the final segment with the first one, while TransformIntOutClose1
' walks every corner, passes each pair to GetIntOutGraphy, and groups the pieces by point index
' before filtering.
Imports CadLib
Imports MxDrawXLib
Imports MXCadDrawClass
Imports System.Math
Partial Public Class MXCloseClass
#Region "2020"
    '通过外伸类型计算点(Start=false  End=True)
    Private Function GetWidthsPt1(ByVal Ps As Collection, ByVal RePs As Collection, _
                                  ByVal IsS As Boolean, _
                                  ByVal extenLen As Double) As PointDouble
        ' The empty PointDouble is only a default; both IsS branches below overwrite it with an
        ' intersection or a fallback point.
        Dim errPt As New PointDouble
        GetWidthsPt1 = errPt
        Dim Grp, GrpTo, GrpResult As GraphicsBlock
        Dim LenReverse As Double = 0                    '最后一个为外伸围裹的长度总和
        Dim LenDirect As Double = 0                     '第一个为外伸围裹的长度总和
        Dim Typ As Integer       '通过id 得到类型 此值初始化为0 
        Dim Fno As Integer = CType(Ps(Ps.Count), UserPoint).fno
        LenReverse = 0
        LenDirect = 0
        Typ = 0
        ' The last point's fid names the entity of the closing segment, which runs from the
        ' second-to-last point to the last one. RePs needs at least two points, or the 1-based
        ' index Count - 1 fails.
        Typ = CInt(CType(RePs(RePs.Count), UserPoint).fid)
        If Typ = -1 Then        '-1为表示人在线上的特殊符号
            ' With no entity behind the segment, the offset is the extension alone, so extenLen 5
            ' gives LenReverse 5.
            Grp = LayerObjectClass.ConstructGraphy(CType(RePs(RePs.Count - 1), UserPoint).Pt, CType(RePs(RePs.Count), UserPoint).Pt)
            LenReverse = 0
            LenReverse = LenReverse + extenLen
        Else
            Grp = MxCadObj.GetGraphyByid(Typ)
            ' The width property is read as text, and half of it is the distance from the
            ' centreline to the edge. A missing or non-numeric value leaves that half at 0, so
            ' only extenLen applies. A width of 240 with extenLen 10 gives 120 + 10 = 130.
            Dim EntyTypStr As String = MxCadObj.GetEntityProperty(Typ, MXCADDRAWCONST.MXDRAW_DEV_WIDTH, 1)
            If EntyTypStr IsNot Nothing AndAlso IsNumeric(EntyTypStr) Then
                LenReverse = CDbl(EntyTypStr) / 2
            End If
            LenReverse = LenReverse + extenLen
            ' A polyline is never used whole; only the straight chord between the two chain points
            ' is kept, so the corner works on the local piece.
            If TypeOf Grp Is PolyLineBlock Then '折线段
                Grp = LayerObjectClass.ConstructGraphy(CType(RePs(RePs.Count - 1), UserPoint).Pt, CType(RePs(RePs.Count), UserPoint).Pt)
            Else
                Dim Pt1, Pt2 As PointDouble
                Pt1 = CType(RePs(RePs.Count - 1), UserPoint).Pt
                Pt2 = CType(RePs(RePs.Count), UserPoint).Pt
                Dim OPt As PointDouble
                Dim r, Angle1, Angle2 As Double
                ' Any other entity is handled as an arc. Its centre and radius come from its
                ' bounding rectangle, and GetBegEndPtAngle turns the two chain points into the
                ' start and end angles of the rebuilt arc.
                OPt = ComponentMath.GetOriginPtByMbr(Grp.DblMbr)
                r = ComponentMath.GetRadiusByMbr(Grp.DblMbr)
                Angle1 = 0.0
                Angle2 = 0.0
                LayerObjectClass.GetBegEndPtAngle(Pt1, Pt2, CType(Grp, ArcBlock), Angle1, Angle2)
                Grp = LayerObjectClass.ConstructGraphy(OPt, r, Angle1, Angle2)
            End If
        End If        '第一个不是人在线上的点时处理 得到 GrpDirect 
        ' The opening segment, point 1 to point 2, takes its entity from the first point's fid and
        ' is built the same way into GrpTo, with offset LenDirect.
        Typ = CInt(CType(RePs(1), UserPoint).fid)
        If Typ = -1 Then       '-1为表示人在线上的特殊符号
            GrpTo = LayerObjectClass.ConstructGraphy(CType(RePs(1), UserPoint).Pt, CType(RePs(2), UserPoint).Pt)
            LenDirect = 0
            LenDirect = LenDirect + extenLen
        Else
            GrpTo = MxCadObj.GetGraphyByid(Typ)
            Dim EntyTontTyp As String = MxCadObj.GetEntityProperty(Typ, MXCADDRAWCONST.MXDRAW_DEV_WIDTH, 1)
            If EntyTontTyp IsNot Nothing AndAlso IsNumeric(EntyTontTyp) Then
                LenDirect = CDbl(EntyTontTyp) / 2
            End If
            LenDirect = LenDirect + extenLen
            If TypeOf GrpTo Is PolyLineBlock Then '折线段
                GrpTo = LayerObjectClass.ConstructGraphy(CType(RePs(1), UserPoint).Pt, CType(RePs(2), UserPoint).Pt)
            Else
                Dim Pt1, Pt2 As PointDouble
                Pt1 = CType(RePs(1), UserPoint).Pt
                Pt2 = CType(RePs(2), UserPoint).Pt
                Dim OPt As PointDouble
                Dim r, Angle1, Angle2 As Double
                OPt = ComponentMath.GetOriginPtByMbr(GrpTo.DblMbr)
                r = ComponentMath.GetRadiusByMbr(GrpTo.DblMbr)
                Angle1 = 0.0
                Angle2 = 0.0
                LayerObjectClass.GetBegEndPtAngle(Pt1, Pt2, CType(GrpTo, ArcBlock), Angle1, Angle2)
                GrpTo = LayerObjectClass.ConstructGraphy(OPt, r, Angle1, Angle2)
            End If
        End If
        '第二个不是人在线上的点时处理 得到GrpTo
        GrpResult = Nothing        '得到交点
        ' IsS sets which curve goes first to the intersection, and the fallback index changes with
        ' it. outPs(1) is returned when the closing segment leads, and outPs(0) when the opening
        ' segment leads.
        If IsS Then
            GetWidthsPt1 = LayerObjectClass.GetTowGraphyIntOutPt(Grp, LenReverse, GrpTo, LenDirect, New PointDouble)
            ' When the offset curves give no meeting point, IsPtDblNothing detects the empty
            ' result and GetPs supplies candidate points instead. In this branch outPs must hold
            ' at least two entries.
            If ComponentMath.IsPtDblNothing(GetWidthsPt1) Then
                Dim outPs() As PointDouble = Nothing
                LayerObjectClass.GetPs(Grp, LenReverse, GrpTo, LenDirect, outPs)
                GetWidthsPt1 = outPs(1)
            End If
        Else
            GetWidthsPt1 = LayerObjectClass.GetTowGraphyIntOutPt(GrpTo, LenDirect, Grp, LenReverse, New PointDouble)
            If ComponentMath.IsPtDblNothing(GetWidthsPt1) Then
                Dim outPs() As PointDouble = Nothing
                LayerObjectClass.GetPs(GrpTo, LenDirect, Grp, LenReverse, outPs)
                GetWidthsPt1 = outPs(0)
            End If
        End If
        Return GetWidthsPt1
    End Function
    '通过类型得到起始终止点
    Private Function GetsPtByTypeValue(ByVal Ps As Collection, ByVal RePs As Collection, _
                                     ByVal IsS As Boolean, _
                                     ByVal extenLen As Double) As PointDouble
        ' This finds the same corner as GetWidthsPt1, but the half-width comes from the entity
        ' type code instead of a width property.
        Dim errPt As New PointDouble
        GetsPtByTypeValue = errPt
        Dim Grp, GrpTo, GrpResult As GraphicsBlock
        Dim LenReverse As Double = 0
        Dim LenDirect As Double = 0
        Dim Typ As Long = 0 '通过id 得到类型 此值初始化为0 
        Typ = CType(RePs(RePs.Count), UserPoint).fid
        If Typ = -1 Then
            Grp = LayerObjectClass.ConstructGraphy(CType(RePs(RePs.Count - 1), UserPoint).Pt, CType(RePs(RePs.Count), UserPoint).Pt)
            LenReverse = 0
            LenReverse = LenReverse + extenLen
        Else
            Grp = MxCadObj.GetGraphyByid(Typ)
            Dim EntyTyp As Integer = MxCadObj.GetEntityType(Typ)
            ' The type code is divided by 10 and converted to Integer with banker's rounding, and
            ' then extenLen is added. Code 120 gives 12, and code 25 gives 2.5, which rounds to 2.
            LenReverse = CType(EntyTyp / 10, Integer)
            LenReverse = LenReverse + extenLen
            If TypeOf Grp Is PolyLineBlock Then '折线段
                Grp = LayerObjectClass.ConstructGraphy(CType(RePs(RePs.Count - 1), UserPoint).Pt, CType(RePs(RePs.Count), UserPoint).Pt)
            Else
                Dim Pt1, Pt2 As PointDouble
                Pt1 = CType(RePs(RePs.Count - 1), UserPoint).Pt
                Pt2 = CType(RePs(RePs.Count), UserPoint).Pt
                Dim OPt As PointDouble
                Dim r, Angle1, Angle2 As Double
                OPt = ComponentMath.GetOriginPtByMbr(Grp.DblMbr)
                r = ComponentMath.GetRadiusByMbr(Grp.DblMbr)
                Angle1 = 0.0
                Angle2 = 0.0
                LayerObjectClass.GetBegEndPtAngle(Pt1, Pt2, CType(Grp, ArcBlock), Angle1, Angle2)
                Grp = LayerObjectClass.ConstructGraphy(OPt, r, Angle1, Angle2)
            End If
        End If        '第一个不是人在线上的点时处理 得到 GrpDirect 
        Typ = CType(RePs(1), UserPoint).fid
        If Typ = -1 Then       '-1为表示人在线上的特殊符号
            GrpTo = LayerObjectClass.ConstructGraphy(CType(RePs(1), UserPoint).Pt, CType(RePs(2), UserPoint).Pt)
            LenDirect = 0
            LenDirect = LenDirect + extenLen
        Else
            GrpTo = MxCadObj.GetGraphyByid(Typ)
            Dim EntyTyp As Integer = MxCadObj.GetEntityType(Typ)
            ' The first point's type code sets the opening segment's offset by the same
            ' divide-and-round rule.
            LenDirect = CType(EntyTyp / 10, Integer)
            LenDirect = LenDirect + extenLen
            If TypeOf GrpTo Is PolyLineBlock Then '折线段
                GrpTo = LayerObjectClass.ConstructGraphy(CType(RePs(1), UserPoint).Pt, CType(RePs(2), UserPoint).Pt)
            Else
                Dim Pt1, Pt2 As PointDouble
                Pt1 = CType(RePs(1), UserPoint).Pt
                Pt2 = CType(RePs(2), UserPoint).Pt
                Dim OPt As PointDouble
                Dim r, Angle1, Angle2 As Double
                OPt = ComponentMath.GetOriginPtByMbr(GrpTo.DblMbr)
                r = ComponentMath.GetRadiusByMbr(GrpTo.DblMbr)
                Angle1 = 0.0
                Angle2 = 0.0
                LayerObjectClass.GetBegEndPtAngle(Pt1, Pt2, CType(GrpTo, ArcBlock), Angle1, Angle2)
                GrpTo = LayerObjectClass.ConstructGraphy(OPt, r, Angle1, Angle2)
            End If
        End If        '第二个不是人在线上的点时处理 得到GrpTo
        GrpResult = Nothing   '得到交点

        ' Argument order and fallback index follow the same rule as in GetWidthsPt1.
        If IsS Then
            GetsPtByTypeValue = LayerObjectClass.GetTowGraphyIntOutPt(Grp, LenReverse, GrpTo, LenDirect, New PointDouble)
            If ComponentMath.IsPtDblNothing(GetsPtByTypeValue) Then
                Dim outPs() As PointDouble = Nothing
                LayerObjectClass.GetPs(Grp, LenReverse, GrpTo, LenDirect, outPs)
                GetsPtByTypeValue = outPs(1)
            End If
        Else
            GetsPtByTypeValue = LayerObjectClass.GetTowGraphyIntOutPt(GrpTo, LenDirect, Grp, LenReverse, New PointDouble)
            If ComponentMath.IsPtDblNothing(GetsPtByTypeValue) Then
                Dim outPs() As PointDouble = Nothing
                LayerObjectClass.GetPs(GrpTo, LenDirect, Grp, LenReverse, outPs)
                GetsPtByTypeValue = outPs(0)
            End If
        End If
        Return GetsPtByTypeValue

    End Function

    '超出闭合类型1
    Public Sub TransformIntOutClose1(ByVal Ps As Collection, _
                                    ByVal RePs As Collection, _
                                    ByRef Objs As Collection, _
                                    ByVal Intflag As Boolean, _
                                    ByVal extendLen As Double)
        ' Objs is cleared first, so a caller gets Nothing back when fewer than two points are
        ' supplied.
        Objs = Nothing
        ' IsInt picks a side from Ps, and Intflag False inverts that choice. The result steers the
        ' start point and the curve order of every corner below.
        Dim IsIns As Boolean = IsInt(Ps)
        If Intflag = False Then
            If IsIns = True Then
                IsIns = False
            Else
                IsIns = True
            End If
        End If
        ' The start point is computed once, before the size check, and the same sPt is passed to
        ' every GetIntOutGraphy call in the loop.
        Dim sPt As PointDouble = GetsPt1(Ps, RePs, IsIns, extendLen)
        Dim Grp, GrpTo As GraphicsBlock
        Dim LenReverse As Double = 0
        Dim LenDirect As Double = 0
        Dim Typ As Long
        Dim GrpBak As GraphicsBlock = Nothing
        Dim BacFirstPt As New PointDouble
        Dim E As UserPoint
        ' The fno of the last Ps point is stamped on every CloseInfo this sub produces.
        Dim Fno As Integer = CType(Ps(Ps.Count), UserPoint).fno

        LenReverse = 0
        LenDirect = 0
        Typ = 0
        GrpBak = Nothing
        BacFirstPt = New PointDouble '闭合指的第二个点和第一个点（最后一个点和第一个点）

        ' Fewer than two points cannot form a segment, so the sub returns with Objs still Nothing.
        If RePs.Count < 2 Then
            Exit Sub
        End If
        Objs = New Collection
        ' Each pass handles the corner at point i: Grp is the arriving segment, offset by
        ' LenReverse, and GrpTo is the leaving segment, offset by LenDirect. The loop starts at 2,
        ' and the last pass joins the final segment to the first one, closing the ring.
        For i As Integer = 2 To RePs.Count
            E = CType(RePs(i), UserPoint)
            ' BacFirstPt carries the current corner point into GetIntOutGraphy.
            BacFirstPt = E.Pt
            '闭合类型2（折线）
            If i = RePs.Count Then
                ' At the last point, the leaving segment wraps round to point 1 to point 2, and
                ' its entity is read from RePs(1).fid. An inner pass instead reads the leaving
                ' segment's entity from the point at its far end.
                Typ = CType(RePs(i), UserPoint).fid
                If Typ = -1 Then
                    Grp = LayerObjectClass.ConstructGraphy(CType(RePs(RePs.Count - 1), UserPoint).Pt, CType(RePs(RePs.Count), UserPoint).Pt)
                    LenReverse = 0
                    LenReverse += extendLen
                Else
                    Grp = MxCadObj.GetGraphyByid(Typ)
                    Dim tmpW As Integer = MxCadObj.GetEntityType(Typ)
                    ' A type of -2 gives zero offset and skips extendLen as well, so the outline
                    ' stays on the segment itself. Any other type uses half of GetPlyByType,
                    ' rounded by CInt, plus extendLen. A ply of 25 gives CInt(12.5) = 12, and with
                    ' extendLen 10 that becomes 22.
                    If tmpW = -2 Then
                        LenReverse = 0
                    Else
                        LenReverse = CInt(GetPlyByType(tmpW) / 2)
                        LenReverse += extendLen
                    End If
                    If TypeOf Grp Is PolyLineBlock Then '折线段
                        Grp = LayerObjectClass.ConstructGraphy(CType(RePs(RePs.Count - 1), UserPoint).Pt, CType(RePs(RePs.Count), UserPoint).Pt)
                    Else
                        Dim Pt1, Pt2 As PointDouble
                        Pt1 = CType(RePs(RePs.Count - 1), UserPoint).Pt
                        Pt2 = CType(RePs(RePs.Count), UserPoint).Pt
                        Dim OPt As PointDouble
                        Dim r, Angle1, Angle2 As Double
                        OPt = ComponentMath.GetOriginPtByMbr(Grp.DblMbr)
                        r = ComponentMath.GetRadiusByMbr(Grp.DblMbr)
                        Angle1 = 0.0
                        Angle2 = 0.0
                        LayerObjectClass.GetBegEndPtAngle(Pt1, Pt2, CType(Grp, ArcBlock), Angle1, Angle2)
                        Grp = LayerObjectClass.ConstructGraphy(OPt, r, Angle1, Angle2)
                    End If
                End If        '第一个不是人在线上的点时处理 得到 GrpDirect 
                Typ = CType(RePs(1), UserPoint).fid
                If Typ = -1 Then       '-1为表示人在线上的特殊符号
                    GrpTo = LayerObjectClass.ConstructGraphy(CType(RePs(1), UserPoint).Pt, CType(RePs(2), UserPoint).Pt)
                    LenDirect = 0
                    LenDirect += extendLen
                Else
                    GrpTo = MxCadObj.GetGraphyByid(Typ)
                    Dim tmpW As Integer = MxCadObj.GetEntityType(Typ)
                    If tmpW = -2 Then
                        LenDirect = 0
                    Else
                        LenDirect = CInt(GetPlyByType(tmpW) / 2)
                        LenDirect += extendLen
                    End If
                    If TypeOf GrpTo Is PolyLineBlock Then '折线段
                        GrpTo = LayerObjectClass.ConstructGraphy(CType(RePs(1), UserPoint).Pt, CType(RePs(2), UserPoint).Pt)
                    Else
                        Dim Pt1, Pt2 As PointDouble
                        Pt1 = CType(RePs(1), UserPoint).Pt
                        Pt2 = CType(RePs(2), UserPoint).Pt
                        Dim OPt As PointDouble
                        Dim r, Angle1, Angle2 As Double
                        OPt = ComponentMath.GetOriginPtByMbr(GrpTo.DblMbr)
                        r = ComponentMath.GetRadiusByMbr(GrpTo.DblMbr)
                        Angle1 = 0.0
                        Angle2 = 0.0
                        LayerObjectClass.GetBegEndPtAngle(Pt1, Pt2, CType(GrpTo, ArcBlock), Angle1, Angle2)
                        GrpTo = LayerObjectClass.ConstructGraphy(OPt, r, Angle1, Angle2)
                    End If
                End If
            Else    '闭合类型1，2之外 普通点
                ' For an inner point, the arriving segment i-1 to i takes its entity from point i,
                ' and the leaving segment i to i+1 takes it from point i+1. Index i+1 stays in
                ' range because i = Count always goes to the other branch.
                Typ = CType(RePs(i), UserPoint).fid
                If Typ = -1 Then
                    Grp = LayerObjectClass.ConstructGraphy(CType(RePs(i - 1), UserPoint).Pt, CType(RePs(i), UserPoint).Pt)
                    LenReverse = 0
                    LenReverse += extendLen
                Else
                    Grp = MxCadObj.GetGraphyByid(Typ)
                    Dim tmpW As Integer = MxCadObj.GetEntityType(Typ)
                    If tmpW = -2 Then
                        LenReverse = 0
                    Else
                        LenReverse = CInt(GetPlyByType(tmpW) / 2)
                        LenReverse += extendLen
                    End If
                    If TypeOf Grp Is PolyLineBlock Then '折线段
                        Grp = LayerObjectClass.ConstructGraphy(CType(RePs(i - 1), UserPoint).Pt, CType(RePs(i), UserPoint).Pt)
                    Else
                        Dim Pt1, Pt2 As PointDouble
                        Pt1 = CType(RePs(i - 1), UserPoint).Pt
                        Pt2 = CType(RePs(i), UserPoint).Pt
                        Dim Angle1 As Double = 0.0, Angle2 As Double = 0.0
                        Dim r As Double
                        Dim OPt As PointDouble
                        OPt = ComponentMath.GetOriginPtByMbr(Grp.DblMbr)
                        r = ComponentMath.GetRadiusByMbr(Grp.DblMbr)
                        LayerObjectClass.GetBegEndPtAngle(Pt1, Pt2, CType(Grp, ArcBlock), Angle1, Angle2)
                        Grp = LayerObjectClass.ConstructGraphy(OPt, r, Angle1, Angle2)
                    End If
                End If        '第一个不是人在线上的点时处理 得到 GrpDirect 
                Typ = CType(RePs(i + 1), UserPoint).fid
                If Typ = -1 Then       '-1为表示人在线上的特殊符号
                    GrpTo = LayerObjectClass.ConstructGraphy(CType(RePs(i), UserPoint).Pt, CType(RePs(i + 1), UserPoint).Pt)
                    LenDirect = 0
                    LenDirect += extendLen
                Else
                    GrpTo = MxCadObj.GetGraphyByid(Typ)
                    Dim tmpW As Integer = MxCadObj.GetEntityType(Typ)
                    If tmpW = -2 Then
                        LenDirect = 0
                    Else
                        LenDirect = CInt(GetPlyByType(tmpW) / 2)
                        LenDirect += extendLen
                    End If
                    If TypeOf GrpTo Is PolyLineBlock Then '折线段
                        GrpTo = LayerObjectClass.ConstructGraphy(CType(RePs(i), UserPoint).Pt, CType(RePs(i + 1), UserPoint).Pt)
                    Else
                        Dim Pt1, Pt2 As PointDouble
                        Pt1 = CType(RePs(i), UserPoint).Pt
                        Pt2 = CType(RePs(i + 1), UserPoint).Pt
                        Dim OPt As PointDouble
                        Dim r, Angle1, Angle2 As Double
                        OPt = ComponentMath.GetOriginPtByMbr(GrpTo.DblMbr)
                        r = ComponentMath.GetRadiusByMbr(GrpTo.DblMbr)
                        Angle1 = 0.0
                        Angle2 = 0.0
                        LayerObjectClass.GetBegEndPtAngle(Pt1, Pt2, CType(GrpTo, ArcBlock), Angle1, Angle2)
                        GrpTo = LayerObjectClass.ConstructGraphy(OPt, r, Angle1, Angle2)
                    End If
                End If
            End If

            '第二个不是人在线上的点时处理 得到GrpTo
            '得到交点
            If IsIns Then
                ' IsIns decides which curve is passed first. Each offset length travels with its
                ' own curve, so the pairing of curve and offset never changes.
                GrpBak = GetIntOutGraphy(sPt, Grp, LenReverse, GrpTo, LenDirect, IsIns, BacFirstPt)
            Else
                GrpBak = GetIntOutGraphy(sPt, GrpTo, LenDirect, Grp, LenReverse, IsIns, BacFirstPt)
            End If
            Dim UserP As UserPoint
            Dim UserInfo As CloseInfo
            ' CloseInfo is filled field by field without New, which relies on it being a
            ' structure. Each Add then stores a copy, so reusing UserInfo for the next piece
            ' leaves earlier entries unchanged.
            UserInfo.fno = Fno
            UserP = CType(RePs.Item(i), UserPoint)
            UserInfo.fid = UserP.fid
            ' A polyline result is split into one straight CloseInfo per vertex pair, so a result
            ' with k vertices adds k - 1 entries under key i.
            If TypeOf GrpBak Is PolyLineBlock Then
                Dim PlyPs() As PointDouble = CType(GrpBak, PolyLineBlock).ps
                For j As Integer = 0 To PlyPs.Length - 2
                    UserInfo.Obj = LayerObjectClass.ConstructGraphy(PlyPs(j), PlyPs(j + 1))
                    ' Each point index gets one sub-collection, created on first use.
                    ' Collection.Add throws on a repeated key, which is why Contains is checked
                    ' before adding.
                    If Objs.Contains(CStr(i)) = False Then
                        Objs.Add(New Collection, CStr(i)) '闭合类型1（无非折线）
                    End If
                    CType(Objs.Item(CStr(i)), Collection).Add(UserInfo)
                Next
            ElseIf TypeOf GrpBak Is UnionBlock Then
                ' A union result adds each member graphic as its own entry. A missing or empty
                ' member list adds nothing and creates no key for this point.
                If CType(GrpBak, UnionBlock).data IsNot Nothing AndAlso _
                   CType(GrpBak, UnionBlock).data.Count > 0 Then
                    For j As Integer = 1 To CType(GrpBak, UnionBlock).data.Count
                        UserInfo.Obj = CType(CType(GrpBak, UnionBlock).data.Item(j), GraphicsBlock)
                        If Objs.Contains(CStr(i)) = False Then
                            Objs.Add(New Collection, CStr(i)) '闭合类型1（无非折线）
                        End If
                        CType(Objs.Item(CStr(i)), Collection).Add(UserInfo)
                    Next
                End If
            Else
                ' Any other result, including Nothing, which matches neither TypeOf test, is
                ' stored as a single entry.
                UserInfo.Obj = GrpBak
                If Objs.Contains(CStr(i)) = False Then
                    Objs.Add(New Collection, CStr(i)) '闭合类型1（无非折线）
                End If
                CType(Objs.Item(CStr(i)), Collection).Add(UserInfo)
            End If

        Next
        '清除不合要求的集合，对最后一个点进行处理
        Dim filtered As Collection = Nothing
        ' FilterYGX builds a new collection from the grouped pieces, and Objs is replaced by it,
        ' so the caller receives only what the filter keeps.
        FilterYGX(Objs, filtered)
        Objs = filtered
    End Sub

#End Region
End Class
