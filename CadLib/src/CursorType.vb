''' <summary>
''' Enumerates four cursor kinds, numbered from zero in declaration order.
''' </summary>
Public Enum CursorType
    DefCursor
    CrossCursor
    RectCursor
    RotateCursor
End Enum
