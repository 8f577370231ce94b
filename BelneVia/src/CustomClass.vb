Imports System.Reflection
Imports System.Web.Script.Serialization
Imports System.Windows.Forms

''' <summary>
''' Version stamp of an assembly file, JSON round trips of settings objects, and the open child windows of a form.
''' </summary>
Public NotInheritable Class CustomClass
    Public Shared Function GetAssemlyInfo(path As String) As AssemblyInfoEx
        Dim name = AssemblyName.GetAssemblyName(path)
        Return New AssemblyInfoEx With {.Name = name.Name, .Version = name.Version.ToString()}
    End Function

    Public Shared Function JsonToObject(json As String, t As Type) As Object
        If String.IsNullOrWhiteSpace(json) Then Return Nothing
        Return New JavaScriptSerializer().Deserialize(json, t)
    End Function

    Public Shared Function ObjectToJson(o As Object) As String
        Return New JavaScriptSerializer().Serialize(o)
    End Function

    ''' <summary>The windows owner owns (or holds as MDI children) whose caption or name is text.</summary>
    Public Shared Function GetFrmChilds(owner As Form, text As String) As List(Of Form)
        Dim result As New List(Of Form)
        If owner Is Nothing Then Return result
        For Each f As Form In owner.OwnedForms.Concat(owner.MdiChildren)
            If (f.Text = text OrElse f.Name = text) AndAlso Not result.Contains(f) Then result.Add(f)
        Next
        Return result
    End Function
End Class

Public Class AssemblyInfoEx
    Public Property Name As String
    Public Property Version As String
End Class
