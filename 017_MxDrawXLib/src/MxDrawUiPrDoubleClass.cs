namespace MxDrawXLib
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Wrapper for the floating-point number prompt. Here value() sits at 0x60030008 and not next
    /// to setRange, so each DispId has to come from this interface's own list.
    /// </summary>
    [ComImport, Guid("C7C985FE-6CD3-40F4-A943-E704C82D7C95"), ClassInterface(ClassInterfaceType.None), TypeLibType((short) 2)]
    public class MxDrawUiPrDoubleClass : IMxDrawUiPrDouble, MxDrawUiPrDouble
    {
        [DispId(0x60020004), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string keyWordPicked();
        [DispId(0x60020005), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool isKeyWordPicked([MarshalAs(UnmanagedType.BStr), In] string matchKeyWord);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000a)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern MxDrawCustomEntity InitUserDraw([MarshalAs(UnmanagedType.BStr), In] string sGuid);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000b)]
        public virtual extern void setExData([MarshalAs(UnmanagedType.Interface), In] MxDrawResbuf pVal);
        [DispId(0x6002000c), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern MxDrawResbuf getExData();
        [DispId(0x6002000d), MethodImpl(MethodImplOptions.InternalCall)]
        [return: ComAliasName("MxDrawXLib.MCAD_McUiPrStatus")]
        public virtual extern MCAD_McUiPrStatus go();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030002)]
        public virtual extern void setDefault([In] double def);
        /// <summary>
        /// Bounds the number the user may enter, with the minimum first and the maximum second.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030003)]
        public virtual extern void setRange([In] double dMin, [In] double dMax);
        /// <summary>
        /// Holds the entered number after go(). Read it only when the status shows that a value,
        /// not a keyword, was given.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030008)]
        public virtual extern double value();
    }
}
