' Preview form for a three-point tilt. Its shared flag lets the user stop it being shown again.
Namespace CxFmLib
Public Class ThreePointTiltPreview
    Public Shared IsVisible As Boolean = True

    Private Sub ThreePointTiltPreview_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Ticking the box before closing sets the flag false.
        If CheckBox1.Checked Then
            IsVisible = False
        End If
    End Sub

    Private Sub ThreePointTiltPreview_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
End Namespace
