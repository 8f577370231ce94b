''' <summary>
''' Defines five named integer values, numbered 0 through 4 in declaration order.
''' </summary>
Public Enum EnumViewRangeEvent
    AddP
    Opening
    BeamFloor
    Room
    ReSetting
End Enum
