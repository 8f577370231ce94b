' Holds a floor fetched by Init from the shared floor manager, plus a type string, and derives the
' floor number and layer name from them, so Init must run before either is read.
Namespace XDbInstance
    Public Class ComponentParam
        Protected mCxFloor As FloorLevel
        Protected pType As String

        Public ReadOnly Property FloorNum As Integer
            Get
                Return mCxFloor.FloorId
            End Get
        End Property

        Public Function GetCptLayer() As String
            ' The floor id is concatenated without padding: floor 3 with type "B" gives "G03B",
            ' and floor 12 gives "G012B".
            Return "G0" & mCxFloor.FloorId & pType
        End Function

        Protected Sub Init(ByVal pFloorNum As Integer, ByVal type As String)
            mCxFloor = m_DbM.FloorManager.GetFloorLevelByFloorId(pFloorNum)
            pType = type
        End Sub


        Public Sub New()

        End Sub
    End Class
End Namespace
