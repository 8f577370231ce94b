' Holds plain data records for rule text and element details, and supplies a Revit selection
' filter that keeps rebar out of interactive picks.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI.Selection

Class RuleData
    Public ClassName As String = ""
    Public RuleText As String = ""
End Class
''' <summary>
''' 构件信息
''' </summary>
Public Class ElemInfo
    Public Name As String = ""
    Public ClassName As String = ""
    Public FamilyName As String = ""
    Public Description As String = ""
    Public WallMaterial As String = ""
    ''' <summary>
    ''' Starts as ElementId(-1), which Revit treats as an invalid id, so an unfilled record points
    ''' at no element.
    ''' </summary>
    Public ElemId As New ElementId(-1)
    Public DocName As String = ""
End Class

Public Class TJSelectFilter
    Implements Autodesk.Revit.UI.Selection.ISelectionFilter
    Function AllowElement(ByVal elem As Element) As Boolean Implements Autodesk.Revit.UI.Selection.ISelectionFilter.AllowElement

        ' Rebar is rejected here; every other element type passes.
        If TypeOf (elem) Is Autodesk.Revit.DB.Structure.Rebar Then
            Return False
        End If
        Return True

    End Function


    ''' <summary>
    ''' Every reference is accepted, so rebar is filtered only at the element level.
    ''' </summary>
    Public Function AllowReference(reference As Reference, position As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return True
    End Function
End Class
