' Groups five auto-implemented string properties into one plain record; each stays Nothing until
' assigned.
Imports System

Namespace XmlEx
    Public Class HelpBtn
        Public Property Name As String
        Public Property ChmPath As String
        Public Property Gif As String
        Public Property Description As String
        Public Property Caption As String
    End Class
End Namespace
