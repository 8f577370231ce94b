''' <summary>
''' Four independent Boolean flags, each False until a caller sets it. The class holds no logic of
''' its own.
''' </summary>
Public Class IsFormOpen
    Public Property IsBeamRebarEditOpen As Boolean = False
    Public Property IsBaseBeamTableOpen As Boolean = False
    Public Property IsBeamRebarCheckFrmOpen As Boolean = False
    Public Property IsCEShowBeamRebarEdit As Boolean = False

End Class
