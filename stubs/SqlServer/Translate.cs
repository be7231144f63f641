// T-SQL -> SQLite translation for the SQL Server stand-in. Resolves names case-insensitively (accents too)
// against the catalog's column metadata, infers SQL Server result types, and applies SQL Server's implicit
// conversions (strings against bit/date/number columns, 'True'/'False', both date literal formats).
using System.Globalization;
using System.Text;

namespace SqlServerStandIn;

public class ColMeta { public string Name; public SqlType T; public bool Nullable = true, Identity; }
public class TableMeta { public long Id; public string Name; public List<ColMeta> Cols = new(); }

public class Src { public string Alias, Sql; public List<(string Name, SqlType T)> Cols; public bool Bare; }
public class Scope { public List<Src> Srcs = new(); public Scope Parent; public List<string> ItemAliases; }

public record OutCol(string Name, SqlType T);
public class Translated { public string Sql; public List<OutCol> Cols; public byte CurCmd = 0xC1; }

public class Translator
{
    readonly Catalog cat; readonly Dictionary<string, (SqlType T, object V)> pars;
    readonly Dictionary<string, Src> ctes = new();
    public Translator(Catalog c, Dictionary<string, (SqlType, object)> p) { cat = c; pars = p; }

    public static string Fold(string s) => s.ToUpperInvariant();
    static string Q(string id) => "\"" + id.Replace("\"", "\"\"") + "\"";
    public static string Str(string s) => "'" + s.Replace("'", "''") + "'";

    // catalog views: name -> (sqlite view, columns)
    static readonly SqlType Nv = new("nvarchar", 128), I = SqlType.Int, B = SqlType.Bit;
    public static readonly Dictionary<string, (string View, (string, SqlType)[] Cols)> Views = new(StringComparer.OrdinalIgnoreCase)
    {
        ["INFORMATION_SCHEMA.TABLES"] = ("_is_tables", new[] { ("TABLE_CATALOG", Nv), ("TABLE_SCHEMA", Nv), ("TABLE_NAME", Nv), ("TABLE_TYPE", new SqlType("varchar", 10)) }),
        ["INFORMATION_SCHEMA.COLUMNS"] = ("_is_columns", new[] { ("TABLE_CATALOG", Nv), ("TABLE_SCHEMA", Nv), ("TABLE_NAME", Nv), ("COLUMN_NAME", Nv), ("ORDINAL_POSITION", I),
            ("COLUMN_DEFAULT", new SqlType("nvarchar", 4000)), ("IS_NULLABLE", new SqlType("varchar", 3)), ("DATA_TYPE", Nv), ("CHARACTER_MAXIMUM_LENGTH", I), ("NUMERIC_PRECISION", new SqlType("tinyint")), ("NUMERIC_SCALE", I) }),
        ["sys.tables"] = ("_sys_tables", new[] { ("name", Nv), ("object_id", I), ("id", I), ("schema_id", I), ("type", new SqlType("char", 2)), ("xtype", new SqlType("char", 2)), ("type_desc", Nv) }),
        ["sys.columns"] = ("_sys_columns", new[] { ("object_id", I), ("id", I), ("name", Nv), ("column_id", I), ("colid", new SqlType("smallint")), ("max_length", new SqlType("smallint")), ("length", new SqlType("smallint")), ("is_nullable", B), ("isnullable", I), ("is_identity", B), ("type_name", Nv) }),
        ["sys.indexes"] = ("_sys_indexes", new[] { ("object_id", I), ("name", Nv), ("index_id", I), ("type", new SqlType("tinyint")), ("is_unique", B), ("is_primary_key", B) }),
    };
    static Translator()
    {
        // The names sys.objects, sysobjects and dbo.sysobjects read the same view as sys.tables,
        // and syscolumns and sysindexes read the ones for sys.columns and sys.indexes, each with
        // only the columns listed above. In SQL Server these are separate views with many more
        // columns, and sys.objects also covers views, procedures and constraints.
        Views["sys.objects"] = Views["sys.tables"]; Views["sysobjects"] = Views["sys.tables"]; Views["syscolumns"] = Views["sys.columns"];
        Views["sysindexes"] = Views["sys.indexes"]; Views["dbo.sysobjects"] = Views["sys.tables"]; Views["dbo.syscolumns"] = Views["sys.columns"];
    }

    public TableMeta Table(TableRef tr)
    {
        var t = cat.Find(tr.Name);
        if (t == null) throw new SqlError(208, $"Invalid object name '{tr.Name}'.");
        return t;
    }

    // ---------------- statements ----------------
    public Translated Stmt(Stmt s)
    {
        switch (s)
        {
            case Select q: { var sql = Sel(q, null, out var cols, null); return new Translated { Sql = sql, Cols = cols }; }
            case Insert ins: return Ins(ins);
            case Update up: return Upd(up);
            case Delete del: return Del(del);
        }
        throw new SqlError(102, "Unsupported statement.");
    }

    Translated Ins(Insert s)
    {
        var t = Table(s.Table);
        var cols = s.Cols != null ? s.Cols.Select(c => FindCol(t, c)).ToList() : t.Cols.Where(c => !c.Identity).ToList();
        var sb = new StringBuilder("INSERT INTO " + Q(t.Name) + " ");
        if (cols.Count > 0) sb.Append("(" + string.Join(",", cols.Select(c => Q(c.Name))) + ") ");
        if (s.Rows != null)
        {
            if (s.Rows.Count == 1 && s.Rows[0].Count == 0) sb.Append("DEFAULT VALUES");
            else
            {
                sb.Append("VALUES ");
                sb.Append(string.Join(",", s.Rows.Select(row =>
                {
                    if (row.Count != cols.Count) throw new SqlError(110, "There are fewer columns in the INSERT statement than values specified in the VALUES clause.");
                    return "(" + string.Join(",", row.Select((e, i) => Assign(e, cols[i], new Scope()))) + ")";
                })));
            }
        }
        else sb.Append(Sel(s.Query, null, out _, cols));
        var r = new Translated { CurCmd = 0xC3 };
        if (s.Output != null)
        {
            var sc = new Scope(); sc.Srcs.Add(new Src { Alias = "INSERTED", Bare = true, Cols = t.Cols.Select(c => (c.Name, c.T)).ToList() });
            r.Cols = new(); sb.Append(" RETURNING " + Items(s.Output, sc, r.Cols, null));
        }
        r.Sql = sb.ToString();
        return r;
    }

    string Assign(Expr e, ColMeta c, Scope sc)
    {
        var (sql, ty) = X(e, sc);
        return Coerce(e, sql, ty, c.T, true);
    }

    ColMeta FindCol(TableMeta t, string name) =>
        t.Cols.FirstOrDefault(c => Fold(c.Name) == Fold(name)) ?? throw new SqlError(207, $"Invalid column name '{name}'.");

    Translated Upd(Update s)
    {
        var sc = new Scope(); TableMeta t; string alias;
        var sb = new StringBuilder("UPDATE ");
        string fromSql = "";
        var extraWhere = new List<string>();
        if (s.From != null)
        {   // UPDATE x SET ... FROM T x JOIN ...: the target becomes UPDATE T AS x, the other sources go to FROM
            var target = s.From.FirstOrDefault(f => f.Sub == null && (Fold(f.Alias ?? f.Name) == Fold(s.Target.Name) || Fold(f.Name) == Fold(s.Target.Name)));
            t = Table(target ?? s.Target); alias = target?.Alias ?? t.Name;
            sc.Srcs.Add(new Src { Alias = alias, Sql = Q(alias), Cols = t.Cols.Select(c => (c.Name, c.T)).ToList() });
            var rest = s.From.Where(f => f != target).ToList();
            var parts = new List<string>();
            foreach (var f in rest)
            {
                var src = Source(f, sc, null); sc.Srcs.Add(src);
                if (parts.Count == 0) { parts.Add(src.Sql); if (f.On != null) extraWhere.Add(Cnd(f.On, sc)); }
                else parts.Add((f.JoinType == "CROSS" ? " CROSS JOIN " : " " + f.JoinType + " JOIN ") + src.Sql + (f.On != null ? " ON " + Cnd(f.On, sc) : ""));
            }
            if (target?.On != null) extraWhere.Add(Cnd(target.On, sc));
            if (parts.Count > 0) fromSql = " FROM " + string.Join("", parts);
            sb.Append(Q(t.Name) + " AS " + Q(alias));
        }
        else
        {
            t = Table(s.Target); alias = s.Target.Name;
            sc.Srcs.Add(new Src { Alias = t.Name, Sql = Q(t.Name), Cols = t.Cols.Select(c => (c.Name, c.T)).ToList() });
            sb.Append(Q(t.Name));
        }
        sb.Append(" SET ");
        sb.Append(string.Join(", ", s.Sets.Select(x => { var c = FindCol(t, x.C.Name); return Q(c.Name) + " = " + Assign(x.E, c, sc); })));
        sb.Append(fromSql);
        if (s.Where != null) extraWhere.Add(Cnd(s.Where, sc));
        // This TOP limit picks the first n rows of the whole table, and the WHERE test applies on
        // top of that. SQL Server's UPDATE TOP (n) instead takes n of the rows that qualify.
        if (s.Top != null) extraWhere.Add($"rowid IN (SELECT rowid FROM {Q(t.Name)} LIMIT {X(s.Top, sc).Sql})");
        if (extraWhere.Count > 0) sb.Append(" WHERE " + string.Join(" AND ", extraWhere.Select(w => "(" + w + ")")));
        return new Translated { Sql = sb.ToString(), CurCmd = 0xC5 };
    }

    Translated Del(Delete s)
    {
        var t = Table(s.Target);
        if (s.From == null && s.Top == null)
        {
            var sc = new Scope(); sc.Srcs.Add(new Src { Alias = t.Name, Sql = Q(t.Name), Cols = t.Cols.Select(c => (c.Name, c.T)).ToList() });
            return new Translated { Sql = "DELETE FROM " + Q(t.Name) + (s.Where != null ? " WHERE " + Cnd(s.Where, sc) : ""), CurCmd = 0xC4 };
        }
        // DELETE [TOP(n)] x FROM T x JOIN ... WHERE ...: delete the rowids the query finds
        var q = new Select { From = s.From ?? new() { new TableRef { Name = t.Name } }, Where = s.Where, Top = s.Top };
        var tgt = q.From.FirstOrDefault(f => Fold(f.Alias ?? f.Name ?? "") == Fold(s.Target.Name)) ?? q.From[0];
        q.Items.Add((new Col { Qual = tgt.Alias ?? tgt.Name, Name = "rowid" }, null));
        return new Translated { Sql = $"DELETE FROM {Q(t.Name)} WHERE rowid IN ({Sel(q, null, out _, null)})", CurCmd = 0xC4 };
    }

    // ---------------- SELECT ----------------
    public string Sel(Select s, Scope outer, out List<OutCol> cols, List<ColMeta> target)
    {
        var sb = new StringBuilder();
        if (s.With != null)
        {
            var parts = new List<string>();
            foreach (var (name, cn, q) in s.With)
            {
                var body = Sel(q, outer, out var cc, null);
                var names = cn ?? cc.Select(c => c.Name).ToList();
                parts.Add(Q(name) + "(" + string.Join(",", names.Select(Q)) + ") AS (" + body + ")");
                ctes[Fold(name)] = new Src { Alias = name, Sql = Q(name), Cols = names.Select((n, i) => (n, cc[i].T)).ToList() };
            }
            sb.Append("WITH " + string.Join(", ", parts) + " ");
        }
        var sc = new Scope { Parent = outer };
        var from = new StringBuilder();
        for (int i = 0; i < s.From.Count; i++)
        {
            var f = s.From[i]; var src = Source(f, sc, outer); sc.Srcs.Add(src);
            if (i == 0) from.Append(" FROM " + src.Sql);
            else from.Append((f.JoinType == "CROSS" ? " CROSS JOIN " : f.JoinType == "INNER" ? " JOIN " : " " + f.JoinType + " JOIN ") + src.Sql);
            if (f.On != null) from.Append(" ON " + Cnd(f.On, sc));
        }
        cols = new();
        sb.Append("SELECT " + (s.Distinct ? "DISTINCT " : "") + Items(s.Items, sc, cols, target));
        sc.ItemAliases = s.Items.Where(x => x.Alias != null).Select(x => Fold(x.Alias)).ToList();
        sb.Append(from);
        if (s.Where != null) sb.Append(" WHERE " + Cnd(s.Where, sc));
        if (s.GroupBy != null) sb.Append(" GROUP BY " + string.Join(", ", s.GroupBy.Select(g => X(g, sc).Sql)));
        if (s.Having != null) sb.Append(" HAVING " + Cnd(s.Having, sc));
        if (s.Next != null) sb.Append(" " + s.SetOp + " " + Sel(s.Next, outer, out _, target));
        if (s.OrderBy != null) sb.Append(" ORDER BY " + string.Join(", ", s.OrderBy.Select(o => OrderTerm(o.E, sc) + (o.Desc ? " DESC" : ""))));
        if (s.Top != null) sb.Append(" LIMIT " + X(s.Top, sc).Sql);
        return sb.ToString();
    }

    string OrderTerm(Expr e, Scope sc)
    {
        if (e is Col { Qual: null } c && sc.ItemAliases.Contains(Fold(c.Name))) return Q(c.Name);
        return X(e, sc).Sql;
    }

    string Items(List<(Expr E, string Alias)> items, Scope sc, List<OutCol> cols, List<ColMeta> target)
    {
        var parts = new List<string>();
        foreach (var (e, alias) in items)
        {
            if (e is Star st)
            {
                foreach (var src in sc.Srcs.Where(x => st.Qual == null || Fold(x.Alias) == Fold(st.Qual)))
                    foreach (var (n, ty) in src.Cols) { parts.Add(ColSql(src, n) + " AS " + Q(n)); cols.Add(new OutCol(n, ty)); }
                continue;
            }
            var (sql, t) = X(e, sc);
            var name = alias ?? (e is Col c ? ResolvedName(c, sc) : "");
            if (target != null && cols.Count < target.Count) { sql = Coerce(e, sql, t, target[cols.Count].T, true); t = target[cols.Count].T; }
            parts.Add(name != "" ? sql + " AS " + Q(name) : sql);
            cols.Add(new OutCol(name, t));
        }
        return string.Join(", ", parts);
    }

    string ResolvedName(Col c, Scope sc) { var r = Find(sc, c.Qual, c.Name); return r.src != null ? r.src.Cols[r.idx].Name : c.Name; }

    Src Source(TableRef f, Scope sc, Scope outer)
    {
        if (f.Sub != null)
        {
            var body = Sel(f.Sub, outer, out var cc, null);
            var a = f.Alias ?? "sub";
            return new Src { Alias = a, Sql = "(" + body + ") AS " + Q(a), Cols = cc.Select(c => (c.Name, c.T)).ToList() };
        }
        if (f.Schema == null && ctes.TryGetValue(Fold(f.Name), out var cte))
            return new Src { Alias = f.Alias ?? cte.Alias, Sql = cte.Sql + (f.Alias != null ? " AS " + Q(f.Alias) : ""), Cols = cte.Cols };
        var vkey = (f.Schema != null && !f.Schema.Equals("dbo", StringComparison.OrdinalIgnoreCase) ? f.Schema + "." : "") + f.Name;
        if (Views.TryGetValue(vkey, out var v))
            return new Src { Alias = f.Alias ?? f.Name, Sql = v.View + " AS " + Q(f.Alias ?? f.Name), Cols = v.Cols.ToList() };
        var t = Table(f);
        var al = f.Alias ?? t.Name;
        return new Src { Alias = al, Sql = Q(t.Name) + " AS " + Q(al), Cols = t.Cols.Select(c => (c.Name, c.T)).ToList() };
    }

    static string ColSql(Src s, string n) => s.Bare ? Q(n) : Q(s.Alias) + "." + Q(n);

    (Src src, int idx) Find(Scope sc, string qual, string name)
    {
        var fn = Fold(name);
        for (var s = sc; s != null; s = s.Parent)
            foreach (var src in s.Srcs)
            {
                if (qual != null && Fold(src.Alias) != Fold(qual)) continue;
                int i = src.Cols.FindIndex(c => Fold(c.Name) == fn);
                if (i >= 0) return (src, i);
            }
        return (null, -1);
    }

    // ---------------- expressions ----------------
    public string Cnd(Expr e, Scope sc) => X(e, sc).Sql;

    static readonly SqlType NoType = null;
    static SqlType StrT(int len) => new("varchar", Math.Max(len, 1));

    public (string Sql, SqlType T) X(Expr e, Scope sc)
    {
        switch (e)
        {
            case Lit l:
                return l.Value switch
                {
                    null => ("NULL", NoType),
                    string s => (Str(s), StrT(s.Length)),
                    long v => (v.ToString(CultureInfo.InvariantCulture), v is > int.MaxValue or < int.MinValue ? new SqlType("bigint") : SqlType.Int),
                    double d => (d.ToString("R", CultureInfo.InvariantCulture), new SqlType("numeric", 0, 38, Math.Min(10, Scale(d)))),
                    byte[] b => ("X'" + Convert.ToHexString(b) + "'", new SqlType("varbinary", b.Length)),
                    _ => throw new SqlError(102, "literal")
                };
            case Par p:
                {
                    var key = Fold(p.Name.TrimStart('@'));
                    if (!pars.TryGetValue(key, out var pv)) throw new SqlError(137, $"Must declare the scalar variable \"{p.Name}\".");
                    return (ParName(p.Name), pv.T);
                }
            case Col c:
                {
                    var (src, i) = Find(sc, c.Qual, c.Name);
                    if (src != null) return (ColSql(src, src.Cols[i].Name), src.Cols[i].T);
                    if (c.Qual == null && c.Name.Equals("rowid", StringComparison.OrdinalIgnoreCase)) return ("rowid", SqlType.BigInt);
                    if (c.Qual != null && c.Name.Equals("rowid", StringComparison.OrdinalIgnoreCase)) return (Q(c.Qual) + ".rowid", SqlType.BigInt);
                    if (c.Qual != null && !sc.Srcs.Any(x => Fold(x.Alias) == Fold(c.Qual)) && sc.Parent == null)
                        throw new SqlError(4104, $"The multi-part identifier \"{c.Qual}.{c.Name}\" could not be bound.");
                    if (c.Qual == null && (sc.ItemAliases == null || !sc.ItemAliases.Contains(Fold(c.Name))) && sc.Srcs.Count > 0 && sc.Parent == null)
                        throw new SqlError(207, $"Invalid column name '{c.Name}'.");
                    return ((c.Qual != null ? Q(c.Qual) + "." : "") + Q(c.Name), NoType);
                }
            case Un u:
                {
                    if (u.Op == "NOT") return ("NOT (" + Cnd(u.E, sc) + ")", SqlType.Bit);
                    var (s, t) = X(u.E, sc); return ("(" + u.Op + s + ")", t);
                }
            case Bin b: return BinX(b, sc);
            case IsNullE n: return ("(" + X(n.E, sc).Sql + (n.Not ? " IS NOT NULL)" : " IS NULL)"), SqlType.Bit);
            case Between bt:
                {
                    var (s, t) = X(bt.E, sc); var lo = X(bt.Lo, sc); var hi = X(bt.Hi, sc);
                    var ct = Higher(t, Higher(lo.T, hi.T));
                    return ($"({Coerce(bt.E, s, t, ct)}{(bt.Not ? " NOT" : "")} BETWEEN {Coerce(bt.Lo, lo.Sql, lo.T, ct)} AND {Coerce(bt.Hi, hi.Sql, hi.T, ct)})", SqlType.Bit);
                }
            case InE ie:
                {
                    var (s, t) = X(ie.E, sc);
                    if (ie.Sub != null) { var sub = Sel(ie.Sub, sc, out var sc2, null); var st = sc2.Count > 0 ? sc2[0].T : null; return ($"({Coerce(ie.E, s, t, Higher(t, st))}{(ie.Not ? " NOT" : "")} IN ({sub}))", SqlType.Bit); }
                    var items = ie.List.Select(x => { var r = X(x, sc); return Coerce(x, r.Sql, r.T, t); });
                    return ($"({s}{(ie.Not ? " NOT" : "")} IN ({string.Join(", ", items)}))", SqlType.Bit);
                }
            case LikeE le:
                {
                    var (s, t) = X(le.E, sc); var pt = X(le.Pat, sc);
                    s = Coerce(le.E, s, t, SqlType.NVarChar);
                    return ($"({(le.Not ? "NOT " : "")}tlike({pt.Sql}, {s}{(le.Esc != null ? ", " + X(le.Esc, sc).Sql : "")}))", SqlType.Bit);
                }
            case Exists ex: return ("EXISTS (" + Sel(ex.Sub, sc, out _, null) + ")", SqlType.Bit);
            case SubQ sq: { var s = Sel(sq.Sub, sc, out var cc, null); return ("(" + s + ")", cc.Count > 0 ? cc[0].T : null); }
            case CaseE ce:
                {
                    var sb = new StringBuilder("CASE"); SqlType rt = null; SqlType ot = null;
                    if (ce.Operand != null) { var o = X(ce.Operand, sc); ot = o.T; sb.Append(" " + o.Sql); }
                    var thens = new List<(Expr, string, SqlType)>();
                    foreach (var (w, th) in ce.Whens)
                    {
                        var ws = X(w, sc); var ts = X(th, sc); rt = Higher(rt, ts.T); thens.Add((th, ts.Sql, ts.T));
                        sb.Append(" WHEN " + (ot != null ? Coerce(w, ws.Sql, ws.T, ot) : ws.Sql) + " THEN \u0001");
                    }
                    (Expr, string, SqlType) el = default;
                    if (ce.Else != null) { var es = X(ce.Else, sc); rt = Higher(rt, es.T); el = (ce.Else, es.Sql, es.T); }
                    var str = sb.ToString(); int k = 0;
                    var res = new StringBuilder();
                    foreach (var ch in str) { if (ch == '\u0001') { var th = thens[k++]; res.Append(Coerce(th.Item1, th.Item2, th.Item3, rt)); } else res.Append(ch); }
                    if (ce.Else != null) res.Append(" ELSE " + Coerce(el.Item1, el.Item2, el.Item3, rt));
                    return (res + " END", rt);
                }
            case CastE ca:
                {
                    var (s, t) = X(ca.E, sc);
                    if (ca.T.Kind == 's' && ca.Style >= 0 && t?.Kind == 't') return ($"tfmt({s}, {ca.Style})", ca.T);
                    var k = ca.T.Name == "date" ? 'D' : ca.T.Name == "time" ? 'T' : ca.T.Kind;
                    if (ca.E is Lit { Value: string ls } && k != 'D' && k != 'T') return (ConstConv(ls, ca.T, false), ca.T);
                    var lenArg = ca.T.Kind == 's' && ca.T.Len > 0 ? ", " + ca.T.Len : ca.T.Kind is 'n' or 'm' ? ", " + (ca.T.Kind == 'm' ? 4 : ca.T.Scale) : "";
                    return ($"tcv({s}, '{k}'{lenArg})", ca.T);
                }
            case Fn f: return Func(f, sc);
            case Star: throw new SqlError(102, "Incorrect syntax near '*'.");
        }
        throw new SqlError(102, "Unsupported expression.");
    }

    static int Scale(double d) { var s = d.ToString("R", CultureInfo.InvariantCulture); int i = s.IndexOf('.'); return i < 0 ? 0 : s.Length - i - 1; }
    public static string ParName(string n) => "@" + Fold(n.TrimStart('@')).Replace(" ", "_");

    const string Prec = "xsgbimnft";   // SQL Server data type precedence, low to high
    static SqlType Higher(SqlType a, SqlType b)
    {
        if (a == null) return b; if (b == null) return a;
        int pa = Prec.IndexOf(a.Kind), pb = Prec.IndexOf(b.Kind);
        if (pa != pb) return pa > pb ? a : b;
        if (a.Kind == 's') return a.Len < 0 || (b.Len >= 0 && a.Len >= b.Len) ? a : b;
        if (a.Kind == 'n') return new SqlType("numeric", 0, 38, Math.Max(a.Scale, b.Scale));
        if (a.Kind == 'i') return a.Name == "bigint" ? a : b;
        return a;
    }

    // implicit conversion of an operand to the type it is compared with or assigned to
    public string Coerce(Expr e, string sql, SqlType from, SqlType to, bool assign = false)
    {
        if (to == null) return sql;
        if (e is Lit { Value: null }) return sql;
        if (e is Lit { Value: string s } && to.Kind != 'x') return ConstConv(s, to, assign);
        char fk = from?.Kind ?? '?', tk = to.Kind;
        if (assign && tk == 's' && to.Len > 0) return fk == 's' && from.Len > 0 && from.Len <= to.Len ? sql : $"tcv({sql}, 'S', {to.Len})";
        if (fk == tk) return sql;
        if (e is Lit && tk is 'i' or 'n' or 'm' or 'f') return sql;
        if (fk is 'i' or 'n' or 'm' or 'f' or 'b' && tk is 'i' or 'n' or 'm' or 'f' && !assign) return sql;
        var k = tk == 't' && to.Name == "date" ? 'D' : tk;
        return tk is 'n' or 'm' ? $"tcv({sql}, '{k}', {(tk == 'm' ? 4 : to.Scale)})" : $"tcv({sql}, '{k}')";
    }

    // a string literal converted at translation time (SQL Server would convert it the same way)
    static string ConstConv(string s, SqlType to, bool assign)
    {
        switch (to.Kind)
        {
            case 's':
            case 'g':
                if (assign && to.Len > 0 && s.Length > to.Len) throw new SqlError(8152, "String or binary data would be truncated.");
                return Str(!assign && to.Len > 0 && s.Length > to.Len ? s[..to.Len] : s);
            case 'x': return "X'" + Convert.ToHexString(Encoding.UTF8.GetBytes(s)) + "'";
            default:
                var v = Conv.To(s, to.Kind == 't' && to.Name == "date" ? 'D' : to.Kind, to.Kind == 'm' ? 4 : to.Scale);
                return v switch { null => "NULL", string x => Str(x), double d => d.ToString("R", CultureInfo.InvariantCulture), _ => Convert.ToString(v, CultureInfo.InvariantCulture) };
        }
    }

    (string, SqlType) BinX(Bin b, Scope sc)
    {
        if (b.Op is "AND" or "OR") return ("(" + Cnd(b.L, sc) + " " + b.Op + " " + Cnd(b.R, sc) + ")", SqlType.Bit);
        var (ls, lt) = X(b.L, sc); var (rs, rt) = X(b.R, sc);
        if (b.Op is "=" or "<>" or "<" or ">" or "<=" or ">=")
        {
            var ct = Higher(lt, rt);
            return ("(" + Coerce(b.L, ls, lt, ct) + " " + b.Op + " " + Coerce(b.R, rs, rt, ct) + ")", SqlType.Bit);
        }
        bool lstr = lt?.Kind == 's' || b.L is Lit { Value: string }, rstr = rt?.Kind == 's' || b.R is Lit { Value: string };
        if (b.Op == "+" && (lstr && (rstr || rt == null) || rstr && lt == null) || b.Op == "||")
            return ("(" + ls + " || " + rs + ")", new SqlType("nvarchar", lt?.Len < 0 || rt?.Len < 0 ? -1 : Math.Min(4000, (lt?.Len ?? 30) + (rt?.Len ?? 30))));
        // SQL Server refuses time in + and - with another date/time (datetime + time is error 402)
        if (b.Op is "+" or "-" && lt?.Kind == 't' && rt?.Kind == 't' && (lt.Name == "time" || rt.Name == "time"))
            throw new SqlError(402, $"The data types {lt.Name} and {rt.Name} are incompatible in the {(b.Op == "+" ? "add" : "subtract")} operator.");
        if (lt?.Kind == 't' && b.Op is "+" or "-") return ($"tdadd({ls}, {(b.Op == "-" ? "-" : "")}{rs})", SqlType.DateTime);
        if (b.Op is "&" or "|" or "^")
            return (b.Op == "^" ? $"(({ls} | {rs}) - ({ls} & {rs}))" : "(" + ls + " " + b.Op + " " + rs + ")", Higher(lt, rt));
        var t = Higher(lt, rt);
        if (t?.Kind == 's') t = lt?.Kind == 's' ? rt : lt;
        // Numeric and money division runs in floating point and is reported as numeric(38,6). SQL
        // Server derives the result's precision and scale from the two operands.
        if (b.Op == "/" && t?.Kind is 'n' or 'm') return ($"(CAST({ls} AS REAL) / {rs})", new SqlType("numeric", 0, 38, 6));
        return ("(" + ls + " " + b.Op + " " + rs + ")", t);
    }

    (string, SqlType) Func(Fn f, Scope sc)
    {
        var a = f.Args.Select(x => X(x, sc)).ToList();
        string A(int i) => a[i].Sql;
        SqlType T(int i) => i < a.Count ? a[i].T : null;
        string over = "";
        if (f.Partition != null || f.Order != null)
            over = " OVER (" + (f.Partition != null ? "PARTITION BY " + string.Join(", ", f.Partition.Select(x => X(x, sc).Sql)) : "") +
                   (f.Order != null ? " ORDER BY " + string.Join(", ", f.Order.Select(o => X(o.Item1, sc).Sql + (o.Item2 ? " DESC" : ""))) : "") + ")";
        switch (f.Name)
        {
            case "ISNULL": case "COALESCE":
                {
                    var t = a.Select(x => x.T).FirstOrDefault(x => x != null);
                    return ("coalesce(" + string.Join(", ", a.Select((x, i) => i == 0 ? x.Sql : Coerce(f.Args[i], x.Sql, x.T, t))) + ")", t);
                }
            case "NULLIF": return ($"nullif({A(0)}, {A(1)})", T(0));
            case "IIF": return ($"(CASE WHEN {A(0)} THEN {A(1)} ELSE {A(2)} END)", Higher(T(1), T(2)));
            // SYSDATETIME is reported as datetime here, while SQL Server returns datetime2 from
            // it.
            case "GETDATE": case "SYSDATETIME": case "CURRENT_TIMESTAMP": return ("tnow()", SqlType.DateTime);
            case "COUNT": return ("count(" + (f.StarArg ? "*" : (f.Distinct ? "DISTINCT " : "") + A(0)) + ")" + over, SqlType.Int);
            // DISTINCT is ignored inside COUNT_BIG, so it counts every non-null value, whereas SQL
            // Server honours COUNT_BIG(DISTINCT ...).
            case "COUNT_BIG": return ("count(" + (f.StarArg ? "*" : A(0)) + ")" + over, SqlType.BigInt);
            case "SUM": case "AVG":
                {
                    var t = T(0); var rt = t == null ? null : t.Kind is 'i' or 'b' ? (t.Name == "bigint" ? t : SqlType.Int) : t.Kind == 'n' ? new SqlType("numeric", 0, 38, t.Scale) : t.Kind == 'm' ? SqlType.Money : SqlType.Float;
                    return (f.Name.ToLowerInvariant() + "(" + (f.Distinct ? "DISTINCT " : "") + A(0) + ")" + over, rt);
                }
            case "MAX": case "MIN": return (f.Name.ToLowerInvariant() + "(" + A(0) + ")" + over, T(0));
            case "ROW_NUMBER": case "RANK": case "DENSE_RANK": return (f.Name.ToLowerInvariant() + "()" + over, SqlType.BigInt);
            case "LEN": return ($"length(rtrim({A(0)}))", SqlType.Int);
            case "DATALENGTH": return ($"length(CAST({A(0)} AS BLOB))", SqlType.Int);
            case "UPPER": case "LOWER": return ("t" + f.Name.ToLowerInvariant() + "(" + A(0) + ")", T(0));
            case "LTRIM": case "RTRIM": case "TRIM": return (f.Name.ToLowerInvariant() + "(" + A(0) + ")", T(0));
            case "SUBSTRING": return ($"substr({A(0)}, {A(1)}, {A(2)})", T(0));
            case "LEFT": return ($"substr({A(0)}, 1, {A(1)})", T(0));
            case "RIGHT": return ($"tright({A(0)}, {A(1)})", T(0));
            case "REPLACE": return ($"replace({A(0)}, {A(1)}, {A(2)})", T(0)?.Kind == 's' ? new SqlType("nvarchar", Math.Max(T(0).Len, 4000)) : SqlType.NVarChar);
            case "CHAR": return ($"char({A(0)})", new SqlType("char", 1));
            // A third start-position argument is ignored, and instr matches case-sensitively. SQL
            // Server honours the start position and, under a case-insensitive collation, ignores
            // case.
            case "CHARINDEX": return ($"instr({A(1)}, {A(0)})", SqlType.Int);
            case "STR": return ($"tstr({A(0)}, {(a.Count > 1 ? A(1) : "10")}, {(a.Count > 2 ? A(2) : "0")})", new SqlType("varchar", 10));
            case "SPACE": return ($"tspace({A(0)})", new SqlType("varchar", 8000));
            case "REPLICATE": return ($"treplicate({A(0)}, {A(1)})", new SqlType("varchar", 8000));
            case "CONCAT": return ("(" + string.Join(" || ", a.Select(x => "coalesce(" + x.Sql + ", '')")) + ")", SqlType.NVarChar);
            // A third argument is ignored, so ROUND never truncates, whereas SQL Server truncates
            // instead of rounding when that argument is non-zero.
            case "ROUND": return ($"round({A(0)}, {A(1)})", T(0));
            case "ABS": return ($"abs({A(0)})", T(0));
            case "FLOOR": case "CEILING": return ($"t{f.Name.ToLowerInvariant()}({A(0)})", T(0));
            case "YEAR": return ($"CAST(strftime('%Y', {A(0)}) AS INTEGER)", SqlType.Int);
            case "MONTH": return ($"CAST(strftime('%m', {A(0)}) AS INTEGER)", SqlType.Int);
            case "DAY": return ($"CAST(strftime('%d', {A(0)}) AS INTEGER)", SqlType.Int);
            case "DATEADD": return ($"tdateadd({A(0)}, {A(1)}, {Coerce(f.Args[2], A(2), T(2), SqlType.DateTime)})", SqlType.DateTime);
            case "DATEDIFF": return ($"tdatediff({A(0)}, {Coerce(f.Args[1], A(1), T(1), SqlType.DateTime)}, {Coerce(f.Args[2], A(2), T(2), SqlType.DateTime)})", SqlType.Int);
            case "DATEPART": return ($"tdatepart({A(0)}, {Coerce(f.Args[1], A(1), T(1), SqlType.DateTime)})", SqlType.Int);
            case "ISNUMERIC": return ($"tisnumeric({A(0)})", SqlType.Int);
            case "NEWID": return ("tnewid()", new SqlType("uniqueidentifier"));
            // Any database id argument is not passed on, whereas SQL Server's DB_NAME(id) names
            // the database with that id.
            case "DB_NAME": return ("tdbname()", Nv);
            case "OBJECT_ID": return ($"tobjectid({A(0)})", SqlType.Int);
            // Both functions map to SQLite's last inserted rowid, so they cannot differ. In SQL
            // Server, SCOPE_IDENTITY is limited to the current scope, while @@IDENTITY also sees
            // inserts made by triggers.
            case "SCOPE_IDENTITY": case "@@IDENTITY": return ("last_insert_rowid()", new SqlType("numeric", 0, 38, 0));
            // SQLite's changes() counts only rows changed by INSERT, UPDATE or DELETE. SQL
            // Server's @@ROWCOUNT also counts rows returned by a SELECT.
            case "@@ROWCOUNT": return ("changes()", SqlType.Int);
            // This is always 0, even inside BEGIN TRANSACTION, while SQL Server returns the number
            // of open transactions on the session.
            case "@@TRANCOUNT": return ("0", SqlType.Int);
            // A fixed text stands in place of the product and version description that SQL Server
            // returns.
            case "@@VERSION": return ("'Microsoft SQL Server stand-in on SQLite'", Nv);
        }
        throw new SqlError(195, $"'{f.Name}' is not a recognized built-in function name.");
    }
}
