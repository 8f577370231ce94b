' Keeps a building's floors, whose numbers skip 0 so floor 1 sits directly above floor -1, and
' keeps their numbers, elevations and generated names consistent as floors are inserted, deleted
' or resized. Inserting and deleting start with SetCurrentFloor, which caches the affected floor
' and its neighbours. They then renumber and shift the floors on one side, and add or remove
' entries through AddToFloorList/RemoveFromFloorList, which also attach or detach the height and
' level change handlers. The highest main floor acts as a roof level that DisPlayFloorList hides;
' DefaultNew and DisPlayFloorList add one above floor 1 when floor 1 is the top. The lookup
' methods translate between floor objects, FloorId lists and display strings, using 0 to mean "not
' found".
Imports System.Text.RegularExpressions
Imports FenreNexCommon

Public Class FloorManager
    ''' <summary>
    ''' Holds main and intermediate floors together. Intermediate floors are matched by Num as well,
    ''' so several entries can share a Num and are told apart by IsInterFloor, ParentNum and
    ''' InterFloorNum.
    ''' </summary>
    Private _floorList As List(Of FloorLevel) '所有层的列表

    Public ReadOnly Property TopFloor As FloorLevel
        Get
            ' Max throws on an empty list. The filter skips intermediate floors that share the top
            ' number, and the result is Nothing if only an intermediate floor has it.
            Dim topLayerNumber As Integer = _floorList.Max(Function(f) f.Num)

            Dim topFloorLevel As FloorLevel = _floorList.FirstOrDefault(Function(f) f.Num = topLayerNumber AndAlso f.IsInterFloor = False)

            Return topFloorLevel
        End Get
    End Property
    Public ReadOnly Property TopSecondFloor As FloorLevel
        Get
            ' Floor 1 has no floor 0 below it, so when floor 1 is the top there is no second
            ' floor. Otherwise the main floor one number lower is returned.
            If TopFloor Is Nothing OrElse TopFloor.Num = 1 Then
                Return Nothing
            Else
                Return GetFloorLevel(TopFloor.Num - 1)
            End If
        End Get
    End Property
    Public ReadOnly Property BottomFloor As FloorLevel
        Get
            ' Takes the lowest Num without excluding intermediate floors, so whichever entry with
            ' that Num comes first in the list is returned.
            Dim bottomLayerNumber As Integer = _floorList.Min(Function(f) f.Num)

            Return _floorList.FirstOrDefault(Function(f) f.Num = bottomLayerNumber)
        End Get
    End Property
    Public ReadOnly Property FloorList As List(Of FloorLevel)
        Get
            Return _floorList
        End Get
    End Property

    ''' <summary>
    ''' The top floor is treated as the roof and left out, along with any intermediate floors
    ''' numbered like it. Reading this property can change the list: when floor 1 is the top, a
    ''' zero-height floor 2 is added first, so floor 1 becomes displayable.
    ''' </summary>
    Public ReadOnly Property DisPlayFloorList As List(Of FloorLevel)
        Get
            '初次加载 ；设置第一层并初始化.
            If TopFloor.Num = 1 Then
                AddFloor(1, 0, 1)
            End If

            Return _floorList.Where(Function(f) f.Num <> TopFloor.Num).ToList
        End Get
    End Property


    ''' <summary>
    ''' Cache filled by SetCurrentFloor. The add, delete, height-change and repair methods read it
    ''' right after setting it, so it only reflects the floor number most recently passed in.
    ''' </summary>
    Private _currentFloor As FloorLevel '当前受到影响的所在层
    Private _upNextFloor As FloorLevel '下一层
    Private _downNextFloor As FloorLevel '上一层

    ''' <summary>
    ''' Starts from a single floor 1 and its roof via DefaultNew.
    ''' </summary>
    Public Sub New()
        _floorList = New List(Of FloorLevel)

        _currentFloor = Nothing
        _upNextFloor = Nothing
        _downNextFloor = Nothing

        DefaultNew()
    End Sub

    ''' <summary>
    ''' The given floors are used only when one has Num 1; otherwise they are ignored and the
    ''' default setup is built. Each accepted floor goes through AddToFloorList so its events are
    ''' handled.
    ''' </summary>
    Public Sub New(floorLists As List(Of FloorLevel))
        _floorList = New List(Of FloorLevel)

        _currentFloor = Nothing
        _upNextFloor = Nothing
        _downNextFloor = Nothing

        If floorLists.Exists(Function(f) f.Num = 1) Then
            For Each floor As FloorLevel In floorLists
                AddToFloorList(floor)
            Next
        Else
            DefaultNew()
        End If
    End Sub

    ''' <summary>
    ''' Floor 1 is created with height 3000 at level 0, then AddFloor(1, 0, 1) puts a zero-height
    ''' floor 2 at level 0 + 3000/1000 = 3 as the roof. Handlers are attached by hand because
    ''' FloorList.Add bypasses AddToFloorList.
    ''' </summary>
    Private Sub DefaultNew()
        '添加第一层
        Dim newFloor As FloorLevel = FloorLevel.CreateFloorLevel(1, "", 3000, 0, True)
        FloorList.Add(newFloor)
        AddHandler newFloor.FloorLevel_HeightValueChanged, AddressOf FloorLevel_HeightValueChanged
        AddHandler newFloor.FloorLevel_LevelValueChanged, AddressOf FloorLevel_LevelValueChanged

        AddFloor(1, 0, 1)
    End Sub

    ''' <summary>
    ''' Inserts sameNum floors of the given height directly above or below the given floor. The
    ''' floors on that side are pushed outward by sameNum in number and by sameNum*height/1000 in
    ''' level. Unlike AddFloor, either direction is allowed from any floor, so numbers that cross 0
    ''' are adjusted to skip it.
    ''' </summary>
    Public Sub AddFloor1(currentFloorLevel As FloorLevel, height As Integer, sameNum As Integer, isUp As Boolean)
        SetCurrentFloor(currentFloorLevel.Num)
        If (_currentFloor Is Nothing) Then Return

        Dim upfloors As List(Of FloorLevel) = Nothing

        Dim sp As Double = height / 1000
        If isUp Then
            upfloors = _floorList.Where(Function(f) f.Num > currentFloorLevel.Num).ToList
            ' With nothing above, no floors move and the top floor itself takes the new height.
            If upfloors.Count = 0 Then TopFloor.Height = height


            For Each floor As FloorLevel In upfloors
                ' Negative floors that would land on 0 or above move one step further so the
                ' shifted numbers skip 0.
                If floor.Num < 0 AndAlso floor.Num >= -sameNum Then
                    ' Example: with sameNum 2, -2 becomes 1 and -1 becomes 2, while -3 becomes -1
                    ' by the normal shift.
                    floor.Num += (sameNum + 1)
                Else
                    floor.Num += sameNum
                End If

                floor.Level += sameNum * sp
                floor.Name = GetChangeName(floor)
            Next

            ' New numbers count up from the current floor. Once a number hits 0 it becomes 1 and
            ' later ones add one more, e.g. current -2 with sameNum 3 gives -1, 1, 2.
            Dim crossedZero As Boolean = False
            For j As Integer = 0 To sameNum - 1
                Dim num As Integer = currentFloorLevel.Num
                If crossedZero Then
                    num += (j + 2)
                Else
                    num += (j + 1)
                End If
                If num = 0 Then
                    crossedZero = True
                    num = 1
                End If
                ' New floor j starts at the current floor's top (Level plus Height/1000) plus j
                ' new heights. Example: current at level 0 with height 3000, new height 3300 and
                ' sameNum 2 gives levels 3 and 6.3.
                Dim levelDouble As Double = _floorList.FirstOrDefault(Function(f) f.Num = currentFloorLevel.Num).Level
                levelDouble += _floorList.FirstOrDefault(Function(f) f.Num = currentFloorLevel.Num).Height / 1000 + (j * sp)

                Dim newFloor As FloorLevel = FloorLevel.CreateFloorLevel(num, height, levelDouble)
                AddToFloorList(newFloor)
            Next
        Else '如果是向下生成的楼层
            ' Downward, every floor numbered below the current one moves down, and positive
            ' numbers within 1..sameNum jump over 0, e.g. sameNum 1 turns 1 into -1.
            upfloors = _floorList.Where(Function(f) f.Num < currentFloorLevel.Num).ToList

            For Each floor As FloorLevel In upfloors
                If floor.Num > 0 AndAlso floor.Num <= sameNum Then
                    floor.Num -= (sameNum + 1)
                Else
                    floor.Num -= sameNum
                End If

                floor.Level -= sameNum * sp
                floor.Name = GetChangeName(floor)
            Next

            ' Mirrors the upward loop: numbers count down from the current floor and 0 becomes -1.
            ' New floor j sits (j+1)*height/1000 below the current floor's level, e.g. current 2
            ' with sameNum 2 gives 1 and -1.
            Dim isQhat As Boolean = False
            For j As Integer = 0 To sameNum - 1

                Dim num As Integer = currentFloorLevel.Num
                If isQhat Then
                    num -= (j + 2)

                Else
                    num -= (j + 1)
                End If
                If num = 0 Then
                    isQhat = True
                    num = -1
                End If

                Dim levelDouble As Double = _floorList.FirstOrDefault(Function(f) f.Num = currentFloorLevel.Num).Level
                levelDouble -= (j + 1) * sp

                Dim floorLevel As FloorLevel = FloorLevel.CreateFloorLevel(num, height, levelDouble)
                AddToFloorList(floorLevel)
            Next

        End If

        ' Every floor is renamed, not only the shifted ones, so new floors with an empty or
        ' generated name get one for their number.
        For Each floor As FloorLevel In _floorList
            floor.Name = GetChangeName(floor)
        Next

    End Sub

    ''' <summary>
    ''' Direction comes from the number alone: floor 1 and above insert upward, negative floors
    ''' insert downward, and 0 matches no floor so the early return ends the call. Numbers never
    ''' cross 0 here, because upward shifts touch only positive floors and downward shifts only
    ''' negative ones.
    ''' </summary>
    Public Sub AddFloor(currentFloorNum As Integer, height As Integer, sameNum As Integer)
        SetCurrentFloor(currentFloorNum)
        If (_currentFloor Is Nothing) Then Return

        Dim isUp As Boolean = (currentFloorNum >= 1)
        Dim upfloors As List(Of FloorLevel) = Nothing

        Dim sp As Double = height / 1000
        If isUp Then
            upfloors = _floorList.Where(Function(f) f.Num > currentFloorNum).ToList

            For Each floor As FloorLevel In upfloors
                floor.Num += sameNum
                floor.Level += sameNum * sp
                floor.Name = GetChangeName(floor)
            Next

            ' New floors take current+1 to current+sameNum, stacked from the current floor's top;
            ' with DefaultNew's values this gives floor 2 at level 3.
            For j As Integer = 0 To sameNum - 1
                Dim num As Integer = currentFloorNum
                Dim levelDouble As Double = _currentFloor.Level
                num += (j + 1)
                levelDouble += _currentFloor.Height / 1000 + (j * sp)

                Dim floorLevel As FloorLevel = FloorLevel.CreateFloorLevel(num, height, levelDouble)
                AddToFloorList(floorLevel)
            Next
        ElseIf Not isUp Then '如果是向下生成的楼层

            ' The current floor is included in the shift, so the new floors take over its number
            ' and those just below it. They hang from the floor above (_upNextFloor, which is
            ' floor 1 when current is -1). Example: current -1, sameNum 2, height 3000, floor 1 at
            ' level 0. Old -1 and -2 become -3 and -4 and drop 6, and new -1 and -2 sit at -3 and
            ' -6.
            upfloors = _floorList.Where(Function(f) f.Num <= currentFloorNum).ToList

            For Each floor As FloorLevel In upfloors
                floor.Num -= sameNum
                floor.Level -= sameNum * sp
                floor.Name = GetChangeName(floor)
            Next

            For j As Integer = 0 To sameNum - 1
                Dim num As Integer = currentFloorNum + 1
                num -= (j + 1)
                Dim levelDouble As Double = _upNextFloor.Level
                levelDouble -= (j + 1) * sp

                Dim floorLevel As FloorLevel = FloorLevel.CreateFloorLevel(num, height, levelDouble)
                AddToFloorList(floorLevel)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Intermediate floors are numbered per parent: the first gets 1 and later ones one more than
    ''' the current maximum, so gaps left by deletions are not reused.
    ''' </summary>
    Public Sub AddInterFloor(currentFloorNum As Integer)
        SetCurrentFloor(currentFloorNum)

        Dim newInterFloor As FloorLevel = Nothing
        Dim interChildFloors As IEnumerable(Of FloorLevel) = _floorList.Where(Function(i) i.ParentNum = currentFloorNum)
        If interChildFloors Is Nothing OrElse interChildFloors.Count = 0 Then
            newInterFloor = FloorLevel.CreateInterFloorLevel(_currentFloor, 1)
        Else
            Dim maxInterFloorNum As Integer = interChildFloors.Max(Function(i) i.InterFloorNum)
            newInterFloor = FloorLevel.CreateInterFloorLevel(_currentFloor, maxInterFloorNum + 1)
        End If
        AddToFloorList(newInterFloor)
    End Sub

    ''' <summary>
    ''' A nonzero currentInterFloorNum removes only that intermediate floor. Otherwise floor 1 is
    ''' never removed. Any other main floor is removed with the intermediate floors whose ParentNum
    ''' equals its number, and the floors on its far side from floor 1 close the gap.
    ''' </summary>
    Public Sub DeleteFloor(currentFloorNum As Integer, Optional currentInterFloorNum As Integer = 0)
        SetCurrentFloor(currentFloorNum)
        If currentInterFloorNum <> 0 Then
            Dim interFloor As FloorLevel = GetFloorLevel(currentFloorNum, currentInterFloorNum)
            RemoveFromFloorList(interFloor)
        Else

            If Not _currentFloor Is Nothing AndAlso Not _currentFloor.Num = 1 Then

                RemoveFromFloorList(_currentFloor)

                Dim interList As List(Of FloorLevel) = _floorList.Where(Function(i) i.ParentNum = currentFloorNum).ToList

                For Each floor As FloorLevel In interList
                    RemoveFromFloorList(floor)
                Next

            End If

            '处理删除后的标高
            Dim upfloors As List(Of FloorLevel) = Nothing

            ' Above floor 1, the upper floors drop one number and the removed floor's height/1000.
            ' For example, deleting floor 3 of height 3000 turns floor 4 at level 9 into floor 3
            ' at level 6. For floor 1 neither branch runs.
            If currentFloorNum > 1 Then
                upfloors = _floorList.Where(Function(f) f.Num > currentFloorNum).ToList
                For Each floor As FloorLevel In upfloors
                    floor.Num -= 1
                    floor.Level -= _currentFloor.Height / 1000
                    floor.Name = GetChangeName(floor)
                Next

            ElseIf currentFloorNum < 1 Then
                ' Below ground, the lower floors rise one number and by the removed height, so -2
                ' becomes -1. No 0 can appear, because only numbers below the removed one change.
                upfloors = _floorList.Where(Function(f) f.Num < currentFloorNum).ToList

                For Each floor As FloorLevel In upfloors
                    floor.Num += 1
                    floor.Level += _currentFloor.Height / 1000
                    floor.Name = GetChangeName(floor)
                Next
            End If
        End If

        For Each floor As FloorLevel In FloorList
            floor.Name = GetChangeName(floor)
        Next

    End Sub

    ''' <summary>
    ''' Neighbour lookups skip 0: above -1 is 1, and below 1 is -1. Each field is Nothing when no
    ''' floor has that number.
    ''' </summary>
    Private Sub SetCurrentFloor(currentFloorNum As Integer)
        _currentFloor = _floorList.FirstOrDefault(Function(f) f.Num = currentFloorNum)
        _upNextFloor = _floorList.FirstOrDefault(Function(f) f.Num = CInt(IIf(currentFloorNum = -1, 1, currentFloorNum + 1)))
        _downNextFloor = _floorList.FirstOrDefault(Function(f) f.Num = CInt(IIf(currentFloorNum = 1, -1, currentFloorNum - 1)))

    End Sub

    ''' <summary>
    ''' Shifts other floors by the height change, divided by 1000 and held as Single. The difference
    ''' uses floor.Height, so it is the real change only while that still holds the old height.
    ''' Above ground, every higher floor moves. Below ground, the floor and all floors under it move
    ''' down instead, keeping its top in place. Example: floor 2 going from 3000 to 3300 raises each
    ''' higher floor by 0.3. A newValue of 0 is ignored, intermediate floors move nothing, and
    ''' isCancle is never set.
    ''' </summary>
    Private Sub FloorLevel_HeightValueChanged(floor As FloorLevel, newValue As Double, ByRef isCancle As Boolean)
        SetCurrentFloor(floor.Num)
        If newValue = 0 Then Return
        If Not floor.IsInterFloor Then
            Dim sp As Single = CSng((newValue - floor.Height) / 1000)
            If floor.Num >= 1 Then

                Dim affectedFloors As List(Of FloorLevel) = _floorList.Where(Function(f) f.Num > floor.Num).ToList

                '选后面的
                For Each f As FloorLevel In affectedFloors
                    f.Level += sp
                    f.Name = GetChangeName(f)
                Next
            Else
                Dim affectedFloors As List(Of FloorLevel) = _floorList.Where(Function(f) f.Num <= floor.Num).ToList

                '选前面的
                For Each f As FloorLevel In affectedFloors
                    f.Level -= sp
                    f.Name = GetChangeName(f)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Re-applies GetChangeName to every floor.
    ''' </summary>
    Public Sub ChangeName()
        For Each floor As FloorLevel In FloorList
            floor.Name = GetChangeName(floor)
        Next
    End Sub

    Private Sub FloorLevel_LevelValueChanged(floor As FloorLevel, oldValue As Double)

    End Sub
    ''' <summary>
    ''' Keeps a name unless it is empty or the negated character class matches, meaning the name
    ''' holds a character outside the class; inside brackets "(", "|", "+", "$" and ")" are literal
    ''' members, not grouping. Generated "第n层" names contain such characters, so they are rebuilt
    ''' from the current Num after every renumbering. Names made only of ASCII letters, digits and
    ''' whitespace survive.
    ''' </summary>
    Private Function GetChangeName(changedFloor As FloorLevel) As String

        Dim newName As String = changedFloor.Name
        Dim regex As New Regex("[^(A-Z|a-z|-|\s+\d+$)+]")
        If String.IsNullOrEmpty(changedFloor.Name) OrElse regex.IsMatch(changedFloor.Name) Then
            newName = "第" + changedFloor.Num.ToString + "层"
        End If
        Return newName
    End Function

    ''' <summary>
    ''' interFloorNum 0 selects the main floor; a positive value selects that intermediate floor
    ''' under the same Num.
    ''' </summary>
    Public Function GetFloorLevel(floorNum As Integer, Optional interFloorNum As Integer = 0) As FloorLevel
        Return _floorList.FirstOrDefault(Function(f) f.Num = floorNum AndAlso f.InterFloorNum = interFloorNum)
    End Function

    ''' <summary>
    ''' Returns the intermediate floors whose parent number is num, or an empty list.
    ''' </summary>
    Public Function GetInterFloorsByNum(num As Integer) As List(Of FloorLevel)

        Dim floors As List(Of FloorLevel) = Nothing
        floors = FloorList.Where(Function(f) f.ParentNum = num).ToList

        Return floors
    End Function

    ''' <summary>
    ''' Both branches read DisPlayFloorList, so the roof is excluded and the call may add a floor 2.
    ''' With getInterFloor, the FloorIds of all displayed entries are returned; otherwise only main
    ''' floor numbers are.
    ''' </summary>
    Public Function GetListFloorNum(Optional getInterFloor As Boolean = False) As List(Of Integer)
        If getInterFloor Then
            Return DisPlayFloorList.Select(Function(f) f.FloorId).ToList
        Else
            Return DisPlayFloorList.Where(Function(f) f.IsInterFloor = False).Select(Function(f) f.Num).ToList
        End If
    End Function

    ''' <summary>
    ''' Maps each displayed main floor's Num to its Level, sorted by number. Add throws if two main
    ''' floors share a Num.
    ''' </summary>
    Public Function GetDicFloor() As SortedDictionary(Of Integer, Double)
        Dim dic As New SortedDictionary(Of Integer, Double)

        Dim items As IEnumerable(Of FloorLevel) = DisPlayFloorList.Where(Function(f) f.IsInterFloor = False)
        For Each item As FloorLevel In items
            dic.Add(item.Num, item.Level)
        Next
        Return dic
    End Function
    ''' <summary>
    ''' Pairs list membership with event subscription. Floors go in and out through these two
    ''' methods, so a removed floor stops driving level changes.
    ''' </summary>
    Private Sub AddToFloorList(floorLevel As FloorLevel)
        _floorList.Add(floorLevel)
        AddHandler floorLevel.FloorLevel_HeightValueChanged, AddressOf FloorLevel_HeightValueChanged
        AddHandler floorLevel.FloorLevel_LevelValueChanged, AddressOf FloorLevel_LevelValueChanged
    End Sub

    Private Sub RemoveFromFloorList(floorLevel As FloorLevel)
        _floorList.Remove(floorLevel)
        RemoveHandler floorLevel.FloorLevel_HeightValueChanged, AddressOf FloorLevel_HeightValueChanged
        RemoveHandler floorLevel.FloorLevel_LevelValueChanged, AddressOf FloorLevel_LevelValueChanged
    End Sub

    ''' <summary>
    ''' Fails on the first rule broken: any empty name, then any name used by more than one entry,
    ''' intermediate floors included. errMsg receives the message, which names the duplicate in the
    ''' second case.
    ''' </summary>
    Public Function CheckData(ByRef errMsg As String) As Boolean
        Dim invalidData As IEnumerable(Of FloorLevel) = FloorList.Where(Function(f) String.IsNullOrEmpty(f.Name))
        If Not invalidData Is Nothing AndAlso invalidData.Count > 0 Then
            errMsg = "请命名后再确定"
            Return False
        End If

        Dim inValidDatas As IEnumerable(Of IGrouping(Of String, FloorLevel)) = FloorList.GroupBy(Function(f) f.Name)
        Dim group As IGrouping(Of String, FloorLevel) = inValidDatas.Where(Function(g) g.Count > 1).FirstOrDefault
        If Not group Is Nothing Then
            errMsg = "请为标高命名重复，请更改名字" + group.Key
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Rebuilds levels outward from floor 1, whose own level is kept. Upward, each next floor sits
    ''' at the current level plus the current height/1000, and TopFloor is recomputed on each pass.
    ''' Downward, the walk goes 1, -1, -2 … and each lower floor sits its own height below the one
    ''' above. Example: floor 1 at 0 with 3000 and floor -1 with 2800 puts floor 2 at 3 and floor -1
    ''' at -2.8.
    ''' </summary>
    Public Sub UpdateLevelValue()
        '修复层

        Dim floorNum As Integer = 1
        While floorNum < TopFloor.Num
            SetCurrentFloor(floorNum)
            If Not _upNextFloor Is Nothing Then
                _upNextFloor.Level = _currentFloor.Level + (_currentFloor.Height / 1000)
            End If
            floorNum += 1
        End While

        floorNum = 1
        ' Stops once floorNum reaches BottomFloor.Num; the floorNum <= 1 test keeps the walk on
        ' the ground-and-below side.
        While floorNum <= 1 AndAlso floorNum > BottomFloor.Num
            SetCurrentFloor(floorNum)
            If Not _downNextFloor Is Nothing Then
                _downNextFloor.Level = _currentFloor.Level - (_downNextFloor.Height / 1000)
            End If
            If floorNum = 1 Then
                floorNum = -1
            Else
                floorNum -= 1
            End If
        End While

        ' A top floor with nonzero height gets one more floor of the same height added above it,
        ' so the former top becomes displayable.
        If TopFloor.Height > 0 Then
            AddFloor(TopFloor.Num, CInt(TopFloor.Height), 1)
        End If
    End Sub

    ''' <summary>
    ''' 获取楼层标高 2021年3月16日 获取楼层对象
    ''' </summary>
    ''' <param name="floorId"></param>
    ''' <returns></returns>
    Public Function GetFloorLevelByFloorId(floorId As Integer) As FloorLevel
        ' Linear scan returning the first floor with that FloorId, or Nothing.
        For Each item As FloorLevel In _floorList
            If item.FloorId = floorId Then Return item
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Resolves comma separated display text through RegexClass.GetFloorIdByDisplay. Entries giving
    ''' 0 or an unknown FloorId are dropped, and the rest keep input order.
    ''' </summary>
    Public Function GetFloorLevelsByAllDisplay(allDisplay As String) As List(Of FloorLevel)
        Dim rListOfFloorLevel As New List(Of FloorLevel)
        Dim arr As String() = allDisplay.Split(","c)
        For Each item As String In arr
            Dim n As Integer = FenreNexCommon.RegexClass.GetFloorIdByDisplay(item)
            If n = 0 Then
                Continue For
            End If
            Dim f As FloorLevel = GetFloorLevelByFloorId(n)
            If Not (f Is Nothing) Then
                rListOfFloorLevel.Add(f)
            End If
        Next
        Return rListOfFloorLevel
    End Function
    ''' <summary>
    ''' Reads comma separated FloorIds, skipping non-numeric entries, 0 and unknown ids. CInt rounds
    ''' fractional entries to the nearest integer with halves to even, e.g. "2.5" becomes 2.
    ''' </summary>
    Public Function GetListFloorLevelsByFloorIdStr(floorIdStr As String) As List(Of FloorLevel)
        '返回值
        Dim rListOfFloorLevel As New List(Of FloorLevel)
        Dim arr As String() = floorIdStr.Split(","c)
        For Each item As String In arr
            If Not IsNumeric(item) Then
                Continue For
            End If
            Dim n As Integer = CInt(item)
            If n = 0 Then
                Continue For
            End If
            Dim f As FloorLevel = GetFloorLevelByFloorId(n)
            If Not (f Is Nothing) Then
                rListOfFloorLevel.Add(f)
            End If
        Next
        Return rListOfFloorLevel
    End Function
    ''' <summary>
    ''' Looks up FloorId plus one, skipping 0. An intermediate floor with no such FloorId falls back
    ''' to the id after its ParentNum.
    ''' </summary>
    Public Function GetUpFloorLevel(pFloorLevel As FloorLevel) As FloorLevel
        Dim rfloor As FloorLevel = GetFloorLevelByFloorId(GetUpFloorId(pFloorLevel.FloorId))
        If pFloorLevel.IsInterFloor AndAlso rfloor Is Nothing Then
            rfloor = GetFloorLevelByFloorId(GetUpFloorId(pFloorLevel.ParentNum))
        End If
        Return rfloor
    End Function

    ''' <summary>
    ''' Example: -1 gives 1 instead of 0, and 3 gives 4.
    ''' </summary>
    Private Function GetUpFloorId(floorId As Integer) As Integer
        Dim n As Integer = floorId + 1
        If n = 0 Then
            Return 1
        Else
            Return n
        End If

    End Function

    ''' <summary>
    ''' Converts a comma separated FloorId list to NumDisplay values in input order, dropping blank,
    ''' non-numeric and unknown entries. Each value is appended with a leading comma, and Mid(r, 2)
    ''' strips the first one, e.g. "3,x" yields only floor 3's NumDisplay.
    ''' </summary>
    Public Function GetDisplayNumStrByFloorIdStr(floorIdStr As String) As String
        If floorIdStr = "" Then Return ""
        Dim arr As List(Of String) = (floorIdStr.Split(","c)).ToList
        Dim r As String = ""
        For Each item As String In arr
            If item = "" Then
                Continue For
            End If
            If Not IsNumeric(item) Then
                Continue For
            End If
            Dim f As FloorLevel = GetFloorLevelByFloorId(CInt(item))
            If f Is Nothing Then
                Continue For
            End If
            r &= "," & f.NumDisplay
        Next
        If r <> "" Then r = Mid(r, 2)
        Return r
    End Function

    ''' <summary>
    ''' "a^b" means intermediate floor b of floor a; anything else is a plain floor number. Only
    ''' DisPlayFloorList is searched, so the roof never resolves. Malformed or unmatched input
    ''' returns 0, which callers treat as "none", and parts after a second "^" are ignored.
    ''' </summary>
    Public Function GetFloorIdByDisplayNum(displayNum As String) As Integer
        If displayNum.Contains("^") Then
            Dim arr() As String = displayNum.Split("^"c)
            If Not IsNumeric(arr(0)) Then Return 0
            If Not IsNumeric(arr(1)) Then Return 0
            Dim numLevel As Integer = CInt(arr(0))
            Dim innerNum As Integer = CInt(arr(1))
            For Each floor As FloorLevel In Me.DisPlayFloorList
                If floor.IsInterFloor Then
                    If floor.Num = numLevel Then
                        If floor.InterFloorNum = innerNum Then Return floor.FloorId
                    End If
                End If
            Next
            Return 0
        Else
            If Not IsNumeric(displayNum) Then Return 0
            Dim numLevel As Integer = CInt(displayNum)
            Dim rFloor As FloorLevel = Nothing
            ' The first displayed entry with that Num wins, which is the main floor as long as it
            ' precedes its intermediate floors in the list.
            For Each floor As FloorLevel In Me.DisPlayFloorList
                If floor.Num = numLevel Then
                    rFloor = floor
                    Exit For
                End If
            Next
            If rFloor Is Nothing Then Return 0
            Return rFloor.FloorId
        End If
    End Function
    ''' <summary>
    ''' Inverse of GetDisplayNumStrByFloorIdStr: blank or unresolved items are left out and the ids
    ''' are rejoined with commas. For example, "1,9" with no floor numbered 9 gives floor 1's id
    ''' alone.
    ''' </summary>
    Public Function GetFloorIdStrByDisplayNumStr(displayNumStr As String) As String
        If displayNumStr = "" Then Return ""
        Dim arr As List(Of String) = (displayNumStr.Split(","c)).ToList
        Dim r As String = ""
        For Each item As String In arr
            If item = "" Then
                Continue For
            End If
            Dim n As Integer = GetFloorIdByDisplayNum(item)
            If n = 0 Then Continue For
            r &= "," & n
        Next
        If r <> "" Then r = Mid(r, 2)
        Return r
    End Function
End Class
