Imports System.IO
Imports System.Xml

Namespace Global.ProjectXmlAndImge
    ''' <summary>
    ''' Loads the add-in's XML config files.
    ''' </summary>
    Public Class docConfigLib
        ''' <summary>
        ''' The document in the file at path, or Nothing when there is no such file.
        ''' </summary>
        Public Function loadXml(path As String) As XmlDocument
            If Not File.Exists(path) Then Return Nothing
            Dim doc As New XmlDocument()
            Using stream As FileStream = File.OpenRead(path)
                doc.Load(stream)
            End Using
            Return doc
        End Function
    End Class
End Namespace
