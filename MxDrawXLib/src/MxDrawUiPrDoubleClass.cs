/*
 * Handles a floating-point number prompt through St. go() wraps St.NumberAnswer in a lambda that
 * passes false as its second argument, while the integer prompt passes true. The two classes share
 * one answer routine, and their go() differs only in that flag. Defaults and ranges are stored on
 * St before go(), and value() reads St.Number after it.
 */
namespace MxDrawXLib
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("C7C985FE-6CD3-40F4-A943-E704C82D7C95"), ClassInterface(ClassInterfaceType.None), TypeLibType((short) 2)]
    public partial class MxDrawUiPrDoubleClass : IMxDrawUiPrDouble, MxDrawUiPrDouble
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
        /// The lambda passes the answer it receives straight to St.NumberAnswer and returns that
        /// call's result.
        /// </summary>
        [DispId(0x6002000d)]
        [return: ComAliasName("MxDrawXLib.MCAD_McUiPrStatus")]
        public virtual MCAD_McUiPrStatus go() => St.Run(a => St.NumberAnswer(a, false));
        /// <summary>
        /// This class sets HasDefault to true and never clears it, so a later call only replaces
        /// the stored number.
        /// </summary>
        [DispId(0x60030002)]
        public virtual void setDefault([In] double def) { St.HasDefault = true; St.Default = def; }
        [DispId(0x60030003)]
        public virtual void setRange([In] double dMin, [In] double dMax) { St.Min = dMin; St.Max = dMax; }
        [DispId(0x60030008)]
        public virtual double value() => St.Number;
    }
}
