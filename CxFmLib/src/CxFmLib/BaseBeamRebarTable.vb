' Shows the per-span rebar data of one base beam in a DevExpress banded grid and lets the user
' edit cells, copy or clear a whole column, pick values, or apply the beam's settings to
' same-named beams. Each row is a BDSpanRebarData item flagged isBaseBeam or not. That flag,
' together with whether the span has start and end supports, decides which columns can be edited,
' copied or picked. After a column operation or a cell edit, and only when mXInstanceBaseBeam is
' set, the code calls AsserMe on the instance, updates the CAD display, refreshes lookup
' attributes and raises RebarTableValueChanged, always in that order.
Imports BelneVia
Imports BelneVia.Command
Imports RenraRio
Imports RenraRio.CxEvent
Imports RenraRio.XDbInstance
Imports RenraRio.XDbSymble
Imports CxFmLib.CustomRebarFun
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base

Namespace CxFmLib
Partial Public Class BaseBeamRebarTable
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents SbPick As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' Every handler reads FocusedColumn.FieldName from this view and compares it with
    ''' BDSpanRebarData member names (for example "mLeftRebar") to choose which member to read, copy
    ''' or clear.
    ''' </summary>
    Friend WithEvents BandedGridView1 As DevExpress.XtraGrid.Views.BandedGrid.BandedGridView

    ''' <summary>
    ''' The beam instance the table belongs to; when Nothing, column operations still change the
    ''' rows but no instance update, display refresh or change event happens.
    ''' </summary>
    Private mXInstanceBaseBeam As XDbInstance.XInstanceBaseBeam

    ''' <summary>
    ''' The rows that the column copy and clear handlers loop over.
    ''' </summary>
    Private listBDSpanRebarData As List(Of BDSpanRebarData)

    ''' <summary>
    ''' 命令接口
    ''' </summary>
    ''' <remarks></remarks>
    Private mICmd As BelneVia.Command.IExcuteCommand


#Region "参数应用"
    ''' <summary>
    ''' Copies the focused cell's value to the same member of every non-base-beam row. For example,
    ''' with mLeftRebar focused on a span row holding X, every span row gets X and base-beam rows
    ''' are untouched. If the focused row is a base-beam row, or the column is not listed, nothing
    ''' is copied, but the refresh and event below still run.
    ''' </summary>
    Private Sub SbApplicationColumn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SbApplicationColumn.Click
        Dim txt As String = BandedGridView1.FocusedColumn.FieldName
        Dim row = BandedGridView1.GetRow(BandedGridView1.FocusedRowHandle)
        If row Is Nothing Then
            Return
        End If
        Dim data As BDSpanRebarData = row
        If data Is Nothing Then
            Return
        End If
        If txt = "mStarDeviation" Then
            '上起始偏移
            If Not data.isBaseBeam Then
                For Each item In Me.listBDSpanRebarData
                    If Not item.isBaseBeam Then
                        item.mStarDeviation = data.mStarDeviation
                    End If
                Next
            End If
        ElseIf txt = "mEndDeviation" Then
            '上终止偏移
            If Not data.isBaseBeam Then
                For Each item In Me.listBDSpanRebarData
                    If Not item.isBaseBeam Then
                        item.mEndDeviation = data.mEndDeviation
                    End If
                Next
            End If
        ElseIf txt = "mSection" Then
            '梁截面信息
            If Not data.isBaseBeam Then
                For Each item In Me.listBDSpanRebarData
                    If Not item.isBaseBeam Then
                        item.mSection = data.mSection
                    End If
                Next
            End If
        ElseIf txt = "mDisToCenter" Then
            '上距跨中
            If Not data.isBaseBeam Then
                For Each item In Me.listBDSpanRebarData
                    If Not item.isBaseBeam Then
                        item.mDisToCenter = data.mDisToCenter
                    End If
                Next
            End If
        ElseIf txt = "mLeftRebar" Then
            '上左端钢筋
            If Not data.isBaseBeam Then
                For Each item In Me.listBDSpanRebarData
                    If Not item.isBaseBeam Then
                        item.mLeftRebar = data.mLeftRebar
                    End If
                Next
            End If
        ElseIf txt = "mCenterRebar" Then
            '上跨中钢筋
            If Not data.isBaseBeam Then
                For Each item In Me.listBDSpanRebarData
                    If Not item.isBaseBeam Then
                        item.mCenterRebar = data.mCenterRebar
                    End If
                Next
            End If
        ElseIf txt = "mRightRebar" Then
            '上右端钢筋
            If Not data.isBaseBeam Then
                For Each item In Me.listBDSpanRebarData
                    If Not item.isBaseBeam Then
                        item.mRightRebar = data.mRightRebar
                    End If
                Next
            End If
        ElseIf txt = "mDownRebar" Then
            '下钢筋
            If Not data.isBaseBeam Then
                For Each item In Me.listBDSpanRebarData
                    If Not item.isBaseBeam Then
                        item.mDownRebar = data.mDownRebar
                    End If
                Next
            End If
        ElseIf txt = "mSideRebar" Then
            '侧面钢筋
            If Not data.isBaseBeam Then
                For Each item In Me.listBDSpanRebarData
                    If Not item.isBaseBeam Then
                        item.mSideRebar = data.mSideRebar
                    End If
                Next
            End If
        ElseIf txt = "mBrace" Then
            '拉筋
            If Not data.isBaseBeam Then
                For Each item In Me.listBDSpanRebarData
                    If Not item.isBaseBeam Then
                        item.mBrace = data.mBrace
                    End If
                Next
            End If
        ElseIf txt = "mHooppj" Then
            '箍筋肢数
            If Not data.isBaseBeam Then
                For Each item In Me.listBDSpanRebarData
                    If Not item.isBaseBeam Then
                        item.mHooppj = data.mHooppj
                    End If
                Next
            End If
        ElseIf txt = "mStirrupsNum" Then
            '箍筋根数
            If Not data.isBaseBeam Then
                For Each item In Me.listBDSpanRebarData
                    If Not item.isBaseBeam Then
                        item.mStirrupsNum = data.mStirrupsNum
                    End If
                Next
            End If
        End If

        ' The loops assign row members directly rather than through the grid, so the view must be
        ' told to redraw.
        BandedGridView1.RefreshData()
        If mXInstanceBaseBeam Is Nothing = False Then
            mXInstanceBaseBeam.AsserMe()
            m_DbM.CptCadObj.UpdateDisplay()
            DbUpdateUtil.RefreshLookUpAttr()
            m_DbM.RaiseRebarTableValueChanged(Me, New RebarTableValueChangedArgs())
        End If
    End Sub

    ''' <summary>
    ''' Clears the focused column without looking at the focused row. mJzUp is blanked only on
    ''' base-beam rows, the five rebar columns only on span rows, and mBrace and mHooppj on every
    ''' row. Any other column changes nothing, but the grid refresh and instance update still run.
    ''' </summary>
    Private Sub SbDeleteColumn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SbDeleteColumn.Click
        Dim txt As String = BandedGridView1.FocusedColumn.FieldName
        If txt = "mJzUp" Then
            '上"上部非贯通筋，上筋
            For Each item In Me.listBDSpanRebarData
                If item.isBaseBeam Then
                    item.mJzUp = ""
                End If
            Next
        ElseIf txt = "mLeftRebar" Then
            '上左端钢筋
            For Each item In Me.listBDSpanRebarData
                If item.isBaseBeam = False Then
                    item.mLeftRebar = ""
                End If
            Next
        ElseIf txt = "mCenterRebar" Then
            '上跨中钢筋
            For Each item In Me.listBDSpanRebarData
                If item.isBaseBeam = False Then
                    item.mCenterRebar = ""
                End If
            Next
        ElseIf txt = "mRightRebar" Then
            '上右端钢筋
            For Each item In Me.listBDSpanRebarData
                If item.isBaseBeam = False Then
                    item.mRightRebar = ""
                End If
            Next
        ElseIf txt = "mDownRebar" Then
            '下钢筋
            For Each item In Me.listBDSpanRebarData
                If item.isBaseBeam = False Then
                    item.mDownRebar = ""
                End If
            Next
        ElseIf txt = "mSideRebar" Then
            '侧面钢筋
            For Each item In Me.listBDSpanRebarData
                If item.isBaseBeam = False Then
                    item.mSideRebar = ""
                End If
            Next
        ElseIf txt = "mBrace" Then
            '拉筋
            For Each item In Me.listBDSpanRebarData
                item.mBrace = ""
            Next
        ElseIf txt = "mHooppj" Then
            '箍筋肢数
            For Each item In Me.listBDSpanRebarData
                item.mHooppj = ""
            Next
        End If
        BandedGridView1.RefreshData()
        ' Same post-change sequence as the copy handler: assert the instance first, then refresh
        ' the display and lookups, then notify listeners.
        If mXInstanceBaseBeam Is Nothing = False Then
            mXInstanceBaseBeam.AsserMe()
            m_DbM.CptCadObj.UpdateDisplay()
            DbUpdateUtil.RefreshLookUpAttr()
            m_DbM.RaiseRebarTableValueChanged(Me, New RebarTableValueChangedArgs())
        End If
    End Sub

    ''' <summary>
    ''' Collects instances of the same component type on the active floor, keeps the ones matching
    ''' this beam, and applies this beam's data to them. Returns early without applying when nothing
    ''' matches.
    ''' </summary>
    Private Sub SbApplicationSameName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SbApplicationSameName.Click
        If mXInstanceBaseBeam Is Nothing = False Then
            Dim listXinstance = m_DbM.MxDraw.GetXInstace(mXInstanceBaseBeam.ComponentType, m_UiM.ActivityFloor)
            Dim listXinstanceBase = AnalysisSameXInstanceBase(listXinstance)
            If listXinstanceBase.Count = 0 Then
                Return
            End If
            ApplicationSameXInstanceBaseBeam(mXInstanceBaseBeam, listXinstanceBase, True)
            BandedGridView1.RefreshData()
        End If
    End Sub

    ''分析相同类型的构件
    Public Function AnalysisSameXInstanceBase(ByVal listXInstanceBase As List(Of XInstance)) As List(Of XInstanceBaseBeam)
        Dim result As New List(Of XInstanceBaseBeam)
        If mXInstanceBaseBeam Is Nothing = True Then
            Return result
        End If
        Dim tXSymbleBaseBeam As XSymbleBaseBeam = mXInstanceBaseBeam.GetXSymble()
        If tXSymbleBaseBeam.GetSpanNum <> mXInstanceBaseBeam.SpanCount Then
            Return result
        End If
        ' The typed loop variable converts each XInstance to XInstanceBaseBeam, so an element of
        ' another type raises InvalidCastException.
        For Each tItem As XInstanceBaseBeam In listXInstanceBase
            ' The empty branch simply skips candidates whose span count differs.
            If mXInstanceBaseBeam.SpanCount <> tItem.SpanCount Then
            ElseIf mXInstanceBaseBeam.FullName = tItem.FullName Then
                result.Add(tItem)
            End If
        Next
        Return result
    End Function

#End Region

#Region "拾取"
    ''' <summary>
    ''' 拾取数值
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub SbPick_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SbPick.Click
        ' bPick set to True means the focused column does NOT accept picking. The rules match the
        ' ShowingEditor handler exactly, so any column locked for in-cell editing is also refused
        ' for picking.
        Dim txt As String = BandedGridView1.FocusedColumn.FieldName

        '判断是否需要拾取
        Dim bPick As Boolean = False
        ' The two bar columns are refused on every row, before the row is examined.
        If txt = "mBegBar" Or txt = "mEndBar" Then
            bPick = True
        End If
        Dim row = BandedGridView1.GetRow(BandedGridView1.FocusedRowHandle)
        Dim data As BDSpanRebarData = row
        If data Is Nothing Then
            Return
        End If
        If data.isBaseBeam Then
            If txt = "mDisToCenter" Then
                bPick = True
            ElseIf txt = "mLeftRebar" Then
                bPick = True
            ElseIf txt = "mCenterRebar" Then
                bPick = True
            ElseIf txt = "mRightRebar" Then
                bPick = True
            ElseIf txt = "mDownRebar" Then
                bPick = True
            ElseIf txt = "mSideRebar" Then
                bPick = True
            End If
        Else
            ' A span with no start support has no left end to pick a rebar for; the same applies
            ' to the right end when there is no end support. Example: empty StartSupportHandle
            ' with mLeftRebar focused refuses the pick.
            If data.mSpan.StartSupportHandle = "" Then
                If txt = "mLeftRebar" Then
                    bPick = True
                End If
            End If
            If data.mSpan.EndSupportHandle = "" Then
                If txt = "mRightRebar" Then
                    bPick = True
                End If
            End If
            ' On span rows, the beam-level columns are refused.
            If txt = "mJzUp" Then
                bPick = True
            ElseIf txt = "mStarDeviation" Then
                bPick = True
            ElseIf txt = "mEndDeviation" Then
                bPick = True
            End If
        End If
        If bPick = True Then
            MsgBox("当前选择项不需要拾取！", MsgBoxStyle.OkOnly, PubModule.g_strPromptTitle)
            Return
        End If
        ' Only reached for pickable columns; runs the pick command through ExcuteCmdManager with
        ' this control and the pick button.
        ExcuteCmdManager.DoCommand(New PickUpClass(mICmd), Me, Me.SbPick)
    End Sub

#End Region


#Region "表格编辑事件"

    ''' <summary>
    ''' 显示编辑框
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub BandedGridView1_ShowingEditor(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles BandedGridView1.ShowingEditor
        ' Setting e.Cancel stops the in-cell editor from opening. mBegBar and mEndBar are
        ' read-only on every row. On base-beam rows, the six span-level columns are locked. On
        ' span rows, mJzUp and both deviations are locked, as are the left or right rebar when the
        ' matching support handle is empty.
        Dim txt As String = BandedGridView1.FocusedColumn.FieldName
        If txt = "mBegBar" Or txt = "mEndBar" Then '非编辑列
            e.Cancel = True
            Return
        End If
        Dim row = BandedGridView1.GetRow(BandedGridView1.FocusedRowHandle)
        ' With no focused row, the editor opens normally.
        If row Is Nothing Then
            Return
        End If
        Dim data As BDSpanRebarData = row
        If data Is Nothing Then
            Return
        End If
        If data.isBaseBeam Then
            If txt = "mDisToCenter" Then
                e.Cancel = True
            ElseIf txt = "mLeftRebar" Then
                e.Cancel = True
            ElseIf txt = "mCenterRebar" Then
                e.Cancel = True
            ElseIf txt = "mRightRebar" Then
                e.Cancel = True
            ElseIf txt = "mDownRebar" Then
                e.Cancel = True
            ElseIf txt = "mSideRebar" Then
                e.Cancel = True
            End If
        Else
            If data.mSpan.StartSupportHandle = "" Then
                If txt = "mLeftRebar" Then
                    e.Cancel = True
                End If
            End If

            If data.mSpan.EndSupportHandle = "" Then
                If txt = "mRightRebar" Then
                    e.Cancel = True
                End If
            End If
            If txt = "mJzUp" Then
                e.Cancel = True
            ElseIf txt = "mStarDeviation" Then
                e.Cancel = True
            ElseIf txt = "mEndDeviation" Then
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' 表格编辑改变事件
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub BandedGridView1_CellValueChanged(ByVal sender As Object, ByVal e As CellValueChangedEventArgs) Handles BandedGridView1.CellValueChanged
        ' Posts any value still in the active editor to the row object before the instance is
        ' asserted, so AsserMe sees the edited value.
        BandedGridView1.PostEditor()
        If mXInstanceBaseBeam Is Nothing = False Then
            mXInstanceBaseBeam.AsserMe()
            m_DbM.CptCadObj.UpdateDisplay()
            DbUpdateUtil.RefreshLookUpAttr()
            m_DbM.RaiseRebarTableValueChanged(Me, New RebarTableValueChangedArgs())
        End If
    End Sub

    ''' <summary>
    ''' Commits a typed but unposted value when the grid loses focus, for example when the user
    ''' clicks one of the buttons whose handlers read the rows.
    ''' </summary>
    Private Sub BandedGridView1_LostFocus(sender As Object, e As EventArgs) Handles BandedGridView1.LostFocus
        BandedGridView1.PostEditor()
    End Sub

#End Region

End Class
End Namespace
