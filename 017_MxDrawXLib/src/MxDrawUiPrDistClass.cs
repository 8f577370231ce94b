namespace MxDrawXLib
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Wrapper for the distance prompt. Its setDefault, value and setRange use DispIds in the
    /// 0x6003 block, which are numbered differently from the double prompt's, so the IDs must never
    /// be copied between the two classes.
    /// </summary>
    [ComImport, Guid("CC86B28F-0EDC-42FF-A1EB-B5194A68E4F9"), TypeLibType((short) 2), ClassInterface(ClassInterfaceType.None)]
    public class MxDrawUiPrDistClass : IMxDrawUiPrDist, MxDrawUiPrDist
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020004)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string keyWordPicked();
        [DispId(0x60020005), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool isKeyWordPicked([MarshalAs(UnmanagedType.BStr), In] string matchKeyWord);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000a)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern MxDrawCustomEntity InitUserDraw([MarshalAs(UnmanagedType.BStr), In] string sGuid);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000b)]
        public virtual extern void setExData([MarshalAs(UnmanagedType.Interface), In] MxDrawResbuf pVal);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000c)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern MxDrawResbuf getExData();
        [DispId(0x6002000d), MethodImpl(MethodImplOptions.InternalCall)]
        [return: ComAliasName("MxDrawXLib.MCAD_McUiPrStatus")]
        public virtual extern MCAD_McUiPrStatus go();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030000)]
        public virtual extern void setDefault([In] double def);
        [DispId(0x60030003), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern double value();
        /// <summary>
        /// Limits the accepted distance to the range from dMin to dMax. The order of the two
        /// arguments is minimum first, then maximum.
        /// </summary>
        [DispId(0x60030004), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void setRange([In] double dMin, [In] double dMax);
    }
}
