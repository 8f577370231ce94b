''' <summary>
''' Reports an exception in a message box when isShow is True, and returns whether the exception
''' counts as an error.
''' </summary>
Public Class CxExceptionUtil
    Public Shared Function CatchException(ByVal ex As Exception, ByVal isShow As Boolean) As Boolean
        ' An exception with exactly this message returns False and is never shown, whatever isShow
        ' is.
        If ex.Message = "MxDraw.DrawImpRxDb_auto" Then
            Return False
        End If

        If TypeOf ex Is MessageException Then
            If isShow Then
                MsgBox(ex.Message + ex.StackTrace, MsgBoxStyle.OkOnly, "Error")
            End If
        Else
            If isShow Then
                MsgBox(ex.Message + ex.StackTrace, MsgBoxStyle.OkOnly, "Error")
            End If
        End If
        Return True
    End Function

End Class
