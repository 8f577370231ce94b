' Works out corner geometry for land-parcel boundaries made of polylines, lines and arcs held in
' an MXCadDrawClass drawing. GetPLCount and FindPLPt walk the point network kept in AllPs and
' LinkPsAngle, so those fields must be filled before either is called; they report, branch by
' branch, how many reached points belong to a given point list. IsInt and the two IsInt2 overloads
' decide where a corner lies relative to a region by testing a probe point with
' GraphicsPath.IsVisible. IsInt, GetsPt1 and GetsPt2 share one pattern: each segment is rebuilt as
' a straight line, or as an arc when its fid names a non-polyline entity, and then
' LayerObjectClass intersects neighbouring segments.
Imports System.Drawing.Drawing2D
Imports CadLib.ComponentMath
Imports MxDrawXLib
Imports GraphicsMathLib.LayerObjectClass

Partial Public Class MXCloseClass
    '修模,功能种类：1.用地拆分，界址线极小角度的处理，用户选择一个或者多个多段线（面，线），判断起点，与连接的线在2度线距内
    '情况，小于0.5度的将其修改至0.5度,多个多段线构成的图形不允许有重叠部分.
    Dim AllPs As ArrayList
    Dim DataPsCol As Collection '包含所有点以及连接线
    ''' <summary>
    ''' Indexed in step with AllPs: callers find a point's slot with AllPsIndexOf(AllPs, pt), and
    ''' each item is an Angle whose LinePs1 and LinePs2 hold the two ends of one connected line.
    ''' </summary>
    Dim LinkPsAngle() As Collection '所有点连接的线的集合（点素引，角度集合）
    Dim BackPs()As Collection '反向点集合，用于中断，成片边界点
    Dim ReBackPs()As Collection '将反向点集合按照一定条件重新生成
    Dim PZXPs() As Data
    Dim IsCheck As Boolean = False
    ''' <summary>
    ''' Set once by the constructor; it resolves a UserPoint fid to its drawing entity and entity
    ''' type, and IsInt also passes it to PsTransPath.
    ''' </summary>
    Dim MxCadObj As MXCadDrawClass.MXCadDrawClass
    Dim MaxIndex As Integer = 0

    Public Sub New(MxCadObj As MXCadDrawClass.MXCadDrawClass)
        Me.MxCadObj = MxCadObj
    End Sub

    ''' <summary>
    '''获取子点的下一个（当为二相遇点时）
    ''' </summary>
    ''' <param name="ParentPt"></param>
    ''' <param name="fno"></param>
    ''' <param name="PlPs"></param>
    ''' <param name="PLCol">PL线点的下一个点数</param>
    ''' <remarks></remarks>
    Sub GetPLCount(ParentPt As PointDouble, fno As Integer, ByVal PlPs As ArrayList, ByRef PLCol As Collection)
        ' The result comes back through PLCol. When PlPs is empty the sub exits before PLCol is
        ' replaced, so the caller's collection is left as it was.
        Dim rIndex As Integer
        If PlPs.Count = 0 Then Exit Sub
        PLCol = New Collection
        ' ParentPt must already be in AllPs, because its index selects the line collection in
        ' LinkPsAngle; only the first connected line is followed from here.
        Dim PtIndex As Integer = AllPsIndexOf(AllPs, ParentPt)
        Dim Angle As Angle = LinkPsAngle(PtIndex).Item(1)
        Dim childPt As PointDouble = New PointDouble
        If IsSamePoint(Angle.LinePs1.Pt, ParentPt) Then
            childPt = Angle.LinePs2.Pt
        Else
            childPt = Angle.LinePs1.Pt
        End If
        ' FindPLPt appends the records for deeper branches first, so the entry for this top-level
        ' parent–child pair ends up last in PLCol.
        rIndex = FindPLPt(ParentPt, childPt, PlPs, PLCol)
        Dim PLI As PLInfo
        PLI.ParentPt = ParentPt
        PLI.childPt = childPt
        PLI.plcount = rIndex
        PLCol.Add(PLI)
    End Sub

    ''' <summary>
    ''' Recursively walks the network away from ParentPt through childPt and returns how many
    ''' reached points are in plPs, adding a PLInfo record for each counted branch. Example: on a
    ''' chain P–C–D with C and D both in plPs and IsFindNextPt false for D, the line C–P is skipped
    ''' and C–D adds the record (C, D, 1). The result is 1 for D plus 1 for C, giving 2.
    ''' </summary>
    Private Function FindPLPt(ParentPt As PointDouble, childPt As PointDouble, ByVal plPs As ArrayList, ByRef PLCol As Collection) As Integer
        Dim CRIndex As Integer = 0
        Dim AllPsIndex As Integer = AllPsIndexOf(AllPs, childPt)
        Dim cIndex As Integer = 0
        Dim Index As Integer = 0
        Dim Angle As Angle = New Angle
        ' A child that is not in AllPs has no linked lines, so it contributes 0.
        If AllPsIndex = -1 Then Return cIndex
        For tIndex As Integer = 1 To LinkPsAngle(AllPsIndex).Count
            Angle = LinkPsAngle(AllPsIndex).Item(tIndex)
            Dim preChildPt As New PointDouble
            ' Only the line leading back to ParentPt is skipped; every other line at childPt
            ' yields its far end as the next point.
            If IsSamePoint(Angle.LinePs1.Pt, childPt) Then
                '取得子点对侧的点
                If IsSamePoint(Angle.LinePs2.Pt, ParentPt) Then
                    Continue For
                Else
                    preChildPt = Angle.LinePs2.Pt
                End If
            Else
                If IsSamePoint(Angle.LinePs1.Pt, ParentPt) Then
                    Continue For
                Else
                    preChildPt = Angle.LinePs1.Pt
                End If
            End If
            Dim tIndex1 As Integer = AllPsIndexOf(AllPs, preChildPt) 'AllPs内的RePs对侧点编号
            Index = AllPsIndexOf(plPs, preChildPt) 'PlPs里的子点下一个点对侧点
            ' CRIndex is 1 when the far end is in plPs and 0 otherwise.
            If Index = -1 Then
                CRIndex = 0
            Else
                CRIndex = 1
            End If
            ' When IsFindNextPt accepts the far end's AllPs index, the walk continues from that
            ' point, and the branch's returned count is recorded and added. Otherwise the far end
            ' counts only itself and is recorded only when it is in plPs.
            If IsFindNextPt(tIndex1) Then
                Dim Cpos As Integer = FindPLPt(childPt, preChildPt, plPs, PLCol)
                Dim PLI As New PLInfo
                PLI.ParentPt = childPt
                PLI.childPt = preChildPt
                PLI.plcount = Cpos
                PLCol.Add(PLI)
                cIndex = cIndex + Cpos
            Else
                If CRIndex = 1 Then
                    Dim PLI As New PLInfo
                    PLI.ParentPt = childPt
                    PLI.childPt = preChildPt
                    PLI.plcount = 1
                    PLCol.Add(PLI)
                End If
                cIndex = cIndex + CRIndex
            End If
        Next
        ' The child point itself counts once more when it is in plPs, on top of the totals from
        ' its branches.
        Index = AllPsIndexOf(plPs, childPt)
        If Index = -1 Then
            CRIndex = 0
        Else
            CRIndex = 1
        End If
        Return cIndex + CRIndex
    End Function
    ''' <summary>
    ''' Walks every three consecutive UserPoints, so fewer than three points give False. For each
    ''' triple it intersects the segment into the middle point with the segment out of it and tests
    ''' that point against the region built from ps. It returns False as soon as a triple's forward
    ''' point falls outside while the reversed point falls inside; otherwise the result is True when
    ''' any forward point lay inside, else False.
    ''' </summary>
    Function IsInt(ps As Collection) As Boolean
        '判断3点是否相交,传入点集合
        Dim resultPath As GraphicsPath = Nothing
        PsTransPath(MxCadObj, ps, resultPath)
        ' The Using block disposes the path when the loop ends or returns.
        Using resultPath
        For tcount As Integer = 1 To ps.Count - 2
            Dim Gra As GraphicsBlock = Nothing
            Dim Gra1 As GraphicsBlock = Nothing
            Dim PlyType As Integer
            Dim GraRec As GraphyRec = New GraphyRec
            ' The fid of a segment's end point picks its source entity; -1 means no entity, so a
            ' straight segment between the two points is used.
            Dim Fid As Long = CType(ps(tcount + 1), UserPoint).fid
            If Fid = -1 Then
                Gra = LayerObjectClass.ConstructGraphy(CType(ps.Item(tcount), UserPoint).Pt, CType(ps.Item(tcount + 1), UserPoint).Pt)
            Else
                Gra = MxCadObj.GetGraphyByid(Fid)
                ' A polyline piece is rebuilt as the straight chord between the two points. Any
                ' other entity is treated as an arc, with centre and radius taken from its
                ' bounding rectangle and angles matched to the two points by GetBegEndPtAngle.
                If TypeOf Gra Is PolyLineBlock Then
                    Gra = LayerObjectClass.ConstructGraphy(CType(ps.Item(tcount), UserPoint).Pt, CType(ps.Item(tcount + 1), UserPoint).Pt)
                Else
                    Dim StartPt As PointDouble = CType(ps.Item(tcount), UserPoint).Pt
                    Dim EndPt As PointDouble = CType(ps.Item(tcount + 1), UserPoint).Pt
                    Dim CenPt As PointDouble = GetOriginPtByMbr(Gra.DblMbr)
                    Dim Radius As Double = GetRadiusByMbr(Gra.DblMbr)
                    Dim BeginAngle As Double = 0
                    Dim EndAngle1 As Double = 0
                    GetBegEndPtAngle(StartPt, EndPt, CType(Gra, ArcBlock), BeginAngle, EndAngle1)
                    Gra = LayerObjectClass.ConstructGraphy(CenPt, Radius, BeginAngle, EndAngle1)
                End If
            End If
            ' Both segments go to the intersection helpers with 10 as their PlyType.
            PlyType = 10
            Dim Fid1 As Long = CType(ps(tcount + 2), UserPoint).fid
            If Fid1 = -1 Then
                Gra1 = LayerObjectClass.ConstructGraphy(CType(ps.Item(tcount + 1), UserPoint).Pt, CType(ps.Item(tcount + 2), UserPoint).Pt)
            Else
                Gra1 = MxCadObj.GetGraphyByid(Fid1)
                If TypeOf Gra1 Is PolyLineBlock Then
                    Gra1 = LayerObjectClass.ConstructGraphy(CType(ps.Item(tcount + 1), UserPoint).Pt, CType(ps.Item(tcount + 2), UserPoint).Pt)
                Else
                    Dim StartPt As PointDouble = CType(ps.Item(tcount + 1), UserPoint).Pt
                    Dim EndPt As PointDouble = CType(ps.Item(tcount + 2), UserPoint).Pt
                    Dim CenPt As PointDouble = GetOriginPtByMbr(Gra1.DblMbr)
                    Dim Radius As Double = GetRadiusByMbr(Gra1.DblMbr)
                    Dim BeginAngle As Double = GetTowLinesAngle(StartPt, EndPt, CenPt)
                    Dim BeginAngle1 As Double = 0
                    Dim EndAngle1 As Double = 0
                    GetBegEndPtAngle(StartPt, EndPt, CType(Gra1, ArcBlock), BeginAngle1, EndAngle1)
                    Gra1 = LayerObjectClass.ConstructGraphy(CenPt, Radius, BeginAngle1, EndAngle1)
                End If
            End If
            Dim PlyType1 As Integer = 10
            Dim d1 As PointDouble = GetTowGraphyIntOutPt(Gra, PlyType, Gra1, PlyType1)
            ' When no intersection point comes back, the first point from GetPs is used instead.
            If IsPtDblNothing(d1) Then
                Dim Pttemp() As PointDouble = Nothing
                GetPs(Gra, PlyType, Gra1, PlyType1, Pttemp)
                d1 = Pttemp(0)
            End If
            Dim Pt = PointDblToPoint(d1)
            ' Assigning IsInt keeps the loop running, so a later triple can still end the call
            ' with False.
            If resultPath.IsVisible(Pt) Then
                IsInt = True
            Else
                ' Swapping the argument order gives the intersection point from the other side,
                ' which is tested the same way.
                d1 = LayerObjectClass.GetTowGraphyIntOutPt(Gra1, PlyType1, Gra, PlyType)
                If IsPtDblNothing(d1) Then
                    Dim Pttemp() As PointDouble = Nothing
                    LayerObjectClass.GetPs(Gra1, PlyType1, Gra, PlyType, Pttemp)
                    d1 = Pttemp(0)
                End If
                Pt = PointDblToPoint(d1)
                If resultPath.IsVisible(Pt) Then
                    Return False
                End If
            End If
        Next
        End Using
    End Function
    ''' <summary>
    ''' ps holds six numbers, read in order as the x and y of the start, corner and end points. A
    ''' probe point 5 units from the corner is built, and the result says whether the union's region
    ''' contains it.
    ''' </summary>
    Function IsInt2(ps As Collection, Union As UnionBlock) As Boolean
        Dim resultPath As GraphicsPath = Nothing
        UnionTransPath(Union, resultPath)
        Using resultPath
        Dim Sp = New PointDouble(CDbl(ps.Item(1)), CDbl(ps.Item(2)))
        Dim Cp = New PointDouble(CDbl(ps.Item(3)), CDbl(ps.Item(4)))
        Dim Ep = New PointDouble(CDbl(ps.Item(5)), CDbl(ps.Item(6)))
        Dim Type = CBool(False)
        Dim angleT = CDbl(0)
        Dim NextPT = New PointDouble
        ' Type is False here, so the branch built from Sp is the one taken.
        If Type Then
            Dim Lineangle = GetLineAngle(Ep, Cp)
            angleT = GetTowLinesAngle(Ep, Sp, Cp)
            Lineangle = Lineangle + angleT / 2
            NextPT = GetExtendPt(Cp, Lineangle, 5)
        Else
            ' The direction is GetLineAngle(Sp, Cp) plus half of GetTowLinesAngle(Sp, Ep, Cp).
            ' With a line angle of 30 and a corner angle of 60, the probe lies 5 units from Cp at
            ' 60.
            Dim Lineangle = GetLineAngle(Sp, Cp)
            angleT = GetTowLinesAngle(Sp, Ep, Cp)
            Lineangle = Lineangle + angleT / 2
            NextPT = GetExtendPt(Cp, Lineangle, 5)
        End If
        ' IsVisible takes Single coordinates, so the probe is narrowed from Double before the
        ' test.
        If resultPath.IsVisible(CSng(NextPT.X), CSng(NextPT.Y)) Then
            Return True
        Else
            Return False
        End If
        End Using
    End Function
    ''' <summary>
    ''' Runs the same probe test as the six-number overload, but takes the start, corner and end
    ''' points from the first three points UnionTransOrderPs returns, so that call must give at
    ''' least three.
    ''' </summary>
    Function IsInt2(Union As UnionBlock) As Boolean
        Dim resultPath As GraphicsPath = Nothing
        UnionTransPath(Union, resultPath)
        Using resultPath
        Dim Pts() As PointDouble = Nothing
        UnionTransOrderPs(Union, Pts)
        Dim Sp = Pts(0)
        Dim Cp = Pts(1)
        Dim Ep = Pts(2)
        Dim Type = CBool(False)
        Dim angleT = CDbl(0)
        Dim NextPT = New PointDouble
        If Type Then
            Dim Lineangle = GetLineAngle(Ep, Cp)
            angleT = GetTowLinesAngle(Ep, Sp, Cp)
            Lineangle = Lineangle + angleT / 2
            NextPT = GetExtendPt(Cp, Lineangle, 5)
        Else
            Dim Lineangle = GetLineAngle(Sp, Cp)
            angleT = GetTowLinesAngle(Sp, Ep, Cp)
            Lineangle = Lineangle + angleT / 2
            NextPT = GetExtendPt(Cp, Lineangle, 5)
        End If
        If resultPath.IsVisible(CSng(NextPT.X), CSng(NextPT.Y)) Then
            Return True
        Else
            Return False
        End If
        End Using
    End Function
    ''' <summary>
    ''' Gives 0 for every type, so in GetsPt1 and GetsPt2 an entity's half-width is CInt(0 / 2) = 0
    ''' and each segment's width value equals extenLen.
    ''' </summary>
    Private Function GetPlyByType(Type As Integer) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Intersects the last segment of RePs with the first one, each passed extenLen as its width
    ''' value, and returns the resulting point; Ps is not read. RePs needs at least two UserPoints.
    ''' </summary>
    Private Function GetsPt1(Ps As Collection, RePs As Collection, IsS As Boolean, extenLen As Double) As PointDouble
        Dim Pt = New PointDouble
        Dim FGra As GraphicsBlock
        Dim FGra1 As GraphicsBlock
        Dim FPlyType As Double = 0
        Dim FPlyType1 As Double = 0
        Dim Fid As Long = 0
        ' The last segment takes its entity from the fid of the last point, while the first
        ' segment below takes it from the fid of the first point.
        Fid = CType(RePs(RePs.Count), UserPoint).fid
        If Fid = -1 Then
            FGra = LayerObjectClass.ConstructGraphy(CType(RePs.Item(RePs.Count - 1), UserPoint).Pt, CType(RePs.Item(RePs.Count), UserPoint).Pt)
            FPlyType = 0
            FPlyType += extenLen
        Else
            FGra = MxCadObj.GetGraphyByid(Fid)
            Dim Type As Integer = MxCadObj.GetEntityType(Fid)
            FPlyType = CInt(GetPlyByType(Type) / 2)
            FPlyType += extenLen
            If TypeOf FGra Is PolyLineBlock Then
                FGra = LayerObjectClass.ConstructGraphy(CType(RePs.Item(RePs.Count - 1), UserPoint).Pt, CType(RePs.Item(RePs.Count), UserPoint).Pt)
            Else
                Dim StartPt As PointDouble = CType(RePs.Item(RePs.Count - 1), UserPoint).Pt
                Dim EndPt As PointDouble = CType(RePs.Item(RePs.Count), UserPoint).Pt
                Dim CenPt As PointDouble = GetOriginPtByMbr(FGra.DblMbr)
                Dim Radius As Double = GetRadiusByMbr(FGra.DblMbr)
                Dim BeginAngle As Double = 0
                Dim EndAngle1 As Double = 0
                GetBegEndPtAngle(StartPt, EndPt, CType(FGra, ArcBlock), BeginAngle, EndAngle1)
                FGra = LayerObjectClass.ConstructGraphy(CenPt, Radius, BeginAngle, EndAngle1)
            End If
        End If
        Fid = CType(RePs(1), UserPoint).fid
        If Fid = -1 Then
            FGra1 = LayerObjectClass.ConstructGraphy(CType(RePs.Item(1), UserPoint).Pt, CType(RePs.Item(2), UserPoint).Pt)
            FPlyType1 = 0
            FPlyType1 += extenLen
        Else
            FGra1 = MxCadObj.GetGraphyByid(Fid)
            Dim Type As Integer = MxCadObj.GetEntityType(Fid)
            FPlyType1 = CInt(GetPlyByType(Type) / 2)
            FPlyType1 += extenLen
            If TypeOf FGra1 Is PolyLineBlock Then
                FGra1 = LayerObjectClass.ConstructGraphy(CType(RePs.Item(1), UserPoint).Pt, CType(RePs.Item(2), UserPoint).Pt)
            Else
                Dim StartPt As PointDouble = CType(RePs.Item(1), UserPoint).Pt
                Dim EndPt As PointDouble = CType(RePs.Item(2), UserPoint).Pt
                Dim CenPt As PointDouble = GetOriginPtByMbr(FGra1.DblMbr)
                Dim Radius As Double = GetRadiusByMbr(FGra1.DblMbr)
                Dim BeginAngle As Double = 0
                Dim EndAngle1 As Double = 0
                GetBegEndPtAngle(StartPt, EndPt, CType(FGra1, ArcBlock), BeginAngle, EndAngle1)
                FGra1 = LayerObjectClass.ConstructGraphy(CenPt, Radius, BeginAngle, EndAngle1)
            End If
        End If
        Dim SGra As GraphicsBlock = Nothing  '原对象
        ' When IsS is True the last segment is passed first and a missing point falls back to the
        ' second GetPs point. Otherwise the first segment is passed first and the fallback is the
        ' first GetPs point.
        If IsS Then
            Pt = LayerObjectClass.GetTowGraphyIntOutPt(FGra, FPlyType, FGra1, FPlyType1)
            If IsPtDblNothing(Pt) Then
                Dim Pttemp() As PointDouble = Nothing
                LayerObjectClass.GetPs(FGra, FPlyType, FGra1, FPlyType1, Pttemp)
                Pt = Pttemp(1)
            End If
        Else
            Pt = LayerObjectClass.GetTowGraphyIntOutPt(FGra1, FPlyType1, FGra, FPlyType)
            If IsPtDblNothing(Pt) Then
                Dim Pttemp() As PointDouble = Nothing
                LayerObjectClass.GetPs(FGra1, FPlyType1, FGra, FPlyType, Pttemp)
                Pt = Pttemp(0)
            End If
        End If
        Return Pt
    End Function

    ''' <summary>
    ''' Computes the same point as GetsPt1, except that the entity type is divided by 10 before
    ''' GetPlyByType. Ps must also be non-empty, because the fno of its last UserPoint is read.
    ''' </summary>
    Private Function GetsPt2(Ps As Collection, RePs As Collection, IsS As Boolean, extenLen As Double) As PointDouble
        '这里所有的修模操作构成的修模线都只有2点，即3点（起始点，修模点，终点），多边形单独处理。
        'RePs为修模的原对象构成的集合,Ps是修模线集合
        Dim Pt = New PointDouble
        Dim FGra As GraphicsBlock
        Dim FGra1 As GraphicsBlock
        Dim PlyI As Integer = CType(Ps(Ps.Count), UserPoint).fno
        Dim FPlyType As Double = 0
        Dim FPlyType1 As Double = 0
        Dim Fid As Long = 0
        Fid = CType(RePs(RePs.Count), UserPoint).fid
        If Fid = -1 Then
            FGra = LayerObjectClass.ConstructGraphy(CType(RePs.Item(RePs.Count - 1), UserPoint).Pt, CType(RePs.Item(RePs.Count), UserPoint).Pt)
            FPlyType = 0
            FPlyType += extenLen
        Else
            FGra = MxCadObj.GetGraphyByid(Fid)
            Dim Type As Integer = MxCadObj.GetEntityType(Fid)
            ' VB's / gives a Double and CInt rounds half to even, so a type of 25 becomes 2.
            ' GetPlyByType still returns 0, so the width value is extenLen.
            FPlyType = CInt(GetPlyByType(CInt(Type / 10)) / 2)
            FPlyType += extenLen
            If TypeOf FGra Is PolyLineBlock Then
                FGra = LayerObjectClass.ConstructGraphy(CType(RePs.Item(RePs.Count - 1), UserPoint).Pt, CType(RePs.Item(RePs.Count), UserPoint).Pt)
            Else
                Dim StartPt As PointDouble = CType(RePs.Item(RePs.Count - 1), UserPoint).Pt
                Dim EndPt As PointDouble = CType(RePs.Item(RePs.Count), UserPoint).Pt
                Dim CenPt As PointDouble = GetOriginPtByMbr(FGra.DblMbr)
                Dim Radius As Double = GetRadiusByMbr(FGra.DblMbr)
                Dim BeginAngle As Double = 0
                Dim EndAngle1 As Double = 0
                GetBegEndPtAngle(StartPt, EndPt, CType(FGra, ArcBlock), BeginAngle, EndAngle1)
                FGra = LayerObjectClass.ConstructGraphy(CenPt, Radius, BeginAngle, EndAngle1)
            End If
        End If
        Fid = CType(RePs(1), UserPoint).fid
        If Fid = -1 Then
            FGra1 = LayerObjectClass.ConstructGraphy(CType(RePs.Item(1), UserPoint).Pt, CType(RePs.Item(2), UserPoint).Pt)
            FPlyType1 = 0
            FPlyType1 += extenLen
        Else
            FGra1 = MxCadObj.GetGraphyByid(Fid)
            Dim Type As Integer = MxCadObj.GetEntityType(Fid)
            FPlyType1 = CInt(GetPlyByType(CInt(Type / 10)) / 2)
            FPlyType1 += extenLen
            If TypeOf FGra1 Is PolyLineBlock Then
                FGra1 = LayerObjectClass.ConstructGraphy(CType(RePs.Item(1), UserPoint).Pt, CType(RePs.Item(2), UserPoint).Pt)
            Else
                Dim StartPt As PointDouble = CType(RePs.Item(1), UserPoint).Pt
                Dim EndPt As PointDouble = CType(RePs.Item(2), UserPoint).Pt
                Dim CenPt As PointDouble = GetOriginPtByMbr(FGra1.DblMbr)
                Dim Radius As Double = GetRadiusByMbr(FGra1.DblMbr)
                Dim BeginAngle As Double = 0
                Dim EndAngle1 As Double = 0
                GetBegEndPtAngle(StartPt, EndPt, CType(FGra1, ArcBlock), BeginAngle, EndAngle1)
                FGra1 = LayerObjectClass.ConstructGraphy(CenPt, Radius, BeginAngle, EndAngle1)
            End If
        End If
        Dim SGra As GraphicsBlock = Nothing  '原对象
        If IsS Then
            Pt = LayerObjectClass.GetTowGraphyIntOutPt(FGra, FPlyType, FGra1, FPlyType1)
            If IsPtDblNothing(Pt) Then
                Dim Pttemp() As PointDouble = Nothing
                LayerObjectClass.GetPs(FGra, FPlyType, FGra1, FPlyType1, Pttemp)
                Pt = Pttemp(1)
            End If
        Else
            Pt = LayerObjectClass.GetTowGraphyIntOutPt(FGra1, FPlyType1, FGra, FPlyType)
            If IsPtDblNothing(Pt) Then
                Dim Pttemp() As PointDouble = Nothing
                LayerObjectClass.GetPs(FGra1, FPlyType1, FGra, FPlyType, Pttemp)
                Pt = Pttemp(0)
            End If
        End If
        Return Pt
    End Function
End Class
