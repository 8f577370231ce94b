' Finds closed regions formed by the lines and arcs of the given layers by treating each object as
' one straight edge between its begin and end points and walking the resulting planar graph.
' GetAllPts fills a collection of nodes keyed "X,Y", each holding its outgoing edges. GetAllArea
' or GetCloseArea then start walks that GetNextPoint advances by taking the sharpest left or right
' turn at each node, and GetOneArea cuts the closed loop out of the walked points. Left and right
' marks on each directed edge are shared by all walks on one graph, so the same face is not traced
' twice. Init must supply the CadCore object before any public method runs.
Imports MapFileCoreLib
Imports System.Drawing

Public Class CloseArea
    Private CadObj As CadCore
    Private CoreObj As MIGraphy
    Public Sub New()

    End Sub

    Public Sub Init(ByVal obj1 As CadCore, ByVal obj2 As MIGraphy)
        CadObj = obj1
        CoreObj = obj2
    End Sub

    ''' <summary>
    ''' 获得内封闭区域
    ''' </summary>
    Public Sub GetInnerArea(ByVal FNOs As Integer(), ByRef CloseGraphy() As GraphicsBlock)
        Dim i As Integer

        ' Both directions of every edge from all layers go into one graph, so a region may be
        ' bounded by objects from different layers.
        Dim AllPS As New Collection
        For i = 0 To FNOs.Length - 1
            GetAllPts(FNOs(i), AllPS)
        Next
        Dim AllCloseArea As New Collection
        GetAllArea(AllPS, AllCloseArea)

        Dim gp As New Drawing2D.GraphicsPath

        Dim v As PolyLineBlock
        Dim j, k As Integer
        ' An area counts as inner when no other traced area has all of its vertices inside it;
        ' only vertices are tested, not the edges between them.
        For i = 1 To AllCloseArea.Count
            v = AllCloseArea.Item(i)
            ' One path is reused for every candidate; without Reset the polygons would accumulate
            ' and widen the containment test.
            gp.Reset()
            gp.AddPolygon(v.ToSingle)
            For j = 1 To AllCloseArea.Count
                If i <> j Then
                    v = AllCloseArea.Item(j)
                    For k = 0 To v.ps.Length - 1
                        If Not gp.IsVisible(v.ps(k).GetPointF) Then
                            Exit For
                        End If
                    Next
                    ' k equals the point count only when the vertex loop ran to completion,
                    ' meaning every vertex of area j lies inside area i.
                    If k = v.ps.Length Then
                        Exit For
                    End If
                End If
            Next

            ' j passes Count only if the search finished without finding a contained area.
            ' Example: with three areas where area 1 encloses areas 2 and 3, areas 2 and 3 are
            ' returned and area 1 is not.
            If j > AllCloseArea.Count Then
                ' Results are appended to whatever array the caller passed in, growing it by one
                ' element each time.
                If CloseGraphy Is Nothing Then
                    ReDim CloseGraphy(0)
                Else
                    ReDim Preserve CloseGraphy(CloseGraphy.Length)
                End If
                CloseGraphy(CloseGraphy.Length - 1) = AllCloseArea.Item(i)
            End If
        Next
        gp.Dispose()
    End Sub

    ''' <summary>
    ''' 获得外封闭区域
    ''' </summary>
    Public Sub GetOuterArea(ByVal FNOs As Integer(), ByRef CloseGraphy() As GraphicsBlock)
        Dim i As Integer

        Dim AllPS As New Collection
        For i = 0 To FNOs.Length - 1
            GetAllPts(FNOs(i), AllPS)
        Next
        Dim AllCloseArea As New Collection
        GetAllArea(AllPS, AllCloseArea)

        Dim gp As New Drawing2D.GraphicsPath
        Dim v As PolyLineBlock
        Dim j, k As Integer
        ' Same containment search as GetInnerArea with the opposite selection: an area is kept
        ' when at least one other area lies wholly inside it, so in the three-area example only
        ' area 1 is returned.
        For i = 1 To AllCloseArea.Count
            v = AllCloseArea.Item(i)
            gp.Reset()
            gp.AddPolygon(v.ToSingle)
            For j = 1 To AllCloseArea.Count
                If i <> j Then
                    v = AllCloseArea.Item(j)
                    For k = 0 To v.ps.Length - 1
                        If Not gp.IsVisible(v.ps(k).GetPointF) Then
                            Exit For
                        End If
                    Next
                    If k = v.ps.Length Then
                        Exit For
                    End If
                End If
            Next

            If j <= AllCloseArea.Count Then
                If CloseGraphy Is Nothing Then
                    ReDim CloseGraphy(0)
                Else
                    ReDim Preserve CloseGraphy(CloseGraphy.Length)
                End If
                CloseGraphy(CloseGraphy.Length - 1) = AllCloseArea.Item(i)
            End If
        Next
        gp.Dispose()
    End Sub

    ''' <summary>
    ''' 获得外封闭区域组成的fid
    ''' </summary>
    Public Sub GetOuterFnoFid(ByVal FNOs As Integer(), ByRef ResultFnoFid() As CloseFnoFid)
        Dim i As Integer

        Dim AllPS As New Collection
        For i = 0 To FNOs.Length - 1
            GetAllPts(FNOs(i), AllPS)
        Next
        Dim AllCloseArea As New Collection
        GetAllArea(AllPS, AllCloseArea)

        Dim gp As New Drawing2D.GraphicsPath
        Dim v As PolyLineBlock
        Dim j, k As Integer
        Dim n As Integer
        Dim cp As ClosePoint
        ' Selects the same areas as GetOuterArea but reports the objects forming each one instead
        ' of the polygon.
        For i = 1 To AllCloseArea.Count
            v = AllCloseArea.Item(i)
            gp.Reset()
            gp.AddPolygon(v.ToSingle)
            For j = 1 To AllCloseArea.Count
                If i <> j Then
                    v = AllCloseArea.Item(j)
                    For k = 0 To v.ps.Length - 1
                        If Not gp.IsVisible(v.ps(k).GetPointF) Then
                            Exit For
                        End If
                    Next
                    If k = v.ps.Length Then
                        Exit For
                    End If
                End If
            Next

            If j <= AllCloseArea.Count Then
                If ResultFnoFid Is Nothing Then
                    ReDim ResultFnoFid(0)
                Else
                    ReDim Preserve ResultFnoFid(ResultFnoFid.Length)
                End If
                n = ResultFnoFid.Length - 1
                ResultFnoFid(n) = New CloseFnoFid

                v = AllCloseArea.Item(i)
                ' A closed polygon of n points has n-1 edges, so both arrays get n-1 slots, one
                ' per edge.
                ReDim ResultFnoFid(n).FNOs(v.ps.Length - 2)
                ReDim ResultFnoFid(n).FIDs(v.ps.Length - 2)
                For j = 0 To ResultFnoFid(n).FNOs.Length - 1
                    ' Each edge is looked up by its start node and then by its end point to
                    ' recover the layer number and id of the object that produced it; if two
                    ' objects share both endpoints, only the first one added is found.
                    cp = CType(AllPS.Item(v.ps(j).X & "," & v.ps(j).Y), CloseLine).value(v.ps(j + 1).X & "," & v.ps(j + 1).Y)
                    ResultFnoFid(n).FNOs(j) = cp.fno
                    ResultFnoFid(n).FIDs(j) = cp.fid
                Next
            End If
        Next
        gp.Dispose()
    End Sub

    ''' <summary>
    ''' An edge already walked with the same hand has been part of a traced face, so the walk is
    ''' skipped.
    ''' </summary>
    Private Sub GetOneArea(ByRef AllPS As Collection, ByRef AllCloseArea As Collection, ByRef ResultPT As Collection, ByRef CurPoint As ClosePoint, ByVal LeftHand As Boolean)
        If LeftHand AndAlso CurPoint.LeftHand Then
            Exit Sub
        End If
        If Not LeftHand AndAlso CurPoint.RightHand Then
            Exit Sub
        End If

        Dim j As Integer
        ' GetNextPoint appends to ResultPT and moves CurPoint forward until the walk revisits a
        ' point, hits a dead end, or meets an edge already used by the opposite walk.
        Do While GetNextPoint(AllPS, ResultPT, CurPoint, LeftHand)
        Loop

        ' The loop is the tail of ResultPT starting at the first earlier copy of the last point.
        ' Example: A,B,C,D,B gives j=2 and polygon B,C,D,B; the leading A is a spur and is
        ' dropped.
        For j = 1 To ResultPT.Count
            If CType(ResultPT.Item(j), Point) = CType(ResultPT.Item(ResultPT.Count), Point) Then
                ' Count-j is the number of edges in the loop, and two or fewer cannot enclose an
                ' area. A walk that stopped without repeating a point matches only at j=Count,
                ' giving zero, so it adds nothing.
                If ResultPT.Count - j <= 2 Then
                    Exit For
                Else
                    Dim v As New PolyLineBlock

                    ReDim v.ps(ResultPT.Count - j)
                    Dim i As Integer
                    For i = 0 To v.ps.Length - 1
                        v.ps(i).EqualTo(CType(ResultPT.Item(j + i), Point))
                    Next
                    ' A right-hand walk can reproduce exactly the polygon most recently added; an
                    ' identical point sequence is skipped rather than stored twice.
                    If LeftHand = False AndAlso AllCloseArea.Count > 0 Then
                        Dim v2 As PolyLineBlock = AllCloseArea.Item(AllCloseArea.Count)
                        If v2.ps.Length = v.ps.Length Then
                            For i = 0 To v2.ps.Length - 1
                                If v2.ps(i).X <> v.ps(i).X OrElse v2.ps(i).Y <> v.ps(i).Y Then
                                    Exit For
                                End If
                            Next
                            If i = v2.ps.Length Then
                                Exit For
                            End If
                        End If
                    End If
                    AllCloseArea.Add(v)
                    Exit Sub
                End If
            End If
        Next
    End Sub

    Private Sub GetAllArea(ByRef AllPS As Collection, ByRef AllCloseArea As Collection)
        Dim BeginLine As CloseLine
        Dim BeginPoint As ClosePoint
        Dim j As Integer
        Dim ResultPT As New Collection
        ' Every directed edge seeds one left walk and one right walk; the shared edge marks make
        ' most of these exit at once after their face is known.
        For j = 1 To AllPS.Count
            BeginLine = AllPS.Item(j)
            For Each BeginPoint In BeginLine.value
                ' BeginPoint is passed ByRef and GetNextPoint replaces it with each edge it steps
                ' onto, so the original edge is saved here and restored before the right walk.
                Dim cpt As ClosePoint = BeginPoint

                ResultPT.Clear()
                ResultPT.Add(BeginLine.key, BeginLine.key.X & "," & BeginLine.key.Y)
                ' If the edge returns to its own start point, that key already exists, so the
                ' point is added without a key to avoid a duplicate-key error.
                If ResultPT.Contains(BeginPoint.ToPoint.X & "," & BeginPoint.ToPoint.Y) Then
                    ResultPT.Add(BeginPoint.ToPoint)
                Else
                    ResultPT.Add(BeginPoint.ToPoint, BeginPoint.ToPoint.X & "," & BeginPoint.ToPoint.Y)
                End If
                GetOneArea(AllPS, AllCloseArea, ResultPT, BeginPoint, True)

                BeginPoint = cpt
                ResultPT.Clear()
                ResultPT.Add(BeginLine.key, BeginLine.key.X & "," & BeginLine.key.Y)
                If ResultPT.Contains(BeginPoint.ToPoint.X & "," & BeginPoint.ToPoint.Y) Then
                    ResultPT.Add(BeginPoint.ToPoint)
                Else
                    ResultPT.Add(BeginPoint.ToPoint, BeginPoint.ToPoint.X & "," & BeginPoint.ToPoint.Y)
                End If
                GetOneArea(AllPS, AllCloseArea, ResultPT, BeginPoint, False)
            Next
        Next
    End Sub

    ''' <summary>
    ''' 获得指定坐标点所在的封闭区域
    ''' </summary>
    Public Sub GetCloseAreaByPoint(ByVal FNOs As Integer(), ByVal pt As Point, ByRef CloseGraphy() As GraphicsBlock)
        Dim i, j As Integer
        Dim FNOList() As Integer
        Dim OBJ As GraphicsBlock
        Dim v As PolyLineBlock
        Dim v2 As ArcBlock
        Dim fno1 As Integer
        Dim fid1 As Integer
        Dim des As Double = Double.MaxValue
        Dim pt1, pt2 As Point
        ' Finds the nearest object crossed by a vertical ray from pt toward larger Y: each layer
        ' is queried for objects in a narrow box above pt, and the smallest crossing value wins.
        For i = 0 To FNOs.Length - 1
            FNOList = Nothing
            CadObj.GetLayerObj(FNOs(i), pt.X, pt.Y, pt.X, pt.Y + 1000000, FNOList, True)
            If Not FNOList Is Nothing Then
                For j = 0 To FNOList.Length - 1
                    OBJ = CadObj.GetObjValue(FNOs(i), FNOList(j))
                    If TypeOf (OBJ) Is PolyLineBlock Then
                        v = OBJ
                        pt1.X = pt.X
                        pt1.Y = Integer.MaxValue
                        ' Only the first segment of a polyline is intersected, using its first two
                        ' points.
                        MathClass.LineCross(pt, pt1, v.ps(0).GetPoint, v.ps(1).GetPoint, pt2, True)
                        If pt2.Y < des Then
                            fno1 = FNOs(i)
                            fid1 = FNOList(j)
                            des = pt2.Y
                        End If
                    ElseIf TypeOf (OBJ) Is ArcBlock Then
                        v2 = OBJ
                        Dim rs As New Collection
                        MathClass.LineArc(pt.X, pt.Y, pt.X, Integer.MaxValue, v2.DblMbr.XMin, v2.DblMbr.YMin, v2.DblMbr.XMax, v2.DblMbr.YMax, v2.StartAng, v2.EndAng, rs, True)
                        ' For an arc, the crossing value is taken from the second entry of rs, and
                        ' only when LineArc returns exactly two values.
                        If rs.Count = 2 Then
                            If CDbl(rs.Item(2)) < des Then
                                fno1 = FNOs(i)
                                fid1 = FNOList(j)
                                des = rs.Item(2)
                            End If
                        End If
                    End If
                Next
            End If
        Next

        ' A layer number of zero here means no object was hit, and CloseGraphy is left untouched.
        If fno1 <> 0 Then
            Dim AllPS As New Collection
            For i = 0 To FNOs.Length - 1
                GetAllPts(FNOs(i), AllPS)
            Next

            Dim pt11, pt22 As Point
            OBJ = CadObj.GetObjValue(fno1, fid1)
            OBJ.GetBegEndPoint(pt11, pt22)
            Dim AllCloseArea As New Collection
            Dim gp As New Drawing2D.GraphicsPath
            ' The hit object's begin-to-end edge is walked first as a left-hand face, which is
            ' accepted only if it encloses pt; otherwise the right-hand face on the other side of
            ' the same edge is tried.
            GetCloseArea(AllPS, pt11, pt22, True, AllCloseArea)
            Dim pl As PolyLineBlock
            If AllCloseArea.Count = 1 Then
                pl = AllCloseArea.Item(1)
                gp.AddPolygon(pl.ToSingle)
                If gp.IsVisible(pt) Then
                    ' A match replaces the caller's array with this single result rather than
                    ' appending to it.
                    ReDim CloseGraphy(0)
                    CloseGraphy(0) = pl
                    gp.Dispose()
                    Exit Sub
                End If
            End If
            AllCloseArea.Clear()
            GetCloseArea(AllPS, pt11, pt22, False, AllCloseArea)
            If AllCloseArea.Count = 1 Then
                pl = AllCloseArea.Item(1)
                gp.AddPolygon(pl.ToSingle)
                If gp.IsVisible(pt) Then
                    ReDim CloseGraphy(0)
                    CloseGraphy(0) = pl
                    gp.Dispose()
                    Exit Sub
                End If
            End If
            gp.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' 获得指定直线所在的封闭区域
    ''' </summary>
    Private Sub GetCloseArea(ByRef AllPs As Collection, ByVal pt1 As Point, ByVal pt2 As Point, ByVal LeftHand As Boolean, ByVal ResultArea As Collection)
        Dim BeginLine As CloseLine
        Dim EndPoint As ClosePoint
        Dim key As String
        key = pt1.X & "," & pt1.Y
        ' Collection.Item raises an error for a missing key, so pt1 and pt2 must be the endpoints
        ' of an object already in AllPs.
        BeginLine = AllPs.Item(key)
        key = pt2.X & "," & pt2.Y
        EndPoint = BeginLine.value(key)
        If LeftHand AndAlso EndPoint.LeftHand Then
            Exit Sub
        End If
        If Not LeftHand AndAlso EndPoint.RightHand Then
            Exit Sub
        End If

        Dim ResultPT As New Collection
        ResultPT.Add(BeginLine.key, BeginLine.key.X & "," & BeginLine.key.Y)
        If ResultPT.Contains(EndPoint.ToPoint.X & "," & EndPoint.ToPoint.Y) Then
            ResultPT.Add(EndPoint.ToPoint)
        Else
            ResultPT.Add(EndPoint.ToPoint, EndPoint.ToPoint.X & "," & EndPoint.ToPoint.Y)
        End If
        GetOneArea(AllPs, ResultArea, ResultPT, EndPoint, LeftHand)
    End Sub

    Private Sub GetAllPts(ByVal fno As Integer, ByRef AllPs As Collection)
        Dim FidList() As Integer
        Dim OBJ As GraphicsBlock
        Dim pt1 As Point
        Dim pt2 As Point
        Dim i As Integer

        FidList = Nothing
        CadObj.GetAllObjs(fno, FidList)
        ' Only polylines and arcs become edges. Both directions are added so that every node lists
        ' all of its neighbours.
        If FidList Is Nothing = False Then
            For i = 0 To FidList.Length - 1
                OBJ = CadObj.GetObjValue(fno, FidList(i))
                If TypeOf (OBJ) Is PolyLineBlock OrElse TypeOf (OBJ) Is ArcBlock Then
                    OBJ.GetBegEndPoint(pt1, pt2)

                    AddLinkNode(fno, FidList(i), AllPs, pt1, pt2)
                    AddLinkNode(fno, FidList(i), AllPs, pt2, pt1)
                End If
            Next
        End If
    End Sub

    Private Sub AddLinkNode(ByVal fno As Integer, ByVal fid As Integer, ByRef AllPs As Collection, ByVal pt1 As Point, ByVal pt2 As Point)
        Dim cl As CloseLine
        Dim pd As ClosePoint
        Dim KeyString As String

        ' Nodes are keyed by their coordinate string, so endpoints join only when their
        ' coordinates are exactly equal.
        KeyString = pt1.X & "," & pt1.Y
        If AllPs.Contains(KeyString) Then
            cl = AllPs.Item(KeyString)
        Else
            cl = New CloseLine
            cl.key = pt1
            AllPs.Add(cl, KeyString)
        End If

        KeyString = pt2.X & "," & pt2.Y
        ' A second object joining the same two points is ignored, and the edge keeps the first
        ' object's layer number and id.
        If Not cl.value.Contains(KeyString) Then
            pd = New ClosePoint
            pd.fno = fno
            pd.fid = fid
            pd.ToPoint.X = pt2.X
            pd.ToPoint.Y = pt2.Y
            ' The angle is computed from the far point pt2 and this node pt1; GetNextPoint adds
            ' 180 degrees to it.
            pd.Angle = MathClass.GetLineAngle(pt2, pt1)
            cl.value.Add(pd, KeyString)
        End If
    End Sub

    ''' <summary>
    ''' 获得下一个点 
    ''' </summary>
    ''' <param name="AllPs">所有线段集合</param>
    ''' <param name="ResultPT">点集合</param>
    ''' <param name="CurPoint">当前点</param>
    ''' <param name="LeftHand">是否左转</param>
    Private Function GetNextPoint(ByRef AllPs As Collection, ByRef ResultPT As Collection, ByRef CurPoint As ClosePoint, ByVal LeftHand As Boolean) As Boolean
        Dim key As String
        Dim ang As Integer
        Dim cl As CloseLine
        Dim MaxPT As ClosePoint
        Dim cp As ClosePoint
        Dim des As Double
        Dim cpt As ClosePoint

        ' The incoming edge is marked before the next one is chosen, so that GetOneArea and later
        ' walks see it as used for this hand.
        key = CurPoint.ToPoint.X & "," & CurPoint.ToPoint.Y
        cl = AllPs.Item(key)
        If LeftHand Then
            CurPoint.LeftHand = True
        Else
            CurPoint.RightHand = True
        End If

        ' ang is the incoming edge's angle turned half a circle and wrapped into 0 to 359; each
        ' outgoing edge's turn is measured from it.
        ang = CurPoint.Angle + 180
        If ang >= 360 Then
            ang -= 360
        End If
        MaxPT = Nothing
        If LeftHand Then
            des = Integer.MaxValue
            For Each cp In cl.value
                ' The edge back to the previous node, the second-to-last entry of ResultPT, is
                ' excluded so a walk never simply reverses.
                If CType(ResultPT.Item(ResultPT.Count - 1), Point) <> cp.ToPoint Then
                    cpt = cp
                    ' Each candidate's offset from ang is normalised to 0..359; the left walk
                    ' takes the smallest and the right walk the largest. Example: ang=90 with
                    ' candidates at 120 and 45 gives 30 and 315, so left picks 120 and right picks
                    ' 45.
                    Dim j As Integer = cpt.Angle - ang
                    If j < 0 Then
                        j += 360
                    End If
                    If j < des Then
                        des = j
                        MaxPT = cpt
                    End If
                End If
            Next
        Else
            des = Integer.MinValue
            For Each cp In cl.value
                If CType(ResultPT.Item(ResultPT.Count - 1), Point) <> cp.ToPoint Then
                    cpt = cp
                    Dim j As Integer = cpt.Angle - ang
                    If j < 0 Then
                        j += 360
                    End If
                    If j > des Then
                        des = j
                        MaxPT = cpt
                    End If
                End If
            Next

        End If

        ' No candidate means a dead end, which ends the walk.
        If MaxPT Is Nothing Then
            Return False
        End If

        key = MaxPT.ToPoint.X & "," & MaxPT.ToPoint.Y
        cl = AllPs.Item(key)
        key = CurPoint.ToPoint.X & "," & CurPoint.ToPoint.Y
        cp = cl.value(key)
        ' Walking cur to next on the left traces the same face as walking next to cur on the
        ' right. The reverse edge's opposite mark therefore stops the face from being traced
        ' again, and that mark is set below for later walks.
        If LeftHand AndAlso cp.RightHand Then
            Return False
        ElseIf (Not LeftHand) AndAlso cp.LeftHand Then
            Return False
        End If

        CurPoint = MaxPT
        If LeftHand Then
            cp.RightHand = True
        Else
            cp.LeftHand = True
        End If
        ' Reaching a point already in ResultPT closes the loop: the point is added without a key,
        ' since its key is taken, and the walk stops.
        If ResultPT.Contains(MaxPT.ToPoint.X & "," & MaxPT.ToPoint.Y) Then
            ResultPT.Add(MaxPT.ToPoint)
            Return False
        Else
            ResultPT.Add(MaxPT.ToPoint, MaxPT.ToPoint.X & "," & MaxPT.ToPoint.Y)
            Return True
        End If
    End Function
End Class
