' Classifies a board's rebar by the supports its board line crosses, and fills missing size and
' annotation values from a UI settings dictionary. RebarTypeByZZ counts beams and core walls. A
' single support gives type A, with a centre ("C") or end ("E") placement judged from endpoint
' distances. With several supports it defers to PointInBeam, which counts how many board-line
' endpoints fall inside a widened support area. GetBJType then reads the type, placement and
' direction written into the shared BoardInfoClass, turns a single size into a "left,right" pair,
' and records in UseDefaultValue which sides came from defaults.
Imports MxDrawXLib
Imports CadLib
Imports System.Linq
Imports GraphicsMathLib.ComponentMath
Imports GraphicsMathLib.OverlayClass
Imports MXCADCOMMON
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.AxHost
Imports MxBase
Imports MXCADLIB

Partial Public Class GJBoardChange

    ''' <summary>
    ''' Fills in bjSize and bjBz for one board, and may trim BoardList to a single profile. A size
    ''' that already contains a comma is left as it is; only a bare number is expanded into a
    ''' "left,right" pair.
    ''' </summary>
    Private Sub GetBJType(dicUIInfo As Dictionary(Of String, String), ByRef info As BoardInfoClass)
        Dim pt1 As PointDouble, pt2 As PointDouble
        Dim dirAng As Double
        Dim arrVang As New Dictionary(Of Integer, Integer)
        ' pt1 and pt2 are the board line's endpoints in the order GetLocationLeftAndRight returns
        ' them. Every later side choice compares distances to these two points.
        GetLocationLeftAndRight(info.boardLine.ps(0), info.boardLine.ps(1), pt1, pt2)
        dirAng = GetLineAngle(pt1, pt2)
        '板筋类型
        If info.bjType = "A板筋型" Then
            ' A missing size falls back to the UI default. A centre placement marks both sides as
            ' defaulted; an end placement marks only the side named by Direction, even though both
            ' directions read the same key.
            If String.IsNullOrEmpty(info.bjSize) Then
                If info.bjTCType = "C" Then
                    info.bjSize = dicUIInfo("CJBQJSizeA")
                    info.UseDefaultValue.RightT = True
                    info.UseDefaultValue.LeftT = True
                Else
                    If info.Direction = "Left" Then
                        info.bjSize = dicUIInfo("LJBQJSizeA")
                        info.UseDefaultValue.LeftT = True
                    Else
                        info.bjSize = dicUIInfo("LJBQJSizeA")
                        info.UseDefaultValue.RightT = True
                    End If
                End If

            End If

            '判断数值是否有尺寸
            If Not info.bjSize.Contains(",") Then
                ' For a centre placement, one number is read as the total span or as a one-sided
                ' length, and written back as two equal or mixed values.
                If info.bjTCType = "C" Then '中标注

                    ' A size within 10 of the board line's length is treated as the whole line
                    ' rather than one side. CInt throws if bjSize is not numeric.
                    If Math.Abs(info.boardLine.CalcLen - CInt(info.bjSize)) < 10 Then
                        If info.BoardList.Count = 1 Then
                            Dim oneProfle As GraphicsBlock = info.BoardList(0).Profle
                            Dim line1() As GraphicsBlock = Nothing
                            Dim linearc() As GraphicsBlock = Nothing

                            FGLineObj1Graphy(Nothing, info.boardLine, oneProfle, line1, linearc)
                            ' Each side is half the gap between the first fragment's length and
                            ' the given size. For example, a fragment of 1800 with size 1500 gives
                            ' "150,150". line1 must come back with at least one element or the
                            ' indexing fails.
                            info.bjSize = CInt(Math.Abs((CType(line1(0), PolyLineBlock).CalcLen - CInt(info.bjSize)) / 2)) & "," & CInt(Math.Abs((CType(line1(0), PolyLineBlock).CalcLen - CInt(info.bjSize)) / 2))
                        End If

                    Else
                        ' Splits the board line by every board profile and keeps only pieces of
                        ' length 100 or more, so that slivers do not count as a second span.
                        Dim lstGraphicsBlock As New List(Of GraphicsBlock)
                        For Each tmpBoard As BoardProfle In info.BoardList
                            lstGraphicsBlock.Add(tmpBoard.Profle)
                        Next
                        Dim graghBlocks2() As GraphicsBlock = Nothing
                        GetFragment(info.boardLine, lstGraphicsBlock, graghBlocks2)
                        Dim dis As List(Of GraphicsBlock) = graghBlocks2.ToList()
                        ' The list is walked backwards so that RemoveAt does not shift the indexes
                        ' still to be visited.
                        For x = dis.Count - 1 To 0 Step -1
                            Dim dab As GraphicsBlock = dis(x)
                            If dab.CalcLen < 100 Then
                                dis.RemoveAt(x)
                            End If
                        Next
                        '如果分割后为2段的话，需要计算尺寸。
                        If dis.Count > 1 Then
                            Dim block1 As GraphicsBlock = dis(0)
                            Dim block2 As GraphicsBlock = dis(1)
                            ' Two kept pieces that differ by less than 50 are treated as a
                            ' symmetric span, so the given size is applied to both sides. Only the
                            ' first two pieces are compared.
                            If Math.Abs(block1.CalcLen - block2.CalcLen) < 50 Then
                                info.bjSize = CInt(info.bjSize) & "," & CInt(info.bjSize)
                            Else
                                Dim bjMid As String = dicUIInfo("CJBQJSizeA")
                                Dim bjMids() As String = bjMid.Split(",")
                                Dim MidPT As PointDouble
                                MidPT = GetTextMidPt(info.textObj.textObj)
                                ' The given size goes to the end nearer the annotation text, and
                                ' the other side takes its half of CJBQJSizeA. For example, text
                                ' closer to pt2 gives "defaultLeft,size" and marks LeftT. The
                                ' default must contain a comma or bjMids(1) fails.
                                If CalcDistance(pt1, MidPT) > CalcDistance(pt2, MidPT) Then
                                    info.bjSize = bjMids(0) & "," & CInt(info.bjSize)
                                    info.UseDefaultValue.LeftT = True
                                Else
                                    info.bjSize = CInt(info.bjSize) & "," & bjMids(1)
                                    info.UseDefaultValue.RightT = True
                                End If
                            End If

                        Else
                            ' With one piece or none left after filtering, the size is simply
                            ' mirrored to both sides.
                            info.bjSize = CInt(info.bjSize) & "," & CInt(info.bjSize)
                        End If
                    End If
                End If
            End If

        End If
        '板钢筋
        If info.bjType = "B板筋型" Then
            ' Same default lookup as type A, but from the B keys.
            If String.IsNullOrEmpty(info.bjSize) Then
                If info.bjTCType = "C" Then
                    info.bjSize = dicUIInfo("CJBQJSizeB")
                    info.UseDefaultValue.RightT = True
                    info.UseDefaultValue.LeftT = True
                Else
                    If info.Direction = "Left" Then
                        info.bjSize = dicUIInfo("LJBQJSizeB")
                        info.UseDefaultValue.LeftT = True
                    Else
                        info.bjSize = dicUIInfo("LJBQJSizeB")
                        info.UseDefaultValue.RightT = True
                    End If
                End If


            End If

            If Not info.bjSize.Contains(",") Then
                If info.bjTCType = "C" Then
                    ' Revit recognition matches the size against the endpoint distance with a 110
                    ' tolerance. If it matches the full distance, the size is halved per side; if
                    ' it matches half the distance, the size is repeated. Otherwise it falls back
                    ' to the text-side rule used for type A.
                    If recognitionType = "Revit" Then
                        If Math.Abs(CalcDistance(pt1, pt2) - CInt(info.bjSize)) < 110 Then
                            info.bjSize = CInt(info.bjSize) / 2 & "," & CInt(info.bjSize) / 2
                        ElseIf Math.Abs(CalcDistance(pt1, pt2) / 2 - CInt(info.bjSize)) < 110 Then
                            info.bjSize = CInt(info.bjSize) & "," & CInt(info.bjSize)
                        Else
                            Dim bjMid As String = dicUIInfo("CJBQJSizeB")
                            Dim bjMids() As String = bjMid.Split(",")
                            Dim MidPT As PointDouble
                            MidPT = GetTextMidPt(info.textObj.textObj)
                            If CalcDistance(pt1, MidPT) > CalcDistance(pt2, MidPT) Then
                                info.bjSize = bjMids(0) & "," & CInt(info.bjSize)
                                info.UseDefaultValue.LeftT = True
                            Else
                                info.bjSize = CInt(info.bjSize) & "," & bjMids(1)
                                info.UseDefaultValue.RightT = True
                            End If
                        End If

                        ' When the left side took a default, the right side is flagged as default
                        ' too, so either both are defaulted or only the right one is.
                        If info.UseDefaultValue.LeftT Then info.UseDefaultValue.RightT = True
                    Else
                        ' Other sources pick whichever reading is closer, with no tolerance. For
                        ' example, distance 2000 and size 1900 gives |2000−1900|=100 against
                        ' |1000−1900|=900, so the result is "950,950". An odd size yields a
                        ' fractional half, such as 950.5.
                        If Math.Abs(CalcDistance(pt1, pt2) - CInt(info.bjSize)) < Math.Abs(CalcDistance(pt1, pt2) / 2 - CInt(info.bjSize)) Then
                            info.bjSize = CInt(info.bjSize) / 2 & "," & CInt(info.bjSize) / 2
                        Else
                            info.bjSize = CInt(info.bjSize) & "," & CInt(info.bjSize)
                        End If
                    End If
                End If
            End If

            ' For an end placement, only the board profile that overlaps the board line the most
            ' is kept.
            If info.bjTCType = "E" Then

                If info.BoardList.Count > 1 Then

                    Dim boardpp As BoardProfle
                    Dim Line2() As GraphicsBlock = Nothing
                    Dim arc2() As GraphicsBlock = Nothing

                    ' Double.MinValue marks that no profile has produced fragments yet. If none
                    ' does, BoardList is left untouched.
                    Dim lineLenMAx As Double = Double.MinValue

                    boardpp = New BoardProfle

                    For Each boardprofile As BoardProfle In info.BoardList
                        ' The fragments of the board line inside this profile are summed. A
                        ' profile with no line fragments is skipped rather than counted as zero.
                        FGLineObj1Graphy(PubModule.CadObj, info.boardLine, boardprofile.Profle, Line2, arc2)
                        If Line2 Is Nothing OrElse Line2.Length = 0 Then
                            Continue For
                        End If
                        Dim totalLen = 0.0

                        For j = 0 To Line2.Length - 1
                            Dim pLIne = Line2(j)
                            totalLen += pLIne.CalcLen
                        Next

                        If totalLen > lineLenMAx Then
                            lineLenMAx = totalLen
                            boardpp = boardprofile

                        End If

                    Next


                    If lineLenMAx <> Double.MinValue Then
                        info.BoardList.Clear()
                        info.BoardList.Add(boardpp)
                    End If

                End If
            End If
        End If

        '板筋型和钢筋共有
        If String.IsNullOrEmpty(info.bjBz) Then
            ' The annotation default is chosen by bjName. RebarBz is flagged even when bjName
            ' matches none of the four names, in which case bjBz stays empty.
            If info.bjName = "SB" Then
                info.bjBz = dicUIInfo("SBSizeA")
            ElseIf info.bjName = "WxB" Then
                info.bjBz = dicUIInfo("WxBSizeA")
            ElseIf info.bjName = "XB" Then
                info.bjBz = dicUIInfo("XBSizeA")
            ElseIf info.bjName = "BJ" Then
                info.bjBz = dicUIInfo("BJSizeA")
            End If
            info.UseDefaultValue.RebarBz = True
        End If

        If info.bjType = "A板筋型" OrElse info.bjType = "B板筋型" Then
            ' Both board types end with GetETheSameBoard on the first profile, so BoardList must
            ' not be empty at this point.
            GetETheSameBoard(ETheSameBoard, info, info.BoardList(0))
        End If

    End Sub

    ''' <summary>
    ''' Returns -1 when the board has no beams, core walls or independent supports. Otherwise it
    ''' returns how many of the board line's two endpoints lie inside any support area: 0, 1 or 2.
    ''' </summary>
    Private Function PointInBeam(ByRef info As BoardInfoClass, ByRef rOrL As String) As Integer
        ' 返回梁的标号,0跟碰到，1,2端头碰到
        Dim Rindex As Integer = 0
        ' isR tracks the left endpoint and isL the right endpoint, so each endpoint is counted at
        ' most once across all three lists. rOrL ends up naming the last endpoint matched.
        Dim isR As Boolean = False
        Dim isL As Boolean = False
        If info.BeamList.Count + info.CoreWallList.Count + info.IndependentList.Count > 0 Then
            Dim leftPt As PointDouble, rightPt As PointDouble
            GetLocationLeftAndRight(info.boardLine.ps(0), info.boardLine.ps(1), leftPt, rightPt)

            For i = 0 To info.BeamList.Count - 1
                Dim acArea As GraphicsBlock = Nothing
                ' Beam areas are widened by half the beam width plus 150, so an endpoint slightly
                ' off the beam still counts as touching it.
                ConstructArea(info.BeamList(i).Profle, info.BeamList(i).width / 2 + 150, acArea)
                If IsPointInGraphy(acArea, leftPt) AndAlso Not isR Then
                    isR = True
                    Rindex += 1
                    rOrL = "L"
                End If

                If IsPointInGraphy(acArea, rightPt) AndAlso Not isL Then
                    isL = True
                    Rindex += 1
                    rOrL = "R"
                End If
                ' Once both endpoints are matched, the count cannot grow further, so the method
                ' returns early and skips the remaining supports.
                If isR AndAlso isL Then
                    Return Rindex
                End If
            Next

            For i = 0 To info.CoreWallList.Count - 1
                Dim acArea As GraphicsBlock = Nothing
                ConstructArea(info.CoreWallList(i).Profle, info.CoreWallList(i).width / 2 + 150, acArea)
                If IsPointInGraphy(acArea, leftPt) AndAlso Not isR Then
                    isR = True
                    Rindex += 1
                    rOrL = "L"
                End If

                If IsPointInGraphy(acArea, rightPt) AndAlso Not isL Then
                    isL = True
                    Rindex += 1
                    rOrL = "R"
                End If
                If isR AndAlso isL Then
                    Return Rindex
                End If
            Next

            For i = 0 To info.IndependentList.Count - 1
                ' Independent supports use their own profile as the area, with no widening.
                Dim acArea As GraphicsBlock = info.IndependentList(i).Profle
                If IsPointInGraphy(acArea, leftPt) AndAlso Not isR Then
                    isR = True
                    Rindex += 1
                    rOrL = "L"
                End If

                If IsPointInGraphy(acArea, rightPt) AndAlso Not isL Then
                    isL = True
                    Rindex += 1
                    rOrL = "R"
                End If
                If isR AndAlso isL Then
                    Return Rindex
                End If
            Next
        Else
            Return -1
        End If

        Return Rindex

    End Function


    ''' <summary>
    ''' Sets bjType, bjName, bjTCType, Direction and possibly pt from the beams and core walls that
    ''' cross the board line. Independent supports are not counted here.
    ''' </summary>
    Private Sub RebarTypeByZZ(ByRef info As BoardInfoClass)
        ' RedisLen is the first beam's width, or failing that the first core wall's width. It
        ' stays 0 when there are neither.
        Dim RedisLen As Double
        If info.BeamList.Count > 0 Then
            RedisLen = info.BeamList(0).width
        ElseIf info.CoreWallList.Count > 0 Then
            RedisLen = info.CoreWallList(0).width
        End If
        ' Exactly one support makes a side-protecting bar of type A.
        If info.BeamList.Count + info.CoreWallList.Count = 1 Then
            info.bjType = "A板筋型"
            info.bjName = "SB"

            Dim Ptp As New PointDouble
            Dim ptA As PointDouble, ptB As PointDouble
            GetLocationLeftAndRight(info.boardLine.ps(0), info.boardLine.ps(1), ptA, ptB)
            If info.BeamList.Count = 1 Then
                Dim bpta As New PointDouble
                Dim bptb As New PointDouble
                If TypeOf info.BeamList(0).Profle Is ArcBlock Then
                    Dim pts() As PointDouble = Nothing
                    Dim basicPt As PointDouble = GetOriginPtByMbr(info.BeamList(0).Profle.DblMbr)
                    Dim r As Double = GetRadiusByMbr(info.BeamList(0).Profle.DblMbr)
                    ' The arc's angles are reflected (360 minus each) and start and end are
                    ' swapped. This keeps the sweep running the same way after reflection before
                    ' the arc is intersected with the board line.
                    Dim sTTANG As Double = 360 - CType(info.BeamList(0).Profle, ArcBlock).EndAng
                    Dim eTTANG As Double = 360 - CType(info.BeamList(0).Profle, ArcBlock).StartAng
                    GetArcLineIntersectPt(ptA, ptB, basicPt, r, sTTANG, eTTANG, pts)
                    If pts IsNot Nothing AndAlso pts.Length > 0 Then
                        For i = 0 To pts.Length - 1
                            ' Only the first intersection that lies on the arc's sweep is kept.
                            If (IsINArc(pts(i), basicPt, r, sTTANG, eTTANG)) Then
                                Ptp = pts(i)
                                Exit For
                            End If
                        Next
                    End If
                Else
                    info.BeamList(0).Profle.GetBegEndPoint(bpta, bptb)
                    ' A straight support is intersected with the board line through its two end
                    ' points.
                    Ptp = GetTowLineIntersecPt(ptA, ptB, bpta, bptb)
                End If

                ' A Ptp still equal to a new PointDouble means no intersection was found, and
                ' info.pt keeps its previous value in that case.
                If Not Ptp.Equals(New PointDouble) Then
                    info.pt = Ptp
                End If

                ' An end farther than half the width plus 150 from the support is a free end.
                ' Neither end free gives a centre placement. A free left end gives "E" with Left;
                ' only a free right end gives Right. Two free ends also give Left.
                Dim isL As Boolean = GetPtToObjMinLen(ptA, info.BeamList(0).Profle) > RedisLen / 2 + 150
                Dim isR As Boolean = GetPtToObjMinLen(ptB, info.BeamList(0).Profle) > RedisLen / 2 + 150
                If Not isL AndAlso Not isR Then
                    info.bjTCType = "C"
                ElseIf isL Then
                    info.Direction = "Left"
                    info.bjTCType = "E"
                Else
                    info.Direction = "Right"
                    info.bjTCType = "E"
                End If
            ElseIf info.CoreWallList.Count = 1 Then

                Dim bpta As New PointDouble
                Dim bptb As New PointDouble
                If TypeOf info.CoreWallList(0).Profle Is ArcBlock Then
                    Dim pts() As PointDouble = Nothing
                    Dim basicPt As PointDouble = GetOriginPtByMbr(info.CoreWallList(0).Profle.DblMbr)
                    Dim r As Double = GetRadiusByMbr(info.CoreWallList(0).Profle.DblMbr)
                    Dim sTTANG As Double = 360 - CType(info.CoreWallList(0).Profle, ArcBlock).EndAng
                    Dim eTTANG As Double = 360 - CType(info.CoreWallList(0).Profle, ArcBlock).StartAng
                    GetArcLineIntersectPt(ptA, ptB, basicPt, r, sTTANG, eTTANG, pts)
                    If pts IsNot Nothing AndAlso pts.Length > 0 Then
                        For i = 0 To pts.Length - 1
                            If (IsINArc(pts(i), basicPt, r, sTTANG, eTTANG)) Then
                                Ptp = pts(i)
                                Exit For
                            End If
                        Next
                    End If
                Else
                    info.CoreWallList(0).Profle.GetBegEndPoint(bpta, bptb)
                    Ptp = GetTowLineIntersecPt(ptA, ptB, bpta, bptb)
                End If
                If Not Ptp.Equals(New PointDouble) Then
                    info.pt = Ptp
                End If

                Dim isL As Boolean = GetPtToObjMinLen(ptA, info.CoreWallList(0).Profle) > RedisLen / 2 + 150
                Dim isR As Boolean = GetPtToObjMinLen(ptB, info.CoreWallList(0).Profle) > RedisLen / 2 + 150
                If Not isL AndAlso Not isR Then
                    info.bjTCType = "C"
                ElseIf isL Then
                    info.Direction = "Left"
                    info.bjTCType = "E"
                Else
                    info.Direction = "Right"
                    info.bjTCType = "E"
                End If

            End If
        ElseIf info.BeamList.Count + info.CoreWallList.Count > 1 Then
            ' With two or more supports, bjName "BJ" is left unclassified. Because the support
            ' lists are non-empty here, PointInBeam cannot return -1 in this branch.
            If info.bjName <> "BJ" Then
                Dim rOrL As String = Nothing
                Dim numP As Integer = PointInBeam(info, rOrL)
                If numP = 0 Then
                    info.bjType = "B板筋型"
                    info.bjName = "XB"
                    info.bjTCType = "C"
                ElseIf numP = 1 Then
                    info.bjType = "B板筋型"
                    info.bjName = "XB"
                    If rOrL = "L" Then
                        info.Direction = "Right"
                    Else
                        info.Direction = "Left"
                    End If

                    info.bjTCType = "E"
                ElseIf numP = 2 Then
                    ' When both ends rest on supports, the decision is passed to JudgeType
                    ' together with hookLines.
                    JudgeType(hookLines, info)
                End If
            End If

        End If

    End Sub


End Class
