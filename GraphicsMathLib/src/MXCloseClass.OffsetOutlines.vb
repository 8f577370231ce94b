' Builds offset outline pieces around a closed chain of points, one corner at a time. For each
' point from the second onward, the code rebuilds the segment arriving at that point and the
' segment leaving it. Each segment becomes a straight line or an arc cut from a drawing entity
' looked up by id, and each gets an offset distance. The pair goes to GetIntOutGraphy with one
' shared reference point. The pieces it returns are flattened and grouped under the corner's
' index, and FilterYGX turns the group into the collection returned through Objs. Two variants
' differ in where the reference point and the offsets come from, and a third entry point runs the
' first variant with no extra extension.
Imports System.Math
Imports CADLib.CADLib
Imports MXCADLib.MXCADLib
Imports GraphicsMathLib.ComponentMath
Partial Public Class MXCloseClass
#Region "单线生圆弧，交点剪切"
    ''' <summary>
    ''' Ps feeds IsInt and GetsPt2, and RePs holds the corner points. A UserPoint's fid names the
    ''' entity for the segment that ends at that point, or is -1 for none. The closing corner is the
    ''' one exception, since it reads the first segment's fid from RePs(1).
    ''' </summary>
    Public Sub TransformIntOutClose2(ByVal Ps As Collection, ByVal RePs As Collection, ByRef Objs As Collection, ByVal Intflag As Boolean, ByVal extendLen As Double)
        ' Cleared first so that the early exit below hands back Nothing rather than whatever
        ' collection the caller passed in.
        Objs = Nothing
        Dim LinkPOut As CadLib.PointDouble
        Dim Leng1 As Double, Leng2 As Double
        Dim IDa As Long = 0
        Dim Obj1 As CadLib.GraphicsBlock = Nothing
        Dim Obj2 As CadLib.GraphicsBlock = Nothing
        Dim pto As CadLib.PointDouble
        Dim Obj As CadLib.GraphicsBlock = Nothing
        Dim IntPoint As Boolean = False
        IntPoint = IsInt(Ps)
        ' Intflag = True keeps the side IsInt reports and False inverts it. IntPoint then steers
        ' both the reference point and which segment goes first to GetIntOutGraphy.
        If Intflag = False Then
            If IntPoint = True Then IntPoint = False Else IntPoint = True
        End If
        ' The reference point is computed once and shared by every corner. It is computed before
        ' the count check, so GetsPt2 still runs when RePs is too short.
        LinkPOut = GetsPt2(Ps, RePs, IntPoint, extendLen)
        ' With fewer than two points there is no segment, so Objs stays Nothing and FilterYGX is
        ' not called.
        If RePs.Count < 2 Then Exit Sub
        Objs = New Collection
        ' Corner Ia pairs segment Ia-1 -> Ia with segment Ia -> Ia+1, and it starts at 2 because
        ' point 1 has no incoming segment. With four points, Ia=2 pairs 1-2 with 2-3, Ia=3 pairs
        ' 2-3 with 3-4, and Ia=4 wraps around.
        For Ia = 2 To RePs.Count
            ' The corner point itself, passed to GetIntOutGraphy for this corner.
            pto = CType(RePs(Ia), UserPoint).Pt
            Dim OutData As CloseInfo
            ' The last corner has no point Ia+1, so its outgoing segment wraps to the first
            ' segment RePs(1) -> RePs(2), which closes the outline.
            If Ia = RePs.Count Then
                IDa = CType(RePs(Ia), UserPoint).fid
                ' A fid of -1 means no entity. The segment is a plain line between the two points,
                ' and its offset is just extendLen.
                If IDa = -1 Then
                    Obj1 = LayerObjectClass.ConstructGraphy(CType(RePs(RePs.Count - 1), UserPoint).Pt, CType(RePs(RePs.Count), UserPoint).Pt)
                    Leng1 = 0
                    Leng1 += extendLen
                Else
                    Obj1 = MxCadObj.GetGraphyByid(IDa)
                    Dim Ty As Integer = MxCadObj.GetEntityType(IDa)
                    ' Type -2 gives a zero offset, and unlike every other branch it does not add
                    ' extendLen.
                    If Ty = -2 Then
                        Leng1 = 0
                    Else
                        ' Ty/10 is a Double rounded by CInt, and the looked-up value is halved and
                        ' rounded again. CInt rounds halves to even, so Ty=25 gives 2.5 -> 2,
                        ' Ty=35 gives 3.5 -> 4, and a looked-up 5 gives 2.5 -> 2 before extendLen
                        ' is added.
                        Leng1 = CInt(GetPlyByType(CInt(Ty / 10)) / 2)
                        Leng1 += extendLen
                    End If
                    ' Only the piece between the two corner points matters, so a polyline entity
                    ' is replaced by a straight line from RePs(Count-1) to RePs(Count).
                    If TypeOf Obj1 Is CadLib.PolyLineBlock Then
                        Obj1 = LayerObjectClass.ConstructGraphy(CType(RePs(RePs.Count - 1), UserPoint).Pt, CType(RePs(RePs.Count), UserPoint).Pt)
                    Else
                        ' Any entity other than a polyline is handled as an arc, and the CType to
                        ' ArcBlock below requires it to be one. The centre and radius are taken
                        ' from its bounding rectangle. GetBegEndPtAngle turns BegP and EndP into
                        ' angles on that arc, so the rebuilt arc spans only this segment.
                        Dim BegP As CadLib.PointDouble
                        BegP = CType(RePs(RePs.Count - 1), UserPoint).Pt
                        Dim EndP As CadLib.PointDouble
                        EndP = CType(RePs(RePs.Count), UserPoint).Pt
                        Dim CenP As CadLib.PointDouble
                        CenP = GetOriginPtByMbr(Obj1.DblMbr)
                        Dim R As Double = GetRadiusByMbr(Obj1.DblMbr)
                        Dim BegA As Double = 0
                        Dim EndA As Double = 0
                        LayerObjectClass.GetBegEndPtAngle(BegP, EndP, CType(Obj1, CadLib.ArcBlock), BegA, EndA)
                        Obj1 = LayerObjectClass.ConstructGraphy(CenP, R, BegA, EndA)
                    End If
                End If
                '能不能得到第一个实体的端点，并通过端点和两边实体的端点连线，然后再和另一个实体进行比较，看看是否相近，相近的情况下采用这个端点做标记
                IDa = CType(RePs(1), UserPoint).fid
                ' Same rules for the wrapped outgoing segment RePs(1) -> RePs(2). Its entity comes
                ' from the fid of RePs(1), whereas the general branch takes the outgoing fid from
                ' the segment's end point.
                If IDa = -1 Then
                    Obj2 = LayerObjectClass.ConstructGraphy(CType(RePs(1), UserPoint).Pt, CType(RePs(2), UserPoint).Pt)
                    Leng2 = 0
                    Leng2 += extendLen
                Else
                    Obj2 = MxCadObj.GetGraphyByid(IDa)
                    Dim Ty As Integer = MxCadObj.GetEntityType(IDa)
                    If Ty = -2 Then
                        Leng2 = 0
                    Else
                        Leng2 = CInt(GetPlyByType(CInt(Ty / 10)) / 2)
                        Leng2 += extendLen
                    End If
                    If TypeOf Obj2 Is CadLib.PolyLineBlock Then
                        Obj2 = LayerObjectClass.ConstructGraphy(CType(RePs(1), UserPoint).Pt, CType(RePs(2), UserPoint).Pt)
                    Else
                        Dim BegP As CadLib.PointDouble
                        BegP = CType(RePs(1), UserPoint).Pt
                        Dim EndP As CadLib.PointDouble
                        EndP = CType(RePs(2), UserPoint).Pt
                        Dim CenP As CadLib.PointDouble
                        CenP = GetOriginPtByMbr(Obj2.DblMbr)
                        Dim R As Double = GetRadiusByMbr(Obj2.DblMbr)
                        Dim BegA As Double = 0
                        Dim EndA As Double = 0
                        LayerObjectClass.GetBegEndPtAngle(BegP, EndP, CType(Obj2, CadLib.ArcBlock), BegA, EndA)
                        Obj2 = LayerObjectClass.ConstructGraphy(CenP, R, BegA, EndA)
                    End If
                End If
            Else
                ' Incoming segment RePs(Ia-1) -> RePs(Ia), identified by the fid of RePs(Ia) and
                ' built by the same rules as above.
                IDa = CType(RePs(Ia), UserPoint).fid
                If IDa = -1 Then
                    Obj1 = LayerObjectClass.ConstructGraphy(CType(RePs(Ia - 1), UserPoint).Pt, CType(RePs(Ia), UserPoint).Pt)
                    Leng1 = 0
                    Leng1 += extendLen
                Else
                    Obj1 = MxCadObj.GetGraphyByid(IDa)
                    Dim Ty As Integer = MxCadObj.GetEntityType(IDa)
                    If Ty = -2 Then
                        Leng1 = 0
                    Else
                        Leng1 = CInt(GetPlyByType(CInt(Ty / 10)) / 2)
                        Leng1 += extendLen
                    End If
                    If TypeOf Obj1 Is CadLib.PolyLineBlock Then
                        Obj1 = LayerObjectClass.ConstructGraphy(CType(RePs(Ia - 1), UserPoint).Pt, CType(RePs(Ia), UserPoint).Pt)
                    Else
                        Dim BegP As CadLib.PointDouble
                        BegP = CType(RePs(Ia - 1), UserPoint).Pt
                        Dim EndP As CadLib.PointDouble
                        EndP = CType(RePs(Ia), UserPoint).Pt
                        Dim BegA As Double = 0
                        Dim EndA As Double = 0
                        Dim CenP As CadLib.PointDouble
                        CenP = GetOriginPtByMbr(Obj1.DblMbr)
                        Dim R As Double = GetRadiusByMbr(Obj1.DblMbr)
                        LayerObjectClass.GetBegEndPtAngle(BegP, EndP, CType(Obj1, CadLib.ArcBlock), BegA, EndA)
                        Obj1 = LayerObjectClass.ConstructGraphy(CenP, R, BegA, EndA)
                    End If
                End If
                ' Outgoing segment RePs(Ia) -> RePs(Ia+1), identified by the fid of RePs(Ia+1),
                ' the point where that segment ends.
                IDa = CType(RePs(Ia + 1), UserPoint).fid
                If IDa = -1 Then
                    Obj2 = LayerObjectClass.ConstructGraphy(CType(RePs(Ia), UserPoint).Pt, CType(RePs(Ia + 1), UserPoint).Pt)
                    Leng2 = 0
                    Leng2 += extendLen
                Else
                    Obj2 = MxCadObj.GetGraphyByid(IDa)
                    Dim Ty As Integer = MxCadObj.GetEntityType(IDa)
                    If Ty = -2 Then
                        Leng2 = 0
                    Else
                        Leng2 = CInt(GetPlyByType(CInt(Ty / 10)) / 2)
                        Leng2 += extendLen
                    End If
                    If TypeOf Obj2 Is CadLib.PolyLineBlock Then
                        Obj2 = LayerObjectClass.ConstructGraphy(CType(RePs(Ia), UserPoint).Pt, CType(RePs(Ia + 1), UserPoint).Pt)
                    Else
                        Dim BegP As CadLib.PointDouble
                        BegP = CType(RePs(Ia), UserPoint).Pt
                        Dim EndP As CadLib.PointDouble
                        EndP = CType(RePs(Ia + 1), UserPoint).Pt
                        Dim CenP As CadLib.PointDouble
                        CenP = GetOriginPtByMbr(Obj2.DblMbr)
                        Dim R As Double = GetRadiusByMbr(Obj2.DblMbr)
                        Dim BegA As Double = 0
                        Dim EndA As Double = 0
                        LayerObjectClass.GetBegEndPtAngle(BegP, EndP, CType(Obj2, CadLib.ArcBlock), BegA, EndA)
                        Obj2 = LayerObjectClass.ConstructGraphy(CenP, R, BegA, EndA)
                    End If
                End If
            End If
            ' When IntPoint is True the incoming segment goes first. Otherwise the two segments
            ' are swapped together with their offsets, so each offset stays with its own segment.
            If IntPoint = True Then
                Obj = GetIntOutGraphy(LinkPOut, Obj1, Leng1, Obj2, Leng2, IntPoint, pto)
            Else
                Obj = GetIntOutGraphy(LinkPOut, Obj2, Leng2, Obj1, Leng1, IntPoint, pto)
            End If
            ' Every piece from this corner carries the fid of the corner point, which is the
            ' entity of its incoming segment.
            OutData.fid = CType(RePs(Ia), UserPoint).fid
            ' A polyline result is split into single lines between consecutive vertices. With
            ' fewer than two vertices the loop body never runs and the corner adds nothing.
            If TypeOf Obj Is CadLib.PolyLineBlock Then
                Dim PolyBlock As CadLib.PolyLineBlock = CType(Obj, CadLib.PolyLineBlock)
                Dim VPs() As CadLib.PointDouble = PolyBlock.ps
                For Ibj = 0 To VPs.Length - 2
                    Dim Img As CadLib.GraphicsBlock = LayerObjectClass.ConstructGraphy(VPs(Ibj), VPs(Ibj + 1))
                    OutData.Obj = Img
                    ' Each corner's pieces sit in a sub-collection keyed by the corner index as a
                    ' string, created on first use. A corner that yields nothing therefore has no
                    ' key in Objs.
                    If Not Objs.Contains(CStr(Ia)) Then
                        Objs.Add(New Collection, CStr(Ia))
                    End If
                    CType(Objs(CStr(Ia)), Collection).Add(OutData)
                Next
            ElseIf TypeOf Obj Is CadLib.UnionBlock Then
                Dim UionBlock As CadLib.UnionBlock = CType(Obj, CadLib.UnionBlock)
                ' A union that is Nothing or empty contributes nothing for this corner, and each
                ' member of a non-empty union becomes its own piece.
                If Not UionBlock.data Is Nothing AndAlso UionBlock.data.Count > 0 Then
                    For Ibj = 1 To UionBlock.data.Count
                        OutData.Obj = CType(UionBlock.data.Item(Ibj), CadLib.GraphicsBlock)
                        If Not Objs.Contains(CStr(Ia)) Then
                            Objs.Add(New Collection, CStr(Ia))
                        End If
                        CType(Objs(CStr(Ia)), Collection).Add(OutData)
                    Next
                End If
            Else
                ' Any other result, such as a single line or arc, is stored as one piece.
                OutData.Obj = Obj
                If Not Objs.Contains(CStr(Ia)) Then
                    Objs.Add(New Collection, CStr(Ia))
                End If
                CType(Objs(CStr(Ia)), Collection).Add(OutData)
            End If
        Next
        Dim reObjs As Collection = Nothing
        ' The grouped pieces pass through FilterYGX, and its output, not the raw grouping, is what
        ' the caller receives.
        FilterYGX(Objs, reObjs)
        Objs = reObjs
    End Sub
    '有一个数组里没有值的所引的情况。
    Public Sub TransformIntOutClose1WithWith(ByVal Ps As Collection, ByVal RePs As Collection, ByRef Objs As Collection, ByVal Intflag As Boolean, ByVal extendLen As Double)
        ' Runs the same corner walk as TransformIntOutClose2 with three differences. The reference
        ' point comes from GetWidthsPt1, offsets come from a width stored on each entity, and
        ' every piece is also tagged with an fno.
        Objs = Nothing
        Dim LinkPOut As CadLib.PointDouble
        Dim Leng1 As Double, Leng2 As Double
        Dim IDa As Integer = 0
        Dim Obj1 As CadLib.GraphicsBlock = Nothing
        Dim Obj2 As CadLib.GraphicsBlock = Nothing
        Dim pto As CadLib.PointDouble
        Dim Obj As CadLib.GraphicsBlock = Nothing
        Dim IntPoint As Boolean = False
        IntPoint = IsInt(Ps)
        If Intflag = False Then
            If IntPoint = True Then IntPoint = False Else IntPoint = True
        End If
        ' Reference point for this variant, computed with the same side flag and extension and
        ' likewise before the count check.
        LinkPOut = GetWidthsPt1(Ps, RePs, IntPoint, extendLen)
        ' Read before the count check, so Ps must hold at least one item, since a Collection has
        ' no item 0.
        Dim FNo As Integer = CType(Ps(Ps.Count), UserPoint).fno '这里必须统一
        If RePs.Count < 2 Then Exit Sub
        Objs = New Collection
        For Ia = 2 To RePs.Count
            pto = CType(RePs(Ia), UserPoint).Pt
            Dim OutData As CloseInfo
            If Ia = RePs.Count Then
                IDa = CInt(CType(RePs(Ia), UserPoint).fid)
                If IDa = -1 Then
                    Obj1 = LayerObjectClass.ConstructGraphy(CType(RePs(RePs.Count - 1), UserPoint).Pt, CType(RePs(RePs.Count), UserPoint).Pt)
                    Leng1 = 0
                    Leng1 += extendLen
                Else
                    Obj1 = MxCadObj.GetGraphyByid(IDa)
                    Dim Ty As Integer = MxCadObj.GetEntityType(IDa)
                    If Ty = -2 Then
                        Leng1 = 0
                    Else
                        ' The offset is half the width stored under kLineWithToExt, unrounded. A
                        ' missing or non-numeric value counts as zero width and leaves only
                        ' extendLen. For example, "12.5" gives 6.25 plus extendLen.
                        Dim s1 As String = MxCadObj.GetEntityProperty(IDa, ALLARIA.OpenFlag.XdataKeyValue.kLineWithToExt, 1)
                        Leng1 = 0
                        If Not s1 Is Nothing AndAlso IsNumeric(s1) Then
                            Leng1 = CDbl(s1) / 2
                        End If
                        Leng1 += extendLen
                    End If
                    If TypeOf Obj1 Is CadLib.PolyLineBlock Then
                        Obj1 = LayerObjectClass.ConstructGraphy(CType(RePs(RePs.Count - 1), UserPoint).Pt, CType(RePs(RePs.Count), UserPoint).Pt)
                    Else
                        Dim BegP As CadLib.PointDouble
                        BegP = CType(RePs(RePs.Count - 1), UserPoint).Pt
                        Dim EndP As CadLib.PointDouble
                        EndP = CType(RePs(RePs.Count), UserPoint).Pt
                        Dim CenP As CadLib.PointDouble
                        CenP = GetOriginPtByMbr(Obj1.DblMbr)
                        Dim R As Double = GetRadiusByMbr(Obj1.DblMbr)
                        Dim BegA As Double = 0
                        Dim EndA As Double = 0
                        LayerObjectClass.GetBegEndPtAngle(BegP, EndP, CType(Obj1, CadLib.ArcBlock), BegA, EndA)
                        Obj1 = LayerObjectClass.ConstructGraphy(CenP, R, BegA, EndA)
                    End If
                End If
                '能不能得到第一个实体的端点，并通过端点和两边实体的端点连线，然后再和另一个实体进行比较，看看是否相近，相近的情况下采用这个端点做标记
                IDa = CInt(CType(RePs(1), UserPoint).fid)
                If IDa = -1 Then
                    Obj2 = LayerObjectClass.ConstructGraphy(CType(RePs(1), UserPoint).Pt, CType(RePs(2), UserPoint).Pt)
                    Leng2 = 0
                    Leng2 += extendLen
                Else
                    Obj2 = MxCadObj.GetGraphyByid(IDa)
                    Dim Ty As Integer = MxCadObj.GetEntityType(IDa)
                    If Ty = -2 Then
                        Leng2 = 0
                    Else
                        ' Same width rule for the wrapped first segment, whose entity comes from
                        ' the fid of RePs(1).
                        Dim s1 As String = MxCadObj.GetEntityProperty(IDa, ALLARIA.OpenFlag.XdataKeyValue.kLineWithToExt, 1)
                        Leng2 = 0
                        If Not s1 Is Nothing AndAlso IsNumeric(s1) Then
                            Leng2 = CDbl(s1) / 2
                        End If
                        Leng2 += extendLen
                    End If
                    If TypeOf Obj2 Is CadLib.PolyLineBlock Then
                        Obj2 = LayerObjectClass.ConstructGraphy(CType(RePs(1), UserPoint).Pt, CType(RePs(2), UserPoint).Pt)
                    Else
                        Dim BegP As CadLib.PointDouble
                        BegP = CType(RePs(1), UserPoint).Pt
                        Dim EndP As CadLib.PointDouble
                        EndP = CType(RePs(2), UserPoint).Pt
                        Dim CenP As CadLib.PointDouble
                        CenP = GetOriginPtByMbr(Obj2.DblMbr)
                        Dim R As Double = GetRadiusByMbr(Obj2.DblMbr)
                        Dim BegA As Double = 0
                        Dim EndA As Double = 0
                        LayerObjectClass.GetBegEndPtAngle(BegP, EndP, CType(Obj2, CadLib.ArcBlock), BegA, EndA)
                        Obj2 = LayerObjectClass.ConstructGraphy(CenP, R, BegA, EndA)
                    End If
                End If
            Else
                IDa = CInt(CType(RePs(Ia), UserPoint).fid)
                If IDa = -1 Then
                    Obj1 = LayerObjectClass.ConstructGraphy(CType(RePs(Ia - 1), UserPoint).Pt, CType(RePs(Ia), UserPoint).Pt)
                    Leng1 = 0
                    Leng1 += extendLen
                Else
                    Obj1 = MxCadObj.GetGraphyByid(IDa)
                    Dim Ty As Integer = MxCadObj.GetEntityType(IDa)
                    If Ty = -2 Then
                        Leng1 = 0
                    Else
                        ' Same width rule for the incoming segment of a general corner.
                        Dim s1 As String = MxCadObj.GetEntityProperty(IDa, ALLARIA.OpenFlag.XdataKeyValue.kLineWithToExt, 1)
                        Leng1 = 0
                        If Not s1 Is Nothing AndAlso IsNumeric(s1) Then
                            Leng1 = CDbl(s1) / 2
                        End If
                        Leng1 += extendLen
                    End If
                    If TypeOf Obj1 Is CadLib.PolyLineBlock Then
                        Obj1 = LayerObjectClass.ConstructGraphy(CType(RePs(Ia - 1), UserPoint).Pt, CType(RePs(Ia), UserPoint).Pt)
                    Else
                        Dim BegP As CadLib.PointDouble
                        BegP = CType(RePs(Ia - 1), UserPoint).Pt
                        Dim EndP As CadLib.PointDouble
                        EndP = CType(RePs(Ia), UserPoint).Pt
                        Dim BegA As Double = 0
                        Dim EndA As Double = 0
                        Dim cenP As CadLib.PointDouble = GetOriginPtByMbr(Obj1.DblMbr)
                        Dim r As Double = GetRadiusByMbr(Obj1.DblMbr)
                        LayerObjectClass.GetBegEndPtAngle(BegP, EndP, CType(Obj1, CadLib.ArcBlock), BegA, EndA)
                        Obj1 = LayerObjectClass.ConstructGraphy(cenP, r, BegA, EndA)
                    End If
                End If
                IDa = CInt(CType(RePs(Ia + 1), UserPoint).fid)
                If IDa = -1 Then
                    Obj2 = LayerObjectClass.ConstructGraphy(CType(RePs(Ia), UserPoint).Pt, CType(RePs(Ia + 1), UserPoint).Pt)
                    Leng2 = 0
                    Leng2 += extendLen
                Else
                    Obj2 = MxCadObj.GetGraphyByid(IDa)
                    Dim Ty As Integer = MxCadObj.GetEntityType(IDa)
                    If Ty = -2 Then
                        Leng2 = 0
                    Else
                        ' Same width rule for the outgoing segment, identified by the fid of
                        ' RePs(Ia+1).
                        Dim s1 As String = MxCadObj.GetEntityProperty(IDa, ALLARIA.OpenFlag.XdataKeyValue.kLineWithToExt, 1)
                        Leng2 = 0
                        If Not s1 Is Nothing AndAlso IsNumeric(s1) Then
                            Leng2 = CDbl(s1) / 2
                        End If
                        Leng2 += extendLen
                    End If
                    If TypeOf Obj2 Is CadLib.PolyLineBlock Then
                        Obj2 = LayerObjectClass.ConstructGraphy(CType(RePs(Ia), UserPoint).Pt, CType(RePs(Ia + 1), UserPoint).Pt)
                    Else
                        Dim BegP As CadLib.PointDouble
                        BegP = CType(RePs(Ia), UserPoint).Pt
                        Dim EndP As CadLib.PointDouble
                        EndP = CType(RePs(Ia + 1), UserPoint).Pt
                        Dim CenP As CadLib.PointDouble
                        CenP = GetOriginPtByMbr(Obj2.DblMbr)
                        Dim R As Double = GetRadiusByMbr(Obj2.DblMbr)
                        Dim BegA As Double = 0
                        Dim EndA As Double = 0
                        LayerObjectClass.GetBegEndPtAngle(BegP, EndP, CType(Obj2, CadLib.ArcBlock), BegA, EndA)
                        Obj2 = LayerObjectClass.ConstructGraphy(CenP, R, BegA, EndA)
                    End If
                End If
            End If
            '传上宽度，一个偏移一个不偏移
            If IntPoint = True Then
                Obj = GetIntOutGraphy(LinkPOut, Obj1, Leng1, Obj2, Leng2, IntPoint, pto)
            Else
                Obj = GetIntOutGraphy(LinkPOut, Obj2, Leng2, Obj1, Leng1, IntPoint, pto)
            End If
            ' Every piece from every corner gets the same fno, taken from the last point of Ps,
            ' while fid changes per corner.
            OutData.fno = FNo
            OutData.fid = CType(RePs(Ia), UserPoint).fid
            ' Pieces are flattened and grouped exactly as in TransformIntOutClose2, keyed by
            ' corner index.
            If TypeOf Obj Is CadLib.PolyLineBlock Then
                Dim PolyBlock As CadLib.PolyLineBlock = CType(Obj, CadLib.PolyLineBlock)
                Dim VPs() As CadLib.PointDouble = PolyBlock.ps
                For Ibj = 0 To VPs.Length - 2
                    Dim Img As CadLib.GraphicsBlock = LayerObjectClass.ConstructGraphy(VPs(Ibj), VPs(Ibj + 1))
                    OutData.Obj = Img
                    If Not Objs.Contains(CStr(Ia)) Then
                        Objs.Add(New Collection, CStr(Ia))
                    End If
                    CType(Objs(CStr(Ia)), Collection).Add(OutData)
                Next
            ElseIf TypeOf Obj Is CadLib.UnionBlock Then
                Dim UionBlock As CadLib.UnionBlock = CType(Obj, CadLib.UnionBlock)
                If Not UionBlock.data Is Nothing AndAlso UionBlock.data.Count > 0 Then
                    For Ibj = 1 To UionBlock.data.Count
                        OutData.Obj = CType(UionBlock.data.Item(Ibj), CadLib.GraphicsBlock)
                        If Not Objs.Contains(CStr(Ia)) Then
                            Objs.Add(New Collection, CStr(Ia))
                        End If
                        CType(Objs(CStr(Ia)), Collection).Add(OutData)
                    Next
                End If
            Else
                OutData.Obj = Obj
                If Not Objs.Contains(CStr(Ia)) Then
                    Objs.Add(New Collection, CStr(Ia))
                End If
                CType(Objs(CStr(Ia)), Collection).Add(OutData)
            End If
        Next
        Dim reObjs As Collection = Nothing
        ' As in the first variant, the filtered collection replaces the grouping before returning.
        FilterYGX(Objs, reObjs)
        Objs = reObjs
    End Sub
    Public Sub TransformIntOutClose(ByVal Ps As Collection, ByVal RePs As Collection, ByRef Objs As Collection, ByVal Intflag As Boolean)
        ' Passes an extendLen of 0, so segments with fid -1 get no offset and entity offsets come
        ' only from the type lookup.
        TransformIntOutClose2(Ps, RePs, Objs, Intflag, 0.0)
    End Sub
#End Region
End Class
