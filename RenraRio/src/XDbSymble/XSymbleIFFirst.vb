' Models a single-tier rectangular independent foundation whose section A1 × B1 and thickness h1
' are kept as entries in mCus. The full constructor checks the dimensions and calls Init. It then
' adds a hatched closed outline built from GetPs(a1, b1), writes the values, and finally writes an
' OwnerName derived from them. Setting A1 or B1 stores the new value and calls Commit. Commit
' rebuilds the outline, centres it on the insertion point, passes it to UpdataRecord and then runs
' the base Commit.
Imports FenreNexCommon.Sort
Imports MxDrawXLib
Namespace XDbSymble
    Public Class XSymbleIFFirst
        Inherits XSymbleIndependentFoundation

        Friend Sub New(bloRec As AxMxDrawXLib.AxMxDrawX, floor As Integer, name As String, a1 As Integer, b1 As Integer, h1 As Integer)
            ' All three checks run before Init, so a bad dimension throws before anything is drawn
            ' or stored.
            IsInvalidIntValueThrowException(a1, "a1")
            IsInvalidIntValueThrowException(b1, "b1")
            IsInvalidIntValueThrowException(h1, "h1")
            Init(bloRec, floor)

            AddRecordProfileHatch(RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(GetPs(a1, b1), True))

            mCus.SetString("name", name)
            mCus.SetLong("a1", a1)
            mCus.SetLong("b1", b1)
            mCus.SetLong("h1", h1)
            ' This is written last because GetFullName reads A1 and B1 back from mCus, so the keys
            ' a1 and b1 must already hold the new values.
            mCus.SetString("OwnerName", GetFullName)
        End Sub

        ''' <summary>
        ''' Unlike the full constructor, this one does no validation, no Init and no mCus writes.
        ''' </summary>
        Friend Sub New()

        End Sub

        ''' <summary>
        ''' 截面长
        ''' </summary>
        ''' <returns></returns>
        <PropertyOrder(21)>
        <System.ComponentModel.DisplayName("截面长A1(mm)")>
        <System.ComponentModel.Category("尺寸")>
        Public Property A1 As Integer
            Get
                Return mCus.GetLong("a1")
            End Get
            Set(ByVal value As Integer)
                ' An invalid value is dropped without an exception, so the old A1 stays and
                ' nothing is redrawn.
                If IsInvalidIntValue(value) Then Return
                mCus.SetLong("a1", value)
                ' Commit redraws the outline so its footprint follows the new size.
                Commit()
            End Set
        End Property

        ''' <summary>
        ''' 截面高
        ''' </summary>
        ''' <returns></returns>
        <System.ComponentModel.DisplayName("截面高B1(mm)")>
        <System.ComponentModel.Category("尺寸")>
        <PropertyOrder(22)>
        Public Property B1 As Integer
            Get
                Return mCus.GetLong("b1")
            End Get
            Set(ByVal value As Integer)
                If IsInvalidIntValue(value) Then Return
                mCus.SetLong("b1", value)
                Commit()
            End Set
        End Property

        Protected Overrides Function GetFullName() As String
            Return FenreNexCommon.TextUtil.CreateRectBaseName(Name, A1, B1)
        End Function

        Protected Overrides Sub Commit()
            ' bottomPs is computed here, but the outline below calls GetPs again for its own
            ' points.
            Dim bottomPs As MxDrawPoints = GetPs(A1, B1)

            ' '矩形路径线
            Dim boundingRectLine As MxDrawPolyline = RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(GetPs(A1, B1), True)
            ' The two bounding-box corners give a centre point p, and Move shifts the outline from
            ' p onto the insertion point. For example, if p is (1000,750) and the insertion point
            ' is (5000,3000), the outline moves by (4000,2250).
            Dim ps As MxDrawPoints = boundingRectLine.GetBoundingBox2
            Dim p As MxDrawPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetCenterPoint(CType(ps.Item(0), MxDrawPoint), CType(ps.Item(1), MxDrawPoint))
            boundingRectLine.Move(p, GetInsertPt())
            UpdataRecord(boundingRectLine)

            MyBase.Commit()
        End Sub

        <System.ComponentModel.DisplayName("独立基础类型")>
        <System.ComponentModel.Category("构件属性")>
        <PropertyOrder(13)>
        Public Overrides ReadOnly Property IFType As String
            Get
                Return "第一类"
            End Get
        End Property

        Public Overrides Function GetNumH() As Double
            ' This type has one tier, so its total height is just H1, which is read here but not
            ' declared in this class.
            Return H1
        End Function

        Public Overrides Function GetGuid() As Integer
            ' This is a fixed per-class integer; the three classes shown return 20007, 20008 and
            ' 20011.
            Return 20007
        End Function
    End Class
End Namespace
