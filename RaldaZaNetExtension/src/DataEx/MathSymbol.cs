/*
 * Describes a named formula symbol with an editable description and a positive factor for
 * converting to a standard unit. The name and factor are fixed once the constructor accepts them.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;

namespace RaldaZa.NetExtension.DataEx
{
    public class MathSymbol
    {
        [Description("公式符号文本值")]
        public string Name
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return _name; }
        }

        [Description("公式符号含义描述")]
        public string Description
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return _description; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { _description = value; }
        }

        [Description("当前符号进行运算时，与标准计量单位进行换算的系数")]
        public double Factor
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return _factor; }
        }
        /// <summary>
        /// 构造数学符号
        /// </summary>
        /// <param name="name">数符的名称，用于参与公式构造</param>
        /// <param name="factor">数据的换算公式，比如1厘米=10毫米</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public MathSymbol(string name, double factor)
        {
            _name = "";
            _factor = 1d;
            // A null or whitespace name, or a factor that is zero, negative or NaN, throws. The
            // name is kept untrimmed.
            if (string.IsNullOrWhiteSpace(name))
            {
                throw new Exception("符号名称不可为 null or white space!");
            }
            else if (factor > 0d)
            {
                _name = name;
                _factor = factor;
            }
            else
                throw new Exception("符号换算系数必须为正数!");
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override string ToString()
        {
            // Produces three bracketed parts; for example, "[cm][][10]" when no description was
            // set, since concatenating a null string adds nothing.
            return ("[" + Name + "][" + Description + "][" + Factor.ToString() + "]");
        }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _description;
        private readonly string _name;
        private readonly double _factor;
    }
}
