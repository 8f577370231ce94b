' Interactive CAD command that tilts one or more floor slabs or raft-foundation slabs into a
' single inclined plane defined by three points and their elevations. Selected slabs are
' highlighted and grouped, and every outline vertex gets an elevation label: flat groups share
' their top level, while ramp slabs derive each label from their stored axis and slope. The user
' picks labels and types values in the shared InputForm, and after each entry the command moves on
' to the next vertex of the same outline. Once three points are entered, and they are neither
' collinear nor all equal, a level line is moved to the floor's base level to become the tilt
' axis, and the slope, positive direction and defining points are written back to every selected
' slab. The shared slab list, label list, DataBeenCleared and InputForm let ClearRampLine and
' OnClosed erase leftover highlights and labels outside the command loop.
Imports MxDrawXLib
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports RenraRio
Imports BelneVia.Command
Imports AxMxDrawXLib

Namespace CxFmLib


''' <summary>
''' The outer loop in CommandRunning alternates between collecting slabs and, on a keyword
''' confirmation, labelling vertices, gathering three elevations and applying the solved plane. It
''' then clears its state and starts collecting again until the user cancels.
''' </summary>
Public Class ThreePointTilt
    Inherits ExcuteSingleCmdBase
    ''' <summary>
    ''' One selected slab: its instance, symbol, entity handle and the handle of the highlight copy
    ''' drawn for it. Top is left unassigned for ramp slabs, and VB compares Nothing as equal to "",
    ''' so CommandRunning treats those slabs as ramps. For flat slabs Top holds the level text that
    ''' serves as their grouping key in valpt.
    ''' </summary>
    Public Class XSymbleParameter

        ''' <summary>
        ''' Handle of the highlight polyline drawn by GetXSymbleParameter; ErasePl, ClearRampLine
        ''' and OnClosed erase that entity only when this is non-empty.
        ''' </summary>
        Public plHandle As String = ""
        Public pEntityHandle As String = ""
        Public pBoard As XDbInstance.XInstance = Nothing
        Public pXSymble As XDbSymble.XSymble = Nothing
        Public pCustomEntity As MxDrawCustomEntity = Nothing
        Public Ptlist As New List(Of MxDrawPoint)
        Public Top As String

    End Class
    ''' <summary>
    ''' One elevation label drawn at an outline vertex, together with what is needed to redraw it
    ''' and to find its vertex group again.
    ''' </summary>
    Public Class TxtPoint
        Public DrawText As New MxDrawText
        Public point As New MxDrawPoint
        ''' <summary>
        ''' level is the text currently shown. Oldlevel keeps the value from before the first edit,
        ''' so a rejected or undone entry can redraw it, and flat-group lookups into valpt still use
        ''' the original key after the label shows an entered value.
        ''' </summary>
        Public level As String = ""
        Public Oldlevel As String = ""
        ''' <summary>
        ''' Interior point of the outline the vertex belongs to; GetDrawTextPt uses it to place the
        ''' text toward the inside of the outline.
        ''' </summary>
        Public InnerPt As New MxDrawPoint
        ''' <summary>
        ''' Holds "Ramp" plus an index for vertices of ramp slabs, which is also their valpt key; it
        ''' stays empty for flat groups, whose key is their level text.
        ''' </summary>
        Public IsRamp As String = ""

    End Class

    ''' <summary>
    ''' Both values are read from the active floor when the command object is created. TopElevation
    ''' is the base level for ordinary slabs and ButtonElevation is the base level for raft slabs;
    ''' the label and slope formulas multiply them by 1000 to match plan distances.
    ''' </summary>
    Private TopElevation As Double = m_UiM.ActivityFloorNode.FloorLevel.TopLevel
    Private ButtonElevation As Double = m_UiM.ActivityFloorNode.FloorLevel.Level
    ''' <summary>
    ''' Level line of the solved plane at the base elevation; it is set only after a successful
    ''' three-point solution and is then copied to every slab.
    ''' </summary>
    Private TiltAxis As New MxDrawLine
    ''' <summary>
    ''' Maps a group key ("RampN" or a flat group's Top text) to that group's vertex loops. It is
    ''' used to find the next vertex after an entry and to snap a picked label back to its vertex.
    ''' </summary>
    Public valpt As New Dictionary(Of String, List(Of List(Of MxDrawPoint)))
    ''' <summary>
    ''' Picked vertex mapped to the elevation typed for it. It never holds more than three entries,
    ''' because the plane is solved as soon as the count reaches three.
    ''' </summary>
    Public ThreePointList As New Dictionary(Of MxDrawPoint, Double)
    ''' <summary>
    ''' Every label currently drawn by the command. It is Shared so that ClearRampLine can erase the
    ''' labels without an instance.
    ''' </summary>
    Public Shared txtList As New List(Of TxtPoint)


    Dim BoardType As String
    ''' <summary>
    ''' Slope of the solved plane, in level*1000 per plan unit; it is written to each slab and reset
    ''' to 0 after applying.
    ''' </summary>
    Dim radian As Double = 0
    ''' <summary>
    ''' Vertex that follows the last entered one in its loop; InputForm is restarted there so the
    ''' user can type the next value without picking.
    ''' </summary>
    Public nextPt As MxDrawPoint = Nothing
    ''' <summary>
    ''' Reference plan direction for positive slope. A point whose direction to its foot on the axis
    ''' matches this angle lies above the base level, and that point gets +radian in the label
    ''' formula and on the slab.
    ''' </summary>
    Dim PositiveAngle As Double = 0
    Public Shared listXSymbleParameter As New List(Of XSymbleParameter)
    ''' <summary>
    ''' Set to True once highlights and labels are erased, so ClearRampLine and OnClosed do not
    ''' erase them a second time; each pass of the outer loop resets it to False.
    ''' </summary>
    Public Shared DataBeenCleared As Boolean = False
    Public Shared InputForm As New InputPointElevation
    ''' <summary>
    ''' True means the next pass prompts for a pick. AddBorad sets it to False when the current
    ''' selection already contains slabs, so the first pass skips the prompt and starts labelling at
    ''' once.
    ''' </summary>
    Dim newlistIsNull As Boolean = True
    ''' <summary>
    ''' Entry point of the command: it selects slabs, labels their vertices, collects three
    ''' elevations, solves the plane and writes it to the slabs, and repeats until cancelled.
    ''' </summary>
    Protected Overloads Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
        ' 停止其余管理器的工作
        Param.StartPressCategoryTypeExitExcute()
        Param.StartPressFloorExitExcute()
        ' A fresh input form replaces the Shared InputForm on every run, so ClearRampLine and
        ' OnClosed act on this run's form.
        Dim input As New InputPointElevation
        InputForm = input
        '获取当前选中类型
        BoardType = m_UiM.ActivityType
        ' The script button shows as a drop-down while the command runs; ClearDataBeforeReturn
        ' sets it back to Default.
        m_UiM.BarItemManage.SetButtonStyle(PublicComponentType.ThreePointScript, DevExpress.XtraBars.BarButtonStyle.DropDown)
        Dim form As ThreePointTiltPreview = New ThreePointTiltPreview
        ' The preview form is shown only when its Shared IsVisible flag is set, but every cancel
        ' path closes it either way.
        If ThreePointTiltPreview.IsVisible = True Then

            form.Show(m_UiM.MainForm)
        End If


        Dim browsePointPr As New MxDrawUiPrPoint()

        ' Slabs that are already selected become the first batch, so the command can start
        ' directly from a preselection.
        Dim newlist As New List(Of XSymbleParameter)
        AddBorad(newlist)

        While True
            DataBeenCleared = False
            m_UiM.GuidanceTool.SetInfo("拾取斜板（所选斜板底板需在同一标高）:")

            Dim res As MxDrawXLib.MCAD_McUiPrStatus
            ' Preselected slabs are treated like a keyword confirmation: the pick prompt is
            ' skipped and the preselected list replaces the shared slab list.
            If newlistIsNull = True Then
                res = browsePointPr.go()
            Else
                res = MCAD_McUiPrStatus.MCAD_McUiPrStatus_New_Keyword
                listXSymbleParameter = newlist
            End If
            If res = MCAD_McUiPrStatus.MCAD_McUiPrStatus_Cancel Then
                ClearDataBeforeReturn()
                form.Close()
                Return
            ElseIf res = MCAD_McUiPrStatus.MCAD_McUiPrStatus_New_Keyword Then
                ' Cleared after use so that later passes prompt for picks instead of reusing the
                ' preselection.
                If newlistIsNull <> True Then
                    newlistIsNull = True

                End If
                ' A confirmation made with no slabs selected just prompts again.
                If listXSymbleParameter.Count = 0 Then
                    Continue While
                End If
                Dim preptText As New Dictionary(Of MxDrawPoint, Double)
                ' Numbers the ramp groups Ramp1, Ramp2, … in the order their slabs appear in the
                ' list.
                Dim pointindex As Integer = 1

                For Each i As XSymbleParameter In listXSymbleParameter
                    Dim item As XSymbleParameter = i
                    Dim key As String = ""
                    Dim plList As New List(Of MxDrawPolyline)
                    ' A ramp slab is labelled from its own stored tilt; a flat slab is labelled
                    ' with its group's level in the Else branch.
                    If item.Top = "" Then
                        Dim Pl As MxDrawPolyline

                        ' The first polyline returned for the slab geometry is simplified, with
                        ' collinear vertices merged at tolerance 1, and reversed when
                        ' GetRatateDirection rejects its orientation, so every outline is walked
                        ' in the same direction.
                        Pl = ZenriRen.CloseClass.GetMultiMaxArea(item.pBoard.GetGeometry()).First
                        Dim ptlist As New List(Of List(Of MxDrawPoint))
                        Pl = MxMath.PolylineUtil.MergeColinearPoint(Pl, 1)
                        If Not MxMath.PolylineUtil.GetRatateDirection(Pl) Then
                            MxMath.PolylineUtil.Reverse(Pl)
                        End If
                        Dim InnerPt = MxMath.PolylineUtil.GetPolylineInnerPt(Pl)
                        Dim Vlist As New List(Of MxDrawPoint)
                        Dim uperlevel As MxDrawPoint = New MxDrawPoint
                        Dim lowerlevel As MxDrawPoint = New MxDrawPoint
                        Dim boardRadian As Double = 1
                        Dim ptInsDic As New Dictionary(Of MxDrawPoint, Double)
                        Dim level As Double
                        Dim PositiveAngle As Double

                        ' Raft slabs measure from ButtonElevation and ordinary slabs from
                        ' TopElevation. AxisSpt, AxisEpt, Radian and PositiveAngle are the values
                        ' stored by an earlier run of this command.
                        If item.pBoard.ComponentType = PublicComponentType.RaftFoundationBoard Then
                            Dim board = CType(item.pBoard, XDbInstance.XInstanceRaftFoundationBoard)
                            PositiveAngle = board.PositiveAngle
                            uperlevel = board.AxisSpt
                            lowerlevel = board.AxisEpt
                            boardRadian = Math.Abs(board.Radian)
                            level = ButtonElevation
                            ' Unless CreateWay is 3, the three points that defined the slab
                            ' earlier are kept with their levels, so their labels show the exact
                            ' stored values instead of recomputed ones.
                            If Not board.CreateWay = 3 Then
                                ptInsDic.Add(board.PtFirst, board.LevelFirst)
                                ptInsDic.Add(board.PtSecond, board.LevelSecond)
                                ptInsDic.Add(board.PtThird, board.LevelThird)
                            End If
                        Else
                            Dim board = CType(item.pBoard, XDbInstance.XInstanceBoard)
                            PositiveAngle = board.PositiveAngle
                            uperlevel = board.AxisSpt
                            lowerlevel = board.AxisEpt
                            boardRadian = Math.Abs(board.Radian)
                            level = TopElevation
                            If Not board.CreateWay = 3 Then
                                ptInsDic.Add(board.PtFirst, board.LevelFirst)
                                ptInsDic.Add(board.PtSecond, board.LevelSecond)
                                ptInsDic.Add(board.PtThird, board.LevelThird)
                            End If
                        End If

                        ' Each vertex gets at most one label; vertices within 0.1 of one already
                        ' labelled are skipped.
                        For i2 As Integer = 0 To Pl.NumVerts - 1
                            Dim pt = Pl.GetPointAt(i2)

                            If pt Is Nothing Then Continue For
                            Dim IsSamePoint As Boolean = False
                            For Each item1 In Vlist
                                If MxMath.GeometryMath.IsSamePoint(item1, pt, 0.1) Then
                                    IsSamePoint = True
                                    Exit For
                                End If
                            Next
                            If IsSamePoint Then Continue For

                            Dim textLevel As Double
                            ' The side of the axis decides the sign. For example, with a vertex
                            ' 2000 from the axis on the positive side, slope 0.05 and base 3.0,
                            ' the label is (2000*0.05 + 3000)/1000 = 3.1; on the other side it
                            ' would be 2.9.
                            If MxMath.GeometryMath.IsSameAngle(MxMath.GeometryMath.GetLineAngle(pt, MxMath.GeometryMath.GetPedalPoint(pt, uperlevel, lowerlevel)), PositiveAngle, 1) Then
                                textLevel = Math.Round((MxMath.GeometryMath.GetPointToLineDistance(pt, uperlevel, lowerlevel, True) * boardRadian + level * 1000) / 1000, 3)
                            Else
                                textLevel = Math.Round((MxMath.GeometryMath.GetPointToLineDistance(pt, uperlevel, lowerlevel, True) * (-boardRadian) + level * 1000) / 1000, 3)
                            End If
                            ' A stored defining point overrides the computed level for the vertex
                            ' that matches it.
                            For Each kvp As KeyValuePair(Of MxDrawPoint, Double) In ptInsDic
                                If MxMath.GeometryMath.IsSamePoint(kvp.Key, pt, 0.1) Then
                                    textLevel = kvp.Value
                                End If
                            Next
                            Dim DrawPoint As MxDrawPoint = GetDrawTextPt(pt, InnerPt, textLevel.ToString.Length)

                            ' A vertex with no text position is neither labelled nor added to
                            ' Vlist, so the next-vertex walk can never reach it.
                            If DrawPoint Is Nothing Then Continue For
                            Vlist.Add(pt)
                            Dim flag As New TxtPoint
                            flag.DrawText = m_DbM.CptCadObj.ObjectIdToObject(
                                m_DbM.CptCadObj.DrawText(DrawPoint.x, DrawPoint.y, textLevel, 150, 0, 0, 0))
                            m_DbM.CptCadObj.SetEntityDrawOrder(flag.DrawText.ObjectID, 5000000)
                            flag.point = pt
                            flag.level = textLevel
                            flag.InnerPt = InnerPt
                            ' The label records its ramp group key so that later picks can find
                            ' this group in valpt.
                            flag.IsRamp = "Ramp" & pointindex
                            txtList.Add(flag)

                        Next
                        ptlist.Add(Vlist)

                        valpt.Add("Ramp" & pointindex, ptlist)
                        pointindex += 1
                    Else
                        ' Flat slabs sharing the same Top text form one group keyed by that text,
                        ' and the first member met builds the whole group.
                        key = item.Top
                        ' The group was already built from an earlier member, so this slab adds
                        ' nothing more.
                        If valpt.Keys.Contains(key) Then
                            Continue For
                        End If
                        plList.Add(item.pBoard.GetGeometry)
                        For Each i1 As XSymbleParameter In listXSymbleParameter
                            Dim item1 As XSymbleParameter = i1
                            If item Is item1 Then
                                Continue For
                            End If
                            If item1.Top = key Then
                                plList.Add(item1.pBoard.GetGeometry)
                            End If
                        Next
                        If plList.Count > 0 Then
                            ' All geometries of the group go to GetMultiMaxArea together, and each
                            ' polyline it returns becomes one vertex loop of the group.
                            Dim Pl As List(Of MxDrawPolyline) = ZenriRen.CloseClass.GetMultiMaxArea(plList)
                            Dim ptlist As New List(Of List(Of MxDrawPoint))
                            For Each i2 As MxDrawPolyline In Pl
                                Dim Pl2 As MxDrawPolyline = i2
                                Pl2 = MxMath.PolylineUtil.MergeColinearPoint(Pl2, 1)


                                If Not MxMath.PolylineUtil.GetRatateDirection(Pl2) Then
                                    MxMath.PolylineUtil.Reverse(Pl2)
                                End If
                                Dim Vlist As New List(Of MxDrawPoint)
                                Dim InnerPt = MxMath.PolylineUtil.GetPolylineInnerPt(Pl2)

                                For i3 As Integer = 0 To Pl2.NumVerts - 1
                                    Dim pt = Pl2.GetPointAt(i3)

                                    If pt Is Nothing Then Continue For
                                    Dim IsSamePoint As Boolean = False
                                    For Each item1 In Vlist
                                        If MxMath.GeometryMath.IsSamePoint(item1, pt, 0.1) Then
                                            IsSamePoint = True
                                            Exit For
                                        End If
                                    Next
                                    If IsSamePoint Then Continue For

                                    Dim textLevel As Double
                                    ' Every vertex of a flat group shows the group level rounded
                                    ' to three decimals. IsRamp stays empty, so later lookups go
                                    ' through the level text.
                                    textLevel = Math.Round(CDbl(key), 3)

                                    Dim DrawPoint As MxDrawPoint = GetDrawTextPt(pt, InnerPt, textLevel.ToString.Length)
                                    If DrawPoint Is Nothing Then Continue For
                                    Vlist.Add(pt)
                                    Dim flag As New TxtPoint
                                    flag.DrawText = m_DbM.CptCadObj.ObjectIdToObject(
                                        m_DbM.CptCadObj.DrawText(DrawPoint.x, DrawPoint.y, textLevel, 150, 0, 0, 0))

                                    m_DbM.CptCadObj.SetEntityDrawOrder(flag.DrawText.ObjectID, 5000000)
                                    flag.point = pt
                                    flag.level = textLevel
                                    flag.InnerPt = InnerPt
                                    txtList.Add(flag)
                                Next
                                ptlist.Add(Vlist)
                            Next
                            valpt.Add(key, ptlist)
                        End If
                    End If

                Next

                ' Starts the dynamic drawing that calls DynWorldDrawing, which highlights the
                ' label under the cursor.
                StartDynDraw()
                Dim pickpoint As New MxDrawUiPrPoint
                pickpoint.DynamicInputType = MCAD_DynamicInputType.MCAD_DynamicInputType_TwoInputFields
                pickpoint.InitUserDraw("Point-")
                ' Vertex currently being edited; it is updated by a pick and by the automatic step
                ' to nextPt.
                Dim prePoint As New MxDrawPoint
                Dim pretextdic As New Dictionary(Of MxDrawText, String)

                ' Holds the single label the user is working on. Its text entity is erased when
                ' that label is replaced by a new value.
                Dim textDic As New Dictionary(Of MxDrawText, String)
                While True

                    m_UiM.GuidanceTool.SetInfo("请输入第" & ThreePointList.Count + 1 & "个插入点标高:")

                    res = pickpoint.go()
                    If res = MCAD_McUiPrStatus.MCAD_McUiPrStatus_Cancel Then
                        ClearDataBeforeReturn()
                        form.Close()
                        Return
                    ElseIf res = MCAD_McUiPrStatus.MCAD_McUiPrStatus_New_Keyword Then
                        If textDic Is Nothing OrElse textDic.Count = 0 Then
                            Continue While
                        End If

                        Dim PreItem As TxtPoint = New TxtPoint
                        Dim Item As TxtPoint = New TxtPoint

                        Dim lev As String = ""
                        ' The record of the targeted label is found by text position (within 0.1)
                        ' and taken out of txtList. PreItem carries over its ramp key, its
                        ' original level and its interior point, and will replace it.
                        For Each lTxtPoint As TxtPoint In txtList
                            If MxMath.GeometryMath.IsSamePoint(textDic.Keys.First.Position, lTxtPoint.DrawText.Position, 0.1) Then
                                If lTxtPoint.IsRamp <> "" Then
                                    PreItem.IsRamp = lTxtPoint.IsRamp
                                End If
                                If lTxtPoint.Oldlevel = "" Then
                                    PreItem.Oldlevel = lTxtPoint.level
                                Else
                                    PreItem.Oldlevel = lTxtPoint.Oldlevel
                                End If
                                PreItem.InnerPt = lTxtPoint.InnerPt
                                Item = lTxtPoint
                                txtList.Remove(lTxtPoint)
                                Exit For
                            End If
                        Next

                        ' For non-numeric input the text box and the record are restored and the
                        ' prompt repeats, so txtList keeps one record per vertex.
                        If Not IsNumeric(InputForm.Elevation) Then

                            InputForm.TextEdit1.Text = PreItem.Oldlevel
                            txtList.Add(Item)
                            MsgBox("请输入数值", , "提示")
                            Continue While
                        End If
                        ' For a String, comparing with Nothing is the same as comparing with "",
                        ' so this catches an empty entry.
                        If InputForm.Elevation = Nothing Then
                            InputForm.TextEdit1.Text = PreItem.Oldlevel
                            txtList.Add(Item)

                            MsgBox("请输入插入点标高", , "提示")
                            Continue While
                        End If
                        ' The new label is drawn at the vertex the form was started on, placed
                        ' with the same interior point as the label it replaces.
                        Dim DrawPoint As MxDrawPoint = GetDrawTextPt(InputForm.mPt, PreItem.InnerPt, InputForm.Elevation.Length)
                        PreItem.DrawText = m_DbM.CptCadObj.ObjectIdToObject(
                                m_DbM.CptCadObj.DrawText(DrawPoint.x, DrawPoint.y, InputForm.Elevation, 150, 0, 0, 0))
                        m_DbM.CptCadObj.SetEntityDrawOrder(PreItem.DrawText.ObjectID, 5000000)
                        PreItem.point = InputForm.mPt
                        PreItem.level = InputForm.Elevation
                        txtList.Add(PreItem)

                        ' When this vertex already has an entry it is being re-edited: the old
                        ' entry is removed and the vertex group is taken from the ramp key or from
                        ' the original level text.
                        Dim PreVlist As New List(Of List(Of MxDrawPoint))
                        Dim isSame As Boolean = False
                        Try
                            For Each kvp As KeyValuePair(Of MxDrawPoint, Double) In ThreePointList
                                If MxMath.GeometryMath.IsSamePoint(kvp.Key, prePoint, 0.1) Then

                                    ThreePointList.Remove(kvp.Key)
                                    If PreItem.IsRamp <> "" Then
                                        PreVlist = valpt.Item(PreItem.IsRamp)
                                    Else
                                        PreVlist = valpt.Item(PreItem.Oldlevel)

                                    End If
                                    isSame = True
                                    Exit For
                                End If
                            Next
                        Catch ex As Exception
                            ' A failed lookup leaves PreVlist empty; the positional search below
                            ' then finds the group.
                            MsgBox(ex.Message & PreItem.Oldlevel & valpt.Keys.ToList.Item(0), , 1)
                        End Try

                        Try
                            If Not isSame Then
                                If PreItem.IsRamp <> "" Then
                                    PreVlist = valpt.Item(PreItem.IsRamp)

                                Else
                                    ' For a first entry on a flat group the label still shows the
                                    ' group level, which is what the valpt lookup uses.
                                    PreVlist = valpt.Item(textDic.Values.First)
                                End If

                            End If
                        Catch ex As Exception
                            MsgBox(ex.Message, , 2)
                        End Try
                        ' Fallback: search every group for a loop containing the vertex; an empty
                        ' result makes the next-vertex walk below do nothing.
                        If PreVlist.Count = 0 Then
                            PreVlist = GetVertexGroup(InputForm.mPt)
                        End If
                        ThreePointList.Add(InputForm.mPt, CDbl(InputForm.Elevation))

                        ' The third entry hides the form, and the solution block below runs in
                        ' this same iteration.
                        If ThreePointList.Count > 2 Then
                            InputForm.Visible = False
                        Else
                            ' Finds the vertex after the entered one in its loop, wrapping to the
                            ' first. In a loop of four vertices, an entry at index 3 makes index 0
                            ' the next point.
                            For Each i2 As List(Of MxDrawPoint) In PreVlist
                                For i3 As Integer = 0 To i2.Count - 1
                                    If MxMath.GeometryMath.IsSamePoint(i2(i3), InputForm.mPt, 0.1) Then
                                        If i3 + 1 = i2.Count Then
                                            nextPt = i2(0)

                                        Else
                                            nextPt = i2(i3 + 1)

                                        End If
                                    End If
                                Next

                            Next

                            ' The replaced label's old text is erased, and the label at the next
                            ' vertex becomes the target, with InputForm restarted on it.
                            textDic.First.Key.Erase()

                            textDic = getTextPoint(nextPt, txtList, 100)
                            prePoint = nextPt
                            InputForm.Start(m_DbM.CptCadObj, nextPt, textDic.Values.First)
                        End If


                    ElseIf res = MCAD_McUiPrStatus.MCAD_McUiPrStatus_Normal Then
                        ' A normal pick targets the label whose vertex or text lies near the
                        ' point; picks with no label within range are ignored.
                        Dim pt As MxDrawPoint = pickpoint.value

                        Dim textDic1 = getTextPoint(pt, txtList, 100)
                        If textDic1 Is Nothing OrElse textDic1.Count = 0 Then
                            Continue While
                        End If
                        textDic.Clear()

                        textDic.Add(textDic1.Keys.First, textDic1.Values.First)

                        Dim Vlist As New List(Of List(Of MxDrawPoint))
                        Dim isSame As Boolean = False
                        ' The picked label leads back to its vertex. A ramp label uses its ramp
                        ' group. A flat label that was already edited uses Oldlevel, because its
                        ' text now shows the entered value; otherwise the shown level is itself
                        ' the group key.
                        For Each item In txtList
                            If MxMath.GeometryMath.IsSamePoint(textDic1.Keys.First.Position, item.DrawText.Position, 0.1) Then
                                prePoint = item.point
                                For Each kvp As KeyValuePair(Of MxDrawPoint, Double) In ThreePointList

                                    If MxMath.GeometryMath.IsSamePoint(kvp.Key, prePoint, 0.1) Then
                                        isSame = True
                                        Exit For
                                    End If
                                Next
                                If item.IsRamp.Contains("Ramp") Then
                                    Vlist = valpt.Item(item.IsRamp)
                                    isSame = True
                                Else
                                    If isSame Then
                                        Vlist = valpt.Item(item.Oldlevel)
                                    End If

                                End If

                                Exit For

                            End If

                        Next
                        If Not isSame Then
                            Vlist = valpt.Item(textDic1.Values.First)

                        End If
                        ' If no vertex in the group matches, the form is started at a new, unset
                        ' point.
                        Dim DrawPoint As New MxDrawPoint

                        For Each i2 As List(Of MxDrawPoint) In Vlist
                            For i3 As Integer = 0 To i2.Count - 1
                                If MxMath.GeometryMath.IsSamePoint(i2(i3), prePoint, 0.1) Then
                                    DrawPoint = i2(i3)

                                End If
                            Next

                        Next

                        InputForm.Start(m_DbM.CptCadObj, DrawPoint, textDic1.Keys.First.TextString)

                    End If

                    ' With three entries the plane is solved; each failure case undoes the last
                    ' entry and keeps the loop going.
                    If ThreePointList.Count = 3 Then
                        Dim level As Double
                        If BoardType = PublicComponentType.RaftFoundationBoard Then
                            level = ButtonElevation
                        Else
                            level = TopElevation
                        End If
                        level = Math.Round(level, 3)
                        ' Entries sorted by elevation, so list(0) is the lowest and list(2) the
                        ' highest; distance is their plan distance.
                        Dim list = ThreePointList.OrderBy(Function(x) x.Value).ToList
                        Dim Pl As New MxDrawPolyline
                        Dim Pt = New MxDrawPoint
                        Dim distance = MxMath.GeometryMath.CalcDistance(list(0).Key, list(2).Key, False)
                        ' Three equal levels give no tilt. The last entry is dropped and its label
                        ' is redrawn with its original level and targeted again.
                        If list(0).Value = list(1).Value AndAlso list(0).Value = list(2).Value Then
                            MsgBox("三个标高相同，无需找平", , "提示")
                            ThreePointList.Remove(prePoint)
                            Dim Item = New TxtPoint
                            ' The last record in txtList is the label drawn for the latest entry.
                            Dim LastItem = txtList.Last
                            If LastItem.IsRamp <> "" Then
                                Item.IsRamp = LastItem.IsRamp
                            End If
                            If LastItem.Oldlevel = "" Then
                                Item.Oldlevel = LastItem.level
                            Else
                                Item.Oldlevel = LastItem.Oldlevel
                            End If
                            Item.InnerPt = LastItem.InnerPt
                            LastItem.DrawText.Erase()
                            txtList.Remove(LastItem)

                            Dim DrawPoint As MxDrawPoint = GetDrawTextPt(prePoint, Item.InnerPt, Item.Oldlevel.Length)

                            Item.DrawText = m_DbM.CptCadObj.ObjectIdToObject(
                                m_DbM.CptCadObj.DrawText(DrawPoint.x, DrawPoint.y, Item.Oldlevel, 150, 0, 0, 0))
                            m_DbM.CptCadObj.SetEntityDrawOrder(Item.DrawText.ObjectID, 5000000)
                            Item.point = prePoint
                            Item.level = Item.Oldlevel
                            Item.Oldlevel = ""
                            txtList.Add(Item)

                            textDic.First.Key.Erase()
                            textDic.Clear()
                            textDic.Add(Item.DrawText, Item.level)
                            InputForm.Start(m_DbM.CptCadObj, prePoint, Item.level)
                            Continue While
                        ElseIf Not MxMath.GeometryMath.IsTwoLineColinear(list(0).Key, list(1).Key, list(1).Key, list(2).Key, 0.001) Then
                            ' Two equal levels already give a level line of the plane, namely the
                            ' line through those two points.
                            If list(0).Value = list(1).Value Then
                                Pl = MxMath.PolylineUtil.NewPolyline(
                            New MxDrawPoint() {list(0).Key, list(1).Key}, False)

                            ElseIf list(1).Value = list(2).Value Then
                                Pl = MxMath.PolylineUtil.NewPolyline(
                            New MxDrawPoint() {list(1).Key, list(2).Key}, False)

                            ElseIf list(0).Value = list(2).Value Then
                                Pl = MxMath.PolylineUtil.NewPolyline(
                            New MxDrawPoint() {list(0).Key, list(2).Key}, False)
                            Else
                                ' Otherwise the middle level is found between the lowest and
                                ' highest points. For levels 1, 2 and 4, AngleRate is (4-2)/(4-1)
                                ' = 2/3, which is the fraction of distance back from the highest
                                ' point where linear interpolation gives 2.
                                Dim AngleRate = (list(2).Value - list(1).Value) / (list(2).Value - list(0).Value)
                                Dim Pt1 = MxMath.GeometryMath.GetExtendPoint(list(0).Key, list(2).Key, -distance * AngleRate)
                                Pl = MxMath.PolylineUtil.NewPolyline(
                            New MxDrawPoint() {list(1).Key, Pt1}, False)


                            End If

                            ' When one entry equals the base level, the axis is the level line
                            ' moved through that point, and the slope comes from one of the other
                            ' two points.
                            If ThreePointList.Values.Contains(level) Then
                                Dim ptListtoStayout As New Dictionary(Of MxDrawPoint, Double)

                                For Each kvp As KeyValuePair(Of MxDrawPoint, Double) In list
                                    If kvp.Value = level Then
                                        Pt = kvp.Key
                                    Else
                                        ptListtoStayout.Add(kvp.Key, kvp.Value)
                                    End If
                                Next

                                ' OfferSet is given Pt and Pt's distance to the level line, so the
                                ' result is the line moved to pass through Pt, where the plane
                                ' meets the base level.
                                Pl = MxMath.PolylineUtil.OfferSet(Pl, Pt, MxMath.GeometryMath.GetPointToLineDistance(Pt, Pl.GetStartPoint, Pl.GetEndPoint, True))

                                ' Slope is the level difference times 1000 over plan distance. For
                                ' example, a point at 3.6 lying 4000 from an axis at 3.0 gives
                                ' 0.6*1000/4000 = 0.15.
                                radian = Math.Abs(ptListtoStayout.First.Value - level) * 1000 / MxMath.GeometryMath.GetPointToLineDistance(ptListtoStayout.First.Key, Pl.GetStartPoint, Pl.GetEndPoint, True)
                                ' PositiveAngle points from the rising side toward the axis: from
                                ' the point to its foot when the point is higher, and from the
                                ' foot to the point when it is lower.
                                If ptListtoStayout.First.Value > level Then
                                    PositiveAngle = MxMath.GeometryMath.GetLineAngle(ptListtoStayout.First.Key, MxMath.GeometryMath.GetPedalPoint(ptListtoStayout.First.Key, Pl.GetStartPoint, Pl.GetEndPoint))

                                Else
                                    PositiveAngle = MxMath.GeometryMath.GetLineAngle(MxMath.GeometryMath.GetPedalPoint(ptListtoStayout.First.Key, Pl.GetStartPoint, Pl.GetEndPoint), ptListtoStayout.First.Key)

                                End If

                            ElseIf ThreePointList.Values.Max < level Then
                                Dim HighAngleRate = (level - list(2).Value) / (list(2).Value - list(0).Value)
                                Pt = MxMath.GeometryMath.GetExtendPoint(list(0).Key, list(2).Key, distance * HighAngleRate)

                                Pl = MxMath.PolylineUtil.OfferSet(Pl, Pt, MxMath.GeometryMath.GetPointToLineDistance(Pt, Pl.GetStartPoint, Pl.GetEndPoint, True))

                                radian = (level - list(0).Value) * 1000 / MxMath.GeometryMath.GetPointToLineDistance(list(0).Key, Pl.GetStartPoint, Pl.GetEndPoint, True)
                                PositiveAngle = MxMath.GeometryMath.GetLineAngle(MxMath.GeometryMath.GetPedalPoint(list(0).Key, Pl.GetStartPoint, Pl.GetEndPoint), list(0).Key)
                                ' The lowest point lies below the base, so the difference is
                                ' positive; Abs only guarantees the sign.
                                radian = Math.Abs(radian)
                            ElseIf ThreePointList.Values.Min > level Then
                                Dim HighAngleRate = (list(0).Value - level) / (list(2).Value - list(0).Value)
                                Pt = MxMath.GeometryMath.GetExtendPoint(list(2).Key, list(0).Key, distance * HighAngleRate)

                                Pl = MxMath.PolylineUtil.OfferSet(Pl, Pt, MxMath.GeometryMath.GetPointToLineDistance(Pt, Pl.GetStartPoint, Pl.GetEndPoint, True))

                                radian = (list(2).Value - level) * 1000 / MxMath.GeometryMath.GetPointToLineDistance(list(2).Key, Pl.GetStartPoint, Pl.GetEndPoint, True)
                                PositiveAngle = MxMath.GeometryMath.GetLineAngle(list(2).Key, MxMath.GeometryMath.GetPedalPoint(list(2).Key, Pl.GetStartPoint, Pl.GetEndPoint))
                            Else
                                Dim HighAngleRate = (list(2).Value - level) / (list(2).Value - list(0).Value)
                                Pt = MxMath.GeometryMath.GetExtendPoint(list(0).Key, list(2).Key, -distance * HighAngleRate)

                                Pl = MxMath.PolylineUtil.OfferSet(Pl, Pt, MxMath.GeometryMath.GetPointToLineDistance(Pt, Pl.GetStartPoint, Pl.GetEndPoint, True))

                                radian = (list(2).Value - level) * 1000 / MxMath.GeometryMath.GetPointToLineDistance(list(2).Key, Pl.GetStartPoint, Pl.GetEndPoint, True)
                                PositiveAngle = MxMath.GeometryMath.GetLineAngle(list(2).Key, MxMath.GeometryMath.GetPedalPoint(list(2).Key, Pl.GetStartPoint, Pl.GetEndPoint))
                            End If
                            TiltAxis.StartPoint = Pl.GetStartPoint
                            TiltAxis.EndPoint = Pl.GetEndPoint

                            ' Leaving the entry loop applies TiltAxis, radian and PositiveAngle to
                            ' every selected slab.
                            Exit While
                        Else
                            MsgBox("三个点在同一直线上，无法确定斜板底", , "提示")
                            ThreePointList.Remove(prePoint)
                            Dim Item = New TxtPoint
                            Dim LastItem = txtList.Last
                            If LastItem.IsRamp <> "" Then
                                Item.IsRamp = LastItem.IsRamp
                            End If
                            If LastItem.Oldlevel = "" Then
                                Item.Oldlevel = LastItem.level
                            Else
                                Item.Oldlevel = LastItem.Oldlevel
                            End If
                            Item.InnerPt = LastItem.InnerPt

                            LastItem.DrawText.Erase()
                            txtList.Remove(LastItem)

                            Dim DrawPoint As MxDrawPoint = GetDrawTextPt(prePoint, Item.InnerPt, Item.Oldlevel.Length)

                            Item.DrawText = m_DbM.CptCadObj.ObjectIdToObject(
                                m_DbM.CptCadObj.DrawText(DrawPoint.x, DrawPoint.y, Item.Oldlevel, 150, 0, 0, 0))
                            m_DbM.CptCadObj.SetEntityDrawOrder(Item.DrawText.ObjectID, 5000000)
                            Item.point = prePoint
                            Item.level = Item.Oldlevel
                            Item.Oldlevel = ""
                            txtList.Add(Item)
                            textDic.First.Key.Erase()
                            textDic.Clear()
                            textDic.Add(Item.DrawText, Item.level)

                            InputForm.Start(m_DbM.CptCadObj, prePoint, Item.level)
                            Continue While
                        End If

                    End If

                End While
                ' The same plane is written to each slab: its slope sign, a direction arrow inside
                ' its outline, the axis and the three defining points.
                For Each i2 As XSymbleParameter In listXSymbleParameter
                    If i2.pBoard.ComponentType = PublicComponentType.RaftFoundationBoard Then
                        Dim board = CType(i2.pBoard, XDbInstance.XInstanceRaftFoundationBoard)

                        Dim Pl = board.GetGeometry
                        Dim InnerPt = MxMath.PolylineUtil.GetPolylineInnerPt(Pl)
                        Dim pfoolptc As MxDrawPoint = MxMath.GeometryMath.GetPedalPoint(InnerPt, TiltAxis.StartPoint, TiltAxis.EndPoint)
                        ' When the slab's interior point lies on the axis, it cannot give a
                        ' direction, so a point 10 units off along the perpendicular replaces it
                        ' and the original point serves as the foot.
                        If MxMath.GeometryMath.IsPointOnLine(InnerPt, TiltAxis.StartPoint, TiltAxis.EndPoint, True, 1) Then
                            pfoolptc = InnerPt
                            Dim arrowAxisX As MxDrawPoint()
                            arrowAxisX = MxMath.GeometryMath.GetPedalLine(InnerPt, MxMath.GeometryMath.GetLineRadian(TiltAxis.StartPoint, TiltAxis.EndPoint), 10, 10)
                            InnerPt = arrowAxisX(1)
                        Else
                            pfoolptc = MxMath.GeometryMath.GetPedalPoint(InnerPt, TiltAxis.StartPoint, TiltAxis.EndPoint)
                        End If

                        Dim BoundaryIntersectsArray As MxDrawPoints

                        ' Outline intersections with the line through the interior point and its
                        ' foot on the axis, with the line extended past both points.
                        BoundaryIntersectsArray = MxMath.PolylineUtil.GetIntersectPointWithLine(Pl, InnerPt, pfoolptc, True)

                        Dim MaxPoint As MxDrawPoint = New MxDrawPoint
                        Dim MinPoint As MxDrawPoint = New MxDrawPoint
                        Dim First_BoundaryIntersect_DIS As Double = Double.MaxValue
                        Dim Second_BoundaryIntersect_DIS As Double = Double.MaxValue
                        ' MinPoint is the nearest crossing behind the interior point, away from
                        ' the axis; MaxPoint is the nearest crossing toward the axis. Together
                        ' they bound the arrow.
                        Dim ptAngle As Double = GeometryMath.GetLineAngle(InnerPt, pfoolptc)
                        For i6 As Integer = 0 To BoundaryIntersectsArray.Count - 1
                            Dim Dis As Double = MxMath.GeometryMath.CalcDistance(BoundaryIntersectsArray.Item(i6), InnerPt, False)
                            If GeometryMath.IsSameAngle(GeometryMath.GetLineAngle(BoundaryIntersectsArray.Item(i6), InnerPt), ptAngle, 1) Then
                                If Dis < Second_BoundaryIntersect_DIS Then
                                    Second_BoundaryIntersect_DIS = Dis
                                    MinPoint = BoundaryIntersectsArray.Item(i6)

                                End If

                            End If
                            If GeometryMath.IsSameAngle(GeometryMath.GetLineAngle(InnerPt, BoundaryIntersectsArray.Item(i6)), ptAngle, 1) Then

                                If Dis < First_BoundaryIntersect_DIS Then
                                    First_BoundaryIntersect_DIS = Dis
                                    MaxPoint = BoundaryIntersectsArray.Item(i6)

                                End If
                            End If
                        Next
                        ' The arrow is inset by 10% of the crossing span at each end, so its tips
                        ' stay inside the outline.
                        Dim arrowLen As Double = MxMath.GeometryMath.CalcDistance(MinPoint, MaxPoint, False) * 0.1
                        ' The slope is positive when the direction from the slab toward the axis
                        ' matches PositiveAngle, which places the slab on the rising side.
                        If GeometryMath.IsSameAngle(GeometryMath.GetLineAngle(InnerPt, pfoolptc), PositiveAngle, 1) Then
                            board.Radian = radian

                        Else
                            board.Radian = -radian

                        End If

                        ' The arrow's start and end are swapped by slope sign, so the arrow always
                        ' follows the same sense of the slope.
                        If board.Radian < 0 Then
                            board.ArrowSpt = GeometryMath.GetExtendPoint(MinPoint, MaxPoint, -arrowLen)
                            board.ArrowEpt = GeometryMath.GetExtendPoint(MaxPoint, MinPoint, -arrowLen)
                        Else

                            board.ArrowSpt = GeometryMath.GetExtendPoint(MaxPoint, MinPoint, -arrowLen)
                            board.ArrowEpt = GeometryMath.GetExtendPoint(MinPoint, MaxPoint, -arrowLen)

                        End If
                        board.ArrowtoAxisSpt = MinPoint
                        board.ArrowtoAxisEpt = pfoolptc

                        board.PositiveAngle = PositiveAngle

                        board.AxisSpt = TiltAxis.GetStartPoint
                        board.AxisEpt = TiltAxis.GetEndPoint

                        ' The three entries are stored in the dictionary's enumeration order; the
                        ' ramp branch near the top reads them back to label these points exactly
                        ' on the next run.
                        board.PtFirst = ThreePointList.Keys.ToList.Item(0)
                        board.PtSecond = ThreePointList.Keys.ToList.Item(1)
                        board.PtThird = ThreePointList.Keys.ToList.Item(2)

                        board.LevelFirst = ThreePointList.Values.ToList.Item(0)
                        board.LevelSecond = ThreePointList.Values.ToList.Item(1)
                        board.LevelThird = ThreePointList.Values.ToList.Item(2)
                        ' CreateWay 1 and IsRamp True make GetXSymbleParameter leave Top empty
                        ' next time, so the slab is labelled as a ramp from these stored values.
                        board.CreateWay = 1
                        board.IsRamp = True

                    Else
                        ' Ordinary slabs get the same treatment as raft slabs, with the sign test
                        ' using the already computed ptAngle.
                        Dim board = CType(i2.pBoard, XDbInstance.XInstanceBoard)
                        Dim Pl = board.GetGeometry
                        Dim InnerPt As MxDrawPoint = MxMath.PolylineUtil.GetPolylineInnerPt(Pl)
                        Dim pfoolptc As MxDrawPoint = New MxDrawPoint

                        If MxMath.GeometryMath.IsPointOnLine(InnerPt, TiltAxis.StartPoint, TiltAxis.EndPoint, True, 1) Then
                            pfoolptc = InnerPt
                            Dim arrowAxisX As MxDrawPoint()
                            arrowAxisX = MxMath.GeometryMath.GetPedalLine(InnerPt, MxMath.GeometryMath.GetLineRadian(TiltAxis.StartPoint, TiltAxis.EndPoint), 10, 10)
                            InnerPt = arrowAxisX(1)
                        Else
                            pfoolptc = MxMath.GeometryMath.GetPedalPoint(InnerPt, TiltAxis.StartPoint, TiltAxis.EndPoint)
                        End If

                        Dim BoundaryIntersectsArray As MxDrawPoints

                        BoundaryIntersectsArray = MxMath.PolylineUtil.GetIntersectPointWithLine(Pl, InnerPt, pfoolptc, True)
                        Dim MaxPoint As MxDrawPoint = New MxDrawPoint
                        Dim MinPoint As MxDrawPoint = New MxDrawPoint
                        Dim First_BoundaryIntersect_DIS As Double = Double.MaxValue
                        Dim Second_BoundaryIntersect_DIS As Double = Double.MaxValue
                        Dim ptAngle As Double = GeometryMath.GetLineAngle(InnerPt, pfoolptc)
                        For i6 As Integer = 0 To BoundaryIntersectsArray.Count - 1
                            Dim Dis As Double = MxMath.GeometryMath.CalcDistance(BoundaryIntersectsArray.Item(i6), InnerPt, False)
                            If GeometryMath.IsSameAngle(GeometryMath.GetLineAngle(BoundaryIntersectsArray.Item(i6), InnerPt), ptAngle, 1) Then
                                If Dis < Second_BoundaryIntersect_DIS Then
                                    Second_BoundaryIntersect_DIS = Dis
                                    MinPoint = BoundaryIntersectsArray.Item(i6)

                                End If

                            End If
                            If GeometryMath.IsSameAngle(GeometryMath.GetLineAngle(InnerPt, BoundaryIntersectsArray.Item(i6)), ptAngle, 1) Then

                                If Dis < First_BoundaryIntersect_DIS Then
                                    First_BoundaryIntersect_DIS = Dis
                                    MaxPoint = BoundaryIntersectsArray.Item(i6)

                                End If
                            End If
                        Next
                        Dim arrowLen As Double = MxMath.GeometryMath.CalcDistance(MinPoint, MaxPoint, False) * 0.1
                        If GeometryMath.IsSameAngle(ptAngle, PositiveAngle, 1) Then
                            board.Radian = radian

                        Else
                            board.Radian = -radian

                        End If

                        If board.Radian < 0 Then
                            board.ArrowSpt = GeometryMath.GetExtendPoint(MinPoint, MaxPoint, -arrowLen)
                            board.ArrowEpt = GeometryMath.GetExtendPoint(MaxPoint, MinPoint, -arrowLen)
                        Else

                            board.ArrowSpt = GeometryMath.GetExtendPoint(MaxPoint, MinPoint, -arrowLen)
                            board.ArrowEpt = GeometryMath.GetExtendPoint(MinPoint, MaxPoint, -arrowLen)

                        End If
                        board.ArrowtoAxisSpt = MinPoint
                        board.ArrowtoAxisEpt = pfoolptc

                        board.PositiveAngle = PositiveAngle

                        board.AxisSpt = TiltAxis.GetStartPoint
                        board.AxisEpt = TiltAxis.GetEndPoint

                        board.PtFirst = ThreePointList.Keys.ToList.Item(0)
                        board.PtSecond = ThreePointList.Keys.ToList.Item(1)
                        board.PtThird = ThreePointList.Keys.ToList.Item(2)

                        board.LevelFirst = ThreePointList.Values.ToList.Item(0)
                        board.LevelSecond = ThreePointList.Values.ToList.Item(1)
                        board.LevelThird = ThreePointList.Values.ToList.Item(2)
                        board.CreateWay = 1
                        board.IsRamp = True
                    End If

                Next
                ' All labels, the targeted label and the highlights are removed, and the per-pass
                ' state is reset, so the outer loop can start a fresh selection.
                For Each i As TxtPoint In txtList
                    i.DrawText.Erase()
                Next
                txtList.Clear()
                textDic.First.Key.Erase()
                ErasePl(listXSymbleParameter)
                listXSymbleParameter.Clear()

                ThreePointList.Clear()
                valpt.Clear()
                radian = 0
                nextPt = Nothing

                InputForm.Visible = False
                DataBeenCleared = True

            ElseIf res = MCAD_McUiPrStatus.MCAD_McUiPrStatus_Normal Then
                ' A plain pick on the selection prompt adds the slab containing the point.
                Dim pt As MxDrawPoint = browsePointPr.value
                Dim range As New BelneVia.Box.CxBox(pt, 1000)
                ' Any active type other than Board is forced to raft slabs, which are searched in
                ' a larger box (2000 instead of 1000 around the point).
                If BoardType <> PublicComponentType.Board Then
                    BoardType = PublicComponentType.RaftFoundationBoard
                    range = New BelneVia.Box.CxBox(pt, 2000)
                End If
                Dim instances = m_DbM.MxDraw.GetXInstaceByBox(BoardType, m_UiM.ActivityFloor, range)

                If instances IsNot Nothing AndAlso instances.Count > 0 Then
                    For i As Integer = 0 To instances.Count - 1
                        Dim BoardGemetry As MxDrawPolyline = instances(i).GetGeometry
                        ' Only candidates whose outline contains the point, at tolerance 1, are
                        ' considered.
                        If MxMath.PolylineUtil.IsPointInPolygon2(pt, BoardGemetry, 1) Then

                            Dim inst = instances(i)
                            If inst Is Nothing Then
                                Exit For
                            End If
                            Dim componentType As String = inst.ComponentType
                            If componentType = PublicComponentType.RaftFoundationBoard OrElse componentType = PublicComponentType.Board Then
                                For Each Ent As XSymbleParameter In listXSymbleParameter
                                    If Ent Is Nothing Then
                                        Continue For
                                    End If
                                    If inst.GetEntity.handle = Ent.pEntityHandle Then

                                        ' A slab already in the list ends the whole candidate
                                        ' scan, not just this candidate.
                                        GoTo EndForBegin

                                    End If
                                Next
                                ' Building the parameter also draws the slab's highlight.
                                Dim ent1 As XSymbleParameter = GetXSymbleParameter(inst.GetEntity)
                                If ent1 IsNot Nothing Then

                                    listXSymbleParameter.Add(ent1)

                                End If
                            Else

                                MsgBox("请选择底板", , "提示")
                            End If

                        End If

                    Next
EndForBegin:

                End If


            End If

        End While
    End Sub
    ''' <summary>
    ''' Copies slabs from the current selection into the caller's list and clears newlistIsNull when
    ''' at least one is added, which makes CommandRunning skip its first pick prompt.
    ''' </summary>
    Private Sub AddBorad(ByRef newlistXSymbleParameter As List(Of XSymbleParameter))
        Dim pSet As MxDrawSelectionSet = New MxDrawSelectionSet
        pSet.CurrentSelect()
        Dim list As List(Of MxDrawEntity) = New List(Of MxDrawEntity)()

        For i As Integer = 0 To pSet.Count - 1

            Dim pEntity As MxDrawEntity

            If TypeOf pSet.Item(i) Is MxDrawEntity Then

                pEntity = pSet.Item(i)
                Dim componentType As String = XComponentParam.GetComponentType(m_DbM.CptCadObj, pEntity.ObjectID)
                If componentType = PublicComponentType.RaftFoundationBoard OrElse componentType = PublicComponentType.Board Then
                ' Entities for which no instance can be created are skipped.
                Dim BoardInstance As XDbInstance.XInstance = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, pSet.Item(i))

                If BoardInstance Is Nothing Then

                    Continue For
                End If
                For Each Ent As XSymbleParameter In listXSymbleParameter
                    If Ent Is Nothing Then
                    ElseIf pEntity.handle = Ent.pEntityHandle Then

                        Continue For
                    End If
                Next
                ' GetXSymbleParameter returns Nothing for entities that are not matching slabs,
                ' and these are not added.
                Dim ent1 As XSymbleParameter = GetXSymbleParameter(pEntity)
                If ent1 IsNot Nothing Then

                    newlistXSymbleParameter.Add(ent1)
                    newlistIsNull = False

                End If
            End If
            End If

        Next


    End Sub

    ''' <summary>
    ''' Cleanup for a cancelled command. It removes highlights and labels, hides the form, raises
    ''' the add-instance-end event, restores the button style and marks the data as cleared.
    ''' </summary>
    Private Sub ClearDataBeforeReturn()
        ErasePl(listXSymbleParameter)

        listXSymbleParameter.Clear()
        For Each i As TxtPoint In txtList

            i.DrawText.Erase()
        Next
        txtList.Clear()
        InputForm.Visible = False
        m_DbM.RaiseAddInstanceEnd(Me, New RenraRio.CxEvent.AddInstanceEndEventArgs)
        m_UiM.BarItemManage.SetButtonStyle(PublicComponentType.ThreePointScript, DevExpress.XtraBars.BarButtonStyle.Default)
        DataBeenCleared = True
    End Sub

    ''' <summary>
    ''' Returns where a label's text should start so that it extends from the vertex toward the
    ''' outline's interior, with i as the text length. The quadrant of the angle from the vertex to
    ''' the interior point picks the offset. For 135° with 4 characters, x moves left by 4*106 =
    ''' 424; for 225° y also drops by 150. An angle outside 0 to below 360 yields Nothing.
    ''' </summary>
    Private Function GetDrawTextPt(ByVal pt As MxDrawPoint, ByVal InnerPt As MxDrawPoint, Optional i As Integer = 5) As MxDrawPoint
        Dim pAngle As Double = MxMath.GeometryMath.GetLineAngle(pt, InnerPt)
        If 0 <= pAngle And 90 >= pAngle Then
            Return pt
        ElseIf 90 < pAngle And 180 >= pAngle Then
            Dim startPt As MxDrawPoint = New MxDrawPoint
            startPt.x = pt.x - i * 106
            startPt.y = pt.y

            Return startPt
        ElseIf 180 < pAngle And 270 >= pAngle Then
            Dim startPt As MxDrawPoint = New MxDrawPoint
            startPt.x = pt.x - i * 106
            startPt.y = pt.y - 150

            Return startPt

        ElseIf 270 < pAngle And 360 > pAngle Then
            Dim startPt As MxDrawPoint = New MxDrawPoint
            startPt.x = pt.x
            startPt.y = pt.y - 150

            Return startPt
        Else
            Return Nothing

        End If
    End Function

    ''' <summary>
    ''' While fewer than three entries exist, the label under the cursor is drawn as a yellow clone,
    ''' so the original label entity is never changed.
    ''' </summary>
    Protected Overloads Overrides Sub DynWorldDrawing(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
        Dim pPoint = New MxDrawPoint

        pPoint.x = e.dX
        pPoint.y = e.dY
        If ThreePointList.Count < 3 Then
            Dim dic As Dictionary(Of MxDrawText, String) = getTextPoint(pPoint, txtList, 100)
            If dic IsNot Nothing Then
                If dic.Count = 0 Then Exit Sub

                Dim dbObject As MxDrawMcDbObject
                dbObject = dic.Keys.First.Clone
                Dim PlEnt As MxDrawEntity = dbObject
                Dim mxDrawColor As MxDrawMcCmColor = New MxDrawMcCmColor
                mxDrawColor.SetRGB(255, 255, 0)
                Dim pDraw As MxDrawWorldDraw = e.pWorldDraw

                pDraw.SetColorIndex(mxDrawColor.colorIndex)

                pDraw.DrawEntity(PlEnt)

            End If

        End If


    End Sub

    ''' <summary>
    ''' Finds the label for a point in two stages. A label whose vertex lies within 2 wins at once;
    ''' otherwise text entities in a square of ±range are matched to txtList by handle, so only this
    ''' command's labels count. Several hits defer to getTextPoint1 with range 20, and no hit
    ''' returns Nothing.
    ''' </summary>
    Public Function getTextPoint(ByVal pPoint As MxDrawPoint, ByVal txtList As List(Of TxtPoint), Optional range As Integer = 20) As Dictionary(Of MxDrawText, String)
        Dim resPoint As New Dictionary(Of MxDrawText, String)

        For Each item As TxtPoint In txtList
            If MxMath.GeometryMath.IsSamePoint(item.point, pPoint, 2) Then
                resPoint.Add(item.DrawText, item.level)
                Return resPoint
            End If
        Next
        Dim pPt As New MxDrawPoint
        Dim pPt1 As New MxDrawPoint
        pPt.x = pPoint.x - range
        pPt.y = pPoint.y - range

        pPt1.x = pPoint.x + range
        pPt1.y = pPoint.y + range

        Dim pSet As New MxDrawSelectionSet
        pSet.Select(MCAD_McSelect.MCAD_McSelect_Window, pPt, pPt1)
        For i As Integer = 0 To pSet.Count - 1
            If TypeOf pSet.Item(i) Is MxDrawText Then
                For Each ent As TxtPoint In txtList
                    If pSet.Item(i).handle = ent.DrawText.handle Then
                        resPoint.Add(ent.DrawText, ent.level)
                    End If
                Next
            End If
        Next
        If resPoint.Count = 0 Then
            Return Nothing
        ElseIf resPoint.Count > 1 Then
            Return getTextPoint1(pPoint, txtList, 20)
        Else
            Return resPoint

        End If

    End Function
    ''' <summary>
    ''' Window search like getTextPoint; when several labels match, it keeps only the one whose
    ''' alignment point is nearest to pPoint, and the first of equal distances stays.
    ''' </summary>
    Public Function getTextPoint1(ByVal pPoint As MxDrawPoint, ByVal txtList As List(Of TxtPoint), Optional range As Integer = 20) As Dictionary(Of MxDrawText, String)

        Dim pPt As New MxDrawPoint
        Dim pPt1 As New MxDrawPoint
        pPt.x = pPoint.x - range
        pPt.y = pPoint.y - range

        pPt1.x = pPoint.x + range
        pPt1.y = pPoint.y + range

        Dim pSet As New MxDrawSelectionSet
        pSet.Select(MCAD_McSelect.MCAD_McSelect_Window, pPt, pPt1)
        Dim resPoint As New Dictionary(Of MxDrawText, String)
        For i As Integer = 0 To pSet.Count - 1
            If TypeOf pSet.Item(i) Is MxDrawText Then
                For Each ent As TxtPoint In txtList
                    If pSet.Item(i).handle = ent.DrawText.handle Then
                        resPoint.Add(ent.DrawText, ent.level)
                    End If
                Next
            End If
        Next

        If resPoint.Count = 0 Then
            Return Nothing
        ElseIf resPoint.Count > 1 Then
            Dim minDis As Double = Double.MaxValue
            Dim dic As New Dictionary(Of MxDrawText, String)
            For Each kvp As KeyValuePair(Of MxDrawText, String) In resPoint
                Dim dis As Double = MxMath.GeometryMath.CalcDistance(kvp.Key.AlignmentPoint, pPoint, False)
                If dis < minDis Then
                    minDis = dis
                    dic.Clear()
                    dic.Add(kvp.Key, kvp.Value)
                End If
            Next

            Return dic
        Else
            Return resPoint
        End If
    End Function
    ''' <summary>
    ''' Erases the highlight polyline of every entry that has a stored handle; null entries are
    ''' skipped.
    ''' </summary>
    Private Sub ErasePl(listXSymbleParameter As List(Of XSymbleParameter))

        If listXSymbleParameter.Count > 0 Then
            For Each BdProperty As XSymbleParameter In listXSymbleParameter
                If BdProperty Is Nothing Then
                    Continue For
                End If
                If BdProperty.plHandle <> "" Then
                    Dim Pl As MxDrawPolyline = m_DbM.CptCadObj.HandleToObject(BdProperty.plHandle)
                    Pl.Erase()

                End If

            Next
        End If

    End Sub
    ''' <summary>
    ''' Builds the record for a board or raft custom entity and draws its highlight. It returns
    ''' Nothing when the entity is not a custom entity, the symbol or instance is missing, or the
    ''' component type does not match the symbol.
    ''' </summary>
    Private Function GetXSymbleParameter(pEntity As MxDrawEntity) As XSymbleParameter
        If TypeOf pEntity Is MxDrawCustomEntity Then
            Dim BdProperty As New XSymbleParameter
            Dim blockName As String = XComponentParam.GetBlockName(m_DbM.CptCadObj, pEntity.ObjectID)
            Dim pXSymble = m_DbM.MxDraw.HandleToXSymble(blockName)
            If pXSymble Is Nothing Then
                Return Nothing

            End If

            If TypeOf pXSymble Is XDbSymble.XSymbleBoard Then

                Dim inst As XDbInstance.XInstance = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, pEntity)
                If inst Is Nothing Then
                    Return Nothing
                End If
                If inst.ComponentType = PublicComponentType.Board Then
                    Dim Pl As MxDrawPolyline = XComponentParam.GetBoardProfile(inst.GetEntity)
                    If Pl IsNot Nothing Then
                        ' The "IsClosed" value is used as a point count: board points are read as
                        ' Point-1 to Point-n, raft points as Point-0 to Point-(n-1).
                        Dim i As Integer = CType(inst.GetEntity, MxDrawCustomEntity).GetLong("IsClosed")
                        For k As Integer = 1 To i
                            BdProperty.Ptlist.Add(CType(inst.GetEntity, MxDrawCustomEntity).GetPoint("Point-" & k))
                        Next
                        ' A closed copy of the profile is drawn with the colour from
                        ' GetColorByComponentType and lineweight 0.50; its handle goes to plHandle
                        ' so it can be erased later.
                        Pl.IsClosedStatus = True
                        Pl = m_DbM.CptCadObj.ObjectIdToObject(m_DbM.CptCadObj.DrawEntity(Pl))
                        Pl.TrueColor = m_DbM.MxDraw.GetColorByComponentType(255, 0, 255)
                        Pl.Lineweight = MCAD_LWEIGHT.mcLnWt050
                        BdProperty.pXSymble = pXSymble
                        BdProperty.pEntityHandle = pEntity.handle
                        BdProperty.pBoard = inst
                        BdProperty.plHandle = Pl.handle
                        BdProperty.pCustomEntity = pEntity
                        Dim Board As XDbInstance.XInstanceBoard = inst
                        ' Only non-ramp boards get a Top; TopElevation plus the board offset
                        ' becomes the flat group key.
                        If Board.IsRamp = False Then
                            BdProperty.Top = CStr(TopElevation + Board.Offset)
                        End If
                        Return BdProperty
                    End If
                End If

            ElseIf TypeOf pXSymble Is XDbSymble.XSymbleRaftFoundationBoard Then

                Dim inst As XDbInstance.XInstance = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, pEntity)
                If inst Is Nothing Then
                    Return Nothing
                End If
                If inst.ComponentType = PublicComponentType.RaftFoundationBoard Then
                    Dim Pl As MxDrawPolyline = XComponentParam.GetBoardProfile(inst.GetEntity)
                    If Pl IsNot Nothing Then
                        Dim i As Integer = CType(inst.GetEntity, MxDrawCustomEntity).GetLong("IsClosed")
                        For k As Integer = 0 To i - 1
                            BdProperty.Ptlist.Add(CType(inst.GetEntity, MxDrawCustomEntity).GetPoint("Point-" & k))
                        Next
                        Pl.IsClosedStatus = True
                        Pl = m_DbM.CptCadObj.ObjectIdToObject(m_DbM.CptCadObj.DrawEntity(Pl))
                        Pl.TrueColor = m_DbM.MxDraw.GetColorByComponentType(255, 0, 255)
                        Pl.Lineweight = MCAD_LWEIGHT.mcLnWt050
                        BdProperty.pXSymble = pXSymble
                        BdProperty.pEntityHandle = pEntity.handle
                        BdProperty.pBoard = inst
                        BdProperty.plHandle = Pl.handle
                        BdProperty.pCustomEntity = pEntity
                        Dim raftBd As XDbInstance.XInstanceRaftFoundationBoard = inst
                        If raftBd.IsRamp = False Then
                            ' Non-ramp raft slabs are grouped by their own raft top elevation.
                            BdProperty.Top = CStr(raftBd.RaftTopElevation)
                        End If
                        Return BdProperty
                    End If
                End If

            End If

        End If
        Return Nothing

    End Function
    ''' <summary>
    ''' Returns the first group that has a loop containing a vertex within 0.1 of pt, or an empty
    ''' list if none does.
    ''' </summary>
    Private Function GetVertexGroup(ByVal pt As MxDrawPoint) As List(Of List(Of MxDrawPoint))
        For Each grp As List(Of List(Of MxDrawPoint)) In valpt.Values
            For Each loopPts As List(Of MxDrawPoint) In grp
                For Each p As MxDrawPoint In loopPts
                    If MxMath.GeometryMath.IsSamePoint(p, pt, 0.1) Then Return grp
                Next
            Next
        Next
        Return New List(Of List(Of MxDrawPoint))
    End Function
    Public Overrides Function GetName() As String
        Return PublicComponentType.ThreePointScript
    End Function
    ''' <summary>
    ''' 清除斜板所在平标高标注
    ''' </summary>
    Public Shared Sub ClearRampLine()
        ' Shared cleanup callable from outside the command. It does nothing once the command has
        ' already cleared its data; otherwise it hides the form and erases highlights and labels.
        If DataBeenCleared <> True Then
            InputForm.Visible = False
            If listXSymbleParameter.Count > 0 Then
                For Each BdProperty As XSymbleParameter In listXSymbleParameter
                    If BdProperty Is Nothing Then
                        Continue For
                    End If
                    If BdProperty.plHandle <> "" Then
                        Dim Pl As MxDrawPolyline = m_DbM.CptCadObj.HandleToObject(BdProperty.plHandle)
                        Pl.Erase()

                    End If

                Next
            End If

            listXSymbleParameter.Clear()

            For Each i As TxtPoint In txtList

                i.DrawText.Erase()
            Next
            txtList.Clear()
        End If
    End Sub
    ''' <summary>
    ''' 关闭时，结束一切
    ''' </summary>
    Protected Overrides Sub OnClosed()
        ' The form is always hidden on close; highlights and labels are erased only when the
        ' command has not already cleared them.
        InputForm.Visible = False
        If DataBeenCleared <> True Then
            If listXSymbleParameter.Count > 0 Then
                For Each BdProperty As XSymbleParameter In listXSymbleParameter
                    If BdProperty Is Nothing Then
                        Continue For
                    End If
                    If BdProperty.plHandle <> "" Then
                        Dim Pl As MxDrawPolyline = m_DbM.CptCadObj.HandleToObject(BdProperty.plHandle)
                        Pl.Erase()

                    End If

                Next
            End If


            For Each i As TxtPoint In txtList

                i.DrawText.Erase()
            Next
        End If
    End Sub
End Class
End Namespace
