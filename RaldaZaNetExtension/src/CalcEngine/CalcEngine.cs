using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace RaldaZa.NetExtension.CalcEngine
{
    /// <summary>
    /// 算式解析与计算引擎。支持数字、变量（Variables，可为 IValueObject）、注册的函数、括号，
    /// 以及按优先级从低到高的运算符：比较（&gt; &lt; &gt;= &lt;= = &lt;&gt;）、加减、乘除（* / \ %）、乘方（^）、正负号。
    /// </summary>
    public class CalcEngine
    {
        private sealed class Token
        {
            public TKID ID;
            public TKTYPE Type;
            public object Value;
        }

        private sealed class FunctionDefinition
        {
            public int ParmMin;
            public int ParmMax;
            public CalcEngineFunction Function;
        }

        private readonly Dictionary<string, FunctionDefinition> _functions =
            new Dictionary<string, FunctionDefinition>(StringComparer.OrdinalIgnoreCase);

        private readonly Dictionary<string, object> _variables =
            new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        private string _expr;
        private int _pos;
        private Token _token;

        /// <summary>变量表，名称不区分大小写</summary>
        public Dictionary<string, object> Variables
        {
            get { return _variables; }
        }

        /// <summary>注册函数，参数个数须在 parmMin 与 parmMax 之间</summary>
        public void RegisterFunction(string functionName, int parmMin, int parmMax, CalcEngineFunction fn)
        {
            _functions[functionName] = new FunctionDefinition { ParmMin = parmMin, ParmMax = parmMax, Function = fn };
        }

        /// <summary>计算算式的值</summary>
        public object Evaluate(string expression)
        {
            return Parse(expression).Evaluate();
        }

        /// <summary>将算式解析为表达式树</summary>
        public Expression Parse(string expression)
        {
            if (string.IsNullOrWhiteSpace(expression)) throw new Exception("计算式为空");
            _expr = expression;
            _pos = 0;
            NextToken();
            Expression x = ParseCompare();
            if (_token.ID != TKID.END) throw new Exception("计算式在位置 " + _pos + " 处有多余的内容");
            return x;
        }

        private Expression ParseCompare()
        {
            Expression x = ParseAddSub();
            while (_token.Type == TKTYPE.COMPARE)
            {
                TKID id = _token.ID;
                NextToken();
                x = new BinaryExpression(id, x, ParseAddSub());
            }
            return x;
        }

        private Expression ParseAddSub()
        {
            Expression x = ParseMulDiv();
            while (_token.Type == TKTYPE.ADDSUB)
            {
                TKID id = _token.ID;
                NextToken();
                x = new BinaryExpression(id, x, ParseMulDiv());
            }
            return x;
        }

        private Expression ParseMulDiv()
        {
            Expression x = ParsePower();
            while (_token.Type == TKTYPE.MULDIV)
            {
                TKID id = _token.ID;
                NextToken();
                x = new BinaryExpression(id, x, ParsePower());
            }
            return x;
        }

        private Expression ParsePower()
        {
            Expression x = ParseUnary();
            while (_token.Type == TKTYPE.POWER)
            {
                NextToken();
                x = new BinaryExpression(TKID.POWER, x, ParseUnary());
            }
            return x;
        }

        private Expression ParseUnary()
        {
            if (_token.ID == TKID.ADD || _token.ID == TKID.SUB)
            {
                TKID id = _token.ID;
                NextToken();
                return new UnaryExpression(id, ParseUnary());
            }
            return ParseAtom();
        }

        private Expression ParseAtom()
        {
            Token t = _token;
            if (t.Type == TKTYPE.LITERAL)
            {
                NextToken();
                return new Expression(t.Value);
            }
            if (t.Type == TKTYPE.IDENTIFIER)
            {
                string name = (string)t.Value;
                NextToken();
                if (_token.ID != TKID.OPEN) return new VariableExpression(_variables, name);

                FunctionDefinition fn;
                if (!_functions.TryGetValue(name, out fn)) throw new Exception("未定义的函数: " + name);
                NextToken();
                List<Expression> parms = new List<Expression>();
                if (_token.ID != TKID.CLOSE)
                {
                    parms.Add(ParseCompare());
                    while (_token.ID == TKID.COMMA)
                    {
                        NextToken();
                        parms.Add(ParseCompare());
                    }
                }
                Expect(TKID.CLOSE);
                if (parms.Count < fn.ParmMin || parms.Count > fn.ParmMax)
                    throw new Exception("函数 " + name + " 的参数个数不正确");
                return new FunctionExpression(fn.Function, parms);
            }
            if (t.ID == TKID.OPEN)
            {
                NextToken();
                Expression x = ParseCompare();
                Expect(TKID.CLOSE);
                return x;
            }
            throw new Exception("计算式在位置 " + _pos + " 处缺少操作数");
        }

        private void Expect(TKID id)
        {
            if (_token.ID != id) throw new Exception(id == TKID.CLOSE ? "括号不匹配" : "计算式格式错误");
            NextToken();
        }

        private void NextToken()
        {
            while (_pos < _expr.Length && char.IsWhiteSpace(_expr[_pos])) _pos++;
            if (_pos >= _expr.Length)
            {
                _token = new Token { ID = TKID.END, Type = TKTYPE.GROUP };
                return;
            }

            char c = _expr[_pos];
            if (char.IsDigit(c) || c == '.')
            {
                int start = _pos;
                while (_pos < _expr.Length && (char.IsDigit(_expr[_pos]) || _expr[_pos] == '.')) _pos++;
                double value;
                string text = _expr.Substring(start, _pos - start);
                if (!double.TryParse(text, NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, out value))
                    throw new Exception("无效的数字: " + text);
                _token = new Token { ID = TKID.ATOM, Type = TKTYPE.LITERAL, Value = value };
                return;
            }
            if (char.IsLetter(c) || c == '_')
            {
                StringBuilder sb = new StringBuilder();
                while (_pos < _expr.Length && (char.IsLetterOrDigit(_expr[_pos]) || _expr[_pos] == '_')) sb.Append(_expr[_pos++]);
                _token = new Token { ID = TKID.ATOM, Type = TKTYPE.IDENTIFIER, Value = sb.ToString() };
                return;
            }

            _pos++;
            char next = _pos < _expr.Length ? _expr[_pos] : '\0';
            switch (c)
            {
                case '>':
                    if (next == '=') { _pos++; SetToken(TKID.GE, TKTYPE.COMPARE); }
                    else SetToken(TKID.GT, TKTYPE.COMPARE);
                    return;
                case '<':
                    if (next == '=') { _pos++; SetToken(TKID.LE, TKTYPE.COMPARE); }
                    else if (next == '>') { _pos++; SetToken(TKID.NE, TKTYPE.COMPARE); }
                    else SetToken(TKID.LT, TKTYPE.COMPARE);
                    return;
                case '=': SetToken(TKID.EQ, TKTYPE.COMPARE); return;
                case '+': SetToken(TKID.ADD, TKTYPE.ADDSUB); return;
                case '-': SetToken(TKID.SUB, TKTYPE.ADDSUB); return;
                case '*': SetToken(TKID.MUL, TKTYPE.MULDIV); return;
                case '/': SetToken(TKID.DIV, TKTYPE.MULDIV); return;
                case '\\': SetToken(TKID.DIVINT, TKTYPE.MULDIV); return;
                case '%': SetToken(TKID.MOD, TKTYPE.MULDIV); return;
                case '^': SetToken(TKID.POWER, TKTYPE.POWER); return;
                case '(': SetToken(TKID.OPEN, TKTYPE.GROUP); return;
                case ')': SetToken(TKID.CLOSE, TKTYPE.GROUP); return;
                case ',': SetToken(TKID.COMMA, TKTYPE.GROUP); return;
            }
            throw new Exception("无效的字符: " + c);
        }

        private void SetToken(TKID id, TKTYPE type)
        {
            _token = new Token { ID = id, Type = type };
        }
    }
}
