// Stand-in for the Crystal Reports record selection formula engine: a small evaluator of its own.
//
// Understood: comparisons  operand (= <> < > <= >=) operand,  operand in [a, b, ...],  operand in a to b,
// operand in {?Param};  and, or, not, parentheses;  a lone boolean field or True/False.
// Operands: {Table.Field}, {?Parameter} (its current values: "=" matches any of them, a range value
// matches by its bounds), 'text' or "text", numbers, #date#, True, False.
// Anything else (functions, formula fields, arithmetic, other operators) is "unknown": an unknown part
// and a parameter without values leave rows unfiltered (three-valued logic, unknown counts as true at
// the top). Strings compare case-insensitively; a field's type decides how the other side is converted.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using CrystalDecisions.Shared;

namespace CrystalDecisions.CrystalReports.Engine
{
    internal sealed class SelectionFormula
    {
        private enum TokenKind { Field, Param, Str, Num, Date, Ident, Op, LParen, RParen, LBrack, RBrack, Comma, End }

        private struct Tok
        {
            public TokenKind Kind; public string Text;
            public Tok(TokenKind kind, string text) { Kind = kind; Text = text; }
            public bool Is(string word) { return Kind == TokenKind.Ident && string.Equals(Text, word, StringComparison.OrdinalIgnoreCase); }
        }

        private sealed class Range { public object Lo, Hi; public RangeBoundType LoType, HiType; }

        private delegate bool? Node(Dictionary<string, object> row);
        private delegate List<object> Operand(Dictionary<string, object> row);   // null = unknown

        private readonly Func<string, ParameterValues> parameters;
        private readonly List<Tok> toks;
        private readonly Node root;
        private int pos;

        internal SelectionFormula(string formula, Func<string, ParameterValues> parameters)
        {
            this.parameters = parameters;
            toks = Tokenize(formula ?? "");
            if (toks.Count == 1) { root = r => true; return; }
            root = ParseOr();
            if (Peek.Kind != TokenKind.End) root = r => null;   // trailing text we did not understand
        }

        internal bool Matches(Dictionary<string, object> row) { return root(row) ?? true; }

        // ------------------------------------------------------------ tokens

        private static List<Tok> Tokenize(string s)
        {
            var list = new List<Tok>();
            int i = 0;
            while (i < s.Length)
            {
                char c = s[i];
                if (char.IsWhiteSpace(c)) { i++; continue; }
                if (c == '{')
                {
                    int end = s.IndexOf('}', i);
                    if (end < 0) end = s.Length - 1;
                    string inner = s.Substring(i + 1, Math.Max(0, end - i - 1)).Trim();
                    list.Add(inner.StartsWith("?") ? new Tok(TokenKind.Param, inner.Substring(1)) : new Tok(TokenKind.Field, inner));
                    i = end + 1; continue;
                }
                if (c == '\'' || c == '"')
                {
                    var sb = new StringBuilder(); i++;
                    while (i < s.Length)
                    {
                        if (s[i] == c) { if (i + 1 < s.Length && s[i + 1] == c) { sb.Append(c); i += 2; continue; } i++; break; }
                        sb.Append(s[i++]);
                    }
                    list.Add(new Tok(TokenKind.Str, sb.ToString())); continue;
                }
                if (c == '#')
                {
                    int end = s.IndexOf('#', i + 1);
                    if (end < 0) end = s.Length;
                    list.Add(new Tok(TokenKind.Date, s.Substring(i + 1, end - i - 1))); i = end + 1; continue;
                }
                bool negative = c == '-' && i + 1 < s.Length && char.IsDigit(s[i + 1])
                                && (list.Count == 0 || list[list.Count - 1].Kind == TokenKind.Op || list[list.Count - 1].Kind == TokenKind.LParen
                                    || list[list.Count - 1].Kind == TokenKind.LBrack || list[list.Count - 1].Kind == TokenKind.Comma
                                    || list[list.Count - 1].Is("in") || list[list.Count - 1].Is("to"));
                if (char.IsDigit(c) || negative)
                {
                    int start = i++;
                    while (i < s.Length && (char.IsDigit(s[i]) || s[i] == '.')) i++;
                    list.Add(new Tok(TokenKind.Num, s.Substring(start, i - start))); continue;
                }
                if (char.IsLetter(c) || c == '_')
                {
                    int start = i;
                    while (i < s.Length && (char.IsLetterOrDigit(s[i]) || s[i] == '_')) i++;
                    list.Add(new Tok(TokenKind.Ident, s.Substring(start, i - start))); continue;
                }
                string two = i + 1 < s.Length ? s.Substring(i, 2) : "";
                if (two == "<>" || two == "<=" || two == ">=") { list.Add(new Tok(TokenKind.Op, two)); i += 2; continue; }
                switch (c)
                {
                    case '(': list.Add(new Tok(TokenKind.LParen, "(")); break;
                    case ')': list.Add(new Tok(TokenKind.RParen, ")")); break;
                    case '[': list.Add(new Tok(TokenKind.LBrack, "[")); break;
                    case ']': list.Add(new Tok(TokenKind.RBrack, "]")); break;
                    case ',': list.Add(new Tok(TokenKind.Comma, ",")); break;
                    default: list.Add(new Tok(TokenKind.Op, c.ToString())); break;
                }
                i++;
            }
            list.Add(new Tok(TokenKind.End, ""));
            return list;
        }

        private Tok Peek => toks[pos];
        private Tok Next() { var t = toks[pos]; if (pos < toks.Count - 1) pos++; return t; }

        // ------------------------------------------------------------ parser

        private Node ParseOr()
        {
            var parts = new List<Node> { ParseAnd() };
            while (Peek.Is("or")) { pos++; parts.Add(ParseAnd()); }
            if (parts.Count == 1) return parts[0];
            return row =>
            {
                bool unknown = false;
                foreach (var p in parts) { var v = p(row); if (v == true) return true; if (v == null) unknown = true; }
                return unknown ? (bool?)null : false;
            };
        }

        private Node ParseAnd()
        {
            var parts = new List<Node> { ParseNot() };
            while (Peek.Is("and")) { pos++; parts.Add(ParseNot()); }
            if (parts.Count == 1) return parts[0];
            return row =>
            {
                bool unknown = false;
                foreach (var p in parts) { var v = p(row); if (v == false) return false; if (v == null) unknown = true; }
                return unknown ? (bool?)null : true;
            };
        }

        private Node ParseNot()
        {
            if (Peek.Is("not")) { pos++; var inner = ParseNot(); return row => { var v = inner(row); return v == null ? null : !v; }; }
            return ParsePrimary();
        }

        private Node ParsePrimary()
        {
            int start = pos;
            try
            {
                if (Peek.Kind == TokenKind.LParen)
                {
                    pos++;
                    var inner = ParseOr();
                    if (Next().Kind != TokenKind.RParen) throw new FormatException();
                    return inner;
                }
                var left = ParseOperand();
                if (Peek.Kind == TokenKind.Op && IsComparison(Peek.Text))
                {
                    string op = Next().Text;
                    var right = ParseOperand();
                    return row => Compare(op, left(row), right(row));
                }
                if (Peek.Is("in"))
                {
                    pos++;
                    Operand set;
                    if (Peek.Kind == TokenKind.LBrack)
                    {
                        pos++;
                        var items = new List<Operand>();
                        while (Peek.Kind != TokenKind.RBrack)
                        {
                            items.Add(ParseOperand());
                            if (Peek.Kind == TokenKind.Comma) pos++;
                            else if (Peek.Kind != TokenKind.RBrack) throw new FormatException();
                        }
                        pos++;
                        set = row =>
                        {
                            var all = new List<object>();
                            foreach (var it in items) { var v = it(row); if (v == null) return null; all.AddRange(v); }
                            return all;
                        };
                    }
                    else
                    {
                        var lo = ParseOperand();
                        // Only the inclusive "to" is understood here. Crystal's exclusive range
                        // forms such as "to_", "_to" or "_to_" tokenize as other words, so such a
                        // range ends up unknown and excludes no rows, unlike Crystal Reports,
                        // which applies them.
                        if (Peek.Is("to"))
                        {
                            pos++;
                            var hi = ParseOperand();
                            set = row =>
                            {
                                var a = lo(row); var b = hi(row);
                                if (a == null || b == null || a.Count != 1 || b.Count != 1) return null;
                                return new List<object> { new Range { Lo = a[0], Hi = b[0], LoType = RangeBoundType.BoundInclusive, HiType = RangeBoundType.BoundInclusive } };
                            };
                        }
                        else set = lo;
                    }
                    return row => Compare("=", left(row), set(row));
                }
                if (Peek.Kind == TokenKind.End || Peek.Kind == TokenKind.RParen || Peek.Is("and") || Peek.Is("or"))
                    return row => { var v = left(row); return v != null && v.Count == 1 && v[0] is bool ? (bool?)(bool)v[0] : null; };
                throw new FormatException();
            }
            catch (FormatException)
            {
                // Unknown part: skip to the next "and"/"or"/")" at this level and let it count as unknown.
                pos = start;
                int depth = 0;
                while (Peek.Kind != TokenKind.End)
                {
                    if (depth == 0 && (Peek.Kind == TokenKind.RParen || Peek.Is("and") || Peek.Is("or"))) break;
                    if (Peek.Kind == TokenKind.LParen || Peek.Kind == TokenKind.LBrack) depth++;
                    if (Peek.Kind == TokenKind.RParen || Peek.Kind == TokenKind.RBrack) depth--;
                    pos++;
                }
                if (pos == start && (Peek.Is("and") || Peek.Is("or"))) pos++;
                return row => null;
            }
        }

        private static bool IsComparison(string op)
        {
            return op == "=" || op == "<>" || op == "<" || op == ">" || op == "<=" || op == ">=";
        }

        private Operand ParseOperand()
        {
            var t = Next();
            switch (t.Kind)
            {
                case TokenKind.Field:
                    return row => { object v; return row.TryGetValue(t.Text, out v) ? new List<object> { v } : null; };
                case TokenKind.Param:
                    return row =>
                    {
                        var values = parameters(t.Text);
                        if (values == null || values.Count == 0) return null;
                        return values.Select(v =>
                        {
                            var r = v as ParameterRangeValue;
                            if (r != null) return (object)new Range { Lo = r.StartValue, Hi = r.EndValue, LoType = r.LowerBoundType, HiType = r.UpperBoundType };
                            return ((ParameterDiscreteValue)v).Value;
                        }).ToList();
                    };
                case TokenKind.Str: { var l = new List<object> { t.Text }; return row => l; }
                case TokenKind.Num: { var l = new List<object> { double.Parse(t.Text, CultureInfo.InvariantCulture) }; return row => l; }
                case TokenKind.Date:
                    {
                        DateTime d;
                        if (!TryDate(t.Text, out d)) throw new FormatException();
                        var l = new List<object> { d }; return row => l;
                    }
                case TokenKind.Ident:
                    if (t.Is("true") || t.Is("false")) { var l = new List<object> { t.Is("true") }; return row => l; }
                    break;
            }
            throw new FormatException();
        }

        // ------------------------------------------------------------ evaluation

        private static bool? Compare(string op, List<object> left, List<object> right)
        {
            if (left == null || right == null) return null;
            if (op == "=" || op == "<>")
            {
                bool any = left.Any(l => right.Any(r => AreEqual(l, r)));
                return op == "=" ? any : !any;
            }
            return left.Any(l => right.Any(r =>
            {
                if (l is Range || r is Range) return false;
                int? c = CompareValues(l, r);
                if (c == null) return false;
                switch (op)
                {
                    case "<": return c < 0;
                    case ">": return c > 0;
                    case "<=": return c <= 0;
                    default: return c >= 0;
                }
            }));
        }

        private static bool AreEqual(object a, object b)
        {
            var ra = a as Range; var rb = b as Range;
            if (ra != null && rb != null) return false;
            if (ra != null) return InRange(b, ra);
            if (rb != null) return InRange(a, rb);
            if (a == null || b == null) return a == null && b == null;
            return CompareValues(a, b) == 0;
        }

        private static bool InRange(object x, Range r)
        {
            if (x == null) return false;
            if (r.LoType != RangeBoundType.NoBound && !IsBlank(r.Lo))
            {
                int? c = CompareValues(x, r.Lo);
                if (c == null || c < 0 || (c == 0 && r.LoType == RangeBoundType.BoundExclusive)) return false;
            }
            if (r.HiType != RangeBoundType.NoBound && !IsBlank(r.Hi))
            {
                int? c = CompareValues(x, r.Hi);
                if (c == null || c > 0 || (c == 0 && r.HiType == RangeBoundType.BoundExclusive)) return false;
            }
            return true;
        }

        private static bool IsBlank(object v) { return v == null || (v is string && ((string)v).Length == 0); }

        /// <summary>Compares after converting to the side that is a date, number or boolean; else as text.</summary>
        private static int? CompareValues(object a, object b)
        {
            if (a == null || b == null) return null;
            if (a is DateTime || b is DateTime)
            {
                DateTime x, y;
                if (!ToDate(a, out x) || !ToDate(b, out y)) return null;
                return x.CompareTo(y);
            }
            if (IsNumber(a) || IsNumber(b))
            {
                double x, y;
                if (!ToNumber(a, out x) || !ToNumber(b, out y)) return null;
                return x.CompareTo(y);
            }
            if (a is bool || b is bool)
            {
                bool x, y;
                if (!ToBool(a, out x) || !ToBool(b, out y)) return null;
                return x.CompareTo(y);
            }
            return string.Compare(Convert.ToString(a, CultureInfo.InvariantCulture), Convert.ToString(b, CultureInfo.InvariantCulture),
                                  StringComparison.OrdinalIgnoreCase);
        }

        private static bool IsNumber(object v) { return v is double || v is int || v is long || v is decimal || v is float || v is short; }

        private static bool ToNumber(object v, out double d)
        {
            if (IsNumber(v)) { d = Convert.ToDouble(v, CultureInfo.InvariantCulture); return true; }
            string s = Convert.ToString(v, CultureInfo.InvariantCulture)?.Trim();
            return double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out d)
                || double.TryParse(s, NumberStyles.Float, CultureInfo.CurrentCulture, out d);
        }

        private static bool ToDate(object v, out DateTime d)
        {
            if (v is DateTime) { d = (DateTime)v; return true; }
            return TryDate(Convert.ToString(v, CultureInfo.InvariantCulture), out d);
        }

        private static bool TryDate(string s, out DateTime d)
        {
            s = (s ?? "").Trim();
            return DateTime.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.None, out d)
                || DateTime.TryParse(s, CultureInfo.CurrentCulture, DateTimeStyles.None, out d);
        }

        private static bool ToBool(object v, out bool b)
        {
            if (v is bool) { b = (bool)v; return true; }
            string s = Convert.ToString(v, CultureInfo.InvariantCulture)?.Trim() ?? "";
            if (s == "1" || s.Equals("true", StringComparison.OrdinalIgnoreCase)) { b = true; return true; }
            if (s == "0" || s.Equals("false", StringComparison.OrdinalIgnoreCase)) { b = false; return true; }
            b = false; return false;
        }
    }
}
