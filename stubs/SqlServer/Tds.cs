// Stands in for Microsoft SQL Server for the project's tests and local runs:
// one TDS 7.4 session (PRELOGIN without encryption, LOGIN7, SQL batches, RPC sp_executesql,
// transaction manager requests, attention) over a SQLite connection.
using System.Globalization;
using System.Net.Sockets;
using System.Numerics;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

/// <summary>
/// Answers one client in message order and builds each reply whole in memory before sending it, so
/// unlike SQL Server no row reaches the client before its result is fully read, and an attention
/// sent during a batch is read only after the batch ends and is acknowledged without cancelling
/// anything.
/// </summary>
sealed class Session
{
    const int More = 0x01, Error = 0x02, Count = 0x10;
    static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 }; // SQL_Latin1_General_CP1_CI_AS
    static readonly DateTime Epoch1900 = new(1900, 1, 1);
    static long tranIds;
    readonly TcpClient client;
    readonly NetworkStream net;
    readonly string dir;
    SqliteConnection db;
    string dbName;
    bool browse; // SET NO_BROWSETABLE ON in this batch: the client asks for each column's base table and key (CommandBehavior.KeyInfo)
    int packetSize = 4096, nextSize = 4096, packetId;

    public Session(TcpClient c, string dataDir) { client = c; net = c.GetStream(); dir = dataDir; }

    public static SqliteConnection Open(string dir, string name)
    {
        var c = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = Path.Combine(dir, name + ".db"), Pooling = false }.ToString());
        c.Open();
        c.CreateFunction("databases", () => System.Text.Json.JsonSerializer.Serialize(Directory.GetFiles(dir, "*.db").Select(Path.GetFileNameWithoutExtension).Order()));
        using var k = c.CreateCommand();
        k.CommandText = "PRAGMA journal_mode=WAL";
        k.ExecuteNonQuery();
        return c;
    }

    public void Run()
    {
        try
        {
            while (Read(out int type, out int status) is byte[] msg)
            {
                var w = new W();
                // On a reset-connection flag the stub only rolls back an open transaction, while
                // SQL Server's reset also drops temporary tables and restores most SET options.
                if ((status & 0x08) != 0 && db != null && SQLitePCL.raw.sqlite3_get_autocommit(db.Handle) == 0) Exec("ROLLBACK");
                try
                {
                    switch (type)
                    {
                        case 0x12: Prelogin(w); break;
                        case 0x10: Login(msg, w); break;
                        case 0x01: Execute(Encoding.Unicode.GetString(msg, BitConverter.ToInt32(msg, 0), msg.Length - BitConverter.ToInt32(msg, 0)), null, w, false, false); break;
                        case 0x03: Rpc(msg, w); break;
                        case 0x0E: Transaction(msg, w); break;
                        case 0x06: w.Done(0xFD, 0x20, 0, 0); break;
                    }
                }
                catch (Exception ex) when (ex is not IOException)
                {
                    w.S.SetLength(0);
                    // Every failure is reported as error 50000 at severity 16 with the SQLite or
                    // .NET exception text, where SQL Server sends its own error number and
                    // message.
                    w.Error(50000, ex.Message);
                    w.Done(0xFD, Error, 0, 0);
                }
                Send(w.S.ToArray());
                packetSize = nextSize;
            }
        }
        catch (IOException) { }
        catch (Exception ex) { Console.Error.WriteLine(ex); }
        finally { db?.Dispose(); client.Dispose(); }
    }

    // Reads one message (all packets up to EOM); null when the client has gone.
    byte[] Read(out int type, out int status)
    {
        var ms = new MemoryStream();
        var h = new byte[8];
        type = status = 0;
        do
        {
            if (!Fill(h)) return null;
            type = h[0];
            status |= h[1];
            var body = new byte[(h[2] << 8 | h[3]) - 8];
            if (!Fill(body)) return null;
            ms.Write(body);
        } while ((h[1] & 1) == 0);
        return ms.ToArray();
    }

    bool Fill(byte[] b)
    {
        for (int n = 0, r; n < b.Length; n += r)
            if ((r = net.Read(b, n, b.Length - n)) == 0) return false;
        return true;
    }

    void Send(byte[] data)
    {
        int max = packetSize - 8;
        for (int off = 0; off < data.Length; off += max)
        {
            int n = Math.Min(max, data.Length - off);
            var p = new byte[n + 8];
            p[0] = 4;
            p[1] = (byte)(off + n >= data.Length ? 1 : 0);
            p[2] = (byte)((n + 8) >> 8);
            p[3] = (byte)(n + 8);
            p[6] = (byte)++packetId;
            Array.Copy(data, off, p, 8, n);
            net.Write(p);
        }
    }

    void Prelogin(W w)
    {
        // options: VERSION, ENCRYPTION (NOT_SUP), INSTOPT, THREADID, MARS (off); data follows the 26-byte option table
        int[][] opts = { new[] { 0, 6 }, new[] { 1, 1 }, new[] { 2, 1 }, new[] { 3, 4 }, new[] { 4, 1 } };
        int off = 26;
        foreach (var o in opts) { w.B(o[0]); w.B(off >> 8); w.B(off); w.B(0); w.B(o[1]); off += o[1]; }
        w.B(0xFF);
        w.Raw(new byte[] { 11, 0, 0x0B, 0xB8, 0, 0, 2, 0, 0, 0, 0, 0, 0 });
    }

    void Login(byte[] m, W w)
    {
        string Field(int at) => Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, at), BitConverter.ToUInt16(m, at + 2) * 2);
        // Only the database name is read: user name and password are not checked, and a database
        // with no file is created empty instead of being refused as on SQL Server.
        string name = Field(68);
        if (name.Length == 0) name = "master";
        db = Open(dir, dbName = name);
        int size = Math.Clamp(BitConverter.ToInt32(m, 8), 512, 32767);
        w.Env(1, [.. BV(name), .. BV("master")]);
        w.Env(7, [5, .. Collation, 0]);
        const string prog = "Microsoft SQL Server";
        w.B(0xAD); w.U16(1 + 4 + 1 + prog.Length * 2 + 4);
        w.B(1); w.Raw(new byte[] { 0x74, 0, 0, 4 }); w.BStr(prog); w.Raw(new byte[] { 11, 0, 0x0B, 0xB8 });
        w.Env(4, [.. BV(size.ToString()), .. BV(packetSize.ToString())]);
        w.Done(0xFD, 0, 0, 0);
        nextSize = size;
    }

    static byte[] BV(string s) => [(byte)s.Length, .. Encoding.Unicode.GetBytes(s)];

    void Exec(string sql)
    {
        using var c = db.CreateCommand();
        c.CommandText = sql;
        c.ExecuteNonQuery();
    }

    void Transaction(byte[] m, W w)
    {
        int type = BitConverter.ToUInt16(m, BitConverter.ToInt32(m, 0));
        var id = BitConverter.GetBytes(Interlocked.Increment(ref tranIds));
        // deferred: as on SQL Server, a transaction that has written nothing blocks no other connection
        if (type == 5) { Exec("BEGIN"); w.Env(8, [8, .. id, 0]); }
        else if (type == 7 || type == 8)
        {
            if (SQLitePCL.raw.sqlite3_get_autocommit(db.Handle) == 0) Exec(type == 7 ? "COMMIT" : "ROLLBACK");
            w.Env(type + 2, [0, 8, .. id]);
        }
        w.Done(0xFD, 0, 0, 0);
    }

    void Rpc(byte[] m, W w)
    {
        int p = BitConverter.ToInt32(m, 0);
        while (p < m.Length)
        {
            int n = BitConverter.ToUInt16(m, p);
            string name = n == 0xFFFF ? (BitConverter.ToUInt16(m, p + 2) == 10 ? "sp_executesql" : "#" + BitConverter.ToUInt16(m, p + 2)) : Encoding.Unicode.GetString(m, p + 2, n * 2);
            p += n == 0xFFFF ? 6 : 4 + n * 2;
            var args = new List<(string Name, object Value)>();
            while (p < m.Length && m[p] < 0xFE)
            {
                string pn = Encoding.Unicode.GetString(m, p + 1, m[p] * 2);
                p += 2 + m[p] * 2;
                args.Add((pn, Value(m, ref p)));
            }
            bool more = p < m.Length && p++ > 0;
            // Only sp_executesql is run here; any other procedure, which SQL Server would execute,
            // gets error 2812.
            if (Regex.IsMatch(name, @"^(\[?sys\]?\.)?\[?sp_executesql\]?$", RegexOptions.IgnoreCase))
            {
                var pars = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
                // The parameter declaration string is skipped and no RETURNVALUE tokens are sent,
                // so an output parameter gets no value back from the stub, unlike SQL Server.
                foreach (var a in args.Skip(2)) pars[a.Name] = a.Value;
                Execute((string)args[0].Value, pars, w, true, more);
            }
            else
            {
                w.Error(2812, $"Could not find stored procedure '{name}'.");
                w.Done(0xFE, Error | (more ? More : 0), 0, 0);
            }
        }
    }

    // Reads one RPC parameter's TYPE_INFO and value.
    static object Value(byte[] m, ref int p)
    {
        int t = m[p++];
        switch (t)
        {
            case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x24: // INTN BITN FLTN MONEYN DATETIMN GUID
            {
                int n = m[++p]; p += 1 + n;
                if (n == 0) return null;
                var s = m.AsSpan(p - n, n);
                long i = n == 1 ? s[0] : n == 2 ? BitConverter.ToInt16(s) : n == 4 ? BitConverter.ToInt32(s) : n == 8 ? BitConverter.ToInt64(s) : 0;
                return t switch
                {
                    0x26 => n == 1 ? (byte)i : n == 2 ? (short)i : n == 4 ? (int)i : i,
                    0x68 => i != 0,
                    0x6D => n == 4 ? BitConverter.ToSingle(s) : BitConverter.ToDouble(s),
                    0x6E => (n == 4 ? i : (long)BitConverter.ToInt32(s) << 32 | BitConverter.ToUInt32(s[4..])) / 10000m,
                    0x6F => n == 4 ? Epoch1900.AddDays(BitConverter.ToUInt16(s)).AddMinutes(BitConverter.ToUInt16(s[2..]))
                                   : Epoch1900.AddDays(BitConverter.ToInt32(s)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(s[4..]) * 10 / 3.0)),
                    _ => new Guid(s),
                };
            }
            case 0x6A: case 0x6C: // DECIMALN NUMERICN
            {
                int scale = m[p + 2], n = m[p + 3];
                p += 4 + n;
                if (n == 0) return null;
                var v = (decimal)new BigInteger(m.AsSpan(p - n + 1, n - 1), true) / Pow10(scale);
                return m[p - n] == 1 ? v : -v;
            }
            case 0x28: case 0x29: case 0x2A: case 0x2B: // DATEN TIMEN DATETIME2N DATETIMEOFFSETN
            {
                int scale = t == 0x28 ? 0 : m[p++], n = m[p++];
                p += n;
                if (n == 0) return null;
                int tl = t == 0x28 ? 0 : scale <= 2 ? 3 : scale <= 4 ? 4 : 5, at = p - n;
                long time = 0;
                for (int k = tl - 1; k >= 0; k--) time = time << 8 | m[at + k];
                var ticks = TimeSpan.FromTicks(time * (long)Math.Pow(10, 7 - scale));
                if (t == 0x29) return ticks;
                var d = DateTime.MinValue.AddDays(m[at + tl] | m[at + tl + 1] << 8 | m[at + tl + 2] << 16) + ticks;
                // The offset is added to the UTC time and then dropped, so a datetimeoffset
                // parameter arrives as a plain local DateTime, while SQL Server keeps the offset.
                return t == 0x2B ? d.AddMinutes(BitConverter.ToInt16(m, at + tl + 3)) : d;
            }
            case 0xE7: case 0xEF: case 0xA7: case 0xAF: case 0xA5: case 0xAD: case 0x63: case 0x23: case 0x22:
            {
                bool lng = t is 0x63 or 0x23 or 0x22;
                long max = lng ? BitConverter.ToInt32(m, p) : BitConverter.ToUInt16(m, p);
                p += (lng ? 4 : 2) + (t is 0xA5 or 0xAD or 0x22 ? 0 : 5);
                byte[] data;
                if (max == 0xFFFF && !lng)
                {
                    long total = BitConverter.ToInt64(m, p);
                    p += 8;
                    if (total == -1) return null;
                    var ms = new MemoryStream();
                    for (int c; (c = BitConverter.ToInt32(m, p)) != 0; p += 4 + c) ms.Write(m, p + 4, c);
                    p += 4;
                    data = ms.ToArray();
                }
                else
                {
                    int n = lng ? BitConverter.ToInt32(m, p) : BitConverter.ToUInt16(m, p);
                    p += lng ? 4 : 2;
                    if (n == -1 || (!lng && n == 0xFFFF)) return null;
                    data = m[p..(p + n)];
                    p += n;
                }
                return t is 0xA5 or 0xAD or 0x22 ? data : t is 0xE7 or 0xEF or 0x63 ? Encoding.Unicode.GetString(data) : Encoding.Latin1.GetString(data);
            }
        }
        // Any other parameter type, such as a table-valued or xml parameter that SQL Server
        // accepts, ends the request with an error here.
        throw new NotSupportedException($"TDS parameter type 0x{t:X2}");
    }

    static decimal Pow10(int n) { decimal d = 1; while (n-- > 0) d *= 10; return d; }

    // Runs a batch: one result set per SELECT, a DONE per statement, a final DONE (or DONEPROC for RPC).
    void Execute(string sql, Dictionary<string, object> pars, W w, bool rpc, bool more)
    {
        int tok = rpc ? 0xFF : 0xFD;
        long start = w.S.Length;
        try
        {
            SqliteCommand Command(string q)
            {
                var cmd = db.CreateCommand();
                cmd.CommandText = q;
                foreach (Match m in Regex.Matches(q, @"@\w+"))
                    if (pars != null && pars.TryGetValue(m.Value, out var v) && !cmd.Parameters.Contains(m.Value))
                        cmd.Parameters.AddWithValue(m.Value, v switch
                        {
                            null => DBNull.Value,
                            DateTime d => d.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture),
                            bool b => b ? 1 : 0,
                            Guid g => g.ToString().ToUpperInvariant(),
                            decimal d => (double)d,
                            _ => v,
                        });
                return cmd;
            }
            var list = TSql.Split(sql);
            browse = false;
            for (int i = 0; i < list.Count; i++)
            {
                start = w.S.Length;
                browse |= Regex.IsMatch(list[i], @"^SET\s+NO_BROWSETABLE\s+ON\b", RegexOptions.IgnoreCase);
                if (TSql.If(list[i], dbName) is var (test, body))
                {
                    using var t = Command(test);
                    if (Convert.ToInt64(t.ExecuteScalar()) == 1) list.InsertRange(i + 1, TSql.Split(body));
                    continue;
                }
                var q = TSql.Translate(list[i], dbName);
                if (q == null) continue;
                using var cmd = Command(q);
                if (Regex.IsMatch(q, @"^(INSERT|UPDATE|DELETE)\b", RegexOptions.IgnoreCase) && !Regex.IsMatch(q, @"\bRETURNING\b", RegexOptions.IgnoreCase))
                    w.Done(tok, More | Count, 0, cmd.ExecuteNonQuery());
                else
                {
                    using var r = cmd.ExecuteReader();
                    if (r.FieldCount == 0) w.Done(tok, More, 0, 0);
                    else w.Done(tok, More | Count, 0xC1, Result(r, w));
                }
            }
            w.Done(rpc ? 0xFE : 0xFD, more ? More : 0, 0, 0);
        }
        catch (Exception ex)
        {
            // An error drops the failing statement's output and skips the rest of the batch,
            // keeping earlier statements' effects; on SQL Server many errors end only the failing
            // statement and the batch goes on.
            w.S.SetLength(start);
            w.Error(50000, ex.Message);
            w.Done(rpc ? 0xFE : 0xFD, Error | (more ? More : 0), 0, 0);
        }
    }

    enum K { Int1, Int2, Int4, Int8, Bit, Float, Dec, Date, Guid, Bin, Str, Max }

    // Writes COLMETADATA and the rows of one result; returns the row count.
    long Result(SqliteDataReader r, W w)
    {
        int n = r.FieldCount;
        var decl = new string[n];
        for (int i = 0; i < n; i++)
        {
            try { decl[i] = r.GetDataTypeName(i).ToUpperInvariant(); } catch (InvalidOperationException) { decl[i] = ""; }
        }
        var schema = browse || decl.Any(d => Regex.IsMatch(d, "DECIMAL|NUMERIC")) ? r.GetSchemaTable() : null;
        bool Flag(int i, string c) => schema.Rows[i][c] is true;
        var rows = new List<object[]>();
        while (r.Read()) { var a = new object[n]; r.GetValues(a); rows.Add(a); }
        var kinds = new K[n];
        var scales = new int[n];
        w.B(0x81); w.U16(n);
        for (int i = 0; i < n; i++)
        {
            string d = decl[i];
            var vals = rows.Select(x => x[i]).Where(x => x is not DBNull).ToList();
            K k = d switch
            {
                "BIGINT" => K.Int8, "INT" => K.Int4, "SMALLINT" => K.Int2, "TINYINT" => K.Int1, "BIT" => K.Bit,
                "FLOAT" or "DOUBLE" => K.Float,
                "DECIMAL" or "NUMERIC" or "MONEY" or "SMALLMONEY" => K.Dec,
                "DATETIME" or "DATE" or "SMALLDATETIME" or "DATETIME2" => K.Date,
                "UNIQUEIDENTIFIER" => K.Guid,
                "VARBINARY" or "BINARY" or "IMAGE" => K.Bin,
                _ when d is "INTEGER" or "REAL" or "TEXT" or "BLOB" or "" => vals.Count == 0 ? (d == "INTEGER" ? K.Int4 : d == "REAL" ? K.Float : K.Str)
                    : vals.All(x => x is string t && Regex.IsMatch(t, @"^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\.\d{3}$")) ? K.Date
                    : vals.Any(x => x is string) ? K.Str
                    : vals.Any(x => x is byte[]) ? K.Bin : vals.Any(x => x is double) ? K.Float
                    : vals.All(x => (long)x is >= int.MinValue and <= int.MaxValue) ? K.Int4 : K.Int8,
                _ => K.Str,
            };
            if (k == K.Str && vals.Any(x => Convert.ToString(x, CultureInfo.InvariantCulture).Length > 4000)) k = K.Max;
            if (k == K.Dec) scales[i] = d.Contains("MONEY") ? 4 : Scale(schema.Rows[i]);
            kinds[i] = k;
            // Every column is reported nullable, and types come from a fixed set (strings as
            // nvarchar, dates as datetime, money and decimals as decimal of precision 38) rather
            // than the declared types, lengths and nullability SQL Server reports.
            w.I32(0); w.U16(!browse ? 1 : Flag(i, "IsAutoIncrement") ? 0x11 : 0x05); // nullable; in browse mode identity or read/write
            switch (k)
            {
                case K.Int1: case K.Int2: case K.Int4: case K.Int8: w.B(0x26); w.B(Size(k)); break;
                case K.Bit: w.B(0x68); w.B(1); break;
                case K.Float: w.B(0x6D); w.B(8); break;
                case K.Dec: w.B(0x6A); w.B(17); w.B(38); w.B(scales[i]); break;
                case K.Date: w.B(0x6F); w.B(8); break;
                case K.Guid: w.B(0x24); w.B(16); break;
                case K.Bin: w.B(0xA5); w.U16(0xFFFF); break;
                default: w.B(0xE7); w.U16(k == K.Max ? 0xFFFF : 8000); w.Raw(Collation); break;
            }
            w.BStr(r.GetName(i));
        }
        if (browse)
        {
            // TABNAME (the tables by number) and COLINFO (each column's table number, key and base name)
            var tables = Enumerable.Range(0, n).Select(i => schema.Rows[i]["BaseTableName"] as string).Where(t => !string.IsNullOrEmpty(t)).Distinct().ToList();
            var body = new W();
            foreach (var t in tables) { body.B(1); body.U16(t.Length); body.Raw(Encoding.Unicode.GetBytes(t)); }
            w.B(0xA4); w.U16((int)body.S.Length); w.Raw(body.S.ToArray());
            body = new W();
            for (int i = 0; i < n; i++)
            {
                int t = tables.IndexOf(schema.Rows[i]["BaseTableName"] as string) + 1;
                string bc = schema.Rows[i]["BaseColumnName"] as string ?? "";
                bool other = t > 0 && bc != r.GetName(i);
                body.B(i + 1); body.B(t); body.B((t == 0 ? 0x04 : 0) | (Flag(i, "IsKey") ? 0x08 : 0) | (other ? 0x20 : 0));
                if (other) body.BStr(bc);
            }
            w.B(0xA5); w.U16((int)body.S.Length); w.Raw(body.S.ToArray());
        }
        foreach (var row in rows)
        {
            w.B(0xD1);
            for (int i = 0; i < n; i++)
            {
                object v = row[i];
                K k = kinds[i];
                if (v is DBNull)
                {
                    if (k == K.Str) w.U16(0xFFFF);
                    else if (k is K.Max or K.Bin) w.I64(-1);
                    else w.B(0);
                    continue;
                }
                switch (k)
                {
                    case K.Int1: case K.Int2: case K.Int4: case K.Int8:
                        long l = Convert.ToInt64(v, CultureInfo.InvariantCulture);
                        w.B(Size(k)); for (int b = 0; b < Size(k); b++) w.B((int)(l >> (8 * b)));
                        break;
                    case K.Bit: w.B(1); w.B(v is string s ? (s == "1" || s.Equals("true", StringComparison.OrdinalIgnoreCase) ? 1 : 0) : Convert.ToDouble(v) != 0 ? 1 : 0); break;
                    case K.Float: w.B(8); w.I64(BitConverter.DoubleToInt64Bits(Convert.ToDouble(v, CultureInfo.InvariantCulture))); break;
                    case K.Dec:
                        var dec = Math.Round(Convert.ToDecimal(v, CultureInfo.InvariantCulture), scales[i]);
                        var mag = ((BigInteger)(Math.Abs(dec) * Pow10(scales[i]))).ToByteArray(true);
                        w.B(17); w.B(dec < 0 ? 0 : 1); w.Raw(mag); w.Raw(new byte[16 - mag.Length]);
                        break;
                    case K.Date:
                        var dt = v is string ds ? DateTime.Parse(ds, CultureInfo.InvariantCulture) : Convert.ToDateTime(v);
                        long days = (dt.Date - Epoch1900).Days, t300 = (long)Math.Round(dt.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond);
                        if (t300 >= 300L * 86400) { days++; t300 = 0; }
                        w.B(8); w.I32(days); w.I32(t300);
                        break;
                    case K.Guid: w.B(16); w.Raw((v is byte[] gb ? new Guid(gb) : Guid.Parse((string)v)).ToByteArray()); break;
                    default:
                        var data = v as byte[] ?? Encoding.Unicode.GetBytes(Convert.ToString(v, CultureInfo.InvariantCulture));
                        if (k == K.Str) { w.U16(data.Length); w.Raw(data); break; }
                        w.I64(data.Length);
                        if (data.Length > 0) { w.I32(data.Length); w.Raw(data); }
                        w.I32(0);
                        break;
                }
            }
        }
        return rows.Count;
    }

    static int Size(K k) => k switch { K.Int1 => 1, K.Int2 => 2, K.Int4 => 4, _ => 8 };

    // Scale of a DECIMAL(p,s) column, from the table's declared type; 4 when it declares none.
    int Scale(System.Data.DataRow col)
    {
        using var c = db.CreateCommand();
        c.CommandText = "SELECT type FROM pragma_table_info($t) WHERE name = $c";
        c.Parameters.AddWithValue("$t", col["BaseTableName"]);
        c.Parameters.AddWithValue("$c", col["BaseColumnName"]);
        var m = Regex.Match(c.ExecuteScalar() as string ?? "", @"\(\s*\d+\s*(,\s*(\d+)\s*)?\)");
        return !m.Success ? 4 : m.Groups[2].Success ? int.Parse(m.Groups[2].Value) : 0;
    }
}

// Token writer: little-endian integers and the TDS string forms.
sealed class W
{
    public readonly MemoryStream S = new();
    public void B(int b) => S.WriteByte((byte)b);
    public void U16(int v) { B(v); B(v >> 8); }
    public void I32(long v) { U16((int)v); U16((int)(v >> 16)); }
    public void I64(long v) { I32(v); I32(v >> 32); }
    public void Raw(byte[] b) => S.Write(b);
    public void BStr(string s) { B(s.Length); Raw(Encoding.Unicode.GetBytes(s)); }
    public void Done(int token, int status, int cmd, long rows) { B(token); U16(status); U16(cmd); I64(rows); }
    public void Env(int type, byte[] body) { B(0xE3); U16(body.Length + 1); B(type); Raw(body); }

    public void Error(int number, string msg)
    {
        const string server = "SqlServer";
        B(0xAA); U16(4 + 1 + 1 + 2 + msg.Length * 2 + 1 + server.Length * 2 + 1 + 4);
        I32(number); B(1); B(16);
        U16(msg.Length); Raw(Encoding.Unicode.GetBytes(msg));
        BStr(server); BStr(""); I32(1);
    }
}
