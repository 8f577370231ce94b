' Turns the objects on layers fno to fno + 2 into new graphics and writes each one back in place
' with CadObj.EditObject. The new graphic is made either by passing its points through
' ComponentMath.GetJXPt with a horizontal line found on layer fno + 1, or by rotating it.
' OrderLine orders the PenCode 1 segments on a layer: fzSameAngleObjs buckets them by rounded
' direction, and FZSameLine splits each bucket into groups that lie on one line and sorts those
' groups across the bucket. The resulting fid order is stored as two lookup collections. Smaller
' helpers parse a "low~high" level string, measure how much two height ranges overlap, compare
' names after removing RebarCommClass.regexSize matches, and build the line and arc drawn at a
' segment's start or end corner, sized by the class field cjR.
Imports System.Text.RegularExpressions
Imports CadLib
Imports GraphicsMathLib
Imports btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9

Partial Public Class PolegjzsClass
    ''' <summary>
    ''' Returns True when mName occurs in pName and, at its first occurrence, either ends pName or
    ''' is followed by a character that regexChar does not match. Example: pName "AB" with mName
    ''' "AB" matches to the end and gives True. When both names are empty, "".Contains("") is True
    ''' and the end check also gives True.
    ''' </summary>
    Private Function IsSameName(pName As String, mName As String) As Boolean
        Dim regexChar As Regex = New Regex(ol99ukmDA(6934))
        Dim regexOther As Regex = New Regex(ol99ukmDA(5454))
        ' Both names are stripped and trimmed before any comparison, so text matched by regexSize
        ' never decides the result.
        If RebarCommClass.regexSize.IsMatch(pName) Then pName = RebarCommClass.regexSize.Replace(pName, "").Trim()
        If RebarCommClass.regexSize.IsMatch(mName) Then mName = RebarCommClass.regexSize.Replace(mName, "").Trim()
        ' An empty pName with a non-empty mName is rejected here. An empty mName is contained in
        ' any pName, so it falls through to the boundary check at index 0.
        If (String.IsNullOrEmpty(pName) = False AndAlso pName.Contains(mName) = False) OrElse (String.IsNullOrEmpty(mName) = False AndAlso String.IsNullOrEmpty(pName) = True) Then
            Return False
        ElseIf pName.Contains(mName) = False Then
            Return False
        Else
            ' Only the first occurrence is examined; a later occurrence that would pass the
            ' boundary test is not looked for.
            Dim index As Integer = pName.IndexOf(mName)
            Dim endIndex As Integer = index + mName.Length
            If pName.Length = endIndex Then
                Return True
            Else
                ' The character right after the match decides: if regexChar matches it, mName
                ' counts as the front of a longer name and False is returned.
                Dim nextChar As String = CStr(pName(endIndex))
                If regexChar.IsMatch(nextChar) Then
                    Return False
                Else
                    Return True
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Tests whether the height range downHeight1..upheight1 overlaps downHeight2..upheight2.
    ''' CrossHeight is set to the lower of the two tops minus the higher of the two bottoms. Ranges
    ''' that only touch give False, and so does a first range whose top is not above its bottom.
    ''' CrossHeight is 0 whenever False is returned.
    ''' </summary>
    Public Function IsCross(upheight1 As Integer, downHeight1 As Integer, upheight2 As Integer, downHeight2 As Integer, ByRef CrossHeight As Integer) As Boolean
        CrossHeight = 0
        If upheight1 <= downHeight1 Then
            Return False
        ElseIf upheight1 >= upheight2 Then
            If upheight2 > downHeight1 Then
                ' Whichever bottom is higher is subtracted. Example: 0..500 against 100..300 gives
                ' 300 - 100 = 200.
                If downHeight1 > downHeight2 Then
                    CrossHeight = upheight2 - downHeight1
                Else
                    CrossHeight = upheight2 - downHeight2
                End If
                Return True
            Else
                Return False
            End If
        ElseIf upheight1 < upheight2 Then
            ' Here upheight1 is the overlap top. Example: 0..300 against 100..500 passes because
            ' 300 > 100, and the higher bottom is 100, so CrossHeight = 200.
            If upheight1 > downHeight2 Then
                If downHeight1 > downHeight2 Then
                    CrossHeight = upheight1 - downHeight1
                Else
                    CrossHeight = upheight1 - downHeight2
                End If
                Return True
            Else
                Return False
            End If
        Else
            If downHeight1 >= downHeight2 Then
                CrossHeight = upheight1 - downHeight1
            Else
                CrossHeight = upheight2 - downHeight2
            End If
            Return True
        End If
    End Function
    ''' <summary>
    ''' Splits levelstr such as "-0.05~3.6" at "~" into a bottom and a top and returns them through
    ''' downheight and upheight; that example gives -0.05 and 3.6. Both outputs start at 0 and stay
    ''' 0 for Nothing, for an empty string, or for text that does not split into exactly two parts,
    ''' such as "1~2~3".
    ''' </summary>
    Public Sub JXLeve(levelstr As String, ByRef downheight As Double, ByRef upheight As Double)
        downheight = 0
        upheight = 0
        If levelstr Is Nothing OrElse levelstr = "" Then Exit Sub
        Dim levels() As String = levelstr.Split("~"c)
        If levels.Length <> 2 Then Exit Sub
        Dim levelItem As String = levels(0)
        ' A numeric first part becomes the bottom. Text holding either of the first two marker
        ' strings sets the bottom to -100, and text holding the third marker sets the top to 500
        ' instead. Anything else zeroes both values and stops before the second part is read.
        If IsNumeric(levelItem) Then
            downheight = CDbl(levelItem)
        ElseIf levelItem.Contains(ol99ukmDA(1026)) OrElse levelItem.Contains(ol99ukmDA(1562)) Then
            downheight = -100
        ElseIf levelItem.Contains(ol99ukmDA(6964)) Then
            upheight = 500
        Else
            downheight = 0
            upheight = 0
            Exit Sub
        End If
        levelItem = levels(1)
        ' The second part follows the same marker rules, but here a number sets the top. An
        ' unrecognised second part discards the first part's result by zeroing both values.
        If IsNumeric(levelItem) Then
            upheight = CDbl(levelItem)
        ElseIf levelItem.Contains(ol99ukmDA(1026)) OrElse levelItem.Contains(ol99ukmDA(1562)) Then
            downheight = -100
        ElseIf levelItem.Contains(ol99ukmDA(6964)) Then
            upheight = 500
        Else
            downheight = 0
            upheight = 0
        End If
    End Sub
    ''' <summary>
    ''' Finds the first PenCode 3 object on layer fno + 1 and takes the point GetOriginPtByMbr
    ''' derives from its bounding rectangle. The reference line runs from that point to a point
    ''' 10000 units further along X, so it is horizontal. That one line is then applied to layers
    ''' fno, fno + 1 and fno + 2 in that order.
    ''' </summary>
    Private Sub DrawJXObj()
        Dim pt1 As PointDouble = New PointDouble
        Dim pt2 As PointDouble = New PointDouble
        Dim fids() As Integer = Nothing
        Dim i As Integer
        CadObj.GetAllObjs(fno + 1, fids)
        For i = 0 To fids.Length - 1
            Dim obj As GraphicsBlock = CadObj.GetObjValue(fno + 1, fids(i))
            If obj.PenCode = 3 Then
                Dim pt As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
                pt1 = New PointDouble(pt.X, pt.Y)
                pt2 = New PointDouble(pt1.X + 10000, pt1.Y)
                ' Exit For keeps the first PenCode 3 object found; any later ones are ignored.
                Exit For
            End If
        Next
        ' The reference point is read before any layer is edited, so the PenCode 3 object is
        ' transformed with everything else on fno + 1 without shifting the line.
        Dim fnos(2) As Integer
        fnos(0) = fno
        fnos(1) = fno + 1
        fnos(2) = fno + 2
        Dim j As Integer
        For j = 0 To fnos.Length - 1
            DrawJXObj(fnos(j), pt1, pt2)
        Next
    End Sub
    ''' <summary>
    ''' Rewrites every object on curfno in place. Each object is read with its GraphyRec, converted
    ''' by GetJXObj, and stored back under rctemp.fid so the record keeps its id. A layer with no
    ''' objects returns at once.
    ''' </summary>
    Private Sub DrawJXObj(curfno As Integer, pt1 As PointDouble, pt2 As PointDouble)
        Dim fids() As Integer = Nothing
        Dim i As Integer
        CadObj.GetAllObjs(curfno, fids)
        If fids Is Nothing = True Then Exit Sub
        For Each fid As Integer In fids
            Dim rctemp As GraphyRec = New GraphyRec
            Dim obj As GraphicsBlock = CadObj.GetObjValue(curfno, fid, rctemp)
            Dim jxObj As GraphicsBlock = Nothing
            GetJXObj(obj, pt1, pt2, jxObj)
            CadObj.EditObject(curfno, rctemp.fid, jxObj, rctemp)
        Next
    End Sub
    ''' <summary>
    ''' Builds a new graphic whose defining points are each passed through ComponentMath.GetJXPt
    ''' with the line linept1-linept2. Polylines, arcs, unions of lines and arcs, and ellipses are
    ''' handled; any other type leaves jxObj as Nothing.
    ''' </summary>
    Private Sub GetJXObj(obj As GraphicsBlock, linept1 As PointDouble, linept2 As PointDouble, ByRef jxObj As GraphicsBlock)
        If TypeOf obj Is PolyLineBlock Then
            ' Each vertex is replaced in the ps array, and the new polyline is built from that
            ' array, so vertex count and order are kept.
            Dim ps() As PointDouble = DirectCast(obj, PolyLineBlock).ps
            Dim i As Integer
            For i = 0 To ps.Length - 1
                ps(i) = ComponentMath.GetJXPt(linept1, linept2, ps(i))
            Next
            jxObj = LayerObjectClass.ConstructGraphy(ps)
        ElseIf TypeOf obj Is ArcBlock Then
            Dim mRadius, startAng, endAng As Double
            Dim startPT, endPT, mCenterPT As PointDouble
            mCenterPT = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
            mRadius = ComponentMath.GetRadiusByMbr(obj.DblMbr)
            ' Stored arc angles are turned into 360 - angle before GetExtendPt uses them;
            ' fzSameAngleObjs applies the same conversion to EndAng. Example: EndAng 90 becomes
            ' 270.
            endAng = 360 - CType(obj, ArcBlock).EndAng
            startAng = 360 - CType(obj, ArcBlock).StartAng
            ' startPT is placed at the converted end angle and endPT at the converted start angle.
            ' The constructor below again receives the angles in swapped order, so the end-point
            ' roles are exchanged twice.
            startPT = ComponentMath.GetExtendPt(mCenterPT, endAng, mRadius)
            endPT = ComponentMath.GetExtendPt(mCenterPT, startAng, mRadius)
            startPT = ComponentMath.GetJXPt(linept1, linept2, startPT)
            endPT = ComponentMath.GetJXPt(linept1, linept2, endPT)
            ' The centre is mapped as well, and the new angles are measured from the mapped centre
            ' to the mapped end points; the radius is reused unchanged.
            mCenterPT = ComponentMath.GetJXPt(linept1, linept2, mCenterPT)
            Dim newstartAng, newendAng As Double
            newstartAng = ComponentMath.GetLineAngle(startPT, mCenterPT)
            newendAng = ComponentMath.GetLineAngle(endPT, mCenterPT)
            jxObj = LayerObjectClass.ConstructGraphy(mCenterPT, mRadius, newendAng, newstartAng)
        ElseIf TypeOf obj Is UnionBlock Then
            ' objs is sized data.Count + 1 so its indices line up with the 1-based Collection
            ' data; slot 0 is never filled.
            Dim objs(CType(obj, UnionBlock).data.Count) As GraphicsBlock
            For i = 1 To CType(obj, UnionBlock).data.Count
                Dim mJxobj As GraphicsBlock = DirectCast(DirectCast(obj, UnionBlock).data.Item(i), GraphicsBlock)
                ' A polyline member is reduced to its begin and end points, so any intermediate
                ' vertices are dropped and it comes back as a two-point line.
                If TypeOf mJxobj Is PolyLineBlock Then
                    Dim begpt, endpt As PointDouble
                    begpt = New PointDouble
                    endpt = New PointDouble
                    mJxobj.GetBegEndPoint(begpt, endpt)
                    begpt = ComponentMath.GetJXPt(linept1, linept2, begpt)
                    endpt = ComponentMath.GetJXPt(linept1, linept2, endpt)
                    objs(i) = LayerObjectClass.ConstructGraphy(begpt, endpt)
                Else
                    Dim mRadius, startAng, endAng As Double
                    Dim startPT, endPT, mCenterPT As PointDouble
                    mCenterPT = ComponentMath.GetOriginPtByMbr(mJxobj.DblMbr)
                    mRadius = ComponentMath.GetRadiusByMbr(mJxobj.DblMbr)
                    endAng = 360 - CType(mJxobj, ArcBlock).EndAng
                    startAng = 360 - CType(mJxobj, ArcBlock).StartAng
                    startPT = ComponentMath.GetExtendPt(mCenterPT, endAng, mRadius)
                    endPT = ComponentMath.GetExtendPt(mCenterPT, startAng, mRadius)
                    startPT = ComponentMath.GetJXPt(linept1, linept2, startPT)
                    endPT = ComponentMath.GetJXPt(linept1, linept2, endPT)
                    mCenterPT = ComponentMath.GetJXPt(linept1, linept2, mCenterPT)
                    Dim newstartAng, newendAng As Double
                    newstartAng = ComponentMath.GetLineAngle(startPT, mCenterPT)
                    newendAng = ComponentMath.GetLineAngle(endPT, mCenterPT)
                    objs(i) = LayerObjectClass.ConstructGraphy(mCenterPT, mRadius, newendAng, newstartAng)
                End If
            Next
            jxObj = LayerObjectClass.ConstructGraphy(objs)
        ElseIf TypeOf obj Is EllipseBlock Then
            ' The ellipse is rebuilt as a square bounding rectangle of half-width radius around
            ' the mapped centre. Only the centre moves, and the size comes from GetRadiusByMbr.
            Dim radius As Double
            Dim mEllipeseobj As EllipseBlock
            Dim centpt, jxpt As PointDouble
            centpt = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
            radius = ComponentMath.GetRadiusByMbr(obj.DblMbr)
            jxpt = ComponentMath.GetJXPt(linept1, linept2, centpt)
            mEllipeseobj = New EllipseBlock
            mEllipeseobj.DblMbr.XMax = jxpt.X + radius
            mEllipeseobj.DblMbr.YMax = jxpt.Y + radius
            mEllipeseobj.DblMbr.XMin = jxpt.X - radius
            mEllipeseobj.DblMbr.YMin = jxpt.Y - radius
            jxObj = mEllipeseobj
        Else

        End If

    End Sub
    ''' <summary>
    ''' Applies GetRotateObj, with the given angle and point, to every object on layers fno, fno + 1
    ''' and fno + 2.
    ''' </summary>
    Public Sub DrawRotateObj(pt As PointDouble, rotate As Double)
        Dim fnos(2) As Integer
        fnos(0) = fno
        fnos(1) = fno + 1
        fnos(2) = fno + 2
        Dim j As Integer
        For j = 0 To fnos.Length - 1
            DrawRotateObj(fnos(j), pt, rotate)
        Next

    End Sub

    ''' <summary>
    ''' Unlike the DrawJXObj overload, this skips any object for which GetRotateObj returns Nothing,
    ''' so that object keeps its stored geometry. The rest are written back under their own fid.
    ''' </summary>
    Private Sub DrawRotateObj(curfno As Integer, pt As PointDouble, rotate As Double)
        Dim fids() As Integer = Nothing
        Dim i As Integer
        CadObj.GetAllObjs(curfno, fids)
        If fids Is Nothing = True Then Exit Sub
        For Each fid As Integer In fids
            Dim rctemp As GraphyRec = New GraphyRec
            Dim obj As GraphicsBlock = CadObj.GetObjValue(curfno, fid, rctemp)
            Dim jxObj As GraphicsBlock = Nothing
            jxObj = LayerObjectClass.GetRotateObj(obj, rotate, pt)
            If jxObj Is Nothing = True Then
                Continue For
            End If
            CadObj.EditObject(curfno, rctemp.fid, jxObj, rctemp)
        Next
    End Sub

    ''' <summary>
    ''' Pre-increments the shared layerNextId counter, so the first call returns the starting value
    ''' plus 1 and later calls give consecutive ids.
    ''' </summary>
    Private Function GetNextLayerId() As Integer
        layerNextId += 1
        Return layerNextId
    End Function
    '获取线段的割角信息
    Private Sub GetLineStarGJXX(pt1 As PointDouble, pt2 As PointDouble, origPt1 As PointDouble, origPt2 As PointDouble, ByRef lineObj As GraphicsBlock, ByRef arcObj As GraphicsBlock)
        ' pt1 and pt2 are reassigned below, so their original values are kept in linept1 and
        ' linept2, and the arc's far end is taken from linept1. The corner is at origPt1, and
        ' lineAng is measured with origPt2 and origPt1 in the opposite order to GetLineEndGJXX.
        Dim linept1 As PointDouble = pt1
        Dim linept2 As PointDouble = pt2
        Dim cjpt1 As PointDouble = origPt1
        Dim cjpt2 As PointDouble = origPt2
        Dim lineAng As Double = ComponentMath.GetLineAngle(cjpt2, cjpt1)
        Dim angle1 As Double = lineAng + 45
        Dim angle2 As Double = lineAng + 135
        ' A 1000-unit probe runs from the corner at lineAng + 45 and is intersected with the line
        ' pt1-pt2. When IsBreakLine reports that point, both offsets switch sign to -45 and -135.
        Dim extendpt As PointDouble = ComponentMath.GetExtendPt(cjpt1, angle1, 1000)
        Dim ptt As PointDouble = cjpt1
        Dim linept As PointDouble = ComponentMath.GetTowLineIntersecPt(pt1, pt2, extendpt, ptt)
        If ComponentMath.IsBreakLine(pt1, pt2, linept) = True Then
            '防止割角方向交换
            angle1 = lineAng - 45
            angle2 = lineAng - 135
        End If
        ' pt1 lies cjR from the corner along angle2, and pt2 lies 2 * cjR beyond it along angle1.
        ' Because angle1 and angle2 differ by 90 degrees in both sign cases, the segment leaves
        ' pt1 at right angles to the radius from origPt1.
        pt1 = ComponentMath.GetExtendPt(cjpt1, angle2, cjR)
        pt2 = ComponentMath.GetExtendPt(pt1, angle1, 2 * cjR)
        '生成圆弧
        Dim arcang1 As Double
        Dim arcang2 As Double
        arcang1 = ComponentMath.GetLineAngle(pt1, origPt1)
        arcang2 = ComponentMath.GetLineAngle(linept1, origPt1)
        ' The two angles are ordered so the arc runs from the lower value to the higher one over
        ' less than 180 degrees, with 360 added when that short way crosses zero. Example: arcang1
        ' = 350 and arcang2 = 10 differ by 340, so arcang2 becomes 370 and the arc spans 350 to
        ' 370. Starting from 10 and 350 gives the same 350 to 370.
        If Math.Abs(arcang2 - arcang1) < 180 Then
            If arcang2 < arcang1 Then
                Dim mtemp As Double = arcang1
                arcang1 = arcang2
                arcang2 = mtemp
            End If
        Else
            If arcang1 < arcang2 Then
                arcang1 = arcang1 + 360
                Dim mtemp As Double = arcang1
                arcang1 = arcang2
                arcang2 = mtemp
            Else
                arcang2 = arcang2 + 360
            End If
        End If
        ' The class field cjR sets both the arc radius and the segment offsets, so it must hold
        ' the wanted size before this is called.
        arcObj = LayerObjectClass.ConstructGraphy(origPt1, cjR, arcang1, arcang2)
        lineObj = LayerObjectClass.ConstructGraphy(pt1, pt2)
    End Sub
    ''' <summary>
    ''' Same construction as GetLineStarGJXX, but at the corner origPt2. lineAng is measured from
    ''' origPt1 to origPt2, the probe starts at origPt2, and the arc is centred on origPt2 and
    ''' closes toward the original pt2 kept in linept2.
    ''' </summary>
    Private Sub GetLineEndGJXX(pt1 As PointDouble, pt2 As PointDouble, origPt1 As PointDouble, origPt2 As PointDouble, ByRef lineObj As GraphicsBlock, ByRef arcObj As GraphicsBlock)
        Dim linept1 As PointDouble = pt1
        Dim linept2 As PointDouble = pt2
        Dim cjpt1 As PointDouble = origPt1
        Dim cjpt2 As PointDouble = origPt2
        Dim lineAng As Double = ComponentMath.GetLineAngle(cjpt1, cjpt2)
        Dim angle1 As Double = lineAng + 45
        Dim angle2 As Double = lineAng + 135
        Dim extendpt As PointDouble = ComponentMath.GetExtendPt(cjpt2, angle1, 1000)
        Dim ptt As PointDouble = cjpt2
        Dim linept As PointDouble = ComponentMath.GetTowLineIntersecPt(pt1, pt2, extendpt, ptt)
        If ComponentMath.IsBreakLine(pt1, pt2, linept) = True Then
            '防止割角方向交换
            angle1 = lineAng - 45
            angle2 = lineAng - 135
        End If
        pt1 = ComponentMath.GetExtendPt(cjpt2, angle2, cjR)
        pt2 = ComponentMath.GetExtendPt(pt1, angle1, 2 * cjR)
        '生成圆弧
        Dim arcang1 As Double
        Dim arcang2 As Double
        arcang1 = ComponentMath.GetLineAngle(pt1, origPt2)
        arcang2 = ComponentMath.GetLineAngle(linept2, origPt2)
        ' Same short-way ordering of the two arc angles as in GetLineStarGJXX.
        If Math.Abs(arcang2 - arcang1) < 180 Then
            If arcang2 < arcang1 Then
                Dim mtemp As Double = arcang1
                arcang1 = arcang2
                arcang2 = mtemp
            End If
        Else
            If arcang1 < arcang2 Then
                arcang1 = arcang1 + 360
                Dim mtemp As Double = arcang1
                arcang1 = arcang2
                arcang2 = mtemp
            Else
                arcang2 = arcang2 + 360
            End If
        End If
        arcObj = LayerObjectClass.ConstructGraphy(origPt2, cjR, arcang1, arcang2)
        lineObj = LayerObjectClass.ConstructGraphy(pt1, pt2)

    End Sub
    ''' <summary>
    ''' Orders the segments on layer fno + 1 and stores the result in the class fields orderfidsCol
    ''' and orderidCol, replacing their earlier contents.
    ''' </summary>
    Public Sub OrderLine()
        Dim linefno As Integer = fno + 1
        Dim lineids() As Integer = Nothing
        CadObj.GetAllObjs(linefno, lineids)
        If lineids Is Nothing = True Then Exit Sub
        Dim linesCol As Collection = New Collection
        For i = 0 To lineids.Length - 1
            Dim lineobj As GraphicsBlock = CadObj.GetObjValue(linefno, lineids(i))
            ' Only PenCode 1 objects are ordered. A polyline whose begin and end points coincide
            ' has no direction and is left out.
            If (lineobj.PenCode <> 1) Then
                Continue For
            End If
            If TypeOf lineobj Is PolyLineBlock Then
                Dim pt1, pt2 As PointDouble
                pt1 = New PointDouble
                pt2 = New PointDouble
                lineobj.GetBegEndPoint(pt1, pt2)
                If ComponentMath.IsSamePoint(pt1, pt2) = True Then
                    Continue For
                End If
            End If
            Dim fidobjtemp As New fidObj
            fidobjtemp.fid = lineids(i)
            fidobjtemp.obj = lineobj
            linesCol.Add(fidobjtemp, Nothing, Nothing, Nothing)
        Next
        Dim fzCol As Collection = Nothing
        fzSameAngleObjs(linesCol, fzCol)
        Dim orderfids() As Integer = Nothing
        GetOrderfids(fzCol, orderfids)
        ' The two lookups map each way between a fid and its 1-based position. Example: for
        ' orderfids {42, 17}, orderfidsCol("42") = 1 and orderidCol("2") = 17. Collection.Add
        ' raises an error on a repeated key, so each fid may appear only once.
        orderfidsCol = New Collection
        orderidCol = New Collection
        For i = 0 To orderfids.Length - 1
            orderfidsCol.Add(i + 1, orderfids(i).ToString, Nothing, Nothing)
            orderidCol.Add(orderfids(i), (i + 1).ToString, Nothing, Nothing)
        Next
    End Sub
    ''' <summary>
    ''' Same ordering for the layer passed in, whose fno parameter hides the class field; results go
    ''' to the ByRef collections instead of the class fields. If the layer has no objects, the sub
    ''' returns before touching them and the caller's collections stay as they were. An empty
    ''' ordering produces two new empty collections.
    ''' </summary>
    Public Sub OrderLine(fno As Integer, ByRef orderfidCol As Collection, ByRef orderidCol As Collection)

        Dim lineids() As Integer = Nothing
        CadObj.GetAllObjs(fno, lineids)
        If lineids Is Nothing = True Then Exit Sub
        Dim linesCol As Collection = New Collection
        For i = 0 To lineids.Length - 1
            Dim lineobj As GraphicsBlock = CadObj.GetObjValue(fno, lineids(i))
            If (lineobj.PenCode <> 1) Then
                Continue For

            End If
            If TypeOf lineobj Is PolyLineBlock Then
                Dim pt1, pt2 As PointDouble
                pt1 = New PointDouble
                pt2 = New PointDouble
                lineobj.GetBegEndPoint(pt1, pt2)
                If ComponentMath.IsSamePoint(pt1, pt2) = True Then
                    Continue For
                End If
            End If
            Dim fidobjtemp As New fidObj
            fidobjtemp.fid = lineids(i)
            fidobjtemp.obj = lineobj
            linesCol.Add(fidobjtemp, Nothing, Nothing, Nothing)
        Next
        Dim fzCol As Collection = Nothing
        fzSameAngleObjs(linesCol, fzCol)
        Dim orderfids() As Integer = Nothing
        GetOrderfids(fzCol, orderfids)
        orderfidCol = New Collection
        orderidCol = New Collection
        If Not orderfids Is Nothing Then
            For i = 0 To orderfids.Length - 1
                orderfidCol.Add(i + 1, orderfids(i).ToString, Nothing, Nothing)
                orderidCol.Add(orderfids(i), (i + 1).ToString, Nothing, Nothing)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Buckets the objects by an integer direction key and keeps the keys in first-seen order in
    ''' orderfidarray, which OrderAngle then reorders. The buckets are passed in that order to
    ''' FZSameLine and then OrderSameLineObjs, whose result comes back in orderSameLine.
    ''' </summary>
    Private Sub fzSameAngleObjs(objcol As Collection, ByRef orderSameLine As Collection)
        If objcol Is Nothing = True Then Exit Sub
        Dim orderfidarray() As Integer = Nothing
        Dim tmpCol As Collection = New Collection
        For i = 1 To objcol.Count
            Dim fidObj As fidObj = objcol(i)
            Dim angle As Integer = 0
            If TypeOf fidObj.obj Is PolyLineBlock Then
                Dim begpt As PointDouble
                Dim endpt As PointDouble
                Dim mAngle As Double
                fidObj.obj.GetBegEndPoint(begpt, endpt)
                mAngle = ComponentMath.GetLineAngle(begpt, endpt)

                ' Line directions are rounded to whole degrees and folded into 0..179, so a
                ' segment and its reverse share a key. Example: 270.4 rounds to 270 and becomes
                ' 90, while 359.6 rounds to 360, which becomes 0.
                angle = CType(mAngle, Integer)
                If angle >= 360 Then angle = 0
                If angle >= 180 Then angle = angle - 180
            ElseIf TypeOf fidObj.obj Is ArcBlock Then
                Dim mTempAngle As Integer
                ' An arc's key is 400 plus its converted end angle, which keeps arcs apart from
                ' the 0..179 line keys. Ellipses use 400, and any other type keeps key 0.
                mTempAngle = CType(360 - CType(fidObj.obj, ArcBlock).EndAng, Integer)
                angle = 400 + mTempAngle
            ElseIf TypeOf fidObj.obj Is EllipseBlock Then
                angle = 400
            End If
            Dim bjcol As Collection = Nothing
            ' A new key both opens a bucket in tmpCol and is appended to orderfidarray, so each
            ' key is recorded once however many objects share it.
            If tmpCol.Contains(CStr(angle)) = True Then
                bjcol = tmpCol(CStr(angle))
            Else
                If Not orderfidarray Is Nothing Then
                    ReDim Preserve orderfidarray(orderfidarray.Length)
                Else
                    ReDim orderfidarray(0)
                End If
                orderfidarray(orderfidarray.Length - 1) = angle
                bjcol = New Collection
                tmpCol.Add(bjcol, CStr(angle), Nothing, Nothing)
            End If
            bjcol.Add(fidObj, Nothing, Nothing, Nothing)
        Next
        '处理找到多个角度相同的线段
        OrderAngle(orderfidarray)
        Dim sameAngleCol As New Collection
        If Not orderfidarray Is Nothing Then
            ' The buckets are emitted in whatever order OrderAngle leaves orderfidarray.
            For Each mangle As Integer In orderfidarray
                Dim bjcol As Collection = tmpCol(mangle.ToString)
                sameAngleCol.Add(bjcol, Nothing, Nothing, Nothing)
            Next
        End If
        Dim sameLineCol As Collection = Nothing
        FZSameLine(sameAngleCol, sameLineCol)
        OrderSameLineObjs(sameLineCol, orderSameLine)
    End Sub
    ''' <summary>
    ''' Within each direction bucket, splits the segments into groups that lie on one line and sorts
    ''' those groups across the bucket. The groups are appended to sameLineCol bucket by bucket.
    ''' </summary>
    Private Sub FZSameLine(sameAngleCol As Collection, ByRef sameLineCol As Collection)
        '找到属于同一直线的线段
        If sameAngleCol Is Nothing = True Then Exit Sub
        sameLineCol = New Collection
        For i = 1 To sameAngleCol.Count
            Dim pts() As LineShape = Nothing
            Dim sameLineColtmp As Collection = New Collection
            Dim samecol As Collection = sameAngleCol(i)
            Dim begpt As PointDouble
            Dim endpt As PointDouble
            For j = 1 To samecol.Count
                Dim lineFidObj As fidObj = samecol(j)
                begpt = New PointDouble
                endpt = New PointDouble
                lineFidObj.obj.GetBegEndPoint(begpt, endpt)
                ' The first segment founds group 0. Each later segment joins the first group whose
                ' reference segment passes IsOnLine for both of its end points; otherwise it
                ' founds a new group. A group's reference is always its founding segment, and its
                ' key in sameLineColtmp is that segment's index in pts.
                If pts Is Nothing = True Then
                    ReDim pts(0)
                    Dim mLineShape As New LineShape

                    mLineShape.pt1 = begpt
                    mLineShape.pt2 = endpt
                    pts(0) = mLineShape
                    Dim tmpCol As New Collection

                    tmpCol.Add(lineFidObj, Nothing, Nothing, Nothing)
                    sameLineColtmp.Add(tmpCol, (pts.Length - 1).ToString, Nothing, Nothing)
                Else
                    Dim k As Integer = 0
                    While k <= pts.Length - 1
                        Dim pt1, pt2 As PointDouble
                        pt1 = pts(k).pt1
                        pt2 = pts(k).pt2
                        If ComponentMath.IsOnLine(begpt, pt1, pt2) = True AndAlso ComponentMath.IsOnLine(endpt, pt1, pt2) = True Then
                            Dim tmpCol As Collection = sameLineColtmp(k.ToString)
                            tmpCol.Add(lineFidObj, Nothing, Nothing, Nothing)
                            Exit While
                        Else
                            k += 1
                        End If
                    End While
                    If k >= pts.Length Then
                        ReDim Preserve pts(pts.Length)
                        Dim mLineShape As New LineShape

                        mLineShape.pt1 = begpt
                        mLineShape.pt2 = endpt
                        pts(pts.Length - 1) = mLineShape

                        Dim tmpCol As New Collection
                        tmpCol.Add(lineFidObj, Nothing, Nothing, Nothing)
                        sameLineColtmp.Add(tmpCol, (pts.Length - 1).ToString, Nothing, Nothing)
                    End If
                End If
            Next
            If sameLineColtmp.Count = 0 Then
                Exit Sub
            End If
            '对相同角度的线段进行排序
            Dim pts2() As PointDouble = Nothing
            Dim orderpts() As Integer = Nothing
            ' When the first reference segment is within 2 units of vertical, every reference line
            ' is intersected with a horizontal line through that segment's first point; otherwise
            ' it is intersected with a vertical line. Segments in one bucket share a rounded
            ' direction, so the intersection points spread across the bucket, one per group.
            If Math.Abs(pts(0).Pt1.X - pts(0).pt2.X) < 2 Then
                Dim pt1, pt2 As PointDouble
                pt1 = pts(0).Pt1
                pt2 = New PointDouble(pts(0).Pt1.X + 1000, pts(0).Pt1.Y)
                For j = 0 To pts.Length - 1
                    Dim Jxpt As PointDouble = ComponentMath.GetTowLineIntersecPt(pts(j).Pt1, pts(j).pt2, pt1, pt2)
                    If pts2 Is Nothing Then
                        ReDim pts2(0)
                        ReDim orderpts(0)
                    Else
                        ReDim Preserve pts2(pts2.Length)
                        ReDim Preserve orderpts(orderpts.Length)
                    End If
                    pts2(pts2.Length - 1) = Jxpt
                    ' orderpts records the group index beside each intersection point, so each
                    ' group can be found again after sorting.
                    orderpts(orderpts.Length - 1) = j
                Next
            Else
                Dim pt1, pt2 As PointDouble
                pt1 = pts(0).Pt1
                pt2 = New PointDouble(pts(0).Pt1.X, pts(0).Pt1.Y + 1000)
                For j = 0 To pts.Length - 1
                    Dim Jxpt As PointDouble = ComponentMath.GetTowLineIntersecPt(pts(j).Pt1, pts(j).pt2, pt1, pt2)
                    If pts2 Is Nothing Then
                        ReDim pts2(0)
                        ReDim orderpts(0)
                    Else
                        ReDim Preserve pts2(pts2.Length)
                        ReDim Preserve orderpts(orderpts.Length)
                    End If
                    pts2(pts2.Length - 1) = Jxpt
                    orderpts(orderpts.Length - 1) = j
                Next
            End If
            ' The loop after Orderps reads orderpts, so the order Orderps leaves there is the
            ' order in which the groups are appended.
            Orderps(pts2, orderpts)
            For Each orderIdx As Integer In orderpts
                Dim tmpcol As Collection = sameLineColtmp(orderIdx.ToString)
                sameLineCol.Add(tmpcol, Nothing, Nothing, Nothing)
            Next
        Next
    End Sub



End Class
