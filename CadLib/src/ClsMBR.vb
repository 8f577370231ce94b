' Keeps axis-aligned bounding boxes as minimum and maximum X and Y, in an Integer form (MBRVar)
' and a Double form (MBRDoubleVar) that copy into each other. A box is filled from a point array
' or another box, or grown by union. It can then be tested for containing a point, for overlap
' with a rectangle, box or Region, and turned into a Rectangle. Several tests assume XMin <= XMax
' and YMin <= YMax, and GetMaxMin restores that order when corners were set reversed.
Option Strict Off
Option Explicit On
Imports System.Math
Public Class MBRVar

    Public XMin As Integer
    Public YMin As Integer
    Public XMax As Integer
    Public YMax As Integer

    ''' <summary>
    ''' Starts with an inverted box, minimums at Integer.MaxValue and maximums at Integer.MinValue,
    ''' so the first Min/Max comparison takes any real coordinate.
    ''' </summary>
    Public Sub InitValue()
        XMin = &H7FFFFFFF
        YMin = &H7FFFFFFF
        XMax = &H80000000
        YMax = &H80000000
    End Sub

    Public Sub SetValue(ByVal mbr As MBRVar)
        XMin = mbr.XMin
        YMin = mbr.YMin
        XMax = mbr.XMax
        YMax = mbr.YMax
    End Sub
    ''' <summary>
    ''' Option Strict Off lets each Double narrow to Integer implicitly, rounding to nearest and
    ''' throwing OverflowException outside the Integer range.
    ''' </summary>
    Public Sub SetValue(ByVal mbr As MBRDoubleVar)
        XMin = mbr.XMin
        YMin = mbr.YMin
        XMax = mbr.XMax
        YMax = mbr.YMax
    End Sub
    ''' <summary>
    ''' An empty array leaves the inverted box from InitValue. For (3,5) and (1,8) the result is X
    ''' 1..3, Y 5..8.
    ''' </summary>
    Public Sub SetValue(ByVal ps() As Point)
        Dim i As Integer

        InitValue()
        For i = 0 To ps.Length - 1
            XMin = Min(XMin, ps(i).X)
            YMin = Min(YMin, ps(i).Y)
            XMax = Max(XMax, ps(i).X)
            YMax = Max(YMax, ps(i).Y)
        Next i
    End Sub
    Public Sub GetMaxMin()
        Dim Xmed As Integer

        If XMax < XMin Then
            Xmed = XMax
            XMax = XMin
            XMin = Xmed
        End If
        If YMax < YMin Then
            Xmed = YMax
            YMax = YMin
            YMin = Xmed
        End If
    End Sub
    ''' <summary>
    ''' Two intervals overlap when the gap between their doubled centres is at most the sum of their
    ''' lengths, and touching counts. X 0..10 against rect X 5, width 10 gives |10-20| = 10 &lt;=
    ''' 20, so true. CLng keeps the sums from overflowing Integer.
    ''' </summary>
    Public Function InterSectWith(ByRef rect As Rectangle) As Boolean
        InterSectWith =
            (System.Math.Abs(CLng(XMin) + CLng(XMax) - rect.X - rect.Right) <= System.Math.Abs(CLng(XMax) - CLng(XMin)) + rect.Width) AndAlso
            (Not (System.Math.Abs(CLng(YMin) + CLng(YMax) - rect.Y - rect.Bottom) > System.Math.Abs(CLng(YMax) - CLng(YMin)) + rect.Height))
    End Function
    ''' <summary>
    ''' Same test against another box, but its extent is not passed through Abs, so mbr must have
    ''' ordered corners.
    ''' </summary>
    Public Function InterSectWith(ByRef mbr As MBRVar) As Boolean
        InterSectWith = (Math.Abs(CLng(XMin) + CLng(XMax) - mbr.XMin - mbr.XMax) <= Math.Abs(CLng(XMin) - CLng(XMax)) + mbr.XMax - mbr.XMin) _
                     AndAlso (Not (Math.Abs(CLng(YMin) + CLng(YMax) - mbr.YMin - mbr.YMax) > Math.Abs(CLng(YMin) - CLng(YMax)) + mbr.YMax - mbr.YMin))
    End Function

    ''' <summary>
    ''' GetMaxMin runs first and changes this box, so the width and height given to Region.IsVisible
    ''' are not negative.
    ''' </summary>
    Public Function InterSectWith(ByRef regn As Region) As Boolean
        GetMaxMin()
        InterSectWith = regn.IsVisible(XMin, YMin, XMax - XMin, YMax - YMin)
    End Function
    ''' <summary>
    ''' Bounds are inclusive and either corner order is accepted, so XMin 10 with XMax 0 still
    ''' contains X 5.
    ''' </summary>
    Public Function IsVisible(ByVal p As PointF) As Boolean
        IsVisible = ((p.X >= XMin) AndAlso (p.X <= XMax) OrElse (p.X <= XMin) AndAlso (p.X >= XMax)) AndAlso
                    ((p.Y >= YMin) AndAlso (p.Y <= YMax) OrElse (p.Y <= YMin) AndAlso (p.Y >= YMax))
    End Function
    Public Function IsVisible(ByVal p As Point) As Boolean
        IsVisible = ((p.X >= XMin) AndAlso (p.X <= XMax) OrElse (p.X <= XMin) AndAlso (p.X >= XMax)) AndAlso
                    ((p.Y >= YMin) AndAlso (p.Y <= YMax) OrElse (p.Y <= YMin) AndAlso (p.Y >= YMax))
    End Function

    Public Function IsVisible(ByVal p As PointDouble) As Boolean
        IsVisible = ((p.X >= XMin) AndAlso (p.X <= XMax) OrElse (p.X <= XMin) AndAlso (p.X >= XMax)) AndAlso
                    ((p.Y >= YMin) AndAlso (p.Y <= YMax) OrElse (p.Y <= YMin) AndAlso (p.Y >= YMax))
    End Function

    ''' <summary>
    ''' Call GetMaxMin first if corners may be reversed, or width and height come out negative.
    ''' </summary>
    Function GetBound() As Rectangle
        Return New Rectangle(XMin, YMin, XMax - XMin, YMax - YMin)
    End Function
End Class
Public Class MBRDoubleVar

    Public XMin As Double
    Public YMin As Double
    Public XMax As Double
    Public YMax As Double

    Public Sub SetValue(ByVal mbr As MBRVar)
        XMin = mbr.XMin
        YMin = mbr.YMin
        XMax = mbr.XMax
        YMax = mbr.YMax
    End Sub


    Public Sub SetValue(ByVal mbr As MBRDoubleVar)
        XMin = mbr.XMin
        YMin = mbr.YMin
        XMax = mbr.XMax
        YMax = mbr.YMax
    End Sub

    ''' <summary>
    ''' Grows this box to the union with mbr, so X 0..4 plus X 2..9 gives X 0..9.
    ''' </summary>
    Public Sub AddValue(ByVal mbr As MBRDoubleVar)
        XMin = Min(XMin, mbr.XMin)
        XMax = Max(XMax, mbr.XMax)
        YMin = Min(YMin, mbr.YMin)
        YMax = Max(YMax, mbr.YMax)
    End Sub


    Function InterSectWith(ByRef mbr As MBRDoubleVar) As Boolean
        InterSectWith = (System.Math.Abs(XMin + XMax - mbr.XMin - mbr.XMax) <= System.Math.Abs(XMin - XMax) + mbr.XMax - mbr.XMin) AndAlso
                        (System.Math.Abs(YMin + YMax - mbr.YMin - mbr.YMax) <= System.Math.Abs(YMin - YMax) + mbr.YMax - mbr.YMin)
    End Function

    ''' <summary>
    ''' Inclusive on all sides, and meaningful only when both boxes have ordered corners.
    ''' </summary>
    Function FullContain(ByRef mbr As MBRDoubleVar) As Boolean
        FullContain = (mbr.XMin >= XMin) AndAlso (mbr.XMax <= XMax) AndAlso (mbr.YMin >= YMin) AndAlso (mbr.YMax <= YMax)
    End Function

    ''' <summary>
    ''' Each Double converts implicitly to Integer with rounding, and out-of-range values throw
    ''' OverflowException.
    ''' </summary>
    Function GetBound() As Rectangle
        Return New Rectangle(XMin, YMin, XMax - XMin, YMax - YMin)
    End Function

    Sub GetMaxMin()
        Dim tmp As Double
        If XMin > XMax Then
            tmp = XMin
            XMin = XMax
            XMax = tmp
        End If
        If YMin > YMax Then
            tmp = YMin
            YMin = YMax
            YMax = tmp
        End If
    End Sub
    ''' <summary>
    ''' Unlike MBRVar.IsVisible, this needs XMin &lt;= XMax and YMin &lt;= YMax.
    ''' </summary>
    Function IsVisible(ByVal x As Double, ByVal y As Double) As Boolean
        IsVisible = (x >= XMin) AndAlso (x <= XMax) AndAlso (y >= YMin) AndAlso (y <= YMax)
    End Function
    ''' <summary>
    ''' Seeds from ps(0), so an empty array throws IndexOutOfRangeException instead of leaving an
    ''' empty box.
    ''' </summary>
    Sub SetValue(ByVal ps() As Point)
        Dim i As Integer
        XMin = ps(0).X
        XMax = ps(0).X
        YMin = ps(0).Y
        YMax = ps(0).Y
        For i = 1 To ps.Length - 1
            XMin = Min(XMin, ps(i).X)
            XMax = Max(XMax, ps(i).X)
            YMin = Min(YMin, ps(i).Y)
            YMax = Max(YMax, ps(i).Y)
        Next i
    End Sub
    Public Sub SetValue(ByVal ps() As PointDouble)
        Dim i As Integer
        XMin = ps(0).X
        XMax = ps(0).X
        YMin = ps(0).Y
        YMax = ps(0).Y
        For i = 1 To ps.Length - 1
            XMin = Min(XMin, ps(i).X)
            XMax = Max(XMax, ps(i).X)
            YMin = Min(YMin, ps(i).Y)
            YMax = Max(YMax, ps(i).Y)
        Next i
    End Sub

End Class
