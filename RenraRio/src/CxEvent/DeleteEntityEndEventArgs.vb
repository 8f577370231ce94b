' Event data for a finished entity delete, holding the deleted objects' handle strings and the CAD
' control that resolves them. Every query re-resolves each handle through HandleToObject, skips
' handles that resolve to Nothing, and keeps list order. GetCpt and GetBaseGrapy split the
' resolved entities on whether XComponentParam reports a non-empty component type. The constructor
' does not set the two flags, so they stay False until assigned.
Imports BelneVia
Imports MxDrawXLib

Namespace CxEvent

    Public Class DeleteEntityEndEventArgs
        Inherits CxEventArgs
        Public Property IsDeleteBaseGrapy As Boolean

        Public Property IsDeleteInstance As Boolean

        Public Property ListHandles As List(Of String)

        Private mCadObj As AxMxDrawXLib.AxMxDrawX

        Public Sub New(cadObj As AxMxDrawXLib.AxMxDrawX, listObj As List(Of String))
            mCadObj = cadObj
            ListHandles = listObj
        End Sub

        ''' <summary>
        ''' Both flags True gives Both, and IsDeleteBaseGrapy alone gives BaseGraphy; anything else,
        ''' including IsDeleteInstance alone, gives None.
        ''' </summary>
        ReadOnly Property DeleteGraphyCategory() As Global.BelneVia.EDeleteGraphyCategory
            Get
                If IsDeleteBaseGrapy AndAlso IsDeleteInstance Then
                    Return EDeleteGraphyCategory.Both
                ElseIf IsDeleteBaseGrapy Then
                    Return EDeleteGraphyCategory.BaseGraphy
                Else
                    Return EDeleteGraphyCategory.None
                End If
            End Get
        End Property

        ''' <summary>
        ''' A Nothing ListHandles throws at the For Each, and a resolved object that is not an
        ''' MxDrawEntity throws InvalidCastException at CType instead of being skipped.
        ''' </summary>
        Public Function GetAllEntity() As List(Of MxDrawEntity)
            Dim EntList As New List(Of MxDrawEntity)
            For Each handle As String In ListHandles
                Dim cadObj As Object
                cadObj = mCadObj.HandleToObject(handle)
                If cadObj Is Nothing Then
                    Continue For
                End If
                Dim ent = CType(cadObj, MxDrawEntity)
                EntList.Add(ent)
            Next
            Return EntList
        End Function

        ''' <summary>
        ''' Keeps only entities whose component type is non-empty; Nothing and "" both count as
        ''' having no type.
        ''' </summary>
        Public Function GetCpt() As List(Of MxDrawEntity)
            Dim EntList As New List(Of MxDrawEntity)
            For Each handle As String In ListHandles
                Dim cadObj As Object
                cadObj = mCadObj.HandleToObject(handle)
                If cadObj Is Nothing Then
                    Continue For
                End If
                Dim ent = CType(cadObj, MxDrawEntity)
                Dim cptType As String = XComponentParam.GetComponentType(mCadObj, ent.ObjectID)
                If cptType Is Nothing OrElse cptType = "" Then
                    Continue For
                End If
                EntList.Add(ent)
            Next
            Return EntList
        End Function

        ''' <summary>
        ''' Complement of GetCpt over the same handles: keeps entities whose component type is
        ''' Nothing or empty.
        ''' </summary>
        Public Function GetBaseGrapy() As List(Of MxDrawEntity)
            Dim EntList As New List(Of MxDrawEntity)
            For Each handle As String In ListHandles
                Dim cadObj As Object
                cadObj = mCadObj.HandleToObject(handle)
                If cadObj Is Nothing Then
                    Continue For
                End If
                Dim ent = CType(cadObj, MxDrawEntity)
                Dim cptType As String = XComponentParam.GetComponentType(mCadObj, ent.ObjectID)
                If cptType IsNot Nothing AndAlso cptType <> "" Then
                    Continue For
                End If
                EntList.Add(ent)
            Next
            Return EntList
        End Function


    End Class

End Namespace
