// SQL Server stand-in for tests and local runs (not a product): listens on 127.0.0.1, speaks the TDS 7.4
// subset that System.Data.SqlClient (Mono 6.8 / corefx managed SNI) uses - PRELOGIN without encryption,
// LOGIN7 with SQL authentication, SQL batches, RPC sp_executesql with typed parameters, transaction manager
// requests - and runs the T-SQL on SQLite, one database file per catalog (the login database).
// Usage: dotnet run --project stubs/SqlServer -- --port 14330 --data /tmp/sqldata [--schema schema.sql]
using System.Net;
using System.Net.Sockets;
using System.Text;
using SqlServerStandIn;

int port = 14330;
for (int i = 0; i + 1 < args.Length; i += 2)
    switch (args[i])
    {
        case "--port": port = int.Parse(args[i + 1]); break;
        case "--data": Catalog.DataDir = args[i + 1]; break;
        case "--schema": Catalog.SchemaFile = args[i + 1]; break;
    }
Catalog.SchemaFile ??= Path.Combine(AppContext.BaseDirectory, "schema.sql");
Directory.CreateDirectory(Catalog.DataDir);
var listener = new TcpListener(IPAddress.Loopback, port);
listener.Start();
Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{port}, data in {Path.GetFullPath(Catalog.DataDir)}");
int nextSpid = 51;
while (true)
{
    var client = listener.AcceptTcpClient();
    var s = new Session(client, Interlocked.Increment(ref nextSpid));
    new Thread(s.Run) { IsBackground = true }.Start();
}

class Session : ISink
{
    readonly TcpClient client; readonly int spid; Stream net;
    Catalog cat; int packetSize = 4096; string tran; long tranId; static long tranSeq;
    W w; bool rpc; long lastDone = -1;

    public Session(TcpClient c, int id) { client = c; spid = id; }

    public void Run()
    {
        try
        {
            client.NoDelay = true; net = client.GetStream();
            while (Tds.ReadMessage(net) is { } msg)
            {
                w = new W(); lastDone = -1;
                // A reset-connection request (status 0x08) only rolls back the open transaction
                // here, while SQL Server also restores the session's settings and drops its
                // temporary objects.
                if ((msg.Status & 0x08) != 0 && tran != null) { cat.Rollback(tran); tran = null; }
                switch (msg.Type)
                {
                    case 0x12: PreLogin(); break;
                    case 0x10: Login(msg.Data); break;
                    case 0x01: { var r = new R(msg.Data); r.SkipAllHeaders(); Batch(Encoding.Unicode.GetString(msg.Data, r.P, msg.Data.Length - r.P), new(), false); break; }
                    case 0x03: Rpc(msg.Data); break;
                    case 0x0E: TranMgr(msg.Data); break;
                    case 0x06: Tds.Done(w, 0xFD, 0x20, 0, 0); break;
                    default: Tds.Error(w, 4002, "The incoming tabular data stream (TDS) protocol stream is incorrect."); Tds.Done(w, 0xFD, 2, 0, 0); break;
                }
                Tds.WriteMessage(net, 0x04, w.ToArray(), packetSize, spid);
            }
        }
        catch (IOException) { }
        catch (Exception e) { Console.Error.WriteLine($"session {spid}: {e}"); }
        finally
        {
            if (tran != null) lock (cat.Lock) cat.Rollback(tran);
            client.Close();
        }
    }

    void PreLogin()
    {   // VERSION, ENCRYPTION = NOT_SUP, INSTOPT, THREADID, MARS
        byte[][] vals = { new byte[] { 14, 0, 0x03, 0xE8, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[0], new byte[] { 0 } };
        byte[] ids = { 0, 1, 2, 3, 4 };
        int off = ids.Length * 5 + 1;
        for (int i = 0; i < ids.Length; i++) { w.B(ids[i]); w.B(off >> 8); w.B(off); w.B(vals[i].Length >> 8); w.B(vals[i].Length); off += vals[i].Length; }
        w.B(0xFF); foreach (var v in vals) w.Bytes(v);
    }

    void Login(byte[] d)
    {
        var r = new R(d);
        packetSize = Math.Clamp(BitConverter.ToInt32(d, 8), 512, 32767);
        string Field(int at) { int o = d[at] | d[at + 1] << 8, n = d[at + 2] | d[at + 3] << 8; return Encoding.Unicode.GetString(d, o, n * 2); }
        // Only the database name is read from LOGIN7, so any login name and password is accepted.
        // SQL Server checks the credentials and rejects bad ones with error 18456. When no
        // database is given, SQL Server uses the login's default database rather than always
        // master.
        var db = Field(68); if (db == "") db = "master";
        try { cat = Catalog.Get(db); }
        catch (Exception e)
        {
            Tds.Error(w, 4060, $"Cannot open database \"{db}\" requested by the login. The login failed. ({e.Message})", 11);
            Tds.Done(w, 0xFD, 2, 0, 0); return;
        }
        Tds.EnvChangeStr(w, 1, db, "master");
        Tds.EnvChange(w, 7, Tds.Collation, new byte[0]);
        Tds.EnvChangeStr(w, 4, packetSize.ToString(), "4096");
        var t = new W(); t.B(1); t.Bytes(new byte[] { 0x74, 0, 0, 4 }); t.BV("Microsoft SQL Server"); t.Bytes(new byte[] { 14, 0, 0x03, 0xE8 });
        var b = t.ToArray(); w.B(0xAD); w.U16(b.Length); w.Bytes(b);
        Tds.Done(w, 0xFD, 0, 0, 0);
    }

    void Rpc(byte[] d)
    {
        var r = new R(d); r.SkipAllHeaders();
        int n = r.U16(); string proc = n == 0xFFFF ? (r.U16() == 10 ? "sp_executesql" : "?") : r.UStr(n);
        r.U16();
        var ps = new List<(string Name, SqlType T, object V)>();
        try { while (!r.End && d[r.P] != 0xFF && d[r.P] != 0x80) ps.Add(Tds.ReadParam(r)); }
        catch (SqlError e) { Fail(e); Tds.Done(w, 0xFE, 2, 0, 0); return; }
        rpc = true;
        // Only sp_executesql is run, and any other procedure name or well-known procedure ID fails
        // with 2812, whereas SQL Server executes any stored procedure that exists.
        if (!proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) || ps.Count == 0)
        { Fail(new SqlError(2812, $"Could not find stored procedure '{proc}'.")); Tds.Done(w, 0xFE, 2, 0, 0); return; }
        var pars = new Dictionary<string, (SqlType, object)>();
        foreach (var p in ps.Skip(2)) pars[Translator.Fold(p.Name.TrimStart('@'))] = (p.T, p.V);
        Batch(ps[0].V as string ?? "", pars, true);
    }

    void Batch(string sql, Dictionary<string, (SqlType, object)> pars, bool isRpc)
    {
        rpc = isRpc; bool failed = false;
        if (cat == null) { Fail(new SqlError(4060, "Not logged in.")); failed = true; }
        else
            lock (cat.Lock)
            {
                try { cat.Run(new Parser(sql).ParseBatch(), pars, this); }
                catch (SqlError e) { Fail(e); failed = true; }
                catch (Exception e) { Fail(new SqlError(50000, e.Message)); failed = true; }
            }
        if (isRpc) { w.B(0x79); w.I32(failed ? -6 : 0); Tds.Done(w, 0xFE, failed ? 2 : 0, 0, 0); return; }
        if (lastDone < 0) Tds.Done(w, 0xFD, failed ? 2 : 0, 0, 0);
        else { w.M.Position = lastDone + 1; w.M.WriteByte((byte)(w.M.GetBuffer()[lastDone + 1] & ~1)); w.M.Position = w.M.Length; }
    }

    void Fail(SqlError e)
    {
        Tds.Error(w, e.Number, e.Message);
        lastDone = w.Pos; Tds.Done(w, (byte)(rpc ? 0xFF : 0xFD), 0x03, 0, 0);
    }

    // ISink
    public void Rows(List<OutCol> cols, List<object[]> rows) => Tds.Results(w, cols, rows);
    public void Done(byte curCmd, long? count)
    {
        lastDone = w.Pos;
        Tds.Done(w, (byte)(rpc ? 0xFF : 0xFD), 0x01 | (count.HasValue ? 0x10 : 0), curCmd, count ?? 0);
    }

    public void Tran(string op)
    {
        if (op == "BEGIN")
        {
            // A nested BEGIN is acknowledged without opening anything, so one COMMIT or ROLLBACK
            // ends the transaction. SQL Server counts nesting levels and commits only at the
            // outermost COMMIT.
            if (tran != null) { Done(0xD4, null); return; }
            tran = cat.Begin(spid); tranId = Interlocked.Increment(ref tranSeq);
            Tds.EnvChange(w, 8, BitConverter.GetBytes(tranId), new byte[0]);
        }
        else
        {
            if (tran == null) throw new SqlError(3902, $"The {op} TRANSACTION request has no corresponding BEGIN TRANSACTION.");
            if (op == "COMMIT") cat.Commit(tran); else cat.Rollback(tran);
            tran = null;
            Tds.EnvChange(w, (byte)(op == "COMMIT" ? 9 : 10), new byte[0], BitConverter.GetBytes(tranId));
        }
        Done(0xD4, null);
    }

    void TranMgr(byte[] d)
    {
        var r = new R(d); r.SkipAllHeaders();
        int req = r.U16(); rpc = false;
        lock (cat.Lock)
        {
            try
            {
                switch (req)
                {
                    case 5: Tran("BEGIN"); break;
                    case 7: Tran("COMMIT"); break;
                    case 8: Tran("ROLLBACK"); break;
                    default: Done(0, null); break;
                }
            }
            catch (SqlError e) { Fail(e); }
        }
        w.M.Position = lastDone + 1; w.M.WriteByte((byte)(w.M.GetBuffer()[lastDone + 1] & ~1)); w.M.Position = w.M.Length;
    }
}
