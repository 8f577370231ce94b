/*
 * Defines the argument classes and handler delegates for the control's events, plus a sink class
 * that receives each event callback and forwards it to the owning AxMxDrawX. For each callback,
 * AxMxDrawXEventMulticaster puts the incoming parameters into a new argument object. It passes
 * that object, with the parent as sender, to the matching RaiseOn method on the parent. It then
 * copies selected fields back into the callback's ref parameters. That copy-back is the only way a
 * handler returns values such as pRet, pOk, extents or snap points to the caller; fields of
 * one-way events are never read after the raise.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
namespace AxMxDrawXLib
{
    #region _DMxDrawXEvents_ImplementCommandEventEvent

    /// <summary>
    /// Handler signature for the command event; sender is the AxMxDrawX itself, because the sink
    /// passes its parent as the sender argument.
    /// </summary>
    public delegate void _DMxDrawXEvents_ImplementCommandEventEventHandler(object sender, _DMxDrawXEvents_ImplementCommandEventEvent e);
    
    /// <summary>
    /// Carries the command id only; the sink never reads it back, so assigning iCommandId in a
    /// handler does not reach the caller.
    /// </summary>
    public class _DMxDrawXEvents_ImplementCommandEventEvent
    {
        public short iCommandId;
        public _DMxDrawXEvents_ImplementCommandEventEvent(short iCommandId)
        {
            this.iCommandId = iCommandId;
        }
    }
    #endregion
    #region _DMxDrawXEvents_InputPointToolTipEventEvent

    public delegate void _DMxDrawXEvents_InputPointToolTipEventEventHandler(object sender, _DMxDrawXEvents_InputPointToolTipEventEvent e);
    
    /// <summary>
    /// Two-way argument: pEntity is input only, while pToolTip starts as the caller's text and
    /// whatever a handler leaves in it is written back to the caller's ref string after the raise.
    /// </summary>
    public class _DMxDrawXEvents_InputPointToolTipEventEvent
    {
        public object pEntity;
        /// <summary>
        /// The copy-back applies no check, so a handler that assigns null here sends null back
        /// through the ref parameter.
        /// </summary>
        public string pToolTip;
        public _DMxDrawXEvents_InputPointToolTipEventEvent(object pEntity, string pToolTip)
        {
            this.pEntity = pEntity;
            this.pToolTip = pToolTip;
        }
    }
    #endregion
    #region _DMxDrawXEvents_MouseEventEvent

    public delegate void _DMxDrawXEvents_MouseEventEventHandler(object sender, _DMxDrawXEvents_MouseEventEvent e);
    
    /// <summary>
    /// lType, dX and dY describe the mouse event and are for handlers to read; lRet is the single
    /// field the sink copies back to the caller's ref int.
    /// </summary>
    public class _DMxDrawXEvents_MouseEventEvent
    {
        public int lType;
        public double dX;
        public double dY;
        /// <summary>
        /// Starts with the caller's incoming value, so if no handler assigns it, the caller gets
        /// that same value back.
        /// </summary>
        public int lRet;
        public _DMxDrawXEvents_MouseEventEvent(int lType, double dX, double dY, int lRet)
        {
            this.lType = lType;
            this.dX = dX;
            this.dY = dY;
            this.lRet = lRet;
        }
    }
    #endregion
    #region _DMxDrawXEvents_CustomEventEvent

    public delegate void _DMxDrawXEvents_CustomEventEventHandler(object sender, _DMxDrawXEvents_CustomEventEvent e);
    
    /// <summary>
    /// One-way: sEventName is never read back, so changes a handler makes are not seen by the
    /// caller.
    /// </summary>
    public class _DMxDrawXEvents_CustomEventEvent
    {
        public string sEventName;
        public _DMxDrawXEvents_CustomEventEvent(string sEventName)
        {
            this.sEventName = sEventName;
        }
    }
    #endregion
    #region _DMxDrawXEvents_DynWorldDrawEvent

    public delegate void _DMxDrawXEvents_DynWorldDrawEventHandler(object sender, _DMxDrawXEvents_DynWorldDrawEvent e);
    
    /// <summary>
    /// dX and dY are input coordinates, and pWorldDraw and pData are passed through as untyped
    /// object references; only pRet goes back to the caller.
    /// </summary>
    public class _DMxDrawXEvents_DynWorldDrawEvent
    {
        public double dX;
        public double dY;
        public object pWorldDraw;
        public object pData;
        /// <summary>
        /// Seeded from the caller's pRet; for example, if the caller passes 0 and no handler sets
        /// this field, 0 is returned.
        /// </summary>
        public int pRet;
        public _DMxDrawXEvents_DynWorldDrawEvent(double dX, double dY, object pWorldDraw, object pData, int pRet)
        {
            this.dX = dX;
            this.dY = dY;
            this.pWorldDraw = pWorldDraw;
            this.pData = pData;
            this.pRet = pRet;
        }
    }
    #endregion
    #region _DMxDrawXEvents_CustomEntity_ExplodeEvent

    public delegate void _DMxDrawXEvents_CustomEntity_ExplodeEventHandler(object sender, _DMxDrawXEvents_CustomEntity_ExplodeEvent e);
    
    /// <summary>
    /// Input is the entity and draw object; pRet is the only output, copied back after the raise.
    /// </summary>
    public class _DMxDrawXEvents_CustomEntity_ExplodeEvent
    {
        public object pCustomEntity;
        public object pDraw;
        public int pRet;
        public _DMxDrawXEvents_CustomEntity_ExplodeEvent(object pCustomEntity, object pDraw, int pRet)
        {
            this.pCustomEntity = pCustomEntity;
            this.pDraw = pDraw;
            this.pRet = pRet;
        }
    }
    #endregion
    #region _DMxDrawXEvents_CustomEntity_getGeomExtentsEvent

    public delegate void _DMxDrawXEvents_CustomEntity_getGeomExtentsEventHandler(object sender, _DMxDrawXEvents_CustomEntity_getGeomExtentsEvent e);
    
    /// <summary>
    /// All five numeric fields are two-way: the sink fills them from the caller's ref values and
    /// copies all five back. A handler should therefore assign every bound it means to report, and
    /// also pOk.
    /// </summary>
    public class _DMxDrawXEvents_CustomEntity_getGeomExtentsEvent
    {
        public object pCustomEntity;
        public double dMinX;
        public double dMinY;
        public double dMaxX;
        public double dMaxY;
        public int pOk;
        public _DMxDrawXEvents_CustomEntity_getGeomExtentsEvent(object pCustomEntity, double dMinX, double dMinY, double dMaxX, double dMaxY, int pOk)
        {
            this.pCustomEntity = pCustomEntity;
            this.dMinX = dMinX;
            this.dMinY = dMinY;
            this.dMaxX = dMaxX;
            this.dMaxY = dMaxY;
            this.pOk = pOk;
        }
    }
    #endregion
    #region _DMxDrawXEvents_CustomEntity_getGripPointsEvent

    public delegate void _DMxDrawXEvents_CustomEntity_getGripPointsEventHandler(object sender, _DMxDrawXEvents_CustomEntity_getGripPointsEvent e);
    
    /// <summary>
    /// Only pOk travels back; pCustomEntity is passed through as an object reference for the
    /// handler to work with.
    /// </summary>
    public class _DMxDrawXEvents_CustomEntity_getGripPointsEvent
    {
        public object pCustomEntity;
        public int pOk;
        public _DMxDrawXEvents_CustomEntity_getGripPointsEvent(object pCustomEntity, int pOk)
        {
            this.pCustomEntity = pCustomEntity;
            this.pOk = pOk;
        }
    }
    #endregion
    #region _DMxDrawXEvents_CustomEntity_getOsnapPointsEvent

    public delegate void _DMxDrawXEvents_CustomEntity_getOsnapPointsEventHandler(object sender, _DMxDrawXEvents_CustomEntity_getOsnapPointsEvent e);
    
    /// <summary>
    /// Of the nine fields, only pSnapPointsX, pSnapPointsY and pOk are copied back; changes to
    /// lOsnapMode or to the pick and last points are dropped.
    /// </summary>
    public class _DMxDrawXEvents_CustomEntity_getOsnapPointsEvent
    {
        public object pCustomEntity;
        public int lOsnapMode;
        public double dPickPointX;
        public double dPickPointY;
        public double dLastPointX;
        public double dLastPointY;
        /// <summary>
        /// Seeded from the caller's ref values, so a handler that leaves them alone returns those
        /// same values.
        /// </summary>
        public double pSnapPointsX;
        public double pSnapPointsY;
        public int pOk;
        public _DMxDrawXEvents_CustomEntity_getOsnapPointsEvent(object pCustomEntity, int lOsnapMode, double dPickPointX, double dPickPointY, double dLastPointX, double dLastPointY, double pSnapPointsX, double pSnapPointsY, int pOk)
        {
            this.pCustomEntity = pCustomEntity;
            this.lOsnapMode = lOsnapMode;
            this.dPickPointX = dPickPointX;
            this.dPickPointY = dPickPointY;
            this.dLastPointX = dLastPointX;
            this.dLastPointY = dLastPointY;
            this.pSnapPointsX = pSnapPointsX;
            this.pSnapPointsY = pSnapPointsY;
            this.pOk = pOk;
        }
    }
    #endregion
    #region _DMxDrawXEvents_CustomEntity_moveGripPointsAtEvent

    public delegate void _DMxDrawXEvents_CustomEntity_moveGripPointsAtEventHandler(object sender, _DMxDrawXEvents_CustomEntity_moveGripPointsAtEvent e);
    
    /// <summary>
    /// lGridIndex, dOffsetX and dOffsetY are inputs; only pRet is returned to the caller.
    /// </summary>
    public class _DMxDrawXEvents_CustomEntity_moveGripPointsAtEvent
    {
        public object pCustomEntity;
        public int lGridIndex;
        public double dOffsetX;
        public double dOffsetY;
        public int pRet;
        public _DMxDrawXEvents_CustomEntity_moveGripPointsAtEvent(object pCustomEntity, int lGridIndex, double dOffsetX, double dOffsetY, int pRet)
        {
            this.pCustomEntity = pCustomEntity;
            this.lGridIndex = lGridIndex;
            this.dOffsetX = dOffsetX;
            this.dOffsetY = dOffsetY;
            this.pRet = pRet;
        }
    }
    #endregion
    #region _DMxDrawXEvents_CustomEntity_transformByEvent

    public delegate void _DMxDrawXEvents_CustomEntity_transformByEventHandler(object sender, _DMxDrawXEvents_CustomEntity_transformByEvent e);
    
    /// <summary>
    /// pMatXform is passed through as an object reference and not read back; pOk is the only field
    /// returned.
    /// </summary>
    public class _DMxDrawXEvents_CustomEntity_transformByEvent
    {
        public object pCustomEntity;
        public object pMatXform;
        public int pOk;
        public _DMxDrawXEvents_CustomEntity_transformByEvent(object pCustomEntity, object pMatXform, int pOk)
        {
            this.pCustomEntity = pCustomEntity;
            this.pMatXform = pMatXform;
            this.pOk = pOk;
        }
    }
    #endregion
    #region _DMxDrawXEvents_CommandEndedEvent

    public delegate void _DMxDrawXEvents_CommandEndedEventHandler(object sender, _DMxDrawXEvents_CommandEndedEvent e);
    
    /// <summary>
    /// One-way notification: sCmdName is never read back.
    /// </summary>
    public class _DMxDrawXEvents_CommandEndedEvent
    {
        public string sCmdName;
        public _DMxDrawXEvents_CommandEndedEvent(string sCmdName)
        {
            this.sCmdName = sCmdName;
        }
    }
    #endregion
    #region _DMxDrawXEvents_CommandWillStartEvent

    public delegate void _DMxDrawXEvents_CommandWillStartEventHandler(object sender, _DMxDrawXEvents_CommandWillStartEvent e);
    
    /// <summary>
    /// Same layout as the command-ended argument but a distinct type with its own delegate, so a
    /// handler written for one cannot be attached to the other.
    /// </summary>
    public class _DMxDrawXEvents_CommandWillStartEvent
    {
        public string sCmdName;
        public _DMxDrawXEvents_CommandWillStartEvent(string sCmdName)
        {
            this.sCmdName = sCmdName;
        }
    }
    #endregion
    #region _DMxDrawXEvents_MxKeyDownEvent

    public delegate void _DMxDrawXEvents_MxKeyDownEventHandler(object sender, _DMxDrawXEvents_MxKeyDownEvent e);
    
    /// <summary>
    /// lVk is input; pRet is seeded from the caller and copied back after the raise.
    /// </summary>
    public class _DMxDrawXEvents_MxKeyDownEvent
    {
        public int lVk;
        public int pRet;
        public _DMxDrawXEvents_MxKeyDownEvent(int lVk, int pRet)
        {
            this.lVk = lVk;
            this.pRet = pRet;
        }
    }
    #endregion
    #region _DMxDrawXEvents_MxKeyUpEvent

    public delegate void _DMxDrawXEvents_MxKeyUpEventHandler(object sender, _DMxDrawXEvents_MxKeyUpEvent e);
    
    /// <summary>
    /// Mirrors the key-down argument, including the pRet copy-back, as a separate type.
    /// </summary>
    public class _DMxDrawXEvents_MxKeyUpEvent
    {
        public int lVk;
        public int pRet;
        public _DMxDrawXEvents_MxKeyUpEvent(int lVk, int pRet)
        {
            this.lVk = lVk;
            this.pRet = pRet;
        }
    }
    #endregion
    #region _DMxDrawXEvents_ObjectGripEditEvent

    public delegate void _DMxDrawXEvents_ObjectGripEditEventHandler(object sender, _DMxDrawXEvents_ObjectGripEditEvent e);
    
    /// <summary>
    /// One-way; lId is a 64-bit long, matching the Int64 the sink receives, so storing it narrows
    /// nothing.
    /// </summary>
    public class _DMxDrawXEvents_ObjectGripEditEvent
    {
        public long lId;
        public int iGridIndex;
        public _DMxDrawXEvents_ObjectGripEditEvent(long lId, int iGridIndex)
        {
            this.lId = lId;
            this.iGridIndex = iGridIndex;
        }
    }
    #endregion
    #region _DMxDrawXEvents_ObjectModifyedEvent

    public delegate void _DMxDrawXEvents_ObjectModifyedEventHandler(object sender, _DMxDrawXEvents_ObjectModifyedEvent e);
    
    /// <summary>
    /// One-way: lId and isErase are never read back, so handlers can only observe the change.
    /// </summary>
    public class _DMxDrawXEvents_ObjectModifyedEvent
    {
        public long lId;
        public bool isErase;
        public _DMxDrawXEvents_ObjectModifyedEvent(long lId, bool isErase)
        {
            this.lId = lId;
            this.isErase = isErase;
        }
    }
    #endregion
    #region _DMxDrawXEvents_SelectModifiedEvent

    public delegate void _DMxDrawXEvents_SelectModifiedEventHandler(object sender, _DMxDrawXEvents_SelectModifiedEvent e);
    
    /// <summary>
    /// One-way; pAryId and pModifyId are untyped object references handed over as received.
    /// </summary>
    public class _DMxDrawXEvents_SelectModifiedEvent
    {
        public object pAryId;
        public object pModifyId;
        public bool isAdd;
        public _DMxDrawXEvents_SelectModifiedEvent(object pAryId, object pModifyId, bool isAdd)
        {
            this.pAryId = pAryId;
            this.pModifyId = pModifyId;
            this.isAdd = isAdd;
        }
    }
    #endregion
    #region _DMxDrawXEvents_SetProgressBarEvent

    public delegate void _DMxDrawXEvents_SetProgressBarEventHandler(object sender, _DMxDrawXEvents_SetProgressBarEvent e);
    
    /// <summary>
    /// One-way: lRange and lPos are only reported to handlers, and nothing here relates lPos to
    /// lRange.
    /// </summary>
    public class _DMxDrawXEvents_SetProgressBarEvent
    {
        public int lRange;
        public int lPos;
        public _DMxDrawXEvents_SetProgressBarEvent(int lRange, int lPos)
        {
            this.lRange = lRange;
            this.lPos = lPos;
        }
    }
    #endregion
    #region _DMxDrawXEvents_SetTipCoordEvent

    public delegate void _DMxDrawXEvents_SetTipCoordEventHandler(object sender, _DMxDrawXEvents_SetTipCoordEvent e);
    
    /// <summary>
    /// One-way: sCoordTxt and the dX, dY, dZ values go to handlers and are not read back.
    /// </summary>
    public class _DMxDrawXEvents_SetTipCoordEvent
    {
        public string sCoordTxt;
        public double dX;
        public double dY;
        public double dZ;
        public _DMxDrawXEvents_SetTipCoordEvent(string sCoordTxt, double dX, double dY, double dZ)
        {
            this.sCoordTxt = sCoordTxt;
            this.dX = dX;
            this.dY = dY;
            this.dZ = dZ;
        }
    }
    #endregion
    #region _DMxDrawXEvents_SysVarChangedEvent

    public delegate void _DMxDrawXEvents_SysVarChangedEventHandler(object sender, _DMxDrawXEvents_SysVarChangedEvent e);
    
    /// <summary>
    /// One-way: carries only the variable name.
    /// </summary>
    public class _DMxDrawXEvents_SysVarChangedEvent
    {
        public string sVarName;
        public _DMxDrawXEvents_SysVarChangedEvent(string sVarName)
        {
            this.sVarName = sVarName;
        }
    }
    #endregion
    #region _DMxDrawXEvents_HyperlinkClickEvent

    public delegate void _DMxDrawXEvents_HyperlinkClickEventHandler(object sender, _DMxDrawXEvents_HyperlinkClickEvent e);
    
    /// <summary>
    /// pEntity, dX and dY are inputs; pRet is the only value a handler can return.
    /// </summary>
    public class _DMxDrawXEvents_HyperlinkClickEvent
    {
        public object pEntity;
        public double dX;
        public double dY;
        public int pRet;
        public _DMxDrawXEvents_HyperlinkClickEvent(object pEntity, double dX, double dY, int pRet)
        {
            this.pEntity = pEntity;
            this.dX = dX;
            this.dY = dY;
            this.pRet = pRet;
        }
    }
    #endregion
    #region _DMxDrawXEvents_CEExplodeEvent

    public delegate void _DMxDrawXEvents_CEExplodeEventHandler(object sender, _DMxDrawXEvents_CEExplodeEvent e);
    
    /// <summary>
    /// Same fields and pRet copy-back as the CustomEntity_Explode argument, but a separate type
    /// filled by the CEExplode callback.
    /// </summary>
    public class _DMxDrawXEvents_CEExplodeEvent
    {
        public object pCustomEntity;
        public object pDraw;
        public int pRet;
        public _DMxDrawXEvents_CEExplodeEvent(object pCustomEntity, object pDraw, int pRet)
        {
            this.pCustomEntity = pCustomEntity;
            this.pDraw = pDraw;
            this.pRet = pRet;
        }
    }
    #endregion
    #region _DMxDrawXEvents_CEgetGeomExtentsEvent

    public delegate void _DMxDrawXEvents_CEgetGeomExtentsEventHandler(object sender, _DMxDrawXEvents_CEgetGeomExtentsEvent e);
    
    /// <summary>
    /// Same five two-way fields as the CustomEntity_getGeomExtents argument; the CEgetGeomExtents
    /// callback copies all five back.
    /// </summary>
    public class _DMxDrawXEvents_CEgetGeomExtentsEvent
    {
        public object pCustomEntity;
        public double dMinX;
        public double dMinY;
        public double dMaxX;
        public double dMaxY;
        public int pOk;
        public _DMxDrawXEvents_CEgetGeomExtentsEvent(object pCustomEntity, double dMinX, double dMinY, double dMaxX, double dMaxY, int pOk)
        {
            this.pCustomEntity = pCustomEntity;
            this.dMinX = dMinX;
            this.dMinY = dMinY;
            this.dMaxX = dMaxX;
            this.dMaxY = dMaxY;
            this.pOk = pOk;
        }
    }
    #endregion
    #region _DMxDrawXEvents_GEgetGripPointsEvent

    public delegate void _DMxDrawXEvents_GEgetGripPointsEventHandler(object sender, _DMxDrawXEvents_GEgetGripPointsEvent e);
    
    /// <summary>
    /// Only pOk is returned; the GEgetGripPoints callback fills this type, not the CustomEntity
    /// grip-point one.
    /// </summary>
    public class _DMxDrawXEvents_GEgetGripPointsEvent
    {
        public object pCustomEntity;
        public int pOk;
        public _DMxDrawXEvents_GEgetGripPointsEvent(object pCustomEntity, int pOk)
        {
            this.pCustomEntity = pCustomEntity;
            this.pOk = pOk;
        }
    }
    #endregion
    #region _DMxDrawXEvents_CEgetOsnapPointsEvent

    public delegate void _DMxDrawXEvents_CEgetOsnapPointsEventHandler(object sender, _DMxDrawXEvents_CEgetOsnapPointsEvent e);
    
    /// <summary>
    /// Same copy-back rule as the CustomEntity osnap argument: only the two snap fields and pOk
    /// reach the caller.
    /// </summary>
    public class _DMxDrawXEvents_CEgetOsnapPointsEvent
    {
        public object pCustomEntity;
        public int lOsnapMode;
        public double dPickPointX;
        public double dPickPointY;
        public double dLastPointX;
        public double dLastPointY;
        public double pSnapPointsX;
        public double pSnapPointsY;
        public int pOk;
        public _DMxDrawXEvents_CEgetOsnapPointsEvent(object pCustomEntity, int lOsnapMode, double dPickPointX, double dPickPointY, double dLastPointX, double dLastPointY, double pSnapPointsX, double pSnapPointsY, int pOk)
        {
            this.pCustomEntity = pCustomEntity;
            this.lOsnapMode = lOsnapMode;
            this.dPickPointX = dPickPointX;
            this.dPickPointY = dPickPointY;
            this.dLastPointX = dLastPointX;
            this.dLastPointY = dLastPointY;
            this.pSnapPointsX = pSnapPointsX;
            this.pSnapPointsY = pSnapPointsY;
            this.pOk = pOk;
        }
    }
    #endregion
    #region _DMxDrawXEvents_CEmoveGripPointsAtEvent

    public delegate void _DMxDrawXEvents_CEmoveGripPointsAtEventHandler(object sender, _DMxDrawXEvents_CEmoveGripPointsAtEvent e);
    
    /// <summary>
    /// Only pRet is returned; the index and offsets are inputs.
    /// </summary>
    public class _DMxDrawXEvents_CEmoveGripPointsAtEvent
    {
        public object pCustomEntity;
        public int lGridIndex;
        public double dOffsetX;
        public double dOffsetY;
        public int pRet;
        public _DMxDrawXEvents_CEmoveGripPointsAtEvent(object pCustomEntity, int lGridIndex, double dOffsetX, double dOffsetY, int pRet)
        {
            this.pCustomEntity = pCustomEntity;
            this.lGridIndex = lGridIndex;
            this.dOffsetX = dOffsetX;
            this.dOffsetY = dOffsetY;
            this.pRet = pRet;
        }
    }
    #endregion
    #region _DMxDrawXEvents_CEtransformByEvent

    public delegate void _DMxDrawXEvents_CEtransformByEventHandler(object sender, _DMxDrawXEvents_CEtransformByEvent e);
    
    /// <summary>
    /// pOk is returned, while pMatXform is passed through without being read back.
    /// </summary>
    public class _DMxDrawXEvents_CEtransformByEvent
    {
        public object pCustomEntity;
        public object pMatXform;
        public int pOk;
        public _DMxDrawXEvents_CEtransformByEvent(object pCustomEntity, object pMatXform, int pOk)
        {
            this.pCustomEntity = pCustomEntity;
            this.pMatXform = pMatXform;
            this.pOk = pOk;
        }
    }
    #endregion
    #region _DMxDrawXEvents_CustomEntity_intersectWithEvent

    public delegate void _DMxDrawXEvents_CustomEntity_intersectWithEventHandler(object sender, _DMxDrawXEvents_CustomEntity_intersectWithEvent e);
    
    /// <summary>
    /// pOhterEntity is a second entity object and intType a 16-bit value, both inputs; pOk is the
    /// only field copied back.
    /// </summary>
    public class _DMxDrawXEvents_CustomEntity_intersectWithEvent
    {
        public object pCustomEntity;
        public object pOhterEntity;
        public Int16 intType;
        public int pOk;
        public _DMxDrawXEvents_CustomEntity_intersectWithEvent(object pCustomEntity, object pOhterEntity, Int16 intType, int pOk)
        {
            this.pCustomEntity = pCustomEntity;
            this.pOhterEntity = pOhterEntity;
            this.intType = intType;
            this.pOk = pOk;
        }
    }
    #endregion
    /// <summary>
    /// ClassInterfaceType.None stops a class interface from being generated, so callers reach this
    /// sink only through the event interface it implements. Each method is virtual, so a subclass
    /// can override how a single callback is forwarded.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public class AxMxDrawXEventMulticaster :  MxDrawXLib._DMxDrawXEvents

    {
        /// <summary>
        /// Receives every forwarded event. It is set once by the constructor and dereferenced in
        /// every callback, so it must be non-null before any event arrives, or the first callback
        /// throws NullReferenceException.
        /// </summary>
        private AxMxDrawX parent;
        
        public AxMxDrawXEventMulticaster(AxMxDrawX parent)
        {
            this.parent = parent;
        }
        public virtual void ImplementCommandEvent(System.Int16 iCommandId)
        {
            // A new argument object is built per call, so no argument object is shared between
            // callbacks.
            _DMxDrawXEvents_ImplementCommandEventEvent e = new _DMxDrawXEvents_ImplementCommandEventEvent(iCommandId);
            // The parent is both the target of the raise and the sender handlers see.
            parent.RaiseOnImplementCommandEvent(parent, e);
        }
        public virtual void InputPointToolTipEvent(object pEntity, ref System.String pToolTip)
        {
            // Seeded with the caller's tooltip so a handler sees the current text before changing
            // it.
            _DMxDrawXEvents_InputPointToolTipEventEvent e = new _DMxDrawXEvents_InputPointToolTipEventEvent(pEntity, pToolTip);
            parent.RaiseOnInputPointToolTipEvent(parent, e);
            // Runs only after the raise returns, so the handler's edit is handed back; if the
            // raise throws, this line is skipped and the caller's string keeps its old value.
            pToolTip = e.pToolTip;
        }
        public virtual void MouseEvent(System.Int32 lType, System.Double dX, System.Double dY, ref int lRet)
        {
            // Example: the caller passes lType 1, dX 2.5, dY 3.0 and lRet 0; a handler sets e.lRet
            // to 1, and the copy-back below hands 1 to the caller.
            _DMxDrawXEvents_MouseEventEvent e = new _DMxDrawXEvents_MouseEventEvent(lType, dX, dY, lRet);
            parent.RaiseOnMouseEvent(parent, e);
            lRet = e.lRet;
        }
        public virtual void CustomEvent(System.String sEventName)
        {
            // No copy-back follows, since sEventName arrives by value.
            _DMxDrawXEvents_CustomEventEvent e = new _DMxDrawXEvents_CustomEventEvent(sEventName);
            parent.RaiseOnCustomEvent(parent, e);
        }
        public virtual void DynWorldDraw(System.Double dX, System.Double dY, object pWorldDraw, object pData, ref int pRet)
        {
            _DMxDrawXEvents_DynWorldDrawEvent e = new _DMxDrawXEvents_DynWorldDrawEvent(dX, dY, pWorldDraw, pData, pRet);
            parent.RaiseOnDynWorldDraw(parent, e);
            // Only pRet is copied back; the two object arguments go in as references and are not
            // reassigned here.
            pRet = e.pRet;
        }
        public virtual void CustomEntity_Explode(object pCustomEntity, object pDraw, ref int pRet)
        {
            _DMxDrawXEvents_CustomEntity_ExplodeEvent e = new _DMxDrawXEvents_CustomEntity_ExplodeEvent(pCustomEntity, pDraw, pRet);
            parent.RaiseOnCustomEntity_Explode(parent, e);
            // Returns the handler's pRet, or the incoming value if no handler changed it.
            pRet = e.pRet;
        }
        public virtual void CustomEntity_getGeomExtents(object pCustomEntity, ref System.Double dMinX, ref System.Double dMinY, ref System.Double dMaxX, ref System.Double dMaxY, ref int pOk)
        {
            // Example: the caller passes bounds 0, 0, 0, 0 and pOk 0; a handler sets dMaxX to 10,
            // dMaxY to 5 and pOk to 1; after the five assignments below the caller sees 0, 0, 10,
            // 5 and 1.
            _DMxDrawXEvents_CustomEntity_getGeomExtentsEvent e = new _DMxDrawXEvents_CustomEntity_getGeomExtentsEvent(pCustomEntity, dMinX, dMinY, dMaxX, dMaxY, pOk);
            parent.RaiseOnCustomEntity_getGeomExtents(parent, e);
            dMinX = e.dMinX;
            dMinY = e.dMinY;
            dMaxX = e.dMaxX;
            dMaxY = e.dMaxY;
            pOk = e.pOk;
        }
        public virtual void CustomEntity_getGripPoints(object pCustomEntity, ref int pOk)
        {
            _DMxDrawXEvents_CustomEntity_getGripPointsEvent e = new _DMxDrawXEvents_CustomEntity_getGripPointsEvent(pCustomEntity, pOk);
            parent.RaiseOnCustomEntity_getGripPoints(parent, e);
            // pOk is the only value returned for grip points.
            pOk = e.pOk;
        }
        public virtual void CustomEntity_getOsnapPoints(object pCustomEntity, System.Int32 lOsnapMode, System.Double dPickPointX, System.Double dPickPointY, System.Double dLastPointX, System.Double dLastPointY, ref System.Double pSnapPointsX, ref System.Double pSnapPointsY, ref int pOk)
        {
            _DMxDrawXEvents_CustomEntity_getOsnapPointsEvent e = new _DMxDrawXEvents_CustomEntity_getOsnapPointsEvent(pCustomEntity, lOsnapMode, dPickPointX, dPickPointY, dLastPointX, dLastPointY, pSnapPointsX, pSnapPointsY, pOk);
            parent.RaiseOnCustomEntity_getOsnapPoints(parent, e);
            // Only the snap point and pOk are written back; lOsnapMode and the pick and last
            // points are by-value parameters, so the caller could not see changes to them.
            pSnapPointsX = e.pSnapPointsX;
            pSnapPointsY = e.pSnapPointsY;
            pOk = e.pOk;
        }
        public virtual void CustomEntity_moveGripPointsAt(object pCustomEntity, System.Int32 lGridIndex, System.Double dOffsetX, System.Double dOffsetY, ref int pRet)
        {
            _DMxDrawXEvents_CustomEntity_moveGripPointsAtEvent e = new _DMxDrawXEvents_CustomEntity_moveGripPointsAtEvent(pCustomEntity, lGridIndex, dOffsetX, dOffsetY, pRet);
            parent.RaiseOnCustomEntity_moveGripPointsAt(parent, e);
            // pRet returns the handler's result for the grip move; the index and offsets are not
            // sent back.
            pRet = e.pRet;
        }
        public virtual void CustomEntity_transformBy(object pCustomEntity, object pMatXform, ref int pOk)
        {
            _DMxDrawXEvents_CustomEntity_transformByEvent e = new _DMxDrawXEvents_CustomEntity_transformByEvent(pCustomEntity, pMatXform, pOk);
            parent.RaiseOnCustomEntity_transformBy(parent, e);
            // pOk is copied back; pMatXform is not reassigned.
            pOk = e.pOk;
        }
        public virtual void CommandEnded(System.String sCmdName)
        {
            _DMxDrawXEvents_CommandEndedEvent e = new _DMxDrawXEvents_CommandEndedEvent(sCmdName);
            // One-way callbacks such as this build the argument and raise it with no copy-back.
            parent.RaiseOnCommandEnded(parent, e);
        }
        public virtual void CommandWillStart(System.String sCmdName)
        {
            _DMxDrawXEvents_CommandWillStartEvent e = new _DMxDrawXEvents_CommandWillStartEvent(sCmdName);
            // One-way, like CommandEnded, but raised through its own RaiseOn method.
            parent.RaiseOnCommandWillStart(parent, e);
        }
        public virtual void MxKeyDown(System.Int32 lVk, ref int pRet)
        {
            _DMxDrawXEvents_MxKeyDownEvent e = new _DMxDrawXEvents_MxKeyDownEvent(lVk, pRet);
            parent.RaiseOnMxKeyDown(parent, e);
            // pRet is copied back, so a handler's value for this key reaches the caller.
            pRet = e.pRet;
        }
        public virtual void MxKeyUp(System.Int32 lVk, ref int pRet)
        {
            _DMxDrawXEvents_MxKeyUpEvent e = new _DMxDrawXEvents_MxKeyUpEvent(lVk, pRet);
            parent.RaiseOnMxKeyUp(parent, e);
            // Same pRet copy-back as MxKeyDown.
            pRet = e.pRet;
        }
        public virtual void InitComplete()
        {
            // InitComplete carries no data, so a plain EventArgs is raised.
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnInitComplete(parent, e);
        }
        public virtual void ObjectGripEdit(System.Int64 lId, System.Int32 iGridIndex)
        {
            _DMxDrawXEvents_ObjectGripEditEvent e = new _DMxDrawXEvents_ObjectGripEditEvent(lId, iGridIndex);
            // lId arrives as Int64 and is stored without conversion; nothing is copied back.
            parent.RaiseOnObjectGripEdit(parent, e);
        }
        public virtual void ObjectModifyed(System.Int64 lId, System.Boolean isErase)
        {
            _DMxDrawXEvents_ObjectModifyedEvent e = new _DMxDrawXEvents_ObjectModifyedEvent(lId, isErase);
            // One-way: handlers observe lId and isErase but cannot return anything.
            parent.RaiseOnObjectModifyed(parent, e);
        }
        public virtual void OpenFileComplete()
        {
            System.EventArgs e = new System.EventArgs();
            // Like InitComplete, raised with an empty EventArgs.
            parent.RaiseOnOpenFileComplete(parent, e);
        }
        public virtual void SelectModified(object pAryId, object pModifyId, System.Boolean isAdd)
        {
            _DMxDrawXEvents_SelectModifiedEvent e = new _DMxDrawXEvents_SelectModifiedEvent(pAryId, pModifyId, isAdd);
            // One-way; the two object references are forwarded as received.
            parent.RaiseOnSelectModified(parent, e);
        }
        public virtual void SetProgressBar(System.Int32 lRange, System.Int32 lPos)
        {
            _DMxDrawXEvents_SetProgressBarEvent e = new _DMxDrawXEvents_SetProgressBarEvent(lRange, lPos);
            // One-way progress report; no copy-back.
            parent.RaiseOnSetProgressBar(parent, e);
        }
        public virtual void SetTipCoord(System.String sCoordTxt, System.Double dX, System.Double dY, System.Double dZ)
        {
            _DMxDrawXEvents_SetTipCoordEvent e = new _DMxDrawXEvents_SetTipCoordEvent(sCoordTxt, dX, dY, dZ);
            // One-way; the coordinate text and values are only reported.
            parent.RaiseOnSetTipCoord(parent, e);
        }
        public virtual void SysVarChanged(System.String sVarName)
        {
            _DMxDrawXEvents_SysVarChangedEvent e = new _DMxDrawXEvents_SysVarChangedEvent(sVarName);
            // One-way; only the variable name is forwarded.
            parent.RaiseOnSysVarChanged(parent, e);
        }
        public virtual void HyperlinkClick(object pEntity, System.Double dX, System.Double dY, ref int pRet)
        {
            _DMxDrawXEvents_HyperlinkClickEvent e = new _DMxDrawXEvents_HyperlinkClickEvent(pEntity, dX, dY, pRet);
            parent.RaiseOnHyperlinkClick(parent, e);
            // pRet is copied back after the raise; pEntity and the coordinates are inputs.
            pRet = e.pRet;
        }
        public virtual void CEExplode(object pCustomEntity, object pDraw, ref int pRet)
        {
            _DMxDrawXEvents_CEExplodeEvent e = new _DMxDrawXEvents_CEExplodeEvent(pCustomEntity, pDraw, pRet);
            // The CE-prefixed callbacks mirror the CustomEntity_ ones but raise through their own
            // RaiseOn methods and argument types.
            parent.RaiseOnCEExplode(parent, e);
            pRet = e.pRet;
        }
        public virtual void CEgetGeomExtents(object pCustomEntity, ref System.Double dMinX, ref System.Double dMinY, ref System.Double dMaxX, ref System.Double dMaxY, ref int pOk)
        {
            _DMxDrawXEvents_CEgetGeomExtentsEvent e = new _DMxDrawXEvents_CEgetGeomExtentsEvent(pCustomEntity, dMinX, dMinY, dMaxX, dMaxY, pOk);
            parent.RaiseOnCEgetGeomExtents(parent, e);
            // All five values are copied back, as in CustomEntity_getGeomExtents.
            dMinX = e.dMinX;
            dMinY = e.dMinY;
            dMaxX = e.dMaxX;
            dMaxY = e.dMaxY;
            pOk = e.pOk;
        }
        public virtual void GEgetGripPoints(object pCustomEntity, ref int pOk)
        {
            _DMxDrawXEvents_GEgetGripPointsEvent e = new _DMxDrawXEvents_GEgetGripPointsEvent(pCustomEntity, pOk);
            // Raises the GE argument type; only pOk is returned.
            parent.RaiseOnGEgetGripPoints(parent, e);
            pOk = e.pOk;
        }
        public virtual void CEgetOsnapPoints(object pCustomEntity, System.Int32 lOsnapMode, System.Double dPickPointX, System.Double dPickPointY, System.Double dLastPointX, System.Double dLastPointY, ref System.Double pSnapPointsX, ref System.Double pSnapPointsY, ref int pOk)
        {
            _DMxDrawXEvents_CEgetOsnapPointsEvent e = new _DMxDrawXEvents_CEgetOsnapPointsEvent(pCustomEntity, lOsnapMode, dPickPointX, dPickPointY, dLastPointX, dLastPointY, pSnapPointsX, pSnapPointsY, pOk);
            parent.RaiseOnCEgetOsnapPoints(parent, e);
            // As in CustomEntity_getOsnapPoints, only the snap point and pOk come back.
            pSnapPointsX = e.pSnapPointsX;
            pSnapPointsY = e.pSnapPointsY;
            pOk = e.pOk;
        }
        public virtual void CEmoveGripPointsAt(object pCustomEntity, System.Int32 lGridIndex, System.Double dOffsetX, System.Double dOffsetY, ref int pRet)
        {
            _DMxDrawXEvents_CEmoveGripPointsAtEvent e = new _DMxDrawXEvents_CEmoveGripPointsAtEvent(pCustomEntity, lGridIndex, dOffsetX, dOffsetY, pRet);
            parent.RaiseOnCEmoveGripPointsAt(parent, e);
            // pRet is the single value returned for the grip move.
            pRet = e.pRet;
        }
        public virtual void CEtransformBy(object pCustomEntity, object pMatXform, ref int pOk)
        {
            _DMxDrawXEvents_CEtransformByEvent e = new _DMxDrawXEvents_CEtransformByEvent(pCustomEntity, pMatXform, pOk);
            parent.RaiseOnCEtransformBy(parent, e);
            // pOk is copied back; pMatXform passes through.
            pOk = e.pOk;
        }
        public virtual void CustomEntity_intersectWith(object pCustomEntity, object pOhterEntity, Int16 intType, ref int pOk)
        {
            _DMxDrawXEvents_CustomEntity_intersectWithEvent e = new _DMxDrawXEvents_CustomEntity_intersectWithEvent(pCustomEntity, pOhterEntity, intType, pOk);
            // Forwards both entities and intType; after the raise only pOk is written back, and it
            // stays at the caller's value if the raise throws.
            parent.RaiseOnCustomEntity_intersectWith(parent, e);
            pOk = e.pOk;
        }
    }
}
