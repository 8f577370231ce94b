' Written for 008: the rebar check window the beam rebar table opens (配筋文字检查). It lists the
' active floor's beams whose rebar is not complete, and follows the table's and the edit form's
' changes (RebarTableValueChanged, PickBeamRebar). Closing clears IsFormOpen.IsBeamRebarCheckFrmOpen,
' which the table set on opening.
Imports RenraRio.XDbInstance

Namespace CxFmLib
    Public Class BeamRebarCheckFrm
        Inherits Form

        Private ReadOnly mGrid As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .MultiSelect = False}
        Private ReadOnly mBeams As New List(Of XInstanceBaseBeam)

        Public Sub New()
            Me.Text = "配筋文字检查"
            Me.Size = New Size(420, 360)
            Me.StartPosition = FormStartPosition.CenterParent
            mGrid.Columns.Add("名称", 120)
            mGrid.Columns.Add("问题", 260)
            Controls.Add(mGrid)
            AddHandler mGrid.DoubleClick, AddressOf Grid_DoubleClick
            AddHandler m_DbM.PickBeamRebar, AddressOf BeamRebarPicked
            AddHandler m_DbM.RebarTableValueChanged, AddressOf RebarTableChanged
            AddHandler m_DbM.RebarEditFormValueChanged, AddressOf RebarEditChanged
            RefreshCheck()
        End Sub

        Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
            RemoveHandler m_DbM.PickBeamRebar, AddressOf BeamRebarPicked
            RemoveHandler m_DbM.RebarTableValueChanged, AddressOf RebarTableChanged
            RemoveHandler m_DbM.RebarEditFormValueChanged, AddressOf RebarEditChanged
            m_DbM.IsFormOpen.IsBeamRebarCheckFrmOpen = False
            MyBase.OnFormClosed(e)
        End Sub

        Private Sub BeamRebarPicked(sender As Object, e As RenraRio.CxEvent.PickBeamRebarArgs)
            RefreshCheck()
        End Sub

        Private Sub RebarTableChanged(sender As Object, e As RenraRio.CxEvent.RebarTableValueChangedArgs)
            RefreshCheck()
        End Sub

        Private Sub RebarEditChanged(sender As Object, e As RenraRio.CxEvent.RebarEditFormValueChangedArgs)
            RefreshCheck()
        End Sub

        ''' <summary>The problems of one beam; empty when its rebar is complete.</summary>
        Public Shared Function CheckBeam(beam As XInstanceBaseBeam) As List(Of String)
            Dim problems As New List(Of String)
            If String.IsNullOrEmpty(beam.JzUp) Then problems.Add("上部通长筋缺失")
            If String.IsNullOrEmpty(beam.JzDown) Then
                For Each span As XInstanceBaseBeamSpan In beam.GetSpans()
                    If String.IsNullOrEmpty(span.Bottomsteel) Then problems.Add("第" & span.spanNum & "跨下部筋缺失")
                Next
            End If
            If String.IsNullOrEmpty(beam.Hooppj) Then
                For Each span As XInstanceBaseBeamSpan In beam.GetSpans()
                    If String.IsNullOrEmpty(span.Hooppj) Then problems.Add("第" & span.spanNum & "跨箍筋缺失")
                Next
            End If
            Return problems
        End Function

        ''' <summary>Lists the active type's beams on the active floor that have problems.</summary>
        Public Sub RefreshCheck()
            mGrid.Items.Clear()
            mBeams.Clear()
            For Each ins In m_DbM.MxDraw.GetXInstace(m_UiM.ActivityType, m_UiM.ActivityFloor)
                Dim beam = TryCast(ins, XInstanceBaseBeam)
                If beam Is Nothing Then Continue For
                Dim problems = CheckBeam(beam)
                If problems.Count = 0 Then Continue For
                mBeams.Add(beam)
                mGrid.Items.Add(New ListViewItem(New String() {beam.Name, String.Join("，", problems)}))
            Next
        End Sub

        ''' <summary>Zooms the drawing to the chosen beam.</summary>
        Private Sub Grid_DoubleClick(sender As Object, e As EventArgs)
            If mGrid.SelectedIndices.Count = 0 Then Return
            Dim beam = mBeams(mGrid.SelectedIndices(0))
            Dim pts = beam.GetGeometry().GetBoundingBox2()
            m_DbM.CptCadObj.ZoomWindow(pts.Item(0).x, pts.Item(0).y, pts.Item(1).x, pts.Item(1).y)
            m_DbM.CptCadObj.UpdateDisplay()
        End Sub
    End Class
End Namespace
