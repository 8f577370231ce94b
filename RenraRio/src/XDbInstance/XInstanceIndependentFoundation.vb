' Defines two independent-foundation instance classes that sit on XInstanceIndependentFoundation.
' XInstanceIFThired keeps no size values of its own: each dimension property reads and writes
' straight through to the shared symbol mXSymble, cast to XSymbleIFThired. The Category,
' DisplayName and PropertyOrder attributes group and order these properties in the property grid.
' XInstanceIFSpecial adds nothing except its own type code.
Imports System.ComponentModel
Imports FenreNexCommon
Imports RenraRio.XDbSymble
Imports RenraRio.XDbSymble.XCustomEnum
Imports MxDrawXLib

Namespace XDbInstance
    ''' <summary>
    ''' 独立基础 — 二个踏步
    ''' </summary>
    Public Class XInstanceIFThired
        Inherits XInstanceIndependentFoundation
        ''' <summary>
        ''' Each property here casts mXSymble on every access, so the symbol attached to this
        ''' instance must be an XSymbleIFThired or the cast throws InvalidCastException.
        ''' </summary>
        <Category("尺寸"), DisplayName("截面长A1(mm)"), Sort.PropertyOrder(21)>
        Public Property A1 As Integer
            Get
                Return CType(mXSymble, XSymbleIFThired).A1
            End Get
            Set
                ' Writing A1 or B1 stores the value on the symbol first and then calls UpdateText,
                ' so the refreshed text is built from the new size.
                CType(mXSymble, XSymbleIFThired).A1 = Value
                UpdateText()
            End Set
        End Property

        <Category("尺寸"), DisplayName("截面高B1(mm)"), Sort.PropertyOrder(22)>
        Public Property B1 As Integer
            Get
                Return CType(mXSymble, XSymbleIFThired).B1
            End Get
            Set
                CType(mXSymble, XSymbleIFThired).B1 = Value
                UpdateText()
            End Set
        End Property

        ''' <summary>
        ''' Unlike A1 and B1, this setter and the ones after it only store the value on the symbol
        ''' and do not call UpdateText.
        ''' </summary>
        <Category("尺寸"), DisplayName("截面宽A2(mm)"), Sort.PropertyOrder(24)>
        Public Property A2 As Integer
            Get
                Return CType(mXSymble, XSymbleIFThired).A2
            End Get
            Set
                CType(mXSymble, XSymbleIFThired).A2 = Value
            End Set
        End Property

        <Category("尺寸"), DisplayName("截面高B2(mm)"), Sort.PropertyOrder(25)>
        Public Property B2 As Integer
            Get
                Return CType(mXSymble, XSymbleIFThired).B2
            End Get
            Set
                CType(mXSymble, XSymbleIFThired).B2 = Value
            End Set
        End Property

        <Category("尺寸"), DisplayName("厚度H2(mm)"), Sort.PropertyOrder(26)>
        Public Property H2 As Integer
            Get
                Return CType(mXSymble, XSymbleIFThired).H2
            End Get
            Set
                CType(mXSymble, XSymbleIFThired).H2 = Value
            End Set
        End Property

        <Category("尺寸"), DisplayName("截面宽A3(mm)"), Sort.PropertyOrder(27)>
        Public Property A3 As Integer
            Get
                Return CType(mXSymble, XSymbleIFThired).A3
            End Get
            Set
                CType(mXSymble, XSymbleIFThired).A3 = Value
            End Set
        End Property

        <Category("尺寸"), DisplayName("截面高B3(mm)"), Sort.PropertyOrder(28)>
        Public Property B3 As Integer
            Get
                Return CType(mXSymble, XSymbleIFThired).B3
            End Get
            Set
                CType(mXSymble, XSymbleIFThired).B3 = Value
            End Set
        End Property

        <Category("尺寸"), DisplayName("厚度H3(mm)"), Sort.PropertyOrder(29)>
        Public Property H3 As Integer
            Get
                Return CType(mXSymble, XSymbleIFThired).H3
            End Get
            Set
                CType(mXSymble, XSymbleIFThired).H3 = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns a fixed type code; the two subclasses here return different constants, 10009 and
        ''' 10010, so the two variants stay distinguishable.
        ''' </summary>
        Public Overrides Function GetGuid() As Integer
            Return 10009
        End Function
    End Class
    ''' <summary>
    ''' 独立基础 — 异形
    ''' </summary>
    Public Class XInstanceIFSpecial
        Inherits XInstanceIndependentFoundation
        Public Overrides Function GetGuid() As Integer
            Return 10010
        End Function
    End Class
End Namespace
