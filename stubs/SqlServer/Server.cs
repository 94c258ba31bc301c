// Stand-in for Microsoft SQL Server: the databases on disk. Each database is one SQLite file; master holds
// the list of them (__databases). tempdb is made anew at each start and holds the ## tables.
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

public sealed class Server
{
    public readonly string DataDir;
    public readonly object Lock = new();
    public readonly bool IsNew;
    /// <summary>Global temporary tables and the session that made each.</summary>
    public readonly Dictionary<string, Session> GlobalTables = new(StringComparer.OrdinalIgnoreCase);

    public Server(string dataDir)
    {
        DataDir = dataDir;
        Directory.CreateDirectory(dataDir);
        SQLitePCL.Batteries_V2.Init();
        IsNew = !File.Exists(MasterFile);
        if (IsNew) CreateFile(MasterFile, "CREATE TABLE __databases (name TEXT PRIMARY KEY COLLATE NOCASE, filename TEXT, crdate TEXT);");
        if (File.Exists(TempFile)) File.Delete(TempFile);
        CreateFile(TempFile, "");
        using var s = new Session(this);
        s.Run("DELETE FROM master.__databases WHERE name IN ('master','tempdb')");
        s.Run($"INSERT INTO master.__databases VALUES ('master', '{MasterFile.Replace("'", "''")}', datetime('now')), ('tempdb', '{TempFile.Replace("'", "''")}', datetime('now'))");
    }

    public string MasterFile => Path.Combine(DataDir, "master.mdf");
    string TempFile => Path.Combine(DataDir, "tempdb.mdf");

    /// <summary>A new database file with the table that keeps procedures, functions and triggers.</summary>
    public static void CreateFile(string path, string extra)
    {
        using var c = new SqliteConnection($"Data Source={path};Pooling=False");
        c.Open();
        using var cmd = c.CreateCommand();
        cmd.CommandText = "PRAGMA journal_mode=WAL; CREATE TABLE IF NOT EXISTS __objects (name TEXT PRIMARY KEY COLLATE NOCASE, type TEXT, parent TEXT COLLATE NOCASE, definition TEXT, disabled INTEGER DEFAULT 0, crdate TEXT);" + extra;
        cmd.ExecuteNonQuery();
    }

    /// <summary>Runs a T-SQL script (batches split by GO) on a session of its own; gives the first error, if any.</summary>
    public string RunScript(string sql)
    {
        lock (Lock)
        {
            using var s = new Session(this);
            var w = new TdsWriter();
            return s.ExecuteBatch(sql, w, stopOnError: true);
        }
    }
}
