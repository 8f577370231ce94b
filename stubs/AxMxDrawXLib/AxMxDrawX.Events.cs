// Stand-in for the MxDraw CAD ActiveX control (AxMxDrawXLib.AxMxDrawX): its events, raised through 002's
// AxMxDrawXEventMulticaster.
using System;
namespace AxMxDrawXLib
{
    public partial class AxMxDrawX
    {
        public event _DMxDrawXEvents_ImplementCommandEventEventHandler ImplementCommandEvent;
        internal void RaiseOnImplementCommandEvent(object sender, _DMxDrawXEvents_ImplementCommandEventEvent e) => ImplementCommandEvent?.Invoke(sender, e);
        public event _DMxDrawXEvents_InputPointToolTipEventEventHandler InputPointToolTipEvent;
        internal void RaiseOnInputPointToolTipEvent(object sender, _DMxDrawXEvents_InputPointToolTipEventEvent e) => InputPointToolTipEvent?.Invoke(sender, e);
        public event _DMxDrawXEvents_MouseEventEventHandler MouseEvent;
        internal void RaiseOnMouseEvent(object sender, _DMxDrawXEvents_MouseEventEvent e) => MouseEvent?.Invoke(sender, e);
        public event _DMxDrawXEvents_CustomEventEventHandler CustomEvent;
        internal void RaiseOnCustomEvent(object sender, _DMxDrawXEvents_CustomEventEvent e) => CustomEvent?.Invoke(sender, e);
        public event _DMxDrawXEvents_DynWorldDrawEventHandler DynWorldDraw;
        internal void RaiseOnDynWorldDraw(object sender, _DMxDrawXEvents_DynWorldDrawEvent e) => DynWorldDraw?.Invoke(sender, e);
        public event _DMxDrawXEvents_CustomEntity_ExplodeEventHandler CustomEntity_Explode;
        internal void RaiseOnCustomEntity_Explode(object sender, _DMxDrawXEvents_CustomEntity_ExplodeEvent e) => CustomEntity_Explode?.Invoke(sender, e);
        public event _DMxDrawXEvents_CustomEntity_getGeomExtentsEventHandler CustomEntity_getGeomExtents;
        internal void RaiseOnCustomEntity_getGeomExtents(object sender, _DMxDrawXEvents_CustomEntity_getGeomExtentsEvent e) => CustomEntity_getGeomExtents?.Invoke(sender, e);
        public event _DMxDrawXEvents_CustomEntity_getGripPointsEventHandler CustomEntity_getGripPoints;
        internal void RaiseOnCustomEntity_getGripPoints(object sender, _DMxDrawXEvents_CustomEntity_getGripPointsEvent e) => CustomEntity_getGripPoints?.Invoke(sender, e);
        public event _DMxDrawXEvents_CustomEntity_getOsnapPointsEventHandler CustomEntity_getOsnapPoints;
        internal void RaiseOnCustomEntity_getOsnapPoints(object sender, _DMxDrawXEvents_CustomEntity_getOsnapPointsEvent e) => CustomEntity_getOsnapPoints?.Invoke(sender, e);
        public event _DMxDrawXEvents_CustomEntity_moveGripPointsAtEventHandler CustomEntity_moveGripPointsAt;
        internal void RaiseOnCustomEntity_moveGripPointsAt(object sender, _DMxDrawXEvents_CustomEntity_moveGripPointsAtEvent e) => CustomEntity_moveGripPointsAt?.Invoke(sender, e);
        public event _DMxDrawXEvents_CustomEntity_transformByEventHandler CustomEntity_transformBy;
        internal void RaiseOnCustomEntity_transformBy(object sender, _DMxDrawXEvents_CustomEntity_transformByEvent e) => CustomEntity_transformBy?.Invoke(sender, e);
        public event _DMxDrawXEvents_CommandEndedEventHandler CommandEnded;
        internal void RaiseOnCommandEnded(object sender, _DMxDrawXEvents_CommandEndedEvent e) => CommandEnded?.Invoke(sender, e);
        public event _DMxDrawXEvents_CommandWillStartEventHandler CommandWillStart;
        internal void RaiseOnCommandWillStart(object sender, _DMxDrawXEvents_CommandWillStartEvent e) => CommandWillStart?.Invoke(sender, e);
        public event _DMxDrawXEvents_MxKeyDownEventHandler MxKeyDown;
        internal void RaiseOnMxKeyDown(object sender, _DMxDrawXEvents_MxKeyDownEvent e) => MxKeyDown?.Invoke(sender, e);
        public event _DMxDrawXEvents_MxKeyUpEventHandler MxKeyUp;
        internal void RaiseOnMxKeyUp(object sender, _DMxDrawXEvents_MxKeyUpEvent e) => MxKeyUp?.Invoke(sender, e);
        public event EventHandler InitComplete;
        internal void RaiseOnInitComplete(object sender, EventArgs e) => InitComplete?.Invoke(sender, e);
        public event _DMxDrawXEvents_ObjectGripEditEventHandler ObjectGripEdit;
        internal void RaiseOnObjectGripEdit(object sender, _DMxDrawXEvents_ObjectGripEditEvent e) => ObjectGripEdit?.Invoke(sender, e);
        public event _DMxDrawXEvents_ObjectModifyedEventHandler ObjectModifyed;
        internal void RaiseOnObjectModifyed(object sender, _DMxDrawXEvents_ObjectModifyedEvent e) => ObjectModifyed?.Invoke(sender, e);
        public event EventHandler OpenFileComplete;
        internal void RaiseOnOpenFileComplete(object sender, EventArgs e) => OpenFileComplete?.Invoke(sender, e);
        public event _DMxDrawXEvents_SelectModifiedEventHandler SelectModified;
        internal void RaiseOnSelectModified(object sender, _DMxDrawXEvents_SelectModifiedEvent e) => SelectModified?.Invoke(sender, e);
        public event _DMxDrawXEvents_SetProgressBarEventHandler SetProgressBar;
        internal void RaiseOnSetProgressBar(object sender, _DMxDrawXEvents_SetProgressBarEvent e) => SetProgressBar?.Invoke(sender, e);
        public event _DMxDrawXEvents_SetTipCoordEventHandler SetTipCoord;
        internal void RaiseOnSetTipCoord(object sender, _DMxDrawXEvents_SetTipCoordEvent e) => SetTipCoord?.Invoke(sender, e);
        public event _DMxDrawXEvents_SysVarChangedEventHandler SysVarChanged;
        internal void RaiseOnSysVarChanged(object sender, _DMxDrawXEvents_SysVarChangedEvent e) => SysVarChanged?.Invoke(sender, e);
        public event _DMxDrawXEvents_HyperlinkClickEventHandler HyperlinkClick;
        internal void RaiseOnHyperlinkClick(object sender, _DMxDrawXEvents_HyperlinkClickEvent e) => HyperlinkClick?.Invoke(sender, e);
        public event _DMxDrawXEvents_CEExplodeEventHandler CEExplode;
        internal void RaiseOnCEExplode(object sender, _DMxDrawXEvents_CEExplodeEvent e) => CEExplode?.Invoke(sender, e);
        public event _DMxDrawXEvents_CEgetGeomExtentsEventHandler CEgetGeomExtents;
        internal void RaiseOnCEgetGeomExtents(object sender, _DMxDrawXEvents_CEgetGeomExtentsEvent e) => CEgetGeomExtents?.Invoke(sender, e);
        public event _DMxDrawXEvents_GEgetGripPointsEventHandler GEgetGripPoints;
        internal void RaiseOnGEgetGripPoints(object sender, _DMxDrawXEvents_GEgetGripPointsEvent e) => GEgetGripPoints?.Invoke(sender, e);
        public event _DMxDrawXEvents_CEgetOsnapPointsEventHandler CEgetOsnapPoints;
        internal void RaiseOnCEgetOsnapPoints(object sender, _DMxDrawXEvents_CEgetOsnapPointsEvent e) => CEgetOsnapPoints?.Invoke(sender, e);
        public event _DMxDrawXEvents_CEmoveGripPointsAtEventHandler CEmoveGripPointsAt;
        internal void RaiseOnCEmoveGripPointsAt(object sender, _DMxDrawXEvents_CEmoveGripPointsAtEvent e) => CEmoveGripPointsAt?.Invoke(sender, e);
        public event _DMxDrawXEvents_CEtransformByEventHandler CEtransformBy;
        internal void RaiseOnCEtransformBy(object sender, _DMxDrawXEvents_CEtransformByEvent e) => CEtransformBy?.Invoke(sender, e);
        public event _DMxDrawXEvents_CustomEntity_intersectWithEventHandler CustomEntity_intersectWith;
        internal void RaiseOnCustomEntity_intersectWith(object sender, _DMxDrawXEvents_CustomEntity_intersectWithEvent e) => CustomEntity_intersectWith?.Invoke(sender, e);
    }
}
