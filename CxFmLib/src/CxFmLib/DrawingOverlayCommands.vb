' Written for 008: the two overlay commands the program starts (011's overlay view, and 003's
' FunctionExtension.ExecuteDrawingOverlay by type name). Their work is DrawingOverlay.DrawingOverlayByInfo.
Imports AxMxDrawXLib
Imports BelneVia.Command
Imports BelneVia.Execute

Namespace CxFmLib

    ''' <summary>The drawings the overlay works on, and where it draws them.</summary>
    Friend NotInheritable Class DrawingOverlayRun

        ''' <summary>
        ''' The arguments are the view to draw in (011) or a DrawingOverlayParam (003); with no view
        ''' the model view is the target.
        ''' </summary>
        Public Shared Sub ReadArgs(inargs() As Object, ByRef target As AxMxDrawX, ByRef param As DrawingOverlayParam)
            target = Nothing
            param = Nothing
            If inargs Is Nothing Then Return
            For Each arg In inargs
                If TypeOf arg Is AxMxDrawX Then target = CType(arg, AxMxDrawX)
                If TypeOf arg Is DrawingOverlayParam Then param = CType(arg, DrawingOverlayParam)
            Next
            If target Is Nothing Then target = m_DbM.CptCadObj
        End Sub

        ''' <summary>Every sheet that names a floor and a component type.</summary>
        Public Shared Function AllDrawings() As List(Of RenraRio.DrawingInformation)
            Dim list As New List(Of RenraRio.DrawingInformation)
            For Each border In m_DbM.ProjectDb.GetAllBorder()
                Dim info = RenraRio.DrawingInformation.Create(border)
                If info IsNot Nothing Then list.Add(info)
            Next
            Return list
        End Function

        ''' <summary>
        ''' Where the target has no axis grid yet (or the caller asks for it), the first sheet that
        ''' carries the axis grid becomes the reference the others are aligned to.
        ''' </summary>
        Public Shared Sub MarkAxisReference(list As List(Of RenraRio.DrawingInformation), target As AxMxDrawX, param As DrawingOverlayParam)
            Dim wanted As Boolean = (param IsNot Nothing AndAlso param.IsShowAxisReferce) OrElse RenraRio.AxisManager.CreateAxisManager(target).IsNull
            If Not wanted Then Return
            For Each info In list
                If info.ComponentType.Contains(BelneVia.CommonDef.Axis) Then
                    info.IsAxisRefer = True
                    Return
                End If
            Next
        End Sub

        Public Shared Function Overlay(list As List(Of RenraRio.DrawingInformation), target As AxMxDrawX, param As DrawingOverlayParam) As Boolean
            If list.Count = 0 Then Return False
            MarkAxisReference(list, target, param)
            DevControlEx.SingleProgress.Start(m_UiM.MainForm)
            Try
                Dim runner As New DrawingOverlay(target)
                runner.DrawingOverlayByInfo(list)
            Finally
                DevControlEx.SingleProgress.Close()
            End Try
            If param IsNot Nothing Then param.ReturnIsOk = True
            Return True
        End Function
    End Class

    ''' <summary>Overlays every sheet of the project on the target view.</summary>
    Public Class DrawingOverlayFormAll
        Inherits ExcuteSingleFuctionBase

        Protected Overrides Function Executing(pCadObj As AxMxDrawX, ParamArray inargs() As Object) As Boolean
            Dim target As AxMxDrawX = Nothing
            Dim param As DrawingOverlayParam = Nothing
            DrawingOverlayRun.ReadArgs(inargs, target, param)
            Return DrawingOverlayRun.Overlay(DrawingOverlayRun.AllDrawings(), target, param)
        End Function

        Public Overrides Function GetName() As String
            Return "DrawingOverlayFormAll"
        End Function
    End Class

    ''' <summary>Lists the sheets; the ticked ones are overlaid on the target view.</summary>
    Public Class DrawingOverlayFormSelect
        Inherits ExcuteFormCmdBase

        Private ReadOnly mList As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
        Private ReadOnly mOk As New Button With {.Text = "确定", .Dock = DockStyle.Right}
        Private ReadOnly mCancel As New Button With {.Text = "取消", .Dock = DockStyle.Right}
        Private mDrawings As List(Of RenraRio.DrawingInformation)
        Private mTarget As AxMxDrawX
        Private mParam As DrawingOverlayParam

        Public Sub New()
            Dim bottom As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
            bottom.Controls.Add(mOk)
            bottom.Controls.Add(mCancel)
            Me.Controls.Add(mList)
            Me.Controls.Add(bottom)
            Me.Text = "图纸重叠"
            Me.StartPosition = FormStartPosition.CenterParent
            Me.Size = New Size(360, 420)
            AddHandler mOk.Click, AddressOf Ok_Click
            AddHandler mCancel.Click, Sub() Me.Close()
        End Sub

        Protected Overrides Function Executing(pCadObj As AxMxDrawX, ParamArray inargs() As Object) As Boolean
            DrawingOverlayRun.ReadArgs(inargs, mTarget, mParam)
            mDrawings = DrawingOverlayRun.AllDrawings()
            mList.Items.Clear()
            For Each info In mDrawings
                mList.Items.Add(info.Name, False)
            Next
            Me.ShowDialog(m_UiM.MainForm)
            Return True
        End Function

        Public Overrides Function GetName() As String
            Return "DrawingOverlayFormSelect"
        End Function

        Private Sub Ok_Click(sender As Object, e As EventArgs)
            Dim chosen As New List(Of RenraRio.DrawingInformation)
            For Each i As Integer In mList.CheckedIndices
                chosen.Add(mDrawings(i))
            Next
            Me.Close()
            DrawingOverlayRun.Overlay(chosen, mTarget, mParam)
        End Sub
    End Class

End Namespace
