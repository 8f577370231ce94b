''' <summary>
''' Angle units for callers that read entity rotations (radians) as degrees.
''' </summary>
Public NotInheritable Class MathUtil
    Public Shared Function RadianToAngle(radian As Double) As Double
        Return RaldaZa.MxBase.MxMath.GeometryMath.RadianToAngle(radian)
    End Function
End Class
