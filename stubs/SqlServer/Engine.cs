// Stand-in for SQL Server for this project: one session per client connection. It parses each T-SQL
// batch with ScriptDom, runs the procedural statements itself and hands every query to PostgreSQL.
using System.Collections.Concurrent;
using System.Globalization;
using System.Text;
using Microsoft.SqlServer.TransactSql.ScriptDom;
using Npgsql;

sealed class TsqlError : Exception
{
    public int Number, Line = 1;
    public TsqlError(int number, string msg) : base(msg) { Number = number; }
}

interface ISink
{
    void Rows(ResultSet rs);
    void Count(ushort cmd, long n);
    void Info(string msg);
    void Env(byte type, byte[] nw, byte[] old);
    void Database(string nw, string old);
}

sealed class Col { public string Name; public char Kind; public int Size, Scale; }
sealed class ResultSet { public List<Col> Cols = new(); public List<object[]> Rows = new(); }

sealed class Var
{
    public DataTypeReference Type; public string PgType; public object Value; public string Sql;
}

sealed class Scope
{
    public Dictionary<string, Var> Vars = new(StringComparer.OrdinalIgnoreCase);
    public Dictionary<string, string> Tables = new(StringComparer.OrdinalIgnoreCase);
    public Dictionary<string, Cursor> Cursors = new(StringComparer.OrdinalIgnoreCase);
}

sealed class Cursor { public SelectStatement Select; public Sql Tr; public List<object[]> Rows; public int Pos; }

sealed class BreakSignal : Exception { }
sealed class ContinueSignal : Exception { }
sealed class ReturnSignal : Exception { }

sealed partial class Session : IDisposable
{
    public static string PgConnString(string db = "sqlserver") =>
        $"Host=127.0.0.1;Port={Environment.GetEnvironmentVariable("SQLSTANDIN_PGPORT") ?? "5433"};Username=postgres;Database={db};" +
        "Pooling=false;Timeout=30;Include Error Detail=true;Command Timeout=0;Options=-c DateStyle=ISO,DMY -c lock_timeout=60000";

    // Column names as the DDL wrote them, by lower-case name (PostgreSQL folds names to lower case).
    public static readonly ConcurrentDictionary<string, string> Names = new();
    static readonly ConcurrentDictionary<string, bool> loadedNames = new();
    static readonly ConcurrentDictionary<int, Session> live = new();

    public readonly NpgsqlConnection Pg;
    public string Database;
    readonly string loginDb;
    public readonly int Spid;
    public bool Lost;
    public Action OnKill;
    bool inTx, batchSp; string txName = ""; byte[] txId; int txGen; int trancount;
    static long txCounter;
    public int FetchStatus = -1; public long RowCount;
    public readonly List<string> CreatedDatabases = new();
    public readonly HashSet<string> IdentityTables = new(StringComparer.OrdinalIgnoreCase);
    int tempSeq;

    public Session(string db, int spid)
    {
        Pg = new NpgsqlConnection(PgConnString());
        Pg.Open();
        Spid = Pg.ProcessID;
        if (!SchemaExists(Pg, db)) { Pg.Dispose(); throw new TsqlError(4060, $"Cannot open database \"{db}\" requested by the login. The login failed."); }
        loginDb = db;
        Use(db);
        live[Spid] = this;
    }

    public void Dispose() { live.TryRemove(Spid, out _); try { Pg.Dispose(); } catch { } }

    public static bool SchemaExists(NpgsqlConnection pg, string db)
    {
        using var c = new NpgsqlCommand("SELECT 1 FROM pg_namespace WHERE nspname = $1", pg);
        c.Parameters.AddWithValue(db.ToLowerInvariant());
        return c.ExecuteScalar() != null;
    }

    void Use(string db)
    {
        string s = db.ToLowerInvariant();
        Raw($"SET search_path = {Q(s)}, tsql, public; SET application_name = {Lit(db)}");
        Database = db;
        if (loadedNames.TryAdd(s, true))
        {
            try
            {
                using var c = new NpgsqlCommand($"SELECT lname, name FROM {Q(s)}.\"tsql$names\"", Pg);
                using var r = c.ExecuteReader();
                while (r.Read()) Names[r.GetString(0)] = r.GetString(1);
            }
            catch (PostgresException) { }
        }
    }

    public static string Q(string id) => "\"" + id.ToLowerInvariant().Replace("\"", "\"\"") + "\"";
    public static string Lit(string s) => "'" + s.Replace("'", "''") + "'";

    public void RegisterName(string name, bool persist = true)
    {
        if (string.IsNullOrEmpty(name) || name == "*") return;
        string l = name.ToLowerInvariant();
        if (Names.TryGetValue(l, out var old) && old == name) return;
        Names[l] = name;
        if (Database == null || !persist) return;
        string t = Q(Database) + ".\"tsql$names\"";
        Raw($"CREATE TABLE IF NOT EXISTS {t} (lname text PRIMARY KEY, name text); " +
            $"INSERT INTO {t} VALUES ({Lit(l)}, {Lit(name)}) ON CONFLICT (lname) DO UPDATE SET name = EXCLUDED.name");
    }

    // ---------- running SQL on PostgreSQL ----------
    public void Raw(string sql)
    {
        try { using var c = new NpgsqlCommand(sql, Pg); c.ExecuteNonQuery(); }
        catch (Exception e) { throw Map(e); }
    }

    public long NonQuery(string sql)
    {
        if (Program.Trace) Console.Error.WriteLine("  pg: " + sql);
        try { using var c = new NpgsqlCommand(sql, Pg); long n = c.ExecuteNonQuery(); RowCount = Math.Max(n, 0); return RowCount; }
        catch (Exception e) { throw Map(e, sql); }
    }

    public object Scalar(string sql)
    {
        if (Program.Trace) Console.Error.WriteLine("  pg: " + sql);
        try { using var c = new NpgsqlCommand(sql, Pg); var v = c.ExecuteScalar(); return v is DBNull ? null : v; }
        catch (Exception e) { throw Map(e, sql); }
    }

    public ResultSet Query(string sql, IList<string> names = null)
    {
        if (Program.Trace) Console.Error.WriteLine("  pg: " + sql);
        var rs = new ResultSet();
        try
        {
            using var c = new NpgsqlCommand(sql, Pg);
            using var r = c.ExecuteReader();
            int n = r.FieldCount;
            if (names != null && names.Contains("*"))
            {
                var l = names.ToList(); int star = l.IndexOf("*");
                if (l.Count(x => x == "*") == 1 && n >= l.Count - 1) { l.RemoveAt(star); l.InsertRange(star, Enumerable.Repeat<string>(null, n - l.Count)); names = l; }
                else names = null;
            }
            while (r.Read())
            {
                var row = new object[n];
                for (int i = 0; i < n; i++)
                    try { row[i] = r.GetValue(i); }
                    catch (Exception e) when (e is OverflowException or InvalidCastException && r.GetFieldType(i) == typeof(decimal))
                    { row[i] = (decimal)r.GetDouble(i); } // more digits than a decimal holds (long quotients)
                rs.Rows.Add(row);
            }
            for (int i = 0; i < n; i++)
            {
                string nm = names != null && i < names.Count && names[i] != null ? names[i]
                    : Names.TryGetValue(r.GetName(i), out var w) ? w : r.GetName(i) == "?column?" ? "" : r.GetName(i);
                rs.Cols.Add(ColOf(nm, r.GetFieldType(i), rs.Rows, i));
            }
        }
        catch (Exception e) { throw Map(e, sql); }
        RowCount = rs.Rows.Count;
        return rs;
    }

    static Col ColOf(string name, Type t, List<object[]> rows, int i)
    {
        var c = new Col { Name = name, Kind = 's' };
        if (t == typeof(int)) { c.Kind = 'i'; c.Size = 4; }
        else if (t == typeof(short)) { c.Kind = 'i'; c.Size = 2; }
        else if (t == typeof(byte)) { c.Kind = 'i'; c.Size = 1; }
        else if (t == typeof(long))
        {
            c.Kind = 'i';
            // A bigint column is reported as 4 bytes wide whenever every returned value fits in an
            // int, so its metadata can change between results, while SQL Server always reports the
            // declared bigint type.
            c.Size = rows.All(r => r[i] is DBNull || (long)r[i] is >= int.MinValue and <= int.MaxValue) ? 4 : 8;
        }
        else if (t == typeof(bool)) c.Kind = 'b';
        else if (t == typeof(decimal))
        {
            c.Kind = 'd';
            // The decimal scale is the largest scale among the returned values, or 0 with no rows,
            // rather than the column's declared scale that SQL Server reports.
            c.Scale = rows.Select(r => r[i] is decimal d ? d.Scale : 0).DefaultIfEmpty(0).Max();
        }
        else if (t == typeof(double) || t == typeof(float)) c.Kind = 'f';
        else if (t == typeof(DateTime) || t == typeof(DateTimeOffset) || t == typeof(DateOnly)) c.Kind = 't';
        else if (t == typeof(byte[])) c.Kind = 'x';
        return c;
    }

    public static string ToText(object v) => v switch
    {
        DateTime d => d.ToString("yyyy-MM-dd HH:mm:ss.fff"),
        IFormattable f => f.ToString(null, CultureInfo.InvariantCulture),
        _ => v.ToString()
    };

    TsqlError Map(Exception e, string sql = null)
    {
        if (e is TsqlError te) return te;
        if (e is PostgresException pe)
        {
            if (pe.SqlState.StartsWith("57P") || pe.SqlState.StartsWith("08")) Lost = true;
            if (Program.Verbose && sql != null) Console.Error.WriteLine($"PG error {pe.SqlState} {pe.MessageText}\n  in: {sql}");
            // PostgreSQL states not listed here come back as error 50000 with PostgreSQL's own
            // message, where SQL Server would raise its own error number.
            var (num, msg) = pe.SqlState switch
            {
                "23505" => (2627, $"Violation of PRIMARY KEY or UNIQUE KEY constraint '{pe.ConstraintName}'. Cannot insert duplicate key in object '{pe.TableName}'. {pe.Detail}"),
                "23503" => (547, $"The statement conflicted with the FOREIGN KEY constraint \"{pe.ConstraintName}\". {pe.MessageText}. {pe.Detail}"),
                "23502" => (515, $"Cannot insert the value NULL into column '{pe.ColumnName}', table '{pe.TableName}'; column does not allow nulls."),
                "23514" when pe.ConstraintName?.EndsWith("$len") == true => (8152, "String or binary data would be truncated."),
                "23514" => (547, $"The statement conflicted with the CHECK constraint \"{pe.ConstraintName}\"."),
                "22001" => (8152, "String or binary data would be truncated."),
                "42P01" => (208, "Invalid object name: " + pe.MessageText),
                "42703" => (207, "Invalid column name: " + pe.MessageText),
                "42883" => (195, pe.MessageText),
                "22P02" or "22007" or "22008" => (245, "Conversion failed: " + pe.MessageText),
                "22003" => (8115, "Arithmetic overflow error: " + pe.MessageText),
                "22012" => (8134, "Divide by zero error encountered."),
                "21000" => (512, "Subquery returned more than 1 value. This is not permitted when the subquery follows =, !=, <, <= , >, >= or when the subquery is used as an expression."),
                "42601" => (102, "Incorrect syntax: " + pe.MessageText),
                "40P01" => (1205, "Transaction was deadlocked: " + pe.MessageText),
                "55P03" => (1222, "Lock request time out period exceeded."),
                _ => (50000, pe.MessageText)
            };
            return new TsqlError(num, msg);
        }
        if (e is NpgsqlException || e is InvalidOperationException && !Pg.State.HasFlag(System.Data.ConnectionState.Open))
        {
            Lost = true;
            return new TsqlError(596, "Cannot continue the execution because the session is in the kill state.");
        }
        return new TsqlError(50000, e.Message);
    }

    // ---------- transactions ----------
    public byte[] Begin(string name, int iso)
    {
        if (inTx) { trancount++; return txId; }
        string lvl = iso switch { 3 => "REPEATABLE READ", 4 => "SERIALIZABLE", 5 => "REPEATABLE READ", _ => "READ COMMITTED" };
        Raw("BEGIN ISOLATION LEVEL " + lvl);
        inTx = true; txName = name ?? ""; trancount = 1; txGen++; batchSp = false;
        txId = BitConverter.GetBytes(Interlocked.Increment(ref txCounter));
        return txId;
    }

    public byte[] Commit()
    {
        if (!inTx) throw new TsqlError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.");
        if (--trancount > 0) return null;
        Raw("COMMIT"); inTx = false;
        return txId;
    }

    public byte[] Rollback(string name)
    {
        if (!inTx) throw new TsqlError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.");
        if (!string.IsNullOrEmpty(name) && !name.Equals(txName, StringComparison.OrdinalIgnoreCase))
        {
            if (!savepoints.Contains(name))
                throw new TsqlError(6401, $"Cannot roll back {name}. No transaction or savepoint of that name was found.");
            Raw("ROLLBACK TO SAVEPOINT " + Q("sp_" + name));
            return null;
        }
        try { Raw("ROLLBACK"); } catch (TsqlError) { if (!Lost) throw; }
        inTx = false; trancount = 0; savepoints.Clear();
        return txId;
    }

    readonly HashSet<string> savepoints = new(StringComparer.OrdinalIgnoreCase);
    public void Save(string name)
    {
        if (!inTx) throw new TsqlError(628, "Cannot issue SAVE TRANSACTION when there is no active transaction.");
        Raw("SAVEPOINT " + Q("sp_" + name)); savepoints.Add(name);
    }

    // Connection reset (pooled connection reused): roll back, drop temporary tables, back to the login database.
    public byte[] Reset()
    {
        byte[] rolled = null;
        if (inTx) rolled = Rollback(null);
        Raw("DISCARD TEMP");
        if (!Database.Equals(loginDb, StringComparison.OrdinalIgnoreCase)) Use(loginDb);
        return rolled;
    }

    // ---------- batches ----------
    public static TSqlScript Parse(string sql)
    {
        var p = new TSql160Parser(true);
        var f = p.Parse(new StringReader(sql), out var errs);
        if (errs.Count > 0)
        {
            var e = errs[0];
            throw new TsqlError(102, $"Incorrect syntax near line {e.Line}, column {e.Column}: {e.Message}") { Line = e.Line };
        }
        return (TSqlScript)f;
    }

    public void RunBatch(string sql, Dictionary<string, object> pars, ISink sink)
    {
        if (Program.Verbose) Console.Error.WriteLine($"[{Spid}] {sql.Trim()}" + (pars.Count > 0 ? "  -- " + string.Join(", ", pars.Select(kv => kv.Key + "=" + kv.Value)) : ""));
        var script = Parse(sql);
        var sc = new Scope();
        foreach (var kv in pars) sc.Vars[kv.Key.StartsWith("@") ? kv.Key : "@" + kv.Key] = new Var { Value = kv.Value };
        // Inside a transaction each batch starts at a savepoint, so a failed batch leaves the transaction usable
        // (as SQL Server does); the previous batch's savepoint is released here, not at its end, so that
        // pg_stat_activity keeps showing the session's last statement (DBCC INPUTBUFFER).
        bool sp = inTx; int gen = txGen;
        if (sp) { Raw(batchSp ? "RELEASE SAVEPOINT tsql_batch; SAVEPOINT tsql_batch" : "SAVEPOINT tsql_batch"); batchSp = true; }
        try
        {
            var tr = new Sql(script, this);
            foreach (var b in script.Batches)
                foreach (var st in b.Statements) Exec(st, sc, tr, sink);
        }
        catch (ReturnSignal) { }
        catch (TsqlError)
        {
            // Any error ends the whole batch, and inside a transaction it also undoes the batch's
            // earlier statements. SQL Server ends only the failing statement for errors such as
            // key violations and runs the rest of the batch.
            if (!Lost && inTx)
            {
                if (sp && gen == txGen) Raw("ROLLBACK TO SAVEPOINT tsql_batch");
                else { var id = Rollback(null); sink.Env(10, Array.Empty<byte>(), id); }
            }
            throw;
        }
        finally
        {
            if (!Lost) foreach (var t in sc.Tables.Values) try { Raw("DROP TABLE IF EXISTS " + t); } catch (TsqlError) { }
            if (!Lost) foreach (var t in IdentityTables.ToList()) try { ResyncIdentity(t); } catch (TsqlError) { }
            IdentityTables.Clear();
        }
    }

    // ---------- values ----------
    public string Literal(object v, string pgType = null)
    {
        switch (v)
        {
            case null: case DBNull: return pgType == null || pgType == "text" ? "NULL" : $"CAST(NULL AS {pgType})";
            case string s: return Lit(s);
            case bool b: return b ? "TRUE" : "FALSE";
            case int or short or byte: return ToText(v);
            case long l: return $"({l}::int8)";
            case decimal d: return $"({d.ToString(CultureInfo.InvariantCulture)}::numeric)";
            case double or float: return $"({Convert.ToDouble(v).ToString("R", CultureInfo.InvariantCulture)}::float8)";
            case DateTime dt: return $"'{dt:yyyy-MM-dd HH:mm:ss.fff}'::timestamp";
            case DateTimeOffset o: return $"'{o.DateTime:yyyy-MM-dd HH:mm:ss.fff}'::timestamp";
            case DateOnly d0: return $"'{d0:yyyy-MM-dd}'::date";
            case TimeSpan ts: return $"'{ts}'::time";
            case byte[] bs: return $"'\\x{Convert.ToHexString(bs)}'::bytea";
            case Guid g: return $"'{g}'::uuid";
            default: return Lit(ToText(v));
        }
    }

    public Var GetVar(Scope sc, string name)
    {
        if (sc.Vars.TryGetValue(name, out var v)) return v;
        throw new TsqlError(137, $"Must declare the scalar variable \"{name}\".");
    }

    public string Global(string name) => name.ToUpperInvariant() switch
    {
        "@@FETCH_STATUS" => FetchStatus.ToString(),
        "@@ROWCOUNT" => RowCount.ToString(),
        "@@SPID" => Spid.ToString(),
        "@@TRANCOUNT" => (inTx ? trancount : 0).ToString(),
        "@@IDENTITY" => "lastval()",
        "@@ERROR" => "0",
        "@@VERSION" => "version()",
        "@@SERVERNAME" => "'SQLSTANDIN'",
        "@@LANGUAGE" => "'Español'",
        "@@DATEFIRST" => "1",
        _ => throw new TsqlError(50000, $"The SQL Server stand-in does not carry the global variable {name}.")
    };
}
