' Models a raft foundation slab whose values live in two places. Concrete grade, thickness and
' elevations pass through to the shared symbol, cast to XSymbleRaftFoundationBoard. The expansion
' width, ramp flag, arrow and axis points, three reference points with levels, and the creation
' mode are kept in mCus under fixed character keys. Changing the visible expansion width stores
' the change from the last accepted width in ExpendLen. That setter then rebuilds the outline
' through GetGeometry, writes its vertices back into mCus with UpdataRecord, and refreshes the
' text.
Imports System.ComponentModel
Imports FenreNexCommon.Sort
Imports RenraRio.XDbSymble
Imports RenraRio.XDbSymble.XCustomEnum
Imports RenraRio.XComponentParam
Imports MxDrawXLib
Imports RaldaZa.MxBase
Imports RenraRio.XDbApi
Namespace XDbInstance
    ''' <summary>
    ''' 筏板
    ''' </summary>
    Public Class XInstanceRaftFoundationBoard
        Inherits XInstance

        ''' <summary>
        ''' StructureType is only read from the symbol; assigning through this property leaves the
        ''' symbol unchanged.
        ''' </summary>
        <DisplayName("结构类别"), Category("构件属性"), PropertyOrder(11), Browsable(True)>
        Public Overrides Property StructureType As String
            Get
                Return CType(mXSymble, XSymbleRaftFoundationBoard).StructureType
            End Get
            Set(value As String)

            End Set
        End Property

        <DisplayName("强度"), Category("构件属性"), PropertyOrder(12), Browsable(True)>
        <TypeConverter(GetType(TypeConverterEx.ConcreteStrengthGradeConverter))>
        Public Overrides Property ConcreteStrengthGrade As String
            Get
                Return CType(mXSymble, XSymbleRaftFoundationBoard).ConcreteStrengthGrade
            End Get
            Set(value As String)
                CType(mXSymble, XSymbleRaftFoundationBoard).ConcreteStrengthGrade = value
            End Set
        End Property

        ''' <summary>
        ''' Thickness and both elevations write to the symbol and then call UpdateText, so the
        ''' displayed text follows each edit; nothing here keeps the two elevations consistent with
        ''' the thickness.
        ''' </summary>
        <Category("尺寸"), DisplayName("厚度(mm)"), PropertyOrder(21)>
        Public Property RaftThick As Integer
            Get
                Return CType(mXSymble, XSymbleRaftFoundationBoard).Think

            End Get
            Set
                CType(mXSymble, XSymbleRaftFoundationBoard).Think = Value
                UpdateText()
            End Set
        End Property
        <Category("尺寸"), DisplayName("板顶标高(m)"), PropertyOrder(28)>
        Public Property RaftTopElevation As Double
            Get
                Return CType(mXSymble, XSymbleRaftFoundationBoard).TopLevel
            End Get
            Set(value As Double)
                CType(mXSymble, XSymbleRaftFoundationBoard).TopLevel = value
                UpdateText()
            End Set
        End Property

        <Category("尺寸"), DisplayName("板底标高(m)"), PropertyOrder(29)>
        Public Property RaftButtomElevation As Double
            Get
                Return CType(mXSymble, XSymbleRaftFoundationBoard).BottomLevel
            End Get
            Set(value As Double)
                CType(mXSymble, XSymbleRaftFoundationBoard).BottomLevel = value
                UpdateText()
            End Set
        End Property

        ''' <summary>
        ''' Last width accepted by ShardeExpendLen, hidden from the grid; it is the baseline from
        ''' which the next change in width is measured.
        ''' </summary>
        <Browsable(False)>
        Public Property BeforeExpendLen As Integer
            Get
                Return mCus.GetLong(Convert.ToString(ChrW(2768)))
            End Get
            Set(ByVal value As Integer)
                mCus.SetLong(Convert.ToString(ChrW(2768)), value)
            End Set
        End Property

        <Category("尺寸"), DisplayName("外扩宽度(mm)"), PropertyOrder(22)>
        Public Property ShardeExpendLen As Integer
            Get
                ' The getter clamps a stored negative width to 0, so the grid never shows a
                ' negative value, but the setter compares against BeforeExpendLen rather than this
                ' clamped value.
                Dim textShift As Integer = mCus.GetLong(Convert.ToString(ChrW(2730)))
                If (textShift < 0) Then
                    textShift = 0
                End If
                Return textShift
            End Get
            Set
                ' Setting the same width as the last accepted one returns at once, so no geometry
                ' rebuild or text update happens.
                If value = BeforeExpendLen Then Exit Property
                mCus.SetLong(Convert.ToString(ChrW(2730)), value)
                ' The order matters: the delta is taken before BeforeExpendLen is overwritten. For
                ' example, going from 100 to 300 mm stores ExpendLen = 200 and then
                ' BeforeExpendLen = 300, and a later change back to 100 gives ExpendLen = -200.
                ' Swapping these two lines would always yield 0.
                ExpendLen = value - BeforeExpendLen
                BeforeExpendLen = value
            End Set
        End Property

        <Browsable(False)>
        Public Property ExpendLen As Integer
            Get
                ' Holds the signed change in expansion width since the previous accepted value,
                ' not the total width.
                Return mCus.GetLong(Convert.ToString(ChrW(430)))
            End Get
            Set(ByVal value As Integer)
                ' The value must be stored first because GetGeometry reads ExpendLen back; the
                ' resulting outline is then recorded into mCus and the text refreshed.
                mCus.SetLong(Convert.ToString(ChrW(430)), value)
                UpdataRecord(GetGeometry())
                UpdateText()
            End Set
        End Property
        ''' <summary>
        ''' Writes the polyline into mCus as a vertex count, followed by one point and one bulge per
        ''' vertex, with keys formed from a fixed prefix plus a 1-based index. A four-vertex outline
        ''' gives suffixes 1 to 4, and an outline with no vertices writes only a count of 0.
        ''' </summary>
        Protected Sub UpdataRecord(ByVal inPl As MxDrawPolyline)
            mCus.SetLong(Convert.ToString(ChrW(108)), inPl.NumVerts)
            For i As Integer = 0 To inPl.NumVerts - 1
                Dim ii As Integer = i + 1
                mCus.SetPoint(Convert.ToString(ChrW(184)) & ii, inPl.GetPointAt(i))
                mCus.SetDouble(Convert.ToString(ChrW(198)) & ii, inPl.GetBulgeAt(i))
            Next
        End Sub
        ''' <summary>
        ''' Gets the slab outline from GetBoardProfile using mCus. When ExpendLen is nonzero, it
        ''' passes the outline with that signed offset to MxMath.PolylineUtil.ScalePolyline; with
        ''' ExpendLen 0 the profile is returned as is.
        ''' </summary>
        Public Overrides Function GetGeometry() As MxDrawPolyline
            Dim textShift As Integer = ExpendLen
            Dim pln As MxDrawPolyline = GetBoardProfile(mCus)
            If textShift <> 0 Then
                pln = MxMath.PolylineUtil.ScalePolyline(pln, textShift)
            End If
            Return pln
        End Function

        <Browsable(False)>
        Public Property IsRamp() As Boolean
            Get
                ' Any nonzero stored value reads as True.
                Dim value As Integer = mCus.GetLong(Convert.ToString(ChrW(456)))
                Return If(value <> 0, True, False)
            End Get
            Set
                ' Convert.ToInt32(True) is 1, so True is stored as -1 and False as 0; the getter
                ' accepts either sign.
                mCus.SetLong(Convert.ToString(ChrW(456)), -Convert.ToInt32(Value))
            End Set
        End Property

        ''' <summary>
        ''' This and the hidden properties after it are plain pass-throughs to mCus, each under its
        ''' own fixed key. Browsable(False) keeps them out of the property grid, and none of them
        ''' triggers a geometry or text update.
        ''' </summary>
        <Browsable(False)>
        Public Property ArrowSpt() As MxDrawPoint
            Get
                Return mCus.GetPoint(Convert.ToString(ChrW(476)))
            End Get
            Set(ByVal value As MxDrawPoint)
                mCus.SetPoint(Convert.ToString(ChrW(476)), value)
            End Set
        End Property

        <Browsable(False)>
        Public Property ArrowEpt() As MxDrawPoint
            Get
                Return mCus.GetPoint(Convert.ToString(ChrW(500)))
            End Get
            Set(ByVal value As MxDrawPoint)
                mCus.SetPoint(Convert.ToString(ChrW(500)), value)
            End Set
        End Property

        <Browsable(False)>
        Public Property ArrowtoAxisSpt() As MxDrawPoint
            Get
                Return mCus.GetPoint(Convert.ToString(ChrW(7594)))
            End Get
            Set(ByVal value As MxDrawPoint)
                mCus.SetPoint(Convert.ToString(ChrW(7594)), value)
            End Set
        End Property

        <Browsable(False)>
        Public Property ArrowtoAxisEpt() As MxDrawPoint
            Get
                Return mCus.GetPoint(Convert.ToString(ChrW(7630)))
            End Get
            Set(ByVal value As MxDrawPoint)
                mCus.SetPoint(Convert.ToString(ChrW(7630)), value)
            End Set
        End Property

        <Browsable(False)>
        Public Property Radian() As Double
            Get
                Return mCus.GetDouble(Convert.ToString(ChrW(7666)))
            End Get
            Set(ByVal value As Double)
                mCus.SetDouble(Convert.ToString(ChrW(7666)), value)
            End Set
        End Property

        <Browsable(False)>
        Public Property AxisSpt() As MxDrawPoint
            Get
                Return mCus.GetPoint(Convert.ToString(ChrW(7686)))
            End Get
            Set(ByVal value As MxDrawPoint)
                mCus.SetPoint(Convert.ToString(ChrW(7686)), value)
            End Set
        End Property

        <Browsable(False)>
        Public Property AxisEpt() As MxDrawPoint
            Get
                Return mCus.GetPoint(Convert.ToString(ChrW(7708)))
            End Get
            Set(ByVal value As MxDrawPoint)
                mCus.SetPoint(Convert.ToString(ChrW(7708)), value)
            End Set
        End Property

        <Browsable(False)>
        Public Property PositiveAngle() As Double
            Get
                Return mCus.GetDouble(Convert.ToString(ChrW(7730)))
            End Get
            Set(ByVal value As Double)
                mCus.SetDouble(Convert.ToString(ChrW(7730)), value)
            End Set
        End Property

        <Browsable(False)>
        Public Property PtFirst() As MxDrawPoint
            Get
                Return mCus.GetPoint(Convert.ToString(ChrW(7764)))
            End Get
            Set(ByVal value As MxDrawPoint)
                mCus.SetPoint(Convert.ToString(ChrW(7764)), value)
            End Set
        End Property

        <Browsable(False)>
        Public Property LevelFirst() As Double
            Get
                Return mCus.GetDouble(Convert.ToString(ChrW(7786)))
            End Get
            Set(ByVal value As Double)
                mCus.SetDouble(Convert.ToString(ChrW(7786)), value)
            End Set
        End Property

        <Browsable(False)>
        Public Property PtSecond() As MxDrawPoint
            Get
                Return mCus.GetPoint(Convert.ToString(ChrW(7814)))
            End Get
            Set(ByVal value As MxDrawPoint)
                mCus.SetPoint(Convert.ToString(ChrW(7814)), value)
            End Set
        End Property

        <Browsable(False)>
        Public Property LevelSecond() As Double
            Get
                Return mCus.GetDouble(Convert.ToString(ChrW(7838)))
            End Get
            Set(ByVal value As Double)
                mCus.SetDouble(Convert.ToString(ChrW(7838)), value)
            End Set
        End Property

        <Browsable(False)>
        Public Property PtThird() As MxDrawPoint
            Get
                Return mCus.GetPoint(Convert.ToString(ChrW(7868)))
            End Get
            Set(ByVal value As MxDrawPoint)
                mCus.SetPoint(Convert.ToString(ChrW(7868)), value)
            End Set
        End Property

        <Browsable(False)>
        Public Property LevelThird() As Double
            Get
                Return mCus.GetDouble(Convert.ToString(ChrW(7890)))
            End Get
            Set(ByVal value As Double)
                mCus.SetDouble(Convert.ToString(ChrW(7890)), value)
            End Set
        End Property

        ''' <summary>
        ''' Stored as a plain integer with no range check here, so any value is accepted.
        ''' </summary>
        <Browsable(False)>
        Public Property CreateWay As Integer
            Get
                Return mCus.GetLong(Convert.ToString(ChrW(7918)))
            End Get
            Set(ByVal value As Integer)
                mCus.SetLong(Convert.ToString(ChrW(7918)), value)
            End Set
        End Property
        ''' <summary>
        ''' Returns the fixed type code for raft slabs, distinct from the codes of the
        ''' independent-foundation classes.
        ''' </summary>
        Public Overrides Function GetGuid() As Integer
            Return 10022
        End Function

    End Class
End Namespace
