' Turns entities read from an MxDraw/MXCAD drawing into per-edge board rebar records. BoardRebar
' runs first and fills a BoardParam with cleaned text, edge polylines, and core-wall, beam and
' board profiles. GetBoardInfo then consumes that BoardParam. It splits short edge lines off as
' hook lines and, in recognition type "B", separates scope lines. It builds the quadtrees in
' BoardQuadData and turns each remaining edge into a BoardInfoClass. The fields hookLines,
' ScopeGraphyData, BoardQuadData, ETheSameBoard and dicUIInfo are shared by these steps and are
' rebuilt on every GetBoardInfo call. GetRebarLoction removes the hooks it matches from hookLines,
' so edges processed earlier take hooks first.
Imports System.Text.RegularExpressions
Imports Autodesk.Revit.DB
Imports CadLib
Imports CxCadCommon
Imports GJRebarRecognition
Imports GraphicsMathLib
Imports MxDrawXLib
Imports MXCADLib
Imports RevitFunction

Partial Public Class GJBoardChange


    ''' <summary>
    '''     板标识
    ''' </summary>
    Dim regularBGJ As New Regex("\d{1,6}(\S{0,2}\d{2,4}\S{0,3}\d{3,8}|\S{0,2}\d{3,8}\S{0,3}\d{2,4})")

    ''' <summary>
    '''     相同板
    ''' </summary>
    Dim ETheSameBoard As New Collection

    ''' <summary>
    '''     判断钩子线
    ''' </summary>
    Dim hookLines As New List(Of GraphicsBlock)

    ''' <summary>
    '''     界面信息
    ''' </summary>
    Dim dicUIInfo As New Dictionary(Of String, String)

    ''' <summary>
    '''     是否是修改钢筋
    ''' </summary>
    Public isRebarChange As Boolean = False

    ''' <summary>
    ''' "A" is the default; "B" additionally enables scope-line extraction, the non-support BZFW
    ''' step, per-edge type standards and hook-based rebar location.
    ''' </summary>
    Public recognitionType = "A"

    ''' <summary>
    ''' Replaced with a new instance at the start of each GetBoardInfo call and only filled when
    ''' recognitionType is "B".
    ''' </summary>
    Private ScopeGraphyData As New ScopeGraphyDataClass

    ''' <summary>
    ''' Rebuilt by AddQuadData on each GetBoardInfo call, after hook and scope lines have been split
    ''' off.
    ''' </summary>
    Private BoardQuadData As New BoardQuadDataClass

    ''' <summary>
    ''' Estimates the text's width from its glyph outline, moves the insertion point to the middle
    ''' of that width along the text angle, and sets the MBR from a graphy built on the start and
    ''' end points rather than from the glyph height.
    ''' </summary>
    Public Sub CreatTextBlock(ByRef textobj As TextObjectBlock)

        '取数字的外接矩形
        Dim numsize As New SizeF
        Dim gp2 As New Drawing2D.GraphicsPath()
        Dim ff As New FontFamily("Consolas")
        ' The em size is fixed at 200 and style 2 is Italic in FontStyle, so the width depends
        ' only on the characters and never on the drawing's own text height.
        gp2.AddString(textobj.TextStr, ff, 2, 200.0F, New PointF(0.0F, 0.0F), StringFormat.GenericDefault)
        Dim numRec = gp2.GetBounds()
        gp2.Dispose()
        ff.Dispose()

        '单行文字最后的处理
        Dim pt1 = New PointDouble(textobj.X, textobj.Y)
        ' pt2 is taken from GetExtendPt with the text angle and the measured path width, so it
        ' marks the far end of the text baseline.
        Dim pt2 = ComponentMath.GetExtendPt(pt1, textobj.Angle, numRec.Width)

        ' Example: pt1 (0,0) with pt2 (300,0) gives a midpoint of (150,0), which becomes the new
        ' X,Y below.
        Dim ptMid As New PointDouble((pt1.X + pt2.X) / 2, (pt1.Y + pt2.Y) / 2)

        '文字的起点改为中点
        textobj.X = ptMid.X
        textobj.Y = ptMid.Y

        ' The MBR comes from this two-point graphy, so quadtree lookups on the text use its
        ' baseline extent.
        Dim gr = LayerObjectClass.ConstructGraphy(pt1, pt2)
        textobj.DblMbr = gr.DblMbr
    End Sub

    ''' <summary>
    '''     根据平板配筋上的信息 整理梁、墙、板的轮廓、板边及描述 板注写
    ''' </summary>
    ''' <param name="listName">轮廓文字</param>
    ''' <param name="listBox">  板边线</param>
    Public Sub BoardRebar(listName As List(Of MxDrawEntity), listBox As List(Of MxDrawEntity),
                           listCoreWalldata As List(Of CoreWallData), listBeamData As List(Of BeamData), listBoardData As List(Of BoardData), ByRef pBoardParam As BoardParam)

        '轮廓文字
        For Each e In listName
            Dim tempGraphy = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(e)
            If tempGraphy Is Nothing Then Continue For
            If TypeOf tempGraphy Is TextObjectBlock Then
                Dim textObj = CType(tempGraphy, TextObjectBlock)
                ' The greedy pattern keeps everything from the first digit to the last, e.g.
                ' "LB1-200x" becomes "1-200". A text with fewer than two digits, such as "5", does
                ' not match and keeps its full string.
                Dim match = Regex.Match(textObj.TextStr, "\d.*\d")
                If match.Success Then
                    match = Regex.Match(match.Value, "\d.*\d")
                    If match.Success Then textObj.TextStr = match.Value
                End If
                '创建文字的外接矩形
                CreatTextBlock(textObj)

                Dim temptext As New TextData
                ' The entity handle is kept so the record can be traced back to its drawing
                ' entity.
                temptext.MxId = CType(e, IMxDrawEntity).handle
                temptext.textObj = textObj
                pBoardParam.TextCol.Add(temptext)
            End If
        Next

        '板边
        For Each e In listBox
            Dim tempGraphy = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(e)
            If tempGraphy Is Nothing Then Continue For
            ' Only polylines become edge lines; any other entity kind on this list is dropped.
            If TypeOf tempGraphy Is PolyLineBlock Then
                Dim polyline = CType(tempGraphy, PolyLineBlock)
                pBoardParam.LineCol.Add(polyline)
            End If
        Next

        '板轮廓
        For Each data In listCoreWalldata
            Dim grapy = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(data.Profle)
            If grapy Is Nothing Then Continue For

            ' A wall profile that does not convert to a UnionBlock contributes nothing.
            If TypeOf grapy Is UnionBlock Then
                Dim union = CType(grapy, UnionBlock)
                Dim tCount = union.data.Count
                ' The loop runs from 1 to Count, so union.data is read as a one-based collection.
                ' Each polyline or arc piece becomes its own CoreWallProfle carrying the parent's
                ' MxId and width, and other piece kinds are skipped.
                For i = 1 To tCount
                    Dim obj = union.data(i)
                    If TypeOf obj Is PolyLineBlock Then
                        Dim pLine = CType(obj, PolyLineBlock)
                        Dim pProfle As New CoreWallProfle
                        pProfle.MxId = data.MxId
                        pProfle.Profle = pLine
                        pProfle.width = data.width

                        pBoardParam.CoreWallCol.Add(pProfle)
                    ElseIf TypeOf obj Is ArcBlock Then
                        Dim pArc = CType(obj, ArcBlock)

                        Dim pProfle As New CoreWallProfle
                        pProfle.MxId = data.MxId
                        pProfle.Profle = pArc
                        pProfle.width = data.width

                        pBoardParam.CoreWallCol.Add(pProfle)
                    End If
                Next
            End If
        Next

        Dim beamType = ""
        For Each data In listBeamData
            ' Beams whose profile polyline has no vertices are skipped before any conversion is
            ' attempted.
            If (CType(data.Profle, IMxDrawPolyline).NumVerts = 0) Then Continue For

            Dim grapy = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(data.Profle)
            If grapy Is Nothing Then Continue For

            If TypeOf grapy Is UnionBlock Then
                Dim union = CType(grapy, UnionBlock)
                Dim tCount = union.data.Count
                ' Same splitting as for walls: each polyline or arc piece becomes a separate
                ' BeamProfle sharing the beam's MxId and width.
                For i = 1 To tCount
                    Dim obj = union.data(i)

                    If TypeOf obj Is PolyLineBlock Then
                        Dim pLine = CType(obj, PolyLineBlock)
                        Dim pProfle As New BeamProfle
                        pProfle.MxId = data.MxId
                        pProfle.Profle = pLine
                        pProfle.width = data.width
                        pBoardParam.BeamCol.Add(pProfle)

                    ElseIf TypeOf obj Is ArcBlock Then
                        Dim pArc = CType(obj, ArcBlock)
                        Dim pProfle As New BeamProfle
                        pProfle.MxId = data.MxId
                        pProfle.Profle = pArc
                        pProfle.width = data.width
                        pBoardParam.BeamCol.Add(pProfle)
                    End If
                Next
            End If
        Next

        For Each data In listBoardData
            Dim grapy = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(data.Profle)
            If grapy Is Nothing Then Continue For

            If TypeOf grapy Is UnionBlock Then
                Dim union = CType(grapy, UnionBlock)

                ' Unlike walls and beams, a board keeps its whole union as one profile instead of
                ' being split into pieces.
                Dim pProfle As New BoardProfle
                pProfle.MxId = data.MxId
                pProfle.Profle = union
                pBoardParam.BoardCol.Add(pProfle)
            End If
        Next

    End Sub

    ''' <summary>
    '''     根据板筋的数据，得到 板筋修改需要的数据
    ''' </summary>
    ''' <param name="pBoardParam"></param>
    ''' <returns></returns>
    Public Function GetBoardInfo(ByVal pBoardParam As BoardParam, ByVal dicUIInfo As Dictionary(Of String, String), Optional changType As String = Nothing) As List(Of BoardInfoClass)
        ' Returns Nothing rather than an empty list when there are no edge lines or no board
        ' profiles, so callers must test for Nothing.
        If (pBoardParam.LineCol.Count = 0 OrElse pBoardParam.BoardCol.Count = 0) Then Return Nothing
        If dicUIInfo Is Nothing Then dicUIInfo = GetUIDicInfo(dicUIInfo)
        ' Stored on the field so that helpers called later read the same UI settings.
        Me.dicUIInfo = dicUIInfo
        '获取 板边数据
        Dim pList = New List(Of BoardInfoClass)
        '整理一下所有板边
        ConnectBoardRebarLine(pBoardParam.LineCol)
        ' Reset here so that boards collected as the same board in an earlier call do not carry
        ' into this one.
        ETheSameBoard = New Collection

        '获取B范围内的数据
        ScopeGraphyData = New ScopeGraphyDataClass

        hookLines = New List(Of GraphicsBlock)
        '先提取倒角线 并从板线列表里移除
        For i = pBoardParam.LineCol.Count - 1 To 0 Step -1
            Dim graph = pBoardParam.LineCol(i)
            If graph.CalcLen > 460 Then Continue For
            hookLines.Add(graph)
            pBoardParam.LineCol.RemoveAt(i)
        Next

        '获取范围数据
        GetScopeGraphyData(pBoardParam)

        '加入所有的梁墙独立基础的轮廓 
        BoardQuadData = AddQuadData(pBoardParam)

        ' The loop runs backwards because each edge that yields a record is removed at the end. An
        ' exception on one edge is caught, so that edge is skipped and stays in LineCol.
        For i = pBoardParam.LineCol.Count - 1 To 0 Step -1
            Try
                If TypeOf pBoardParam.LineCol(i) IsNot PolyLineBlock Then Continue For
                Dim boardline = CType(pBoardParam.LineCol(i), PolyLineBlock)

                Dim info As New BoardInfoClass
                ' ObjCode is saved here and written back after all helpers, so whatever they set
                ' on it is discarded.
                Dim objCode = boardline.ObjCode
                '判断类型 J、檐、封、扣
                PreliminaryJudgment(hookLines, boardline, info)

                info.boardLine = boardline

                Dim pt1, pt2 As PointDouble
                '左右后，左后点的坐标系
                GetLocationLeftAndRight(info.boardLine.ps(0), info.boardLine.ps(1), pt1, pt2)
                Dim lineSetA = GraphicsMathLib.ComponentMath.GetLineAngle(pt1, pt2)

                Dim loca = 0
                '加入板边相触的钢筋
                loca = GetLineBeamOrWallByInter(pt1, pt2, pBoardParam, info)

                ' An edge that touches no board produces no record and stays in LineCol.
                If info.BoardList.Count = 0 Then
                    Continue For
                End If

                '创建B
                If recognitionType = "B" Then
                    '不是支：纯封 只有其他时 混凝土标定是其他墙
                    '纯封|其他
                    GetNonSuppotBZFW(info)
                End If
                '板筋是否有编号及标注
                GetBoardRebarBZ(pt1, pt2, pBoardParam, info)
                ' Lengthening applies only to 纯封 and 其他 edges: always in mode A, and in mode B
                ' only when Layout is 大封口.
                If info.bjType = "纯封" OrElse info.bjType = "其他" Then
                    If recognitionType = "A" OrElse
                       (recognitionType = "B" AndAlso info.Layout = "大封口") Then
                        MJAndDjLengthen(info)
                    End If
                End If

                If recognitionType = "B" Then
                    '板类型标准 为了判断板中几个顶设置，不然不知道一个边有几个顶
                    GetTypeByPtToBEdgesLen(dicUIInfo, info)

                    ' In mode B, a 板中 or 封板中 edge is dropped if it has no beam, wall or
                    ' independent support and no bzfwLineObj; it then stays in LineCol.
                    If (info.bjName = "板中" OrElse info.bjName = "封板中") AndAlso info.BeamList.Count + info.CoreWallList.Count + info.IndependentList.Count = 0 AndAlso info.bzfwLineObj Is Nothing Then
                        '板中没有顶
                        Continue For
                    End If
                    '筋布置位置
                    GetRebarLoction(dicUIInfo, info)
                End If

                info.boardLine.ObjCode = objCode
                '板类型
                GetBJType(dicUIInfo, info)
                ' An edge is removed from LineCol only when its record is added, so LineCol ends
                ' up holding the edges that produced no record.
                If pList.Contains(info) = False Then
                    pList.Add(info)
                    pBoardParam.LineCol.RemoveAt(i)
                End If
            Catch ex As Exception

            End Try
        Next

        '设置封的支
        LinesOnBoardSetBZFW(pBoardParam, dicUIInfo, ETheSameBoard, pList)
        '板的临时
        GetJMSize(pList)

        Return pList
    End Function

    ''' <summary>
    '''     加入所有的梁墙的轮廓 
    ''' </summary>
    ''' <param name="pBoardParam"></param>
    Private Function AddQuadData(pBoardParam As BoardParam) As BoardQuadDataClass
        ' Builds three quadtrees: supports (beams, walls, independents), text, and boards. Each
        ' has a dictionary keyed by the same integer ids that were inserted into its tree.
        Dim boardQuadData As New BoardQuadDataClass

        Dim allZZ As New Dictionary(Of Integer, BaseProfle)
        ' Ids are shared across beams, walls and independents in that order. Example: 2 beams and
        ' 3 walls get ids 1–2 and 3–5, and independents start at 6.
        Dim n As Integer = 1
        Dim tQuad As New QuadTreeClass

        For Each data In pBoardParam.BeamCol
            allZZ.Add(n, data)
            tQuad.InsertObj(n, data.Profle)
            n = n + 1
        Next

        For Each data In pBoardParam.CoreWallCol
            allZZ.Add(n, data)
            tQuad.InsertObj(n, data.Profle)
            n = n + 1
        Next

        For Each data In pBoardParam.IndependentCol
            allZZ.Add(n, data)
            tQuad.InsertObj(n, data.Profle)
            n = n + 1
        Next
        boardQuadData.zzObjs = allZZ
        boardQuadData.quadTreeZz = tQuad

        Dim allBz As New Dictionary(Of Integer, TextData)
        ' Text and board ids restart at 1 because they live in separate trees and dictionaries.
        n = 1
        Dim bzQuad As New QuadTreeClass
        For Each data In pBoardParam.TextCol
            allBz.Add(n, data)
            bzQuad.InsertObj(n, data.textObj)
            n = n + 1
        Next
        boardQuadData.bzObjs = allBz
        boardQuadData.quadTreeBz = bzQuad

        Dim allBds As New Dictionary(Of Integer, BoardProfle)
        n = 1
        Dim boardQuad As New QuadTreeClass
        For Each data In pBoardParam.BoardCol
            allBds.Add(n, data)
            boardQuad.InsertObj(n, data.Profle)
            n = n + 1
        Next
        boardQuadData.boardObjs = allBds
        boardQuadData.quadTreeBoard = boardQuad

        Return boardQuadData
    End Function

    ''' <summary>
    '''     获取该B范围
    ''' </summary>
    ''' <param name="pBoardParam"></param>
    Private Sub GetScopeGraphyData(pBoardParam As BoardParam)
        '获取范围内的数据
        If recognitionType = "B" Then
            ' Hook lines go into a temporary quadtree so each edge only tests the hooks whose MBR
            ' overlaps its own.
            Dim tQuad As New QuadTreeClass

            '先提取倒角线 加入四叉树
            For Each hookLine In hookLines
                tQuad.InsertObj(hookLine)
            Next

            '提取所有线的数据的
            For i = pBoardParam.LineCol.Count - 1 To 0 Step -1
                Dim line = pBoardParam.LineCol(i)

                Dim ptList = tQuad.GetIdListByMBR(line.DblMbr)
                If ptList Is Nothing OrElse ptList.Count = 0 Then Continue For
                Dim pbegin = New PointDouble
                Dim pend = New PointDouble

                line.GetBegEndPoint(pbegin, pend)
                Dim hookLines2 = New List(Of Integer)
                Dim hookArcs2 = New List(Of Integer)

                For Each idx In ptList

                    Dim line2 As GraphicsBlock = tQuad.GetGraphyById(idx)
                    ' The MBR hit is only a candidate; the precise intersection test decides.
                    If CADCommGraphyClass.TowGrapsIsIntersect(line, line2) = False Then Continue For
                    Dim ptStart = New PointDouble
                    Dim ptend = New PointDouble
                    line2.GetBegEndPoint(ptStart, ptend)
                    ' A hook with an endpoint within 2 units of either edge end is an end hook,
                    ' not a crossing tick, so it is left for location detection.
                    If CADComponentMath.IsSamePoint(ptStart, pbegin, 2) OrElse
                       CADComponentMath.IsSamePoint(ptStart, pend, 2) OrElse CADComponentMath.IsSamePoint(ptend, pbegin, 2) OrElse
                       CADComponentMath.IsSamePoint(ptend, pend, 2) Then
                        Continue For
                    End If
                    If TypeOf line2 Is ArcBlock Then
                        hookArcs2.Add(idx)
                    Else
                        hookLines2.Add(idx)
                    End If
                Next
                ' An edge crossed away from its ends by at least two straight short lines is taken
                ' as a scope line. Crossing arcs alone never qualify. The crossing lines and arcs
                ' are moved out of the tree into ScopeGraphyData, and the edge leaves LineCol.
                If hookLines2.Count >= 2 Then
                    '从四叉树中移除线
                    For Each idx In hookLines2
                        Dim line2 = tQuad.GetGraphyById(idx)
                        ScopeGraphyData.ScopeSizeLines.Add(line2)
                        tQuad.DeleteObj(idx)
                    Next
                    For Each idx In hookArcs2
                        Dim arc = tQuad.GetGraphyById(idx)
                        ScopeGraphyData.ScopeArcs.Add(CType(arc, ArcBlock))
                        tQuad.DeleteObj(idx)
                    Next
                    ScopeGraphyData.ScopeLines.Add(line)
                    pBoardParam.LineCol.RemoveAt(i)
                End If
            Next

            ' hookLines now holds only the hooks not claimed as scope size lines or arcs.
            hookLines = tQuad.GetAllGraphy.Values.ToList

            If ScopeGraphyData.ScopeLines.Count = 0 Then
                '没有获取到范围的数据的
                '直接从所有的数据中区分

                ScopeGraphyData = New ScopeGraphyDataClass
                ' Fallback when no edge qualified: ScopeLineCol is sorted directly, with arcs
                ' going to ScopeArcs, straight lines under 400 to size lines and the rest to scope
                ' lines.
                For Each line In pBoardParam.ScopeLineCol
                    If TypeOf line Is ArcBlock Then
                        ScopeGraphyData.ScopeArcs.Add(CType(line, ArcBlock))
                    Else
                        If (line.CalcLen < 400) Then
                            ScopeGraphyData.ScopeSizeLines.Add(line)
                        Else
                            ScopeGraphyData.ScopeLines.Add(line)
                        End If
                    End If
                Next

            End If
        End If
    End Sub

    Private Sub GetRebarLoction(dicUIInfo As Dictionary(Of String, String), info As BoardInfoClass)
        ' Location is only decided for 板边 and 封板边 edges; other edges keep their current value.
        If info.bjName <> "板边" AndAlso info.bjName <> "封板边" Then Return

        Dim pt1, pt2 As PointDouble
        '左右后，左后点的坐标系
        GetLocationLeftAndRight(info.boardLine.ps(0), info.boardLine.ps(1), pt1, pt2)

        '判断筋布置位置
        For i As Integer = 0 To hookLines.Count - 1
            Dim linej = hookLines(i)
            Dim hookPoint1 = New PointDouble
            Dim hookPoint2 = New PointDouble
            linej.GetBegEndPoint(hookPoint1, hookPoint2)
            Dim len = ComponentMath.CalcDistance(hookPoint1, hookPoint2)
            '先判断长度  长度要不大于450
            If (len > 450) Then Continue For

            Dim hookAngle = ComponentMath.GetLineAngle(hookPoint1, hookPoint2)
            '钩子线是不是板边线的端头线
            '跟板边线相交判断
            If LayerObjectClass.IsIntersection(info.boardLine, linej) Then
                '钩子线的起点在板边线的端点
                If ComponentMath.IsSamePoint(pt1, hookPoint1) OrElse ComponentMath.IsSamePoint(pt2, hookPoint1) Then
                    ' A matched hook is taken out of the shared list, so a later edge cannot use
                    ' it again.
                    '判断几号点在右边
                    Dim rightBegin = GetDirection(pt1, pt2, hookPoint2)
                    ' Only a result of -1 or 1 consumes the hook. Any other result keeps it and
                    ' moves on to the next hook.
                    If rightBegin = -1 OrElse rightBegin = 1 Then hookLines.RemoveAt(i)
                    If rightBegin = -1 Then
                        info.Loction = "左边"
                        Exit For
                    ElseIf rightBegin = 1 Then
                        info.Loction = "右边"
                        Exit For
                    End If
                ElseIf ComponentMath.IsSamePoint(pt1, hookPoint2) OrElse ComponentMath.IsSamePoint(pt2, hookPoint2) Then
                    '钩子线的终点在板边线的端点
                    '判断几号点在右边
                    Dim rightBegin = GetDirection(pt1, pt2, hookPoint1)
                    If rightBegin = -1 OrElse rightBegin = 1 Then hookLines.RemoveAt(i)
                    If rightBegin = -1 Then
                        info.Loction = "左边"
                        Exit For
                    ElseIf rightBegin = 1 Then
                        info.Loction = "右边"
                        Exit For
                    End If
                End If
            End If
        Next

        ' With no matching hook, the UI default is used. The dictionary indexer throws if the key
        ' 筋布置位置 is missing, and the Try in GetBoardInfo then skips that edge.
        If String.IsNullOrEmpty(info.Loction) Then
            Dim loctionUI = dicUIInfo("筋布置位置")
            info.Loction = loctionUI
        End If
    End Sub

End Class
