''' <summary>Fixed names InitClass uses for the files beside the program.</summary>
Public Class CADParam
    Public Const PathSplit As String = "\"
    ''' <summary>Area configuration, lines of key：value (full-width colon), relative to the program folder.</summary>
    Public Const AreaConfigFile As String = "Sys\AreaConfig.ini"
End Class

''' <summary>Keys of the area configuration file.</summary>
Public Class IniName
    Public Const ITMS_AREACODE As String = "ITMS_AREACODE"
End Class
