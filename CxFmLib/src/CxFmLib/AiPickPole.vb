' Lets the user pick base-drawing entities again and again, checks the picked geometry and text
' for conditions that lead it to set project parameters, and draws every recognised Pole that no
' existing instance on the active floor already covers. The nested KselectClass command drives the
' loop. GetData sends the picked entities to JudgeListLine, JudgeListText and JudgeIsConnect.
' Those checks write parameters and add messages to the shared changeValue list, and the command
' reads that list to decide whether to offer a second, full recognition pass. Polylines are split
' into segments and blocks are exploded before checking, and ReMoveClosePt first merges
' near-duplicate vertices.
Imports BelneVia.Command
Imports NetExtension.StringExtendMethod
Imports RenraRio
Imports RenraRio.XDbInstance
Imports RenraRio.DB
Imports DorroVio
Imports CxFmFunctionLibrary.FunctionLib
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase
Imports ZenriRen

Namespace CxFmLib
Public Class AiPickPole
    Inherits ExcuteFormCmdBase


    ''' <summary>
    ''' Shared flag that is True from the form's Load until its FormClosed, so other code can tell
    ''' whether a form of this type is open.
    ''' </summary>
    Public Shared IsOpen As Boolean = False

    Private pUpdataCurrency As New UpdataCurrency

    ''' <summary>
    ''' Messages gathered by the checks during one selection pass. Each text is added at most once,
    ''' and the list is cleared before every new selection is checked.
    ''' </summary>
    Private changeValue As New List(Of String)
    ''' <summary>
    ''' Selection command run by the form's button; it gets the form itself as inObjs(0).
    ''' </summary>
    Private Class KselectClass
        Inherits ExcuteSingleSubCmdBase
        Public Sub New(ByVal parentExcute As IExcuteCommand)
            MyBase.New(parentExcute, False)
        End Sub

        ''' <summary>
        ''' Loops until the user confirms an empty selection. Each pass checks the picked entities,
        ''' recognises poles among them and draws the ones not yet present. A failed recognition
        ''' just starts the next selection.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            Dim fm As AiPickPole = inObjs(0)

            ' The list returned here is handed back to PickLayerEnd on the only exit path, so the
            ' start and end calls stay paired.
            Dim regionList = UpdataCurrency.PickLayerStart()

            ' The form is hidden while picking and shown again only when the loop ends.
            fm.Visible = False
            m_UiM.GuidanceTool.SetInfo("选择要检查的底图图元")

            While True
                m_DbM.CptCadObj.ClearCurrentSelect()
                Dim ss As New MxDrawXLib.MxDrawSelectionSetClass
                ss.Select(CType(29, MxDrawXLib.MCAD_McSelect), Nothing, Nothing, Nothing)
                ' An empty selection is the sole way out of the While True loop.
                If ss.Count = 0 Then
                    fm.Visible = True
                    UpdataCurrency.PickLayerEnd(regionList)
                    Return
                End If
                ' The entities go to GetData for checking, and their ObjectIDs go to the
                ' recogniser so it only looks at what was picked.
                Dim selObJ As New List(Of MxDrawXLib.MxDrawEntity)
                Dim selKey As New HashSet(Of Long)
                For i As Integer = 0 To ss.Count - 1
                    Dim ent = ss.Item(i)
                    selObJ.Add(ent)
                    selKey.Add(ent.ObjectID)
                Next
                ' Cleared before GetData so the dialog below lists only the problems found in this
                ' selection.
                fm.changeValue.Clear()

                fm.GetData(selObJ)

                Dim acc As New AiRecoColumn
                ' Nothing returned means no poles were recognised, and the loop asks for the next
                ' selection.
                Dim cols As CxDrawHandle = acc.GetAllColumn(selKey, False)
                If cols Is Nothing Then
                    Continue While
                End If

                ' Existing column instances on the active floor, used to skip poles that are
                ' already drawn.
                Dim listInstace As List(Of XInstance) = m_DbM.MxDraw.GetXInstace(TableStr.column, m_UiM.ActivityFloor)

                Dim createCount As Integer = 0
                ' The handle is 1-based here, so the loop runs from 1 to Count.
                For i = 1 To cols.Count
                    Dim col As Pole = cols.Item(i)
                    Dim isIn As Boolean = False
                    For Each ins In listInstace
                        ' Each existing outline is scaled by 10 before the test, so a recognised
                        ' pole lying just inside or near an existing outline still counts as
                        ' present.
                        Dim bigPl As MxDrawXLib.MxDrawPolyline = PolylineUtil.ScalePolyline(ins.GetGeometry, 10)
                        If PolylineUtil.IsContains(bigPl, col.Geometry.mEntity) Then
                            isIn = True
                            Exit For
                        End If
                    Next
                    ' Only poles found inside no existing instance are drawn, and createCount
                    ' counts them for the message.
                    If Not isIn Then
                        PoleHandle.DrawPole(m_DbM.CptCadObj, col, New InsParamColumn(m_UiM.ActivityFloor))
                        createCount += 1
                    End If
                Next

                ' The dialog appears only when a check recorded a problem. With no problems, the
                ' loop goes straight to the next selection.
                If fm.changeValue.Count > 0 Then
                    Dim str As String = ""
                    For Each s As String In fm.changeValue
                        str += s
                    Next
                    Dim frmChange As New ChangeValueTip
                    ' The message joins the number of poles drawn in this pass with all recorded
                    ' problem texts, run together without separators.
                    frmChange.Label2.Text = "找到" + CStr(createCount) + "个脱底图的柱子，参数存在" + str + "的问题" + vbCrLf + "是否按照底图数据新建?"
                    frmChange.ShowDialog()
                    If frmChange.isYes Then
                        ' A confirmed answer reruns recognition with an empty key set and True
                        ' instead of the picked IDs. The parameters written by the checks are
                        ' already set when this second pass runs.
                        Dim allCol As CxDrawHandle = acc.GetAllColumn(New HashSet(Of Long), True)
                        If allCol Is Nothing Then
                            Continue While
                        End If

                        ' Instances are fetched again so the poles drawn just above count as
                        ' present and are not drawn twice.
                        listInstace = m_DbM.MxDraw.GetXInstace(TableStr.column, m_UiM.ActivityFloor)

                        For i = 1 To allCol.Count
                            Dim col As Pole = allCol.Item(i)
                            Dim isIn As Boolean = False
                            For Each ins In listInstace
                                Dim bigPl As MxDrawXLib.MxDrawPolyline = PolylineUtil.ScalePolyline(ins.GetGeometry, 10)
                                If PolylineUtil.IsContains(bigPl, col.Geometry.mEntity) Then
                                    isIn = True
                                    Exit For
                                End If
                            Next
                            If Not isIn Then
                                PoleHandle.DrawPole(m_DbM.CptCadObj, col, New InsParamColumn(m_UiM.ActivityFloor))
                            End If
                        Next
                    End If
                End If
            End While

        End Sub
    End Class

    ''' <summary>
    ''' Pairs a text entity with its position number along the row that JudgeListText builds. The
    ''' seed text is 1, texts to the left get 0 and below, and texts to the right get 2 and above.
    ''' </summary>
    Private Class TextClass
        Public mText As New MxDrawXLib.MxDrawText
        Public num As Integer
        Public Sub New(ByVal pText As MxDrawXLib.MxDrawText, ByVal pNum As Integer)
            mText = pText
            num = pNum
        End Sub
    End Class

    ''' <summary>
    ''' Orders TextClass items by ascending num, so a sorted row reads from left to right.
    ''' </summary>
    Private Class SortT
        Implements IComparer(Of TextClass)

        ''' <summary>
        ''' Returns 1 when x.num is greater, otherwise -1. The row numbers assigned in JudgeListText
        ''' are distinct, so equal numbers do not come up there.
        ''' </summary>
        Public Function Compare(ByVal x As TextClass, ByVal y As TextClass) As Integer Implements IComparer(Of TextClass).Compare
            If x.num > y.num Then
                Return 1
            End If
            Return -1
        End Function
    End Class

    ''' <summary>
    ''' One step of the walk in GetClosePolyline: the segment and the point where the walk entered
    ''' it, which becomes a vertex of the rebuilt polyline.
    ''' </summary>
    Private Class NextLine
        Public mLine As New MxDrawXLib.MxDrawLine
        Public mNextPt As New MxDrawXLib.MxDrawPoint
        Public Sub New(ByVal pLine As MxDrawXLib.MxDrawLine, ByVal pNextPt As MxDrawXLib.MxDrawPoint)
            mLine = pLine
            mNextPt = pNextPt
        End Sub
    End Class

    ''' <summary>
    ''' Shows the form owned by the main form and reports success. The work starts only when the
    ''' button runs KselectClass.
    ''' </summary>
    Protected Overrides Function Executing(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal ParamArray inargs() As Object) As Boolean
        Me.Show(m_UiM.MainForm)
        Return True
    End Function

    Public Overrides Function GetName() As String
        Return ""
    End Function

    Private Sub AiPickPole_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        IsOpen = True
    End Sub

    Private Sub AiPickPole_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        IsOpen = False
    End Sub

    ''' <summary>
    ''' Passes Me both to the command's constructor and as the argument that CommandRunning reads
    ''' back as inObjs(0).
    ''' </summary>
    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        BelneVia.Command.ExcuteCmdManager.DoCommand(New KselectClass(Me), Me)
    End Sub


    ''' <summary>
    ''' Splits the picked entities into line segments and texts, then runs the checks. Polyline
    ''' segments are built from consecutive vertices, after near-duplicate vertices are merged so
    ''' that no near-zero segments appear. Lines and texts are taken as they are, and any other
    ''' entity type is ignored.
    ''' </summary>
    Private Sub GetData(ByVal selObj As List(Of MxDrawXLib.MxDrawEntity))


        Dim listLine As New List(Of MxDrawXLib.MxDrawLine)
        Dim listText As New List(Of MxDrawXLib.MxDrawText)

        For Each ent In selObj
            If TypeOf ent Is MxDrawXLib.MxDrawPolyline Then
                Dim pl As MxDrawXLib.MxDrawPolyline = ent
                ReMoveClosePt(pl)
                If pl.NumVerts > 1 Then
                    For i = 0 To pl.NumVerts - 2
                        listLine.Add(GraphicConstruct.ConstructLine(pl.GetPointAt(i), pl.GetPointAt(i + 1)))
                    Next
                End If
            ElseIf TypeOf ent Is MxDrawXLib.MxDrawBlockReference Then
                ' An exploded block is checked through a separate GetData call, so its segments
                ' are not mixed into this call's lists.
                GetBlockEageLine(ent)
            ElseIf TypeOf ent Is MxDrawXLib.MxDrawLine Then
                listLine.Add(ent)
            ElseIf TypeOf ent Is MxDrawXLib.MxDrawText Then
                listText.Add(ent)
            End If
        Next

        ' The checks remove items from the list they get, so each gets a copy and the later
        ' JudgeIsConnect still sees every segment. Fewer than three lines or texts cannot form a
        ' row or a loop, so those checks are skipped.
        If listLine.Count > 2 Then
            Dim copyList As New List(Of MxDrawXLib.MxDrawLine)
            copyList.AddRange(listLine)
            JudgeListLine(copyList)
        End If
        If listText.Count > 2 Then
            Dim copyList As New List(Of MxDrawXLib.MxDrawText)
            copyList.AddRange(listText)
            JudgeListText(copyList)
        End If

        ' The connection check runs even for one or two lines, including lines that JudgeListLine
        ' would drop as isolated.
        If listLine.Count > 0 Then
            Dim copyList As New List(Of MxDrawXLib.MxDrawLine)
            copyList.AddRange(listLine)
            JudgeIsConnect(copyList)
        End If
    End Sub


    ''' <summary>
    ''' Looks for chains of segments that almost close: the far end of a chain comes back within 150
    ''' of its first segment but not within 1. Such a chain sets pcRestraintTol and records a
    ''' message. Endpoints within 1 count as joined throughout.
    ''' </summary>
    Private Sub JudgeListLine(ByVal listLine As List(Of MxDrawXLib.MxDrawLine))

        Dim listF As New List(Of MxDrawXLib.MxDrawLine)
        Dim listT As New List(Of MxDrawXLib.MxDrawLine)

        Dim i As Integer = 0
        ' The index only advances when the current line stays, meaning both of its ends touch
        ' another line. Removing a line shifts the next one into the same index, so i stays put.
        Do While i <= listLine.Count - 1
            Dim line As MxDrawXLib.MxDrawLine = listLine(i)

            Dim isF As String = "无"
            Dim isT As String = "无"

            ' The line itself is skipped. isT is set only by a line that touches this
            ' line's end but not its start, because the ElseIf is skipped once the start matches.
            For Each l In listLine
                If l Is line Then
                    Continue For
                End If
                If line.StartPoint.IsEqualTo(l.StartPoint, 1.0#) OrElse line.StartPoint.IsEqualTo(l.EndPoint, 1.0#) Then
                    isF = "是"
                ElseIf line.EndPoint.IsEqualTo(l.StartPoint, 1.0#) OrElse line.EndPoint.IsEqualTo(l.EndPoint, 1.0#) Then
                    isT = "是"
                End If
            Next
            ' Lines already moved to listF or listT are no longer in listLine, so touches against
            ' them are checked separately. Otherwise a line joined only to an open-ended line
            ' would look isolated.
            For Each l In listF
                If line.StartPoint.IsEqualTo(l.StartPoint, 1.0#) OrElse line.StartPoint.IsEqualTo(l.EndPoint, 1.0#) Then
                    isF = "是"
                ElseIf line.EndPoint.IsEqualTo(l.StartPoint, 1.0#) OrElse line.EndPoint.IsEqualTo(l.EndPoint, 1.0#) Then
                    isT = "是"
                End If
            Next
            For Each l In listT
                If line.StartPoint.IsEqualTo(l.StartPoint, 1.0#) OrElse line.StartPoint.IsEqualTo(l.EndPoint, 1.0#) Then
                    isF = "是"
                ElseIf line.EndPoint.IsEqualTo(l.StartPoint, 1.0#) OrElse line.EndPoint.IsEqualTo(l.EndPoint, 1.0#) Then
                    isT = "是"
                End If
            Next

            ' Only start touched goes to listF, only end touched goes to listT, and neither
            ' touched means the line is dropped. Lines joined at both ends stay in listLine as the
            ' middle links of chains.
            If isF = "是" AndAlso isT = "无" Then
                listF.Add(line)
                listLine.Remove(line)
            ElseIf isF = "无" AndAlso isT = "是" Then
                listT.Add(line)
                listLine.Remove(line)
            ElseIf isF = "无" AndAlso isT = "无" Then
                '孤立线
                listLine.Remove(line)
            Else
                i = i + 1
            End If
        Loop

        ' The open-ended lines go back for the walks, so a walk can reach the far end of its
        ' chain. A line already taken as the far end of a walked chain is not walked again.
        listLine.AddRange(listF)
        listLine.AddRange(listT)
        ' Each start-touched line is walked from its connected start. Pt moves to the free end of
        ' each joined segment until nothing more connects, so Pt ends as the far end of the chain.
        For Each line In listF
            If Not listLine.Remove(line) Then Continue For
            Dim Lines As New List(Of MxDrawXLib.MxDrawLine)
            Lines.Add(line)
            Dim Pt As MxDrawXLib.MxDrawPoint = line.StartPoint
            Do
                Dim isNext As Boolean = False
                For Each l In listLine
                    If l.StartPoint.IsEqualTo(Pt, 1.0#) Then
                        Pt = l.EndPoint
                        Lines.Add(l)
                        listLine.Remove(l)
                        isNext = True
                        Exit For
                    ElseIf l.EndPoint.IsEqualTo(Pt, 1.0#) Then
                        Pt = l.StartPoint
                        Lines.Add(l)
                        listLine.Remove(l)
                        isNext = True
                        Exit For
                    End If
                Next
                If Not isNext Then
                    Exit Do
                End If
            Loop
            ' Chains of three or more segments are judged against this line's free end. Example: a
            ' gap of 80 gives "not within 1" and "within 150", which is flagged; a gap of 0.5
            ' counts as closed, and a gap of 200 is ignored.
            If Lines.Count > 2 Then
                If Not Pt.IsEqualTo(line.EndPoint, 1.0#) Then
                    If Pt.IsEqualTo(line.EndPoint, 150.0#) Then
                        m_DbM.ProjectDefaultDb.Parameter(BuildParameter.pcRestraintTol).SetValue(TypeStr.button)
                        If Not changeValue.Contains("底图数据的节点不能移动") Then
                            changeValue.Add("底图数据的节点不能移动")
                        End If
                        ' The first near-closed chain ends the whole method, so the listT walks
                        ' below are skipped once one is found.
                        Return
                    End If
                End If
            End If
        Next

        ' Mirrors the listF walk for end-touched lines: the walk starts from the connected end and
        ' is judged against the line's start.
        For Each line In listT
            If Not listLine.Remove(line) Then Continue For
            Dim Lines As New List(Of MxDrawXLib.MxDrawLine)
            Lines.Add(line)
            Dim Pt As MxDrawXLib.MxDrawPoint = line.EndPoint
            Do
                Dim isNext As Boolean = False
                For Each l In listLine
                    If l.StartPoint.IsEqualTo(Pt, 1.0#) Then
                        Pt = l.EndPoint
                        Lines.Add(l)
                        listLine.Remove(l)
                        isNext = True
                        Exit For
                    ElseIf l.EndPoint.IsEqualTo(Pt, 1.0#) Then
                        Pt = l.StartPoint
                        Lines.Add(l)
                        listLine.Remove(l)
                        isNext = True
                        Exit For
                    End If
                Next
                If Not isNext Then
                    Exit Do
                End If
            Loop
            If Lines.Count > 2 Then
                If Not Pt.IsEqualTo(line.StartPoint, 1.0#) Then
                    If Pt.IsEqualTo(line.StartPoint, 150.0#) Then
                        m_DbM.ProjectDefaultDb.Parameter(BuildParameter.pcRestraintTol).SetValue(TypeStr.button)
                        If Not changeValue.Contains("底图数据的节点不能移动") Then
                            changeValue.Add("底图数据的节点不能移动")
                        End If
                        Return
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Groups texts into horizontal rows by growing a probe line left and right from each seed
    ''' text. A row of three or more texts is joined in left-to-right order and tested against the
    ''' column-type filter; on a match it changes the floorNum parameter, sets pcTextChange and
    ''' records a message.
    ''' </summary>
    Private Sub JudgeListText(ByVal listText As List(Of MxDrawXLib.MxDrawText))

        Dim filterNum As FilterClass = FilterClassUtil.GetColumnTypeFilter(True)
        ' Step by which the probe is lengthened each time, in drawing units.
        Dim bigLine As Double = 150

        ' Every text found in a row is removed from listText, so it never seeds another row and
        ' the loop ends once every text has been placed.
        Do While listText.Count <> 0
            Dim txt As MxDrawXLib.MxDrawText = listText(0)
            Dim sortText As New List(Of TextClass)
            sortText.Add(New TextClass(txt, 1))
            listText.Remove(txt)

            ' The seed's center line is ordered so that longStartPoint is its left end and
            ' longEndPoint its right end before the probe grows in each direction.
            Dim line As MxDrawXLib.MxDrawLine = RaldaZa.MxBase.MxGraphic.GraphicParameter.GetTextCenterLine(txt)
            Dim longStartPoint As New MxDrawXLib.MxDrawPoint
            Dim longEndPoint As New MxDrawXLib.MxDrawPoint

            If line.StartPoint.x > line.EndPoint.x Then
                longStartPoint = line.EndPoint
                longEndPoint = line.StartPoint
            Else
                longStartPoint = line.StartPoint
                longEndPoint = line.EndPoint
            End If
            ' Both ends are first moved by -20 along the line, so the probe starts from a slightly
            ' changed span of the seed text.
            longStartPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetExtendPoint(longEndPoint, longStartPoint, -20)
            longEndPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetExtendPoint(longStartPoint, longEndPoint, -20)
            ' y starts at 1 and is decremented before use, so the texts found to the left are
            ' numbered 0, -1, -2 in order of discovery.
            Dim y As Integer = 1
            Do
                y = y - 1
                ' Each round pushes the left end another 150 out, so the probe is the whole span
                ' from the far left to the seed's right end. At most one new text is taken per
                ' round, and the walk stops at the first round that finds none.
                longStartPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetExtendPoint(longEndPoint, longStartPoint, bigLine)
                Dim bigL As MxDrawXLib.MxDrawLine = GraphicConstruct.ConstructLine(longStartPoint, longEndPoint)
                Dim findText As Boolean = False
                For Each tx In listText
                    Dim textLine As MxDrawXLib.MxDrawLine = RaldaZa.MxBase.MxGraphic.GraphicParameter.GetTextCenterLine(tx)
                    ' A text is hit when the probe crosses the closed box built from its center
                    ' line and its Height, and not only its insertion point.
                    Dim X1X2 As MxDrawXLib.MxDrawPoints = RaldaZa.MxBase.MxMath.GeometryMath.GetLineBoundPoints(textLine.StartPoint, textLine.EndPoint, tx.Height)
                    Dim smallPl As MxDrawXLib.MxDrawPolyline = RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(X1X2, True)
                    Dim t As MxDrawXLib.MxDrawPoints = smallPl.IntersectWith(bigL, MxDrawXLib.MCAD_McExtendOption.mcExtendNone)
                    If t IsNot Nothing AndAlso t.Count > 0 Then
                        '找到文本
                        sortText.Add(New TextClass(tx, y))
                        listText.Remove(tx)
                        findText = True
                        Exit For
                    End If
                Next
                If Not findText Then
                    Exit Do
                End If
            Loop
            ' i is incremented before use, so texts to the right are numbered 2, 3 and so on,
            ' after the seed's 1. This side starts from the left end already grown above.
            Dim i As Integer = 1
            Do
                i += 1
                longEndPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetExtendPoint(longStartPoint, longEndPoint, bigLine)
                Dim bigL As MxDrawXLib.MxDrawLine = GraphicConstruct.ConstructLine(longStartPoint, longEndPoint)
                Dim findText As Boolean = False
                For Each tx In listText
                    Dim textLine As MxDrawXLib.MxDrawLine = RaldaZa.MxBase.MxGraphic.GraphicParameter.GetTextCenterLine(tx)
                    Dim X1X2 As MxDrawXLib.MxDrawPoints = RaldaZa.MxBase.MxMath.GeometryMath.GetLineBoundPoints(textLine.StartPoint, textLine.EndPoint, tx.Height)
                    Dim smallPl As MxDrawXLib.MxDrawPolyline = RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(X1X2, True)
                    Dim t As MxDrawXLib.MxDrawPoints = smallPl.IntersectWith(bigL, MxDrawXLib.MCAD_McExtendOption.mcExtendNone)
                    If t IsNot Nothing AndAlso t.Count > 0 Then
                        '找到文本
                        sortText.Add(New TextClass(tx, i))
                        listText.Remove(tx)
                        findText = True
                        Exit For
                    End If
                Next
                If Not findText Then
                    Exit Do
                End If
            Loop
            ' Example: texts numbered -1, 0, 1 and 2 sort into left-to-right order and are
            ' concatenated. A row of one or two texts is not tested.
            If sortText.Count > 2 Then
                Dim sorter As New SortT
                sortText.Sort(sorter) '排序后

                Dim str As String = ""
                For Each ts In sortText
                    str = str + ts.mText.TextString
                Next
                If filterNum.Contains(str, Nothing) Then
                    ' On a match, "-" and the first character of the joined row text are appended
                    ' to the current floorNum value.
                    m_DbM.ProjectDefaultDb.Parameter(BuildParameter.floorNum).SetValue(m_DbM.ProjectDefaultDb.Parameter(BuildParameter.floorNum).GetValue + "-" + CStr(str.First))
                    m_DbM.ProjectDefaultDb.Parameter(BuildParameter.pcTextChange).SetValue(TypeStr.button)
                    If Not changeValue.Contains("楼层号") Then
                        changeValue.Add("楼层号")
                    End If
                End If

            End If
        Loop

    End Sub

    ''' <summary>
    ''' For each segment, collects the entities within 50 of each end and marks that end when some
    ''' line or open polyline segment nearby neither lies on the segment's line nor shares that
    ''' endpoint. When both ends are marked, or when a nearby closed polyline passes through both
    ''' ends but not the midpoint, it sets pcRestraintDistance and records a message.
    ''' </summary>
    Private Sub JudgeIsConnect(ByVal listLine As List(Of MxDrawXLib.MxDrawLine))

        For Each line In listLine
            Dim f1 As Boolean = False
            Dim f2 As Boolean = False

            ' The midpoint separates a segment lying on a closed outline from a chord that only
            ' joins two of its points.
            Dim midPt As MxDrawXLib.MxDrawPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetCenterPoint(line.StartPoint, line.EndPoint)

            ' Entities within 50 of the start point; the segment itself is skipped by ObjectID.
            Dim ents1 As MxDrawXLib.MxDrawEntity() = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityByPoint1(line.StartPoint, 50, "", Nothing)
            If ents1 IsNot Nothing AndAlso ents1.Count > 0 Then

                For Each t In ents1
                    If t.ObjectID = line.ObjectID Then
                        Continue For
                    End If
                    If TypeOf t Is MxDrawXLib.MxDrawPolyline Then
                        Dim p As MxDrawXLib.MxDrawPolyline = t
                        ReMoveClosePt(p)
                        ' This call merges near-duplicate vertices of the nearby polyline itself
                        ' before the closed test.
                        If RaldaZa.MxBase.MxMath.PolylineUtil.IsClosed(p, 0) Then
                            '闭合
                            If RaldaZa.MxBase.MxMath.GeometryMath.IsPointOnCurve(p, line.StartPoint, False, 1.0#) AndAlso RaldaZa.MxBase.MxMath.GeometryMath.IsPointOnCurve(p, line.EndPoint, False, 1.0#) Then
                                ' Example: a segment joining two corners of a closed rectangle
                                ' across its inside has both ends on the outline but its midpoint
                                ' off it, so it is flagged.
                                If Not RaldaZa.MxBase.MxMath.GeometryMath.IsPointOnCurve(p, midPt, False, 1.0#) Then
                                    m_DbM.ProjectDefaultDb.Parameter(BuildParameter.pcRestraintDistance).SetValue(TypeStr.button)
                                    If Not changeValue.Contains("底图数据中的闭合图元不连通，参数有变化") Then
                                        changeValue.Add("底图数据中的闭合图元不连通，参数有变化")
                                        ' Return happens only when the message is new. If it was
                                        ' already recorded, the scan goes on and may set the
                                        ' parameter again.
                                        Return
                                    End If
                                End If
                            End If
                        Else
                            If p.NumVerts > 1 Then
                                For i = 0 To p.NumVerts - 2
                                    Dim s As MxDrawXLib.MxDrawLine = GraphicConstruct.ConstructLine(p.GetPointAt(i), p.GetPointAt(i + 1))
                                    ' Segments on the same line and segments that share this start
                                    ' point are left alone. Any other nearby segment marks the
                                    ' start, so one stray piece within 50 is enough.
                                    If RaldaZa.MxBase.MxMath.GeometryMath.IsTwoLineColinear(s.StartPoint, s.EndPoint, line.StartPoint, line.EndPoint, 1.0#) Then

                                    ElseIf line.StartPoint.IsEqualTo(s.StartPoint, 1.0#) OrElse line.StartPoint.IsEqualTo(s.EndPoint, 1.0#) Then

                                    Else
                                        f1 = True
                                    End If
                                Next
                            End If
                        End If
                    ElseIf TypeOf t Is MxDrawXLib.MxDrawLine Then
                        Dim l As MxDrawXLib.MxDrawLine = t
                        ' A plain line nearby is judged the same way as an open polyline segment.
                        If RaldaZa.MxBase.MxMath.GeometryMath.IsTwoLineColinear(l.StartPoint, l.EndPoint, line.StartPoint, line.EndPoint, 1.0#) Then
                        Else
                            If line.StartPoint.IsEqualTo(l.StartPoint, 1.0#) OrElse line.StartPoint.IsEqualTo(l.EndPoint, 1.0#) Then
                            Else
                                f1 = True
                            End If
                        End If
                    End If
                Next
            End If
            ' Repeats the same scan around the end point, marking f2.
            Dim ents2 As MxDrawXLib.MxDrawEntity() = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityByPoint1(line.EndPoint, 50, "", Nothing)
            If ents2 IsNot Nothing AndAlso ents2.Count > 0 Then
                For Each t In ents2
                    If t.ObjectID = line.ObjectID Then
                        Continue For
                    End If
                    If TypeOf t Is MxDrawXLib.MxDrawPolyline Then
                        Dim p As MxDrawXLib.MxDrawPolyline = t
                        ReMoveClosePt(p)
                        If RaldaZa.MxBase.MxMath.PolylineUtil.IsClosed(p, 0) Then
                            '闭合
                            If RaldaZa.MxBase.MxMath.GeometryMath.IsPointOnCurve(p, line.StartPoint, False, 1.0#) AndAlso RaldaZa.MxBase.MxMath.GeometryMath.IsPointOnCurve(p, line.EndPoint, False, 1.0#) Then
                                If Not RaldaZa.MxBase.MxMath.GeometryMath.IsPointOnCurve(p, midPt, False, 1.0#) Then
                                    m_DbM.ProjectDefaultDb.Parameter(BuildParameter.pcRestraintDistance).SetValue(TypeStr.button)
                                    If Not changeValue.Contains("底图数据中的闭合图元不连通，参数有变化") Then
                                        changeValue.Add("底图数据中的闭合图元不连通，参数有变化")
                                        Return
                                    End If
                                End If
                            End If
                        Else
                            If p.NumVerts > 1 Then
                                For i = 0 To p.NumVerts - 2
                                    Dim s As MxDrawXLib.MxDrawLine = GraphicConstruct.ConstructLine(p.GetPointAt(i), p.GetPointAt(i + 1))
                                    If RaldaZa.MxBase.MxMath.GeometryMath.IsTwoLineColinear(s.StartPoint, s.EndPoint, line.StartPoint, line.EndPoint, 1.0#) Then

                                    ElseIf line.EndPoint.IsEqualTo(s.StartPoint, 1.0#) OrElse line.EndPoint.IsEqualTo(s.EndPoint, 1.0#) Then

                                    Else
                                        f2 = True
                                    End If
                                Next
                            End If
                        End If
                    ElseIf TypeOf t Is MxDrawXLib.MxDrawLine Then
                        Dim l As MxDrawXLib.MxDrawLine = t
                        If RaldaZa.MxBase.MxMath.GeometryMath.IsTwoLineColinear(l.StartPoint, l.EndPoint, line.StartPoint, line.EndPoint, 1.0#) Then
                        Else
                            If line.EndPoint.IsEqualTo(l.StartPoint, 1.0#) OrElse line.EndPoint.IsEqualTo(l.EndPoint, 1.0#) Then
                            Else
                                f2 = True
                            End If
                        End If
                    End If
                Next
            End If
            ' Both flags are needed. A segment with a stray neighbour at only one end is not
            ' reported.
            If f1 AndAlso f2 Then

                m_DbM.ProjectDefaultDb.Parameter(BuildParameter.pcRestraintDistance).SetValue(TypeStr.button)
                If Not changeValue.Contains("底图数据中的闭合图元不连通，参数有变化") Then
                    changeValue.Add("底图数据中的闭合图元不连通，参数有变化")
                    Return
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Tries to trace a closed loop starting with mLine. From mLine's end it keeps stepping to a
    ''' line or polyline segment found within 1 of the current point. It returns a polyline through
    ''' the entry points when the trace gets back to mLine's start after more than two segments, and
    ''' Nothing otherwise.
    ''' </summary>
    Private Function GetClosePolyline(ByVal mLine As MxDrawXLib.MxDrawLine) As MxDrawXLib.MxDrawPolyline

        Dim mList As New List(Of NextLine)
        mList.Add(New NextLine(mLine, mLine.StartPoint))
        Dim nextStartPoint As MxDrawXLib.MxDrawPoint = mLine.EndPoint
        Dim findLine As Boolean = False
        Do
            ' mList(0).mNextPt is mLine's start point, so reaching it means the loop has closed.
            If nextStartPoint.IsEqualTo(mList(0).mNextPt, 1.0#) Then
                Exit Do
            End If
            findLine = False
            ' Entities within 1 of the current point. mLine itself is skipped so that the trace
            ' cannot go straight back to its start.
            Dim ents1 As MxDrawXLib.MxDrawEntity() = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityByPoint1(nextStartPoint, 1, "", Nothing)
            For Each t In ents1
                If t.ObjectID = mList(0).mLine.ObjectID Then
                    Continue For
                End If
                If TypeOf t Is MxDrawXLib.MxDrawLine Then
                    Dim l As MxDrawXLib.MxDrawLine = t
                    ' Skipping a segment equal to the last one taken stops the trace from stepping
                    ' back the way it came.
                    If JudgeIsSameLine(l, mList(mList.Count - 1).mLine) Then
                        Continue For
                    End If
                    If l.StartPoint.IsEqualTo(nextStartPoint, 1.0#) Then
                        nextStartPoint = l.EndPoint
                        ' The entry point is stored and the far end becomes the next search point,
                        ' whichever way the segment is drawn.
                        mList.Add(New NextLine(l, l.StartPoint))
                        findLine = True
                        Exit For
                    ElseIf l.EndPoint.IsEqualTo(nextStartPoint, 1.0#) Then
                        nextStartPoint = l.StartPoint
                        mList.Add(New NextLine(l, l.EndPoint))
                        findLine = True
                        Exit For
                    End If

                ElseIf TypeOf t Is MxDrawXLib.MxDrawPolyline Then
                    Dim ployline As MxDrawXLib.MxDrawPolyline = t
                    ReMoveClosePt(ployline)
                    If ployline.NumVerts > 1 Then
                        For i = 0 To ployline.NumVerts - 2
                            Dim l As MxDrawXLib.MxDrawLine = GraphicConstruct.ConstructLine(ployline.GetPointAt(i), ployline.GetPointAt(i + 1))

                            If JudgeIsSameLine(l, mList(mList.Count - 1).mLine) Then
                                Continue For
                            End If
                            If l.StartPoint.IsEqualTo(nextStartPoint, 1.0#) Then
                                nextStartPoint = l.EndPoint
                                mList.Add(New NextLine(l, l.StartPoint))
                                findLine = True
                                Exit For
                            ElseIf l.EndPoint.IsEqualTo(nextStartPoint, 1.0#) Then
                                nextStartPoint = l.StartPoint
                                mList.Add(New NextLine(l, l.EndPoint))
                                findLine = True
                                Exit For
                            End If
                        Next
                    End If
                    ' The first matching segment of a polyline ends the scan of the other nearby
                    ' entities.
                    If findLine Then
                        Exit For
                    End If
                End If
            Next

            If Not findLine Then
                Exit Do
            End If
        Loop

        ' Example: four lines forming a square give four entries and the trace ends on mLine's
        ' start. The four entry points plus the first one again give a five-vertex polyline.
        If mList.Count > 2 Then
            If nextStartPoint.IsEqualTo(mLine.StartPoint, 1.0#) Then
                Dim newNextPolyline As New MxDrawXLib.MxDrawPolyline

                For Each m In mList
                    newNextPolyline.AddVertexAt(m.mNextPt, 0, -1, -1)
                Next
                newNextPolyline.AddVertexAt(mList(0).mNextPt, 0, -1, -1)
                Return newNextPolyline
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' True when the two segments have the same endpoints within 1, in either direction.
    ''' </summary>
    Private Function JudgeIsSameLine(ByVal pL1 As MxDrawXLib.MxDrawLine, ByVal pL2 As MxDrawXLib.MxDrawLine) As Boolean
        If pL1.StartPoint.IsEqualTo(pL2.StartPoint, 1.0#) AndAlso pL1.EndPoint.IsEqualTo(pL2.EndPoint, 1.0#) Then
            Return True
        ElseIf pL1.StartPoint.IsEqualTo(pL2.EndPoint, 1.0#) AndAlso pL1.EndPoint.IsEqualTo(pL2.StartPoint, 1.0#) Then
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Explodes the block and sends the entities it yields back through GetData, so nested blocks
    ''' are handled by the same recursion.
    ''' </summary>
    Sub GetBlockEageLine(ByVal pBlock As MxDrawXLib.MxDrawBlockReference)

        Dim blockResbuf As MxDrawXLib.MxDrawResbuf = pBlock.Explode
        Dim listEntity As New List(Of MxDrawXLib.MxDrawEntity)
        For i As Integer = 0 To blockResbuf.Count - 1
            Dim blockEntity As MxDrawXLib.MxDrawEntity = blockResbuf.AtObject(i)
            listEntity.Add(blockEntity)
        Next
        GetData(listEntity)

    End Sub

    ''' <summary>
    ''' Deletes vertex i whenever it lies within 1 of vertex i + 1 and then checks the same index
    ''' again, so a run of close vertices comes down to its last one. Example: (0,0), (0.5,0),
    ''' (10,0) becomes (0.5,0), (10,0). The polyline passed in is changed in place.
    ''' </summary>
    Public Sub ReMoveClosePt(ByRef pl As MxDrawXLib.MxDrawPolyline)

        Dim i As Integer = 0
        Do While i < pl.NumVerts - 1
            Dim pt As MxDrawXLib.MxDrawPoint = pl.GetPointAt(i)
            Dim nextPt As MxDrawXLib.MxDrawPoint = pl.GetPointAt(i + 1)
            If pt.IsEqualTo(nextPt, 1.0#) Then
                pl.RemoveVertexAt(i)
            Else
                i = i + 1
            End If
        Loop


    End Sub
End Class
End Namespace
