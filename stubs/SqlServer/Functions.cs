// Stand-in for Microsoft SQL Server: T-SQL built-in functions that SQLite lacks or does otherwise, and the
// system tables (sysobjects, syscolumns, sysdatabases, sysfiles, sysaltfiles) built from SQLite's own catalog.
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

public static class Functions
{
    /// <summary>T-SQL `+`: numbers add, strings join, NULL wins.</summary>
    public static object Add(object a, object b)
    {
        if (a == null || b == null || a is DBNull || b is DBNull) return null;
        if (a is string sa && b is string sb) return sa + sb;
        if (a is byte[] || b is byte[]) return Values.ToText(a) + Values.ToText(b);
        // If a string won't convert, so that ToNumber throws SqlError, the two values are joined
        // as text. SQL Server instead raises a conversion error for 'abc' + 1.
        try
        {
            var x = Values.ToNumber(a); var y = Values.ToNumber(b);
            if (x is long lx && y is long ly) return lx + ly;
            return Convert.ToDouble(x) + Convert.ToDouble(y);
        }
        catch (SqlError) when (a is string || b is string) { return Values.ToText(a) + Values.ToText(b); }
    }

    static object N(object v) => v is DBNull ? null : v;
    static string S(object v) => Values.ToText(N(v));
    static long L(object v) => Convert.ToInt64(Values.ToNumber(v));

    public static void Register(Session session, SqliteConnection c)
    {
        c.CreateFunction<object, object, object>("tadd", (a, b) => Add(N(a), N(b)), true);
        c.CreateFunction<object, object>("t_len", a => N(a) == null ? null : (object)(long)S(a).TrimEnd(' ').Length, true);
        // A negative length is clamped to 0 and gives an empty string. SQL Server's LEFT and RIGHT
        // raise an invalid-length error instead.
        c.CreateFunction<object, object, object>("t_left", (a, n) => N(a) == null || N(n) == null ? null : S(a)[..(int)Math.Clamp(L(n), 0, S(a).Length)], true);
        c.CreateFunction<object, object, object>("t_right", (a, n) => N(a) == null || N(n) == null ? null : S(a)[(S(a).Length - (int)Math.Clamp(L(n), 0, S(a).Length))..], true);
        c.CreateFunction("t_charindex", (object[] a) =>
        {
            if (N(a[0]) == null || N(a[1]) == null) return (object)null;
            int start = a.Length > 2 && N(a[2]) != null ? Math.Max(1, (int)L(a[2])) : 1;
            var s = S(a[1]); if (start > s.Length) return 0L;
            // An empty search string is found at the start position, so t_charindex('', 'abc')
            // gives 1. SQL Server's CHARINDEX gives 0 for an empty search string.
            return (long)(s.IndexOf(S(a[0]), start - 1, StringComparison.OrdinalIgnoreCase) + 1);
        }, true);
        c.CreateFunction<object, string, object>("t_cast", (v, type) =>
        {
            var t = SqlType.Parse(type);
            if (t.Name is "varchar" or "nvarchar" && !type.Contains('(')) t.Length = 30;
            return Session.Coerce(N(v), t);
        }, true);
        c.CreateFunction("t_getdate", () => Values.DateText(DateTime.Now), false);
        c.CreateFunction<object, object>("t_year", d => N(d) == null ? null : (object)(long)Values.ToDateTime(d).Year, true);
        c.CreateFunction<object, object>("t_month", d => N(d) == null ? null : (object)(long)Values.ToDateTime(d).Month, true);
        c.CreateFunction<object, object>("t_day", d => N(d) == null ? null : (object)(long)Values.ToDateTime(d).Day, true);
        c.CreateFunction("t_object_id", (object[] a) => Catalog.ObjectId(session, S(a[0]), a.Length > 1 ? S(a[1]) : null), false);
        c.CreateFunction<object, string, object>("t_objectproperty", (id, property) => Catalog.ObjectProperty(session, N(id), property), false);
        // This always gives dbo, whatever the login, whereas SQL Server's USER_NAME() gives the
        // current database user's name.
        c.CreateFunction("t_user_name", () => "dbo", true);
        c.CreateFunction("t_db_name", () => session.CurrentDb, false);
        c.CreateFunction<object, object>("t_space", n => N(n) == null ? null : new string(' ', (int)Math.Max(0, L(n))), true);
        c.CreateFunction<object, object, object>("t_replicate", (s, n) => N(s) == null || N(n) == null ? null : string.Concat(Enumerable.Repeat(S(s), (int)Math.Max(0, L(n)))), true);
        c.CreateFunction("t_str", (object[] a) =>
        {
            if (N(a[0]) == null) return (object)null;
            int len = a.Length > 1 ? (int)L(a[1]) : 10, dec = a.Length > 2 ? (int)L(a[2]) : 0;
            var s = Math.Round(Values.ToDouble(a[0]), dec, MidpointRounding.AwayFromZero).ToString("F" + dec, System.Globalization.CultureInfo.InvariantCulture);
            return s.Length > len ? new string('*', len) : s.PadLeft(len);
        }, true);
        c.CreateFunction("t_round", (object[] a) =>
        {
            if (N(a[0]) == null) return (object)null;
            int digits = a.Length > 1 ? (int)L(a[1]) : 0; bool truncate = a.Length > 2 && N(a[2]) != null && L(a[2]) != 0;
            var x = Values.ToNumber(a[0]);
            var d = Values.ToDecimal(x); var scale = (decimal)Math.Pow(10, digits);
            var r = truncate ? Math.Truncate(d * scale) / scale : (digits >= 0 ? Math.Round(d, digits, MidpointRounding.AwayFromZero) : Math.Round(d / scale, MidpointRounding.AwayFromZero) * scale);
            return x is long ? (object)(long)r : (double)r;
        }, true);
        // Only text that parses as an invariant-culture floating-point number counts. A lone '$',
        // '+' or '.' gives 0 here, where SQL Server's ISNUMERIC gives 1.
        c.CreateFunction<object, object>("t_isnumeric", v => N(v) is long or double ? 1L : double.TryParse(S(v), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out _) ? 1L : 0L, true);
        c.CreateFunction("t_newid", () => Guid.NewGuid().ToString().ToUpperInvariant(), false);
        c.CreateFunction<string, object, object, object>("t_dateadd", (part, n, d) =>
        {
            if (N(n) == null || N(d) == null) return null;
            var dt = Values.ToDateTime(d); var k = L(n);
            // Any part name not listed, such as week or quarter, adds days: DATEADD(week, 1, d)
            // moves d by one day. SQL Server handles these parts and rejects unknown ones.
            return Values.DateText(part.ToLowerInvariant() switch
            {
                "year" or "yy" or "yyyy" => dt.AddYears((int)k), "month" or "mm" or "m" => dt.AddMonths((int)k),
                "hour" or "hh" => dt.AddHours(k), "minute" or "mi" or "n" => dt.AddMinutes(k), "second" or "ss" or "s" => dt.AddSeconds(k),
                _ => dt.AddDays(k)
            });
        }, true);
        c.CreateFunction<string, object, object, object>("t_datediff", (part, a, b) =>
        {
            if (N(a) == null || N(b) == null) return null;
            var x = Values.ToDateTime(a); var y = Values.ToDateTime(b);
            // Hours, minutes and seconds are whole elapsed units, not boundaries crossed: from
            // 10:59 to 11:01 gives 0 hours here but 1 in SQL Server. Years, months and days are
            // counted by boundaries, as SQL Server does.
            return part.ToLowerInvariant() switch
            {
                "year" or "yy" or "yyyy" => (long)(y.Year - x.Year), "month" or "mm" or "m" => (long)((y.Year - x.Year) * 12 + y.Month - x.Month),
                "hour" or "hh" => (long)(y - x).TotalHours, "minute" or "mi" or "n" => (long)(y - x).TotalMinutes, "second" or "ss" or "s" => (long)(y - x).TotalSeconds,
                _ => (long)(y.Date - x.Date).TotalDays
            };
        }, true);
    }
}

public static class Catalog
{
    static readonly string[] Names = { "sysobjects", "syscolumns", "sysdatabases", "sysfiles", "sysaltfiles" };
    public static bool IsSystem(string name) => Names.Contains(name, StringComparer.OrdinalIgnoreCase);

    /// <summary>A stable object id from the object's name.</summary>
    public static long Id(string name)
    {
        // Ids are a hash of the lower-cased name, not ids allocated by the server. An object
        // therefore keeps its id when dropped and recreated, the same name gives the same id in
        // every database, and every id is odd and below 2^30.
        uint h = 2166136261;
        foreach (var ch in name.ToLowerInvariant()) { h ^= ch; h *= 16777619; }
        return (h & 0x3FFFFFFF) | 1;
    }

    /// <summary>OBJECT_ID: the id of a table, view, procedure, function or trigger, or NULL.</summary>
    public static object ObjectId(Session s, string name, string type)
    {
        if (name == null) return null;
        var parts = name.Replace("[", "").Replace("]", "").Split('.');
        var b = parts[^1];
        string schema;
        if (b.StartsWith("##")) schema = "tempdb";
        else if (b.StartsWith("#")) schema = "temp";
        else
        {
            var db = parts.Length >= 3 && parts[0].Length > 0 ? parts[0] : s.CurrentDb;
            if (s.DatabaseFile(db) == null) return null;
            schema = s.Schema(db);
        }
        var found = s.Query($"SELECT type FROM {Session.Q(schema)}.sqlite_master WHERE name = @n COLLATE NOCASE AND type IN ('table','view')", new() { ["@n"] = b });
        if (found.Count > 0)
        {
            var t = (string)found[0][0] == "view" ? "V" : "U";
            return type == null || type.Trim().Equals(t, StringComparison.OrdinalIgnoreCase) ? Id(b) : null;
        }
        if (schema == "temp") return null;
        found = s.Query($"SELECT type FROM {Session.Q(schema)}.__objects WHERE name = @n", new() { ["@n"] = b });
        if (found.Count == 0) return null;
        return type == null || type.Trim().Equals((string)found[0][0], StringComparison.OrdinalIgnoreCase) ? Id(b) : null;
    }

    /// <summary>OBJECTPROPERTY(id, 'IsUserTable' | 'IsView' | 'IsProcedure' | 'IsTrigger' | 'IsScalarFunction'), in the current database.</summary>
    public static object ObjectProperty(Session s, object id, string property)
    {
        if (id == null) return null;
        var schema = Session.Q(s.Schema(s.CurrentDb));
        var type = s.Query($"SELECT name, CASE type WHEN 'view' THEN 'V' ELSE 'U' END FROM {schema}.sqlite_master WHERE type IN ('table','view') UNION ALL SELECT name, type FROM {schema}.__objects", new())
            .Where(r => Id((string)r[0]) == Convert.ToInt64(id)).Select(r => (string)r[1]).FirstOrDefault();
        if (type == null) return null;
        var wanted = property.ToLowerInvariant() switch { "isusertable" or "istable" => "U", "isview" => "V", "isprocedure" => "P", "istrigger" => "TR", "isscalarfunction" => "FN", _ => null };
        return wanted == null ? null : (object)(type == wanted ? 1L : 0L);
    }

    /// <summary>Fills a temporary table with the rows of a system table and gives its name.</summary>
    public static string Refresh(Session s, string db, string schema, string name)
    {
        var table = "temp." + Session.Q($"sys_{schema}_{name.ToLowerInvariant()}");
        var q = Session.Q(schema);
        s.Run($"DROP TABLE IF EXISTS {table}");
        switch (name.ToLowerInvariant())
        {
            case "sysobjects":
                s.Run($"CREATE TABLE {table} (name TEXT COLLATE TSQL, id INTEGER, xtype TEXT COLLATE TSQL, type TEXT COLLATE TSQL, uid INTEGER, parent_obj INTEGER, crdate TEXT, status INTEGER)");
                foreach (var r in s.Query($"SELECT name, CASE type WHEN 'view' THEN 'V' ELSE 'U' END, '' FROM {q}.sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite%' AND name <> '__objects' UNION ALL SELECT name, type, parent FROM {q}.__objects", new()))
                    s.Query($"INSERT INTO {table} VALUES (@n, @id, @t, @t, 1, @p, datetime('now'), 0)", new() { ["@n"] = r[0], ["@id"] = Id((string)r[0]), ["@t"] = r[1], ["@p"] = r[2] is string p && p.Length > 0 ? Id(p) : 0L });
                break;
            case "syscolumns":
                s.Run($"CREATE TABLE {table} (name TEXT COLLATE TSQL, id INTEGER, xtype INTEGER, length INTEGER, colid INTEGER, isnullable INTEGER, type INTEGER)");
                foreach (var t in s.Query($"SELECT name FROM {q}.sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite%' AND name <> '__objects'", new()))
                    foreach (var c in s.Query($"SELECT name, type, \"notnull\", cid FROM pragma_table_info(@t, @s)", new() { ["@t"] = t[0], ["@s"] = schema }))
                    {
                        var st = SqlType.Parse((string)c[1]);
                        // Types not listed, such as char, smallint or text, all get 231, the same
                        // code as nvarchar, whereas SQL Server gives each type its own xtype.
                        long xtype = st.Name switch { "int" => 56, "bigint" => 127, "bit" => 104, "decimal" => 106, "float" => 62, "datetime" => 61, "image" => 34, "varchar" => 167, _ => 231 };
                        s.Query($"INSERT INTO {table} VALUES (@n, @id, @x, @l, @c, @nn, @x)", new() { ["@n"] = c[0], ["@id"] = Id((string)t[0]), ["@x"] = xtype, ["@l"] = (long)Math.Min(st.Length, 8000), ["@c"] = (long)c[3] + 1, ["@nn"] = (long)c[2] == 0 ? 1L : 0L });
                    }
                break;
            case "sysdatabases":
                s.Run($"CREATE TABLE {table} AS SELECT name, rowid AS dbid, filename, crdate, 80 AS cmptlevel, 0 AS status FROM master.__databases");
                break;
            case "sysfiles":
                {
                    var file = s.DatabaseFile(db);
                    s.Run($"CREATE TABLE {table} (fileid INTEGER, groupid INTEGER, size INTEGER, maxsize INTEGER, growth INTEGER, status INTEGER, perf INTEGER, name TEXT COLLATE TSQL, filename TEXT COLLATE TSQL)");
                    // The log row is made up. Its size is always 0 and its file name is the data
                    // file's with .ldf, so it need not exist, unlike SQL Server, which lists the
                    // real log file.
                    s.Query($"INSERT INTO {table} VALUES (1, 1, @size, -1, 10, 2, 0, @n, @f), (2, 0, 0, -1, 10, 66, 0, @n || '_log', @l)",
                        new() { ["@size"] = Pages(file), ["@n"] = db, ["@f"] = file, ["@l"] = Path.ChangeExtension(file, ".ldf") });
                    break;
                }
            case "sysaltfiles":
                s.Run($"CREATE TABLE {table} (fileid INTEGER, groupid INTEGER, size INTEGER, maxsize INTEGER, growth INTEGER, status INTEGER, perf INTEGER, dbid INTEGER, name TEXT COLLATE TSQL, filename TEXT COLLATE TSQL)");
                foreach (var r in s.Query("SELECT rowid, name, filename FROM master.__databases", new()))
                    s.Query($"INSERT INTO {table} VALUES (1, 1, @size, -1, 10, 2, 0, @id, @n, @f)", new() { ["@size"] = Pages((string)r[2]), ["@id"] = r[0], ["@n"] = r[1], ["@f"] = r[2] });
                break;
        }
        return table;
    }

    static long Pages(string file) => file != null && File.Exists(file) ? Math.Max(1, new FileInfo(file).Length / 8192) : 0;
}
