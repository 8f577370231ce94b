' Holds one undo or redo record: object id, erase and edit flags, and entity.
Imports MxDrawXLib

Public Class UndoItem
    Property Id As Long
    Property IsErase As Boolean
    Property IsEdit As Boolean
    Property Entity As MxDrawEntity
End Class
