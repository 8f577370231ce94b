' Written for 008: the two panels LayerVisibleControl hosts ("构件显隐" and the base drawings), and
' their Shared RefreshLock that EditBoard calls to lock them while a board is edited.
Imports RaldaZa.MxBase.Layer

Namespace CxFmLib

    ''' <summary>Shows or hides the active floor's components, one line per component type.</summary>
    Public Class ComponentVisibleControl
        Inherits UserControl

        Private Shared mInstance As ComponentVisibleControl
        Private ReadOnly mList As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
        Private ReadOnly mTypes As String() = {
            BelneVia.ComponentNameType.ColunmType, BelneVia.ComponentNameType.BeamType, BelneVia.ComponentNameType.CorewallType,
            BelneVia.ComponentNameType.BrickwallType, BelneVia.ComponentNameType.WallholeType, BelneVia.ComponentNameType.BoardType,
            BelneVia.ComponentNameType.DljcType, BelneVia.ComponentNameType.JclType, BelneVia.ComponentNameType.RaftFoundationBoardType}
        Private mFilling As Boolean

        Public Sub New()
            Controls.Add(mList)
            mInstance = Me
            AddHandler mList.ItemCheck, AddressOf List_ItemCheck
            AddHandler Me.Load, Sub() Fill()
        End Sub

        ''' <summary>enabled False locks the panel (while a board is edited); True frees it and reads the layers again.</summary>
        Public Shared Sub RefreshLock(enabled As Boolean)
            If mInstance Is Nothing OrElse mInstance.IsDisposed Then Return
            mInstance.Enabled = enabled
            If enabled Then mInstance.Fill()
        End Sub

        Private Function LayerOf(type As String) As String
            Return RenraRio.XDbSymble.DxConst.xInstanceLay & m_UiM.ActivityFloor & type
        End Function

        Private Sub Fill()
            mFilling = True
            mList.Items.Clear()
            For Each t In mTypes
                Dim layer As String = LayerOf(t)
                Dim visible As Boolean = Not LayerOperate.IsHaveLayer(m_DbM.CptCadObj, layer) OrElse LayerOperate.IsLayerVisible(m_DbM.CptCadObj, layer)
                mList.Items.Add(t, visible)
            Next
            mFilling = False
        End Sub

        Private Sub List_ItemCheck(sender As Object, e As ItemCheckEventArgs)
            If mFilling Then Return
            LayerOperate.SetLayerVisible(m_DbM.CptCadObj, LayerOf(mTypes(e.Index)), e.NewValue = CheckState.Checked)
            m_DbM.CptCadObj.UpdateDisplay()
        End Sub
    End Class

    ''' <summary>Shows or hides the imported drawings (base graphics) of the active floor, one line per drawing region.</summary>
    Public Class BaseGraphyVisibleControl
        Inherits UserControl

        Private Shared mInstance As BaseGraphyVisibleControl
        Private ReadOnly mList As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
        Private mRegions As New List(Of RenraRio.DrawingRegion)
        Private mFilling As Boolean

        Public Sub New()
            Controls.Add(mList)
            mInstance = Me
            AddHandler mList.ItemCheck, AddressOf List_ItemCheck
            AddHandler Me.Load, Sub() Fill()
        End Sub

        ''' <summary>enabled False locks the panel (while a board is edited); True frees it and reads the regions again.</summary>
        Public Shared Sub RefreshLock(enabled As Boolean)
            If mInstance Is Nothing OrElse mInstance.IsDisposed Then Return
            mInstance.Enabled = enabled
            If enabled Then mInstance.Fill()
        End Sub

        Private Sub Fill()
            mFilling = True
            mList.Items.Clear()
            Dim manager As New RenraRio.LayerManager(m_DbM.CptCadObj)
            mRegions = New List(Of RenraRio.DrawingRegion)
            For Each isShow In {True, False}
                For Each isLocked In {False, True}
                    For Each dr In manager.GetCurrentFloorBaseLayer(isShow, isLocked)
                        mRegions.Add(dr)
                        mList.Items.Add(dr.Name, isShow)
                    Next
                Next
            Next
            mFilling = False
        End Sub

        Private Sub List_ItemCheck(sender As Object, e As ItemCheckEventArgs)
            If mFilling Then Return
            Dim manager As New RenraRio.LayerManager(m_DbM.CptCadObj)
            manager.SetLayerVisible(mRegions(e.Index), e.NewValue = CheckState.Checked)
            m_DbM.CptCadObj.UpdateDisplay()
        End Sub
    End Class

End Namespace
