' Models one storey of a building: its number, name, height, base elevation, first-floor and
' inter-floor flags, and four level strings for poles, walls, beams and boards. The constructor is
' private, so instances come only from the shared Create methods. Those methods write the backing
' fields directly, which skips the setter checks, rounding and events. After creation, the Height
' and Level setters round to three decimals and raise Friend events, so same-assembly code can
' react, and for Height, veto. NumDisplay, FullName, FloorId and TopLevel are recomputed from the
' current fields on every read.
Imports BelneVia
Imports System.Text.RegularExpressions

Public Class FloorLevel

    Private _num As Integer
    ''' <summary>
    ''' 楼层序号
    ''' 从最底下的楼层依此排序
    ''' </summary>
    ''' <returns></returns>
    Public Property Num As Integer
        Get
            Return _num
        End Get
        Set(ByVal value As Integer)
            _num = value
            ' Only inter floors keep ParentNum equal to Num; for ordinary floors ParentNum is left
            ' as it was.
            If _IsInterFloor Then
                _ParentNum = _num
            End If
        End Set
    End Property

    Public ReadOnly Property NumDisplay As String
        Get
            If Not IsInterFloor Then
                Return CStr(Num)
            Else
                ' For example, Num 2 with InterFloorNum 1 displays as "2-1".
                Return CStr(Num) & "-" & CStr(InterFloorNum)
            End If
        End Get
    End Property


    Public ReadOnly Property FullName As String
        Get
            ' For example, Name "F1", Level 0 and TopLevel 3 give "F1(0~3)".
            Return Name & "(" & CStr(Level) & "~" & CStr(TopLevel) & ")"
        End Get
    End Property


    Public ReadOnly Property FloorId As Integer
        Get
            If Not IsInterFloor Then
                Return Num
            Else
                ' The id is built as text and parsed: Num 2 and InterFloorNum 1 give "20001",
                ' which is 20001. A concatenation beyond the Integer range makes CInt throw.
                Dim interIdStr = CStr(Num) & "000" & CStr(InterFloorNum)
                Return CInt(interIdStr)
            End If
        End Get
    End Property


    Private _name As String
    ''' <summary>
    ''' 楼层名称,显示到Revit
    ''' </summary>
    ''' <returns></returns>
    Public Property Name As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            ' On rejected input a message box is shown and the previous name is kept.
            If RegexClass.IsCantainsRvtUserlessChar(value) Then
                MsgBox("存在无效字符！请重新输入。", MsgBoxStyle.OkOnly, "提示")
                Return
            End If
            ' Only a single leading M or H is removed, so "M3F" is stored as "3F" and "MH3" as
            ' "H3".
            If Regex.IsMatch(value, "(^[MH])") Then
                _name = Regex.Replace(value, "(^[MH])", "")
            Else
                _name = value
            End If
        End Set
    End Property

    Private _height As Double
    ''' <summary>
    ''' 高度
    ''' </summary>
    ''' <returns></returns>
    Public Property Height As Double
        Get
            Return _height
        End Get
        Set(ByVal value As Double)
            ' A negative value is refused with a message. Zero falls back to 3000 without rounding
            ' or raising the change event.
            If (value < 0) Then
                MsgBox("高度不能小于0！请重新输入。", MsgBoxStyle.OkOnly, "提示")
                Return
            End If
            If (value = 0) Then
                _height = 3000
                Return
            End If

            ' Rounding happens before the comparison, so values that differ only beyond the third
            ' decimal count as unchanged and raise no event.
            value = Math.Round(value, 3)
            If value = _height Then
                Return
            End If

            ' isCancle is passed ByRef, and any handler may set it to True to keep the old height.
            ' With no handler it stays False and the new value is stored.
            Dim isCancle As Boolean
            RaiseEvent FloorLevel_HeightValueChanged(Me, value, isCancle)
            If isCancle Then
                Return
            End If
            _height = value
        End Set
    End Property

    Private _level As Double
    ''' <summary>
    ''' 高程
    ''' </summary>
    ''' <returns></returns>
    Public Property Level As Double
        Get
            Return _level
        End Get
        Set(ByVal value As Double)
            value = Math.Round(value, 3)
            If value = _level Then
                Return
            End If

            ' The old value is captured first because the event fires after the field is updated.
            ' Handlers read the new value from sender.Level.
            Dim oldValue = _level

            _level = value

            ' Unlike Height, a level change cannot be cancelled; the event only reports it.
            RaiseEvent FloorLevel_LevelValueChanged(Me, oldValue)
        End Set
    End Property


    Public ReadOnly Property TopLevel As Double
        Get
            ' Height is divided by 1000 before adding, so Level 3.5 with Height 3000 gives 6.5.
            Dim result = Level + Height / 1000
            Return Math.Round(result, 3)
        End Get
    End Property

    Private _IsFirstFloor As Boolean
    ''' <summary>
    ''' 是否首层
    ''' </summary>
    ''' <returns></returns>
    Public Property IsFirstFloor As Boolean
        Get
            Return _IsFirstFloor
        End Get
        Set(ByVal value As Boolean)
            _IsFirstFloor = value
        End Set
    End Property

    Private _IsInterFloor As Boolean
    ''' <summary>
    ''' 是否为夹层
    ''' </summary>
    ''' <returns></returns>
    Public Property IsInterFloor As Boolean
        Get
            Return _IsInterFloor
        End Get
        Set(ByVal value As Boolean)
            _IsInterFloor = value
        End Set
    End Property

    Private _InterFloorNum As Integer
    ''' <summary>
    ''' 夹层楼层号
    ''' </summary>
    ''' <returns></returns>
    Public Property InterFloorNum As Integer
        Get
            Return _InterFloorNum
        End Get
        Set(ByVal value As Integer)
            _InterFloorNum = value
        End Set
    End Property

    Private _ParentNum As Integer
    ''' <summary>
    ''' 所属楼层
    ''' </summary>
    ''' <returns></returns>
    Public Property ParentNum As Integer
        Get
            Return _ParentNum
        End Get
        Set(ByVal value As Integer)
            _ParentNum = value
        End Set
    End Property

    ''' <summary>
    ''' Inter floors get a bottom name built from Level or a top name built from TopLevel, chosen by
    ''' the flag. Other floors use "F" &amp; Name as the format pattern with Level as argument, then
    ''' strip characters through RegexClass.ReplaceRvtUserlessChar. Name "1" yields "F1".
    ''' </summary>
    Public Function GetRevitName(ByVal isBottomInterLevle As Boolean) As String
        If IsInterFloor Then
            If isBottomInterLevle Then
                Return String.Format("Inter_Floor_{0}_Bottom_{1}", Level, Name)
            Else
                Return String.Format("Inter_Floor_{0}_Top_{1}", TopLevel, Name)
            End If
        End If
        Dim result = String.Format("F" & Name, Level)
        result = RegexClass.ReplaceRvtUserlessChar(result, "")
        Return result
    End Function

    Private _PoleLevel As String = Setting.EmptyLevel
    Public Property PoleLevel As String
        Get
            Return _PoleLevel
        End Get
        Set(ByVal value As String)
            ' The From pattern is tried before the To pattern, and only the matched substring is
            ' stored. Input matching neither is ignored, leaving the previous value, which starts
            ' as Setting.EmptyLevel.
            If Regex.IsMatch(value, RegexClass.LevelFromMatchReg) Then
                value = Regex.Match(value, RegexClass.LevelFromMatchReg).Value
            ElseIf Regex.IsMatch(value, RegexClass.LevelToMatchReg) Then
                value = Regex.Match(value, RegexClass.LevelToMatchReg).Value
            Else
                Return
            End If
            _PoleLevel = value
        End Set
    End Property

    Private _WallLevel As String = Setting.EmptyLevel
    Public Property WallLevel As String
        Get
            Return _WallLevel
        End Get
        Set(ByVal value As String)
            ' Same From-then-To extraction as PoleLevel.
            If Regex.IsMatch(value, RegexClass.LevelFromMatchReg) Then
                value = Regex.Match(value, RegexClass.LevelFromMatchReg).Value
            ElseIf Regex.IsMatch(value, RegexClass.LevelToMatchReg) Then
                value = Regex.Match(value, RegexClass.LevelToMatchReg).Value
            Else
                Return
            End If
            _WallLevel = value
        End Set
    End Property

    Private _BeamLevel As String = Setting.EmptyLevel
    Public Property BeamLevel As String
        Get
            Return _BeamLevel
        End Get
        Set(ByVal value As String)
            ' Same From-then-To extraction as PoleLevel.
            If Regex.IsMatch(value, RegexClass.LevelFromMatchReg) Then
                value = Regex.Match(value, RegexClass.LevelFromMatchReg).Value
            ElseIf Regex.IsMatch(value, RegexClass.LevelToMatchReg) Then
                value = Regex.Match(value, RegexClass.LevelToMatchReg).Value
            Else
                Return
            End If
            _BeamLevel = value
        End Set
    End Property

    Private _BoardLevel As String = Setting.EmptyLevel
    Public Property BoardLevel As String
        Get
            Return _BoardLevel
        End Get
        Set(ByVal value As String)
            ' Same From-then-To extraction as PoleLevel.
            If Regex.IsMatch(value, RegexClass.LevelFromMatchReg) Then
                value = Regex.Match(value, RegexClass.LevelFromMatchReg).Value
            ElseIf Regex.IsMatch(value, RegexClass.LevelToMatchReg) Then
                value = Regex.Match(value, RegexClass.LevelToMatchReg).Value
            Else
                Return
            End If
            _BoardLevel = value
        End Set
    End Property

    Public Property NextElementId As Integer

    Public Property ElementId As Integer


    ''' <summary>
    ''' Writes fields directly, so a zero height stays zero and Level is not rounded; Height is made
    ''' non-negative with Math.Abs. A name that trims to an integer gets an "F" prefix, so " 3 "
    ''' becomes "F3". The Name setter's M/H stripping is not applied.
    ''' </summary>
    Public Shared Function CreateFloorLevel(ByVal num As Integer, ByVal name As String, ByVal height As Double, ByVal level As Double, ByVal isFirstFloor As Boolean) As FloorLevel
        Dim FloorLevel As New FloorLevel
        FloorLevel._num = num
        name = RegexClass.ReplaceRvtUserlessChar(name, "")
        Dim int As Integer = 0
        If Integer.TryParse(name.Trim, int) Then
            name = "F" & name.Trim
        End If
        FloorLevel._name = name
        FloorLevel._height = Math.Abs(height)
        FloorLevel._level = level
        FloorLevel._IsFirstFloor = isFirstFloor
        Return FloorLevel
    End Function

    ''' <summary>
    ''' The name is always "F" plus the number, and IsFirstFloor keeps its default of False.
    ''' </summary>
    Public Shared Function CreateFloorLevel(ByVal num As Integer, ByVal height As Double, ByVal level As Double) As FloorLevel
        Dim FloorLevel As New FloorLevel
        FloorLevel._num = num
        FloorLevel._name = "F" & CStr(num)
        FloorLevel._height = Math.Abs(height)
        FloorLevel._level = level
        Return FloorLevel
    End Function


    ''' <summary>
    ''' An inter floor shares its parent's Num, ParentNum and base Level, with a fixed height of
    ''' 1000 and a name such as "夹层2-1". Its four level strings stay at Setting.EmptyLevel rather
    ''' than copying the parent.
    ''' </summary>
    Public Shared Function CreateInterFloorLevel(ByVal parentFloor As FloorLevel, ByVal interFloorNum As Integer) As FloorLevel
        Dim FloorLevel As New FloorLevel
        FloorLevel._num = parentFloor.Num
        FloorLevel._name = "夹层" & parentFloor.Num.ToString & "-" & interFloorNum.ToString
        FloorLevel._height = 1000
        FloorLevel._level = parentFloor.Level
        FloorLevel._ParentNum = parentFloor.Num
        FloorLevel._IsInterFloor = True
        FloorLevel._InterFloorNum = interFloorNum
        Return FloorLevel
    End Function

    ''' <summary>
    ''' interFloorStr must have at least three comma-separated fields: an integer passed through
    ''' RegexClass.GetFloorNum, a name, and an integer height. Fewer fields throw
    ''' IndexOutOfRangeException, and non-integer fields throw FormatException.
    ''' </summary>
    Public Shared Function CreateInterFloorLevel(ByVal parentFloor As FloorLevel, ByVal interFloorStr As String, ByVal level As Double) As FloorLevel
        Dim FloorLevel As New FloorLevel
        Dim strs = interFloorStr.Split(","c)
        FloorLevel._num = parentFloor.Num
        FloorLevel._InterFloorNum = RegexClass.GetFloorNum(Integer.Parse(strs(0)))
        ' The name goes through the Name setter, so invalid characters trigger its message box and
        ' a leading M or H is removed.
        FloorLevel.Name = strs(1)
        FloorLevel._height = Math.Abs(Integer.Parse(strs(2)))
        FloorLevel._level = level
        FloorLevel._ParentNum = parentFloor.Num
        FloorLevel._IsInterFloor = True
        ' Unlike the other inter-floor factory, this one inherits the parent's four level strings.
        FloorLevel._PoleLevel = parentFloor.PoleLevel
        FloorLevel._BeamLevel = parentFloor.BeamLevel
        FloorLevel._WallLevel = parentFloor.WallLevel
        FloorLevel._BoardLevel = parentFloor.BoardLevel
        Return FloorLevel
    End Function

    ''' <summary>
    ''' Declared Friend, so only code in the same assembly can attach handlers. isCancle is ByRef so
    ''' a handler's decision reaches the Height setter.
    ''' </summary>
    Friend Event FloorLevel_HeightValueChanged(ByVal sender As FloorLevel, ByVal newValue As Double, ByRef isCancle As Boolean)
    Friend Event FloorLevel_LevelValueChanged(ByVal sender As FloorLevel, ByVal oldValue As Double)

    ''' <summary>
    ''' Private, so every instance is built through the shared Create methods.
    ''' </summary>
    Private Sub New()

    End Sub

End Class
