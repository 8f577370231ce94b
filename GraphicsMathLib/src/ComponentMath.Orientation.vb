''' <summary>Where a point lies against a directed line (see ComponentMath.JudgePtOrientation).</summary>
Public Enum OrientationInfo
    SamePoint
    TurnLeft
    TurnRight
End Enum

Partial Public Class ComponentMath
    ''' <summary>The text JudgePtOrientation returns for a side: the side's name.</summary>
    Private Shared Function FindOrientationInfo(ByVal info As OrientationInfo) As String
        Return [Enum].GetName(GetType(OrientationInfo), info)
    End Function
End Class
