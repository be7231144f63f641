// A stand-in of DevExpress XtraReports for this program's build and tests: the evaluator of the
// binding expressions that the program's layouts use: fields ([A], [A.B], [A].[B]), 'text' literals,
// numbers, True/False, + (concatenation or sum), = / == / <> / !=, And, Or, and the functions Iif,
// Replace, ToStr, Remove and NewLine. Whatever it does not understand gives Nothing (an empty text).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Reflection;
using System.Text;

namespace DevExpress.XtraReports.UI
{
    internal sealed class Expression
    {
        readonly string s;
        readonly Func<string, object> field;
        int i;

        Expression(string text, Func<string, object> field) { s = text; this.field = field; }

        /// <summary>The value of <paramref name="text"/>, or Nothing when it cannot be evaluated.</summary>
        public static object Evaluate(string text, Func<string, object> field)
        {
            if (string.IsNullOrWhiteSpace(text)) return null;
            try
            {
                var e = new Expression(text, field);
                var value = e.Or();
                e.Skip();
                return e.i == e.s.Length ? value : null;
            }
            catch (Exception) { return null; }
        }

        object Or()
        {
            var v = And();
            while (Word("Or") || Sym("||")) { var r = And(); v = Truth(v) || Truth(r); }
            return v;
        }

        object And()
        {
            var v = Compare();
            while (Word("And") || Sym("&&")) { var r = Compare(); v = Truth(v) && Truth(r); }
            return v;
        }

        /// <summary>
        /// Only equality and inequality are read here. The criteria language's &lt;, &gt;, &lt;=
        /// and &gt;= are not, so an expression that uses them gives Nothing in this stub.
        /// </summary>
        object Compare()
        {
            var v = Sum();
            if (Sym("==") || Sym("=")) return Same(v, Sum());
            if (Sym("<>") || Sym("!=")) return !Same(v, Sum());
            return v;
        }

        object Sum()
        {
            var v = Term();
            // Only + is read here. The -, *, / and % operators of the criteria language are not,
            // and an expression that uses them gives Nothing.
            while (Sym("+"))
            {
                var r = Term();
                if (v is string || r is string) v = Text(v) + Text(r);
                else if (v == null || r == null) v = null;
                else v = Convert.ToDecimal(v, CultureInfo.InvariantCulture) + Convert.ToDecimal(r, CultureInfo.InvariantCulture);
            }
            return v;
        }

        object Term()
        {
            Skip();
            if (i >= s.Length) throw new FormatException();
            char c = s[i];
            if (c == '(') { i++; var v = Or(); Need(")"); return v; }
            if (c == '[') return field(FieldPath());
            if (c == '\'') return Literal();
            if (char.IsDigit(c)) return Number();
            if (char.IsLetter(c))
            {
                int start = i;
                while (i < s.Length && (char.IsLetterOrDigit(s[i]) || s[i] == '_')) i++;
                string name = s.Substring(start, i - start);
                if (name.Equals("True", StringComparison.OrdinalIgnoreCase)) return true;
                if (name.Equals("False", StringComparison.OrdinalIgnoreCase)) return false;
                // Not, which the criteria language reads as an operator, is taken as a function
                // name here and fails, so the expression gives Nothing.
                Need("(");
                var args = new List<object>();
                if (!Sym(")"))
                {
                    do args.Add(Or()); while (Sym(","));
                    Need(")");
                }
                return Call(name, args);
            }
            // A ?parameter reference or a #date# literal ends here and gives Nothing, though the
            // criteria language reads both.
            throw new FormatException();
        }

        static object Call(string name, List<object> a)
        {
            switch (name.ToLowerInvariant())
            {
                case "iif":
                    if (a.Count < 3 || a.Count % 2 == 0) throw new FormatException();
                    for (int k = 0; k + 1 < a.Count; k += 2)
                        if (Truth(a[k])) return a[k + 1];
                    return a[a.Count - 1];
                case "replace":
                    if (a.Count != 3) throw new FormatException();
                    if (a[0] == null) return null;
                    string find = Text(a[1]);
                    return find.Length == 0 ? Text(a[0]) : Text(a[0]).Replace(find, Text(a[2]));
                case "tostr":
                    if (a.Count != 1) throw new FormatException();
                    return Text(a[0]);
                case "remove":
                    if (a.Count != 2 && a.Count != 3) throw new FormatException();
                    string t = Text(a[0]);
                    int from = Convert.ToInt32(a[1], CultureInfo.InvariantCulture);
                    if (from >= t.Length) return t;
                    return a.Count == 2 ? t.Remove(from) : t.Remove(from, Math.Min(Convert.ToInt32(a[2], CultureInfo.InvariantCulture), t.Length - from));
                case "newline":
                    return Environment.NewLine;
                default:
                    // Other functions of the criteria language, such as Concat, Substring or
                    // Upper, end here and make the whole expression Nothing, where DevExpress
                    // evaluates them.
                    throw new FormatException();
            }
        }

        string FieldPath()
        {
            var path = new StringBuilder();
            do
            {
                int end = s.IndexOf(']', i);
                if (end < 0) throw new FormatException();
                if (path.Length > 0) path.Append('.');
                path.Append(s, i + 1, end - i - 1);
                i = end + 1;
            } while (i + 1 < s.Length && s[i] == '.' && s[i + 1] == '[' && ++i > 0);
            return path.ToString();
        }

        string Literal()
        {
            var sb = new StringBuilder();
            i++;
            while (true)
            {
                if (i >= s.Length) throw new FormatException();
                if (s[i] == '\'')
                {
                    if (i + 1 < s.Length && s[i + 1] == '\'') { sb.Append('\''); i += 2; continue; }
                    i++;
                    return sb.ToString();
                }
                sb.Append(s[i++]);
            }
        }

        object Number()
        {
            int start = i;
            while (i < s.Length && (char.IsDigit(s[i]) || s[i] == '.')) i++;
            string n = s.Substring(start, i - start);
            return n.Contains(".") ? (object)decimal.Parse(n, CultureInfo.InvariantCulture) : int.Parse(n, CultureInfo.InvariantCulture);
        }

        void Skip() { while (i < s.Length && char.IsWhiteSpace(s[i])) i++; }

        bool Sym(string sym)
        {
            Skip();
            if (string.CompareOrdinal(s, i, sym, 0, sym.Length) != 0) return false;
            // "=" must not take the first half of "==".
            if (sym == "=" && i + 1 < s.Length && s[i + 1] == '=') return false;
            i += sym.Length;
            return true;
        }

        bool Word(string word)
        {
            Skip();
            if (i + word.Length > s.Length || string.Compare(s, i, word, 0, word.Length, StringComparison.OrdinalIgnoreCase) != 0) return false;
            if (i + word.Length < s.Length && char.IsLetterOrDigit(s[i + word.Length])) return false;
            i += word.Length;
            return true;
        }

        void Need(string sym) { if (!Sym(sym)) throw new FormatException(); }

        internal static string Text(object v) => v == null ? "" : Convert.ToString(v, CultureInfo.CurrentCulture);

        internal static bool Truth(object v)
        {
            switch (v)
            {
                case null: return false;
                case bool b: return b;
                case string t: return bool.TryParse(t, out bool r) && r;
                default: return IsNumber(v) && Convert.ToDecimal(v, CultureInfo.InvariantCulture) != 0m;
            }
        }

        static bool Same(object a, object b)
        {
            if (a is string || b is string) return Text(a) == Text(b);
            if (a == null || b == null) return a == null && b == null;
            if (a is bool || b is bool) return Truth(a) == Truth(b);
            if (IsNumber(a) && IsNumber(b)) return Convert.ToDecimal(a, CultureInfo.InvariantCulture) == Convert.ToDecimal(b, CultureInfo.InvariantCulture);
            return a.Equals(b);
        }

        static bool IsNumber(object v) => v is int || v is long || v is short || v is byte || v is decimal || v is double || v is float;

        /// <summary>Member <paramref name="name"/> of a row: a property or field of an object, a column of
        /// a DataRow/DataRowView, a key of a dictionary; of a list, that of its first item.</summary>
        internal static object Member(object row, string name) => TryMember(row, name, out var value) ? value : null;

        /// <summary>Whether the row has that member (its value may still be Nothing).</summary>
        internal static bool TryMember(object row, string name, out object value)
        {
            value = null;
            if (row == null || row is string) return false;
            if (row is DataRowView view) row = view.Row;
            if (row is DataRow dr)
            {
                if (!dr.Table.Columns.Contains(name)) return false;
                value = Clean(dr[name]);
                return true;
            }
            if (row is IDictionary dict)
            {
                if (!dict.Contains(name)) return false;
                value = Clean(dict[name]);
                return true;
            }
            if (row is IEnumerable list)
            {
                foreach (var first in list) return TryMember(first, name, out value);
                return false;
            }
            const BindingFlags flags = BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase;
            foreach (var p in row.GetType().GetProperties(flags))
                if (p.GetIndexParameters().Length == 0 && string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase))
                {
                    value = Clean(p.GetValue(row, null));
                    return true;
                }
            var f = row.GetType().GetField(name, flags);
            if (f == null) return false;
            value = Clean(f.GetValue(row));
            return true;
        }

        static object Clean(object v) => v is DBNull ? null : v;
    }
}
