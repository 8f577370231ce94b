''' <summary>
''' Declares plain value-type records with public fields and no methods, plus one enum. Several
''' records are built from others: Angle and Data pair two UserPoint values, DataNew pairs two
''' UserPointNew values, and most records carry CadLib.PointDouble coordinates. Assigning a
''' structure copies its fields, so edits to a copy leave the source unchanged.
''' </summary>
Public Structure Angle
    Public Index As Integer
    Public m As Double
    Public LinePs1 As UserPoint
    Public LinePs2 As UserPoint
End Structure

Public Structure ArcShape
    Public OriginPt As CadLib.PointDouble
    Public Radius As Double
    Public StartAngle As Double
    Public EndAngle As Double
End Structure

Public Structure CloseInfo
    Public Obj As CadLib.GraphicsBlock
    Public fno As Integer
    Public fid As Long
End Structure

Public Structure Data
    Public Index As Integer
    Public LinePs1 As UserPoint
    Public LinePs2 As UserPoint
    Public Left As Boolean
    Public Right As Boolean
End Structure

''' <summary>
''' Unlike Data, both endpoints here are UserPointNew values, and each of those carries its own
''' Angle and GraphicsBlock.
''' </summary>
Public Structure DataNew
    Public index As Integer
    Public Tkey As Integer
    Public pt1 As UserPointNew
    Public pt2 As UserPointNew
    Public Left As Boolean
    Public Right As Boolean
    Public type As Integer
    Public width As Integer
End Structure

Public Structure GraphyInfo
    Public Len As Double
    Public Ang As Double
    Public pt1 As CadLib.PointDouble
    Public pt2 As CadLib.PointDouble
End Structure

Public Structure LineShape
    Public Pt1 As CadLib.PointDouble
    Public pt2 As CadLib.PointDouble
    Public Angle As Double
End Structure

Public Structure PLInfo
    Public ParentPt As CadLib.PointDouble
    Public childPt As CadLib.PointDouble
    Public plcount As Integer
End Structure

''' <summary>
''' Numbering starts at 1, so an unassigned QuadEnum variable holds 0, which matches none of the
''' named quadrants.
''' </summary>
Public Enum QuadEnum As Integer
    UPLeft = 1
    UPRight = 2
    DownLeft = 3
    DownRight = 4
End Enum

Public Structure UserPoint
    Public Index As Integer
    Public Pt As CadLib.PointDouble
    Public fid As Long
    Public fno As Integer
End Structure

Public Structure UserPointNew
    Public index As Integer
    Public Tkey As Integer
    Public pt As CadLib.PointDouble
    Public Angle As Double
    Public Obj As CadLib.GraphicsBlock
End Structure
