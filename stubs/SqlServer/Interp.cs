// Stand-in for SQL Server for this project: the statements the stand-in runs itself (variables, control
// flow, cursors, EXEC of a string, transactions, DDL, DBCC, KILL, BACKUP/RESTORE); queries go to PostgreSQL.
using System.Diagnostics;
using Microsoft.SqlServer.TransactSql.ScriptDom;

sealed partial class Session
{
    static TsqlError No(string what) => new(50000, "The SQL Server stand-in does not carry " + what + ".");

    public void Exec(TSqlStatement st, Scope sc, Sql tr, ISink sink)
    {
        tr.Sc = sc;
        string R(TSqlFragment f) { tr.Sc = sc; return tr.R(f); }
        switch (st)
        {
            case DeclareVariableStatement d:
                foreach (var e in d.Declarations)
                {
                    if (e.DataType is SqlDataTypeReference { SqlDataTypeOption: SqlDataTypeOption.Cursor } || e.DataType == null) throw No("cursor variables");
                    var v = new Var { Type = e.DataType, PgType = Sql.TypeOf(e.DataType).name == "sql_variant" ? null : Sql.PgType(e.DataType) };
                    if (v.PgType == null) v.Type = null;
                    sc.Vars[e.VariableName.Value] = v;
                    if (e.Value != null) v.Value = Eval(e.Value, v, sc, tr);
                }
                return;
            case DeclareTableVariableStatement dt:
                {
                    string name = dt.Body.VariableName.Value, pg = Q("@" + name.TrimStart('@') + "$" + (++tempSeq));
                    var after = new List<string>();
                    var cols = dt.Body.Definition.ColumnDefinitions.Select(c => tr.ColumnDef(c, pg, after, false)).ToList();
                    Raw($"CREATE TEMP TABLE {pg} ({string.Join(", ", cols)})");
                    sc.Tables[name] = pg;
                    return;
                }
            case SetVariableStatement s:
                {
                    if (s.CursorDefinition != null || s.FunctionCallExists) throw No("this SET @variable form");
                    var v = GetVar(sc, s.Variable.Name);
                    string op = s.AssignmentKind switch
                    {
                        AssignmentKind.Equals => null, AssignmentKind.AddEquals => "+", AssignmentKind.SubtractEquals => "-",
                        AssignmentKind.MultiplyEquals => "*", AssignmentKind.DivideEquals => "/", _ => throw No("this compound assignment")
                    };
                    v.Value = op == null ? Eval(s.Expression, v, sc, tr) : EvalSql($"({tr.VarSql(s.Variable.Name)}) {op} ({R(s.Expression)})", v);
                    return;
                }
            case SelectStatement sel:
                {
                    if (sel.Into != null) throw No("SELECT ... INTO");
                    var qs = sel.QueryExpression as QuerySpecification;
                    if (qs != null && qs.SelectElements.Any(x => x is SelectSetVariable))
                    {
                        var vars = qs.SelectElements.Select(x => GetVar(sc, ((SelectSetVariable)x).Variable.Name)).ToList();
                        var rs = Query(R(sel));
                        // Each variable takes the value from the last row as PostgreSQL returned
                        // it, without the conversion to the variable's declared type that SQL
                        // Server applies.
                        if (rs.Rows.Count > 0) { var last = rs.Rows[^1]; for (int i = 0; i < vars.Count; i++) vars[i].Value = last[i] is DBNull ? null : last[i]; }
                        return;
                    }
                    sink.Rows(Query(R(sel), Sql.ResultNames(sel.QueryExpression)));
                    return;
                }
            case InsertStatement ins when ins.InsertSpecification.InsertSource is ExecuteInsertSource ex:
                {
                    var cap = new Capture();
                    Exec(new ExecuteStatement { ExecuteSpecification = ex.Execute }, sc, tr, cap);
                    var spec = ins.InsertSpecification;
                    string target = R(spec.Target);
                    string cols = spec.Columns.Count > 0 ? "(" + string.Join(", ", spec.Columns.Select(c => Q(c.MultiPartIdentifier.Identifiers[^1].Value))) + ")" : "";
                    long n = 0;
                    foreach (var rs in cap.Sets)
                        foreach (var row in rs.Rows)
                            n += NonQuery($"INSERT INTO {target} {cols} VALUES ({string.Join(", ", row.Select(v => Literal(v is DBNull ? null : v)))})");
                    RowCount = n; sink.Count(0xC3, n);
                    return;
                }
            case InsertStatement: sink.Count(0xC3, NonQuery(R(st))); return;
            case UpdateStatement: sink.Count(0xC5, NonQuery(R(st))); return;
            case DeleteStatement: sink.Count(0xC4, NonQuery(R(st))); return;
            case IfStatement i:
                if (Pred(i.Predicate, sc, tr)) Exec(i.ThenStatement, sc, tr, sink);
                else if (i.ElseStatement != null) Exec(i.ElseStatement, sc, tr, sink);
                return;
            case WhileStatement w:
                while (Pred(w.Predicate, sc, tr))
                {
                    try { Exec(w.Statement, sc, tr, sink); }
                    catch (BreakSignal) { break; }
                    catch (ContinueSignal) { }
                }
                return;
            case BeginEndBlockStatement b:
                foreach (var s in b.StatementList.Statements) Exec(s, sc, tr, sink);
                return;
            case BreakStatement: throw new BreakSignal();
            case ContinueStatement: throw new ContinueSignal();
            case ReturnStatement: throw new ReturnSignal();
            case DeclareCursorStatement dc:
                sc.Cursors[dc.Name.Value] = new Cursor { Select = dc.CursorDefinition.Select, Tr = tr };
                return;
            case OpenCursorStatement o:
                {
                    var c = Cur(sc, o.Cursor);
                    // All rows are read when the cursor opens, and the declared cursor options are
                    // never read, so later changes to the tables are not seen even by cursors that
                    // SQL Server would keep dynamic.
                    c.Tr.Sc = sc; c.Rows = Query(c.Tr.R(c.Select)).Rows; c.Pos = 0;
                    return;
                }
            case FetchCursorStatement f:
                {
                    var c = Cur(sc, f.Cursor);
                    if (c.Rows == null) throw new TsqlError(16917, "Cursor is not open.");
                    if (f.FetchType != null && f.FetchType.Orientation is not (FetchOrientation.Next or FetchOrientation.None)) throw No("FETCH " + f.FetchType.Orientation);
                    if (c.Pos >= c.Rows.Count) { FetchStatus = -1; return; }
                    var row = c.Rows[c.Pos++]; FetchStatus = 0;
                    if (f.IntoVariables.Count == 0) throw No("FETCH without INTO");
                    for (int k = 0; k < f.IntoVariables.Count; k++)
                    {
                        var v = GetVar(sc, f.IntoVariables[k].Name);
                        object val = row[k] is DBNull ? null : row[k];
                        v.Value = v.Type == null ? val : EvalSql(Literal(val), v);
                    }
                    return;
                }
            // Closing a cursor that is not open passes silently here, where SQL Server raises
            // error 16917.
            case CloseCursorStatement cl: Cur(sc, cl.Cursor).Rows = null; return;
            case DeallocateCursorStatement dl: Cur(sc, dl.Cursor); sc.Cursors.Remove(dl.Cursor.Name.Value); return;
            case ExecuteStatement e:
                {
                    var ent = e.ExecuteSpecification.ExecutableEntity;
                    if (ent is ExecutableStringList sl)
                    {
                        // the pieces are joined with T-SQL '+', so a number among them converts as SQL Server does
                        tr.Sc = sc;
                        string text = ToText(EvalSql(string.Join(" + ", sl.Strings.Select(x => x is StringLiteral lit ? Lit(lit.Value) : tr.VarSql(((VariableReference)x).Name))), null) ?? "");
                        var inner = Parse(text);
                        var tr2 = new Sql(inner, this); var sc2 = new Scope();
                        // RETURN inside the executed string is not caught here, so it ends the
                        // calling batch too; in SQL Server it ends only the dynamic batch.
                        try { foreach (var b2 in inner.Batches) foreach (var s2 in b2.Statements) Exec(s2, sc2, tr2, sink); }
                        finally { foreach (var t in sc2.Tables.Values) try { Raw("DROP TABLE IF EXISTS " + t); } catch (TsqlError) { } }
                        return;
                    }
                    throw No("EXEC of stored procedures");
                }
            case BeginTransactionStatement bt:
                { bool was = inTx; var id = Begin(bt.Name?.Value ?? "", 2); if (!was) sink.Env(8, id, Array.Empty<byte>()); return; }
            case CommitTransactionStatement: { var id = Commit(); if (id != null) sink.Env(9, Array.Empty<byte>(), id); return; }
            case RollbackTransactionStatement rb: { var id = Rollback(rb.Name?.Value); if (id != null) sink.Env(10, Array.Empty<byte>(), id); return; }
            case SaveTransactionStatement sv: Save(sv.Name.Value); return;
            case UseStatement u:
                {
                    if (!SchemaExists(Pg, u.DatabaseName.Value)) throw new TsqlError(911, $"Database '{u.DatabaseName.Value}' does not exist. Make sure that the name is entered correctly.");
                    string old = Database; Use(u.DatabaseName.Value); sink.Database(Database, old); return;
                }
            // SET NOCOUNT and the other SET options, and SET TRANSACTION ISOLATION LEVEL, are
            // accepted and ignored. Row counts are still sent after SET NOCOUNT ON, and every
            // transaction begins at the same isolation level.
            case PredicateSetStatement: case SetTransactionIsolationLevelStatement: return;
            case SetIdentityInsertStatement ii: IdentityTables.Add(tr.Name(ii.Table)); return;
            case SetCommandStatement g:
                foreach (var c in g.Commands)
                    if (c is GeneralSetCommand { CommandType: GeneralSetCommandType.DateFormat } df && !(df.Parameter is IdentifierLiteral { Value: var fmt } && fmt.Equals("dmy", StringComparison.OrdinalIgnoreCase) || df.Parameter is StringLiteral { Value: var f2 } && f2.Equals("dmy", StringComparison.OrdinalIgnoreCase)))
                        throw No("SET DATEFORMAT other than dmy");
                return;
            case PrintStatement p: sink.Info(ToText(EvalSql(R(p.Expression), null) ?? "")); return;
            // RAISERROR always ends the batch as error 50000, with its message not formatted with
            // its arguments, whatever its severity. In SQL Server, severity 10 or below only sends
            // an informational message and execution goes on.
            case RaiseErrorStatement re: throw new TsqlError(50000, ToText(EvalSql(R(re.FirstParameter), null) ?? ""));
            // THROW reports error 50000 whatever number it names. THROW without arguments is not
            // taken here and ends in the unsupported-statement error.
            case ThrowStatement th when th.Message != null: throw new TsqlError(50000, ToText(EvalSql(R(th.Message), null) ?? ""));
            case DbccStatement db: Dbcc(db, sc, tr, sink); return;
            case KillStatement k: Kill(Convert.ToInt32(EvalSql(R(k.Parameter), null))); return;
            case BackupDatabaseStatement bk: Backup(bk, sc, tr); return;
            case RestoreStatement rs0: Restore(rs0, sc, tr); return;
            case AlterDatabaseSetStatement ads: AlterDb(ads); return;
            default: Ddl(st, sc, tr); return;
        }
    }

    Cursor Cur(Scope sc, CursorId id)
    {
        if (sc.Cursors.TryGetValue(id.Name.Value, out var c)) return c;
        throw new TsqlError(16916, $"A cursor with the name '{id.Name.Value}' does not exist.");
    }

    object Eval(ScalarExpression e, Var target, Scope sc, Sql tr) { tr.Sc = sc; return EvalSql(tr.R(e), target); }

    object EvalSql(string sql, Var target)
    {
        if (target?.Type != null) sql = Sql.CastSql(sql, target.Type, null);
        return Scalar("SELECT " + sql);
    }

    bool Pred(BooleanExpression b, Scope sc, Sql tr)
    {
        tr.Sc = sc;
        string cond = tr.R(b);
        if (b is ExistsPredicate && !cond.TrimStart().StartsWith("EXISTS", StringComparison.OrdinalIgnoreCase)) cond = "EXISTS " + cond;
        return Convert.ToInt32(Scalar($"SELECT CASE WHEN {cond} THEN 1 ELSE 0 END")) == 1;
    }

    sealed class Capture : ISink
    {
        public List<ResultSet> Sets = new();
        public void Rows(ResultSet rs) => Sets.Add(rs);
        public void Count(ushort cmd, long n) { }
        public void Info(string msg) { }
        public void Env(byte type, byte[] nw, byte[] old) { }
        public void Database(string nw, string old) { }
    }

    // ---------- DDL ----------
    void Ddl(TSqlStatement st, Scope sc, Sql tr)
    {
        tr.Sc = sc;
        var after = new List<string>();
        switch (st)
        {
            case CreateTableStatement ct:
                {
                    if (ct.AsFileTable || ct.SelectStatement != null) throw No("CREATE TABLE AS");
                    string name = tr.Name(ct.SchemaObjectName);
                    bool temp = ct.SchemaObjectName.BaseIdentifier.Value.StartsWith("#");
                    RegisterName(ct.SchemaObjectName.BaseIdentifier.Value);
                    var parts = ct.Definition.ColumnDefinitions.Select(c => tr.ColumnDef(c, name, after)).ToList();
                    parts.AddRange(ct.Definition.TableConstraints.Select(c => tr.TableConstraint(c, name, after)).Where(x => x != null));
                    if (ct.Definition.Indexes.Count > 0) throw No("inline INDEX in CREATE TABLE");
                    Raw($"CREATE {(temp ? "TEMP " : "")}TABLE {name} ({string.Join(", ", parts)})");
                    break;
                }
            case AlterTableAddTableElementStatement at:
                {
                    string name = tr.Name(at.SchemaObjectName);
                    var parts = at.Definition.ColumnDefinitions.Select(c => "ADD COLUMN " + tr.ColumnDef(c, name, after)).ToList();
                    parts.AddRange(at.Definition.TableConstraints.Select(c => tr.TableConstraint(c, name, after)).Where(x => x != null).Select(x => "ADD " + x));
                    if (parts.Count > 0) Raw($"ALTER TABLE {name} {string.Join(", ", parts)}");
                    break;
                }
            case AlterTableDropTableElementStatement ad:
                {
                    string name = tr.Name(ad.SchemaObjectName);
                    Raw($"ALTER TABLE {name} " + string.Join(", ", ad.AlterTableDropTableElements.Select(e =>
                        (e.TableElementType == TableElementType.Column ? "DROP COLUMN " : "DROP CONSTRAINT ") + (e.IsIfExists ? "IF EXISTS " : "") + Q(e.Name.Value))));
                    break;
                }
            case AlterTableAlterColumnStatement ac when ac.DataType != null:
                {
                    string name = tr.Name(ac.SchemaObjectName), col = Q(ac.ColumnIdentifier.Value);
                    Raw($"ALTER TABLE {name} ALTER COLUMN {col} TYPE {Sql.PgType(ac.DataType, true)}" +
                        (ac.AlterTableAlterColumnOption == AlterTableAlterColumnOption.NoOptionDefined ? "" : ac.AlterTableAlterColumnOption == AlterTableAlterColumnOption.Null ? $", ALTER COLUMN {col} DROP NOT NULL" : $", ALTER COLUMN {col} SET NOT NULL"));
                    break;
                }
            case ViewStatementBody v:
                {
                    string name = tr.Name(v.SchemaObjectName);
                    RegisterName(v.SchemaObjectName.BaseIdentifier.Value);
                    foreach (var n in v.Columns.Select(c => c.Value).Concat(Sql.ResultNames(v.SelectStatement.QueryExpression) ?? new())) RegisterName(n);
                    string cols = v.Columns.Count > 0 ? " (" + string.Join(", ", v.Columns.Select(c => Q(c.Value))) + ")" : "";
                    string body = tr.R(v.SelectStatement);
                    if (st is CreateViewStatement && st is not CreateOrAlterViewStatement) Raw($"CREATE VIEW {name}{cols} AS {body}");
                    else Raw($"DROP VIEW IF EXISTS {name}; CREATE VIEW {name}{cols} AS {body}");
                    break;
                }
            case FunctionStatementBody f when f.ReturnType is SelectFunctionReturnType sr:
                {
                    string name = tr.Name(f.Name), rowType = Q(f.Name.BaseIdentifier.Value + "$row");
                    foreach (var n in Sql.ResultNames(sr.SelectStatement.QueryExpression) ?? new()) RegisterName(n);
                    var fsc = new Scope(); int i = 0;
                    var types = f.Parameters.Select(p => Sql.PgType(p.DataType)).ToList();
                    foreach (var p in f.Parameters) fsc.Vars[p.VariableName.Value] = new Var { Sql = $"CAST(NULL AS {types[i++]})" };
                    tr.Sc = fsc; string shape = tr.R(sr.SelectStatement);
                    i = 0; foreach (var p in f.Parameters) fsc.Vars[p.VariableName.Value].Sql = $"${++i}";
                    string body = tr.R(sr.SelectStatement);
                    Raw($"DROP FUNCTION IF EXISTS {name}({string.Join(", ", types)}); DROP VIEW IF EXISTS {rowType}; CREATE VIEW {rowType} AS {shape}; " +
                        $"CREATE FUNCTION {name}({string.Join(", ", types)}) RETURNS SETOF {rowType} LANGUAGE sql STABLE AS $tsqlfn$ {body} $tsqlfn$");
                    break;
                }
            case CreateIndexStatement ci:
                // Only uniqueness, name, columns and sort order are used. PostgreSQL index names
                // are unique per schema, so two tables cannot reuse an index name as they can in
                // SQL Server.
                Raw($"CREATE {(ci.Unique ? "UNIQUE " : "")}INDEX {Q(ci.Name.Value)} ON {tr.Name(ci.OnName)} (" +
                    string.Join(", ", ci.Columns.Select(c => Q(c.Column.MultiPartIdentifier.Identifiers[^1].Value) + (c.SortOrder == SortOrder.Descending ? " DESC" : ""))) + ")");
                break;
            case DropTableStatement dt:
                Raw($"DROP TABLE {(dt.IsIfExists ? "IF EXISTS " : "")}{string.Join(", ", dt.Objects.Select(tr.Name))}");
                break;
            case DropViewStatement dv:
                Raw($"DROP VIEW {(dv.IsIfExists ? "IF EXISTS " : "")}{string.Join(", ", dv.Objects.Select(tr.Name))}");
                break;
            case DropFunctionStatement df:
                foreach (var o in df.Objects)
                    Raw($"DROP FUNCTION {(df.IsIfExists ? "IF EXISTS " : "")}{tr.Name(o)}; DROP VIEW IF EXISTS {Q(o.BaseIdentifier.Value + "$row")}");
                break;
            case CreateDatabaseStatement cd:
                Raw($"CREATE SCHEMA {Q(cd.DatabaseName.Value)}");
                CreatedDatabases.Add(cd.DatabaseName.Value);
                break;
            case DropDatabaseStatement dd:
                // The schema is dropped with CASCADE even while other sessions use it, where SQL
                // Server refuses to drop a database that is in use.
                foreach (var d in dd.Databases) Raw($"DROP SCHEMA {(dd.IsIfExists ? "IF EXISTS " : "")}{Q(d.Value)} CASCADE");
                break;
            default:
                throw No($"the statement {st.GetType().Name.Replace("Statement", "")} ({Snippet(st)})");
        }
        foreach (var a in after) Raw(a);
    }

    static string Snippet(TSqlFragment f)
    {
        var s = string.Concat(Enumerable.Range(f.FirstTokenIndex, Math.Min(12, f.LastTokenIndex - f.FirstTokenIndex + 1)).Select(i => f.ScriptTokenStream[i].Text));
        return System.Text.RegularExpressions.Regex.Replace(s, @"\s+", " ").Trim();
    }

    // After SET IDENTITY_INSERT: move each identity sequence past the highest value present (as SQL Server does).
    void ResyncIdentity(string table)
    {
        string t = table.Replace("'", "''");
        // Each sequence is set to the column's current maximum, which can also move it below
        // values handed out earlier, while SQL Server only moves the identity value up.
        Raw($@"DO $$DECLARE r record; m bigint; BEGIN
             FOR r IN SELECT a.attname, pg_get_serial_sequence('{t}', a.attname) AS seq FROM pg_attribute a
               WHERE a.attrelid = '{t}'::regclass AND a.attnum > 0 AND NOT a.attisdropped LOOP
               IF r.seq IS NOT NULL THEN
                 EXECUTE format('SELECT max(%I) FROM {t.Replace("'", "''")}', r.attname) INTO m;
                 IF m IS NOT NULL THEN PERFORM setval(r.seq, m); END IF;
               END IF;
             END LOOP; END$$");
    }

    // ---------- DBCC, KILL ----------
    void Dbcc(DbccStatement db, Scope sc, Sql tr, ISink sink)
    {
        bool table = db.Options.Any(o => o.OptionKind == DbccOptionKind.TableResults);
        bool noInfo = db.Options.Any(o => o.OptionKind == DbccOptionKind.NoInfoMessages);
        tr.Sc = sc;
        switch (db.Command)
        {
            case DbccCommand.OpenTran:
                {
                    string dbName = db.Literals.Count > 0 ? ToText(EvalSql(tr.R(db.Literals[0].Value), null)) : Database;
                    // Only the SPID, LSN and start time come from the server; the other rows are
                    // fixed values.
                    var rs = Query($@"SELECT k, v FROM (SELECT pid, backend_xid, xact_start FROM pg_stat_activity
                          WHERE datname = current_database() AND backend_xid IS NOT NULL AND lower(application_name) = lower({Lit(dbName)})
                          ORDER BY xact_start LIMIT 1) a,
                        LATERAL (VALUES (1, 'OLDACT_SPID', a.pid::text), (2, 'OLDACT_UID', '1'), (3, 'OLDACT_NAME', 'user_transaction'),
                          (4, 'OLDACT_RECOVERYUNITID', '0'), (5, 'OLDACT_LSN', '(' || a.backend_xid::text || ':0:0)'),
                          (6, 'OLDACT_STARTTIME', tsql.totext(a.xact_start::timestamp, 109)), (7, 'OLDACT_SID', '0x01')) x(n, k, v) ORDER BY n",
                        new[] { "ActiveTransaction", "Details" });
                    if (table) { sink.Rows(rs); return; }
                    if (rs.Rows.Count == 0) { if (!noInfo) sink.Info("No active open transactions."); return; }
                    sink.Info($"Oldest active transaction:\n    SPID (server process ID): {rs.Rows[0][1]}\n    Name          : user_transaction\n    Start time    : {rs.Rows[5][1]}");
                    return;
                }
            case DbccCommand.InputBuffer:
                {
                    int pid = Convert.ToInt32(EvalSql(tr.R(db.Literals[0].Value), null));
                    // EventInfo is the backend's last PostgreSQL statement, which is SQL
                    // translated from the client's T-SQL, and Parameters is always 0.
                    sink.Rows(Query($"SELECT 'Language Event'::text, 0::int2, query FROM pg_stat_activity WHERE pid = {pid}",
                        new[] { "EventType", "Parameters", "EventInfo" }));
                    return;
                }
        }
        throw No("DBCC " + db.Command);
    }

    void Kill(int pid)
    {
        if (pid == Spid) throw new TsqlError(6104, "Cannot use KILL to kill your own process.");
        var ok = Scalar($"SELECT pg_terminate_backend(pid) FROM pg_stat_activity WHERE pid = {pid} AND datname = current_database()");
        if (ok == null) throw new TsqlError(6106, $"Process ID {pid} is not an active process ID.");
        if (live.TryGetValue(pid, out var s)) s.Lost = true;
        s?.OnKill?.Invoke();
    }

    // ALTER DATABASE x SET SINGLE_USER WITH ROLLBACK IMMEDIATE ends the other sessions of x; MULTI_USER is the normal state.
    void AlterDb(AlterDatabaseSetStatement a)
    {
        string db = a.DatabaseName.Value;
        if (!SchemaExists(Pg, db)) throw new TsqlError(5011, $"User does not have permission to alter database '{db}', the database does not exist, or the database is not in a state that allows access checks.");
        foreach (var o in a.Options)
        {
            if (o is not DatabaseOption { OptionKind: DatabaseOptionKind.SingleUser or DatabaseOptionKind.MultiUser or DatabaseOptionKind.RestrictedUser })
                throw No("ALTER DATABASE SET " + o.OptionKind);
            // No user mode is stored. SINGLE_USER and RESTRICTED_USER only end the other sessions
            // now, and, unlike in SQL Server, new sessions can still connect afterwards.
            if (o.OptionKind == DatabaseOptionKind.MultiUser) continue;
            foreach (var s in live.Values.Where(s => s != this && s.Database.Equals(db, StringComparison.OrdinalIgnoreCase)).ToList())
            {
                if (a.Termination == null) throw new TsqlError(5064, $"Changes to the state or options of database '{db}' cannot be made at this time. The database is in single-user mode, and a user is currently connected to it.");
                Kill(s.Spid);
            }
        }
    }

    // ---------- BACKUP / RESTORE (pg_dump / pg_restore of the database's schema) ----------
    string DiskFile(IList<DeviceInfo> devs, Scope sc, Sql tr)
    {
        if (devs.Count != 1 || devs[0].DeviceType != DeviceType.Disk && devs[0].DeviceType != DeviceType.None) throw No("backup devices other than one DISK");
        tr.Sc = sc;
        string f = ToText(EvalSql(tr.R(devs[0].PhysicalDevice), null));
        f = f.Replace('\\', '/');
        if (f.Length >= 2 && f[1] == ':') f = f[2..];
        return f;
    }

    static string PgBin(string tool) => File.Exists("/usr/lib/postgresql/15/bin/" + tool) ? "/usr/lib/postgresql/15/bin/" + tool : tool;

    string RunTool(string tool, params string[] args)
    {
        var psi = new ProcessStartInfo(PgBin(tool)) { RedirectStandardError = true, RedirectStandardOutput = true };
        foreach (var a in args) psi.ArgumentList.Add(a);
        psi.Environment["PGPORT"] = Environment.GetEnvironmentVariable("SQLSTANDIN_PGPORT") ?? "5433";
        using var p = Process.Start(psi);
        string o = p.StandardOutput.ReadToEnd(), e = p.StandardError.ReadToEnd();
        p.WaitForExit();
        if (p.ExitCode != 0) throw new TsqlError(3013, $"{tool} failed: {e.Trim()}");
        return o;
    }

    string DbName(IdentifierOrValueExpression n, Scope sc, Sql tr) { tr.Sc = sc; return n.Identifier?.Value ?? ToText(EvalSql(tr.R(n.ValueExpression), null)); }

    void Backup(BackupDatabaseStatement b, Scope sc, Sql tr)
    {
        string db = DbName(b.DatabaseName, sc, tr), f = DiskFile(b.Devices, sc, tr);
        if (!SchemaExists(Pg, db)) throw new TsqlError(911, $"Database '{db}' does not exist.");
        if (b.Files.Count > 0) throw No("file or filegroup backups");
        // The backup file is a pg_dump custom-format archive of the schema, which SQL Server
        // cannot read, and BACKUP options are not read.
        RunTool("pg_dump", "-h", "127.0.0.1", "-U", "postgres", "-Fc", "-n", Q(db), "-f", f, "sqlserver");
    }

    void Restore(RestoreStatement r, Scope sc, Sql tr)
    {
        if (r.Kind != RestoreStatementKind.Database) throw No("RESTORE " + r.Kind);
        string db = DbName(r.DatabaseName, sc, tr), f = DiskFile(r.Devices, sc, tr), target = db.ToLowerInvariant();
        if (!File.Exists(f)) throw new TsqlError(3201, $"Cannot open backup device '{f}'. Operating system error 2(The system cannot find the file specified.).");
        string list = RunTool("pg_restore", "-l", f);
        var m = System.Text.RegularExpressions.Regex.Match(list, @"\d+; \d+ \d+ SCHEMA - (\S+) ");
        if (!m.Success) throw new TsqlError(3241, $"The media family on device '{f}' is incorrectly formed. SQL Server cannot process this media family.");
        string src = m.Groups[1].Value;
        if (Database.Equals(db, StringComparison.OrdinalIgnoreCase))
            throw new TsqlError(3102, $"RESTORE cannot process database '{db}' because it is in use by this session. It is recommended that the master database be used when performing this operation.");
        for (int i = 0; i < 20 && live.Values.Any(s => s != this && s.Database.Equals(db, StringComparison.OrdinalIgnoreCase)); i++) Thread.Sleep(100);
        if (live.Values.Any(s => s != this && s.Database.Equals(db, StringComparison.OrdinalIgnoreCase)))
            throw new TsqlError(3101, "Exclusive access could not be obtained because the database is in use.");
        string tmp = src + "$restore";
        // The target schema is always dropped first, and REPLACE, MOVE and other RESTORE options
        // are not read.
        Raw($"DROP SCHEMA IF EXISTS {Q(target)} CASCADE");
        bool moved = src != target && SchemaExists(Pg, src);
        if (moved) Raw($"ALTER SCHEMA {Q(src)} RENAME TO {Q(tmp)}");
        try
        {
            RunTool("pg_restore", "-h", "127.0.0.1", "-U", "postgres", "-d", "sqlserver", f);
            if (src != target) Raw($"ALTER SCHEMA {Q(src)} RENAME TO {Q(target)}");
        }
        finally { if (moved) Raw($"ALTER SCHEMA {Q(tmp)} RENAME TO {Q(src)}"); }
        loadedNames.TryRemove(target, out _);
    }
}
