/*
 * Wraps System.Enum name lookups in generic helpers that return typed enum values.
 */
namespace RaldaZa.NetExtension
{
    using System;
    using System.Runtime.CompilerServices;

    public static class EnumExtension
    {
        /// <summary>
        /// Returns one value per declared name, in Enum.GetNames order, so aliases that share a
        /// value appear more than once.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static TEnum[] GetEnums<TEnum>() where TEnum : struct
        {
            string[] names = Enum.GetNames(typeof(TEnum));
            TEnum[] enums = new TEnum[names.Length];
            for (Int32 i = 0; i < names.Length; i++)
            {
                Enum.TryParse<TEnum>(names[i], out enums[i]);
            }
            return enums;
        }

        /// <summary>
        /// A name that Enum.Parse cannot match throws here, and the match is case-sensitive.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static TEnum Parse<TEnum>(String name) where TEnum : struct
        {
            return (TEnum)Enum.Parse(typeof(TEnum), name);
        }
    }
}
