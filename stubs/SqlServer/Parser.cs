// T-SQL lexer and parser of the SQL Server stand-in: turns a batch into statement and expression trees
// (only the dialect the program sends). Translate.cs turns them into SQLite SQL.
using System.Text;

namespace SqlServerStandIn;

/// <summary>
/// A Parser lexes its whole input once, in the constructor, into a token list that ends in an Eof
/// token. ParseBatch then moves one cursor over that list and dispatches on each leading keyword to
/// a statement method. Expressions descend through Or, And, NotE, Pred, Expr, Term, Unary and
/// Primary, in that order of precedence. Syntax errors are thrown as SqlError with number 102, and
/// an unclosed string is thrown with number 105.
/// </summary>
public class SqlError : Exception
{
    public int Number;
    public SqlError(int number, string message) : base(message) { Number = number; }
}

public enum TK { Id, QId, Str, Num, Param, Op, Eof }

public record Tok(TK K, string V, int Pos)
{
    public bool Is(string w) => (K == TK.Id && V.Equals(w, StringComparison.OrdinalIgnoreCase)) || (K == TK.Op && V == w);
}

// ---------------- expression tree ----------------
public abstract class Expr { }
public class Lit : Expr { public object Value; public bool IsStr; }            // Value: string, long, double or null
public class Par : Expr { public string Name; }
public class Col : Expr { public string Qual; public string Name; }
public class Star : Expr { public string Qual; }
public class Un : Expr { public string Op; public Expr E; }
public class Bin : Expr { public string Op; public Expr L, R; }
public class Fn : Expr { public string Name; public List<Expr> Args = new(); public bool Distinct, StarArg; public List<Expr> Partition; public List<(Expr, bool)> Order; }
public class CastE : Expr { public Expr E; public SqlType T; public int Style = -1; }
public class CaseE : Expr { public Expr Operand; public List<(Expr When, Expr Then)> Whens = new(); public Expr Else; }
public class InE : Expr { public Expr E; public List<Expr> List; public Select Sub; public bool Not; }
public class Between : Expr { public Expr E, Lo, Hi; public bool Not; }
public class IsNullE : Expr { public Expr E; public bool Not; }
public class LikeE : Expr { public Expr E, Pat, Esc; public bool Not; }
public class Exists : Expr { public Select Sub; }
public class SubQ : Expr { public Select Sub; }

// ---------------- statements ----------------
public abstract class Stmt { }
public class TableRef { public string Schema, Name; public Select Sub; public string Alias; public string JoinType; public Expr On; }
public class Select : Stmt
{
    public List<(string Name, List<string> Cols, Select Q)> With;
    public bool Distinct; public Expr Top;
    public List<(Expr E, string Alias)> Items = new();
    public List<TableRef> From = new();
    public Expr Where, Having; public List<Expr> GroupBy; public List<(Expr E, bool Desc)> OrderBy;
    public string SetOp; public Select Next;   // UNION [ALL] / EXCEPT / INTERSECT
}
public class Insert : Stmt { public TableRef Table; public List<string> Cols; public List<List<Expr>> Rows; public Select Query; public List<(Expr E, string Alias)> Output; }
public class Update : Stmt { public TableRef Target; public List<(Col C, Expr E)> Sets = new(); public List<TableRef> From; public Expr Where; public Expr Top; }
public class Delete : Stmt { public TableRef Target; public List<TableRef> From; public Expr Where; public Expr Top; }
public class ColDef { public string Name; public SqlType T; public bool Nullable = true, Identity; public Expr Default; public List<Constraint> Cons = new(); }
public class Constraint { public string Name, Kind; public List<string> Cols = new(); public string RefTable; public List<string> RefCols = new(); }
public class CreateTable : Stmt { public TableRef Table; public List<ColDef> Cols = new(); public List<Constraint> Cons = new(); }
public class AlterTable : Stmt { public TableRef Table; public string Action; public List<ColDef> Cols = new(); public Constraint Con; public List<string> Names = new(); }
public class CreateIndex : Stmt { public string Name; public bool Unique; public TableRef Table; public List<string> Cols = new(); }
public class Drop : Stmt { public string What; public TableRef Table; public string Name; public bool IfExists; }
public class IfS : Stmt { public Expr Cond; public Stmt Then, Else; }
public class Block : Stmt { public List<Stmt> Body = new(); }
public class Tran : Stmt { public string Op; }
public class NoOp : Stmt { }

public class SqlType
{
    public string Name; public int Len, Prec, Scale;   // Len: chars (or bytes), -1 = max, 0 = none
    public SqlType(string n, int len = 0, int prec = 0, int scale = 0) { Name = n.ToLowerInvariant(); Len = len; Prec = prec; Scale = scale; }
    // kinds: i int, n exact numeric, m money, f float, b bit, t date/time, s string, x binary, g guid
    public char Kind => Name switch
    {
        "int" or "bigint" or "smallint" or "tinyint" => 'i',
        "decimal" or "numeric" => 'n',
        "money" or "smallmoney" => 'm',
        "float" or "real" => 'f',
        "bit" => 'b',
        "datetime" or "smalldatetime" or "date" or "time" or "datetime2" or "datetimeoffset" => 't',
        "varbinary" or "binary" or "image" or "timestamp" or "rowversion" => 'x',
        "uniqueidentifier" => 'g',
        _ => 's'
    };
    public bool IsNum => "inmfb".Contains(Kind);
    public string Storage => Kind switch { 'i' or 'b' => "INTEGER", 'n' => Scale == 0 ? "INTEGER" : "REAL", 'm' or 'f' => "REAL", 'x' => "BLOB", _ => "TEXT COLLATE CI" };
    public override string ToString() => Name + (Len != 0 ? "(" + (Len < 0 ? "max" : Len.ToString()) + ")" : Kind == 'n' ? $"({Prec},{Scale})" : "");
    public static readonly SqlType Int = new("int"), BigInt = new("bigint"), Bit = new("bit"), Float = new("float"), DateTime = new("datetime"),
        NVarChar = new("nvarchar", 4000), NMax = new("nvarchar", -1), VarBin = new("varbinary", -1), Money = new("money");
}

// ---------------- lexer ----------------
public static class Lexer
{
    public static List<Tok> Lex(string s)
    {
        var r = new List<Tok>(); int i = 0;
        while (true)
        {
            while (i < s.Length && char.IsWhiteSpace(s[i])) i++;
            if (i >= s.Length) break;
            char c = s[i]; int st = i;
            if (c == '-' && i + 1 < s.Length && s[i + 1] == '-') { while (i < s.Length && s[i] != '\n') i++; continue; }
            if (c == '/' && i + 1 < s.Length && s[i + 1] == '*') { int e = s.IndexOf("*/", i + 2); i = e < 0 ? s.Length : e + 2; continue; }
            if (c == '[' || c == '"')
            {
                char close = c == '[' ? ']' : '"'; var sb = new StringBuilder(); i++;
                while (i < s.Length) { if (s[i] == close) { if (i + 1 < s.Length && s[i + 1] == close) { sb.Append(close); i += 2; continue; } break; } sb.Append(s[i++]); }
                i++; r.Add(new Tok(TK.QId, sb.ToString(), st)); continue;
            }
            if (c == '\'' || ((c == 'N' || c == 'n') && i + 1 < s.Length && s[i + 1] == '\''))
            {
                if (c != '\'') i++;
                var sb = new StringBuilder(); i++;
                while (i < s.Length) { if (s[i] == '\'') { if (i + 1 < s.Length && s[i + 1] == '\'') { sb.Append('\''); i += 2; continue; } break; } sb.Append(s[i++]); }
                if (i >= s.Length) throw new SqlError(105, $"Unclosed quotation mark after the character string '{sb}'.");
                i++; r.Add(new Tok(TK.Str, sb.ToString(), st)); continue;
            }
            if (c == '0' && i + 1 < s.Length && (s[i + 1] == 'x' || s[i + 1] == 'X'))
            {
                i += 2; while (i < s.Length && Uri.IsHexDigit(s[i])) i++;
                r.Add(new Tok(TK.Num, s.Substring(st, i - st), st)); continue;
            }
            if (char.IsDigit(c) || (c == '.' && i + 1 < s.Length && char.IsDigit(s[i + 1])))
            {
                while (i < s.Length && (char.IsDigit(s[i]) || s[i] == '.')) i++;
                if (i < s.Length && (s[i] == 'e' || s[i] == 'E') && i + 1 < s.Length && (char.IsDigit(s[i + 1]) || s[i + 1] == '-' || s[i + 1] == '+')) { i += 2; while (i < s.Length && char.IsDigit(s[i])) i++; }
                r.Add(new Tok(TK.Num, s.Substring(st, i - st), st)); continue;
            }
            if (c == '@' || char.IsLetter(c) || c == '_' || c == '#')
            {
                i++; while (i < s.Length && (char.IsLetterOrDigit(s[i]) || s[i] == '_' || s[i] == '@' || s[i] == '#' || s[i] == '$')) i++;
                var w = s.Substring(st, i - st);
                r.Add(new Tok(c == '@' ? TK.Param : TK.Id, w, st)); continue;
            }
            string two = i + 1 < s.Length ? s.Substring(i, 2) : "";
            if (two is "<>" or "!=" or ">=" or "<=" or "!<" or "!>" or "||" or "+=" or "-=") { r.Add(new Tok(TK.Op, two, st)); i += 2; continue; }
            r.Add(new Tok(TK.Op, c.ToString(), st)); i++;
        }
        r.Add(new Tok(TK.Eof, "", s.Length));
        return r;
    }
}

// ---------------- parser ----------------
public class Parser
{
    static readonly HashSet<string> Reserved = new(StringComparer.OrdinalIgnoreCase) {
        "SELECT","FROM","WHERE","GROUP","ORDER","HAVING","UNION","EXCEPT","INTERSECT","JOIN","INNER","LEFT","RIGHT","FULL","CROSS","OUTER","ON","AS",
        "AND","OR","NOT","IN","IS","NULL","LIKE","BETWEEN","CASE","WHEN","THEN","ELSE","END","INSERT","UPDATE","DELETE","SET","VALUES","INTO",
        "CREATE","ALTER","DROP","IF","BEGIN","WITH","OUTPUT","EXISTS","TOP","DISTINCT","BY","ASC","DESC","EXEC","EXECUTE","COMMIT","ROLLBACK",
        "DECLARE","OPTION","ESCAPE","COLLATE","OVER","WHILE","RETURN","PRINT","USE","GO","TRUNCATE","SAVE" };
    readonly List<Tok> t; int p;
    public Parser(string sql) { t = Lexer.Lex(sql); }

    Tok Peek(int k = 0) => t[Math.Min(p + k, t.Count - 1)];
    Tok Next() => t[p++];
    bool Is(string w, int k = 0) => Peek(k).Is(w);
    bool Accept(string w) { if (Is(w)) { p++; return true; } return false; }
    SqlError Err() => new(102, $"Incorrect syntax near '{(Peek().K == TK.Eof ? "end of batch" : Peek().V)}'.");
    void Expect(string w) { if (!Accept(w)) throw Err(); }
    bool IsName(Tok k) => k.K == TK.QId || (k.K == TK.Id && !Reserved.Contains(k.V));
    string Name() { var k = Peek(); if (k.K == TK.QId || k.K == TK.Id) { p++; return k.V; } throw Err(); }

    public List<Stmt> ParseBatch()
    {
        var list = new List<Stmt>();
        while (Peek().K != TK.Eof) { if (Accept(";")) continue; list.Add(Statement()); }
        return list;
    }

    Stmt Statement()
    {
        if (Is("SELECT") || Is("WITH") || (Is("(") && Is("SELECT", 1))) return Query();
        if (Accept("INSERT")) return InsertS();
        if (Accept("UPDATE")) return UpdateS();
        if (Accept("DELETE")) return DeleteS();
        if (Accept("CREATE")) return CreateS();
        if (Accept("ALTER")) return AlterS();
        if (Accept("DROP")) return DropS();
        if (Accept("IF"))
        {
            var s = new IfS { Cond = Cond() }; s.Then = Statement();
            while (Accept(";")) { }
            if (Accept("ELSE")) s.Else = Statement();
            return s;
        }
        if (Accept("BEGIN"))
        {
            // The transaction name is skipped and not kept, so every BEGIN TRAN gives the same
            // Tran node whether it is named or not.
            if (Accept("TRAN") || Accept("TRANSACTION")) { if (IsName(Peek())) p++; return new Tran { Op = "BEGIN" }; }
            var b = new Block();
            while (!Is("END")) { if (Peek().K == TK.Eof) throw Err(); if (Accept(";")) continue; b.Body.Add(Statement()); }
            p++; return b;
        }
        if (Accept("COMMIT") || Is("ROLLBACK"))
        {
            bool rb = Accept("ROLLBACK"); if (Accept("TRAN") || Accept("TRANSACTION") || Accept("WORK")) { if (IsName(Peek())) p++; }
            return new Tran { Op = rb ? "ROLLBACK" : "COMMIT" };
        }
        if (Accept("SET"))
        {   // SET NOCOUNT ON, SET TRANSACTION ISOLATION LEVEL ..., SET DATEFORMAT ...: accepted, no effect
            while (Peek().K != TK.Eof && !Is(";") && !StartsStatement()) p++;
            return new NoOp();
        }
        if (Accept("USE")) { Name(); return new NoOp(); }
        throw Err();
    }

    bool StartsStatement() => Peek().K == TK.Id && (Is("SELECT") || Is("INSERT") || Is("UPDATE") || Is("DELETE") || Is("CREATE") || Is("ALTER") || Is("DROP") || Is("IF") || Is("BEGIN") || Is("END") || Is("COMMIT") || Is("ROLLBACK") || Is("WITH") || Is("ELSE"));

    // ---- SELECT ----
    public Select Query()
    {
        List<(string, List<string>, Select)> with = null;
        if (Accept("WITH"))
        {
            with = new();
            do
            {
                var n = Name(); List<string> cols = null;
                if (Accept("(")) { cols = new(); do cols.Add(Name()); while (Accept(",")); Expect(")"); }
                Expect("AS"); Expect("("); var q = Query(); Expect(")");
                with.Add((n, cols, q));
            } while (Accept(","));
        }
        var s = SelectCore(); s.With = with;
        return s;
    }

    Select SelectCore()
    {
        Select s;
        if (Accept("(")) { s = SelectCore(); Expect(")"); }
        else
        {
            Expect("SELECT"); s = new Select();
            if (Accept("DISTINCT")) s.Distinct = true; else Accept("ALL");
            // PERCENT is accepted but not recorded, so TOP 10 PERCENT gives the same tree as TOP
            // 10 rows, whereas SQL Server returns that percentage of the rows.
            if (Accept("TOP")) { s.Top = Accept("(") ? ParenTail() : Primary(); Accept("PERCENT"); }
            do s.Items.Add(SelectItem()); while (Accept(","));
            if (Accept("FROM")) s.From = FromList();
            if (Accept("WHERE")) s.Where = Cond();
            if (Accept("GROUP")) { Expect("BY"); s.GroupBy = new(); do s.GroupBy.Add(Expr()); while (Accept(",")); }
            if (Accept("HAVING")) s.Having = Cond();
        }
        if (Is("UNION") || Is("EXCEPT") || Is("INTERSECT"))
        {
            s.SetOp = Next().V.ToUpperInvariant(); if (Accept("ALL")) s.SetOp += " ALL";
            s.Next = SelectCore();
            if (s.Next.OrderBy != null && s.OrderBy == null) { s.OrderBy = s.Next.OrderBy; s.Next.OrderBy = null; }
        }
        if (Accept("ORDER")) { Expect("BY"); s.OrderBy = OrderList(); }
        // Query hints in OPTION (...) are skipped by counting parentheses and are not kept in the
        // tree, whereas SQL Server applies them to the plan.
        if (Accept("OPTION")) { Expect("("); int d = 1; while (d > 0) { var k = Next(); if (k.V == "(") d++; else if (k.V == ")") d--; } }
        return s;
    }

    Expr ParenTail() { var e = Expr(); Expect(")"); return e; }

    List<(Expr, bool)> OrderList()
    {
        var l = new List<(Expr, bool)>();
        do { var e = Expr(); bool d = Accept("DESC"); if (!d) Accept("ASC"); l.Add((e, d)); } while (Accept(","));
        return l;
    }

    (Expr, string) SelectItem()
    {
        // alias = expr
        if ((Peek().K == TK.Id || Peek().K == TK.QId) && Is("=", 1) && !Reserved.Contains(Peek().V)) { var a = Name(); p++; return (Expr(), a); }
        var e = Expr(); string alias = null;
        if (Accept("AS")) alias = Peek().K == TK.Str ? Next().V : Name();
        else if (IsName(Peek())) alias = Name();
        else if (Peek().K == TK.Str && !Is(",", 1) ) { }
        return (e, alias);
    }

    List<TableRef> FromList()
    {
        var l = new List<TableRef> { TableSource() };
        while (true)
        {
            string jt = null;
            if (Accept(",")) jt = "CROSS";
            else if (Accept("JOIN")) jt = "INNER";
            else if (Accept("INNER")) { Expect("JOIN"); jt = "INNER"; }
            else if (Is("LEFT") || Is("RIGHT") || Is("FULL")) { jt = Next().V.ToUpperInvariant(); Accept("OUTER"); Expect("JOIN"); }
            else if (Accept("CROSS")) { Expect("JOIN"); jt = "CROSS"; }
            else break;
            var tr = TableSource(); tr.JoinType = jt;
            if (jt != "CROSS") { Expect("ON"); tr.On = Cond(); }
            l.Add(tr);
        }
        return l;
    }

    TableRef TableSource()
    {
        var tr = new TableRef();
        if (Accept("(")) { tr.Sub = Query(); Expect(")"); }
        else ObjName(tr);
        if (Accept("AS")) tr.Alias = Name(); else if (IsName(Peek())) tr.Alias = Name();
        Hints();
        return tr;
    }

    void Hints()
    {   // WITH (NOLOCK) / (NOLOCK): no effect here
        if ((Is("WITH") && Is("(", 1)) || (Is("(") && Peek(1).K == TK.Id && (Peek(1).Is("NOLOCK") || Peek(1).Is("READUNCOMMITTED") || Peek(1).Is("ROWLOCK") || Peek(1).Is("UPDLOCK") || Peek(1).Is("HOLDLOCK"))))
        {
            Accept("WITH"); Expect("("); while (!Accept(")")) Next();
        }
    }

    void ObjName(TableRef tr)
    {
        var parts = new List<string> { Name() };
        while (Is(".")) { p++; parts.Add(Is(".") ? "" : Name()); }
        tr.Name = parts[^1]; tr.Schema = parts.Count > 1 ? parts[^2] : null;
    }

    TableRef ObjRef() { var tr = new TableRef(); ObjName(tr); return tr; }

    // ---- DML ----
    Stmt InsertS()
    {
        var s = new Insert(); Accept("INTO"); s.Table = ObjRef(); Hints();
        if (Is("(") && !Is("SELECT", 1)) { p++; s.Cols = new(); do s.Cols.Add(Name()); while (Accept(",")); Expect(")"); }
        if (Accept("OUTPUT")) s.Output = OutputList();
        if (Accept("VALUES"))
        {
            s.Rows = new();
            do { Expect("("); var row = new List<Expr>(); do row.Add(Expr()); while (Accept(",")); Expect(")"); s.Rows.Add(row); } while (Accept(","));
        }
        else if (Accept("DEFAULT")) { Expect("VALUES"); s.Rows = new() { new() }; }
        else s.Query = Query();
        return s;
    }

    List<(Expr, string)> OutputList() { var l = new List<(Expr, string)>(); do l.Add(SelectItem()); while (Accept(",")); return l; }

    Stmt UpdateS()
    {
        var s = new Update();
        if (Accept("TOP")) { Expect("("); s.Top = ParenTail(); }
        s.Target = ObjRef(); Hints(); Expect("SET");
        do
        {
            var c = (Col)Primary();
            if (Accept("+=")) { s.Sets.Add((c, new Bin { Op = "+", L = c, R = Expr() })); continue; }
            Expect("="); s.Sets.Add((c, Expr()));
        } while (Accept(","));
        if (Accept("FROM")) s.From = FromList();
        if (Accept("WHERE")) s.Where = Cond();
        return s;
    }

    Stmt DeleteS()
    {
        var s = new Delete();
        if (Accept("TOP")) { Expect("("); s.Top = ParenTail(); }
        Accept("FROM"); s.Target = ObjRef(); Hints();
        if (Accept("FROM")) s.From = FromList();
        if (Accept("WHERE")) s.Where = Cond();
        return s;
    }

    // ---- DDL ----
    public SqlType TypeName(int defLen = 1)
    {
        var n = Name(); if (n.Equals("double", StringComparison.OrdinalIgnoreCase) && Accept("precision")) n = "float";
        var ty = new SqlType(n);
        if (Accept("("))
        {
            if (Accept("MAX")) ty.Len = -1;
            else
            {
                int a = int.Parse(Next().V), b = Accept(",") ? int.Parse(Next().V) : 0;
                if (ty.Kind == 'n') { ty.Prec = a; ty.Scale = b; } else if (ty.Kind == 's' || ty.Kind == 'x') ty.Len = a;
            }
            Expect(")");
        }
        else if (ty.Kind == 's' && ty.Name is "nvarchar" or "varchar" or "char" or "nchar") ty.Len = defLen;
        else if (ty.Kind == 'x' && ty.Name is "varbinary" or "binary") ty.Len = defLen;
        if (ty.Kind == 'n' && ty.Prec == 0) ty.Prec = 18;
        return ty;
    }

    Stmt CreateS()
    {
        bool unique = Accept("UNIQUE"); Accept("CLUSTERED"); Accept("NONCLUSTERED");
        if (Accept("INDEX"))
        {
            var ci = new CreateIndex { Unique = unique, Name = Name() }; Expect("ON"); ci.Table = ObjRef();
            Expect("("); do { ci.Cols.Add(Name()); if (!Accept("ASC")) Accept("DESC"); } while (Accept(",")); Expect(")");
            Tail(); return ci;
        }
        Expect("TABLE");
        var ct = new CreateTable { Table = ObjRef() }; Expect("(");
        do
        {
            if (Is("CONSTRAINT") || Is("PRIMARY") || Is("UNIQUE") || Is("FOREIGN") || Is("CHECK")) ct.Cons.Add(ConstraintDef(null));
            else ct.Cols.Add(ColumnDef());
        } while (Accept(","));
        Expect(")"); Tail();
        return ct;
    }

    void Tail()
    {   // WITH (...) and ON [PRIMARY] / TEXTIMAGE_ON [PRIMARY]: storage options, no effect
        while (true)
        {
            if (Is("WITH") && Is("(", 1)) { p++; Expect("("); int d = 1; while (d > 0) { var k = Next(); if (k.V == "(") d++; else if (k.V == ")") d--; } }
            else if (Is("ON") || Is("TEXTIMAGE_ON")) { p++; Name(); }
            else break;
        }
    }

    ColDef ColumnDef()
    {
        var c = new ColDef { Name = Name(), T = TypeName() };
        while (true)
        {
            // The IDENTITY seed and increment are read and dropped, so the tree only records that
            // the column is an identity, whereas SQL Server starts numbering at the seed and steps
            // by the increment.
            if (Accept("IDENTITY")) { c.Identity = true; if (Accept("(")) { Next(); Expect(","); Next(); Expect(")"); } }
            else if (Accept("NOT")) { Expect("NULL"); c.Nullable = false; }
            else if (Accept("NULL")) c.Nullable = true;
            else if (Accept("DEFAULT")) c.Default = Primary();
            else if (Accept("COLLATE")) Name();
            else if (Is("CONSTRAINT") || Is("PRIMARY") || Is("UNIQUE") || Is("FOREIGN") || Is("REFERENCES") || Is("CHECK"))
            {
                var k = ConstraintDef(c.Name);
                if (k.Kind == "D") c.Default = DefaultExpr; else c.Cons.Add(k);
            }
            else break;
        }
        return c;
    }

    Expr DefaultExpr;
    Constraint ConstraintDef(string col)
    {
        var k = new Constraint();
        if (Accept("CONSTRAINT")) k.Name = Name();
        // A CHECK condition is parsed and then discarded, because Constraint has no field for it,
        // whereas SQL Server enforces the condition on every row.
        if (Accept("PRIMARY")) { Expect("KEY"); k.Kind = "PK"; }
        else if (Accept("UNIQUE")) k.Kind = "UQ";
        else if (Accept("FOREIGN")) { Expect("KEY"); k.Kind = "F"; }
        else if (Is("REFERENCES")) k.Kind = "F";
        else if (Accept("CHECK")) { k.Kind = "C"; Expect("("); Cond(); Expect(")"); return k; }
        else if (Accept("DEFAULT")) { k.Kind = "D"; DefaultExpr = Primary(); if (Accept("FOR")) k.Cols.Add(Name()); return k; }
        else throw Err();
        Accept("CLUSTERED"); Accept("NONCLUSTERED");
        if (Accept("(")) { do { k.Cols.Add(Name()); if (!Accept("ASC")) Accept("DESC"); } while (Accept(",")); Expect(")"); }
        else if (col != null) k.Cols.Add(col);
        if (Accept("REFERENCES"))
        {
            k.RefTable = ObjRef().Name;
            if (Accept("(")) { do k.RefCols.Add(Name()); while (Accept(",")); Expect(")"); }
            // ON DELETE and ON UPDATE actions such as CASCADE, SET NULL or NO ACTION are read and
            // dropped, whereas SQL Server applies them when a referenced row changes.
            while (Accept("ON")) { Next(); if (Is("NO")) { p++; } Next(); }
        }
        Tail();
        return k;
    }

    Stmt AlterS()
    {
        Expect("TABLE"); var a = new AlterTable { Table = ObjRef() };
        // WITH CHECK or WITH NOCHECK is consumed without being recorded, so nothing marks whether
        // existing rows are to be validated, as SQL Server does for WITH CHECK.
        if (Accept("WITH")) { Next(); }               // WITH CHECK / WITH NOCHECK
        if (Accept("ADD"))
        {
            if (Is("CONSTRAINT") || Is("PRIMARY") || Is("UNIQUE") || Is("FOREIGN") || Is("CHECK")) { a.Action = "ADDCON"; a.Con = ConstraintDef(null); if (a.Con.Kind == "D") a.Cols.Add(new ColDef { Name = a.Con.Cols.FirstOrDefault(), Default = DefaultExpr }); }
            else { a.Action = "ADD"; Accept("COLUMN"); do a.Cols.Add(ColumnDef()); while (Accept(",")); }
        }
        else if (Accept("ALTER")) { Expect("COLUMN"); a.Action = "ALTERCOL"; a.Cols.Add(ColumnDef()); }
        else if (Accept("DROP"))
        {
            if (Accept("CONSTRAINT")) a.Action = "DROPCON"; else { Accept("COLUMN"); a.Action = "DROPCOL"; }
            do a.Names.Add(Name()); while (Accept(","));
        }
        else if (Accept("CHECK") || Accept("NOCHECK")) { Expect("CONSTRAINT"); Name(); a.Action = "NOOP"; }
        else throw Err();
        return a;
    }

    Stmt DropS()
    {
        var d = new Drop { What = Next().V.ToUpperInvariant() };
        if (Accept("IF")) { Expect("EXISTS"); d.IfExists = true; }
        if (d.What == "INDEX") { d.Name = Name(); if (Accept(".")) { d.Table = new TableRef { Name = d.Name }; d.Name = Name(); } else if (Accept("ON")) d.Table = ObjRef(); }
        else d.Table = ObjRef();
        return d;
    }

    // ---- expressions ----
    public Expr Cond() => Or();
    Expr Or() { var l = And(); while (Accept("OR")) l = new Bin { Op = "OR", L = l, R = And() }; return l; }
    Expr And() { var l = NotE(); while (Accept("AND")) l = new Bin { Op = "AND", L = l, R = NotE() }; return l; }
    Expr NotE() { if (Accept("NOT")) return new Un { Op = "NOT", E = NotE() }; return Pred(); }

    Expr Pred()
    {
        if (Accept("EXISTS")) { Expect("("); var q = Query(); Expect(")"); return new Exists { Sub = q }; }
        var l = Expr();
        while (true)
        {
            var k = Peek();
            if (k.K == TK.Op && k.V is "=" or "<>" or "!=" or "<" or ">" or "<=" or ">=" or "!<" or "!>")
            {
                p++; var op = k.V == "!=" ? "<>" : k.V == "!<" ? ">=" : k.V == "!>" ? "<=" : k.V;
                // A comparison followed by ALL, ANY or SOME raises error 102 here, whereas SQL
                // Server accepts these quantifiers with a subquery.
                if (Is("ALL") || Is("ANY") || Is("SOME")) throw Err();
                l = new Bin { Op = op, L = l, R = Expr() }; continue;
            }
            if (Accept("IS")) { bool n = Accept("NOT"); Expect("NULL"); l = new IsNullE { E = l, Not = n }; continue; }
            bool not = false;
            if (Is("NOT") && (Is("IN", 1) || Is("LIKE", 1) || Is("BETWEEN", 1))) { p++; not = true; }
            if (Accept("IN"))
            {
                Expect("("); var ie = new InE { E = l, Not = not };
                if (Is("SELECT") || Is("WITH")) ie.Sub = Query(); else { ie.List = new(); do ie.List.Add(Expr()); while (Accept(",")); }
                Expect(")"); l = ie; continue;
            }
            if (Accept("LIKE")) { var le = new LikeE { E = l, Pat = Expr(), Not = not }; if (Accept("ESCAPE")) le.Esc = Expr(); l = le; continue; }
            if (Accept("BETWEEN")) { var b = new Between { E = l, Not = not, Lo = Expr() }; Expect("AND"); b.Hi = Expr(); l = b; continue; }
            return l;
        }
    }

    public Expr Expr()
    {
        var l = Term();
        while (Peek().K == TK.Op && Peek().V is "+" or "-" or "&" or "|" or "^" or "||") { var op = Next().V; l = new Bin { Op = op, L = l, R = Term() }; }
        return l;
    }

    Expr Term()
    {
        var l = Unary();
        while (Peek().K == TK.Op && Peek().V is "*" or "/" or "%") { var op = Next().V; l = new Bin { Op = op, L = l, R = Unary() }; }
        return l;
    }

    Expr Unary()
    {
        if (Peek().K == TK.Op && Peek().V is "-" or "+" or "~")
        {
            var op = Next().V; var e = Unary();
            if (op == "-" && e is Lit { Value: long v }) return new Lit { Value = -v };
            if (op == "-" && e is Lit { Value: double d }) return new Lit { Value = -d };
            return op == "+" ? e : new Un { Op = op, E = e };
        }
        var x = Primary();
        // The collation name after COLLATE is dropped, so the expression keeps no collation,
        // whereas SQL Server uses the given collation for comparison and sorting.
        if (Accept("COLLATE")) Name();
        return x;
    }

    Expr Primary()
    {
        var k = Peek();
        switch (k.K)
        {
            case TK.Str: p++; return new Lit { Value = k.V, IsStr = true };
            case TK.Num:
                p++;
                if (k.V.StartsWith("0x", StringComparison.OrdinalIgnoreCase)) return new Lit { Value = Convert.FromHexString(k.V.Length % 2 == 0 ? k.V[2..] : "0" + k.V[2..]) };
                if (k.V.Contains('.') || k.V.Contains('e') || k.V.Contains('E')) return new Lit { Value = double.Parse(k.V, System.Globalization.CultureInfo.InvariantCulture) };
                return long.TryParse(k.V, out var lv) ? new Lit { Value = lv } : new Lit { Value = double.Parse(k.V, System.Globalization.CultureInfo.InvariantCulture) };
            case TK.Param:
                p++;
                if (Is("(")) { p++; var f0 = new Fn { Name = k.V.ToUpperInvariant() }; Expect(")"); return f0; }
                return k.V.StartsWith("@@") ? new Fn { Name = k.V.ToUpperInvariant() } : new Par { Name = k.V };
            case TK.Op:
                if (k.V == "(")
                {
                    p++;
                    if (Is("SELECT") || Is("WITH")) { var q = Query(); Expect(")"); return new SubQ { Sub = q }; }
                    var e = Cond(); Expect(")"); return e;
                }
                if (k.V == "*") { p++; return new Star(); }
                throw Err();
            case TK.Eof: throw Err();
        }
        if (k.K == TK.Id)
        {
            if (Accept("NULL")) return new Lit { Value = null };
            if (Accept("CASE"))
            {
                var c = new CaseE(); if (!Is("WHEN")) c.Operand = Expr();
                while (Accept("WHEN")) { var w = Cond(); Expect("THEN"); c.Whens.Add((w, Cond())); }
                if (Accept("ELSE")) c.Else = Cond();
                Expect("END"); return c;
            }
            // CAST and TRY_CAST build the same CastE, so the tree does not show that SQL Server's
            // TRY_CAST yields NULL instead of an error when conversion fails. The same holds for
            // CONVERT and TRY_CONVERT below.
            if ((Is("CAST") || Is("TRY_CAST")) && Is("(", 1)) { p += 2; var e = Cond(); Expect("AS"); var ty = TypeName(30); Expect(")"); return new CastE { E = e, T = ty }; }
            if ((Is("CONVERT") || Is("TRY_CONVERT")) && Is("(", 1))
            {
                p += 2; var ty = TypeName(30); Expect(","); var c = new CastE { T = ty, E = Cond() };
                if (Accept(",")) c.Style = (int)(long)((Lit)Primary()).Value;
                Expect(")"); return c;
            }
            if (Reserved.Contains(k.V) && !Is("LEFT") && !Is("RIGHT")) throw Err();
        }
        // identifier chain or function call
        var parts = new List<string> { Name() };
        while (Is("."))
        {
            p++;
            if (Accept("*")) return new Star { Qual = parts[^1] };
            parts.Add(Name());
        }
        if (Is("("))
        {
            p++; var f = new Fn { Name = parts[^1].ToUpperInvariant() };
            if (Accept("*")) f.StarArg = true;
            else if (!Is(")"))
            {
                if (Accept("DISTINCT")) f.Distinct = true;
                if (f.Name is "DATEADD" or "DATEDIFF" or "DATEPART" or "DATENAME") f.Args.Add(new Lit { Value = Name().ToLowerInvariant(), IsStr = true }); else f.Args.Add(Cond());
                while (Accept(",")) f.Args.Add(Cond());
            }
            Expect(")");
            if (Accept("OVER"))
            {
                Expect("(");
                if (Accept("PARTITION")) { Expect("BY"); f.Partition = new(); do f.Partition.Add(Expr()); while (Accept(",")); }
                if (Accept("ORDER")) { Expect("BY"); f.Order = OrderList(); }
                Expect(")");
            }
            return f;
        }
        if (parts.Count == 1 && parts[0].ToUpperInvariant() is "CURRENT_TIMESTAMP") return new Fn { Name = "GETDATE" };
        return new Col { Name = parts[^1], Qual = parts.Count > 1 ? parts[^2] : null };
    }
}
