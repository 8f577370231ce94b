' Defines a column section whose outline is any polyline handed in, not one computed from sizes.
Imports BelneVia
Imports MxDrawXLib

Namespace XDbSymble

    Public Class XSymbleColunmSpecial
        Inherits XSymbleColunm

        Friend Sub New(bloRec As AxMxDrawXLib.AxMxDrawX, pName$, floor As Integer, pl As MxDrawPolyline)
            Init(bloRec, floor)
            AddRecordProfileHatch(pl)
            mCus.SetString(KeyName, pName)
            mCus.SetString(KeyFullName, GetFullName())
        End Sub

        Friend Sub New()
        End Sub

        Protected Overrides Function GetFullName() As String
            Return BelneVia.TextUtil.CreateSpecialPoleName(Name)
        End Function

        ''' <summary>
        ''' Moves the polyline's bounding-box centre onto the insertion point and replaces the
        ''' stored outline with it. It then calls the base Commit directly, because this class adds
        ''' no Commit step of its own.
        ''' </summary>
        Public Sub SetHatchProfile(pl As MxDrawPolyline)
            Dim box = pl.GetBoundingBox2()
            Dim c = RaldaZa.MxBase.MxMath.GeometryMath.GetCenterPoint(box.Item(0), box.Item(1))
            pl.Move(c, GetInsertPt)
            UpdataRecord(pl)
            MyBase.Commit()
        End Sub

        Public Overrides Function GetGuid() As Integer
            Return 20004
        End Function

    End Class
End Namespace
