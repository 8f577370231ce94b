' Classifies drawn shapes by comparing their outline with fixed template outlines, and finds how
' far one outline must be turned to line up with another. Each shape is first brought to a
' UnionBlock of members; a PolyLineBlock is split into two-point segments by LineToUnion. The
' comparers then get an ordered, closed point ring from ComponentMath or LayerObjectClass and turn
' it into one GraphyInfo per edge: edge length, corner angle at the edge's start, and both end
' points. They then look for a cyclic shift, forwards and often also backwards, under which both
' sequences agree. IsJX, IsTX, IsLX, IsSZX, IsSZX1 and IsYX feed GetJMType, while the GetRotate
' functions return a rotated copy built by LayerObjectClass.
Imports CadLib
''' <summary>
''' No field exists and every member is Shared, so each call works only on its arguments and on
''' template outlines that are rebuilt on every call.
''' </summary>
Public Class SameGraphyClass
    '经向与纬向图形
    Public Shared Function IsJX(ByVal Obj As GraphicsBlock) As Boolean
        ' Arcs and ellipses are rejected at once; anything else is compared with the four-edge
        ' square from GetJXObj. The two-argument IsSameAreaGraphy compares corner angles only, so
        ' edge lengths do not matter here: a closed 300 by 50 rectangle drawn as one polyline has
        ' the same four corners as the 100 by 100 template.
        If TypeOf Obj Is ArcBlock OrElse TypeOf Obj Is EllipseBlock Then Return False
        Dim SrcUnionObj As UnionBlock = Nothing '待分析对象
        If TypeOf Obj Is PolyLineBlock Then
            ' A polyline of N points becomes a union of N - 1 two-point segments in point order.
            ' Any other input is assigned straight to a UnionBlock variable, so the caller must
            ' pass a UnionBlock in that case; another GraphicsBlock type fails the conversion at
            ' run time.
            LineToUnion(Obj, SrcUnionObj) '将PolyLine类型转换为union类型
        Else
            SrcUnionObj = Obj
        End If
        Dim tmpUnionObj As UnionBlock = GetJXObj()  '标准对象
        ' Passing the candidate first and the template second matters only for which walk
        ' direction is tried on which shape; both directions are tried inside.
        Return IsSameAreaGraphy(SrcUnionObj, tmpUnionObj)
    End Function
    '周方向与径向图形
    Public Shared Function IsZFX(ByVal Obj As GraphicsBlock) As Boolean
        ' Same input rules as IsJX, then an extra test that all members have nearly the same
        ' length, so only outlines that pass the square-template corner test and have equal edges
        ' are accepted.
        If TypeOf Obj Is ArcBlock OrElse TypeOf Obj Is EllipseBlock Then Return False
        Dim SrcUnionObj As UnionBlock = Nothing '待分析对象
        If TypeOf Obj Is PolyLineBlock Then
            LineToUnion(Obj, SrcUnionObj) '将PolyLine类型转换为union类型
        Else
            SrcUnionObj = Obj
        End If
        ' The same square template as IsJX is used; what separates the two predicates is the
        ' length test below, which IsJX does not make.
        Dim tmpUnionObj As UnionBlock = GetJXObj()  '标准对象
        If IsSameAreaGraphy(SrcUnionObj, tmpUnionObj) Then
            ' data is a 1-based Collection, so data(1) is the first segment and sets the reference
            ' length. Every later member must be within 1 unit of it, not of its neighbour:
            ' lengths 100, 100.6, 99.5, 100.9 pass, while 100 followed by 101.2 fails on the
            ' second member.
            Dim len As Double = CType(SrcUnionObj.data(1), GraphicsBlock).CalcLen '各段长度
            For index = 2 To SrcUnionObj.data.Count
                Dim len1 = CType(SrcUnionObj.data(index), GraphicsBlock).CalcLen
                If Math.Abs(len - len1) < 1 Then
                    Continue For
                End If
                Return False '存在不相等
            Next
            ' Reached only when every member from the second to the last stayed within 1 unit of
            ' the first.
            Return True
        End If
        Return False
    End Function
    '电力廊道
    Public Shared Function IsLX(ByVal Obj As GraphicsBlock) As Boolean
        If TypeOf Obj Is ArcBlock OrElse TypeOf Obj Is EllipseBlock Then Return False
        Dim SrcUnionObj As UnionBlock = Nothing '待分析对象
        If TypeOf Obj Is PolyLineBlock Then
            LineToUnion(Obj, SrcUnionObj) '将PolyLine类型转换为union类型
        Else
            SrcUnionObj = Obj
        End If
        ' Two L-shaped templates are tried in turn; the outline is accepted as soon as either one
        ' matches in corner angles, walked forwards or backwards.
        Dim tmpUnionObj As UnionBlock = GetLXObj1()  '标准对象
        If IsSameAreaGraphy(SrcUnionObj, tmpUnionObj) = False Then
            ' GetLXObj2 holds the same points as GetLXObj1 reflected across the vertical line x =
            ' 100, so its notch sits on the other side; it is only built when the first comparison
            ' fails.
            tmpUnionObj = GetLXObj2()  '标准对象 
            If IsSameAreaGraphy(SrcUnionObj, tmpUnionObj) = False Then
                Return False
            End If
        End If
        Return True
    End Function
    '探杖图形
    Public Shared Function IsTX(ByVal Obj As GraphicsBlock) As Boolean
        If TypeOf Obj Is ArcBlock OrElse TypeOf Obj Is EllipseBlock Then Return False
        Dim SrcUnionObj As UnionBlock = Nothing '待分析对象
        If TypeOf Obj Is PolyLineBlock Then
            LineToUnion(Obj, SrcUnionObj) '将PolyLine类型转换为union类型
        Else
            SrcUnionObj = Obj
        End If
        ' The template is an eight-edge outline: a 100-wide stem from y = 0 to y = 100 under a
        ' 300-wide bar from y = 100 to y = 200.
        Dim taUnionObj As UnionBlock = GetTXObj()  '标准探杖对象
        ' The template must stay the first argument: IsSameAreaTXGraphy reads the candidate's
        ' lengths at the template's edge positions 3 and 5, so swapping the arguments would pick
        ' different edges for the length rule.
        If IsSameAreaTXGraphy(taUnionObj, SrcUnionObj) Then
            Return True
        Else
            Return False
        End If

    End Function
    '塑钢支撑图形
    Public Shared Function IsSZX(ByVal Obj As GraphicsBlock) As Boolean
        If TypeOf Obj Is ArcBlock OrElse TypeOf Obj Is EllipseBlock Then Return False
        Dim SrcUnionObj As UnionBlock = Nothing '待分析对象
        If TypeOf Obj Is PolyLineBlock Then
            LineToUnion(Obj, SrcUnionObj) '将PolyLine类型转换为union类型
        Else
            SrcUnionObj = Obj
        End If
        ' Compared against the twelve-edge cross from GetSZXObj; as with IsTX the template goes
        ' first, because IsSameAreasSXGraphy pairs lengths by the template's edge positions 0, 3,
        ' 6 and 9.
        Dim tmpUnionObj As UnionBlock = GetSZXObj()  '标准对象
        Return IsSameAreasSXGraphy(tmpUnionObj, SrcUnionObj)

    End Function
    Public Shared Function IsSZX1(ByVal obj As GraphicsBlock) As Boolean
        ' After the cross test, two extra passes bound how many distinct offsets the segment start
        ' points have from the lines of the first two segments. Every member is cast to
        ' PolyLineBlock, so the union must hold only polylines, which holds when it came from
        ' LineToUnion.
        If IsSZX(obj) Then
            Dim SrcUnionObj As UnionBlock = Nothing '待分析对象
            If TypeOf obj Is PolyLineBlock Then
                LineToUnion(obj, SrcUnionObj) '将PolyLine类型转换为union类型
            Else
                SrcUnionObj = obj
            End If
            '第二个槽钢开口方向
            Dim SttPt As New PointDouble
            Dim EndPt As New PointDouble
            ' SttPt and EndPt of data(1) define the reference line for the first pass; the same
            ' two variables are refilled from data(2) before the second pass.
            CType(SrcUnionObj.data(1), PolyLineBlock).GetBegEndPoint(SttPt, EndPt)
            Dim col As New Collection '长边所在点正切距离
            ' Step 2 from 1 visits the 1st, 3rd, 5th members, every other segment of the ring.
            ' Taking GetPtToLine values as distances from the template's first edge on y = 0, the
            ' cross template's start points give 0, 100, 200, 300, 200, 100, which collapse to
            ' four distinct values.
            For i = 1 To SrcUnionObj.data.Count Step 2
                Dim spt As New PointDouble
                Dim ept As New PointDouble
                CType(SrcUnionObj.data(i), PolyLineBlock).GetBegEndPoint(spt, ept)
                Dim len As Double = ComponentMath.GetPtToLine(SttPt, EndPt, spt)
                If col.Count = 0 Then
                    col.Add(len)
                Else
                    Dim k As Integer = 1
                    ' When no stored value is within 1 unit, the For loop runs to completion and
                    ' leaves k at col.Count + 1, which is what the test below detects; an Exit For
                    ' leaves k at or below col.Count.
                    For k = 1 To col.Count
                        If Math.Abs(CDbl(col(k)) - len) < 1 Then
                            Exit For '该点已经存在
                        End If
                    Next
                    If k > col.Count Then '该点不存在
                        col.Add(len)
                    End If
                End If
            Next
            ' More than four distinct offsets rejects the shape; the template itself reaches
            ' exactly four in this pass, so there is no spare room for an extra offset level.
            If col.Count > 4 Then Return False '总长超出
            '第一个槽钢开口方向
            CType(SrcUnionObj.data(2), PolyLineBlock).GetBegEndPoint(SttPt, EndPt)
            ' The collection is replaced so the second pass counts from zero. This pass uses the
            ' line of data(2) and the even members 2, 4, 6; for the template that line is x = 100
            ' and the start points give 0, 100, 0, 100, 200, 100, three distinct values.
            col = New Microsoft.VisualBasic.Collection '长边所在点正切距离
            For i = 2 To SrcUnionObj.data.Count Step 2
                Dim spt As New PointDouble
                Dim ept As New PointDouble
                CType(SrcUnionObj.data(i), PolyLineBlock).GetBegEndPoint(spt, ept)
                Dim len As Double = ComponentMath.GetPtToLine(SttPt, EndPt, spt)
                If col.Count = 0 Then
                    col.Add(len)
                Else
                    Dim k As Integer = 1
                    For k = 1 To col.Count
                        If Math.Abs(CDbl(col(k)) - len) < 1 Then
                            Exit For '该点已经存在
                        End If
                    Next
                    If k > col.Count Then '该点不存在
                        col.Add(len)
                    End If
                End If
            Next
            If col.Count > 4 Then Return False '总长超出

        End If
        Return True
    End Function
    '样箱
    Public Shared Function IsYX(ByVal Obj As GraphicsBlock) As Boolean
        ' A single arc or ellipse counts, as does a union whose members are all ArcBlock; a union
        ' with no members also returns True because the loop never runs. Polylines and any other
        ' type return False.
        If TypeOf Obj Is ArcBlock OrElse TypeOf Obj Is EllipseBlock Then Return True
        If TypeOf Obj Is UnionBlock Then
            For index = 1 To CType(Obj, UnionBlock).data.Count
                If TypeOf CType(Obj, UnionBlock).data(index) Is ArcBlock = False Then
                    Return False
                End If
            Next
            Return True
        End If
        Return False
    End Function
    '圆形
    Public Shared Function IsCircle(ByVal Obj As GraphicsBlock) As Boolean
        ' An ellipse is accepted without looking at its axes or closure.
        If TypeOf Obj Is EllipseBlock Then Return True
        Dim bIscircle As Boolean = False
        If TypeOf Obj Is UnionBlock Then
            Dim ptcenter As New PointDouble
            Dim radius As Double = 0
            For index = 1 To CType(Obj, UnionBlock).data.Count
                Dim tmpObj As GraphicsBlock = CType(Obj, UnionBlock).data(index)
                If TypeOf tmpObj Is ArcBlock = False Then
                    Return False
                End If
                Dim ptTmpcenter As New PointDouble
                Dim rad As Double = 0
                ' Centre and radius come from each arc's bounding box through ComponentMath; the
                ' first arc fixes both, later arcs must share the centre by IsSamePoint, and their
                ' radii are never compared.
                ptTmpcenter = ComponentMath.GetOriginPtByMbr(tmpObj.DblMbr)
                rad = ComponentMath.GetRadiusByMbr(tmpObj.DblMbr)
                If index = 1 Then
                    ptcenter = ptTmpcenter
                    radius = rad
                Else
                    If ComponentMath.IsSamePoint(ptcenter, ptTmpcenter) = False Then
                        Return False
                    End If
                End If

            Next
            ' The whole union's CalcLen must reach a full circumference: with radius 50 that is
            ' about 314.16, so arcs totalling 314.2 pass and a half circle of about 157.08 does
            ' not.
            Dim cirLen = 2 * Math.PI * radius
            If Obj.CalcLen >= cirLen Then bIscircle = True
        ElseIf TypeOf Obj Is ArcBlock Then
            ' A lone arc is a circle only if its own length reaches 2 pi times the radius taken
            ' from its box.
            Dim ptcenter = ComponentMath.GetOriginPtByMbr(Obj.DblMbr)
            Dim radius As Double = ComponentMath.GetRadiusByMbr(Obj.DblMbr)
            Dim cirLen = 2 * Math.PI * radius
            If Obj.CalcLen >= cirLen Then bIscircle = True
        End If
        Return bIscircle
    End Function
    '管廊类型
    Public Shared Function GetJMType(ByVal obj As GraphicsBlock) As String
        ' Returns an empty string for Nothing and "NoType" when no test passes, so callers can
        ' tell a missing shape from an unrecognised one.
        If obj Is Nothing Then Return ""
        ' Order decides the label when several tests could pass: the first predicate that accepts
        ' the shape wins, IsJX before IsTX, IsLX and the SZX pair. IsZFX and IsCircle are not
        ' consulted.
        If IsJX(obj) Then
            Return "JX"
        End If
        If IsTX(obj) Then
            Return "TX"
        End If
        If IsLX(obj) Then
            Return "LX"
        End If
        ' IsSZX1 repeats the IsSZX cross test itself and then adds its offset limits; only a shape
        ' passing both is labelled SZX1, otherwise the chain goes on to IsYX.
        If IsSZX(obj) Then
            If IsSZX1(obj) Then
                Return "SZX1"
            End If
        End If
        ' IsJX, IsTX, IsLX and IsSZX all return False for a lone arc or ellipse, so those shapes
        ' reach this test and come back as YX.
        If IsYX(obj) Then
            Return "YX"
        End If
        Return "NoType"
    End Function
    Public Shared Function GetCountType(obj As GraphicsBlock) As String
        ' Produces "YX" for arcs, ellipses and arc-only unions, and otherwise a member count
        ' followed by the character 边, counted after the union has passed through
        ' LayerObjectClass.
        If obj Is Nothing Then Return ""
        If TypeOf obj Is ArcBlock OrElse TypeOf obj Is EllipseBlock Then
            Return "YX"
        End If
        If IsYX(obj) Then '圆弧组成
            Return "YX"
        Else
            Dim SrcUnionObj As UnionBlock = Nothing '待分析对象
            If TypeOf obj Is PolyLineBlock Then
                LineToUnion(obj, SrcUnionObj) '将PolyLine类型转换为union类型
            Else
                SrcUnionObj = obj
            End If
            Dim drawunionobj As UnionBlock = Nothing
            Call LayerObjectClass.UionObjToUnion(SrcUnionObj, drawunionobj) '将union中相同类型合并
            ' The count is of the union after UionObjToUnion, not of the input: a rectangle drawn
            ' as one five-point polyline gives four segments from LineToUnion, and the text is
            ' whatever count remains, for example "4边" if no members are joined.
            Return drawunionobj.data.Count.ToString & "边"
        End If
    End Function
    '判断图形其他相同定位方式是否可以作为定位坐标 返回与插入点求出的角度  
    Private Shared Function IsSameDefind(obj As GraphicsBlock, ByRef Angle As Double, ByRef insertpt As PointDouble) As Boolean

    End Function
    '直线类型转换为union
    Private Shared Sub LineToUnion(ByVal lineobj As PolyLineBlock, ByRef unionObj As UnionBlock)
        ' A fresh UnionBlock replaces whatever unionObj held. Consecutive points become one
        ' two-point PolyLineBlock each, in order, so a five-point closed polyline yields four
        ' members and a one-point polyline yields an empty union.
        unionObj = New UnionBlock
        For index = 0 To lineobj.ps.Length - 2
            Dim tpoly As New PolyLineBlock
            tpoly.ps = {lineobj.ps(index), lineobj.ps(index + 1)}
            unionObj.data.Add(tpoly)
        Next
    End Sub

    '图形是否相同   根据定位属性得定位点
    Public Shared Function IsSameAreaGraphy(obj As UnionBlock, SrcObj As UnionBlock, DefualInsertPt As PointDouble, ByRef angle As Double, ByRef insertpt As PointDouble) As Boolean
        ' Compares obj with SrcObj by edge length and corner angle, allowing a cyclic shift and a
        ' backward walk of SrcObj, and on success reports the turn angle and an insertion point
        ' derived from DefualInsertPt. The member count, then the split into PolyLineBlock and
        ' other members, must agree before any points are read.
        If obj.data.Count <> SrcObj.data.Count Then Return False   '图形类型数量是否一样
        Dim objlinecount, objarccount As Integer '压力管一般情况都是union的直线弧线相间组合，后续将弧线分开，只分析直线部分。本组件认为图形为多边形或直线封闭组成
        Dim SrcObjlinecount, SrcObjarccount As Integer
        objlinecount = 0 : objarccount = 0 : SrcObjlinecount = 0 : SrcObjarccount = 0
        For i = 1 To obj.data.Count
            If TypeOf obj.data(i) Is PolyLineBlock Then
                objlinecount += 1
            Else
                objarccount += 1
            End If
        Next
        For i = 1 To SrcObj.data.Count
            If TypeOf SrcObj.data(i) Is PolyLineBlock Then
                SrcObjlinecount += 1
            Else
                SrcObjarccount += 1
            End If
        Next
        If objlinecount <> SrcObjlinecount Or objarccount <> SrcObjarccount Then Return False  '线数量、弧数量是否一样
        '分析直线部分，方向是相同的，只要分析起始点与方向即可
        Dim objps(), srcobjps() As PointDouble
        objps = Nothing : srcobjps = Nothing
        ' GetUnionOrderPS yields the corners as one ordered ring; fewer than two points on either
        ' side or unequal point counts end the comparison with False.
        ComponentMath.GetUnionOrderPS(obj, objps) '获取有序点集
        ComponentMath.GetUnionOrderPS(SrcObj, srcobjps)
        If objps Is Nothing OrElse objps.Length < 2 Then
            Return False
        End If
        If srcobjps Is Nothing OrElse srcobjps.Length < 2 Then
            Return False
        End If
        If objps.Length <> srcobjps.Length Then Return False

        ' A ring of n points whose last point repeats the first has n - 1 edges, so each array has
        ' n - 1 entries indexed 0 to n - 2.
        Dim pipesInfo(objps.Length - 2), SrcpipesInfo(srcobjps.Length - 2), SrcpipesInfo1(srcobjps.Length - 2) As GraphyInfo  '以第一位序号做起始点
        ' Entry k describes the edge from point k to point k + 1: its length, the corner at point
        ' k found from points k + 1, k - 1 and k, and its ends with pt2 as the start and pt1 as
        ' the end. For a square ring A B C D A, entry 2 is edge C to D with the corner at C.
        For index = 2 To objps.Length - 1
            pipesInfo(index - 1).Len = ComponentMath.CalcDistance(objps(index), objps(index - 1))
            pipesInfo(index - 1).Ang = ComponentMath.GetTowLinesAngle(objps(index), objps(index - 2), objps(index - 1))
            pipesInfo(index - 1).pt1 = objps(index)
            pipesInfo(index - 1).pt2 = objps(index - 1)
        Next
        pipesInfo(0).Len = ComponentMath.CalcDistance(objps(1), objps(0))
        ' Entry 0 has no point before it, so the corner at point 0 uses objps(Length - 2), the
        ' last distinct point, as its predecessor; for A B C D A that is D.
        pipesInfo(0).Ang = ComponentMath.GetTowLinesAngle(objps(1), objps(objps.Length - 2), objps(0))
        pipesInfo(0).pt1 = objps(1)
        pipesInfo(0).pt2 = objps(0)

        For index = 2 To srcobjps.Length - 1
            SrcpipesInfo(index - 1).Len = ComponentMath.CalcDistance(srcobjps(index), srcobjps(index - 1))
            SrcpipesInfo(index - 1).Ang = ComponentMath.GetTowLinesAngle(srcobjps(index), srcobjps(index - 2), srcobjps(index - 1))
            SrcpipesInfo(index - 1).pt1 = srcobjps(index)
            SrcpipesInfo(index - 1).pt2 = srcobjps(index - 1)
        Next
        SrcpipesInfo(0).Len = ComponentMath.CalcDistance(srcobjps(1), srcobjps(0))
        SrcpipesInfo(0).Ang = ComponentMath.GetTowLinesAngle(srcobjps(1), srcobjps(srcobjps.Length - 2), srcobjps(0))
        SrcpipesInfo(0).pt1 = srcobjps(1)
        SrcpipesInfo(0).pt2 = srcobjps(0)
        ' SrcpipesInfo1 holds the same edges but takes each corner at the edge's end point k + 1,
        ' which is the start when SrcObj is walked backwards. The last edge ends on the repeated
        ' first point, so srcobjps(1) serves as the point after it.
        For index = 2 To srcobjps.Length - 1
            SrcpipesInfo1(index - 1).Len = ComponentMath.CalcDistance(srcobjps(index), srcobjps(index - 1))   '反向
            If index = srcobjps.Length - 1 Then
                SrcpipesInfo1(index - 1).Ang = ComponentMath.GetTowLinesAngle(srcobjps(index - 1), srcobjps(1), srcobjps(index))
            Else
                SrcpipesInfo1(index - 1).Ang = ComponentMath.GetTowLinesAngle(srcobjps(index - 1), srcobjps(index + 1), srcobjps(index))
            End If
            SrcpipesInfo1(index - 1).pt1 = srcobjps(index)
            SrcpipesInfo1(index - 1).pt2 = srcobjps(index - 1)
        Next
        SrcpipesInfo1(0).Len = ComponentMath.CalcDistance(srcobjps(1), srcobjps(0))
        ' Entry 0's corner is at point 1, between points 0 and 2, matching the end-point rule of
        ' the loop above.
        SrcpipesInfo1(0).Ang = ComponentMath.GetTowLinesAngle(srcobjps(0), srcobjps(2), srcobjps(1))
        SrcpipesInfo1(0).pt1 = srcobjps(1)
        SrcpipesInfo1(0).pt2 = srcobjps(0)
        ' Reversing the array gives the backward walk: for A B C D A, SrcpipesInfo3 lists edges
        ' D-A, C-D, B-C, A-B with corners at A, D, C, B, the start of each edge in that direction,
        ' so it lines up with the forward layout of pipesInfo.
        Dim SrcpipesInfo3(srcobjps.Length - 2) As GraphyInfo  '反向信息
        For m = 0 To SrcpipesInfo1.Length - 1
            SrcpipesInfo3(SrcpipesInfo1.Length - m - 1) = SrcpipesInfo1(m)
        Next

        '判断是否同向
        For m = 0 To pipesInfo.Length - 1
            ' Tries every shift m at which obj's entry m matches SrcObj's entry 0. This first test
            ' allows a length gap up to 1 inclusive, while the checks below require strictly less
            ' than 1.
            If Math.Abs(pipesInfo(m).Len - SrcpipesInfo(0).Len) <= 1 AndAlso ComponentMath.IsSameAngle1(pipesInfo(m).Ang, SrcpipesInfo(0).Ang) Then   '同向
                Dim i, j As Integer
                i = 0
                ' obj entries m to the end are checked against SrcObj entries 0 onwards; when all
                ' pass, the For loop leaves j equal to pipesInfo.Length.
                For j = m To pipesInfo.Length - 1 '正向匹配
                    If Math.Abs(pipesInfo(j).Len - SrcpipesInfo(j - m).Len) < 1 AndAlso ComponentMath.IsSameAngle1(pipesInfo(j).Ang, SrcpipesInfo(j - m).Ang) Then
                    Else
                        Exit For
                    End If
                Next
                If j = pipesInfo.Length Then '正向匹配
                    ' Wrap-around part: obj entries 0 to m - 1 against the tail of SrcObj. With
                    ' four entries and m = 1, obj 1, 2, 3 meet Src 0, 1, 2 first, then obj 0 meets
                    ' Src 3.
                    For i = 0 To m - 1
                        If Math.Abs(pipesInfo(i).Len - SrcpipesInfo(SrcpipesInfo.Length - m + i).Len) < 1 AndAlso ComponentMath.IsSameAngle1(pipesInfo(i).Ang, SrcpipesInfo(SrcpipesInfo.Length - m + i).Ang) Then  '反向匹配
                        Else
                            Exit For
                        End If
                    Next
                    If i = m Then                       '匹配成功
                        ' On a match the turn comes from where the line of obj's edge m meets the
                        ' line of SrcObj's edge 0. Parallel lines give no intersection and the
                        ' angle is set to 0; otherwise the angle is measured at the intersection
                        ' between the two edges' pt1 ends.
                        Dim insptTmp As PointDouble = ComponentMath.GetTowLineIntersecPt(pipesInfo(m).pt1, pipesInfo(m).pt2, SrcpipesInfo(0).pt1, SrcpipesInfo(0).pt2)   '两直线相交点
                        If ComponentMath.IsPtDblNothing(insptTmp) Then        '两直线平行 默认为0
                            angle = 0
                        Else
                            angle = ComponentMath.GetTowLinesAngle(SrcpipesInfo(0).pt1, pipesInfo(m).pt1, insptTmp)
                        End If
                        Dim inspt1 As PointDouble = SrcpipesInfo(0).pt1
                        ' SrcObj's matched end point is turned by the angle about DefualInsertPt,
                        ' and insertpt is DefualInsertPt moved by the offset from obj's pt1 to
                        ' that point, same direction and same distance.
                        ComponentMath.RotatePoint(inspt1, angle, DefualInsertPt, 0.01)
                        insertpt = ComponentMath.GetExtendPt(DefualInsertPt, ComponentMath.GetLineAngle(pipesInfo(m).pt1, inspt1), ComponentMath.CalcDistance(inspt1, pipesInfo(m).pt1))
                        Return True
                    End If
                Else

                End If
            Else

            End If
        Next
        ' Same search against the backward walk SrcpipesInfo3, so a shape drawn in the opposite
        ' direction also matches; when both walks could match, the forward one decides angle and
        ' insertpt.
        For m = 0 To pipesInfo.Length - 1
            If Math.Abs(pipesInfo(m).Len - SrcpipesInfo3(0).Len) <= 1 AndAlso ComponentMath.IsSameAngle1(pipesInfo(m).Ang, SrcpipesInfo3(0).Ang) Then   '同向
                Dim i, j As Integer
                i = 0
                For j = m To pipesInfo.Length - 1 '正向匹配
                    If Math.Abs(pipesInfo(j).Len - SrcpipesInfo3(j - m).Len) < 1 AndAlso ComponentMath.IsSameAngle1(pipesInfo(j).Ang, SrcpipesInfo3(j - m).Ang) Then
                    Else
                        Exit For
                    End If
                Next
                If j = pipesInfo.Length Then '正向匹配
                    For i = 0 To m - 1
                        If Math.Abs(pipesInfo(i).Len - SrcpipesInfo3(SrcpipesInfo3.Length - m + i).Len) < 1 AndAlso ComponentMath.IsSameAngle1(pipesInfo(i).Ang, SrcpipesInfo3(SrcpipesInfo3.Length - m + i).Ang) Then  '反向匹配
                        Else
                            Exit For
                        End If
                    Next
                    If i = m Then                       '匹配成功
                        Dim insptTmp As PointDouble = ComponentMath.GetTowLineIntersecPt(pipesInfo(m).pt1, pipesInfo(m).pt2, SrcpipesInfo3(0).pt1, SrcpipesInfo3(0).pt2)   '两直线相交点
                        If ComponentMath.IsPtDblNothing(insptTmp) Then        '两直线平行 默认为0
                            angle = 0
                        Else
                            angle = ComponentMath.GetTowLinesAngle(SrcpipesInfo3(0).pt1, pipesInfo(m).pt1, insptTmp)
                        End If
                        Dim inspt1 As PointDouble = SrcpipesInfo3(0).pt1
                        ComponentMath.RotatePoint(inspt1, angle, DefualInsertPt, 0.01)
                        insertpt = ComponentMath.GetExtendPt(DefualInsertPt, ComponentMath.GetLineAngle(pipesInfo(m).pt1, inspt1), ComponentMath.CalcDistance(inspt1, pipesInfo(m).pt1))
                        Return True
                    End If
                Else

                End If
            Else

            End If
        Next
        Return False
    End Function
    '排序 旋转90保留最长
    Private Shared Sub OrderGraphyInfo(ByVal Graphyinfos() As GraphyInfo, ByRef GraphyInfolist As List(Of GraphyInfo()), ByRef reMaxLen As Double)
        ' Returns one rotated copy of the entries for every edge whose length is within 0.01 of
        ' the longest, each copy starting at that edge, plus the longest length. Lengths 100, 200,
        ' 100, 200 give two copies, 200 100 200 100 starting at entry 1 and again starting at
        ' entry 3.
        If Graphyinfos Is Nothing Then Exit Sub
        ' maxLen starts at 0, so only a positive length can set it; with all lengths zero maxLen
        ' stays 0 and every entry counts as longest.
        Dim maxLen As Double = 0
        Dim maxIndex As Integer = 0
        For index = 0 To Graphyinfos.Length - 1
            Dim len As Double = Graphyinfos(index).Len
            If maxLen < len Then
                maxIndex = index
                maxLen = len
            End If
        Next
        Dim indxes() As Integer = Nothing
        For index = 0 To Graphyinfos.Length - 1
            Dim len As Double = Graphyinfos(index).Len
            If Math.Abs(len - maxLen) < 0.01 Then
                If indxes Is Nothing Then
                    ReDim indxes(0)

                Else
                    ' ReDim Preserve with the current length as upper bound grows the array by one
                    ' slot, which the next line fills with the index.
                    ReDim Preserve indxes(indxes.Length)
                End If
                indxes(indxes.Length - 1) = index
            End If
        Next
        ' GraphyInfolist is replaced with a new list, so nothing the caller had in it survives.
        GraphyInfolist = New List(Of GraphyInfo())
        For Each index In indxes
            maxIndex = index
            Dim rotatedInfos(Graphyinfos.Length - 1) As GraphyInfo
            For index1 = maxIndex To Graphyinfos.Length - 1
                rotatedInfos(index1 - maxIndex) = Graphyinfos(index1)
            Next

            For index1 = 0 To maxIndex - 1
                rotatedInfos(Graphyinfos.Length - maxIndex + index1) = Graphyinfos(index1)
            Next
            GraphyInfolist.Add(rotatedInfos)
        Next
        reMaxLen = maxLen
    End Sub
    '整体旋转一定角度，按最长一段与X轴正方向一起
    Private Shared Sub OrderGraphyInfo(ByRef GraphyInfos() As GraphyInfo, ByRef reMaxLen As Double)
        ' Rotates the entries so the first longest edge comes first; the strict comparison keeps
        ' the earliest of equal maxima. Lengths 100, 200, 100, 200 become 200, 100, 200, 100,
        ' starting from entry 1.
        If GraphyInfos Is Nothing Then Exit Sub
        Dim ordergraphyinfos(GraphyInfos.Length - 1) As GraphyInfo
        Dim maxLen As Double = 0
        Dim maxIndex As Integer = 0
        For index = 0 To GraphyInfos.Length - 1
            Dim len As Double = GraphyInfos(index).Len
            If maxLen < len Then
                maxIndex = index
                maxLen = len
            End If
        Next
        For index1 = maxIndex To GraphyInfos.Length - 1
            ordergraphyinfos(index1 - maxIndex) = GraphyInfos(index1)
        Next

        For index1 = 0 To maxIndex - 1
            ordergraphyinfos(GraphyInfos.Length - maxIndex + index1) = GraphyInfos(index1)
        Next
        ' GraphyInfos is ByRef, so the caller's array variable now refers to the rotated copy.
        GraphyInfos = ordergraphyinfos
        reMaxLen = maxLen
    End Sub

    '图形是否相同 以定位属性点为定位  旋转角度为零
    Public Shared Function IsSameAreaGraphy1(ByVal defualtObj As UnionBlock, ByVal aimObj As UnionBlock, defualtInsertPt As PointDouble, ByRef angle As Double, ByRef aimInsertpt As PointDouble) As Boolean
        ' Like the five-argument IsSameAreaGraphy but it compares corner angles only, takes the
        ' point ring from LayerObjectClass, tries only shifts that put a longest edge of
        ' defualtObj against aimObj's first entry, and does not try a backward walk.
        If defualtObj.data.Count <> aimObj.data.Count Then Return False   '图形类型数量是否一样
        Dim objlinecount, objarccount As Integer '压力管一般情况都是union的直线弧线相间组合，后续将弧线分开，只分析直线部分。本组件认为图形为多边形或直线封闭组成
        Dim SrcObjlinecount, SrcObjarccount As Integer
        objlinecount = 0 : objarccount = 0 : SrcObjlinecount = 0 : SrcObjarccount = 0
        Dim i = 0
        For i = 1 To defualtObj.data.Count
            If TypeOf defualtObj.data(i) Is PolyLineBlock Then
                objlinecount += 1
            Else
                objarccount += 1
            End If
        Next
        For i = 1 To aimObj.data.Count
            If TypeOf aimObj.data(i) Is PolyLineBlock Then
                SrcObjlinecount += 1
            Else
                SrcObjarccount += 1
            End If
        Next
        If objlinecount <> SrcObjlinecount Or objarccount <> SrcObjarccount Then Return False  '线数量、弧数量是否一样
        '分析直线部分，方向是相同的，只要分析起始点与方向即可
        Dim objps(), srcobjps() As PointDouble
        objps = Nothing : srcobjps = Nothing
        Call LayerObjectClass.UnionTransOrderPs(defualtObj, objps) '获取有序点集
        Call LayerObjectClass.UnionTransOrderPs(aimObj, srcobjps)
        If objps Is Nothing OrElse objps.Length < 2 Then
            Return False
        End If
        If srcobjps Is Nothing OrElse srcobjps.Length < 2 Then
            Return False
        End If
        If objps.Length <> srcobjps.Length Then Return False

        Dim pipesInfo(objps.Length - 2), SrcpipesInfo(srcobjps.Length - 2) As GraphyInfo  '以第一位序号做起始点
        For index = 2 To objps.Length - 1
            pipesInfo(index - 1).Len = ComponentMath.CalcDistance(objps(index), objps(index - 1))
            pipesInfo(index - 1).Ang = ComponentMath.GetTowLinesAngle(objps(index), objps(index - 2), objps(index - 1))
            pipesInfo(index - 1).pt1 = objps(index)
            pipesInfo(index - 1).pt2 = objps(index - 1)
        Next
        pipesInfo(0).Len = ComponentMath.CalcDistance(objps(1), objps(0))
        pipesInfo(0).Ang = ComponentMath.GetTowLinesAngle(objps(1), objps(objps.Length - 2), objps(0))
        pipesInfo(0).pt1 = objps(1)
        pipesInfo(0).pt2 = objps(0)

        For index = 2 To srcobjps.Length - 1
            SrcpipesInfo(index - 1).Len = ComponentMath.CalcDistance(srcobjps(index), srcobjps(index - 1))
            SrcpipesInfo(index - 1).Ang = ComponentMath.GetTowLinesAngle(srcobjps(index), srcobjps(index - 2), srcobjps(index - 1))
            SrcpipesInfo(index - 1).pt1 = srcobjps(index)
            SrcpipesInfo(index - 1).pt2 = srcobjps(index - 1)
        Next
        SrcpipesInfo(0).Len = ComponentMath.CalcDistance(srcobjps(1), srcobjps(0))
        SrcpipesInfo(0).Ang = ComponentMath.GetTowLinesAngle(srcobjps(1), srcobjps(srcobjps.Length - 2), srcobjps(0))
        SrcpipesInfo(0).pt1 = srcobjps(1)
        SrcpipesInfo(0).pt2 = srcobjps(0)

        Dim maxLen As Double = 0

        ' Both lists are rotated to start at their first longest edge; maxLen is defualtObj's
        ' longest and limits the shifts tried below, while maxLen1 is not read again.
        Call OrderGraphyInfo(pipesInfo, maxLen)
        Dim maxLen1 As Double = 0
        Call OrderGraphyInfo(SrcpipesInfo, maxLen1)

        For m = 0 To pipesInfo.Length - 1
            ' The gap of 0.001 is far tighter than the 1-unit tolerance used elsewhere, so only
            ' entries equal to the longest length to three decimals are tried as starts.
            If ComponentMath.IsSameAngle1(pipesInfo(m).Ang, SrcpipesInfo(0).Ang) AndAlso Math.Abs(pipesInfo(m).Len - maxLen) < 0.001 Then   '同向
                Dim k As Integer = 0
                Dim j As Integer = 0
                For j = m To pipesInfo.Length - 1 '正向匹配
                    If ComponentMath.IsSameAngle1(pipesInfo(j).Ang, SrcpipesInfo(j - m).Ang) Then
                    Else
                        Exit For
                    End If
                Next
                If j = pipesInfo.Length Then '正向匹配
                    For k = 0 To m - 1
                        If ComponentMath.IsSameAngle1(pipesInfo(k).Ang, SrcpipesInfo(SrcpipesInfo.Length - m + k).Ang) Then  '反向匹配
                        Else
                            Exit For
                        End If
                    Next
                    If k = m Then                       '匹配成功

                        Dim insptTmp As PointDouble = ComponentMath.GetTowLineIntersecPt(pipesInfo(m).pt1, pipesInfo(m).pt2, SrcpipesInfo(0).pt1, SrcpipesInfo(0).pt2)   '两直线相交点
                        ' angle1 and angle2 are the directions of the matched edges. When their
                        ' lines meet, the angle is angle2 minus angle1 moved into 0 to 360: 30 and
                        ' 300 give 270, and 90 and 0 give -90, then 270.
                        Dim angle1 As Double = ComponentMath.GetLineAngle(pipesInfo(m).pt1, pipesInfo(m).pt2)
                        Dim angle2 As Double = ComponentMath.GetLineAngle(SrcpipesInfo(0).pt1, SrcpipesInfo(0).pt2)
                        ' For parallel edges the absolute difference is used, so edges pointing
                        ' the same way give 0 and directions 0 and 180 give 180.
                        If ComponentMath.IsPtDblNothing(insptTmp) Then '为平行线
                            Dim angabs = Math.Abs(angle1 - angle2)
                            angle = IIf(angabs > 0, angabs, 0)
                        Else
                            angle = angle2 - angle1
                            If angle < 0 Then angle = 360 + angle

                        End If
                        ' Insertion point follows the same scheme as the five-argument
                        ' IsSameAreaGraphy: aimObj's matched point is turned about defualtInsertPt
                        ' and the resulting offset from defualtObj's pt1 is applied at
                        ' defualtInsertPt.
                        Dim inspt1 As PointDouble = SrcpipesInfo(0).pt1
                        ComponentMath.RotatePoint(inspt1, angle, defualtInsertPt, 0.01)
                        aimInsertpt = ComponentMath.GetExtendPt(defualtInsertPt, ComponentMath.GetLineAngle(pipesInfo(m).pt1, inspt1), ComponentMath.CalcDistance(inspt1, pipesInfo(m).pt1))
                        Return True
                    Else
                    End If
                Else

                End If
            Else

            End If
        Next
        Return False
    End Function

    '匹配找对象间夹角 angle表示obj2相对于obj1的旋转角度
    Public Shared Sub GetRotateDYGraphy(ByVal Obj1 As UnionBlock, ByVal obj2 As UnionBlock, ByRef IndexCol As Collection)
        ' Finds the shift that lines up obj2's edge sequence with Obj1's by corner angles only and
        ' reports it as an ordering of obj2's edge indices in IndexCol.
        If Obj1.data.Count <> obj2.data.Count Then Exit Sub   '图形类型数量是否一样
        Dim objlinecount, objarccount As Integer '压力管一般情况都是union的直线弧线相间组合，后续将弧线分开，只分析直线部分。本组件认为图形为多边形或直线封闭组成
        Dim SrcObjlinecount, SrcObjarccount As Integer
        objlinecount = 0 : objarccount = 0 : SrcObjlinecount = 0 : SrcObjarccount = 0
        Dim i = 0
        For i = 1 To Obj1.data.Count
            If TypeOf Obj1.data(i) Is PolyLineBlock Then
                objlinecount += 1
            Else
                objarccount += 1
            End If
        Next
        For i = 1 To obj2.data.Count
            If TypeOf obj2.data(i) Is PolyLineBlock Then
                SrcObjlinecount += 1
            Else
                SrcObjarccount += 1
            End If
        Next
        ' Every early exit leaves IndexCol exactly as the caller passed it, so callers cannot tell
        ' a count mismatch from a failed match except by its contents.
        If objlinecount <> SrcObjlinecount Or objarccount <> SrcObjarccount Then Exit Sub  '线数量、弧数量是否一样
        '分析直线部分，方向是相同的，只要分析起始点与方向即可
        Dim objps(), srcobjps() As PointDouble
        objps = Nothing : srcobjps = Nothing
        ' The per-edge entries in pipesInfo come from obj2 and are compared against Obj1's
        ' entries, so the shift m found below is an index into obj2's edges.
        Call LayerObjectClass.UnionTransOrderPs(obj2, objps) '获取有序点集
        Call LayerObjectClass.UnionTransOrderPs(Obj1, srcobjps)
        If objps Is Nothing OrElse objps.Length < 2 Then
            Exit Sub
        End If
        If srcobjps Is Nothing OrElse srcobjps.Length < 2 Then
            Exit Sub
        End If
        If objps.Length <> srcobjps.Length Then Exit Sub

        Dim pipesInfo(objps.Length - 2), SrcpipesInfo(srcobjps.Length - 2) As GraphyInfo  '以第一位序号做起始点
        For index = 2 To objps.Length - 1
            pipesInfo(index - 1).Len = ComponentMath.CalcDistance(objps(index), objps(index - 1))
            pipesInfo(index - 1).Ang = ComponentMath.GetTowLinesAngle(objps(index), objps(index - 2), objps(index - 1))
            pipesInfo(index - 1).pt1 = objps(index)
            pipesInfo(index - 1).pt2 = objps(index - 1)
        Next
        pipesInfo(0).Len = ComponentMath.CalcDistance(objps(1), objps(0))
        pipesInfo(0).Ang = ComponentMath.GetTowLinesAngle(objps(1), objps(objps.Length - 2), objps(0))
        pipesInfo(0).pt1 = objps(1)
        pipesInfo(0).pt2 = objps(0)

        For index = 2 To srcobjps.Length - 1
            SrcpipesInfo(index - 1).Len = ComponentMath.CalcDistance(srcobjps(index), srcobjps(index - 1))
            SrcpipesInfo(index - 1).Ang = ComponentMath.GetTowLinesAngle(srcobjps(index), srcobjps(index - 2), srcobjps(index - 1))
            SrcpipesInfo(index - 1).pt1 = srcobjps(index)
            SrcpipesInfo(index - 1).pt2 = srcobjps(index - 1)
        Next
        SrcpipesInfo(0).Len = ComponentMath.CalcDistance(srcobjps(1), srcobjps(0))
        SrcpipesInfo(0).Ang = ComponentMath.GetTowLinesAngle(srcobjps(1), srcobjps(srcobjps.Length - 2), srcobjps(0))
        SrcpipesInfo(0).pt1 = srcobjps(1)
        SrcpipesInfo(0).pt2 = srcobjps(0)

        For m = 0 To pipesInfo.Length - 1
            If ComponentMath.IsSameAngle1(pipesInfo(m).Ang, SrcpipesInfo(0).Ang) Then   '同向
                Dim k As Integer = 0
                Dim j As Integer = 0
                For j = m To pipesInfo.Length - 1 '正向匹配
                    If ComponentMath.IsSameAngle1(pipesInfo(j).Ang, SrcpipesInfo(j - m).Ang) Then
                    Else
                        Exit For
                    End If
                Next
                If j = pipesInfo.Length Then '正向匹配
                    For k = 0 To m - 1
                        If ComponentMath.IsSameAngle1(pipesInfo(k).Ang, SrcpipesInfo(SrcpipesInfo.Length - m + k).Ang) Then  '反向匹配
                        Else
                            Exit For
                        End If
                    Next
                    If k = m Then                       '匹配成功
                        ' IndexCol is rebuilt for each matching shift and the loop keeps going, so
                        ' with several matches the last one found is what the caller receives.
                        ' With four entries and m = 2 the collection holds 2, 3, 0, 1.
                        IndexCol = New Collection
                        For k1 = m To pipesInfo.Length - 1
                            IndexCol.Add(k1)
                        Next
                        For k1 = 0 To m - 1
                            IndexCol.Add(k1)
                        Next
                    End If
                Else

                End If
            Else

            End If
        Next
    End Sub
    '图形是否相同 并返回相差角度 定位为建模时插入点
    Public Shared Function GetRotateAreaGraphy(ByVal defualtObj As UnionBlock, ByVal rotateObj As UnionBlock, ByRef angle As Double, ByRef Pt As PointDouble, Optional ByRef Isjx As Boolean = False) As GraphicsBlock
        ' Returns rotateObj turned so its outline lines up with defualtObj, with the angle and
        ' pivot point passed back through the ByRef arguments, or Nothing when no match is found
        ' or no turn is needed. Either argument being Nothing also returns Nothing.
        If defualtObj Is Nothing Or rotateObj Is Nothing Then Return Nothing
        If defualtObj.data.Count <> rotateObj.data.Count Then Return Nothing   '图形类型数量是否一样
        Dim objlinecount, objarccount As Integer '压力管一般情况都是union的直线弧线相间组合，后续将弧线分开，只分析直线部分。本组件认为图形为多边形或直线封闭组成
        Dim SrcObjlinecount, SrcObjarccount As Integer
        objlinecount = 0 : objarccount = 0 : SrcObjlinecount = 0 : SrcObjarccount = 0
        Dim i = 0
        For i = 1 To defualtObj.data.Count
            If TypeOf defualtObj.data(i) Is PolyLineBlock Then
                objlinecount += 1
            Else
                objarccount += 1
            End If
        Next
        For i = 1 To rotateObj.data.Count
            If TypeOf rotateObj.data(i) Is PolyLineBlock Then
                SrcObjlinecount += 1
            Else
                SrcObjarccount += 1
            End If
        Next
        If objlinecount <> SrcObjlinecount Or objarccount <> SrcObjarccount Then Return Nothing  '线数量、弧数量是否一样
        '分析直线部分，方向是相同的，只要分析起始点与方向即可
        Dim objps(), srcobjps() As PointDouble
        objps = Nothing : srcobjps = Nothing
        '按照圆弧 压力管可以是直线
        Call LayerObjectClass.UnionTransOrderPs(defualtObj, objps) '获取有序点集
        Call LayerObjectClass.UnionTransOrderPs(rotateObj, srcobjps)
        ' TransOrderPs is applied to both rings alike, so both edge sequences start by the same
        ' rule before entries are built.
        LayerObjectClass.TransOrderPs(objps)  '获取有序点集，并转换为原点从左下角开始取点
        LayerObjectClass.TransOrderPs(srcobjps)
        If objps Is Nothing OrElse objps.Length < 2 Then
            Return Nothing
        End If
        If srcobjps Is Nothing OrElse srcobjps.Length < 2 Then
            Return Nothing
        End If
        If objps.Length <> srcobjps.Length Then Return Nothing   '角点个数相等  也就是图形相同的必要条件
        Dim pipesInfo(objps.Length - 2), SrcpipesInfo(srcobjps.Length - 2) As GraphyInfo  '以第一位序号做起始点
        For index = 2 To objps.Length - 1
            pipesInfo(index - 1).Len = ComponentMath.CalcDistance(objps(index), objps(index - 1))
            pipesInfo(index - 1).Ang = ComponentMath.GetTowLinesAngle(objps(index), objps(index - 2), objps(index - 1))
            pipesInfo(index - 1).pt1 = objps(index)
            pipesInfo(index - 1).pt2 = objps(index - 1)
        Next
        pipesInfo(0).Len = ComponentMath.CalcDistance(objps(1), objps(0))
        pipesInfo(0).Ang = ComponentMath.GetTowLinesAngle(objps(1), objps(objps.Length - 2), objps(0))
        pipesInfo(0).pt1 = objps(1)
        pipesInfo(0).pt2 = objps(0)

        For index = 2 To srcobjps.Length - 1
            SrcpipesInfo(index - 1).Len = ComponentMath.CalcDistance(srcobjps(index), srcobjps(index - 1))
            SrcpipesInfo(index - 1).Ang = ComponentMath.GetTowLinesAngle(srcobjps(index), srcobjps(index - 2), srcobjps(index - 1))
            SrcpipesInfo(index - 1).pt1 = srcobjps(index)
            SrcpipesInfo(index - 1).pt2 = srcobjps(index - 1)
        Next
        SrcpipesInfo(0).Len = ComponentMath.CalcDistance(srcobjps(1), srcobjps(0))
        SrcpipesInfo(0).Ang = ComponentMath.GetTowLinesAngle(srcobjps(1), srcobjps(srcobjps.Length - 2), srcobjps(0))
        SrcpipesInfo(0).pt1 = srcobjps(1)
        SrcpipesInfo(0).pt2 = srcobjps(0)

        Dim maxLen As Double = 0
        Dim infolit, infolit1 As New List(Of GraphyInfo())
        ' Every rotation that starts at a longest edge is kept, because a shape can have several
        ' equal longest edges, such as the two long sides of a rectangle; maxLen is not used for
        ' matching in this function.
        Call OrderGraphyInfo(pipesInfo, infolit, maxLen)  '可以两段距离最大且相同 

        Call OrderGraphyInfo(SrcpipesInfo, infolit1, maxLen)

        Dim i1 As Integer = 0
        For i1 = 0 To infolit.Count - 1
            Dim pipesInfo1() As GraphyInfo = infolit(i1)
            For i2 = 0 To infolit1.Count - 1
                Dim SrcpipesInfo1() As GraphyInfo = infolit1(i2)
                '判断是否全局同向 距离相同
                Dim k1 = 0
                For k1 = 0 To pipesInfo1.Length - 1
                    ' Each pair of variants is compared position by position with no further
                    ' shift, by corner angle only; the first mismatch moves on to the next pair.
                    If ComponentMath.IsSameAngle1(pipesInfo1(k1).Ang, SrcpipesInfo1(k1).Ang) Then  '同向
                    Else
                        Exit For
                    End If
                Next
                If k1 < pipesInfo1.Length Then Continue For
                Dim inspt = SrcpipesInfo1(0).pt1

                ' The turn angle is the direction of defualtObj's first edge minus that of
                ' rotateObj's, both taken from start to end.
                Dim angle1 As Double = ComponentMath.GetLineAngle(pipesInfo1(0).pt2, pipesInfo1(0).pt1)
                Dim angle2 As Double = ComponentMath.GetLineAngle(SrcpipesInfo1(0).pt2, SrcpipesInfo1(0).pt1)
                angle = angle1 - angle2
                ' CInt rounds to the nearest whole degree, halves going to the even neighbour, so
                ' 89.6 becomes 90; a negative result is then moved into 0 to 360, so -90 becomes
                ' 270.
                angle = CInt(angle)
                If Math.Abs(angle) < 1 / 100 Then angle = 0
                If angle < 0 Then angle = angle + 360
                ' A zero turn returns Nothing with angle already 0 and before Pt is set, the same
                ' return value as a failed match but with angle changed.
                If Math.Abs(angle - 0) < 1 / 100 Then Return Nothing
                Pt = inspt
                ' When defualtObj passes IsZFX the angle is forced to 0 and no rotated copy is
                ' produced, although Pt has already been set.
                If IsZFX(defualtObj) Then
                    angle = 0
                    Return Nothing
                End If
                ' The pivot is the end point pt1 of rotateObj's first edge in the matched variant.
                Return LayerObjectClass.GetRotateObj(rotateObj, angle, inspt)
            Next

        Next
        ' The outer For only ends here after running through all variants without a Return, which
        ' leaves i1 at infolit.Count, so this block runs whenever the first search found nothing.
        If i1 > infolit.Count - 1 Then
            Dim jxobj As GraphicsBlock = Nothing
            ' The second search uses jxobj, produced by LayerObjectClass.GetJXObj from rotateObj,
            ' and rebuilds only the rotateObj side; defualtObj's variants in infolit are reused as
            ' they are.
            Call LayerObjectClass.GetJXObj(rotateObj, 0, jxobj)
            Call LayerObjectClass.UnionTransOrderPs(jxobj, srcobjps) '获取有序点集，并转换为原点从左下角开始取点
            LayerObjectClass.TransOrderPs(srcobjps)
            ' SrcpipesInfo is refilled in place and keeps the size taken from rotateObj's ring, so
            ' jxobj's ring must have the same point count.
            For index As Integer = 2 To srcobjps.Length - 1
                SrcpipesInfo(index - 1).Len = ComponentMath.CalcDistance(srcobjps(index), srcobjps(index - 1))
                SrcpipesInfo(index - 1).Ang = ComponentMath.GetTowLinesAngle(srcobjps(index), srcobjps(index - 2), srcobjps(index - 1))
                SrcpipesInfo(index - 1).pt1 = srcobjps(index)
                SrcpipesInfo(index - 1).pt2 = srcobjps(index - 1)
            Next
            SrcpipesInfo(0).Len = ComponentMath.CalcDistance(srcobjps(1), srcobjps(0))
            SrcpipesInfo(0).Ang = ComponentMath.GetTowLinesAngle(srcobjps(1), srcobjps(srcobjps.Length - 2), srcobjps(0))
            SrcpipesInfo(0).pt1 = srcobjps(1)
            SrcpipesInfo(0).pt2 = srcobjps(0)

            infolit1 = New List(Of GraphyInfo())
            maxLen = 0
            Call OrderGraphyInfo(SrcpipesInfo, infolit1, maxLen)

            For i1 = 0 To infolit.Count - 1
                Dim pipesInfo1() As GraphyInfo = infolit(i1)
                For i2 = 0 To infolit1.Count - 1
                    Dim SrcpipesInfo1() As GraphyInfo = infolit1(i2)
                    '判断是否全局同向 距离相同
                    Dim k1 = 0
                    For k1 = 0 To pipesInfo1.Length - 1
                        If ComponentMath.IsSameAngle1(pipesInfo1(k1).Ang, SrcpipesInfo1(k1).Ang) Then  '同向
                        Else
                            Exit For
                        End If
                    Next
                    If k1 < pipesInfo1.Length Then Continue For
                    Dim inspt = SrcpipesInfo1(0).pt1

                    Dim angle1 As Double = ComponentMath.GetLineAngle(pipesInfo1(0).pt2, pipesInfo1(0).pt1)
                    Dim angle2 As Double = ComponentMath.GetLineAngle(SrcpipesInfo1(0).pt2, SrcpipesInfo1(0).pt1)
                    ' Unlike the first search, a zero angle does not return early here, so a
                    ' rotated copy of jxobj comes back even for a zero turn.
                    angle = angle1 - angle2
                    angle = CInt(angle)
                    If Math.Abs(angle) < 1 / 100 Then angle = 0
                    If angle < 0 Then angle = angle + 360
                    Pt = inspt
                    ' Isjx marks that the returned object is a rotation of jxobj rather than of
                    ' rotateObj; it stays False on every other path.
                    Isjx = True
                    If IsZFX(defualtObj) Then
                        angle = 0
                        Return Nothing
                    End If
                    Return LayerObjectClass.GetRotateObj(jxobj, angle, inspt)
                Next

            Next
        End If

        Return Nothing
    End Function
    '图形是否相同 圆形为定位点  旋转角度为零 旋转
    Public Shared Function GetRotateAreaGraphy1(ByVal defualtObj As UnionBlock, ByVal rotateObj As UnionBlock, ByRef angle As Double, ByRef Pt As PointDouble) As GraphicsBlock
        ' Rotation search without TransOrderPs or longest-edge variants: tries every shift m whose
        ' corner angle matches rotateObj's first entry, angles only, and returns a rotated copy of
        ' rotateObj on the first full match. No Nothing check is made on the arguments.
        If defualtObj.data.Count <> rotateObj.data.Count Then Return Nothing  '图形类型数量是否一样
        Dim objlinecount, objarccount As Integer '压力管一般情况都是union的直线弧线相间组合，后续将弧线分开，只分析直线部分。本组件认为图形为多边形或直线封闭组成
        Dim SrcObjlinecount, SrcObjarccount As Integer
        objlinecount = 0 : objarccount = 0 : SrcObjlinecount = 0 : SrcObjarccount = 0
        Dim i = 0
        For i = 1 To defualtObj.data.Count
            If TypeOf defualtObj.data(i) Is PolyLineBlock Then
                objlinecount += 1
            Else
                objarccount += 1
            End If
        Next
        For i = 1 To rotateObj.data.Count
            If TypeOf rotateObj.data(i) Is PolyLineBlock Then
                SrcObjlinecount += 1
            Else
                SrcObjarccount += 1
            End If
        Next
        If objlinecount <> SrcObjlinecount Or objarccount <> SrcObjarccount Then Return Nothing  '线数量、弧数量是否一样
        '分析直线部分，方向是相同的，只要分析起始点与方向即可
        Dim objps(), srcobjps() As PointDouble
        objps = Nothing : srcobjps = Nothing
        Call LayerObjectClass.UnionTransOrderPs(defualtObj, objps) '获取有序点集
        Call LayerObjectClass.UnionTransOrderPs(rotateObj, srcobjps)

        If objps Is Nothing OrElse objps.Length < 2 Then
            Return Nothing
        End If
        If srcobjps Is Nothing OrElse srcobjps.Length < 2 Then
            Return Nothing
        End If
        If objps.Length <> srcobjps.Length Then Return Nothing
        Dim pipesInfo(objps.Length - 2), SrcpipesInfo(srcobjps.Length - 2) As GraphyInfo  '以第一位序号做起始点
        For index = 2 To objps.Length - 1
            pipesInfo(index - 1).Len = ComponentMath.CalcDistance(objps(index), objps(index - 1))
            pipesInfo(index - 1).Ang = ComponentMath.GetTowLinesAngle(objps(index), objps(index - 2), objps(index - 1))
            pipesInfo(index - 1).pt1 = objps(index)
            pipesInfo(index - 1).pt2 = objps(index - 1)
        Next
        pipesInfo(0).Len = ComponentMath.CalcDistance(objps(1), objps(0))
        pipesInfo(0).Ang = ComponentMath.GetTowLinesAngle(objps(1), objps(objps.Length - 2), objps(0))
        pipesInfo(0).pt1 = objps(1)
        pipesInfo(0).pt2 = objps(0)

        For index = 2 To srcobjps.Length - 1
            SrcpipesInfo(index - 1).Len = ComponentMath.CalcDistance(srcobjps(index), srcobjps(index - 1))
            SrcpipesInfo(index - 1).Ang = ComponentMath.GetTowLinesAngle(srcobjps(index), srcobjps(index - 2), srcobjps(index - 1))
            SrcpipesInfo(index - 1).pt1 = srcobjps(index)
            SrcpipesInfo(index - 1).pt2 = srcobjps(index - 1)
        Next
        SrcpipesInfo(0).Len = ComponentMath.CalcDistance(srcobjps(1), srcobjps(0))
        SrcpipesInfo(0).Ang = ComponentMath.GetTowLinesAngle(srcobjps(1), srcobjps(srcobjps.Length - 2), srcobjps(0))
        SrcpipesInfo(0).pt1 = srcobjps(1)
        SrcpipesInfo(0).pt2 = srcobjps(0)
        ' Shift and wrap-around checks follow the same layout as GetRotateDYGraphy, with
        ' defualtObj's entries in pipesInfo and rotateObj's in SrcpipesInfo.
        For m = 0 To pipesInfo.Length - 1
            If ComponentMath.IsSameAngle1(pipesInfo(m).Ang, SrcpipesInfo(0).Ang) Then   '同向
                Dim k As Integer = 0
                Dim j As Integer = 0
                For j = m To pipesInfo.Length - 1 '正向匹配
                    If ComponentMath.IsSameAngle1(pipesInfo(j).Ang, SrcpipesInfo(j - m).Ang) Then
                    Else
                        Exit For
                    End If
                Next
                If j = pipesInfo.Length Then '正向匹配
                    For k = 0 To m - 1
                        If ComponentMath.IsSameAngle1(pipesInfo(k).Ang, SrcpipesInfo(SrcpipesInfo.Length - m + k).Ang) Then  '反向匹配
                        Else
                            Exit For
                        End If
                    Next
                    If k = m Then                       '匹配成功
                        Dim insptTmp As PointDouble = ComponentMath.GetTowLineIntersecPt(pipesInfo(m).pt1, pipesInfo(m).pt2, SrcpipesInfo(0).pt1, SrcpipesInfo(0).pt2)   '两直线相交点
                        Dim angle1 As Double = ComponentMath.GetLineAngle(pipesInfo(m).pt1, pipesInfo(m).pt2)
                        Dim angle2 As Double = ComponentMath.GetLineAngle(SrcpipesInfo(0).pt1, SrcpipesInfo(0).pt2)

                        ' For parallel edges the pivot becomes the start of rotateObj's first edge
                        ' and the angle the absolute difference; otherwise the pivot is the
                        ' intersection of the two edge lines and the angle is angle1 minus angle2
                        ' moved into 0 to 360.
                        If ComponentMath.IsPtDblNothing(insptTmp) Then
                            Dim angabs = Math.Abs(angle2 - angle1)
                            angle = IIf(angabs > 0, angabs, 0)
                            insptTmp = SrcpipesInfo(0).pt2
                        Else
                            angle = angle1 - angle2
                            If angle < 0 Then angle = 360 + angle
                        End If
                        ' After rounding, any angle under 1 becomes 0, but a rotated copy is still
                        ' returned, whereas GetRotateAreaGraphy returns Nothing for a zero turn.
                        angle = CInt(angle)
                        If angle < 1 Then angle = 0
                        Pt = insptTmp
                        Return LayerObjectClass.GetRotateObj(rotateObj, angle, insptTmp)
                    Else
                    End If
                Else

                End If
            Else

            End If
        Next
        Return Nothing
    End Function
    '按照从左下角的第一个点开始顺时针排序
    Private Shared Sub OrderPs(ByRef ps() As PointDouble)
        ' Rotates a closed ring so it starts and ends at its leftmost point. The last point is
        ' expected to repeat the first: the copy keeps points from the chosen index to the end,
        ' then adds points 1 to index, skipping point 0, already present as the last point.
        If ps Is Nothing Then Exit Sub
        ' X starts at Double.MaxValue so the first point always wins the first comparison; Y
        ' starts at Double.MinValue so a tie with it is never the deciding case.
        Dim minpt As New PointDouble(Double.MaxValue, Double.MinValue)
        Dim index As Integer = 0
        For j = 0 To ps.Length - 1
            If ps(j).X < minpt.X Then
                minpt = ps(j)
                index = j
            ElseIf Math.Abs(ps(j).X - minpt.X) < 1 Then
                If ps(j).Y > minpt.Y Then
                    minpt = ps(j)
                    index = j
                End If
            End If
        Next

        ' For A B C D A with C chosen at index 2, the first loop gives C D A and the second gives
        ' B C, so the result is C D A B C, still closed.
        Dim ps1(ps.Length - 1) As PointDouble
        For j = index To ps.Length - 1
            ps1(j - index) = ps(j)

        Next
        For k = 1 To index
            ps1(ps.Length - 1 - index + k) = ps(k)
        Next
        ps = ps1
    End Sub
    '是否为透明图作为遮挡物 图形是否相同  不需要旋转运算
    Public Shared Function IsSameAreaGraphy2(ByVal defualtObj As UnionBlock, ByVal aimObj As UnionBlock) As Boolean
        ' Compares two outlines without any shift or backward walk: both rings are started at
        ' their leftmost point by OrderPs and then corner angles must agree entry by entry. Edge
        ' lengths are not compared.
        If defualtObj.data.Count <> aimObj.data.Count Then Return False   '图形类型数量是否一样
        Dim objlinecount, objarccount As Integer '压力管一般情况都是union的直线弧线相间组合，后续将弧线分开，只分析直线部分。本组件认为图形为多边形或直线封闭组成
        Dim SrcObjlinecount, SrcObjarccount As Integer
        objlinecount = 0 : objarccount = 0 : SrcObjlinecount = 0 : SrcObjarccount = 0
        Dim i = 0
        For i = 1 To defualtObj.data.Count
            If TypeOf defualtObj.data(i) Is PolyLineBlock Then
                objlinecount += 1
            Else
                objarccount += 1
            End If
        Next
        For i = 1 To aimObj.data.Count
            If TypeOf aimObj.data(i) Is PolyLineBlock Then
                SrcObjlinecount += 1
            Else
                SrcObjarccount += 1
            End If
        Next
        If objlinecount <> SrcObjlinecount Or objarccount <> SrcObjarccount Then Return False  '线数量、弧数量是否一样
        '分析直线部分，方向是相同的，只要分析起始点与方向即可
        Dim objps(), srcobjps() As PointDouble
        objps = Nothing : srcobjps = Nothing
        Call LayerObjectClass.UnionTransOrderPs(defualtObj, objps) '获取有序点集
        Call LayerObjectClass.UnionTransOrderPs(aimObj, srcobjps)
        ' Reordering happens before the Nothing checks, which is harmless because OrderPs returns
        ' at once for Nothing.
        OrderPs(objps)
        OrderPs(srcobjps)    '根据插入点 第一个点进行排序
        If objps Is Nothing OrElse objps.Length < 2 Then
            Return False
        End If
        If srcobjps Is Nothing OrElse srcobjps.Length < 2 Then
            Return False
        End If
        If objps.Length <> srcobjps.Length Then Return False
        Dim pipesInfo(objps.Length - 2), SrcpipesInfo(srcobjps.Length - 2) As GraphyInfo  '以第一位序号做起始点
        For index = 2 To objps.Length - 1
            pipesInfo(index - 1).Len = ComponentMath.CalcDistance(objps(index), objps(index - 1))
            pipesInfo(index - 1).Ang = ComponentMath.GetTowLinesAngle(objps(index), objps(index - 2), objps(index - 1))
            pipesInfo(index - 1).pt1 = objps(index)
            pipesInfo(index - 1).pt2 = objps(index - 1)
        Next
        pipesInfo(0).Len = ComponentMath.CalcDistance(objps(1), objps(0))
        pipesInfo(0).Ang = ComponentMath.GetTowLinesAngle(objps(1), objps(objps.Length - 2), objps(0))
        pipesInfo(0).pt1 = objps(1)
        pipesInfo(0).pt2 = objps(0)

        For index = 2 To srcobjps.Length - 1
            SrcpipesInfo(index - 1).Len = ComponentMath.CalcDistance(srcobjps(index), srcobjps(index - 1))
            SrcpipesInfo(index - 1).Ang = ComponentMath.GetTowLinesAngle(srcobjps(index), srcobjps(index - 2), srcobjps(index - 1))
            SrcpipesInfo(index - 1).pt1 = srcobjps(index)
            SrcpipesInfo(index - 1).pt2 = srcobjps(index - 1)
        Next
        SrcpipesInfo(0).Len = ComponentMath.CalcDistance(srcobjps(1), srcobjps(0))
        SrcpipesInfo(0).Ang = ComponentMath.GetTowLinesAngle(srcobjps(1), srcobjps(srcobjps.Length - 2), srcobjps(0))
        SrcpipesInfo(0).pt1 = srcobjps(1)
        SrcpipesInfo(0).pt2 = srcobjps(0)
        ' One angle mismatch returns False; a ring of n points needs all n - 1 corners to agree in
        ' the same positions.
        For m = 0 To pipesInfo.Length - 1
            If ComponentMath.IsSameAngle1(pipesInfo(m).Ang, SrcpipesInfo(m).Ang) = False Then   '同向
                Return False
            End If
        Next
        Return True
    End Function


    '是否为相同图形
    Public Shared Function IsSameAreaGraphy(ByVal obj As UnionBlock, ByVal SrcObj As UnionBlock) As Boolean
        ' Shape test used by the predicates at the top: same member counts, then a cyclic match of
        ' corner angles, first with SrcObj walked forwards and then backwards. Lengths are stored
        ' in the entries but never compared.
        If obj Is Nothing Or SrcObj Is Nothing Then Return False
        If obj.data.Count <> SrcObj.data.Count Then Return False   '图形类型数量是否一样
        Dim objlinecount, objarccount As Integer '压力管一般情况都是union的直线弧线相间组合，后续将弧线分开，只分析直线部分。本组件认为图形为多边形或直线封闭组成
        Dim SrcObjlinecount, SrcObjarccount As Integer
        objlinecount = 0 : objarccount = 0 : SrcObjlinecount = 0 : SrcObjarccount = 0
        For i = 1 To obj.data.Count
            If TypeOf obj.data(i) Is PolyLineBlock Then
                objlinecount += 1
            Else
                objarccount += 1
            End If
        Next
        For i = 1 To SrcObj.data.Count
            If TypeOf SrcObj.data(i) Is PolyLineBlock Then
                SrcObjlinecount += 1
            Else
                SrcObjarccount += 1
            End If
        Next
        If objlinecount <> SrcObjlinecount Or objarccount <> SrcObjarccount Then Return False  '线数量、弧数量是否一样
        ' With no straight members and equal arc counts, the outlines are taken as the same
        ' without reading any points, so any two unions with the same number of arcs match.
        If objarccount = SrcObjarccount AndAlso objlinecount = 0 Then Return True
        '分析直线部分，方向是相同的，只要分析起始点与方向即可
        Dim objps(), srcobjps() As PointDouble
        objps = Nothing : srcobjps = Nothing
        ComponentMath.GetUnionOrderPS(obj, objps) '获取有序点集
        ComponentMath.GetUnionOrderPS(SrcObj, srcobjps)
        If objps Is Nothing OrElse objps.Length < 2 Then
            Return False
        End If
        If srcobjps Is Nothing OrElse srcobjps.Length < 2 Then
            Return False
        End If
        If objps.Length <> srcobjps.Length Then Return False

        Dim pipesInfo(objps.Length - 2), SrcpipesInfo(srcobjps.Length - 2), SrcpipesInfo1(srcobjps.Length - 2) As GraphyInfo  '以第一位序号做起始点
        ' Entries are built as in the five-argument overload: entry k is the edge from point k to
        ' k + 1 with its corner at point k, entry 0 wrapping to the last distinct point.
        For index = 2 To objps.Length - 1
            pipesInfo(index - 1).Len = ComponentMath.CalcDistance(objps(index), objps(index - 1))
            pipesInfo(index - 1).Ang = ComponentMath.GetTowLinesAngle(objps(index), objps(index - 2), objps(index - 1))
            pipesInfo(index - 1).pt1 = objps(index)
            pipesInfo(index - 1).pt2 = objps(index - 1)
        Next
        pipesInfo(0).Len = ComponentMath.CalcDistance(objps(1), objps(0))
        pipesInfo(0).Ang = ComponentMath.GetTowLinesAngle(objps(1), objps(objps.Length - 2), objps(0))
        pipesInfo(0).pt1 = objps(1)
        pipesInfo(0).pt2 = objps(0)  '正向

        For index = 2 To srcobjps.Length - 1
            SrcpipesInfo(index - 1).Len = ComponentMath.CalcDistance(srcobjps(index), srcobjps(index - 1))
            SrcpipesInfo(index - 1).Ang = ComponentMath.GetTowLinesAngle(srcobjps(index), srcobjps(index - 2), srcobjps(index - 1))
            SrcpipesInfo(index - 1).pt1 = srcobjps(index)
            SrcpipesInfo(index - 1).pt2 = srcobjps(index - 1)
        Next
        SrcpipesInfo(0).Len = ComponentMath.CalcDistance(srcobjps(1), srcobjps(0))
        SrcpipesInfo(0).Ang = ComponentMath.GetTowLinesAngle(srcobjps(1), srcobjps(srcobjps.Length - 2), srcobjps(0))
        SrcpipesInfo(0).pt1 = srcobjps(1)
        SrcpipesInfo(0).pt2 = srcobjps(0)

        For index = 2 To srcobjps.Length - 1
            SrcpipesInfo1(index - 1).Len = ComponentMath.CalcDistance(srcobjps(index), srcobjps(index - 1))   '反向
            If index = srcobjps.Length - 1 Then
                SrcpipesInfo1(index - 1).Ang = ComponentMath.GetTowLinesAngle(srcobjps(index - 1), srcobjps(1), srcobjps(index))
            Else
                SrcpipesInfo1(index - 1).Ang = ComponentMath.GetTowLinesAngle(srcobjps(index - 1), srcobjps(index + 1), srcobjps(index))
            End If
            SrcpipesInfo1(index - 1).pt1 = srcobjps(index)
            SrcpipesInfo1(index - 1).pt2 = srcobjps(index - 1)
        Next
        SrcpipesInfo1(0).Len = ComponentMath.CalcDistance(srcobjps(1), srcobjps(0))  '为第一位数字 包含最后一位
        SrcpipesInfo1(0).Ang = ComponentMath.GetTowLinesAngle(srcobjps(0), srcobjps(2), srcobjps(1))
        SrcpipesInfo1(0).pt1 = srcobjps(1)
        SrcpipesInfo1(0).pt2 = srcobjps(0)

        Dim SrcpipesInfo3(srcobjps.Length - 2) As GraphyInfo  '反向信息
        For m = 0 To SrcpipesInfo1.Length - 1
            SrcpipesInfo3(SrcpipesInfo1.Length - m - 1) = SrcpipesInfo1(m)
        Next

        '判断是否同向
        For m = 0 To pipesInfo.Length - 1
            ' Only IsSameAngle1 is tested at each step, so a 300 by 50 rectangle matches the 100
            ' by 100 square template.
            If ComponentMath.IsSameAngle1(pipesInfo(m).Ang, SrcpipesInfo(0).Ang) Then   '同向
                Dim i, j As Integer
                i = 0
                For j = m To pipesInfo.Length - 1 '正向匹配
                    If ComponentMath.IsSameAngle1(pipesInfo(j).Ang, SrcpipesInfo(j - m).Ang) Then
                    Else
                        Exit For
                    End If
                Next
                If j = pipesInfo.Length Then '正向匹配
                    For i = 0 To m - 1
                        If ComponentMath.IsSameAngle1(pipesInfo(i).Ang, SrcpipesInfo(SrcpipesInfo.Length - m + i).Ang) Then  '反向匹配
                        Else
                            Exit For
                        End If
                    Next
                    If i = m Then                       '匹配成功
                        Return True '返回
                    Else

                    End If
                Else

                End If
            Else

            End If
        Next
        ' Backward walk against SrcpipesInfo3, reached only when no forward shift matched; a shape
        ' drawn in the opposite direction is accepted here.
        For m = 0 To pipesInfo.Length - 1
            If ComponentMath.IsSameAngle1(pipesInfo(m).Ang, SrcpipesInfo3(0).Ang) Then   '同向
                Dim i, j As Integer
                i = 0
                For j = m To pipesInfo.Length - 1 '正向匹配
                    If ComponentMath.IsSameAngle1(pipesInfo(j).Ang, SrcpipesInfo3(j - m).Ang) Then
                    Else
                        Exit For
                    End If
                Next
                If j = pipesInfo.Length Then '正向匹配
                    For i = 0 To m - 1
                        If ComponentMath.IsSameAngle1(pipesInfo(i).Ang, SrcpipesInfo3(SrcpipesInfo3.Length - m + i).Ang) Then  '反向匹配
                        Else
                            Exit For
                        End If
                    Next
                    If i = m Then                       '匹配成功
                        Return True  '返回
                    Else

                    End If
                Else

                End If
            Else

            End If
        Next
        Return False
    End Function
    '图形是否相同  不需要旋转运算 允许小于1的误差
    Public Shared Function IsSameAreaGraphy3(ByVal obj As UnionBlock, ByVal SrcObj As UnionBlock) As Boolean
        ' Same forward and backward cyclic match as the two-argument IsSameAreaGraphy, but each
        ' entry must also agree in length within 1 unit, and there is no Nothing check or arc-only
        ' shortcut; it is the five-argument overload without the angle and insertion-point output.
        If obj.data.Count <> SrcObj.data.Count Then Return False   '图形类型数量是否一样
        Dim objlinecount, objarccount As Integer '压力管一般情况都是union的直线弧线相间组合，后续将弧线分开，只分析直线部分。本组件认为图形为多边形或直线封闭组成
        Dim SrcObjlinecount, SrcObjarccount As Integer
        objlinecount = 0 : objarccount = 0 : SrcObjlinecount = 0 : SrcObjarccount = 0
        For i = 1 To obj.data.Count
            If TypeOf obj.data(i) Is PolyLineBlock Then
                objlinecount += 1
            Else
                objarccount += 1
            End If
        Next
        For i = 1 To SrcObj.data.Count
            If TypeOf SrcObj.data(i) Is PolyLineBlock Then
                SrcObjlinecount += 1
            Else
                SrcObjarccount += 1
            End If
        Next
        If objlinecount <> SrcObjlinecount Or objarccount <> SrcObjarccount Then Return False  '线数量、弧数量是否一样
        '分析直线部分，方向是相同的，只要分析起始点与方向即可
        Dim objps(), srcobjps() As PointDouble
        objps = Nothing : srcobjps = Nothing
        ComponentMath.GetUnionOrderPS(obj, objps) '获取有序点集
        ComponentMath.GetUnionOrderPS(SrcObj, srcobjps)
        If objps Is Nothing OrElse objps.Length < 2 Then
            Return False
        End If
        If srcobjps Is Nothing OrElse srcobjps.Length < 2 Then
            Return False
        End If
        If objps.Length <> srcobjps.Length Then Return False
        Dim pipesInfo(objps.Length - 2), SrcpipesInfo(srcobjps.Length - 2), SrcpipesInfo1(srcobjps.Length - 2) As GraphyInfo  '以第一位序号做起始点
        For index = 2 To objps.Length - 1
            pipesInfo(index - 1).Len = ComponentMath.CalcDistance(objps(index), objps(index - 1))
            pipesInfo(index - 1).Ang = ComponentMath.GetTowLinesAngle(objps(index), objps(index - 2), objps(index - 1))
            pipesInfo(index - 1).pt1 = objps(index)
            pipesInfo(index - 1).pt2 = objps(index - 1)
        Next
        pipesInfo(0).Len = ComponentMath.CalcDistance(objps(1), objps(0))
        pipesInfo(0).Ang = ComponentMath.GetTowLinesAngle(objps(1), objps(objps.Length - 2), objps(0))
        pipesInfo(0).pt1 = objps(1)
        pipesInfo(0).pt2 = objps(0)  '正向

        For index = 2 To srcobjps.Length - 1
            SrcpipesInfo(index - 1).Len = ComponentMath.CalcDistance(srcobjps(index), srcobjps(index - 1))
            SrcpipesInfo(index - 1).Ang = ComponentMath.GetTowLinesAngle(srcobjps(index), srcobjps(index - 2), srcobjps(index - 1))
            SrcpipesInfo(index - 1).pt1 = srcobjps(index)
            SrcpipesInfo(index - 1).pt2 = srcobjps(index - 1)
        Next
        SrcpipesInfo(0).Len = ComponentMath.CalcDistance(srcobjps(1), srcobjps(0))
        SrcpipesInfo(0).Ang = ComponentMath.GetTowLinesAngle(srcobjps(1), srcobjps(srcobjps.Length - 2), srcobjps(0))
        SrcpipesInfo(0).pt1 = srcobjps(1)
        SrcpipesInfo(0).pt2 = srcobjps(0)

        For index = 2 To srcobjps.Length - 1
            SrcpipesInfo1(index - 1).Len = ComponentMath.CalcDistance(srcobjps(index), srcobjps(index - 1))   '反向
            If index = srcobjps.Length - 1 Then
                SrcpipesInfo1(index - 1).Ang = ComponentMath.GetTowLinesAngle(srcobjps(index - 1), srcobjps(1), srcobjps(index))
            Else
                SrcpipesInfo1(index - 1).Ang = ComponentMath.GetTowLinesAngle(srcobjps(index - 1), srcobjps(index + 1), srcobjps(index))
            End If
            SrcpipesInfo1(index - 1).pt1 = srcobjps(index)
            SrcpipesInfo1(index - 1).pt2 = srcobjps(index - 1)
        Next
        SrcpipesInfo1(0).Len = ComponentMath.CalcDistance(srcobjps(1), srcobjps(0))  '为第一位数字 包含最后一位
        SrcpipesInfo1(0).Ang = ComponentMath.GetTowLinesAngle(srcobjps(0), srcobjps(2), srcobjps(1))
        SrcpipesInfo1(0).pt1 = srcobjps(1)
        SrcpipesInfo1(0).pt2 = srcobjps(0)

        Dim SrcpipesInfo3(srcobjps.Length - 2) As GraphyInfo  '反向信息
        For m = 0 To SrcpipesInfo1.Length - 1
            SrcpipesInfo3(SrcpipesInfo1.Length - m - 1) = SrcpipesInfo1(m)
        Next

        '判断是否同向
        For m = 0 To pipesInfo.Length - 1
            ' A 100 by 100 square against one measuring 100.5 by 99.6 passes; against a 102 by 100
            ' rectangle it fails on the 2-unit gap of the long sides.
            If Math.Abs(pipesInfo(m).Len - SrcpipesInfo(0).Len) <= 1 AndAlso ComponentMath.IsSameAngle1(pipesInfo(m).Ang, SrcpipesInfo(0).Ang) Then   '同向
                Dim i, j As Integer
                i = 0
                For j = m To pipesInfo.Length - 1 '正向匹配
                    If Math.Abs(pipesInfo(j).Len - SrcpipesInfo(j - m).Len) < 1 AndAlso ComponentMath.IsSameAngle1(pipesInfo(j).Ang, SrcpipesInfo(j - m).Ang) Then
                    Else
                        Exit For
                    End If
                Next
                If j = pipesInfo.Length Then '正向匹配
                    For i = 0 To m - 1
                        If Math.Abs(pipesInfo(i).Len - SrcpipesInfo(SrcpipesInfo.Length - m + i).Len) < 1 AndAlso ComponentMath.IsSameAngle1(pipesInfo(i).Ang, SrcpipesInfo(SrcpipesInfo.Length - m + i).Ang) Then  '反向匹配
                        Else
                            Exit For
                        End If
                    Next
                    If i = m Then                       '匹配成功
                        Return True '返回
                    Else

                    End If
                Else

                End If
            Else

            End If
        Next
        '反向 线Len相同一定角度上的相等同Len可以不用关心 首尾相连 只需要关心变向的有余下三个点才可以对比 因为反转只关心返折点
        '一个返折点两个Len相同 至少有4个点时才考虑 可以采用改第一个后面都按顺时针排序  旋转的两图图形第一位点序号可以相同不代表整体相同
        For m = 0 To pipesInfo.Length - 1
            If Math.Abs(pipesInfo(m).Len - SrcpipesInfo3(0).Len) <= 1 AndAlso ComponentMath.IsSameAngle1(pipesInfo(m).Ang, SrcpipesInfo3(0).Ang) Then   '同向
                Dim i, j As Integer
                i = 0
                For j = m To pipesInfo.Length - 1 '正向匹配
                    If Math.Abs(pipesInfo(j).Len - SrcpipesInfo3(j - m).Len) < 1 AndAlso ComponentMath.IsSameAngle1(pipesInfo(j).Ang, SrcpipesInfo3(j - m).Ang) Then
                    Else
                        Exit For
                    End If
                Next
                If j = pipesInfo.Length Then '正向匹配
                    For i = 0 To m - 1
                        If Math.Abs(pipesInfo(i).Len - SrcpipesInfo3(SrcpipesInfo3.Length - m + i).Len) < 1 AndAlso ComponentMath.IsSameAngle1(pipesInfo(i).Ang, SrcpipesInfo3(SrcpipesInfo3.Length - m + i).Ang) Then  '反向匹配
                        Else
                            Exit For
                        End If
                    Next
                    If i = m Then                       '匹配成功
                        Return True '返回
                    Else

                    End If
                Else

                End If
            Else

            End If
        Next
        Return False
    End Function
    '探杖图形
    Public Shared Function IsSameAreaTXGraphy(ByVal obj As UnionBlock, ByVal SrcObj As UnionBlock) As Boolean
        ' Cyclic corner-angle match like IsSameAreaGraphy, plus a length rule read at fixed
        ' template positions: obj must be the GetTXObj template, whose entries 3 and 5 are the two
        ' 100-long ends of the wide bar, (200,100)-(200,200) and (-100,200)-(-100,100).
        If obj Is Nothing Or SrcObj Is Nothing Then Return False
        If obj.data.Count <> SrcObj.data.Count Then Return False   '图形类型数量是否一样
        Dim objlinecount, objarccount As Integer '压力管一般情况都是union的直线弧线相间组合，后续将弧线分开，只分析直线部分。本组件认为图形为多边形或直线封闭组成
        Dim SrcObjlinecount, SrcObjarccount As Integer
        objlinecount = 0 : objarccount = 0 : SrcObjlinecount = 0 : SrcObjarccount = 0
        For i = 1 To obj.data.Count
            If TypeOf obj.data(i) Is PolyLineBlock Then
                objlinecount += 1
            Else
                objarccount += 1
            End If
        Next
        For i = 1 To SrcObj.data.Count
            If TypeOf SrcObj.data(i) Is PolyLineBlock Then
                SrcObjlinecount += 1
            Else
                SrcObjarccount += 1
            End If
        Next
        If objlinecount <> SrcObjlinecount Or objarccount <> SrcObjarccount Then Return False  '线数量、弧数量是否一样
        '分析直线部分，方向是相同的，只要分析起始点与方向即可
        Dim objps(), srcobjps() As PointDouble
        objps = Nothing : srcobjps = Nothing
        ComponentMath.GetUnionOrderPS(obj, objps) '获取有序点集
        ComponentMath.GetUnionOrderPS(SrcObj, srcobjps)

        If objps Is Nothing OrElse objps.Length < 2 Then
            Return False
        End If
        If srcobjps Is Nothing OrElse srcobjps.Length < 2 Then
            Return False
        End If
        If objps.Length <> srcobjps.Length Then Return False
        Dim pipesInfo(objps.Length - 2), SrcpipesInfo(srcobjps.Length - 2), SrcpipesInfo1(srcobjps.Length - 2), SrcpipesInfo3(srcobjps.Length - 2) As GraphyInfo  '以第一位序号做起始点
        For index = 2 To objps.Length - 1
            pipesInfo(index - 1).Len = ComponentMath.CalcDistance(objps(index), objps(index - 1))
            pipesInfo(index - 1).Ang = ComponentMath.GetTowLinesAngle(objps(index), objps(index - 2), objps(index - 1))
            pipesInfo(index - 1).pt1 = objps(index)
            pipesInfo(index - 1).pt2 = objps(index - 1)
        Next
        pipesInfo(0).Len = ComponentMath.CalcDistance(objps(1), objps(0))
        pipesInfo(0).Ang = ComponentMath.GetTowLinesAngle(objps(1), objps(objps.Length - 2), objps(0))
        pipesInfo(0).pt1 = objps(1)
        pipesInfo(0).pt2 = objps(0)

        For index = 2 To srcobjps.Length - 1
            SrcpipesInfo(index - 1).Len = ComponentMath.CalcDistance(srcobjps(index), srcobjps(index - 1))
            SrcpipesInfo(index - 1).Ang = ComponentMath.GetTowLinesAngle(srcobjps(index), srcobjps(index - 2), srcobjps(index - 1))
            SrcpipesInfo(index - 1).pt1 = srcobjps(index)
            SrcpipesInfo(index - 1).pt2 = srcobjps(index - 1)
        Next
        SrcpipesInfo(0).Len = ComponentMath.CalcDistance(srcobjps(1), srcobjps(0))
        SrcpipesInfo(0).Ang = ComponentMath.GetTowLinesAngle(srcobjps(1), srcobjps(srcobjps.Length - 2), srcobjps(0))
        SrcpipesInfo(0).pt1 = srcobjps(1)
        SrcpipesInfo(0).pt2 = srcobjps(0)

        For index = 2 To srcobjps.Length - 1
            SrcpipesInfo1(index - 1).Len = ComponentMath.CalcDistance(srcobjps(index), srcobjps(index - 1))   '反向
            If index = srcobjps.Length - 1 Then
                SrcpipesInfo1(index - 1).Ang = ComponentMath.GetTowLinesAngle(srcobjps(index - 1), srcobjps(1), srcobjps(index))
            Else
                SrcpipesInfo1(index - 1).Ang = ComponentMath.GetTowLinesAngle(srcobjps(index - 1), srcobjps(index + 1), srcobjps(index))
            End If
            SrcpipesInfo1(index - 1).pt1 = srcobjps(index)
            SrcpipesInfo1(index - 1).pt2 = srcobjps(index - 1)
        Next
        SrcpipesInfo1(0).Len = ComponentMath.CalcDistance(srcobjps(1), srcobjps(0))  '为第一位数字 包含最后一位
        SrcpipesInfo1(0).Ang = ComponentMath.GetTowLinesAngle(srcobjps(0), srcobjps(2), srcobjps(1))
        SrcpipesInfo1(0).pt1 = srcobjps(1)
        SrcpipesInfo1(0).pt2 = srcobjps(0)

        '反向信息
        For m = 0 To SrcpipesInfo1.Length - 1
            SrcpipesInfo3(SrcpipesInfo1.Length - m - 1) = SrcpipesInfo1(m)
        Next
        ' l1 and l2 hold SrcObj's lengths paired with template entries 3 and 5; they are set while
        ' the match loops run and read only once a full match is found.
        Dim l1, l2 As Double '两个角度夹角宽度
        l1 = 0 : l2 = 0
        '判断是否同向
        For m = 0 To pipesInfo.Length - 1
            If ComponentMath.IsSameAngle1(pipesInfo(m).Ang, SrcpipesInfo(0).Ang) Then   '同向
                Dim i, j As Integer
                j = 0
                For i = m To pipesInfo.Length - 1 '正向匹配
                    If ComponentMath.IsSameAngle1(pipesInfo(i).Ang, SrcpipesInfo(i - m).Ang) Then
                        ' i indexes the template, so i = 3 and i = 5 always mean the same template
                        ' edges whatever the shift m; the length stored is SrcObj's edge paired
                        ' with that template edge.
                        If i = 3 Then
                            l1 = SrcpipesInfo(i - m).Len
                        ElseIf i = 5 Then
                            l2 = SrcpipesInfo(i - m).Len
                        End If

                    Else
                        Exit For
                    End If
                Next
                If i = pipesInfo.Length Then '正向匹配
                    For j = 0 To m - 1
                        ' The wrap-around part can also reach template entries 3 and 5 when m is
                        ' larger than them, so the same positions are recorded here.
                        If ComponentMath.IsSameAngle1(pipesInfo(j).Ang, SrcpipesInfo(SrcpipesInfo.Length - m + j).Ang) Then  '反向匹配
                            If j = 3 Then
                                l1 = SrcpipesInfo(SrcpipesInfo.Length - m + j).Len
                            ElseIf j = 5 Then
                                l2 = SrcpipesInfo(SrcpipesInfo.Length - m + j).Len
                            End If

                        Else
                            Exit For
                        End If
                    Next
                    If j = m Then                       '匹配成功

                        ' A full angle match is accepted only if the two paired lengths differ by
                        ' less than 0.1, so the candidate's bar ends must be equal; otherwise the
                        ' search goes on to the next shift and then to the backward walk.
                        If Math.Abs(l1 - l2) < 0.1 Then Return True '返回
                    Else
                        Continue For
                    End If

                End If
            Else

            End If

        Next
        For m = 0 To pipesInfo.Length - 1
            If ComponentMath.IsSameAngle1(pipesInfo(m).Ang, SrcpipesInfo3(0).Ang) Then   '同向
                Dim i, j As Integer
                j = 0
                For i = m To pipesInfo.Length - 1 '正向匹配
                    If ComponentMath.IsSameAngle1(pipesInfo(i).Ang, SrcpipesInfo3(i - m).Ang) Then
                        If i = 3 Then
                            l1 = SrcpipesInfo3(i - m).Len
                        ElseIf i = 5 Then
                            l2 = SrcpipesInfo3(i - m).Len
                        End If
                    Else
                        Exit For
                    End If
                Next
                If i = pipesInfo.Length Then '正向匹配
                    For j = 0 To m - 1
                        If ComponentMath.IsSameAngle1(pipesInfo(j).Ang, SrcpipesInfo3(SrcpipesInfo3.Length - m + j).Ang) Then  '反向匹配
                            If j = 3 Then
                                l1 = SrcpipesInfo3(SrcpipesInfo3.Length - m + j).Len
                            ElseIf j = 5 Then
                                l2 = SrcpipesInfo3(SrcpipesInfo3.Length - m + j).Len
                            End If
                        Else
                            Exit For
                        End If
                    Next
                    If j = m Then                       '匹配成功

                        If Math.Abs(l1 - l2) < 0.1 Then Return True '返回
                    Else
                        Continue For
                    End If

                End If
            Else

            End If

        Next
        Return False
    End Function
    '判断塑钢支撑
    Public Shared Function IsSameAreasSXGraphy(ByVal obj As UnionBlock, ByVal SrcObj As UnionBlock) As Boolean
        ' Same structure as IsSameAreaTXGraphy with the GetSZXObj cross as obj. Template entries 0
        ' and 6 are the bottom and top arm ends, (0,0)-(100,0) and (100,300)-(0,300); entries 3
        ' and 9 are the right and left arm ends, (200,100)-(200,200) and (-100,200)-(-100,100).
        If obj Is Nothing Or SrcObj Is Nothing Then Return False
        If obj.data.Count <> SrcObj.data.Count Then Return False   '图形类型数量是否一样
        Dim objlinecount, objarccount As Integer '压力管一般情况都是union的直线弧线相间组合，后续将弧线分开，只分析直线部分。本组件认为图形为多边形或直线封闭组成
        Dim SrcObjlinecount, SrcObjarccount As Integer
        objlinecount = 0 : objarccount = 0 : SrcObjlinecount = 0 : SrcObjarccount = 0
        For i = 1 To obj.data.Count
            If TypeOf obj.data(i) Is PolyLineBlock Then
                objlinecount += 1
            Else
                objarccount += 1
            End If
        Next
        For i = 1 To SrcObj.data.Count
            If TypeOf SrcObj.data(i) Is PolyLineBlock Then
                SrcObjlinecount += 1
            Else
                SrcObjarccount += 1
            End If
        Next
        If objlinecount <> SrcObjlinecount Or objarccount <> SrcObjarccount Then Return False  '线数量、弧数量是否一样
        '分析直线部分，方向是相同的，只要分析起始点与方向即可
        Dim objps(), srcobjps() As PointDouble
        objps = Nothing : srcobjps = Nothing
        ComponentMath.GetUnionOrderPS(obj, objps) '获取有序点集
        ComponentMath.GetUnionOrderPS(SrcObj, srcobjps)

        If objps Is Nothing OrElse objps.Length < 2 Then
            Return False
        End If
        If srcobjps Is Nothing OrElse srcobjps.Length < 2 Then
            Return False
        End If
        If objps.Length <> srcobjps.Length Then Return False
        Dim pipesInfo(objps.Length - 2), SrcpipesInfo(srcobjps.Length - 2), SrcpipesInfo1(srcobjps.Length - 2), SrcpipesInfo3(srcobjps.Length - 2) As GraphyInfo  '以第一位序号做起始点
        For index = 2 To objps.Length - 1
            pipesInfo(index - 1).Len = ComponentMath.CalcDistance(objps(index), objps(index - 1))
            pipesInfo(index - 1).Ang = ComponentMath.GetTowLinesAngle(objps(index), objps(index - 2), objps(index - 1))
            pipesInfo(index - 1).pt1 = objps(index)
            pipesInfo(index - 1).pt2 = objps(index - 1)
        Next
        pipesInfo(0).Len = ComponentMath.CalcDistance(objps(1), objps(0))
        pipesInfo(0).Ang = ComponentMath.GetTowLinesAngle(objps(1), objps(objps.Length - 2), objps(0))
        pipesInfo(0).pt1 = objps(1)
        pipesInfo(0).pt2 = objps(0)

        For index = 2 To srcobjps.Length - 1
            SrcpipesInfo(index - 1).Len = ComponentMath.CalcDistance(srcobjps(index), srcobjps(index - 1))
            SrcpipesInfo(index - 1).Ang = ComponentMath.GetTowLinesAngle(srcobjps(index), srcobjps(index - 2), srcobjps(index - 1))
            SrcpipesInfo(index - 1).pt1 = srcobjps(index)
            SrcpipesInfo(index - 1).pt2 = srcobjps(index - 1)
        Next
        SrcpipesInfo(0).Len = ComponentMath.CalcDistance(srcobjps(1), srcobjps(0))
        SrcpipesInfo(0).Ang = ComponentMath.GetTowLinesAngle(srcobjps(1), srcobjps(srcobjps.Length - 2), srcobjps(0))
        SrcpipesInfo(0).pt1 = srcobjps(1)
        SrcpipesInfo(0).pt2 = srcobjps(0)

        For index = 2 To srcobjps.Length - 1
            SrcpipesInfo1(index - 1).Len = ComponentMath.CalcDistance(srcobjps(index), srcobjps(index - 1))   '反向
            If index = srcobjps.Length - 1 Then
                SrcpipesInfo1(index - 1).Ang = ComponentMath.GetTowLinesAngle(srcobjps(index - 1), srcobjps(1), srcobjps(index))
            Else
                SrcpipesInfo1(index - 1).Ang = ComponentMath.GetTowLinesAngle(srcobjps(index - 1), srcobjps(index + 1), srcobjps(index))
            End If
            SrcpipesInfo1(index - 1).pt1 = srcobjps(index)
            SrcpipesInfo1(index - 1).pt2 = srcobjps(index - 1)
        Next
        SrcpipesInfo1(0).Len = ComponentMath.CalcDistance(srcobjps(1), srcobjps(0))  '为第一位数字 包含最后一位
        SrcpipesInfo1(0).Ang = ComponentMath.GetTowLinesAngle(srcobjps(0), srcobjps(2), srcobjps(1))
        SrcpipesInfo1(0).pt1 = srcobjps(1)
        SrcpipesInfo1(0).pt2 = srcobjps(0)

        '反向信息
        For m = 0 To SrcpipesInfo1.Length - 1
            SrcpipesInfo3(SrcpipesInfo1.Length - m - 1) = SrcpipesInfo1(m)
        Next
        Dim l1, l2, l3, l4 As Double '两个角度夹角宽度
        l1 = 0 : l2 = 0 : l3 = 0 : l4 = 0
        '判断是否同向
        For m = 0 To pipesInfo.Length - 1
            If ComponentMath.IsSameAngle1(pipesInfo(m).Ang, SrcpipesInfo(0).Ang) Then   '同向
                Dim i, j As Integer
                j = 0

                For i = m To pipesInfo.Length - 1 '正向匹配
                    If ComponentMath.IsSameAngle1(pipesInfo(i).Ang, SrcpipesInfo(i - m).Ang) Then
                        ' As in IsSameAreaTXGraphy, i is a template index, so each length recorded
                        ' is SrcObj's edge paired with template entry 0, 3, 6 or 9.
                        If i = 0 Then
                            l1 = SrcpipesInfo(i - m).Len
                        ElseIf i = 6 Then
                            l2 = SrcpipesInfo(i - m).Len
                        End If
                        If i = 3 Then
                            l3 = SrcpipesInfo(i - m).Len
                        ElseIf i = 9 Then
                            l4 = SrcpipesInfo(i - m).Len
                        End If
                    Else
                        Exit For
                    End If
                Next
                If i = pipesInfo.Length Then '正向匹配
                    For j = 0 To m - 1
                        If ComponentMath.IsSameAngle1(pipesInfo(j).Ang, SrcpipesInfo(SrcpipesInfo.Length - m + j).Ang) Then  '反向匹配
                            If j = 0 Then
                                l1 = SrcpipesInfo(SrcpipesInfo.Length - m + j).Len
                            ElseIf j = 6 Then
                                l2 = SrcpipesInfo(SrcpipesInfo.Length - m + j).Len
                            End If
                            If j = 3 Then
                                l3 = SrcpipesInfo(SrcpipesInfo.Length - m + j).Len
                            ElseIf j = 9 Then
                                l4 = SrcpipesInfo(SrcpipesInfo.Length - m + j).Len
                            End If
                        Else
                            Exit For
                        End If
                    Next
                    If j = m Then                       '匹配成功

                        ' Opposite arm ends must match in pairs within 0.1: a candidate whose
                        ' edges paired with entries 0, 3, 6, 9 measure 100, 120, 100, 120 passes,
                        ' since 0 and 6 agree and 3 and 9 agree.
                        If Math.Abs(l1 - l2) < 0.1 AndAlso Math.Abs(l3 - l4) < 0.1 Then Return True '返回 塑钢支撑填充
                    Else
                        Continue For
                    End If

                End If
            Else

            End If

        Next
        For m = 0 To pipesInfo.Length - 1
            If ComponentMath.IsSameAngle1(pipesInfo(m).Ang, SrcpipesInfo3(0).Ang) Then   '同向
                Dim i, j As Integer
                j = 0
                For i = m To pipesInfo.Length - 1 '正向匹配
                    If ComponentMath.IsSameAngle1(pipesInfo(i).Ang, SrcpipesInfo3(i - m).Ang) Then
                        If i = 0 Then
                            l1 = SrcpipesInfo3(i - m).Len
                        ElseIf i = 6 Then
                            l2 = SrcpipesInfo3(i - m).Len
                        End If
                        If i = 3 Then
                            l3 = SrcpipesInfo3(i - m).Len
                        ElseIf i = 9 Then
                            l4 = SrcpipesInfo3(i - m).Len
                        End If
                    Else
                        Exit For
                    End If
                Next
                If i = pipesInfo.Length Then '正向匹配
                    For j = 0 To m - 1
                        If ComponentMath.IsSameAngle1(pipesInfo(j).Ang, SrcpipesInfo3(SrcpipesInfo3.Length - m + j).Ang) Then  '反向匹配
                            If j = 0 Then
                                l1 = SrcpipesInfo3(SrcpipesInfo3.Length - m + j).Len
                            ElseIf j = 6 Then
                                l2 = SrcpipesInfo3(SrcpipesInfo3.Length - m + j).Len
                            End If
                            If j = 3 Then
                                l3 = SrcpipesInfo3(SrcpipesInfo3.Length - m + j).Len
                            ElseIf j = 9 Then
                                l4 = SrcpipesInfo3(SrcpipesInfo3.Length - m + j).Len
                            End If
                        Else
                            Exit For
                        End If
                    Next
                    If j = m Then                       '匹配成功

                        If Math.Abs(l1 - l2) < 0.1 AndAlso Math.Abs(l3 - l4) < 0.1 Then Return True '返回
                    Else
                        Continue For
                    End If

                End If
            Else

            End If

        Next
        Return False
    End Function

    '返回镜像对象 进行JX转换 依据定位属性点
    Public Shared Function GetMirrorObj(ByVal obj As GraphicsBlock, ByVal jxangle As Double) As GraphicsBlock
        ' Passes the points of obj through ComponentMath.GetJXPt with an axis line through the
        ' centre of obj's bounding box at direction jxangle. Only polylines and unions are
        ' handled; any other type returns Nothing.
        Dim NewPt = ComponentMath.GetOriginPtByMbr(obj.DblMbr)  '依据定位属性
        Dim tmpMirrorobj As GraphicsBlock = Nothing
        ' pt2 only fixes the axis direction; the length 100 has no other effect, since any second
        ' point on the same line gives the same axis.
        Dim pt2 = ComponentMath.GetExtendPt(NewPt, jxangle, 100)
        If TypeOf obj Is PolyLineBlock Then
            ' ps is a copy of the polyline's array, so the input polyline's points are left as
            ' they were.
            Dim ps() = CType(CType(obj, PolyLineBlock).ps.Clone(), PointDouble())
            For index = 0 To ps.Length - 1
                ps(index) = ComponentMath.GetJXPt(NewPt, pt2, ps(index))
            Next
            tmpMirrorobj = LayerObjectClass.ConstructGraphy(ps)
        ElseIf TypeOf obj Is UnionBlock Then
            Dim polycol As New Collection
            ' Each union member is reduced to its begin and end points, so an arc member comes
            ' back as a straight two-point line.
            Dim polys(CType(obj, UnionBlock).data.Count - 1) As PolyLineBlock
            For index = 1 To CType(obj, UnionBlock).data.Count
                Dim tmpobj As GraphicsBlock = CType(obj, UnionBlock).data(index)
                Dim sttpt, endpt As New PointDouble
                tmpobj.GetBegEndPoint(sttpt, endpt)
                sttpt = ComponentMath.GetJXPt(NewPt, pt2, sttpt)
                endpt = ComponentMath.GetJXPt(NewPt, pt2, endpt)
                polys(index - 1) = LayerObjectClass.ConstructGraphy(sttpt, endpt)
            Next
            ' The mapped two-point lines are assembled into one new graphic by LayerObjectClass,
            ' in the same member order as obj.
            tmpMirrorobj = LayerObjectClass.ConstructGraphy(polys, Nothing)
        End If
        Return tmpMirrorobj

    End Function
    '经向
    Private Shared Function GetJXObj() As GraphicsBlock
        ' Closed 100 by 100 square in the order (0,0), (100,0), (100,100), (0,100), with the first
        ' point repeated at the end; each consecutive pair becomes one union member, four in all.
        Dim jxpts(4) As PointDouble
        jxpts(0) = New PointDouble(0, 0)
        jxpts(1) = New PointDouble(100, 0)
        jxpts(2) = New PointDouble(100, 100)
        jxpts(3) = New PointDouble(0, 100)
        jxpts(4) = New PointDouble(0, 0)
        Dim unionobj As New UnionBlock
        For i = 0 To jxpts.Length - 2
            Dim PolylineObj As New PolyLineBlock
            Dim linpts(1) As PointDouble
            linpts(0) = jxpts(i)
            linpts(1) = jxpts(i + 1)
            PolylineObj.ps = linpts
            unionobj.data.Add(PolylineObj)
        Next
        ' SetDblMbr fills the union's DblMbr from the template points.
        LayerObjectClass.SetDblMbr(jxpts, unionobj.DblMbr)    '设置union的定位
        Return unionobj
    End Function
    '探杖类
    Private Shared Function GetTXObj() As GraphicsBlock
        ' Edge entries 3 and 5 of this ring are the ones IsSameAreaTXGraphy reads lengths for;
        ' reordering these points would move those positions to other edges.
        Dim jxpts(8) As PointDouble
        jxpts(0) = New PointDouble(0, 0)
        jxpts(1) = New PointDouble(100, 0)
        jxpts(2) = New PointDouble(100, 100)
        jxpts(3) = New PointDouble(200, 100)
        jxpts(4) = New PointDouble(200, 200)
        jxpts(5) = New PointDouble(-100, 200)
        jxpts(6) = New PointDouble(-100, 100)
        jxpts(7) = New PointDouble(0, 100)
        jxpts(8) = New PointDouble(0, 0)
        Dim unionobj As New UnionBlock
        For i = 0 To jxpts.Length - 2
            Dim PolylineObj As New PolyLineBlock
            Dim linpts(1) As PointDouble
            linpts(0) = jxpts(i)
            linpts(1) = jxpts(i + 1)
            PolylineObj.ps = linpts
            unionobj.data.Add(PolylineObj)
        Next
        LayerObjectClass.SetDblMbr(jxpts, unionobj.DblMbr)    '设置union的定位
        Return unionobj
    End Function
    '塑钢支撑
    Private Shared Function GetSZXObj() As GraphicsBlock
        ' Twelve-edge closed cross: a 100-wide vertical bar from y = 0 to 300 and a 300-wide
        ' horizontal bar from y = 100 to 200. IsSameAreasSXGraphy and IsSZX1 depend on this exact
        ' point order.
        Dim jxpts(12) As PointDouble
        jxpts(0) = New PointDouble(0, 0)
        jxpts(1) = New PointDouble(100, 0)
        jxpts(2) = New PointDouble(100, 100)
        jxpts(3) = New PointDouble(200, 100)
        jxpts(4) = New PointDouble(200, 200)
        jxpts(5) = New PointDouble(100, 200)
        jxpts(6) = New PointDouble(100, 300)
        jxpts(7) = New PointDouble(0, 300)
        jxpts(8) = New PointDouble(0, 200)
        jxpts(9) = New PointDouble(-100, 200)
        jxpts(10) = New PointDouble(-100, 100)
        jxpts(11) = New PointDouble(0, 100)
        jxpts(12) = New PointDouble(0, 0)
        Dim unionobj As New UnionBlock
        For i = 0 To jxpts.Length - 2
            Dim PolylineObj As New PolyLineBlock
            Dim linpts(1) As PointDouble
            linpts(0) = jxpts(i)
            linpts(1) = jxpts(i + 1)
            PolylineObj.ps = linpts
            unionobj.data.Add(PolylineObj)
        Next
        LayerObjectClass.SetDblMbr(jxpts, unionobj.DblMbr)    '设置union的定位
        Return unionobj
    End Function
    '电力廊道  与管道L是一样的，只是不按照图纸平铺，忽略
    Private Shared Function GetLXObj1() As GraphicsBlock
        ' Six-edge L: a 200 by 100 base with a 100 by 100 block on its left half, leaving the
        ' notch at the top right.
        Dim jxpts(6) As PointDouble
        jxpts(0) = New PointDouble(0, 0)
        jxpts(1) = New PointDouble(200, 0)
        jxpts(2) = New PointDouble(200, 100)
        jxpts(3) = New PointDouble(100, 100)
        jxpts(4) = New PointDouble(100, 200)
        jxpts(5) = New PointDouble(0, 200)
        jxpts(6) = New PointDouble(0, 0)

        Dim unionobj As New UnionBlock
        For i = 0 To jxpts.Length - 2
            Dim PolylineObj As New PolyLineBlock
            Dim linpts(1) As PointDouble
            linpts(0) = jxpts(i)
            linpts(1) = jxpts(i + 1)
            PolylineObj.ps = linpts
            unionobj.data.Add(PolylineObj)
        Next
        LayerObjectClass.SetDblMbr(jxpts, unionobj.DblMbr)    '设置union的定位
        Return unionobj

    End Function
    Private Shared Function GetLXObj2() As GraphicsBlock
        ' Reflection of GetLXObj1 across x = 100: the block sits on the right half, from x = 100
        ' to 200, and the notch is at the top left.
        Dim jxpts(6) As PointDouble
        jxpts(0) = New PointDouble(0, 0)
        jxpts(1) = New PointDouble(200, 0)
        jxpts(2) = New PointDouble(200, 200)
        jxpts(3) = New PointDouble(100, 200)
        jxpts(4) = New PointDouble(100, 100)
        jxpts(5) = New PointDouble(0, 100)
        jxpts(6) = New PointDouble(0, 0)

        Dim unionobj As New UnionBlock
        For i = 0 To jxpts.Length - 2
            Dim PolylineObj As New PolyLineBlock
            Dim linpts(1) As PointDouble
            linpts(0) = jxpts(i)
            linpts(1) = jxpts(i + 1)
            PolylineObj.ps = linpts
            unionobj.data.Add(PolylineObj)
        Next
        LayerObjectClass.SetDblMbr(jxpts, unionobj.DblMbr)    '设置union的定位
        Return unionobj
    End Function
End Class
