// Stand-in for SQL Server. Microsoft's SQL Server cannot be had here, so this program answers the
// product's System.Data.SqlClient (Mono's managed TDS client) in its place: it listens on 127.0.0.1,
// speaks TDS 7.4 as that client sends it (PRELOGIN without encryption, LOGIN7 with a SQL Server login,
// SQL batches, RPC sp_executesql / sp_reset_connection, attention, transactions, MARS over SMP, the
// SqlBulkCopy sequence and the browse-mode key metadata of SqlDataAdapter.FillSchema / SqlCommandBuilder),
// keeps each database in a SQLite file of the data folder and translates the T-SQL the product sends.
// Usage: SqlServer <port> <user> <password> <data folder>
using System.Data;
using System.Globalization;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

/// <summary>
/// Unlike SQL Server, which runs sessions side by side, every request of every client is handled
/// under the one Server.Gate lock. Each database is a single SqliteConnection shared by all
/// clients, so a transaction begun by one client also covers any statement another client runs on
/// that database meanwhile. Each client gets its own thread, which reassembles TDS packets, bare or
/// inside MARS SMP frames, into messages and writes back the tokens built by W. T-SQL is lexed,
/// split into statements and rewritten as text for SQLite, so only the statements, functions, types
/// and views that the code matches are supported.
/// </summary>
class SqlErr : Exception
{
    public int Num; public byte Cls;
    public SqlErr(int num, string msg, byte cls = 16) : base(msg) { Num = num; Cls = cls; }
}

static class Server
{
    public static string User, Pass, Dir;
    public static readonly object Gate = new();
    static readonly Dictionary<string, SqliteConnection> open = new(StringComparer.OrdinalIgnoreCase);

    static void Main(string[] a)
    {
        if (a.Length < 4) { Console.Error.WriteLine("usage: SqlServer <port> <user> <password> <data folder>"); Environment.Exit(2); }
        User = a[1]; Pass = a[2]; Dir = Path.GetFullPath(a[3]);
        Directory.CreateDirectory(Dir);
        if (Find("master") == null) Create("master");
        var l = new TcpListener(IPAddress.Loopback, int.Parse(a[0]));
        l.Start();
        Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{a[0]}, databases in {Dir}");
        while (true)
        {
            var c = l.AcceptTcpClient();
            new Thread(() => new Conn(c).Run()) { IsBackground = true }.Start();
        }
    }

    public static IEnumerable<string> Names() => Directory.GetFiles(Dir, "*.db").Select(Path.GetFileNameWithoutExtension).OrderBy(n => n != "master");
    public static string Find(string n) => Names().FirstOrDefault(x => string.Equals(x, n, StringComparison.OrdinalIgnoreCase));
    static string FileOf(string n) => Path.Combine(Dir, n + ".db");

    public static SqliteConnection Get(string n)
    {
        var f = Find(n) ?? throw new SqlErr(911, $"Database '{n}' does not exist. Make sure that the name is entered correctly.");
        if (!open.TryGetValue(f, out var c))
        {
            c = new SqliteConnection($"Data Source={FileOf(f)};Pooling=False");
            c.Open();
            open[f] = c;
        }
        return c;
    }

    public static void Create(string n)
    {
        if (Find(n) != null) throw new SqlErr(1801, $"Database '{n}' already exists. Choose a different database name.");
        File.WriteAllBytes(FileOf(n), Array.Empty<byte>());
    }

    public static void Drop(string n)
    {
        var f = Find(n) ?? throw new SqlErr(3701, $"Cannot drop the database '{n}', because it does not exist or you do not have permission.");
        if (open.Remove(f, out var c)) c.Dispose();
        File.Delete(FileOf(f));
    }
}

// Little-endian writer for TDS tokens.
class W
{
    public MemoryStream M = new();
    public static readonly byte[] Coll = { 0x09, 0x04, 0xD0, 0x00, 0x34 }; // SQL_Latin1_General_CP1_CI_AS
    public W B(int v) { M.WriteByte((byte)v); return this; }
    public W L(int n, int on) => on == 1 ? B(n) : this;
    public W U16(int v) { B(v); return B(v >> 8); }
    public W I32(int v) { U16(v); return U16(v >> 16); }
    public W I64(long v) { I32((int)v); return I32((int)(v >> 32)); }
    public W Raw(byte[] b) { M.Write(b); return this; }
    public W BStr(string s) { B(s.Length); return Raw(Encoding.Unicode.GetBytes(s)); }
    public W UsStr(string s) { U16(s.Length); return Raw(Encoding.Unicode.GetBytes(s)); }
    public byte[] Arr => M.ToArray();
    public W Tok(int token, W body) { B(token).U16((int)body.M.Length); return Raw(body.Arr); }
    public void Done(int token, int status, long count, int cmd = 0) => B(token).U16(status).U16(cmd).I64(count);
    public void EnvStr(int type, string nv, string ov) => Tok(0xE3, new W().B(type).BStr(nv).BStr(ov));
    public void EnvBytes(int type, byte[] nv, byte[] ov) => Tok(0xE3, new W().B(type).B(nv.Length).Raw(nv).B(ov.Length).Raw(ov));
    public void Err(int num, string msg, byte cls = 16) =>
        Tok(0xAA, new W().I32(num).B(1).B(cls).UsStr(msg).BStr("SECURITY").BStr("").I32(1));
}

// Little-endian reader over one TDS message.
class R
{
    public byte[] D; public int P;
    public R(byte[] d, int p = 0) { D = d; P = p; }
    public bool More => P < D.Length;
    public byte U8() => D[P++];
    public int U16() { P += 2; return BitConverter.ToUInt16(D, P - 2); }
    public int I32() { P += 4; return BitConverter.ToInt32(D, P - 4); }
    public long I64() { P += 8; return BitConverter.ToInt64(D, P - 8); }
    public byte[] Bytes(int n) { P += n; return D[(P - n)..P]; }
    public string Str(int chars) { P += chars * 2; return Encoding.Unicode.GetString(D, P - chars * 2, chars * 2); }
}

// Column of a result: TDS type 0xE7 nvarchar (Len bytes, 0xFFFF = max), 0x26 int/bigint (Len 4/8),
// 0x68 bit, 0x6D float, 0x6F datetime, 0xA5 varbinary.
class Col
{
    public string Name, Table, Base; public byte T; public int Len; public bool Null = true, Ident, Key, Expr;
    public bool Plp => T == 0xE7 && Len == 0xFFFF;
    public Col(string name, byte t, int len) { Name = name; T = t; Len = len; }
}

record struct Tok(char K, string S)
{
    public bool W(string s) => K == 'w' && S.Equals(s, StringComparison.OrdinalIgnoreCase);
    public bool O(string s) => K == 'o' && S == s;
}

class Sess { public bool Smp; public ushort Id; public uint RecvSeq, SendSeq; public MemoryStream Buf = new(); public byte Type, Status, PacketId; }

class Conn
{
    static long txCounter;
    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
    readonly TcpClient tc; readonly Stream ns;
    string Db = "master", LoginDb = "master";
    int PacketSize = 4096;
    bool FmtOnly, Browse, closing, marsAsked;
    long Tx; string TxDb;
    string BulkTable;
    readonly Dictionary<ushort, Sess> smp = new();
    readonly Sess raw = new();

    public Conn(TcpClient c) { tc = c; tc.NoDelay = true; ns = c.GetStream(); }

    bool Fill(byte[] b, int off, int n)
    {
        while (n > 0) { int k = ns.Read(b, off, n); if (k <= 0) return false; off += k; n -= k; }
        return true;
    }

    public void Run()
    {
        try
        {
            var h = new byte[16];
            while (!closing && Fill(h, 0, 1))
            {
                if (h[0] == 0x53)
                {   // SMP (MARS) header: SMID, flags, SID, length, sequence, window
                    if (!Fill(h, 1, 15)) break;
                    int flags = h[1]; ushort sid = BitConverter.ToUInt16(h, 2);
                    uint len = BitConverter.ToUInt32(h, 4), seq = BitConverter.ToUInt32(h, 8);
                    if (flags == 1) { smp[sid] = new Sess { Smp = true, Id = sid, RecvSeq = seq }; continue; }
                    if (flags == 4) { smp.Remove(sid); continue; }
                    if (flags != 8) continue; // ACK
                    var body = new byte[len - 16];
                    if (!Fill(body, 0, body.Length)) break;
                    var s = smp[sid];
                    s.RecvSeq = seq;
                    Write(s, null, 2);
                    OnPacket(s, body);
                }
                else
                {
                    if (!Fill(h, 1, 7)) break;
                    int len = h[2] << 8 | h[3];
                    var pk = new byte[len];
                    Array.Copy(h, pk, 8);
                    if (!Fill(pk, 8, len - 8)) break;
                    OnPacket(raw, pk);
                }
            }
        }
        catch (IOException) { }
        catch (ObjectDisposedException) { }
        catch (Exception e) { Console.Error.WriteLine(e); }
        finally
        {
            lock (Server.Gate) if (Tx != 0) try { Run1(Server.Get(TxDb), "ROLLBACK"); } catch { } finally { Monitor.PulseAll(Server.Gate); }
            tc.Close();
        }
    }

    void OnPacket(Sess s, byte[] pk)
    {
        if (s.Buf.Length == 0) { s.Type = pk[0]; s.Status = pk[1]; }
        s.Buf.Write(pk, 8, pk.Length - 8);
        if ((pk[1] & 1) == 0) return;
        var d = s.Buf.ToArray();
        s.Buf.SetLength(0);
        var w = new W();
        lock (Server.Gate) Handle(w, s.Type, s.Status, d);
        Write(s, w.Arr, 8);
    }

    // Sends one message as TDS packets of the agreed size, each in an SMP DATA packet on a MARS session;
    // flags 2 sends a bare SMP ACK that opens the client's send window.
    void Write(Sess s, byte[] msg, int flags)
    {
        var o = new MemoryStream();
        if (flags == 2) { Smp(o, s, 2, 0); ns.Write(o.ToArray()); return; }
        int chunk = PacketSize - 8, pos = 0;
        do
        {
            int n = Math.Min(chunk, msg.Length - pos);
            bool last = pos + n >= msg.Length;
            if (s.Smp) Smp(o, s, 8, n + 8);
            o.Write(new byte[] { 4, (byte)(last ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 0x34, s.PacketId++, 0 });
            o.Write(msg, pos, n);
            pos += n;
        } while (pos < msg.Length);
        ns.Write(o.ToArray());
        ns.Flush();
    }

    static void Smp(MemoryStream o, Sess s, int flags, int len)
    {
        var w = new W().B(0x53).B(flags).U16(s.Id).I32(16 + len).I32((int)(flags == 8 ? s.SendSeq++ : s.SendSeq)).I32((int)(s.RecvSeq + 5));
        o.Write(w.Arr);
    }

    void Handle(W w, byte type, byte status, byte[] d)
    {
        if ((status & 0x08) != 0) Reset();
        switch (type)
        {
            case 0x12: PreLogin(w, d); return;
            case 0x10: Login(w, d); return;
            // SQL Server cancels the running request on an attention; here a request always runs
            // to completion before the next packet is read, so an attention only gets a DONE with
            // the attention bit set.
            case 0x06: w.Done(0xFD, 0x20, 0); return;
        }
        try
        {
            switch (type)
            {
                case 0x01: Batch(w, Encoding.Unicode.GetString(d, BitConverter.ToInt32(d, 0), d.Length - BitConverter.ToInt32(d, 0)), null, false); break;
                case 0x03: Rpc(w, new R(d, BitConverter.ToInt32(d, 0))); break;
                case 0x0E: TransMgr(w, new R(d, BitConverter.ToInt32(d, 0))); break;
                case 0x07: BulkLoad(w, new R(d)); break;
                default: throw new SqlErr(4002, "The incoming tabular data stream (TDS) protocol stream is incorrect.");
            }
        }
        catch (SqlErr e)
        {
            w.Err(e.Num, e.Message, e.Cls);
            w.Done(type == 0x03 ? 0xFE : 0xFD, 2, 0);
        }
    }

    // RESETCONNECTION and sp_reset_connection: back to the login's database and settings.
    void Reset() { Db = Server.Find(LoginDb) ?? LoginDb; FmtOnly = Browse = false; }

    void PreLogin(W w, byte[] d)
    {
        for (int i = 0; d[i] != 0xFF; i += 5)
            if (d[i] == 4) marsAsked = d[d[i + 1] << 8 | d[i + 2]] == 1;
        // options VERSION, ENCRYPTION (2 = not supported), INSTOPT, MARS; offsets are big-endian
        byte[] opts = { 0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, 0xFF };
        w.Raw(opts).Raw(new byte[] { 13, 0, 0x10, 0, 0, 0 }).B(2).B(0).B(marsAsked ? 1 : 0);
    }

    void Login(W w, byte[] d)
    {
        string S(int o) => Encoding.Unicode.GetString(d, BitConverter.ToUInt16(d, o), BitConverter.ToUInt16(d, o + 2) * 2);
        PacketSize = Math.Clamp(BitConverter.ToInt32(d, 8), 512, 32767);
        var pw = d.Skip(BitConverter.ToUInt16(d, 44)).Take(BitConverter.ToUInt16(d, 46) * 2)
                  .Select(b => { b ^= 0xA5; return (byte)(b << 4 | b >> 4); }).ToArray();
        string user = S(40), db = S(68);
        if (db == "") db = "master";
        var found = Server.Find(db);
        bool known = string.Equals(user, Server.User, StringComparison.OrdinalIgnoreCase) && Encoding.Unicode.GetString(pw) == Server.Pass;
        if (!known || found == null)
        {
            if (known)
                w.Err(4060, $"Cannot open database \"{db}\" requested by the login. The login failed.", 11);
            w.Err(18456, $"Login failed for user '{user}'.", 14);
            w.Done(0xFD, 2, 0);
            closing = true;
            return;
        }
        Db = LoginDb = found;
        w.EnvStr(1, found, "master");
        w.EnvBytes(7, W.Coll, Array.Empty<byte>());
        w.Tok(0xAD, new W().B(1).Raw(new byte[] { 0x74, 0, 0, 4 }).BStr("Microsoft SQL Server").Raw(new byte[] { 13, 0, 0x10, 0 }));
        w.EnvStr(4, PacketSize.ToString(Inv), "4096");
        w.Done(0xFD, 0, 0);
    }

    // ---- RPC: sp_executesql with its parameters, sp_reset_connection ----
    void Rpc(W w, R r)
    {
        while (r.More)
        {
            int nl = r.U16();
            string proc = nl == 0xFFFF ? (r.U16() == 10 ? "sp_executesql" : "?") : r.Str(nl);
            r.U16();
            var ps = new List<(string name, object val)>();
            while (r.More && r.D[r.P] != 0xFF && r.D[r.P] != 0x80)
            {
                string name = r.Str(r.U8());
                r.U8();
                ps.Add((name, ReadVal(r, ReadType(r))));
            }
            if (r.More) r.P++;
            if (proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
            {
                var prm = ps.Skip(2).ToDictionary(p => p.name, p => p.val, StringComparer.OrdinalIgnoreCase);
                string db = Db;
                try { Batch(w, (string)ps[0].val, prm, true); } finally { Db = db; }
            }
            else if (proc.Equals("sp_reset_connection", StringComparison.OrdinalIgnoreCase)) Reset();
            else throw new SqlErr(2812, $"Could not find stored procedure '{proc}'.");
            // The return status is always 0, and no output parameter values are sent back, whereas
            // SQL Server returns the values of output parameters.
            w.B(0x79).I32(0);
            w.Done(0xFE, r.More ? 1 : 0, 0);
        }
    }

    static (byte t, int len) ReadType(R r)
    {
        byte t = r.U8();
        switch (t)
        {
            case 0x26: case 0x68: case 0x6D: case 0x6F: return (t, r.U8());
            case 0xE7: int len = r.U16(); r.P += 5; return (t, len);
            // Only int-family, bit, float, datetime and nvarchar parameters are accepted. Any
            // other TDS type, such as decimal, money or varbinary, fails with 8009, while SQL
            // Server takes them.
            default: throw new SqlErr(8009, $"The incoming TDS stream has a parameter of unsupported data type 0x{t:X2}.");
        }
    }

    static object ReadVal(R r, (byte t, int len) ti)
    {
        if (ti.t == 0xE7)
        {
            if (ti.len != 0xFFFF) { int n = r.U16(); return n == 0xFFFF ? null : r.Str(n / 2); }
            if (r.I64() == -1) return null;
            var sb = new StringBuilder();
            for (int n; (n = r.I32()) != 0;) sb.Append(r.Str(n / 2));
            return sb.ToString();
        }
        int k = r.U8();
        if (k == 0) return null;
        switch (ti.t)
        {
            case 0x26: return k == 1 ? r.U8() : k == 2 ? (short)r.U16() : k == 4 ? r.I32() : (object)r.I64();
            case 0x68: return r.U8() != 0;
            case 0x6D: return k == 4 ? BitConverter.ToSingle(r.Bytes(4)) : BitConverter.ToDouble(r.Bytes(8));
            default:
                if (k == 4) { int days = r.U16(); return new DateTime(1900, 1, 1).AddDays(days).AddMinutes(r.U16()); }
                int dd = r.I32(); uint ticks = (uint)r.I32();
                return new DateTime(1900, 1, 1).AddDays(dd).AddTicks((long)Math.Round(ticks * (TimeSpan.TicksPerSecond / 300.0)));
        }
    }

    // ---- transactions (TM requests) ----
    void TransMgr(W w, R r)
    {
        int req = r.U16();
        if (req == 5)
        {
            if (Tx != 0) throw new SqlErr(3902, "Nested transactions are not supported.");
            // another connection's transaction on this database: wait for its end, as SQL Server's locks make it wait
            var con = Server.Get(Db);
            while (SQLitePCL.raw.sqlite3_get_autocommit(con.Handle) == 0 && Monitor.Wait(Server.Gate, 30000)) { }
            Run1(con, "BEGIN");
            Tx = Interlocked.Increment(ref txCounter); TxDb = Db;
            w.EnvBytes(8, BitConverter.GetBytes(Tx), Array.Empty<byte>());
        }
        else if (req == 7 || req == 8)
        {
            if (Tx == 0) throw new SqlErr(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.");
            var old = BitConverter.GetBytes(Tx); Tx = 0;
            try { Run1(Server.Get(TxDb), req == 7 ? "COMMIT" : "ROLLBACK"); }
            finally { w.EnvBytes(req == 7 ? 9 : 10, Array.Empty<byte>(), old); Monitor.PulseAll(Server.Gate); }
        }
        else throw new SqlErr(4002, $"Transaction manager request {req} is not supported.");
        w.Done(0xFD, 0, 0);
    }

    static void Run1(SqliteConnection c, string sql) { using var cmd = c.CreateCommand(); cmd.CommandText = sql; cmd.ExecuteNonQuery(); }

    // ---- bulk load: the BULKLOAD message after "insert bulk" ----
    void BulkLoad(W w, R r)
    {
        var table = BulkTable ?? throw new SqlErr(4804, "The bulk load has no preceding INSERT BULK statement.");
        BulkTable = null;
        if (r.U8() != 0x81) throw new SqlErr(4002, "The incoming tabular data stream (TDS) protocol stream is incorrect.");
        int n = r.U16();
        var cols = new List<(string name, (byte, int) ti)>();
        for (int i = 0; i < n; i++) { r.I32(); r.U16(); var ti = ReadType(r); cols.Add((r.Str(r.U8()), ti)); }
        var con = Server.Get(Db);
        bool own = SQLitePCL.raw.sqlite3_get_autocommit(con.Handle) != 0;
        if (own) Run1(con, "BEGIN");
        long count = 0;
        try
        {
            using var cmd = con.CreateCommand();
            cmd.CommandText = $"INSERT INTO {Q(table)} ({string.Join(",", cols.Select(c => Q(c.name)))}) VALUES ({string.Join(",", cols.Select((c, i) => "@p" + i))})";
            for (int i = 0; i < n; i++) cmd.Parameters.Add(new SqliteParameter("@p" + i, null));
            while (r.More && r.U8() == 0xD1)
            {
                for (int i = 0; i < n; i++) cmd.Parameters[i].Value = ToDb(ReadVal(r, cols[i].ti), false);
                cmd.ExecuteNonQuery();
                count++;
            }
            if (own) Run1(con, "COMMIT");
        }
        catch (SqliteException e) { if (own) Run1(con, "ROLLBACK"); throw Map(e); }
        w.Done(0xFD, 0x10, count);
    }

    // ---- T-SQL batches ----
    void Batch(W w, string sql, Dictionary<string, object> prm, bool rpc)
    {
        var stmts = Split(Lex(sql));
        for (int i = 0; i < stmts.Count; i++)
        {
            long mark = w.M.Length;
            try { Exec(w, stmts[i], prm, rpc ? 0xFF : 0xFD, rpc || i < stmts.Count - 1 ? 1 : 0); }
            catch (SqliteException e) { w.M.SetLength(mark); throw Map(e); }
            catch (Exception e) when (e is FormatException || e is InvalidCastException || e is OverflowException)
            { w.M.SetLength(mark); throw new SqlErr(241, "Conversion failed when converting the value: " + e.Message); }
        }
    }

    static SqlErr Map(SqliteException e)
    {
        string m = Regex.Replace(e.Message, @"^SQLite Error \d+: '(.*)'\.?$", "$1", RegexOptions.Singleline); Match x;
        if ((x = Regex.Match(m, "no such table: (?:main\\.)?(.*)")).Success) return new SqlErr(208, $"Invalid object name '{x.Groups[1].Value}'.");
        if ((x = Regex.Match(m, "(?:no such column|has no column named):? (.*)")).Success) return new SqlErr(207, $"Invalid column name '{x.Groups[1].Value}'.");
        if ((x = Regex.Match(m, "(?:table|index) \"?(.*?)\"? already exists")).Success) return new SqlErr(2714, $"There is already an object named '{x.Groups[1].Value}' in the database.");
        if ((x = Regex.Match(m, "near \"(.*?)\": syntax error")).Success) return new SqlErr(102, $"Incorrect syntax near '{x.Groups[1].Value}'.");
        if (m.Contains("values were supplied") || m.Contains("columns but")) return new SqlErr(213, "Column name or number of supplied values does not match table definition.");
        // Every UNIQUE violation is reported as 2627 on a PRIMARY KEY, without the object or key
        // value. SQL Server reports a duplicate in a unique index as 2601 and names the object and
        // the duplicate key.
        if (m.Contains("UNIQUE constraint")) return new SqlErr(2627, "Violation of PRIMARY KEY constraint. Cannot insert duplicate key.", 14);
        // Any other SQLite error is sent as the user-defined number 50000 with SQLite's own text,
        // where SQL Server would send its own numbered message.
        return new SqlErr(50000, m);
    }

    void Exec(W w, List<Tok> t, Dictionary<string, object> prm, int dt, int more)
    {
        string k1 = t.Count > 1 ? t[1].S.ToUpperInvariant() : "";
        if (t[0].K == 'w')
            switch (t[0].S.ToUpperInvariant())
            {
                case "USE":
                    var f = Server.Find(t[1].S) ?? throw new SqlErr(911, $"Database '{t[1].S}' does not exist. Make sure that the name is entered correctly.");
                    if (dt == 0xFD && f != Db) w.EnvStr(1, f, Db);
                    Db = f; w.Done(dt, more, 0); return;
                // Only FMTONLY and NO_BROWSETABLE change anything here; every other SET option is
                // accepted and ignored, while SQL Server applies it.
                case "SET":
                    if (k1 == "FMTONLY") FmtOnly = t[2].W("ON");
                    else if (k1 == "NO_BROWSETABLE") Browse = t[2].W("ON");
                    w.Done(dt, more, 0); return;
                // The only procedure EXEC recognizes is sp_tablecollations_100; any other name
                // gives 2812, even ones SQL Server provides.
                case "EXEC": case "EXECUTE":
                    if (!t.Any(x => x.W("sp_tablecollations_100"))) throw new SqlErr(2812, $"Could not find stored procedure '{string.Join("", t.Skip(1).Select(x => x.S))}'.");
                    TableCollations(w, Lex(t.Last(x => x.K == 's').S).Last().S, dt, more); return;
                case "CREATE" when k1 == "DATABASE": Server.Create(t[2].S); w.Done(dt, more, 0); return;
                case "DROP" when k1 == "DATABASE":
                    if (string.Equals(Db, t[2].S, StringComparison.OrdinalIgnoreCase)) throw new SqlErr(3702, $"Cannot drop database \"{t[2].S}\" because it is currently in use.");
                    Server.Drop(t[2].S); w.Done(dt, more, 0); return;
                // ALTER DATABASE only checks that the database exists and changes nothing,
                // whatever options follow.
                case "ALTER" when k1 == "DATABASE":
                    if (Server.Find(t[2].S) == null) throw new SqlErr(5011, $"User does not have permission to alter database '{t[2].S}', the database does not exist, or the database is not in a state that allows access checks.");
                    w.Done(dt, more, 0); return;
                case "INSERT" when k1 == "BULK":
                    BulkTable = t.Take(t.FindIndex(x => x.O("("))).Last().S;
                    Server.Get(Db); w.Done(dt, more, 0); return;
            }
        var con = Server.Get(Db);
        var sqls = Translate(con, t);
        for (int i = 0; i < sqls.Count; i++)
        {
            using var cmd = con.CreateCommand();
            cmd.CommandText = sqls[i];
            if (prm != null) foreach (var p in prm) if (Regex.IsMatch(sqls[i], Regex.Escape(p.Key) + "\\b", RegexOptions.IgnoreCase)) cmd.Parameters.AddWithValue(p.Key, ToDb(p.Value, true));
            bool dml = t[0].W("INSERT") || t[0].W("UPDATE") || t[0].W("DELETE");
            if (dml || !t[0].W("SELECT")) { int n = cmd.ExecuteNonQuery(); if (i == sqls.Count - 1) w.Done(dt, more | (dml ? 0x10 : 0), dml ? n : 0); continue; }
            using var rd = cmd.ExecuteReader();
            Result(w, rd, dt, more);
        }
    }

    static object ToDb(object v, bool lit) => v switch
    {
        null => DBNull.Value,
        DateTime d => Canon(d),
        bool b => b ? 1L : 0L,
        string s when lit => DateLit(s),
        _ => v
    };

    static readonly Regex DateRx = new(@"^\d{1,4}[-/.]\d{1,2}[-/.]\d{1,4}(?:[ T]\d{1,2}:\d{2}(?::\d{2}(?:\.\d+)?)?(?: ?[AaPp][Mm])?)?$");
    static readonly Regex CanonRx = new(@"^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\.\d{3}$");
    // Dates are stored as text in one sortable form, rounded to SQL Server's 1/300 second.
    static string Canon(DateTime d) =>
        d.Date.AddTicks((long)(Math.Round(d.TimeOfDay.Ticks / (TimeSpan.TicksPerSecond / 300.0)) * (TimeSpan.TicksPerSecond / 300.0))).ToString("yyyy-MM-dd HH:mm:ss.fff", Inv);
    // A string literal written as a date is converted the way SQL Server converts it for a datetime compare.
    static string DateLit(string s) => DateRx.IsMatch(s) && DateTime.TryParse(s, Inv, DateTimeStyles.None, out var d) ? Canon(d) : s;

    // ---- results ----
    void Result(W w, SqliteDataReader rd, int dt, int more)
    {
        var st = rd.GetSchemaTable();
        var rows = new List<object[]>();
        if (!FmtOnly) while (rd.Read()) { var v = new object[rd.FieldCount]; rd.GetValues(v); rows.Add(v); }
        var cols = new List<Col>();
        for (int i = 0; i < rd.FieldCount; i++)
        {
            var sr = st.Rows[i];
            string decl = sr["DataTypeName"] as string, tbl = sr["BaseTableName"] as string;
            var vals = rows.Select(x => x[i]).Where(x => x is not DBNull).ToList();
            var c = string.IsNullOrEmpty(tbl) ? Infer(rd.GetName(i), vals) : TypeOf(rd.GetName(i), decl, true.Equals(sr["IsAutoIncrement"]));
            if (!string.IsNullOrEmpty(tbl))
            {
                c.Table = tbl; c.Base = sr["BaseColumnName"] as string;
                c.Key = true.Equals(sr["IsKey"]); c.Ident = true.Equals(sr["IsAutoIncrement"]);
                c.Null = !false.Equals(sr["AllowDBNull"]) && !c.Ident;
            }
            else { c.Expr = true; if (c.Name.Contains('(') || c.Name.All(char.IsDigit)) c.Name = ""; } // unnamed like SQL Server's
            cols.Add(c);
        }
        WriteResult(w, cols, rows);
        w.Done(dt, more | 0x10, rows.Count, 0xC1);
    }

    static Col TypeOf(string name, string decl, bool ident)
    {
        var d = (decl ?? "").ToLowerInvariant();
        var m = Regex.Match(d, @"\((-?\d+)\)");
        // Identity columns are always sent as bigint, even when declared int, and real is sent as
        // an 8-byte float, whereas SQL Server sends the declared type and a 4-byte real. Types not
        // matched below, such as decimal, money or date, come out as nvarchar.
        if (ident || d.StartsWith("bigint")) return new Col(name, 0x26, 8);
        if (d.StartsWith("int")) return new Col(name, 0x26, 4);
        if (d.StartsWith("bit")) return new Col(name, 0x68, 1);
        if (d.StartsWith("datetime")) return new Col(name, 0x6F, 8);
        if (d.StartsWith("float") || d.StartsWith("real")) return new Col(name, 0x6D, 8);
        int n = m.Success ? int.Parse(m.Groups[1].Value) : -1;
        return new Col(name, 0xE7, n < 0 || n > 4000 ? 0xFFFF : n * 2);
    }

    static Col Infer(string name, List<object> vals)
    {
        if (vals.Count > 0 && vals.All(v => v is long)) return new Col(name, 0x26, vals.All(v => (long)v is >= int.MinValue and <= int.MaxValue) ? 4 : 8);
        if (vals.Count > 0 && vals.All(v => v is long || v is double)) return new Col(name, 0x6D, 8);
        if (vals.Count > 0 && vals.All(v => v is string s && CanonRx.IsMatch(s))) return new Col(name, 0x6F, 8);
        return new Col(name, 0xE7, vals.Any(v => v.ToString().Length > 4000) ? 0xFFFF : 8000);
    }

    void WriteResult(W w, List<Col> cols, List<object[]> rows)
    {
        w.B(0x81).U16(cols.Count);
        foreach (var c in cols)
        {
            w.I32(0).U16((c.Null ? 1 : 0) | (c.Table != null && !c.Ident ? 8 : 0) | (c.Ident ? 0x10 : 0)).B(c.T);
            if (c.T == 0xE7) w.U16(c.Len).Raw(W.Coll); else if (c.T == 0xA5) w.U16(c.Len); else w.B(c.Len);
            w.BStr(c.Name);
        }
        if (Browse)
        {   // browse-mode key metadata: TABNAME and COLINFO
            var tabs = cols.Where(c => c.Table != null).Select(c => c.Table).Distinct().ToList();
            var tn = new W();
            foreach (var s in tabs) tn.B(1).UsStr(s);
            w.Tok(0xA4, tn);
            var ci = new W();
            for (int i = 0; i < cols.Count; i++)
            {
                var c = cols[i];
                bool diff = c.Base != null && c.Base != c.Name;
                ci.B(i + 1).B(tabs.IndexOf(c.Table) + 1).B((c.Expr ? 4 : 0) | (c.Key ? 8 : 0) | (diff ? 0x20 : 0));
                if (diff) ci.BStr(c.Base);
            }
            w.Tok(0xA5, ci);
        }
        foreach (var row in rows)
        {
            w.B(0xD1);
            for (int i = 0; i < cols.Count; i++) Val(w, cols[i], row[i]);
        }
    }

    static void Val(W w, Col c, object v)
    {
        if (v == null || v is DBNull)
        {
            if (c.Plp) w.I64(-1); else if (c.T == 0xE7 || c.T == 0xA5) w.U16(0xFFFF); else w.B(0);
            return;
        }
        int k = c.Null ? 1 : 0; // a NOT NULL int, bit, float or datetime goes without its length byte
        switch (c.T)
        {
            case 0xE7:
                var b = Encoding.Unicode.GetBytes(Convert.ToString(v, Inv));
                if (!c.Plp) { w.U16(b.Length).Raw(b); break; }
                w.I64(b.Length);
                if (b.Length > 0) w.I32(b.Length).Raw(b);
                w.I32(0); break;
            case 0xA5: var bin = (byte[])v; w.U16(bin.Length).Raw(bin); break;
            case 0x26: if (c.Len == 4) w.L(4, k).I32(Convert.ToInt32(v, Inv)); else w.L(8, k).I64(Convert.ToInt64(v, Inv)); break;
            case 0x68: w.L(1, k).B(v is string s ? (bool.Parse(s) ? 1 : 0) : Convert.ToInt64(v, Inv) != 0 ? 1 : 0); break;
            case 0x6D: w.L(8, k).Raw(BitConverter.GetBytes(Convert.ToDouble(v, Inv))); break;
            case 0x6F:
                var d = v is string ds ? DateTime.Parse(ds, Inv) : throw new InvalidCastException($"'{v}' is not a date.");
                w.L(8, k).I32((d.Date - new DateTime(1900, 1, 1)).Days).I32((int)Math.Round(d.TimeOfDay.Ticks / (TimeSpan.TicksPerSecond / 300.0)));
                break;
        }
    }

    void TableCollations(W w, string table, int dt, int more)
    {
        var con = Server.Get(Db);
        using var cmd = con.CreateCommand();
        cmd.CommandText = "SELECT cid + 1, name, type FROM pragma_table_info(@t)";
        cmd.Parameters.AddWithValue("@t", table);
        var rows = new List<object[]>();
        using (var rd = cmd.ExecuteReader())
            while (rd.Read())
            {
                bool chr = TypeOf("", rd.GetString(2), false).T == 0xE7;
                rows.Add(new object[] { rd.GetInt64(0), rd.GetString(1), chr ? W.Coll : null, chr ? "SQL_Latin1_General_CP1_CI_AS" : null });
            }
        if (rows.Count == 0) throw new SqlErr(208, $"Invalid object name '{table}'.");
        WriteResult(w, new List<Col> { new("colid", 0x26, 4), new("name", 0xE7, 256), new("tds_collation_100", 0xA5, 5), new("collation_100", 0xE7, 256) }, rows);
        w.Done(dt, more | 0x10, rows.Count);
    }

    // ---- T-SQL text: tokens, statements, translation to SQLite ----
    static List<Tok> Lex(string s)
    {
        var L = new List<Tok>();
        int i = 0;
        while (i < s.Length)
        {
            char c = s[i], nx = i + 1 < s.Length ? s[i + 1] : '\0';
            if (char.IsWhiteSpace(c)) { i++; continue; }
            if (c == '-' && nx == '-') { while (i < s.Length && s[i] != '\n') i++; continue; }
            if (c == '/' && nx == '*') { int e = s.IndexOf("*/", i + 2); i = e < 0 ? s.Length : e + 2; continue; }
            if (c == '[' || c == '"' || c == '\'' || ((c == 'N' || c == 'n') && nx == '\''))
            {
                if (c == 'N' || c == 'n') i++;
                char close = s[i] == '[' ? ']' : s[i];
                var sb = new StringBuilder();
                for (i++; ; i++)
                {
                    if (i >= s.Length)
                        throw close == '\'' ? new SqlErr(105, $"Unclosed quotation mark after the character string '{sb}'.") : new SqlErr(102, $"Incorrect syntax near '{sb}'.");
                    if (s[i] == close) { if (i + 1 < s.Length && s[i + 1] == close) { sb.Append(close); i++; continue; } i++; break; }
                    sb.Append(s[i]);
                }
                L.Add(new Tok(close == '\'' ? 's' : 'i', sb.ToString()));
                continue;
            }
            int j = i + 1;
            if (char.IsDigit(c)) { while (j < s.Length && (char.IsDigit(s[j]) || s[j] == '.')) j++; L.Add(new Tok('n', s[i..j])); }
            else if (c == '@' || char.IsLetter(c) || c == '_' || c == '#')
            {
                while (j < s.Length && (char.IsLetterOrDigit(s[j]) || "_@#$".Contains(s[j]))) j++;
                L.Add(new Tok(c == '@' ? 'p' : 'w', s[i..j]));
            }
            else if (new[] { "<=", ">=", "<>", "!=", "||" }.Contains(s.Substring(i, Math.Min(2, s.Length - i)))) { j = i + 2; L.Add(new Tok('o', s[i..j])); }
            else L.Add(new Tok('o', c.ToString()));
            i = j;
        }
        return L;
    }

    static readonly HashSet<string> Starts = new(StringComparer.OrdinalIgnoreCase) { "SELECT", "INSERT", "UPDATE", "DELETE", "CREATE", "DROP", "ALTER", "TRUNCATE", "USE", "SET", "EXEC", "EXECUTE" };

    static List<List<Tok>> Split(List<Tok> toks)
    {
        var res = new List<List<Tok>>();
        List<Tok> cur = null;
        int depth = 0;
        foreach (var k in toks)
        {
            if (k.O(";") && depth == 0) { if (cur != null) res.Add(cur); cur = null; continue; }
            bool start = depth == 0 && k.K == 'w' && Starts.Contains(k.S) && cur != null && !Continues(cur, k);
            if (k.O("(")) depth++;
            if (k.O(")")) depth--;
            if (cur == null || start) { if (cur != null) res.Add(cur); cur = new List<Tok>(); }
            cur.Add(k);
        }
        if (cur != null) res.Add(cur);
        return res;
    }

    static bool Continues(List<Tok> cur, Tok k)
    {
        if (k.W("SELECT")) return cur[0].W("INSERT") && !cur.Any(x => x.W("SELECT") || x.W("VALUES")) || cur[^1].W("UNION") || cur[^1].W("ALL");
        if (k.W("SET")) return cur[0].W("UPDATE") || cur[0].W("ALTER");
        return false;
    }

    static string Q(string n) => n.Contains(']') ? "\"" + n.Replace("\"", "\"\"") + "\"" : "[" + n + "]";

    static int Close(List<Tok> t, int open)
    {
        for (int d = 0, i = open; i < t.Count; i++)
        {
            if (t[i].O("(")) d++;
            if (t[i].O(")") && --d == 0) return i;
        }
        throw new SqlErr(102, "Incorrect syntax near '('.");
    }

    // Top-level comma-separated parts of t[a..b), empty parts (a trailing comma) left out.
    static List<(int a, int b)> Args(List<Tok> t, int a, int b)
    {
        var res = new List<(int, int)>();
        int s = a;
        for (int i = a, d = 0; i <= b; i++)
        {
            if (i == b || (d == 0 && t[i].O(","))) { if (i > s) res.Add((s, i)); s = i + 1; continue; }
            if (t[i].O("(")) d++;
            if (t[i].O(")")) d--;
        }
        return res;
    }

    List<string> Translate(SqliteConnection con, List<Tok> t)
    {
        string Name(int i) => Q(t[i].S);
        // SQL Server's TRUNCATE TABLE resets the identity seed. A DELETE keeps the AUTOINCREMENT
        // counter that SQLite stores in sqlite_sequence, so new identity values continue after the
        // highest one ever used.
        if (t[0].W("TRUNCATE")) return new() { "DELETE FROM " + Name(2) };
        if (t[0].W("CREATE") && t[1].W("TABLE"))
        {
            int o = t.FindIndex(x => x.O("(")), e = Close(t, o);
            return new() { $"CREATE TABLE {Name(2)} ({string.Join(", ", Args(t, o + 1, e).Select(p => ColDef(t, p.a, p.b)))})" };
        }
        if (t[0].W("CREATE") && t[1].W("INDEX")) return new() { $"CREATE INDEX {Q(t[4].S + "$" + t[2].S)} ON" + Render(t, 4) };
        if (t[0].W("ALTER") && t[1].W("TABLE") && t[3].W("ADD"))
        {
            var res = new List<string>();
            foreach (var (a, b) in Args(t, 4, t.Count))
            {
                if (!t[a].W("PRIMARY")) { res.Add($"ALTER TABLE {Name(2)} ADD COLUMN {ColDef(t, a, b)}"); continue; }
                var keys = t.Skip(a).Take(b - a).Where(x => x.K == 'w' && !x.W("PRIMARY") && !x.W("KEY") || x.K == 'i').Select(x => x.S).ToList();
                using var cmd = con.CreateCommand();
                cmd.CommandText = $"SELECT count(*) FROM pragma_table_info(@t) WHERE \"notnull\" = 0 AND name IN ({string.Join(",", keys.Select((k, i) => "@k" + i))})";
                cmd.Parameters.AddWithValue("@t", t[2].S);
                for (int i = 0; i < keys.Count; i++) cmd.Parameters.AddWithValue("@k" + i, keys[i]);
                if ((long)cmd.ExecuteScalar() > 0) throw new SqlErr(8111, $"Cannot define PRIMARY KEY constraint on nullable column in table '{t[2].S}'.");
                res.Add($"CREATE UNIQUE INDEX {Q("PK$" + t[2].S)} ON {Name(2)} ({string.Join(",", keys.Select(Q))})");
            }
            return res;
        }
        if (t[0].W("INSERT") && t[1].W("INTO") && t.Count > 3 && t[3].W("VALUES"))
        {
            using var cmd = con.CreateCommand();
            cmd.CommandText = "SELECT group_concat('[' || name || ']') FROM pragma_table_info(@t) WHERE NOT (pk = 1 AND type = 'INTEGER' AND (SELECT sql FROM sqlite_master WHERE name = @t) LIKE '%AUTOINCREMENT%')";
            cmd.Parameters.AddWithValue("@t", t[2].S);
            if (cmd.ExecuteScalar() is string cols) return new() { $"INSERT INTO {Name(2)} ({cols})" + Render(t, 3) };
        }
        return new() { Render(t, 0) };
    }

    string ColDef(List<Tok> t, int a, int b)
    {
        string type = t[a + 1].S;
        int j = a + 2;
        if (j < b && t[j].O("(")) { type += "(" + (t[j + 1].W("max") ? "-1" : t[j + 1].S) + ")"; j = Close(t, j) + 1; }
        var rest = t.Skip(j).Take(b - j).ToList();
        int id = rest.FindIndex(x => x.W("IDENTITY"));
        if (id >= 0) return Q(t[a].S) + " INTEGER PRIMARY KEY AUTOINCREMENT";
        bool chr = Regex.IsMatch(type, "char|text", RegexOptions.IgnoreCase);
        return Q(t[a].S) + " " + type + (chr ? " COLLATE NOCASE" : "") + Render(rest, 0);
    }

    string Render(List<Tok> t, int a)
    {
        var sb = new StringBuilder();
        string limit = null;
        Render(t, a, t.Count, sb, ref limit);
        if (limit != null) sb.Append(" LIMIT ").Append(limit);
        return sb.ToString();
    }

    /// <summary>
    /// DATEADD accepts only the unit spelled "second". SQL Server also accepts day, month, year and
    /// the other units and their abbreviations.
    /// </summary>
    static readonly Dictionary<string, string> Units = new(StringComparer.OrdinalIgnoreCase) { ["second"] = "seconds" };

    void Render(List<Tok> t, int a, int b, StringBuilder sb, ref string limit)
    {
        for (int i = a; i < b; i++)
        {
            var k = t[i];
            if (k.W("TOP") && i > a && (t[i - 1].W("SELECT") || t[i - 1].W("DISTINCT")) && i + 1 < b && t[i + 1].K == 'n') { limit = t[++i].S; continue; }
            if (k.W("DATEADD") && i + 1 < b && t[i + 1].O("("))
            {
                int e = Close(t, i + 1);
                var args = Args(t, i + 2, e);
                if (args.Count != 3 || !Units.TryGetValue(t[args[0].a].S, out var unit)) throw new SqlErr(155, $"'{t[args[0].a].S}' is not a recognized dateadd option.");
                sb.Append(" strftime('%Y-%m-%d %H:%M:%f',");
                Render(t, args[2].a, args[2].b, sb, ref limit);
                sb.Append(", (");
                Render(t, args[1].a, args[1].b, sb, ref limit);
                sb.Append($") || ' {unit}')");
                i = e; continue;
            }
            if ((k.W("SYS") || k.W("INFORMATION_SCHEMA")) && i + 2 < b && t[i + 1].O(".")) { sb.Append(' ').Append(SysView(k.S + "." + t[i + 2].S)); i += 2; continue; }
            if ((k.K == 'i' || k.K == 'w') && k.S.Equals("dbo", StringComparison.OrdinalIgnoreCase) && i + 1 < b && t[i + 1].O(".")) { i++; continue; }
            if (k.K == 'p' && k.S.Equals("@@TRANCOUNT", StringComparison.OrdinalIgnoreCase)) { sb.Append(Tx != 0 ? " 1" : " 0"); continue; }
            sb.Append(' ').Append(k.K switch { 'i' => Q(k.S), 's' => "'" + DateLit(k.S).Replace("'", "''") + "'", _ => k.S });
        }
    }

    /// <summary>
    /// Only these three catalog views exist, with only the columns selected below; SQL Server's
    /// views have many more columns. Any other sys or INFORMATION_SCHEMA view gives 208 here.
    /// </summary>
    static string SysView(string name)
    {
        const string tables = "FROM sqlite_master m WHERE m.type = 'table' AND m.name NOT LIKE 'sqlite!_%' ESCAPE '!'";
        switch (name.ToUpperInvariant())
        {
            case "SYS.DATABASES": return "(" + string.Join(" UNION ALL ", Server.Names().Select(n => $"SELECT '{n.Replace("'", "''")}' COLLATE NOCASE AS name")) + ")";
            case "SYS.TABLES": return $"(SELECT m.name COLLATE NOCASE AS name {tables})";
            case "INFORMATION_SCHEMA.COLUMNS":
                return $"(SELECT m.name COLLATE NOCASE AS TABLE_NAME, p.name COLLATE NOCASE AS COLUMN_NAME, p.cid + 1 AS ORDINAL_POSITION FROM sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type = 'table' AND m.name NOT LIKE 'sqlite!_%' ESCAPE '!')";
            default: throw new SqlErr(208, $"Invalid object name '{name}'.");
        }
    }
}
