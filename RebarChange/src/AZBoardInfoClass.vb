' Holds the data gathered for slab reinforcement. BoardInfoClass groups, for one item, the
' surrounding board, beam, core-wall and independent profiles with its lines, texts, point and
' string attributes. BoardParam holds the raw collections of texts, lines, scope lines and
' profiles. The profile classes share BaseProfle, whose GetBegEndPoint lets callers read a
' polyline profile's first two vertices without knowing the concrete kind. All members are public
' fields with no checks, so whoever fills them decides what goes into each list.
Imports CadLib

Public Class BoardInfoClass
    ''' <summary>
    ''' Every list field here is created empty when the object is built; nothing in this class
    ''' filters duplicates.
    ''' </summary>
    Public BoardList As New List(Of BoardProfle)
    Public BeamList As New List(Of BeamProfle)
    Public CoreWallList As New List(Of CoreWallProfle)
    Public IndependentList As New List(Of IndependentProfle)
    ''' <summary>
    ''' Unlike the lists, these two profile references start as Nothing until assigned.
    ''' </summary>
    Public leftZZProfle As BaseProfle
    Public RightZZProfle As BaseProfle
    Public boardLine As PolyLineBlock
    Public textObj As TextData
    ''' <summary>
    ''' pt starts as a new point rather than Nothing, so callers can set its coordinates directly.
    ''' </summary>
    Public pt As New PointDouble
    Public bjName As String
    Public bjType As String
    Public bjBz As String
    Public bjSize As String
    Public bjTCType As String '板筋通长类型
    Public Direction As String '板筋方向
    Public bzfwLen1 As Double '标注范围线到板边线的垂直距离
    Public bzfwLen2 As Double '标注范围线末端到下一个标注范围线末端的距离
    Public Layout As String '布置形式：单层,双层，双层双向
    Public Loction As String '布置范围：基础底板,底面,中间,顶面
    Public bzfwLineObj As GraphicsBlock '板筋范围线
    '图层‘01-06 板-钢筋-布筋范围线的文字
    Public NumberText As TextObjectBlock
    '图层‘01-07 板-钢筋-非标注文字
    Public NonTextObjs As New List(Of TextObjectBlock)
    ''' <summary>
    ''' Created with all three flags False, so every default starts switched off.
    ''' </summary>
    Public UseDefaultValue As New UseDefaultValueClass
    '需要判断板填充计算走向
    Public JMBoardList As New List(Of BoardProfle)
End Class

Public Class UseDefaultValueClass
    Public LeftT As Boolean = False
    Public RightT As Boolean = False
    Public RebarBz As Boolean = False
End Class
Public Class TextData
    Public MxId As String
    Public textObj As TextObjectBlock
End Class
''' <summary>
''' Base for the four profile kinds. Id starts at 0, MxId at an empty string, and Profle is Nothing
''' until set.
''' </summary>
Public MustInherit Class BaseProfle
    Public Id As Long
    Public MxId As String = ""
    Public width As Double
    Public Profle As GraphicsBlock
    ''' <summary>
    ''' The base version leaves both points untouched; each derived class overrides it with the same
    ''' polyline read.
    ''' </summary>
    Public Overridable Sub GetBegEndPoint(ByRef BegPT As PointDouble, ByRef EndPT As PointDouble)

    End Sub
End Class
Public Class BoardProfle
    Inherits BaseProfle
    Public BoardRebarSize As Integer


    ''' <summary>
    ''' Copies vertex 0 into BegPT and vertex 1 into EndPT only when Profle is a PolyLineBlock; for
    ''' any other shape, or Nothing, both points keep what the caller passed. For example, ps
    ''' (0,0),(10,0),(10,5) gives (0,0) and (10,0), and later vertices are ignored.
    ''' </summary>
    Public Overrides Sub GetBegEndPoint(ByRef BegPT As PointDouble, ByRef EndPT As PointDouble)
        If TypeOf (Profle) Is PolyLineBlock Then
            Dim pl = CType(Profle, PolyLineBlock)
            BegPT.X = pl.ps(0).X
            BegPT.Y = pl.ps(0).Y
            EndPT.X = pl.ps(1).X
            EndPT.Y = pl.ps(1).Y
        End If
    End Sub
End Class
Public Class BeamProfle
    Inherits BaseProfle
    ''' <summary>
    ''' Same two-vertex read as BoardProfle.
    ''' </summary>
    Public Overrides Sub GetBegEndPoint(ByRef BegPT As PointDouble, ByRef EndPT As PointDouble)
        If TypeOf (Profle) Is PolyLineBlock Then
            Dim pl = CType(Profle, PolyLineBlock)
            BegPT.X = pl.ps(0).X
            BegPT.Y = pl.ps(0).Y
            EndPT.X = pl.ps(1).X
            EndPT.Y = pl.ps(1).Y
        End If
    End Sub
End Class

Public Class CoreWallProfle
    Inherits BaseProfle
    ''' <summary>
    ''' Same two-vertex read as BoardProfle.
    ''' </summary>
    Public Overrides Sub GetBegEndPoint(ByRef BegPT As PointDouble, ByRef EndPT As PointDouble)
        If TypeOf (Profle) Is PolyLineBlock Then
            Dim pl = CType(Profle, PolyLineBlock)
            BegPT.X = pl.ps(0).X
            BegPT.Y = pl.ps(0).Y
            EndPT.X = pl.ps(1).X
            EndPT.Y = pl.ps(1).Y
        End If
    End Sub
End Class
Public Class IndependentProfle
    Inherits BaseProfle
    ''' <summary>
    ''' Same two-vertex read as BoardProfle.
    ''' </summary>
    Public Overrides Sub GetBegEndPoint(ByRef BegPT As PointDouble, ByRef EndPT As PointDouble)
        If TypeOf (Profle) Is PolyLineBlock Then
            Dim pl = CType(Profle, PolyLineBlock)
            BegPT.X = pl.ps(0).X
            BegPT.Y = pl.ps(0).Y
            EndPT.X = pl.ps(1).X
            EndPT.Y = pl.ps(1).Y
        End If
    End Sub
End Class

''' <summary>
''' Plain containers, all created empty; TextCol keeps each text together with its MxId through
''' TextData.
''' </summary>
Public Class BoardParam
    Public TextCol As New List(Of TextData)
    Public LineCol As New List(Of GraphicsBlock)
    Public ScopeLineCol As New List(Of GraphicsBlock)

    Public CoreWallCol As New List(Of CoreWallProfle)
    Public IndependentCol As New List(Of IndependentProfle)
    Public BeamCol As New List(Of BeamProfle)
    Public BoardCol As New List(Of BoardProfle)
End Class
