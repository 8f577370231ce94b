' Two holder classes carry drawing results: one pairs a point symbol with a polyline, an insert
' point, a rotation and a mirror flag, and the other pairs a curve symbol with a drawn entity.
Namespace CxFmLib
Public Class ResultDrawPointComponent

    Public Property MappingSymble As EMappingSymble
    Public Obj As MxDrawXLib.MxDrawPolyline
    Public InsertPt As MxDrawXLib.MxDrawPoint
    ''' <summary>
    ''' Returns RotateAng measured the other way round as 360 minus it, so 90 gives 270; zero stays
    ''' 0 instead of becoming 360.
    ''' </summary>
    Public Function GetRotateAngle() As Double
        If RotateAng = 0 Then
            Return 0
        End If
        Return 360 - (RotateAng)
    End Function
    Public RotateAng As Double
    Public IsMirror As Boolean
    Public Property Instanse As RenraRio.XDbInstance.XInstance
    Public XSymble As RenraRio.XDbSymble.XSymblePoint
    Public Name As String
    Public Property HasName As Boolean
    Public IsRetry As Boolean = False
End Class

Public Class ResultDrawCurveComponent
    Public XSymble As RenraRio.XDbSymble.XSymbleCurve
    Public Property MappingSymble As EMappingSymble
    Public Property Instanse As MxDrawXLib.MxDrawEntity
End Class
End Namespace
