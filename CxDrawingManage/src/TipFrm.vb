' Shows a fading tip window over a parent form. The constructor reads the parent's screen
' rectangle through GetWindowRect, offsets the tip from the parent's top-left corner and caps the
' label width to the room left. It then flags every tip already in the shared FormList to close
' before adding itself. On each timer tick the opacity rises over 20 ticks. Once closing starts,
' the tip fades over 20 more ticks and then removes itself from FormList and closes.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices
Public Class TipFrm
    <StructLayout(LayoutKind.Sequential)> _
        Public Structure RECT
        Dim left As Integer
        Dim top As Integer
        Dim right As Integer
        Dim bottom As Integer
    End Structure
    <DllImport("user32", CharSet:=CharSet.Auto, SetLastError:=True)> _
        Private Shared Function GetWindowRect(ByVal hwnd As IntPtr, ByRef IpRect As RECT) As Long
    End Function
    Public Shared FormList As New List(Of TipFrm)
    Public mCount As Integer = 0
    Public KeepTime As Integer = 1
    Public ToClose As Boolean = False
    Public IsFirst As Boolean = True
    Public Sub New(ByVal Word As String, ByVal time As Integer, ByVal pform As Form)
        InitializeComponent()
        Dim IpRect As New RECT()
        GetWindowRect(pform.Handle, IpRect)
        Me.Location = New Point(IpRect.left + 450, IpRect.top + 150)
        ' For example, a parent from left 100 to right 1600 leaves 1050 pixels past the offset, so
        ' the label is capped at 700.
        If (IpRect.right - (IpRect.left + 450)) > 700 Then
            Me.Label1.MaximumSize = New Size(700, 0)
        ElseIf (IpRect.right - (IpRect.left + 450)) > 0 Then
            Me.Label1.MaximumSize = New Size((IpRect.right - (IpRect.left + 450)), 0)
        Else
            Me.Visible = False
        End If
        For Each p As TipFrm In FormList
            pform = p
            CType(pform, TipFrm).ToClose = True
        Next
        FormList.Add(Me)
        Me.Label1.Text = Word
        Me.KeepTime = time '10 100secend 5s
    End Sub
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mTimer.Tick
        mCount += 1
        If mCount <= 20 Then
            Me.Opacity = mCount / 20
        End If
        If mCount = KeepTime Then
            ToClose = True
        End If
        If ToClose Then
            ' A tip flagged early restarts its fade from the current tick. If it is flagged at
            ' tick 8, its opacity at tick 10 is 18/20 and it closes at tick 29.
            If IsFirst Then
                KeepTime = mCount
                IsFirst = False
            End If
            Me.Opacity = (20 - (mCount - KeepTime)) / 20
        End If
        If mCount > 20 + KeepTime Then
            mTimer.Stop()
            FormList.Remove(Me)
            Me.Close()
        End If
    End Sub

    Private Sub TipFrm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mTimer.Start()
    End Sub
End Class
