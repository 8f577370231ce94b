''' <summary>
''' Strongly typed access to My Project\Resources.resx (the names of the assemblies, types and
''' methods that Execute.FunctionExtension loads by reflection).
''' </summary>
Namespace My.Resources
    <Global.System.Diagnostics.DebuggerNonUserCode(), Global.System.Runtime.CompilerServices.CompilerGenerated(),
     Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager
        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("BelneVia.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property DrawingManagerDll() As String
            Get
                Return ResourceManager.GetString("DrawingManagerDll", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ModelManagerDll() As String
            Get
                Return ResourceManager.GetString("ModelManagerDll", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FMAllDrawingOverlayCmd() As String
            Get
                Return ResourceManager.GetString("FMAllDrawingOverlayCmd", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DMDrawingOverlayCmd() As String
            Get
                Return ResourceManager.GetString("DMDrawingOverlayCmd", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FMRevitFloorFormCmd() As String
            Get
                Return ResourceManager.GetString("FMRevitFloorFormCmd", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DmCommandModul() As String
            Get
                Return ResourceManager.GetString("DmCommandModul", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GjShapeTool() As String
            Get
                Return ResourceManager.GetString("GjShapeTool", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GetGjMxDrawEntitys() As String
            Get
                Return ResourceManager.GetString("GetGjMxDrawEntitys", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
