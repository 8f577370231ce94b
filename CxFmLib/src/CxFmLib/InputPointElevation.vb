' A floating form shows and edits a point's elevation text, pinned over the document point's
' screen position in an MxDraw CAD control. Start stores the control and point, subscribes to the
' control's custom event and shows the form. A zoom-view event then moves the form to the point's
' new screen position, and closing the form unsubscribes. Elevation keeps no field of its own and
' reads and writes the text box directly.
Namespace CxFmLib
Public Class InputPointElevation
    Public ValChange As Boolean = False

    Private CadObj As AxMxDrawXLib.AxMxDrawX

    Public mPt As MxDrawXLib.MxDrawPoint

    ''' <summary>
    ''' 开始显示
    ''' </summary>
    ''' <param name="pCadObj">AxMxDrawX控件</param>
    ''' <param name="startPt">插入点</param>
    ''' <param name="displayName">点位的高度</param>
    Public Sub Start(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal startPt As MxDrawXLib.MxDrawPoint, Optional ByVal displayName As String = Nothing)
        CadObj = pCadObj

        mPt = startPt
        Elevation = displayName

        AddHandler CadObj.CustomEvent, AddressOf CadObj_CustomEvent
        ' CadObj and mPt must already be assigned, since SetLocation converts mPt through CadObj.
        SetLocation()
        Me.Show()
        TextEdit1.Select(0, 0)
    End Sub

    Private Sub InputPointElevation_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.Visible = False
        TextEdit1.Text = Elevation
    End Sub

    Public Sub UpdatePosition(ByVal startPt As MxDrawXLib.MxDrawPoint, Optional ByVal displayName As String = Nothing)
        mPt = startPt
        ' The form is not moved here; it follows the new point only after the next zoom-view
        ' event.
        Elevation = displayName
    End Sub

    Private Sub CadObj_CustomEvent(sender As Object, e As AxMxDrawXLib._DMxDrawXEvents_CustomEventEvent)
        If e.sEventName = DefineEventName.ZoomView Then
            SetLocation()
        End If
    End Sub

    Private Sub SetLocation()
        Dim tmpPt As MxDrawXLib.MxDrawPoint
        tmpPt = CadObj.DocToScreenCoord(mPt.x, mPt.y)
        ' CInt rounds to the nearest integer, with halves going to even, so 10.5 becomes 10.
        Me.Location = New Point(CInt(tmpPt.x), CInt(tmpPt.y))
    End Sub

    Private Sub EditeBoxControl_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Detaching the handler stops the CAD control from repositioning a form that has closed.
        RemoveHandler CadObj.CustomEvent, AddressOf CadObj_CustomEvent
    End Sub

    Private Sub TextEdit1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TextEdit1.Click
        TextEdit1.SelectAll()
    End Sub

    Public Property Elevation As String
        Get
            Elevation = TextEdit1.Text
        End Get
        Set(ByVal Value As String)
            TextEdit1.Text = Value
        End Set
    End Property
End Class
End Namespace
