''' <summary>
''' Patterns for the parts of a beam label that are cut off before its name, span and size are read.
''' </summary>
Public NotInheritable Class FMPattern
    ''' <summary>
    ''' 标高段: the elevation written in square brackets, a signed decimal such as "[-0.050]"; the match is
    ''' the text between the brackets (a bracketed whole number such as "[3]" is no elevation).
    ''' </summary>
    Public Const Regex_PatternBiaoGao As String = "(?<=\[)\s*[-+]?\d+\.\d+\s*(?=\])"

    ''' <summary>
    ''' 超长配筋段 and other trailing notes: the mark 超 or a ";" (half- or full-width) where they begin;
    ''' the label is cut at the first such character.
    ''' </summary>
    Public Const Regex_ChaoAndOther As String = "[超;；]"
End Class
