' Splits CAD outlines into closed regions and tests whether two shapes overlap. The FG routines
' copy a polyline or union outline into a scratch GraphicsBlockDataClass and add extra joining or
' splitting lines. They then pass that set to CloseClassNew, and each closed loop it finds comes
' back as a UnionBlock appended to the caller's array. The Is functions first try whole
' containment, then build a GraphicsPath from the source shape and let GetOverLineArc collect the
' destination's overlapping lines and arcs. Option Strict Off lets Collection items, typed Object,
' be assigned and passed straight into typed variables and parameters.
Option Strict Off
Option Explicit On

Imports System.Math
Imports CadLib
Imports System.Drawing.Drawing2D

Partial Public Class OverlayClass

    ''' <summary>
    ''' These are shared by every caller of the class; the functions below declare their own local
    ''' Mbr1 and Mbr2, which hide these fields inside those functions.
    ''' </summary>
    Public Shared MbrCol1 As Collection
    Public Shared MbrCol2 As Collection
    Public Shared Mbr1 As MBRDoubleVar
    Public Shared Mbr2 As MBRDoubleVar

    Sub New()
    End Sub
    ''' <summary>
    ''' Cuts a polyline or union outline into closed regions, first adding links between vertices at
    ''' about the same height. Results are appended to UnionObjs, so entries the caller passed in
    ''' are kept. Any other block type returns at once and leaves UnionObjs unchanged.
    ''' </summary>
    Public Shared Sub FGGraphy(ByVal CadObj As CadCore, ByVal graphy As GraphicsBlock, ByRef UnionObjs() As GraphicsBlock)
        Dim BasePt As PointDouble = Nothing
        Dim otherPt As PointDouble = Nothing
        Dim TempSource As New GraphicsBlockDataClass
        Dim tmpCol As New Collection, PsCol As Collection
        Dim addedCol As New Collection

        Dim Parts() As PointDouble = Nothing
        Dim i As Integer, j As Integer, PartsUnion() As PointLong = Nothing
        If TypeOf graphy Is PolyLineBlock Then
            Parts = CType(graphy, PolyLineBlock).ps
        ElseIf TypeOf graphy Is UnionBlock Then
            ' UnionTransOrderPs fills Parts with the union's points; Parts must come back
            ' non-null, since the loops below read Parts.Length.
            UnionTransOrderPs(graphy, Parts)
        Else
            Exit Sub
        End If
        ' Groups vertices whose Y values differ by less than 1, under the key CInt(Y) of the first
        ' vertex of the pair. Example: for (0,0),(10,0.4),(10,10),(0,10.2),(0,0), pair 0-1 creates
        ' key "0" with both points, pair 0-4 adds the last point, and pair 1-4 is skipped because
        ' "0|4" is already recorded. Pair 2-3 then creates key "10".
        For i = 0 To Parts.Length - 2
            For j = i + 1 To Parts.Length - 1
                If Math.Abs(Parts(i).Y - Parts(j).Y) < 1 Then
                    PsCol = New Collection
                    If tmpCol.Contains(CInt(Parts(i).Y).ToString) Then
                        PsCol = tmpCol(CInt(Parts(i).Y).ToString)
                        ' addedCol records key|index pairs so a vertex met again from a later i is
                        ' not added to the same group twice.
                        If Not addedCol.Contains(CInt(Parts(i).Y).ToString & "|" & j.ToString) Then
                            PsCol.Add(Parts(j))
                            addedCol.Add(j, CInt(Parts(i).Y).ToString & "|" & j.ToString)
                        End If
                    Else
                        PsCol.Add(Parts(i))
                        PsCol.Add(Parts(j))
                        ' Because the key comes from Parts(i), which of two near heights comes
                        ' first decides the group: Y 0.4 paired with a later 1.3 is filed under
                        ' "0", while 1.3 first would file under "1".
                        tmpCol.Add(PsCol, CInt(Parts(i).Y).ToString)
                        addedCol.Add(i, CInt(Parts(i).Y).ToString & "|" & i.ToString)
                        addedCol.Add(j, CInt(Parts(i).Y).ToString & "|" & j.ToString)
                    End If
                End If
            Next j

        Next

        ' Only the polyline branch uses the groups built above; for a union, each member object is
        ' drawn as it is, arcs included.
        If TypeOf graphy Is PolyLineBlock Then
            Parts = CType(graphy, PolyLineBlock).ps
            For i = 0 To Parts.Length - 2
                TempSource.DrawLine(Parts(i), Parts(i + 1))
            Next i
            ' Chains each group's points in the order they were collected, so a group of n points
            ' adds n-1 lines. In the example, group "0" adds (0,0)-(10,0.4) and (10,0.4)-(0,0).
            For i = 1 To tmpCol.Count
                PsCol = tmpCol(i)
                For j = 1 To PsCol.Count - 1
                    TempSource.DrawLine(PsCol(j), PsCol(j + 1))
                Next
            Next
        ElseIf TypeOf graphy Is UnionBlock Then
            For i = 1 To CType(graphy, UnionBlock).data.Count
                TempSource.DrawObj(CType(graphy, UnionBlock).data.Item(i))
            Next i
        Else
            Exit Sub
        End If
        ' CloseClassNew works from the line keys and block info gathered in TempSource, so SetData
        ' must run before GetAllClose. colPolygon stays Nothing unless GetAllClose fills it, which
        ' the check below handles.
        Dim clsPolygonClose As New CloseClassNew
        Dim colPolygon() As Collection = Nothing
        clsPolygonClose.SetData(TempSource.Tkeylist, TempSource.BlockInfoDic)
        clsPolygonClose.GetAllClose(colPolygon)
        If colPolygon Is Nothing = False Then
            For i = 0 To colPolygon.Length - 1
                Dim uuObj As UnionBlock = Nothing
                clsPolygonClose.UnionPsToUnion(colPolygon(i), uuObj)
                ' The caller's array grows one slot at a time, so the first region lands at index
                ' 0 and later ones follow any existing entries.
                If UnionObjs Is Nothing Then
                    ReDim Preserve UnionObjs(0)
                Else
                    ReDim Preserve UnionObjs(UnionObjs.Length)
                End If
                UnionObjs(UnionObjs.Length - 1) = uuObj
            Next i
        End If
        clsPolygonClose = Nothing
        TempSource = Nothing
    End Sub
    ''' <summary>
    ''' Finds the smaller regions formed where a shape's own lines cross, keeping only split pieces
    ''' whose midpoint lies inside the shape. Areapath, built from the same graphy, is that inside
    ''' test and is disposed on both return paths. As in FGGraphy, results are appended to
    ''' UnionObjs. Other block types return without changing it.
    ''' </summary>
    Public Shared Sub FGMinGraphy(ByVal CadObj As CadCore, ByVal graphy As GraphicsBlock, ByRef UnionObjs() As GraphicsBlock)
        Dim Areapath As New GraphicsPath
        GraphyTransPath(graphy, Areapath)
        Dim BasePt As PointDouble = Nothing
        Dim otherPt As PointDouble = Nothing
        Dim TempSource As New GraphicsBlockDataClass
        Dim tmpCol As New Collection, PsCol As Collection
        If TypeOf graphy Is PolyLineBlock Then
            Dim Parts() As PointDouble, PartsUnion() As PointLong = Nothing
            Parts = CType(graphy, PolyLineBlock).ps
            For i = 0 To Parts.Length - 2
                TempSource.DrawLine(Parts(i), Parts(i + 1))
                ' Each segment i is tested against every other segment j, so n vertices cost about
                ' n squared intersection tests. A crossing that falls on an end of segment i, as
                ' at a shared vertex, adds nothing.
                For j = 0 To Parts.Length - 2
                    If i = j Then Continue For
                    Dim pt As PointDouble = GetTowLineIntersecPt(Parts(i), Parts(i + 1), Parts(j), Parts(j + 1))
                    If IsPtDblNothing(pt) Then Continue For
                    If IsSamePoint(pt, Parts(i)) OrElse IsSamePoint(pt, Parts(i + 1)) Then Continue For
                    ' When IsBreakLine accepts the crossing on segment j, the piece of segment i
                    ' from the crossing to its nearer end is added as a separate line, giving the
                    ' closing step a vertex to turn at. Example: segment (0,0)-(10,0) crossed at
                    ' (7,0) gives dis1 7 and dis2 3, so (7,0)-(10,0) is the candidate.
                    If IsBreakLine(Parts(j), Parts(j + 1), pt) Then
                        Dim dis1 As Double = CalcDistance(Parts(i), pt)
                        Dim dis2 As Double = CalcDistance(Parts(i + 1), pt)
                        If dis1 > dis2 Then
                            Dim TempNew As PointDouble
                            TempNew = New PointDouble((pt.X + Parts(i + 1).X) / 2, (pt.Y + Parts(i + 1).Y) / 2)
                            ' The piece is added only when its midpoint, (8.5,0) in the example,
                            ' is inside the path; GraphicsPath tests in single precision, hence
                            ' CSng.
                            If Areapath.IsVisible(CSng(TempNew.X), CSng(TempNew.Y)) = True Then
                                TempSource.DrawLine(pt, Parts(i + 1))
                            End If
                        Else
                            Dim TempNew As New PointDouble((pt.X + Parts(i).X) / 2, (pt.Y + Parts(i).Y) / 2)
                            If Areapath.IsVisible(CSng(TempNew.X), CSng(TempNew.Y)) = True Then
                                TempSource.DrawLine(pt, Parts(i))
                            End If
                        End If
                    End If
                Next j
            Next i
        ElseIf TypeOf graphy Is UnionBlock Then
            ' Arcs are held back from this pass. Each other member is drawn, then tested against
            ' every other member for a crossing that is not at its own ends.
            Dim j As Integer
            For j = 1 To CType(graphy, UnionBlock).data.Count
                Dim Obj2 As GraphicsBlock = CType(graphy, UnionBlock).data(j)
                If TypeOf Obj2 Is ArcBlock Then Continue For
                TempSource.DrawObj(Obj2)
                Dim lineBeg As New PointDouble, lineEnd As New PointDouble
                Obj2.GetBegEndPoint(lineBeg, lineEnd)
                For i = 1 To CType(graphy, UnionBlock).data.Count
                    If j = i Then Continue For
                    Dim Obj As GraphicsBlock = CType(graphy, UnionBlock).data(i)
                    Dim ptTow = GetTowGraphyPt(Obj2, Obj)
                    If IsPtDblNothing(ptTow) Then Continue For
                    If IsSamePoint(ptTow, lineBeg) OrElse IsSamePoint(ptTow, lineEnd) Then Continue For
                    ' Against a line member, the nearer-end piece of Obj2 is added with no inside
                    ' test, unlike the polyline branch above.
                    If TypeOf Obj Is PolyLineBlock Then
                        Dim ObjBeg As New PointDouble, ObjEnd As New PointDouble
                        Obj.GetBegEndPoint(ObjBeg, ObjEnd)
                        If IsBreakLine(ObjBeg, ObjEnd, ptTow) Then
                            If TypeOf Obj2 Is PolyLineBlock Then
                                Dim dis1 As Double = CalcDistance(lineBeg, ptTow)
                                Dim dis2 As Double = CalcDistance(lineEnd, ptTow)
                                If dis1 > dis2 Then
                                    TempSource.DrawLine(ptTow, lineEnd)
                                Else
                                    TempSource.DrawLine(ptTow, lineBeg)
                                End If
                            End If
                        End If
                    Else
                        ' Any member that is not a polyline is read as an ArcBlock here, so the
                        ' union must hold only polylines and arcs, or the cast throws. The arc's
                        ' angles are mirrored and swapped before IsBreakArc: Start 30 and End 90
                        ' become 270 and 330.
                        Dim oriPt As PointDouble = GetOriginPtByMbr(Obj.DblMbr)
                        Dim radius As Double = GetRadiusByMbr(Obj.DblMbr)
                        Dim StartAng As Double = 360 - CType(Obj, ArcBlock).EndAng
                        Dim EndAng As Double = 360 - CType(Obj, ArcBlock).StartAng
                        If IsBreakArc(oriPt, radius, StartAng, EndAng, ptTow) Then
                            If TypeOf Obj2 Is PolyLineBlock Then
                                Dim dis1 As Double = CalcDistance(lineBeg, ptTow)
                                Dim dis2 As Double = CalcDistance(lineEnd, ptTow)
                                If dis1 > dis2 Then
                                    TempSource.DrawLine(ptTow, lineEnd)
                                Else
                                    TempSource.DrawLine(ptTow, lineBeg)
                                End If
                            End If
                        End If
                    End If
                Next i
            Next j
            ' Arcs are drawn only after every line and split piece has been added.
            For j = 1 To CType(graphy, UnionBlock).data.Count
                Dim Obj2 As GraphicsBlock = CType(graphy, UnionBlock).data(j)
                If TypeOf Obj2 Is ArcBlock Then
                    TempSource.DrawObj(Obj2)
                End If
            Next j
        Else
            If Areapath IsNot Nothing Then Areapath.Dispose()
            Exit Sub
        End If
        Dim clsPolygonClose As New CloseClassNew
        Dim colPolygon() As Collection = Nothing
        clsPolygonClose.SetData(TempSource.Tkeylist, TempSource.BlockInfoDic)
        clsPolygonClose.GetAllClose(colPolygon)
        If colPolygon Is Nothing = False Then
            For i = 0 To colPolygon.Length - 1

                Dim uuObj As UnionBlock = Nothing
                clsPolygonClose.UnionPsToUnion(colPolygon(i), uuObj)
                If UnionObjs Is Nothing Then
                    ReDim Preserve UnionObjs(0)
                Else
                    ReDim Preserve UnionObjs(UnionObjs.Length)
                End If
                UnionObjs(UnionObjs.Length - 1) = uuObj
            Next i
        End If
        clsPolygonClose = Nothing
        TempSource = Nothing
        If Areapath IsNot Nothing Then Areapath.Dispose()
    End Sub
    ''' <summary>
    ''' Works like the three-argument FGMinGraphy, but keeps each added piece only if
    ''' LayerObjectClass.IsFullContain finds it fully inside maxObj, rather than testing its
    ''' midpoint against graphy. For a union, it first merges overlapping collinear line pairs into
    ''' single lines. The crossing pass then runs over that reduced list.
    ''' </summary>
    Public Shared Sub FGMinGraphy(ByVal CadObj As CadCore, ByVal graphy As GraphicsBlock, ByVal maxObj As GraphicsBlock, ByRef UnionObjs() As GraphicsBlock)
        Dim Areapath As New GraphicsPath
        GraphyTransPath(graphy, Areapath)

        Dim BasePt As PointDouble = Nothing
        Dim otherPt As PointDouble = Nothing
        Dim TempSource As New GraphicsBlockDataClass
        Dim tmpCol As New Collection, PsCol As Collection
        If TypeOf graphy Is PolyLineBlock Then
            Dim Parts() As PointDouble = Nothing, PartsUnion() As PointLong
            Parts = CType(graphy, PolyLineBlock).ps
            For i = 0 To Parts.Length - 2
                TempSource.DrawLine(Parts(i), Parts(i + 1))
                For j = 0 To Parts.Length - 2
                    If i = j Then Continue For
                    Dim pt As PointDouble = GetTowLineIntersecPt(Parts(i), Parts(i + 1), Parts(j), Parts(j + 1))
                    If IsPtDblNothing(pt) Then Continue For
                    If IsSamePoint(pt, Parts(i)) OrElse IsSamePoint(pt, Parts(i + 1)) Then Continue For
                    If IsBreakLine(Parts(j), Parts(j + 1), pt) Then
                        Dim dis1 As Double = CalcDistance(Parts(i), pt)
                        Dim dis2 As Double = CalcDistance(Parts(i + 1), pt)
                        If dis1 > dis2 Then
                            Dim objTemp As GraphicsBlock = ConstructGraphy(pt, Parts(i + 1))
                            ' When maxObj does not contain the piece, Continue For moves on to the
                            ' next j and the piece is dropped.
                            If LayerObjectClass.IsFullContain(maxObj, objTemp) = False Then Continue For
                            TempSource.DrawLine(pt, Parts(i + 1))
                        Else
                            Dim objTemp As GraphicsBlock = ConstructGraphy(pt, Parts(i))
                            If LayerObjectClass.IsFullContain(maxObj, objTemp) = False Then Continue For
                            TempSource.DrawLine(pt, Parts(i))
                        End If
                    End If
                Next j
            Next i
        ElseIf TypeOf graphy Is UnionBlock Then
            ' UnionObjsTemp gathers the members after merging. colTemp holds the indices already
            ' merged, keyed by their index text, so each member takes part in at most one merge.
            Dim UnionObjsTemp() As GraphicsBlock = Nothing
            Dim colTemp As New Collection
            ' The outer loop stops one short of the last member, which has no later partner; that
            ' member is added after the loop if it was not merged.
            For j = 1 To CType(graphy, UnionBlock).data.Count - 1
                If colTemp.Contains(j.ToString) Then Continue For
                Dim Obj2 As GraphicsBlock = CType(graphy, UnionBlock).data(j)
                Dim i As Integer = 0
                For i = j + 1 To CType(graphy, UnionBlock).data.Count
                    If colTemp.Contains(i.ToString) Then Continue For
                    Dim Obj1 As GraphicsBlock = CType(graphy, UnionBlock).data(i)
                    If Not TypeOf Obj1 Is PolyLineBlock OrElse Not TypeOf Obj2 Is PolyLineBlock Then Continue For
                    Dim lineBeg1 As New PointDouble, lineEnd1 As New PointDouble
                    Dim lineBeg2 As New PointDouble, lineEnd2 As New PointDouble
                    Obj2.GetBegEndPoint(lineBeg1, lineEnd1)
                    Obj1.GetBegEndPoint(lineBeg2, lineEnd2)
                    Dim ang1 As Double = GetLineAngle(lineBeg1, lineEnd1)
                    Dim ang2 As Double = GetLineAngle(lineBeg2, lineEnd2)
                    ' Two polylines merge only when IsSameAngle matches their angles and IsOnLine
                    ' puts Obj2's start on Obj1's line.
                    If LayerObjectClass.IsSameAngle(ang1, ang2) = True Then
                        If IsOnLine(lineBeg1, lineBeg2, lineEnd2) = True Then
                            Dim lineBegTemp As New PointDouble, lineEndTemp As New PointDouble
                            Dim dis1 As Double = 0, dis2 As Double = 0, distance As Double = 0
                            ' Finds the merged span. lineEndTemp is the end of Obj1 farther from
                            ' Obj2's start. lineBegTemp is Obj2's end if that end is farther still
                            ' from lineEndTemp, else Obj2's start. Example: Obj2 (0,0)-(4,0) and
                            ' Obj1 (2,0)-(6,0) give dis1 2 and dis2 6, so the far end is (6,0).
                            ' (4,0) is 2 from it, not more than 6, so the merged line is
                            ' (0,0)-(6,0).
                            dis1 = CalcDistance(lineBeg1, lineBeg2)
                            dis2 = CalcDistance(lineBeg1, lineEnd2)
                            If dis1 > dis2 Then
                                lineEndTemp = lineBeg2
                                distance = dis1
                            Else
                                distance = dis2
                                lineEndTemp = lineEnd2
                            End If
                            dis1 = CalcDistance(lineEnd1, lineEndTemp)
                            If dis1 > distance Then
                                lineBegTemp = lineEnd1
                            Else
                                lineBegTemp = lineBeg1
                            End If
                            Dim ptTemp As New PointDouble((lineBegTemp.X + lineEndTemp.X) / 2, (lineBegTemp.Y + lineEndTemp.Y) / 2)
                            ' A merged line whose midpoint, (3,0) in the example, is outside
                            ' graphy's path is not used. The search moves to the next i with
                            ' neither member marked.
                            If Areapath.IsVisible(CSng(ptTemp.X), CSng(ptTemp.Y)) = False Then Continue For
                            Dim objTemp1 As GraphicsBlock = ConstructGraphy(lineEndTemp, lineBegTemp)
                            If UnionObjsTemp Is Nothing Then
                                ReDim Preserve UnionObjsTemp(0)
                            Else
                                ReDim Preserve UnionObjsTemp(UnionObjsTemp.Length)
                            End If
                            UnionObjsTemp(UnionObjsTemp.Length - 1) = objTemp1
                            ' Both indices are marked as merged, and Exit For leaves i at the
                            ' partner's index, which the check below uses to tell a merge from a
                            ' full pass.
                            colTemp.Add(j, j.ToString)
                            colTemp.Add(i, i.ToString)
                            Exit For
                        End If
                    End If
                Next i
                ' i passes data.Count only when the inner loop ran to its end without a merge, so
                ' Obj2 is kept unchanged. A member skipped at the top of the j loop never reaches
                ' here, since its merged line is already stored.
                If i > CType(graphy, UnionBlock).data.Count Then
                    If UnionObjsTemp Is Nothing Then
                        ReDim Preserve UnionObjsTemp(0)
                    Else
                        ReDim Preserve UnionObjsTemp(UnionObjsTemp.Length)
                    End If
                    UnionObjsTemp(UnionObjsTemp.Length - 1) = Obj2
                End If
            Next j
            ' Adds the last member unless it was merged as an earlier member's partner. A
            ' one-member union reaches here with that member alone.
            If colTemp.Contains(CType(graphy, UnionBlock).data.Count.ToString) = False Then
                If UnionObjsTemp Is Nothing Then
                    ReDim Preserve UnionObjsTemp(0)
                Else
                    ReDim Preserve UnionObjsTemp(UnionObjsTemp.Length)
                End If
                UnionObjsTemp(UnionObjsTemp.Length - 1) = CType(graphy, UnionBlock).data.Item(CType(graphy, UnionBlock).data.Count)
            End If
            ' Runs the same crossing pass as the other overload, now over the 0-based merged list,
            ' with every added piece required to lie fully inside maxObj.
            For j = 0 To UnionObjsTemp.Length - 1
                Dim Obj2 As GraphicsBlock = UnionObjsTemp(j)
                If TypeOf Obj2 Is ArcBlock Then Continue For

                TempSource.DrawObj(Obj2)
                Dim lineBeg As New PointDouble, lineEnd As New PointDouble
                Obj2.GetBegEndPoint(lineBeg, lineEnd)
                For i = 0 To UnionObjsTemp.Length - 1
                    If j = i Then Continue For
                    Dim Obj As GraphicsBlock = UnionObjsTemp(i)
                    Dim ptTow = GetTowGraphyPt(Obj2, Obj)
                    If IsPtDblNothing(ptTow) Then Continue For
                    If IsSamePoint(ptTow, lineBeg) OrElse IsSamePoint(ptTow, lineEnd) Then Continue For
                    If TypeOf Obj Is PolyLineBlock Then
                        Dim ObjBeg As New PointDouble, ObjEnd As New PointDouble
                        Obj.GetBegEndPoint(ObjBeg, ObjEnd)
                        If IsBreakLine(ObjBeg, ObjEnd, ptTow) Then
                            If TypeOf Obj2 Is PolyLineBlock Then
                                Dim dis1 As Double = CalcDistance(lineBeg, ptTow)
                                Dim dis2 As Double = CalcDistance(lineEnd, ptTow)
                                If dis1 > dis2 Then
                                    Dim objTemp As GraphicsBlock = ConstructGraphy(ptTow, lineEnd)
                                    If LayerObjectClass.IsFullContain(maxObj, objTemp) = False Then Continue For
                                    TempSource.DrawLine(ptTow, lineEnd)
                                Else
                                    Dim objTemp As GraphicsBlock = ConstructGraphy(ptTow, lineBeg)
                                    If LayerObjectClass.IsFullContain(maxObj, objTemp) = False Then Continue For
                                    TempSource.DrawLine(ptTow, lineBeg)
                                End If
                            End If
                        End If
                    Else
                        ' As above, a non-polyline entry is read as an ArcBlock, with mirrored and
                        ' swapped angles.
                        Dim oriPt As PointDouble = GetOriginPtByMbr(Obj.DblMbr)
                        Dim radius As Double = GetRadiusByMbr(Obj.DblMbr)
                        Dim StartAng As Double = 360 - CType(Obj, ArcBlock).EndAng
                        Dim EndAng As Double = 360 - CType(Obj, ArcBlock).StartAng
                        If IsBreakArc(oriPt, radius, StartAng, EndAng, ptTow) Then
                            If TypeOf Obj2 Is PolyLineBlock Then
                                Dim dis1 As Double = CalcDistance(lineBeg, ptTow)
                                Dim dis2 As Double = CalcDistance(lineEnd, ptTow)
                                If dis1 > dis2 Then
                                    Dim objTemp As GraphicsBlock = ConstructGraphy(ptTow, lineEnd)
                                    If LayerObjectClass.IsFullContain(maxObj, objTemp) = False Then Continue For
                                    TempSource.DrawLine(ptTow, lineEnd)
                                Else
                                    Dim objTemp As GraphicsBlock = ConstructGraphy(ptTow, lineBeg)
                                    If LayerObjectClass.IsFullContain(maxObj, objTemp) = False Then Continue For
                                    TempSource.DrawLine(ptTow, lineBeg)
                                End If
                            End If
                        End If
                    End If
                Next i
            Next j
            For j = 0 To UnionObjsTemp.Length - 1
                Dim Obj2 As GraphicsBlock = UnionObjsTemp(j)
                If TypeOf Obj2 Is ArcBlock Then
                    TempSource.DrawObj(Obj2)
                End If
            Next j
        Else
            If Areapath IsNot Nothing Then Areapath.Dispose()
            Exit Sub
        End If
        ' Closed loops from the lines and arcs drawn above become UnionBlocks appended to the
        ' caller's array, one slot per loop.
        Dim clsPolygonClose As New CloseClassNew
        Dim colPolygon() As Collection = Nothing
        clsPolygonClose.SetData(TempSource.Tkeylist, TempSource.BlockInfoDic)
        clsPolygonClose.GetAllClose(colPolygon)
        If colPolygon Is Nothing = False Then
            For i = 0 To colPolygon.Length - 1

                Dim uuObj As UnionBlock = Nothing
                clsPolygonClose.UnionPsToUnion(colPolygon(i), uuObj)
                If UnionObjs Is Nothing Then
                    ReDim Preserve UnionObjs(0)
                Else
                    ReDim Preserve UnionObjs(UnionObjs.Length)
                End If
                UnionObjs(UnionObjs.Length - 1) = uuObj
            Next i
        End If
        clsPolygonClose = Nothing
        TempSource = Nothing
        If Areapath IsNot Nothing Then Areapath.Dispose()
    End Sub
    ''' <summary>
    ''' Returns True when either shape fully contains the other, or when GetOverLineArc reports at
    ''' least one line or arc in overlap. It returns False for a null argument or when no path can
    ''' be built from srcObj. The last GetOverLineArc argument is True here, unlike in IsOverGraphy1
    ''' and IsAreaOverArea.
    ''' </summary>
    Public Shared Function IsOverGraphy(ByVal srcObj As GraphicsBlock, ByVal destObj As GraphicsBlock) As Boolean
        If srcObj Is Nothing Or destObj Is Nothing Then Return False
        If LayerObjectClass.IsFullContain(srcObj, destObj) = True Or LayerObjectClass.IsFullContain(destObj, srcObj) = True Then Return True
        Dim Areapath As GraphicsPath = Nothing
        GraphyTransPath(srcObj, Areapath)
        If Areapath Is Nothing Then Return False
        Dim destObjPs() As PointDouble = Nothing
        Dim srcObjArcAry As Collection = Nothing, arcPt As Collection = Nothing
        Dim destObjArcAry As Collection = Nothing
        ' GetMbrByAreaObj returns each shape's bounding box and fills a Collection through its
        ' second argument; GetOverLineArc takes both.
        Dim Mbr1 As MBRDoubleVar = GetMbrByAreaObj(srcObj, arcPt)
        Dim Mbr2 As MBRDoubleVar = GetMbrByAreaObj(destObj, srcObjArcAry)
        Dim OverObjLine() As PolyLineBlock = Nothing
        Dim OverObjArc() As ArcBlock = Nothing
        GetOverLineArc(destObj, Mbr2, srcObjArcAry, srcObj, Mbr1, arcPt, Areapath, OverObjLine, OverObjArc, True)
        ' The path is released before the result is decided; only the two output arrays are read
        ' afterwards.
        Areapath.Dispose()
        Areapath = Nothing
        ' Overlap means that at least one of the two output arrays was filled.
        If OverObjLine Is Nothing AndAlso OverObjArc Is Nothing Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Tests whether a shape touches a bounding box, choosing the test by block type: each polyline
    ''' segment, the arc itself, the ellipse's box, each union member, or the text's box. Any other
    ''' type returns False. A polyline returns at its first overlapping segment; one with a single
    ''' point has no segments and gives False.
    ''' </summary>
    Public Shared Function IsGraphyOverMbr(ByVal Obj As GraphicsBlock, ByVal mbr As MBRDoubleVar) As Boolean
        If TypeOf Obj Is PolyLineBlock Then
            For i = 0 To CType(Obj, PolyLineBlock).ps.Length - 2
                If IsLineOverMbr(CType(Obj, PolyLineBlock).ps(i), CType(Obj, PolyLineBlock).ps(i + 1), mbr) = True Then
                    Return True
                End If
            Next i
            Return False
        ElseIf TypeOf Obj Is ArcBlock Then
            Return IsArcOverMbr(CType(Obj, ArcBlock), mbr)
        ElseIf TypeOf Obj Is EllipseBlock Then
            Return IsMbrOver(Obj.DblMbr, mbr)
        ElseIf TypeOf Obj Is UnionBlock Then
            For i = 1 To CType(Obj, UnionBlock).data.Count
                Dim Obj2 As GraphicsBlock = CType(Obj, UnionBlock).data(i)
                ' Union members other than polylines go to IsArcOverMbr, and Option Strict Off
                ' lets the GraphicsBlock be narrowed implicitly for that call.
                If TypeOf Obj2 Is PolyLineBlock Then
                    If IsLineOverMbr(Obj2, mbr) = True Then
                        Return True
                    End If
                Else
                    If IsArcOverMbr(Obj2, mbr) = True Then
                        Return True
                    End If
                End If
            Next i
            Return False
        ElseIf TypeOf Obj Is TextObjectBlock Then
            ' Text is judged by the box GetMbrByAreaObj gives it, not by its insertion point.
            Dim pt As New PointDouble(CType(Obj, TextObjectBlock).X, CType(Obj, TextObjectBlock).Y)
            Dim mbr2 As MBRDoubleVar = GetMbrByAreaObj(Obj)
            Return IsMbrOver(mbr2, mbr)
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Follows the same steps as IsOverGraphy, but passes False as the last GetOverLineArc
    ''' argument.
    ''' </summary>
    Public Shared Function IsOverGraphy1(ByVal srcObj As GraphicsBlock, ByVal destObj As GraphicsBlock) As Boolean
        If srcObj Is Nothing Or destObj Is Nothing Then Return False
        If LayerObjectClass.IsFullContain(srcObj, destObj) = True Or LayerObjectClass.IsFullContain(destObj, srcObj) = True Then Return True
        Dim Areapath As GraphicsPath = Nothing
        GraphyTransPath(srcObj, Areapath)
        If Areapath Is Nothing Then Return False
        Dim destObjPs() As PointDouble = Nothing
        Dim srcObjArcAry As Collection = Nothing, arcPt As Collection = Nothing
        Dim destObjArcAry As Collection = Nothing
        Dim Mbr1 As MBRDoubleVar = GetMbrByAreaObj(srcObj, arcPt)
        Dim Mbr2 As MBRDoubleVar = GetMbrByAreaObj(destObj, destObjArcAry)
        Dim OverObjLine() As PolyLineBlock = Nothing
        Dim OverObjArc() As ArcBlock = Nothing

        GetOverLineArc(destObj, Mbr2, destObjArcAry, srcObj, Mbr1, arcPt, Areapath, OverObjLine, OverObjArc, False)
        Areapath.Dispose()
        Areapath = Nothing
        If OverObjLine Is Nothing AndAlso OverObjArc Is Nothing Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Same as IsOverGraphy1, except that the containment shortcut uses IsAreaFullContain in both
    ''' directions instead of LayerObjectClass.IsFullContain.
    ''' </summary>
    Public Shared Function IsAreaOverArea(ByVal srcObj As GraphicsBlock, ByVal destObj As GraphicsBlock) As Boolean
        If srcObj Is Nothing Or destObj Is Nothing Then Return False
        If IsAreaFullContain(srcObj, destObj) = True Or IsAreaFullContain(destObj, srcObj) = True Then Return True
        Dim Areapath As GraphicsPath = Nothing
        GraphyTransPath(srcObj, Areapath)
        If Areapath Is Nothing Then Return False
        Dim destObjPs() As PointDouble = Nothing
        Dim srcObjArcAry As Collection = Nothing, arcPt As Collection = Nothing
        Dim destObjArcAry As Collection = Nothing
        Dim Mbr1 As MBRDoubleVar = GetMbrByAreaObj(srcObj, arcPt)
        Dim Mbr2 As MBRDoubleVar = GetMbrByAreaObj(destObj, destObjArcAry)
        Dim OverObjLine() As PolyLineBlock = Nothing
        Dim OverObjArc() As ArcBlock = Nothing
        GetOverLineArc(destObj, Mbr2, destObjArcAry, srcObj, Mbr1, arcPt, Areapath, OverObjLine, OverObjArc, False)
        Areapath.Dispose()
        Areapath = Nothing
        If OverObjLine Is Nothing AndAlso OverObjArc Is Nothing Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Puts the area first, so its outline becomes the path that the line is checked against inside
    ''' IsOverGraphy.
    ''' </summary>
    Public Shared Function IsLineOverAreaGraphy(ByVal lineObj As GraphicsBlock, ByVal AreaObj As GraphicsBlock) As Boolean
        Return IsOverGraphy(AreaObj, lineObj)
    End Function

End Class
