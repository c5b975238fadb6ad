// Stand-in for DevExpress.Data.Filtering (DevExpress.Data assembly): the criteria operator tree that
// the filter editor builds, its text form (ToString) and CriteriaOperator.Parse, which reads that text back.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

namespace DevExpress.Data
{
    public enum ColumnSortOrder { None, Ascending, Descending }
}

namespace DevExpress.Data.Filtering
{
    public enum BinaryOperatorType { Equal, NotEqual, Greater, Less, LessOrEqual, GreaterOrEqual, Like, BitwiseAnd, BitwiseOr, BitwiseXor, Divide, Modulo, Multiply, Plus, Minus }
    public enum GroupOperatorType { And, Or }
    public enum UnaryOperatorType { BitwiseNot, Plus, Minus, Not, IsNull }

    public abstract class CriteriaOperator
    {
        public static CriteriaOperator Parse(string criteria, params object[] parameters)
        {
            if (string.IsNullOrWhiteSpace(criteria)) return null;
            return new CriteriaParser(criteria, parameters).ParseAll();
        }

        public static string ToString(CriteriaOperator op) => ReferenceEquals(op, null) ? string.Empty : op.ToString();

        internal abstract string Format();
        public override string ToString() => Format();

        internal static string Wrap(CriteriaOperator op)
        {
            if (ReferenceEquals(op, null)) return "?";
            var s = op.Format();
            return op is OperandProperty || op is OperandValue ? s : "(" + s + ")";
        }

        public static CriteriaOperator And(params CriteriaOperator[] operands) => GroupOperator.Combine(GroupOperatorType.And, operands);
        public static CriteriaOperator Or(params CriteriaOperator[] operands) => GroupOperator.Combine(GroupOperatorType.Or, operands);
    }

    public class CriteriaOperatorCollection : List<CriteriaOperator>
    {
        public CriteriaOperatorCollection() { }
        public CriteriaOperatorCollection(IEnumerable<CriteriaOperator> items) : base(items) { }
    }

    public class OperandProperty : CriteriaOperator
    {
        public OperandProperty() { }
        public OperandProperty(string propertyName) { PropertyName = propertyName; }
        public string PropertyName { get; set; }
        internal override string Format() => "[" + (PropertyName ?? "").Replace("]", "\\]") + "]";
    }

    public class OperandValue : CriteriaOperator
    {
        public OperandValue() { }
        public OperandValue(object value) { Value = value; }
        public virtual object Value { get; set; }
        internal override string Format()
        {
            var v = Value;
            if (v == null || v is DBNull) return "null";
            if (v is string s) return "'" + s.Replace("'", "''") + "'";
            if (v is bool b) return b ? "true" : "false";
            if (v is DateTime d) return "#" + d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) + "#";
            if (v is Guid g) return "{" + g + "}";
            if (v is IFormattable f) return f.ToString(null, CultureInfo.InvariantCulture) + (v is decimal ? "m" : "");
            return "'" + v.ToString().Replace("'", "''") + "'";
        }
    }

    public class ConstantValue : OperandValue
    {
        public ConstantValue() { }
        public ConstantValue(object value) : base(value) { }
    }

    public class BinaryOperator : CriteriaOperator
    {
        public BinaryOperator() { }
        public BinaryOperator(CriteriaOperator leftOperand, CriteriaOperator rightOperand, BinaryOperatorType type)
        { LeftOperand = leftOperand; RightOperand = rightOperand; OperatorType = type; }
        public BinaryOperator(string propertyName, object value, BinaryOperatorType type)
            : this(new OperandProperty(propertyName), value as CriteriaOperator ?? new OperandValue(value), type) { }
        public BinaryOperator(string propertyName, object value) : this(propertyName, value, BinaryOperatorType.Equal) { }
        public CriteriaOperator LeftOperand { get; set; }
        public CriteriaOperator RightOperand { get; set; }
        public BinaryOperatorType OperatorType { get; set; }

        internal static readonly Dictionary<BinaryOperatorType, string> Symbols = new Dictionary<BinaryOperatorType, string>
        {
            { BinaryOperatorType.Equal, "=" }, { BinaryOperatorType.NotEqual, "<>" }, { BinaryOperatorType.Greater, ">" },
            { BinaryOperatorType.Less, "<" }, { BinaryOperatorType.LessOrEqual, "<=" }, { BinaryOperatorType.GreaterOrEqual, ">=" },
            { BinaryOperatorType.Like, "Like" }, { BinaryOperatorType.BitwiseAnd, "&" }, { BinaryOperatorType.BitwiseOr, "|" },
            { BinaryOperatorType.BitwiseXor, "^" }, { BinaryOperatorType.Divide, "/" }, { BinaryOperatorType.Modulo, "%" },
            { BinaryOperatorType.Multiply, "*" }, { BinaryOperatorType.Plus, "+" }, { BinaryOperatorType.Minus, "-" },
        };
        internal override string Format() => Wrap(LeftOperand) + " " + Symbols[OperatorType] + " " + Wrap(RightOperand);
    }

    public class GroupOperator : CriteriaOperator
    {
        public GroupOperator() { }
        public GroupOperator(GroupOperatorType type, params CriteriaOperator[] operands) { OperatorType = type; Operands.AddRange(operands.Where(o => !ReferenceEquals(o, null))); }
        public GroupOperator(GroupOperatorType type, IEnumerable<CriteriaOperator> operands) : this(type, operands.ToArray()) { }
        public GroupOperator(params CriteriaOperator[] operands) : this(GroupOperatorType.And, operands) { }
        public GroupOperatorType OperatorType { get; set; }
        public CriteriaOperatorCollection Operands { get; } = new CriteriaOperatorCollection();

        public static CriteriaOperator Combine(GroupOperatorType type, params CriteriaOperator[] operands)
        {
            var list = operands.Where(o => !ReferenceEquals(o, null)).ToArray();
            if (list.Length == 0) return null;
            if (list.Length == 1) return list[0];
            return new GroupOperator(type, list);
        }
        internal override string Format() => string.Join(OperatorType == GroupOperatorType.And ? " And " : " Or ", Operands.Select(Wrap));
    }

    public class UnaryOperator : CriteriaOperator
    {
        public UnaryOperator() { }
        public UnaryOperator(UnaryOperatorType operatorType, CriteriaOperator operand) { OperatorType = operatorType; Operand = operand; }
        public UnaryOperator(UnaryOperatorType operatorType, string propertyName) : this(operatorType, new OperandProperty(propertyName)) { }
        public CriteriaOperator Operand { get; set; }
        public UnaryOperatorType OperatorType { get; set; }
        internal override string Format()
        {
            switch (OperatorType)
            {
                case UnaryOperatorType.IsNull: return Wrap(Operand) + " Is Null";
                case UnaryOperatorType.Not: return "Not " + Wrap(Operand);
                case UnaryOperatorType.Minus: return "-" + Wrap(Operand);
                case UnaryOperatorType.Plus: return "+" + Wrap(Operand);
                default: return "~" + Wrap(Operand);
            }
        }
    }

    public class InOperator : CriteriaOperator
    {
        public InOperator() { }
        public InOperator(CriteriaOperator leftOperand, IEnumerable<CriteriaOperator> operands) { LeftOperand = leftOperand; Operands.AddRange(operands); }
        public InOperator(CriteriaOperator leftOperand, params CriteriaOperator[] operands) : this(leftOperand, (IEnumerable<CriteriaOperator>)operands) { }
        public InOperator(string propertyName, System.Collections.IEnumerable values)
        { LeftOperand = new OperandProperty(propertyName); foreach (var v in values) Operands.Add(v as CriteriaOperator ?? new OperandValue(v)); }
        public CriteriaOperator LeftOperand { get; set; }
        public CriteriaOperatorCollection Operands { get; } = new CriteriaOperatorCollection();
        internal override string Format() => Wrap(LeftOperand) + " In (" + string.Join(", ", Operands.Select(Wrap)) + ")";
    }

    public class BetweenOperator : CriteriaOperator
    {
        public BetweenOperator() { }
        public BetweenOperator(CriteriaOperator testExpression, CriteriaOperator beginExpression, CriteriaOperator endExpression)
        { TestExpression = testExpression; BeginExpression = beginExpression; EndExpression = endExpression; }
        public BetweenOperator(string testProperty, object beginValue, object endValue)
            : this(new OperandProperty(testProperty), new OperandValue(beginValue), new OperandValue(endValue)) { }
        public CriteriaOperator TestExpression { get; set; }
        public CriteriaOperator BeginExpression { get; set; }
        public CriteriaOperator EndExpression { get; set; }
        // The tested expression is the left operand of the test.
        public CriteriaOperator LeftOperand { get => TestExpression; set => TestExpression = value; }
        internal override string Format() => Wrap(TestExpression) + " Between(" + Wrap(BeginExpression) + ", " + Wrap(EndExpression) + ")";
    }

    public class FunctionOperator : CriteriaOperator
    {
        public FunctionOperator() { }
        public FunctionOperator(string name, params CriteriaOperator[] operands) { Name = name; Operands.AddRange(operands); }
        public string Name { get; set; }
        public CriteriaOperatorCollection Operands { get; } = new CriteriaOperatorCollection();
        internal override string Format() => Name + "(" + string.Join(", ", Operands.Select(Wrap)) + ")";
    }

    /// <summary>Reads the text that ToString writes back into an operator tree.</summary>
    public class CriteriaParserException : Exception
    {
        public CriteriaParserException(string message) : base(message) { }
    }

    internal sealed class CriteriaParser
    {
        private readonly string _s;
        private readonly object[] _params;
        private int _pos, _paramIndex;

        public CriteriaParser(string s, object[] parameters) { _s = s; _params = parameters ?? new object[0]; }

        public CriteriaOperator ParseAll()
        {
            var result = ParseOr();
            SkipWs();
            if (_pos < _s.Length) throw new CriteriaParserException("Unexpected text at position " + _pos + ": " + _s.Substring(_pos));
            return result;
        }

        private void SkipWs() { while (_pos < _s.Length && char.IsWhiteSpace(_s[_pos])) _pos++; }

        private bool TryWord(string word)
        {
            SkipWs();
            if (string.Compare(_s, _pos, word, 0, word.Length, StringComparison.OrdinalIgnoreCase) != 0) return false;
            int end = _pos + word.Length;
            if (char.IsLetter(word[word.Length - 1]) && end < _s.Length && (char.IsLetterOrDigit(_s[end]) || _s[end] == '_')) return false;
            _pos = end;
            return true;
        }

        private void Expect(string token)
        {
            if (!TryWord(token)) throw new CriteriaParserException("'" + token + "' expected at position " + _pos);
        }

        private CriteriaOperator ParseOr()
        {
            var items = new List<CriteriaOperator> { ParseAnd() };
            while (TryWord("Or") || TryWord("||")) items.Add(ParseAnd());
            return items.Count == 1 ? items[0] : new GroupOperator(GroupOperatorType.Or, items);
        }

        private CriteriaOperator ParseAnd()
        {
            var items = new List<CriteriaOperator> { ParseNot() };
            while (TryWord("And") || TryWord("&&")) items.Add(ParseNot());
            return items.Count == 1 ? items[0] : new GroupOperator(GroupOperatorType.And, items);
        }

        private CriteriaOperator ParseNot()
        {
            if (TryWord("Not") || TryWord("!")) return new UnaryOperator(UnaryOperatorType.Not, ParseNot());
            return ParseComparison();
        }

        private CriteriaOperator ParseComparison()
        {
            var left = ParseAdditive();
            SkipWs();
            if (TryWord("Is"))
            {
                bool not = TryWord("Not");
                Expect("Null");
                var isNull = new UnaryOperator(UnaryOperatorType.IsNull, left);
                return not ? new UnaryOperator(UnaryOperatorType.Not, isNull) : (CriteriaOperator)isNull;
            }
            if (TryWord("Between"))
            {
                Expect("(");
                var begin = ParseAdditive();
                Expect(",");
                var end = ParseAdditive();
                Expect(")");
                return new BetweenOperator(left, begin, end);
            }
            if (TryWord("In"))
            {
                Expect("(");
                var list = new List<CriteriaOperator>();
                if (!TryWord(")"))
                {
                    do list.Add(ParseAdditive()); while (TryWord(","));
                    Expect(")");
                }
                return new InOperator(left, list);
            }
            if (TryWord("Like")) return new BinaryOperator(left, ParseAdditive(), BinaryOperatorType.Like);
            foreach (var sym in new[] { "<>", "!=", "<=", ">=", "==", "=", "<", ">" })
            {
                if (TryWord(sym))
                {
                    var right = ParseAdditive();
                    switch (sym)
                    {
                        case "<>": case "!=": return new BinaryOperator(left, right, BinaryOperatorType.NotEqual);
                        case "<=": return new BinaryOperator(left, right, BinaryOperatorType.LessOrEqual);
                        case ">=": return new BinaryOperator(left, right, BinaryOperatorType.GreaterOrEqual);
                        case "<": return new BinaryOperator(left, right, BinaryOperatorType.Less);
                        case ">": return new BinaryOperator(left, right, BinaryOperatorType.Greater);
                        default: return new BinaryOperator(left, right, BinaryOperatorType.Equal);
                    }
                }
            }
            return left;
        }

        private CriteriaOperator ParseAdditive()
        {
            var left = ParseMultiplicative();
            while (true)
            {
                if (TryWord("+")) left = new BinaryOperator(left, ParseMultiplicative(), BinaryOperatorType.Plus);
                else if (TryWord("-")) left = new BinaryOperator(left, ParseMultiplicative(), BinaryOperatorType.Minus);
                else return left;
            }
        }

        private CriteriaOperator ParseMultiplicative()
        {
            var left = ParseUnary();
            while (true)
            {
                if (TryWord("*")) left = new BinaryOperator(left, ParseUnary(), BinaryOperatorType.Multiply);
                else if (TryWord("/")) left = new BinaryOperator(left, ParseUnary(), BinaryOperatorType.Divide);
                else if (TryWord("%")) left = new BinaryOperator(left, ParseUnary(), BinaryOperatorType.Modulo);
                else return left;
            }
        }

        private CriteriaOperator ParseUnary()
        {
            SkipWs();
            if (_pos < _s.Length && _s[_pos] == '-' && !(_pos + 1 < _s.Length && char.IsDigit(_s[_pos + 1])))
            { _pos++; return new UnaryOperator(UnaryOperatorType.Minus, ParseUnary()); }
            if (TryWord("~")) return new UnaryOperator(UnaryOperatorType.BitwiseNot, ParseUnary());
            return ParsePrimary();
        }

        private CriteriaOperator ParsePrimary()
        {
            SkipWs();
            if (_pos >= _s.Length) throw new CriteriaParserException("Unexpected end of criteria");
            char c = _s[_pos];
            if (c == '(')
            {
                _pos++;
                var inner = ParseOr();
                Expect(")");
                return inner;
            }
            if (c == '[')
            {
                var sb = new StringBuilder();
                _pos++;
                while (_pos < _s.Length && _s[_pos] != ']')
                {
                    if (_s[_pos] == '\\' && _pos + 1 < _s.Length) _pos++;
                    sb.Append(_s[_pos++]);
                }
                Expect("]");
                return new OperandProperty(sb.ToString());
            }
            if (c == '\'')
            {
                var sb = new StringBuilder();
                _pos++;
                while (true)
                {
                    if (_pos >= _s.Length) throw new CriteriaParserException("Unterminated string");
                    if (_s[_pos] == '\'')
                    {
                        if (_pos + 1 < _s.Length && _s[_pos + 1] == '\'') { sb.Append('\''); _pos += 2; continue; }
                        _pos++;
                        break;
                    }
                    sb.Append(_s[_pos++]);
                }
                return new OperandValue(sb.ToString());
            }
            if (c == '#')
            {
                int end = _s.IndexOf('#', _pos + 1);
                if (end < 0) throw new CriteriaParserException("Unterminated date");
                var text = _s.Substring(_pos + 1, end - _pos - 1);
                _pos = end + 1;
                return new OperandValue(DateTime.Parse(text, CultureInfo.InvariantCulture));
            }
            if (c == '{')
            {
                int end = _s.IndexOf('}', _pos + 1);
                if (end < 0) throw new CriteriaParserException("Unterminated guid");
                var text = _s.Substring(_pos + 1, end - _pos - 1);
                _pos = end + 1;
                return new OperandValue(new Guid(text));
            }
            if (c == '?')
            {
                _pos++;
                return new OperandValue(_paramIndex < _params.Length ? _params[_paramIndex++] : null);
            }
            if (char.IsDigit(c) || c == '-' || c == '.')
            {
                int start = _pos;
                _pos++;
                while (_pos < _s.Length && (char.IsDigit(_s[_pos]) || _s[_pos] == '.' || _s[_pos] == 'e' || _s[_pos] == 'E')) _pos++;
                var text = _s.Substring(start, _pos - start);
                if (_pos < _s.Length && (_s[_pos] == 'm' || _s[_pos] == 'M')) { _pos++; return new OperandValue(decimal.Parse(text, CultureInfo.InvariantCulture)); }
                if (int.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, out int i)) return new OperandValue(i);
                if (long.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, out long l)) return new OperandValue(l);
                return new OperandValue(double.Parse(text, CultureInfo.InvariantCulture));
            }
            if (char.IsLetter(c) || c == '_')
            {
                int start = _pos;
                while (_pos < _s.Length && (char.IsLetterOrDigit(_s[_pos]) || _s[_pos] == '_' || _s[_pos] == '.')) _pos++;
                var word = _s.Substring(start, _pos - start);
                if (word.Equals("null", StringComparison.OrdinalIgnoreCase)) return new OperandValue(null);
                if (word.Equals("true", StringComparison.OrdinalIgnoreCase)) return new OperandValue(true);
                if (word.Equals("false", StringComparison.OrdinalIgnoreCase)) return new OperandValue(false);
                SkipWs();
                if (_pos < _s.Length && _s[_pos] == '(')
                {
                    _pos++;
                    var args = new List<CriteriaOperator>();
                    if (!TryWord(")"))
                    {
                        do args.Add(ParseOr()); while (TryWord(","));
                        Expect(")");
                    }
                    return new FunctionOperator(word, args.ToArray());
                }
                return new OperandProperty(word);
            }
            throw new CriteriaParserException("Unexpected character '" + c + "' at position " + _pos);
        }
    }
}

namespace DevExpress.Data.Filtering.Helpers
{
    public enum ClauseType { Equals, DoesNotEqual, Greater, GreaterOrEqual, Less, LessOrEqual, Between, NotBetween, Contains, DoesNotContain, BeginsWith, EndsWith, Like, NotLike, IsNull, IsNotNull, AnyOf, NoneOf }
    public enum FilterColumnClauseClass { Generic, String, Lookup, DateTime, Blob }
}
