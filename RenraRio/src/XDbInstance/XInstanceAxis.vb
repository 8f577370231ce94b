' Represents an axis grid component whose properties work in two modes. Before the component is
' bound, values come from fields filled by the constructor; once mCus or mXSymble is set, they are
' read from and written to that object instead. DisPlayName, Location and EndShow each make this
' choice on every call, so their results change after binding. AxisIntervalDim is a plain holder
' for three points.
Imports System.ComponentModel
Imports RenraRio.DB

Namespace XDbInstance
    ''' <summary>
    ''' 轴网
    ''' </summary>
    Public Class XInstanceAxis
        Inherits XInstance

        Private _DisPlayName As String
        Private _Location As MxDrawXLib.MxDrawPolyline
        Private _EndShow As EndShow

        Friend Sub New() 'new instance  绘制时
            MyBase.New
        End Sub

        ''' <summary>
        ''' Browsable(False) hides the inherited Name from the property grid, leaving DisPlayName as
        ''' the name the user sees.
        ''' </summary>
        <Browsable(False)>
        Public Overrides Property Name As String
            Get
                Return MyBase.Name
            End Get
            Set(value As String)
                MyBase.Name = value
            End Set
        End Property

        ''' <summary>
        ''' Fills the fields that the getters below fall back to while mCus or mXSymble is Nothing.
        ''' </summary>
        Public Sub New(name As String, newPl As MxDrawXLib.MxDrawPolyline, pEndShow As EndShow) 'new instnace 创建 Axis 动态块时
            MyBase.New
            _Location = newPl
            _DisPlayName = name
            _EndShow = pEndShow
        End Sub

        <DisplayName("名称")>
        <CategoryAttribute("构件属性")>
        Public Property DisPlayName() As String
            Get
                If mCus Is Nothing Then
                    Return _DisPlayName
                Else
                    Return mCus.GetString(DBString.Symbles_DiyName)
                End If
            End Get
            Set(value As String)
                ' When unbound, the name is stored without a duplicate check. When bound, a name
                ' the axis manager already holds for this symbol's CAD object throws before
                ' anything is written.
                If mCus Is Nothing Then
                    _DisPlayName = value
                Else
                    If AxisManager.CreateAxisManager(mXSymble.GetCadObj()).IsContains(value) Then
                        Throw New Exception("不允许重名！")
                    End If
                    mCus.SetString(DBString.Symbles_DiyName, value)
                End If
            End Set
        End Property
        Public Function Location() As MxDrawXLib.MxDrawPolyline 'new instance 创建Axis动态块时
            If mCus Is Nothing Then
                Return _Location
            Else
                Return XComponentParam.GetCurveComponentLocation(mCus)
            End If
        End Function

        <Browsable(False)>
        Public ReadOnly Property EndShow() As EndShow
            Get
                ' This test uses mXSymble, not mCus, so EndShow can come from the symbol while
                ' DisPlayName and Location still use the fields, or the reverse.
                If mXSymble Is Nothing Then
                    Return _EndShow
                Else
                    Return DirectCast(mXSymble, XDbSymble.XSymbleAxis).EndShow
                End If
            End Get
        End Property

        Public Overrides Function GetGuid() As Integer
            ' Fixed identifier returned by every axis instance.
            Return 10001
        End Function
    End Class

    Public Class AxisIntervalDim
        Public XLine1Point As MxDrawXLib.MxDrawPoint
        Public XLine2Point As MxDrawXLib.MxDrawPoint
        Public DimLinePoint As MxDrawXLib.MxDrawPoint
        Sub New(XLPt1 As MxDrawXLib.MxDrawPoint, XLPt2 As MxDrawXLib.MxDrawPoint, DLPt As MxDrawXLib.MxDrawPoint)
            XLine1Point = XLPt1
            XLine2Point = XLPt2
            DimLinePoint = DLPt
        End Sub
    End Class
End Namespace
