''' <summary>
''' Holds one layer's display settings as public fields. New gives most of them a usable default,
''' but G3E_FNO, Name, LabelPos, LabelTrans and the brush colours keep the language default of 0 or
''' Nothing until the caller sets them.
''' </summary>
Public Class GLayer

    Public G3E_FNO As Integer
    Public Name As String
    Public Visiable As Boolean
    Public Selected As Boolean     'if the element is selected, this flag is set to true by Symbol class
    Public Writeable As Boolean
    Public Captured As Boolean 'if it is false, cannot be displayed in DrawObject
    Public MaxScale As Integer
    Public MinScale As Integer
    Public DataNeeded As Boolean  'this indicate whether the data is required to be loaded into display manager. For Biz ring, data is not needed.
    'if this flag is false, the geometry data is not gotten from database
    'while others can be retrieved by converting native geometry procedurely.
    'only when data is needed from displaymanager, this flag is set to false, geometry data will be retrieved from database
    Public UseLayerStyle As Boolean  'if this flag is true, the layer style is used for the symbol, if not Graphy settings are used for particular object
    'the settings are saved in db table G3E_SYMBOL_SETTINGS
    Public GraphyPenWidth As Integer
    Public GraphyPenColor As Integer
    Public BrushPattern As Integer
    Public BrushForeColor As Integer
    Public BrushBackColor As Integer
    Public GraphyFont As String         'textsymbol;
    Public GraphySize As Integer
    Public GraphySymbol As Integer
    Public GraphyFontColor As Integer
    Public NeedLabel As Boolean
    Public LabelFont As String
    Public LabelSize As Integer
    Public LabelColor As Integer
    Public LabelField As Integer        'primary key of G3E_ATTRIBUTE
    Public LabelPos As Integer
    Public LabelTrans As Integer
    Public LabelOverlap As Boolean    ' determin whether the label can overlap in same position
    Public LabelMinView As Integer
    Public Sub New()
        ' A new layer starts selected, visible, writeable and captured.
        Selected = True
        Visiable = True
        Writeable = True
        Captured = True
        ' MaxScale and MinScale default to the widest Integer range, so a new layer has no scale
        ' limit set.
        MaxScale = Integer.MaxValue
        MinScale = Integer.MinValue
        DataNeeded = True
        UseLayerStyle = True
        GraphyPenColor = 8421504
        GraphyPenWidth = 1
        BrushPattern = 0
        GraphyFont = "Arial"
        GraphySize = 12
        GraphySymbol = 74
        GraphyFontColor = 8421504
        NeedLabel = False
        LabelOverlap = False
        LabelColor = 16711680
        LabelField = 0
        LabelFont = ""
        LabelSize = 9
        LabelMinView = 1000

    End Sub
End Class
