' Written for 008 from its callers: the globals the library's ~1,700 calls read as m_DbM/m_UiM.
' They are the application's managers, the same ones 004 reads as AppDbManager/AppUiManager:
' each read goes to the one running application, so no second copy can go stale.
Namespace CxFmLib
    Public Module PubModule

        ''' <summary>The project session of the running application.</summary>
        Public ReadOnly Property m_DbM As RenraRio.DbManager
            Get
                Return AlriDor.AIApplication.App.DbM
            End Get
        End Property

        ''' <summary>The user-interface state of the running application.</summary>
        Public ReadOnly Property m_UiM As AlriDor.UIManager
            Get
                Return AlriDor.AIApplication.App.UiM
            End Get
        End Property

        ''' <summary>Caption of the library's message boxes.</summary>
        Public g_strPromptTitle As String = "提示"

    End Module
End Namespace
