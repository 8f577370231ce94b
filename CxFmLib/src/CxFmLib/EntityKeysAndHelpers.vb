' Written for 008: small helpers and key holders its files call once or twice and no file holds.
' Keys that one file writes and another reads are joined to one value (e.g. a door's host-wall
' handle, 007's DoorWindowHoleKeys); keys with only one side here get a value named after them.
Imports MxDrawXLib

Namespace CxFmLib

    ''' <summary>Entity types the door/window recogniser collects as edges.</summary>
    Friend NotInheritable Class DbGraphicFilter
        Public Const enumCodeCurve As String = "LINE,ARC,LWPOLYLINE,CIRCLE"
    End Class

    ''' <summary>Custom-entity kinds filtered by name (DrawBoard's board outline lines).</summary>
    Friend Enum EntType
        _BoardLine
    End Enum

    Friend NotInheritable Class EnumEx
        Public Shared Function GetName(value As [Enum]) As String
            Return [Enum].GetName(value.GetType(), value)
        End Function
    End Class

    Friend NotInheritable Class BoardLine
        ''' <summary>The string a board outline line keeps its component kind under ("底板线").</summary>
        Public Const GetBoardLine_BoardLine_LineComponentId_ChName As String = "LineComponentId"
    End Class

    Friend NotInheritable Class FmCstDefine
        ''' <summary>Property of a cut line on a board outline.</summary>
        Public Const FmCloseLineCutProp As String = "FmCloseLineCutProp"
    End Class

    ''' <summary>
    ''' The axis-drawing window's open flag, which sends a drawing tool to axis drawing. No window of
    ''' this part sets it, so drawing goes to components.
    ''' </summary>
    Friend NotInheritable Class DrawAxisForm
        Public Shared isOpen As Boolean
    End Class

    ''' <summary>Synthetic mouse input, so the drawing control refreshes its dynamic drawing.</summary>
    Friend NotInheritable Class WinAPI
        Public Enum MouseActionType
            Move
        End Enum

        ''' <summary>Moves the cursor by (dx, dy), or to (dx, dy) when isAbsolute.</summary>
        Public Shared Sub ImitateMouseAction(action As MouseActionType, dx As Integer, dy As Integer, isAbsolute As Boolean)
            Dim p As System.Drawing.Point = Cursor.Position
            If isAbsolute Then
                Cursor.Position = New System.Drawing.Point(dx, dy)
            Else
                Cursor.Position = New System.Drawing.Point(p.X + dx, p.Y + dy)
            End If
        End Sub
    End Class

    ''' <summary>Point input by distance and angle from the last point.</summary>
    Friend NotInheritable Class EnumMcDynamicInputType
        Public Const CirCular As MCAD_DynamicInputType = MCAD_DynamicInputType.mcDynInputDistance Or MCAD_DynamicInputType.mcDynInputAngle
    End Class


    ''' <summary>XData of a door/window entity: its symbol's handle and its host wall's handle.</summary>
    Friend NotInheritable Class CxCptData
        Friend NotInheritable Class ComponentTypeParam
            Public Const name As String = RenraRio.DoorWindowHoleKeys.埃服服服叁
        End Class
        Friend NotInheritable Class MaterialParam
            Public Const name As String = RenraRio.DoorWindowHoleKeys.埃服服服拆
        End Class
    End Class

    Friend NotInheritable Class MaterialParam
        Public Const name As String = CxCptData.MaterialParam.name
    End Class

    ''' <summary>The text entity type; the column recogniser also tags its position texts under it.</summary>
    Friend NotInheritable Class Field
        Public Const Position As String = "TEXT"
    End Class

    Friend NotInheritable Class ETagged
        ''' <summary>XData application of the structural tags (GraphicFilterTagged).</summary>
        Public Const struct As String = "struct"
    End Class

    Friend NotInheritable Class CxTaggedStrings
        Public Const CxLineArcText As String = "CxLineArcText"
    End Class

    Friend NotInheritable Class TextObj
        Friend NotInheritable Class TEXT
            Public Const DName As String = "TEXT"
        End Class
    End Class

    Friend NotInheritable Class DefineEventName
        ''' <summary>The drawing control's custom event after a zoom.</summary>
        Public Const ZoomView As String = "ZoomView"
    End Class

    ''' <summary>
    ''' Registered the old CAD command set before SetClose's work. This program's commands run through
    ''' BelneVia.Command.ExcuteCmdManager, which needs no registering, so there is nothing to do.
    ''' </summary>
    Friend NotInheritable Class CommandObj
        Public Shared Sub CommandCollImp()
        End Sub
    End Class

    Friend NotInheritable Class ComponentInfo
        ''' <summary>Beam name prefixes that carry no span or size.</summary>
        Friend Enum ECompName
            KL
            NiuJiao
        End Enum
    End Class

    ''' <summary>Values a raft foundation's cut line keeps (CutBoard).</summary>
    Friend NotInheritable Class ParamName
        Public Const DisBulgeBase As String = "DisBulgeBase"
        Public Const PointBulgeStartPoint As String = "PointBulgeStartPoint"
        Public Const PointBulgeEndPoint As String = "PointBulgeEndPoint"
    End Class

    Friend NotInheritable Class ModStdCommandCm
        Public Const XDATA_ENTITY As String = "XDATA_ENTITY"
    End Class

    Friend NotInheritable Class ModStdCommCad
        ''' <summary>XData of a wall outline line holding the wall width (as CreateRaftFoundationBoard writes it).</summary>
        Public Const XDATA As String = DrawNameDefine.XDateWidth
        Public Const HATCH As String = "HATCH"
    End Class

    ''' <summary>Board drawing goes by lines (PutOnDrawingGeneral: 1 line, 2 arc, 3 circle, 4 rectangle).</summary>
    Friend Enum EDrawType
        Board = BelneVia.DrawType.Line
    End Enum

    Friend NotInheritable Class MxDrawConst
        Friend NotInheritable Class McExtendOption
            Public Const McExtendNone As MCAD_McExtendOption = MCAD_McExtendOption.mcExtendNone
        End Class
    End Class

    Friend NotInheritable Class EnumMcUiPrStatus
        Public Const McRTNORM As MCAD_McUiPrStatus = MCAD_McUiPrStatus.mcOk
    End Class

    ''' <summary>How a column was recognised; codes logged in Pole.PoleRecoWay beside the numbered ones the recognisers add.</summary>
    Friend Enum ERecoWay
        GetDataTextMoreThenEage = 3
        GetDataByHasDimLine = 4
        NoNamePoleReco = 7
        [Default] = 8
        RectSize = 52
        BeamNameAppend = 53
    End Enum

    ''' <summary>Component types and layer parts of the beam pick form.</summary>
    Friend NotInheritable Class DBLayerHelper
        Public Const PROP_BEAM As String = BelneVia.ComponentNameType.BeamType
        Public Const PoleColumnLayer As String = BelneVia.ComponentNameType.ColunmType
    End Class

    Friend NotInheritable Class TipBox
        Public Shared Sub Show(text As String)
            MsgBox(text, MsgBoxStyle.OkOnly, PubModule.g_strPromptTitle)
        End Sub
    End Class

    Friend NotInheritable Class CxFmFunctionLib
        Friend NotInheritable Class PubConst
            Friend NotInheritable Class FrameNum
                ''' <summary>Prefix of the drawing-region keys (007's LayerManager keys regions "_" &amp; id).</summary>
                Public Const PRE As String = "_"
            End Class
        End Class
    End Class

    Friend NotInheritable Class XDb
        Friend NotInheritable Class XDbSymbleType
            Public Const 基础梁 As String = BelneVia.ComponentNameType.JclType
        End Class
    End Class

End Namespace

Namespace RaldaZa.Constant
    Friend NotInheritable Class ConstXData
        ''' <summary>XData of an arc wall's centre angle (GeneralFunction).</summary>
        Public Const CencerAng As String = "CencerAng"
    End Class
End Namespace

Namespace CxFmFunctionLibraryNet
    ''' <summary>
    ''' Names of the model checks. The check that lists components without a drawing is not among the
    ''' sources' check names, so its name is hidden and no check matches it.
    ''' </summary>
    Friend NotInheritable Class CheckModelConfig
        Public Const NoDrawing As String = ""
    End Class
End Namespace

Namespace RaldaZa.MxBase.MxGraphic
    ''' <summary>
    ''' The board build rules (007's BoardProperty.CreateBoardRule choices) BuilderBoard tells apart:
    ''' boards between member centre lines, and boards associated with the members' inner edges.
    ''' </summary>
    Friend NotInheritable Class DrawModeConstants
        Public Const edgeModeIntersection As String = "中心线"
        Public Const edgeModeAssociate As String = "内边线"
    End Class
End Namespace
