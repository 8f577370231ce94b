' Shows board rebar instances in a grid so their remarks can be viewed and edited, and so each one
' can be found in the drawing. InitData fills the grid with ChangeData wrappers, taken either from
' a given list or from four board rebar component types on the active floor. Double-clicking a row
' selects that rebar's entity and zooms the CAD view onto it. Editing the remark cell runs the
' BoardRebarBz setter, which moves the instance to a symbol with the rewritten full name, and the
' grid then refreshes. The shared isOpen flag and the guidance text are set on load and reset on
' close.
Imports RenraRio.XDbInstance
Imports BelneVia.Geometry
Imports RenraRio
Imports FenreNexCommon.TreeList
Imports DevExpress.XtraTreeList
Imports DevExpress.Data
Namespace CxFmLib
Public Class FrmBoardRebarData
    ''' <summary>
    ''' Object id of an entity to un-highlight when the form closes; zero means there is nothing to
    ''' clear.
    ''' </summary>
    Public currId As Long = 0

    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        Me.Close()
    End Sub
    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles SimpleButton2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shared across all instances, so it is True from Load until FormClosed of whichever form last
    ''' ran them.
    ''' </summary>
    Public Shared isOpen As Boolean = False
    Private Sub FrmBoardRebarData_Load(sender As Object, e As EventArgs) Handles Me.Load
        m_UiM.GuidanceTool.SetInfo("楼板钢筋")
        isOpen = True
    End Sub

    ''' <summary>
    ''' When isReco is True, only the passed list is shown and the active floor is not queried.
    ''' </summary>
    Public Sub InitData(listBoardRebar As List(Of XInstanceBoardRebar), isReco As Boolean)
        Dim listChangeData As New List(Of ChangeData)
        Dim listInstance As New List(Of XInstance)
        If isReco = True Then
            listInstance.AddRange(listBoardRebar)
        Else
            listInstance.AddRange(m_DbM.MxDraw.GetXInstace(FloorComponentTypeEnum.LBSGJ, m_UiM.ActivityFloor))
            listInstance.AddRange(m_DbM.MxDraw.GetXInstace(FloorComponentTypeEnum.DMSGJ, m_UiM.ActivityFloor))
            listInstance.AddRange(m_DbM.MxDraw.GetXInstace(FloorComponentTypeEnum.XMSGJ, m_UiM.ActivityFloor))
            listInstance.AddRange(m_DbM.MxDraw.GetXInstace(FloorComponentTypeEnum.BOARDPG, m_UiM.ActivityFloor))
        End If
        ' The loop variable is typed XInstanceBoardRebar, so every collected instance must be of
        ' that type or the cast fails.
        For Each boardRebar As XInstanceBoardRebar In listInstance
            Dim changeData As New ChangeData
            changeData.pBoardRebar = boardRebar
            listChangeData.Add(changeData)
        Next
        ' The grid reads the ChangeData properties; only BoardRebarBz has a setter, so it is the
        ' only value that can be written back.
        Me.GridControl1.DataSource = listChangeData
    End Sub

    Private Sub FrmBoardRebarData_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If currId <> 0 Then
            Dim currEntity As Object = m_DbM.CptCadObj.ObjectIdToObject(currId)
            CType(currEntity, MxDrawXLib.MxDrawEntity).Highlight(False)
            m_DbM.CptCadObj.UpdateDisplay()
        End If
        m_UiM.GuidanceTool.SetInfo("选择")
        isOpen = False
    End Sub

    Private Sub GridControl1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles GridControl1.MouseDoubleClick
        If e.Button <> MouseButtons.Left Then
            Return
        End If
        Dim pos As Point = New Point(e.X, e.Y)
        Dim hitInfo As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = GridView1.CalcHitInfo(pos)
        If hitInfo.Column Is Nothing Then
            Return
        End If
        ' A hit on a header or blank area gives a row handle with no row, so GetRow returns
        ' Nothing and the handler exits.
        Dim chageData As ChangeData = GridView1.GetRow(hitInfo.RowHandle)
        If chageData Is Nothing Then
            Return
        End If
        m_DbM.CptCadObj.MakeCurrentOcx()
        m_DbM.CptCadObj.ClearCurrentSelect()
        Dim pHatch = chageData.pBoardRebar.GetEntity
        If pHatch IsNot Nothing Then
            ' The entity's layer category is updated first so the entity is visible before it is
            ' selected and zoomed to.
            DbUpdateUtil.UpdateFloorCategory(pHatch.Layer, True)
            m_DbM.CptCadObj.AddCurrentSelect(pHatch.ObjectID, True, True)
            Dim listEntity As New List(Of MxDrawXLib.MxDrawEntity)
            listEntity.Add(pHatch)
            ' The extents give min and max corners, which are enlarged by ScaleBoudingBox before
            ' ZoomWindow frames them.
            Dim extentObj = FMMath.GetMaxBoundingBox(listEntity)
            Dim minPt = extentObj.Item(0)
            Dim maxPt = extentObj.Item(1)
            RaldaZa.MxBase.MxMath.GeometryMath.ScaleBoudingBox(minPt, maxPt, 1000)
            m_DbM.CptCadObj.ZoomWindow(minPt.x, minPt.y, maxPt.x, maxPt.y)
            m_DbM.CptCadObj.UpdateDisplay()
        End If
    End Sub

    Private Sub GridView1_CustomDrawRowIndicator(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowIndicatorCustomDrawEventArgs) Handles GridView1.CustomDrawRowIndicator
        If e.RowHandle >= 0 AndAlso e.Info.IsRowIndicator Then
            ' Row handle 0 shows "1", handle 1 shows "2"; negative handles, such as group rows,
            ' get no number.
            e.Info.DisplayText = (e.RowHandle + 1).ToString
        Else
            e.Info.DisplayText = ""
        End If
    End Sub

    Private Sub GridView1_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles GridView1.CellValueChanged
        ' A remark edit can swap the underlying symbol, so the data source is refreshed to
        ' redisplay name and type from the new symbol.
        Me.GridControl1.RefreshDataSource()
    End Sub
    Private Class ChangeData
        Public pBoardRebar As XInstanceBoardRebar
        Public ReadOnly Property BoardRebarName As String
            Get
                Return pBoardRebar.Name
            End Get
        End Property
        Public Property BoardRebarBz As String
            Get
                Return pBoardRebar.bjBz
            End Get
            Set(value As String)
                ' An unchanged value returns early, so no symbol is looked up or copied.
                If value = pBoardRebar.bjBz Then
                    Return
                End If
                Dim xSymbleOld = pBoardRebar.GetXSymble
                Dim fullName = xSymbleOld.FullName
                ' Only the last occurrence of the old remark in the full name is swapped (an empty
                ' old remark is appended to), so changing remark "A" to "B" turns "X-A" into "X-B".
                Dim oldBz = pBoardRebar.bjBz
                Dim newFullName = fullName
                If String.IsNullOrEmpty(oldBz) Then
                    newFullName = fullName & value
                Else
                    Dim idx = fullName.LastIndexOf(oldBz, StringComparison.Ordinal)
                    If idx >= 0 Then
                        newFullName = fullName.Remove(idx, oldBz.Length).Insert(idx, If(value, ""))
                    End If
                End If
                Dim xSymbleNew As RenraRio.XDbSymble.XSymble = Nothing
                ' Candidates are limited to symbols of the old symbol's component type and floor,
                ' so an existing symbol with the new full name is reused instead of duplicated.
                Dim listXsymble = m_DbM.MxDraw.GetXSymbleOfType(xSymbleOld.ComponentType, xSymbleOld.FloorId)
                For Each pXsymble In listXsymble
                    If pXsymble.FullName = newFullName Then
                        xSymbleNew = pXsymble
                        Exit For
                    End If
                Next
                If xSymbleNew Is Nothing Then
                    ' When no symbol matches, a copy of the old symbol is made with the new
                    ' remark.
                    xSymbleNew = m_DbM.MxDraw.CopyByXSymbleBoardRebar(xSymbleOld, True, value)
                End If
                pBoardRebar.ChangeXSymble(xSymbleNew)
                '清空所有错误
                If RenraRio.DB.CptErrorTypeUtil.HasError(pBoardRebar.GetEntity()) Then
                    RenraRio.DB.CptErrorTypeUtil.ClearAllError(pBoardRebar.GetEntity())
                End If
                ' The instance is refreshed and the display redrawn so the drawing shows the new
                ' symbol at once.
                pBoardRebar.Refresh(False)
                m_DbM.CptCadObj.UpdateDisplay()
            End Set
        End Property
        Public ReadOnly Property BoardRebarType As String
            Get
                Return pBoardRebar.ComponentType
            End Get
        End Property
    End Class
End Class
End Namespace
