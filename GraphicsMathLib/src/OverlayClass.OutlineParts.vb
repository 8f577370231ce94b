' Splits shapes by how they overlap and recombines the pieces, returning them as GraphicsBlock or
' UnionBlock arrays. Most routines share one pipeline: they turn Obj2 into a GraphicsPath with
' LayerObjectClass.GraphyTransPath and get a bounding rectangle and position collection for each
' shape from GetMbrByAreaObj. They then pass all of this to GetOverLineArc, GetNotOverLineArc or
' GetOverLineArcInfo with a Boolean flag, dispose the path, and append the returned polylines and
' then the arcs into one output array. GetNotOverGraphy chains two of these routines and hands
' their pieces to ConstructAreaGraphy, which rebuilds closed regions. Output arrays grow one slot
' per item and stay Nothing when nothing is found, so callers must treat Nothing as an empty
' result. DeleteTempDrawing and SrcObjContainDesObj stand apart: one clears a layer, the other
' tests two lines or two arcs for near coincidence within half a width.
Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D
Imports System
Imports CadLib
Imports System.Windows.Forms

Partial Public Class OverlayClass

    ''' <summary>
    ''' 将图形集合中，与图形obj2相交部分的图形去掉后剩下的图形
    ''' </summary>
    ''' <param name="graphs"></param>
    ''' <param name="obj2"></param>
    ''' <param name="graphys"></param>
    ''' <remarks></remarks>
    Public Shared Sub GetRidOfObj2(ByVal graphs() As UnionBlock, obj2 As GraphicsBlock, ByRef graphys() As UnionBlock)
        Dim graph2 As GraphicsBlock = Nothing
        Dim graph1 As GraphicsBlock = Nothing
        ''多边线转换成区城
        Dim ps() As PointDouble
        ' A polyline obj2 is rebuilt from its point list through ConstructGraphy1 so that the
        ' comparison uses that rebuilt shape; any other block type is compared exactly as given.
        If TypeOf obj2 Is PolyLineBlock Then
            ps = CType(obj2, PolyLineBlock).ps
            graph1 = LayerObjectClass.ConstructGraphy1(ps)
        Else
            graph1 = obj2
        End If

        ' graphys is cleared first, so the caller gets Nothing, not an empty array, when every
        ' item matches obj2. graphs itself must not be Nothing, because For Each over Nothing
        ' throws.
        graphys = Nothing
        Dim obj1Union As GraphicsBlock = Nothing
        Dim graphyObj1 As GraphicsBlock = Nothing
        For Each obj1 As UnionBlock In graphs
            ' obj1Union and graphyObj1 are ByRef outputs that are overwritten on each pass, so
            ' their values from an earlier item are not kept.
            LayerObjectClass.UionObjToUnion(PubModule.CadObj, obj1, obj1Union)
            LayerObjectClass.UionObjToUnion(PubModule.CadObj, graph1, graphyObj1)
            ' Only items that IsSameGraphy does not report as equal to obj2 are kept. The kept
            ' entries are the original obj1 references, not the converted unions, and they stay in
            ' input order.
            If LayerObjectClass.IsSameGraphy(obj1Union, graphyObj1) = False Then
                If graphys Is Nothing Then
                    ReDim graphys(0)
                    graphys(0) = obj1
                Else
                    ' ReDim Preserve to the current Length raises the upper bound by one: an array
                    ' of 2 items (bound 1) becomes bound 2, and the new last slot receives obj1.
                    ReDim Preserve graphys(graphys.Length)
                    graphys(graphys.Length - 1) = obj1
                End If
            End If
        Next
    End Sub
    ''' <summary>
    '''   不相交的图形 obj1 和 obj2
    ''' </summary>
    ''' <param name="CadObj"></param>
    ''' <param name="Obj1"></param>
    ''' <param name="Obj2"></param>
    ''' <param name="UnionObjs"></param>
    ''' <remarks></remarks>
    Public Shared Sub GetNotOverGraphy(ByVal CadObj As CadLib.CadCore, ByVal Obj1 As GraphicsBlock, ByVal Obj2 As GraphicsBlock, ByRef UnionObjs() As UnionBlock)

        ' Cleared before the null check, so a Nothing input returns Nothing rather than whatever
        ' array the caller passed in.
        UnionObjs = Nothing
        If Obj1 Is Nothing Or Obj2 Is Nothing Then
            Return
        End If

        Dim retGps1() As GraphicsBlock = Nothing
        Dim retGps2() As GraphicsBlock = Nothing

        ' The argument order is swapped for this call: Obj2 goes in as the first shape and Obj1
        ' becomes the path. The next call keeps the order Obj1, Obj2, and both piece lists then go
        ' to ConstructAreaGraphy.
        GetNotOverObj1Line(CadObj, Obj2, Obj1, retGps1)
        GetOverNotObj1Line(CadObj, Obj1, Obj2, retGps2)

        ConstructAreaGraphy(retGps1, retGps2, UnionObjs)

    End Sub
    ''' <summary>
    ''' 将线、圆弧图形集合lineArcObjs1, lineArcObjs2 组成区块
    ''' </summary>
    ''' <param name="lineArcObjs1"></param>
    ''' <param name="lineArcObjs2"></param>
    ''' <param name="UnionObjs"></param>
    ''' <remarks></remarks>
    Public Shared Sub ConstructAreaGraphy(ByVal lineArcObjs1() As GraphicsBlock, ByVal lineArcObjs2() As GraphicsBlock, ByRef UnionObjs() As UnionBlock)
        ' Both piece lists are drawn into one GraphicsBlockDataClass, so CloseClassNew receives a
        ' single key list and info dictionary built from both of them. Either list may be Nothing
        ' here.
        Dim bClass As New GraphicsBlockDataClass
        bClass.DrawObj(lineArcObjs1)
        bClass.DrawObj(lineArcObjs2)
        Dim tClass As New CloseClassNew
        ' UnionObjs is not cleared in this method, so new regions are appended after any array the
        ' caller passes in; GetNotOverGraphy always passes Nothing.
        Dim grayps() As Collection = Nothing
        tClass.SetData(bClass.Tkeylist, bClass.BlockInfoDic)
        tClass.GetAllClose(grayps)
        If grayps IsNot Nothing Then
            For i As Integer = 0 To grayps.Length - 1
                Dim grayObj As UnionBlock = Nothing
                ' Each Collection from GetAllClose becomes one UnionBlock, appended in the order
                ' of grayps. When GetAllClose finds nothing, grayps stays Nothing and UnionObjs is
                ' left unchanged.
                tClass.UnionPsToUnion(grayps(i), grayObj)
                If UnionObjs Is Nothing Then
                    ReDim UnionObjs(0)
                Else
                    ReDim Preserve UnionObjs(UnionObjs.Length)
                End If
                UnionObjs(UnionObjs.Length - 1) = grayObj
            Next
        End If
        tClass = Nothing
    End Sub
    ''' <summary>
    ''' 求面状物体 obj1 对象，与线状物体 obj2 对象相交线 和 不相交线
    ''' 可在返回的相交线和不相交线中搜寻门属性
    ''' </summary>
    ''' <param name="Obj1"></param>
    ''' <param name="Obj2"></param>
    ''' <param name="OverObjs"></param>
    ''' <param name="UnOverObjs"></param>
    ''' <remarks></remarks>
    Public Shared Sub FGLineObj1Graphy(ByVal CadObj As CadLib.CadCore, ByVal Obj1 As GraphicsBlock, ByVal Obj2 As GraphicsBlock, ByRef OverObjs() As GraphicsBlock, ByRef UnOverObjs() As GraphicsBlock)

        ' Both outputs are cleared up front, so every early return below leaves them as Nothing.
        OverObjs = Nothing
        UnOverObjs = Nothing

        If Obj1 Is Nothing Or Obj2 Is Nothing Then
            Return
        End If
        Dim Path As GraphicsPath = Nothing
        ' Obj2 becomes the GraphicsPath that both piece queries test against. If no path can be
        ' built, the method returns with both outputs empty.
        LayerObjectClass.GraphyTransPath(Obj2, Path)
        If Path Is Nothing Then
            Return
        End If

        Dim Objs() As PolyLineBlock = Nothing
        Dim Arcs() As ArcBlock = Nothing
        Dim mbr1 As MBRDoubleVar = Nothing
        Dim poss1 As Collection = Nothing
        ' GetMbrByAreaObj returns the bounding rectangle and fills poss1 with a position
        ' collection for the same shape; each rectangle-and-collection pair is passed on
        ' unchanged.
        mbr1 = GetMbrByAreaObj(Obj1, poss1)

        Dim mbr2 As MBRDoubleVar = Nothing
        Dim poss2 As Collection = Nothing
        mbr2 = GetMbrByAreaObj(Obj2, poss2)

        ' This is the same call, with flag False, that GetNotOverObj1Line makes, so OverObjs here
        ' matches that method's Objs for the same inputs. GetOverObj1Graphy makes the call with
        ' True.
        GetOverLineArc(Obj1, mbr1, poss1, Obj2, mbr2, poss2, Path, Objs, Arcs, False)

        ' Polylines are appended before arcs, so OverObjs holds every polyline piece ahead of any
        ' arc piece; the same order is used for UnOverObjs below.
        If Objs IsNot Nothing Then
            For i As Integer = 0 To Objs.Length - 1
                If OverObjs Is Nothing Then
                    ReDim OverObjs(0)
                Else
                    ReDim Preserve OverObjs(OverObjs.Length)
                End If
                OverObjs(OverObjs.Length - 1) = Objs(i)
            Next
        End If
        If Arcs IsNot Nothing Then
            For i As Integer = 0 To Arcs.Length - 1
                If OverObjs Is Nothing Then
                    ReDim OverObjs(0)
                Else
                    ReDim Preserve OverObjs(OverObjs.Length)
                End If
                OverObjs(OverObjs.Length - 1) = Arcs(i)
            Next
        End If

        ' This overload takes no bounding rectangles or position collections. Objs and Arcs are
        ' passed again to receive its output, since the first query's pieces have already been
        ' copied into OverObjs.
        GetNotOverLineArc(Obj1, Obj2, Path, Objs, Arcs, True)
        If Objs IsNot Nothing Then
            For i As Integer = 0 To Objs.Length - 1
                If UnOverObjs Is Nothing Then
                    ReDim UnOverObjs(0)
                Else
                    ReDim Preserve UnOverObjs(UnOverObjs.Length)
                End If
                UnOverObjs(UnOverObjs.Length - 1) = Objs(i)
            Next
        End If
        If Arcs IsNot Nothing Then
            For i As Integer = 0 To Arcs.Length - 1
                If UnOverObjs Is Nothing Then
                    ReDim UnOverObjs(0)
                Else
                    ReDim Preserve UnOverObjs(UnOverObjs.Length)
                End If
                UnOverObjs(UnOverObjs.Length - 1) = Arcs(i)
            Next
        End If
        ' The path is disposed only after both queries, because both read it. The early returns
        ' above all happen before a usable path exists.
        Path.Dispose()
        Path = Nothing
    End Sub
    ''' <summary>
    ''' LineObj2 不与图数组 Objs 相交的图素
    ''' </summary>
    ''' <param name="LineObj"></param>
    ''' <param name="Objs"></param>
    ''' <param name="NotObjs"></param>
    ''' <remarks></remarks>
    Public Shared Sub NotOverObjs(ByVal LineObj As GraphicsBlock, ByVal Objs() As GraphicsBlock, ByRef NotObjs() As GraphicsBlock)

        ' A Nothing LineObj returns at once, and a LineObj that is not a PolyLineBlock skips the
        ' block below, so NotObjs is not assigned in either case.
        If LineObj Is Nothing Then
            Return
        End If

        If TypeOf LineObj Is PolyLineBlock Then
            Dim pt1 As PointDouble
            Dim pt2 As PointDouble
            LineObj.GetBegEndPoint(pt1, pt2)
            ' With no Objs to compare against, the whole line is the only entry in NotObjs.
            If Objs Is Nothing Then
                ReDim NotObjs(0)
                NotObjs(0) = LineObj
            Else
                ' ppts collects two points per object, begin then end, so k objects give 2k
                ' entries; for example, 3 objects fill indices 0 to 5.
                Dim ppts() As PointDouble = Nothing
                For i As Integer = 0 To Objs.Length - 1
                    Dim gp As GraphicsBlock = Objs(i)
                    If ppts Is Nothing Then
                        ReDim ppts(1)
                    Else
                        ' Redimensioning to Length + 1 adds two slots: Length 2 (bound 1) becomes
                        ' bound 3, that is Length 4.
                        ReDim Preserve ppts(ppts.Length + 1)
                    End If
                    ' GetBegEndPoint writes by reference straight into the two newest slots.
                    gp.GetBegEndPoint(ppts(ppts.Length - 2), ppts(ppts.Length - 1))
                Next
                ' The line's own endpoints are appended last, so with 3 objects they land at
                ' indices 6 and 7.
                ReDim Preserve ppts(ppts.Length + 1)
                ppts(ppts.Length - 2) = pt1
                ppts(ppts.Length - 1) = pt2
                ' When the line's endpoints differ by less than 1 unit in X, ppts goes to
                ' MinPointToX. Any other line, including a slanted one, goes to MinPointToY.
                If Math.Abs(pt1.X - pt2.X) < 1 Then
                    ComponentMath.MinPointToX(ppts)
                Else
                    ComponentMath.MinPointToY(ppts)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' 图形Obj1 与图形 Obj2 相交的部分
    ''' </summary>
    ''' <param name="Objs"></param>
    ''' <param name="CadObj"></param>
    ''' <param name="Obj1"></param>
    ''' <param name="Obj2"></param>
    ''' <remarks></remarks>
    Public Shared Sub GetOverObj1Graphy(ByVal CadObj As CadLib.CadCore, ByVal Obj1 As GraphicsBlock, ByVal Obj2 As GraphicsBlock, ByRef Objs() As GraphicsBlock)

        ' Objs is cleared first, so it is Nothing when either input is Nothing, when no path can
        ' be built, or when no piece is found.
        Objs = Nothing
        If Obj1 Is Nothing Or Obj2 Is Nothing Then
            Return
        End If
        Dim Path As GraphicsPath = Nothing
        LayerObjectClass.GraphyTransPath(Obj2, Path)
        If Path Is Nothing Then
            Return
        End If
        Dim Objs1() As PolyLineBlock = Nothing
        Dim Arcs1() As ArcBlock = Nothing
        Dim mbr1 As MBRDoubleVar = Nothing
        Dim poss1 As Collection = Nothing
        mbr1 = GetMbrByAreaObj(Obj1, poss1)

        Dim mbr2 As MBRDoubleVar = Nothing
        Dim poss2 As Collection = Nothing
        mbr2 = GetMbrByAreaObj(Obj2, poss2)

        ' Uses flag True. GetNotOverObj1Line1 makes exactly this call and copies the results the
        ' same way, so both methods return the same pieces in the same order.
        GetOverLineArc(Obj1, mbr1, poss1, Obj2, mbr2, poss2, Path, Objs1, Arcs1, True)
        ' The path is released as soon as the query returns; the steps after it only copy arrays.
        Path.Dispose()
        Path = Nothing

        If Objs1 IsNot Nothing Then
            For j As Integer = 0 To Objs1.Length - 1
                If Objs Is Nothing Then
                    ReDim Objs(0)
                Else
                    ReDim Preserve Objs(Objs.Length)
                End If
                Objs(Objs.Length - 1) = Objs1(j)
            Next
        End If
        If Arcs1 IsNot Nothing Then
            For j As Integer = 0 To Arcs1.Length - 1
                If Objs Is Nothing Then
                    ReDim Objs(0)
                Else
                    ReDim Preserve Objs(Objs.Length)
                End If
                Objs(Objs.Length - 1) = Arcs1(j)
            Next
        End If
    End Sub
    ''' <summary>
    ''' 图形Obj1 与图形 Obj2 相交的部分,并求出包含此图形的2个对象
    ''' </summary>
    ''' <param name="Objs"></param>
    ''' <param name="CadObj"></param>
    ''' <param name="Obj1"></param>
    ''' <param name="Obj2"></param>
    ''' <remarks></remarks>
    Public Shared Sub GetOverObj1GraphyInfo(ByVal CadObj As CadLib.CadCore, ByVal Obj1 As GraphicsBlock, ByVal Obj2 As GraphicsBlock, ByRef Objs() As GraphicsBlock, ByRef bpttypes() As Integer, ByRef epttypes() As Integer, Optional isLineOver As Boolean = False)

        ' Unlike most sibling methods, Objs, bpttypes and epttypes are not cleared here. Results
        ' are appended to the caller's arrays, and an early return leaves them as passed.
        If Obj1 Is Nothing Or Obj2 Is Nothing Then
            Return
        End If
        Dim Path As GraphicsPath = Nothing
        LayerObjectClass.GraphyTransPath(Obj2, Path)
        If Path Is Nothing Then
            Return
        End If
        Dim Objs1() As PolyLineBlock = Nothing
        Dim Arcs1() As ArcBlock = Nothing
        Dim mbr1 As MBRDoubleVar = Nothing
        Dim poss1 As Collection = Nothing
        mbr1 = GetMbrByAreaObj(Obj1, poss1)

        Dim mbr2 As MBRDoubleVar = Nothing
        Dim poss2 As Collection = Nothing
        mbr2 = GetMbrByAreaObj(Obj2, poss2)

        Dim btypes() As Integer = Nothing
        Dim etypes() As Integer = Nothing
        Dim bptts() As Integer = Nothing
        Dim eptts() As Integer = Nothing
        ' Besides the pieces, this call returns btypes and etypes for the polylines and bptts and
        ' eptts for the arcs. Each code array is read by the same index as its piece array.
        GetOverLineArcInfo(Obj1, mbr1, poss1, Obj2, mbr2, poss2, Path, Objs1, Arcs1, isLineOver, btypes, etypes, bptts, eptts)
        Path.Dispose()
        Path = Nothing

        ' The three output arrays grow together, so bpttypes(k) and epttypes(k) describe Objs(k).
        ' Polyline codes come first, then arc codes, matching the piece order.
        If Objs1 IsNot Nothing Then
            For j As Integer = 0 To Objs1.Length - 1
                If Objs Is Nothing Then
                    ReDim Objs(0)
                    ' Only Objs is tested before growing. A caller that passes a non-Nothing Objs
                    ' must also pass bpttypes and epttypes of the same length.
                    ReDim bpttypes(0)
                    ReDim epttypes(0)
                Else
                    ReDim Preserve Objs(Objs.Length)
                    ReDim Preserve bpttypes(bpttypes.Length)
                    ReDim Preserve epttypes(epttypes.Length)
                End If
                Objs(Objs.Length - 1) = Objs1(j)
                bpttypes(bpttypes.Length - 1) = btypes(j)
                epttypes(epttypes.Length - 1) = etypes(j)
            Next
        End If
        If Arcs1 IsNot Nothing Then
            For j As Integer = 0 To Arcs1.Length - 1
                If Objs Is Nothing Then
                    ReDim Objs(0)
                    ReDim bpttypes(0)
                    ReDim epttypes(0)
                Else
                    ReDim Preserve Objs(Objs.Length)
                    ReDim Preserve bpttypes(bpttypes.Length)
                    ReDim Preserve epttypes(epttypes.Length)
                End If
                Objs(Objs.Length - 1) = Arcs1(j)
                ' Arc pieces take their codes from bptts and eptts, not from btypes and etypes,
                ' which belong to polylines only.
                bpttypes(bpttypes.Length - 1) = bptts(j)
                epttypes(epttypes.Length - 1) = eptts(j)
            Next
        End If
    End Sub

    ''' <summary>
    ''' 图形 Obj2 与图形 Obj1 不相交的部分，不包含边缘相交
    ''' </summary>
    ''' <param name="Objs"></param>
    ''' <param name="CadObj"></param>
    ''' <param name="Obj1"></param>
    ''' <param name="Obj2"></param>
    ''' <remarks></remarks>
    Public Shared Sub GetNotOverObj1Line(ByVal CadObj As CadLib.CadCore, ByVal Obj1 As GraphicsBlock, ByVal Obj2 As GraphicsBlock, ByRef Objs() As GraphicsBlock)

        ' Cleared first, so any early return or empty query leaves Objs as Nothing.
        Objs = Nothing
        If Obj1 Is Nothing Or Obj2 Is Nothing Then
            Return
        End If
        Dim Path As GraphicsPath = Nothing
        LayerObjectClass.GraphyTransPath(Obj2, Path)
        If Path Is Nothing Then
            Return
        End If
        Dim Objs1() As PolyLineBlock = Nothing
        Dim Arcs1() As ArcBlock = Nothing
        Dim mbr1 As MBRDoubleVar = Nothing
        Dim poss1 As Collection = Nothing
        mbr1 = GetMbrByAreaObj(Obj1, poss1)

        Dim mbr2 As MBRDoubleVar = Nothing
        Dim poss2 As Collection = Nothing
        mbr2 = GetMbrByAreaObj(Obj2, poss2)
        ' Flag False, the same call as the first query in FGLineObj1Graphy. GetNotOverGraphy calls
        ' this method with Obj1 and Obj2 swapped.
        GetOverLineArc(Obj1, mbr1, poss1, Obj2, mbr2, poss2, Path, Objs1, Arcs1, False)
        Path.Dispose()
        Path = Nothing

        If Objs1 IsNot Nothing Then
            For i As Integer = 0 To Objs1.Length - 1
                If Objs Is Nothing Then
                    ReDim Objs(0)
                Else
                    ReDim Preserve Objs(Objs.Length)
                End If
                Objs(Objs.Length - 1) = Objs1(i)
            Next
        End If
        If Arcs1 IsNot Nothing Then
            For i As Integer = 0 To Arcs1.Length - 1
                If Objs Is Nothing Then
                    ReDim Objs(0)
                Else
                    ReDim Preserve Objs(Objs.Length)
                End If
                Objs(Objs.Length - 1) = Arcs1(i)
            Next
        End If
    End Sub
    ''' <summary>
    ''' 图形Obj1 与图形 Obj2 相交的部分
    ''' </summary>
    ''' <param name="Objs"></param>
    ''' <param name="CadObj"></param>
    ''' <param name="Obj1"></param>
    ''' <param name="Obj2"></param>
    ''' <remarks></remarks>
    Public Shared Sub GetOverObj1Line(ByVal CadObj As CadLib.CadCore, ByVal Obj1 As GraphicsBlock, ByVal Obj2 As GraphicsBlock, ByRef Objs() As GraphicsBlock)

        ' Objs is not reset here, so pieces are appended to the caller's array, and an early
        ' return leaves it unchanged.
        If Obj1 Is Nothing Or Obj2 Is Nothing Then
            Return
        End If
        Dim Path As GraphicsPath = Nothing
        LayerObjectClass.GraphyTransPath(Obj2, Path)
        If Path Is Nothing Then
            Return
        End If
        Dim Objs1() As PolyLineBlock = Nothing
        Dim Arcs1() As ArcBlock = Nothing
        Dim mbr1 As MBRDoubleVar = Nothing
        Dim poss1 As Collection = Nothing
        mbr1 = GetMbrByAreaObj(Obj1, poss1)

        Dim mbr2 As MBRDoubleVar = Nothing
        Dim poss2 As Collection = Nothing
        mbr2 = GetMbrByAreaObj(Obj2, poss2)

        ' Runs GetNotOverLineArc with flag False, the same query GetOverNotObj1Line makes. The
        ' only difference between the two methods is that this one does not clear Objs first.
        GetNotOverLineArc(Obj1, mbr1, poss1, Obj2, mbr2, poss2, Path, Objs1, Arcs1, False)
        Path.Dispose()
        Path = Nothing

        If Objs1 IsNot Nothing Then
            For i As Integer = 0 To Objs1.Length - 1
                If Objs Is Nothing Then
                    ReDim Objs(0)
                Else
                    ReDim Preserve Objs(Objs.Length)
                End If
                Objs(Objs.Length - 1) = Objs1(i)
            Next
        End If
        If Arcs1 IsNot Nothing Then
            For i As Integer = 0 To Arcs1.Length - 1
                If Objs Is Nothing Then
                    ReDim Objs(0)
                Else
                    ReDim Preserve Objs(Objs.Length)
                End If
                Objs(Objs.Length - 1) = Arcs1(i)
            Next
        End If
    End Sub
    ''' <summary>
    ''' 图形Obj2 与图形 Obj1 不相交线 包含边缘
    ''' </summary>
    ''' <param name="Objs"></param>
    ''' <param name="CadObj"></param>
    ''' <param name="Obj1"></param>
    ''' <param name="Obj2"></param>
    ''' <remarks></remarks>
    Public Shared Sub GetNotOverObj1Line1(ByVal CadObj As CadLib.CadCore, ByVal Obj1 As GraphicsBlock, ByVal Obj2 As GraphicsBlock, ByRef Objs() As GraphicsBlock)

        ' Cleared first, so Nothing means no pieces were found or an input was missing.
        Objs = Nothing
        If Obj1 Is Nothing Or Obj2 Is Nothing Then
            Return
        End If
        Dim Path As GraphicsPath = Nothing
        LayerObjectClass.GraphyTransPath(Obj2, Path)
        If Path Is Nothing Then
            Return
        End If
        Dim Objs1() As PolyLineBlock = Nothing
        Dim Arcs1() As ArcBlock = Nothing
        Dim mbr1 As MBRDoubleVar = Nothing
        Dim poss1 As Collection = Nothing
        mbr1 = GetMbrByAreaObj(Obj1, poss1)

        Dim mbr2 As MBRDoubleVar = Nothing
        Dim poss2 As Collection = Nothing
        mbr2 = GetMbrByAreaObj(Obj2, poss2)

        ' Flag True, the same call as GetOverObj1Graphy, which gives the same result for the same
        ' inputs.
        GetOverLineArc(Obj1, mbr1, poss1, Obj2, mbr2, poss2, Path, Objs1, Arcs1, True)
        Path.Dispose()
        Path = Nothing

        If Objs1 IsNot Nothing Then
            For i As Integer = 0 To Objs1.Length - 1
                If Objs Is Nothing Then
                    ReDim Objs(0)
                Else
                    ReDim Preserve Objs(Objs.Length)
                End If
                Objs(Objs.Length - 1) = Objs1(i)
            Next
        End If
        If Arcs1 IsNot Nothing Then
            For i As Integer = 0 To Arcs1.Length - 1
                If Objs Is Nothing Then
                    ReDim Objs(0)
                Else
                    ReDim Preserve Objs(Objs.Length)
                End If
                Objs(Objs.Length - 1) = Arcs1(i)
            Next
        End If
    End Sub
    ''' <summary>
    ''' 求线状物体Obj1, Obj2互相有一部分相交，并不是包含的关系，
    ''' </summary>
    ''' <param name="Objs"></param>
    ''' <param name="CadObj"></param>
    ''' <param name="Obj1"></param>
    ''' <param name="Obj2"></param>
    ''' <remarks></remarks>
    Public Shared Sub GetNotOverObjLine(ByVal CadObj As CadLib.CadCore, ByVal Obj1 As GraphicsBlock, ByVal Obj2 As GraphicsBlock, ByRef Objs() As GraphicsBlock)

        ' Cleared first, so Nothing means no pieces were found or an input was missing.
        Objs = Nothing
        If Obj1 Is Nothing Or Obj2 Is Nothing Then
            Return
        End If
        Dim Path As GraphicsPath = Nothing
        LayerObjectClass.GraphyTransPath(Obj2, Path)
        If Path Is Nothing Then
            Return
        End If
        Dim mbr1 As MBRDoubleVar = Nothing
        Dim poss1 As Collection = Nothing
        mbr1 = GetMbrByAreaObj(Obj1, poss1)

        Dim mbr2 As MBRDoubleVar = Nothing
        Dim poss2 As Collection = Nothing
        mbr2 = GetMbrByAreaObj(Obj2, poss2)

        Dim Objs1() As PolyLineBlock = Nothing
        Dim Arcs1() As ArcBlock = Nothing
        ' GetNotOverLineArc with flag True. GetOverNotObj1Line makes the same call with False, so
        ' the flag is the only thing that separates their results.
        GetNotOverLineArc(Obj1, mbr1, poss1, Obj2, mbr2, poss2, Path, Objs1, Arcs1, True)

        Path.Dispose()
        Path = Nothing

        If Objs1 IsNot Nothing Then
            For i As Integer = 0 To Objs1.Length - 1
                If Objs Is Nothing Then
                    ReDim Objs(0)
                Else
                    ReDim Preserve Objs(Objs.Length)
                End If
                Objs(Objs.Length - 1) = Objs1(i)
            Next
        End If
        If Arcs1 IsNot Nothing Then
            For i As Integer = 0 To Arcs1.Length - 1
                If Objs Is Nothing Then
                    ReDim Objs(0)
                Else
                    ReDim Preserve Objs(Objs.Length)
                End If
                Objs(Objs.Length - 1) = Arcs1(i)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Obj1, Obj2互相有一部分相交，不包含Obj2的边缘，并不是包含的关系，
    ''' </summary>
    ''' <param name="Objs"></param>
    ''' <param name="CadObj"></param>
    ''' <param name="Obj1"></param>
    ''' <param name="Obj2"></param>
    ''' <remarks></remarks>
    Public Shared Sub GetOverNotObj1Line(ByVal CadObj As CadLib.CadCore, ByVal Obj1 As GraphicsBlock, ByVal Obj2 As GraphicsBlock, ByRef Objs() As GraphicsBlock)

        ' Cleared first; GetNotOverGraphy relies on this because it passes a fresh variable and
        ' then joins this result with the other piece list.
        Objs = Nothing
        If Obj1 Is Nothing Or Obj2 Is Nothing Then
            Return
        End If
        Dim Path As GraphicsPath = Nothing
        LayerObjectClass.GraphyTransPath(Obj2, Path)
        If Path Is Nothing Then
            Return
        End If
        Dim mbr1 As MBRDoubleVar = Nothing
        Dim poss1 As Collection = Nothing
        mbr1 = GetMbrByAreaObj(Obj1, poss1)

        Dim mbr2 As MBRDoubleVar = Nothing
        Dim poss2 As Collection = Nothing
        mbr2 = GetMbrByAreaObj(Obj2, poss2)

        Dim Objs1() As PolyLineBlock = Nothing
        Dim Arcs1() As ArcBlock = Nothing
        ' Flag False. The result is appended polylines first, then arcs, as in the sibling
        ' methods.
        GetNotOverLineArc(Obj1, mbr1, poss1, Obj2, mbr2, poss2, Path, Objs1, Arcs1, False)
        Path.Dispose()
        Path = Nothing
        If Objs1 IsNot Nothing Then
            For i As Integer = 0 To Objs1.Length - 1
                If Objs Is Nothing Then
                    ReDim Objs(0)
                Else
                    ReDim Preserve Objs(Objs.Length)
                End If
                Objs(Objs.Length - 1) = Objs1(i)
            Next
        End If
        If Arcs1 IsNot Nothing Then
            For i As Integer = 0 To Arcs1.Length - 1
                If Objs Is Nothing Then
                    ReDim Objs(0)
                Else
                    ReDim Preserve Objs(Objs.Length)
                End If
                Objs(Objs.Length - 1) = Arcs1(i)
            Next
        End If
    End Sub

    ''' <summary>
    ''' 删除fno图层所有内容
    ''' </summary>
    ''' <param name="CadObj"></param>
    ''' <param name="fno"></param>
    ''' <remarks></remarks>
    Public Shared Sub DeleteTempDrawing(ByVal CadObj As CadLib.CadCore, ByVal fno As Integer)
        Dim fids() As Integer = Nothing
        ' GetAllObjs fills fids with the ids on layer fno. A Nothing or empty list means there is
        ' nothing to delete.
        CadObj.GetAllObjs(fno, fids)
        If fids Is Nothing OrElse fids.Length = 0 Then
            Return
        End If
        ' The ids are fetched once before any deletion, so deleting an object does not change the
        ' list being walked.
        For i As Integer = 0 To fids.Length - 1
            CadObj.DeleteObject(fno, fids(i))
        Next
    End Sub
    ''' <summary>
    ''' 判断原对象与目标对象是否相交或包含与被包含
    ''' </summary>
    ''' <param name="DesObj"></param>
    ''' <param name="Ply"></param>
    ''' <param name="Srcobj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SrcObjContainDesObj(ByVal Srcobj As GraphicsBlock, ByVal Ply As Integer,
                                               ByVal DesObj As GraphicsBlock) As Boolean
        ' Only a pair of polylines or a pair of arcs is compared; any mixed or other pair returns
        ' False. Ply acts as a width, and half of it is the tolerance in both branches.
        If TypeOf Srcobj Is PolyLineBlock AndAlso TypeOf DesObj Is PolyLineBlock Then
            ' Only the first two points of each polyline are read, so each is treated as one
            ' straight segment and must have at least two points.
            Dim Oldps1 As PointDouble = (CType(Srcobj, PolyLineBlock)).ps(0)
            Dim Oldps2 As PointDouble = (CType(Srcobj, PolyLineBlock)).ps(1)
            Dim Newps1 As PointDouble = (CType(DesObj, PolyLineBlock)).ps(0)
            Dim Newps2 As PointDouble = (CType(DesObj, PolyLineBlock)).ps(1)
            If ComponentMath.IsParallel(Oldps1, Oldps2, Newps1, Newps2) Then
                ' CInt rounds both the point-to-line distance and Ply / 2, with halves going to
                ' the even integer. With Ply 5 the limit is CInt(2.5) = 2, so a distance of 2.4
                ' (rounded to 2) passes, while 2.6 (rounded to 3) fails.
                Dim intLine As Integer = CInt(ComponentMath.GetPtToLine(Oldps1, Oldps2, Newps1))
                If intLine > CInt(Ply / 2) Then
                    Return False
                Else
                    ' Both of DesObj's endpoints are projected onto Srcobj's line, and the result
                    ' is True only when IsBreakLine accepts both projected points for the segment
                    ' Oldps1 to Oldps2.
                    Dim OldintSect1 As PointDouble = ComponentMath.NormalLineInterSect(Newps1, Oldps1, Oldps2)
                    Dim OldintSect2 As PointDouble = ComponentMath.NormalLineInterSect(Newps2, Oldps1, Oldps2)
                    If ComponentMath.IsBreakLine(Oldps1, Oldps2, OldintSect1) AndAlso ComponentMath.IsBreakLine(Oldps1, Oldps2, OldintSect2) Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Else
                Return False
            End If
        ElseIf TypeOf Srcobj Is ArcBlock AndAlso TypeOf DesObj Is ArcBlock Then
            ' The radii come from each arc's bounding rectangle and must agree within 0.1; if they
            ' do not, control falls to the final Return False of this branch.
            Dim SrcObjRadius As Double = ComponentMath.GetRadiusByMbr(CType(Srcobj, ArcBlock).DblMbr)
            Dim DesObjRadius As Double = ComponentMath.GetRadiusByMbr(CType(DesObj, ArcBlock).DblMbr)
            If Math.Abs(SrcObjRadius - DesObjRadius) < 0.1 Then
                Dim ptsrcObjCent As PointDouble = ComponentMath.GetOriginPtByMbr(Srcobj.DblMbr)
                Dim ptdesObjCent As PointDouble = ComponentMath.GetOriginPtByMbr(DesObj.DblMbr)
                Dim centDis As Double = ComponentMath.CalcDistance(ptsrcObjCent, ptdesObjCent)
                ' The centres, also taken from the bounding rectangles, must be less than Ply / 2
                ' apart. This test uses the exact Double, unlike the rounded Integer test for
                ' lines.
                If centDis < Ply / 2 Then
                    Dim ptobj1Begin As PointDouble = Nothing
                    Dim ptobj1End As PointDouble = Nothing
                    Dim ptobj2Begin As PointDouble = Nothing
                    Dim ptobj2End As PointDouble = Nothing
                    ComponentMath.GetBegEndPt(Srcobj, ptobj1Begin, ptobj1End)
                    ComponentMath.GetBegEndPt(DesObj, ptobj2Begin, ptobj2End)
                    ' Each stored angle a is flipped to 360 - a before use; for example, StartAng
                    ' 30 and EndAng 90 become 330 and 270.
                    Dim Obj1StartAngEnd As Double = 360 - CType(Srcobj, ArcBlock).EndAng
                    Dim Obj1StartAngStart As Double = 360 - CType(Srcobj, ArcBlock).StartAng
                    Dim Obj2EndAngEnd As Double = 360 - CType(DesObj, ArcBlock).EndAng
                    Dim Obj2EndAngStart As Double = 360 - CType(DesObj, ArcBlock).StartAng
                    ' GetArcAngle is taken from each arc's flipped end to its flipped start, and
                    ' Srcobj's value must be strictly greater than DesObj's.
                    Dim obj1StartAng As Double = ComponentMath.GetArcAngle(Obj1StartAngEnd, Obj1StartAngStart)
                    Dim obj2StartAng As Double = ComponentMath.GetArcAngle(Obj2EndAngEnd, Obj2EndAngStart)
                    If obj1StartAng > obj2StartAng Then
                        ' Next, the angles from Srcobj's flipped end to DesObj's flipped end and
                        ' to its flipped start must both be below Srcobj's value. And evaluates
                        ' both calls even when the first comparison fails.
                        If obj1StartAng > ComponentMath.GetArcAngle(Obj1StartAngEnd, Obj2EndAngEnd) And
                            obj1StartAng > ComponentMath.GetArcAngle(Obj1StartAngEnd, Obj2EndAngStart) Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End If
            ' Reached only when the arc radii differ by 0.1 or more.
            Return False
        Else
            Return False
        End If
    End Function

End Class
