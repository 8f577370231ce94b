' Models a two-tier rectangular independent foundation. A1 × B1 is the lower section with
' thickness h1, and A2 × B2 is the upper section with thickness H2. All six values are stored in
' mCus under lower-case keys. The constructor validates every dimension and then calls Init. Next
' it hatches a closed outline of the A1 × B1 section, writes the values, and writes OwnerName last
' from GetFullName. Only A1 and B1 take part in the drawn outline and the name, so only their
' setters call Commit. The A2, B2 and H2 setters only update mCus, while GetNumH adds H1 and H2 to
' give the total height.
Imports FenreNexCommon.Sort
Imports MxDrawXLib
Namespace XDbSymble
    ''' <summary>
    ''' 独立基础第二类
    ''' </summary>
    Public Class XSymbleIFSecond
        Inherits XSymbleIndependentFoundation

        Friend Sub New(bloRec As AxMxDrawXLib.AxMxDrawX, floor As Integer, name As String, a1 As Integer, b1 As Integer, h1 As Integer, a2 As Integer, b2 As Integer, h2 As Integer)

            ' The six dimensions are each checked before Init, so one bad value throws before any
            ' geometry or data is created.
            IsInvalidIntValueThrowException(a1, "a1")
            IsInvalidIntValueThrowException(b1, "b1")
            IsInvalidIntValueThrowException(h1, "h1")

            IsInvalidIntValueThrowException(a2, "a2")
            IsInvalidIntValueThrowException(b2, "b2")
            IsInvalidIntValueThrowException(h2, "h2")

            Init(bloRec, floor)

            ' The hatch uses the lower A1 × B1 section only, and the upper tier adds nothing to
            ' the drawing here.
            AddRecordProfileHatch(RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(GetPs(a1, b1), True))

            mCus.SetString("name", name)
            mCus.SetLong("a1", a1)
            mCus.SetLong("b1", b1)
            mCus.SetLong("h1", h1)

            mCus.SetLong("a2", a2)
            mCus.SetLong("b2", b2)
            mCus.SetLong("h2", h2)

            ' GetFullName reads A1 and B1 through their getters, which read mCus, so this call has
            ' to come after the a1 and b1 writes above.
            mCus.SetString("OwnerName", GetFullName)
        End Sub

        ''' <summary>
        ''' This bare constructor skips validation, Init and every mCus write.
        ''' </summary>
        Friend Sub New()

        End Sub

        ''' <summary>
        ''' 截面长
        ''' </summary>
        ''' <returns></returns>
        <System.ComponentModel.Category("尺寸")>
        <System.ComponentModel.DisplayName("截面长A1(mm)")>
        <PropertyOrder(21)>
        Public Property A1 As Integer
            Get
                Return mCus.GetLong("a1")
            End Get
            Set(ByVal value As Integer)
                ' An invalid value is ignored without an exception, and the stored value and
                ' drawing stay as they were.
                If IsInvalidIntValue(value) Then Return
                mCus.SetLong("a1", value)
                ' Commit rebuilds the footprint from the new A1 and the current B1.
                Commit()
            End Set
        End Property

        ''' <summary>
        ''' 截面高
        ''' </summary>
        ''' <returns></returns>
        <System.ComponentModel.Category("尺寸")>
        <System.ComponentModel.DisplayName("截面高B1(mm)")>
        <PropertyOrder(22)>
        Public Property B1 As Integer
            Get
                Return mCus.GetLong("b1")
            End Get
            Set(ByVal value As Integer)
                If IsInvalidIntValue(value) Then Return
                mCus.SetLong("b1", value)
                ' Commit is needed here too because B1 is the other side of the drawn rectangle.
                Commit()
            End Set
        End Property

        ''' <summary>
        ''' 截面长
        ''' </summary>
        ''' <returns></returns>
        <PropertyOrder(24)>
        <System.ComponentModel.Category("尺寸")>
        <System.ComponentModel.DisplayName("截面长A2(mm)")>
        Public Property A2 As Integer
            Get
                Return mCus.GetLong("a2")
            End Get
            Set(ByVal value As Integer)
                ' As with B2 and H2, no Commit follows. A2 is not used by Commit or GetFullName,
                ' so storing it changes only mCus and GetNumH is unaffected.
                If IsInvalidIntValue(value) Then Return
                mCus.SetLong("a2", value)
            End Set
        End Property

        ''' <summary>
        ''' 截面高
        ''' </summary>
        ''' <returns></returns>
        <System.ComponentModel.Category("尺寸")>
        <System.ComponentModel.DisplayName("截面高B2(mm)")>
        <PropertyOrder(25)>
        Public Property B2 As Integer
            Get
                Return mCus.GetLong("b2")
            End Get
            Set(ByVal value As Integer)
                If IsInvalidIntValue(value) Then Return
                mCus.SetLong("b2", value)
            End Set
        End Property

        ''' <summary>
        ''' 厚度
        ''' </summary>
        ''' <returns></returns>
        <System.ComponentModel.Category("尺寸")>
        <System.ComponentModel.DisplayName("厚度H2(mm)")>
        <PropertyOrder(26)>
        Public Property H2() As Integer
            Get
                Return mCus.GetLong("h2")
            End Get
            Set(ByVal value As Integer)
                If IsInvalidIntValue(value) Then Return
                ' The new thickness shows in GetNumH at once, since that method reads H2 from mCus
                ' on every call.
                mCus.SetLong("h2", value)
            End Set
        End Property

        ''' <summary>
        ''' 获取总高（数值）
        ''' </summary>
        Public Overrides Function GetNumH() As Double
            ' The total height is the sum of both tiers, so H1 = 500 and H2 = 300 give 800. The
            ' Integer sum is widened to Double on return.
            Return H1 + H2
        End Function

        Protected Overrides Sub Commit()
            ' bottomPs is computed here, but the outline below calls GetPs again for its own
            ' points.
            Dim bottomPs As MxDrawPoints = GetPs(A1, B1)

            ' '矩形路径线
            Dim boundingRectLine As MxDrawPolyline = RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(GetPs(A1, B1), True)
            ' The outline's bounding box supplies two corner points, and a centre point is taken
            ' from them.
            Dim ps As MxDrawPoints = boundingRectLine.GetBoundingBox2
            Dim p As MxDrawPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetCenterPoint(CType(ps.Item(0), MxDrawPoint), CType(ps.Item(1), MxDrawPoint))
            ' Moving from that centre to GetInsertPt keeps the footprint centred on the insertion
            ' point, whatever coordinates GetPs produced. For example, a centre of (1000,750) and
            ' an insertion point of (5000,3000) shift the outline by (4000,2250).
            boundingRectLine.Move(p, GetInsertPt())
            UpdataRecord(boundingRectLine)

            ' The base Commit runs only after UpdataRecord has received the moved outline.
            MyBase.Commit()
        End Sub

        ''' <summary>
        ''' 独基类型
        ''' </summary>
        ''' <returns></returns>
        <PropertyOrder(13)>
        <System.ComponentModel.Category("构件属性")>
        <System.ComponentModel.DisplayName("独立基础类型")>
        Public Overrides ReadOnly Property IFType() As String
            Get
                ' This fixed text is shown in the 构件属性 group at order 13, separate from the
                ' dimension fields at 21 onward.
                Return "第二类"
            End Get
        End Property

        Protected Overrides Function GetFullName() As String
            Return FenreNexCommon.TextUtil.CreateRectBaseName(Name, A1, B1)
        End Function

        Public Overrides Function GetGuid() As Integer
            ' This is a fixed per-class integer that differs from the 20007 and 20011 returned by
            ' the other classes shown.
            Return 20008
        End Function
    End Class
End Namespace
