/*
 * Exposes the members that every prompt class in this namespace shares: keyword lookup,
 * custom-entity setup, extra data and go(). Each one forwards to St. In this class, go() hands
 * St.Run a callback that returns false for whatever it receives.
 */
namespace MxDrawXLib
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [TypeLibType((short) 2), ClassInterface(ClassInterfaceType.None), Guid("02B9356B-D713-452C-B8B3-B13C20AE13F9")]
    public partial class MxDrawUiPrBaseClass : IMxDrawUiPrBase, MxDrawUiPrBase
    {
        [DispId(0x60020004)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual string keyWordPicked() => St.Picked;
        [DispId(0x60020005)]
        public virtual bool isKeyWordPicked([MarshalAs(UnmanagedType.BStr), In] string matchKeyWord) => string.Equals(St.Picked, matchKeyWord, StringComparison.OrdinalIgnoreCase);
        [DispId(0x6002000a)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual MxDrawCustomEntity InitUserDraw([MarshalAs(UnmanagedType.BStr), In] string sGuid) => St.InitUserDraw(sGuid);
        [DispId(0x6002000b)]
        public virtual void setExData([MarshalAs(UnmanagedType.Interface), In] MxDrawResbuf pVal) { St.ExData = pVal; }
        [DispId(0x6002000c)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual MxDrawResbuf getExData() => St.ExData;
        /// <summary>
        /// The lambda ignores its argument and returns false. This class has no value() getter, so
        /// only the keyword and extra-data members read anything back.
        /// </summary>
        [DispId(0x6002000d)]
        [return: ComAliasName("MxDrawXLib.MCAD_McUiPrStatus")]
        public virtual MCAD_McUiPrStatus go() => St.Run(a => false);
    }
}
