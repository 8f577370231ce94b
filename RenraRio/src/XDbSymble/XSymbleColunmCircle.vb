' Defines a circular column section whose radius R is kept in the symbol's record. On every
' Commit, the outline is rebuilt from that radius and centred on the insertion point.
Imports BelneVia
Imports MxDrawXLib

Namespace XDbSymble

    Public Class XSymbleColunmCircle
        Inherits XSymbleColunm

        ''' <summary>
        ''' The radius is checked before Init, so a bad value throws before anything is written.
        ''' KeyR is stored before GetFullName because that method reads R back from the record.
        ''' </summary>
        Friend Sub New(bloRec As AxMxDrawXLib.AxMxDrawX, pName$, floor As Integer, pR As Integer)
            IsInvalidIntValueThrowException(pR, "r")
            Init(bloRec, floor)
            AddRecordProfileHatch(GetCirlePl(pR))
            mCus.SetString(KeyName, pName)
            mCus.SetLong(KeyR, pR)
            mCus.SetString(KeyFullName, GetFullName())
        End Sub

        Friend Sub New()
        End Sub

        Protected Overrides Function GetFullName() As String
            Return BelneVia.TextUtil.CreateCirlePoleName(Name, R)
        End Function

        <BelneVia.Sort.PropertyOrder(21), System.ComponentModel.Category("尺寸"), System.ComponentModel.DisplayName("半径R")>
        Public Property R As Integer
            Get
                Return mCus.GetLong(KeyR)
            End Get
            Set(value As Integer)
                If IsInvalidIntValue(value) Then Exit Property
                mCus.SetLong(KeyR, value)
                Commit()
            End Set
        End Property

        ''' <summary>
        ''' Builds the circle from two half-circle arcs (bulge 1): one from the origin to (0, 2R)
        ''' and one back, closed by a last vertex at the origin. For R = 300 the circle spans x from
        ''' -300 to 300 and y from 0 to 600.
        ''' </summary>
        Private Function GetCirlePl(inR As Double) As MxDrawPolyline
            Dim res As MxDrawPolyline = New MxDrawPolylineClass
            res.AddVertexAt(New MxDrawPointClass, 1, -1, -1)
            Dim pt As MxDrawPoint = New MxDrawPointClass
            pt.x = 0
            pt.y = 2 * inR
            res.AddVertexAt(pt, 1, -1, -1)
            res.AddVertexAt(New MxDrawPointClass, 0, -1, -1)
            Return res
        End Function

        ''' <summary>
        ''' Moves the outline so its box centre lands on the insertion point before the record is
        ''' replaced. For R = 300 that centre is (0, 300).
        ''' </summary>
        Protected Overrides Sub Commit()
            Dim pl = GetCirlePl(R)
            Dim box = pl.GetBoundingBox2()
            Dim c = RaldaZa.MxBase.MxMath.GeometryMath.GetCenterPoint(box.Item(0), box.Item(1))
            pl.Move(c, GetInsertPt)
            UpdataRecord(pl)
            MyBase.Commit()
        End Sub

        Public Overrides Function GetGuid() As Integer
            Return 20003
        End Function
    End Class
End Namespace
