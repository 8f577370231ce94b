using System;
using System.Collections.Generic;
using RaldaZa.NetExtension.CalcEngine;

namespace RaldaZa.Win32
{
    /// <summary>
    /// 计算式求值（TextBoxFormula 使用）：数字、+ - * / ^ 与三种括号 ( ) [ ] { }，括号须成对匹配。
    /// </summary>
    public class FormalCount
    {
        private static readonly Dictionary<char, char> dicBracket = new Dictionary<char, char>()
        {
            { ')', '(' }, { ']', '[' }, { '}', '{' }
        };

        /// <summary>
        /// 计算算式的值。
        /// </summary>
        /// <param name="formula">算式文本</param>
        /// <param name="value">成功时为计算结果</param>
        /// <param name="errMsg">失败时为错误信息</param>
        /// <returns>算式有效并得到有限数值时为 true</returns>
        public bool CountStr(string formula, ref double value, ref string errMsg)
        {
            if (string.IsNullOrWhiteSpace(formula))
            {
                errMsg = "输入的计算式为空！";
                return false;
            }

            // 三种括号须按种类成对嵌套，比如 "[(1+2)*3]" 有效，"(1+2]" 无效
            Stack<char> stack = new Stack<char>();
            foreach (char c in formula)
            {
                if (c == '(' || c == '[' || c == '{')
                {
                    stack.Push(c);
                }
                else if (dicBracket.ContainsKey(c))
                {
                    if (stack.Count == 0 || stack.Pop() != dicBracket[c])
                    {
                        errMsg = "计算式中的括号不匹配。";
                        return false;
                    }
                }
            }
            if (stack.Count > 0)
            {
                errMsg = "计算式中的括号不匹配。";
                return false;
            }

            string expr = formula.Replace('[', '(').Replace('{', '(').Replace(']', ')').Replace('}', ')');
            try
            {
                object result = new CalcEngine().Evaluate(expr);
                if (!(result is double) || double.IsNaN((double)result) || double.IsInfinity((double)result))
                {
                    errMsg = "计算式输入有误。";
                    return false;
                }
                value = (double)result;
                return true;
            }
            catch (Exception ex)
            {
                errMsg = ex.Message;
                return false;
            }
        }
    }
}
