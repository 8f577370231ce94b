Imports CadLib

''' <summary>
''' One stored segment of GraphicsBlockDataClass under its key: the line or arc piece, the type it
''' was drawn with and its width. A class, so that pieces edited through BlockInfoDic(key) change
''' the stored entry.
''' </summary>
Public Class BlockInfo
    Public Obj As GraphicsBlock
    Public Type As Integer
    Public Width As Integer
End Class
