''' <summary>
''' Enumerates selectable tools numbered from zero, with DefTool sharing SelectedTool's value of
''' zero.
''' </summary>
Public Enum ToolInfo
    SelectedTool
    PanTool
    LineTool
    PLineTool
    PointTool
    CustomTool
    TextTool
    RectTool
    EllipseTool
    ArcTool
    ObjectCut
    ObjectSplit
    ObjectBreak
    DefTool = SelectedTool
End Enum
