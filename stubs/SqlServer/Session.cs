// Stand-in for Microsoft SQL Server: one client connection speaking TDS 7.4 (prelogin, login, SQL batch, RPC sp_executesql, results).
using System.Buffers.Binary;
using System.Globalization;
using System.Net.Sockets;
using System.Text;
using Microsoft.Data.Sqlite;

enum Kind { Int, BigInt, Bit, Float, DateTime, NVarChar, NVarCharMax, VarBinary }

sealed class Session
{
    // SQL_Latin1_General_CP1_CI_AS: LCID 0x0409, case-insensitive, sort id 52 (code page 1252).
    public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
    const int DONE = 0xFD, DONEPROC = 0xFE, DONEINPROC = 0xFF;
    const int MORE = 0x01, ERROR = 0x02, COUNT = 0x10, ATTN = 0x20;
    readonly TcpClient client;
    readonly ushort spid;
    NetworkStream net;
    SqliteConnection db;
    int packetSize = 4096;
    byte packetId;

    public Session(TcpClient client, ushort spid) { this.client = client; this.spid = spid; }

    public void Run()
    {
        try
        {
            using (client)
            using (db = new SqliteConnection(Program.ConnectionString))
            {
                db.Open();
                net = client.GetStream();
                while (ReadMessage(out byte type, out byte status, out byte[] data))
                    Handle(type, status, data);
            }
        }
        catch (IOException) { }
        catch (Exception e) { Console.Error.WriteLine($"connection {spid}: {e}"); }
    }

    bool ReadMessage(out byte type, out byte status, out byte[] data)
    {
        var ms = new MemoryStream();
        var h = new byte[8];
        type = status = 0;
        data = null;
        for (bool first = true; ; first = false)
        {
            if (!ReadFull(h)) return false;
            if (first) { type = h[0]; status = h[1]; }
            var body = new byte[BinaryPrimitives.ReadUInt16BigEndian(h.AsSpan(2)) - 8];
            if (!ReadFull(body)) return false;
            ms.Write(body);
            if ((h[1] & 1) != 0) { data = ms.ToArray(); return true; }
        }
    }

    bool ReadFull(byte[] buf)
    {
        for (int o = 0, k; o < buf.Length; o += k)
            if ((k = net.Read(buf, o, buf.Length - o)) <= 0) return false;
        return true;
    }

    void Send(byte type, byte[] data)
    {
        int off = 0;
        do
        {
            int n = Math.Min(packetSize - 8, data.Length - off);
            var p = new byte[n + 8];
            p[0] = type;
            p[1] = (byte)(off + n >= data.Length ? 1 : 0);
            BinaryPrimitives.WriteUInt16BigEndian(p.AsSpan(2), (ushort)(n + 8));
            BinaryPrimitives.WriteUInt16BigEndian(p.AsSpan(4), spid);
            p[6] = ++packetId;
            Array.Copy(data, off, p, 8, n);
            net.Write(p);
            off += n;
        } while (off < data.Length);
    }

    void Handle(byte type, byte status, byte[] d)
    {
        if (type == 0x12) { Send(4, PreLogin()); return; }
        var w = new TokenWriter();
        if ((status & 0x18) != 0) w.Token(0xE3, () => { w.U8(18); w.U8(0); w.U8(0); }); // reset connection ack
        try
        {
            switch (type)
            {
                case 0x10: Login(d, w); break;
                case 0x01: Batch(Encoding.Unicode.GetString(d, Headers(d), d.Length - Headers(d)), null, w); break;
                case 0x03: Rpc(d, w); break;
                // An attention is read only after the previous reply has been sent, so nothing is
                // cancelled; SQL Server stops the request that is still running.
                case 0x06: w.Done(DONE, ATTN, 0, 0); break;
                case 0x0E: Transaction(d, w); break;
                default: throw new NotSupportedException($"request type 0x{type:X2} not supported");
            }
        }
        catch (Exception e)
        {
            w.Error(e.Message);
            w.Done(DONE, ERROR, 0, 0);
        }
        Send(4, w.ToArray());
    }

    static int Headers(byte[] d) => BitConverter.ToInt32(d, 0); // ALL_HEADERS total length

    static byte[] PreLogin()
    {
        // VERSION, ENCRYPTION (2 = not supported, so no TLS), INSTOPT, THREADID, MARS
        byte[][] opts = { new byte[] { 13, 0, 0x0F, 0xA0, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[0], new byte[] { 0 } };
        var head = new List<byte>();
        var body = new List<byte>();
        int off = opts.Length * 5 + 1;
        for (int i = 0; i < opts.Length; i++)
        {
            head.AddRange(new byte[] { (byte)i, (byte)(off >> 8), (byte)off, 0, (byte)opts[i].Length });
            body.AddRange(opts[i]);
            off += opts[i].Length;
        }
        head.Add(0xFF);
        head.AddRange(body);
        return head.ToArray();
    }

    void Login(byte[] d, TokenWriter w)
    {
        // The login's user name and password are never read, so every login succeeds; SQL Server
        // checks them.
        int size = Math.Clamp(BitConverter.ToInt32(d, 8), 512, 32767);
        string database = Encoding.Unicode.GetString(d, BitConverter.ToUInt16(d, 68), BitConverter.ToUInt16(d, 70) * 2);
        // Any database name is accepted and only echoed back, with every session using the one
        // SQLite file; SQL Server rejects a login to an unknown database.
        if (database == "") database = "master";
        w.Token(0xE3, () => { w.U8(1); w.BVarChar(database); w.BVarChar("master"); });
        w.Token(0xE3, () => { w.U8(7); w.U8(5); w.Bytes(Collation); w.U8(0); });
        w.Token(0xE3, () => { w.U8(4); w.BVarChar(size.ToString()); w.BVarChar(packetSize.ToString()); });
        w.Token(0xAD, () =>
        {
            w.U8(1);
            // Always answers TDS 7.4 whatever version the client asked for; SQL Server
            // acknowledges an older version to an older client.
            w.Bytes(new byte[] { 0x74, 0, 0, 4 }); // TDS 7.4
            w.BVarChar("SQL Server stand-in");
            w.Bytes(new byte[] { 13, 0, 0x0F, 0xA0 });
        });
        w.Done(DONE, 0, 0, 0);
        packetSize = size;
    }

    void Transaction(byte[] d, TokenWriter w)
    {
        // Answered only: begin gives a descriptor, commit and rollback drop it. SQLite runs in autocommit.
        int kind = BitConverter.ToUInt16(d, Headers(d));
        var id = BitConverter.GetBytes((long)spid);
        if (kind == 5) w.Token(0xE3, () => { w.U8(8); w.U8(8); w.Bytes(id); w.U8(0); });
        if (kind == 7 || kind == 8) w.Token(0xE3, () => { w.U8(kind == 7 ? 9 : 10); w.U8(0); w.U8(8); w.Bytes(id); });
        w.Done(DONE, 0, 0, 0);
    }

    void Rpc(byte[] d, TokenWriter w)
    {
        var r = new Reader(d, Headers(d));
        int nameLen = r.U16();
        string proc = nameLen == 0xFFFF ? (r.U16() == 10 ? "sp_executesql" : "procedure id") : r.Chars(nameLen);
        r.U16(); // option flags
        var values = new List<(string Name, object Value)>();
        while (r.More && r.Peek < 0x80)
        {
            string name = r.Chars(r.U8());
            // Parameter status flags are ignored, so output parameters are never sent back; SQL
            // Server returns them in RETURNVALUE tokens.
            r.U8(); // status flags
            values.Add((name, r.Value()));
        }
        // Only sp_executesql is served; SQL Server runs any stored procedure by name or id.
        if (!proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) || values.Count == 0 || values[0].Value is not string sql)
            throw new NotSupportedException($"procedure {proc} not supported");
        var pars = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        foreach (var (name, value) in values.Skip(2)) pars[name] = value;
        Batch(sql, pars, w);
    }

    void Batch(string text, Dictionary<string, object> pars, TokenWriter w)
    {
        bool rpc = pars != null, failed = false;
        int token = rpc ? DONEINPROC : DONE, lastDone = -1;
        // Every session's batches run one at a time under a single shared lock, whereas SQL Server
        // runs sessions concurrently under row and table locks.
        lock (Program.DbLock)
        {
            foreach (var stmt in Sql.Split(text))
            {
                try
                {
                    string sql = Sql.Translate(stmt, out var names);
                    if (sql == null) continue;
                    using var cmd = db.CreateCommand();
                    cmd.CommandText = sql;
                    foreach (var n in names)
                        if (pars != null && pars.TryGetValue(n, out var v)) cmd.Parameters.AddWithValue(n, v ?? DBNull.Value);
                    using var reader = cmd.ExecuteReader();
                    lastDone = Results(reader, w, token, Sql.CommandCode(sql));
                }
                catch (Exception e)
                {
                    w.Error(e.Message);
                    w.Done(token, ERROR, 0, 0);
                    failed = true;
                    break;
                }
            }
        }
        if (rpc)
        {
            w.U8(0x79); // RETURNSTATUS
            w.I32(0);
            w.Done(DONEPROC, failed ? ERROR : 0, 0xE0, 0);
        }
        else if (!failed && lastDone >= 0) w.ClearMore(lastDone);
        else if (!failed) w.Done(DONE, 0, 0, 0);
    }

    // Writes one statement's result set (COLMETADATA, ROWs) or row count, returns where its DONE status is.
    static int Results(SqliteDataReader r, TokenWriter w, int token, int cmd)
    {
        int n = r.FieldCount;
        if (n == 0)
        {
            while (r.Read()) { }
            return cmd == 0 ? w.Done(token, MORE, 0, 0) : w.Done(token, MORE | COUNT, cmd, Math.Max(0, r.RecordsAffected));
        }
        var decl = new string[n];
        for (int i = 0; i < n; i++) decl[i] = r.GetDataTypeName(i);
        var rows = new List<object[]>();
        while (r.Read())
        {
            var row = new object[n];
            r.GetValues(row);
            rows.Add(row);
        }
        w.U8(0x81);
        w.U16(n);
        var kinds = new Kind[n];
        for (int i = 0; i < n; i++)
        {
            kinds[i] = KindOf(decl[i], rows, i);
            w.I32(0);  // user type
            // Every column is flagged nullable whatever the schema says; SQL Server sends each
            // column's real nullability.
            w.U16(1);  // nullable
            TypeInfo(w, kinds[i]);
            var name = System.Text.RegularExpressions.Regex.Replace(r.GetName(i), @":\d+$", "");
            w.BVarChar(name.Length > 128 ? name[..128] : name);
        }
        foreach (var row in rows)
        {
            w.U8(0xD1);
            for (int i = 0; i < n; i++) Value(w, kinds[i], row[i]);
        }
        return w.Done(token, MORE | COUNT, 0xC1, rows.Count);
    }

    // Declared column type when there is one; for expressions Microsoft.Data.Sqlite reports the
    // storage class in capitals, and the type is taken from the values.
    static Kind KindOf(string decl, List<object[]> rows, int i)
    {
        var vals = rows.Select(r => r[i]).Where(v => v is not DBNull).ToList();
        bool big = vals.Any(v => v is string s && s.Length > 4000);
        if (decl is not ("INTEGER" or "REAL" or "TEXT" or "BLOB"))
        {
            string t = decl.Trim('[', ']').ToLowerInvariant();
            // smallint and tinyint go out as 4-byte integers; SQL Server sends them at their own
            // widths of 2 and 1 bytes.
            if (t is "int" or "integer" or "smallint" or "tinyint") return Kind.Int;
            if (t == "bigint") return Kind.BigInt;
            if (t == "bit") return Kind.Bit;
            // date and datetime2 are sent as the 8-byte datetime type, and decimal, numeric and
            // money as float below, where SQL Server uses their own types.
            if (t is "datetime" or "smalldatetime" or "date" or "datetime2") return Kind.DateTime;
            if (t is "float" or "real" or "double" or "decimal" or "numeric" or "money") return Kind.Float;
            if (t.Contains("char") || t.Contains("text")) return big ? Kind.NVarCharMax : Kind.NVarChar;
            if (t.Contains("binary") || t is "image" or "blob") return Kind.VarBinary;
        }
        if (vals.Count == 0) return Kind.NVarChar;
        if (vals.All(v => v is long)) return vals.All(v => (long)v is >= int.MinValue and <= int.MaxValue) ? Kind.Int : Kind.BigInt;
        if (vals.All(v => v is long or double)) return Kind.Float;
        if (vals.All(v => v is byte[])) return Kind.VarBinary;
        if (vals.All(v => v is string s && Sql.StoredDate.IsMatch(s))) return Kind.DateTime;
        return big ? Kind.NVarCharMax : Kind.NVarChar;
    }

    static void TypeInfo(TokenWriter w, Kind k)
    {
        switch (k)
        {
            case Kind.Int: w.U8(0x26); w.U8(4); break;
            case Kind.BigInt: w.U8(0x26); w.U8(8); break;
            case Kind.Bit: w.U8(0x68); w.U8(1); break;
            case Kind.Float: w.U8(0x6D); w.U8(8); break;
            case Kind.DateTime: w.U8(0x6F); w.U8(8); break;
            // Every short text column is described as nvarchar(4000) whatever its declared length;
            // SQL Server reports the declared length.
            case Kind.NVarChar: w.U8(0xE7); w.U16(8000); w.Bytes(Collation); break;
            case Kind.NVarCharMax: w.U8(0xE7); w.U16(0xFFFF); w.Bytes(Collation); break;
            case Kind.VarBinary: w.U8(0xA5); w.U16(0xFFFF); break;
        }
    }

    static void Value(TokenWriter w, Kind k, object v)
    {
        var inv = CultureInfo.InvariantCulture;
        DateTime? date = k == Kind.DateTime ? Sql.ParseDate(v) : null;
        if (v is DBNull || (k == Kind.DateTime && date == null))
        {
            if (k == Kind.NVarChar) w.U16(0xFFFF);
            else if (k is Kind.NVarCharMax or Kind.VarBinary) w.I64(-1);
            else w.U8(0);
            return;
        }
        switch (k)
        {
            case Kind.Int: w.U8(4); w.I32((int)ToLong(v)); break;
            case Kind.BigInt: w.U8(8); w.I64(ToLong(v)); break;
            case Kind.Bit: w.U8(1); w.U8(ToLong(v) != 0 ? 1 : 0); break;
            case Kind.Float: w.U8(8); w.I64(BitConverter.DoubleToInt64Bits(v is string s ? double.Parse(s, inv) : Convert.ToDouble(v, inv))); break;
            case Kind.DateTime:
                var d = date.Value;
                int days = (d.Date - new DateTime(1900, 1, 1)).Days;
                long ticks = (long)Math.Round(d.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond);
                if (ticks >= 25920000) { days++; ticks = 0; }
                w.U8(8); w.I32(days); w.I32((int)ticks);
                break;
            case Kind.NVarChar:
                var b = Encoding.Unicode.GetBytes(Convert.ToString(v, inv));
                w.U16(b.Length); w.Bytes(b);
                break;
            default: // PLP: total length, one chunk, terminator
                var p = v as byte[] ?? Encoding.Unicode.GetBytes(Convert.ToString(v, inv));
                w.I64(p.Length);
                if (p.Length > 0) { w.I32(p.Length); w.Bytes(p); }
                w.I32(0);
                break;
        }
    }

    static long ToLong(object v) => v switch
    {
        long l => l,
        double d => (long)d,
        string s when bool.TryParse(s, out var b) => b ? 1 : 0,
        string s => (long)double.Parse(s, CultureInfo.InvariantCulture),
        _ => Convert.ToInt64(v),
    };
}

// Token stream being built for one response (little-endian).
sealed class TokenWriter
{
    readonly MemoryStream ms = new();
    public int Pos => (int)ms.Position;
    public void U8(int v) => ms.WriteByte((byte)v);
    public void U16(int v) { U8(v); U8(v >> 8); }
    public void I32(int v) { U16(v); U16(v >> 16); }
    public void I64(long v) { I32((int)v); I32((int)(v >> 32)); }
    public void Bytes(byte[] b) => ms.Write(b);
    public void BVarChar(string s) { U8(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public void UsVarChar(string s) { U16(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public byte[] ToArray() => ms.ToArray();
    public void ClearMore(int at) => ms.GetBuffer()[at] &= 0xFE;

    public void Token(int type, Action body)
    {
        U8(type);
        int at = Pos;
        U16(0);
        body();
        int end = Pos;
        ms.Position = at;
        U16(end - at - 2);
        ms.Position = end;
    }

    public int Done(int token, int status, int cmd, long count)
    {
        U8(token);
        int at = Pos;
        U16(status); U16(cmd); I64(count);
        return at;
    }

    public void Error(string message) => Token(0xAA, () =>
    {
        I32(50000); U8(1); U8(16);
        UsVarChar(message.Length > 4000 ? message[..4000] : message);
        BVarChar("SqlServer"); BVarChar(""); I32(1);
    });
}

// Reads the parameters of an RPC request.
sealed class Reader
{
    static readonly Encoding Ansi = Encoding.GetEncoding(1252);
    readonly byte[] d;
    int p;
    public Reader(byte[] d, int p) { this.d = d; this.p = p; }
    public bool More => p < d.Length;
    public int Peek => d[p];
    public int U8() => d[p++];
    public int U16() { p += 2; return BitConverter.ToUInt16(d, p - 2); }
    public int I32() { p += 4; return BitConverter.ToInt32(d, p - 4); }
    public byte[] Take(int n) { p += n; return d.AsSpan(p - n, n).ToArray(); }
    public string Chars(int n) => Encoding.Unicode.GetString(Take(n * 2));

    public object Value()
    {
        int t = U8();
        switch (t)
        {
            case 0x26: case 0x68: case 0x6D: case 0x6F: case 0x6E: case 0x24: // INTN BITN FLTN DATETIMN MONEYN GUID
            {
                U8();
                int n = U8();
                if (n == 0) return null;
                var b = Take(n);
                if (t == 0x26) return n switch { 1 => b[0], 2 => BitConverter.ToInt16(b), 4 => BitConverter.ToInt32(b), _ => BitConverter.ToInt64(b) };
                if (t == 0x68) return b[0] != 0 ? 1L : 0L;
                if (t == 0x6D) return n == 4 ? BitConverter.ToSingle(b) : BitConverter.ToDouble(b);
                if (t == 0x24) return new Guid(b).ToString();
                if (t == 0x6E) return n == 4 ? BitConverter.ToInt32(b) / 10000.0 : ((long)BitConverter.ToInt32(b) << 32 | BitConverter.ToUInt32(b, 4)) / 10000.0;
                var day = new DateTime(1900, 1, 1);
                return Sql.Stored(n == 4
                    ? day.AddDays(BitConverter.ToUInt16(b)).AddMinutes(BitConverter.ToUInt16(b, 2))
                    : day.AddDays(BitConverter.ToInt32(b)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) * 10 / 3.0)));
            }
            case 0x6A: case 0x6C: // DECIMALN NUMERICN
            {
                U8(); U8();
                int scale = U8(), n = U8();
                if (n == 0) return null;
                var b = Take(n);
                var m = new int[3];
                for (int i = 1; i < n && i <= 12; i++) m[(i - 1) / 4] |= b[i] << (8 * ((i - 1) % 4));
                return (double)new decimal(m[0], m[1], m[2], b[0] == 0, (byte)scale);
            }
            case 0x28: // DATEN
            {
                if (U8() == 0) return null;
                var b = Take(3);
                return Sql.Stored(DateTime.MinValue.AddDays(b[0] | b[1] << 8 | b[2] << 16));
            }
            case 0x2A: // DATETIME2N
            {
                int scale = U8(), n = U8();
                if (n == 0) return null;
                var b = Take(n);
                long units = 0;
                for (int i = n - 4; i >= 0; i--) units = units << 8 | b[i];
                long ticks = units * (long)Math.Pow(10, 7 - scale);
                return Sql.Stored(DateTime.MinValue.AddDays(b[n - 3] | b[n - 2] << 8 | b[n - 1] << 16).AddTicks(ticks));
            }
            case 0xA7: case 0xAF: case 0xE7: case 0xEF: case 0xA5: case 0xAD: // (N)VARCHAR, (N)CHAR, VARBINARY, BINARY
            {
                int max = U16();
                bool text = t != 0xA5 && t != 0xAD;
                if (text) Take(5); // collation
                byte[] b;
                if (max == 0xFFFF) b = Plp();
                else { int n = U16(); b = n == 0xFFFF ? null : Take(n); }
                if (b == null) return null;
                return t is 0xE7 or 0xEF ? Encoding.Unicode.GetString(b) : text ? Ansi.GetString(b) : b;
            }
            case 0x23: case 0x63: case 0x22: // TEXT NTEXT IMAGE
            {
                I32();
                if (t != 0x22) Take(5);
                int n = I32();
                if (n == -1) return null;
                var b = Take(n);
                return t == 0x63 ? Encoding.Unicode.GetString(b) : t == 0x23 ? Ansi.GetString(b) : b;
            }
            default: throw new NotSupportedException($"parameter type 0x{t:X2} not supported");
        }
    }

    byte[] Plp()
    {
        long total = BitConverter.ToInt64(Take(8));
        if (total == -1) return null;
        var ms = new MemoryStream();
        for (int n; (n = I32()) != 0;) ms.Write(Take(n));
        return ms.ToArray();
    }
}
