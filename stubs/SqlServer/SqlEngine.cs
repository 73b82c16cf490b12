// Part of the SQL Server stand-in: runs the project's T-SQL on SQLite, rewriting only what the
// project's statements need, and hands back each statement's columns, rows and row count.
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

/// <summary>
/// Runs each batch on one SQLite connection: Split cuts it into statements, Translate rewrites the
/// T-SQL, and Run binds the parameters and works out each column's type.
/// </summary>
public enum ColType { Int, BigInt, Bit, DateTime, Decimal, Float, NVarChar }

public sealed class Column
{
    public string Name;
    public ColType Type;
    public byte Scale;
}

public sealed class StatementResult
{
    public List<Column> Columns;          // null when the statement returns no result set
    public List<object[]> Rows = new();
    public long RowCount;
}

public sealed class SqlEngine
{
    public const string DateFormat = "yyyy-MM-dd HH:mm:ss.fff";
    private readonly SqliteConnection _db;
    private readonly object _gate = new();

    public SqlEngine(string databaseFile, string schemaFile)
    {
        bool create = !File.Exists(databaseFile);
        _db = new SqliteConnection("Data Source=" + databaseFile);
        _db.Open();
        if (!create) return;
        try { Execute(File.ReadAllText(schemaFile), new Dictionary<string, object>()); }
        catch { _db.Close(); SqliteConnection.ClearAllPools(); File.Delete(databaseFile); throw; }
    }

    /// <summary>
    /// Runs each statement of the batch in turn; the first failure throws SqlError.
    /// </summary>
    public List<StatementResult> Execute(string sql, Dictionary<string, object> parameters)
    {
        var prms = parameters.ToDictionary(p => p.Key.TrimStart('@').ToLowerInvariant(), p => p.Value);
        var results = new List<StatementResult>();
        // One lock serializes all sessions, whereas SQL Server runs them concurrently.
        lock (_gate)
        {
            foreach (var statement in Split(sql))
            {
                try { results.Add(Run(statement, prms)); }
                catch (Exception ex) when (ex is SqliteException || ex is InvalidOperationException || ex is FormatException)
                {
                    // The batch stops at the first failing statement, whereas SQL Server goes on
                    // after many statement-level errors; statements that already ran stay done.
                    throw new SqlError(ex.Message, results);
                }
            }
        }
        return results;
    }

    private StatementResult Run(string statement, Dictionary<string, object> prms)
    {
        var truncate = Regex.Match(statement, @"^\s*TRUNCATE\s+TABLE\s+(\w+)\s*$", RegexOptions.IgnoreCase);
        if (truncate.Success)
        {
            string table = truncate.Groups[1].Value;
            var cleared = Run("DELETE FROM " + table, prms);
            Run("DELETE FROM sqlite_sequence WHERE name = '" + table + "'", prms);
            return cleared;
        }
        using var cmd = _db.CreateCommand();
        cmd.CommandText = Translate(statement, prms);
        foreach (Match m in Regex.Matches(cmd.CommandText, @"@(\w+)"))
        {
            string name = m.Groups[1].Value;
            if (cmd.Parameters.Contains("@" + name) || !prms.TryGetValue(name, out var value)) continue;
            cmd.Parameters.AddWithValue("@" + name, ToSqlite(value));
        }
        using var reader = cmd.ExecuteReader();
        var result = new StatementResult();
        if (reader.FieldCount == 0)
        {
            result.RowCount = Math.Max(reader.RecordsAffected, 0);
            return result;
        }
        var typeNames = new string[reader.FieldCount];
        var raw = new List<object[]>();
        while (reader.Read())
        {
            var row = new object[reader.FieldCount];
            reader.GetValues(row);
            if (raw.Count == 0)
                for (int i = 0; i < row.Length; i++) typeNames[i] = reader.GetDataTypeName(i);
            raw.Add(row);
        }
        result.Columns = new List<Column>();
        for (int i = 0; i < reader.FieldCount; i++)
        {
            // Column types come from the first row, so an empty result reports every column as
            // NVarChar rather than the declared type that SQL Server reports.
            var column = new Column { Name = reader.GetName(i), Type = MapType(typeNames[i], raw.Select(r => r[i])) };
            // The scale is the largest scale among the returned values, not the column's declared
            // scale.
            if (column.Type == ColType.Decimal)
                column.Scale = (byte)raw.Select(r => r[i] is DBNull ? 0 : ScaleOf(Convert.ToDecimal(r[i], CultureInfo.InvariantCulture))).DefaultIfEmpty(0).Max();
            result.Columns.Add(column);
        }
        foreach (var row in raw)
            result.Rows.Add(row.Select((v, i) => FromSqlite(v, result.Columns[i].Type)).ToArray());
        result.RowCount = raw.Count;
        return result;
    }

    /// <summary>
    /// The T-SQL that SQLite does not know, turned into its SQLite form.
    /// </summary>
    public static string Translate(string sql, Dictionary<string, object> prms)
    {
        // String literals are left as they are.
        return Regex.Replace(sql, @"'(?:[^']|'')*'|[^']+", m => m.Value.StartsWith('\'') ? m.Value : TranslateCode(m.Value, prms));
    }

    private static string TranslateCode(string sql, Dictionary<string, object> prms)
    {
        const RegexOptions I = RegexOptions.IgnoreCase;
        string s = Regex.Replace(sql, @"WITH\s*\(\s*NOLOCK\s*\)", "", I);
        s = Regex.Replace(s, @"SCOPE_IDENTITY\s*\(\s*\)", "last_insert_rowid()", I);
        s = Regex.Replace(s, @"@@rowcount", "changes()", I);
        s = Regex.Replace(s, @"\bISNULL\s*\(", "IFNULL(", I);
        s = Regex.Replace(s, @"\bGETDATE\s*\(\s*\)", "(strftime('%Y-%m-%d %H:%M:%f','now','localtime'))", I);
        s = Regex.Replace(s, @"\b\w+\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)(\s+NOT\s+NULL)?(\s+PRIMARY\s+KEY)?", "INTEGER PRIMARY KEY AUTOINCREMENT", I);
        s = Regex.Replace(s, @"\(\s*MAX\s*\)", "", I);
        s = Regex.Replace(s, @"@(\w+)", m => "@" + m.Groups[1].Value.ToLowerInvariant());
        // '+' that joins a string parameter is SQLite's '||'.
        s = Regex.Replace(s, @"\+\s*@(\w+)", m => prms.TryGetValue(m.Groups[1].Value, out var v) && v is string ? "|| @" + m.Groups[1].Value : m.Value);
        // Any other '+' stays SQLite addition, so '+' between string columns or literals gives a
        // number, not the joined string SQL Server gives.
        return s;
    }

    /// <summary>
    /// Splits a batch at the semicolons that stand outside quotes and brackets.
    /// </summary>
    public static IEnumerable<string> Split(string sql)
    {
        var current = new StringBuilder();
        char quote = '\0';
        foreach (char c in sql)
        {
            if (quote != '\0') { if (c == quote) quote = '\0'; }
            else if (c == '\'') quote = '\'';
            else if (c == '[') quote = ']';
            else if (c == ';')
            {
                if (current.ToString().Trim().Length > 0) yield return current.ToString();
                current.Clear();
                continue;
            }
            current.Append(c);
        }
        if (current.ToString().Trim().Length > 0) yield return current.ToString();
    }

    /// <summary>
    /// Decimal parameters are bound as double, which loses precision that SQL Server's decimal
    /// keeps.
    /// </summary>
    private static object ToSqlite(object value) => value switch
    {
        null => DBNull.Value,
        DateTime d => d.ToString(DateFormat, CultureInfo.InvariantCulture),
        bool b => b ? 1L : 0L,
        decimal m => (double)m,
        _ => value,
    };

    private static ColType MapType(string declared, IEnumerable<object> values)
    {
        string t = (declared ?? "").ToUpperInvariant();
        if (t.Contains("CHAR") || t.Contains("TEXT")) return ColType.NVarChar;
        if (t.StartsWith("BIGINT") || t == "INTEGER") return ColType.BigInt;
        if (t.Contains("INT")) return ColType.Int;
        if (t.StartsWith("BIT")) return ColType.Bit;
        if (t.Contains("DATE") || t.Contains("TIME")) return ColType.DateTime;
        if (t.StartsWith("DECIMAL") || t.StartsWith("NUMERIC") || t.Contains("MONEY")) return ColType.Decimal;
        if (t == "REAL" || t.StartsWith("FLOAT") || t.StartsWith("DOUBLE")) return ColType.Float;
        // No declared type and a NULL in the first row: the type of the first value there is.
        return values.FirstOrDefault(v => v is not DBNull) switch
        {
            long => ColType.BigInt,
            double => ColType.Float,
            _ => ColType.NVarChar,
        };
    }

    private static object FromSqlite(object value, ColType type)
    {
        if (value is DBNull) return null;
        var inv = CultureInfo.InvariantCulture;
        return type switch
        {
            ColType.Int or ColType.BigInt => Convert.ToInt64(value, inv),
            ColType.Bit => Convert.ToInt64(value, inv) != 0,
            ColType.Decimal => Convert.ToDecimal(value, inv),
            ColType.Float => Convert.ToDouble(value, inv),
            ColType.DateTime => DateTime.Parse(Convert.ToString(value, inv), inv),
            _ => Convert.ToString(value, inv),
        };
    }

    private static int ScaleOf(decimal d) => (decimal.GetBits(d)[3] >> 16) & 0xFF;
}

public sealed class SqlError : Exception
{
    public readonly List<StatementResult> Completed;
    public SqlError(string message, List<StatementResult> completed) : base(message) { Completed = completed; }
}
