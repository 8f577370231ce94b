''' <summary>
''' 箭头
''' </summary>
Public Enum EnumOrientation
    ''' <summary>
    ''' Values are implicit: Right is 0, Center 1, and so on through In at 6.
    ''' </summary>
    Right
    Center
    ''' <summary>
    ''' 1中2左3上4下5out6in
    ''' </summary>
    Left
    Up
    Bottom
    Out
    [In]
End Enum
