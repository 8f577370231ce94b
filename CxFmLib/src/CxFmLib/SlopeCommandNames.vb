' Written for 008: the names the slope commands read unqualified: their command names, which are
' also the names of their main-window ribbon buttons (BarItemManage.SetButtonStyle finds them by
' name), and the caption of their message boxes.
Namespace CxFmLib
    Partial Public Class CustomizeThreePoints
        Private Const TheName As String = "BtnCustomizeThreePoints"

        Private NotInheritable Class common
            Public Shared ReadOnly Property title As String
                Get
                    Return PubModule.g_strPromptTitle
                End Get
            End Property
        End Class
    End Class

    Partial Public Class CancelRamp
        Private Const CancelRampCmdName As String = "BtnCancelRamp"

        Private Function GetCmdName() As String
            Return GetName()
        End Function
    End Class
End Namespace
