// Stand-in for Microsoft SQL Server: rewrites the T-SQL the program sends into SQLite SQL, and runs the schema script.
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

static class Sql
{
    const RegexOptions I = RegexOptions.IgnoreCase | RegexOptions.Singleline;
    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
    const string Now = "(strftime('%Y-%m-%d %H:%M:%f','now','localtime'))";
    const string Types = "int|bigint|smallint|tinyint|bit|datetime|smalldatetime|date|float|real|money|decimal|numeric|n?varchar|n?char|n?text|varbinary|image";

    // Dates are kept as this text, so that comparing and sorting the text compares the dates.
    public static readonly Regex StoredDate = new(@"^\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2}\.\d{3}$");
    static readonly Regex DateLiteral = new(
        @"^(?:(?<y>\d{4})(?<m>\d{2})(?<d>\d{2})(?=\s)|(?<y>\d{4})[-/.](?<m>\d{1,2})[-/.](?<d>\d{1,2})|(?<m>\d{1,2})/(?<d>\d{1,2})/(?<y>\d{4}))" +
        @"(?:[ T]+(?<h>\d{1,2}):(?<n>\d{2})(?::(?<s>\d{2})(?:\.(?<f>\d{1,7}))?)?\s*(?<ap>[AP]M)?)?$", RegexOptions.IgnoreCase);

    public static string Stored(DateTime d) => d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv);

    // 'yyyyMMdd HH:mm:ss', 'yyyy-M-d H:mm:ss', 'M/d/yyyy h:mm:ss PM' and the like, in the stored form; null if no date.
    public static string NormalizeDate(string s)
    {
        var m = DateLiteral.Match(s.Trim());
        if (!m.Success) return null;
        int G(string n) => m.Groups[n].Success ? int.Parse(m.Groups[n].Value, Inv) : 0;
        int h = G("h");
        string ap = m.Groups["ap"].Value.ToUpperInvariant();
        if (ap == "PM" && h < 12) h += 12;
        if (ap == "AM" && h == 12) h = 0;
        double frac = m.Groups["f"].Success ? double.Parse("0." + m.Groups["f"].Value, Inv) : 0;
        try { return Stored(new DateTime(G("y"), G("m"), G("d"), h, G("n"), G("s")).AddMilliseconds(Math.Round(frac * 1000))); }
        catch (ArgumentOutOfRangeException) { return null; }
    }

    public static DateTime? ParseDate(object v)
    {
        string s = v as string;
        if (s != null && !StoredDate.IsMatch(s)) s = NormalizeDate(s);
        return s != null ? DateTime.ParseExact(s, "yyyy-MM-dd HH:mm:ss.fff", Inv) : null;
    }

    public static int CommandCode(string sql)
    {
        var word = Regex.Match(sql, @"^\s*(\w+)").Groups[1].Value.ToUpperInvariant();
        return word switch { "SELECT" => 0xC1, "INSERT" => 0xC3, "DELETE" => 0xC4, "UPDATE" => 0xC5, _ => 0 };
    }

    // Index of the last character of the quoted name, literal or comment starting at i (i itself if none starts there).
    static int Skip(string s, int i)
    {
        char c = s[i], next = i + 1 < s.Length ? s[i + 1] : '\0';
        int j;
        switch (c)
        {
            case '\'':
                for (j = i + 1; j < s.Length; j++)
                    if (s[j] == '\'') { if (j + 1 < s.Length && s[j + 1] == '\'') j++; else return j; }
                return s.Length - 1;
            case '[': j = s.IndexOf(']', i); break;
            case '"': j = s.IndexOf('"', i + 1); break;
            case '-' when next == '-': j = s.IndexOf('\n', i); return j < 0 ? s.Length - 1 : j - 1;
            case '/' when next == '*': j = s.IndexOf("*/", i + 2, StringComparison.Ordinal); return j < 0 ? s.Length - 1 : j + 1;
            default: return i;
        }
        return j < 0 ? s.Length - 1 : j;
    }

    // The statements of a batch, split at ';' outside literals, names and comments.
    public static List<string> Split(string text)
    {
        var list = new List<string>();
        var sb = new StringBuilder();
        for (int i = 0; i < text.Length; i++)
        {
            if (text[i] == ';') { Add(); continue; }
            int end = Skip(text, i);
            sb.Append(text, i, end - i + 1);
            i = end;
        }
        Add();
        return list;
        void Add() { if (sb.ToString().Trim().Length > 0) list.Add(sb.ToString()); sb.Clear(); }
    }

    // One T-SQL statement as SQLite SQL (null when there is nothing to run), and the @parameters it uses.
    public static string Translate(string stmt, out List<string> names)
    {
        names = new List<string>();
        // Literals are taken out first, so that the rules below only see the statement's own words.
        var lits = new List<string>();
        var sb = new StringBuilder();
        for (int i = 0; i < stmt.Length; i++)
        {
            int end = Skip(stmt, i);
            if (stmt[i] == '\'' && end > i && stmt[end] == '\'')
            {
                if (sb.Length > 0 && sb[^1] is 'N' or 'n' && (sb.Length == 1 || !char.IsLetterOrDigit(sb[^2]) && sb[^2] != '_')) sb.Length--;
                sb.Append('\u0001').Append(lits.Count).Append('\u0001');
                lits.Add(stmt.Substring(i + 1, end - i - 1).Replace("''", "'"));
            }
            else if (end > i && stmt[i] is '-' or '/') sb.Append(' ');
            else sb.Append(stmt, i, end - i + 1);
            i = end;
        }
        string s = sb.ToString().Trim();
        if (s == "" || Regex.IsMatch(s, @"^(SET|USE|PRINT)\b|^ALTER\s+TABLE\b.*\bCONSTRAINT\b", I)) return null;

        s = Regex.Replace(s, @"\[dbo\]\.|\bdbo\.", "", I);
        s = Regex.Replace(s, @"@@IDENTITY\b|\bSCOPE_IDENTITY\s*\(\s*\)", "last_insert_rowid()", I);
        s = Regex.Replace(s, @"\bGETDATE\s*\(\s*\)", Now, I);
        s = Regex.Replace(s, @"\bISNULL\s*\(", "ifnull(", I);
        s = Regex.Replace(s, @"\bLEN\s*\(", "length(", I);
        var top = Regex.Match(s, @"^(SELECT\s+(?:DISTINCT\s+)?)TOP\s*\(?\s*(\d+)\s*\)?\s", I);
        if (top.Success) s = top.Groups[1].Value + s.Substring(top.Length) + " LIMIT " + top.Groups[2].Value;
        // UPDATE T SET T.col = ...: SQLite takes only the bare column name on the left of '='.
        var upd = Regex.Match(s, @"^(UPDATE\s+\S+\s+SET\s)(.*?)(\sWHERE\s.*)?$", I);
        if (upd.Success)
            s = upd.Groups[1].Value + Regex.Replace(upd.Groups[2].Value, @"(^|,)(\s*)[\w\[\]]+\.(?=[\w\[\]]+\s*=)", "$1$2") + upd.Groups[3].Value;
        if (Regex.IsMatch(s, @"^CREATE\s+TABLE\b", I)) s = CreateTable(s);

        foreach (Match m in Regex.Matches(s, @"(?<![@\w])@\w+"))
            if (!names.Contains(m.Value, StringComparer.OrdinalIgnoreCase)) names.Add(m.Value);
        return Regex.Replace(s, "\u0001(\\d+)\u0001", m =>
        {
            string lit = lits[int.Parse(m.Groups[1].Value, Inv)];
            return "'" + (NormalizeDate(lit) ?? lit).Replace("'", "''") + "'";
        });
    }

    static string CreateTable(string s)
    {
        s = Regex.Replace(s, $@"(?<=[\]\w]\s+)\[({Types})\]", "$1", I);
        bool identity = false;
        s = Regex.Replace(s, @"((?:\[[^\]]+\]|\w+)\s+)(?:big|small|tiny)?int\s+IDENTITY\b\s*(?:\(\s*\d+\s*,\s*\d+\s*\))?[^,)]*", m =>
        {
            identity = true;
            return m.Groups[1].Value + "INTEGER PRIMARY KEY AUTOINCREMENT";
        }, I);
        if (identity) s = Regex.Replace(s, @",\s*(?:CONSTRAINT\s+\S+\s+)?PRIMARY\s+KEY\b[^(]*\([^)]*\)", "", I);
        s = Regex.Replace(s, @"\b(n?varchar|varbinary)\s*\(\s*max\s*\)", "$1(2147483647)", I);
        // Text compares case-insensitively, as under SQL Server's default collation.
        s = Regex.Replace(s, @"(?<=[\]\w]\s+)(?:(?:n?varchar|n?char)\s*\(\s*\d+\s*\)|n?text\b)", "$0 COLLATE NOCASE", I);
        s = Regex.Replace(s, @"\b(?:NON)?CLUSTERED\b|\bWITH\s*\([^)]*\)|\b(?:TEXTIMAGE_)?ON\s+\[?PRIMARY\]?", "", I);
        return s;
    }

    // Runs a SQL Server script (batches separated by GO lines) on a new database, all or nothing.
    public static void RunScript(string script)
    {
        using var db = new SqliteConnection(Program.ConnectionString);
        db.Open();
        using var tx = db.BeginTransaction();
        foreach (var batch in Regex.Split(script, @"^\s*GO\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
            foreach (var stmt in Split(batch))
            {
                string sql = Translate(stmt, out _);
                if (sql == null) continue;
                using var cmd = db.CreateCommand();
                cmd.Transaction = tx;
                cmd.CommandText = sql;
                try { cmd.ExecuteNonQuery(); }
                catch (SqliteException e) { throw new InvalidOperationException($"{e.Message}\n  statement: {stmt.Trim()}\n  as SQLite: {sql}"); }
            }
        tx.Commit();
    }
}
