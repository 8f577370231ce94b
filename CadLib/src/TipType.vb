''' <summary>
''' NoneTip is 0, so an unset TipType shows no tips.
''' </summary>
Public Enum TipType
    NoneTip 'no tips
    LabelTip 'general tips for events , actions...
    InputTip 'data entry. when entering data
    NextPosTip 'next position data . when drawng
    CurPosTip 'current position data. when drawng
    NoTip = NoneTip
End Enum
