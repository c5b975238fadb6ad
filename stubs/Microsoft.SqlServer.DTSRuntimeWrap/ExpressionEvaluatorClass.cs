// Stands in for the SSIS expression evaluator of Microsoft.SqlServer.DTSRuntimeWrap
// (Microsoft.SqlServer.Dts.Runtime.Wrapper.ExpressionEvaluatorClass). It evaluates the plain forms the
// callers build: string and number literals, variable references (@[Namespace::Name], @Name) and "+".
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace Microsoft.SqlServer.Dts.Runtime.Wrapper
{
    public class ExpressionEvaluatorClass
    {
        public string Expression { get; set; }

        public void Evaluate(IDTSVariableDispenser100 variableDispenser, out object result, bool fSetResultAsString)
        {
            var terms = Split(Expression ?? string.Empty);
            object value = null;
            foreach (var term in terms)
            {
                object v = EvaluateTerm(term, variableDispenser);
                if (value == null) value = v;
                else if (value is string || v is string) value = Convert.ToString(value, CultureInfo.InvariantCulture) + Convert.ToString(v, CultureInfo.InvariantCulture);
                else value = Convert.ToDecimal(value, CultureInfo.InvariantCulture) + Convert.ToDecimal(v, CultureInfo.InvariantCulture);
            }
            result = fSetResultAsString ? Convert.ToString(value, CultureInfo.InvariantCulture) : value;
        }

        private static List<string> Split(string expression)
        {
            var terms = new List<string>();
            var current = new StringBuilder();
            bool inString = false, inBracket = false;
            for (int i = 0; i < expression.Length; i++)
            {
                char c = expression[i];
                if (inString)
                {
                    current.Append(c);
                    if (c == '\\' && i + 1 < expression.Length) current.Append(expression[++i]);
                    else if (c == '"') inString = false;
                }
                else if (c == '"') { inString = true; current.Append(c); }
                else if (c == '[') { inBracket = true; current.Append(c); }
                else if (c == ']') { inBracket = false; current.Append(c); }
                else if (c == '+' && !inBracket) { terms.Add(current.ToString().Trim()); current.Clear(); }
                else current.Append(c);
            }
            if (current.ToString().Trim().Length > 0 || terms.Count == 0) terms.Add(current.ToString().Trim());
            return terms;
        }

        private static object EvaluateTerm(string term, IDTSVariableDispenser100 dispenser)
        {
            if (term.StartsWith("(") && term.EndsWith(")")) term = term.Substring(1, term.Length - 2).Trim();
            if (term.StartsWith("\"") && term.EndsWith("\"") && term.Length >= 2) return Unescape(term.Substring(1, term.Length - 2));
            if (term.StartsWith("@"))
            {
                string name = term.Substring(1).Trim();
                if (name.StartsWith("[") && name.EndsWith("]")) name = name.Substring(1, name.Length - 2);
                if (dispenser == null) throw new ArgumentException("No variables for the expression.");
                IDTSVariables100 vars = null;
                dispenser.LockOneForRead(name, ref vars);
                try { return vars[name].Value; }
                finally { vars.Unlock(); }
            }
            if (decimal.TryParse(term, NumberStyles.Number, CultureInfo.InvariantCulture, out var number))
                return term.Contains(".") ? (object)number : (object)(int)number;
            if (term.Equals("true", StringComparison.OrdinalIgnoreCase)) return true;
            if (term.Equals("false", StringComparison.OrdinalIgnoreCase)) return false;
            throw new FormatException("The expression \"" + term + "\" cannot be evaluated.");
        }

        private static string Unescape(string s)
        {
            var sb = new StringBuilder();
            for (int i = 0; i < s.Length; i++)
            {
                if (s[i] == '\\' && i + 1 < s.Length)
                {
                    char n = s[++i];
                    sb.Append(n == 'n' ? '\n' : n == 't' ? '\t' : n == 'r' ? '\r' : n);
                }
                else sb.Append(s[i]);
            }
            return sb.ToString();
        }
    }
}
