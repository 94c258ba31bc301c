// Stand-in for Microsoft SQL Server: one client session. It runs T-SQL statements parsed by ScriptDom: control
// flow, variables, procedures and DDL here, queries and DML rewritten to SQLite (Rewriter.cs) on one SQLite
// connection to which the databases in use are attached.
using Microsoft.Data.Sqlite;
using Microsoft.SqlServer.TransactSql.ScriptDom;
using SQLitePCL;

namespace SqlServerStandIn;

public sealed class Var { public SqlType Type; public object Value; }

/// <summary>What one batch or procedure call runs with: its text, variables and how its results are reported.</summary>
public sealed class Frame
{
    public string Text;
    public bool InProc;
    public string ProcName = "";
    public readonly Dictionary<string, Var> Vars = new(StringComparer.OrdinalIgnoreCase);
    public object ReturnValue;
    public long ScopeIdentity = -1;
    public List<string> TableVars = new();
    /// <summary>In a trigger: the temporary tables that stand for `inserted` and `deleted`.</summary>
    public Dictionary<string, string> TriggerTables;
}

enum Flow { Next, Break, Continue, Return }

public sealed partial class Session : IDisposable
{
    public readonly Server Server;
    readonly SqliteConnection conn;
    sqlite3 Db => conn.Handle;
    public string CurrentDb = "master";
    public int TranCount;
    bool noCount;
    long rowCount, lastIdentity = -1;
    int errorNumber;
    TdsWriter w = new();
    readonly Dictionary<string, string> attached = new(StringComparer.OrdinalIgnoreCase); // database name -> schema alias
    readonly HashSet<string> functions = new(StringComparer.OrdinalIgnoreCase);
    static readonly Dictionary<string, TSqlFragment> parsed = new();

    public Session(Server server)
    {
        Server = server;
        conn = new SqliteConnection("Data Source=:memory:;Pooling=False");
        conn.Open();
        conn.CreateCollation("TSQL", (a, b) => string.Compare(a.TrimEnd(' '), b.TrimEnd(' '), StringComparison.OrdinalIgnoreCase));
        Functions.Register(this, conn);
        Run("PRAGMA busy_timeout=200");
        Attach("master", server.MasterFile);
        Attach("tempdb", Path.Combine(server.DataDir, "tempdb.mdf"));
    }

    public void Dispose()
    {
        try { Reset(null, true); }
        finally { conn.Dispose(); }
    }

    /// <summary>Ends the session's state: transaction, temporary tables, its ## tables, cursors and options.</summary>
    public void Reset(string database, bool endTransaction)
    {
        if (TranCount > 0 && endTransaction) { Run("ROLLBACK"); TranCount = 0; }
        foreach (var g in Server.GlobalTables.Where(p => p.Value == this).Select(p => p.Key).ToList())
        {
            Server.GlobalTables.Remove(g);
            try { Run($"DROP TABLE IF EXISTS tempdb.{Q(g)}"); } catch (SqlError) { }
        }
        if (database == null) return;
        foreach (var t in Query("SELECT name FROM temp.sqlite_master WHERE type = 'table'", new()))
            Run($"DROP TABLE IF EXISTS temp.{Q((string)t[0])}");
        cursors.Clear(); noCount = false;
        Use(database);
    }

    static readonly bool Trace = Environment.GetEnvironmentVariable("SQLSERVER_TRACE") == "1";
    public long LastRowid() => raw.sqlite3_last_insert_rowid(Db);

    public static string Q(string id) => "\"" + id.Replace("\"", "\"\"") + "\"";
    public static string Lit(string s) => s == null ? "NULL" : "'" + s.Replace("'", "''") + "'";

    // ---------------------------------------------------------------- databases

    public string DatabaseFile(string name)
    {
        var rows = Query("SELECT filename FROM master.__databases WHERE name = @n", new() { ["@n"] = name });
        return rows.Count == 0 ? null : (string)rows[0][0];
    }

    void Attach(string name, string file)
    {
        Run($"ATTACH DATABASE {Lit(file)} AS {Q(name.ToLowerInvariant())}");
        attached[name] = name.ToLowerInvariant();
    }

    /// <summary>The SQLite schema under which a database is attached, attaching it when needed.</summary>
    public string Schema(string database)
    {
        if (attached.TryGetValue(database, out var alias)) return alias;
        var file = DatabaseFile(database) ?? throw new SqlError(911, $"Database '{database}' does not exist. Make sure that the name is entered correctly.");
        // A database not yet attached cannot be reached inside an open transaction here, because
        // SQLite attaches none during one; SQL Server lets a transaction reach any database.
        if (TranCount > 0) throw new SqlError(3930, $"Database '{database}' cannot be opened inside this transaction.");
        // At most ten databases are attached at once, and opening another detaches the first that
        // is not master, tempdb or the current database; SQL Server has no such limit.
        if (attached.Count >= 10)
        {
            var drop = attached.Keys.First(k => !k.Equals("master", StringComparison.OrdinalIgnoreCase) && !k.Equals("tempdb", StringComparison.OrdinalIgnoreCase) && !k.Equals(CurrentDb, StringComparison.OrdinalIgnoreCase));
            Detach(drop);
        }
        Attach(database, file);
        return attached[database];
    }

    void Detach(string database)
    {
        if (!attached.TryGetValue(database, out var alias)) return;
        functions.RemoveWhere(f => f.StartsWith(alias + ".", StringComparison.OrdinalIgnoreCase));
        Run($"DETACH DATABASE {Q(alias)}");
        attached.Remove(database);
    }

    public void Use(string database)
    {
        if (DatabaseFile(database) is null) throw new SqlError(911, $"Database '{database}' does not exist. Make sure that the name is entered correctly.");
        var name = DatabaseName(database);
        Schema(name);
        CurrentDb = name;
    }

    // ---------------------------------------------------------------- SQLite calls

    /// <summary>Runs SQLite text with no result, binding variables from the frame.</summary>
    public int Run(string sql, Frame f = null)
    {
        Exec(sql, f, null, out _);
        return raw.sqlite3_changes(Db);
    }

    public List<object[]> Query(string sql, Dictionary<string, object> args)
    {
        var rows = new List<object[]>();
        var f = new Frame(); foreach (var a in args) f.Vars[a.Key] = new Var { Value = a.Value };
        Exec(sql, f, rows, out _);
        return rows;
    }

    /// <summary>Prepares and steps one SQLite statement; fills rows and the columns' declared types when asked.</summary>
    public void Exec(string sql, Frame f, List<object[]> rows, out List<(string name, string decl)> cols)
    {
        cols = null;
        if (Trace) Console.Error.WriteLine("sqlite> " + sql);
        int rc = raw.sqlite3_prepare_v2(Db, sql, out var stmt, out string tail);
        if (rc != raw.SQLITE_OK) throw Translate(raw.sqlite3_errmsg(Db).utf8_to_string(), sql);
        using (stmt)
        {
            int n = raw.sqlite3_bind_parameter_count(stmt);
            for (int i = 1; i <= n; i++)
            {
                var name = raw.sqlite3_bind_parameter_name(stmt, i).utf8_to_string();
                Bind(stmt, i, Param(name, f));
            }
            int count = raw.sqlite3_column_count(stmt);
            cols = new();
            for (int i = 0; i < count; i++)
                cols.Add((raw.sqlite3_column_name(stmt, i).utf8_to_string(), raw.sqlite3_column_decltype(stmt, i).utf8_to_string()));
            while (true)
            {
                rc = raw.sqlite3_step(stmt);
                if (rc == raw.SQLITE_DONE) break;
                if (rc != raw.SQLITE_ROW) throw Translate(raw.sqlite3_errmsg(Db).utf8_to_string(), sql);
                if (rows == null) continue;
                var row = new object[count];
                for (int i = 0; i < count; i++)
                    row[i] = raw.sqlite3_column_type(stmt, i) switch
                    {
                        raw.SQLITE_INTEGER => raw.sqlite3_column_int64(stmt, i),
                        raw.SQLITE_FLOAT => raw.sqlite3_column_double(stmt, i),
                        raw.SQLITE_TEXT => raw.sqlite3_column_text(stmt, i).utf8_to_string(),
                        raw.SQLITE_BLOB => raw.sqlite3_column_blob(stmt, i).ToArray(),
                        _ => null,
                    };
                rows.Add(row);
            }
        }
        if (!string.IsNullOrWhiteSpace(tail)) Exec(tail, f, rows, out _);
    }

    static void Bind(sqlite3_stmt stmt, int i, object v)
    {
        switch (v)
        {
            case null: case DBNull: raw.sqlite3_bind_null(stmt, i); break;
            case long l: raw.sqlite3_bind_int64(stmt, i, l); break;
            case int n: raw.sqlite3_bind_int64(stmt, i, n); break;
            case bool b: raw.sqlite3_bind_int64(stmt, i, b ? 1 : 0); break;
            case double d: raw.sqlite3_bind_double(stmt, i, d); break;
            case byte[] bytes: raw.sqlite3_bind_blob(stmt, i, bytes); break;
            default: raw.sqlite3_bind_text(stmt, i, Values.ToText(v)); break;
        }
    }

    object Param(string name, Frame f)
    {
        switch (name.ToLowerInvariant())
        {
            case "@__rowcount": return rowCount;
            case "@__identity": return lastIdentity < 0 ? null : lastIdentity;
            case "@__scopeidentity": return f == null || f.ScopeIdentity < 0 ? null : f.ScopeIdentity;
            case "@__error": return (long)errorNumber;
            case "@__trancount": return (long)TranCount;
            case "@__fetch_status": return fetchStatus;
            // @@SPID comes from the object's hash code, and @@VERSION and @@SERVERNAME are fixed
            // strings, where SQL Server reports the session id, its build and the instance name.
            case "@__spid": return (long)(GetHashCode() & 0x7FFF);
            case "@__version": return "Microsoft SQL Server stand-in on SQLite";
            case "@__servername": return "SqlServerStandIn";
        }
        if (f != null && f.Vars.TryGetValue(name, out var v)) return v.Value;
        throw new SqlError(137, $"Must declare the scalar variable \"{name}\".");
    }

    static SqlError Translate(string msg, string sql)
    {
        if (msg.Contains("UNIQUE constraint failed") || msg.Contains("PRIMARY KEY"))
            return new SqlError(2627, "Violation of PRIMARY KEY constraint. Cannot insert duplicate key. (" + msg + ")");
        if (msg.StartsWith("no such table")) return new SqlError(208, "Invalid object name '" + msg[(msg.IndexOf(':') + 1)..].Trim().Split('.')[^1] + "'.");
        if (msg.StartsWith("no such column")) return new SqlError(207, "Invalid column name '" + msg[(msg.IndexOf(':') + 1)..].Trim() + "'.");
        if (msg.Contains("already exists")) return new SqlError(2714, "There is already an object named " + msg);
        if (msg.Contains("values were supplied") || msg.Contains("columns but"))
            return new SqlError(213, "Column name or number of supplied values does not match table definition.");
        if (msg.Contains("NOT NULL constraint failed")) return new SqlError(515, "Cannot insert the value NULL into column. (" + msg + ")");
        if (msg.Contains("syntax error")) return new SqlError(102, "Incorrect syntax: " + msg + " in: " + sql);
        return new SqlError(50000, msg);
    }

    // ---------------------------------------------------------------- requests

    public void Handle(TdsReader r, TdsWriter writer)
    {
        w = writer;
        r.SkipAllHeaders();
        switch (r.Type)
        {
            case 0x01: ExecuteBatch(r.Unicode((r.Data.Length - r.Pos) / 2), w, false); break;
            case 0x03: HandleRpc(r); break;
            case 0x0E: HandleTransaction(r); break;
            // Only SQL batches, RPC calls and transaction-manager requests are served; other TDS
            // requests that SQL Server takes, such as bulk load, get an error here.
            default: w.Error(50000, $"Request type {r.Type} is not supported."); w.Done(0xFD, TdsWriter.DoneError, 0, 0); break;
        }
    }

    void HandleTransaction(TdsReader r)
    {
        int kind = r.U16();
        try
        {
            switch (kind)
            {
                case 5: BeginTran(); break;
                case 7: CommitTran(true); break;
                case 8: RollbackTran(); break;
                case 9: break;
            }
            w.Done(0xFD, 0, 0, 0);
        }
        catch (SqlError e) { w.Error(e.Number, e.Message); w.Done(0xFD, TdsWriter.DoneError, 0, 0); }
    }

    static readonly byte[] TranId = { 1, 0, 0, 0, 0, 0, 0, 0 };
    void BeginTran()
    {
        if (TranCount == 0)
            foreach (var db in Query("SELECT name FROM master.__databases ORDER BY rowid", new()).Select(r => (string)r[0]))
                if (attached.Count < 10) Schema(db); // SQLite attaches no database inside a transaction
        if (TranCount++ == 0) { Run("BEGIN"); w.EnvChangeBytes(8, TranId, Array.Empty<byte>()); }
    }
    void CommitTran(bool all)
    {
        if (TranCount == 0) throw new SqlError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.");
        TranCount = all ? 0 : TranCount - 1;
        if (TranCount == 0) { Run("COMMIT"); w.EnvChangeBytes(9, Array.Empty<byte>(), TranId); }
    }
    void RollbackTran()
    {
        if (TranCount == 0) throw new SqlError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.");
        TranCount = 0; Run("ROLLBACK"); w.EnvChangeBytes(10, Array.Empty<byte>(), TranId);
    }

    /// <summary>Runs a SQL batch text; reports results and errors. Gives the error text, or null.</summary>
    public string ExecuteBatch(string sql, TdsWriter writer, bool stopOnError)
    {
        w = writer;
        var script = Parse(sql, out var err);
        if (script == null) { w.Error(102, err); w.Done(0xFD, TdsWriter.DoneError, 0, 0); return err; }
        foreach (var batch in ((TSqlScript)script).Batches)
        {
            var f = new Frame { Text = sql };
            try
            {
                // Any error ends the rest of the batch here and the next GO batch runs; SQL Server
                // goes on with the next statement after many errors, such as a duplicate key, and
                // stops the batch only for some.
                foreach (var st in batch.Statements) if (Exec(st, f) == Flow.Return) break;
            }
            catch (SqlError e)
            {
                errorNumber = e.Number;
                w.Error(e.Number, e.Message);
                if (stopOnError) { w.Done(0xFD, TdsWriter.DoneError, 0, 0); return e.Message; }
                w.Done(0xFD, TdsWriter.DoneError | TdsWriter.DoneMore, 0, 0);
            }
            finally { DropTableVars(f); }
        }
        w.Done(0xFD, 0, 0, 0);
        return null;
    }

    public static TSqlFragment Parse(string sql, out string error)
    {
        error = null;
        lock (parsed) if (parsed.TryGetValue(sql, out var cached)) return cached;
        var frag = new TSql160Parser(true).Parse(new StringReader(sql), out var errors);
        if (errors.Count > 0)
        {
            // Compatibility level 80 text (the old `*=` outer join) parses only with the SQL Server 2000 grammar.
            var old = new TSql80Parser(true).Parse(new StringReader(sql), out var oldErrors);
            if (oldErrors.Count == 0) { frag = old; errors = oldErrors; }
        }
        if (errors.Count > 0)
        {
            error = $"Incorrect syntax near line {errors[0].Line}: {errors[0].Message}";
            return null;
        }
        lock (parsed) { if (parsed.Count > 5000) parsed.Clear(); parsed[sql] = frag; }
        return frag;
    }

    void HandleRpc(TdsReader r)
    {
        while (r.More)
        {
            int len = r.U16();
            // Of the system procedures sent by number, only sp_executesql is recognised; SQL
            // Server also takes others such as sp_prepare and sp_execute.
            string proc = len == 0xFFFF ? (r.U16() == 10 ? "sp_executesql" : "unknown") : r.Unicode(len);
            r.U16();
            var args = new List<(string name, object value, SqlType type, bool output)>();
            while (r.More && r.Data[r.Pos] != 0xFF && r.Data[r.Pos] != 0x80)
            {
                var name = r.BVarChar(); int status = r.B();
                var v = r.TypedValue(out var t);
                args.Add((name, v, t, (status & 1) != 0));
            }
            if (r.More) r.Pos++;
            var f = new Frame { InProc = true, ProcName = proc };
            int status2 = 0;
            try
            {
                if (proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
                    ExecuteSql(args, f);
                else
                    status2 = ExecProc(proc, args, f);
                w.ReturnStatus(status2);
                for (int i = 0; i < args.Count; i++)
                {
                    if (!args[i].output) continue;
                    var v = f.Vars.TryGetValue(args[i].name, out var var) ? var : new Var { Type = args[i].type, Value = args[i].value };
                    w.ReturnValue(i, args[i].name, new Column { Type = var.Type ?? args[i].type }, var.Value);
                }
                w.Done(0xFE, 0, 0, 0);
            }
            catch (SqlError e)
            {
                errorNumber = e.Number;
                w.Error(e.Number, e.Message, 16, proc);
                w.Done(0xFE, TdsWriter.DoneError, 0, 0);
            }
            finally { DropTableVars(f); }
        }
    }

    void ExecuteSql(List<(string name, object value, SqlType type, bool output)> args, Frame f)
    {
        var text = Values.ToText(args[0].value);
        if (args.Count > 1 && args[1].value is string decl && decl.Length > 0)
        {
            var declared = Parse("DECLARE " + System.Text.RegularExpressions.Regex.Replace(decl, @"\b(output|out)\b", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase), out var err);
            if (declared == null) throw new SqlError(102, err);
            var dv = (DeclareVariableStatement)((TSqlScript)declared).Batches[0].Statements[0];
            foreach (var d in dv.Declarations) f.Vars[d.VariableName.Value] = new Var { Type = TypeOf(d.DataType) };
        }
        foreach (var a in args.Skip(2))
        {
            if (!f.Vars.TryGetValue(a.name, out var v)) f.Vars[a.name] = v = new Var { Type = a.type };
            v.Value = Coerce(a.value, v.Type);
        }
        var script = Parse(text, out var error);
        if (script == null) throw new SqlError(102, error);
        f.Text = text;
        foreach (var st in ((TSqlScript)script).Batches.SelectMany(b => b.Statements))
            if (Exec(st, f) == Flow.Return) break;
    }

    void DropTableVars(Frame f)
    {
        foreach (var t in f.TableVars) try { Run($"DROP TABLE IF EXISTS temp.{Q(t)}"); } catch (SqlError) { }
    }

    // ---------------------------------------------------------------- values

    public static SqlType TypeOf(DataTypeReference d)
    {
        if (d == null) return null;
        var name = d.Name.BaseIdentifier.Value;
        var args = d is ParameterizedDataTypeReference p && p.Parameters.Count > 0 ? "(" + string.Join(",", p.Parameters.Select(x => x.Value)) + ")" : "";
        return SqlType.Parse(name + args);
    }

    public static string TypeText(DataTypeReference d)
    {
        var name = d.Name.BaseIdentifier.Value;
        return d is ParameterizedDataTypeReference p && p.Parameters.Count > 0 ? name + "(" + string.Join(",", p.Parameters.Select(x => x.Value)) + ")" : name;
    }

    /// <summary>A value as a variable or column of the given type holds it.</summary>
    public static object Coerce(object v, SqlType t)
    {
        if (v == null || v is DBNull || t == null) return v is DBNull ? null : v;
        switch (t.Name)
        {
            case "int": case "bigint":
                // int and bigint both hold a 64-bit value with no range check, where SQL Server
                // raises an arithmetic overflow when an int leaves the 32-bit range.
                var n = Values.ToNumber(v); return n is double d ? (long)Math.Truncate(d) : Convert.ToInt64(n);
            case "bit": return Values.ToDouble(v) != 0 ? 1L : 0L;
            case "float": return Values.ToDouble(v);
            // decimal is rounded to its scale but held as a double, so digits beyond a double's
            // precision are lost, unlike SQL Server's exact decimal.
            case "decimal": return (double)Math.Round(Values.ToDecimal(v), Math.Min(t.Scale, 28), MidpointRounding.AwayFromZero);
            case "datetime": return Values.DateText(Values.ToDateTime(v));
            case "image": return v is byte[] ? v : System.Text.Encoding.UTF8.GetBytes(Values.ToText(v));
            default:
                var s = Values.ToText(v);
                return t.Length > 0 && s.Length > t.Length ? s[..t.Length] : s;
        }
    }
}
