' Models one span of a multi-span beam drawn in an MxDraw drawing, keeping its span data as named
' values on a custom entity (mCus) and falling back to the owning beam (mXInstanceBaseBeam)
' wherever the span has no value of its own. SetData must run first, because every property reads
' or writes mCus, and support lookups resolve handles through mCadObj. Rebar strings are
' uppercased and matched against patterns that SystemDb looks up by key before they are stored.
' DrawSpanRebar asks the parent beam to draw each rebar part and records the returned entity
' handles on mCus. EraseSpanRebar and AsserSpanRebar later read those same handles back to erase
' or renumber the drawn entities.
Imports System.Text.RegularExpressions
Imports RenraRio.XDbSymble
Imports RaldaZa.MxBase
Imports MxDrawXLib

Namespace XDbInstance
Public MustInherit Class XInstanceBaseBeamSpan
    Inherits XInstanceCurve

    ''' <summary>
    ''' The symbol assigned in SetData, viewed as a beam symbol; it supplies the default width,
    ''' height and stirrup count used when the span has no override of its own.
    ''' </summary>
    Protected ReadOnly Property mXSyBeam As XSymbleBaseBeam
        Get
            Return mXSymble
        End Get
    End Property

    ''' <summary>
    ''' 绑定的梁构件实例
    ''' </summary>
    Public Property mXInstanceBaseBeam As XInstanceBaseBeam

    ''' <summary>
    ''' 设置生成构件所需要的数据
    ''' </summary>
    Public Sub SetData(ins As XInstanceBaseBeam, pCus As MxDrawXLib.MxDrawCustomEntity)
        ' The order matters: the symbol comes from the beam, and the CAD object comes from that
        ' symbol, so mXSymble must be set before mCadObj.
        mXInstanceBaseBeam = ins
        mCus = pCus
        mXSymble = ins.GetXSymble()
        mCadObj = mXSymble.GetCadObj()
    End Sub

    ''' <summary>
    ''' 判断当前跨的坡度是否和下一跨坡度相同
    ''' </summary>
    Public Function AboutNextSpanSlope() As Boolean
        ' spanNum counts from 1, while GetSpan takes a 0-based index (DrawSpanRebar reads this
        ' span with GetSpan(n - 1)), so GetSpan(spanNum) further down returns the next span.
        Dim nextSpanNum As Integer = Me.spanNum + 1
        ' The last span has no next span, and it counts as matching.
        If nextSpanNum > mXInstanceBaseBeam.SpanCount Then
            Return True
        End If
        Dim len As Double = Me.GetLocationCuve().GetLength2()
        ' Slope is the rise over the curve length, for example end 0.3, start 0 and length 6000
        ' give 0.00005; the two slopes are compared with exact Double equality.
        Dim slope As Double = (Me.EndLevelOffset - Me.StartLevelOffset) / len

        Dim nextIns As XInstanceBaseBeamSpan = Me.mXInstanceBaseBeam.GetSpan(Me.spanNum)
        Dim nextLen As Double = nextIns.GetLocationCuve().GetLength2()
        Dim nextSlope As Double = (nextIns.EndLevelOffset - nextIns.StartLevelOffset) / nextLen

        If slope = nextSlope Then Return True
        Return False
    End Function

    ''' <summary>
    ''' 标高偏移
    ''' </summary>
    Public Property LevelOffset As Double
        Get
            ' A sloped span reads as 0 here, so a 0 result cannot tell a flat span at 0 from a
            ' sloped one.
            If Me.StartLevelOffset <> Me.EndLevelOffset Then Return 0.0
            Return Me.StartLevelOffset
        End Get
        Set(value As Double)
            ' Both setters round the value and raise their "set" flags, so both ends stop
            ' inheriting from the beam.
            Me.StartLevelOffset = value
            Me.EndLevelOffset = value
        End Set
    End Property

    ''' <summary>
    ''' 标识是否起点标高已设置
    ''' </summary>
    Public Property IsStartLevelOffsetSetJz As Integer
        Get
            Return mCus.GetLong("IsStartLevelOffsetSetJz")
        End Get
        Set(value As Integer)
            mCus.SetLong("IsStartLevelOffsetSetJz", value)
        End Set
    End Property
    ''' <summary>
    ''' 起点标高偏移
    ''' </summary>
    Public Property StartLevelOffset As Double
        Get
            ' Flag 0 means the span inherits the beam's start offset. The setter raises the flag,
            ' so the only way back to inheriting is to write 0 to IsStartLevelOffsetSetJz.
            If Me.IsStartLevelOffsetSetJz = 0 Then
                Return Me.mXInstanceBaseBeam.StartLevelOffset
            Else
                Return mCus.GetDouble("StartLevelOffset")
            End If
        End Get
        Set(value As Double)
            ' Rounded to three decimals before storing, for example 0.12345 is stored as 0.123.
            value = Math.Round(value, 3)
            mCus.SetDouble("StartLevelOffset", value)
            Me.IsStartLevelOffsetSetJz = 1
        End Set
    End Property

    ''' <summary>
    ''' 标识是否终点标高已设置
    ''' </summary>
    Public Property IsEndLevelOffsetSetJz As Integer
        Get
            Return mCus.GetLong("IsEndLevelOffsetSetJz")
        End Get
        Set(value As Integer)
            mCus.SetLong("IsEndLevelOffsetSetJz", value)
        End Set
    End Property

    ''' <summary>
    ''' 终点标高偏移
    ''' </summary>
    Public Property EndLevelOffset As Double
        Get
            ' Works like StartLevelOffset: flag 0 inherits the beam's end offset, and any
            ' assignment stores a rounded local value and sets the flag.
            If Me.IsEndLevelOffsetSetJz = 0 Then
                Return Me.mXInstanceBaseBeam.EndLevelOffset
            Else
                Return mCus.GetDouble("EndLevelOffset")
            End If
        End Get
        Set(value As Double)
            value = Math.Round(value, 3)
            mCus.SetDouble("EndLevelOffset", value)
            Me.IsEndLevelOffsetSetJz = 1
        End Set
    End Property

    ''' <summary>
    ''' 左筋
    ''' </summary>
    Public Property Leftsteel As String
        Get
            Return mCus.GetString("Leftsteel")
        End Get
        Set(value As String)
            value = value.ToUpper()
            mCus.SetString("Leftsteel", value)
        End Set
    End Property

    ''' <summary>
    ''' 右筋
    ''' </summary>
    Public Property Rightsteel As String
        Get
            Return mCus.GetString("Rightsteel")
        End Get
        Set(value As String)
            value = value.ToUpper()
            mCus.SetString("Rightsteel", value)
        End Set
    End Property

    ''' <summary>
    ''' 中部筋
    ''' </summary>
    Public Property Centersteel As String
        Get
            Return mCus.GetString("Centersteel")
        End Get
        Set(value As String)
            value = value.ToUpper()
            mCus.SetString("Centersteel", value)
        End Set
    End Property

    ''' <summary>
    ''' 底筋
    ''' </summary>
    Public Property Bottomsteel As String
        Get
            Return mCus.GetString("Bottomsteel")
        End Get
        Set(value As String)
            value = value.ToUpper()
            mCus.SetString("Bottomsteel", value)
        End Set
    End Property

    ''' <summary>
    ''' 箍筋配筋
    ''' </summary>
    Public Property Hooppj As String
        Get
            Dim hp As String = mCus.GetString("Hooppj")
            ' An empty stored spec means the span returns the parent's string unchanged, without
            ' the "(count)" suffix.
            If hp = "" Then
                Return Me.mXInstanceBaseBeam.Hooppj
            End If
            ' A stored value V with StirrupsNum 4 reads back as "V(4)". Fed to the setter again,
            ' the trailing "(4)" is split off as the count.
            Return mCus.GetString("Hooppj") & "(" & Me.StirrupsNum.ToString & ")"
        End Get
        Set(value As String)
            ' Nothing and "" both clear the stored spec, and after that the getters of Hooppj and
            ' StirrupsNum fall back to the parent beam.
            If value Is Nothing Then
                mCus.SetString("Hooppj", "")
                Return
            End If
            If value = "" Then
                mCus.SetString("Hooppj", "")
                Return
            End If
            value = value.ToUpper()
            ' ASCII "(" becomes full-width, so the count pattern below looks for a full-width open
            ' paren and an ASCII close paren at the end of the string.
            value = value.Replace("(", "（")
            Dim regexClass As RenraRio.DB.AiFmSysDataConfig.RebarRegexClass = m_DbM.SystemDb.GetRebarMatchItem("箍筋匹配")

            ' The trailing count is split off before the spec is matched, for example "…（4)" is
            ' removed, and its first digit (4) goes to StirrupsNum; only one digit is read.
            Dim match As Match = Regex.Match(value, "\（.*?\)$") '先处理箍筋数量


            If match.Success Then
                Dim o As String = match.Value
                value = value.Replace(o, "")
                Dim oMatch As Match = Regex.Match(o, "[0-9]")
                If oMatch.Success Then
                    ' This runs while the old spec is still stored, so StirrupsNum's setter may
                    ' copy the parent's spec into mCus before the match below overwrites it.
                    Me.StirrupsNum = CInt(oMatch.Value)
                End If
            End If

            ' Only the part of the remaining text matched by the configured "箍筋匹配" pattern is
            ' kept; when nothing matches, an empty value is stored.
            Dim newMatch As Match = Regex.Match(value, regexClass.Value)
            If newMatch.Success Then
                mCus.SetString("Hooppj", newMatch.Value)
            Else
                mCus.SetString("Hooppj", "")
            End If
        End Set
    End Property


    ''' <summary>
    ''' 箍筋数量
    ''' </summary>
    Public Property StirrupsNum As Integer
        Get
            ' The count follows the spec: with no local spec the parent beam's count is used, even
            ' if a local StirrupsNum is stored.
            Dim hp As String = mCus.GetString("Hooppj")
            If hp = "" Then
                Return Me.mXInstanceBaseBeam.StirrupsNum
            End If
            Return mCus.GetLong("StirrupsNum")
        End Get
        Set(value As Integer)
            ' Counts outside 2..6 are replaced by the beam symbol's count, so ClearSpanRebar's 0
            ' resets it to that default.
            If value < 2 OrElse value > 6 Then
                value = Me.mXSyBeam.StirrupsNum
            End If
            mCus.SetLong("StirrupsNum", value)

            Dim cjp As String = mCus.GetString("Hooppj")
            ' With no local spec, the inherited spec (the parent's Hooppj) is copied in without
            ' its trailing "（n)" part, so the span keeps the new count with a spec of its own.
            If cjp = "" Then
                Dim hoop As String = Me.Hooppj

                Dim match As Match = Regex.Match(hoop, "\（.*?\)$") '先处理箍筋数量
                If match.Success Then
                    hoop = hoop.Replace(match.Value, "")
                    mCus.SetString("Hooppj", hoop)
                End If

                Return

            End If

        End Set
    End Property


    ''' <summary>
    ''' 侧面筋
    ''' </summary>
    Public Property Sidesteel As String
        Get
            Return mCus.GetString("Sidesteel")
        End Get
        Set(value As String)
            If value Is Nothing Then
                mCus.SetString("Sidesteel", "")
                Return
            End If
            If value = "" Then
                mCus.SetString("Sidesteel", "")
                Return
            End If
            value = value.ToUpper()
            ' Input is normalized the same way as Hooppj: uppercase, with a full-width open paren.
            value = value.Replace("(", "（")
            Dim regexClass As RenraRio.DB.AiFmSysDataConfig.RebarRegexClass = m_DbM.SystemDb.GetRebarMatchItem("侧筋匹配")
            Call m_DbM.SystemDb.RebarStringChange.RebarStringChangeSub(value)

            Dim chars As List(Of Char) = value.ToCharArray().ToList()

            If chars.Count > 2 Then
                ' A leading G or N followed by a digit gets "构" inserted after the letter, for
                ' example "G4C12" becomes "G构4C12", before it is matched against the "侧筋匹配"
                ' pattern.
                If chars(0) = "G" OrElse chars(0) = "N" Then '开头为G或N
                    If (IsNumeric(chars(1))) Then '第二个字符为数字
                        Dim value2 As String = chars(0) & "构"
                        If chars.Count > 1 Then
                            For i As Integer = 1 To chars.Count - 1
                                value2 &= chars(i)
                            Next
                            value = value2
                        End If
                    End If
                End If
            End If

            Dim newMatch As Match = Regex.Match(value, regexClass.Value)

            If newMatch.Success Then
                mCus.SetString("Sidesteel", newMatch.Value)
            Else
                ' As a second try, text with a full-width paren that did not match gets a "G"
                ' prefixed and is matched once more; otherwise an empty value is stored.
                If value.Contains("（") Then
                    value = "G" & value
                    newMatch = Regex.Match(value, regexClass.Value)
                    If newMatch.Success Then
                        mCus.SetString("Sidesteel", newMatch.Value)
                    Else
                        mCus.SetString("Sidesteel", "")
                    End If
                Else
                    mCus.SetString("Sidesteel", "")
                End If

            End If
        End Set
    End Property

    ''' <summary>
    ''' 拉筋
    ''' </summary>
    Public Property Brace As String
        Get
            Dim br As String = mCus.GetString("Brace")
            ' With no stored brace but with side bars, a default is derived: its spacing is twice
            ' the number after "@" in Hooppj, and it is 200 when there is none. For example "@150"
            ' gives "G2C300(4)".
            If br = "" AndAlso Me.Sidesteel <> "" Then
                Dim pMatch As Match = Regex.Match(Me.Hooppj, "(?<=@)[0-9]+")
                Dim pDouble As Integer = 200
                If pMatch.Success Then
                    pDouble = CInt(pMatch.Value.Replace("@", "")) * 2
                End If

                ' For components of type "梁", a draw width of 350 or less gives the "G2CC" form;
                ' wider beams and other types give "G2C".
                If Me.ComponentType = "梁" Then
                    If Me.GetDrawWidth() > 350 Then
                        Return "G2C" & pDouble.ToString() & "(4)"
                    Else
                        Return "G2CC" & pDouble.ToString() & "(4)"
                    End If
                Else
                    Return "G2C" & pDouble.ToString() & "(4)"
                End If

            ElseIf br = "" AndAlso Me.Sidesteel = "" Then
                Return Me.mXInstanceBaseBeam.Brace
            End If
            Return br
        End Get
        Set(value As String)
            If value Is Nothing Then
                mCus.SetString("Brace", "")
                Return
            End If
            If value = "" Then
                mCus.SetString("Brace", "")
                Return
            End If
            value = value.ToUpper()
            ' The getter's "(4)" suffix and any "@" are removed before matching, so a derived
            ' default can be assigned back and match the "拉筋匹配" pattern.
            value = value.Replace("(4)", "")
            value = value.Replace("(", "（")
            value = value.Replace("@", "")
            Dim regexClass As RenraRio.DB.AiFmSysDataConfig.RebarRegexClass = m_DbM.SystemDb.GetRebarMatchItem("拉筋匹配")

            Dim newMatch As Match = Regex.Match(value, regexClass.Value)
            If newMatch.Success Then
                mCus.SetString("Brace", newMatch.Value)
            Else
                mCus.SetString("Brace", "")
            End If
        End Set
    End Property


    ''' <summary>
    ''' 跨Id
    ''' </summary>
    Public Property SpanRevitId As Integer
        Get
            Return mCus.GetLong("SpanRevitId")
        End Get
        Set(value As Integer)
            mCus.SetLong("SpanRevitId", value)
        End Set
    End Property


    Public Property XSymbleRevitId As Integer
        Get
            Return mCus.GetLong("XSymbleRevitId")
        End Get
        Set(value As Integer)
            mCus.SetLong("XSymbleRevitId", value)
        End Set
    End Property



    ''' <summary>
    ''' 起始支座句柄
    ''' </summary>
    Public ReadOnly Property StartSupportRevitId As Integer
        Get
            ' Resolves the start support's handle and returns a span id for it, or 0 when the
            ' handle is empty or does not resolve to an entity.
            Dim str As String = mCus.GetString("StartSupportHandle")
            If str Is Nothing OrElse str = "" Then
                Return 0
            End If
            Dim cadObj As MxDrawEntity = mCadObj.HandleToObject(str)
            If cadObj Is Nothing Then
                Return 0
            End If
            Dim xins As XInstance = XElementCreate.CreateAttrBase(mCadObj, cadObj)
            Dim reslut As Integer = 0
            ' When the support is itself a beam, the id comes from the first of its spans whose
            ' location curve meets this span's curve under the mcExtendOtherEntity option.
            If TypeOf xins Is XInstanceBaseBeam Then
                Dim len As Double = Double.MaxValue
                Dim index As Integer = 0
                Dim spans As List(Of XInstanceBaseBeamSpan) = DirectCast(xins, XInstanceBaseBeam).GetSpans()
                For i As Integer = 0 To spans.Count - 1
                    Dim ins As XInstanceBaseBeamSpan = spans(i)
                    Dim pts As MxDrawPoints = ins.GetLocationCuve().IntersectWith(Me.GetLocationCuve(), MCAD_McExtendOption.mcExtendOtherEntity)
                    If pts IsNot Nothing AndAlso pts.Count > 0 Then
                        Dim p2 As XInstanceBaseBeamSpan = DirectCast(xins, XInstanceBaseBeam).GetSpan(i)
                        If p2 IsNot Nothing Then
                            reslut = p2.SpanRevitId
                            Exit For
                        End If
                    End If
                Next i
            Else
                ' For any other support entity, the id is read from its "SpanRevitId" xdata long;
                ' reslut starts at 0 before that read.
                cadObj.GetxDataLong("SpanRevitId", 0, reslut)
            End If

            Return reslut
        End Get
    End Property


    ''' <summary>
    ''' 终点支座句柄
    ''' </summary>
    Public ReadOnly Property EndSupportRevitId As Integer
        Get
            ' Works the same way as StartSupportRevitId, but for the end support handle.
            Dim str As String = mCus.GetString("EndSupportHandle")
            If str Is Nothing OrElse str = "" Then
                Return 0
            End If
            Dim cadObj As MxDrawEntity = mCadObj.HandleToObject(str)
            If cadObj Is Nothing Then
                Return 0
            End If
            Dim xins As XInstance = XElementCreate.CreateAttrBase(mCadObj, cadObj)
            Dim reslut As Integer = 0
            If TypeOf xins Is XInstanceBaseBeam Then
                Dim len As Double = Double.MaxValue
                Dim spans As List(Of XInstanceBaseBeamSpan) = DirectCast(xins, XInstanceBaseBeam).GetSpans()
                For i As Integer = 0 To spans.Count - 1
                    Dim ins As XInstanceBaseBeamSpan = spans(i)
                    Dim pts As MxDrawPoints = ins.GetLocationCuve().IntersectWith(Me.GetLocationCuve(), MCAD_McExtendOption.mcExtendOtherEntity)
                    If pts IsNot Nothing AndAlso pts.Count > 0 Then
                        Dim p2 As XInstanceBaseBeamSpan = DirectCast(xins, XInstanceBaseBeam).GetSpan(i)
                        If p2 IsNot Nothing Then
                            reslut = p2.SpanRevitId
                            Exit For
                        End If
                    End If
                Next i
            Else
                cadObj.GetxDataLong("SpanRevitId", 0, reslut)
            End If

            Return reslut
        End Get
    End Property

    ''' <summary>
    ''' 用以显示结构详图画的详图
    ''' </summary>
    Public ReadOnly Property DrawStartZZEntity As MxDrawXLib.MxDrawEntity
        Get
            ' Handle of the entity that DrawSpanRebar draws for "角筋"; an empty handle gives
            ' Nothing, and otherwise the result of HandleToObject is returned.
            Dim handle As String = mCus.GetString("DrawStartZZEntity")
            If handle Is Nothing OrElse handle = "" Then
                Return Nothing
            End If
            Dim cadObj As MxDrawEntity = mCadObj.HandleToObject(handle)
            Return cadObj
        End Get
    End Property

    ''' <summary>
    ''' 用以显示结构详图画的详图
    ''' </summary>
    Public ReadOnly Property DrawEndZZEntity As MxDrawXLib.MxDrawEntity
        Get
            ' Handle of the entity that DrawSpanRebar draws for "角筋上", resolved in the same way as
            ' the start entity.
            Dim handle As String = mCus.GetString("DrawEndZZEntity")
            If handle Is Nothing OrElse handle = "" Then
                Return Nothing
            End If
            Dim cadObj As MxDrawEntity = mCadObj.HandleToObject(handle)
            Return cadObj
        End Get
    End Property

    ''' <summary>
    ''' 跨编号
    ''' </summary>
    Public ReadOnly Property spanNum As Integer
        Get
            ' A 1-based span position within the parent beam, as used by DrawSpanRebar and
            ' AsserSpanRebar.
            Return mCus.GetLong("SpanNum")
        End Get
    End Property

    Public ReadOnly Property spanNumName As String
        Get
            ' A single span reads "0" when either end has no support, and "边跨" when both ends have
            ' one.
            If mXInstanceBaseBeam.SpanCount = 1 Then
                If Me.StartSupportHandle = "" OrElse Me.EndSupportHandle = "" Then
                    Return "0"
                Else
                    Return "边跨"
                End If
            Else
                Dim num As Integer = mCus.GetLong("SpanNum")
                ' A first or last span with no support at its outer end reads "0".
                If num = 1 Then
                    If Me.StartSupportHandle = "" Then
                        Return "0"
                    End If
                    Return num
                ElseIf num = mXInstanceBaseBeam.SpanCount Then
                    If Me.EndSupportHandle = "" Then
                        Return "0"
                    End If
                    ' If the beam's first span has no start support, it counts as "0", so later
                    ' spans shift down by one, for example span 3 reads "2".
                    If mXInstanceBaseBeam.GetSpan(0).StartSupportHandle = "" Then
                        Return (num - 1)
                    End If
                    Return num
                Else
                    If mXInstanceBaseBeam.GetSpan(0).StartSupportHandle = "" Then
                        Return (num - 1)
                    End If
                    Return num
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' 原位标注宽度不为0时有效
    ''' </summary>
    Public Property SituWidth As Integer
        Get
            Return mCus.GetLong("SituWidth")
        End Get
        Set(value As Integer)
            mCus.SetLong("SituWidth", value)
        End Set
    End Property


    ''' <summary>
    ''' 原位标注宽度不为0时有效
    ''' </summary>
    Public Property SituHeight As Integer
        Get
            Return mCus.GetLong("SituHeight")
        End Get
        Set(value As Integer)
            mCus.SetLong("SituHeight", value)
        End Set
    End Property

    Public ReadOnly Property HasSituDim As Boolean
        Get
            ' In-situ sizes take effect only when width and height are both non-zero; if either is
            ' 0, the beam symbol's sizes are used.
            If Me.SituWidth = 0 OrElse SituHeight = 0 Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public Property StartSupportHandle As String
        Get
            Return mCus.GetString("StartSupportHandle")
        End Get
        Set(value As String)
            mCus.SetString("StartSupportHandle", value)

        End Set
    End Property

    Public Property EndSupportHandle As String
        Get
            Return mCus.GetString("EndSupportHandle")
        End Get
        Set(value As String)
            mCus.SetString("EndSupportHandle", value)

        End Set
    End Property


    Public Property RightLeftOffset As Double
        Get
            Dim zx As Double = mCus.GetDouble("RightLeftOffset")

            Return zx
        End Get
        Set(value As Double)
            mCus.SetDouble("RightLeftOffset", value)
        End Set
    End Property
    Public Function GetStartSupport() As SupportInfo
        ' The support handle is not checked for empty here; the result is Nothing only when
        ' CreateAttrBase returns Nothing.
        Dim cadObj As MxDrawEntity = TryCast(mCadObj.HandleToObject(Me.StartSupportHandle), MxDrawEntity)
        Dim xIns As XInstance = XElementCreate.CreateAttrBase(mCadObj, cadObj)
        If xIns Is Nothing Then Return Nothing
        Return New SupportInfo(xIns)
    End Function

    Public Function GetEndSupport() As SupportInfo
        Dim cadObj As MxDrawEntity = TryCast(mCadObj.HandleToObject(Me.EndSupportHandle), MxDrawEntity)
        Dim xIns As XInstance = XElementCreate.CreateAttrBase(mCadObj, cadObj)
        If xIns Is Nothing Then Return Nothing
        Return New SupportInfo(xIns)
    End Function

    ''' <summary>
    ''' 获取绘筋宽度
    ''' </summary>
    Public Overrides Function GetDrawWidth() As Integer
        ' In-situ dimensions, when present, override the symbol size, and the Brace default reads
        ' this width to choose its form.
        If Me.HasSituDim Then
            Return Me.SituWidth
        Else
            Return Me.mXSyBeam.Width
        End If
    End Function

    ''' <summary>
    ''' 获取绘筋高度
    ''' </summary>
    Public Function GetDrawHeight() As Integer
        If Me.HasSituDim Then
            Return Me.SituHeight
        Else
            Return Me.mXSyBeam.Height
        End If
    End Function

    Public Sub EraseSpanRebar()
        ' Each drawn-entity handle is collected and its key cleared on mCus before anything is
        ' erased, so a handle that no longer resolves leaves no stale reference behind.
        Dim list As New List(Of String)()

        Dim handle As String = mCus.GetString("DrawMidRebarHandle")
        If Not handle Is Nothing AndAlso handle <> "" Then
            list.Add(handle)
            mCus.SetString("DrawMidRebarHandle", "")
        End If

        handle = mCus.GetString("DrawLeftRebarGHandle")
        If Not handle Is Nothing AndAlso handle <> "" Then
            list.Add(handle)
            mCus.SetString("DrawLeftRebarGHandle", "")
        End If

        handle = mCus.GetString("DrawRightRebarGHandle")
        If Not handle Is Nothing AndAlso handle <> "" Then
            list.Add(handle)
            mCus.SetString("DrawRightRebarGHandle", "")
        End If

        handle = mCus.GetString("DrawZZ1LineHandle")
        If Not handle Is Nothing AndAlso handle <> "" Then
            list.Add(handle)
            mCus.SetString("DrawZZ1LineHandle", "")
        End If

        handle = mCus.GetString("DrawZZ2LineHandle")
        If Not handle Is Nothing AndAlso handle <> "" Then
            list.Add(handle)
            mCus.SetString("DrawZZ2LineHandle", "")
        End If

        handle = mCus.GetString("DrawStartZZEntity")
        If Not handle Is Nothing AndAlso handle <> "" Then
            list.Add(handle)
            mCus.SetString("DrawStartZZEntity", "")
        End If

        handle = mCus.GetString("DrawEndZZEntity")
        If Not handle Is Nothing AndAlso handle <> "" Then
            list.Add(handle)
            mCus.SetString("DrawEndZZEntity", "")
        End If

        For Each handle In list
            ' Handles are resolved through m_DbM.CptCadObj, not mCadObj, and then erased as custom
            ' entities.
            Dim pEnt As Object = m_DbM.CptCadObj.HandleToObject(handle)
            If Not pEnt Is Nothing Then
                Dim pe As MxDrawCustomEntity = pEnt
                pe.Erase()
            End If
        Next

    End Sub

    ''' <summary>
    ''' 清除跨筋数据
    ''' </summary>
    Public Sub ClearSpanRebar()
        ' Clearing Hooppj before StirrupsNum matters: with the spec empty, the 0 count falls back
        ' to the symbol default and StirrupsNum's getter reads the parent. Leftsteel, Rightsteel
        ' and Brace are left untouched.
        Me.Centersteel = ""
        Me.Bottomsteel = ""
        Me.Hooppj = ""
        Me.StirrupsNum = 0
        Me.Sidesteel = ""
    End Sub


    ''' <summary>
    ''' 保持跨筋数据
    ''' </summary>
    Public Sub AsserSpanRebar(i As Integer)
        Dim list As New List(Of String)()

        Dim handle As String = ""
        ' A first span with no start support loses its left rebar entity, and both its handle and
        ' the Leftsteel value are cleared. This matches DrawSpanRebar, which does not draw that
        ' part.
        If Me.StartSupportHandle = "" AndAlso Me.spanNum = 1 Then
            '左面筋
            handle = mCus.GetString("DrawLeftRebarGHandle")
            If Not handle Is Nothing AndAlso handle <> "" Then

                Dim pEnt1 As Object = m_DbM.CptCadObj.HandleToObject(handle)
                If Not pEnt1 Is Nothing Then
                    Dim pe As MxDrawCustomEntity = pEnt1
                    pe.Erase()
                    mCus.SetString("DrawLeftRebarGHandle", "")
                    mCus.SetString("Leftsteel", "")
                End If
            End If
        Else
            handle = mCus.GetString("DrawLeftRebarGHandle")
            If Not handle Is Nothing AndAlso handle <> "" Then
                list.Add(handle)
            End If
        End If

        ' The same rule applies to the right side of the last span when it has no end support.
        If Me.EndSupportHandle = "" AndAlso Me.spanNum = mXInstanceBaseBeam.GetSpans().Count Then
            '右面筋
            handle = mCus.GetString("DrawRightRebarGHandle")
            If Not handle Is Nothing AndAlso handle <> "" Then
                Dim pEnt1 As Object = m_DbM.CptCadObj.HandleToObject(handle)
                If Not pEnt1 Is Nothing Then
                    Dim pe As MxDrawCustomEntity = pEnt1
                    pe.Erase()
                    mCus.SetString("DrawRightRebarGHandle", "")
                    mCus.SetString("Rightsteel", "")
                End If
            End If
        Else
            handle = mCus.GetString("DrawRightRebarGHandle")
            If Not handle Is Nothing AndAlso handle <> "" Then
                list.Add(handle)

            End If
        End If



        handle = mCus.GetString("DrawZZ1LineHandle")
        If Not handle Is Nothing AndAlso handle <> "" Then
            list.Add(handle)
        End If

        handle = mCus.GetString("DrawZZ2LineHandle")
        If Not handle Is Nothing AndAlso handle <> "" Then
            list.Add(handle)
        End If


        handle = mCus.GetString("DrawMidRebarHandle")
        If Not handle Is Nothing AndAlso handle <> "" Then
            list.Add(handle)
        End If

        ' Each kept entity gets its "SpanNum" set to i; the "角筋" and "角筋上" entities are not in
        ' this list and keep their old number.
        For Each handle In list
            Dim pEnt As Object = m_DbM.CptCadObj.HandleToObject(handle)
            If Not pEnt Is Nothing Then
                Dim pe As MxDrawCustomEntity = pEnt
                pe.SetLong("SpanNum", i)
                pe.AssertWriteEnabled()
            End If
        Next

    End Sub

    ''' <summary>
    ''' 绘制跨筋
    ''' </summary>
    Public Sub DrawSpanRebar()
        ' Each part is drawn by the parent beam for span n, and the handle it returns is stored on
        ' mCus under the key that EraseSpanRebar and AsserSpanRebar read later.
        Dim ins As XInstanceBaseBeam = Me.mXInstanceBaseBeam
        If ins Is Nothing Then
            Exit Sub
        End If

        Dim n As Integer = Me.spanNum

        Dim count As Integer = ins.GetSpans().Count

        Dim insHandle As String = ins.GetHandle()


        '面筋
        Dim hdl As String = ins.DrawBeamRebar("面筋", n, insHandle)
        mCus.SetString("DrawMidRebarHandle", hdl)

        '中部筋
        Dim hdlz As String = ins.DrawBeamRebar("Centersteel", n, insHandle)
        mCus.SetString("DrawZZ1LineHandle", hdlz)


        '底筋
        Dim hdd As String = ins.DrawBeamRebar("Bottomsteel", n, insHandle)
        mCus.SetString("DrawZZ2LineHandle", hdd)

        '左面筋
        Dim v As XInstanceBaseBeamSpan = ins.GetSpan(n - 1)
        If v Is Nothing Then
            MsgBox(ins.FullName & "该构件未设置左面筋，请调整", MsgBoxStyle.OkOnly, "提示")
            Exit Sub
        Else
            ' With a start support, the left bars and the "角筋" entity are drawn; with none, the
            ' left bars are drawn only when this is not the first span.
            If v.StartSupportHandle <> "" Then
                Dim hdll As String = ins.DrawBeamRebar("Leftsteel", n, insHandle)
                mCus.SetString("DrawLeftRebarGHandle", hdll)
                Dim hdltop As String = ins.DrawBeamRebar("角筋", n, insHandle)
                mCus.SetString("DrawStartZZEntity", hdltop)
            Else

                If n <> 1 Then
                    Dim hdll As String = ins.DrawBeamRebar("Leftsteel", n, insHandle)
                    mCus.SetString("DrawLeftRebarGHandle", hdll)
                End If

            End If


            If v.EndSupportHandle <> "" Then
                '右面筋
                Dim hdll As String = ins.DrawBeamRebar("Rightsteel", n, insHandle)
                mCus.SetString("DrawRightRebarGHandle", hdll)
                ' The last span with an end support always gets a "角筋上" entity. An inner span gets
                ' one only when the next span (GetSpan(n)) has no start support.
                If n >= count Then
                    Dim hdltop As String = ins.DrawBeamRebar("角筋上", n, insHandle)
                    mCus.SetString("DrawEndZZEntity", hdltop)
                Else


                    Dim nextSpan As XInstanceBaseBeamSpan = ins.GetSpan(n)
                    If Not nextSpan Is Nothing Then
                        If nextSpan.StartSupportHandle = "" Then
                            Dim hdltop As String = ins.DrawBeamRebar("角筋上", n, insHandle)
                            mCus.SetString("DrawEndZZEntity", hdltop)
                        End If
                    End If

                End If
            Else
                ' With no end support, the right bars are still drawn, except on the last span.
                If n <> count Then
                    '右面筋
                    Dim hdll As String = ins.DrawBeamRebar("Rightsteel", n, insHandle)
                    mCus.SetString("DrawRightRebarGHandle", hdll)
                End If

            End If

        End If
    End Sub


    ''' <summary>
    ''' 获取偏移后的位置基线
    ''' </summary>
    Public Function GetOffsetLocationCuve() As MxDrawPolyline
        Dim pline As MxDrawPolyline = MyBase.GetLocationCuve()
        ' The curve is moved at right angles to its start-to-end direction, toward the left side,
        ' by RightLeftOffset. For example, a curve along +X with an offset of 50 moves 50 in +Y,
        ' and a negative offset moves it right.
        If Me.RightLeftOffset <> 0 Then
            Dim angle As Double = MxMath.GeometryMath.GetLineRadian(pline.GetStartPoint(), pline.GetEndPoint())
            angle = MxMath.GeometryMath.AddRadian(angle, Math.PI / 2)

            Dim pt As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(New MxDrawPoint(), angle, Me.RightLeftOffset)
            pline.Move(New MxDrawPoint(), pt)
        End If
        Return pline
    End Function

    Public Overrides Sub Refresh(Optional isRefreshOther As Boolean = False)
        MyBase.Refresh(isRefreshOther)
        ' After this span refreshes, the parent beam is refreshed as well, always with False,
        ' whatever value isRefreshOther had.
        Me.mXInstanceBaseBeam.Refresh(False)
    End Sub

End Class
End Namespace
