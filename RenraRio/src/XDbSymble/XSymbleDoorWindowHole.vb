' Defines the shared base for door, window and opening symbols, plus the door symbol built on it.
' Through its Init overload, the base writes the floor and a feature memo into the record. It
' builds the full name from the Width and Height that each subclass supplies, and reports the
' subclass's component type as the Revit category. XSymbleDoor stores width and height in the
' record and commits again after each valid change. It reads its bottom height and door-window
' type with fallbacks when nothing has been stored.
Imports RenraRio.XDbInstance
Imports MxDrawXLib

Namespace XDbSymble

    Public MustInherit Class XSymbleDoorWindowHole
        Inherits XSymblePoint

        Public MustOverride Property Width As Integer
        Public MustOverride Property Height As Integer

        Public MustOverride Property McType As String
        Public MustOverride Property WindowHeight As Integer

        Protected Sub New()
            MyBase.New()
        End Sub

        Protected Overloads Sub Init(pRec As AxMxDrawXLib.AxMxDrawX, floor As Integer)
            MyBase.Init(pRec)
            mCus.SetLong(KeyFloor, floor)
            mCus.SetString(KeyMemo, FeatureFloorLine)
        End Sub

        Public Overrides Function GetRevitCategory() As String
            Return Me.ComponentTypeOutSide
        End Function

        ''' <summary>
        ''' Resetting writes 0 through the WindowHeight setter. The door's setter stores that value
        ''' with SetInteger and does not commit.
        ''' </summary>
        Public Overrides Sub RecoverDefult()
            Me.WindowHeight = 0
        End Sub

        Protected Overrides Function GetFullName() As String
            Return BelneVia.TextUtil.CreateMCDName(Name, Width, Height)
        End Function

    End Class

    Public Class XSymbleDoor
        Inherits XSymbleDoorWindowHole

        ''' <summary>
        ''' Browsable(False) hides this fixed type from the property grid. GetRevitCategory in the
        ''' base returns this same value.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        Public Overrides ReadOnly Property ComponentTypeOutSide As String
            Get
                Return CFrameType.Door
            End Get
        End Property

        ''' <summary>
        ''' Width and height are validated before Init. Both are stored before GetFullName, which
        ''' reads them back to build the name.
        ''' </summary>
        Friend Sub New(bloRec As AxMxDrawXLib.AxMxDrawX, pName$, floor As Integer, pWidth As Integer, pHeight As Integer)
            IsInvalidIntValueThrowException(pWidth, "width")
            IsInvalidIntValueThrowException(pHeight, "height")
            Init(bloRec, floor)
            mCus.SetLong(KeyW, pWidth)
            mCus.SetLong(KeyH, pHeight)
            mCus.SetString(KeyName, pName)
            mCus.SetString(KeyFullName, GetFullName())
        End Sub

        Friend Sub New()
        End Sub

        <BelneVia.Sort.PropertyOrder(21), System.ComponentModel.Category("尺寸"), System.ComponentModel.DisplayName("门宽(mm)")>
        Public Overrides Property Width As Integer
            Get
                Return mCus.GetLong(KeyW)
            End Get
            Set(value As Integer)
                If IsInvalidIntValue(value) Then Exit Property
                mCus.SetLong(KeyW, value)
                Commit()
            End Set
        End Property

        <BelneVia.Sort.PropertyOrder(22), System.ComponentModel.Category("尺寸"), System.ComponentModel.DisplayName("门高(mm)")>
        Public Overrides Property Height As Integer
            Get
                Return mCus.GetLong(KeyH)
            End Get
            Set(value As Integer)
                If IsInvalidIntValue(value) Then Exit Property
                mCus.SetLong(KeyH, value)
                Commit()
            End Set
        End Property

        <BelneVia.Sort.PropertyOrder(23), System.ComponentModel.Category("尺寸"), System.ComponentModel.DisplayName("门底高度(mm)")>
        Public Overrides Property WindowHeight As Integer
            Get
                ' If GetInteger reports no stored value, this falls back to DoorHeight from an
                ' InsParamDoorWindowHole built for FloorId, so the default follows that floor's
                ' settings.
                Dim res As Integer
                Dim str = GetInteger(KeyDoWindowHeight, res)
                If str = False Then
                    Dim param As InsParamDoorWindowHole = New InsParamDoorWindowHole(MyBase.FloorId)
                    res = param.DoorHeight
                End If
                Return res
            End Get
            Set(value As Integer)
                ' The value is stored as given, with no range check and no Commit, unlike Width
                ' and Height.
                SetInteger(KeyDoWindowHeight, value)
            End Set
        End Property

        <BelneVia.Sort.PropertyOrder(11), System.ComponentModel.Category("构件属性"), System.ComponentModel.DisplayName("门窗类型")>
        Public Overrides Property McType As String
            Get
                ' An empty stored type is read as WindowType.Door.
                Dim res As String = mCus.GetxDataString2(KeyMcType, 0)
                If res = "" Then res = WindowType.Door
                Return res
            End Get
            Set(value As String)
                ' Nothing is ignored. Any other value is passed through
                ' BelneVia.RegexClass.ReplaceRvtUserlessChar with an empty replacement, then
                ' stored at xdata index 0.
                If value Is Nothing Then Exit Property
                value = BelneVia.RegexClass.ReplaceRvtUserlessChar(value, "")
                mCus.SetxDataString(KeyMcType, 0, value)
            End Set
        End Property

        Public Overrides Function GetGuid() As Integer
            Return 20016
        End Function
    End Class

End Namespace
