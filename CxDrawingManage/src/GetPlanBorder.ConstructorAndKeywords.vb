Imports BelneVia.Command

Partial Public Class GetPlanBorder

    ' Keywords of sheet titles; titles holding them are numbered first when titles repeat
    ' (PlaneSegmentation), in this order.
    Private Const strGTPLAN As String = "GTPLAN"
    Private Const strSCPLAN As String = "SCPLAN"
    Private Const strJDJ As String = "JDJ"
    Private Const strJMJ As String = "JMJ"
    Private Const strKEY As String = "KEY"
    ''' <summary>The line type of the outlines drawn round the sheets found (as the frame outlines).</summary>
    Private Const strHATCH As String = "ACAD_ISO04W100"

    ''' <summary>
    ''' A sheet split on cadObj for the drawing tree tvw, as a sub-command of the command running
    ''' (AutoSegmentation, or the tree's own commands); borderKind is what the caller
    ''' calls the frames (图纸边界, 图幅边界), which the search does not depend on.
    ''' </summary>
    Public Sub New(cadObj As AxMxDrawXLib.AxMxDrawX, tvw As TreeView, borderKind As String)
        MyBase.New(cadObj, RunningCommand(), False)
        mxCadObj = cadObj
        tvwDrawingList = tvw
    End Sub

    ''' <summary>The command started last of those running; Nothing when none runs.</summary>
    Friend Shared Function RunningCommand() As IExcuteCommand
        Return ExcuteCmdManager.GetRuningExcutes().LastOrDefault()
    End Function
End Class
