/*
 * Handles a text prompt through St. go() passes St.Run a lambda that copies whatever string it
 * receives into St.Text and returns true for every input. value() returns St.Text after go(). The
 * keyword and extra-data members match those of the other prompt classes.
 */
namespace MxDrawXLib
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("95C44C28-22E0-4823-8C98-C3C0DA41DA3B"), ClassInterface(ClassInterfaceType.None), TypeLibType((short) 2)]
    public partial class MxDrawUiPrStringClass : IMxDrawUiPrString, MxDrawUiPrString
    {
        [DispId(0x60020004)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual string keyWordPicked() => St.Picked;
        [DispId(0x60020005)]
        public virtual bool isKeyWordPicked([In, MarshalAs(UnmanagedType.BStr)] string matchKeyWord) => string.Equals(St.Picked, matchKeyWord, StringComparison.OrdinalIgnoreCase);
        [DispId(0x6002000a)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual MxDrawCustomEntity InitUserDraw([MarshalAs(UnmanagedType.BStr), In] string sGuid) => St.InitUserDraw(sGuid);
        [DispId(0x6002000b)]
        public virtual void setExData([MarshalAs(UnmanagedType.Interface), In] MxDrawResbuf pVal) { St.ExData = pVal; }
        [DispId(0x6002000c)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual MxDrawResbuf getExData() => St.ExData;
        /// <summary>
        /// Each call of the lambda overwrites St.Text, so if it runs more than once value() gives
        /// the last string passed. A null argument is stored as null.
        /// </summary>
        [DispId(0x6002000d)]
        [return: ComAliasName("MxDrawXLib.MCAD_McUiPrStatus")]
        public virtual MCAD_McUiPrStatus go() => St.Run(a => { St.Text = a; return true; });
        [DispId(0x60030002)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual string value() => St.Text;
    }
}
