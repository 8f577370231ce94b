/*
 * Checks names registered directly under HKEY_CLASSES_ROOT by reading the default (unnamed) value
 * of each key. Both checks read the same registry location, and none of them writes to the
 * registry. GetMxOcxFilePath returns that value for the name in mxOcxName as text. IsExist, which
 * IsMxOcxExist calls for the same name, reports whether such a value is present.
 */
using Microsoft.Win32;

namespace RaldaZa.NetExtension
{
    public static class RegEdit
    {
        //mxocx 的注册文件名
        private static readonly string mxOcxName= "mxocx";

        /// <summary>
        /// 获取 mxocx 在注册表中登记的路径
        /// </summary>
        /// <returns>如果 mxOcx文件路径存在，则返回完整路径；否则空</returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static string GetMxOcxFilePath()
        {
            // Registry.GetValue returns null when the key is missing and the "" default when the
            // key exists without a default value, so both cases end up as "".
            object o = Registry.GetValue(@"HKEY_CLASSES_ROOT\" + mxOcxName, "", "");
            if (o == null)
            {
                return "";
            }
            return o.ToString();
        }


        /// <summary>
        /// 判断注册表项是否存在
        /// </summary>
        /// <param name="regName">注册表中的文件名</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static bool IsExist(string regName)
        {
            // Passing null as the default means a key that exists but has no default value also
            // yields null and counts as not existing.
            object o = Registry.GetValue(@"HKEY_CLASSES_ROOT\" + regName, "", null);
            return o != null;
        }

        /// <summary>
        /// 判断 mxocx 是否已注册
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static bool IsMxOcxExist()
        {
            return IsExist(mxOcxName);
        }
    }
}
