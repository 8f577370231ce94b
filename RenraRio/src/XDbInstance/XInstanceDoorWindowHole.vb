' Exposes door and window openings as editable instance objects. Most properties read and write
' the door/window symbol held in mXSymble, while the sill or door-bottom height is stored on each
' instance. The abstract base supplies the shared type, width and height properties and the
' host-wall lookup. The door and window subclasses differ only in the label shown for WindowHeight
' and in the constant returned by GetGuid. Width and Height edits call UpdateText after changing
' the symbol.
Imports System.ComponentModel
Imports FenreNexCommon
Imports RenraRio.XDbSymble

Namespace XDbInstance
    Public MustInherit Class XInstanceDoorWindowHole
        Inherits XInstancePoint

        Protected Sub New()
        End Sub

        <DisplayName("门窗类型")>
        <Sort.PropertyOrder(11)>
        <Category("构件属性")>
        Public Property McType As String
            Get
                ' Every accessor here casts mXSymble to XSymbleDoorWindowHole, so the instance
                ' must be bound to a symbol of that type before any property is read or set.
                ' McType changes do not call UpdateText.
                Return CType(Me.mXSymble, XSymbleDoorWindowHole).McType
            End Get
            Set(value As String)
                CType(Me.mXSymble, XSymbleDoorWindowHole).McType = value
            End Set
        End Property

        <DisplayName("门、窗宽(mm)")>
        <Category("尺寸")>
        <Sort.PropertyOrder(21)>
        Public Property Width As Integer
            Get
                Return CType(Me.mXSymble, XSymbleDoorWindowHole).Width
            End Get
            Set(value As Integer)
                CType(Me.mXSymble, XSymbleDoorWindowHole).Width = value
                ' UpdateText runs only after the symbol has been updated, so the new width is
                ' already in place when it runs.
                UpdateText()
            End Set
        End Property

        <DisplayName("门、窗高(mm)")>
        <Category("尺寸")>
        <Sort.PropertyOrder(22)>
        Public Property Height As Integer
            Get
                Return CType(Me.mXSymble, XSymbleDoorWindowHole).Height
            End Get
            Set(value As Integer)
                CType(Me.mXSymble, XSymbleDoorWindowHole).Height = value
                UpdateText()
            End Set
        End Property

        ''' <summary>
        ''' Declared abstract so the base exposes one height property, while each subclass supplies
        ''' its own display label.
        ''' </summary>
        Public MustOverride Property WindowHeight As Integer

        ''' <summary>
        ''' 获取所依附的墙体
        ''' </summary>
        Public Function GetHostId() As Long
            ' The host is found by reading a stored handle string for this entity and resolving it
            ' through mCadObj. A handle that resolves to nothing, or to something other than a
            ' custom entity, yields -1 instead of an exception.
            Dim strHandle As String = XComponentParam.GetDoorWindowHoleHostHandle(Me.mCus)
            Dim mdCus As MxDrawXLib.MxDrawCustomEntity = TryCast(Me.mCadObj.HandleToObject(strHandle), MxDrawXLib.MxDrawCustomEntity)
            If mdCus Is Nothing Then
                Return -1
            End If
            ' The entity is viewed through its IMxDrawCustomEntity interface to read the ObjectID
            ' returned as the host id.
            Return CType(mdCus, MxDrawXLib.IMxDrawCustomEntity).ObjectID
        End Function
    End Class

    Public Class XInstanceDoor
        Inherits XInstanceDoorWindowHole

        Sub New()
        End Sub

        <Sort.PropertyOrder(23)>
        <DisplayName("门底高度(mm)")>
        <Category("尺寸")>
        Public Overrides Property WindowHeight As Integer
            Get
                Dim iHeight As Integer
                ' A per-instance value stored under the key "WindowHeight" takes precedence. When
                ' GetInteger reports no such value, the symbol's WindowHeight is used. The setter
                ' writes only the instance value, so it never changes the symbol.
                If Not GetInteger("WindowHeight", iHeight) Then iHeight = CType(Me.mXSymble, XSymbleDoorWindowHole).WindowHeight
                Return iHeight
            End Get
            Set(value As Integer)
                SetInteger("WindowHeight", value)
            End Set
        End Property

        ''' <summary>
        ''' Each concrete class returns its own fixed constant: 10016 here, 10017 for windows.
        ''' </summary>
        Public Overrides Function GetGuid() As Integer
            Return 10016
        End Function

    End Class

    Public Class XInstanceWindow
        Inherits XInstanceDoorWindowHole

        Sub New()
        End Sub

        <DisplayName("窗台高度(mm)")>
        <Category("尺寸")>
        <Sort.PropertyOrder(23)>
        Public Overrides Property WindowHeight As Integer
            Get
                Dim iHeight As Integer
                ' Same lookup as for doors: the instance value comes first, otherwise the symbol's
                ' value.
                If Not GetInteger("WindowHeight", iHeight) Then iHeight = CType(Me.mXSymble, XSymbleDoorWindowHole).WindowHeight
                Return iHeight
            End Get
            Set(value As Integer)
                SetInteger("WindowHeight", value)
            End Set
        End Property

        Public Overrides Function GetGuid() As Integer
            Return 10017
        End Function

    End Class
End Namespace
