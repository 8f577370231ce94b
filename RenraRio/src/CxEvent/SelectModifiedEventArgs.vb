' Event data for a selection change: the constructor sets OperationStyle to User, while the add
' and Ctrl flags and both MxDrawResbuf references stay at defaults.
Imports RenraRio.CxNodeElements
Imports RenraRio.CxXElement.XElementBase
Imports MxDrawXLib

Namespace CxEvent
    '''<summary>
    ''' 操作类型
    '''</summary>
    Public Class SelectModifiedEventArgs
        Inherits CxEventArgs

        Sub New()
            OperationStyle = RenraRio.CxEvent.OperationStyle.User
        End Sub
        Public Property OperationStyle As OperationStyle


        Public Property IsAdd As Boolean

        Public Property IsCtrlPress As Boolean

        Public Property RefModify As MxDrawXLib.MxDrawResbuf
        Public Property RefData As MxDrawXLib.MxDrawResbuf
    End Class


End Namespace
