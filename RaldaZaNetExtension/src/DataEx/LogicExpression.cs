/*
 * Models one comparison such as A > 10 from a trimmed left operand, an operator and a trimmed
 * right operand. Every property assignment is checked by a Validate delegate fixed at
 * construction. The static CalculateValue evaluates a comparison: for numeric operators with a
 * numeric right side it first reduces the left side to a number, through CalculateExtremalFormula
 * for MAX/MIN text or through a shared DataTable's Compute, and then compares. Contains and
 * IsConflict relate two expressions on the same left operand: the first finds one implied by
 * another, the second finds pairs that clash. Equality, ordering, hashing and ToString all read
 * the same three fields.
 */
using System;
using System.Linq;
using System.Runtime.CompilerServices;

namespace RaldaZa.NetExtension.DataEx
{
    /// <summary>
    /// 表示逻辑表达式的最小单元(比如 A=2)
    /// </summary>
    public class LogicExpression : IComparable<LogicExpression>, IEquatable<LogicExpression>, IDeepClone<LogicExpression>
    {
        /// <summary>
        /// 表示左侧操作数，不可为null,不允许空白符
        /// </summary>
        public string LeftOperand
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return _leftOperand;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                string errMsg;
                // The validator sees the untrimmed value together with the current operator and
                // right operand, and only after it passes is the trimmed text stored. With the
                // default validator, a null or whitespace-only value fails here and throws an
                // Exception carrying the validator's message.
                if (validator(this, value, _operatorType, _rightOperand, out errMsg) == false) throw new Exception(errMsg);
                _leftOperand = value.Trim();
            }
        }

        /// <summary>
        /// 表示逻辑表达式的操作类型
        /// </summary>
        public LogicOperatorType OperatorType
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return _operatorType;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                string errMsg;
                // The proposed operator is checked against the current operands. Under the default
                // validator it fails when MathEx counts the new operator as numeric, it is neither
                // Equal nor NoEqual, and the right operand is not numeric.
                if (validator(this, _leftOperand, value, _rightOperand, out errMsg))
                    _operatorType = value;
                else
                    throw new Exception(errMsg);
            }
        }

        /// <summary>
        /// 表示右侧操作数,允许为空
        /// </summary>
        public string RightOperand
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return _rightOperand;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                // Unlike LeftOperand, the value is trimmed before validation, so the validator
                // sees the form that will be stored. A null value fails at Trim with
                // NullReferenceException before the validator runs.
                value = value.Trim();
                string errMsg;
                if (validator(this, _leftOperand, _operatorType, value, out errMsg))
                    _rightOperand = value;
                else
                    throw new Exception(errMsg);
            }
        }


        private string _leftOperand;
        private string _rightOperand;
        private LogicOperatorType _operatorType;
        /// <summary>
        /// Set once in a constructor. The LeftOperand, OperatorType and RightOperand setters all
        /// pass through it, and DeepClone hands it on to the copy.
        /// </summary>
        private readonly Validate validator;

        /// <summary>
        /// A single DataTable created by the static constructor, whose Compute method every call of
        /// the static CalculateValue uses to evaluate left-side arithmetic text.
        /// </summary>
        private static readonly System.Data.DataTable calcDt;


        [MethodImpl(MethodImplOptions.NoInlining)]
        static LogicExpression()
        {
            calcDt = new System.Data.DataTable();
        }
        /// <summary>
        /// 构造一个单一的逻辑表达式
        /// </summary>
        /// <param name="leftOperand">左侧被操作数</param>
        /// <param name="operateType">逻辑操作类型</param>
        /// <param name="rightOperand">右侧被操作数</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public LogicExpression(string leftOperand, LogicOperatorType operateType, string rightOperand)
        {
            // Fields get placeholder values before validation; DefaultValidate receives this but
            // does not use it.
            _leftOperand = "";
            _rightOperand = "";
            _operatorType = LogicOperatorType.None;
            string errMsg;
            // Validation runs on the raw arguments, so a whitespace-only left operand is rejected.
            // The values are trimmed only after they pass.
            if (DefaultValidate(this, leftOperand, operateType, rightOperand, out errMsg) == false) throw new Exception(errMsg);
            _leftOperand = leftOperand.Trim();
            _operatorType = operateType;
            _rightOperand = rightOperand.Trim();
            // Every later property assignment on this instance goes through DefaultValidate.
            validator = DefaultValidate;
        }

        /// <summary>
        /// 构造一个单一的逻辑表达式
        /// </summary>
        /// <param name="leftOperand">左侧被操作数</param>
        /// <param name="operateType">逻辑操作类型</param>
        /// <param name="rightOperand">右侧被操作数</param>
        /// <param name="validator">验证用户试图赋值是否正确</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public LogicExpression(string leftOperand, LogicOperatorType operateType, string rightOperand, Validate validator)
        {
            _leftOperand = "";
            _rightOperand = "";
            _operatorType = LogicOperatorType.None;
            // This constructor checks only that a validator was given. The initial operands and
            // operator are stored without being passed to it, so the supplied validator first runs
            // on a later property assignment.
            if (validator == null) throw new Exception("无字符串验证工具!");
            _leftOperand = leftOperand.Trim();
            _operatorType = operateType;
            _rightOperand = rightOperand.Trim();
            this.validator = validator;
        }

        /// <summary>
        /// 注意,如果试图计算不合法的比较运算会触发!<br/>
        /// 比如在 >或者< 的情况下不是数值类型就会触发
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool CalculateValue()
        {
            return CalculateValue(_leftOperand, _operatorType, _rightOperand);
        }

        /// <summary>
        /// Evaluates this expression's operator and right operand against a different left side,
        /// leaving the stored left operand unchanged. For example, with operator Greater and right
        /// "10", CalculateValue("12") gives true.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool CalculateValue(string leftOperand)
        {
            return CalculateValue(leftOperand, _operatorType, _rightOperand);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public int CompareTo(LogicExpression other)
        {
            // Ordering is by left operand first, then by right operand, then by operator enum
            // value. string.CompareTo is culture-sensitive, unlike the ordinal == used by Equals.
            int result = _leftOperand.CompareTo(other._leftOperand);
            if (result == 0)
            {
                double thisValue, otherValue;
                // Right operands compare as numbers when both parse, so "9" sorts before "10", an
                // order that string comparison would reverse. If either fails to parse, plain
                // string comparison decides.
                if (double.TryParse(_rightOperand, out thisValue) && double.TryParse(other._rightOperand, out otherValue))
                    result = thisValue.CompareTo(otherValue);
                else
                    result = _rightOperand.CompareTo(other._rightOperand);
                if (result == 0) result = _operatorType.CompareTo(other._operatorType);
            }
            return result;
        }

        /// <summary>
        /// 判断另外一个逻辑表达式是否被存储的逻辑表达式包含，用以减少冗余的判定
        /// 比如哪个真表达式大于10，显然大于20的条件会被大于10的真表达式包含，因此没有必要重复存储
        /// </summary>
        /// <param name="other"></param>
        /// <returns></returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool Contains(LogicExpression other)
        {
            // This is reference equality only, since the class defines no == operator. A different
            // object with equal fields is caught by the check below.
            if (this == other) return true;
            // Expressions on different left operands never contain each other.
            if (_leftOperand != other._leftOperand) return false;
            // The remaining cases compare the right operands and, for the ordering operators and
            // NoEqual, also the other expression's operator.
            if (_operatorType == other._operatorType && _rightOperand == other._rightOperand) return true;
            switch (_operatorType)
            {
                case LogicOperatorType.Less:
                    return ((other._operatorType == LogicOperatorType.Less || other._operatorType == LogicOperatorType.LessOrEqual || other._operatorType == LogicOperatorType.Equal) && Convert.ToDouble(other._rightOperand) < Convert.ToDouble(_rightOperand));
                case LogicOperatorType.LessOrEqual:
                    // The inclusive bound also accepts an equal limit, so "A <= 10" contains "A <
                    // 10" and "A == 10".
                    return ((other._operatorType == LogicOperatorType.Less || other._operatorType == LogicOperatorType.LessOrEqual || other._operatorType == LogicOperatorType.Equal) && Convert.ToDouble(other._rightOperand) <= Convert.ToDouble(_rightOperand));
                case LogicOperatorType.Greater:
                    // Mirror of the Less case: "A > 10" contains "A >= 15" and "A == 12" but not
                    // "A == 10".
                    return ((other._operatorType == LogicOperatorType.Greater || other._operatorType == LogicOperatorType.GreaterOrEqual || other._operatorType == LogicOperatorType.Equal) && Convert.ToDouble(other._rightOperand) > Convert.ToDouble(_rightOperand));
                case LogicOperatorType.GreaterOrEqual:
                    // The inclusive bound accepts an equal limit, so "A >= 10" contains "A > 10"
                    // and "A == 10".
                    return ((other._operatorType == LogicOperatorType.Greater || other._operatorType == LogicOperatorType.GreaterOrEqual || other._operatorType == LogicOperatorType.Equal) && Convert.ToDouble(other._rightOperand) >= Convert.ToDouble(_rightOperand));
                case LogicOperatorType.Contain:
                    // The result is true when the other right operand's text includes this one's,
                    // e.g. "b" and "abc".
                    return (other._rightOperand.Contains(_rightOperand));
                // "A != 3" contains "A == 5", because any value equal to 5 is not 3. Paired with
                // "A == 3", or with any operator other than Equal, the result is false.
                case LogicOperatorType.NoEqual:
                    if (other._operatorType == LogicOperatorType.Equal)
                        return (_rightOperand != other._rightOperand);
                    else
                        return false;
                // Every other operator, Equal and NoContain included, contains only an expression
                // with the same operator and right operand, which the earlier check has already
                // accepted.
                default:
                    return false;//暂不判断Equal相等得特殊情况.
            }
        }

        /// <summary>
        /// 根据当前数据深拷贝出一个新的数据实例
        /// </summary>
        /// <returns></returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public LogicExpression DeepClone()
        {
            // Goes through the constructor that takes a validator, so the copy keeps this
            // instance's validator and its values are copied without being validated again.
            // Strings are immutable, so sharing them is enough for a deep copy.
            return new LogicExpression(_leftOperand, _operatorType, _rightOperand, validator);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public string GetLogicFormula(string leftOperandWithoutSymbol)
        {
            // Either side being empty gives an empty formula, as does an operator not listed
            // below. The argument replaces the stored left operand; for example, "A" with Greater
            // and right "10" yields "A>10".
            if (string.IsNullOrEmpty(leftOperandWithoutSymbol) || string.IsNullOrEmpty(_rightOperand)) return "";
            switch (this.OperatorType)
            {
                case LogicOperatorType.Greater:
                    return leftOperandWithoutSymbol + ">" + _rightOperand;
                case LogicOperatorType.GreaterOrEqual:
                    return leftOperandWithoutSymbol + ">=" + _rightOperand;
                case LogicOperatorType.Equal:
                    // A numeric right operand gives a plain comparison such as "A==5". Otherwise
                    // the whole call text is wrapped in double quotes: right "abc" gives
                    // A.Equals(abc) inside quotes, with the right operand itself left unquoted.
                    if (StringOperate.IsNumeric(_rightOperand))//如果是数值我们直接使用相等号
                    {
                        return (leftOperandWithoutSymbol + "==" + _rightOperand);
                    }
                    else
                    {
                        return ("\"" + leftOperandWithoutSymbol + ".Equals(" + _rightOperand + ")\"");
                    }
                case LogicOperatorType.NoEqual:
                    return leftOperandWithoutSymbol + "!=" + _rightOperand;
                case LogicOperatorType.Less:
                    return leftOperandWithoutSymbol + "<" + _rightOperand;
                case LogicOperatorType.LessOrEqual:
                    return leftOperandWithoutSymbol + "<=" + _rightOperand;
                case LogicOperatorType.Contain:
                    // Contain and NoContain use the same quoted method-call form as a non-numeric
                    // Equal.
                    return "\"" + leftOperandWithoutSymbol + ".Contain(" + _rightOperand + ")\"";
                case LogicOperatorType.NoContain:
                    return "\"" + leftOperandWithoutSymbol + ".!Contain(" + _rightOperand + ")\"";
                default:
                    return "";
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override bool Equals(object obj)
        {
            // A null, or an object that is not a LogicExpression, gives false before any field
            // comparison.
            LogicExpression other = (obj as LogicExpression);
            if (other == null) return false;
            return Equals(other);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool Equals(LogicExpression other)
        {
            if (other == null) return false;
            if (ReferenceEquals(this, other))
                return true;
            return Equals(other._leftOperand, other._operatorType, other._rightOperand);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool Equals(string leftOperand, LogicOperatorType operatorType, string rightOperand)
        {
            // This is an ordinal, case-sensitive string comparison. Stored operands are trimmed,
            // so untrimmed arguments such as " A" never match.
            return (_leftOperand == leftOperand && _operatorType == operatorType && _rightOperand == rightOperand);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override int GetHashCode()
        {
            // Equal expressions produce identical ToString text and so the same hash. Because the
            // setters can change the fields, the hash changes along with them.
            return StringOperate.GetBKDRHash(ToString());
        }
        /// <summary>
        /// 检测两个【.真】的LogicExpression是否合法(在主体相同的情况下).
        /// </summary>
        /// <param name="leftOperand">被检测的另外一个表达式的左操作数</param>
        /// <param name="operatorType">被检测的另外一个表达式的逻辑操作</param>
        /// <param name="rightOperand">被检测的另外一个表达式的右操作数</param>
        /// <param name="errMsg">返回异常信息</param>
        /// <returns>如果false表示合法!,true表明出现不合法</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool IsConflict(string leftOperand, LogicOperatorType operatorType, string rightOperand, out string errMsg)
        {
            // Returns true for a conflict, and only this expression's operator selects the case.
            // The leftOperand argument appears only in the message, so callers must pass an
            // expression on the same subject. When this operator is NoEqual, Contain, NoContain or
            // None, the result is false.
            errMsg = "";
            switch (this.OperatorType)
            {
                // Any Equal or ordering operator on the other side is a conflict, whatever the
                // values. NoEqual, Contain and NoContain pass.
                case LogicOperatorType.Equal:
                    //如果主操作数等于某个值，那么显然任何逻辑运算均会产生冲突的结果
                    if (operatorType == LogicOperatorType.Equal || operatorType == LogicOperatorType.Less || operatorType == LogicOperatorType.LessOrEqual || operatorType == LogicOperatorType.Greater || operatorType == LogicOperatorType.GreaterOrEqual)
                    {
                        errMsg = "表达式[" + this.ToString() + "]不匹配;" + "该表达式为[主操作数等于某个值]与整体逻辑表达式中的单个表达式冲突";
                        return true;
                    }
                    break;
                case LogicOperatorType.Less:
                    // Two upper bounds, or an upper bound with an Equal, are reported regardless
                    // of the numbers.
                    if (operatorType == LogicOperatorType.Equal || operatorType == LogicOperatorType.Less || operatorType == LogicOperatorType.LessOrEqual)
                    {
                        errMsg = "表达式[" + this.ToString() + "]不匹配;" + "该表达式为[主操作数小于某个值]与整体逻辑表达式中的单个表达式冲突";
                        return true;
                    }
                    else if ((operatorType == LogicOperatorType.Greater || operatorType == LogicOperatorType.GreaterOrEqual) && Convert.ToDouble(rightOperand) >= Convert.ToDouble(RightOperand))
                    {
                        errMsg = "表达式[" + this.ToString() + "]不匹配;" + "该表达式为" + ToString(leftOperand, operatorType, rightOperand) + "的下界值不小于后者的上界值.";
                        return true;
                    }
                    break;
                case LogicOperatorType.LessOrEqual:
                    if (operatorType == LogicOperatorType.Equal || operatorType == LogicOperatorType.Less || operatorType == LogicOperatorType.LessOrEqual)
                    {
                        errMsg = "表达式[" + this.ToString() + "]不匹配;" + "该表达式为[主操作数小于某个值]与整体逻辑表达式中的单个表达式冲突";
                        return true;
                    }
                    else if ((operatorType == LogicOperatorType.Greater || operatorType == LogicOperatorType.GreaterOrEqual) && Convert.ToDouble(rightOperand) > Convert.ToDouble(RightOperand))
                    {
                        // The strict comparison lets an equal limit through: "A <= 5" passes with
                        // "A >= 5" but conflicts with "A > 6".
                        errMsg = "表达式[" + this.ToString() + "]不匹配;" + "该表达式为" + ToString(leftOperand, operatorType, rightOperand) + "的下界值不小于后者的上界值.";
                        return true;
                    }
                    break;
                case LogicOperatorType.Greater:
                    // Two lower bounds, or a lower bound with an Equal, conflict regardless of the
                    // numbers.
                    if (operatorType == LogicOperatorType.Equal || operatorType == LogicOperatorType.Greater || operatorType == LogicOperatorType.GreaterOrEqual)
                    {
                        errMsg = "表达式[" + this.ToString() + "]不匹配;" + "该表达式为[主操作数小于某个值]与整体逻辑表达式中的单个表达式冲突";
                        return true;
                    }
                    else if ((operatorType == LogicOperatorType.Less || operatorType == LogicOperatorType.LessOrEqual) && Convert.ToDouble(rightOperand) <= Convert.ToDouble(RightOperand))
                    {
                        // "A > 5" conflicts with "A < 5" or "A <= 3", because the upper limit is
                        // not above 5, while "A < 8" passes.
                        errMsg = "表达式[" + this.ToString() + "]不匹配;" + "该表达式为" + ToString(leftOperand, operatorType, rightOperand) + "的下界值不小于后者的上界值.";
                        return true;
                    }
                    break;
                case LogicOperatorType.GreaterOrEqual:
                    if (operatorType == LogicOperatorType.Equal || operatorType == LogicOperatorType.Greater || operatorType == LogicOperatorType.GreaterOrEqual)
                    {
                        errMsg = "表达式[" + this.ToString() + "]不匹配;" + "该表达式为[主操作数小于某个值]与整体逻辑表达式中的单个表达式冲突";
                        return true;
                    }
                    else if ((operatorType == LogicOperatorType.Less || operatorType == LogicOperatorType.LessOrEqual) && Convert.ToDouble(rightOperand) < Convert.ToDouble(RightOperand))
                    {
                        // Only an upper limit strictly below this one conflicts: "A >= 5" passes
                        // with "A <= 5" and conflicts with "A < 4".
                        errMsg = "表达式[" + this.ToString() + "]不匹配;" + "该表达式为" + ToString(leftOperand, operatorType, rightOperand) + "的下界值不小于后者的上界值.";
                        return true;
                    }
                    break;
            }
            return false;
        }

        /// <summary>
        /// 检测两个【.真】的LogicExpression是否合法(在主体相同的情况下).
        /// </summary>
        /// <param name="otherCondition">被检测的另外一个相同类型的表达式</param>
        /// <param name="errMsg">返回异常信息</param>
        /// <returns>如果false表示合法!,true表明出现不合法</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool IsConflict(LogicExpression otherCondition, out string errMsg)
        {
            // The other expression's left operand is not compared with this one.
            return IsConflict(otherCondition._leftOperand, otherCondition._operatorType, otherCondition._rightOperand, out errMsg);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override string ToString()
        {
            return ToString(_leftOperand, _operatorType, _rightOperand);
        }

        /// <summary>
        /// 将当前表达式转换为字符串看上去达式的形式(比如a=1)
        /// </summary>
        /// <param name="leftOperand">左侧的被操作数值</param>
        /// <returns></returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string ToString(string leftOperand)
        {
            return ToString(leftOperand, _operatorType, _rightOperand);
        }

        /// <summary>
        /// Returns true when the proposed left operand, operator and right operand are acceptable,
        /// and otherwise sets errMsg, which the setters throw as the Exception message. The caller
        /// argument receives the expression being changed.
        /// </summary>
        public delegate bool Validate(object caller, string leftOperand, LogicOperatorType operatorType, string rightOperand, out string errMsg);

        /// <summary>
        /// 计算MAX/MIN极值公式
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static double CalculateExtremalFormula(string formula)
        {
            //MAX(Q7~13,Q39) MAX(A7~B20:C4~6,c2~6)
            string funcName = formula.Substring(0, 3).ToUpper();
            // Drops the three-letter name with its opening bracket, and the last character, then
            // splits on commas. "MAX(3,7,5)" gives cells "3", "7" and "5" and returns 7. Text
            // shorter than five characters makes Substring throw.
            string[] cells = formula.Substring(4, formula.Length - 5).Split(',');
            double value = 0d;
            // Any name other than MAX is treated as MIN.
            if (funcName == "MAX")
            {
                double maxValue = double.MinValue;
                foreach (string obj in cells)
                {
                    // Entries that do not parse as double are skipped. With no numeric entry, the
                    // result stays double.MinValue here and double.MaxValue for MIN.
                    if (double.TryParse(obj, out value))
                    {
                        if (maxValue < value)
                            maxValue = value;
                    }
                    else
                        continue;
                }
                return maxValue;
            }
            else// is Min
            {
                double minValue = double.MaxValue;
                foreach (string obj in cells)
                {
                    if (double.TryParse(obj, out value))
                    {
                        if (minValue > value)
                            minValue = value;
                    }
                    else
                        continue;
                }
                return minValue;
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool CalculateValue(string leftOperand, LogicOperatorType operatorType, string rightOperand)
        {
            // The left side is reduced to a number only when MathEx counts the operator as numeric
            // and the right operand is numeric. Otherwise the left text goes into the comparison
            // below unchanged.
            if (MathEx.IsNumLogicOperatorType(operatorType) && StringOperate.IsNumeric(rightOperand))
            {
                // Text longer than three characters that starts with MAX or MIN, in any case, goes
                // to CalculateExtremalFormula. Everything else is evaluated by DataTable.Compute,
                // so "2*3+1" becomes "7".
                if (leftOperand.Length > 3)
                {
                    string tag = leftOperand.Substring(0, 3).ToUpper();
                    if (tag == "MAX" || tag == "MIN")
                    {
                        leftOperand = CalculateExtremalFormula(leftOperand).ToString();
                    }
                    else
                    {
                        leftOperand = Convert.ToDouble(calcDt.Compute(leftOperand, "")).ToString();
                    }
                }
                else
                {
                    leftOperand = Convert.ToDouble(calcDt.Compute(leftOperand, "")).ToString();
                }
            }

            switch (operatorType)
            {
                case LogicOperatorType.Equal:
                    // Equal and NoEqual compare text. When the left side was evaluated above, it
                    // is compared in its double.ToString form, so "3+4" matches right "7" but not
                    // "7.0".
                    return (leftOperand == rightOperand);
                case LogicOperatorType.NoEqual:
                    return (leftOperand != rightOperand);
                case LogicOperatorType.Less:
                    return (Convert.ToDouble(leftOperand) < Convert.ToDouble(rightOperand));
                case LogicOperatorType.LessOrEqual:
                    return (Convert.ToDouble(leftOperand) <= Convert.ToDouble(rightOperand));
                case LogicOperatorType.Greater:
                    return (Convert.ToDouble(leftOperand) > Convert.ToDouble(rightOperand));
                case LogicOperatorType.GreaterOrEqual:
                    return (Convert.ToDouble(leftOperand) >= Convert.ToDouble(rightOperand));
                case LogicOperatorType.Contain:
                    // Contain and NoContain test ordinal substring presence on the left text; for
                    // example, "abcd" contains "bc".
                    return (leftOperand.Contains(rightOperand));
                case LogicOperatorType.NoContain:
                    return (leftOperand.Contains(rightOperand) == false);
                default:
                    // None, or any unlisted operator, evaluates to false.
                    return false;

            }
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool DefaultValidate(object caller, string leftOperand, LogicOperatorType operatorType, string rightOperand, out string errMsg)
        {
            // Checks run in order and the first failure sets errMsg; caller is not used. A
            // non-numeric right operand is rejected only for operators MathEx counts as numeric,
            // with Equal and NoEqual excepted, so "A == abc" is accepted.
            errMsg = "";
            if (string.IsNullOrWhiteSpace(leftOperand))
                errMsg = ("左侧不能为null，且除在右侧外不允许使用空白符");
            else if (operatorType == LogicOperatorType.None)
                errMsg = ("必须提供逻辑操作符，以便构造一个合法的逻辑表达式");
            else if (MathEx.IsNumLogicOperatorType(operatorType) && operatorType != LogicOperatorType.Equal && operatorType != LogicOperatorType.NoEqual && (StringOperate.IsNumeric(rightOperand) == false))
                errMsg = string.Format("逻辑运算号为[{0}]的情况右侧必须为数字!", operatorType);
            return (errMsg.Length == 0);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string ToString(string leftOperand, LogicOperatorType operatorType, string rightOperand)
        {
            // An empty left operand, or an operator without display text, yields an error marker
            // instead of throwing. Otherwise the three parts are joined by single spaces, leaving
            // a trailing space when the right operand is empty.
            if (string.IsNullOrEmpty(leftOperand)) return "[Error:LeftOperand]";
            string operatorStr = MathEx.GetLogicOperatorDisplayText(operatorType);
            if (string.IsNullOrEmpty(operatorStr)) return "[Error:OperatorType]";
            return (leftOperand + " " + operatorStr + " " + rightOperand);
        }
    }
}
