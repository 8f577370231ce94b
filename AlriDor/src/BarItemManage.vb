Imports DevExpress.XtraBars

''' <summary>
''' The main window's ribbon items, found by their names: hidden, given hints, restyled, and
''' disabled while the program is locked.
''' </summary>
Public Class BarItemManage

    ''' <summary>The licence button of the main window (读写锁): it stays usable while locked.</summary>
    Private Const LockItemName As String = "BarButtonItem37"

    ' The lock outlives the project: opening another project makes a new manager.
    Private Shared mIsLock As Boolean

    Private ReadOnly mUiM As UIManager

    Public Sub New(pUiM As UIManager)
        mUiM = pUiM
    End Sub

    ''' <summary>True while the licence check has failed: the program's commands are closed.</summary>
    Public Property IsLock As Boolean
        Get
            Return mIsLock
        End Get
        Set(value As Boolean)
            mIsLock = value
        End Set
    End Property

    ''' <summary>Enables or disables the items after IsLock was set.</summary>
    Public Sub LockChanged()
        ApplyLock()
    End Sub

    ''' <summary>
    ''' The project's floors or drawings changed (a project opened, the first drawing imported or
    ''' the last one deleted): the items of the window take the program's state again.
    ''' </summary>
    Public Sub FloorChanged()
        ApplyLock()
    End Sub

    ''' <summary>Hides the items with the given names.</summary>
    Public Sub ButtonVisitChanged(names As List(Of String))
        For Each name In names
            Dim item = GetItem(name)
            If item IsNot Nothing Then item.Visibility = BarItemVisibility.Never
        Next
    End Sub

    ''' <summary>Gives the items named by the keys the hints in the values.</summary>
    Public Sub ButtonHintChanged(hints As Dictionary(Of String, String))
        For Each pair In hints
            Dim item = GetItem(pair.Key)
            If item IsNot Nothing Then item.Hint = pair.Value
        Next
    End Sub

    ''' <summary>
    ''' Sets the style of the button named name; a Check button shows pressed, as while the command
    ''' it starts is running.
    ''' </summary>
    Public Sub SetButtonStyle(name As String, style As BarButtonStyle)
        Dim button = TryCast(GetItem(name), BarButtonItem)
        If button Is Nothing Then Return
        button.ButtonStyle = style
        button.Down = (style = BarButtonStyle.Check)
    End Sub

    Private Sub ApplyLock()
        For Each item In AllItems()
            If item.Name = LockItemName Then Continue For
            item.Enabled = Not mIsLock
        Next
    End Sub

    ''' <summary>The item with the name, or Nothing where the window has none.</summary>
    Private Function GetItem(name As String) As BarItem
        Return AllItems().FirstOrDefault(Function(i) i.Name = name)
    End Function

    Private Function AllItems() As IEnumerable(Of BarItem)
        If mUiM.MainRibbonControl Is Nothing Then Return Enumerable.Empty(Of BarItem)()
        Return mUiM.MainRibbonControl.Items
    End Function
End Class
