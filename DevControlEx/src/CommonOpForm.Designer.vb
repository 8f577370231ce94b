Partial Class CommonOpForm
    Inherits System.Windows.Forms.Form

    ''' <summary> 
    ''' 清理所有正在使用的资源。
    ''' </summary>
    ''' <param name="disposing">如果应释放托管资源，为 true；否则为 false。</param>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

End Class
