' Finds closed outlines among line and arc pieces by building an endpoint adjacency: each new end
' point is appended to an ArrayList, found again through AllPsIndexOf, and paired with a
' Collection of the pieces that end there. A walk then goes from a piece to its far end, takes the
' other piece at that vertex, and repeats until it comes back round, gathering the pieces into a
' UnionBlock. SetUnionDblMbr is called on each union before it is returned. IsColseUnionObj checks
' whether an existing union forms one such loop, the ConstructAreaGraphy overloads and
' ConstructMaxAreaGraphy build loops from loose pieces, and the ConstructGraphy overloads wrap
' them. The adjacency is local to each call, so calls share no state.
Imports CadLib
Partial Public Class LayerObjectClass
  ''' <summary>
  ''' Returns True only when a walk from the first end point visits as many pieces as the union
  ''' holds, with every vertex it meets joining exactly two pieces. A Nothing or empty union gives
  ''' False, as does a vertex of any other degree or a walk that closes early. For example, two
  ''' separate triangles give a walk of 3 pieces against 6.
  ''' </summary>
  Public Shared Function IsColseUnionObj(union As UnionBlock) As Boolean
    '构建封闭区域
    Dim allps As New ArrayList
    Dim intIndex As Integer = 0
    Dim intTwoindex As Integer = 0
    Dim pt As PointDouble, twopt As PointDouble
    ' psColline(n) holds the pieces touching allps(n); the array is grown with ReDim Preserve each
    ' time a point is appended, so both keep the same length.
    Dim psColline() As Collection = Nothing
    If union IsNot Nothing Then
      For i As Integer = 1 To union.data.Count
        '先按照起点，相连接的线放在一个collecion集合中。
        Dim obj As GraphicsBlock = union.data.item(i)
        obj.GetBegEndPoint(pt, twopt)
        intIndex = LayerObjectClass.AllPsIndexOf(allps, pt)
        intTwoindex = LayerObjectClass.AllPsIndexOf(allps, twopt)
        If intIndex = -1 Then
          intIndex = allps.Add(pt)
          ReDim Preserve psColline(intIndex)
          psColline(intIndex) = New Collection
        End If
        If intTwoindex = -1 Then
          intTwoindex = allps.Add(twopt)
          ReDim Preserve psColline(intTwoindex)
          psColline(intTwoindex) = New Collection
        End If
        psColline(intIndex).Add(obj)
        psColline(intTwoindex).Add(obj)
      Next
    End If

    '首先找到封闭区域的第一点
    If allps.Count = 0 Then Return False
    Dim FirstPs As PointDouble = allps.Item(0)
    Dim closePt As PointDouble = FirstPs
    Dim index As Integer = LayerObjectClass.AllPsIndexOf(allps, closePt)
    Dim pscoll As Collection = psColline(index)
    ' The start vertex must join exactly two pieces: the first is walked from and the second marks
    ' the stop, so the walk goes round and ends on the piece that closes the loop.
    If pscoll Is Nothing Or pscoll.Count <> 2 Then Return False
    Dim lineObj1 As GraphicsBlock = pscoll.Item(1)
    Dim endObj As GraphicsBlock = pscoll.Item(2)
    Dim newUnion As New UnionBlock
    newUnion.data.Add(lineObj1)
    Dim lineobj As GraphicsBlock = lineObj1
    '找到同起始点直线的另一端顶点
    lineobj.GetBegEndPoint(pt, twopt)
    ' The next vertex is whichever end of the current piece is not the vertex just left.
    If ComponentMath.IsSamePoint(pt, FirstPs) Then
      closePt = twopt
    Else
      closePt = pt
    End If

    While Not LayerObjectClass.IsSameGraphy(lineobj, endObj)
      '寻找线段的另一顶点
      index = LayerObjectClass.AllPsIndexOf(allps, closePt)
      pscoll = psColline(index)
      If pscoll Is Nothing Or pscoll.Count <> 2 Then Return False
      Dim oneobj As GraphicsBlock = pscoll.Item(1)
      Dim nloneobj As GraphicsBlock = pscoll.Item(2)
      '寻找和线段不相同的另一线段
      If LayerObjectClass.IsSameGraphy(oneobj, lineobj) Then
        lineobj = nloneobj
        newUnion.data.Add(lineobj)
      ElseIf LayerObjectClass.IsSameGraphy(nloneobj, lineobj) Then
        lineobj = oneobj
        newUnion.data.Add(lineobj)
      Else
        Return False
      End If
      '将下一顶点找出
      lineobj.GetBegEndPoint(pt, twopt)
      If ComponentMath.IsSamePoint(pt, closePt) Then
        closePt = twopt
      Else
        closePt = pt
      End If
    End While
    ' A square of four pieces gives newUnion four members once the walk reaches the stop piece,
    ' matching the union and returning True.
    If union.data.Count = newUnion.data.Count Then Return True
    Return False
  End Function

  ''' <summary>
  ''' Collects every closed loop into reObjs, which stays Nothing when none is found. The pieces are
  ''' first passed to OverlayClass.BreakObjs, and only its outputs are used; zero-length lines are
  ''' skipped, but arcs are not.
  ''' </summary>
  Public Shared Sub ConstructAreaGraphy(LineObj() As PolyLineBlock, ArcObj() As ArcBlock, ByRef reObjs() As UnionBlock)
    reObjs = Nothing
    Dim breakLines() As PolyLineBlock = Nothing
    Dim breakArcs() As ArcBlock = Nothing
    OverlayClass.BreakObjs(LineObj, ArcObj, breakLines, breakArcs)
    LineObj = breakLines
    ArcObj = breakArcs
    Dim allps As New ArrayList
    Dim intIndex As Integer = 0
    Dim intTwoindex As Integer = 0
    Dim pt As PointDouble, twopt As PointDouble
    ' Here the adjacency is a keyed Collection whose key is the point index as text, so vertices
    ' can be removed later while their allps index stays valid.
    Dim psColline As New Collection
    Dim i As Integer
    If LineObj IsNot Nothing Then
      For i = 0 To LineObj.Length - 1
        If LineObj(i) Is Nothing Then Continue For
        LineObj(i).GetBegEndPoint(pt, twopt)
        If ComponentMath.IsSamePoint(pt, twopt) Then Continue For
        intIndex = LayerObjectClass.AllPsIndexOf(allps, pt)
        intTwoindex = LayerObjectClass.AllPsIndexOf(allps, twopt)
        If intIndex = -1 Then
          intIndex = allps.Add(pt)
          psColline.Add(New Collection, intIndex.ToString)
        End If
        If intTwoindex = -1 Then
          intTwoindex = allps.Add(twopt)
          psColline.Add(New Collection, intTwoindex.ToString)
        End If
        psColline.Item(intIndex.ToString).add(LineObj(i))
        psColline.Item(intTwoindex.ToString).add(LineObj(i))
      Next
    End If
    If ArcObj IsNot Nothing Then
      For i = 0 To ArcObj.Length - 1
        If ArcObj(i) Is Nothing Then Continue For
        ArcObj(i).GetBegEndPoint(pt, twopt)
        intIndex = LayerObjectClass.AllPsIndexOf(allps, pt)
        intTwoindex = LayerObjectClass.AllPsIndexOf(allps, twopt)
        If intIndex = -1 Then
          intIndex = allps.Add(pt)
          psColline.Add(New Collection, intIndex.ToString)
        End If
        If intTwoindex = -1 Then
          intTwoindex = allps.Add(twopt)
          psColline.Add(New Collection, intTwoindex.ToString)
        End If
        psColline.Item(intIndex.ToString).add(ArcObj(i))
        psColline.Item(intTwoindex.ToString).add(ArcObj(i))
      Next
    End If
    If allps.Count = 0 Then
      Exit Sub
    End If


    '首先找到第一个完全的封闭区域。
    Do While psColline.Count > 0
      ' Pruning removes a piece that is alone at some vertex from both of its end points and drops
      ' any vertex left empty. The scan then restarts, because removal shifts Collection
      ' positions. Removing one dangling piece can leave the next vertex with a single piece, so
      ' whole open tails vanish and only pieces on cycles remain.
      Dim i1 As Integer = 0
      For i1 = 1 To psColline.Count
        Dim pscoll As Collection = psColline.Item(i1)
        If pscoll.Count = 1 Then
          Dim tmpobj As GraphicsBlock = pscoll.Item(1)
          Dim tmppt As New PointDouble, tmptwopt As New PointDouble
          tmpobj.GetBegEndPoint(tmppt, tmptwopt)
          intIndex = LayerObjectClass.AllPsIndexOf(allps, tmppt)
          intTwoindex = LayerObjectClass.AllPsIndexOf(allps, tmptwopt)
          Dim tmppscoll As Collection = psColline.Item(intIndex.ToString)

          For j1 As Integer = 1 To tmppscoll.Count
            Dim nobj As GraphicsBlock = tmppscoll.Item(j1)
            If LayerObjectClass.IsSameGraphy(tmpobj, nobj) Then
              tmppscoll.Remove(j1)
              Exit For
            End If
          Next
          If CType(psColline.Item(intIndex.ToString), Collection).Count = 0 Then psColline.Remove(intIndex.ToString)
          tmppscoll = psColline.Item(intTwoindex.ToString)
          For j2 As Integer = 1 To tmppscoll.Count
            Dim nobj As GraphicsBlock = tmppscoll.Item(j2)
            If LayerObjectClass.IsSameGraphy(tmpobj, nobj) Then
              tmppscoll.Remove(j2)
              Exit For
            End If
          Next
          If CType(psColline.Item(intTwoindex.ToString), Collection).Count = 0 Then psColline.Remove(intTwoindex.ToString)
          ' Setting i1 to 0 before Exit For keeps the exit test below false, so another pass
          ' follows.
          i1 = 0
          Exit For
        End If
      Next
      ' Only a scan that finished without finding a lone piece leaves i1 at Count + 1, which ends
      ' the pruning.
      If i1 > psColline.Count Then
        Exit Do
      End If
      '找到完全的封闭区域，此时psColline还有数据，则将它们放入reObjs数组中。
    Loop
    ' Each pass traces one loop from the first remaining vertex and removes each vertex once it is
    ' left. The walk therefore stops on returning to a removed vertex or on reaching one with no
    ' other piece.
    While psColline.Count > 0
      Dim closePt As PointDouble = Nothing
      Dim index As Integer = 0
      Dim pscoll1 As Collection = psColline.Item(1)
      Dim startobj1 As GraphicsBlock = Nothing
      Dim curObj As GraphicsBlock = pscoll1.Item(1)
      curObj.GetBegEndPoint(pt, twopt)
      index = LayerObjectClass.AllPsIndexOf(allps, pt)
      ' The begin point of the first piece serves as the walk's origin and is removed at once, so
      ' arriving there again stops the walk.
      psColline.Remove(index.ToString)

      '寻找第一个线段
      Dim newUnion As New UnionBlock
      newUnion.data.Add(curObj)
      '寻找线段的另一顶点
      closePt = twopt

      While Not LayerObjectClass.IsSameGraphy(startobj1, curObj)
        '寻找线段的另一顶点
        index = LayerObjectClass.AllPsIndexOf(allps, closePt)
        ' A vertex already removed means the walk has closed on itself.
        If Not psColline.Contains(index.ToString) Then Exit While
        pscoll1 = psColline.Item(index.ToString)
        '寻找和线段不相同的另一线段
        For i = 1 To pscoll1.Count
          Dim Tlineobj As GraphicsBlock = pscoll1.Item(i)
          If LayerObjectClass.IsSameGraphy(Tlineobj, curObj) Then Continue For
          curObj = Tlineobj
          newUnion.data.Add(curObj)
          '将下一顶点找出
          curObj.GetBegEndPoint(pt, twopt)
          If ComponentMath.IsSamePoint(pt, closePt) Then
            closePt = twopt
          Else
            closePt = pt
          End If
          psColline.Remove(index.ToString)
          Exit For
        Next
        ' i past Count means every piece at this vertex was the current one, a dead end, so the
        ' vertex is dropped and the walk ends.
        If i > pscoll1.Count Then
          psColline.Remove(index.ToString)
          Exit While
        End If
      End While
      If newUnion.data.Count > 1 Then
        Dim content As GraphicsBlock = newUnion.data.Item(1)
        Dim lastcontent As GraphicsBlock = newUnion.data.Item(newUnion.data.Count)
        Dim pt1 As New PointDouble, pt2 As New PointDouble, pt3 As New PointDouble, pt4 As New PointDouble
        content.GetBegEndPoint(pt1, pt2)
        lastcontent.GetBegEndPoint(pt3, pt4)
        ' Take a square A-B-C-D started on A-B: the walk ends with D-A, pt1 is A, and D-A touches
        ' A, so all four pieces are stored as one loop.
        If ComponentMath.IsSamePoint(pt1, pt3) OrElse ComponentMath.IsSamePoint(pt1, pt4) Then
          LayerObjectClass.SetUnionDblMbr(newUnion)
          If reObjs Is Nothing Then
            ReDim reObjs(0)
          Else
            ' reObjs grows by one slot per loop found.
            ReDim Preserve reObjs(reObjs.Length)
          End If
          reObjs(reObjs.Length - 1) = newUnion
        ElseIf newUnion.data.Count > 2 AndAlso (ComponentMath.IsSamePoint(pt2, pt3) OrElse ComponentMath.IsSamePoint(pt2, pt4)) Then
          Dim loopUnion As New UnionBlock
          For j As Integer = 2 To newUnion.data.Count
            Dim seg As GraphicsBlock = newUnion.data.Item(j)
            loopUnion.data.Add(seg)
          Next
          newUnion = loopUnion
          LayerObjectClass.SetUnionDblMbr(newUnion)
          If reObjs Is Nothing Then
            ReDim reObjs(0)
          Else
            ReDim Preserve reObjs(reObjs.Length)
          End If
          reObjs(reObjs.Length - 1) = newUnion
        Else
        End If

      End If
    End While
  End Sub

  ''' <summary>
  ''' Returns the first single loop found, or Nothing. Unlike the Sub, it does not break the pieces
  ''' first and does no pruning. The start is the first vertex in allps with exactly two pieces: the
  ''' first starts the walk and the second ends it.
  ''' </summary>
  Public Shared Function ConstructAreaGraphy(LineObj() As PolyLineBlock, ArcObj() As ArcBlock) As GraphicsBlock
    '构建封闭区域
    Dim allps As New ArrayList
    Dim intIndex As Integer = 0
    Dim intTwoindex As Integer = 0
    Dim pt As PointDouble, twopt As PointDouble
    Dim psColline() As Collection = Nothing
    If LineObj IsNot Nothing Then
      For i As Integer = 0 To LineObj.Length - 1
        If LineObj(i) Is Nothing Then Continue For
        LineObj(i).GetBegEndPoint(pt, twopt)
        If ComponentMath.IsSamePoint(pt, twopt) Then Continue For
        intIndex = LayerObjectClass.AllPsIndexOf(allps, pt)
        intTwoindex = LayerObjectClass.AllPsIndexOf(allps, twopt)
        If intIndex = -1 Then
          intIndex = allps.Add(pt)
          ReDim Preserve psColline(intIndex)
          psColline(intIndex) = New Collection
        End If
        If intTwoindex = -1 Then
          intTwoindex = allps.Add(twopt)
          ReDim Preserve psColline(intTwoindex)
          psColline(intTwoindex) = New Collection
        End If
        psColline(intIndex).Add(LineObj(i))
        psColline(intTwoindex).Add(LineObj(i))
      Next
    End If
    If ArcObj IsNot Nothing Then
      For i As Integer = 0 To ArcObj.Length - 1
        If ArcObj(i) Is Nothing Then Continue For
        ArcObj(i).GetBegEndPoint(pt, twopt)
        intIndex = LayerObjectClass.AllPsIndexOf(allps, pt)
        intTwoindex = LayerObjectClass.AllPsIndexOf(allps, twopt)
        If intIndex = -1 Then
          intIndex = allps.Add(pt)
          ReDim Preserve psColline(intIndex)
          psColline(intIndex) = New Collection
        End If
        If intTwoindex = -1 Then
          intTwoindex = allps.Add(twopt)
          ReDim Preserve psColline(intTwoindex)
          psColline(intTwoindex) = New Collection
        End If
        psColline(intIndex).Add(ArcObj(i))
        psColline(intTwoindex).Add(ArcObj(i))
      Next
    End If
    '首先找到封闭区域的第一点
    If allps.Count = 0 Then Return Nothing
    Dim closePt As New PointDouble
    Dim index As Integer = 0
    Dim pscoll As Collection = Nothing
    Dim startobj As GraphicsBlock = Nothing
    Dim endObj As GraphicsBlock = Nothing
    Dim k As Integer = 0
    For k = 0 To allps.Count - 1
      closePt = allps.Item(k)
      index = LayerObjectClass.AllPsIndexOf(allps, closePt)
      pscoll = psColline(index)
      If pscoll Is Nothing Or pscoll.Count <> 2 Then Continue For
      startobj = pscoll.Item(1)
      endObj = pscoll.Item(2)
      Exit For
    Next
    ' k reaches allps.Count only when no vertex joins exactly two pieces.
    If k > allps.Count - 1 Then Return Nothing
    Dim newUnion As New UnionBlock
    newUnion.data.Add(startobj)
    Dim curObj As GraphicsBlock = startobj
    Dim lineobjMax As Integer
    '找到同起始点直线的另一端顶点
    curObj.GetBegEndPoint(pt, twopt)
    If ComponentMath.IsSamePoint(pt, closePt) Then
      closePt = twopt
    Else
      closePt = pt
    End If
    If LineObj IsNot Nothing Then
      ' lineobjMax is the total input length, counting Nothing and zero-length entries. It caps
      ' the walk so a path that never meets endObj still stops: 3 lines and 2 arcs allow at most 5
      ' members before Nothing is returned.
      lineobjMax += LineObj.Length
    End If
    If ArcObj IsNot Nothing Then
      lineobjMax += ArcObj.Length
    End If
    While Not LayerObjectClass.IsSameGraphy(curObj, endObj)
      '寻找线段的另一顶点
      index = LayerObjectClass.AllPsIndexOf(allps, closePt)
      pscoll = psColline(index)
      If pscoll Is Nothing Then Return Nothing
      Dim j As Integer = 0
      ' Vertices of any degree are accepted here, and the first piece other than the current one
      ' is taken, so at a junction the path follows Collection order.
      For j = 1 To pscoll.Count
        Dim newLineObj As GraphicsBlock = pscoll.Item(j)
        '寻找和线段不相同的另一线段
        If LayerObjectClass.IsSameGraphy(newLineObj, curObj) Then Continue For
        curObj = newLineObj
        newUnion.data.Add(curObj)
        '将下一顶点找出
        curObj.GetBegEndPoint(pt, twopt)
        If ComponentMath.IsSamePoint(pt, closePt) Then
          closePt = twopt
        Else
          closePt = pt
        End If
        Exit For
      Next
      ' No other piece at this vertex means an open end, so there is no loop.
      If j > pscoll.Count Then Return Nothing
      If newUnion.data.Count > lineobjMax Then Return Nothing
    End While
    LayerObjectClass.SetUnionDblMbr(newUnion)
    Return newUnion
  End Function
  ''' <summary>
  ''' Works like the Function above, but the walk starts at a vertex of largest X, and pieces whose
  ''' two ends resolve to the same point index are left out of the adjacency.
  ''' </summary>
  Public Shared Function ConstructMaxAreaGraphy(LineObj() As PolyLineBlock, ArcObj() As ArcBlock) As GraphicsBlock
    '构建封闭区域
    Dim allps As New ArrayList
    Dim intIndex As Integer = 0
    Dim intTwoindex As Integer = 0
    Dim pt As PointDouble, twopt As PointDouble
    Dim psColline() As Collection = Nothing
    If LineObj IsNot Nothing Then
      For i As Integer = 0 To LineObj.Length - 1
        If LineObj(i) Is Nothing Then Continue For
        LineObj(i).GetBegEndPoint(pt, twopt)
        If ComponentMath.IsSamePoint(pt, twopt) Then Continue For
        intIndex = LayerObjectClass.AllPsIndexOf(allps, pt)
        intTwoindex = LayerObjectClass.AllPsIndexOf(allps, twopt)
        If intIndex = -1 Then
          intIndex = allps.Add(pt)
          ReDim Preserve psColline(intIndex)
          psColline(intIndex) = New Collection
        End If
        If intTwoindex = -1 Then
          intTwoindex = allps.Add(twopt)
          ReDim Preserve psColline(intTwoindex)
          psColline(intTwoindex) = New Collection
        End If
        ' A piece whose ends share one index would only link a vertex to itself, so it is not
        ' added.
        If intTwoindex = intIndex Then
        Else
          psColline(intIndex).Add(LineObj(i))
          psColline(intTwoindex).Add(LineObj(i))
        End If

      Next
    End If
    If ArcObj IsNot Nothing Then
      For i As Integer = 0 To ArcObj.Length - 1
        If ArcObj(i) Is Nothing Then Continue For
        ArcObj(i).GetBegEndPoint(pt, twopt)
        intIndex = LayerObjectClass.AllPsIndexOf(allps, pt)
        intTwoindex = LayerObjectClass.AllPsIndexOf(allps, twopt)
        If intIndex = -1 Then
          intIndex = allps.Add(pt)
          ReDim Preserve psColline(intIndex)
          psColline(intIndex) = New Collection
        End If
        If intTwoindex = -1 Then
          intTwoindex = allps.Add(twopt)
          ReDim Preserve psColline(intTwoindex)
          psColline(intTwoindex) = New Collection
        End If
        If intTwoindex = intIndex Then
        Else
          psColline(intIndex).Add(ArcObj(i))
          psColline(intTwoindex).Add(ArcObj(i))
        End If
      Next
    End If
    '首先找到封闭区域的第一点
    If allps.Count = 0 Then Return Nothing
    Dim closePt As New PointDouble
    Dim index As Integer = 0
    Dim pscoll As Collection = Nothing
    Dim startobj As GraphicsBlock = Nothing
    Dim endObj As GraphicsBlock = Nothing
    Dim k As Integer = 0
    Dim maxX As Double = Double.MinValue
    For k = 0 To allps.Count - 1
      Dim tmpPt As PointDouble = allps.Item(k)
      ' maxX rises before the degree check, so a vertex that sets a new maximum without exactly
      ' two pieces still blocks later vertices of equal or lower X. startobj, endObj and closePt
      ' keep the values from the last vertex that both set a maximum and had two pieces.
      If tmpPt.X > maxX Then
        maxX = tmpPt.X
        index = LayerObjectClass.AllPsIndexOf(allps, tmpPt)
        pscoll = psColline(index)
        If pscoll Is Nothing Or pscoll.Count <> 2 Then Continue For
        Dim sgeo As GraphicsBlock = Nothing
        Dim egeo As GraphicsBlock = Nothing
        sgeo = pscoll.Item(1)
        egeo = pscoll.Item(2)
        Dim p11 As New PointDouble
        Dim p12 As New PointDouble
        sgeo.GetBegEndPoint(p11, p12)
        Dim p21 As New PointDouble
        Dim p22 As New PointDouble
        egeo.GetBegEndPoint(p21, p22)
        ' The two pieces are rebuilt from their geometry through ConstructGraphy overloads rather
        ' than used directly; the second becomes the start and the first the stop marker.
        If TypeOf sgeo Is PolyLineBlock Then
          endObj = ConstructGraphy(p11, p12)
        Else
          Dim sPt As PointDouble = ComponentMath.GetOriginPtByMbr(sgeo.DblMbr)
          Dim sR As Double = ComponentMath.GetRadiusByMbr(sgeo.DblMbr)
          ' Arc angles are mirrored and swapped: StartAng 30 and EndAng 90 give 270 and 330.
          Dim sS As Double = 360 - DirectCast(sgeo, ArcBlock).EndAng
          Dim sE As Double = 360 - DirectCast(sgeo, ArcBlock).StartAng
          endObj = ConstructGraphy(sPt, sR, sS, sE)
        End If
        If TypeOf egeo Is PolyLineBlock Then
          startobj = ConstructGraphy(p21, p22)
        Else
          Dim sPt As PointDouble = ComponentMath.GetOriginPtByMbr(egeo.DblMbr)
          Dim sR As Double = ComponentMath.GetRadiusByMbr(egeo.DblMbr)
          Dim sS As Double = 360 - DirectCast(egeo, ArcBlock).EndAng
          Dim sE As Double = 360 - DirectCast(egeo, ArcBlock).StartAng
          startobj = ConstructGraphy(sPt, sR, sS, sE)
        End If
        closePt = tmpPt
      End If
    Next
    If startobj Is Nothing Then Return Nothing
    Dim newUnion As New UnionBlock
    newUnion.data.Add(startobj)
    Dim curObj As GraphicsBlock = startobj
    '找到同起始点直线的另一端顶点
    curObj.GetBegEndPoint(pt, twopt)
    If ComponentMath.IsSamePoint(pt, closePt) Then
      closePt = twopt
    Else
      closePt = pt
    End If
    ' The walk depends on IsSameGraphy matching the rebuilt start against a stored piece at the
    ' next vertex; if neither matches, the Else branch returns Nothing. Every vertex on the way
    ' must join exactly two pieces.
    While Not LayerObjectClass.IsSameGraphy(curObj, endObj)
      '寻找线段的另一顶点
      index = LayerObjectClass.AllPsIndexOf(allps, closePt)
      pscoll = psColline(index)
      If pscoll Is Nothing Or pscoll.Count <> 2 Then Return Nothing
      Dim oneobj As GraphicsBlock = pscoll.Item(1)
      Dim nloneobj As GraphicsBlock = pscoll.Item(2)
      '寻找和线段不相同的另一线段
      If LayerObjectClass.IsSameGraphy(oneobj, curObj) Then
        curObj = nloneobj
        newUnion.data.Add(curObj)
      ElseIf LayerObjectClass.IsSameGraphy(nloneobj, curObj) Then
        curObj = oneobj
        newUnion.data.Add(curObj)
      Else
        Return Nothing
      End If
      '将下一顶点找出
      curObj.GetBegEndPoint(pt, twopt)
      If ComponentMath.IsSamePoint(pt, closePt) Then
        closePt = twopt
      Else
        closePt = pt
      End If
    End While
    LayerObjectClass.SetUnionDblMbr(newUnion)
    Return newUnion
  End Function
  ''' <summary>
  ''' Delegates to the ConstructAreaGraphy Function, so it yields one loop or Nothing.
  ''' </summary>
  Public Shared Function ConstructGraphy(LineObj() As PolyLineBlock, ArcObj() As ArcBlock) As GraphicsBlock
    Return LayerObjectClass.ConstructAreaGraphy(LineObj, ArcObj)
  End Function
  ''' <summary>
  ''' Wraps the non-Nothing entries in one union, in array order, without checking that they
  ''' connect; Nothing or an empty array gives an empty union.
  ''' </summary>
  Public Shared Function ConstructGraphy(Objs() As GraphicsBlock) As GraphicsBlock
    Dim reObj As New UnionBlock
    If Objs IsNot Nothing Then
      For i As Integer = 0 To Objs.Length - 1
        If Objs(i) Is Nothing Then Continue For
        reObj.data.Add(Objs(i))
      Next
    End If
    LayerObjectClass.SetUnionDblMbr(reObj)
    Return reObj
  End Function
End Class
