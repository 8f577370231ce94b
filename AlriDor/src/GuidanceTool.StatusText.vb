Partial Public Class GuidanceTool
    ''' <summary>
    ''' The text the status line shows now.
    ''' </summary>
    Public ReadOnly Property CurrentInfo As String
        Get
            Return mBarLable.Caption
        End Get
    End Property

    ''' <summary>
    ''' Empties the status line (a command ended).
    ''' </summary>
    Public Sub SetInfo()
        SetInfo(String.Empty)
    End Sub
End Class
