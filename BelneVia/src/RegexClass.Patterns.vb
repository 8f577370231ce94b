Imports System.Text.RegularExpressions

Partial Public Class RegexClass
    ''' <summary>
    ''' Beam code with a span count in brackets, half- or full-width: "KL1(2)", "WKL3 (4)",
    ''' "L2a（1）".
    ''' </summary>
    Private Shared ReadOnly Property GetBeamSpanRegex As String
        Get
            Return "^[A-Za-z]+\d+[A-Za-z]?\s*[(（]\s*\d+\s*[)）]"
        End Get
    End Property

    ''' <summary>
    ''' Beam code whose bracket holds a span with a cantilever mark (A one end, B both ends) or one
    ''' of the marks GetBracketContentByBeam reads (+, -, ~, D): "KL1(2A)", "L3(1B)", "KL2(+)".
    ''' </summary>
    Private Shared ReadOnly Property GetBeamSpanRegex2 As String
        Get
            Return "^[A-Za-z]+\d+[A-Za-z]?\s*[(（]\s*\d*\s*[ABDabd+\-~]\s*\d*\s*[)）]"
        End Get
    End Property

    ''' <summary>
    ''' A size "300x600": 2 to 5 digits, "*", "x" or "X" with optional spaces, 2 to 5 digits (as
    ''' RegexSize).
    ''' </summary>
    Private Shared ReadOnly Property GetSizeRegexStr As String
        Get
            Return "\d{2,5}\s*[*xX]\s*\d{2,5}"
        End Get
    End Property

    ''' <summary>
    ''' The separator between width and height of a size.
    ''' </summary>
    Private Shared ReadOnly Property GetSizeSplitRegexStr As String
        Get
            Return "\s*[*xX]\s*"
        End Get
    End Property

    ''' <summary>
    ''' Any character Windows refuses in a file name.
    ''' </summary>
    Private Shared ReadOnly Property GetFilterFileSavePathChar As String
        Get
            Return "[\\/:*?""<>|]"
        End Get
    End Property

    ''' <summary>
    ''' Any one of RvtUserlessChars.
    ''' </summary>
    Private Shared ReadOnly Property GetFileSavePathChar As String
        Get
            Return "[" & Regex.Escape(RvtUserlessChars).Replace("]", "\]") & "]"
        End Get
    End Property
    ''' <summary>
    ''' A concrete grade written with its letter, "C30", "C35.5": the form a floor's grade is kept in.
    ''' </summary>
    Public Shared ReadOnly Property LevelFromMatchReg As String
        Get
            Return "[Cc]\d{2}(?:\.\d+)?"
        End Get
    End Property

    ''' <summary>
    ''' A concrete grade given by its number alone, "30": taken when no lettered grade is found.
    ''' </summary>
    Public Shared ReadOnly Property LevelToMatchReg As String
        Get
            Return "\d{2}(?:\.\d+)?"
        End Get
    End Property
End Class
