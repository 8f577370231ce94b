' Defines an operation-style enumeration whose four members carry explicit values zero through
' three.
Namespace UIEvent
    Public Enum OperationStyle
        KeyWord = 0
        Code = 1
        User = 2
        None = 3
    End Enum
End Namespace
