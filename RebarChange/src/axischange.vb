' Turns CAD drawing entities into axis lines and arcs, each labelled with its axis signs.
' InitInfoChange or InitInfo loads the entities first. AxisChangeMain, ZNFMAxisChangeMain and
' ChangeAxis then clear the working collections and run the same pipeline: GetAllSize pairs
' circles with texts and leader lines into zfSign records, GetAllZL explodes the side graphics
' into segments and arcs and merges overlapping collinear segments, and DrawAxe groups them and
' attaches the signs. The stages pass their results through the class's collections, which each
' stage reads and rewrites in turn, so they must run in that order. Results come out as raw
' groups, as AxisLineClass and AxisArcClass lists, or as endpoint coordinates with start and end
' labels.
Imports System.Math
Imports MxDrawXLib
Imports MXCadDrawClass
Imports CadLib
Imports CadLib.CADVar
Imports GraphicsMathLib



Public Class Axischange
    ''' <summary>
    ''' Signs built by GetAllSize, each holding a circle centre and radius, its text and its leader
    ''' points. DeleteSameZF and DrawAxe read this collection, and DrawAxe reads it twice.
    ''' </summary>
    Private zfsigncol As New Collection
    ''' <summary>
    ''' Receives the signs that GetAllSize drops because their text is DBNull or has an empty
    ''' string.
    ''' </summary>
    Private deleteZfsignCol As New Collection
    ''' <summary>
    ''' Lines from the sign graphics that no sign took as its leader, stored by GetAllSize.
    ''' </summary>
    Private zfLinecol As New Collection
    Private zfArcCol As New Collection
    ''' <summary>
    ''' Texts left over after both pairing passes in GetAllSize.
    ''' </summary>
    Private ZfTextcol As New Collection
    ''' <summary>
    ''' Segments exploded from the side graphics, one for each pair of consecutive polyline points.
    ''' GetAllZL merges the overlapping collinear ones, and GetGroupLine then empties this
    ''' collection into the group lists.
    ''' </summary>
    Private zlLineCol As New Collection
    ''' <summary>
    ''' Arcs from the side graphics. LeaveZFToArc attaches signs to them before GetGroupArc empties
    ''' this collection into the arc group lists.
    ''' </summary>
    Private zlArcCol As New Collection
    ''' <summary>
    ''' Side graphics set by InitInfo and read by GetAllZL, so InitInfo or InitInfoChange must run
    ''' before any of the main entry points.
    ''' </summary>
    Private ZLGraphicsCol As Collection
    ''' <summary>
    ''' Sign graphics set by InitInfo and scanned by GetZFData.
    ''' </summary>
    Private ZFGraphicsCol As Collection
    ''' <summary>
    ''' Signs with leader points that still wait for a line or arc. DrawAxe fills it, and the attach
    ''' steps remove the signs they place. GetZfSign and FilteZFByZL put rejected signs back.
    ''' </summary>
    Private zfLeaveCol As New Collection
    ''' <summary>
    ''' Each item is an ArrayList of line records within 3 degrees of the first line in their group,
    ''' built by GetGroupLine.
    ''' </summary>
    Private zlLineGroupCol As New Collection '二维数组
    ''' <summary>
    ''' Line records whose direction matched no other line. DrawAxe also appends the lines built
    ''' from same-text sign pairs.
    ''' </summary>
    Private noGroupLeList As New ArrayList
    ''' <summary>
    ''' Each item is an ArrayList of arcs that share one centre point, built by GetGroupArc.
    ''' </summary>
    Private zlArcGroupcol As New Collection
    ''' <summary>
    ''' Arcs whose centre no other arc shares.
    ''' </summary>
    Private noGroupArcList As New ArrayList
    Private mConponentSucNum As Integer
    ''' <summary>
    ''' Lines that GetZfSign builds from two signs with the same text. DrawAxe moves them into
    ''' noGroupLeList.
    ''' </summary>
    Private otherLineCol As New Collection
    Sub New()

    End Sub

    ''' <summary>
    ''' Converts both entity lists into graphics blocks through GetGraphyByEntity and passes them to
    ''' InitInfo. The sign list becomes the sign graphics and the side list becomes the side
    ''' graphics. Entities that give no block are skipped, and dimension entities are skipped only
    ''' in the sign list.
    ''' </summary>
    Public Sub InitInfoChange(listSignEntity As List(Of MxDrawEntity), listSideEntity As List(Of MxDrawEntity))
        ' These locals hide the fields of the same names. The fields are set only by the InitInfo
        ' call at the end.
        Dim ZLGraphicsCol As New Collection
        Dim ZFGraphicsCol As New Collection
        For Each Entity As MxDrawEntity In listSignEntity
            If TypeOf Entity Is MxDrawDimension Then
                Continue For
            End If
            Dim obj = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(Entity)
            If obj Is Nothing Then
                Continue For
            End If
            ZFGraphicsCol.Add(obj)
        Next

        For Each Entity As MxDrawEntity In listSideEntity
            Dim obj = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(Entity)
            If obj Is Nothing Then
                Continue For
            End If
            ZLGraphicsCol.Add(obj)
        Next
        InitInfo(ZLGraphicsCol, ZFGraphicsCol)
    End Sub
    ''' <summary>
    ''' 初始化基本信息
    ''' </summary>
    ''' <param name="ZLGraphicsCol"></param>
    ''' <param name="ZFGraphicsCol"></param>
    Public Sub InitInfo(ZLGraphicsCol As Collection, ZFGraphicsCol As Collection)
        ' Stores the collection references themselves, so later runs see any change the caller
        ' makes to these collections between runs.
        Me.ZLGraphicsCol = ZLGraphicsCol
        Me.ZFGraphicsCol = ZFGraphicsCol
    End Sub
    ''' <summary>
    ''' First pairing pass. A text is a candidate for a circle when its insertion point lies within
    ''' radius + 1 of the centre, and the candidate whose box centre is nearest the centre wins. A
    ''' matched circle and its text are both removed, so the index stays put and the next circle
    ''' moves into it. An unmatched circle is kept for GetTextMbrPTinEllipse.
    ''' </summary>
    Private Sub GetTextPTinEllipse(ByRef ellipses As Collection, ByRef zftexts As Collection, ByRef lines As Collection)
        If ellipses Is Nothing OrElse ellipses.Count = 0 Then
            Exit Sub
        End If

        Dim i As Integer
        Dim j As Integer
        Dim mZftext As zftext
        Dim minDistance As Double
        Dim curSign As zfSign
        Dim arc As ArcShape '记录符号的所在圆弧
        Dim distance As Double
        Dim minDistanceAndInTextPtEllipseI As Integer
        Dim findZfText As Boolean
        i = 1
        minDistanceAndInTextPtEllipseI = 0
        ' A While loop is used because matched circles are removed during the scan.
        While i <= ellipses.Count
            curSign = New zfSign
            arc = ellipses(i)
            curSign.origpt = arc.OriginPt
            curSign.r = arc.Radius
            findZfText = False
            For j = 1 To zftexts.Count
                mZftext = zftexts(j)
                ' Example: with centre (0,0) and radius 400, a text inserted at (300,200) is 360.6
                ' away, within 401, so it is a candidate.
                If ComponentMath.CalcDistance(mZftext.zfpt, curSign.origpt) <= curSign.r + 1 Then
                    distance = ComponentMath.CalcDistance(mZftext.mbrzpt, curSign.origpt)
                    If findZfText = False Then
                        minDistance = distance
                        minDistanceAndInTextPtEllipseI = j
                        findZfText = True
                    ElseIf distance < minDistance Then
                        minDistance = distance
                        minDistanceAndInTextPtEllipseI = j
                    End If
                End If
            Next
            If findZfText = True Then
                curSign.zftext = zftexts(minDistanceAndInTextPtEllipseI)
                zftexts.Remove(minDistanceAndInTextPtEllipseI)
                ellipses.Remove(i)
                ' GetSignLine removes the chosen leader from lines, so a later circle cannot take
                ' the same line.
                GetSignLine(curSign, lines)
                zfsigncol.Add(curSign)
            Else
                i += 1
            End If
        End While


    End Sub
    ''' <summary>
    ''' Second pairing pass over the circles the first pass left. Here the box centre must lie
    ''' within radius + 1, and the insertion point decides which candidate is nearest. Circles are
    ''' not removed, and a circle with no candidate text creates no sign.
    ''' </summary>
    Private Sub GetTextMbrPTinEllipse(ByRef ellipses As Collection, ByRef zftexts As Collection, ByRef lines As Collection)
        If ellipses Is Nothing OrElse ellipses.Count = 0 Then
            Exit Sub
        End If

        Dim i As Integer
        Dim j As Integer
        Dim mZftext As zftext
        Dim minDistance As Double
        Dim curSign As zfSign
        Dim arc As ArcShape '记录符号的所在圆弧
        Dim distance As Double
        Dim minDistanceAndInTextPtEllipseI As Integer
        Dim findZfText As Boolean
        minDistanceAndInTextPtEllipseI = 0
        For i = 1 To ellipses.Count
            curSign = New zfSign
            arc = ellipses(i)
            curSign.origpt = arc.OriginPt
            curSign.r = arc.Radius
            findZfText = False
            For j = 1 To zftexts.Count
                mZftext = zftexts(j)
                If ComponentMath.CalcDistance(mZftext.mbrzpt, curSign.origpt) <= curSign.r + 1 Then
                    distance = ComponentMath.CalcDistance(mZftext.zfpt, curSign.origpt)
                    If findZfText = False Then
                        minDistance = distance
                        minDistanceAndInTextPtEllipseI = j
                        findZfText = True
                    ElseIf distance < minDistance Then
                        minDistance = distance
                        minDistanceAndInTextPtEllipseI = j
                    End If
                End If
            Next
            If findZfText = True Then
                curSign.zftext = zftexts(minDistanceAndInTextPtEllipseI)
                ' Removing the text keeps it from being paired with another circle in this loop.
                zftexts.Remove(minDistanceAndInTextPtEllipseI)
                GetSignLine(curSign, lines)
                zfsigncol.Add(curSign)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Recursively explodes a union block into one LineShape per pair of consecutive polyline
    ''' points and one ArcShape per arc block, appending them to the given collections. Other block
    ''' types are ignored.
    ''' </summary>
    Private Sub GetLineArc(obj As UnionBlock, ByRef lines As Collection, ByRef arclines As Collection)
        Dim i As Integer
        Dim j As Integer
        For i = 1 To obj.data.Count
            If TypeOf obj.data(i) Is PolyLineBlock Then
                Dim pts() As PointDouble
                pts = CType(obj.data(i), PolyLineBlock).ps

                ' A polyline of n points gives n - 1 segments, and one with fewer than two points
                ' gives none.
                For j = 0 To pts.Length - 2
                    Dim mline As LineShape = New LineShape
                    mline.Pt1 = pts(j)
                    mline.pt2 = pts(j + 1)
                    lines.Add(mline)
                Next

            ElseIf TypeOf obj.data(i) Is ArcBlock Then
                Dim arc As New ArcShape
                arc.OriginPt = ComponentMath.GetOriginPtByMbr(CType(obj.data(i), GraphicsBlock).DblMbr)
                arc.Radius = ComponentMath.GetRadiusByMbr(CType(obj.data(i), GraphicsBlock).DblMbr)
                ' The angle range is mirrored. StartAng 30 and EndAng 90 become 270 to 330, and
                ' start and end swap so the start still comes before the end.
                arc.StartAngle = 360 - CType(obj.data(i), ArcBlock).EndAng
                arc.EndAngle = 360 - CType(obj.data(i), ArcBlock).StartAng
                arclines.Add(arc)
            ElseIf TypeOf obj.data(i) Is UnionBlock Then
                GetLineArc(obj.data(i), lines, arclines)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Fills zlLineCol and zlArcCol from the side graphics, then merges segments that overlap on
    ''' the same line.
    ''' </summary>
    Private Sub GetAllZL()
        Dim ZLblock As GraphicsBlock
        Dim i As Integer
        Dim j As Integer
        Dim mline As line
        Dim mline1 As line
        For i = 1 To ZLGraphicsCol.Count
            ZLblock = ZLGraphicsCol(i)
            If ZLblock Is Nothing = True Then
                Continue For
            End If
            changlGraphy(ZLblock)
        Next
        ' Each merged segment replaces its two parts, so the collection only shrinks during this
        ' loop.
        i = 1
        Dim isMerge As Boolean
        isMerge = False
        ' When a pair merges, the partner at j is removed before the line at i, since j > i keeps
        ' i valid. The merged line goes to the end of the collection. i is not advanced because
        ' the next line now sits at i.
        While i <= zlLineCol.Count
            mline = zlLineCol(i)
            isMerge = False
            For j = i + 1 To zlLineCol.Count
                mline1 = zlLineCol(j)
                ' AndTwoLine updates mline by reference to the merged extent.
                If AndTwoLine(mline, mline1) Then
                    zlLineCol.Remove(j)
                    zlLineCol.Remove(i)
                    zlLineCol.Add(mline)
                    isMerge = True
                    Exit For
                End If
            Next
            If isMerge = True Then
            Else
                i += 1
            End If

        End While
    End Sub

    ''' <summary>
    ''' Builds the sign list. GetZFData sorts the sign graphics into texts, circles and lines, the
    ''' two pairing passes match circles with texts and leaders, and signs without a usable text
    ''' string are moved out.
    ''' </summary>
    Private Sub GetAllSize()
        Dim zftexts As New Collection
        Dim ellipses As New Collection
        Dim lines As New Collection
        Dim arclines As New Collection
        GetZFData(ZFGraphicsCol, zftexts, ellipses, lines)
        ' The insertion-point pass runs first and removes the circles it matches, so the
        ' box-centre pass only sees circles it could not place.
        GetTextPTinEllipse(ellipses, zftexts, lines)
        GetTextMbrPTinEllipse(ellipses, zftexts, lines)
        Dim mzfSign As zfSign
        Dim i As Integer
        Dim mzfstr As String
        i = 1
        ' A removal leaves the next sign at the same index, so i advances only when the sign is
        ' kept.
        While i <= zfsigncol.Count
            mzfSign = zfsigncol(i)
            If IsDBNull(mzfSign.zftext) = True Then
                deleteZfsignCol.Add(mzfSign)
                zfsigncol.Remove(i)
            Else
                mzfstr = mzfSign.zftext.zfstr
                If mzfstr Is Nothing OrElse mzfstr.Length = 0 Then
                    deleteZfsignCol.Add(mzfSign)
                    zfsigncol.Remove(i)
                Else
                    i += 1
                End If
            End If
        End While

        ' The leftovers from pairing are kept in the fields. zfArcCol receives the arclines
        ' collection, which this method does not add to.
        ZfTextcol = zftexts
        zfLinecol = lines
        zfArcCol = arclines
    End Sub
    ''' <summary>
    ''' 分析图元获取所有的字标
    ''' </summary>
    ''' <param name="GraphicsCol"></param>
    ''' <param name="zftexts">字标的集合</param>
    ''' <param name="ellipses">字标所在的点符号集合</param>
    ''' <param name="lines"> 其他所有直线集合 包括字标直线</param>
    ''' <remarks></remarks>
    Private Sub GetZFData(GraphicsCol As Collection, ByRef zftexts As Collection, ByRef ellipses As Collection, ByRef lines As Collection)
        Dim obj As GraphicsBlock
        Dim t As MBRVar
        Dim i As Integer
        Dim mZftext As zftext

        Dim myTextObj As TextObjectBlock
        Dim ptValue As PointDouble
        t = New MBRVar
        Dim ptZf As PointDouble
        ' Walks the sign graphics recursively. Texts become zftext records, and each polyline
        ' becomes a single line from its first point to its last. Arcs and ellipses both become
        ' circles, with the centre and radius taken from the bounding box. Other block types are
        ' skipped.
        For i = 1 To GraphicsCol.Count
            obj = GraphicsCol(i)
            If obj Is Nothing = True Then
                Continue For
            End If
            If TypeOf obj Is TextObjectBlock Then
                myTextObj = obj
                ptValue = New PointDouble(myTextObj.X, myTextObj.Y)
                LayerObjectClass.GetMbrValue(ptValue, t)
                mZftext = New zftext
                mZftext.zfid = 1
                mZftext.zfpt = ptValue

                Dim extendptbei As PointDouble
                Dim angle As Double
                extendptbei = New PointDouble(ptValue.X, ptValue.Y)
                ' The first offset runs 90 degrees from the text angle, wrapped once into the 0 to
                ' 359 range: a text at 300 degrees is offset along 30 degrees.
                angle = myTextObj.Angle + 90
                If angle >= 360 Then
                    angle -= 360
                End If
                Dim extendpt As PointDouble
                ' mbrzpt is reached from the insertion point by moving half the MBR's YMax across
                ' the text direction, then half its XMax along it. It therefore stands for the
                ' middle of the text box rather than its insertion corner.
                extendpt = ComponentMath.GetExtendPt(extendptbei, angle, myTextObj.MBR.YMax / 2)
                angle = myTextObj.Angle
                If angle >= 360 Then
                    angle -= 360
                End If
                Dim extendpt1 As PointDouble
                extendpt1 = ComponentMath.GetExtendPt(extendpt, angle, myTextObj.MBR.XMax / 2)
                ptZf = New PointDouble(extendpt1.X, extendpt1.Y)

                mZftext.mbrzpt = ptZf
                ' Line feed characters are removed, so labels split over several lines compare as
                ' one string.
                mZftext.zfstr = myTextObj.TextStr.Replace(ChrW(&HA), "")
                zftexts.Add(mZftext)
            ElseIf TypeOf obj Is PolyLineBlock Then
                Dim mline As New LineShape
                ' Only the begin and end points are kept, so a bent polyline leader is treated as
                ' one straight line.
                CType(obj, PolyLineBlock).GetBegEndPoint(mline.Pt1, mline.pt2)
                lines.Add(mline)
            ElseIf TypeOf obj Is ArcBlock Then
                Dim center As PointDouble
                Dim radius As Double
                center = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
                radius = ComponentMath.GetRadiusByMbr(obj.DblMbr)
                Dim mArc As New ArcShape
                mArc.OriginPt = center
                mArc.Radius = radius
                ellipses.Add(mArc)
            ElseIf TypeOf obj Is EllipseBlock Then
                Dim center As PointDouble
                Dim radius As Double
                center = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
                radius = ComponentMath.GetRadiusByMbr(obj.DblMbr)
                Dim mArc As New ArcShape
                mArc.OriginPt = center
                mArc.Radius = radius
                ellipses.Add(mArc)
            ElseIf TypeOf obj Is UnionBlock Then
                GetZFData(CType(obj, UnionBlock).data, zftexts, ellipses, lines)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Adds one side graphic to the side collections. Each polyline segment becomes a line record
    ''' with no signs and a zero count, and an arc block becomes an Arcline with mirrored angles. A
    ''' union block is exploded by GetZLLineArc.
    ''' </summary>
    Private Sub changlGraphy(obj As GraphicsBlock)
        If TypeOf obj Is PolyLineBlock Then
            Dim pts() As PointDouble
            Dim j As Integer
            pts = CType(obj, PolyLineBlock).ps
            For j = 0 To pts.Length - 2
                Dim mline As New line
                mline.linept0 = pts(j)
                mline.linept1 = pts(j + 1)
                mline.zfsign = Nothing
                mline.count = 0
                zlLineCol.Add(mline)
            Next
        End If

        If TypeOf obj Is ArcBlock Then
            Dim arc As New Arcline
            arc.OriginPt = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
            arc.Radius = ComponentMath.GetRadiusByMbr(obj.DblMbr)
            arc.StartAngle = 360 - CType(obj, ArcBlock).EndAng
            arc.EndAngle = 360 - CType(obj, ArcBlock).StartAng
            arc.count = 0
            arc.zfsign = Nothing
            zlArcCol.Add(arc)
        End If
        If TypeOf obj Is UnionBlock Then
            GetZLLineArc(obj, zlLineCol, zlArcCol)
        End If

    End Sub
    ''' <summary>
    ''' Recursive version of changlGraphy for union blocks. Segments are added to zlLineCol itself
    ''' rather than to the lines argument, while arcs go to arclines, so both land in the fields
    ''' when this is called with zlLineCol and zlArcCol.
    ''' </summary>
    Private Sub GetZLLineArc(obj As UnionBlock, ByRef lines As Collection, ByRef arclines As Collection)
        Dim i As Integer
        Dim j As Integer
        For i = 1 To obj.data.Count
            If TypeOf obj.data(i) Is PolyLineBlock Then
                Dim pts() As PointDouble
                pts = CType(obj.data(i), PolyLineBlock).ps

                For j = 0 To pts.Length - 2
                    Dim mline As New line
                    mline.linept0 = pts(j)
                    mline.linept1 = pts(j + 1)
                    mline.zfsign = Nothing
                    mline.count = 0
                    zlLineCol.Add(mline)
                Next

            ElseIf TypeOf obj.data(i) Is ArcBlock Then
                Dim arc As New Arcline
                arc.OriginPt = ComponentMath.GetOriginPtByMbr(CType(obj.data(i), GraphicsBlock).DblMbr)
                arc.Radius = ComponentMath.GetRadiusByMbr(CType(obj.data(i), GraphicsBlock).DblMbr)
                arc.StartAngle = 360 - CType(obj.data(i), ArcBlock).EndAng
                arc.EndAngle = 360 - CType(obj.data(i), ArcBlock).StartAng
                arc.count = 0
                arc.zfsign = Nothing
                arclines.Add(arc)
            ElseIf TypeOf obj.data(i) Is UnionBlock Then
                GetZLLineArc(obj.data(i), lines, arclines)
            End If
        Next
    End Sub
    Private Sub AxisChanglehs()
     
        DrawAxes()

    End Sub
    Public Sub DrawAxes()
        DrawAxe()
    End Sub
    ''' <summary>
    ''' Tests whether two segments lie on one line and overlap, and if so stretches line0 (passed by
    ''' reference) to cover both. If line0 lies inside line1, it becomes line1. If line1 lies inside
    ''' line0, line0 is unchanged. Collinear segments that do not touch return False.
    ''' </summary>
    Private Function AndTwoLine(ByRef line0 As line, line1 As line) As Boolean
        If ComponentMath.IsParallel(line0.linept0, line0.linept1, line1.linept0, line1.linept1) Then
            If ComponentMath.IsOnLine(line0.linept0, line1.linept0, line1.linept1) AndAlso ComponentMath.IsOnLine(line0.linept1, line1.linept0, line1.linept1) Then
                If ComponentMath.IsOnSect(line0.linept0, line1.linept0, line1.linept1) AndAlso ComponentMath.IsOnSect(line0.linept1, line1.linept0, line1.linept1) Then
                    line0 = line1
                    Return True
                ElseIf ComponentMath.IsOnSect(line1.linept0, line0.linept0, line0.linept1) AndAlso ComponentMath.IsOnSect(line1.linept1, line0.linept0, line0.linept1) Then
                    Return True
                Else
                    ' This check finds collinear segments where no end of either segment lies on
                    ' the other.
                    If Not ComponentMath.IsOnSect(line0.linept0, line1.linept0, line1.linept1) AndAlso Not ComponentMath.IsOnSect(line0.linept1, line1.linept0, line1.linept1) Then
                        If Not ComponentMath.IsOnSect(line1.linept0, line0.linept0, line0.linept1) AndAlso Not ComponentMath.IsOnSect(line1.linept1, line0.linept0, line0.linept1) Then
                            Return False
                        End If
                    End If
                    ' Partial overlap: the end of line0 that lies inside line1 is replaced by the
                    ' end of line1 outside line0. Example: line0 (0,0)-(10,0) and line1
                    ' (5,0)-(15,0). line0.linept0 is not inside line1, but line1.linept0 is inside
                    ' line0, so linept1 becomes (15,0), giving (0,0)-(15,0).
                    If ComponentMath.IsOnSect(line0.linept0, line1.linept0, line1.linept1) Then
                        If ComponentMath.IsOnSect(line1.linept0, line0.linept0, line0.linept1) Then
                            line0.linept0 = line1.linept1
                        Else
                            line0.linept0 = line1.linept0
                        End If
                        Return True
                    Else
                        If ComponentMath.IsOnSect(line1.linept0, line0.linept0, line0.linept1) Then
                            line0.linept1 = line1.linept1
                        Else
                            line0.linept1 = line1.linept0
                        End If
                        Return True
                    End If
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Finds the leader for a sign. The first line with an endpoint within 100 units of the circle
    ''' becomes sign.lines and is removed from lines; it is stored with the on-circle end first and
    ''' the far end last. A second segment may then be appended if one of its ends lies within 5
    ''' units of the far end and it is not perpendicular to the leader. Later steps read the last
    ''' two points as the leader's direction.
    ''' </summary>
    Private Sub GetSignLine(ByRef sign As zfSign, ByRef lines As Collection)
        Dim wuchaLen As Integer
        wuchaLen = 100
        Dim i As Integer
        Dim mline As LineShape
        Dim pts() As PointDouble
        Dim angle As Double
        Dim indexs() As Integer
        i = 1
        While i <= lines.Count
            mline = lines(i)
            ' The 0 to 360 range makes the whole circle count, so either end of a line can touch
            ' it.
            If ComponentMath.IsOnArc(mline.Pt1, sign.origpt, sign.r, 0, 360, wuchaLen) Then
                ReDim sign.lines(1)
                sign.lines(0) = mline.Pt1
                sign.lines(1) = mline.pt2
                lines.Remove(i)
                Exit While
            End If
            If ComponentMath.IsOnArc(mline.pt2, sign.origpt, sign.r, 0, 360, wuchaLen) Then
                ReDim sign.lines(1)
                sign.lines(0) = mline.pt2
                sign.lines(1) = mline.Pt1
                lines.Remove(i)
                Exit While
            End If
            i += 1
        End While
        If sign.lines Is Nothing OrElse sign.lines.Length = 0 Then
            Exit Sub
        End If
        pts = sign.lines
        ' The direction is taken from the far end back toward the circle.
        angle = ComponentMath.GetLineAngle(pts(pts.Length - 1), pts(pts.Length - 2))
        i = 1
        indexs = Nothing
        While i <= lines.Count
            mline = lines(i)
            Dim lineAngle As Double = ComponentMath.GetLineAngle(mline.Pt1, mline.pt2)
            ' Lines within 1 degree of perpendicular to the leader are skipped, so a crossing line
            ' at right angles is not taken as a continuation.
            If IsVerticalAngle(angle, lineAngle, 1) Then
                i += 1
            Else
                If ComponentMath.IsSamePoint(sign.lines(sign.lines.Length - 1), mline.Pt1, 5) OrElse ComponentMath.IsSamePoint(sign.lines(sign.lines.Length - 1), mline.pt2, 5) Then
                    If indexs Is Nothing OrElse indexs.Length = 0 Then
                        ReDim indexs(0)
                    Else
                        ReDim Preserve indexs(indexs.Length)
                    End If
                    indexs(indexs.Length - 1) = i
                End If
                i += 1
            End If
        End While
        If indexs Is Nothing OrElse indexs.Length = 0 Then
            Exit Sub
        End If
        ' A single candidate is appended as stored, Pt1 then pt2. With several candidates, the
        ' first whose two endpoints both project onto the leader line at points IsBreakLine
        ' accepts is taken.
        If indexs.Length = 1 Then
            ReDim Preserve sign.lines(sign.lines.Length + 1)
            sign.lines(sign.lines.Length - 2) = CType(lines(indexs(0)), LineShape).Pt1
            sign.lines(sign.lines.Length - 1) = CType(lines(indexs(0)), LineShape).pt2
            ' The appended segment is removed, so no other sign can claim it.
            lines.Remove(indexs(0))
        Else
            For i = 0 To indexs.Length - 1
                mline = lines(indexs(i))
                If ComponentMath.IsSamePoint(sign.lines(sign.lines.Length - 1), mline.Pt1, 5) OrElse ComponentMath.IsSamePoint(sign.lines(sign.lines.Length - 1), mline.pt2, 5) Then
                    Dim interPt0 As PointDouble = ComponentMath.NormalLineInterSect(mline.Pt1, sign.lines(sign.lines.Length - 1), sign.lines(sign.lines.Length - 2))
                    Dim interPt1 As PointDouble = ComponentMath.NormalLineInterSect(mline.pt2, sign.lines(sign.lines.Length - 1), sign.lines(sign.lines.Length - 2))
                    If ComponentMath.IsBreakLine(sign.lines(sign.lines.Length - 1), sign.lines(sign.lines.Length - 2), interPt0) AndAlso ComponentMath.IsBreakLine(sign.lines(sign.lines.Length - 1), sign.lines(sign.lines.Length - 2), interPt1) Then
                        ReDim Preserve sign.lines(sign.lines.Length + 1)
                        sign.lines(sign.lines.Length - 2) = CType(lines(indexs(i)), LineShape).Pt1
                        sign.lines(sign.lines.Length - 1) = CType(lines(indexs(i)), LineShape).pt2
                        lines.Remove(indexs(i))
                        Exit For
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Runs the full pipeline and returns four items in this order: the parallel line groups, the
    ''' ungrouped lines, the arc groups and the ungrouped arcs.
    ''' </summary>
    Public Function AxisChangeMain() As List(Of Object)

        ' The working collections are cleared so a repeat run on the same instance starts from the
        ' stored graphics alone. GetGroupLine and GetGroupArc later replace the group lists.
        mConponentSucNum = 0
        otherLineCol.Clear()
        zfLeaveCol.Clear()
        zfsigncol.Clear()
        zfLinecol.Clear()
        zfArcCol.Clear()
        ZfTextcol.Clear()
        zlArcCol.Clear()
        zlLineCol.Clear()

        GetAllSize()
        GetAllZL()
        AxisChanglehs()
        Dim bb As New List(Of Object)
        bb.Add(zlLineGroupCol)
        bb.Add(noGroupLeList)
        bb.Add(zlArcGroupcol)
        bb.Add(noGroupArcList)
        Return bb

    End Function
    ''' <summary>
    ''' Produces one plain coordinate record, with start and end labels, for each axis line from
    ''' ZNFMAxisChangeMain. Arcs are computed but not returned here.
    ''' </summary>
    Public Sub ChangeAxis(ByRef listAxisLineClassMx As List(Of AxisLineClassMx))
        Dim AxislineList As New List(Of AxisLineClass)
        Dim AxisArcList As New List(Of AxisArcClass)
        ZNFMAxisChangeMain(AxislineList, AxisArcList)


        For Each axisL As AxisLineClass In AxislineList
            Dim ptStart As New PointDouble

            Dim ptEnd As New PointDouble
            ' The record's points come from the polyline built by ConstructAxisLine.
            axisL.AxisLine.GetBegEndPoint(ptStart, ptEnd)
            Dim axisLM As New AxisLineClassMx
            axisLM.AxisLineSx = ptStart.X
            axisLM.AxisLineSy = ptStart.Y

            axisLM.AxisLineEx = ptEnd.X
            axisLM.AxisLineEy = ptEnd.Y
            If axisL.AxisOperator Is Nothing Then
                axisLM.AxisOperatorStart = ""
                axisLM.AxisOperatorEnd = ""
            ElseIf axisL.AxisOperator.Count = 0 Then
                axisLM.AxisOperatorStart = ""
                axisLM.AxisOperatorEnd = ""
            ElseIf axisL.AxisOperator.Count = 1 Then
                ' A single sign labels the end it is nearer to. Example: with start (0,0), end
                ' (1000,0) and sign centre (1050,0), 1050 > 50, so the label goes to the end and
                ' the start label stays empty.
                Dim dis1 As Double = ComponentMath.CalcDistance(axisL.AxisOperator(0).origpt, ptStart)
                Dim dis2 As Double = ComponentMath.CalcDistance(axisL.AxisOperator(0).origpt, ptEnd)
                If dis1 > dis2 Then
                    axisLM.AxisOperatorStart = ""
                    axisLM.AxisOperatorEnd = axisL.AxisOperator(0).zftext.zfstr
                Else
                    axisLM.AxisOperatorStart = axisL.AxisOperator(0).zftext.zfstr
                    axisLM.AxisOperatorEnd = ""
                End If

            ElseIf axisL.AxisOperator.Count = 2 Then
                ' With two signs, sign 0 goes to the end it is nearer to and sign 1 to the other
                ' end. With three or more signs, neither label is assigned.
                Dim dis1 As Double = ComponentMath.CalcDistance(axisL.AxisOperator(0).origpt, ptStart)
                Dim dis2 As Double = ComponentMath.CalcDistance(axisL.AxisOperator(0).origpt, ptEnd)
                If dis1 > dis2 Then
                    axisLM.AxisOperatorStart = axisL.AxisOperator(1).zftext.zfstr
                    axisLM.AxisOperatorEnd = axisL.AxisOperator(0).zftext.zfstr
                Else
                    axisLM.AxisOperatorStart = axisL.AxisOperator(0).zftext.zfstr
                    axisLM.AxisOperatorEnd = axisL.AxisOperator(1).zftext.zfstr
                End If
            End If
            listAxisLineClassMx.Add(axisLM)
        Next
    End Sub
    ''' <summary>
    ''' Runs the same pipeline as AxisChangeMain. It then appends one AxisLineClass for each grouped
    ''' and ungrouped line and one AxisArcClass for each grouped and ungrouped arc to the given
    ''' lists, which are not cleared first.
    ''' </summary>
    Public Sub ZNFMAxisChangeMain(ByRef AxislineList As List(Of AxisLineClass), ByRef AxisArcList As List(Of AxisArcClass))
        mConponentSucNum = 0
        otherLineCol.Clear()
        zfLeaveCol.Clear()
        zfsigncol.Clear()
        zfLinecol.Clear()
        zfArcCol.Clear()
        ZfTextcol.Clear()
        zlArcCol.Clear()
        zlLineCol.Clear()

        GetAllSize()
        GetAllZL()
        AxisChanglehs()
        Dim iCount = zlLineGroupCol.Count
        Dim i As Integer
        Dim zlLlines As ArrayList
        Dim k As Integer, lengthL As Integer

        For i = 1 To iCount
            zlLlines = zlLineGroupCol(i)
            k = 0
            lengthL = zlLlines.Count - 1
            k = 0
            For k = 0 To lengthL
                Dim mline = CType(zlLlines(k), line)
                ' ConstructAxisLine trims or extends the line to its sign centres; a Nothing
                ' result skips the line.
                Dim Layandline = ConstructAxisLine(mline)
                If Layandline Is Nothing = True Then
                    Continue For
                End If
                Dim mAxisLineClass As New AxisLineClass
                mAxisLineClass.AxisLine = Layandline
                ' Signs are copied only when the line has at least one, so AxisOperator otherwise
                ' keeps its default.
                If mline.zfsign IsNot Nothing AndAlso mline.zfsign.Length > 0 Then
                    mAxisLineClass.AxisOperator = mline.zfsign
                End If
                AxislineList.Add(mAxisLineClass)
            Next
        Next
        For k = 0 To noGroupLeList.Count - 1
            Dim mline = CType(noGroupLeList(k), line)
            Dim Layandline = ConstructAxisLine(mline)
            If Layandline Is Nothing = True Then
                Continue For
            End If
            Dim mAxisLineClass As New AxisLineClass
            mAxisLineClass.AxisLine = Layandline
            If mline.zfsign IsNot Nothing AndAlso mline.zfsign.Length > 0 Then
                mAxisLineClass.AxisOperator = mline.zfsign
            End If
            AxislineList.Add(mAxisLineClass)

        Next
        '=======================================================
        Dim iAcout = zlArcGroupcol.Count
        ' Arcs keep the centre, radius and mirrored angles set in changlGraphy or GetZLLineArc.
        For i = 1 To iAcout
            Dim larc As New ArrayList
            larc = zlArcGroupcol(i)
            Dim m As Integer = 0, o As Integer = larc.Count - 1
            m = 0
            Dim arc As Arcline
            Dim mAxisArc As AxisArcClass
            Do While m <= o
                arc = larc(m)
                mAxisArc = New AxisArcClass
                mAxisArc.OriginPt = arc.OriginPt
                mAxisArc.Radius = arc.Radius
                mAxisArc.EndAngle = arc.EndAngle
                mAxisArc.StartAngle = arc.StartAngle
                If arc.zfsign IsNot Nothing AndAlso arc.zfsign.Length > 0 Then
                    mAxisArc.AxisOperator = arc.zfsign
                End If
                AxisArcList.Add(mAxisArc)
                m += 1
            Loop

        Next
        Dim noAxis As Integer
        For noAxis = 0 To noGroupArcList.Count - 1
            Dim arc As Arcline = noGroupArcList(noAxis)
            Dim mAxisArc As New AxisArcClass
            mAxisArc.OriginPt = arc.OriginPt
            mAxisArc.Radius = arc.Radius
            mAxisArc.EndAngle = arc.EndAngle
            mAxisArc.StartAngle = arc.StartAngle
            If arc.zfsign IsNot Nothing AndAlso arc.zfsign.Length > 0 Then
                mAxisArc.AxisOperator = arc.zfsign
            End If
            AxisArcList.Add(mAxisArc)
        Next
    End Sub
    ''' <summary>
    ''' Builds the polyline for an axis line from its segment and signs. The two endpoints are first
    ''' put in the order OrderClass.PtOrder gives. With two or more signs, the first two sign
    ''' centres, ordered the same way, are projected onto the segment's line with
    ''' NormalLineInterSect and become the ends. With one sign, only the end nearer to that sign is
    ''' replaced by its projection.
    ''' </summary>
    Private Function ConstructAxisLine(le As line) As PolyLineBlock
        Dim Layandline0 As New PointDouble
        Dim Layandline1 As New PointDouble
        Dim TmpPtArr() As PointDouble = New PointDouble() {le.linept0, le.linept1}
        OrderClass.PtOrder(TmpPtArr, 2)
        le.linept0 = TmpPtArr(0)
        le.linept1 = TmpPtArr(1)
        ' A sign array of length zero matches none of the branches and leaves both points as new
        ' PointDouble values.
        If le.zfsign Is Nothing Then
            Layandline0 = le.linept0
            Layandline1 = le.linept1
        Else
            If le.zfsign.Length >= 2 Then
                TmpPtArr = New PointDouble() {le.zfsign(0).origpt, le.zfsign(1).origpt}
                OrderClass.PtOrder(TmpPtArr, 2)
                Layandline0 = ComponentMath.NormalLineInterSect(TmpPtArr(0), le.linept0, le.linept1)
                Layandline1 = ComponentMath.NormalLineInterSect(TmpPtArr(1), le.linept0, le.linept1)
            ElseIf le.zfsign.Length = 1 Then
                ' Example: with ends (0,0) and (1000,0) and a sign centre at (1100,300), the sign
                ' is about 1140 from the first end and about 316 from the second. The first end is
                ' kept, and the second becomes the projection of the centre.
                If ComponentMath.CalcDistance(le.zfsign(0).origpt, le.linept0) > ComponentMath.CalcDistance(le.zfsign(0).origpt, le.linept1) Then
                    Layandline0 = le.linept0
                    Layandline1 = ComponentMath.NormalLineInterSect(le.zfsign(0).origpt, le.linept0, le.linept1)
                Else
                    Layandline0 = ComponentMath.NormalLineInterSect(le.zfsign(0).origpt, le.linept0, le.linept1)
                    Layandline1 = le.linept1
                End If
            End If
        End If

        Return LayerObjectClass.ConstructGraphy(Layandline0, Layandline1)
      
    End Function
    ''' <summary>
    ''' Assigns signs to the side lines and arcs in stages. Signs whose leader runs along a grouped
    ''' line go first, then signs along an ungrouped line, then signs whose circle touches a line
    ''' end, and the rest go to arcs. Each stage takes the signs it places out of the pending
    ''' collection.
    ''' </summary>
    Private Sub DrawAxe()
        If zlLineCol.Count = 0 AndAlso zlArcCol.Count = 0 Then
            Exit Sub
        End If
        ' Duplicates are removed and lines grouped before any sign is attached, because the attach
        ' steps walk the group lists.
        DeleteSameZF()
        GetGroupLine()

        ' zlArcCol is still full here; GetGroupArc groups the arcs only at the end.
        If zlLineGroupCol.Count = 0 AndAlso zlArcCol.Count = 0 AndAlso noGroupLeList.Count = 0 AndAlso noGroupArcList.Count = 0 Then
            Exit Sub
        End If
        Dim mzfsign As zfSign
        ' Only signs that have leader points are queued for the leader-based stages.
        For Each mzfsign In zfsigncol
            If mzfsign.lines Is Nothing OrElse mzfsign.lines.length = 1 Then
            Else
                zfLeaveCol.Add(mzfsign)
            End If
        Next

        OtherLineToZF2() '这条线连接的字标符号多与一个时， 先处理
        LeaveZfToNoGroupLine2()
        ' Lines built from same-text sign pairs join the ungrouped lines, so the later stages and
        ' the output treat them as axes.
        For Each Objct As Object In otherLineCol
            noGroupLeList.Add(Objct)
        Next
        '获取剩余的没有字标符号的线，指向最近距离
        Dim leaveSignCol As New Collection
        ' Signs without a leader, plus leader signs no earlier stage placed, are offered to lines
        ' by the distance from circle to line end.
        For Each mzfsign In zfsigncol
            If mzfsign.lines Is Nothing OrElse mzfsign.lines.length = 1 Then
                leaveSignCol.Add(mzfsign)
            End If
        Next
        For Each mzfsign In zfLeaveCol
            leaveSignCol.Add(mzfsign)
        Next
        zfLeaveCol.Clear()
        UnionNobzLine(leaveSignCol)
        '获取剩余的弧边，指向最近距离

        For Each mzfsign In leaveSignCol
            ' UnionNobzLine removes the signs it gives to lines. Every sign still in leaveSignCol
            ' is then queued for the arc step.
            zfLeaveCol.Add(mzfsign)
        Next
        ' LeaveZFToArc must run before GetGroupArc, which empties zlArcCol into the arc group
        ' lists.
        LeaveZFToArc()
        GetGroupArc()
    End Sub
    ''' <summary>
    ''' Keeps the first sign at each centre point and removes every later sign whose centre matches
    ''' it under IsSamePoint's default tolerance.
    ''' </summary>
    Private Sub DeleteSameZF()
        Dim i As Integer
        Dim j As Integer
        Dim sign As zfSign
        Dim mSign As zfSign
        Dim zfstr As String

        If zfsigncol.Count = 0 Then
            Exit Sub
        End If
        i = 1
        While i <= zfsigncol.Count - 1
            sign = zfsigncol(i)
            j = i + 1
            While j <= zfsigncol.Count
                mSign = zfsigncol(j)


                If ComponentMath.IsSamePoint(sign.origpt, mSign.origpt) Then
                    zfstr = sign.zftext.zfstr
                    If zfstr = sign.zftext.zfstr Then
                        zfsigncol.Remove(j)
                        ' After a removal, j is not advanced because the next sign has moved into
                        ' j.
                        Continue While
                    End If
                End If
                j += 1
            End While
            i += 1
        End While
    End Sub
    ''' <summary>
    ''' 获取剩余的平行线
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetGroupLine()
        ' Groups lines greedily. The first remaining line starts a group, and every remaining line
        ' within 3 degrees of it, in either direction, joins. Groups of two or more are sorted
        ' with myReverserClass, and single lines go to the ungrouped list. zlLineCol ends empty.
        ' Each line is compared only with the first line of its group, so two members can differ
        ' by almost 6 degrees.
        Dim i As Integer
        Dim zllines As ArrayList
        Dim mzllines As Collection
        Dim noGrouplist As ArrayList
        Dim compare As IComparer
        Dim mline As line
        Dim mline1 As line
        zllines = New ArrayList
        mzllines = New Collection
        noGrouplist = New ArrayList
        compare = New myReverserClass
        mline = New line
        mline1 = New line
        While zlLineCol.Count <> 0
            mline = New line
            mline = zlLineCol.Item(1)
            zlLineCol.Remove(1)
            zllines = New ArrayList
            zllines.Add(mline)
            i = 1
            While i <= zlLineCol.Count
                mline1 = New line
                mline1 = zlLineCol.Item(i)
                If IsParallel(mline.linept0, mline.linept1, mline1.linept0, mline1.linept1) Then
                    zlLineCol.Remove(i)
                    zllines.Add(mline1)
                Else
                    i += 1
                End If
            End While
            If zllines.Count > 1 Then
                zllines.Sort(compare)
                mzllines.Add(zllines)
            Else
                noGrouplist.Add(zllines.Item(0))
            End If
        End While
        zlLineGroupCol = mzllines
        noGroupLeList = noGrouplist
    End Sub
    Public Function IsParallel(line1pt1 As PointDouble, line1pt2 As PointDouble, line2pt1 As PointDouble, line2pt2 As PointDouble) As Boolean
        Dim angle1 As Double
        Dim angle2 As Double
        angle1 = ComponentMath.GetLineAngle(line1pt1, line1pt2)
        angle2 = ComponentMath.GetLineAngle(line2pt1, line2pt2)
        ' The lines count as parallel when the angle difference is under 3 degrees, or within 3
        ' degrees of 180 or 360. Example: 1 and 359 differ by 358, above 357; 10 and 191 differ by
        ' 181, within 3 of 180.
        If Abs(angle1 - angle2) < 3 Or Abs(angle1 - angle2) > 357 Or Abs(Abs(angle1 - angle2) - 180) < 3 Or Abs(Abs(angle1 - angle2) - 180) > 357 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    '''  获取剩余的弧边
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetGroupArc()
        ' Uses the same greedy grouping as GetGroupLine, but an arc joins when its centre matches
        ' the first arc's centre under IsSamePoint. Arc groups are not sorted. zlArcCol ends
        ' empty.
        Dim i As Integer
        Dim zlarcs As ArrayList
        Dim mzlarcs As Collection
        Dim noGrouparclist As ArrayList
        Dim compare As IComparer
        Dim arc As Arcline
        Dim arc1 As Arcline
        zlarcs = New ArrayList
        mzlarcs = New Collection
        noGrouparclist = New ArrayList
        compare = New myReverserClass
        arc = New Arcline
        arc1 = New Arcline
        While zlArcCol.Count <> 0
            arc = New Arcline
            arc = zlArcCol.Item(1)
            zlArcCol.Remove(1)
            zlarcs = New ArrayList
            zlarcs.Add(arc)
            i = 1
            While i <= zlArcCol.Count
                arc1 = New Arcline
                arc1 = zlArcCol.Item(i)
                If ComponentMath.IsSamePoint(arc.OriginPt, arc1.OriginPt) Then
                    zlArcCol.Remove(i)
                    zlarcs.Add(arc1)
                Else
                    i += 1
                End If
            End While
            If zlarcs.Count > 1 Then
                mzlarcs.Add(zlarcs)
            Else
                noGrouparclist.Add(zlarcs.Item(0))
            End If
        End While
        zlArcGroupcol = mzlarcs
        noGroupArcList = noGrouparclist
    End Sub
    ''' <summary>
    ''' 其他的非直线 字标符号的连接到字符上
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OtherLineToZF2()
        ' For each line in the groups, pulls from zfLeaveCol every sign whose leader direction,
        ' taken from its last two points, is within 0.5 degrees of the line and whose last point
        ' lies within 10 units of the line. GetZfSign then decides which of those signs label the
        ' line.
        If zfLeaveCol.Count = 0 Then Exit Sub
        Dim i As Integer
        Dim j As Integer
        Dim zf As zfSign
        Dim mline As line
        Dim zfpts() As PointDouble
        Dim lines As ArrayList
        Dim linelist As List(Of line)
        Dim mline1 As line
        For i = 1 To zlLineGroupCol.Count
            lines = zlLineGroupCol(i)
            Dim k As Integer
            For k = 0 To lines.Count - 1
                mline = lines(k)

                '第二步，判断 最近的 符号 
                Dim zfsignList As New List(Of zfSign)
                j = 1
                While j <= zfLeaveCol.Count
                    zf = zfLeaveCol(j)
                    If zf.lines Is Nothing OrElse zf.lines.Length = 0 Then
                        j += 1
                        Continue While
                    End If
                    zfpts = zf.lines
                    ' The last point is the far end of the leader, or of its appended second
                    ' segment.
                    If IsOnTheSameLine(mline.linept0, mline.linept1, zfpts(zfpts.Length - 1), zfpts(zfpts.Length - 2), 0.5, 10) Then
                        zfsignList.Add(zf)
                        zfLeaveCol.Remove(j)
                    Else
                        j += 1
                    End If
                End While
                If zfsignList.Count = 0 Then
                    Continue For
                End If
                linelist = New List(Of line)
                ' GetZfSign updates mline by reference, so the result is stored back at k.
                If GetZfSign(zfsignList, mline, linelist) = True Then
                    lines(k) = mline

                Else
                    lines.Remove(k)
                End If
                For Each mline1 In linelist
                    otherLineCol.Add(mline1)
                Next
            Next

        Next
    End Sub
    ''' <summary>
    ''' 其他的非直线 字标符号的连接到剩余的字符上
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LeaveZfToNoGroupLine2()
        ' Does the same as OtherLineToZF2 for the ungrouped lines. It runs afterwards, so only
        ' signs no grouped line claimed are tested.
        If zfLeaveCol.Count = 0 Then Exit Sub
        Dim i As Integer
        Dim j As Integer
        Dim zf As zfSign
        Dim mline As line
        Dim zfpts() As PointDouble
        Dim linelist As List(Of line)
        Dim mline1 As line
        For j = 0 To noGroupLeList.Count - 1
            mline = noGroupLeList(j)

            Dim zfsignList As New List(Of zfSign)
            i = 1
            While i <= zfLeaveCol.Count
                zf = zfLeaveCol(i)
                If zf.lines Is Nothing OrElse zf.lines.Length = 0 Then
                    i += 1
                    Continue While
                End If
                zfpts = zf.lines
                If IsOnTheSameLine(mline.linept0, mline.linept1, zfpts(zfpts.Length - 1), zfpts(zfpts.Length - 2), 0.5, 10) Then
                    zfsignList.Add(zf)
                    zfLeaveCol.Remove(i)
                Else
                    i += 1
                End If
            End While
            If zfsignList.Count = 0 Then
                Continue For
            End If

            linelist = New List(Of line)
            If GetZfSign(zfsignList, mline, linelist) = True Then
                noGroupLeList(j) = mline

            Else
                noGroupLeList.Remove(j)
            End If
            For Each mline1 In linelist
                otherLineCol.Add(mline1)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Decides which gathered signs belong to le. FilteZFByZL returns signs whose leader falls
    ''' outside the extended line, and GetMainZF attaches signs to le. Any two remaining signs with
    ''' equal text become a new line between their leaders that carries both signs. Signs left
    ''' unpaired go back to zfLeaveCol.
    ''' </summary>
    Private Function GetZfSign(listZf As List(Of zfSign), ByRef le As line, ByRef listLine As List(Of line)) As Boolean
        Dim istrue As Boolean
        FilteZFByZL(listZf, le)


        istrue = GetMainZF(listZf, le)
        Dim i As Integer
        Dim j As Integer
        i = 0
        While i < listZf.Count
            j = i + 1
            While j < listZf.Count
                ' A pair is removed j first, then i, so index i stays valid. j restarts at i + 1
                ' because a new sign now sits at i.
                If listZf(i).zftext.zfstr = listZf(j).zftext.zfstr Then
                    Dim zfsigns(1) As zfSign
                    zfsigns(0) = listZf(i)
                    zfsigns(1) = listZf(j)
                    Dim templine As New line
                    ' The new line runs from the second-to-last leader point of the first sign to
                    ' the last leader point of the second.
                    templine.linept0 = zfsigns(0).lines(zfsigns(0).lines.Length - 2)
                    templine.linept1 = zfsigns(1).lines(zfsigns(1).lines.Length - 1)
                    templine.zfsign = zfsigns
                    listLine.Add(templine)

                    listZf.RemoveAt(j)
                    listZf.RemoveAt(i)
                    j = i + 1
                Else
                    j += 1
                End If
            End While
            i += 1
        End While
        For Each sign As zfSign In listZf
            zfLeaveCol.Add(sign)
        Next
        Return (istrue)


    End Function
    ''' <summary>
    ''' Extends le by 4000 units past each end and projects the leader's last two points onto it
    ''' with NormalLineInterSect. A sign goes back to zfLeaveCol when IsLineCantionLine rejects the
    ''' projected segment against the extended one.
    ''' </summary>
    Private Sub FilteZFByZL(ByRef listZf As List(Of zfSign), le As line)
        Dim linept0 As PointDouble
        Dim linept1 As PointDouble
        linept0 = ComponentMath.GetExtendPt(le.linept1, le.linept0, 4000)
        linept1 = ComponentMath.GetExtendPt(le.linept0, le.linept1, 4000)
        Dim zfPt0 As PointDouble
        Dim zfPt1 As PointDouble
        Dim zfpts() As PointDouble
        Dim i As Integer
        i = 0
        While i < listZf.Count()
            zfpts = listZf(i).lines
            zfPt0 = zfpts(zfpts.Length - 1)
            zfPt1 = zfpts(zfpts.Length - 2)

            zfPt0 = ComponentMath.NormalLineInterSect(zfPt0, linept0, linept1)
            zfPt1 = ComponentMath.NormalLineInterSect(zfPt1, linept0, linept1)
            If ComponentMath.IsLineCantionLine(linept0, linept1, zfPt0, zfPt1, False) = False Then
                zfLeaveCol.Add(listZf(i))
                ' RemoveAt shifts the next sign into i, so i advances only when the sign stays.
                listZf.RemoveAt(i)
            Else
                i += 1
            End If
        End While

    End Sub
    ''' <summary>
    ''' Attaches a sign to le unless IsLineOnLine accepts its leader against le; accepted signs stay
    ''' in the list. The first attached sign fixes the text, and later signs are attached only if
    ''' their text equals it, growing le.zfsign by one entry each time.
    ''' </summary>
    Private Function GetMainZF(listZf As List(Of zfSign), ByRef le As line) As Boolean
        Dim i As Integer
        Dim zf As zfSign
        Dim zfpts() As PointDouble
        Dim linept0 As PointDouble
        Dim linept1 As PointDouble

        i = 0
        While i < listZf.Count
            zf = listZf(i)
            zfpts = listZf(i).lines
            linept0 = zfpts(zfpts.Length - 1)
            linept1 = zfpts(zfpts.Length - 2)
            If ComponentMath.IsLineOnLine(le.linept0, le.linept1, linept0, linept1) = True Then
                i += 1
                Continue While
            End If
            If le.zfsign Is Nothing Then
                ReDim le.zfsign(0)
                le.zfsign(0) = zf
                listZf.RemoveAt(i)
            Else
                If zf.zftext.zfstr = le.zfsign(0).zftext.zfstr Then
                    ReDim Preserve le.zfsign(le.zfsign.Length)
                    le.zfsign(le.zfsign.Length - 1) = zf
                    listZf.RemoveAt(i)
                Else
                    i += 1
                End If
            End If
        End While

        ' Returns True on every path.
        Return (True)
    End Function
    ''' <summary>
    ''' Offers the leftover signs to each grouped and ungrouped line that has no signs yet, in group
    ''' order and then list order. Each sign taken is removed from nozfLinecol, so earlier lines get
    ''' first pick.
    ''' </summary>
    Private Sub UnionNobzLine(nozfLinecol As Collection)
        If nozfLinecol.Count = 0 Then
            Exit Sub
        End If
        Dim i As Integer
        Dim zllines As ArrayList
        Dim j As Integer
        Dim mline As line
        Dim length As Integer, k As Integer
        '获取剩余的没有字标符号的线，指向最近距离
        For i = 1 To zlLineGroupCol.Count
            zllines = zlLineGroupCol(i)
            j = 0
            length = zllines.Count - 1
            j = 0
            While j <= length
                mline = zllines(j)
                If mline.zfsign IsNot Nothing Then
                    j += 1
                    Continue While
                End If
                GetNozfLineGrid(mline, nozfLinecol)
                ' The updated line is stored back into the group list.
                zllines(j) = mline
                j += 1
            End While
        Next
        ' Ungrouped lines, including those built from sign pairs, are offered the signs the
        ' grouped lines did not take.
        For k = 0 To noGroupLeList.Count - 1
            mline = noGroupLeList(k)
            If mline.zfsign IsNot Nothing Then
                Continue For
            End If
            GetNozfLineGrid(mline, nozfLinecol)
            noGroupLeList(k) = mline
        Next
    End Sub
    ''' <summary>
    ''' Attaches up to two signs whose circle lies within 100 units of either end of le, taken in
    ''' collection order. Each sign taken leaves nozfLineCol, and the second one resizes the array
    ''' to two entries and ends the scan.
    ''' </summary>
    Private Sub GetNozfLineGrid(ByRef le As line, ByRef nozfLineCol As Collection)

        If nozfLineCol.Count = 0 Then
            Exit Sub
        End If
        Dim wuchalen As Integer
        wuchalen = 100
        Dim i As Integer
        Dim mzfsign As zfSign
        i = 1
        While i <= nozfLineCol.Count
            mzfsign = nozfLineCol(i)
            If ComponentMath.IsOnArc(le.linept0, mzfsign.origpt, mzfsign.r, 0, 360, wuchalen) = True Then
                If le.zfsign Is Nothing Then
                    ReDim le.zfsign(0)
                Else
                    ReDim Preserve le.zfsign(1)
                End If
                le.zfsign(le.zfsign.Length - 1) = mzfsign
                nozfLineCol.Remove(i)
                If le.zfsign.Length = 2 Then Exit While
            ElseIf ComponentMath.IsOnArc(le.linept1, mzfsign.origpt, mzfsign.r, 0, 360, wuchalen) = True Then
                If le.zfsign Is Nothing Then
                    ReDim le.zfsign(0)
                Else
                    ReDim Preserve le.zfsign(1)
                End If
                le.zfsign(le.zfsign.Length - 1) = mzfsign
                nozfLineCol.Remove(i)
                If le.zfsign.Length = 2 Then Exit While
            Else
                i += 1
            End If
        End While

    End Sub
    ''' <summary>
    ''' Attaches leftover signs to the nearest suitable arc in two passes. The first pass uses signs
    ''' with a leader: the leader's last point must lie within 50 units of the arc's circle and
    ''' within 500 of a point from GetArcTowPs. The second pass takes every sign still pending, with
    ''' or without a leader, and measures from the circle centre, with a band of three sign radii
    ''' and an end distance under 100.
    ''' </summary>
    Private Sub LeaveZFToArc()
        If zfLeaveCol.Count = 0 Then
            Exit Sub
        End If
        Dim mzfsign As zfSign
        Dim arc As Arcline
        Dim distance As Double
        Dim meiju As Integer, meiju1 As Integer
        Dim minDistance As Double, minDistanceI As Integer, Minfind As Boolean
        minDistanceI = -1
        minDistance = -1
        Dim findArc As Integer
        findArc = False
        Dim i As Integer
        Dim ptArr() As PointDouble
        ptArr = Nothing
        i = 1
        While i <= zfLeaveCol.Count
            mzfsign = zfLeaveCol(i)
            Minfind = False
            If mzfsign.lines Is Nothing OrElse mzfsign.lines.Length = 0 Then
                i += 1
                Continue While
            End If
            Dim arcpts() As PointDouble, pts() As PointDouble
            pts = mzfsign.lines
            Dim distance21 As Double
            Dim minDistanceI1 As Integer
            Dim find21 As Boolean = False


            For meiju1 = 1 To zlArcCol.Count
                arc = zlArcCol(meiju1)
                ' Both points GetArcTowPs puts in ptArr are compared, and the nearer one gives the
                ' distance.
                ComponentMath.GetArcTowPs(arc.OriginPt, arc.Radius, arc.StartAngle, arc.EndAngle, ptArr)
                '获取距离 
                distance21 = ComponentMath.CalcDistance(pts(pts.Length - 1), arc.OriginPt)
                ' Example: a point 5030 from the centre of an arc of radius 5000 is 30 off, under
                ' 50, so its end distance is then checked against 500.
                If Math.Abs(distance21 - arc.Radius) < 50 Then
                    distance21 = Math.Min(ComponentMath.CalcDistance(pts(pts.Length - 1), ptArr(0)), ComponentMath.CalcDistance(pts(pts.Length - 1), ptArr(1)))
                    If distance21 < 500 Then
                        If find21 = False Then
                            minDistance = distance21
                            minDistanceI1 = meiju1
                            find21 = True
                        ElseIf distance21 < minDistance Then
                            minDistance = distance21
                            minDistanceI1 = meiju1
                        End If
                    End If
                End If
            Next
            If find21 = True Then
                arc = zlArcCol(minDistanceI1)
                If arc.zfsign Is Nothing OrElse arc.zfsign.Length = 0 Then
                    ReDim arc.zfsign(0)
                Else
                    ReDim Preserve arc.zfsign(arc.zfsign.Length)
                End If
                arc.zfsign(arc.zfsign.Length - 1) = mzfsign
                ' The arc is removed and added again at the end once its sign list grows. The
                ' search restarts over all arcs for the next sign, so the new order skips none.
                zlArcCol.Remove(minDistanceI1)
                zlArcCol.Add(arc)
                ' The sign leaves zfLeaveCol and i stays, because the next sign now sits at i.
                zfLeaveCol.Remove(i)
                Continue While
            End If

            i += 1
        End While


        i = 1
        While i <= zfLeaveCol.Count
            mzfsign = zfLeaveCol(i)
            Minfind = False
            Dim distance22 As Double
            Dim minDistanceI1 As Integer
            Dim find21 As Boolean = False
            For meiju1 = 1 To zlArcCol.Count
                arc = zlArcCol(meiju1)

                ComponentMath.GetArcTowPs(arc.OriginPt, arc.Radius, arc.StartAngle, arc.EndAngle, ptArr)
                distance22 = ComponentMath.CalcDistance(mzfsign.origpt, arc.OriginPt)
                '获取距离 
                If Math.Abs(distance22 - arc.Radius) < mzfsign.r * 3 Then
                    ' Example: a sign radius of 400 gives a band of 1200. A centre 5600 from an
                    ' arc of radius 5000 is 600 off, inside the band, so the sign is a candidate
                    ' if one of the arc's points lies within 100 of its centre.
                    distance22 = Math.Min(ComponentMath.CalcDistance(mzfsign.origpt, ptArr(0)), ComponentMath.CalcDistance(mzfsign.origpt, ptArr(1)))
                    If distance22 < 100 Then
                        If find21 = False Then
                            minDistance = distance22
                            minDistanceI1 = meiju1
                            find21 = True
                        ElseIf distance22 < minDistance Then
                            minDistance = distance22
                            minDistanceI1 = meiju1
                        End If
                    End If
                End If
            Next

            If find21 = True Then
                arc = zlArcCol(minDistanceI1)
                If arc.zfsign Is Nothing OrElse arc.zfsign.Length = 0 Then
                    ReDim arc.zfsign(0)
                Else
                    ReDim Preserve arc.zfsign(arc.zfsign.Length)
                End If
                arc.zfsign(arc.zfsign.Length - 1) = mzfsign
                zlArcCol.Remove(minDistanceI1)
                zlArcCol.Add(arc)
                zfLeaveCol.Remove(i)
                Continue While
            End If
            i += 1
        End While


    End Sub
    ''' <summary>
    ''' Returns True when the second segment is within wuchaAngle of parallel to the first and its
    ''' first point lies within wuchalen of the first segment's line. Only linept0 is measured.
    ''' </summary>
    Public Function IsOnTheSameLine(pt0 As PointDouble, pt1 As PointDouble, linept0 As PointDouble, linept1 As PointDouble, wuchaAngle As Double, wuchalen As Integer) As Boolean
        Dim distance As Double
        ''第一步，判断是否平行 
        If IsParallel(pt0, pt1, linept0, linept1, wuchaAngle) Then
            ''第二步，判断 最近的 符号 
            distance = ComponentMath.GetPtToLine(pt0, pt1, linept0)
            If distance <= wuchalen Then
                Return (True)
            End If
        End If
        Return (False)
    End Function
    ''' <summary>
    ''' 两条线是否平行
    ''' </summary>
    ''' <param name="line1pt1"></param>
    ''' <param name="line1pt2"></param>
    ''' <param name="line2pt1"></param>
    ''' <param name="line2pt2"></param>
    ''' <returns></returns>
    Public Function IsParallel(line1pt1 As PointDouble, line1pt2 As PointDouble, line2pt1 As PointDouble, line2pt2 As PointDouble, wuchaAngle As Double) As Boolean
        Dim angle1 As Double
        Dim angle2 As Double
        Dim angle3 As Double
        angle1 = ComponentMath.GetLineAngle(line1pt1, line1pt2)
        angle2 = ComponentMath.GetLineAngle(line2pt1, line2pt2)
        ' Uses the same test as the four-argument IsParallel with a tolerance the caller gives.
        ' With 0.5, angles 90 and 270.3 differ by 180.3, which is 0.3 from 180, so they count as
        ' parallel.
        angle3 = 360 - wuchaAngle
        If Abs(angle1 - angle2) < wuchaAngle Or Abs(angle1 - angle2) > angle3 Or Abs(Abs(angle1 - angle2) - 180) < wuchaAngle Or Abs(Abs(angle1 - angle2) - 180) > angle3 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' 两个夹角是否是垂直
    ''' </summary>
    ''' <param name="angle1"></param>
    ''' <param name="angle2"></param>
    ''' <param name="wuchaNum"></param>
    ''' <returns></returns>
    Public Function IsVerticalAngle(angle1 As Double, angle2 As Double, wuchaNum As Integer) As Boolean
        ' Negative angles are moved into the 0 to 360 range first. The angles count as
        ' perpendicular when their difference is within wuchaNum of 90 or 270. Example: 350 and 80
        ' differ by 270, so with a tolerance of 1 they are perpendicular.
        If angle1 < 0 Then
            angle1 = angle1 + 360
        End If
        If angle2 < 0 Then
            angle2 = angle2 + 360
        End If
        If Abs(Abs(angle1 - angle2) - 90) < wuchaNum OrElse Abs(Abs(angle1 - angle2) - 270) < wuchaNum Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
