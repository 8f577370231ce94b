Imports GraphicsMathLib
Imports CadLib

''' <summary>
''' Pairs a drawing element with its row and column; the indices are not checked here.
''' </summary>
Public Class RowColumInfo
    ''' <summary>
    ''' 内部index
    ''' </summary>
    Public IdIndex As Integer
    ''' <summary>
    ''' 元素
    ''' </summary>
    Public Obj As GraphicsBlock
    ''' <summary>
    ''' 行
    ''' </summary>
    Public RowIndex As Integer
    ''' <summary>
    ''' 列
    ''' </summary>
    Public ColumnIndex As Integer
End Class
