' Finds pairs of components of the same type on the same floor whose outlines overlap by more than
' a set percentage, and lists them in a grid. The grid lets the user zoom to either member of a
' pair, erase one side of a single pair, or erase one side of every pair not marked as ignored.
' mLevels, mListType and percent must be set before the Load event, because Load runs Init once
' and the grid is never rebuilt afterwards. ListOverlapData is the grid's data source and is
' changed in place by every delete path.
Imports System.ComponentModel
Imports ZenriRen
Imports BelneVia.Geometry.FMMath
Imports RenraRio.DbUpdateUtil
Imports RenraRio.XDbInstance
Imports RenraRio.XElementCreate
Imports DevControlEx
Imports DevExpress.Data
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports MxDrawXLib
Imports RaldaZa.MxBase.MxGraphic.GraphicFilter
Imports RaldaZa.MxBase.MxMath.GeometryMath

Namespace CxFmLib
Public Class OverlapCheckTable

    ''' <summary>
    ''' Floor numbers to scan. Init pairs each one with every entry of mListType.
    ''' </summary>
    Public mLevels As New List(Of Integer)
    Public mListType As New List(Of String)
    ''' <summary>
    ''' Threshold on a 0–100 scale, compared with a strict greater-than. With an original area of
    ''' 200, an intersection of 30 gives 15: a threshold of 10 flags the pair, and 15 does not.
    ''' </summary>
    Public percent As Double = 0

    ''' <summary>
    ''' Pairs found by GetListOverlapData. The delete handlers remove rows from it and then call
    ''' RefreshDataSource so the grid catches up.
    ''' </summary>
    Private ListOverlapData As New List(Of OverlapData)

    ''' <summary>
    ''' One grid row: two instances, the floor and type they were found under, and the IsIgnore flag
    ''' that protects the row from the bulk delete buttons.
    ''' </summary>
    Private Class OverlapData
        Public Property IsIgnore As Boolean = False
        Public Property FloorNode As Integer
        Public Property TypeNode As String
        Public OriData As XInstance
        ''' <summary>
        ''' The setter discards its value, so the column only shows OriData's full name.
        ''' GridView1_MouseDown compares clicked cell text against this value.
        ''' </summary>
        Public Property Overlap1 As String
            Get
                Return OriData.FullName
            End Get
            Set(ByVal value As String)
            End Set
        End Property
        Public Property Delete1 As Boolean = False
        Public JudgeData As XInstance
        Public Property Overlap2 As String
            Get
                Return JudgeData.FullName
            End Get
            Set(ByVal value As String)
            End Set
        End Property
        Public Property Delete2 As Boolean = False
    End Class

    Private Sub OverlapCheckTable_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Each delete column gets its own button editor, so a click goes to the handler that
        ' erases that column's side of the pair.
        Dim RepositoryItemButtonEditDelete As RepositoryItemButtonEdit = DevContrlUtil.CreateRepositoryItemButtonEdit(New String() {"删除"})
        Dim RepositoryItemButtonEditDelete2 As RepositoryItemButtonEdit = DevContrlUtil.CreateRepositoryItemButtonEdit(New String() {"删除"})
        Delete1.ColumnEdit = RepositoryItemButtonEditDelete
        Delete2.ColumnEdit = RepositoryItemButtonEditDelete2
        AddHandler RepositoryItemButtonEditDelete.ButtonClick, AddressOf RepositoryItemCheckEdit1_Delete
        AddHandler RepositoryItemButtonEditDelete2.ButtonClick, AddressOf RepositoryItemCheckEdit2_Delete
        Init()
    End Sub

    ''' <summary>
    ''' Results build up across every floor and type combination. A pair is only ever formed within
    ''' one floor and one type.
    ''' </summary>
    Private Sub Init()
        For Each FNo In mLevels
            For Each CptType In mListType
                GetListOverlapData(CptType, FNo)
            Next
        Next
        GridControl1.DataSource = ListOverlapData
        GridControl1.Refresh()
    End Sub

    Private Sub GetListOverlapData(type As String, floorNum As Integer)
        ' Floor number and type are joined with no separator, so floor 3 and type "ABC" give
        ' "@ComponentType=3ABC".
        Dim strFilter As String = "@ComponentType=" & floorNum & type
        Dim ListEntity As List(Of MxDrawEntity) = GetAllEntity1(strFilter, Nothing, Nothing)

        If ListEntity Is Nothing Then Return

        Dim ListCurrentInstance As New List(Of XInstance)
        For Each Entity In ListEntity
            Dim Instance As XInstance = CreateAttrBase(m_DbM.CptCadObj, Entity)
            If Instance Is Nothing Then Continue For
            ' The filtered entities are checked again, and any instance whose ComponentType
            ' differs from the requested type is dropped.
            If Instance.ComponentType <> type Then Continue For
            ListCurrentInstance.Add(Instance)
        Next

        ' Only pairs with i < j are compared, so each unordered pair is judged once. With 4
        ' instances that is 6 comparisons. The early Return on the last index only skips an empty
        ' inner loop.
        For LoopInstanceIndex As Integer = 0 To ListCurrentInstance.Count - 1
            If LoopInstanceIndex = ListCurrentInstance.Count - 1 Then Return
            Dim PolylineOfIndex As MxDrawPolyline = ListCurrentInstance.Item(LoopInstanceIndex).GetGeometry()
            If PolylineOfIndex Is Nothing Then Continue For
            For LoopInstanceIndex1 As Integer = LoopInstanceIndex + 1 To ListCurrentInstance.Count - 1
                Dim PolylineOfIndex1 As MxDrawPolyline = ListCurrentInstance.Item(LoopInstanceIndex1).GetGeometry()
                If PolylineOfIndex1 Is Nothing Then Continue For
                ' The test is not symmetric. The ratio uses the area of the earlier instance,
                ' which becomes OriData.
                If JudgeAreaFun(PolylineOfIndex, PolylineOfIndex1) Then
                    Dim ins = New OverlapData()
                    ins.FloorNode = floorNum
                    ins.TypeNode = type
                    ins.OriData = ListCurrentInstance.Item(LoopInstanceIndex)
                    ins.JudgeData = ListCurrentInstance.Item(LoopInstanceIndex1)
                    ListOverlapData.Add(ins)
                End If
            Next
        Next

    End Sub

    Private Function JudgeAreaFun(oriPolyline As MxDrawPolyline, judgePolyline As MxDrawPolyline) As Boolean
        ' A Nothing intersection counts as no overlap. Otherwise the overlap is the intersection
        ' area divided by the original polyline's area, times 100.
        Dim interPol As MxDrawPolyline = ZenriRen.ComFunction.GetIntersectArea(oriPolyline, judgePolyline)
        If interPol Is Nothing Then Return False
        Dim interArea As Double = interPol.GetArea2()
        Dim oriArea As Double = oriPolyline.GetArea2()
        Dim resultPercent As Double = interArea / oriArea
        If resultPercent * 100 > percent Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Removes every row where the focused row's OriData entity appears on either side, including
    ''' the focused row itself. num only advances when nothing was removed, because RemoveAt shifts
    ''' the next row into the same index.
    ''' </summary>
    Private Sub RepositoryItemCheckEdit1_Delete(ByVal sender As Object, ByVal e As EventArgs)
        Dim item As OverlapData = CType(GridView1.GetRow(GridView1.FocusedRowHandle), OverlapData)
        Dim num As Integer = 0

        While num <= ListOverlapData.Count - 1
            If item.OriData.GetEntity().handle = ListOverlapData(num).OriData.GetEntity().handle Then
                ListOverlapData.RemoveAt(num)
            ElseIf item.OriData.GetEntity().handle = ListOverlapData(num).JudgeData.GetEntity().handle Then
                ListOverlapData.RemoveAt(num)
            Else
                num += 1
            End If
        End While

        ' The entity is erased after the rows are pruned, so the handle comparisons above run
        ' while it still exists.
        item.OriData.GetEntity().Erase()
        GridControl1.RefreshDataSource()
        m_DbM.CptCadObj.Refresh()
    End Sub

    ''' <summary>
    ''' Same as the Delete1 handler, but it prunes and erases the focused row's JudgeData entity.
    ''' </summary>
    Private Sub RepositoryItemCheckEdit2_Delete(ByVal sender As Object, ByVal e As EventArgs)
        Dim item As OverlapData = CType(GridView1.GetRow(GridView1.FocusedRowHandle), OverlapData)
        Dim num As Integer = 0

        While num <= ListOverlapData.Count - 1
            If item.JudgeData.GetEntity().handle = ListOverlapData(num).OriData.GetEntity().handle Then
                ListOverlapData.RemoveAt(num)
            ElseIf item.JudgeData.GetEntity().handle = ListOverlapData(num).JudgeData.GetEntity().handle Then
                ListOverlapData.RemoveAt(num)
            Else
                num += 1
            End If
        End While

        item.JudgeData.GetEntity().Erase()
        GridControl1.RefreshDataSource()
        m_DbM.CptCadObj.Refresh()
    End Sub

    ''' <summary>
    ''' The focused row is drawn blue and ignored rows green-yellow. Other rows keep the grid's
    ''' default colour.
    ''' </summary>
    Private Sub GridView1_CustomDrawCell(ByVal sender As Object, ByVal e As RowCellCustomDrawEventArgs) Handles GridView1.CustomDrawCell
        Dim value As OverlapData = CType(GridView1.GetRow(e.RowHandle), OverlapData)

        '给每行设置颜色
        If e.RowHandle = GridView1.FocusedRowHandle Then
            e.Appearance.BackColor = Color.DodgerBlue
        ElseIf value.IsIgnore Then
            e.Appearance.BackColor = Color.GreenYellow
        End If
    End Sub

    ''' <summary>
    ''' Works out which side of a pair was clicked by comparing the clicked cell's text with
    ''' Overlap1, then Overlap2. If both names are equal, the first side wins. Clicks on the flag or
    ''' button columns match neither name, so nothing is selected.
    ''' </summary>
    Private Sub GridView1_MouseDown(sender As Object, e As MouseEventArgs) Handles GridView1.MouseDown
        '当这个点击是点击鼠标" 左键"的时候所执行的动作
        If e.Button = MouseButtons.Left Then
            Dim p As New System.Drawing.Point(e.X, e.Y) '得到该点
            Dim CurInfo As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo
            CurInfo = GridView1.CalcHitInfo(p) '得到单击的单元格信息
            If CurInfo.Column Is Nothing Then Return
            '得到每行的行数和每列的列数的方法, 并显示单击单元格里面的内容
            Dim item As OverlapData = CType(GridView1.GetRow(CurInfo.RowHandle), OverlapData)

            If (item Is Nothing) Then Return

            Dim cellName As String = CStr(GridView1.GetRowCellValue(CurInfo.RowHandle, CurInfo.Column))

            If item.Overlap1 = cellName Then
                ' Clears the current selection so that only the clicked entity ends up selected
                ' before zooming.
                m_DbM.CptCadObj.ClearCurrentSelect()
                Dim Instance As MxDrawEntity = item.OriData.GetEntity()
                If Not Instance Is Nothing Then
                    UpdateFloorCategory(Instance.Layer, True)
                    m_DbM.AddCurrentSelect(Instance.ObjectID)

                    Dim selectItems As New List(Of MxDrawEntity)
                    selectItems.Add(Instance)
                    Dim selectGeometryBoxPoints As MxDrawPoints = BelneVia.Geometry.FMMath.GetMaxBoundingBox(selectItems)
                    Dim minValue As MxDrawPoint = selectGeometryBoxPoints.Item(0)
                    Dim maxValue As MxDrawPoint = selectGeometryBoxPoints.Item(1)
                    ' The zoom window is built from the entity's bounding-box corners, after
                    ' ScaleBoudingBox is applied to them with 2000.
                    ScaleBoudingBox(minValue, maxValue, 2000)
                    '定位
                    m_DbM.CptCadObj.ZoomWindow(minValue.x, minValue.y, maxValue.x, maxValue.y)
                    m_DbM.CptCadObj.MakeCurrentOcx()
                    m_DbM.CptCadObj.UpdateDisplay()
                End If
            ElseIf item.Overlap2 = cellName Then
                m_DbM.CptCadObj.ClearCurrentSelect()
                ' Same select-and-zoom sequence as above, applied to the second instance of the
                ' pair.
                Dim Instance As MxDrawEntity = item.JudgeData.GetEntity()
                If Not Instance Is Nothing Then
                    UpdateFloorCategory(Instance.Layer, True)
                    m_DbM.AddCurrentSelect(Instance.ObjectID)

                    Dim selectItems As New List(Of MxDrawEntity)
                    selectItems.Add(Instance)
                    Dim selectGeometryBoxPoints As MxDrawPoints = BelneVia.Geometry.FMMath.GetMaxBoundingBox(selectItems)
                    Dim minValue As MxDrawPoint = selectGeometryBoxPoints.Item(0)
                    Dim maxValue As MxDrawPoint = selectGeometryBoxPoints.Item(1)
                    ScaleBoudingBox(minValue, maxValue, 2000)
                    '定位
                    m_DbM.CptCadObj.ZoomWindow(minValue.x, minValue.y, maxValue.x, maxValue.y)
                    m_DbM.CptCadObj.MakeCurrentOcx()
                    m_DbM.CptCadObj.UpdateDisplay()
                End If
            End If
        End If

    End Sub
    '通过判断列名,控制显示允许编辑的单元格,其他单元格不允许编辑
    Private Sub GridView1_ShowingEditor(sender As Object, e As CancelEventArgs) Handles GridView1.ShowingEditor
        ' Compares the column's Name, not its field. Only the ignore flag and the two delete
        ' button columns may open an editor, and every other cell is read-only.
        If GridView1.FocusedColumn.Name = "IsIgnore" Then
            e.Cancel = False '可以进行编辑
        ElseIf GridView1.FocusedColumn.Name = "Delete1" Then
            e.Cancel = False '可以进行编辑
        ElseIf GridView1.FocusedColumn.Name = "Delete2" Then
            e.Cancel = False '可以进行编辑
        Else
            e.Cancel = True
        End If
    End Sub


    ''' <summary>
    ''' Collects the OriData entity of every row not marked ignored, and erases each distinct entity
    ''' once. For example, given rows (A,B) and (A,C) and an ignored row (C,A), A is collected once,
    ''' both unignored rows are removed, and the ignored row is removed too because it refers to A.
    ''' </summary>
    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click

        Dim num As Integer = 0
        Dim erases As New List(Of MxDrawEntity)

        While num <= ListOverlapData.Count - 1
            Dim item As OverlapData = ListOverlapData(num)

            If Not item.IsIgnore Then
                Dim isInclude As Boolean = False

                ' Duplicates are checked by handle, so an entity shared by several rows is added
                ' to erases only once.
                For Each entity In erases
                    If entity.handle = item.OriData.GetEntity.handle Then
                        isInclude = True
                        Exit For
                    End If
                Next

                If Not isInclude Then
                    erases.Add(item.OriData.GetEntity)
                End If

                ' The processed row is removed instead of advancing num, because the next row then
                ' takes the same index.
                ListOverlapData.Remove(item)
            Else
                num += 1
            End If
        End While

        ' Ignored rows that refer to an object about to be erased are dropped as well.
        ListOverlapData.RemoveAll(Function(row) erases.Exists(Function(en) en.handle = row.OriData.GetEntity.handle OrElse en.handle = row.JudgeData.GetEntity.handle))

        ' Erasing waits until all row pruning is finished, so every handle comparison runs against
        ' entities that still exist.
        For Each entity In erases
            entity.Erase()
        Next

        GridControl1.RefreshDataSource()
        m_DbM.CptCadObj.Refresh()
    End Sub


    ''' <summary>
    ''' Mirror of SimpleButton1, but it collects and erases the JudgeData side of each row not
    ''' marked ignored.
    ''' </summary>
    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles SimpleButton2.Click

        Dim num As Integer = 0
        Dim erases As New List(Of MxDrawEntity)

        While num <= ListOverlapData.Count - 1
            Dim item As OverlapData = ListOverlapData(num)

            If Not item.IsIgnore Then
                Dim isInclude As Boolean = False

                For Each entity In erases
                    ' Duplicates are checked by JudgeData handle, so a second instance shared by
                    ' several rows is collected once.
                    If entity.handle = item.JudgeData.GetEntity.handle Then
                        isInclude = True
                        Exit For
                    End If
                Next

                If Not isInclude Then
                    erases.Add(item.JudgeData.GetEntity)
                End If
                ListOverlapData.Remove(item)
            Else
                num += 1
            End If
        End While

        ' The rule from the first button applies here too: ignored rows that refer to a collected
        ' entity on either side are removed.
        ListOverlapData.RemoveAll(Function(row) erases.Exists(Function(en) en.handle = row.OriData.GetEntity.handle OrElse en.handle = row.JudgeData.GetEntity.handle))

        ' As in the first button, erasing happens only after the list has been fully pruned.
        For Each entity In erases
            entity.Erase()

        Next

        GridControl1.RefreshDataSource()
        m_DbM.CptCadObj.Refresh()
    End Sub
End Class
End Namespace
