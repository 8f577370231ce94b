/*
 * Restricts typing in a TextBox to a calculation formula of digits, an optional decimal point and
 * operator characters. Opening brackets are typed as a pair, with the caret placed between the
 * two. Each text change is checked by IsFormulaValid, which strips 【...】 remarks and hands the
 * rest to a FormalCount instance shared by all boxes. A failure shows a message through the box's
 * own ErrorProvider and turns the text red. Formula and GetFormulaValue run the same
 * strip-and-evaluate path and return empty text or NaN when it fails. AllowDecimal, AllowRemark
 * and OnlySimpleOperator only filter keystrokes, while AllowNegative is checked against the
 * evaluated value.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.ComponentModel;
using RaldaZa.Win32;

namespace RaldaZa.NetExtension.ControlEx
{

    /// <summary>
    /// 只支持数字与(，[，{，}，]，)运算符，且输入值可正可负的文本框
    /// </summary>
    public class TextBoxFormula : TextBox
    {
        public TextBoxFormula()
        {
            // Each instance owns its ErrorProvider; AllowNegative and AllowDecimal are set true to
            // match their DefaultValue attributes, while AllowRemark and OnlySimpleOperator stay
            // false.
            errText = new ErrorProvider();
            AllowNegative = true;
            AllowDecimal = true;
        }

        /// <summary>
        /// 是否允许输入计算式中的小数位，默认为允许。
        /// </summary>
        [DefaultValue(true)]
        [Description("指示计算式中是否允许输入小数位。")]
        public bool AllowDecimal
        {
            // Read only by the key filter, which blocks typing '.' when this is false; validation
            // itself does not consult it.
            get;
            set;
        }

        /// <summary>
        /// 是否允许输入计算式的计算值能否为负值。
        /// </summary>
        [Description("指示输入的计算式的计算值能否为负值。")]
        [DefaultValue(true)]
        public bool AllowNegative
        {
            get;
            set;
        }

        /// <summary>
        /// 是否允许输入备注。
        /// </summary>
        [DefaultValue(false)]
        [Description("指示计算式中是否允许输入“【XX】”类型的备注。")]
        public bool AllowRemark
        {
            // Enables F12 to insert 【】 and lets characters other than digits and operators through
            // the key filter, which is how remark text gets typed; remarks are stripped before
            // evaluation whatever this value is.
            get;
            set;
        }

        /// <summary>
        /// 取得或设置该控件的计算式文本。
        /// </summary>
        [Description("指示控件的计算式文本值。")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1065:DoNotRaiseExceptionsInUnexpectedLocations")]
        public string Formula
        {
            get
            {
                string tmpStr = null;
                if (IsFormulaValid(Text, ref tmpStr))
                {
                    // Returns Text unchanged, remarks included, when it is valid; any invalid or
                    // blank text gives an empty string, so callers cannot tell an empty box from
                    // an invalid one.
                    return Text;
                }
                
                return "";
            }
            set
            {
                // The value is trimmed first, and an invalid formula is ignored without notice,
                // leaving Text as it was.
                value = value.Trim();
                string tmpStr = null;
                if (IsFormulaValid(value, ref tmpStr))
                {
                    Text = value;
                }
            }
        }

        /// <summary>
        /// 是否只允许输入简单的运算符，仅支持“+”、“-”、“*”、“/”、“(”、“)”。
        /// </summary>
        [Description("是否只允许输入简单的运算符，即运算符仅支持“+”、“-”、“*”、“/”、“(”、“)”。")]
        [DefaultValue(false)]
        public bool OnlySimpleOperator
        {
            // When true, ^, [, ], { and } fail the operator test in OnKeyPress.
            get;
            set;
        }

        /// <summary>
        /// 返回该文本框中的值，如果错误则返回非数字值。包含备注。
        /// </summary>
        /// <returns></returns>
        public double GetFormulaValue()
        {
            string result = "";
            double tmpValue = 0;
            if (string.IsNullOrWhiteSpace(Text))
            {
                return double.NaN;
            }
            else
            {
                // The lazy pattern strips each remark on its own: '12【a】+3【b】' becomes '12+3',
                // whereas a greedy match would also remove the '+3' between the two remarks.
                string tmpSrc = Regex.Replace(Text, @"【.*?】", "");
                // The evaluator's message is discarded here; only the success flag and the value
                // are used.
                if (formulaEvaluate.CountStr(tmpSrc, ref tmpValue, ref result))
                {
                    if (!AllowNegative && tmpValue < 0)
                    {
                        return double.NaN;
                    }
                    else
                    {
                        return tmpValue;
                    }
                }
                else
                {
                    return double.NaN;
                }
            }
        }

        /// <summary>
        /// Static and readonly, so every box evaluates through the same FormalCount object.
        /// </summary>
        private static readonly FormalCount formulaEvaluate = new FormalCount();
        private ErrorProvider errText;
        private static readonly HashSet<char> hashSimpleOperator = new HashSet<char>() { '+', '-', '*', '/', '(', ')' };
        /// <summary>
        /// Extended operators, accepted by the key filter only while OnlySimpleOperator is false.
        /// </summary>
        private static readonly HashSet<char> hashExtendOperator = new HashSet<char>() { '^', '[', ']', '{', '}' };

        protected override void OnKeyDown(KeyEventArgs e)
        {
            // F11 replaces any selection with an empty pair of parentheses and moves the caret
            // back one character, so it sits inside the pair.
            if (e.KeyCode == Keys.F11)
            {
                this.SelectedText = "()";
                this.SelectionStart -= 1;
            }
            else
            {
                if (AllowRemark)
                {
                    if (e.KeyCode == Keys.F12)
                    {
                        this.SelectedText = "【】";
                        this.SelectionStart -= 1;
                    }
                }
            }
            base.OnKeyDown(e);
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            //屏蔽输入空格
            if (e.KeyChar == 32)
            {
                e.Handled = true;
            }
            else
            {
                if (e.KeyChar == '.')
                {
                    // A dot passes through to the TextBox when AllowDecimal is true.
                    if (!AllowDecimal)
                    {
                        e.Handled = true;
                    }
                }
                else
                {
                    // Digits and backspace (character 8) fall through to the default handling
                    // untouched.
                    if (Regex.IsMatch(e.KeyChar.ToString(), @"[0-9]") || Convert.ToInt32(e.KeyChar) == 8)
                    {

                    }
                    else
                    {
                        // Opening brackets are replaced by a bracket pair with the caret inside,
                        // and the keystroke is marked handled; other accepted operators, including
                        // closing brackets, are left for the TextBox to insert.
                        if (hashSimpleOperator.Contains(e.KeyChar) || (!OnlySimpleOperator && hashExtendOperator.Contains(e.KeyChar)))
                        {
                            switch (e.KeyChar)
                            {
                                case '(':
                                    this.SelectedText = "()";
                                    this.SelectionStart -= 1;
                                    e.Handled = true;
                                    break;
                                case '[':
                                    this.SelectedText = "[]";
                                    this.SelectionStart -= 1;
                                    e.Handled = true;
                                    break;
                                case '{':
                                    this.SelectedText = "{}";
                                    this.SelectionStart -= 1;
                                    e.Handled = true;
                                    break;
                                case '【':
                                    this.SelectedText = "【】";
                                    this.SelectionStart -= 1;
                                    e.Handled = true;
                                    break;
                            }
                        }
                        else
                        {
                            // Everything else is rejected unless AllowRemark is set, in which case
                            // it is typed as is; this includes extended operators while
                            // OnlySimpleOperator is true.
                            if (!AllowRemark)
                            {
                                e.Handled = true;
                            }
                        }
                    }
                }
            }

            base.OnKeyPress(e);
        }

        protected override void OnTextChanged(EventArgs e)
        {
            // An empty box clears the error icon without evaluating, so empty input is not flagged
            // even though IsFormulaValid treats it as invalid.
            if (Text.Length == 0)
            {
                errText.Clear();
            }
            else
            {
                string tmpErrMsg = null;
                if (IsFormulaValid(Text, ref tmpErrMsg))
                {
                    errText.Clear();
                    this.ForeColor = System.Drawing.SystemColors.WindowText;
                }
                else
                {
                    // The evaluator's message, or the fallback, is shown on the error icon, and
                    // the text stays red until a valid formula restores the system window-text
                    // colour.
                    errText.SetError(this, tmpErrMsg);
                    this.ForeColor = System.Drawing.Color.Red;
                }
            }
            base.OnTextChanged(e);
        }

        /// <summary>
        /// errMsg is written only on failure; callers pass null and read it when false is returned.
        /// </summary>
        private bool IsFormulaValid(string formula, ref string errMsg)
        {
            double tmpValue = 0;
            if (string.IsNullOrWhiteSpace(formula))
            {
                errMsg = "输入的计算式为空！";
                return false;
            }
            else
            {
                string tmpSrc = Regex.Replace(formula, @"【.*?】", "");
                if (formulaEvaluate.CountStr(tmpSrc, ref tmpValue, ref errMsg))
                {
                    // A negative result fails only when AllowNegative is false; zero always
                    // passes.
                    if (!AllowNegative && tmpValue < 0)
                    {
                        errMsg = "输入值不允许为负。";
                        return false;
                    }
                    else
                    {
                        return true;
                    }
                }
                else
                {
                    // A failed evaluation that leaves no message gets a generic one, so the
                    // ErrorProvider is not given an empty error.
                    if (string.IsNullOrEmpty(errMsg))
                    {
                        errMsg = "计算式输入有误。";
                    }
                    return false;
                }
            }
        }
    }
}
