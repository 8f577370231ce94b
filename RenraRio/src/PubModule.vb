' Holds the program-wide DbManager reference, Nothing until assigned, and defines user and default
' rule kinds.
Imports RenraRio.CxEvent
Imports RenraRio.DB
Imports RenraRio.XDbInstance
Imports RenraRio.XDbSymble

Public Module PubModule
    Public m_DbM As DbManager
End Module

Namespace DB

    Public Enum RuleType
        UserRule = 1
        DefaultRule = 2
    End Enum

End Namespace
