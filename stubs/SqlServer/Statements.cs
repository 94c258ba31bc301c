// Stand-in for Microsoft SQL Server: what each T-SQL statement does.
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServerStandIn;

public sealed partial class Session
{
    Flow Exec(TSqlStatement st, Frame f)
    {
        switch (st)
        {
            case BeginEndBlockStatement b:
                foreach (var s in b.StatementList.Statements) { var fl = Exec(s, f); if (fl != Flow.Next) return fl; }
                return Flow.Next;
            case IfStatement i:
                if (Test(i.Predicate, f)) return Exec(i.ThenStatement, f);
                return i.ElseStatement != null ? Exec(i.ElseStatement, f) : Flow.Next;
            case WhileStatement wh:
                while (Test(wh.Predicate, f))
                {
                    var fl = Exec(wh.Statement, f);
                    if (fl == Flow.Break) break;
                    if (fl == Flow.Return) return fl;
                }
                return Flow.Next;
            case BreakStatement: return Flow.Break;
            case ContinueStatement: return Flow.Continue;
            case ReturnStatement r:
                if (r.Expression != null) f.ReturnValue = Eval(r.Expression, f);
                return Flow.Return;
            case TryCatchStatement tc:
                try { foreach (var s in tc.TryStatements.Statements) { var fl = Exec(s, f); if (fl != Flow.Next) return fl; } }
                catch (SqlError e) { errorNumber = e.Number; foreach (var s in tc.CatchStatements.Statements) { var fl = Exec(s, f); if (fl != Flow.Next) return fl; } }
                return Flow.Next;
            case DeclareVariableStatement d:
                foreach (var v in d.Declarations)
                {
                    var t = TypeOf(v.DataType);
                    f.Vars[v.VariableName.Value] = new Var { Type = t, Value = v.Value == null ? null : Coerce(Eval(v.Value, f), t) };
                }
                return Flow.Next;
            case DeclareTableVariableStatement dt:
                {
                    var name = dt.Body.VariableName.Value;
                    Run($"DROP TABLE IF EXISTS temp.{Q(name)}");
                    Run(CreateTableSql("temp." + Q(name), dt.Body.Definition, f));
                    f.TableVars.Add(name);
                    return Flow.Next;
                }
            case SetVariableStatement sv:
                {
                    if (!f.Vars.TryGetValue(sv.Variable.Name, out var v)) throw new SqlError(137, $"Must declare the scalar variable \"{sv.Variable.Name}\".");
                    var value = Eval(sv.Expression, f);
                    if (sv.AssignmentKind == AssignmentKind.AddEquals) value = Functions.Add(v.Value, value);
                    v.Value = Coerce(value, v.Type);
                    return Flow.Next;
                }
            case SelectStatement sel: Select(sel, f); return Flow.Next;
            case InsertStatement ins: { var sql = Rewriter.Insert(this, ins, f, out var target); Dml(sql, f, 0xC3, target, TriggerActionType.Insert); return Flow.Next; }
            case UpdateStatement up: { var sql = Rewriter.Update(this, up.UpdateSpecification, f, out var target); Dml(sql, f, 0xC5, target, TriggerActionType.Update); return Flow.Next; }
            case DeleteStatement del: { var sql = Rewriter.Delete(this, del.DeleteSpecification, f, out var target); Dml(sql, f, 0xC4, target, TriggerActionType.Delete); return Flow.Next; }
            // TRUNCATE TABLE becomes a DELETE, so the identity counter keeps counting, where SQL
            // Server resets it to the seed.
            case TruncateTableStatement tr: Run("DELETE FROM " + TableName(tr.TableName)); return Flow.Next;
            case ExecuteStatement ex: ExecStatement(ex, f); return Flow.Next;
            case UseStatement u: Use(u.DatabaseName.Value); w.EnvChange(1, CurrentDb, CurrentDb); return Flow.Next;
            case BeginTransactionStatement: BeginTran(); return Flow.Next;
            case CommitTransactionStatement: CommitTran(false); return Flow.Next;
            case RollbackTransactionStatement: RollbackTran(); return Flow.Next;
            // SAVE TRANSACTION sets no savepoint, and ROLLBACK always undoes the whole
            // transaction, where SQL Server can roll back to a named savepoint.
            case SaveTransactionStatement: return Flow.Next;
            case PredicateSetStatement ps:
                // Of these SET options only NOCOUNT has an effect; the others, such as ANSI_NULLS,
                // are accepted and ignored, unlike SQL Server.
                if ((ps.Options & SetOptions.NoCount) != 0) noCount = ps.IsOn;
                return Flow.Next;
            case AlterTableTriggerModificationStatement tm:
                {
                    var schema = Schema(tm.SchemaObjectName.DatabaseIdentifier?.Value ?? CurrentDb);
                    var names = tm.All ? "" : " AND name IN (" + string.Join(",", tm.TriggerNames.Select(n => Lit(n.Value))) + ")";
                    Query($"UPDATE {Q(schema)}.__objects SET disabled = @d WHERE type = 'TR' AND parent = @p{names}",
                        new() { ["@d"] = tm.TriggerEnforcement == TriggerEnforcement.Disable ? 1L : 0L, ["@p"] = tm.SchemaObjectName.BaseIdentifier.Value });
                    return Flow.Next;
                }
            // These statements do nothing here: no index is built or dropped, IDENTITY_INSERT,
            // ROWCOUNT and isolation levels change nothing, and GRANT, DENY, REVOKE and DBCC are
            // silently accepted, while SQL Server carries each out.
            case SetIdentityInsertStatement: case SetTransactionIsolationLevelStatement: case SetCommandStatement:
            case SetRowCountStatement: case AlterDatabaseSetStatement: case CreateIndexStatement: case DropIndexStatement:
            case AlterTableAlterColumnStatement: case AlterTableConstraintModificationStatement:
            case SetErrorLevelStatement: case GrantStatement: case DenyStatement: case RevokeStatement: case DbccStatement:
            case AlterDatabaseModifyNameStatement: case AlterDatabaseCollateStatement:
                return Flow.Next;
            case DeclareCursorStatement dc: cursors[dc.Name.Value] = (dc.CursorDefinition.Select, f.Text, null, 0); return Flow.Next;
            case OpenCursorStatement oc:
                {
                    var c = Cursor(oc.Cursor.Name.Value);
                    // The rows are read once at OPEN, like a STATIC cursor whatever the DECLARE
                    // says, and FETCH always takes the next row whatever direction it names and
                    // sends no row when there is no INTO; SQL Server honours the cursor options
                    // and fetch directions.
                    var rows = new List<object[]>(); Exec(Rewriter.Query(this, c.select, new Frame { Text = c.text }, out _), f, rows, out _);
                    cursors[oc.Cursor.Name.Value] = (c.select, c.text, rows, 0); return Flow.Next;
                }
            case FetchCursorStatement fc:
                {
                    var c = Cursor(fc.Cursor.Name.Value);
                    if (c.rows == null || c.pos >= c.rows.Count) { fetchStatus = -1; return Flow.Next; }
                    var row = c.rows[c.pos]; cursors[fc.Cursor.Name.Value] = (c.select, c.text, c.rows, c.pos + 1); fetchStatus = 0;
                    for (int i = 0; i < fc.IntoVariables.Count && i < row.Length; i++)
                        if (f.Vars.TryGetValue(fc.IntoVariables[i].Name, out var v)) v.Value = Coerce(row[i], v.Type);
                    return Flow.Next;
                }
            case CloseCursorStatement cc: { var c = Cursor(cc.Cursor.Name.Value); cursors[cc.Cursor.Name.Value] = (c.select, c.text, null, 0); return Flow.Next; }
            case DeallocateCursorStatement dac: cursors.Remove(dac.Cursor.Name.Value); return Flow.Next;
            case PrintStatement p: w.Info(Values.ToText(Eval(p.Expression, f)) ?? ""); return Flow.Next;
            case RaiseErrorStatement re:
                {
                    var msg = Values.ToText(Eval(re.FirstParameter, f));
                    var args = re.OptionalParameters.Select(a => Eval(a, f)).ToArray();
                    // Only %s and %d are filled in, in order, with no width or precision; a
                    // message given as a number is used as text, not looked up in sys.messages as
                    // SQL Server does, and the state and WITH options are ignored.
                    int i = 0; msg = System.Text.RegularExpressions.Regex.Replace(msg ?? "", "%[sd]", m => i < args.Length ? Values.ToText(args[i++]) : m.Value);
                    int severity = Convert.ToInt32(Values.ToNumber(Eval(re.SecondParameter, f)));
                    if (severity > 10) throw new SqlError(50000, msg);
                    w.Info(msg); return Flow.Next;
                }
            case CreateTableStatement ct:
                {
                    var name = TableName(ct.SchemaObjectName);
                    Run(CreateTableSql(name, ct.Definition, f));
                    if (ct.SchemaObjectName.BaseIdentifier.Value.StartsWith("##")) Server.GlobalTables[ct.SchemaObjectName.BaseIdentifier.Value] = this;
                    return Flow.Next;
                }
            case AlterTableAddTableElementStatement at:
                {
                    var name = TableName(at.SchemaObjectName);
                    foreach (var c in at.Definition.ColumnDefinitions) Run($"ALTER TABLE {name} ADD COLUMN {ColumnSql(c, f, false, true)}");
                    // Of the added table constraints only DEFAULT is kept; CHECK, UNIQUE and
                    // FOREIGN KEY added this way are not enforced, unlike SQL Server.
                    foreach (var d in at.Definition.TableConstraints.OfType<DefaultConstraintDefinition>())
                        SetDefault(name, d.Column.Value, Rewriter.Expression(this, d.Expression, f));
                    return Flow.Next;
                }
            case AlterTableDropTableElementStatement ad:
                {
                    var name = TableName(ad.SchemaObjectName);
                    foreach (var e in ad.AlterTableDropTableElements)
                        if (e.TableElementType == TableElementType.Column) Run($"ALTER TABLE {name} DROP COLUMN {Q(e.Name.Value)}");
                    return Flow.Next;
                }
            case DropTableStatement dr:
                foreach (var o in dr.Objects)
                {
                    var name = TableName(o);
                    if (!Exists(o, "table")) { if (dr.IsIfExists) continue; throw new SqlError(3701, $"Cannot drop the table '{o.BaseIdentifier.Value}', because it does not exist or you do not have permission."); }
                    Run("DROP TABLE " + name);
                    Server.GlobalTables.Remove(o.BaseIdentifier.Value);
                }
                return Flow.Next;
            case DropViewStatement dv:
                foreach (var o in dv.Objects) Run("DROP VIEW " + (dv.IsIfExists ? "IF EXISTS " : "") + TableName(o));
                return Flow.Next;
            case ViewStatementBody v:
                {
                    var name = TableName(v.SchemaObjectName);
                    if (v is not CreateViewStatement) Run("DROP VIEW IF EXISTS " + name);
                    var sel = Rewriter.Query(this, v.SelectStatement, f, out _);
                    Run($"CREATE VIEW {name} AS {sel}");
                    return Flow.Next;
                }
            case ProcedureStatementBody p: SaveObject(p.ProcedureReference.Name, "P", null, p, f, p is CreateProcedureStatement); return Flow.Next;
            case FunctionStatementBody fn: SaveObject(fn.Name, "FN", null, fn, f, fn is CreateFunctionStatement); return Flow.Next;
            case TriggerStatementBody tg: SaveObject(tg.Name, "TR", tg.TriggerObject.Name.BaseIdentifier.Value, tg, f, tg is CreateTriggerStatement); return Flow.Next;
            case DropProcedureStatement dp: DropObjects(dp.Objects, dp.IsIfExists, "procedure"); return Flow.Next;
            case DropFunctionStatement df: DropObjects(df.Objects, df.IsIfExists, "function"); return Flow.Next;
            case DropTriggerStatement dtg: DropObjects(dtg.Objects, dtg.IsIfExists, "trigger"); return Flow.Next;
            case CreateDatabaseStatement cd: CreateDatabase(cd.DatabaseName.Value); return Flow.Next;
            case DropDatabaseStatement dd: foreach (var d in dd.Databases) DropDatabase(d.Value, dd.IsIfExists); return Flow.Next;
            case BackupDatabaseStatement bk: Backup(bk, f); return Flow.Next;
            case RestoreStatement rs: Restore(rs, f); return Flow.Next;
            default:
                // Statements not matched above, THROW and MERGE among them, fail here, where SQL
                // Server runs them.
                throw new SqlError(40000, $"The stand-in does not run {st.GetType().Name} statements.");
        }
    }

    readonly Dictionary<string, (SelectStatement select, string text, List<object[]> rows, int pos)> cursors = new(StringComparer.OrdinalIgnoreCase);
    long fetchStatus = -1;
    (SelectStatement select, string text, List<object[]> rows, int pos) Cursor(string name)
        => cursors.TryGetValue(name, out var c) ? c : throw new SqlError(16916, $"A cursor with the name '{name}' does not exist.");

    bool Test(BooleanExpression b, Frame f)
    {
        var sql = "SELECT CASE WHEN " + Rewriter.Expression(this, b, f) + " THEN 1 ELSE 0 END";
        var rows = new List<object[]>(); Exec(sql, f, rows, out _);
        return rows.Count > 0 && rows[0][0] is long l && l == 1;
    }

    public object Eval(ScalarExpression e, Frame f)
    {
        switch (e)
        {
            case IntegerLiteral i: return long.Parse(i.Value);
            case StringLiteral s: return s.Value;
            case NullLiteral: return null;
            case VariableReference v when f.Vars.TryGetValue(v.Name, out var var): return var.Value;
        }
        var rows = new List<object[]>(); Exec("SELECT " + Rewriter.Expression(this, e, f), f, rows, out _);
        return rows.Count > 0 ? rows[0][0] : null;
    }

    void Done(Frame f, int curCmd, long count)
    {
        rowCount = count;
        w.Done(f.InProc ? 0xFF : 0xFD, TdsWriter.DoneMore | (noCount ? 0 : TdsWriter.DoneCount), curCmd, count);
    }

    int triggerDepth;

    /// <summary>Runs an INSERT, UPDATE or DELETE, then the table's AFTER triggers over the rows it touched.</summary>
    void Dml(string sql, Frame f, int curCmd, string target, TriggerActionType action)
    {
        // The trigger's kind is not checked, so an INSTEAD OF trigger runs after the statement has
        // already changed the rows, where SQL Server runs it in place of the statement.
        var triggers = Triggers(target, action, out var db);
        string ins = null, del = null, capture = null;
        if (triggers.Count > 0)
        {
            int depth = ++triggerDepth;
            ins = Q("__inserted" + depth); del = Q("__deleted" + depth); capture = Q("__capture" + depth);
            var cols = Query($"SELECT name FROM pragma_table_info(@t, @s)", new() { ["@t"] = target.Split('.')[1].Trim('"'), ["@s"] = target.Split('.')[0].Trim('"') }).Select(r => Q((string)r[0])).ToList();
            foreach (var t in new[] { ins, del }) { Run($"DROP TABLE IF EXISTS temp.{t}"); Run($"CREATE TABLE temp.{t} AS SELECT * FROM {target} WHERE 0"); }
            var body = (action != TriggerActionType.Delete ? $"INSERT INTO {ins} VALUES ({string.Join(", ", cols.Select(c => "NEW." + c))}); " : "")
                     + (action != TriggerActionType.Insert ? $"INSERT INTO {del} VALUES ({string.Join(", ", cols.Select(c => "OLD." + c))}); " : "");
            Run($"CREATE TEMP TRIGGER {capture} AFTER {action.ToString().ToUpperInvariant()} ON {target} BEGIN {body}END");
        }
        try
        {
            Run(sql, f);
            long changes = SQLitePCL.raw.sqlite3_changes(Db);
            if (action == TriggerActionType.Insert && changes > 0 && HasIdentity(target))
            {
                long id = LastRowid();
                lastIdentity = id; f.ScopeIdentity = id;
            }
            if (capture != null) Run("DROP TRIGGER " + capture);
            capture = null;
            foreach (var (tr, text) in triggers)
            {
                var tf = new Frame { Text = text, InProc = true, ProcName = tr.Name.BaseIdentifier.Value,
                    TriggerTables = new(StringComparer.OrdinalIgnoreCase) { ["inserted"] = "temp." + ins, ["deleted"] = "temp." + del } };
                // A trigger writes into a fresh writer that is then dropped, so its result sets
                // and messages never reach the client, to which SQL Server sends them.
                var saved = (w, CurrentDb, rowCount, noCount); w = new TdsWriter(); CurrentDb = db;
                try { foreach (var st in tr.StatementList.Statements) if (Exec(st, tf) == Flow.Return) break; }
                finally { (w, CurrentDb, rowCount, noCount) = saved; DropTableVars(tf); }
            }
            Done(f, curCmd, changes);
        }
        finally
        {
            if (triggers.Count > 0)
            {
                if (capture != null) Run("DROP TRIGGER IF EXISTS " + capture);
                Run($"DROP TABLE IF EXISTS temp.{ins}"); Run($"DROP TABLE IF EXISTS temp.{del}");
                triggerDepth--;
            }
        }
    }

    bool HasIdentity(string target)
    {
        var parts = target.Split("\".\"");
        return parts.Length == 2 && Query($"SELECT 1 FROM {parts[0]}\".sqlite_master WHERE name = @n AND sql LIKE '%AUTOINCREMENT%'", new() { ["@n"] = parts[1].Trim('"') }).Count > 0;
    }

    /// <summary>The enabled triggers of a table for an action, with their texts.</summary>
    List<(TriggerStatementBody, string)> Triggers(string target, TriggerActionType action, out string db)
    {
        var list = new List<(TriggerStatementBody, string)>();
        var parts = target.Split("\".\"");
        var schema = parts[0].Trim('"'); db = attached.FirstOrDefault(p => p.Value == schema).Key;
        if (parts.Length != 2 || db == null || schema == "temp" || schema == "tempdb") return list;
        foreach (var r in Query($"SELECT definition FROM {Q(schema)}.__objects WHERE type = 'TR' AND parent = @p AND disabled = 0", new() { ["@p"] = parts[1].Trim('"') }))
        {
            var text = (string)r[0];
            var tr = (TriggerStatementBody)((TSqlScript)(Parse(text, out var err) ?? throw new SqlError(102, err))).Batches[0].Statements[0];
            if (tr.TriggerActions.Any(a => a.TriggerActionType == action)) list.Add((tr, text));
        }
        return list;
    }

    void Select(SelectStatement sel, Frame f)
    {
        if (sel.Into != null) { SelectInto(sel, f); return; }
        var sql = Rewriter.Query(this, sel, f, out var hints);
        var qs = Rewriter.FirstSpec(sel.QueryExpression);
        if (qs != null && qs.SelectElements.Any(e => e is SelectSetVariable))
        {
            var rows = new List<object[]>(); Exec(sql, f, rows, out _);
            int n = 0;
            foreach (var row in rows)
            {
                n = 0;
                foreach (var e in qs.SelectElements)
                {
                    var sv = (SelectSetVariable)e;
                    if (!f.Vars.TryGetValue(sv.Variable.Name, out var v)) throw new SqlError(137, $"Must declare the scalar variable \"{sv.Variable.Name}\".");
                    v.Value = Coerce(sv.AssignmentKind == AssignmentKind.AddEquals ? Functions.Add(v.Value, row[n]) : row[n], v.Type); n++;
                }
            }
            rowCount = rows.Count;
            return;
        }
        var result = new List<object[]>();
        Exec(sql, f, result, out var cols);
        var columns = Columns(cols, hints, result);
        w.ColMetadata(columns);
        foreach (var row in result) w.Row(columns, row);
        Done(f, 0xC1, result.Count);
    }

    /// <summary>SQL Server types of a result: the translator's hint, else the column's declared type, else what its values are.</summary>
    static List<Column> Columns(List<(string name, string decl)> cols, List<Rewriter.Hint> hints, List<object[]> rows)
    {
        var list = new List<Column>();
        for (int i = 0; i < cols.Count; i++)
        {
            var h = hints != null && i < hints.Count ? hints[i] : null;
            var type = h?.Type ?? SqlType.Parse(cols[i].decl);
            if (type.Name == "")
            {
                type = new SqlType { Name = "int" };
                foreach (var r in rows)
                {
                    var v = r[i];
                    if (v is string) { type.Name = "nvarchar"; break; }
                    if (v is byte[]) { type.Name = "image"; break; }
                    if (v is double) type.Name = "float";
                    else if (v is long l && (l > int.MaxValue || l < int.MinValue) && type.Name == "int") type.Name = "bigint";
                }
            }
            var c = new Column { Name = h != null && h.Anonymous ? "" : cols[i].name, Type = type };
            if (type.Name is "nvarchar" or "varchar") c.Long = rows.Any(r => r[i] is string s && s.Length > 4000) || rows.Any(r => r[i] is byte[]);
            list.Add(c);
        }
        return list;
    }

    void SelectInto(SelectStatement sel, Frame f)
    {
        var target = TableName(sel.Into);
        var sql = Rewriter.Query(this, sel, f, out var hints);
        // The IDENTITY property of a source column is not carried into the new table, as SQL
        // Server's SELECT INTO carries it.
        Exec("SELECT * FROM (" + sql + ") LIMIT 0", f, null, out var cols);
        var defs = new List<string>();
        for (int i = 0; i < cols.Count; i++)
        {
            var h = hints != null && i < hints.Count ? hints[i] : null;
            var decl = h?.TypeText ?? cols[i].decl ?? "";
            var st = SqlType.Parse(decl);
            defs.Add(Q(cols[i].name) + " " + SqlType.ToSqlite(decl) + (st.Name is "varchar" or "nvarchar" ? " COLLATE TSQL" : ""));
        }
        Run($"CREATE TABLE {target} ({string.Join(", ", defs)})");
        var name = sel.Into.BaseIdentifier.Value;
        if (name.StartsWith("##")) Server.GlobalTables[name] = this;
        Run($"INSERT INTO {target} {sql}", f);
        Done(f, 0xC3, SQLitePCL.raw.sqlite3_changes(Db));
    }

    /// <summary>The SQLite name of a table: "#t" in temp, "##t" in tempdb, else in its database's schema.</summary>
    public string TableName(SchemaObjectName n)
    {
        var b = n.BaseIdentifier.Value;
        if (b.StartsWith("##")) return "\"tempdb\"." + Q(b);
        if (b.StartsWith("#") || b.StartsWith("@")) return "\"temp\"." + Q(b);
        var db = n.DatabaseIdentifier?.Value ?? CurrentDb;
        var schema = Schema(db);
        if (Catalog.IsSystem(b)) return Catalog.Refresh(this, db, schema, b);
        return Q(schema) + "." + Q(b);
    }

    bool Exists(SchemaObjectName n, string type)
    {
        var name = TableName(n);
        int dot = name.IndexOf('.');
        var rows = Query($"SELECT 1 FROM {name[..dot]}.sqlite_master WHERE type = @t AND name = @n COLLATE NOCASE", new() { ["@t"] = type, ["@n"] = n.BaseIdentifier.Value });
        return rows.Count > 0;
    }

    /// <summary>ALTER TABLE … ADD DEFAULT … FOR col: the column's DEFAULT is changed in the stored CREATE TABLE text,
    /// which SQLite allows because stored rows do not change.</summary>
    void SetDefault(string table, string column, string expression)
    {
        var parts = table.Split("\".\"");
        var schema = parts[0].Trim('"'); var name = parts[1].Trim('"');
        var sql = (string)Query($"SELECT sql FROM {Q(schema)}.sqlite_master WHERE type = 'table' AND name = @n", new() { ["@n"] = name })[0][0];
        int start = sql.IndexOf(Q(column) + " ", StringComparison.OrdinalIgnoreCase);
        if (start < 0) throw new SqlError(1752, $"Column '{column}' in table '{name}' is invalid for creating a default constraint.");
        int end = start, depth = 0;
        for (; end < sql.Length; end++)
        {
            if (sql[end] == '(') depth++;
            else if (sql[end] == ')') { if (depth == 0) break; depth--; }
            else if (sql[end] == ',' && depth == 0) break;
        }
        var definition = sql[start..end];
        int old = definition.IndexOf(" DEFAULT (", StringComparison.Ordinal);
        if (old >= 0)
        {
            int close = old + 10; for (int d = 1; d > 0; close++) d += definition[close] == '(' ? 1 : definition[close] == ')' ? -1 : 0;
            definition = definition[..old] + definition[close..];
        }
        sql = sql[..start] + definition + " DEFAULT (" + expression + ")" + sql[end..];
        var version = (long)Query($"PRAGMA {Q(schema)}.schema_version", new())[0][0];
        Run("PRAGMA writable_schema = ON");
        try { Query($"UPDATE {Q(schema)}.sqlite_master SET sql = @s WHERE type = 'table' AND name = @n", new() { ["@s"] = sql, ["@n"] = name }); }
        finally { Run("PRAGMA writable_schema = OFF"); }
        Run($"PRAGMA {Q(schema)}.schema_version = {version + 1}");
    }

    string CreateTableSql(string name, TableDefinition def, Frame f)
    {
        var cols = def.ColumnDefinitions;
        bool hasIdentity = cols.Any(c => c.IdentityOptions != null);
        var parts = cols.Select(c => ColumnSql(c, f, hasIdentity, false)).ToList();
        // Only PRIMARY KEY and UNIQUE table constraints are made, so FOREIGN KEY and CHECK are not
        // enforced, unlike SQL Server; with an identity column, already SQLite's primary key, a
        // table PRIMARY KEY becomes UNIQUE.
        foreach (var con in def.TableConstraints)
            if (con is UniqueConstraintDefinition u)
                parts.Add((u.IsPrimaryKey && !hasIdentity ? "PRIMARY KEY (" : "UNIQUE (") + string.Join(", ", u.Columns.Select(c => Q(c.Column.MultiPartIdentifier.Identifiers.Last().Value))) + ")");
        return $"CREATE TABLE {name} ({string.Join(", ", parts)})";
    }

    string ColumnSql(ColumnDefinition c, Frame f, bool tableHasIdentity, bool adding)
    {
        var sb = new System.Text.StringBuilder(Q(c.ColumnIdentifier.Value));
        if (c.ComputedColumnExpression != null) return sb + " AS (" + Rewriter.Expression(this, c.ComputedColumnExpression, f) + ")";
        var typeText = TypeText(c.DataType);
        var t = SqlType.Parse(typeText);
        // The identity's seed and increment are ignored: values come from SQLite's rowid counting
        // up by one, where SQL Server starts at the seed and steps by the increment.
        if (c.IdentityOptions != null) return sb + " INTEGER PRIMARY KEY AUTOINCREMENT";
        sb.Append(' ').Append(SqlType.ToSqlite(typeText));
        bool notNull = c.Constraints.OfType<NullableConstraintDefinition>().Any(n => !n.Nullable);
        // When a column is added, its PRIMARY KEY or UNIQUE is left out and NOT NULL is kept only
        // with a default, where SQL Server enforces them.
        foreach (var u in c.Constraints.OfType<UniqueConstraintDefinition>())
            sb.Append(u.IsPrimaryKey && !tableHasIdentity && !adding ? " PRIMARY KEY" : adding ? "" : " UNIQUE");
        if (c.DefaultConstraint != null) sb.Append(" DEFAULT (" + Rewriter.Expression(this, c.DefaultConstraint.Expression, f) + ")");
        if (notNull && (!adding || c.DefaultConstraint != null)) sb.Append(" NOT NULL");
        if (t.Name is "varchar" or "nvarchar") sb.Append(" COLLATE TSQL");
        return sb.ToString();
    }
}
