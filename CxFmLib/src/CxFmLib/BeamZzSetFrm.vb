' Provides a dialog for moving BZzData entries between two lists for each beam rebar category. The
' grid lists the project's BeamZzData records. The focused record, held in mBeamZzData, supplies
' the two tree lists: TlUse is bound to its UseBZzDatas and TlDefault to its DefaultBZzDatas.
' Buttons move items between these lists through the record's Add and Remove methods, and
' RefreshData then reloads all three controls from the same list objects. Init must run before any
' button handler, since every handler dereferences mBeamZzData.
Imports AxMxDrawXLib
Imports DevExpress.XtraTreeList
Imports RenraRio.DB.AiFmDataConfig
Imports BelneVia.Command

Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList.Data
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraGrid.Views.Grid

Namespace CxFmLib
Public Class BeamZzSetFrm
    Inherits ExcuteFormCmdBase

    Private listBeamZzData As New List(Of BeamZzData) '梁钢筋类型数据
    Private mListUse As New List(Of BZzData)
    Private mListDefault As New List(Of BZzData)
    ''' <summary>
    ''' Holds the current record, shared by all handlers. After a reload, Init matches it by Name
    ''' against the fresh project list so the form edits the new object rather than the old one.
    ''' </summary>
    Private mBeamZzData As BeamZzData


    Protected Overrides Function Executing(ByVal pCadObj As AxMxDrawX, ByVal ParamArray inargs() As Object) As Boolean
        Param.StartShieldPressSameRunningExcute()
        ' Init binds the data before the form is shown, so the first paint already has a focused
        ' record and filled tree lists.
        Init()
        MyBase.Show(PubModule.m_UiM.MainForm)
        Return True
    End Function

    Public Overrides Function GetName() As String
        Return "梁钢筋类别设置"
    End Function
    Private Sub SpbRecover_Click(sender As Object, e As EventArgs) Handles SpbRecover.Click
        ' Reloads the configuration from the template XML under the system path. Init then
        ' rebinds, keeping the previously focused category if one with the same Name still exists;
        ' otherwise mBeamZzData keeps the old object.
        RenraRio.DB.AiFmDataConfig.LoadRevitXml(PubModule.m_DbM.SystemPath & "/Template/共享参数.xml", False)
        Init()
    End Sub


    Private Sub GridZzView_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridZzView.FocusedRowChanged
        ' Rebinds both tree lists to the lists owned by the newly focused record, so later moves
        ' edit that record in place.
        mBeamZzData = CType(GridZzView.GetRow(GridZzView.FocusedRowHandle), BeamZzData)
        mListUse = mBeamZzData.UseBZzDatas
        mListDefault = mBeamZzData.DefaultBZzDatas
        TlUse.DataSource = mListUse
        TlDefault.DataSource = mListDefault
    End Sub


    Private Sub Init()
        listBeamZzData = PubModule.m_DbM.ProjectDb.BeamZzDatas
        If mBeamZzData Is Nothing Then
            mBeamZzData = PubModule.m_DbM.ProjectDb.BeamZzDatas(0)
        Else
            For Each Item In listBeamZzData
                If mBeamZzData.Name = Item.Name Then
                    mBeamZzData = Item
                    Exit For
                End If
            Next
        End If
        mListUse = mBeamZzData.UseBZzDatas
        mListDefault = mBeamZzData.DefaultBZzDatas
        Me.GridZzControl.DataSource = listBeamZzData
        Me.TlUse.DataSource = mListUse
        Me.TlDefault.DataSource = mListDefault
        Me.GridZzView.RefreshData()
    End Sub

    Private Sub RefreshData()
        GridZzControl.RefreshDataSource()
        TlUse.RefreshDataSource()
        TlDefault.RefreshDataSource()

        ' RefreshDataSource reloads rows from the bound lists after in-place changes, and Refresh
        ' repaints so the red markers from the custom draw handlers are updated.
        TlUse.Refresh()
        TlDefault.Refresh()
    End Sub


    '添加
    Private Sub SpbAdd_Click(sender As Object, e As EventArgs) Handles SpbAdd.Click
        Dim listBZzDatas As New List(Of BZzData)

        ' Selected records are gathered first and moved afterwards, so the TlUse source list is
        ' not changed while its selection is being enumerated. If any selected node has no record,
        ' the handler returns before moving anything.
        For Each node As TreeListNode In TlUse.Selection
            Dim mBZzData As BZzData = TlUse.GetDataRecordByNode(node)
            If mBZzData Is Nothing Then
                Return
            End If
            listBZzDatas.Add(mBZzData)
        Next

        For Each item In listBZzDatas
            mBeamZzData.AddDefaultBZzData(item)
            mBeamZzData.RemoveUseBZzData(item)
        Next

        RefreshData()
    End Sub

    '删除
    Private Sub SpbDelete_Click(sender As Object, e As EventArgs) Handles SpbDelete.Click

        Dim listBZzDatas As New List(Of BZzData)

        ' Mirrors the add step: selected TlDefault records go back to the use list, with the same
        ' all-or-nothing check.
        For Each node As TreeListNode In TlDefault.Selection
            Dim mBZzData As BZzData = TlDefault.GetDataRecordByNode(node)
            If mBZzData Is Nothing Then
                Return
            End If
            listBZzDatas.Add(mBZzData)
        Next

        For Each item In listBZzDatas
            mBeamZzData.AddUseBZzData(item)
            mBeamZzData.RemoveDefaultBZzData(item)
        Next

        RefreshData()

    End Sub
    '全部选中
    Private Sub SpbAllSelect_Click(sender As Object, e As EventArgs) Handles SpbAllSelect.Click

        ' Each pass moves the current first item, so the loop ends only because RemoveUseBZzData
        ' shrinks UseBZzDatas; for example, three items take three passes.
        While mBeamZzData.UseBZzDatas.Count <> 0
            Dim mBZzData As BZzData = mBeamZzData.UseBZzDatas(0)
            mBeamZzData.AddDefaultBZzData(mBZzData)
            mBeamZzData.RemoveUseBZzData(mBZzData)
        End While
        RefreshData()
    End Sub
    '全部清除
    Private Sub SpbAllClear_Click(sender As Object, e As EventArgs) Handles SpbAllClear.Click

        ' Runs the same loop in the opposite direction, emptying DefaultBZzDatas into UseBZzDatas.
        While mBeamZzData.DefaultBZzDatas.Count <> 0
            Dim mBZzData As BZzData = mBeamZzData.DefaultBZzDatas(0)
            mBeamZzData.AddUseBZzData(mBZzData)
            mBeamZzData.RemoveDefaultBZzData(mBZzData)
        End While
        RefreshData()
    End Sub

    Private Sub GridZzView_CustomDrawCell(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles GridZzView.CustomDrawCell
        ' The focused row is drawn blue. Any other row whose record returns True from HaveUse gets
        ' a purple tint.
        If e.RowHandle = GridZzView.FocusedRowHandle Then
            e.Appearance.BackColor = Color.DodgerBlue
        Else
            Dim mRowBeamZzData As BeamZzData = CType(GridZzView.GetRow(e.RowHandle), BeamZzData)
            If mRowBeamZzData.HaveUse() Then
                e.Appearance.BackColor = Color.FromArgb(159, 127, 255)
            End If
        End If
    End Sub


    Private Sub TlUse_CustomDrawNodeCell(sender As Object, e As CustomDrawNodeCellEventArgs) Handles TlUse.CustomDrawNodeCell
        ' In the use list, red text marks items whose IsDefault flag is set, which are items
        ' sitting opposite their flag. Nodes without a record keep their normal drawing.
        If e.Node.Focused() Then
            e.Appearance.BackColor = Color.DodgerBlue
        Else
            Dim mAiFmDataConfigItem As BZzData = TlUse.GetDataRecordByNode(e.Node)
            If mAiFmDataConfigItem Is Nothing Then Exit Sub
            If mAiFmDataConfigItem.IsDefault Then
                e.Appearance.ForeColor = Color.Red
            End If
        End If
    End Sub

    Private Sub TlDefault_CustomDrawNodeCell(sender As Object, e As CustomDrawNodeCellEventArgs) Handles TlDefault.CustomDrawNodeCell
        If e.Node.Focused() Then
            e.Appearance.BackColor = Color.DodgerBlue
        Else
            Dim mAiFmDataConfigItem As BZzData = TlDefault.GetDataRecordByNode(e.Node)
            If mAiFmDataConfigItem Is Nothing Then Exit Sub
            ' Red here marks items not flagged IsDefault, the inverse of the TlUse rule.
            If mAiFmDataConfigItem.IsDefault = False Then
                e.Appearance.ForeColor = Color.Red
            End If
        End If
    End Sub

End Class
End Namespace
