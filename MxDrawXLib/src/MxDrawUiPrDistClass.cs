/*
 * Handles a distance prompt through St. setDefault and setRange store their numbers before go().
 * go() runs St.Run with St.DistAnswer as the callback, and value() then returns St.Number. The
 * keyword and extra-data members match those of the other prompt classes.
 */
namespace MxDrawXLib
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("CC86B28F-0EDC-42FF-A1EB-B5194A68E4F9"), TypeLibType((short) 2), ClassInterface(ClassInterfaceType.None)]
    public partial class MxDrawUiPrDistClass : IMxDrawUiPrDist, MxDrawUiPrDist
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
        [DispId(0x6002000d)]
        [return: ComAliasName("MxDrawXLib.MCAD_McUiPrStatus")]
        public virtual MCAD_McUiPrStatus go() => St.Run(St.DistAnswer);
        [DispId(0x60030000)]
        public virtual void setDefault([In] double def) { St.HasDefault = true; St.Default = def; }
        /// <summary>
        /// Returns St.Number as stored, with no conversion, unlike the integer prompt's value().
        /// </summary>
        [DispId(0x60030003)]
        public virtual double value() => St.Number;
        /// <summary>
        /// Stores both bounds as given without comparing them: Min always receives dMin and Max
        /// receives dMax, whatever order the caller uses.
        /// </summary>
        [DispId(0x60030004)]
        public virtual void setRange([In] double dMin, [In] double dMax) { St.Min = dMin; St.Max = dMax; }
    }
}
