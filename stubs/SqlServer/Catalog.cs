// One catalog (database) of the SQL Server stand-in: a SQLite file, its column metadata (declared SQL Server
// types, identities, constraints), the emulated catalog views, and the statement executor (IF/BEGIN..END,
// DDL, DML, SELECT) shared by every session logged in to that database.
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

public interface ISink { void Rows(List<OutCol> cols, List<object[]> rows); void Done(byte curCmd, long? count); void Tran(string op); }

public class Catalog
{
    public static string DataDir = ".", SchemaFile;
    static readonly Dictionary<string, Catalog> All = new(StringComparer.OrdinalIgnoreCase);
    public readonly string Name; public readonly SqliteConnection Db; public readonly object Lock = new();
    Dictionary<string, TableMeta> tables = new();
    int seq;

    public static Catalog Get(string name) { lock (All) { if (!All.TryGetValue(name, out var c)) All[name] = c = new Catalog(name); return c; } }

    Catalog(string name)
    {
        Name = name;
        var file = Path.Combine(DataDir, Regex.Replace(name, @"[^\w\-]", "_") + ".db");
        bool fresh = !File.Exists(file);
        Db = new SqliteConnection("Data Source=" + file); Db.Open();
        Functions.Register(this);
        Exec("PRAGMA journal_mode=WAL; PRAGMA synchronous=NORMAL;" +
             "CREATE TABLE IF NOT EXISTS _t(id INTEGER PRIMARY KEY, name TEXT COLLATE CI UNIQUE);" +
             "CREATE TABLE IF NOT EXISTS _c(tid INTEGER, name TEXT COLLATE CI, ord INTEGER, type TEXT, len INTEGER, prec INTEGER, scale INTEGER, nullable INTEGER, ident INTEGER, dflt TEXT);" +
             "CREATE TABLE IF NOT EXISTS _k(name TEXT COLLATE CI, tid INTEGER, kind TEXT, cols TEXT, reftid INTEGER);" +
             "CREATE TEMP VIEW _is_tables AS SELECT tdbname() COLLATE CI AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, name AS TABLE_NAME, 'BASE TABLE' AS TABLE_TYPE FROM _t;" +
             "CREATE TEMP VIEW _is_columns AS SELECT tdbname() COLLATE CI AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, t.name AS TABLE_NAME, c.name AS COLUMN_NAME, c.ord AS ORDINAL_POSITION," +
             " c.dflt AS COLUMN_DEFAULT, CASE WHEN c.nullable THEN 'YES' ELSE 'NO' END AS IS_NULLABLE, c.type COLLATE CI AS DATA_TYPE," +
             " CASE WHEN c.type = 'ntext' THEN 1073741823 WHEN c.type IN ('text','image') THEN 2147483647 WHEN c.len <> 0 THEN c.len END AS CHARACTER_MAXIMUM_LENGTH," +
             " CASE c.type WHEN 'int' THEN 10 WHEN 'bigint' THEN 19 WHEN 'smallint' THEN 5 WHEN 'tinyint' THEN 3 WHEN 'money' THEN 19 WHEN 'float' THEN 53 WHEN 'real' THEN 24 WHEN 'decimal' THEN c.prec WHEN 'numeric' THEN c.prec END AS NUMERIC_PRECISION," +
             " CASE WHEN c.type IN ('decimal','numeric','int','bigint','smallint','tinyint') THEN c.scale WHEN c.type = 'money' THEN 4 END AS NUMERIC_SCALE FROM _c c JOIN _t t ON t.id = c.tid;" +
             "CREATE TEMP VIEW _sys_tables AS SELECT name, id AS object_id, id, 1 AS schema_id, 'U' AS type, 'U' AS xtype, 'USER_TABLE' AS type_desc FROM _t;" +
             "CREATE TEMP VIEW _sys_columns AS SELECT tid AS object_id, tid AS id, name, ord AS column_id, ord AS colid," +
             " CASE WHEN len < 0 OR type IN ('text','ntext','image') THEN -1 WHEN type IN ('nvarchar','nchar') THEN 2 * len WHEN len > 0 THEN len WHEN type IN ('int','real','smalldatetime') THEN 4 WHEN type = 'bit' OR type = 'tinyint' THEN 1 WHEN type = 'smallint' THEN 2 WHEN type IN ('decimal','numeric') THEN 9 ELSE 8 END AS max_length," +
             " CASE WHEN len < 0 THEN -1 WHEN type IN ('nvarchar','nchar') THEN 2 * len WHEN len > 0 THEN len ELSE 8 END AS length, nullable AS is_nullable, nullable AS isnullable, ident AS is_identity, type AS type_name FROM _c;" +
             "CREATE TEMP VIEW _sys_indexes AS SELECT t.id AS object_id, m.name COLLATE CI AS name, 2 AS index_id, 2 AS type, CASE WHEN m.sql LIKE 'CREATE UNIQUE%' THEN 1 ELSE 0 END AS is_unique," +
             " CASE WHEN k.kind = 'PK' THEN 1 ELSE 0 END AS is_primary_key FROM sqlite_master m JOIN _t t ON t.name = m.tbl_name LEFT JOIN _k k ON k.name = m.name WHERE m.type = 'index' AND m.sql IS NOT NULL" +
             " UNION ALL SELECT k.tid, k.name, 1, 1, 1, 1 FROM _k k WHERE k.kind = 'PK' AND NOT EXISTS (SELECT 1 FROM sqlite_master m WHERE m.type = 'index' AND m.name = k.name);");
        Reload();
        if (fresh && SchemaFile != null && File.Exists(SchemaFile))
            lock (Lock) Run(new Parser(File.ReadAllText(SchemaFile)).ParseBatch(), new(), new NullSink());
    }

    class NullSink : ISink { public void Rows(List<OutCol> c, List<object[]> r) { } public void Done(byte c, long? n) { } public void Tran(string op) { } }

    public TableMeta Find(string name) => tables.GetValueOrDefault(Translator.Fold(name));
    public long? ObjectId(string name)
    {
        // Only tables are registered, so OBJECT_ID of a view, procedure or constraint gives null
        // here, whereas SQL Server returns its id.
        var n = name.Replace("[", "").Replace("]", ""); int i = n.LastIndexOf('.'); if (i >= 0) n = n[(i + 1)..];
        return Find(n)?.Id;
    }

    public void Reload()
    {
        var t = new Dictionary<string, TableMeta>(); var byId = new Dictionary<long, TableMeta>();
        foreach (var r in Query("SELECT id, name FROM _t", null)) { var m = new TableMeta { Id = (long)r[0], Name = (string)r[1] }; t[Translator.Fold(m.Name)] = m; byId[m.Id] = m; }
        foreach (var r in Query("SELECT tid, name, type, len, prec, scale, nullable, ident FROM _c ORDER BY tid, ord", null))
            if (byId.TryGetValue((long)r[0], out var m))
                m.Cols.Add(new ColMeta { Name = (string)r[1], T = new SqlType((string)r[2], (int)(long)r[3], (int)(long)r[4], (int)(long)r[5]), Nullable = (long)r[6] != 0, Identity = (long)r[7] != 0 });
        tables = t;
    }

    // ---------------- low level ----------------
    public int Exec(string sql, Dictionary<string, (SqlType T, object V)> pars = null)
    {
        using var cmd = Cmd(sql, pars); return cmd.ExecuteNonQuery();
    }

    SqliteCommand Cmd(string sql, Dictionary<string, (SqlType T, object V)> pars)
    {
        var cmd = Db.CreateCommand(); cmd.CommandText = sql;
        if (pars != null) foreach (var (k, v) in pars) if (sql.Contains(Translator.ParName(k))) cmd.Parameters.AddWithValue(Translator.ParName(k), v.V ?? DBNull.Value);
        return cmd;
    }

    public List<object[]> Query(string sql, Dictionary<string, (SqlType T, object V)> pars)
    {
        using var cmd = Cmd(sql, pars); using var rd = cmd.ExecuteReader();
        var rows = new List<object[]>();
        while (rd.Read()) { var row = new object[rd.FieldCount]; rd.GetValues(row); for (int i = 0; i < row.Length; i++) if (row[i] is DBNull) row[i] = null; rows.Add(row); }
        return rows;
    }

    // ---------------- transactions (savepoints on the shared connection) ----------------
    public string Begin(int spid) { var n = $"tx{spid}_{++seq}"; Exec("SAVEPOINT " + n); return n; }
    /// <summary>
    /// Transactions are savepoints on the one SQLite connection shared by every session. A
    /// session's uncommitted changes are therefore visible to all others, and committing a
    /// savepoint that no longer exists is silently ignored. SQL Server hides or blocks uncommitted
    /// rows under READ COMMITTED and raises error 3902 for a COMMIT with no open transaction.
    /// </summary>
    public void Commit(string n) { try { Exec("RELEASE " + n); } catch (SqliteException) { } }
    public void Rollback(string n) { try { Exec("ROLLBACK TO " + n); Exec("RELEASE " + n); } catch (SqliteException) { } Reload(); }

    // ---------------- executor ----------------
    public void Run(List<Stmt> stmts, Dictionary<string, (SqlType, object)> pars, ISink sink)
    {
        foreach (var s in stmts) RunOne(s, pars, sink);
    }

    void RunOne(Stmt s, Dictionary<string, (SqlType, object)> pars, ISink sink)
    {
        try
        {
            switch (s)
            {
                case IfS i:
                    var cond = new Select(); cond.Items.Add((new CaseE { Whens = { (i.Cond, new Lit { Value = 1L }) }, Else = new Lit { Value = 0L } }, null));
                    var v = Query(new Translator(this, pars).Sel(cond, null, out _, null), pars)[0][0];
                    if (v is long l && l == 1) RunOne(i.Then, pars, sink); else if (i.Else != null) RunOne(i.Else, pars, sink);
                    return;
                case Block b: foreach (var x in b.Body) RunOne(x, pars, sink); return;
                case Tran t: sink.Tran(t.Op); return;
                case NoOp: sink.Done(0, null); return;
                case CreateTable ct: CreateTableS(ct); break;
                case AlterTable at: AlterTableS(at); break;
                case CreateIndex ci: CreateIndexS(ci); break;
                case Drop d: DropS(d); break;
                default:
                    var tr = new Translator(this, pars).Stmt(s);
                    if (tr.Cols != null)
                    {
                        var rows = Query(tr.Sql, pars);
                        sink.Rows(tr.Cols, rows); sink.Done(tr.CurCmd, rows.Count);
                    }
                    else sink.Done(tr.CurCmd, Exec(tr.Sql, pars));
                    return;
            }
            sink.Done(0xC6, null);
        }
        catch (SqliteException e) { throw Map(e); }
    }

    SqlError Map(SqliteException e)
    {
        var m = e.Message;
        var g = Regex.Match(m, @"#(\d+)#([^']*)"); if (g.Success) return new SqlError(int.Parse(g.Groups[1].Value), g.Groups[2].Value);
        g = Regex.Match(m, @"UNIQUE constraint failed: ([^.]+)\.(.+?)'?\.?$");
        if (g.Success)
        {
            var t = g.Groups[1].Value; var cols = string.Join(",", g.Groups[2].Value.Split(", ").Select(c => c.Split('.')[^1]));
            var k = Query("SELECT k.name, k.kind FROM _k k JOIN _t t ON t.id = k.tid WHERE t.name = @T AND k.cols = @C AND k.kind IN ('PK','UQ')",
                new() { ["T"] = (null, t), ["C"] = (null, cols) }).FirstOrDefault();
            return k != null ? new SqlError(2627, $"Violation of {((string)k[1] == "PK" ? "PRIMARY KEY" : "UNIQUE KEY")} constraint '{k[0]}'. Cannot insert duplicate key in object 'dbo.{t}'.")
                             : new SqlError(2601, $"Cannot insert duplicate key row in object 'dbo.{t}' with unique index on ({cols}).");
        }
        g = Regex.Match(m, @"NOT NULL constraint failed: ([^.]+)\.([^'\s]+)");
        if (g.Success) return new SqlError(515, $"Cannot insert the value NULL into column '{g.Groups[2].Value}', table '{Name}.dbo.{g.Groups[1].Value}'; column does not allow nulls. INSERT fails.");
        g = Regex.Match(m, @"no such table: ([^'\s]+)"); if (g.Success) return new SqlError(208, $"Invalid object name '{g.Groups[1].Value}'.");
        g = Regex.Match(m, @"no such column: ([^'\s]+)"); if (g.Success) return new SqlError(207, $"Invalid column name '{g.Groups[1].Value.Split('.')[^1]}'.");
        return new SqlError(50000, m);
    }

    // ---------------- DDL ----------------
    static string Q(string id) => "\"" + id.Replace("\"", "\"\"") + "\"";
    TableMeta Tab(TableRef r) => Find(r.Name) ?? throw new SqlError(4902, $"Cannot find the object \"{r.Name}\" because it does not exist or you do not have permissions.");

    string Default(ColDef c, bool adding)
    {
        if (c.Default == null || c.Default is Lit { Value: null }) return "";
        // A GETDATE or SYSDATETIME default is kept only at CREATE TABLE. On ALTER TABLE ADD the
        // SQLite column gets no default, so a NOT NULL column cannot be added to a non-empty table
        // (4901), while SQL Server keeps the default and fills existing rows.
        if (c.Default is Fn f && f.Name is "GETDATE" or "SYSDATETIME") return adding ? "" : " DEFAULT (strftime('%Y-%m-%d %H:%M:%f','now','localtime'))";
        // Any other non-literal default expression gives the SQLite column no default, whereas SQL
        // Server evaluates it for each inserted row.
        if (c.Default is not Lit) return "";
        var tr = new Translator(this, new());
        return " DEFAULT (" + tr.Coerce(c.Default, tr.X(c.Default, new Scope()).Sql, null, c.T) + ")";
    }

    void InsertCol(long tid, int ord, ColDef c) =>
        Exec("INSERT INTO _c VALUES (@TID, @N, @O, @TY, @L, @P, @S, @NU, @ID, @D)", new()
        {
            ["TID"] = (null, tid), ["N"] = (null, c.Name), ["O"] = (null, ord), ["TY"] = (null, c.T.Name), ["L"] = (null, c.T.Len), ["P"] = (null, c.T.Prec),
            ["S"] = (null, c.T.Scale), ["NU"] = (null, c.Nullable ? 1 : 0), ["ID"] = (null, c.Identity ? 1 : 0), ["D"] = (null, c.Default is Lit l ? "(" + (l.Value is string s ? Translator.Str(s) : Convert.ToString(l.Value, CultureInfo.InvariantCulture)) + ")" : null)
        });

    void CreateTableS(CreateTable ct)
    {
        var name = ct.Table.Name;
        if (Find(name) != null) throw new SqlError(2714, $"There is already an object named '{name}' in the database.");
        var cons = ct.Cons.Concat(ct.Cols.SelectMany(c => c.Cons)).ToList();
        foreach (var k in cons.Where(k => k.Kind == "PK")) foreach (var c in ct.Cols.Where(c => k.Cols.Any(n => Translator.Fold(n) == Translator.Fold(c.Name)))) c.Nullable = false;
        // An identity column becomes SQLite's AUTOINCREMENT rowid, so it numbers from 1 upward by
        // 1 and also acts as the table's key. SQL Server honours the IDENTITY seed and increment
        // and adds no key by itself.
        var defs = ct.Cols.Select(c => Q(c.Name) + " " + (c.Identity ? "INTEGER PRIMARY KEY AUTOINCREMENT" : c.T.Storage + (c.Nullable ? "" : " NOT NULL") + Default(c, false)));
        Exec("CREATE TABLE " + Q(name) + " (" + string.Join(", ", defs) + ")");
        Exec("INSERT INTO _t(name) VALUES (@N)", new() { ["N"] = (null, name) });
        long id = (long)Query("SELECT last_insert_rowid()", null)[0][0];
        int ord = 0; foreach (var c in ct.Cols) InsertCol(id, ++ord, c);
        Reload();
        var t = Find(name);
        foreach (var k in cons) AddConstraint(t, k);
    }

    void AddConstraint(TableMeta t, Constraint k)
    {
        var cols = k.Cols.Select(n => t.Cols.FirstOrDefault(c => Translator.Fold(c.Name) == Translator.Fold(n)) ?? throw new SqlError(1911, $"Column name '{n}' does not exist in the target table or view.")).ToList();
        k.Name ??= (k.Kind == "F" ? "FK" : k.Kind) + "__" + t.Name + "__" + string.Join("_", cols.Select(c => c.Name));
        // Default and check constraints get a name but no _k row, so DROP CONSTRAINT on them fails
        // with 3728 here, whereas SQL Server drops them.
        if (k.Kind == "D" || k.Kind == "C") return;
        if (Query("SELECT 1 FROM _k WHERE name = @N", new() { ["N"] = (null, k.Name) }).Count > 0)
            throw new SqlError(2714, $"There is already an object named '{k.Name}' in the database.");
        long? reft = null;
        if (k.Kind is "PK" or "UQ")
        {
            if (k.Kind == "PK" && Query("SELECT 1 FROM _k WHERE tid = @T AND kind = 'PK'", new() { ["T"] = (null, t.Id) }).Count > 0)
                throw new SqlError(1779, $"Table '{t.Name}' already has a primary key defined on it.");
            if (k.Kind == "PK" && cols.FirstOrDefault(c => c.Nullable) is { } nc)
                throw new SqlError(8111, $"Cannot define PRIMARY KEY constraint on nullable column in table '{t.Name}'.");
            if (!(k.Kind == "PK" && cols.Count == 1 && cols[0].Identity))
            {
                try { Exec($"CREATE UNIQUE INDEX {Q(k.Name)} ON {Q(t.Name)} ({string.Join(", ", cols.Select(c => Q(c.Name)))})"); }
                catch (SqliteException e) when (e.Message.Contains("UNIQUE"))
                { throw new SqlError(1505, $"The CREATE UNIQUE INDEX statement terminated because a duplicate key was found for the object name 'dbo.{t.Name}' and the index name '{k.Name}'."); }
            }
        }
        else if (k.Kind == "F") reft = (Find(k.RefTable) ?? throw new SqlError(1767, $"Foreign key '{k.Name}' references invalid table '{k.RefTable}'.")).Id;
        Exec("INSERT INTO _k VALUES (@N, @T, @K, @C, @R)", new() { ["N"] = (null, k.Name), ["T"] = (null, t.Id), ["K"] = (null, k.Kind), ["C"] = (null, string.Join(",", cols.Select(c => c.Name))), ["R"] = (null, reft) });
    }

    void AlterTableS(AlterTable a)
    {
        var t = Tab(a.Table);
        switch (a.Action)
        {
            case "ADD":
                foreach (var c in a.Cols)
                {
                    if (t.Cols.Any(x => Translator.Fold(x.Name) == Translator.Fold(c.Name)))
                        throw new SqlError(2705, $"Column names in each table must be unique. Column name '{c.Name}' in table '{t.Name}' is specified more than once.");
                    var dflt = Default(c, true);
                    if (!c.Nullable && dflt == "" && Query($"SELECT 1 FROM {Q(t.Name)} LIMIT 1", null).Count > 0)
                        throw new SqlError(4901, $"ALTER TABLE only allows columns to be added that can contain nulls, or have a DEFAULT definition specified, or the column being added is an identity or timestamp column, or alternatively if none of the previous conditions are satisfied the table must be empty to allow addition of this column. Column '{c.Name}' cannot be added to non-empty table '{t.Name}' because it does not satisfy these conditions.");
                    Exec($"ALTER TABLE {Q(t.Name)} ADD COLUMN {Q(c.Name)} {c.T.Storage}{(!c.Nullable && dflt != "" ? " NOT NULL" : "")}{dflt}");
                    InsertCol(t.Id, t.Cols.Count + 1, c);
                    Reload(); t = Find(t.Name);
                    foreach (var k in c.Cons) AddConstraint(t, k);
                }
                break;
            case "ALTERCOL":
                {
                    var c = a.Cols[0];
                    var old = t.Cols.FirstOrDefault(x => Translator.Fold(x.Name) == Translator.Fold(c.Name)) ?? throw new SqlError(4924, $"ALTER TABLE ALTER COLUMN failed because column '{c.Name}' does not exist in table '{t.Name}'.");
                    if (!c.Nullable && Query($"SELECT 1 FROM {Q(t.Name)} WHERE {Q(old.Name)} IS NULL LIMIT 1", null).Count > 0)
                        throw new SqlError(515, $"Cannot insert the value NULL into column '{old.Name}', table '{Name}.dbo.{t.Name}'; column does not allow nulls. UPDATE fails.");
                    if (old.T.Kind != c.T.Kind || (c.T.Kind == 's' && c.T.Len > 0 && (old.T.Len < 0 || old.T.Len > c.T.Len)))
                    {
                        var tr = new Translator(this, new());
                        Exec($"UPDATE {Q(t.Name)} SET {Q(old.Name)} = {tr.Coerce(new Col { Name = old.Name }, Q(old.Name), old.T, c.T, true)}");
                    }
                    Exec("UPDATE _c SET type = @TY, len = @L, prec = @P, scale = @S, nullable = @NU WHERE tid = @T AND name = @N", new()
                    { ["TY"] = (null, c.T.Name), ["L"] = (null, c.T.Len), ["P"] = (null, c.T.Prec), ["S"] = (null, c.T.Scale), ["NU"] = (null, c.Nullable ? 1 : 0), ["T"] = (null, t.Id), ["N"] = (null, old.Name) });
                    break;
                }
            case "DROPCOL":
                foreach (var n in a.Names)
                {
                    var c = t.Cols.FirstOrDefault(x => Translator.Fold(x.Name) == Translator.Fold(n)) ?? throw new SqlError(4924, $"ALTER TABLE DROP COLUMN failed because column '{n}' does not exist in table '{t.Name}'.");
                    try { Exec($"ALTER TABLE {Q(t.Name)} DROP COLUMN {Q(c.Name)}"); }
                    catch (SqliteException e) { throw new SqlError(5074, $"The object is dependent on column '{c.Name}'. ({e.Message})"); }
                    Exec("DELETE FROM _c WHERE tid = @T AND name = @N", new() { ["T"] = (null, t.Id), ["N"] = (null, c.Name) });
                }
                break;
            case "ADDCON": AddConstraint(t, a.Con); break;
            case "DROPCON":
                foreach (var n in a.Names)
                {
                    var k = Query("SELECT kind FROM _k WHERE tid = @T AND name = @N", new() { ["T"] = (null, t.Id), ["N"] = (null, n) }).FirstOrDefault()
                        ?? throw new SqlError(3728, $"'{n}' is not a constraint.");
                    if ((string)k[0] is "PK" or "UQ")
                    {
                        var fk = Query("SELECT k.name, t.name FROM _k k JOIN _t t ON t.id = k.tid WHERE k.kind = 'F' AND k.reftid = @T", new() { ["T"] = (null, t.Id) }).FirstOrDefault();
                        if (fk != null) throw new SqlError(3725, $"The constraint '{n}' is being referenced by table '{fk[1]}', foreign key constraint '{fk[0]}'.");
                        Exec($"DROP INDEX IF EXISTS {Q(n)}");
                    }
                    Exec("DELETE FROM _k WHERE tid = @T AND name = @N", new() { ["T"] = (null, t.Id), ["N"] = (null, n) });
                }
                break;
        }
        Reload();
    }

    void CreateIndexS(CreateIndex ci)
    {
        var t = Tab(ci.Table);
        var cols = ci.Cols.Select(n => t.Cols.FirstOrDefault(c => Translator.Fold(c.Name) == Translator.Fold(n))?.Name ?? throw new SqlError(1911, $"Column name '{n}' does not exist in the target table or view."));
        // Index names are checked across the whole database, so two tables cannot reuse one name,
        // though SQL Server requires uniqueness only within a table.
        if (Query("SELECT 1 FROM sqlite_master WHERE type = 'index' AND name = @N COLLATE CI", new() { ["N"] = (null, ci.Name) }).Count > 0)
            throw new SqlError(1913, $"The operation failed because an index or statistics with name '{ci.Name}' already exists on table '{t.Name}'.");
        Exec($"CREATE {(ci.Unique ? "UNIQUE " : "")}INDEX {Q(ci.Name)} ON {Q(t.Name)} ({string.Join(", ", cols.Select(Q))})");
    }

    void DropS(Drop d)
    {
        if (d.What == "INDEX") { Exec($"DROP INDEX {(d.IfExists ? "IF EXISTS " : "")}{Q(d.Name)}"); return; }
        var t = Find(d.Table.Name);
        if (t == null) { if (d.IfExists) return; throw new SqlError(3701, $"Cannot drop the table '{d.Table.Name}', because it does not exist or you do not have permission."); }
        Exec($"DROP TABLE {Q(t.Name)}");
        // No check is made for foreign keys in other tables that reference this one; SQL Server
        // refuses such a drop with error 3726.
        Exec("DELETE FROM _c WHERE tid = @T; DELETE FROM _k WHERE tid = @T; DELETE FROM _t WHERE id = @T", new() { ["T"] = (null, t.Id) });
        Reload();
    }
}

// ---------------- value conversions (SQL Server's CAST/implicit conversion rules, as far as needed) ----------------
public static class Conv
{
    public const string DateFmt = "yyyy-MM-dd HH:mm:ss.fff";
    static readonly string[] DateFormats = {
        "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss",
        "yyyy/MM/dd HH:mm:ss.FFFFFFF", "yyyy/MM/dd HH:mm:ss", "yyyy/MM/dd HH:mm", "yyyy/MM/dd", "yyyyMMdd", "yyyyMMdd HH:mm:ss", "yyyyMMdd HH:mm",
        "dd/MM/yyyy HH:mm:ss", "dd/MM/yyyy HH:mm", "dd/MM/yyyy", "d/M/yyyy", "d/M/yyyy H:mm:ss", "HH:mm:ss.FFFFFFF", "HH:mm:ss", "HH:mm" };

    public static DateTime? ParseDate(object v)
    {
        switch (v)
        {
            case null: return null;
            case DateTime d: return d;
            case long l: return new DateTime(1900, 1, 1).AddDays(l);
            case double x: return new DateTime(1900, 1, 1).AddDays(x);
            case string s:
                s = s.Trim();
                if (DateTime.TryParseExact(s, DateFormats, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces | DateTimeStyles.NoCurrentDateDefault, out var r))
                    return r.Year == 1 ? new DateTime(1900, 1, 1).Add(r.TimeOfDay) : r;
                if (DateTime.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, out r)) return r;
                break;
        }
        throw new SqlError(241, "Conversion failed when converting date and/or time from character string.");
    }

    public static object To(object v, char k, int n = 0)
    {
        if (v == null || v is DBNull) return null;
        var inv = CultureInfo.InvariantCulture;
        if (v is string e && e.Trim().Length == 0 && k is 'i' or 'b' or 'f' or 't' or 'D' or 'T') v = 0L;   // '' converts to 0 / 1900-01-01
        switch (k)
        {
            case 'i':
                switch (v)
                {
                    case long: return v;
                    case double d: return (long)Math.Truncate(d);
                    case string s when long.TryParse(s.Trim(), NumberStyles.Integer, inv, out var l): return l;
                    // A string with a fraction such as '1.5' is truncated to 1 here, where SQL
                    // Server raises error 245 converting it to int.
                    case string s when double.TryParse(s.Trim(), NumberStyles.Float, inv, out var d) && s.Trim().Length > 0: return (long)Math.Truncate(d);
                }
                throw new SqlError(245, $"Conversion failed when converting the nvarchar value '{v}' to data type int.");
            case 'n': case 'm': case 'f':
                {
                    double d = v switch
                    {
                        long l => l, double x => x,
                        string s when double.TryParse(s.Trim(), NumberStyles.Float, inv, out var x) => x,
                        _ => throw new SqlError(8114, $"Error converting data type nvarchar to {(k == 'f' ? "float" : "numeric")}.")
                    };
                    if (k == 'f') return d;
                    // Decimal and money values are doubles rounded to n places, so digits past
                    // double precision are lost and no overflow error is raised for the declared
                    // precision, unlike SQL Server's exact decimal.
                    d = Math.Round(d, n, MidpointRounding.AwayFromZero);
                    return n == 0 && Math.Abs(d) < 9e18 ? (long)d : d;
                }
            case 'b':
                switch (v)
                {
                    case long l: return l != 0 ? 1L : 0L;
                    case double d: return d != 0 ? 1L : 0L;
                    case string s:
                        s = s.Trim();
                        if (s.Equals("true", StringComparison.OrdinalIgnoreCase)) return 1L;
                        if (s.Equals("false", StringComparison.OrdinalIgnoreCase)) return 0L;
                        if (double.TryParse(s, NumberStyles.Float, inv, out var x)) return x != 0 ? 1L : 0L;
                        break;
                }
                throw new SqlError(245, $"Conversion failed when converting the nvarchar value '{v}' to data type bit.");
            case 't': return ParseDate(v)?.ToString(DateFmt, inv);
            case 'D': return ParseDate(v)?.Date.ToString(DateFmt, inv);
            // The time type comes back as a full datetime string on 1900-01-01, whereas SQL Server
            // returns a time value.
            case 'T': return new DateTime(1900, 1, 1).Add(ParseDate(v)!.Value.TimeOfDay).ToString(DateFmt, inv);
            case 's': case 'S': case 'g':
                {
                    string s = v switch
                    {
                        string x => x, long l => l.ToString(inv), double d => d.ToString("0.############", inv),
                        byte[] b => Encoding.Latin1.GetString(b), _ => Convert.ToString(v, inv)
                    };
                    if (n > 0 && s.Length > n) { if (k == 'S') throw new SqlError(8152, "String or binary data would be truncated."); s = s[..n]; }
                    return s;
                }
            case 'x':
                // An integer always becomes eight big-endian bytes and any string becomes UTF-16
                // bytes. SQL Server gives four bytes for an int and one byte per character for
                // varchar.
                return v switch { byte[] b => b, string s => Encoding.Unicode.GetBytes(s), long l => BitConverter.GetBytes(l).Reverse().ToArray(), _ => throw new SqlError(529, "Explicit conversion to varbinary is not allowed.") };
        }
        return v;
    }
}
