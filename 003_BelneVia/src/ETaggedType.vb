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
End Enum
