''' <summary>
''' The session this library works in: the project data, the user interface state and the drawing
''' data service. The first two are the ones the running application holds
''' (AlriDor.AIApplication.App), so every part reads the same ones; they are read on each use, so
''' a project opened later is seen too.
''' </summary>
Public Module ManageDeclare
    Private mCxDrawingManageDb As CxDrawingManageDb

    ''' <summary>The open project's data; Nothing before a project is open.</summary>
    Public ReadOnly Property projDBManage As RenraRio.DbManager
        Get
            Dim app = AlriDor.AIApplication.App
            If app Is Nothing Then Return Nothing
            Return app.DbM
        End Get
    End Property

    ''' <summary>The state of the user interface of the open project.</summary>
    Public ReadOnly Property projUiManage As AlriDor.UIManager
        Get
            Dim app = AlriDor.AIApplication.App
            If app Is Nothing Then Return Nothing
            Return app.UiM
        End Get
    End Property

    ''' <summary>The one drawing data service, made on first use.</summary>
    Public ReadOnly Property pCxDrawingManageDb As CxDrawingManageDb
        Get
            If mCxDrawingManageDb Is Nothing Then mCxDrawingManageDb = New CxDrawingManageDb
            Return mCxDrawingManageDb
        End Get
    End Property
End Module
