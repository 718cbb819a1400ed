// Stand-in for SQL Server for this project: the TDS 7.4 side (packets, PRELOGIN, LOGIN7, SQL batch,
// RPC sp_executesql, transaction-manager requests, attention) and the tokens written back to the client.
using System.Net.Sockets;
using System.Text;

sealed class TdsConnection
{
    readonly NetworkStream net;
    readonly TcpClient client;
    int packetSize = 4096;
    readonly MemoryStream outBuf = new();
    Session ses;
    static int nextSpid = 51;
    readonly int spid = Interlocked.Increment(ref nextSpid);
    bool resetPending;

    public TdsConnection(TcpClient c) { client = c; c.NoDelay = true; net = c.GetStream(); }

    public void Run()
    {
        try
        {
            while (true)
            {
                var (type, data) = ReadMessage();
                if (type == 0) return;
                try { Handle(type, data); }
                catch (SessionLost) { return; }
            }
        }
        catch (IOException) { }
        catch (Exception e) { Console.Error.WriteLine("connection " + spid + ": " + e); }
        finally { ses?.Dispose(); try { net.Close(); } catch { } }
    }

    (byte, byte[]) ReadMessage()
    {
        var ms = new MemoryStream(); var hdr = new byte[8]; byte type = 0;
        while (true)
        {
            if (!ReadFull(hdr, 8)) return (0, null);
            type = hdr[0];
            // Both reset bits set resetPending alike, so a reset that asks to keep the open
            // transaction (0x10) still resets the session fully, whereas SQL Server keeps the
            // transaction in that case.
            if ((hdr[1] & 0x18) != 0) resetPending = true;
            int len = (hdr[2] << 8 | hdr[3]) - 8;
            var body = new byte[len];
            if (!ReadFull(body, len)) return (0, null);
            ms.Write(body);
            if ((hdr[1] & 1) != 0) return (type, ms.ToArray());
        }
    }

    bool ReadFull(byte[] b, int n)
    {
        int o = 0;
        while (o < n) { int r = net.Read(b, o, n - o); if (r <= 0) return false; o += r; }
        return true;
    }

    void Handle(byte type, byte[] d)
    {
        switch (type)
        {
            case 0x12: PreLogin(); break;
            case 0x10: Login(d); break;
            case 0x01: Request(false, d); break;
            case 0x03: Request(true, d); break;
            case 0x0E: TransMgr(d); break;
            // An attention gets its acknowledging DONE only after the current batch has finished,
            // because requests run on this same thread; SQL Server cancels the running batch
            // instead.
            case 0x06: Done(0xFD, 0x20, 0, 0); Flush(); break;
            default: throw new IOException("unsupported TDS packet type " + type);
        }
    }

    // ---------- PRELOGIN / LOGIN7 ----------
    void PreLogin()
    {
        // options: VERSION, ENCRYPTION (2 = not supported), INSTOPT, THREADID, MARS
        var opts = new (byte tok, byte[] val)[] {
            (0, new byte[] { 12, 0, 0x07, 0xD0, 0, 0 }), (1, new byte[] { 2 }), (2, new byte[] { 0 }),
            (3, Array.Empty<byte>()), (4, new byte[] { 0 }) };
        // The client's own PRELOGIN options are never read, so a client that insists on encryption
        // cannot proceed; SQL Server without a certificate still encrypts the login packet.
        int off = opts.Length * 5 + 1;
        foreach (var o in opts) { W(o.tok); WBE((ushort)off); WBE((ushort)o.val.Length); off += o.val.Length; }
        W(0xFF);
        foreach (var o in opts) outBuf.Write(o.val);
        Flush();
    }

    void Login(byte[] d)
    {
        int size = BitConverter.ToInt32(d, 8);
        string Str(int at) { int o = BitConverter.ToUInt16(d, at), n = BitConverter.ToUInt16(d, at + 2); return Encoding.Unicode.GetString(d, o, n * 2); }
        string db = Str(68), user = Str(40);
        if (size >= 512 && size <= 32767) packetSize = size;
        if (db == "") db = "master";
        // The user name and password are never checked and any login opens a session, where SQL
        // Server would refuse bad credentials with error 18456.
        try { ses = new Session(db, spid); ses.OnKill = () => { try { client.Client.Shutdown(SocketShutdown.Both); } catch { } }; }
        catch (Exception e)
        {
            Error(e is TsqlError t ? t.Number : 18456, e is TsqlError ? e.Message : "Login failed: " + e.Message, 0);
            Done(0xFD, 2, 0, 0); Flush(); return;
        }
        EnvStr(1, ses.Database, "master");
        EnvBytes(7, new byte[] { 0x09, 0x04, 0xD0, 0x00, 0x34 }, Array.Empty<byte>());
        EnvStr(2, "Español", "us_english");
        // LOGINACK
        var prog = "Microsoft SQL Server";
        W(0xAD); WLE((ushort)(1 + 4 + 1 + prog.Length * 2 + 4)); W(1); W(0x74); W(0); W(0); W(4);
        BVar(prog); W(12); W(0); W(0x07); W(0xD0);
        EnvStr(4, packetSize.ToString(), packetSize.ToString());
        Done(0xFD, 0, 0, 0);
        Flush();
        if (Program.Verbose) Console.Error.WriteLine($"login spid {spid} user '{user}' database '{db}'");
    }

    // ---------- requests ----------
    byte[] Skip(byte[] d, out int pos)
    {
        pos = 0;
        if (d.Length >= 4) { int total = BitConverter.ToInt32(d, 0); if (total >= 4 && total <= d.Length) pos = total; }
        return d;
    }

    void Reset()
    {
        if (!resetPending) return;
        resetPending = false;
        var ev = ses.Reset();
        if (ev != null) EnvBytes(10, Array.Empty<byte>(), ev);
        EnvBytes(18, Array.Empty<byte>(), Array.Empty<byte>());
    }

    void Request(bool rpc, byte[] d)
    {
        if (ses == null) throw new IOException("request before login");
        Skip(d, out int p);
        Reset();
        string sql; var pars = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        if (!rpc) sql = Encoding.Unicode.GetString(d, p, d.Length - p);
        else
        {
            var r = new TdsReader(d, p);
            ushort nl = r.U16(); string proc = null;
            if (nl == 0xFFFF) { int id = r.U16(); proc = id == 10 ? "sp_executesql" : "#" + id; }
            else proc = r.Str(nl);
            r.U16();
            var vals = new List<(string, object)>();
            while (r.More && !r.AtSeparator) { string n = r.Str(r.U8()); r.U8(); vals.Add((n, r.TypedValue())); }
            // Only sp_executesql runs; any other procedure named in an RPC gets error 2812 even if
            // it exists, while SQL Server would execute it.
            if (!proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) && !proc.Equals("dbo.sp_executesql", StringComparison.OrdinalIgnoreCase))
            {
                Error(2812, $"Could not find stored procedure '{proc}'.", 1);
                Done(0xFE, 2, 0, 0); Flush(); return;
            }
            sql = vals.Count > 0 ? vals[0].Item2 as string ?? "" : "";
            // The parameter-declaration string at position 1 is skipped, so values are bound by
            // name without the type and count checks SQL Server makes against it.
            for (int i = 2; i < vals.Count; i++) pars[vals[i].Item1] = vals[i].Item2;
        }
        var sink = new Sink(this, rpc);
        try { ses.RunBatch(sql, pars, sink); sink.Finish(null); }
        catch (SessionLost) { throw; }
        catch (TsqlError e) { sink.Finish(e); }
        catch (Exception e) { Console.Error.WriteLine(e); sink.Finish(new TsqlError(50000, e.Message)); }
        Flush();
        if (ses.Lost) throw new SessionLost();
    }

    void TransMgr(byte[] d)
    {
        Skip(d, out int p);
        Reset();
        var r = new TdsReader(d, p);
        int req = r.U16();
        try
        {
            switch (req)
            {
                case 5: { int iso = r.U8(); string name = r.More ? r.Str(r.U8() / 2) : ""; var id = ses.Begin(name, iso); EnvBytes(8, id, Array.Empty<byte>()); break; }
                case 7: { string name = r.More ? r.Str(r.U8() / 2) : ""; var id = ses.Commit(); EnvBytes(9, Array.Empty<byte>(), id); break; }
                case 8: { string name = r.More ? r.Str(r.U8() / 2) : ""; var id = ses.Rollback(name); if (id != null) EnvBytes(10, Array.Empty<byte>(), id); break; }
                case 9: { string name = r.Str(r.U8() / 2); ses.Save(name); break; }
                default: throw new TsqlError(50000, "The SQL Server stand-in does not carry transaction-manager request " + req + ".");
            }
            Done(0xFD, 0, 0, 0);
        }
        catch (TsqlError e) { Error(e.Number, e.Message, 1); Done(0xFD, 2, 0, 0); }
        Flush();
        if (ses.Lost) throw new SessionLost();
    }

    // ---------- token writing ----------
    void W(byte b) => outBuf.WriteByte(b);
    void WLE(ushort v) { W((byte)v); W((byte)(v >> 8)); }
    void WBE(ushort v) { W((byte)(v >> 8)); W((byte)v); }
    void W32(int v) => outBuf.Write(BitConverter.GetBytes(v));
    void W64(long v) => outBuf.Write(BitConverter.GetBytes(v));
    void BVar(string s) { W((byte)s.Length); outBuf.Write(Encoding.Unicode.GetBytes(s)); }
    void UsVar(string s) { WLE((ushort)s.Length); outBuf.Write(Encoding.Unicode.GetBytes(s)); }

    void EnvStr(byte type, string nw, string old)
    {
        W(0xE3); WLE((ushort)(3 + 2 * nw.Length + 2 * old.Length)); W(type); BVar(nw); BVar(old);
    }
    void EnvBytes(byte type, byte[] nw, byte[] old)
    {
        W(0xE3); WLE((ushort)(3 + nw.Length + old.Length)); W(type); W((byte)nw.Length); outBuf.Write(nw); W((byte)old.Length); outBuf.Write(old);
    }
    internal void Env(byte type, byte[] nw, byte[] old) => EnvBytes(type, nw, old);
    internal void EnvDb(string nw, string old) => EnvStr(1, nw, old);

    internal void Error(int number, string msg, int line, bool info = false)
    {
        if (msg.Length > 4000) msg = msg[..4000];
        W(info ? (byte)0xAB : (byte)0xAA);
        WLE((ushort)(4 + 1 + 1 + 2 + msg.Length * 2 + 1 + 2 * "SQLSTANDIN".Length + 1 + 4));
        // State is always 1, severity 16 for errors, the server name is SQLSTANDIN and the
        // procedure name is empty, unlike SQL Server, which sends the real severity, state and
        // names.
        W32(number); W(1); W(info ? (byte)0 : (byte)16); UsVar(msg); BVar("SQLSTANDIN"); BVar(""); W32(line);
    }

    internal void Done(byte token, ushort status, ushort cmd, long count)
    {
        W(token); WLE(status); WLE(cmd); W64(count);
    }
    internal void ReturnStatus(int v) { W(0x79); W32(v); }

    internal void Result(ResultSet rs)
    {
        W(0x81); WLE((ushort)rs.Cols.Count);
        foreach (var c in rs.Cols)
        {
            W32(0); WLE(0x0001 | 0x0008);
            switch (c.Kind)
            {
                case 'i': W(0x26); W((byte)c.Size); break;
                case 'b': W(0x68); W(1); break;
                // Decimals are always declared with precision 38 and their values rescaled to it,
                // not sent with the column's own precision as SQL Server does.
                case 'd': W(0x6A); W(17); W(38); W((byte)c.Scale); break;
                case 't': W(0x6F); W(8); break;
                case 'f': W(0x6D); W(8); break;
                case 'x': W(0xA5); WLE(0xFFFF); break;
                // Every other kind goes out as nvarchar(max) with a fixed collation, so clients
                // see text where SQL Server would send the column's real type.
                default: W(0xE7); WLE(0xFFFF); outBuf.Write(new byte[] { 0x09, 0x04, 0xD0, 0x00, 0x34 }); break;
            }
            BVar(c.Name.Length > 128 ? c.Name[..128] : c.Name);
        }
        foreach (var row in rs.Rows)
        {
            W(0xD1);
            for (int i = 0; i < rs.Cols.Count; i++) Value(rs.Cols[i], row[i]);
            if (outBuf.Length > 1 << 20) Flush(false);
        }
    }

    void Value(Col c, object v)
    {
        bool nul = v == null || v is DBNull;
        switch (c.Kind)
        {
            case 'i':
                if (nul) { W(0); return; }
                W((byte)c.Size);
                long l = Convert.ToInt64(v);
                if (c.Size == 8) W64(l); else if (c.Size == 4) W32((int)l); else if (c.Size == 2) WLE((ushort)(short)l); else W((byte)l);
                return;
            case 'b': if (nul) W(0); else { W(1); W(Convert.ToBoolean(v) ? (byte)1 : (byte)0); } return;
            case 'f': if (nul) W(0); else { W(8); outBuf.Write(BitConverter.GetBytes(Convert.ToDouble(v))); } return;
            case 't':
                if (nul) { W(0); return; }
                {
                    var dt = v is DateTimeOffset o ? o.DateTime : v is DateOnly dd ? dd.ToDateTime(TimeOnly.MinValue) : (DateTime)v;
                    // Earlier values are clamped to the datetime minimum rather than raising the
                    // out-of-range error that SQL Server gives for datetime.
                    if (dt < new DateTime(1753, 1, 1)) dt = new DateTime(1753, 1, 1);
                    int days = (dt.Date - new DateTime(1900, 1, 1)).Days;
                    long ticks300 = (long)Math.Round((dt - dt.Date).Ticks * 300.0 / TimeSpan.TicksPerSecond);
                    if (ticks300 >= 300L * 86400) { days++; ticks300 = 0; }
                    W(8); W32(days); W32((int)ticks300);
                }
                return;
            case 'd':
                if (nul) { W(0); return; }
                {
                    var sd = new System.Data.SqlTypes.SqlDecimal(Convert.ToDecimal(v));
                    sd = System.Data.SqlTypes.SqlDecimal.ConvertToPrecScale(sd, 38, c.Scale);
                    W(17); W(sd.IsPositive ? (byte)1 : (byte)0);
                    foreach (int x in sd.Data) W32(x);
                }
                return;
            case 'x': Plp(nul ? null : (byte[])v); return;
            default: Plp(nul ? null : Encoding.Unicode.GetBytes(Session.ToText(v))); return;
        }
    }

    void Plp(byte[] b)
    {
        if (b == null) { W64(-1); return; }
        W64(b.Length);
        if (b.Length > 0) { W32(b.Length); outBuf.Write(b); }
        W32(0);
    }

    void Flush(bool last = true)
    {
        var all = outBuf.ToArray(); outBuf.SetLength(0);
        int max = packetSize - 8, pos = 0; byte id = 1;
        if (!last) { int keep = all.Length % max; outBuf.Write(all, all.Length - keep, keep); all = all[..^keep]; if (all.Length == 0) return; }
        do
        {
            int n = Math.Min(max, all.Length - pos);
            bool eom = last && pos + n >= all.Length;
            var h = new byte[] { 4, (byte)(eom ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), (byte)(spid >> 8), (byte)spid, id++, 0 };
            net.Write(h); net.Write(all, pos, n);
            pos += n;
        } while (pos < all.Length);
        net.Flush();
    }

    // Results of one request, in order; the last DONE has no MORE bit.
    internal sealed class Sink : ISink
    {
        readonly TdsConnection c; readonly bool rpc;
        public Sink(TdsConnection c, bool rpc) { this.c = c; this.rpc = rpc; }
        byte Tok => rpc ? (byte)0xFF : (byte)0xFD;
        public void Rows(ResultSet rs) { c.Result(rs); c.Done(Tok, 0x11, 0xC1, rs.Rows.Count); }
        public void Count(ushort cmd, long n) => c.Done(Tok, 0x11, cmd, n);
        public void Info(string msg) => c.Error(0, msg, 1, true);
        public void Env(byte type, byte[] nw, byte[] old) => c.Env(type, nw, old);
        public void Database(string nw, string old) => c.EnvDb(nw, old);
        public void Finish(TsqlError e)
        {
            if (e != null) c.Error(e.Number, e.Message, e.Line);
            ushort st = (ushort)(e != null ? 2 : 0);
            if (rpc) { c.ReturnStatus(e != null ? -6 : 0); c.Done(0xFE, st, 0, 0); }
            else c.Done(0xFD, st, 0, 0);
        }
    }
}

sealed class SessionLost : Exception { }

// Reads RPC parameters (TYPE_INFO + value).
sealed class TdsReader
{
    readonly byte[] d; int p;
    public TdsReader(byte[] d, int p) { this.d = d; this.p = p; }
    public bool More => p < d.Length;
    public bool AtSeparator => d[p] == 0x80 || d[p] == 0xFF;
    public byte U8() => d[p++];
    public ushort U16() { var v = BitConverter.ToUInt16(d, p); p += 2; return v; }
    public int I32() { var v = BitConverter.ToInt32(d, p); p += 4; return v; }
    public long I64() { var v = BitConverter.ToInt64(d, p); p += 8; return v; }
    public string Str(int chars) { var s = Encoding.Unicode.GetString(d, p, chars * 2); p += chars * 2; return s; }
    byte[] Bytes(int n) { var b = new byte[n]; Array.Copy(d, p, b, 0, n); p += n; return b; }

    byte[] Plp()
    {
        long total = I64();
        if (total == -1) return null;
        var ms = new MemoryStream();
        while (true) { int n = I32(); if (n == 0) break; ms.Write(d, p, n); p += n; }
        return ms.ToArray();
    }

    public object TypedValue()
    {
        byte t = U8();
        switch (t)
        {
            case 0x1F: return null;
            case 0x30: return (int)U8();
            case 0x32: return U8() != 0;
            case 0x34: return (int)(short)U16();
            case 0x38: return I32();
            case 0x7F: return I64();
            case 0x3E: { var v = BitConverter.ToDouble(d, p); p += 8; return v; }
            case 0x3B: { var v = BitConverter.ToSingle(d, p); p += 4; return (double)v; }
            case 0x3D: return DateTimeOf(Bytes(8));
            case 0x3C: return MoneyOf(Bytes(8));
            case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x24:
                {
                    U8(); int n = U8(); if (n == 0) return null;
                    var b = Bytes(n);
                    switch (t)
                    {
                        case 0x26: return n == 1 ? b[0] : n == 2 ? BitConverter.ToInt16(b) : n == 4 ? BitConverter.ToInt32(b) : (object)BitConverter.ToInt64(b);
                        case 0x68: return b[0] != 0;
                        case 0x6D: return n == 4 ? BitConverter.ToSingle(b) : BitConverter.ToDouble(b);
                        case 0x6E: return MoneyOf(b);
                        case 0x6F: return DateTimeOf(b);
                        default: return new Guid(b);
                    }
                }
            case 0x6A: case 0x6C:
                {
                    U8(); U8(); int scale = U8(); int n = U8(); if (n == 0) return null;
                    bool pos = U8() == 1; var m = new int[4];
                    for (int i = 0; i < (n - 1) / 4; i++) m[i] = I32();
                    var sd = new System.Data.SqlTypes.SqlDecimal(38, (byte)scale, pos, m);
                    return sd.Value;
                }
            case 0x28: { int n = U8(); if (n == 0) return null; var b = Bytes(3); return new DateTime(1, 1, 1).AddDays(b[0] | b[1] << 8 | b[2] << 16); }
            case 0x29: case 0x2A: case 0x2B:
                {
                    int scale = U8(); int n = U8(); if (n == 0) return null;
                    var b = Bytes(n); int tl = t == 0x2B ? n - 5 : t == 0x2A ? n - 3 : n;
                    long units = 0; for (int i = tl - 1; i >= 0; i--) units = units << 8 | b[i];
                    var time = TimeSpan.FromTicks(units * (long)Math.Pow(10, 7 - scale));
                    if (t == 0x29) return time;
                    int days = b[tl] | b[tl + 1] << 8 | b[tl + 2] << 16;
                    return new DateTime(1, 1, 1).AddDays(days).Add(time);
                }
            case 0xA7: case 0xAF: case 0xE7: case 0xEF: case 0xA5: case 0xAD:
                {
                    ushort max = U16(); bool chars = t != 0xA5 && t != 0xAD;
                    if (chars) Bytes(5);
                    byte[] b;
                    if (max == 0xFFFF) b = Plp();
                    else { int n = U16(); b = n == 0xFFFF ? null : Bytes(n); }
                    if (b == null) return null;
                    if (!chars) return b;
                    // varchar and char values are decoded as Latin-1 whatever collation came with
                    // them, where SQL Server uses the collation's code page.
                    return t == 0xE7 || t == 0xEF ? Encoding.Unicode.GetString(b) : Encoding.Latin1.GetString(b);
                }
            case 0x22: case 0x23: case 0x63:
                {
                    I32(); if (t != 0x22) Bytes(5);
                    int n = I32(); if (n == -1) return null;
                    var b = Bytes(n);
                    return t == 0x22 ? b : t == 0x63 ? Encoding.Unicode.GetString(b) : (object)Encoding.Latin1.GetString(b);
                }
            default: throw new TsqlError(50000, $"The SQL Server stand-in does not carry parameters of TDS type 0x{t:X2}.");
        }
    }

    static DateTime DateTimeOf(byte[] b)
    {
        if (b.Length == 4) return new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2));
        return new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddTicks((long)Math.Round(BitConverter.ToUInt32(b, 4) * (TimeSpan.TicksPerSecond / 300.0)));
    }
    static decimal MoneyOf(byte[] b)
    {
        long v = b.Length == 4 ? BitConverter.ToInt32(b) : ((long)BitConverter.ToInt32(b, 0) << 32) | BitConverter.ToUInt32(b, 4);
        return v / 10000m;
    }
}
