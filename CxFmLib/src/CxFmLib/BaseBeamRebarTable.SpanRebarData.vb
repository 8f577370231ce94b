' Drives a DevExpress banded grid whose rows are BDSpanRebarData objects, each standing for either
' a whole base beam or one of its spans, and links that grid to the MxDraw CAD view. Each row
' property branches on isBaseBeam and reads from or writes to the beam instance, its symbol, or
' the span. Rebar text is normalised through CustomRebarFun.matchRebarValue before it is stored.
' Focusing a span row draws a temporary hatch over the span outline, and tempHatchId lets the next
' focus change erase it. The buttons start annotation, duplicate-main-rebar and refresh commands
' through ExcuteCmdManager, restore rebar, open a check form, or store the rebar text height.
Imports RaldaZa.Math
Imports RaldaZa.MxBase.MxGraphic
Imports BelneVia
Imports BelneVia.Command
Imports CxFmCommon.MxLibInterface
Imports RenraRio.XDbInstance
Imports RenraRio.XDbSymble
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraTreeList
Imports MxDrawXLib
Imports System.Text.RegularExpressions

Namespace CxFmLib
Partial Public Class BaseBeamRebarTable
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents SbSign As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SbNoSign As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TEBeamRebarTextHeight As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnDeleteZZ As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnFindZZ As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefreshZz As DevExpress.XtraEditors.SimpleButton

    ''' <summary>
    ''' Object id of the last span highlight hatch drawn by FocusedRowChanged, kept so the next
    ''' focus change can erase it; before any hatch is drawn it still holds the default 0.
    ''' </summary>
    Private tempHatchId As Long

#Region "表格渲染"

    ''' <summary>
    ''' Only the focused cell of the focused row is painted CornflowerBlue, and only when its column
    ''' accepts input for that row kind; every early Return leaves the default appearance.
    ''' </summary>
    Private Sub BandedGridView1_CustomDrawCell(sender As Object, e As RowCellCustomDrawEventArgs) Handles BandedGridView1.CustomDrawCell
        If e.RowHandle = BandedGridView1.FocusedRowHandle Then
            If e.Column.FieldName = BandedGridView1.FocusedColumn.FieldName Then
                Select Case e.Column.FieldName
                    '获取选中行的层高跨号列
                    Case "mSpanNum", "mName"
                        Return
                    Case Else
                        Dim temRowView As Object = BandedGridView1.GetRow(e.RowHandle)
                        ' The row object is narrowed to BDSpanRebarData, and the checks below pick
                        ' the read-only columns for base-beam rows and span rows.
                        Dim tem As BDSpanRebarData = temRowView
                        If tem.isBaseBeam Then
                            '获取底梁行代码
                            Select Case e.Column.FieldName
                                Case "mDisToCenter"
                                    Return
                                Case "mLeftRebar"
                                    Return
                                Case "mCenterRebar"
                                    Return
                                Case "mRightRebar"
                                    Return
                                Case "mDownRebar"
                                    Return
                                Case "mSideRebar"
                                    Return
                            End Select
                        Else
                            '获取跨的行代码
                            If tem.mSpan.StartSupportHandle = "" Then
                                If e.Column.FieldName = "mLeftRebar" Then Return
                            End If
                            If tem.mSpan.EndSupportHandle = "" Then
                                If e.Column.FieldName = "mRightRebar" Then Return
                            End If
                            ' The stirrup and bar-text columns only hold data on base-beam rows,
                            ' so they never highlight on a span row.
                            If e.Column.FieldName = "mJzUp" Then Return
                            If e.Column.FieldName = "mJzDown" Then Return
                            If e.Column.FieldName = "mJzSide" Then Return
                        End If
                        ' Example: on a span row with both supports set, focusing mCenterRebar
                        ' reaches this line and turns the cell blue.
                        e.Appearance.BackColor = Color.CornflowerBlue
                End Select
            End If
        End If
    End Sub

    Private Sub BandedGridView1_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles BandedGridView1.FocusedRowChanged
        ' The old hatch is erased before any early exit, so moving to a base-beam row, or to no
        ' row at all, also removes the previous highlight.
        Dim temRowView As Object = m_DbM.CptCadObj.ObjectIdToObject(tempHatchId)
        If temRowView IsNot Nothing Then
            Dim tempEnt As MxDrawEntity = temRowView
            If tempEnt IsNot Nothing Then
                tempEnt.Erase()
            End If
        End If
        ' GetRow gives Nothing when no row is focused, for example in an empty grid; UpdateDisplay
        ' still runs so the erase shows on screen.
        Dim bandedDataObj = BandedGridView1.GetRow(BandedGridView1.FocusedRowHandle)
        If bandedDataObj Is Nothing Then
            m_DbM.CptCadObj.UpdateDisplay()
            Exit Sub
        End If
        Dim bdSpanRebarData As BDSpanRebarData = bandedDataObj
        If bdSpanRebarData Is Nothing Then
            m_DbM.CptCadObj.UpdateDisplay()
            Exit Sub
        End If
        ' Base-beam rows have no single span outline, so nothing is drawn for them.
        If bdSpanRebarData.isBaseBeam Then
            m_DbM.CptCadObj.UpdateDisplay()
            Exit Sub
        Else
            '绘制梁的轮廓
            Dim pline As MxDrawPolyline = bdSpanRebarData.mSpan.GetGeometry
            Dim fillBounds As New MxDrawResbuf
            ' Each vertex adds a point followed by its bulge, so arc segments of the polyline
            ' carry into the hatch boundary as pairs.
            For i = 0 To pline.NumVerts - 1
                fillBounds.AddPoint(pline.GetPointAt(i))
                fillBounds.AddDouble(pline.GetBulgeAt(i))
            Next
            Dim mxHatch As New MxDrawHatch
            '第二个参数是 0  即非关联填充时  边界必须是封闭的,否则会有无法生成的情况
            mxHatch.AppendLoop(2, fillBounds)
            mxHatch.Layer = "CxFm_Auxliary"
            ' The new hatch sits on the CxFm_Auxliary layer, and its id is kept for erasing on the
            ' next focus change.
            tempHatchId = m_DbM.CptCadObj.DrawEntity(mxHatch)
            m_DbM.CptCadObj.UpdateDisplay()
        End If
    End Sub

    ''' <summary>
    ''' 表格数据类
    ''' </summary>
    Partial Public Class BDSpanRebarData
        ''' <summary>
        ''' Base-beam rows use mXInstanceBaseBeam and span rows use mSpan; each property reads only
        ''' the field for its own case, except that mName reaches the beam through
        ''' mSpan.mXInstanceBaseBeam.
        ''' </summary>
        Public mXInstanceBaseBeam As XInstanceBaseBeam
        Public mSpan As XInstanceBaseBeamSpan
        ''' <summary>
        ''' The default is True, so a row built for a span must set it to False or every property
        ''' will read mXInstanceBaseBeam.
        ''' </summary>
        Public isBaseBeam As Boolean = True
        '名称列
        Public Property mName As String
            Get
                ' The setter is empty, so edits to the name column are dropped.
                If isBaseBeam Then
                    Return mXInstanceBaseBeam.FullName
                Else
                    Return mSpan.mXInstanceBaseBeam.FullName
                End If
            End Get
            Set(value As String)

            End Set
        End Property
        '层高跨号列
        Public Property mSpanNum As String
            Get
                If isBaseBeam Then
                    ' Base-beam rows show the fixed text 底梁 in place of a span number, and the
                    ' setter ignores edits.
                    Return "底梁"
                Else
                    Return mSpan.spanNumName
                End If
            End Get
            Set(value As String)

            End Set
        End Property
        '起点标高偏差列
        Public Property mStarDeviation As Double
            Get
                ' Level offsets go straight through to the beam or the span with no checks on
                ' their range.
                If isBaseBeam Then
                    Return mXInstanceBaseBeam.StartLevelOffset
                Else
                    Return mSpan.StartLevelOffset
                End If
            End Get
            Set(value As Double)
                If isBaseBeam Then
                    mXInstanceBaseBeam.StartLevelOffset = value
                Else
                    mSpan.StartLevelOffset = value
                End If
            End Set
        End Property
        '终点标高偏差列
        Public Property mEndDeviation As Double
            Get
                If isBaseBeam Then
                    Return mXInstanceBaseBeam.EndLevelOffset
                Else
                    Return mSpan.EndLevelOffset
                End If
            End Get
            Set(value As Double)
                If isBaseBeam Then
                    mXInstanceBaseBeam.EndLevelOffset = value
                Else
                    mSpan.EndLevelOffset = value
                End If
            End Set
        End Property
        '断面列
        Public Property mSection As String
            Get
                If isBaseBeam Then
                    ' Shown as width x height; span rows read GetDrawWidth and GetDrawHeight,
                    ' while the setter writes SituWidth and SituHeight.
                    Return mXInstanceBaseBeam.Width & "x" & mXInstanceBaseBeam.Height
                Else
                    Return mSpan.GetDrawWidth & "x" & mSpan.GetDrawHeight
                End If
            End Get
            Set(value As String)
                If value Is Nothing Then
                    Exit Property
                End If
                If value = "" Then
                    Exit Property
                End If
                ' Takes the first digits-x-digits run anywhere in the text: "250x500mm" sets 250
                ' and 500, while "250X500" (capital X) or "250*500" fails to match and leaves the
                ' size unchanged.
                Dim match As Match = Regex.Match(value, "(?<W>\d+)x(?<H>\d+)")
                If match.Success Then
                    If isBaseBeam Then
                        mXInstanceBaseBeam.Width = CInt(match.Groups("W").Value)
                        mXInstanceBaseBeam.Height = CInt(match.Groups("H").Value)
                    Else
                        mSpan.SituWidth = CInt(match.Groups("W").Value)
                        mSpan.SituHeight = CInt(match.Groups("H").Value)
                    End If
                End If
            End Set
        End Property
        '距中列
        Public Property mDisToCenter As Double
            Get
                ' Base-beam rows always show 0 here, and the setter ignores input for them.
                If isBaseBeam Then
                    Return 0
                Else
                    Return mSpan.RightLeftOffset
                End If
            End Get
            Set(value As Double)
                If isBaseBeam Then
                Else
                    mSpan.RightLeftOffset = value
                End If
            End Set
        End Property
        '箍筋上
        Public Property mJzUp As String
            Get
                ' When ComponentType is not 普通, the upper stirrup column maps to JzDown; mJzDown
                ' mirrors this, so the two columns swap targets for such symbols. Span rows show
                ' empty text.
                If isBaseBeam Then
                    Dim component As XSymbleBaseBeam = mXInstanceBaseBeam.GetXSymble
                    If component.ComponentType = "普通" Then
                        Return component.JzUp
                    Else
                        Return component.JzDown
                    End If
                Else
                    Return ""
                End If
            End Get
            Set(value As String)
                If isBaseBeam Then
                    Dim component As XSymbleBaseBeam = mXInstanceBaseBeam.GetXSymble
                    If component.ComponentType = "普通" Then
                        ' Empty input clears the stirrup. Other text is stored only when
                        ' matchRebarValue accepts it under the 箍筋 category, in the form it leaves
                        ' in curValue, so rejected text keeps the old value.
                        If value = "" Then
                            component.JzUp = ""
                        Else
                            Dim curValue As String = ""
                            If CustomRebarFun.matchRebarValue("箍筋", value, True, curValue, 0, False) Then
                                component.JzUp = curValue
                            End If
                        End If
                    Else
                        If value = "" Then
                            component.JzDown = ""
                        Else
                            Dim curValue As String = ""
                            If CustomRebarFun.matchRebarValue("箍筋", value, True, curValue, 0, False) Then
                                component.JzDown = curValue
                            End If
                        End If
                    End If
                Else
                End If
            End Set
        End Property
        '承台左边
        Public Property mLeftRebar As String
            Get
                If isBaseBeam Then
                    Return ""
                Else
                    Return mSpan.Leftsteel
                End If
            End Get
            Set(value As String)
                ' Empty input always clears the left rebar. Non-empty input needs a start support
                ' and must match the 上部贯通 category, otherwise nothing changes.
                If isBaseBeam Then
                    Exit Property
                Else
                    If value = "" Then
                        mSpan.Leftsteel = ""
                    Else
                        If mSpan.StartSupportHandle = "" Then
                            Exit Property
                        Else
                            Dim result As String = ""
                            If CustomRebarFun.matchRebarValue("上部贯通", value, True, result, 0, False) Then
                                mSpan.Leftsteel = result
                            End If
                        End If
                    End If
                End If
            End Set
        End Property
        '承台中间
        Public Property mCenterRebar As String
            Get
                If isBaseBeam Then
                    Return ""
                Else
                    Return mSpan.Centersteel
                End If
            End Get
            Set(value As String)
                If isBaseBeam Then
                    Exit Property
                Else
                    ' Same clear-or-validate pattern as the left rebar, but checked against the
                    ' 上部通长筋 category and with no support condition.
                    If value = "" Then
                        mSpan.Centersteel = ""
                    Else
                        Dim result As String = ""
                        If CustomRebarFun.matchRebarValue("上部通长筋", value, True, result, 0, False) Then
                            mSpan.Centersteel = result
                        End If
                    End If
                End If
            End Set
        End Property
        '承台右边
        Public Property mRightRebar As String
            Get
                If isBaseBeam Then
                    Return ""
                Else
                    Return mSpan.Rightsteel
                End If
            End Get
            Set(value As String)
                If isBaseBeam Then
                    Exit Property
                Else
                    If value = "" Then
                        mSpan.Rightsteel = ""
                    Else
                        ' Mirrors mLeftRebar using EndSupportHandle: a span without an end support
                        ' accepts only clearing of its right rebar.
                        If mSpan.EndSupportHandle = "" Then
                            Exit Property
                        Else
                            Dim result As String = ""
                            If CustomRebarFun.matchRebarValue("上部贯通", value, True, result, 0, False) Then
                                mSpan.Rightsteel = result
                            End If
                        End If
                    End If
                End If
            End Set
        End Property
        '箍筋下
        Public Property mJzDown As String
            Get
                If isBaseBeam Then
                    Dim component As XSymbleBaseBeam = mXInstanceBaseBeam.GetXSymble
                    If component.ComponentType = "普通" Then
                        Return component.JzDown
                    Else
                        Return component.JzUp
                    End If
                Else
                    Return ""
                End If
            End Get
            Set(value As String)
                If isBaseBeam Then
                    Dim component As XSymbleBaseBeam = mXInstanceBaseBeam.GetXSymble
                    ' Same swap as mJzUp: for a symbol type of 普通 this edits JzDown, and otherwise
                    ' it edits JzUp.
                    If component.ComponentType = "普通" Then
                        If value = "" Then
                            component.JzDown = ""
                        Else
                            Dim curValue As String = ""
                            If CustomRebarFun.matchRebarValue("箍筋", value, True, curValue, 0, False) Then
                                component.JzDown = curValue
                            End If
                        End If
                    Else
                        If value = "" Then
                            component.JzUp = ""
                        Else
                            Dim curValue As String = ""
                            If CustomRebarFun.matchRebarValue("箍筋", value, True, curValue, 0, False) Then
                                component.JzUp = curValue
                            End If
                        End If
                    End If
                Else
                End If
            End Set
        End Property
        '承台下
        Public Property mDownRebar As String
            Get
                If isBaseBeam Then
                    Return ""
                Else
                    Return mSpan.Bottomsteel
                End If
            End Get
            Set(value As String)
                ' Base-beam rows ignore input here; span rows validate against the 下部通长筋 category.
                If isBaseBeam Then

                Else
                    If value = "" Then
                        mSpan.Bottomsteel = ""
                    Else
                        Dim result As String = ""
                        If CustomRebarFun.matchRebarValue("下部通长筋", value, True, result, 0, False) Then
                            mSpan.Bottomsteel = result
                        End If
                    End If
                End If
            End Set
        End Property
        '杆上文字
        Public Property mJzSide As String
            Get
                ' Base-beam rows show the symbol's Sidesteel. Span rows show empty text here and
                ' keep their own side rebar in mSideRebar.
                If isBaseBeam Then
                    Dim component As XSymbleBaseBeam = mXInstanceBaseBeam.GetXSymble
                    Return component.Sidesteel
                Else
                    Return ""
                End If
            End Get
            Set(value As String)
                If isBaseBeam Then
                    Dim component As XSymbleBaseBeam = mXInstanceBaseBeam.GetXSymble
                    ' Both this setter and mSideRebar validate against the 构造筋 category, but this
                    ' one writes to the beam's symbol rather than to a span.
                    If value = "" Then
                        component.Sidesteel = ""
                    Else
                        Dim result As String = ""
                        If CustomRebarFun.matchRebarValue("构造筋", value, True, result, 0, False) Then
                            component.Sidesteel = result
                        End If
                    End If
                Else

                End If
            End Set
        End Property
        '承台侧面
        Public Property mSideRebar As String
            Get
                If isBaseBeam Then
                    Return ""
                Else
                    Return mSpan.Sidesteel
                End If
            End Get
            Set(value As String)
                If isBaseBeam Then
                    Exit Property
                Else
                    If value = "" Then
                        mSpan.Sidesteel = ""
                    Else
                        Dim result As String = ""
                        If CustomRebarFun.matchRebarValue("构造筋", value, True, result, 0, False) Then
                            mSpan.Sidesteel = result
                        End If
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' Only isBaseBeam has a default, and the getters dereference mXInstanceBaseBeam or mSpan
        ''' without null checks, so the matching field must be set before the grid reads the row.
        ''' </summary>
        Sub New()
        End Sub
    End Class

#End Region

#Region "标注文字方向"

    ''' <summary>
    ''' When True, the text-height LostFocus handler returns before storing anything.
    ''' </summary>
    Private isFirst As Boolean

    '打印文字方向
    Private Sub SbSign_Click(sender As Object, e As EventArgs) Handles SbSign.Click
        ' Shows the hint on selecting table rows, then runs SignBaseBeam with this control and the
        ' button as arguments.
        m_UiM.GuidanceTool.SetInfo("选择施工图表格中单个或多个行，点击进行标注")
        ExcuteCmdManager.DoCommand(New SignBaseBeam(mICmd), New Object() {Me, SbSign})
    End Sub

    '不打印文字
    Private Sub SbNoSign_Click(sender As Object, e As EventArgs) Handles SbNoSign.Click
        m_UiM.GuidanceTool.SetInfo("选择施工图表格中单个或多个行，点击进行标注")
        ' Same flow as SbSign_Click, but runs NoSignBaseBeam.
        ExcuteCmdManager.DoCommand(New NoSignBaseBeam(mICmd), New Object() {Me, SbNoSign})
    End Sub

#End Region



    '检查重复主筋
    Private Sub BtnFindZZ_Click(sender As Object, e As EventArgs) Handles BtnFindZZ.Click
        ' The duplicate-main-rebar check command gets only its button as an argument.
        ExcuteCmdManager.DoCommand(New CheckZZ(mICmd), New Object() {BtnFindZZ})
    End Sub

    '删除重复主筋
    Private Sub BtnDeleteZZ_Click(sender As Object, e As EventArgs) Handles BtnDeleteZZ.Click
        ' The duplicate-main-rebar delete command gets only its button as an argument, like the
        ' check.
        ExcuteCmdManager.DoCommand(New DeleteZZ(mICmd), New Object() {BtnDeleteZZ})
    End Sub

    Private Sub DrawPointSign(sourcePoint As MxDrawPoint)
        Dim p1 As New MxDrawPoint
        Dim p2 As New MxDrawPoint
        Dim p3 As New MxDrawPoint
        Dim p4 As New MxDrawPoint
        p1.x = sourcePoint.x - 50
        p1.y = sourcePoint.y - 50
        p2.x = sourcePoint.x + 50
        p2.y = sourcePoint.y + 50
        p3.x = sourcePoint.x - 50
        p3.y = sourcePoint.y + 50
        p4.x = sourcePoint.x + 50
        p4.y = sourcePoint.y - 50
        Dim line1 As MxDrawLine = GraphicConstruct.ConstructLine(p1, p2)
        Dim line2 As MxDrawLine = GraphicConstruct.ConstructLine(p3, p4)
        m_DbM.CptCadObj.DrawEntity(line1)
        m_DbM.CptCadObj.DrawEntity(line2)
    End Sub

    Private Sub BtnRefreshZz_Click(sender As Object, e As EventArgs) Handles BtnRefreshZz.Click
        ' The refresh command gets only its button as an argument.
        ExcuteCmdManager.DoCommand(New RefreshZz(mICmd), New Object() {BtnRefreshZz})
    End Sub

    Private Sub BtnRecoOriRebar_Click(sender As Object, e As EventArgs) Handles BtnRecoOriRebar.Click
        Dim recobeamBaseBeamRebar As New RecoBeamRebar
        ' The first argument is False and the current ActivityType is passed; the completion
        ' message appears once the call returns.
        recobeamBaseBeamRebar.RecoRebarByXInstanceBaseBeams(False, m_UiM.ActivityType)
        MsgBox("配筋恢复完成！", MsgBoxStyle.OkOnly, "提示")
    End Sub

    Private Sub BtnCheckRebarText_Click(sender As Object, e As EventArgs) Handles BtnCheckRebarText.Click
        ' The shared flag lets only one check form open at a time, and it is set before Show so a
        ' second click returns at once.
        If m_DbM.IsFormOpen.IsBeamRebarCheckFrmOpen Then Exit Sub
        m_DbM.IsFormOpen.IsBeamRebarCheckFrmOpen = True
        Dim baseBeamCheckFrm As New BeamRebarCheckFrm
        baseBeamCheckFrm.Show(m_UiM.MainForm)
    End Sub

    Private Sub TEBeamRebarTextHeight_LostFocus(sender As Object, e As EventArgs) Handles TEBeamRebarTextHeight.LostFocus
        If isFirst Then Exit Sub
        ' Non-numeric input is reset to 150. CInt then rounds fractional text, so 150.6 is stored
        ' as 151 and 150.5 as 150 (round-half-to-even).
        If Not IsNumeric(TEBeamRebarTextHeight.EditValue) Then
            TEBeamRebarTextHeight.EditValue = 150
        End If
        m_DbM.SystemDb.SystemConfig.RebarTextHeigh = CInt(TEBeamRebarTextHeight.EditValue)
        ' Passes the CAD object to MxDbOperation.Regon once the new height is stored in the system
        ' configuration.
        MxDbOperation.Regon(m_DbM.CptCadObj)
    End Sub

    Private Sub TEBeamRebarTextHeight_MouseClick(sender As Object, e As MouseEventArgs) Handles TEBeamRebarTextHeight.MouseClick
        ' A click only updates the guidance hint; the value is saved when the box loses focus.
        m_UiM.GuidanceTool.SetInfo("设置梁配筋文字高度，文字较大便于查看")
    End Sub

End Class
End Namespace
