' Three containers keep CAD geometry in spatial grids over a rectangle given by two corner points.
' BoxLineArry and BoxCircleArry pass the rectangle to Box.CxBoxUtity.GetSplitBoxs3 with 5000. They
' then hand adding, window queries, full listing and undo to the resulting Box.BoxManager.
' BoxArcArry instead builds its own 10 by 10 list of BoxArc cells, and while adding it drops
' same-layer arcs that overlap by endpoint containment.
Imports System.Drawing.Drawing2D
Imports CxFmCommon.CxPolylineOperator
Imports BelneVia

Namespace CxFmLib

    ''' <summary>
    ''' Line store. Every line added takes the current IsTagged value, so set IsTagged before a
    ''' batch of Add calls to mark that batch.
    ''' </summary>
    Public Class BoxLineArry
        Private mMgrBox As Box.BoxManager
        Public Property IsTagged As Boolean
        Private mIsDelSameLine As Boolean = False
        Public Sub New(ByVal minPt As MxDrawXLib.MxDrawPoint, ByVal maxPt As MxDrawXLib.MxDrawPoint)
            Dim mBoxArry As Box.CxBox(,) = Box.CxBoxUtity.GetSplitBoxs3(minPt, maxPt, 5000)
            mMgrBox = New Box.BoxManager(mBoxArry)
        End Sub
        Public Sub Add(ByVal cxLe As Geometry.CxLine)
            ' The flag is stamped on the line object itself, so the value kept is the one in force
            ' when the line was added, not at query time.
            cxLe.IsTageed = Me.IsTagged
            mMgrBox.Add(cxLe)
        End Sub
        Public Function GetInsectBox(ByVal minPt As MxDrawXLib.MxDrawPoint, ByVal maxPt As MxDrawXLib.MxDrawPoint) As List(Of Geometry.ApiObject)
            ' Returns stored objects from the grid cells that BoxManager.FiltleByBox finds touched
            ' by the window.
            Return mMgrBox.FiltleByBox(minPt, maxPt)
        End Function

        Public Function GetAllLine() As List(Of Geometry.CxLine)
            ' Converts each stored object to CxLine, relying on only lines being stored, which the
            ' parameter type of Add keeps.
            Dim mList = mMgrBox.GetAll(False)
            Dim mLiRe As New List(Of Geometry.CxLine)
            For Each li As Geometry.CxLine In mList
                mLiRe.Add(li)
            Next
            Return mLiRe
        End Function
        ''' <summary>
        ''' 现在还原操作暂时没有用到
        ''' </summary>
        ''' <param name="cxLe"></param>
        ''' <remarks></remarks>
        Public Sub AddDel(ByVal cxLe As Geometry.CxLine)
            ' Only the line's Id is passed, so the manager finds the entry by Id.
            mMgrBox.UndoDel(cxLe.Id)
        End Sub
        Public Sub AddDel(ByVal list As List(Of Geometry.CxLine))
            For Each cxLe As Geometry.CxLine In list
                AddDel(cxLe)
            Next
        End Sub

        Public Function IsNull() As Boolean
            Return Me.mMgrBox.IsNothing
        End Function

        Public Sub SetDeleteSameLine(ByVal bn As Boolean)
            mIsDelSameLine = bn
        End Sub

        ''' <summary>
        ''' Leaves mMgrBox as Nothing; Clone uses it and fills the field straight after.
        ''' </summary>
        Private Sub New()
        End Sub
        ''' <summary>
        ''' 请不要随便调用
        ''' </summary>
        ''' <remarks></remarks>
        Public Function Clone() As BoxLineArry
            ' Only the manager is copied; IsTagged and the same-line flag of the copy start at
            ' their defaults.
            Dim newMgrBox As Box.BoxManager = Me.mMgrBox.Copy
            Dim newBox As New BoxLineArry
            newBox.mMgrBox = newMgrBox
            Return newBox
        End Function
    End Class

    ''' <summary>
    ''' 新的Box圆弧集合
    ''' </summary>
    ''' <remarks></remarks>
    Public Class BoxArcArry
        ''' <summary>
        ''' Cells in creation order; the index into this list is what GetBox and Remove use.
        ''' </summary>
        Private mListBox As List(Of BoxArc)
        Public Sub New(ByVal minPt As MxDrawXLib.MxDrawPoint, ByVal maxPt As MxDrawXLib.MxDrawPoint)
            mListBox = New List(Of BoxArc)
            ' Fixed split of 10 columns by 10 rows, giving 100 cells.
            Dim count As Double = 10
            '计算每个小格大小   
            Dim mPoints As MxDrawXLib.MxDrawPoints = New MxDrawXLib.MxDrawPoints
            mPoints.Add2(minPt)
            mPoints.Add2(maxPt)
            Dim w As Double = mPoints.Item(1).x - mPoints.Item(0).x
            Dim d As Double = mPoints.Item(1).y - mPoints.Item(0).y
            ' Example: corners (0,0) and (1000,500) give cells 100 wide and 50 high.
            Dim spaceWidth As Double = w / count
            Dim spaceHeight As Double = d / count
            ' x is the outer loop, so the cell at column x, row y lands at list index x*10+y. In
            ' the example above, index 32 is column 3, row 2, spanning (300,100) to (400,150).
            For x As Double = 0 To count - 1
                For y As Double = 0 To count - 1
                    Dim m_minPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
                    Dim m_maxPt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
                    m_minPt.x = mPoints.Item(0).x + spaceWidth * x
                    m_minPt.y = mPoints.Item(0).y + spaceHeight * y

                    m_maxPt.x = m_minPt.x + spaceWidth
                    m_maxPt.y = m_minPt.y + spaceHeight
                    Dim box As New BoxArc(m_minPt, m_maxPt)
                    mListBox.Add(box)
                Next
            Next
        End Sub

        Public Sub Add(ByVal cxLe As Geometry.CxArc)

            Dim cxBox = cxLe.GetCxBox
            Dim inBoxIndex As Integer = -1

            ' Every cell that meets the arc's bounding box is scanned for duplicates, but the arc
            ' is stored only in the first such cell, the lowest index.
            For i As Integer = 0 To mListBox.Count - 1
                Dim mBox As BoxArc = mListBox.Item(i)
                If mBox.InsertctBox(cxBox) Then
                    If inBoxIndex = -1 Then
                        inBoxIndex = i
                    End If
                    '判断直线是否已经存在了
                    Dim index As Integer = 0
                    ' A While loop rather than For, because a removal shifts later entries down
                    ' and index must then stay put.
                    While (index < mBox.Count)
                        Dim mCxlin = mBox.Item(index)
                        ' Arcs on different layers never count as duplicates.
                        If mCxlin.Layer <> cxLe.Layer Then '如果层名不同
                            index += 1
                        ElseIf Geometry.FMMath.IsContainLine(cxLe.GetStartPoint, cxLe.GetEndPoint, mCxlin.GetStartPoint, mCxlin.GetEndPoint, 1) Then '判断在这条长线段上
                            mBox.Remove(index)
                        Else '如果真正存在一条线段在这条直线上
                            ' The reverse test: the stored arc covers the new one, so the new arc
                            ' is discarded, and stored arcs already removed in earlier cells stay
                            ' removed.
                            If Geometry.FMMath.IsContainLine(mCxlin.GetStartPoint, mCxlin.GetEndPoint, cxLe.GetStartPoint, cxLe.GetEndPoint, 1) Then
                                '如果已经存在
                                Exit Sub
                            End If
                            index += 1
                        End If
                    End While
                End If
            Next
            ' An arc whose box meets no cell, for example one wholly outside the original
            ' rectangle, is silently not stored.
            If inBoxIndex = -1 Then
                Exit Sub
            End If
            mListBox(inBoxIndex).Add(cxLe)
        End Sub

        Public Function GetBox(ByVal index As Integer) As BoxArc
            Return mListBox.Item(index)
        End Function
        Public Sub Remove(ByVal index As Integer)
            ' Removes a whole cell, which shifts the indices of later cells.
            mListBox.RemoveAt(index)
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return mListBox.Count
            End Get
        End Property
        Public Sub InitMaxBoxding()
            For Each box As BoxArc In mListBox
                box.InitMaxBouding()
            Next
        End Sub
        ''' <summary>
        ''' 获取CxArc数组 通过对象中的层名进行判断
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetListCxArc(layerColor As CalLayerColor) As List(Of Geometry.CxArc)
            ' Walks the cells in list order, so arcs come out grouped by cell, and each arc added
            ' through Add sits in one cell only.
            Dim liRe As New List(Of Geometry.CxArc)
            For i As Integer = 0 To mListBox.Count - 1
                Dim box As BoxArc = mListBox(i)
                For n As Integer = 0 To box.Count - 1
                    Dim mArc As Geometry.CxArc = box.Item(n)
                    ' Keeps only arcs whose layer the given CalLayerColor reports as contained.
                    If layerColor.IsContainsLayer(mArc.Layer) Then
                        liRe.Add(mArc)
                    End If
                Next
            Next
            Return liRe
        End Function
        ''' <summary>
        ''' 获取所有CxArc数组
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetListCxArc() As List(Of Geometry.CxArc)
            Dim liRe As New List(Of Geometry.CxArc)
            For i As Integer = 0 To mListBox.Count - 1
                Dim box As BoxArc = mListBox(i)
                For n As Integer = 0 To box.Count - 1
                    Dim mArc As Geometry.CxArc = box.Item(n)
                    liRe.Add(mArc)
                Next
            Next
            Return liRe
        End Function
        Private Sub New()
            ' Builds an empty cell list with no grid; Clone fills it.
            mListBox = New List(Of BoxArc)
        End Sub
        Public Function Clone() As BoxArcArry
            Dim newBoxMgr As New BoxArcArry

            ' The copy gets a new list of cloned cells in the same order, so cell indices match
            ' the original.
            For Each pBox In Me.mListBox
                newBoxMgr.mListBox.Add(pBox.Clone)
            Next
            Return newBoxMgr
        End Function
    End Class

    ''' <summary>
    ''' Circle store with the same grid set-up as BoxLineArry.
    ''' </summary>
    Public Class BoxCircleArry
        Private mMgrBox As Box.BoxManager
        Public Sub New(ByVal minPt As MxDrawXLib.MxDrawPoint, ByVal maxPt As MxDrawXLib.MxDrawPoint)
            Dim mBoxArry As Box.CxBox(,) = Box.CxBoxUtity.GetSplitBoxs3(minPt, maxPt, 5000)
            mMgrBox = New Box.BoxManager(mBoxArry)
        End Sub
        Public Sub Add(ByVal cxLe As Geometry.CxCircle)
            mMgrBox.Add(cxLe)
        End Sub
        Public Function GetInsectBox(ByVal minPt As MxDrawXLib.MxDrawPoint, ByVal maxPt As MxDrawXLib.MxDrawPoint) As List(Of Geometry.ApiObject)
            Return mMgrBox.FiltleByBox(minPt, maxPt)
        End Function

        Public Function GetAllLine() As List(Of Geometry.CxLine)
            Dim mList = mMgrBox.GetAll(False)
            Dim mLiRe As New List(Of Geometry.CxLine)
            For Each li In mList
                ' TypeOf keeps only CxLine objects, so other stored objects are skipped instead of
                ' failing a cast.
                If TypeOf li Is Geometry.CxLine Then mLiRe.Add(DirectCast(li, Geometry.CxLine))
            Next
            Return mLiRe
        End Function

        Public Sub AddDel(ByVal cxLe As Geometry.CxLine)
            ' Undoes a deletion by Id, as BoxLineArry.AddDel does.
            mMgrBox.UndoDel(cxLe.Id)
        End Sub

        Public Function IsNull() As Boolean
            Return Me.mMgrBox.IsNothing
        End Function

        ''' <summary>
        ''' Leaves mMgrBox as Nothing.
        ''' </summary>
        Private Sub New()
        End Sub
    End Class

End Namespace
