namespace MxDrawXLib
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Wrapper for the whole-number prompt. Its value, range and default are all 32-bit ints, so
    /// they can't carry fractions or anything beyond the int range.
    /// </summary>
    [ComImport, TypeLibType((short) 2), ClassInterface(ClassInterfaceType.None), Guid("613C63C3-5614-443E-A420-6DF8009025A9")]
    public class MxDrawUiPrIntClass : IMxDrawUiPrInt, MxDrawUiPrInt
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020004)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string keyWordPicked();
        [DispId(0x60020005), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool isKeyWordPicked([In, MarshalAs(UnmanagedType.BStr)] string matchKeyWord);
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
        /// <summary>
        /// The whole number the user entered. It is valid only once go() has reported a value.
        /// </summary>
        [DispId(0x60030002), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern int value();
        /// <summary>
        /// Sets the inclusive bounds for the whole number, with the minimum first and the maximum
        /// second.
        /// </summary>
        [DispId(0x60030003), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void setRange([In] int lMin, [In] int lMax);
        /// <summary>
        /// Sets the integer offered as the default. Its DispId comes after setRange here, unlike
        /// the order used in the other prompts.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030004)]
        public virtual extern void setDefault([In] int def);
    }
}
