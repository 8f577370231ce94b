using System;
using System.Globalization;

namespace RaldaZa.NetExtension
{
    /// <summary>
    /// 字符串的数值判断、哈希与简单算式计算。
    /// </summary>
    public static class StringOperate
    {
        /// <summary>
        /// 字符串是否为数值（允许前后空白、正负号、小数点和指数）；null 或空白返回 false。
        /// </summary>
        public static bool IsNumeric(string text)
        {
            if (string.IsNullOrWhiteSpace(text)) return false;
            double value;
            return double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out value)
                   && !double.IsNaN(value) && !double.IsInfinity(value);
        }

        /// <summary>
        /// BKDR 字符串哈希（种子 131），结果为非负整数；null 返回 0。
        /// </summary>
        public static int GetBKDRHash(string text)
        {
            if (text == null) return 0;
            unchecked
            {
                uint hash = 0;
                foreach (char c in text)
                {
                    hash = hash * 131 + c;
                }
                return (int)(hash & 0x7FFFFFFF);
            }
        }

        /// <summary>
        /// 计算只含数字、四则运算符、乘方和括号的简单算式，比如 "(1+2)*3"。
        /// </summary>
        /// <param name="expression">算式文本</param>
        /// <param name="value">计算成功时为结果</param>
        /// <returns>算式能计算出有限数值时为 true</returns>
        public static bool CalcSimpleStrValue3(string expression, ref double value)
        {
            if (string.IsNullOrWhiteSpace(expression)) return false;
            try
            {
                object result = new CalcEngine.CalcEngine().Evaluate(expression);
                // 比较运算得到 bool，不是数值结果
                if (!(result is double)) return false;
                double d = (double)result;
                if (double.IsNaN(d) || double.IsInfinity(d)) return false;
                value = d;
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
