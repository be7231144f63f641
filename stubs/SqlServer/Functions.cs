// SQLite functions and the collation that give the SQL Server stand-in T-SQL semantics: case-insensitive
// comparison (CI collation, Unicode-aware, trailing blanks ignored), LIKE with [..] classes, CAST/CONVERT,
// dates, STR/SPACE, OBJECT_ID and DB_NAME. Errors carry the SQL Server number as "#n#message".
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

public static class Functions
{
    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
    static object N(object v) => v is DBNull ? null : v;

    static T Guard<T>(Func<T> f)
    {
        try { return f(); }
        catch (SqlError e) { throw new Exception($"#{e.Number}#{e.Message}"); }
    }

    public static void Register(Catalog cat)
    {
        var c = cat.Db;
        c.CreateCollation("CI", (a, b) => string.Compare(a.TrimEnd(' '), b.TrimEnd(' '), Inv, CompareOptions.IgnoreCase));
        c.CreateFunction("tcv", (object v, string k) => Guard(() => Conv.To(N(v), k[0])), true);
        c.CreateFunction("tcv", (object v, string k, long n) => Guard(() => Conv.To(N(v), k[0], (int)n)), true);
        c.CreateFunction("tlike", (object p, object v) => Like(N(p), N(v), null), true);
        c.CreateFunction("tlike", (object p, object v, object e) => Like(N(p), N(v), N(e) as string), true);
        c.CreateFunction("tnow", () => DateTime.Now.ToString(Conv.DateFmt, Inv), false);
        c.CreateFunction("tupper", (string s) => s?.ToUpperInvariant(), true);
        c.CreateFunction("tlower", (string s) => s?.ToLowerInvariant(), true);
        c.CreateFunction("tright", (string s, long n) => s == null ? null : n >= s.Length ? s : n <= 0 ? "" : s[^(int)n..], true);
        c.CreateFunction("tstr", (object v, long len, long dec) =>
        {
            if (N(v) == null) return null;
            var s = Convert.ToDouble(v, Inv).ToString("F" + dec, Inv);
            return s.Length > len ? new string('*', (int)len) : s.PadLeft((int)len);
        }, true);
        c.CreateFunction("tspace", (long n) => new string(' ', (int)Math.Max(0, n)), true);
        c.CreateFunction("treplicate", (string s, long n) => s == null ? null : string.Concat(Enumerable.Repeat(s, (int)Math.Max(0, n))), true);
        c.CreateFunction("tfloor", (double? d) => d.HasValue ? Math.Floor(d.Value) : (double?)null, true);
        c.CreateFunction("tceiling", (double? d) => d.HasValue ? Math.Ceiling(d.Value) : (double?)null, true);
        c.CreateFunction("tisnumeric", (object v) => N(v) switch { null => 0L, long or double => 1L, string s => double.TryParse(s, NumberStyles.Any, Inv, out _) ? 1L : 0L, _ => 0L }, true);
        c.CreateFunction("tnewid", () => Guid.NewGuid().ToString().ToUpperInvariant(), false);
        c.CreateFunction("tdbname", () => cat.Name, true);
        c.CreateFunction("tobjectid", (string n) => n == null ? null : cat.ObjectId(n), false);
        c.CreateFunction("tdadd", (object a, object b) => Guard<object>(() =>
        {
            var d = Conv.ParseDate(N(a)); if (d == null || N(b) == null) return null;
            var r = b is string s ? d.Value.Add(Conv.ParseDate(s).Value - new DateTime(1900, 1, 1)) : d.Value.AddDays(Convert.ToDouble(b, Inv));
            return r.ToString(Conv.DateFmt, Inv);
        }), true);
        c.CreateFunction("tdateadd", (string part, long n, object d) => Guard<object>(() =>
        {
            var x = Conv.ParseDate(N(d)); if (x == null) return null;
            var v = x.Value;
            v = Part(part) switch { "y" => v.AddYears((int)n), "m" => v.AddMonths((int)n), "d" => v.AddDays(n), "h" => v.AddHours(n), "n" => v.AddMinutes(n), "s" => v.AddSeconds(n), "w" => v.AddDays(7 * n), _ => v.AddMilliseconds(n) };
            return v.ToString(Conv.DateFmt, Inv);
        }), true);
        c.CreateFunction("tdatediff", (string part, object a, object b) => Guard<object>(() =>
        {
            var x = Conv.ParseDate(N(a)); var y = Conv.ParseDate(N(b)); if (x == null || y == null) return null;
            var p = Part(part); var (u, v) = (x.Value, y.Value);
            return p switch
            {
                "y" => (long)(v.Year - u.Year), "m" => (long)((v.Year - u.Year) * 12 + v.Month - u.Month), "d" => (long)(v.Date - u.Date).TotalDays,
                "h" => (long)Math.Floor((v - u).TotalHours), "n" => (long)Math.Floor((v - u).TotalMinutes), "s" => (long)Math.Floor((v - u).TotalSeconds), "w" => (long)((v.Date - u.Date).TotalDays / 7),
                _ => (long)(v - u).TotalMilliseconds
            };
        }), true);
        c.CreateFunction("tdatepart", (string part, object d) => Guard<object>(() =>
        {
            var x = Conv.ParseDate(N(d)); if (x == null) return null; var v = x.Value;
            return (long)(Part(part) switch { "y" => v.Year, "m" => v.Month, "d" => v.Day, "h" => v.Hour, "n" => v.Minute, "s" => v.Second, "w" => (int)v.DayOfWeek + 1, _ => v.Millisecond });
        }), true);
        c.CreateFunction("tfmt", (object d, long style) => Guard<object>(() =>
        {
            var x = Conv.ParseDate(N(d)); if (x == null) return null;
            string f = style switch { 103 => "dd/MM/yyyy", 101 => "MM/dd/yyyy", 104 => "dd.MM.yyyy", 105 => "dd-MM-yyyy", 112 => "yyyyMMdd", 108 => "HH:mm:ss", 23 => "yyyy-MM-dd", 120 or 20 => "yyyy-MM-dd HH:mm:ss", 126 => "yyyy-MM-ddTHH:mm:ss.fff", _ => "yyyy-MM-dd HH:mm:ss.fff" };
            return x.Value.ToString(f, Inv);
        }), true);
    }

    /// <summary>
    /// Week shares the weekday part and dayofyear shares day, so DATEPART(week) gives the day of
    /// week and DATEPART(dayofyear) the day of month here, unlike SQL Server.
    /// </summary>
    static string Part(string p) => p.ToLowerInvariant() switch
    {
        "year" or "yy" or "yyyy" => "y", "month" or "mm" or "m" => "m", "day" or "dd" or "d" or "dayofyear" or "dy" or "y" => "d", "hour" or "hh" => "h",
        "minute" or "mi" or "n" => "n", "second" or "ss" or "s" => "s", "week" or "wk" or "ww" or "weekday" or "dw" => "w", _ => "ms"
    };

    static readonly Dictionary<string, Regex> likeCache = new();
    static object Like(object pat, object val, string esc)
    {
        if (pat == null || val == null) return null;
        var p = Convert.ToString(pat, Inv); var v = Convert.ToString(val, Inv);
        Regex rx;
        lock (likeCache)
            if (!likeCache.TryGetValue(p + "\0" + esc, out rx))
            {
                var sb = new StringBuilder("^");
                for (int i = 0; i < p.Length; i++)
                {
                    char ch = p[i];
                    if (esc != null && esc.Length > 0 && ch == esc[0] && i + 1 < p.Length) { sb.Append(Regex.Escape(p[++i].ToString())); continue; }
                    if (ch == '%') sb.Append(".*");
                    else if (ch == '_') sb.Append('.');
                    else if (ch == '[')
                    {
                        int e = p.IndexOf(']', i + 1);
                        if (e < 0) { sb.Append("\\["); continue; }
                        var cls = p.Substring(i + 1, e - i - 1); i = e;
                        sb.Append('[').Append(cls.StartsWith('^') ? "^" + cls[1..].Replace("\\", "\\\\") : cls.Replace("\\", "\\\\")).Append(']');
                    }
                    else sb.Append(Regex.Escape(ch.ToString()));
                }
                likeCache[p + "\0" + esc] = rx = new Regex(sb.Append('$').ToString(), RegexOptions.IgnoreCase | RegexOptions.Singleline | RegexOptions.CultureInvariant);
            }
        return rx.IsMatch(v.TrimEnd(' ')) || rx.IsMatch(v) ? 1L : 0L;
    }
}
