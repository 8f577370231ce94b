Imports AlvoRa
Imports System.IO
Imports AxMxDrawXLib
Imports MxDrawXLib
Imports RaldaZa.MxBase.MxGraphic
Imports RenraRio

Namespace Global.CxFmRevitLib

    ''' <summary>
    ''' The work the program edits: a new work has no file of its own until one is chosen (Save As or an
    ''' opened project); the saves below go to that file.
    ''' </summary>
    Public NotInheritable Class Init
        Private Shared mWorkPath As String

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Begins a new work; no file is chosen yet. libPath is the program's library folder, which
        ''' the Revit side reads and nothing here needs.
        ''' </summary>
        Public Shared Sub Init(ByVal libPath As String)
            mWorkPath = Nothing
        End Sub

        ''' <summary>True while the work has no file of its own, so a save has to ask for one.</summary>
        Public Shared ReadOnly Property IsNewWork As Boolean
            Get
                Return String.IsNullOrEmpty(mWorkPath)
            End Get
        End Property

        ''' <summary>The work is from now on the file (or project folder) at path.</summary>
        Public Shared Sub SaveNewWork(ByVal path As String)
            mWorkPath = path
        End Sub

        ''' <summary>The file of the work; Nothing while it is new.</summary>
        Friend Shared ReadOnly Property WorkPath As String
            Get
                Return mWorkPath
            End Get
        End Property
    End Class

    ''' <summary>Saves the open project through its session (007's DbManager and FileManager).</summary>
    Public NotInheritable Class ProjectSave
        Private Sub New()
        End Sub

        ''' <summary>Writes the project to its own file; False when it could not be written.</summary>
        Public Shared Function Save() As Boolean
            Return m_App.DbM.SaveProject()
        End Function

        ''' <summary>Writes the project to the file the work was given by Init.SaveNewWork.</summary>
        Public Shared Sub SaveAs()
            m_App.DbM.FileManager.SaveAsProjectData(m_App.DbM, Init.WorkPath)
        End Sub
    End Class

    ''' <summary>
    ''' Command: writes each drawing region given (inObjs(1), from the overlay view inObjs(0)) to a DWG
    ''' file of its own, named for the model it becomes (DrawingRegion.DwgToRevitName), in a folder the
    ''' user picks.
    ''' </summary>
    Public Class ExportDwg
        Inherits BelneVia.Command.ExcuteSingleCmdBase

        Public Sub New()
        End Sub

        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            Dim cadObj As AxMxDrawX = inObjs(0)
            Dim regions As List(Of DrawingRegion) = inObjs(1)
            Dim folder = PickFolder()
            If folder Is Nothing Then Return

            cadObj.MakeCurrentOcx()
            For Each region In regions
                Dim entities As New List(Of MxDrawEntity)
                For Each layerName In region.Layers
                    Dim onLayer = GraphicFilter.GetAllEntity(layerName)
                    If onLayer IsNot Nothing Then entities.AddRange(onLayer)
                Next
                If entities.Count = 0 Then Continue For
                Dim fileName = Path.Combine(folder, BelneVia.RegexClass.FilterFileNameChar(region.DwgToRevitName) & ".dwg")
                GraphicFilter.SavePartToDwg(cadObj, entities, fileName)
            Next
        End Sub

        ''' <summary>The folder the files go to, starting at the project's folder; Nothing when cancelled.</summary>
        Private Shared Function PickFolder() As String
            Using dialog As New FolderBrowserDialog
                If Directory.Exists(m_App.DbM.ProjectSrcPath) Then dialog.SelectedPath = m_App.DbM.ProjectSrcPath
                If dialog.ShowDialog() <> DialogResult.OK Then Return Nothing
                Return dialog.SelectedPath
            End Using
        End Function

        Public Overrides Function GetName() As String
            Return "ExportDwg"
        End Function
    End Class
End Namespace
