' Splits the current drawing into separate drawing frames and lists them for the user.
' CommandRunning takes the union bounding box of the selected entities and passes it to
' PlaneSegmentation on a new GetPlanBorder built with the given TreeView. PlaneSegmentation gets
' frames from DorroVio.GetBorder and draws an outline for each. It records them as DrawingType
' items under the current or selected tree node, groups and floor-sorts them, makes duplicate
' names unique and shows them in frmDrawingList2. When mCurrceNode is set, it takes the place of
' the tree's selected node throughout.
Imports BelneVia.Geometry
Imports BelneVia.Command
Imports RenraRio.DB

Partial Public Class GetPlanBorder
    Inherits ExcuteSingleSubCmdBase
    ''' <summary>
    ''' Tree whose selected node supplies Level and ParentID when mCurrceNode is Nothing; that
    ''' node's Name must parse as an integer.
    ''' </summary>
    Private tvwDrawingList As System.Windows.Forms.TreeView
    Private mxCadObj As AxMxDrawXLib.AxMxDrawX
    Public Property mChangeInterface1 As ChangeInterface1
    ''' <summary>
    ''' When set, PlaneSegmentation selects this node, uses it as the parent of every frame and
    ''' hands it to the list form.
    ''' </summary>
    Public Property mCurrceNode As System.Windows.Forms.TreeNode
    ''' <summary>
    ''' Expects inObjs(0) to be the drawing-list TreeView. On an empty selection the command is
    ''' closed and a message shown, so PlaneSegmentation does not run.
    ''' </summary>
    Protected Overrides Sub CommandRunning(ByVal id As Short,
                                           ByVal ParamArray inObjs() As Object)
        Dim MapselectEntSet As New MxDrawXLib.MxDrawSelectionSet
        MapselectEntSet.Select(CType(8, MxDrawXLib.MCAD_McSelect), Nothing, Nothing, Nothing)
        If MapselectEntSet.Count = 0 Then
            ExcuteCmdManager.CloseEndExcute()
            projUiManage.GuidanceTool.SetInfo("绘图范围内没有" & "图纸")
            Exit Sub
        End If
        Dim regionMinpt As New MxDrawXLib.MxDrawPoint
        Dim regionMaxpt As New MxDrawXLib.MxDrawPoint
        ' Start at the opposite extremes so the first bounding box found replaces them; entities
        ' whose box comes back Nothing are skipped.
        Dim MinX As Double = Double.MaxValue
        Dim MinY As Double = MinX
        Dim MaxX As Double = Double.MinValue
        Dim MaxY As Double = MaxX
        '先求得实体的包围盒
        For i As Integer = 0 To MapselectEntSet.Count - 1
            MapselectEntSet.Item(i).GetBoundingBox(regionMinpt, regionMaxpt)
            If regionMinpt Is Nothing Then Continue For
            ' Grow the running box to cover this entity; e.g. boxes (0,0)-(5,5) and (3,-2)-(8,4)
            ' give (0,-2)-(8,5).
            If MinX > regionMinpt.x Then MinX = regionMinpt.x
            If MinY > regionMinpt.y Then MinY = regionMinpt.y
            If MaxX < regionMaxpt.x Then MaxX = regionMaxpt.x
            If MaxY < regionMaxpt.y Then MaxY = regionMaxpt.y
        Next
        ' The final box is written into these point objects, creating them if the last
        ' GetBoundingBox left them Nothing.
        If regionMinpt Is Nothing Then regionMinpt = New MxDrawXLib.MxDrawPoint
        If regionMaxpt Is Nothing Then regionMaxpt = New MxDrawXLib.MxDrawPoint
        regionMinpt.x = MinX
        regionMinpt.y = MinY
        regionMaxpt.x = MaxX
        regionMaxpt.y = MaxY
        Dim tvwList As System.Windows.Forms.TreeView = inObjs(0)
        Dim getborder As New GetPlanBorder(mxCadObj, tvwList, "<2,BD")

        getborder.PlaneSegmentation(regionMinpt, regionMaxpt)

    End Sub
    ''' <summary>
    ''' Walks a block's entities recursively and adds to the ByRef counters without resetting them.
    ''' signCount counts every entity, pcCount circles, textCount texts, and plCount lines and
    ''' polylines. ptCount counts texts, and ptTcount attributes, whose string contains a D
    ''' anywhere, since the pattern is unanchored and \S* may be empty.
    ''' </summary>
    Private Sub BlockIsTextAndCircle(ByVal blockObj As MxDrawXLib.MxDrawBlockReference,
                                         ByRef pcCount As Integer,
                                         ByRef ptCount As Integer,
                                         ByRef ptTcount As Integer,
                                         ByRef signCount As Integer,
                                         ByRef textCount As Integer,
                                         ByRef plCount As Integer)
        Dim blockRecordIterator As MxDrawXLib.MxDrawBlockTableRecordIterator = blockObj.BlockTableRecord.NewIterator
        '循环遍历块表记录重的所有实体
        blockRecordIterator.Start(True, True)
        While Not blockRecordIterator.Done
            signCount = signCount + 1
            If TypeOf blockRecordIterator.GetEntity Is MxDrawXLib.MxDrawBlockReference Then '判断是否是嵌套块
                Dim tempBref As MxDrawXLib.MxDrawBlockReference = blockRecordIterator.GetEntity
                BlockIsTextAndCircle(tempBref, pcCount, ptCount, ptTcount, signCount, textCount, plCount)
                ' Nested blocks are counted first, then exploded and erased, so this walk changes
                ' the drawing itself.
                tempBref.Explode()
                tempBref.Erase()
            ElseIf TypeOf (blockRecordIterator.GetEntity) Is MxDrawXLib.MxDrawCircle Then
                pcCount += 1
            ElseIf TypeOf (blockRecordIterator.GetEntity) Is MxDrawXLib.MxDrawText Then
                textCount += 1
                Dim temp_bt As MxDrawXLib.MxDrawText = blockRecordIterator.GetEntity
                If System.Text.RegularExpressions.Regex.IsMatch(temp_bt.TextString.Trim(), "D\S*") Then
                    ptCount += 1
                End If
            ElseIf TypeOf (blockRecordIterator.GetEntity) Is MxDrawXLib.MxDrawLine Then
                plCount += 1
            ElseIf TypeOf (blockRecordIterator.GetEntity) Is MxDrawXLib.MxDrawPolyline Then
                plCount += 1
            End If
            blockRecordIterator.Step(True, True)
        End While
        ' Attributes belong to the reference, not the block record, so they are checked
        ' separately; nested references add theirs through the recursion.
        For i As Integer = 0 To blockObj.AttributeCount - 1
            If System.Text.RegularExpressions.Regex.IsMatch(blockObj.AttributeItem(i).TextString, "D\S*") Then
                ptTcount += 1
            End If
        Next
    End Sub
    ''' <summary>
    ''' Renames duplicates in place: for each item, every other item with the same name gets -n案
    ''' appended, n counting matches for that item. Three items named A become A, A-1案, A-2案, so
    ''' list order decides which one keeps the plain name.
    ''' </summary>
    Private Sub ExcludeSameName(ByVal pDrawingType As List(Of DrawingType))
        For Each item As DrawingType In pDrawingType
            Dim samenum As Integer = 0
            For Each item1 As DrawingType In pDrawingType
                ' DrawingType does not override GetHashCode, so this skips the item itself by its
                ' default object hash.
                If item.GetHashCode = item1.GetHashCode Then
                    Continue For
                End If
                If item.DrawingName = item1.DrawingName Then
                    samenum = samenum + 1
                    item1.DrawingName = item1.DrawingName & "-" & CStr(samenum) & "案"
                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' Runs the split over the box between the two points. The progress form is ended before either
    ''' result path, and an empty result offers a restart instead of opening the list.
    ''' </summary>
    Public Sub PlaneSegmentation(ByVal regionMinpt As MxDrawXLib.MxDrawPoint,
                                ByVal regionMaxpt As MxDrawXLib.MxDrawPoint)
        If mCurrceNode IsNot Nothing Then
            tvwDrawingList.SelectedNode = mCurrceNode
        End If

        Dim matchSureKeyWordItem As TuMingMatchKeyWordItem = projDBManage.SystemDb.TuMingMatchKeyWord.GetTuMingMatchKeyWordItem(TuMingTypeEnum.ShunXuTuMing)
        Dim progress As New FormProgress
        progress.StartProgress("图纸划分")

        Dim GetDrawingBorder As New DorroVio.GetBorder
        GetDrawingBorder.DisAxisToBz = projDBManage.ProjectDefaultDb.Parameter(BuildParameter.Axis_AxisToDim_MaxDist).AsDouble
        Dim selbo As List(Of DorroVio.GetBorder.OutPutData) = GetDrawingBorder.GetPlaneSegmentation(mxCadObj, regionMinpt, regionMaxpt, matchSureKeyWordItem.Regex, matchSureKeyWordItem.UnRegex,
                                                                               matchSureKeyWordItem.Sure, True)
        progress.SetProgress("图纸划分", selbo.Count)

        Dim selode As System.Windows.Forms.TreeNode = tvwDrawingList.SelectedNode
        Dim lstDrawingType As New List(Of DrawingType)
        For Each item As DorroVio.GetBorder.OutPutData In selbo
            Dim MyDrawingType As New DrawingType
            Dim floorAndType As KeyValuePair(Of String, String) = projDBManage.SystemDb.GetFloorAndTypeByName(item.StrTuming)
            Dim lpt As New MxDrawXLib.MxDrawPoint
            Dim rpt As New MxDrawXLib.MxDrawPoint
            ' Build the remaining corners from the opposite corners Key and Value; e.g. Key (0,0)
            ' and Value (10,5) give lpt (0,5) and rpt (10,0).
            lpt.x = item.Keyvalue.Key.x
            lpt.y = item.Keyvalue.Value.y

            rpt.x = item.Keyvalue.Value.x
            rpt.y = item.Keyvalue.Key.y
            Dim pts As MxDrawXLib.MxDrawPoints
            pts = FMMath.TwoLineToPs(item.Keyvalue.Key, rpt, lpt, item.Keyvalue.Value)
            ' Each frame gets a drawn outline on the bound layer with width 300; its handle is
            ' kept in judgePolyLine.
            Dim jigid As Long = Me.mxCadObj.DrawEntity(RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(pts, True))
            Dim polyjig As MxDrawXLib.MxDrawPolyline = Me.mxCadObj.ObjectIdToObject(jigid)
            polyjig.LineType = strHATCH
            polyjig.ConstantWidth = 300
            polyjig.Layer = CxDrawingManageDb.GetDrawingBoundLayer()
            MyDrawingType.DrawingName = item.StrTuming
            MyDrawingType.FloorNum = floorAndType.Key
            MyDrawingType.GouJian = floorAndType.Value
            MyDrawingType.Keyvalue = item.Keyvalue
            ' Both branches store the same handle; only the node giving Level and ParentID
            ' differs, and its Name must be numeric for CInt.
            If mCurrceNode Is Nothing Then
                MyDrawingType.Level = selode.Level
                MyDrawingType.ParentID = CInt(selode.Name)
                MyDrawingType.judgePolyLine = polyjig.Handle
            Else

                MyDrawingType.Level = mCurrceNode.Level
                MyDrawingType.ParentID = CInt(mCurrceNode.Name)
                MyDrawingType.judgePolyLine = polyjig.Handle
            End If
            lstDrawingType.Add(MyDrawingType)


        Next
        mxCadObj.UpdateDisplay()

        Dim lstCanShu1 As New List(Of DrawingType)
        Dim lstCanShu2 As New List(Of DrawingType)
        Dim lstCanShu3 As New List(Of DrawingType)
        Dim lstCanShu4 As New List(Of DrawingType)
        Dim lstkeypt As New List(Of DrawingType)
        Dim lstSY As New List(Of DrawingType)
        Dim lstOther As New List(Of DrawingType)
        ' Bucket by the first matching name keyword in this fixed order; a name holding several
        ' keywords goes only to the earliest bucket, and unmatched names fall to lstOther.
        For Each item As DrawingType In lstDrawingType
            If item.DrawingName.Contains(strGTPLAN) Then
                lstCanShu1.Add(item)
            ElseIf item.DrawingName.Contains(strSCPLAN) Then
                lstCanShu2.Add(item)
            ElseIf item.DrawingName.Contains(strJDJ) Then
                lstCanShu3.Add(item)
            ElseIf item.DrawingName.Contains(strJMJ) Then
                lstCanShu4.Add(item)
            ElseIf item.DrawingName.Contains(strKEY) Then
                lstkeypt.Add(item)
            ElseIf item.DrawingName.Contains("售楼") Then
                lstSY.Add(item)
            Else
                lstOther.Add(item)
            End If
        Next

        ' Each bucket is sorted by leading floor number before concatenation, which fixes the
        ' order in which ExcludeSameName meets duplicates.
        Dim drawingOrderby As New Test
        lstCanShu1.Sort(drawingOrderby)
        lstCanShu2.Sort(drawingOrderby)
        lstCanShu3.Sort(drawingOrderby)
        lstCanShu4.Sort(drawingOrderby)
        lstkeypt.Sort(drawingOrderby)
        lstSY.Sort(drawingOrderby)
        lstOther.Sort(drawingOrderby)

        Dim lstDrawings As New List(Of DrawingType)
        lstDrawings.AddRange(lstCanShu1)
        lstDrawings.AddRange(lstCanShu2)
        lstDrawings.AddRange(lstCanShu3)
        lstDrawings.AddRange(lstCanShu4)
        lstDrawings.AddRange(lstkeypt)
        lstDrawings.AddRange(lstSY)
        lstDrawings.AddRange(lstOther)
        ExcludeSameName(lstDrawings)
        progress.EndProgress()
        ' With no frames a dialog is shown; a No answer launches frmSetSplitDrawingName, first
        ' prompting when the active node is at level 0.
        If lstDrawings.Count = 0 Then

            projUiManage.GuidanceTool.SetInfo("提示：无时间图。")
            Dim msgform As New SpliteMsgForm("划分图纸后，各节点下的图纸已存在，将删除数据库中已打开的图纸，请重新开始工作流程?", "", "添加", Nothing, Nothing)
            msgform.ShowDialog(mxCadObj)
            If msgform.result = MsgBoxResult.No Then

                If projUiManage.ActivityDwgNode.NetNode.Level = 0 Then
                    MsgBox("请选择单体标识点", MsgBoxStyle.Information, "提示")
                End If
                ExcuteCmdManager.Excute(projDBManage.DrawingCadObj, GetType(frmSetSplitDrawingName), Me, False)
            End If

            Exit Sub
        End If

        Dim frm As New frmDrawingList2
        frm.mxCadObj = Me.mxCadObj
        frm.GetBoder = Me
        ' The grid shows the renamed items sorted by name, so bucket order only decides which
        ' duplicate kept the original name.
        frm.GridControl1.DataSource = lstDrawings.OrderBy(Function(x) x.DrawingName).ToList
        ' Without mCurrceNode the form gets a node only when the selected node is at level 1.
        If mCurrceNode Is Nothing Then
            If Me.tvwDrawingList.SelectedNode.Level = 1 Then
                frm.NodeDrawing = Me.tvwDrawingList.SelectedNode
            End If
        Else
            frm.NodeDrawing = mCurrceNode
        End If
        If frm.Visible = False Then
            frm.Show(Me.mxCadObj)
        End If
        tvwDrawingList.ExpandAll()

    End Sub
    ''' <summary>
    ''' Orders frames by the integer before the first comma of FloorNum; e.g. "3,5" sorts before
    ''' "10" since 3 &lt; 10, equal floors compare as 0, and an empty FloorNum sorts after any
    ''' non-empty one.
    ''' </summary>
    Private Class Test
        Implements IComparer(Of DrawingType)

        Public Function Compare(x As DrawingType, y As DrawingType) As Integer Implements IComparer(Of DrawingType).Compare
            ' A frame without a floor sorts after every frame that has one.
            If x.FloorNum = "" OrElse y.FloorNum = "" Then
                Return If(x.FloorNum = "", If(y.FloorNum = "", 0, 1), -1)
            End If
            Dim xParts As String() = x.FloorNum.Split(","c)
            Dim xFloor As Integer = CInt(xParts(0))
            Dim yParts As String() = y.FloorNum.Split(","c)
            Dim yFloor As Integer = CInt(yParts(0))
            If xFloor > yFloor Then
                Return 1
            ElseIf xFloor < yFloor Then
                Return -1
            Else
                Return 0
            End If
        End Function
    End Class
End Class
