Imports MxDrawXLib

''' <summary>
''' The settings of the drawing tools that the drawing commands share between their steps: what
''' is being placed, the last point picked, the options ticked on the tool panels.
''' </summary>
Public Class DrawParam
    ''' <summary>The component type (symbol) the drawing commands place.</summary>
    Public Property CurrNewXSymbleOfType As RenraRio.GJListBdData.NewXSymbleOfType
    ''' <summary>Name of the axis to be drawn; empty when none is given.</summary>
    Public Property AxisName As String = ""
    ''' <summary>Component type of the board being drawn (board or ramp).</summary>
    Public Property BoardOrRampBoard As String
    ''' <summary>Which board drawing mode the board panel shows (set by the board commands).</summary>
    Public Property BoardIsShow As Integer
    ''' <summary>Last point of a board outline being drawn; Nothing at the start of a new one.</summary>
    Public Property BoardLastPt As MxDrawPoint
    ''' <summary>Last point of a curved component being drawn; Nothing at the start of a new one.</summary>
    Public Property CurveCptLastPt As MxDrawPoint
    ''' <summary>Which line of the component the picked points give (centre, top or bottom face).</summary>
    Public Property isUpOrCenterOrButton As Integer
    ''' <summary>Spacing texts of the board rebar in X and Y, as "diameter×spacing".</summary>
    Public Property BarBoardRebarX As String = ""
    Public Property BarBoardRebarY As String = ""
    ''' <summary>Answers kept from a yes/no question for the rest of a command.</summary>
    Public Property IsYes As Boolean
    Public Property IsIgnore As Boolean

    ''' <summary>Rotation in degrees (0 to 360) of the point component being placed.</summary>
    Public Property PointCptRotateAngle As Double
    ''' <summary>Whether the point component being placed is mirrored.</summary>
    Public Property PointCptIsMirror As Boolean
    ''' <summary>Which of the component's corner points is the insertion point.</summary>
    Public Property PointCptInsertIndex As Integer
    ''' <summary>Number of corner points of the point component being placed.</summary>
    Public Property PointCptPtCount As Integer

    ''' <summary>Which way of drawing the tool panels have chosen.</summary>
    Public Property BtnTwoPointVisible As Boolean
    Public Property BtnThreePointVisible As Boolean
    Public Property BtnParallelEdgeVisible As Boolean
    Public Property BtnXYVisible As Boolean
    Public Property BtnVerticalVisible As Boolean
    Public Property BtnLevelVisible As Boolean
    Public Property BtnPickBoardSideVisible As Boolean
    Public Property BtnPickZzVisible As Boolean
    Public Property BtnSingleBoardVisible As Boolean
    Public Property BtnBoardsVisible As Boolean
    Public Property BtnBoardUseVisible As Boolean

    ''' <summary>Sets the rotation from the panel, brought into 0 to 360 degrees.</summary>
    Public Sub SetPointCptRotateAngle(angle As Double)
        angle = angle Mod 360
        If angle < 0 Then angle += 360
        PointCptRotateAngle = angle
    End Sub

    Public Sub SetPointCptIsMirror(isMirror As Boolean)
        PointCptIsMirror = isMirror
    End Sub
End Class
