Imports MxDrawXLib

Namespace DB
    ''' <summary>
    ''' The errors marked on a component entity: a comma list of CptErrorType codes kept on the entity.
    ''' Each type's level comes from the project defaults (DefaultErrorType).
    ''' </summary>
    Public NotInheritable Class CptErrorTypeUtil
        Private Const ErrorKey As String = "&CptErrors&"

        Private Sub New()
        End Sub

        Public Shared Function GetError(ByVal ent As MxDrawEntity) As List(Of CptErrorType)
            Dim res As New List(Of CptErrorType)
            Dim cus = TryCast(ent, MxDrawCustomEntity)
            If cus Is Nothing Then Return res
            For Each s In cus.GetString(ErrorKey).Split(","c)
                Dim n As Integer
                If Integer.TryParse(s, n) AndAlso Not res.Contains(CType(n, CptErrorType)) Then res.Add(CType(n, CptErrorType))
            Next
            Return res
        End Function

        Public Shared Sub AddError(ByVal ent As MxDrawEntity, ByVal type As CptErrorType)
            Dim list = GetError(ent)
            If list.Contains(type) Then Return
            list.Add(type)
            SetErrors(ent, list)
        End Sub

        Public Shared Sub ClearCptErrorTypeError(ByVal ent As MxDrawEntity, ByVal type As CptErrorType)
            Dim list = GetError(ent)
            If list.Remove(type) Then SetErrors(ent, list)
        End Sub

        Public Shared Sub ClearCptErrorLevelError(ByVal ent As MxDrawEntity, ByVal level As CptErrorLevel)
            Dim list = GetError(ent)
            If list.RemoveAll(Function(t) GetLevel(t) = level) > 0 Then SetErrors(ent, list)
        End Sub

        Public Shared Sub ClearAllError(ByVal ent As MxDrawEntity)
            If GetError(ent).Count > 0 Then SetErrors(ent, New List(Of CptErrorType))
        End Sub

        Public Shared Function HasError(ByVal ent As MxDrawEntity) As Boolean
            Return GetError(ent).Count > 0
        End Function

        Public Shared Function HasError(ByVal ent As MxDrawEntity, ByVal type As CptErrorType) As Boolean
            Return GetError(ent).Contains(type)
        End Function

        Public Shared Function HasError(ByVal ent As MxDrawEntity, ByVal level As CptErrorLevel) As Boolean
            Return GetError(ent).Exists(Function(t) GetLevel(t) = level)
        End Function

        ''' <summary>
        ''' The names of the entity's error types, comma separated ("" without errors).
        ''' </summary>
        Public Shared Function GetErrorTypeName(ByVal ent As MxDrawEntity) As String
            Return String.Join(",", GetError(ent).Select(Function(t) t.ToString()))
        End Function

        ''' <summary>
        ''' The level of the error type of that name; 0 for a name that is no error type.
        ''' </summary>
        Public Shared Function GetErrorLevelByTypeName(ByVal name As String) As Integer
            Dim type As CptErrorType
            If String.IsNullOrEmpty(name) OrElse Not [Enum].TryParse(name, type) Then Return 0
            Return CInt(GetLevel(type))
        End Function

        ''' <summary>
        ''' The mark colour of a level: errors red, passing marks purple, the lower levels orange and yellow.
        ''' </summary>
        Public Shared Function GetColorByErrorTypeLevle(ByVal level As CptErrorLevel) As System.Drawing.Color
            Select Case level
                Case CptErrorLevel.TempShow
                    Return System.Drawing.Color.Purple
                Case CptErrorLevel.Second
                    Return System.Drawing.Color.Orange
                Case CptErrorLevel.Third
                    Return System.Drawing.Color.Yellow
                Case Else
                    Return System.Drawing.Color.Red
            End Select
        End Function

        Private Shared Function GetLevel(ByVal type As CptErrorType) As CptErrorLevel
            If m_DbM Is Nothing OrElse m_DbM.ProjectDefaultDb Is Nothing Then Return CptErrorLevel.First
            Return m_DbM.ProjectDefaultDb.DefaultErrorType.GetRecod(type).ErrorLevel
        End Function

        ''' <summary>
        ''' Marks exactly these errors on the entity (each once), in place of those it had.
        ''' </summary>
        Public Shared Sub SetError(ByVal ent As MxDrawEntity, ByVal errors As IEnumerable(Of CptErrorType))
            SetErrors(ent, errors.Distinct().ToList())
        End Sub

        Private Shared Sub SetErrors(ByVal ent As MxDrawEntity, ByVal list As List(Of CptErrorType))
            Dim cus = TryCast(ent, MxDrawCustomEntity)
            If cus Is Nothing Then Return
            cus.SetString(ErrorKey, String.Join(",", list.Select(Function(t) CInt(t).ToString())))
        End Sub
    End Class
End Namespace
