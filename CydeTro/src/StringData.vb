''' <summary>
''' Pairs an IMxDrawEntity from MxDrawXLib, held in the public Data field, with two string
''' properties, pWord and pClass, which store values without validation or other logic.
''' </summary>
Public Class StringData
    Public Data As MxDrawXLib.IMxDrawEntity
    Private _pWord As String
    Public Property pWord() As String
        Get
            Return _pWord
        End Get
        Set(ByVal value As String)
            _pWord = value
        End Set
    End Property

    Private _pClass As String
    Public Property pClass() As String
        Get
            Return _pClass
        End Get
        Set(ByVal value As String)
            _pClass = value
        End Set
    End Property
End Class
