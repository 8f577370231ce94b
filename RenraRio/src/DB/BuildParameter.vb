' Gives fixed integer codes to recognition and drawing parameters, grouped by member kind: axis,
' raft, isolated foundation, column, shear wall, foundation beam, beam, brick wall, door and
' window, and board. It also declares error kinds, error levels and a small separate parameter
' set. Within BuildParameter, the codes in a group share their leading digits, and a second block
' such as 1032xxx follows the 1030xxx block. Later names either alias an earlier member or take
' the next free code in their group. Because an alias is the same integer, storing, comparing or
' switching on these values treats an alias and its target as one parameter.
Namespace DB

    ''' <summary>
    ''' Every member has an explicit value, so reordering or inserting members never shifts a code.
    ''' A new member whose value equals an existing one becomes an alias, not a new parameter:
    ''' giving a new column setting 1042009 would merge it with Column_EageMaxArea.
    ''' </summary>
    Public Enum BuildParameter
        '绘制轴网相关参数
        Axis_AxisToDim_MaxDist = 1010001    '轴网到标注最大距离
        '绘制筏板相关参数
        RaftF_Keyword = 1020001     '筏板关键字
        '绘制独立基础相关参数
        IF_Keyword_IF = 1030001     '独立基础关键字
        IF_Keyword_PileCap = 1030002     '承台关键字
        IF_DefualtName = 1030003    'defName
        IF_Levle = 1030004    'level
        IF_LevleType = 1030005    'LevleType
        IF_Thick = 1030006    'thick
        IF_EageToDim_MaxDist = 1030007     '边到标注最大距离
        IF_MaxArea = 1030008    '最大面积
        IF_IsRecoNoName = 1030009   '是否识别未命名
        ''' <summary>
        ''' The second isolated-foundation block starts at 1032001, apart from the 1030xxx basic
        ''' settings, and is carried on by the later entries at 1032009 and 1032010.
        ''' </summary>
        IF_SpiltGroup_Dist = 1032001   '分离组过滤距离
        IF_LengthWidthRatio = 1032002   '长宽比
        IF_Eage_MinPointNum = 1032003   '边-最小顶点数
        IF_Eage_MaxPointNum = 1032004   '边-最大顶点数
        IF_Dimline_MaxDist = 1032005   '标注-最大距离
        IF_MinArea = 1032007
        IF_MinCircumference = 1032008
        '绘制柱子相关参数
        Column_Keyword_Frame = 1040001   '部件关键字
        Column_Keyword_Structure = 1040002    '构造柱关键字
        Column_Keyword_Wall_End = 1040003
        Column_Keyword_Wall_Hide = 1040004
        Column_DefualtName = 1040005     '默认名字
        Column_EageToDim_MaxDist = 1040006     '边到标注最大距离
        Column_MinArea = 1040007     '最小面积
        Column_MinCircumference = 1040008     '最小周长
        Column_IsRecoNoName = 1040009     '是否识别未命名柱子
        ''' <summary>
        ''' The column fine-tuning block runs from 1042001 to 1042008 here, and the column entries
        ''' further down continue it from 1042009 to 1042019.
        ''' </summary>
        Coumn_SpiltGroup_Dist = 1042001     '分离组过滤距离
        Column_LengthWidthRatio = 1042002     '长宽比
        Column_Eage_MinPointNum = 1042003     '边-最小顶点数
        Column_Eage_MaxPointNum = 1042004     '边-最大顶点数
        Column_Dimline_MaxDist = 1042005     '标注-最大距离
        Column_IsGetConnectTextDim = 1042006     '是否获取连接标注
        Column_IsGetNoCloseEage = 1042007     '是否获取未闭合边
        Column_IsGetCrossCloseEage = 1042008     '是否获取长宽相交边
        '绘制剪力墙相关参数
        CoreWall_Keyword_Out = 1050001     '剪力墙关键字
        CoreWall_Keyword_In = 1050002     '剪力墙关键字
        CoreWall_Keyword_Virtual = 1050003     '剪力墙关键字
        CoreWall_DefualtName = 1050004     '默认名字
        CoreWall_EndToColumn_MaxDist = 1050005     '端头到柱子最大距离
        CoreWall_IsRecoCorewallInColumn = 1050006     '只识别柱子内墙体
        CoreWall_DimLineExpend_MaxDist = 1050007     '墙引出标注最大距离
        CoreWall_Keyword_Width = 1050008     '剪力墙厚度
        '绘制基础梁相关参数
        FB_Keyword_Primary = 1060001     '基础主梁关键字
        FB_Keyword_Link = 1060002     '基础联系梁关键字
        FB_Keyword_Sub = 1060003     '基础次梁关键字
        FB_DefualtName = 1060004     '默认命名
        FB_DimLineToSpan_MaxDist = 1060005     '梁边到标注最大距离
        FB_IsGetNoNameBeam = 1060006     '是否识别未命名基础梁
        FB_Support = 1060007     '设置梁支座
        FB_GetSpanExpendColumn_MaxDist = 1060008     '获取跨扩展端头扩大范围
        FB_Level = 1060009     '默认标高
        FB_LevleType = 1060010     '默认标高类型
        ''' <summary>
        ''' The foundation-beam settings without notes sit in the 1062xxx block. The 识图_梁识图 names
        ''' below alias most of them and add 1062010 to 1062012.
        ''' </summary>
        FB_DelCurveInPolygonByColumn_ExpendDist = 1062001
        FB_CTextToCSize_MaxDist = 1062003
        FB_GetSpanByColumn_ExpendDist = 1062004
        FB_GetCurveByIF_ExpendDist = 1062005
        FB_GetDimLineByLayer_MinPercentage = 1062006
        FB_GetDimLineByText_RLExpendDist = 1062007
        FB_NoSupportSpanConnect_MaxDist = 1062008
        FB_NodimlineDimToBeam_MaxDist = 1062009
        '绘制梁相关参数
        Beam_Keyword_Stairs = 1070001   '楼梯梁关键字
        Beam_Keyword_Frame = 1070002    '框架梁关键字
        Beam_Keyword_Link = 1070005    '连梁关键字
        Beam_Keyword_Sub = 1070006    '次梁关键字
        Beam_Keyword_Ring = 1070015    '圈梁关键字
        Beam_DefualtName = 1070007    '默认名字
        Beam_EndToColumn_MaxDist = 1070008    '梁到柱子最大距离
        Beam_Span_MaxDist = 1070009    '获取梁跨到标注最大距离
        Beam_DimLineToSpan_MaxDist = 1070010    '梁边到标注最大距离
        Beam_IsGetNoNameBeam = 1070011    '是否获取未命名梁
        Beam_IsGetBendBeam = 1070012    '是否识别弯梁
        Beam_DefualtSpan_MinWidth = 1070013    '默认跨最小宽度
        Beam_DefualtSpan_MaxWidth = 1070014    '默认跨最大宽度
        ''' <summary>
        ''' The beam fine-tuning block covers 1072001 to 1072008. The AiBeam_ names below resolve to
        ''' these same codes, and new beam settings continue from 1072009.
        ''' </summary>
        Beam_DelCurveInPolygonByColumn_ExpendDist = 1072001    '删除柱内线-扩展范围
        Beam_DelCurveInPolygonByCorewall_ExpendDist = 1072002    '删除墙内线-扩展范围
        Beam_CTextToCSize_MaxDist = 1072003    '集中标注到截面的最大距离
        Beam_GetSpanByColumn_ExpendDist = 1072004    '根据柱获取跨-扩展范围
        Beam_GetCurveByCorewall_ExpendDist = 1072005    '根据墙获取中心线-扩展范围
        Beam_GetDimLineByLayer_MinPercentage = 1072006    '根据图层获取标注线最小覆盖比例
        Beam_GetDimLineByText_RLExpendDist = 1072007    '根据文字获相似标注-左右扩展范围
        Beam_NoSupportSpanConnect_MaxDist = 1072008    '无支座端连接-最大宽度
        Beam_NodimlineDimToBeam_MaxDist = 1062009    '无标注线文字关联至梁-最大距离
        '砌体墙
        BrickWall_Keyword_In = 1080001    '室内砌体墙关键字
        BrickWall_Keyword_Out = 1080002    '室外砌体墙关键字
        BrickWall_Keyword_Virtua = 1080003    '虚砌墙关键字
        BrickWall_EndToColumn_MaxDist = 1080004    '端头到柱子的最大距离
        BrickWall_WidthErrorRange = 1080005    '中心线宽度,图纸到构件的误差范围
        BrickWall_Keyword_Width = 1080006
        '门窗
        MCD_Keyword_DoorAndWindow = 1090001     '门窗关键字
        MCD_Keyword_Window = 1090002     '窗关键字
        MCD_Keyword_Door = 1090003     '门关键字
        MCD_WindowHeight = 1090004
        MCD_DoorHeight = 1090005
        MCD_DimToPro = 1090006
        '板 
        Board_Keyword = 1100001
        Board_ClosePrecision = 1100002
        Board_Thick = 1100003
        Board_BuildRule = 1100004
        Board_BuildWay = 1100005
        ' The names the recognisers and pick windows of other parts read: where one means a parameter
        ' above it takes that code, otherwise a new code in its group.
        '柱子
        RecoNoNamePole = Column_IsRecoNoName
        ''' <summary>
        ''' Alias: it is the same integer as the named member above, so Enum.ToString on that value
        ''' may return either name; compare values, not their text.
        ''' </summary>
        Column_SplitGroupDist = Coumn_SpiltGroup_Dist
        Column_EageLengthWidthRatio = Column_LengthWidthRatio
        Column_EageMinPointNum = Column_Eage_MinPointNum
        Column_EageMaxPointNum = Column_Eage_MaxPointNum
        Column_DimlineMaxDist = Column_Dimline_MaxDist
        Column_EageMinArea = Column_MinArea
        Column_EageMinCircumference = Column_MinCircumference
        TEXT_TO_RECT_MAX_DIST = Column_EageToDim_MaxDist
        ''' <summary>
        ''' New codes start here, continuing the 1042xxx block after Column_IsGetCrossCloseEage
        ''' (1042008).
        ''' </summary>
        Column_EageMaxArea = 1042009     '最大面积
        PROJECT_IS_CAP_VALIDATE = 1042010     '是否用自定义默认柱符号
        PROJECT_SELF_CALC_CAP = 1042011     '自定义默认柱符号名
        pcRestraintTol = 1042012     '拾取柱: 约束容差按钮
        pcRestraintDistance = 1042013     '拾取柱: 约束距离按钮
        pcTextChange = 1042014     '拾取柱: 文字替换按钮
        floorNum = 1042015     '拾取柱: 楼层
        type_arrangeDistance7 = 1042016     '柱边放大找剪力墙的距离
        type_arrangeDistance8 = 1042017     '柱边放大找砌体墙的距离
        type_JZTC_BeamArrangeDistance = 1042018     '柱边放大找梁的距离
        OcrToEage = 1042019     '未识别文字匹配边
        '独立基础
        Enum_BuildPara_DLJC1030006 = IF_Thick
        ''' <summary>
        ''' New isolated-foundation codes continue the 1032xxx block after IF_MinCircumference
        ''' (1032008).
        ''' </summary>
        enum_RebarSys_IsCBPrefix = 1032009     '是否用承台前缀
        enum_RebarSys_CBPrefix = 1032010     '承台前缀
        '剪力墙
        CoreWallDefName = CoreWall_DefualtName
        INT_BDSYS_DZ_WALL_DIM_DISTANCE = CoreWall_DimLineExpend_MaxDist
        ''' <summary>
        ''' This is the only new shear-wall code, and it follows CoreWall_Keyword_Width at 1050008.
        ''' </summary>
        INT_BDSYS_DZ_WALL_EAVE = 1050009     '识别柱边墙
        '基础梁
        识图_梁识图_延伸构件删线以及删梁距离 = FB_DelCurveInPolygonByColumn_ExpendDist
        识图_梁识图_梁宽度到标注距离 = FB_CTextToCSize_MaxDist
        识图_梁识图_通过柱定梁跨延伸的距离 = FB_GetSpanByColumn_ExpendDist
        识图_梁识图_通过承台定梁跨延伸的距离 = FB_GetCurveByIF_ExpendDist
        识图_梁识图_梁标注最小百分比 = FB_GetDimLineByLayer_MinPercentage
        识图_梁识图_梁标注文字延伸值 = FB_GetDimLineByText_RLExpendDist
        识图_梁识图_通过标注识别无标注梁的最大距离 = FB_NodimlineDimToBeam_MaxDist
        识图_梁识图_利用标注识别无标注梁的最大距离 = FB_DimLineToSpan_MaxDist
        识图_梁识图_是否要识别无名称梁 = FB_IsGetNoNameBeam
        识图_梁识图_无名称梁识别类型 = 1062010
        识图_梁识图_桩承台角度差 = 1062011
        识图_梁识图_基础图框读取类型 = 1062012
        '梁
        AiBeam_DelCurveInPolygonByColumn_Dist = Beam_DelCurveInPolygonByColumn_ExpendDist
        ''' <summary>
        ''' Each AiBeam_ name equals a Beam_ member, so reading through either name gives the same
        ''' parameter; for example, AiBeam_DelCurveInPolygonByColumn_Dist resolves to 1072001.
        ''' </summary>
        AiBeam_DelCurveInPolygonByCorewall_Dist = Beam_DelCurveInPolygonByCorewall_ExpendDist
        AiBeam_CTextToCSize_MinDist = Beam_CTextToCSize_MaxDist
        AiBeam_GetSpanByColumn_Dist = Beam_GetSpanByColumn_ExpendDist
        AiBeam_GetSpanByCorewall_Dist = Beam_GetCurveByCorewall_ExpendDist
        AiBeam_GetDimLineByLayer_MinPercentage = Beam_GetDimLineByLayer_MinPercentage
        AiBeam_GetDimLineByText_RLDist = Beam_GetDimLineByText_RLExpendDist
        AiBeam_NodimlineDimToBeamMaxDist = Beam_NodimlineDimToBeam_MaxDist
        AiBeam_DimLineToSpan_MaxDist = Beam_DimLineToSpan_MaxDist
        BeamMinWidth_INT = Beam_DefualtSpan_MinWidth
        BeamMaxWidth_INT = Beam_DefualtSpan_MaxWidth
        IsGetNoNameBeam_BOOL = Beam_IsGetNoNameBeam
        IsGetBandBeam_BOOL = Beam_IsGetBendBeam
        ''' <summary>
        ''' LineToSupport_Width resolves to 1070008 in the base beam block, unlike the 1072xxx
        ''' aliases around it.
        ''' </summary>
        LineToSupport_Width = Beam_EndToColumn_MaxDist
        ''' <summary>
        ''' New beam codes continue the 1072xxx block from here. 次梁宽度 takes 1072015, which differs
        ''' from Beam_Keyword_Ring at 1070015.
        ''' </summary>
        AiBeam_BeamSpanMerge_ShortSpanMaxDist = 1072009     '短跨合并最大距离
        BeamDimLayer_STR = 1072010     '梁标注图层
        ConcentratedMark = 1072011     '默认集中标注
        CxmmNoNameBeam = 1072012     '未命名梁用自定义前缀
        JKCxmmPrefixName = 1072013     '未命名梁自定义前缀
        FzmmPrefixName = 1072014     '未命名梁默认前缀
        次梁宽度 = 1072015
        '砌体墙
        RecongnizeAccuracy = BrickWall_WidthErrorRange
        '门窗
        h_dmdh = 1090007     '门底高
        ''' <summary>
        ''' New door and window codes continue the 1090xxx block after MCD_DimToPro (1090006),
        ''' starting with h_dmdh at 1090007.
        ''' </summary>
        h_cthg = 1090008     '窗台高度
        Mcd_Dim_StartLine_MaxDis = 1090009     '标注到起始线最大距离
        '板
        CreateBoardRule = Board_BuildRule
        BuildWay = Board_BuildWay
        ''' <summary>
        ''' ExpendLen is the only new board code; CreateBoardRule and BuildWay above resolve to
        ''' 1100004 and 1100005.
        ''' </summary>
        ExpendLen = 1100006     '板边延伸长度
    End Enum

    ''' <summary>
    ''' Error kinds have their own small numbering, separate from BuildParameter codes: 1 to 4 for
    ''' unnamed members, and 101 to 130 for the other findings.
    ''' </summary>
    Public Enum CptErrorType
        FB_NotNamed = 1     '基础梁未命名
        Beam_NotNamed = 2     '梁未命名
        IF_NotNamed = 3     '独基未命名
        Column_NotNamed = 4     '柱子未命名

        ''' <summary>
        ''' No member lies between 4 and 101, so the naming errors and the other findings never
        ''' share a value.
        ''' </summary>
        User_DifineName = 101     '用户修改名字
        Beam_HeightIs10 = 104
        Beam_SpanNotMapping = 105     '梁跨数未完全映射
        Beam_WidthNotMappingGraphWidth = 106     '梁宽未标注
        CptProfileNotMappingGraphProfile = 107     '截面未匹配
        MCD_WidthNotMappingGraphWidth = 108     '墙宽未标注
        MCD_DefaultWidth = 109     '墙宽未标注,已使用默认墙宽
        MCD_NotMappingWall = 110     '门窗未锚定到墙上
        Beam_SpanDimNotSure = 112
        ' The errors the recognition and checks of other parts mark (numbered on from 113).
        BeamMissSpan = 113
        err_nameAdd = 114
        err_nameError = 115
        POINT_DIM_NO_NAME_H = 116
        POINT_DIM_PINGMIAN_LEAK = 117
        DimAttAndRealWidth = 118
        dljc_err_MappingSymbleNoMappingGraphy = 119
        UnLinkWall = 120
        NotSureBeam = 121
        NoFoundBeamDim = 122
        McdWidthErr = 123
        McdTypeNull = 124
        JzMoreThenOneDimensionInGroup = 125
        DimNotSure = 126
        DimHeightNotSet = 127
        CONFLICT_INS_AND_SYMBLE = 128
        BeamNameNotNumber = 129
        BeamNameNoMode = 130
    End Enum

    ''' <summary>
    ''' Levels are numbered 1 to 5 explicitly. Error is bracketed below because Error is a reserved
    ''' word in Visual Basic.
    ''' </summary>
    Public Enum CptErrorLevel
        First = 1
        Second = 2
        Third = 3
        ' Errors shown as errors, and marks shown only for the moment.
        [Error] = 4
        TempShow = 5
    End Enum

    ''' <summary>
    ''' This set is numbered 1 to 7, independent of BuildParameter. Clolumn_SplitGroup_Dist here is
    ''' 7, while BuildParameter.Column_SplitGroupDist is 1042001, so converting between the two
    ''' enums through their integers does not map one onto the other.
    ''' </summary>
    Public Enum ESysRecoParam
        Clolumn_TextToEage_MinDist = 1
        Clolumn_TextGetDimline = 2
        Clolumn_ClearDimline_MinDist = 3
        Clolumn_ClearDimline_MaxPointNum = 4
        Clolumn_ClearDimline_MinPointNum = 5
        Clolumn_ClearEage_MinPointNum = 6
        Clolumn_SplitGroup_Dist = 7
    End Enum

End Namespace
