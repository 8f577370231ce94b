Partial Public Class MXCadDrawClass
    ''' <summary>
    ''' The scratch drawing this object works on. The constructors make it current and empty it.
    ''' </summary>
    Private mxService As New MxDrawService
    ''' <summary>The drawing application, for the view (ZoomWindow).</summary>
    Private mxApp As New MxDrawApplication

    ''' <summary>The scratch drawing's database, also after Loadfile has opened another file in it.</summary>
    Private ReadOnly Property mxDB As MxDrawDatabase
        Get
            Return mxService.GetDatabase()
        End Get
    End Property
End Class

''' <summary>
''' Names of the extended data this class writes on the entities it draws and reads back.
''' </summary>
Public Class enumProperty
    ''' <summary>Type code of a drawn line or arc (index 0).</summary>
    Public Const ENTITYTYPE As String = "ENTITYTYPE"
    ''' <summary>Line width of a drawn line or arc (index 1).</summary>
    Public Const LineWidth As String = "LineWidth"
    ''' <summary>Property of a polyline holding the entities of the union it stands for.</summary>
    Public Const UNIONBLOCKDATA As String = "UNIONBLOCKDATA"
End Class
