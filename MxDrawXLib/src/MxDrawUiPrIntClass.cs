/*
 * Handles an integer prompt through St. Bounds and default are stored there as numbers. go() runs
 * St.Run with St.NumberAnswer and the flag true, and value() turns St.Number back into an int
 * after go().
 */
namespace MxDrawXLib
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [TypeLibType((short) 2), ClassInterface(ClassInterfaceType.None), Guid("613C63C3-5614-443E-A420-6DF8009025A9")]
    public partial class MxDrawUiPrIntClass : IMxDrawUiPrInt, MxDrawUiPrInt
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
        /// Uses the same callback as the double prompt, except that the flag passed to
        /// St.NumberAnswer is true.
        /// </summary>
        [DispId(0x6002000d)]
        [return: ComAliasName("MxDrawXLib.MCAD_McUiPrStatus")]
        public virtual MCAD_McUiPrStatus go() => St.Run(a => St.NumberAnswer(a, true));
        /// <summary>
        /// The cast truncates toward zero, so a stored 3.7 gives 3 and -3.7 gives -3.
        /// </summary>
        [DispId(0x60030002)]
        public virtual int value() => (int)St.Number;
        /// <summary>
        /// The int bounds widen implicitly into St.Min and St.Max, so a range such as 1 to 10 is
        /// kept exactly.
        /// </summary>
        [DispId(0x60030003)]
        public virtual void setRange([In] int lMin, [In] int lMax) { St.Min = lMin; St.Max = lMax; }
        [DispId(0x60030004)]
        public virtual void setDefault([In] int def) { St.HasDefault = true; St.Default = def; }
    }
}
