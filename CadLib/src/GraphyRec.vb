''' <summary>
''' Holds a caption with integer fid, type and status fields.
''' </summary>
Public Class GraphyRec 'GraphyRec서브속성 여러가지 도형들 
    Public caption As String
    Public fid As Integer
    Public type As Integer
    Public status As Integer
End Class
