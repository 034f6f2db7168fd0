// Stands in for Microsoft SQL Server for this project's demo site and tests: one in-memory SQLite
// database per catalog, made afresh from <catalog>.sql at each start, and the results of a batch
// shaped the way SQL Server types them.
using System.Globalization;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

enum ColType { Int, BigInt, Float, DateTime, NVarChar, VarBinary }

sealed class Column
{
    public string Name;
    public ColType Type;
    public bool Max; // sent as a PLP (max) type because some value is longer than 8000 bytes
}

/// <summary>What one statement gave: rows, an affected count, or an error.</summary>
sealed class StatementResult
{
    public List<Column> Columns;          // null for a statement without a result set
    public List<object[]> Rows;
    public long Count = -1;              // rows returned or affected; -1: no count
    public ushort CurCmd;                // TDS CurCmd of the DONE token
    public int ErrorNumber;              // non-zero: an error with ErrorMessage
    public string ErrorMessage;
}

sealed class Catalog : IDisposable
{
    readonly SqliteConnection db;
    readonly object gate = new();

    Catalog(string sqlFile)
    {
        // The database lives in memory and is rebuilt from its script at each start, so nothing
        // written survives a restart, unlike SQL Server.
        db = new SqliteConnection("Data Source=:memory:");
        db.Open();
        using var cmd = db.CreateCommand();
        cmd.CommandText = File.ReadAllText(sqlFile);
        cmd.ExecuteNonQuery();
    }

    public static Dictionary<string, Catalog> LoadAll(string dir)
    {
        var all = new Dictionary<string, Catalog>(StringComparer.OrdinalIgnoreCase);
        foreach (var file in Directory.GetFiles(dir, "*.sql").Order())
        {
            string name = Path.GetFileNameWithoutExtension(file);
            all[char.ToUpperInvariant(name[0]) + name[1..]] = new Catalog(file);
        }
        return all;
    }

    public void Dispose() => db.Dispose();

    /// <summary>Runs a T-SQL batch; stops at the first failing statement.</summary>
    public List<StatementResult> Execute(string tsql, IReadOnlyList<(string Name, object Value)> parameters)
    {
        var stringParams = new HashSet<string>(
            parameters.Where(p => p.Value is string).Select(p => p.Name), StringComparer.OrdinalIgnoreCase);
        var results = new List<StatementResult>();
        // One lock per catalog runs batches one at a time, whereas SQL Server runs the batches of
        // different sessions concurrently.
        lock (gate)
        {
            foreach (string stmt in SqlTranslator.Translate(tsql, stringParams))
            {
                var r = Run(stmt, parameters);
                results.Add(r);
                if (r.ErrorNumber != 0) break;
            }
        }
        return results;
    }

    StatementResult Run(string sql, IReadOnlyList<(string Name, object Value)> parameters)
    {
        string verb = Regex.Match(sql, @"^\s*(\w+)").Groups[1].Value.ToUpperInvariant();
        // SET statements are ignored and answer with an empty result, unlike SQL Server, which
        // applies the session option.
        if (verb == "SET") return new StatementResult(); // session options: nothing to do here
        try
        {
            using var cmd = db.CreateCommand();
            cmd.CommandText = sql;
            foreach (var (name, value) in parameters)
                cmd.Parameters.AddWithValue(name, ToSqlite(value));
            using var reader = cmd.ExecuteReader();
            if (reader.FieldCount == 0)
            {
                ushort curCmd = verb switch { "INSERT" => 0xC3, "DELETE" => 0xC4, "UPDATE" => 0xC5, _ => 0 };
                return new StatementResult { CurCmd = curCmd, Count = curCmd != 0 ? reader.RecordsAffected : -1 };
            }
            var declared = Enumerable.Range(0, reader.FieldCount).Select(i => reader.GetDataTypeName(i)).ToArray();
            var rows = new List<object[]>();
            while (reader.Read())
            {
                var row = new object[reader.FieldCount];
                for (int i = 0; i < row.Length; i++) row[i] = reader.IsDBNull(i) ? null : reader.GetValue(i);
                rows.Add(row);
            }
            var columns = new List<Column>();
            for (int i = 0; i < reader.FieldCount; i++)
                columns.Add(Shape(reader.GetName(i), declared[i], rows, i));
            return new StatementResult { Columns = columns, Rows = rows, Count = rows.Count, CurCmd = 0xC1 };
        }
        catch (Exception ex)
        {
            var (number, message) = ToSqlServerError(ex);
            Console.Error.WriteLine($"error {number}: {message} | {Shorten(sql)}");
            return new StatementResult { ErrorNumber = number, ErrorMessage = message };
        }
    }

    /// <summary>Picks the SQL Server type from the values of column i and converts them to it.</summary>
    static Column Shape(string name, string declared, List<object[]> rows, int i)
    {
        // Types come from the returned values rather than the declared column types SQL Server
        // reports: integers become int or bigint by their range, and an all-NULL column comes out
        // nvarchar unless it is declared as a date or time.
        var values = rows.Select(r => r[i]).Where(v => v != null).ToList();
        var col = new Column { Name = name };
        bool declaredDate = declared.Contains("DATE", StringComparison.OrdinalIgnoreCase)
                            || declared.Contains("TIME", StringComparison.OrdinalIgnoreCase);
        if (declaredDate && values.All(v => v is string s && TryDate(s, out _)))
            col.Type = ColType.DateTime;
        else if (values.Count == 0 || values.Any(v => v is string))
            col.Type = ColType.NVarChar;
        else if (values.Any(v => v is byte[]))
            col.Type = ColType.VarBinary;
        else if (values.Any(v => v is double))
            col.Type = ColType.Float;
        else
            col.Type = values.All(v => (long)v is >= int.MinValue and <= int.MaxValue) ? ColType.Int : ColType.BigInt;

        foreach (var row in rows)
        {
            object v = row[i];
            if (v == null) continue;
            row[i] = col.Type switch
            {
                ColType.DateTime => TryDate((string)v, out var d) ? d : null,
                ColType.NVarChar => v is byte[] b ? Convert.ToHexString(b) : Convert.ToString(v, CultureInfo.InvariantCulture),
                ColType.VarBinary => v,
                ColType.Float => Convert.ToDouble(v, CultureInfo.InvariantCulture),
                _ => v,
            };
            if (row[i] is string s && s.Length > 4000 || row[i] is byte[] bytes && bytes.Length > 8000) col.Max = true;
        }
        return col;
    }

    static bool TryDate(string s, out DateTime d) =>
        DateTime.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, out d);

    /// <summary>Parameter values as SQLite stores them: dates as ISO text, bits as 0/1.</summary>
    static object ToSqlite(object v) => v switch
    {
        null => DBNull.Value,
        DateTime d => d.ToString(d.Millisecond == 0 ? "yyyy-MM-dd HH:mm:ss" : "yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture),
        bool b => b ? 1L : 0L,
        decimal m => (double)m,
        Guid g => g.ToString().ToUpperInvariant(),
        _ => v,
    };

    static readonly (Regex Pattern, int Number, string Format)[] ErrorMap =
    {
        (new(@"ambiguous column name: (?:\S+\.)?(\S+?)'?\.?$"), 209, "Ambiguous column name '{0}'."),
        (new(@"no such table: (?:\S+\.)?(\S+?)'?\.?$"), 208, "Invalid object name '{0}'."),
        (new(@"no such column: (?:\S+\.)?(\S+?)'?\.?$"), 207, "Invalid column name '{0}'."),
        (new(@"Must add values for the following parameters: (\S+?)\.?$"), 137, "Must declare the scalar variable \"{0}\"."),
        (new(@"near ""(.*)"": syntax error"), 102, "Incorrect syntax near '{0}'."),
        (new(@"incomplete input"), 102, "Incorrect syntax near the end of the batch."),
    };

    static (int, string) ToSqlServerError(Exception ex)
    {
        // Microsoft.Data.Sqlite words its messages as "SQLite Error 1: 'no such table: X'."
        string raw = Regex.Replace(ex.Message, @"^SQLite Error \d+: '(.*)'\.$", "$1", RegexOptions.Singleline);
        foreach (var (pattern, number, format) in ErrorMap)
        {
            var m = pattern.Match(raw);
            if (m.Success) return (number, string.Format(format, m.Groups.Count > 1 ? m.Groups[1].Value : "", raw));
        }
        return (50000, raw);
    }

    static string Shorten(string s)
    {
        s = Regex.Replace(s, @"\s+", " ").Trim();
        return s.Length > 300 ? s[..300] + "..." : s;
    }
}
