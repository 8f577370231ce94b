/*
 * Stateless numeric helpers: Min/Max over a params array, rounding to a multiple, and conversions
 * between metres, millimetres and feet. It also maps between LogicOperatorType values and their
 * text forms using read-only lookup tables. dicLogicOperatorByText accepts several spellings per
 * operator for parsing, while dicLogicOperatorText gives one display text per operator. Every
 * display text is also a parse key, so text from GetLogicOperatorDisplayText parses back to the
 * same type.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Security.Cryptography.X509Certificates;

namespace RaldaZa.NetExtension
{
    public static class MathEx
    {
        /// <summary>
        /// 取最小值，空数组返回 0
        /// </summary>
        /// <param name="values">数组</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static double Min(params double[] values)
        {
            // A null array throws here; an empty array returns 0 instead of the double.MaxValue
            // seed, so 0 is also what a caller sees when there is nothing to compare.
            if (values.Length == 0)
                return 0;
            // The seed is beaten by any smaller element. NaN compares false, so NaN items never
            // replace it, and an all-NaN array returns double.MaxValue.
            double m = double.MaxValue;
            foreach (var item in values)
            {
                if (item < m)
                    m = item;
            }

            return m;
        }


        /// <summary>
        /// 取最大值，空数组返回 0
        /// </summary>
        /// <param name="values">数组</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static double Max(params double[] values)
        {
            if (values.Length == 0)
                return 0;

            // double.MinValue is the most negative finite double, so {-5, -2} returns -2; NaN
            // items never replace the seed.
            double m = double.MinValue;
            foreach (var item in values)
            {
                if (item > m)
                    m = item;
            }

            return m;
        }

        /// <summary>
        /// 按倍数向上取整
        /// </summary>
        /// <param name="value">数值</param>
        /// <param name="multiple">倍数</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static double Ceiling(double value, double multiple)
        {
            // C# % keeps the sign of value, so for a positive multiple a negative remainder is
            // shifted into [0, multiple): value -7 with multiple 3 gives -1, then 2.
            double remainder = value % multiple;
            if (remainder < 0)
                remainder += multiple;
            if (remainder == 0)
                return value;
            // Example: 7 with multiple 3 has remainder 1, giving 7 - 1 + 3 = 9, and -7 gives -7 -
            // 2 + 3 = -6. A multiple of 0 makes the remainder NaN, which fails both tests, so NaN
            // is returned.
            return value - remainder + multiple;
        }
        /// <summary>
        /// 按倍数向下取整
        /// </summary>
        /// <param name="value">数值</param>
        /// <param name="multiple">倍数</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static double Floor(double value, double multiple)
        {
            double remainder = value % multiple;
            if (remainder < 0)
                remainder += multiple;
            if (remainder == 0)
                return value;
            // Example: 7 with multiple 3 gives 6, and -7 gives -7 - 2 = -9; exact multiples such
            // as 6 are returned unchanged by the check above.
            return value - remainder;
        }

        //建立逻辑枚举
        private static readonly HashSet<LogicOperatorType> hashNumericLogicOperatorType = new HashSet<LogicOperatorType>() { LogicOperatorType.Equal, LogicOperatorType.NotEqual, LogicOperatorType.Less, LogicOperatorType.LessEqual, LogicOperatorType.Greater, LogicOperatorType.GreaterEqual };

        /// <summary>
        /// One display text per operator; None has no entry, so GetLogicOperatorDisplayText returns
        /// an empty string for it.
        /// </summary>
        private static readonly Dictionary<LogicOperatorType, string> dicLogicOperatorText =
            new Dictionary<LogicOperatorType, string>()
            {
                {LogicOperatorType.Equal, "=="},
                {LogicOperatorType.NotEqual, "!="},
                {LogicOperatorType.Greater, ">"},
                {LogicOperatorType.Less, "<"},
                {LogicOperatorType.GreaterEqual, ">="},
                {LogicOperatorType.LessEqual, "<="},
                {LogicOperatorType.BeginWith, StringEx.BeginWith},
                {LogicOperatorType.EndWith, StringEx.EndWith},
            };

        /// <summary>
        /// Lookups use the default case-sensitive comparer, so only the listed casings match:
        /// "Less" and "less" parse, but "LESS" falls through to None. The empty string maps
        /// explicitly to None.
        /// </summary>
        private static readonly Dictionary<string, LogicOperatorType> dicLogicOperatorByText =
            new Dictionary<string, LogicOperatorType>()
            {
                {"Equal", LogicOperatorType.Equal},
                {"==", LogicOperatorType.Equal},
                {"NotEqual", LogicOperatorType.NotEqual},
                {"!=", LogicOperatorType.NotEqual},
                {"Greater", LogicOperatorType.Greater},
                {">", LogicOperatorType.Greater},
                {"Less", LogicOperatorType.Less},
                {"less", LogicOperatorType.Less},
                {"<", LogicOperatorType.Less},
                {"GreaterEqual", LogicOperatorType.GreaterEqual},
                {">=", LogicOperatorType.GreaterEqual},
                {"LessEqual", LogicOperatorType.LessEqual},
                {"<=", LogicOperatorType.LessEqual},
                {"BeginWith", LogicOperatorType.BeginWith},
                {"beginwith", LogicOperatorType.BeginWith},
                {"begin", LogicOperatorType.BeginWith},
                {StringEx.BeginWith, LogicOperatorType.BeginWith},
                {"EndWith", LogicOperatorType.EndWith},
                {"endwith", LogicOperatorType.EndWith},
                {"ends", LogicOperatorType.EndWith},
                {StringEx.EndWith, LogicOperatorType.EndWith},
                {"", LogicOperatorType.None},
            };


        /// <summary>
        /// 由文本获取逻辑运算符类型
        /// </summary>
        /// <param name="logicOperator">逻辑计算表达式</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static LogicOperatorType GetLogicOperatorType(string logicOperator)
        {
            LogicOperatorType type = LogicOperatorType.None;
            // The initial None is overwritten by TryGetValue; a miss returns None, and a null
            // argument makes TryGetValue throw ArgumentNullException.
            return dicLogicOperatorByText.TryGetValue(logicOperator, out type) ? type : LogicOperatorType.None;
        }

        /// <summary>
        /// Inverse of GetLogicOperatorType for the eight types in dicLogicOperatorText: Greater
        /// gives "&gt;", which parses back to Greater.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static string GetLogicOperatorDisplayText(LogicOperatorType operatorType)
        {
            string text;
            if (dicLogicOperatorText.TryGetValue(operatorType, out text))
                return text;
            // Types with no entry in dicLogicOperatorText get empty text.
            return "";
        }

        /// <summary>
        /// 是否为数值比较运算符
        /// </summary>
        /// <param name="operatorType">逻辑计算表达式</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static bool IsNumLogicOperatorType(LogicOperatorType operatorType)
        {
            // True only for the six comparison types in the set; BeginWith, EndWith and None are
            // not numeric.
            return hashNumericLogicOperatorType.Contains(operatorType);
        }



        /// <summary>
        /// 米转英尺
        /// </summary>
        /// <param name="v">米（m）</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static double MeterToFoot(double v)
        {
            // 304.8 is millimetres per foot, so metres are first scaled to millimetres: 1 m gives
            // 1000 / 304.8 ≈ 3.2808 ft.
            return v * 1000 / 304.8;
        }
        /// <summary>
        /// 毫米转英尺
        /// </summary>
        /// <param name="v">mm</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static double MillimeterToFoot(double v)
        {
            return v / 304.8;
        }

        /// <summary>
        /// 英尺转米
        /// </summary>
        /// <param name="v">英尺</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static double FootToMeter(double v)
        {
            // Reverses MeterToFoot: 10 ft gives 3048 mm, then 3.048 m.
            return v * 304.8 / 1000;
        }

        /// <summary>
        /// 英尺转毫米
        /// </summary>
        /// <param name="v">英尺</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static double FootToMillimeter(double v)
        {
            return v * 304.8;
        }
    }
}
