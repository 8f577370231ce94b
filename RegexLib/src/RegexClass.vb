Imports System.Text.RegularExpressions
Imports System.Xml

''' <summary>
''' Rebar-label rules kept in the rule file (RuleFileName, in PubModule.sysPath). Each &lt;Verify&gt;
''' element holds a Name (a check key such as "WG", or a rebar type such as "箍筋"), a Value (the
''' pattern) and an Explain (the message shown when a label breaks the pattern).
''' </summary>
Public Class RegexClass
    Public Const RuleFileName As String = "RegexLibRules.xml"

    Private Shared ruleDoc As XmlDocument
    Private Shared ruleDocPath As String

    ''' <summary>
    ''' The rule file of the current sysPath, read once per path.
    ''' </summary>
    Friend Shared Function Rules() As XmlDocument
        Dim file As String = IO.Path.Combine(PubModule.sysPath, RuleFileName)
        If ruleDoc Is Nothing OrElse ruleDocPath <> file Then
            Dim doc As New XmlDocument()
            doc.Load(file)
            ruleDoc = doc
            ruleDocPath = file
        End If
        Return ruleDoc
    End Function

    Private Shared Function RulesNamed(name As String) As List(Of XmlElement)
        Dim found As New List(Of XmlElement)
        For Each el As XmlElement In Rules().DocumentElement.GetElementsByTagName("Verify")
            If el.GetAttribute("Name") = name Then found.Add(el)
        Next
        Return found
    End Function

    ''' <summary>
    ''' The rule element of a rebar type (attributes Value and Explain), or Nothing when the file
    ''' has none.
    ''' </summary>
    Public Shared Function GeVerifyValue(typeName As String) As XmlElement
        Return RulesNamed(typeName).FirstOrDefault()
    End Function

    ''' <summary>
    ''' The whole label must match every rule of the key. The Explain of each broken rule is added
    ''' to msg, joined by "&amp;". A key without rules accepts any label.
    ''' </summary>
    Public Shared Function Verify(key As String, value As String, ByRef msg As String) As Boolean
        Return Check(key, value, msg, True)
    End Function

    ''' <summary>
    ''' Like Verify, but a rule is kept when its pattern is found anywhere in the label.
    ''' </summary>
    Public Shared Function VerifyOrdinary(key As String, value As String, ByRef msg As String) As Boolean
        Return Check(key, value, msg, False)
    End Function

    Private Shared Function Check(key As String, value As String, ByRef msg As String, whole As Boolean) As Boolean
        Dim ok As Boolean = True
        For Each rule In RulesNamed(key)
            Dim pattern As String = rule.GetAttribute("Value")
            If whole Then pattern = "^(?:" & pattern & ")$"
            If Not Regex.IsMatch(value, pattern) Then
                msg = If(String.IsNullOrEmpty(msg), "", msg & "&") & rule.GetAttribute("Explain")
                ok = False
            End If
        Next
        Return ok
    End Function

    ''' <summary>
    ''' One MainSteelModel per non-empty "+" term, in a 1-based Collection: Grade is the leading bar
    ''' count (1 when the term starts without one), Level the bar text after the count and Zone the
    ''' count inside the brackets. "6N2(3)" gives Grade 6, Level "N2", Zone "3".
    ''' </summary>
    Public Shared Function GetRebarParam(terms As String()) As Collection
        Dim list As New Collection()
        For Each term In terms
            If String.IsNullOrWhiteSpace(term) Then Continue For
            Dim m As Match = Regex.Match(term.Trim(), "^(\d*)([^(]*)(?:\((.*)\))?")
            Dim model As New MainSteelModel()
            model.Grade = If(m.Groups(1).Value = "", 1, CInt(m.Groups(1).Value))
            model.Level = m.Groups(2).Value
            model.Zone = m.Groups(3).Value
            list.Add(model)
        Next
        Return list
    End Function
End Class

''' <summary>
''' Default values kept in the rule file.
''' </summary>
Public Class GetLibRegex
    ''' <summary>
    ''' The concrete strength grade a new project starts with (element ConcreteStrengthGrade).
    ''' </summary>
    Public Shared Function GetConcreteStrengthGrade() As String
        Dim el = CType(RegexClass.Rules().DocumentElement.SelectSingleNode("ConcreteStrengthGrade"), XmlElement)
        Return If(el Is Nothing, "", el.GetAttribute("Value"))
    End Function
End Class
