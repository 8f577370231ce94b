Imports AxMxDrawXLib

''' <summary>
''' The running application: the project session (DbM), the state of the user interface (UiM) and
''' the CAD controls the session works on. The last one made for a project that could be read is
''' the one every part reaches through App.
''' </summary>
Public Class AIApplication

    ''' <summary>The application of the project that is open; Nothing before the first one.</summary>
    Public Shared Property App As AIApplication

    Private Shared mUpId As Long = Integer.MaxValue
    Private Shared mDownId As Long = 0

    ''' <summary>The project session; Nothing when the project could not be read.</summary>
    Public Property DbM As RenraRio.DbManager
    Public Property UiM As UIManager
    ''' <summary>The CAD control the drawings are shown and drawn in.</summary>
    Public Property DrawingCadObj As AxMxDrawX
    ''' <summary>The CAD control that holds the components made from the drawings.</summary>
    Public Property CptCadObj As AxMxDrawX

    ''' <summary>
    ''' Opens the project projectName in projectSrcPath (both paths end in a separator) with the
    ''' program's files in sysPath, and gives the session its two CAD controls with the project's
    ''' drawings read into them.
    ''' </summary>
    Public Sub New(sysPath As String, projectSrcPath As String, projectName As String)
        DbM = RenraRio.Init.GetDbMangeDb(sysPath, projectSrcPath, projectName)
        If DbM Is Nothing Then Return
        ' 007's own code reaches the session as m_DbM: the same one.
        RenraRio.PubModule.m_DbM = DbM

        DrawingCadObj = New AxMxDrawX()
        CptCadObj = New AxMxDrawX()
        DbM.DrawingCadObj = DrawingCadObj
        DbM.CptCadObj = CptCadObj
        DbM.ActivityCadObj = DrawingCadObj
        ' The program's entities in both controls are drawn, gripped and moved by 007's handlers.
        RenraRio.TalteTro.CxCustomEntityEvent.CreateDrawing(DbM, DrawingCadObj)
        RenraRio.TalteTro.CxCustomEntityEvent.CreateDrawing(DbM, CptCadObj)
        DbM.FileManager.OpenDrawingManagerMxg(DrawingCadObj)
        DbM.FileManager.OpenModeManagerMxg(CptCadObj)
        DbM.NewMxDrawEx(CptCadObj)
        ' The drawing regions and component layers of the project just read.
        DbM.RefreshLayerManage()

        UiM = New UIManager(DbM)
        App = Me
    End Sub

    ''' <summary>
    ''' A new id for a shape that is not (yet) a CAD entity: counting up from above the range of
    ''' 32-bit entity ids, so it meets none of them.
    ''' </summary>
    Public Shared Function GetMaxUpId() As Long
        Return Threading.Interlocked.Increment(mUpId)
    End Function

    ''' <summary>
    ''' A new negative id for a shape that is not a CAD entity, counting down from -1.
    ''' </summary>
    Public Shared Function GetMinDownId() As Long
        Return Threading.Interlocked.Decrement(mDownId)
    End Function
End Class
