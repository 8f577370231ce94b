' Finds pipe polylines in a drawing and gives each one a diameter, taken from nearby annotation
' text or from a default. Init must be called before ComPipeIdentify, because the constructor
' leaves every list empty and maxLen and diameter at zero. ComPipeIdentify numbers the polyline
' pipes and keeps them in a dictionary and a quad tree under the same ids. Each later step reads
' and edits both of these by id. The ByRef counter hands out fresh ids for merged pipes, and a
' final pass drops short or vanished pipes and fills in missing diameters.
Imports CadLib

Public Class PipeIdentify
    '管道元数据
    Private pipeDatas As New List(Of AZFMDataClass)
    '标注文本
    Private bzTextList As New List(Of TextObjectBlock)
    '标注线
    Private bzLineList As New List(Of GraphicsBlock)
    '竖向管道
    Private verticalPipeList As New List(Of GraphicsBlock)
    '标注文本关键字
    Private bzKeys As New List(Of String) From {"MJ", "DE", "JD", "DN", "DS"}
    '最远距离
    Private maxLen As Double
    '直径
    Private diameter As Double
    Sub New()

    End Sub

    ''' <summary>
    ''' The lists are stored by reference, so later changes to pipe records and to the group list
    ''' are seen by the caller; GetDiameter later replaces the bzTextList field with the texts
    ''' collected by UnionGraphyClass.
    ''' </summary>
    Public Sub Init(pipeDatas As List(Of AZFMDataClass), bzTextList As List(Of TextObjectBlock), bzLineList As List(Of GraphicsBlock), verticalPipeList As List(Of GraphicsBlock), maxLen As Double, diameter As Double)
        Me.pipeDatas = pipeDatas
        Me.bzTextList = bzTextList
        Me.bzLineList = bzLineList
        Me.verticalPipeList = verticalPipeList
        Me.maxLen = maxLen
        Me.diameter = diameter
    End Sub

    '综合识别
    Public Function ComPipeIdentify() As List(Of AZFMDataClass)
        ' Ids start at 1 and are shared by the dictionary and the quad tree; when the loop ends, m
        ' is one past the last id given out.
        Dim pipeDatasDic As New Dictionary(Of Integer, AZFMDataClass)
        Dim quadTree As New GraphicsMathLib.QuadTreeClass
        Dim m As Integer = 1
        '管道数据转字典
        For Each pipe In pipeDatas
            ' Records whose Obj1 is not a PolyLineBlock get no id and never reach the result,
            ' because only dictionary values are returned.
            If TypeOf pipe.Obj1 IsNot PolyLineBlock Then '非聚合线
                Continue For
            End If
            pipe.id = m
            quadTree.InsertObj(pipe.id, pipe.Obj1)
            pipeDatasDic.Add(m, pipe)
            m += 1
        Next
        ' An exception in any step is caught and ignored, so the cleanup loop still runs on
        ' whatever state the steps had reached.
        Try
            '打断交点
            AZFMCommFunc.BreakLineByIntersect(quadTree, pipeDatasDic, m) '有交点断开
            '管道文本识别
            GetDiameter(pipeDatasDic, quadTree)
            '连接首尾相连的直线
            ConnectSameDiameter(quadTree, pipeDatasDic, m)
            '连接线段并延伸到相同点
            AZFMCommFunc.SetNonDiameterPipeBySamePt(quadTree, pipeDatasDic)
            '删除绑在一起的直线
            quadTree = CADCommGraphyClass.DeleteLineByOver(quadTree)
            '查找与竖向管道非垂直的线延长
            LengthLineWithVerticalDistance(quadTree, pipeDatasDic)
        Catch ex As Exception

        End Try

        ' Counting down means removing entry i does not move the entries still to be visited.
        For i As Integer = pipeDatasDic.Count - 1 To 0 Step -1
            Dim pipeData = pipeDatasDic.ElementAt(i).Value
            Dim id As Integer = pipeDatasDic.ElementAt(i).Key
            Dim obj As GraphicsBlock = quadTree.GetGraphyById(id)
            ' A pipe is kept only if its id is still in the quad tree and it is longer than 70. A
            ' 60-long segment is dropped; a kept pipe still at diameter 0 gets the default
            ' diameter from Init.
            If obj IsNot Nothing AndAlso pipeData.Obj1.CalcLen > 70 Then
                If pipeData.Diameter = 0 Then
                    pipeData.Diameter = diameter
                End If
            Else
                pipeDatasDic.Remove(id)
            End If
        Next

        Return pipeDatasDic.Values.ToList
    End Function

    '查找与竖向管道非垂直的线延长
    Private Sub LengthLineWithVerticalDistance(quadTree As GraphicsMathLib.QuadTreeClass, pipeDatasDic As Dictionary(Of Integer, AZFMDataClass))
        ' Each vertical pipe graphic is checked against the pipes found in its MBR widened by 50;
        ' pt is the point derived from that MBR.
        For Each b In verticalPipeList
            Dim mbr As MBRDoubleVar = CADCommGraphyClass.GetGraphyMBR(b)
            Dim u = CADCommGraphyClass.GetUnionGraphyByMbr(mbr)
            Dim pt As PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(mbr)
            Dim m As Double = 50
            mbr = CADCommGraphyClass.ExtenMBR(mbr, m)
            Dim idList As List(Of Integer) = quadTree.GetIdListByMBR(mbr)
            If idList Is Nothing OrElse idList.Count = 0 Then
                Continue For
            End If
            idList = idList.Distinct.ToList
            For Each id As Integer In idList
                Dim pipeData As AZFMDataClass = Nothing
                If Not pipeDatasDic.TryGetValue(id, pipeData) Then
                    Continue For
                End If
                Dim l As GraphicsBlock = pipeData.Obj1
                Dim pt1 As New PointDouble
                Dim pt2 As New PointDouble
                l.GetBegEndPoint(pt1, pt2)
                Dim clsLen As Double = CADCommGraphyClass.GraphyToGraphyMinDistance(l, u)
                ' Only pipes within 30 of the united graphic u go on, and pt must pass IsOnLine
                ' against the pipe's end points.
                If Not (clsLen <= 30 AndAlso GraphicsMathLib.ComponentMath.IsOnLine(pt, pt1, pt2)) Then
                    Continue For
                End If
                ' A pipe for which pt already passes IsOnSect is left unchanged.
                If GraphicsMathLib.ComponentMath.IsOnSect(pt, pt1, pt2) Then
                    Continue For
                End If
                Dim pts As List(Of PointDouble) = CADCommGraphyClass.GetTowObjsIntersectPts(l, u)
                If pts Is Nothing OrElse pts.Count = 0 Then
                    Continue For
                End If
                Dim intersectPt As PointDouble = pts.First
                ' This keeps the end point farther from the intersection. If pt1 is 100 away and
                ' pt2 is 5 away, pt1 is kept and the pipe is rebuilt from pt1 to the first
                ' intersection with u.
                Dim nearPt As PointDouble = If(GraphicsMathLib.ComponentMath.CalcDistance(pt1, intersectPt) > GraphicsMathLib.ComponentMath.CalcDistance(pt2, intersectPt), pt1, pt2)
                ' Only the record's geometry is replaced; the quad tree still holds the old shape
                ' under this id.
                pipeData.Obj1 = GraphicsMathLib.LayerObjectClass.ConstructGraphy(nearPt, intersectPt)
            Next
        Next
    End Sub

    '管道标注识别
    Private Sub GetDiameter(pipeDatasDic As Dictionary(Of Integer, AZFMDataClass), m_quadTree As GraphicsMathLib.QuadTreeClass)
        ' UnionGraphyClass is used through its class name, so its state is shared; it is loaded
        ' and de-duplicated here before the grouping calls read it.
        UnionGraphyClass.Init(bzTextList, bzLineList)
        UnionGraphyClass.DeleteOverData()
        Dim graphicsGroupList As List(Of UnionGraphyClass.GraphicsGroupClass) = GroupConcentrateData()
        '组合文本与图元
        GetUnionTexts(graphicsGroupList)
        bzTextList = UnionGraphyClass.GetAllTexts
        ' The pipe quad tree is handed over only after text grouping is done, just before
        ' diameters are matched to pipe ids.
        UnionGraphyClass.graphyQuadTree = m_quadTree
        '获取管道标注 1.集中标注 3.与标注线相连的打散文本
        GetDiameterData(pipeDatasDic, graphicsGroupList, bzTextList)
    End Sub

    '查找首尾相连并在容差范围内为同一直径的
    Private Sub ConnectSameDiameter(quadTree As GraphicsMathLib.QuadTreeClass, pipeDatasDic As Dictionary(Of Integer, AZFMDataClass), ByRef dataCount As Integer)
        Dim ids As List(Of Integer) = quadTree.GetAllGraphy().Keys.ToList
        Dim allDic As Dictionary(Of Integer, GraphicsBlock) = quadTree.GetAllGraphy
        Dim index As Integer = 0
        ' The index moves on only when the current entry caused no merge or extension; after a
        ' change the same position is checked again.
        While (index <= allDic.Count - 1)
            Dim item As KeyValuePair(Of Integer, GraphicsBlock) = allDic.ElementAt(index)
            Dim id As Integer = item.Key
            Dim pipeData As AZFMDataClass = Nothing
            If Not pipeDatasDic.TryGetValue(id, pipeData) Then
                index += 1
                Continue While
            End If
            Dim obj1 As GraphicsBlock = pipeData.Obj1 '聚合 
            Dim lineMBR As MBRDoubleVar = CADCommGraphyClass.GetGraphyMBR(pipeData.Obj1)
            ' Candidates come from the pipe's MBR grown by maxLen, the same limit used for the gap
            ' check below.
            lineMBR = CADCommGraphyClass.ExtenMBR(lineMBR, maxLen)
            Dim idList As List(Of Integer) = quadTree.GetIdListByMBR(lineMBR)

            If idList Is Nothing OrElse idList.Count = 0 Then
                index += 1
                Continue While
            End If
            idList = idList.Distinct.ToList
            Dim isFind = False
            For Each otherId As Integer In idList
                If id = otherId Then
                    Continue For
                End If
                Dim pipeData2 As AZFMDataClass = Nothing
                If Not pipeDatasDic.TryGetValue(otherId, pipeData2) Then
                    Continue For
                End If
                Dim obj2 As GraphicsBlock = pipeData2.Obj1

                ' Pairs that fail IsOnSameLineOrArc with tolerance 2, or that intersect each
                ' other, are not joined.
                If Not CADComponentMath.IsOnSameLineOrArc(obj1, obj2, 2) OrElse GraphicsMathLib.LayerObjectClass.IsIntersection(obj1, obj2) Then '不平行或相交跳过
                    Continue For
                End If


                Dim len As Double = CADComponentMath.GetSectToSectMinLen(obj1, obj2)
                '距离太大跳过
                If len > maxLen Then
                    Continue For
                End If
                '2.同一直径
                If pipeData.Diameter = pipeData2.Diameter OrElse (pipeData.Diameter = 0 OrElse pipeData2.Diameter = 0) Then '有一个标注追加到标注的线上
                    Dim maxObj As GraphicsBlock = CADCommGraphyClass.GetMaxLneLine(obj1, obj2)
                    ' The merge goes ahead only if the combined shape is at least as long as each
                    ' input.
                    If maxObj IsNot Nothing AndAlso maxObj.CalcLen >= obj1.CalcLen AndAlso maxObj.CalcLen >= obj2.CalcLen Then
                        quadTree.DeleteObj(id)
                        quadTree.DeleteObj(otherId)
                        pipeDatasDic.Remove(id)
                        pipeDatasDic.Remove(otherId)
                        Dim d As Double = Math.Max(pipeData.Diameter, pipeData2.Diameter)
                        ' dataCount is ByRef, so new ids continue past those already given out.
                        ' With m at 13, the first merged pipe gets 14.
                        dataCount += 1
                        quadTree.InsertObj(dataCount, maxObj)
                        ' The merged record takes the layer name and colour of the first pipe.
                        pipeDatasDic.Add(dataCount, New AZFMDataClass(maxObj, pipeData.LayerName, pipeData.LayerColor, d))
                        isFind = True
                        Exit For
                    End If
                ElseIf pipeData.Diameter <> pipeData2.Diameter Then '直径不同 延长线段到相同的点
                    If CADCommGraphyClass.ExtendLinesToSamePt(obj1, obj2) Then
                        ' The shapes passed to ExtendLinesToSamePt are written back to both
                        ' records; the quad tree entries are not updated here.
                        pipeData.Obj1 = obj1
                        pipeData2.Obj1 = obj2
                        isFind = True
                        Exit For
                    End If
                End If
            Next
            If isFind Then
                Continue While
            End If
            index += 1
        End While
    End Sub

    '组合密集标注
    Private Function GroupConcentrateData() As List(Of UnionGraphyClass.GraphicsGroupClass)
        Dim groupList As New List(Of UnionGraphyClass.GraphicsGroupClass)
        '组合单行标注文本
        groupList.AddRange(UnionGraphyClass.UnionTextAndGraphy(500, True, True, True, False, False, True))
        '组合多行标注文本
        groupList.AddRange(UnionGraphyClass.UnionTextAndGraphy(500, True, False, False, False, False, True))
        Return groupList
    End Function

    '组合文本与线图元 点标注线或者标注线文本末端点附近有文本查找文本为组合线
    Private Sub GetUnionTexts(graphicsGroupList As List(Of UnionGraphyClass.GraphicsGroupClass))
        For Each groupItem In graphicsGroupList
            ' Each group must hold at least one graphic and one text. Its first text is removed
            ' and replaced by the texts found from it along the first graphic within 400.
            Dim line = groupItem.GraphyObjs(0)
            ' This local shadows the maxLen field.
            Dim maxLen As Integer = 400
            Dim text = groupItem.TextList(0)
            groupItem.TextList.RemoveAt(0)
            Dim textList As New List(Of TextObjectBlock)
            textList = UnionGraphyClass.TextAndLineFindTexts(text, line, maxLen)
            groupItem.TextList.AddRange(textList)
        Next
    End Sub

    '获取管道标注的直径
    Private Sub GetDiameterData(pipeDatasDic As Dictionary(Of Integer, AZFMDataClass), nameGroupList As List(Of UnionGraphyClass.GraphicsGroupClass), bzTextList As List(Of TextObjectBlock))
        ' First pass: each loose text gives a diameter to the pipe it finds within 600. Walking
        ' backwards means texts earlier in the list are written last, so they win when two texts
        ' find the same pipe.
        For i As Integer = bzTextList.Count - 1 To 0 Step -1
            Dim text As TextObjectBlock = bzTextList(i)
            Dim minLen As Double = Double.MaxValue
            Dim findIndex As Integer = 0
            Dim id As Integer = UnionGraphyClass.GetGraphyIdByTextFind(text, 600, True, minLen, findIndex)
            If id = -1 Then
                Continue For
            End If
            Dim pipeData As AZFMDataClass = Nothing
            If Not pipeDatasDic.TryGetValue(id, pipeData) Then
                Continue For
            End If
            Dim d = AZFMCommFunc.GetDiameter(text.TextStr)
            pipeData.Diameter = d
        Next

        ' Second pass: leader-line groups fill in only pipes that the first pass left at 0.
        For i As Integer = nameGroupList.Count - 1 To 0 Step -1
            Dim nameGroupItem = nameGroupList(i)
            Dim pipeDatasIdList = UnionGraphyClass.BzLineFindGraphys(nameGroupItem.GraphyObjs, nameGroupItem.TextList(0), False, True, False, 0)
            If pipeDatasIdList.Count = 0 Then
                Continue For
            End If

            Dim pipeDatasPtDic As New Dictionary(Of PointDouble, AZFMDataClass)
            For Each pipeDatasId In pipeDatasIdList
                Dim pipeData As AZFMDataClass = Nothing
                If Not pipeDatasDic.TryGetValue(pipeDatasId, pipeData) Then
                    Continue For
                End If
                If pipeData.Diameter <> 0 Then
                    Continue For
                End If
                Dim isFind = False
                ' Each pipe adds at most one key: the first crossing with a leader graphic that is
                ' not within 2 of a point already collected.
                For Each lineGroup In nameGroupItem.GraphyObjs
                    Dim pts As List(Of PointDouble) = CADCommGraphyClass.GetTowObjsIntersectPts(lineGroup, pipeData.Obj1)
                    If pts.Count = 0 Then
                        Continue For
                    End If
                    isFind = False
                    For Each Pt In pts
                        If pipeDatasPtDic.Keys.ToList.Exists(Function(x) GraphicsMathLib.ComponentMath.IsSamePoint(x, Pt, 2)) Then
                            Continue For
                        End If
                        pipeDatasPtDic.Add(Pt, pipeData)
                        isFind = True
                        Exit For
                    Next
                    If isFind Then
                        Exit For
                    End If

                Next
            Next
            If pipeDatasPtDic.Count = 0 Then
                Continue For
            End If

            Dim textList = CADCommTextClass.OrderTextObjs(nameGroupItem.TextList) '文本排序
            pipeDatasPtDic = AZFMCommFunc.OrderObjByPt(pipeDatasPtDic) '按离标注线最低点排序
            ' The i-th sorted text goes to the i-th ordered pipe. With 3 texts and 2 pipes, the
            ' third text is unused.
            Dim len As Integer = Math.Min(textList.Count, pipeDatasPtDic.Count)
            For index As Integer = 0 To len - 1
                Dim text As TextObjectBlock = textList(index)
                Dim pipeData As AZFMDataClass = pipeDatasPtDic.ElementAt(index).Value
                Dim d = AZFMCommFunc.GetDiameter(text.TextStr)
                pipeData.Diameter = d
            Next
            ' A group with a single text gives that text's diameter to every pipe its leader
            ' reaches.
            If textList.Count = 1 AndAlso len < pipeDatasPtDic.Count Then
                Dim text As TextObjectBlock = textList(0)
                For index As Integer = len To pipeDatasPtDic.Count - 1
                    Dim pipeData As AZFMDataClass = pipeDatasPtDic.ElementAt(index).Value
                    Dim d = AZFMCommFunc.GetDiameter(text.TextStr)
                    pipeData.Diameter = d
                Next
            End If
            ' Only groups that reached this point are removed from the caller's list; groups
            ' skipped above stay in it.
            nameGroupList.RemoveAt(i)
        Next
    End Sub
End Class
