' Shows a centered tip window that the user can drag by its body. Init sets the message text and
' can hide the link. The check box records a shared "no more" flag, and the close button, the OK
' button and the Enter key all close the window.
Imports System.Windows

Public Class Tip
    ''' <summary>
    ''' Shared by all Tip instances and kept for the life of the process, so a new window does not
    ''' reset it.
    ''' </summary>
    Public Shared isNoNeedShow As Boolean = False

    Public Sub New()
        InitializeComponent()
        WindowStartupLocation = WindowStartupLocation.CenterScreen
    End Sub
    Public Sub Init(ByVal pTipStr As String, ByVal isNeedVisible As Boolean)
        tbReason.Text = pTipStr
        If isNeedVisible = False Then
            ' Hidden keeps the link's layout space, and a later call with True does not show the
            ' link again.
            hrLink.Visibility = Visibility.Hidden
        End If
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        WindowStartupLocation = WindowStartupLocation.CenterScreen
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As RoutedEventArgs) Handles btnClose.Click
        Me.Close()
    End Sub


    Private Sub Window_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs)
        ' DragMove must run while the left button is down.
        DragMove()
    End Sub

    Private Sub ChkNomore_Checked(sender As Object, e As RoutedEventArgs) Handles chkNomore.Checked, chkNomore.Unchecked
        ' A null IsChecked counts as unchecked.
        If chkNomore.IsChecked.GetValueOrDefault Then
            isNoNeedShow = True
        Else
            isNoNeedShow = False
        End If
    End Sub

    Private Sub BtnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub Hyp_Click(sender As Object, e As RoutedEventArgs) Handles hyp.Click
        Process.Start(New ProcessStartInfo("https://admin.qidian.qq.com/template/blue/mp/menu/qr-code-jump.html?linkType=0&env=ol&kfuin=YOUR_KFUIN&fid=612&key=YOUR_KEY&cate=1&source=&isLBS=&isCustomEntry=&type=16&ftype=1&_type=wpa&qidian=true"))
    End Sub


    Private Sub Window_KeyDown(sender As Object, e As Input.KeyEventArgs)
        If e.Key = Input.Key.Enter Then
            Me.Close()
        End If
    End Sub
End Class
