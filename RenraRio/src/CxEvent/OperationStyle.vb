' Declares four operation styles, implicitly numbered 0 to 3, with None last.
Namespace CxEvent

    Public Enum OperationStyle
        User
        KeyWord
        Code
        None
    End Enum

End Namespace
