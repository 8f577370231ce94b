' Describes one region of a drawing as a set of floors, component types and CAD layers, and
' derives a display name, a lowest floor and region-wide show and lock switches from them. Layers
' enter only through AddLayer, which keeps a name list and a record list in step and ignores
' repeated names. Visibility and lock state are read from the first record but written to all of
' them. Floor text is resolved through the project's FloorManager, and the nested comparer orders
' FloorLevel objects so GetMinFloor can take the first one after sorting.
Imports RaldaZa.MxBase.MxGraphic
Imports FenreNexCommon

Public Class DrawingRegion
    Public Property Id As Long
    Public Property Name As String

    ''' <summary>
    ''' Builds "floors_types_Name", replaces characters through ReplaceRvtUserlessChar and trims the
    ''' result. Floors and Types must both be set, because each is enumerated without a null check.
    ''' With no floors the floor part is empty, e.g. "_A_Name" before replacement.
    ''' </summary>
    Public ReadOnly Property DwgToRevitName As String
        Get
            Dim resFloor As String = ""

            ' A single floor is shown as its raw number when GetFloorNum reports -1 in its second
            ' output, otherwise as the NumDisplay of its FloorLevel.
            If Floors.Count = 1 Then
                Dim f1 = 0
                Dim f2 = 0
                RegexClass.GetFloorNum(Floors(0), f1, f2)
                If f2 = -1 Then
                    resFloor = Floors(0)
                Else
                    '参照标准坐标单层布局
                    Dim l = PubModule.m_DbM.FloorManager.GetFloorLevelByFloorId(Floors(0))
                    resFloor = l.NumDisplay
                End If
            Else
                ' Only floors whose second GetFloorNum output is -1 take part in the run check; if
                ' the check fails, every floor is still listed.
                Dim lstNumber As New List(Of Integer)
                For Each i In Floors
                    Dim f1 = 0
                    Dim f2 = 0
                    RegexClass.GetFloorNum(i, f1, f2)
                    If f2 = -1 Then
                        lstNumber.Add(i)
                    End If
                Next
                If lstNumber.Count > 1 Then
                    Dim lianxu = True
                    For i = 0 To lstNumber.Count - 2
                        Dim a = lstNumber(i)
                        Dim b = lstNumber(i + 1)
                        ' Numbering skips zero, so -1 must be followed directly by 1: for example
                        ' -1, 1, 2 counts as an unbroken run.
                        If a = -1 Then
                            If Not (b = a + 2) Then
                                lianxu = False
                                Exit For
                            End If
                        Else
                            If Not (b = a + 1) Then
                                lianxu = False
                                Exit For
                            End If
                        End If
                    Next
                    If lianxu Then
                        ' Only the ends of the run are shown, e.g. floors 3, 4, 5 give "3层-5层".
                        resFloor = lstNumber(0) & "层-" & lstNumber(lstNumber.Count - 1) & "层"
                    Else
                        For Each i In Floors
                            Dim l = PubModule.m_DbM.FloorManager.GetFloorLevelByFloorId(i)
                            resFloor = resFloor & "、" & l.NumDisplay
                        Next
                        ' Each item was prefixed with the one-character separator, so Mid from
                        ' position 2 drops only the leading one: "、a、b" becomes "a、b".
                        resFloor = Mid(resFloor, 2)
                    End If
                Else
                    ' With at most one qualifying number no range is possible, so all floors are
                    ' listed by NumDisplay.
                    For Each i In Floors
                        Dim l = PubModule.m_DbM.FloorManager.GetFloorLevelByFloorId(i)
                        resFloor = resFloor & "、" & l.NumDisplay
                    Next
                    resFloor = Mid(resFloor, 2)
                End If

            End If
            Dim resType As String = ""
            ' Types are joined the same way, e.g. {A, B} gives "A、B".
            For Each i In Types
                resType = resType & "、" & i
            Next
            resType = Mid(resType, 2)
            Dim resName = resFloor & "_" & resType & "_" & Name
            '替换掉文件名中的非法字符
            resName = RegexClass.ReplaceRvtUserlessChar(resName, "")
            resName = resName.Trim
            Return resName
        End Get
    End Property
    ''' <summary>
    ''' 获取所在的最低楼层
    ''' </summary>
    ''' <returns></returns>
    Public Function GetMinFloor() As FloorLevel
        ' Floor IDs that FloorManager cannot resolve are skipped; Nothing is returned when no
        ' floors are set or none resolve.
        If Floors.Count = 0 Then Return Nothing

        Dim lst As New List(Of FloorLevel)
        For Each i In Floors
            Dim l = PubModule.m_DbM.FloorManager.GetFloorLevelByFloorId(i)
            If l Is Nothing Then

            Else

                lst.Add(l)
            End If

        Next

        If lst.Count = 0 Then Return Nothing

        Dim test = New Test
        ' Ascending sort with Test puts the lowest Level first, with ties broken by display text.
        lst.Sort(test)
        Return lst(0)
    End Function

    ''' <summary>
    ''' Orders FloorLevel by Level, then for equal levels by NumDisplay. Texts matching an optional
    ''' "N层" prefix plus capital letters compare by N, and plain numbers compare numerically. A
    ''' matching text sorts after a plain number of the same value.
    ''' </summary>
    Private Class Test
        Implements IComparer(Of FloorLevel)


        Public Function Compare(x As FloorLevel, y As FloorLevel) As Integer Implements IComparer(Of FloorLevel).Compare
            If x.Level > y.Level Then
                Return 1
            ElseIf x.Level < y.Level Then
                Return -1
            Else
                '名称比较,只针对一种情况:x.Level = y.Level
                Dim mX = Text.RegularExpressions.Regex.Match(x.NumDisplay, "^((?<Number>-?[0-9]+)层)?[A-Z]*$")
                Dim mY = Text.RegularExpressions.Regex.Match(y.NumDisplay, "^((?<Number>-?[0-9]+)层)?[A-Z]*$")
                If Not mX.Success AndAlso Not mY.Success Then
                    '都不符合
                    If IsNumeric(x.NumDisplay) AndAlso IsNumeric(y.NumDisplay) Then
                        If CInt(x.NumDisplay) > CInt(y.NumDisplay) Then
                            Return 1
                        ElseIf CInt(x.NumDisplay) < CInt(y.NumDisplay) Then
                            Return -1
                        Else
                            Return 0
                        End If
                    ElseIf Not IsNumeric(x.NumDisplay) AndAlso IsNumeric(y.NumDisplay) Then
                        Return -1
                    ElseIf IsNumeric(x.NumDisplay) Then
                        Return 1
                    Else
                        Return 0
                    End If
                ElseIf mX.Success AndAlso mY.Success Then
                    '都符合
                    Dim numX As Integer = Val(mX.Groups("Number").Value)
                    Dim numY As Integer = Val(mY.Groups("Number").Value)
                    If numX > numY Then
                        Return 1
                    ElseIf numX < numY Then
                        Return -1
                    Else
                        Dim s1X As Integer = Val(mX.Groups("SuffixNumber").Value)
                        Dim s1Y As Integer = Val(mY.Groups("SuffixNumber").Value)
                        If s1X > s1Y Then
                            Return 1
                        ElseIf s1X < s1Y Then
                            Return -1
                        Else
                            Return 0
                        End If

                    End If

                ElseIf mX.Success Then
                    ' Example: x "3层" against y "3" has equal numbers and still returns 1, so the
                    ' pattern form sorts after the plain number; a non-numeric y always sorts
                    ' first.
                    If IsNumeric(y.NumDisplay) Then
                        '主要是加入PH的情况
                        Dim numX As Integer = Val(mX.Groups("Number").Value)
                        If numX > CInt(y.NumDisplay) Then
                            Return 1
                        ElseIf numX < CInt(y.NumDisplay) Then
                            Return -1
                        Else
                            Return 1
                        End If
                    Else
                        Return 1
                    End If

                Else
                    ' Mirrors the branch above with x and y swapped, so swapping the arguments
                    ' flips the sign of the result.
                    If IsNumeric(x.NumDisplay) Then
                        '主要是加入PH的情况
                        Dim numY As Integer = Val(mY.Groups("Number").Value)
                        If numY > CInt(x.NumDisplay) Then
                            Return -1
                        ElseIf numY < CInt(x.NumDisplay) Then
                            Return 1
                        Else
                            Return -1
                        End If
                    Else
                        Return -1
                    End If

                End If
            End If

        End Function
    End Class
    ''' <summary>
    ''' Reflects only the first added layer record; with no records the region counts as hidden.
    ''' </summary>
    Public ReadOnly Property IsShow As Boolean
        Get
            If ListLayerRec.Count = 0 Then Return False
            Return Not ListLayerRec(0).IsOff
        End Get
    End Property
    ''' <summary>
    ''' 图层是否锁定
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property IsLocked As Boolean
        Get
            If ListLayerRec.Count = 0 Then Return False
            Return Not ListLayerRec(0).IsLocked
        End Get
    End Property
    ''' <summary>
    ''' 设置图层是否可编辑
    ''' </summary>
    ''' <param name="isLocked"></param>
    Public Sub SetLocked(ByVal isLocked As Boolean)
        If ListLayerRec.Count = 0 Then Return

        For Each layer In ListLayerRec
            layer.IsLocked = Not isLocked
        Next

    End Sub
    ''' <summary>
    ''' Turns every record on for True and off for False; IsShow then reads the first one back.
    ''' </summary>
    Public Sub SetVisible(ByVal isv As Boolean)
        If ListLayerRec.Count = 0 Then Return

        For Each layer In ListLayerRec
            layer.IsOff = Not isv
        Next
    End Sub
    Public Property Types As List(Of String)

    ''' <summary>
    ''' Returns a new list when Types contains "土建", otherwise the Types list itself, so changes to
    ''' that result reach Types.
    ''' </summary>
    Public ReadOnly Property GetListType As List(Of String)
        Get
            If Types.Contains("土建") Then
                Dim aa As New List(Of String)
                For Each ty In Types
                    If ty = "土建" Then
                        Dim b As String() = ty.Split("、")
                        aa.AddRange(b)
                    Else
                        aa.Add(ty)
                    End If
                Next
                Return aa
            Else
                Return Types
            End If
        End Get
    End Property

    Public Property Floors As List(Of Integer)
    ''' <summary>
    ''' Holds layer names in the same order as ListLayerRec, so index i in both lists refers to the
    ''' same layer.
    ''' </summary>
    Private pListLayer As New List(Of String)
    Private ListLayerRec As New List(Of MxDrawXLib.MxDrawLayerTableRecord)
    Public ReadOnly Property Layers As List(Of String)
        Get
            Return pListLayer
        End Get
    End Property

    '图层是否有数据
    Public Property HasData As Boolean
    Public Property DwgName As String
    ''' <summary>
    ''' Duplicates are detected by name, so a second record with an already known name is ignored
    ''' even if it is a different object.
    ''' </summary>
    Public Sub AddLayer(ByVal rec As MxDrawXLib.MxDrawLayerTableRecord)
        If pListLayer.Contains(rec.Name) Then Return

        ListLayerRec.Add(rec)
        pListLayer.Add(rec.Name)
    End Sub
    ''' <summary>
    ''' Joins layer names with "{|}", e.g. A and B give "A{|}B"; returns Nothing rather than an
    ''' empty string when no layers were added.
    ''' </summary>
    Public Function ToStr() As String
        Dim res As String = Nothing
        For Each i In pListLayer
            If res Is Nothing Then
                res = i
            Else
                res = res & "{|}" & i
            End If

        Next
        Return res
    End Function
End Class
