// Stand-in for the MxDraw CAD control's COM library (MxDrawXLib): enums. The callers' files disagree
// on member names, so every name they use is an alias of the value it means there.
namespace MxDrawXLib
{
    public enum MCAD_McUiPrStatus
    {
        mcCanel = 0, mcCancel = 0, CadUiPrCancel = 0, MCAD_McUiPrStatus_RET_CANCEL = 0, MCAD_McUiPrStatus_Cancel = 0,
        MCAD_UiPr_Cancel = 0, McUiPrCancel = 0, kCancel = 0, McUiPr_CANCEL = 0, MxDrawPrCancel = 0,
        MCAD_UIPR_NORMAL = 0, // 008 CustomizeThreePoints reads this name as the cancel ("取消") answer
        mcOk = 1, McUiPr_STATUS_NORMAL = 1, K_DataIn = 1, MCAD_UIPR_POINT = 1, MXDRAW_PROMPTSTATUS_OK = 1,
        MCAD_McUiPrStatus_RET_OK = 1, MCAD_McUiPrStatus_Normal = 1, MCAD_UiPr_OK = 1, McUiPrOK = 1, MxDrawPrOK = 1,
        kNormal = 1, mcUiPrNormal = 1, UI_PRNORMAL = 1, mxcPrNormal = 1, McPrNormal = 1, McUiPrInput = 1,
        CadUiPrOthers = 1, // 008 GeneralFunction.2: a picked point arrives as CadUiPrOthers
        MCAD_McUiPrStatus_New_Keyword = 2, McUiPrKeyWord = 2, kKeyWord = 2, mcKeyWord = 2,
        mcNone = 3, MCAD_UiPr_EndInput = 3, CadUiPrNormal = 3, MCAD_UIPR_KEYWORD = 3 // an empty answer (Enter): input ended
    }

    public enum MCAD_McExtendOption
    {
        mcExtendNone = 0, Acad_NotExtend = 0, McExtendOptionNeither = 0, mcExtendNothing = 0, McOnBothOperands = 0,
        McIntExtPoly = 0,
        mcExtendThisEntity = 1, McExtendThis = 1, Acad_ExtendArg1Boundary = 1, MC_EXTEND_THIS_ENT = 1,
        mcExtendOtherEntity = 2, mcExtendOther = 2, Acad_ExtendArg2Boundary = 2,
        mcExtendBoth = 3, Acad_ExtendBothBoundary = 3, MC_EXTEND_BOTH = 3, McExtendArcIntArc = 3
    }

    public enum MCAD_LWEIGHT
    {
        mcLnWtByLayer = -1, mcLnWt000 = 0, MCAD_LWEIGHT_0_15MM = 15, mcLnWt030 = 30, MCAD_LWEIGHT_0_30mm = 30,
        MCAD_LW_30 = 30, mcadLnWt030 = 30, MxDrawLineWeight_035 = 35, mcLnWt050 = 50, MxDrawLineWeight_050 = 50,
        MCAD_LWEIGHT_0_50MM = 50, kLnWt050 = 50, Weight_50 = 50, kLnWt060 = 60
    }

    public enum MCAD_McSelect
    {
        mcSelectionSetWindow = 0, MCAD_McSelect_Window = 0, MCAD_Window = 0,
        mcSelectionSetCrossing = 1, kCrossing = 1,
        mcSelectionSetFence = 2,
        mcSelectionSetPrevious = 3,
        mcSelectionSetLast = 4,
        mcSelectionSetAll = 5,
        mcSelectionSetWindowPolygon = 6, McSelectPolygon = 6,
        mcSelectionSetCrossingPolygon = 7,
        mcSelectionSetUserSelect = 8, ssNormal = 8, McSelect_User = 8, MxDrawSelectObject = 8
    }

    public enum MCAD_COLOR
    {
        MCAD_COLOR_RED = 1, MxDrawRed = 1, MCAD_COLOR_GREEN = 3, MCAD_COLOR_BLUE = 5, MCAD_COLOR_WHITE = 7,
        mcByLayer = 256
    }

    public enum MCAD_DynamicInputType
    {
        mcDynInputNone = 0, MCAD_Dyn_NoDyn = 0, mccdStaticInput = 0,
        MCAD_DynamicInputType_On = 1, McUiDynamicInput_Cartesian = 1, MCAD_Dyn_XY = 1, MxDrawPoint = 1,
        McDynamicInput_WCS = 1, MCAD_DynamicInputOnlyPoint = 1, MCAD_DynamicInputType_Only = 1, MCAD_DYN_FIXED = 1,
        McDb_DynamicInputAllPoint = 1,
        mcDynInputDistance = 2, MCAD_DynamicInputType_TwoInputFields = 2, MCAD_IncludeDeltaInput = 2, kSecondPt = 2,
        mcDynInputAngle = 4
    }

    public enum MCAD_McHorizontalAlignment { mcHorizontalAlignmentLeft = 0, mcHorizontalAlignmentCenter = 1, mcHorizontalAlignmentRight = 2 }
    public enum MCAD_McVerticalAlignment { mcVerticalAlignmentBaseline = 0, mcVerticalAlignmentBottom = 1, mcVerticalAlignmentMiddle = 2, mcVerticalAlignmentTop = 3 }

    // Only named by `Imports` lines of the callers; no member of them is read.
    public enum MxDrawConstants { }
    public enum MxDrawDispCmdConstants { }
}
