' Written for 008: the names BeamRebarEditForm reads unqualified. The keys of a beam-rebar entity are
' 007's (XInstanceBaseBeam.DrawBeamRebar writes them); the rebar kinds are the names of the rebar
' rules (CustomRebarFun.matchRebarValue, RegexLib's rules) and show as the rows' captions; the text
' marks are the ones CustomRebarFun.GetAllText reads.
Imports RenraRio

Namespace CxFmLib
    Friend Module BeamRebarEditKeys
        ' The beam-rebar entity: its rebar name, its beam's handle and its 1-based span number.
        Public Const SA_CustomName As String = XGlobalStrBase.g_cad_rebar_type
        Public Const SA_BaseBeamHandle As String = XGlobalStrBase.g_linkBeamHandleKey
        Public Const SA_BaseBeamSpanMark As String = XGlobalStrBase.g_spanNumKey
        ' Rebar names the beam and its spans draw (DrawBeamRebar / DrawSpanRebar).
        Public Const SA_CustomName_BeamSymbol As String = GlobalStrBase.g_JZ
        Public Const SA_CustomName_BeamSpanSymbol As String = "Bottomsteel"
        Public Const SA_CustomName_Leftsteel As String = "Leftsteel"
        Public Const SA_CustomName_Rightsteel As String = "Rightsteel"
        Public Const SA_CustomName_Centersteel As String = "Centersteel"
        ' Rows of the form: each a rebar kind, or a property of the beam or span.
        Public Const SA_TypeName As String = "名称"
        Public Const SA_CustomName_SymbolMsg As String = GlobalStrBase.g_JZ
        Public Const SA_CustomName_HooppjMsg As String = "箍筋"
        Public Const SA_CustomName_JzUpMsg As String = "上部通长筋"
        Public Const SA_CustomName_JzDownMsg As String = "下部通长筋"
        Public Const SA_CustomName_SidesteelMsg As String = "构造筋"
        Public Const SA_CustomName_LevelMsg As String = "钢筋标高"
        Public Const SA_CustomName_TopLevelMsg As String = "顶标高"
        Public Const SA_CustomName_BottomsteelMsg As String = "底筋"
        Public Const SA_CustomName_LeftsteelMsg As String = "左支座筋"
        Public Const SA_CustomName_RightsteelMsg As String = "右支座筋"
        Public Const SA_CustomName_CentersteelMsg As String = "跨中筋"
        Public Const SA_CustomName_JSTCC As String = "截面尺寸"
        ' A beam label holding both the top and the bottom bars separates them with a semicolon.
        Public Const SA_CustomName_LevelWarn_JzUpDown As String = ";"
        Public Const SA_CustomName_LevelWarn_JzUpDown1 As String = "；"
        ' Marks on picked texts: taken into a beam (GetAllText then leaves it), and shown as used.
        Public Const NotFindMark As String = "CxOldRebar"
        Public Const SA_CustomName_Error As String = "CxTagNumber"
        ''' <summary>The drawing control's custom event before the view moves (the form follows its entity).</summary>
        Public Const EventMoveBefor As String = "EventMoveBefor"
    End Module
End Namespace
