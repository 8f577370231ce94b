/*
 * Handles a keyword prompt through St. go() runs St.Run with a callback that returns false for any
 * input, the same as the base prompt. value() returns St.Picked, the same string keyWordPicked()
 * gives. setDefault stores a default keyword in St.DefaultText before go().
 */
namespace MxDrawXLib
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ClassInterface(ClassInterfaceType.None), TypeLibType((short) 2), Guid("7829D46C-7A7F-4BBB-9F14-84A3D6CE4ABF")]
    public partial class MxDrawUiPrKeyWordClass : IMxDrawUiPrKeyWord, MxDrawUiPrKeyWord
    {
        [DispId(0x60020004)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual string keyWordPicked() => St.Picked;
        [DispId(0x60020005)]
        public virtual bool isKeyWordPicked([In, MarshalAs(UnmanagedType.BStr)] string matchKeyWord) => string.Equals(St.Picked, matchKeyWord, StringComparison.OrdinalIgnoreCase);
        [DispId(0x6002000a)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual MxDrawCustomEntity InitUserDraw([In, MarshalAs(UnmanagedType.BStr)] string sGuid) => St.InitUserDraw(sGuid);
        [DispId(0x6002000b)]
        public virtual void setExData([MarshalAs(UnmanagedType.Interface), In] MxDrawResbuf pVal) { St.ExData = pVal; }
        [DispId(0x6002000c)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual MxDrawResbuf getExData() => St.ExData;
        [DispId(0x6002000d)]
        [return: ComAliasName("MxDrawXLib.MCAD_McUiPrStatus")]
        public virtual MCAD_McUiPrStatus go() => St.Run(a => false);
        /// <summary>
        /// Returns the same string as keyWordPicked(), so isKeyWordPicked can test it without
        /// regard to case.
        /// </summary>
        [DispId(0x60030000)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual string value() => St.Picked;
        /// <summary>
        /// Writes St.DefaultText and leaves HasDefault alone, unlike the numeric prompts, which set
        /// both.
        /// </summary>
        [DispId(0x60030001)]
        public virtual void setDefault([MarshalAs(UnmanagedType.BStr), In] string def, [MarshalAs(UnmanagedType.BStr), In] string pszDefKeyPrompt) { St.DefaultText = def; }
    }
}
