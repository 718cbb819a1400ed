// Stand-in for SQL Server for this project: renders T-SQL (ScriptDom tree and tokens) as PostgreSQL SQL.
// Functions and operators PostgreSQL lacks live in schema tsql (tsql.sql); names are folded to lower case.
using System.Text;
using Microsoft.SqlServer.TransactSql.ScriptDom;

sealed class Sql
{
    readonly IList<TSqlParserToken> T;
    readonly Session ses;
    readonly Dictionary<int, List<TSqlFragment>> over = new();
    readonly HashSet<TSqlFragment> active = new();
    public Scope Sc;

    public Sql(TSqlFragment root, Session ses)
    {
        T = root.ScriptTokenStream; this.ses = ses;
        root.Accept(new Collector(this));
    }

    void Add(TSqlFragment f)
    {
        if (f.FirstTokenIndex < 0) return;
        if (!over.TryGetValue(f.FirstTokenIndex, out var l)) over[f.FirstTokenIndex] = l = new();
        l.Add(f);
    }

    static readonly HashSet<string> Mapped = new(StringComparer.OrdinalIgnoreCase) {
        "ISNULL", "LEN", "REPLICATE", "STR", "ISNUMERIC", "GETDATE", "GETUTCDATE", "MONTH", "YEAR", "DAY", "ROUND",
        "RTRIM", "LTRIM", "CHARINDEX", "REPLACE", "SPACE", "ISDATE", "OBJECT_ID", "DB_NAME", "DATEADD", "DATEDIFF",
        "DATEPART", "DATENAME", "NEWID", "DATALENGTH", "CHAR", "SYSDATETIME", "SUSER_SNAME", "HOST_NAME", "PATINDEX", "STUFF" };

    sealed class Collector : TSqlFragmentVisitor
    {
        readonly Sql s;
        public Collector(Sql s) { this.s = s; }
        public override void Visit(FunctionCall n) { if (Mapped.Contains(n.FunctionName.Value) || n.CallTarget != null) s.Add(n); }
        public override void Visit(CastCall n) => s.Add(n);
        public override void Visit(ConvertCall n) => s.Add(n);
        public override void Visit(TryCastCall n) => s.Add(n);
        public override void Visit(TryConvertCall n) => s.Add(n);
        public override void Visit(LikePredicate n) => s.Add(n);
        public override void Visit(SchemaObjectName n) => s.Add(n);
        public override void Visit(ColumnReferenceExpression n) { if (n.MultiPartIdentifier?.Count > 2) s.Add(n); }
        public override void Visit(VariableTableReference n) => s.Add(n);
        public override void Visit(AssignmentSetClause n) => s.Add(n);
        public override void Visit(QuerySpecification n) { if (n.TopRowFilter != null) { s.Add(n); s.Add(n.TopRowFilter); } }
        public override void Visit(SelectScalarExpression n) { if (n.ColumnName != null) s.Add(n); }
        public override void Visit(SelectSetVariable n) => s.Add(n);
        public override void Visit(InsertSpecification n) => s.Add(n);
        public override void Visit(DeleteSpecification n) => s.Add(n);
        public override void Visit(UpdateSpecification n) => s.Add(n);
        public override void Visit(IIfCall n) => s.Add(n);
        public override void Visit(ParameterlessCall n) => s.Add(n);
        public override void Visit(NamedTableReference n) { if (n.TableHints.Count > 0) s.Add(n); }
        public override void Visit(ExpressionWithSortOrder n) => s.Add(n);
    }

    public string R(TSqlFragment f) => f == null ? "" : R(f.FirstTokenIndex, f.LastTokenIndex, null);

    string R(int a, int b, TSqlFragment self)
    {
        var sb = new StringBuilder();
        if (self != null) active.Add(self);
        try
        {
            for (int i = a; i <= b; i++)
            {
                if (over.TryGetValue(i, out var l))
                {
                    TSqlFragment n = null;
                    foreach (var x in l)
                        if (!active.Contains(x) && x.LastTokenIndex <= b && (n == null || x.LastTokenIndex > n.LastTokenIndex)) n = x;
                    if (n != null)
                    {
                        active.Add(n);
                        try { Put(sb, Special(n)); } finally { active.Remove(n); }
                        i = n.LastTokenIndex; continue;
                    }
                }
                Put(sb, Tok(i));
            }
        }
        finally { if (self != null) active.Remove(self); }
        return sb.ToString();
    }

    // SQL Server reads "=5AND" as 5 AND; PostgreSQL wants a space after the number.
    static void Put(StringBuilder sb, string s)
    {
        if (sb.Length > 0 && s.Length > 0 && char.IsAsciiDigit(sb[^1]) && (char.IsLetter(s[0]) || s[0] == '_')) sb.Append(' ');
        sb.Append(s);
    }

    bool NextIsParen(int i)
    {
        for (int j = i + 1; j < T.Count; j++)
        {
            var tt = T[j].TokenType;
            if (tt == TSqlTokenType.WhiteSpace || tt == TSqlTokenType.SingleLineComment || tt == TSqlTokenType.MultilineComment) continue;
            return tt == TSqlTokenType.LeftParenthesis;
        }
        return false;
    }

    public static string Unquote(string s) =>
        s.StartsWith("[") ? s[1..^1].Replace("]]", "]") : s.StartsWith("\"") ? s[1..^1].Replace("\"\"", "\"") : s;

    string Tok(int i)
    {
        var t = T[i];
        switch (t.TokenType)
        {
            case TSqlTokenType.SingleLineComment: case TSqlTokenType.MultilineComment: return " ";
            case TSqlTokenType.QuotedIdentifier: case TSqlTokenType.AsciiStringOrQuotedIdentifier: return Session.Q(Unquote(t.Text));
            case TSqlTokenType.Identifier:
                return !t.Text.StartsWith("#") && NextIsParen(i) ? t.Text.ToLowerInvariant() : Session.Q(t.Text);
            case TSqlTokenType.Variable: return VarSql(t.Text);
            case TSqlTokenType.UnicodeStringLiteral: return t.Text[1..];
            case TSqlTokenType.Semicolon: return " ";
            default: return t.Text;
        }
    }

    public string VarSql(string name)
    {
        if (name.StartsWith("@@")) return ses.Global(name);
        var v = ses.GetVar(Sc, name);
        return v.Sql ?? ses.Literal(v.Value, v.PgType);
    }

    static TsqlError No(string what) => new(50000, "The SQL Server stand-in does not carry " + what + ".");

    string Special(TSqlFragment n)
    {
        switch (n)
        {
            case FunctionCall f: return Fn(f);
            case CastCall c: return CastSql(R(c.Parameter), c.DataType, null);
            case ConvertCall c: return CastSql(R(c.Parameter), c.DataType, c.Style == null ? null : R(c.Style));
            case TryCastCall c: return CastSql(R(c.Parameter), c.DataType, null);
            case TryConvertCall c: return CastSql(R(c.Parameter), c.DataType, c.Style == null ? null : R(c.Style));
            case LikePredicate l:
                return $"(({R(l.FirstExpression)})::text COLLATE \"und-x-icu\" {(l.NotDefined ? "NOT " : "")}ILIKE ({R(l.SecondExpression)})::text COLLATE \"und-x-icu\"" +
                       (l.EscapeExpression != null ? $" ESCAPE {R(l.EscapeExpression)})" : " ESCAPE '')");
            case SchemaObjectName s: return Name(s);
            case ColumnReferenceExpression c:
                { var ids = c.MultiPartIdentifier.Identifiers; return Session.Q(ids[^2].Value) + "." + Session.Q(ids[^1].Value); }
            case VariableTableReference v:
                {
                    if (!Sc.Tables.TryGetValue(v.Variable.Name, out var t)) throw new TsqlError(1087, $"Must declare the table variable \"{v.Variable.Name}\".");
                    return t + (v.Alias != null ? " " + Session.Q(v.Alias.Value) : "");
                }
            case AssignmentSetClause a:
                {
                    if (a.Variable != null) throw No("variable assignment inside UPDATE ... SET");
                    string col = Session.Q(a.Column.MultiPartIdentifier.Identifiers[^1].Value), val = R(a.NewValue);
                    string op = a.AssignmentKind switch
                    {
                        AssignmentKind.Equals => null, AssignmentKind.AddEquals => "+", AssignmentKind.SubtractEquals => "-",
                        AssignmentKind.MultiplyEquals => "*", AssignmentKind.DivideEquals => "/", _ => throw No("this compound assignment")
                    };
                    return op == null ? $"{col} = {val}" : $"{col} = {col} {op} ({val})";
                }
            case QuerySpecification q:
                {
                    var top = q.TopRowFilter;
                    if (top.WithTies) throw No("TOP ... WITH TIES");
                    string body = R(q);
                    if (top.Percent) return body;
                    return body + " LIMIT (" + R(top.Expression) + ")";
                }
            case TopRowFilter top:
                if (top.Percent && !(top.Expression is IntegerLiteral { Value: "100" } || top.Expression is ParenthesisExpression { Expression: IntegerLiteral { Value: "100" } }))
                    throw No("TOP n PERCENT");
                return " ";
            case SelectScalarExpression s: return R(s.Expression) + " AS " + Session.Q(s.ColumnName.Value);
            case SelectSetVariable sv:
                {
                    var v = ses.GetVar(Sc, sv.Variable.Name);
                    if (sv.AssignmentKind != AssignmentKind.Equals) throw No("compound assignment in SELECT @v");
                    return v.Type != null ? CastSql(R(sv.Expression), v.Type, null) : R(sv.Expression);
                }
            case InsertSpecification ins:
                {
                    if (ins.OutputClause != null || ins.OutputIntoClause != null) throw No("OUTPUT clauses");
                    var sb = new StringBuilder("INSERT INTO ").Append(R(ins.Target));
                    if (ins.Columns.Count > 0) sb.Append(" (").Append(string.Join(", ", ins.Columns.Select(c => Session.Q(c.MultiPartIdentifier.Identifiers[^1].Value)))).Append(')');
                    return sb.Append(' ').Append(R(ins.InsertSource)).ToString();
                }
            case DeleteSpecification d:
                if (d.FromClause != null || d.TopRowFilter != null || d.OutputClause != null) throw No("DELETE with a second FROM, TOP or OUTPUT");
                return "DELETE FROM " + R(d.Target) + (d.WhereClause != null ? " " + R(d.WhereClause) : "");
            case UpdateSpecification u:
                if (u.FromClause != null || u.TopRowFilter != null || u.OutputClause != null) throw No("UPDATE ... FROM, UPDATE TOP or OUTPUT");
                return R(u);
            case IIfCall c: return $"(CASE WHEN {R(c.Predicate)} THEN {R(c.ThenExpression)} ELSE {R(c.ElseExpression)} END)";
            case ParameterlessCall p:
                // Every parameterless call other than CURRENT_TIMESTAMP gives the fixed text 'dbo'
                // in this stub, while SQL Server's CURRENT_USER, SYSTEM_USER and the like return
                // the actual user or login name.
                return p.ParameterlessCallType == ParameterlessCallType.CurrentTimestamp ? "tsql.getdate()" : "'dbo'";
            case NamedTableReference t: // locking hints have no PostgreSQL form: the table and its alias stay
                return R(t.FirstTokenIndex, Math.Max(t.SchemaObject.LastTokenIndex, t.Alias?.LastTokenIndex ?? 0), t);
            case ExpressionWithSortOrder o: // SQL Server sorts NULL first
                return R(o.Expression) + (o.SortOrder == SortOrder.Descending ? " DESC NULLS LAST" : " ASC NULLS FIRST");
        }
        throw No(n.GetType().Name);
    }

    public string Name(SchemaObjectName s)
    {
        if (s.ServerIdentifier != null) throw No("four-part names (linked servers)");
        string b = s.BaseIdentifier.Value;
        if (s.DatabaseIdentifier != null && !b.StartsWith("#")) return Session.Q(s.DatabaseIdentifier.Value) + "." + Session.Q(b);
        string sch = s.SchemaIdentifier?.Value;
        if (sch != null && sch.Equals("information_schema", StringComparison.OrdinalIgnoreCase)) return "information_schema." + Session.Q(b);
        return Session.Q(b);
    }

    string Fn(FunctionCall f)
    {
        string name = f.FunctionName.Value.ToUpperInvariant();
        var a = f.Parameters;
        if (!Mapped.Contains(name))
        {
            if (f.OverClause != null || f.UniqueRowFilter == UniqueRowFilter.Distinct) throw No("this call form of " + name);
            return Session.Q(name) + "(" + string.Join(", ", a.Select(R)) + ")";
        }
        switch (name)
        {
            case "DATEADD": case "DATEDIFF": case "DATEPART": case "DATENAME":
                {
                    string part = a[0] is ColumnReferenceExpression c ? c.MultiPartIdentifier.Identifiers[^1].Value : R(a[0]).Trim('\'', ' ', '"');
                    return $"tsql.{name.ToLowerInvariant()}('{part.ToLowerInvariant().Replace("'", "")}', {string.Join(", ", a.Skip(1).Select(R))})";
                }
            case "NEWID": return "gen_random_uuid()";
            case "DATALENGTH": return $"octet_length({R(a[0])})";
            case "CHAR": return $"chr({R(a[0])})";
            case "SYSDATETIME": return "tsql.getdate()";
            case "PATINDEX": case "STUFF": throw No(name);
        }
        return $"tsql.{name.ToLowerInvariant()}({string.Join(", ", a.Select(R))})";
    }

    // ---------- types ----------
    public static (string name, int[] args) TypeOf(DataTypeReference t)
    {
        string n = t.Name.BaseIdentifier.Value.ToLowerInvariant();
        var args = (t as ParameterizedDataTypeReference)?.Parameters.Select(p => p is MaxLiteral ? -1 : int.Parse(p.Value)).ToArray() ?? Array.Empty<int>();
        return (n, args);
    }

    public static string CastSql(string x, DataTypeReference t, string style)
    {
        var (n, a) = TypeOf(t);
        string st = style != null ? ", " + style : "";
        switch (n)
        {
            case "int": case "integer": return $"CAST(tsql.trunc0({x}) AS int4)";
            case "smallint": case "tinyint": return $"CAST(tsql.trunc0({x}) AS int2)";
            case "bigint": return $"CAST(tsql.trunc0({x}) AS int8)";
            case "char": case "nchar": return $"rpad(tsql.totext({x}{st}), {(a.Length > 0 ? a[0] : 30)})";
            case "varchar": case "nvarchar": case "sysname":
                return a.Length > 0 && a[0] < 0 ? $"tsql.totext({x}{st})" : $"left(tsql.totext({x}{st}), {(a.Length > 0 ? a[0] : 30)})";
            case "text": case "ntext": case "xml": return $"tsql.totext({x}{st})";
            case "datetime": case "smalldatetime": case "datetime2": return $"tsql.todatetime({x}{st})";
            case "date": return $"CAST(tsql.todatetime({x}{st}) AS date)";
            case "time": return $"CAST(tsql.todatetime({x}{st}) AS time)";
            case "sql_variant": return x;
        }
        return $"CAST({x} AS {PgType(t)})";
    }

    public static string PgType(DataTypeReference t, bool ddl = false)
    {
        var (n, a) = TypeOf(t);
        switch (n)
        {
            case "int": case "integer": return "int4";
            case "smallint": case "tinyint": return "int2";
            case "bigint": return "int8";
            case "bit": return "boolean";
            case "numeric": case "decimal": return $"numeric({(a.Length > 0 ? a[0] : 18)},{(a.Length > 1 ? a[1] : 0)})";
            case "money": return "numeric(19,4)";
            case "smallmoney": return "numeric(10,4)";
            case "float": return a.Length > 0 && a[0] <= 24 ? "float4" : "float8";
            case "real": return "float4";
            case "datetime": case "smalldatetime": case "datetime2": return "timestamp(3)";
            case "date": return "date";
            case "time": return "time";
            case "char": case "nchar": return $"char({(a.Length > 0 ? a[0] : 1)})" + (ddl ? " COLLATE tsql.ci" : "");
            case "varchar": case "nvarchar": case "text": case "ntext": case "sysname": case "xml": case "sql_variant":
                return "bpchar" + (ddl ? " COLLATE tsql.ci" : "");
            case "varbinary": case "binary": case "image": case "timestamp": case "rowversion": return "bytea";
            case "uniqueidentifier": return "uuid";
        }
        throw No("the data type " + n);
    }

    // Column definition of CREATE TABLE / ALTER TABLE ADD / DECLARE @t TABLE.
    public string ColumnDef(ColumnDefinition cd, string table, List<string> after, bool ddl = true)
    {
        string col = Session.Q(cd.ColumnIdentifier.Value);
        ses.RegisterName(cd.ColumnIdentifier.Value, ddl && !table.StartsWith("\"#"));
        if (cd.ComputedColumnExpression != null) throw No("computed columns");
        var sb = new StringBuilder(col).Append(' ').Append(PgType(cd.DataType, ddl));
        var (n, a) = TypeOf(cd.DataType);
        if (ddl && n is "varchar" or "nvarchar" && a.Length > 0 && a[0] > 0)
            sb.Append($" CONSTRAINT {Session.Q(cd.ColumnIdentifier.Value + "$len")} CHECK (char_length({col}) <= {a[0]})");
        if (cd.IdentityOptions != null)
        {
            string seq = Session.Q(Unq(table) + "$" + cd.ColumnIdentifier.Value + "$seq");
            string seed = cd.IdentityOptions.IdentitySeed != null ? R(cd.IdentityOptions.IdentitySeed) : "1";
            string inc = cd.IdentityOptions.IdentityIncrement != null ? R(cd.IdentityOptions.IdentityIncrement) : "1";
            ses.Raw($"DROP SEQUENCE IF EXISTS {seq}; CREATE {(table.StartsWith("\"#") ? "TEMP " : "")}SEQUENCE {seq} START WITH {seed} INCREMENT BY {inc} MINVALUE {seed}");
            sb.Append($" NOT NULL DEFAULT nextval('{seq.Replace("'", "''")}')");
            after.Add($"ALTER SEQUENCE {seq} OWNED BY {table}.{col}");
        }
        if (cd.DefaultConstraint != null) sb.Append(" DEFAULT ").Append(R(cd.DefaultConstraint.Expression));
        foreach (var c in cd.Constraints)
        {
            if (c.ConstraintIdentifier != null) sb.Append(" CONSTRAINT ").Append(Session.Q(c.ConstraintIdentifier.Value));
            switch (c)
            {
                case NullableConstraintDefinition nc: sb.Append(nc.Nullable ? " NULL" : " NOT NULL"); break;
                case UniqueConstraintDefinition u: sb.Append(u.IsPrimaryKey ? " PRIMARY KEY" : " UNIQUE"); break;
                case CheckConstraintDefinition ch: sb.Append(" CHECK (").Append(R(ch.CheckCondition)).Append(')'); break;
                case ForeignKeyConstraintDefinition fk:
                    sb.Append(" REFERENCES ").Append(Name(fk.ReferenceTableName));
                    if (fk.ReferencedTableColumns.Count > 0) sb.Append(" (").Append(string.Join(", ", fk.ReferencedTableColumns.Select(i => Session.Q(i.Value)))).Append(')');
                    sb.Append(FkActions(fk));
                    break;
                default: throw No("column constraint " + c.GetType().Name);
            }
        }
        return sb.ToString();
    }

    static string Unq(string quoted) => quoted.Trim('"');

    /// <summary>
    /// ON DELETE or ON UPDATE SET DEFAULT adds no clause here, so PostgreSQL falls back to NO
    /// ACTION, whereas SQL Server applies the column default.
    /// </summary>
    static string FkActions(ForeignKeyConstraintDefinition fk) =>
        (fk.DeleteAction == DeleteUpdateAction.Cascade ? " ON DELETE CASCADE" : fk.DeleteAction == DeleteUpdateAction.SetNull ? " ON DELETE SET NULL" : "") +
        (fk.UpdateAction == DeleteUpdateAction.Cascade ? " ON UPDATE CASCADE" : fk.UpdateAction == DeleteUpdateAction.SetNull ? " ON UPDATE SET NULL" : "");

    public string TableConstraint(ConstraintDefinition c, string table, List<string> after)
    {
        string head = c.ConstraintIdentifier != null ? "CONSTRAINT " + Session.Q(c.ConstraintIdentifier.Value) + " " : "";
        switch (c)
        {
            case UniqueConstraintDefinition u:
                return head + (u.IsPrimaryKey ? "PRIMARY KEY (" : "UNIQUE (") + string.Join(", ", u.Columns.Select(x => Session.Q(x.Column.MultiPartIdentifier.Identifiers[^1].Value))) + ")";
            case ForeignKeyConstraintDefinition fk:
                return head + "FOREIGN KEY (" + string.Join(", ", fk.Columns.Select(i => Session.Q(i.Value))) + ") REFERENCES " + Name(fk.ReferenceTableName) +
                       (fk.ReferencedTableColumns.Count > 0 ? " (" + string.Join(", ", fk.ReferencedTableColumns.Select(i => Session.Q(i.Value))) + ")" : "") + FkActions(fk);
            case CheckConstraintDefinition ch: return head + "CHECK (" + R(ch.CheckCondition) + ")";
            case DefaultConstraintDefinition d:
                after.Add($"ALTER TABLE {table} ALTER COLUMN {Session.Q(d.Column.Value)} SET DEFAULT {R(d.Expression)}");
                return null;
        }
        throw No("table constraint " + c.GetType().Name);
    }

    // Result column names as SQL Server gives them: alias, or the column as written, or none; "*" expands later.
    public static List<string> ResultNames(QueryExpression q)
    {
        while (true)
        {
            if (q is BinaryQueryExpression b) q = b.FirstQueryExpression;
            else if (q is QueryParenthesisExpression p) q = p.QueryExpression;
            else break;
        }
        var l = new List<string>();
        if (q is not QuerySpecification qs) return null;
        foreach (var e in qs.SelectElements)
            l.Add(e switch
            {
                SelectScalarExpression { ColumnName: not null } s => s.ColumnName.Value,
                SelectScalarExpression { Expression: ColumnReferenceExpression { ColumnType: ColumnType.Regular } c } => c.MultiPartIdentifier.Identifiers[^1].Value,
                SelectScalarExpression => "",
                _ => "*"
            });
        return l;
    }
}
