' Creates beam objects on the active floor from geometry picked in the drawing, driven by a
' modeless form. The beam name, size and span come from the form's fields or, when the name box is
' empty, from text entities found in the selection; MarkDataPrepare turns either source into the
' shared pBeamDim. PickUpClass only reads text into the form, while DselectClass (one entity at a
' time) and KselectClass (repeated selections filtered by rblLine) pass each batch to
' GetBeamOrFBeam and then DrawBeam. The isPick flag stays raised during a pick so that code-driven
' changes to the name box do not rebuild myBeamData.
Imports DorroVio
Imports DorroVio.BeamInfo
Imports BelneVia
Imports BelneVia.Geometry
Imports RenraRio
Imports RenraRio.DB
Imports RenraRio.XDbOperation
Imports RenraRio.XDbBaseBeamOperation
Imports RenraRio.DbAttributeName
Imports BelneVia.RegexClass
Imports System.Text.RegularExpressions
Imports BelneVia.MxDbOperation
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxConvert
Imports RenraRio.XDbXrecordOperation
Imports CxFmFunctionLibrary.BeamMarkManager

Namespace CxFmLib
Public Class PickBeamForm
    Inherits BelneVia.Command.ExcuteFormCmdBase

    ''' <summary>
    ''' Filter from FilterClassUtil.GetBeamTypeFilter, reset by Init. PickBeamData uses it to decide
    ''' which text counts as a beam name.
    ''' </summary>
    Private mFilterClass As FilterClass
    ''' <summary>
    ''' Panel2 height recorded on the first SetingClick call. Later toggles add or remove this
    ''' amount, so they do not depend on the panel's height after it collapses.
    ''' </summary>
    Private mSptHeight As Integer = 0
    Private pUpdataCurrency As New UpdataCurrency
    ''' <summary>
    ''' Beam dimensions passed to DrawBeam for every beam it creates. The select loops replace this
    ''' with a new BeamDim before each batch, and MarkDataPrepare then fills it.
    ''' </summary>
    Private pBeamDim As New BeamInfo.BeamDim
    ''' <summary>
    ''' Recognized name, size and span candidates shown in the form. It is rebuilt by GetBeamData
    ''' and by PickBeamData.
    ''' </summary>
    Private myBeamData As New BeamData
    ''' <summary>
    ''' Ids of the text entities that supplied the name or size in PickBeamData. DrawBeam hands them
    ''' to pUpdataCurrency.BjFun.
    ''' </summary>
    Private listBjHandle As New List(Of String)
    ''' <summary>
    ''' True while a pick sub-command has the form hidden. tbName_EditValueChanged skips its work
    ''' while this is set, and GetBeamData switches to using the picked dimensions.
    ''' </summary>
    Private isPick As Boolean = False
    ''' <summary>
    ''' Set only around the PickBeamData call in PickUpClass. It lets the size search run even after
    ''' a name text has already supplied a size.
    ''' </summary>
    Private IsPickUp As Boolean = False
    ''' <summary>
    ''' Object ids that rblLine must drop. DeletePoleData, DeleteBeamData and DeleteAxisData fill
    ''' it, and rblLine clears it on each call.
    ''' </summary>
    Private ahashFiltedId As New HashSet(Of Long)

    ''' <summary>
    ''' Candidate lists for the size and span combo boxes plus the chosen entries. mySize and mySpan
    ''' start as the BjNone and FzNoneSpan placeholders, which later code compares against to tell
    ''' whether a value was found.
    ''' </summary>
    Private Class BeamData
        Public pBeamDim As New BeamInfo.BeamDim
        Public listSize As New List(Of String)
        Public listSpan As New List(Of String)
        Public mySize As String = BjNone
        Public mySpan As String = FzNoneSpan
        Public myPy As Integer
    End Class

    ''' <summary>
    ''' Sub-command that reads name and size text from one selection into the form without creating
    ''' any beams.
    ''' </summary>
    Private Class PickUpClass
        Inherits BelneVia.Command.ExcuteSingleSubCmdBase

        Public Sub New(ByVal parentExcute As BelneVia.Command.IExcuteCommand)
            MyBase.New(parentExcute, False)
        End Sub

        ''' <summary>
        ''' Hides the form, takes one selection, and keeps only the items that are entities.
        ''' PickBeamData turns those into myBeamData, which is then copied into the name box and
        ''' both combo boxes. The form is shown again on both the empty and the normal path.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            Dim mFrom As PickBeamForm = inObjs(0)
            Try
                mFrom.Visible = False
                mFrom.isPick = True
                PubModule.m_UiM.GuidanceTool.SetInfo("请选择要识别的构件：")
                PubModule.m_DbM.CptCadObj.ClearCurrentSelect()
                Dim pSelect As MxDrawXLib.MxDrawSelectionSet = New MxDrawXLib.MxDrawSelectionSet
                pSelect.Select(8, Nothing, Nothing, Nothing)
                ' An empty selection restores the form and the prompt, and leaves the fields
                ' unchanged.
                If pSelect.Count = 0 Then
                    mFrom.isPick = False
                    mFrom.Visible = True
                    PubModule.m_UiM.GuidanceTool.SetInfo("选择梁，按Enter键或单击右键结束！")
                    Return
                End If
                Dim selEs As New List(Of MxDrawXLib.MxDrawEntity)
                For i As Integer = 0 To pSelect.Count - 1
                    Dim pObjc As MxDrawXLib.IMxDrawObject = pSelect.Item(i)
                    If TypeOf pObjc Is MxDrawXLib.MxDrawEntity Then
                        selEs.Add(pObjc)
                    End If
                Next
                mFrom.IsPickUp = True
                mFrom.PickBeamData(selEs)
                mFrom.IsPickUp = False
                ' The combo lists are cleared before refilling so entries from an earlier pick do
                ' not accumulate.
                mFrom.cbSize.Properties.Items.Clear()
                mFrom.cbSpan.Properties.Items.Clear()
                '初始化数据
                mFrom.tbName.Text = mFrom.myBeamData.pBeamDim.Name
                If mFrom.myBeamData.listSpan IsNot Nothing AndAlso mFrom.myBeamData.listSpan.Count > 0 Then
                    mFrom.cbSpan.Properties.Items.AddRange(mFrom.myBeamData.listSpan)
                    mFrom.cbSpan.SelectedItem = mFrom.myBeamData.mySpan
                End If
                If mFrom.myBeamData.listSize IsNot Nothing AndAlso mFrom.myBeamData.listSize.Count > 0 Then
                    mFrom.cbSize.Properties.Items.AddRange(mFrom.myBeamData.listSize)
                    mFrom.cbSize.SelectedItem = mFrom.myBeamData.mySize
                End If

                ' The flag is lowered only after every field has been set.
                mFrom.isPick = False
                mFrom.Visible = True
                PubModule.m_UiM.GuidanceTool.SetInfo("选择梁，按Enter键或单击右键结束！")
            Catch ex As Exception
                MsgBox(ex.Message + ex.StackTrace)
            End Try
        End Sub
    End Class

    '** 内部点选类'
    Private Class DselectClass
        Inherits BelneVia.Command.ExcuteSingleSubCmdBase

        Public Sub New(ByVal parentExcute As BelneVia.Command.IExcuteCommand)
            MyBase.New(parentExcute, False)
        End Sub

        ''' <summary>
        ''' Loop that collects entities one at a time and turns each finished batch into beams. blSC
        ''' records that the previous status-0 event cleared the batch. A second status 0 in a row,
        ''' or a status 0 with nothing collected, ends the loop and restores the form.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            Dim mFrom As PickBeamForm = inObjs(0)
            Dim blSC As Boolean = False
            Try
                mFrom.Visible = False
                mFrom.isPick = True
                PubModule.m_UiM.GuidanceTool.SetInfo("请选择要识别的构件：")

                PubModule.m_DbM.CptCadObj.ClearCurrentSelect()
                Dim m_UiPrEntity As New MxDrawXLib.MxDrawUiPrEntity
                Dim lSelectEnts As New List(Of MxDrawXLib.MxDrawEntity)
                While 1 = 1
                    ' Each pass starts from a fresh BeamDim so values from the previous batch
                    ' cannot leak into MarkDataPrepare.
                    mFrom.pBeamDim = New BeamDim
                    Dim mStatus As MxDrawXLib.MCAD_McUiPrStatus = m_UiPrEntity.go
                    If mStatus = 0 Then
                        If blSC Then
                            mFrom.Visible = True
                            mFrom.isPick = False
                            PubModule.m_UiM.GuidanceTool.SetInfo("选择梁，按Enter键或单击右键结束！")
                            mFrom.myBeamData = New BeamData
                            Exit While
                        Else
                            If lSelectEnts.Count = 0 Then
                                mFrom.Visible = True
                                mFrom.isPick = False
                                PubModule.m_UiM.GuidanceTool.SetInfo("选择梁，按Enter键或单击右键结束！")
                                mFrom.myBeamData = New BeamData
                                Exit While
                            End If
                            For Each item As MxDrawXLib.MxDrawEntity In lSelectEnts
                                item.Highlight(False)
                            Next
                            lSelectEnts.Clear()
                            blSC = True
                            Continue While
                        End If
                    Else
                        ' Status 1 adds the picked entity to the batch and highlights it. Any
                        ' other status processes the batch.
                        If mStatus = 1 Then
                            blSC = False
                            m_UiPrEntity.Entity.Highlight(True)
                            lSelectEnts.Add(m_UiPrEntity.Entity)
                        Else
                            blSC = False
                            If lSelectEnts.Count = 0 Then
                                Continue While
                            End If

                            For Each item As MxDrawXLib.MxDrawEntity In lSelectEnts
                                item.Highlight(False)
                            Next
                            Dim cnt As Integer
                            Dim isNoName As Boolean = False
                            ' A True result means the size or span typed in the form was rejected.
                            ' The batch is then discarded and no beams are drawn.
                            Dim isPreparedSuccess As Boolean = mFrom.MarkDataPrepare(lSelectEnts, isNoName)
                            If isPreparedSuccess Then
                                lSelectEnts.Clear()
                                Continue While
                            Else
                                ' The collected outline is turned into straight and arc segments.
                                ' If both lists come back empty, the message is shown and nothing
                                ' is drawn.
                                Dim pBeamOrFBData_b As UpdataCurrency.Opd = mFrom.pUpdataCurrency.GetBeamOrFBeam(lSelectEnts, DBLayerHelper.PROP_BEAM, mFrom.pBeamDim.Width, False)
                                If pBeamOrFBData_b.OutPut.Count = 0 AndAlso pBeamOrFBData_b.OutPutArc.Count = 0 Then
                                    MsgBox("该构件属性设置失败,选择的外部线形不连续，或者无法识别外部线型！")
                                    lSelectEnts.Clear()
                                    Continue While
                                End If
                                ' DrawBeam increases cnt by reference, so it is reset for each
                                ' batch and the message reports only that batch's count.
                                cnt = 0
                                '自动识别梁
                                mFrom.DrawBeam(pBeamOrFBData_b, cnt)

                                If isNoName = True Then
                                    MsgBox("该构件属性设置成功,共完成属性设置的个数为" + CStr(cnt) + "个;" + vbCrLf +
                                            "名称未识别,按默认格式设置名称！")
                                End If
                                lSelectEnts.Clear()
                                Continue While
                            End If
                        End If
                    End If
                End While
            Catch ex As Exception
                MsgBox(ex.Message + ex.StackTrace)
            End Try
        End Sub
    End Class

    Private Class KselectClass
        Inherits BelneVia.Command.ExcuteSingleSubCmdBase

        Public Sub New(ByVal parentExcute As BelneVia.Command.IExcuteCommand)
            MyBase.New(parentExcute, False)
        End Sub

        ''' <summary>
        ''' Repeated-selection variant of DselectClass. PickLayerStart is called before the loop,
        ''' and PickLayerEnd gets its result back on the empty-selection exit and on an exception.
        ''' Each selection is first stripped of lines already covered by columns, beams or the beam
        ''' axis layer.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            Dim mFrom As PickBeamForm = inObjs(0)
            Dim layers As List(Of DrawingRegion) = UpdataCurrency.PickLayerStart
            Try
                mFrom.Visible = False
                mFrom.isPick = True
                PubModule.m_UiM.GuidanceTool.SetInfo("请选择要识别的构件：")

                While True
                    mFrom.pBeamDim = New BeamDim
                    PubModule.m_DbM.CptCadObj.ClearCurrentSelect()
                    Dim pSelect As MxDrawXLib.MxDrawSelectionSet = New MxDrawXLib.MxDrawSelectionSetClass
                    ' The loop keeps asking for selections until one comes back empty.
                    pSelect.Select(29, Nothing, Nothing, Nothing)
                    If pSelect.Count = 0 Then
                        mFrom.Visible = True
                        mFrom.isPick = False
                        PubModule.m_UiM.GuidanceTool.SetInfo("选择梁，按Enter键或单击右键结束！")
                        mFrom.myBeamData = New BeamData
                        UpdataCurrency.PickLayerEnd(layers)
                        Return
                    End If
                    Dim selEs As New List(Of MxDrawXLib.MxDrawEntity)
                    For i As Integer = 0 To pSelect.Count - 1
                        selEs.Add(pSelect.Item(i))
                    Next

                    ' rblLine removes lines and polylines that lie inside existing columns or
                    ' beams, and those found on the beam axis linetype.
                    Dim mSelEs As List(Of MxDrawXLib.MxDrawEntity) = mFrom.rblLine(selEs)
                    Dim cnt As Integer
                    Dim isNoName As Boolean = False
                    Dim isPreparedSuccess As Boolean = mFrom.MarkDataPrepare(mSelEs, isNoName)
                    If isPreparedSuccess Then
                        Continue While
                    Else
                        ' Unlike DselectClass, this passes True as the last argument to
                        ' GetBeamOrFBeam.
                        Dim pBeamOrFBData_b As UpdataCurrency.Opd = mFrom.pUpdataCurrency.GetBeamOrFBeam(mSelEs, DBLayerHelper.PROP_BEAM, mFrom.pBeamDim.Width, True)
                        If pBeamOrFBData_b.OutPut.Count = 0 AndAlso pBeamOrFBData_b.OutPutArc.Count = 0 Then
                            MsgBox("该构件属性设置失败,选择的外部线形不连续，或者无法识别外部线型！")
                            Continue While
                        End If
                        cnt = 0
                        '自动识别梁
                        mFrom.DrawBeam(pBeamOrFBData_b, cnt)
                        If isNoName = True Then
                            MsgBox("该构件属性设置成功,共完成属性设置的个数为" + CStr(cnt) + "个;" + vbCrLf +
                                    "名称未识别,按默认格式设置名称！")
                        End If
                    End If
                End While
            Catch ex As Exception
                UpdataCurrency.PickLayerEnd(layers)
                MsgBox(ex.Message + ex.StackTrace)
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Resets the filter and the tbPy field, then shows the form modeless with the main form as
    ''' owner. It returns True straight away, while the form stays open.
    ''' </summary>
    Protected Overrides Function Executing(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal ParamArray inargs() As Object) As Boolean
        Init()
        Show(PubModule.m_UiM.MainForm)
        Return True
    End Function

    Public Overrides Function GetName() As String
        Return "BeamRecognized"
    End Function

    ''' <summary>
    ''' Calling SimpleButton2_Click here toggles the settings panel once on load. This also records
    ''' mSptHeight from its first height.
    ''' </summary>
    Private Sub PickBeamForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PubModule.m_UiM.GuidanceTool.SetInfo("选择梁，按Enter键或单击右键结束！")
        SimpleButton2_Click(Nothing, Nothing)
        ActiveControl = SimpleButton1
        DevControlEx.DevContrlUtil.ReMoveRightMenu(cbSize)
        DevControlEx.DevContrlUtil.ReMoveRightMenu(tbName)
        DevControlEx.DevContrlUtil.ReMoveRightMenu(cbSpan)
        DevControlEx.DevContrlUtil.ReMoveRightMenu(tbPy)
    End Sub

    ''' <summary>
    ''' Must run before any pick because PickBeamData reads mFilterClass.
    ''' </summary>
    Private Sub Init()
        PubModule.m_DbM.CptCadObj.ClearCurrentSelect()
        mFilterClass = FilterClassUtil.GetBeamTypeFilter(False)
        tbPy.Text = 0
    End Sub

    ''' <summary>
    ''' Returns selObj minus every line or polyline that DeletePoleData, DeleteBeamData or
    ''' DeleteAxisData flagged in ahashFiltedId. The order of the kept items is preserved.
    ''' </summary>
    Private Function rblLine(ByVal selObj As List(Of MxDrawXLib.MxDrawEntity)) As List(Of MxDrawXLib.MxDrawEntity)
        ahashFiltedId.Clear()
        Dim selectedObj As List(Of MxDrawXLib.MxDrawEntity) = New List(Of MxDrawXLib.MxDrawEntity)
        Dim vLayer As String = "*"
        Dim vLinetyp As String = BeamLayerName '梁
        ' Layer names for column and beam fills are built from the active floor, so only that
        ' floor's objects act as filters.
        Dim vLinetypPole As String = "AI_PolyXDF" & PubModule.m_UiM.ActivityFloor & "_" & DBLayerHelper.PoleColumnLayer
        Dim vLinetypBeam As String = "AI_PolyXDF" & PubModule.m_UiM.ActivityFloor & DBLayerHelper.PROP_BEAM
        Dim lineEntities As List(Of MxDrawXLib.MxDrawEntity) = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetAllEntity1(vLayer, vLinetyp, Nothing)
        Dim poleFillEntities As List(Of MxDrawXLib.MxDrawEntity) = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetAllEntity1(vLinetypPole, PoleFillName, Nothing)
        Dim beamFillEntities As List(Of MxDrawXLib.MxDrawEntity) = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetAllEntity1(vLinetypBeam, PoleFillName, Nothing)
        If poleFillEntities IsNot Nothing Then
            For Each pole As MxDrawXLib.MxDrawEntity In poleFillEntities
                DeletePoleData(pole, selObj)
            Next
        End If
        If beamFillEntities IsNot Nothing Then
            For Each dels As MxDrawXLib.MxDrawEntity In beamFillEntities
                DeleteBeamData(dels, selObj)
            Next
        End If
        If lineEntities IsNot Nothing Then
            For Each dels As MxDrawXLib.MxDrawEntity In lineEntities
                DeleteAxisData(dels, selObj)
            Next
        End If
        ' A line is kept only if none of the three passes added its ObjectID.
        For f = 0 To selObj.Count - 1
            If ahashFiltedId.Contains(selObj(f).ObjectID) = False Then
                selectedObj.Add(selObj(f))
            End If
        Next
        Return selectedObj
    End Function


    ''' <summary>
    ''' Flags selected lines and polylines whose start and end points both fall inside the column's
    ''' outline, after ScalePolyline(…, 10.0) and with tolerance 1.0 in IsPointInPolygon2. A line
    ''' with only one end inside is kept. Entities that are neither lines nor polylines are never
    ''' flagged.
    ''' </summary>
    Private Sub DeletePoleData(ByVal selStrObj As MxDrawXLib.MxDrawEntity, ByVal selObj As List(Of MxDrawXLib.MxDrawEntity))
        Dim antPole As XDbInstance.XInstance = XElementCreate.CreateAttrBase(PubModule.m_DbM.CptCadObj, selStrObj)
        '获取缩小的柱子边界数据
        If antPole Is Nothing Then Return
        Dim xPole As XDbInstance.XInstanceColumn = antPole
        Dim poleP5 As MxDrawXLib.MxDrawPolyline = xPole.GetGeometry
        If poleP5 Is Nothing Then Return

        Dim PolyLine As MxDrawXLib.MxDrawPolyline = MxMath.PolylineUtil.ScalePolyline(poleP5, 10.0)

        For f As Integer = 0 To selObj.Count - 1
            If TypeOf (selObj(f)) Is MxDrawXLib.MxDrawLine Then
                Dim Dr As MxDrawXLib.MxDrawLine = selObj(f)
                If MxMath.PolylineUtil.IsPointInPolygon2(Dr.StartPoint, PolyLine, 1.0) AndAlso MxMath.PolylineUtil.IsPointInPolygon2(Dr.EndPoint, PolyLine, 1.0) Then
                    ahashFiltedId.Add(selObj(f).ObjectID)
                End If
            ElseIf TypeOf (selObj(f)) Is MxDrawXLib.MxDrawPolyline Then
                Dim Dr As MxDrawXLib.MxDrawPolyline = selObj(f)
                If MxMath.PolylineUtil.IsPointInPolygon2(Dr.GetStartPoint, PolyLine, 1.0) AndAlso MxMath.PolylineUtil.IsPointInPolygon2(Dr.GetEndPoint, PolyLine, 1.0) Then
                    ahashFiltedId.Add(selObj(f).ObjectID)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Same endpoint test as DeletePoleData, using the outline of an existing beam instead of a
    ''' column. Both endpoints must fall inside the scaled outline for the line to be flagged.
    ''' </summary>
    Private Sub DeleteBeamData(ByVal selStrObj As MxDrawXLib.MxDrawEntity, ByVal selObj As List(Of MxDrawXLib.MxDrawEntity))
        Dim ant As XDbInstance.XInstance = XElementCreate.CreateAttrBase(PubModule.m_DbM.CptCadObj, selStrObj)
        If ant Is Nothing Then Return
        Dim x As XDbInstance.XInstanceBeam = ant

        Dim beamp5 As MxDrawXLib.MxDrawPolyline = x.GetGeometry
        If beamp5 Is Nothing Then Return
        Dim PolyLine As MxDrawXLib.MxDrawPolyline = MxMath.PolylineUtil.ScalePolyline(beamp5, 10.0)

        For f As Integer = 0 To selObj.Count - 1
            If TypeOf (selObj(f)) Is MxDrawXLib.MxDrawLine Then
                Dim Dr As MxDrawXLib.MxDrawLine = selObj(f)
                If MxMath.PolylineUtil.IsPointInPolygon2(Dr.StartPoint, PolyLine, 1.0) AndAlso MxMath.PolylineUtil.IsPointInPolygon2(Dr.EndPoint, PolyLine, 1.0) Then
                    ahashFiltedId.Add(selObj(f).ObjectID)
                End If
            ElseIf TypeOf (selObj(f)) Is MxDrawXLib.MxDrawPolyline Then
                Dim Dr As MxDrawXLib.MxDrawPolyline = selObj(f)
                If MxMath.PolylineUtil.IsPointInPolygon2(Dr.GetStartPoint, PolyLine, 1.0) AndAlso MxMath.PolylineUtil.IsPointInPolygon2(Dr.GetEndPoint, PolyLine, 1.0) Then
                    ahashFiltedId.Add(selObj(f).ObjectID)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Flags a selected line or polyline only when it is the same object (equal ObjectID) as the
    ''' axis entity passed in.
    ''' </summary>
    Private Sub DeleteAxisData(ByVal selStrObj As MxDrawXLib.MxDrawEntity, ByVal selObj As List(Of MxDrawXLib.MxDrawEntity))
        For f As Integer = 0 To selObj.Count - 1
            If TypeOf (selObj(f)) Is MxDrawXLib.MxDrawLine Then
                Dim Axisline As MxDrawXLib.MxDrawLine = selObj(f)
                If selStrObj.ObjectID = Axisline.ObjectID Then
                    ahashFiltedId.Add(selObj(f).ObjectID)
                End If
            ElseIf TypeOf (selObj(f)) Is MxDrawXLib.MxDrawPolyline Then
                Dim Axisline As MxDrawXLib.MxDrawPolyline = selObj(f)
                If selStrObj.ObjectID = Axisline.ObjectID Then
                    ahashFiltedId.Add(selObj(f).ObjectID)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' When the user edits the name, the size and span lists are rebuilt from the beam symbols on
    ''' the active floor that have that name. The first entries become the selection, or the
    ''' placeholders if there are none. Returns early during a pick so that PickUpClass's own values
    ''' are kept.
    ''' </summary>
    Private Sub tbName_EditValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbName.EditValueChanged
        If isPick Then Exit Sub
        cbSize.Properties.Items.Clear()
        cbSpan.Properties.Items.Clear()
        myBeamData = GetBeamData(tbName.Text)
        tbName.Text = myBeamData.pBeamDim.Name
        If myBeamData.listSpan IsNot Nothing AndAlso myBeamData.listSpan.Count > 0 Then
            cbSpan.Properties.Items.AddRange(myBeamData.listSpan)
            cbSpan.SelectedItem = myBeamData.mySpan
        End If
        If myBeamData.listSize IsNot Nothing AndAlso myBeamData.listSize.Count > 0 Then
            cbSize.Properties.Items.AddRange(myBeamData.listSize)
            cbSize.SelectedItem = myBeamData.mySize
        End If

    End Sub

    ''' <summary>
    ''' Parses beamStr with RecoSpanAndSize. If parsing fails, a BeamData holding only the
    ''' placeholders is returned. Otherwise each beam symbol on the active floor with the same name
    ''' adds its "Width*Height" and SpanStr once. For example, two symbols sized 300*600 and one
    ''' sized 300*700 give listSize {"300*600","300*700"}.
    ''' </summary>
    Private Function GetBeamData(ByVal beamStr As String) As BeamData
        Dim mBeamData As New BeamData
        Dim mBeamDim As New BeamInfo.BeamDim
        If Not ComponentStrUtil.RecoSpanAndSize(beamStr, mBeamDim) Then
            Return mBeamData
        End If
        mBeamData.pBeamDim = mBeamDim
        If mBeamDim.Name IsNot Nothing Then
            Dim mBeamSymbles As List(Of XDbSymble.XSymble) = PubModule.m_DbM.MxDraw.GetXSymbleOfType(DBLayerHelper.PROP_BEAM, PubModule.m_UiM.ActivityFloor)
            If mBeamSymbles IsNot Nothing Then
                For Each mBeamSymble As XDbSymble.XSymbleBeam In mBeamSymbles
                    If mBeamDim.Name = mBeamSymble.Name Then
                        Dim size As String = mBeamSymble.Width & "*" & mBeamSymble.Height
                        If Not mBeamData.listSize.Contains(size) Then
                            mBeamData.listSize.Add(size)
                        End If
                        If Not mBeamData.listSpan.Contains(mBeamSymble.SpanStr) Then
                            mBeamData.listSpan.Add(mBeamSymble.SpanStr)
                        End If
                    End If
                Next
            End If
        End If
        ' During a pick the parsed dimensions win and are added to the lists if they are missing.
        ' Otherwise the first list entry is chosen, or the placeholder is added when the list is
        ' empty.
        If isPick Then
            mBeamData.mySize = mBeamDim.Width & "*" & mBeamDim.Height
            If Not mBeamData.listSize.Contains(mBeamData.mySize) Then
                mBeamData.listSize.Add(mBeamData.mySize)
            End If
            mBeamData.mySpan = mBeamDim.SpanStr
            If Not mBeamData.listSpan.Contains(mBeamData.mySpan) Then
                mBeamData.listSpan.Add(mBeamData.mySpan)
            End If
        Else
            If mBeamData.listSize.Count > 0 Then
                mBeamData.mySize = mBeamData.listSize.Item(0)
            Else
                mBeamData.listSize.Add(BjNone)
                mBeamData.mySize = mBeamData.listSize.Item(0)
            End If
            If mBeamData.listSpan.Count > 0 Then
                mBeamData.mySpan = mBeamData.listSpan.Item(0)
            Else
                mBeamData.listSpan.Add(FzNoneSpan)
                mBeamData.mySpan = mBeamData.listSpan.Item(0)
            End If
        End If

        Return mBeamData
    End Function

    ''' <summary>
    ''' Finds the first text in the selection that mFilterClass accepts and builds myBeamData from
    ''' it, recording its polyline and id. It then searches for a size text that matches RegexSize.
    ''' The search runs when no size was found yet, or, during PickUpClass, always, to override the
    ''' name's size. Each used text id goes into listBjHandle.
    ''' </summary>
    Private Sub PickBeamData(ByVal selObj As List(Of MxDrawXLib.MxDrawEntity))
        listBjHandle.Clear()
        Dim mRecoTexts As New List(Of CxText)
        '过滤出来dimension
        GetTextData(selObj, mRecoTexts)
        ' With no text in the selection, myBeamData is left as it was.
        If mRecoTexts Is Nothing OrElse mRecoTexts.Count <= 0 Then
            Return
        End If
        For i As Integer = 0 To mRecoTexts.Count - 1
            Dim mText As MxDrawXLib.MxDrawText = mRecoTexts.Item(i).mEntity
            Dim oristr As String = mText.TextString
            Dim tmpStr As String = oristr.Trim
            If mFilterClass.Contains(tmpStr, Nothing) Then
                myBeamData = GetBeamData(tmpStr)
                myBeamData.pBeamDim.EntiyPolyline = UpdataCurrency.GetBzPolyline(mText)
                listBjHandle.Add(CStr(mRecoTexts.Item(i).Id))
                Exit For
            End If
        Next
        ' SplitSizeStr fills its second argument first in the joined string, so mySize is built as
        ' the integer-rounded values of those out parameters joined by "*". The placeholder is
        ' removed once a real size is added.
        If myBeamData.mySize = BjNone Then
            For i As Integer = 0 To mRecoTexts.Count - 1
                Dim mSize As String = DirectCast(mRecoTexts.Item(i).mEntity, MxDrawXLib.IMxDrawText).TextString
                Dim mSize2 As String = mSize.Trim
                If RegexClass.RegexSize.IsMatch(mSize2) Then
                    Dim mWidth As Double = 0.0
                    Dim mHeight As Double = 0.0
                    SplitSizeStr(mSize2, mHeight, mWidth)
                    myBeamData.mySize = CInt(mHeight) & "*" & CInt(mWidth)
                    myBeamData.listSize.Remove(BjNone)
                    If Not myBeamData.listSize.Contains(myBeamData.mySize) Then
                        myBeamData.listSize.Add(myBeamData.mySize)
                    End If
                    listBjHandle.Add(CStr(mRecoTexts.Item(i).Id))
                    Exit For
                End If
            Next
            ' If no size text matched, the first list entry is used when there is one. BjNone is
            ' dropped only if something else was chosen.
            If myBeamData.mySize = BjNone Then
                If myBeamData.listSize.Count > 0 Then
                    myBeamData.mySize = myBeamData.listSize.Item(0)
                End If
                If Not myBeamData.mySize = BjNone Then
                    myBeamData.listSize.Remove(BjNone)
                End If
            End If
        Else
            If IsPickUp Then
                For i As Integer = 0 To mRecoTexts.Count - 1
                    Dim mSize As String = DirectCast(mRecoTexts.Item(i).mEntity, MxDrawXLib.IMxDrawText).TextString
                    Dim mSize2 As String = mSize.Trim
                    If RegexClass.RegexSize.IsMatch(mSize2) Then
                        Dim mWidth As Double = 0.0
                        Dim mHeight As Double = 0.0
                        SplitSizeStr(mSize2, mHeight, mWidth)
                        myBeamData.mySize = CInt(mHeight) & "*" & CInt(mWidth)
                        If Not myBeamData.listSize.Contains(myBeamData.mySize) Then
                            myBeamData.listSize.Add(myBeamData.mySize)
                        End If
                        listBjHandle.Add(CStr(mRecoTexts.Item(i).Id))
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Non-numeric input is replaced by 0. Numeric input is rewritten through CDbl, so "1.50"
    ''' becomes "1.5". DrawBeam relies on this because it calls CDbl(tbPy.Text) without a check.
    ''' </summary>
    Private Sub tbPy_EditValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbPy.EditValueChanged
        If Not IsNumeric(tbPy.Text) Then
            tbPy.Text = 0
            Exit Sub
        End If
        tbPy.Text = CDbl(tbPy.Text)
    End Sub

    Private Sub SimpleButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton3.Click
        BelneVia.Command.ExcuteCmdManager.DoCommand(New DselectClass(Me), Me)
    End Sub

    Private Sub SimpleButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton4.Click
        BelneVia.Command.ExcuteCmdManager.DoCommand(New KselectClass(Me), Me)
    End Sub

    Private Sub SimpleButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton2.Click
        SetingClick(SplitContainer1)
    End Sub

    ''' <summary>
    ''' Toggles Panel2 and changes the form height by the same stored amount. With mSptHeight 120,
    ''' collapsing takes 120 off the form height and expanding adds 120 back. Always returns True.
    ''' </summary>
    Public Function SetingClick(ByVal spt As SplitContainer) As Boolean
        If mSptHeight = 0 Then
            mSptHeight = spt.Panel2.Height
        End If
        Dim ht As Integer = spt.Panel2.Height
        If spt.Panel2Collapsed Then
            Me.Height += (mSptHeight)
            spt.Panel2Collapsed = False
        Else
            spt.Panel2Collapsed = True
            Me.Height -= (mSptHeight)
        End If
        Return True
    End Function

    Private Sub SimpleButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton1.Click
        BelneVia.Command.ExcuteCmdManager.DoCommand(New PickUpClass(Me), Me)
    End Sub

    ''' <summary>
    ''' Fills pBeamDim for the next batch. With an empty name box, text in the selection is used, or
    ''' a generated default name with height 400 and one span if no name is found; isNoName is then
    ''' set. Otherwise the typed name, size and span are used. Returns True only when the typed size
    ''' or span is rejected; False means the caller should go on and draw.
    ''' </summary>
    Private Function MarkDataPrepare(listEntity As List(Of MxDrawXLib.MxDrawEntity), ByRef isNoName As Boolean) As Boolean
        If tbName.Text = "" Then
            '识别构件属性
            PickBeamData(listEntity)
            '如果文字识别不到
            If myBeamData.pBeamDim.Name = "" Then
                ' The project parameter picks both the name prefix parameter and the NameMode
                ' given to the generated name.
                Dim VBNoName As Boolean = PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.CxmmNoNameBeam).AsBoolean
                If VBNoName Then
                    pBeamDim.Name = pUpdataCurrency.GetNoNameStr(DBLayerHelper.PROP_BEAM, PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.JKCxmmPrefixName).AsString)
                    pBeamDim.NameMode = ENameMode.ECustom
                Else
                    pBeamDim.Name = pUpdataCurrency.GetNoNameStr(DBLayerHelper.PROP_BEAM, PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.FzmmPrefixName).AsString)
                    pBeamDim.NameMode = ENameMode.EAdd2
                End If
                pBeamDim.Height = 400
                pBeamDim.SpanStr = FzNoneSpan
                pBeamDim.SpanNum = 1
                isNoName = True
            Else
                Dim w As Double = 0.0
                Dim h As Double = 0.0
                ' The recognized size string is split back into numbers because myBeamData holds
                ' it only as text.
                RegexClass.SplitSizeStr(myBeamData.mySize, w, h)
                myBeamData.pBeamDim.Width = w
                myBeamData.pBeamDim.Height = h
                pBeamDim = myBeamData.pBeamDim
            End If
        Else
            pBeamDim.Name = tbName.Text
            Dim w As Double = 0.0
            Dim h As Double = 0.0
            If Not RegexClass.SplitSizeStr(cbSize.Text, w, h) Then
                MsgBox("尺寸输入错误！")
                Return True
            End If
            pBeamDim.Width = w
            pBeamDim.Height = h
            pBeamDim.SpanStr = cbSpan.Text
            ' SpanNum comes from the first run of digits in the span text. Text containing
            ' FzMLSpan adds 1 and text containing FzMRSpan adds 2, so "3" with FzMLSpan gives 4
            ' and with FzMRSpan gives 5. With no digits SpanNum is left unchanged, and it is
            ' rejected if it is 0.
            Dim cnt As String = Regex.Match(cbSpan.Text, "[0-9]+").Value
            If cbSpan.Text.Contains(FzMLSpan) Then
                If cnt <> "" Then
                    pBeamDim.SpanNum = CInt(cnt) + 1
                End If
            ElseIf cbSpan.Text.Contains(FzMRSpan) Then
                If cnt <> "" Then
                    pBeamDim.SpanNum = CInt(cnt) + 2
                End If
            Else
                If cnt <> "" Then
                    pBeamDim.SpanNum = cnt
                End If
            End If
            If pBeamDim.SpanNum = 0 Then
                MsgBox("跨数输入错误！")
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Straight segments are grouped by a GroupGriderParagraphManager that spans the whole
    ''' drawing's bounds, and every beam from each group is drawn. Each arc segment becomes its own
    ''' one-segment beam. Every beam uses pBeamDim and the tbPy value, and dBeamCount is passed by
    ''' reference to each BeamHandle.DrawBeam call.
    ''' </summary>
    Private Sub DrawBeam(plline As UpdataCurrency.Opd, ByRef dBeamCount As Integer)
        ' The text ids recorded by PickBeamData are handled before any beam is drawn.
        pUpdataCurrency.BjFun(listBjHandle)
        Dim insBeamP As New XDbInstance.InsParamBeam(PubModule.m_UiM.ActivityFloor)
        Dim p1 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        Dim p2 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
        MxCustomMethod.GetMxDbBound(PubModule.m_DbM.CptCadObj, p1, p2)

        Dim mGroupGriderParagraphManager As GroupGriderParagraphManager = New GroupGriderParagraphManager(New CalLayerColor, p1, p2)
        For Each pline As UpdataCurrency.OutPutData In plline.OutPut
            Dim gGriderParagraph As New GriderParagraph(pline.FzLine.StartPoint, pline.FzLine.EndPoint, pline.Width, 0)
            ' Segments carrying Isa data also get their own width and height.
            If Not pline.Isa Is Nothing Then
                gGriderParagraph.SituWidth = pline.IsaSizeW
                gGriderParagraph.SituHeight = pline.IsaSizeH
            End If
            gGriderParagraph.BeamDim = pBeamDim
            mGroupGriderParagraphManager.AddGriderParagraph(gGriderParagraph)
        Next
        Dim LBeamGroupDim As List(Of GroupGriderParagraph) = mGroupGriderParagraphManager.GetALLGroupGriderParagraph
        For Each gBeamGroupDim As GroupGriderParagraph In LBeamGroupDim
            Dim lbeam As List(Of Beam) = gBeamGroupDim.GetBeamByFalseMSupport
            For i As Integer = 0 To lbeam.Count - 1
                '绘制梁
                BeamHandle.DrawBeam(PubModule.m_DbM.CptCadObj, lbeam(i), insBeamP, CDbl(tbPy.Text), dBeamCount)
            Next
        Next
        '绘制圆弧梁
        For Each pline As UpdataCurrency.OutPutDataArc In plline.OutPutArc
            ' Arc segments keep their Bulge and skip the grouping manager, so they are never
            ' merged with straight segments.
            Dim gGriderParagraph As New GriderParagraph(pline.OutArc.GetStartPoint, pline.OutArc.GetEndPoint, pline.Width, pline.Bulge)
            If Not pline.Isa Is Nothing Then
                gGriderParagraph.SituWidth = pline.IsaSizeW
                gGriderParagraph.SituHeight = pline.IsaSizeH
            End If
            Dim lbeam As New GroupGriderParagraph
            lbeam.Add(gGriderParagraph)
            Dim mBeam As Beam = Beam.NewBeam(pBeamDim, lbeam)
            BeamHandle.DrawBeam(PubModule.m_DbM.CptCadObj, mBeam, insBeamP, CDbl(tbPy.Text), dBeamCount)
        Next
    End Sub

    ''' <summary>
    ''' Resets the guidance bar to the plain command prompt once the form closes.
    ''' </summary>
    Private Sub PickBeamForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        PubModule.m_UiM.GuidanceTool.SetInfo("命令：")
    End Sub
End Class
End Namespace
