/*
 * Holds a formula string together with the symbols it may use. Assigning Formula tests the text by
 * replacing every symbol name with "1" and passing the result to
 * StringOperate.CalcSimpleStrValue3. The text is stored only if that succeeds, and an empty value
 * clears it. The symbols live in a private list exposed through a read-only wrapper that reflects
 * later SetSymbols changes, and the constructor copies the caller's array into that list.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;


namespace RaldaZa.NetExtension.DataEx
{
    /// <summary>
    /// 表示数学运算的公式
    /// </summary>
    public class MathFormula
    {
        [Browsable(false)]
        public System.Collections.ObjectModel.ReadOnlyCollection<MathSymbol> SymbolItem
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return _symbolsItem; }
        }

        [DisplayName("公式")]
        public string Formula
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return _formula; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                value = value.Trim();
                if (value.Length == 0)
                {
                    _formula = "";
                }
                else if (SymbolItem == null)
                {
                    _formula = value;
                }
                else
                {
                    string trialFormula = value;
                    foreach (MathSymbol symbol in SymbolItem)
                    {
                        // Names are replaced in list order by plain text replacement, so a name
                        // that occurs inside another name is replaced there as well. With symbols
                        // "L" and "W", "L*W+2" is tested as "1*1+2".
                        trialFormula = trialFormula.Replace(symbol.Name, "1");
                    }
                    double dummy = 0d;
                    if (StringOperate.CalcSimpleStrValue3(trialFormula, ref dummy))
                    {
                        _formula = value;
                    }
                    else
                    {
                        throw new Exception("无效公式，请检查公式一些无效的关键字");
                    }
                }
            }
        }


        /// <summary>
        /// 使用参考的单位集合和特定含义的数学构造器;
        /// 注意符号由实体自行维护，不能使用参考的方式(这样才能避免意外修改)
        /// </summary>
        /// <param name="symbols">参考的单位集合，如果传null表示不考虑单位</param>
        /// <param name="formula">特定含义的数学构造器为空或者空白符表示没有公式</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public MathFormula(MathSymbol[] symbols, string formula = "")
        {
            lisSymbol = new System.Collections.Generic.List<MathSymbol>(0);
            _formula = "";
            // The constructor's formula is stored without the symbol check that the setter
            // applies.
            _formula = formula.Trim();
            // Created once over lisSymbol, so SymbolItem always reflects the list's current
            // contents.
            _symbolsItem = lisSymbol.AsReadOnly();
            if (symbols != null)
            {
                lisSymbol.Capacity = symbols.Length;
                // The array's elements are copied into the list, so later changes to the caller's
                // array do not affect this formula. The MathSymbol objects themselves are shared.
                lisSymbol.AddRange(symbols);
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override string ToString()
        {
            return ("Formula[" + _formula);
        }
        /// <summary>
        /// 设置公式中可以包含的符号集合
        /// </summary>
        /// <param name="symbols">包含的符号集合，传递null表示不支持任何符号</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        protected void SetSymbols(MathSymbol[] symbols)
        {
            // Refills the same list instead of replacing it, which keeps the read-only view valid.
            // The current formula is not re-checked against the new symbols.
            lisSymbol.Clear();
            if (symbols == null)
            {
                lisSymbol.TrimExcess();
            }
            else
            {
                lisSymbol.Capacity = symbols.Length;
                lisSymbol.AddRange(symbols);
            }
        }

        private readonly System.Collections.Generic.List<MathSymbol> lisSymbol;
        private string _formula;
        private readonly System.Collections.ObjectModel.ReadOnlyCollection<MathSymbol> _symbolsItem;

    }
}
