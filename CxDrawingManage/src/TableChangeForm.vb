''' <summary>
''' Shared arrays pair column names with display headers for three table layouts, matched by index;
''' the form class has no members.
''' </summary>
Public Class TableChangeForm

End Class
Public Class GJPoleHeadColumn
    ''' <summary>
    ''' Eight names, matched by position to the eight headers below, so adding or reordering a
    ''' column means editing both arrays together.
    ''' </summary>
    Public Shared RegularColumnValues() As String = {"GJ_ZUMBH", "ZQLX", "GJ_MC", "MCHDM", "GJ_JZX",
                                                     "GJ_FZD", "GJ_ZJ", "P_DESCRIBE"}

    Public Shared ColumnHeaders() As String = {"组段编号", "杆塔型式", "杆号", "杆塔代码", "经纬度或距离", "方位度", "排位", "备注"}
End Class
Public Class GJDLCTHeadColumn
    Public Shared RegularColumnValues() As String = {"GJ_ZUMBH", "GJ_UPBH", "GJ_MC", "UP_OR_DOWMLINE",
                                                     "PLUNE_SL"}
    Public Shared ColumnHeaders() As String = {"组段编号", "上一杆号", "本杆杆号", "走向(上线/下线)", "接线数量"}
End Class
Public Class GJGiderHeadColumn
    ''' <summary>
    ''' Seven names and seven headers, so index 0 pairs SL_GUID with the first header.
    ''' </summary>
    Public Shared RegularColumnValues() As String = {"SL_GUID", "SL_ZUMBH", "GJ_MC", "CONDUCTOR_TYPE",
                                                     "CONDUCTOR_SPECIFICATIONS", "PHASE_COUNT",  "ALLOCATION_BR"}
    Public Shared ColumnHeaders() As String = {"序号", "组段编号", "本杆杆号", "导线型号", "导线规格", "相",
                                               "排位分配"}
End Class
