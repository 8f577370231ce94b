''' <summary>
''' Wraps one CAD layer table record, reading its name and off state straight from the record and
''' letting callers set its color; HasData is a separate flag that this class only stores.
''' </summary>
Public Class CptLayer
    Private mRecord As MxDrawXLib.MxDrawLayerTableRecord

    Public Sub New(ByVal rec As MxDrawXLib.MxDrawLayerTableRecord)
        mRecord = rec
    End Sub
    Public ReadOnly Property Name As String
        Get
            Return mRecord.Name
        End Get
    End Property
    ''' <summary>
    ''' 图层是否关闭
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property IsOff As Boolean
        Get
            Return mRecord.IsOff
        End Get
    End Property

    '图层是否有数据
    Public Property HasData As Boolean
    Public Sub SetColor(ByVal color As MxDrawXLib.MxDrawMcCmColor)
        mRecord.Color = color
    End Sub

End Class
