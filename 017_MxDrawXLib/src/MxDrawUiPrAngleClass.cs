namespace MxDrawXLib
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Runtime-callable wrapper for the angle prompt. Members have no managed body, and each call
    /// is routed to the COM object through the DispId it carries, so changing a DispId sends the
    /// call to a different native member.
    /// </summary>
    [ComImport, Guid("D8092AB4-A515-4AC6-AE0D-3776857D9097"), TypeLibType((short) 2), ClassInterface(ClassInterfaceType.None)]
    public class MxDrawUiPrAngleClass : IMxDrawUiPrAngle, MxDrawUiPrAngle
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020004)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string keyWordPicked();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020005)]
        public virtual extern bool isKeyWordPicked([MarshalAs(UnmanagedType.BStr), In] string matchKeyWord);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000a)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern MxDrawCustomEntity InitUserDraw([MarshalAs(UnmanagedType.BStr), In] string sGuid);
        [DispId(0x6002000b), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void setExData([MarshalAs(UnmanagedType.Interface), In] MxDrawResbuf pVal);
        [DispId(0x6002000c), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern MxDrawResbuf getExData();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000d)]
        [return: ComAliasName("MxDrawXLib.MCAD_McUiPrStatus")]
        public virtual extern MCAD_McUiPrStatus go();
        /// <summary>
        /// The picked angle. It can only be read meaningfully after go() has returned its status,
        /// and it is not set when a keyword was picked instead.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030002)]
        public virtual extern double value();
        /// <summary>
        /// Sets the default angle together with the prompt text that presents it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003000b)]
        public virtual extern void setDefault([In] double def, [In, MarshalAs(UnmanagedType.BStr)] string pszDefAngPrompt);
    }
}
