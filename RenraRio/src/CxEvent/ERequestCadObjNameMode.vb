' Declares two request modes, DrawingManager and ModeManager, implicitly valued 0 and 1.
Namespace CxEvent

    Public Enum ERequestCadObjNameMode
        DrawingManager
        ModeManager
    End Enum

End Namespace
