''' <summary>
''' The component kinds whose keyword rules FilterClassUtil reads from the project defaults
''' (DefaultRecoRule's Type), and the type names of the board filter.
''' </summary>
Public NotInheritable Class TypeKey
    Public Const CptTypeBeam As String = "Beam"
    Public Const CptTypeFB As String = "FB"
    Public Const ObjTypeColumn As String = "Column"
    Public Const ObjTypeIF As String = "IF"
    Public Const ObjTypeMCD As String = "MCD"
    Public Const ObjTypeCoreWall As String = "CoreWall"
    Public Const ObjTypeBoard As String = "Board"
    Public Const ObjTypeBrickWall As String = "BrickWall"
    ''' <summary>
    ''' The type a board label that names a brick wall is sorted into, and its keywords.
    ''' </summary>
    Public Const CptTypeGwall As String = "QTQ"
    Public Const UselessBrickWall As String = "^QTQ"
End Class
