// Stand-in for Microsoft SQL Server: procedures, functions and triggers (kept as their T-SQL text in each
// database's __objects table and interpreted when called), EXEC, and the server-level statements on
// database files (CREATE/DROP DATABASE, BACKUP, RESTORE, sp_attach_single_file_db).
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServerStandIn;

public sealed partial class Session
{
    static (string db, string name) SplitName(string full)
    {
        var parts = full.Replace("[", "").Replace("]", "").Split('.');
        return (parts.Length >= 3 && parts[0].Length > 0 ? parts[0] : null, parts[^1]);
    }

    void SaveObject(SchemaObjectName name, string type, string parent, TSqlFragment frag, Frame f, bool create)
    {
        var schema = Schema(name.DatabaseIdentifier?.Value ?? CurrentDb);
        var text = f.Text.Substring(frag.StartOffset, frag.FragmentLength);
        var n = name.BaseIdentifier.Value;
        // Only __objects is checked, so a procedure or function may take the name of an existing
        // table or view, which SQL Server refuses with error 2714.
        if (create && Query($"SELECT 1 FROM {Q(schema)}.__objects WHERE name = @n", new() { ["@n"] = n }).Count > 0)
            throw new SqlError(2714, $"There is already an object named '{n}' in the database.");
        Query($"INSERT OR REPLACE INTO {Q(schema)}.__objects (name, type, parent, definition, crdate) VALUES (@n, @t, @p, @d, datetime('now'))",
            new() { ["@n"] = n, ["@t"] = type, ["@p"] = parent, ["@d"] = text });
        functions.Remove(schema + "." + n);
    }

    void DropObjects(IList<SchemaObjectName> names, bool ifExists, string kind)
    {
        foreach (var name in names)
        {
            var schema = Schema(name.DatabaseIdentifier?.Value ?? CurrentDb);
            // The row is removed by name alone, so DROP PROCEDURE also removes a function or
            // trigger of that name, whereas SQL Server checks that the object is of the kind being
            // dropped.
            Run($"DELETE FROM {Q(schema)}.__objects WHERE name = {Lit(name.BaseIdentifier.Value)}");
            if (SQLitePCL.raw.sqlite3_changes(Db) == 0 && !ifExists)
                throw new SqlError(3701, $"Cannot drop the {kind} '{name.BaseIdentifier.Value}', because it does not exist or you do not have permission.");
        }
    }

    /// <summary>The stored definition of a procedure or function, parsed.</summary>
    T Definition<T>(string db, string name, string type, out string text) where T : TSqlStatement
    {
        var schema = Schema(db ?? CurrentDb);
        var rows = Query($"SELECT definition FROM {Q(schema)}.__objects WHERE name = @n AND type = @t", new() { ["@n"] = name, ["@t"] = type });
        text = rows.Count == 0 ? null : (string)rows[0][0];
        if (text == null) return null;
        var frag = Parse(text, out var err) ?? throw new SqlError(102, err);
        return ((TSqlScript)frag).Batches[0].Statements[0] as T;
    }

    void ExecStatement(ExecuteStatement ex, Frame f)
    {
        var spec = ex.ExecuteSpecification;
        if (spec.ExecutableEntity is ExecutableStringList strings)
        {
            var text = string.Concat(strings.Strings.Select(s => Values.ToText(Eval(s, f))));
            var script = Parse(text, out var err) ?? throw new SqlError(102, err);
            var inner = new Frame { Text = text, InProc = f.InProc };
            try { foreach (var st in ((TSqlScript)script).Batches.SelectMany(b => b.Statements)) if (Exec(st, inner) == Flow.Return) break; }
            finally { DropTableVars(inner); }
            return;
        }
        var pr = (ExecutableProcedureReference)spec.ExecutableEntity;
        string procName = pr.ProcedureReference.ProcedureReference != null
            ? string.Join(".", new[] { pr.ProcedureReference.ProcedureReference.Name.DatabaseIdentifier?.Value ?? "", "", pr.ProcedureReference.ProcedureReference.Name.BaseIdentifier.Value })
            : Values.ToText(f.Vars[pr.ProcedureReference.ProcedureVariable.Name].Value);
        var args = new List<(string name, object value, SqlType type, bool output)>();
        foreach (var p in pr.Parameters)
        {
            SqlType t = p.ParameterValue is VariableReference vr && f.Vars.TryGetValue(vr.Name, out var var) ? var.Type : null;
            object v = p.ParameterValue is ColumnReferenceExpression c && c.ColumnType == ColumnType.Regular && c.MultiPartIdentifier.Count == 1
                ? c.MultiPartIdentifier[0].Value : (p.ParameterValue is DefaultLiteral ? DBNull.Value : Eval(p.ParameterValue, f));
            args.Add((p.Variable?.Name ?? "", v, t, p.IsOutput));
        }
        int status = ExecProc(procName, args, f, (i, value, type) =>
        {
            if (pr.Parameters[i].ParameterValue is VariableReference vr && f.Vars.TryGetValue(vr.Name, out var var)) var.Value = Coerce(value, var.Type);
        });
        if (spec.Variable != null && f.Vars.TryGetValue(spec.Variable.Name, out var rv)) rv.Value = (long)status;
    }

    /// <summary>Runs a stored procedure; hands each OUTPUT argument's new value to `output` (by argument index).</summary>
    public int ExecProc(string full, List<(string name, object value, SqlType type, bool output)> args, Frame caller, Action<int, object, SqlType> output = null)
    {
        var (db, name) = SplitName(full);
        output ??= (i, v, t) => caller.Vars[args[i].name] = new Var { Type = t, Value = v };
        switch (name.ToLowerInvariant())
        {
            case "sp_executesql":
                {
                    var inner = new Frame { InProc = true };
                    try { ExecuteSql(args, inner); } finally { DropTableVars(inner); }
                    for (int i = 2; i < args.Count; i++) if (args[i].output && inner.Vars.TryGetValue(args[i].name, out var v)) output(i, v.Value, v.Type);
                    return 0;
                }
            case "sp_attach_single_file_db":
                {
                    var dbName = Values.ToText(Arg(args, "@dbname", 0)); var file = Values.ToText(Arg(args, "@physname", 1));
                    Register(dbName, file.Replace('\\', '/'));
                    return 0;
                }
            case "sp_rename":
                {
                    var (_, oldName) = SplitName(Values.ToText(Arg(args, "@objname", 0))); var newName = Values.ToText(Arg(args, "@newname", 1));
                    var objName = Values.ToText(Arg(args, "@objname", 0));
                    var type = args.Count > 2 ? Values.ToText(Arg(args, "@objtype", 2)) : null;
                    // Any @objtype other than COLUMN, and a missing one, renames a table in the
                    // current database through ALTER TABLE. SQL Server's sp_rename also renames
                    // views, procedures and indexes.
                    if (type != null && type.Equals("column", StringComparison.OrdinalIgnoreCase))
                    {
                        var parts = objName.Replace("[", "").Replace("]", "").Split('.');
                        Run($"ALTER TABLE {Q(Schema(CurrentDb))}.{Q(parts[^2])} RENAME COLUMN {Q(parts[^1])} TO {Q(newName)}");
                    }
                    else Run($"ALTER TABLE {Q(Schema(CurrentDb))}.{Q(oldName)} RENAME TO {Q(newName)}");
                    return 0;
                }
            // This is always refused, as SQL Server does while xp_cmdshell is turned off (its
            // default), but here it cannot be turned on.
            case "xp_cmdshell":
                throw new SqlError(15281, "SQL Server blocked access to procedure 'sys.xp_cmdshell'.");
        }
        var p = Definition<ProcedureStatementBody>(db, name, "P", out var text)
            ?? throw new SqlError(2812, $"Could not find stored procedure '{name}'.");
        var f = new Frame { Text = text, InProc = true, ProcName = name };
        var outs = new List<(int arg, string param)>();
        for (int i = 0; i < p.Parameters.Count; i++)
        {
            var prm = p.Parameters[i]; var pname = prm.VariableName.Value; var t = TypeOf(prm.DataType);
            int ai = args.FindIndex(a => a.name.TrimEnd().Equals(pname, StringComparison.OrdinalIgnoreCase));
            if (ai < 0 && i < args.Count && args[i].name == "") ai = i;
            object value;
            if (ai >= 0 && args[ai].value is not DBNull || ai >= 0 && prm.Value == null) value = args[ai].value is DBNull ? null : args[ai].value;
            else if (prm.Value != null) value = Eval(prm.Value, f);
            else throw new SqlError(201, $"Procedure or function '{name}' expects parameter '{pname}', which was not supplied.");
            f.Vars[pname] = new Var { Type = t, Value = Coerce(value, t) };
            if (ai >= 0 && args[ai].output) outs.Add((ai, pname));
        }
        var saved = (CurrentDb, noCount);
        if (db != null) CurrentDb = DatabaseName(db);
        try
        {
            foreach (var st in p.StatementList?.Statements ?? Enumerable.Empty<TSqlStatement>())
                if (Exec(st, f) == Flow.Return) break;
        }
        finally { (CurrentDb, noCount) = saved; DropTableVars(f); }
        foreach (var (ai, pname) in outs) output(ai, f.Vars[pname].Value, f.Vars[pname].Type);
        return f.ReturnValue == null ? 0 : Convert.ToInt32(Values.ToNumber(f.ReturnValue));
    }

    static object Arg(List<(string name, object value, SqlType type, bool output)> args, string name, int index)
    {
        int i = args.FindIndex(a => a.name.Equals(name, StringComparison.OrdinalIgnoreCase));
        return i >= 0 ? args[i].value : index < args.Count ? args[index].value : null;
    }

    /// <summary>Calls a scalar user function (registered with SQLite under `sqliteName`).</summary>
    public object CallFunction(string db, string name, object[] args)
    {
        var fn = Definition<FunctionStatementBody>(db, name, "FN", out var text)
            ?? throw new SqlError(4121, $"Cannot find either column \"dbo\" or the user-defined function \"{name}\".");
        var f = new Frame { Text = text, InProc = true, ProcName = name };
        for (int i = 0; i < fn.Parameters.Count; i++)
        {
            var t = TypeOf(fn.Parameters[i].DataType);
            f.Vars[fn.Parameters[i].VariableName.Value] = new Var { Type = t, Value = Coerce(i < args.Length && args[i] is not DBNull ? args[i] : null, t) };
        }
        var saved = w; w = new TdsWriter();
        try { foreach (var st in fn.StatementList.Statements) if (Exec(st, f) == Flow.Return) break; }
        finally { w = saved; DropTableVars(f); }
        var rt = fn.ReturnType is ScalarFunctionReturnType s ? TypeOf(s.DataType) : null;
        return Coerce(f.ReturnValue, rt);
    }

    /// <summary>The SQLite name under which a user function is callable from this connection.</summary>
    public string FunctionName(string db, string name)
    {
        db = DatabaseName(db ?? CurrentDb);
        var schema = Schema(db);
        var key = schema + "." + name;
        var sqliteName = "udf_" + new string(schema.Where(char.IsLetterOrDigit).ToArray()) + "_" + name;
        if (functions.Add(key))
        {
            var exists = Query($"SELECT 1 FROM {Q(schema)}.__objects WHERE name = @n AND type = 'FN'", new() { ["@n"] = name }).Count > 0;
            if (!exists) { functions.Remove(key); return null; }
            conn.CreateFunction<object>(sqliteName, args => CallFunction(db, name, args), false);
        }
        return sqliteName;
    }

    string DatabaseName(string db)
    {
        var rows = Query("SELECT name FROM master.__databases WHERE name = @n", new() { ["@n"] = db });
        return rows.Count == 0 ? db : (string)rows[0][0];
    }

    // ---------------------------------------------------------------- database files

    void Register(string name, string file)
    {
        if (DatabaseFile(name) != null) throw new SqlError(1801, $"Database '{name}' already exists. Choose a different database name.");
        if (!File.Exists(file)) throw new SqlError(5120, $"Unable to open the physical file \"{file}\".");
        Query("INSERT INTO master.__databases (name, filename, crdate) VALUES (@n, @f, datetime('now'))", new() { ["@n"] = name, ["@f"] = file });
    }

    void CreateDatabase(string name)
    {
        if (DatabaseFile(name) != null) throw new SqlError(1801, $"Database '{name}' already exists. Choose a different database name.");
        var file = Path.Combine(Server.DataDir, name + ".mdf");
        // An existing file of that name is deleted and replaced, whereas SQL Server's CREATE
        // DATABASE fails when the data file already exists.
        if (File.Exists(file)) File.Delete(file);
        Server.CreateFile(file, "");
        Register(name, file);
    }

    void DropDatabase(string name, bool ifExists)
    {
        var file = DatabaseFile(name);
        if (file == null) { if (ifExists) return; throw new SqlError(3701, $"Cannot drop the database '{name}', because it does not exist or you do not have permission."); }
        if (name.Equals(CurrentDb, StringComparison.OrdinalIgnoreCase)) throw new SqlError(3702, $"Cannot drop database \"{name}\" because it is currently in use.");
        Detach(name);
        Query("DELETE FROM master.__databases WHERE name = @n", new() { ["@n"] = name });
        foreach (var ext in new[] { "", "-wal", "-shm" }) if (File.Exists(file + ext)) File.Delete(file + ext);
    }

    static string Device(IList<DeviceInfo> devices, Session s, Frame f) => Values.ToText(s.Eval(devices[0].PhysicalDevice, f)).Replace('\\', '/');

    void Backup(BackupDatabaseStatement bk, Frame f)
    {
        var db = bk.DatabaseName.Identifier?.Value ?? Values.ToText(Eval(bk.DatabaseName.ValueExpression, f));
        var file = Device(bk.Devices, this, f);
        // The backup file is overwritten every time and any WITH options are ignored, whereas SQL
        // Server by default appends a new backup set to an existing device.
        if (File.Exists(file)) File.Delete(file);
        Run($"VACUUM {Q(Schema(db))} INTO {Lit(file)}");
        w.Info($"BACKUP DATABASE successfully processed.");
    }

    void Restore(RestoreStatement rs, Frame f)
    {
        var file = Device(rs.Devices, this, f);
        if (!File.Exists(file)) throw new SqlError(3201, $"Cannot open backup device '{file}'. Operating system error 2(The system cannot find the file specified.).");
        if (rs.Kind == RestoreStatementKind.FileListOnly)
        {
            // Only six of SQL Server's FILELISTONLY columns are given, and always two fixed rows,
            // named Data and Log, with paths made from the backup file's own name rather than read
            // from the backup.
            var cols = new List<Column> {
                new() { Name = "LogicalName", Type = SqlType.Parse("nvarchar(128)") }, new() { Name = "PhysicalName", Type = SqlType.Parse("nvarchar(260)") },
                new() { Name = "Type", Type = SqlType.Parse("char(1)") }, new() { Name = "FileGroupName", Type = SqlType.Parse("nvarchar(128)") },
                new() { Name = "Size", Type = SqlType.Parse("bigint") }, new() { Name = "MaxSize", Type = SqlType.Parse("bigint") } };
            w.ColMetadata(cols);
            long size = new FileInfo(file).Length;
            w.Row(cols, new object[] { "Data", Path.ChangeExtension(file, ".mdf"), "D", "PRIMARY", size, 0L });
            w.Row(cols, new object[] { "Log", Path.ChangeExtension(file, ".ldf"), "L", null, 0L, 0L });
            Done(f, 0xC1, 2);
            return;
        }
        var name = rs.DatabaseName.Identifier?.Value ?? Values.ToText(Eval(rs.DatabaseName.ValueExpression, f));
        string target = null; bool replace = false;
        foreach (var o in rs.Options)
        {
            if (o is MoveRestoreOption m)
            {
                var to = Values.ToText(Eval(m.OSFileName, f)).Replace('\\', '/');
                var logical = Values.ToText(Eval(m.LogicalFileName, f));
                // The first MOVE target that is not the log becomes the data file. Logical names
                // are not checked against the backup, and a log MOVE is ignored; SQL Server
                // rejects a logical name that the backup does not hold.
                if (target == null && !logical.Equals("Log", StringComparison.OrdinalIgnoreCase) && !to.EndsWith(".ldf", StringComparison.OrdinalIgnoreCase)) target = to;
            }
            else if (o.OptionKind == RestoreOptionKind.Replace) replace = true;
        }
        var existing = DatabaseFile(name);
        // Error 3154 is raised whenever the database exists and REPLACE is not given, even when
        // the backup is of that same database. SQL Server raises it only for a backup of another
        // database.
        if (existing != null && !replace) throw new SqlError(3154, $"The backup set holds a backup of a database other than the existing '{name}' database.");
        if (existing != null) DropDatabase(name, true);
        target ??= Path.Combine(Server.DataDir, name + ".mdf");
        Directory.CreateDirectory(Path.GetDirectoryName(target)!);
        File.Copy(file, target, true);
        Register(name, target);
        w.Info("RESTORE DATABASE successfully processed.");
    }
}
