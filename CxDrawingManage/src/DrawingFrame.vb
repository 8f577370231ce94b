''' <summary>
''' Runs the frame-creation command: it enables exiting on Esc or the execute key, hands its point
''' dictionary to the project database manager's segmentation event, and disposes the command when
''' the handler reports failure.
''' </summary>
Public Class DrawingFrame
    Inherits BelneVia.Command.ExcuteMixedBase
    Private DrawingPtDic As New Dictionary(Of MxDrawXLib.MxDrawPoint, MxDrawXLib.MxDrawPoint)
    Protected Overrides Function Executing(pCadObj As AxMxDrawXLib.AxMxDrawX, ParamArray inargs() As Object) As Boolean
        Me.Param.StartPressEscExitExcute()
        Me.Param.StartPressExcuteExitExcute()

        Dim args As New RenraRio.CxEvent.DrawingFrameSegmentationArgs(Me.DrawingPtDic)
        ManageDeclare.projDBManage.RaiseDrawingFrameSegmentation(Me, args)
        ' On failure the command is disposed through its interface, yet Executing still returns
        ' True.
        If Not args.IsSuc Then
            CType(Me, BelneVia.Command.IExcuteCommand).Dispose()
        End If
        Return True
    End Function
    Public Overrides Function GetName() As String
        Return "图框创建"
    End Function
    Protected Overrides Sub OnClosed()
        MyBase.OnClosed()
    End Sub
End Class
