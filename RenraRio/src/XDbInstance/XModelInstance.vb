' Defines property-grid wrappers for drawing instances: a board rebar type and four column types,
' with attributes setting each property's label, category and order. The board type keeps its
' overhang lengths and label start position in the mCus store under resource-string keys, and
' calls AssertBoardRebar after each accepted change. Its nested converter builds the
' start-position dropdown from those overhang values. Column properties either forward to the
' mXSymble symbol or keep a per-instance level that falls back to the symbol's value. Each
' concrete class returns its own fixed integer from GetGuid.
Imports MxDrawXLib
Imports System.ComponentModel
Imports RenraRio.TypeConverterEx
Imports FenreNexCommon
Imports FenreNexCommon.Sort
Imports CAD_Interface.My.Resources
Imports RenraRio.XDbSymble
Imports CAD_Interface

Namespace XDbInstance

    Public Class XInstanceBoardFj
        Inherits XInstanceBoardRebar
        <DisplayName("左(下)挑长(mm)")>
        <Category("钢筋信息")>
        <PropertyOrder(32)>
        Public Property BjLeftSize As Integer
            Get
                Return mCus.GetLong(Resource.c左_下_挑长)
            End Get
            Set(ByVal Value As Integer)
                ' A negative value shows an error box and returns, so the stored length stays as
                ' it was and AssertBoardRebar is not called.
                If Value < 0 Then
                    MsgBox(Resource.c长度不能为负值, vbOKOnly, Resource.c错误)
                    Return
                End If

                ' Lengths from 0 to 99 are stored as 0: 80 becomes 0, while 150 stays 150.
                If Value < 100 Then
                    Value = 0
                End If
                mCus.SetLong(Resource.c左_下_挑长, Value)
                ' Called only after SetLong, so it sees the value just stored.
                AssertBoardRebar()
            End Set
        End Property

        <DisplayName("右(上)挑长(mm)")>
        <PropertyOrder(33)>
        <Category("钢筋信息")>
        Public Property BjRightSize As Integer
            Get
                Return mCus.GetLong(Resource.c右_上_挑长)
            End Get
            Set(ByVal Value As Integer)
                ' Unlike BjLeftSize, there is no cutoff below 100 here, so 80 is stored as 80.
                If Value < 0 Then
                    MsgBox(Resource.c长度不能为负值, vbOKOnly, Resource.c错误)
                    Return
                End If
                mCus.SetLong(Resource.c右_上_挑长, Value)
                AssertBoardRebar()
            End Set
        End Property
        <PropertyOrder(34)>
        <TypeConverter(GetType(BjTCTypeConverter))>
        <DisplayName("标注起始位置")>
        <Category("钢筋信息")>
        Public Property bjTCType As String
            Get
                Return mCus.GetString(Resource.c标注起始位置)
            End Get
            Set(ByVal value As String)
                ' Null or empty input is ignored and the stored position stays as it was.
                If value Is Nothing Or value = "" Then Return
                ' Only the three position strings are accepted; any other text is dropped without
                ' a message.
                If value <> Resource.c外皮 AndAlso value <> Resource.c中心 AndAlso value <> Resource.c内皮 Then Return
                mCus.SetString(Resource.c标注起始位置, value)
                AssertBoardRebar()
            End Set
        End Property

        ''' <summary>
        ''' A fixed integer that sets this type apart from the column classes in this document,
        ''' which return 10002 to 10004.
        ''' </summary>
        Public Overrides Function GetGuid() As Integer
            Return 10021
        End Function

        Public Class BjTCTypeConverter
            Inherits StringConverter

            Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
                Return True
            End Function
            Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            ''' <summary>
            ''' Returns the dropdown items for the start position, splitting a comma-separated
            ''' resource string into one item per choice.
            ''' </summary>
            Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
                Dim strlist As String = ""
                Select Case context.PropertyDescriptor.DisplayName
                    Case Resource.c标注起始位置
                        ' When several objects are selected together, the full list is offered.
                        ' For one board, the full list appears only when both overhangs are
                        ' nonzero. With left 150 and right 0, the single-item list is used.
                        If TypeOf context.Instance Is IList Then
                            strlist = Resource.c多选框内容
                        Else
                            If CType(context.Instance, XInstanceBoardFj).BjLeftSize <> 0 AndAlso CType(context.Instance, XInstanceBoardFj).BjRightSize <> 0 Then
                                strlist = Resource.c多选框内容
                            Else
                                strlist = Resource.c标注起始位置单项
                            End If
                        End If
                End Select
                Dim array As String() = strlist.Split(","c)
                Return New TypeConverter.StandardValuesCollection(array)
            End Function

            ''' <summary>
            ''' Returning True limits the grid to the listed values, so free text cannot be typed
            ''' in.
            ''' </summary>
            Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
                Return True
            End Function
        End Class

    End Class
    Public MustInherit Class XInstanceColumn
        Inherits XInstancePoint

        <Category("尺寸")>
        <PropertyOrder(28)>
        <DisplayName("顶标高(m)")>
        Public Property TopLevel() As Double
            Get
                Dim l As Double
                ' GetDouble returns False when this instance has no stored top level, and the
                ' symbol's top level is returned instead.
                If GetDouble(Resource.c顶标高, l) = False Then
                    Return CType(mXSymble, XSymbleColunm).TopLevel
                End If
                Return l
            End Get
            Set(ByVal Value As Double)
                ' Rounding to 3 decimals keeps millimetre precision in metres: 12.34567 is stored
                ' as 12.346.
                SetDouble(Resource.c顶标高, Math.Round(Value, 3))
            End Set
        End Property
        <Category("尺寸")>
        <PropertyOrder(29)>
        <DisplayName("底标高(m)")>
        Public Property BottomLevel() As Double
            Get
                Dim l As Double
                ' Falls back the same way TopLevel does, using the symbol's bottom level.
                If GetDouble(Resource.c底标高, l) = False Then
                    Return CType(mXSymble, XSymbleColunm).BottomLevel
                End If
                Return l
            End Get
            Set(ByVal Value As Double)
                SetDouble(Resource.c底标高, Math.Round(Value, 3))
            End Set
        End Property


        <DisplayName("结构类别")>
        <Category("构件属性")>
        <ComboList(New String() {"框架柱", "构造柱", "暗柱", "端柱"})>
        <TypeConverter(GetType(ComboListConverter))>
        <Browsable(True)>
        <PropertyOrder(11)>
        Public Overrides Property StructureType As String
            Get
                ' Reads and writes the symbol rather than per-instance data. The ComboList
                ' attribute supplies the four grid choices.
                Return mXSymble.StructureType
            End Get
            Set(value As String)
                mXSymble.StructureType = value
            End Set
        End Property

        <TypeConverter(GetType(ConcreteStrengthGradeConverter))>
        <Category("构件属性")>
        <DisplayName("强度")>
        <Browsable(True)>
        <PropertyOrder(12)>
        Public Overrides Property ConcreteStrengthGrade As String
            Get
                ' Forwards to the symbol; the grade choices come from
                ' ConcreteStrengthGradeConverter.
                Return mXSymble.ConcreteStrengthGrade
            End Get
            Set(value As String)
                mXSymble.ConcreteStrengthGrade = value
            End Set
        End Property

    End Class
    Public Class XInstanceColumnRect
        Inherits XInstanceColumn
        <PropertyOrder(20)>
        <Category("尺寸")>
        <DisplayName("截面宽B边(mm)")>
        Public Overloads Property Width() As Integer
            Get
                ' Width maps to the symbol's B side, and Height maps to its H side. Each setter
                ' calls UpdateText after writing.
                Return CType(mXSymble, XSymbleColunmRect).B
            End Get
            Set(ByVal Value As Integer)
                CType(mXSymble, XSymbleColunmRect).B = Value
                UpdateText()
            End Set
        End Property
        <DisplayName("截面高H边(mm)")>
        <Category("尺寸")>
        <PropertyOrder(21)>
        Public Overloads Property Height() As Integer
            Get
                Return CType(mXSymble, XSymbleColunmRect).H
            End Get
            Set(ByVal Value As Integer)
                CType(mXSymble, XSymbleColunmRect).H = Value
                UpdateText()
            End Set
        End Property

        Public Overrides Function GetGuid() As Integer
            Return 10002
        End Function
    End Class
    Public Class XInstanceColumnCircle
        Inherits XInstanceColumn
        <DisplayName("半径R")>
        <Category("尺寸")>
        <PropertyOrder(20)>
        Public Overloads Property Radius() As Integer
            Get
                ' The radius is read from and written to the circular symbol, and UpdateText runs
                ' after each change.
                Return CType(mXSymble, XSymbleColunmCircle).R
            End Get
            Set(ByVal Value As Integer)
                CType(mXSymble, XSymbleColunmCircle).R = Value
                UpdateText()
            End Set
        End Property

        Public Overrides Function GetGuid() As Integer
            Return 10003
        End Function
    End Class
    Public Class XInstanceColumnSpecial
        Inherits XInstanceColumn

        ''' <summary>
        ''' Adds no properties of its own: it keeps the shared level, type and grade properties and
        ''' supplies only its own identifier.
        ''' </summary>
        Public Overrides Function GetGuid() As Integer
            Return 10004
        End Function
    End Class
End Namespace
