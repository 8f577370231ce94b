' Finds rectangular drawing-frame borders in a CAD drawing and shows them in a list form for
' splitting the drawing into sheets. CommandRunning loads the known frame sizes from an XML file,
' sets a search window from the user's selection or from the whole database, and gathers entities
' inside it. GetRightDrawing keeps blocks and then polylines whose bounding box fits a known size,
' and GetRightLine pairs loose lines into rectangles that fit one. Each rectangle found is stored,
' rounded and without repeats, as a lower-left to upper-right point pair in the caller's
' DrawingPtDic. DrawingFrameSegmentation then names each frame, draws its outline and shows the
' results; ReadXml must run first, since every matching step reads DrawingFrameSizeList.
Imports BelneVia
Imports BelneVia.Command
Imports MxDrawXLib
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxGraphic

Public Class GetDrawingFrameBorder
    Inherits ExcuteSingleSubCmdBase
    Public DrawingSizeList As List(Of DrawingFrame)
    ''' <summary>
    ''' Known frame sizes, each loaded twice by ReadXml with height and width swapped so that
    ''' matching ignores orientation; read by GetRightDrawing and GetRightLine.
    ''' </summary>
    Private DrawingFrameSizeList As List(Of DrawingFrame)
    Private tvwDrawingList As TreeView
    Private mxCadObj As AxMxDrawXLib.AxMxDrawX
    ''' <summary>
    ''' One frame size with a match tolerance; both tests use a strict less-than, so with the
    ''' default tolerance of 100 a difference of exactly 100 does not match.
    ''' </summary>
    Public Class DrawingFrame
        Public name As String
        Public Height As Double
        Public Width As Double
        Public precision As Double = 100
        ''' <summary>
        ''' True when a single length, such as one side of a frame, is near either dimension; used
        ''' to pick candidate sizes for a loose line. Example: Height 600, Width 900 and num 950
        ''' give |950-900| = 50 &lt; 100, so it matches.
        ''' </summary>
        Public Function IsMateHOrW(num As Double) As Boolean
            If Math.Abs(num - Height) < precision OrElse Math.Abs(num - Width) < precision Then
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Needs both dimensions near, h against Height and w against Width, so orientation matters
        ''' here; the swapped copies made by ReadXml cover the rotated case.
        ''' </summary>
        Public Function IsMate(h As Double, w As Double) As Boolean
            If Math.Abs(h - Height) < precision AndAlso Math.Abs(w - Width) < precision Then
                Return True
            End If
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Callers pass the tree view, the mode and the segmentation arguments in inObjs(0) to
    ''' inObjs(2); found frames are appended to the arguments' DrawingPtDic, which may already hold
    ''' entries.
    ''' </summary>
    Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
        projUiManage.GuidanceTool.SetInfo("获取图纸边框")
        Dim tipForm = New TipFrm("获取图纸边框", 160, projUiManage.MainForm)
        tipForm.Show(projUiManage.MainForm)
        ' Loads the frame sizes first, since every matching step below reads DrawingFrameSizeList.
        ReadXml()
        Me.tvwDrawingList = inObjs(0)
        Dim mode As Integer = inObjs(1)
        Dim para As RenraRio.CxEvent.DrawingFrameSegmentationArgs = inObjs(2)
        Dim ptStartSelectionSet As MxDrawPoint = New MxDrawPointClass
        Dim ptEndSelectionSet As MxDrawPoint = New MxDrawPointClass
        ' Start at the opposite extremes so that the first bounding box seen replaces them.
        Dim minStartx As Double = Double.MaxValue
        Dim minStarty As Double = Double.MaxValue
        Dim maxEndx As Double = Double.MinValue
        Dim maxEndy As Double = Double.MinValue
        ' Mode 0 uses the union of the boxes of the user's selected entities; any other mode uses
        ' the extents of the whole database.
        If mode = 0 Then
            Dim CxMxDrawSelectionSet As MxDrawSelectionSet
            CxMxDrawSelectionSet = New MxDrawSelectionSetClass
            CxMxDrawSelectionSet.Select(MCAD_McSelect.mcSelectionSetUserSelect, Nothing, Nothing, Nothing)
            ' An empty selection ends the command before any search or progress bar.
            If CxMxDrawSelectionSet.Count = 0 Then
                '没有实体被选中
                ExcuteCmdManager.CloseEndExcute()
                projUiManage.GuidanceTool.SetInfo("没有实体被选中")
                Exit Sub
            End If
            For i As Integer = 0 To CxMxDrawSelectionSet.Count - 1
                CxMxDrawSelectionSet.Item(i).GetBoundingBox(ptStartSelectionSet, ptEndSelectionSet)
                ' Entities that give no bounding box are left out of the union.
                If ptStartSelectionSet Is Nothing Then
                    Continue For
                End If
                If (minStartx > ptStartSelectionSet.x) Then
                    minStartx = ptStartSelectionSet.x
                End If
                If (minStarty > ptStartSelectionSet.y) Then
                    minStarty = ptStartSelectionSet.y
                End If
                If (maxEndx < ptEndSelectionSet.x) Then
                    maxEndx = ptEndSelectionSet.x
                End If
                If (maxEndy < ptEndSelectionSet.y) Then
                    maxEndy = ptEndSelectionSet.y
                End If
            Next
            ' Widen the union by 100 on each side so that frame lines lying on the edge of the
            ' selection still fall inside the search window. Example: union (0,0)-(900,600)
            ' becomes (-100,-100)-(1000,700).
            ptStartSelectionSet.x = minStartx - 100.0#
            ptStartSelectionSet.y = minStarty - 100.0#
            ptEndSelectionSet.x = maxEndx + 100.0#
            ptEndSelectionSet.y = maxEndy + 100.0#
        Else
            Dim bounds(3) As Double
            projDBManage.DrawingCadObj.GetMcDbDatabaseBound(bounds(0), bounds(1), bounds(2), bounds(3))
            ptStartSelectionSet = GraphicConstruct.ConstructPoint(bounds(0), bounds(1), 0.0#)
            ptEndSelectionSet = GraphicConstruct.ConstructPoint(bounds(2), bounds(3), 0.0#)
        End If
        mxCadObj = Me.mxCadObj
        mxCadObj.ZoomWindow(ptStartSelectionSet.x, ptStartSelectionSet.y, ptEndSelectionSet.x, ptEndSelectionSet.y)
        Dim bar As FormProgress = New FormProgress
        bar.StartProgress("正在处理")
        ' Candidates come from three queries over the same window: blocks on the frame border
        ' layer, and two separate lists of all entities with no layer filter, one treated as
        ' polylines and one as lines, so each can be pruned on its own.
        Dim listBlock As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfRect(ptStartSelectionSet, ptEndSelectionSet, "", GraphicLayer.GetDrawingFrameBorder, True, False)
        Dim lstPolyline As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfRect(ptStartSelectionSet, ptEndSelectionSet, "", "", True, False)
        Dim listLine As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfRect(ptStartSelectionSet, ptEndSelectionSet, "", "", True, False)
        ' First pass keeps border-layer entities sized like a frame and removes from both other
        ' lists whatever lies inside them, their own copies included, so neither the frame nor its
        ' contents is matched again.
        Dim listLayer As List(Of MxDrawEntity) = GetRightDrawing(listBlock, lstPolyline, listLine)
        ' Second pass treats the leftover entities as frame candidates and strips whatever lies
        ' inside them from the line list; with Nothing as the third list only that one list is
        ' pruned.
        Dim listcc As List(Of MxDrawEntity) = GetRightDrawing(lstPolyline, listLine, Nothing)
        listLayer.AddRange(listcc)
        For Each item In listLayer
            Dim isContince As Boolean = True
            Dim A1 As MxDrawPoint = New MxDrawPoint
            Dim A2 As MxDrawPoint = New MxDrawPoint
            item.GetBoundingBox(A1, A2)
            Dim startPoint As MxDrawPoint = New MxDrawPoint()
            Dim endPoint As MxDrawPoint = New MxDrawPoint()
            ' Corners are rounded to whole units before storing, so the duplicate check below
            ' compares exact values and frames found again with only fractional differences
            ' collapse into one entry.
            startPoint.x = Math.Round(A1.x)
            startPoint.y = Math.Round(A1.y)
            startPoint.z = Math.Round(A1.z)
            endPoint.x = Math.Round(A2.x)
            endPoint.y = Math.Round(A2.y)
            endPoint.z = Math.Round(A2.z)
            ' Keys are new point objects, so the dictionary itself can't catch a repeat;
            ' coordinates are compared by hand, ignoring z.
            For Each item1 As KeyValuePair(Of MxDrawPoint, MxDrawPoint) In para.DrawingPtDic
                If (item1.Key.x = startPoint.x AndAlso item1.Key.y = startPoint.y AndAlso item1.Value.x = endPoint.x AndAlso item1.Value.y = endPoint.y) Then
                    isContince = False
                End If
            Next
            If isContince Then
                para.DrawingPtDic.Add(startPoint, endPoint)
            End If
        Next
        ' Lines left after both pruning passes are paired into frames drawn as separate segments.
        GetRightLine(listLine, para.DrawingPtDic)
        DrawingFrameSegmentation(para.DrawingPtDic)
        bar.EndProgress()
    End Sub
    ''' <summary>
    ''' For each line whose length is near a side of some known size, looks at border-layer entities
    ''' near either end point for another line, takes the box around both lines' four end points,
    ''' and stores it if it fits a candidate size. Example: (0,0)-(900,0) fits Width 900 of a 600 by
    ''' 900 size; neighbour (0,0)-(0,600) gives box width 900 and height 600, which IsMate accepts
    ''' through the swapped 900 by 600 entry.
    ''' </summary>
    Public Sub GetRightLine(listLine As List(Of MxDrawEntity), ByRef DrawingPtDic As Dictionary(Of MxDrawPoint, MxDrawPoint))
        For Each item As MxDrawEntity In listLine
            If TypeOf item Is MxDrawLine Then
                Dim lineDrawing As MxDrawLine = item
                Dim Amwidth As Double = lineDrawing.StartPoint.DistanceTo(lineDrawing.EndPoint)
                Dim isGetLine As Boolean = False
                ' Only sizes with a side that fits this line's length are tried later.
                Dim GetSizeList As New List(Of DrawingFrame)
                For Each iteam2 In DrawingFrameSizeList
                    If iteam2.IsMateHOrW(Amwidth) Then
                        isGetLine = True
                        GetSizeList.Add(iteam2)
                    End If
                Next
                If isGetLine Then
                    Dim lstEntity As List(Of MxDrawEntity) = GraphicFilter.GetEntityByPoint1(lineDrawing.StartPoint, 100, "", GraphicLayer.GetDrawingFrameBorder).ToList
                    lstEntity.AddRange(GraphicFilter.GetEntityByPoint1(lineDrawing.EndPoint, 100, "", GraphicLayer.GetDrawingFrameBorder).ToList)
                    For i As Integer = 0 To lstEntity.Count - 1
                        Dim item1 = lstEntity(i)
                        If TypeOf item1 Is MxDrawLine Then
                            ' The query around the end points finds the line itself as well, so it
                            ' is skipped.
                            If item1.ObjectID = item.ObjectID Then
                                Continue For
                            End If
                            Dim lineDrawing1 As MxDrawLine = item1
                            Dim startPoint As MxDrawPoint = New MxDrawPoint
                            Dim endPoint As MxDrawPoint = New MxDrawPoint
                            startPoint.x = {lineDrawing.StartPoint.x, lineDrawing.EndPoint.x, lineDrawing1.StartPoint.x, lineDrawing1.EndPoint.x}.Min()
                            startPoint.y = {lineDrawing.StartPoint.y, lineDrawing.EndPoint.y, lineDrawing1.StartPoint.y, lineDrawing1.EndPoint.y}.Min()
                            endPoint.x = {lineDrawing.StartPoint.x, lineDrawing.EndPoint.x, lineDrawing1.StartPoint.x, lineDrawing1.EndPoint.x}.Max()
                            endPoint.y = {lineDrawing.StartPoint.y, lineDrawing.EndPoint.y, lineDrawing1.StartPoint.y, lineDrawing1.EndPoint.y}.Max()
                            ' Two collinear lines give a box with no width or height, which can't
                            ' be a frame.
                            If (endPoint.x - startPoint.x = 0) OrElse (endPoint.y - startPoint.y = 0) Then
                                Continue For
                            End If
                            ' At most one frame is stored per line: the first size that fits and
                            ' isn't already stored ends the search over neighbours.
                            Dim frameAdded As Boolean = False
                            For Each ite In GetSizeList
                                If ite.IsMate(endPoint.x - startPoint.x, endPoint.y - startPoint.y) Then
                                    Dim isContince As Boolean = True
                                    ' Rounding comes before the duplicate check, as for blocks and
                                    ' polylines, so a frame found both ways compares equal.
                                    startPoint.x = Math.Round(startPoint.x)
                                    startPoint.y = Math.Round(startPoint.y)
                                    startPoint.z = Math.Round(startPoint.z)
                                    endPoint.x = Math.Round(endPoint.x)
                                    endPoint.y = Math.Round(endPoint.y)
                                    endPoint.z = Math.Round(endPoint.z)
                                    For Each item11 As KeyValuePair(Of MxDrawPoint, MxDrawPoint) In DrawingPtDic
                                        If (item11.Key.x = startPoint.x AndAlso item11.Key.y = startPoint.y AndAlso item11.Value.x = endPoint.x AndAlso item11.Value.y = endPoint.y) Then
                                            isContince = False
                                        End If
                                    Next
                                    If isContince Then
                                        DrawingPtDic.Add(startPoint, endPoint)
                                        frameAdded = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If frameAdded Then
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Reads frame sizes from Resources/MappingOfLayerInfo.xml beside the executing assembly; each
    ''' child of root/Info gives name, Height and Width attributes and is added as given and again
    ''' with the sides swapped.
    ''' </summary>
    Public Sub ReadXml()
        Dim dir As String = System.IO.Path.GetDirectoryName([System].Reflection.Assembly.GetExecutingAssembly().Location)
        Dim xmlDoc As New Xml.XmlDocument
        xmlDoc.Load(dir & "/Resources/MappingOfLayerInfo.xml")
        If xmlDoc Is Nothing Then
            Exit Sub
        End If
        Dim MappingOfLayerInfo As List(Of String) = New List(Of String)
        Dim xmlroots As Xml.XmlElement = xmlDoc.SelectSingleNode("root/Info")
        Dim DicOfMapping As Dictionary(Of String, String) = New Dictionary(Of String, String)
        For Each item1 As Xml.XmlElement In xmlroots.ChildNodes
            ' A child whose attributes won't convert to Double is skipped by the empty Catch; the
            ' conversion fails before the first Add, so neither copy is stored.
            Try
                Dim DrawingFrameCanshu As DrawingFrame = New DrawingFrame
                DrawingFrameCanshu.name = item1.GetAttribute("name")
                DrawingFrameCanshu.Height = item1.GetAttribute("Height")
                DrawingFrameCanshu.Width = item1.GetAttribute("Width")
                DrawingFrameSizeList.Add(DrawingFrameCanshu)
                Dim DrawingFrameCanshu1 As DrawingFrame = New DrawingFrame
                DrawingFrameCanshu1.name = item1.GetAttribute("name")
                DrawingFrameCanshu1.Height = item1.GetAttribute("Width")
                DrawingFrameCanshu1.Width = item1.GetAttribute("Height")
                DrawingFrameSizeList.Add(DrawingFrameCanshu1)
            Catch ex As Exception

            End Try
        Next
    End Sub
    ''' <summary>
    ''' Returns the entities of listBlock whose bounding box fits a known size, in input order. For
    ''' each match it removes, in place, every entity of listPolyline, and of listLine when given,
    ''' whose box lies inside the match's box widened by 10 on each side. Each entity is added at
    ''' most once, since the size loop stops at the first fit.
    ''' </summary>
    Public Function GetRightDrawing(listBlock As List(Of MxDrawEntity), listPolyline As List(Of MxDrawEntity), listLine As List(Of MxDrawEntity)) As List(Of MxDrawEntity)
        Dim NewListBlock = New List(Of MxDrawEntity)
        For Each item As MxDrawEntity In listBlock
            Dim A1 As MxDrawPoint = New MxDrawPoint
            Dim A2 As MxDrawPoint = New MxDrawPoint
            item.GetBoundingBox(A1, A2)
            If A1 Is Nothing OrElse A2 Is Nothing Then
                Continue For
            End If
            For Each iteam2 In DrawingFrameSizeList
                If iteam2.IsMate(A2.x - A1.x, A2.y - A1.y) Then
                    NewListBlock.Add(item)
                    ' Index loop rather than For Each because items are removed while walking; the
                    ' index only advances when nothing is removed.
                    Dim i As Integer = 0
                    While i < listPolyline.Count
                        Dim item1 = listPolyline(i)
                        Dim lineDrawing1 As MxDrawPoint = New MxDrawPoint
                        Dim lineDrawing2 As MxDrawPoint = New MxDrawPoint
                        item1.GetBoundingBox(lineDrawing1, lineDrawing2)
                        ' Containment test with a tolerance of 10: the lower-left corner may be at
                        ' most 10 below or left of the frame's, the upper-right at most 10 above
                        ' or right. Example: frame (0,0)-(900,600) removes an entity with box
                        ' (-5,0)-(905,600).
                        If lineDrawing1.x >= A1.x - 10 AndAlso lineDrawing1.y >= A1.y - 10 AndAlso lineDrawing2.y <= A2.y + 10 AndAlso lineDrawing2.x <= A2.x + 10 Then
                            listPolyline.RemoveAt(i)
                        Else
                            i = i + 1
                        End If
                    End While
                    If Not listLine Is Nothing Then
                        i = 0
                        While i < listLine.Count
                            Dim item1 = listLine(i)
                            Dim lineDrawing1 As MxDrawPoint = New MxDrawPoint
                            Dim lineDrawing2 As MxDrawPoint = New MxDrawPoint
                            item1.GetBoundingBox(lineDrawing1, lineDrawing2)
                            If lineDrawing1.x >= A1.x - 10 AndAlso lineDrawing1.y >= A1.y - 10 AndAlso lineDrawing2.y <= A2.y + 10 AndAlso lineDrawing2.x <= A2.x + 10 Then
                                listLine.RemoveAt(i)
                            Else
                                i = i + 1
                            End If
                        End While
                    End If
                    Exit For
                End If
            Next
        Next
        Return NewListBlock
    End Function
    Public Property mChangeInterface1 As ChangeInterface1
    Public Property mCurrceNode As TreeNode

    ''' <summary>
    ''' Renames repeated drawing names: for each entry, every other entry with the same name gets a
    ''' suffix with a running count K, and DrawingNum follows. Example: three entries named A become
    ''' A, A(错)_1) and A(错)_2), since the first is seen first and renamed ones no longer match.
    ''' </summary>
    Private Sub ExcludeSameName(pDrawingType As List(Of DrawingType))
        For Each item In pDrawingType
            Dim K As Integer = 0
            For Each item1 In pDrawingType
                ' Equal hash codes are taken as the entry itself and skipped.
                If item.GetHashCode = item1.GetHashCode Then
                    Continue For
                End If
                If item.DrawingName = item1.DrawingName Then
                    K = K + 1
                    item1.DrawingName = item1.DrawingName & "(错)_" & K & ")"
                    item1.DrawingNum = item1.DrawingName
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Hands the stored frame corners, with the keyword item chosen by the filter "Sure = 1", to
    ''' GetBorder to read each frame's drawing name, then draws an outline for each result, builds
    ''' the list rows and shows them in a form tied to the tree's selected node.
    ''' </summary>
    Sub DrawingFrameSegmentation(DrawingPtDic As Dictionary(Of MxDrawPoint, MxDrawPoint))
        Dim pKeyWordItem = projDBManage.SystemDb.TuMingMatchKeyWord.GetTuMingMatchKeyWordItem("Sure = 1")
        Dim instance = New DorroVio.GetBorder()
        Dim Data = instance.GetDrawingFrameSegmentation(mxCadObj, DrawingPtDic, pKeyWordItem.Regex, pKeyWordItem.UnRegex, pKeyWordItem.Sure, True)
        Dim pDrawingType = New List(Of DrawingType)
        Dim lstShowLine = New List(Of MxDrawEntity)
        For Each item In Data
            Dim p = New DrawingType
            ' The name is looked up for its floor and type: the pair's Key becomes FloorNum and
            ' its Value GouJian.
            Dim strKey = projDBManage.SystemDb.GetFloorAndTypeByName(item.StrTuming)
            Dim ps = New MxDrawPoint
            Dim pq = New MxDrawPoint
            ' Key is the lower-left and Value the upper-right corner, so pq is the upper-left and
            ' ps the lower-right. Example: Key (0,0) and Value (900,600) give pq (0,600) and ps
            ' (900,0).
            pq.x = item.Keyvalue.Key.x
            pq.y = item.Keyvalue.Value.y
            ps.x = item.Keyvalue.Value.x
            ps.y = item.Keyvalue.Key.y
            Dim psArray = BelneVia.Geometry.FMMath.TwoLineToPs(item.Keyvalue.Key, ps, pq, item.Keyvalue.Value)
            Dim lwcnew As MxDrawPolyline
            ' The outline is drawn as a closed polyline with constant width 300 on the drawing
            ' bound layer and kept for the form.
            Dim objectid = mxCadObj.DrawEntity(RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(psArray, True))
            lwcnew = mxCadObj.ObjectIdToObject(objectid)
            lwcnew.LineType = "ByLayer"
            lwcnew.ConstantWidth = 300
            lwcnew.Layer = CxDrawingManageDb.GetDrawingBoundLayer
            lstShowLine.Add(lwcnew)

            p.DrawingName = item.StrTuming
            p.FloorNum = strKey.Key
            p.GouJian = strKey.Value
            p.Keyvalue = item.Keyvalue
            p.DrawingNum = item.StrTuming
            pDrawingType.Add(p)
        Next
        mxCadObj.UpdateDisplay()
        ' Names are made unique only after all rows are built, so each repeat is checked against
        ' the full list.
        ExcludeSameName(pDrawingType)
        Dim pfrmDrawingList3 = New frmDrawingList3
        pfrmDrawingList3.mxCadObj = mxCadObj
        pfrmDrawingList3.GridControl1.DataSource = pDrawingType

        pfrmDrawingList3.NodeDrawing = tvwDrawingList.SelectedNode
        pfrmDrawingList3.EntityList = instance.EntityList
        ' The drawn outlines are appended to the entity list taken from GetBorder, so the form
        ' gets both.
        pfrmDrawingList3.EntityList.AddRange(lstShowLine)
        If pfrmDrawingList3.Visible Then

        Else
            pfrmDrawingList3.Show(mxCadObj)
        End If
        tvwDrawingList.ExpandAll()

    End Sub
    ''' <summary>
    ''' Orders DrawingType entries by the integer before the first comma of FloorNum; an empty
    ''' FloorNum on either side counts as equal. Example: "3,5" against "12" compares 3 with 12 and
    ''' returns -1.
    ''' </summary>
    Private Class Test
        Implements IComparer(Of DrawingType)
        Public Function Compare(x As DrawingType, y As DrawingType) As Integer Implements IComparer(Of DrawingType).Compare
            If x.FloorNum = "" OrElse y.FloorNum = "" Then
                Return 0
            End If
            Dim p = x.FloorNum.Split(","c)
            Dim XFload As Integer = p(0)
            Dim p1 = y.FloorNum.Split(","c)
            Dim YFload As Integer = p1(0)
            If XFload > YFload Then
                Return 1
            ElseIf XFload < YFload Then
                Return -1
            Else
                Return 0
            End If
        End Function
    End Class
End Class
