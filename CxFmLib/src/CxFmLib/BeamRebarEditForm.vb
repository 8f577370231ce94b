' Provides a floating grid editor for the rebar annotations of one beam or beam span drawn in the
' CAD control. Init reads the base beam linked to the picked custom entity and fills listData with
' the fields that belong to that annotation kind. The form is then placed beside the entity. Cell
' edits, or the pick-up sub-command, write values back to the beam or span, reassert the beam and
' raise RebarEditFormValueChanged. The shared pH and isFb must be set before any RebarParameter
' value is assigned, because its setter and MatchRebar both read them.
Imports RenraRio
Imports RenraRio.CxEvent
Imports RenraRio.XDbInstance
Imports RenraRio.XDbSymble
Imports BelneVia
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.Layer
Imports MxDrawXLib

Namespace CxFmLib
Public Class BeamRebarEditForm

    ''' <summary>
    ''' One grid row. ParameterName must be assigned before ParameterValue, since the setter
    ''' branches on the name. The object initializer in AddData follows that order.
    ''' </summary>
    Private Class RebarParameter
        Public Property ParameterName As String = ""
        Public Property ParameterValue As String
            Get
                Return pParameterValue
            End Get
            Set(value As String)
                ' Rows named "类型名称" or "尺寸" store the text unchanged. Every other name goes
                ' through CustomRebarFun.matchRebarValue together with the shared pH and isFb.
                ' This covers grid edits too, so CellValueChanged reads the value after that call
                ' has run.
                If ParameterName = "类型名称" Then
                    pParameterValue = value
                ElseIf ParameterName = "尺寸" Then
                    pParameterValue = value
                Else
                    Call CustomRebarFun.matchRebarValue(ParameterName, value, True, pParameterValue, pH, isFb)
                End If

            End Set
        End Property
        Dim pParameterValue As String = ""
    End Class

    ''' <summary>
    ''' Data source of GridView1, bound in Load. InitData clears and refills this same list instance
    ''' so the binding stays valid.
    ''' </summary>
    Private listData As New List(Of RebarParameter) '存储在列表中的所有设置

    Private MeXInstanceBaseBeam As XInstanceBaseBeam = Nothing
    ''' <summary>
    ''' Only set for span-level kinds (span symbol, left, center and right steel). The beam-symbol
    ''' path never assigns it.
    ''' </summary>
    Private MeXInstanceBaseBeamSpan As XInstanceBaseBeamSpan = Nothing
    ''' <summary>
    ''' The annotation entity being edited. It carries the base-beam handle, the span mark and the
    ''' custom name that select what the form shows.
    ''' </summary>
    Private currRebar As MxDrawCustomEntity = New MxDrawCustomEntity

    ''' <summary>
    ''' 初始化对象
    ''' </summary>
    ''' <param name="cusEntity"></param>
    Public Sub Init(cusEntity As MxDrawCustomEntity)
        ' Dispatches on the entity's custom name, pairing each kind with the row label of its main
        ' value. A name matching no case leaves listData and the current state untouched.
        currRebar = cusEntity
        Dim RebarName = cusEntity.GetString(SA_CustomName)
        Select Case RebarName
            Case SA_CustomName_Leftsteel
                Call InitData(RebarName, SA_CustomName_LeftsteelMsg)
            Case SA_CustomName_Rightsteel
                Call InitData(RebarName, SA_CustomName_RightsteelMsg)
            Case SA_CustomName_Centersteel
                Call InitData(RebarName, SA_CustomName_CentersteelMsg)
            Case SA_CustomName_BeamSymbol   '梁
                Call InitData(RebarName, SA_CustomName_SymbolMsg)
            Case SA_CustomName_BeamSpanSymbol   '梁跨
                Call InitData(RebarName, SA_CustomName_BottomsteelMsg)
        End Select
        ' Recomputes isFb from the component type "条形基础". InitData has already set it the same
        ' way, so this only matters when the beam was kept from an earlier call.
        If MeXInstanceBaseBeam Is Nothing Then Exit Sub

        If MeXInstanceBaseBeam.ComponentType = "条形基础" Then
            isFb = True
        Else
            isFb = False
        End If
    End Sub

    Private currRebarName As String = ""

    ''' <summary>
    ''' Lower-left corner of currRebar's bounding box in drawing coordinates. The form is positioned
    ''' from it, and it is refreshed after each edit so the form follows the redrawn entity.
    ''' </summary>
    Private startLocationPt As MxDrawPoint = New MxDrawPoint

    ''' <summary>
    ''' 初始化数据
    ''' </summary>
    Private Sub InitData(pRebarName As String, name As String)
        ' Cleared first, so any early exit below leaves an empty grid.
        listData.Clear()

        currRebarName = pRebarName

        Dim endPt As MxDrawPoint = New MxDrawPoint

        currRebar.GetBoundingBox(startLocationPt, endPt)

        Dim baseBeamHandle = currRebar.GetString(SA_BaseBeamHandle)
        If String.IsNullOrEmpty(baseBeamHandle) = True Then Exit Sub
        ' Resolves the stored handle to the base-beam entity. XElementCreate.CreateAttrBase then
        ' builds its attribute object, and only beam-derived instances are accepted.
        Dim baseBeamObj = m_DbM.CptCadObj.HandleToObject(baseBeamHandle)
        If baseBeamObj Is Nothing Then Exit Sub
        Dim baseBeamEntity = CType(baseBeamObj, MxDrawEntity)
        Dim xInstance As XInstance = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, baseBeamEntity)
        If TypeOf xInstance Is XInstanceBaseBeam = False Then Exit Sub
        MeXInstanceBaseBeam = xInstance
        isFb = (MeXInstanceBaseBeam.ComponentType = "条形基础")


        ' pH is set before the AddData calls because each RebarParameter setter passes it to
        ' matchRebarValue. The beam symbol uses the beam height and a span uses GetDrawHeight.
        If currRebarName = SA_CustomName_BeamSymbol Then
            pH = MeXInstanceBaseBeam.Height
            Dim beamSymble = MeXInstanceBaseBeam.GetXSymble
            Call AddData(SA_TypeName, MeXInstanceBaseBeam.FullName)
            Call AddData(SA_CustomName_HooppjMsg, beamSymble.Hooppj)
            Call AddData(SA_CustomName_JzUpMsg, beamSymble.JzUp)
            Call AddData(SA_CustomName_JzDownMsg, beamSymble.JzDown)
            Call AddData(SA_CustomName_SidesteelMsg, beamSymble.Sidesteel)
            ' Ordinary beams expose a level offset. Any other base beam is cast to a foundation
            ' beam and shows its top level instead.
            If TypeOf MeXInstanceBaseBeam Is XInstanceBeam Then
                Call AddData(SA_CustomName_LevelMsg, CType(MeXInstanceBaseBeam, XInstanceBeam).LevelOffset)
            Else
                Call AddData(SA_CustomName_TopLevelMsg, CType(MeXInstanceBaseBeam, XInstanceFoundationBeam).TopLevel)
            End If
        Else
            Dim mark = currRebar.GetLong(SA_BaseBeamSpanMark)
            ' The stored span mark is treated as one-based, so a mark of 3 reads span index 2.
            MeXInstanceBaseBeamSpan = MeXInstanceBaseBeam.GetSpan(mark - 1)
            If (currRebarName = SA_CustomName_BeamSpanSymbol) Then
                pH = MeXInstanceBaseBeamSpan.GetDrawHeight
                Call AddData(name, MeXInstanceBaseBeamSpan.Bottomsteel)
                Call AddData(SA_CustomName_HooppjMsg, MeXInstanceBaseBeamSpan.Hooppj)
                Call AddData(SA_CustomName_SidesteelMsg, MeXInstanceBaseBeamSpan.Sidesteel)
                ' A zero in-situ size falls back to the beam's own size. For example, SituWidth 0
                ' and SituHeight 600 on a 300x700 beam shows "300x600".
                Dim sw As Double = MeXInstanceBaseBeamSpan.SituWidth
                If sw = 0 Then sw = MeXInstanceBaseBeam.Width
                Dim sh As Double = MeXInstanceBaseBeamSpan.SituHeight
                If sh = 0 Then sh = MeXInstanceBaseBeam.Height
                Call AddData(SA_CustomName_JSTCC, sw & "x" & sh)
                Call AddData(SA_CustomName_LevelMsg, MeXInstanceBaseBeamSpan.LevelOffset)
            ElseIf currRebarName = SA_CustomName_Leftsteel Then
                Call AddData(name, MeXInstanceBaseBeamSpan.Leftsteel)
            ElseIf currRebarName = SA_CustomName_Centersteel Then
                Call AddData(name, MeXInstanceBaseBeamSpan.Centersteel)
            ElseIf currRebarName = SA_CustomName_Rightsteel Then
                Call AddData(name, MeXInstanceBaseBeamSpan.Rightsteel)
            End If
        End If

        ' The beam symbol form sits 400 pixels below the CAD control's top-left screen point. Span
        ' annotations open at the entity's bounding-box corner converted to screen coordinates.
        ' CadObj_CustomEvent repeats this placement.
        If currRebarName = SA_CustomName_BeamSymbol Then
            Dim startPt = m_DbM.CptCadObj.PointToScreen(Point.Empty)
            startPt.Y += 400
            Me.Location = startPt
        Else
            Dim screenBeginLocationPt = m_DbM.CptCadObj.DocToScreenCoord(startLocationPt.x, startLocationPt.y)
            Me.Location = New Point(screenBeginLocationPt.x, screenBeginLocationPt.y)
        End If


        GridView1.GridControl.RefreshDataSource()
    End Sub

    ''' <summary>
    ''' 添加编辑的属性
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="value"></param>
    Private Sub AddData(name As String, value As String)
        ' The initializer sets ParameterName first, so the value setter sees the right name.
        Dim setValue = New RebarParameter With {
            .ParameterName = name,
            .ParameterValue = value
        }
        listData.Add(setValue)
    End Sub
    Private Sub GvBeamRebarEdit_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Subscriptions made here are removed in FormClosed. They keep the grid in sync with
        ' rebar-table changes and keep the form placed during CAD events.
        GridView1.GridControl.DataSource = listData

        AddHandler m_DbM.CptCadObj.CustomEvent, AddressOf CadObj_CustomEvent
        AddHandler m_DbM.RebarTableValueChanged, AddressOf RaiseRebarTableValueChanged

    End Sub

    ''' <summary>
    ''' Reloads the grid from currRebar whenever the rebar table reports a change.
    ''' </summary>
    Public Sub RaiseRebarTableValueChanged(ByVal sender As Object, ByVal e As RebarTableValueChangedArgs)
        If currRebar Is Nothing Then Exit Sub
        Call Init(currRebar)
    End Sub

    Private Sub CadObj_CustomEvent(sender As Object, e As AxMxDrawXLib._DMxDrawXEvents_CustomEventEvent)
        ' On the EventMoveBefor custom event, the form is moved again using the same rule as
        ' InitData, based on the last stored startLocationPt.
        If e.sEventName = EventMoveBefor Then
            If currRebarName = SA_CustomName_BeamSymbol Then
                Dim startPt = m_DbM.CptCadObj.PointToScreen(Point.Empty)
                startPt.Y += 400
                Me.Location = startPt
            Else
                Dim screenBeginLocationPt = m_DbM.CptCadObj.DocToScreenCoord(startLocationPt.x, startLocationPt.y)
                Me.Location = New Point(screenBeginLocationPt.x, screenBeginLocationPt.y)
            End If
        End If
    End Sub

    Private Sub BeamRebarEditForm_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Clears the open flag and detaches both handlers added in Load.
        m_DbM.IsFormOpen.IsBeamRebarEditOpen = False
        RemoveHandler m_DbM.RebarTableValueChanged, AddressOf RaiseRebarTableValueChanged
        RemoveHandler m_DbM.CptCadObj.CustomEvent, AddressOf CadObj_CustomEvent
    End Sub

    ''' <summary>
    ''' These are Shared, not per instance, because the nested RebarParameter and PickUpClass read
    ''' them without a form reference. Every open form shares the last values set.
    ''' </summary>
    Private Shared pH As Integer = 0
    Private Shared isFb As Boolean = False
    ''' <summary>
    ''' Writes the edited row back to the model object chosen by the annotation kind. The row's
    ''' ParameterValue has already passed through the RebarParameter setter.
    ''' </summary>
    Private Sub GridView1_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles GridView1.CellValueChanged
        Dim value As String = ""
        Dim setValue = CType(GridView1.GetRow(GridView1.FocusedRowHandle), RebarParameter)
        If currRebarName = SA_CustomName_BeamSymbol Then
            Dim beamSymble = MeXInstanceBaseBeam.GetXSymble
            ' The type-name row is read only (see GridView1_ShowingEditor), so nothing is written
            ' for it.
            If setValue.ParameterName = SA_TypeName Then
            ElseIf setValue.ParameterName = SA_CustomName_HooppjMsg Then
                beamSymble.Hooppj = setValue.ParameterValue
            ElseIf setValue.ParameterName = SA_CustomName_JzUpMsg Then
                beamSymble.JzUp = setValue.ParameterValue
            ElseIf setValue.ParameterName = SA_CustomName_JzDownMsg Then
                beamSymble.JzDown = setValue.ParameterValue
            ElseIf setValue.ParameterName = SA_CustomName_SidesteelMsg Then
                beamSymble.Sidesteel = setValue.ParameterValue
            ElseIf setValue.ParameterName = SA_CustomName_LevelMsg Then
                '层号添加
                If Not IsNumeric(setValue.ParameterValue) Then Exit Sub
                CType(MeXInstanceBaseBeam, XInstanceBeam).LevelOffset = CDbl(setValue.ParameterValue)
            ElseIf setValue.ParameterName = SA_CustomName_TopLevelMsg Then
                If Not IsNumeric(setValue.ParameterValue) Then Exit Sub
                CType(MeXInstanceBaseBeam, XInstanceFoundationBeam).TopLevel = CDbl(setValue.ParameterValue)
            End If
        ElseIf currRebarName = SA_CustomName_BeamSpanSymbol Then
            If setValue.ParameterName = SA_CustomName_BottomsteelMsg Then
                MeXInstanceBaseBeamSpan.Bottomsteel = setValue.ParameterValue
            ElseIf setValue.ParameterName = SA_CustomName_HooppjMsg Then
                MeXInstanceBaseBeamSpan.Hooppj = setValue.ParameterValue
            ElseIf setValue.ParameterName = SA_CustomName_SidesteelMsg Then
                MeXInstanceBaseBeamSpan.Sidesteel = setValue.ParameterValue
            ElseIf setValue.ParameterName = SA_CustomName_JSTCC Then
                ' Parses "width<sep>height". The separators are tried in the order x, *, X, ×, and
                ' the first one found wins. For example, "250*500" gives w=250 and h=500. A
                ' non-numeric half stays 0, and CInt rounds fractional text to an integer.
                Dim w = 0
                Dim h = 0
                If setValue.ParameterValue.Contains("x") Then
                    Dim strList = setValue.ParameterValue.Split("x")
                    If IsNumeric(strList(0)) Then
                        w = CInt(strList(0))
                    End If
                    If IsNumeric(strList(1)) Then
                        h = CInt(strList(1))
                    End If
                ElseIf setValue.ParameterValue.Contains("*") Then
                    Dim strList = setValue.ParameterValue.Split("*")
                    If IsNumeric(strList(0)) Then
                        w = CInt(strList(0))
                    End If
                    If IsNumeric(strList(1)) Then
                        h = CInt(strList(1))
                    End If
                ElseIf setValue.ParameterValue.Contains("X") Then
                    Dim strList = setValue.ParameterValue.Split("X")
                    If IsNumeric(strList(0)) Then
                        w = CInt(strList(0))
                    End If
                    If IsNumeric(strList(1)) Then
                        h = CInt(strList(1))
                    End If
                ElseIf setValue.ParameterValue.Contains("×") Then
                    Dim strList = setValue.ParameterValue.Split("×")
                    If IsNumeric(strList(0)) Then
                        w = CInt(strList(0))
                    End If
                    If IsNumeric(strList(1)) Then
                        h = CInt(strList(1))
                    End If
                End If
                ' Entering the beam's own size, or leaving either part zero, clears the in-situ
                ' override and shows the beam size. For example, "300x600" on a 300x600 beam, or
                ' "abc", resets to 0/0 and displays "300x600". Any other pair is stored as the
                ' override.
                If MeXInstanceBaseBeam.Width = w AndAlso MeXInstanceBaseBeam.Height = h Then
                    MeXInstanceBaseBeamSpan.SituWidth = 0
                    MeXInstanceBaseBeamSpan.SituHeight = 0
                    ' Assigning ParameterValue runs the setter again, so the displayed text passes
                    ' through matchRebarValue.
                    setValue.ParameterValue = MeXInstanceBaseBeam.Width & "x" & MeXInstanceBaseBeam.Height
                ElseIf w = 0 OrElse h = 0 Then
                    MeXInstanceBaseBeamSpan.SituWidth = 0
                    MeXInstanceBaseBeamSpan.SituHeight = 0
                    setValue.ParameterValue = MeXInstanceBaseBeam.Width & "x" & MeXInstanceBaseBeam.Height
                Else
                    MeXInstanceBaseBeamSpan.SituWidth = w
                    MeXInstanceBaseBeamSpan.SituHeight = h
                    setValue.ParameterValue = MeXInstanceBaseBeamSpan.SituWidth & "x" & MeXInstanceBaseBeamSpan.SituHeight
                End If
            ElseIf setValue.ParameterName = SA_CustomName_LevelMsg Then
                '层号添加
                If Not IsNumeric(setValue.ParameterValue) Then Exit Sub
                MeXInstanceBaseBeamSpan.LevelOffset = setValue.ParameterValue
            End If
        ElseIf currRebarName = SA_CustomName_Leftsteel Then
            If setValue.ParameterName = SA_CustomName_LeftsteelMsg Then
                MeXInstanceBaseBeamSpan.Leftsteel = setValue.ParameterValue
            End If
        ElseIf currRebarName = SA_CustomName_Rightsteel Then
            If setValue.ParameterName = SA_CustomName_RightsteelMsg Then
                MeXInstanceBaseBeamSpan.Rightsteel = setValue.ParameterValue
            End If
        ElseIf currRebarName = SA_CustomName_Centersteel Then
            If setValue.ParameterName = SA_CustomName_CentersteelMsg Then
                MeXInstanceBaseBeamSpan.Centersteel = setValue.ParameterValue
            End If
        End If

        ' Reasserts the beam after every branch, then re-reads the bounding box so later placement
        ' uses the updated geometry. The display is redrawn and listeners are notified.
        MeXInstanceBaseBeam.AsserMe()

        Dim endPt As MxDrawPoint = New MxDrawPoint

        currRebar.GetBoundingBox(startLocationPt, endPt)

        m_DbM.CptCadObj.UpdateDisplay()

        m_DbM.RaiseRebarEditFormValueChanged(Me, New RebarEditFormValueChangedArgs)
    End Sub

    Private Sub SimpleButton1_Click(sender As System.Object, e As System.EventArgs) Handles SimpleButton1.Click
        ' Pick-up works only while the command "梁钢筋编辑" is running. The sub-command receives this
        ' form as inObjs(0).
        Dim currCmd = Command.ExcuteCmdManager.GetRuningExcute("梁钢筋编辑")
        If currCmd Is Nothing Then Exit Sub

        Command.ExcuteCmdManager.DoCommand(New PickUpClass(currCmd), Me)
    End Sub

    Private Sub SimpleButton2_Click(sender As System.Object, e As System.EventArgs) Handles SimpleButton2.Click
        Me.Close()
    End Sub

    Private Sub GridView1_CustomDrawCell(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles GridView1.CustomDrawCell
        ' Paints the focused row's cells blue so the row CellValueChanged acts on is visible.
        If e.RowHandle = GridView1.FocusedRowHandle Then
            e.Appearance.BackColor = Color.DodgerBlue
        End If
    End Sub


    Private Sub GridView1_ShowingEditor(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles GridView1.ShowingEditor
        Dim setValue = CType(GridView1.GetRow(GridView1.FocusedRowHandle), RebarParameter)
        ' Blocks editing of the type-name row.
        If setValue.ParameterName = SA_TypeName Then e.Cancel = True
    End Sub

    ''' <summary>
    ''' Sub-command that lets the user pick drawing text and assigns the recognised rebar strings to
    ''' the beam or span the form is editing.
    ''' </summary>
    Private Class PickUpClass
        Inherits Command.ExcuteSingleSubCmdBase

        Private form As BeamRebarEditForm

        Public Sub New(ByVal parentExcute As Command.IExcuteCommand)
            MyBase.New(parentExcute, False)
        End Sub

        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            form = inObjs(0)
            ' The form is hidden while the user selects entities in the drawing and shown again
            ' once the selection returns.
            form.Visible = False
            m_DbM.CptCadObj.ClearCurrentSelect()
            Dim ss As MxDrawSelectionSetClass = New MxDrawSelectionSetClass
            ss.Select(MCAD_McSelect.mcSelectionSetUserSelect, Nothing, Nothing, Nothing)
            form.Visible = True

            Dim listText As List(Of MxDrawText) = New List(Of MxDrawText)
            ' Collects plain text entities directly. Multiline text and block references are
            ' exploded with GraphicParameter.ExplodeEntity, and only the resulting MxDrawText
            ' pieces are kept.
            For i = 0 To ss.Count - 1
                If TypeOf ss.Item(i) Is MxDrawText Then
                    listText.Add(ss.Item(i))
                ElseIf TypeOf ss.Item(i) Is MxDrawMText Then
                    Dim mtext = ss.Item(i)
                    Dim ls = GraphicParameter.ExplodeEntity(m_DbM.CptCadObj, mtext, True)
                    For Each item In ls
                        If TypeOf item Is MxDrawText Then
                            Dim mx = CType(item, MxDrawText)
                            listText.Add(mx)
                        End If
                    Next
                ElseIf TypeOf ss.Item(i) Is MxDrawBlockReference Then
                    Dim mtext = ss.Item(i)
                    Dim ls = GraphicParameter.ExplodeEntity(m_DbM.CptCadObj, mtext, True)
                    For Each item In ls
                        If TypeOf item Is MxDrawText Then
                            Dim mx = CType(item, MxDrawText)
                            listText.Add(mx)
                        End If
                    Next
                End If
            Next
            ' An empty pick changes nothing and raises no events.
            If listText.Count = 0 Then Exit Sub

            If form.currRebarName = SA_CustomName_BeamSymbol Then
                For Each item In listText
                    ' Text containing the up/down marker is split on an ASCII ";", while the
                    ' second marker splits on a full-width "；". Only a two-part result is used.
                    ' For a strip foundation (isFb), part 1 becomes the upper value and part 0 the
                    ' lower. Otherwise part 0 is upper and part 1 is lower.
                    If item.TextString.Contains(SA_CustomName_LevelWarn_JzUpDown) Then
                        Dim ls = item.TextString.Split(";")
                        If ls.Count = 2 Then
                            If isFb Then
                                Call MatchRebar(SA_CustomName_JzUpMsg, ls(1), item)
                                Call MatchRebar(SA_CustomName_JzDownMsg, ls(0), item)
                            Else
                                Call MatchRebar(SA_CustomName_JzUpMsg, ls(0), item)
                                Call MatchRebar(SA_CustomName_JzDownMsg, ls(1), item)
                            End If
                        End If
                    ElseIf item.TextString.Contains(SA_CustomName_LevelWarn_JzUpDown1) Then
                        Dim ls = item.TextString.Split("；")
                        If ls.Count = 2 Then
                            If isFb Then
                                Call MatchRebar(SA_CustomName_JzUpMsg, ls(1), item)
                                Call MatchRebar(SA_CustomName_JzDownMsg, ls(0), item)
                            Else
                                Call MatchRebar(SA_CustomName_JzUpMsg, ls(0), item)
                                Call MatchRebar(SA_CustomName_JzDownMsg, ls(1), item)
                            End If
                        End If
                    Else
                        ' Other text is offered to side steel, stirrup, upper steel and level in
                        ' that order. The first kind that matches takes it, so one text sets at
                        ' most one field.
                        If Not MatchRebar(SA_CustomName_SidesteelMsg, item.TextString, item) Then
                            If Not MatchRebar(SA_CustomName_HooppjMsg, item.TextString, item) Then
                                If Not MatchRebar(SA_CustomName_JzUpMsg, item.TextString, item) Then
                                    If Not MatchRebar(SA_CustomName_LevelMsg, item.TextString, item) Then

                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            ElseIf form.currRebarName = SA_CustomName_BeamSpanSymbol Then
                For Each item In listText
                    ' Span text is tried as bottom steel, stirrup, side steel, in-situ size and
                    ' level, in that order. Only the first match is applied.
                    If Not MatchRebar(SA_CustomName_BottomsteelMsg, item.TextString, item) Then
                        If Not MatchRebar(SA_CustomName_HooppjMsg, item.TextString, item) Then
                            If Not MatchRebar(SA_CustomName_SidesteelMsg, item.TextString, item) Then
                                If Not MatchRebar(SA_CustomName_JSTCC, item.TextString, item) Then
                                    If Not MatchRebar(SA_CustomName_LevelMsg, item.TextString, item) Then

                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            ElseIf form.currRebarName = SA_CustomName_Leftsteel Then
                ' Left, right and center steel annotations accept any picked text that matches
                ' their single field. A later match overwrites an earlier one.
                For Each item In listText
                    MatchRebar(SA_CustomName_LeftsteelMsg, item.TextString, item)
                Next
            ElseIf form.currRebarName = SA_CustomName_Rightsteel Then
                For Each item In listText
                    MatchRebar(SA_CustomName_RightsteelMsg, item.TextString, item)
                Next
            ElseIf form.currRebarName = SA_CustomName_Centersteel Then
                For Each item In listText
                    MatchRebar(SA_CustomName_CentersteelMsg, item.TextString, item)
                Next
            End If
            ' After assigning values, the beam is reasserted and the entity's box re-read. Init
            ' then reloads the grid from the updated model.
            form.MeXInstanceBaseBeam.AsserMe()

            Dim endPt As MxDrawPoint = New MxDrawPointClass

            form.currRebar.GetBoundingBox(form.startLocationPt, endPt)
            form.Init(form.currRebar)

            ' The rebar check form is notified only when it is open.
            If m_DbM.IsFormOpen.IsBeamRebarCheckFrmOpen Then
                '梁配筋检查就更新一下吧
                m_DbM.RaisePickBeamRebar(Me, New PickBeamRebarArgs)
            End If

            m_DbM.CptCadObj.UpdateDisplay()
            m_DbM.RaiseRebarEditFormValueChanged(Me, New RebarEditFormValueChangedArgs)
        End Sub

        ''' <summary>
        ''' Returns True when matchRebarValue recognises pStr as the given kind and then writes the
        ''' normalised value to the matching field. On no match it returns False and leaves both the
        ''' model and the text untouched.
        ''' </summary>
        Private Function MatchRebar(rebarName As String, pStr As String, pText As MxDrawText) As Boolean
            Dim value = ""
            If CustomRebarFun.matchRebarValue(rebarName, pStr, False, value, pH, isFb) = True Then
                Dim match_SituWidth_SituHeigth As Boolean = False
                If form.currRebarName = SA_CustomName_BeamSymbol Then
                    Dim beamSymble = form.MeXInstanceBaseBeam.GetXSymble
                    If rebarName = SA_CustomName_HooppjMsg Then
                        beamSymble.Hooppj = value
                    ElseIf rebarName = SA_CustomName_JzUpMsg Then
                        beamSymble.JzUp = value
                    ElseIf rebarName = SA_CustomName_JzDownMsg Then
                        beamSymble.JzDown = value
                    ElseIf rebarName = SA_CustomName_SidesteelMsg Then
                        beamSymble.Sidesteel = value
                    ElseIf rebarName = SA_CustomName_LevelMsg Then
                        If TypeOf form.MeXInstanceBaseBeam Is XInstanceBeam Then
                            CType(form.MeXInstanceBaseBeam, XInstanceBeam).LevelOffset = CDbl(value)
                        Else
                            CType(form.MeXInstanceBaseBeam, XInstanceFoundationBeam).TopLevel = CDbl(value)
                        End If
                    End If
                    '添加时，应该将notFind的标识位(userdata add xdata)写入到实体中
                    '可以通过判断时候需要同步实体将实体包含的标识位进行写入
                    pText.SetxDataLong(NotFindMark, 0, 1)

                Else
                    If rebarName = SA_CustomName_BottomsteelMsg Then
                        form.MeXInstanceBaseBeamSpan.Bottomsteel = value
                    ElseIf rebarName = SA_CustomName_HooppjMsg Then
                        form.MeXInstanceBaseBeamSpan.Hooppj = value
                    ElseIf rebarName = SA_CustomName_SidesteelMsg Then
                        form.MeXInstanceBaseBeamSpan.Sidesteel = value
                    ElseIf rebarName = SA_CustomName_LeftsteelMsg Then
                        form.MeXInstanceBaseBeamSpan.Leftsteel = value
                    ElseIf rebarName = SA_CustomName_RightsteelMsg Then
                        form.MeXInstanceBaseBeamSpan.Rightsteel = value
                    ElseIf rebarName = SA_CustomName_CentersteelMsg Then
                        form.MeXInstanceBaseBeamSpan.Centersteel = value
                    ElseIf rebarName = SA_CustomName_JSTCC Then
                        match_SituWidth_SituHeigth = True
                        ' Starts from the current in-situ size, unlike the grid path, which starts
                        ' from 0. A non-numeric half therefore keeps its present value. For
                        ' example, with an existing 300x600 override, "x650" gives w=300 and
                        ' h=650.
                        Dim w = form.MeXInstanceBaseBeamSpan.SituWidth
                        Dim h = form.MeXInstanceBaseBeamSpan.SituHeight
                        If pStr.Contains("x") Then
                            Dim strList = pStr.Split("x")
                            If IsNumeric(strList(0)) Then
                                w = CInt(strList(0))
                            End If
                            If IsNumeric(strList(1)) Then
                                h = CInt(strList(1))
                            End If
                        ElseIf pStr.Contains("*") Then
                            Dim strList = pStr.Split("*")
                            If IsNumeric(strList(0)) Then
                                w = CInt(strList(0))
                            End If
                            If IsNumeric(strList(1)) Then
                                h = CInt(strList(1))
                            End If
                        ElseIf pStr.Contains("X") Then
                            Dim strList = pStr.Split("X")
                            If IsNumeric(strList(0)) Then
                                w = CInt(strList(0))
                            End If
                            If IsNumeric(strList(1)) Then
                                h = CInt(strList(1))
                            End If
                        ElseIf pStr.Contains("×") Then
                            Dim strList = pStr.Split("×")
                            If IsNumeric(strList(0)) Then
                                w = CInt(strList(0))
                            End If
                            If IsNumeric(strList(1)) Then
                                h = CInt(strList(1))
                            End If
                        End If
                        ' Applies the same rule as the grid edit: the beam's own size, or any zero
                        ' part, clears the override.
                        If form.MeXInstanceBaseBeam.Width = w AndAlso form.MeXInstanceBaseBeam.Height = h Then
                            form.MeXInstanceBaseBeamSpan.SituWidth = 0
                            form.MeXInstanceBaseBeamSpan.SituHeight = 0
                        ElseIf w = 0 OrElse h = 0 Then
                            form.MeXInstanceBaseBeamSpan.SituWidth = 0
                            form.MeXInstanceBaseBeamSpan.SituHeight = 0
                        Else
                            form.MeXInstanceBaseBeamSpan.SituWidth = w
                            form.MeXInstanceBaseBeamSpan.SituHeight = h
                        End If
                    ElseIf rebarName = SA_CustomName_LevelMsg Then
                        form.MeXInstanceBaseBeamSpan.LevelOffset = CDbl(value)
                    End If
                End If
                ' Every matched text except an in-situ size gets SA_CustomName_Error xdata of 2
                ' and the color built from (0, 255, 255).
                If match_SituWidth_SituHeigth = False Then
                    pText.SetxDataLong(SA_CustomName_Error, 0, 2)
                    pText.TrueColor = LayerOperate.ConstructMxColor(0, 255, 255)
                End If
                Return True
            End If
            Return False
        End Function
    End Class

    Private Sub SimpleButton3_Click(sender As System.Object, e As System.EventArgs) Handles SimpleButton3.Click
        ' With no beam loaded, the button does nothing. Otherwise the loaded beam is passed to
        ' CustomRebarFun.MatchIntegrationOne.
        If MeXInstanceBaseBeam Is Nothing Then Exit Sub
        CustomRebarFun.MatchIntegrationOne(MeXInstanceBaseBeam)
    End Sub
End Class
End Namespace
