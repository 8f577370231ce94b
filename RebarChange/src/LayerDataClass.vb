''' <summary>
''' Keeps a layer name, expansion joint name, two colors and a list of graphics blocks, with only
''' the names set by the constructor. Setting LayerColor also copies the value into ChangeColor
''' while ChangeColor still equals a default Color, so LayerColor seeds an unset ChangeColor; once
''' ChangeColor holds a non-default color, later LayerColor changes leave it alone. Setting
''' ChangeColor directly never touches LayerColor.
''' </summary>
Public Class LayerDataClass
    Public Property LayerName As String
        Get
            Return _layerName
        End Get
        Set(value As String)
            _layerName = value
        End Set
    End Property

    Public Property ExpansionJointName As String
        Get
            Return _expansionJointName
        End Get
        Set(value As String)
            _expansionJointName = value
        End Set
    End Property

    Public Property LayerColor As Drawing.Color
        Get
            Return _layerColor
        End Get
        Set(value As Drawing.Color)
            _layerColor = value
            If Me.ChangeColor.Equals(New Drawing.Color) Then
                Me.ChangeColor = value
            End If
        End Set
    End Property

    Public Property ChangeColor As Drawing.Color
        Get
            Return _changeColor
        End Get
        Set(value As Drawing.Color)
            _changeColor = value
        End Set
    End Property

    Private _layerName As String
    Private _expansionJointName As String
    Private _layerColor As Drawing.Color
    Private _changeColor As Drawing.Color
    Public objs As New List(Of CadLib.GraphicsBlock)

    Sub New(LayerName As String, ExpansionJointName As String)
        Me.LayerName = LayerName
        Me.ExpansionJointName = ExpansionJointName
    End Sub

End Class
