' Written for 008: the hint window of the custom three-point slope (CustomizeThreePoints), which
' shows the same hint as the three-point tilt's window and so is that window.
Namespace CxFmLib
    Public Class CustomizeThreePointsPreview
        Inherits ThreePointTiltPreview
    End Class
End Namespace
