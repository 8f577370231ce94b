' Keeps the data for a rebar annotation in the CAD drawing and builds its geometry from it. That
' data is two picked points, the label text, an extension-size string and the handle lists of the
' walls and beams the rebar rests on, all stored as keyed values on the custom entity mCus.
' GetFjZz, GetLeftZz and GetRightZz turn the handle lists into supports. GetTrueLocation narrows a
' multi-span support to the span the picked line crosses. GetBjLeftSize and GetBjRightSize split
' bjSize into the extension lengths for each side. GetBoardRebarBaseLine combines all of this into
' an outline that AssertBoardRebar writes back onto the entity, so the picked points and handle
' lists must be set before those calls.
Imports RenraRio.XDbSymble
Imports FenreNexCommon
Imports FenreNexCommon.Sort
Imports RenraRio.DB
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports RaldaZa.MxBase
Imports MxDrawXLib


Namespace XDbInstance
    ''' <summary>
    ''' Shared base for the rebar kinds told apart by ComponentType: beam, core wall, board and
    ''' board-left. Most properties keep no field of their own. They read or write keyed values on
    ''' mCus, so the values live on the drawing entity rather than in this object.
    ''' </summary>
    Public MustInherit Class XInstanceBoardRebar
        Inherits XInstance

        ''' <summary>
        ''' Protected because the class is MustInherit; it only forwards to XInstance.
        ''' </summary>
        Protected Sub New()
            MyBase.New()


        End Sub

        ''' <summary>
        ''' Hidden from the property grid; it is the external id kept as extended data on the
        ''' entity.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property RevitId As Integer
            Get
                ' r starts at 0 and the success flag of GetxDataLong is not checked, so the
                ' property returns whatever r holds after the call.
                Dim r As Integer
                GetEntity.GetxDataLong(g_Revit_RevitID_Str, 0, r)
                Return r
            End Get
        End Property

        ''' <summary>
        ''' Comma-separated handle list that GetListBoardRevitId reads back. The setter ignores
        ''' Nothing and empty text, so the stored list cannot be cleared through this property.
        ''' </summary>
        <Browsable(False)>
        Public Property BoardList As String
            Get
                Return mCus.GetString(g_Revit_BoardList_Str)
            End Get

            Set(ByVal value As String)
                ' Empty input is dropped before it reaches mCus, so the previous list stays in
                ' place.
                If value Is Nothing Or value = "" Then Return
                mCus.SetString(g_Revit_BoardList_Str, value)
            End Set
        End Property
        ''' <summary>
        ''' Resolves each handle in BoardList to a drawing entity and wraps it with CreateAttrBase.
        ''' It keeps the RevitId extended data only for entities whose ComponentType is g_Board_Str
        ''' and that actually carry the value. Empty items, handles with no entity and entities that
        ''' do not wrap are skipped. Example: "1A,,2B", where 1A is a board holding id 57 and 2B is
        ''' a beam, gives a list containing only 57.
        ''' </summary>
        Public Function GetListBoardRevitId() As List(Of Integer)
            Dim r As New List(Of Integer)
            Dim a = Split(BoardList, ",")
            For Each strBoardHandle In a
                If strBoardHandle = "" Then Continue For
                Dim cadEntity = m_DbM.CptCadObj.HandleToObject(strBoardHandle)
                If cadEntity Is Nothing Then Continue For
                Dim cadEntityBoard As MxDrawEntity = cadEntity
                Dim xInstance As XInstance = CreateAttrBase(m_DbM.CptCadObj, cadEntityBoard)
                If xInstance Is Nothing Then Continue For
                If xInstance.ComponentType = g_Board_Str Then
                    Dim intRevitID As Integer = 0

                    ' Unlike the RevitId property, the boolean result is checked here, so a board
                    ' without the value adds nothing instead of a 0.
                    If cadEntityBoard.GetxDataLong(g_Revit_RevitID_Str, 0, intRevitID) = True Then
                        r.Add(intRevitID)
                    End If
                End If
            Next
            Return r
        End Function

        ''' <summary>
        ''' Maps the four rebar ComponentType codes to their display names; any other type gives an
        ''' empty string.
        ''' </summary>
        Public Function GetTypeName() As String
            If ComponentType = g_BeamRebar_Str Then
                Return g_BeamRebar_Str_Name
            ElseIf ComponentType = g_CoreWallRebar_Str Then
                Return g_CoreWallRebar_Str_Name
            ElseIf ComponentType = g_BoardLeftRebar_Str Then
                Return g_BoardLeftRebar_Str_Name
            ElseIf ComponentType = g_BoardRebar_Str Then
                Return g_BoardRebar_Str_Name
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Position of the annotation text. GetBjLeftSize and GetBjRightSize treat (0,0) as "no
        ''' text placed" and then decide the side from the support polygon instead of from this
        ''' point.
        ''' </summary>
        <Browsable(False)>
        Public Property textObjPoint As MxDrawPoint
            Get
                Return mCus.GetPoint(g_Revit_TextObjectpPoint_Str)
            End Get

            Set(ByVal value As MxDrawPoint)
                ' Nothing is ignored, so the stored text point is never cleared through this
                ' setter.
                If value Is Nothing Then Return
                mCus.SetPoint(g_Revit_TextObjectpPoint_Str, value)
            End Set
        End Property

        ''' <summary>
        ''' 第一个定位点
        ''' </summary>
        ''' <returns></returns>
        <Browsable(False)>
        Property boardLineFirstPt As MxDrawPoint
            Get
                ' First picked point of the rebar line. With boardLineSecondPt it defines the line
                ' that every support search and base-line construction starts from, and it is the
                ' "left" end in all of them.
                Return mCus.GetPoint(g_Revit_boardLineFirstPt_Str)
            End Get
            Set(ByVal value As MxDrawPoint)
                ' Unlike textObjPoint, this setter has no Nothing guard; the value goes to
                ' SetPoint as given.
                mCus.SetPoint(g_Revit_boardLineFirstPt_Str, value)
            End Set
        End Property

        ''' <summary>
        ''' 第二个定位点
        ''' </summary>
        ''' <returns></returns>
        <Browsable(False)>
        Property boardLineSecondPt As MxDrawPoint
            Get
                ' The "right" end of the picked line. GetRightZz measures distances from it, and
                ' right extensions run in the first-to-second direction.
                Return mCus.GetPoint(g_Revit_boardLineSecondPt_Str)
            End Get
            Set(ByVal value As MxDrawPoint)
                mCus.SetPoint(g_Revit_boardLineSecondPt_Str, value)
            End Set
        End Property

        ''' <summary>
        ''' Shown in the property grid with a drop-down from BjConverter. The text itself is kept on
        ''' the XSymbleBoardRebar symbol rather than on mCus, so the getter requires mXSymble to be
        ''' of that type.
        ''' </summary>
        <DisplayName("板配筋标注")>
        <PropertyOrder(31)>
        <TypeConverter(GetType(BjConverter))>
        <Category("钢筋信息")>
        Public Property bjBz As String
            Get
                Return CType(mXSymble, XSymbleBoardRebar).bjBz
            End Get

            Set(ByVal value As String)
                If value Is Nothing Or value = "" Then Return
                value = value.ToUpper()
                value = value.Replace("Ⅰ", "I")
                ' The pattern and its explanation come from the system database at each
                ' assignment, so changing that entry changes what is accepted without touching
                ' this code.
                Dim strRegex = m_DbM.SystemDb.GetRebarMatchItem("RebarLayedPattern")
                Dim m As Match = Regex.Match(value, strRegex.Value)
                If m.Success Then
                    ' Only the matched part is stored, so any text before or after the match is
                    ' dropped. UpdateText then refreshes the drawn label.
                    value = m.Value
                    CType(mXSymble, XSymbleBoardRebar).bjBz = value
                    UpdateText()
                Else
                    ' When nothing matches, the user sees the pattern's Explain text and the
                    ' previous value stays as it was.
                    MsgBox(strRegex.Explain, , "提示")
                    Return
                End If
            End Set
        End Property

        ''' <summary>
        ''' Left extension length parsed from bjSize. Two comma-separated values give left = first
        ''' and right = second. A single value belongs to one side only, chosen by geometry. Any
        ''' other count, or a non-numeric part, gives 0. Example: "1200,800" gives 1200 here and 800
        ''' from GetBjRightSize; "1200,800,600" gives 0 on both sides.
        ''' </summary>
        Public Function GetBjLeftSize() As Double
            Dim r As Double = 0
            ' Split on commas; an empty bjSize gives a single empty item, which IsNumeric rejects,
            ' so the result is 0.
            Dim a = bjSize.Split(",")
            If a.Count = 1 Then
                If IsNumeric(a(0)) Then

                    ' A text point at the origin means no text was placed. The single value then
                    ' goes left only when the first picked point lies outside the support polygon:
                    ' the FjZz support for board rebar, the left support for board-left rebar.
                    ' Other component types leave 0.
                    If textObjPoint.x = 0 AndAlso textObjPoint.y = 0 Then
                        If ComponentType = g_BoardRebar_Str Then
                            Dim XInstanceCurve As XInstanceCurve = GetFjZz()
                            If XInstanceCurve IsNot Nothing Then
                                ' a(0) is turned into a Double by VB's implicit conversion; the
                                ' IsNumeric test above guards it.
                                If MxMath.PolylineUtil.IsPointInPolygon(boardLineFirstPt, XInstanceCurve.GetGeometry) = False Then r = a(0)
                            End If
                        ElseIf ComponentType = g_BoardLeftRebar_Str Then
                            Dim leftXInstanceCurve As XInstanceCurve = GetLeftZz()
                            If leftXInstanceCurve IsNot Nothing Then
                                If MxMath.PolylineUtil.IsPointInPolygon(boardLineFirstPt, leftXInstanceCurve.GetGeometry) = False Then r = a(0)
                            End If
                        End If
                    Else

                        ' With a placed text point, the side is judged from that point. The picked
                        ' line, extended both ways, must cross the support's true location exactly
                        ' once; otherwise the result stays 0.
                        If ComponentType = g_BoardRebar_Str Then
                            Dim XInstanceCurve As XInstanceCurve = GetFjZz()
                            If XInstanceCurve IsNot Nothing Then
                                Dim polyline = GetTrueLocation(XInstanceCurve)
                                If polyline IsNot Nothing Then
                                    Dim ll = MxGraphic.GraphicConstruct.ConstructLine(boardLineFirstPt, boardLineSecondPt)
                                    Dim pts = ll.IntersectWith(polyline, MCAD_McExtendOption.McExtendBoth)
                                    If pts IsNot Nothing AndAlso pts.Count = 1 Then
                                        Dim dis1 As Double = pts.Item(0).DistanceTo(boardLineFirstPt)
                                        Dim dis2 As Double = pts.Item(0).DistanceTo(boardLineSecondPt)
                                        ' A segment is built from the crossing to whichever picked
                                        ' point is farther, then turned about the crossing so it
                                        ' lies across the picked line. When the crossing lies
                                        ' between the two picked points, turning by -90 toward the
                                        ' first point and +90 toward the second gives the same
                                        ' heading, so "左" means the same side whichever end is
                                        ' farther.
                                        If dis1 > dis2 Then
                                            Dim ll1 = MxGraphic.GraphicConstruct.ConstructLine(pts.Item(0), boardLineFirstPt)
                                            ll1.Rotate(pts.Item(0), MxMath.GeometryMath.AngleToRadian(-90))
                                            Dim strOrder = MxDbOperation.JudgePtOrientation(ll1.StartPoint, ll1.EndPoint, textObjPoint)
                                            If strOrder = "左" Then
                                                r = a(0)
                                            End If
                                        Else
                                            Dim ll2 = MxGraphic.GraphicConstruct.ConstructLine(pts.Item(0), boardLineSecondPt)
                                            ll2.Rotate(pts.Item(0), MxMath.GeometryMath.AngleToRadian(90))
                                            Dim strOrder = MxDbOperation.JudgePtOrientation(ll2.StartPoint, ll2.EndPoint, textObjPoint)
                                            If strOrder = "左" Then
                                                r = a(0)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf ComponentType = g_BoardLeftRebar_Str Then
                            Dim leftXInstanceCurve As XInstanceCurve = GetLeftZz()
                            If leftXInstanceCurve IsNot Nothing Then
                                Dim polyline = GetTrueLocation(leftXInstanceCurve)
                                If polyline IsNot Nothing Then
                                    Dim ll = MxGraphic.GraphicConstruct.ConstructLine(boardLineFirstPt, boardLineSecondPt)
                                    Dim pts = ll.IntersectWith(polyline, MCAD_McExtendOption.McExtendBoth)
                                    If pts IsNot Nothing AndAlso pts.Count = 1 Then
                                        ' For board-left rebar the segment always runs from the
                                        ' crossing with the left support toward the second point,
                                        ' turned +90. GetBjRightSize builds the same heading from
                                        ' the right support.
                                        Dim ll2 = MxGraphic.GraphicConstruct.ConstructLine(pts.Item(0), boardLineSecondPt)
                                        ll2.Rotate(pts.Item(0), MxMath.GeometryMath.AngleToRadian(90))
                                        Dim strOrder = MxDbOperation.JudgePtOrientation(ll2.StartPoint, ll2.EndPoint, textObjPoint)
                                        If strOrder = "左" Then
                                            r = a(0)
                                        End If
                                    End If
                                End If
                            End If
                        End If


                    End If


                End If
            ElseIf a.Count = 2 Then
                ' Two values: the first is the left size, with no geometry involved.
                If IsNumeric(a(0)) Then
                    r = a(0)
                End If
            End If
            ' Values under 100, including negatives and the 0 default, come back as 0. A size of
            ' 50 therefore counts the same as no size, and "1200,50" gives 1200 on the left and 0
            ' on the right.
            If r < 100 Then
                r = 0
            End If
            Return r
        End Function

        ''' <summary>
        ''' Mirror of GetBjLeftSize for the right side, with the same parsing and the same 100
        ''' threshold. A single value is taken when boardLineSecondPt lies outside the support
        ''' polygon, or when the text is judged "右". With two values, the second one is returned.
        ''' </summary>
        Public Function GetBjRightSize() As Double
            Dim r As Double = 0
            Dim a = bjSize.Split(",")
            If a.Count = 1 Then
                If IsNumeric(a(0)) Then
                    ' Same "no text placed" test as the left method, but against the second picked
                    ' point.
                    If textObjPoint.x = 0 AndAlso textObjPoint.y = 0 Then
                        If ComponentType = g_BoardRebar_Str Then
                            Dim XInstanceCurve As XInstanceCurve = GetFjZz()
                            If XInstanceCurve IsNot Nothing Then
                                If MxMath.PolylineUtil.IsPointInPolygon(boardLineSecondPt, XInstanceCurve.GetGeometry) = False Then r = a(0)
                            End If
                        ElseIf ComponentType = g_BoardLeftRebar_Str Then
                            ' Board-left rebar tests against the support from GetRightZz here,
                            ' where the left method uses GetLeftZz.
                            Dim rightXInstanceCurve As XInstanceCurve = GetRightZz()
                            If rightXInstanceCurve IsNot Nothing Then
                                If MxMath.PolylineUtil.IsPointInPolygon(boardLineSecondPt, rightXInstanceCurve.GetGeometry) = False Then r = a(0)
                            End If
                        End If
                    Else

                        If ComponentType = g_BoardRebar_Str Then
                            Dim XInstanceCurve As XInstanceCurve = GetFjZz()
                            If XInstanceCurve IsNot Nothing Then

                                Dim polyline = GetTrueLocation(XInstanceCurve)
                                If polyline IsNot Nothing Then
                                    Dim ll = MxGraphic.GraphicConstruct.ConstructLine(boardLineFirstPt, boardLineSecondPt)
                                    Dim pts = ll.IntersectWith(polyline, MCAD_McExtendOption.McExtendBoth)
                                    If pts IsNot Nothing AndAlso pts.Count = 1 Then
                                        Dim dis1 As Double = pts.Item(0).DistanceTo(boardLineFirstPt)
                                        Dim dis2 As Double = pts.Item(0).DistanceTo(boardLineSecondPt)
                                        ' The same farther-end choice and turn as in
                                        ' GetBjLeftSize, so for one text point the two methods
                                        ' compare against the same heading and differ only in
                                        ' which answer they accept.
                                        If dis1 > dis2 Then
                                            Dim ll1 = MxGraphic.GraphicConstruct.ConstructLine(pts.Item(0), boardLineFirstPt)
                                            ll1.Rotate(pts.Item(0), MxMath.GeometryMath.AngleToRadian(-90))
                                            Dim strOrder = MxDbOperation.JudgePtOrientation(ll1.StartPoint, ll1.EndPoint, textObjPoint)
                                            If strOrder = "右" Then
                                                r = a(0)
                                            End If
                                        Else
                                            Dim ll2 = MxGraphic.GraphicConstruct.ConstructLine(pts.Item(0), boardLineSecondPt)
                                            ll2.Rotate(pts.Item(0), MxMath.GeometryMath.AngleToRadian(90))
                                            Dim strOrder = MxDbOperation.JudgePtOrientation(ll2.StartPoint, ll2.EndPoint, textObjPoint)
                                            If strOrder = "右" Then
                                                r = a(0)
                                            End If
                                        End If
                                    End If
                                End If

                            End If
                        ElseIf ComponentType = g_BoardLeftRebar_Str Then
                            ' For board-left rebar the segment runs from the crossing with the
                            ' right support toward the first point and is turned -90. This gives
                            ' the same heading as the left method's +90 turn toward the second
                            ' point.
                            Dim rightXInstanceCurve As XInstanceCurve = GetRightZz()
                            If rightXInstanceCurve IsNot Nothing Then
                                Dim polyline1 = GetTrueLocation(rightXInstanceCurve)
                                If polyline1 IsNot Nothing Then
                                    Dim ll = MxGraphic.GraphicConstruct.ConstructLine(boardLineFirstPt, boardLineSecondPt)
                                    Dim pts = ll.IntersectWith(polyline1, MCAD_McExtendOption.McExtendBoth)
                                    If pts IsNot Nothing AndAlso pts.Count = 1 Then
                                        Dim ll2 = MxGraphic.GraphicConstruct.ConstructLine(pts.Item(0), boardLineFirstPt)
                                        ll2.Rotate(pts.Item(0), MxMath.GeometryMath.AngleToRadian(-90))
                                        Dim strOrder = MxDbOperation.JudgePtOrientation(ll2.StartPoint, ll2.EndPoint, textObjPoint)
                                        If strOrder = "右" Then
                                            r = a(0)
                                        End If

                                    End If
                                End If

                            End If
                        End If

                    End If
                End If
            ElseIf a.Count = 2 Then
                ' Two values: the second is the right size.
                If IsNumeric(a(1)) Then
                    r = a(1)
                End If
            End If
            If r < 100 Then
                r = 0
            End If
            Return r
        End Function

        ''' <summary>
        ''' Text such as "1200" or "1200,800" that GetBjLeftSize and GetBjRightSize parse; the
        ''' setter ignores empty input.
        ''' </summary>
        <Browsable(False)>
        Public Property bjSize As String
            Get
                Return mCus.GetString(g_Revit_bjSize_Str)
            End Get

            Set(ByVal value As String)
                If value Is Nothing Or value = "" Then Return

                mCus.SetString(g_Revit_bjSize_Str, value)
            End Set
        End Property


        ''' <summary>
        ''' 左翼缘定位点
        ''' </summary> 
        ''' <returns></returns>
        <Browsable(False)>
        Public Property leftZzPt As MxDrawPoint
            Get
                ' Written by GetBoardRebarBaseLine with the face point the left end was measured
                ' from. Before that call it holds whatever was last stored.
                Return mCus.GetPoint(g_Revit_ZzLPt_Str)
            End Get
            Set(ByVal value As MxDrawPoint)
                mCus.SetPoint(g_Revit_ZzLPt_Str, value)
            End Set
        End Property

        ''' <summary>
        ''' 右翼缘定位点
        ''' </summary>
        ''' <returns></returns>
        <Browsable(False)>
        Public Property rightZzPt As MxDrawPoint
            Get
                ' Right counterpart of leftZzPt, also written by GetBoardRebarBaseLine.
                Return mCus.GetPoint(g_Revit_ZzRPt_Str)
            End Get
            Set(ByVal value As MxDrawPoint)
                mCus.SetPoint(g_Revit_ZzRPt_Str, value)
            End Set
        End Property

        ''' <summary>
        ''' 布置范围1 钢筋边线到墙边缘的距离
        ''' </summary>
        <DisplayName("布置范围左")>
        <Category("钢筋")>
        <Browsable(False)>
        Public Property bzfwLen1 As Double
            Get
                ' Stored as a plain double on mCus under its own key, with no range check.
                Return mCus.GetDouble(g_Revit_jjnjDistance1_Str)
            End Get
            Set(ByVal value As Double)
                mCus.SetDouble(g_Revit_jjnjDistance1_Str, value)
            End Set
        End Property

        ''' <summary>
        ''' 布置范围2 钢筋边线到墙边缘的距离
        ''' </summary>
        <Browsable(False)>
        <Category("钢筋")>
        <DisplayName("布置范围右")>
        Public Property bzfwLen2 As Double
            Get

                ' Stored as a plain double on mCus under its own key, with no range check, like
                ' bzfwLen1.
                Return mCus.GetDouble(g_Revit_jjnjDistance2_Str)
            End Get
            Set(ByVal value As Double)
                mCus.SetDouble(g_Revit_jjnjDistance2_Str, value)
            End Set
        End Property

        <Browsable(False)>
        <DisplayName("自定义基准点")>
        <Category("钢筋")>
        Public Property useBasePt As MxDrawPoint
            Get
                ' Fallback point that GetBoardRebarBaseLine uses for board rebar with no support.
                ' It is accepted only when both its x and y are non-zero.
                Return mCus.GetPoint(g_Revit_boardUseBasePt_Str)
            End Get
            Set(ByVal value As MxDrawpoint)
                mCus.SetPoint(g_Revit_boardUseBasePt_Str, value)
            End Set
        End Property

        ''' <summary>
        ''' 与板筋相关的 梁或墙ID
        ''' </summary>
        ''' <returns></returns>
        <Browsable(False)>
        Public ReadOnly Property BeamIdOrWallId As Integer
            Get
                ' Looks at the support from GetFjZz. A beam (g_DT_Beam_Str) reports its own
                ' RevitId extended data. A core wall reports the SpanRevitId of the first span
                ' that the picked line crosses exactly once. Any other type, no support, a beam
                ' without the value, or no matching span gives 0.
                Dim XInstanceCurve As XInstanceCurve = GetFjZz()
                If XInstanceCurve IsNot Nothing Then
                    If XInstanceCurve.ComponentType = g_DT_Beam_Str Then
                        Dim intRevitID As Integer = 0
                        If XInstanceCurve.GetEntity().GetxDataLong(g_Revit_RevitID_Str, 0, intRevitID) = True Then
                            Return intRevitID
                        End If
                    ElseIf XInstanceCurve.ComponentType = g_CoreWall_Str Then
                        ' A core-wall support must be an XInstanceBaseBeam at run time, or this
                        ' implicit conversion throws.
                        Dim XInstanceBaseBeam As XInstanceBaseBeam = XInstanceCurve

                        For Each tempXInstanceBaseBeamSpan As XInstanceBaseBeamSpan In XInstanceBaseBeam.GetSpans()
                            Dim ll = MxGraphic.GraphicConstruct.ConstructLine(boardLineFirstPt, boardLineSecondPt)
                            ' The picked line is extended for this test, so it does not have to
                            ' reach the span to count as crossing it.
                            Dim pts = tempXInstanceBaseBeamSpan.GetLocationCuve.IntersectWith(ll, MCAD_McExtendOption.McExtendOtherEntity)
                            If pts IsNot Nothing AndAlso pts.Count = 1 Then
                                Return tempXInstanceBaseBeamSpan.SpanRevitId

                            End If
                        Next

                    End If
                End If
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' 左翼缘墙的宽度
        ''' </summary>
        ''' <returns></returns>
        <Browsable(False)>
        Public ReadOnly Property RzzWide As Double
            Get
                ' Drawn width of the support chosen by GetLeftZz, or 0 when there is none.
                Dim XInstanceCurve As XInstanceCurve = GetLeftZz()
                If XInstanceCurve IsNot Nothing Then
                    Return XInstanceCurve.GetDrawWidth()
                End If
                Return 0
            End Get
        End Property
        ''' <summary>
        ''' 右翼缘墙的宽度
        ''' </summary>
        ''' <returns></returns>
        <Browsable(False)>
        Public ReadOnly Property LzzWide As Double
            Get
                ' Drawn width of the support chosen by GetRightZz, or 0 when there is none.
                Dim XInstanceCurve As XInstanceCurve = GetRightZz()
                If XInstanceCurve IsNot Nothing Then
                    Return XInstanceCurve.GetDrawWidth()
                End If
                Return 0
            End Get
        End Property
        ''' <summary>
        ''' 墙 边梁的ID 整理现有实体的列表
        ''' </summary>
        ''' <returns></returns>
        <Browsable(False)>
        Public Property beamListZz As String
            Get
                ' Comma-separated handles of beam supports. GetFjZz, GetLeftZz and GetRightZz
                ' search this list after coreWallListZz.
                Return mCus.GetString(g_RebarSourceIds_Str)
            End Get

            Set(ByVal value As String)
                ' Empty text is ignored, so this list cannot be cleared through the property.
                If value Is Nothing Or value = "" Then Return

                mCus.SetString(g_RebarSourceIds_Str, value)
            End Set
        End Property
        ''' <summary>
        ''' 墙的icoreWall的handle 整理现有实体的列表
        ''' </summary>
        ''' <returns></returns>
        <Browsable(False)>
        Public Property coreWallListZz As String
            Get
                ' Comma-separated handles of wall supports; the support lookups search this list
                ' before beamListZz.
                Return mCus.GetString(g_RebarRelevantIds)
            End Get

            Set(ByVal value As String)
                ' Empty text is ignored here as well.
                If value Is Nothing Or value = "" Then Return

                mCus.SetString(g_RebarRelevantIds, value)
            End Set
        End Property

        ''' <summary>
        ''' 获取板筋所依附的梁或墙
        ''' </summary>
        ''' <returns></returns>
        Public Function GetFjZz() As XInstanceCurve
            ' Returns the first handle, walls before beams, that resolves to an XInstanceCurve. No
            ' geometry is checked, so only the order of the lists decides. Empty items and handles
            ' with no entity are skipped. Nothing is returned when neither list gives a curve.
            If coreWallListZz IsNot Nothing AndAlso coreWallListZz <> "" Then
                Dim aHandle As String() = coreWallListZz.Split(",")
                For i = 0 To aHandle.Count - 1
                    If aHandle(i) = "" Then Continue For
                    Dim handleObject = m_DbM.CptCadObj.HandleToObject(aHandle(i))
                    If handleObject Is Nothing Then Continue For
                    Dim hCadEnt As MxDrawEntity = handleObject
                    Dim XInstance As XInstance = CreateAttrBase(m_DbM.CptCadObj, hCadEnt)
                    If TypeOf XInstance Is XInstanceCurve Then
                        Return XInstance
                    End If
                Next

            End If
            If beamListZz IsNot Nothing AndAlso beamListZz <> "" Then
                Dim aHandle As String() = beamListZz.Split(",")
                For i = 0 To aHandle.Count - 1
                    If aHandle(i) = "" Then Continue For
                    Dim handleObject = m_DbM.CptCadObj.HandleToObject(aHandle(i))
                    If handleObject Is Nothing Then Continue For
                    Dim hCadEnt As MxDrawEntity = handleObject
                    Dim XInstance As XInstance = CreateAttrBase(m_DbM.CptCadObj, hCadEnt)
                    If TypeOf XInstance Is XInstanceCurve Then
                        Return XInstance
                    End If
                Next
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' 获取板筋的左附件
        ''' </summary>
        ''' <returns></returns>
        Public Function GetLeftZz() As XInstanceCurve

            ' Among all wall and beam candidates, picks the one whose true location the extended
            ' picked line crosses exactly once, nearest to boardLineFirstPt. The comparison is
            ' strict, so a tie keeps the earlier candidate, and walls are visited before beams.
            ' Example: walls crossed at 300 and 4500 from the first point give the 300 one.
            Dim ll = MxGraphic.GraphicConstruct.ConstructLine(boardLineFirstPt.x, boardLineFirstPt.y, boardLineSecondPt.x, boardLineSecondPt.y)
            Dim strHandle As String = ""
            Dim dis As Double = Double.MaxValue
            If coreWallListZz IsNot Nothing AndAlso coreWallListZz <> "" Then
                Dim aHandle As String() = coreWallListZz.Split(",")
                For i = 0 To aHandle.Count - 1
                    If aHandle(i) = "" Then Continue For
                    Dim handleObject = m_DbM.CptCadObj.HandleToObject(aHandle(i))
                    If handleObject Is Nothing Then Continue For
                    Dim hCadEnt As MxDrawEntity = handleObject
                    Dim XInstance As XInstance = CreateAttrBase(m_DbM.CptCadObj, hCadEnt)
                    If TypeOf XInstance Is XInstanceCurve Then
                        Dim XInstanceCurve As XInstanceCurve = XInstance
                        Dim polyline = GetTrueLocation(XInstanceCurve)
                        If polyline Is Nothing Then Continue For
                        Dim pts = polyline.IntersectWith(ll, MCAD_McExtendOption.McExtendOtherEntity)
                        If pts Is Nothing Then Continue For
                        ' Candidates crossed zero times, or more than once, are left out of the
                        ' comparison.
                        If pts.Count = 1 Then
                            Dim tempDis As Double = pts.Item(0).DistanceTo(boardLineFirstPt)
                            If tempDis < dis Then
                                dis = tempDis
                                strHandle = aHandle(i)
                            End If
                        End If
                    End If
                Next

            End If
            If beamListZz IsNot Nothing AndAlso beamListZz <> "" Then
                Dim aHandle As String() = beamListZz.Split(",")
                For i = 0 To aHandle.Count - 1
                    If aHandle(i) = "" Then Continue For
                    Dim handleObject = m_DbM.CptCadObj.HandleToObject(aHandle(i))
                    If handleObject Is Nothing Then Continue For
                    Dim hCadEnt As MxDrawEntity = handleObject
                    Dim XInstance As XInstance = CreateAttrBase(m_DbM.CptCadObj, hCadEnt)
                    If TypeOf XInstance Is XInstanceCurve Then
                        Dim XInstanceCurve As XInstanceCurve = XInstance
                        Dim polyline = GetTrueLocation(XInstanceCurve)
                        If polyline Is Nothing Then Continue For
                        Dim pts = polyline.IntersectWith(ll, MCAD_McExtendOption.McExtendOtherEntity)
                        If pts Is Nothing Then Continue For
                        If pts.Count = 1 Then
                            Dim tempDis As Double = pts.Item(0).DistanceTo(boardLineFirstPt)
                            If tempDis < dis Then
                                dis = tempDis
                                strHandle = aHandle(i)
                            End If
                        End If
                    End If
                Next

            End If
            ' The winning handle is resolved and wrapped again here, instead of keeping the object
            ' from the loop.
            If strHandle <> "" Then
                Dim handleObject = m_DbM.CptCadObj.HandleToObject(strHandle)
                Dim hCadEnt As MxDrawEntity = handleObject
                Return CreateAttrBase(m_DbM.CptCadObj, hCadEnt)
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' 获取板筋的右附件
        ''' </summary>
        ''' <returns></returns>
        Public Function GetRightZz() As XInstanceCurve

            Dim ll = MxGraphic.GraphicConstruct.ConstructLine(boardLineFirstPt.x, boardLineFirstPt.y, boardLineSecondPt.x, boardLineSecondPt.y)
            Dim strHandle As String = ""
            Dim dis As Double = Double.MaxValue
            If coreWallListZz IsNot Nothing AndAlso coreWallListZz <> "" Then
                Dim aHandle As String() = coreWallListZz.Split(",")
                For i = 0 To aHandle.Count - 1
                    If aHandle(i) = "" Then Continue For
                    Dim handleObject = m_DbM.CptCadObj.HandleToObject(aHandle(i))
                    If handleObject Is Nothing Then Continue For
                    Dim hCadEnt As MxDrawEntity = handleObject
                    Dim XInstance As XInstance = CreateAttrBase(m_DbM.CptCadObj, hCadEnt)
                    If TypeOf XInstance Is XInstanceCurve Then
                        Dim XInstanceCurve As XInstanceCurve = XInstance

                        Dim polyline = GetTrueLocation(XInstanceCurve)
                        If polyline Is Nothing Then Continue For
                        Dim pts = polyline.IntersectWith(ll, MCAD_McExtendOption.McExtendOtherEntity)
                        If pts Is Nothing Then Continue For
                        If pts.Count = 1 Then
                            ' The only difference from GetLeftZz in this loop is the point the
                            ' distance is measured to.
                            Dim tempDis As Double = pts.Item(0).DistanceTo(boardLineSecondPt)
                            If tempDis < dis Then
                                dis = tempDis
                                strHandle = aHandle(i)
                            End If
                        End If
                    End If
                Next

            End If
            If beamListZz IsNot Nothing AndAlso beamListZz <> "" Then
                Dim aHandle As String() = beamListZz.Split(",")
                For i = 0 To aHandle.Count - 1
                    If aHandle(i) = "" Then Continue For
                    Dim handleObject = m_DbM.CptCadObj.HandleToObject(aHandle(i))
                    If handleObject Is Nothing Then Continue For
                    Dim hCadEnt As MxDrawEntity = handleObject
                    Dim XInstance As XInstance = CreateAttrBase(m_DbM.CptCadObj, hCadEnt)
                    If TypeOf XInstance Is XInstanceCurve Then
                        Dim XInstanceCurve As XInstanceCurve = XInstance
                        Dim polyline = GetTrueLocation(XInstanceCurve)
                        If polyline Is Nothing Then Continue For
                        Dim pts = polyline.IntersectWith(ll, MCAD_McExtendOption.McExtendOtherEntity)
                        If pts Is Nothing Then Continue For
                        If pts.Count = 1 Then
                            Dim tempDis As Double = pts.Item(0).DistanceTo(boardLineSecondPt)
                            If tempDis < dis Then
                                dis = tempDis
                                strHandle = aHandle(i)
                            End If
                        End If
                    End If
                Next

            End If
            If strHandle <> "" Then
                Dim handleObject = m_DbM.CptCadObj.HandleToObject(strHandle)
                Dim hCadEnt As MxDrawEntity = handleObject
                Return CreateAttrBase(m_DbM.CptCadObj, hCadEnt)
            Else
                Return Nothing
            End If

        End Function


        ''' <summary>
        ''' The outline comes from GetBoardRebarProfile on the custom entity rather than from a
        ''' freshly computed base line; AssertBoardRebar is what writes the numbered vertex keys
        ''' onto mCus.
        ''' </summary>
        Public Overrides Function GetGeometry() As MxDrawPolyline
            Return GetBoardRebarProfile(mCus)
        End Function

        ''' <summary>
        ''' 获取梁或墙的真实位置（对跨的）
        ''' </summary>
        ''' <param name="pXInstanceCurve"></param>
        ''' <returns></returns>
        Public Function GetTrueLocation(pXInstanceCurve As XInstanceCurve) As MxDrawPolyline
            ' For a span-based beam or wall, the first span crossed exactly once by the extended
            ' picked line gives its offset location curve; if no span qualifies, Nothing is
            ' returned. Any other curve returns its location curve unchanged.
            If TypeOf pXInstanceCurve Is XInstanceBaseBeam Then
                Dim ll = MxGraphic.GraphicConstruct.ConstructLine(boardLineFirstPt.x, boardLineFirstPt.y, boardLineSecondPt.x, boardLineSecondPt.y)

                Dim XInstanceBaseBeam As XInstanceBaseBeam = pXInstanceCurve
                For Each tempXInstanceBaseBeamSpan As XInstanceBaseBeamSpan In XInstanceBaseBeam.GetSpans()
                    Dim pts = tempXInstanceBaseBeamSpan.GetLocationCuve.IntersectWith(ll, MCAD_McExtendOption.McExtendOtherEntity)
                    If pts IsNot Nothing AndAlso pts.Count = 1 Then
                        Return tempXInstanceBaseBeamSpan.GetOffsetLocationCuve

                    End If
                Next
            Else
                Return pXInstanceCurve.GetLocationCuve
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' 获得板筋的基线
        ''' </summary>
        ''' <returns></returns>
        Public Function GetBoardRebarBaseLine() As MxDrawPolyline
            ' Builds the four-vertex outline: a base segment chosen by component type, plus a
            ' 200-long tick at each end. It also writes leftZzPt and rightZzPt and may erase
            ' another instance lying over the new segment, so it is not a pure query. It returns
            ' Nothing when a picked point is missing or a needed support, crossing or base point
            ' is not found.
            Dim strTempComponentType = ComponentType

            If boardLineFirstPt Is Nothing OrElse boardLineSecondPt Is Nothing Then
                Return Nothing
            End If

            ' Component types other than the four handled below keep this empty line, and the
            ' result is a polyline with no vertices.
            Dim ll As MxDrawLine = New MxDrawLineClass

            ' Beam and core-wall rebar use the picked segment unchanged.
            If strTempComponentType = g_BeamRebar_Str Then
                ll = MxGraphic.GraphicConstruct.ConstructLine(boardLineFirstPt.x, boardLineFirstPt.y, boardLineSecondPt.x, boardLineSecondPt.y)
            ElseIf strTempComponentType = g_CoreWallRebar_Str Then
                ll = MxGraphic.GraphicConstruct.ConstructLine(boardLineFirstPt.x, boardLineFirstPt.y, boardLineSecondPt.x, boardLineSecondPt.y)
            ElseIf strTempComponentType = g_BoardRebar_Str Then
                ' Requires the object to be an XInstanceBoardFj at run time; BjLeftSize,
                ' BjRightSize and bjTCType are read from that type.
                Dim mXInstanceBoardFj As XInstanceBoardFj = Me

                Dim XInstanceCurve As XInstanceCurve = GetFjZz()
                If XInstanceCurve Is Nothing Then
                    ' With no support, the base point takes the place of the crossing: both face
                    ' points are set to it and the segment is extended from it. Example: picks
                    ' (0,0) and (1000,0), base (500,300), left 1200 and right 800 give a line from
                    ' (-700,300) to (1300,300). A base point with a zero coordinate is rejected.
                    If useBasePt IsNot Nothing AndAlso useBasePt.x <> 0 AndAlso useBasePt.y <> 0 Then
                        Dim ll1 = MxGraphic.GraphicConstruct.ConstructLine(boardLineFirstPt.x, boardLineFirstPt.y, boardLineSecondPt.x, boardLineSecondPt.y)

                        leftZzPt = useBasePt
                        rightZzPt = useBasePt

                        Dim leftExtendPoint As MxDrawPoint = useBasePt
                        If mXInstanceBoardFj.BjLeftSize <> 0 Then
                            leftExtendPoint = MxMath.GeometryMath.GetExtendPoint(useBasePt, MxMath.GeometryMath.GetLineRadian(boardLineSecondPt, boardLineFirstPt), mXInstanceBoardFj.BjLeftSize)
                        End If
                        Dim rightExtendPoint As MxDrawPoint = useBasePt
                        If mXInstanceBoardFj.BjRightSize <> 0 Then
                            rightExtendPoint = MxMath.GeometryMath.GetExtendPoint(useBasePt, MxMath.GeometryMath.GetLineRadian(boardLineFirstPt, boardLineSecondPt), mXInstanceBoardFj.BjRightSize)
                        End If

                        ll = MxGraphic.GraphicConstruct.ConstructLine(leftExtendPoint.x, leftExtendPoint.y, rightExtendPoint.x, rightExtendPoint.y)

                    Else
                        Return Nothing
                    End If
                Else
                    Dim ll1 = MxGraphic.GraphicConstruct.ConstructLine(boardLineFirstPt.x, boardLineFirstPt.y, boardLineSecondPt.x, boardLineSecondPt.y)

                    ' Wall mode: the picked line, extended, must meet the support's true location
                    ' exactly once. That single point serves as both faces, and the two sizes
                    ' extend from it, left along second-to-first and right along first-to-second.
                    If mXInstanceBoardFj.bjTCType = g_BoardFjTC_Wall Then
                        '筛选出真实的位置
                        Dim trueCXInstanceCurve As MxDrawPolyline = GetTrueLocation(XInstanceCurve)
                        If trueCXInstanceCurve Is Nothing Then Return Nothing

                        Dim pts As MxDrawPoints = ll1.IntersectWith(trueCXInstanceCurve, MCAD_McExtendOption.McExtendThisEntity)
                        If pts Is Nothing Then Return Nothing
                        If pts.Count <> 1 Then Return Nothing

                        leftZzPt = pts.Item(0)
                        rightZzPt = pts.Item(0)

                        Dim leftExtendPoint As MxDrawPoint = pts.Item(0)
                        If mXInstanceBoardFj.BjLeftSize <> 0 Then
                            leftExtendPoint = MxMath.GeometryMath.GetExtendPoint(pts.Item(0), MxMath.GeometryMath.GetLineRadian(boardLineSecondPt, boardLineFirstPt), mXInstanceBoardFj.BjLeftSize)
                        End If

                        Dim rightExtendPoint As MxDrawPoint = pts.Item(0)
                        If mXInstanceBoardFj.BjRightSize <> 0 Then
                            rightExtendPoint = MxMath.GeometryMath.GetExtendPoint(pts.Item(0), MxMath.GeometryMath.GetLineRadian(boardLineFirstPt, boardLineSecondPt), mXInstanceBoardFj.BjRightSize)
                        End If

                        ll = MxGraphic.GraphicConstruct.ConstructLine(leftExtendPoint.x, leftExtendPoint.y, rightExtendPoint.x, rightExtendPoint.y)

                    ElseIf mXInstanceBoardFj.bjTCType = g_BoardFjTC_Beam Then
                        '按照梁的第一个端点计算
                        Dim polyline As MxDrawPolyline = XInstanceCurve.GetGeometry
                        ' Beam mode needs exactly two crossings with the beam outline, one for
                        ' each face; any other count returns Nothing.
                        Dim pts As MxDrawPoints = ll1.IntersectWith(polyline, MCAD_McExtendOption.McExtendThisEntity)
                        If pts Is Nothing Then Return Nothing
                        If pts.Count <> 2 Then Return Nothing
                        leftZzPt = pts.Item(0)  '用于排序
                        rightZzPt = pts.Item(1) '用于排序

                        Dim ptA As MxDrawPoint = leftZzPt
                        Dim ptD As MxDrawPoint = rightZzPt
                        ' The two faces go to PtOrder and are read back from the same variables,
                        ' so leftZzPt and rightZzPt keep the faces in the order PtOrder leaves
                        ' them.
                        OrderClass.PtOrder(ptA, ptD, 2)
                        rightZzPt = ptD                   '用于排序
                        leftZzPt = ptA                    '用于排序

                        Dim ptAextend As MxDrawPoint = leftZzPt
                        Dim ptDextend As MxDrawPoint = rightZzPt
                        ' Both faces are sorted, then each size pushes its own face outward. With
                        ' only one size set, the line spans just that extension, from the face to
                        ' its extended point, and does not cross the beam. When both sizes are 0,
                        ' neither branch runs and the line spans the two sorted faces.
                        If mXInstanceBoardFj.BjLeftSize <> 0 AndAlso mXInstanceBoardFj.BjRightSize <> 0 Then
                            ptAextend = MxMath.GeometryMath.GetExtendPoint(leftZzPt, MxMath.GeometryMath.GetLineRadian(rightZzPt, leftZzPt), mXInstanceBoardFj.BjLeftSize)
                            ptDextend = MxMath.GeometryMath.GetExtendPoint(rightZzPt, MxMath.GeometryMath.GetLineRadian(leftZzPt, rightZzPt), mXInstanceBoardFj.BjRightSize)
                        ElseIf mXInstanceBoardFj.BjLeftSize <> 0 Then
                            ptAextend = MxMath.GeometryMath.GetExtendPoint(leftZzPt, MxMath.GeometryMath.GetLineRadian(rightZzPt, leftZzPt), mXInstanceBoardFj.BjLeftSize)
                            ptDextend = leftZzPt
                        ElseIf mXInstanceBoardFj.BjRightSize <> 0 Then
                            ptAextend = rightZzPt
                            ptDextend = MxMath.GeometryMath.GetExtendPoint(rightZzPt, MxMath.GeometryMath.GetLineRadian(leftZzPt, rightZzPt), mXInstanceBoardFj.BjRightSize)
                        End If

                        ll = MxGraphic.GraphicConstruct.ConstructLine(ptAextend.x, ptAextend.y, ptDextend.x, ptDextend.y)

                    ElseIf mXInstanceBoardFj.bjTCType = g_BoardFjTC_CoreWall Then
                        '按照墙的第一个端点计算
                        Dim polyline As MxDrawPolyline = XInstanceCurve.GetGeometry
                        ' Core-wall mode has the same two-crossing requirement, checked against
                        ' the wall outline.
                        Dim pts As MxDrawPoints = ll1.IntersectWith(polyline, MCAD_McExtendOption.McExtendThisEntity)
                        If pts Is Nothing Then Return Nothing
                        If pts.Count <> 2 Then Return Nothing
                        leftZzPt = pts.Item(0) '用于排序
                        rightZzPt = pts.Item(1) '用于排序

                        Dim ptB As MxDrawPoint = leftZzPt
                        Dim ptC As MxDrawPoint = rightZzPt
                        OrderClass.PtOrder(ptB, ptC, 2)
                        rightZzPt = ptC  '用于排序
                        leftZzPt = ptB  '用于排序

                        ' Here the left size is measured from rightZzPt toward leftZzPt and the
                        ' right size from leftZzPt toward rightZzPt, and the line runs from
                        ' ptDextend to ptAextend. Example: faces (0,0) and (200,0) with both sizes
                        ' 1000 give (-800,0) to (1000,0). With both sizes 0, the line runs from
                        ' leftZzPt to rightZzPt.
                        Dim ptAextend As MxDrawPoint = rightZzPt
                        Dim ptDextend As MxDrawPoint = leftZzPt
                        If mXInstanceBoardFj.BjLeftSize <> 0 AndAlso mXInstanceBoardFj.BjRightSize <> 0 Then
                            ptDextend = MxMath.GeometryMath.GetExtendPoint(rightZzPt, MxMath.GeometryMath.GetLineRadian(rightZzPt, leftZzPt), mXInstanceBoardFj.BjLeftSize)
                            ptAextend = MxMath.GeometryMath.GetExtendPoint(leftZzPt, MxMath.GeometryMath.GetLineRadian(leftZzPt, rightZzPt), mXInstanceBoardFj.BjRightSize)
                        ElseIf mXInstanceBoardFj.BjLeftSize <> 0 Then
                            ptDextend = MxMath.GeometryMath.GetExtendPoint(rightZzPt, MxMath.GeometryMath.GetLineRadian(rightZzPt, leftZzPt), mXInstanceBoardFj.BjLeftSize)
                            ptAextend = rightZzPt
                        ElseIf mXInstanceBoardFj.BjRightSize <> 0 Then
                            ptDextend = leftZzPt
                            ptAextend = MxMath.GeometryMath.GetExtendPoint(leftZzPt, MxMath.GeometryMath.GetLineRadian(leftZzPt, rightZzPt), mXInstanceBoardFj.BjRightSize)
                        End If

                        ll = MxGraphic.GraphicConstruct.ConstructLine(ptDextend.x, ptDextend.y, ptAextend.x, ptAextend.y)
                    End If
                End If

            ElseIf strTempComponentType = g_BoardLeftRebar_Str Then
                ' Requires the object to be an XInstanceBoardKbmj at run time. A non-zero
                ' RangeUseCount skips the support search: the picked points become the faces and
                ' are extended outward by the two sizes.
                Dim mXInstanceBoardKbmj As XInstanceBoardKbmj = Me

                If mXInstanceBoardKbmj.RangeUseCount <> 0 Then
                    leftZzPt = boardLineFirstPt
                    Dim leftExtendPoint As MxDrawPoint = boardLineFirstPt
                    If mXInstanceBoardKbmj.BjLeftSize <> 0 Then
                        leftExtendPoint = MxMath.GeometryMath.GetExtendPoint(boardLineFirstPt, MxMath.GeometryMath.GetLineRadian(boardLineSecondPt, boardLineFirstPt), mXInstanceBoardKbmj.BjLeftSize)
                    End If

                    rightZzPt = boardLineSecondPt
                    Dim rightExtendPoint As MxDrawPoint = boardLineSecondPt
                    If mXInstanceBoardKbmj.BjRightSize <> 0 Then
                        rightExtendPoint = MxMath.GeometryMath.GetExtendPoint(boardLineSecondPt, MxMath.GeometryMath.GetLineRadian(boardLineFirstPt, boardLineSecondPt), mXInstanceBoardKbmj.BjRightSize)
                    End If

                    ll = MxGraphic.GraphicConstruct.ConstructLine(leftExtendPoint.x, leftExtendPoint.y, rightExtendPoint.x, rightExtendPoint.y)
                Else
                    ' Otherwise both a left and a right support must be found; if either is
                    ' missing, Nothing is returned.
                    Dim leftXInstanceCurve As XInstanceCurve = GetLeftZz()
                    If leftXInstanceCurve Is Nothing Then
                        Return Nothing
                    End If

                    Dim rightXInstanceCurve As XInstanceCurve = GetRightZz()
                    If rightXInstanceCurve Is Nothing Then
                        Return Nothing
                    End If

                    Dim ll1 = MxGraphic.GraphicConstruct.ConstructLine(boardLineFirstPt.x, boardLineFirstPt.y, boardLineSecondPt.x, boardLineSecondPt.y)

                    ' Wall mode: the extended picked line must cross each support once. Each size
                    ' extends its crossing toward its own picked point, the left toward
                    ' boardLineFirstPt and the right toward boardLineSecondPt.
                    If mXInstanceBoardKbmj.bjTCType = g_BoardFjTC_Wall Then
                        '筛选出真实的位置
                        Dim trueCXInstanceCurve As MxDrawPolyline = GetTrueLocation(leftXInstanceCurve)
                        If trueCXInstanceCurve Is Nothing Then Return Nothing

                        Dim pts As MxDrawPoints = ll1.IntersectWith(trueCXInstanceCurve, MCAD_McExtendOption.McExtendThisEntity)
                        If pts Is Nothing Then Return Nothing
                        ' A support the line misses, or crosses more than once, ends the whole
                        ' calculation with Nothing; only the left face point may already have been
                        ' written.
                        If pts.Count <> 1 Then Return Nothing

                        leftZzPt = pts.Item(0)

                        Dim leftExtendPoint As MxDrawPoint = pts.Item(0)
                        If mXInstanceBoardKbmj.BjLeftSize <> 0 Then
                            leftExtendPoint = MxMath.GeometryMath.GetExtendPoint(pts.Item(0), MxMath.GeometryMath.GetLineRadian(pts.Item(0), boardLineFirstPt), mXInstanceBoardKbmj.BjLeftSize)
                        End If

                        trueCXInstanceCurve = GetTrueLocation(rightXInstanceCurve)
                        If trueCXInstanceCurve Is Nothing Then Return Nothing

                        pts = ll1.IntersectWith(trueCXInstanceCurve, MCAD_McExtendOption.McExtendThisEntity)
                        If pts Is Nothing Then Return Nothing
                        If pts.Count <> 1 Then Return Nothing

                        rightZzPt = pts.Item(0)

                        Dim rightExtendPoint As MxDrawPoint = pts.Item(0)
                        If mXInstanceBoardKbmj.BjRightSize <> 0 Then
                            rightExtendPoint = MxMath.GeometryMath.GetExtendPoint(pts.Item(0), MxMath.GeometryMath.GetLineRadian(pts.Item(0), boardLineSecondPt), mXInstanceBoardKbmj.BjRightSize)
                        End If

                        ll = MxGraphic.GraphicConstruct.ConstructLine(leftExtendPoint.x, leftExtendPoint.y, rightExtendPoint.x, rightExtendPoint.y)

                    ElseIf mXInstanceBoardKbmj.bjTCType = g_BoardFjTC_Beam Then
                        '按照梁的第一个端点计算
                        Dim ptBFrom As MxDrawPoint = New MxDrawPointClass
                        Dim ptFFrom As MxDrawPoint = New MxDrawPointClass


                        ' Beam mode cuts each beam outline at two points and orders them. The left
                        ' beam gives its second ordered point and the right beam its first. Each
                        ' size then extends from that point toward the other point of the same
                        ' beam.
                        Dim polyline As MxDrawPolyline = leftXInstanceCurve.GetGeometry
                        Dim pts As MxDrawPoints = ll1.IntersectWith(polyline, MCAD_McExtendOption.McExtendThisEntity)
                        If pts Is Nothing Then Return Nothing
                        If pts.Count <> 2 Then Return Nothing
                        Dim pt1FromLeft As MxDrawPoint = New MxDrawPointClass
                        Dim pt2FromLeft As MxDrawPoint = New MxDrawPointClass
                        pt1FromLeft = pts.Item(0)
                        pt2FromLeft = pts.Item(1)

                        OrderClass.PtOrder(pt1FromLeft, pt2FromLeft, 2)
                        leftZzPt = pt2FromLeft
                        ' A zero size keeps the face point itself as the line end.
                        If mXInstanceBoardKbmj.BjLeftSize = 0 Then
                            ptBFrom = pt2FromLeft
                        Else
                            ptBFrom = MxMath.GeometryMath.GetExtendPoint(pt2FromLeft, MxMath.GeometryMath.GetLineRadian(pt2FromLeft, pt1FromLeft), mXInstanceBoardKbmj.BjLeftSize)
                        End If


                        polyline = rightXInstanceCurve.GetGeometry
                        pts = ll1.IntersectWith(polyline, MCAD_McExtendOption.McExtendThisEntity)
                        If pts Is Nothing Then Return Nothing
                        If pts.Count <> 2 Then Return Nothing

                        pt1FromLeft = pts.Item(0)
                        pt2FromLeft = pts.Item(1)

                        OrderClass.PtOrder(pt1FromLeft, pt2FromLeft, 2)
                        rightZzPt = pt1FromLeft
                        If mXInstanceBoardKbmj.BjRightSize = 0 Then
                            ptFFrom = pt1FromLeft
                        Else
                            ptFFrom = MxMath.GeometryMath.GetExtendPoint(pt1FromLeft, MxMath.GeometryMath.GetLineRadian(pt1FromLeft, pt2FromLeft), mXInstanceBoardKbmj.BjRightSize)
                        End If

                        ll = MxGraphic.GraphicConstruct.ConstructLine(ptBFrom.x, ptBFrom.y, ptFFrom.x, ptFFrom.y)

                    ElseIf mXInstanceBoardKbmj.bjTCType = g_BoardFjTC_CoreWall Then
                        '按照墙的第一个端点计算
                        Dim ptBFrom As MxDrawPoint = New MxDrawPointClass
                        Dim ptFFrom As MxDrawPoint = New MxDrawPointClass


                        ' Core-wall mode takes the opposite points: the first ordered point of the
                        ' left wall and the second of the right wall. Each size extends away from
                        ' that wall's other point.
                        Dim polyline As MxDrawPolyline = leftXInstanceCurve.GetGeometry
                        Dim pts As MxDrawPoints = ll1.IntersectWith(polyline, MCAD_McExtendOption.McExtendThisEntity)
                        If pts Is Nothing Then Return Nothing
                        If pts.Count <> 2 Then Return Nothing
                        Dim pt1FromLeft As MxDrawPoint = New MxDrawPointClass
                        Dim pt2FromLeft As MxDrawPoint = New MxDrawPointClass
                        pt1FromLeft = pts.Item(0)
                        pt2FromLeft = pts.Item(1)

                        OrderClass.PtOrder(pt1FromLeft, pt2FromLeft, 2)

                        leftZzPt = pt1FromLeft
                        If mXInstanceBoardKbmj.BjLeftSize = 0 Then
                            ptBFrom = pt1FromLeft
                        Else
                            ptBFrom = MxMath.GeometryMath.GetExtendPoint(pt1FromLeft, MxMath.GeometryMath.GetLineRadian(pt2FromLeft, pt1FromLeft), mXInstanceBoardKbmj.BjLeftSize)
                        End If


                        polyline = rightXInstanceCurve.GetGeometry
                        pts = ll1.IntersectWith(polyline, MCAD_McExtendOption.McExtendThisEntity)
                        If pts Is Nothing Then Return Nothing
                        If pts.Count <> 2 Then Return Nothing

                        pt1FromLeft = pts.Item(0)
                        pt2FromLeft = pts.Item(1)

                        OrderClass.PtOrder(pt1FromLeft, pt2FromLeft, 2)
                        rightZzPt = pt2FromLeft
                        If mXInstanceBoardKbmj.BjRightSize = 0 Then
                            ptFFrom = pt2FromLeft
                        Else
                            ptFFrom = MxMath.GeometryMath.GetExtendPoint(pt2FromLeft, MxMath.GeometryMath.GetLineRadian(pt1FromLeft, pt2FromLeft), mXInstanceBoardKbmj.BjRightSize)
                        End If

                        ll = MxGraphic.GraphicConstruct.ConstructLine(ptBFrom.x, ptBFrom.y, ptFFrom.x, ptFFrom.y)
                    End If

                End If


            End If

            '判断在布置范围内是否已经存在直线，如存在自动擦除
            Dim arrComponentParam As List(Of XInstance) = m_DbM.MxDraw.GetXInstace(ComponentType, FloorId)
            For Each XInstance As XInstance In arrComponentParam
                If XInstance.Id = Id Then
                    Continue For
                End If
                Dim mCusEachComponentParam As MxDrawCustomEntity = XInstance.GetEntity
                Dim line1 As MxDrawPoint = mCusEachComponentParam.GetPoint(g_Revit_StartPt_Str)
                Dim line2 As MxDrawPoint = mCusEachComponentParam.GetPoint(g_Revit_EndPt_Str)
                If MxMath.GeometryMath.IsParallel(line1, line2, ll.StartPoint, ll.EndPoint, 0.001, False) Then
                    If MxMath.GeometryMath.IsSegmentCoverSegment(line1, line2, ll.StartPoint, ll.EndPoint, False) Then
                        mCusEachComponentParam.Erase()
                        Exit For
                    End If
                End If
            Next

            ' Beam, board and board-left rebar get a tick at each end, turned 270 degrees from the
            ' forward direction (wrapped). The end tick starts from the reverse direction minus
            ' 270, which is the same heading, so both ticks fall on one side. Example: at 30
            ' degrees the start tick points to 300; the reverse is 210, minus 270 is -60, wrapped
            ' to 300.
            Dim r As MxDrawPolyline = New MxDrawPolylineClass
            If strTempComponentType = g_BeamRebar_Str OrElse strTempComponentType = g_BoardRebar_Str OrElse strTempComponentType = g_BoardLeftRebar_Str Then
                Dim AngleDeg As Double = MxMath.GeometryMath.GetLineAngle(ll.StartPoint, ll.EndPoint) + 270
                ' A sum of exactly 360 is left as is; it points the same way as 0.
                If AngleDeg > 360 Then
                    AngleDeg = AngleDeg - 360
                End If
                Dim pt1 As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(ll.StartPoint,
                               MxMath.GeometryMath.AngleToRadian(AngleDeg), 200)

                Dim AngleDeg1 As Double = MxMath.GeometryMath.GetLineAngle(ll.EndPoint, ll.StartPoint) - 270
                If AngleDeg1 < 0 Then
                    AngleDeg1 = AngleDeg1 + 360
                End If
                Dim pt4 As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(ll.EndPoint,
                               MxMath.GeometryMath.AngleToRadian(AngleDeg1), 200)
                ' Vertex order is start tick, start, end, end tick, all with zero bulge;
                ' AssertBoardRebar stores them in this order.
                r.AddVertexAt(pt1, 0, -1, -1)
                r.AddVertexAt(ll.StartPoint, 0, -1, -1)
                r.AddVertexAt(ll.EndPoint, 0, -1, -1)
                r.AddVertexAt(pt4, 0, -1, -1)

            ElseIf strTempComponentType = g_CoreWallRebar_Str Then
                ' Core-wall rebar ticks sit at +45 from the forward direction at the start and -45
                ' from the reverse at the end. Both land on the left of the line and lean toward
                ' each other. Example: a line at 0 degrees gives 45 at the start and 180 - 45 =
                ' 135 at the end.
                Dim AngleDeg As Double = MxMath.GeometryMath.GetLineAngle(ll.StartPoint, ll.EndPoint) + 45
                If AngleDeg > 360 Then
                    AngleDeg = AngleDeg - 360
                End If
                Dim pt1 As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(ll.StartPoint,
                MxMath.GeometryMath.AngleToRadian(AngleDeg), 200)

                Dim AngleDeg1 As Double = MxMath.GeometryMath.GetLineAngle(ll.EndPoint, ll.StartPoint) - 45
                If AngleDeg1 < 0 Then
                    AngleDeg1 = AngleDeg1 + 360
                End If
                Dim pt4 As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(ll.EndPoint,
                MxMath.GeometryMath.AngleToRadian(AngleDeg1), 200)
                r.AddVertexAt(pt1, 0, -1, -1)
                r.AddVertexAt(ll.StartPoint, 0, -1, -1)
                r.AddVertexAt(ll.EndPoint, 0, -1, -1)
                r.AddVertexAt(pt4, 0, -1, -1)

            End If
            Return r

        End Function


        ''' <summary>
        ''' Recomputes the outline and copies each vertex and bulge into numbered keys starting at
        ''' 1, so four vertices give keys 1 to 4. When GetBoardRebarBaseLine returns Nothing, the
        ''' stored keys keep their old values. The side effects of that call, face points and a
        ''' possible erasure, happen here too.
        ''' </summary>
        Public Sub AssertBoardRebar()
            Dim pMxDrawPolyline As MxDrawPolyline = GetBoardRebarBaseLine()
            If pMxDrawPolyline IsNot Nothing Then
                For i = 0 To pMxDrawPolyline.NumVerts - 1
                    mCus.SetPoint(g_Revit_boardLinePt_Str & (i + 1), pMxDrawPolyline.GetPointAt(i))
                    mCus.SetDouble(g_Revit_boardLineBulge_Str & (i + 1), pMxDrawPolyline.GetBulgeAt(i))
                Next
            End If
            ' Called whether or not new vertices were written.
            mCus.AssertWriteEnabled()
        End Sub

        ''' <summary>
        ''' Property-grid converter for bjBz. It offers a drop-down of preset texts for the
        ''' instance's component type and still allows typed values, since
        ''' GetStandardValuesExclusive is False and CanConvertFrom accepts any source type.
        ''' </summary>
        Public Class BjConverter
            Inherits StringConverter
            Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValues(context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection

                Dim strList As String = ""
                ' The list is chosen by display name, so it is filled only for the 板配筋标注 property.
                Dim propName As String = context.PropertyDescriptor.DisplayName

                Select Case propName

                    Case "板配筋标注"
                        ' When several objects are edited at once the instance is a list, and
                        ' nothing is collected for it.
                        If TypeOf context.Instance Is IList Then

                        ElseIf CType(context.Instance, XInstance).ComponentType = g_BeamRebar_Str Then
                            ' Each branch joins the listStr of the first entry with leading
                            ' commas, and Mid drops the first comma. Example: items A and B give
                            ' "A,B".
                            Dim lst = GetListStringType(g_BeamRebar_Str)
                            For Each s In lst(0).listStr
                                strList = strList & "," & s
                            Next
                            strList = Mid(strList, 2)
                        ElseIf CType(context.Instance, XInstance).ComponentType = g_CoreWallRebar_Str Then
                            Dim lst = GetListStringType(g_CoreWallRebar_Str)
                            For Each s In lst(0).listStr
                                strList = strList & "," & s
                            Next
                            strList = Mid(strList, 2)
                        ElseIf CType(context.Instance, XInstance).ComponentType = g_BoardLeftRebar_Str Then
                            Dim lst = GetListStringType(g_BoardLeftRebar_Str)
                            For Each s In lst(0).listStr
                                strList = strList & "," & s
                            Next
                            strList = Mid(strList, 2)
                        ElseIf CType(context.Instance, XInstance).ComponentType = g_BoardRebar_Str Then
                            Dim lst = GetListStringType(g_BoardRebar_Str)
                            For Each s In lst(0).listStr
                                strList = strList & "," & s
                            Next
                            strList = Mid(strList, 2)
                        End If
                End Select


                ' With nothing collected, strList is empty and Split returns one empty string, so
                ' the drop-down shows a single blank item.
                Dim a As String() = strList.Split(",")
                Return New StandardValuesCollection(a) '可以是ArrayList或任何可以强转为ICollection的

            End Function

            ''' <summary>
            ''' False lets the user type text that is not in the list; the bjBz setter still checks
            ''' it against the pattern.
            ''' </summary>
            Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
                Return False
            End Function
        End Class

    End Class
End Namespace
