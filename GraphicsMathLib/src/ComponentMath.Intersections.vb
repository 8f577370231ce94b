' Plane-geometry helpers for the CAD drawing code, working on PointDouble coordinates with angles
' in degrees that grow from the +X axis toward +Y. GetLineAngle is the shared building block:
' rotation, the GetExtendPt point builders, label placement, the three-point circle and the circle
' and arc intersections all turn a point pair into a direction with it and then step along that
' direction. Intersection results come back through a ByRef array or a return value, and Nothing
' or an all-zero point stands for no answer, which IsPtDblNothing detects. Near-equality uses
' IsSamePoint plus fixed tolerances (0.1, 1 or 0.001 depending on the method), and several methods
' catch exceptions, show them in a MsgBox and return False or Nothing.
Imports CadLib
Partial Public Class ComponentMath


    ''' <summary>
    ''' 坐标点旋转
    ''' </summary>
    ''' <param name="Rpt">要旋转的点坐标</param>
    ''' <param name="Angle">要旋转的角度</param>
    ''' <param name="pt">旋转中心点</param>
    ''' <remarks></remarks>
    Public Shared Sub RotatePoint(ByRef Rpt As PointDouble, ByVal Angle As Double, ByVal pt As PointDouble)
        '把以pt为中心旋转角度得到的点赋值给Rpt，
        If Angle = 0 Then
            ' A zero angle returns at once and leaves Rpt exactly as given, without the axis
            ' snapping GetLineAngle would apply.
            Exit Sub
        End If

        Dim mDeg As Double = 0
        Dim mLen As Double = 0
        ' Rotation in polar form: the direction and distance of Rpt from pt are taken, Angle is
        ' added and the point is rebuilt around pt. Example: Rpt (10,0), pt (0,0), Angle 90 gives
        ' mDeg 0, mLen 10 and Rpt ≈ (0,10). A Rpt within 0.1 of pt's horizontal or vertical line
        ' is rotated from the snapped direction, and a Rpt equal to pt stays on pt.
        mDeg = GetLineAngle(Rpt, pt)
        mLen = CalcDistance(Rpt, pt)
        Rpt.X = Math.Cos((mDeg + Angle) * 3.141592653589793 / 180) * mLen + pt.X
        Rpt.Y = Math.Sin((mDeg + Angle) * 3.141592653589793 / 180) * mLen + pt.Y

    End Sub

    ''' <summary>
    ''' 坐标点旋转-给定精度
    ''' </summary>
    ''' <param name="Rpt"></param>
    ''' <param name="Angle"></param>
    ''' <param name="pt"></param>
    ''' <remarks></remarks>
    Public Shared Sub RotatePoint(ByRef Rpt As PointDouble, ByVal Angle As Double, ByVal pt As PointDouble, ByVal PreciseV As Double)
        '把以pt为中心旋转角度得到的点赋值给Rpt，

        If Angle = 0 Then
            Exit Sub
        End If

        Dim mDeg As Double = 0
        Dim mLen As Double = 0
        ' Same rotation, but PreciseV replaces the 0.1 snapping tolerance when finding the
        ' direction; the distance is still exact.
        mDeg = GetLineAngle(Rpt, pt, PreciseV)
        mLen = CalcDistance(Rpt, pt)
        Rpt.X = Math.Cos((mDeg + Angle) * 3.141592653589793 / 180) * mLen + pt.X
        Rpt.Y = Math.Sin((mDeg + Angle) * 3.141592653589793 / 180) * mLen + pt.Y

    End Sub

    ''' <summary>
    ''' True when no two points of ps lie on strictly opposite sides of the infinite line through
    ''' linept1 and linept2; points on the line fit either side. An empty ps gives True, and a null
    ''' ps throws inside the Try, so it shows a MsgBox and gives False.
    ''' </summary>
    Public Shared Function IsSameSideToLine(ByVal linept1 As PointDouble, ByVal linept2 As PointDouble, ByVal ps As PointDouble()) As Boolean
        Try

            Dim mAngle_proce As Double = 0.0R
            Dim mAng1 As Double = 0.0
            Dim K As Integer = 0


            ' First pass: the cross product of (linept1 - linept2) with (point - linept1) gives
            ' the side, and the sign of the first point off the line becomes the reference, +1 or
            ' -1. If every point is on the line the reference stays 0 and the second pass accepts
            ' all. Example: line (0,0)-(10,0) and point (5,3) give 3 × (-10) = -30, so the
            ' reference is -1.
            For K = 0 To ps.Length - 1

                mAngle_proce = (ps(K).Y - linept1.Y) * (linept1.X - linept2.X) - (linept1.Y - linept2.Y) * (ps(K).X - linept1.X)
                If mAngle_proce > 0.0R Then
                    mAngle_proce = 1
                    Exit For

                ElseIf mAngle_proce < 0.0R Then
                    mAngle_proce = -1
                    Exit For

                End If
            Next
            For K = 0 To ps.Length - 1

                ' Second pass checks each point's cross product against the reference. CLng rounds
                ' the terms to whole numbers, so tiny products count as on the line, and values
                ' beyond the Long range throw into the Catch. With reference -1, point (2,4) gives
                ' -40 × -1 = 40 and passes; point (1,-2) gives -20 and ends the loop.
                If mAngle_proce * CLng((ps(K).Y - linept1.Y) * (linept1.X - linept2.X) - CLng((linept1.Y - linept2.Y) * (ps(K).X - linept1.X))) >= 0.0R Then

                Else
                    Exit For
                End If
            Next
            ' K stays below ps.Length only when the second loop left early on an opposite-side
            ' point.
            If K < ps.Length Then
                Return False
            End If
            Return True


        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' A PolyLineBlock with exactly two points is treated as the infinite line through them, and an
    ''' ArcBlock as its full circle. Any other type, Nothing, or a polyline with another point count
    ''' gives False.
    ''' </summary>
    Public Shared Function IsSameSideToLine(ByVal Graphy As GraphicsBlock, ByVal pt1 As PointDouble, ByVal pt2 As PointDouble) As Boolean
        If Graphy Is Nothing Then
            Return False
        End If
        Try

            If TypeOf Graphy Is PolyLineBlock Then
                Dim Graph As PolyLineBlock = CType(Graphy, PolyLineBlock)
                If Graph.ps Is Nothing OrElse Not Graph.ps.Length = 2 Then
                    Return False
                End If


                Dim ps(1) As PointDouble
                ps(0) = pt1
                ps(1) = pt2

                If IsSameSideToLine(Graph.ps(0), Graph.ps(1), ps) Then
                    Return True
                Else
                    Return False
                End If
            ElseIf TypeOf Graphy Is ArcBlock Then
                ' Centre and radius come from the block's DblMbr, and the arc's angular span is
                ' not consulted. Example: with radius 10, distances 12 and 15 give True, 8 and 12
                ' give False, and a point exactly at the radius gives False.
                Dim mCenterPt As PointDouble = GetOriginPtByMbr(Graphy.DblMbr)
                Dim mRadius As Double = GetRadiusByMbr(Graphy.DblMbr)
                Dim mDistance1 = CalcDistance(mCenterPt, pt1)
                Dim mDistance2 = CalcDistance(mCenterPt, pt2)
                If mDistance1 > mRadius AndAlso mDistance2 > mRadius Then
                    Return True
                End If
                If mDistance1 < mRadius AndAlso mDistance2 < mRadius Then
                    Return True
                End If
                Return False
            Else
                Return False
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' 得到点的延长线坐标
    ''' </summary>
    ''' <param name="pt1"></param>
    ''' <param name="pt2"></param>
    ''' <param name="Length"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetExtendPt(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByVal Length As Double) As PointDouble
        '返回点pt2的延长线坐标，长度为Length
        Dim Deg As Double = GetLineAngle(pt2, pt1)
        ' The direction runs from pt1 toward pt2, and pt2 is pushed Length further along it.
        ' Example: pt1 (0,0), pt2 (10,0), Length 5 gives (15,0). A negative Length moves back
        ' toward pt1, and coincident points move along +X.
        pt2.X += Length * Math.Cos(Deg * Math.PI / 180)
        pt2.Y += Length * Math.Sin(Deg * Math.PI / 180)
        ConstructPointdouble(pt2)
        Return pt2
    End Function

    ''' <summary>
    ''' 极角点
    ''' </summary>
    ''' <param name="leftRightPt"></param>
    ''' <param name="Angle"></param>
    ''' <param name="Radius"></param>
    ''' <param name="OriginPt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetExtendPt(ByVal leftRightPt As PointDouble, ByVal Angle As Double, ByVal Radius As Double, ByVal OriginPt As PointDouble) As PointDouble
        Try
            ' The result is leftRightPt plus OriginPt plus the polar offset. Example: leftRightPt
            ' (1,1), OriginPt (10,0), Angle 0, Radius 5 gives (16,1). Any exception returns
            ' Nothing.
            leftRightPt.X += OriginPt.X + Math.Cos(Angle * Math.PI / 180) * Radius
            leftRightPt.Y += OriginPt.Y + Math.Sin(Angle * Math.PI / 180) * Radius
            ConstructPointdouble(leftRightPt)
            Return leftRightPt
        Catch ex As Exception
            MsgBox(ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' 找角度一点
    ''' </summary>
    ''' <param name="Angle">角度</param>
    ''' <param name="Radius">圆心到点的距离</param>
    ''' <param name="OriginPt">圆心点</param> 
    ''' <remarks></remarks>
    Public Shared Function GetExtendPt(ByVal Angle As Double, ByVal Radius As Double, ByVal OriginPt As PointDouble) As PointDouble
        Try
            ' Point at Angle degrees on the circle of Radius around OriginPt. Example: OriginPt
            ' (10,0), Angle 90, Radius 5 gives (10,5) up to Cos residue.
            Dim Pt As New PointDouble(0, 0)
            Pt.X = OriginPt.X + Math.Cos(Angle * Math.PI / 180) * Radius
            Pt.Y = OriginPt.Y + Math.Sin(Angle * Math.PI / 180) * Radius
            ConstructPointdouble(Pt)
            Return Pt
        Catch ex As Exception
            MsgBox(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' 极角点
    ''' </summary>
    ''' <param name="pt"></param>
    ''' <param name="Angle"></param>
    ''' <param name="Length"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetExtendPt(ByVal pt As PointDouble, ByVal Angle As Double, ByVal Length As Double) As PointDouble
        '返回点pt延长角度Angle，长度为Length的点
        Try

            ' Moves pt by Length toward Angle. EnsureCircle and both circle-intersection routines
            ' step with this overload, and angles outside 0–360 work because only Cos and Sin are
            ' used (405 acts as 45). Example: pt (1,1), Angle 90, Length 4 gives (1,5).
            pt.X += Length * Math.Cos(Angle * Math.PI / 180)
            pt.Y += Length * Math.Sin(Angle * Math.PI / 180)
            ConstructPointdouble(pt)
            Return pt

        Catch ex As Exception
            MsgBox(ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' 点是否在四边形中
    ''' </summary>
    ''' <param name="pt1"></param>
    ''' <param name="pt2"></param>
    ''' <param name="pt3"></param>
    ''' <param name="pt4"></param>
    ''' <param name="pt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsVisibeInRect(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, _
                                   ByVal pt3 As PointDouble, ByVal pt4 As PointDouble, ByVal pt As PointDouble) As Boolean
        '判点是否在四边形中
        Dim mFlag1, mFlag2, mFlag3, mFlag4 As Integer
        ' Edges are paired as pt1–pt2 against pt3–pt4 and pt1–pt3 against pt2–pt4, so the outline
        ' runs pt1, pt2, pt4, pt3 with pt1 and pt4 diagonal; another corner order tests another
        ' shape.
        mFlag1 = GetDirection(pt1, pt2, pt)
        mFlag2 = GetDirection(pt3, pt4, pt)
        mFlag3 = GetDirection(pt1, pt3, pt)
        mFlag4 = GetDirection(pt2, pt4, pt)
        ' A product of exactly 1 from either opposite-edge pair rejects the point. Any other
        ' product, including one with a GetDirection result of 0, returns True.
        If (mFlag1 * mFlag2) = 1 Then
            Return False
        ElseIf (mFlag3 * mFlag4) = 1 Then
            Return False
        End If
        Return True

    End Function

#Region "点在弧形中判定"
    ''' <summary>
    ''' 点是否在弧中
    ''' </summary>
    ''' <param name="OriginPt"></param>
    ''' <param name="Radius"></param>
    ''' <param name="StartAngle"></param>
    ''' <param name="EndAngle"></param>
    ''' <param name="WallPly"></param>
    ''' <param name="TestPt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsVisibeInArc(ByVal OriginPt As PointDouble, ByVal Radius As Double, _
                                  ByVal StartAngle As Double, ByVal EndAngle As Double, ByVal WallPly As Integer, _
                                  ByVal TestPt As PointDouble) As Boolean


        ' Band test: the point must be inside the sector of radius Radius + WallPly but not inside
        ' the one of radius Radius - WallPly. Example: Radius 100 and WallPly 10 give True at
        ' distance 95 within the sweep and False at 85. If Radius - WallPly is negative, the inner
        ' test returns False and the whole outer sector counts.
        If IsVisibelInPie(OriginPt, Radius + WallPly, StartAngle, EndAngle, TestPt) _
                And Not IsVisibelInPie(OriginPt, Radius - WallPly, StartAngle, EndAngle, TestPt) Then
            '如果点在虚弧+壁厚的一侧，且又在内部字面+壁厚的另一侧，则说明，可以确定位于内部字面与外部边缘之间的带状区域
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Sector hit test with GDI+. A pie is built on the square of side 2·Radius centred on
    ''' OriginPt, with sweep EndAngle - StartAngle, so an EndAngle below StartAngle sweeps the other
    ''' way. GDI+ measures these angles from +X toward +Y, as GetLineAngle does.
    ''' </summary>
    Public Shared Function IsVisibelInPie(ByVal OriginPt As PointDouble, ByVal Radius As Double, _
                                   ByVal StartAngle As Double, ByVal EndAngle As Double, ByVal TestPt As PointDouble) As Boolean
        '//
        '//函数名称：IsVisibelInPie
        '//
        '//输入参数：Radius：圆弧半径    
        '//          
        '//
        '//完成任务：获取扇形的路径
        '//
        If Radius < 0 Then
            Return False
        End If

        Using graphpath As System.Drawing.Drawing2D.GraphicsPath = New System.Drawing.Drawing2D.GraphicsPath() '声明一个GraphicsPath对象
        graphpath.AddPie(CSng(OriginPt.X - CSng(Radius)), CSng(OriginPt.Y - CSng(Radius)), 2 * CSng(Radius), 2 * CSng(Radius), _
                               CSng(StartAngle), CSng(EndAngle - StartAngle)) '原点在左上角

        ' The test point becomes an integer Point first, so it is rounded before IsVisible. The
        ' Using block disposes of the path.
        Return graphpath.IsVisible(PointDblToPoint(TestPt))
        End Using


    End Function


#End Region

    ''' <summary>
    ''' 得到标示的中心点
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <param name="pt1"></param>
    ''' <param name="pt2"></param>
    ''' <param name="FontSize"></param>
    ''' <remarks></remarks>
    Public Shared Sub CalcLabPos(ByRef obj As TextObjectBlock, ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByVal FontSize As Integer, ByVal height As Integer)

        ' GetLineAngle(pt1, pt2) is the direction from pt2 toward pt1. Angles strictly between 180
        ' and 360 drop by 180, so a line gives the same value whichever way it is drawn.
        obj.Angle = GetLineAngle(pt1, pt2)
        If obj.Angle > 180 AndAlso obj.Angle < 360 Then
            obj.Angle -= 180
        End If

        ' Maps to a text angle in (-90, 90] with the sign reversed: 30 becomes -30, 150 becomes
        ' 30, and a vertical line becomes 90.
        If obj.Angle < 90 Then
            obj.Angle = -obj.Angle
        Else
            obj.Angle = (180 - obj.Angle)

        End If

        Dim mRAngle As Double = Math.Abs(obj.Angle) * Math.PI / 180
        ' Text size is estimated: width is character count times FontSize, and height is the given
        ' height plus 450.
        Dim mW As Integer = obj.TextStr.Length * FontSize
        Dim mH As Integer = height + 450
        ' Both branches start from the midpoint, step back half the width along the line and
        ' offset by mH across it. Example: pt1 (0,0), pt2 (1000,0), "AB", FontSize 100, height 50:
        ' 180 becomes 0, mW 200, mH 500, so X = 400 and Y = 500.
        If obj.Angle <= 0 Then

            obj.X = pt1.X + (pt2.X - pt1.X) / 2 - mW * Math.Cos(mRAngle) / 2 - mH * Math.Sin(mRAngle)
            obj.Y = pt1.Y + (pt2.Y - pt1.Y) / 2 + mH * Math.Cos(mRAngle) - mW * Math.Sin(mRAngle)
        Else
            obj.X = pt1.X + (pt2.X - pt1.X) / 2 + mH * Math.Sin(mRAngle) - mW * Math.Cos(mRAngle) / 2
            obj.Y = pt1.Y + (pt2.Y - pt1.Y) / 2 + mW * Math.Sin(mRAngle) + mH * Math.Cos(mRAngle)
        End If
    End Sub

#Region "求线的角度"
    ''' <summary>
    ''' The two directions of a line differ by 180, and this returns the lower one. Example:
    ''' (0,0)-(10,10) gives 45 and 225, so 45. Coincident points give 0.
    ''' </summary>
    Public Shared Function GetMixAngle(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble) As Double
        'pt1,pt2为线的两点，算得线的2个角度中较小的一个角度
        Dim DblAngle1, DblAngle2 As Double
        DblAngle1 = GetLineAngle(pt1, pt2)
        DblAngle2 = GetLineAngle(pt2, pt1)
        If DblAngle1 > DblAngle2 Then
            Return DblAngle2
        End If
        Return DblAngle1
    End Function

    ''' <summary>
    ''' Returns the higher direction, 225 for (0,0)-(10,10).
    ''' </summary>
    Public Shared Function GetMaxAngle(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble) As Double
        'pt1,pt2为线的两点，算得线的2个角度中较大的一个角度
        Dim DblAngle1, DblAngle2 As Double
        DblAngle1 = GetLineAngle(pt1, pt2)
        DblAngle2 = GetLineAngle(pt2, pt1)
        If DblAngle1 < DblAngle2 Then
            Return DblAngle2
        End If
        Return DblAngle1
    End Function

#End Region

#Region "点类型转换"
    ''' <summary>
    ''' 把pointdouble转换成Pointf
    ''' </summary>
    ''' <param name="pt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function PointDblToPointF(ByVal pt As PointDouble) As System.Drawing.PointF
        ' Narrows both coordinates to Single.
        Return New System.Drawing.PointF() With {.X = pt.X, .Y = pt.Y}
    End Function

    ''' <summary>
    ''' 把pointdouble转换成Point
    ''' </summary>
    ''' <param name="pt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function PointDblToPoint(ByVal pt As PointDouble) As System.Drawing.Point
        ' Implicit Double-to-Integer conversion rounds to the nearest integer, with halves to
        ' even, and throws OverflowException outside the Integer range; IsVisibelInPie depends on
        ' this.
        Return New System.Drawing.Point() With {.X = pt.X, .Y = pt.Y}
    End Function

    ''' <summary>
    ''' 把Point转换成pointdouble
    ''' </summary>
    ''' <param name="Pt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function PointToPointDbl(ByVal Pt As System.Drawing.Point) As CadLib.PointDouble
        Return New CadLib.PointDouble() With {.X = Pt.X, .Y = Pt.Y}
    End Function

#End Region

    ''' <summary>
    ''' 坐标转换
    ''' </summary>
    ''' <param name="pt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function PointDoubleToXYZ(ByVal pt As PointDouble) As PointDouble
        ' Divides both coordinates by 304.8; (609.6, 304.8) becomes (2, 1).
        Dim mPt As New PointDouble(pt.X / 304.8, pt.Y / 304.8)

        Return mPt
    End Function

#Region "线与线交点算法"


    ''' <summary>
    ''' Direction from Orig to pt in [0, 360). Coincident points give 0. Within 0.1 of Orig's
    ''' vertical line the result snaps to 90 or 270, tested first, and within 0.1 of the horizontal
    ''' line it snaps to 0 or 180. This keeps the slope division finite.
    ''' </summary>
    Public Shared Function GetLineAngle(ByVal pt As PointDouble, ByVal Orig As PointDouble) As Double
        '返回以Orig为原点，到pt的线的角度
        Dim pt1 As PointDouble = pt
        Dim Orig1 As PointDouble = Orig
        Dim mDeg As Double = 0
        Dim mTempPt As PointDouble
        If IsSamePoint(pt1, Orig1) = True Then
            Return 0
        End If
        If Math.Abs(pt1.X - Orig1.X) < 0.1 Then
            If pt1.Y > Orig1.Y Then
                Return 90
            Else
                Return 270
            End If
        End If
        If Math.Abs(pt1.Y - Orig1.Y) < 0.1 Then
            If pt1.X < Orig1.X Then
                Return 180
            Else
                Return 0
            End If
        End If
        Dim DblArcAng As Double = 0
        '正常的点关系，求角度
        DblArcAng = (Orig1.Y - pt1.Y) / (Orig1.X - pt1.X)
        Dim DblAngle As Double = 0
        DblAngle = Math.Atan(DblArcAng)
        DblAngle = DblAngle * 180 / Math.PI '一个角度
        mTempPt = New PointDouble() : mTempPt.X = pt1.X - Orig1.X : mTempPt.Y = pt1.Y - Orig1.Y
        If mTempPt.X > 0 And mTempPt.Y > 0 Then
            If DblAngle > 359.999 Then
                Return 0
            Else
                Return DblAngle
            End If
        ElseIf mTempPt.X < 0 And mTempPt.Y > 0 Then
            If DblAngle + 180 > 359.999 Then
                Return 0
            Else
                Return DblAngle + 180
            End If
        ElseIf mTempPt.X < 0 And mTempPt.Y < 0 Then
            If DblAngle + 180 > 359.999 Then
                Return 0
            Else
                Return DblAngle + 180
            End If
        Else
            If DblAngle + 360 > 359.999 Then
                Return 0
            Else
                Return DblAngle + 360
            End If

        End If
    End Function

    ''' <summary>
    ''' Same steps with PreciseV as the snapping tolerance; a smaller PreciseV snaps fewer points to
    ''' an axis.
    ''' </summary>
    Public Shared Function GetLineAngle(ByVal pt As PointDouble, ByVal Orig As PointDouble, ByVal PreciseV As Double) As Double
        '返回以Orig为原点，到pt的线的角度
        Dim pt1 As PointDouble = pt
        Dim Orig1 As PointDouble = Orig
        Dim mDeg As Double = 0
        Dim mTempPt As PointDouble
        If IsSamePoint(pt1, Orig1) = True Then
            Return 0
        End If
        If Math.Abs(pt1.X - Orig1.X) < PreciseV Then
            If pt1.Y > Orig1.Y Then
                Return 90
            Else
                Return 270
            End If
        End If
        If Math.Abs(pt1.Y - Orig1.Y) < PreciseV Then
            If pt1.X < Orig1.X Then
                Return 180
            Else
                Return 0
            End If
        End If
        Dim DblArcAng As Double = 0
        '正常的点关系，求角度
        DblArcAng = (Orig1.Y - pt1.Y) / (Orig1.X - pt1.X)
        Dim DblAngle As Double = 0
        DblAngle = Math.Atan(DblArcAng)
        DblAngle = DblAngle * 180 / Math.PI '一个角度
        mTempPt = New PointDouble() : mTempPt.X = pt1.X - Orig1.X : mTempPt.Y = pt1.Y - Orig1.Y
        If mTempPt.X > 0 And mTempPt.Y > 0 Then
            If DblAngle > 359.999 Then
                Return 0
            Else
                Return DblAngle
            End If
        ElseIf mTempPt.X < 0 And mTempPt.Y > 0 Then
            If DblAngle + 180 > 359.999 Then
                Return 0
            Else
                Return DblAngle + 180
            End If
        ElseIf mTempPt.X < 0 And mTempPt.Y < 0 Then
            If DblAngle + 180 > 359.999 Then
                Return 0
            Else
                Return DblAngle + 180
            End If
        Else
            If DblAngle + 360 > 359.999 Then
                Return 0
            Else
                Return DblAngle + 360
            End If

        End If
    End Function

    ''' <summary>
    ''' 点与直线的垂线交点
    ''' </summary>
    ''' <param name="pt">已知点</param>
    ''' <param name="linept1">直线上的点1</param>
    ''' <param name="linept2">直线上的点2</param>
    ''' <returns>垂线与直线的交点</returns>
    ''' <remarks></remarks>
    Public Shared Function NormalLineInterSect(ByVal pt As PointDouble, ByVal linept1 As PointDouble, ByVal linept2 As PointDouble) As PointDouble
        '求另外一个点到直线的垂线的交点
        NormalLineInterSect = New PointDouble()
        ' Foot of the perpendicular from pt to the infinite line through linept1 and linept2.
        ' Coincident line points return New PointDouble() unchanged.
        If IsSamePoint(linept1, linept2) = True Then
            Exit Function
        End If
        ' Lines within 0.1 of horizontal or vertical are solved directly, which keeps k1 and -1/k1
        ' finite.
        If Math.Abs(linept1.Y - linept2.Y) < 0.1 Then
            NormalLineInterSect.X = pt.X
            NormalLineInterSect.Y = linept1.Y
            Exit Function
        End If
        If Math.Abs(linept1.X - linept2.X) < 0.1 Then
            NormalLineInterSect.X = linept1.X
            NormalLineInterSect.Y = pt.Y
            Exit Function
        End If

        Dim dblk1, dblk2 As Double
        ' Example: line (0,0)-(10,10), pt (10,0): k1 1, k2 -1, and GetIntersection gives the foot
        ' (5,5).
        dblk1 = (linept1.Y - linept2.Y) / (linept1.X - linept2.X)
        dblk2 = -1 / dblk1
        NormalLineInterSect = GetIntersection(linept1, dblk1, pt, dblk2)

    End Function
    ''' <summary>
    ''' The centre is where the perpendicular bisectors of pt1–pt2 and pt2–pt3 meet, and the radius
    ''' is its distance to pt1. On failure OriginPt stays Nothing and Radius 0.
    ''' </summary>
    Public Shared Sub EnsureCircle(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByVal pt3 As PointDouble, _
                                   ByRef OriginPt As PointDouble, ByRef Radius As Double)

        '三点画圆，如果指定点在同一直线，则无传结果
        OriginPt = Nothing
        Radius = 0

        ' Any repeated point, by IsSamePoint, leaves those defaults.
        If IsSamePoint(pt1, pt2) Or IsSamePoint(pt2, pt3) Or IsSamePoint(pt1, pt3) Then
            '如果三点中，有相同的点，则返回空
            Exit Sub
        End If
        '求这三点组成的夹角
        Dim mAngle As Double = GetTowLinesAngle(pt1, pt2, pt3)

        '首先获得两点连线的中心，扩展一条线，它的垂直线也扩线。得到它们的2个垂足点，由这2个点，就可以确定圆心的位置
        '求第一点和第二点的中心
        Dim pt1pt2Mid As New PointDouble
        pt1pt2Mid.X = (pt1.X + pt2.X) / 2
        pt1pt2Mid.Y = (pt1.Y + pt2.Y) / 2
        '求第一点和第二点的中心垂线的其中一个垂足

        Dim pt1pt2bottomPt As New PointDouble

        '求中心垂线的另一个垂足，把中心垂线的另外一个角度扩线长点从而得到另外一个垂足=============================3
        pt1pt2bottomPt = GetExtendPt(pt1pt2Mid, GetLineAngle(pt1, pt2) + 90, 50000)
        Dim pt2pt3Mid As New PointDouble
        pt2pt3Mid.X = (pt2.X + pt3.X) / 2
        pt2pt3Mid.Y = (pt2.Y + pt3.Y) / 2
        '求第二点和第三点的中心垂线的其中一个垂足
        Dim pt2pt3Topt As PointDouble = GetExtendPt(pt2pt3Mid, GetLineAngle(pt2, pt3) + 90, 50000)
        '求两个垂线的交点
        Dim pt1pt2pt2pt3CenterPt As PointDouble = GetTowLineIntersecPt(pt1pt2Mid, pt1pt2bottomPt, pt2pt3Mid, pt2pt3Topt)
        ' A result that IsPtDblNothing reads as empty counts as no intersection.
        If IsPtDblNothing(pt1pt2pt2pt3CenterPt) Then
            '如果没有找到交点，则无法生成圆
            Exit Sub
        Else
            OriginPt = pt1pt2pt2pt3CenterPt
            Radius = CalcDistance(pt1pt2pt2pt3CenterPt, pt1)
        End If
    End Sub

#End Region

#Region "弧弧交点"

    ''' <summary>
    ''' Full-circle intersection into Ps: Nothing for no contact or concentric circles, one point
    ''' for tangency within 0.1, two points for a crossing.
    ''' </summary>
    Public Shared Sub GetTowArcIntersectPt(ByVal OriginPt1 As PointDouble, _
                                           ByVal Radius1 As Double, _
                                       ByVal OriginPt2 As PointDouble, _
                                           ByVal Radius2 As Double, _
                                       ByRef Ps() As PointDouble)

        Ps = Nothing
        If IsSamePoint(OriginPt1, OriginPt2) Then
            '当2圆为一圆时
            Exit Sub
        End If

        '求出2个圆的圆心距
        Dim mLen As Double = 0
        mLen = CalcDistance(OriginPt1, OriginPt2)
        ' Centres farther apart than the radius sum by over 0.1 are disjoint.
        If mLen - Radius1 - Radius2 > 0.1 Then
            '2既等圆,即如果2个圆的圆心距大于2个圆的半径之和,则无交点,既返回空
            Exit Sub
        End If
        ' Containment exits before the tangency test, so internal tangency is found only when the
        ' radius difference does not exceed the centre distance.
        If Math.Abs(Radius1 - Radius2) > mLen Then
            Exit Sub
        End If
        If Math.Abs(mLen - Radius1 - Radius2) < 0.1 _
                OrElse Math.Abs(mLen - (Math.Abs(Radius1 - Radius2))) < 0.1 Then
            '如果2个圆相切 
            '返回が2一个交点
            ReDim Ps(0)
            ' External tangency divides the centre line as Radius1 : Radius2. Example: (0,0) r 3
            ' and (5,0) r 2 give (3,0).
            If Math.Abs(mLen - Radius1 - Radius2) < 0.1 Then
                '如果2个圆外切，即一个圆在另一个圆组外面,
                Ps(0).X = OriginPt1.X + (OriginPt2.X - OriginPt1.X) * (Radius1 / (Radius1 + Radius2))
                Ps(0).Y = OriginPt1.Y + (OriginPt2.Y - OriginPt1.Y) * (Radius1 / (Radius1 + Radius2))
                ConstructPointdouble(Ps(0))
                Exit Sub
            End If

            Dim mAngle As Double = 0
            ' Internal tangency lies on the larger circle, toward the smaller centre. Example:
            ' (0,0) r 5 and (2,0) r 3 give (5,0).
            If Radius1 > Radius2 Then
                mAngle = GetLineAngle(OriginPt2, OriginPt1)
                Ps(0) = GetExtendPt(OriginPt1, mAngle, Radius1)
            Else
                mAngle = GetLineAngle(OriginPt1, OriginPt2)
                Ps(0) = GetExtendPt(OriginPt2, mAngle, Radius2)
            End If


            Exit Sub
        End If
        If mLen - Radius1 - Radius2 < -0.1 Then
            '如果2个圆相交，即一个圆有一部分在另一圆的里面
            '求2个圆的交集,首先求2圆连心线的垂直线与第一个圆的相交后点，然后求交点
            '先求第一圆心到两个圆心连线垂足的距离mfootlen
            Dim mfootlen As Double
            Dim mlen1 As Double = CalcDistance(OriginPt1, OriginPt2)
            ' mfootlen = (d² + r1² - r2²) / (2d) is centre 1's distance to the common chord's
            ' foot, and mlen1 becomes centre 2's distance to it.
            mfootlen = (mlen1 * mlen1 + Radius1 * Radius1 - Radius2 * Radius2) / mlen1 / 2

            mlen1 -= mfootlen '   mlen1 =圆心2,到2圆心连线的垂足的距离


            '求圆心1到两个圆心连线垂足点的坐标footpt,该垂足点在两个圆的圆心连线上
            Dim mAngle As Double = 0
            mAngle = GetLineAngle(OriginPt1, OriginPt2)

            Dim footpt As New PointDouble
            ' mAngle points from centre 2 toward centre 1, so the foot lies mlen1 from centre 2;
            ' seg is the half chord. Example: (0,0) r 5 and (8,0) r 5: foot (4,0), seg 3, Ps
            ' (4,-3) and (4,3).
            footpt = GetExtendPt(OriginPt2, mAngle, mlen1)

            '求圆心1到两个圆心连线垂足的距离seg
            Dim seg As Double = Math.Sqrt(Radius1 * Radius1 - mfootlen * mfootlen)
            ReDim Ps(1)
            '求2个交点
            Ps(0) = GetExtendPt(footpt, mAngle + 90, seg)
            Ps(1) = GetExtendPt(footpt, mAngle + 270, seg)

            Exit Sub
        End If

    End Sub

#Region "同端点弧弧交点"

    ''' <summary>
    ''' For concentric arcs with radii within 1, only a shared end point is reported, trying arc 1's
    ''' start against arc 2's end, then arc 1's end against arc 2's start. For distinct centres the
    ''' angles are ignored and the steps match the full-circle overload.
    ''' </summary>
    Public Shared Sub GetTowArcIntersectPt(ByVal OriginPt1 As PointDouble, _
                                     ByVal Radius1 As Double, ByVal StartAngle1 As Double, ByVal EndAngle1 As Double, _
                                      ByVal OriginPt2 As PointDouble, _
                                     ByVal Radius2 As Double, ByVal StartAngle2 As Double, ByVal EndAngle2 As Double, _
                                      ByRef Ps() As PointDouble)

        Ps = Nothing
        If IsSamePoint(OriginPt1, OriginPt2) Then
            '当2圆为一圆时
            If Math.Abs(Radius1 - Radius2) < 1 Then
                '半径基本相等，则为同一圆心同一半径，继续判断,
                '求1的起始点是否与2的终点相同
                Dim pt As PointDouble = GetExtendPt(OriginPt1, StartAngle1, Radius1)
                Dim pt2 As PointDouble = GetExtendPt(OriginPt2, EndAngle2, Radius2)
                If IsSamePoint(pt, pt2) Then
                    ReDim Ps(0)
                    Ps(0) = pt
                    Exit Sub
                End If
                '求1的终点是否与2的起始点相等
                pt = GetExtendPt(OriginPt1, EndAngle1, Radius1)
                pt2 = GetExtendPt(OriginPt2, StartAngle2, Radius2)
                If IsSamePoint(pt, pt2) Then
                    ReDim Ps(0)
                    Ps(0) = pt
                    Exit Sub
                End If

            End If
            Exit Sub
        End If

        '求出2个圆的圆心距
        Dim mLen As Double = 0
        mLen = CalcDistance(OriginPt1, OriginPt2)
        If mLen - Radius1 - Radius2 > 0.1 Then
            '2既等圆,即如果2个圆的圆心距大于2个圆的半径之和,则无交点,既返回空
            Exit Sub
        End If
        If Math.Abs(Radius1 - Radius2) > mLen Then
            Exit Sub
        End If
        If Math.Abs(mLen - Radius1 - Radius2) < 0.1 _
                OrElse Math.Abs(mLen - (Math.Abs(Radius1 - Radius2))) < 0.1 Then
            '如果2个圆相切 
            '返回が2一个交点
            ReDim Ps(0)
            If Math.Abs(mLen - Radius1 - Radius2) < 0.1 Then
                '如果2个圆外切，即一个圆在另一个圆组外面,
                Ps(0).X = OriginPt1.X + (OriginPt2.X - OriginPt1.X) * (Radius1 / (Radius1 + Radius2))
                Ps(0).Y = OriginPt1.Y + (OriginPt2.Y - OriginPt1.Y) * (Radius1 / (Radius1 + Radius2))
                ConstructPointdouble(Ps(0))
                Exit Sub
            End If

            Dim mAngle As Double = 0
            If Radius1 > Radius2 Then
                mAngle = GetLineAngle(OriginPt2, OriginPt1)
                Ps(0) = GetExtendPt(OriginPt1, mAngle, Radius1)
            Else
                mAngle = GetLineAngle(OriginPt1, OriginPt2)
                Ps(0) = GetExtendPt(OriginPt2, mAngle, Radius2)
            End If


            Exit Sub
        End If
        If mLen - Radius1 - Radius2 < -0.1 Then
            '如果2个圆相交，即一个圆有一部分在另一圆的里面
            '求2个圆的交集,首先求2圆连心线的垂直线与第一个圆的相交后点，然后求交点
            '先求第一圆心到两个圆心连线垂足的距离mfootlen
            Dim mfootlen As Double
            Dim mlen1 As Double = CalcDistance(OriginPt1, OriginPt2)
            mfootlen = (mlen1 * mlen1 + Radius1 * Radius1 - Radius2 * Radius2) / mlen1 / 2

            mlen1 -= mfootlen '   mlen1 =圆心2,到2圆心连线的垂足的距离


            '求圆心1到两个圆心连线垂足点的坐标footpt,该垂足点在两个圆的圆心连线上
            Dim mAngle As Double = 0
            mAngle = GetLineAngle(OriginPt1, OriginPt2)

            Dim footpt As New PointDouble
            footpt = GetExtendPt(OriginPt2, mAngle, mlen1)

            '求圆心1到两个圆心连线垂足的距离seg
            Dim seg As Double = Math.Sqrt(Radius1 * Radius1 - mfootlen * mfootlen)
            ReDim Ps(1)
            '求2个交点
            Ps(0) = GetExtendPt(footpt, mAngle + 90, seg)
            Ps(1) = GetExtendPt(footpt, mAngle + 270, seg)

            Exit Sub
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Meets the infinite line through pt1 and pt2 with the full circle. Ps is Nothing on a miss;
    ''' otherwise it holds two points, equal for a tangent.
    ''' </summary>
    Public Shared Sub GetArcLineIntersectPt(ByVal pt1 As PointDouble, _
                                            ByVal pt2 As PointDouble, _
                                        ByVal OriginPt As PointDouble, _
                                            ByVal Radius As Double, _
                                       ByVal sAng As Double, _
                                       ByVal eAng As Double, _
                                       ByRef Ps() As PointDouble)
        Ps = Nothing
        If IsSamePoint(pt1, pt2) Then
            '当两点为一点时
            Exit Sub
        End If
        Dim mLineK As Double = 0
        Dim mLineB As Double = 0
        Dim mArcA As Double = 0
        Dim mArcB As Double = 0
        ' For a line within 1 of vertical, x and y swap roles (x = k·y + b, centre swapped too) so
        ' k stays finite, and the roots swap back when stored.
        If Math.Abs(pt1.X - pt2.X) < 1 Then
            mLineK = (pt1.X - pt2.X) / (pt1.Y - pt2.Y)
            mLineB = pt1.X - mLineK * pt1.Y
            mArcA = OriginPt.Y : mArcB = OriginPt.X

        Else
            mLineK = (pt1.Y - pt2.Y) / (pt1.X - pt2.X)
            mLineB = pt1.Y - mLineK * pt1.X
            mArcA = OriginPt.X : mArcB = OriginPt.Y

        End If
        '求点到线的距离
        Dim Pndbl As Double = GetPtToLine(pt1, pt2, OriginPt)

        '得到相交线后，我们求出交点
        '求解有可能无解，所以验证是否有解
        Dim discriminant As Double = 0
        ' Substituting y = kx + b into (x - a)² + (y - c)² = R² gives (1 + k²)x² + (2k(b - c) -
        ' 2a)x + (b - c)² + a² - R² = 0. Within 1 of tangency the discriminant is forced to 0.
        If Math.Abs(Radius - Pndbl) < 1 Then
            '如果线与圆弧相切，则相交后算的交点不到1个，所以不用计算
            discriminant = 0
        Else

            discriminant = (2 * mLineK * (mLineB - mArcB) - 2 * mArcA) * (2 * mLineK * (mLineB - mArcB) - 2 * mArcA) - _
                4 * (1 + mLineK * mLineK) * ((mLineB - mArcB) * (mLineB - mArcB) + mArcA * mArcA - Radius * Radius)
        End If
        If discriminant < 0 Then
            '不存在点
            Exit Sub
        End If

        ReDim Ps(1)
        ' Example: centre (0,0), radius 5, line (-10,3)-(10,3): k 0, b 3, discriminant 64, x = ±4,
        ' so (4,3) and (-4,3).
        If Math.Abs(pt1.X - pt2.X) < 1 Then
            '如果线与y轴平行,则X为因变量
            Dim X1 As Double = (-(2 * mLineK * (mLineB - mArcB) - 2 * mArcA) + Math.Sqrt(discriminant)) / (2 * (1 + mLineK * mLineK))
            Dim Y1 As Double = mLineK * X1 + mLineB
            Ps(0) = New PointDouble(Y1, X1)
            ConstructPointdouble(Ps(0))
            X1 = (-(2 * mLineK * (mLineB - mArcB) - 2 * mArcA) - Math.Sqrt(discriminant)) / (2 * (1 + mLineK * mLineK))
            Y1 = mLineK * X1 + mLineB
            Ps(1) = New PointDouble(Y1, X1)

            ConstructPointdouble(Ps(1))
        Else
            '如果线与y轴不平行，y是因变量
            Dim X1 As Double = (-(2 * mLineK * (mLineB - mArcB) - 2 * mArcA) + Math.Sqrt(discriminant)) / (2 * (1 + mLineK * mLineK))
            Dim Y1 As Double = mLineK * X1 + mLineB
            Ps(0) = New PointDouble(X1, Y1)
            ConstructPointdouble(Ps(0))
            X1 = (-(2 * mLineK * (mLineB - mArcB) - 2 * mArcA) - Math.Sqrt(discriminant)) / (2 * (1 + mLineK * mLineK))
            Y1 = mLineK * X1 + mLineB
            Ps(1) = New PointDouble(X1, Y1)
            ConstructPointdouble(Ps(1))
        End If


        ' A root exactly at (0,0) is stored as (0.01, 0.01) so that IsPtDblNothing does not read
        ' it as empty.
        Dim mArrs() As CadLib.PointDouble = Nothing
        If Not Ps Is Nothing Then
            For Each pt In Ps
                If mArrs Is Nothing Then
                    ReDim mArrs(0)
                Else
                    ReDim Preserve mArrs(mArrs.Length)
                End If
                If IsPtDblNothing(pt) Then
                    mArrs(mArrs.Length - 1) = New CadLib.PointDouble(0.01, 0.01)
                Else
                    mArrs(mArrs.Length - 1) = pt
                End If
            Next
        End If
        Ps = mArrs

    End Sub

#End Region

#Region "线线交点"
    ''' <summary>
    ''' Only exact zeros count, so a real point at the origin also reads as empty.
    ''' </summary>
    Public Shared Function IsPtDblNothing(ByVal pt As PointDouble) As Boolean
        If pt.X = 0 AndAlso pt.Y = 0 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Lines are given as point and slope, and Double.MaxValue marks a vertical line. Equal anchor
    ''' points return that point, even for parallel lines.
    ''' </summary>
    Public Shared Function GetIntersection(ByVal line1pt As PointDouble, ByVal k1 As Double, _
                             ByVal line2pt As PointDouble, ByVal k2 As Double) As PointDouble
        If IsSamePoint(line1pt, line2pt) Then
            Return line1pt
        End If
        Dim Result As New PointDouble
        ' Two vertical lines return Nothing, even if they coincide.
        If k1 = Double.MaxValue And k2 = Double.MaxValue Then
            '两条线都与y轴平行，都是垂线，平行是不相交的。即使是一条线
            Return Nothing
        End If
        If k1 = Double.MaxValue Then
            '如果k1是垂线
            If Math.Abs(line1pt.X - line2pt.X) < 0.1 Then
                Return line2pt
            Else
                Result.X = line1pt.X
                Result.Y = line2pt.Y + k2 * (line1pt.X - line2pt.X)
                ConstructPointdouble(Result)
                Return Result
            End If
        End If
        '如果第二条线是垂线,则x就等于直线上的任一点的x值，y由第一条直线求得。
        If k2 = Double.MaxValue Then
            If Math.Abs(line1pt.X - line2pt.X) < 0.1 Then
                Return line1pt
            Else
                Result.X = line2pt.X
                Result.Y = line1pt.Y + k1 * (line2pt.X - line1pt.X)
                ConstructPointdouble(Result)
                Return Result
            End If
        End If
        '求2条直线的交点
        '如果两直线上的点都重合，则k1=k2,平行，也无交集
        If Math.Abs(k1 - k2) < 0.001 Then
            Return Nothing
        End If

        ' Solves y1 + k1(x - x1) = y2 + k2(x - x2). Example: (0,0) slope 2 and (0,3) slope -1 give
        ' X = -3 / -3 = 1 and Y = 6 / 3 = 2.
        Result.X = (k2 * line2pt.X - k1 * line1pt.X _
                + line1pt.Y - line2pt.Y) _
                / (k2 - k1)
        Result.Y = ((line1pt.X - line2pt.X) * k1 * k2 _
                + k1 * line2pt.Y - k2 * line1pt.Y) _
                / (k1 - k2)
        ConstructPointdouble(Result)
        Return Result

    End Function

#End Region


End Class
