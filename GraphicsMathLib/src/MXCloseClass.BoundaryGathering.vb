' Gathers outline point sets from the corner data held by MXCloseClass and stores them in shared
' arrays. GetAllLine first outputs a two-point set for each point with exactly one Angle, marks
' that angle's Data as visited on both sides and detaches the matching angle at the far end. It
' then sends each Data still lacking a Left or Right mark through GetIntLineBackPs and appends the
' non-empty BackPs sets to its output. The three Get...BackPs helpers run an S and an N search
' gated by the Left and Right flags and append the results to BackPs and ReBackPs in parallel.
' ReSetData clears the flags for a new pass, and ClearData empties the shared state.
Imports CadLib

Imports System.Math
Partial Public Class MXCloseClass
    ' Private BackPs As Collection()
    ' Private ReBackPs As Collection()

    '获取所有外边线
    Public Sub GetAllLine(ByRef Ps As Collection())
        ' Ps is cleared first so the caller gets Nothing, not old sets, when there is no data. The
        ' early exits also keep the loop from reading LinkPsAngle after ClearData, which empties
        ' DataPsCol and sets LinkPsAngle to Nothing.
        Ps = Nothing
        If DataPsCol Is Nothing Then Exit Sub
        If DataPsCol.Count < 1 Then Exit Sub
        Dim data As Data
        Dim i As Integer
        ' Slot i of LinkPsAngle holds a 1-based collection of Angle objects, and i is compared
        ' with AllPs indexes below. A count of exactly one marks a point that ends a single line.
        For i = 0 To LinkPsAngle.Length - 1
            If LinkPsAngle(i).Count = 1 Then
                '获取外边线
                Dim Angle As Angle = LinkPsAngle(i)(1)
                ' Ps grows by one slot per set: a length of 2 becomes 3 through ReDim Preserve
                ' Ps(Ps.Length), and the new set goes at index 2.
                If Ps Is Nothing Then
                    ReDim Ps(0)
                Else
                    ReDim Preserve Ps(Ps.Length)
                End If
                Dim col As New Collection
                col.Add(Angle.LinePs1)
                col.Add(Angle.LinePs2)
                Ps(Ps.Length - 1) = col
                '标记起点，向外获取外边线
                data = DataPsCol(Angle.Index.ToString)
                ' Setting both flags keeps this Data out of the GetIntLineBackPs pass below, which
                ' only handles Data that still has a flag unset.
                data.Left = True
                data.Right = True
                ' The entry is removed and added back under the same key, its Index as text, so
                ' the collection holds the data with the flags set.
                DataPsCol.Remove(data.Index.ToString)
                DataPsCol.Add(data, data.Index.ToString)
                Dim Pt1 As PointDouble = Angle.LinePs1.Pt
                Dim Pt2 As PointDouble = Angle.LinePs2.Pt
                Dim Ps1Index As Integer = AllPsIndexOf(AllPs, Pt1)
                Dim Ps2Index As Integer = AllPsIndexOf(AllPs, Pt2)
                Dim OutIndex As Integer = 0
                Dim OutPt As PointDouble
                ' Whichever endpoint resolves to index i is this point, and the other is the far
                ' end. If neither matches, no far-end cleanup is done, although the set has
                ' already been added to Ps.
                If Ps1Index = i Then
                    OutIndex = Ps2Index
                    OutPt = Pt2
                ElseIf Ps2Index = i Then
                    OutIndex = Ps1Index
                    OutPt = Pt1
                Else
                    Continue For
                End If
                If LinkPsAngle(OutIndex).Count > 0 Then
                    Dim OutAnglesCount As Integer = LinkPsAngle(OutIndex).Count
                    ' Only the first angle at the far point that touches OutPt by either line
                    ' endpoint is removed. Exit For right after Remove stops the loop from reading
                    ' past the shrunken 1-based collection.
                    For j As Integer = 1 To OutAnglesCount
                        Dim OutAngle As Angle = LinkPsAngle(OutIndex)(j)
                        If ComponentMath.IsSamePoint(OutAngle.LinePs1.Pt, OutPt) OrElse ComponentMath.IsSamePoint(OutAngle.LinePs2.Pt, OutPt) Then
                            LinkPsAngle(OutIndex).Remove(j)
                            Exit For
                        End If
                    Next
                End If
            End If
        Next
        '遍历所有点，闭合向外获取外边线
        data = Nothing
        ' Keys run from 1 to MaxIndex but may have gaps, so missing keys are skipped rather than
        ' read.
        For DataIndex As Integer = 1 To MaxIndex
            '遍历所有角点
            If Not DataPsCol.Contains(DataIndex.ToString) Then Continue For
            data = DataPsCol(DataIndex.ToString)
            ' Data with either side unvisited goes to GetIntLineBackPs, which searches only the
            ' sides whose flag is still False.
            If Not data.Left OrElse Not data.Right Then
                GetIntLineBackPs(data)
            End If
        Next
        '将外边线数据导入系统变量
        If BackPs IsNot Nothing Then
            For i = 0 To BackPs.Length - 1
                If BackPs(i).Count = 0 Then Continue For
                If Ps Is Nothing Then
                    ReDim Ps(0)
                    Ps(0) = New Collection
                Else
                    ReDim Preserve Ps(Ps.Length)
                    Ps(Ps.Length - 1) = New Collection
                End If
                For j As Integer = 1 To BackPs(i).Count
                    Ps(Ps.Length - 1).Add(BackPs(i)(j))
                Next
            Next
        End If
    End Sub

    '清除所有数据
    Public Sub ClearData()
        ' Empties the shared point and Data collections and drops the angle links and gathered
        ' sets. Until new data is loaded, GetAllLine exits early because DataPsCol is empty.
        AllPs.Clear()
        DataPsCol.Clear()
        LinkPsAngle = Nothing
        BackPs = Nothing
    End Sub

    '重置数据
    Public Sub ReSetData()
        If DataPsCol Is Nothing Then Exit Sub
        ' Clears both visit flags on every Data from key 1 to MaxIndex, skipping missing keys, so
        ' the next GetAllLine searches every side again. Each entry is removed and re-added under
        ' the same key to store the change.
        For index As Integer = 1 To MaxIndex
            '遍历所有角点
            If Not DataPsCol.Contains(index.ToString) Then Continue For
            Dim data As Data = DataPsCol(index.ToString)
            data.Left = False
            data.Right = False
            DataPsCol.Remove(data.Index.ToString)
            DataPsCol.Add(data, data.Index.ToString)
        Next
    End Sub

    '获取角点外边图形
    Private Sub GetIntLineBackPs(ByVal data As Data)
        ' These four collections receive the ByRef outputs of the searches and stay Nothing for
        ' any side whose flag is already set.
        Dim SCol As Collection = Nothing
        Dim SReCol As Collection = Nothing
        Dim NCol As Collection = Nothing
        Dim NReCol As Collection = Nothing
        '获取顺时针和逆时针闭合区域点集
        If Not data.Left Then FindSLine(data, SCol, SReCol, True)
        If Not data.Right Then FindNLine(data, NCol, NReCol, True)
        ' Only SCol and NCol are tested. The matching SReCol or NReCol is stored beside it
        ' whatever its value.
        If SCol Is Nothing AndAlso NCol Is Nothing Then
            Exit Sub
        ElseIf SCol Is Nothing Then
            If BackPs Is Nothing Then
                ' BackPs and ReBackPs are grown together and filled at the same index, so entry k
                ' of ReBackPs pairs with entry k of BackPs.
                ReDim BackPs(0)
                ReDim ReBackPs(0)
            Else
                ReDim Preserve BackPs(BackPs.Length)
                ReDim Preserve ReBackPs(ReBackPs.Length)
            End If
            BackPs(BackPs.Length - 1) = NCol
            ReBackPs(ReBackPs.Length - 1) = NReCol
        ElseIf NCol Is Nothing Then
            If BackPs Is Nothing Then
                ReDim BackPs(0)
                ReDim ReBackPs(0)
            Else
                ReDim Preserve BackPs(BackPs.Length)
                ReDim Preserve ReBackPs(ReBackPs.Length)
            End If
            BackPs(BackPs.Length - 1) = SCol
            ReBackPs(ReBackPs.Length - 1) = SReCol
        Else
            If BackPs Is Nothing Then
                ' When both sets are found, two slots are added with S before N. From length 3,
                ' ReDim Preserve BackPs(4) gives length 5 with S at 3 and N at 4. From Nothing,
                ' ReDim BackPs(1) gives indexes 0 and 1.
                ReDim BackPs(1)
                ReDim ReBackPs(1)
            Else
                ReDim Preserve BackPs(BackPs.Length + 1)
                ReDim Preserve ReBackPs(ReBackPs.Length + 1)
            End If
            BackPs(BackPs.Length - 2) = SCol
            BackPs(BackPs.Length - 1) = NCol
            ReBackPs(ReBackPs.Length - 2) = SReCol
            ReBackPs(ReBackPs.Length - 1) = NReCol
        End If
    End Sub

    '获取角点闭合区域图形
    Private Sub GetIntCloseBackPs(ByVal data As Data)
        ' Uses the same gating and appending as GetIntLineBackPs, but the sets come from
        ' FindSCloseArea and FindNCloseArea called with True.
        Dim SCol As Collection = Nothing
        Dim SReCol As Collection = Nothing
        Dim NCol As Collection = Nothing
        Dim NReCol As Collection = Nothing
        '获取顺时针和逆时针闭合区域点集
        If Not data.Left Then FindSCloseArea(data, SCol, SReCol, True)
        If Not data.Right Then FindNCloseArea(data, NCol, NReCol, True)
        If SCol Is Nothing AndAlso NCol Is Nothing Then
            Exit Sub
        ElseIf SCol Is Nothing Then
            If BackPs Is Nothing Then
                ReDim BackPs(0)
                ReDim ReBackPs(0)
            Else
                ReDim Preserve BackPs(BackPs.Length)
                ReDim Preserve ReBackPs(ReBackPs.Length)
            End If
            BackPs(BackPs.Length - 1) = NCol
            ReBackPs(ReBackPs.Length - 1) = NReCol
        ElseIf NCol Is Nothing Then
            If BackPs Is Nothing Then
                ReDim BackPs(0)
                ReDim ReBackPs(0)
            Else
                ReDim Preserve BackPs(BackPs.Length)
                ReDim Preserve ReBackPs(ReBackPs.Length)
            End If
            BackPs(BackPs.Length - 1) = SCol
            ReBackPs(ReBackPs.Length - 1) = SReCol
        Else
            If BackPs Is Nothing Then
                ReDim BackPs(1)
                ReDim ReBackPs(1)
            Else
                ReDim Preserve BackPs(BackPs.Length + 1)
                ReDim Preserve ReBackPs(ReBackPs.Length + 1)
            End If
            BackPs(BackPs.Length - 2) = SCol
            BackPs(BackPs.Length - 1) = NCol
            ReBackPs(ReBackPs.Length - 2) = SReCol
            ReBackPs(ReBackPs.Length - 1) = NReCol
        End If
    End Sub
    ''' <summary>
    ''' Matches GetIntCloseBackPs except that both area searches are called with False. The results
    ''' append to the same BackPs and ReBackPs.
    ''' </summary>
    Private Sub GetOutCloseBackPs(ByVal data As Data)
        Dim SCol As Collection = Nothing
        Dim SReCol As Collection = Nothing
        Dim NCol As Collection = Nothing
        Dim NReCol As Collection = Nothing
        '获取顺时针和逆时针闭合区域点集
        If Not data.Left Then FindSCloseArea(data, SCol, SReCol, False)
        If Not data.Right Then FindNCloseArea(data, NCol, NReCol, False)
        If SCol Is Nothing AndAlso NCol Is Nothing Then
            Exit Sub
        ElseIf SCol Is Nothing Then
            If BackPs Is Nothing Then
                ReDim BackPs(0)
                ReDim ReBackPs(0)
            Else
                ReDim Preserve BackPs(BackPs.Length)
                ReDim Preserve ReBackPs(ReBackPs.Length)
            End If
            BackPs(BackPs.Length - 1) = NCol
            ReBackPs(ReBackPs.Length - 1) = NReCol
        ElseIf NCol Is Nothing Then
            If BackPs Is Nothing Then
                ReDim BackPs(0)
                ReDim ReBackPs(0)
            Else
                ReDim Preserve BackPs(BackPs.Length)
                ReDim Preserve ReBackPs(ReBackPs.Length)
            End If
            BackPs(BackPs.Length - 1) = SCol
            ReBackPs(ReBackPs.Length - 1) = SReCol
        Else
            If BackPs Is Nothing Then
                ReDim BackPs(1)
                ReDim ReBackPs(1)
            Else
                ReDim Preserve BackPs(BackPs.Length + 1)
                ReDim Preserve ReBackPs(ReBackPs.Length + 1)
            End If
            BackPs(BackPs.Length - 2) = SCol
            BackPs(BackPs.Length - 1) = NCol
            ReBackPs(ReBackPs.Length - 2) = SReCol
            ReBackPs(ReBackPs.Length - 1) = NReCol
        End If
    End Sub

End Class
