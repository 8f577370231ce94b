using System;
using System.Collections.Generic;
using System.Globalization;

namespace RaldaZa.NetExtension.CalcEngine
{
    /// <summary>
    /// CalcEngine.Parse 得到的表达式树的节点。Evaluate 计算节点的值：
    /// 数值为 double，比较运算为 bool，变量与函数返回其自身的值。
    /// </summary>
    public class Expression
    {
        private readonly object _value;

        internal Expression(object value)
        {
            _value = value;
        }

        /// <summary>计算表达式的值</summary>
        public virtual object Evaluate()
        {
            return _value;
        }

        /// <summary>计算表达式并转换为 double（bool 为 1/0）</summary>
        public static implicit operator double(Expression x)
        {
            object v = x.Evaluate();
            if (v is IValueObject) v = ((IValueObject)v).GetValue();
            return Convert.ToDouble(v, CultureInfo.InvariantCulture);
        }
    }

    /// <summary>一元运算：正号、负号</summary>
    internal sealed class UnaryExpression : Expression
    {
        private readonly TKID _id;
        private readonly Expression _operand;

        internal UnaryExpression(TKID id, Expression operand) : base(null)
        {
            _id = id;
            _operand = operand;
        }

        public override object Evaluate()
        {
            double v = _operand;
            return _id == TKID.SUB ? -v : v;
        }
    }

    /// <summary>二元运算：比较、四则、整除、取模、乘方</summary>
    internal sealed class BinaryExpression : Expression
    {
        private readonly TKID _id;
        private readonly Expression _lhs;
        private readonly Expression _rhs;

        internal BinaryExpression(TKID id, Expression lhs, Expression rhs) : base(null)
        {
            _id = id;
            _lhs = lhs;
            _rhs = rhs;
        }

        public override object Evaluate()
        {
            double l = _lhs;
            double r = _rhs;
            switch (_id)
            {
                case TKID.GT: return l > r;
                case TKID.LT: return l < r;
                case TKID.GE: return l >= r;
                case TKID.LE: return l <= r;
                case TKID.EQ: return l == r;
                case TKID.NE: return l != r;
                case TKID.ADD: return l + r;
                case TKID.SUB: return l - r;
                case TKID.MUL: return l * r;
                case TKID.DIV: return l / r;
                case TKID.DIVINT: return (double)((int)l / (int)r);
                case TKID.MOD: return (double)((int)l % (int)r);
                case TKID.POWER: return Math.Pow(l, r);
            }
            throw new InvalidOperationException("无效的运算符: " + _id);
        }
    }

    /// <summary>变量：取值时若为 IValueObject 则调用其 GetValue</summary>
    internal sealed class VariableExpression : Expression
    {
        private readonly Dictionary<string, object> _variables;
        private readonly string _name;

        internal VariableExpression(Dictionary<string, object> variables, string name) : base(null)
        {
            _variables = variables;
            _name = name;
        }

        public override object Evaluate()
        {
            object v;
            if (!_variables.TryGetValue(_name, out v)) throw new Exception("未定义的变量: " + _name);
            IValueObject valueObject = v as IValueObject;
            return valueObject != null ? valueObject.GetValue() : v;
        }
    }

    /// <summary>函数调用：参数以 Expression 传给 CalcEngineFunction</summary>
    internal sealed class FunctionExpression : Expression
    {
        private readonly CalcEngineFunction _function;
        private readonly List<Expression> _parms;

        internal FunctionExpression(CalcEngineFunction function, List<Expression> parms) : base(null)
        {
            _function = function;
            _parms = parms;
        }

        public override object Evaluate()
        {
            return _function(_parms);
        }
    }
}
