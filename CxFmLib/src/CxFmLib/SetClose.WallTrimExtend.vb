' Trims, extends and joins linear and arc components in the drawing at the points where they meet
' neighbouring core walls, brick walls or beams. CoreWallCover edits a core wall directly.
' LineTypeCover asks BrickCoverCoreWall and BrickCoverBrick for proposed endpoints, passed back
' through ByRef outputs, then picks one proposal and writes it. ArcExtend and ArcExtendBrick
' collect neighbours inside a square around the picked point and rebuild the component as a
' three-point arc. Every routine reads and writes endpoints through XComponentParam, with index 0
' as the start and index 1 as the end.
Imports MxDrawXLib

Imports System.Math
Imports RaldaZa.Cx
Imports CxFmFunctionLib
Imports RenraRio
Imports RenraRio.XDbInstance
Imports CxFmCom
Imports AlriDor
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase
Imports CxFmLibDM.PrePareModule

Imports EncodedText = btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9
Namespace CxFmLib
Partial Public Class SetClose


#Region "墙封口列表"

    ''' <summary>
    ''' Trims or extends changeCore against the other selected entities. A crossing wall with
    ''' identical attributes is merged into it. Otherwise, nearby non-crossing points become
    ''' candidates for a new start or end.
    ''' </summary>
    Private Sub CoreWallCover(ByVal selCores As List(Of MxDrawEntity), ByVal changeCore As MxDrawCustomEntity, ByVal judgeDis As Double)

        Dim selCoreCollection As New List(Of MxDrawCustomEntity)
        Dim changeCorePts As MxDrawPoint() = Nothing

        ' Each item is converted implicitly to MxDrawCustomEntity, so the selection must hold only
        ' custom entities.
        For i = 0 To selCores.Count - 1

            Dim core = selCores(i)
            selCoreCollection.Add(core)
        Next

        changeCorePts = XComponentParam.GetCurveComponentLocationPoints(changeCore)
        Dim isMatch As Boolean = False
        Dim startPts As New List(Of MxDrawPoint)
        Dim endPts As New List(Of MxDrawPoint)

        For Each selcus In selCoreCollection

            ' The selection can contain changeCore itself, so it is skipped to avoid intersecting
            ' it with itself.
            If selcus.handle = changeCore.handle Then Continue For

            Dim isCross As Boolean = False
            Dim crossPt As MxDrawPoint = GetTowObjPt(changeCore, selcus, isCross, Nothing, False)
            If isCross Then
                Dim core1 As XInstanceCoreWall = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, changeCore)
                Dim core2 As XInstanceCoreWall = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, selcus)
                ' Walls count as the same only when name, width, top level and bottom level all
                ' match.
                If core1.Name = core2.Name AndAlso core1.Width = core2.Width AndAlso core1.TopLevel = core2.TopLevel AndAlso core1.BottomLevel = core2.BottomLevel Then

                    Dim dis1 As Double = CalcDistance(changeCorePts(0), crossPt, False)
                    Dim dis2 As Double = CalcDistance(changeCorePts(1), crossPt, False)

                    ' When dis1 > dis2 the crossing lies nearer the end, so the longer part runs
                    ' from the start to the crossing. Example: wall (0,0)-(1000,0) crossed at
                    ' (900,0) gives dis1 900 and dis2 100; with judgeDis 200, 900 > 200, so the
                    ' wall becomes (0,0)-(900,0) and the other wall is erased.
                    If dis1 > dis2 Then
                        ' CInt rounds to the nearest whole number (ties to even), so the test
                        ' compares rounded values.
                        If CInt(dis1) > CInt(judgeDis) Then
                            XComponentParam.SetCurveComponentLocationPoints(changeCore, changeCorePts(0), crossPt, 0)
                            selcus.Erase()
                        End If
                    Else
                        If CInt(dis2) > CInt(judgeDis) Then
                            XComponentParam.SetCurveComponentLocationPoints(changeCore, changeCorePts(1), crossPt, 0)
                            selcus.Erase()
                        End If
                    End If

                    ' The method returns after the first same-attribute crossing, even when
                    ' neither length test passed and nothing was edited; later entities are not
                    ' examined.
                    Return

                End If

            Else
                ' A point can be returned even when isCross is False. A point nearer the end goes
                ' into startPts, is measured later from the start, and becomes the new end while
                ' the start stays.
                If crossPt IsNot Nothing Then
                    Dim dis1 As Double = CalcDistance(changeCorePts(0), crossPt, False)
                    Dim dis2 As Double = CalcDistance(changeCorePts(1), crossPt, False)
                    If dis1 > dis2 Then
                        ' The point is kept only if it lies within twice judgeDis of the start;
                        ' with judgeDis 200 that means under 400.
                        If dis1 < judgeDis * 2 Then
                            startPts.Add(crossPt)
                            isMatch = True
                            Continue For
                        End If
                    Else
                        If dis2 < judgeDis * 2 Then
                            endPts.Add(crossPt)
                            isMatch = True
                            Continue For
                        End If
                    End If
                End If
            End If
        Next

        If isMatch Then
            Dim startPtFlag As Boolean = False
            Dim endPtFlag As Boolean = False
            Dim startPt As MxDrawPoint = New MxDrawPoint
            Dim endPt As MxDrawPoint = New MxDrawPoint
            If startPts.Count > 0 Then
                Dim dis1 As Double = CalcDistance(startPts(0), changeCorePts(0), False)
                ' Because dis1 is seeded from element 0 and the test uses <=, at least one
                ' candidate is always taken, and ties go to the later element.
                For j = 0 To startPts.Count - 1
                    Dim dis2 As Double = CalcDistance(startPts(j), changeCorePts(0), False)
                    If dis2 <= dis1 Then
                        dis1 = dis2
                        startPt = startPts(j)
                        startPtFlag = True
                    End If
                Next
                ' A nearest point closer than judgeDis is rejected. Only when it falls within 50
                ' below judgeDis does a second pass take the nearest candidate strictly beyond
                ' judgeDis. Example with judgeDis 200: nearest 170 gives 220 > 200, so from {170,
                ' 260, 330} the pass picks 260; nearest 120 gives 170, so nothing is chosen.
                If dis1 < judgeDis Then
                    startPtFlag = False
                    If dis1 + 50 > judgeDis Then
                        Dim dis3 As Double = Double.MaxValue
                        For j = 0 To startPts.Count - 1
                            Dim dis4 As Double = CalcDistance(startPts(j), changeCorePts(0), False)
                            If dis4 > judgeDis Then
                                If dis4 <= dis3 Then
                                    dis3 = dis4
                                    startPt = startPts(j)
                                    startPtFlag = True
                                End If
                            End If
                        Next
                    End If
                End If
            End If

            ' The end side mirrors the start side, with distances measured from changeCorePts(1).
            If endPts.Count > 0 Then
                Dim dis1 As Double = CalcDistance(endPts(0), changeCorePts(1), False)
                For j = 0 To endPts.Count - 1
                    Dim dis2 As Double = CalcDistance(endPts(j), changeCorePts(1), False)
                    If dis2 <= dis1 Then
                        dis1 = dis2
                        endPt = endPts(j)
                        endPtFlag = True
                    End If
                Next

                If dis1 < judgeDis Then
                    endPtFlag = False
                    If dis1 + 50 > judgeDis Then
                        Dim dis3 As Double = Double.MaxValue
                        For j = 0 To endPts.Count - 1
                            Dim dis4 As Double = CalcDistance(endPts(j), changeCorePts(1), False)
                            If dis4 > judgeDis Then
                                If dis4 <= dis3 Then
                                    dis3 = dis4
                                    endPt = endPts(j)
                                    endPtFlag = True
                                End If
                            End If
                        Next
                    End If
                End If
            End If

            ' With both sides chosen, the wall spans startPt to endPt. With only the start side,
            ' it runs from startPt to the original start; with only the end side, from endPt to
            ' the original end. With neither, the wall is left unchanged.
            If startPtFlag Then
                If endPtFlag Then
                    XComponentParam.SetCurveComponentLocationPoints(changeCore, startPt, endPt, 0)
                Else
                    XComponentParam.SetCurveComponentLocationPoints(changeCore, startPt, changeCorePts(0), 0)
                End If
            Else
                If endPtFlag Then
                    XComponentParam.SetCurveComponentLocationPoints(changeCore, endPt, changeCorePts(1), 0)
                End If
            End If
        End If

    End Sub
#End Region

#Region "风管封口列表"

    ''' <summary>
    ''' Closes a linear component against core walls and against same-kind components or beams.
    ''' Core-wall and brick proposals are computed separately, and then at most one of them is
    ''' applied.
    ''' </summary>
    Private Sub LineTypeCover(ByVal changeCus As MxDrawCustomEntity, ByVal selCores As List(Of MxDrawEntity),
                              selCuss As List(Of MxDrawEntity),
                              ByVal judgeDis As Double, ByVal isBeam As Boolean)

        ' A judgeDis within 1 of 50 makes the call do nothing; for example, 50.4 returns here and
        ' 51 proceeds.
        If Math.Abs(judgeDis - 50) < 1 Then Return

        Dim selCusCollection As New List(Of MxDrawCustomEntity)
        If selCuss IsNot Nothing AndAlso selCuss.Count > 0 Then
            For i = 0 To selCuss.Count - 1
                Dim cus = selCuss(i)
                selCusCollection.Add(cus)
            Next
        End If

        If selCores IsNot Nothing AndAlso selCores.Count > 0 Then
            Dim selCoreCollection As New List(Of MxDrawCustomEntity)
            For i = 0 To selCores.Count - 1
                Dim core = selCores(i)
                selCoreCollection.Add(core)
            Next

            Dim startPt As New MxDrawPoint
            Dim endPt As New MxDrawPoint
            Dim startPtFlag As Boolean = False
            ' The core-wall proposal is only computed here; it is written later, and only when
            ' startPtFlag is True.
            BrickCoverCoreWall(changeCus, selCoreCollection, judgeDis, startPt, endPt, startPtFlag)

            If selCusCollection.Count > 0 Then
                Dim startPt1 As New MxDrawPoint
                Dim endPt1 As New MxDrawPoint
                Dim startPtFlag1 As Boolean = False
                Dim removeCus As New List(Of MxDrawCustomEntity)
                ' removeCus receives the merge partner when BrickCoverBrick finds a same-attribute
                ' crossing.
                BrickCoverBrick(changeCus, selCusCollection, judgeDis, startPt1, endPt1, startPtFlag1, isBeam, removeCus)

                If startPtFlag Then
                    ' The brick proposal replaces the core one only if no merge happened, both
                    ' keep the same start point (tolerance 1) and the brick proposal is shorter.
                    ' Example: core end 800 away against brick end 600 away picks the brick one.
                    If startPtFlag1 AndAlso removeCus.Count = 0 Then
                        If IsSamePoint(startPt, startPt1, 1) Then
                            Dim dis1 As Double = CalcDistance(startPt, endPt, False)
                            Dim dis2 As Double = CalcDistance(startPt, endPt1, False)
                            If dis1 > dis2 Then
                                XComponentParam.SetCurveComponentLocationPoints(changeCus, startPt, endPt1, 0)
                                Return
                            End If
                        End If
                    End If
                    ' The core-wall proposal is applied, and entities in removeCus are left in
                    ' place on this path.
                    XComponentParam.SetCurveComponentLocationPoints(changeCus, startPt, endPt, 0)
                End If
            Else
                If startPtFlag Then
                    XComponentParam.SetCurveComponentLocationPoints(changeCus, startPt, endPt, 0)
                End If
            End If

        Else

            If selCusCollection.Count > 0 Then
                Dim startPt As New MxDrawPoint
                Dim endPt As New MxDrawPoint
                Dim startPtFlag As Boolean = False
                Dim removeCus As New List(Of MxDrawCustomEntity)
                ' Without core walls, only the brick or beam proposal is considered.
                BrickCoverBrick(changeCus, selCusCollection, judgeDis, startPt, endPt, startPtFlag, isBeam, removeCus)

                If startPtFlag Then
                    XComponentParam.SetCurveComponentLocationPoints(changeCus, startPt, endPt, 0)

                    ' BrickCoverBrick returns right after adding a partner, so at most one entry
                    ' exists and erasing the first one removes the merged component.
                    If removeCus.Count <> 0 Then
                        removeCus(0).Erase()
                    End If

                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Proposes how changeCross should be cut by core walls without editing anything. startPoint
    ''' and endPoint are assigned only when isChange ends True.
    ''' </summary>
    Private Sub BrickCoverCoreWall(ByVal changeCross As MxDrawCustomEntity, ByVal cross As List(Of MxDrawCustomEntity),
                         ByVal judgeDis As Double, ByRef startPoint As MxDrawPoint,
                         ByRef endPoint As MxDrawPoint, ByRef isChange As Boolean)

        Dim changePts As MxDrawPoint() = XComponentParam.GetCurveComponentLocationPoints(changeCross)
        Dim startPts As New List(Of MxDrawPoint)
        Dim endPts As New List(Of MxDrawPoint)
        Dim isMatchPoint As Boolean = False

        For Each cus In cross
            ' Unlike the brick routine, there is no self-skip here, since the candidates come from
            ' a separate core-wall selection.
            Dim crossPt As MxDrawPoint = GetLineObjCoreWallPt(changeCross, cus)
            If crossPt IsNot Nothing Then
                Dim startDis = CalcDistance(changePts(0), crossPt, False)
                Dim endDis = CalcDistance(changePts(1), crossPt, False)

                ' A point is kept only if it lies at least judgeDis from the farther endpoint,
                ' with a 0.0001 tolerance; with judgeDis 200, a point 199.99995 away still counts.
                If startDis > endDis Then
                    If startDis >= judgeDis - 0.0001 Then
                        startPts.Add(crossPt)
                        isMatchPoint = True
                    End If
                Else
                    If endDis >= judgeDis - 0.0001 Then
                        endPts.Add(crossPt)
                        isMatchPoint = True
                    End If
                End If

            End If
        Next

        If isMatchPoint Then
            Dim startFlag As Boolean = False
            Dim endFlag As Boolean = False
            Dim startPt As New MxDrawPoint
            Dim endPt As New MxDrawPoint

            If startPts.Count > 0 Then

                ' This picks the candidate nearest the start; the <= test with a seed from element
                ' 0 always sets startFlag.
                Dim dis1 = CalcDistance(startPts(0), changePts(0), False)
                For i = 0 To startPts.Count - 1
                    Dim dis2 = CalcDistance(startPts(i), changePts(0), False)
                    If dis2 <= dis1 Then
                        dis1 = dis2
                        startPt = startPts(i)
                        startFlag = True
                    End If
                Next

            End If

            If endPts.Count > 0 Then

                Dim dis3 = CalcDistance(endPts(0), changePts(1), False)
                For i = 0 To endPts.Count - 1
                    Dim dis4 = CalcDistance(endPts(i), changePts(1), False)
                    If dis4 <= dis3 Then
                        dis3 = dis4
                        endPt = endPts(i)
                        endFlag = True
                    End If
                Next
            End If

            ' The start side takes precedence: the start is kept and the end moves to startPt. The
            ' end side is used only when there is no start candidate.
            If startFlag Then
                startPoint = changePts(0)
                endPoint = startPt
                isChange = True
            Else
                If endFlag Then
                    startPoint = changePts(1)
                    endPoint = endPt
                    isChange = True
                Else
                    isChange = False
                End If
            End If
        Else
            isChange = False
        End If


    End Sub

    '风管封口
    Private Sub BrickCoverBrick(ByVal changeCross As MxDrawCustomEntity, ByVal cross As List(Of MxDrawCustomEntity),
                            ByVal judgeDis As Double, ByRef startPoint As MxDrawPoint,
                            ByRef endPoint As MxDrawPoint, ByRef isChange As Boolean, ByVal isBeam As Boolean,
                            ByRef removeCus As List(Of MxDrawCustomEntity))

        ' Proposes new endpoints for changeCross against other components of the same kind, or
        ' beams when isBeam is True. A same-attribute brick-wall crossing is reported as a merge
        ' through removeCus; other points become candidates.
        Dim changePts As MxDrawPoint() = XComponentParam.GetCurveComponentLocationPoints(changeCross)

        Dim isMatchPoint As Boolean = False
        Dim startPts As New List(Of MxDrawPoint)
        Dim endPts As New List(Of MxDrawPoint)

        For Each cus In cross
            ' The selection may include changeCross itself, so it is skipped.
            If cus.handle = changeCross.handle Then Continue For

            Dim isCross As Boolean = False
            Dim crossPt As MxDrawPoint = GetTowObjPt(changeCross, cus, isCross, Nothing, False)
            If isCross Then

                ' Beams are never merged; they always take the endpoint substitution below.
                If Not isBeam Then

                    Dim core1 As XInstanceBrickWall = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, changeCross)
                    Dim core2 As XInstanceBrickWall = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, cus)

                    ' Merging requires the same name, width, top level and bottom level, as in
                    ' CoreWallCover.
                    If core1.Name = core2.Name AndAlso core1.Width = core2.Width AndAlso core1.TopLevel = core2.TopLevel AndAlso core1.BottomLevel = core2.BottomLevel Then

                        Dim dis1 As Double = CalcDistance(changePts(0), crossPt, False)
                        Dim dis2 As Double = CalcDistance(changePts(1), crossPt, False)

                        ' The longer part of changeCross is kept, using the same rounded
                        ' comparison as CoreWallCover; the partner is recorded rather than erased,
                        ' so the caller decides.
                        If dis1 > dis2 Then
                            If CInt(dis1) > CInt(judgeDis) Then

                                startPoint = changePts(0)
                                endPoint = crossPt
                                removeCus.Add(cus)
                                isChange = True
                            End If
                        Else
                            If CInt(dis2) > CInt(judgeDis) Then
                                startPoint = changePts(1)
                                endPoint = crossPt
                                removeCus.Add(cus)
                                isChange = True
                            End If
                        End If

                        ' The first same-attribute crossing ends the search. If neither rounded
                        ' distance exceeded judgeDis, isChange keeps whatever value the caller
                        ' passed in.
                        Return

                    Else
                        ' For a crossing with different attributes, the candidate becomes the
                        ' other component's endpoint that does not match the crossing (tolerance
                        ' 1). When the crossing matches neither endpoint, the start of the other
                        ' component is used.
                        Dim ptList = XComponentParam.GetCurveComponentLocationPoints(cus)
                        If IsSamePoint(crossPt, ptList(0), 1) Then
                            crossPt = ptList(1)
                        Else
                            crossPt = ptList(0)
                        End If

                    End If

                Else
                    Dim ptList = XComponentParam.GetCurveComponentLocationPoints(cus)
                    If IsSamePoint(crossPt, ptList(0), 1) Then
                        crossPt = ptList(1)
                    Else
                        crossPt = ptList(0)
                    End If

                End If

            End If

            ' Both substituted and non-crossing points must lie within twice judgeDis of the
            ' endpoint they are measured from.
            If crossPt IsNot Nothing Then
                Dim dis1 As Double = CalcDistance(changePts(0), crossPt, False)
                Dim dis2 As Double = CalcDistance(changePts(1), crossPt, False)
                If dis1 > dis2 Then
                    If dis1 < judgeDis * 2 Then
                        startPts.Add(crossPt)
                        isMatchPoint = True
                    End If
                Else
                    If dis2 < judgeDis * 2 Then
                        endPts.Add(crossPt)
                        isMatchPoint = True
                    End If
                End If
            End If
        Next

        If isMatchPoint Then
            Dim startFlag As Boolean = False
            Dim endFlag As Boolean = False
            Dim startPt As New MxDrawPoint
            Dim endPt As New MxDrawPoint

            ' Only candidates strictly farther than judgeDis count, and the nearest of those wins.
            ' Because the seed is Double.MaxValue, nothing is chosen when all candidates are
            ' closer. Example with judgeDis 200: from {150, 250, 380}, 250 is chosen.
            If startPts.Count > 0 Then
                Dim dis1 As Double = Double.MaxValue
                For i = 0 To startPts.Count - 1
                    Dim dis2 = CalcDistance(startPts(i), changePts(0), False)
                    If dis2 > judgeDis Then
                        If dis2 <= dis1 Then
                            dis1 = dis2
                            startPt = startPts(i)
                            startFlag = True
                        End If
                    End If
                Next

            End If

            If endPts.Count > 0 Then

                Dim dis3 As Double = Double.MaxValue
                For i = 0 To endPts.Count - 1
                    Dim dis4 = CalcDistance(endPts(i), changePts(1), False)
                    If dis4 > judgeDis Then
                        If dis4 <= dis3 Then
                            dis3 = dis4
                            endPt = endPts(i)
                            endFlag = True
                        End If
                    End If
                Next

            End If

            ' Start-side precedence matches BrickCoverCoreWall: the start is kept and the end is
            ' moved.
            If startFlag Then
                startPoint = changePts(0)
                endPoint = startPt
                isChange = True
            Else
                If endFlag Then
                    startPoint = changePts(1)
                    endPoint = endPt
                    isChange = True
                Else
                    isChange = False
                End If
            End If

        Else
            isChange = False

        End If

    End Sub
#End Region

#Region "风管圆弧延伸"

    ''' <summary>
    ''' Extends an arc component so that one end reaches a neighbouring core wall and passes through
    ''' selPt. basePt is the fixed end, and isEndPt tells which end of the arc is being moved.
    ''' </summary>
    Private Sub ArcExtend(ByVal width As Double, ByVal selPt As MxDrawPoint, ByVal basePt As MxDrawPoint,
                          ByVal isEndPt As Boolean, ByVal coreStr As String, ByVal ori As MxDrawPoint,
                          ByRef changeCore As MxDrawCustomEntity)

        Dim startPt As MxDrawPoint = New MxDrawPoint
        Dim endPt As MxDrawPoint = New MxDrawPoint
        ' The search square has a half-size of 100 + width around selPt; width 200 at (1000,1000)
        ' gives corners (700,700) and (1300,1300).
        Dim length As Double = 100 + width
        startPt.x = selPt.x - length
        startPt.y = selPt.y - length

        endPt.x = selPt.x + length
        endPt.y = selPt.y + length

        ' GraphicFilter.GetEntityOfRect returns entities in the square that match the coreStr
        ' filter.
        Dim cores As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfRect(startPt, endPt, coreStr, EncodedText.ol99ukmDA(1286), True, False)

        If cores.Count = 0 Then
            '没有选择到核心筒时，不做处理
            Return
        End If

        '选中构件集合
        Dim selCoreCollection As New List(Of MxDrawCustomEntity)

        For i = 0 To cores.Count - 1
            Dim core = cores(i)
            selCoreCollection.Add(core)
        Next

        If selCoreCollection.Count < 2 Then
            '选择的核心筒只有一个时，不延伸，此时延伸与封口有冲突
            Return
        End If

        ' Seeding with 360 lets any rotation angle below 360 qualify; the smallest angle wins, so
        ' the first neighbour reached while sweeping from ori is chosen.
        Dim selAngle = 360.0
        Dim minPt As MxDrawPoint = Nothing

        For Each coreObj In selCoreCollection
            If coreObj.handle = changeCore.handle Then
                Continue For
            End If

            Dim isCross As Boolean = False
            Dim crossPt As MxDrawPoint = GetTowObjPt(changeCore, coreObj, isCross, basePt, isEndPt)
            If Not crossPt Is Nothing Then

                Dim changePts = XComponentParam.GetCurveComponentLocationPoints(changeCore)

                ' Points that coincide with either current endpoint (tolerance 1) are skipped, so
                ' the arc does not stop where it already ends.
                Dim isequal_1 As Boolean = changePts(0).IsEqualTo(crossPt, 1)
                Dim isequal_2 As Boolean = changePts(1).IsEqualTo(crossPt, 1)
                If isequal_1 OrElse isequal_2 Then
                    Continue For
                End If

                ' The argument order is reversed between the end and start cases so that the angle
                ' is measured in the direction the arc grows.
                If isEndPt Then
                    Dim angle As Double = GetTwoLineRotateAngle(crossPt, ori, basePt)

                    If angle < selAngle Then
                        selAngle = angle
                        ' The coordinates are copied into a fresh point instead of keeping the
                        ' crossPt reference.
                        minPt = New MxDrawPoint
                        minPt.x = crossPt.x
                        minPt.y = crossPt.y
                    End If

                Else
                    Dim angle As Double = GetTwoLineRotateAngle(basePt, ori, crossPt)

                    If angle < selAngle Then
                        selAngle = angle
                        minPt = New MxDrawPoint
                        minPt.x = crossPt.x
                        minPt.y = crossPt.y
                    End If
                End If

            End If

        Next

        ' The new arc runs through minPt, selPt and basePt in that order when the end moves, or
        ' basePt, selPt and minPt when the start moves. Nothing is written if no neighbour
        ' qualified or the polyline could not be built.
        If Not minPt Is Nothing Then
            If isEndPt Then
                Dim arcPline = PolylineUtil.NewPolyline(minPt, selPt, basePt)
                If arcPline IsNot Nothing Then
                    XComponentParam.SetCurveComponentLocationPoints(changeCore, arcPline)
                End If
            Else
                Dim arcPline = PolylineUtil.NewPolyline(basePt, selPt, minPt)
                If arcPline IsNot Nothing Then
                    XComponentParam.SetCurveComponentLocationPoints(changeCore, arcPline)
                End If
            End If
        End If

    End Sub

    '风管圆弧线型延伸
    Private Sub ArcExtendBrick(ByVal width As Double, ByVal selPt As MxDrawPoint, ByVal basePt As MxDrawPoint,
                          ByVal isEndPt As Boolean, ByVal ori As MxDrawPoint, ByVal coreStr As String,
                          ByVal beamStr As String, ByVal brickWallStr As String, ByRef changeCus As MxDrawCustomEntity)

        ' Does the arc extension for brick walls or beams, using a smaller search square with a
        ' half-size of 50 + width. Core walls are tried first, and brick walls or beams only when
        ' the core step made no change.
        Dim startPt As MxDrawPoint = New MxDrawPoint
        Dim endPt As MxDrawPoint = New MxDrawPoint
        Dim length As Double = 50 + width
        startPt.x = selPt.x - length
        startPt.y = selPt.y - length

        endPt.x = selPt.x + length
        endPt.y = selPt.y + length

        Dim cores As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfRect(startPt, endPt, coreStr, EncodedText.ol99ukmDA(1286), True, False)
        Dim brickWalls As New List(Of MxDrawEntity)
        ' For strings, VB's = Nothing is also True for an empty string, so an empty beamStr falls
        ' back to the brick-wall filter.
        If beamStr = Nothing Then
            brickWalls = GraphicFilter.GetEntityOfRect(startPt, endPt, brickWallStr, EncodedText.ol99ukmDA(1286), True, False)
        Else
            brickWalls = GraphicFilter.GetEntityOfRect(startPt, endPt, beamStr, EncodedText.ol99ukmDA(1286), True, False)
        End If

        ' Without brick walls or beams the method returns here, even when core walls were found.
        If brickWalls.Count = 0 Then
            '没有选择到二维区域或梁
            Return
        End If

        '选中构件集合
        Dim selBrickCollection As New List(Of MxDrawCustomEntity)

        For i = 0 To brickWalls.Count - 1
            Dim brickwall = brickWalls(i)
            selBrickCollection.Add(brickwall)
        Next


        ' ArcBrickCoverCoreWall reports through isChange, and a change there suppresses the brick
        ' or beam step.
        If cores.Count > 0 Then
            '筛选出核心筒
            Dim selCoreCollection As New List(Of MxDrawCustomEntity)
            For i = 0 To cores.Count - 1
                Dim core = cores(i)
                selCoreCollection.Add(core)
            Next

            Dim isChange As Boolean = False
            ArcBrickCoverCoreWall(selCoreCollection, selPt, basePt, isEndPt, ori, changeCus, isChange)

            If Not isChange Then
                ' More than one hit is required before extending against bricks or beams, the same
                ' threshold ArcExtend applies to core walls.
                If selBrickCollection.Count > 1 Then
                    ArcBrickCoverBrick(selBrickCollection, selPt, basePt, isEndPt, ori, changeCus)
                End If
            End If

        Else
            '与二维或梁做延伸
            If selBrickCollection.Count > 1 Then
                ' With no core walls found, the brick or beam step runs directly, under the same
                ' more-than-one rule.
                ArcBrickCoverBrick(selBrickCollection, selPt, basePt, isEndPt, ori, changeCus)
            End If
        End If

    End Sub
#End Region

End Class
End Namespace
