' Collects the string keys under which component properties are stored in, and read back from, the
' key/value data of symbols and instances. Examples are the wall instance's
' GetDouble(XConstKey.TopLevel, ...) and the axis symbol's mCus.SetLong(XConstKey.Floor, ...).
' Every XConstKey value is its own member name wrapped in ampersands, so keys stay distinct as
' long as member names do. Changing a value means data stored under the old string is no longer
' found. DxConst, XConstKeyNames and SymbleProperty mostly re-expose XConstKey keys under other
' names, so either name reaches the same entry; the few keys they define themselves are not in
' XConstKey. CommonCategorys holds the property-grid category strings.
Namespace XDbSymble
'包含了CX_SYMBLE表和CX_INSTANCE表的所有字段
Public Class XConstKey
    '所有构件表 CX_SYMBLE CX_INSTANCE 都会有的key
    Public Const Guid As String = "&Guid&"                              '构件唯一标识
    ''' <summary>
    ''' Name and FullName are separate keys. The axis symbol writes to both, because its GetFullName
    ''' returns its Name.
    ''' </summary>
    Public Const Name As String = "&Name&"                              '构件唯一名称
    Public Const KeyName As String = "&KeyName&"                        '构件显示名称
    Public Const FullName As String = "&FullName&"                        '构件标识名
    Public Const BlockName As String = "&BlockName&"                    '块名
    Public Const HostHandle As String = "&HostHandle&"                    '附着主体handle
    Public Const BeamSpanHandle As String = "&BeamSpanHandle&"          ' 梁跨句柄
    ''' <summary>
    ''' SymbleProperty.构件强度 also points here, so both names address this one entry.
    ''' </summary>
    Public Const ConcreteStrengthGrade As String = "&ConcreteStrengthGrade&" ' 强度

    Public Const IsRamp As String = "&IsRamp&"                          '坡道
    ''' <summary>
    ''' ArrowSpt/ArrowEpt and AxisSpt/AxisEpt are separate pairs, and ArrowtoAxisSpt/ArrowtoAxisEpt
    ''' below form a third pair for ramps, so none of them overwrites another.
    ''' </summary>
    Public Const ArrowSpt As String = "&ArrowSpt&"                      '箭头起始点
    Public Const ArrowEpt As String = "&ArrowEpt&"                      '箭头终点   所有有箭头的符号
    Public Const AxisSpt As String = "&AxisSpt&"                        '轴的起始点
    Public Const AxisEpt As String = "&AxisEpt&"                        '轴的终止点

    Public Const ArrowtoAxisSpt As String = "&ArrowtoAxisSpt&"          '坡道从箭头到轴的起始点
    Public Const ArrowtoAxisEpt As String = "&ArrowtoAxisEpt&"          '坡道从箭头到轴的终止点

    ''' <summary>
    ''' Each of the three points pairs with its own level key, so a point and its level are stored
    ''' as two separate entries.
    ''' </summary>
    Public Const PtFirst As String = "&PtFirst&"                        '第一个点
    Public Const LevelFirst As String = "&LevelFirst&"                  '第一个点的标高
    Public Const PtSecond As String = "&PtSecond&"                      '第二个点
    Public Const LevelSecond As String = "&LevelSecond&"                '第二个点的标高
    Public Const PtThird As String = "&PtThird&"                        '第三个点
    Public Const LevelThird As String = "&LevelThird&"                  '第三个点的标高
    Public Const PositiveAngle As String = "&PositiveAngle&"            '旋转角角度
    Public Const CreateWay As String = "&CreateWay&"                    '创建方式字典
    Public Const Radian As String = "&Radian&"                          '弯曲度
    ''' <summary>
    ''' SymbleProperty exposes Think as 厚度. It is a different key from Width below, so a value
    ''' stored under one is not visible under the other.
    ''' </summary>
    Public Const Think As String = "&Think&"                            '厚度
    Public Const ExpendLen As String = "&ExpendLen&"                    '延伸

    ''' <summary>
    ''' Also re-exposed as XConstKeyNames.KeyW and SymbleProperty.width.
    ''' </summary>
    Public Const Width As String = "&Width&"                            '宽度
    Public Const Height As String = "&Height&"                          '高度
    ''' <summary>
    ''' SymbleProperty.跨度 maps to this key.
    ''' </summary>
    Public Const SpanStr As String = "&SpanStr&"                        ' 跨数字符串

    Public Const StartSupportHandle As String = "&StartSupportHandle&"  '起始点支座/柱 实体句柄
    Public Const EndSupportHandle As String = "&EndSupportHandle&"      '终点点支座/柱 实体句柄
    Public Const RightLeftOffset As String = "&RightLeftOffset&"        '偏轴距离

    Public Const RebarTextIsJz As String = "&RebarTextIsJz&"            '说明文字是不是集中标注
    Public Const RebarTextToUsed As String = "&RebarTextToUsed&"        '原位标注是不是替换集中标注

    Public Const StirrupsNum As String = "&StirrupsNum&"                '加密箍筋数
    ''' <summary>
    ''' Brace and Jz are different stored keys, even though both carry the same comment.
    ''' </summary>
    Public Const Brace As String = "&Brace&"                            '梁集中标注
    Public Const Jz As String = "&Jz&"                                  '梁集中标注
    Public Const JzUp As String = "&JzUp&"                              '梁集中标注 
    Public Const JzDown As String = "&JzDown&"                          '梁集中标注
    Public Const Sidesteel As String = "&Sidesteel&"                    '梁钢筋侧面筋
    Public Const Hooppj As String = "&Hooppj&"                          '箍筋排距
    Public Const Leftsteel As String = "&Leftsteel&"                    '梁钢筋左上部筋(二次结构梁借着读)
    Public Const Rightsteel As String = "&Rightsteel&"                  '梁钢筋右上部筋(二次结构梁借着读)
    Public Const Centersteel As String = "&Centersteel&"                '梁钢筋上部筋
    Public Const Bottomsteel As String = "&Bottomsteel&"                '梁钢筋下部筋
    Public Const IsBraceFirst As String = "&IsBraceFirst&"              ' 是否梁集中标注优先于原位标注

    ''' <summary>
    ''' Each of these Is...Set... keys is an entry of its own, independent of the level or steel key
    ''' its name resembles; for example, IsTopLevelSetXsymble is not TopLevel.
    ''' </summary>
    Public Const IsLevelOffsetSetXsymble As String = "&IsLevelOffsetSetXsymble&"
    Public Const IsTopLevelSetXsymble As String = "&IsTopLevelSetXsymble&"
    Public Const IsStartLevelOffsetSetXsymble As String = "&IsStartLevelOffsetSetXsymble&"
    Public Const IsStartLevelOffsetSetJz As String = "&IsStartLevelOffsetSetJz&"
    Public Const IsEndLevelOffsetSetXsymble As String = "&IsEndLevelOffsetSetXsymble&"
    Public Const IsEndLevelOffsetSetJz As String = "&IsEndLevelOffsetSetJz&"
    Public Const IsLeftsteelSetXsymble As String = "&IsLeftsteelSetXsymble&"
    Public Const IsRightsteelSetXsymble As String = "&IsRightsteelSetXsymble&"

    '梁钢筋专用
    Public Const SpanName As String = "&SpanName&"                      '跨号字典
    Public Const StartSpanZZ As String = "&StartSpanZZ&"                '起止跨标注 数组
    Public Const EndSpanZZ As String = "&EndSpanZZ&"                    '起止跨标注 数组
    Public Const SpanZZ As String = "&SpanZZ&"                          '特殊钢筋结构

    Public Const FatherBeamHandle As String = "&FatherBeamHandle&"      '父梁句柄
    ''' <summary>
    ''' spanNum, SpanName and SpanStr store different strings, so their values never collide.
    ''' </summary>
    Public Const spanNum As String = "&spanNum&"                        '父梁跨数

    ''' <summary>
    ''' These Rebar...Handle keys and the pSzz/pEzz keys hold entity handles, per their comments,
    ''' rather than the rebar text itself.
    ''' </summary>
    Public Const RebarJzHandle As String = "&RebarJzHandle&"            '钢筋集中标注矩形框句柄
    Public Const RebarSpanNameHandle As String = "&RebarSpanNameHandle&"    '跨名称文字句柄
    Public Const RebarCentersteelHandle As String = "&RebarCentersteelHandle&"  '上部通长筋文字句柄
    Public Const RebarBottomsteelHandle As String = "&RebarBottomsteelHandle&"  '下部通长筋筋文字句柄
    Public Const RebarLeftsteelHandle As String = "&RebarLeftsteelHandle&"  '左上部筋筋文字句柄
    Public Const pSzzHandle As String = "&pSzzHandle&"
    Public Const RebarRightsteelHandle As String = "&RebarRightsteelHandle&"  '右上部筋筋文字句柄
    Public Const pEzzHandle As String = "&pEzzHandle&"
    Public Const RebarName As String = "&RebarName&"            '钢筋文字名称

    '钢筋集中标注 只会在excel和二次修改中用一用
    Public Const JzFirstPt As String = "&JzFirstPt&"
    Public Const JzSecondPt As String = "&JzSecondPt&"

    ''' <summary>
    ''' The axis symbol writes and reads its floor under this key. DxConst.ZIndex ("FloorId") is a
    ''' different key, so the two floor values are stored apart.
    ''' </summary>
    Public Const Floor As String = "&Floor&"
    Public Const Floors As String = "&Floors&"
    ''' <summary>
    ''' B, H and R below are re-exposed as XConstKeyNames.KeyB, KeyH and KeyR.
    ''' </summary>
    Public Const B As String = "&B&"
    Public Const H As String = "&H&"

    Public Const R As String = "&R&"
    '构件大类型
    Public Const XSymbleCategory As String = "&XSymbleCategory&"  '构件大类型

    '图层和构件类型 COMPONENT COMPONENTs
    Public Const Component As String = "&Component&"
    ''' <summary>
    ''' Components is a separate key from Component above, which the axis symbol uses to store and
    ''' read back its component type. DxConst.FjType is yet another key, "ComponentType".
    ''' </summary>
    Public Const Components As String = "&Components&"

    '标识是那个模块的              _Struct代表是结构模块 后面没有_Struct代表是建筑模块
    Public Const ClassName As String = "&ClassName&"

    '墙属性 结构类型 砌体内墙 砌体外墙 砼内墙 砼外墙
    Public Const StructureType As String = "&StructureType&"

    '有些类需要增加一个识别码 识别码用于在动态块通过参数排序设置不同的高度
    Public Const DrawingSyHandle As String = "&DrawingSyHandle&"  '构件DRAWING_SY实体句柄
    Public Const DrawingID As String = "&DrawingID&"        ' 随机值

    '是否重新识别的构建们
    Public Const IsRecoNew As String = "&IsRecoNew&"             ' 是否重新识别
    Public Const Sign As String = "&Sign&"                      '表示qualifingproduct的标记

    '单立柱专用                    分别标注宽、高
    Public Const EndShow As String = "&EndShow&"           '标识单立柱要显示哪一个 0或不设置的属性是隐藏，1是显示宽 2是显示高

    '双立柱专用                    后缀表示处在第几位
    Public Const A1 As String = "&A1&"
    ''' <summary>
    ''' The digit suffix gives the position, and each suffixed key is separate from the plain B and
    ''' H above.
    ''' </summary>
    Public Const B1 As String = "&B1&"
    Public Const H1 As String = "&H1&"

    Public Const A2 As String = "&A2&"
    Public Const B2 As String = "&B2&"
    Public Const H2 As String = "&H2&"

    Public Const A3 As String = "&A3&"
    Public Const B3 As String = "&B3&"
    Public Const H3 As String = "&H3&"

    '柱子的截面系数
    Public Const zxdj As String = "&zxdj&"
    Public Const hxdj As String = "&hxdj&"
    '柱子净得主筋面积系数 因为柱子中间有孔洞计算主筋的面积压力
    Public Const jdzxmj As String = "&jdzxmj&"
    Public Const jdhxmj As String = "&jdhxmj&"

    '纵向分布 横向分布
    Public Const spfb As String = "&spfb&"
    Public Const czfb As String = "&czfb&"

    '搜索阀
    Public Const qtljj As String = "&qtljj&"

    '砌体墙体积
    Public Const BrickWallTcj As String = "&BrickWallTcj&"

    '砌体墙密度
    Public Const BrickWallHxdj As String = "&BrickWallHxdj&"

    '标高
    Public Const StartLevelOffset As String = "&StartLevelOffset&"  '动态起点标高
    ''' <summary>
    ''' The start and end keys hold the varying levels and LevelOffset holds the constant one.
    ''' SymbleProperty.OffSet points at LevelOffset, not at these two.
    ''' </summary>
    Public Const EndLevelOffset As String = "&EndLevelOffset&"      '动态终点标高
    Public Const LevelOffset As String = "&LevelOffset&"            '静态标高
    '标高用来计算钢筋偏移值可用
    Public Const TopLevel As String = "&TopLevel&"            '顶标高
    ''' <summary>
    ''' TopLevel and BottomLevel are the keys the wall instance checks before it falls back to its
    ''' symbol's levels. SymbleProperty.TopLevel reuses the same TopLevel key.
    ''' </summary>
    Public Const BottomLevel As String = "&BottomLevel&"      '底标高
    '窗台高
    Public Const WindowHeight As String = "&WindowHeight&"        '窗台高

    '幕墙的类型 1:幕墙， 2:嘉墙，3:玻璃嘉墙
    Public Const McType As String = "&McType&"

    'revit中的ID识别
    Public Const RevitID As String = "&RevitID&"

    '拼图中使用
    '看板标记名
    Public Const bjName As String = "&bjName&"
    '看板标记ID
    Public Const bjType As String = "&bjType&"
    '边界内部文字
    Public Const bjBz As String = "&bjBz&"
    '看板标记大小
    Public Const bjSize As String = "&bjSize&"
    '看板表格类型
    Public Const bjTCType As String = "&bjTCType&"
    '看板的左右区分
    Public Const bzSide As String = "&bzSide&"

    '看板用
    '看板集合
    Public Const BoardList As String = "&BoardList&"
    '看板里面的文字都在下面
    Public Const textObjPoint As String = "&textObjPoint&"
    Public Const boardLine As String = "&boardLine&"
    Public Const boardLineFirstPt As String = "&boardLineFirstPt&"
    Public Const boardLineSecondPt As String = "&boardLineSecondPt&"

    '柱边线的底标高的柱子集合
    Public Const beamListZz As String = "&beamListZz&"
    Public Const coreWallListZz As String = "&coreWallListZz&"

    '楼板偏移
    Public Const bzfwLen1 As String = "&bzfwLen1&"
    Public Const bzfwLen2 As String = "&bzfwLen2&"
    Public Const bzfwPt1 As String = "&bzfwPt1&"
    Public Const bzfwPt2 As String = "&bzfwPt2&"
    '墙开洞用
    Public Const useBasePt As String = "&useBasePt&"

    '看板左设计，看板右设计，墙填充左尺寸
    Public Const leftZzPt As String = "&leftZzPt&"
    Public Const rightZzPt As String = "&rightZzPt&"
    Public Const bjLeftSize As String = "&bjLeftSize&"
    Public Const bjRightSize As String = "&bjRightSize&"
    Public Const bjRangeHandle As String = "&bjRangeHandle&"
    Public Const rangeUseCount As String = "&rangeUseCount&"
#Region "新柱钢筋"

    '注意 key不能重复
#Region "xsymble 共用字段"

    ''' <summary>
    ''' The column-rebar keys all start with XInColumnRebar, which keeps them apart from the keys
    ''' above. Where a trailing comment names an enum or list type, that is the kind of value stored
    ''' under the key.
    ''' </summary>
    Public Const XInColumnRebarDrawingId As String = "&XInColumnRebarDrawingId&"
    Public Const XInColumnRebarTextPosion As String = "&XInColumnRebarTextPosion&"            ' RenraRio.XDbInstance.InColumnRebar_TextPosion.left     鼠标点向量
    Public Const XInColumnRebarFloorId As String = "&XInColumnRebarFloorId&"
    Public Const XInColumnRebarEageIsCircle As String = "&XInColumnRebarEageIsCircle&"
    Public Const XInColumnRebarEageCenterPt As String = "&XInColumnRebarEageCenterPt&"
    Public Const XInColumnRebarEageRadius As String = "&XInColumnRebarEageRadius&"
    Public Const XInColumnRebarEageLinePt As String = "&XInColumnRebarEageLinePt&"
    Public Const XInColumnRebarEageLinePtBugle As String = "&XInColumnRebarEageLinePtBugle&"
    Public Const XInColumnRebarEageLinePtCount As String = "&XInColumnRebarEageLinePtCount&"
    Public Const XInColumnRebarName As String = "&XInColumnRebarName&"
    Public Const XInColumnRebarFullName As String = "&XInColumnRebarFullName&"
    Public Const XInColumnRebarBhcCount As String = "&XInColumnRebarBhcCount&"
    Public Const XInColumnRebarBhcIsLine As String = "&XInColumnRebarBhcIsLine&"
    Public Const XInColumnRebarBhcId As String = "&XInColumnRebarBhcId&"
    Public Const XInColumnRebarBhcStartPt As String = "&XInColumnRebarBhcStartPt&"
    Public Const XInColumnRebarBhcEndPt As String = "&XInColumnRebarBhcEndPt&"
    Public Const XInColumnRebarBhcCenterPt As String = "&XInColumnRebarBhcCenterPt&"
    Public Const XInColumnRebarBhcRadius As String = "&XInColumnRebarBhcRadius&"
    Public Const XInColumnRebarEncryptionArea As String = "&XInColumnRebarEncryptionArea&"
    Public Const XInColumnRebarZjCount As String = "&XInColumnRebarZjCount&"

    Public Const XInColumnRebarZjid As String = "&XInColumnRebarZjid&"
    Public Const XInColumnRebarZjlinexh As String = "&XInColumnRebarZjlinexh&"              ' RenraRio.XDbInstance.InColumnRebar_ZjPlaceType.lineOne
    Public Const XInColumnRebarZjdfb As String = "&XInColumnRebarZjdfb&"              ' RenraRio.XDbInstance.InColumnRebar_ZjPlaceType.planning
    Public Const XInColumnRebarZjinfo As String = "&XInColumnRebarZjinfo&"              ' RenraRio.XDbInstance.InColumnRebar_ZjInfo.plane

    Public Const XInColumnRebarZjisjj As String = "&XInColumnRebarZjisjj&"              ' 是否简接 True 简接 False 直接
    Public Const XInColumnRebarZjisEdit As String = "&XInColumnRebarZjisEdit&"              '是不是被编辑过 赋予颜色用的 True 编辑过

    ''' <summary>
    ''' The 1-suffixed keys are separate entries from Zjlinexh and Zjdfb above, so both sets can be
    ''' stored at once.
    ''' </summary>
    Public Const XInColumnRebarZjlinexh1 As String = "&XInColumnRebarZjlinexh1&"              '1行数
    Public Const XInColumnRebarZjdfb1 As String = "&XInColumnRebarZjdfb1&"              '1布点方式
    Public Const XInColumnRebarZjratio As String = "&XInColumnRebarZjratio&"            '1直接类型的主筋 布点比例

    Public Const XInColumnRebarZjPt As String = "&XInColumnRebarZjPt&"              ' 主筋点 List(Of GeoPoint)


    Public Const XInColumnRebarGjCount As String = "&XInColumnRebarGjCount&"

    Public Const XInColumnRebarGjcjxy As String = "&XInColumnRebarGjcjxy&"              ' RenraRio.XDbInstance.InColumnRebar_GjLineType.Circle
    Public Const XInColumnRebarGjinfo As String = "&XInColumnRebarGjinfo&"              ' RenraRio.XDbInstance.InColumnRebar_GjInfo.Line

    Public Const XInColumnRebarGjishxg As String = "&XInColumnRebarGjishxg&"              '是不是圆钢筋或者line 内部根据方向求得
    Public Const XInColumnRebarGjisEdit As String = "&XInColumnRebarGjisEdit&"              '是不是被编辑过 赋予颜色用的 True 编辑过

    Public Const XInColumnRebarGjCenterPt As String = "&XInColumnRebarGjCenterPt&"
    Public Const XInColumnRebarGjRadius As String = "&XInColumnRebarGjRadius&"
    Public Const XInColumnRebarGjStarPt As String = "&XInColumnRebarGjStarPt&"
    Public Const XInColumnRebarGjEndPt As String = "&XInColumnRebarGjEndPt&"
    Public Const XInColumnRebarGjBugle As String = "&XInColumnRebarGjBugle&"
    Public Const XInColumnRebarGjCircleCount As String = "&XInColumnRebarGjCircleCount&"
    Public Const XInColumnRebarGjCurveCount As String = "&XInColumnRebarGjCurveCount&"

#End Region

#Region "InColumnRebarType"
    '配筋的类型上的 备份  还原 _1 _2
    Public Const XInColumnRebarType As String = "&XInColumnRebarType&"  '都保存状态类    Type     ' InColumnRebarType
    Public Const XInColumnRebarTypeBase As String = "&XInColumnRebarTypeBase&"  '都保存类基类  基类方法放这个dic
    Public Const XInColumnRebarTypeName As String = "&XInColumnRebarTypeName&"  '类名本身  到时候InColumnRebarType.Name

    Public Const XInColumnRebarTypeFloor As String = "&XInColumnRebarTypeFloor&"  '层数
    Public Const XInColumnRebarTypeZjStr As String = "&XInColumnRebarTypeZjStr&"  '直筋类型
    Public Const XInColumnRebarTypeGjStr As String = "&XInColumnRebarTypeGjStr&"  '拐筋类型
    Public Const XInColumnRebarTypeEncryptionArea As String = "&XInColumnRebarTypeEncryptionArea&"  '加密区
    Public Const XInColumnRebarTypeBhc As String = "&XInColumnRebarTypeBhc&"  '包含冲
    Public Const XInColumnRebarTypeZj As String = "&XInColumnRebarTypeZj&"  '直筋
    Public Const XInColumnRebarTypeGj As String = "&XInColumnRebarTypeGj&"  '拐筋

#End Region

    Public Const XSymbleColumnRebarHandle As String = "&XSymbleColumnRebarHandle&"  'xsymble通过dictionary保存xinstance的handle

#End Region

End Class

''' <summary>
''' The keys and layers the symbol classes store under the DxConst names: the same "&amp;Name&amp;"
''' keys as XConstKey, joined here so that one table holds them.
''' </summary>
Public NotInheritable Class DxConst
    '' Layer of the hidden symbol entities, and the prefix of the instance layers (+ floor + type).
    Public Const xCusLay As String = "MxCAD_Instance"
    ''' <summary>
    ''' xCusLay is the exact layer name, and xInstanceLay is the same text plus an underscore, used
    ''' as a prefix. A layer name that starts with xInstanceLay therefore also starts with xCusLay,
    ''' so a prefix test on xCusLay matches both kinds of layer.
    ''' </summary>
    Public Const xInstanceLay As String = "MxCAD_Instance_"
    '' Property of the current space that makes the symbol's (hidden) custom entity.
    Public Const xCusKey As String = mcsMxCadObjPropPrefix & GjGuidConfig.XSymbleModuleGuid
    '' The floor and the component-type code of a symbol, under the keys the symbol classes write.
    Public Const ZIndex As String = "FloorId"
    ''' <summary>
    ''' FjMc, FjMcName, RevitId and IsRecoFlag are the XConstKey strings themselves. ZIndex and
    ''' FjType are plain names without ampersands and match no XConstKey entry.
    ''' </summary>
    Public Const FjMc As String = XConstKey.FullName
    Public Const FjMcName As String = XConstKey.Name
    Public Const FjType As String = "ComponentType"
    Public Const RevitId As String = XConstKey.RevitID
    Public Const IsRecoFlag As String = XConstKey.IsRecoNew
    ''' <summary>
    ''' These four keys are defined only here, in the same ampersand form as XConstKey.
    ''' </summary>
    Public Const NumVerts As String = "&NumVerts&"
    Public Const Point As String = "&Point&"
    Public Const BulgeNum As String = "&BulgeNum&"
    Public Const WidthGeo As String = "&WidthGeo&"
    '' Message of a symbol given an empty name.
    Public Const ErrName As String = "名称不能为空。"
End Class

''' <summary>
''' The XConstKey keys under the Key* names the column, door/window and column-rebar symbols use.
''' </summary>
Public Module XConstKeyNames
    ''' <summary>
    ''' Because these constants belong to a module, they can be used without the XConstKeyNames
    ''' prefix wherever the namespace is in scope.
    ''' </summary>
    Public Const KeyB As String = XConstKey.B
    Public Const KeyH As String = XConstKey.H
    Public Const KeyR As String = XConstKey.R
    Public Const KeyW As String = XConstKey.Width
    Public Const KeyFullName As String = XConstKey.FullName
    Public Const KeyMcType As String = XConstKey.McType
    ''' <summary>
    ''' KeyFloor follows DxConst.ZIndex, which is "FloorId", not XConstKey.Floor.
    ''' </summary>
    Public Const KeyFloor As String = DxConst.ZIndex
    Public Const KeyDoWindowHeight As String = XConstKey.WindowHeight
    ''' <summary>
    ''' KeyMemo has no XConstKey counterpart.
    ''' </summary>
    Public Const KeyMemo As String = "&Memo&"
End Module

''' <summary>
''' The keys the board and foundation-beam symbols store their properties under.
''' </summary>
Public NotInheritable Class SymbleProperty
    Public Const Name As String = XConstKey.Name
    Public Const ComponentName As String = XConstKey.FullName
    ''' <summary>
    ''' ComponentType and floor use the DxConst names without ampersands, unlike the other members
    ''' here.
    ''' </summary>
    Public Const ComponentType As String = DxConst.FjType
    Public Const TopLevel As String = XConstKey.TopLevel
    ''' <summary>
    ''' OffSet maps to LevelOffset, the constant level, not to the start or end offset keys.
    ''' </summary>
    Public Const OffSet As String = XConstKey.LevelOffset
    Public Const floor As String = DxConst.ZIndex
    Public Const width As String = XConstKey.Width
    Public Const height As String = XConstKey.Height
    ''' <summary>
    ''' The Chinese-named members map 厚度 to Think, 跨度 to SpanStr and 构件强度 to ConcreteStrengthGrade.
    ''' </summary>
    Public Const 厚度 As String = XConstKey.Think
    Public Const 跨度 As String = XConstKey.SpanStr
    Public Const 构件强度 As String = XConstKey.ConcreteStrengthGrade
    ''' <summary>
    ''' 面标高 and 板配筋标注 are keys that exist only in this class.
    ''' </summary>
    Public Const 面标高 As String = "&FaceLevel&"
    Public Const 板配筋标注 As String = "&BoardRebarDim&"
End Class

''' <summary>
''' Categories of the symbol properties in the property grid.
''' </summary>
Public NotInheritable Class CommonCategorys
    ''' <summary>
    ''' These strings equal the literal Category values on the wall instance properties, so a
    ''' property tagged with either form lands in the same grid group.
    ''' </summary>
    Public Const 构件属性 As String = "构件属性"
    Public Const 尺寸 As String = "尺寸"
    Public Const 钢筋信息 As String = "钢筋信息"
End Class
End Namespace
