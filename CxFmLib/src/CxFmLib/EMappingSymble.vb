Namespace CxFmLib
    ''' <summary>
    ''' Each member has an explicit number, so reordering members keeps the values they carry
    ''' unchanged.
    ''' </summary>
    Public Enum EMappingSymble
        ''' <summary>
        ''' 不做符号贴图
        ''' </summary>
        MappingSymbleNoMappingGraphy = 0
        ''' <summary>
        ''' 不使用贴图的符号，用的是线，点的
        ''' </summary>
        NoMappingSymbleGraphy = 1
        ''' <summary>
        ''' 使用贴图的符号
        ''' </summary>
        MappingSymbleGraphy = 2
        ''' <summary>
        ''' 新符号，布置window的符号，需要消融
        ''' </summary>
        NewSymble = 3
        ''' <summary>
        ''' 通用的符号
        ''' </summary>
        MappingSymble = 4
    End Enum

End Namespace
