' Builds flat lists of NodeBindEx entries from an IList, one per item, carrying its ToString text
' and a number counted from 2. Two builders first add an entry numbered 1, with -1 as its second
' argument, and give each item 1 as its second argument; the third gives every item -1.
Imports DevExpress.XtraTreeList
Imports DevExpress.Utils
Imports DevExpress.XtraTreeList.Nodes

Public Class TreeListExUtil

    Public Shared Function InitTreeList(ByVal firstName As String, ByVal args As Global.System.Collections.IList) As Global.System.Collections.IList
        Dim datas As List(Of NodeBindEx) = New List(Of NodeBindEx)
        datas.Add(New NodeBindEx(1, -1, firstName))
        ' With empty args only the entry numbered 1 is returned.
        For i As Integer = 0 To args.Count - 1
            ' For three items the numbers are 2, 3 and 4, so none repeats the 1 given to the first
            ' entry.
            datas.Add(New NodeBindEx(i + 2, 1, args(i).ToString))
        Next
        Return datas
    End Function

    Public Shared Function GetTreeListBindData(ByVal args As Global.System.Collections.IList) As Global.System.Collections.IList
        Dim datas As List(Of NodeBindEx) = New List(Of NodeBindEx)
        datas.Add(New NodeBindEx(1, -1, "共用机型"))
        For i As Integer = 0 To args.Count - 1
            datas.Add(New NodeBindEx(i + 2, 1, args(i).ToString))
        Next
        Return datas
    End Function

    Public Shared Function GetTreeListBindDataBy1(ByVal args As Global.System.Collections.IList) As Global.System.Collections.IList
        Dim datas As List(Of NodeBindEx) = New List(Of NodeBindEx)
        For i As Integer = 0 To args.Count - 1
            ' Numbering still starts at 2 even though no entry numbered 1 is added.
            datas.Add(New NodeBindEx(i + 2, -1, args(i).ToString))
        Next
        Return datas
    End Function

End Class
