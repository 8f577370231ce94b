' Record of one changed entity: its id, erase and edit flags.
Imports MxDrawXLib

Namespace Undo
Public Class UndoData
    Public Property Id As Long
    Public Property IsErase As Boolean
    Public Property IsEdit As Boolean
    Public Property Entity As MxDrawEntity
End Class
End Namespace
