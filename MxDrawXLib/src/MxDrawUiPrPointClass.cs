/*
 * Handles a point prompt through St. setUseBasePt stores a flag in St.UseBase before go(). go()
 * runs St.Run with St.PointAnswer, and value() returns St.Point afterwards. The keyword,
 * custom-entity and extra-data members match those of the other prompt classes.
 */
namespace MxDrawXLib
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ClassInterface(ClassInterfaceType.None), Guid("CF44EC9F-20C3-447E-BD13-C8BDFCEAF7BF"), TypeLibType((short) 2)]
    public partial class MxDrawUiPrPointClass : IMxDrawUiPrPoint, MxDrawUiPrPoint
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
        public virtual MCAD_McUiPrStatus go() => St.Run(St.PointAnswer);
        [DispId(0x60030002)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual MxDrawPoint value() => St.Point;
        /// <summary>
        /// Stores isUse in St.UseBase; call it before go() so the flag is already in place when
        /// St.Run starts.
        /// </summary>
        [DispId(0x60030003)]
        public virtual void setUseBasePt([In] bool isUse) { St.UseBase = isUse; }
    }
}
