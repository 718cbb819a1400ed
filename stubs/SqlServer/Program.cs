// Stand-in for SQL Server for this project: a TDS 7.4 server on 127.0.0.1 that runs T-SQL on PostgreSQL 15.
// Usage: SqlServer [--port 1433]                      serve (port also from SQLSTANDIN_PORT)
//        SqlServer --exists DB                        exit 0 when database DB exists
//        SqlServer --create DB --load f1.sql f2.sql   create DB and run the scripts (batches split on GO lines)
//        SqlServer --database DB --load f.sql         run scripts in an existing database
//        SqlServer [--database DB] --exec "T-SQL"     run one batch (e.g. "DROP DATABASE GS2 DROP DATABASE ONDANET")
// PostgreSQL: 127.0.0.1, port SQLSTANDIN_PGPORT (5433), user postgres, database "sqlserver"; each SQL Server
// database is a schema there. SQLSTANDIN_VERBOSE=1 logs every batch.
using System.Globalization;
using System.Net;
using System.Net.Sockets;
using System.Text.RegularExpressions;
using Npgsql;

static class Program
{
    public static bool Verbose = Environment.GetEnvironmentVariable("SQLSTANDIN_VERBOSE") is "1" or "2";
    public static bool Trace = Environment.GetEnvironmentVariable("SQLSTANDIN_VERBOSE") == "2";

    static int Main(string[] args)
    {
        CultureInfo.DefaultThreadCurrentCulture = CultureInfo.CurrentCulture = CultureInfo.InvariantCulture;
        int port = int.Parse(Environment.GetEnvironmentVariable("SQLSTANDIN_PORT") ?? "1433");
        string exists = null, create = null, db = null, exec = null; var files = new List<string>(); bool load = false;
        for (int i = 0; i < args.Length; i++)
            switch (args[i])
            {
                case "--port": port = int.Parse(args[++i]); break;
                case "--exists": exists = args[++i]; break;
                case "--create": create = db = args[++i]; break;
                case "--database": db = args[++i]; break;
                case "--load": load = true; break;
                case "--exec": exec = args[++i]; break;
                case "--verbose": Verbose = true; break;
                default: if (load) files.Add(args[i]); else { Console.Error.WriteLine("unknown argument " + args[i]); return 2; } break;
            }
        try { EnsureDatabase(); }
        catch (Exception e) { Console.Error.WriteLine("PostgreSQL not reachable: " + e.Message); return 3; }
        if (exists != null)
        {
            using var pg = new NpgsqlConnection(Session.PgConnString()); pg.Open();
            return Session.SchemaExists(pg, exists) ? 0 : 1;
        }
        if (create != null || load || exec != null) return Load(create, db ?? (exec != null ? "master" : "ONDANET"), files, exec);
        Serve(port);
        return 0;
    }

    static void EnsureDatabase()
    {
        using (var pg = new NpgsqlConnection(Session.PgConnString("postgres")))
        {
            pg.Open();
            using var c = new NpgsqlCommand("SELECT 1 FROM pg_database WHERE datname = 'sqlserver'", pg);
            if (c.ExecuteScalar() == null)
                try { new NpgsqlCommand("CREATE DATABASE sqlserver TEMPLATE template0 ENCODING 'UTF8' LOCALE 'C.UTF-8' LOCALE_PROVIDER icu ICU_LOCALE 'und'", pg).ExecuteNonQuery(); }
                catch (PostgresException e) when (e.SqlState == "42P04") { }
        }
        using var s = typeof(Program).Assembly.GetManifestResourceStream("tsql.sql");
        string script = new StreamReader(s).ReadToEnd();
        string version = Convert.ToHexString(System.Security.Cryptography.SHA1.HashData(System.Text.Encoding.UTF8.GetBytes(script)));
        using var db = new NpgsqlConnection(Session.PgConnString()); db.Open();
        using var v = new NpgsqlCommand("SELECT obj_description(oid, 'pg_namespace') FROM pg_namespace WHERE nspname = 'tsql'", db);
        if (v.ExecuteScalar() as string == version) return;
        using var tx = db.BeginTransaction();
        new NpgsqlCommand("SELECT pg_advisory_xact_lock(1433)", db, tx).ExecuteNonQuery();
        new NpgsqlCommand(script + $"\nCOMMENT ON SCHEMA tsql IS '{version}';", db, tx).ExecuteNonQuery();
        tx.Commit();
    }

    static void Serve(int port)
    {
        // Binds to the loopback address only, so clients on other machines cannot connect, unlike
        // SQL Server, which listens on every configured address once TCP is enabled.
        var l = new TcpListener(IPAddress.Loopback, port);
        l.Start();
        Console.Error.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{port}");
        while (true)
        {
            var c = l.AcceptTcpClient();
            new Thread(() => new TdsConnection(c).Run()) { IsBackground = true }.Start();
        }
    }

    sealed class PrintSink : ISink
    {
        public void Rows(ResultSet rs) => Console.WriteLine($"({rs.Rows.Count} rows)");
        public void Count(ushort cmd, long n) { }
        public void Info(string msg) => Console.WriteLine(msg);
        public void Env(byte type, byte[] nw, byte[] old) { }
        public void Database(string nw, string old) { }
    }

    static int Load(string create, string db, List<string> files, string exec)
    {
        using (var pg = new NpgsqlConnection(Session.PgConnString()))
        {
            pg.Open();
            if (create != null)
            {
                // SQL Server reports this case as error 1801 and asks for a different database
                // name; here only the shorter message is printed and the exit code is 1.
                if (Session.SchemaExists(pg, create)) { Console.Error.WriteLine($"Database '{create}' already exists."); return 1; }
                new NpgsqlCommand($"CREATE SCHEMA {Session.Q(create)}", pg).ExecuteNonQuery();
            }
        }
        var created = new List<string>();
        try
        {
            using var ses = new Session(db, 0);
            created = ses.CreatedDatabases;
            foreach (var f in files)
            {
                var lines = File.ReadAllLines(f);
                var batch = new System.Text.StringBuilder(); int start = 1;
                for (int i = 0; i <= lines.Length; i++)
                {
                    // Only a bare GO line, optionally followed by a -- comment, ends a batch; a
                    // count such as GO 5, which sqlcmd accepts to repeat the batch, is not
                    // matched, so that line stays in the batch text.
                    if (i < lines.Length && !Regex.IsMatch(lines[i], @"^\s*GO\s*(--.*)?$", RegexOptions.IgnoreCase)) { batch.AppendLine(lines[i]); continue; }
                    if (batch.ToString().Trim().Length > 0)
                    {
                        try { ses.RunBatch(batch.ToString(), new(), new PrintSink()); }
                        catch (TsqlError e) { throw new TsqlError(e.Number, $"{f}:{start + e.Line - 1}: {e.Message}"); }
                    }
                    batch.Clear(); start = i + 2;
                }
                Console.WriteLine($"loaded {f}");
            }
            if (exec != null) ses.RunBatch(exec, new(), new PrintSink());
            return 0;
        }
        catch (TsqlError e)
        {
            Console.Error.WriteLine($"Msg {e.Number}: {e.Message}");
            if (create != null)
            {
                using var pg = new NpgsqlConnection(Session.PgConnString()); pg.Open();
                foreach (var d in created.Append(create)) new NpgsqlCommand($"DROP SCHEMA IF EXISTS {Session.Q(d)} CASCADE", pg).ExecuteNonQuery();
            }
            return 1;
        }
    }
}
