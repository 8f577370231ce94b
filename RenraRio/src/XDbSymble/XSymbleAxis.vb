Imports MxDrawXLib

Namespace XDbSymble
''' <summary>
''' 轴线构件  纵向和横向
''' </summary>
Public Class XSymbleAxis
    Inherits XSymbleCurve

    Public Overrides ReadOnly Property ComponentTypeOutSide As String
        Get
            Return FenreNexCommon.CommonDef.Axis
        End Get
    End Property

    Sub New()
    End Sub

    Friend Sub New(ByVal cadobj As AxMxDrawXLib.AxMxDrawX,
                        ByVal floor As Integer,
                        ByVal name As String,
                        ByVal pShowName As RenraRio.XDbInstance.EndShow)

        MyBase.Init(cadobj)

        mCus.SetString(XConstKey.Name, name)
        mCus.SetLong(XConstKey.Floor, floor)
        ' The enum is stored as a long. The EndShow getter converts it back.
        mCus.SetLong(XConstKey.EndShow, pShowName)

        ' for update base
        mCus.SetString(XConstKey.Component, FenreNexCommon.CommonDef.Axis)
        ' FullName must be written after Name, because GetFullName derives it from Name.
        mCus.SetString(XConstKey.FullName, GetFullName())
    End Sub

    Protected Overrides Function GetFullName() As String
        Return Name
    End Function

    ''' <summary>
    ''' The floor and type are read back under the keys the constructor writes them to (XConstKey.Floor and
    ''' XConstKey.Component), so the axis lies on its own instance layer (CxString.LIINETAG_AXIS).
    ''' </summary>
    Public Overrides ReadOnly Property FloorId As Integer
        Get
            Return mCus.GetLong(XConstKey.Floor)
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentType As String
        Get
            Return mCus.GetString(XConstKey.Component)
        End Get
    End Property

    ''' <summary>
    ''' 是否显示
    ''' </summary>
    ''' <returns></returns>
    Public Property EndShow As RenraRio.XDbInstance.EndShow
        Get
            Return mCus.GetLong(XConstKey.EndShow)
        End Get
        Set(value As RenraRio.XDbInstance.EndShow)
            mCus.SetLong(XConstKey.EndShow, value)
        End Set
    End Property

    Public Overrides Sub RecoverDefult()
    End Sub

    Protected Overrides Sub Commit()
    End Sub

    Public Overrides Function GetGuid() As Integer
        Return 20001
    End Function
End Class

End Namespace
