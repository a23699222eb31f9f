// Part of the QWaccess60 stand-in: the formulas of calculated fields, as far as this stand-in computes them:
// numbers, variables V##, + - * / ^ and parentheses, the functions of one value (@ABS @SQRT @INT @EXP @LN @LOG @SIN
// @COS @TAN @ATAN @SGN), of a variable range V##..V## or a list (@AVG @XBAR @SUM @MIN @MAX @RANGE @COUNT @SD) and @PI[].
// A blank variable gives a blank result; anything else throws NotSupportedException (the field keeps its value).
using System.Globalization;

namespace QWaccess60
{
    internal sealed class Formula
    {
        private static readonly Dictionary<string, Func<double, double>> OfOne = new()
        {
            ["ABS"] = Math.Abs, ["SQRT"] = Math.Sqrt, ["INT"] = Math.Truncate, ["EXP"] = Math.Exp, ["LN"] = Math.Log,
            ["LOG"] = Math.Log10, ["SIN"] = Math.Sin, ["COS"] = Math.Cos, ["TAN"] = Math.Tan, ["ATAN"] = Math.Atan, ["SGN"] = v => Math.Sign(v),
        };

        private readonly string _text;
        private readonly Func<int, double?> _variable;
        private int _at;

        private Formula(string text, Func<int, double?> variable)
        {
            _text = text.ToUpperInvariant();
            _variable = variable;
        }

        public static double? Evaluate(string text, Func<int, double?> variable)
        {
            var formula = new Formula(text, variable);
            var value = formula.Sum();
            if (formula.More())
                throw formula.Unsupported();
            return value;
        }

        private double? Sum()
        {
            var value = Product();
            while (Accept('+') || Accept('-'))
            {
                char op = _text[_at - 1];
                var right = Product();
                value = value is null || right is null ? null : op == '+' ? value + right : value - right;
            }
            return value;
        }

        private double? Product()
        {
            var value = Power();
            while (Accept('*') || Accept('/'))
            {
                char op = _text[_at - 1];
                var right = Power();
                value = value is null || right is null || (op == '/' && right == 0) ? null : op == '*' ? value * right : value / right;
            }
            return value;
        }

        private double? Power()
        {
            var value = Unary();
            if (!Accept('^'))
                return value;
            var right = Unary();
            return value is null || right is null ? null : Math.Pow(value.Value, right.Value);
        }

        private double? Unary() => Accept('-') ? -Unary() : Accept('+') ? Unary() : Atom();

        private double? Atom()
        {
            if (Accept('('))
            {
                var value = Sum();
                Expect(')');
                return value;
            }
            if (Accept('@'))
                return Function();
            if (IsVariable())
                return _variable(VariableNo());
            int start = _at;
            while (_at < _text.Length && (char.IsDigit(_text[_at]) || _text[_at] == '.'))
                _at++;
            return _at > start ? double.Parse(_text.Substring(start, _at - start), CultureInfo.InvariantCulture) : throw Unsupported();
        }

        private double? Function()
        {
            int start = _at;
            while (_at < _text.Length && char.IsLetter(_text[_at]))
                _at++;
            var name = _text.Substring(start, _at - start);
            Expect('[');
            var values = new List<double?>();
            while (!Accept(']'))
            {
                if (IsVariable() && _text.IndexOf("..", _at) is int dots and > 0 && dots == _at + VariableLength())
                {
                    int from = VariableNo();
                    _at += 2;
                    int to = VariableNo();
                    for (int v = from; v <= to; v++)
                        values.Add(_variable(v));
                }
                else
                {
                    values.Add(Sum());
                }
                if (!Accept(','))
                {
                    Expect(']');
                    break;
                }
            }
            var known = values.Where(v => v.HasValue).Select(v => v.Value).ToList();
            if (OfOne.TryGetValue(name, out var ofOne) && values.Count == 1)
                return values[0] is double one ? ofOne(one) : null;
            return name switch
            {
                "PI" => Math.PI,
                "COUNT" => known.Count,
                "SUM" => known.Sum(),
                "AVG" or "XBAR" => known.Count > 0 ? known.Average() : null,
                "MIN" => known.Count > 0 ? known.Min() : null,
                "MAX" => known.Count > 0 ? known.Max() : null,
                "RANGE" => known.Count > 0 ? known.Max() - known.Min() : null,
                "SD" => known.Count > 1 ? Math.Sqrt(known.Sum(v => Math.Pow(v - known.Average(), 2)) / (known.Count - 1)) : null,
                _ => throw Unsupported(),
            };
        }

        private bool IsVariable() => More() && _text[_at] == 'V' && _at + 1 < _text.Length && char.IsDigit(_text[_at + 1]);

        private int VariableLength()
        {
            int end = _at + 1;
            while (end < _text.Length && char.IsDigit(_text[end]))
                end++;
            return end - _at;
        }

        private int VariableNo()
        {
            int length = VariableLength();
            var no = int.Parse(_text.Substring(_at + 1, length - 1), CultureInfo.InvariantCulture);
            _at += length;
            return no;
        }

        private bool More()
        {
            while (_at < _text.Length && _text[_at] == ' ')
                _at++;
            return _at < _text.Length;
        }

        private bool Accept(char c)
        {
            if (!More() || _text[_at] != c)
                return false;
            _at++;
            return true;
        }

        private void Expect(char c)
        {
            if (!Accept(c))
                throw Unsupported();
        }

        private NotSupportedException Unsupported() => new($"The formula '{_text}' is not computed by the QWaccess60 stand-in (at {_at}).");
    }
}
