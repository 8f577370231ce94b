' Adjusts section components where they meet poles and other components, and extends the end spans
' of beams over core beams. OneCrossCoverPoleside stretches a straight or arc component so that it
' runs through a pole outline. GetBrickWallCoreWallPt and GetTowObjPtConnect each work out one
' joint point between two components from their location points, bulges and half widths, and
' return it only when it lies inside a judge polyline supplied by the caller. BeamCoverCoreBeam
' walks listBeamBox and, for the first and last span of each beam, lets SpanCover search ever
' wider radii around the span end before handing what it finds to the SpanCover overload. The
' shared state read here is PubModule.m_DbM.CptCadObj, listBeamBox and currFloor.
Imports System.Collections.Generic
Imports ZenriRen.Base
Imports CxFmCommon.Component
Imports CxFmCommon.Consts
Imports CxFmCommon.GraphicStyle
Imports CxFmCommon.Plugins
Imports CxFmCommon.Wcf
Imports CxFmCommon.Wcf.Client
Imports RenraRio
Imports RenraRio.FuncDM
Imports RenraRio.XDbInstance
Imports RenraRio.XElementCreate
Imports CxFmFunction.MathHelpers
Imports CxFmLib.CommandHelper
Imports CxFmLib.ComponentSelectHelper
Imports CxFmLib.ModifyHelper
Imports CxFmLib.PickHelper
Imports CxFmLib.RibbonCommand
Imports CxFmUIDM
Imports CxFmUIDM.FuncDM
Imports CxFmUIDM.FuncDM.BaseOperateDM
Imports CxFmUIDM.FuncDM.DrawDM
Imports CxFmUIDM.FuncDM.GeometryDM
Imports Geometry
Imports Geometry.Pub
Imports MxDrawXLib
Imports NetExtension
Imports System
Imports System.Linq
Imports CadLib
Imports System.Windows.Forms
Imports CxFmCommon.Models
Imports CxFmToolDM.FuncDM
Imports CxFmCommon.Vcil
Imports CxFmToolDM
Imports CxFmFunction.GeometryHelpers
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase
Imports CxFmFunction
Imports CxFmFunctionLibraryDM.FuncDM
Imports RaldaZa.MxBase.MxMath.PolylineUtil
Imports BelneVia.Geometry

Namespace CxFmLib
    Partial Public Class SetClose

#Region "截面构件接图(墙盖柱)"

        ''' <summary>
        ''' Stretches cross across polePath. A straight component is reset to the farthest pair
        ''' among its ends and its two pole crossings. An arc is swept past whichever single end
        ''' lies in the pole, out to the farthest crossing on that side. Any other layout leaves the
        ''' component as it was.
        ''' </summary>
        Private Sub OneCrossCoverPoleside(cross As MxDrawCustomEntity, polePath As MxDrawPolyline)
            Dim bulge = RenraRio.XComponentParam.GetCurveComponentBulge(cross)
            Dim arrcrosspts = RenraRio.XComponentParam.GetCurveComponentLocationPoints(cross)
            ' A zero bulge means the two location points are the ends of a straight segment; any
            ' other bulge describes an arc between them.
            If bulge = 0 Then
                Dim PtList = PolylineUtil.GetIntersectPointWithLine(polePath, arrcrosspts(0), arrcrosspts(1), True)
                If PtList Is Nothing Then Return
                ' Only a crossing of exactly two points is handled, so a tangent touch or an
                ' outline hit three or more times leaves the component untouched.
                If PtList.Count <> 2 Then Return
                Dim distance1 = GeometryMath.CalcDistance(arrcrosspts(0), arrcrosspts(1), False)
                Dim k As MxDrawPoint() = Nothing
                k = New MxDrawPoint(3) {}
                k(0) = arrcrosspts(0)
                k(1) = arrcrosspts(1)
                k(2) = PtList(0)
                k(3) = PtList(1)
                ' The four candidates are both ends plus both crossings, so the farthest pair is
                ' never shorter than the component. Example: ends (0,0) and (1000,0) with
                ' crossings at x=900 and x=1200 give (0,0)-(1200,0), which lengthens the component
                ' by 200 to the pole's far side.
                Dim MaxLenPts = GeometryMath.GetMaxLenTwoPoint(k)
                Dim lenpt = GeometryMath.CalcDistance(MaxLenPts(0), MaxLenPts(1), False)
                If lenpt > distance1 - 2 Then
                    RenraRio.XComponentParam.SetCurveComponentLocationPoints(cross, MaxLenPts(0), MaxLenPts(1), 0)
                End If
            Else
                Dim arc = MxGraphic.GraphicConstruct.ConstructArc(PubModule.m_DbM.CptCadObj, arrcrosspts(0), arrcrosspts(1), bulge)
                If arc Is Nothing Then Return
                Dim PtList = arc.IntersectWith(polePath, 1)
                If PtList Is Nothing Then Return
                ' Angle is the arc's own sweep from start to end about its center. Crossings are
                ' measured against it so that only points outside the existing arc can be chosen.
                Dim Angle = GeometryMath.GetTwoLineRotateAngle(arc.GetStartPoint, arc.Center, arc.GetEndPoint)
                Dim TargetFlag = ptCanSelPole(arc.GetStartPoint, polePath)
                Dim TargetFlag1 = ptCanSelPole(arc.GetEndPoint, polePath)
                If TargetFlag = TargetFlag1 Then Return '起点和终点都能选中或都没选中，则直接退出
                ' The start lies in the pole, so the arc is lengthened backwards past its start
                ' while its end stays where it is.
                If TargetFlag Then
                    Dim TargetPt As MxDrawPoint = Nothing
                    Dim MaxAngle As Double = Double.MinValue
                    For i As Integer = 0 To PtList.Count - 1
                        Dim Angle2 = GeometryMath.GetTwoLineRotateAngle(PtList(i), arc.Center, arc.GetEndPoint)
                        ' Keeping only crossings whose angle to the end is at least the full sweep
                        ' leaves points at or beyond the start, and the largest of them is the
                        ' farthest crossing. Example: with a sweep of 90°, crossings at 100° and
                        ' 120° from the end pick the 120° one.
                        If Angle2 >= Angle Then
                            If Angle2 > MaxAngle Then
                                MaxAngle = Angle2
                                TargetPt = PtList(i)
                            End If
                        End If
                    Next
                    If Not TargetPt Is Nothing Then
                        ' A target within 0.1 of the current start means the arc already reaches
                        ' it, so the component is not rewritten.
                        If Not arc.GetStartPoint.IsEqualTo(TargetPt, 0.1) Then
                            ' The new curve is given by three points: it keeps the original end,
                            ' passes through the old start and finishes at the target.
                            Dim NewPl = PolylineUtil.NewPolyline(arc.GetEndPoint, arc.GetStartPoint, TargetPt)
                            If Not NewPl Is Nothing Then
                                RenraRio.XComponentParam.SetCurveComponentLocationPoints(cross, NewPl)
                            End If
                        End If
                    End If
                Else
                    ' The end lies in the pole, so the same search runs mirrored: angles are
                    ' measured from the start to each crossing, and the arc is lengthened past its
                    ' end.
                    Dim TargetPt As MxDrawPoint = Nothing
                    Dim MaxAngle As Double = Double.MinValue
                    For i As Integer = 0 To PtList.Count - 1
                        Dim Angle2 = GeometryMath.GetTwoLineRotateAngle(arc.GetStartPoint, arc.Center, PtList(i))
                        If Angle2 >= Angle Then
                            If Angle2 > MaxAngle Then
                                MaxAngle = Angle2
                                TargetPt = PtList(i)
                            End If
                        End If
                    Next
                    If Not TargetPt Is Nothing Then
                        If Not arc.GetEndPoint.IsEqualTo(TargetPt, 0.1) Then
                            Dim NewPl = PolylineUtil.NewPolyline(arc.GetStartPoint, arc.GetEndPoint, TargetPt)
                            If Not NewPl Is Nothing Then
                                RenraRio.XComponentParam.SetCurveComponentLocationPoints(cross, NewPl)
                            End If
                        End If
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Finds where Obj1's axis meets Obj2's outline and returns that point only if it also lies
        ''' inside judgePolyline. A straight Obj1 against a parallel straight Obj2 uses projection
        ''' instead of intersection. Nothing is intersected when Obj1 is an arc and Obj2 is curved.
        ''' </summary>
        Private Function GetBrickWallCoreWallPt(Obj1 As MxDrawCustomEntity, Obj2 As MxDrawCustomEntity, judgePolyline As MxDrawPolyline) As MxDrawPoint
            ' tmpProfile is Obj2's outline, and the intersections below are taken against it
            ' rather than against Obj2's axis.
            Dim tmpProfile = RenraRio.XComponentParam.GetComponentProfle(PubModule.m_DbM.CptCadObj, Obj2)
            Dim Bulge1 = RenraRio.XComponentParam.GetCurveComponentBulge(Obj1)
            Dim Bulge2 = RenraRio.XComponentParam.GetCurveComponentBulge(Obj2)
            Dim ptBaseLst1 = RenraRio.XComponentParam.GetCurveComponentLocationPoints(Obj1)
            Dim ptBaseLst2 = RenraRio.XComponentParam.GetCurveComponentLocationPoints(Obj2)

            ' These are half widths: two parallel components overlap sideways when their axes are
            ' closer than w1 + w2.
            Dim w1 = RenraRio.XComponentParam.GetCurveComponentWith(PubModule.m_DbM.CptCadObj, Obj1.ObjectID) / 2
            Dim w2 = RenraRio.XComponentParam.GetCurveComponentWith(PubModule.m_DbM.CptCadObj, Obj2.ObjectID) / 2
            Dim crossPt As MxDrawPoint = New MxDrawPointClass()

            If Bulge1 = 0 Then
                Dim ent = New MxDrawLineClass
                ent.StartPoint = ptBaseLst1(0)
                ent.EndPoint = ptBaseLst1(1)
                If Bulge2 = 0 Then
                    Dim colinear = GeometryMath.IsParallel(ptBaseLst1(0), ptBaseLst1(1), ptBaseLst2(0), ptBaseLst2(1), 0.001, False)
                    If colinear Then
                        '延x方向垂直方向平移w2，如果还能与另一芯墙相交，则采用与端点近的那个
                        'distance垂足点与line端点的距离，如果大于两者的宽度则说明不能相交
                        Dim ptTemp = GeometryMath.GetPedalPoint(ptBaseLst1(0), ptBaseLst2(0), ptBaseLst2(1))
                        ' dis is the perpendicular offset between the two parallel axes. Example:
                        ' widths 200 and 300 give w1 + w2 = 250, so axes 150 apart overlap and
                        ' axes 300 apart return Nothing.
                        Dim dis = GeometryMath.CalcDistance(ptTemp, ptBaseLst1(0), False)
                        If dis < w1 + w2 Then
                            Dim dis1 = GeometryMath.CalcDistance(ptBaseLst2(0), ptBaseLst1(0), False)
                            Dim dis2 = GeometryMath.CalcDistance(ptBaseLst2(1), ptBaseLst1(0), False)
                            ' dis1 > dis2 means Obj2's end is nearer Obj1's start, so the Obj2
                            ' endpoint nearer Obj1's start is the one projected onto Obj1's axis
                            ' as the joint.
                            If dis1 > dis2 Then
                                crossPt = GeometryMath.GetPedalPoint(ptBaseLst2(1), ptBaseLst1(0), ptBaseLst1(1))
                            Else
                                crossPt = GeometryMath.GetPedalPoint(ptBaseLst2(0), ptBaseLst1(0), ptBaseLst1(1))
                            End If
                        Else
                            Return Nothing
                        End If
                    Else
                        ' Of all crossings between Obj1's line and Obj2's outline, the one nearest
                        ' Obj1's start is taken.
                        Dim ptList = tmpProfile.IntersectWith(ent, 2)
                        If ptList IsNot Nothing Then
                            Dim min = Double.MaxValue
                            For i = 0 To ptList.Count - 1
                                Dim disTemp = GeometryMath.CalcDistance(ptList(i), ptBaseLst1(0), False)
                                If disTemp < min Then
                                    min = disTemp
                                    crossPt = ptList(i)
                                End If
                            Next
                        End If
                    End If
                Else
                    ' A curved Obj2 against a straight Obj1 uses the same nearest-crossing rule
                    ' against the outline, so Obj2's bulge plays no further part.
                    Dim ptList = tmpProfile.IntersectWith(ent, 2)
                    If ptList IsNot Nothing Then
                        Dim min = Double.MaxValue
                        For i = 0 To ptList.Count - 1
                            Dim disTemp = GeometryMath.CalcDistance(ptList(i), ptBaseLst1(0), False)
                            If disTemp < min Then
                                min = disTemp
                                crossPt = ptList(i)
                            End If
                        Next
                    End If
                End If
            Else    'Obj1是弧形,先求出弧形上的点,再和Obj2的多边形求交点
                Dim arc = New MxDrawArcClass()
                arc = MxGraphic.GraphicConstruct.ConstructArc(PubModule.m_DbM.CptCadObj, ptBaseLst1(0), ptBaseLst1(1), Bulge1)
                Dim xarc = New BelneVia.Geometry.CxArc(arc)
                If Bulge2 = 0 Then
                    ' The outline is split into segments, and each segment is intersected with
                    ' Obj1's arc. Only hits that IsPointInPolygon2 places in the outline at
                    ' tolerance 1 are kept.
                    Dim lineList = PolylineUtil.ToLines(tmpProfile)
                    Dim ptList As New List(Of MxDrawPoint)
                    For Each line In lineList
                        Dim ptArray() As MxDrawPoint = Nothing
                        GetArcLineIntersectPt(line.StartPoint, line.EndPoint, xarc.Center, xarc.Radius, xarc.StartAngle, xarc.EndAngle, ptArray)
                        If ptArray IsNot Nothing Then
                            For i = 0 To ptArray.Length - 1
                                If PolylineUtil.IsPointInPolygon2(ptArray(i), tmpProfile, 1) Then ptList.Add(ptArray(i))
                            Next
                        End If
                    Next

                    ' The kept hit nearest Obj1's start becomes the candidate, just as in the
                    ' straight cases.
                    Dim dis = Double.MaxValue
                    If ptList IsNot Nothing Then
                        For i = 0 To ptList.Count - 1
                            Dim disTemp = GeometryMath.CalcDistance(ptList(i), ptBaseLst1(0), False)
                            If disTemp < dis Then
                                dis = disTemp
                                crossPt = ptList(i)
                            End If
                        Next
                    End If
                End If
            End If

            If crossPt Is Nothing Then
                Return Nothing
            Else
                ' The candidate is returned only when it falls within judgePolyline at tolerance
                ' 1, so a joint outside that area yields Nothing.
                If PolylineUtil.IsPointInPolygon2(crossPt, judgePolyline, 1) Then Return crossPt Else Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Finds a joint point between two component axes that lies in judgePolyline. Candidates
        ''' are gathered into PtList for each geometry case, and the first one inside judgePolyline
        ''' is returned. IsParallel and isConnect are only ever set to True here and never cleared,
        ''' so callers must reset them before each call.
        ''' </summary>
        Private Function GetTowObjPtConnect(Obj1 As MxDrawCustomEntity, Obj2 As MxDrawCustomEntity, judgePolyline As MxDrawPolyline, ByRef IsParallel As Boolean, ByRef isConnect As Boolean) As MxDrawPoint
            Dim Bulge1 = RenraRio.XComponentParam.GetCurveComponentBulge(Obj1)
            Dim Bulge2 = RenraRio.XComponentParam.GetCurveComponentBulge(Obj2)
            Dim ptBaseLst1 = RenraRio.XComponentParam.GetCurveComponentLocationPoints(Obj1)
            Dim ptBaseLst2 = RenraRio.XComponentParam.GetCurveComponentLocationPoints(Obj2)
            Dim w1 = RenraRio.XComponentParam.GetCurveComponentWith(PubModule.m_DbM.CptCadObj, Obj1.ObjectID) / 2
            Dim w2 = RenraRio.XComponentParam.GetCurveComponentWith(PubModule.m_DbM.CptCadObj, Obj2.ObjectID) / 2
            Dim PtList As MxDrawPoint() = Nothing
            If Bulge1 = 0 Then
                If Bulge2 = 0 Then
                    ' Both axes are straight and lie on one line within tolerance 1.
                    If GeometryMath.IsTwoLineColinear(ptBaseLst1(0), ptBaseLst1(1), ptBaseLst2(0), ptBaseLst2(1), 1) Then

                        Dim compName1 = RenraRio.XComponentParam.GetComponentFullName(PubModule.m_DbM.CptCadObj, Obj1.ObjectID)
                        Dim compName2 = RenraRio.XComponentParam.GetComponentFullName(PubModule.m_DbM.CptCadObj, Obj2.ObjectID)
                        ' When both the half widths and the full names match, Obj2's endpoint
                        ' farther from Obj1's start is returned at once with isConnect set. This
                        ' path skips the judgePolyline test and leaves IsParallel untouched.
                        If w1 = w2 AndAlso compName1 = compName2 Then '描述相同宽度相同也相连接，脱开的T型铺两个芯样式
                            Dim dis1 = GeometryMath.CalcDistance(ptBaseLst2(0), ptBaseLst1(0), False)
                            Dim dis2 = GeometryMath.CalcDistance(ptBaseLst2(1), ptBaseLst1(0), False)
                            ReDim PtList(0)
                            If dis1 > dis2 Then
                                PtList(0) = ptBaseLst2(0)
                            Else
                                PtList(0) = ptBaseLst2(1)
                            End If
                            isConnect = True
                            Return PtList(0)
                        Else
                            ' Otherwise, an Obj2 endpoint that is already inside judgePolyline
                            ' becomes the single candidate, and the start is checked first.
                            If PolylineUtil.IsPointInPolygon2(ptBaseLst2(0), judgePolyline, 1) Then
                                ReDim PtList(0)
                                PtList(0) = ptBaseLst2(0)
                            ElseIf PolylineUtil.IsPointInPolygon2(ptBaseLst2(1), judgePolyline, 1) Then
                                ReDim PtList(0)
                                PtList(0) = ptBaseLst2(1)
                            Else
                                ' With neither endpoint inside, dis1 > dis2 means Obj1's end is
                                ' nearer Obj2's start, so the candidates are midpoints between
                                ' each Obj2 endpoint and that end. Example: Obj1 (0,0)-(100,0) and
                                ' Obj2 (300,0)-(400,0) give (200,0) and (250,0).
                                Dim dis1 = GeometryMath.CalcDistance(ptBaseLst1(0), ptBaseLst2(0), False)
                                Dim dis2 = GeometryMath.CalcDistance(ptBaseLst1(1), ptBaseLst2(0), False)
                                If dis1 > dis2 Then
                                    ReDim PtList(1)
                                    PtList(0) = GeometryMath.GetCenterPoint(ptBaseLst2(0), ptBaseLst1(1))
                                    PtList(1) = GeometryMath.GetCenterPoint(ptBaseLst2(1), ptBaseLst1(1))
                                Else
                                    ReDim PtList(1)
                                    PtList(0) = GeometryMath.GetCenterPoint(ptBaseLst2(0), ptBaseLst1(0))
                                    PtList(1) = GeometryMath.GetCenterPoint(ptBaseLst2(1), ptBaseLst1(0))
                                End If
                            End If
                        End If
                        IsParallel = True

                    ElseIf GeometryMath.IsParallel(ptBaseLst1(0), ptBaseLst1(1), ptBaseLst2(0), ptBaseLst2(1), 0.001, False) Then
                        ' These are the feet of Obj2's endpoints on Obj1's axis, and the distance
                        ' from ptTemp1 to Obj2's start is the offset between the parallel axes.
                        Dim ptTemp1 = GeometryMath.GetPedalPoint(ptBaseLst2(0), ptBaseLst1(0), ptBaseLst1(1))
                        Dim ptTemp2 = GeometryMath.GetPedalPoint(ptBaseLst2(1), ptBaseLst1(0), ptBaseLst1(1))
                        Dim dis = GeometryMath.CalcDistance(ptTemp1, ptBaseLst2(0), False)
                        ' Overlap is tested with a margin of 1, so half widths of 100 and 100 need
                        ' an offset under 199. Otherwise PtList stays Nothing, IsParallel still
                        ' becomes True, and the result is Nothing.
                        If dis < w1 + w2 - 1 Then
                            If PolylineUtil.IsPointInPolygon2(ptTemp1, judgePolyline, 1) Then
                                ReDim PtList(0)
                                PtList(0) = ptTemp1
                            ElseIf PolylineUtil.IsPointInPolygon2(ptTemp2, judgePolyline, 1) Then
                                ReDim PtList(0)
                                PtList(0) = ptTemp2
                            Else
                                ' With neither foot inside, midpoints between each foot and the
                                ' Obj1 end nearer ptTemp1 are tried in turn. If neither midpoint
                                ' lies in judgePolyline, PtList stays Nothing.
                                Dim dis1 = GeometryMath.CalcDistance(ptBaseLst1(0), ptTemp1, False)
                                Dim dis2 = GeometryMath.CalcDistance(ptBaseLst1(1), ptTemp1, False)
                                If dis1 > dis2 Then
                                    Dim ptTemp3, ptTemp4 As MxDrawPoint
                                    ptTemp3 = GeometryMath.GetCenterPoint(ptTemp1, ptBaseLst1(1))
                                    ptTemp4 = GeometryMath.GetCenterPoint(ptTemp2, ptBaseLst1(1))
                                    If PolylineUtil.IsPointInPolygon2(ptTemp3, judgePolyline, 1) Then
                                        ReDim PtList(0)
                                        PtList(0) = ptTemp3
                                    ElseIf PolylineUtil.IsPointInPolygon2(ptTemp4, judgePolyline, 1) Then
                                        ReDim PtList(0)
                                        PtList(0) = ptTemp4
                                    End If
                                Else
                                    Dim ptTemp3, ptTemp4 As MxDrawPoint
                                    ptTemp3 = GeometryMath.GetCenterPoint(ptTemp1, ptBaseLst1(0))
                                    ptTemp4 = GeometryMath.GetCenterPoint(ptTemp2, ptBaseLst1(0))
                                    If PolylineUtil.IsPointInPolygon2(ptTemp3, judgePolyline, 1) Then
                                        ReDim PtList(0)
                                        PtList(0) = ptTemp3
                                    ElseIf PolylineUtil.IsPointInPolygon2(ptTemp4, judgePolyline, 1) Then
                                        ReDim PtList(0)
                                        PtList(0) = ptTemp4
                                    End If
                                End If
                            End If
                        End If
                        IsParallel = True

                    Else
                        ' Non-parallel straight axes use their intersection point directly, and
                        ' Nothing from GetTwoLineIntersectPoint ends the search.
                        Dim pntInt = GeometryMath.GetTwoLineIntersectPoint(ptBaseLst1(0), ptBaseLst1(1), ptBaseLst2(0), ptBaseLst2(1))
                        If pntInt Is Nothing Then Return Nothing
                        ReDim PtList(0)
                        PtList(0) = pntInt
                    End If
                Else
                    Dim xarc = New MxDrawArcClass()
                    xarc = MxGraphic.GraphicConstruct.ConstructArc(PubModule.m_DbM.CptCadObj, ptBaseLst2(0), ptBaseLst2(1), Bulge2)
                    Dim arc = New BelneVia.Geometry.CxArc(xarc)
                    ' GetArcLineIntersectPt fills PtList through its last argument with the points
                    ' where Obj1's line crosses Obj2's arc.
                    GetArcLineIntersectPt(ptBaseLst1(0), ptBaseLst1(1), arc.Center, arc.Radius, arc.StartAngle, arc.EndAngle, PtList)
                End If
            Else
                Dim xarc1 = New MxDrawArcClass()
                xarc1 = MxGraphic.GraphicConstruct.ConstructArc(PubModule.m_DbM.CptCadObj, ptBaseLst1(0), ptBaseLst1(1), Bulge1)
                Dim arc1 = New BelneVia.Geometry.CxArc(xarc1)
                Dim mainCenter = arc1.Center
                Dim mainRadius = arc1.Radius
                Dim mainStartAngle = arc1.StartAngle
                Dim mainEndAngle = arc1.EndAngle
                If Bulge2 = 0 Then
                    GetArcLineIntersectPt(ptBaseLst2(0), ptBaseLst2(1), mainCenter, mainRadius, mainStartAngle, mainEndAngle, PtList)
                Else
                    Dim arc2 = New MxDrawArcClass()
                    arc2 = MxGraphic.GraphicConstruct.ConstructArc(PubModule.m_DbM.CptCadObj, ptBaseLst2(0), ptBaseLst2(1), Bulge2)
                    ' For two arcs, one or two intersections all become candidates, and any other
                    ' count leaves PtList Nothing.
                    Dim ptArray = xarc1.IntersectWith(arc2, 3)
                    If ptArray IsNot Nothing Then
                        If ptArray.Count = 1 Then
                            ReDim PtList(0)
                            PtList(0) = ptArray(0)
                        ElseIf ptArray.Count = 2 Then
                            ReDim PtList(1)
                            PtList(0) = ptArray(0)
                            PtList(1) = ptArray(1)
                        End If
                    End If
                End If
            End If
            If PtList Is Nothing Then
                Return Nothing
            Else
                ' Candidates are tested in array order, so in the colinear midpoint case the one
                ' built from Obj2's start wins when both qualify.
                For i = 0 To PtList.Length - 1
                    If PolylineUtil.IsPointInPolygon2(PtList(i), judgePolyline, 1) Then Return PtList(i)
                Next
                Return Nothing
            End If
        End Function

#End Region

        ''' <summary>
        ''' For every beam box, the first span is covered at its start point and the last span at
        ''' its end point, so a beam with one span has span 0 treated at both ends. CType throws
        ''' when the created instance is not an XInstanceBeam.
        ''' </summary>
        Public Sub BeamCoverCoreBeam()
            For Each box As ComponentBox In listBeamBox
                Dim inst As XInstance = XElementCreate.CreateAttrBase(PubModule.m_DbM.CptCadObj, box.mEntity)
                Dim beam = CType(inst, XInstanceBeam)
                SpanCover(beam.GetLocationCuve(), beam.GetSpan(0), True)
                SpanCover(beam.GetLocationCuve(), beam.GetSpan(beam.SpanCount - 1), False)
                beam.GetEntity().AssertWriteEnabled()
            Next
        End Sub

        ''' <summary>
        ''' Looks around one end of span for beams and core beams and passes them to the
        ''' four-argument SpanCover overload. The search radius starts at 99 and grows to 200 and
        ''' then 300 while the only thing found is a single core beam. An end with no core beam, or
        ''' one where FilterCusByPoint returns True for nearby columns, is left unchanged.
        ''' </summary>
        Private Sub SpanCover(beamPolyline As MxDrawPolyline, span As XInstanceBaseBeamSpan, isFirst As Boolean)
            Dim columnFilter = "" & currFloor & ""
            Dim beamFilter = "" & currFloor & ""
            Dim coreBeamFilter = "" & currFloor & ""
            Dim pt As MxDrawPoint = New MxDrawPointClass()
            ' isFirst selects which end of the span is examined: its start for the first span, its
            ' end for the last.
            If isFirst Then
                pt = span.StartPt
            Else
                pt = span.EndPt
            End If
            ' Columns are searched first within radius 300, and if FilterCusByPoint returns True
            ' for them the span end is skipped entirely.
            Dim columnList = GraphicFilter.GetEntityOfPoint(pt, 300, columnFilter, "", False)
            If FilterCusByPoint(pt, columnList) Then Return
            Dim beamList = GraphicFilter.GetEntityOfPoint(pt, 99, beamFilter, "", False)
            Dim coreBeamList = GraphicFilter.GetEntityOfPoint(pt, 99, coreBeamFilter, "", False)
            ' FilterCusByPolyline prunes each list against the point using the same radius that
            ' gathered it.
            FilterCusByPolyline(pt, 99, beamList)
            FilterCusByPolyline(pt, 99, coreBeamList)
            If coreBeamList.Count = 0 Then Return
            ' A lone core beam with no beam does not settle the case, so the search widens. Any
            ' other mix with at least one core beam is handed over at once; for example, 0 beams
            ' and 2 core beams at radius 99 go straight to the overload.
            If beamList.Count = 0 AndAlso coreBeamList.Count = 1 Then
                beamList = GraphicFilter.GetEntityOfPoint(pt, 200, beamFilter, "", False)
                coreBeamList = GraphicFilter.GetEntityOfPoint(pt, 200, coreBeamFilter, "", False)
                FilterCusByPolyline(pt, 200, beamList)
                FilterCusByPolyline(pt, 200, coreBeamList)
                If coreBeamList.Count = 0 Then Return
                If beamList.Count = 0 AndAlso coreBeamList.Count = 1 Then
                    beamList = GraphicFilter.GetEntityOfPoint(pt, 300, beamFilter, "", False)
                    coreBeamList = GraphicFilter.GetEntityOfPoint(pt, 300, coreBeamFilter, "", False)
                    FilterCusByPolyline(pt, 300, beamList)
                    FilterCusByPolyline(pt, 300, coreBeamList)
                    If coreBeamList.Count = 0 Then Return
                    ' At the widest radius of 300, the lone-core-beam case stops here instead of
                    ' widening further.
                    If beamList.Count = 0 AndAlso coreBeamList.Count = 1 Then Return
                    SpanCover(span, beamList, coreBeamList, isFirst)
                Else
                    SpanCover(span, beamList, coreBeamList, isFirst)
                End If
            Else
                SpanCover(span, beamList, coreBeamList, isFirst)
            End If
        End Sub

    End Class
End Namespace
