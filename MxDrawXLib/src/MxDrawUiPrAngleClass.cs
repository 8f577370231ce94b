/*
 * Handles an angle prompt for COM callers, and every member reads or writes a member of St.
 * setDefault and setExData store their values before go(). go() passes St.AngleAnswer to St.Run
 * and returns its status. value(), keyWordPicked() and getExData() read St.Number, St.Picked and
 * St.ExData after it.
 */
namespace MxDrawXLib
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("D8092AB4-A515-4AC6-AE0D-3776857D9097"), TypeLibType((short) 2), ClassInterface(ClassInterfaceType.None)]
    public partial class MxDrawUiPrAngleClass : IMxDrawUiPrAngle, MxDrawUiPrAngle
    {
        [DispId(0x60020004)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual string keyWordPicked() => St.Picked;
        /// <summary>
        /// Compares with OrdinalIgnoreCase, so "Yes" matches "YES". Two null strings compare equal,
        /// and null against any text gives false.
        /// </summary>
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
        [DispId(0x6002000d)]
        [return: ComAliasName("MxDrawXLib.MCAD_McUiPrStatus")]
        public virtual MCAD_McUiPrStatus go() => St.Run(St.AngleAnswer);
        [DispId(0x60030002)]
        public virtual double value() => St.Number;
        /// <summary>
        /// HasDefault is set together with Default, so a default of zero is still marked as
        /// present.
        /// </summary>
        [DispId(0x6003000b)]
        public virtual void setDefault([In] double def, [In, MarshalAs(UnmanagedType.BStr)] string pszDefAngPrompt) { St.HasDefault = true; St.Default = def; }
    }
}
