' Copies beam rebar annotations between beam instances that share a full name, and clears drawn
' beam rebar. MatchSameXInstanceBaseBeam groups instances by FullName. The two
' ApplicationSameXInstanceBaseBeam overloads walk every span index of the first member's symbol
' and call the matching MatchSituRebar overload once per rebar field. The batch path takes the
' first non-empty value found in a group and writes it to all members, while the single-beam path
' uses the given beam as the source for the rest of its group. AsserRebar then runs on the
' affected beams and the display is refreshed once.
Imports BelneVia.Geometry
Imports RenraRio
Imports RenraRio.XDbInstance
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase
Imports RenraRio.XDbSymble
Imports System.Collections.Generic
Imports System.Linq
Namespace CxFmLib
Partial Public Class CustomRebarFun
#Region "判断是否填充文字处于中间"
    ''' <summary>
    ''' 判断是否填充文字处于中间
    ''' </summary>
    Public Shared Function JudgeIsSettlement(pText As MxDrawXLib.MxDrawText) As Boolean
        ' The centre is taken from the text's own bounding box before the box is enlarged, so the
        ' point tested against circles is the true text centre.
        Dim minpnt As New MxDrawXLib.MxDrawPoint
        Dim maxpnt As New MxDrawXLib.MxDrawPoint
        pText.GetBoundingBox(minpnt, maxpnt)
        Dim inspt = MxMath.GeometryMath.GetCenterPoint(minpnt, maxpnt)
        ' Grows the search rectangle by 1000 units on every side; a box (0,0)-(200,100) becomes
        ' (-1000,-1000)-(1200,1100) while the tested centre stays (100,50).
        minpnt.x -= 1000
        minpnt.y -= 1000
        maxpnt.x += 1000
        maxpnt.y += 1000
        Dim filter As New MxDrawXLib.MxDrawResbuf
        filter.AddStringEx("CIRCLE", 5020)
        Dim ents = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityByRect(minpnt, maxpnt, filter)
        ' No entities found near the text counts as "in the middle" and returns True.
        If (ents Is Nothing) Then
            Return True
        End If
        If (ents.Count() = 0) Then
            Return True
        End If
        ' Each found entity is cast to MxDrawCircle; the first circle whose outline passes through
        ' the centre returns False, so True means no nearby circle touches it.
        For Each ent As MxDrawXLib.MxDrawCircle In ents
            If BelneVia.Geometry.FMMath.IsPtOnCircle(ent, inspt) Then

                Return False
            End If
        Next
        Return True
    End Function
#End Region
#Region "批量匹配钢筋"


    ''' <summary>
    ''' 清除当前楼层所有梁钢筋
    ''' </summary>
    Public Shared Sub ClearBeamRebar(Optional deleteByLayer As Boolean = True)
        ' The layer mode erases every LINE entity returned for layer "WXJZWQD"; the other mode
        ' asks each beam instance on the active floor to erase its own rebar.
        If deleteByLayer Then
            Dim allents = GraphicFilter.GetAllEntity("WXJZWQD", "LINE", False)

            If allents IsNot Nothing Then
                If allents.Count > 0 Then
                    For Each ent In allents
                        ent.Erase()
                    Next
                End If
            End If
        Else
            ' Every returned XInstance is cast to XInstanceBaseBeam in the loop, so a non-beam
            ' element would raise InvalidCastException.
            Dim listXInstanceBase As List(Of XInstance) = PubModule.m_DbM.MxDraw.GetXInstace("XInstanceBaseBeam",
                                                                            PubModule.m_UiM.ActivityFloor)
            For Each pXInstanceBase As XDbInstance.XInstanceBaseBeam In listXInstanceBase
                pXInstanceBase.EraseBeamRebar()
            Next
        End If
    End Sub

    ''' <summary>
    ''' 直接批量匹配
    ''' </summary>
    Public Shared Sub MatchIntegration(listXInstanceBase As List(Of XInstance))
        ' Groups are copied with the message box suppressed, so batch matching shows no per-group
        ' prompt.
        Dim listSameXInstanceBaseBeam As List(Of List(Of XInstanceBaseBeam)) = MatchSameXInstanceBaseBeam(listXInstanceBase)
        For Each pSameXInstanceBaseBeam As List(Of XInstanceBaseBeam) In listSameXInstanceBaseBeam
            '不同名称的整体匹配
            ApplicationSameXInstanceBaseBeam(pSameXInstanceBaseBeam, False)
        Next
        ' AsserRebar runs only after all groups are copied, so it sees the final span values of
        ' every beam.
        For Each pXInstanceBase As XInstanceBaseBeam In listXInstanceBase
            '主要是立标高配筋的匹配
            pXInstanceBase.AsserRebar()
        Next
        ' The display is refreshed once, after all edits.
        PubModule.m_DbM.CptCadObj.UpdateDisplay()
    End Sub
    ''' <summary>
    ''' 单个更新
    ''' </summary>
    Public Shared Sub MatchIntegrationOne(pXInstanceBaseBeam As XDbInstance.XInstanceBaseBeam)
        ' Groups are rebuilt from all beams on the active floor, not only from the beam that was
        ' passed in.
        Dim listXInstanceBase As List(Of XInstance) = PubModule.m_DbM.MxDraw.GetXInstace("XInstanceBaseBeam",
                                                                        PubModule.m_UiM.ActivityFloor)
        Dim listSameXInstanceBaseBeam As List(Of List(Of XInstanceBaseBeam)) = MatchSameXInstanceBaseBeam(listXInstanceBase)
        For Each pSameXInstanceBaseBeam As List(Of XInstanceBaseBeam) In listSameXInstanceBaseBeam
            '不同名称的整体匹配
            If pSameXInstanceBaseBeam(0).GetXSymble.Id = pXInstanceBaseBeam.GetXSymble.Id Then
                ' The passed beam is the source, and its values overwrite the other members of the
                ' group.
                ApplicationSameXInstanceBaseBeam(pXInstanceBaseBeam, pSameXInstanceBaseBeam)
                '主要是立标高配筋的匹配
                For Each pp As XInstanceBaseBeam In pSameXInstanceBaseBeam
                    ' AsserRebar is limited to the matched group's members.
                    pp.AsserRebar()
                Next
                Exit For
            End If
        Next


        PubModule.m_DbM.CptCadObj.UpdateDisplay()
    End Sub
    ''' <summary>
    ''' 获取分组匹配相同的对象
    ''' </summary>
    Public Shared Function MatchSameXInstanceBaseBeam(listXInstanceBase As List(Of XInstance)) As List(Of List(Of XInstanceBaseBeam))
        ' Each inner list holds instances with equal FullName, in input order, and its first
        ' element serves as the key; for names A, B, A the result is [[A1, A2], [B1]].
        Dim listSameXInstanceBaseBeam As New List(Of List(Of XInstanceBaseBeam))
        ' Grouping is a linear search over existing groups for each instance, so the cost grows
        ' with instances times distinct names.
        For Each pXInstanceBase As XInstanceBaseBeam In listXInstanceBase
            Dim isexist As Boolean = False
            For Each pSameXInstanceBaseBeam As List(Of XInstanceBaseBeam) In listSameXInstanceBaseBeam
                If pSameXInstanceBaseBeam(0).FullName = pXInstanceBase.FullName Then
                    pSameXInstanceBaseBeam.Add(pXInstanceBase)
                    isexist = True
                    Exit For
                End If
            Next
            If Not isexist Then
                Dim listX As New List(Of XInstanceBaseBeam)
                listX.Add(pXInstanceBase)
                listSameXInstanceBaseBeam.Add(listX)
            End If
        Next
        Return listSameXInstanceBaseBeam
    End Function
    ''' <summary>
    ''' 对不同名称的梁匹配顶部钢筋 整体所有跨匹配第一跨
    ''' </summary>
    Public Shared Sub ApplicationSameXInstanceBaseBeam(pSameXInstanceBaseBeam As List(Of XInstanceBaseBeam), Optional isNeedTip As Boolean = True)

        ' The span count comes from the first member's symbol; a member whose own SpanCount
        ' differs is skipped inside MatchSituRebar.
        Dim pXSymbleBaseBeam As XDbSymble.XSymbleBaseBeam = pSameXInstanceBaseBeam(0).GetXSymble
        Dim spanCount As Integer = pXSymbleBaseBeam.GetSpanNum
        ' The eight keys must equal the string branches in MatchSituRebar exactly, or that field
        ' is silently not copied.
        For n As Integer = 0 To spanCount - 1
            MatchSituRebar(pSameXInstanceBaseBeam, n, "负筋")
            MatchSituRebar(pSameXInstanceBaseBeam, n, "负筋右")
            MatchSituRebar(pSameXInstanceBaseBeam, n, "跨中筋")
            MatchSituRebar(pSameXInstanceBaseBeam, n, "底筋")
            MatchSituRebar(pSameXInstanceBaseBeam, n, "箍筋")
            MatchSituRebar(pSameXInstanceBaseBeam, n, "侧面筋")
            MatchSituRebar(pSameXInstanceBaseBeam, n, "上部标高偏移")
            MatchSituRebar(pSameXInstanceBaseBeam, n, "下部标高偏移")
        Next
        If isNeedTip Then
            ' The reported count is group size minus one, and it is shown even when no field
            ' actually changed.
            MsgBox("已匹配" & pSameXInstanceBaseBeam.Count - 1 & "条梁", MsgBoxStyle.OkOnly, "提示")
        End If

    End Sub
    '整体匹配
    Public Shared Sub MatchSituRebar(listXInstanceBaseBeam As List(Of XInstanceBaseBeam), spanNum As Integer, rebarName As String)
        ' Two passes: the first finds a source value across the group, and the second writes it to
        ' every eligible member.
        Dim matchRebarValue As String = ""

        Dim exfindValue As Boolean = False
        '先找一个不为空的钢筋内容
        For Each pXInstanceBaseBeam As XInstanceBaseBeam In listXInstanceBaseBeam
            Dim pXSymbleBaseBeam = pXInstanceBaseBeam.GetXSymble

            ' Beams whose instance span count disagrees with their symbol's span count are neither
            ' used as a source nor written to.
            If pXSymbleBaseBeam.GetSpanNum <> pXInstanceBaseBeam.SpanCount Then
                Continue For
            End If
            Dim pXInstanceBaseBeamSpan As XInstanceBaseBeamSpan = pXInstanceBaseBeam.GetSpan(spanNum)
            If pXInstanceBaseBeamSpan Is Nothing Then
                Continue For
            End If


            ' For the six rebar text fields any span counts as a candidate, but the search only
            ' stops on a non-empty value; an empty one keeps looking at the next beam.
            If rebarName = "负筋" Then
                exfindValue = True
                matchRebarValue = pXInstanceBaseBeamSpan.Leftsteel
            ElseIf rebarName = "负筋右" Then
                exfindValue = True
                matchRebarValue = pXInstanceBaseBeamSpan.Rightsteel
            ElseIf rebarName = "跨中筋" Then
                exfindValue = True
                matchRebarValue = pXInstanceBaseBeamSpan.Centersteel
            ElseIf rebarName = "底筋" Then
                exfindValue = True
                matchRebarValue = pXInstanceBaseBeamSpan.Bottomsteel
            ElseIf rebarName = "箍筋" Then
                exfindValue = True
                matchRebarValue = pXInstanceBaseBeamSpan.Hooppj
            ElseIf rebarName = "侧面筋" Then
                exfindValue = True
                matchRebarValue = pXInstanceBaseBeamSpan.Sidesteel
            ElseIf rebarName = "上部标高偏移" Then
                ' Level offsets are taken only from a span whose set flag is non-zero and whose
                ' offset is non-zero; flag 1 with offset 0 is skipped.
                If (pXInstanceBaseBeamSpan.IsStartLevelOffsetSetJz = 0) Then
                    Continue For
                End If
                If pXInstanceBaseBeamSpan.StartLevelOffset = 0 Then
                    Continue For
                End If
                exfindValue = True
                matchRebarValue = pXInstanceBaseBeamSpan.StartLevelOffset
            ElseIf rebarName = "下部标高偏移" Then
                If (pXInstanceBaseBeamSpan.IsEndLevelOffsetSetJz = 0) Then
                    Continue For
                End If
                If pXInstanceBaseBeamSpan.EndLevelOffset = 0 Then
                    Continue For
                End If
                exfindValue = True
                matchRebarValue = pXInstanceBaseBeamSpan.EndLevelOffset
            End If
            If exfindValue AndAlso matchRebarValue <> "" Then
                Exit For
            End If
        Next
        ' If every member was empty, nothing is written. Otherwise the source beam is rewritten
        ' with its own value along with the rest.
        If exfindValue AndAlso matchRebarValue <> "" Then
            For Each pXInstanceBaseBeam As XInstanceBaseBeam In listXInstanceBaseBeam
                Dim pXSymbleBaseBeam = pXInstanceBaseBeam.GetXSymble
                If pXSymbleBaseBeam.GetSpanNum <> pXInstanceBaseBeam.SpanCount Then
                    Continue For
                End If
                Dim pXInstanceBaseBeamSpan As XInstanceBaseBeamSpan = pXInstanceBaseBeam.GetSpan(spanNum)
                If pXInstanceBaseBeamSpan Is Nothing Then
                    Continue For
                End If

                If rebarName = "负筋" Then
                    pXInstanceBaseBeamSpan.Leftsteel = matchRebarValue
                ElseIf rebarName = "负筋右" Then
                    pXInstanceBaseBeamSpan.Rightsteel = matchRebarValue
                ElseIf rebarName = "跨中筋" Then
                    pXInstanceBaseBeamSpan.Centersteel = matchRebarValue
                ElseIf rebarName = "底筋" Then
                    pXInstanceBaseBeamSpan.Bottomsteel = matchRebarValue
                ElseIf rebarName = "箍筋" Then
                    pXInstanceBaseBeamSpan.Hooppj = matchRebarValue
                ElseIf rebarName = "侧面筋" Then
                    pXInstanceBaseBeamSpan.Sidesteel = matchRebarValue
                ElseIf rebarName = "上部标高偏移" Then
                    ' Offsets are written only when the found text passes IsNumeric.
                    If matchRebarValue <> "" AndAlso IsNumeric(matchRebarValue) Then
                        pXInstanceBaseBeamSpan.StartLevelOffset = matchRebarValue
                    End If

                ElseIf rebarName = "下部标高偏移" Then
                    If matchRebarValue <> "" AndAlso IsNumeric(matchRebarValue) Then
                        pXInstanceBaseBeamSpan.EndLevelOffset = matchRebarValue
                    End If


                End If

            Next
        End If
    End Sub

    '条件匹配
    Public Shared Sub ApplicationSameXInstanceBaseBeam(pXInstanceBaseBeam As XInstanceBaseBeam, pSameXInstanceBaseBeam As List(Of XInstanceBaseBeam), Optional isNeedTip As Boolean = True)

        Dim pXSymbleBaseBeam As XDbSymble.XSymbleBaseBeam = pSameXInstanceBaseBeam(0).GetXSymble
        Dim spanCount As Integer = pXSymbleBaseBeam.GetSpanNum
        For n As Integer = 0 To spanCount - 1
            MatchSituRebar(pXInstanceBaseBeam, pSameXInstanceBaseBeam, n, "负筋")
            MatchSituRebar(pXInstanceBaseBeam, pSameXInstanceBaseBeam, n, "负筋右")
            MatchSituRebar(pXInstanceBaseBeam, pSameXInstanceBaseBeam, n, "跨中筋")
            MatchSituRebar(pXInstanceBaseBeam, pSameXInstanceBaseBeam, n, "底筋")
            MatchSituRebar(pXInstanceBaseBeam, pSameXInstanceBaseBeam, n, "箍筋")
            MatchSituRebar(pXInstanceBaseBeam, pSameXInstanceBaseBeam, n, "侧面筋")
            MatchSituRebar(pXInstanceBaseBeam, pSameXInstanceBaseBeam, n, "上部标高偏移")
            MatchSituRebar(pXInstanceBaseBeam, pSameXInstanceBaseBeam, n, "下部标高偏移")
        Next
        If isNeedTip Then
            MsgBox("已匹配" & pSameXInstanceBaseBeam.Count - 1 & "条梁", MsgBoxStyle.OkOnly, "提示")
        End If

    End Sub
    '整体匹配
    Public Shared Sub MatchSituRebar(mXInstanceBaseBeam As XInstanceBaseBeam, listXInstanceBaseBeam As List(Of XInstanceBaseBeam), spanNum As Integer, rebarName As String)
        ' This overload uses one fixed source beam instead of searching the group for the first
        ' filled value.
        Dim matchRebarValue As String = ""
        Dim pXSymbleBaseBeam = mXInstanceBaseBeam.GetXSymble
        ' If the source beam's span count disagrees with its symbol, this field is not copied to
        ' any beam.
        If pXSymbleBaseBeam.GetSpanNum <> mXInstanceBaseBeam.SpanCount Then
            Exit Sub
        End If
        Dim pXInstanceBaseBeamSpan As XInstanceBaseBeamSpan = mXInstanceBaseBeam.GetSpan(spanNum)

        If rebarName = "负筋" Then
            matchRebarValue = pXInstanceBaseBeamSpan.Leftsteel
        ElseIf rebarName = "负筋右" Then
            matchRebarValue = pXInstanceBaseBeamSpan.Rightsteel
        ElseIf rebarName = "跨中筋" Then
            matchRebarValue = pXInstanceBaseBeamSpan.Centersteel
        ElseIf rebarName = "底筋" Then
            matchRebarValue = pXInstanceBaseBeamSpan.Bottomsteel
        ElseIf rebarName = "箍筋" Then
            matchRebarValue = pXInstanceBaseBeamSpan.Hooppj
        ElseIf rebarName = "侧面筋" Then
            matchRebarValue = pXInstanceBaseBeamSpan.Sidesteel
        ElseIf rebarName = "上部标高偏移" Then
            ' Unlike the batch overload, offsets here are read without checking the set flag or a
            ' zero value.
            matchRebarValue = pXInstanceBaseBeamSpan.StartLevelOffset
        ElseIf rebarName = "下部标高偏移" Then
            matchRebarValue = pXInstanceBaseBeamSpan.EndLevelOffset
        End If

        ' An empty source value leaves every target unchanged.
        If matchRebarValue <> "" Then
            For Each pXInstanceBaseBeam As XInstanceBaseBeam In listXInstanceBaseBeam
                ' A target is compared against the source symbol's span count, not against its own
                ' symbol's count.
                If pXSymbleBaseBeam.GetSpanNum <> pXInstanceBaseBeam.SpanCount Then
                    Continue For
                End If
                ' The source itself is skipped by matching the target entity's handle to the
                ' source handle.
                If pXInstanceBaseBeam.GetEntity.handle = mXInstanceBaseBeam.GetHandle Then
                    Continue For
                End If
                Dim pXInstanceBaseBeamSpan1 = pXInstanceBaseBeam.GetSpan(spanNum)
                If rebarName = "负筋" Then
                    pXInstanceBaseBeamSpan1.Leftsteel = matchRebarValue
                ElseIf rebarName = "负筋右" Then
                    pXInstanceBaseBeamSpan1.Rightsteel = matchRebarValue
                ElseIf rebarName = "跨中筋" Then
                    pXInstanceBaseBeamSpan1.Centersteel = matchRebarValue
                ElseIf rebarName = "底筋" Then
                    pXInstanceBaseBeamSpan1.Bottomsteel = matchRebarValue
                ElseIf rebarName = "箍筋" Then
                    pXInstanceBaseBeamSpan1.Hooppj = matchRebarValue
                ElseIf rebarName = "侧面筋" Then
                    pXInstanceBaseBeamSpan1.Sidesteel = matchRebarValue
                ElseIf rebarName = "上部标高偏移" Then
                    ' Offsets are assigned only when the source text is numeric; other fields are
                    ' copied as they are.
                    If matchRebarValue <> "" AndAlso IsNumeric(matchRebarValue) Then
                        pXInstanceBaseBeamSpan1.StartLevelOffset = matchRebarValue
                    End If
                ElseIf rebarName = "下部标高偏移" Then
                    If matchRebarValue <> "" AndAlso IsNumeric(matchRebarValue) Then
                        pXInstanceBaseBeamSpan1.EndLevelOffset = matchRebarValue
                    End If

                End If

            Next
        End If

    End Sub


#End Region
End Class
End Namespace
