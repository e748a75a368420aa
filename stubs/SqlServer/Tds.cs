// Stands in for SQL Server (tests and development of this project): the TDS 7.4 protocol as
// System.Data.SqlClient speaks it (prelogin, login, SQL batches, RPC, transaction manager requests).
using System.Numerics;
using System.Net.Sockets;
using System.Text;

namespace SqlServer;

public sealed class Tds : IOut
{
    static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 }; // SQL_Latin1_General_CP1_CI_AS
    readonly TcpClient client; readonly NetworkStream ns;
    int packetSize = 4096;
    Session S;
    readonly MemoryStream buf = new(); readonly BinaryWriter w;
    bool inProc;
    static readonly bool Debug = Environment.GetEnvironmentVariable("SQLSTUB_DEBUG") == "1";

    public Tds(TcpClient c) { client = c; ns = c.GetStream(); w = new BinaryWriter(buf, Encoding.Unicode); }

    public void Serve()
    {
        try
        {
            while (true)
            {
                var (type, status, data) = Read();
                if (data == null) break;
                if (Debug) Console.Error.WriteLine($"<- type {type:X2} status {status:X2} len {data.Length}");
                buf.SetLength(0);
                switch (type)
                {
                    case 0x12: PreLogin(); break;
                    case 0x10: Login(data); break;
                    case 0x01: Request(status, () => S.RunBatch(Encoding.Unicode.GetString(data, Skip(data), data.Length - Skip(data)), null), false); break;
                    case 0x03: Rpc(data, status); break;
                    case 0x0E: Tm(data, status); break;
                    case 0x06: Done(0xFD, 0x20, 0, 0); break;
                    default: Error(new SqlErr(40000, $"TDS packet type {type} is not supported.")); Done(0xFD, 2, 0, 0); break;
                }
                if (buf.Length > 0) Send();
            }
        }
        catch (IOException) { }
        catch (Exception e) { Console.Error.WriteLine(e); }
        finally { S?.Dispose(); client.Dispose(); }
    }

    (byte, byte, byte[]) Read()
    {
        var msg = new MemoryStream(); var h = new byte[8]; byte type = 0, status = 0; bool first = true;
        while (true)
        {
            if (!Fill(h, 8)) return (0, 0, null);
            int len = (h[2] << 8) | h[3];
            var p = new byte[len - 8];
            if (!Fill(p, p.Length)) return (0, 0, null);
            if (first) { type = h[0]; status = h[1]; first = false; }
            msg.Write(p);
            if ((h[1] & 1) != 0) return (type, status, msg.ToArray());
        }
    }
    bool Fill(byte[] b, int n)
    {
        int got = 0;
        while (got < n) { int r = ns.Read(b, got, n - got); if (r <= 0) return false; got += r; }
        return true;
    }
    void Send()
    {
        var data = buf.ToArray(); int max = packetSize - 8, pos = 0; byte id = 1;
        do
        {
            int n = Math.Min(max, data.Length - pos); bool last = pos + n >= data.Length;
            var h = new byte[] { 0x04, (byte)(last ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 0, id++, 0 };
            ns.Write(h); ns.Write(data, pos, n); pos += n;
        } while (pos < data.Length);
        ns.Flush();
    }
    static int Skip(byte[] d) => d.Length >= 4 && BitConverter.ToInt32(d, 0) is int n && n >= 4 && n <= d.Length && n < 1000 ? n : 0;

    void PreLogin()
    {
        // VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS, terminator
        byte[][] opts = { new byte[] { 15, 0, 0x07, 0xD0, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[] { 0, 0, 0, 0 }, new byte[] { 0 } };
        int off = opts.Length * 5 + 1;
        for (int i = 0; i < opts.Length; i++) { w.Write((byte)i); w.Write((byte)(off >> 8)); w.Write((byte)off); w.Write((byte)0); w.Write((byte)opts[i].Length); off += opts[i].Length; }
        w.Write((byte)0xFF);
        foreach (var o in opts) w.Write(o);
    }

    void Login(byte[] d)
    {
        int ps = BitConverter.ToInt32(d, 8);
        int ib = BitConverter.ToUInt16(d, 68), cch = BitConverter.ToUInt16(d, 70);
        string db = cch > 0 ? Encoding.Unicode.GetString(d, ib, cch * 2) : "ERP";
        S = new Session { Out = this };
        EnvChange(1, db, "master");
        w.Write((byte)0xE3); w.Write((ushort)(1 + 1 + 5 + 1)); w.Write((byte)7); w.Write((byte)5); w.Write(Collation); w.Write((byte)0);
        var prog = "Microsoft SQL Server";
        w.Write((byte)0xAD); w.Write((ushort)(1 + 4 + 1 + prog.Length * 2 + 4)); w.Write((byte)1);
        w.Write(new byte[] { 0x74, 0, 0, 4 }); BVar(prog); w.Write(new byte[] { 15, 0, 0x07, 0xD0 });
        if (ps >= 512 && ps <= 32767) { EnvChange(4, ps.ToString(), packetSize.ToString()); }
        Done(0xFD, 0, 0, 0);
        Send(); buf.SetLength(0);
        if (ps >= 512 && ps <= 32767) packetSize = ps;
    }

    void EnvChange(byte type, string nv, string ov)
    {
        w.Write((byte)0xE3); w.Write((ushort)(1 + 1 + nv.Length * 2 + 1 + ov.Length * 2)); w.Write(type); BVar(nv); BVar(ov);
    }
    void BVar(string s) { w.Write((byte)s.Length); w.Write(Encoding.Unicode.GetBytes(s)); }
    void USVar(string s) { w.Write((ushort)s.Length); w.Write(Encoding.Unicode.GetBytes(s)); }

    void Done(byte token, ushort status, ushort cmd, long count)
    {
        w.Write(token); w.Write(status); w.Write(cmd); w.Write(count);
    }

    void Error(SqlErr e)
    {
        string msg = e.Message.Length > 2000 ? e.Message[..2000] : e.Message, server = "ERP";
        w.Write((byte)0xAA); w.Write((ushort)(4 + 1 + 1 + 2 + msg.Length * 2 + 1 + server.Length * 2 + 1 + 4));
        w.Write(e.Number); w.Write((byte)1); w.Write(e.Class); USVar(msg); BVar(server); BVar(""); w.Write(1);
    }

    /// <summary>Runs one request; errors become ERROR tokens and end the batch as SQL Server does.</summary>
    bool failed;
    public void Error(SqlErr e, ushort cmd) { Error(e); failed = true; Done(inProc ? (byte)0xFF : (byte)0xFD, 0x03, cmd, 0); }

    void Request(byte status, Func<long?> run, bool proc, Action outputs = null)
    {
        failed = false;
        if ((status & 0x18) != 0) { S.Reset(); w.Write((byte)0xE3); w.Write((ushort)3); w.Write((byte)18); w.Write((byte)0); w.Write((byte)0); }
        inProc = proc;
        try
        {
            long? ret = run();
            if (proc) { w.Write((byte)0x79); w.Write((int)(ret ?? 0)); outputs?.Invoke(); Done(0xFE, (ushort)(failed ? 2 : 0), 0xE0, 0); }
            else Done(0xFD, (ushort)(failed ? 2 : 0), 0, 0);
        }
        catch (Exception ex)
        {
            var e = ex as SqlErr ?? new SqlErr(50000, "SQL Server stand-in: " + ex.Message);
            if (ex is not SqlErr) Console.Error.WriteLine(ex);
            Error(e);
            Done(proc ? (byte)0xFE : (byte)0xFD, 2, 0, 0);
        }
    }
    void Request(byte status, Action run, bool proc) => Request(status, () => { run(); return null; }, proc);

    public void Done(ushort cmd, long count) => Done(inProc ? (byte)0xFF : (byte)0xFD, 0x11, cmd, count);

    public void Tran(byte type, long oldId, long newId)
    {
        w.Write((byte)0xE3); w.Write((ushort)(1 + 1 + (newId != 0 ? 8 : 0) + 1 + (oldId != 0 ? 8 : 0))); w.Write(type);
        w.Write((byte)(newId != 0 ? 8 : 0)); if (newId != 0) w.Write(newId);
        w.Write((byte)(oldId != 0 ? 8 : 0)); if (oldId != 0) w.Write(oldId);
    }

    // ---- transaction manager ------------------------------------------------------------------
    void Tm(byte[] d, byte status)
    {
        int p = Skip(d); ushort req = BitConverter.ToUInt16(d, p); p += 2;
        Request(status, () =>
        {
            switch (req)
            {
                case 5: { p++; S.Begin(BName(d, ref p)); break; }                   // begin: isolation level, name
                case 7: S.Commit(); break;
                case 8: { string n = p < d.Length ? BName(d, ref p) : ""; S.Rollback(n); break; }
                case 9: break;                                                        // save point
                default: throw new SqlErr(40000, $"Transaction request {req} is not supported.");
            }
        }, false);
    }
    static string BName(byte[] d, ref int p)
    {
        if (p >= d.Length) return "";
        int n = d[p++]; var s = Encoding.Unicode.GetString(d, p, n); p += n; return s;   // SqlClient sends the length in bytes
    }

    // ---- RPC ------------------------------------------------------------------------------------
    void Rpc(byte[] d, byte status)
    {
        int p = Skip(d);
        ushort nl = BitConverter.ToUInt16(d, p); p += 2;
        string proc = null; int procId = 0;
        if (nl == 0xFFFF) { procId = BitConverter.ToUInt16(d, p); p += 2; }
        else { proc = Encoding.Unicode.GetString(d, p, nl * 2); p += nl * 2; }
        p += 2; // option flags
        var ps = new List<(string name, V v)>(); var byRef = new List<int>(); var missing = new List<string>();
        Exception bad = null;
        try
        {
            while (p < d.Length && d[p] != 0xFF && d[p] != 0x80)
            {
                int n = d[p++]; string name = Encoding.Unicode.GetString(d, p, n * 2); p += n * 2;
                if ((d[p] & 2) != 0) missing.Add(name);
                if ((d[p++] & 1) != 0) byRef.Add(ps.Count);
                ps.Add((name, ReadValue(d, ref p)));
            }
        }
        catch (Exception e) { bad = e; }
        if (procId == 10 || proc != null && proc.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase))
        {
            var vars = new Dictionary<string, Var>(StringComparer.OrdinalIgnoreCase);
            Request(status, () =>
            {
                if (bad != null) throw bad;
                if (missing.Count > 0) throw new SqlErr(8178, $"The parameterized query '({ps[1].v.O}){ps[0].v.O}' expects the parameter '{missing[0]}', which was not supplied.");
                foreach (var x in ps.Skip(2)) vars[x.name] = new Var { T = x.v.T, V = x.v.O };
                S.RunBatch((string)ps[0].v.O, vars);
                return 0;
            }, true, () =>
            {
                foreach (int i in byRef)   // output parameters (RETURNVALUE)
                {
                    var (name, v) = ps[i];
                    w.Write((byte)0xAC); w.Write((ushort)i); BVar(name); w.Write((byte)1); w.Write(0); w.Write((ushort)1);
                    WriteType(v.T); WriteValue(v.T, vars.TryGetValue(name, out var x) ? x.V : null);
                }
            });
        }
        else
            Request(status, () =>
            {
                if (bad != null) throw bad;
                if (proc == null) throw new SqlErr(40000, $"RPC {procId} is not supported.");
                var name = proc.Split('.')[^1].Trim('[', ']');
                S.Cache.Clear();
                return new Exec(S, null).CallProc(name, ps.Select(x => (x.name == "" ? null : x.name, x.v)).ToList());
            }, true);
    }

    static V ReadValue(byte[] d, ref int p)
    {
        byte t = d[p++];
        int Fixed(byte ty) => ty switch { 0x30 or 0x32 => 1, 0x34 => 2, 0x38 or 0x3A or 0x3B or 0x7A => 4, 0x3C or 0x3D or 0x3E or 0x7F => 8, _ => -1 };
        int len; byte[] v; int q = p;
        switch (t)
        {
            case 0x30: case 0x32: case 0x34: case 0x38: case 0x3A: case 0x3B: case 0x3C: case 0x3D: case 0x3E: case 0x7A: case 0x7F:
                len = Fixed(t); v = d[p..(p + len)]; p += len; return Num(t, v);
            case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F:
                {
                    int max = d[p++]; len = d[p++]; v = d[p..(p + len)]; p += len;
                    byte ft = t switch { 0x26 => max switch { 1 => 0x30, 2 => 0x34, 4 => 0x38, _ => 0x7F }, 0x68 => 0x32, 0x6D => max == 4 ? (byte)0x3B : (byte)0x3E, 0x6E => max == 4 ? (byte)0x7A : (byte)0x3C, _ => max == 4 ? (byte)0x3A : (byte)0x3D };
                    return len == 0 ? new V(null, Num(ft, new byte[Fixed(ft)]).T) : Num(ft, v);
                }
            case 0x6A: case 0x6C:
                {
                    p++; int prec = d[p++], sc = d[p++]; len = d[p++]; var st = ST.Dec(prec, sc);
                    if (len == 0) return new V(null, st);
                    bool pos = d[p] == 1; var mag = new BigInteger(d[(p + 1)..(p + len)], true); p += len;
                    decimal m = (decimal)mag; for (int i = 0; i < sc; i++) m /= 10;
                    return new V(pos ? m : -m, st);
                }
            case 0xE7: case 0xEF: case 0xA7: case 0xAF: case 0xA5: case 0xAD:
                {
                    int max = BitConverter.ToUInt16(d, p); p += 2;
                    bool text = t is 0xE7 or 0xEF or 0xA7 or 0xAF, uni = t is 0xE7 or 0xEF;
                    if (text) p += 5;
                    ST st = new(t switch { 0xE7 => K.NVarChar, 0xEF => K.NChar, 0xA7 => K.VarChar, 0xAF => K.Char, 0xA5 => K.VarBinary, _ => K.Binary }, max == 0xFFFF ? -1 : uni ? max / 2 : max);
                    byte[] data;
                    if (max == 0xFFFF)
                    {
                        ulong total = BitConverter.ToUInt64(d, p); p += 8;
                        if (total == ulong.MaxValue) return new V(null, st);
                        var ms = new MemoryStream();
                        while (true) { int cl = BitConverter.ToInt32(d, p); p += 4; if (cl == 0) break; ms.Write(d, p, cl); p += cl; }
                        data = ms.ToArray();
                    }
                    else
                    {
                        len = BitConverter.ToUInt16(d, p); p += 2;
                        if (len == 0xFFFF) return new V(null, st);
                        data = d[p..(p + len)]; p += len;
                    }
                    return new V(!text ? data : uni ? Encoding.Unicode.GetString(data) : Conv.Ansi.GetString(data), st);
                }
            case 0x22: case 0x23: case 0x63:
                {
                    p += 4; if (t != 0x22) p += 5;
                    ST st = t == 0x22 ? ST.Image : new ST(t == 0x23 ? K.Text : K.NText, -1);
                    len = BitConverter.ToInt32(d, p); p += 4;
                    if (len < 0) return new V(null, st);
                    var data = d[p..(p + len)]; p += len;
                    return new V(t == 0x22 ? data : t == 0x63 ? Encoding.Unicode.GetString(data) : Conv.Ansi.GetString(data), st);
                }
            case 0x28: case 0x2A:
                {
                    int scale = t == 0x2A ? d[p++] : 0; len = d[p++];
                    if (len == 0) return new V(null, ST.DateTime);
                    int tl = len - 3; long ticks = 0;
                    for (int i = tl - 1; i >= 0; i--) ticks = ticks * 256 + d[p + i];
                    int days = d[p + tl] | d[p + tl + 1] << 8 | d[p + tl + 2] << 16; p += len;
                    var dt = new DateTime(1, 1, 1).AddDays(days);
                    if (tl > 0) { for (int i = scale; i < 7; i++) ticks *= 10; dt = dt.AddTicks(ticks); }
                    return new V(Conv.Round300(dt), ST.DateTime);
                }
            default: throw new SqlErr(40000, $"Parameter type 0x{t:X2} is not supported by the SQL Server stand-in.");
        }
    }

    static V Num(byte t, byte[] v) => t switch
    {
        0x30 => new V((long)v[0], ST.TinyInt), 0x32 => new V(v[0] != 0 ? 1L : 0L, ST.Bit), 0x34 => new V((long)BitConverter.ToInt16(v), ST.SmallInt),
        0x38 => new V((long)BitConverter.ToInt32(v), ST.Int), 0x7F => new V(BitConverter.ToInt64(v), ST.BigInt),
        0x3B => new V((double)BitConverter.ToSingle(v), ST.Float), 0x3E => new V(BitConverter.ToDouble(v), ST.Float),
        0x7A => new V(BitConverter.ToInt32(v) / 10000m, ST.Money),
        0x3C => new V(((long)BitConverter.ToInt32(v, 0) << 32 | BitConverter.ToUInt32(v, 4)) / 10000m, ST.Money),
        0x3A => new V(Conv.Epoch.AddDays(BitConverter.ToUInt16(v, 0)).AddMinutes(BitConverter.ToUInt16(v, 2)), ST.DateTime),
        _ => new V(Conv.Epoch.AddDays(BitConverter.ToInt32(v, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(v, 4) / 0.3)), ST.DateTime)
    };

    // ---- results --------------------------------------------------------------------------------
    public void Result(Result r)
    {
        w.Write((byte)0x81); w.Write((ushort)r.Types.Length);
        for (int i = 0; i < r.Types.Length; i++)
        {
            w.Write(0); w.Write((ushort)1); WriteType(r.Types[i] ?? ST.Int);
            BVar(r.Names[i].Length > 128 ? r.Names[i][..128] : r.Names[i]);
        }
        foreach (var row in r.Rows)
        {
            w.Write((byte)0xD1);
            for (int i = 0; i < row.Length; i++) WriteValue(r.Types[i] ?? ST.Int, row[i]);
        }
    }

    static int DecLen(int p) => p <= 9 ? 5 : p <= 19 ? 9 : p <= 28 ? 13 : 17;
    static bool Max(ST t, int limit) => t.Len < 0 || t.Len > limit;

    void WriteType(ST t)
    {
        switch (t.K)
        {
            case K.Bit: w.Write((byte)0x68); w.Write((byte)1); break;
            case K.TinyInt: w.Write((byte)0x26); w.Write((byte)1); break;
            case K.SmallInt: w.Write((byte)0x26); w.Write((byte)2); break;
            case K.Int: w.Write((byte)0x26); w.Write((byte)4); break;
            case K.BigInt: w.Write((byte)0x26); w.Write((byte)8); break;
            case K.Decimal: w.Write((byte)0x6C); w.Write((byte)DecLen(t.P)); w.Write((byte)t.P); w.Write((byte)t.S); break;
            case K.Money: w.Write((byte)0x6E); w.Write((byte)8); break;
            case K.Float: w.Write((byte)0x6D); w.Write((byte)8); break;
            case K.DateTime: w.Write((byte)0x6F); w.Write((byte)8); break;
            case K.Char: case K.NChar:
                if (!Max(t, 4000)) { w.Write((byte)0xEF); w.Write((ushort)(Math.Max(1, t.Len) * 2)); w.Write(Collation); break; }
                goto case K.NVarChar;
            case K.VarChar: case K.NVarChar: case K.Text: case K.NText:
                w.Write((byte)0xE7); w.Write(Max(t, 4000) ? (ushort)0xFFFF : (ushort)(Math.Max(1, t.Len) * 2)); w.Write(Collation); break;
            default:
                w.Write((byte)0xA5); w.Write(Max(t, 8000) ? (ushort)0xFFFF : (ushort)Math.Max(1, t.Len)); break;
        }
    }

    void WriteValue(ST t, object o)
    {
        switch (t.K)
        {
            case K.Bit: case K.TinyInt: case K.SmallInt: case K.Int: case K.BigInt:
                {
                    if (o == null) { w.Write((byte)0); return; }
                    long l = Convert.ToInt64(o);
                    switch (t.K)
                    {
                        case K.Bit: w.Write((byte)1); w.Write((byte)(l != 0 ? 1 : 0)); break;
                        case K.TinyInt: w.Write((byte)1); w.Write((byte)l); break;
                        case K.SmallInt: w.Write((byte)2); w.Write((short)l); break;
                        case K.Int: w.Write((byte)4); w.Write((int)l); break;
                        default: w.Write((byte)8); w.Write(l); break;
                    }
                    return;
                }
            case K.Decimal:
                {
                    if (o == null) { w.Write((byte)0); return; }
                    decimal d = Conv.Rescale(Convert.ToDecimal(o), t.S);
                    var bits = decimal.GetBits(d); int sc = (bits[3] >> 16) & 0xFF;
                    var mag = new BigInteger((uint)bits[0]) | new BigInteger((uint)bits[1]) << 32 | new BigInteger((uint)bits[2]) << 64;
                    if (sc < t.S) mag *= BigInteger.Pow(10, t.S - sc); else if (sc > t.S) mag /= BigInteger.Pow(10, sc - t.S);
                    int len = DecLen(t.P); var mb = mag.ToByteArray(true, false); var outb = new byte[len - 1];
                    Array.Copy(mb, outb, Math.Min(mb.Length, outb.Length));
                    w.Write((byte)len); w.Write((byte)(d < 0 ? 0 : 1)); w.Write(outb);
                    return;
                }
            case K.Money:
                {
                    if (o == null) { w.Write((byte)0); return; }
                    long m = (long)Math.Round(Convert.ToDecimal(o) * 10000m, MidpointRounding.AwayFromZero);
                    w.Write((byte)8); w.Write((int)(m >> 32)); w.Write((uint)m);
                    return;
                }
            case K.Float:
                if (o == null) { w.Write((byte)0); return; }
                w.Write((byte)8); w.Write(Convert.ToDouble(o)); return;
            case K.DateTime:
                {
                    if (o == null) { w.Write((byte)0); return; }
                    var dt = (DateTime)o;
                    w.Write((byte)8); w.Write((int)(dt.Date - Conv.Epoch).TotalDays); w.Write((uint)Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3));
                    return;
                }
            case K.Char: case K.NChar: case K.VarChar: case K.NVarChar: case K.Text: case K.NText:
                Var(o == null ? null : Encoding.Unicode.GetBytes(o as string ?? Convert.ToString(o, Conv.Inv)), Max(t, 4000));
                return;
            default:
                Var(o as byte[], Max(t, 8000));
                return;
        }
    }
    void Var(byte[] b, bool plp)
    {
        if (!plp) { if (b == null) w.Write((ushort)0xFFFF); else { w.Write((ushort)b.Length); w.Write(b); } return; }
        if (b == null) { w.Write(ulong.MaxValue); return; }
        w.Write((ulong)b.Length);
        if (b.Length > 0) { w.Write(b.Length); w.Write(b); }
        w.Write(0);
    }
}
