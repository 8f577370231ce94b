' Queries the line network held in DataPsCol for closed areas, loose-end chains and lines at an
' endpoint, and returns them as collections of points. The closed-area queries walk the Data
' entries by the string keys "1" to MaxIndex. For each entry a search helper may add point rings
' to the shared BackPs array, with a companion collection at the same index of ReBackPs. Rings of
' at least three points are then copied out. The point-based queries filter the rings by a point,
' keep the smallest and call ReSetData. GetLGGjPs alternates GetLJPs and GetGJPs, calling
' ResetAllLine after each to hand the remaining lines back to FindAllLine.
Imports CadLib.Math

Imports CadLib.CadMath
Partial Public Class MXCloseClass

   ' Private BackPs() As Collection

   ' Private ReBackPs() As Collection


   Public Sub GetMaxCloseArea(ByRef Ps() As Collection, ByRef RePs() As Collection)
       ' With fewer than two Data entries no area can form, and the method returns before touching
       ' Ps or RePs, so the caller's arrays stay as passed.
       If DataPsCol.Count < 2 Then Exit Sub
       Dim d As New Data
       ' Entries are keyed by the string form of their index, and some indexes up to MaxIndex may
       ' be absent, so each key is checked before it is read.
       For i As Integer = 1 To MaxIndex
           If DataPsCol.Contains(i.ToString) = False Then Continue For
           d = DataPsCol(i.ToString)
           ' An entry with both flags set has both sides used already; only entries with at least
           ' one open side are searched.
           If d.Left = True AndAlso d.Right = True Then Continue For
           GetOutCloseBackPs(d)
       Next
       Ps = Nothing
       If BackPs Is Nothing = False Then
           For i As Integer = 0 To BackPs.Length - 1
               ' Fewer than three points cannot enclose an area. Skipped rings get no slot, so an
               ' index in Ps need not equal the index in BackPs.
               If BackPs(i).Count < 3 Then Continue For
               If Ps Is Nothing Then
                   ReDim Ps(0)
                   ReDim RePs(0)
                   Ps(0) = New Collection
                   RePs(0) = New Collection
               Else
                   ' ReDim Preserve with the old length as the new upper bound grows the array by
                   ' one slot: a length-2 array becomes length 3, and the new slot is index 2,
                   ' which Length - 1 then addresses.
                   ReDim Preserve Ps(Ps.Length)
                   ReDim Preserve RePs(RePs.Length)
                   Ps(Ps.Length - 1) = New Collection
                   RePs(RePs.Length - 1) = New Collection
               End If
               For j As Integer = 1 To BackPs(i).Count
                   Ps(Ps.Length - 1).Add(BackPs(i)(j))
               Next
               ' ReBackPs(i) is read at the same index as BackPs(i), so the two arrays must stay
               ' the same length and aligned.
               For j As Integer = 1 To ReBackPs(i).Count
                   RePs(RePs.Length - 1).Add(ReBackPs(i)(j))
               Next
           Next
       End If
   End Sub

   Public Sub GetCloseAreaByPt(ByVal fno As Integer, ByVal fid As Integer, ByVal pt As CadLib.PointDouble, ByRef Ps As Collection)
       ' Clearing BackPs first means only rings found in this call are considered.
       BackPs = Nothing
       ' This early return skips ReSetData and leaves Ps as the caller passed it.
       If DataPsCol.Count < 2 Then Exit Sub
       Dim d As New Data
       For i As Integer = 1 To MaxIndex
           If DataPsCol.Contains(i.ToString) = False Then Continue For
           d = DataPsCol(i.ToString)
           ' Only entries whose first line point belongs to object fid in fno seed the ring
           ' search.
           If d.LinePs1.fno = fno AndAlso d.LinePs1.fid = fid Then
               GetIntCloseBackPs(d)
           End If
       Next
       ' Rings are narrowed with pt before the smallest is chosen, and the choice below reads
       ' BackPs as the filter leaves it.
       FilterCloseAreaByPt(pt, BackPs)
       Ps = Nothing
       Dim minv As Integer = Integer.MaxValue
       Dim mini As Integer = 0
       If BackPs Is Nothing = False Then
           For i As Integer = 0 To BackPs.Length - 1
               If BackPs(i).Count < 3 Then Continue For
               ' The area with the fewest points wins, and on a tie the first one found is kept.
               ' If no area has three or more points, nothing is copied and Ps stays Nothing.
               If BackPs(i).Count < minv Then
                   mini = i
                   minv = BackPs(i).Count
               End If
           Next
           If minv < Integer.MaxValue Then
               Ps = New Collection
               For j As Integer = 1 To BackPs(mini).Count
                   Ps.Add(BackPs(mini)(j))
               Next
           End If
       End If
       ' ReSetData runs after the chosen points are copied into Ps, and only on the path that
       ' passed the count check.
       ReSetData()
   End Sub

   Public Sub GetCloseAreaByPt(ByVal CadObj As CadLib.CadCore, ByVal fno As Integer, ByVal fid As Integer, ByVal pt As CadLib.PointDouble, ByRef Ps As Collection, ByRef rePs As Collection)
       BackPs = Nothing
       If DataPsCol.Count < 2 Then Exit Sub
       Dim d As New Data
       For i As Integer = 1 To MaxIndex
           If DataPsCol.Contains(i.ToString) = False Then Continue For
           d = DataPsCol(i.ToString)
           If d.LinePs1.fno = fno AndAlso d.LinePs1.fid = fid Then
               GetIntCloseBackPs(d)
           End If
       Next
       FilterCloseAreaByPt(pt, BackPs)
       Ps = Nothing
       Dim minv As Integer = Integer.MaxValue
       Dim mini As Integer = 0
       If BackPs Is Nothing = False Then
           For i As Integer = 0 To BackPs.Length - 1
               If BackPs(i).Count < 3 Then Continue For
               ' Worked case: ring counts 5, 3 and 4 give mini 1 with minv 3, while counts 2 and 2
               ' leave minv at Integer.MaxValue so nothing is returned.
               If BackPs(i).Count < minv Then
                   mini = i
                   minv = BackPs(i).Count
               End If
           Next
           If minv < Integer.MaxValue Then
               Ps = New Collection
               ' rePs is assigned only when a ring is chosen; otherwise it keeps the caller's
               ' value.
               rePs = New Collection
               For j As Integer = 1 To BackPs(mini).Count
                   Ps.Add(BackPs(mini)(j))
               Next
               ' mini indexes both arrays, which relies on BackPs and ReBackPs being aligned.
               For j As Integer = 1 To ReBackPs(mini).Count
                   rePs.Add(ReBackPs(mini)(j))
               Next
           End If
       End If
       ReSetData()
   End Sub

   ''' <summary>
   ''' 处理lxfid的高箱，只取左右线
   ''' </summary>
   ''' <param name="CadObj"></param>
   ''' <param name="spt"></param>
   ''' <param name="IsS"></param>
   ''' <param name="type"></param>
   ''' <param name="Ps"></param>
   ''' <remarks></remarks>
   Public Sub GetObjsByfid(ByVal CadObj As CadLib.CadCore, ByVal spt As CadLib.PointDouble,
                           ByVal IsS As Boolean, ByVal type As Integer,
                           ByRef Ps As Collection, ByRef PrePt As UserPoint, ByRef EndPt As UserPoint)
       ' Item(1) is the first entry by position, and its LinePs1.fno decides which objects are
       ' queried below.
       Dim data As Data = DataPsCol.Item(1)
       Dim fids() As Integer

       ' fids receives the ids of the objects in that fno whose Type field equals type.
       CadObj.GetFidsByField(data.LinePs1.fno, fids, FieldCode.Type, type)
       ' Only an endpoint closer than 1000 to spt can be chosen. With endpoints at distances 1200
       ' and 40, minpt becomes the one at 40; if none is under 1000, minpt keeps its default
       ' value.
       Dim dismin As Double = 1000
       Dim minpt As CadLib.PointDouble
       For i As Integer = 0 To fids.Length - 1
           Dim r As CadLib.GraphicsBlock = CadObj.GetObjValue(data.LinePs1.fno, fids(i))
           Dim pt1 As CadLib.PointDouble = Nothing
           Dim pt2 As CadLib.PointDouble = Nothing
           r.GetBegEndPoint(pt1, pt2)
           ' Both ends of every matching object are compared, so minpt ends as the single nearest
           ' endpoint.
           Dim dis As Double = ComponentMath.CalcDistance(pt1, spt)
           If dis < dismin Then
               minpt = pt1
               dismin = dis
           End If
           dis = ComponentMath.CalcDistance(pt2, spt)
           If dis < dismin Then
               minpt = pt2
               dismin = dis
           End If
       Next
       ' A second pass finds the Data line that has an end at minpt.
       For i As Integer = 1 To MaxIndex
           If DataPsCol.Contains(i.ToString) = False Then Continue For
           data = DataPsCol(i.ToString)
           If ComponentMath.IsSamePoint(data.LinePs1.Pt, minpt) OrElse
              ComponentMath.IsSamePoint(data.LinePs2.Pt, minpt) Then
               Dim linePs1, linePs2 As UserPoint
               ' The end at minpt is placed in linePs1 and the other end in linePs2, so FindLine
               ' always starts from the end at minpt.
               If ComponentMath.IsSamePoint(data.LinePs1.Pt, minpt) Then
                   Dim r As New CadLib.GraphyRec
                   CadObj.GetRecByfid(data.LinePs1.fno, data.LinePs1.fid, r)
                   ' An end at minpt whose object has another type is skipped, so a later entry of
                   ' the right type can still match.
                   If r.type = type Then
                       linePs1 = data.LinePs1
                       linePs2 = data.LinePs2
                   Else
                       Continue For
                   End If
               Else
                   Dim r As New CadLib.GraphyRec
                   CadObj.GetRecByfid(data.LinePs2.fno, data.LinePs2.fid, r)
                   If r.type = type Then
                       linePs1 = data.LinePs2
                       linePs2 = data.LinePs1
                   Else
                       Continue For
                   End If
               End If
               ' Only the first matching entry is used, and FindLine fills Ps, PrePt and EndPt
               ' from it.
               FindLine(CadObj, linePs1, linePs2, type, IsS, Ps, PrePt, EndPt)
               Exit For
           End If
       Next
   End Sub

   ''' <summary>
   ''' Same search as the overload above, with TowPs also passed on to FindLine.
   ''' </summary>
   Public Sub GetObjsByfid(ByVal CadObj As CadLib.CadCore, ByVal spt As CadLib.PointDouble,
                           ByVal IsS As Boolean, ByVal type As Integer,
                           ByRef Ps As Collection, ByRef PrePt As UserPoint, ByRef EndPt As UserPoint,
                           ByRef TowPs() As UserPoint)
       Dim data As Data = DataPsCol.Item(1)
       Dim fids() As Integer

       CadObj.GetFidsByField(data.LinePs1.fno, fids, FieldCode.Type, type)
       Dim dismin As Double = 1000
       Dim minpt As CadLib.PointDouble
       For i As Integer = 0 To fids.Length - 1
           Dim r As CadLib.GraphicsBlock = CadObj.GetObjValue(data.LinePs1.fno, fids(i))
           Dim pt1 As CadLib.PointDouble = Nothing
           Dim pt2 As CadLib.PointDouble = Nothing
           r.GetBegEndPoint(pt1, pt2)
           Dim dis As Double = ComponentMath.CalcDistance(pt1, spt)
           If dis < dismin Then
               minpt = pt1
               dismin = dis
           End If
           dis = ComponentMath.CalcDistance(pt2, spt)
           If dis < dismin Then
               minpt = pt2
               dismin = dis
           End If
       Next
       For i As Integer = 1 To MaxIndex
           If DataPsCol.Contains(i.ToString) = False Then Continue For
           data = DataPsCol(i.ToString)
           If ComponentMath.IsSamePoint(data.LinePs1.Pt, minpt) OrElse
              ComponentMath.IsSamePoint(data.LinePs2.Pt, minpt) Then
               Dim linePs1, linePs2 As UserPoint
               If ComponentMath.IsSamePoint(data.LinePs1.Pt, minpt) Then
                   Dim r As New CadLib.GraphyRec
                   CadObj.GetRecByfid(data.LinePs1.fno, data.LinePs1.fid, r)
                   If r.type = type Then
                       linePs1 = data.LinePs1
                       linePs2 = data.LinePs2
                   Else
                       Continue For
                   End If
               Else
                   Dim r As New CadLib.GraphyRec
                   CadObj.GetRecByfid(data.LinePs2.fno, data.LinePs2.fid, r)
                   If r.type = type Then
                       linePs1 = data.LinePs2
                       linePs2 = data.LinePs1
                   Else
                       Continue For
                   End If
               End If
               FindLine(CadObj, linePs1, linePs2, type, IsS, Ps, PrePt, EndPt, TowPs)
               Exit For
           End If
       Next
   End Sub

   Public Sub GetEndLinesByPt(ByVal CadObj As CadLib.CadCore, ByVal spt As CadLib.PointDouble, ByVal type As Integer, ByRef Ps As Collection)
       Dim data As New Data
       For i As Integer = 1 To MaxIndex
           If DataPsCol.Contains(i.ToString) = False Then Continue For
           data = DataPsCol(i.ToString)
           ' Unlike GetObjsByfid, spt itself must coincide with a line end, because no
           ' nearest-endpoint search is made first.
           If ComponentMath.IsSamePoint(data.LinePs1.Pt, spt) OrElse
              ComponentMath.IsSamePoint(data.LinePs2.Pt, spt) Then
               Dim linePs1, linePs2 As UserPoint
               ' The end at spt goes first so the called overload starts from it.
               If ComponentMath.IsSamePoint(data.LinePs1.Pt, spt) Then
                   Dim r As New CadLib.GraphyRec
                   CadObj.GetRecByfid(data.LinePs1.fno, data.LinePs1.fid, r)
                   If r.type = type Then
                       linePs1 = data.LinePs1
                       linePs2 = data.LinePs2
                   Else
                       Continue For

                   End If
               Else
                   Dim r As New CadLib.GraphyRec
                   CadObj.GetRecByfid(data.LinePs2.fno, data.LinePs2.fid, r)
                   If r.type = type Then
                       linePs1 = data.LinePs2
                       linePs2 = data.LinePs1
                   Else
                       Continue For
                   End If
               End If
               ' The overload taking the oriented pair fills Ps, and only the first matching entry
               ' is used.
               GetEndLinesByPt(CadObj, linePs1, linePs2, Ps)
               Exit For
           End If
       Next
   End Sub

   Public Sub GetAllClose(ByRef Ps() As Collection)
       If DataPsCol Is Nothing Then Exit Sub
       If DataPsCol.Count < 2 Then Exit Sub
       Dim d As New Data
       For i As Integer = 1 To MaxIndex
           If DataPsCol.Contains(i.ToString) = False Then Continue For
           d = DataPsCol(i.ToString)
           If d.Left = True AndAlso d.Right = True Then Continue For
           ' GetIntCloseBackPs is used here, whereas GetMaxCloseArea uses GetOutCloseBackPs, and
           ' no companion rings are returned.
           GetIntCloseBackPs(d)
       Next
       ' Ps is cleared only after the early exits, so on those exits it keeps the caller's value.
       Ps = Nothing
       If BackPs Is Nothing = False Then

           For i As Integer = 0 To BackPs.Length - 1
               If BackPs(i).Count < 3 Then Continue For
               If Ps Is Nothing Then
                   ReDim Ps(0)
                   Ps(0) = New Collection
               Else
                   ReDim Preserve Ps(Ps.Length)
                   Ps(Ps.Length - 1) = New Collection
               End If
               For j As Integer = 1 To BackPs(i).Count
                   Ps(Ps.Length - 1).Add(BackPs(i)(j))
               Next
           Next
       End If
   End Sub

   ''' <summary>
   ''' 取悬空点
   ''' </summary>
   ''' <param name="Ps"></param>
   ''' <remarks></remarks>
   Private Sub GetGJPs(ByRef Ps() As Collection)
       ' Ps is cleared before the checks, so every early exit returns Nothing.
       Ps = Nothing
       If DataPsCol Is Nothing Then Exit Sub
       ' One entry is enough here, while the area queries need two.
       If DataPsCol.Count < 1 Then Exit Sub
       Dim d As New Data
       For i As Integer = 1 To MaxIndex
           If DataPsCol.Contains(i.ToString) = False Then Continue For
           d = DataPsCol(i.ToString)
           If d.Left = True AndAlso d.Right = True Then Continue For
           GetGJOutCloseBackPs(d)
           ' The search stops at the first entry after which BackPs is non-empty, so one call
           ' returns the groups of one entry; GetLGGjPs calls again for the rest.
           If Not BackPs Is Nothing Then Exit For
       Next
       If BackPs Is Nothing = False Then

           For i As Integer = 0 To BackPs.Length - 1
               ' Any non-empty group is kept, even one of one or two points, because these are not
               ' required to enclose an area.
               If BackPs(i).Count = 0 Then Continue For
               If Ps Is Nothing Then
                   ReDim Ps(0)
                   Ps(0) = New Collection
               Else
                   ReDim Preserve Ps(Ps.Length)
                   Ps(Ps.Length - 1) = New Collection
               End If
               For j As Integer = 1 To BackPs(i).Count
                   Ps(Ps.Length - 1).Add(BackPs(i)(j))
               Next
           Next
       End If
   End Sub

   ''' <summary>
   ''' 取联系的倾斜组
   ''' </summary>
   ''' <param name="Ps"></param>
   ''' <remarks></remarks>
   Private Sub GetLJPs(ByRef Ps() As Collection)
       Ps = Nothing
       If DataPsCol Is Nothing Then Exit Sub
       If DataPsCol.Count < 1 Then Exit Sub
       Do
           Dim i As Integer = 0
           For i = 0 To LinkPsAngle.Length - 1
               ' LinkPsAngle(i) holds the angles at point AllPs(i), and a point with exactly one
               ' angle is a loose end.
               If LinkPsAngle(i).Count <> 1 Then Continue For
               Dim Angle As Angle = LinkPsAngle(i)(1)
               If Ps Is Nothing Then
                   ReDim Ps(0)
               Else
                   ReDim Preserve Ps(Ps.Length)
               End If
               ' The group returned for this loose end is the two line points of its single angle.
               Dim col As New Collection
               col.Add(Angle.LinePs1)
               col.Add(Angle.LinePs2)

               Ps(Ps.Length - 1) = col

               ' Both flags are set on the angle's line so that later area and end searches skip
               ' it.
               Dim data As Data = DataPsCol.Item(Angle.Index.ToString)
               data.Left = True
               data.Right = True
               ' A Collection item cannot be replaced in place, so the entry is removed and added
               ' back under the same key to store the updated flags.
               DataPsCol.Remove(data.Index.ToString)
               DataPsCol.Add(data, data.Index.ToString)
               '取第一个点
               Dim pt1 As CadLib.PointDouble = Angle.LinePs1.Pt
               Dim pt2 As CadLib.PointDouble = Angle.LinePs2.Pt
               ' AllPs and LinkPsAngle share indexes, so the end found at index i is the current
               ' point and the other end is the far point.
               Dim index1 As Integer = AllPsIndexOf(AllPs, pt1)
               Dim index2 As Integer = AllPsIndexOf(AllPs, pt2)
               Dim IsE As Integer = 0
               Dim endPt As CadLib.PointDouble
               If index1 = i Then
                   IsE = index2
                   endPt = pt2
               ElseIf index2 = i Then
                   IsE = index1
                   endPt = pt1
               Else
                   ' When neither end sits at index i, the group and flags already recorded stay,
                   ' but the far point's links are left alone.
                   Continue For
               End If
               ' Removing the far point's angle that touches endPt drops the used line from its
               ' links. If that leaves one angle and IsE is above i, the same pass takes the far
               ' point as a new loose end, peeling a chain line by line.
               If LinkPsAngle(IsE).Count > 0 Then
                   For m As Integer = 1 To LinkPsAngle(IsE).Count
                       Dim a As Angle = LinkPsAngle(IsE)(m)
                       If ComponentMath.IsSamePoint(a.LinePs1.Pt, endPt) OrElse
                       ComponentMath.IsSamePoint(a.LinePs2.Pt, endPt) Then
                           LinkPsAngle(IsE).Remove(m)
                           Exit For
                       End If
                   Next
               End If
           Next
           If i > LinkPsAngle.Count - 1 Then Exit Do
       Loop

   End Sub

   ''' <summary>
   ''' gjPs is appended to and never cleared here, so a caller wanting a fresh result passes
   ''' Nothing.
   ''' </summary>
   Public Sub GetLGGjPs(ByRef gjPs() As Collection)
       Do
           Dim Ps() As Collection = Nothing
           GetLJPs(Ps)
           If Ps Is Nothing = False AndAlso Ps.Length > 0 Then
               For i As Integer = 0 To Ps.Length - 1
                   If gjPs Is Nothing Then
                       ReDim gjPs(0)
                   Else
                       ReDim Preserve gjPs(gjPs.Length)
                   End If
                   gjPs(gjPs.Length - 1) = Ps(i)
               Next
           End If
           ' ResetAllLine also runs when GetLJPs found nothing; it then excludes no line.
           ResetAllLine(Ps)
           Ps = Nothing
           GetGJPs(Ps)
           ' The loop ends only when GetGJPs returns no group; each round first removes the lines
           ' just returned.
           If Ps Is Nothing OrElse Ps.Length = 0 Then Exit Do
           For i As Integer = 0 To Ps.Length - 1
               If gjPs Is Nothing Then
                   ReDim gjPs(0)
               Else
                   ReDim Preserve gjPs(gjPs.Length)
               End If
               gjPs(gjPs.Length - 1) = Ps(i)
           Next
           ResetAllLine(Ps)
       Loop
   End Sub

   Private Sub ResetAllLine(ByVal ps() As Collection)
       ' findCol is used as a set of point Index values. Contains is checked before Add because a
       ' Collection raises an error on a duplicate key.
       Dim findCol As New Collection
       If ps Is Nothing = False AndAlso ps.Length > 0 Then
           For i As Integer = 0 To ps.Length - 1
               Dim p As Collection = ps(i)
               For j As Integer = 1 To p.Count
                   Dim pt As UserPoint = p(j)
                   If findCol.Contains(pt.Index) = True Then Continue For
                   findCol.Add(pt.Index, pt.Index)
               Next
           Next
       End If

       Dim pls() As CadLib.PolyLineBlock = Nothing
       For i As Integer = 1 To DataPsCol.Count
           Dim data As Data = DataPsCol(i)
           ' A line is left out when its Data index equals the Index of any grouped point.
           If findCol.Contains(data.Index) = True Then Continue For
           Dim pl As New CadLib.PolyLineBlock
           ' ReDim pl.ps(1) makes a two-point polyline from the line's two ends.
           ReDim pl.ps(1)
           pl.ps(0) = data.LinePs1.Pt
           pl.ps(1) = data.LinePs2.Pt
           If pls Is Nothing Then
               ReDim pls(0)
           Else
               ReDim Preserve pls(pls.Length)
           End If
           pls(pls.Length - 1) = pl
       Next
       ' FindAllLine receives only the remaining lines, and pls is Nothing when every line is
       ' excluded.
       FindAllLine(pls, Nothing)
   End Sub

   Private Sub GetGJOutCloseBackPs(ByVal data As Data)
       Dim ps1 As Collection = Nothing
       Dim rePs1 As Collection = Nothing
       Dim ps2 As Collection = Nothing
       Dim rePs2 As Collection = Nothing
       ' Each open side is searched, the left with FindSCloseAreaGJ and the right with
       ' FindNCloseAreaGJ; a side already used leaves its result Nothing.
       If data.Left = False Then
           FindSCloseAreaGJ(data, ps1, rePs1, False)
       End If
       If data.Right = False Then
           FindNCloseAreaGJ(data, ps2, rePs2, False)
       End If
       ' When neither side yields a group, BackPs and ReBackPs are not grown.
       If ps1 Is Nothing AndAlso ps2 Is Nothing Then Exit Sub
       If ps1 Is Nothing Then
           If BackPs Is Nothing Then
               ReDim BackPs(0)
               ReDim ReBackPs(0)
           Else
               ReDim Preserve BackPs(BackPs.Length)
               ReDim Preserve ReBackPs(ReBackPs.Length)
           End If
           BackPs(BackPs.Length - 1) = ps2
           ReBackPs(ReBackPs.Length - 1) = rePs2
       ElseIf ps2 Is Nothing Then
           If BackPs Is Nothing Then
               ReDim BackPs(0)
               ReDim ReBackPs(0)
           Else
               ReDim Preserve BackPs(BackPs.Length)
               ReDim Preserve ReBackPs(ReBackPs.Length)
           End If
           BackPs(BackPs.Length - 1) = ps1
           ReBackPs(ReBackPs.Length - 1) = rePs1
       Else
           ' BackPs and ReBackPs are always grown together so their indexes stay aligned. Worked
           ' case: from length 3, ReDim Preserve to upper bound 4 gives length 5, with ps1 at
           ' index 3 and ps2 at index 4.
           If BackPs Is Nothing Then
               ReDim BackPs(1)
               ReDim ReBackPs(1)
           Else
               ReDim Preserve BackPs(BackPs.Length + 1)
               ReDim Preserve ReBackPs(ReBackPs.Length + 1)
           End If
           BackPs(BackPs.Length - 2) = ps1
           BackPs(BackPs.Length - 1) = ps2

           ReBackPs(ReBackPs.Length - 2) = rePs1
           ReBackPs(ReBackPs.Length - 1) = rePs2
       End If
   End Sub
End Class
