Imports System.IO
Imports System.Xml.Serialization

Namespace DB

    ''' <summary>
    ''' The project defaults file (ProjectDefault.pre, copied from the program's
    ''' DefaultProjectDefault.pre): the build parameters by BuildParameter code, the recognition
    ''' keyword rules per component type and the level of each error type. Version tells a newer
    ''' template from an older copy.
    ''' </summary>
    <XmlRoot("ProjectDefault")>
    Public Class ProjectDefaultDb

        <XmlAttribute("Version")>
        Public Property Version As Integer

        <XmlArray("Parameters"), XmlArrayItem("Parameter")>
        Public Property Parameters As New List(Of DefaultParameter)

        <XmlElement("DefaultRecoRule")>
        Public Property DefaultRecoRule As New DefaultRecoRule

        <XmlElement("DefaultErrorType")>
        Public Property DefaultErrorType As New DefaultErrorType

        Private mPath As String

        ''' <summary>
        ''' The parameter with this code. A code the file lacks gets an empty parameter, added to
        ''' the list so that a value set on it is kept and saved.
        ''' </summary>
        Public Function Parameter(ByVal key As BuildParameter) As DefaultParameter
            For Each p In Parameters
                If p.Id = CInt(key) Then Return p
            Next
            Dim np As New DefaultParameter With {.Id = CInt(key), .Name = key.ToString(), .Value = ""}
            np.Owner = Me
            Parameters.Add(np)
            Return np
        End Function

        ''' <summary>
        ''' Points the object at the file it is saved to.
        ''' </summary>
        Public Sub SetPath(ByVal path As String)
            mPath = path
        End Sub

        Public Sub Save()
            Using writer As New StreamWriter(mPath)
                Dim ns As New XmlSerializerNamespaces()
                ns.Add("", "")
                Dim xs As New XmlSerializer(GetType(ProjectDefaultDb))
                xs.Serialize(writer, Me, ns)
            End Using
        End Sub

        ''' <summary>
        ''' Reads the file; Nothing when it does not exist.
        ''' </summary>
        Public Shared Function DeSerialize(ByVal path As String) As ProjectDefaultDb
            If Not File.Exists(path) Then Return Nothing
            Dim db As ProjectDefaultDb
            Using reader As New StreamReader(path)
                Dim xs As New XmlSerializer(GetType(ProjectDefaultDb))
                db = CType(xs.Deserialize(reader), ProjectDefaultDb)
            End Using
            db.mPath = path
            For Each p In db.Parameters
                p.Owner = db
            Next
            For Each r In db.DefaultRecoRule.Rules
                For Each k In r.Keywords
                    k.Owner = db
                Next
            Next
            Return db
        End Function
    End Class

    ''' <summary>
    ''' One build parameter: its code, name and value as text. Value2 holds what the user added to a
    ''' keyword list beside the shipped Value.
    ''' </summary>
    Public Class DefaultParameter
        <XmlAttribute("Id")>
        Public Property Id As Integer
        <XmlAttribute("Name")>
        Public Property Name As String
        <XmlAttribute("Value")>
        Public Property Value As String = ""
        <XmlAttribute("Value2")>
        Public Property Value2 As String = ""

        <XmlIgnore>
        Friend Owner As ProjectDefaultDb

        Public Function GetValue() As String
            Return Value
        End Function

        Public Sub SetValue(ByVal v As Object)
            If v Is Nothing Then
                Value = ""
            Else
                Value = CStr(v)
            End If
        End Sub

        Public Function AsString() As String
            Return Value
        End Function

        Public Function AsDouble() As Double
            Dim d As Double
            If Double.TryParse(Value, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then Return d
            Return 0
        End Function

        Public Function AsInteger() As Integer
            Return CInt(Math.Round(AsDouble()))
        End Function

        ''' <summary>
        ''' "True"/"False" in any case, or a number (not 0 is True); anything else is False.
        ''' </summary>
        Public Function AsBoolean() As Boolean
            Dim b As Boolean
            If Boolean.TryParse(Value, b) Then Return b
            Return AsDouble() <> 0
        End Function

        ''' <summary>
        ''' The keyword list: Value, joined by a comma with Value2 when isGetValue2 and Value2 holds
        ''' something.
        ''' </summary>
        Public Function GetMergeValue(ByVal isGetValue2 As Boolean) As String
            Dim v1 = If(Value, "").Trim(","c)
            Dim v2 = If(Value2, "").Trim(","c)
            If Not isGetValue2 OrElse v2 = "" Then Return v1
            If v1 = "" Then Return v2
            Return v1 & "," & v2
        End Function
    End Class

    ''' <summary>
    ''' The recognition keyword rules, one per component type.
    ''' </summary>
    Public Class DefaultRecoRule
        <XmlElement("Rule")>
        Public Property Rules As New List(Of RecoRuleItem)

        ''' <summary>
        ''' The keyword parameters of one component type, in file order; defaultTable gets the type
        ''' given to a label that none of them matches. An unknown type gives an empty list.
        ''' </summary>
        Public Function GetKeywordParameters(ByVal cptType As String, ByRef defaultTable As String) As List(Of KeywordParameter)
            For Each r In Rules
                If r.Type = cptType Then
                    defaultTable = r.DefaultTable
                    Return r.Keywords
                End If
            Next
            Return New List(Of KeywordParameter)
        End Function
    End Class

    Public Class RecoRuleItem
        <XmlAttribute("Type")>
        Public Property Type As String
        <XmlAttribute("DefaultTable")>
        Public Property DefaultTable As String = ""
        <XmlElement("Keyword")>
        Public Property Keywords As New List(Of KeywordParameter)
    End Class

    ''' <summary>
    ''' A keyword entry of a rule: the code of the build parameter that holds its keywords.
    ''' </summary>
    Public Class KeywordParameter
        <XmlAttribute("Id")>
        Public Property Id As Integer

        <XmlIgnore>
        Friend Owner As ProjectDefaultDb

        <XmlIgnore>
        Public ReadOnly Property Parameter As DefaultParameter
            Get
                Return Owner.Parameter(CType(Id, BuildParameter))
            End Get
        End Property

        Public Function GetMergeValue(ByVal isGetValue2 As Boolean) As String
            Return Parameter.GetMergeValue(isGetValue2)
        End Function
    End Class

    ''' <summary>
    ''' The level of each component error type.
    ''' </summary>
    Public Class DefaultErrorType
        <XmlElement("ErrorType")>
        Public Property Items As New List(Of ErrorTypeRecord)

        ''' <summary>
        ''' The record of an error type; a type the file lacks counts at the first level.
        ''' </summary>
        Public Function GetRecod(ByVal err As CptErrorType) As ErrorTypeRecord
            For Each it In Items
                If it.ErrorType = err Then Return it
            Next
            Return New ErrorTypeRecord With {.ErrorType = err, .ErrorLevel = CptErrorLevel.First}
        End Function
    End Class

    Public Class ErrorTypeRecord
        <XmlAttribute("Type")>
        Public Property ErrorType As CptErrorType
        <XmlAttribute("Level")>
        Public Property ErrorLevel As CptErrorLevel
    End Class

End Namespace
