' Rebuilds the support points and spans of one beam or foundation beam from the components found
' next to its location curve, then optionally runs rebar recognition on it again. RefreshZzFun
' collects neighbouring points and curves through SelGj and turns those named in the beam's
' configured list into ZzPoint groups with GetZzPointByPoint and GetZzPointByCurve. It then
' reconciles the groups pairwise with the Ex helpers in a fixed order. The merged list passes
' through GetListZzPoint, GetListSameCurve and GetNewPolyline to give ordered support points, and
' each consecutive pair becomes a span. Which groups and modes are built depends on the beam's
' runtime type and on its structure-type key, which also selects the configuration read from the
' project database.
Imports System.Windows.Forms
Imports RaldaZa.MxBase
Imports RenraRio
Imports FenreNexFun

Namespace CxFmLib
Partial Public Class CustomRebarFun
    ''' <summary>
    ''' 刷新梁竖向加强筋
    ''' </summary>
    ''' <param name="pBaseBeam"></param>
    ''' <param name="isNeedRecoRebar"></param>
    ''' <param name="isNeedJz">是否识别剪注</param>
    ''' <remarks></remarks>
    Public Shared Sub RefreshZzFun(pBaseBeam As XDbInstance.XInstanceBaseBeam, isNeedRecoRebar As Boolean, isNeedJz As Boolean)
        Dim pPoly As MxDrawXLib.MxDrawPolyline
        ' The location curve is the reference line for every later step: each GetZzPointBy call
        ' and GetListZzPoint receive pPoly, not the split pieces.
        pPoly = pBaseBeam.GetLocationCuve

        ' A beam with no location curve is left untouched; nothing has been read or written yet,
        ' so returning here has no side effects.
        If pPoly Is Nothing Then
            Return
        End If

        ' At least two vertices are needed to have a start and an end, and so any span at all.
        If pPoly.NumVerts < 2 Then
            Return
        End If

        '要求梁为直
        Dim Polylines As List(Of MxDrawXLib.MxDrawPolyline)
        ' The curve is split into simpler polylines. These pieces are used only to gather
        ' neighbours in the SelGj loop and to group points in GetListSameCurve; all other calls
        ' still use pPoly.
        Polylines = CustomRebarFun.GetSimplePolyline(pPoly)


        ' The structure type is the key for the database configuration and for the branch chosen
        ' below. An empty key returns before any span is touched.
        Dim tmpStrucureType As String = pBaseBeam.StructureType

        If tmpStrucureType = "" Then
            Return
        End If

        '延伸悬挑梁按外伸梁配置
        If pBaseBeam.SpanStr.Contains(RaldaZa.Main.GetString(5424)) Then
            If pBaseBeam.ComponentType = RaldaZa.Main.GetString(2216) Then
                tmpStrucureType = RaldaZa.Main.GetString(16686)
            ElseIf pBaseBeam.ComponentType = RaldaZa.Main.GetString(2206) Then
                tmpStrucureType = RaldaZa.Main.GetString(16696)
            End If
        End If

        Dim pBeamZzData As DB.AiFmDataConfig.BeamZzData
        pBeamZzData = Nothing
        ' The lookup uses the possibly replaced key. The configuration's DefaultBZzDatas names
        ' drive every branch below; a name that no ElseIf in the chosen branch matches is simply
        ' ignored.
        pBeamZzData = m_DbM.ProjectDb.GetBeamZzData(tmpStrucureType)

        Dim spans As List(Of XDbInstance.XInstanceBaseBeamSpan)
        ' The spans are read before any rebuild. They are reused by index in the loop near the
        ' end, so their order must match the order of the support points.
        spans = pBaseBeam.GetSpans()

        Dim ZzStartPt As MxDrawXLib.MxDrawPoint
        ' ZzStartPt and ZzEndPt are the start of the first span and the end of the last span. They
        ' bound the range handed to every point and curve lookup, so the search covers the whole
        ' beam as it is currently split.
        ZzStartPt = spans(0).StartPt

        Dim ZzEndPt As MxDrawXLib.MxDrawPoint
        ZzEndPt = spans(spans.Count - 1).EndPt

        ' The lists start empty and are only read after the SelGj loop, so whatever that loop adds
        ' is all the later steps see. The names with a trailing 1 or 2 are separate lists, not
        ' copies.
        Dim ZjmPoints As New List(Of XDbInstance.XInstancePoint)
        Dim ZjmPoints1 As New List(Of XDbInstance.XInstancePoint)
        Dim XjmPoints As New List(Of XDbInstance.XInstancePoint)
        Dim XjmPoints1 As New List(Of XDbInstance.XInstancePoint)
        Dim WallPoints As New List(Of XDbInstance.XInstancePoint)
        Dim WallPoints1 As New List(Of XDbInstance.XInstancePoint)
        Dim ZjCurves As New List(Of XDbInstance.XInstanceCurve)
        Dim XjCurves As New List(Of XDbInstance.XInstanceCurve)
        Dim TopDownCurves As New List(Of XDbInstance.XInstanceCurve)
        Dim TopDownCurves1 As New List(Of XDbInstance.XInstanceCurve)
        Dim TopDownCurves2 As New List(Of XDbInstance.XInstanceCurve)
        Dim YJLeftSymbolCurves As New List(Of XDbInstance.XInstanceCurve)
        Dim YJRightSymbolCurves As New List(Of XDbInstance.XInstanceCurve)
        Dim BHSymbolCurves As New List(Of XDbInstance.XInstanceCurve)
        Dim BPSymbolCurves As New List(Of XDbInstance.XInstanceCurve)
        Dim JgjSymbolCurves As New List(Of XDbInstance.XInstanceCurve)


        ' SelGj runs once per simple piece into the same lists, so neighbours of all pieces are
        ' merged together. The arguments are positional: TopDownCurves2 is passed before
        ' TopDownCurves1, so take care to keep that order when editing either side.
        For Each SelPoly As MxDrawXLib.MxDrawPolyline In Polylines
            '获取与选中梁相邻的构件
            SelGj(SelPoly, pBaseBeam, ZjmPoints, ZjmPoints1,
                  XjmPoints, XjmPoints1, WallPoints, WallPoints1, ZjCurves, XjCurves,
                  TopDownCurves, TopDownCurves2, TopDownCurves1, YJLeftSymbolCurves, YJRightSymbolCurves,
                  JgjSymbolCurves, BHSymbolCurves, BPSymbolCurves)
        Next
        ' ListZzPoint receives the reconciled groups from whichever branch runs. If no branch
        ' matches the structure type, it stays empty.
        Dim ListZzPoint As New List(Of ZzPoint)
        ' The default filter is kept only when pBaseBeam is neither of the two tested types. The
        ' filter chosen here is used only by the optional rebar recognition at the end.
        Dim mfilterClass As New FilterClass

        ' The two runtime types have separate branch sets. Keys are compared as exact strings, so
        ' one key can select a branch only under the type that lists it.
        If TypeOf pBaseBeam Is XDbInstance.XInstanceBeam Then
            mfilterClass = FilterClassUtil.GetBeamTypeFilter(True)
            ' This branch builds five groups. Points from the point lists go into TopZzPoints or
            ' TopZzPoints2, plain curves into TopZzPoints1, top/down and left-symbol curves into
            ' TopZzPoints3, and the three other symbol curve sets into TopZzPoints4.
            If tmpStrucureType = RaldaZa.Main.GetString(16686) Then

                Dim TopZzPoints As New List(Of ZzPoint)
                Dim TopZzPoints1 As New List(Of ZzPoint)
                Dim TopZzPoints2 As New List(Of ZzPoint)
                Dim TopZzPoints3 As New List(Of ZzPoint)
                Dim TopZzPoints4 As New List(Of ZzPoint)

                ' Each flag records which of two paired configuration names have been seen. Zero
                ' means neither, so the curves are never fetched.
                Dim ZjmJzNum As Integer = 0
                Dim ZjmJzNum1 As Integer = 0

                ' Every configured name is checked against one fixed set, and each match adds
                ' results to its group at once. The only deferred work is the flagged curve sets,
                ' which are fetched once after the loop.
                For Each SpanZzData As DB.AiFmDataConfig.BZzData In pBeamZzData.DefaultBZzDatas
                    '左下部筋
                    If SpanZzData.Name = RaldaZa.Main.GetString(2182) Then
                        GetZzPointByPoint(ZjmPoints, ZzStartPt, ZzEndPt, pPoly, TopZzPoints2)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16708) Then
                        GetZzPointByPoint(ZjmPoints1, ZzStartPt, ZzEndPt, pPoly, TopZzPoints2)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16718) Then
                        GetZzPointByPoint(XjmPoints, ZzStartPt, ZzEndPt, pPoly, TopZzPoints)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16728) Then
                        GetZzPointByPoint(WallPoints1, ZzStartPt, ZzEndPt, pPoly, TopZzPoints)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16736) Then
                        GetZzPointByPoint(WallPoints, ZzStartPt, ZzEndPt, pPoly, TopZzPoints)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(2222) Then
                        ' Both curve lists feed TopZzPoints1 with mode 0. A name that appears
                        ' twice in the configuration adds the same curves a second time.
                        GetZzPointByCurve(pBaseBeam, ZjCurves, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints1)
                        GetZzPointByCurve(pBaseBeam, XjCurves, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints1)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16744) Then
                        ' This is the first name of a pair. Seen alone it sets 1; seen after the
                        ' second name (value 2) it sets 3. For example, names in the order first
                        ' then second give 1 and then 3, and second then first give 2 and then 3.
                        ' A repeated first name keeps 1.
                        If ZjmJzNum = 2 Then
                            ZjmJzNum = 3
                        Else
                            ZjmJzNum = 1
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16764) Then
                        ' This is the mirror of the previous case: alone it sets 2, and after the
                        ' first name (value 1) it sets 3.
                        If ZjmJzNum = 1 Then
                            ZjmJzNum = 3
                        Else
                            ZjmJzNum = 2
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16784) Then
                        If ZjmJzNum1 = 2 Then
                            ZjmJzNum1 = 3
                        Else
                            ZjmJzNum1 = 1
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16802) Then
                        If ZjmJzNum1 = 1 Then
                            ZjmJzNum1 = 3
                        Else
                            ZjmJzNum1 = 2
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16820) Then
                        GetZzPointByCurve(pBaseBeam, YJLeftSymbolCurves, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints3)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16696) Then
                        GetZzPointByCurve(pBaseBeam, JgjSymbolCurves, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints4)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16828) Then
                        GetZzPointByCurve(pBaseBeam, BHSymbolCurves, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints4)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16840) Then
                        GetZzPointByCurve(pBaseBeam, BPSymbolCurves, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints4)
                    End If
                Next
                ' The flag value (1, 2 or 3) is passed as the mode argument, so one
                ' GetZzPointByCurve call covers whichever names of the pair were configured.
                If ZjmJzNum <> 0 Then
                    GetZzPointByCurve(pBaseBeam, TopDownCurves2, ZzStartPt, ZzEndPt, pPoly, ZjmJzNum, TopZzPoints3)
                End If
                If ZjmJzNum1 <> 0 Then
                    GetZzPointByCurve(pBaseBeam, TopDownCurves1, ZzStartPt, ZzEndPt, pPoly, ZjmJzNum1, TopZzPoints3)
                End If
                ' The reconciliation runs from TopZzPoints4 down to TopZzPoints. Each non-empty
                ' group is paired with the groups not handled yet and then passed to
                ' ExZzPointAboutBeam. Moving a block changes which groups are compared against
                ' each other.
                If TopZzPoints4.Count <> 0 Then
                    ExZzPointAboutPoint(TopZzPoints, TopZzPoints4)
                    ExZzPoint(TopZzPoints1, TopZzPoints4)
                    ExZzPointAboutPoint(TopZzPoints2, TopZzPoints4)
                    ExZzPoint(TopZzPoints3, TopZzPoints4)
                    ' Only the two groups built from symbol or top/down curves get this
                    ' single-list pass.
                    ExZzPointAboutBeam(TopZzPoints4)
                End If

                ' TopZzPoints4 is not paired with TopZzPoints3 here because that pairing already
                ' ran in the block above.
                If TopZzPoints3.Count <> 0 Then
                    ExZzPointAboutPoint(TopZzPoints, TopZzPoints3)
                    ExZzPoint(TopZzPoints1, TopZzPoints3)
                    ExZzPointAboutPoint(TopZzPoints2, TopZzPoints3)
                    ExZzPointAboutBeam(TopZzPoints3)
                End If

                ' TopZzPoints is paired with TopZzPoints2 through the dedicated DLJC-and-column
                ' helper, not ExZzPointAboutPoint. TopZzPoints2 then gets its own same-point pass.
                If TopZzPoints2.Count <> 0 Then
                    ExZzPointAboutDLJCAndColumn(TopZzPoints, TopZzPoints2)
                    ExZzPoint(TopZzPoints1, TopZzPoints2)
                    ExZzSamePoint(TopZzPoints2)
                End If
                ' TopZzPoints1 is the only group checked against the beam's overall start and end
                ' points.
                If TopZzPoints1.Count <> 0 Then
                    ExZzPointAboutPoint(TopZzPoints, TopZzPoints1)
                    ExZzPointAboutCoreWall(ZzStartPt, ZzEndPt, TopZzPoints1)
                End If


                ' The last group has no partner left, so only its own same-point pass runs.
                If TopZzPoints.Count <> 0 Then
                    ExZzSamePoint(TopZzPoints)
                End If

                ' The append order decides the order of points in ListZzPoint before
                ' GetListZzPoint processes it.
                ListZzPoint.AddRange(TopZzPoints)
                ListZzPoint.AddRange(TopZzPoints1)
                ListZzPoint.AddRange(TopZzPoints2)
                ListZzPoint.AddRange(TopZzPoints3)
                ListZzPoint.AddRange(TopZzPoints4)

            ElseIf tmpStrucureType = RaldaZa.Main.GetString(16854) Then

                Dim TopZzPoints As New List(Of ZzPoint)
                Dim TopZzPoints1 As New List(Of ZzPoint)
                Dim TopZzPoints2 As New List(Of ZzPoint)
                Dim TopZzPoints3 As New List(Of ZzPoint)
                Dim TopZzPoints4 As New List(Of ZzPoint)

                Dim ZjmJzNum As Integer = 0

                ' The set of names here leaves out the first pair of the branch above.
                For Each SpanZzData As DB.AiFmDataConfig.BZzData In pBeamZzData.DefaultBZzDatas

                    If SpanZzData.Name = RaldaZa.Main.GetString(2182) Then
                        GetZzPointByPoint(ZjmPoints, ZzStartPt, ZzEndPt, pPoly, TopZzPoints2)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16708) Then
                        GetZzPointByPoint(ZjmPoints1, ZzStartPt, ZzEndPt, pPoly, TopZzPoints2)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16718) Then
                        GetZzPointByPoint(XjmPoints, ZzStartPt, ZzEndPt, pPoly, TopZzPoints)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16728) Then
                        GetZzPointByPoint(WallPoints1, ZzStartPt, ZzEndPt, pPoly, TopZzPoints)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16736) Then
                        GetZzPointByPoint(WallPoints, ZzStartPt, ZzEndPt, pPoly, TopZzPoints)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(2222) Then
                        GetZzPointByCurve(pBaseBeam, ZjCurves, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints1)
                        GetZzPointByCurve(pBaseBeam, XjCurves, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints1)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16686) Then
                        ' The results are fetched at once with mode 0 into TopZzPoints3, so no
                        ' flag is needed for TopDownCurves2 in this branch.
                        GetZzPointByCurve(pBaseBeam, TopDownCurves2, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints3)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16784) Then
                        If ZjmJzNum = 2 Then
                            ZjmJzNum = 3
                        Else
                            ZjmJzNum = 1
                        End If

                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16802) Then
                        If ZjmJzNum = 1 Then
                            ZjmJzNum = 3
                        Else
                            ZjmJzNum = 2
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16820) Then
                        GetZzPointByCurve(pBaseBeam, YJLeftSymbolCurves, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints3)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16696) Then
                        GetZzPointByCurve(pBaseBeam, JgjSymbolCurves, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints4)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16828) Then
                        GetZzPointByCurve(pBaseBeam, BHSymbolCurves, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints4)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16840) Then
                        GetZzPointByCurve(pBaseBeam, BPSymbolCurves, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints4)
                    End If
                Next
                ' The reconciliation below repeats the order and pairings of the first beam
                ' branch, one group at a time.
                If ZjmJzNum <> 0 Then
                    GetZzPointByCurve(pBaseBeam, TopDownCurves1, ZzStartPt, ZzEndPt, pPoly, ZjmJzNum, TopZzPoints3)
                End If

                If TopZzPoints4.Count <> 0 Then
                    ExZzPointAboutPoint(TopZzPoints, TopZzPoints4)
                    ExZzPoint(TopZzPoints1, TopZzPoints4)
                    ExZzPointAboutPoint(TopZzPoints2, TopZzPoints4)
                    ExZzPoint(TopZzPoints3, TopZzPoints4)
                    ExZzPointAboutBeam(TopZzPoints4)
                End If

                If TopZzPoints3.Count <> 0 Then
                    ExZzPointAboutPoint(TopZzPoints, TopZzPoints3)
                    ExZzPoint(TopZzPoints1, TopZzPoints3)
                    ExZzPointAboutPoint(TopZzPoints2, TopZzPoints3)
                    ExZzPointAboutBeam(TopZzPoints3)
                End If

                If TopZzPoints2.Count <> 0 Then
                    ExZzPointAboutDLJCAndColumn(TopZzPoints, TopZzPoints2)
                    ExZzPoint(TopZzPoints1, TopZzPoints2)
                    ExZzSamePoint(TopZzPoints2)
                End If
                If TopZzPoints1.Count <> 0 Then
                    ExZzPointAboutPoint(TopZzPoints, TopZzPoints1)
                    ExZzPointAboutCoreWall(ZzStartPt, ZzEndPt, TopZzPoints1)
                End If


                If TopZzPoints.Count <> 0 Then
                    ExZzSamePoint(TopZzPoints)
                End If

                ListZzPoint.AddRange(TopZzPoints)
                ListZzPoint.AddRange(TopZzPoints1)
                ListZzPoint.AddRange(TopZzPoints2)
                ListZzPoint.AddRange(TopZzPoints3)
                ListZzPoint.AddRange(TopZzPoints4)


            ElseIf tmpStrucureType = RaldaZa.Main.GetString(16820) Then

                Dim TopZzPoints As New List(Of ZzPoint)
                Dim TopZzPoints1 As New List(Of ZzPoint)
                Dim TopZzPoints2 As New List(Of ZzPoint)

                Dim ZjmJzNum As Integer = 0
                Dim ZjmJzNum1 As Integer = 0
                Dim ZjmJzNum2 As Integer = 0

                ' Three name pairs drive three flags here. Each flag uses the same 0, 1, 2, 3
                ' scheme as the earlier branches.
                For Each SpanZzData As DB.AiFmDataConfig.BZzData In pBeamZzData.DefaultBZzDatas
                    If SpanZzData.Name = RaldaZa.Main.GetString(16718) Then
                        GetZzPointByPoint(XjmPoints, ZzStartPt, ZzEndPt, pPoly, TopZzPoints)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16728) Then
                        GetZzPointByPoint(WallPoints1, ZzStartPt, ZzEndPt, pPoly, TopZzPoints)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16736) Then
                        GetZzPointByPoint(WallPoints, ZzStartPt, ZzEndPt, pPoly, TopZzPoints)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(2222) Then
                        GetZzPointByCurve(pBaseBeam, ZjCurves, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints1)
                        GetZzPointByCurve(pBaseBeam, XjCurves, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints1)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16744) Then
                        If ZjmJzNum = 2 Then
                            ZjmJzNum = 3
                        Else
                            ZjmJzNum = 1
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16764) Then
                        If ZjmJzNum = 1 Then
                            ZjmJzNum = 3
                        Else
                            ZjmJzNum = 2
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16784) Then
                        If ZjmJzNum1 = 2 Then
                            ZjmJzNum1 = 3
                        Else
                            ZjmJzNum1 = 1
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16802) Then
                        If ZjmJzNum1 = 1 Then
                            ZjmJzNum1 = 3
                        Else
                            ZjmJzNum1 = 2
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16862) Then
                        ' The third pair sets the mode for YJLeftSymbolCurves. In the other beam
                        ' branches those curves are fetched with a fixed mode 0.
                        If ZjmJzNum2 = 2 Then
                            ZjmJzNum2 = 3
                        Else
                            ZjmJzNum2 = 1
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16880) Then
                        If ZjmJzNum2 = 1 Then
                            ZjmJzNum2 = 3
                        Else
                            ZjmJzNum2 = 2
                        End If
                    End If
                Next
                ' All three curve sets go to TopZzPoints2, so the reconciliation below treats them
                ' as one group.
                If ZjmJzNum <> 0 Then
                    GetZzPointByCurve(pBaseBeam, TopDownCurves2, ZzStartPt, ZzEndPt, pPoly, ZjmJzNum, TopZzPoints2)
                End If
                If ZjmJzNum1 <> 0 Then
                    GetZzPointByCurve(pBaseBeam, TopDownCurves1, ZzStartPt, ZzEndPt, pPoly, ZjmJzNum1, TopZzPoints2)
                End If
                If ZjmJzNum2 <> 0 Then
                    GetZzPointByCurve(pBaseBeam, YJLeftSymbolCurves, ZzStartPt, ZzEndPt, pPoly, ZjmJzNum2, TopZzPoints2)
                End If

                ' With three groups the order becomes TopZzPoints2, then TopZzPoints1, then
                ' TopZzPoints. TopZzPoints2 gets the beam pass because it holds the curve-based
                ' points.
                If TopZzPoints2.Count <> 0 Then
                    ExZzPointAboutPoint(TopZzPoints, TopZzPoints2)
                    ExZzPoint(TopZzPoints1, TopZzPoints2)
                    ExZzPointAboutBeam(TopZzPoints2)
                End If
                If TopZzPoints1.Count <> 0 Then
                    ExZzPointAboutPoint(TopZzPoints, TopZzPoints1)
                    ExZzPointAboutCoreWall(ZzStartPt, ZzEndPt, TopZzPoints1)
                End If


                If TopZzPoints.Count <> 0 Then
                    ExZzSamePoint(TopZzPoints)
                End If

                ListZzPoint.AddRange(TopZzPoints)
                ListZzPoint.AddRange(TopZzPoints1)
                ListZzPoint.AddRange(TopZzPoints2)

            ElseIf tmpStrucureType = RaldaZa.Main.GetString(16898) Then

                Dim TopZzPoints As New List(Of ZzPoint)
                Dim TopZzPoints1 As New List(Of ZzPoint)
                Dim TopZzPoints2 As New List(Of ZzPoint)

                Dim ZjmJzNum As Integer = 0
                Dim ZjmJzNum1 As Integer = 0

                For Each SpanZzData As DB.AiFmDataConfig.BZzData In pBeamZzData.DefaultBZzDatas
                    If SpanZzData.Name = RaldaZa.Main.GetString(16718) Then
                        GetZzPointByPoint(XjmPoints, ZzStartPt, ZzEndPt, pPoly, TopZzPoints)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16728) Then
                        GetZzPointByPoint(WallPoints1, ZzStartPt, ZzEndPt, pPoly, TopZzPoints)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16736) Then
                        GetZzPointByPoint(WallPoints, ZzStartPt, ZzEndPt, pPoly, TopZzPoints)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(2222) Then
                        GetZzPointByCurve(pBaseBeam, ZjCurves, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints1)
                        GetZzPointByCurve(pBaseBeam, XjCurves, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints1)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16744) Then
                        If ZjmJzNum = 2 Then
                            ZjmJzNum = 3
                        Else
                            ZjmJzNum = 1
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16764) Then
                        If ZjmJzNum = 1 Then
                            ZjmJzNum = 3
                        Else
                            ZjmJzNum = 2
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16784) Then
                        If ZjmJzNum1 = 2 Then
                            ZjmJzNum1 = 3
                        Else
                            ZjmJzNum1 = 1
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16802) Then
                        If ZjmJzNum1 = 1 Then
                            ZjmJzNum1 = 3
                        Else
                            ZjmJzNum1 = 2
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16820) Then
                        ' The left-symbol results share TopZzPoints2 with the flagged top/down
                        ' curves fetched after the loop.
                        GetZzPointByCurve(pBaseBeam, YJLeftSymbolCurves, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints2)
                    End If
                Next
                If ZjmJzNum <> 0 Then
                    GetZzPointByCurve(pBaseBeam, TopDownCurves2, ZzStartPt, ZzEndPt, pPoly, ZjmJzNum, TopZzPoints2)
                End If
                If ZjmJzNum1 <> 0 Then
                    GetZzPointByCurve(pBaseBeam, TopDownCurves1, ZzStartPt, ZzEndPt, pPoly, ZjmJzNum1, TopZzPoints2)
                End If

                ' The reconciliation order matches the previous three-group branch.
                If TopZzPoints2.Count <> 0 Then
                    ExZzPointAboutPoint(TopZzPoints, TopZzPoints2)
                    ExZzPoint(TopZzPoints1, TopZzPoints2)
                    ExZzPointAboutBeam(TopZzPoints2)
                End If
                If TopZzPoints1.Count <> 0 Then
                    ExZzPointAboutPoint(TopZzPoints, TopZzPoints1)
                    ExZzPointAboutCoreWall(ZzStartPt, ZzEndPt, TopZzPoints1)
                End If


                If TopZzPoints.Count <> 0 Then
                    ExZzSamePoint(TopZzPoints)
                End If

                ListZzPoint.AddRange(TopZzPoints)
                ListZzPoint.AddRange(TopZzPoints1)
                ListZzPoint.AddRange(TopZzPoints2)

            End If

        '基础梁
        ElseIf TypeOf pBaseBeam Is XDbInstance.XInstanceFoundationBeam Then
            ' This section handles foundation beams, using the foundation-beam filter for the
            ' later recognition. Plain curves here are fetched with mode 5 or 4 instead of 0, and
            ' the order of the groups differs from the beam section.
            mfilterClass = FilterClassUtil.GetFBTypeFilter(True)
            ' Five flags drive the top/down curves into TopZzPoints3 and the three symbol curve
            ' sets into TopZzPoints4. Only the left-symbol curves are still fetched directly.
            If tmpStrucureType = RaldaZa.Main.GetString(16696) Then

                Dim TopZzPoints As New List(Of ZzPoint)
                Dim TopZzPoints1 As New List(Of ZzPoint)
                Dim TopZzPoints2 As New List(Of ZzPoint)
                Dim TopZzPoints3 As New List(Of ZzPoint)
                Dim TopZzPoints4 As New List(Of ZzPoint)

                Dim ZjmJzNum As Integer = 0
                Dim ZjmJzNum1 As Integer = 0
                Dim ZjmJzNum2 As Integer = 0
                Dim ZjmJzNum3 As Integer = 0
                Dim ZjmJzNum4 As Integer = 0

                For Each SpanZzData As DB.AiFmDataConfig.BZzData In pBeamZzData.DefaultBZzDatas
                    '左下部筋
                    If SpanZzData.Name = RaldaZa.Main.GetString(2182) Then
                        GetZzPointByPoint(ZjmPoints, ZzStartPt, ZzEndPt, pPoly, TopZzPoints2)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16708) Then
                        GetZzPointByPoint(ZjmPoints1, ZzStartPt, ZzEndPt, pPoly, TopZzPoints2)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16718) Then
                        GetZzPointByPoint(XjmPoints, ZzStartPt, ZzEndPt, pPoly, TopZzPoints)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16728) Then
                        GetZzPointByPoint(WallPoints1, ZzStartPt, ZzEndPt, pPoly, TopZzPoints)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16736) Then
                        GetZzPointByPoint(WallPoints, ZzStartPt, ZzEndPt, pPoly, TopZzPoints)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16908) Then
                        ' Each of these two names fetches both curve lists into TopZzPoints1, one
                        ' with mode 5 and the other with mode 4. If both are configured, the same
                        ' curves are fetched twice with different modes.
                        GetZzPointByCurve(pBaseBeam, ZjCurves, ZzStartPt, ZzEndPt, pPoly, 5, TopZzPoints1)
                        GetZzPointByCurve(pBaseBeam, XjCurves, ZzStartPt, ZzEndPt, pPoly, 5, TopZzPoints1)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16926) Then
                        GetZzPointByCurve(pBaseBeam, ZjCurves, ZzStartPt, ZzEndPt, pPoly, 4, TopZzPoints1)
                        GetZzPointByCurve(pBaseBeam, XjCurves, ZzStartPt, ZzEndPt, pPoly, 4, TopZzPoints1)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16744) Then
                        If ZjmJzNum = 2 Then
                            ZjmJzNum = 3
                        Else
                            ZjmJzNum = 1
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16764) Then
                        If ZjmJzNum = 1 Then
                            ZjmJzNum = 3
                        Else
                            ZjmJzNum = 2
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16784) Then
                        If ZjmJzNum1 = 2 Then
                            ZjmJzNum1 = 3
                        Else
                            ZjmJzNum1 = 1
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16802) Then
                        If ZjmJzNum1 = 1 Then
                            ZjmJzNum1 = 3
                        Else
                            ZjmJzNum1 = 2
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16820) Then
                        GetZzPointByCurve(pBaseBeam, YJLeftSymbolCurves, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints3)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16944) Then
                        If ZjmJzNum2 = 2 Then
                            ZjmJzNum2 = 3
                        Else
                            ZjmJzNum2 = 1
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16966) Then
                        If ZjmJzNum2 = 1 Then
                            ZjmJzNum2 = 3
                        Else
                            ZjmJzNum2 = 2
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16988) Then
                        If ZjmJzNum3 = 2 Then
                            ZjmJzNum3 = 3
                        Else
                            ZjmJzNum3 = 1
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(17010) Then
                        If ZjmJzNum3 = 1 Then
                            ZjmJzNum3 = 3
                        Else
                            ZjmJzNum3 = 2
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(17032) Then
                        If ZjmJzNum4 = 2 Then
                            ZjmJzNum4 = 3
                        Else
                            ZjmJzNum4 = 1
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(17056) Then
                        If ZjmJzNum4 = 1 Then
                            ZjmJzNum4 = 3
                        Else
                            ZjmJzNum4 = 2
                        End If
                    End If
                Next
                ' These five deferred fetches correspond one to one with the five flags. A flag
                ' that stays 0 skips its curve set.
                If ZjmJzNum <> 0 Then
                    GetZzPointByCurve(pBaseBeam, TopDownCurves2, ZzStartPt, ZzEndPt, pPoly, ZjmJzNum, TopZzPoints3)
                End If
                If ZjmJzNum1 <> 0 Then
                    GetZzPointByCurve(pBaseBeam, TopDownCurves1, ZzStartPt, ZzEndPt, pPoly, ZjmJzNum1, TopZzPoints3)
                End If
                If ZjmJzNum2 <> 0 Then
                    GetZzPointByCurve(pBaseBeam, JgjSymbolCurves, ZzStartPt, ZzEndPt, pPoly, ZjmJzNum2, TopZzPoints4)
                End If
                If ZjmJzNum3 <> 0 Then
                    GetZzPointByCurve(pBaseBeam, BHSymbolCurves, ZzStartPt, ZzEndPt, pPoly, ZjmJzNum3, TopZzPoints4)
                End If
                If ZjmJzNum4 <> 0 Then
                    GetZzPointByCurve(pBaseBeam, BPSymbolCurves, ZzStartPt, ZzEndPt, pPoly, ZjmJzNum4, TopZzPoints4)
                End If


                ' Unlike the beam section, TopZzPoints3 is reconciled before TopZzPoints4. The
                ' TopZzPoints3/TopZzPoints4 pairing runs here, with TopZzPoints4 as the first
                ' argument.
                If TopZzPoints3.Count <> 0 Then
                    ExZzPointAboutPoint(TopZzPoints, TopZzPoints3)
                    ExZzPoint(TopZzPoints1, TopZzPoints3)
                    ExZzPointAboutPoint(TopZzPoints2, TopZzPoints3)
                    ExZzPoint(TopZzPoints4, TopZzPoints3)
                    ExZzPointAboutBeam(TopZzPoints3)
                End If

                ' TopZzPoints4 is not paired with TopZzPoints3 again; that pairing already ran in
                ' the block above.
                If TopZzPoints4.Count <> 0 Then
                    ExZzPointAboutPoint(TopZzPoints, TopZzPoints4)
                    ExZzPoint(TopZzPoints1, TopZzPoints4)
                    ExZzPointAboutPoint(TopZzPoints2, TopZzPoints4)
                    ExZzPointAboutBeam(TopZzPoints4)
                End If

                If TopZzPoints2.Count <> 0 Then
                    ExZzPointAboutDLJCAndColumn(TopZzPoints, TopZzPoints2)
                    ExZzPoint(TopZzPoints1, TopZzPoints2)
                    ExZzSamePoint(TopZzPoints2)
                End If
                If TopZzPoints1.Count <> 0 Then
                    ExZzPointAboutPoint(TopZzPoints, TopZzPoints1)
                    ExZzPointAboutCoreWall(ZzStartPt, ZzEndPt, TopZzPoints1)
                End If


                If TopZzPoints.Count <> 0 Then
                    ExZzSamePoint(TopZzPoints)
                End If

                ' TopZzPoints4 is appended before TopZzPoints3, matching the order in which they
                ' were reconciled.
                ListZzPoint.AddRange(TopZzPoints)
                ListZzPoint.AddRange(TopZzPoints1)
                ListZzPoint.AddRange(TopZzPoints2)
                ListZzPoint.AddRange(TopZzPoints4)
                ListZzPoint.AddRange(TopZzPoints3)

            ElseIf tmpStrucureType = RaldaZa.Main.GetString(16828) Then

                Dim TopZzPoints As New List(Of ZzPoint)
                Dim TopZzPoints1 As New List(Of ZzPoint)
                Dim TopZzPoints2 As New List(Of ZzPoint)
                Dim TopZzPoints3 As New List(Of ZzPoint)
                Dim TopZzPoints4 As New List(Of ZzPoint)

                Dim ZjmJzNum As Integer = 0
                Dim ZjmJzNum1 As Integer = 0

                For Each SpanZzData As DB.AiFmDataConfig.BZzData In pBeamZzData.DefaultBZzDatas
                    '左下部筋
                    If SpanZzData.Name = RaldaZa.Main.GetString(2182) Then
                        GetZzPointByPoint(ZjmPoints, ZzStartPt, ZzEndPt, pPoly, TopZzPoints2)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16708) Then
                        GetZzPointByPoint(ZjmPoints1, ZzStartPt, ZzEndPt, pPoly, TopZzPoints2)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16718) Then
                        GetZzPointByPoint(XjmPoints, ZzStartPt, ZzEndPt, pPoly, TopZzPoints)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16728) Then
                        GetZzPointByPoint(WallPoints1, ZzStartPt, ZzEndPt, pPoly, TopZzPoints)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16736) Then
                        GetZzPointByPoint(WallPoints, ZzStartPt, ZzEndPt, pPoly, TopZzPoints)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16908) Then
                        GetZzPointByCurve(pBaseBeam, ZjCurves, ZzStartPt, ZzEndPt, pPoly, 5, TopZzPoints1)
                        GetZzPointByCurve(pBaseBeam, XjCurves, ZzStartPt, ZzEndPt, pPoly, 5, TopZzPoints1)

                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16926) Then
                        GetZzPointByCurve(pBaseBeam, ZjCurves, ZzStartPt, ZzEndPt, pPoly, 4, TopZzPoints1)
                        GetZzPointByCurve(pBaseBeam, XjCurves, ZzStartPt, ZzEndPt, pPoly, 4, TopZzPoints1)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16686) Then
                        ' A fixed mode 0 is used here. The same curves are flag-driven in the
                        ' other two foundation branches.
                        GetZzPointByCurve(pBaseBeam, TopDownCurves2, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints3)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16784) Then
                        If ZjmJzNum = 2 Then
                            ZjmJzNum = 3
                        Else
                            ZjmJzNum = 1
                        End If

                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16802) Then
                        If ZjmJzNum = 1 Then
                            ZjmJzNum = 3
                        Else
                            ZjmJzNum = 2
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16820) Then
                        GetZzPointByCurve(pBaseBeam, YJLeftSymbolCurves, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints3)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16696) Then
                        GetZzPointByCurve(pBaseBeam, JgjSymbolCurves, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints4)


                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16988) Then
                        If ZjmJzNum1 = 2 Then
                            ZjmJzNum1 = 3
                        Else
                            ZjmJzNum1 = 1
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(17010) Then
                        If ZjmJzNum1 = 1 Then
                            ZjmJzNum1 = 3
                        Else
                            ZjmJzNum1 = 2
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16840) Then
                        GetZzPointByCurve(pBaseBeam, BPSymbolCurves, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints4)

                    End If
                Next
                ' The first flag here belongs to the name pair that drives TopDownCurves1
                ' elsewhere. The pair that drives TopDownCurves2 in other branches is not checked
                ' at all.
                If ZjmJzNum <> 0 Then
                    GetZzPointByCurve(pBaseBeam, TopDownCurves1, ZzStartPt, ZzEndPt, pPoly, ZjmJzNum, TopZzPoints3)
                End If
                ' BHSymbolCurves results go into TopZzPoints4 with the symbol groups, not into
                ' TopZzPoints3.
                If ZjmJzNum1 <> 0 Then
                    GetZzPointByCurve(pBaseBeam, BHSymbolCurves, ZzStartPt, ZzEndPt, pPoly, ZjmJzNum1, TopZzPoints4)
                End If


                ' The reconciliation and append order are the same as in the first foundation
                ' branch.
                If TopZzPoints3.Count <> 0 Then
                    ExZzPointAboutPoint(TopZzPoints, TopZzPoints3)
                    ExZzPoint(TopZzPoints1, TopZzPoints3)
                    ExZzPointAboutPoint(TopZzPoints2, TopZzPoints3)
                    ExZzPoint(TopZzPoints4, TopZzPoints3)
                    ExZzPointAboutBeam(TopZzPoints3)
                End If

                If TopZzPoints4.Count <> 0 Then
                    ExZzPointAboutPoint(TopZzPoints, TopZzPoints4)
                    ExZzPoint(TopZzPoints1, TopZzPoints4)
                    ExZzPointAboutPoint(TopZzPoints2, TopZzPoints4)
                    ExZzPointAboutBeam(TopZzPoints4)
                End If

                If TopZzPoints2.Count <> 0 Then
                    ExZzPointAboutDLJCAndColumn(TopZzPoints, TopZzPoints2)
                    ExZzPoint(TopZzPoints1, TopZzPoints2)
                    ExZzSamePoint(TopZzPoints2)
                End If
                If TopZzPoints1.Count <> 0 Then
                    ExZzPointAboutPoint(TopZzPoints, TopZzPoints1)
                    ExZzPointAboutCoreWall(ZzStartPt, ZzEndPt, TopZzPoints1)
                End If


                If TopZzPoints.Count <> 0 Then
                    ExZzSamePoint(TopZzPoints)
                End If

                ListZzPoint.AddRange(TopZzPoints)
                ListZzPoint.AddRange(TopZzPoints1)
                ListZzPoint.AddRange(TopZzPoints2)
                ListZzPoint.AddRange(TopZzPoints4)
                ListZzPoint.AddRange(TopZzPoints3)

            ElseIf tmpStrucureType = RaldaZa.Main.GetString(16840) Then

                Dim TopZzPoints As New List(Of ZzPoint)
                Dim TopZzPoints1 As New List(Of ZzPoint)
                Dim TopZzPoints2 As New List(Of ZzPoint)
                Dim TopZzPoints3 As New List(Of ZzPoint)
                Dim TopZzPoints4 As New List(Of ZzPoint)

                Dim ZjmJzNum As Integer = 0
                Dim ZjmJzNum1 As Integer = 0
                Dim ZjmJzNum2 As Integer = 0
                Dim ZjmJzNum3 As Integer = 0
                Dim ZjmJzNum4 As Integer = 0

                For Each SpanZzData As DB.AiFmDataConfig.BZzData In pBeamZzData.DefaultBZzDatas
                    '左下部筋
                    If SpanZzData.Name = RaldaZa.Main.GetString(2182) Then
                        GetZzPointByPoint(ZjmPoints, ZzStartPt, ZzEndPt, pPoly, TopZzPoints2)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16708) Then
                        GetZzPointByPoint(ZjmPoints1, ZzStartPt, ZzEndPt, pPoly, TopZzPoints2)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16718) Then
                        GetZzPointByPoint(XjmPoints, ZzStartPt, ZzEndPt, pPoly, TopZzPoints)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16728) Then
                        GetZzPointByPoint(WallPoints1, ZzStartPt, ZzEndPt, pPoly, TopZzPoints)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16736) Then
                        GetZzPointByPoint(WallPoints, ZzStartPt, ZzEndPt, pPoly, TopZzPoints)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16908) Then
                        GetZzPointByCurve(pBaseBeam, ZjCurves, ZzStartPt, ZzEndPt, pPoly, 5, TopZzPoints1)
                        GetZzPointByCurve(pBaseBeam, XjCurves, ZzStartPt, ZzEndPt, pPoly, 5, TopZzPoints1)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16926) Then
                        GetZzPointByCurve(pBaseBeam, ZjCurves, ZzStartPt, ZzEndPt, pPoly, 4, TopZzPoints1)
                        GetZzPointByCurve(pBaseBeam, XjCurves, ZzStartPt, ZzEndPt, pPoly, 4, TopZzPoints1)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16744) Then
                        If ZjmJzNum = 2 Then
                            ZjmJzNum = 3
                        Else
                            ZjmJzNum = 1
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16764) Then
                        If ZjmJzNum = 1 Then
                            ZjmJzNum = 3
                        Else
                            ZjmJzNum = 2
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16784) Then
                        If ZjmJzNum1 = 2 Then
                            ZjmJzNum1 = 3
                        Else
                            ZjmJzNum1 = 1
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16802) Then
                        If ZjmJzNum1 = 1 Then
                            ZjmJzNum1 = 3
                        Else
                            ZjmJzNum1 = 2
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16820) Then
                        GetZzPointByCurve(pBaseBeam, YJLeftSymbolCurves, ZzStartPt, ZzEndPt, pPoly, 0, TopZzPoints3)
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16944) Then
                        If ZjmJzNum2 = 2 Then
                            ZjmJzNum2 = 3
                        Else
                            ZjmJzNum2 = 1
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16966) Then
                        If ZjmJzNum2 = 1 Then
                            ZjmJzNum2 = 3
                        Else
                            ZjmJzNum2 = 2
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(16988) Then
                        If ZjmJzNum3 = 2 Then
                            ZjmJzNum3 = 3
                        Else
                            ZjmJzNum3 = 1
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(17010) Then
                        If ZjmJzNum3 = 1 Then
                            ZjmJzNum3 = 3
                        Else
                            ZjmJzNum3 = 2
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(17032) Then
                        If ZjmJzNum4 = 2 Then
                            ZjmJzNum4 = 3
                        Else
                            ZjmJzNum4 = 1
                        End If
                    ElseIf SpanZzData.Name = RaldaZa.Main.GetString(17056) Then
                        If ZjmJzNum4 = 1 Then
                            ZjmJzNum4 = 3
                        Else
                            ZjmJzNum4 = 2
                        End If
                    End If
                Next
                ' The same five flag-to-curve-set mapping is used as in the first foundation
                ' branch.
                If ZjmJzNum <> 0 Then
                    GetZzPointByCurve(pBaseBeam, TopDownCurves2, ZzStartPt, ZzEndPt, pPoly, ZjmJzNum, TopZzPoints3)
                End If
                If ZjmJzNum1 <> 0 Then
                    GetZzPointByCurve(pBaseBeam, TopDownCurves1, ZzStartPt, ZzEndPt, pPoly, ZjmJzNum1, TopZzPoints3)
                End If
                If ZjmJzNum2 <> 0 Then
                    GetZzPointByCurve(pBaseBeam, JgjSymbolCurves, ZzStartPt, ZzEndPt, pPoly, ZjmJzNum2, TopZzPoints4)
                End If
                If ZjmJzNum3 <> 0 Then
                    GetZzPointByCurve(pBaseBeam, BHSymbolCurves, ZzStartPt, ZzEndPt, pPoly, ZjmJzNum3, TopZzPoints4)
                End If
                If ZjmJzNum4 <> 0 Then
                    GetZzPointByCurve(pBaseBeam, BPSymbolCurves, ZzStartPt, ZzEndPt, pPoly, ZjmJzNum4, TopZzPoints4)
                End If


                If TopZzPoints3.Count <> 0 Then
                    ExZzPointAboutPoint(TopZzPoints, TopZzPoints3)
                    ExZzPoint(TopZzPoints1, TopZzPoints3)
                    ExZzPointAboutPoint(TopZzPoints2, TopZzPoints3)
                    ExZzPoint(TopZzPoints4, TopZzPoints3)
                    ExZzPointAboutBeam(TopZzPoints3)
                End If

                If TopZzPoints4.Count <> 0 Then
                    ExZzPointAboutPoint(TopZzPoints, TopZzPoints4)
                    ExZzPoint(TopZzPoints1, TopZzPoints4)
                    ExZzPointAboutPoint(TopZzPoints2, TopZzPoints4)
                    ExZzPointAboutBeam(TopZzPoints4)
                End If

                If TopZzPoints2.Count <> 0 Then
                    ExZzPointAboutDLJCAndColumn(TopZzPoints, TopZzPoints2)
                    ExZzPoint(TopZzPoints1, TopZzPoints2)
                    ExZzSamePoint(TopZzPoints2)
                End If
                If TopZzPoints1.Count <> 0 Then
                    ExZzPointAboutPoint(TopZzPoints, TopZzPoints1)
                    ExZzPointAboutCoreWall(ZzStartPt, ZzEndPt, TopZzPoints1)
                End If


                If TopZzPoints.Count <> 0 Then
                    ExZzSamePoint(TopZzPoints)
                End If

                ListZzPoint.AddRange(TopZzPoints)
                ListZzPoint.AddRange(TopZzPoints1)
                ListZzPoint.AddRange(TopZzPoints2)
                ListZzPoint.AddRange(TopZzPoints4)
                ListZzPoint.AddRange(TopZzPoints3)

            End If
        End If

        ' GetListZzPoint is given the location curve together with the merged candidates in their
        ' appended order. Its result is read only through ListZzPoint by the next call.
        GetListZzPoint(pPoly, ListZzPoint)


        '点到跨之间按左上部分配所有筋4.21
        Dim SameZzPoints As List(Of SameZzPoint) = GetListSameCurve(ListZzPoint, Polylines)

        ' GetListSameCurve groups the candidates by the simple pieces in Polylines, and
        ' GetNewPolyline turns the groups into the ordered support points. Each point carries a
        ' position, a bulge, a support handle and an instance.
        Dim NewZzPoints As List(Of ZzPoint) = GetNewPolyline(SameZzPoints)


        ' One span needs two points. With fewer, the method returns before any span, handle or
        ' count is written, so the beam keeps its previous layout.
        If NewZzPoints.Count < 2 Then
            Return
        End If



        ' Only when SpanStr contains none of the three checked substrings are end points that have
        ' no handle passed to SelGjByPoint, to look up a support there. Interior points are never
        ' looked up this way.
        If Not pBaseBeam.SpanStr.Contains(RaldaZa.Main.GetString(17080)) Then

            If Not pBaseBeam.SpanStr.Contains(RaldaZa.Main.GetString(5424)) Then
                If Not pBaseBeam.SpanStr.Contains(RaldaZa.Main.GetString(17086)) Then
                    ' An empty mHandle marks an end point that has no support handle yet.
                    If NewZzPoints(0).mHandle = "" Then
                        SelGjByPoint(NewZzPoints(0), pBaseBeam)
                    End If
                    If NewZzPoints(NewZzPoints.Count - 1).mHandle = "" Then
                        SelGjByPoint(NewZzPoints(NewZzPoints.Count - 1), pBaseBeam)
                    End If
                End If
            End If
        End If

        '悬挑梁不按支座

        If pBaseBeam.SpanStr.Contains(RaldaZa.Main.GetString(17086)) Then
            ' When the cantilever marker is present, the instances at both ends are cleared but
            ' their handles are kept. The handles are still copied into the spans below.
            NewZzPoints(0).mXInstance = Nothing
            NewZzPoints(NewZzPoints.Count - 1).mXInstance = Nothing
        End If


        ' N points give N-1 spans. For example, 4 points with 2 existing spans update spans 0 and
        ' 1 and append one new span for index 2. This loop only updates or appends; it never
        ' removes spans.
        For index = 0 To NewZzPoints.Count - 2
            ' A span past the end of the list read at the start has to be created; one inside the
            ' range is moved in place.
            If index > spans.Count - 1 Then
                Dim tmpPoly As MxDrawXLib.MxDrawPolyline
                tmpPoly = New MxDrawXLib.MxDrawPolyline
                ' The bulge is stored on the start vertex only, so each new span is a single
                ' segment, either straight or an arc, from this point to the next.
                tmpPoly.AddVertexAt(NewZzPoints(index).pt, NewZzPoints(index).pBugle, -1, -1)
                tmpPoly.AddVertexAt(NewZzPoints(index + 1).pt, 0, -1, -1)
                ' AddSpan is given the two-vertex polyline and two zeros. If it returns Nothing,
                ' the loop skips that index without setting handles and continues with the next
                ' pair.
                Dim newSpan As XDbInstance.XInstanceBaseBeamSpan = pBaseBeam.AddSpan(tmpPoly, 0, 0)
                If newSpan Is Nothing = True Then Continue For
                newSpan.StartSupportHandle = NewZzPoints(index).mHandle
                newSpan.EndSupportHandle = NewZzPoints(index + 1).mHandle
            Else
                ' An existing span keeps its identity. Only its curve, taken from this point to
                ' the next with the start point's bulge, and its two support handles are replaced.
                spans(index).SetLocationCuve(NewZzPoints(index).pt, NewZzPoints(index + 1).pt,
                                             NewZzPoints(index).pBugle)
                spans(index).StartSupportHandle = NewZzPoints(index).mHandle
                spans(index).EndSupportHandle = NewZzPoints(index + 1).mHandle
            End If
        Next
        Dim cusEntity As MxDrawXLib.MxDrawCustomEntity = pBaseBeam.GetEntity
        ' The stored count is the number of point pairs, not the number of spans in the list. The
        ' two differ when AddSpan returned Nothing or when old spans were left beyond the new
        ' points.
        cusEntity.SetLong(RaldaZa.Main.GetString(17092), NewZzPoints.Count - 1)
        ' The recognition flag is passed on to SetErrStr, and Refresh runs only after all spans
        ' and the count are written, so the redraw sees the final layout.
        pBaseBeam.SetErrStr(isNeedRecoRebar)
        pBaseBeam.Refresh(False)

        ' Recognition is optional. It works on a one-item list that holds only this beam.
        If isNeedRecoRebar Then

            Dim tempList As New List(Of XDbInstance.XInstance)
            tempList.Add(pBaseBeam)
            Dim tempPoly As MxDrawXLib.MxDrawPolyline
            tempPoly = pBaseBeam.GetGeometry()
            ' The beam geometry goes through ScalePolyline with 3000 to give the region that is
            ' passed to the recognition call together with the beam.
            tempPoly = RaldaZa.MxBase.MxMath.PolylineUtil.ScalePolyline(tempPoly, 3000)
            Dim reco As New RecoBeamRebar
            ' The filter chosen by beam type above and the flag from the caller are passed through
            ' unchanged.
            reco.RecoRebarByListXInstanceBaseBeam(False, isNeedJz, mfilterClass, tempList, tempPoly)
        End If

    End Sub


End Class
End Namespace
