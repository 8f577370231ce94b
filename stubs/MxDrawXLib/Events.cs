// Stand-in for the MxDraw CAD control's COM library (MxDrawXLib): the control's event interface, which
// 002's AxMxDrawXEventMulticaster implements and through which the database asks custom entities.
namespace MxDrawXLib
{
    public interface _DMxDrawXEvents
    {
        void ImplementCommandEvent(short iCommandId);
        void InputPointToolTipEvent(object pEntity, ref string pToolTip);
        void MouseEvent(int lType, double dX, double dY, ref int lRet);
        void CustomEvent(string sEventName);
        void DynWorldDraw(double dX, double dY, object pWorldDraw, object pData, ref int pRet);
        void CustomEntity_Explode(object pCustomEntity, object pDraw, ref int pRet);
        void CustomEntity_getGeomExtents(object pCustomEntity, ref double dMinX, ref double dMinY, ref double dMaxX, ref double dMaxY, ref int pOk);
        void CustomEntity_getGripPoints(object pCustomEntity, ref int pOk);
        void CustomEntity_getOsnapPoints(object pCustomEntity, int lOsnapMode, double dPickPointX, double dPickPointY, double dLastPointX, double dLastPointY, ref double pSnapPointsX, ref double pSnapPointsY, ref int pOk);
        void CustomEntity_moveGripPointsAt(object pCustomEntity, int lGridIndex, double dOffsetX, double dOffsetY, ref int pRet);
        void CustomEntity_transformBy(object pCustomEntity, object pMatXform, ref int pOk);
        void CommandEnded(string sCmdName);
        void CommandWillStart(string sCmdName);
        void MxKeyDown(int lVk, ref int pRet);
        void MxKeyUp(int lVk, ref int pRet);
        void InitComplete();
        void ObjectGripEdit(long lId, int iGridIndex);
        void ObjectModifyed(long lId, bool isErase);
        void OpenFileComplete();
        void SelectModified(object pAryId, object pModifyId, bool isAdd);
        void SetProgressBar(int lRange, int lPos);
        void SetTipCoord(string sCoordTxt, double dX, double dY, double dZ);
        void SysVarChanged(string sVarName);
        void HyperlinkClick(object pEntity, double dX, double dY, ref int pRet);
        void CEExplode(object pCustomEntity, object pDraw, ref int pRet);
        void CEgetGeomExtents(object pCustomEntity, ref double dMinX, ref double dMinY, ref double dMaxX, ref double dMaxY, ref int pOk);
        void GEgetGripPoints(object pCustomEntity, ref int pOk);
        void CEgetOsnapPoints(object pCustomEntity, int lOsnapMode, double dPickPointX, double dPickPointY, double dLastPointX, double dLastPointY, ref double pSnapPointsX, ref double pSnapPointsY, ref int pOk);
        void CEmoveGripPointsAt(object pCustomEntity, int lGridIndex, double dOffsetX, double dOffsetY, ref int pRet);
        void CEtransformBy(object pCustomEntity, object pMatXform, ref int pOk);
        void CustomEntity_intersectWith(object pCustomEntity, object pOhterEntity, short intType, ref int pOk);
    }
}
