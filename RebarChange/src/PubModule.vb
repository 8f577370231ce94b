Imports CadLib
Module PubModule
    ''' <summary>
    ''' Module fields are shared program-wide and stay Nothing until assigned.
    ''' </summary>
    Public SysPath As String

    Public ProjectPath As String

    ''' <summary>
    '''CAD Draw对象
    ''' </summary>
    Public CadObj As CadCore



End Module
