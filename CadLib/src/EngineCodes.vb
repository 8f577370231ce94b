''' <summary>
''' Object kinds the map engine reports from GetObj; each equals the ObjCode of the CadLib block
''' that reads it (LineBlock 5, PolyLineExBlock 8, ...).
''' </summary>
Public Enum GraphyType
    Line = 5
    PolyLine = 8
    Arc = 11
    Point = 17
    Rect = 20
    Circle = 26
    TTFPoint = 41
    MultiLine = 60
    MultiArc = 61
    Area = 63
    Capital = 64
End Enum

''' <summary>Engine application mode. SetGraphyObj puts the engine in Draw (2).</summary>
Public Enum AppMode
    Draw = 2
End Enum

''' <summary>What a mouse drag does in the engine (its MouseFunc).</summary>
Public Enum MouseAction
    Sketch = 1
    Magnet = 2
    CutRect = 3
End Enum

''' <summary>What EditObj changes besides the values.</summary>
Public Enum EditType
    PenCode = 1
End Enum
