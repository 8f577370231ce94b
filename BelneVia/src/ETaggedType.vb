''' <summary>
''' Values are implicit from zero, so None is the default; inserting members renumbers later ones.
''' </summary>
Public Enum ETaggedType
    None
    Axis
    IndependentFoundation '独立基础
    FoundationBeam '地基梁
    Pole
    CoreWall '芯墙
    Beam
    BrickWall
    DoorWindowHole
    Boad
    UseLess
    MirrorAxis
    RecognizedData
    AxisText '轴号文字
    TT梁编号
    CAD_NoTaggedNo
    CAD_CoreGeometry
    GeogRoad
    GeogRoadHead
    Group
    Marked
    Normal
    Part
    Post
    Remark
    Suspect
    TagIdentified
    eCxWallText
    enumInvalidText
    enumTextId
    梁跨
    灰度
    连梁
    ' Names for "no tag" (the value an untagged entity reads back); given to a filter they match every tagged entity.
    Empty = None
    无 = None
    CAD_NoTagged = None
End Enum
