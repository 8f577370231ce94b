' Holds a point with Double coordinates and an integer flag, with copy helpers from other point
' types and conversions to Point and PointF.
Imports System.Drawing
Public Structure PointDouble
    Dim X As Double
    Dim Y As Double
    Dim flag As Integer
    Public Sub New(ByVal px As Double, ByVal py As Double)
        With Me
            X = px
            Y = py
        End With
    End Sub
    ''' <summary>
    ''' Only this overload copies flag; the Point and PointF overloads leave it unchanged.
    ''' </summary>
    Public Sub EqualTo(ByVal p As PointDouble)
        With Me
            X = p.X
            Y = p.Y
            .flag = p.flag
        End With
    End Sub
    Public Sub EqualTo(ByVal p As Point)
        With Me
            X = p.X
            Y = p.Y
        End With
    End Sub
    Public Sub EqualTo(ByVal p As PointF)
        With Me
            X = p.X
            Y = p.Y
        End With
    End Sub
    Public Function GetPoint() As Point
        GetPoint = New Point(X, Y)
    End Function
    Public Function GetPointF() As PointF
        GetPointF = New PointF(X, Y)
    End Function
End Structure
