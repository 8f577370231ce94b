' Three classes hold shared string tables, each with the header columns for a table and parallel
' arrays that pair each drawing-type label with a key at the same index.
Imports System.Windows.Forms
Imports CxFmFunctionLibraryDM

Public Class MCDHeadColumn
    ''' <summary>
    ''' These match ColumnHeaders but are a separate array, so changing an element of one leaves the
    ''' other unchanged.
    ''' </summary>
    Public Shared RegularColumnValues As String() = New String() {"序号", "工点", "断面号"}

    Public Shared ColumnHeaders As String() = New String() {"序号", "工点", "断面号"}

    Public Shared ClassTypes As String() = {"埋设图", "放样图", "桩点资料"}
    ''' <summary>
    ''' Keep the same length and order as ClassTypes, because index 0 pairs the first label with
    ''' SectionViewMCD.
    ''' </summary>
    Public Shared ClassTypeKeys As String() = {"SectionViewMCD", "SectionSamplingMCD", "SectionMCD"}


End Class
Public Class PoleHeadColumn
    Public Shared RegularColumnValues As String() = New String() {"序号", "工点"}

    Public Shared ColumnHeaders As String() = New String() {"序号", "工点"}

    Public Shared ClassTypes As String() = {"平曲线图(全沉降)", "平曲线图(联合)", "平曲线图(定断面)"}
    Public Shared ClassTypeKeys As String() = {"ChartLineSettle", "LocatingCurve", "SectionCurve"}

End Class

Public Class GirderHeadColumn
    Public Shared RegularColumnValues As String() = New String() {"序号", "工点"}

    Public Shared ColumnHeaders As String() = New String() {"序号", "工点"}

    Public Shared ClassTypes As String() = {"斜截面配筋布置图", "定位图", "桁架图", "江苏定位图"}
    ''' <summary>
    ''' The four keys line up with the four labels in ClassTypes.
    ''' </summary>
    Public Shared ClassTypeKeys As String() = {"CrossSection", "GirderLocating", "GirderTruss", "ZYJSLoacting"}
End Class
