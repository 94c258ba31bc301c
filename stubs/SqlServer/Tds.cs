// Stand-in for Microsoft SQL Server: the TDS 7.4 protocol side (packets, prelogin, login, tokens, values),
// as far as Mono's System.Data.SqlClient uses it. Written from the MS-TDS specification.
using System.Net.Sockets;
using System.Text;

namespace SqlServerStandIn;

/// <summary>A SQL Server type as sent on the wire: the T-SQL name and, for decimals, precision and scale.</summary>
public sealed class SqlType
{
    /// <summary>
    /// Maps T-SQL type declarations onto a small set of wire types, builds response token streams
    /// and splits them into packets, reads request packets and typed parameter values, and converts
    /// values between SQLite storage and those types, reporting conversion failures as SqlError.
    /// </summary>
    public string Name = "nvarchar"; public int Length = 4000; public int Precision = 18; public int Scale = 0;
    public static SqlType Parse(string decl)
    {
        var t = new SqlType();
        if (string.IsNullOrWhiteSpace(decl)) { t.Name = ""; return t; }
        var s = decl.Trim().ToLowerInvariant().Replace("[", "").Replace("]", "").Replace("_real", "");
        int p = s.IndexOf('(');
        var name = (p < 0 ? s : s[..p]).Trim();
        var args = p < 0 ? Array.Empty<string>() : s[(p + 1)..].TrimEnd(')', ' ').Split(',');
        // SQL Server keeps each of these as its own type, but this stub folds smallint and tinyint
        // into int, date and datetime2 into datetime, real into float, and, just below, money into
        // decimal(19,4).
        t.Name = name switch
        {
            "integer" or "int" or "smallint" or "tinyint" => "int",
            "bigint" => "bigint",
            "bit" => "bit",
            "decimal" or "numeric" or "dec" => "decimal",
            "money" or "smallmoney" => "money",
            "float" or "real" or "double" => "float",
            "datetime" or "smalldatetime" or "date" or "datetime2" => "datetime",
            "image" or "varbinary" or "binary" or "blob" or "timestamp" => "image",
            "varchar" or "char" or "text" => "varchar",
            _ => "nvarchar",
        };
        if (t.Name == "decimal") { t.Precision = args.Length > 0 && int.TryParse(args[0], out var pr) ? pr : 18; t.Scale = args.Length > 1 && int.TryParse(args[1], out var sc) ? sc : 0; }
        if (t.Name == "money") { t.Name = "decimal"; t.Precision = 19; t.Scale = 4; }
        if (t.Name is "varchar" or "nvarchar")
            t.Length = args.Length > 0 && int.TryParse(args[0], out var l) ? l : (name.EndsWith("text") || (args.Length > 0 && args[0].Trim() == "max") ? int.MaxValue : (p < 0 ? 1 : 30));
        if (name is "char" or "nchar" && p < 0) t.Length = 1;
        return t;
    }
    /// <summary>The type SQLite stores the column as: the T-SQL name, with `_real` added where SQL Server keeps fractions.</summary>
    public static string ToSqlite(string tsqlType)
    {
        var t = tsqlType.Trim(); var l = t.ToLowerInvariant();
        foreach (var dec in new[] { "decimal", "numeric", "money", "smallmoney" })
            if (l.StartsWith(dec)) return dec + "_real" + t[dec.Length..];
        if (l.EndsWith("(max)")) return t[..^5];
        return t;
    }
}

public sealed class Column { public string Name; public SqlType Type; public bool Long; }

/// <summary>Builds the token stream of one response and sends it as packets.</summary>
public sealed class TdsWriter
{
    readonly MemoryStream ms = new();
    /// <summary>
    /// Every character column is sent with this one fixed collation, and varchar bytes are decoded
    /// with code page 936, whereas SQL Server sends each column's own collation.
    /// </summary>
    public static readonly byte[] Collation = { 0x04, 0x08, 0xD0, 0x00, 0x00 }; // Chinese_PRC_CI_AS (LCID 2052)
    public static readonly Encoding Ansi;
    static TdsWriter() { Encoding.RegisterProvider(CodePagesEncodingProvider.Instance); Ansi = Encoding.GetEncoding(936); }

    public void B(byte b) => ms.WriteByte(b);
    public void U16(int v) { B((byte)v); B((byte)(v >> 8)); }
    public void I32(int v) { U16(v & 0xFFFF); U16((v >> 16) & 0xFFFF); }
    public void I64(long v) { I32((int)v); I32((int)(v >> 32)); }
    public void Bytes(byte[] b) => ms.Write(b, 0, b.Length);
    public void BVarChar(string s) { s ??= ""; B((byte)s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public void USVarChar(string s) { s ??= ""; U16(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public int Length => (int)ms.Length;

    public void EnvChange(int type, string newValue, string oldValue)
    {
        var body = new TdsWriter(); body.B((byte)type); body.BVarChar(newValue); body.BVarChar(oldValue);
        B(0xE3); U16(body.Length); Bytes(body.ms.ToArray());
    }
    public void EnvChangeBytes(int type, byte[] newValue, byte[] oldValue)
    {
        B(0xE3); U16(1 + 1 + newValue.Length + 1 + oldValue.Length); B((byte)type);
        B((byte)newValue.Length); Bytes(newValue); B((byte)oldValue.Length); Bytes(oldValue);
    }
    public void LoginAck()
    {
        var body = new TdsWriter(); body.B(1); body.Bytes(new byte[] { 0x74, 0x00, 0x00, 0x04 }); body.BVarChar("Microsoft SQL Server"); body.Bytes(new byte[] { 15, 0, 0x07, 0xD0 });
        B(0xAD); U16(body.Length); Bytes(body.ms.ToArray());
    }
    public void Error(int number, string message, int cls = 16, string proc = "", int line = 1)
    {
        // The server name is fixed and the state is always 1, where SQL Server sends its own
        // instance name and the state of the actual error.
        var body = new TdsWriter(); body.I32(number); body.B(1); body.B((byte)cls); body.USVarChar(message); body.BVarChar("SqlServerStandIn"); body.BVarChar(proc); body.I32(line);
        B(0xAA); U16(body.Length); Bytes(body.ms.ToArray());
    }
    public void Info(string message)
    {
        var body = new TdsWriter(); body.I32(0); body.B(1); body.B(0); body.USVarChar(message); body.BVarChar("SqlServerStandIn"); body.BVarChar(""); body.I32(1);
        B(0xAB); U16(body.Length); Bytes(body.ms.ToArray());
    }
    public const int DoneMore = 1, DoneError = 2, DoneCount = 0x10, DoneAttn = 0x20;
    public void Done(int token, int status, int curCmd, long count) { B((byte)token); U16(status); U16(curCmd); I64(count); }
    public void ReturnStatus(int value) { B(0x79); I32(value); }

    public void TypeInfo(Column c)
    {
        var t = c.Type;
        switch (t.Name)
        {
            case "int": B(0x26); B(4); break;
            case "bigint": B(0x26); B(8); break;
            case "bit": B(0x68); B(1); break;
            case "float": B(0x6D); B(8); break;
            case "decimal": B(0x6A); B(17); B((byte)Math.Clamp(t.Precision, 1, 38)); B((byte)t.Scale); break;
            // Every date and time type is sent as the 8-byte datetime, whereas SQL Server sends
            // date, time and datetime2 with their own TDS types to TDS 7.3 and later clients.
            case "datetime": B(0x6F); B(8); break;
            case "image": B(0x22); I32(int.MaxValue); B(0); break;
            // Varchar and char columns are also sent as nvarchar (0xE7) with an 8000-byte limit,
            // or as ntext when Long is set, instead of the varchar types and declared lengths that
            // SQL Server reports.
            default:
                if (c.Long) { B(0x63); I32(int.MaxValue - 1); Bytes(Collation); B(0); }
                else { B(0xE7); U16(8000); Bytes(Collation); }
                break;
        }
    }
    public void ColMetadata(IList<Column> cols)
    {
        B(0x81); U16(cols.Count);
        // Each column is flagged nullable with user type 0 whatever its declaration, whereas SQL
        // Server reports each column's real nullability.
        foreach (var c in cols) { I32(0); U16(0x0009); TypeInfo(c); BVarChar(c.Name ?? ""); }
    }
    public void Row(IList<Column> cols, object[] values)
    {
        B(0xD1);
        for (int i = 0; i < cols.Count; i++) Value(cols[i], values[i]);
    }
    static readonly DateTime Base1900 = new(1900, 1, 1);
    public void Value(Column c, object v)
    {
        bool isNull = v == null || v is DBNull;
        switch (c.Type.Name)
        {
            case "int": if (isNull) B(0); else { B(4); I32(Convert.ToInt32(Values.ToNumber(v))); } break;
            case "bigint": if (isNull) B(0); else { B(8); I64(Convert.ToInt64(Values.ToNumber(v))); } break;
            case "bit": if (isNull) B(0); else { B(1); B((byte)(Values.ToDouble(v) != 0 ? 1 : 0)); } break;
            case "float": if (isNull) B(0); else { B(8); I64(BitConverter.DoubleToInt64Bits(Values.ToDouble(v))); } break;
            case "decimal":
                if (isNull) { B(0); break; }
                var d = Math.Round(Values.ToDecimal(v), Math.Min(c.Type.Scale, 28), MidpointRounding.AwayFromZero);
                var scaled = new System.Numerics.BigInteger(Math.Abs(d) * (decimal)Math.Pow(10, c.Type.Scale));
                var mag = scaled.ToByteArray(); var buf = new byte[16]; Array.Copy(mag, buf, Math.Min(16, mag.Length));
                B(17); B((byte)(d < 0 ? 0 : 1)); Bytes(buf); break;
            case "datetime":
                if (isNull) { B(0); break; }
                var dt = Values.ToDateTime(v); var days = (dt.Date - Base1900).Days;
                var ticks = (int)Math.Round((dt - dt.Date).TotalMilliseconds * 0.3);
                B(8); I32(days); I32(ticks); break;
            case "image":
                if (isNull) { B(0); break; }
                var bytes = v as byte[] ?? Encoding.UTF8.GetBytes(Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture));
                B(16); Bytes(new byte[16]); Bytes(new byte[8]); I32(bytes.Length); Bytes(bytes); break;
            default:
                if (c.Long)
                {
                    if (isNull) { B(0); break; }
                    var tb = Encoding.Unicode.GetBytes(Values.ToText(v)); B(16); Bytes(new byte[16]); Bytes(new byte[8]); I32(tb.Length); Bytes(tb);
                }
                else if (isNull) U16(0xFFFF);
                else { var sb = Encoding.Unicode.GetBytes(Values.ToText(v)); U16(sb.Length); Bytes(sb); }
                break;
        }
    }
    public void ReturnValue(int ordinal, string name, Column c, object v)
    {
        B(0xAC); U16(ordinal); BVarChar(name); B(1); I32(0); U16(0x0009); TypeInfo(c); Value(c, v);
    }

    public void Send(Stream s, int packetSize, byte type = 4)
    {
        var data = ms.ToArray(); int max = packetSize - 8, pos = 0; byte id = 1;
        do
        {
            int n = Math.Min(max, data.Length - pos); bool last = pos + n >= data.Length;
            var hdr = new byte[] { type, (byte)(last ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 0, id++, 0 };
            s.Write(hdr, 0, 8); s.Write(data, pos, n); pos += n;
        } while (pos < data.Length);
        s.Flush(); ms.SetLength(0);
    }
}

/// <summary>Reads one request message (all its packets) and the values inside it.</summary>
public sealed class TdsReader
{
    public byte[] Data; public int Pos; public byte Type; public byte Status;
    public static TdsReader Read(Stream s)
    {
        var all = new MemoryStream(); byte type = 0, status = 0; var hdr = new byte[8]; bool first = true;
        while (true)
        {
            if (!Fill(s, hdr)) return null;
            type = hdr[0]; int len = (hdr[2] << 8) | hdr[3];
            if (first) { status = hdr[1]; first = false; }
            var body = new byte[len - 8]; if (!Fill(s, body)) return null;
            all.Write(body);
            if ((hdr[1] & 1) != 0) break;
        }
        return new TdsReader { Data = all.ToArray(), Type = type, Status = status };
    }
    static bool Fill(Stream s, byte[] buf)
    {
        int got = 0;
        while (got < buf.Length) { int n = s.Read(buf, got, buf.Length - got); if (n <= 0) return false; got += n; }
        return true;
    }
    public bool More => Pos < Data.Length;
    public byte B() => Data[Pos++];
    public int U16() { int v = Data[Pos] | (Data[Pos + 1] << 8); Pos += 2; return v; }
    public int I32() { int v = BitConverter.ToInt32(Data, Pos); Pos += 4; return v; }
    public long I64() { long v = BitConverter.ToInt64(Data, Pos); Pos += 8; return v; }
    public byte[] Bytes(int n) { var b = new byte[n]; Array.Copy(Data, Pos, b, 0, n); Pos += n; return b; }
    public string Unicode(int chars) { var s = Encoding.Unicode.GetString(Data, Pos, chars * 2); Pos += chars * 2; return s; }
    public string BVarChar() => Unicode(B());
    public string USVarChar() => Unicode(U16());
    public void SkipAllHeaders() { if (Data.Length >= 4) { int len = BitConverter.ToInt32(Data, 0); if (len >= 4 && len <= Data.Length) Pos = len; } }

    byte[] Plp()
    {
        long total = I64(); if (total == -1) return null;
        var ms = new MemoryStream();
        while (true) { int n = I32(); if (n == 0) break; ms.Write(Data, Pos, n); Pos += n; }
        return ms.ToArray();
    }
    /// <summary>Reads a parameter's TYPE_INFO and value; gives the value as SQLite would store it, and its T-SQL type.</summary>
    public object TypedValue(out SqlType type)
    {
        byte t = B(); type = new SqlType();
        switch (t)
        {
            case 0x26: case 0x30: case 0x34: case 0x38: case 0x7F:
                { int len = t == 0x26 ? B() : t switch { 0x30 => 1, 0x34 => 2, 0x38 => 4, _ => 8 }; type.Name = len == 8 ? "bigint" : "int";
                  int n = t == 0x26 ? B() : len; if (n == 0) return null;
                  return n switch { 1 => (long)B(), 2 => (long)(short)U16(), 4 => (long)I32(), _ => I64() }; }
            case 0x68: case 0x32:
                { if (t == 0x68) B(); type.Name = "bit"; int n = t == 0x68 ? B() : 1; if (n == 0) return null; return (long)(B() != 0 ? 1 : 0); }
            case 0x6D: case 0x3E: case 0x3B:
                { int len = t == 0x6D ? B() : (t == 0x3E ? 8 : 4); type.Name = "float"; int n = t == 0x6D ? B() : len; if (n == 0) return null;
                  if (n == 4) { var f = BitConverter.ToSingle(Data, Pos); Pos += 4; return (double)f; } return BitConverter.Int64BitsToDouble(I64()); }
            case 0x6A: case 0x6C:
                { B(); type.Name = "decimal"; type.Precision = B(); type.Scale = B(); int n = B(); if (n == 0) return null;
                  int sign = B(); var mag = Bytes(n - 1); var bi = new System.Numerics.BigInteger(mag.Concat(new byte[] { 0 }).ToArray());
                  // Decimal and money parameters are returned as double, so digits beyond double
                  // precision are lost, where SQL Server keeps them exact.
                  var d = (decimal)bi / (decimal)Math.Pow(10, type.Scale); if (sign == 0) d = -d; return (double)d; }
            case 0x6E: case 0x3C: case 0x7A:
                { int len = t == 0x6E ? B() : (t == 0x3C ? 8 : 4); type.Name = "decimal"; type.Precision = 19; type.Scale = 4; int n = t == 0x6E ? B() : len; if (n == 0) return null;
                  long raw = n == 4 ? I32() : ((long)I32() << 32) | (uint)I32(); return raw / 10000.0; }
            case 0x6F: case 0x3D: case 0x3A:
                { int len = t == 0x6F ? B() : (t == 0x3D ? 8 : 4); type.Name = "datetime"; int n = t == 0x6F ? B() : len; if (n == 0) return null;
                  DateTime dt; if (n == 4) { int days = U16(), mins = U16(); dt = new DateTime(1900, 1, 1).AddDays(days).AddMinutes(mins); }
                  else { int days = I32(); int ticks = I32(); dt = new DateTime(1900, 1, 1).AddDays(days).AddMilliseconds(ticks / 0.3); }
                  return Values.DateText(dt); }
            case 0x28: { type.Name = "datetime"; int n = B(); if (n == 0) return null; var b = Bytes(3); int days = b[0] | (b[1] << 8) | (b[2] << 16); return Values.DateText(new DateTime(1, 1, 1).AddDays(days)); }
            case 0x2A: case 0x29: case 0x2B:
                { int scale = B(); type.Name = "datetime"; int n = B(); if (n == 0) return null; var b = Bytes(n);
                  int tl = t == 0x2B ? n - 5 : n - 3; if (t == 0x29) tl = n; long time = 0; for (int i = tl - 1; i >= 0; i--) time = (time << 8) | b[i];
                  var ts = TimeSpan.FromTicks(time * (long)Math.Pow(10, 7 - scale)); if (t == 0x29) return ts.ToString();
                  int days = b[tl] | (b[tl + 1] << 8) | (b[tl + 2] << 16); return Values.DateText(new DateTime(1, 1, 1).AddDays(days).Add(ts)); }
            case 0x24: { B(); type.Name = "nvarchar"; int n = B(); if (n == 0) return null; return new Guid(Bytes(16)).ToString().ToUpperInvariant(); }
            case 0xE7: case 0xEF: case 0xA7: case 0xAF:
                {
                    int max = U16(); Bytes(5); bool uni = t is 0xE7 or 0xEF; type.Name = uni ? "nvarchar" : "varchar"; type.Length = max == 0xFFFF ? int.MaxValue : (uni ? max / 2 : max);
                    byte[] raw; if (max == 0xFFFF) raw = Plp(); else { int n = U16(); raw = n == 0xFFFF ? null : Bytes(n); }
                    if (raw == null) return null; return uni ? Encoding.Unicode.GetString(raw) : TdsWriter.Ansi.GetString(raw);
                }
            case 0xA5: case 0xAD:
                {
                    int max = U16(); type.Name = "image";
                    if (max == 0xFFFF) return Plp(); int n = U16(); return n == 0xFFFF ? null : Bytes(n);
                }
            case 0x22: case 0x23: case 0x63:
                {
                    I32(); if (t != 0x22) Bytes(5); type.Name = t == 0x22 ? "image" : (t == 0x63 ? "nvarchar" : "varchar"); type.Length = int.MaxValue;
                    int n = I32(); if (n == -1) return null; var raw = Bytes(n);
                    return t == 0x22 ? raw : t == 0x63 ? Encoding.Unicode.GetString(raw) : TdsWriter.Ansi.GetString(raw);
                }
            default: throw new NotSupportedException($"TDS type 0x{t:X2} is not supported by the stand-in");
        }
    }
}

/// <summary>Conversions between SQLite storage values and what SQL Server's types need.</summary>
public static class Values
{
    static readonly System.Globalization.CultureInfo Inv = System.Globalization.CultureInfo.InvariantCulture;
    public static string DateText(DateTime d) => d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv);
    public static object ToNumber(object v)
    {
        switch (v)
        {
            case long or int or double: return v;
            case bool b: return b ? 1L : 0L;
            case string s:
                s = s.Trim(); if (s.Length == 0) return 0L;
                if (long.TryParse(s, System.Globalization.NumberStyles.Integer, Inv, out var l)) return l;
                if (double.TryParse(s, System.Globalization.NumberStyles.Float, Inv, out var d)) return d;
                throw new SqlError(245, $"Conversion failed when converting the varchar value '{s}' to a number.");
            default: return Convert.ToDouble(v, Inv);
        }
    }
    public static double ToDouble(object v) => Convert.ToDouble(ToNumber(v), Inv);
    public static decimal ToDecimal(object v) { var n = ToNumber(v); return n is double d ? (decimal)d : Convert.ToDecimal(n, Inv); }
    public static string ToText(object v) => v switch
    {
        null => null, string s => s, double d => d.ToString("0.############", Inv), byte[] b => Encoding.UTF8.GetString(b),
        _ => Convert.ToString(v, Inv)
    };
    public static DateTime ToDateTime(object v)
    {
        if (v is string s && DateTime.TryParse(s, Inv, System.Globalization.DateTimeStyles.None, out var d)) return d;
        if (v is long or double) return new DateTime(1900, 1, 1).AddDays(ToDouble(v));
        throw new SqlError(241, "Conversion failed when converting date and/or time from character string.");
    }
}

public sealed class SqlError : Exception
{
    public int Number;
    public SqlError(int number, string message) : base(message) { Number = number; }
}
