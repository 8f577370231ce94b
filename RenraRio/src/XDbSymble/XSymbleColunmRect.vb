' Defines a rectangular column section sized by B and H, both kept in the symbol's record. The
' constructor and Commit build the same closed four-corner outline. Commit also centres the
' outline on the insertion point before replacing the stored record and calling the base Commit.
' Setting B or H stores the new size and commits again, so the drawn outline follows the
' properties.
Imports BelneVia
Imports RenraRio.XDbInstance
Imports MxDrawXLib

Namespace XDbSymble

    <System.ComponentModel.TypeConverter(GetType(BelneVia.Sort.PropertySorter))>
    Public Class XSymbleColunmRect
        Inherits XSymbleColunm

        ''' <summary>
        ''' Both sizes are validated before Init, so an invalid value throws before the record is
        ''' touched. KeyB and KeyH are stored before GetFullName because it reads B and H back.
        ''' </summary>
        Friend Sub New(bloRec As AxMxDrawXLib.AxMxDrawX, pName$, floor As Integer, pB As Integer, pH As Integer)
            IsInvalidIntValueThrowException(pB, "b")
            IsInvalidIntValueThrowException(pH, "h")
            Init(bloRec, floor)
            AddRecordProfileHatch(RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(GetPs(pB, pH), True))
            mCus.SetLong(KeyB, pB)
            mCus.SetLong(KeyH, pH)
            mCus.SetString(KeyName, pName)
            mCus.SetString(KeyFullName, GetFullName())
        End Sub

        Public Sub New()
        End Sub

        Protected Overrides Function GetFullName() As String
            Return BelneVia.TextUtil.CreateRectPoleName(Name, B, H)
        End Function

        <BelneVia.Sort.PropertyOrder(21), System.ComponentModel.DisplayName("截面宽B边(mm)"), System.ComponentModel.Category("尺寸")>
        Public Property B As Integer
            Get
                Return mCus.GetLong(KeyB)
            End Get
            Set(value As Integer)
                ' An invalid size is ignored without an error, so the stored value and the outline
                ' stay unchanged.
                If IsInvalidIntValue(value) Then Exit Property
                mCus.SetLong(KeyB, value)
                Commit()
            End Set
        End Property

        <BelneVia.Sort.PropertyOrder(22), System.ComponentModel.DisplayName("截面高H边(mm)"), System.ComponentModel.Category("尺寸")>
        Public Property H As Integer
            Get
                Return mCus.GetLong(KeyH)
            End Get
            Set(value As Integer)
                If IsInvalidIntValue(value) Then Exit Property
                mCus.SetLong(KeyH, value)
                Commit()
            End Set
        End Property

        ''' <summary>
        ''' Lists the corners counter-clockwise from the origin. For example, B = 400 and H = 600
        ''' give (0,0), (400,0), (400,600), (0,600).
        ''' </summary>
        Private Function GetPs(pB As Double, pH As Double) As MxDrawPoints
            Dim res As MxDrawPoints = New MxDrawPointsClass
            res.Add(0, 0, 0)
            res.Add(pB, 0, 0)
            res.Add(pB, pH, 0)
            res.Add(0, pH, 0)
            Return res
        End Function

        Protected Overrides Sub Commit()
            Dim pts = GetPs(B, H)
            Dim pl = RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(pts, True)
            Dim box = pl.GetBoundingBox2()
            ' For B = 400 and H = 600 the box centre is (200, 300). After the move, the rectangle
            ' reaches 200 to each side of the insertion point in x and 300 in y.
            Dim c = RaldaZa.MxBase.MxMath.GeometryMath.GetCenterPoint(box.Item(0), box.Item(1))
            pl.Move(c, GetInsertPt)
            UpdataRecord(pl)
            MyBase.Commit()
        End Sub

        Public Overrides Function GetGuid() As Integer
            Return 20002
        End Function
    End Class
End Namespace
