' Groups drawn text into table cells: polylines are drawn into a scratch drawing, their closed
' regions become union blocks, and each text is matched to a region that accepts its insertion
' point. The three-argument constructor builds the regions once (CreateUnionByObj and
' CreateUnion), and ClearMaxClose drops one region that bounds all the others. GetAllTextCells
' then pairs texts with regions through GetSpanCell, and OrderTexts, using IsRowOver, orders each
' cell's texts. The region collection and the text list are shared state that GetSpanCell
' consumes, so results depend on call order.
Imports CadLib
Imports GraphicsMathLib
Imports MXCadDrawClass

Public Class ComTableServer
    ''' <summary>
    ''' The three-argument constructor replaces this with the caller's own list, so texts placed
    ''' into cells by GetSpanCell are removed from that list too; with the one-argument constructor
    ''' it stays empty.
    ''' </summary>
    Private mlistT As New List(Of TextObjectBlock)
#Region "函数"

    '**************************************************************************
    '* 函数名称：
    '* ComTableServer()
    '*
    '* 参数说明：
    '* ListText         IN/OUT         附带文字集合
    '* mlistT        IN/OUT         文字集合
    '*
    '* 功能描述：
    '* 构造函数
    '**************************************************************************
    Private CadObj As CadCore
    Sub New(CadObj As CadCore, listL As List(Of PolyLineBlock), ListText As List(Of TextObjectBlock))
        mlistT = ListText
        Me.CadObj = CadObj
        ' The scratch drawing and closed-area search run here, once per instance; this assignment
        ' replaces the empty collection from the field initializer.
        mUnionCol = UnionBlockCol(listL)
    End Sub
    '**************************************************************************
    '* 函数名称：
    '* ClearMaxClose(ByRef mUnionCol As Microsoft.VisualBasic.Collection)
    '*
    '* 参数说明：
    '*mUnionCol         IN/OUT         总范围集合
    '*
    '* 功能描述：
    '*获取最外围的面积集合
    '**************************************************************************
    Private Sub ClearMaxClose(ByRef mUnionCol As Microsoft.VisualBasic.Collection)
        ' With zero or one region there is nothing to compare against, so a lone region is kept
        ' even if it encloses everything.
        If mUnionCol Is Nothing OrElse mUnionCol.Count <= 1 Then
            Exit Sub
        End If
        Dim unionCol As UnionBlock
        Dim maxXmax As Double = Double.MinValue
        Dim maxXmaxIndex As Integer = 0
        Dim maxYmax As Double = Double.MinValue
        Dim maxYmaxIndex As Integer = 0
        Dim minXmin As Double = Double.MaxValue
        Dim minXminIndex As Integer = 0
        Dim minYmin As Double = Double.MaxValue
        Dim minYminIndex As Integer = 0
        ' The Collection is 1-based, and strict comparisons keep the first index on ties. Example:
        ' A (X 0..10, Y 0..10) and B (X 0..10, Y 2..5): B never beats A on any extreme, so all
        ' four indexes stay at A and A is removed.
        For i As Integer = 1 To mUnionCol.Count
            unionCol = mUnionCol(i)
            If unionCol.DblMbr.XMax > maxXmax Then
                maxXmax = unionCol.DblMbr.XMax
                maxXmaxIndex = i
            End If
            If unionCol.DblMbr.YMax > maxYmax Then
                maxYmax = unionCol.DblMbr.YMax
                maxYmaxIndex = i
            End If
            If unionCol.DblMbr.XMin < minXmin Then
                minXmin = unionCol.DblMbr.XMin
                minXminIndex = i
            End If
            If unionCol.DblMbr.YMin < minYmin Then
                minYmin = unionCol.DblMbr.YMin
                minYminIndex = i
            End If
        Next
        ' A region is removed only when it holds all four extremes; if the extremes are split
        ' between regions, nothing is removed.
        If maxXmaxIndex = minXminIndex AndAlso minYminIndex = maxYmaxIndex AndAlso minXminIndex = minYminIndex Then
            mUnionCol.Remove(maxXmaxIndex)
        End If
    End Sub
    '**************************************************************************
    '* 函数名称：
    '* ComTableServer(CadObj As CadCore)
    '*
    '* 参数说明：
    '*CadObj         IN         绘图对象
    '*
    '* 功能描述：
    '*普通构造函数
    '**************************************************************************
    Sub New(CadObj As CadCore)
        Me.CadObj = CadObj
    End Sub
    Private mUnionCol As New Microsoft.VisualBasic.Collection
    '**************************************************************************
    '* 函数名称：
    '*  UnionBlockCol(ByVal listL As List(Of PolyLineBlock)) As Microsoft.VisualBasic.Collection
    '*
    '* 参数说明：
    '*mUnionCol         IN/OUT        总范围集合
    '*
    '* 功能描述：
    '* 计算总的范围
    '**************************************************************************
    Private Function UnionBlockCol(ByVal listL As List(Of PolyLineBlock)) As Microsoft.VisualBasic.Collection
        ' An empty listL gives a zero-length array (upper bound -1), and the loop does not run.
        Dim objs(listL.Count - 1) As GraphicsBlock
        For i As Integer = 0 To listL.Count - 1
            objs(i) = listL(i)
        Next
        UnionBlockCol = CreateUnionByObj(objs)
        ' The enclosing region is dropped here, so later text matching sees only the remaining
        ' regions.
        ClearMaxClose(UnionBlockCol)
    End Function



    ''' <summary>
    ''' Each call consumes state: matched regions leave mUnionCol and placed texts leave mlistT. A
    ''' second call works only on what the first left, and GetmUnionCol afterwards returns only
    ''' unmatched regions.
    ''' </summary>
    Public Function GetAllTextCells() As List(Of Cell)
        GetAllTextCells = New List(Of Cell)
        GetSpanCell(mlistT, mUnionCol, GetAllTextCells)
    End Function
    Public Function GetmUnionCol() As List(Of GraphicsBlock)
        GetmUnionCol = New List(Of GraphicsBlock)
        For Each blk As GraphicsBlock In mUnionCol
            GetmUnionCol.Add(blk)
        Next
    End Function
    '**************************************************************************
    '* 函数名称：
    'GetSpanCell(ByVal listT As List(Of TextObjectBlock), ByRef col As Collection, ByRef listCell As List(Of Cell))
    '*
    '* 参数说明：
    '* listT As List(Of TextObjectBlock),        IN/OUT          文字集合
    '*  ByRef col As Collection,         IN/OUT          范围集合
    '*  ByRef listCell As List(Of Cell)                IN/OUT          获取到的表格
    '*
    '* 功能描述：
    '* 获取表格
    '**************************************************************************
    Private Sub GetSpanCell(ByVal listT As List(Of TextObjectBlock),
                                 ByRef col As Collection,
                                 ByRef listCell As List(Of Cell))
        If col Is Nothing OrElse col.Count = 0 Then
            Exit Sub
        End If
        Dim ti As Integer = 0

        ' First pass: each text seeds at most one cell, taking the first region whose box overlaps
        ' its box and for which IsVisible accepts its insertion point. Both are removed, so each
        ' region gets exactly one seed text, and other texts inside it wait for the second pass.
        While ti < listT.Count
            Dim t As TextObjectBlock = listT(ti)
            Dim pt As New PointDouble(t.X, t.Y)
            Dim ci As Integer = 1
            Dim bOver As Boolean = False
            While ci <= col.Count
                Dim uCol As UnionBlock = col(ci)
                ' The box-overlap test filters regions before the point test is tried.
                If OverlayClass.IsMbrOver(t.DblMbr, uCol.DblMbr) = False Then
                    ci += 1
                    Continue While
                End If
                Dim cell As New Cell
                If LayerObjectClass.IsVisible(uCol, pt) Then
                    cell.Text = t.TextStr
                    cell.Union = uCol
                    ReDim cell.tObjs(0)
                    cell.tObjs(0) = t
                    listCell.Add(cell)
                    col.Remove(ci)
                    listT.RemoveAt(ti)
                    bOver = True
                    Exit While
                End If
                ci += 1
            End While
            ' ti is not advanced after a match because RemoveAt shifts the next text into index
            ' ti.
            If bOver = False Then
                ti += 1
            End If
        End While

        ' Second pass: each cell, in list order, collects every remaining text whose insertion
        ' point IsVisible accepts for its region. Texts claimed by an earlier cell are gone before
        ' later cells look, and texts matching no region stay in listT.
        For i As Integer = 0 To listCell.Count - 1
            Dim cell As Cell = listCell(i)
            Dim tIndex As Integer = 0
            Do Until tIndex >= listT.Count
                Dim t As TextObjectBlock = listT(tIndex)
                Dim pt As New PointDouble(t.X, t.Y)
                If LayerObjectClass.IsVisible(cell.Union, pt) Then
                    ' ReDim Preserve to upper bound Length keeps the existing items and adds one
                    ' slot at the end.
                    ReDim Preserve cell.tObjs(cell.tObjs.Length)
                    cell.tObjs(cell.tObjs.Length - 1) = t
                    listT.RemoveAt(tIndex)
                Else
                    tIndex += 1
                End If
            Loop
            ' Sorts the cell's texts and overwrites cell.Text with the comma-joined result; a
            ' single-text cell keeps its seed text because OrderTexts returns early.
            OrderTexts(cell.tObjs, cell.Text)
            listCell(i) = cell
        Next
    End Sub
    '********************************************************************************* 
    '* 函数名称： 
    '* IsRowOver(ByVal mbr1 As MBRDoubleVar, ByVal mbr2 As MBRDoubleVar) As Boolean
    '**********************************************************************************    
    Private Function IsRowOver(ByVal mbr1 As MBRDoubleVar, ByVal mbr2 As MBRDoubleVar) As Boolean
        ' True when the vertical spans overlap: mbr1's top or bottom lies strictly inside mbr2,
        ' mbr2 lies strictly inside mbr1, or mbr1's midpoint lies strictly inside mbr2. Equal
        ' spans 0..10 pass only through the midpoint test (5). Touching spans 0..10 and 10..20
        ' return False, because every test is strict.
        If mbr1.YMax < mbr2.YMax AndAlso mbr1.YMax > mbr2.YMin Then
            Return True
        ElseIf mbr1.YMin < mbr2.YMax AndAlso mbr1.YMin > mbr2.YMin Then
            Return True
        ElseIf mbr2.YMax < mbr1.YMax AndAlso mbr2.YMin > mbr1.YMin Then
            Return True
        ElseIf (mbr1.YMin + mbr1.YMax) / 2 > mbr2.YMin AndAlso
       (mbr1.YMin + mbr1.YMax) / 2 < mbr2.YMax Then
            Return True
        End If
        Return False
    End Function
    '********************************************************************************* 
    '* 函数名称： 
    '* OrderTexts(ByRef texts() As TextObjectBlock, Optional ByRef reT As String = Nothing)
    '* 功能描述： 重新按照文字的排列顺序排序
    '* 参数说明：
    ' texts 文字集合 
    ' reT 文字的字符串，根据坐标合并排序
    '**********************************************************************************    
    Private Sub OrderTexts(ByRef texts() As TextObjectBlock,
                           Optional ByRef reT As String = Nothing)
        ' With zero or one text, reT is left unchanged.
        If texts.Length = 1 OrElse texts.Length = 0 Then
            Exit Sub
        End If
        ' Selection sort: for slot i, candidate t is compared with each later text. It is replaced
        ' by the leftmost text when the two share a row, and otherwise by the higher text (larger
        ' Y), so rows run top to bottom and left to right. Example: A(X=5,Y=10) and B(X=1,Y=10)
        ' share a row, with C(X=0,Y=0) below; slot 0 takes B, giving "B,A,C".
        For i As Integer = 0 To texts.Length - 1
            Dim t As TextObjectBlock = texts(i)
            Dim index As Integer = -1
            For j As Integer = i + 1 To texts.Length - 1
                If IsRowOver(t.DblMbr, texts(j).DblMbr) Then
                    If t.X > texts(j).X Then
                        t = texts(j)
                        index = j
                    End If
                Else
                    If t.Y < texts(j).Y Then
                        t = texts(j)
                        index = j
                    End If
                End If
            Next
            If index = -1 Then
                Continue For
            End If
            ' Swaps the chosen text into slot i; index stays -1 when texts(i) already wins.
            texts(index) = texts(i)
            texts(i) = t
        Next
        Dim re As String = ""
        For Each t In texts
            ' A separator is added only once re is non-empty, so leading empty TextStr values
            ' produce no leading commas.
            If String.IsNullOrEmpty(re) Then
                re += t.TextStr
            Else
                re += "," & t.TextStr
            End If
        Next
        reT = re
    End Sub
    '**************************************************************************
    '* 函数名称：
    'CreateUnionByObj()
    '*
    '* 参数说明：
    '* 参数              输入/输出        说明
    '*
    '* 功能描述：
    '* 创建最近的焊接区
    '**************************************************************************
    Public Function CreateUnionByObj(ByVal objs() As GraphicsBlock, Optional ByVal isMax As Boolean = False) As Microsoft.VisualBasic.Collection
        ' Draws objs into a fresh scratch drawing zoomed to them, then runs the closed-area search
        ' on it; isMax selects GetMaxCloseArea instead of GetAllClose.
        Dim mxCadObj As New MXGirderBreakClass
        mxCadObj.SetZoomWindow(objs)
        mxCadObj.DrawObj(objs)
        Dim mCloseClass As New MXCloseClass(mxCadObj.MxCadObj)
        Dim mCloseAreaCol() As Microsoft.VisualBasic.Collection = Nothing
        mCloseClass.CalParam()
        If isMax Then
            mCloseClass.GetMaxCloseArea(mCloseAreaCol, Nothing)
        Else
            mCloseClass.GetAllClose(mCloseAreaCol)
        End If
        CreateUnionByObj = New Microsoft.VisualBasic.Collection
        ' When no closed area is found, an empty collection is returned, not Nothing.
        If mCloseAreaCol Is Nothing OrElse mCloseAreaCol.Length = 0 Then
            Exit Function
        End If
        For i As Integer = 0 To mCloseAreaCol.Length - 1
            ' Closed-area collections with fewer than four entries are skipped.
            If mCloseAreaCol(i).Count < 4 Then
                Continue For
            End If
            CreateUnion(mxCadObj.MxCadObj, mCloseAreaCol(i), CreateUnionByObj)
        Next
    End Function
    '**************************************************************************
    '* 函数名称：
    '* CreateUnion(ByVal mxCadObj As MXCadDrawClass.MXCadDrawClass, ByVal col As Collection, ByRef objcol As Collection)
    '*
    '* 参数说明：
    '* 参数              输入/输出        说明
    '* mxCadObj As MXCadDrawClass.MXCadDrawClass   IN                  分析对象
    '*  ByVal col As Collection Collection          二次连通域
    '* ByRef objcol As Collection   IN/OUT               获取的全部区域范围集合
    '* 功能描述：
    '* 构造全部范围
    '**************************************************************************
    Private Sub CreateUnion(ByVal mxCadObj As MXCadDrawClass.MXCadDrawClass, ByVal col As Collection, ByRef objcol As Collection)
        Dim fid As Long
        Dim preObj As GraphicsBlock = Nothing
        Dim polyLineList() As PolyLineBlock = Nothing
        Dim arcList() As ArcBlock = Nothing
        ' Walks consecutive point pairs (i-1, i) of the 1-based collection. The graphic looked up
        ' by the later point's fid decides whether the pair becomes a straight segment or an arc
        ' piece.
        For i As Integer = 2 To col.Count
            Dim ps As UserPoint = col(i)
            fid = ps.fid
            preObj = mxCadObj.GetGraphyByid(fid)
            If TypeOf (preObj) Is PolyLineBlock Then
                Dim line = LayerObjectClass.ConstructGraphy(CType(col(i - 1), UserPoint).Pt, CType(col(i), UserPoint).Pt)
                If line Is Nothing Then
                    Continue For
                End If
                If polyLineList Is Nothing Then
                    ReDim polyLineList(0)
                Else
                    ' Both piece arrays grow by one slot per piece.
                    ReDim Preserve polyLineList(polyLineList.Length)
                End If
                polyLineList(polyLineList.Length - 1) = line
            Else
                Dim sPt As PointDouble = CType(col(i - 1), UserPoint).Pt
                Dim ePt As PointDouble = CType(col(i), UserPoint).Pt
                ' The arc's centre and radius come from the source graphic's bounding box, and
                ' GetBegEndPtAngle supplies the angles that match the two points.
                Dim oPt As PointDouble = ComponentMath.GetOriginPtByMbr(preObj.DblMbr)
                Dim r As Double = ComponentMath.GetRadiusByMbr(preObj.DblMbr)
                Dim sAngle As Double = 0
                Dim eAngle As Double = 0
                LayerObjectClass.GetBegEndPtAngle(sPt, ePt, CType(preObj, ArcBlock), sAngle, eAngle)
                Dim arc As ArcBlock = LayerObjectClass.ConstructGraphy(oPt, r, sAngle, eAngle)
                If arcList Is Nothing Then
                    ReDim arcList(0)
                Else
                    ReDim Preserve arcList(arcList.Length)
                End If
                arcList(arcList.Length - 1) = arc
            End If
        Next
        ' A region made only of arc pieces is stored as an EllipseBlock sized by the first arc's
        ' box. Otherwise only the straight segments are joined into one graphic, and the arc
        ' pieces are not used.
        If polyLineList Is Nothing And Not arcList Is Nothing Then
            Dim ellipseObj As New EllipseBlock
            ellipseObj.DblMbr = arcList(0).DblMbr()
            Call objcol.Add(ellipseObj)
        Else
            Dim obj As UnionBlock = Nothing
            Dim grap As GraphicsBlock = LayerObjectClass.ConstructGraphy(polyLineList, Nothing)
            If grap Is Nothing Then
                Exit Sub
            End If
            LayerObjectClass.UionObjToUnion(grap, obj)
            ' Only unions whose data holds exactly four entries are added; other unions, and a
            ' Nothing graphic, leave objcol unchanged.
            If obj.data.Count <> 4 Then
                Exit Sub
            End If
            Call objcol.Add(obj)
        End If
    End Sub
#End Region
End Class
