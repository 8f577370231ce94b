' Written for 008: the spatial buckets of recognised lines that its beam and wall recognisers name
' in BelneVia.Box (WallArray.BoxCxLineArry, FlloweRecoBeamSpanParam.BoxCxLineArry), and the entity
' bucket type BuilderBoard declares a field of. Only 008 uses them.
Imports MxDrawXLib

Namespace BelneVia.Box

    ''' <summary>One bucket: the objects filed in it and a box that holds them all.</summary>
    Public Class BoxObject
        Private ReadOnly mList As New List(Of BelneVia.Geometry.ApiObject)

        Public ReadOnly Property CxBox As CxBox

        Public Sub New(box As CxBox)
            Me.CxBox = box
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mList.Count
            End Get
        End Property

        Public Function Item(index As Integer) As BelneVia.Geometry.ApiObject
            Return mList(index)
        End Function

        Public Sub Add(obj As BelneVia.Geometry.ApiObject)
            mList.Add(obj)
        End Sub
    End Class

    ''' <summary>
    ''' Objects over the area [minPt, maxPt] in square buckets of 5000: each object goes to the bucket
    ''' its box centre lies in, and that bucket's box grows to hold it, so a box test on the buckets
    ''' finds every object near a place.
    ''' </summary>
    Public Class BoxObjectArry
        Private Const CellSize As Double = 5000
        Private ReadOnly mMinPt As MxDrawPoint
        Private ReadOnly mBoxes As New List(Of BoxObject)
        Private ReadOnly mCells As New Dictionary(Of String, BoxObject)

        Public Sub New(minPt As MxDrawPoint, maxPt As MxDrawPoint)
            mMinPt = If(minPt, RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructPoint(0, 0, 0))
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mBoxes.Count
            End Get
        End Property

        Public Function GetBox(index As Integer) As BoxObject
            Return mBoxes(index)
        End Function

        ''' <summary>Files obj; its bucket's box always grows to hold it (isUnionBox is kept for the callers that pass it).</summary>
        Public Sub Add(obj As BelneVia.Geometry.ApiObject, Optional isUnionBox As Boolean = True)
            Dim box As CxBox = obj.GetCxBox()
            Dim cx As Double = (box.mMinPt.x + box.mMaxPt.x) / 2
            Dim cy As Double = (box.mMinPt.y + box.mMaxPt.y) / 2
            Dim key As String = CInt(Math.Floor((cx - mMinPt.x) / CellSize)) & "," & CInt(Math.Floor((cy - mMinPt.y) / CellSize))
            Dim cell As BoxObject = Nothing
            If Not mCells.TryGetValue(key, cell) Then
                ' The bucket box gets its own corners: growing it must not move the object's cached box.
                cell = New BoxObject(New CxBox(Pt(box.mMinPt), Pt(box.mMaxPt)))
                mCells.Add(key, cell)
                mBoxes.Add(cell)
            Else
                cell.CxBox.UnionBox(box.mMinPt, box.mMaxPt)
            End If
            cell.Add(obj)
        End Sub

        Private Shared Function Pt(p As MxDrawPoint) As MxDrawPoint
            Return RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructPoint(p.x, p.y, 0)
        End Function
    End Class

    ''' <summary>The entity buckets BuilderBoard keeps a field for; it fills none, so it holds nothing yet.</summary>
    Public Class BoxEntityArry
    End Class

End Namespace
