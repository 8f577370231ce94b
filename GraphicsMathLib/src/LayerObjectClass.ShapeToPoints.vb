' Turns CAD shapes (polylines, arcs and union blocks of chained child segments) into point arrays
' and into a drawing path. The union routines walk the children in collection order from index 1
' and chain each child's endpoint that is not shared with the previous point, so the children must
' already be sorted end to end. The ordering routines use the signed-area test in IsClockWise to
' reverse clockwise rings through OrderPsCounterClockwise, then close the ring by repeating the
' first point. PsTransPath looks up each point's source object in a CadCore by fno/fid and adds a
' line or arc to a GraphicsPath. Caught errors are shown in a message box and the result is set to
' Nothing.
Imports CadLib

Imports System.Windows.Forms

Partial Public Class LayerObjectClass
   ''' <summary>
   ''' 根据已排序的pts集合进行多边形转成line或arc集合,生成GraphicsPath
   ''' </summary>
   ''' <remarks></remarks>
   Public Shared Sub PsTransPath(CadObj As CadCore, ps As ArrayList, ByRef Path As System.Drawing.Drawing2D.GraphicsPath)
      ' Path is cleared first so the caller gets Nothing for a null or empty list.
      Path = Nothing
      If ps Is Nothing OrElse ps.Count = 0 Then Exit Sub
      Dim unionObj As GraphicsBlock = Nothing
      Path = New System.Drawing.Drawing2D.GraphicsPath
      Dim RectF As System.Drawing.RectangleF
      RectF = New System.Drawing.RectangleF
      Try
         ' Each segment runs from ps(i-1) to ps(i), and the later point's fid/fno picks its kind.
         ' A one-point list yields an empty path. If a segment is skipped, GraphicsPath joins the
         ' next added segment to the figure's last point with a straight line.
         For i As Integer = 1 To ps.Count - 1
            ' fid -1 marks a plain straight edge with no source object.
            If CType(ps(i), UserPoint).fid = -1 Then
               Path.AddLine(ComponentMath.PointDblToPointF(CType(ps(i - 1), UserPoint).Pt), ComponentMath.PointDblToPointF(CType(ps(i), UserPoint).Pt))
            Else
               unionObj = CadObj.GetObjValue(CType(ps(i), UserPoint).fno, CType(ps(i), UserPoint).fid)
               If unionObj Is Nothing Then Continue For

               If TypeOf unionObj Is PolyLineBlock Then
                  Path.AddLine(CSng(CType(ps(i - 1), UserPoint).Pt.X), CSng(CType(ps(i - 1), UserPoint).Pt.Y), CSng(CType(ps(i), UserPoint).Pt.X), CSng(CType(ps(i), UserPoint).Pt.Y))
               Else
                  ' Every object that is not a PolyLineBlock is cast to ArcBlock. Any other type
                  ' throws InvalidCastException, which the Catch below handles.
                  RectF.X = CType(unionObj, ArcBlock).DblMbr.XMin
                  RectF.Y = CType(unionObj, ArcBlock).DblMbr.YMin
                  Dim originPt As PointDouble = ComponentMath.GetOriginPtByMbr(unionObj.DblMbr)

                  RectF.Width = CType(unionObj, ArcBlock).DblMbr.XMax - CType(unionObj, ArcBlock).DblMbr.XMin
                  ' The height is copied from the width of the bounding box, so the arc is always
                  ' drawn on a square, circular box.
                  RectF.Height = RectF.Width
                  Dim boundaryStartAngle As Double = 0
                  Dim boundaryEndAngle As Double = 0
                  ' Fills the two ByRef angles for this arc segment from its two end points.
                  GetBegEndPtAngle(CType(ps(i - 1), UserPoint).Pt, CType(ps(i), UserPoint).Pt, unionObj, boundaryStartAngle, boundaryEndAngle)
                  Dim angle As Double = ComponentMath.GetLineAngle(CType(ps(i - 1), UserPoint).Pt, originPt)
                  ' If the previous point sits at the start angle as seen from the center, the arc
                  ' sweeps forward from start to end. Otherwise it starts at the end angle with a
                  ' negative sweep, so it is still traced from ps(i-1). Example: start 30 and end
                  ' 120 give AddArc(30, 90) or AddArc(120, -90).
                  If ComponentMath.IsSameAngle1(angle, boundaryStartAngle) Then
                     Path.AddArc(RectF, boundaryStartAngle, boundaryEndAngle - boundaryStartAngle)
                  Else
                     Path.AddArc(RectF, boundaryEndAngle, -boundaryEndAngle + boundaryStartAngle)
                  End If
               End If

            End If
         Next
      Catch ex As Exception
         ' The error is shown and swallowed. Path is released and reset to Nothing, as for an
         ' empty list.
         MsgBox(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(244) + ex.Message)
         Path.Dispose()
         Path = Nothing
      End Try
   End Sub
   ''' <summary>
   ''' 分析复合相交得到相同的点集合
   ''' </summary>
   ''' <param name="Union"></param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Shared Function UnionTransToPs(Union As UnionBlock) As PointDouble()
      Dim psNew As PointDouble() = Nothing
      ' Needs at least two children. The data collection is 1-based, and Item(2) is read
      ' unconditionally.
      If Union Is Nothing OrElse Union.data.Count = 0 Then Return Nothing

      Dim tmpArea As GraphicsBlock = Nothing
      Dim preStPt As PointDouble = New PointDouble
      Dim preEndPt As PointDouble = New PointDouble
      Dim curStPt As PointDouble = New PointDouble
      Dim curEndPt As PointDouble = New PointDouble
      Dim tempPt As PointDouble = New PointDouble

      Dim obj1 As GraphicsBlock = Union.data.Item(1)
      obj1.GetBegEndPoint(preStPt, preEndPt)
      Dim obj2 As GraphicsBlock = Union.data.Item(2)
      obj2.GetBegEndPoint(curStPt, curEndPt)
      Dim endPt As PointDouble
      Dim curPt As PointDouble
      Dim nextCurPt As PointDouble
      ' Finds the first child's endpoint that touches the second child. If its start does not
      ' touch, its end is taken as the shared point without checking.
      If ComponentMath.IsSamePoint(preStPt, curStPt) Or ComponentMath.IsSamePoint(preStPt, curEndPt) Then
         tempPt = preStPt
         curPt = preEndPt
         If ComponentMath.IsSamePoint(preStPt, curStPt) Then
            nextCurPt = curEndPt
         Else
            nextCurPt = curStPt
         End If
         endPt = tempPt
      Else
         tempPt = preEndPt
         curPt = preStPt
         If ComponentMath.IsSamePoint(preEndPt, curStPt) Then
            nextCurPt = curEndPt
         Else
            nextCurPt = curStPt
         End If
         endPt = tempPt
      End If
      ReDim Preserve psNew(0)
      psNew(0) = tempPt
      ' Each later child adds its endpoint that is not the current point. Example: A(P0-P1),
      ' B(P1-P2), C(P2-P0) gives tempPt = P1, then P2, then P0, so the result is [P1, P2, P0]: one
      ' point per child, starting at the A/B junction.
      For i As Integer = 2 To Union.data.Count
         tmpArea = Union.data.Item(i)
         tmpArea.GetBegEndPoint(preStPt, preEndPt)
         ' When the start does not match, the start is taken as the far end, so the end is assumed
         ' to match.
         If ComponentMath.IsSamePoint(preStPt, tempPt) Then
            tempPt = preEndPt
         Else
            tempPt = preStPt
         End If

         ReDim Preserve psNew(psNew.Length)
         psNew(psNew.Length - 1) = tempPt
      Next
      Return psNew
   End Function
   ''' <summary>
   ''' 对相交多边形进行排序
   ''' </summary>
   ''' <param name="Union"></param>
   ''' <param name="ps"></param>
   ''' <remarks></remarks>
   Public Shared Sub UnionTransOrderPs(Union As UnionBlock, ByRef ps As PointDouble())
      ' ps is reset so an early exit returns Nothing rather than the caller's old array.
      ps = Nothing
      If Union Is Nothing OrElse Union.data.Count = 0 Then Exit Sub


      Dim tmpArea As GraphicsBlock = Nothing
      Dim preStPt As PointDouble = New PointDouble
      Dim preEndPt As PointDouble = New PointDouble
      Dim curStPt As PointDouble = New PointDouble
      Dim curEndPt As PointDouble = New PointDouble
      Dim tempPt As PointDouble = New PointDouble

      Dim obj1 As GraphicsBlock = Union.data.Item(1)
      obj1.GetBegEndPoint(preStPt, preEndPt)
      Dim obj2 As GraphicsBlock = Union.data.Item(2)
      obj2.GetBegEndPoint(curStPt, curEndPt)
      Dim endPt As PointDouble
      Dim curPt As PointDouble
      Dim nextCurPt As PointDouble
      If ComponentMath.IsSamePoint(preStPt, curStPt) Or ComponentMath.IsSamePoint(preStPt, curEndPt) Then
         tempPt = preStPt
         curPt = preEndPt
         If ComponentMath.IsSamePoint(preStPt, curStPt) Then
            nextCurPt = curEndPt
         Else
            nextCurPt = curStPt
         End If
         endPt = tempPt
      Else
         tempPt = preEndPt
         curPt = preStPt
         If ComponentMath.IsSamePoint(preEndPt, curStPt) Then
            nextCurPt = curEndPt
         Else
            nextCurPt = curStPt
         End If
         endPt = tempPt
      End If
      ReDim Preserve ps(0)
      ps(0) = tempPt
      ' Builds the same junction-first chain as UnionTransToPs, with one point per child.
      For i As Integer = 2 To Union.data.Count
         tmpArea = Union.data.Item(i)
         tmpArea.GetBegEndPoint(preStPt, preEndPt)
         If ComponentMath.IsSamePoint(preStPt, tempPt) Then
            tempPt = preEndPt
         Else
            tempPt = preStPt
         End If

         ReDim Preserve ps(ps.Length)
         ps(ps.Length - 1) = tempPt
      Next

      Dim tempPs As PointDouble
      If Union.data.Count = 2 Then

      End If
      If TypeOf obj1 Is PolyLineBlock Then

      Else
         Dim originPt As PointDouble = ComponentMath.GetOriginPtByMbr(obj1.DblMbr)
         Dim r As Double = ComponentMath.GetRadiusByMbr(obj1.DblMbr)
         Dim startAng = 360 - CType(obj1, ArcBlock).EndAng
         Dim endAng = 360 - CType(obj1, ArcBlock).StartAng
         Dim TangentSlope = ComponentMath.GetTangentSlope(tempPt, originPt, r, startAng, endAng)
         curPt = ComponentMath.GetExtendPt(tempPt, TangentSlope, 1000)
      End If

      If TypeOf obj2 Is PolyLineBlock Then

      Else
         Dim originPt As PointDouble = ComponentMath.GetOriginPtByMbr(obj2.DblMbr)
         Dim r As Double = ComponentMath.GetRadiusByMbr(obj2.DblMbr)
         Dim startAng = 360 - CType(obj2, ArcBlock).EndAng
         Dim endAng = 360 - CType(obj2, ArcBlock).StartAng
         Dim TangentSlope = ComponentMath.GetTangentSlope(tempPt, originPt, r, startAng, endAng)
         nextCurPt = ComponentMath.GetExtendPt(tempPt, TangentSlope, 1000)
      End If

      ps = OrderPsCounterClockwise(ps)


      ReDim Preserve ps(ps.Length)
      ps(ps.Length - 1) = ps(0)

   End Sub
   ''' <summary>
   ''' Produces a closed counter-clockwise ring for a union or a polyline. Any other type, or a null
   ''' object, leaves ps as Nothing.
   ''' </summary>
   Public Shared Sub GraphyTransOrderPs(areaObj As GraphicsBlock, ByRef ps As PointDouble())
      ps = Nothing
      If areaObj Is Nothing Then Exit Sub

      If TypeOf areaObj Is UnionBlock Then
         UnionTransOrderPs(areaObj, ps)
      ElseIf TypeOf areaObj Is PolyLineBlock Then
         ps = OrderPsCounterClockwise(CType(areaObj, PolyLineBlock).ps)
         ' ReDim Preserve allocates a new array, so closing the ring never grows the polyline's
         ' own point array, even when OrderPsCounterClockwise returned it unchanged.
         ReDim Preserve ps(ps.Length)
         ps(ps.Length - 1) = ps(0)
      Else
         Exit Sub
      End If

   End Sub
   ''' <summary>
   ''' 将一个对象转成点集合
   ''' </summary>
   ''' <param name="Obj"></param>
   ''' <param name="ps"></param>
   ''' <remarks></remarks>
   Public Shared Sub GraphyTransPs(Obj As GraphicsBlock, ByRef ps As PointDouble())
      ' For a polyline, the result is the polyline's own array, not a copy, so writing to its
      ' elements changes the shape. For an arc, the two ByRef array elements receive its start and
      ' end points.
      ps = Nothing
      If Obj Is Nothing Then Exit Sub
      Dim tmpObj As GraphicsBlock = Nothing
      Dim startPt As New PointDouble
      Dim endPt As New PointDouble
      If TypeOf Obj Is PolyLineBlock Then
         ps = CType(Obj, PolyLineBlock).ps
      ElseIf TypeOf Obj Is ArcBlock Then
         ReDim Preserve ps(1)
         Obj.GetBegEndPoint(ps(0), ps(1))
      ElseIf TypeOf Obj Is UnionBlock Then
         UnionTransPs(Obj, ps)
      Else
      End If
   End Sub
   ''' <summary>
   ''' 分析复合相交得到多个相同点的集合
   ''' </summary>
   ''' <param name="Union"></param>
   ''' <param name="ps"></param>
   ''' <remarks></remarks>
   Public Shared Sub UnionTransPs(Union As UnionBlock, ByRef ps As PointDouble())
      ' Adds each child's start and end point, so every shared joint appears twice. n children
      ' give 2n points.
      ps = Nothing
      If Union Is Nothing OrElse Union.data.Count = 0 Then Exit Sub
      Dim childObj As GraphicsBlock = Nothing
      Dim startPt As New PointDouble
      Dim endPt As New PointDouble
      For i As Integer = 1 To Union.data.Count
         childObj = Union.data.Item(i)
         childObj.GetBegEndPoint(startPt, endPt)
         If ps Is Nothing Then
            ' The first child creates a length-2 array. Each later child grows it by two: ReDim
            ' ps(Length + 1) turns length 2 into 4, and indices 2 and 3 are written.
            ReDim ps(1)
         Else
            ReDim Preserve ps(ps.Length + 1)
         End If
         ps(ps.Length - 2) = startPt
         ps(ps.Length - 1) = endPt
      Next


   End Sub
   ''' <summary>
   ''' 复合对象转换成无重复多个点集合
   ''' </summary>
   ''' <param name="Union"></param>
   ''' <param name="ps"></param>
   ''' <remarks></remarks>
   Public Shared Sub GraphyTransPsNoSame(Union As GraphicsBlock, ByRef ps As PointDouble())
      ' Polylines return their own array, not a copy. Unions are delegated, and every other type
      ' gives Nothing.
      ps = Nothing
      If Union Is Nothing Then Exit Sub
      If TypeOf Union Is PolyLineBlock Then
         ps = CType(Union, PolyLineBlock).ps
      ElseIf TypeOf Union Is UnionBlock Then
         UnionTransPsNoSame(Union, ps)
      End If
   End Sub
   ''' <summary>
   ''' 将已排序好的复合相交对象转换成无重复多个点集合
   ''' </summary>
   ''' <param name="Union"></param>
   ''' <param name="ps"></param>
   ''' <remarks></remarks>
   Public Shared Sub UnionTransPsNoSame(Union As UnionBlock, ByRef ps As PointDouble())
      ' Takes both points of the first child and only the end point of each later child. So n
      ' children give n+1 points, and each child's start must equal the previous end.
      ps = Nothing
      If Union Is Nothing OrElse Union.data.Count = 0 Then Exit Sub
      Dim childObj As GraphicsBlock = Nothing
      Dim startPt As New PointDouble
      Dim endPt As New PointDouble
      For i As Integer = 1 To Union.data.Count
         childObj = Union.data.Item(i)
         childObj.GetBegEndPoint(startPt, endPt)
         If ps Is Nothing Then
            ReDim ps(1)
            ps(ps.Length - 2) = startPt
            ps(ps.Length - 1) = endPt
         Else
            ReDim Preserve ps(ps.Length)
            ps(ps.Length - 1) = endPt
         End If
      Next
   End Sub

   ''' <summary>
   ''' 将相交多边形进行排序
   ''' </summary>
   ''' <param name="Union"></param>
   ''' <param name="ps"></param>
   ''' <remarks></remarks>
   Public Shared Sub UnionTransPs1(Union As UnionBlock, ByRef ps As PointDouble())

      ' Unlike the other routines, ps is not cleared, so an early exit leaves the caller's array
      ' unchanged.
      If Union Is Nothing Then Exit Sub
      If Union.data Is Nothing OrElse Union.data.Count = 0 Then Exit Sub

      Dim tempPs As PointDouble = New PointDouble
      Dim nextCurPs As PointDouble = New PointDouble
      Dim tmpObj As GraphicsBlock

      Dim obj1 As GraphicsBlock = Union.data.Item(1)
      Dim obj2 As GraphicsBlock = Union.data.Item(2)
      Dim preStPt As PointDouble, preEndPt As PointDouble
      obj1.GetBegEndPoint(preStPt, preEndPt)
      Dim curStPt As PointDouble, curEndPt As PointDouble
      obj2.GetBegEndPoint(curStPt, curEndPt)
      ' The shared point of the first two children becomes the chain's anchor. As elsewhere, the
      ' end is assumed when the start does not match.
      If ComponentMath.IsSamePoint(preStPt, curStPt) OrElse ComponentMath.IsSamePoint(preStPt, curEndPt) Then
         tempPs = preStPt
      Else
         tempPs = preEndPt
      End If

      Try
         For i As Integer = 1 To Union.data.Count
            tmpObj = Union.data.Item(i)
            If tmpObj Is Nothing Then Continue For
            If TypeOf tmpObj Is PolyLineBlock Then
               ' nextCurPs is still a fresh PointDouble only for the first processed child.
               ' IsPtDblNothing detects that and selects the setup branch.
               If ComponentMath.IsPtDblNothing(nextCurPs) Then
                  ' A leading polyline is stored as two points ordered so the array ends at the
                  ' junction with the next child. Only ps(0) and ps(1) of the polyline are used.
                  If ComponentMath.IsSamePoint(tempPs, DirectCast(tmpObj, PolyLineBlock).ps(0)) Then
                     ReDim Preserve ps(1)
                     ps(0) = DirectCast(tmpObj, PolyLineBlock).ps(1)
                     nextCurPs = DirectCast(tmpObj, PolyLineBlock).ps(0)
                     ps(1) = nextCurPs
                  Else
                     ReDim Preserve ps(1)
                     ps(0) = DirectCast(tmpObj, PolyLineBlock).ps(0)
                     nextCurPs = DirectCast(tmpObj, PolyLineBlock).ps(1)
                     ps(1) = nextCurPs
                  End If
               Else
                  ' Each later polyline appends whichever of its first two points is not the
                  ' current chain point.
                  If ComponentMath.IsSamePoint(nextCurPs, DirectCast(tmpObj, PolyLineBlock).ps(0)) Then
                     nextCurPs = DirectCast(tmpObj, PolyLineBlock).ps(1)
                     ReDim Preserve ps(ps.Length)
                     ps(ps.Length - 1) = nextCurPs
                  Else
                     nextCurPs = DirectCast(tmpObj, PolyLineBlock).ps(0)
                     ReDim Preserve ps(ps.Length)
                     ps(ps.Length - 1) = nextCurPs
                  End If
               End If
            ElseIf TypeOf tmpObj Is ArcBlock Then
               Dim RectF As System.Drawing.RectangleF
               RectF = New System.Drawing.RectangleF
               RectF.X = CType(tmpObj, ArcBlock).DblMbr.XMin
               RectF.Y = CType(tmpObj, ArcBlock).DblMbr.YMin
               RectF.Width = CType(tmpObj, ArcBlock).DblMbr.XMax - CType(tmpObj, ArcBlock).DblMbr.XMin
               RectF.Height = RectF.Width

               Dim ps1(1) As PointDouble
               If ComponentMath.IsPtDblNothing(nextCurPs) Then
                  ' Arc end points come from the center and radius of the bounding box. The angles
                  ' are swapped and each taken as 360 minus the stored angle.
                  ComponentMath.GetArcTowPs(ComponentMath.GetOriginPtByMbr(tmpObj.DblMbr), ComponentMath.GetRadiusByMbr(tmpObj.DblMbr), 360 - CType(tmpObj, ArcBlock).EndAng, 360 - CType(tmpObj, ArcBlock).StartAng, ps1)
                  ' A leading arc stores just one point, the end taken as the junction. ReDim
                  ' Preserve ps(0) also truncates anything ps held on entry.
                  If ComponentMath.IsSamePoint(tempPs, ps1(0)) Then
                     nextCurPs = ps1(0)
                     ReDim Preserve ps(0)
                     ps(ps.Length - 1) = nextCurPs
                  Else
                     nextCurPs = ps1(1)
                     ReDim Preserve ps(0)
                     ps(ps.Length - 1) = nextCurPs
                  End If
               Else
                  ComponentMath.GetArcTowPs(ComponentMath.GetOriginPtByMbr(tmpObj.DblMbr), ComponentMath.GetRadiusByMbr(tmpObj.DblMbr), 360 - CType(tmpObj, ArcBlock).EndAng, 360 - CType(tmpObj, ArcBlock).StartAng, ps1)
                  ' Each later arc appends its end that does not match the current chain point.
                  If ComponentMath.IsSamePoint(nextCurPs, ps1(0)) Then
                     nextCurPs = ps1(1)
                     ReDim Preserve ps(ps.Length)
                     ps(ps.Length - 1) = nextCurPs
                  Else
                     nextCurPs = ps1(0)
                     ReDim Preserve ps(ps.Length)
                     ps(ps.Length - 1) = nextCurPs
                  End If

               End If
            End If
         Next
      Catch ex As Exception
         MsgBox(btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(244) + ex.Message)
         ps = Nothing
      End Try
   End Sub
   Public Shared Sub TransOrderPs(ByRef ps As PointDouble())
      ' Expects a closed ring whose last point repeats the first. Only the first Length-1 points
      ' are copied, so the duplicate is dropped before ordering.
      If ps Is Nothing Then Exit Sub
      Dim tempPs As PointDouble
      Dim newPs As PointDouble()
      ReDim newPs(ps.Length - 2)
      System.Array.Copy(ps, 0, newPs, 0, ps.Length - 1)
      ps = OrderPsCounterClockwise(newPs)

      Dim compPs As PointDouble = ps(0)
      Dim curIndex As Integer
      curIndex = 0
      ' Picks the start vertex: the smallest X, or, when X differs from the current candidate by
      ' under 1 unit, the larger Y. Example: (0,0), (0.5,5), (3,1) picks (0.5,5), because its X is
      ' within 1 of 0 and its Y is higher.
      For i As Integer = 1 To ps.Length - 1
         tempPs = ps(i)
         Dim diffX As Double = Math.Abs(compPs.X - tempPs.X)

         If Math.Abs(compPs.X - tempPs.X) < 1 Then
            If compPs.Y < tempPs.Y Then
               curIndex = i
               compPs = tempPs
            End If
         Else
            If compPs.X > tempPs.X Then
               curIndex = i
               compPs = tempPs
            End If
         End If
      Next

      Dim newPs1 As PointDouble()
      ReDim newPs1(ps.Length - 1)
      ' Rotates the ring so the chosen vertex comes first. Example: length 4 and curIndex 1 copy
      ' ps(1..3) to slots 0..2 and ps(0) to slot 3. The ring is then closed again.
      System.Array.Copy(ps, curIndex, newPs1, 0, ps.Length - curIndex)
      System.Array.Copy(ps, 0, newPs1, ps.Length - curIndex, curIndex)
      ps = newPs1
      ReDim Preserve ps(ps.Length)
      ps(ps.Length - 1) = ps(0)
   End Sub
   ''' <summary>
   ''' 逆转点集
   ''' </summary>
   ''' <param name="ps"></param>
   ''' <remarks></remarks>
   Public Shared Function OrderPsCounterClockwise(ps As PointDouble()) As PointDouble()
      ' A clockwise ring is reversed but keeps its first point: [A,B,C,D] becomes [A,D,C,B]. A
      ' counter-clockwise ring is returned as the same array instance.
      If ps Is Nothing OrElse ps.Length = 0 Then Return Nothing
      Dim tempPs As PointDouble()
      If IsClockWise(ps) Then
         ReDim tempPs(ps.Length - 1)
         tempPs(0) = ps(0)
         For i As Integer = 1 To ps.Length - 1
            tempPs(i) = ps(ps.Length - i)
         Next
      Else
         tempPs = ps
      End If

      Return tempPs
   End Function
   ''' <summary>
   ''' 判断是顺时针还是逆时针
   ''' </summary>
   ''' <param name="ps"></param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Shared Function IsClockWise(ps As PointDouble()) As Boolean
      ' Adds -0.5*(y1+y2)*(x2-x1) over every edge plus the closing edge, which gives the signed
      ' area. Example: the unit square (0,0),(1,0),(1,1),(0,1) sums to 1, so it is not clockwise
      ' with Y pointing up. A closed ring adds only a zero-width closing term, so the result is
      ' unchanged. Zero area returns False, and an empty array throws on ps(0).
      Dim sum As Double = 0
      For i = 0 To ps.Length - 2
         Dim tempP1 = ps(i)
         Dim tempP2 = ps(i + 1)
         sum += -0.5 * (tempP2.Y + tempP1.Y) * (tempP2.X - tempP1.X)
      Next
      sum += (-0.5 * (ps(0).Y + ps(ps.Length - 1).Y) * (ps(0).X - ps(ps.Length - 1).X))
      Dim flage As Boolean = False
      If sum < 0 Then
         flage = True
      Else
         flage = False
      End If
      Return flage
   End Function
   ''' <summary>
   ''' 将复合相交对象的子对象转换成一数组，并返回
   ''' </summary>
   ''' <param name="obj"></param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Shared Function TransUnionToArr(obj As GraphicsBlock) As GraphicsBlock()
      ' Copies a union's children into a new 0-based array in enumeration order. An empty union
      ' gives Nothing. Any other object, including Nothing, is wrapped in a one-element array.
      Dim arr As GraphicsBlock() = Nothing
      If TypeOf obj Is UnionBlock Then
         For Each item As GraphicsBlock In CType(obj, UnionBlock).data
            If arr Is Nothing Then
               ReDim Preserve arr(0)
            Else
               ReDim Preserve arr(arr.Length)
            End If
            arr(arr.Length - 1) = item
         Next
      Else
         arr = {obj}
      End If
      Return arr
   End Function

End Class
