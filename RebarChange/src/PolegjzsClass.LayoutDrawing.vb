' Draws the body of a reinforcement layout and its annotation into the CAD document held in
' CadObj. DrawObj is the entry point. It initialises the layers and draws the middle part.
' DrawDQObj then adds the outline inset by bhcPly to layer fno+1. For non-circular shapes, DrawCC
' dimensions the first pen-3 object on that layer and writes labels, ticks and dimension lines to
' layer fno+6. IsHaveDraw keeps DrawDQObj from adding geometry already on layer fno+1, while
' GetCJPosttionByPt and GetLocationLeftAndRight are standalone queries used by other callers.
Imports CadLib
Imports GraphicsMathLib

Partial Public Class PolegjzsClass


    '//绘制圆筒的辅助线CC
    Private Sub DrawCC()
        ' Only the first pen-code-3 object on layer fno+1 is dimensioned, because the loop ends
        ' with Exit For; the local GraphyObj shadows the class field set in DrawObj. Each member's
        ' endpoints are projected onto a horizontal and a vertical baseline. Every gap between
        ' consecutive projected points becomes a caption, two end ticks and a line.
        Dim pcs() As Integer = Nothing
        Dim GraphyObj As GraphicsBlock

        CadObj.GetAllObjs(fno + 1, pcs)
        ' No objects on the layer means there is nothing to dimension.
        If pcs Is Nothing Then
            Exit Sub
        End If
        For Each pc In pcs
            GraphyObj = CadObj.GetObjValue(fno + 1, pc)
            If GraphyObj Is Nothing Then Continue For
            GetPolylineAndUnionBlock(GraphyObj)
            ' Only pen-3 objects reach the cast to UnionBlock below, so these must be union blocks
            ' at that point.
            If GraphyObj.PenCode <> 3 Then
                Continue For
            End If
            ' y0-y1 spans the box width 50 units below its bottom, and X0-X1 spans the box height
            ' 50 units right of its right edge. These baseline endpoints stay in each list, so the
            ' outer extremes are always part of the chain.
            Dim y0 As PointDouble = New PointDouble(GraphyObj.DblMbr.XMin, GraphyObj.DblMbr.YMin - 50)
            Dim y1 As PointDouble = New PointDouble(GraphyObj.DblMbr.XMax, GraphyObj.DblMbr.YMin - 50)
            Dim X0 As PointDouble = New PointDouble(GraphyObj.DblMbr.XMax + 50, GraphyObj.DblMbr.YMin)
            Dim X1 As PointDouble = New PointDouble(GraphyObj.DblMbr.XMax + 50, GraphyObj.DblMbr.YMax)
            Dim yPS() As PointDouble = Nothing
            ReDim yPS(1)
            yPS(0) = y0
            yPS(1) = y1
            Dim XPS() As PointDouble = Nothing
            ReDim XPS(1)
            XPS(0) = X0
            XPS(1) = X1
            ' UnionBlock.data is indexed from 1. Each member adds two points per list, so with n
            ' members yPS and XPS end with 2 + 2n points.
            For gi As Integer = 1 To CType(GraphyObj, UnionBlock).data.Count
                Dim zGraphyObj As GraphicsBlock = CType(GraphyObj, UnionBlock).data.Item(gi)
                Dim pt1 As PointDouble = Nothing
                Dim pt2 As PointDouble = Nothing
                zGraphyObj.GetBegEndPoint(pt1, pt2)
                '西东
                Dim ptMat As PointDouble = GraphicsMathLib.ComponentMath.NormalLineInterSect(pt1, y0, y1)
                Dim ptBottom As PointDouble = GraphicsMathLib.ComponentMath.NormalLineInterSect(pt2, y0, y1)
                ReDim Preserve yPS(yPS.Length + 1)
                yPS(yPS.Length - 2) = ptMat
                yPS(yPS.Length - 1) = ptBottom

                '北南
                ptMat = GraphicsMathLib.ComponentMath.NormalLineInterSect(pt1, X0, X1)
                ptBottom = GraphicsMathLib.ComponentMath.NormalLineInterSect(pt2, X0, X1)
                ReDim Preserve XPS(XPS.Length + 1)
                XPS(XPS.Length - 2) = ptMat
                XPS(XPS.Length - 1) = ptBottom
            Next
            '针筒同样长
            '西东
            Dim mbr1 As MBRDoubleVar = GraphyObj.DblMbr
            Dim cs1 As Double = 50
            Dim dMax1 As Double = mbr1.XMax - mbr1.XMin
            Dim dMax2 As Double = mbr1.YMax - mbr1.YMin
            ' The text size and offset stay at 50 unless the larger box side exceeds 1000; then
            ' they are one twelfth of it, e.g. a 2400-wide box gives 200. Such values are always
            ' above 83, so the later cs1 <> 50 tests mean exactly that the box is larger than
            ' 1000.
            If System.Math.Max(dMax1, dMax2) > 1000 Then cs1 = CInt(System.Math.Max(dMax1, dMax2) / 12)
            ' The loop below measures consecutive entries, so the order OrderLineArc leaves in yPS
            ' decides which point pairs are dimensioned.
            GraphicsMathLib.ComponentMath.OrderLineArc(yPS, New PolyLineBlock())
            For T1 As Integer = 0 To yPS.Length - 2
                Dim xbpt As PointDouble = yPS(T1)
                Dim xept As PointDouble = yPS(T1 + 1)
                ' Coincident projections, from shared vertices or members perpendicular to the
                ' baseline, would give zero-length dimensions and are skipped.
                If GraphicsMathLib.ComponentMath.IsSamePoint(xbpt, xept) Then
                    Continue For
                End If
                Dim rec As GraphyRec = New GraphyRec()
                ' The caption is the distance measured before any offset, converted with CInt.
                ' rec.fid is drawn now so the label gets its own id.
                rec.caption = CInt(OrderClass.CalcDistance(xbpt, xept)).ToString()
                rec.fid = GetNextLayerId()
                ' For large boxes the label is moved cs1/2 along angle 270 and the line a further
                ' cs1/2, e.g. 100 and 200 for cs1 = 200. At cs1 = 50 both stay on the baseline.
                If cs1 <> 50 Then
                    xbpt = GraphicsMathLib.ComponentMath.GetExtendPt(xbpt, 270, cs1 / 2)
                    xept = GraphicsMathLib.ComponentMath.GetExtendPt(xept, 270, cs1 / 2)
                End If
                AddLineFont(fno + 6, rec, CadObj, xbpt, xept, 0, 2, cs1)
                If cs1 <> 50 Then
                    xbpt = GraphicsMathLib.ComponentMath.GetExtendPt(xbpt, 270, cs1 / 2)
                    xept = GraphicsMathLib.ComponentMath.GetExtendPt(xept, 270, cs1 / 2)
                End If
                ' Each end tick runs 15 units along 90 and 15 along 270 from the endpoint, 30 in
                ' total, across the horizontal dimension line.
                Dim bptS As PointDouble = GraphicsMathLib.ComponentMath.GetExtendPt(xbpt, 90, 15)
                Dim bpte As PointDouble = GraphicsMathLib.ComponentMath.GetExtendPt(xbpt, 270, 15)
                Dim CGy1 As GraphicsBlock = LayerObjectClass.ConstructGraphy(bptS, bpte)
                CGy1.PenCode = 1
                ' The same rec serves the two tick appends and the line append, so a fresh fid is
                ' drawn before each one to keep ids distinct.
                rec.fid = GetNextLayerId()
                CadObj.AppendObject(fno + 6, CGy1, rec)
                Dim CGy1j As GraphicsBlock = CadObj.GetObjValue(fno + 6, rec.fid)
                bptS = GraphicsMathLib.ComponentMath.GetExtendPt(xept, 90, 15)
                bpte = GraphicsMathLib.ComponentMath.GetExtendPt(xept, 270, 15)
                CGy1 = LayerObjectClass.ConstructGraphy(bptS, bpte)
                CGy1.PenCode = 1
                rec.fid = GetNextLayerId()
                CadObj.AppendObject(fno + 6, CGy1, rec)
                CGy1 = LayerObjectClass.ConstructGraphy(xbpt, xept)
                CGy1.PenCode = 1
                rec.fid = GetNextLayerId()
                CadObj.AppendObject(fno + 6, CGy1, rec)
            Next
            '南北
            GraphicsMathLib.ComponentMath.OrderLineArc(XPS, New PolyLineBlock())
            ' This repeats the procedure for the vertical baseline, with offsets along angle 0 and
            ' ticks along 0 and 180, across the vertical line.
            For T1 As Integer = 0 To XPS.Length - 2
                Dim xbpt As PointDouble = XPS(T1)
                Dim xept As PointDouble = XPS(T1 + 1)
                If GraphicsMathLib.ComponentMath.IsSamePoint(xbpt, xept) Then
                    Continue For
                End If
                Dim rec As GraphyRec = New GraphyRec()
                rec.caption = CInt(OrderClass.CalcDistance(xbpt, xept)).ToString()
                rec.fid = GetNextLayerId()
                If cs1 <> 50 Then
                    xbpt = GraphicsMathLib.ComponentMath.GetExtendPt(xbpt, 0, cs1 / 2)
                    xept = GraphicsMathLib.ComponentMath.GetExtendPt(xept, 0, cs1 / 2)
                End If
                AddLineFont(fno + 6, rec, CadObj, xbpt, xept, 0, 2, cs1)
                If cs1 <> 50 Then
                    xbpt = GraphicsMathLib.ComponentMath.GetExtendPt(xbpt, 0, cs1 / 2)
                    xept = GraphicsMathLib.ComponentMath.GetExtendPt(xept, 0, cs1 / 2)
                End If
                Dim bptS As PointDouble = GraphicsMathLib.ComponentMath.GetExtendPt(xbpt, 0, 15)
                Dim bpte As PointDouble = GraphicsMathLib.ComponentMath.GetExtendPt(xbpt, 180, 15)
                Dim CGy1 As GraphicsBlock = LayerObjectClass.ConstructGraphy(bptS, bpte)
                CGy1.PenCode = 1
                rec.fid = GetNextLayerId()
                CadObj.AppendObject(fno + 6, CGy1, rec)
                Dim CGy1j As GraphicsBlock = CadObj.GetObjValue(fno + 6, rec.fid)
                bptS = GraphicsMathLib.ComponentMath.GetExtendPt(xept, 0, 15)
                bpte = GraphicsMathLib.ComponentMath.GetExtendPt(xept, 180, 15)
                CGy1 = LayerObjectClass.ConstructGraphy(bptS, bpte)
                CGy1.PenCode = 1
                rec.fid = GetNextLayerId()
                CadObj.AppendObject(fno + 6, CGy1, rec)
                CGy1 = LayerObjectClass.ConstructGraphy(xbpt, xept)
                CGy1.PenCode = 1
                rec.fid = GetNextLayerId()
                CadObj.AppendObject(fno + 6, CGy1, rec)
            Next
            ' Stops after the first pen-3 object has been dimensioned.
            Exit For
        Next
    End Sub

    '标注折线的的
    Private Sub AddLineFont(fno As Integer, rec As GraphyRec, targetCad As CadCore, pt1 As PointDouble, pt2 As PointDouble, width As Integer, pencode As Integer, textSize As Double)
        ' Builds a text block with rec's caption, the given pen and the text size converted with
        ' CInt, and CalcLabPos places it relative to pt1-pt2 using width + 18. The fno parameter
        ' shadows the class field, so callers pass the absolute layer, as in DrawCC's fno + 6.
        Dim labGraphy As TextObjectBlock = New TextObjectBlock()
        labGraphy.PenCode = pencode
        labGraphy.TextStr = rec.caption
        labGraphy.TextSize = CInt(textSize)
        CalcLabPos(labGraphy, pt1, pt2, width + 18)
        targetCad.AppendObject(fno, labGraphy, rec)
    End Sub

    ''' <summary>
    ''' Returns True when obj still needs drawing, i.e. no object on layer fno+1 inside obj's
    ''' bounding box matches it per IsSameGraphy. It returns False at the first match, and callers
    ''' skip obj on False.
    ''' </summary>
    Private Function IsHaveDraw(obj As GraphicsBlock) As Boolean
        Dim mbr As MBRVar = New MBRVar()
        LayerObjectClass.GetMbrValue(obj, mbr)
        Dim objFids() As Integer = Nothing
        LayerObjectClass.GetObjfidsBymbr(CadObj, mbr, fno + 1, objFids)
        ' An empty search result means the base layer holds nothing there, so obj is new.
        If objFids Is Nothing OrElse objFids.Length = 0 Then
            Return True '原始层不含有
        End If
        For Each oFid In objFids
            Dim [cObj] As GraphicsBlock = CadObj.GetObjValue(fno + 1, oFid)
            If LayerObjectClass.IsSameGraphy(obj, [cObj]) Then
                Return False
            End If
        Next
        Return True
    End Function


    '//绘制配筋图的主体
    ''' <summary>
    ''' obj：绘制的配筋方式,可以是空
    ''' </summary>
    ''' <param name="Obj"></param>
    ''' <remarks></remarks>
    Public Sub DrawObj(Obj As GraphicsBlock)
        ' A Nothing argument draws nothing and leaves the stored GraphyObj unchanged.
        If Obj Is Nothing Then Return
        ' This is kept in the class field because the DrawCC decision below tests it.
        GraphyObj = Obj

        InitLayer(CadObj)
        ' Order matters: DrawDQObj works from the outline DrawMidObj returns, and DrawCC runs last
        ' so it reads layer fno+1 after the earlier steps wrote to it.
        Dim Graphy1 As GraphicsBlock = DrawMidObj(Obj) '绘制中间部分,返回外包多段线
        DrawDQObj(Graphy1) '绘制对墙配筋
        If Not SameGraphyClass.IsYX(GraphyObj) Then DrawCC() '配筋方式不是圆形
    End Sub

    Private Sub DrawDQObj(Obj As GraphicsBlock)

        ' Appends the outline inset by bhcPly to layer fno+1, piece by piece, and skips pieces
        ' IsHaveDraw finds already there. A circular Obj becomes one 0-360 arc on the same centre,
        ' e.g. radius 500 with bhcPly 30 gives 470. Other shapes are offset by GetExtenGraphy and
        ' split into ObjBack by FGMinGraphy.
        If Obj Is Nothing Then Exit Sub
        ' One GraphyRec is shared by every append below, and its fid is renewed before each.
        Dim graphy As GraphyRec = New GraphyRec
        Dim extenGraphy As GraphicsBlock = Nothing
        Dim ObjBack As GraphicsBlock() = Nothing
        Dim Graphy1 As GraphicsBlock
        If SameGraphyClass.IsYX(Obj) Then
            ReDim ObjBack(0)
            Dim pt0 As PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(Obj.DblMbr)
            Dim r As Double = GraphicsMathLib.ComponentMath.GetRadiusByMbr(Obj.DblMbr) - bhcPly
            ObjBack(0) = LayerObjectClass.ConstructGraphy(pt0, r, 0, 360)
        Else
            LayerObjectClass.GetExtenGraphy(Obj, bhcPly, extenGraphy, True)
            OverlayClass.FGMinGraphy(CadObj, extenGraphy, Obj, ObjBack)
        End If

        '多段线
        Graphy1 = Nothing
        For Each Graphy1 In ObjBack
            If TypeOf Graphy1 Is PolyLineBlock Then '存在多段线
                ' A polyline is split into single segments so each is checked for duplicates and
                ' stored on its own; n vertices give n-1 segments.
                For T1 As Integer = 0 To DirectCast(Graphy1, PolyLineBlock).ps.Length - 2
                    Dim Graphy2 As GraphicsBlock = LayerObjectClass.ConstructGraphy(CType(Graphy1, PolyLineBlock).ps(T1), CType(Graphy1, PolyLineBlock).ps(T1 + 1))
                    If Not IsHaveDraw(Graphy2) Then
                        Continue For
                    End If
                    graphy.fid = GetNextLayerId()
                    CadObj.AppendObject(fno + 1, Graphy2, graphy)
                Next
            ElseIf TypeOf Graphy1 Is UnionBlock Then
                ' Union members are indexed from 1 and added individually.
                For gi As Integer = 1 To CType(Graphy1, UnionBlock).data.Count
                    Dim graphy2 As GraphicsBlock = CType(Graphy1, UnionBlock).data.Item(gi)
                    If Not IsHaveDraw(graphy2) Then
                        Continue For
                    End If
                    graphy.fid = GetNextLayerId()
                    CadObj.AppendObject(fno + 1, graphy2, graphy)
                Next
            ElseIf TypeOf Graphy1 Is ArcBlock Then '存在圆弧
                If Not IsHaveDraw(Graphy1) Then
                    Continue For
                End If
                ' A full-circle arc is stored as an ellipse block rebuilt from its centre and
                ' radius, while partial arcs are stored unchanged.
                If SameGraphyClass.IsYX(Graphy1) Then
                    Dim pt0 As PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(Graphy1.DblMbr)
                    Dim r As Double = GraphicsMathLib.ComponentMath.GetRadiusByMbr(Graphy1.DblMbr)
                    Dim EllipseGraphy As EllipseBlock = CType(LayerObjectClass.ConstructGraphy(pt0, r), EllipseBlock)
                    graphy.fid = GetNextLayerId()
                    CadObj.AppendObject(fno + 1, EllipseGraphy, graphy)
                Else
                    graphy.fid = GetNextLayerId()
                    CadObj.AppendObject(fno + 1, Graphy1, graphy)
                End If
            End If
        Next

    End Sub

    ''//获取离点pt最近的cj线的位置
    ''' <summary>
    ''' 获取离点pt最近的cj线的位置,line1为返回直线fid
    ''' </summary>
    ''' <param name="pt"></param>
    ''' <param name="line1"></param>
    ''' <param name="dfb1">pt到直线的百分比</param>
    ''' <remarks></remarks>
    Public Sub GetCJPosttionByPt(pt As PointDouble, ByRef line1 As Integer, ByRef dfb1 As Double)
        ' Searches layer fno+1 in a square of half-width 3*cjR around pt, then 5*cjR if that found
        ' nothing or only one id. The nearest pen-1 line overlapping the last searched square
        ' gives line1, its fid, and dfb1, pt's projected position along it from 0 to 1. If nothing
        ' qualifies, both ByRef outputs keep the caller's values.
        Dim cjL(1) As PointDouble
        Dim dfb2 As Double = 0
        Dim str1 As String = ""
        Dim mbr1 As MBRDoubleVar = New MBRDoubleVar

        ' The box corners are rounded with CInt because GetLayerObj takes integer coordinates.
        mbr1.XMin = CInt(pt.X - cjR * 3)
        mbr1.YMin = CInt(pt.Y - cjR * 3)
        mbr1.XMax = CInt(pt.X + cjR * 3)
        mbr1.YMax = CInt(pt.Y + cjR * 3)
        Dim lFids() As Integer = Nothing
        CadObj.GetLayerObj(fno + 1, CInt(mbr1.XMin), CInt(mbr1.YMin), CInt(mbr1.XMax), CInt(mbr1.YMax), lFids, True)

        If lFids Is Nothing OrElse lFids.Length = 1 Then
            mbr1.XMin = CInt(pt.X - cjR * 5)
            mbr1.YMin = CInt(pt.Y - cjR * 5)
            mbr1.XMax = CInt(pt.X + cjR * 5)
            mbr1.YMax = CInt(pt.Y + cjR * 5)
            CadObj.GetLayerObj(fno + 1, CInt(mbr1.XMin), CInt(mbr1.YMin), CInt(mbr1.XMax), CInt(mbr1.YMax), lFids, True)
        End If
        If lFids Is Nothing Then
            Exit Sub
        End If
        Dim minDis As Double = Double.MaxValue
        Dim minFid As Integer = -1
        For Each fid In lFids
            Dim cgy As GraphicsBlock = CadObj.GetObjValue(fno + 1, fid)
            ' The overlap test below uses mbr1, which is the widened box if the second search ran.
            If cgy.PenCode <> 1 Then
                Continue For
            End If
            If Not OverlayClass.IsLineOverMbr(cgy, mbr1) Then
                Continue For
            End If
            Dim bpt As PointDouble = Nothing
            Dim ept As PointDouble = Nothing
            cgy.GetBegEndPoint(bpt, ept)

            Dim dis1 As Double = GraphicsMathLib.ComponentMath.GetPtToLine(bpt, ept, pt)
            ' The strict < keeps the first of equally near lines in lFids order.
            If dis1 < minDis Then
                minDis = dis1
                minFid = fid
            End If
        Next

        If minFid = -1 Then
            Exit Sub
        End If
        str1 = minFid.ToString
        Dim cjGyp1 As GraphicsBlock = CadObj.GetObjValue(fno + 1, minFid)
        Dim bpt1 As PointDouble = Nothing
        Dim ept1 As PointDouble = Nothing
        cjGyp1.GetBegEndPoint(bpt1, ept1)
        ' The endpoints are ordered before measuring, so 0 and 1 refer to the ordered begin and
        ' end.
        Orderps(bpt1, ept1)
        Dim ptr As PointDouble = GraphicsMathLib.ComponentMath.NormalLineInterSect(pt, bpt1, ept1)
        Dim dis11 As Double = OrderClass.CalcDistance(bpt1, ptr)
        Dim dis22 As Double = OrderClass.CalcDistance(ept1, ptr)
        ' A projection within 3*cjR of an end snaps to it. The begin is tested first, so on a line
        ' shorter than 6*cjR a projection near both ends gives 0. E.g. with cjR 10, a projection
        ' 20 from the begin gives 0.
        If dis11 < 3 * cjR Then
            dfb2 = 0
            line1 = minFid
            dfb1 = dfb2
            Exit Sub
        ElseIf dis22 < 3 * cjR Then
            dfb2 = 1
            line1 = minFid
            dfb1 = dfb2
            Exit Sub
        End If
        Dim lineLength As Double = OrderClass.CalcDistance(bpt1, ept1)
        ' Otherwise the ratio is clamped: a projection past the end gives 1 and one before the
        ' begin gives 0. E.g. with length 1000 and the projection 250 from the begin, dfb1 is
        ' 0.25.
        If dis11 > lineLength Then
            dfb2 = 1
        ElseIf dis22 > lineLength Then
            dfb2 = 0
        Else
            dfb2 = dis11 / lineLength
        End If
        line1 = minFid
        dfb1 = dfb2
    End Sub
    ''//求X,Y为最大的右上点
    '规定北为Y,东为X
    ''' <summary>
    ''' 判定左下点与右上点,同时不能出现范围越界,主要是为weidu000横线服务的
    ''' return leftcurve,RightCurve
    ''' </summary>
    ''' <param name="bpt"></param>
    ''' <param name="ept"></param>
    ''' <param name="LeftCurve"></param>
    ''' <param name="RightCurve"></param>
    ''' <remarks></remarks>
    Public Sub GetLocationLeftAndRight(ByVal bpt As PointDouble, ByVal ept As PointDouble, ByRef LeftCurve As PointDouble, ByRef RightCurve As PointDouble)
        ' When the Y values differ by more than 1 the higher-Y point becomes RightCurve; otherwise
        ' the higher-X point does. Values are rounded to 5 decimals with a 0.00001 margin, so
        ' equal coordinates leave bpt as RightCurve. E.g. (0,10) and (500,2) give RightCurve
        ' (0,10), while (0,0) and (500,0.5) give (500,0.5).
        If Math.Abs(bpt.Y - ept.Y) > 1 Then
            If Math.Round(bpt.Y, 5) + 0.00001 < Math.Round(ept.Y, 5) Then
                RightCurve = ept
                LeftCurve = bpt
            Else
                RightCurve = bpt
                LeftCurve = ept
            End If

        ElseIf Math.Abs(bpt.Y - ept.Y) <= 1 AndAlso Math.Abs(bpt.Y - ept.Y) >= 0 Then '小于1mm
            If Math.Round(bpt.X, 5) + 0.00001 < Math.Round(ept.X, 5) Then
                RightCurve = ept
                LeftCurve = bpt
            Else
                RightCurve = bpt
                LeftCurve = ept
            End If

        Else
            ' This branch is reached only when the Y difference is NaN, since both tests above are
            ' then False; the points keep their given order.
            RightCurve = ept
            LeftCurve = bpt
        End If
    End Sub

End Class
