namespace MxDrawXLib
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Wrapper for the shared prompt base. Every typed prompt repeats these members with the same
    /// DispIds from 0x60020004 to 0x6002000d, so those IDs must stay in step across all the
    /// classes.
    /// </summary>
    [ComImport, TypeLibType((short) 2), ClassInterface(ClassInterfaceType.None), Guid("02B9356B-D713-452C-B8B3-B13C20AE13F9")]
    public class MxDrawUiPrBaseClass : IMxDrawUiPrBase, MxDrawUiPrBase
    {
        /// <summary>
        /// Returns the keyword the user chose. It is only meaningful when go() reports a keyword
        /// rather than a value.
        /// </summary>
        [DispId(0x60020004), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string keyWordPicked();
        [DispId(0x60020005), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool isKeyWordPicked([MarshalAs(UnmanagedType.BStr), In] string matchKeyWord);
        [DispId(0x6002000a), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern MxDrawCustomEntity InitUserDraw([MarshalAs(UnmanagedType.BStr), In] string sGuid);
        [DispId(0x6002000b), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void setExData([MarshalAs(UnmanagedType.Interface), In] MxDrawResbuf pVal);
        [DispId(0x6002000c), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern MxDrawResbuf getExData();
        /// <summary>
        /// Shows the prompt and blocks until the user answers. The returned status tells a value, a
        /// keyword and a cancel apart.
        /// </summary>
        [DispId(0x6002000d), MethodImpl(MethodImplOptions.InternalCall)]
        [return: ComAliasName("MxDrawXLib.MCAD_McUiPrStatus")]
        public virtual extern MCAD_McUiPrStatus go();
    }
}
