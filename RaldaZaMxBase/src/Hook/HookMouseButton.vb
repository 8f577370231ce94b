' Names mouse button presses and releases by their Windows mouse message codes.
Namespace Hook
'' <summary>
'' 按键的枚举
'' </summary>
Public Enum HookMouseButton
    PressRight = &H204
    PressMiddle = &H207
    PressLeft = &H201
    UpRight = &H205
    UpMiddle = &H208
    UpLeft = &H202
    None = &H203
End Enum
End Namespace
