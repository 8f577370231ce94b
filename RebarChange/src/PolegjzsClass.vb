' Builds column rebar records from small marker objects drawn on a block of seven CAD layers. Init
' stores the settings, rebuilds the layers and sets fno, the base number that the other methods
' offset: markers are read from fno, bar lines from fno+1 and bar captions from fno+2. For each
' marker, the GetzjfidAnddfb overloads find the bar line it sits on and its fractional position
' along that line. The bar order comes from orderfidsCol, which is read here but never filled.
' OrderCjByLine groups those results per bar, and SaveIns turns the rows from Savegj_ins_gjzs_info
' into a ColumnRebarManage whose edge comes from GraphyObjToMxPolyline.
Option Strict Off
Option Explicit On
Imports System.Math
Imports MxDrawXLib
Imports CadLib
Imports GraphicsMathLib
Partial Public Class PolegjzsClass

    '处理的图纸是否是计量图
    Public IssPro As Boolean = False
    Public bhcPly As Double = 20  '板厚参数为默认20

    '传入的柱间主筋
    Public cjfids As New Microsoft.VisualBasic.Collection

    ''' <summary>
    ''' Drawing that every read and layer call goes through, so Init must run before any other
    ''' method.
    ''' </summary>
    Public CadObj As CadLib.CadCore
    '纵筋图层
    Public fno As Integer = 0


    ''' <summary>
    ''' Keyed by a bar-line fid as text. SetFidsSequence assigns the values to Integer variables and
    ''' OrderCjByLine returns them as the bar id, so the values must convert to whole numbers.
    ''' </summary>
    Public orderfidsCol As New Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Only item 1 is read, and only when orderfidsCol holds exactly one entry; it is then passed
    ''' to GetArcBfb.
    ''' </summary>
    Public orderidCol As New Microsoft.VisualBasic.Collection


    '柱钉半径
    Dim cjR As Double = 10
    ''' <summary>
    ''' Multiplied by 100000 in InitLayer1, so paper 1 gets layers 100080 to 100086.
    ''' </summary>
    Private curPaper As Integer = 1
    ''' <summary>
    ''' Base path for the layer files; AddLayer loads this path followed by the layer number and
    ''' ".xml".
    ''' </summary>
    Private cadfilepath As String = SysPath & "\cadImage\LayerConfig.ini"
    Dim layerNextId As Integer = 1

    Private GraphyObj As CadLib.GraphicsBlock
    '特殊情况 双筋上下两个钢筋信息标注在一起
    Dim isTwoBhcLength As Boolean = False
    Dim dfbList As New List(Of String)

    ''' <summary>
    ''' Order matters here. The layer reset inside InitLayer uses fno as it stood before this call.
    ''' Only afterwards is fno replaced by GetRealFno(1, 80), the base for every later offset (fno,
    ''' fno+1, fno+2).
    ''' </summary>
    Sub Init(ByRef cadObj As CadLib.CadCore, ByVal bhcPly As Double, ByVal cjr As Double, ByVal issPro As Boolean)
        Me.cjR = cjr
        Me.bhcPly = bhcPly
        Me.CadObj = cadObj
        Me.IssPro = issPro
        InitLayer(cadObj)
        fno = cadObj.GetRealFno(1, 80)
    End Sub
    Private Sub InitLayer(ByRef CadObj As CadLib.CadCore)
        ' fno has not yet been reassigned at this point, so with the field's default of 0 this
        ' clears layers 0 through 6.
        DeleteLayer(fno)
        InitLayer1(CadObj)
    End Sub
    ''' <summary>
    ''' Removes the seven consecutive layers starting at the given number, the same count as the
    ''' colour codes InitLayer1 creates.
    ''' </summary>
    Private Sub DeleteLayer(ByVal fno)
        CadObj.DeleteLayer(fno, True)
        CadObj.DeleteLayer(fno + 1, True)
        CadObj.DeleteLayer(fno + 2, True)
        CadObj.DeleteLayer(fno + 3, True)
        CadObj.DeleteLayer(fno + 4, True)
        CadObj.DeleteLayer(fno + 5, True)
        CadObj.DeleteLayer(fno + 6, True)
    End Sub

    '''初始化图层
    Private Sub InitLayer1(ByRef CadObj As CadLib.CadCore)
        ' For each code, the layer number is curPaper * 100000 + code, so code 84 on paper 1
        ' becomes layer 100084.
        Dim newfno As Integer, objLayer As New CadLib.GLayer, tmpColCodeArr() As Integer = {80, 81, 82, 83, 84, 85, 86}
        For Each colCode In tmpColCodeArr
            newfno = curPaper * 100000 + colCode
            CadObj.CreateLayerFile(cadfilepath, newfno)
            ' On the first layer that fails to load, a message is shown and the whole setup stops,
            ' so the codes after it get no layer.
            If Not CadObj.AddLayer(cadfilepath & newfno & ".xml", newfno, newfno, -1) Then
                MsgBox("初始化图层失败，请检查文件是否存在", MsgBoxStyle.Information)
                Exit Sub
            End If
            ' One GLayer instance is reused for all seven layers; its three flags are set again on
            ' every pass before SetLayerInfo copies them.
            objLayer.Selected = True
            objLayer.UseLayerStyle = False
            ' Codes 86, 81 and 84 get their own four colour entries. Code 80 gets six, and any
            ' other code gets the default four.
            If colCode = 86 Then  '基准梁
                CadObj.AddLayerColor(newfno, 0, 255, 255, 255, LinetypeGenerationEnum.lx_defalut)
                CadObj.AddLayerColor(newfno, 0, 0, 255, 0, LinetypeGenerationEnum.lx_defalut)
                CadObj.AddLayerColor(newfno, 0, 255, 255, 255, LinetypeGenerationEnum.lx_defalut)
                CadObj.AddLayerColor(newfno, 0, 0, 255, 0, LinetypeGenerationEnum.lx_defalut)
            ElseIf colCode = 81 Then   '纵筋中方框
                CadObj.AddLayerColor(newfno, 0, 214, 214, 214, LinetypeGenerationEnum.lx_defalut)
                CadObj.AddLayerColor(newfno, 0, 0, 0, 255, LinetypeGenerationEnum.lx_defalut)
                CadObj.AddLayerColor(newfno, 0, 0, 255, 255, LinetypeGenerationEnum.lx_defalut)
                CadObj.AddLayerColor(newfno, 0, 0, 0, 255, LinetypeGenerationEnum.lx_defalut)
            ElseIf colCode = 84 Then   '竖钉
                CadObj.AddLayerColor(newfno, 0, 255, 255, 0, LinetypeGenerationEnum.lx_defalut)
                CadObj.AddLayerColor(newfno, 0, 255, 0, 0, LinetypeGenerationEnum.lx_defalut)
                CadObj.AddLayerColor(newfno, 0, 255, 255, 0, LinetypeGenerationEnum.lx_defalut)
                CadObj.AddLayerColor(newfno, 0, 0, 255, 0, LinetypeGenerationEnum.lx_defalut)

            ElseIf colCode = 80 Then   '通长筋
                CadObj.AddLayerColor(newfno, 0, 255, 255, 0, LinetypeGenerationEnum.lx_defalut)
                CadObj.AddLayerColor(newfno, 0, 0, 255, 0, LinetypeGenerationEnum.lx_defalut)
                CadObj.AddLayerColor(newfno, 0, 255, 255, 0, LinetypeGenerationEnum.lx_defalut)
                CadObj.AddLayerColor(newfno, 0, 0, 255, 0, LinetypeGenerationEnum.lx_defalut)
                CadObj.AddLayerColor(newfno, 0, 255, 255, 0, LinetypeGenerationEnum.lx_defalut)
                CadObj.AddLayerColor(newfno, 0, 0, 255, 0, LinetypeGenerationEnum.lx_defalut)
            Else
                CadObj.AddLayerColor(newfno, 0, 255, 255, 0, LinetypeGenerationEnum.lx_defalut)
                CadObj.AddLayerColor(newfno, 0, 0, 255, 0, LinetypeGenerationEnum.lx_defalut)
                CadObj.AddLayerColor(newfno, 0, 255, 255, 0, LinetypeGenerationEnum.lx_defalut)
                CadObj.AddLayerColor(newfno, 0, 0, 255, 0, LinetypeGenerationEnum.lx_defalut)
            End If
            ' Brush entries follow the same split: six for code 80 and four for every other code.
            If colCode = 80 Then   '通长筋
                CadObj.AddLayerBrush(newfno, 0, 2, 255, 255, 0, 0, 0, 0)
                CadObj.AddLayerBrush(newfno, 0, 2, 0, 255, 0, 0, 0, 0)
                CadObj.AddLayerBrush(newfno, 0, 2, 255, 255, 0, 0, 0, 0)
                CadObj.AddLayerBrush(newfno, 0, 2, 0, 255, 0, 0, 0, 0)
                CadObj.AddLayerBrush(newfno, 0, 2, 255, 255, 0, 0, 0, 0)
                CadObj.AddLayerBrush(newfno, 0, 2, 0, 255, 0, 0, 0, 0)
            Else
                CadObj.AddLayerBrush(newfno, 0, 2, 255, 255, 0, 0, 0, 0)
                CadObj.AddLayerBrush(newfno, 0, 2, 0, 255, 0, 0, 0, 0)
                CadObj.AddLayerBrush(newfno, 0, 2, 255, 255, 0, 0, 0, 0)
                CadObj.AddLayerBrush(newfno, 0, 2, 0, 255, 0, 0, 0, 0)
            End If
            objLayer.NeedLabel = False
            CadObj.SetLayerInfo(newfno, objLayer)
        Next
    End Sub

    '对传入的角筋进行排序
    Private Function SetFidsSequence(fids As Integer()) As Integer()
        ' Arrays of fewer than two come back untouched.
        If fids Is Nothing OrElse fids.Length < 2 Then
            Return fids
        End If
        Dim fid1, orderIndex1, orderIndex2 As Integer
        For i = 0 To fids.Length - 2
            For tmpI = i + 1 To fids.Length - 1
                ' An id in slot i that orderfidsCol does not know is left where it is, and that
                ' slot is not compared any further.
                If (Not orderfidsCol.Contains(fids(i).ToString)) Then
                    Exit For
                End If
                If (Not orderfidsCol.Contains(fids(tmpI).ToString)) Then
                    fid1 = fids(i)
                    fids(i) = fids(tmpI)
                    fids(tmpI) = fid1
                    Exit For
                End If
                ' With Option Strict Off, the stored values are converted to Integer here; a value
                ' that is not a number throws.
                orderIndex1 = orderfidsCol(fids(i).ToString)
                orderIndex2 = orderfidsCol(fids(tmpI).ToString)
                If orderIndex1 > orderIndex2 Then '从左到右或从上到下依次执行
                    fid1 = fids(i)
                    fids(i) = fids(tmpI)
                    fids(tmpI) = fid1
                End If
            Next
        Next
        Return fids
    End Function

    '返回柱钉在纵筋上的位置
    Public Sub GetzjfidAnddfb(ByVal obj As CadLib.GraphicsBlock, ByRef fid As Integer, ByRef dfb As Double)
        If obj Is Nothing Then Exit Sub
        Dim rgn As MBRVar, zjGjfids() As Integer = Nothing, readyCJObj As CadLib.GraphicsBlock
        rgn = New MBRVar
        LayerObjectClass.GetMbrValue(obj, rgn)
        CadObj.GetLayerObj(fno + 1, rgn.XMin, rgn.YMin, rgn.XMax, rgn.YMax, zjGjfids, True)
        zjGjfids = SetFidsSequence(zjGjfids)
        If zjGjfids Is Nothing Then Exit Sub
        For i = 0 To zjGjfids.Length - 1
            readyCJObj = CadObj.GetObjValue(fno + 1, zjGjfids(i))
            If readyCJObj Is Nothing Then Continue For
            ' Hidden bar lines are never matched.
            If readyCJObj.PenCode = PenCodeEnum.xtx_color_hide Then Continue For
            Dim centerObjPt As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
            Dim gjObjStartPt As PointDouble
            Dim gjObjEndPt As PointDouble
            If TypeOf readyCJObj Is PolyLineBlock Then
                gjObjStartPt = New PointDouble
                gjObjEndPt = New PointDouble
                readyCJObj.GetBegEndPoint(gjObjStartPt, gjObjEndPt)
                If ComponentMath.IsOnSect(centerObjPt, gjObjStartPt, gjObjEndPt) Then
                    fid = zjGjfids(i)
                    ' dfb is measured from whichever end OrderLine leaves in gjObjStartPt. It is
                    ' exactly 0 or 1 when the centre sits on an end, otherwise a distance ratio:
                    ' 100 units along a 400-unit line gives 0.25.
                    ComponentMath.OrderLine(gjObjStartPt, gjObjEndPt)
                    If ComponentMath.IsSamePoint(gjObjStartPt, centerObjPt) Then
                        dfb = 0
                    ElseIf ComponentMath.IsSamePoint(gjObjEndPt, centerObjPt) Then
                        dfb = 1
                    Else
                        Dim len1 As Double = OrderClass.CalcDistance(gjObjStartPt, centerObjPt)
                        Dim len2 As Double = OrderClass.CalcDistance(gjObjEndPt, gjObjStartPt)
                        dfb = len1 / len2
                    End If
                    Exit Sub
                End If
            ElseIf TypeOf readyCJObj Is ArcBlock Then
                Dim isOnArc As Boolean = ComponentMath.IsOnArc(centerObjPt, readyCJObj)
                If isOnArc Then
                    fid = zjGjfids(i)
                    Dim rArcCenterPt, originPt As PointDouble, rArcR, dtAng, oriAng, rtAng As Double
                    rArcCenterPt = ComponentMath.GetOriginPtByMbr(readyCJObj.DblMbr)
                    rArcR = ComponentMath.GetRadiusByMbr(readyCJObj.DblMbr)
                    ' Both arc angles are mirrored as 360 minus the angle. With StartAng 0 and
                    ' EndAng 90, dtAng is 270 and oriAng is 360, so an rAng of 315 gives (315 -
                    ' 270) / 90 = 0.5.
                    dtAng = 360 - DirectCast(readyCJObj, ArcBlock).EndAng
                    oriAng = 360 - DirectCast(readyCJObj, ArcBlock).StartAng
                    rtAng = ComponentMath.GetLineAngle(centerObjPt, rArcCenterPt)
                    originPt = ComponentMath.GetExtendPt(rArcCenterPt, rtAng, rArcR)
                    Dim rAng As Double = ComponentMath.GetLineAngle(originPt, rArcCenterPt)
                    ' Angles below dtAng are lifted by a full turn; an rAng of 30 in the example
                    ' above becomes 390 before the ratio is taken.
                    If rAng < dtAng Then
                        rAng = rAng + 360
                    End If
                    dfb = (rAng - dtAng) / (oriAng - dtAng)
                    Exit For
                End If
            ElseIf TypeOf readyCJObj Is CadLib.EllipseBlock Then  '椭圆
                Dim originPt1 As PointDouble = ComponentMath.GetOriginPtByMbr(readyCJObj.DblMbr)
                Dim r As Double = ComponentMath.GetRadiusByMbr(readyCJObj.DblMbr)
                Dim len1 As Double = OrderClass.CalcDistance(centerObjPt, originPt1)
                ' The marker counts as on the ellipse when its distance from the centre is within
                ' 2 units of the MBR radius. dfb is then the angle divided by 360, so 90 degrees
                ' gives 0.25.
                If Abs(len1 - r) < 2 Then
                    fid = zjGjfids(i)
                    Dim startAng1 As Double = 0
                    Dim endAng1 As Double = 360
                    Dim minAng As Double = ComponentMath.GetLineAngle(centerObjPt, originPt1)
                    dfb = minAng / 360
                    Exit For
                End If
            Else
                Continue For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Finds two bar lines for a marker: the first one crossed by the vertical line through its
    ''' centre (fid1, dfb1) and the first one crossed by the horizontal line (fid2, dfb2). All
    ''' objects on fno+1 are scanned in the order GetAllObjs returns them, and only polylines are
    ''' considered.
    ''' </summary>
    Private Sub GetzjfidAnddfb(ByVal obj As CadLib.GraphicsBlock, ByRef fid1 As Integer, ByRef dfb1 As Double,
        ByRef fid2 As Integer, ByRef dfb2 As Double)
        ' Only the ids are reset. A dfb keeps the caller's value when no line is found for its
        ' direction, and a zero id is what tells the caller to skip this marker.
        fid1 = 0
        fid2 = 0
        If obj Is Nothing Then Exit Sub
        Dim zjGjfids() As Integer = Nothing, readyCJObj As CadLib.GraphicsBlock
        CadObj.GetAllObjs(fno + 1, zjGjfids)
        Dim centerObjPt As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
        ' Reference points 10000 units straight up and straight to the right of the marker's
        ' centre define the two test lines.
        Dim intersecPt1 As PointDouble = ComponentMath.GetExtendPt(centerObjPt, 90, 10000)
        Dim intersecPt2 As PointDouble = ComponentMath.GetExtendPt(centerObjPt, 0, 10000)

        If zjGjfids Is Nothing Then Exit Sub
        For i = 0 To zjGjfids.Length - 1
            readyCJObj = CadObj.GetObjValue(fno + 1, zjGjfids(i))
            If readyCJObj Is Nothing Then Continue For
            If readyCJObj.PenCode = PenCodeEnum.xtx_color_hide Then Continue For
            Dim gjObjStartPt As PointDouble, gjObjEndPt As PointDouble

            If TypeOf readyCJObj Is PolyLineBlock Then
                gjObjStartPt = New PointDouble
                gjObjEndPt = New PointDouble
                readyCJObj.GetBegEndPoint(gjObjStartPt, gjObjEndPt)
                ' Once fid1 is set, later lines are not tested for the vertical direction, so the
                ' first accepted line wins.
                If fid1 = 0 Then
                    Dim intersionPt As PointDouble = ComponentMath.GetTowLineIntersecPt(centerObjPt, intersecPt1,
                        gjObjStartPt, gjObjEndPt)
                    If ComponentMath.IsBreakLine(gjObjStartPt, gjObjEndPt, intersionPt) Then
                        fid1 = zjGjfids(i)
                        ComponentMath.OrderLine(gjObjStartPt, gjObjEndPt)
                        If ComponentMath.IsSamePoint(gjObjStartPt, intersionPt) Then
                            dfb1 = 0
                        ElseIf ComponentMath.IsSamePoint(gjObjEndPt, intersionPt) Then
                            dfb1 = 1
                        Else
                            Dim len1 As Double = OrderClass.CalcDistance(gjObjStartPt, intersionPt)
                            Dim len2 As Double = OrderClass.CalcDistance(gjObjEndPt, gjObjStartPt)
                            dfb1 = len1 / len2
                        End If
                    End If
                End If
                ' Same test for the horizontal direction; one line may supply both results.
                If fid2 = 0 Then
                    Dim intersionPt As PointDouble = ComponentMath.GetTowLineIntersecPt(centerObjPt, intersecPt2,
                           gjObjStartPt, gjObjEndPt)
                    If ComponentMath.IsBreakLine(gjObjStartPt, gjObjEndPt, intersionPt) Then
                        fid2 = zjGjfids(i)
                        ComponentMath.OrderLine(gjObjStartPt, gjObjEndPt)
                        If ComponentMath.IsSamePoint(gjObjStartPt, intersionPt) Then
                            dfb2 = 0
                        ElseIf ComponentMath.IsSamePoint(gjObjEndPt, intersionPt) Then
                            dfb2 = 1
                        Else
                            Dim len1 As Double = OrderClass.CalcDistance(gjObjStartPt, intersionPt)
                            Dim len2 As Double = OrderClass.CalcDistance(gjObjEndPt, gjObjStartPt)
                            dfb2 = len1 / len2
                        End If
                    End If
                End If
            Else
                Continue For
            End If

        Next
    End Sub

    ''' <summary>
    ''' Reads the caption of a bar-text object on fno+2, cuts it at the first "*" and upper-cases
    ''' it, so "ab*12" becomes "AB". If no record comes back, info keeps its prior value.
    ''' </summary>
    Public Sub GetzjInfoBygjfid(ByVal fid As Integer, ByRef info As String)
        Dim rec As New CadLib.GraphyRec
        Dim obj As CadLib.GraphicsBlock = CadObj.GetObjValue(fno + 2, fid, rec)
        If rec Is Nothing Then Exit Sub
        info = GetzjInfoByInfo(rec.caption).ToUpper
    End Sub
    ''' <summary>
    ''' info is ByRef, so the argument itself is also cut at the first "*". Text without "*" comes
    ''' back unchanged.
    ''' </summary>
    Private Function GetzjInfoByInfo(ByRef info As String) As String
        If info.Contains("*") Then
            Dim newinfo As String = info.Substring(0, info.IndexOf("*"c))
            info = newinfo
        End If
        Return info
    End Function


    ''' <summary>
    ''' Turns a column outline into a closed MxDraw polyline. A UnionBlock becomes a chain of its
    ''' segment points, and an EllipseBlock becomes a circle of its MBR radius. Any other type gives
    ''' Nothing, so the edge SaveIns stores can be Nothing.
    ''' </summary>
    Private Function GraphyObjToMxPolyline(ByVal objGrahy As CadLib.GraphicsBlock) As MxDrawXLib.MxDrawPolyline
        If TypeOf (objGrahy) Is CadLib.UnionBlock Then
            Dim unionObj As CadLib.UnionBlock = objGrahy
            Dim polyine As New MxDrawPolyline
            ' Every element of data must be a PolyLineBlock, or the For Each cast throws; only its
            ' first two points are used.
            For Each plinObj As CadLib.PolyLineBlock In unionObj.data
                Dim pt1 As MxDrawPoint = NewMxPoint(plinObj.ps(0))
                Dim pt2 As MxDrawPoint = NewMxPoint(plinObj.ps(1))
                ' The first segment adds only its end point, and closing the polyline supplies the
                ' edge back to the start. For segments (0,0)-(10,0) and (10,0)-(10,10), the
                ' vertices are (10,0) and then (10,10).
                If polyine.NumVerts = 0 Then
                    polyine.AddVertexAt(pt2, 0, -1, -1)
                Else
                    Dim pt11 As MxDrawPoint = polyine.GetPointAt(polyine.NumVerts - 1)
                    ' When a segment continues from the last vertex within 2 units, its far end is
                    ' added; otherwise its near end is added.
                    If pt11.IsEqualTo(pt1, 2) Then
                        polyine.AddVertexAt(pt2, 0, -1, -1)
                    Else
                        polyine.AddVertexAt(pt1, 0, -1, -1)
                    End If
                End If
            Next
            polyine.IsClosedStatus = True
            Return polyine
        ElseIf TypeOf (objGrahy) Is CadLib.EllipseBlock Then
            Dim centerPt1 As PointDouble = ComponentMath.GetOriginPtByMbr(objGrahy.DblMbr)
            Dim r1 As Double = ComponentMath.GetRadiusByMbr(objGrahy.DblMbr)
            Dim polyine As New MxDrawPolyline
            Dim ptp As PointDouble = ComponentMath.GetExtendPt(centerPt1, 90, r1)
            Dim ptd As PointDouble = ComponentMath.GetExtendPt(centerPt1, 270, r1)
            ' A bulge of 1 makes each span a half circle, so top-to-bottom and back gives the full
            ' circle.
            polyine.AddVertexAt(NewMxPoint(ptp), 1, -1, -1)
            polyine.AddVertexAt(NewMxPoint(ptd), 1, -1, -1)
            polyine.AddVertexAt(NewMxPoint(ptp), 0, -1, -1)
            polyine.IsClosedStatus = True
            Return polyine

        End If
        Return Nothing
    End Function
    Private Function NewMxPoint(ByVal pt As PointDouble) As MxDrawXLib.MxDrawPoint
        Dim mxPt As New MxDrawPoint
        mxPt.x = pt.X
        mxPt.y = pt.Y
        Return mxPt
    End Function

    ''' <summary>
    ''' Builds one column record. CreatepubObj supplies the instance id, and a failed call gives
    ''' Nothing. GetJJ and Savegj_ins_gjzs_info fill the collections whose rows are copied into
    ''' CjClass and GjClass entries.
    ''' </summary>
    Public Function SaveIns(ByVal PoleArea As CadLib.GraphicsBlock, ByVal polename As CadLib.TextObjectBlock,
        ByVal ishxg As Boolean, ByVal levelName As String, ByVal size As String, ByVal entirelySameName As Boolean, ByRef poleTypeObjDic As Dictionary(Of String, CadLib.GraphicsBlock)) As ColumnRebarManage
        Dim insID As Integer = -1
        If Not CreatepubObj(PoleArea, levelName, polename.TextStr, insID, entirelySameName, poleTypeObjDic) Then
            Return Nothing
        End If
        ' In traditional mode a column whose id stayed at -1 is dropped.
        If insID = -1 AndAlso GJPoleChange.changeType_enum = ChangeTypeEnum.tradition Then
            Return Nothing
        End If
        'save jj
        Dim jjCol As Microsoft.VisualBasic.Collection = Nothing
        GetJJ(jjCol)
        Dim cjCol As New Microsoft.VisualBasic.Collection
        Dim gjCol As New Microsoft.VisualBasic.Collection
        Savegj_ins_gjzs_info(jjCol, polename.TextStr, ishxg, cjCol, gjCol)
        Dim cjIns As ColumnRebarManage = New ColumnRebarManage
        cjIns.TextStr = polename
        cjIns.Name = polename.TextStr
        cjIns.FloorStr = levelName
        cjIns.EageLine = GraphyObjToMxPolyline(PoleArea)
        cjIns.PoleArea = PoleArea
        cjIns.SizeStr = size
        ' In forward-design mode the column text's PenCode is used as the id instead of the one
        ' from CreatepubObj.
        If GJPoleChange.changeType_enum <> ChangeTypeEnum.forwarddesign Then
            cjIns.InsID = insID
        Else '正向设计
            cjIns.InsID = polename.PenCode
        End If
        ' Rows are 1-based Collections; item 1 is not read, and items 2 to 10 map in order to the
        ' CjClass fields.
        For Each cjInfo As Microsoft.VisualBasic.Collection In cjCol
            Dim cj As CjClass
            cj = New CjClass
            cj.id = cjInfo(2)
            cj.linexh = CInt(cjInfo(3))
            cj.dfb = cjInfo(4)
            cj.info = cjInfo(5)
            cj.isjj = cjInfo(6)
            cj.isedit = CDbl(cjInfo(7))
            cj.linexh1 = cjInfo(8)
            cj.dfb1 = cjInfo(9)
            cj.ratio = cjInfo(10)
            cjIns.ListCj.Add(cj)
        Next
        ' Tie rows use items 2 to 5 in the same way.
        For Each infoCol As Microsoft.VisualBasic.Collection In gjCol
            Dim gj As GjClass
            gj = New GjClass
            gj.cjxy = infoCol(2)
            gj.info = infoCol(3)
            gj.ishxg = infoCol(4)
            gj.isedit = CInt(infoCol(5))
            cjIns.ListGj.Add(gj)
        Next
        Return cjIns
    End Function
    ''' <summary>
    ''' Groups the markers on layer fno by bar. Each result is keyed by the bar id and then by the
    ''' marker's fraction along that bar, and its value is a comma-joined text row.
    ''' </summary>
    Public Function OrderCjByLine(ByVal fids() As Integer, ByVal jjCol As Microsoft.VisualBasic.Collection) As Dictionary(Of String, Dictionary(Of Double, String))
        Dim dic As New Dictionary(Of String, Dictionary(Of Double, String))
        For Each fid As Integer In fids  '排序
            Dim rec As New CadLib.GraphyRec
            Dim obj As CadLib.GraphicsBlock = CadObj.GetObjValue(fno, fid, rec)
            ' The id text is the piece after the last "-" in the caption, or the whole caption
            ' when it has no "-".
            Dim infoStrArr() As String = rec.caption.Split("-"c)
            Dim idText As String = infoStrArr(infoStrArr.Length - 1)
            Dim cjdfb As Double = 0
            Dim zjfid As Integer = 0
            GetzjfidAnddfb(obj, zjfid, cjdfb)
            Dim zjid As String = "柱筋"
            Dim jjid As String = ""
            Dim jq1 As Double = 0
            Dim jq2 As Double = 1
            ' A marker whose bar line is not in orderfidsCol, including when nothing matched and
            ' zjfid stayed 0, falls back to one of two paths.
            If Not orderfidsCol.Contains(zjfid.ToString) Then
                ' With exactly one known bar, that bar's value is used and GetArcBfb is given the
                ' chance to update the fraction and jq2.
                If (orderfidsCol.Count = 1) Then
                    zjid = orderfidsCol(1)
                    GetArcBfb(obj, orderidCol(1), cjdfb, jq2)
                Else
                    zjid = "柱筋"
                    Dim jjfid1 As Integer = 0
                    Dim jjfid2 As Integer = 0
                    ' Otherwise cjdfb takes the vertical-line fraction and jq1 the horizontal one,
                    ' and jjid names the second bar. A marker missing either line is left out of
                    ' the result.
                    GetzjfidAnddfb(obj, jjfid1, cjdfb, jjfid2, jq1)
                    If (jjfid1 = 0 OrElse jjfid2 = 0) Then
                        Continue For
                    End If
                    zjid = orderfidsCol(jjfid1.ToString)
                    jjid = orderfidsCol(jjfid2.ToString)
                End If
            Else
                zjid = orderfidsCol(zjfid.ToString)
            End If
            Dim tmpPenCode As Integer = 0
            ' A pen code recorded in jjCol for this marker takes precedence over the object's own
            ' PenCode.
            If jjCol.Contains(fid.ToString) Then
                tmpPenCode = jjCol(fid.ToString)
            Else
                tmpPenCode = obj.PenCode
            End If
            ' Row layout: marker fid, bar id, fraction, id text, pen code, second bar id, jq1,
            ' jq2; for example "57,3,0.25,A1,2,,0,1".
            Dim info As String = fid.ToString & "," & zjid & "," & cjdfb & "," & idText & "," & tmpPenCode & "," & jjid & "," & jq1 & "," & jq2
            If dic.ContainsKey(zjid) Then
                Dim tmDic As Dictionary(Of Double, String) = dic(zjid)
                ' When two markers on one bar land at exactly the same fraction, only the first
                ' is kept.
                If Not tmDic.ContainsKey(cjdfb) Then tmDic.Add(cjdfb, info)
                dic(zjid) = tmDic
            Else
                Dim tmpDic As New Dictionary(Of Double, String)
                tmpDic.Add(cjdfb, info)
                dic.Add(zjid, tmpDic)
            End If
        Next
        Return dic
    End Function


End Class
