' Test form exposing the CadObj drawing control that MxDrawTest draws on; its Load and
' ImplementCommandEvent handlers do nothing.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports RaldaZa.MxBase
Imports System.Drawing.Text
Imports MxDrawXLib

Namespace Test
    Public Class MxTestForm

        Private Sub MxTestForm_Load(sender As Object, e As EventArgs) Handles Me.Load

        End Sub

        Private Sub AxMxDrawX1_ImplementCommandEvent(sender As Object, e As AxMxDrawXLib._DMxDrawXEvents_ImplementCommandEventEvent) Handles CadObj.ImplementCommandEvent

        End Sub
    End Class
End Namespace
