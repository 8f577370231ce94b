' Turns board rebar data into drawn rebar instances on the active floor and runs the interactive
' commands that place them. GetListStringType gathers distinct annotation and board texts from
' every floor. Both SaveBoardRebar overloads normalise each BoardDataClass, create and draw an
' instance, then copy geometry and per-type settings onto it. DrawBoardRebarSlj and
' DrawBoardRebarFj read the DrawParam mode flags, prepare board ranges or candidate segments, and
' start PickBoards, DrawingBoardRebarSlj or DrawingBoardRebarFj, which call SaveBoardRebar on each
' click. The shared listBoardRange must be filled before DrawingBoardRebarSlj runs, because its
' preview works only inside those ranges; ClearRangePolyline empties it again.
Imports CadLib
Imports RaldaZa.MxBase.Layer
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxGraphic.GraphicConstruct
Imports RaldaZa.MxBase.MxMath
Imports Cx.CommandEx
Imports Cx.PubFunctionEx
Imports ZenriRen
Imports BelneVia
Imports BelneVia.Command
Imports RenraRio
Imports RenraRio.CxEvent
Imports RenraRio.XDbInstance
Imports RenraRio.XDbSymble
Imports DevControlEx
Imports MxDrawXLib
Imports RebarChange
Imports System.Text.RegularExpressions
Namespace CxFmLib
''' <summary>
''' All entry points are Shared. The nested command classes keep their own per-run state, apart from
''' listBoardRange, which is shared by the whole class and outlives any one command.
''' </summary>
Public Class CustomBoardRebar
    '批量
    Public Shared tbFjStrText As String = Cx_EmptyNull
    Public Shared tbMjStrText As String = Cx_EmptyNull
    Public Shared tbDjStrText As String = Cx_EmptyNull
    Public Shared tbKbmjStrText As String = Cx_EmptyNull
    Public Shared tbKbmjLongText1 As String = ""
    Public Shared tbKbmjLongText2 As String = ""
    Public Shared tbFjLongText1 As String = ""
    Public Shared tbFjLongText2 As String = ""
    Public Shared comboBox1SelectedText As String = Cx_Empty
    Public Shared comboBox2SelectedText As String = Cx_Empty
    Public Shared comboBox3SelectedText As String = Cx_Empty
    ''' <summary>
    ''' Board ranges the slab-rebar drawing command tests the cursor against. DrawBoardRebarSlj
    ''' refills or replaces it and ClearRangePolyline empties it. In multi-board and range modes a
    ''' non-empty list lets drawing start without picking boards again.
    ''' </summary>
    Private Shared listBoardRange As New List(Of BoardRange)

    '获取字符串
    Public Shared Function GetListStringType(pType As String) As List(Of StringType)
        Dim allStr As String = ""
        ' Collects symbols of all five component types from every floor, whatever pType asks for,
        ' and then filters by ComponentType in the branch that matches pType. The result holds one
        ' StringType for each single-type value, four for "b_Board" and five for an empty pType;
        ' any other pType returns an empty list.
        Dim listXSymble As New List(Of XSymble)
        ' Symbols are appended floor by floor, so the first-seen order of strings follows the
        ' FloorList order, then the type order inside each floor.
        For Each item In PubModule.m_DbM.FloorManager.FloorList
            listXSymble.AddRange(PubModule.m_DbM.MxDraw.GetXSymbleOfType("jx_mj", item.FloorId))
            listXSymble.AddRange(PubModule.m_DbM.MxDraw.GetXSymbleOfType("jx_dj", item.FloorId))
            listXSymble.AddRange(PubModule.m_DbM.MxDraw.GetXSymbleOfType("jx_kbmj", item.FloorId))
            listXSymble.AddRange(PubModule.m_DbM.MxDraw.GetXSymbleOfType("jx_Fj", item.FloorId))
            listXSymble.AddRange(PubModule.m_DbM.MxDraw.GetXSymbleOfType("b_Board", item.FloorId))
        Next
        Dim listStringType As New List(Of StringType)
        ' Each branch casts by ComponentType. The DirectCast relies on a symbol of that type being
        ' the matching XSymble subclass, and it throws InvalidCastException if it is not.
        If pType = "jx_mj" Then
            Dim strType As New StringType
            strType.pType = "板钢筋"
            For Each item In listXSymble
                If item.ComponentType = "jx_mj" Then
                    Dim temp = DirectCast(item, XSymbleBoardMj)
                    ' List.Contains is a linear scan, so duplicates are dropped and first-seen
                    ' order is kept. For example bjBz values "C8@200", "C10@150", "C8@200" yield
                    ' the two entries "C8@200" and "C10@150".
                    If strType.listStr.Contains(temp.bjBz) Then
                        Continue For
                    End If
                    strType.listStr.Add(temp.bjBz)
                End If
            Next
            listStringType.Add(strType)
        ElseIf pType = "jx_dj" Then
            Dim strType As New StringType
            strType.pType = "板底筋"
            For Each item In listXSymble
                If item.ComponentType = "jx_dj" Then
                    Dim temp = DirectCast(item, XSymbleBoardDj)
                    If strType.listStr.Contains(temp.bjBz) Then
                        Continue For
                    End If
                    strType.listStr.Add(temp.bjBz)
                End If
            Next
            listStringType.Add(strType)
        ElseIf pType = "jx_kbmj" Then
            Dim strType As New StringType
            strType.pType = "孔边面筋"
            For Each item In listXSymble
                If item.ComponentType = "jx_kbmj" Then
                    Dim temp = DirectCast(item, XSymbleBoardKbmj)
                    If Not strType.listStr.Contains(temp.bjBz) Then
                        strType.listStr.Add(temp.bjBz)
                    End If
                End If
            Next
            listStringType.Add(strType)
        ElseIf pType = "jx_Fj" Then
            Dim strType As New StringType
            strType.pType = "暗梁附加筋"
            For Each item In listXSymble
                If item.ComponentType = "jx_Fj" Then
                    Dim temp = DirectCast(item, XSymbleBoardFj)
                    If Not strType.listStr.Contains(temp.bjBz) Then
                        strType.listStr.Add(temp.bjBz)
                    End If
                End If
            Next
            listStringType.Add(strType)
        ElseIf pType = "b_Board" Then
            Dim strType As New StringType
            strType.pType = "板名称"
            Dim strType1 As New StringType
            strType1.pType = "板厚"
            Dim strType2 As New StringType
            strType2.pType = "板钢筋"
            Dim strType3 As New StringType
            strType3.pType = "板底筋"
            For Each item In listXSymble
                If item.ComponentType = "b_Board" Then
                    Dim temp = DirectCast(item, XSymbleBoard)
                    If Not strType.listStr.Contains(temp.FullName) Then
                        strType.listStr.Add(temp.FullName)
                    End If
                    ' Thickness is compared as text after CStr, so a Thick of 120 is stored and
                    ' deduplicated as "120".
                    If Not strType1.listStr.Contains(CStr(temp.Thick)) Then
                        strType1.listStr.Add(CStr(temp.Thick))
                    End If
                ElseIf item.ComponentType = "jx_mj" Then
                    Dim temp = DirectCast(item, XSymbleBoardMj)
                    If Not strType2.listStr.Contains(temp.bjBz) Then
                        strType2.listStr.Add(temp.bjBz)
                    End If
                ElseIf item.ComponentType = "jx_dj" Then
                    Dim temp = DirectCast(item, XSymbleBoardDj)
                    If Not strType3.listStr.Contains(temp.bjBz) Then
                        strType3.listStr.Add(temp.bjBz)
                    End If
                End If
            Next
            listStringType.Add(strType)
            listStringType.Add(strType1)
            listStringType.Add(strType2)
            listStringType.Add(strType3)
        ElseIf pType = "" Then
            Dim strTypeMj As New StringType
            strTypeMj.pType = "板钢筋"

            Dim strTypeDj As New StringType
            strTypeDj.pType = "板底筋"

            Dim strTypeKbmj As New StringType
            strTypeKbmj.pType = "孔边面筋"

            Dim strTypeFj As New StringType
            strTypeFj.pType = "暗梁附加筋"

            Dim strTypeBoard As New StringType
            strTypeBoard.pType = "板名称"
            ' Continue For inside a branch only skips the rest of that one symbol, which here is
            ' just the Add, so it acts the same as the Not Contains guards used in the other
            ' branches.
            For Each item In listXSymble
                If item.ComponentType = "jx_mj" Then
                    Dim temp = DirectCast(item, XSymbleBoardMj)
                    If strTypeMj.listStr.Contains(temp.bjBz) Then
                        Continue For
                    End If
                    strTypeMj.listStr.Add(temp.bjBz)
                ElseIf item.ComponentType = "jx_dj" Then
                    Dim temp = DirectCast(item, XSymbleBoardDj)
                    If strTypeDj.listStr.Contains(temp.bjBz) Then
                        Continue For
                    End If
                    strTypeDj.listStr.Add(temp.bjBz)
                ElseIf item.ComponentType = "jx_kbmj" Then
                    Dim temp = DirectCast(item, XSymbleBoardKbmj)
                    If Not strTypeKbmj.listStr.Contains(temp.bjBz) Then
                        strTypeKbmj.listStr.Add(temp.bjBz)
                    End If
                ElseIf item.ComponentType = "jx_Fj" Then
                    Dim temp = DirectCast(item, XSymbleBoardFj)
                    If Not strTypeFj.listStr.Contains(temp.bjBz) Then
                        strTypeFj.listStr.Add(temp.bjBz)
                    End If
                ElseIf item.ComponentType = "b_Board" Then
                    Dim temp = DirectCast(item, XSymbleBoard)
                    If strTypeBoard.listStr.Contains(temp.FullName) Then
                        Continue For
                    End If
                    strTypeBoard.listStr.Add(temp.FullName)
                End If
            Next
            listStringType.Add(strTypeMj)
            listStringType.Add(strTypeDj)
            listStringType.Add(strTypeKbmj)
            listStringType.Add(strTypeFj)
            listStringType.Add(strTypeBoard)
        End If
        ' The caller gets lists in a fixed order per pType, so it can match entries by position as
        ' well as by pType label.
        Return listStringType
    End Function


    '清除钢筋
    Public Shared Sub ClearBoardRebar(listComponentType As List(Of String))
        ' Builds a pipe-separated layer filter, prefixing each component type with the active
        ' floor. With floor "F1" and types jx_kbmj and jx_Fj the loop gives "|F1jx_kbmj|F1jx_Fj",
        ' and Mid from position 2 drops the leading pipe.
        Dim allStr As String = ""
        For Each item In listComponentType
            allStr = allStr & "|" & PubModule.m_UiM.ActivityFloor & item
        Next
        allStr = Mid(allStr, 2)
        ' Every entity the filter returns is erased at once, with no check of its component type,
        ' so the layer naming alone decides what is cleared.
        Dim listInstance = GraphicFilter.GetAllEntity(allStr, "*", False)
        If listInstance IsNot Nothing AndAlso listInstance.Count > 0 Then
            For Each item In listInstance
                item.Erase()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Tells which side of the line through pt1 and pt2 the point pt lies on: 0 on the line,
    ''' otherwise 1 or -1. A near-vertical line (x difference under 1) compares x only; otherwise
    ''' the sign of the vertical residual against the line decides.
    ''' </summary>
    Private Function GetDirection(pt1 As PointDouble, pt2 As PointDouble, pt As PointDouble) As Integer
        ' On a vertical line, a point within 1 unit in x counts as on it; a point to the right
        ' returns -1 and a point to the left returns 1.
        If Math.Abs(pt1.X - pt2.X) < 1 Then
            If Math.Abs(pt.X - pt1.X) < 1 Then
                Return 0
            ElseIf pt.X > pt1.X Then
                Return -1
            Else
                Return 1
            End If
        Else
            ' The residual is pt.Y minus the line's y at pt.X, and anything within 3 units counts
            ' as on the line. With pt1 (0,0), pt2 (10,10) and pt (5,9), the residual is 9-5=4,
            ' which exceeds 3, so the result is 1.
            If Math.Abs(pt.Y - pt1.Y - (pt1.Y - pt2.Y) / (pt1.X - pt2.X) * (pt.X - pt1.X)) > 3 Then
                If pt.Y - pt1.Y - (pt1.Y - pt2.Y) / (pt1.X - pt2.X) * (pt.X - pt1.X) > 0 Then
                    Return 1
                Else
                    Return -1
                End If
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' 保存钢筋
    ''' </summary>
    Public Shared Sub SaveBoardRebar(listBoardDataClass As List(Of BoardDataClass), RecoType As String, pInitBoardData As InitBoardData, isNeedClear As Boolean, Optional pId As Long = 0)
        ' Batch save. RecoType chooses which rebar types are cleared first and which items are
        ' drawn. After drawing, existing jx_mj and jx_dj instances that share a board with the new
        ' ones are erased when isNeedClear is set, and the data form opens on the new instances.
        ' Any exception closes the progress bar and shows its message, but instances drawn before
        ' the failure remain.
        Try
            '清除所有的钢筋
            Dim listStr As New List(Of String)
            Dim listInstanceMj As New List(Of XInstanceBoardMj)
            Dim listInstanceDj As New List(Of XInstanceBoardDj)
            ' "全部" clears jx_kbmj and jx_Fj and keeps the current jx_mj and jx_dj instances for
            ' later erasure. "直接识别" clears only jx_kbmj. "jx_Fj" clears only jx_Fj and collects
            ' nothing for erasure. Any other value clears nothing.
            If RecoType = "全部" Then
                listStr.Add("jx_kbmj")
                listStr.Add("jx_Fj")
                If isNeedClear Then
                    ClearBoardRebar(listStr)
                End If
                ' Existing instances are gathered before any new ones are drawn, so the erase pass
                ' after the loop can only reach instances that were already on the floor.
                Dim listxInstance = PubModule.m_DbM.MxDraw.GetXInstace("jx_mj", PubModule.m_UiM.ActivityFloor)
                For Each item In listxInstance
                    listInstanceMj.Add(DirectCast(item, XInstanceBoardMj))
                Next
                listxInstance = PubModule.m_DbM.MxDraw.GetXInstace("jx_dj", PubModule.m_UiM.ActivityFloor)
                For Each item In listxInstance
                    listInstanceDj.Add(DirectCast(item, XInstanceBoardDj))
                Next
            ElseIf RecoType = "直接识别" Then
                listStr.Add("jx_kbmj")
                If isNeedClear Then
                    ClearBoardRebar(listStr)
                End If
                Dim listxInstance = PubModule.m_DbM.MxDraw.GetXInstace("jx_mj", PubModule.m_UiM.ActivityFloor)
                For Each item In listxInstance
                    listInstanceMj.Add(DirectCast(item, XInstanceBoardMj))
                Next
                listxInstance = PubModule.m_DbM.MxDraw.GetXInstace("jx_dj", PubModule.m_UiM.ActivityFloor)
                For Each item In listxInstance
                    listInstanceDj.Add(DirectCast(item, XInstanceBoardDj))
                Next
            ElseIf RecoType = "jx_Fj" Then
                listStr.Add("jx_Fj")
                If isNeedClear Then
                    ClearBoardRebar(listStr)
                End If
            End If

            ' Counts only items that produced an instance, so the progress value shows bars
            ' created, not items examined.
            Dim loadCount As Integer = 0
            ' The "板钢筋" match item supplies the regex pattern; items whose annotation does not
            ' match it are dropped without notice.
            Dim rebarRegex = PubModule.m_DbM.SystemDb.GetRebarMatchItem("板钢筋")
            SingleProgress.Start(PubModule.m_UiM.MainForm)
            Dim listSymbleName As New List(Of String)
            Dim listSymblebjbz As New List(Of String)
            Dim listInstanceBoardRebar As New List(Of XInstanceBoardRebar)
            For Each item In listBoardDataClass
                SingleProgress.SetProgress("正在识别板钢筋", loadCount)
                ' A null annotation is skipped before ToUpper, which would otherwise throw.
                If item.bjBz Is Nothing Then
                    Continue For
                End If
                ' The annotation is normalised in place on the caller's item, so the caller sees
                ' the upper-cased, "@"-separated text afterwards. For example "c8×200" becomes
                ' "C8@200".
                item.bjBz = item.bjBz.ToUpper
                item.bjBz = item.bjBz.Replace("×", "@")
                Dim rebarMatch As Match = Regex.Match(item.bjBz, rebarRegex.Value)
                If Not rebarMatch.Success Then
                    Continue For
                End If
                ' With "jx_Fj" only jx_Fj items pass; with "直接识别" every item except jx_Fj passes.
                ' With "全部" or any other value, every item passes.
                If RecoType = "jx_Fj" Then
                    If item.bjType = "jx_Fj" Then
                    Else
                        Continue For
                    End If
                ElseIf RecoType = "直接识别" Then
                    If item.bjType = "jx_Fj" Then
                        Continue For
                    End If
                End If
                ' A null result from symbol creation or from drawing skips the item quietly, with
                ' no count, message or erase.
                Dim instanceBoardRebar = PubModule.m_DbM.MxDraw.CreateXSymbleBoardRebar(PubModule.m_UiM.ActivityFloor, item.bjName, item.bjType, item.bjBz, "")
                If instanceBoardRebar Is Nothing Then
                    Continue For
                End If
                Dim boardRebar As XInstanceBoardRebar = DrawXInstance.DrawBoardRebar(instanceBoardRebar)
                If boardRebar Is Nothing Then
                    Continue For
                End If
                ' The board, core-wall and beam id lists are copied as the comma-joined strings
                ' that ToBoardDataClass or the drawing commands built.
                boardRebar.bjSize = item.bjSize
                boardRebar.textObjPoint = item.textObjPoint
                boardRebar.BoardList = item.BoardList
                boardRebar.coreWallListZz = item.CoreWallList
                boardRebar.beamListZz = item.BeamList
                Dim p1 As MxDrawPoint = New MxDrawPointClass
                Dim p2 As MxDrawPoint = New MxDrawPointClass
                ' CType from Double to Integer rounds to the nearest integer with ties to even, so
                ' 10.5 becomes 10 and 11.5 becomes 12. Endpoints are stored on whole units.
                p1.x = CType(item.boardLine.StartPoint.x, Integer)
                p1.y = CType(item.boardLine.StartPoint.y, Integer)
                p2.x = CType(item.boardLine.EndPoint.x, Integer)
                p2.y = CType(item.boardLine.EndPoint.y, Integer)
                ' Puts the stored endpoints in a fixed order: lower y first for a near-vertical
                ' line (x within 1), otherwise smaller x first. A line from (500,300) to (100,300)
                ' is stored as (100,300) then (500,300).
                If Math.Abs(p1.x - p2.x) < 1 Then
                    If p1.y > p2.y Then
                        boardRebar.boardLineFirstPt = p2
                        boardRebar.boardLineSecondPt = p1
                    Else
                        boardRebar.boardLineFirstPt = p1
                        boardRebar.boardLineSecondPt = p2
                    End If
                Else
                    If p1.x > p2.x Then
                        boardRebar.boardLineFirstPt = p2
                        boardRebar.boardLineSecondPt = p1
                    Else
                        boardRebar.boardLineFirstPt = p1
                        boardRebar.boardLineSecondPt = p2
                    End If
                End If
                ' jx_Fj writes its left and right sizes onto the entity as Long values, rounded by
                ' CInt, and copies the two bzfw lengths. The edge text comes from pInitBoardData,
                ' so that argument must not be Nothing for an LFACE or RFACE item.
                If boardRebar.ComponentType = "jx_Fj" Then
                    Dim boardFj = DirectCast(boardRebar, XInstanceBoardFj)
                    Dim entity = CType(boardFj.GetEntity, MxDrawCustomEntity)
                    entity.SetLong("boardLeftSize", CInt(boardFj.GetBjLeftSize))
                    entity.SetLong("boardRightSize", CInt(boardFj.GetBjRightSize))
                    boardFj.bzfwLen1 = item.bzfwLen1
                    boardFj.bzfwLen2 = item.bzfwLen2
                    ' LFACE takes ComboBox2 and RFACE takes ComboBox1. Any other bjTCType leaves
                    ' the Upper_Lower_Edge string unset.
                    If item.bjTCType = "LFACE" Then
                        entity.SetString("Upper_Lower_Edge", pInitBoardData.ComboBox2)
                    ElseIf item.bjTCType = "RFACE" Then
                        entity.SetString("Upper_Lower_Edge", pInitBoardData.ComboBox1)
                    End If
                ElseIf boardRebar.ComponentType = "jx_kbmj" Then
                    Dim boardKbmj = DirectCast(boardRebar, XInstanceBoardKbmj)
                    Dim entity = CType(boardKbmj.GetEntity, MxDrawCustomEntity)
                    entity.SetLong("boardLeftSize", CInt(boardKbmj.GetBjLeftSize))
                    entity.SetLong("boardRightSize", CInt(boardKbmj.GetBjRightSize))
                    boardKbmj.bzfwLen1 = item.bzfwLen1
                    boardKbmj.bzfwLen2 = item.bzfwLen2
                    entity.SetString("Upper_Lower_Edge", pInitBoardData.ComboBox3)
                ElseIf boardRebar.ComponentType = "jx_mj" Then
                    ' Gathers the distinct board ids covered by the new jx_mj bars. Empty pieces
                    ' from doubled or stray commas are skipped, so "12,,15" adds 12 and 15.
                    Dim listText = boardRebar.BoardList.Split(","c)
                    For Each itemText In listText
                        If itemText = "" Then
                            Continue For
                        End If
                        If listSymbleName.Contains(itemText) Then
                            Continue For
                        End If
                        listSymbleName.Add(itemText)
                    Next
                ElseIf boardRebar.ComponentType = "jx_dj" Then
                    Dim listText = boardRebar.BoardList.Split(","c)
                    For Each itemText In listText
                        If itemText = "" Then
                            Continue For
                        End If
                        If listSymblebjbz.Contains(itemText) Then
                            Continue For
                        End If
                        listSymblebjbz.Add(itemText)
                    Next
                End If
                ' Called only after all properties and entity values are set, so the assertion
                ' sees the finished instance.
                boardRebar.AssertBoardRebar()
                listInstanceBoardRebar.Add(boardRebar)

                loadCount = loadCount + 1
            Next
            ' An old jx_mj or jx_dj instance is erased when its board list shares at least one id
            ' with a new bar of the same type. Exit For stops the scan once the entity is gone, so
            ' it is not erased twice.
            If isNeedClear Then
                For Each item In listInstanceMj
                    For Each itemText In listSymbleName
                        ' Both sides are wrapped in commas, so only a whole id on the list matches.
                        ' Id "1A" does not match a stored list "21A,30".
                        If ("," & item.BoardList & ",").Contains("," & itemText & ",") Then
                            item.GetEntity.Erase()
                            Exit For
                        End If
                    Next
                Next
                For Each item In listInstanceDj
                    For Each itemText In listSymblebjbz
                        If ("," & item.BoardList & ",").Contains("," & itemText & ",") Then
                            item.GetEntity.Erase()
                            Exit For
                        End If
                    Next
                Next
            End If
            ' Runs the recognition-end event, the display refresh and the progress close in the
            ' same order as the Catch path, so the progress bar is closed on both paths.
            PubModule.m_DbM.RaiseRecoEnd()
            PubModule.m_DbM.CptCadObj.UpdateDisplay()
            SingleProgress.Close()
            ' Closes the child forms that GetFrmChilds returns for the batch key before a new data
            ' form is shown.
            If FrmBoardRebarData.isOpen Then
                Dim listFrom = CustomClass.GetFrmChilds(PubModule.m_UiM.MainForm, "批量加筋")
                For Each item In listFrom
                    item.Close()
                Next
            End If

            ' The form receives every instance created in this call. currId carries pId, which
            ' defaults to 0.
            Dim frmData As New FrmBoardRebarData
            frmData.currId = pId
            frmData.InitData(listInstanceBoardRebar, True)
            frmData.Show(PubModule.m_UiM.MainForm)
        Catch ex As Exception
            PubModule.m_DbM.RaiseRecoEnd()
            PubModule.m_DbM.CptCadObj.UpdateDisplay()
            SingleProgress.Close()
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ModuleConst.Cx_Title)
        End Try
    End Sub


    ''' <summary>
    ''' 保存钢筋
    ''' </summary>
    Public Shared Sub SaveBoardRebar(listBoardDataClass As List(Of BoardDataClass), pInitBoardData As InitBoardData, Optional rangePolyline As MxDrawPolyline = Nothing)
        ' Interactive save used by the drawing commands. It shares the normalise, create and draw
        ' steps of the batch overload, but it clears nothing, filters by no RecoType and opens no
        ' form. When rangePolyline is given, every bar other than jx_Fj is tied to that outline.
        ' pInitBoardData may be Nothing when only jx_mj or jx_dj items are passed.
        Dim loadCount As Integer = 0
        Dim rebarRegex = PubModule.m_DbM.SystemDb.GetRebarMatchItem("板钢筋")
        Dim listInstanceBoardRebar As New List(Of XInstanceBoardRebar)
        For Each item In listBoardDataClass
            If item.bjBz Is Nothing Then
                Continue For
            End If
            item.bjBz = item.bjBz.ToUpper
            item.bjBz = item.bjBz.Replace("×", "@")
            Dim rebarMatch As Match = Regex.Match(item.bjBz, rebarRegex.Value)
            If Not rebarMatch.Success Then
                Continue For
            End If
            Dim instanceBoardRebar = PubModule.m_DbM.MxDraw.CreateXSymbleBoardRebar(PubModule.m_UiM.ActivityFloor, item.bjName, item.bjType, item.bjBz, "")
            If instanceBoardRebar Is Nothing Then
                Continue For
            End If
            Dim boardRebar As XInstanceBoardRebar = DrawXInstance.DrawBoardRebar(instanceBoardRebar)
            If boardRebar Is Nothing Then
                Continue For
            End If
            ' The cast assumes that every bar type other than jx_Fj drawn here is an
            ' XInstanceBoardSlj.
            If rangePolyline IsNot Nothing Then
                If Not boardRebar.ComponentType = "jx_Fj" Then
                    Dim slj = DirectCast(boardRebar, XInstanceBoardSlj)
                    ' RangeUseCount tells how many vertex entries follow.
                    slj.RangeUseCount = rangePolyline.NumVerts
                    Dim entity As MxDrawCustomEntity = CType(slj.GetEntity, MxDrawCustomEntity)
                    ' Vertex keys are numbered from 1000, so a four-vertex outline writes
                    ' rangePolylinePt1000 to rangePolylinePt1003, each with its matching bulge
                    ' key.
                    For i = 0 To rangePolyline.NumVerts - 1
                        entity.SetPoint("rangePolylinePt" & CStr(i + 1000), rangePolyline.GetPointAt(i))
                        entity.SetDouble("rangePolylineBulge" & CStr(i + 1000), rangePolyline.GetBulgeAt(i))
                    Next
                    ' Runs after the outline is stored on the entity, so GetNewPts works against
                    ' the attached range.
                    slj.GetNewPts(rangePolyline)
                End If
            End If

            boardRebar.bjSize = item.bjSize
            boardRebar.textObjPoint = item.textObjPoint
            boardRebar.BoardList = item.BoardList
            boardRebar.coreWallListZz = item.CoreWallList
            boardRebar.beamListZz = item.BeamList
            Dim p1 As MxDrawPoint = New MxDrawPointClass
            Dim p2 As MxDrawPoint = New MxDrawPointClass
            p1.x = CType(item.boardLine.StartPoint.x, Integer)
            p1.y = CType(item.boardLine.StartPoint.y, Integer)
            p2.x = CType(item.boardLine.EndPoint.x, Integer)
            p2.y = CType(item.boardLine.EndPoint.y, Integer)
            If Math.Abs(p1.x - p2.x) < 1 Then
                If p1.y > p2.y Then
                    boardRebar.boardLineFirstPt = p2
                    boardRebar.boardLineSecondPt = p1
                Else
                    boardRebar.boardLineFirstPt = p1
                    boardRebar.boardLineSecondPt = p2
                End If
            Else
                If p1.x > p2.x Then
                    boardRebar.boardLineFirstPt = p2
                    boardRebar.boardLineSecondPt = p1
                Else
                    boardRebar.boardLineFirstPt = p1
                    boardRebar.boardLineSecondPt = p2
                End If
            End If
            If boardRebar.ComponentType = "jx_Fj" Then
                Dim boardFj = DirectCast(boardRebar, XInstanceBoardFj)
                Dim entity = CType(boardFj.GetEntity, MxDrawCustomEntity)
                entity.SetLong("boardLeftSize", CInt(boardFj.GetBjLeftSize))
                entity.SetLong("boardRightSize", CInt(boardFj.GetBjRightSize))
                boardFj.bzfwLen1 = item.bzfwLen1
                boardFj.bzfwLen2 = item.bzfwLen2
                ' useBasePt is set only by the Fj command when the segment has no owning member,
                ' so bars cut from beams or walls keep their default base point.
                If item.useBasePt IsNot Nothing Then
                    boardFj.useBasePt = item.useBasePt
                End If
                If item.bjTCType = "LFACE" Then
                    entity.SetString("Upper_Lower_Edge", pInitBoardData.ComboBox2)
                ElseIf item.bjTCType = "RFACE" Then
                    entity.SetString("Upper_Lower_Edge", pInitBoardData.ComboBox1)
                End If
            ElseIf boardRebar.ComponentType = "jx_kbmj" Then
                Dim boardKbmj = DirectCast(boardRebar, XInstanceBoardKbmj)
                Dim entity = CType(boardKbmj.GetEntity, MxDrawCustomEntity)
                entity.SetLong("boardLeftSize", CInt(boardKbmj.GetBjLeftSize))
                entity.SetLong("boardRightSize", CInt(boardKbmj.GetBjRightSize))
                boardKbmj.bzfwLen1 = item.bzfwLen1
                boardKbmj.bzfwLen2 = item.bzfwLen2
                entity.SetString("Upper_Lower_Edge", pInitBoardData.ComboBox3)
            End If
            boardRebar.AssertBoardRebar()
            listInstanceBoardRebar.Add(boardRebar)

            loadCount = loadCount + 1
        Next
        ' The add-end event is raised once per call, carrying only the first new entity. Nothing
        ' is raised or refreshed when no bar was created.
        If listInstanceBoardRebar.Count > 0 Then
            PubModule.m_DbM.RaiseAddInstanceEnd(Nothing, New AddInstanceEndEventArgs(listInstanceBoardRebar(0).GetEntity))
            PubModule.m_DbM.CptCadObj.UpdateDisplay()
        End If
    End Sub
    ''' <summary>
    ''' 转换为板钢筋数据类
    ''' </summary>
    Public Shared Function ToBoardDataClass(pBoardInfoClass As BoardInfoClass) As BoardDataClass
        ' Copies one recognised board record into the draw record. Each id list is joined with
        ' commas: MxIds 3 and 7 give ",3,7", and Mid drops the leading comma to leave "3,7".
        Dim pItem As New BoardDataClass
        Dim BoardList As String = ""
        For Each item In pBoardInfoClass.BoardList
            BoardList = BoardList & "," & item.MxId
        Next
        BoardList = Mid(BoardList, 2)
        pItem.BoardList = BoardList
        Dim CoreWallList As String = ""
        For Each item In pBoardInfoClass.CoreWallList
            CoreWallList = CoreWallList & "," & item.MxId
        Next
        CoreWallList = Mid(CoreWallList, 2)
        pItem.CoreWallList = CoreWallList
        Dim BeamList As String = ""
        For Each item In pBoardInfoClass.BeamList
            BeamList = BeamList & "," & item.MxId
        Next
        BeamList = Mid(BeamList, 2)
        pItem.BeamList = BeamList
        Dim pt1 As New PointDouble
        Dim pt2 As New PointDouble
        ' Endpoints are read as PointDouble and rebuilt at z = 0, so the stored line is always
        ' planar.
        pBoardInfoClass.boardLine.GetBegEndPoint(pt1, pt2)
        Dim newPt1 = ConstructPoint(pt1.X, pt1.Y, 0)
        Dim newPt2 = ConstructPoint(pt2.X, pt2.Y, 0)
        pItem.boardLine = ConstructLine(newPt1, newPt2)
        ' Without a text object, textObjPoint stays Nothing. useBasePt is never set here.
        If pBoardInfoClass.textObj IsNot Nothing Then
            Dim newPt3 = ConstructPoint(pBoardInfoClass.textObj.textObj.X, pBoardInfoClass.textObj.textObj.Y, 0)
            pItem.textObjPoint = newPt3
        End If
        pItem.bjName = pBoardInfoClass.bjName
        pItem.bjType = pBoardInfoClass.bjType
        pItem.bjBz = pBoardInfoClass.bjBz

        pItem.bjSize = pBoardInfoClass.bjSize
        pItem.bjTCType = pBoardInfoClass.bjTCType
        pItem.bzfwLen1 = pBoardInfoClass.bzfwLen1
        pItem.bzfwLen2 = pBoardInfoClass.bzfwLen2
        Return pItem
    End Function


    ''' <summary>
    ''' Removes range outlines in two passes: first custom entities tagged with the range-polyline
    ''' component type, then everything on the range-polyline layer. It ends by clearing
    ''' listBoardRange.
    ''' </summary>
    Public Shared Sub ClearRangePolyline()
        Dim listInstance = GraphicFilter.GetAllEntity("", "*", False)
        Dim listCustomEntity As New List(Of MxDrawCustomEntity)
        If listInstance IsNot Nothing Then
            For Each item In listInstance
                ' The cast expects every entity returned by the unfiltered query to be a custom
                ' entity.
                Dim temp = DirectCast(item, MxDrawCustomEntity)
                If temp.GetString(ModuleConst.Cx_ComponentType) = ModuleConst.Cx_rangePolyline Then
                    listCustomEntity.Add(temp)
                End If
            Next
        End If
        ' Erasing happens after the scan so the returned collection is not changed while it is
        ' being enumerated.
        For Each item In listCustomEntity
            item.Erase()
        Next
        Dim listEntity = GraphicFilter.GetAllEntity(ModuleConst.Cx_Layer_rangePolyline, Nothing, False)
        If listEntity IsNot Nothing AndAlso listEntity.Count > 0 Then
            For Each item In listEntity
                item.Erase()
            Next
        End If
        PubModule.m_DbM.CptCadObj.UpdateDisplay()
        ' Once emptied, DrawBoardRebarSlj in multi-board or range mode asks for boards or a range
        ' again instead of reusing the old ones.
        listBoardRange.Clear()
    End Sub

    ''' <summary>
    ''' A pType label paired with distinct strings kept in first-seen order.
    ''' </summary>
    Public Class StringType
        Public listStr As New List(Of String)
        Public pType As String
    End Class


    ''' <summary>
    ''' Edge texts written to Upper_Lower_Edge: ComboBox1 for RFACE jx_Fj bars, ComboBox2 for LFACE
    ''' jx_Fj bars and ComboBox3 for jx_kbmj bars.
    ''' </summary>
    Public Class InitBoardData
        Public ComboBox1 As String = ""
        Public ComboBox2 As String = ""
        Public ComboBox3 As String = ""
    End Class
    ''' <summary>
    ''' 画板钢筋数据类
    ''' </summary>
    Public Class BoardDataClass
        ''' <summary>
        ''' The three id lists are comma-joined strings; the batch erase compares them id by id
        ''' after wrapping them in commas.
        ''' </summary>
        Public BoardList As String = ""
        Public BeamList As String = ""
        Public CoreWallList As String = ""
        Public boardLine As MxDrawLine
        Public textObjPoint As MxDrawPoint
        Public bjName As String
        Public bjType As String
        Public bjBz As String
        ''' <summary>
        ''' For jx_kbmj and jx_Fj bars drawn here this is "left,right", for example "1200,900".
        ''' </summary>
        Public bjSize As String
        Public bjTCType As String
        Public bzfwLen1 As Double
        Public bzfwLen2 As Double
        Public useBasePt As MxDrawPoint
    End Class
    ''' <summary>
    ''' 板范围类
    ''' </summary>
    Public Class BoardRange
        Public pPolyline As MxDrawPolyline
        Public ReadOnly Property BoardList() As String
            Get
                Dim result As String = ""
                ' On the first read with no boards cached, selects the active floor's b_Board
                ' entities inside pPolyline and caches them, so the getter changes listBoard. If
                ' nothing is found, the cache stays empty and every later read queries again and
                ' returns "".
                If listBoard.Count = 0 Then
                    Dim filter As String = ModuleConst.Cx_Floor_HeadString & PubModule.m_UiM.ActivityFloor & "b_Board"
                    Dim allSelect = GraphicFilter.GetEntityOfPl(pPolyline, filter, "*", True, False)
                    If allSelect IsNot Nothing AndAlso allSelect.Count > 0 Then
                        For Each item In allSelect
                            Dim tempXInstanceBoard = XElementCreate.CreateAttrBase(PubModule.m_DbM.CptCadObj, item)
                            listBoard.Add(DirectCast(tempXInstanceBoard, XInstanceBoard))
                            result = result & "," & tempXInstanceBoard.GetHandle
                        Next
                        result = Mid(result, 2)
                    End If
                Else
                    ' Once boards are cached, the outline is not queried again, so later edits to
                    ' pPolyline do not change the list.
                    For Each item In listBoard
                        result = result & "," & item.GetHandle
                    Next
                    result = Mid(result, 2)
                End If
                Return result
            End Get
        End Property
        Public listBoard As New List(Of XInstanceBoard)
        ''' <summary>
        ''' Shows the outline in colour 255,0,255 at lineweight 30 on a fixed layer.
        ''' </summary>
        Public Sub Draw()
            Dim col = PubModule.m_DbM.MxDraw.GetColorByComponentType(255, 0, 255)
            pPolyline.TrueColor = col
            pPolyline.Lineweight = 30
            pPolyline.Layer = "图形面领域宽度"
            PubModule.m_DbM.CptCadObj.DrawEntity(pPolyline)
        End Sub
    End Class


    ''' <summary>
    ''' Lets the user click boards one by one and merges their outlines into one range. A keyword
    ''' starts slab rebar drawing on that range; cancel removes the highlights and ends the command.
    ''' </summary>
    Private Class PickBoards : Inherits ExcuteSingleSubCmdBase
        Public Sub New(parentExcute As IExcuteCommand)
            MyBase.New(parentExcute, False)
        End Sub
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            Dim ui As MxDrawUiPrEntity = New MxDrawUiPrEntityClass
            ui.DynamicInputType = MCAD_DynamicInputType.MCAD_DYN_FIXED
            ui.InitUserDraw("rangePolylinePt")
            Dim pickRange As BoardRange = New CustomBoardRebar.BoardRange
            While True
                ' The loop only ends on cancel, so after a keyword starts drawing, this command
                ' keeps waiting for input.
                Select Case ui.go
                    Case MCAD_McUiPrStatus.mcCancel
                        For Each item In pickRange.listBoard
                            item.GetEntity.Highlight(False)
                        Next
                        Exit Sub
                    ' The keyword does nothing until at least one board has given the range an
                    ' outline.
                    Case MCAD_McUiPrStatus.mcKeyWord
                        If pickRange.pPolyline IsNot Nothing Then
                            DrawBoardRebarSlj(pickRange)
                        End If
                    Case MCAD_McUiPrStatus.mcOk
                        Dim currBoard As XInstance = XElementCreate.CreateAttrBase(PubModule.m_DbM.CptCadObj, ui.Entity)
                        ' Clicks on anything other than a board are ignored without a message.
                        If Not currBoard Is Nothing AndAlso currBoard.ComponentType = ModuleConst.Cx_b_Board Then
                            Dim borad As XInstanceBoard = DirectCast(currBoard, XInstanceBoard)
                            Dim isNeeded As Boolean = IsNeedBoard(pickRange.listBoard, borad)
                            If isNeeded Then
                                borad.GetEntity.Highlight(True)
                                pickRange.listBoard.Add(borad)
                                Dim listPolyline As New List(Of MxDrawPolyline)
                                For Each item In pickRange.listBoard
                                    listPolyline.Add(item.GetGeometry)
                                Next
                                ' The merged outline is rebuilt from every picked board each time,
                                ' so the range grows with each accepted pick.
                                Dim resultPolyline = CloseClass.GetSingleMaxArea(listPolyline)
                                pickRange.pPolyline = resultPolyline
                            Else
                                MsgBox("板不在板领域内！", MsgBoxStyle.OkOnly, ModuleConst.Cx_Title)
                            End If
                        End If
                End Select
            End While
        End Sub

        ''' <summary>
        ''' Returns False if any listed board has the same handle; otherwise True on the first that
        ''' meets the judged board's outline with no extension. The first pick is always accepted, and
        ''' a board touching none of the picked boards is rejected.
        ''' </summary>
        Private Function IsNeedBoard(listBoard As List(Of XInstanceBoard), judgeBoard As XInstanceBoard) As Boolean
            If listBoard.Count = 0 Then
                Return True
            Else
                Dim geo = judgeBoard.GetGeometry
                For Each board In listBoard
                    If board.GetHandle = judgeBoard.GetHandle Then
                        Return False
                    End If
                Next
                For Each board In listBoard
                    Dim resultPt = geo.IntersectWith(board.GetGeometry, MCAD_McExtendOption.mcExtendNone)
                    If resultPt IsNot Nothing AndAlso resultPt.Count > 0 Then
                        Return True
                    End If
                Next
                Return False
            End If
        End Function

    End Class


    ''' <summary>
    ''' One preview line with optional overrides. Empty pBjName or pBjbz means the save uses the
    ''' active symbol's name or annotation.
    ''' </summary>
    Public Class BoardRebarLineClass
        Public pLine As MxDrawLine = New MxDrawLineClass
        Public pBjName As String = ""
        Public pBjbz As String = ""
    End Class
    ''' <summary>
    ''' 板钢筋
    ''' </summary>
    Private Class DrawingBoardRebarSlj : Inherits ExcuteSingleSubCmdBase
        ''' <summary>
        ''' Cursor point, reused by every dynamic draw.
        ''' </summary>
        Private toPoint As New MxDrawPoint
        ''' <summary>
        ''' Holds the first click in two-point mode; it is empty again after each save.
        ''' </summary>
        Private listLastPoint As New List(Of MxDrawPoint)
        ''' <summary>
        ''' Holds the angle of the picked edge in parallel-edge mode; it is cleared after each save.
        ''' </summary>
        Private listLastAng As New List(Of Double)
        ''' <summary>
        ''' The range under the cursor, replaced ByRef by JudgePutPointInRange during dynamic
        ''' drawing.
        ''' </summary>
        Private currBoardRange As New BoardRange
        ''' <summary>
        ''' Preview lines rebuilt on each dynamic draw and saved as they are on the next accepted
        ''' click.
        ''' </summary>
        Private listBoardRebarLineClass As New List(Of BoardRebarLineClass)
        Public Sub New(parentExcute As IExcuteCommand)
            MyBase.New(parentExcute, True)
        End Sub
        ''' <summary>
        ''' Saves whatever lines the last dynamic draw computed. Two-point and parallel-edge modes
        ''' first need one setup click, then save on the next click.
        ''' </summary>
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            Dim ui As MxDrawUiPrPoint = New MxDrawUiPrPointClass
            ui.DynamicInputType = MCAD_DynamicInputType.MCAD_DYN_FIXED
            ui.InitUserDraw("rangePolylinePt")
            While True
                If ui.go <> MCAD_McUiPrStatus.mcOk Then
                    Exit Sub
                End If
                ' A click counts only when the current range covers at least one board.
                If currBoardRange.BoardList = "" Then
                    Continue While
                End If
                ' The first click only stores the start point and changes the prompt. The second
                ' click goes on to the save with the line the preview built from that stored
                ' point.
                If PubModule.m_UiM.DrawParam.BtnTwoPointVisible Then
                    If listLastPoint.Count = 0 Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickSecondPtPickLine)
                        listLastPoint.Add(ui.value)
                        Continue While
                    End If
                    If listLastPoint.Count = 1 Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickSecondPointIsk)
                    End If
                    If listLastPoint.Count = 0 Then
                        Continue While
                    End If
                End If
                If PubModule.m_UiM.DrawParam.BtnParallelEdgeVisible Then

                    If listLastAng.Count = 0 Then
                        ' Looks for a straight edge of the range whose perpendicular foot lies
                        ' within 100 of the click. Arc edges are skipped, and the last vertex
                        ' pairs with vertex 0 to close the outline.
                        For i = 0 To currBoardRange.pPolyline.NumVerts - 1
                            Dim bulge = currBoardRange.pPolyline.GetBulgeAt(i)
                            Dim pt1 = currBoardRange.pPolyline.GetPointAt(i)
                            Dim secondIndex = i + 1
                            If i = currBoardRange.pPolyline.NumVerts - 1 Then
                                secondIndex = 0
                            End If
                            Dim pt2 = currBoardRange.pPolyline.GetPointAt(secondIndex)
                            If bulge = 0 Then
                                Dim resultPt = GeometryMath.GetPedalPoint(ui.value.x, ui.value.y, pt1.x, pt1.y, pt2.x, pt2.y)
                                Dim judge = resultPt.DistanceTo(ui.value)
                                If judge < 100 Then
                                    Dim getAng = GeometryMath.GetLineAngle(pt1, pt2)
                                    listLastAng.Add(getAng)
                                    PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickStartPoint)
                                    ' Jumps past the save and the clearing, so the stored angle
                                    ' survives and the next click saves a line parallel to this
                                    ' edge.
                                    GoTo L7
                                End If
                            End If
                        Next
                    ElseIf listLastAng.Count = 1 Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_PleaseSelectBoardlineLineSj)
                    End If
                    ' No edge was near enough, so the click is ignored and parallel-edge mode
                    ' keeps waiting for an edge pick.
                    If listLastAng.Count = 0 Then
                        Continue While
                    End If
                End If

                ' The bar type follows the active symbol. An active symbol of any other type saves
                ' nothing, but the two-point and angle state is still cleared.
                Dim listBoardDataClass As New List(Of BoardDataClass)
                If TypeOf PubModule.m_UiM.ActivityCptNode.Sy Is XSymbleBoardMj Then
                    Dim slj = DirectCast(PubModule.m_UiM.ActivityCptNode.Sy, XSymbleBoardMj)
                    For Each item In listBoardRebarLineClass
                        Dim pItem As New BoardDataClass
                        pItem.BoardList = currBoardRange.BoardList
                        pItem.boardLine = ConstructLine(item.pLine.StartPoint, item.pLine.EndPoint)
                        If item.pBjName = "" Then
                            pItem.bjName = slj.Name
                        Else
                            pItem.bjName = item.pBjName
                        End If
                        pItem.bjType = "jx_mj"
                        If item.pBjbz = "" Then
                            pItem.bjBz = slj.bjBz
                        Else
                            pItem.bjBz = item.pBjbz
                        End If
                        listBoardDataClass.Add(pItem)
                    Next
                    SaveBoardRebar(listBoardDataClass, Nothing, currBoardRange.pPolyline)
                ElseIf TypeOf PubModule.m_UiM.ActivityCptNode.Sy Is XSymbleBoardDj Then
                    Dim slj = DirectCast(PubModule.m_UiM.ActivityCptNode.Sy, XSymbleBoardDj)
                    For Each item In listBoardRebarLineClass
                        Dim pItem As New BoardDataClass
                        pItem.BoardList = currBoardRange.BoardList
                        pItem.boardLine = ConstructLine(item.pLine.StartPoint, item.pLine.EndPoint)
                        If item.pBjName = "" Then
                            pItem.bjName = slj.Name
                        Else
                            pItem.bjName = item.pBjName
                        End If
                        pItem.bjType = "jx_dj"
                        If item.pBjbz = "" Then
                            pItem.bjBz = slj.bjBz
                        Else
                            pItem.bjBz = item.pBjbz
                        End If
                        listBoardDataClass.Add(pItem)
                    Next
                    SaveBoardRebar(listBoardDataClass, Nothing, currBoardRange.pPolyline)
                ElseIf TypeOf PubModule.m_UiM.ActivityCptNode.Sy Is XSymbleBoardKbmj Then
                    Dim slj = DirectCast(PubModule.m_UiM.ActivityCptNode.Sy, XSymbleBoardKbmj)
                    ' Only jx_kbmj needs edge text, so only this branch builds an InitBoardData;
                    ' jx_mj and jx_dj pass Nothing.
                    Dim Spec As New InitBoardData
                    Spec.ComboBox3 = slj.bjTCType
                    For Each item In listBoardRebarLineClass
                        Dim pItem As New BoardDataClass
                        pItem.BoardList = currBoardRange.BoardList
                        pItem.boardLine = ConstructLine(item.pLine.StartPoint, item.pLine.EndPoint)
                        If item.pBjName = "" Then
                            pItem.bjName = slj.Name
                        Else
                            pItem.bjName = item.pBjName
                        End If
                        pItem.bjType = "jx_kbmj"
                        If item.pBjbz = "" Then
                            pItem.bjBz = slj.bjBz
                        Else
                            pItem.bjBz = item.pBjbz
                        End If
                        ' Joins the symbol's sizes as "left,right", for example 1200 and 900 give
                        ' "1200,900".
                        pItem.bjSize = slj.bjLeftSize & "," & slj.bjRightSize
                        listBoardDataClass.Add(pItem)
                    Next
                    SaveBoardRebar(listBoardDataClass, Spec, currBoardRange.pPolyline)
                End If
                ' Clearing after each save makes two-point and parallel-edge modes start over from
                ' their setup click.
                listLastPoint.Clear()
                listLastAng.Clear()
' Target of the jump for the parallel-edge setup click, so it skips the clearing above.
L7:
            End While
        End Sub

        ''' <summary>
        ''' Rebuilds the preview lines on each cursor move, after finding the range that holds the
        ''' reference point. If no range holds it, the sub returns before clearing, so the previous
        ''' lines and range stay and a click still saves them.
        ''' </summary>
        Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            toPoint.x = e.dX
            toPoint.y = e.dY
            ' After the first two-point click, the range is found from that stored point, not from
            ' the cursor, so the line stays in the range where it started.
            If PubModule.m_UiM.DrawParam.BtnTwoPointVisible Then
                If listLastPoint.Count = 0 Then
                    If Not JudgePutPointInRange(toPoint, listBoardRange, currBoardRange) Then
                        Exit Sub
                    End If
                Else
                    If Not JudgePutPointInRange(listLastPoint(0), listBoardRange, currBoardRange) Then
                        Exit Sub
                    End If
                End If
            Else
                If Not JudgePutPointInRange(toPoint, listBoardRange, currBoardRange) Then
                    Exit Sub
                End If
            End If

            ' From here the list describes only the current cursor position.
            listBoardRebarLineClass.Clear()
            ' Level and vertical modes span the whole range horizontally or vertically through the
            ' cursor.
            If PubModule.m_UiM.DrawParam.BtnLevelVisible Then
                Dim line = GetBoardLine(toPoint, 1, currBoardRange)
                If Not line Is Nothing Then
                    Dim pItem = New BoardRebarLineClass
                    pItem.pLine = line
                    listBoardRebarLineClass.Add(pItem)
                End If
            ElseIf PubModule.m_UiM.DrawParam.BtnVerticalVisible Then
                Dim line = GetBoardLine(toPoint, 2, currBoardRange)
                If Not line Is Nothing Then
                    Dim pItem = New BoardRebarLineClass
                    pItem.pLine = line
                    listBoardRebarLineClass.Add(pItem)
                End If
            ElseIf PubModule.m_UiM.DrawParam.BtnTwoPointVisible Then
                ' Nothing is previewed until the first point exists.
                If listLastPoint.Count = 0 Then
                    Exit Sub
                End If
                Dim pt = listLastPoint(0)
                Dim pline As MxDrawLine = New MxDrawLineClass
                Dim line = ConstructLine(toPoint, pt)
                ' The line through both points is clipped to the range. Exactly two crossings are
                ' required, so a line crossing a concave outline four times shows no preview.
                Dim resultPt = currBoardRange.pPolyline.IntersectWith(line, MCAD_McExtendOption.mcExtendOther)
                If resultPt Is Nothing OrElse resultPt.Count <> 2 Then
                    Exit Sub
                End If
                Dim pt1 As MxDrawPoint = New MxDrawPointClass
                Dim pt2 As MxDrawPoint = New MxDrawPointClass
                pt1.x = resultPt.Item(0).x
                pt1.y = resultPt.Item(0).y
                pt2.x = resultPt.Item(1).x
                pt2.y = resultPt.Item(1).y
                ' Same endpoint order as the saved bars: lower y first when near-vertical,
                ' otherwise smaller x first.
                If Math.Abs(pt1.x - pt2.x) < 1 Then
                    If pt1.y < pt2.y Then
                        pline = ConstructLine(pt1.x, pt1.y, pt2.x, pt2.y)
                    Else
                        pline = ConstructLine(pt2.x, pt2.y, pt1.x, pt1.y)
                    End If
                Else
                    If pt1.x < pt2.x Then
                        pline = ConstructLine(pt1.x, pt1.y, pt2.x, pt2.y)
                    Else
                        pline = ConstructLine(pt2.x, pt2.y, pt1.x, pt1.y)
                    End If
                End If
                Dim pItem = New BoardRebarLineClass
                pItem.pLine = pline
                listBoardRebarLineClass.Add(pItem)
            ElseIf PubModule.m_UiM.DrawParam.BtnParallelEdgeVisible Then
                If listLastAng.Count = 0 Then
                    Exit Sub
                End If
                Dim ang = listLastAng(0)
                Dim pline As MxDrawLine = New MxDrawLineClass
                ' A 100-unit seed along the stored edge angle gives the direction; the
                ' intersection then stretches it across the whole range.
                Dim pPoint = GeometryMath.GetExtendPoint(toPoint, GeometryMath.AngleToRadian(ang), 100)
                Dim line = ConstructLine(toPoint, pPoint)
                Dim resultPt = currBoardRange.pPolyline.IntersectWith(line, MCAD_McExtendOption.mcExtendOther)
                If resultPt Is Nothing OrElse resultPt.Count <> 2 Then
                    Exit Sub
                End If
                Dim pt1 As MxDrawPoint = New MxDrawPointClass
                Dim pt2 As MxDrawPoint = New MxDrawPointClass
                pt1.x = resultPt.Item(0).x
                pt1.y = resultPt.Item(0).y
                pt2.x = resultPt.Item(1).x
                pt2.y = resultPt.Item(1).y
                If Math.Abs(pt1.x - pt2.x) < 1 Then
                    If pt1.y < pt2.y Then
                        pline = ConstructLine(pt1.x, pt1.y, pt2.x, pt2.y)
                    Else
                        pline = ConstructLine(pt2.x, pt2.y, pt1.x, pt1.y)
                    End If
                Else
                    If pt1.x < pt2.x Then
                        pline = ConstructLine(pt1.x, pt1.y, pt2.x, pt2.y)
                    Else
                        pline = ConstructLine(pt2.x, pt2.y, pt1.x, pt1.y)
                    End If
                End If
                Dim pItem = New BoardRebarLineClass
                pItem.pLine = pline
                listBoardRebarLineClass.Add(pItem)
            ElseIf PubModule.m_UiM.DrawParam.BtnXYVisible Then
                Dim line = GetBoardLine(toPoint, 1, currBoardRange)
                If Not line Is Nothing Then
                    Dim pItem = New BoardRebarLineClass
                    pItem.pLine = line
                    ' XY mode previews a horizontal and a vertical bar at once. Each takes its
                    ' name and annotation from "name×annotation", so "K1×C8@150" gives name "K1"
                    ' and bjBz "C8@150"; a text without exactly one "×" drops that bar.
                    Dim listItem = Split(PubModule.m_UiM.DrawParam.BarBoardRebarX, "×")
                    If listItem IsNot Nothing AndAlso listItem.Count = 2 Then
                        pItem.pBjName = listItem(0)
                        pItem.pBjbz = listItem(1)
                        listBoardRebarLineClass.Add(pItem)
                    End If
                End If
                line = GetBoardLine(toPoint, 2, currBoardRange)
                If Not line Is Nothing Then
                    Dim pItem = New BoardRebarLineClass
                    pItem.pLine = line
                    Dim listItem = Split(PubModule.m_UiM.DrawParam.BarBoardRebarY, "×")
                    If listItem IsNot Nothing AndAlso listItem.Count = 2 Then
                        pItem.pBjName = listItem(0)
                        pItem.pBjbz = listItem(1)
                        listBoardRebarLineClass.Add(pItem)
                    End If
                End If
            End If
            Dim wd As MxDrawWorldDraw = e.pWorldDraw
            ' Colour comes from the active symbol type's entry, or 255,0,255 when there is none;
            ' all preview lines share it.
            Dim col = PubModule.m_DbM.SystemDb.GjColor.GetGjColorItemByType(PubModule.m_UiM.ActivityCptNode.Sy.ComponentType)
            For Each item In listBoardRebarLineClass
                item.pLine.Lineweight = 30
                If col IsNot Nothing Then
                    Dim col1 = col.GetColor
                    wd.Color = LayerOperate.ConvertColorToInt32(col1.R, col1.G, col1.B)
                Else
                    wd.Color = LayerOperate.ConvertColorToInt32(255, 0, 255)
                End If
                wd.DrawEntity(item.pLine)
            Next

        End Sub
        ''' <summary>
        ''' Builds a 200-unit horizontal (isLevel 1) or vertical (isLevel 2) seed centred on the
        ''' point and clips it to the range. For a rectangle x 0..3000, y 0..2000 and a level click
        ''' at (1000,500), the result is (0,500) to (3000,500). Anything other than exactly two
        ''' crossings returns Nothing.
        ''' </summary>
        Private Function GetBoardLine(toPoint As MxDrawPoint, isLevel As Integer, currBoardRange As BoardRange) As MxDrawLine
            Dim pline As MxDrawLine = New MxDrawLineClass
            ' Any other isLevel leaves the seed as an empty line.
            If isLevel = 1 Then
                Dim pt1 As MxDrawPoint = New MxDrawPointClass
                Dim pt2 As MxDrawPoint = New MxDrawPointClass
                pt1.x = toPoint.x - 100
                pt1.y = toPoint.y
                pt2.x = toPoint.x + 100
                pt2.y = toPoint.y
                pline = ConstructLine(pt1, pt2)
            ElseIf isLevel = 2 Then
                Dim pt1 As MxDrawPoint = New MxDrawPointClass
                Dim pt2 As MxDrawPoint = New MxDrawPointClass
                pt1.x = toPoint.x
                pt1.y = toPoint.y - 100
                pt2.x = toPoint.x
                pt2.y = toPoint.y + 100
                pline = ConstructLine(pt1, pt2)
            End If
            ' The seed must count as unbounded here, because a 200-unit segment rarely reaches the
            ' outline on its own.
            Dim resultPt = currBoardRange.pPolyline.IntersectWith(pline, MCAD_McExtendOption.mcExtendOther)
            If Not resultPt Is Nothing AndAlso resultPt.Count = 2 Then
                Dim pt1 As MxDrawPoint = New MxDrawPointClass
                Dim pt2 As MxDrawPoint = New MxDrawPointClass
                Dim templPt As MxDrawPoint = New MxDrawPointClass
                pt1 = resultPt.Item(0)
                pt2 = resultPt.Item(1)
                ' Swaps so the returned line starts at the lower point when near-vertical,
                ' otherwise at the smaller x.
                If Math.Abs(pt1.x - pt2.x) < 1 Then
                    If pt1.y > pt2.y Then
                        templPt = pt1
                        pt1 = pt2
                        pt2 = templPt
                    End If
                Else
                    If pt1.x > pt2.x Then
                        templPt = pt1
                        pt1 = pt2
                        pt2 = templPt
                    End If
                End If
                Return ConstructLine(pt1, pt2)
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Takes the first range in list order whose outline contains the point, so with
        ''' overlapping ranges the earlier one wins. When it returns False, currBoardRange keeps its
        ''' previous value.
        ''' </summary>
        Private Function JudgePutPointInRange(toPoint As MxDrawPoint, listBoardRange As List(Of BoardRange), ByRef currBoardRange As BoardRange) As Boolean
            For Each item In listBoardRange
                If PolylineUtil.IsPointInPolygon(toPoint, item.pPolyline, 5, 1) Then
                    currBoardRange = item
                    Return True
                End If
            Next
            Return False
        End Function
    End Class


    ''' <summary>
    ''' A candidate segment for jx_Fj bars: a beam span, a core wall or a board edge. It carries a
    ''' band polygon used for cursor hit tests and the two perpendicular angles used to place the
    ''' bar.
    ''' </summary>
    Public Class FjZzCurveClass
        Public mePolyline As MxDrawPolyline = New MxDrawPolylineClass
        ''' <summary>
        ''' ang1 and ang2 are in degrees and point to the two sides of the segment.
        ''' </summary>
        Public ang1 As Double = 0
        Public ang2 As Double = 0
        Public meStartPt As MxDrawPoint = New MxDrawPointClass
        Public meEndPt As MxDrawPoint = New MxDrawPointClass
        Public meBugle As Double = 0
        Public meXInstanceBase As XInstance = Nothing
        ''' <summary>
        ''' Inside the constructor, pStartPt and pEndPt are the parameters, not the fields of the
        ''' same name, so the bar-end fields stay empty points until a caller sets them.
        ''' </summary>
        Public Sub New(pStartPt As MxDrawPoint, pEndPt As MxDrawPoint, pBugle As Double, Optional pXInstanceBase As XInstance = Nothing)
            If Math.Abs(pStartPt.x - pEndPt.x) < 1 Then
                If pStartPt.y > pEndPt.y Then
                    Dim temp = pStartPt
                    pStartPt = pEndPt
                    pEndPt = temp
                End If
            Else
                If pStartPt.x > pEndPt.x Then
                    Dim temp = pStartPt
                    pStartPt = pEndPt
                    pEndPt = temp
                End If
            End If
            ' The stored order matches the rest of the file: lower y first when near-vertical,
            ' otherwise smaller x first.
            meStartPt = pStartPt
            meEndPt = pEndPt
            meBugle = pBugle
            meXInstanceBase = pXInstanceBase
            RefreshData()
        End Sub
        ''' <summary>
        ''' Recomputes the band and angles after the endpoints change. The splitting code calls it
        ''' after shortening a segment.
        ''' </summary>
        Public Sub RefreshData()
            ' Arc segments are left with the empty polyline and zero angles; the callers skip them
            ' by checking meBugle.
            If meBugle = 0 Then
                Dim listPt = GeometryMath.GetLineBoundPoints(meStartPt, meEndPt, 100, 0, 100, 0)
                mePolyline = PolylineUtil.NewPolyline(listPt, False)
                Dim ang = GeometryMath.GetLineAngle(meStartPt, meEndPt)
                ' For a vertical segment, with 90 as the angle, ang1 = 180 and ang2 = 0, so the
                ' left size extends toward -x. For a horizontal segment, with 0 as the angle, ang1
                ' becomes 270 and ang2 becomes 90, so the left size extends downward and the right
                ' size upward.
                If Math.Abs(ang - 90) < 1 Then
                    ang1 = ang + 90
                    If ang1 > 360 Then
                        ang1 -= 360
                    End If
                    ang2 = ang - 90
                    If ang2 < 0 Then
                        ang2 += 360
                    End If
                Else
                    ang1 = ang - 90
                    If ang1 < 0 Then
                        ang1 += 360
                    End If
                    ang2 = ang + 90
                    If ang2 > 360 Then
                        ang2 -= 360
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Unlike BoardRange, nothing is cached: every read selects the boards around basePt again,
        ''' so reading it twice queries twice.
        ''' </summary>
        Public ReadOnly Property BoardList() As String
            Get
                Dim result As String = ""
                Dim filter As String = ModuleConst.Cx_Floor_HeadString & PubModule.m_UiM.ActivityFloor & "b_Board"
                Dim allSelect = GraphicFilter.GetEntityOfPoint(basePt, 1000, filter, "*", False)
                If allSelect IsNot Nothing AndAlso allSelect.Count > 0 Then

                    For Each item In allSelect
                        Dim tempXInstanceBoard = XElementCreate.CreateAttrBase(PubModule.m_DbM.CptCadObj, item)
                        result = result & "," & tempXInstanceBoard.GetHandle
                    Next
                    result = Mid(result, 2)
                End If
                Return result
            End Get
        End Property
        ''' <summary>
        ''' Distance from basePt to one segment end. A near-vertical segment (x within 5) measures
        ''' to the end point, otherwise to the start. For (0,0)-(4000,0) with basePt (1000,0) it
        ''' gives 1000; for (0,0)-(0,4000) with basePt (0,1000) it gives 3000.
        ''' </summary>
        Public ReadOnly Property GetbzfwLen1 As Double
            Get
                If basePt IsNot Nothing Then
                    If meStartPt IsNot Nothing Then
                        If meEndPt IsNot Nothing Then
                            If Math.Abs(meStartPt.x - meEndPt.x) < 5 Then
                                Return basePt.DistanceTo(meEndPt)
                            Else
                                Return basePt.DistanceTo(meStartPt)
                            End If
                        End If
                    End If
                End If
                Return 0
            End Get
        End Property
        ''' <summary>
        ''' Mirror of GetbzfwLen1, measuring to the other end. The two examples there give 3000 and
        ''' 1000.
        ''' </summary>
        Public ReadOnly Property GetbzfwLen2 As Double
            Get
                If basePt IsNot Nothing Then
                    If meEndPt IsNot Nothing Then
                        If meStartPt IsNot Nothing Then
                            If Math.Abs(meStartPt.x - meEndPt.x) < 5 Then
                                Return basePt.DistanceTo(meStartPt)
                            Else
                                Return basePt.DistanceTo(meEndPt)
                            End If
                        End If
                    End If
                End If
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Projects the point onto the segment's line and snaps to the nearer end when the foot
        ''' falls outside. On (0,0)-(4000,0) a cursor at (5000,300) has its foot at (5000,0), so
        ''' basePt becomes (4000,0).
        ''' </summary>
        Public Sub GetBasePt(toPoint As MxDrawPoint)
            Dim pedalPt = GeometryMath.GetPedalPoint(toPoint.x, toPoint.y, meStartPt.x, meStartPt.y, meEndPt.x, meEndPt.y)
            Dim isOnInLine = GeometryMath.IsPointOnLine(pedalPt, meStartPt, meEndPt, False, 1)
            If Not isOnInLine Then
                Dim dist1 = pedalPt.DistanceTo(meStartPt)
                Dim dist2 = pedalPt.DistanceTo(meEndPt)
                If dist1 < dist2 Then
                    pedalPt = meStartPt
                Else
                    pedalPt = meEndPt
                End If
            End If
            basePt = pedalPt
        End Sub
        ''' <summary>
        ''' Foot point on the segment; the bar is centred here and the bzfw lengths are measured
        ''' from it.
        ''' </summary>
        Public basePt As MxDrawPoint = New MxDrawPointClass
        ''' <summary>
        ''' Bar endpoints set by the callers from basePt and the side sizes.
        ''' </summary>
        Public pStartPt As MxDrawPoint = New MxDrawPointClass
        Public pEndPt As MxDrawPoint = New MxDrawPointClass
    End Class

    ''' <summary>
    ''' Places jx_Fj bars across a segment: the cursor picks a member or board edge segment, or
    ''' three clicks define one. A save on an owned segment splits that segment where other members
    ''' cross it.
    ''' </summary>
    Private Class DrawingBoardRebarFj : Inherits ExcuteSingleSubCmdBase
        Private toPoint As MxDrawPoint = New MxDrawPointClass
        Private listFjZzCurveClass As New List(Of FjZzCurveClass)
        Private currFjZzCurveClass As FjZzCurveClass = Nothing
        Private listPt As New List(Of MxDrawPoint)
        Public Sub New(parentExcute As IExcuteCommand)
            MyBase.New(parentExcute, True)
        End Sub
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            ' A flag of 0 adopts the caller's segment list; three-point mode passes 1 and keeps
            ' the command's own empty list.
            If CInt(inObjs(1)) = 0 Then
                listFjZzCurveClass = CType(inObjs(0), List(Of FjZzCurveClass))
            End If
            Dim ui As MxDrawUiPrPoint = New MxDrawUiPrPointClass
            ui.DynamicInputType = MCAD_DynamicInputType.MCAD_DYN_FIXED
            ui.InitUserDraw("rangePolylinePt")
            While True
                If ui.go <> MCAD_McUiPrStatus.mcOk Then
                    ' Board-side mode hid the beam and core-wall layers on entry, so leaving the
                    ' command shows them again.
                    If PubModule.m_UiM.DrawParam.BtnPickBoardSideVisible Then
                        Dim listFloorLayer As String = ModuleConst.Cx_Floor_HeadString & PubModule.m_UiM.ActivityFloor & ModuleConst.Cx_Layer_Beam
                        Dim listCoreWallLayer As String = ModuleConst.Cx_Floor_HeadString & PubModule.m_UiM.ActivityFloor & ModuleConst.Cx_Layer_CoreWall
                        LayerOperate.SetLayerVisible(PubModule.m_DbM.CptCadObj, listFloorLayer, True)
                        LayerOperate.SetLayerVisible(PubModule.m_DbM.CptCadObj, listCoreWallLayer, True)
                    End If
                    Exit Sub
                End If
                ' Click one and click two define the segment, and click three gives the base
                ' point. The bar is built only when the active symbol is a jx_Fj symbol, and the
                ' points are then cleared for the next bar.
                If PubModule.m_UiM.DrawParam.BtnThreePointVisible Then
                    listPt.Add(ui.value)
                    If listPt.Count = 1 Then
                        currFjZzCurveClass = Nothing
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_QXZYTBYDDWZ)
                    ElseIf listPt.Count = 2 Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_SJNDZDDWZ)
                    ElseIf listPt.Count = 3 Then
                        If Not TypeOf PubModule.m_UiM.ActivityCptNode.Sy Is XSymbleBoardFj Then
                            Continue While
                        End If
                        Dim slj = DirectCast(PubModule.m_UiM.ActivityCptNode.Sy, XSymbleBoardFj)
                        currFjZzCurveClass = New FjZzCurveClass(listPt(0), listPt(1), 0, Nothing)
                        currFjZzCurveClass.GetBasePt(listPt(2))
                        ' The left size extends along ang1 and the right size along ang2, so on a
                        ' horizontal segment a left size of 800 puts pStartPt 800 below basePt.
                        currFjZzCurveClass.pStartPt = GeometryMath.GetExtendPoint(currFjZzCurveClass.basePt, GeometryMath.AngleToRadian(currFjZzCurveClass.ang1), slj.bjLeftSize)
                        currFjZzCurveClass.pEndPt = GeometryMath.GetExtendPoint(currFjZzCurveClass.basePt, GeometryMath.AngleToRadian(currFjZzCurveClass.ang2), slj.bjRightSize)
                        listPt.Clear()
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickStartPtAndEndPtLineFJBH)
                    End If
                End If

                ' currFjZzCurveClass keeps the last segment the cursor was inside. Outside
                ' three-point mode it is not reset after a save, so each further click saves another
                ' bar there; three-point mode resets it on the first point of the next bar.
                If currFjZzCurveClass Is Nothing Then
                    Continue While
                End If
                ' No boards near the base point means no save, even though the preview shows a
                ' bar.
                If currFjZzCurveClass.BoardList = "" Then
                    Continue While
                End If
                Dim listBoardDataClass As New List(Of BoardDataClass)
                If TypeOf PubModule.m_UiM.ActivityCptNode.Sy Is XSymbleBoardFj Then
                    Dim currFj = DirectCast(PubModule.m_UiM.ActivityCptNode.Sy, XSymbleBoardFj)
                    Dim initData As New InitBoardData

                    Dim pItem As New BoardDataClass
                    pItem.BoardList = currFjZzCurveClass.BoardList
                    pItem.boardLine = ConstructLine(currFjZzCurveClass.pStartPt, currFjZzCurveClass.pEndPt)
                    pItem.bjName = currFj.Name
                    pItem.bjType = "jx_Fj"
                    pItem.bjBz = currFj.bjBz
                    pItem.bjSize = currFj.bjLeftSize & "," & currFj.bjRightSize
                    ' Only segments owned by a beam or core wall are split and linked to their
                    ' member; board edges and three-point segments instead record their base
                    ' point.
                    If currFjZzCurveClass.meXInstanceBase IsNot Nothing Then
                        '将附加筋从中间断开处理
                        Dim listTempFjZzCurveClass As New List(Of FjZzCurveClass)
                        For Each item In listFjZzCurveClass
                            ' The line is rebuilt for each candidate because an earlier split may
                            ' already have shortened the current segment.
                            Dim currLine As MxDrawLine = ConstructLine(currFjZzCurveClass.meStartPt, currFjZzCurveClass.meEndPt)
                            If item.meBugle <> 0 Then
                                Continue For
                            End If
                            ' Arc segments and other segments of the same member never split the
                            ' current one.
                            If item.meXInstanceBase.Id = currFjZzCurveClass.meXInstanceBase.Id Then
                                Continue For
                            End If
                            Dim pLine As MxDrawLine = ConstructLine(item.meStartPt, item.meEndPt)
                            Dim resultPt = currLine.IntersectWith(pLine, MCAD_McExtendOption.mcExtendNone)
                            ' Only a single clean crossing counts, and it must lie more than 100
                            ' from both ends, so crossings at a joint leave the segment whole.
                            If resultPt Is Nothing OrElse resultPt.Count <> 1 Then
                                Continue For
                            End If
                            Dim ang1 = resultPt.Item(0).DistanceTo(currFjZzCurveClass.meStartPt)
                            Dim ang2 = resultPt.Item(0).DistanceTo(currFjZzCurveClass.meEndPt)
                            If ang1 > 100 AndAlso ang2 > 100 Then
                                ' The part that still holds basePt stays current and the other
                                ' part becomes a new segment. With (0,0)-(6000,0), basePt (1000,0)
                                ' and a crossing at (3000,0), the new piece is (3000,0)-(6000,0)
                                ' and the current segment shrinks to (0,0)-(3000,0).
                                If GeometryMath.IsPointOnLine(currFjZzCurveClass.basePt, currFjZzCurveClass.meStartPt, resultPt.Item(0), False, 1) Then
                                    Dim pCurve As New FjZzCurveClass(resultPt.Item(0), currFjZzCurveClass.meEndPt, 0, currFjZzCurveClass.meXInstanceBase)
                                    listTempFjZzCurveClass.Add(pCurve)
                                    currFjZzCurveClass.meEndPt = resultPt.Item(0)
                                    currFjZzCurveClass.RefreshData()
                                Else
                                    Dim pCurve As New FjZzCurveClass(currFjZzCurveClass.meStartPt, resultPt.Item(0), 0, currFjZzCurveClass.meXInstanceBase)
                                    listTempFjZzCurveClass.Add(pCurve)
                                    currFjZzCurveClass.meStartPt = resultPt.Item(0)
                                    currFjZzCurveClass.RefreshData()
                                End If
                            End If
                        Next
                        ' New pieces are appended after the loop, so they are not tested against
                        ' this segment in the same pass but are available to later clicks.
                        listFjZzCurveClass.AddRange(listTempFjZzCurveClass)
                        ' The bar records the owning member's entity handle in the beam or
                        ' core-wall list, matching the member's component type.
                        If currFjZzCurveClass.meXInstanceBase.ComponentType = "jx_BeamMember" Then
                            pItem.BeamList = currFjZzCurveClass.meXInstanceBase.GetEntity.handle
                        ElseIf currFjZzCurveClass.meXInstanceBase.ComponentType = "jx_CoreWallMember" Then
                            pItem.CoreWallList = currFjZzCurveClass.meXInstanceBase.GetEntity.handle
                        End If
                        ' A zero size on either side gives a one-sided LFACE bar that takes its
                        ' edge text from ComboBox2; otherwise RFACE with ComboBox1. The text is
                        ' the symbol's bjTCType for member segments and an empty text for the
                        ' rest.
                        If currFj.bjLeftSize = 0 OrElse currFj.bjRightSize = 0 Then
                            pItem.bjTCType = "LFACE"
                            initData.ComboBox2 = currFj.bjTCType
                        Else
                            pItem.bjTCType = "RFACE"
                            initData.ComboBox1 = currFj.bjTCType
                        End If
                    Else
                        pItem.useBasePt = currFjZzCurveClass.basePt
                        If currFj.bjLeftSize = 0 OrElse currFj.bjRightSize = 0 Then
                            pItem.bjTCType = "LFACE"
                            initData.ComboBox2 = ""
                        Else
                            pItem.bjTCType = "RFACE"
                            initData.ComboBox1 = ""
                        End If
                    End If
                    ' Measured after any split, so in the example above the lengths are 1000 and
                    ' 2000 rather than 1000 and 5000.
                    pItem.bzfwLen1 = currFjZzCurveClass.GetbzfwLen1
                    pItem.bzfwLen2 = currFjZzCurveClass.GetbzfwLen2
                    listBoardDataClass.Add(pItem)
                    SaveBoardRebar(listBoardDataClass, initData, Nothing)
                End If
            End While
        End Sub
        ''' <summary>
        ''' In member and board-side modes, each move finds the segment under the cursor and
        ''' recomputes the bar. In three-point mode it shows the rubber line or the picked segment
        ''' instead, then draws the current bar.
        ''' </summary>
        Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            toPoint.x = e.dX
            toPoint.y = e.dY
            If PubModule.m_UiM.DrawParam.BtnPickZzVisible Then
                GetPutPointInFjZzCurveClass(toPoint, listFjZzCurveClass)
                GetBoardLine(toPoint)
            ElseIf PubModule.m_UiM.DrawParam.BtnPickBoardSideVisible Then
                GetPutPointInFjZzCurveClass(toPoint, listFjZzCurveClass)
                GetBoardLine(toPoint)
            ElseIf PubModule.m_UiM.DrawParam.BtnThreePointVisible Then
                ' With one point picked, a line follows the cursor; with two, the fixed segment is
                ' shown while the base point is chosen.
                If listPt.Count = 1 Then
                    Dim line = ConstructLine(listPt(0), toPoint)
                    line.Lineweight = 30
                    Dim wd As MxDrawWorldDraw = e.pWorldDraw
                    Dim col = PubModule.m_DbM.SystemDb.GjColor.GetGjColorItemByType(PubModule.m_UiM.ActivityCptNode.Sy.ComponentType)
                    If col IsNot Nothing Then
                        Dim col1 = col.GetColor
                        wd.Color = LayerOperate.ConvertColorToInt32(col1.R, col1.G, col1.B)
                    Else
                        wd.Color = LayerOperate.ConvertColorToInt32(255, 0, 255)
                    End If
                    wd.DrawEntity(line)
                    Exit Sub
                ElseIf listPt.Count = 2 Then
                    Dim line = ConstructLine(listPt(0), listPt(1))
                    line.Lineweight = 30
                    Dim wd As MxDrawWorldDraw = e.pWorldDraw
                    Dim col = PubModule.m_DbM.SystemDb.GjColor.GetGjColorItemByType(PubModule.m_UiM.ActivityCptNode.Sy.ComponentType)
                    If col IsNot Nothing Then
                        Dim col1 = col.GetColor
                        wd.Color = LayerOperate.ConvertColorToInt32(col1.R, col1.G, col1.B)
                    Else
                        wd.Color = LayerOperate.ConvertColorToInt32(255, 0, 255)
                    End If
                    wd.DrawEntity(line)
                    Exit Sub
                ElseIf listPt.Count = 0 Then
                    ' With no points picked in three-point mode, the sub returns before the
                    ' current bar is drawn, so the bar just saved is not shown again.
                    Exit Sub
                End If

            End If
            ' Draws the bar between pStartPt and pEndPt in the colour for the active symbol type,
            ' or 255,0,255 when there is none.
            If currFjZzCurveClass IsNot Nothing Then
                Dim line = ConstructLine(currFjZzCurveClass.pStartPt, currFjZzCurveClass.pEndPt)
                line.Lineweight = 30
                Dim wd As MxDrawWorldDraw = e.pWorldDraw
                Dim col = PubModule.m_DbM.SystemDb.GjColor.GetGjColorItemByType(PubModule.m_UiM.ActivityCptNode.Sy.ComponentType)
                If col IsNot Nothing Then
                    Dim col1 = col.GetColor
                    wd.Color = LayerOperate.ConvertColorToInt32(col1.R, col1.G, col1.B)
                Else
                    wd.Color = LayerOperate.ConvertColorToInt32(255, 0, 255)
                End If
                wd.DrawEntity(line)
            End If
        End Sub
        ''' <summary>
        ''' Moves the bar of the current segment to follow the cursor. The cast expects the active
        ''' symbol to be a jx_Fj symbol while this command runs.
        ''' </summary>
        Private Sub GetBoardLine(toPoint As MxDrawPoint)
            If currFjZzCurveClass Is Nothing Then
                Exit Sub
            End If
            If currFjZzCurveClass.meBugle <> 0 Then
                Exit Sub
            End If
            Dim slj = DirectCast(PubModule.m_UiM.ActivityCptNode.Sy, XSymbleBoardFj)
            '获取偏移线
            currFjZzCurveClass.GetBasePt(toPoint)
            currFjZzCurveClass.pStartPt = GeometryMath.GetExtendPoint(currFjZzCurveClass.basePt, GeometryMath.AngleToRadian(currFjZzCurveClass.ang1), slj.bjLeftSize)
            currFjZzCurveClass.pEndPt = GeometryMath.GetExtendPoint(currFjZzCurveClass.basePt, GeometryMath.AngleToRadian(currFjZzCurveClass.ang2), slj.bjRightSize)
        End Sub
        ''' <summary>
        ''' Picks the first straight segment, in list order, whose band polygon contains the cursor.
        ''' </summary>
        Private Sub GetPutPointInFjZzCurveClass(toPoint As MxDrawPoint, listFjZzCurveClass As List(Of FjZzCurveClass))
            For Each item In listFjZzCurveClass
                If item.meBugle <> 0 Then
                    Continue For
                End If
                If PolylineUtil.IsPointInPolygon(toPoint, item.mePolyline) Then
                    currFjZzCurveClass = item
                    Exit For
                End If
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Entry point for slab rebar drawing. A range passed in, for example from PickBoards, replaces
    ''' listBoardRange. Without one, single-board mode makes one range per board, and multi-board or
    ''' range mode reuses existing ranges or first asks for boards or a range. Nothing starts when
    ''' no command is running.
    ''' </summary>
    Public Shared Sub DrawBoardRebarSlj(Optional currBoardRange As BoardRange = Nothing)
        Dim activeCmd = ExcuteCmdManager.GetRuningExcute(ModuleConst.Cx_DrawBoardRebar)
        If currBoardRange IsNot Nothing Then
            If PubModule.m_UiM.DrawParam.BtnLevelVisible Then
                PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickStartPtSJBH)
            ElseIf PubModule.m_UiM.DrawParam.BtnVerticalVisible Then
                PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickStartPtSJBH)
            ElseIf PubModule.m_UiM.DrawParam.BtnTwoPointVisible Then
                PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickStartPointIskisj)
            ElseIf PubModule.m_UiM.DrawParam.BtnParallelEdgeVisible Then
                PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickBoardLineLineSj)
            ElseIf PubModule.m_UiM.DrawParam.BtnXYVisible Then
                PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickStartPtSJBH)
            End If
            ' The range is drawn and becomes the only entry, so the drawing command can match the
            ' cursor only inside it.
            currBoardRange.Draw()
            listBoardRange.Clear()
            listBoardRange.Add(currBoardRange)
            If activeCmd IsNot Nothing Then
                ExcuteCmdManager.DoCommand(New DrawingBoardRebarSlj(activeCmd))
            End If
        Else
            If PubModule.m_UiM.DrawParam.BtnSingleBoardVisible Then
                '单板
                If PubModule.m_UiM.DrawParam.BtnLevelVisible Then
                    PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_PLEASEPICKBOARDSJDB)
                ElseIf PubModule.m_UiM.DrawParam.BtnVerticalVisible Then
                    PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_PLEASEPICKBOARDSJDB)
                ElseIf PubModule.m_UiM.DrawParam.BtnTwoPointVisible Then
                    PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_PLEASEPICKBOARDISK)
                ElseIf PubModule.m_UiM.DrawParam.BtnParallelEdgeVisible Then
                    PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_PLEASEPICKBOARDXXBZ)
                ElseIf PubModule.m_UiM.DrawParam.BtnXYVisible Then
                    PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_PLEASEPICKBOARDXY)
                End If
                Dim listBoard As New List(Of XInstanceBoard)
                Dim listInstance = PubModule.m_DbM.MxDraw.GetXInstace("b_Board", PubModule.m_UiM.ActivityFloor)
                listBoardRange.Clear()
                ' Each board becomes its own range, with the board outline as the polygon, so a
                ' bar never spans two boards in this mode.
                For Each item In listInstance
                    Dim temp = DirectCast(item, XInstanceBoard)
                    Dim pRange As New BoardRange
                    pRange.listBoard.Add(temp)
                    pRange.pPolyline = temp.GetGeometry
                    listBoardRange.Add(pRange)
                Next
                If activeCmd IsNot Nothing Then
                    ExcuteCmdManager.DoCommand(New DrawingBoardRebarSlj(activeCmd))
                End If
            ElseIf PubModule.m_UiM.DrawParam.BtnBoardsVisible Then
                ' Ranges left from an earlier pick are reused as they are until ClearRangePolyline
                ' empties the list.
                If Not listBoardRange.Count = 0 Then
                    If PubModule.m_UiM.DrawParam.BtnLevelVisible Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickStartPtSJBH)
                    ElseIf PubModule.m_UiM.DrawParam.BtnVerticalVisible Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickStartPtSJBH)
                    ElseIf PubModule.m_UiM.DrawParam.BtnTwoPointVisible Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickStartPointIskisj)
                    ElseIf PubModule.m_UiM.DrawParam.BtnParallelEdgeVisible Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickBoardLineLineSj)
                    ElseIf PubModule.m_UiM.DrawParam.BtnXYVisible Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickStartPtSJBH)
                    End If
                    If activeCmd IsNot Nothing Then
                        ExcuteCmdManager.DoCommand(New DrawingBoardRebarSlj(activeCmd))
                    End If
                Else
                    If PubModule.m_UiM.DrawParam.BtnLevelVisible Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickBoardFirstPTSJBH)
                    ElseIf PubModule.m_UiM.DrawParam.BtnVerticalVisible Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickBoardFirstPTSJBH)
                    ElseIf PubModule.m_UiM.DrawParam.BtnTwoPointVisible Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickBoardFirstPTSJBH)
                    ElseIf PubModule.m_UiM.DrawParam.BtnParallelEdgeVisible Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickBoardFirstPTSJBH)
                    ElseIf PubModule.m_UiM.DrawParam.BtnXYVisible Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickBoardFirstPTXY)
                    End If

                    ' No ranges yet, so boards are picked first; PickBoards' keyword then calls
                    ' back here with the merged range.
                    If activeCmd IsNot Nothing Then
                        ExcuteCmdManager.DoCommand(New PickBoards(activeCmd))
                    End If
                End If

            ElseIf PubModule.m_UiM.DrawParam.BtnBoardUseVisible Then
                ' A range drawn earlier is reused; otherwise the code switches to board drawing so
                ' the user can draw a range outline first.
                If Not listBoardRange.Count = 0 Then
                    If PubModule.m_UiM.DrawParam.BtnLevelVisible Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickStartPtSJBH)
                    ElseIf PubModule.m_UiM.DrawParam.BtnVerticalVisible Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickStartPtSJBH)
                    ElseIf PubModule.m_UiM.DrawParam.BtnTwoPointVisible Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickStartPointIskisj)
                    ElseIf PubModule.m_UiM.DrawParam.BtnParallelEdgeVisible Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickBoardLineLineSj)
                    ElseIf PubModule.m_UiM.DrawParam.BtnXYVisible Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickStartPtSJBH)
                    End If
                    If activeCmd IsNot Nothing Then
                        ExcuteCmdManager.DoCommand(New DrawingBoardRebarSlj(activeCmd))
                    End If
                Else
                    If PubModule.m_UiM.DrawParam.BtnLevelVisible Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickBoardRangeFirstPtSJBH)
                    ElseIf PubModule.m_UiM.DrawParam.BtnVerticalVisible Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickBoardRangeFirstPtSJBH)
                    ElseIf PubModule.m_UiM.DrawParam.BtnTwoPointVisible Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickBoardRangeFirstPtSJBH)
                    ElseIf PubModule.m_UiM.DrawParam.BtnParallelEdgeVisible Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickBoardRangeFirstPtSJBH)
                    ElseIf PubModule.m_UiM.DrawParam.BtnXYVisible Then
                        PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickBoardRangeFirstPtXY)
                    End If
                    ' Switches the current draw type to Board and clears the last board point
                    ' before starting general drawing; BoardIsShow is set to 5 for that run.
                    PubModule.m_UiM.CurrentDrawType = DrawType.Board
                    PubModule.m_UiM.DrawParam.BoardLastPt = Nothing
                    PubModule.m_UiM.DrawParam.BoardIsShow = 5
                    GeneralDrawingMethod.PutOnDrawingGeneral(PubModule.m_UiM.CurrentDrawType, Nothing, True)
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Entry point for jx_Fj drawing. Each mode builds its candidate segments: beam spans and core
    ''' walls, or board edges, or an empty list for three-point picking. It then starts
    ''' DrawingBoardRebarFj with that list, when a command is running.
    ''' </summary>
    Public Shared Sub DrawBoardRebarFj()
        Dim activeCmd = ExcuteCmdManager.GetRuningExcute(ModuleConst.Cx_DrawBoardRebarFJ)
        If PubModule.m_UiM.DrawParam.BtnPickZzVisible Then
            PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickFjAddressPtFj)
            Dim listFjZzCurveClass As New List(Of FjZzCurveClass)
            Dim listInstancebeamMember = PubModule.m_DbM.MxDraw.GetXInstace(ModuleConst.Cx_jx_BeamMember, PubModule.m_UiM.ActivityFloor)
            If listInstancebeamMember IsNot Nothing AndAlso listInstancebeamMember.Count > 0 Then
                For Each item In listInstancebeamMember
                    Dim temp = DirectCast(item, XInstanceBeam)
                    For Each xInstanceBaseBeamSpan In temp.GetSpans
                        ' Each beam span uses its offset location curve and keeps the beam as
                        ' owner, so saves on it can split and record the beam handle.
                        Dim curveData As New FjZzCurveClass(xInstanceBaseBeamSpan.GetOffsetLocationCuve.GetStartPoint, xInstanceBaseBeamSpan.GetOffsetLocationCuve.GetEndPoint, xInstanceBaseBeamSpan.Bulge, temp)
                        listFjZzCurveClass.Add(curveData)
                    Next
                Next
            End If
            Dim listInstanceCoreWall = PubModule.m_DbM.MxDraw.GetXInstace(ModuleConst.Cx_jx_CoreWallMember, PubModule.m_UiM.ActivityFloor)
            If listInstanceCoreWall IsNot Nothing AndAlso listInstanceCoreWall.Count > 0 Then
                For Each item In listInstanceCoreWall
                    Dim temp = DirectCast(item, XInstanceCoreWall)
                    Dim curveData As New FjZzCurveClass(temp.GetLocationCuve.GetStartPoint, temp.GetLocationCuve.GetEndPoint, temp.Bulge, temp)
                    listFjZzCurveClass.Add(curveData)
                Next
            End If
            If activeCmd IsNot Nothing Then
                ExcuteCmdManager.DoCommand(New DrawingBoardRebarFj(activeCmd), New Object() {listFjZzCurveClass, 0})
            End If
        ElseIf PubModule.m_UiM.DrawParam.BtnPickBoardSideVisible Then
            PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickFjAddressPtBU)
            ' Hiding beams and core walls leaves only board edges visible while the user picks
            ' one.
            Dim listFloorLayer As String = ModuleConst.Cx_Floor_HeadString & PubModule.m_UiM.ActivityFloor & ModuleConst.Cx_Layer_Beam
            Dim listCoreWallLayer As String = ModuleConst.Cx_Floor_HeadString & PubModule.m_UiM.ActivityFloor & ModuleConst.Cx_Layer_CoreWall
            LayerOperate.SetLayerVisible(PubModule.m_DbM.CptCadObj, listFloorLayer, False)
            LayerOperate.SetLayerVisible(PubModule.m_DbM.CptCadObj, listCoreWallLayer, False)
            Dim listFjZzCurveClass As New List(Of FjZzCurveClass)
            Dim listInstanceBoard = PubModule.m_DbM.MxDraw.GetXInstace(ModuleConst.Cx_b_Board, PubModule.m_UiM.ActivityFloor)
            If listInstanceBoard IsNot Nothing AndAlso listInstanceBoard.Count > 0 Then
                For Each item In listInstanceBoard
                    Dim pPolyline = CType(item, XInstanceBoard).GetGeometry
                    ' Every edge becomes a segment with no owner, and the last vertex pairs with
                    ' vertex 0 so the closing edge is included.
                    For i = 0 To pPolyline.NumVerts - 1
                        If i = pPolyline.NumVerts - 1 Then
                            Dim curveData As New FjZzCurveClass(pPolyline.GetPointAt(i), pPolyline.GetPointAt(0), pPolyline.GetBulgeAt(i), Nothing)
                            listFjZzCurveClass.Add(curveData)
                        Else
                            Dim curveData As New FjZzCurveClass(pPolyline.GetPointAt(i), pPolyline.GetPointAt(i + 1), pPolyline.GetBulgeAt(i), Nothing)
                            listFjZzCurveClass.Add(curveData)
                        End If
                    Next
                Next
            End If
            If activeCmd IsNot Nothing Then
                ExcuteCmdManager.DoCommand(New DrawingBoardRebarFj(activeCmd), New Object() {listFjZzCurveClass, 0})
            End If
        ElseIf PubModule.m_UiM.DrawParam.BtnThreePointVisible Then
            PubModule.m_UiM.GuidanceTool.SetInfo(ModuleConst.Cx_pickStartPtAndEndPtLineFJBH)
            If activeCmd IsNot Nothing Then
                ' Flag 1 tells the command to keep its own list and build segments from clicks.
                ExcuteCmdManager.DoCommand(New DrawingBoardRebarFj(activeCmd), New Object() {New List(Of FjZzCurveClass), 1})
            End If
        End If
    End Sub

End Class
End Namespace
