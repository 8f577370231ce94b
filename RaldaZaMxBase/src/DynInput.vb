Imports System.Drawing

''' <summary>
''' The input box shown beside the cursor during a pick: a tip (also drawn next to the cursor)
''' and the value typed into it.
''' </summary>
Public Class DynInput

    Private ReadOnly _Box As New InputControl()

    Public Sub New()
        _Box.Visible = False
    End Sub

    Friend ReadOnly Property InputBox As InputControl
        Get
            Return _Box
        End Get
    End Property

    Public Property TipValue As String
        Get
            Return _Box.Label1.Text
        End Get
        Set(value As String)
            _Box.Label1.Text = value
        End Set
    End Property

    Public Sub SetTipValue(tip As String)
        TipValue = tip
    End Sub

    Public Property Value As String
        Get
            Return _Box.TextBox1.Text
        End Get
        Set(value As String)
            _Box.TextBox1.Text = value
        End Set
    End Property

    Public Property Visible As Boolean
        Get
            Return _Box.Visible
        End Get
        Set(value As Boolean)
            _Box.Visible = value
        End Set
    End Property

    ''' <summary>Moves the box to location (client coordinates of the control's parent).</summary>
    Public Sub SetLocation(location As Point)
        _Box.Location = location
    End Sub

End Class
