Namespace MDM.Common
    ''' <summary>Names and result strings shared by the drawing-database helpers.</summary>
    Public Module CommonConst
        ''' <summary>Name of the project's dimension style, and the prefix of its layers.</summary>
        Public Const COMMON_PROJECTNAME As String = "MDM"
        ''' <summary>Key of the drawing remark record in the named objects dictionary.</summary>
        Public Const COMMONREMARKDICTIONARY As String = "MDM_REMARK"
        ''' <summary>Results of the side-of-line test.</summary>
        Public Const COMMON_POINT_IN_LINE As String = "InLine"
        Public Const COMMON_POINT_LEFT As String = "Left"
        Public Const COMMON_POINT_RIGHT As String = "Right"
    End Module

    ''' <summary>DXF entity names as the entities report them (Dxf0).</summary>
    Public NotInheritable Class DxfNameEnum
        Public Const HATCH As String = "HATCH"
        Public Const TEXT As String = "TEXT"
        Public Const INSERT As String = "INSERT"
        Public Const LWPOLYLINE As String = "LWPOLYLINE"
        Public Const ATTDEF As String = "ATTDEF"
        Private Sub New()
        End Sub
    End Class

    ''' <summary>A text read from a drawing: its measured width, height, angle (degrees) and centre.</summary>
    Public Class MBText
        Public Property Width As Double
        Public Property Height As Double
        Public Property Angle As Double
        Public Property Text As String
        Public Property PointX As Double
        Public Property PointY As Double
    End Class

    ''' <summary>
    ''' A hatch read from a drawing: layer, style, pattern and its boundary pieces. The pieces are
    ''' the caller's curve objects (this library does not know their type).
    ''' </summary>
    Public Class MBHatch
        Public Property Layer As String
        Public Property HatchStyle As Integer
        Public Property PatternName As String
        Public ReadOnly Property Curves As New List(Of Object)
    End Class
End Namespace
