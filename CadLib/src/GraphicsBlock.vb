' Defines an abstract base for drawable map items: it holds an object code, integer and double
' bounding rectangles, and pen and pattern codes that start at 1 and 0. Its overridable members
' are empty or return fixed values, so subclasses supply reading, end-point extraction,
' measurement and side tests.
Imports System.Drawing.Drawing2D
Imports System.Drawing
Public MustInherit Class GraphicsBlock
    Public ObjCode As Integer
    Public MBR As New MBRVar
    Public DblMbr As New MBRDoubleVar
    Public PenCode As Integer = 1
    Public PatternCode As Integer = 0

    ''' <summary>
    ''' Empty in the base, so an unoverridden Read returns False and leaves rec as the caller passed
    ''' it.
    ''' </summary>
    Public Overridable Function Read(ByRef CoreObj As MapFileCoreLib.MIGraphy, ByVal fno As Integer, ByVal fid As Integer, ByRef rec As GraphyRec) As Boolean

    End Function
    Public Overridable Function Read(ByRef CoreObj As MapFileCoreLib.MIGraphy, ByRef param() As Double) As Boolean

    End Function
    Public Overridable Function GetValues() As Double()

    End Function
    Public Overridable Sub GetBegEndPoint(ByRef BegPT As Point, ByRef EndPT As Point)

    End Sub
    Public Overridable Sub GetBegEndPoint(ByRef BegPT As PointF, ByRef EndPT As PointF)

    End Sub
    Public Overridable Sub GetBegEndPoint(ByRef BegPT As PointDouble, ByRef EndPT As PointDouble)

    End Sub
    Public Overridable Function GetMbr() As MBRVar
        Return MBR
    End Function
    ''' <summary>
    ''' Zero is the result for any subclass that overrides neither length nor area.
    ''' </summary>
    Public Overridable Function CalcLen() As Double
        Return 0
    End Function
    Public Overridable Function CalcArea() As Double
        Return 0
    End Function
    Public Overridable Function IsOnLeftSide(pt As Point) As Boolean

    End Function
    Public Overridable Function IsOnLeftSide(pt As PointDouble) As Boolean

    End Function
End Class
