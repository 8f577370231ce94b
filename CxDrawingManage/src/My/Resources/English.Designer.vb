Namespace My.Resources

    ''' <summary>The English texts of this library (English.resx).</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module English

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("CxDrawingManage.English", GetType(English).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property Floor() As String
            Get
                Return ResourceManager.GetString("Floor", Culture)
            End Get
        End Property

        Friend ReadOnly Property Layer_Floor() As String
            Get
                Return ResourceManager.GetString("Layer_Floor", Culture)
            End Get
        End Property
    End Module
End Namespace
