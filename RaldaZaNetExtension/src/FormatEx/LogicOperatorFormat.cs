/*
 * Formats LogicOperatorType values as display text when passed as the provider to string.Format or
 * a similar call. GetFormat returns this object only when ICustomFormatter is asked for. Format
 * then sends logic operator values to MathEx.GetLogicOperatorDisplayText, turns null into an empty
 * string, and uses ToString for everything else.
 */
namespace RaldaZa.NetExtension.FormatEx {
    using System;

    /// <summary>针对逻辑表达式枚举值的格式化样式类</summary>
    public class LogicOperatorFormat : IFormatProvider, ICustomFormatter {
        /// <summary>判定是否实现指定的接口的对象,如果当前格式化类实现了需要的接口,则返回this,仅提供Format方法的接口</summary>
        /// <param name="formatType">要获取的格式化对象的对象类型</param>
        /// <returns>如果存在返回this</returns>
        /// <remarks>目前提供的格式化样式是:逻辑运算为空字符</remarks>
        public object GetFormat(Type formatType) {
            if (formatType == typeof(ICustomFormatter)) return this; //判断传入的类型是否是ICustomFormatter,若是，则返回本身
            return null;
        }

        /// <summary>格式化传入的enum样式,根据传入的类名和格式化字符串返回格式化好的文本</summary>
        /// <param name="format">格式字符串,暂无用处,预留的参数</param>
        /// <param name="arg">需要格式化的对象</param>
        /// <param name="formatProvider">提供自定义的样式</param>
        /// <returns>格式化后的字符串</returns>
        public string Format(string format, object arg, IFormatProvider formatProvider) {
            if (arg is LogicOperatorType) {
                return MathEx.GetLogicOperatorDisplayText((LogicOperatorType)arg);
            }
            // The format string is ignored in every branch, so "{0:X}" and "{0}" give the same
            // text.
            if (arg == null) return string.Empty;
            return arg.ToString(); //对于未知类型自动判断调用它自己的ToString()方法
        }
    }
}
