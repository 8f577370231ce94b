Imports MxDrawXLib

Public Module PubModule

    '地墙轴线图元集合
    Public m_DicAxis As Dictionary(Of String, MxDrawLine)

    ''' <summary>
    ''' Not cached; each access reads the application's current manager.
    ''' </summary>
    Public ReadOnly Property AppUiManager As AlriDor.UIManager
        Get
            Return AlriDor.AIApplication.App.UiM
        End Get
    End Property

    Public ReadOnly Property AppDbManager As RenraRio.DbManager
        Get
            Return AlriDor.AIApplication.App.DbM
        End Get
    End Property

    ''' <summary>
    ''' The same session as AppDbManager, under the name the other parts read.
    ''' </summary>
    Public ReadOnly Property m_DbM As RenraRio.DbManager
        Get
            Return AppDbManager
        End Get
    End Property

    ''' <summary>
    ''' The same interface state as AppUiManager, under the name the other parts read.
    ''' </summary>
    Public ReadOnly Property m_UiM As AlriDor.UIManager
        Get
            Return AppUiManager
        End Get
    End Property

    Public Sub GetAxisDic()
        ' Each call replaces the dictionary, discarding axis lines collected earlier.
        m_DicAxis = New Dictionary(Of String, MxDrawLine)
        AppDbManager.CptCadObj.MakeCurrentOcx()
        Dim strLayer As String = Resources.StringLookup.GetString(7802)

        Dim ents As List(Of MxDrawEntity) = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetAllEntity1(strLayer, Nothing, Nothing)
        For Each ent As MxDrawEntity In ents

        Next
    End Sub
End Module
