' Defines three independent-foundation symbols for a drawing control: an inverted square frustum,
' a stepped one with three tiers of sizes, and a special one with an outline supplied by the
' caller. Each class stores its name and millimetre sizes in the mCus key-value store under
' lowercase keys such as "a1" and "h2", and the property getters read them back from that store.
' The sized constructors validate every dimension before Init, add a closed hatch outline built
' from A1 and B1, and write FullName last. After construction, setting A1 or B1 redraws the
' outline through Commit, centred on the insert point. GetNumH gives the total height by adding
' the stored tier thicknesses.
Imports System.ComponentModel
Imports RaldaZa.MxBase.MxMath
Imports BelneVia
Imports BelneVia.Sort

Namespace XDbSymble

    '''<summary>
    ''' 倒正四棱台基础
    '''</summary>
    Public Class XSymbleIFInvertedPrism
        Inherits XSymbleIndependentFoundation

        ''' <summary>
        ''' Checks all six sizes before Init or the hatch is reached, so an invalid value throws
        ''' before any drawing work starts. The hatch outline comes only from a1 and b1, and the
        ''' second-tier sizes are only stored.
        ''' </summary>
        Friend Sub New(ByVal bloRec As AxMxDrawXLib.AxMxDrawX, ByVal floor As Integer, name As String, a1 As Integer, b1 As Integer, h1 As Integer, a2 As Integer, b2 As Integer, h2 As Integer)
            IsInvalidIntValueThrowException(a1, "a1")
            IsInvalidIntValueThrowException(b1, "b1")
            IsInvalidIntValueThrowException(h1, "h1")

            IsInvalidIntValueThrowException(a2, "a2")
            IsInvalidIntValueThrowException(b2, "b2")
            IsInvalidIntValueThrowException(h2, "h2")
            Init(bloRec, floor)

            AddRecordProfileHatch(PolylineUtil.NewPolyline(GetPs(a1, b1), True))
            mCus.SetString("Name", name)
            mCus.SetLong("a1", a1)
            mCus.SetLong("b1", b1)
            mCus.SetLong("h1", h1)

            mCus.SetLong("a2", a2)
            mCus.SetLong("b2", b2)
            mCus.SetLong("h2", h2)
            ' FullName is written after a1 and b1 are stored because GetFullName reads them back
            ' through the A1 and B1 getters.
            mCus.SetString("FullName", GetFullName())
        End Sub

        ''' <summary>
        ''' Unlike the sized constructor, this one runs no validation, Init or storage, so it sets
        ''' up neither mCus nor the outline.
        ''' </summary>
        Friend Sub New()
        End Sub

        ''' <summary>
        ''' Order values 21 to 26 list the sizes in a property grid under the same category, and the
        ''' DisplayName gives their labels.
        ''' </summary>
        <Sort.PropertyOrder(21), DisplayName("截面长A1(mm)"), CategoryAttribute("尺寸")>
        Public Property A1() As Integer
            Get
                Return mCus.GetLong("a1")
            End Get
            Set(ByVal Value As Integer)
                ' An invalid value is ignored without an error here, unlike in the constructor, so
                ' the stored width and the drawn outline stay as they were.
                If IsInvalidIntValue(Value) Then
                    Return
                End If
                mCus.SetLong("a1", Value)
                ' Redraws the outline so the hatch follows the new width. B1 does the same for the
                ' height.
                Commit()
            End Set
        End Property

        <Sort.PropertyOrder(22), DisplayName("截面高B1(mm)"), CategoryAttribute("尺寸")>
        Public Property B1() As Integer
            Get
                Return mCus.GetLong("b1")
            End Get
            Set(ByVal Value As Integer)
                If IsInvalidIntValue(Value) Then
                    Return
                End If
                mCus.SetLong("b1", Value)
                Commit()
            End Set
        End Property

        <Sort.PropertyOrder(24), DisplayName("截面长A2(mm)"), CategoryAttribute("尺寸")>
        Public Property A2() As Integer
            Get
                Return mCus.GetLong("a2")
            End Get
            Set(ByVal Value As Integer)
                If IsInvalidIntValue(Value) Then
                    Return
                End If
                ' No Commit follows, because the drawn outline depends only on A1 and B1. The same
                ' holds for B2 and H2.
                mCus.SetLong("a2", Value)
            End Set
        End Property

        <Sort.PropertyOrder(25), DisplayName("截面高B2(mm)"), CategoryAttribute("尺寸")>
        Public Property B2() As Integer
            Get
                Return mCus.GetLong("b2")
            End Get
            Set(ByVal Value As Integer)
                If IsInvalidIntValue(Value) Then
                    Return
                End If
                mCus.SetLong("b2", Value)
            End Set
        End Property

        <Sort.PropertyOrder(26), DisplayName("厚度H2(mm)"), CategoryAttribute("尺寸")>
        Public Property H2() As Integer
            Get
                Return mCus.GetLong("h2")
            End Get
            Set(ByVal Value As Integer)
                If IsInvalidIntValue(Value) Then
                    Return
                End If
                mCus.SetLong("h2", Value)
            End Set
        End Property

        ''' <summary>
        ''' Total height is the sum of both tier thicknesses. For example, H1 300 and H2 200 give
        ''' 500. H1 is read through a property that this class does not declare.
        ''' </summary>
        Public Overrides Function GetNumH() As Double
            Return H1 + H2
        End Function

        Protected Overrides Sub Commit()
            Dim curPs = GetPs(A1, B1)
            Dim pl = PolylineUtil.NewPolyline(GetPs(A1, B1), True)
            ' The rebuilt outline is moved so that the point GeometryMath.GetCenterPoint gives for
            ' its two bounding-box corners lands on the insert point. Without this move the
            ' rectangle would stay wherever GetPs places it.
            Dim zxd = pl.GetBoundingBox2()
            Dim cp = GeometryMath.GetCenterPoint(zxd.Item(0), zxd.Item(1))
            pl.Move(cp, GetInsertPt())

            UpdataRecord(pl)

            ' Runs only after UpdataRecord, once the new outline is in place.
            MyBase.Commit()
        End Sub

        ''' <summary>
        ''' Order 13 places this read-only type text ahead of the size properties, which are
        ''' numbered from 21.
        ''' </summary>
        <Sort.PropertyOrder(13), Category("构件属性"), DisplayName("独立基础类型")>
        Public Overrides ReadOnly Property IFType() As String
            Get
                Return "倒正四棱台基础"
            End Get
        End Property

        Protected Overrides Function GetFullName() As String
            ' Only Name, A1 and B1 go into the name. The stored FullName key is written only by
            ' the constructor.
            Return TextUtil.CreateRectBaseName(Name, A1, B1)
        End Function

        ''' <summary>
        ''' Returns a fixed code. The three classes shown use distinct codes: 20012, 20009 and
        ''' 20010.
        ''' </summary>
        Public Overrides Function GetGuid() As Integer
            Return 20012
        End Function
    End Class

    '''<summary>
    ''' 三棱台基础
    '''</summary>
    Public Class XSymbleIFThired
        Inherits XSymbleIndependentFoundation

        ''' <summary>
        ''' Follows the same order as the two-tier constructor with a third tier added: all nine
        ''' sizes are checked first, and the outline still comes only from a1 and b1.
        ''' </summary>
        Friend Sub New(ByVal bloRec As AxMxDrawXLib.AxMxDrawX, ByVal floor As Integer, name As String, a1 As Integer, b1 As Integer, h1 As Integer, a2 As Integer, b2 As Integer, h2 As Integer, a3 As Integer, b3 As Integer, h3 As Integer)
            IsInvalidIntValueThrowException(a1, "a1")
            IsInvalidIntValueThrowException(b1, "b1")
            IsInvalidIntValueThrowException(h1, "h1")

            IsInvalidIntValueThrowException(a2, "a2")
            IsInvalidIntValueThrowException(b2, "b2")
            IsInvalidIntValueThrowException(h2, "h2")

            IsInvalidIntValueThrowException(a3, "a3")
            IsInvalidIntValueThrowException(b3, "b3")
            IsInvalidIntValueThrowException(h3, "h3")
            Init(bloRec, floor)

            AddRecordProfileHatch(PolylineUtil.NewPolyline(GetPs(a1, b1), True))
            mCus.SetString("Name", name)
            mCus.SetLong("a1", a1)
            mCus.SetLong("b1", b1)
            mCus.SetLong("h1", h1)

            mCus.SetLong("a2", a2)
            mCus.SetLong("b2", b2)
            mCus.SetLong("h2", h2)

            mCus.SetLong("a3", a3)
            mCus.SetLong("b3", b3)
            mCus.SetLong("h3", h3)
            mCus.SetString("FullName", GetFullName())
        End Sub

        Friend Sub New()
        End Sub

        <Sort.PropertyOrder(21), DisplayName("截面长A1(mm)"), CategoryAttribute("尺寸")>
        Public Property A1() As Integer
            Get
                Return mCus.GetLong("a1")
            End Get
            Set(ByVal Value As Integer)
                If IsInvalidIntValue(Value) Then
                    Return
                End If
                mCus.SetLong("a1", Value)
                Commit()
            End Set
        End Property

        <Sort.PropertyOrder(22), DisplayName("截面高B1(mm)"), CategoryAttribute("尺寸")>
        Public Property B1() As Integer
            Get
                Return mCus.GetLong("b1")
            End Get
            Set(ByVal Value As Integer)
                If IsInvalidIntValue(Value) Then
                    Return
                End If
                mCus.SetLong("b1", Value)
                Commit()
            End Set
        End Property

        <Sort.PropertyOrder(24), DisplayName("截面长A2(mm)"), CategoryAttribute("尺寸")>
        Public Property A2() As Integer
            Get
                Return mCus.GetLong("a2")
            End Get
            Set(ByVal Value As Integer)
                If IsInvalidIntValue(Value) Then
                    Return
                End If
                mCus.SetLong("a2", Value)
            End Set
        End Property

        <Sort.PropertyOrder(25), DisplayName("截面高B2(mm)"), CategoryAttribute("尺寸")>
        Public Property B2() As Integer
            Get
                Return mCus.GetLong("b2")
            End Get
            Set(ByVal Value As Integer)
                If IsInvalidIntValue(Value) Then
                    Return
                End If
                mCus.SetLong("b2", Value)
            End Set
        End Property

        <Sort.PropertyOrder(26), DisplayName("厚度H2(mm)"), CategoryAttribute("尺寸")>
        Public Property H2() As Integer
            Get
                Return mCus.GetLong("h2")
            End Get
            Set(ByVal Value As Integer)
                If IsInvalidIntValue(Value) Then
                    Return
                End If
                mCus.SetLong("h2", Value)
            End Set
        End Property

        ''' <summary>
        ''' Order values 27 to 29 list the third tier after the second in the property grid.
        ''' </summary>
        <Sort.PropertyOrder(27), DisplayName("截面长A3(mm)"), CategoryAttribute("尺寸")>
        Public Property A3() As Integer
            Get
                Return mCus.GetLong("a3")
            End Get
            Set(ByVal Value As Integer)
                If IsInvalidIntValue(Value) Then
                    Return
                End If
                ' Only stored, like the second-tier sizes, so the outline does not change.
                mCus.SetLong("a3", Value)
            End Set
        End Property

        <Sort.PropertyOrder(28), DisplayName("截面高B3(mm)"), CategoryAttribute("尺寸")>
        Public Property B3() As Integer
            Get
                Return mCus.GetLong("b3")
            End Get
            Set(ByVal Value As Integer)
                If IsInvalidIntValue(Value) Then
                    Return
                End If
                mCus.SetLong("b3", Value)
            End Set
        End Property

        <Sort.PropertyOrder(29), DisplayName("厚度H3(mm)"), CategoryAttribute("尺寸")>
        Public Property H3() As Integer
            Get
                Return mCus.GetLong("h3")
            End Get
            Set(ByVal Value As Integer)
                If IsInvalidIntValue(Value) Then
                    Return
                End If
                mCus.SetLong("h3", Value)
            End Set
        End Property

        Public Overrides Function GetNumH() As Double
            ' For example, H1 300, H2 200 and H3 100 give a total of 600.
            Return H1 + H2 + H3
        End Function

        ''' <summary>
        ''' Works the same as the two-tier Commit: the outline ignores the second and third tiers.
        ''' </summary>
        Protected Overrides Sub Commit()
            Dim curPs = GetPs(A1, B1)
            Dim pl = PolylineUtil.NewPolyline(GetPs(A1, B1), True)
            Dim zxd = pl.GetBoundingBox2()
            Dim cp = GeometryMath.GetCenterPoint(zxd.Item(0), zxd.Item(1))
            pl.Move(cp, GetInsertPt())

            UpdataRecord(pl)

            MyBase.Commit()
        End Sub

        <Sort.PropertyOrder(13), Category("构件属性"), DisplayName("独立基础类型")>
        Public Overrides ReadOnly Property IFType() As String
            Get
                Return "台阶四棱台基础"
            End Get
        End Property

        Protected Overrides Function GetFullName() As String
            Return TextUtil.CreateRectBaseName(Name, A1, B1)
        End Function

        Public Overrides Function GetGuid() As Integer
            Return 20009
        End Function
    End Class

    '''<summary>
    ''' 特形基础
    '''</summary>
    Public Class XSymbleIFSpecial
        Inherits XSymbleIndependentFoundation

        ''' <summary>
        ''' Takes a ready outline instead of sizes, so only h1 is validated. The polyline is hatched
        ''' where it already lies, without the centring that SetHatchProfile applies.
        ''' </summary>
        Friend Sub New(ByVal bloRec As AxMxDrawXLib.AxMxDrawX, ByVal floor As Integer, name As String, pl As MxDrawXLib.MxDrawPolyline, h1 As Integer)
            IsInvalidIntValueThrowException(h1, "h1")
            Init(bloRec, floor)
            AddRecordProfileHatch(pl)
            mCus.SetString("Name", name)
            mCus.SetLong("h1", h1)
            ' The full name is built from Name alone, because this shape has no section sizes.
            mCus.SetString("FullName", GetFullName())
        End Sub

        Friend Sub New()
        End Sub

        ''' <summary>
        ''' Replaces the outline with a caller-supplied polyline. The polyline object itself is
        ''' moved so that its bounding-box centre sits on the insert point, which changes the
        ''' caller's object, and is then recorded.
        ''' </summary>
        Public Sub SetHatchProfile(pl As MxDrawXLib.MxDrawPolyline)
            Dim zxd = pl.GetBoundingBox2()
            Dim cp = GeometryMath.GetCenterPoint(zxd.Item(0), zxd.Item(1))
            pl.Move(cp, GetInsertPt())

            UpdataRecord(pl)
            ' Calls the base Commit directly because this class has no Commit override and no
            ' sizes from which to rebuild an outline.
            MyBase.Commit()
        End Sub

        Protected Overrides Function GetFullName() As String
            Return TextUtil.CreateSpecialPoleName(Name)
        End Function

        <Sort.PropertyOrder(13), Category("构件属性"), DisplayName("独立基础类型")>
        Public Overrides ReadOnly Property IFType() As String
            Get
                Return "特形基础"
            End Get
        End Property

        ''' <summary>
        ''' With only one tier, the height is the stored H1 value.
        ''' </summary>
        Public Overrides Function GetNumH() As Double
            Return H1
        End Function

        Public Overrides Function GetGuid() As Integer
            Return 20010
        End Function
    End Class

End Namespace
