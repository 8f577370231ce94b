Imports CadLib
Imports GraphicsMathLib

''' <summary>
''' Joins annotation texts to the leader graphics that point from them. It holds two pools, one
''' of texts and one of graphics, each a quad tree; grouping takes what it uses out of the pools,
''' so later, looser passes see only what is left.
''' </summary>
Public Class UnionGraphyClass
    ''' <summary>A leader: its graphics (first the one met at the text) and its texts (first the head text).</summary>
    Public Class GraphicsGroupClass
        Public GraphyObjs As New List(Of GraphicsBlock)
        Public TextList As New List(Of TextObjectBlock)
        ''' <summary>The text sits across its graphic, so callers build a search line of their own.</summary>
        Public ConstructLine As Boolean = False
    End Class

    Public Shared graphyQuadTree As New QuadTreeClass
    Public Shared textQuadTree As New QuadTreeClass

    ''' <summary>Fills the pools; a pool whose list is Nothing keeps what it holds.</summary>
    Public Shared Sub Init(texts As List(Of TextObjectBlock), graphys As List(Of GraphicsBlock))
        If texts IsNot Nothing Then
            textQuadTree = New QuadTreeClass
            AddTexts(texts)
        End If
        If graphys IsNot Nothing Then
            graphyQuadTree = New QuadTreeClass
            AddGraphys(graphys)
        End If
    End Sub

    Public Shared Sub AddTexts(texts As List(Of TextObjectBlock))
        If texts Is Nothing Then Return
        For Each t In texts
            textQuadTree.InsertObj(NextId(textQuadTree), t)
        Next
    End Sub

    Public Shared Sub AddGraphys(graphys As List(Of GraphicsBlock))
        If graphys Is Nothing Then Return
        For Each g In graphys
            graphyQuadTree.InsertObj(NextId(graphyQuadTree), g)
        Next
    End Sub

    Public Shared Function GetAllTexts() As List(Of TextObjectBlock)
        Return AllOf(textQuadTree).Select(Function(kv) CType(kv.Value, TextObjectBlock)).ToList()
    End Function

    Public Shared Function GetAllGraphics() As List(Of GraphicsBlock)
        Return AllOf(graphyQuadTree).Select(Function(kv) kv.Value).ToList()
    End Function

    ''' <summary>
    ''' One grouping pass. For each pooled text it takes the nearest pooled graphic that serves as
    ''' its leader:
    ''' chainLines - graphics joined end to end with the leader join the group; without it only a
    ''' lone graphic (joined end to end with no other) serves, so a bent leader waits for a
    ''' chaining pass;
    ''' sameAngle - the leader (a straight line) must run along the text;
    ''' textOnLine - the text must sit on the leader (within one text height), else a leader end
    ''' must lie within distance of the text;
    ''' multiText - other pooled texts sitting on the leader join the group;
    ''' constructLine - the leader must cross the text, and the group is marked ConstructLine;
    ''' removeUsed - used texts and graphics leave the pools.
    ''' </summary>
    Public Shared Function UnionTextAndGraphy(distance As Double, chainLines As Boolean, sameAngle As Boolean, textOnLine As Boolean, multiText As Boolean, constructLine As Boolean, removeUsed As Boolean) As List(Of GraphicsGroupClass)
        Dim res As New List(Of GraphicsGroupClass)
        Dim usedGraphys As New HashSet(Of Integer)
        Dim usedTexts As New HashSet(Of Integer)
        Dim joined As New HashSet(Of Integer)
        If Not chainLines Then
            Dim pool = AllOf(graphyQuadTree)
            For Each a In pool
                If pool.Any(Function(b) b.Key <> a.Key AndAlso Touches(a.Value, b.Value)) Then joined.Add(a.Key)
            Next
        End If
        For Each tkv In AllOf(textQuadTree)
            If usedTexts.Contains(tkv.Key) Then Continue For
            Dim text As TextObjectBlock = tkv.Value
            Dim box As GraphicsBlock = CADCommTextClass.GetGraphyByText(text)
            Dim mid As PointDouble = CADCommTextClass.GetTextMidPt(text)
            Dim textH As Double = Math.Max(text.TextSize, 1)
            Dim bestId As Integer = -1, best As Double = Double.MaxValue
            For Each gkv In AllOf(graphyQuadTree)
                If usedGraphys.Contains(gkv.Key) OrElse joined.Contains(gkv.Key) Then Continue For
                Dim g As GraphicsBlock = gkv.Value
                If TypeOf g Is TextObjectBlock Then Continue For
                If sameAngle AndAlso Not RunsAlong(g, text.Angle) Then Continue For
                Dim d As Double = CADCommGraphyClass.GraphyToGraphyMinDistance(box, g)
                If constructLine Then
                    If Not CADCommGraphyClass.TowGrapsIsIntersect(box, g) Then Continue For
                    d = 0
                ElseIf textOnLine Then
                    If d > textH Then Continue For
                Else
                    d = EndDistance(g, mid)
                    If d > distance Then Continue For
                End If
                If d < best Then best = d : bestId = gkv.Key
            Next
            If bestId = -1 Then Continue For
            Dim group As New GraphicsGroupClass
            group.ConstructLine = constructLine
            group.GraphyObjs.Add(graphyQuadTree.GetGraphyById(bestId))
            group.TextList.Add(text)
            usedGraphys.Add(bestId)
            usedTexts.Add(tkv.Key)
            If chainLines Then
                For Each id In ChainIds(bestId, usedGraphys)
                    group.GraphyObjs.Add(graphyQuadTree.GetGraphyById(id))
                    usedGraphys.Add(id)
                Next
            End If
            If multiText Then
                For Each okv In AllOf(textQuadTree)
                    If usedTexts.Contains(okv.Key) Then Continue For
                    Dim other As TextObjectBlock = okv.Value
                    Dim obox = CADCommTextClass.GetGraphyByText(other)
                    If group.GraphyObjs.Any(Function(g) CADCommGraphyClass.GraphyToGraphyMinDistance(obox, g) <= Math.Max(other.TextSize, 1)) Then
                        group.TextList.Add(other)
                        usedTexts.Add(okv.Key)
                    End If
                Next
            End If
            res.Add(group)
        Next
        If removeUsed Then
            For Each id In usedGraphys : graphyQuadTree.DeleteObj(id) : Next
            For Each id In usedTexts : textQuadTree.DeleteObj(id) : Next
        End If
        Return res
    End Function

    ''' <summary>
    ''' The head text, then the pooled texts that run along it and lie within distance of it, of the
    ''' leader or of a text already found (so a stack of lines is taken whole). Callers put this
    ''' list in place of the head text, so it comes first. The found texts leave the pool.
    ''' </summary>
    Public Shared Function TextAndLineFindTexts(text As TextObjectBlock, line As GraphicsBlock, distance As Double) As List(Of TextObjectBlock)
        Dim found As New List(Of TextObjectBlock) From {text}
        Dim reach As New List(Of GraphicsBlock) From {CADCommTextClass.GetGraphyByText(text)}
        If line IsNot Nothing Then reach.Add(line)
        Dim added As Boolean = True
        While added
            added = False
            For Each kv In AllOf(textQuadTree)
                Dim t As TextObjectBlock = kv.Value
                If t Is text OrElse found.Contains(t) Then Continue For
                If Not CADComponentMath.IsSameAngle(t.Angle Mod 180, text.Angle Mod 180, 2) Then Continue For
                Dim tb = CADCommTextClass.GetGraphyByText(t)
                If reach.Any(Function(r) CADCommGraphyClass.GraphyToGraphyMinDistance(tb, r) <= distance) Then
                    found.Add(t)
                    reach.Add(tb)
                    textQuadTree.DeleteObj(kv.Key)
                    added = True
                End If
            Next
        End While
        Return found
    End Function

    ''' <summary>Clusters the pooled texts: texts whose boxes lie within distance join one cluster. The pool is emptied.</summary>
    Public Shared Function UnionTexts(distance As Double) As Dictionary(Of Integer, List(Of TextObjectBlock))
        Dim res As New Dictionary(Of Integer, List(Of TextObjectBlock))
        Dim left = AllOf(textQuadTree).Select(Function(kv) CType(kv.Value, TextObjectBlock)).ToList()
        Dim key As Integer = 0
        While left.Count > 0
            Dim cluster As New List(Of TextObjectBlock) From {left(0)}
            left.RemoveAt(0)
            Dim i As Integer = 0
            While i < cluster.Count
                Dim cb = CADCommTextClass.GetGraphyByText(cluster(i))
                For j = left.Count - 1 To 0 Step -1
                    If CADCommGraphyClass.GraphyToGraphyMinDistance(cb, CADCommTextClass.GetGraphyByText(left(j))) <= distance Then
                        cluster.Add(left(j))
                        left.RemoveAt(j)
                    End If
                Next
                i += 1
            End While
            res.Add(key, cluster)
            key += 1
        End While
        textQuadTree = New QuadTreeClass
        Return res
    End Function

    ''' <summary>
    ''' The id of the pooled graphic nearest the text within distance (the findIndex-th nearest),
    ''' skipping closed outlines when skipClosed; -1 when none. minLen gets its distance.
    ''' </summary>
    Public Shared Function GetGraphyIdByTextFind(text As TextObjectBlock, distance As Double, Optional skipClosed As Boolean = False, Optional ByRef minLen As Double = Double.MaxValue, Optional findIndex As Integer = 0) As Integer
        Dim box = CADCommTextClass.GetGraphyByText(text)
        Dim hits As New List(Of KeyValuePair(Of Integer, Double))
        For Each kv In AllOf(graphyQuadTree)
            If skipClosed AndAlso IsClosed(kv.Value) Then Continue For
            Dim d = CADCommGraphyClass.GraphyToGraphyMinDistance(box, kv.Value)
            If d <= distance Then hits.Add(New KeyValuePair(Of Integer, Double)(kv.Key, d))
        Next
        hits = hits.OrderBy(Function(h) h.Value).ToList()
        If findIndex < 0 OrElse findIndex >= hits.Count Then Return -1
        minLen = hits(findIndex).Value
        Return hits(findIndex).Key
    End Function

    ''' <summary>The id of the pooled outline that holds the text's middle point; -1 when none.</summary>
    Public Shared Function TextFindGraphyByIsVisible(text As TextObjectBlock) As Integer
        Dim mid = CADCommTextClass.GetTextMidPt(text)
        For Each kv In AllOf(graphyQuadTree)
            If IsClosed(kv.Value) AndAlso OverlayClass.IsPointInGraphy(kv.Value, mid) Then Return kv.Key
        Next
        Return -1
    End Function

    ''' <summary>
    ''' The id of the pooled graphic the leader points at: the one holding, or lying within
    ''' continueValue of, the leader end far from the text. With onlyOne, a second candidate
    ''' gives -1. isSameAngle and isVertical ask that the end segment reaches the graphic
    ''' along (isSameAngle) or across (isVertical) the text direction.
    ''' </summary>
    Public Shared Function BzLineFindGraphy(leader As List(Of GraphicsBlock), text As TextObjectBlock, isSameAngle As Boolean, isVertical As Boolean, onlyOne As Boolean, Optional continueValue As Integer = 0) As Integer
        Dim ids = FindAtFarEnd(leader, text, isSameAngle, isVertical, continueValue)
        If ids.Count = 0 Then Return -1
        If onlyOne AndAlso ids.Count > 1 Then Return -1
        Return ids(0)
    End Function

    ''' <summary>The ids of all pooled graphics the leader crosses (pipes under one label).</summary>
    Public Shared Function BzLineFindGraphys(leader As List(Of GraphicsBlock), text As TextObjectBlock, Optional isSameAngle As Boolean = False, Optional isVertical As Boolean = True, Optional onlyOne As Boolean = False, Optional continueValue As Integer = 0) As List(Of Integer)
        Dim res As New List(Of Integer)
        For Each kv In AllOf(graphyQuadTree)
            If leader.Contains(kv.Value) Then Continue For
            If leader.Any(Function(l) CADCommGraphyClass.TowGrapsIsIntersect(l, kv.Value)) Then res.Add(kv.Key)
        Next
        If onlyOne AndAlso res.Count > 1 Then res.RemoveRange(1, res.Count - 1)
        Return res
    End Function

    ''' <summary>Adds to the list every pooled graphic joined end to end with it, taking them out of the pool.</summary>
    Public Shared Sub UnionGraphyByEndToEnd(list As List(Of GraphicsBlock))
        Dim added As Boolean = True
        While added
            added = False
            For Each kv In AllOf(graphyQuadTree)
                If list.Contains(kv.Value) Then Continue For
                If list.Any(Function(g) Touches(g, kv.Value)) Then
                    list.Add(kv.Value)
                    graphyQuadTree.DeleteObj(kv.Key)
                    added = True
                End If
            Next
        End While
    End Sub

    ''' <summary>Drops repeated graphics and repeated texts from the pools.</summary>
    Public Shared Sub DeleteOverData()
        DeleteLineByOver()
        DeleteTextBySamePoint()
    End Sub

    ''' <summary>Drops pooled graphics that repeat another (same type, same end points).</summary>
    Public Shared Sub DeleteLineByOver()
        Dim items = AllOf(graphyQuadTree)
        For i = items.Count - 1 To 1 Step -1
            For j = 0 To i - 1
                If SameGraphy(items(i).Value, items(j).Value) Then
                    graphyQuadTree.DeleteObj(items(i).Key)
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>Drops pooled texts that repeat another (same string at the same point).</summary>
    Public Shared Sub DeleteTextBySamePoint()
        Dim items = AllOf(textQuadTree)
        For i = items.Count - 1 To 1 Step -1
            Dim a As TextObjectBlock = items(i).Value
            For j = 0 To i - 1
                Dim b As TextObjectBlock = items(j).Value
                If a.TextStr = b.TextStr AndAlso Math.Abs(a.X - b.X) < 1 AndAlso Math.Abs(a.Y - b.Y) < 1 Then
                    textQuadTree.DeleteObj(items(i).Key)
                    Exit For
                End If
            Next
        Next
    End Sub

    Private Shared Function AllOf(tree As QuadTreeClass) As List(Of KeyValuePair(Of Integer, GraphicsBlock))
        Dim all = tree.GetAllGraphy()
        If all Is Nothing Then Return New List(Of KeyValuePair(Of Integer, GraphicsBlock))
        Return all.OrderBy(Function(kv) kv.Key).ToList()
    End Function

    Private Shared Function NextId(tree As QuadTreeClass) As Integer
        Dim all = tree.GetAllGraphy()
        If all Is Nothing OrElse all.Count = 0 Then Return 1
        Return all.Keys.Max() + 1
    End Function

    Private Shared Function IsClosed(g As GraphicsBlock) As Boolean
        If TypeOf g Is UnionBlock OrElse TypeOf g Is EllipseBlock Then Return True
        If TypeOf g Is ArcBlock Then Return Math.Abs(CType(g, ArcBlock).EndAng - CType(g, ArcBlock).StartAng) >= 359.9
        Dim pl = TryCast(g, PolyLineBlock)
        Return pl IsNot Nothing AndAlso pl.ps.Length > 3 AndAlso CADComponentMath.IsSamePoint(pl.ps(0), pl.ps(pl.ps.Length - 1))
    End Function

    Private Shared Function RunsAlong(g As GraphicsBlock, angle As Double) As Boolean
        Dim pl = TryCast(g, PolyLineBlock)
        If pl Is Nothing OrElse pl.ps.Length <> 2 Then Return False
        Dim a = ComponentMath.GetLineAngle(pl.ps(0), pl.ps(1)) Mod 180
        Return CADComponentMath.IsSameAngle(a, angle Mod 180, 2) OrElse CADComponentMath.IsSameAngle(a + 180, angle Mod 180, 2) OrElse CADComponentMath.IsSameAngle(a, (angle Mod 180) + 180, 2)
    End Function

    Private Shared Function EndDistance(g As GraphicsBlock, pt As PointDouble) As Double
        Dim b As PointDouble, e As PointDouble
        g.GetBegEndPoint(b, e)
        Return Math.Min(ComponentMath.CalcDistance(b, pt), ComponentMath.CalcDistance(e, pt))
    End Function

    ''' <summary>The end points of an open graphic; False for outlines and texts, which have none.</summary>
    Private Shared Function EndsOf(g As GraphicsBlock, ByRef b As PointDouble, ByRef e As PointDouble) As Boolean
        If g Is Nothing OrElse TypeOf g Is UnionBlock OrElse TypeOf g Is EllipseBlock OrElse TypeOf g Is TextObjectBlock Then Return False
        g.GetBegEndPoint(b, e)
        Return True
    End Function

    Private Shared Function Touches(a As GraphicsBlock, b As GraphicsBlock) As Boolean
        Dim a1 As PointDouble, a2 As PointDouble, b1 As PointDouble, b2 As PointDouble
        If Not EndsOf(a, a1, a2) OrElse Not EndsOf(b, b1, b2) Then Return False
        Return CADComponentMath.IsSamePoint(a1, b1) OrElse CADComponentMath.IsSamePoint(a1, b2) OrElse
               CADComponentMath.IsSamePoint(a2, b1) OrElse CADComponentMath.IsSamePoint(a2, b2)
    End Function

    ''' <summary>Same type and same box; open graphics also need the same end points.</summary>
    Private Shared Function SameGraphy(a As GraphicsBlock, b As GraphicsBlock) As Boolean
        If a.GetType() IsNot b.GetType() Then Return False
        Dim ma = a.DblMbr, mb = b.DblMbr
        If Math.Abs(ma.XMin - mb.XMin) > 1 OrElse Math.Abs(ma.YMin - mb.YMin) > 1 OrElse
           Math.Abs(ma.XMax - mb.XMax) > 1 OrElse Math.Abs(ma.YMax - mb.YMax) > 1 Then Return False
        Dim a1 As PointDouble, a2 As PointDouble, b1 As PointDouble, b2 As PointDouble
        If Not EndsOf(a, a1, a2) OrElse Not EndsOf(b, b1, b2) Then Return True
        Return (CADComponentMath.IsSamePoint(a1, b1) AndAlso CADComponentMath.IsSamePoint(a2, b2)) OrElse
               (CADComponentMath.IsSamePoint(a1, b2) AndAlso CADComponentMath.IsSamePoint(a2, b1))
    End Function

    ''' <summary>Pooled graphics joined end to end with the start graphic, in the order met.</summary>
    Private Shared Function ChainIds(startId As Integer, used As HashSet(Of Integer)) As List(Of Integer)
        Dim res As New List(Of Integer)
        Dim chain As New List(Of GraphicsBlock) From {graphyQuadTree.GetGraphyById(startId)}
        Dim added As Boolean = True
        While added
            added = False
            For Each kv In AllOf(graphyQuadTree)
                If kv.Key = startId OrElse used.Contains(kv.Key) OrElse res.Contains(kv.Key) Then Continue For
                If chain.Any(Function(g) Touches(g, kv.Value)) Then
                    res.Add(kv.Key)
                    chain.Add(kv.Value)
                    added = True
                End If
            Next
        End While
        Return res
    End Function

    Private Shared Function FindAtFarEnd(leader As List(Of GraphicsBlock), text As TextObjectBlock, isSameAngle As Boolean, isVertical As Boolean, continueValue As Integer) As List(Of Integer)
        Dim res As New List(Of Integer)
        If leader Is Nothing OrElse leader.Count = 0 Then Return res
        Dim mid = CADCommTextClass.GetTextMidPt(text)
        Dim farPt As PointDouble = Nothing, farD As Double = -1, farSeg As GraphicsBlock = Nothing
        For Each l In leader
            Dim b As PointDouble, e As PointDouble
            l.GetBegEndPoint(b, e)
            For Each p In {b, e}
                Dim d = ComponentMath.CalcDistance(p, mid)
                If d > farD Then farD = d : farPt = p : farSeg = l
            Next
        Next
        If isSameAngle OrElse isVertical Then
            Dim pl = TryCast(farSeg, PolyLineBlock)
            If pl Is Nothing OrElse pl.ps.Length <> 2 Then Return res
            Dim along = RunsAlong(pl, text.Angle)
            If isSameAngle AndAlso Not along Then Return res
            If isVertical AndAlso Not isSameAngle AndAlso along Then Return res
        End If
        Dim near As New List(Of KeyValuePair(Of Integer, Double))
        For Each kv In AllOf(graphyQuadTree)
            If leader.Contains(kv.Value) Then Continue For
            Dim d As Double
            If IsClosed(kv.Value) AndAlso OverlayClass.IsPointInGraphy(kv.Value, farPt) Then
                d = 0
            Else
                d = CADComponentMath.GetPtToObjMinLen(farPt, kv.Value)
            End If
            If d <= Math.Max(continueValue, 1) Then near.Add(New KeyValuePair(Of Integer, Double)(kv.Key, d))
        Next
        Return near.OrderBy(Function(k) k.Value).Select(Function(k) k.Key).ToList()
    End Function
End Class
