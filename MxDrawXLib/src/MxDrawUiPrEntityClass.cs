/*
 * Handles an entity-selection prompt through St. setFilter stores a resbuf on St before go(), and
 * go() runs St.Run with St.EntityAnswer. Afterwards Entity() returns St.Entity and pickPoint()
 * returns St.PickPoint. The keyword and extra-data members work the same way as in the other
 * prompt classes.
 */
namespace MxDrawXLib
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [TypeLibType((short) 2), ClassInterface(ClassInterfaceType.None), Guid("DAB7F310-1519-4131-80AC-918B4564A213")]
    public partial class MxDrawUiPrEntityClass : IMxDrawUiPrEntity, MxDrawUiPrEntity
    {
        [DispId(0x60020004)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual string keyWordPicked() => St.Picked;
        [DispId(0x60020005)]
        public virtual bool isKeyWordPicked([MarshalAs(UnmanagedType.BStr), In] string matchKeyWord) => string.Equals(St.Picked, matchKeyWord, StringComparison.OrdinalIgnoreCase);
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
        public virtual MCAD_McUiPrStatus go() => St.Run(St.EntityAnswer);
        /// <summary>
        /// Returns St.PickPoint, which is read alongside Entity() after go().
        /// </summary>
        [DispId(0x60030002)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual MxDrawPoint pickPoint() => St.PickPoint;
        /// <summary>
        /// Assigns the reference given, so passing null leaves St.Filter null.
        /// </summary>
        [DispId(0x60030003)]
        public virtual void setFilter([MarshalAs(UnmanagedType.Interface), In] MxDrawResbuf pFilter) { St.Filter = pFilter; }
        [DispId(0x60030004)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual MxDrawEntity Entity() => St.Entity;
    }
}
