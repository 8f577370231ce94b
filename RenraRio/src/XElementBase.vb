''' <summary>
''' Base for drawable elements that wrap a custom CAD entity, declaring the type, name, geometry and
''' refresh members that subclasses must supply. Numeric attributes go through paired get/set
''' helpers that encode zero as a sentinel, so a stored zero can be told apart from a raw 0. SetGuid
''' writes the subclass id that the creation code later reads to rebuild the right class by
''' reflection.
''' </summary>
Public MustInherit Class XElementBase

    ''' <summary>
    ''' The sentinel written in place of zero; it equals the Int32.MaxValue literal used by the
    ''' double helpers.
    ''' </summary>
    Protected Const NumberCriticalValue As Integer = Int32.MaxValue

    ''' <summary>
    ''' 自定义实体
    ''' </summary>
    Protected mCus As MxDrawXLib.MxDrawCustomEntity

    ''' <summary>
    ''' Cad编辑器对象
    ''' </summary>
    Protected mCadObj As AxMxDrawXLib.AxMxDrawX


    ''' <summary>
    ''' 组件类型
    ''' </summary>
    Public MustOverride ReadOnly Property ComponentType As String

    ''' <summary>
    ''' 构件类型（外）
    ''' </summary>
    Public MustOverride ReadOnly Property ComponentTypeOutSide As String

    ''' <summary>
    ''' 名称
    ''' </summary>
    Public MustOverride Property Name As String

    ''' <summary>
    ''' 全称
    ''' </summary>
    Public MustOverride ReadOnly Property FullName As String

    ''' <summary>
    ''' 获取几何外框
    ''' </summary>
    ''' <returns></returns>
    Public MustOverride Function GetGeometry() As MxDrawXLib.MxDrawPolyline

    ''' <summary>
    ''' 获取所属类别
    ''' </summary>
    ''' <remarks></remarks>
    Public MustOverride Function GetRevitCategory() As String


    Public MustOverride Sub Refresh(Optional isRefreshOther As Boolean = False)

    <System.ComponentModel.Browsable(False)>
    Public MustOverride ReadOnly Property FloorId As Integer

    Public MustOverride Function GetGuid() As Integer

    '------------------------------新增结构参数  

    ''' <summary>
    ''' 结构类型
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.Browsable(False)>
    Public Overridable Property StructureType As String
        Get
            ' The base ignores writes and always reads empty; only an overriding subclass keeps a
            ' value.
            Return ""
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' 混凝土强度等级
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.Browsable(False)>
    Public Overridable Property ConcreteStrengthGrade As String
        Get
            Return ""
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' 获取实体句柄
    ''' </summary>
    ''' <returns></returns>
    Public Function GetHandle() As String
        ' Both the handle and Id read straight from mCus, so they throw NullReferenceException
        ' until a subclass has set the entity.
        Return mCus.handle
    End Function

    ''' <summary>
    ''' 实体ID
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property Id As Long
        Get
            Return mCus.ObjectID
        End Get
    End Property

    ''' <summary>
    ''' Does nothing without an entity; otherwise it stores GetGuid under the Guid attribute, the
    ''' value XElementCreate later reads to pick the class.
    ''' </summary>
    Protected Friend Sub SetGuid()
        If mCus Is Nothing Then
            Exit Sub
        End If
        mCus.SetLong(EComponentParamAttr.Guid, Me.GetGuid())
    End Sub

    ''' <summary>
    ''' A raw 0 counts as absent and returns False, while the sentinel is turned back into 0 with
    ''' True. A real value equal to Int32.MaxValue therefore reads back as 0.
    ''' </summary>
    Protected Function GetDouble(key As String, ByRef v As Double) As Boolean
        v = mCus.GetDouble(key)
        If v = 0.0 Then Return False
        If v = Int32.MaxValue Then v = 0.0
        Return True
    End Function

    Protected Sub SetDouble(key As String, v As Double)
        ' Zero is stored as the sentinel so the getter can tell it from a raw 0: SetDouble(k, 0)
        ' writes 2147483647, and GetDouble then yields 0 and True.
        If v = 0.0 Then v = Int32.MaxValue
        mCus.SetDouble(key, v)
    End Sub

    Protected Function GetInteger(key As String, ByRef v As Integer) As Boolean
        v = mCus.GetLong(key)
        If v = 0 Then Return False
        If v = NumberCriticalValue Then v = 0
        Return True
    End Function

    Protected Sub SetInteger(key As String, v As Integer)
        ' This uses the same encoding as the double pair: SetInteger(k, 0) stores 2147483647,
        ' which GetInteger returns as 0 with True.
        If v = 0 Then v = NumberCriticalValue
        mCus.SetLong(key, v)
    End Sub

    ''' <summary>
    ''' 是否非法整数值
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    Protected Friend Function IsInvalidIntValue(value As Integer) As Boolean
        ' Only strictly positive values are valid; 0 and negatives are invalid.
        If value > 0 Then Return False

        Return True
    End Function

    ''' <summary>
    ''' 判断整数数是否有效
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="msgTitle"></param>
    ''' <returns></returns>
    Protected Friend Function IsInvalidIntValueThrowException(value As Integer, msgTitle As String) As Boolean
        ' Returns False for a valid value and otherwise throws, so it never returns True; a blank
        ' title gives the bare message.
        If Not IsInvalidIntValue(value) Then Return False
        If String.IsNullOrWhiteSpace(msgTitle) Then Throw New Exception("无效的整数值!")
        Throw New Exception(msgTitle & "无效的整数值!")
    End Function

End Class
