' Reassigns board symbols to drawing blocks using the text labels found inside the working
' rectangle. GetHandle first has GetBoardDim read the texts, split them into name and thickness
' with GetSplitNameAndThick, and sort them into the nested GroupBoardDim. Then, for each board
' insert, GetMappingBoardDim picks a label whose text centre lies inside the board's outline, and
' the insert is re-pointed to a board symbol built from that label. A label is removed once it is
' used, so it applies to at most one board, and inserts earlier in the list claim labels first.
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath.PolylineUtil
Imports BelneVia.MxDbOperation
Imports RenraRio
Imports RenraRio.XDbSymble
Imports MxDrawXLib
Imports System.Text.RegularExpressions

Namespace CxFmLib
Public Class RecoBoard
    Inherits RecoBase

    ''' <summary>
    ''' Label groups built by GetBoardDim at the start of each GetHandle call; GetMappingBoardDim
    ''' removes entries from its collections as boards claim them.
    ''' </summary>
    Private mBoardDimCol As GroupBoardDim

    '板块的标注 完全匹配或者模糊匹配
    Public Overrides Function GetHandle() As CxDrawHandle
        ' This filter value joins MxFunc, the floor number and the board layer name, and is passed
        ' with DXF_INSERT to select the inserts of this floor.
        Dim block = MxFunc & "=" & mFloorNum & LAYER_BOARD
        Dim list = GraphicFilter.GetAllEntity1(block, DXF_INSERT, Nothing)
        ' Labels are gathered once per call. If no labels are found in the rectangle, or there are
        ' no inserts, nothing is changed.
        mBoardDimCol = GetBoardDim() '获取所有的符合条件的标注
        If mBoardDimCol Is Nothing Then Return Nothing
        If list Is Nothing Then Return Nothing
            For Each ins As MxDrawEntity In list
                Dim pl = XComponentParam.GetComponentProfle(PubModule.m_DbM.CptCadObj, ins)
                '得到板块对应的标注
                Dim mappingBoardDim As BoardDim = GetMappingBoardDim(pl)
                If mappingBoardDim Is Nothing Then Continue For
                Dim xBoard As XSymbleBoard = PubModule.m_DbM.MxDraw.GetXSymbleByInsId(ins.ObjectID)
                Dim newXBoard As XSymbleBoard = Nothing
                ' A label without a name carries only a thickness, so the board keeps its current
                ' name and only its thickness changes. Boards already at that thickness are
                ' skipped.
                If (mappingBoardDim.Name Is Nothing) Then
                    If xBoard.Thick = mappingBoardDim.Thick Then Continue For
                    newXBoard = PubModule.m_DbM.MxDraw.CreateXSymbleBoard(xBoard.Name, mFloorNum, mappingBoardDim.Thick, False)

                Else
                    If xBoard.Thick = mappingBoardDim.Thick AndAlso xBoard.Name = mappingBoardDim.Name Then Continue For
                    ' A zero thickness means the label gave only a name, so the existing thickness
                    ' is kept; for example, label B2 on a board of thickness 120 yields B2 at 120.
                    If mappingBoardDim.Thick <> 0 Then
                        newXBoard = PubModule.m_DbM.MxDraw.CreateXSymbleBoard(mappingBoardDim.Name, mFloorNum, mappingBoardDim.Thick, False)
                    Else
                        newXBoard = PubModule.m_DbM.MxDraw.CreateXSymbleBoard(mappingBoardDim.Name, mFloorNum, xBoard.Thick, False)
                    End If


                End If
                ' The insert's block is pointed at the new handle only when a new symbol was
                ' created.
                If newXBoard Is Nothing Then Continue For
                XComponentParam.SetBlockName(ins, newXBoard.GetHandle)

            Next
        ' The display is refreshed once after all inserts are updated; the function returns
        ' Nothing on every path.
        PubModule.m_DbM.CptCadObj.UpdateDisplay()
        Return Nothing
    End Function

    '与pl相绑定的标注和厚度
    Private Function GetMappingBoardDim(pl As MxDrawPolyline) As BoardDim
        ' Three groups are searched in order: LastCol (names with a known thickness), then NameCol
        ' (names still without a thickness), then FuzzyCol (bare thickness numbers). The hit is
        ' removed from its collection so that no later board reuses it.
        If mBoardDimCol Is Nothing Then Return Nothing
        ' VB Collection indices start at 1, so each loop runs from 1 to Count.
        Dim i As Integer = 1
        Dim re As BoardDim = Nothing
        '先找精确匹配的文字
        While i <= mBoardDimCol.LastCol.Count

            Dim dim1 As BoardDim = mBoardDimCol.LastCol(i)
            If IsPointInPolygon(dim1.CenterPt, pl) Then
                mBoardDimCol.LastCol.Remove(i)
                re = dim1
                Exit While

            End If

            i += 1

        End While

        '没有精确匹配再找一下模糊匹配的文字
        If re Is Nothing Then
            i = 1
            While i <= mBoardDimCol.NameCol.Count

                Dim dim1 As BoardDim = mBoardDimCol.NameCol(i)
                If IsPointInPolygon(dim1.CenterPt, pl) Then
                    mBoardDimCol.NameCol.Remove(i)
                    re = dim1
                    Return dim1

                End If

                i += 1

            End While
            ' This point is reached only when no name-only label lay inside the outline.
            i = 1
            While i <= mBoardDimCol.FuzzyCol.Count

                Dim dim1 As BoardDim = mBoardDimCol.FuzzyCol(i)
                If IsPointInPolygon(dim1.CenterPt, pl) Then
                    mBoardDimCol.FuzzyCol.Remove(i)
                    Return dim1

                End If

                i += 1

            End While
        Else
            Return re
        End If

        '都没找到
        Return Nothing


    End Function

    Private Function GetBoardDim() As GroupBoardDim
        ' mFilterClass is replaced on each call and later decides, through Contains, which texts
        ' count as board labels.
        mFilterClass = FilterClassUtil.GetBoardTypeFilter(False)
        Dim filterStr = "0,VERTEX"
        ' Collects the entities in the mMinPt–mMaxPt rectangle; GetBaseData then keeps only the
        ' text objects in textCol.
        Dim textInRectCol As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfRect(mMinPt, mMaxPt, "", filterStr, True, False)
        If textInRectCol Is Nothing Then Return Nothing
        Dim textCol As New List(Of MxDrawText)
        GetBaseData(textInRectCol, Nothing, Nothing, textCol, Nothing)
        Dim groupDim As New GroupBoardDim
        For Each t As MxDrawText In textCol
            '过滤掉序号
            If (Regex.IsMatch(t.TextString, "\)") = True) Then Continue For
            If FiltTextAboutChinese(t.TextString, 1) Then Continue For
            Dim match As String = Nothing
            If (mFilterClass.Contains(t.TextString, match)) Then
                Dim boardDim As New BoardDim
                ' VB copies the ByRef results back into Name and Thick after the call. A text with
                ' more than one '=' returns False and is dropped.
                If GetSplitNameAndThick(t.TextString, boardDim.Name, boardDim.Thick) Then
                    boardDim.CenterPt = GraphicParameter.GetTextCenterPt(t)
                    ' When the filter reports FILTER_BOARD_MATCH, the name is also stored as
                    ' ThickName.
                    If match = FILTER_BOARD_MATCH Then
                        boardDim.ThickName = boardDim.Name
                    End If
                    groupDim.AddDim(boardDim)
                End If
            ElseIf IsNumeric(t.TextString) Then
                '如果为纯数字
                Dim thick As Integer = CInt(t.TextString)
                ' Plain numbers count as a thickness only from 50 to 300 inclusive: 120 is kept,
                ' while 30 or 400 is skipped.
                If thick > 300 OrElse thick < 50 Then Continue For
                Dim boardDim As New BoardDim()
                boardDim.Thick = thick
                boardDim.CenterPt = GraphicParameter.GetTextCenterPt(t)
                groupDim.AddDim(boardDim)
            End If
        Next
        ' Pairs name-only labels with full labels before GetMappingBoardDim uses the groups.
        groupDim.GetLastCol()
        Return groupDim
    End Function

    ''' <summary>
    ''' 将含有名称和厚度的文字分解，名称存入reName，厚度存入reThick
    ''' </summary>
    ''' <param name="name">文字内容</param>
    ''' <param name="reName"></param>
    ''' <param name="reThick"></param>
    ''' <returns>分解成功返回true,其他情况返回False</returns>
    Private Function GetSplitNameAndThick(name As String, ByRef reName As String, ByRef reThick As Integer) As Boolean
        Dim rstr As String()

        ' "B1" gives the name B1 and leaves reThick untouched. "B1 = 120" splits into "B1 " and "
        ' 120", giving B1 and 120. "LB h=100" keeps only the first word, LB. "a=b=c" has three
        ' parts and fails.
        rstr = name.Split("="c)
        If rstr.Length = 1 Then
            reName = rstr(0).Trim
            Return True
        ElseIf rstr.Length = 2 Then
            Dim nameAndThick = rstr(0).Trim

            Dim rstr2 = nameAndThick.Split(" "c).ToArray
            reName = rstr2(0).Trim

            ' A non-numeric right side still returns True, with only the name set.
            If IsNumeric(rstr(1)) Then
                reThick = CInt(rstr(1))
            End If
            Return True
        End If

        Return False
    End Function

    '用于分类统计，比如统计所有的壁柱等
    Public Overrides Function GetComponentType() As String
        Return LAYER_BOARD
    End Function


    Private Class GroupBoardDim

        ''' <summary>
        ''' AddDim puts every label into exactly one of three groups; GetLastCol then fills LastCol
        ''' and FuzzyCol. GetLastCol runs once, after all AddDim calls; running it again would
        ''' append the full labels a second time.
        ''' </summary>
        Public Sub New()
            NameCol = New Collection
            ThickCol = New Collection
            NameThickCol = New Collection
            LastCol = New Collection
            FuzzyCol = New Collection
        End Sub

        Public Property NameCol As Collection

        Private ThickCol As Collection
        Private NameThickCol As Collection


        Public Sub AddDim(pDim As BoardDim)
            ' A name with a positive thickness goes to NameThickCol, a positive thickness alone
            ' goes to ThickCol, and anything else, such as a name with no thickness, goes to
            ' NameCol.
            If pDim.Name IsNot Nothing AndAlso pDim.Name <> "" AndAlso pDim.Thick > 0 Then
                NameThickCol.Add(pDim)
            Else
                If pDim.Thick > 0 Then
                    ThickCol.Add(pDim)
                Else
                    NameCol.Add(pDim)
                End If
            End If
        End Sub

        Public Property LastCol As Collection '最终的 只有fuzzyColz中有对应的厚度

        Public Property FuzzyCol As Collection

        Public Sub GetLastCol()
            Dim pCol As New Collection
            Dim i As Integer = 1
            ' Each name-only label whose name exactly matches a full label takes that label's
            ' thickness and moves to LastCol; for example, "B1" together with "B1=120" becomes B1
            ' at 120. One full label can supply several name-only labels.
            While i <= NameCol.Count
                Dim name1 As BoardDim = NameCol(i)
                Dim getIt As Boolean = False

                '直接文本吻合的
                For Each dim2 As BoardDim In NameThickCol
                    If name1.Name = dim2.Name Then
                        name1.Thick = dim2.Thick
                        LastCol.Add(name1)
                        getIt = True
                        Exit For
                    End If
                Next
                If getIt Then
                    ' After a removal the next item shifts into index i, so i advances only when
                    ' nothing was removed.
                    NameCol.Remove(i)
                Else
                    i += 1
                End If
            End While
            '全是文本吻合的
            For Each dim2 As BoardDim In NameThickCol
                LastCol.Add(dim2)
            Next

            ' FuzzyCol now refers to the same collection as ThickCol, so removals made through
            ' FuzzyCol also affect ThickCol.
            FuzzyCol = ThickCol
        End Sub


    End Class
End Class

End Namespace
