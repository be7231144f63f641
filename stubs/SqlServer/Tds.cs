// TDS 7.4 wire format for the SQL Server stand-in: packets, the tokens a client of SqlClient reads
// (LOGINACK, ENVCHANGE, COLMETADATA, ROW, DONE*, ERROR, RETURNSTATUS) and the typed RPC parameters it sends.
using System.Globalization;
using System.Numerics;
using System.Text;

namespace SqlServerStandIn;

public class W
{
    public readonly MemoryStream M = new();
    public void B(int b) => M.WriteByte((byte)b);
    public void U16(int v) { B(v); B(v >> 8); }
    public void I32(int v) => M.Write(BitConverter.GetBytes(v));
    public void I64(long v) => M.Write(BitConverter.GetBytes(v));
    public void Bytes(byte[] b) => M.Write(b);
    public void BV(string s) { B(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public void USV(string s) { U16(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public long Pos => M.Position;
    public byte[] ToArray() => M.ToArray();
}

public class R
{
    readonly byte[] b; public int P;
    public R(byte[] data, int pos = 0) { b = data; P = pos; }
    public bool End => P >= b.Length;
    public byte B() => b[P++];
    public int U16() { int v = b[P] | b[P + 1] << 8; P += 2; return v; }
    public int I32() { int v = BitConverter.ToInt32(b, P); P += 4; return v; }
    public uint U32() { uint v = BitConverter.ToUInt32(b, P); P += 4; return v; }
    public long I64() { long v = BitConverter.ToInt64(b, P); P += 8; return v; }
    public byte[] Bytes(int n) { var r = b[P..(P + n)]; P += n; return r; }
    public string UStr(int chars) => Encoding.Unicode.GetString(Bytes(chars * 2));
    public void SkipAllHeaders() { int len = I32(); P += len - 4; }
    public byte[] Plp()
    {
        ulong total = (ulong)I64(); if (total == ulong.MaxValue) return null;
        var ms = new MemoryStream();
        while (true) { int n = I32(); if (n == 0) break; ms.Write(Bytes(n)); }
        return ms.ToArray();
    }
}

public static class Tds
{
    /// <summary>
    /// This one collation is reported for every database and every string column, whereas SQL
    /// Server reports each database's and each column's own collation.
    /// </summary>
    public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };   // Latin1_General_CI_AS

    public static (byte Type, byte Status, byte[] Data)? ReadMessage(Stream s)
    {
        var ms = new MemoryStream(); byte type = 0, status0 = 0; bool first = true;
        while (true)
        {
            var h = new byte[8]; if (!Fill(s, h)) return null;
            int len = h[2] << 8 | h[3];
            var body = new byte[len - 8]; if (!Fill(s, body)) return null;
            if (first) { type = h[0]; status0 = h[1]; first = false; }
            ms.Write(body);
            if ((h[1] & 1) != 0) return (type, status0, ms.ToArray());
        }
    }

    static bool Fill(Stream s, byte[] b)
    {
        int o = 0;
        while (o < b.Length) { int n = s.Read(b, o, b.Length - o); if (n <= 0) return false; o += n; }
        return true;
    }

    public static void WriteMessage(Stream s, byte type, byte[] data, int packetSize, int spid)
    {
        int max = packetSize - 8, off = 0; byte id = 1; var all = new MemoryStream();
        do
        {
            int n = Math.Min(max, data.Length - off);
            var h = new byte[] { type, (byte)(off + n >= data.Length ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), (byte)(spid >> 8), (byte)spid, id++, 0 };
            all.Write(h); all.Write(data, off, n); off += n;
        } while (off < data.Length);
        s.Write(all.ToArray()); s.Flush();
    }

    public static void Done(W w, byte token, int status, int curCmd, long count) { w.B(token); w.U16(status); w.U16(curCmd); w.I64(count); }

    public static void Error(W w, int number, string msg, int cls = 16, byte token = 0xAA)
    {
        var t = new W(); t.I32(number); t.B(1); t.B(cls); t.USV(msg); t.BV("SQLSTANDIN"); t.BV(""); t.I32(1);
        var b = t.ToArray(); w.B(token); w.U16(b.Length); w.Bytes(b);
    }

    public static void EnvChange(W w, byte type, byte[] newV, byte[] oldV)
    {
        w.B(0xE3); w.U16(3 + newV.Length + oldV.Length); w.B(type);
        w.B(newV.Length); w.Bytes(newV); w.B(oldV.Length); w.Bytes(oldV);
    }

    public static void EnvChangeStr(W w, byte type, string newV, string oldV)
    {
        var t = new W(); t.B(type); t.BV(newV); t.BV(oldV); var b = t.ToArray();
        w.B(0xE3); w.U16(b.Length); w.Bytes(b);
    }

    // ---------------- result sets ----------------
    enum Wire { Int, Bit, Dec, Money, Flt, Date, NVar, NMax, Bin }

    static (Wire, int) WireOf(SqlType t, List<object[]> rows, int i)
    {
        if (t == null)
        {   // type unknown to the translator: take it from the data
            var vals = rows.Select(r => r[i]).Where(v => v != null).ToList();
            if (vals.Count == 0) return (Wire.Int, 4);
            if (vals.All(v => v is long)) return (Wire.Int, vals.All(v => (long)v is >= int.MinValue and <= int.MaxValue) ? 4 : 8);
            if (vals.All(v => v is long or double)) return (Wire.Flt, 8);
            if (vals.All(v => v is byte[])) return (Wire.Bin, 0);
            t = SqlType.NVarChar;
        }
        switch (t.Kind)
        {
            case 'i': return (Wire.Int, t.Name switch { "bigint" => 8, "smallint" => 2, "tinyint" => 1, _ => 4 });
            case 'b': return (Wire.Bit, 1);
            case 'n': return (Wire.Dec, 0);
            case 'm': return (Wire.Money, 8);
            case 'f': return (Wire.Flt, t.Name == "real" ? 4 : 8);
            // All date and time kinds, including date, time and datetime2, are sent as 8-byte
            // datetime. SQL Server sends each of those as its own TDS type.
            case 't': return (Wire.Date, 8);
            case 'x': return (Wire.Bin, 0);
        }
        int len = t.Len;
        int longest = rows.Select(r => r[i] == null ? 0 : Convert.ToString(r[i], CultureInfo.InvariantCulture).Length).DefaultIfEmpty(0).Max();
        if (len <= 0 || len > 4000 || longest > len) return longest > 4000 || len < 0 || (len == 0 && t.Name is "text" or "ntext") ? (Wire.NMax, 0) : (Wire.NVar, 4000);
        return (Wire.NVar, len);
    }

    public static void Results(W w, List<OutCol> cols, List<object[]> rows)
    {
        var wires = cols.Select((c, i) => WireOf(c.T, rows, i)).ToList();
        w.B(0x81); w.U16(cols.Count);
        for (int i = 0; i < cols.Count; i++)
        {
            // Every column gets the same fixed flags, including nullable, whatever the table
            // defines. SQL Server reports each column's own nullability and identity.
            w.I32(0); w.U16(0x0001 | 0x0008);
            var (wt, n) = wires[i]; var t = cols[i].T;
            switch (wt)
            {
                case Wire.Int: w.B(0x26); w.B(n); break;
                case Wire.Bit: w.B(0x68); w.B(1); break;
                case Wire.Dec: w.B(0x6C); w.B(17); w.B(Math.Clamp(t.Prec == 0 ? 38 : t.Prec, 1, 38)); w.B(Math.Min(t.Scale, 38)); break;
                case Wire.Money: w.B(0x6E); w.B(8); break;
                case Wire.Flt: w.B(0x6D); w.B(n); break;
                case Wire.Date: w.B(0x6F); w.B(8); break;
                // Char, varchar and other string columns all go out as nvarchar here, while SQL
                // Server sends non-Unicode columns as varchar types.
                case Wire.NVar: w.B(0xE7); w.U16(n * 2); w.Bytes(Collation); break;
                case Wire.NMax: w.B(0xE7); w.U16(0xFFFF); w.Bytes(Collation); break;
                case Wire.Bin: w.B(0xA5); w.U16(0xFFFF); break;
            }
            w.BV(cols[i].Name ?? "");
        }
        var inv = CultureInfo.InvariantCulture;
        foreach (var row in rows)
        {
            w.B(0xD1);
            for (int i = 0; i < cols.Count; i++)
            {
                var (wt, n) = wires[i]; var v = row[i]; var t = cols[i].T;
                try
                {
                    if (v != null && wt is Wire.Int or Wire.Bit or Wire.Dec or Wire.Money or Wire.Flt && v is string or byte[]) v = Conv.To(v, 'f');
                    if (v != null && wt == Wire.Date) v = Conv.ParseDate(v);
                }
                catch (SqlError) { v = null; }
                switch (wt)
                {
                    case Wire.Int:
                        if (v == null) { w.B(0); break; }
                        long l = v is double d0 ? (long)d0 : (long)v; w.B(n);
                        if (n == 1) w.B((byte)l); else if (n == 2) w.U16((int)l); else if (n == 4) w.I32((int)l); else w.I64(l);
                        break;
                    case Wire.Bit: if (v == null) w.B(0); else { w.B(1); w.B(Convert.ToDouble(v, inv) != 0 ? 1 : 0); } break;
                    case Wire.Dec:
                        {
                            if (v == null) { w.B(0); break; }
                            int sc = Math.Min(t?.Scale ?? 0, 38);
                            var dv = v is long lv ? (decimal)lv : (decimal)Math.Round((double)v, Math.Min(sc, 15), MidpointRounding.AwayFromZero);
                            var mag = BigInteger.Abs(new BigInteger(decimal.Truncate(Math.Round(dv * Pow10(sc), 0, MidpointRounding.AwayFromZero))));
                            var bytes = mag.ToByteArray(); w.B(17); w.B(dv < 0 ? 0 : 1);
                            for (int k = 0; k < 16; k++) w.B(k < bytes.Length ? bytes[k] : 0);
                            break;
                        }
                    case Wire.Money:
                        {
                            if (v == null) { w.B(0); break; }
                            long m = (long)Math.Round(Convert.ToDecimal(v, inv) * 10000m); w.B(8); w.I32((int)(m >> 32)); w.I32((int)(m & 0xFFFFFFFF));
                            break;
                        }
                    case Wire.Flt:
                        if (v == null) { w.B(0); break; }
                        w.B(n); if (n == 4) w.Bytes(BitConverter.GetBytes((float)Convert.ToDouble(v, inv))); else w.Bytes(BitConverter.GetBytes(Convert.ToDouble(v, inv)));
                        break;
                    case Wire.Date:
                        {
                            if (v == null) { w.B(0); break; }
                            var dt = (DateTime)v; var baseD = new DateTime(1900, 1, 1);
                            w.B(8); w.I32((int)(dt.Date - baseD).TotalDays); w.I32((int)Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3));
                            break;
                        }
                    case Wire.NVar:
                        if (v == null) { w.U16(0xFFFF); break; }
                        var sb = Encoding.Unicode.GetBytes(Str(v)); w.U16(sb.Length); w.Bytes(sb);
                        break;
                    case Wire.NMax: case Wire.Bin:
                        {
                            if (v == null) { w.I64(-1); break; }
                            var data = wt == Wire.Bin ? (v as byte[] ?? Encoding.Unicode.GetBytes(Str(v))) : Encoding.Unicode.GetBytes(Str(v));
                            w.I64(data.Length); if (data.Length > 0) { w.I32(data.Length); w.Bytes(data); } w.I32(0);
                            break;
                        }
                }
            }
        }
    }

    static decimal Pow10(int n) { decimal r = 1; for (int i = 0; i < n; i++) r *= 10; return r; }
    static string Str(object v) => v switch { string s => s, double d => d.ToString("0.############", CultureInfo.InvariantCulture), byte[] b => Encoding.Latin1.GetString(b), _ => Convert.ToString(v, CultureInfo.InvariantCulture) };

    // ---------------- RPC parameters ----------------
    public static (string Name, SqlType T, object V) ReadParam(R r)
    {
        var name = r.UStr(r.B()); r.B();   // status flags
        byte ty = r.B();
        SqlType t; object v;
        switch (ty)
        {
            case 0x26: { int max = r.B(); int n = r.B(); t = new SqlType(max switch { 8 => "bigint", 2 => "smallint", 1 => "tinyint", _ => "int" }); v = n switch { 0 => null, 1 => (long)r.B(), 2 => (long)(short)r.U16(), 4 => (long)r.I32(), _ => r.I64() }; break; }
            case 0x68: { r.B(); int n = r.B(); t = SqlType.Bit; v = n == 0 ? null : r.B() != 0 ? 1L : 0L; break; }
            case 0x6A: case 0x6C:
                {
                    r.B(); int prec = r.B(), sc = r.B(); int n = r.B(); t = new SqlType("decimal", 0, prec, sc);
                    if (n == 0) { v = null; break; }
                    bool pos = r.B() == 1; var mag = new BigInteger(r.Bytes(n - 1).Concat(new byte[] { 0 }).ToArray());
                    var dec = (decimal)mag / Pow10(sc); if (!pos) dec = -dec;
                    v = dec == decimal.Truncate(dec) && Math.Abs(dec) < 9e18m ? (long)dec : (double)dec;
                    break;
                }
            case 0x6D: { r.B(); int n = r.B(); t = SqlType.Float; v = n == 0 ? null : n == 4 ? (double)BitConverter.ToSingle(r.Bytes(4)) : BitConverter.ToDouble(r.Bytes(8)); break; }
            case 0x6E: { r.B(); int n = r.B(); t = SqlType.Money; v = n == 0 ? null : n == 4 ? r.I32() / 10000.0 : (double)(((long)r.I32() << 32 | r.U32()) / 10000m); break; }
            case 0x6F:
                {
                    r.B(); int n = r.B(); t = SqlType.DateTime;
                    if (n == 0) v = null;
                    else if (n == 4) { int days = r.U16(), mins = r.U16(); v = new DateTime(1900, 1, 1).AddDays(days).AddMinutes(mins); }
                    else { int days = r.I32(); uint ticks = r.U32(); v = new DateTime(1900, 1, 1).AddDays(days).AddMilliseconds(Math.Round(ticks / 0.3)); }
                    break;
                }
            case 0x24: { r.B(); int n = r.B(); t = new SqlType("uniqueidentifier"); v = n == 0 ? null : new Guid(r.Bytes(16)).ToString().ToUpperInvariant(); break; }
            case 0x28: { int n = r.B(); t = new SqlType("date"); v = n == 0 ? null : DateTime.MinValue.AddDays(r.Bytes(3).Select((x, k) => x << (8 * k)).Sum()); break; }
            case 0x29: case 0x2A: case 0x2B:
                {
                    int sc = r.B(); int n = r.B(); t = SqlType.DateTime;
                    if (n == 0) { v = null; break; }
                    int tl = sc <= 2 ? 3 : sc <= 4 ? 4 : 5; var tb = r.Bytes(tl); long ticks = 0; for (int k = tl - 1; k >= 0; k--) ticks = ticks << 8 | tb[k];
                    for (int k = sc; k < 7; k++) ticks *= 10;
                    var day = ty == 0x29 ? new DateTime(1900, 1, 1) : DateTime.MinValue.AddDays(r.Bytes(3).Select((x, k) => x << (8 * k)).Sum());
                    // The datetimeoffset offset is read and dropped, and time values are anchored
                    // at 1900-01-01, so both reach the query as plain datetime values. SQL Server
                    // keeps the offset and the time type.
                    if (ty == 0x2B) r.U16();
                    v = day.AddTicks(ticks); break;
                }
            case 0xE7: case 0xA7: case 0xEF: case 0xAF:
                {
                    int max = r.U16(); r.Bytes(5); bool uni = ty is 0xE7 or 0xEF;
                    t = new SqlType(uni ? "nvarchar" : "varchar", max == 0xFFFF ? -1 : uni ? max / 2 : max);
                    byte[] data; if (max == 0xFFFF) data = r.Plp(); else { int n = r.U16(); data = n == 0xFFFF ? null : r.Bytes(n); }
                    v = data == null ? null : uni ? Encoding.Unicode.GetString(data) : Encoding.Latin1.GetString(data);
                    break;
                }
            case 0xA5: case 0xAD:
                {
                    int max = r.U16(); t = new SqlType("varbinary", max == 0xFFFF ? -1 : max);
                    if (max == 0xFFFF) v = r.Plp(); else { int n = r.U16(); v = n == 0xFFFF ? null : r.Bytes(n); }
                    break;
                }
            case 0x63: case 0x23: case 0x22:
                {
                    r.I32(); if (ty != 0x22) r.Bytes(5);
                    int n = r.I32(); var data = n == -1 ? null : r.Bytes(n);
                    t = ty == 0x22 ? SqlType.VarBin : SqlType.NMax;
                    v = data == null ? null : ty == 0x22 ? data : ty == 0x63 ? Encoding.Unicode.GetString(data) : Encoding.Latin1.GetString(data);
                    break;
                }
            case 0x30: t = new SqlType("tinyint"); v = (long)r.B(); break;
            case 0x34: t = new SqlType("smallint"); v = (long)(short)r.U16(); break;
            case 0x38: t = SqlType.Int; v = (long)r.I32(); break;
            case 0x7F: t = SqlType.BigInt; v = r.I64(); break;
            case 0x32: t = SqlType.Bit; v = r.B() != 0 ? 1L : 0L; break;
            case 0x3E: t = SqlType.Float; v = BitConverter.ToDouble(r.Bytes(8)); break;
            case 0x1F: t = null; v = null; break;
            default: throw new SqlError(8016, $"The incoming tabular data stream (TDS) remote procedure call (RPC) protocol stream is incorrect. Parameter '{name}': data type 0x{ty:X2} is unknown.");
        }
        if (v is DateTime dt) v = dt.ToString(Conv.DateFmt, CultureInfo.InvariantCulture);
        return (name, t, v);
    }
}
